' Stand-in for the Windows Media Player ActiveX control (AxWMPLib, WMPLib), which a renderer hosts
' and this machine does not have. A plain control, not an AxHost: it takes URL, reports playState,
' raises PlayStateChange, and stops when the user clicks it. It plays no sound.

Namespace Global.WMPLib

    Public Enum WMPPlayState
        wmppsUndefined = 0
        wmppsStopped = 1
        wmppsPaused = 2
        wmppsPlaying = 3
        wmppsReady = 10
    End Enum

End Namespace

Namespace Global.AxWMPLib

    Public Class _WMPOCXEvents_PlayStateChangeEvent
        Public newState As Integer

        Public Sub New(ByVal state As Integer)
            newState = state
        End Sub
    End Class

    Public Class AxWindowsMediaPlayer
        Inherits System.Windows.Forms.Control
        Implements System.ComponentModel.ISupportInitialize

        Private m_url As String = ""
        Private m_state As WMPLib.WMPPlayState = WMPLib.WMPPlayState.wmppsUndefined

        Public Event PlayStateChange(ByVal sender As Object, ByVal e As _WMPOCXEvents_PlayStateChangeEvent)

        Public Property OcxState As System.Windows.Forms.AxHost.State

        Public ReadOnly Property playState As WMPLib.WMPPlayState
            Get
                Return m_state
            End Get
        End Property

        ' A file that exists plays at once; any other address leaves the player ready.
        Public Property URL As String
            Get
                Return m_url
            End Get
            Set(ByVal value As String)
                m_url = value
                Text = System.IO.Path.GetFileName(value)
                If System.IO.File.Exists(value) Then
                    SetState(WMPLib.WMPPlayState.wmppsPlaying)
                Else
                    SetState(WMPLib.WMPPlayState.wmppsReady)
                End If
            End Set
        End Property

        Public Sub close()
            m_url = ""
            Text = ""
            m_state = WMPLib.WMPPlayState.wmppsUndefined
        End Sub

        Private Sub SetState(ByVal state As WMPLib.WMPPlayState)
            m_state = state
            Invalidate()
            RaiseEvent PlayStateChange(Me, New _WMPOCXEvents_PlayStateChangeEvent(state))
        End Sub

        Protected Overrides Sub OnClick(ByVal e As System.EventArgs)
            MyBase.OnClick(e)
            If m_state = WMPLib.WMPPlayState.wmppsPlaying Then SetState(WMPLib.WMPPlayState.wmppsStopped)
        End Sub

        ' State and file name at the bottom, where the cover art shown over the player leaves them seen.
        Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
            MyBase.OnPaint(e)
            e.Graphics.DrawString(m_state.ToString.Substring(5) & vbCrLf & Text, Font, System.Drawing.Brushes.Black, ClientRectangle, New System.Drawing.StringFormat With {.LineAlignment = System.Drawing.StringAlignment.Far})
        End Sub

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        End Sub
    End Class

End Namespace
