' Declares the designer-generated half of the main window class. It holds the controls bound with
' WithEvents, the state fields the form's logic reads and writes, two data file names, a
' field-count constant and the Dispose override. Nothing here runs on its own except Dispose.
' Fields start at their defaults: Nothing, False or zero.
Imports System.Security.Cryptography
Imports System.IO.Ports
Imports System.Threading
Imports System.Runtime.InteropServices


<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' As WithEvents fields, any method with a Handles clause naming them attaches automatically
    ''' when a control is assigned. Assigning a new control to the field detaches those handlers
    ''' from the old one.
    ''' </summary>
    Friend WithEvents btnAddNetcast As System.Windows.Forms.Button
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents lv1 As System.Windows.Forms.ListView
    Friend WithEvents Title As System.Windows.Forms.ColumnHeader
    Friend WithEvents Publish_Date As System.Windows.Forms.ColumnHeader
    Friend WithEvents Duration As System.Windows.Forms.ColumnHeader
    Friend WithEvents Available As System.Windows.Forms.ColumnHeader
    Friend WithEvents CMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents MoveUPToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MoveDOWNToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Status As System.Windows.Forms.ColumnHeader
    Friend WithEvents RemoveNETCASTToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Timer_get_netcasts As System.Windows.Forms.Timer
    Friend WithEvents MoveBar As System.Windows.Forms.PictureBox
    Friend WithEvents titleBar As System.Windows.Forms.PictureBox
    Friend WithEvents Btn_x As System.Windows.Forms.PictureBox
    Friend WithEvents backPlate As System.Windows.Forms.PictureBox
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents lblProgress As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents lblScanNext As System.Windows.Forms.Label
    Friend WithEvents ListScroll As System.Windows.Forms.VScrollBar
    Friend WithEvents progPanel As System.Windows.Forms.Panel
    Friend WithEvents RssBox As System.Windows.Forms.PictureBox
    Friend WithEvents sync_back As System.Windows.Forms.PictureBox
    Friend WithEvents Button_back As System.Windows.Forms.PictureBox
    Friend WithEvents lblSyncStatus As System.Windows.Forms.Label
    Friend WithEvents pb_btn_a As System.Windows.Forms.PictureBox
    Friend WithEvents pb_btn_b As System.Windows.Forms.PictureBox
    Friend WithEvents pb_btn_c As System.Windows.Forms.PictureBox
    Friend WithEvents pb_btn_d As System.Windows.Forms.PictureBox
    Friend WithEvents pb_btn_e As System.Windows.Forms.PictureBox
    Friend WithEvents Btn_m As System.Windows.Forms.PictureBox
    Friend WithEvents RemoveEpisodeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NetcastOptionsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents Btn_Q As System.Windows.Forms.PictureBox
    Friend WithEvents PlayEpisodeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' The form hosts the Windows Media Player ActiveX control through its AxWMPLib interop
    ''' wrapper, so that control must be registered on the machine for the form to load.
    ''' </summary>
    Friend WithEvents media_episode As AxWMPLib.AxWindowsMediaPlayer
    Friend WithEvents wm_art As System.Windows.Forms.PictureBox
    Friend WithEvents wm_label As System.Windows.Forms.Label
    Friend WithEvents Timer_form_size As System.Windows.Forms.Timer
    Friend WithEvents CloseToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents checkPhone As System.Windows.Forms.CheckBox

    ''' <summary>
    ''' These are Public fields, unlike the Private state below, so code outside the form can read
    ''' or overwrite them at any time.
    ''' </summary>
    Public expectedSize As Integer
    Public receivedText As String

    Private m_hDMHandle As Integer
    Private serialNumber As String
    ''' <summary>
    ''' An IntPtr is an unmanaged address that the garbage collector does not track. Whatever memory
    ''' it points at is not released by Dispose below.
    ''' </summary>
    Private buffer As IntPtr
    Private hFS As Integer
    Private new_recs As Netcast_items()
    Private phoneItem As Netcast_items
    Private newrecsIndex As Integer
    Private conn_ok As Boolean
    Private no_get_count As Integer
    Private aa_ind As Integer
    Private album_art As Byte()
    Private aa_netcasts As ArrayList
    Private aa_on_title_flag As Boolean
    Private formmove_diff As System.Drawing.Point
    Private form_move As Boolean
    Private scan_next_dbl As Double
    Private loop_complete_flag As Boolean
    Private getncItem As System.Windows.Forms.ListViewItem
    Private getncItem_pos_y As Integer
    ''' <summary>
    ''' These are ordinary Boolean fields, so they start False. Any use of them across threads gets
    ''' no atomic or ordered access from the language.
    ''' </summary>
    Private lock_new_nc As Boolean
    Private lock_nc_header As Boolean
    Private lock_nc_archive As Boolean
    Private lock_aa_gif As Boolean
    Private lock_list As Boolean
    Private alPhone_recs As ArrayList
    Private sync_total As Integer
    Private sync_current As Integer
    Private sync_img As Boolean
    Private check_sync As Integer
    Private bt_active As Boolean
    Private sync_canx As Integer
    Private add_netc As Boolean
    Private tot_duration As Long

    ''' <summary>
    ''' The file names have no directory part, so a file API given them resolves them against the
    ''' process's current directory. As Public Const values they are copied into any assembly that
    ''' uses them.
    ''' </summary>
    Public Const new_netcasts As String = "new_netcasts.dat"
    Public Const old_netcasts As String = "old_netcasts.dat"
    ''' <summary>
    ''' As a Const, callers in other assemblies keep the old value until they are rebuilt.
    ''' </summary>
    Public Const newNetcastFlds As Integer = 6

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' disposing is False on the finalizer path, where other managed objects must not be
        ' touched. AndAlso stops the check when components is Nothing, which happens if the
        ' designer created no components.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' The base call runs on both paths so the window handle and the child controls are
        ' released.
        MyBase.Dispose(disposing)
    End Sub

End Class
