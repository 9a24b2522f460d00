Public Class frmYfz
    Inherits System.Windows.Forms.Form

    Public Sub resetModelConfig()
    End Sub

    Public Sub SetupFrame()
    End Sub

    Public Sub SetupWindow()
    End Sub

End Class
