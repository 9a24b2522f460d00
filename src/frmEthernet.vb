' Talks to an ECU over UDP. Commands go out on a client bound to local port 54321 and connected to
' remote port 54321, and replies are read on a second client bound to 54322. init must run first
' to rebind both sockets. FindTheEcu then connects by myIpPort, sends a hello, classifies the
' reply, checks the firmware version and, once the ECU is online, loads its full configuration
' through GetEcuData. Most requests build a small command, send it, wait on the receive socket
' with a timeout and judge the reply by its length, steered by shared flags such as ecuOnline,
' myIpPort and ethernetTimeOutValue.
Partial Module frmEthernet
    ''' <summary>
    ''' init replaces this instance; the default one gives init's first Close call an object to act
    ''' on.
    ''' </summary>
    Public sendingUdpClient As New System.Net.Sockets.UdpClient
    Public receivingUdpClient As New System.Net.Sockets.UdpClient()
    ''' <summary>
    ''' Every Receive call overwrites this with the sender's endpoint; init resets it to any address
    ''' on port 54322.
    ''' </summary>
    Public myIpEndPoint As New System.Net.IPEndPoint(0, 0)
    Private destMacAddress As String
    ''' <summary>
    ''' Address the ECU replied from. FindTheEcu uses it in its messages, reconnects the send socket
    ''' to it, and copies it into myIpAddress.
    ''' </summary>
    Private destIpAddress As String


    ''' <summary>
    ''' Closes and rebinds both sockets to fixed local ports, so it can be called again to reset the
    ''' link. Any exception, such as a port already in use, is caught and reported as False. The 500
    ''' ms receive timeout is also stored in ethernetTimeOutValue, which other methods restore after
    ''' longer waits.
    ''' </summary>
    Public Function init() As Boolean
        Dim returnBoolean As Boolean = False

        Try
            myIpEndPoint = New System.Net.IPEndPoint(System.Net.IPAddress.Any, 54322)
            sendingUdpClient.Close()
            receivingUdpClient.Close()
            ' Binding to 54321 fixes the source port of every command the ECU receives.
            sendingUdpClient = New System.Net.Sockets.UdpClient(54321)
            receivingUdpClient = New System.Net.Sockets.UdpClient(54322)
            receivingUdpClient.Client.ReceiveTimeout = 500
            ethernetTimeOutValue = 500

            returnBoolean = True

        Catch ex As Exception
            returnBoolean = False
        End Try
        Return returnBoolean
    End Function

    ''' <summary>
    ''' Runs the same connect-and-hello sequence as FindTheEcu, but without catching connect errors
    ''' or reporting results, and returns DecodeHello's raw code. With an unknown myIpPort only a
    ''' message box is shown, and the hello is still attempted.
    ''' </summary>
    Public Function FindTheEcuTestMode() As Byte

        receivingUdpClient.Client.ReceiveTimeout = ethernetTimeOutValue
        Select Case myIpPort

            Case 2
                Call sendingUdpClient.Connect("169.254.112.101", 54321)


            Case 1
                sendingUdpClient.Connect("255.255.255.255", 54321)

            Case Else
                MsgBox("Unknown Port")

        End Select
        SendHello()
        Return DecodeHello()

    End Function

    ''' <summary>
    ''' Connects by myIpPort (2 direct, 1 broadcast), sends a hello and maps the reply code. The
    ''' codes are: 1 found, 2 bootload mode, 3 or any unlisted code not found, 4 broadcast reply
    ''' from the direct address, and 10 connect failure. Only code 1 with the expected firmware sets
    ''' ecuOnline; after that the send socket is reconnected and all data is loaded. With
    ''' displayFoundFlag False, code 1 leaves ecuOnline at its previous value. The function returns
    ''' ecuOnline.
    ''' </summary>
    Public Function FindTheEcu(Optional ByVal displayFoundFlag As Boolean = True) As Boolean

        receivingUdpClient.Client.ReceiveTimeout = ethernetTimeOutValue
        Dim result As Byte = 0
        Select Case myIpPort

            Case 2
                Try
                    ' myOtherIpaddressEnable switches from the fixed direct address to
                    ' myOtherIpAddress.
                    If myOtherIpaddressEnable = True Then
                        sendingUdpClient.Connect(myOtherIpAddress, 54321)
                    Else
                        sendingUdpClient.Connect("169.254.112.101", 54321)
                    End If

                Catch ex As Exception
                    ' Code 10 skips the hello, and the final Select only clears ecuOnline, because
                    ' the error was already shown here.
                    result = 10
                    frmMain.myMsgBox("Connection Error - No network Found" & vbNewLine & vbNewLine & ex.Message, myMsgBoxType.Critical)
                End Try

            Case 1
                Try
                    sendingUdpClient.Connect("255.255.255.255", 54321)
                Catch ex As Exception
                    result = 10
                    frmMain.myMsgBox("Connection Error - No Network Found" & vbNewLine & vbNewLine & ex.Message, myMsgBoxType.Critical)
                End Try

            Case Else
                ' result stays 0, so a hello is still attempted on whatever connection the socket
                ' already has.
                MsgBox("Unknown Port")

        End Select


        If result = 0 Then
            SendHello()
            result = DecodeHello()
        End If

        ' A broadcast search answered from the direct address is turned into code 4, which asks
        ' the user to connect directly.
        If result = 1 And myIpPort = 1 Then

            If destIpAddress = "169.254.112.101" Then
                result = 4
            End If
        End If
        ' Both mode flags are cleared before every classification, so a result from an earlier
        ' search cannot linger.
        bootLoadModeFlag = False 'reset flag
        incorrectVersionModeFlag = False

        Select Case result
            Case 1
                If displayFoundFlag = True Then
                    ' ReadVersion fills the p1/p2 version fields that checkForValidVersion and the
                    ' mismatch message read. Its return value is not checked here.
                    ReadVersion(True)
                    If checkForValidVersion() = True Then
                        Dim message As String = "ECU Found!" & vbNewLine & "IP Address " & destIpAddress & vbNewLine
                        frmMain.myMsgBox(message, myMsgBoxType.Ok)
                        ecuOnline = True
                    Else
                        Dim versionExpectingString As String = versionString
                        incorrectVersionModeFlag = True
                        Dim message As String = "ECU Found!" & vbNewLine & "IP Address " & destIpAddress & vbNewLine
                        message = message & "Incorrect Version!" & vbNewLine & vbNewLine
                        message = message & "Expecting: " & versionExpectingString & vbNewLine

                        ' A P2 version of all 255s marks a single-processor ECU, so only P1 is
                        ' listed.
                        If p2VersionString = "255.255.255.255" Then
                            message = message & "Found: " & p1VersionString & vbNewLine
                        Else
                            message = message & "Found: (P1) " & p1VersionString & vbNewLine
                            message = message & "Found: (P2) " & p2VersionString & vbNewLine
                        End If
                        ecuOnline = False
                        frmMain.UpdateStatusBar()
                        frmMain.myMsgBox(message, myMsgBoxType.Critical)
                    End If
                End If

            Case 2
                bootLoadModeFlag = True
                ecuOnline = False
                frmMain.UpdateStatusBar()
                frmMain.myMsgBox("ECU found! (Bootload Mode)", myMsgBoxType.Ok)

            Case 3
                ecuOnline = False
                frmMain.UpdateStatusBar()
                frmMain.myMsgBox("ECU not found!", myMsgBoxType.Critical)

            Case 4
                ecuOnline = False
                frmMain.myMsgBox("ECU connection error! " & vbNewLine & "Please try a direct connection.", myMsgBoxType.Critical)

            ' The message for this case was already shown where the connect failed.
            Case 10
                ecuOnline = False

            Case Else


                ecuOnline = False
                frmMain.UpdateStatusBar()
                frmMain.myMsgBox("ECU not found!", myMsgBoxType.Critical)


        End Select

        If ecuOnline = True Then

            ' After a broadcast search the socket still targets 255.255.255.255. Reconnecting to
            ' the replying address makes the following reads unicast.
            sendingUdpClient.Connect(destIpAddress, 54321)

            GetEcuData()
        End If

        Dim locFindTheEcu As Boolean = ecuOnline
        ' This is copied even when the search failed.
        myIpAddress = destIpAddress

        Return locFindTheEcu
    End Function
    Public Function checkForValidVersion() As Boolean
        Dim validVersionFlag As Boolean = False

        If p2VersionMajor = 255 And p2VersionMinor = 255 And p2VersionBuild = 255 And p2VersionBuildSub = 255 Then
            singleProcessorFlag = True


            If p1VersionMajor = 4 Then
                If p1VersionMinor = 0 Then
                    If p1VersionBuild = 13 Then
                        If p1VersionBuildSub = 0 Then
                            validVersionFlag = True
                        End If
                    End If
                End If
            End If
        Else
            singleProcessorFlag = False
            If p1VersionMajor = 4 And p2VersionMajor = 4 Then
                If p1VersionMinor = 0 And p2VersionMinor = 0 Then
                    If p1VersionBuild = 13 And p2VersionBuild = 13 Then
                        If p1VersionBuildSub = 0 And p2VersionBuildSub = 0 Then
                            validVersionFlag = True
                        End If
                    End If
                End If
            End If
        End If
        Return validVersionFlag
    End Function
    ''' <summary>
    ''' Returns False when the stored password bytes equal eight UTF-16 spaces, which counts as no
    ''' password set. Otherwise it returns True unless every stored byte equals the bitwise
    ''' complement of the matching myArray byte. Example: a stored byte of 32 is matched by a
    ''' myArray byte of 223, since Not 223 is 32.
    ''' </summary>
    Public Function CheckForPassword() As Boolean
        Dim x As Integer
        Dim passwordArrayByte(15) As Byte
        Dim badPasswordByteFlag As Boolean = False
        Dim retryPasswordFlag As Boolean = True

        ' The declared size is replaced: GetBytes returns a new 16-byte array with two bytes per
        ' character, 32 then 0, repeated.
        passwordArrayByte = System.Text.Encoding.Unicode.GetBytes(Space(8))

        For x = 0 To UBound(arrayData.passwordArray)

            If passwordArrayByte(x) <> arrayData.passwordArray(x) Then
                badPasswordByteFlag = True
            End If


        Next

        If badPasswordByteFlag = True Then
            retryPasswordFlag = False

            For x = 0 To UBound(arrayData.passwordArray)
                ' Not on a Byte flips all eight bits, so myArray holds the expected value in
                ' complemented form.
                If (Not myArray(x)) <> arrayData.passwordArray(x) Then
                    retryPasswordFlag = True
                End If

            Next

        End If

        If badPasswordByteFlag = False Then
            Return False
        End If

        Return retryPasswordFlag


    End Function

    ''' <summary>
    ''' Loads the whole ECU configuration as a fixed sequence of reads starting with ReadExtraArray.
    ''' Each read runs only while every earlier one has succeeded. counter counts the reads
    ''' attempted, so the number in the failure message points to the failing read. Example: if
    ''' ReadOtherTwo fails after ReadExtraArray, ReadVersion and ReadOther succeed, counter is 4.
    ''' The frmMain refresh calls at the end run whether loading succeeded or not.
    ''' </summary>
    Public Sub GetEcuData()
        Dim counter As Integer = 0
        Dim status As Boolean = ReadExtraArray()
        If status = True Then
            counter = counter + 1

            Dim retryPasswordFlag As Boolean = False
            ' passwordValidFlag starts True and is cleared only when CheckForPassword asks for a
            ' password and frmMain.AskForPassword returns False.
            passwordValidFlag = True ' reset value
            If retryPasswordFlag = False Then
                If CheckForPassword() = True Then
                    If frmMain.AskForPassword = True Then
                        retryPasswordFlag = True
                    Else
                        retryPasswordFlag = True
                        passwordValidFlag = False
                    End If
                Else
                    retryPasswordFlag = True

                End If
            Else
                retryPasswordFlag = True
            End If


            Dim mytimer As Double = DateAndTime.Timer
            Dim myData As Byte = &HE6

            If status = True Then
                status = ReadVersion(True)
                counter = counter + 1
            End If

            If status = True Then
                status = ReadOther()
                counter = counter + 1
            End If

            If status = True Then
                status = ReadOtherTwo()
                counter = counter + 1
            End If

            If status = True Then
                status = ReadUserData()
                counter = counter + 1
            End If

            If status = True Then
                status = ReadPeakAndHold()
                counter = counter + 1
            End If

            If status = True Then
                status = ReadBasicMode()
                counter = counter + 1
            End If

            ' Eight PWM channels (0 to 7) and eight user arrays are read, then four CompA blocks.
            ' CByte matches the index to a Byte parameter.
            For i = 0 To 7
                If status = True Then
                    status = ReadPwm(i)
                    counter = counter + 1
                End If
            Next

            For i = 0 To 7
                If status = True Then
                    status = ReadUserArrays(i)
                    counter = counter + 1
                End If
            Next

            For i = 0 To 3
                If status = True Then
                    status = ReadCompA(CByte(i))
                    counter = counter + 1
                End If
            Next

            If status = True Then
                status = ReadFuelArray()
                counter = counter + 1
            End If

            If status = True Then
                status = ReadIgnitionArray()
                counter = counter + 1
            End If

            If status = True Then
                status = ReadDesiredLambdaArray()
                counter = counter + 1
            End If

            If status = True Then
                status = ReadSwappedArrays()
                counter = counter + 1
            End If

            If status = True Then
                status = ReadAfrCorrectionArray()
                counter = counter + 1
            End If

            If status = True Then
                status = ReadRealTimeData()
                counter = counter + 1
            End If

            If status = True Then
                status = ReadDataExpander()
                counter = counter + 1
            End If

            If status = True Then
                status = ReadIdle()
                counter = counter + 1
            End If

            If status = True Then
                status = ReadAccel()
                counter = counter + 1
            End If

            If status = True Then
                status = readStarting()
                counter = counter + 1
            End If

            If status = True Then
                status = readMaf()
                counter = counter + 1
            End If

            If status = True Then
                status = ReadlaunchControl()
                counter = counter + 1
            End If

            If status = True Then
                status = ReadUav()
                counter = counter + 1
            End If

            If status = True Then
                status = ReadLambdaCorrectionFlagArray()
                counter = counter + 1
            End If

            If status = True Then
                status = ReadChargeTime()
                counter = counter + 1
            End If

            If status = True Then
                status = ReadDigitalInputComp()
                counter = counter + 1
            End If

            For x = 0 To 1
                If status = True Then
                    status = ReadCompB(CByte(x))
                    counter = counter + 1
                End If
            Next

            If status = True Then
                status = ReadOilInjection()
                counter = counter + 1
            End If

            Dim mydoubleTime As Double = DateAndTime.Timer - mytimer

            ' This runs after the read sequence, whether the reads succeeded or not.
            If passwordValidFlag = False Then
                frmMain.UpdateStatusBar()
                frmMain.myMsgBox("Incorrect Password! " & vbNewLine & "You have reduced access to the ECU", myMsgBoxType.Critical)
            End If

        End If

        ' This is also True when ReadExtraArray itself failed, which shows "Load Fail! (0)".
        If status = False Then
            frmMain.myMsgBox("Load Fail! (" & counter & ")", myMsgBoxType.Critical)
            ecuOnline = False
        End If
        ' These calls run in every case, so menus and checks follow a reduced or failed load.
        frmMain.enablePasswordFeatures()
        Call CheckForBadData()
        frmMain.setupPwmChecks()
        frmMain.setupMenus()
        frmMain.ConfigMonitorBasedOnHardware()

    End Sub

    ''' <summary>
    ''' Sends the save command and waits up to 25 seconds for a six-byte reply. Its last two bytes
    ''' form a big-endian result code. The function returns 0 when offline, without sending. It
    ''' returns 100000 when the reply has any other length; a caught timeout becomes a one-byte
    ''' reply. Example: bytes 4 and 5 of 0 and 3 give 3, which is below 4096, so dataChangedFlag is
    ''' cleared.
    ''' </summary>
    Public Function SaveEcuData() As Long
        Dim SendBytes(4) As Byte
        Dim ReceivedBytes() As Byte
        Dim receivedByteArray(0) As Byte

        SendBytes(0) = &H50
        SendBytes(1) = &H45
        SendBytes(2) = &H32
        SendBytes(3) = &H7B
        SendBytes(4) = &H0

        If ecuOnline Then

            sendingUdpClient.Send(SendBytes, SendBytes.Length())
            ' This wait is longer than the normal timeout; the normal value is restored right
            ' after, even when Receive threw.
            receivingUdpClient.Client.ReceiveTimeout = 25000
            frmMain.Cursor = Cursors.WaitCursor
            Try
                ReceivedBytes = receivingUdpClient.Receive(myIpEndPoint)
            Catch e As Exception
                ReceivedBytes = receivedByteArray
            End Try
            receivingUdpClient.Client.ReceiveTimeout = ethernetTimeOutValue
            frmMain.Cursor = Cursors.Default

            If ReceivedBytes.Length = 6 Then
                SaveEcuData = CLng(ReceivedBytes(4) * 256 + ReceivedBytes(5))
                ' Codes from 4096 up are save errors (SaveToEcu), so the changes stay flagged.
                If SaveEcuData < 4096 Then dataChangedFlag = False
            Else
                SaveEcuData = 100000
            End If
        Else
            SaveEcuData = 0
        End If
    End Function
    ''' <summary>
    ''' Reads and discards every datagram already queued, so the next Receive returns the reply to
    ''' the next command. Available is checked before each Receive, so this loop never waits on the
    ''' timeout.
    ''' </summary>
    Public Sub clearInputBuffer()

        Dim exitLoopFlag As Boolean = False
        While exitLoopFlag = False
            If (receivingUdpClient.Available > 0) Then
                Dim dump As Byte() = receivingUdpClient.Receive(myIpEndPoint)
            Else
                exitLoopFlag = True
            End If
        End While

    End Sub
    ''' <summary>
    ''' Flushes stale datagrams first, so DecodeHello reads only this hello's reply. A send failure
    ''' is shown to the user and marks the ECU offline instead of throwing.
    ''' </summary>
    Public Sub SendHello()
        Dim SendBytes(4) As Byte

        SendBytes(0) = &H50
        SendBytes(1) = &H45
        SendBytes(2) = &H68
        SendBytes(3) = &H7B
        SendBytes(4) = &H0
        clearInputBuffer()

        Try
            sendingUdpClient.Send(SendBytes, SendBytes.Length())
            ' The packet is echoed to the debug window only while that window is open.
            If frmDebug.Visible = True Then
                frmDebug.displaySendBlock("Hello", SendBytes)
            End If
        Catch ex As Exception
            frmMain.myMsgBox("Connection Error! " & vbNewLine & vbNewLine & ex.Message, myMsgBoxType.Critical)
            ecuOnline = False

        End Try

    End Sub

    ''' <summary>
    ''' If no link is chosen (myIpPort 0), asks the user: Abort selects the direct address and Retry
    ''' selects broadcast. Any other answer leaves myIpPort at 0 and returns False without sending.
    ''' overRideEcuOnlineFlag is True only for the duration of the SendUdpData call, and CheckForOK
    ''' judges the reply.
    ''' </summary>
    Public Function sendEraseFram() As Boolean
        Dim SendBytes(6) As Byte
        Dim ReceivedBytes() As Byte
        sendEraseFram = False
        If myIpPort = 0 Then
            Dim myNewResult As Integer = frmMain.myMsgBox("Search for ECU?", myMsgBoxType.FindEcu)
            If myNewResult = MsgBoxResult.Abort Then
                myIpPort = 2
                sendingUdpClient.Connect("169.254.112.101", 54321)

            End If

            If myNewResult = MsgBoxResult.Retry Then
                myIpPort = 1
                sendingUdpClient.Connect("255.255.255.255", 54321)
            End If
        End If

        If myIpPort <> 0 Then

            SendBytes(0) = &H50
            SendBytes(1) = &H45
            SendBytes(2) = &H30
            SendBytes(3) = &H7C
            SendBytes(4) = &H0
            SendBytes(5) = &H1
            SendBytes(6) = &H9

            overRideEcuOnlineFlag = True
            ReceivedBytes = SendUdpData(SendBytes, -1)
            sendEraseFram = CheckForOK(ReceivedBytes)
            overRideEcuOnlineFlag = False
        Else
            sendEraseFram = False

        End If

    End Function

    ''' <summary>
    ''' Uses the same link selection, flag handling and reply check as sendEraseFram, with a
    ''' five-byte command.
    ''' </summary>
    Public Function sendResetEeprom() As Boolean
        Dim SendBytes(4) As Byte
        Dim ReceivedBytes() As Byte
        sendResetEeprom = False
        If myIpPort = 0 Then
            Dim myNewResult As Integer = frmMain.myMsgBox("Search for ECU?", myMsgBoxType.FindEcu)
            If myNewResult = MsgBoxResult.Abort Then
                myIpPort = 2
                sendingUdpClient.Connect("169.254.112.101", 54321)

            End If

            If myNewResult = MsgBoxResult.Retry Then
                myIpPort = 1
                sendingUdpClient.Connect("255.255.255.255", 54321)
            End If
        End If

        If myIpPort <> 0 Then

            SendBytes(0) = &H50
            SendBytes(1) = &H45
            SendBytes(2) = &H2A
            SendBytes(3) = &H7B
            SendBytes(4) = &H0

            overRideEcuOnlineFlag = True
            ReceivedBytes = SendUdpData(SendBytes, -1)
            sendResetEeprom = CheckForOK(ReceivedBytes)
            overRideEcuOnlineFlag = False
        Else
            sendResetEeprom = False

        End If

    End Function
    ''' <summary>
    ''' Nothing is read back, and send errors are not caught here.
    ''' </summary>
    Public Sub SendReboot()
        Dim SendBytes(4) As Byte

        If ecuOnline Then
            SendBytes(0) = &H50
            SendBytes(1) = &H45
            SendBytes(2) = &H52
            SendBytes(3) = &H7B
            SendBytes(4) = &H0

            sendingUdpClient.Send(SendBytes, SendBytes.Length())
        Else
            frmMain.myMsgBox("ECU must be online!", myMsgBoxType.Ok)
        End If

    End Sub

    ''' <summary>
    ''' Each call advances realTimeDataCounter and sends it in byte 3 of the request. A 540-byte
    ''' reply is decoded. A longer reply returns True without decoding, while a shorter reply or a
    ''' timeout returns False. When offline nothing is sent and the result stays True.
    ''' </summary>
    Public Function ReadRealTimeData() As Boolean
        Dim ReceivedBytes() As Byte
        Dim receivedByteArray(0) As Byte
        Dim SendBytes(4) As Byte
        ReadRealTimeData = True
        ' Example: at 254 the counter becomes 255, and the next call sets it to 0, so it always
        ' fits the Byte slot.
        If realTimeDataCounter < 255 Then
            realTimeDataCounter = realTimeDataCounter + 1
        Else
            realTimeDataCounter = 0
        End If

        SendBytes(0) = &H50
        SendBytes(1) = &H45
        SendBytes(2) = &HA
        SendBytes(3) = realTimeDataCounter
        SendBytes(4) = &H0
        If ecuOnline Then

            receivingUdpClient.Client.ReceiveTimeout = ethernetTimeOutValue

            Try
                sendingUdpClient.Send(SendBytes, SendBytes.Length())
            Catch e As Exception
                frmMain.myMsgBox("Connection Error! " & vbNewLine & vbNewLine & e.Message, myMsgBoxType.Critical)
                ' Clearing the result skips the receive. With ecuOnline False, later real-time
                ' calls send nothing until a new search.
                ReadRealTimeData = False
                ecuOnline = False
            End Try
            If ReadRealTimeData = True Then
                Try
                    ReceivedBytes = receivingUdpClient.Receive(myIpEndPoint)
                    ReadRealTimeData = True
                Catch
                    ' The one-byte placeholder keeps ReceivedBytes non-null for the length check
                    ' below.
                    ReceivedBytes = receivedByteArray
                    Debug.Print("Real Time: No Data  TimeOut " & ethernetTimeOutValue)
                    ReadRealTimeData = False
                End Try

            Else
                ReceivedBytes = receivedByteArray
            End If

            If ReadRealTimeData = True Then
                If ReceivedBytes.Length = 540 Then
                    decodeRealTime(ReceivedBytes)
                ElseIf ReceivedBytes.Length > 540 Then
                    Debug.Print("Try to recover")
                    ReadRealTimeData = True
                Else
                    ReadRealTimeData = False

                End If
            End If

        End If

        If ReadRealTimeData = False Then
            Debug.Print("ReadRealTimeData Fail")
        End If

    End Function

    ''' <summary>
    ''' Works like ReadRealTimeData but expects a 256-byte reply. It first polls for queued data,
    ''' then tries Receive up to 11 times, calling DoEvents between failed attempts so the UI keeps
    ''' processing messages. waitingOnRealTimeDataFlag is True for the whole exchange, from before
    ''' the send until return.
    ''' </summary>
    Public Function ReadRealTimeDataNew() As Boolean
        Dim SendBytes(4) As Byte
        Dim receivedByteArray(0) As Byte
        Dim ReceivedBytes() As Byte = receivedByteArray
        Dim retryCounter As Integer = 0
        ReadRealTimeDataNew = True
        If realTimeDataCounter < 255 Then
            realTimeDataCounter = realTimeDataCounter + 1
        Else
            realTimeDataCounter = 0
        End If

        SendBytes(0) = &H50
        SendBytes(1) = &H45
        SendBytes(2) = &HA
        SendBytes(3) = realTimeDataCounter
        SendBytes(4) = &H0
        If ecuOnline Then

            receivingUdpClient.Client.ReceiveTimeout = ethernetTimeOutValue
            waitingOnRealTimeDataFlag = True
            Try
                Call sendingUdpClient.Send(SendBytes, SendBytes.Length())
            Catch e As Exception
                frmMain.myMsgBox("Connection Error! " & vbNewLine & vbNewLine & e.Message, myMsgBoxType.Critical)
                ReadRealTimeDataNew = False
                ecuOnline = False
            End Try
            Dim gotData As Boolean = False
            retryCounter = 0

            If ReadRealTimeDataNew = True Then

                ' The result is ignored; the Receive loop below runs whether data arrived or not.
                Call waitForEthernetData(500)


                While gotData = False
                    Try
                        ReceivedBytes = receivingUdpClient.Receive(myIpEndPoint)
                        ReadRealTimeDataNew = True
                        gotData = True
                    Catch

                        ReadRealTimeDataNew = False
                    End Try
                    If gotData = False Then
                        System.Windows.Forms.Application.DoEvents()
                        retryCounter = retryCounter + 1
                        ' After the 11th failed Receive the loop ends, and ReadRealTimeDataNew is
                        ' still False.
                        If retryCounter > 10 Then
                            gotData = True
                        End If
                    End If
                End While

            End If
            If ReadRealTimeDataNew = True Then
                If ReceivedBytes.Length = 256 Then
                    decodeRealTime(ReceivedBytes)

                ElseIf ReceivedBytes.Length > 256 Then
                    Debug.Print("Try to recover")
                    ReadRealTimeDataNew = True
                Else
                    ReadRealTimeDataNew = False

                End If
            End If

        End If

        If ReadRealTimeDataNew = False Then
            Debug.Print("ReadRealTimeData Fail")
        End If
        waitingOnRealTimeDataFlag = False
    End Function
    ''' <summary>
    ''' Polls until more than 10 bytes are queued or timeOut10Ms calls to frmMain.Delay1(1) have
    ''' passed, and returns whether data arrived. The check before the loop returns at once, with
    ''' counter 0, when data is already waiting. Example: with nothing arriving and timeOut10Ms of
    ''' 500, Delay1 runs 501 times before the function gives up.
    ''' </summary>
    Private Function waitForEthernetData(ByVal timeOut10Ms As Integer) As Boolean
        Dim dataExistFlag As Boolean = False
        Dim timeOutCounter As Long = timeOut10Ms
        Dim counter As Long = 0
        Dim exitLoopFlag As Boolean = False
        If (receivingUdpClient.Available > 10) Then
            exitLoopFlag = True
            dataExistFlag = True
        End If
        While exitLoopFlag = False
            frmMain.Delay1(1)
            counter = counter + 1
            If counter > timeOutCounter Then
                exitLoopFlag = True
                dataExistFlag = False
            End If
            If (receivingUdpClient.Available > 10) Then
                exitLoopFlag = True
                dataExistFlag = True
            End If
        End While
        ' Logs only when the wait needed at least two delays.
        If counter > 1 Then
            Debug.Print("TimeOutCounter " & counter)
        End If

        Return dataExistFlag
    End Function
End Module
