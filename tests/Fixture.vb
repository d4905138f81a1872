<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Test helper: a data folder of its own for each test, the settings a started copy has, and
''' Form1 made and loaded as the program's start does.
''' </summary>
Public Module Fixture

    Public Function NewRoot() As String
        Dim root As String = Path.Combine(Path.GetTempPath(), "nx_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(root)
        Return root
    End Function

    Public Function MakeFolders(ByVal root As String) As String
        For Each d As String In {"data", "netcasts", "netcasts_keep"}
            Directory.CreateDirectory(Path.Combine(root, d))
        Next
        Return root
    End Function

    Public Sub WriteData(ByVal root As String, ByVal name As String, ByVal ParamArray lines() As String)
        File.WriteAllLines(Path.Combine(root, "data", name), lines)
    End Sub

    Public Function ReadData(ByVal root As String, ByVal name As String) As String()
        Return File.ReadAllLines(Path.Combine(root, "data", name))
    End Function

    ''' <summary>Eight header lines of one show, as Subscribe writes them.</summary>
    Public Function Show(ByVal url As String, ByVal title As String, Optional ByVal activity As String = "GROUP01 KEEPN", Optional ByVal lastCast As String = "01/01/2000 00:00:00", Optional ByVal lastScan As String = "01/01/2000") As String()
        Return {url, title, "Description", lastCast, "XML Type", activity, lastScan, "0"}
    End Function

    ''' <summary>Six lines of one episode of new_netcasts.dat.</summary>
    Public Function Episode(ByVal show As String, ByVal title As String, ByVal file As String, Optional ByVal status As String = "#P0#SX", Optional ByVal duration As String = "60000000") As String()
        Return {show, title, file, "Mon, 01 Jun 2020 10:00:00 GMT", status, duration}
    End Function

    Public Sub UseSettings(ByVal root As String)
        With Global.NetcastXpress.My.MySettings.Default
            .nx_root = root
            .nx_init = True
            .nx_ph_drive = "NONE"
            .nx_ph_update = True
            .nx_pr_port = "No Proxy"
            .nx_bt_port = ""
            .nx_gap_day = 0
            .nx_gap_hour = 1
            .nx_validate = False
            .nx_bt_type = 0
            .nx_pr_type = 0
        End With
    End Sub

    ''' <summary>
    ''' Makes a new default Form1 on the data folder and shows it, as the start does; the dialogs
    ''' that the start opens are handed to answer (all closed when none is given). A first run
    ''' starts from a new user's settings.
    ''' </summary>
    Public Function StartForm1(ByVal root As String, Optional ByVal answer As Modal = Nothing, Optional ByVal firstRun As Boolean = False) As Form1
        If firstRun Then
            ' A new user has no saved settings: the test host's user.config of this program goes.
            Dim saved As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), Assembly.GetEntryAssembly().GetCustomAttribute(Of AssemblyCompanyAttribute)().Company)
            For Each config As String In If(Directory.Exists(saved), Directory.GetFiles(saved, "user.config", SearchOption.AllDirectories), {})
                If File.ReadAllText(config).Contains("NetcastXpress.My.MySettings") Then File.Delete(config)
            Next
            Global.NetcastXpress.My.MySettings.Default.Reload()
        Else
            UseSettings(root)
        End If
        galHeader.Clear()
        cancel_scan = 0
        retry_flag = False
        If Global.NetcastXpress.My.MyProject.Forms.Form1 IsNot Nothing Then Global.NetcastXpress.My.MyProject.Forms.Form1.Dispose()
        Global.NetcastXpress.My.MyProject.Forms.Form1 = Nothing
        Dim f As Form1 = Global.NetcastXpress.My.MyProject.Forms.Form1
        Using closer As Modal = If(answer, Modal.CloseAll())
            f.Show()
        End Using
        Return f
    End Function

    ''' <summary>Clicks a control that has no PerformClick, such as Form1's picture buttons.</summary>
    Public Sub ClickOn(ByVal c As Control)
        GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(c, {EventArgs.Empty})
    End Sub

    ''' <summary>The rows of the main list that hold text.</summary>
    Public Function Rows(ByVal f As Form1) As List(Of String)
        Return f.lv1.Items.Cast(Of ListViewItem).Where(Function(i) i.Text.Length > 0).Select(Function(i) i.Text).ToList()
    End Function

End Module
