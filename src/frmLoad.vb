''' <summary>
''' Drives firmware uploads over UDP from a window that logs every step into TextBox1. A chosen .peb
''' file is first checked by verifyFileType. Button1 then takes the P1 path: FindEcu, an optional
''' boot-sector erase and re-probe, EraseFlash, WriteFlashSetup, ReadBinaryFile, then SendReboot.
''' Button2 takes the P2 path: FindEcu must report P1 in ECU mode, then SendP2Hello, an optional
''' SendP2EraseBootSector with retried hellos, SendP2EraseFlash and P2LoadCode. Every request is a
''' short datagram tagged with "PE" plus two ASCII bytes, and replies are judged on their length and
''' the status bytes at offsets 4 and 5. The P1 exchanges also check a "PE" reply prefix. State
''' shared with other modules includes firmwareUpdateFileName, which verifyFileType refreshes from
''' FileTextBox and the loaders reopen, and the UDP clients with their receive timeout.
''' </summary>
Public Class frmLoad
    Dim windowNumber As Integer

    ''' <summary>
    ''' Public. FindEcu and EraseFlash clear it at the start of each probe or erase.
    ''' </summary>
    Public bootLoaderFoundFlag As Boolean
    Public ecuFoundFlag As Boolean

    ''' <summary>
    ''' Results of FindEcu: P1 answering from its boot loader, P1 answering from its running
    ''' firmware, or no usable reply.
    ''' </summary>
    Private Const MODE_BOOT_P1 As Integer = 1
    Private Const MODE_ECU_P1 As Integer = 2
    Private Const MODE_NOT_FOUND As Integer = 3

    ''' <summary>
    ''' Results of verifyFileType. Both upload buttons proceed only on FILE_OK unless superUserFlag
    ''' is set.
    ''' </summary>
    Private Const FILE_NOT_FOUND As Integer = 0
    Private Const FILE_OK As Integer = 1
    Private Const FILE_TYPE_WRONG As Integer = 2
    Private Const FILE_NOT_SELECTED As Integer = 3
    Private Const FILE_ERROR As Integer = 4

    ''' <summary>
    ''' Counts Timer1 ticks after an operation. restoreButtons resets it, and Timer1_Tick re-enables
    ''' the buttons once it passes 45.
    ''' </summary>
    Private timerCounter As Integer

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        Me.DoubleBuffered = True
        TextBox1.ReadOnly = True
        TextBox1.BackColor = FileTextBox.BackColor
        Me.DoubleBuffered = True
        ' Double buffering plus painting only in WM_PAINT reduces flicker while the log is
        ' rewritten many times during an upload.
        Me.SetStyle(ControlStyles.DoubleBuffer, True)
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
    End Sub

    ''' <summary>
    ''' Probes P1 with the 5-byte "PEh|" request and sorts the single reply into one of the MODE_
    ''' constants, appending one line to the log. A receive exception, such as the socket timeout,
    ''' is turned into the one-byte rxData buffer, so a length of 1 means no answer. Only a 16-byte
    ''' reply starting with "PEh" is decoded. Byte 3 and bytes 6 to 15 are not compared, and bytes
    ''' 4-5 carry the mode: "B1" gives MODE_BOOT_P1 and "E1" gives MODE_ECU_P1.
    ''' </summary>
    Public Function FindEcu() As Byte

        Dim readBuffer As Byte()
        Dim returnData(4) As Byte
        Dim rxData(0) As Byte
        Dim returnMode As Byte

        bootLoaderFoundFlag = False

        returnData(0) = Asc("P")
        returnData(1) = Asc("E")
        returnData(2) = Asc("h")
        returnData(3) = Asc("|")
        returnData(4) = 0

        sendingUdpClient.Send(returnData, returnData.Length)
        Try
            ' Blocks the UI thread until a datagram arrives or the socket's ReceiveTimeout
            ' expires. myIpEndPoint is filled with the sender's address.
            readBuffer = receivingUdpClient.Receive(myIpEndPoint)
        Catch
            readBuffer = rxData
        End Try

        ' Default result. Only the two recognised mode replies overwrite it.
        returnMode = MODE_NOT_FOUND
        If readBuffer.Length = 1 Then
            TextBox1.Text = TextBox1.Text & "ECU Not Found" & vbCrLf
        ElseIf readBuffer.Length = 16 Then
            If ((readBuffer(0) = Asc("P")) And (readBuffer(1) = Asc("E"))) And (readBuffer(2) = Asc("h")) Then
                If (readBuffer(4) = Asc("B")) And (readBuffer(5) = Asc("1")) Then
                    TextBox1.Text = TextBox1.Text & "BootLoad Mode" & vbCrLf
                    returnMode = MODE_BOOT_P1
                Else
                    If (readBuffer(4) = Asc("E")) And (readBuffer(5) = Asc("1")) Then
                        TextBox1.Text = TextBox1.Text & "ECU Mode" & vbCrLf
                        returnMode = MODE_ECU_P1
                    Else
                        TextBox1.Text = TextBox1.Text & "Invalid Response" & vbCrLf
                    End If
                End If
            Else
                TextBox1.Text = TextBox1.Text & "Incorrect Message Data" & vbCrLf
            End If
        Else
            TextBox1.Text = TextBox1.Text & "Incorrect Message Length" & vbCrLf
        End If
        FindEcu = returnMode
    End Function

    ''' <summary>
    ''' Disables both upload buttons for the length of an operation. They come back only through
    ''' restoreButtons and Timer1_Tick, never directly.
    ''' </summary>
    Public Sub hideButtons()
        Button1.Enabled = False
        Button2.Enabled = False
    End Sub

    ''' <summary>
    ''' Instead of enabling the buttons at once, starts a 100 ms timer with the counter at 0. The
    ''' buttons return on the 46th tick, about 4.6 seconds later.
    ''' </summary>
    Public Sub restoreButtons()
        Timer1.Interval = 100
        timerCounter = 0
        Timer1.Enabled = True
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        timerCounter = timerCounter + 1
        ' Strictly greater than 45, so 46 ticks of 100 ms are needed.
        If timerCounter > 45 Then
            Timer1.Enabled = False
            Button1.Enabled = True
            Button2.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Uploads the P2 image. P2 is reached only when FindEcu reports P1 running in ECU mode; if P1
    ''' is in its boot loader the user is told to load P1 first. SendP2Hello then picks the route. A
    ''' reply of 1 means P2 is in its boot loader, so it goes straight to erase and load. A reply of
    ''' 2 means it is running its firmware, so its boot sector is erased and the code polls for a
    ''' hello of 1 before erasing and loading.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Dim fileType As Byte
        Dim ecuMode As Byte
        Dim eraseFlag As Boolean

        fileType = verifyFileType()

        ' The file type result is ignored when superUserFlag is set. The P2 loader still requires
        ' the "PE " header through checkBinaryFile.
        If (fileType = FILE_OK) Or superUserFlag Then
            frmMain.CheckDataChanged()
            dataChangedFlag = False
            hideButtons()

            ' verifyFileType has just copied FileTextBox's text here. A blank or single-space name
            ' counts as no file.
            If (firmwareUpdateFileName <> "") And (firmwareUpdateFileName <> " ") Then
                TextBox1.Text = "Searching for ECU" & vbCrLf
                ' Lets the log repaint before the blocking UDP receive inside FindEcu.
                Application.DoEvents()

                ' Marks the ECU offline and refreshes the status bar before probing. The P2 calls
                ' below raise overRideEcuOnlineFlag around each SendUdpData.
                ecuOnline = False
                frmMain.UpdateStatusBar()
                ecuMode = FindEcu

                If ecuMode = MODE_ECU_P1 Then
                    Dim p2Mode As Integer
                    ' Returns 0 for no reply or an unrecognised one, 1 for "B2" and 2 for "E2".
                    p2Mode = SendP2Hello()

                    Select Case p2Mode
                        Case 1
                            TextBox1.Text = TextBox1.Text & "Bootload Mode (P2)" & vbCrLf
                            TextBox1.Text = TextBox1.Text & "Erase Flash (P2)" & vbCrLf
                            eraseFlag = SendP2EraseFlash()
                            If eraseFlag Then
                                P2LoadCode()
                            Else
                                TextBox1.Text = TextBox1.Text & vbCrLf & "Upload Fail! (13) " & vbCrLf
                            End If

                        Case 2
                            TextBox1.Text = TextBox1.Text & "ECU Mode (P2) " & vbCrLf
                            ' Whatever the erase returns, the flow continues to the hello polling
                            ' below; only the hello replies decide what happens next.
                            p2Mode = SendP2EraseBootSector()
                            TextBox1.Text = TextBox1.Text & "Waiting for P2 " & vbCrLf
                            frmMain.Delay(1)
                            Dim loopCounter As Byte
                            loopCounter = 0
                            p2Mode = SendP2Hello()
                            ' Retries while P2 stays silent, at most five more times after the
                            ' first post-erase hello, each after frmMain.Delay(1). A reply of 2
                            ' also ends the loop and leads to failure (10).
                            While (p2Mode = 0) And (loopCounter < 5)
                                TextBox1.Text = TextBox1.Text & "Waiting for P2 " & vbCrLf
                                frmMain.Delay(1)
                                p2Mode = SendP2Hello()
                                loopCounter = CByte(loopCounter + 1)
                            End While

                            If p2Mode = 1 Then
                                TextBox1.Text = TextBox1.Text & "Bootload Mode (P2)" & vbCrLf
                                TextBox1.Text = TextBox1.Text & "Erase Flash (P2)" & vbCrLf
                                eraseFlag = SendP2EraseFlash()
                                If eraseFlag Then
                                    P2LoadCode()
                                Else
                                    TextBox1.Text = TextBox1.Text & vbCrLf & "Upload Fail! (12) " & vbCrLf
                                End If
                            Else
                                TextBox1.Text = TextBox1.Text & vbCrLf & "Upload Fail! (10) " & vbCrLf
                            End If

                        Case Else
                            TextBox1.Text = TextBox1.Text & vbCrLf & "Upload Fail! (11) " & vbCrLf

                    End Select
                End If

                ' A P1 boot-loader reply ends the P2 path with a message. MODE_NOT_FOUND ends it
                ' with only the log line FindEcu wrote.
                If ecuMode = MODE_BOOT_P1 Then
                    frmMain.myMsgBox("P1 code Must be loaded first", myMsgBoxType.Critical)
                End If
            Else
                frmMain.myMsgBox("Please select a file!", myMsgBoxType.Critical)
            End If
            ' Reached after success, failure or an empty file name alike, so the buttons come back
            ' after the timer delay.
            restoreButtons()
        Else
            ' Only FILE_TYPE_WRONG needs a message here. verifyFileType has already shown one for
            ' a read exception or a missing name, and a short file or wrong header stays silent.
            Select Case fileType
                Case FILE_NOT_FOUND
                Case FILE_NOT_SELECTED
                Case FILE_TYPE_WRONG
                    frmMain.myMsgBox("The file selected is for a differnet ECU!", myMsgBoxType.Critical)
                Case FILE_OK
                Case FILE_ERROR
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Copies FileTextBox's text into firmwareUpdateFileName, which the loaders reopen later, then
    ''' reads the whole file and classifies it. A file qualifies only when it is at least 102 bytes
    ''' long (UBound above 100) and starts with "PE ". It also needs the marker pair for the current
    ''' processor setup: "V3" at offsets 31 and 70 for dual processor, or "V3" at 31 and "NA" at 70
    ''' for single processor.
    ''' </summary>
    Private Function verifyFileType() As Byte
        Dim filename As String
        Dim binaryFileBuffer() As Byte
        Dim returnValue As Byte

        ' Kept when the file is too short or lacks the "PE " header.
        returnValue = FILE_ERROR

        firmwareUpdateFileName = FileTextBox.Text

        If (firmwareUpdateFileName <> "") And (firmwareUpdateFileName <> " ") Then
            filename = firmwareUpdateFileName

            Dim FI As New System.IO.FileInfo(filename)
            Try
                Using binReader As New IO.BinaryReader(FI.OpenRead())
                    ' The whole file is held in memory. A length beyond Integer range makes CInt
                    ' throw, and the Catch turns that into FILE_ERROR.
                    binaryFileBuffer = binReader.ReadBytes(CInt(FI.Length))
                End Using
            Catch ex As Exception
                frmMain.myMsgBox("File Error!" & vbCrLf & vbCrLf & ex.Message, myMsgBoxType.Critical)
                ' A two-element placeholder keeps the length check below valid. Its UBound of 1
                ' fails that check, so the result stays FILE_ERROR.
                ReDim binaryFileBuffer(1)
                binaryFileBuffer(1) = 0
                returnValue = FILE_ERROR
            End Try

            ' Guards the fixed offsets up to 71 read below and the records that the loaders start
            ' reading at offset 100.
            If UBound(binaryFileBuffer) > 100 Then
                If ((binaryFileBuffer(0) = Asc("P")) And (binaryFileBuffer(1) = Asc("E"))) And (binaryFileBuffer(2) = Asc(" ")) Then
                    'files have VV3 at locaton 31 and 70 for dual processor
                    'files have VV3 at locaton 31 and ****A for single processor
                    If singleProcessorFlag = False Then
                        If ((binaryFileBuffer(31) = Asc("V")) And (binaryFileBuffer(32) = Asc("3"))) And ((binaryFileBuffer(70) = Asc("V")) And (binaryFileBuffer(71) = Asc("3"))) Then
                            returnValue = FILE_OK
                        Else
                            returnValue = FILE_TYPE_WRONG
                        End If
                    Else
                        If ((binaryFileBuffer(31) = Asc("V")) And (binaryFileBuffer(32) = Asc("3"))) And ((binaryFileBuffer(70) = Asc("N")) And (binaryFileBuffer(71) = Asc("A"))) Then
                            returnValue = FILE_OK
                        Else
                            returnValue = FILE_TYPE_WRONG
                        End If
                    End If
                Else
                    returnValue = FILE_ERROR
                End If
            End If
        Else
            frmMain.myMsgBox("Please select a file!", myMsgBoxType.Critical)
            returnValue = FILE_NOT_SELECTED
        End If

        verifyFileType = returnValue
    End Function

    ''' <summary>
    ''' Uploads the P1 image, or the only image when the P2 button is hidden. After confirmation it
    ''' probes P1. If P1 is running its firmware, an erase-boot-sector packet is sent; after 21
    ''' progress dots with frmMain.Delay(2) between them, P1 is probed again. The upload runs only
    ''' when the probe reports MODE_BOOT_P1, and SendReboot follows only a successful UpLoadCode.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        Dim fileType As Byte
        Dim ecuMode As Byte
        Dim answer As myMsgBoxAnswer
        Dim x As Integer
        Dim loadCode As Boolean

        fileType = verifyFileType()

        If (fileType = FILE_OK) Or superUserFlag Then
            ' The warning is shown even under superUserFlag, and its answer decides everything
            ' below.
            answer = frmMain.myMsgBox("All tuning data will be erased! Be sure to save your tuning file to the PC before continuing." & vbCrLf & "Proceed with Update?", myMsgBoxType.YesNo)
            ' Cleared whether the user answers Yes or No.
            dataChangedFlag = False
            If answer = myMsgBoxAnswer.Yes Then
                hideButtons()

                If (firmwareUpdateFileName <> "") And (firmwareUpdateFileName <> " ") Then
                    TextBox1.Text = "Updating ECU Code" & vbCrLf
                    frmMain.Cursor = Cursors.WaitCursor
                    Application.DoEvents()

                    ecuOnline = False
                    frmMain.UpdateStatusBar()
                    ecuMode = FindEcu
                    Me.BringToFront()
                    If ecuMode = MODE_ECU_P1 Then
                        ' No reply is read for this packet. The dotted wait and the second FindEcu
                        ' show whether P1 came back in boot mode.
                        EraseBootSector()
                        TextBox1.Text = TextBox1.Text & "Wait" & vbCrLf
                        ' 0 To 20 is 21 iterations, each one dot and one frmMain.Delay(2).
                        For x = 0 To 20
                            TextBox1.AppendText(".")
                            frmMain.Delay(2)
                        Next
                        Me.BringToFront()
                        TextBox1.Text = TextBox1.Text & vbCrLf
                        TextBox1.Text = TextBox1.Text & "Find Ecu" & vbCrLf
                        ecuMode = FindEcu
                    End If

                    ' Reached either directly, when P1 was already in its boot loader, or after
                    ' the erase and re-probe above. Any other mode skips the upload, leaving only
                    ' FindEcu's log line.
                    If ecuMode = MODE_BOOT_P1 Then
                        loadCode = UpLoadCode()
                        If loadCode Then
                            ' Sent only after erase, setup and every record write were
                            ' acknowledged.
                            SendReboot()
                        End If
                    End If
                    frmMain.Cursor = Cursors.Default
                    Me.BringToFront()
                Else
                    frmMain.myMsgBox("Please select a file!", myMsgBoxType.Critical)
                End If
                restoreButtons()
            End If
        Else
            Select Case fileType
                Case FILE_NOT_FOUND
                Case FILE_NOT_SELECTED
                Case FILE_TYPE_WRONG
                    frmMain.myMsgBox("The file selected is for a differnet ECU!", myMsgBoxType.Critical)
                Case FILE_OK
                Case FILE_ERROR
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Opens the dialog in the last .peb directory with the current name preselected, and remembers
    ''' both on OK. FileTextBox is refreshed on cancel too, which puts the stored name back over
    ''' anything typed there.
    ''' </summary>
    Private Sub BrowseButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BrowseButton.Click
        Dim filename As String

        OpenFileDialog1.InitialDirectory = directoryForPeb
        OpenFileDialog1.FileName = firmwareUpdateFileName
        OpenFileDialog1.Filter = "peb (*.peb)|*.peb| All Files (*.*)|*.*"

        If OpenFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            filename = OpenFileDialog1.FileName
            directoryForPeb = System.IO.Path.GetDirectoryName(filename)
            firmwareUpdateFileName = filename
        End If
        FileTextBox.Text = firmwareUpdateFileName
    End Sub

    ''' <summary>
    ''' Paired with frmLoad_Load, which sets the flag when the form opens.
    ''' </summary>
    Private Sub frmLoad_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ecuUpdateCodeFlag = False
    End Sub

    ''' <summary>
    ''' Marks an update in progress and closes frmMain's other windows. It then lays out the
    ''' controls by hand: the client area is 710 by 650, centred horizontally on frmMain and 50
    ''' pixels below its top.
    ''' </summary>
    Private Sub frmLoad_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ecuUpdateCodeFlag = True
        frmMain.CloseAllWindows()

        Dim xAdjust As Integer = 350

        FileTextBox.Text = firmwareUpdateFileName
        Me.ClientSize = New Point(360 + xAdjust, 650)
        Me.Location = New Point(CInt(frmMain.Left + (frmMain.Width - Me.Width) / 2), frmMain.Top + 50)
        Button1.Location = New Point(20, 20)
        Button1.Size = New Point(150, 23)
        Button1.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        Button1.AutoSize = True
        Button2.Location = New Point(190 + xAdjust, 20)
        Button2.Size = New Point(150, 23)
        Button2.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        Button2.AutoSize = True
        BrowseButton.Location = New Point(20, 63)
        BrowseButton.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        BrowseButton.AutoSize = True
        FileTextBox.Location = New Point(BrowseButton.Right + 10, 63)
        ' The file box stretches from just right of Browse to Button2's right edge, so it follows
        ' xAdjust.
        FileTextBox.Size = New Point(Button2.Right - FileTextBox.Left, 20)
        TextBox1.Location = New Point(20, 106)
        ' The log fills the remaining height: 650 - 120 = 530 pixels, starting at y = 106.
        TextBox1.Size = New Point(320 + xAdjust, Me.ClientRectangle.Height - 120)
        TextBox1.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        ' With singleProcessorFlag set, only the Button1 path is offered, and its caption drops
        ' the P1 suffix.
        If singleProcessorFlag Then
            Button2.Visible = False
            Button1.Text = "Update Firmware"
        Else
            Button2.Visible = True
            Button1.Text = "Update Firmware (P1)"
        End If
    End Sub

    ''' <summary>
    ''' Runs the three P1 boot-loader stages in order, each only if the previous one returned True:
    ''' EraseFlash, WriteFlashSetup, then ReadBinaryFile to send the records. Only the record stage
    ''' gets a success or failure line here; the first two log their own results.
    ''' </summary>
    Private Function UpLoadCode() As Boolean
        Dim eraseFlag As Boolean

        eraseFlag = EraseFlash()
        If eraseFlag Then
            eraseFlag = WriteFlashSetup()
        End If

        If eraseFlag Then

            eraseFlag = ReadBinaryFile()
            If eraseFlag = False Then
                TextBox1.Text = TextBox1.Text & vbCrLf & "Upload Failed! " & vbCrLf

            Else
                TextBox1.Text = TextBox1.Text & vbCrLf & "Upload Success!" & vbCrLf
            End If

        End If
        UpLoadCode = eraseFlag
    End Function

    ''' <summary>
    ''' Sends "PEe}" and waits for a 6-byte "PEe" reply whose bytes 4 and 5 are &amp;HC0 and 0. Any
    ''' other status is logged as two decimal numbers.
    ''' </summary>
    Private Function EraseFlash() As Boolean
        Dim myreturnData(4) As Byte
        Dim readBuffer() As Byte
        Dim rxData(0) As Byte
        Dim result As Boolean

        result = False
        bootLoaderFoundFlag = False

        myreturnData(0) = Asc("P")
        myreturnData(1) = Asc("E")
        myreturnData(2) = Asc("e")
        myreturnData(3) = Asc("}")
        myreturnData(4) = 0

        sendingUdpClient.Send(myreturnData, myreturnData.Length)
        ' Only this reply gets a 10000 ms ReceiveTimeout; socket receive timeouts are in
        ' milliseconds.
        receivingUdpClient.Client.ReceiveTimeout = 10000

        Try
            readBuffer = receivingUdpClient.Receive(myIpEndPoint)
        Catch
            readBuffer = rxData
        End Try

        ' Restored after the Try, so it runs whether the reply arrived or timed out. Later
        ' receives use ethernetTimeOutValue again.
        receivingUdpClient.Client.ReceiveTimeout = ethernetTimeOutValue

        If readBuffer.Length = 1 Then
            TextBox1.Text = TextBox1.Text & "Erase Flash: No Response" & vbCrLf

        ElseIf readBuffer.Length = 6 Then
            If (readBuffer(0) = Asc("P")) And (readBuffer(1) = Asc("E")) And (readBuffer(2) = Asc("e")) Then
                If (readBuffer(4) = (&HC0)) And (readBuffer(5) = 0) Then
                    TextBox1.Text = TextBox1.Text & "Flash Erased" & vbCrLf
                    result = True
                Else
                    TextBox1.Text = TextBox1.Text & "Flash Not Erased " & CInt(readBuffer(4)).ToString & " " & CInt(readBuffer(5)).ToString & vbCrLf
                End If
            Else
                TextBox1.Text = TextBox1.Text & "Erase Flash: Incorrect Message Data" & vbCrLf
            End If
        Else
            TextBox1.Text = TextBox1.Text & "Erase Flash: Incorrect Message Length" & vbCrLf
        End If
        EraseFlash = result
    End Function

    ''' <summary>
    ''' Sends "PEB}" and reads no reply. Button1_Click waits and probes with FindEcu to see its
    ''' effect.
    ''' </summary>
    Private Sub EraseBootSector()
        Dim myreturnData(4) As Byte

        myreturnData(0) = Asc("P")
        myreturnData(1) = Asc("E")
        myreturnData(2) = Asc("B")
        myreturnData(3) = Asc("}")
        myreturnData(4) = 0
        sendingUdpClient.Send(myreturnData, myreturnData.Length)
    End Sub

    ''' <summary>
    ''' Sends "PEw~" under the normal timeout and expects a 6-byte "PEw" reply with status &amp;HC0
    ''' and 1. The second status byte is 1 here, where EraseFlash expects 0.
    ''' </summary>
    Private Function WriteFlashSetup() As Boolean
        Dim myreturnData(4) As Byte
        Dim readBuffer() As Byte
        Dim rxData(0) As Byte
        Dim result As Boolean

        result = False

        myreturnData(0) = Asc("P")
        myreturnData(1) = Asc("E")
        myreturnData(2) = Asc("w")
        myreturnData(3) = Asc("~")
        myreturnData(4) = 0


        sendingUdpClient.Send(myreturnData, myreturnData.Length)

        Try
            readBuffer = receivingUdpClient.Receive(myIpEndPoint)
        Catch
            readBuffer = rxData
        End Try

        If readBuffer.Length = 1 Then
            TextBox1.Text = TextBox1.Text & "Write Flash Setup: No Response" & vbCrLf

        ElseIf readBuffer.Length = 6 Then
            If (readBuffer(0) = Asc("P")) And (readBuffer(1) = Asc("E")) And (readBuffer(2) = Asc("w")) Then
                If (readBuffer(4) = (&HC0)) And (readBuffer(5) = 1) Then
                    TextBox1.Text = TextBox1.Text & "Write Flash Setup" & vbCrLf
                    result = True
                Else
                    TextBox1.Text = TextBox1.Text & "Write Flash Not Setup " & CInt(readBuffer(4)).ToString & " " & CInt(readBuffer(5)).ToString & vbCrLf
                End If
            Else
                TextBox1.Text = TextBox1.Text & "Write Flash Setup: Incorrect Message Data" & vbCrLf
            End If
        Else
            TextBox1.Text = TextBox1.Text & "Write Flash Setup: Incorrect Message Length" & vbCrLf
        End If
        WriteFlashSetup = result
    End Function

    ''' <summary>
    ''' Streams the image's records to the P1 boot loader, one "PEW" datagram per record, waiting
    ''' for an acknowledgement after each. Records start at file offset 100 with three little-endian
    ''' 16-bit values: base address, length in 2-byte units, and a record length that is read but
    ''' not used. The loop stops at a record whose base address or length is 0, which is not sent;
    ''' reaching it is the only way to return True.
    ''' </summary>
    Public Function ReadBinaryFile() As Boolean
        Dim filename As String
        Dim binaryFileBuffer(100) As Byte
        Dim socketlength As UInt16
        Dim flag As Boolean
        Dim resultFlag As Integer
        Dim i As Integer
        Dim baseAddress As Integer
        Dim length As Integer
        Dim recordLength As Integer
        Dim j As Integer
        Dim returnData() As Byte
        Dim xx As Integer
        Dim noResponseData(0) As Byte

        filename = firmwareUpdateFileName
        Dim FI As New System.IO.FileInfo(filename)
        Dim FileByteArray() As Byte

        Try
            Using binReader As New IO.BinaryReader(FI.OpenRead())
                FileByteArray = binReader.ReadBytes(CInt(FI.Length))
            End Using
        Catch ex As Exception
            frmMain.myMsgBox("File Error!" & vbCrLf & vbCrLf & ex.Message, myMsgBoxType.Critical)
            ReDim FileByteArray(1)
            FileByteArray(1) = 0
        End Try

        flag = checkBinaryFile(FileByteArray)
        If flag Then
            resultFlag = 0
            binaryFileBuffer(0) = Asc("P")
            binaryFileBuffer(1) = Asc("E")
            binaryFileBuffer(2) = Asc("W")
            ' ChrW(127) supplies byte 127 as the fourth tag byte.
            binaryFileBuffer(3) = Asc((ChrW(127)))
            ' j is the file offset of the current record header.
            j = 100
            flag = False
            While Not flag
                If Not RangeInside(FileByteArray, j, 6) Then
                    TextBox1.Text = TextBox1.Text & vbCrLf & "Binary File Error"
                    resultFlag = 0
                    Exit While
                End If
                ' Little-endian: bytes 00 10 give 0 + 16*256 = &H1000.
                baseAddress = FileByteArray(j) + (CInt(FileByteArray(j + 1)) * 256)
                length = FileByteArray(j + 2) + (CInt(FileByteArray(j + 3)) * 256)
                recordLength = (FileByteArray(j + 4)) + (CInt(FileByteArray(j + 5)) * 256)
                ' The six header bytes go into packet offsets 6 to 11, ahead of the payload at 12.
                binaryFileBuffer(6) = FileByteArray(j)
                binaryFileBuffer(7) = FileByteArray(j + 1)
                binaryFileBuffer(8) = FileByteArray(j + 2)
                binaryFileBuffer(9) = FileByteArray(j + 3)
                binaryFileBuffer(10) = FileByteArray(j + 4)
                binaryFileBuffer(11) = FileByteArray(j + 5)
                ' xx is the step to the next record: six header bytes plus two bytes per length
                ' unit, so length 40 gives xx = 86.
                xx = ((length * 2) + 6)

                ' The packet buffer holds 101 bytes, so 12 + xx must not exceed 101. Length 40 (xx
                ' 86, 98 bytes) fits; length 42 (xx 90, 102) is rejected as a file error.
                If ((12 + xx) > binaryFileBuffer.Length) Or Not RangeInside(FileByteArray, j + 6, xx) Then
                    TextBox1.Text = TextBox1.Text & vbCrLf & "Binary File Error"
                    resultFlag = 0
                    Exit While
                End If

                For i = 0 To (xx - 1)
                    binaryFileBuffer(12 + i) = FileByteArray((i + j) + 6)
                Next i
                j = j + xx
                ' The end marker is detected after its bytes are copied, so it must also pass the
                ' size checks above.
                If (baseAddress = 0) Or (length = 0) Then
                    flag = True
                    resultFlag = -1
                End If

                If Not flag Then
                    TextBox1.AppendText(".")
                    Application.DoEvents()
                    ' The length field counts six bytes fewer than the datagram: socketlength = xx
                    ' + 6 while xx + 12 bytes are sent. For example, 92 goes in the header of a
                    ' 98-byte packet.
                    socketlength = CUShort(xx + 6)

                    ' Written high byte first, unlike the little-endian fields read from the file.
                    binaryFileBuffer(4) = HighByte(socketlength)
                    binaryFileBuffer(5) = LowByte(socketlength)

                    sendingUdpClient.Send(binaryFileBuffer, socketlength + CInt(6))

                    Try
                        returnData = receivingUdpClient.Receive(myIpEndPoint)
                    Catch
                        returnData = noResponseData
                    End Try

                    ' No reply ends the loop with resultFlag still 0, since only the end marker
                    ' sets it to -1.
                    If returnData.Length = 1 Then
                        TextBox1.Text = TextBox1.Text & "Write Flash: No Response" & vbCrLf
                        flag = True
                    ElseIf returnData.Length = 6 Then

                        If (returnData(0) = Asc("P")) And (returnData(1) = Asc("E")) And (returnData(2) = Asc("W")) Then
                            ' &HC0 followed by 0 is the acknowledgement. The empty branch lets the
                            ' loop go on to the next record.
                            If (returnData(4) = (&HC0)) And (returnData(5) = 0) Then
                            Else
                                TextBox1.Text = TextBox1.Text & "Write Flash: Error " & CInt(returnData(4)).ToString & " " & CInt(returnData(5)).ToString & vbCrLf
                                flag = True
                                resultFlag = 0
                            End If

                        Else
                            TextBox1.Text = TextBox1.Text & "Write Flash: Incorrect Message Data" & vbCrLf
                            flag = True
                            resultFlag = 0
                        End If

                    Else
                        TextBox1.Text = TextBox1.Text & "Write Flash: Incorrect Message Length" & vbCrLf
                        flag = True
                        resultFlag = 0

                    End If

                End If
            End While
            ' On failure, the address and length of the last record read are shown in hex to show
            ' where the transfer stopped.
            If resultFlag = 0 Then
                TextBox1.Text = TextBox1.Text & vbCrLf & "Address " & Hex(CInt(baseAddress)) & vbCrLf
                TextBox1.Text = TextBox1.Text & "Length " & Hex(CInt(length)) & vbCrLf
            End If
        Else
            TextBox1.Text = TextBox1.Text & vbCrLf & "Binary File Error"
            resultFlag = 0
        End If
        If resultFlag <> 0 Then
            ReadBinaryFile = True
        Else
            ReadBinaryFile = False
        End If
    End Function

    ''' <summary>
    ''' True when count bytes starting at offset lie inside data. The sum is widened to Long so it
    ''' cannot overflow Integer: offset 2,000,000,000 with count 200,000,000 compares as
    ''' 2,200,000,000 against the length instead of throwing.
    ''' </summary>
    Private Function RangeInside(ByVal data() As Byte, ByVal offset As Integer, ByVal count As Integer) As Boolean
        RangeInside = (offset >= 0) And (count >= 0) And ((CLng(offset) + count) <= data.Length)
    End Function

    ''' <summary>
    ''' For 300 this gives 44, and HighByte gives 1.
    ''' </summary>
    Private Function LowByte(ByVal data As UInt16) As Byte
        LowByte = CByte(data And 255) 'right mask for lower 8 bits
    End Function

    Private Function HighByte(ByVal data As UInt16) As Byte
        HighByte = CByte(data \ 256) 'right shift for upper 8 bits
    End Function

    ''' <summary>
    ''' Sends the 6-byte "PEn|" hello through SendUdpData with -1 as its second argument, raising
    ''' overRideEcuOnlineFlag only for that call. Only a 6-byte reply is decoded, from bytes 4 and 5
    ''' alone. "B2" returns 1 and "E2" returns 2; anything else, including another length, returns
    ''' 0.
    ''' </summary>
    Public Function SendP2Hello() As Byte
        Dim msgBuffer(5) As Byte
        Dim result As Byte
        Dim rxData() As Byte

        result = 0

        msgBuffer(0) = Asc("P")
        msgBuffer(1) = Asc("E")
        msgBuffer(2) = Asc("n")
        msgBuffer(3) = Asc("|") '124
        msgBuffer(4) = 0
        msgBuffer(5) = 0

        overRideEcuOnlineFlag = True
        rxData = SendUdpData(msgBuffer, -1)
        overRideEcuOnlineFlag = False
        result = 0
        If rxData.Length = 6 Then
            If (rxData(4) = Asc("B")) And (rxData(5) = Asc("2")) Then
                result = 1
            End If
            If (rxData(4) = Asc("E")) And (rxData(5) = Asc("2")) Then
                result = 2
            End If
        End If
        SendP2Hello = result
    End Function

    ''' <summary>
    ''' Sends "PEb|" and passes 10000 as the wait. It returns True only for a 6-byte reply with "B"
    ''' and 0 in bytes 4 and 5. Any other 6-byte reply raises an error box, while a reply of another
    ''' length returns False silently.
    ''' </summary>
    Public Function SendP2EraseBootSector() As Boolean

        Dim msgBuffer(5) As Byte
        Dim result As Byte
        Dim rxData() As Byte

        frmMain.Cursor = Cursors.WaitCursor
        result = 0
        msgBuffer(0) = Asc("P")
        msgBuffer(1) = Asc("E")
        msgBuffer(2) = Asc("b")
        msgBuffer(3) = Asc("|") '124
        msgBuffer(4) = 0
        msgBuffer(5) = 0
        overRideEcuOnlineFlag = True
        'Lets wait up to 10 seconds
        rxData = SendUdpData(msgBuffer, 10000)
        overRideEcuOnlineFlag = False
        result = 0
        frmMain.Cursor = Cursors.Default

        If rxData.Length = 6 Then
            If (rxData(4) = Asc("B")) And (rxData(5) = 0) Then
                result = 255
            Else
                frmMain.myMsgBox("BootSector Erase Error", myMsgBoxType.Critical)
            End If
        End If
        ' 255 converts to True and 0 to False.
        SendP2EraseBootSector = CBool(result)
    End Function

    ''' <summary>
    ''' The same exchange as SendP2EraseBootSector, but with "PEe|"; success here is bytes 4 and 5
    ''' both 0.
    ''' </summary>
    Public Function SendP2EraseFlash() As Boolean

        Dim msgBuffer(5) As Byte
        Dim result As Byte
        Dim rxData() As Byte

        frmMain.Cursor = Cursors.WaitCursor
        result = 0
        msgBuffer(0) = Asc("P")
        msgBuffer(1) = Asc("E")
        msgBuffer(2) = Asc("e")
        msgBuffer(3) = Asc("|") '124
        msgBuffer(4) = 0
        msgBuffer(5) = 0
        overRideEcuOnlineFlag = True
        rxData = SendUdpData(msgBuffer, 10000)
        overRideEcuOnlineFlag = False
        result = 0
        frmMain.Cursor = Cursors.Default
        If rxData.Length = 6 Then
            If (rxData(4) = 0) And (rxData(5) = 0) Then
                result = 255
            Else
                frmMain.myMsgBox("Flash Erase Error", myMsgBoxType.Critical)
            End If
        End If
        SendP2EraseFlash = CBool(result)
    End Function

    ''' <summary>
    ''' Sends "PER{" without reading a reply.
    ''' </summary>
    Public Sub SendReboot()
        Dim myreturnData(4) As Byte

        myreturnData(0) = Asc("P")
        myreturnData(1) = Asc("E")
        myreturnData(2) = Asc("R")
        myreturnData(3) = Asc("{")
        myreturnData(4) = 0
        sendingUdpClient.Send(myreturnData, myreturnData.Length)
    End Sub

    ''' <summary>
    ''' Sends the load-setup request and, if it is acknowledged, the record stream through
    ''' ReadBinaryFileP2, logging numbered failures (21 for setup, 20 for the stream). The Boolean
    ''' from ReadBinaryFileP2 lands in a Byte, where True becomes 255 and False 0.
    ''' </summary>
    Public Sub P2LoadCode()
        Dim tempFlag As Boolean
        Dim result As Byte

        frmMain.Cursor = Cursors.WaitCursor
        tempFlag = SendLoadSetup()

        If tempFlag Then
            result = ReadBinaryFileP2()
            If result = 0 Then
                TextBox1.Text = TextBox1.Text & vbCrLf & "Upload Failed! (20) " & vbCrLf
            Else
                TextBox1.Text = TextBox1.Text & vbCrLf & "Upload Success!" & vbCrLf
            End If
        Else
            TextBox1.Text = TextBox1.Text & vbCrLf & "Upload Failed! (21) " & vbCrLf
        End If

        frmMain.Cursor = Cursors.Default
        TextBox1.SelectionStart = Len(TextBox1.Text)

    End Sub

    ''' <summary>
    ''' Sends "PEr|" and succeeds only on a 6-byte reply with 1 and 0 in bytes 4 and 5.
    ''' </summary>
    Public Function SendLoadSetup() As Boolean
        Dim msgBuffer(5) As Byte
        Dim result As Boolean
        Dim rxData() As Byte

        result = False
        msgBuffer(0) = Asc("P")
        msgBuffer(1) = Asc("E")
        msgBuffer(2) = Asc("r")
        msgBuffer(3) = Asc("|")
        msgBuffer(4) = 0
        msgBuffer(5) = 0
        overRideEcuOnlineFlag = True
        rxData = SendUdpData(msgBuffer, -1)
        overRideEcuOnlineFlag = False
        result = False
        If rxData.Length = 6 Then
            If (rxData(4) = 1) And (rxData(5) = 0) Then
                result = True
            End If
        End If
        SendLoadSetup = result
    End Function

    ''' <summary>
    ''' Sends the same "PEr|" request as SendLoadSetup and checks the same reply, but returns 255 or
    ''' 0. With no declared type, the result is an Object holding a Byte.
    ''' </summary>
    Public Function SendLoadRecord()
        Dim msgBuffer(5) As Byte
        Dim result As Byte
        Dim rxData() As Byte

        result = 0
        msgBuffer(0) = Asc("P")
        msgBuffer(1) = Asc("E")
        msgBuffer(2) = Asc("r")
        msgBuffer(3) = Asc("|")
        msgBuffer(4) = 0
        msgBuffer(5) = 0
        overRideEcuOnlineFlag = True
        rxData = SendUdpData(msgBuffer, -1)
        overRideEcuOnlineFlag = False
        result = 0
        If rxData.Length = 6 Then
            If (rxData(4) = 1) And (rxData(5) = 0) Then
                result = 255
            End If
        End If
        SendLoadRecord = result
    End Function

    ''' <summary>
    ''' Requires at least 101 bytes (UBound 100 or more) and the "PE " prefix. The processor markers
    ''' are checked only in verifyFileType, and the loaders still bound-check each record with
    ''' RangeInside.
    ''' </summary>
    Public Function checkBinaryFile(ByVal x() As Byte) As Boolean

        Dim result As Boolean
        result = False
        If UBound(x) < 100 Then
            result = False
        Else
            If (x(0) = Asc("P")) And (x(1) = Asc("E")) And (x(2) = Asc(" ")) Then
                result = True
            Else
                result = False
            End If
        End If
        checkBinaryFile = result

    End Function

    ''' <summary>
    ''' Makes two passes over the same file. The first walks the records from offset 100 to the end
    ''' marker, copying each into the buffer only to check that it fits and lies inside the file;
    ''' nothing is sent. The second pass runs only when the first succeeded. It builds one "PEq|"
    ''' datagram per record, including the end marker, and waits for an acknowledgement after every
    ''' record except the marker.
    ''' </summary>
    Public Function ReadBinaryFileP2() As Boolean
        Dim filename As String
        Dim binaryFileBuffer(100) As Byte
        Dim returnData(0) As Byte
        Dim socketlength As UInt16
        Dim flag As Boolean
        Dim resultFlag As Boolean
        Dim i As Integer
        Dim baseAddress As Integer
        Dim length As Integer
        Dim recordLength As Integer
        Dim j As Integer
        Dim data() As Byte
        Dim xx As Integer
        Dim passed As Integer

        filename = firmwareUpdateFileName
        Dim FI As New System.IO.FileInfo(filename)
        Dim FileByteArray() As Byte


        Try
            Using binReader As New IO.BinaryReader(FI.OpenRead())
                FileByteArray = binReader.ReadBytes(CInt(FI.Length))
            End Using
        Catch ex As Exception
            frmMain.myMsgBox("File Error!" & vbCrLf & vbCrLf & ex.Message, myMsgBoxType.Critical)
            ReDim FileByteArray(1)
            FileByteArray(1) = 0
        End Try
        flag = checkBinaryFile(FileByteArray)
        If flag Then

            j = 100
            flag = False
            resultFlag = True
            While Not flag
                If Not RangeInside(FileByteArray, j, 6) Then
                    TextBox1.Text = TextBox1.Text & vbCrLf & "Binary File Error"
                    resultFlag = False
                    Exit While
                End If
                baseAddress = FileByteArray(j) + (CInt(FileByteArray(j + 1)) * 256)
                length = FileByteArray(j + 2) + (CInt(FileByteArray(j + 3)) * 256)
                recordLength = (FileByteArray(j + 4)) + (CInt(FileByteArray(j + 5)) * 256)
                ' The first pass places the payload from offset 10, so its fit test below uses 10
                ' + xx.
                binaryFileBuffer(6) = FileByteArray(j)
                binaryFileBuffer(7) = FileByteArray(j + 1)
                binaryFileBuffer(8) = FileByteArray(j + 2)
                binaryFileBuffer(9) = FileByteArray(j + 3)
                xx = ((length * 2) + 6)

                If ((10 + xx) > binaryFileBuffer.Length) Or Not RangeInside(FileByteArray, j + 6, xx) Then
                    TextBox1.Text = TextBox1.Text & vbCrLf & "Binary File Error"
                    resultFlag = False
                    Exit While
                End If

                For i = 0 To (xx - 1)
                    binaryFileBuffer(10 + i) = FileByteArray((i + j) + 6)
                Next i

                j = j + xx
                If (baseAddress = 0) Or (length = 0) Then
                    flag = True
                End If

            End While
            j = j - 2
            ' A failed scan leaves flag True, so the send loop is skipped and False is returned
            ' with the last record's address and length shown.
            flag = Not resultFlag
            binaryFileBuffer(0) = Asc("P")
            binaryFileBuffer(1) = Asc("E")
            binaryFileBuffer(2) = Asc("q")
            binaryFileBuffer(3) = Asc("|")
            While Not flag

                TextBox1.AppendText(".")
                Application.DoEvents()
                If Not RangeInside(FileByteArray, j, 6) Then
                    TextBox1.Text = TextBox1.Text & vbCrLf & "Binary File Error"
                    resultFlag = False
                    Exit While
                End If
                baseAddress = FileByteArray(j) + (CInt(FileByteArray(j + 1)) * 256)
                length = FileByteArray(j + 2) + (CInt(FileByteArray(j + 3)) * 256)
                recordLength = FileByteArray(j + 4) + (CInt(FileByteArray(j + 5)) * 256)
                binaryFileBuffer(6) = FileByteArray(j)
                binaryFileBuffer(7) = FileByteArray(j + 1)
                passed = binaryFileBuffer(6) + (CInt(binaryFileBuffer(7)) * 256)
                binaryFileBuffer(8) = FileByteArray(j + 2)
                binaryFileBuffer(9) = FileByteArray(j + 3)
                xx = ((length * 2) + 6) + 0
                ' The send pass copies the whole record, header included, from packet offset 6
                ' onward, and still requires 12 + xx to fit the 101-byte buffer.
                If ((12 + xx) > binaryFileBuffer.Length) Or Not RangeInside(FileByteArray, j, xx) Then
                    TextBox1.Text = TextBox1.Text & vbCrLf & "Binary File Error"
                    resultFlag = False
                    Exit While
                End If
                ' As in the P1 loader, the length field is xx + 6, xx + 12 bytes are sent, and the
                ' high byte goes first.
                socketlength = CUShort(xx + 6)

                binaryFileBuffer(4) = HighByte(socketlength)
                binaryFileBuffer(5) = LowByte(socketlength)

                For i = 0 To (xx - 1)
                    binaryFileBuffer(6 + i) = FileByteArray(i + j)
                Next i
                j = j + xx

                ' The end marker is sent like any other record, but no reply is read for it.
                sendingUdpClient.Send(binaryFileBuffer, socketlength + CInt(6))
                If (baseAddress = 0) Or (length = 0) Then
                    flag = True
                    ' Reaching the marker after every earlier record was acknowledged is the
                    ' success case.
                    resultFlag = True
                Else

                    Try
                        data = receivingUdpClient.Receive(myIpEndPoint)
                    Catch
                        data = returnData
                    End Try

                    If data.Length = 1 Then
                        TextBox1.Text = TextBox1.Text & "Write Flash: No Response" & vbCrLf
                        flag = True
                        resultFlag = False
                    ElseIf data.Length = 6 Then
                        ' Unlike the P1 loader, the reply's "PE" prefix is not checked; bytes 4
                        ' and 5 must be &HC0 and 0.
                        If (data(4) = &HC0) And (data(5) = 0) Then
                        Else
                            TextBox1.Text = TextBox1.Text & "Write Flash: Error " & CInt(data(4)).ToString & " " & CInt(data(5)).ToString & vbCrLf
                            flag = True
                            resultFlag = False
                        End If

                    Else
                        ' Any reply length other than 1 or 6 is reported here.
                        TextBox1.Text = TextBox1.Text & "Write Flash: Incorrect Message Data" & vbCrLf
                        flag = True
                        resultFlag = False
                    End If
                End If
            End While
            If resultFlag = False Then
                TextBox1.Text = TextBox1.Text & vbCrLf & "Address " & Hex(CInt(baseAddress)) & vbCrLf
                TextBox1.Text = TextBox1.Text & "Length " & Hex(CInt(length)) & vbCrLf
            End If
        Else
            TextBox1.Text = TextBox1.Text & vbCrLf & "Binary File Error"
            resultFlag = False
        End If
        ReadBinaryFileP2 = resultFlag
    End Function

End Class
