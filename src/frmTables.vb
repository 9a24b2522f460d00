Public Class frmTables
    Inherits System.Windows.Forms.Form

    Public Sub SetupWindow()
    End Sub

    Public Sub LoadData(ByVal index As Integer)
    End Sub

    Public Sub ModifyGrid(ByVal addValue As Single, ByVal multiplyValue As Single)
    End Sub

    Public Sub Smooth()
    End Sub

End Class
