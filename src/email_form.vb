''' <summary>
''' Dialog that closes with DialogResult OK only when TextBox1 holds text; the cancel button closes
''' it with Cancel.
''' </summary>
Public Class email_form

    Private Sub OK_Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        ' Only length is checked, so a lone space is accepted.
        If TextBox1.Text.Length = 0 Then
            MsgBox("Warning! You must enter the Email address supplied on purchase to unlock NetcastXpress", MsgBoxStyle.Exclamation)
        Else
            ' Set before Close so the result is recorded when the form shuts.
            Me.DialogResult = DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub


End Class
