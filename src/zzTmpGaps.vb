Partial Public Class frmMain
    Public Function AskForPassword() As Boolean
    End Function
    Private Sub SetupHelp()
    End Sub
    Private Sub fixVersionStuff(ByVal v As Integer)
    End Sub
End Class
Partial Public Class frmSetup
    Private Sub setupChargeMethod()
    End Sub
End Class
