''' <summary>
''' Provides a monospaced text log window for showing strings and byte blocks, with buttons to clear
''' the log or copy the selected text. displayString appends text and can add a line break,
''' displayArray prints bytes in hex rows of 16, and the send and receive helpers add a tagged
''' header before a block. Each display call repaints the form at once, so output appears before the
''' current work returns to the message loop.
''' </summary>
Public Class frmDebug

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        TextBox1.Font = New Font("Courier New", CSng(frmGlobal.fontSize8), FontStyle.Regular)
        Me.DoubleBuffered = True
        Me.Text = "Debug"
    End Sub

    Sub clearScreen()
        TextBox1.Text = ""
    End Sub

    Sub displayString(ByVal tmpStr As String, Optional ByVal newLine As Boolean = True)
        ' Rebuilds the whole Text property on each append, so the cost grows with the log length.
        TextBox1.Text = TextBox1.Text + tmpStr
        If newLine Then
            TextBox1.Text = TextBox1.Text + vbNewLine
        End If
        Me.Refresh()
    End Sub

    Sub displayArray(ByVal data() As Byte)
        Dim i As Integer
        Dim tmpStr As String
        Dim tmpValue As Integer

        tmpStr = ""

        ' Each byte gets a space on both sides, and a line break follows every 16th byte, because
        ' a remainder of 15 occurs at indexes 15, 31 and so on.
        For i = 0 To data.Length - 1
            tmpStr = tmpStr & " " & frmGlobal.hex1(data(i)) & " "
            Math.DivRem(i, 16, tmpValue)
            If tmpValue = 15 Then
                tmpStr = tmpStr & vbNewLine
            End If
        Next

        TextBox1.Text = TextBox1.Text & tmpStr & vbNewLine
        Me.Refresh()
    End Sub

    Private Sub frmDebug_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Location = New Point(0, 0)
        ' The form is placed and sized first so that moveForm lays out the controls against the
        ' final client area.
        Me.Size = New Point(525, 600)

        moveForm()

        TextBox1.Text = ""
        Button1.Text = "Clear Screen"
        Button2.Text = "Copy"
    End Sub

    Private Sub moveForm()
        Button1.Location = New Point(10, 10)
        Button2.Location = New Point(Button1.Right + 10, 10)
        TextBox1.Location = New Point(0, Button1.Bottom + 10)
        ' The text box fills the rest of the client area below the buttons.
        TextBox1.Size = New Point(Me.ClientSize.Width, Me.ClientSize.Height - TextBox1.Top)
    End Sub

    Private Sub frmDebug_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        moveForm()
    End Sub

    Sub displaySendBlock(ByVal tmpStr As String, ByVal data() As Byte)
        ' The header has no trailing line break, so the first row of hex follows on the same line.
        displayString("send " & tmpStr & ": ")
        displayArray(data)
    End Sub

    Sub displayReceiveBlock(ByVal tmpStr As String, ByVal data() As Byte)
        displayString("receive " & tmpStr & ": ")
        displayArray(data)
    End Sub

    Private Sub frmDebug_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        clearScreen()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        TextBox1.Copy()
    End Sub
End Class
