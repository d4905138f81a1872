''' <summary>
''' The phone update as far as it runs here: the phone button, the search for the phone's port,
''' closing the link, and Install on a phone served by the connectivity stand-in.
''' </summary>
Public Class PhoneTests
    Implements IDisposable

    Private ReadOnly root As String = MakeFolders(NewRoot())

    Public Sub New()
        WriteData(root, "netcast_header.dat", Show("http://127.0.0.1/a.xml", "Show A"))
        WriteData(root, "new_netcasts.dat", Episode("Show A", "First episode", "first.mp3"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.SetEnvironmentVariable("NX_PHONE_DIR", Nothing)
        Global.NetcastXpress.My.MyProject.Forms.Form1.Timer_connect.Enabled = False
    End Sub

    Private Shared Function Private_(ByVal f As Form1, ByVal name As String) As Object
        Return GetType(Form1).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)
    End Function

    <Fact>
    Public Sub Phone_button_without_a_phone_drive_warns_and_does_not_poll()
        Dim f As Form1 = StartForm1(root)

        Using m As Modal = Modal.CloseAll()
            ClickOn(f.pb_btn_c)
            Assert.Contains("NetcastXpress needs to be installed on the phone", m.Shown.Single())
        End Using
        Assert.False(f.Timer_connect.Enabled)
    End Sub

    <Fact>
    Public Sub Phone_button_polls_finds_no_phone_port_and_cancels()
        Dim f As Form1 = StartForm1(root)
        Global.NetcastXpress.My.MySettings.Default.nx_ph_drive = "E:"

        ClickOn(f.pb_btn_c)
        Assert.True(f.Timer_connect.Enabled)
        Assert.Equal(10000, f.Timer_connect.Interval)
        Assert.Equal("To Send: 00:01:00", f.lblSyncStatus.Text)

        ' A tick with no phone port (bt_port empty): no link, no link-loss count, the search goes on.
        GetType(Form1).GetMethod("Timer_connect_Tick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, {f.Timer_connect, EventArgs.Empty})
        Assert.True(f.Timer_connect.Enabled)
        Assert.False(CBool(Private_(f, "conn_ok")))
        Assert.Equal(-1, CInt(Private_(f, "check_sync")))

        ' Pressed again before a link: the next tick stops the search.
        ClickOn(f.pb_btn_c)
        Dim until As Date = Now.AddSeconds(5)
        While f.Timer_connect.Enabled And Now < until
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
        Assert.False(f.Timer_connect.Enabled)
        Assert.Equal(30000, f.Timer_connect.Interval)
        Assert.Equal("", f.lblSyncStatus.Text)
    End Sub

    <Fact>
    Public Sub CloseComm_closes_the_phone_handle_and_redraws_the_list()
        Dim phone As String = NewRoot()
        Directory.CreateDirectory(Path.Combine(phone, "E"))
        Environment.SetEnvironmentVariable("NX_PHONE_DIR", phone)
        Dim f As Form1 = StartForm1(root)
        Dim hFS, media, id As Integer
        Assert.Equal(0, CONAFileSystem.CONAOpenFS(ConnAPI.SerialNumber(), media, hFS, id))
        GetType(Form1).GetField("hFS", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(f, hFS)
        WriteData(root, "new_netcasts.dat", Episode("Show A", "First episode", "first.mp3", "#P0#SS"))

        f.closeComm()

        Assert.NotEqual(0, CONAFileSystem.CONACloseFS(hFS))
        Assert.Equal("To Send: 00:00:00", f.lblSyncStatus.Text)
        Assert.Equal(-1, CInt(Private_(f, "check_sync")))
    End Sub

    <Fact>
    Public Sub Install_makes_the_folder_on_the_phone_and_keeps_the_drive()
        Dim phone As String = NewRoot()
        Directory.CreateDirectory(Path.Combine(phone, "E"))
        Environment.SetEnvironmentVariable("NX_PHONE_DIR", phone)
        Dim f As Form1 = StartForm1(root)

        Using m As New Modal(Function(d)
                                 Dim c As config_form = CType(d, config_form)
                                 c.cmbDrive.SelectedItem = "E:"
                                 c.btnInstall.PerformClick()
                                 c.Cancel_Button.PerformClick()
                                 Return True
                             End Function)
            ClickOn(f.pb_btn_d)
        End Using

        Assert.True(Directory.Exists(Path.Combine(phone, "E", "NetcastXpress")))
        Assert.Equal("E:", Global.NetcastXpress.My.MySettings.Default.nx_ph_drive)
        Assert.Equal("E:", phone_drive)
    End Sub

End Class
