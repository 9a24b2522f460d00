' Builds a small password dialog in code, with a note, two labelled text boxes for entry and
' confirmation, and an OK button. When both entries match, the text is cut or padded with spaces
' to eight characters. It is then stored as bytes in engineData.basicModePassword and saved
' through frmEthernet.WriteSetupBlock before the dialog closes. basicModeFlag is cleared each time
' the form is activated and set again after a successful save.
Option Explicit On

Public Class frmPassword1

    Dim setupFlag As Boolean
    Dim titleLabel As Label
    Dim myLabel(1) As Label
    Dim myTextBox(1) As TextBox
    Dim myButton As Button

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        setupFlag = True
        setupFrame()

    End Sub

    ''' <summary>
    ''' Controls are created and placed at run time. Each row sits 30 pixels below the previous one,
    ''' and the label is shifted by LabelToTextBoxOffset to line up with its text box.
    ''' </summary>
    Private Sub setupFrame()

        Me.Size = New Point(300, 200)
        Text = "Basic Mode Password Configuration"

        titleLabel = New Label
        Controls.Add(titleLabel)
        titleLabel.Location = New Point(10, 10)
        titleLabel.AutoSize = True
        titleLabel.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        titleLabel.Text = "Basic Mode can be setup to have a password " & vbCrLf & _
            " that is required to exit Basic Mode." & vbCrLf & vbCrLf & _
            "Enter a blank password to disable this feature."
        Dim y0 As Integer = titleLabel.Bottom + 10
        Dim i As Integer = 0
        ' Runs for i = 0 and 1, filling both slots of the arrays declared with upper bound 1.
        Do
            myLabel(i) = New Label
            Controls.Add(myLabel(i))
            myLabel(i).AutoSize = True
            myLabel(i).Location = New Point(10, y0 + i * 30 + LabelToTextBoxOffset)
            myTextBox(i) = New TextBox
            Controls.Add(myTextBox(i))
            myTextBox(i).Location = New Point(100, y0 + i * 30)
            i += 1
        Loop While i <= 1

        myButton = New Button
        Controls.Add(myButton)
        AddHandler myButton.Click, AddressOf myButtonClick
        myButton.Width = 75
        Dim x0 As Integer
        y0 = myLabel(1).Bottom + 10
        ' Centres the button: (300 - 75) / 2 = 112.5, which CInt rounds to even, giving 112.
        x0 = CInt(Width / 2 - myButton.Width / 2)
        myButton.Location = New Point(x0, y0)

        myLabel(0).Text = "Password"
        myLabel(1).Text = "Confirm"
        myButton.Text = "OK"

    End Sub

    Private Sub myButtonClick(ByVal sender As Object, ByVal e As EventArgs)
        Dim s1 As String = myTextBox(0).Text
        Dim s2 As String = myTextBox(1).Text
        If s1 = s2 Then
            ' For example, "abc" gains five trailing spaces, "abcdefghij" becomes "abcdefgh", and
            ' a blank entry becomes eight spaces.
            If s1.Length > 8 Then
                s1 = Mid$(s1, 1, 8)
            End If
            s1 += Space(8 - s1.Length)
            ' Unicode is UTF-16 little-endian, so the eight characters become 16 bytes.
            engineData.basicModePassword = System.Text.Encoding.Unicode.GetBytes(s1)
            frmEthernet.WriteSetupBlock()
            basicModeFlag = True
            Close()
        Else
            frmMain.myMsgBox("Passwords not the same!", myMsgBoxType.Ok)
        End If
    End Sub

    ''' <summary>
    ''' Runs on every activation, so the flag stays False while this dialog is in use.
    ''' </summary>
    Private Sub frmPassword1_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        basicModeFlag = False
    End Sub
End Class
