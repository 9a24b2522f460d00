' Exchanges UDP request and reply packets with the ECU and unpacks the replies into the shared
' realTimeData, arrayData, engineData and dataExpander structures; it also holds helpers that
' rescale values already read. Each request is a small byte block that starts with 80 and 69, then
' a command code, and is sent on sendingUdpClient. The reply is read from receivingUdpClient and
' decoded only when its length fits what the decoder expects, always skipping the first four reply
' bytes. Every exchange is guarded by ecuOnline, and ReadTracerData clears that flag when a send
' throws. The table writers hand a length-prefixed block to SendUdpData and judge the reply with
' CheckForOK, while calPwmCtrlData rewrites its arrays in place and so must run once per fresh
' read.
Imports System.IO.Ports
Imports System.Runtime.InteropServices.GCHandle
Imports System.Threading
Imports System.Net
Imports System.Net.Sockets


Partial Module frmEthernet
    '------------------------Global Variables ----------------------------------

    '-----------------------PWM Stuff -------------------------------------------
    Private Sub calPwmCtrlData()
        ' Rescales the desired, measured and error values of all eight PWM closed-loop channels in
        ' place. Each is divided by a factor picked from the channel's closedLoopType and then
        ' converted to other temperature or pressure units. Because the arrays are overwritten,
        ' calling this twice on the same data divides them twice.
        Dim index As Integer
        Dim scalar As Single
        Dim closedLoopType As Byte
        Dim analogIndex As Integer

        For index = 0 To 7
            scalar = 1.0
            closedLoopType = engineData.pwm(index).closedLoopType

            ' Select Case True takes the first case whose test holds, so the checks are tried in
            ' this order; for example a MAP channel reading 1500 is divided by 100 to give 15.
            Select Case True
                Case closedLoopType >= PWM_CLOSED_LOOP_TYPE_ANALOG_1 AndAlso closedLoopType <= PWM_CLOSED_LOOP_TYPE_ANALOG_8
                    scalar = 1000.0
                Case closedLoopType = PWM_CLOSED_LOOP_TYPE_TPS
                    scalar = 10.0
                Case closedLoopType = PWM_CLOSED_LOOP_TYPE_MAP
                    scalar = 100.0
                Case closedLoopType = PWM_CLOSED_LOOP_TYPE_AIR
                    scalar = 10.0
                Case closedLoopType = PWM_CLOSED_LOOP_TYPE_WATER
                    scalar = 10.0
                Case closedLoopType >= PWM_CLOSED_LOOP_TYPE_USER_1 AndAlso closedLoopType <= PWM_CLOSED_LOOP_TYPE_USER_8
                    ' The offset from the first user type picks the channel whose calibration
                    ' range sets the factor, so the user types must be contiguous and in the same
                    ' order as analogChannelCalRange.
                    analogIndex = engineData.pwm(index).closedLoopType - PWM_CLOSED_LOOP_TYPE_USER_1
                    scalar = userAnalogFactor(engineData.analogChannelCalRange(analogIndex))
                Case Else
                    scalar = 1.0
            End Select

            ' Types matching no case keep the factor 1.0 and pass through unchanged.
            realTimeData.pwmCtrlDesired(index) = realTimeData.pwmCtrlDesired(index) / scalar
            realTimeData.pwmCtrlMeasured(index) = realTimeData.pwmCtrlMeasured(index) / scalar
            realTimeData.pwmCtrlError(index) = realTimeData.pwmCtrlError(index) / scalar

            Select Case closedLoopType
                Case PWM_CLOSED_LOOP_TYPE_AIR, PWM_CLOSED_LOOP_TYPE_WATER
                    ' Absolute values are shifted by 32.2 before scaling, so 212.2 becomes 100,
                    ' but the error is a difference between two readings, so only the 5/9 factor
                    ' applies to it.
                    If engineData.systemTempType = 1 Then
                        realTimeData.pwmCtrlDesired(index) = (realTimeData.pwmCtrlDesired(index) - 32.2) * 5 / 9
                        realTimeData.pwmCtrlMeasured(index) = (realTimeData.pwmCtrlMeasured(index) - 32.2) * 5 / 9
                        realTimeData.pwmCtrlError(index) = realTimeData.pwmCtrlError(index) * 5.0F / 9.0F
                    End If
                Case Is = PWM_CLOSED_LOOP_TYPE_MAP
                    ' Only when systemPressureType is 1 are all three values passed through
                    ' psi2kpa; otherwise they stay in the scaled units.
                    If engineData.systemPressureType = 1 Then
                        realTimeData.pwmCtrlDesired(index) = psi2kpa(realTimeData.pwmCtrlDesired(index))
                        realTimeData.pwmCtrlMeasured(index) = psi2kpa(realTimeData.pwmCtrlMeasured(index))
                        realTimeData.pwmCtrlError(index) = psi2kpa(realTimeData.pwmCtrlError(index))
                    End If
            End Select

        Next
    End Sub

    '----------------------------------  RT data ------------------------

    Public Function ReadTracerData() As Boolean
        ' Requests the table lookup positions and copies them into realTimeData. It returns True
        ' when offline without sending anything, and also for replies of 12 bytes or more. It
        ' returns False when the send or receive fails or the reply is shorter.
        Dim dataBuffer() As Byte
        Dim blankBuffer() As Byte = New Byte(0) {}
        Dim commandBlock() As Byte = New Byte(4) {}
        Dim success As Boolean = True

        commandBlock(0) = 80
        commandBlock(1) = 69
        commandBlock(2) = 70 ' "F"
        ' The fourth byte carries realTimeDataCounter rather than a fixed value.
        commandBlock(3) = realTimeDataCounter
        commandBlock(4) = 0

        If ecuOnline Then
            ' ReceiveTimeout is reapplied on each call, so a changed ethernetTimeOutValue takes
            ' effect on the next receive; the socket reads it in milliseconds.
            receivingUdpClient.Client.ReceiveTimeout = ethernetTimeOutValue
            If ethernetTimeOutValue < 500 Then
                Debug.Print("WTF ReadTracer: ethernetTimeOutValue " & ethernetTimeOutValue)
            End If
            Try

                sendingUdpClient.Send(commandBlock, commandBlock.Length)
            Catch ex As Exception
                ' A failed send marks the ECU offline, so every request function in this module
                ' skips its exchange until ecuOnline is set True again.
                frmMain.myMsgBox("Connection Error! " & vbCrLf & vbCrLf & ex.Message, myMsgBoxType.Critical)
                success = False
                ecuOnline = False
            End Try
            If success Then

                Try
                    ' A receive timeout throws, and the Catch swaps in a one-byte blank buffer
                    ' that fails the length checks below.
                    dataBuffer = receivingUdpClient.Receive(myIpEndPoint)
                    success = True
                Catch
                    dataBuffer = blankBuffer
                    Debug.Print("Tracer: No Data  TimeOut " & ethernetTimeOutValue)
                    success = False
                End Try
            Else
                dataBuffer = blankBuffer
            End If
            If success Then
                ' Bytes 4 to 11 hold the load and rpm lookup indexes for the main table and then
                ' for the fuel table, one byte each.
                If dataBuffer.Length = 12 Then
                    realTimeData.lookupLoad1 = dataBuffer(4)
                    realTimeData.lookupLoad2 = dataBuffer(5)
                    realTimeData.lookupRpm1 = dataBuffer(6)
                    realTimeData.lookupRpm2 = dataBuffer(7)
                    realTimeData.lookupLoad1Fuel = dataBuffer(8)
                    realTimeData.lookupLoad2Fuel = dataBuffer(9)
                    realTimeData.lookupRpm1Fuel = dataBuffer(10)
                    realTimeData.lookupRpm2Fuel = dataBuffer(11)
                ElseIf dataBuffer.Length > 12 Then
                    Debug.Print("tracer data buffer too big")
                    success = True
                Else
                    success = False
                End If
            End If
        End If
        ReadTracerData = success

    End Function

    ''' <summary>
    ''' Converts the eight user analog raw readings through EcuUnitsToUserAnalog with each channel's
    ''' own calibration range, and scales the four frequency inputs by their calValue. Both loops
    ''' write only userValue fields from other fields, so repeated calls give the same result.
    ''' </summary>
    Private Sub CalUserData()
        Dim index As Integer

        For index = 0 To 7
            realTimeData.userAnalog(index).userValue = EcuUnitsToUserAnalog(realTimeData.userAnalog(index).userRaw, engineData.analogChannelCalRange(index))
        Next

        For index = 0 To 3
            realTimeData.digitalInputFrequency(index).userValue = realTimeData.digitalInputFrequency(index).cal * engineData.frequencyChannelScale(index).calValue
        Next

    End Sub

    ''' <summary>
    ''' Derives calibrated bus voltage and system temperature from raw counts. Raw voltage 0 to 1023
    ''' maps to 0 to 5, so 512 gives about 2.50. Raw temperature 500 gives 500 × 0.1501 − 49.89 =
    ''' 25.16, and with systemTempType 0 that becomes 25.16 × 9 / 5 + 32.2 ≈ 77.49.
    ''' </summary>
    Public Sub decodeOtherStuff()
        realTimeData.systemBusVoltage.cal = realTimeData.systemBusVoltage.raw * 5.0 / 1023.0
        realTimeData.systemTemperature.cal = (realTimeData.systemTemperature.raw) * 0.1501 - 49.89
        If (engineData.systemTempType = 0) Then
            realTimeData.systemTemperature.cal = realTimeData.systemTemperature.cal * 9 / 5 + 32.2
        End If
    End Sub
    ''' <summary>
    ''' Requests the data expander readings and stores each one as volts. Success needs a completed
    ''' exchange and a reply of at least 4 header bytes plus two bytes per dataExpander entry.
    ''' </summary>
    Public Function readDataExpanderData() As Boolean
        Dim dataBuffer() As Byte
        Dim blankBuffer() As Byte = New Byte(0) {}
        Dim commandBlock() As Byte = New Byte(4) {}
        Dim success As Boolean = False
        Dim counter As Integer
        Dim index As Integer


        commandBlock(0) = 80
        commandBlock(1) = 69
        commandBlock(2) = 67
        commandBlock(3) = 123
        commandBlock(4) = 0

        If ecuOnline Then
            ' Send and receive share one Try, so unlike ReadTracerData a failed send only returns
            ' False and leaves ecuOnline unchanged.
            Try
                sendingUdpClient.Send(commandBlock, commandBlock.Length)
                dataBuffer = receivingUdpClient.Receive(myIpEndPoint)
                success = True
            Catch
                dataBuffer = blankBuffer
                success = False
            End Try
            If success = True AndAlso dataBuffer.Length < 4 + 2 * (UBound(dataExpander) + 1) Then
                success = False
            End If
            If success = True Then
                counter = 4
                For index = 0 To UBound(dataExpander)
                    ' Each entry is a signed pair, high byte first, in thousandths of a volt, so
                    ' bytes 5 and 220 give 1500 and then 1.5.
                    dataExpander(index).volts = SignedIntConversion(dataBuffer(counter), dataBuffer(counter + 1)) / 1000.0
                    counter = counter + 2
                Next
            End If
        End If
        readDataExpanderData = success
    End Function

    ''' <summary>
    ''' Maps bits 0 to 7 of output1Status to userOutput 0 to 7 and bit 0 of output2Status to
    ''' userOutput 8; for example output1Status 5 sets outputs 0 and 2 and clears the other six.
    ''' </summary>
    Public Sub DecodeUserOutputs()
        Dim bitValue As Byte
        Dim index As Byte
        Dim bitSet As Boolean

        For index = 0 To 7
            ' 2 ^ index yields a Double that is narrowed to Byte; the largest value, 128 at index
            ' 7, still fits.
            bitValue = 2 ^ index
            bitSet = (realTimeData.output1Status And bitValue) = bitValue
            If (bitSet) Then
                realTimeData.userOutput(index) = True
            Else
                realTimeData.userOutput(index) = False
            End If
        Next
        bitSet = (realTimeData.output2Status And 1) = 1
        If (bitSet) Then
            realTimeData.userOutput(8) = True
        Else
            realTimeData.userOutput(8) = False
        End If
    End Sub

    ''' <summary>
    ''' Joins two bytes, high first, into a 16-bit two's-complement value; 255 and 254 give 65534,
    ''' which is above 32767 and becomes 65534 − 65536 = −2.
    ''' </summary>
    Public Function SignedIntConversion(ByVal highByte As Byte, ByVal lowByte As Byte) As Integer
        Dim intValue As UInt16
        Dim value As Int16

        intValue = highByte * 256 + lowByte
        If intValue > Int16.MaxValue Then
            value = intValue - 65536
        Else
            value = intValue
        End If
        SignedIntConversion = value

    End Function

    ''' <summary>
    ''' Reads one byte as a signed value: 0 to 127 stay as they are, and 200 becomes 200 − 256 =
    ''' −56.
    ''' </summary>
    Public Function SignedCharConversion(ByVal unsignedByte As Byte) As Int16
        Dim value As Int16

        If unsignedByte > 127 Then
            value = unsignedByte - 256
        Else
            value = unsignedByte
        End If
        SignedCharConversion = value
    End Function

    ''' <summary>
    ''' Reads the desired lambda table. The reply must be exactly 654 bytes; otherwise arrayData is
    ''' left unchanged and False is returned.
    ''' </summary>
    Public Function ReadDesiredLambdaArray() As Boolean
        Dim dataBuffer() As Byte
        Dim blankBuffer() As Byte = New Byte(0) {}
        Dim commandBlock() As Byte = New Byte(4) {}
        Dim success As Boolean = False
        Dim rpmIndex As Integer
        Dim loadIndex As Integer
        commandBlock(0) = 80
        commandBlock(1) = 69
        commandBlock(2) = 6 ' desired lambda array code
        commandBlock(3) = 124 ' "|"
        commandBlock(4) = 0

        If ecuOnline Then
            ' The send sits outside the Try, so an exception from it reaches the caller instead of
            ' being treated as missing data.
            sendingUdpClient.Send(commandBlock, commandBlock.Length)
            Try
                dataBuffer = receivingUdpClient.Receive(myIpEndPoint)
            Catch
                dataBuffer = blankBuffer
            End Try

            If dataBuffer.Length = 654 Then
                For loadIndex = 0 To arrayData.loadPoints
                    For rpmIndex = 0 To arrayData.rpmPoints
                        ' After the 4-byte header the payload is load-major, with rpmPoints + 1
                        ' bytes per load row and both bounds inclusive; with rpmPoints = 9 the
                        ' cell at load 2, rpm 3 is byte 4 + 2 × 10 + 3 = 27.
                        arrayData.desiredLambda.raw(rpmIndex, loadIndex) = dataBuffer(4 + loadIndex * (arrayData.rpmPoints + 1) + rpmIndex)
                        arrayData.desiredLambda.cal(rpmIndex, loadIndex) = EcuUnitsToLambdaByte(arrayData.desiredLambda.raw(rpmIndex, loadIndex))

                    Next
                Next

                success = True
            End If

        End If
        ReadDesiredLambdaArray = success

    End Function

    ''' <summary>
    ''' Reads the fuel table with the same request shape, 654-byte check and load-major layout as
    ''' ReadDesiredLambdaArray, differing only in command code 4 and the EcuUnitsToFuelTime
    ''' conversion.
    ''' </summary>
    Public Function ReadFuelArray() As Boolean
        Dim dataBuffer() As Byte
        Dim blankBuffer() As Byte = New Byte(0) {}
        Dim commandBlock() As Byte = New Byte(4) {}
        Dim success As Boolean = False
        Dim rpmIndex As Integer
        Dim loadIndex As Integer
        commandBlock(0) = 80
        commandBlock(1) = 69
        commandBlock(2) = 4
        commandBlock(3) = 124 ' "|"
        commandBlock(4) = 0

        If ecuOnline Then
            sendingUdpClient.Send(commandBlock, commandBlock.Length)
            Try
                dataBuffer = receivingUdpClient.Receive(myIpEndPoint)
            Catch
                dataBuffer = blankBuffer
            End Try

            If dataBuffer.Length = 654 Then
                For loadIndex = 0 To arrayData.loadPoints
                    For rpmIndex = 0 To arrayData.rpmPoints
                        arrayData.fuel.raw(rpmIndex, loadIndex) = dataBuffer(4 + loadIndex * (arrayData.rpmPoints + 1) + rpmIndex)
                        arrayData.fuel.cal(rpmIndex, loadIndex) = EcuUnitsToFuelTime(arrayData.fuel.raw(rpmIndex, loadIndex))

                    Next
                Next

                success = True
            End If

        End If
        ReadFuelArray = success

    End Function

    ''' <summary>
    ''' Asks for a reset of the correction table over the bounds i1, i2, j1 and j2 sent in bytes 6
    ''' to 9. The result comes from CheckForOK on the reply from SendUdpData, and False is returned
    ''' when offline.
    ''' </summary>
    Public Function ResetLambdaCorrectionArray(ByVal i1 As Byte, ByVal i2 As Byte, ByVal j1 As Byte, ByVal j2 As Byte) As Boolean
        Dim dataBuffer() As Byte
        Dim blankBuffer() As Byte = New Byte(0) {}
        Dim commandBlock() As Byte = New Byte(10) {}
        Dim success As Boolean = False
        commandBlock(0) = 80 'P
        commandBlock(1) = 69 'E
        commandBlock(2) = 51 'AFR correction array code
        commandBlock(3) = 124 ' "|"
        commandBlock(4) = 0 'sub code
        commandBlock(5) = 4 'completely arbitrary number to ID message
        commandBlock(6) = i1
        commandBlock(7) = i2
        commandBlock(8) = j1
        commandBlock(9) = j2
        commandBlock(10) = 0
        If ecuOnline Then
            dataBuffer = SendUdpData(commandBlock, -1)
            success = CheckForOK(dataBuffer)
        End If
        ResetLambdaCorrectionArray = success

    End Function

    ''' <summary>
    ''' Reads the correction table as signed bytes, so a stored 250 becomes −6; the layout and the
    ''' 654-byte check match the other table readers.
    ''' </summary>
    Public Function ReadAfrCorrectionArray() As Boolean
        Dim dataBuffer() As Byte
        Dim blankBuffer() As Byte = New Byte(0) {}
        Dim commandBlock() As Byte = New Byte(4) {}
        Dim success As Boolean = False
        Dim rpmIndex As Integer
        Dim loadIndex As Integer
        commandBlock(0) = 80
        commandBlock(1) = 69
        commandBlock(2) = 15 'AFR correction array code
        commandBlock(3) = 124 ' "|"
        commandBlock(4) = 0 'sub code

        If ecuOnline Then
            sendingUdpClient.Send(commandBlock, commandBlock.Length)
            Try
                dataBuffer = receivingUdpClient.Receive(myIpEndPoint)
            Catch
                dataBuffer = blankBuffer
            End Try

            If dataBuffer.Length = 654 Then
                For loadIndex = 0 To arrayData.loadPoints
                    For rpmIndex = 0 To arrayData.rpmPoints
                        arrayData.lambdaCorrectionArray(rpmIndex, loadIndex) = SignedCharConversion(dataBuffer(4 + loadIndex * (arrayData.rpmPoints + 1) + rpmIndex))

                    Next
                Next

                success = True
            End If

        End If
        ReadAfrCorrectionArray = success

    End Function

    ''' <summary>
    ''' Sends one action byte in a 27-byte block whose bytes 4 and 5 hold the length 20, high byte
    ''' first, with all bytes after the action left zero. When offline it reports True without
    ''' sending.
    ''' </summary>
    Public Function WriteSwappedArrayAction(ByVal action As Byte) As Boolean
        Dim dataBuffer() As Byte
        Dim length As UShort
        Dim commandBlock() As Byte
        Dim success As Boolean

        If ecuOnline Then
            ' dataChangedFlag is raised before the send, so it stays set even when the ECU does
            ' not acknowledge.
            dataChangedFlag = True
            length = 20
            ReDim commandBlock(length + 6)
            commandBlock(0) = 80
            commandBlock(1) = 69
            commandBlock(2) = 53 'action code
            commandBlock(3) = 124 ' "|"
            commandBlock(4) = HighByteUI(length)
            commandBlock(5) = LowByteUI(length)
            commandBlock(6) = action


            dataBuffer = SendUdpData(commandBlock, -1)
            success = CheckForOK(dataBuffer)

        Else
            success = True
        End If

        WriteSwappedArrayAction = success
    End Function

    ''' <summary>
    ''' Uploads one of the four swapped tables, chosen by index 0 to 3. The 661-byte block is 7
    ''' header bytes followed by the table in the same load-major order the readers use.
    ''' </summary>
    Public Function WritePrimarySecondaryArrays(ByVal writePrimaryFlag As Boolean, ByVal index As Integer) As Boolean
        Dim loadIndex As Integer
        Dim rpmIndex As Integer
        Dim dataIndex As Integer
        Dim length As UShort
        Dim offset As Integer
        Dim dataBuffer() As Byte
        Dim success As Boolean
        Dim commandBlock() As Byte

        ' Primary writes go to slots 0 to 3 and secondary writes to slots 4 to 7, so index 2 with
        ' writePrimaryFlag False is sent as slot 6.
        If writePrimaryFlag Then
            offset = 0
        Else
            offset = 4
        End If

        success = True

        If ecuOnline Then
            dataChangedFlag = True

            ' The block holds length + 7 bytes, and length itself goes out in bytes 4 and 5.
            length = 654
            ReDim commandBlock(length + 6)
            commandBlock(0) = 80
            commandBlock(1) = 69
            commandBlock(2) = 36
            commandBlock(3) = 124 ' "|"
            commandBlock(4) = HighByteUI(length)
            commandBlock(5) = LowByteUI(length)

            commandBlock(6) = index + offset

            dataIndex = 7


            Select Case index
                Case 0
                    For loadIndex = 0 To arrayData.loadPoints
                        For rpmIndex = 0 To arrayData.rpmPoints
                            commandBlock(dataIndex) = arrayData.fuelSwapped(rpmIndex, loadIndex)
                            dataIndex = dataIndex + 1
                        Next
                    Next
                Case 1
                    For loadIndex = 0 To arrayData.loadPoints
                        For rpmIndex = 0 To arrayData.rpmPoints
                            commandBlock(dataIndex) = arrayData.ignitionSwapped(rpmIndex, loadIndex)
                            dataIndex = dataIndex + 1
                        Next
                    Next
                Case 2
                    For loadIndex = 0 To arrayData.loadPoints
                        For rpmIndex = 0 To arrayData.rpmPoints
                            commandBlock(dataIndex) = arrayData.desiredLambdaSwapped(rpmIndex, loadIndex)
                            dataIndex = dataIndex + 1
                        Next
                    Next
                Case 3
                    For loadIndex = 0 To arrayData.loadPoints
                        For rpmIndex = 0 To arrayData.rpmPoints
                            commandBlock(dataIndex) = arrayData.lambdaCorrectionFlagSwapped(rpmIndex, loadIndex)
                            dataIndex = dataIndex + 1
                        Next
                    Next
                ' For any other index a message box is shown, yet the block is still sent with its
                ' payload left unfilled.
                Case Else
                    MsgBox("errorL WritePrimarySecondaryArrays " & index)

            End Select


            dataBuffer = SendUdpData(commandBlock, -1)
            ' Offline the function returns True without sending; online the result depends only on
            ' CheckForOK.
            If Not (CheckForOK(dataBuffer)) Then
                success = False
            End If

        End If
        WritePrimarySecondaryArrays = success
    End Function

    ''' <summary>
    ''' Reads the four swapped tables into the arrayData grids ending in Swapped, using one request
    ''' per table.
    ''' </summary>
    Public Function ReadSwappedArrays() As Boolean


        Dim dataBuffer() As Byte
        Dim blankBuffer() As Byte = New Byte(0) {}
        Dim commandBlock() As Byte = New Byte(7) {}
        Dim success As Boolean = True
        Dim index As Integer
        Dim rpmIndex As Integer
        Dim loadIndex As Integer
        Dim offset As Integer

        ' A set usingSecondaryTablesFlag selects slots 0 to 3, the numbers
        ' WritePrimarySecondaryArrays uses for primary writes; a cleared flag selects slots 4 to
        ' 7.
        If usingSecondaryTablesFlag Then
            offset = 0
        Else
            offset = 4
        End If
        ' A failed table clears success, but the loop still requests the remaining tables, so some
        ' grids may be updated while others are not. When offline each pass only clears success.
        For index = 0 To 3
            commandBlock(0) = 80
            commandBlock(1) = 69
            commandBlock(2) = 18
            commandBlock(3) = 124 ' "|"
            commandBlock(4) = 0
            commandBlock(5) = 1
            commandBlock(6) = index + offset

            If ecuOnline Then
                sendingUdpClient.Send(commandBlock, commandBlock.Length)

                Try
                    dataBuffer = receivingUdpClient.Receive(myIpEndPoint)
                Catch
                    dataBuffer = blankBuffer
                End Try

                If dataBuffer.Length = 654 Then
                    Select Case index
                        Case 0
                            For loadIndex = 0 To arrayData.loadPoints
                                For rpmIndex = 0 To arrayData.rpmPoints
                                    arrayData.fuelSwapped(rpmIndex, loadIndex) = dataBuffer(4 + loadIndex * (arrayData.rpmPoints + 1) + rpmIndex)
                                Next
                            Next
                        Case 1
                            For loadIndex = 0 To arrayData.loadPoints
                                For rpmIndex = 0 To arrayData.rpmPoints
                                    arrayData.ignitionSwapped(rpmIndex, loadIndex) = dataBuffer(4 + loadIndex * (arrayData.rpmPoints + 1) + rpmIndex)
                                Next
                            Next
                        Case 2
                            For loadIndex = 0 To arrayData.loadPoints
                                For rpmIndex = 0 To arrayData.rpmPoints
                                    arrayData.desiredLambdaSwapped(rpmIndex, loadIndex) = dataBuffer(4 + loadIndex * (arrayData.rpmPoints + 1) + rpmIndex)
                                Next
                            Next
                        Case 3
                            For loadIndex = 0 To arrayData.loadPoints
                                For rpmIndex = 0 To arrayData.rpmPoints
                                    arrayData.lambdaCorrectionFlagSwapped(rpmIndex, loadIndex) = dataBuffer(4 + loadIndex * (arrayData.rpmPoints + 1) + rpmIndex)
                                Next
                            Next

                    End Select

                Else
                    success = False
                End If
            Else
                success = False
            End If
        Next

        ReadSwappedArrays = success

    End Function

    ''' <summary>
    ''' Reads the extra array: a 656-byte reply supplies 652 payload bytes, copied into
    ''' engineData.extraArray from reply offset 4.
    ''' </summary>
    Public Function ReadExtraArray() As Boolean
        Dim dataBuffer() As Byte
        Dim blankBuffer() As Byte = New Byte(0) {}
        Dim commandBlock() As Byte = New Byte(4) {}
        Dim success As Boolean = False
        Dim index As Integer
        commandBlock(0) = 80
        commandBlock(1) = 69
        commandBlock(2) = 14 'extra array code
        commandBlock(3) = 124 ' "|"
        commandBlock(4) = 0 'sub code

        If ecuOnline Then
            sendingUdpClient.Send(commandBlock, commandBlock.Length)
            ' The sent and received blocks are echoed to the debug form only while that form is
            ' visible.
            If frmDebug.Visible Then
                frmDebug.displaySendBlock("Extra", commandBlock)
            End If
            Try
                dataBuffer = receivingUdpClient.Receive(myIpEndPoint)
                If frmDebug.Visible Then
                    frmDebug.displayReceiveBlock("Extra", dataBuffer)
                End If
            Catch
                dataBuffer = blankBuffer
            End Try

            If dataBuffer.Length = 656 Then
                For index = 0 To 651
                    engineData.extraArray(index) = dataBuffer(index + 4)
                Next
                success = True
            End If

            ' decodeExtraArray runs after every online attempt, even when the length check fails,
            ' and in that case it decodes whatever extraArray already held.
            decodeExtraArray()
        End If
        ReadExtraArray = success

    End Function

End Module
