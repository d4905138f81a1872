''' <summary>
''' Reads an RSS feed from the URL the user types and shows the channel's title, cover art and
''' episodes. On Subscribe it adds a new subscription header to the shared galHeader list and
''' rewrites the header data file. btnGetRSS_Click fills stNetcast_header and alNetcasts, and
''' btnSubscribe_Click relies on the list view rows being in the same order as alNetcasts, because
''' it uses the selected row index directly as an index into that list. Cover art goes into a
''' Temp_nx_aa folder under path_netcasts, which the FormClosing handler deletes. sort_header
''' reorders galHeader by last_scan_date and writes every header as eight lines to
''' netcast_header.dat.
''' </summary>
Public Class Add_netcast_form

    ''' <summary>
    ''' Filled in by btnGetRSS_Click with the URL, channel title and description, then completed by
    ''' btnSubscribe_Click before it is added to galHeader.
    ''' </summary>
    Public stNetcast_header As Netcast_header
    ''' <summary>
    ''' Episodes read from the feed, possibly reversed so the newest comes first, and kept in the
    ''' same order as the rows of lvAddNetcast, so a row index is also an index into this list.
    ''' </summary>
    Public alNetcasts As New ArrayList

    ''' <summary>
    ''' Downloads and parses the feed, then fills the header, cover art and episode list. Any
    ''' failure in the main block, such as a network error, bad XML, a missing channel title or
    ''' description, or a feed with no complete items, lands in the outer Catch. That Catch closes
    ''' the response and shows one warning, and the non-mp3 warning and row tinting still run
    ''' afterwards.
    ''' </summary>
    Private Sub btnGetRSS_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGetRSS.Click

        Dim cursor_cnt As Integer
        Dim lstItem As ListViewItem
        Dim has_non_mp3 As Boolean = False
        Dim stNetcast_items As New Netcast_items
        Dim art_image As Image
        Dim node_image As Xml.XmlNode
        Dim tint_row As Boolean = True

        lbl_title.Text = "Connecting ...."
        pnlWait.Visible = True
        ' DoEvents lets the wait panel and label paint before the blocking web request starts.
        Application.DoEvents()

        stNetcast_header.netcast_url = txtRssUrl.Text
        If stNetcast_header.netcast_url <> "" Then
            Dim WSRes As Net.WebResponse = Nothing
            Try
                Dim WSReq As Net.WebRequest = Net.WebRequest.Create(stNetcast_header.netcast_url)
                ' proxy_port holds "No Proxy" when no proxy is set up. Otherwise the address and
                ' port are joined as "host:port" and the stored credentials are attached, and the
                ' second argument True bypasses the proxy for local addresses.
                If Not proxy_port.Equals("No Proxy") Then
                    Dim proxy As New Net.WebProxy(proxy_addr + ":" + proxy_port, True)
                    proxy.Credentials = New Net.NetworkCredential(proxy_uid, proxy_pwd)
                    WSReq.Proxy = proxy
                End If
                WSRes = WSReq.GetResponse
                Dim netStream As IO.Stream = WSRes.GetResponseStream
                Dim doc As Xml.XmlDocument = New Xml.XmlDocument
                Dim n_node As Xml.XmlNode
                Dim nodelist As Xml.XmlNodeList

                ' With no resolver, Load does not fetch any external DTDs or entities that the
                ' feed refers to.
                doc.XmlResolver = Nothing
                doc.Load(netStream)
                Form1.sleep_do(500)

                'get the name & description of Netcast
                n_node = doc.SelectSingleNode("rss/channel/title")
                ' If the channel has no title or description, SelectSingleNode returns Nothing and
                ' the InnerText access throws into the outer Catch.
                stNetcast_header.title = n_node.InnerText
                n_node = doc.SelectSingleNode("rss/channel/description")
                stNetcast_header.description = n_node.InnerText
                'get the list of episodes and build the list
                nodelist = doc.SelectNodes("rss/channel/item")
                Dim file_name As String = ""
                Dim tag_pos As Integer = 0
                Dim cut_pos As Integer = 0
                Dim net_file As String = ""
                Dim t_node As Xml.XmlNode = doc.SelectSingleNode("rss/channel")
                net_file = ""
                cut_pos = 0
                tag_pos = 0
                Try
                    ' The temp folder is created if needed and any earlier big_aa.img is removed,
                    ' so a file found there after the lookups below belongs to this feed. Errors
                    ' in this step are ignored.
                    If Not IO.Directory.Exists(path_netcasts + "Temp_nx_aa") Then
                        IO.Directory.CreateDirectory(path_netcasts + "Temp_nx_aa")
                    End If
                    IO.File.Delete(path_netcasts + "Temp_nx_aa\big_aa.img")
                Catch ex As Exception

                End Try
                ' Art sources are tried in turn, each one only while net_file is still empty: the
                ' itunes:image href, a media:thumbnail url, the image/url child and finally an
                ' itunes:link rel="image" href. A failed download resets net_file so the next
                ' source is tried. 19 is the length of the search text, so the substring starts
                ' just after the opening quote and stops at the next quote.
                tag_pos = t_node.OuterXml.ToString.IndexOf("itunes:image href=""")
                If tag_pos > -1 Then
                    cut_pos = t_node.OuterXml.ToString.IndexOf(""""c, tag_pos + 19)
                    net_file = t_node.OuterXml.ToString.Substring(tag_pos + 19, cut_pos - (tag_pos + 19))
                    If Not Form1.downloadFile("Temp_nx_aa", net_file) Then net_file = ""
                End If

                If net_file.Equals("") Then
                    ' 21 is the length of the text media:thumbnail url=" so the substring starts
                    ' right after its quote.
                    tag_pos = t_node.OuterXml.ToString.IndexOf("media:thumbnail url=""")
                    If tag_pos > -1 Then
                        cut_pos = t_node.OuterXml.ToString.IndexOf(""""c, tag_pos + 21)
                        net_file = t_node.OuterXml.ToString.Substring(tag_pos + 21, cut_pos - (tag_pos + 21))
                        If Not Form1.downloadFile("Temp_nx_aa", net_file) Then net_file = ""
                    End If
                End If

                If net_file.Equals("") Then
                    Try
                        ' When there is no image/url child, node_image is Nothing and the
                        ' exception is swallowed, which leaves net_file empty for the next source.
                        node_image = t_node.SelectSingleNode("image/url")
                        net_file = node_image.InnerText
                        If Not Form1.downloadFile("Temp_nx_aa", net_file) Then net_file = ""
                    Catch ex As Exception

                    End Try
                End If
                If net_file.Equals("") Then
                    tag_pos = t_node.OuterXml.ToString.IndexOf("itunes:link rel=""image")
                    If tag_pos > -1 Then
                        ' Looks for href=" from the rel match onward, and the offset of 6 skips
                        ' exactly that text.
                        tag_pos = t_node.OuterXml.ToString.IndexOf("href=""", tag_pos)
                        If tag_pos > -1 Then
                            cut_pos = t_node.OuterXml.ToString.IndexOf(""""c, tag_pos + 6)
                            net_file = t_node.OuterXml.ToString.Substring(tag_pos + 6, cut_pos - (tag_pos + 6))
                            If Not Form1.downloadFile("Temp_nx_aa", net_file) Then net_file = ""
                        End If
                    End If
                End If
                Try
                    ' If the file is missing or cannot be read as an image, the built-in logo is
                    ' shown instead.
                    If IO.File.Exists(path_netcasts + "Temp_nx_aa\big_aa.img") Then
                        Try
                            ' The image is copied, as one read from a stream needs that stream
                            ' open for as long as it is drawn; Using closes the file either way.
                            Using albumFile As New IO.FileStream(path_netcasts + "Temp_nx_aa\big_aa.img", IO.FileMode.Open)
                                art_image = New Bitmap(Image.FromStream(albumFile))
                            End Using
                        Catch ex As Exception
                            art_image = My.Resources.logo
                        End Try
                    Else
                        art_image = My.Resources.logo
                    End If
                    PictureBox1.Image = art_image
                Catch ex As Exception

                End Try
                Application.DoEvents()
                ' Both lists are cleared first, so a second lookup replaces the earlier episodes
                ' rather than adding to them.
                alNetcasts.Clear()
                lvAddNetcast.Items.Clear()
                lvAddNetcast.Refresh()
                Dim stNetcast_items2 As Netcast_items

                'build list of netcast episodes
                For Each n_node In nodelist
                    ' An item with no title, pubDate or enclosure, or an enclosure with no url
                    ' attribute, throws on the Nothing node and is skipped. So alNetcasts holds
                    ' only complete items.
                    Try
                        Dim n_node3 As Xml.XmlNode
                        Dim at As Xml.XmlAttribute
                        Dim at_list As Xml.XmlAttributeCollection
                        n_node3 = n_node.SelectSingleNode("title")
                        stNetcast_items2.title = n_node3.InnerText
                        n_node3 = n_node.SelectSingleNode("pubDate")
                        stNetcast_items2.pub_date = n_node3.InnerText
                        n_node3 = n_node.SelectSingleNode("enclosure")
                        at_list = n_node3.Attributes
                        at = at_list("url")
                        stNetcast_items2.file_name = at.InnerText
                        alNetcasts.Add(stNetcast_items2)
                    Catch ex As Exception
                        'Bad item in list. We dont like it, we skip it
                    End Try
                Next
                netStream.Close()
                WSRes.Close()

                'make sure that the alNetcasts array is ordered by date with the oldest at the bottom. 
                'The episodes toward the bottom of the file are usually the newest
                'But it depends on the XML which is often out of order so we ensure the data is in the right date order
                stNetcast_items = alNetcasts.Item(0)
                Dim dt_newest As DateTime = Form1.FixDate(stNetcast_items.pub_date)
                'we take the first item and last item in the list and compare them to find out which is newest
                stNetcast_items = alNetcasts.Item(alNetcasts.Count - 1)
                Dim dt_oldest As DateTime = Form1.FixDate(stNetcast_items.pub_date)
                'if the top of the array is older then reverse the array order
                If dt_newest < dt_oldest Then
                    alNetcasts.Reverse()
                End If
                pnlWait.Visible = False
                'now update the display with the data in the correct order
                For Each stNetcast_items In alNetcasts
                    file_name = stNetcast_items.file_name
                    ' The type column is the three characters after the last dot, so
                    ' ".../ep1.mp3?x=1" gives "mp3" and "show.m4a" gives "m4a". With no dot,
                    ' LastIndexOf gives -1, cut_pos becomes 0 and the first three characters
                    ' ("htt") are used, which also sets the non-mp3 flag.
                    cut_pos = file_name.LastIndexOf(".") + 1
                    file_name = file_name.Substring(cut_pos, 3)
                    If Not file_name.ToLower.Equals("mp3") Then has_non_mp3 = True
                    lstItem = lvAddNetcast.Items.Add(stNetcast_items.title)
                    lstItem.SubItems.Add(stNetcast_items.pub_date)
                    lstItem.SubItems.Add(file_name)
                Next
                lbl_title.Text = stNetcast_header.title
            Catch ex As Exception
                ' WSRes is still Nothing if the request failed before any response arrived.
                If WSRes IsNot Nothing Then WSRes.Close()
                pnlWait.Visible = False
                MsgBox("Warning! Unable to get Netcast data from the website. Please try later.", MsgBoxStyle.Exclamation)
            End Try

            'check if we have non-mp3 as we dont like that either
            If has_non_mp3 Then MsgBox("Warning! There are episodes in this Netcast that are not in mp3 format. NetcastXpress will skip non mp3 episodes.", MsgBoxStyle.Exclamation)

            Try
                ' Alternates row backgrounds, starting with the tinted colour on row 0; an empty
                ' list leaves the loop at once.
                While cursor_cnt < lvAddNetcast.Items.Count
                    lstItem = lvAddNetcast.Items.Item(cursor_cnt)
                    'colour the background. Makes the list easier to read
                    If tint_row Then
                        lstItem.BackColor = Color.FromArgb(239, 236, 188)
                        tint_row = False
                    Else
                        lstItem.BackColor = Color.White
                        tint_row = True
                    End If
                    cursor_cnt = cursor_cnt + 1
                End While
                lvAddNetcast.Update()
            Catch ex As Exception

            End Try

        End If

    End Sub

    Private Sub Add_netcast_form_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        'get rid of temp directory
        Try
            ' The recursive delete removes any downloaded art together with the folder. Failures,
            ' such as the folder not existing, are ignored.
            IO.Directory.Delete(path_netcasts + "Temp_nx_aa", True)
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Resets every input each time the form loads and shows the built-in logo until a feed is
    ''' read.
    ''' </summary>
    Private Sub Add_netcast_form_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lvAddNetcast.Items.Clear()
        lvAddNetcast.View = View.Details
        lbl_title.Text = ""
        txtRssUrl.Text = ""
        num_group.Value = 1
        check_keep.Checked = False
        PictureBox1.Image = My.Resources.logo
    End Sub

    ''' <summary>
    ''' Makes the selected episode the starting point of a new subscription and saves the header.
    ''' The selected row index is used directly as the index into alNetcasts and is also stored as
    ''' text in owners.
    ''' </summary>
    Private Sub btnSubscribe_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSubscribe.Click

        Dim lvSelectedIndices As ListView.SelectedIndexCollection
        Dim index As Integer
        Dim stNetcast_items As New Netcast_items
        Dim stNetcast_header As New Netcast_header
        Dim lastcast_date As DateTime

        lvSelectedIndices = lvAddNetcast.SelectedIndices
        If lvSelectedIndices.Count = 0 Then
            MsgBox("Warning! Please click on the episode you would like to start receiving from then select 'Subscribe'", MsgBoxStyle.Exclamation)
        Else
            index = lvSelectedIndices.Item(0)
            stNetcast_items = alNetcasts.Item(index)
            Me.stNetcast_header.owners = index.ToString
            lastcast_date = Form1.FixDate(stNetcast_items.pub_date)
            ' Taking one second off keeps the chosen episode strictly later than the stored
            ' last_cast_date.
            lastcast_date = lastcast_date.AddSeconds(-1)
            Me.stNetcast_header.last_cast_date = lastcast_date.ToString

            ' If no title was read from a feed, no header is saved, but the directory creation and
            ' Close below still run.
            If Not Me.stNetcast_header.title = "" Then
                Try
                    Me.stNetcast_header.netcast_url = System.Text.RegularExpressions.Regex.Replace(Me.stNetcast_header.netcast_url, "[\n]", "")
                    ' First, non-word characters are dropped from the first three characters only.
                    ' Then anything but word characters, spaces, dots, @ and hyphens is dropped
                    ' from the whole title, so "  #My Show: Ep!" becomes "My Show Ep". A title
                    ' shorter than three characters makes Substring throw and reach the Catch
                    ' below.
                    Me.stNetcast_header.title = System.Text.RegularExpressions.Regex.Replace(Me.stNetcast_header.title.Substring(0, 3), "[^\w]", "") + Me.stNetcast_header.title.Substring(3)
                    Me.stNetcast_header.title = System.Text.RegularExpressions.Regex.Replace(Me.stNetcast_header.title, "[^\w\x20\.@-]", "")
                    Me.stNetcast_header.title = System.Text.RegularExpressions.Regex.Replace(Me.stNetcast_header.title, "[\n]", "")

                    ' The duplicate check uses the cleaned title, which is also used as the
                    ' directory name, and compares it exactly, so case matters. On a match the
                    ' form is reset but stays open.
                    For Each stNetcast_header In galHeader
                        If stNetcast_header.title.Equals(Me.stNetcast_header.title) Then
                            MsgBox("Warning! You have already subscribed to this Netcast.", MsgBoxStyle.Exclamation)
                            lvAddNetcast.Items.Clear()
                            lvAddNetcast.View = View.Details
                            lbl_title.Text = ""
                            txtRssUrl.Text = ""
                            num_group.Value = 1
                            check_keep.Checked = False
                            Exit Sub
                        End If
                    Next
                    Me.stNetcast_header.description = "Description"

                    Me.stNetcast_header.last_cast_date = System.Text.RegularExpressions.Regex.Replace(Me.stNetcast_header.last_cast_date, "[\n]", "")
                    Me.stNetcast_header.xml_type = "XML Type"

                    ' The group number is padded to two digits and a keep flag is added. For
                    ' example, group 5 unchecked gives "GROUP05 KEEPN" and group 12 checked gives
                    ' "GROUP12 KEEPY".
                    If num_group.Value > 9 Then
                        Me.stNetcast_header.activity_type = "GROUP" + num_group.Value.ToString

                    Else
                        Me.stNetcast_header.activity_type = "GROUP0" + num_group.Value.ToString
                    End If
                    If check_keep.Checked Then
                        Me.stNetcast_header.activity_type = Me.stNetcast_header.activity_type + " KEEPY"
                    Else
                        Me.stNetcast_header.activity_type = Me.stNetcast_header.activity_type + " KEEPN"
                    End If

                    'set the last scan date to a date in the past to enable the new write to trigger soon
                    Me.stNetcast_header.last_scan_date = "01/01/2000"
                    'add new header to the header data list in memory then sort and rewrite entire header file
                    galHeader.Add(Me.stNetcast_header)
                    ' sort_header reorders galHeader and rewrites the whole data file, including
                    ' this new entry.
                    sort_header()
                Catch ex As Exception
                    MsgBox("Warning! There is a problem with the NetcastXpress data files. Please restore from backup to " + My.Settings.nx_root, MsgBoxStyle.Critical)

                End Try
            End If
            'create a directory for the newly added Netcast 
            My.Computer.FileSystem.CreateDirectory(path_netcasts + Me.stNetcast_header.title)
            Me.Close()

        End If

    End Sub

    ''' <summary>
    ''' Sorts galHeader by last_scan_date, then rotates it so it starts at the entry that was first
    ''' before sorting, and rewrites netcast_header.dat from it. Errors during sorting are swallowed
    ''' silently, and only write errors show a message.
    ''' </summary>
    Function sort_header() As VariantType
        'the header list will normally be in order of title if downloaded from the server

        Dim stNetcast_header As New Netcast_header
        Dim cursor_cnt As Integer
        Dim compare_title As String = ""
        Dim newest_date As DateTime
        Dim curr_date As DateTime
        Dim newest_pos As Integer = 0
        Dim newestArray As New ArrayList
        
        Try
            stNetcast_header = galHeader.Item(0)
            compare_title = stNetcast_header.title
            ' Each pass scans the remaining entries for the earliest last_scan_date before Now, so
            ' newest_date ends up holding the earliest date found. That entry is moved to
            ' newestArray and removed from galHeader, which leaves newestArray in ascending date
            ' order.
            While galHeader.Count > 0
                'get the newest date code in the galHeader arraylist and add them to
                'another arrayList.  When we've gone through the galHeader, add them back 
                'in sorted order
                newest_date = Now
                For cursor_cnt = 0 To galHeader.Count - 1
                    stNetcast_header = galHeader.Item(cursor_cnt)
                    curr_date = Form1.FixDate(stNetcast_header.last_scan_date)
                    If curr_date < newest_date Then
                        newest_date = curr_date
                        newest_pos = cursor_cnt
                    End If
                Next
                stNetcast_header = galHeader.Item(newest_pos)
                newestArray.Add(stNetcast_header)
                galHeader.RemoveAt(newest_pos)
            End While
            'add the entries from the newestArray back into galHeader so that the list is in chronological order with the newest at the bottom
            galHeader.Clear()
            ' Finds where the entry that was first before sorting ended up in the sorted list.
            For cursor_cnt = 0 To newestArray.Count - 1
                stNetcast_header = newestArray(cursor_cnt)
                If stNetcast_header.title.Equals(compare_title) Then
                    newest_pos = cursor_cnt
                    Exit For
                End If
            Next

            ' These two loops rotate the sorted list, so sorted [A, B, C, D] with C first before
            ' sorting becomes [C, D, A, B].
            For cursor_cnt = newest_pos To newestArray.Count - 1
                stNetcast_header = newestArray(cursor_cnt)
                galHeader.Add(stNetcast_header)
            Next

            For cursor_cnt = 0 To newest_pos - 1
                stNetcast_header = newestArray(cursor_cnt)
                galHeader.Add(stNetcast_header)
            Next

            Try
                'create the new header download list.
                'delete the old one which will only have the original downloadable items. We will not update on run time
                'just use the original downloadable list. If the Netcast details change due  to site upgrades, then the user has to delete and re-sub to the Netcast.
                Dim stream_out As IO.StreamWriter
                ' CreateText overwrites the file. Each header is written as eight lines in a fixed
                ' order: URL, title, description, last cast date, XML type, activity type, last
                ' scan date and owners. Code that reads the file must use the same order.
                stream_out = IO.File.CreateText(path_data + "netcast_header.dat")
                For cursor_cnt = 0 To galHeader.Count - 1
                    stNetcast_header = galHeader.Item(cursor_cnt)
                    stream_out.WriteLine(stNetcast_header.netcast_url)
                    stream_out.WriteLine(stNetcast_header.title)
                    stream_out.WriteLine(stNetcast_header.description)
                    stream_out.WriteLine(stNetcast_header.last_cast_date)
                    stream_out.WriteLine(stNetcast_header.xml_type)
                    stream_out.WriteLine(stNetcast_header.activity_type)
                    stream_out.WriteLine(stNetcast_header.last_scan_date)
                    stream_out.WriteLine(stNetcast_header.owners)
                Next
                stream_out.Close()
            Catch ex As Exception
                MsgBox("Warning! There is a problem with the NetcastXpress data files. Please restore from backup to " + My.Settings.nx_root, MsgBoxStyle.Critical)

            End Try

        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Closes the form without saving anything.
    ''' </summary>
    Private Sub btnJustExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnJustExit.Click
        Me.Close()
        Me.Dispose()

    End Sub

    ''' <summary>
    ''' Marks the selected row in dark orange and turns any earlier orange row back to black. It
    ''' then moves focus to the group selector so that choosing a group comes next.
    ''' </summary>
    Private Sub lvAddNetcast_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lvAddNetcast.MouseUp

        Dim cursor_cnt As Integer = 0
        Dim lstItem As ListViewItem
        Try
            Dim lvSelectedIndices As ListView.SelectedIndexCollection
            lvSelectedIndices = lvAddNetcast.SelectedIndices
            If lvSelectedIndices.Count = 0 Then Exit Sub
            'make previously highlighted line back to black
            For cursor_cnt = 0 To lvAddNetcast.Items.Count - 1
                lstItem = lvAddNetcast.Items.Item(cursor_cnt)
                If lstItem.ForeColor = Color.DarkOrange Then lstItem.ForeColor = Color.Black
            Next
            'make the current one orange
            lstItem = lvAddNetcast.Items.Item(lvSelectedIndices.Item(0))
            lstItem.ForeColor = Color.DarkOrange
            lvAddNetcast.Update()
            Application.DoEvents()
            num_group.Focus()
        Catch ex As Exception

        End Try
        
    End Sub

    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHelp.Click
        ' Opens the help page through the shell's default handler.
        Process.Start("www.alrolor.com\support_nx1_add.html")

    End Sub

    
End Class
