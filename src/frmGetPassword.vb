Imports System.Text.Encoding

Public Class frmGetPassword

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.Close()
    End Sub

    Public Sub New()
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        setupFrame()


    End Sub

    Private Sub setupFrame()

        ' determine the preferred width by measuring the text
        Dim g As System.Drawing.Graphics
        Dim size As System.Drawing.SizeF
        g = CreateGraphics()
        size = g.MeasureString(frmGlobal.getPasswordText, Label1.Font)
        g.Dispose()

        TextBox1.Text = ""

        ' force the password array to be blank to start so if nothing is entered, we will flag as an error

        frmGlobal.arrayData.passwordGuessArray = Unicode.GetBytes(Space(8))

        Me.Text = "Password"

        Label1.Text = frmGlobal.getPasswordText
        Label1.Location = New System.Drawing.Point(10, 10)

        ' Label1's text is set above, so its auto-sized Bottom is current here.
        Dim h As Integer = Label1.Bottom + 10
        Dim w As Integer

        Label2.Location = New System.Drawing.Point(10, h + frmGlobal.LabelToTextBoxOffset)
        w = Label2.Right + 10

        TextBox1.Location = New System.Drawing.Point(w, h)

        h = Label2.Bottom + 10

        Me.Button1.Top = h

        ' Width is the measured prompt plus 10 pixels of margin on each side.
        Me.ClientSize = New System.Drawing.Point(CSng(size.Width + 20), Me.Button1.Bottom + 10)

        Me.Button1.Left = CInt((Me.Width / 2) - (Me.Button1.Width / 2))

    End Sub

    Private Sub TextBox1_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.LostFocus
        Dim str As String = TextBox1.Text

        ' No more than 8 chars

        If str.Length > 8 Then
            ' Mid is 1-based and keeps the first eight characters, so "abcdefghij" becomes
            ' "abcdefgh", while "abc" gets five spaces below.
            str = Mid(str, 1, 8)
        End If
        ' No less than 8 chars - fill right with spaces

        str += Space(8 - str.Length)

        ' Unicode is UTF-16, two bytes per character, so the guess is always 16 bytes, the same
        ' size as the blank set in setupFrame.
        frmGlobal.arrayData.passwordGuessArray = Unicode.GetBytes(str)

    End Sub
End Class
