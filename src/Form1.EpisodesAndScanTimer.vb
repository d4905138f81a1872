Option Explicit On

Imports System.IO
Imports WMPLib

Partial Public Class Form1

    Private Sub PlayEpisodeToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PlayEpisodeToolStripMenuItem.Click

        Dim episode As Netcast_items = New Netcast_items
        Dim sel_items As ListView.SelectedListViewItemCollection
        Dim sel_item As ListViewItem

        If conn_ok = True Then
            MsgBox("Phone update in progress. Please wait for completion or cancel, then retry.", MsgBoxStyle.Information)
            Exit Sub
        End If

        Try
            sel_items = lv1.SelectedItems
            ' Item(0) throws when nothing is selected, and the click is then silently ignored.
            sel_item = sel_items.Item(0)
        Catch ex As Exception
            Exit Sub
        End Try

        Try
            Dim SR As StreamReader
            SR = File.OpenText(path_data & new_netcasts)
            ' Each record is six lines. Only the first three are needed here, so the other three
            ' are skipped to stay aligned. If no title matches, episode keeps the last record in the
            ' file.
            Do While SR.Peek >= 0
                episode.netcast = SR.ReadLine
                episode.title = SR.ReadLine
                episode.file_name = SR.ReadLine
                ' List item text can carry leading spaces, so it is trimmed before comparing with
                ' the stored title.
                If episode.title.Equals(sel_item.Text.TrimStart) Then Exit Do

                SR.ReadLine()
                SR.ReadLine()
                SR.ReadLine()
            Loop
            SR.Close()
        Catch ex As Exception
            MsgBox("Warning! There is a problem with the NetcastXpress data files. Please restore from backup to " & My.Settings.nx_root, MsgBoxStyle.Critical)
            Exit Sub
        End Try

        Try
            ' display the Windows Media Player and label
            media_episode.Visible = True
            wm_label.Visible = True
            wm_art.Visible = True

            Dim cover_art As Image

            ' if there is album art, display it; if not display RSS logo
            If (File.Exists(path_netcasts & episode.netcast & "\big_aa.img")) Then

                Try
                    ' The image is copied, as one read from a stream needs that stream open for as
                    ' long as it is drawn; Using closes the file either way.
                    Using imgStream As New FileStream(NetcastXpress.path_netcasts & episode.netcast & "\big_aa.img", FileMode.Open)
                        cover_art = New Bitmap(Image.FromStream(imgStream))
                    End Using
                Catch ex As Exception
                    cover_art = My.Resources.logo
                End Try

            Else
                cover_art = My.Resources.logo
            End If

            wm_art.Image = cover_art

            ' Lets the cover art paint before the player starts loading the file.
            Application.DoEvents()

            ' set filename
            media_episode.URL = path_netcasts & episode.netcast & "\" & episode.file_name

        Catch ex As Exception
            MsgBox("Warning! Problem with Windows Media Player", MsgBoxStyle.Exclamation)
        End Try

    End Sub

    Private Sub RemoveEpisodeToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RemoveEpisodeToolStripMenuItem.Click
        ' While the player is shown it may hold the episode file open, and File.Delete would fail
        ' on it.
        If media_episode.Visible = True Then
            MsgBox("Please stop playing this episode before removing it.", MsgBoxStyle.Information)
        ElseIf lv1.SelectedItems.Count > 0 Then
            ' A redraw of the list clears its selection but leaves this menu item shown. With no
            ' row selected the click is ignored, so no row chosen earlier is removed.
            remove_episode()
        End If
    End Sub

    Function remove_episode() As VariantType
        Dim episode As Netcast_items = New Netcast_items
        Dim newitems As New ArrayList
        Dim sel_items As ListView.SelectedListViewItemCollection

        If conn_ok = True Then
            MsgBox("Phone update in progress. Please wait for completion or cancel, then retry.", MsgBoxStyle.Information)
            Exit Function
        End If

        Try
            sel_items = lv1.SelectedItems
            sel_item = sel_items.Item(0)
        Catch ex As Exception
            ' Only a request queued during a scan finds the selection gone, after a redraw; it
            ' keeps the row chosen when it was queued.
        End Try

        ' Green marks an episode not yet on the phone. Any other colour blocks removal.
        If sel_item.ForeColor <> Color.Green Then
            MsgBox("This episode is already on the phone. Unable to remove", MsgBoxStyle.Information)
            Return VariantType.Null
        End If

        ' An interval of 1000 means the countdown or a scan is running. The request is parked in
        ' cancel_scan: the units digit 4 selects remove_episode, and the tick runs it once the
        ' value exceeds 9.
        If Timer_get_netcasts.Interval = 1000 Then
            cancel_scan = 4
            ' While the countdown runs, adding 10 makes the request ready to act on. An interval
            ' of 1 makes the next tick fire almost at once instead of after up to a second.
            If scan_next_dbl > 0 Then
                cancel_scan += 10
                Timer_get_netcasts.Interval = 1
            Else
                diag_scan.Show()
            End If
            ' Exit Function returns the default VariantType.Empty, the same value as success, so
            ' callers cannot tell a deferred removal from a completed one.
            Exit Function
        End If

        ' copy new_netcasts.dat to old and delete from new 
        Try

            Dim SR As StreamReader
            SR = File.OpenText(path_data & new_netcasts)
            Do While SR.Peek >= 0
                episode.netcast = SR.ReadLine
                episode.title = SR.ReadLine
                episode.file_name = SR.ReadLine
                episode.pub_date = SR.ReadLine
                episode.status = SR.ReadLine
                episode.duration = SR.ReadLine
                newitems.Add(episode)
            Loop
            SR.Close()

        Catch ex As Exception
            MsgBox("Warning! There is a problem with the NetcastXpress data files. Please restore from backup to " & My.Settings.nx_root, MsgBoxStyle.Critical)
            Return VariantType.Null
        End Try

        Try
            ' Archived records keep only three lines (netcast, title, file name), while current
            ' records keep all six.
            Dim oldWriter As StreamWriter = File.AppendText(path_data & old_netcasts)
            ' CreateText empties new_netcasts.dat. This is only safe because every record was read
            ' into newitems first and the archive is already open.
            Dim newWriter As StreamWriter = File.CreateText(path_data & new_netcasts)

            For Each episode In newitems
                If episode.title.Equals(sel_item.Text.TrimStart) Then
                    Try
                        ' A failed delete is ignored. The record is still moved to the archive, so
                        ' the file can be left on disk with no entry listing it.
                        If File.Exists(path_netcasts & episode.netcast & "\" & episode.file_name) Then
                            File.Delete(path_netcasts & episode.netcast & "\" & episode.file_name)
                        End If
                    Catch ex As Exception
                    End Try

                    oldWriter.WriteLine(episode.netcast)
                    oldWriter.WriteLine(episode.title)
                    oldWriter.WriteLine(episode.file_name)
                Else
                    newWriter.WriteLine(episode.netcast)
                    newWriter.WriteLine(episode.title)
                    newWriter.WriteLine(episode.file_name)
                    newWriter.WriteLine(episode.pub_date)
                    newWriter.WriteLine(episode.status)
                    newWriter.WriteLine(episode.duration)

                End If

            Next
            newWriter.Close()
            oldWriter.Close()

        Catch ex As Exception
            MsgBox("Warning! There is a problem with the NetcastXpress data files. Please restore from backup to " & My.Settings.nx_root, MsgBoxStyle.Critical)
            Return VariantType.Null
        End Try

        sel_item.Remove()
        ledger_lines()
        Return VariantType.Empty
    End Function

    Private Sub Timer_get_netcasts_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer_get_netcasts.Tick
        Dim time1 As Date = "00:00:00 AM"
        Dim lvlitems As ListViewItem

        ' get_netcasts processing    
        If cancel_scan > 9 Then
            If cancel_scan = 21 Or cancel_scan = 31 Then End
            ' The interval goes back to 30000 so it no longer matches the 1000 that marks a busy
            ' scan.
            Timer_get_netcasts.Interval = 30000
            Timer_get_netcasts.Enabled = False
            RssBox.Image = My.Resources.rss_0

            For i As Integer = 0 To lv1.Items.Count - 1     ' set no more error images
                lvlitems = lv1.Items.Item(i)
                Try
                    If lvlitems.SubItems.Item(3).Text.Length > 0 Then
                        lvlitems.ImageIndex = 0
                    End If
                Catch ex As Exception

                End Try
            Next

            PictureBox1.Image = My.Resources.logo
            lblScanNext.Text = ""
            sleep_do(100)
            If cancel_scan = 12 Or cancel_scan = 22 Or cancel_scan = 32 Then
                If cancel_scan = 22 Or cancel_scan = 32 Then diag_scan.Close()
                cancel_scan = 0
                add_netcasts()
            ElseIf cancel_scan = 13 Or cancel_scan = 23 Or cancel_scan = 33 Then
                If cancel_scan = 23 Or cancel_scan = 33 Then diag_scan.Close()
                cancel_scan = 0

            ElseIf cancel_scan = 14 Or cancel_scan = 24 Or cancel_scan = 34 Then
                If cancel_scan = 24 Or cancel_scan = 34 Then diag_scan.Close()
                cancel_scan = 0
                remove_episode()
            ElseIf cancel_scan = 15 Or cancel_scan = 25 Or cancel_scan = 35 Then
                If cancel_scan = 25 Or cancel_scan = 35 Then diag_scan.Close()
                cancel_scan = 0
                move_up()
            ElseIf cancel_scan = 16 Or cancel_scan = 26 Or cancel_scan = 36 Then
                If cancel_scan = 26 Or cancel_scan = 36 Then diag_scan.Close()
                cancel_scan = 0
                move_down()
            ElseIf cancel_scan = 17 Or cancel_scan = 27 Or cancel_scan = 37 Then
                If cancel_scan = 27 Or cancel_scan = 37 Then diag_scan.Close()
                cancel_scan = 0
                remove_netcast()
            ElseIf cancel_scan = 18 Or cancel_scan = 28 Or cancel_scan = 38 Then
                If cancel_scan = 28 Or cancel_scan = 38 Then diag_scan.Close()
                cancel_scan = 0
                netcast_options()
            End If
            Exit Sub
        End If

        ' if scanning in progress
        Timer_get_netcasts.Enabled = False      ' stop the running countdown clock

        scan_next_dbl -= 1
        If scan_next_dbl > 0 Then
            ' The remaining seconds are added to midnight and shown as a clock. For example, 3725
            ' shows as 01:02:05. Values of 86400 or more wrap past 24 hours.
            time1 = time1.AddSeconds(scan_next_dbl)
            lblScanNext.Text = "Next scan: " & time1.ToString("HH:mm:ss")
            ' Error icons are cleared one tick before the scan starts.
            If scan_next_dbl = 1 Then
                For i As Integer = 0 To lv1.Items.Count - 1     ' set no more error images
                    lvlitems = lv1.Items.Item(i)
                    Try
                        If lvlitems.SubItems.Item(3).Text.Length > 0 Then
                            lvlitems.ImageIndex = 0
                        End If
                    Catch ex As Exception

                    End Try
                Next
            End If
            Timer_get_netcasts.Enabled = True       ' waiting to scan, restart the clock
            Exit Sub
        End If

        ' no more delay, time to scan - note got this far, already checked whether or not scanning is enabled
        If loop_complete_flag = False Then
            lblScanNext.Text = "Checking for Netcasts"
            Application.DoEvents()
            get_netcasts()
        Else
            loop_complete_flag = False
            retry_flag = False
            scan_next_dbl = scan_gap_dbl
            time1 = time1.AddSeconds(scan_next_dbl)
            lblScanNext.Text = "Next scan: " & time1.ToString("HH:mm:ss")
            PictureBox1.Image = My.Resources.logo
            Application.DoEvents()
        End If
        Timer_get_netcasts.Enabled = True       ' start the clock
        Exit Sub

    End Sub
End Class
