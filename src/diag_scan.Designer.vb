<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class diag_scan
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
        Me.btn_now = New System.Windows.Forms.Button
        Me.btn_wait = New System.Windows.Forms.Button
        Me.btn_cancel = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.lbl_wait = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'btn_now
        '
        Me.btn_now.DialogResult = System.Windows.Forms.DialogResult.Abort
        Me.btn_now.Location = New System.Drawing.Point(37, 181)
        Me.btn_now.Name = "btn_now"
        Me.btn_now.Size = New System.Drawing.Size(97, 33)
        Me.btn_now.TabIndex = 0
        Me.btn_now.Text = "Now"
        Me.btn_now.UseVisualStyleBackColor = True
        '
        'btn_wait
        '
        Me.btn_wait.DialogResult = System.Windows.Forms.DialogResult.Yes
        Me.btn_wait.Location = New System.Drawing.Point(163, 181)
        Me.btn_wait.Name = "btn_wait"
        Me.btn_wait.Size = New System.Drawing.Size(97, 33)
        Me.btn_wait.TabIndex = 1
        Me.btn_wait.Text = "Wait"
        Me.btn_wait.UseVisualStyleBackColor = True
        '
        'btn_cancel
        '
        Me.btn_cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btn_cancel.Location = New System.Drawing.Point(291, 181)
        Me.btn_cancel.Name = "btn_cancel"
        Me.btn_cancel.Size = New System.Drawing.Size(97, 33)
        Me.btn_cancel.TabIndex = 2
        Me.btn_cancel.Text = "Cancel"
        Me.btn_cancel.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Comic Sans MS", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.White
        Me.Label1.Location = New System.Drawing.Point(33, 52)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(385, 126)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "Please select:" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "    'Now'   to terminate " & _
            "immediately." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "    'Wait'  to terminate after current item" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "    " & _
            "          completes." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "    'Cancel' to conti" & _
            "nue receiving."
        '
        'lbl_wait
        '
        Me.lbl_wait.AutoSize = True
        Me.lbl_wait.Font = New System.Drawing.Font("Microsoft Sans Serif", 20.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_wait.ForeColor = System.Drawing.Color.Red
        Me.lbl_wait.Location = New System.Drawing.Point(123, 226)
        Me.lbl_wait.Name = "lbl_wait"
        Me.lbl_wait.Size = New System.Drawing.Size(189, 31)
        Me.lbl_wait.TabIndex = 5
        Me.lbl_wait.Text = "Please Wait ..."
        Me.lbl_wait.Visible = False
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Comic Sans MS", 16.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.White
        Me.Label2.Location = New System.Drawing.Point(35, 2)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(373, 47)
        Me.Label2.TabIndex = 6
        Me.Label2.Text = "Netcast Receiver - Stop Request"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'diag_scan
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.CornflowerBlue
        Me.ClientSize = New System.Drawing.Size(444, 266)
        Me.ControlBox = False
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.lbl_wait)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btn_cancel)
        Me.Controls.Add(Me.btn_wait)
        Me.Controls.Add(Me.btn_now)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "diag_scan"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.TopMost = True
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btn_now As System.Windows.Forms.Button
    Friend WithEvents btn_wait As System.Windows.Forms.Button
    Friend WithEvents btn_cancel As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lbl_wait As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
End Class
