Public Class frmChargeTime
    Inherits System.Windows.Forms.Form

    Public Sub SetupWindow()
    End Sub

    Public Sub updateDataGridValues()
    End Sub

End Class
