''' <summary>
''' Exercises adding, the options dialog, moving and removing of subscribed shows. Answer clicks the
''' wanted button on message boxes and records their text in Messages. For the Add Netcast and
''' Netcast Options dialogs, Answer instead queues the test's work onto the dialog's own loop so it
''' runs while the dialog is modal. Feeds come from a local FeedServer. Results are read back from
''' the header file, where each show is eight lines with the title second, and from the rows of the
''' main list.
''' </summary>
Public Class ShowTests

    ''' <summary>
    ''' A shortcut to the default form instances, which the program's menus open and the tests then
    ''' reach directly.
    ''' </summary>
    Private Shared ReadOnly Property Forms As Global.NetcastXpress.My.MyProject.MyForms
        Get
            Return Global.NetcastXpress.My.MyProject.Forms
        End Get
    End Property

    ''' <summary>
    ''' Each episode is a title, a publication date and a file name, in the shape AddFeed takes its
    ''' items.
    ''' </summary>
    Private Shared ReadOnly Ep1 As String() = {"Ep One", "Mon, 01 Jun 2020 10:00:00 GMT", "ep1.mp3"}
    Private Shared ReadOnly Ep2 As String() = {"Ep Two", "Tue, 02 Jun 2020 10:00:00 GMT", "ep2.mp3"}
    Private Shared ReadOnly Ep3 As String() = {"Ep Three", "Wed, 03 Jun 2020 10:00:00 GMT", "ep3.mp3"}

    ''' <summary>
    ''' A 7×5 image, a size unusual enough that a loaded picture can be recognised as this one.
    ''' </summary>
    Private Shared Function Png() As Byte()
        Using b As New Drawing.Bitmap(7, 5), ms As New MemoryStream()
            b.Save(ms, Drawing.Imaging.ImageFormat.Png)
            Return ms.ToArray()
        End Using
    End Function

    ''' <summary>
    ''' Shared by all tests; those that inspect it clear it first.
    ''' </summary>
    Private Shared ReadOnly Messages As New List(Of String)

    ''' <summary>Answers message boxes with the given button and hands other dialogs to work, run from the dialog's own loop once ready.</summary>
    Private Shared Function Answer(ByVal button As String, Optional ByVal work As Action(Of Form) = Nothing, Optional ByVal ready As Func(Of Form, Boolean) = Nothing) As Modal
        Return New Modal(Function(d)
                             ' Accelerator ampersands are stripped, so "&Yes" matches "Yes".
                             Dim b As Button = d.Controls.OfType(Of Button).FirstOrDefault(Function(x) x.Text.Replace("&", "") = button)
                             If d.Text = "Add Netcast" OrElse d.Text = "Netcast Options" Then
                                 ' Until ready holds, the handler returns False and leaves the
                                 ' dialog alone for now.
                                 If ready IsNot Nothing AndAlso Not ready(d) Then Return False
                                 ' BeginInvoke queues work on the dialog's own message loop, so
                                 ' the handler returns first and work runs while the dialog is
                                 ' modal.
                                 d.BeginInvoke(New Action(Sub() work(d)))
                             ElseIf b IsNot Nothing Then
                                 ' The text is stored before the click closes the box.
                                 Messages.Add(Modal.Text(d))
                                 b.PerformClick()
                             Else
                                 Messages.Add(Modal.Text(d))
                                 ' A dialog without the wanted button is recorded and then simply
                                 ' closed.
                                 d.Close()
                             End If
                             Return True
                         End Function)
    End Function

    Private Shared Function Header(ByVal ParamArray shows()() As String) As String()
        ' Joins the 8-line show records into one header file body, in the order given.
        Return shows.SelectMany(Function(s) s).ToArray()
    End Function

    Private Shared Function Select1(ByVal f As Form1, ByVal row As String) As Form1
        ' Show rows start with one space; First throws if no row matches.
        f.lv1.Items.Cast(Of ListViewItem).First(Function(i) i.Text = row).Selected = True
        Return f
    End Function

    <Fact>
    Public Sub Subscribe_from_Add_lists_the_feed_and_writes_the_show()
        Using srv As New FeedServer()
            srv.Files("art.png") = Png()
            Dim url As String = srv.AddFeed("a.xml", "New Show", "<itunes:image href=""" & srv.Root & "art.png""/>", Ep1, Ep2, Ep3)
            Dim root As String = MakeFolders(NewRoot())
            WriteData(root, "netcast_header.dat", Show("http://127.0.0.1/o.xml", "Old Show"))
            Dim f As Form1 = StartForm1(root)
            Dim listed As New List(Of String)
            Dim art As Drawing.Size
            Using Answer("OK", Sub(d)
                                   Dim a As Add_netcast_form = CType(d, Add_netcast_form)
                                   a.txtRssUrl.Text = url
                                   a.btnGetRSS.PerformClick()
                                   ' Each listed row is recorded as title|date|type.
                                   listed.AddRange(a.lvAddNetcast.Items.Cast(Of ListViewItem).Select(Function(i) i.Text & "|" & i.SubItems(1).Text & "|" & i.SubItems(2).Text))
                                   art = a.PictureBox1.Image.Size
                                   ' With the list newest first, row 1 is Ep Two, so the new
                                   ' header's date field becomes Ep Two's date less one second.
                                   a.lvAddNetcast.Items(1).Selected = True
                                   ' Group 12 and the keep box become "GROUP12 KEEPY" in the
                                   ' header.
                                   a.num_group.Value = 12
                                   a.check_keep.Checked = True
                                   a.btnSubscribe.PerformClick()
                               End Sub)
                ClickOn(f.pb_btn_a)
            End Using

            Assert.Equal({"Ep Three|" & Ep3(1) & "|mp3", "Ep Two|" & Ep2(1) & "|mp3", "Ep One|" & Ep1(1) & "|mp3"}, listed)
            Assert.Equal(New Drawing.Size(7, 5), art)
            Assert.Contains("art.png", srv.Asked)
            ' Skip(8) passes over Old Show's record so that only the new show's eight fields are
            ' compared.
            Assert.Equal({url, "New Show", "Description", f.FixDate(Ep2(1)).AddSeconds(-1).ToString(), "XML Type", "GROUP12 KEEPY", "01/01/2000", "1"}, ReadData(root, "netcast_header.dat").Skip(8).ToArray())
            Assert.True(Directory.Exists(Path.Combine(root, "netcasts", "New Show")))
            ' The new show is appended after the existing one.
            Assert.Equal({" Old Show", " New Show"}, Rows(f))
        End Using
    End Sub

    <Fact>
    Public Sub Add_opens_at_first_start_and_from_the_hidden_button()
        Dim root As String = MakeFolders(NewRoot())
        Dim m As Modal = Modal.CloseAll()
        ' With an empty data folder, the form opens Add Netcast as soon as it starts.
        Dim f As Form1 = StartForm1(root, m)
        Assert.StartsWith("Add Netcast", m.Shown(0))

        ClickOn(f.btnAddNetcast)
        Assert.True(Forms.Add_netcast_form.Visible)
        Forms.Add_netcast_form.Close()
    End Sub

    <Fact>
    Public Sub Add_gives_its_warnings()
        Using srv As New FeedServer()
            Dim good As String = srv.AddFeed("a.xml", "Old Show", "", Ep1)
            Dim video As String = srv.AddFeed("v.xml", "Video Show", "", {"Clip", Ep1(1), "clip.m4v"})
            Dim root As String = MakeFolders(NewRoot())
            WriteData(root, "netcast_header.dat", Show(good, "Old Show"))
            StartForm1(root)
            Dim a As Add_netcast_form = Forms.Add_netcast_form
            a.Show()
            Messages.Clear()
            ' Four checks in order, each giving one message: Subscribe with nothing listed, an
            ' address that serves nothing, a feed whose item is m4v, and a feed already in the
            ' header.
            Using Answer("OK")
                a.btnSubscribe.PerformClick()
                a.txtRssUrl.Text = srv.Root & "none.xml"
                a.btnGetRSS.PerformClick()
                a.txtRssUrl.Text = video
                a.btnGetRSS.PerformClick()
                a.txtRssUrl.Text = good
                a.btnGetRSS.PerformClick()
                a.lvAddNetcast.Items(0).Selected = True
                a.btnSubscribe.PerformClick()
                Assert.Equal(4, Messages.Count)
                Assert.Contains("Please click on the episode", Messages(0))
                Assert.Contains("Unable to get Netcast data", Messages(1))
                Assert.Contains("not in mp3 format", Messages(2))
                Assert.Contains("already subscribed", Messages(3))
            End Using
            a.Close()
        End Using
    End Sub

    <Fact>
    Public Sub Connect_after_failed_connects_lists_the_feed_and_its_art()
        Using srv As New FeedServer()
            srv.Files("page.html") = Text.Encoding.UTF8.GetBytes("<html><body>hello</body></html>")
            srv.Files("art.png") = Png()
            Dim url As String = srv.AddFeed("a.xml", "New Show", "<itunes:image href=""" & srv.Root & "art.png""/>", Ep1, Ep2, Ep3)
            StartForm1(MakeFolders(NewRoot()))
            Dim a As Add_netcast_form = Forms.Add_netcast_form
            a.Show()
            Dim hung As Boolean = False
            ' A request left waiting for a connection is freed after 15 s and counts as a failure.
            Dim free As Threading.TimerCallback = Sub(x)
                                                      hung = True
                                                      ServicePointManager.FindServicePoint(New Uri(srv.Root)).CloseConnectionGroup("")
                                                  End Sub
            ' The watchdog is disposed with answers at the end of the Using block, so it never
            ' fires if all three fetches finish in time.
            Using answers As Modal = Answer("OK"), watchdog As New Threading.Timer(free, Nothing, 15000, Threading.Timeout.Infinite)
                ' Two HTML pages are fetched as feeds and fail before the real feed is fetched.
                For Each page As String In {srv.Root & "page.html", srv.Root & "page.html", url}
                    a.txtRssUrl.Text = page
                    a.btnGetRSS.PerformClick()
                Next
            End Using
            Assert.False(hung)
            ' The real feed still lists its three episodes and the 7×5 art.
            Assert.Equal(3, a.lvAddNetcast.Items.Count)
            Assert.Equal(New Drawing.Size(7, 5), a.PictureBox1.Image.Size)
            a.Close()
        End Using
    End Sub

    <Fact>
    Public Sub Locked_copy_stops_at_three_shows()
        Dim root As String = MakeFolders(NewRoot())
        WriteData(root, "netcast_header.dat", Header(Show("u1", "S1"), Show("u2", "S2"), Show("u3", "S3"), Show("u4", "S4")))
        Dim f As Form1 = StartForm1(root)
        ' Of the four shows in the header, only the first three are listed.
        Assert.Equal({" S1", " S2", " S3"}, Rows(f))

        Using m As Modal = Modal.CloseAll()
            ' Add is refused, and the unlock prompt is the only dialog.
            ClickOn(f.pb_btn_a)
            Assert.Single(m.Shown)
            Assert.StartsWith("Unlock NetcastXpress", m.Shown(0))
        End Using
    End Sub

    <Fact>
    Public Sub Move_up_and_down_swap_neighbours_and_keep_the_order()
        Dim root As String = MakeFolders(NewRoot())
        WriteData(root, "netcast_header.dat", Header(Show("u1", "S1"), Show("u2", "S2"), Show("u3", "S3")))
        Dim f As Form1 = Select1(StartForm1(root), " S2")
        Assert.True(f.MoveUPToolStripMenuItem.Available)
        Assert.False(f.PlayEpisodeToolStripMenuItem.Available)

        f.MoveUPToolStripMenuItem.PerformClick()
        ' i Mod 8 = 1 picks each 8-line record's title; moving S2 up swaps it with S1 in the file.
        Assert.Equal({"S2", "S1", "S3"}, ReadData(root, "netcast_header.dat").Where(Function(l, i) i Mod 8 = 1))
        Select1(f, " S1").MoveDOWNToolStripMenuItem.PerformClick()
        ' S1 then moves down past S3.
        Assert.Equal({" S2", " S3", " S1"}, Rows(f))

        ' A restarted form reads the same order back from the file.
        Assert.Equal({" S2", " S3", " S1"}, Rows(StartForm1(root)))
    End Sub

    <Fact>
    Public Sub Move_wraps_at_the_top_and_the_bottom()
        Dim root As String = MakeFolders(NewRoot())
        WriteData(root, "netcast_header.dat", Header(Show("u1", "S1"), Show("u2", "S2"), Show("u3", "S3")))
        Dim f As Form1 = Select1(StartForm1(root), " S1")
        ' Moving the top show up swaps it with the bottom one and leaves S2 in place.
        f.MoveUPToolStripMenuItem.PerformClick()
        Assert.Equal({" S3", " S2", " S1"}, Rows(f))
        ' S1, now at the bottom, moved down swaps with the top.
        Select1(f, " S1").MoveDOWNToolStripMenuItem.PerformClick()
        Assert.Equal({" S1", " S2", " S3"}, Rows(f))

        ' The move redraws the list: no row is selected, yet the menu still offers Remove Netcast and Move.
        Messages.Clear()
        Using Answer("Yes")
            f.RemoveNETCASTToolStripMenuItem.PerformClick()
        End Using
        ' No message means Remove Netcast did nothing, not even ask; the Move Up after it changes
        ' nothing either.
        Assert.Empty(Messages)
        f.MoveUPToolStripMenuItem.PerformClick()
        Assert.Equal({" S1", " S2", " S3"}, Rows(f))
    End Sub

    <Fact>
    Public Sub Sort_header_orders_by_scan_date_from_the_first_show()
        Dim root As String = MakeFolders(NewRoot())
        StartForm1(root)
        For Each s As String() In {Show("u", "C", lastScan:="01/03/2001"), Show("u", "A", lastScan:="01/01/2001"), Show("u", "B", lastScan:="01/02/2001"), Show("u", "D", lastScan:="01/04/2001")}
            ' Only the url, title and last scan date are set on each record.
            galHeader.Add(New Netcast_header With {.netcast_url = s(0), .title = s(1), .last_scan_date = s(6)})
        Next
        Forms.Add_netcast_form.sort_header()
        ' Ascending dates would give A, B, C, D. The written order instead starts at C, the first
        ' show added, goes on to D, then wraps to A and B.
        Assert.Equal({"C", "D", "A", "B"}, ReadData(root, "netcast_header.dat").Where(Function(l, i) i Mod 8 = 1))
    End Sub

    <Fact>
    Public Sub Remove_asks_then_drops_a_show_with_no_episodes()
        Dim root As String = MakeFolders(NewRoot())
        WriteData(root, "netcast_header.dat", Header(Show("u1", "S1"), Show("u2", "S2")))
        ' Each show has one archived episode, and only S2's may survive.
        WriteData(root, "old_netcasts.dat", "S1", "old one", "a.mp3", "S2", "old two", "b.mp3")
        Directory.CreateDirectory(Path.Combine(root, "netcasts", "S1"))
        File.WriteAllText(Path.Combine(root, "netcasts", "S1", "x.mp3"), "x")
        Dim f As Form1 = Select1(StartForm1(root), " S1")
        Messages.Clear()
        Using Answer("Yes")
            f.RemoveNETCASTToolStripMenuItem.PerformClick()
        End Using
        ' One confirmation, answered Yes, removes S1 at once because it has no waiting episodes.
        ' Its row, header record, folder and archive entry all go.
        Assert.Contains("Do you really want to remove this Netcast ?", Messages.Single())
        Assert.Equal({" S2"}, Rows(f))
        Assert.Equal(Show("u2", "S2"), ReadData(root, "netcast_header.dat"))
        Assert.False(Directory.Exists(Path.Combine(root, "netcasts", "S1")))
        Assert.Equal({"S2", "old two", "b.mp3"}, ReadData(root, "old_netcasts.dat"))
    End Sub

    <Fact>
    Public Sub Remove_marks_a_show_with_episodes_and_No_keeps_it()
        Dim root As String = MakeFolders(NewRoot())
        WriteData(root, "netcast_header.dat", Header(Show("u1", "S1"), Show("u2", "S2")))
        WriteData(root, "new_netcasts.dat", Episode("S1", "E1", "e1.mp3"))
        Dim f As Form1 = Select1(StartForm1(root), " S2")
        ' Answering No leaves both shows loaded.
        Using Answer("No")
            f.RemoveNETCASTToolStripMenuItem.PerformClick()
        End Using
        Assert.Equal(2, galHeader.Count)

        ' While another program holds the episode file, the show keeps its folder and waiting episode.
        Directory.CreateDirectory(Path.Combine(root, "netcasts", "S1"))
        File.WriteAllText(Path.Combine(root, "netcasts", "S1", "e1.mp3"), "x")
        Messages.Clear()
        ' Read access with FileShare.None makes new_netcasts.dat unreadable to the program while
        ' the Yes is given.
        Using busy As New FileStream(Path.Combine(root, "data", "new_netcasts.dat"), FileMode.Open, FileAccess.Read, FileShare.None), answers As Modal = Answer("Yes")
            Select1(f, " S1").RemoveNETCASTToolStripMenuItem.PerformClick()
        End Using
        ' The last message is the data-file warning, and the rows and the episode file are
        ' unchanged.
        Assert.Contains("problem with the NetcastXpress data files", Messages.Last())
        Assert.Equal({" S1", "     E1", " S2"}, Rows(f))
        Assert.True(File.Exists(Path.Combine(root, "netcasts", "S1", "e1.mp3")))

        Using Answer("Yes")
            Select1(f, " S1").RemoveNETCASTToolStripMenuItem.PerformClick()
        End Using
        ' With the file free again, Yes only marks S1: REMOVE is appended to its activity field
        ' and its row reads Pending Removal.
        Assert.Equal("GROUP01 KEEPN REMOVE", ReadData(root, "netcast_header.dat")(5))
        Assert.Equal("Pending Removal", f.lv1.Items(0).SubItems(4).Text)
    End Sub

    ''' <summary>Opens Netcast Options on the show row and runs work once the episodes are listed.</summary>
    ''' <summary>Hands the options dialog to work once its own Shown handler has listed the feed.</summary>
    Private Shared Sub Options(ByVal f As Form1, ByVal work As Action(Of Diag_Netcast_options))
        Dim listed As Boolean = False
        ' The handler is attached to the default instance before the menu opens it, and Answer
        ' holds work back until Shown has run.
        AddHandler Forms.Diag_Netcast_options.Shown, Sub() listed = True
        Using Answer("OK", Sub(d) work(CType(d, Diag_Netcast_options)), Function(d) listed)
            Select1(f, " Opt Show").NetcastOptionsToolStripMenuItem.PerformClick()
        End Using
    End Sub

    <Fact>
    Public Sub Options_reads_group_and_keep_and_Apply_rewrites_the_header()
        Using srv As New FeedServer()
            Dim url As String = srv.AddFeed("o.xml", "Opt Show", "", Ep1, Ep2, Ep3)
            Dim root As String = MakeFolders(NewRoot())
            ' This first form serves only to reach FixDate; the data is written afterwards and a
            ' new form is started on it.
            Dim f As Form1 = StartForm1(root)
            ' The header is written with "GROUP12 KEEPY" and a date one second before Ep Two's.
            WriteData(root, "netcast_header.dat", Show(url, "Opt Show", "GROUP12 KEEPY", f.FixDate(Ep2(1)).AddSeconds(-1).ToString()))
            WriteData(root, "new_netcasts.dat", Episode("Opt Show", "Ep One", "ep1.mp3"))
            f = StartForm1(root)
            Dim shown As Object() = Nothing
            Dim colours As New List(Of Drawing.Color)
            Options(f, Sub(d)
                           shown = {d.num_group.Value, d.check_keep.Checked}
                           colours.AddRange(d.lvAddNetcast.Items.Cast(Of ListViewItem).Select(Function(i) i.ForeColor))
                           ' Row 2 is Ep One, and applying from it moves the date to one second
                           ' before Ep One's.
                           d.lvAddNetcast.Items(2).Selected = True
                           d.num_group.Value = 3
                           d.check_keep.Checked = False
                           d.btnSubscribe.PerformClick()
                       End Sub)
            ' num_group.Value is a Decimal, hence 12D.
            Assert.Equal(New Object() {12D, True}, shown)
            ' Rows are newest first. Ep Two, newer than the stored date, is dark orange; Ep One,
            ' already waiting, is green.
            Assert.Equal({Drawing.Color.DarkOrange.ToArgb(), Drawing.Color.Green.ToArgb()}, colours.Skip(1).Select(Function(c) c.ToArgb()))
            Assert.Equal({f.FixDate(Ep1(1)).AddSeconds(-1).ToString(), "GROUP03 KEEPN"}, ReadData(root, "netcast_header.dat").Where(Function(l, i) i = 3 Or i = 5))
            ' The main form is enabled again once the dialog has closed.
            Assert.True(f.Enabled)
        End Using
    End Sub

End Class
