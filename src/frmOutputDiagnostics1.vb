Public Class frmOutputDiagnostics1
    Inherits System.Windows.Forms.Form

    Public Sub New(ByVal injectorNumber As Integer)
    End Sub
End Class
