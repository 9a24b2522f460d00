''' <summary>
''' Shows a disclaimer dialog with a logo, sized around the logo and centred over frmMain. moveForm
''' redoes the layout on load and on every resize. Load ticks CheckBox1, and closing copies its
''' state into the shared displaySplashScreenFlag, so the flag stays True unless the user clears the
''' box.
''' </summary>
Public Class frmSplash

    Private Sub frmSplash_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' This runs on every close path, including Button1 and the window's own close box.
        displaySplashScreenFlag = CheckBox1.Checked
    End Sub

    ''' <summary>
    ''' Padding added to each side of the logo's width when sizing the form; offsetHeight adds to
    ''' the fixed client height of 400.
    ''' </summary>
    Dim offsetWidth As Integer
    Dim offsetHeight As Integer

    Private Sub frmSplash_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        'Application font definitions
        RichTextBox1.Font = New Font("Arial", fontSize12, FontStyle.Regular)
        CheckBox1.Font = New Font("Arial", fontSize12, FontStyle.Regular)

        Dim strAllText As String = ""
        Dim x As Single
        Dim y As Single
        Dim lineCount As Integer
        Dim monitorModeFlagTemp As Byte
        monitorModeFlagTemp = monitorModeFlag

        PictureBox1.Image = My.Resources.PE_logo_smaller

        strAllText = vbCrLf
        strAllText = strAllText & "Installation and use of this product requires a competency in engine "
        strAllText = strAllText & "tuning and fluency with Windows based software. Brightwater Controls, "
        strAllText = strAllText & "Ltd. is not responsible for any property damage or bodily injury that "
        strAllText = strAllText & "may occur as a result of using this product. The user assumes all "
        strAllText = strAllText & "responsibility for damage that can occur to an engine and or vehicle as "
        strAllText = strAllText & "a result of improper tuning. The system covered in this manual is not "
        strAllText = strAllText & "designed to meet any emission level regulations and does not carry a "
        strAllText = strAllText & "CARB E.O. identification number. Due to the nature of performance "
        strAllText = strAllText & "applications, this product carries no explicit or implied warranty or "
        strAllText = strAllText & "guarantee of fitness for a particular application." & vbCrLf & vbCrLf
        strAllText = strAllText & "Please refer to www.brightwater-controls.example for further information. " & vbCrLf & vbCrLf
        strAllText = strAllText & "The products manufactured by Brightwater Controls, Ltd. are subject "
        strAllText = strAllText & "to change without notification."

        offsetWidth = 100
        offsetHeight = 0

        ' The loop runs 0 To 10 inclusive, so eleven line breaks are appended.
        For lineCount = 0 To 10
            strAllText = strAllText & vbCrLf
        Next

        'Set the text within the box
        RichTextBox1.Text = strAllText

        'Size the form around the logo
        PictureBox1.SizeMode = PictureBoxSizeMode.AutoSize
        ' AutoSize is set first so Width is the image's own width; a 300-pixel logo gives a client
        ' area of 500 by 400.
        Me.ClientSize = New Point(PictureBox1.Width + offsetWidth * 2, 400 + offsetHeight)

        'Set Form position
        x = frmMain.Left + frmMain.ClientRectangle.Width / 2 - Me.Width / 2
        y = frmMain.Top + frmMain.ClientRectangle.Height / 2 - Me.Height / 2
        Me.Location = New Point(x, y)

        moveForm()
        CheckBox1.Checked = True

    End Sub

    Private Sub RichTextBox1_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkClickedEventArgs) Handles RichTextBox1.LinkClicked
        Debug.Print(e.LinkText)
        ' This hands the clicked link text to the shell, which opens it with the default handler
        ' for that kind of link.
        System.Diagnostics.Process.Start(e.LinkText)

    End Sub

    Private Sub frmSplash_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        moveForm()
    End Sub

    Private Sub moveForm()
        ' The logo is centred horizontally: a client width of 500 and a logo width of 300 give
        ' logoLeft 100.
        Dim logoLeft As Single = (ClientSize.Width - PictureBox1.Width) / 2
        PictureBox1.Location = New Point(logoLeft, 10)
        RichTextBox1.Location = New Point(10, PictureBox1.Bottom + 10)
        RichTextBox1.Width = ClientSize.Width - 20
        ' The text box fills the space below the logo, leaving a 55-pixel band at the bottom where
        ' the checkbox (left) and the centred button both sit 5 pixels above the edge.
        RichTextBox1.Height = ClientSize.Height - PictureBox1.Height - 55
        CheckBox1.Location = New Point(10, ClientSize.Height - CheckBox1.Height - 5)
        Button1.Location = New Point((ClientSize.Width - Button1.Width) / 2, ClientSize.Height - Button1.Height - 5)

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.Close()
    End Sub
End Class
