Public Class frmDigitalInput
    Inherits System.Windows.Forms.Form

    Public Sub UpdateForm()
    End Sub

    Public Sub SetupWindow()
    End Sub

End Class
