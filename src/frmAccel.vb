Public Class frmAccel
    Inherits System.Windows.Forms.Form

    Public Sub loadData()
    End Sub

    Public Sub adjustLables()
    End Sub

    Public Sub updateType()
    End Sub

    Public Sub setupAccelEnables()
    End Sub

    Public Sub setupDecelEnables()
    End Sub

    Public Sub SetupWindow()
    End Sub

    Public Sub displayAccel()
    End Sub

End Class
