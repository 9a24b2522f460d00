Public Class frmIac
    Inherits System.Windows.Forms.Form

    Public Sub UpdateEnable()
    End Sub

    Public Sub updateInfoText()
    End Sub

    Public Sub loadData()
    End Sub

    Public Sub updateFrame()
    End Sub

    Public Sub SetupWindow()
    End Sub

    Public Sub displayIacPosition()
    End Sub

End Class
