''' <summary>
''' Shown while this copy is locked. Unlock asks for the purchase Email through email_form and
''' checks it with the vendor's unlock service; only an accepted unlock sets the keys.
''' </summary>
Public Class Validate_form

    Private Sub btnUnlock_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUnlock.Click
        If email_form.ShowDialog() <> DialogResult.OK Then Exit Sub

        If UnlockService.CheckPurchase(email_form.TextBox1.Text) Then
            Form1.nxValidate("set")
            Me.Close()
        Else
            lblStatus.Text = "The unlock service did not accept " & email_form.TextBox1.Text & ". This copy stays locked."
        End If
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

End Class
