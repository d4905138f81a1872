<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class Add_netcast_form
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Add_netcast_form))
        Me.btnGetRSS = New System.Windows.Forms.Button
        Me.btnSubscribe = New System.Windows.Forms.Button
        Me.lvAddNetcast = New System.Windows.Forms.ListView
        Me.col_netcast = New System.Windows.Forms.ColumnHeader
        Me.col_date = New System.Windows.Forms.ColumnHeader
        Me.col_type = New System.Windows.Forms.ColumnHeader
        Me.btnJustExit = New System.Windows.Forms.Button
        Me.lbl_url = New System.Windows.Forms.Label
        Me.pnl_url = New System.Windows.Forms.Panel
        Me.txtRssUrl = New System.Windows.Forms.ComboBox
        Me.info_url = New System.Windows.Forms.Label
        Me.pnl_list = New System.Windows.Forms.Panel
        Me.pnlWait = New System.Windows.Forms.Panel
        Me.lblWait = New System.Windows.Forms.Label
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.lbl_title = New System.Windows.Forms.Label
        Me.info_list = New System.Windows.Forms.Label
        Me.lbl_list = New System.Windows.Forms.Label
        Me.pnl_options = New System.Windows.Forms.Panel
        Me.info_group = New System.Windows.Forms.Label
        Me.num_group = New System.Windows.Forms.NumericUpDown
        Me.lbl_group = New System.Windows.Forms.Label
        Me.lbl_keep = New System.Windows.Forms.Label
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.info_keep = New System.Windows.Forms.Label
        Me.check_keep = New System.Windows.Forms.CheckBox
        Me.pnl_sub = New System.Windows.Forms.Panel
        Me.info_sub = New System.Windows.Forms.Label
        Me.btnHelp = New System.Windows.Forms.Button
        Me.pnl_url.SuspendLayout()
        Me.pnl_list.SuspendLayout()
        Me.pnlWait.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnl_options.SuspendLayout()
        CType(Me.num_group, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.pnl_sub.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnGetRSS
        '
        Me.btnGetRSS.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnGetRSS.Location = New System.Drawing.Point(560, 9)
        Me.btnGetRSS.Name = "btnGetRSS"
        Me.btnGetRSS.Size = New System.Drawing.Size(108, 29)
        Me.btnGetRSS.TabIndex = 1
        Me.btnGetRSS.Text = "Connect"
        Me.btnGetRSS.UseVisualStyleBackColor = True
        '
        'btnSubscribe
        '
        Me.btnSubscribe.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSubscribe.Location = New System.Drawing.Point(18, 12)
        Me.btnSubscribe.Name = "btnSubscribe"
        Me.btnSubscribe.Size = New System.Drawing.Size(179, 36)
        Me.btnSubscribe.TabIndex = 5
        Me.btnSubscribe.Text = "Subscribe"
        Me.btnSubscribe.UseVisualStyleBackColor = True
        '
        'lvAddNetcast
        '
        Me.lvAddNetcast.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.col_netcast, Me.col_date, Me.col_type})
        Me.lvAddNetcast.FullRowSelect = True
        Me.lvAddNetcast.Location = New System.Drawing.Point(9, 31)
        Me.lvAddNetcast.MultiSelect = False
        Me.lvAddNetcast.Name = "lvAddNetcast"
        Me.lvAddNetcast.Size = New System.Drawing.Size(659, 266)
        Me.lvAddNetcast.TabIndex = 2
        Me.lvAddNetcast.UseCompatibleStateImageBehavior = False
        '
        'col_netcast
        '
        Me.col_netcast.Text = "Netcast Episode"
        Me.col_netcast.Width = 400
        '
        'col_date
        '
        Me.col_date.Text = "Publish Date"
        Me.col_date.Width = 180
        '
        'col_type
        '
        Me.col_type.Text = "Type"
        Me.col_type.Width = 58
        '
        'btnJustExit
        '
        Me.btnJustExit.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnJustExit.Location = New System.Drawing.Point(818, 526)
        Me.btnJustExit.Name = "btnJustExit"
        Me.btnJustExit.Size = New System.Drawing.Size(85, 36)
        Me.btnJustExit.TabIndex = 7
        Me.btnJustExit.Text = "Exit"
        Me.btnJustExit.UseVisualStyleBackColor = True
        '
        'lbl_url
        '
        Me.lbl_url.AutoSize = True
        Me.lbl_url.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_url.Location = New System.Drawing.Point(5, 14)
        Me.lbl_url.Name = "lbl_url"
        Me.lbl_url.Size = New System.Drawing.Size(92, 17)
        Me.lbl_url.TabIndex = 7
        Me.lbl_url.Text = "Netcast URL:"
        '
        'pnl_url
        '
        Me.pnl_url.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnl_url.Controls.Add(Me.txtRssUrl)
        Me.pnl_url.Controls.Add(Me.info_url)
        Me.pnl_url.Controls.Add(Me.lbl_url)
        Me.pnl_url.Controls.Add(Me.btnGetRSS)
        Me.pnl_url.Location = New System.Drawing.Point(12, 12)
        Me.pnl_url.Name = "pnl_url"
        Me.pnl_url.Size = New System.Drawing.Size(890, 57)
        Me.pnl_url.TabIndex = 8
        '
        'txtRssUrl
        '
        Me.txtRssUrl.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtRssUrl.FormattingEnabled = True
        Me.txtRssUrl.Items.AddRange(New Object() {"http://feeds.theonion.com/theonion/radionews", "http://leo.am/podcasts/dgw", "http://feeds.newsweek.com/podcasts/OnAir", "http://www.theness.com/rss.xml", "http://www.bbc.co.uk/radio4/history/inourtime/mp3/podcast.xml", "http://www.thenakedscientists.com/naked_scientists_podcast.xml "})
        Me.txtRssUrl.Location = New System.Drawing.Point(94, 11)
        Me.txtRssUrl.Name = "txtRssUrl"
        Me.txtRssUrl.Size = New System.Drawing.Size(460, 24)
        Me.txtRssUrl.TabIndex = 1
        '
        'info_url
        '
        Me.info_url.Font = New System.Drawing.Font("Comic Sans MS", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.info_url.ForeColor = System.Drawing.Color.White
        Me.info_url.Location = New System.Drawing.Point(677, 4)
        Me.info_url.Name = "info_url"
        Me.info_url.Size = New System.Drawing.Size(210, 53)
        Me.info_url.TabIndex = 9
        Me.info_url.Text = "1. Enter the Netcast URL and click connect." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'pnl_list
        '
        Me.pnl_list.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnl_list.Controls.Add(Me.pnlWait)
        Me.pnl_list.Controls.Add(Me.PictureBox1)
        Me.pnl_list.Controls.Add(Me.lbl_title)
        Me.pnl_list.Controls.Add(Me.info_list)
        Me.pnl_list.Controls.Add(Me.lbl_list)
        Me.pnl_list.Controls.Add(Me.lvAddNetcast)
        Me.pnl_list.Location = New System.Drawing.Point(12, 75)
        Me.pnl_list.Name = "pnl_list"
        Me.pnl_list.Size = New System.Drawing.Size(890, 311)
        Me.pnl_list.TabIndex = 9
        '
        'pnlWait
        '
        Me.pnlWait.Controls.Add(Me.lblWait)
        Me.pnlWait.Location = New System.Drawing.Point(201, 128)
        Me.pnlWait.Name = "pnlWait"
        Me.pnlWait.Size = New System.Drawing.Size(263, 68)
        Me.pnlWait.TabIndex = 14
        Me.pnlWait.Visible = False
        '
        'lblWait
        '
        Me.lblWait.Font = New System.Drawing.Font("Comic Sans MS", 16.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWait.ForeColor = System.Drawing.Color.Red
        Me.lblWait.Location = New System.Drawing.Point(31, 18)
        Me.lblWait.Name = "lblWait"
        Me.lblWait.Size = New System.Drawing.Size(195, 31)
        Me.lblWait.TabIndex = 0
        Me.lblWait.Text = "Please Wait ..."
        Me.lblWait.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'PictureBox1
        '
        Me.PictureBox1.InitialImage = Nothing
        Me.PictureBox1.Location = New System.Drawing.Point(676, 92)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(205, 205)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox1.TabIndex = 13
        Me.PictureBox1.TabStop = False
        '
        'lbl_title
        '
        Me.lbl_title.AutoSize = True
        Me.lbl_title.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_title.Location = New System.Drawing.Point(151, 11)
        Me.lbl_title.Name = "lbl_title"
        Me.lbl_title.Size = New System.Drawing.Size(0, 17)
        Me.lbl_title.TabIndex = 11
        '
        'info_list
        '
        Me.info_list.Font = New System.Drawing.Font("Comic Sans MS", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.info_list.ForeColor = System.Drawing.Color.White
        Me.info_list.Location = New System.Drawing.Point(677, 31)
        Me.info_list.Name = "info_list"
        Me.info_list.Size = New System.Drawing.Size(210, 72)
        Me.info_list.TabIndex = 10
        Me.info_list.Text = "2. Click on the Episode to start collecting from."
        '
        'lbl_list
        '
        Me.lbl_list.AutoSize = True
        Me.lbl_list.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_list.Location = New System.Drawing.Point(5, 11)
        Me.lbl_list.Name = "lbl_list"
        Me.lbl_list.Size = New System.Drawing.Size(122, 17)
        Me.lbl_list.TabIndex = 8
        Me.lbl_list.Text = "Netcast Episodes:"
        '
        'pnl_options
        '
        Me.pnl_options.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnl_options.Controls.Add(Me.info_group)
        Me.pnl_options.Controls.Add(Me.num_group)
        Me.pnl_options.Controls.Add(Me.lbl_group)
        Me.pnl_options.Location = New System.Drawing.Point(12, 392)
        Me.pnl_options.Name = "pnl_options"
        Me.pnl_options.Size = New System.Drawing.Size(890, 55)
        Me.pnl_options.TabIndex = 10
        '
        'info_group
        '
        Me.info_group.Font = New System.Drawing.Font("Comic Sans MS", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.info_group.ForeColor = System.Drawing.Color.White
        Me.info_group.Location = New System.Drawing.Point(363, 0)
        Me.info_group.Name = "info_group"
        Me.info_group.Size = New System.Drawing.Size(522, 53)
        Me.info_group.TabIndex = 11
        Me.info_group.Text = "3. You can add more then one episode to the playlist for this Netcast each receiv" & _
            "e cycle. Usefull for short frequent episodes."
        '
        'num_group
        '
        Me.num_group.Location = New System.Drawing.Point(305, 13)
        Me.num_group.Maximum = New Decimal(New Integer() {99, 0, 0, 0})
        Me.num_group.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.num_group.Name = "num_group"
        Me.num_group.Size = New System.Drawing.Size(37, 20)
        Me.num_group.TabIndex = 3
        Me.num_group.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'lbl_group
        '
        Me.lbl_group.AutoSize = True
        Me.lbl_group.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_group.Location = New System.Drawing.Point(3, 14)
        Me.lbl_group.Name = "lbl_group"
        Me.lbl_group.Size = New System.Drawing.Size(301, 17)
        Me.lbl_group.TabIndex = 9
        Me.lbl_group.Text = "Number of Episodes to get each receive cycle:"
        '
        'lbl_keep
        '
        Me.lbl_keep.AutoSize = True
        Me.lbl_keep.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_keep.Location = New System.Drawing.Point(61, 9)
        Me.lbl_keep.Name = "lbl_keep"
        Me.lbl_keep.Size = New System.Drawing.Size(239, 17)
        Me.lbl_keep.TabIndex = 10
        Me.lbl_keep.Text = "Keep Episodes on PC after playing ?"
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.info_keep)
        Me.Panel1.Controls.Add(Me.check_keep)
        Me.Panel1.Controls.Add(Me.lbl_keep)
        Me.Panel1.Location = New System.Drawing.Point(12, 453)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(890, 54)
        Me.Panel1.TabIndex = 11
        '
        'info_keep
        '
        Me.info_keep.Font = New System.Drawing.Font("Comic Sans MS", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.info_keep.ForeColor = System.Drawing.Color.White
        Me.info_keep.Location = New System.Drawing.Point(364, 0)
        Me.info_keep.Name = "info_keep"
        Me.info_keep.Size = New System.Drawing.Size(526, 52)
        Me.info_keep.TabIndex = 12
        Me.info_keep.Text = "4. Do you want to save all episodes from this Netcast after being played on the p" & _
            "hone ? (see Options on main menu)"
        '
        'check_keep
        '
        Me.check_keep.AutoSize = True
        Me.check_keep.Location = New System.Drawing.Point(306, 12)
        Me.check_keep.Name = "check_keep"
        Me.check_keep.Size = New System.Drawing.Size(15, 14)
        Me.check_keep.TabIndex = 4
        Me.check_keep.UseVisualStyleBackColor = True
        '
        'pnl_sub
        '
        Me.pnl_sub.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnl_sub.Controls.Add(Me.info_sub)
        Me.pnl_sub.Controls.Add(Me.btnSubscribe)
        Me.pnl_sub.Location = New System.Drawing.Point(13, 513)
        Me.pnl_sub.Name = "pnl_sub"
        Me.pnl_sub.Size = New System.Drawing.Size(685, 58)
        Me.pnl_sub.TabIndex = 12
        '
        'info_sub
        '
        Me.info_sub.Font = New System.Drawing.Font("Comic Sans MS", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.info_sub.ForeColor = System.Drawing.Color.White
        Me.info_sub.Location = New System.Drawing.Point(220, 12)
        Me.info_sub.Name = "info_sub"
        Me.info_sub.Size = New System.Drawing.Size(325, 36)
        Me.info_sub.TabIndex = 13
        Me.info_sub.Text = "5. Subscribe to this Netcast or Exit."
        '
        'btnHelp
        '
        Me.btnHelp.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnHelp.Location = New System.Drawing.Point(715, 526)
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.Size = New System.Drawing.Size(85, 36)
        Me.btnHelp.TabIndex = 6
        Me.btnHelp.Text = "Help"
        Me.btnHelp.UseVisualStyleBackColor = True
        '
        'Add_netcast_form
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.CornflowerBlue
        Me.ClientSize = New System.Drawing.Size(914, 580)
        Me.Controls.Add(Me.btnHelp)
        Me.Controls.Add(Me.pnl_sub)
        Me.Controls.Add(Me.btnJustExit)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.pnl_options)
        Me.Controls.Add(Me.pnl_list)
        Me.Controls.Add(Me.pnl_url)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "Add_netcast_form"
        Me.Text = "Add Netcast"
        Me.pnl_url.ResumeLayout(False)
        Me.pnl_url.PerformLayout()
        Me.pnl_list.ResumeLayout(False)
        Me.pnl_list.PerformLayout()
        Me.pnlWait.ResumeLayout(False)
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnl_options.ResumeLayout(False)
        Me.pnl_options.PerformLayout()
        CType(Me.num_group, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.pnl_sub.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnGetRSS As System.Windows.Forms.Button
    Friend WithEvents btnSubscribe As System.Windows.Forms.Button
    Friend WithEvents lvAddNetcast As System.Windows.Forms.ListView
    Friend WithEvents col_netcast As System.Windows.Forms.ColumnHeader
    Friend WithEvents col_date As System.Windows.Forms.ColumnHeader
    Friend WithEvents col_type As System.Windows.Forms.ColumnHeader
    Friend WithEvents btnJustExit As System.Windows.Forms.Button
    Friend WithEvents lbl_url As System.Windows.Forms.Label
    Friend WithEvents pnl_url As System.Windows.Forms.Panel
    Friend WithEvents info_url As System.Windows.Forms.Label
    Friend WithEvents pnl_list As System.Windows.Forms.Panel
    Friend WithEvents lbl_list As System.Windows.Forms.Label
    Friend WithEvents info_list As System.Windows.Forms.Label
    Friend WithEvents pnl_options As System.Windows.Forms.Panel
    Friend WithEvents lbl_group As System.Windows.Forms.Label
    Friend WithEvents lbl_keep As System.Windows.Forms.Label
    Friend WithEvents info_group As System.Windows.Forms.Label
    Friend WithEvents num_group As System.Windows.Forms.NumericUpDown
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents check_keep As System.Windows.Forms.CheckBox
    Friend WithEvents info_keep As System.Windows.Forms.Label
    Friend WithEvents pnl_sub As System.Windows.Forms.Panel
    Friend WithEvents info_sub As System.Windows.Forms.Label
    Friend WithEvents lbl_title As System.Windows.Forms.Label
    Friend WithEvents btnHelp As System.Windows.Forms.Button
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents txtRssUrl As System.Windows.Forms.ComboBox
    Friend WithEvents pnlWait As System.Windows.Forms.Panel
    Friend WithEvents lblWait As System.Windows.Forms.Label
End Class
