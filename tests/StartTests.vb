''' <summary>
''' Tests the main form's start-up, first-run setup, archive trimming and unlock flow against
''' throwaway folder trees. Each test builds its own root, writes data files and then starts Form1
''' on that root. Modal dialogs are handled by a Modal object, which either closes every dialog or
''' runs a callback on it; its Shown list keeps the dialog texts in the order they appeared. The
''' assertions read shared module state such as galHeader, path_data and scan_gap_dbl, and the saved
''' My.Settings values.
''' </summary>
Public Class StartTests

    <Fact>
    Public Sub Start_reads_the_shows_and_draws_the_list()
        Dim root As String = MakeFolders(NewRoot())
        WriteData(root, "netcast_header.dat", Show("http://127.0.0.1/a.xml", "Show A").Concat(Show("http://127.0.0.1/b.xml", "Show B")).ToArray())
        WriteData(root, "new_netcasts.dat", Episode("Show A", "First episode", "first.mp3"))

        Dim f As Form1 = StartForm1(root)

        Assert.Equal(2, galHeader.Count)
        ' Shows are listed with one leading space and their episodes with five, so the episode
        ' rows sit under Show A.
        Assert.Equal({" Show A", "     First episode", " Show B"}, Rows(f))
        Assert.Equal(root & "\data\", path_data)
        Assert.Equal("To Send: 00:01:00", f.lblSyncStatus.Text)
    End Sub

    <Fact>
    Public Sub Start_creates_missing_folders_and_asks_for_a_first_show()
        Dim root As String = Path.Combine(NewRoot(), "nx")
        Dim answers As Modal = Modal.CloseAll()

        StartForm1(root, answers)

        For Each d As String In {"data", "netcasts", "netcasts_keep"}
            Assert.True(Directory.Exists(Path.Combine(root, d)), d)
        Next
        ' The folder error appears before the Add Netcast prompt, so Shown(0) and Shown(1) check
        ' that order.
        Assert.StartsWith("NetcastXpress ERROR! One or more of the data directories in " & root, answers.Shown(0))
        Assert.StartsWith("Add Netcast", answers.Shown(1))
    End Sub

    <Fact>
    Public Sub First_start_runs_setup_and_uses_what_was_entered()
        Dim root As String = Path.Combine(NewRoot(), "first")
        ' The callback fills in the setup form and confirms it, and closes every other dialog, so
        ' first start can finish without input.
        Dim answers As New Modal(Function(d)
                                     Dim setup As config_form = TryCast(d, config_form)
                                     If setup IsNot Nothing Then
                                         setup.txtRoot.Text = root
                                         setup.numDay.Value = 2
                                         setup.numHour.Value = 3
                                         setup.OK_Button.PerformClick()
                                     Else
                                         d.Close()
                                     End If
                                     Return True
                                 End Function)
        StartForm1("", answers, True)
        Assert.True(Global.NetcastXpress.My.MySettings.Default.nx_init)

        Assert.Equal(root, Global.NetcastXpress.My.MySettings.Default.nx_root)
        Assert.Equal(root & "\netcasts\", path_netcasts)
        ' Two days and three hours are stored in seconds: 2 × 86400 + 3 × 3600 = 183600.
        Assert.Equal(2 * 86400 + 3 * 3600, scan_gap_dbl)
        Assert.True(Directory.Exists(Path.Combine(root, "netcasts_keep")))
        ' Reload re-reads the saved settings, so the next check shows that nx_ph_drive was saved
        ' and not only set in memory.
        Global.NetcastXpress.My.MySettings.Default.Reload()
        Assert.Equal("NONE", Global.NetcastXpress.My.MySettings.Default.nx_ph_drive)
    End Sub

    <Fact>
    Public Sub Setup_refuses_an_empty_data_folder()
        Dim setup As New config_form()
        Using answers As Modal = Modal.CloseAll()
            setup.Show()
            ' A single space counts as an empty folder, so OK must not close the form.
            setup.txtRoot.Text = " "
            setup.OK_Button.PerformClick()
            ' DoEvents lets the pending message box show and be closed before Visible is checked.
            Application.DoEvents()
            Assert.True(setup.Visible)
            Assert.Contains("You must enter a data folder", answers.Shown(0))
        End Using
        setup.Dispose()
    End Sub

    <Fact>
    Public Sub Trim_archive_keeps_the_newest_100_of_each_listed_show()
        Dim root As String = MakeFolders(NewRoot())
        Dim f As Form1 = StartForm1(root)
        WriteData(root, "netcast_header.dat", Show("http://127.0.0.1/a.xml", "Show A"))
        Dim archive As New List(Of String)
        For i As Integer = 1 To 150
            archive.AddRange({"Show A", "Episode " & i, "ep" & i & ".mp3"})
            ' Every 50th pass adds a record for a show missing from the header, giving three
            ' unlisted records.
            If i Mod 50 = 0 Then archive.AddRange({"Gone Show", "Old " & i, "old" & i & ".mp3"})
        Next
        WriteData(root, "old_netcasts.dat", archive.ToArray())

        f.trim_archive()

        Dim kept() As String = ReadData(root, "old_netcasts.dat")
        ' 100 of 150 episodes are kept at three strings each, which makes 300 strings; episodes 1
        ' to 50 are dropped.
        Assert.Equal(300, kept.Length)
        Assert.Equal("Episode 51", kept(1))
        ' Index 298 is the title of the last record, which covers 297 to 299.
        Assert.Equal("Episode 150", kept(298))
        Assert.DoesNotContain("Gone Show", kept)
    End Sub

    <Fact>
    Public Sub Unlock_asks_for_the_email_and_the_refusal_keeps_the_copy_locked()
        Dim f As Form1 = StartForm1(MakeFolders(NewRoot()))
        Dim email As email_form = Global.NetcastXpress.My.MyProject.Forms.email_form
        email.Show()
        Using answers As Modal = Modal.CloseAll()
            ' An empty address must leave the email form open.
            email.TextBox1.Text = ""
            email.OK_Button.PerformClick()
            Assert.True(email.Visible)
        End Using
        email.Close()
        Dim gate As New Validate_form()
        gate.Show()

        Using answers As New Modal(Function(d)
                                       CType(d, email_form).TextBox1.Text = "buyer@example.org"
                                       CType(d, email_form).OK_Button.PerformClick()
                                       Return True
                                   End Function)
            gate.btnUnlock.PerformClick()
        End Using

        Assert.Contains("did not accept buyer@example.org", gate.lblStatus.Text)
        ' The refused address leaves the check returning False.
        Assert.False(f.nxValidate("check"))
        gate.Dispose()
    End Sub

End Class
