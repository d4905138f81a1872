' Declares two WithEvents Windows Forms timers on Form1, so methods can handle their Tick events
' with Handles clauses.
Partial Class Form1


    Private Sub btnGetNetcasts_DockChanged(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    Public WithEvents Timer_connect As System.Windows.Forms.Timer
    Public WithEvents timer_link_wait As System.Windows.Forms.Timer
End Class
