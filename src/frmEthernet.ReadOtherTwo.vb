' Exchanges configuration and diagnostic commands with the ECU over UDP, sending through
' sendingUdpClient and reading replies through receivingUdpClient. Every request starts with the
' bytes 'P', 'E', a command byte and &H7C. Requests that carry data follow that with a two-byte
' length field, high byte first, and then the payload. ReadOtherTwo pulls one 700-byte block and
' unpacks it at fixed offsets into engineData and arrayData. The write functions pack values into
' a packet and pass the reply to CheckForOK. When ecuOnline is False nothing goes on the network:
' ReadOtherTwo and StopEngine then return False, and the other writes return True.
Imports System.Net
Imports System.Net.Sockets


Partial Module frmEthernet
    'Ethernet Communication Variables


    '##########################################################################################################################
    '##########################################################################################################################

    Public Function ReadOtherTwo() As Boolean
        ' Fallback reply used when Receive throws. Its length of one can never equal 700, so a
        ' failed receive falls through to returning False.
        Dim diagnosticBuffer(0) As Byte
        ' Five-byte request: 'P', 'E', command &H09, &H7C and a zero byte, with no payload after
        ' it.
        Dim udpPacket(4) As Byte
        Dim i As Integer
        Dim x As Integer
        Dim y As Integer
        Dim restOfData As Integer
        Dim receivedData() As Byte
        ' Stays False unless a reply of the full length is parsed. It also stays False when
        ' ecuOnline is False, because then no request is sent at all.
        Dim readOK As Boolean = False

        udpPacket(0) = &H50 'P
        udpPacket(1) = &H45 'E
        udpPacket(2) = &H9 'command byte
        udpPacket(3) = &H7C
        udpPacket(4) = &H0

        If ecuOnline = True Then


            ' The request goes out before Receive is called, so the reply is awaited with whatever
            ' receive timeout the socket currently has.
            sendingUdpClient.Send(udpPacket, udpPacket.Length)

            Try
                ' Receive blocks until a datagram arrives or the socket's receive timeout expires,
                ' and it updates myIpEndPoint with the sender. Any exception, including a timeout,
                ' is swallowed by the Catch.
                receivedData = receivingUdpClient.Receive(myIpEndPoint)
            Catch
                receivedData = diagnosticBuffer
            End Try

            ' The first five bytes of the reply are treated as header, so the first value is read
            ' at index 5.
            restOfData = 5

            ' Only a reply of exactly 700 bytes is parsed; any other length leaves all engine data
            ' untouched and returns False. Offsets below are never checked against the length, so
            ' if the array sizes grow past what 700 bytes hold, an IndexOutOfRangeException
            ' escapes this function.
            If receivedData.Length = 700 Then

                For x = 0 To UBound(engineData.chargeTimeArray)
                    ' Values are big-endian: high byte times 256 plus low byte, so bytes &H01,&H2C
                    ' give 300. Each loop runs to UBound inclusive, so it reads UBound+1 values
                    ' and advances restOfData two bytes per value.
                    engineData.chargeTimeArray(x) = CUShort(receivedData(restOfData)) * 256 + receivedData(restOfData + 1)
                    restOfData = restOfData + 2 'UINT16
                Next

                ' Single-byte values, so restOfData advances by one per element.
                For x = 0 To UBound(engineData.digitalOutputType)
                    engineData.digitalOutputType(x) = receivedData(restOfData)
                    restOfData = restOfData + 1 'UINT8
                Next

                For x = 0 To UBound(engineData.digitalOutputValues)
                    ' SignedIntConversion takes the high byte first and then the low byte of each
                    ' INT16.
                    engineData.digitalOutputValues(x) = SignedIntConversion(receivedData(restOfData), receivedData(restOfData + 1))
                    restOfData = restOfData + 2 'INT16
                Next

                For x = 0 To UBound(arrayData.loadArray) 'includes all load array indexing
                    ' The load and rpm axes are stored in arrayData rather than engineData; the
                    ' layout stays the same big-endian UINT16 pairs.
                    arrayData.loadArray(x) = receivedData(restOfData) * 256 + receivedData(restOfData + 1)
                    restOfData = restOfData + 2 'UINT16
                Next

                For x = 0 To UBound(arrayData.rpmArray)
                    arrayData.rpmArray(x) = receivedData(restOfData) * 256 + receivedData(restOfData + 1)
                    restOfData = restOfData + 2 'UINT16
                Next
                ' This fixed block is addressed relative to restOfData as the rpm loop left it,
                ' starting at +1. The byte at restOfData itself is not read.
                engineData.dataAcqSaveList(0) = receivedData(restOfData + 1)
                engineData.dataAcqSaveList(1) = receivedData(restOfData + 2)
                engineData.dataAcqSaveList(2) = receivedData(restOfData + 3)
                engineData.dataAcqSaveList(3) = receivedData(restOfData + 4)

                engineData.barometerType = receivedData(restOfData + 5)
                engineData.barometerChannel = receivedData(restOfData + 6)
                engineData.barometerLatch = receivedData(restOfData + 7)
                engineData.fuelCompBaroEnable = receivedData(restOfData + 8)
                engineData.ignitionCompBaroEnable = receivedData(restOfData + 9)
                x = restOfData + 10

                ' The loop bound is the points count itself, inclusive, so a count of 7 reads 8
                ' values, or 16 bytes. x carries the absolute index through both barometer tables,
                ' and WriteCompArrays sends the same two tables in the same order.
                For i = 0 To engineData.baroFuelCompPoints
                    engineData.baroFuelCompArray(i) = CUShort(receivedData(x)) * 256 + receivedData(x + 1)
                    x = x + 2
                Next
                For i = 0 To engineData.baroIgnCompPoints
                    engineData.baroIgnCompArray(i) = SignedIntConversion(receivedData(x), receivedData(x + 1))
                    x = x + 2
                Next
                ' restOfData is rebased to the end of the barometer tables, so every lambda and
                ' later offset is counted from here.
                restOfData = x

                engineData.lambdaSensorType = receivedData(restOfData + 1)
                engineData.lambda1SensorChannel = receivedData(restOfData + 2)
                ' Offsets +4 and +5 are not read; lambdaResponse starts at +6.
                engineData.lambdaEnable = receivedData(restOfData + 3)

                'GENERAL LAMBDA VARIABLES
                engineData.lambdaResponse = CUShort(receivedData(restOfData + 6)) * 256 + receivedData(restOfData + 7)

                'LAMBDA SENSOR 1################
                engineData.lambda1Cal_0V = CUShort(receivedData(restOfData + 8)) * 256 + receivedData(restOfData + 9)
                engineData.lambda1Cal_5V = CUShort(receivedData(restOfData + 10)) * 256 + receivedData(restOfData + 11)
                engineData.lambda1Cal_1_Lambda_Volt = CUShort(receivedData(restOfData + 12)) * 256 + receivedData(restOfData + 13)
                'LAMBDA STF
                engineData.lambdaMaxStf = SignedIntConversion(receivedData(restOfData + 14), receivedData(restOfData + 15))
                engineData.lambdaMaxLtf = SignedIntConversion(receivedData(restOfData + 16), receivedData(restOfData + 17))
                engineData.lambdaMaxStfEvents = CUShort(receivedData(restOfData + 18)) * 256 + receivedData(restOfData + 19)
                'LAMBDA LTF
                engineData.lambdaLtfStep = SignedIntConversion(receivedData(restOfData + 20), receivedData(restOfData + 21))
                engineData.lambdaStfStep = SignedIntConversion(receivedData(restOfData + 22), receivedData(restOfData + 23))
                engineData.lambdaDeadband = SignedIntConversion(receivedData(restOfData + 24), receivedData(restOfData + 25))
                'ENABLE CONDITIONS
                engineData.lambdaMaxPosTpsRate = SignedIntConversion(receivedData(restOfData + 26), receivedData(restOfData + 27))
                engineData.lambdaMinTemp = SignedIntConversion(receivedData(restOfData + 28), receivedData(restOfData + 29))
                engineData.lambdaMinLtfTemp = SignedIntConversion(receivedData(restOfData + 30), receivedData(restOfData + 31))
                ' The gain is a single byte at +32. The byte at +33 is not read, and the startup
                ' delay starts at +34.
                engineData.lambdaStfGain = receivedData(restOfData + 32)
                engineData.lambdaStartupDelay = CUShort(receivedData(restOfData + 34)) * 256 + receivedData(restOfData + 35)
                engineData.lambdaStfDeadband = SignedIntConversion(receivedData(restOfData + 36), receivedData(restOfData + 37))
                '#####################################

                engineData.triggerPolarityType = receivedData(restOfData + 38)
                engineData.triggerPeakType = receivedData(restOfData + 39)
                engineData.syncPolarityType = receivedData(restOfData + 40)
                engineData.syncPeakType = receivedData(restOfData + 41)
                engineData.floodClearEnable = receivedData(restOfData + 42)
                ' The primary and secondary deadbands are unsigned pairs, which puts them on odd
                ' offsets, +43 to +46, after the single-byte flags.
                engineData.primaryRevLimitDeadband = CUShort(receivedData(restOfData + 43)) * 256 + receivedData(restOfData + 44)
                engineData.secondaryRevLimitDeadband = CUShort(receivedData(restOfData + 45)) * 256 + receivedData(restOfData + 46)

                engineData.dataAcqStartChannel = receivedData(restOfData + 47)
                engineData.dataAcqStartAndOr = receivedData(restOfData + 48)
                engineData.dataAcqStartCondition = receivedData(restOfData + 49)

                ' Twelve INT16 sensor bounds in lower/upper pairs occupy +50 to +73.
                engineData.airTempLowerBounds = SignedIntConversion(receivedData(restOfData + 50), receivedData(restOfData + 51))
                engineData.airTempUpperBounds = SignedIntConversion(receivedData(restOfData + 52), receivedData(restOfData + 53))
                engineData.waterTempLowerBounds = SignedIntConversion(receivedData(restOfData + 54), receivedData(restOfData + 55))
                engineData.waterTempUpperBounds = SignedIntConversion(receivedData(restOfData + 56), receivedData(restOfData + 57))
                engineData.tpsSensorLowerBounds = SignedIntConversion(receivedData(restOfData + 58), receivedData(restOfData + 59))
                engineData.tpsSensorUpperBounds = SignedIntConversion(receivedData(restOfData + 60), receivedData(restOfData + 61))
                engineData.mapSensorLowerBounds = SignedIntConversion(receivedData(restOfData + 62), receivedData(restOfData + 63))
                engineData.mapSensorUpperBounds = SignedIntConversion(receivedData(restOfData + 64), receivedData(restOfData + 65))
                engineData.barometerLowerBounds = SignedIntConversion(receivedData(restOfData + 66), receivedData(restOfData + 67))
                engineData.barometerUpperBounds = SignedIntConversion(receivedData(restOfData + 68), receivedData(restOfData + 69))
                engineData.lambda1LowerBounds = SignedIntConversion(receivedData(restOfData + 70), receivedData(restOfData + 71))
                engineData.lambda1UpperBounds = SignedIntConversion(receivedData(restOfData + 72), receivedData(restOfData + 73))

                ' dataAcqSaveList is filled from pieces spread through the block: 0-3 at +1..+4,
                ' 4-7 here, 8 at +94, and 9-11 at +150..+152.
                engineData.dataAcqSaveList(4) = receivedData(restOfData + 74)
                engineData.dataAcqSaveList(5) = receivedData(restOfData + 75)
                engineData.dataAcqSaveList(6) = receivedData(restOfData + 76)
                engineData.dataAcqSaveList(7) = receivedData(restOfData + 77)

                engineData.dataAcqUpdateCountMax = receivedData(restOfData + 78)
                engineData.stagedEnable = receivedData(restOfData + 79)
                engineData.stagedLoadIndex = receivedData(restOfData + 80)
                engineData.stagedRpmIndex = receivedData(restOfData + 81)

                engineData.barometerRefToManifoldFlag = receivedData(restOfData + 82)
                engineData.boostRevLimitType = receivedData(restOfData + 83)
                engineData.boostRevLimitMap = CUShort(receivedData(restOfData + 84)) * 256 + receivedData(restOfData + 85)
                engineData.boostRevLimitDeadband = CUShort(receivedData(restOfData + 86)) * 256 + receivedData(restOfData + 87)

                engineData.fastInterruptType = receivedData(restOfData + 88)
                engineData.fastInterruptDelayIndex = receivedData(restOfData + 89)
                engineData.digitalInputDirection = receivedData(restOfData + 90)
                engineData.pwmFrequencyIndexA = receivedData(restOfData + 91)
                engineData.pwmFrequencyIndexB = receivedData(restOfData + 92)

                engineData.engineType = receivedData(restOfData + 93)
                engineData.dataAcqSaveList(8) = receivedData(restOfData + 94)

                engineData.modelConfig = receivedData(restOfData + 95)
                ' From here on, x is an offset relative to restOfData rather than an absolute
                ' index.
                x = 96

                For i = 0 To 3
                    For y = 0 To 2
                        ' Four sensors by three UINT16 points fill +96 to +119 and leave x at 120,
                        ' the offset where user1TempSensorType is read next.
                        engineData.tempSensorResistance(i, y) = CUShort(receivedData(restOfData + x)) * 256 + receivedData(restOfData + x + 1)
                        x = x + 2
                    Next
                Next
                engineData.user1TempSensorType = receivedData(restOfData + 120)
                engineData.user2TempSensorType = receivedData(restOfData + 121)

                ' The byte at +122 is skipped. Four analog cut entries of six bytes each (type,
                ' channel and two INT16 points) span +123 to +146.
                x = 123
                For i = 0 To 3
                    engineData.analogCutType(i) = receivedData(restOfData + x)
                    engineData.analogCutChannel(i) = receivedData(restOfData + x + 1)
                    engineData.analogCutPoints(i, 0) = SignedIntConversion(receivedData(restOfData + x + 2), receivedData(restOfData + x + 3))
                    engineData.analogCutPoints(i, 1) = SignedIntConversion(receivedData(restOfData + x + 4), receivedData(restOfData + x + 5))
                    x = x + 6
                Next

                engineData.dataAcqSaveList(9) = receivedData(restOfData + 150)
                engineData.dataAcqSaveList(10) = receivedData(restOfData + 151)
                engineData.dataAcqSaveList(11) = receivedData(restOfData + 152)

                'sensor calibration
                engineData.mapSensorUpperCal = SignedIntConversion(receivedData(restOfData + 153), receivedData(restOfData + 154))
                engineData.mapSensorLowerCal = SignedIntConversion(receivedData(restOfData + 155), receivedData(restOfData + 156))
                engineData.barometerUpperCal = SignedIntConversion(receivedData(restOfData + 157), receivedData(restOfData + 158))
                engineData.barometerLowerCal = SignedIntConversion(receivedData(restOfData + 159), receivedData(restOfData + 160))

                ' Traction control settings take +161 to +174 as single bytes, except the two
                ' distances, which are UINT16.
                engineData.tcEnable = receivedData(restOfData + 161)
                engineData.tcType = receivedData(restOfData + 162)
                engineData.tcChannel(0) = receivedData(restOfData + 163)
                engineData.tcChannel(1) = receivedData(restOfData + 164)
                engineData.tcChannel(2) = receivedData(restOfData + 165)
                engineData.tcChannel(3) = receivedData(restOfData + 166)

                engineData.tcPulses(0) = receivedData(restOfData + 167)
                engineData.tcPulses(1) = receivedData(restOfData + 168)

                engineData.tcDistance(0) = CUShort(receivedData(restOfData + 169)) * 256 + receivedData(restOfData + 170)
                engineData.tcDistance(1) = CUShort(receivedData(restOfData + 171)) * 256 + receivedData(restOfData + 172)
                engineData.tcAverageFactor(0) = receivedData(restOfData + 173)
                engineData.tcAverageFactor(1) = receivedData(restOfData + 174)

                engineData.cylinderCompIgnitionEnable = receivedData(restOfData + 175)
                ' The byte at +176 is not read.
                engineData.tcMaxIgnitionCutPercent = SignedIntConversion(receivedData(restOfData + 177), receivedData(restOfData + 178))
                engineData.tcMaxIgnitionReduction = SignedIntConversion(receivedData(restOfData + 179), receivedData(restOfData + 180))
                engineData.tcGainP = SignedIntConversion(receivedData(restOfData + 181), receivedData(restOfData + 182))
                engineData.tcGainI = SignedIntConversion(receivedData(restOfData + 183), receivedData(restOfData + 184))
                engineData.ignitionAngleMax = SignedIntConversion(receivedData(restOfData + 185), receivedData(restOfData + 186))
                engineData.ignitionAngleMin = SignedIntConversion(receivedData(restOfData + 187), receivedData(restOfData + 188))
                engineData.dataAcqStartValue = SignedIntConversion(receivedData(restOfData + 189), receivedData(restOfData + 190))
                engineData.dataAcqStartGreaterLess = receivedData(restOfData + 191)
                engineData.tcCutGainP = SignedIntConversion(receivedData(restOfData + 192), receivedData(restOfData + 193))
                engineData.tcCutGainI = SignedIntConversion(receivedData(restOfData + 194), receivedData(restOfData + 195))

                ' Eight per-cylinder tooth bytes occupy +196..+203, and eight offset angle bytes
                ' occupy +204..+211.
                engineData.cylinderTooth(0) = receivedData(restOfData + 196)
                engineData.cylinderTooth(1) = receivedData(restOfData + 197)
                engineData.cylinderTooth(2) = receivedData(restOfData + 198)
                engineData.cylinderTooth(3) = receivedData(restOfData + 199)
                engineData.cylinderTooth(4) = receivedData(restOfData + 200)
                engineData.cylinderTooth(5) = receivedData(restOfData + 201)
                engineData.cylinderTooth(6) = receivedData(restOfData + 202)
                engineData.cylinderTooth(7) = receivedData(restOfData + 203)

                engineData.cylinderOffsetAngle(0) = receivedData(restOfData + 204)
                engineData.cylinderOffsetAngle(1) = receivedData(restOfData + 205)
                engineData.cylinderOffsetAngle(2) = receivedData(restOfData + 206)
                engineData.cylinderOffsetAngle(3) = receivedData(restOfData + 207)
                engineData.cylinderOffsetAngle(4) = receivedData(restOfData + 208)
                engineData.cylinderOffsetAngle(5) = receivedData(restOfData + 209)
                engineData.cylinderOffsetAngle(6) = receivedData(restOfData + 210)
                engineData.cylinderOffsetAngle(7) = receivedData(restOfData + 211)

                ' x becomes an absolute index again. The MAP compensation tables start at
                ' restOfData+212 and are read in the map, fuel, ignition order that
                ' WriteCompArrays sends.
                x = restOfData + 212

                For i = 0 To UBound(engineData.mapCompMapArray)
                    engineData.mapCompMapArray(i) = SignedIntConversion(receivedData(x), receivedData(x + 1))
                    x = x + 2
                Next
                For i = 0 To UBound(engineData.mapCompFuelArray)
                    engineData.mapCompFuelArray(i) = SignedIntConversion(receivedData(x), receivedData(x + 1))
                    x = x + 2
                Next
                For i = 0 To UBound(engineData.mapCompIgnitionArray)
                    engineData.mapCompIgnitionArray(i) = SignedIntConversion(receivedData(x), receivedData(x + 1))
                    x = x + 2
                Next
                ' restOfData takes the index just past the last MAP ignition value.
                restOfData = x

                engineData.lambdaMinLoad = SignedIntConversion(receivedData(restOfData), receivedData(restOfData + 1))
                engineData.lambdaMaxLoad = SignedIntConversion(receivedData(restOfData + 2), receivedData(restOfData + 3))
                engineData.lambdaMinRpm = SignedIntConversion(receivedData(restOfData + 4), receivedData(restOfData + 5))
                engineData.lambdaMaxRpm = SignedIntConversion(receivedData(restOfData + 6), receivedData(restOfData + 7))

                ' Moves past the four lambda load/rpm limits, so the loop below can step
                ' restOfData directly.
                restOfData = restOfData + 8 'add 8 bytes to our total bytes

                For i = 0 To UBound(engineData.digitalInputFixedAdvance)
                    engineData.digitalInputFixedAdvance(i) = SignedIntConversion(receivedData(restOfData), receivedData(restOfData + 1))
                    restOfData = restOfData + 2 'INT16
                Next

                ' Three single bytes follow the fixed advance table. The cylinder fuel tables then
                ' begin at restOfData+3.
                engineData.infoLightEnable1 = receivedData(restOfData)
                engineData.infoLightEnable2 = receivedData(restOfData + 1)
                engineData.cylinderCompFuelType = receivedData(restOfData + 2)

                x = restOfData + 3
                For i = 0 To UBound(engineData.cylinderCompFuelInputArray)
                    engineData.cylinderCompFuelInputArray(i) = SignedIntConversion(receivedData(x), receivedData(x + 1))
                    x = x + 2
                Next
                ' The two-dimensional table is read row by row, with the second index varying
                ' fastest and two bytes per cell.
                For i = 0 To UBound(engineData.cylinderCompFuelValueArray, 1)
                    For y = 0 To UBound(engineData.cylinderCompFuelValueArray, 2)
                        engineData.cylinderCompFuelValueArray(i, y) = SignedIntConversion(receivedData(x), receivedData(x + 1))
                        x = x + 2
                    Next
                Next
                ' smartCoilEnable and cylinderCompFuelEnable are the last two bytes read from the
                ' block.
                restOfData = x
                engineData.smartCoilEnable = receivedData(restOfData)
                engineData.cylinderCompFuelEnable = receivedData(restOfData + 1)

                ' Prints the final offset, which shows how much of the 700 bytes the layout
                ' consumed.
                Debug.Print("OtherTwo " & restOfData)
                readOK = True
            End If
        End If

        Return readOK
    End Function

    ''' <summary>
    ''' Sends the current diagnostic settings as command &amp;H2E and waits up to three seconds for
    ''' the ECU's acknowledgement.
    ''' </summary>
    Public Function WriteDiagnosticOutputs() As Boolean
        Dim udpPacket() As Byte
        Dim receivedData() As Byte
        Dim diagnosticBuffer(0) As Byte
        Dim writeOK As Boolean
        Dim UDPLength As UInt16

        If ecuOnline = True Then
            ' Payload length of 13 bytes. ReDim to UDPLength+5 gives indices 0..18: a six-byte
            ' header followed by 13 payload bytes.
            UDPLength = 13

            ReDim udpPacket(UDPLength + 5)
            writeOK = False
            udpPacket(0) = &H50 'P
            udpPacket(1) = &H45 'E
            udpPacket(2) = &H2E 'command byte
            udpPacket(3) = &H7C
            ' The length field goes out high byte first, matching the other writers here.
            udpPacket(4) = HighByteUI(UDPLength)
            udpPacket(5) = LowByteUI(UDPLength)

            udpPacket(6) = diagnosticFireInjector
            udpPacket(7) = diagnosticFireCoil
            udpPacket(8) = diagnosticFireDigital1
            udpPacket(9) = diagnosticFireDigital2
            udpPacket(10) = diagnosticDisableInjector
            udpPacket(11) = diagnosticDisableCoil
            udpPacket(12) = diagnosticFixedAdvanceEnable
            ' The fixed advance is split with the signed helpers and the on-time with the unsigned
            ' ones, each high byte first.
            udpPacket(13) = HighByteSI(diagnosticFixedAdvance)
            udpPacket(14) = LowbyteSI(diagnosticFixedAdvance)
            udpPacket(15) = HighByteUI(diagnosticDigitalOutputOnTime)
            udpPacket(16) = LowByteUI(diagnosticDigitalOutputOnTime)
            udpPacket(17) = diagnosticFireDigital1Override
            udpPacket(18) = diagnosticFireDigital2Override

            sendingUdpClient.Send(udpPacket, udpPacket.Length)
            ' The timeout is raised to 3000 ms only for this reply and set back to
            ' ethernetTimeOutValue afterwards. Because the Catch absorbs the receive exception,
            ' the restore line always runs.
            receivingUdpClient.Client.ReceiveTimeout = 3000

            Try
                receivedData = receivingUdpClient.Receive(myIpEndPoint)
            Catch
                receivedData = diagnosticBuffer
            End Try

            ' On a timeout, CheckForOK receives the one-byte fallback buffer instead of an ECU
            ' reply.
            writeOK = CheckForOK(receivedData)

            receivingUdpClient.Client.ReceiveTimeout = ethernetTimeOutValue
        Else 'We are offline
            ' Offline, nothing is sent and True is returned.
            writeOK = True
        End If

        Return writeOK
    End Function

    ''' <summary>
    ''' Asks the ECU to switch one injector on or off for the given on-time, using command &amp;H4C.
    ''' The reply is awaited with whatever receive timeout is currently set.
    ''' </summary>
    Public Function testInjectors(ByVal injectorNumber As Byte, ByVal onTime As UInt16, ByVal onFlag As Boolean) As Boolean
        Dim udpPacket() As Byte
        Dim receivedData() As Byte
        Dim diagnosticBuffer(0) As Byte
        Dim writeOK As Boolean
        Dim UDPLength As UInt16

        If ecuOnline = True Then
            ' Five payload bytes: injector number, on-time high and low bytes, on/off flag and a
            ' trailing zero. The packet is 11 bytes, indices 0..10.
            UDPLength = 5
            ReDim udpPacket(UDPLength + 5)
            writeOK = False
            udpPacket(0) = &H50 'P
            udpPacket(1) = &H45 'E
            udpPacket(2) = &H4C 'command byte
            udpPacket(3) = &H7C
            udpPacket(4) = HighByteUI(UDPLength)
            udpPacket(5) = LowByteUI(UDPLength)

            udpPacket(6) = injectorNumber
            udpPacket(7) = HighByteUI(onTime)
            udpPacket(8) = LowByteUI(onTime)
            ' The Boolean is sent as 1 or 0 in a single byte.
            If onFlag = True Then
                udpPacket(9) = 1
            Else
                udpPacket(9) = 0
            End If
            udpPacket(10) = 0

            sendingUdpClient.Send(udpPacket, udpPacket.Length)

            Try
                receivedData = receivingUdpClient.Receive(myIpEndPoint)
            Catch
                receivedData = diagnosticBuffer
            End Try

            writeOK = CheckForOK(receivedData)

        Else 'we are offline
            ' Offline, no packet is built and True is returned.
            writeOK = True
        End If

        Return writeOK
    End Function

    Public Function StopEngine() As Boolean
        ' Six bytes: 'P', 'E', command &H2F, &H7C and a zero length field, with no payload.
        Dim StopEngineBuffer(5) As Byte
        Dim receiveBuffer() As Byte
        Dim writeOK As Boolean

        StopEngineBuffer(0) = &H50
        StopEngineBuffer(1) = &H45
        StopEngineBuffer(2) = &H2F
        StopEngineBuffer(3) = &H7C
        StopEngineBuffer(4) = &H0
        StopEngineBuffer(5) = &H0
        writeOK = False
        ' The request goes through SendUdpData rather than the shared clients directly. Unlike the
        ' other writes here, this function returns False when offline.
        If ecuOnline = True Then
            receiveBuffer = SendUdpData(StopEngineBuffer, -1)
            writeOK = CheckForOK(receiveBuffer)
        End If
        Return writeOK
    End Function

    '############################################################################################################
    '############################################################################################################
    'Write everything curve related

    Public Function WriteCompArrays() As Boolean
        ' Sends the battery and barometer compensation tables, followed by the three MAP
        ' compensation tables, as command &H1F. The ECU's reply is passed to CheckForOK.
        Dim i, x As Integer
        Dim UDPLength As UInt16
        Dim udpPacket() As Byte
        Dim receivedData() As Byte
        Dim writeOK As Boolean

        If ecuOnline = True Then
            ' dataChangedFlag is set as soon as the ECU is online, before the send, so it stays
            ' True even if the ECU does not acknowledge.
            dataChangedFlag = True

            ' The declared payload is 230 bytes. The ReDim upper bound of 236 makes a 237-byte
            ' packet, so the loops must stay within index 236 or an IndexOutOfRangeException is
            ' thrown. Any byte not written stays zero.
            UDPLength = 128 + 102
            ReDim udpPacket(UDPLength + 6)
            udpPacket(0) = &H50
            udpPacket(1) = &H45
            udpPacket(2) = &H1F
            udpPacket(3) = &H7C
            udpPacket(4) = HighByteUI(UDPLength)
            udpPacket(5) = LowByteUI(UDPLength)
            x = 6

            ' The bound is inclusive, so each table sends points+1 values. The battery and
            ' barometer fuel tables are packed as unsigned values; the barometer ignition table
            ' and the MAP tables are packed as signed.
            For i = 0 To engineData.batteryFuelCompPoints
                udpPacket(x) = HighByteUI(engineData.batteryFuelCompArray(i))
                udpPacket(x + 1) = LowByteUI(engineData.batteryFuelCompArray(i))
                x = x + 2
            Next
            For i = 0 To engineData.baroFuelCompPoints
                udpPacket(x) = HighByteUI(engineData.baroFuelCompArray(i))
                udpPacket(x + 1) = LowByteUI(engineData.baroFuelCompArray(i))
                x = x + 2
            Next
            For i = 0 To engineData.baroIgnCompPoints
                udpPacket(x) = HighByteSI(engineData.baroIgnCompArray(i))
                udpPacket(x + 1) = LowbyteSI(engineData.baroIgnCompArray(i))
                x = x + 2
            Next

            'MAP Comp
            For i = 0 To UBound(engineData.mapCompMapArray)
                ' The MAP tables run to UBound inclusive, mirroring how ReadOtherTwo reads them
                ' back.
                udpPacket(x) = HighByteSI(engineData.mapCompMapArray(i))
                udpPacket(x + 1) = LowbyteSI(engineData.mapCompMapArray(i))
                x = x + 2
            Next
            For i = 0 To UBound(engineData.mapCompFuelArray)
                udpPacket(x) = HighByteSI(engineData.mapCompFuelArray(i))
                udpPacket(x + 1) = LowbyteSI(engineData.mapCompFuelArray(i))
                x = x + 2
            Next
            For i = 0 To UBound(engineData.mapCompIgnitionArray)
                udpPacket(x) = HighByteSI(engineData.mapCompIgnitionArray(i))
                udpPacket(x + 1) = LowbyteSI(engineData.mapCompIgnitionArray(i))
                x = x + 2
            Next

            ' SendUdpData returns the ECU's reply, which decides the result through CheckForOK.
            receivedData = SendUdpData(udpPacket, -1)
            writeOK = CheckForOK(receivedData)
        Else 'We are offline
            writeOK = True
        End If

        Return writeOK
    End Function

End Module
