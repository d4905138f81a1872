' Runs one scan step over a list of RSS feeds: it picks the non-REMOVE header with the oldest last
' scan date, fetches that feed, refreshes its cover art, and downloads at most one new MP3
' episode. State is shared with other code through galHeader, the lv1 list view and three
' line-based data files (queued items, archived items and headers). Each of these is guarded by a
' boolean lock flag that is waited on with sleep_do, set, and cleared after use. Before scanning,
' REMOVE headers with no pending queue entries are deleted from disk and from the header file. The
' new episode is appended to the queue file and shown in the list, and the scanned header is
' written back with a new last scan date.
Option Explicit On
Option Strict On
Imports System.Math
Imports System.IO
Imports System.Net
Imports System.Drawing
Imports System.Drawing.Bitmap
Imports System.Drawing.Image
Imports System.Drawing.Imaging
Imports System.Xml

Partial Public Class Form1

    ''' <summary>
    ''' Returns 1 when the downloaded file is more than 500 bytes shorter than the expected size,
    ''' and 0 in every other case. Early exits and Exit Function also yield 0.
    ''' </summary>
    Function get_netcasts() As Integer

        Dim aa_image As Image
        Dim item_pending As Boolean
        Dim remove_indexes As ArrayList
        Dim get_cover_art As Boolean
        Dim header_title_list As ArrayList
        Dim items_header_out_list As ArrayList
        Dim candidate_list As ArrayList
        Dim web_response As System.Net.WebResponse = Nothing
        Dim feed_request As System.Net.WebRequest
        ' The array has 20481 elements, but each Read asks for at most 20480 bytes.
        Dim bytebuffer(20480) As Byte
        Dim bytebuffer_length As Integer

        Dim items_archive As Netcast_archive
        Dim items_archive_out As Netcast_archive
        Dim items_header As Netcast_header
        Dim dummy_header As Netcast_header
        Dim items_items_out As Netcast_items
        Dim check_items As Netcast_items

        Dim archive_list As ArrayList
        Dim check_file_name As String
        Dim temp_url_items As String = ""

        Dim dummy_items As Netcast_items
        Dim headers_copy As ArrayList
        Dim saved_headers As ArrayList
        Dim active_list As ArrayList
        Dim new_items As ArrayList
        Dim own_archive As ArrayList
        Dim aa_url As String
        Dim file_extn As String
        Dim match_pos As Integer
        Dim item_node As XmlNode
        Dim node_search As XmlNode
        Dim attr_list As XmlAttributeCollection
        Dim list_item As ListViewItem
        Dim wreq As WebRequest
        Dim lstream As Stream
        Dim pstream_out As FileStream
        Dim sr_in As StreamReader
        Dim sw1 As StreamWriter
        Dim temp_date As Date
        Dim cast_date As Date
        Dim received_bytes As Long
        Dim expected_size As Long
        Dim queue_dur As Long
        Dim temp_scan_date As Date
        Dim quote_pos As Integer
        Dim header_index As Integer
        Dim scan_index As Integer
        Dim cnt_header As Integer
        Dim list_pos As Integer
        Dim owners_num As Integer
        Dim size_error As Integer

        Dim attr As XmlAttribute
        Dim item_nodes As XmlNodeList
        Dim episode_found As Boolean
        Dim ledger_flag As Boolean
        Dim name_clash As Boolean
        Dim trailing_count As Integer
        Dim max_group_programmes As Integer

        remove_indexes = New ArrayList
        header_title_list = New ArrayList
        items_header_out_list = New ArrayList
        candidate_list = New ArrayList
        items_archive = New Netcast_archive
        items_archive_out = New Netcast_archive
        items_header = New Netcast_header
        dummy_header = New Netcast_header
        items_items_out = New Netcast_items
        archive_list = New ArrayList

        scan_index = 0
        cnt_header = 0
        queue_dur = 0
        received_bytes = 0
        max_group_programmes = 0
        ' Starts at -1 so it is never compared as a real count unless an episode was found and the
        ' count was reset to 0.
        trailing_count = -1
        ledger_flag = False
        bytebuffer_length = 0
        get_cover_art = False
        headers_copy = New ArrayList
        dummy_items = New Netcast_items
        file_extn = ""
        aa_url = ""
        episode_found = False
        expected_size = 0
        owners_num = 0
        size_error = 0
        item_pending = False
        match_pos = 0
        quote_pos = 0
        list_pos = 0
        active_list = New ArrayList()
        new_items = New ArrayList
        own_archive = New ArrayList()
        name_clash = False

        ' With no headers there is nothing to scan, so no file is touched and no lock is taken.
        If galHeader.Count <= 0 Then Return 0

        ' Each lock flag is held only around the file or list access it guards, and is waited on
        ' in 100 ms steps until the holder clears it.
        Do While lock_new_nc = True
            sleep_do(100)
        Loop

        lock_new_nc = True

        'Get the netcast download list

        Try
            ' Each queue record is six lines in the order read here, the same order used by the
            ' append near the end. A missing file leaves active_list empty, and the scan
            ' continues.
            sr_in = File.OpenText(path_data & new_netcasts)
            Do While sr_in.Peek >= 0

                dummy_items.netcast = sr_in.ReadLine()
                dummy_items.title = sr_in.ReadLine()
                dummy_items.file_name = sr_in.ReadLine()
                dummy_items.pub_date = sr_in.ReadLine()
                dummy_items.status = sr_in.ReadLine()
                dummy_items.duration = sr_in.ReadLine()

                active_list.Add(dummy_items)
            Loop
            sr_in.Close()

        Catch fnf_ex As FileNotFoundException
        Catch ex As Exception

        End Try


        lock_new_nc = False

        'Set up the search array

        header_index = 0

        For Each items_header In galHeader

            ' A REMOVE header is only deleted once no queue entry for its title has a status
            ' without both the #SP and #SF markers. Otherwise its index is skipped, and the
            ' removal is tried again on a later call.
            If items_header.activity_type.IndexOf("REMOVE") > -1 Then

                'See if there are any more from this netcast

                For Each dummy_items In active_list
                    ' A match requires an equal netcast title and a status containing neither #SP
                    ' nor #SF. The first such entry is enough to keep the header.
                    If ((dummy_items.netcast.Equals(items_header.title) And (dummy_items.status.IndexOf("#SP") = -1)) And (dummy_items.status.IndexOf("#SF") <= -1)) Then

                        item_pending = True

                        Exit For

                    End If
                Next

                If item_pending = False Then remove_indexes.Add(header_index)

            End If

            ' Reset for every header, so a pending item from one header does not protect the next.
            item_pending = False

            header_index = header_index + 1
        Next

        'Set up the new netcast header list

        If (remove_indexes.Count > 0) Then

            ' The headers are copied first because galHeader is cleared and rebuilt on each
            ' removal below. The indexes in remove_indexes refer to this copy.
            headers_copy.Clear()

            For Each items_header In galHeader
                headers_copy.Add(items_header)
            Next

            ' remove_indexes holds positions in headers_copy, not in galHeader, which shrinks as
            ' headers are removed.
            For Each header_index In remove_indexes

                items_header = CType(headers_copy(header_index), Netcast_header)

                Try
                    Dim folder_files() As String
                    ' Files are deleted first because Directory.Delete without the recursive flag
                    ' only removes an empty folder. Either failure is ignored.
                    folder_files = Directory.GetFiles(path_netcasts & items_header.title)
                    For Each folder_file As String In folder_files
                        File.Delete(folder_file)
                    Next
                Catch
                End Try

                Try
                    Directory.Delete(path_netcasts & items_header.title)


                Catch
                End Try


                Do While lock_nc_header = True
                    sleep_do(100)
                Loop

                lock_nc_header = True

                ' The header file is re-read and rewritten for each removal, so earlier removals
                ' in this loop are already on disk and stay out. If it cannot be read, the headers
                ' in memory, less this one, are written instead of a partial list.
                saved_headers = New ArrayList(galHeader)
                galHeader.Clear()

                Try
                    sr_in = File.OpenText(path_data & "netcast_header.dat")
                    Do While sr_in.Peek >= 0

                        dummy_header.netcast_url = sr_in.ReadLine()
                        dummy_header.title = sr_in.ReadLine()
                        dummy_header.description = sr_in.ReadLine()
                        dummy_header.last_cast_date = sr_in.ReadLine()
                        dummy_header.xml_type = sr_in.ReadLine()
                        dummy_header.activity_type = sr_in.ReadLine()
                        dummy_header.last_scan_date = sr_in.ReadLine()
                        dummy_header.owners = sr_in.ReadLine()

                        ' Every header except the one being removed is reloaded from disk, matched
                        ' on exact title.
                        If dummy_header.title.Equals(items_header.title) = False Then galHeader.Add(dummy_header)

                    Loop
                    sr_in.Close()

                Catch fnf_ex As FileNotFoundException

                    MsgBox("No netcast header file found", MsgBoxStyle.Exclamation)
                    lock_nc_header = False
                    ' Exit Function leaves the remaining removals undone and returns 0, with
                    ' galHeader left as cleared or partly reloaded.
                    Exit Function

                Catch ex As Exception

                    MsgBox("Error reading netcast_header.dat: " & ex.ToString, MsgBoxStyle.Critical)
                    If sr_in IsNot Nothing Then sr_in.Close()
                    galHeader.Clear()
                    For Each dummy_header In saved_headers
                        If dummy_header.title.Equals(items_header.title) = False Then galHeader.Add(dummy_header)
                    Next

                End Try

                Try

                    ' CreateText truncates the file, so the whole current galHeader is written
                    ' back as eight lines per header, in the same order it is read.
                    sw1 = File.CreateText(path_data & "netcast_header.dat")

                    For Each items_header In galHeader
                        sw1.WriteLine(items_header.netcast_url)
                        sw1.WriteLine(items_header.title)
                        sw1.WriteLine(items_header.description)
                        sw1.WriteLine(items_header.last_cast_date)
                        sw1.WriteLine(items_header.xml_type)
                        sw1.WriteLine(items_header.activity_type)
                        sw1.WriteLine(items_header.last_scan_date)
                        sw1.WriteLine(items_header.owners)
                    Next

                    sw1.Close()

                Catch ex As Exception

                    MsgBox("Warning! There is a problem with the NetcastXpress data files. Please restore from backup to " & My.Settings.nx_root, MsgBoxStyle.Critical)

                End Try

                lock_nc_header = False

                ' The list view is redrawn after each removal so the removed header disappears
                ' from the display.
                dispList("FULL", active_list)

            Next

            headers_copy.Clear()

        End If

        If retry_flag = False Then
            ' retryFailed runs once, until retry_flag is cleared again when cancel_scan reaches
            ' 20.
            active_list = retryFailed(active_list)
            retry_flag = True
        End If


        ' A cancel_scan value of 20 or more stops before any feed is fetched and re-arms the retry
        ' step for the next call.
        If cancel_scan >= 20 Then
            retry_flag = False
            Return 0
        End If

        lblScanNext.Text = "Checking for Netcasts"

        'Load the archive list

        For Each dummy_items In active_list

            ' archive_list starts with the queued entries, so episodes that are queued but not yet
            ' archived also count as already fetched.
            items_archive.netcast = dummy_items.netcast
            items_archive.title = dummy_items.title
            items_archive.file_name = dummy_items.file_name

            archive_list.Add(items_archive)

        Next


        Do While lock_nc_archive = True
            sleep_do(100)
        Loop

        lock_nc_archive = True

        Try
            ' Three lines per archived record. A read error keeps whatever was loaded so far.
            sr_in = File.OpenText(path_data & old_netcasts)
            Do While sr_in.Peek >= 0
                items_archive.netcast = sr_in.ReadLine()
                items_archive.title = sr_in.ReadLine()
                items_archive.file_name = sr_in.ReadLine()

                archive_list.Add(items_archive)

            Loop
            sr_in.Close()

        Catch ex As Exception
        End Try

        lock_nc_archive = False

        ProgressBar1.Value = 0

        temp_date = Now

        ' 9999 marks that no header qualified. Only headers whose FixDate of last_scan_date is
        ' strictly earlier than Now and earlier than the current best are taken, so ties keep the
        ' first one. For example, with dates of 5, 3 and 3 days ago, index 1 is picked.
        scan_index = 9999

        For cnt_header = 0 To galHeader.Count - 1

            items_header = CType(galHeader.Item(cnt_header), Netcast_header)

            temp_scan_date = FixDate(items_header.last_scan_date)

            If temp_scan_date < temp_date And items_header.activity_type.IndexOf("REMOVE") = -1 Then
                temp_date = temp_scan_date
                scan_index = cnt_header
            End If
        Next


        If scan_index = 9999 Then Return 0

        items_header = CType(galHeader.Item(scan_index), Netcast_header)


        'Make sure another thread isn't messing with the list

        Do While lock_list = True
            sleep_do(100)
        Loop

        lock_list = True

        ' Header rows are found by the title prefixed with one space, while episode rows carry a
        ' five-space prefix.
        getncItem = lv1.FindItemWithText(" " & items_header.title)
        ' Unless the header's last scan date is the literal 01/01/1999, a row whose ImageIndex is
        ' not 0 ends the call here. It sets loop_complete_flag and, when conn_ok is false, redraws
        ' the list empty.
        If getncItem.ImageIndex <> 0 And items_header.last_scan_date.Equals("01/01/1999") = False Then
            loop_complete_flag = True
            lock_list = False

            Dim empty_list As New ArrayList
            If conn_ok = False Then
                dispList("FULL", empty_list)
                Application.DoEvents()
            End If

            Return 0
        End If

        ' The row is marked with image 3 and scrolled into view, and the custom scroll bar follows
        ' the list's top item.
        getncItem.ImageIndex = 3
        getncItem.EnsureVisible()
        ListScroll.Value = lv1.TopItem.Index
        lv1.Update()
        lock_list = False

        'Set the logo

        If File.Exists(path_netcasts & items_header.title & "\big_aa.img") Then
            Try
                Using aa_rec As New FileStream(path_netcasts & items_header.title & "\big_aa.img", FileMode.Open)
                    ' The image is copied into a new Bitmap so the Using block can close the file
                    ' stream. An image from Image.FromStream needs its stream to stay open.
                    aa_image = New Bitmap(Image.FromStream(aa_rec))
                End Using
            Catch ex0 As Exception
                aa_image = My.Resources.logo
            End Try
        Else
            aa_image = My.Resources.logo
        End If

        PictureBox1.Image = aa_image
        Application.DoEvents()

        get_cover_art = False

        If get_cover_art = False Then

            header_title_list.Clear()
            items_header_out_list.Clear()
            candidate_list.Clear()

            'Get the XML list

            items_items_out.netcast = items_header.title

            episode_found = False
            ' xml_type is reset on every scan and ends as this text or Last connection failed. It
            ' is saved with the header at the end.
            items_header.xml_type = "XML TYPE"

            Do While lock_list = True
                sleep_do(100)
            Loop

            lock_list = True

            getncItem.SubItems(4).Text = ""
            lv1.Update()
            lock_list = False

            Application.DoEvents()

            Try
                feed_request = System.Net.WebRequest.Create(items_header.netcast_url)

                ' Any proxy_port other than the literal No Proxy builds a proxy from address and
                ' port, with local addresses bypassed and the stored user name and password as
                ' credentials.
                If proxy_port.Equals("No Proxy") = False Then
                    Dim prxy As WebProxy
                    prxy = New WebProxy(proxy_addr & ":" & proxy_port, True)
                    prxy.Credentials = New NetworkCredential(proxy_uid, proxy_pwd)
                    feed_request.Proxy = prxy
                End If

                web_response = feed_request.GetResponse()
                lstream = web_response.GetResponseStream

                Dim pageDoc As XmlDocument
                pageDoc = New XmlDocument()
                ' With no resolver, DTDs or external entities referenced by the feed are not
                ' fetched while loading.
                pageDoc.XmlResolver = Nothing
                pageDoc.Load(lstream)

                sleep_do(500)

                ' If the document has no rss/channel node, item_node is Nothing and the first
                ' OuterXml call throws into the outer catch, which marks the connection as failed.
                item_node = pageDoc.SelectSingleNode("rss/channel")

                aa_url = ""
                match_pos = 0
                quote_pos = 0

                Do While lock_list = True
                    sleep_do(100)
                Loop

                lock_list = True
                getncItem = lv1.FindItemWithText(" " & items_header.title)
                ' ImageIndex 1 marks a successfully loaded feed. The no-new-episode message
                ' further down is shown only while the row still has this index.
                getncItem.ImageIndex = 1
                lv1.Update()
                lock_list = False

                Application.DoEvents()
                Try
                    If Directory.Exists(path_netcasts & items_header.title) = False Then
                        Directory.CreateDirectory(path_netcasts & items_header.title)
                    End If
                    ' The old big art is removed before the sources are tried. If none of them
                    ' leaves a new big_aa.img, the reload below falls back to the built-in logo.
                    File.Delete(path_netcasts & items_header.title & "\big_aa.img")

                Catch ex As Exception

                End Try

                ' Cover art is tried in this order: itunes:image, media:thumbnail, image/url, then
                ' itunes:link rel="image". The first that downloadFile accepts wins. 19 is the
                ' length of itunes:image href=" including the quote, so the URL runs from
                ' match_pos + 19 up to the next quote. The search is over the raw channel XML, so
                ' only this exact attribute spelling and spacing match.
                match_pos = (item_node.OuterXml.IndexOf("itunes:image href=" & Chr(34)))
                If match_pos > -1 Then
                    quote_pos = item_node.OuterXml.IndexOf(Chr(34), match_pos + 19)
                    aa_url = item_node.OuterXml.Substring(match_pos + 19, quote_pos - (match_pos + 19))
                    If downloadFile(items_header.title, aa_url) = False Then aa_url = ""
                End If

                If aa_url.Equals("") Then
                    ' 21 is the length of media:thumbnail url=" including the quote.
                    match_pos = (item_node.OuterXml.IndexOf("media:thumbnail url=" & Chr(34)))
                    If match_pos > -1 Then
                        quote_pos = item_node.OuterXml.IndexOf(Chr(34), match_pos + 21)
                        aa_url = item_node.OuterXml.Substring(match_pos + 21, quote_pos - (match_pos + 21))
                        If downloadFile(items_header.title, aa_url) = False Then aa_url = ""
                    End If
                End If

                If aa_url.Equals("") Then
                    Try
                        ' SelectSingleNode returns Nothing when there is no image/url, so
                        ' InnerText throws and the catch leaves aa_url empty.
                        node_search = item_node.SelectSingleNode("image/url")
                        aa_url = node_search.InnerText
                        If downloadFile(items_header.title, aa_url) = False Then aa_url = ""
                    Catch
                    End Try
                End If

                If aa_url.Equals("") Then
                    match_pos = (item_node.OuterXml.IndexOf("itunes:link rel=" & Chr(34) & "image"))

                    If match_pos > -1 Then

                        ' The href is looked for from the itunes:link position onward, and 6 is
                        ' the length of href=" including the quote.
                        match_pos = item_node.OuterXml.IndexOf("href=" & Chr(34), match_pos)

                        If match_pos > -1 Then
                            quote_pos = item_node.OuterXml.IndexOf(Chr(34), match_pos + 6)
                            aa_url = item_node.OuterXml.Substring(match_pos + 6, quote_pos - (match_pos + 6))

                            If downloadFile(items_header.title, aa_url) = False Then aa_url = ""
                        End If
                    End If
                End If

                If aa_url.Equals("") = False Then

                    ' small_aa.gif is rebuilt as a 50 by 50 GIF thumbnail of big_aa.img while
                    ' lock_aa_gif is held. Any failure leaves the small image absent, because it
                    ' was deleted first.
                    Do While lock_aa_gif = True
                        sleep_do(100)
                    Loop
                    lock_aa_gif = True
                    Dim aa_in As FileStream = Nothing
                    Try
                        File.Delete(path_netcasts & items_header.title & "\small_aa.gif")

                        ' The files go through FileStream, as the art is read elsewhere here: a
                        ' Bitmap given a path opens it natively, and under Mono a backslash path
                        ' is not found there.
                        aa_in = New FileStream(path_netcasts & items_header.title & "\big_aa.img", FileMode.Open, FileAccess.Read)
                        Dim art_bitmap As New Bitmap(aa_in)
                        Dim art_thumb As Image = art_bitmap.GetThumbnailImage(50, 50, Nothing, Nothing)
                        art_bitmap.Dispose()
                        aa_in.Close()

                        Dim gif_out As New FileStream(path_netcasts & items_header.title & "\small_aa.gif", FileMode.Create)
                        art_thumb.Save(gif_out, ImageFormat.Gif)
                        gif_out.Close()

                    Catch ex As Exception
                        If aa_in IsNot Nothing Then aa_in.Close()
                    End Try
                    lock_aa_gif = False
                End If

                ' The image shown earlier is disposed before the picture box gets the reloaded art
                ' or the logo.
                aa_image.Dispose()
                Try
                    If File.Exists(path_netcasts & items_header.title & "\big_aa.img") = True Then
                        Try
                            Using aa_rec As New FileStream(path_netcasts & items_header.title & "\big_aa.img", FileMode.Open)
                                aa_image = New Bitmap(Image.FromStream(aa_rec))
                            End Using
                        Catch ex0 As Exception
                            aa_image = My.Resources.logo
                        End Try
                    Else
                        aa_image = My.Resources.logo
                    End If
                    PictureBox1.Image = aa_image


                Catch ex As Exception
                End Try

                Application.DoEvents()

                item_nodes = pageDoc.SelectNodes("rss/channel/item")

                ' cast_date is the feed's last recorded cast date. Only items dated on or after it
                ' become candidates below.
                cast_date = FixDate(items_header.last_cast_date)


                temp_date = Now
                temp_date = temp_date.AddYears(1)

                For Each item_node In item_nodes


                    Try

                        ' An item needs a title, an enclosure with url and length attributes, and
                        ' a pubDate. If any is missing, the node or attribute is Nothing, the
                        ' access throws, and the inner catch skips only that item.
                        node_search = item_node.SelectSingleNode("title")
                        items_items_out.title = node_search.InnerText

                        node_search = item_node.SelectSingleNode("enclosure")
                        attr_list = node_search.Attributes
                        attr = attr_list.ItemOf("url")
                        items_items_out.file_name = attr.Value

                        ' A URL with text after its last .mp3 is cut just after that .mp3. For
                        ' example, a.mp3?x=1 becomes a.mp3.
                        If Not items_items_out.file_name.ToLower.IndexOf(".mp3") = -1 Then
                            If Not items_items_out.file_name.ToLower.EndsWith(".mp3") Then
                                items_items_out.file_name = items_items_out.file_name.Substring(0, items_items_out.file_name.ToLower.LastIndexOf(".mp3") + 4)
                            End If
                        End If

                        attr = attr_list.ItemOf("length")

                        ' An empty length becomes 0, and any length under 1000 is replaced by
                        ' 3,000,000. A non-numeric length makes CDbl throw, so the item is
                        ' skipped.
                        If attr.Value = "" Then
                            items_items_out.duration = CStr(0)
                        Else
                            items_items_out.duration = attr.Value
                        End If
                        If CDbl(items_items_out.duration) < 1000 Then items_items_out.duration = CStr(3000000)

                        node_search = item_node.SelectSingleNode("pubDate")
                        items_items_out.pub_date = node_search.InnerText

                        new_items.Add(items_items_out)

                    Catch ex As Exception

                    End Try
                Next

                lstream.Close()
                web_response.Close()

            Catch ex As Exception

                If web_response IsNot Nothing Then web_response.Close()

                Do While lock_list = True
                    sleep_do(100)
                Loop

                lock_list = True

                ' Any failure in fetching, parsing or the art steps lands here. The row gets image
                ' 2 and a failure text, and the function continues with whatever new_items holds.
                getncItem.SubItems(4).Text = "Last connection failed"
                getncItem.ImageIndex = 2
                lv1.Update()
                lock_list = False

                Application.DoEvents()

                items_header.xml_type = "Last connection failed"

            End Try

            Dim first_date As Date
            Dim second_date As Date


            'Sort the items into date order

            Try

                ' Only the first and last pub dates are compared. If the last is not later than
                ' the first, the list is reversed, so a feed in either order is processed oldest
                ' first. An empty list throws on Item(0), skips this block, and leaves name_clash
                ' False.
                items_items_out = CType(new_items.Item(0), Netcast_items)
                first_date = FixDate(items_items_out.pub_date)

                items_items_out = CType(new_items.Item(new_items.Count - 1), Netcast_items)
                second_date = FixDate(items_items_out.pub_date)

                If second_date <= first_date Then new_items.Reverse()

                ' name_clash is raised when two items with different titles end in the same file
                ' name, or when any name cannot be split. The archive check then matches on title
                ' alone, since the file name no longer tells episodes apart.
                name_clash = False

                For Each items_items_out In new_items
                    check_items = New Netcast_items
                    temp_url_items = ""
                    check_file_name = ""

                    Try

                        ' LastIndexOfAny finds the last slash, quote or backslash. When there is
                        ' none, -1 + 1 gives 0, so the whole string is kept as the file name.
                        temp_url_items = items_items_out.file_name.Substring(items_items_out.file_name.LastIndexOfAny(CType("/" & Chr(34) & "\", Char())) + 1)

                        For Each check_items In new_items
                            check_file_name = check_items.file_name.Substring(check_items.file_name.LastIndexOfAny(CType("/" & Chr(34) & "\", Char())) + 1)

                            ' Every item is compared with every other, so this check grows with
                            ' the square of the item count.
                            If check_items.title.Equals(items_items_out.title) = False And check_file_name.Equals(temp_url_items) = True Then
                                name_clash = True
                            End If
                        Next

                    Catch ex As Exception
                        name_clash = True
                    End Try
                Next

            Catch
            End Try


            If new_items.Count > 0 Then
                For Each items_items_out In new_items

                    ' Only enclosures ending in .mp3 are considered, which guarantees that the
                    ' .mp3 cut on the base name below finds a match.
                    If items_items_out.file_name.ToLower.EndsWith(".mp3") = True Then


                        If FixDate(items_items_out.pub_date) >= cast_date Then
                            candidate_list.Add(items_items_out)
                        End If
                    End If

                Next
                new_items.Clear()
            End If


            'Check that the title in the archive isn't already there

            If candidate_list.Count > 0 Then


                own_archive.Clear()

                ' own_archive keeps only this netcast's archive entries.
                For Each items_archive In archive_list
                    If items_archive.netcast.Equals(items_header.title) = True Then own_archive.Add(items_archive)
                Next

                items_archive_out.netcast = items_header.title

                For Each items_items_out In candidate_list
                    ' Titles keep only word characters, spaces, dots, @ and hyphens, the same
                    ' cleaning applied to the episode that is stored.
                    items_archive_out.title = System.Text.RegularExpressions.Regex.Replace(items_items_out.title, "[\n]", "")
                    items_archive_out.title = System.Text.RegularExpressions.Regex.Replace(items_items_out.title, "[^\w\x20\.@-]", "")

                    items_archive_out.file_name = items_items_out.file_name.Substring(items_items_out.file_name.LastIndexOfAny(CType("/" & Chr(34) & "\", Char())) + 1)

                    ' The extension is removed so that a bare base name can be matched against
                    ' archived names, which may carry a timestamp suffix.
                    items_archive_out.file_name = items_archive_out.file_name.Substring(0, items_archive_out.file_name.ToLower.LastIndexOf(".mp3"))

                    ' Newlines and the characters listed by hex escape in the class are removed,
                    ' the same set applied to the saved file name below.
                    items_archive_out.file_name = System.Text.RegularExpressions.Regex.Replace(items_archive_out.file_name, "[\n\x5c\x2f\x3a\x2a\x3f\x22\x3c\x3f\x7c]", "")

                    Dim already_fetched As Boolean
                    already_fetched = False

                    For Each items_archive In own_archive
                        If name_clash = True Then
                            If items_archive.title.Equals(items_archive_out.title) = True Then already_fetched = True
                        Else
                            ' Without name_clash, a match on the title, or an archived file name
                            ' that contains this base name, counts as already fetched.
                            ' Containment, not equality, is tested.
                            If items_archive.title.Equals(items_archive_out.title) = True Or _
                            items_archive.file_name.IndexOf(items_archive_out.file_name) > -1 Then already_fetched = True
                        End If
                    Next

                    ' Candidates run oldest first, so the first one not already fetched is chosen.
                    ' The jump leaves items_items_out holding that candidate, and at most one
                    ' episode is downloaded per call.
                    If already_fetched = False Then
                        episode_found = True
                        ledger_flag = True
                        GoTo archive_check_done
                    End If
                Next
            End If
archive_check_done:

            If episode_found = True Then

                ' owners becomes the number of candidates after the chosen one. For example, with
                ' 5 candidates and the chosen one at index 1: owners = 5 - (1 + 1) = 3.
                owners_num = candidate_list.IndexOf(items_items_out) + 1
                owners_num = candidate_list.Count - owners_num

                items_header.owners = owners_num.ToString
            Else
                items_header.owners = "0"
            End If

            If episode_found = True Then


                ' expected_size is the enclosure length, or 3,000,000 when the length was under
                ' 1000. duration is cleared here and filled from the file after download.
                expected_size = Int64.Parse(items_items_out.duration)
                items_items_out.duration = ""

                ' temp_url_items now holds the full enclosure URL used for the download request,
                ' and file_name keeps only the last path segment.
                temp_url_items = items_items_out.file_name

                items_items_out.file_name = items_items_out.file_name.Substring(items_items_out.file_name.LastIndexOfAny(CType("/" & Chr(34) & "\", Char())) + 1)

                If items_items_out.file_name.ToLower.EndsWith(".mp3") = True Then
                    file_extn = ".mp3"
                End If

                items_items_out.title = System.Text.RegularExpressions.Regex.Replace(items_items_out.title, "[\n]", "")
                items_items_out.title = System.Text.RegularExpressions.Regex.Replace(items_items_out.title, "[^\w\x20\.@-]", "")


                items_items_out.file_name = System.Text.RegularExpressions.Regex.Replace(items_items_out.file_name, "[\n\x5c\x2f\x3a\x2a\x3f\x22\x3c\x3f\x7c]", "")

                ' If the name is already taken in the feed folder, the current date and time are
                ' appended to the base name. Characters from the class are then removed and .mp3
                ' is restored, so FileMode.CreateNew below does not hit the existing file.
                If File.Exists(path_netcasts & items_header.title & "\" & items_items_out.file_name) Then
                    items_items_out.file_name = items_items_out.file_name.Substring(0, items_items_out.file_name.ToLower.LastIndexOf(".mp3"))
                    items_items_out.file_name = items_items_out.file_name & Now
                    items_items_out.file_name = System.Text.RegularExpressions.Regex.Replace(items_items_out.file_name, "[\n\x5c\x2f\x3a\x2a\x3f\x22\x3c\x3f\x7c]", "")
                    items_items_out.file_name = items_items_out.file_name & file_extn
                End If

                items_items_out.pub_date = System.Text.RegularExpressions.Regex.Replace(items_items_out.pub_date, "[\n]", "")


                set_columns()

                Do While lock_list = True
                    sleep_do(100)
                Loop

                lock_list = True

                getncItem = lv1.FindItemWithText(" " & items_header.title)
                list_pos = lv1.Items.IndexOf(getncItem)
                list_pos = list_pos + 1

                ' The new row goes below the header's existing episode rows. The scan stops at an
                ' empty row or a row with text in column 3, which header rows get from owners. If
                ' neither is found, the loop ends with list_pos equal to the item count, and
                ' Insert appends.
                For list_pos = list_pos To lv1.Items.Count - 1
                    getncItem = lv1.Items.Item(list_pos)
                    Try
                        If getncItem.Text.Length = 0 Then Exit For
                        If getncItem.SubItems(3).Text.Length > 0 Then Exit For
                    Catch
                    End Try
                Next

                ' Three empty sub-items are added after the date so that SubItems(4) exists for a
                ' later failure message.
                getncItem = lv1.Items.Insert(list_pos, "     " & items_items_out.title)
                getncItem.ForeColor = Color.Green

                getncItem.SubItems.Add(Format(FixDate(items_items_out.pub_date), "dd MMM yy"))
                getncItem.SubItems.Add("")
                getncItem.SubItems.Add("")
                getncItem.SubItems.Add("")
                getncItem.EnsureVisible()

                ledger_lines()

                ListScroll.Value = lv1.TopItem.Index

                getncItem_pos_y = getncItem.Position.Y

                progPanel.Top = lv1.GetItemRect(list_pos).Location.Y + lv1.Location.Y
                ' The progress panel is placed over the new row, to the right of the first four
                ' columns, with its left edge at the sum of their widths.
                progPanel.Left = lv1.Location.X + lv1.Columns.Item(0).Width + lv1.Columns.Item(1).Width + lv1.Columns.Item(2).Width + lv1.Columns.Item(3).Width

                ProgressBar1.Value = 0
                lblProgress.Text = ""
                lv1.Update()
                lock_list = False

                Application.DoEvents()

                Try

                    wreq = WebRequest.Create(temp_url_items)

                    If proxy_port.Equals("No Proxy") = False Then
                        Dim prxy As WebProxy
                        prxy = New WebProxy(proxy_addr & ":" & proxy_port, True)
                        prxy.Credentials = New NetworkCredential(proxy_uid, proxy_pwd)
                        wreq.Proxy = prxy
                    End If

                    web_response = wreq.GetResponse()

                    lstream = web_response.GetResponseStream


                    pstream_out = New FileStream(path_netcasts & items_header.title & "\" & items_items_out.file_name, FileMode.CreateNew, FileAccess.Write)

                    received_bytes = 0
                    bytebuffer.Initialize()

                    progPanel.Visible = True
                    Application.DoEvents()

                    Do
                        ' Reading stops when Read returns 0. Each non-empty chunk is written
                        ' straight to the output file.
                        bytebuffer_length = lstream.Read(bytebuffer, 0, 20480)
                        If bytebuffer_length > 0 Then pstream_out.Write(bytebuffer, 0, bytebuffer_length)

                        received_bytes = received_bytes + bytebuffer_length

                        ' Raising expected_size when more bytes arrive than the enclosure declared
                        ' keeps the ratio at or below 1, so the progress value never exceeds 100.
                        ' expected_size is at least 1000, because smaller lengths were replaced by
                        ' 3,000,000, so the division never meets zero.
                        If received_bytes > expected_size Then expected_size = received_bytes

                        ' A ratio of exactly 100 shows as 99 until the stream ends, when the bar
                        ' is set to 100. For example, with 3,000,000 expected and 1,500,000
                        ' received, the bar shows 50.
                        If (received_bytes / expected_size) * 100 = 100 Then
                            ProgressBar1.Value = 99
                        Else
                            ProgressBar1.Value = CInt((received_bytes / expected_size) * 100)
                        End If

                        lblProgress.Text = " Received: " & Format(received_bytes / 1000000, "##0.000") & " mb"

                        Application.DoEvents()

                        ' A cancel_scan value of 30 or more during the download closes the
                        ' streams, deletes the partial file and returns 0. The header's last scan
                        ' date is not updated.
                        If cancel_scan >= 30 Then
                            Application.DoEvents()
                            lstream.Close()
                            web_response.Close()
                            If Not pstream_out Is Nothing Then
                                pstream_out.Close()
                            End If

                            If File.Exists(path_netcasts & items_header.title & "\" & items_items_out.file_name) Then
                                File.Delete(path_netcasts & items_header.title & "\" & items_items_out.file_name)
                            End If

                            progPanel.Visible = False
                            ProgressBar1.Value = 0
                            lblProgress.Text = ""

                            dispList("Full", active_list)
                            lv1.Refresh()
                            Return 0
                        End If

                    Loop While bytebuffer_length > 0

                    ProgressBar1.Value = 100
                    lblProgress.Text = " Checking ..."

                    Application.DoEvents()

                    lstream.Close()
                    web_response.Close()
                    pstream_out.Close()

                Catch ex As Exception
                    Application.DoEvents()
                    Try
                        lstream.Close()
                        web_response.Close()
                        If Not pstream_out Is Nothing Then
                            pstream_out.Close()
                        End If
                    Catch
                    End Try

                    ' On any download error, the partial file is deleted, so the status written
                    ' below records the download as failed.
                    If File.Exists(path_netcasts & items_header.title & "\" & items_items_out.file_name) Then
                        File.Delete(path_netcasts & items_header.title & "\" & items_items_out.file_name)
                    End If


                End Try

                If File.Exists(path_netcasts & items_header.title & "\" & items_items_out.file_name) Then
                    FileLen(path_netcasts & items_header.title & "\" & items_items_out.file_name).ToString()
                    If expected_size - 500 > FileLen(path_netcasts & items_header.title & "\" & items_items_out.file_name) Then
                        size_error = 1
                    End If
                End If

                Try

                    While lock_new_nc = True
                        sleep_do(100)
                    End While

                    lock_new_nc = True

                    ' The six lines appended follow the order read at the top of this method. The
                    ' status and duration depend on whether the file survived the download.
                    sw1 = File.AppendText(path_data & new_netcasts)
                    items_items_out.netcast = items_header.title

                    sw1.WriteLine(items_items_out.netcast)
                    sw1.WriteLine(items_items_out.title)
                    sw1.WriteLine(items_items_out.file_name)
                    sw1.WriteLine(items_items_out.pub_date)
                    If File.Exists(path_netcasts & items_header.title & "\" & items_items_out.file_name) Then
                        items_items_out.status = "#P0#SX"
                        items_items_out.duration = getDuration(path_netcasts & items_header.title & "\" & items_items_out.file_name)
                    Else
                        items_items_out.status = "#P0#SF01"
                        items_items_out.duration = "0"

                        Do While lock_list = True
                            sleep_do(100)
                        Loop

                        lock_list = True
                        ' The failed episode row is found by its five-space prefix and cleaned
                        ' title, then turned red with a failure note.
                        getncItem = lv1.FindItemWithText("     " & items_items_out.title)
                        getncItem.ForeColor = Color.Red
                        getncItem.SubItems(4).Text = "File download failed"
                        lv1.Update()
                        lock_list = False
                    End If

                    sw1.WriteLine(items_items_out.status)
                    sw1.WriteLine(items_items_out.duration)
                    sw1.Close()

                    active_list.Add(items_items_out)

                    ' A pub date later than Now does not advance last_cast_date, so a future-dated
                    ' item does not raise the cut-off for later scans.
                    If FixDate(items_items_out.pub_date) < Now Then
                        items_header.last_cast_date = items_items_out.pub_date
                    End If

                    Do While lock_list = True
                        sleep_do(100)
                    Loop

                    lock_list = True

                    list_item = lv1.FindItemWithText(" " & items_header.title)
                    cast_date = FixDate(items_header.last_cast_date)
                    list_item.SubItems(1).Text = Format(cast_date, "dd MMM yy")
                    list_item.SubItems(3).Text = items_header.owners
                    lv1.Update()
                    lock_list = False

                    'Update the time remaining in send queue

                    queue_dur = 0

                    ' The send-queue total adds the durations of entries whose status contains
                    ' #SX. A duration that Int64.Parse rejects throws into the catch below.
                    For Each dummy_items In active_list
                        If dummy_items.status.IndexOf("#SX") > -1 Then
                            queue_dur = queue_dur + Int64.Parse(dummy_items.duration)
                        End If
                    Next

                    lblSyncStatus.Text = "To Send: " & formatDuration(CStr(queue_dur))

                Catch ex As Exception
                    MsgBox("Warning! There is a problem with the NetcastXpress data files. Please restore from backup to " & My.Settings.nx_root, MsgBoxStyle.Critical)
                End Try

                ' Released outside the Try, so the queue file lock is cleared even when writing
                ' fails.
                lock_new_nc = False

            Else
                Do While lock_list = True
                    sleep_do(100)
                Loop

                lock_list = True

                getncItem = lv1.FindItemWithText(" " & items_header.title)
                ' The message is only set on a row still showing image 1, so a failed connection
                ' keeps its failure text.
                If getncItem.ImageIndex = 1 Then getncItem.SubItems(4).Text = "No new netcasts available"
                lv1.Update()
                lock_list = False

            End If

        End If

        If episode_found = True Then

            trailing_count = 0
            max_group_programmes = 0

            If items_header.activity_type.IndexOf("GROUP") <> -1 Then
                ' The two characters after GROUP give the group size. For example, GROUP03 gives
                ' Val("03") = 3.
                max_group_programmes = CInt(Val(items_header.activity_type.Substring(items_header.activity_type.IndexOf("GROUP") + 5, 2)))

                trailing_count = 0
                ' trailing_count ends as the number of consecutive entries for this netcast at the
                ' end of active_list. For example, entries A, B, B give 2 for B, and B, A give 0.
                For Each dummy_items In active_list
                    If dummy_items.netcast.Equals(items_header.title) Then
                        trailing_count = trailing_count + 1
                    Else
                        trailing_count = 0
                    End If
                Next


            End If

        End If

        ' While the group is not yet full, the last scan date is set to the literal 01/01/1999,
        ' which skips the early return at the list-view check on the next call. Otherwise it
        ' becomes the current time.
        If episode_found = True And trailing_count < max_group_programmes Then
            items_header.last_scan_date = "01/01/1999"
        Else
            items_header.last_scan_date = CStr(Now)
        End If

        ' The scanned header is put back into its slot, so the fallback in the catch below, which
        ' copies galHeader, includes the new dates.
        galHeader.Item(scan_index) = items_header

        Do Until lock_nc_header = False
            sleep_do(100)
        Loop

        lock_nc_header = True

        ' galHeader is rebuilt from the file with only this header replaced, matched by title, so
        ' the other headers take their values from disk. If the file cannot be read, the headers
        ' in memory are written instead of a partial list.
        saved_headers = New ArrayList(galHeader)
        galHeader.Clear()

        Try
            sr_in = File.OpenText(path_data & "netcast_header.dat")
            Do While sr_in.Peek >= 0

                dummy_header.netcast_url = sr_in.ReadLine()
                dummy_header.title = sr_in.ReadLine()
                dummy_header.description = sr_in.ReadLine()
                dummy_header.last_cast_date = sr_in.ReadLine()
                dummy_header.xml_type = sr_in.ReadLine()
                dummy_header.activity_type = sr_in.ReadLine()
                dummy_header.last_scan_date = sr_in.ReadLine()
                dummy_header.owners = sr_in.ReadLine()

                ' Only the header with the scanned title takes the in-memory values. All others
                ' are reloaded from disk, so changes saved by other code since this call began are
                ' kept.
                If dummy_header.title.Equals(items_header.title) = True Then
                    galHeader.Add(items_header)
                Else
                    galHeader.Add(dummy_header)

                End If
            Loop
            sr_in.Close()

        Catch ex As Exception

            MsgBox("Warning! There is a problem with the NetcastXpress data files. Please restore from backup to " & My.Settings.nx_root, MsgBoxStyle.Critical)
            If sr_in IsNot Nothing Then sr_in.Close()
            galHeader.Clear()
            galHeader.AddRange(saved_headers)

        End Try

        Try

            sw1 = File.CreateText(path_data & "netcast_header.dat")

            ' The header file is rewritten in full, eight lines per header, under lock_nc_header.
            For Each items_header In galHeader
                sw1.WriteLine(items_header.netcast_url)
                sw1.WriteLine(items_header.title)
                sw1.WriteLine(items_header.description)
                sw1.WriteLine(items_header.last_cast_date)
                sw1.WriteLine(items_header.xml_type)
                sw1.WriteLine(items_header.activity_type)
                sw1.WriteLine(items_header.last_scan_date)
                sw1.WriteLine(items_header.owners)
            Next

            sw1.Close()

        Catch ex As Exception

            MsgBox("Warning! There is a problem with the NetcastXpress data files. Please restore from backup to " & My.Settings.nx_root, MsgBoxStyle.Critical)

        End Try

        lock_nc_header = False


        progPanel.Visible = False

        Do While lock_list = True
            sleep_do(100)
        Loop

        lock_list = True
        If getncItem.SubItems(3).Text.Length = 0 Then getncItem.SubItems(2).Text = formatDuration(dummy_items.duration)
        lv1.Update()
        lock_list = False
        Application.DoEvents()

        Return size_error

    End Function

End Class
