' TEMPORARY compile stand-in: replace with the real AskForPassword in frmMain (issue 7), then delete this file.
Partial Public Class frmMain
    Public Function AskForPassword() As Boolean
        Return False
    End Function
End Class
