Public Class frmData
    Inherits System.Windows.Forms.Form

    Public Sub SetupWindow()
    End Sub

    Public Sub UpdateDataGrid()
    End Sub

End Class
