''' <summary>
''' Presents a window of ECU maintenance commands: EEPROM reset, input/output reset, data
''' acquisition dump and format, reboot and FRAM erase, each sent through frmEthernet. The Load
''' handler closes frmMain's other windows, lays out the controls and enables them from
''' passwordValidFlag, monitorModeFlag and superUserFlag. Disposing the form calls
''' frmMain.SetupAllWindows to bring those windows back. dataAcquisitionDump writes the acquisition
''' directory and then pages 0 to 32767 to a text file in iniDirectory, pausing frmMain.Timer1 and
''' calling Application.DoEvents so the progress label keeps updating. The EEPROM reset and reboot
''' commands set ecuOnline to False and refresh the status bar.
''' </summary>
Public Class frmReset

    ''' <summary>
    ''' Cleared at the start of each dump and tested before every page read; once it is True the
    ''' loop stops and the dump is reported as cancelled.
    ''' </summary>
    Private cancelFlag As Boolean

    Private Sub frmReset_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed

        ' Pairs with CloseAllWindows in Load, so the windows closed when this form opened are set
        ' up again when it goes away.
        frmMain.SetupAllWindows()

    End Sub
    Private Sub frmReset_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim x, y As Integer

        Me.ClientSize = New Drawing.Point(700, 450)
        Me.Text = "ECU Diagnostics/Reset"

        ' Centres the form horizontally over frmMain and places it 50 pixels below the main form's
        ' non-client area (title bar and borders); e.g. main Left 100 and Width 1000 with this
        ' form 700 wide gives x = 100 + 150 = 250.
        x = frmMain.Left + (frmMain.Width - Me.Width) / 2
        y = frmMain.Top + (frmMain.Height - frmMain.ClientRectangle.Height) + 50
        Me.Left = x
        Me.Top = y

        frmMain.CloseAllWindows()

        Button1.Text = "Reset EEprom:"
        Button2.Text = "Reset Inputs/Outputs:"
        Button3.Text = "Dump Data Acquisition:"
        Button4.Text = "Reboot ECU:"
        Button5.Text = "Format Data Acquisiton:"
        Button6.Text = "Reset FRAM"

        Button1.AutoSize = True
        Button2.AutoSize = True
        Button3.AutoSize = True
        Button4.AutoSize = True
        Button5.AutoSize = True
        Button6.AutoSize = True

        Button1.TextAlign = Drawing.ContentAlignment.MiddleCenter
        Button2.TextAlign = Drawing.ContentAlignment.MiddleCenter
        Button3.TextAlign = Drawing.ContentAlignment.MiddleCenter
        Button4.TextAlign = Drawing.ContentAlignment.MiddleCenter
        Button5.TextAlign = Drawing.ContentAlignment.MiddleCenter
        Button6.TextAlign = Drawing.ContentAlignment.MiddleCenter

        ' Button2's width becomes the common width, so the button column lines up.
        Button1.Width = Button2.Width
        Button3.Width = Button2.Width
        Button4.Width = Button2.Width
        Button5.Width = Button2.Width
        Button6.Width = Button2.Width

        WarningLabel.Font = New Drawing.Font("Arial", fontSize10, FontStyle.Bold)
        WarningLabel.Text = "Warning:" & vbCrLf

        ' Values 2 and 1 each get their own wording; every other value falls to the default text.
        Select Case monitorModeFlag
            Case 2
                WarningLabel.Text = WarningLabel.Text & "  Only use this a directed by Fenmedor"
            Case 1
                WarningLabel.Text = WarningLabel.Text & "  Only use this a directed by Prinerel"
            Case Else

                WarningLabel.Text = WarningLabel.Text & "  Only use this a directed by Fabrikam Controls"

        End Select

        WarningLabel.Text = WarningLabel.Text & " or one of their representatives!"

        WarningLabel.Location = New Drawing.Point(10, 10)
        WarningLabel.AutoSize = True

        Label1.Text = "This will erase all configuration data and reset the ECU to a factory state."
        Label3.Text = "This will create a Data Acquisition Dump Flle. It takes about 5 min."
        Label2.Text = "This will reset all the Digital Inputs, Digital Outputs and Analog Inputs."
        Label4.Text = "This will restart the ECU. Please save all data before you do this!"
        Label5.Text = "This will attempt erase all the data."
        Label6.Text = "This will set FRAM to 0."

        ' Rows sit 50 pixels apart from y = 100; Button5 takes the row before Button4, so Format
        ' comes before Reboot, and the labels below follow the same order.
        Button1.Location = New Drawing.Point(10, 100)
        Button2.Location = New Drawing.Point(10, 150)
        Button3.Location = New Drawing.Point(10, 200)
        Button5.Location = New Drawing.Point(10, 250)
        Button4.Location = New Drawing.Point(10, 300)
        Button6.Location = New Drawing.Point(10, 350)

        ' All buttons start at x = 10 with the same width, so Button3.Right marks the right edge
        ' of the whole column; labels start 10 pixels past it, shifted down by
        ' LabelToTextBoxOffset.
        x = Button3.Right
        Label1.Location = New Drawing.Point(x + 10, 100 + LabelToTextBoxOffset)
        Label2.Location = New Drawing.Point(x + 10, 150 + LabelToTextBoxOffset)
        Label3.Location = New Drawing.Point(x + 10, 200 + LabelToTextBoxOffset)
        Label5.Location = New Drawing.Point(x + 10, 250 + LabelToTextBoxOffset)
        Label4.Location = New Drawing.Point(x + 10, 300 + LabelToTextBoxOffset)
        Label6.Location = New Drawing.Point(x + 10, 350 + LabelToTextBoxOffset)

        ' Button4 is always enabled; Button1 follows the password only when monitorModeFlag is 3,
        ' otherwise it keeps its designer state.
        Button2.Enabled = passwordValidFlag
        Button3.Enabled = passwordValidFlag
        Button5.Enabled = passwordValidFlag
        If monitorModeFlag = 3 Then
            Button1.Enabled = passwordValidFlag
            Label1.Enabled = passwordValidFlag
        End If

        Label2.Enabled = passwordValidFlag
        Label3.Enabled = passwordValidFlag
        Label5.Enabled = passwordValidFlag

        ' The FRAM row is shown only for a superuser; the status label then moves to y = 400,
        ' otherwise it takes the freed slot at 350.
        If superUserFlag Then
            Label6.Visible = True
            Button6.Visible = True

            dumpLabel.Location = New Drawing.Point(10, 400)
        Else
            Label6.Visible = False
            Button6.Visible = False

            dumpLabel.Location = New Drawing.Point(10, 350)
        End If

        dumpLabel.Text = ""

    End Sub
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click

        dumpLabel.Text = ""

        If ecuOnline Then
            dataAcquisitionDump()
        Else
            frmMain.myMsgBox("ECU must be online!", myMsgBoxType.Ok)
        End If

    End Sub
    ''' <summary>
    ''' Overwrites dataAcqDump.txt with the directory table, a blank line, then one line per page:
    ''' page number, an optional retry count and 128 word values.
    ''' </summary>
    Public Sub dataAcquisitionDump()

        Dim dumpError As Boolean

        cancelFlag = False

        Dim fname As String
        fname = iniDirectory + "dataAcqDump.txt"

        frmMain.Cursor = Cursors.WaitCursor

        Dim StrData As String

        Using sw As New IO.StreamWriter(fname)

            Dim readOk As Boolean
            readOk = frmEthernet.ReadDataAcqDirectory()

            ' Subtracting 15 keeps index + 15 inside the array; e.g. UBound 260 gives row starts 0
            ' to 240, so elements 256 to 260 are not written.
            Dim dir16BitMinus1 As Integer = UBound(dataAcquisitionDirectory, 1) - 15
            For index = 0 To dir16BitMinus1 Step 16

                StrData = ""
                For index2 = index To index + 15
                    StrData = StrData & pad(dataAcquisitionDirectory(index2).ToString("F0"), 6)
                Next

                sw.WriteLine(StrData)

            Next

            Dim pageCount As UShort = 0
            Dim endPageNum As UShort = 32767

            ' Disabled so its ticks do not run during the DoEvents calls in the loop; it is
            ' re-enabled after the result is shown.
            frmMain.Timer1.Enabled = False

            StrData = ""
            sw.WriteLine(StrData)

            Dim page As UShort
            Dim endDump As Boolean
            Dim errorCount As UShort

            page = 0
            endDump = False
            errorCount = 0

            Application.DoEvents()
            dumpLabel.Visible = True

            ' Ends after page 32767 is read, after too many failed reads, or on cancel.
            Do Until endDump Or dumpError Or cancelFlag

                dumpLabel.Text = " Page " & page.ToString("F0") & " of " & endPageNum.ToString("F0")

                ' The low byte of errorCount goes with the request, so a retry carries its attempt
                ' number and a first try sends 0.
                readOk = frmEthernet.ReadDataAcqPage(page, LowByteUI(errorCount))

                If readOk Then

                    If errorCount > 0 Then
                        StrData = pad(page.ToString("F0"), 6) + "ErrorCount " + pad(errorCount.ToString("F0"), 6)
                    Else
                        StrData = pad(page.ToString("F0"), 6)
                    End If

                    Dim index As Integer
                    Dim index2 As Integer

                    ' The 256 page bytes become 128 big-endian 16-bit words: the even-index byte
                    ' times 256 plus the next byte, e.g. 1 and 44 give 300, each padded to width
                    ' 7.
                    For index = 0 To 255 Step 16
                        For index2 = index To index + 15 Step 2

                            StrData = StrData & pad(Format(dataAcquisitionPage(index2) * 256 + dataAcquisitionPage(index2 + 1), "F0"), 7)

                        Next

                    Next

                    sw.WriteLine(StrData)

                    ' A page whose first four bytes are zero is followed by a PageBreak marker
                    ' line.
                    If dataAcquisitionPage(0) = 0 And dataAcquisitionPage(1) = 0 And dataAcquisitionPage(1) = 0 And dataAcquisitionPage(2) = 0 And dataAcquisitionPage(3) = 0 Then

                        sw.WriteLine("PageBreak")

                    End If

                    page += 1
                    errorCount = 0

                    ' Reading page 32767 raises page to 32768, which ends the loop, so 32768 pages
                    ' are dumped in total.
                    If page = endPageNum + 1 Then endDump = True

                Else
                    Debug.Print("error Count " & errorCount & " page " & page)

                    ' A failed read retries the same page; the count resets after a success, and
                    ' the ninth consecutive failure on one page stops the dump with an error.
                    errorCount += 1

                    If errorCount > 8 Then
                        page += 1
                        errorCount = 0
                        dumpError = True
                    End If


                End If

                ' Lets the form repaint the progress label and handle input between pages.
                Application.DoEvents()
            Loop

            sw.Close()

        End Using

        frmMain.Cursor = Cursors.Default

        ' Error takes precedence over cancel, and cancel over done; every outcome shows the file
        ' path and plays the same sound.
        If dumpError Then
            StrData = "Data Acquisition Dump - Error!" + vbCrLf + "File: " + fname
            dumpLabel.Text = StrData
            System.Media.SystemSounds.Asterisk.Play()
        ElseIf cancelFlag Then
            StrData = "Data Acquisition Dump - Cancled!" + vbCrLf + "File: " + fname
            dumpLabel.Text = StrData
            System.Media.SystemSounds.Asterisk.Play()
        Else
            StrData = "Data Acquisition Dump - Done!" + vbCrLf + "File: " + fname
            dumpLabel.Text = StrData
            System.Media.SystemSounds.Asterisk.Play()
        End If

        frmMain.Timer1.Enabled = True

    End Sub
    ''' <summary>
    ''' Unlike the other commands, this one has no ecuOnline check; after sending, the ECU is marked
    ''' offline whether or not the reset succeeded.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        Dim answer As myMsgBoxAnswer

        answer = frmMain.myMsgBox("Be sure to save your tuning file to the PC before continuing." & vbCrLf & "Proceed with Reset EEprom?", myMsgBoxType.YesNo)

        If answer = myMsgBoxAnswer.Yes Then
            Dim returnValue As Boolean
            dumpLabel.Text = "Resetting eeprom - Please Wait"
            returnValue = frmEthernet.sendResetEeprom()
            ecuOnline = False
            frmMain.UpdateStatusBar()
            If returnValue Then
                dumpLabel.Text = "Reset eeprom done!"
            Else
                dumpLabel.Text = "Reset eeprom error!"
            End If

        Else
            dumpLabel.Text = "Command aborted!"
        End If

    End Sub
    ''' <summary>
    ''' The success text is shown after resetInsAndOuts without checking any result from it.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click

        Dim answer As myMsgBoxAnswer

        If ecuOnline Then
            answer = frmMain.myMsgBox("Be sure to save your tuning file to the PC before continuing." & vbCrLf & "Proceed with Reset Inputs/Outputs?", myMsgBoxType.YesNo)
            If answer = myMsgBoxAnswer.Yes Then
                resetInsAndOuts()
                dumpLabel.Text = "Digital Inputs, Digital Outputs and Analog Inputs Reset!"
            Else
                dumpLabel.Text = "Command aborted!"
            End If

        Else
            frmMain.myMsgBox("ECU must be online!", myMsgBoxType.Ok)
        End If

    End Sub
    ''' <summary>
    ''' The reboot result is not checked, and the ECU is marked offline straight after the request.
    ''' </summary>
    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click

        If ecuOnline Then
            Call frmEthernet.SendReboot()
            ecuOnline = False
            frmMain.UpdateStatusBar()
        Else
            frmMain.myMsgBox("ECU must be online!", myMsgBoxType.Ok)
        End If

    End Sub
    ''' <summary>
    ''' On success the format continues on the ECU, so the user is sent to the Data Acquisition
    ''' window to follow it.
    ''' </summary>
    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click

        Dim answer As myMsgBoxAnswer
        Dim returnValue As Boolean

        If ecuOnline Then
            answer = frmMain.myMsgBox("Are you sure you want to format? All data will be erased.", myMsgBoxType.YesNo)
            If answer = myMsgBoxAnswer.Yes Then
                returnValue = frmEthernet.DataAcqBulkErase()
                If returnValue Then
                    dumpLabel.Text = "Please Open the Data Acquisition Window and wait for format"
                Else
                    dumpLabel.Text = "Format error!"
                End If
            Else
                dumpLabel.Text = "Command aborted!"
            End If
        Else
            frmMain.myMsgBox("ECU must be online!", myMsgBoxType.Ok)
        End If

    End Sub
    ''' <summary>
    ''' Sends the erase with no confirmation prompt and no ecuOnline check; both outcomes ask the
    ''' user to cycle the power.
    ''' </summary>
    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click

        Dim x As Boolean

        x = frmEthernet.sendEraseFram
        If x Then
            frmMain.myMsgBox("OK - Please cycle the power", myMsgBoxType.Ok)
        Else
            frmMain.myMsgBox("Error - Please cycle the power", myMsgBoxType.Ok)
        End If
    End Sub
End Class
