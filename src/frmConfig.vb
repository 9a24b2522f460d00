Public Class frmConfig
    Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        BackColor = Color.Red
        ForeColor = Color.Black
        Font = New Font("Arial", frmGlobal.fontSize10, FontStyle.Regular)
        Label1.Location = New Point(10, 10)
        Label1.Font = Font
        Label1.AutoSize = True


        ' StartPosition is Manual, so this top-left position is kept.
        Location = New Point(0, 0)
    End Sub

    Sub updateMessage()
        Label1.Text = "Configuration Error:" + vbCrLf + frmGlobal.configErrorString
        ' Label1 sits at (10,10), so adding 20 leaves a 10-pixel margin on each side.
        Width = Label1.Width + 20
        Height = Label1.Height + 20
        System.Media.SystemSounds.Asterisk.Play()

    End Sub


End Class
