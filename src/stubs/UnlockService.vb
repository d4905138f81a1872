' Stand-in for the vendor's unlock (purchase) service, which is not to be had here. It always
' refuses: no email address unlocks this copy.

Public Class UnlockService

    Public Shared Function CheckPurchase(ByVal email As String) As Boolean
        Return False
    End Function

End Class
