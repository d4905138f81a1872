''' <summary>
''' Runs scans against a local FeedServer. Start gives the server cover art, writes one subscribed
''' show and opens the form, and Mp3 builds audio files of known size for the server to hand out.
''' Pump and OnceWhen keep the UI loop running while a scan works, or act from inside it. Records
''' splits the one-field-per-line data files back into episode or archive records so results can be
''' compared whole. Other tests cover retries of failed downloads, removal during and between scans,
''' trimming of the archive, and the duration, date, name and time helpers.
''' </summary>
Public Class ScanTests

    ''' <summary>MPEG-1 Layer III frames, 44.1 kHz: 128 kbps (index 9, 417 bytes) or 64 kbps (index 5, 208 bytes).</summary>
    Private Shared Function Mp3(ByVal rateIndex As Integer, ByVal frames As Integer) As Byte()
        ' Only index 9 gets 417-byte frames; every other index gets 208. For example, Mp3(9, 1200)
        ' is 417 × 1200 = 500,400 bytes and Mp3(5, 2000) is 208 × 2000 = 416,000 bytes.
        Dim size As Integer = If(rateIndex = 9, 417, 208)
        ' The upper bound is size * frames - 1, so the length is exactly size * frames. Every byte
        ' outside the four-byte frame headers stays zero.
        Dim b(size * frames - 1) As Byte
        For i As Integer = 0 To frames - 1
            ' The rate index is shifted into the high four bits of each header's third byte.
            b(i * size) = &HFF : b(i * size + 1) = &HFB : b(i * size + 2) = CByte(rateIndex << 4) : b(i * size + 3) = &H44
        Next
        Return b
    End Function

    ''' <summary>A server with cover art and one show "Show A" on a.xml, and Form1 started on it.</summary>
    Private Shared Function Start(ByVal srv As FeedServer, ByRef root As String, Optional ByVal activity As String = "GROUP01 KEEPN") As Form1
        ' An 80×80 blank PNG is served as art.png, and the first scan test expects a 50×50
        ' small_aa.gif scaled from it.
        Using bmp As New Drawing.Bitmap(80, 80), ms As New MemoryStream()
            bmp.Save(ms, Drawing.Imaging.ImageFormat.Png)
            srv.Files("art.png") = ms.ToArray()
        End Using
        ' root is ByRef so the caller gets the new folder back for its checks and for restarting
        ' the form on the same data.
        root = MakeFolders(NewRoot())
        ' activity becomes the show's header field 5; most tests keep the default, and the group
        ' test passes GROUP02.
        WriteData(root, "netcast_header.dat", Show(srv.Root & "a.xml", "Show A", activity))
        Return StartForm1(root)
    End Function

    Private Shared Function Art(ByVal srv As FeedServer) As String
        ' A feed-level image tag that points at the art.png stored by Start, so each feed built
        ' with it carries cover art.
        Return "<itunes:image href=""" & srv.Root & "art.png""/>"
    End Function

    Private Shared Sub Pump(ByVal until As Func(Of Boolean), Optional ByVal seconds As Integer = 30)
        ' The deadline is wall-clock time, 30 seconds unless the caller gives another.
        Dim stopAt As Date = Now.AddSeconds(seconds)
        ' until is tested before each pass, so a condition that already holds returns at once.
        ' DoEvents lets the form's timers and any OnceWhen tick run on this thread.
        Do Until until() OrElse Now > stopAt
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
        ' Tested again after the loop so a timeout fails the test with "timed out", while a
        ' condition that turned true on the last pass still passes.
        Assert.True(until(), "timed out")
    End Sub

    ''' <summary>Runs act once, on the UI thread, as soon as cond holds (also while the program pumps inside a scan).</summary>
    Private Shared Function OnceWhen(ByVal cond As Func(Of Boolean), ByVal act As Action) As Timer
        ' This is a Windows Forms timer, so Tick runs on the UI thread. It also fires inside any
        ' nested loop the program runs, such as a modal dialog.
        Dim t As New Timer With {.Interval = 20}
        AddHandler t.Tick, Sub()
                               If cond() Then
                                   ' The timer is stopped before act runs because act may open a
                                   ' modal dialog, and that dialog's loop would otherwise raise
                                   ' Tick again and run act a second time.
                                   t.Stop()
                                   act()
                               End If
                           End Sub
        t.Start()
        ' The callers here ignore the returned timer; it stops itself after its one firing.
        Return t
    End Function

    ''' <summary>Scans while another program holds the header file; it lets go while the one warning is shown.</summary>
    Private Shared Sub ScanWithHeaderHeld(ByVal f As Form1, ByVal root As String)
        ' FileShare.None makes every other open of the header file fail until held is disposed.
        Using held As New FileStream(Path.Combine(root, "data", "netcast_header.dat"), FileMode.Open, FileAccess.ReadWrite, FileShare.None),
              letGo As New Modal(Function(dlg)
                                     held.Dispose()
                                     dlg.Close()
                                     Return True
                                 End Function)
            f.get_netcasts()
            ' Exactly one dialog must have come up during the whole scan.
            Assert.Single(letGo.Shown)
        End Using
    End Sub

    Private Shared Function Records(ByVal root As String, ByVal name As String) As List(Of String())
        Dim l As String() = ReadData(root, name)
        ' Archive records have three fields: show, title and file. Episode records have six: show,
        ' title, file, publication date, status and duration.
        Dim n As Integer = If(name = "old_netcasts.dat", 3, 6)
        ' Integer division drops an incomplete tail. For example, 13 lines of new_netcasts.dat
        ' give two records and the 13th line is ignored.
        Return Enumerable.Range(0, l.Length \ n).Select(Function(i) l.Skip(i * n).Take(n).ToArray()).ToList()
    End Function

    <Fact>
    Public Sub Scan_counts_down_fetches_the_next_episode_with_art_and_stops_when_pressed_again()
        Using srv As New FeedServer(), m = Modal.CloseAll()
            Dim root As String = Nothing
            srv.Files("e1.mp3") = Mp3(9, 1200)
            srv.AddFeed("a.xml", "T", Art(srv), {"Episode One", "Mon, 01 Jun 2020 10:00:00 GMT", "e1.mp3"})
            Dim f As Form1 = Start(srv, root)

            ' The first click starts the countdown. The label first reaches two seconds left and,
            ' once the scan is done, shows the next one-hour countdown.
            ClickOn(f.pb_btn_b)
            Pump(Function() f.lblScanNext.Text = "Next scan: 00:00:02")
            Pump(Function() f.lblScanNext.Text = "Next scan: 01:00:00")

            ' The one fetched episode is stored with status #P0#SX and the duration that
            ' getDuration reads from the saved file.
            Dim ep As String() = Records(root, "new_netcasts.dat").Single()
            Assert.Equal({"Show A", "Episode One", "e1.mp3", "Mon, 01 Jun 2020 10:00:00 GMT", "#P0#SX", f.getDuration(root & "/netcasts/Show A/e1.mp3")}, ep)
            ' The cover art is kept twice: as a 50×50 GIF scaled from the 80×80 PNG, and as
            ' big_aa.img.
            Using gif As New Drawing.Bitmap(root & "/netcasts/Show A/small_aa.gif")
                Assert.Equal(New Drawing.Size(50, 50), gif.Size)
            End Using
            Assert.True(File.Exists(root & "/netcasts/Show A/big_aa.img"))
            Dim header As String() = ReadData(root, "netcast_header.dat")
            ' Header field 3 now holds the publication date of the newest fetched episode.
            Assert.Equal("Mon, 01 Jun 2020 10:00:00 GMT", header(3))
            ' Show rows are indented by one space and episode rows by five.
            Assert.Equal({" Show A", "     Episode One"}, Rows(f))
            ' 1200 frames of 417 bytes is 500,400 bytes. (500,400 - 203) × 8 / 128 × 1000 =
            ' 31,262,312.5 µs, which CLng rounds to 31,262,312 and the column shows as 00:00:31.
            Assert.Equal("00:00:31", f.lv1.Items(1).SubItems(2).Text)
            ' The show row's column 1 shows the latest episode date in the form "01 Jun 20".
            Assert.Equal("01 Jun 20", f.lv1.Items(0).SubItems(1).Text)

            ' A second click stops the scan timer; the label clears and the interval goes back to
            ' 30000 ms.
            ClickOn(f.pb_btn_b)
            Pump(Function() Not f.Timer_get_netcasts.Enabled)
            Assert.Equal("", f.lblScanNext.Text)
            Assert.Equal(30000, f.Timer_get_netcasts.Interval)
        End Using
    End Sub

    <Fact>
    Public Sub A_show_with_no_new_episode_or_a_dead_feed_is_marked_on_its_row()
        Using srv As New FeedServer(), m = Modal.CloseAll()
            Dim root As String = Nothing
            srv.AddFeed("a.xml", "T", Art(srv))
            Dim f As Form1 = Start(srv, root)
            ' A feed with no items leaves the show row with the "no new" text and image 1.
            f.get_netcasts()
            Assert.Equal("No new netcasts available", f.lv1.Items(0).SubItems(4).Text)
            Assert.Equal(1, f.lv1.Items(0).ImageIndex)

            ' With the feed no longer served, a fresh form's scan marks the row failed with image
            ' 2 and writes the same text into header field 4.
            srv.Files.TryRemove("a.xml", Nothing)
            f = StartForm1(root)
            f.get_netcasts()
            Assert.Equal("Last connection failed", f.lv1.Items(0).SubItems(4).Text)
            Assert.Equal(2, f.lv1.Items(0).ImageIndex)
            Assert.Equal("Last connection failed", ReadData(root, "netcast_header.dat")(4))

            ' The header file is held by another program when the scan reads it back, and let go
            ' while the warning is shown: the show stays in the file.
            f = StartForm1(root)
            ' The catch-all handler is disposed first so that the Modal inside ScanWithHeaderHeld
            ' is the one that meets and counts the warning.
            m.Dispose()
            ScanWithHeaderHeld(f, root)
            ' Only the url and title are compared, because a scan rewrites later fields; the file
            ' must still hold exactly one 8-line show record.
            Assert.Equal(Show(srv.Root & "a.xml", "Show A").Take(2), ReadData(root, "netcast_header.dat").Take(2))
            Assert.Equal(8, ReadData(root, "netcast_header.dat").Length)
        End Using
    End Sub

    <Fact>
    Public Sub The_group_count_lets_a_show_fetch_again_in_the_same_scan()
        Using srv As New FeedServer(), m = Modal.CloseAll()
            Dim root As String = Nothing
            srv.Files("e1.mp3") = Mp3(9, 800)
            srv.Files("e2.mp3") = Mp3(9, 800)
            srv.Files("e3.mp3") = Mp3(9, 800)
            srv.AddFeed("a.xml", "T", Art(srv), {"E1", "Mon, 01 Jun 2020 10:00:00 GMT", "e1.mp3"}, {"E2", "Tue, 02 Jun 2020 10:00:00 GMT", "e2.mp3"}, {"E3", "Wed, 03 Jun 2020 10:00:00 GMT", "e3.mp3"})
            ' GROUP02 replaces the default GROUP01 for this show.
            Dim f As Form1 = Start(srv, root, "GROUP02 KEEPN")
            f.get_netcasts()
            ' After the first scan, header field 6 still reads 01/01/1999; only the second scan
            ' changes it.
            Assert.Equal("01/01/1999", ReadData(root, "netcast_header.dat")(6))
            f.get_netcasts()
            ' After two scans, E1 and E2 are waiting, oldest first, and E3 has not been fetched;
            ' field 7 ends at "1".
            Assert.Equal({"E1", "E2"}, Records(root, "new_netcasts.dat").Select(Function(r) r(1)))
            Assert.NotEqual("01/01/1999", ReadData(root, "netcast_header.dat")(6))
            Assert.Equal("1", ReadData(root, "netcast_header.dat")(7))
        End Using
    End Sub

    <Fact>
    Public Sub A_failed_download_is_listed_red_and_the_next_scan_retries_it()
        Using srv As New FeedServer(), m = Modal.CloseAll()
            Dim root As String = Nothing
            ' lost.mp3 is never put on the server, so its download fails.
            srv.AddFeed("a.xml", "T", Art(srv), {"Lost", "Mon, 01 Jun 2020 10:00:00 GMT", "lost.mp3"})
            Dim f As Form1 = Start(srv, root)
            f.get_netcasts()
            ' A failed download is still recorded, with failure count SF01 in its status and
            ' duration "0".
            Assert.Equal({"Show A", "Lost", "lost.mp3", "Mon, 01 Jun 2020 10:00:00 GMT", "#P0#SF01", "0"}, Records(root, "new_netcasts.dat").Single())
            Assert.Equal(Drawing.Color.Red, f.lv1.Items(1).ForeColor)
            Assert.Equal("File download failed", f.lv1.Items(1).SubItems(4).Text)

            ' The file is now served as 2000 frames at 64 kbps. The next scan retries it, and the
            ' same record switches to #P0#SX with the real duration.
            srv.Files("lost.mp3") = Mp3(5, 2000)
            retry_flag = False
            f.get_netcasts()
            Dim ep As String() = Records(root, "new_netcasts.dat").Single()
            Assert.Equal("#P0#SX", ep(4))
            Assert.Equal(f.getDuration(root & "/netcasts/Show A/lost.mp3"), ep(5))
        End Using
    End Sub

    <Fact>
    Public Sub RetryFailed_counts_failures_and_archives_the_fourth()
        Using srv As New FeedServer(), m = Modal.CloseAll()
            Dim root As String = Nothing
            srv.AddFeed("a.xml", "T", Art(srv), {"Once", "Mon, 01 Jun 2020 10:00:00 GMT", "once.mp3"}, {"Thrice", "Tue, 02 Jun 2020 10:00:00 GMT", "thrice.mp3"})
            ' The status suffix counts failures: SF01 has failed once and SF03 three times.
            Dim once As String() = {"Show A", "Once", "once.mp3", "Mon, 01 Jun 2020 10:00:00 GMT", "#P0#SF01", "0"}
            Dim thrice As String() = {"Show A", "Thrice", "thrice.mp3", "Tue, 02 Jun 2020 10:00:00 GMT", "#P0#SF03", "0"}
            ' Start here only sets up the server art and the header. Its form is dropped, and a
            ' fresh one is opened after the episode file is written so that it loads both records.
            Start(srv, root)
            WriteData(root, "new_netcasts.dat", once.Concat(thrice).ToArray())
            Dim f As Form1 = StartForm1(root)
            Dim items As New ArrayList
            For Each r As String() In {once, thrice}
                ' Each item is filled from the same six fields as the file record, in the same
                ' order.
                items.Add(New Netcast_items With {.netcast = r(0), .title = r(1), .file_name = r(2), .pub_date = r(3), .status = r(4), .duration = r(5)})
            Next

            ' Neither audio file is on the server, so both fail again. Once goes from SF01 to SF02
            ' and stays. Thrice reaches its fourth failure and moves to the archive with only
            ' show, title and file.
            Dim left As ArrayList = f.retryFailed(items)

            Assert.Equal({"#P0#SF02"}, left.Cast(Of Netcast_items).Select(Function(i) i.status))
            Assert.Equal({"Show A", "Once", "once.mp3", "Mon, 01 Jun 2020 10:00:00 GMT", "#P0#SF02", "0"}, ReadData(root, "new_netcasts.dat"))
            Assert.Equal({"Show A", "Thrice", "thrice.mp3"}, ReadData(root, "old_netcasts.dat"))

            ' A feed that cannot be fetched says nothing of the episode: it waits for the next retry.
            srv.Files.TryRemove("a.xml", Nothing)
            ' With the feed gone, the retry changes neither the count nor either file.
            left = f.retryFailed(left)
            Assert.Equal({"#P0#SF02"}, left.Cast(Of Netcast_items).Select(Function(i) i.status))
            Assert.Equal({"Show A", "Once", "once.mp3", "Mon, 01 Jun 2020 10:00:00 GMT", "#P0#SF02", "0"}, ReadData(root, "new_netcasts.dat"))
            Assert.Equal({"Show A", "Thrice", "thrice.mp3"}, ReadData(root, "old_netcasts.dat"))
        End Using
    End Sub

    <Fact>
    Public Sub During_a_scan_Exit_offers_diag_scan_Cancel_goes_on_and_Add_with_Wait_runs_after_the_show()
        Using srv As New FeedServer()
            Dim root As String = Nothing
            srv.Files("slow.mp3") = Mp3(9, 1200)
            srv.AddFeed("a.xml", "T", Art(srv), {"Slow", "Mon, 01 Jun 2020 10:00:00 GMT", "slow.mp3"})
            Dim f As Form1 = Start(srv, root)
            Dim m As Modal = Modal.CloseAll()
            Dim dlg As diag_scan = Nothing
            Dim exitSeen, addSeen As Boolean
            ' Fires once the progress panel appears, which happens inside the running scan's own
            ' message pumping.
            OnceWhen(Function() f.progPanel.Visible, Sub()
                                                       ClickOn(f.pb_btn_e)
                                                       dlg = Global.NetcastXpress.My.MyProject.Forms.diag_scan
                                                       ' Exit during a scan opens diag_scan with
                                                       ' cancel_scan at 1, and Cancel lets the scan go on.
                                                       exitSeen = dlg.Visible AndAlso cancel_scan = 1
                                                       dlg.btn_cancel.PerformClick()
                                                       f.add_netcasts()
                                                       dlg = Global.NetcastXpress.My.MyProject.Forms.diag_scan
                                                       ' Add during the scan reopens diag_scan with
                                                       ' cancel_scan at 2, and Wait puts Add off until the
                                                       ' show is done.
                                                       addSeen = dlg.Visible AndAlso cancel_scan = 2
                                                       dlg.btn_wait.PerformClick()
                                                   End Sub)

            ClickOn(f.pb_btn_b)
            ' The first dialog recorded after the scan must be the deferred Add Netcast.
            Pump(Function() m.Shown.Count > 0)

            Assert.True(exitSeen AndAlso addSeen)
            Assert.Contains("Add Netcast", m.Shown(0))
            ' The download finished despite both interruptions, the scan timer was not restarted,
            ' and diag_scan is closed.
            Assert.Equal("#P0#SX", Records(root, "new_netcasts.dat").Single()(4))
            Assert.False(f.Timer_get_netcasts.Enabled)
            Assert.False(dlg.Visible)
            m.Dispose()
        End Using
    End Sub

    <Fact>
    Public Sub Now_stops_the_download_and_removes_the_part_file()
        Using srv As New FeedServer(), m = Modal.CloseAll()
            Dim root As String = Nothing
            srv.Files("slow.mp3") = Mp3(9, 1200)
            srv.AddFeed("a.xml", "T", Art(srv), {"Slow", "Mon, 01 Jun 2020 10:00:00 GMT", "slow.mp3"})
            Dim f As Form1 = Start(srv, root)
            ' Waits until some bytes have arrived, so a partial file exists to be cleaned up.
            OnceWhen(Function() f.progPanel.Visible AndAlso f.ProgressBar1.Value > 0, Sub()
                                                                                          ' Clicking the scan button during a download opens
                                                                                          ' diag_scan, and Now aborts the download.
                                                                                          ClickOn(f.pb_btn_b)
                                                                                          Global.NetcastXpress.My.MyProject.Forms.diag_scan.btn_now.PerformClick()
                                                                                      End Sub)
            ClickOn(f.pb_btn_b)
            ' The interval going back to 30000 marks the end of the stop.
            Pump(Function() f.Timer_get_netcasts.Interval = 30000)

            Assert.False(File.Exists(root & "/netcasts/Show A/slow.mp3"))
            ' The episode file is either absent or empty.
            Assert.False(File.Exists(root & "/data/new_netcasts.dat") AndAlso ReadData(root, "new_netcasts.dat").Length > 0)
            ' cancel_scan is back to 0 after the abort.
            Assert.Equal(0, cancel_scan)
        End Using
    End Sub

    <Fact>
    Public Sub Remove_Episode_deletes_and_archives_it_and_refuses_one_already_on_the_phone()
        Dim root As String = MakeFolders(NewRoot())
        WriteData(root, "netcast_header.dat", Show("http://127.0.0.1:9/a.xml", "Show A"))
        ' w.mp3 has the default status, while p.mp3 carries #P1#SY, which is what gets it refused
        ' below.
        WriteData(root, "new_netcasts.dat", Episode("Show A", "Waiting", "w.mp3").Concat(Episode("Show A", "On phone", "p.mp3", "#P1#SY")).ToArray())
        Directory.CreateDirectory(root & "/netcasts/Show A")
        File.WriteAllText(root & "/netcasts/Show A/w.mp3", "x")
        Dim f As Form1 = StartForm1(root)

        f.lv1.Items(1).Selected = True
        ' An episode row offers Remove Episode and Play but not the show-only Move and Remove
        ' Netcast items.
        Assert.True(f.RemoveEpisodeToolStripMenuItem.Available AndAlso f.PlayEpisodeToolStripMenuItem.Available)
        Assert.False(f.MoveUPToolStripMenuItem.Available OrElse f.RemoveNETCASTToolStripMenuItem.Available)
        ' While another program holds the archive, the user is told and nothing is removed.
        Using busy As New FileStream(root & "/data/old_netcasts.dat", FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.None), m = Modal.CloseAll()
            f.RemoveEpisodeToolStripMenuItem.PerformClick()
            Assert.Contains("problem with the NetcastXpress data files", m.Shown.Single())
        End Using
        ' After the failed removal, both records, the audio file and the rows are all unchanged.
        Assert.Equal({"Waiting", "On phone"}, Records(root, "new_netcasts.dat").Select(Function(r) r(1)))
        Assert.True(File.Exists(root & "/netcasts/Show A/w.mp3"))
        Assert.Equal({" Show A", "     Waiting", "     On phone"}, Rows(f))
        ' Row 1 is still selected, so this removes Waiting: its file is deleted and its record
        ' moves to the archive.
        f.RemoveEpisodeToolStripMenuItem.PerformClick()

        Assert.False(File.Exists(root & "/netcasts/Show A/w.mp3"))
        Assert.Equal({"Show A", "Waiting", "w.mp3"}, ReadData(root, "old_netcasts.dat"))
        Assert.Equal({" Show A", "     On phone"}, Rows(f))

        f.lv1.Items(1).Selected = True
        Using m = Modal.CloseAll()
            ' The #P1 episode is refused with a single message and its record stays.
            f.RemoveEpisodeToolStripMenuItem.PerformClick()
            Assert.Single(m.Shown)
        End Using
        Assert.Equal("On phone", Records(root, "new_netcasts.dat").Single()(1))

        ' A scan pass ends by redrawing the list: no row is selected, yet the menu still offers
        ' Remove Episode.
        Using m = Modal.CloseAll()
            ' After the two scans nothing is selected; Remove Episode is still offered, but it
            ' does nothing and shows no message.
            f.get_netcasts()
            f.get_netcasts()
            Assert.Empty(f.lv1.SelectedItems)
            Assert.True(f.RemoveEpisodeToolStripMenuItem.Available)
            f.RemoveEpisodeToolStripMenuItem.PerformClick()
            Assert.Empty(m.Shown)
        End Using
    End Sub

    <Fact>
    Public Sub Remove_Episode_during_the_countdown_is_queued_for_the_next_tick()
        Dim root As String = MakeFolders(NewRoot())
        WriteData(root, "netcast_header.dat", Show("http://127.0.0.1:9/a.xml", "Show A"))
        WriteData(root, "new_netcasts.dat", Episode("Show A", "Waiting", "w.mp3"))
        Dim f As Form1 = StartForm1(root)
        ' Starting the countdown means the removal cannot run right away.
        ClickOn(f.pb_btn_b)
        f.lv1.Items(1).Selected = True
        f.RemoveEpisodeToolStripMenuItem.PerformClick()
        ' The removal request is held in cancel_scan as 14 and carried out when the timer fires.
        Assert.Equal(14, cancel_scan)
        ' Once the tick has run, the episode is archived and only the show row is left.
        Pump(Function() Not f.Timer_get_netcasts.Enabled)
        Assert.Equal({"Show A", "Waiting", "w.mp3"}, ReadData(root, "old_netcasts.dat"))
        Assert.Equal({" Show A"}, Rows(f))
    End Sub

    <Fact>
    Public Sub A_removed_show_is_purged_and_a_header_file_that_cannot_be_read_loses_no_other_show()
        Dim root As String = MakeFolders(NewRoot())
        ' Show A has REMOVE in its activity field, so the next scan purges it.
        Dim both As String() = Show("http://127.0.0.1:9/a.xml", "Show A", "GROUP01 KEEPN REMOVE").Concat(Show("http://127.0.0.1:9/b.xml", "Show B")).ToArray()
        WriteData(root, "netcast_header.dat", both)
        Dim f As Form1 = StartForm1(root)

        ' Held by another program while the removal reads it, let go while the warning is shown.
        ScanWithHeaderHeld(f, root)
        ' Show A is gone and Show B's 8 lines remain, even though the header was held during the
        ' removal.
        Dim left As String() = ReadData(root, "netcast_header.dat")
        Assert.Equal(8, left.Length)
        Assert.Equal("Show B", left(1))
        Assert.Equal({" Show B"}, Rows(f))

        ' The header file is gone when the removal reads it: the header lock is let go.
        WriteData(root, "netcast_header.dat", both)
        f = StartForm1(root)
        ' The file is deleted after the form has loaded it, so only the removal's read finds it
        ' missing.
        File.Delete(Path.Combine(root, "data", "netcast_header.dat"))
        Using m = Modal.CloseAll()
            f.get_netcasts()
            Assert.Contains("No netcast header file found", m.Shown.Single())
        End Using
        ' The private lock_nc_header field is read by reflection and must be False after the
        ' failed read.
        Assert.False(CBool(GetType(Form1).GetField("lock_nc_header", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f)))
    End Sub

    <Fact>
    Public Sub To_Send_sums_the_waiting_episodes_and_the_start_trims_the_archive()
        Dim root As String = MakeFolders(NewRoot())
        WriteData(root, "netcast_header.dat", Show("http://127.0.0.1:9/a.xml", "Show A"))
        ' Durations are in microseconds. The two #P0 episodes add up to 90,000,000 + 30,000,000 =
        ' 120,000,000 µs, shown as 00:02:00; the #P1 episode is not counted.
        WriteData(root, "new_netcasts.dat", Episode("Show A", "One", "1.mp3", "#P0#SX", "90000000").Concat(Episode("Show A", "Two", "2.mp3", "#P0#SX", "30000000")).Concat(Episode("Show A", "Sent", "3.mp3", "#P1#SY", "600000000")).ToArray())
        ' The archive gets 120 records for Show A plus one for a show that is not in the header,
        ' 363 lines in all.
        WriteData(root, "old_netcasts.dat", Enumerable.Range(1, 120).SelectMany(Function(i) {"Show A", "Old " & i, "old" & i & ".mp3"}).Concat({"Gone show", "G", "g.mp3"}).ToArray())

        Dim f As Form1 = StartForm1(root)

        Assert.Equal("To Send: 00:02:00", f.lblSyncStatus.Text)
        Dim old As String() = ReadData(root, "old_netcasts.dat")
        ' After start, 100 records (300 lines) remain, beginning with Old 21. The first 20 Show A
        ' records and the Gone show record have been dropped.
        Assert.Equal(300, old.Length)
        Assert.Equal("Old 21", old(1))
    End Sub

    <Fact>
    Public Sub GetDuration_reads_the_bit_rate_from_the_frames()
        Dim f As New Form1()
        Dim dir As String = NewRoot()
        File.WriteAllBytes(dir & "/128.mp3", Mp3(9, 1200))
        File.WriteAllBytes(dir & "/64.mp3", Mp3(5, 2000))
        ' none.mp3 is 480,000 zero bytes with no frame header at all.
        File.WriteAllBytes(dir & "/none.mp3", New Byte(479999) {})
        ' (bytes after the first frame header) * 8 / kbps, in microseconds; no header: 64 kbps over the whole file
        Assert.Equal(CStr(CLng((500400 - 203) * 8 / 128 * 1000)), f.getDuration(dir & "/128.mp3"))
        Assert.Equal(CStr(CLng((416000 - 203) * 8 / 64 * 1000)), f.getDuration(dir & "/64.mp3"))
        ' A file without a frame header and a file that does not exist both give "0".
        Assert.Equal("0", f.getDuration(dir & "/none.mp3"))
        Assert.Equal("0", f.getDuration(dir & "/missing.mp3"))
    End Sub

    <Fact>
    Public Sub FixDate_reads_the_date_forms_feeds_use()
        Dim f As New Form1()
        ' EST is five hours behind UTC, so 10:00 EST is 15:00 UTC.
        Assert.Equal(New Date(2020, 6, 3, 15, 0, 0), f.FixDate("Wed, 03 Jun 2020 10:00:00 EST").ToUniversalTime())
        ' A two-digit year 20 is read as 2020.
        Assert.Equal(New Date(2020, 6, 2), f.FixDate("Tue, 02 Jun 20 10:00:00 GMT").Date)
        ' A full month name and a one-digit day and hour parse; the unknown zone "zz" leaves the
        ' time as written.
        Assert.Equal(New Date(2021, 3, 7, 8, 9, 10), f.FixDate("Sun, 7 March 2021 8:09:10 zz"))
        ' Text with no date falls back to three days before now.
        Assert.Equal(Now.AddDays(-3).Date, f.FixDate("no date here").Date)
    End Sub

    <Fact>
    Public Sub CleanStr_file_mode_keeps_only_safe_characters_and_title_mode_keeps_punctuation()
        Dim f As New Form1()
        ' File mode turns the space, the colon and the question mark into underscores.
        Assert.Equal("Ep_1__Why_", f.cleanStr("Ep 1: Why?", "file"))
        ' Title mode keeps spaces and colons, turns double quotes into single quotes, and turns
        ' the exclamation mark into an underscore.
        Assert.Equal("Ep 1: Say 'hi'_", f.cleanStr("Ep 1: Say ""hi""!", "title"))
        ' Long names are cut to 124 characters and the extension is lower-cased; 200 a's plus
        ' ".MP3" gives 128 characters.
        Assert.Equal(New String("a"c, 124) & ".mp3", f.cleanStr(New String("a"c, 200) & ".MP3", "file"))
    End Sub

    <Fact>
    Public Sub FormatDuration_shows_microseconds_as_HH_mm_ss()
        Dim f As New Form1()
        ' 300,000,000 µs is 300 s, shown as 00:05:00. 3,661,000,000 µs is 3661 s, shown as
        ' 01:01:01.
        Assert.Equal("00:05:00", f.formatDuration("300000000"))
        Assert.Equal("01:01:01", f.formatDuration("3661000000"))
        Assert.Equal("00:00:00", f.formatDuration("0"))
    End Sub

    <Fact>
    Public Sub An_episode_fetched_or_archived_is_not_fetched_again_and_a_newest_first_feed_is_taken_oldest_first()
        Using srv As New FeedServer(), m = Modal.CloseAll()
            Dim root As String = Nothing
            For Each n As String In {"e1.mp3", "e2.mp3", "e3.mp3", "e4.mp3"}
                srv.Files(n) = Mp3(9, 800)
            Next
            ' The upper-case name is served as well, because E3's feed item points at E3.MP3.
            srv.Files("E3.MP3") = Mp3(9, 800)
            ' The feed lists its items newest first: E4, E3, E2, E1.
            srv.AddFeed("a.xml", "T", Art(srv), {"E4", "Thu, 04 Jun 2020 10:00:00 GMT", "e4.mp3"}, {"E3", "Wed, 03 Jun 2020 10:00:00 GMT", "E3.MP3"}, {"E2", "Tue, 02 Jun 2020 10:00:00 GMT", "e2.mp3"}, {"E1", "Mon, 01 Jun 2020 10:00:00 GMT", "e1.mp3"})
            Dim f As Form1 = Start(srv, root)
            ' E1 is already archived and E2 is already waiting, so neither may be fetched again.
            WriteData(root, "old_netcasts.dat", "Show A", "E1", "e1.mp3")
            WriteData(root, "new_netcasts.dat", Episode("Show A", "E2", "e2.mp3"))
            ' A file of E3's name is already in the show's folder, so E3 is saved under another name.
            Directory.CreateDirectory(root & "/netcasts/Show A")
            File.WriteAllText(root & "/netcasts/Show A/E3.MP3", "kept")

            ' A single scan takes only E3, the oldest item not yet handled; E4 is left for a later
            ' scan and header field 7 reads "1".
            f.get_netcasts()

            Assert.Equal({"E2", "E3"}, Records(root, "new_netcasts.dat").Select(Function(r) r(1)))
            Assert.Equal("1", ReadData(root, "netcast_header.dat")(7))
            Dim e3 As String() = Records(root, "new_netcasts.dat")(1)
            Assert.Equal("#P0#SX", e3(4))
            ' E3 is saved under a new name that starts with E3 and ends in lower-case .mp3. It
            ' holds the 800 × 417 = 333,600 served bytes, and the existing file keeps its text.
            Assert.StartsWith("E3", e3(2))
            Assert.EndsWith(".mp3", e3(2))
            Assert.Equal(Mp3(9, 800).Length, New FileInfo(root & "/netcasts/Show A/" & e3(2)).Length)
            Assert.Equal("kept", File.ReadAllText(root & "/netcasts/Show A/E3.MP3"))
        End Using
    End Sub

End Class
