''' <summary>
''' The phone update: the phone button, the search for the phone's port, closing the link,
''' Install, and the exchange with the phone over a stand-in link, on a phone served by the
''' connectivity stand-in.
''' </summary>
Public Class PhoneTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit makes a new instance for each test, so every test gets its own data folder with data,
    ''' netcasts and netcasts_keep.
    ''' </summary>
    Private ReadOnly root As String = MakeFolders(NewRoot())

    Public Sub New()
        ' Each test starts with one show, "Show A", and one unsent episode, first.mp3, with status
        ' #P0#SX.
        WriteData(root, "netcast_header.dat", Show("http://127.0.0.1/a.xml", "Show A"))
        WriteData(root, "new_netcasts.dat", Episode("Show A", "First episode", "first.mp3"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Clearing the variable leaves later tests with no phone. Stopping Timer_connect keeps a
        ' search started here from ticking during the next test.
        Environment.SetEnvironmentVariable("NX_PHONE_DIR", Nothing)
        Global.NetcastXpress.My.MyProject.Forms.Form1.Timer_connect.Enabled = False
    End Sub

    Private Shared Function Private_(ByVal f As Form1, ByVal name As String) As Object
        ' Reads a non-public instance field of Form1 by name.
        Return GetType(Form1).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)
    End Function

    ''' <summary>
    ''' dup gives a second descriptor for the same socket, which the port stream then owns.
    ''' </summary>
    Private Declare Function dup Lib "libc" (ByVal fd As Integer) As Integer

    ''' <summary>
    ''' The phone's end of the serial link. Mono's port stream reads and writes a file descriptor,
    ''' so Form1's port is opened on one end of a local socket; each message the phone sends is
    ''' handed to port_DataReceived as the port's data event does.
    ''' </summary>
    Private Class Phone
        Implements IDisposable

        Private Const Flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance
        Private ReadOnly m_form As Form1
        Private ReadOnly m_port As IO.Ports.SerialPort
        Private ReadOnly m_pc As New Sockets.TcpClient()
        Private ReadOnly m_phone As Sockets.Socket

        Public Sub New(ByVal f As Form1)
            ' A loopback pair: m_pc is the program's end of the link and m_phone is the phone's
            ' end.
            Dim listener As New Sockets.TcpListener(IPAddress.Loopback, 0)
            listener.Start()
            m_pc.Connect(CType(listener.LocalEndpoint, IPEndPoint))
            m_phone = listener.AcceptSocket()
            listener.Stop()
            ' The port stream type is internal to the assembly that holds SerialPort. It is made
            ' without running its constructor, so no device is opened, and its fields are set
            ' directly.
            Dim stream As Object = Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(IO.Ports.SerialPort).Assembly.GetType("System.IO.Ports.SerialPortStream"))
            stream.GetType().GetField("fd", Flags).SetValue(stream, dup(m_pc.Client.Handle.ToInt32()))
            ' With 1000 ms timeouts, a read or write that cannot finish fails instead of blocking
            ' the test.
            stream.GetType().GetField("read_timeout", Flags).SetValue(stream, 1000)
            stream.GetType().GetField("write_timeout", Flags).SetValue(stream, 1000)
            m_form = f
            m_port = CType(Private_(f, "_serialPort"), IO.Ports.SerialPort)
            ' With the stream and is_open replaced, Form1's own _serialPort reads and writes the
            ' socket as if it had been opened.
            GetType(IO.Ports.SerialPort).GetField("stream", Flags).SetValue(m_port, stream)
            GetType(IO.Ports.SerialPort).GetField("is_open", Flags).SetValue(m_port, True)
            ' Each command the tests send, such as "PFR1955.INIT1", is 13 characters long.
            f.expectedSize = 13
        End Sub

        ''' <summary>Sends one message and returns all that the program wrote back.</summary>
        Public Function Say(ByVal message As String) As String
            Dim reply As String = ""
            m_phone.Send(System.Text.Encoding.ASCII.GetBytes(message))
            Dim until As Date = Now.AddSeconds(5)
            ' Waits up to 5 s for the whole message to reach the port's end before the handler is
            ' called.
            While m_port.BytesToRead < message.Length And Now < until
                Threading.Thread.Sleep(1)
            End While
            ' Invoked directly on the test thread in place of the port's data event, with Nothing
            ' as the event argument.
            GetType(Form1).GetMethod("port_DataReceived", Flags).Invoke(m_form, {m_port, Nothing})
            ' Replies are gathered until 100 ms pass with nothing new. Each arrival restarts the
            ' wait, so a reply written in pieces comes back joined.
            until = Now.AddMilliseconds(100)
            While Now < until
                If m_phone.Available > 0 Then
                    ' The buffer is sized to the bytes waiting, and only the count that Receive
                    ' returns is decoded.
                    Dim got(m_phone.Available - 1) As Byte
                    reply &= System.Text.Encoding.ASCII.GetString(got, 0, m_phone.Receive(got))
                    until = Now.AddMilliseconds(100)
                End If
                Threading.Thread.Sleep(5)
            End While
            Return reply
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            m_phone.Close()
            m_pc.Close()
        End Sub
    End Class

    <Fact>
    Public Sub Phone_button_without_a_phone_drive_warns_and_does_not_poll()
        Dim f As Form1 = StartForm1(root)

        ' UseSettings sets the phone drive to "NONE", so the button shows exactly one message;
        ' Single fails on zero or several.
        Using m As Modal = Modal.CloseAll()
            ClickOn(f.pb_btn_c)
            Assert.Contains("NetcastXpress needs to be installed on the phone", m.Shown.Single())
        End Using
        Assert.False(f.Timer_connect.Enabled)
    End Sub

    <Fact>
    Public Sub Phone_button_polls_finds_no_phone_port_and_cancels()
        Dim f As Form1 = StartForm1(root)
        ' Set after the start, so that the button sees a phone drive.
        Global.NetcastXpress.My.MySettings.Default.nx_ph_drive = "E:"

        ClickOn(f.pb_btn_c)
        Assert.True(f.Timer_connect.Enabled)
        ' The search polls every 10 s. The one unsent episode's duration, 60000000, shows as
        ' 00:01:00.
        Assert.Equal(10000, f.Timer_connect.Interval)
        Assert.Equal("To Send: 00:01:00", f.lblSyncStatus.Text)

        ' A tick with no phone port (bt_port empty): no link, no link-loss count, the search goes on.
        GetType(Form1).GetMethod("Timer_connect_Tick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, {f.Timer_connect, EventArgs.Empty})
        Assert.True(f.Timer_connect.Enabled)
        Assert.False(CBool(Private_(f, "conn_ok")))
        Assert.Equal(-1, CInt(Private_(f, "check_sync")))

        ' Pressed again before a link: the next tick stops the search.
        ClickOn(f.pb_btn_c)
        ' DoEvents lets the form's timer fire on this thread. The loop ends once the search stops,
        ' or after 5 s.
        Dim until As Date = Now.AddSeconds(5)
        While f.Timer_connect.Enabled And Now < until
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
        Assert.False(f.Timer_connect.Enabled)
        ' After the search is cancelled, the interval is back at 30000 ms and the status line is
        ' empty.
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
        ' The handle is opened here and put in Form1's private hFS, so that closeComm has a handle
        ' of its own to close.
        Assert.Equal(0, CONAFileSystem.CONAOpenFS(ConnAPI.SerialNumber(), media, hFS, id))
        GetType(Form1).GetField("hFS", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(f, hFS)
        ' The episode is rewritten as sent (#P0#SS) after the start, so "To Send: 00:00:00" shows
        ' that closeComm read the list again.
        WriteData(root, "new_netcasts.dat", Episode("Show A", "First episode", "first.mp3", "#P0#SS"))

        f.closeComm()

        ' A second close of the handle fails, which shows that closeComm already closed it.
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

        ' The config dialog is answered once: drive E: is chosen, Install is pressed, then the
        ' dialog is cancelled.
        Using m As New Modal(Function(d)
                                 Dim c As config_form = CType(d, config_form)
                                 c.cmbDrive.SelectedItem = "E:"
                                 c.btnInstall.PerformClick()
                                 c.Cancel_Button.PerformClick()
                                 Return True
                             End Function)
            ' The button opens the config dialog modally, and the Modal timer answers it while the
            ' dialog runs.
            ClickOn(f.pb_btn_d)
        End Using

        ' Install made the phone path \\E:\NetcastXpress, which is E/NetcastXpress below the phone
        ' folder.
        Assert.True(Directory.Exists(Path.Combine(phone, "E", "NetcastXpress")))
        Assert.Equal("E:", Global.NetcastXpress.My.MySettings.Default.nx_ph_drive)
        Assert.Equal("E:", phone_drive)
    End Sub

    <Fact>
    Public Sub Update_sends_an_episode_of_a_kept_show_with_long_names()
        ' "Long Show " plus 120 x is 130 characters, two more than the 128 the phone is sent.
        Dim title As String = "Long Show " & New String("x"c, 120)
        Dim file As String = "episode " & New String("1"c, 120) & ".mp3"
        Dim episodeTitle As String = "First episode " & New String("y"c, 120)
        Dim phone As String = NewRoot()
        Directory.CreateDirectory(Path.Combine(phone, "E"))
        Environment.SetEnvironmentVariable("NX_PHONE_DIR", phone)
        WriteData(root, "netcast_header.dat", Show("http://127.0.0.1/a.xml", title, "GROUP01 KEEPY"))
        WriteData(root, "new_netcasts.dat", Episode(title, episodeTitle, file))
        ' The episode's 1000-byte file sits under netcasts, in a folder named by the show title.
        Directory.CreateDirectory(Path.Combine(root, "netcasts", title))
        IO.File.WriteAllBytes(Path.Combine(root, "netcasts", title, file), New Byte(999) {})
        Dim f As Form1 = StartForm1(root)
        ' Set directly, so the exchange starts with no port search.
        phone_drive = "E:"

        ' Names longer than 128 characters go to the phone cut to 128.
        Using p As New Phone(f)
            ' Plain commands are echoed back. Each NEXTn is answered with the three-digit length
            ' of field n, and REXTn with the field itself.
            Assert.Equal("PFR1955.INIT1", p.Say("PFR1955.INIT1"))
            Assert.Equal("PFR1955.SYNCI", p.Say("PFR1955.SYNCI"))
            Assert.Equal("PFR1955.SYNCT", p.Say("PFR1955.SYNCT"))
            Assert.Equal("PFR1955.NEWL1", p.Say("PFR1955.NEWL1"))
            Assert.Equal("128", p.Say("PFR1955.NEXT1"))
            Assert.Equal(title.Substring(0, 128), p.Say("PFR1955.REXT1"))
            Assert.Equal("128", p.Say("PFR1955.NEXT2"))
            Assert.Equal(episodeTitle.Substring(0, 128), p.Say("PFR1955.REXT2"))
            Assert.Equal("128", p.Say("PFR1955.NEXT3"))
            ' Spaces become underscores, and the cut keeps ".mp3": 8 + 116 + 4 = 128 characters,
            ' while the original name is 132.
            Assert.Equal("episode_" & New String("1"c, 116) & ".mp3", p.Say("PFR1955.REXT3"))
            Assert.Equal("012", p.Say("PFR1955.NEXT4"))
            ' The date is sent as 12 characters, matching the "012" before it.
            Assert.Equal("01 Jun 20 - ", p.Say("PFR1955.REXT4"))
            ' The show is kept, so the phone is told to keep the episode.
            Assert.Equal("008", p.Say("PFR1955.NEXT5"))
            Assert.Equal("#P0#SX#K", p.Say("PFR1955.REXT5"))
            Assert.Equal("008", p.Say("PFR1955.NEXT6"))
            Assert.Equal("60000000", p.Say("PFR1955.REXT6"))
            Assert.Equal("PFR1955.FILEX", p.Say("PFR1955.FILE1"))
        End Using

        ' The phone folder name is cut the same way: "Long_Show_" plus 118 x is 128 characters.
        Assert.True(IO.File.Exists(Path.Combine(phone, "E", "NetcastXpress", "Long_Show_" & New String("x"c, 118), "episode_" & New String("1"c, 116) & ".mp3")))
        ' After the copy, only the episode's status changes, from #P0#SX to #P0#SS.
        Assert.Equal(Episode(title, episodeTitle, file, "#P0#SS"), ReadData(root, "new_netcasts.dat"))
        Assert.Equal("Update Complete", f.lblSyncStatus.Text)
    End Sub

    <Fact>
    Public Sub Update_stops_at_a_data_file_it_cannot_read_and_keeps_the_file()
        Dim phone As String = NewRoot()
        Directory.CreateDirectory(Path.Combine(phone, "E"))
        Environment.SetEnvironmentVariable("NX_PHONE_DIR", phone)
        Directory.CreateDirectory(Path.Combine(root, "netcasts", "Show A"))
        IO.File.WriteAllBytes(Path.Combine(root, "netcasts", "Show A", "first.mp3"), New Byte(999) {})
        Dim f As Form1 = StartForm1(root)
        phone_drive = "E:"
        Dim list As String = Path.Combine(root, "data", "new_netcasts.dat")
        ' A snapshot of the list, compared after each of the three cases below.
        Dim before() As String = ReadData(root, "new_netcasts.dat")

        ' The episode list is held open elsewhere for reading (sharing writes only) while it is
        ' read again after an episode was sent: the update stops and the list stays whole.
        Using m As Modal = Modal.CloseAll(), p As New Phone(f)
            Assert.Equal("PFR1955.INIT1", p.Say("PFR1955.INIT1"))
            Assert.Equal("PFR1955.NEWL1", p.Say("PFR1955.NEWL1"))
            Assert.Equal("006", p.Say("PFR1955.NEXT1"))
            Using held As New FileStream(list, FileMode.Open, FileAccess.Read, FileShare.Write)
                ' With the list held open, the file command is answered with FILEC.
                Assert.Equal("PFR1955.FILEC", p.Say("PFR1955.FILE1"))
            End Using
            Assert.Contains("problem with the NetcastXpress data files", m.Shown.First())
        End Using
        ' The episode file had already reached the phone before the update stopped.
        Assert.True(IO.File.Exists(Path.Combine(phone, "E", "NetcastXpress", "Show_A", "first.mp3")))
        Assert.Equal(before, ReadData(root, "new_netcasts.dat"))

        ' The same while the phone's list is matched with it.
        Using m As Modal = Modal.CloseAll(), p As New Phone(f)
            Assert.Equal("PFR1955.INIT1", p.Say("PFR1955.INIT1"))
            Assert.Equal("PFR1955.SYNCI", p.Say("PFR1955.SYNCI"))
            Using held As New FileStream(list, FileMode.Open, FileAccess.Read, FileShare.Write)
                ' Matching the phone's list is answered with SYNCX instead of being echoed.
                Assert.Equal("PFR1955.SYNCX", p.Say("PFR1955.SYNCT"))
            End Using
            Assert.Contains("problem with the NetcastXpress data files", m.Shown.First())
        End Using
        Assert.Equal(before, ReadData(root, "new_netcasts.dat"))

        ' The same when the phone asks for the new list: it is told once to stop.
        Using m As Modal = Modal.CloseAll(), p As New Phone(f)
            Using held As New FileStream(list, FileMode.Open, FileAccess.Read, FileShare.Write)
                ' Asking for the new list is answered with NEWLX, once.
                Assert.Equal("PFR1955.NEWLX", p.Say("PFR1955.NEWL1"))
            End Using
            Assert.Contains("problem with the NetcastXpress data files", m.Shown.First())
        End Using
        Assert.Equal(before, ReadData(root, "new_netcasts.dat"))
    End Sub

End Class
