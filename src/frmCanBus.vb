Public Class frmCanBus
    Inherits System.Windows.Forms.Form

    Public Sub loadData()
    End Sub

    Public Sub SetupWindow()
    End Sub

End Class
