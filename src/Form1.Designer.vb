Partial Class Form1
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.btnAddNetcast = New System.Windows.Forms.Button()
        Me.Timer_connect = New System.Windows.Forms.Timer(Me.components)
        Me.serialPort = New System.IO.Ports.SerialPort(Me.components)
        Me.alPhone_recs = New System.Collections.ArrayList()
        Me.aa_netcasts = New System.Collections.ArrayList()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.lv1 = New System.Windows.Forms.ListView()
        Me.Title = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.Publish_Date = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.Duration = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.Available = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.Status = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.CMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.MoveUPToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MoveDOWNToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RemoveNETCASTToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.NetcastOptionsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PlayEpisodeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RemoveEpisodeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CloseToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.Timer_get_netcasts = New System.Windows.Forms.Timer(Me.components)
        Me.MoveBar = New System.Windows.Forms.PictureBox()
        Me.titleBar = New System.Windows.Forms.PictureBox()
        Me.Btn_x = New System.Windows.Forms.PictureBox()
        Me.backPlate = New System.Windows.Forms.PictureBox()
        Me.lblProgress = New System.Windows.Forms.Label()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.lblScanNext = New System.Windows.Forms.Label()
        Me.ListScroll = New System.Windows.Forms.VScrollBar()
        Me.progPanel = New System.Windows.Forms.Panel()
        Me.RssBox = New System.Windows.Forms.PictureBox()
        Me.sync_back = New System.Windows.Forms.PictureBox()
        Me.Button_back = New System.Windows.Forms.PictureBox()
        Me.lblSyncStatus = New System.Windows.Forms.Label()
        Me.pb_btn_a = New System.Windows.Forms.PictureBox()
        Me.pb_btn_b = New System.Windows.Forms.PictureBox()
        Me.pb_btn_c = New System.Windows.Forms.PictureBox()
        Me.pb_btn_d = New System.Windows.Forms.PictureBox()
        Me.pb_btn_e = New System.Windows.Forms.PictureBox()
        Me.Btn_m = New System.Windows.Forms.PictureBox()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.Btn_Q = New System.Windows.Forms.PictureBox()
        Me.media_episode = New AxWMPLib.AxWindowsMediaPlayer()
        Me.wm_art = New System.Windows.Forms.PictureBox()
        Me.wm_label = New System.Windows.Forms.Label()
        Me.timer_link_wait = New System.Windows.Forms.Timer(Me.components)
        Me.Timer_form_size = New System.Windows.Forms.Timer(Me.components)
        Me.checkPhone = New System.Windows.Forms.CheckBox()
        Me.CMenuStrip1.SuspendLayout()
        CType(Me.MoveBar, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.titleBar, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Btn_x, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.backPlate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.progPanel.SuspendLayout()
        CType(Me.RssBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sync_back, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Button_back, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pb_btn_a, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pb_btn_b, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pb_btn_c, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pb_btn_d, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pb_btn_e, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Btn_m, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Btn_Q, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.media_episode, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.wm_art, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnAddNetcast
        '
        Me.btnAddNetcast.BackColor = System.Drawing.Color.Khaki
        Me.btnAddNetcast.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.btnAddNetcast.Location = New System.Drawing.Point(213, 134)
        Me.btnAddNetcast.Name = "btnAddNetcast"
        Me.btnAddNetcast.Size = New System.Drawing.Size(168, 32)
        Me.btnAddNetcast.TabIndex = 5
        Me.btnAddNetcast.Text = "Add a Netcastt"
        Me.btnAddNetcast.UseVisualStyleBackColor = True
        '
        'Timer_connect
        '
        Me.Timer_connect.Interval = 30000
        '
        'ProgressBar1
        '
        Me.ProgressBar1.BackColor = System.Drawing.SystemColors.ControlLight
        Me.ProgressBar1.Location = New System.Drawing.Point(0, 3)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(70, 15)
        Me.ProgressBar1.TabIndex = 8
        '
        'lv1
        '
        Me.lv1.Alignment = System.Windows.Forms.ListViewAlignment.Default
        Me.lv1.BackColor = System.Drawing.Color.White
        Me.lv1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lv1.CausesValidation = False
        Me.lv1.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.Title, Me.Publish_Date, Me.Duration, Me.Available, Me.Status})
        Me.lv1.ContextMenuStrip = Me.CMenuStrip1
        Me.lv1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lv1.ForeColor = System.Drawing.SystemColors.InfoText
        Me.lv1.FullRowSelect = True
        Me.lv1.GridLines = True
        Me.lv1.Location = New System.Drawing.Point(188, 31)
        Me.lv1.Margin = New System.Windows.Forms.Padding(0)
        Me.lv1.MaximumSize = New System.Drawing.Size(740, 588)
        Me.lv1.MultiSelect = False
        Me.lv1.Name = "lv1"
        Me.lv1.Size = New System.Drawing.Size(740, 588)
        Me.lv1.SmallImageList = Me.ImageList1
        Me.lv1.TabIndex = 10
        Me.lv1.TabStop = False
        Me.lv1.UseCompatibleStateImageBehavior = False
        Me.lv1.View = System.Windows.Forms.View.Details
        '
        'Title
        '
        Me.Title.Text = "TITLE   ( right click on items for options menu )"
        Me.Title.Width = 300
        '
        'Publish_Date
        '
        Me.Publish_Date.Text = "Publish Date"
        Me.Publish_Date.Width = 75
        '
        'Duration
        '
        Me.Duration.Text = "Duration"
        Me.Duration.Width = 56
        '
        'Available
        '
        Me.Available.Text = "Available"
        Me.Available.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.Available.Width = 56
        '
        'Status
        '
        Me.Status.Text = "Status"
        Me.Status.Width = 254
        '
        'CMenuStrip1
        '
        Me.CMenuStrip1.BackColor = System.Drawing.Color.CornflowerBlue
        Me.CMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MoveUPToolStripMenuItem, Me.MoveDOWNToolStripMenuItem, Me.RemoveNETCASTToolStripMenuItem, Me.NetcastOptionsToolStripMenuItem, Me.PlayEpisodeToolStripMenuItem, Me.RemoveEpisodeToolStripMenuItem, Me.CloseToolStripMenuItem})
        Me.CMenuStrip1.Name = "CMenuStrip1"
        Me.CMenuStrip1.Size = New System.Drawing.Size(162, 158)
        '
        'MoveUPToolStripMenuItem
        '
        Me.MoveUPToolStripMenuItem.Name = "MoveUPToolStripMenuItem"
        Me.MoveUPToolStripMenuItem.Size = New System.Drawing.Size(161, 22)
        Me.MoveUPToolStripMenuItem.Text = "Move UP"
        '
        'MoveDOWNToolStripMenuItem
        '
        Me.MoveDOWNToolStripMenuItem.Name = "MoveDOWNToolStripMenuItem"
        Me.MoveDOWNToolStripMenuItem.Size = New System.Drawing.Size(161, 22)
        Me.MoveDOWNToolStripMenuItem.Text = "Move DOWN"
        '
        'RemoveNETCASTToolStripMenuItem
        '
        Me.RemoveNETCASTToolStripMenuItem.Name = "RemoveNETCASTToolStripMenuItem"
        Me.RemoveNETCASTToolStripMenuItem.Size = New System.Drawing.Size(161, 22)
        Me.RemoveNETCASTToolStripMenuItem.Text = "Remove Netcast"
        '
        'NetcastOptionsToolStripMenuItem
        '
        Me.NetcastOptionsToolStripMenuItem.Name = "NetcastOptionsToolStripMenuItem"
        Me.NetcastOptionsToolStripMenuItem.Size = New System.Drawing.Size(161, 22)
        Me.NetcastOptionsToolStripMenuItem.Text = "Netcast Options"
        '
        'PlayEpisodeToolStripMenuItem
        '
        Me.PlayEpisodeToolStripMenuItem.Name = "PlayEpisodeToolStripMenuItem"
        Me.PlayEpisodeToolStripMenuItem.Size = New System.Drawing.Size(161, 22)
        Me.PlayEpisodeToolStripMenuItem.Text = "Play Episode"
        '
        'RemoveEpisodeToolStripMenuItem
        '
        Me.RemoveEpisodeToolStripMenuItem.Name = "RemoveEpisodeToolStripMenuItem"
        Me.RemoveEpisodeToolStripMenuItem.Size = New System.Drawing.Size(161, 22)
        Me.RemoveEpisodeToolStripMenuItem.Text = "Remove Episode"
        '
        'CloseToolStripMenuItem
        '
        Me.CloseToolStripMenuItem.Name = "CloseToolStripMenuItem"
        Me.CloseToolStripMenuItem.Size = New System.Drawing.Size(161, 22)
        Me.CloseToolStripMenuItem.Text = "Close"
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "white_ball.JPG")
        Me.ImageList1.Images.SetKeyName(1, "green_ball.JPG")
        Me.ImageList1.Images.SetKeyName(2, "red_ball.JPG")
        Me.ImageList1.Images.SetKeyName(3, "orange_ball.JPG")
        '
        'Timer_get_netcasts
        '
        Me.Timer_get_netcasts.Interval = 30000
        '
        'MoveBar
        '
        Me.MoveBar.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MoveBar.BackColor = System.Drawing.Color.Navy
        Me.MoveBar.BackgroundImage = CType(resources.GetObject("MoveBar.BackgroundImage"), System.Drawing.Image)
        Me.MoveBar.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.MoveBar.Location = New System.Drawing.Point(0, 0)
        Me.MoveBar.Name = "MoveBar"
        Me.MoveBar.Size = New System.Drawing.Size(937, 26)
        Me.MoveBar.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.MoveBar.TabIndex = 12
        Me.MoveBar.TabStop = False
        '
        'titleBar
        '
        Me.titleBar.BackgroundImage = CType(resources.GetObject("titleBar.BackgroundImage"), System.Drawing.Image)
        Me.titleBar.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.titleBar.Location = New System.Drawing.Point(0, 0)
        Me.titleBar.Name = "titleBar"
        Me.titleBar.Size = New System.Drawing.Size(132, 26)
        Me.titleBar.TabIndex = 14
        Me.titleBar.TabStop = False
        '
        'Btn_x
        '
        Me.Btn_x.BackgroundImage = CType(resources.GetObject("Btn_x.BackgroundImage"), System.Drawing.Image)
        Me.Btn_x.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.Btn_x.Location = New System.Drawing.Point(912, 2)
        Me.Btn_x.Name = "Btn_x"
        Me.Btn_x.Size = New System.Drawing.Size(18, 21)
        Me.Btn_x.TabIndex = 15
        Me.Btn_x.TabStop = False
        '
        'backPlate
        '
        Me.backPlate.BackgroundImage = CType(resources.GetObject("backPlate.BackgroundImage"), System.Drawing.Image)
        Me.backPlate.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.backPlate.Location = New System.Drawing.Point(808, 0)
        Me.backPlate.Name = "backPlate"
        Me.backPlate.Size = New System.Drawing.Size(132, 26)
        Me.backPlate.TabIndex = 16
        Me.backPlate.TabStop = False
        '
        'lblProgress
        '
        Me.lblProgress.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.lblProgress.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblProgress.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblProgress.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.lblProgress.Location = New System.Drawing.Point(71, 3)
        Me.lblProgress.Name = "lblProgress"
        Me.lblProgress.Size = New System.Drawing.Size(139, 15)
        Me.lblProgress.TabIndex = 17
        Me.lblProgress.Text = "Label1"
        '
        'PictureBox1
        '
        Me.PictureBox1.BackColor = System.Drawing.Color.LightSkyBlue
        Me.PictureBox1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.InitialImage = Nothing
        Me.PictureBox1.Location = New System.Drawing.Point(34, 60)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(122, 122)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox1.TabIndex = 18
        Me.PictureBox1.TabStop = False
        '
        'lblScanNext
        '
        Me.lblScanNext.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.lblScanNext.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblScanNext.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblScanNext.Location = New System.Drawing.Point(28, 268)
        Me.lblScanNext.Name = "lblScanNext"
        Me.lblScanNext.Size = New System.Drawing.Size(136, 25)
        Me.lblScanNext.TabIndex = 19
        Me.lblScanNext.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ListScroll
        '
        Me.ListScroll.LargeChange = 1
        Me.ListScroll.Location = New System.Drawing.Point(908, 31)
        Me.ListScroll.Name = "ListScroll"
        Me.ListScroll.Size = New System.Drawing.Size(20, 564)
        Me.ListScroll.TabIndex = 20
        Me.ListScroll.Visible = False
        '
        'progPanel
        '
        Me.progPanel.Controls.Add(Me.ProgressBar1)
        Me.progPanel.Controls.Add(Me.lblProgress)
        Me.progPanel.Location = New System.Drawing.Point(675, 134)
        Me.progPanel.Name = "progPanel"
        Me.progPanel.Size = New System.Drawing.Size(213, 21)
        Me.progPanel.TabIndex = 21
        Me.progPanel.Visible = False
        '
        'RssBox
        '
        Me.RssBox.Image = CType(resources.GetObject("RssBox.Image"), System.Drawing.Image)
        Me.RssBox.Location = New System.Drawing.Point(20, 210)
        Me.RssBox.Name = "RssBox"
        Me.RssBox.Size = New System.Drawing.Size(149, 105)
        Me.RssBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.RssBox.TabIndex = 22
        Me.RssBox.TabStop = False
        '
        'sync_back
        '
        Me.sync_back.Image = My.Resources.Resources.sync_back_0
        Me.sync_back.Location = New System.Drawing.Point(20, 367)
        Me.sync_back.Name = "sync_back"
        Me.sync_back.Size = New System.Drawing.Size(149, 105)
        Me.sync_back.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.sync_back.TabIndex = 23
        Me.sync_back.TabStop = False
        '
        'Button_back
        '
        Me.Button_back.Image = CType(resources.GetObject("Button_back.Image"), System.Drawing.Image)
        Me.Button_back.Location = New System.Drawing.Point(10, 31)
        Me.Button_back.Name = "Button_back"
        Me.Button_back.Size = New System.Drawing.Size(169, 588)
        Me.Button_back.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.Button_back.TabIndex = 24
        Me.Button_back.TabStop = False
        '
        'lblSyncStatus
        '
        Me.lblSyncStatus.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.lblSyncStatus.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblSyncStatus.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSyncStatus.Location = New System.Drawing.Point(28, 425)
        Me.lblSyncStatus.Name = "lblSyncStatus"
        Me.lblSyncStatus.Size = New System.Drawing.Size(136, 25)
        Me.lblSyncStatus.TabIndex = 25
        Me.lblSyncStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'pb_btn_a
        '
        Me.pb_btn_a.Image = CType(resources.GetObject("pb_btn_a.Image"), System.Drawing.Image)
        Me.pb_btn_a.Location = New System.Drawing.Point(19, 524)
        Me.pb_btn_a.Name = "pb_btn_a"
        Me.pb_btn_a.Size = New System.Drawing.Size(149, 34)
        Me.pb_btn_a.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pb_btn_a.TabIndex = 26
        Me.pb_btn_a.TabStop = False
        '
        'pb_btn_b
        '
        Me.pb_btn_b.Image = CType(resources.GetObject("pb_btn_b.Image"), System.Drawing.Image)
        Me.pb_btn_b.Location = New System.Drawing.Point(20, 319)
        Me.pb_btn_b.Name = "pb_btn_b"
        Me.pb_btn_b.Size = New System.Drawing.Size(149, 34)
        Me.pb_btn_b.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pb_btn_b.TabIndex = 27
        Me.pb_btn_b.TabStop = False
        '
        'pb_btn_c
        '
        Me.pb_btn_c.Image = CType(resources.GetObject("pb_btn_c.Image"), System.Drawing.Image)
        Me.pb_btn_c.Location = New System.Drawing.Point(20, 476)
        Me.pb_btn_c.Name = "pb_btn_c"
        Me.pb_btn_c.Size = New System.Drawing.Size(149, 34)
        Me.pb_btn_c.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pb_btn_c.TabIndex = 28
        Me.pb_btn_c.TabStop = False
        '
        'pb_btn_d
        '
        Me.pb_btn_d.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.pb_btn_d.Image = CType(resources.GetObject("pb_btn_d.Image"), System.Drawing.Image)
        Me.pb_btn_d.Location = New System.Drawing.Point(19, 570)
        Me.pb_btn_d.Name = "pb_btn_d"
        Me.pb_btn_d.Size = New System.Drawing.Size(72, 34)
        Me.pb_btn_d.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pb_btn_d.TabIndex = 29
        Me.pb_btn_d.TabStop = False
        '
        'pb_btn_e
        '
        Me.pb_btn_e.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.pb_btn_e.Image = CType(resources.GetObject("pb_btn_e.Image"), System.Drawing.Image)
        Me.pb_btn_e.Location = New System.Drawing.Point(97, 570)
        Me.pb_btn_e.Name = "pb_btn_e"
        Me.pb_btn_e.Size = New System.Drawing.Size(72, 34)
        Me.pb_btn_e.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pb_btn_e.TabIndex = 30
        Me.pb_btn_e.TabStop = False
        '
        'Btn_m
        '
        Me.Btn_m.BackgroundImage = CType(resources.GetObject("Btn_m.BackgroundImage"), System.Drawing.Image)
        Me.Btn_m.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.Btn_m.Location = New System.Drawing.Point(884, 2)
        Me.Btn_m.Name = "Btn_m"
        Me.Btn_m.Size = New System.Drawing.Size(18, 21)
        Me.Btn_m.TabIndex = 31
        Me.Btn_m.TabStop = False
        '
        'PictureBox2
        '
        Me.PictureBox2.Image = CType(resources.GetObject("PictureBox2.Image"), System.Drawing.Image)
        Me.PictureBox2.Location = New System.Drawing.Point(20, 45)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(149, 149)
        Me.PictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox2.TabIndex = 23
        Me.PictureBox2.TabStop = False
        '
        'Btn_Q
        '
        Me.Btn_Q.BackgroundImage = CType(resources.GetObject("Btn_Q.BackgroundImage"), System.Drawing.Image)
        Me.Btn_Q.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.Btn_Q.Location = New System.Drawing.Point(856, 2)
        Me.Btn_Q.Name = "Btn_Q"
        Me.Btn_Q.Size = New System.Drawing.Size(18, 21)
        Me.Btn_Q.TabIndex = 32
        Me.Btn_Q.TabStop = False
        '
        'media_episode
        '
        Me.media_episode.Enabled = True
        Me.media_episode.Location = New System.Drawing.Point(34, 57)
        Me.media_episode.Name = "media_episode"
        Me.media_episode.OcxState = CType(resources.GetObject("media_episode.OcxState"), System.Windows.Forms.AxHost.State)
        Me.media_episode.Size = New System.Drawing.Size(122, 125)
        Me.media_episode.TabIndex = 33
        Me.media_episode.Visible = False
        '
        'wm_art
        '
        Me.wm_art.BackColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.wm_art.Location = New System.Drawing.Point(34, 57)
        Me.wm_art.Name = "wm_art"
        Me.wm_art.Size = New System.Drawing.Size(80, 80)
        Me.wm_art.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.wm_art.TabIndex = 34
        Me.wm_art.TabStop = False
        Me.wm_art.Visible = False
        '
        'wm_label
        '
        Me.wm_label.BackColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.wm_label.Location = New System.Drawing.Point(34, 57)
        Me.wm_label.Name = "wm_label"
        Me.wm_label.Size = New System.Drawing.Size(122, 62)
        Me.wm_label.TabIndex = 35
        Me.wm_label.Visible = False
        '
        'timer_link_wait
        '
        Me.timer_link_wait.Interval = 1000
        '
        'Timer_form_size
        '
        Me.Timer_form_size.Interval = 2
        '
        'checkPhone
        '
        Me.checkPhone.AutoSize = True
        Me.checkPhone.BackColor = System.Drawing.Color.Silver
        Me.checkPhone.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.checkPhone.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.checkPhone.Checked = True
        Me.checkPhone.CheckState = System.Windows.Forms.CheckState.Checked
        Me.checkPhone.FlatAppearance.BorderColor = System.Drawing.Color.White
        Me.checkPhone.FlatAppearance.BorderSize = 0
        Me.checkPhone.FlatAppearance.CheckedBackColor = System.Drawing.Color.White
        Me.checkPhone.Location = New System.Drawing.Point(42, 454)
        Me.checkPhone.Name = "checkPhone"
        Me.checkPhone.Size = New System.Drawing.Size(15, 14)
        Me.checkPhone.TabIndex = 36
        Me.checkPhone.UseVisualStyleBackColor = False
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.ControlLight
        Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ClientSize = New System.Drawing.Size(937, 627)
        Me.Controls.Add(Me.checkPhone)
        Me.Controls.Add(Me.wm_art)
        Me.Controls.Add(Me.wm_label)
        Me.Controls.Add(Me.Btn_Q)
        Me.Controls.Add(Me.pb_btn_c)
        Me.Controls.Add(Me.media_episode)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.lblScanNext)
        Me.Controls.Add(Me.PictureBox2)
        Me.Controls.Add(Me.lblSyncStatus)
        Me.Controls.Add(Me.sync_back)
        Me.Controls.Add(Me.RssBox)
        Me.Controls.Add(Me.Btn_m)
        Me.Controls.Add(Me.pb_btn_b)
        Me.Controls.Add(Me.progPanel)
        Me.Controls.Add(Me.pb_btn_e)
        Me.Controls.Add(Me.pb_btn_d)
        Me.Controls.Add(Me.pb_btn_a)
        Me.Controls.Add(Me.Btn_x)
        Me.Controls.Add(Me.ListScroll)
        Me.Controls.Add(Me.titleBar)
        Me.Controls.Add(Me.backPlate)
        Me.Controls.Add(Me.lv1)
        Me.Controls.Add(Me.MoveBar)
        Me.Controls.Add(Me.Button_back)
        Me.Controls.Add(Me.btnAddNetcast)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "Form1"
        Me.Text = "NetcastXpress"
        Me.CMenuStrip1.ResumeLayout(False)
        CType(Me.MoveBar, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.titleBar, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Btn_x, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.backPlate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.progPanel.ResumeLayout(False)
        CType(Me.RssBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sync_back, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Button_back, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pb_btn_a, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pb_btn_b, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pb_btn_c, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pb_btn_d, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pb_btn_e, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Btn_m, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Btn_Q, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.media_episode, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.wm_art, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
