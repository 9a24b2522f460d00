''' <summary>
''' Works as a message box whose buttons and answers depend on myMessageType, so myMessageString and
''' myMessageType must be set before the form loads. On load it captions up to three buttons for the
''' type, measures the message to size the client area, centers itself over frmMain and lays the
''' buttons out along the bottom. Each button click turns the type into a myMsgBoxAnswer, stores it
''' in myMessageAnswer and closes the form, where it stays readable after closing.
''' </summary>
Public Class frmMsg

    Public myMessageString As String
    Public myMessageType As myMsgBoxType
    Public myMessageAnswer As myMsgBoxAnswer

    ''' <summary>
    ''' Button1 means Networked for FindEcu; for every other type, including the single OK button of
    ''' Ok and Critical, it records Yes.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        If myMessageType = myMsgBoxType.FindEcu Then
            myMessageAnswer = myMsgBoxAnswer.Networked
        Else
            myMessageAnswer = myMsgBoxAnswer.Yes
        End If
        Me.Close()
    End Sub

    ''' <summary>
    ''' Button2 is only shown for YesNo, FindEcu and YesNoCancel; it records Direct for FindEcu and
    ''' No otherwise.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        If myMessageType = myMsgBoxType.FindEcu Then
            myMessageAnswer = myMsgBoxAnswer.Direct
        Else
            myMessageAnswer = myMsgBoxAnswer.No
        End If
        Me.Close()
    End Sub

    ''' <summary>
    ''' Button3's caption is No under FindEcu, so any type other than YesNoCancel records No here.
    ''' </summary>
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        If myMessageType = myMsgBoxType.YesNoCancel Then
            myMessageAnswer = myMsgBoxAnswer.Cancel
        Else
            myMessageAnswer = myMsgBoxAnswer.No
        End If
        Me.Close()
    End Sub

    Private Sub frmMsg_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim totalWidth As Integer
        Dim stringSize As SizeF
        Dim g As Graphics = Me.CreateGraphics()
        Dim spacing As Integer
        Dim displayWindowSize As Point
        Dim x, y As Single
        Dim buttonSpacer As Integer
        Dim screenX As Integer
        Dim screenY As Integer

        ' Captions are cleared first so that a type matched by none of the checks below leaves
        ' every button blank.
        Button1.Text = ""
        Button2.Text = ""
        Button3.Text = ""
        If myMessageType = myMsgBoxType.Critical Then
            Button1.Text = "OK"
        End If
        If myMessageType = myMsgBoxType.Ok Then
            Button1.Text = "OK"
        End If
        If myMessageType = myMsgBoxType.YesNo Then
            Button1.Text = "Yes"
            Button2.Text = "No"
        End If
        If myMessageType = myMsgBoxType.FindEcu Then
            Button1.Text = "Networked"
            Button2.Text = "Direct"
            Button3.Text = "No"
        End If
        If myMessageType = myMsgBoxType.YesNoCancel Then
            Button1.Text = "Yes"
            Button2.Text = "No"
            Button3.Text = "Cancel"
        End If
        Label1.Font = System.Drawing.SystemFonts.MessageBoxFont
        Label1.Text = myMessageString
        ' Measuring with the label's own font keeps the width check below consistent with what the
        ' label actually draws.
        stringSize = g.MeasureString(myMessageString, Label1.Font)
        g.Dispose()
        spacing = 20                                        'Space between the message in the buttons
        buttonSpacer = 10                                   'Space between buttons
        ' Three-button layouts reserve two gaps between buttons, two-button layouts one; both add
        ' a 20 pixel margin on each side, and the extra 50 in height leaves room for the button
        ' row placed 35 pixels above the bottom.
        If myMessageType = myMsgBoxType.FindEcu Or myMessageType = myMsgBoxType.YesNoCancel Then
            displayWindowSize = New Point(Button1.Width + Button2.Width + Button3.Width + 2 * spacing + 2 * buttonSpacer, Label1.Height + 50)
        Else
            displayWindowSize = New Point(Button1.Width + Button2.Width + 2 * spacing + buttonSpacer, Label1.Height + 50)
        End If
        ' When the text is wider than the button row, the window grows to text width plus 20 and
        ' the left margin grows by half the difference; e.g. a row width of 200 and a text width
        ' of 300 give spacing 20 + 120 / 2 = 80 and a width of 320, so two 75 pixel buttons end at
        ' 240 and leave 80 on the right.
        If displayWindowSize.X < stringSize.Width Then
            spacing = spacing + ((stringSize.Width - displayWindowSize.X + 20) / 2)
            displayWindowSize.X = stringSize.Width + 20
        End If
        Me.ClientSize = displayWindowSize

        ' Restoring a minimized main form gives it real bounds to center on.
        If frmMain.WindowState = FormWindowState.Minimized Then
            frmMain.WindowState = FormWindowState.Normal
        End If

        x = frmMain.Left + (frmMain.ClientRectangle.Width / 2) - (Me.Width / 2)
        y = frmMain.Top + (frmMain.ClientRectangle.Height / 2) - (Me.Height / 2)

        Me.Text = frmGlobal.msgBoxTitle
        Me.Location = New Point(x, y)
        ' Client width is already final here, so the label is centered horizontally 10 pixels from
        ' the top.
        Label1.Location = New Point((Me.ClientRectangle.Width / 2) - (Label1.Width / 2), 10)
        'place the buttons over the screen
        If myMessageType = myMsgBoxType.Critical Then
            System.Media.SystemSounds.Asterisk.Play()
            ' Single-button types center Button1 and hide the other two.
            Button1.Location = New Point((Me.ClientRectangle.Width / 2) - (Button1.Width / 2), Me.ClientRectangle.Height - 35)
            Button2.Visible = False
            Button3.Visible = False
        End If
        If myMessageType = myMsgBoxType.Ok Then
            Button1.Location = New Point((Me.ClientRectangle.Width / 2) - (Button1.Width / 2), Me.ClientRectangle.Height - 35)
            Button2.Visible = False
            Button3.Visible = False
        End If
        If myMessageType = myMsgBoxType.YesNo Then
            Button2.Visible = True
            Button1.Location = New Point(spacing, Me.ClientRectangle.Height - 35)
            Button2.Location = New Point(Button1.Right + buttonSpacer, Me.ClientRectangle.Height - 35)
            Button3.Visible = False
        End If
        If myMessageType = myMsgBoxType.FindEcu Then
            Button1.Location = New Point(spacing, Me.ClientRectangle.Height - 35)
            Button2.Location = New Point(Button1.Right + buttonSpacer, Me.ClientRectangle.Height - 35)
            Button3.Location = New Point(Button2.Right + buttonSpacer, Me.ClientRectangle.Height - 35)
        End If
        If myMessageType = myMsgBoxType.YesNoCancel Then
            Button1.Location = New Point(spacing, Me.ClientRectangle.Height - 35)
            Button2.Location = New Point(Button1.Right + buttonSpacer, Me.ClientRectangle.Height - 35)
            Button3.Location = New Point(Button2.Right + buttonSpacer, Me.ClientRectangle.Height - 35)
        End If
        Me.Visible = True

    End Sub
End Class
