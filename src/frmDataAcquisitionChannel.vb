Public Class frmDataAcquisitionChannel
    Inherits System.Windows.Forms.Form

    Public Sub updateValues()
    End Sub

End Class
