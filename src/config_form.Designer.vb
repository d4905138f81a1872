<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class config_form
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtRoot = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.numDay = New System.Windows.Forms.NumericUpDown
        Me.Label3 = New System.Windows.Forms.Label
        Me.numHour = New System.Windows.Forms.NumericUpDown
        Me.Label4 = New System.Windows.Forms.Label
        Me.txtPrAddr = New System.Windows.Forms.TextBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.cmbPrPort = New System.Windows.Forms.ComboBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.txtPrUid = New System.Windows.Forms.TextBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.txtPrPwd = New System.Windows.Forms.TextBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.txtBtPort = New System.Windows.Forms.TextBox
        Me.Label9 = New System.Windows.Forms.Label
        Me.cmbDrive = New System.Windows.Forms.ComboBox
        Me.btnInstall = New System.Windows.Forms.Button
        Me.lblDrive = New System.Windows.Forms.Label
        Me.chkPhUpdate = New System.Windows.Forms.CheckBox
        Me.OK_Button = New System.Windows.Forms.Button
        Me.Cancel_Button = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(12, 15)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(110, 20)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Data folder"
        '
        'txtRoot
        '
        Me.txtRoot.Location = New System.Drawing.Point(128, 12)
        Me.txtRoot.Name = "txtRoot"
        Me.txtRoot.Size = New System.Drawing.Size(300, 20)
        Me.txtRoot.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(12, 43)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(110, 20)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Scan every (days)"
        '
        'numDay
        '
        Me.numDay.Location = New System.Drawing.Point(128, 40)
        Me.numDay.Name = "numDay"
        Me.numDay.Size = New System.Drawing.Size(60, 20)
        Me.numDay.TabIndex = 3
        Me.numDay.Maximum = New Decimal(New Integer() {365, 0, 0, 0})
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(12, 71)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(110, 20)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "and hours"
        '
        'numHour
        '
        Me.numHour.Location = New System.Drawing.Point(128, 68)
        Me.numHour.Name = "numHour"
        Me.numHour.Size = New System.Drawing.Size(60, 20)
        Me.numHour.TabIndex = 5
        Me.numHour.Maximum = New Decimal(New Integer() {23, 0, 0, 0})
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(12, 99)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(110, 20)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "Proxy address"
        '
        'txtPrAddr
        '
        Me.txtPrAddr.Location = New System.Drawing.Point(128, 96)
        Me.txtPrAddr.Name = "txtPrAddr"
        Me.txtPrAddr.Size = New System.Drawing.Size(200, 20)
        Me.txtPrAddr.TabIndex = 7
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(12, 127)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(110, 20)
        Me.Label5.TabIndex = 8
        Me.Label5.Text = "Proxy port"
        '
        'cmbPrPort
        '
        Me.cmbPrPort.Location = New System.Drawing.Point(128, 124)
        Me.cmbPrPort.Name = "cmbPrPort"
        Me.cmbPrPort.Size = New System.Drawing.Size(100, 20)
        Me.cmbPrPort.TabIndex = 9
        Me.cmbPrPort.Items.AddRange(New Object() {"No Proxy"})
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(12, 155)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(110, 20)
        Me.Label6.TabIndex = 10
        Me.Label6.Text = "Proxy user"
        '
        'txtPrUid
        '
        Me.txtPrUid.Location = New System.Drawing.Point(128, 152)
        Me.txtPrUid.Name = "txtPrUid"
        Me.txtPrUid.Size = New System.Drawing.Size(150, 20)
        Me.txtPrUid.TabIndex = 11
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(12, 183)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(110, 20)
        Me.Label7.TabIndex = 12
        Me.Label7.Text = "Proxy password"
        '
        'txtPrPwd
        '
        Me.txtPrPwd.Location = New System.Drawing.Point(128, 180)
        Me.txtPrPwd.Name = "txtPrPwd"
        Me.txtPrPwd.Size = New System.Drawing.Size(150, 20)
        Me.txtPrPwd.TabIndex = 13
        Me.txtPrPwd.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(12, 211)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(110, 20)
        Me.Label8.TabIndex = 14
        Me.Label8.Text = "Bluetooth port"
        '
        'txtBtPort
        '
        Me.txtBtPort.Location = New System.Drawing.Point(128, 208)
        Me.txtBtPort.Name = "txtBtPort"
        Me.txtBtPort.Size = New System.Drawing.Size(100, 20)
        Me.txtBtPort.TabIndex = 15
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(12, 239)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(110, 20)
        Me.Label9.TabIndex = 16
        Me.Label9.Text = "Phone drive"
        '
        'cmbDrive
        '
        Me.cmbDrive.Location = New System.Drawing.Point(128, 236)
        Me.cmbDrive.Name = "cmbDrive"
        Me.cmbDrive.Size = New System.Drawing.Size(60, 20)
        Me.cmbDrive.TabIndex = 17
        Me.cmbDrive.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbDrive.Items.AddRange(New Object() {"C:", "E:"})
        '
        'btnInstall
        '
        Me.btnInstall.Location = New System.Drawing.Point(196, 234)
        Me.btnInstall.Name = "btnInstall"
        Me.btnInstall.Size = New System.Drawing.Size(75, 23)
        Me.btnInstall.TabIndex = 18
        Me.btnInstall.Text = "Install"
        Me.btnInstall.UseVisualStyleBackColor = True
        '
        'lblDrive
        '
        Me.lblDrive.Location = New System.Drawing.Point(280, 239)
        Me.lblDrive.Name = "lblDrive"
        Me.lblDrive.Size = New System.Drawing.Size(160, 20)
        Me.lblDrive.TabIndex = 19
        Me.lblDrive.Text = ""
        '
        'chkPhUpdate
        '
        Me.chkPhUpdate.Location = New System.Drawing.Point(128, 264)
        Me.chkPhUpdate.Name = "chkPhUpdate"
        Me.chkPhUpdate.Size = New System.Drawing.Size(200, 20)
        Me.chkPhUpdate.TabIndex = 20
        Me.chkPhUpdate.Text = "Update the phone"
        Me.chkPhUpdate.UseVisualStyleBackColor = True
        '
        'OK_Button
        '
        Me.OK_Button.Location = New System.Drawing.Point(284, 298)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(75, 25)
        Me.OK_Button.TabIndex = 21
        Me.OK_Button.Text = "OK"
        Me.OK_Button.UseVisualStyleBackColor = True
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Location = New System.Drawing.Point(365, 298)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(75, 25)
        Me.Cancel_Button.TabIndex = 22
        Me.Cancel_Button.Text = "Cancel"
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.UseVisualStyleBackColor = True
        '
        'config_form
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.CornflowerBlue
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(452, 335)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtRoot)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.numDay)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.numHour)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.txtPrAddr)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.cmbPrPort)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.txtPrUid)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.txtPrPwd)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.txtBtPort)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.cmbDrive)
        Me.Controls.Add(Me.btnInstall)
        Me.Controls.Add(Me.lblDrive)
        Me.Controls.Add(Me.chkPhUpdate)
        Me.Controls.Add(Me.OK_Button)
        Me.Controls.Add(Me.Cancel_Button)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "config_form"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "NetcastXpress Options"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtRoot As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents numDay As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents numHour As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtPrAddr As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents cmbPrPort As System.Windows.Forms.ComboBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtPrUid As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtPrPwd As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtBtPort As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents cmbDrive As System.Windows.Forms.ComboBox
    Friend WithEvents btnInstall As System.Windows.Forms.Button
    Friend WithEvents lblDrive As System.Windows.Forms.Label
    Friend WithEvents chkPhUpdate As System.Windows.Forms.CheckBox
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button

End Class
