Public Class frmComp
    Inherits System.Windows.Forms.Form

    Public Sub setupGrids()
    End Sub

    Public Sub setupEnables()
    End Sub

    Public Sub SetupWindow()
    End Sub

    Public Sub ModifyGrid(ByVal addValue As Single, ByVal multiplyValue As Single)
    End Sub

    Public Sub Smooth()
    End Sub

End Class
