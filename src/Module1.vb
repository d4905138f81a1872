''' <summary>
''' Holds program-wide state shared by the forms: the galHeader list, whose count gates adding (3 or
''' more needs validation) and scanning (0 is refused), plus folder paths, port and proxy settings,
''' and cancel_scan, which the buttons set to 0 when a scan starts and to 1, 2, 3, 12 or 13 to
''' request a cancel.
''' </summary>
Module Module1

    Public phone_data_dir As String = "NetcastXpress"
    Public galHeader As New ArrayList()

    Public phone_drive As String = ""

    Public path_data As String = ""
    Public path_netcasts As String = ""
    Public path_keep As String = ""

    Public path_root As String = ""

    Public bt_port As String = ""
    Public proxy_port As String = ""

    Public proxy_addr As String = ""
    Public proxy_uid As String = ""
    Public proxy_pwd As String = ""

    Public scan_gap_dbl As Double = 0
    Public sel_item As System.Windows.Forms.ListViewItem
    Public cancel_scan As Integer = 0
    Public retry_flag As Boolean = False
End Module
