' Lets the user review one subscribed netcast. It shows the header's title, feed address, group
' number and keep flag, then downloads the RSS feed and lists its episodes, with the ones already
' fetched in green and the current start point highlighted. Load finds the header in galHeader by
' the selected item's text and reads its settings out of activity_type. Shown runs after Load and
' builds the episode list, setting item_ind to the start row. Clicking a row moves the highlight,
' and btnSubscribe compares the final choices with the values kept at load time, rewriting the
' header file only when something changed.
Option Strict On
Option Explicit On
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Xml

Public Class Diag_Netcast_options
    ''' <summary>
    ''' Header for the netcast being edited, picked out of galHeader by Load; every later handler
    ''' reads it.
    ''' </summary>
    Public stOldHeader As Netcast_header
    ''' <summary>
    ''' Episodes parsed from the feed in Shown, newest first once sorted; listview row n shows
    ''' alEpisodes(n), which is what lets btnSubscribe index this list with a selected row number.
    ''' </summary>
    Public alEpisodes As New ArrayList
    ''' <summary>
    ''' Row of the start point: the oldest episode dated on or after the header's last_cast_date, or
    ''' 0 if none is.
    ''' </summary>
    Public item_ind As Integer = 0
    ''' <summary>
    ''' Group number and keep flag as read from activity_type, kept so btnSubscribe can tell whether
    ''' the user changed them.
    ''' </summary>
    Dim group_val As Integer = 0
    Dim keep_val As Boolean = False

    Private Sub Diag_Netcast_options_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim strValue As String = ""
        Dim st As Integer = 0
        Dim img As Image

        Try
            For Each item As Netcast_header In galHeader
                If item.title.Equals(sel_item.Text.TrimStart) Then
                    stOldHeader = item
                    Exit For
                End If
            Next

            txtTitle.Text = stOldHeader.title
            txtUrl.Text = stOldHeader.netcast_url

            ' activity_type holds tokens such as GROUP03 and KEEPY: the two characters after GROUP
            ' are the group number and the one after KEEP is Y or N, so "GROUP03 KEEPY" gives
            ' group 3 with keep on.
            If stOldHeader.activity_type.IndexOf("GROUP") > -1 Then
                st = stOldHeader.activity_type.IndexOf("GROUP")
                strValue = stOldHeader.activity_type.Substring(st + 5, 2)
                num_group.Value = Int32.Parse(strValue)
                group_val = Int32.Parse(strValue)
            End If

            If stOldHeader.activity_type.IndexOf("KEEP") > -1 Then
                st = stOldHeader.activity_type.IndexOf("KEEP")
                strValue = stOldHeader.activity_type.Substring(st + 4, 1)
                If strValue = "Y" Then
                    check_keep.Checked = True
                    keep_val = True
                Else
                    check_keep.Checked = False
                    keep_val = False
                End If
            End If

            ' The cover image sits in the netcast's own folder under path_netcasts; a missing or
            ' unreadable file falls back to the built-in logo.
            If File.Exists(Module1.path_netcasts & stOldHeader.title & "\big_aa.img") Then
                Try
                    ' The image is copied, as one read from a stream needs that stream open for as
                    ' long as it is drawn; Using closes the file either way.
                    Using oFileStream As New System.IO.FileStream(Module1.path_netcasts & stOldHeader.title & "\big_aa.img", System.IO.FileMode.Open)
                        img = New Bitmap(Drawing.Image.FromStream(oFileStream))
                    End Using
                Catch myEx As Exception
                    img = My.Resources.logo
                End Try
            Else
                img = My.Resources.logo
            End If
            PictureBox1.Image = img

            ' Prepare the listview
            lvAddNetcast.Items.Clear()
            lvAddNetcast.View = View.Details
            lvAddNetcast.Update()
        Catch

        End Try
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Runs after Load, so stOldHeader is already set. Collects titles already fetched, loads the
    ''' feed, then fills and colours the listview.
    ''' </summary>
    Private Sub Diag_Netcast_options_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        Dim this_episode As New Episode_items
        Dim this_title As String = ""
        Dim this_netcast As String = ""
        Dim prev_titles As ArrayList
        Dim ind As Integer = 0
        Dim lvItem As ListViewItem
        Dim txt_color As Color
        Dim item As ListViewItem
        Dim reader As StreamReader
        Dim tint_row As Boolean = True

        prev_titles = New ArrayList
        txt_color = Color.Orange

        lbl_title.Text = "Connecting ...."
        pnlWait.Visible = True
        ' DoEvents lets the wait panel paint before the blocking file and network work starts.
        Application.DoEvents()

        ' Add any previously added episodes to the array
        Try
            ' Records in new_netcasts.dat are six lines: netcast title, episode title, then four
            ' lines that are skipped. A missing file just leaves prev_titles shorter.
            reader = File.OpenText(Module1.path_data & "new_netcasts.dat")
            While reader.Peek >= 0
                this_netcast = reader.ReadLine
                this_title = reader.ReadLine
                reader.ReadLine()
                reader.ReadLine()
                reader.ReadLine()
                reader.ReadLine()
                If this_netcast.Equals(stOldHeader.title) Then
                    prev_titles.Add(this_title)
                End If
            End While
            reader.Close()
        Catch myex As Exception
        End Try
        Try
            ' old_netcasts.dat uses three-line records with the same first two fields.
            reader = File.OpenText(Module1.path_data & "old_netcasts.dat")
            While reader.Peek >= 0
                this_netcast = reader.ReadLine
                this_title = reader.ReadLine
                reader.ReadLine()
                If this_netcast.Equals(stOldHeader.title) Then
                    prev_titles.Add(this_title)
                End If
            End While
            reader.Close()
        Catch myex As Exception
        End Try

        ' get the data from website   
        Dim response As WebResponse = Nothing
        Try
            Dim myXmlNode As XmlNode
            Dim myWebRequest As WebRequest = WebRequest.Create(stOldHeader.netcast_url)
            Dim itemNode As XmlNode
            Dim myXmlDocument As XmlDocument
            Dim myXmlNodelist As XmlNodeList

            ' Assign proxy data if active
            If Not Module1.proxy_port.Equals("No Proxy") Then
                Dim this_proxy As New WebProxy(Module1.proxy_addr & ":" & Module1.proxy_port, True)
                this_proxy.Credentials = New NetworkCredential(Module1.proxy_uid, Module1.proxy_pwd)
                myWebRequest.Proxy = this_proxy
            End If

            response = myWebRequest.GetResponse
            Dim stream As IO.Stream = response.GetResponseStream
            myXmlDocument = New XmlDocument
            ' With no resolver, loading the feed does not fetch external DTDs or entities it
            ' names.
            myXmlDocument.XmlResolver = Nothing
            myXmlDocument.Load(stream)

            Form1.sleep_do(1000)

            ' get the channel values
            itemNode = myXmlDocument.SelectSingleNode("rss/channel/title")
            itemNode = myXmlDocument.SelectSingleNode("rss/channel/description")

            ' get the individual Netcast episodes
            myXmlNodelist = myXmlDocument.SelectNodes("rss/channel/item")
            lvAddNetcast.Items.Clear()

            ' Fill the array with the values
            For Each myXmlNode In myXmlNodelist
                Try
                    itemNode = myXmlNode.SelectSingleNode("title")
                    this_episode.title = itemNode.InnerText
                    this_episode.title = System.Text.RegularExpressions.Regex.Replace(this_episode.title, "[\n]", "")
                    ' After newlines go, anything but word characters, spaces, dots, @ and hyphens
                    ' is removed, so "Ep. 5: Intro!" becomes "Ep. 5 Intro".
                    this_episode.title = System.Text.RegularExpressions.Regex.Replace(this_episode.title, "[^\w\x20\.@-]", "")

                    itemNode = myXmlNode.SelectSingleNode("pubDate")
                    this_episode.pub_date = itemNode.InnerText

                    ' get the enclosure url
                    itemNode = myXmlNode.SelectSingleNode("enclosure")
                    Dim attrCollection As XmlAttributeCollection = itemNode.Attributes
                    Dim attr As XmlAttribute = attrCollection("url")
                    this_episode.file_name = attr.InnerText

                    ' Add item to array list
                    alEpisodes.Add(this_episode)
                Catch myEx As Exception
                End Try
            Next
            ' clean up
            stream.Close()
            response.Close()
        Catch myex As Exception
            ' A failed request shows the warning, and the sort step below still runs with whatever
            ' alEpisodes holds.
            If response IsNot Nothing Then response.Close()
            lbl_title.Text = ""
            pnlWait.Visible = False
            MsgBox("Warning! Unable to get Netcast data from the website. Please try later.", MsgBoxStyle.Exclamation)
        End Try

        ' Ensure correct date sort
        Try
            ' Only the first and last dates are compared: if the feed runs oldest to newest the
            ' list is reversed, so the newest end comes first. An empty list throws here and lands
            ' in the Catch.
            this_episode = CType(alEpisodes(0), Episode_items)
            Dim txt_ind As Integer
            Dim tmpType As String
            Dim date2, lastDate As Date
            Dim date1 As Date = Form1.FixDate(this_episode.pub_date)
            this_episode = CType(alEpisodes(alEpisodes.Count - 1), Episode_items)
            date2 = Form1.FixDate(this_episode.pub_date)
            If date1 < date2 Then
                alEpisodes.Reverse()
            End If

            ' Add selections to the listview
            tmpType = ""
            txt_ind = 0
            lastDate = Form1.FixDate(stOldHeader.last_cast_date)

            For Each this_episode In alEpisodes
                ' display the data in the listview
                lvItem = lvAddNetcast.Items.Add(this_episode.title)
                lvItem.SubItems.Add(this_episode.pub_date)
                tmpType = this_episode.file_name
                ' The type column is the text after the last dot of the enclosure url, so
                ' ".../show.mp3" gives "mp3"; a url with no dot gives LastIndexOf -1, start 0, and
                ' the whole url.
                txt_ind = tmpType.LastIndexOf(".") + 1
                tmpType = tmpType.Substring(txt_ind, tmpType.Length - txt_ind)
                lvItem.SubItems.Add(tmpType)

                ' mark any previously selected episode in green
                For Each this_title In prev_titles
                    If this_episode.title.Equals(this_title) Then
                        lvItem.ForeColor = Color.Green
                        Exit For
                    End If
                Next

                ' Color the last downloaded episode
                If Form1.FixDate(this_episode.pub_date) >= lastDate Then
                    item_ind = lvItem.Index
                    If lvItem.ForeColor <> Color.Green Then
                        txt_color = Color.DarkOrange
                    Else
                        txt_color = Color.Orange
                    End If
                End If
            Next
            ' Set the list item color
            Do While ind < lvAddNetcast.Items.Count
                item = lvAddNetcast.Items(ind)
                If tint_row Then
                    item.BackColor = Color.FromArgb(239, 236, 188)
                    tint_row = False
                Else
                    item.BackColor = Color.White
                    tint_row = True
                End If
                ind += 1
            Loop
            lvAddNetcast.Update()

            ' Hilight the initial start point
            lvItem = lvAddNetcast.Items(item_ind)
            lvItem.ForeColor = txt_color
            lvAddNetcast.TopItem = lvItem
            lvAddNetcast.Update()

            lbl_title.Text = ""
            pnlWait.Visible = False
            Application.DoEvents()
        Catch myex As Exception
            ' A feed with no usable items ends here, and the wait panel must not stay up.
            lbl_title.Text = ""
            pnlWait.Visible = False
        End Try

    End Sub

    ''' <summary>
    ''' Closes without saving anything.
    ''' </summary>
    Private Sub btnJustExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnJustExit.Click
        Me.Close()
        Me.Dispose()
    End Sub
    ''' <summary>
    ''' Compares the selected row, group and keep with what Load and Shown recorded, and saves only
    ''' if one differs. With no row selected it returns at once and the form stays open; otherwise
    ''' the form closes afterwards, whether or not anything was saved.
    ''' </summary>
    Private Sub btnSubscribe_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSubscribe.Click
        Dim strKeep As String = ""
        Dim strGroup As String = ""
        Dim ind As Integer = 0
        Dim doSave As Boolean = False
        Dim sel_date As Date
        Dim sel_episode As Episode_items
        Dim this_header As Netcast_header = stOldHeader
        Dim stw As StreamWriter = Nothing
        Dim oldheader As Netcast_header

        Try
            ' test for any selections otherwise exit
            Dim idx As ListView.SelectedIndexCollection = lvAddNetcast.SelectedIndices
            If idx.Count = 0 Then
                Exit Sub   ' No items are selected 
            End If

            ' Choosing a row other than the start sets last_cast_date to one second before that
            ' episode's date, so the episode falls strictly after the stored date: 10:00:00 is
            ' stored as 09:59:59.
            If idx(0) <> item_ind Then
                doSave = True
                sel_episode = CType(alEpisodes(idx(0)), Episode_items)
                sel_date = Form1.FixDate(sel_episode.pub_date)
                sel_date = sel_date.AddSeconds(-1)
                this_header.last_cast_date = sel_date.ToString
            End If

            If group_val <> num_group.Value Then
                doSave = True
            End If

            If keep_val <> check_keep.Checked Then
                doSave = True
            End If

            If doSave Then
                ' set the group Values
                If num_group.Value > 9 Then
                    strGroup = "GROUP" & num_group.Value.ToString
                Else
                    strGroup = "GROUP0" & num_group.Value.ToString
                End If

                ' Set the keep value
                If check_keep.Checked Then
                    strKeep = "KEEPY"
                Else
                    strKeep = "KEEPN"
                End If

                ' Set the header details
                this_header.activity_type = strGroup & " " & strKeep

                ' Now update the cached data
                ind = Module1.galHeader.IndexOf(stOldHeader)
                Module1.galHeader(ind) = this_header

                ' Save the file
                Try
                    ' Each header is written as eight lines in this fixed order, and CreateText
                    ' replaces the previous file. On failure the user is warned and the writer
                    ' closed, leaving whatever was already written.
                    stw = File.CreateText(Module1.path_data & "netcast_header.dat")
                    For Each oldheader In Module1.galHeader
                        this_header = oldheader
                        stw.WriteLine(this_header.netcast_url)
                        stw.WriteLine(this_header.title)
                        stw.WriteLine(this_header.description)
                        stw.WriteLine(this_header.last_cast_date)
                        stw.WriteLine(this_header.xml_type)
                        stw.WriteLine(this_header.activity_type)
                        stw.WriteLine(this_header.last_scan_date)
                        stw.WriteLine(this_header.owners)
                    Next
                    stw.Close()
                Catch myex As Exception
                    MsgBox("Warning! There is a problem with the NetcastXpress data files. Please restore from backup to " & My.Settings.nx_root, MsgBoxStyle.Critical)
                    If stw IsNot Nothing Then stw.Close()
                End Try
            End If
        Catch myEx As Exception
        End Try

        Me.Close()
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' Colours: Green marks fetched episodes and Black unfetched ones, while Orange and DarkOrange
    ''' mark the chosen start among fetched and unfetched. Each start colour is first turned back to
    ''' its plain one, then the clicked row takes the start colour that matches its fetched state.
    ''' </summary>
    Private Sub lvAddNetcast_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lvAddNetcast.MouseUp
        Dim lvIndex As Integer = 0
        Dim lvItem As ListViewItem

        Try
            ' test for any selections otherwise exit
            Dim idx As ListView.SelectedIndexCollection = lvAddNetcast.SelectedIndices
            If idx.Count = 0 Then
                Exit Sub   ' No items are selected 
            End If

            ' reset the colors
            For lvIndex = 0 To lvAddNetcast.Items.Count - 1
                lvItem = lvAddNetcast.Items(lvIndex)
                If lvItem.ForeColor = Color.Orange Then
                    lvItem.ForeColor = Color.Green
                ElseIf lvItem.ForeColor = Color.DarkOrange Then
                    lvItem.ForeColor = Color.Black
                End If
            Next lvIndex
            lvItem = lvAddNetcast.Items(idx.Item(0))
            If lvItem.ForeColor = Color.Green Then
                lvItem.ForeColor = Color.Orange
            Else
                lvItem.ForeColor = Color.DarkOrange
            End If
            lvAddNetcast.Update()
            Application.DoEvents()
            num_group.Focus()
        Catch
        End Try
    End Sub

    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHelp.Click
        ' Process.Start hands the address to the shell, which opens it with the default handler.
        System.Diagnostics.Process.Start("www.support.example\support_nx1_nxoptions.html")
    End Sub
End Class
