''' <summary>
''' One show of netcast_header.dat, eight lines in this order.
''' </summary>
Public Structure Netcast_header
    Public netcast_url As String
    Public title As String
    Public description As String
    Public last_cast_date As String
    Public xml_type As String
    Public activity_type As String
    Public last_scan_date As String
    Public owners As String
End Structure

''' <summary>
''' One episode of new_netcasts.dat, six lines in this order.
''' </summary>
Public Structure Netcast_items
    Public netcast As String
    Public title As String
    Public file_name As String
    Public pub_date As String
    Public status As String
    Public duration As String
End Structure

''' <summary>
''' One archived episode of old_netcasts.dat, three lines in this order.
''' </summary>
Public Structure Netcast_archive
    Public netcast As String
    Public title As String
    Public file_name As String
End Structure

''' <summary>
''' One feed item listed by Diag_Netcast_options.
''' </summary>
Public Structure Episode_items
    Public title As String
    Public pub_date As String
    Public file_name As String
End Structure
