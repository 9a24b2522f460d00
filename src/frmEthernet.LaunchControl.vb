''' <summary>
''' Exchanges ECU configuration blocks over UDP, copying fields between fixed byte offsets in a
''' datagram and the shared engineData and arrayData stores. Each Read function sends a short
''' request made of "PE", a command letter and "|", takes the next datagram from receivingUdpClient,
''' and parses it only when its length exactly matches the expected size. Each Write function builds
''' a header of "PE", a letter, "|" and a 16-bit payload size, appends the fields, sends the frame
''' through SendUdpData and returns CheckForOK's verdict on the reply. Every exchange is skipped
''' when ecuOnline is False; reads then return False and writes return True.
''' </summary>
Module frmEthernet

    ''' <summary>
    ''' Requests the MAF sensor settings with command letter H. On a 100-byte reply it fills the MAF
    ''' type, channel, filter, bounds and two 16-point calibration tables in engineData. It returns
    ''' False when offline, when Receive throws, or when the reply length differs, and in those
    ''' cases engineData is left untouched.
    ''' </summary>
    Function readMaf() As Boolean
        ' Used as the reply when Receive throws; its length of 1 can never pass the length check
        ' below, so a failed receive falls through to the False result.
        Dim message(0) As Byte
        Dim transmitMessage(5) As Byte
        Dim returnMessage() As Byte
        Dim headerLength As Integer
        readMaf = False
        ' Bytes 4 and 5 sit where write frames carry the payload size, so a read request announces
        ' an empty payload.
        transmitMessage(0) = Asc("P")
        transmitMessage(1) = Asc("E")
        transmitMessage(2) = Asc("H")
        transmitMessage(3) = Asc("|")
        transmitMessage(4) = 0
        transmitMessage(5) = 0
        If ecuOnline Then
            ' The reply is taken as whatever datagram receivingUdpClient gets next, so requests on
            ' this link must not overlap; Receive also overwrites myIpEndPoint with the sender's
            ' address.
            sendingUdpClient.Send(transmitMessage, transmitMessage.Length)
            Try
                returnMessage = receivingUdpClient.Receive(myIpEndPoint)
            Catch
                returnMessage = message
            End Try
            ' Reply fields start at index 5; a 100-byte reply leaves room for the 7 setting bytes
            ' and 64 table bytes read below, which end at index 75.
            headerLength = 5
            If returnMessage.Length = 100 Then
                readMaf = True


                engineData.mafSensorType = returnMessage(headerLength)
                engineData.mafSensorChannel = returnMessage(headerLength + 1)
                engineData.mafFilterType = returnMessage(headerLength + 2)
                ' Bounds are unsigned big-endian pairs, e.g. bytes 0x03, 0xE8 give 3*256+232 =
                ' 1000; multiplying by the Integer 256 widens the Byte, so it cannot overflow.
                engineData.mafLowerBounds = returnMessage(headerLength + 3) * 256 + returnMessage(headerLength + 4)
                engineData.mafUpperBounds = returnMessage(headerLength + 5) * 256 + returnMessage(headerLength + 6)
                Dim x As Integer
                Dim tempIndex As Integer
                ' Tables begin at index 12: 16 grams-per-second entries fill bytes 12-43, then 16
                ' voltage entries fill bytes 44-75, two bytes each, handed to SignedIntConversion
                ' in message order.
                tempIndex = headerLength + 7
                For x = 0 To 15
                    engineData.mafSensorGramsPerSecCal(x) = SignedIntConversion(returnMessage((tempIndex)), returnMessage((tempIndex) + 1))
                    tempIndex += 2
                Next

                For x = 0 To 15
                    engineData.mafSensorVoltageCal(x) = SignedIntConversion(returnMessage((tempIndex)), returnMessage((tempIndex) + 1))
                    tempIndex += 2
                Next


            End If
        End If
    End Function
    ''' <summary>
    ''' Sends the launch control, speed limit and anti-lag settings as one frame with command letter
    ''' Y. The offsets here must mirror ReadlaunchControl, which reads each field one byte earlier
    ''' because replies carry their data from index 5.
    ''' </summary>
    Function WriteLaunchControl() As Boolean
        'writes launch control config
        Dim payLoadSizeUInt As UInt16
        Dim receivedMessage() As Byte
        Dim m As Integer

        If ecuOnline Then
            ' dataChangedFlag is raised before the send, so it is set even if CheckForOK later
            ' reports failure.
            dataChangedFlag = True
            payLoadSizeUInt = 160
            ' Bound payload+6 gives 167 bytes, 6 header bytes plus 161; the fields below fill
            ' bytes 6-155 and the rest keep their default of zero.
            Dim myMessage(payLoadSizeUInt + 6) As Byte
            myMessage(0) = Asc("P")
            myMessage(1) = Asc("E")
            myMessage(2) = Asc("Y")
            myMessage(3) = Asc("|")
            ' The payload size follows the four header letters as two bytes, with HighByteUI's
            ' result first.
            myMessage(4) = HighByteUI(payLoadSizeUInt)
            myMessage(5) = LowByteUI(payLoadSizeUInt)

            ' Launch control block: 12 bytes at 6-17, with each signed 16-bit value written as
            ' HighByteSI's byte before LowbyteSI's.
            m = 6
            myMessage(m) = engineData.lcEnable
            myMessage(m + 1) = engineData.lcType
            myMessage(m + 2) = engineData.lcArmChannel
            myMessage(m + 3) = engineData.lcArmInvertFlag
            myMessage(m + 4) = HighByteSI(engineData.lcArmValue)
            myMessage(m + 5) = LowbyteSI(engineData.lcArmValue)
            myMessage(m + 6) = engineData.lcStartChannel
            myMessage(m + 7) = engineData.lcStartInvertFlag
            myMessage(m + 8) = HighByteSI(engineData.lcStartValue)
            myMessage(m + 9) = LowbyteSI(engineData.lcStartValue)
            myMessage(m + 10) = HighByteSI(engineData.lcRevLimitRpmDeadBand)
            myMessage(m + 11) = LowbyteSI(engineData.lcRevLimitRpmDeadBand)
            ' Three 8-entry signed tables follow, 16 bytes each, filling bytes 18-65.
            m += 12
            Dim n As Integer
            For n = 0 To 7
                myMessage(m) = HighByteSI(engineData.lcTimeArray(n))
                myMessage(m + 1) = LowbyteSI(engineData.lcTimeArray(n))
                m += 2
            Next
            Dim j As Integer
            For j = 0 To 7
                myMessage(m) = HighByteSI(engineData.lcRevLimitRpmArray(j))
                myMessage(m + 1) = LowbyteSI(engineData.lcRevLimitRpmArray(j))
                m += 2
            Next
            Dim j2 As Integer
            For j2 = 0 To 7
                myMessage(m) = HighByteSI(engineData.lcIgnitionCompArray(j2))
                myMessage(m + 1) = LowbyteSI(engineData.lcIgnitionCompArray(j2))
                m += 2
            Next
            '5 throw away bytes here for future expansion
            myMessage(m) = 0
            myMessage(m + 1) = 0
            myMessage(m + 2) = 0
            myMessage(m + 3) = 0
            myMessage(m + 4) = 0

            ' m moves from 66 past the 5 zero bytes to 71, the start of the speed limit block.
            m += 5

            ' Speed limit block at 71-86; its 16-bit values use the unsigned splitters, matching
            ' the reader's plain high*256+low decode, except slIgnitionAngle, which is signed.
            myMessage(m) = engineData.slEnable
            myMessage(m + 1) = engineData.slType
            myMessage(m + 2) = engineData.slArmChannel
            myMessage(m + 3) = engineData.slArmInvertFlag
            myMessage(m + 4) = engineData.slChannel
            myMessage(m + 5) = HighByteUI(engineData.slMaxSpeed)
            myMessage(m + 6) = LowByteUI(engineData.slMaxSpeed)
            myMessage(m + 7) = HighByteUI(engineData.slDeadBand)
            myMessage(m + 8) = LowByteUI(engineData.slDeadBand)
            myMessage(m + 9) = HighByteUI(engineData.slDistance)
            myMessage(m + 10) = LowByteUI(engineData.slDistance)
            myMessage(m + 11) = HighByteUI(engineData.slPulses)
            myMessage(m + 12) = LowByteUI(engineData.slPulses)
            myMessage(m + 13) = engineData.slFilterType
            myMessage(m + 14) = HighByteSI(engineData.slIgnitionAngle)
            myMessage(m + 15) = LowbyteSI(engineData.slIgnitionAngle)
            '4 throw away bytes here for future expansion
            myMessage(m + 16) = 0
            myMessage(m + 17) = 0
            myMessage(m + 18) = 0
            myMessage(m + 19) = 0

            ' Skips the 16 field bytes plus the 4 zero bytes, landing on 91 for the anti-lag
            ' block.
            m += 20

            ' Anti-lag block: 17 bytes at 91-107, with alTempType at offset 14, between the
            ' rev-limit value and the temperature limit.
            myMessage(m) = engineData.alEnable
            myMessage(m + 1) = engineData.alType
            myMessage(m + 2) = engineData.alArmChannel
            myMessage(m + 3) = engineData.alArmInvertFlag
            myMessage(m + 4) = HighByteSI(engineData.alArmValue)
            myMessage(m + 5) = LowbyteSI(engineData.alArmValue)
            myMessage(m + 6) = engineData.alStartChannel
            myMessage(m + 7) = engineData.alStartInvertFlag
            myMessage(m + 8) = HighByteSI(engineData.alStartValue)
            myMessage(m + 9) = LowbyteSI(engineData.alStartValue)
            myMessage(m + 10) = HighByteSI(engineData.alRevLimitRpmDeadBand)
            myMessage(m + 11) = LowbyteSI(engineData.alRevLimitRpmDeadBand)
            myMessage(m + 12) = HighByteSI(engineData.alRevLimitRpm)
            myMessage(m + 13) = LowbyteSI(engineData.alRevLimitRpm)
            myMessage(m + 14) = engineData.alTempType
            myMessage(m + 15) = HighByteSI(engineData.alTempLimit)
            myMessage(m + 16) = LowbyteSI(engineData.alTempLimit)

            m += 17


            ' Reuses j from the launch control loop; the three anti-lag tables fill bytes 108-155.
            For j = 0 To 7
                myMessage(m) = HighByteSI(engineData.alFuelCompArray(j))
                myMessage(m + 1) = LowbyteSI(engineData.alFuelCompArray(j))
                m += 2
            Next
            Dim k As Integer
            For k = 0 To 7
                myMessage(m) = HighByteSI(engineData.alIgnitionCompArray(k))
                myMessage(m + 1) = LowbyteSI(engineData.alIgnitionCompArray(k))
                m += 2
            Next
            Dim l As Integer
            For l = 0 To 7
                myMessage(m) = HighByteSI(engineData.alLoadArray(l))
                myMessage(m + 1) = LowbyteSI(engineData.alLoadArray(l))
                m += 2
            Next
            ' The result is CheckForOK's verdict on the reply that SendUdpData returns.
            receivedMessage = SendUdpData(myMessage, -1)
            WriteLaunchControl = CheckForOK(receivedMessage)

        Else
            ' When offline nothing is sent and the write counts as successful, unlike the reads,
            ' which return False.
            WriteLaunchControl = True
        End If
    End Function
    Function ReadlaunchControl() As Boolean
        Dim transmitMessage(5) As Byte
        Dim returnMessage() As Byte
        Dim headerLength As Integer
        Dim message(0) As Byte
        ReadlaunchControl = False
        transmitMessage(0) = Asc("P")
        transmitMessage(1) = Asc("E")
        transmitMessage(2) = Asc("I")
        transmitMessage(3) = Asc("|")
        transmitMessage(4) = 0
        transmitMessage(5) = 0
        If ecuOnline Then
            sendingUdpClient.Send(transmitMessage, transmitMessage.Length)
            Try
                returnMessage = receivingUdpClient.Receive(myIpEndPoint)
            Catch
                returnMessage = message
            End Try
            headerLength = 5
            ' Only an exact 160-byte reply is parsed; any other length, including the 1-byte array
            ' from a failed receive, leaves engineData as it was and returns False.
            If returnMessage.Length = 160 Then
                ReadlaunchControl = True


                engineData.lcEnable = returnMessage(headerLength)
                engineData.lcType = returnMessage(headerLength + 1)
                engineData.lcArmChannel = returnMessage(headerLength + 2)
                engineData.lcArmInvertFlag = returnMessage(headerLength + 3)
                ' Signed fields pass the byte at the lower offset first, the position
                ' WriteLaunchControl fills from HighByteSI.
                engineData.lcArmValue = SignedIntConversion(returnMessage(headerLength + 4), returnMessage(headerLength + 5))
                engineData.lcStartChannel = returnMessage(headerLength + 6)
                engineData.lcStartInvertFlag = returnMessage(headerLength + 7)
                engineData.lcStartValue = SignedIntConversion(returnMessage(headerLength + 8), returnMessage(headerLength + 9))
                engineData.lcRevLimitRpmDeadBand = SignedIntConversion(returnMessage(headerLength + 10), returnMessage(headerLength + 11))
                ' The cursor moves from 5 to 17 for the three tables, each 8 entries of two bytes,
                ' ending at 65.
                headerLength += 12
                Dim j As Integer
                For j = 0 To 7
                    engineData.lcTimeArray(j) = SignedIntConversion(returnMessage((headerLength)), returnMessage((headerLength) + 1))
                    headerLength += 2
                Next
                Dim i As Integer
                For i = 0 To 7
                    engineData.lcRevLimitRpmArray(i) = SignedIntConversion(returnMessage((headerLength)), returnMessage((headerLength) + 1))
                    headerLength += 2
                Next
                Dim i2 As Integer
                For i2 = 0 To 7
                    engineData.lcIgnitionCompArray(i2) = SignedIntConversion(returnMessage((headerLength)), returnMessage((headerLength) + 1))
                    headerLength += 2
                Next

                ' Skips the 5 expansion bytes, so the speed limit block starts at 70, one less
                ' than its write offset of 71.
                headerLength += 5

                engineData.slEnable = returnMessage(headerLength)
                engineData.slType = returnMessage(headerLength + 1)
                engineData.slArmChannel = returnMessage(headerLength + 2)
                engineData.slArmInvertFlag = returnMessage(headerLength + 3)
                engineData.slChannel = returnMessage(headerLength + 4)
                ' Unsigned speed-limit values decode as high*256+low, e.g. 0x01, 0x2C gives 300.
                engineData.slMaxSpeed = returnMessage(headerLength + 5) * 256 + returnMessage(headerLength + 6)
                engineData.slDeadBand = returnMessage(headerLength + 7) * 256 + returnMessage(headerLength + 8)
                engineData.slDistance = returnMessage(headerLength + 9) * 256 + returnMessage(headerLength + 10)
                engineData.slPulses = returnMessage(headerLength + 11) * 256 + returnMessage(headerLength + 12)
                engineData.slFilterType = returnMessage(headerLength + 13)
                engineData.slIgnitionAngle = SignedIntConversion(returnMessage(headerLength + 14), returnMessage(headerLength + 15))

                ' Advances past the 16 speed-limit bytes and 4 expansion bytes, to 90.
                headerLength += 20

                engineData.alEnable = returnMessage(headerLength)
                engineData.alType = returnMessage(headerLength + 1)
                engineData.alArmChannel = returnMessage(headerLength + 2)
                engineData.alArmInvertFlag = returnMessage(headerLength + 3)
                engineData.alArmValue = SignedIntConversion(returnMessage(headerLength + 4), returnMessage(headerLength + 5))
                engineData.alStartChannel = returnMessage(headerLength + 6)
                engineData.alStartInvertFlag = returnMessage(headerLength + 7)
                engineData.alStartValue = SignedIntConversion(returnMessage(headerLength + 8), returnMessage(headerLength + 9))
                engineData.alRevLimitRpmDeadBand = SignedIntConversion(returnMessage(headerLength + 10), returnMessage(headerLength + 11))
                engineData.alRevLimitRpm = SignedIntConversion(returnMessage(headerLength + 12), returnMessage(headerLength + 13))
                ' alTempLimit is read from offsets 15-16 before alTempType at 14; each read uses a
                ' fixed offset, so the order does not matter.
                engineData.alTempLimit = SignedIntConversion(returnMessage(headerLength + 15), returnMessage(headerLength + 16))
                engineData.alTempType = returnMessage(headerLength + 14)
                ' The anti-lag tables start at 107 and end at 154, inside the 160-byte reply.
                headerLength += 17
                Dim k As Integer
                For k = 0 To 7
                    engineData.alFuelCompArray(k) = SignedIntConversion(returnMessage((headerLength)), returnMessage((headerLength) + 1))
                    headerLength += 2
                Next

                Dim j2 As Integer
                For j2 = 0 To 7
                    engineData.alIgnitionCompArray(j2) = SignedIntConversion(returnMessage((headerLength)), returnMessage((headerLength) + 1))
                    headerLength += 2
                Next
                Dim k2 As Integer
                For k2 = 0 To 7
                    engineData.alLoadArray(k2) = SignedIntConversion(returnMessage((headerLength)), returnMessage((headerLength) + 1))
                    headerLength += 2
                Next

            End If
        End If
    End Function
    ''' <summary>
    ''' Sends the UAV settings and the other-IP settings as one frame with command letter Z. The
    ''' fields fill bytes 6-22 of the 107-byte array and the rest stay zero; ReadUav reads each at
    ''' one byte lower.
    ''' </summary>
    Function WriteUav() As Boolean
        'writes UAV config
        Dim payLoadSizeUInt As UInt16
        Dim receivedMessage() As Byte
        Dim m As Integer
        Debug.Print("WriteUav")
        If ecuOnline Then
            dataChangedFlag = True
            payLoadSizeUInt = 100
            Dim myMessage(payLoadSizeUInt + 6) As Byte
            myMessage(0) = Asc("P")
            myMessage(1) = Asc("E")
            myMessage(2) = Asc("Z")
            myMessage(3) = Asc("|")
            myMessage(4) = HighByteUI(payLoadSizeUInt)
            myMessage(5) = LowByteUI(payLoadSizeUInt)
            m = 6

            myMessage(m) = engineData.uavEnable
            myMessage(m + 1) = engineData.uavCylinderTemp1Channel
            myMessage(m + 2) = engineData.uavCylinderTemp2Channel
            myMessage(m + 3) = engineData.uavExhaustTemp1Channel
            myMessage(m + 4) = engineData.uavExhaustTemp2Channel
            ' Fuel flow rate and correction factor are unsigned 16-bit values, with HighByteUI's
            ' byte first, as ReadUav's high*256+low decode expects.
            myMessage(m + 5) = HighByteUI(engineData.uavFuelFlowRate)
            myMessage(m + 6) = LowByteUI(engineData.uavFuelFlowRate)
            myMessage(m + 7) = HighByteUI(engineData.uavFuelCorrectionMaxFactor)
            myMessage(m + 8) = LowByteUI(engineData.uavFuelCorrectionMaxFactor)
            myMessage(m + 9) = engineData.uavFuelPressureRefFlag
            myMessage(m + 10) = engineData.uavFuelResetPort
            '1 free byte
            myMessage(m + 11) = 0
            myMessage(m + 12) = engineData.otherIpEnable
            ' The four address bytes go in array order 0-3, the same order ReadUav restores them.
            myMessage(m + 13) = engineData.otherIpAddress(0)
            myMessage(m + 14) = engineData.otherIpAddress(1)
            myMessage(m + 15) = engineData.otherIpAddress(2)
            myMessage(m + 16) = engineData.otherIpAddress(3)

            receivedMessage = SendUdpData(myMessage, -1)
            WriteUav = CheckForOK(receivedMessage)
        Else
            WriteUav = True
        End If

    End Function
    ''' <summary>
    ''' Requests the UAV settings with command letter J. On an exact 100-byte reply it copies fields
    ''' from index 5 onward into engineData, skipping byte 16, which lines up with the zero byte
    ''' WriteUav puts at 17.
    ''' </summary>
    Function ReadUav() As Boolean
        Dim transmitMessage(5) As Byte
        Dim returnMessage() As Byte
        Dim headerLength As Integer
        Dim message(0) As Byte
        ReadUav = False
        transmitMessage(0) = Asc("P")
        transmitMessage(1) = Asc("E")
        transmitMessage(2) = Asc("J")
        transmitMessage(3) = Asc("|")
        transmitMessage(4) = 0
        transmitMessage(5) = 0
        If ecuOnline Then
            sendingUdpClient.Send(transmitMessage, transmitMessage.Length)
            Try
                returnMessage = receivingUdpClient.Receive(myIpEndPoint)
            Catch
                returnMessage = message
            End Try
            headerLength = 5
            If returnMessage.Length = 100 Then
                ReadUav = True

                engineData.uavEnable = returnMessage(headerLength)
                engineData.uavCylinderTemp1Channel = returnMessage(headerLength + 1)
                engineData.uavCylinderTemp2Channel = returnMessage(headerLength + 2)
                engineData.uavExhaustTemp1Channel = returnMessage(headerLength + 3)
                engineData.uavExhaustTemp2Channel = returnMessage(headerLength + 4)
                ' e.g. bytes 0x00, 0x64 yield a flow rate of 100.
                engineData.uavFuelFlowRate = returnMessage(headerLength + 5) * 256 + returnMessage(headerLength + 6)
                engineData.uavFuelCorrectionMaxFactor = returnMessage(headerLength + 7) * 256 + returnMessage(headerLength + 8)
                engineData.uavFuelPressureRefFlag = returnMessage(headerLength + 9)
                engineData.uavFuelResetPort = returnMessage(headerLength + 10)
                '1 free byte
                engineData.otherIpEnable = returnMessage(headerLength + 12)
                engineData.otherIpAddress(0) = returnMessage(headerLength + 13)
                engineData.otherIpAddress(1) = returnMessage(headerLength + 14)
                engineData.otherIpAddress(2) = returnMessage(headerLength + 15)
                engineData.otherIpAddress(3) = returnMessage(headerLength + 16)
                ' Debug output only; it shows the enable flag and the address as dotted octets.
                Debug.Print("read IP " & engineData.otherIpEnable & " " & engineData.otherIpAddress(0) & "." _
                            & engineData.otherIpAddress(1) & "." & engineData.otherIpAddress(2) & "." & engineData.otherIpAddress(3))

            End If
        End If
    End Function
    ''' <summary>
    ''' Requests the lambda correction flag table with command letter K and fills
    ''' arrayData.lambdaCorrectionFlagArray from a 654-byte reply. Unlike the other reads, its
    ''' request is only 5 bytes, its data start at reply index 4, and True is set only after the
    ''' copy.
    ''' </summary>
    Function ReadLambdaCorrectionFlagArray() As Boolean
        Dim message(0) As Byte
        Dim transmitMessage(4) As Byte
        Dim returnMessage() As Byte
        Dim rpmIndex As Integer
        Dim loadIndex As Integer
        ReadLambdaCorrectionFlagArray = False
        transmitMessage(0) = Asc("P")
        transmitMessage(1) = Asc("E")
        transmitMessage(2) = Asc("K")
        transmitMessage(3) = Asc("|")
        transmitMessage(4) = 0
        If ecuOnline Then
            sendingUdpClient.Send(transmitMessage, transmitMessage.Length)
            Try
                returnMessage = receivingUdpClient.Receive(myIpEndPoint)
            Catch
                returnMessage = message
            End Try
            ' Cells are stored load-major, with rpmPoints+1 bytes per load row and the rpm index
            ' varying fastest; e.g. with rpmPoints = 15, cell (rpm 3, load 2) is at 4 + 2*16 + 3 =
            ' 39. Both loops are inclusive, so rpmPoints and loadPoints are the highest indexes,
            ' not counts.
            If returnMessage.Length = 654 Then
                For loadIndex = 0 To arrayData.loadPoints
                    For rpmIndex = 0 To arrayData.rpmPoints
                        arrayData.lambdaCorrectionFlagArray(rpmIndex, loadIndex) = returnMessage(4 + (loadIndex * (arrayData.rpmPoints + 1)) + rpmIndex)
                    Next
                Next
                ReadLambdaCorrectionFlagArray = True
            End If
        End If
    End Function
    ''' <summary>
    ''' Sends the whole lambda correction flag table with command letter [, one byte per cell, in
    ''' the same load-major order that ReadLambdaCorrectionFlagArray decodes.
    ''' </summary>
    Function WriteLambdaCorrectionFlagArray() As Boolean
        Dim payLoadSizeUInt As UInt16
        Dim receivedMessage() As Byte
        Dim m As Integer
        Dim x As Integer
        Dim y As Integer
        If ecuOnline Then
            dataChangedFlag = True
            payLoadSizeUInt = 654
            ' Bound payload+5 gives 660 bytes: the 6-byte header plus 654 payload bytes.
            Dim myMessage(payLoadSizeUInt + 5) As Byte
            WriteLambdaCorrectionFlagArray = False
            myMessage(0) = Asc("P")
            myMessage(1) = Asc("E")
            myMessage(2) = Asc("[")
            myMessage(3) = Asc("|")
            myMessage(4) = HighByteUI(payLoadSizeUInt)
            myMessage(5) = LowByteUI(payLoadSizeUInt)
            m = 6

            ' The outer loop walks the second dimension (load) and the inner loop the first (rpm),
            ' so rpm varies fastest. The bounds come from UBound of the array itself rather than
            ' from arrayData.rpmPoints and loadPoints.
            For x = 0 To UBound(arrayData.lambdaCorrectionFlagArray, 2)
                For y = 0 To UBound(arrayData.lambdaCorrectionFlagArray, 1)
                    myMessage(m) = arrayData.lambdaCorrectionFlagArray(y, x)
                    m += 1
                Next
            Next
            receivedMessage = SendUdpData(myMessage, -1)
            WriteLambdaCorrectionFlagArray = CheckForOK(receivedMessage)
        Else
            WriteLambdaCorrectionFlagArray = True
        End If
    End Function
    ''' <summary>
    ''' Sends the charge-time table with command letter \: five rpm breakpoints, five voltage
    ''' breakpoints, then a 5x5 grid of single-byte values.
    ''' </summary>
    Function WriteChargeTime() As Boolean
        Dim payLoadSizeUInt As UInt16
        Dim receivedMessage() As Byte
        Dim m As Integer
        Dim i As Integer
        Dim j As Integer

        If ecuOnline Then
            dataChangedFlag = True
            payLoadSizeUInt = 100
            Dim myMessage(payLoadSizeUInt + 6) As Byte
            myMessage(0) = Asc("P")
            myMessage(1) = Asc("E")
            myMessage(2) = Asc("\")
            myMessage(3) = Asc("|")
            myMessage(4) = HighByteUI(payLoadSizeUInt)
            myMessage(5) = LowByteUI(payLoadSizeUInt)
            m = 6

            ' Breakpoints are unsigned 16-bit pairs, with the rpm values at bytes 6-15 and the
            ' voltage values at bytes 16-25.
            myMessage(m) = HighByteUI(engineData.chargeTimeRpmArray(0))
            myMessage(m + 1) = LowByteUI(engineData.chargeTimeRpmArray(0))
            myMessage(m + 2) = HighByteUI(engineData.chargeTimeRpmArray(1))
            myMessage(m + 3) = LowByteUI(engineData.chargeTimeRpmArray(1))
            myMessage(m + 4) = HighByteUI(engineData.chargeTimeRpmArray(2))
            myMessage(m + 5) = LowByteUI(engineData.chargeTimeRpmArray(2))
            myMessage(m + 6) = HighByteUI(engineData.chargeTimeRpmArray(3))
            myMessage(m + 7) = LowByteUI(engineData.chargeTimeRpmArray(3))
            myMessage(m + 8) = HighByteUI(engineData.chargeTimeRpmArray(4))
            myMessage(m + 9) = LowByteUI(engineData.chargeTimeRpmArray(4))
            myMessage(m + 10) = HighByteUI(engineData.chargeTimeVoltArray(0))
            myMessage(m + 11) = LowByteUI(engineData.chargeTimeVoltArray(0))
            myMessage(m + 12) = HighByteUI(engineData.chargeTimeVoltArray(1))
            myMessage(m + 13) = LowByteUI(engineData.chargeTimeVoltArray(1))
            myMessage(m + 14) = HighByteUI(engineData.chargeTimeVoltArray(2))
            myMessage(m + 15) = LowByteUI(engineData.chargeTimeVoltArray(2))
            myMessage(m + 16) = HighByteUI(engineData.chargeTimeVoltArray(3))
            myMessage(m + 17) = LowByteUI(engineData.chargeTimeVoltArray(3))
            myMessage(m + 18) = HighByteUI(engineData.chargeTimeVoltArray(4))
            myMessage(m + 19) = LowByteUI(engineData.chargeTimeVoltArray(4))
            m += 20

            ' The 25 grid cells fill bytes 26-50, one byte each, with the first index outer, the
            ' same order ReadChargeTime uses.
            For i = 0 To 4
                For j = 0 To 4
                    myMessage(m) = engineData.chargeTimeValueArray(i, j)
                    m += 1
                Next
            Next

            receivedMessage = SendUdpData(myMessage, -1)
            WriteChargeTime = CheckForOK(receivedMessage)
        Else
            WriteChargeTime = True
        End If

    End Function
    ''' <summary>
    ''' Requests the charge-time table with command letter M. On an exact 100-byte reply it decodes
    ''' ten unsigned breakpoints from index 5 and the 5x5 grid from index 25.
    ''' </summary>
    Function ReadChargeTime() As Boolean
        Dim transmitMessage(5) As Byte
        Dim returnMessage() As Byte
        Dim m As Integer
        Dim i As Integer
        Dim message(0) As Byte
        ReadChargeTime = False
        transmitMessage(0) = Asc("P")
        transmitMessage(1) = Asc("E")
        transmitMessage(2) = Asc("M")
        transmitMessage(3) = Asc("|")
        transmitMessage(4) = 0
        transmitMessage(5) = 0
        If ecuOnline Then
            sendingUdpClient.Send(transmitMessage, transmitMessage.Length)
            Try
                returnMessage = receivingUdpClient.Receive(myIpEndPoint)
            Catch
                returnMessage = message
            End Try
            m = 5
            If returnMessage.Length = 100 Then
                ReadChargeTime = True

                engineData.chargeTimeRpmArray(0) = returnMessage(m) * 256 + returnMessage(m + 1)
                engineData.chargeTimeRpmArray(1) = returnMessage(m + 2) * 256 + returnMessage(m + 3)
                engineData.chargeTimeRpmArray(2) = returnMessage(m + 4) * 256 + returnMessage(m + 5)
                engineData.chargeTimeRpmArray(3) = returnMessage(m + 6) * 256 + returnMessage(m + 7)
                engineData.chargeTimeRpmArray(4) = returnMessage(m + 8) * 256 + returnMessage(m + 9)
                engineData.chargeTimeVoltArray(0) = returnMessage(m + 10) * 256 + returnMessage(m + 11)
                engineData.chargeTimeVoltArray(1) = returnMessage(m + 12) * 256 + returnMessage(m + 13)
                engineData.chargeTimeVoltArray(2) = returnMessage(m + 14) * 256 + returnMessage(m + 15)
                engineData.chargeTimeVoltArray(3) = returnMessage(m + 16) * 256 + returnMessage(m + 17)
                engineData.chargeTimeVoltArray(4) = returnMessage(m + 18) * 256 + returnMessage(m + 19)
                m += 20
                Dim j As Integer
                For j = 0 To 4
                    For i = 0 To 4
                        ' The loop names are swapped relative to WriteChargeTime, but j, the outer
                        ' variable, is still the first index, so cell (j, i) comes from 25 + j*5 +
                        ' i; e.g. (2, 3) reads index 38.
                        engineData.chargeTimeValueArray(j, i) = returnMessage(m)
                        m += 1
                    Next
                Next

            End If
        End If
    End Function

    ''' <summary>
    ''' Sends the digital-input fuel and ignition compensation settings with command letter ]. Each
    ''' part is an enable, filter and invert byte followed by seven signed 16-bit values.
    ''' </summary>
    Function WriteDigitalInputComp() As Boolean
        Dim payLoadSizeUInt As UInt16
        Dim receivedMessage() As Byte
        Dim m As Integer
        Dim i As Integer

        If ecuOnline Then
            dataChangedFlag = True
            payLoadSizeUInt = 100
            Dim myMessage(payLoadSizeUInt + 6) As Byte
            myMessage(0) = Asc("P")
            myMessage(1) = Asc("E")
            myMessage(2) = Asc("]")
            myMessage(3) = Asc("|")
            myMessage(4) = HighByteUI(payLoadSizeUInt)
            myMessage(5) = LowByteUI(payLoadSizeUInt)
            m = 6

            myMessage(m) = engineData.digitalInputFuelCompEnable
            myMessage(m + 1) = engineData.digitalInputFuelCompFilter
            myMessage(m + 2) = engineData.digitalInputFuelCompInvertFlag
            ' The fuel settings sit at bytes 6-8 and the fuel values at bytes 9-22.
            m += 3

            For i = 0 To 6
                myMessage(m) = HighByteSI(engineData.digitalInputFuelComp(i))
                myMessage(m + 1) = LowbyteSI(engineData.digitalInputFuelComp(i))
                m += 2
            Next

            myMessage(m) = engineData.digitalInputIgnCompEnable
            myMessage(m + 1) = engineData.digitalInputIgnCompFilter
            myMessage(m + 2) = engineData.digitalInputIgnCompInvertFlag

            ' The ignition values start at 26, after the three ignition setting bytes at 23-25,
            ' and end at 39; bytes 40-106 stay zero.
            m += 3

            For i = 0 To 6
                myMessage(m) = HighByteSI(engineData.digitalInputIgnComp(i))
                myMessage(m + 1) = LowbyteSI(engineData.digitalInputIgnComp(i))
                m += 2
            Next

            receivedMessage = SendUdpData(myMessage, -1)
            WriteDigitalInputComp = CheckForOK(receivedMessage)

        Else
            WriteDigitalInputComp = True
        End If
    End Function

End Module
