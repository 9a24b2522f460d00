' TEMPORARY compile stand-ins: replace with the real members (issue 8), then delete this file.
Partial Public Class frmMain
    Private Sub SetupHelp()
    End Sub
    Private Sub fixVersionStuff(ByVal v As Integer)
    End Sub
End Class
Partial Public Class frmSetup
    Private Sub setupChargeMethod()
    End Sub
End Class
