Public Class frm2dGraph
    Inherits System.Windows.Forms.Form

    Public Sub SetupWindow()
    End Sub

    Public Sub updateGraph()
    End Sub

End Class
