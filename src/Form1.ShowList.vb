' Builds the main show list from the in-memory feed headers (galHeader) and the pending-episode
' file, and handles the context-menu actions on that list: reorder, remove and options. Each
' action first refuses to run while conn_ok is set or while Timer_get_netcasts has an interval of
' 1000. In those cases it leaves a code in cancel_scan and returns. After an action changes
' galHeader or the episode file, it calls dispList to redraw lv1 and resize the progress panel.
' closeComm releases the phone connection handles and redraws the list in the same way, and
' downloadFile saves a remote image into a feed's folder.
Imports WMPLib
Imports System.IO
Imports System.IO.Ports

Partial Public Class Form1

#Region " File/Archive procedures "
    ''' <summary>
    ''' Fills lv1 with one header row per feed in galHeader order, each followed by its episodes.
    ''' When d_alNetcast comes in empty, it is loaded from the episode file first. A caller that
    ''' passes a new empty ArrayList therefore forces a fresh read from disk. The netcast argument
    ''' names a feed title, or "Short" to show header rows only.
    ''' </summary>
    Function dispList(ByVal netcast As String, ByVal d_alNetcast As ArrayList) As VariantType
        Dim a_header As New Netcast_header
        Dim a_items As New Netcast_items
        Dim i As Integer = 0
        Dim l As Integer = 0
        Dim row_date As DateTime
        Dim cDefault As Color = Color.Green
        Dim row_count As Integer = 0
        Dim hl As Integer = -1
        Dim ok_display As Boolean = False

        ' The file is read only when the caller supplied no list, so a list already filtered by
        ' the caller is displayed as given.
        If d_alNetcast.Count = 0 Then
            Try
                Dim objReader As System.IO.StreamReader
                objReader = System.IO.File.OpenText(path_data & new_netcasts)

                ' Each episode is a fixed block of six lines in this order. The writer in
                ' remove_netcast uses the same order, and the two must stay in step or every later
                ' record shifts.
                Do While objReader.Peek() >= 0
                    With a_items
                        .netcast = objReader.ReadLine
                        .title = objReader.ReadLine()
                        .file_name = objReader.ReadLine()
                        .pub_date = objReader.ReadLine()
                        .status = objReader.ReadLine()
                        .duration = objReader.ReadLine()
                    End With
                    d_alNetcast.Add(a_items)
                Loop

                objReader.Close()
            Catch Err As FileNotFoundException
                ' Handle the case where the file cannot be found.
            Catch ex As Exception
                ' A missing file leaves the list empty without a message. Any other read error
                ' shows this warning and still goes on to draw the headers.
                MsgBox("Warning! There is a problem with the NetcastXpress data files. Please restore from backup to " & My.Settings.nx_root, MsgBoxStyle.Critical)
            End Try
        End If
        ' Only episodes whose status contains "#SX" count toward the total. Their duration text
        ' must parse as a Long, otherwise Long.Parse throws here.
        tot_duration = 0
        'Calculate total duration of all netcasts ready and waiting for sync
        For Each a_items In d_alNetcast
            If a_items.status.IndexOf("#SX") > -1 Then
                tot_duration = tot_duration + Long.Parse(a_items.duration)
            End If
        Next
        ' Once the label reads "Update Complete" it is left alone, so that message is not
        ' overwritten by the pending total.
        If lblSyncStatus.Text <> "Update Complete" Then
            lblSyncStatus.Text = "To Send: " & formatDuration(tot_duration)
        End If

        ' BeginUpdate suspends repainting while the rows are rebuilt from scratch, and EndUpdate
        ' below resumes it.
        lv1.BeginUpdate()
        lv1.Items.Clear()
        lv1.View = View.Details

        For Each a_header In galHeader
            ok_display = True
            ' A feed marked for removal stays visible only while at least one episode still names
            ' it. Once its last episode is gone, it disappears from the list.
            If a_header.activity_type.IndexOf("REMOVE") > -1 Then
                ok_display = False
                For Each a_items In d_alNetcast
                    If a_items.netcast.Equals(a_header.title) Then
                        ok_display = True
                        Exit For 'there are episodes for this netcast hence display dummy line
                    End If
                Next
            End If

            If ok_display Then
                ' Header rows are indented by one space and episode rows by five. Callers use
                ' TrimStart on the row text to get back the feed title. Sub-item 3 holds the
                ' owners on header rows and is blank on episode rows.
                Dim lvi As ListViewItem = lv1.Items.Add(" " & a_header.title)

                lvi.ImageIndex = 0
                row_date = Me.FixDate(a_header.last_cast_date)
                lvi.SubItems.Add(Format(row_date, "dd MMM yy"))
                lvi.SubItems.Add("")
                lvi.SubItems.Add(a_header.owners) 'owners of this netcast
                If a_header.activity_type.IndexOf("REMOVE") > -1 Then
                    lvi.SubItems.Add("Pending Removal")
                    lvi.ForeColor = Color.DarkSlateGray
                ElseIf a_header.xml_type = "Last connection failed" Then
                    lvi.SubItems.Add("Last connection failed")
                Else
                    lvi.SubItems.Add("")
                End If

                ' hl records the index of the row whose header title equals the netcast argument,
                ' counted with row_count.
                If netcast.Equals(a_header.title) Then
                    hl = row_count
                End If
                ' The comparison is case-sensitive. Only exactly "Short" hides the episode rows,
                ' so "Full" or "FULL" both show them.
                If Not netcast.Equals("Short") Then
                    For Each a_items In d_alNetcast
                        If a_items.netcast.Equals(a_header.title) Then
                            ' Episode rows fill sub-items in the order date, duration, blank
                            ' owners, status, which lines up with the header row's columns.
                            lvi = lv1.Items.Add("     " & a_items.title)
                            row_count = row_count + 1
                            lvi.ForeColor = cDefault
                            row_date = Me.FixDate(a_items.pub_date)
                            lvi.SubItems.Add(row_date.ToString("dd MMM yy"))
                            lvi.SubItems.Add(formatDuration(a_items.duration))
                            lvi.SubItems.Add("")
                            ' The status tags are tested in order. "#SX" gives a blank status.
                            ' "#SFX" is checked before plain "#SF", because "#SF" also matches
                            ' inside "#SFX". Any other status counts as sent.
                            If a_items.status.IndexOf("#SX") > -1 Then
                                lvi.SubItems.Add("") ' READY & waiting for synch
                            ElseIf a_items.status.IndexOf("#SF") > -1 Then
                                If a_items.status.IndexOf("#SFX") > -1 Then
                                    lvi.SubItems.Add("Failed - will remove")
                                Else
                                    ' The two characters after "#SF" are shown as the failure
                                    ' count. For example, status "#SF03" displays "Failed 03
                                    ' times". The status must have at least two characters after
                                    ' the tag, otherwise Substring throws.
                                    lvi.SubItems.Add("Failed " & a_items.status.Substring(a_items.status.IndexOf("#SF") + 3, 2) & " times")
                                End If
                                lvi.ForeColor = Color.Red
                            Else
                                lvi.SubItems.Add("Sent to phone")
                                lvi.ForeColor = Color.SlateBlue
                            End If
                        End If
                    Next
                End If
                ' row_count counts the rows added so far, the feed row plus its episodes.
                row_count = row_count + 1
            End If
        Next
        ' ledger_lines runs only after EndUpdate, once the rebuilt rows are in place.
        lv1.Update()
        lv1.EndUpdate()
        ledger_lines()

        ' An empty list returns here, before TopItem is used for sizing.
        If lv1.Items.Count = 0 Then
            Return VariantType.Empty
        End If

        ' The panel takes the height of one row and the width of column 4, the status column. The
        ' bar gets a third of that width and the label the rest. For example, a width of 100 gives
        ' a bar of CInt(33.3) = 33 and a label of 67 starting at x = 33.
        progPanel.Height = lv1.TopItem.Bounds.Height
        progPanel.Width = lv1.Columns(4).Width
        ProgressBar1.Height = progPanel.Height
        ProgressBar1.Width = CInt(progPanel.Width / 3)
        ProgressBar1.Top = 0
        ProgressBar1.Left = 0
        lblProgress.Height = progPanel.Height
        lblProgress.Width = progPanel.Width - ProgressBar1.Width
        lblProgress.Top = 0
        lblProgress.Left = ProgressBar1.Width
    End Function

#End Region

    ''' <summary>
    ''' Shuts down the phone session after a pause of sleep_do(100). It closes the file-system
    ''' handle, then the device-management handle, then uninitializes the connection library, then
    ''' frees the unmanaged buffer. Errors are swallowed, so the form state below is always reset.
    ''' </summary>
    Function closeComm() As VariantType
        Dim a_header As New Netcast_header
        Dim alNetcast As New ArrayList

        sleep_do(100)
        Try
            ' The three return codes are stored in errCode but not checked. If one call throws,
            ' the outer Catch skips the remaining steps, including freeing the buffer.
            Dim errCode As Integer = CONAFileSystem.CONACloseFS(Me.hFS)
            errCode = CONADeviceManagement.CONACloseDM(Me.m_hDMHandle)
            errCode = ConnAPI.CONAUninitialize(0)

            ' The pointer is set to IntPtr.Zero right after FreeHGlobal, so the field no longer
            ' holds the freed address.
            Runtime.InteropServices.Marshal.FreeHGlobal(Me.buffer) : Me.buffer = IntPtr.Zero
            Try
                Me.serialPort.Close()
            Catch ex As Exception
            End Try
        Catch ex As Exception
        End Try
        ' The list is redrawn from a new empty ArrayList, so episodes are re-read from the file.
        ' This happens when the timer interval is not 1000 or scan_next_dbl exceeds 5. DoEvents
        ' lets the redraw paint before the icons change.
        If Timer_get_netcasts.Interval <> 1000 Or scan_next_dbl > 5 Then
            dispList("FULL", alNetcast)
            Application.DoEvents()
        End If
        PictureBox1.Image = My.Resources.logo
        ' Clearing conn_ok re-enables the move, remove and options actions, which all refuse to
        ' run while it is True.
        conn_ok = False : sync_back.Image = My.Resources.sync_back_1 : check_sync = -1
    End Function

    ''' <summary>
    ''' Downloads aa_url into big_aa.img in the feed's folder. Returns True when the download
    ''' completes and that file is not empty.
    ''' </summary>
    Function downloadFile(ByVal netcast As String, ByVal aa_url As String) As Boolean
        Dim webReq As System.Net.WebRequest
        Dim webResp As System.Net.WebResponse
        Dim theStream As System.IO.Stream
        Dim fs As System.IO.FileStream
        Dim progressBarMax As Long = 0
        Dim bytesRead As Integer = 0
        ' New Byte(20480) sets the upper bound, so the buffer holds 20481 bytes, and each Read
        ' asks for at most 20480.
        Dim readBuffer() As Byte = New Byte(20480) {}

        Dim Space As String = ""
        Dim total_bytesRead As Long = 0
        Dim ok_download As Boolean = False
        Try
            webReq = System.Net.WebRequest.Create(aa_url)
            ' A proxy is used unless proxy_port holds the text "No Proxy". The address and port
            ' are joined as "addr:port", with proxy_uid and proxy_pwd as credentials.
            If Not proxy_port.Equals("No Proxy") Then
                Dim myProxy As New System.Net.WebProxy(proxy_addr & ":" & proxy_port, True)
                myProxy.Credentials = New System.Net.NetworkCredential(proxy_uid, proxy_pwd)
                webReq.Proxy = myProxy
            End If
            webResp = webReq.GetResponse()
            theStream = webResp.GetResponseStream()
            ' FileMode.CreateNew throws if big_aa.img already exists. In that case fs is still
            ' Nothing, so the Catch leaves the existing file in place and returns False.
            fs = New FileStream(path_netcasts & netcast & "\big_aa.img", FileMode.CreateNew, FileAccess.Write)
            total_bytesRead = 0

            readBuffer.Initialize()
            Application.DoEvents()
            ' Read returns 0 only at the end of the stream, which ends the loop. DoEvents after
            ' each chunk keeps the form responsive during the download.
            Do
                bytesRead = theStream.Read(readBuffer, 0, 20480)
                If bytesRead > 0 Then
                    fs.Write(readBuffer, 0, bytesRead)
                End If
                total_bytesRead = total_bytesRead + bytesRead 'adjust progress bar here
                If total_bytesRead > progressBarMax Then
                    total_bytesRead = progressBarMax
                End If

                Application.DoEvents()
            Loop While bytesRead > 0
            Application.DoEvents()
            theStream.Close()
            webResp.Close()
            fs.Close()
        Catch ex As Exception
            ' Cleanup runs in its own Try so a failure while closing cannot escape. The method
            ' returns False whatever point the download reached.
            Application.DoEvents()
            Try
                If theStream IsNot Nothing Then theStream.Close()
                If webResp IsNot Nothing Then webResp.Close()
                If fs IsNot Nothing Then fs.Close()
                ' The partial file is deleted only when this call created it, that is, when fs was
                ' assigned.
                If fs IsNot Nothing Then File.Delete(path_netcasts & netcast & "\big_aa.img")
            Catch
            End Try
            Return False
        End Try

        Try
            ' After a download that did not fail, success is judged by a non-empty file on disk. If
            ' the file cannot be read, the result stays False.
            If FileIO.FileSystem.GetFileInfo(path_netcasts & netcast & "\big_aa.img").Length > 0 Then
                ok_download = True
            Else
                ok_download = False
            End If
        Catch ex2 As Exception

        End Try

        Return ok_download

    End Function

    ''' <summary>
    ''' Rebuilds the context menu on each selection change. All seven items are hidden first, then
    ''' the set for the selected row kind is shown. Close is shown for any selection, and nothing is
    ''' shown when the selection is empty.
    ''' </summary>
    Private Sub lv1_ItemSelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.ListViewItemSelectionChangedEventArgs) Handles lv1.ItemSelectionChanged
        Dim lvi As ListViewItem
        Dim l_a As System.Windows.Forms.ListView.SelectedListViewItemCollection

        l_a = lv1.SelectedItems
        Me.MoveUPToolStripMenuItem.Visible = False
        Me.MoveDOWNToolStripMenuItem.Visible = False
        Me.RemoveNETCASTToolStripMenuItem.Visible = False
        Me.NetcastOptionsToolStripMenuItem.Visible = False
        Me.PlayEpisodeToolStripMenuItem.Visible = False
        Me.RemoveEpisodeToolStripMenuItem.Visible = False
        Me.CloseToolStripMenuItem.Visible = False
        If l_a.Count > 0 Then
            lvi = l_a.Item(0)
            Try
                ' Header rows carry the owners text in sub-item 3 and episode rows leave it blank,
                ' so a non-empty sub-item 3 picks the feed menu. A feed with empty owners is
                ' therefore treated as an episode row.
                If lvi.SubItems(3).Text.Length > 0 Then
                    'Netcast Parent is selected 
                    Me.MoveUPToolStripMenuItem.Visible = True
                    Me.MoveDOWNToolStripMenuItem.Visible = True
                    Me.RemoveNETCASTToolStripMenuItem.Visible = True
                    Me.NetcastOptionsToolStripMenuItem.Visible = True
                    Me.CloseToolStripMenuItem.Visible = True
                    Exit Sub
                End If
                Me.PlayEpisodeToolStripMenuItem.Visible = True
                Me.RemoveEpisodeToolStripMenuItem.Visible = True
                Me.CloseToolStripMenuItem.Visible = True
            Catch ex As Exception
            End Try
        End If
    End Sub

    Private Sub MoveUPToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MoveUPToolStripMenuItem.Click
        ' With no row selected after a redraw the click is ignored, as for Remove Netcast.
        If lv1.SelectedItems.Count > 0 Then move_up()
    End Sub

    ''' <summary>
    ''' Swaps the selected feed with the one above it in galHeader, then sorts and redraws. The top
    ''' feed wraps to the bottom.
    ''' </summary>
    Function move_up() As VariantType
        Dim h_found As Integer = 0
        Dim swap_index As Integer
        Dim p_tmp_sync As String = ""
        Dim l_a As System.Windows.Forms.ListView.SelectedListViewItemCollection
        Dim a_header, c_header As New Netcast_header
        Dim tmp_sync As String = ""
        Dim d_alNetcast As New ArrayList

        ' This guard and the timer check below appear in each context action, so nothing is
        ' changed during a phone update or while the timer interval is 1000.
        If conn_ok Then
            MsgBox("Phone update in progress. Please wait for completion or cancel, then retry.", MsgBoxStyle.Information)
            Exit Function
        End If

        ' With no row selected, the exception is swallowed and sel_item keeps whatever row it last
        ' held.
        Try
            l_a = lv1.SelectedItems
            sel_item = l_a(0)
        Catch ex As Exception
        End Try

        ' Each action leaves its own code in cancel_scan: 5 up, 6 down, 7 remove, 8 options. It
        ' adds 10 and sets the interval to 1 when scan_next_dbl is positive; otherwise it shows
        ' diag_scan. For example, moving up then stores 15.
        If Timer_get_netcasts.Interval = 1000 Then
            cancel_scan = 5
            If scan_next_dbl > 0 Then
                cancel_scan = cancel_scan + 10
                Timer_get_netcasts.Interval = 1
            Else
                diag_scan.Show()
            End If
            Exit Function
        End If

        ' The row text is trimmed of its leading space to match the header title. h_found keeps
        ' the matching index after Exit For.
        For h_found = 0 To galHeader.Count - 1 Step 1
            a_header = DirectCast(galHeader(h_found), Netcast_header)
            If a_header.title.Equals(sel_item.Text.TrimStart) Then
                p_tmp_sync = a_header.last_scan_date 'Save current Sync date for moving up
                Exit For
            End If
        Next

        ' With 4 feeds, moving the first one up swaps it with index 3.
        If h_found = 0 Then 'wrap around to the bottom
            swap_index = galHeader.Count - 1
        Else
            swap_index = h_found - 1
        End If

        c_header = DirectCast(galHeader(swap_index), Netcast_header)

        ' The last_scan_date values are exchanged along with the positions, so each slot keeps its
        ' date. For example, if index 1 has date D1 and the selected index 2 has date D2, then
        ' afterwards index 1 holds the selected feed with D1 and index 2 holds the other feed with
        ' D2.
        tmp_sync = c_header.last_scan_date
        c_header.last_scan_date = p_tmp_sync
        a_header = DirectCast(galHeader(h_found), Netcast_header)
        a_header.last_scan_date = tmp_sync
        galHeader(h_found) = c_header : galHeader(swap_index) = a_header

        ' A new empty list is passed so dispList re-reads the episode file.
        Add_netcast_form.sort_header()
        dispList("Full", d_alNetcast)
    End Function

    Private Sub MoveDOWNToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MoveDOWNToolStripMenuItem.Click
        ' With no row selected after a redraw the click is ignored, as for Remove Netcast.
        If lv1.SelectedItems.Count > 0 Then move_down()
    End Sub

    ''' <summary>
    ''' Mirror of move_up: swaps the selected feed with the one below it, and the last feed wraps to
    ''' index 0, with the same date exchange and redraw.
    ''' </summary>
    Function move_down() As VariantType
        Dim h_found As Integer = 0
        Dim swap_index As Integer
        Dim p_tmp_sync As String = ""
        Dim l_a As System.Windows.Forms.ListView.SelectedListViewItemCollection
        Dim a_header, c_header As New Netcast_header
        Dim tmp_sync As String = ""
        Dim d_alNetcast As New ArrayList

        If conn_ok Then
            MsgBox("Phone update in progress. Please wait for completion or cancel, then retry.", MsgBoxStyle.Information)
            Exit Function
        End If

        Try
            l_a = lv1.SelectedItems
            sel_item = l_a(0)
        Catch ex As Exception
        End Try

        ' Code 6 identifies move down, or 16 when scan_next_dbl is positive.
        If Timer_get_netcasts.Interval = 1000 Then
            cancel_scan = 6
            If scan_next_dbl > 0 Then
                cancel_scan = cancel_scan + 10
                Timer_get_netcasts.Interval = 1
            Else
                diag_scan.Show()
            End If
            Exit Function
        End If

        For h_found = 0 To galHeader.Count - 1 Step 1
            a_header = DirectCast(galHeader(h_found), Netcast_header)
            If a_header.title.Equals(sel_item.Text.TrimStart) Then
                p_tmp_sync = a_header.last_scan_date 'Save current Sync date for moving down
                Exit For
            End If
        Next

        ' With 4 feeds, moving index 3 down swaps it with index 0.
        If h_found = galHeader.Count - 1 Then 'bring it to top
            swap_index = 0
        Else
            swap_index = h_found + 1
        End If

        ' As in move_up, the two feeds swap places while each slot keeps its last_scan_date.
        c_header = DirectCast(galHeader(swap_index), Netcast_header)
        tmp_sync = c_header.last_scan_date
        c_header.last_scan_date = p_tmp_sync
        a_header = DirectCast(galHeader(h_found), Netcast_header)
        a_header.last_scan_date = tmp_sync
        galHeader(h_found) = c_header : galHeader(swap_index) = a_header

        Add_netcast_form.sort_header()
        dispList("Full", d_alNetcast)
    End Function

    Private Sub RemoveNETCASTToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RemoveNETCASTToolStripMenuItem.Click
        ' A redraw of the list clears its selection but leaves this menu item shown. With no row
        ' selected the click is ignored, so no show chosen earlier is removed.
        If lv1.SelectedItems.Count > 0 Then remove_netcast()
    End Sub

    ''' <summary>
    ''' Removes the selected feed after a Yes/No confirmation. Its failed episodes are always
    ''' dropped from the episode file. If other episodes of the feed remain, the feed is only tagged
    ''' REMOVE; otherwise its header, files and folder are deleted. The header file is then
    ''' rewritten and the list redrawn.
    ''' </summary>
    Function remove_netcast() As VariantType
        Dim a_header As New Netcast_header
        Dim files() As String 'Filenames to delete
        Dim del_file As String 'File name
        Dim l_a As System.Windows.Forms.ListView.SelectedListViewItemCollection
        Dim answer As MsgBoxResult
        Dim do_uncast As Boolean = False
        Dim d_alNetcast As New ArrayList
        Dim cnt As Integer = 0
        Dim dropped_failed As Boolean = False

        If conn_ok Then
            MsgBox("Phone update in progress. Please wait for completion or cancel, then retry.", MsgBoxStyle.Information)
            Exit Function
        End If

        Try
            l_a = lv1.SelectedItems
            sel_item = l_a(0)
        Catch ex As Exception
        End Try

        If Timer_get_netcasts.Interval = 1000 Then
            cancel_scan = 7
            If scan_next_dbl > 0 Then
                cancel_scan = cancel_scan + 10
                Timer_get_netcasts.Interval = 1
            Else
                diag_scan.Show()
            End If
            Exit Function
        End If

        cnt = 0
        ' cnt counts the headers passed before the match. After the loop, a_header holds the last
        ' header visited, so the title is tested again below to tell a match from the loop simply
        ' running out.
        For Each a_header In galHeader
            If a_header.title.Equals(sel_item.Text.TrimStart) Then
                Exit For
            End If
            cnt = cnt + 1
        Next
        ' On a match, the header is fetched again by index so later changes are written back to
        ' slot cnt.
        If a_header.title.Equals(sel_item.Text.TrimStart) Then
            a_header = DirectCast(galHeader(cnt), Netcast_header)
        Else
            MsgBox("Warning! Unable to remove at this time.", MsgBoxStyle.Exclamation)
            Exit Function
        End If

        answer = MsgBox("Do you really want to remove this Netcast ?", MsgBoxStyle.YesNo)
        If answer = MsgBoxResult.No Then
            Exit Function
        End If

        Dim objReader As System.IO.StreamReader = Nothing
        Try
            Dim cn_a_items As New Netcast_items
            objReader = System.IO.File.OpenText(path_data & new_netcasts)

            ' Episodes of this feed whose status contains "#SF" are left out of d_alNetcast. Any
            ' other episode of the feed sets do_uncast. For example, a feed with one "#SX", one
            ' "#SF02" and one sent episode keeps two and is tagged; a feed whose episodes all
            ' failed is fully deleted.
            Do While objReader.Peek() >= 0
                With cn_a_items
                    .netcast = objReader.ReadLine
                    .title = objReader.ReadLine()
                    .file_name = objReader.ReadLine()
                    .pub_date = objReader.ReadLine()
                    .status = objReader.ReadLine()
                    .duration = objReader.ReadLine()
                End With
                If cn_a_items.netcast.Equals(a_header.title) And cn_a_items.status.IndexOf("#SF") > -1 Then
                    'do not add any fail items back intentionally they cant be 'removed'
                    dropped_failed = True
                Else
                    d_alNetcast.Add(cn_a_items)
                    If cn_a_items.netcast.Equals(a_header.title) Then
                        do_uncast = True
                    End If
                End If
            Loop

            objReader.Close()
        Catch Err As System.IO.FileNotFoundException
            ' Handle the case where the file cannot be found.
        Catch ex As Exception
            ' Unread episodes may still belong to this feed, so nothing is removed.
            If objReader IsNot Nothing Then objReader.Close()
            MsgBox("Warning! There is a problem with the NetcastXpress data files. Please restore from backup to " & My.Settings.nx_root, MsgBoxStyle.Critical)
            Exit Function
        End Try

        ' The file is rewritten only when something was dropped, using the same six-line order
        ' that dispList reads.
        If dropped_failed Then
            'rewrite the new netcasts list without the failed items
            Dim objStreamWriter As StreamWriter
            Dim cn_a_items As New Netcast_items
            Try
                objStreamWriter = File.CreateText(path_data & new_netcasts)

                For Each cn_a_items In d_alNetcast
                    With cn_a_items
                        objStreamWriter.WriteLine(.netcast)
                        objStreamWriter.WriteLine(.title)
                        objStreamWriter.WriteLine(.file_name)
                        objStreamWriter.WriteLine(.pub_date)
                        objStreamWriter.WriteLine(.status)
                        objStreamWriter.WriteLine(.duration)
                    End With
                Next
                objStreamWriter.Close()
            Catch ex As Exception
                MsgBox("Warning! There is a problem with the NetcastXpress data files. Please restore from backup to " & My.Settings.nx_root, MsgBoxStyle.Critical)
            End Try
        End If

        ' The tagged feed stays in galHeader. dispList shows it as "Pending Removal" for as long
        ' as any of its episodes remain.
        If do_uncast Then
            a_header.activity_type = a_header.activity_type & " REMOVE"
            galHeader(cnt) = a_header
        Else
            'And Remove Selected Item from GalHeader
            galHeader.RemoveAt(cnt)
            ' Every file in the feed's folder is deleted before the folder itself, since
            ' Directory.Delete without recursion needs the folder to be empty.
            files = Directory.GetFiles(path_netcasts & a_header.title)
            For Each del_file In files
                File.Delete(del_file)
            Next

            Try
                System.IO.Directory.Delete(path_netcasts & a_header.title)
            Catch ex As Exception
                MsgBox("Warning! Error deleting folder - please delete manually: " & path_netcasts & a_header.title, MsgBoxStyle.Exclamation)
            End Try
        End If
        Try
            Dim objStreamWriter As StreamWriter
            ' Each header is written as eight lines in this fixed order, and galHeader is saved
            ' whether the feed was tagged or removed.
            objStreamWriter = File.CreateText(path_data & "netcast_header.dat")
            For Each a_header In galHeader
                objStreamWriter.WriteLine(a_header.netcast_url)
                objStreamWriter.WriteLine(a_header.title)
                objStreamWriter.WriteLine(a_header.description)
                objStreamWriter.WriteLine(a_header.last_cast_date)
                objStreamWriter.WriteLine(a_header.xml_type)
                objStreamWriter.WriteLine(a_header.activity_type)
                objStreamWriter.WriteLine(a_header.last_scan_date)
                objStreamWriter.WriteLine(a_header.owners)
            Next
            objStreamWriter.Close()
        Catch ex As Exception
            MsgBox("Warning! There is a problem with the NetcastXpress data files. Please restore from backup to " & My.Settings.nx_root, MsgBoxStyle.Critical)
        End Try
        ' The filtered list is passed in, so dispList shows it without re-reading unless it is
        ' empty.
        trim_archive()
        dispList("Full", d_alNetcast)
    End Function

    Private Sub NetcastOptionsToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles NetcastOptionsToolStripMenuItem.Click
        ' With no row selected after a redraw the click is ignored, as for Remove Netcast.
        If lv1.SelectedItems.Count > 0 Then netcast_options()
    End Sub

    ''' <summary>
    ''' Opens the options dialog for the selected feed, after the same connection and timer checks
    ''' as the other actions, with code 8 left in cancel_scan.
    ''' </summary>
    Function netcast_options() As VariantType
        Dim l_a As System.Windows.Forms.ListView.SelectedListViewItemCollection

        If conn_ok Then
            MsgBox("Phone update in progress. Please wait for completion or cancel, then retry.", MsgBoxStyle.Information)
            Exit Function
        End If

        Try
            l_a = lv1.SelectedItems
            sel_item = l_a(0)
        Catch ex As Exception
        End Try

        If Timer_get_netcasts.Interval = 1000 Then
            cancel_scan = 8
            If scan_next_dbl > 0 Then
                cancel_scan = cancel_scan + 10
                Timer_get_netcasts.Interval = 1
            Else
                diag_scan.Show()
            End If
            Exit Function
        End If

        ' add_netc is True only while the modal dialog is open. ShowDialog blocks until the dialog
        ' closes, and the flag is then cleared.
        add_netc = True
        Diag_Netcast_options.ShowDialog()
        add_netc = False
        Return VariantType.Empty
    End Function

End Class
