Public Class frmDataExpander
    Inherits System.Windows.Forms.Form

    Public Sub SetupWindow()
    End Sub

    Public Sub updateValues()
    End Sub

End Class
