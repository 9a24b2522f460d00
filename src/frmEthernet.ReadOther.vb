' Asks the engine controller for its configuration block over UDP and unpacks the reply into the
' shared engineData structure, plus the module-level boardId and daughterBoardID. ReadOther sends
' a fixed five-byte request only while ecuOnline is True, then waits on receivingUdpClient for the
' answer. It decodes the answer only when exactly 700 bytes arrive. Decoding starts at fixed
' offsets from byte 5, then moves to a running cursor whose jumps depend on the upper bounds of
' several engineData arrays. Most two-byte values are read high byte first; signed ones go through
' SignedIntConversion. The unit setup routines are called only after a full decode.
Imports System.Net
Imports System.Net.Sockets

Partial Module frmEthernet

    ''' <summary>
    ''' Returns True only when a 700-byte reply was received and decoded. It returns False when the
    ''' controller is offline, when the receive throws, or when the reply has any other length; in
    ''' those cases engineData, boardId and daughterBoardID are left as they were.
    ''' </summary>
    Public Function ReadOther() As Boolean
        Dim receiveBytes2() As Byte
        ' Declared with upper bound 4, so the request is always exactly five bytes long.
        Dim sendBytes(4) As Byte
        ' Has one element (index 0), so substituting it for a failed receive gives a length of 1,
        ' which can never pass the 700-byte check.
        Dim emptyBuffer(0) As Byte
        Dim returnCode As Boolean
        Dim i As Integer
        Dim myIterator As Integer
        ' Running read cursor into the reply, used once the fixed-offset fields end. Each block
        ' below either reads at cIdx plus a constant and then advances it by a fixed step, or
        ' advances it inside a loop.
        Dim cIdx As Integer
        Dim startIndex As Integer

        ' Starts as False so that every path that skips the decode reports failure.
        returnCode = False

        'sample contents of "other"
        'engineData.systemTempType
        'engineData.systemPressureType
        'engineData.modelSpecificSetup
        'engineData.loadType
        'engineData.numberOfTachPulsesType
        'engineData.numberOfCylindersType
        'engineData.mapSensorType
        'engineData.tpsSensorType
        'engineData.airTempSensorType
        'engineData.waterTempSensorType
        'engineData.triggerWheelType
        'engineData.triggerSensorType
        'engineData.syncPulsesType
        'engineData.syncSensorType
        'engineData.injectionType
        'engineData.openTimeRangeType
        'engineData.ignitionType
        'engineData.triggerFilterType
        'engineData.triggerReferenceAngle
        'boardId
        'engineData.missingToothSensitivityType
        'engineData.everyOtherRevOpenTimeEnable
        'engineData.everOtherRevOpenTime
        'daughterBoardID
        'engineData.tpsSensorMaxVolts
        'engineData.tpsSensorMinVolts
        'engineData.minOpenTime
        'engineData.peakCurrent
        'engineData.holdCurrent
        'engineData.peakAndHoldEnable
        'engineData.syncTooth
        'engineData.ignitionCompMapEnable
        'engineData.fuelCompMapEnable
        'engineData.fuelEnable
        'engineData.fuelCompAirEnable
        'engineData.fuelCompWaterEnable
        'engineData.fuelCompBatteryEnable
        'engineData.fuelCompStartingEnable
        'engineData.fuelCompAccelEnable
        'engineData.fuelCompDecelEnable
        'engineData.ignitionEnable
        'engineData.ignitionCompAirEnable
        'engineData.ignitionCompWaterEnable
        'engineData.ignitionCompStartingEnable
        'engineData.primaryRevLimitType
        'engineData.primaryRevLimitRpm
        'engineData.secondaryRevLimitType
        'engineData.secondaryRevLimitRpm
        'engineData.startingIgnitionRpm
        'engineData.systemDistanceType
        'engineData.tachDutyFlag
        'engineData.batteryFuelCompArray(i)
        'engineData.fuelPumpPrimeTime
        'engineData.airTempSensorChannel
        'engineData.waterTempSensorChannel
        'engineData.lambda2Cal_0V

        sendBytes(0) = Asc("P")
        ' The request is the bytes 'P', 'E', 8, '|', 0, in that order. Any change here changes
        ' what the controller is asked for and therefore what reply layout comes back.
        sendBytes(1) = Asc("E")
        sendBytes(2) = 8
        sendBytes(3) = Asc("|")
        sendBytes(4) = 0

        If ecuOnline = True Then
            ' The request goes out on sendingUdpClient, but the answer is read from the separate
            ' receivingUdpClient below. The send therefore has to come first, and both clients
            ' must already be set up before ecuOnline is True.
            sendingUdpClient.Send(sendBytes, sendBytes.Length)

            Try
                ' UdpClient.Receive blocks until a datagram arrives and overwrites myIpEndPoint
                ' with the sender's address. Any exception it raises is swallowed by the bare
                ' Catch.
                receiveBytes2 = receivingUdpClient.Receive(myIpEndPoint)
            Catch
                ' Swallowing the exception means a failed receive ends up as a False return rather
                ' than an error thrown to the caller.
                receiveBytes2 = emptyBuffer
            End Try

            ' Bytes 0 to 4 of the reply are not decoded here; the first field is read at index 5.
            startIndex = 5
            ' The length must match exactly. A shorter or longer reply is ignored completely, so a
            ' change to the packet size on the controller side also requires changing this
            ' constant.
            If receiveBytes2.Length = 700 Then
                engineData.systemTempType = receiveBytes2(startIndex + 0)
                engineData.systemPressureType = receiveBytes2(startIndex + 1)
                engineData.modelSpecificSetup = receiveBytes2(startIndex + 2)
                engineData.loadType = receiveBytes2(startIndex + 3)
                engineData.numberOfTachPulsesType = receiveBytes2(startIndex + 4)
                engineData.numberOfCylindersType = receiveBytes2(startIndex + 5)
                engineData.mapSensorType = receiveBytes2(startIndex + 6)
                engineData.tpsSensorType = receiveBytes2(startIndex + 7)
                engineData.airTempSensorType = receiveBytes2(startIndex + 8)
                engineData.waterTempSensorType = receiveBytes2(startIndex + 9)
                engineData.triggerWheelType = receiveBytes2(startIndex + 10)
                engineData.triggerSensorType = receiveBytes2(startIndex + 11)
                engineData.syncPulsesType = receiveBytes2(startIndex + 12)
                engineData.syncSensorType = receiveBytes2(startIndex + 13)

                engineData.injectionType = receiveBytes2(startIndex + 14)
                engineData.openTimeRangeType = receiveBytes2(startIndex + 15)
                engineData.ignitionType = receiveBytes2(startIndex + 16)
                engineData.triggerFilterType = receiveBytes2(startIndex + 17)
                ' This field is not taken from the packet. boardId on the next line uses offset
                ' 18, so the fixed layout continues without a gap.
                engineData.triggerReferenceAngle = 0 'was really ignitionType2 which is always zero no
                boardId = receiveBytes2(startIndex + 18)
                engineData.missingToothSensitivityType = receiveBytes2(startIndex + 19)
                engineData.everyOtherRevOpenTimeEnable = receiveBytes2(startIndex + 20)
                ' Two-byte values are big-endian. For example, bytes 5 and 220 give 5 * 256 + 220
                ' = 1500.
                engineData.everOtherRevOpenTime = receiveBytes2(startIndex + 21) * 256 + receiveBytes2(startIndex + 22)
                daughterBoardID = receiveBytes2(startIndex + 23)
                engineData.tpsSensorMaxVolts = receiveBytes2(startIndex + 24) * 256 + receiveBytes2(startIndex + 25)

                engineData.tpsSensorMinVolts = receiveBytes2(startIndex + 26) * 256 + receiveBytes2(startIndex + 27)
                engineData.minOpenTime = receiveBytes2(startIndex + 28) * 256 + receiveBytes2(startIndex + 29)
                engineData.peakCurrent = receiveBytes2(startIndex + 30) * 256 + receiveBytes2(startIndex + 31)
                engineData.holdCurrent = receiveBytes2(startIndex + 32) * 256 + receiveBytes2(startIndex + 33)
                engineData.peakAndHoldEnable = receiveBytes2(startIndex + 34)
                engineData.syncTooth = receiveBytes2(startIndex + 35)
                engineData.ignitionCompMapEnable = receiveBytes2(startIndex + 36)
                engineData.fuelCompMapEnable = receiveBytes2(startIndex + 37)
                engineData.fuelEnable = receiveBytes2(startIndex + 38)
                engineData.fuelCompAirEnable = receiveBytes2(startIndex + 39)
                engineData.fuelCompWaterEnable = receiveBytes2(startIndex + 40)
                engineData.fuelCompBatteryEnable = receiveBytes2(startIndex + 41)
                engineData.fuelCompStartingEnable = receiveBytes2(startIndex + 42)
                engineData.fuelCompAccelEnable = receiveBytes2(startIndex + 43)
                engineData.fuelCompDecelEnable = receiveBytes2(startIndex + 44)
                engineData.ignitionEnable = receiveBytes2(startIndex + 45)
                engineData.ignitionCompAirEnable = receiveBytes2(startIndex + 46)
                engineData.ignitionCompWaterEnable = receiveBytes2(startIndex + 47)
                engineData.ignitionCompStartingEnable = receiveBytes2(startIndex + 48)
                engineData.primaryRevLimitType = receiveBytes2(startIndex + 49)
                engineData.primaryRevLimitRpm = receiveBytes2(startIndex + 50) * 256 + receiveBytes2(startIndex + 51)
                engineData.secondaryRevLimitType = receiveBytes2(startIndex + 52)
                engineData.secondaryRevLimitRpm = receiveBytes2(startIndex + 53) * 256 + receiveBytes2(startIndex + 54)
                ' As with the trigger angle, a constant is stored here and no packet byte is
                ' consumed. systemDistanceType follows directly at offset 55, right after
                ' secondaryRevLimitRpm.
                engineData.startingIgnitionRpm = 0 'did not seem to be used
                engineData.systemDistanceType = receiveBytes2(startIndex + 55)
                engineData.tachDutyFlag = receiveBytes2(startIndex + 56)
                ' The fixed part ends at startIndex + 56, so the cursor starts at 62, the first
                ' byte of the battery compensation table.
                cIdx = startIndex + 57

                ' The loop bound is inclusive, so batteryFuelCompPoints + 1 entries of two bytes
                ' each are read. For example, a value of 10 reads 11 entries, and cIdx moves from
                ' 62 to 84.
                For i = 0 To engineData.batteryFuelCompPoints
                    engineData.batteryFuelCompArray(i) = receiveBytes2(cIdx) * 256 + receiveBytes2(cIdx + 1)
                    cIdx += 2
                Next i

                engineData.fuelPumpPrimeTime = receiveBytes2(cIdx) * 256 + receiveBytes2(cIdx + 1)
                engineData.airTempSensorChannel = receiveBytes2(cIdx + 2)
                engineData.waterTempSensorChannel = receiveBytes2(cIdx + 3)
                ' Offset cIdx + 4 is not read. The lambda2 calibration values start at + 5.
                engineData.lambda2Cal_0V = receiveBytes2(cIdx + 5) * 256 + receiveBytes2(cIdx + 6)
                engineData.lambda2Cal_5V = receiveBytes2(cIdx + 7) * 256 + receiveBytes2(cIdx + 8)
                engineData.lambda2Cal_1_Lambda_Volt = receiveBytes2(cIdx + 9) * 256 + receiveBytes2(cIdx + 10)
                engineData.lambda2SensorChannel = receiveBytes2(cIdx + 11)
                engineData.lambda2LowerBounds = receiveBytes2(cIdx + 12) * 256 + receiveBytes2(cIdx + 13)
                engineData.lambda2UpperBounds = receiveBytes2(cIdx + 14) * 256 + receiveBytes2(cIdx + 15)
                engineData.lambda2SensorChannel = receiveBytes2(cIdx + 16)
                engineData.lambda2FilterType = receiveBytes2(cIdx + 17)
                engineData.lambda2InjectorMapping = receiveBytes2(cIdx + 18)
                engineData.run2SyncEnable = receiveBytes2(cIdx + 19)

                engineData.pulse2SyncRpm = receiveBytes2(cIdx + 20) * 256 + receiveBytes2(cIdx + 21)
                engineData.pulse2SyncDelta = receiveBytes2(cIdx + 22) * 256 + receiveBytes2(cIdx + 23)
                engineData.pulse2SyncPercent = receiveBytes2(cIdx + 24) * 256 + receiveBytes2(cIdx + 25)
                engineData.pulse2syncChannel = receiveBytes2(cIdx + 26)
                engineData.decelFuelCompRpm = receiveBytes2(cIdx + 27) * 256 + receiveBytes2(cIdx + 28)
                engineData.decelFuelCompMinTpsPercent = receiveBytes2(cIdx + 29) * 256 + receiveBytes2(cIdx + 30)
                engineData.decelFuelCompRpmDelta = receiveBytes2(cIdx + 31) * 256 + receiveBytes2(cIdx + 32)
                ' Values passed to SignedIntConversion are handed over as (high byte, low byte),
                ' in the same order the unsigned fields combine them.
                engineData.barometerLoadMax = SignedIntConversion(receiveBytes2(cIdx + 33), receiveBytes2(cIdx + 34))
                engineData.barometerRpmMax = receiveBytes2(cIdx + 35) * 256 + receiveBytes2(cIdx + 36)
                engineData.barometerDelayTime = receiveBytes2(cIdx + 37) * 256 + receiveBytes2(cIdx + 38)
                engineData.lambdaEnableDelayTime = receiveBytes2(cIdx + 39) * 256 + receiveBytes2(cIdx + 40)
                engineData.airTempSensorOutOfRangeValue = SignedIntConversion(receiveBytes2(cIdx + 41), receiveBytes2(cIdx + 42))
                engineData.waterTempSensorOutOfRangeValue = SignedIntConversion(receiveBytes2(cIdx + 43), receiveBytes2(cIdx + 44))
                engineData.mapSensorOutOfRangeValue = SignedIntConversion(receiveBytes2(cIdx + 45), receiveBytes2(cIdx + 46))

                engineData.random2SyncEnable = receiveBytes2(cIdx + 47)
                engineData.cylinderOrder(0) = receiveBytes2(cIdx + 48)
                engineData.cylinderOrder(1) = receiveBytes2(cIdx + 49)
                engineData.cylinderOrder(2) = receiveBytes2(cIdx + 50)
                engineData.cylinderOrder(3) = receiveBytes2(cIdx + 51)

                engineData.tpsSensorOutOfRangeValue = SignedIntConversion(receiveBytes2(cIdx + 52), receiveBytes2(cIdx + 53))
                engineData.barometerSensorOutOfRangeValue = SignedIntConversion(receiveBytes2(cIdx + 54), receiveBytes2(cIdx + 55))
                engineData.lambda1SensorOutOfRangeValue = SignedIntConversion(receiveBytes2(cIdx + 56), receiveBytes2(cIdx + 57))
                engineData.lambda2SensorOutOfRangeValue = SignedIntConversion(receiveBytes2(cIdx + 58), receiveBytes2(cIdx + 59))
                engineData.mafSensorOutOfRangeValue = SignedIntConversion(receiveBytes2(cIdx + 60), receiveBytes2(cIdx + 61))

                ' Offset cIdx + 62 is not read. The two save-list bytes sit at + 63 and + 64,
                ' which is why the cursor advances by 65 afterwards.
                engineData.dataAcqSaveList(19) = receiveBytes2(cIdx + 63)
                engineData.dataAcqSaveList(20) = receiveBytes2(cIdx + 64)

                cIdx = cIdx + 65

                ' Reads one byte per element, so the number of bytes consumed here equals the size
                ' of digitalInputType. Resizing that array shifts every field decoded after it.
                For i = 0 To UBound(engineData.digitalInputType)
                    engineData.digitalInputType(i) = receiveBytes2(cIdx)
                    cIdx += 1
                Next i

                engineData.canBusType = receiveBytes2(cIdx)
                engineData.canBusRate = receiveBytes2(cIdx + 1)
                engineData.canBusChannelList(0) = receiveBytes2(cIdx + 2)
                engineData.canBusChannelList(1) = receiveBytes2(cIdx + 3)
                engineData.canBusChannelList(2) = receiveBytes2(cIdx + 4)
                engineData.canBusChannelList(3) = receiveBytes2(cIdx + 5)
                engineData.canBusChannelMapping(0) = receiveBytes2(cIdx + 6)
                engineData.canBusChannelMapping(1) = receiveBytes2(cIdx + 7)
                engineData.canBusChannelMapping(2) = receiveBytes2(cIdx + 8)
                engineData.canBusChannelMapping(3) = receiveBytes2(cIdx + 9)
                engineData.canBusChannelMapping(4) = receiveBytes2(cIdx + 10)
                engineData.canBusChannelMapping(5) = receiveBytes2(cIdx + 11)
                engineData.canBusChannelMapping(6) = receiveBytes2(cIdx + 12)
                engineData.canBusChannelMapping(7) = receiveBytes2(cIdx + 13)
                engineData.canBusChannelList(4) = receiveBytes2(cIdx + 14)
                engineData.canBusChannelList(5) = receiveBytes2(cIdx + 15)
                ' Only offsets + 0 to + 15 are decoded, but the cursor skips 30 bytes. Bytes + 16
                ' to + 29 of this block are therefore passed over.
                cIdx += 30


                ' This block reads eight unsigned two-byte values; the next block reads eight
                ' signed ones. Each block consumes 16 bytes.
                For i = 0 To 7
                    engineData.UIextraS(i) = receiveBytes2(cIdx) * 256 + receiveBytes2(cIdx + 1)
                    cIdx = cIdx + 2
                Next

                For i = 0 To 7
                    engineData.SIextraS(i) = SignedIntConversion(receiveBytes2(cIdx), receiveBytes2(cIdx + 1))
                    cIdx = cIdx + 2
                Next

                'read in fuel angle settings
                For i = 0 To UBound(engineData.fuelAngleArray)
                    ' One signed two-byte value per element, so the bytes consumed equal twice the
                    ' size of fuelAngleArray.
                    engineData.fuelAngleArray(i) = SignedIntConversion(receiveBytes2(cIdx), receiveBytes2(cIdx + 1))
                    cIdx = cIdx + 2
                Next

                For i = 0 To 7
                    ' Eight single-byte analog filter settings, one per channel.
                    engineData.analogChannelFilter(i) = receiveBytes2(cIdx)
                    cIdx = cIdx + 1
                Next i

                engineData.airTempFilterType = receiveBytes2(cIdx)
                engineData.waterTempFilterType = receiveBytes2(cIdx + 1)
                engineData.mapFilterType = receiveBytes2(cIdx + 2)
                engineData.tpsFilterType = receiveBytes2(cIdx + 3)
                engineData.baroFilterType = receiveBytes2(cIdx + 4)
                engineData.lambda1FilterType = receiveBytes2(cIdx + 5)

                engineData.frequencyChannelFilter(0) = receiveBytes2(cIdx + 6)
                engineData.frequencyChannelFilter(1) = receiveBytes2(cIdx + 7)
                engineData.frequencyChannelFilter(2) = receiveBytes2(cIdx + 8)
                engineData.frequencyChannelFilter(3) = receiveBytes2(cIdx + 9)

                ' The named filter types and the four frequency filters used offsets + 0 to + 9,
                ' so the cursor advances by 10.
                cIdx = cIdx + 10

                ' The table is read row by row, with the second index running fastest. For
                ' example, upper bounds of 1 and 2 give 2 x 3 = 6 cells in the order (0,0), (0,1),
                ' (0,2), (1,0) and so on, consuming 12 bytes.
                For i = 0 To UBound(engineData.tcDesiredArray.array, 1)
                    For myIterator = 0 To UBound(engineData.tcDesiredArray.array, 2)
                        engineData.tcDesiredArray.array(i, myIterator) = SignedIntConversion(receiveBytes2(cIdx), receiveBytes2(cIdx + 1))
                        cIdx = cIdx + 2
                    Next myIterator
                Next i

                ' The axis arrays follow the table body: first xArray, then yArray, two signed
                ' bytes per element. Their sizes, like the table's, set where all later fields
                ' fall.
                For i = 0 To UBound(engineData.tcDesiredArray.xArray)
                    engineData.tcDesiredArray.xArray(i) = SignedIntConversion(receiveBytes2(cIdx), receiveBytes2(cIdx + 1))
                    cIdx = cIdx + 2
                Next i

                For i = 0 To UBound(engineData.tcDesiredArray.yArray)
                    engineData.tcDesiredArray.yArray(i) = SignedIntConversion(receiveBytes2(cIdx), receiveBytes2(cIdx + 1))
                    cIdx = cIdx + 2
                Next i
                ' The axis types, TPS minimum, lambda settings and the four tcFilterType bytes
                ' occupy offsets + 0 to + 18, which matches the advance of 19 below.
                engineData.tcDesiredArray.xType = receiveBytes2(cIdx)
                engineData.tcDesiredArray.yType = receiveBytes2(cIdx + 1)
                engineData.tcMinTps = SignedIntConversion(receiveBytes2(cIdx + 2), receiveBytes2(cIdx + 3))
                engineData.tcMinNonDrivenSpeed = receiveBytes2(cIdx + 4) * 256 + receiveBytes2(cIdx + 5)

                engineData.lambdaPrimaryStochRatio = receiveBytes2(cIdx + 6) * 256 + receiveBytes2(cIdx + 7)
                engineData.lambdaSecondaryStochRatio = receiveBytes2(cIdx + 8) * 256 + receiveBytes2(cIdx + 9)
                engineData.lambdaDisplayType = receiveBytes2(cIdx + 10)
                engineData.lambdaMaxNegTpsRate = SignedIntConversion(receiveBytes2(cIdx + 11), receiveBytes2(cIdx + 12))
                engineData.lambdaTempSensorType = receiveBytes2(cIdx + 13)
                engineData.digitalOutputOverCurrentOverrideFlag = receiveBytes2(cIdx + 14)
                engineData.tcFilterType(0) = receiveBytes2(cIdx + 15)
                engineData.tcFilterType(1) = receiveBytes2(cIdx + 16)
                engineData.tcFilterType(2) = receiveBytes2(cIdx + 17)
                engineData.tcFilterType(3) = receiveBytes2(cIdx + 18)

                cIdx = cIdx + 19

                For i = 0 To UBound(engineData.digitalOutputTestLightFlag)
                    ' One byte per element, so the number of bytes consumed here equals the size
                    ' of digitalOutputTestLightFlag.
                    engineData.digitalOutputTestLightFlag(i) = receiveBytes2(cIdx)
                    cIdx = cIdx + 1
                Next i

                engineData.dataExpanderMode = receiveBytes2(cIdx)
                engineData.dataAcqSaveList(12) = receiveBytes2(cIdx + 1)
                engineData.dataAcqSaveList(13) = receiveBytes2(cIdx + 2)
                engineData.dataAcqSaveList(14) = receiveBytes2(cIdx + 3)
                ' The expander mode, three save-list entries and this type byte take offsets + 0
                ' to + 4, hence the advance of 5.
                engineData.cylinderCompIgnitionType = receiveBytes2(cIdx + 4)

                cIdx = cIdx + 5
                'engineData.cylinderCompIgnitionInputArray
                For i = 0 To UBound(engineData.cylinderCompIgnitionInputArray, 1)
                    ' Reads one signed two-byte input value per element of
                    ' cylinderCompIgnitionInputArray, indexed along its first dimension.
                    engineData.cylinderCompIgnitionInputArray(i) = SignedIntConversion(receiveBytes2(cIdx), receiveBytes2(cIdx + 1))
                    cIdx = cIdx + 2
                Next i

                'engineData.cylinderCompIgnitionValueArray
                For i = 0 To UBound(engineData.cylinderCompIgnitionValueArray, 1)
                    For myIterator = 0 To UBound(engineData.cylinderCompIgnitionValueArray, 2)
                        ' Uses the same row-major order as the traction control table: the second
                        ' index runs fastest, and each cell is two signed bytes.
                        engineData.cylinderCompIgnitionValueArray(i, myIterator) = SignedIntConversion(receiveBytes2(cIdx), receiveBytes2(cIdx + 1))
                        cIdx = cIdx + 2
                    Next myIterator
                Next i


                engineData.dataAcqSaveList(15) = receiveBytes2(cIdx)
                engineData.dataAcqSaveList(16) = receiveBytes2(cIdx + 1)
                engineData.dataAcqSaveList(17) = receiveBytes2(cIdx + 2)
                engineData.dataAcqSaveList(18) = receiveBytes2(cIdx + 3)

                ' This index was also written earlier from offset + 63 of a previous block.
                ' Because this line runs later, its value is the one that remains.
                engineData.dataAcqSaveList(19) = receiveBytes2(cIdx + 4)
                engineData.tcArmChannel = receiveBytes2(cIdx + 5)
                engineData.tcArmInvertFlag = receiveBytes2(cIdx + 6)
                engineData.tcArmValue = SignedIntConversion(receiveBytes2(cIdx + 7), receiveBytes2(cIdx + 8))

                ' The air and water temperature calibration pairs are signed. Together with the TC
                ' arm fields they finish the block at offset + 16, which matches the advance of
                ' 17.
                engineData.airTempAnalogCal1 = SignedIntConversion(receiveBytes2(cIdx + 9), receiveBytes2(cIdx + 10))
                engineData.airTempAnalogCal2 = SignedIntConversion(receiveBytes2(cIdx + 11), receiveBytes2(cIdx + 12))

                engineData.waterTempAnalogCal1 = SignedIntConversion(receiveBytes2(cIdx + 13), receiveBytes2(cIdx + 14))
                engineData.waterTempAnalogCal2 = SignedIntConversion(receiveBytes2(cIdx + 15), receiveBytes2(cIdx + 16))
                cIdx = cIdx + 17

                ' Four transport values followed by four transport loads, each signed and two
                ' bytes long, for 16 bytes in total.
                engineData.lambdaTransportValue(0) = SignedIntConversion(receiveBytes2(cIdx), receiveBytes2(cIdx + 1))
                engineData.lambdaTransportValue(1) = SignedIntConversion(receiveBytes2(cIdx + 2), receiveBytes2(cIdx + 3))
                engineData.lambdaTransportValue(2) = SignedIntConversion(receiveBytes2(cIdx + 4), receiveBytes2(cIdx + 5))
                engineData.lambdaTransportValue(3) = SignedIntConversion(receiveBytes2(cIdx + 6), receiveBytes2(cIdx + 7))
                engineData.lambdaTransportLoad(0) = SignedIntConversion(receiveBytes2(cIdx + 8), receiveBytes2(cIdx + 9))
                engineData.lambdaTransportLoad(1) = SignedIntConversion(receiveBytes2(cIdx + 10), receiveBytes2(cIdx + 11))
                engineData.lambdaTransportLoad(2) = SignedIntConversion(receiveBytes2(cIdx + 12), receiveBytes2(cIdx + 13))
                engineData.lambdaTransportLoad(3) = SignedIntConversion(receiveBytes2(cIdx + 14), receiveBytes2(cIdx + 15))
                cIdx = cIdx + 16


                engineData.user1TempEnable = receiveBytes2(cIdx)
                engineData.user2TempEnable = receiveBytes2(cIdx + 1)

                ' Prints the index just past the last byte decoded. This allows the packet layout,
                ' which depends on array bounds, to be checked against the 700-byte length; every
                ' index read must stay below 700.
                Debug.Print("readOther " & cIdx + 2)

                ' These two routines run only after every field above has been assigned. On any
                ' failed exchange neither one is called.
                SetupUnits()
                updateAllFormsWithLambdaUnits()

                ' Set only at the end of a complete decode, so True means every field in the
                ' packet was assigned.
                returnCode = True

            End If
        End If

        ' The single exit point for all paths: offline, failed receive, wrong length, or success.
        Return returnCode
    End Function

End Module
