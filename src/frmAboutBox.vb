Public Class frmAboutBox
    Inherits System.Windows.Forms.Form

End Class
