''' <summary>
''' A color selection dialog that adds nothing to the standard ColorDialog.
''' </summary>
Public Class ColorChooser1
    Inherits System.Windows.Forms.ColorDialog
End Class
