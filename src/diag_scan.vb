''' <summary>
''' A dialog that changes the cancel_scan counter, which this class uses but does not declare:
''' btn_wait adds 20, btn_now adds 30 and both show lbl_wait, while btn_cancel sets it to 0 and
''' closes the form.
''' </summary>
Public Class diag_scan

    Private Sub btn_wait_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_wait.Click
        lbl_wait.Visible = True
        cancel_scan += 20
    End Sub


    Private Sub btn_cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_cancel.Click
        cancel_scan = 0
        Me.Close()
        Me.Dispose()
    End Sub

    Private Sub btn_now_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_now.Click
        lbl_wait.Visible = True
        cancel_scan += 30
    End Sub

    Private Sub diag_scan_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The label is hidden on each load, so it appears only after btn_wait or btn_now is
        ' pressed.
        lbl_wait.Visible = False
    End Sub
End Class
