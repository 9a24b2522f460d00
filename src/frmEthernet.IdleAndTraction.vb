' Exchanges idle-valve, traction-control and user-channel settings with the ECU over UDP. It moves
' values between fixed byte positions in datagrams and the shared engineData structure. Reads send
' a five-byte request: "PE", a type byte, "|" and a zero. They unpack the reply only if it has
' exactly the expected length. Writes build a "PE" type "|" header plus a two-byte length,
' serialize the fields, send the packet through SendUdpData and judge success with CheckForOK. No
' function touches the network unless ecuOnline is set, and both writes raise dataChangedFlag
' before sending.
Option Strict Off
Option Explicit On

Imports System.Math
Imports System.Net
Imports System.Net.Sockets
Imports System

Partial Module frmEthernet
#Region "idle valve"

    ''' <summary>
    ''' Fetches the idle-valve settings and unpacks them into engineData. Returns True only when a
    ''' 200-byte reply arrived and was decoded. Returns False when offline, when the receive threw,
    ''' or when the reply had any other length.
    ''' </summary>
    Public Function ReadIdle() As Boolean
        Dim sendData(4) As Byte
        Dim receivedData As Byte() = New Byte(0) {}
        ReadIdle = False    'set to false in case we jump out early
        'idle data
        sendData(0) = Asc("P")
        sendData(1) = Asc("E")
        sendData(2) = Asc("D")
        sendData(3) = Asc("|")
        ' The request is just the four command characters and this zero byte.
        sendData(4) = 0


        If (ecuOnline) Then
            ' The request goes out on sendingUdpClient but the reply is taken from
            ' receivingUdpClient, so both must be ready before this is called. Receive blocks
            ' until a datagram arrives or the socket raises an error, and it overwrites
            ' myIpEndPoint with the sender's address.
            sendingUdpClient.Send(sendData, sendData.Length)
            Try
                receivedData = receivingUdpClient.Receive(myIpEndPoint)

            Catch
                ' On any receive failure receivedData keeps the one-byte placeholder, so the
                ' length test below fails and the function returns False instead of throwing.
                receivedData = receivedData
            End Try

            ' The exact length is the only check on the reply; a datagram of any other size leaves
            ' engineData untouched.
            If (receivedData.Length = 200) Then
                ' Reply fields start at index 5, so setting n sits at reply byte 5 + n.
                ' Single-byte settings are copied as they are, and each two-byte value is passed
                ' to SignedIntConversion with its earlier byte first.
                Dim dataOffset As Integer = 5
                engineData.iacEnable = receivedData(dataOffset)
                engineData.iacPolarity = receivedData(dataOffset + 1)
                engineData.iacType = receivedData(dataOffset + 2)
                engineData.iacMode = receivedData(dataOffset + 3)

                engineData.iacDesiredPositionManual = SignedIntConversion(receivedData(dataOffset + 4), receivedData(dataOffset + 5))
                engineData.iacGainP = SignedIntConversion(receivedData(dataOffset + 6), receivedData(dataOffset + 7))
                engineData.iacGainI = SignedIntConversion(receivedData(dataOffset + 8), receivedData(dataOffset + 9))
                engineData.iacGainD = SignedIntConversion(receivedData(dataOffset + 10), receivedData(dataOffset + 11))
                engineData.iacRpmDeadBand = SignedIntConversion(receivedData(dataOffset + 12), receivedData(dataOffset + 13))
                engineData.iacMaxLoad = SignedIntConversion(receivedData(dataOffset + 14), receivedData(dataOffset + 15))
                engineData.iacRpmStart = SignedIntConversion(receivedData(dataOffset + 16), receivedData(dataOffset + 17))
                engineData.iacMinPosition = SignedIntConversion(receivedData(dataOffset + 18), receivedData(dataOffset + 19))
                engineData.iacMaxPosition = SignedIntConversion(receivedData(dataOffset + 20), receivedData(dataOffset + 21))
                engineData.iacStartTime = SignedIntConversion(receivedData(dataOffset + 22), receivedData(dataOffset + 23))
                engineData.iacRpmFilterType = receivedData(dataOffset + 24)
                engineData.iacLoadType = receivedData(dataOffset + 25)
                engineData.iacFiveWireUserOtherPortsFlag = receivedData(dataOffset + 26)
                engineData.iacTempType = receivedData(dataOffset + 27)
                engineData.iacRangeExtender = receivedData(dataOffset + 28)
                Dim ind As Integer
                Dim dataIndex As Integer
                dataIndex = dataOffset + 29
                ' Seven RPM bump values, two bytes each, occupy dataOffset+29 through +42, which
                ' is why iacMaxRpm is read at +43.
                For ind = 0 To 6
                    engineData.iacRpmBump(ind) = SignedIntConversion(receivedData(dataIndex), receivedData(dataIndex + 1))
                    dataIndex = dataIndex + 2
                Next ind

                engineData.iacMaxRpm = SignedIntConversion(receivedData(dataOffset + 43), receivedData(dataOffset + 44))
                engineData.iacPowerLevelType = receivedData(dataOffset + 45)
                engineData.iacStepRateType = receivedData(dataOffset + 46)
                engineData.iacIgnCompEnable = receivedData(dataOffset + 47)
                engineData.iacControlTime = receivedData(dataOffset + 48)


                ' Byte dataOffset+49 is never read. From here dataIndex carries on block by block:
                ' load breakpoints +50..+57, park table +58..+89, temperature axis +90..+105,
                ' target RPM +106..+121, start positions +122..+129.
                dataIndex = dataOffset + 50
                For ind = 0 To 3
                    engineData.iacLoadArray(ind) = SignedIntConversion(receivedData(dataIndex), receivedData(dataIndex + 1))
                    dataIndex = dataIndex + 2
                Next ind

                ' The park table is filled row by row, one byte per cell, 4 x 8 = 32 bytes.
                For inda = 0 To 3
                    For indb = 0 To 7
                        engineData.iacParkArray(inda, indb) = receivedData(dataIndex)
                        dataIndex = dataIndex + 1
                    Next indb
                Next inda
                'temp array
                For ind = 0 To 7
                    engineData.iacTempArray(ind) = SignedIntConversion(receivedData(dataIndex), receivedData(dataIndex + 1))
                    dataIndex = dataIndex + 2
                Next ind

                'idle rpm array
                For ind = 0 To 7
                    engineData.iacTargetRpmArray(ind) = SignedIntConversion(receivedData(dataIndex), receivedData(dataIndex + 1))
                    dataIndex = dataIndex + 2
                Next ind

                'start position array
                For ind = 0 To 7
                    engineData.iacStartPositionArray(ind) = receivedData(dataIndex)
                    dataIndex = dataIndex + 1
                Next ind

                ' With the layout above dataIndex is now 135 (5 + 130), so the disable and
                ' adaptive settings occupy reply bytes 135 to 141.
                engineData.iacDisableChannel = receivedData(dataIndex)
                engineData.iacDisableCondition = receivedData(dataIndex + 1)
                engineData.iacDisableValue = SignedIntConversion(receivedData(dataIndex + 2), receivedData(dataIndex + 3))
                engineData.iacAdaptiveEnable = receivedData(dataIndex + 4)
                engineData.iacAdaptiveMinTemp = SignedIntConversion(receivedData(dataIndex + 5), receivedData(dataIndex + 6))

                ' Moving by 8 also passes byte 142, so the ignition target error array starts at
                ' 143 and the ignition comp array at 159.
                dataIndex = dataIndex + 8


                'ignition target error array
                For ind = 0 To 7
                    engineData.iacIgnTargetErrorArray(ind) = SignedIntConversion(receivedData(dataIndex), receivedData(dataIndex + 1))
                    dataIndex = dataIndex + 2
                Next ind


                'ignition comp array
                For ind = 0 To 7
                    engineData.iacIgnCompArray(ind) = SignedIntConversion(receivedData(dataIndex), receivedData(dataIndex + 1))
                    dataIndex = dataIndex + 2
                Next ind

                ' dataIndex is 175 here, so the remaining fields end at byte 185, inside the
                ' 200-byte reply.
                engineData.iacAdaptivePosition = SignedIntConversion(receivedData(dataIndex), receivedData(dataIndex + 1))
                engineData.iacAdaptiveMaxTemp = SignedIntConversion(receivedData(dataIndex + 2), receivedData(dataIndex + 3))

                ' Update rates are rebuilt as unsigned values rather than through
                ' SignedIntConversion, so they span 0 to 65535. For example, bytes 1 and 44 give 1
                ' * 256 + 44 = 300.
                engineData.iacUpdateRatePark = (CInt(receivedData(dataIndex + 4)) * 256 + CInt(receivedData(dataIndex + 5)))
                engineData.iacUpdateRateIncrease = (CInt(receivedData(dataIndex + 6)) * 256 + CInt(receivedData(dataIndex + 7)))
                engineData.iacUpdateRateDecrease = (CInt(receivedData(dataIndex + 8)) * 256 + CInt(receivedData(dataIndex + 9)))

                engineData.iacResetHomeChannel = receivedData(dataIndex + 10)


                ReadIdle = True
            End If
        End If

    End Function


    ''' <summary>
    ''' Serializes the idle settings from engineData into a "PE#|" packet and sends it. Returns
    ''' CheckForOK's verdict on the reply, or True when offline so callers see no error without a
    ''' connection. resetFlag changes only one payload byte.
    ''' </summary>
    Public Function WriteIdle(Optional ByVal resetFlag As Boolean = False) As Boolean
        Dim byteCount As UShort
        Dim sendData() As Byte
        Dim offset As Integer
        Dim responseData() As Byte
        If (ecuOnline) Then
            ' This is raised before the packet is built, so it stays set even if the ECU rejects
            ' the write.
            dataChangedFlag = True  'set change byte

            byteCount = 200
            ' ReDim takes an upper bound, so the buffer holds 207 bytes (indices 0 to 206): six
            ' header bytes followed by the payload. Slots that are never assigned stay zero.
            ReDim sendData(byteCount + 6)
            sendData(0) = Asc("P")
            sendData(1) = Asc("E")
            sendData(2) = Asc("#")
            sendData(3) = Asc("|")
            'high byte of length
            sendData(4) = HighByteUI(byteCount)
            'low byte of length
            sendData(5) = LowByteUI(byteCount)
            ' Payload field n lands at packet index 6 + n, after the four command characters and
            ' the two length bytes.
            offset = 6
            sendData(offset) = engineData.iacEnable
            sendData(offset + 1) = engineData.iacPolarity
            sendData(offset + 2) = engineData.iacType
            sendData(offset + 3) = engineData.iacMode

            sendData(offset + 4) = HighByteSI(engineData.iacDesiredPositionManual)
            sendData(offset + 5) = LowbyteSI(engineData.iacDesiredPositionManual)
            sendData(offset + 6) = HighByteSI(engineData.iacGainP)
            sendData(offset + 7) = LowbyteSI(engineData.iacGainP)
            sendData(offset + 8) = HighByteSI(engineData.iacGainI)
            sendData(offset + 9) = LowbyteSI(engineData.iacGainI)
            sendData(offset + 10) = HighByteSI(engineData.iacGainD)
            sendData(offset + 11) = LowbyteSI(engineData.iacGainD)
            sendData(offset + 12) = HighByteSI(engineData.iacRpmDeadBand)
            sendData(offset + 13) = LowbyteSI(engineData.iacRpmDeadBand)

            sendData(offset + 14) = HighByteSI(engineData.iacMaxLoad)
            sendData(offset + 15) = LowbyteSI(engineData.iacMaxLoad)
            sendData(offset + 16) = HighByteSI(engineData.iacRpmStart)
            sendData(offset + 17) = LowbyteSI(engineData.iacRpmStart)
            sendData(offset + 18) = HighByteSI(engineData.iacMinPosition)
            sendData(offset + 19) = LowbyteSI(engineData.iacMinPosition)
            sendData(offset + 20) = HighByteSI(engineData.iacMaxPosition)
            sendData(offset + 21) = LowbyteSI(engineData.iacMaxPosition)
            ' The start time is packed with the unsigned byte helpers, unlike the signed pairs
            ' around it.
            sendData(offset + 22) = HighByteUI(engineData.iacStartTime)
            sendData(offset + 23) = LowByteUI(engineData.iacStartTime)
            sendData(offset + 24) = engineData.iacRpmFilterType
            sendData(offset + 25) = engineData.iacLoadType
            sendData(offset + 26) = engineData.iacFiveWireUserOtherPortsFlag
            sendData(offset + 27) = engineData.iacTempType
            sendData(offset + 28) = engineData.iacRangeExtender
            sendData(offset + 29) = HighByteSI(engineData.iacRpmBump(0))
            sendData(offset + 30) = LowbyteSI(engineData.iacRpmBump(0))
            sendData(offset + 31) = HighByteSI(engineData.iacRpmBump(1))
            sendData(offset + 32) = LowbyteSI(engineData.iacRpmBump(1))
            sendData(offset + 33) = HighByteSI(engineData.iacRpmBump(2))
            sendData(offset + 34) = LowbyteSI(engineData.iacRpmBump(2))
            sendData(offset + 35) = HighByteSI(engineData.iacRpmBump(3))
            sendData(offset + 36) = LowbyteSI(engineData.iacRpmBump(3))
            sendData(offset + 37) = HighByteSI(engineData.iacRpmBump(4))
            sendData(offset + 38) = LowbyteSI(engineData.iacRpmBump(4))
            sendData(offset + 39) = HighByteSI(engineData.iacRpmBump(5))
            sendData(offset + 40) = LowbyteSI(engineData.iacRpmBump(5))
            sendData(offset + 41) = HighByteSI(engineData.iacRpmBump(6))
            sendData(offset + 42) = LowbyteSI(engineData.iacRpmBump(6))
            sendData(offset + 43) = HighByteSI(engineData.iacMaxRpm)
            sendData(offset + 44) = LowbyteSI(engineData.iacMaxRpm)
            sendData(offset + 45) = engineData.iacPowerLevelType
            sendData(offset + 46) = engineData.iacStepRateType
            sendData(offset + 47) = engineData.iacIgnCompEnable
            ' Packet index offset+49 is left at zero; the load array begins at offset+50.
            sendData(offset + 48) = engineData.iacControlTime
            'byte count 49

            Dim ind As Integer
            Dim ind2 As Integer
            Dim dataIndex As Integer
            ' dataIndex advances block by block: load 56..63, park 64..95, temperature 96..111,
            ' target RPM 112..127, start positions 128..135, target positions 136..143, ignition
            ' target error 144..159, ignition comp 160..175. That leaves dataIndex at 176.
            dataIndex = offset + 50
            'byte count 49
            'load array
            For ind = 0 To 3
                sendData(dataIndex) = HighByteSI(engineData.iacLoadArray(ind))
                sendData(dataIndex + 1) = LowbyteSI(engineData.iacLoadArray(ind))
                dataIndex += 2
            Next ind
            'byte count 57
            'park array
            For inda = 0 To 3
                For indb = 0 To 7
                    sendData(dataIndex) = engineData.iacParkArray(inda, indb)
                    dataIndex = dataIndex + 1
                Next indb
            Next inda
            'byte count 89
            'temp array
            For ind = 0 To 7
                sendData(dataIndex) = HighByteSI(engineData.iacTempArray(ind))
                sendData(dataIndex + 1) = LowbyteSI(engineData.iacTempArray(ind))
                dataIndex += 2
            Next ind
            'byte count 105
            'idle rpm array
            For ind = 0 To 7
                sendData(dataIndex) = HighByteSI(engineData.iacTargetRpmArray(ind))
                sendData(dataIndex + 1) = LowbyteSI(engineData.iacTargetRpmArray(ind))
                dataIndex += 2
            Next ind
            'byte count 121
            'start position array
            For ind = 0 To 7
                sendData(dataIndex) = engineData.iacStartPositionArray(ind)
                dataIndex += 1
            Next ind
            'byte count 129
            'target position array
            For ind = 0 To 7
                sendData(dataIndex) = engineData.iacTargetPositionArray(ind)
                dataIndex += 1
            Next ind
            'ignition target error array
            For ind = 0 To 7
                sendData(dataIndex) = HighByteSI(engineData.iacIgnTargetErrorArray(ind))
                sendData(dataIndex + 1) = LowbyteSI(engineData.iacIgnTargetErrorArray(ind))
                dataIndex += 2
            Next ind
            'ignition comp array
            For ind = 0 To 7
                sendData(dataIndex) = HighByteSI(engineData.iacIgnCompArray(ind))
                sendData(dataIndex + 1) = LowbyteSI(engineData.iacIgnCompArray(ind))
                dataIndex += 2
            Next ind
            ' With dataIndex at 176, the trailing fields occupy packet indices 176 to 194, ending
            ' with the reset-home channel.
            sendData(dataIndex) = engineData.iacDisableChannel
            sendData(dataIndex + 1) = engineData.iacDisableCondition
            sendData(dataIndex + 2) = HighByteSI(engineData.iacDisableValue)
            sendData(dataIndex + 3) = LowbyteSI(engineData.iacDisableValue)
            sendData(dataIndex + 4) = engineData.iacAdaptiveEnable
            sendData(dataIndex + 5) = HighByteSI(engineData.iacAdaptiveMinTemp)
            sendData(dataIndex + 6) = LowbyteSI(engineData.iacAdaptiveMinTemp)
            sendData(dataIndex + 7) = HighByteSI(engineData.iacAdaptivePosition)
            sendData(dataIndex + 8) = LowbyteSI(engineData.iacAdaptivePosition)

            ' resetFlag becomes the byte at index 185: 255 when requested, otherwise 0. Callers
            ' that omit the argument send 0.
            If resetFlag Then
                sendData(dataIndex + 9) = 255
            Else
                sendData(dataIndex + 9) = 0
            End If

            sendData(dataIndex + 10) = HighByteSI(engineData.iacAdaptiveMaxTemp)
            sendData(dataIndex + 11) = LowbyteSI(engineData.iacAdaptiveMaxTemp)

            sendData(dataIndex + 12) = HighByteUI(engineData.iacUpdateRatePark)
            sendData(dataIndex + 13) = LowByteUI(engineData.iacUpdateRatePark)
            sendData(dataIndex + 14) = HighByteUI(engineData.iacUpdateRateIncrease)
            sendData(dataIndex + 15) = LowByteUI(engineData.iacUpdateRateIncrease)
            sendData(dataIndex + 16) = HighByteUI(engineData.iacUpdateRateDecrease)
            sendData(dataIndex + 17) = LowByteUI(engineData.iacUpdateRateDecrease)

            sendData(dataIndex + 18) = engineData.iacResetHomeChannel

            ' The whole 207-byte buffer is handed to SendUdpData with -1 as its second argument,
            ' and CheckForOK decides whether the reply counts as success.
            responseData = SendUdpData(sendData, -1)
            WriteIdle = CheckForOK(responseData)
        Else
            WriteIdle = True    'ok because no error if not connected
        End If

    End Function
#End Region



#Region "traction control"

    ''' <summary>
    ''' Packs the traction-control settings, including the tcDesiredArray table with its axes and
    ''' axis types, into a "PEP|" packet with a declared length of 220. Returns CheckForOK's
    ''' verdict, or True when offline.
    ''' </summary>
    Public Function WriteTractionControl() As Boolean
        Dim ind As Integer
        Dim ind2 As Integer
        Dim byteCount As UShort
        Dim dataIndex As Integer
        Dim offset As Integer
        Dim sendData() As Byte
        Dim responseData() As Byte
        If (ecuOnline) Then
            dataChangedFlag = True  'set change byte
            byteCount = 220
            ' The buffer has 227 bytes (indices 0 to 226), and anything after the last written
            ' field stays zero.
            ReDim sendData(byteCount + 6)
            sendData(0) = Asc("P")
            sendData(1) = Asc("E")
            sendData(2) = Asc("P")
            sendData(3) = Asc("|")
            'high byte of length
            sendData(4) = HighByteUI(byteCount)
            'low byte of length
            sendData(5) = LowByteUI(byteCount)
            offset = 6
            sendData(offset) = engineData.tcEnable
            sendData(offset + 1) = engineData.tcType
            sendData(offset + 2) = engineData.tcChannel(0)
            sendData(offset + 3) = engineData.tcChannel(1)
            sendData(offset + 4) = engineData.tcChannel(2)
            sendData(offset + 5) = engineData.tcChannel(3)
            sendData(offset + 6) = engineData.tcPulses(0)
            sendData(offset + 7) = engineData.tcPulses(1)
            sendData(offset + 8) = HighByteUI(engineData.tcDistance(0))
            sendData(offset + 9) = LowByteUI(engineData.tcDistance(0))
            sendData(offset + 10) = HighByteUI(engineData.tcDistance(1))
            sendData(offset + 11) = LowByteUI(engineData.tcDistance(1))
            sendData(offset + 12) = engineData.tcAverageFactor(0)
            sendData(offset + 13) = engineData.tcAverageFactor(1)
            ' These two payload bytes are always sent as zero.
            sendData(offset + 14) = 0
            sendData(offset + 15) = 0
            sendData(offset + 16) = HighByteSI(engineData.tcMaxIgnitionReduction)
            sendData(offset + 17) = LowbyteSI(engineData.tcMaxIgnitionReduction)
            sendData(offset + 18) = HighByteSI(engineData.tcMaxIgnitionCutPercent)
            sendData(offset + 19) = LowbyteSI(engineData.tcMaxIgnitionCutPercent)

            sendData(offset + 20) = HighByteSI(engineData.tcGainP)
            sendData(offset + 21) = LowbyteSI(engineData.tcGainP)
            sendData(offset + 22) = HighByteSI(engineData.tcGainI)
            sendData(offset + 23) = LowbyteSI(engineData.tcGainI)
            sendData(offset + 24) = HighByteSI(engineData.tcCutGainP)
            sendData(offset + 25) = LowbyteSI(engineData.tcCutGainP)
            sendData(offset + 26) = HighByteSI(engineData.tcCutGainI)
            sendData(offset + 27) = LowbyteSI(engineData.tcCutGainI)
            sendData(offset + 28) = HighByteSI(engineData.tcMinTps)
            sendData(offset + 29) = LowbyteSI(engineData.tcMinTps)
            sendData(offset + 30) = HighByteUI(engineData.tcMinNonDrivenSpeed)
            sendData(offset + 31) = LowByteUI(engineData.tcMinNonDrivenSpeed)
            ' Table cells start at packet index 38, two bytes each, with the first dimension
            ' outermost. The x axis follows, then the y axis. All sizes come from UBound, so the
            ' layout follows whatever dimensions tcDesiredArray was given.
            dataIndex = offset + 32
            For ind = 0 To UBound(engineData.tcDesiredArray.array, 1)
                For ind2 = 0 To UBound(engineData.tcDesiredArray.array, 2)
                    sendData(dataIndex) = HighByteSI(engineData.tcDesiredArray.array(ind, ind2))
                    sendData(dataIndex + 1) = LowbyteSI(engineData.tcDesiredArray.array(ind, ind2))
                    dataIndex += 2
                Next
            Next
            For ind = 0 To UBound(engineData.tcDesiredArray.xArray, 1)
                sendData(dataIndex) = HighByteSI(engineData.tcDesiredArray.xArray(ind))
                sendData(dataIndex + 1) = LowbyteSI(engineData.tcDesiredArray.xArray(ind))
                dataIndex += 2
            Next

            For ind = 0 To UBound(engineData.tcDesiredArray.yArray, 1)
                sendData(dataIndex) = HighByteSI(engineData.tcDesiredArray.yArray(ind))
                sendData(dataIndex + 1) = LowbyteSI(engineData.tcDesiredArray.yArray(ind))
                dataIndex += 2
            Next

            sendData(dataIndex) = engineData.tcDesiredArray.xType
            sendData(dataIndex + 1) = engineData.tcDesiredArray.yType

            ' Eight more bytes follow the table, axes and two type bytes, so the last index
            ' written is 47 + 2N, where N is cells plus axis entries. N must stay at or below 89
            ' or the writes pass index 226 and throw IndexOutOfRangeException. For example, an 8x8
            ' table with two 8-entry axes gives N = 80 and ends at index 207.
            dataIndex += 2

            sendData(dataIndex) = engineData.tcFilterType(0)
            sendData(dataIndex + 1) = engineData.tcFilterType(1)
            sendData(dataIndex + 2) = engineData.tcFilterType(2)
            sendData(dataIndex + 3) = engineData.tcFilterType(3)

            ' The arm settings close the packet: channel, invert flag and a signed two-byte
            ' threshold.
            sendData(dataIndex + 4) = engineData.tcArmChannel
            sendData(dataIndex + 5) = engineData.tcArmInvertFlag
            sendData(dataIndex + 6) = HighByteSI(engineData.tcArmValue)
            sendData(dataIndex + 7) = LowbyteSI(engineData.tcArmValue)

            'now send the data and wait for response
            responseData = SendUdpData(sendData, -1)
            WriteTractionControl = CheckForOK(responseData)
        Else
            WriteTractionControl = True 'this is so we don't throw an error if we aren't connected
        End If

    End Function
#End Region



#Region "User Data"

    ''' <summary>
    ''' Fetches user channel names and calibrations, returning True only for an exact 400-byte
    ''' reply. Names and four-byte calibration values arrive as raw bytes. Names become strings
    ''' through ByteArrayToString and calibrations become Singles through ByteArrayToSingle.
    ''' </summary>
    Public Function ReadUserData() As Boolean
        Dim ind As Integer
        Dim ind2 As Integer
        Dim dataIndex As Integer
        Dim sendData(4) As Byte
        Dim receivedData As Byte() = New Byte(0) {}
        ReadUserData = False    'set to false in case we jump out early
        sendData(0) = Asc("P")
        sendData(1) = Asc("E")
        sendData(2) = &H13  'type is user data
        sendData(3) = Asc("|")
        sendData(4) = 0


        If (ecuOnline) Then
            sendingUdpClient.Send(sendData, sendData.Length)
            Try
                receivedData = receivingUdpClient.Receive(myIpEndPoint)

            Catch
                ' As in ReadIdle, a failed receive leaves the one-byte placeholder, so the length
                ' test rejects it and the function returns False.
                receivedData = receivedData
            End Try
            If (receivedData.Length = 400) Then
                Dim dataOffSet As Integer
                dataOffSet = 5

                dataIndex = dataOffSet
                ' Decoding starts at index 6, one past dataOffSet, so reply byte 5 is skipped.
                dataIndex = dataIndex + 1
                ' Eight analog channels take 16 bytes each (8-byte name, 4-byte scale, 4-byte
                ' offset), covering indices 6 to 133.
                For ind = 0 To 7
                    For ind2 = 0 To 7
                        engineData.analogChannelName(ind).nameArray(ind2) = receivedData(dataIndex)
                        dataIndex += 1
                    Next
                    For ind2 = 0 To 3
                        engineData.analogChannelScale(ind).calArray(ind2) = receivedData(dataIndex)
                        dataIndex += 1
                    Next
                    For ind2 = 0 To 3
                        engineData.analogChannelOffset(ind).calArray(ind2) = receivedData(dataIndex)
                        dataIndex += 1
                    Next
                Next
                ' Four frequency channels take 12 bytes each (name then scale), covering indices
                ' 134 to 181. The enable byte follows at 182.
                For ind = 0 To 3
                    For ind2 = 0 To 7
                        engineData.frequencyChannelName(ind).nameArray(ind2) = receivedData(dataIndex)
                        dataIndex += 1
                    Next
                    For ind2 = 0 To 3
                        engineData.frequencyChannelScale(ind).calArray(ind2) = receivedData(dataIndex)
                        dataIndex += 1
                    Next

                Next

                engineData.frequencyChannelEnable = receivedData(dataIndex)
                dataIndex += 1

                ' Frequency and analog raw arrays are converted only after all of them are filled,
                ' while digital names are converted inside their own read loops below.
                For ind = 0 To 3
                    engineData.frequencyChannelScale(ind).calValue = ByteArrayToSingle(engineData.frequencyChannelScale(ind).calArray)
                    engineData.frequencyChannelName(ind).nameString = ByteArrayToString(engineData.frequencyChannelName(ind).nameArray)
                Next

                For ind = 0 To 7
                    engineData.analogChannelScale(ind).calValue = ByteArrayToSingle(engineData.analogChannelScale(ind).calArray)
                    engineData.analogChannelOffset(ind).calValue = ByteArrayToSingle(engineData.analogChannelOffset(ind).calArray)
                    engineData.analogChannelName(ind).nameString = ByteArrayToString(engineData.analogChannelName(ind).nameArray)
                Next

                ' Digital input and output names are 8 bytes each, and their counts come from
                ' UBound. Every later field's position therefore depends on the sizes engineData
                ' was created with.
                For ind = 0 To UBound(engineData.digitalInputName)
                    For ind2 = 0 To 7
                        engineData.digitalInputName(ind).nameArray(ind2) = receivedData(dataIndex)
                        dataIndex += 1
                    Next
                    engineData.digitalInputName(ind).nameString = (ByteArrayToString(engineData.digitalInputName(ind).nameArray))
                Next

                For ind = 0 To UBound(engineData.digitalOutputName)
                    For ind2 = 0 To 7
                        engineData.digitalOutputName(ind).nameArray(ind2) = receivedData(dataIndex)
                        dataIndex += 1
                    Next
                    engineData.digitalOutputName(ind).nameString = ByteArrayToString(engineData.digitalOutputName(ind).nameArray)
                Next

                ' Each analog calibration entry takes 9 bytes: a range byte, then four signed
                ' two-byte values (two voltages and two values). The last index read must stay
                ' below 400, otherwise an IndexOutOfRangeException leaves this function uncaught.
                For ind = 0 To UBound(engineData.analogChannelCalRange)
                    engineData.analogChannelCalRange(ind) = receivedData(dataIndex)
                    engineData.analogChannelCalVoltage1(ind) = SignedIntConversion(receivedData(dataIndex + 1), receivedData(dataIndex + 2))
                    engineData.analogChannelCalVoltage2(ind) = SignedIntConversion(receivedData(dataIndex + 3), receivedData(dataIndex + 4))
                    engineData.analogChannelCalValue1(ind) = SignedIntConversion(receivedData(dataIndex + 5), receivedData(dataIndex + 6))
                    engineData.analogChannelCalValue2(ind) = SignedIntConversion(receivedData(dataIndex + 7), receivedData(dataIndex + 8))
                    dataIndex += 9
                Next
                ReadUserData = True
            End If





        End If

    End Function
#End Region
    


End Module
