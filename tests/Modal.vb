''' <summary>
''' Test helper: answers the modal dialogs and message boxes that the program opens on the UI
''' thread, so that no test waits on one. Each open dialog is handed once to the answer given.
''' </summary>
Public Class Modal
    Implements IDisposable

    Private ReadOnly m_timer As New Timer With {.Interval = 50}
    Private ReadOnly m_answer As Func(Of Form, Boolean)
    Private ReadOnly m_seen As New List(Of Form)
    ''' <summary>The text shown by each dialog handed on, in order.</summary>
    Public ReadOnly Shown As New List(Of String)

    ''' <summary>The answer returns False to leave the dialog for a later tick.</summary>
    Public Sub New(ByVal answer As Func(Of Form, Boolean))
        m_answer = answer
        AddHandler m_timer.Tick, AddressOf OnTick
        m_timer.Start()
    End Sub

    ''' <summary>Closes every dialog and message box at once.</summary>
    Public Shared Function CloseAll() As Modal
        Return New Modal(Function(f)
                             f.Close()
                             Return True
                         End Function)
    End Function

    ''' <summary>The dialog's title and words; Mono draws a message box's text itself (msgbox_text).</summary>
    Public Shared Function Text(ByVal f As Form) As String
        Dim said As Reflection.FieldInfo = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        Dim all As String = f.Text
        If said IsNot Nothing Then all &= " " & CStr(said.GetValue(f))
        For Each c As Control In f.Controls
            all &= " " & c.Text
        Next
        Return all
    End Function

    Private Sub OnTick(ByVal sender As Object, ByVal e As EventArgs)
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            If f.Modal AndAlso Not m_seen.Contains(f) Then
                Dim shownText As String = Text(f)
                If m_answer(f) Then
                    m_seen.Add(f)
                    Shown.Add(shownText)
                End If
                Exit For
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_timer.Dispose()
    End Sub
End Class
