' Loads a saved calibration from a binary stream into the shared arrayData and engineData
' structures, reading each field in the file's fixed order so that every read lands on the right
' offset. The single function first reads the load and rpm axes and copies them into arrayData. It
' then checks a signature byte and reads the fuel, ignition and lambda tables. The index argument
' picks what is kept: 0 keeps all three tables, reads the whole engine-constants block and checks
' a two-byte footer, while 1, 2 and 3 keep only the fuel, ignition or lambda table and read the
' others into throwaway variables. Any exception during the read is caught, reported in a message
' box and turned into a False result.
Partial Module oldCode
    ''' <summary>
    ''' Returns False only on a bad signature, a bad footer or an exception; otherwise it returns
    ''' True. bReader must be positioned at the first byte of this block. All array bounds come from
    ''' the arrays already in memory, so those arrays must be sized before the call.
    ''' </summary>
    Public Function ReadData_V_2(ByVal bReader As System.IO.BinaryReader, ByVal index As Integer, ByVal versionFlag As Byte) As Boolean
        Dim counter, temp8 As Byte                                                                   'File Verify Byte Counters
        Dim io, jo, ko As Integer                                                                     'for for next loops.
        Dim myAnswer As myMsgBoxAnswer
        ' These buffers take their length from the current axes, so the file's axes are assumed to
        ' have exactly as many points as the in-memory ones. Because they are Object arrays, the
        ' comparisons and the copy-back below rely on late-bound conversion of the boxed UInt16
        ' values.
        Dim rpmValuesReadIn(UBound(arrayData.rpmArray)) As Object
        Dim loadValuesReadIn(UBound(arrayData.loadArray)) As Object                                                                  'declares.
        Dim sameAxis As Boolean
        Dim int16Temp As Short
        Dim uint16Temp As UShort
        ' The result starts as True, and only the signature test, the footer test and the Catch
        ' set it to False. As a result, for index 1 to 3 simply reaching the end counts as
        ' success.
        ReadData_V_2 = True                                                                                     'Bool Flag for read good or bad.
        Try
            ' sameAxis starts True, and any single differing point clears it. For example, if only
            ' loadArray(3) differs from the file, the warning still fires.
            sameAxis = True
            engineData.loadType = bReader.ReadByte
            engineData.openTimeRangeType = bReader.ReadByte
            ' The file stores the load axis before the rpm axis. Reading them in the other order
            ' would swap the two axes and shift nothing else.
            For z As Integer = 0 To UBound(arrayData.loadArray)
                loadValuesReadIn(z) = bReader.ReadUInt16()
                If loadValuesReadIn(z) <> arrayData.loadArray(z) Then
                    sameAxis = False
                End If
            Next
            For z As Integer = 0 To UBound(arrayData.rpmArray)                                      'Fills array's for my
                rpmValuesReadIn(z) = bReader.ReadUInt16()
                If rpmValuesReadIn(z) <> arrayData.rpmArray(z) Then
                    sameAxis = False
                End If
            Next
            ' The warning is shown only when a single table is loaded (index 1, 2 or 3). In that
            ' case the tables left in memory were built against the old axes, which are about to
            ' be replaced. With index 0 every table comes from the file. Loading continues
            ' whatever the user answers.
            If index = 3 Or index = 1 Or index = 2 Then
                If sameAxis = False Then
                    myAnswer = frmMain.myMsgBox("Load or RPM Indices were" & vbNewLine & "different from current.Other tables maybe affected!", myMsgBoxType.critical)
                End If
            End If
            ' The axes are copied for every index, even when they differ and before the signature
            ' byte is checked. A file that fails the signature test therefore still leaves the new
            ' axes, loadType and openTimeRangeType in place.
            For z As Integer = 0 To UBound(arrayData.rpmArray) ' rpm values
                arrayData.rpmArray(z) = rpmValuesReadIn(z)
            Next
            For z As Integer = 0 To UBound(arrayData.loadArray) ' load values
                arrayData.loadArray(z) = loadValuesReadIn(z)
            Next
            ' These 26 bytes are read only to move the stream forward to the signature byte; their
            ' values are dropped.
            For c As Integer = 0 To 25
                temp8 = bReader.ReadByte()
            Next
            counter = bReader.ReadByte()                                                                    'first byte after trash bytes is
            ' A wrong signature shows a box and stops reading before any table is touched, and the
            ' function returns False.
            If counter <> 170 Then                                                                          'the first signature. 170 or 0xAA
                MsgBox("File Error")
                ReadData_V_2 = False
                Exit Function
            End If
            ' Each table is stored row by row: the rpm index gives the row and the load index
            ' gives the column. For example, with rpmPoints = 15 and loadPoints = 15, a table is
            ' 16 × 16 = 256 UInt16 values, or 512 bytes. The file always holds fuel, then
            ' ignition, then lambda.
            If index = 0 Or index = 1 Then
                For io = 0 To arrayData.rpmPoints                                                 'load fuel in to array
                    For jo = 0 To arrayData.loadPoints
                        arrayData.fuel.raw(io, jo) = bReader.ReadUInt16()
                    Next
                Next
            Else
                ' When fuel is not wanted, its values are still read and dropped so the ignition
                ' table starts at its own offset. Removing this loop would shift every later read
                ' by a whole table.
                For io = 0 To arrayData.rpmPoints                                                 'skip fuel
                    For jo = 0 To arrayData.loadPoints
                        uint16Temp = bReader.ReadUInt16()
                    Next
                Next
            End If
            If index = 0 Or index = 2 Then
                For io = 0 To arrayData.rpmPoints                                                 'load ignition to array
                    For jo = 0 To arrayData.loadPoints
                        arrayData.ignition.raw(io, jo) = bReader.ReadUInt16()
                    Next
                Next
            Else
                ' The ignition table is skipped the same way to keep the lambda table and
                ' everything after it aligned.
                For io = 0 To arrayData.rpmPoints                                                 'skip ignition.
                    For jo = 0 To arrayData.loadPoints
                        uint16Temp = bReader.ReadUInt16()
                    Next
                Next
            End If
            If index = 0 Or index = 3 Then
                For io = 0 To arrayData.rpmPoints                                                 'load lambda data to array
                    For jo = 0 To arrayData.loadPoints
                        arrayData.desiredLambda.raw(io, jo) = bReader.ReadUInt16()
                    Next
                Next
            Else
                ' The lambda table is read and dropped in the same way when it is not selected.
                For io = 0 To arrayData.rpmPoints                                                 'skip lambda data
                    For jo = 0 To arrayData.loadPoints
                        uint16Temp = bReader.ReadUInt16()
                    Next
                Next
            End If

            ' Only index 0 reads the engine constants. For any other index the function ends here,
            ' with no footer check and the result still True.
            If index = 0 Then
                engineData.systemTempType = bReader.ReadByte
                engineData.systemPressureType = bReader.ReadByte
                engineData.numberOfTachPulsesType = bReader.ReadByte
                engineData.numberOfCylindersType = bReader.ReadByte
                engineData.mapSensorType = bReader.ReadByte
                engineData.tpsSensorType = bReader.ReadByte
                engineData.airTempSensorType = bReader.ReadByte
                engineData.waterTempSensorType = bReader.ReadByte
                engineData.triggerWheelType = bReader.ReadByte
                engineData.triggerSensorType = bReader.ReadByte
                engineData.syncPulsesType = bReader.ReadByte
                engineData.syncSensorType = bReader.ReadByte
                engineData.injectionType = bReader.ReadByte
                engineData.ignitionType = bReader.ReadByte
                ' This single byte is read and never tested. It only moves the stream from the
                ' one-byte settings to the two-byte constants.
                counter = bReader.ReadByte()                                        '2 byte engine Constants
                engineData.tpsSensorMaxVolts = bReader.ReadUInt16
                engineData.tpsSensorMinVolts = bReader.ReadUInt16
                engineData.triggerReferenceAngle = bReader.ReadUInt16
                engineData.minOpenTime = bReader.ReadUInt16
                engineData.peakCurrent = bReader.ReadUInt16
                engineData.holdCurrent = bReader.ReadUInt16
                ' fuelAngle is read as signed, unlike its neighbours. Changing the read type would
                ' not move the stream, but it would change the value: the bytes FF FF give -1 here
                ' and 65535 with ReadUInt16.
                engineData.fuelAngle = bReader.ReadInt16
                engineData.primaryRevLimitRpm = bReader.ReadUInt16
                engineData.primaryRevLimitType = bReader.ReadUInt16
                engineData.secondaryRevLimitRpm = bReader.ReadUInt16
                engineData.secondaryRevLimitType = bReader.ReadUInt16

                engineData.fuelEnable = bReader.ReadByte                            '2 byte fuel enables
                engineData.fuelCompAirEnable = bReader.ReadByte
                engineData.fuelCompWaterEnable = bReader.ReadByte
                engineData.fuelCompBatteryEnable = bReader.ReadByte
                engineData.fuelCompStartingEnable = bReader.ReadByte
                engineData.fuelCompAccelEnable = bReader.ReadByte
                engineData.fuelCompDecelEnable = bReader.ReadByte
                engineData.ignitionEnable = bReader.ReadByte                        '1 byte ignistion enables
                engineData.ignitionCompAirEnable = bReader.ReadByte
                engineData.ignitionCompWaterEnable = bReader.ReadByte
                engineData.ignitionCompStartingEnable = bReader.ReadByte
                ' These five 16-bit slots must still be read, even though nothing keeps them,
                ' because the constants after them sit at fixed offsets.
                uint16Temp = bReader.ReadUInt16() '  cranking enrichment tps                       'Extra bytes for future use
                uint16Temp = bReader.ReadUInt16() 'cranking enrichment temp
                uint16Temp = bReader.ReadUInt16() 'post start enrichment tps
                uint16Temp = bReader.ReadUInt16() 'post start time
                uint16Temp = bReader.ReadUInt16() 'post start enrichment temp
                engineData.startingFuelRpm = bReader.ReadUInt16()
                ' The cranking slot between startingFuelRpm and startingIgnitionAngle is dropped
                ' in the same way.
                uint16Temp = bReader.ReadUInt16()  '  cranking enrichment rpm
                engineData.startingIgnitionAngle = bReader.ReadInt16()
                engineData.startingIgnitionRpm = bReader.ReadUInt16 '  starting ignition rpm
                ' Five more 16-bit slots are dropped before the decel settings.
                uint16Temp = bReader.ReadUInt16() 'accel comp tps
                uint16Temp = bReader.ReadUInt16() 'accel comp rpm
                uint16Temp = bReader.ReadUInt16() 'accel comp map
                uint16Temp = bReader.ReadUInt16() 'accel comp rpm delta
                uint16Temp = bReader.ReadUInt16() 'accel comp map delta
                engineData.decelFuelCompRpm = bReader.ReadUInt16()
                engineData.decelFuelCompMinTpsPercent = bReader.ReadUInt16()
                engineData.decelFuelCompRpmDelta = bReader.ReadUInt16()
                ' The counts of chargeTimeArray and batteryFuelCompArray come from the in-memory
                ' bounds. The file must have been written with arrays of the same size, or every
                ' later field is misread.
                For io = 0 To UBound(engineData.chargeTimeArray)
                    engineData.chargeTimeArray(io) = bReader.ReadUInt16()
                Next
                For io = 0 To UBound(engineData.batteryFuelCompArray)   'third set of two byte variables
                    engineData.batteryFuelCompArray(io) = bReader.ReadUInt16()
                Next
                ' These three loops skip 9 UInt16 values, 9 Int16 values and 8 bytes, which is 18
                ' + 18 + 8 = 44 bytes in total.
                For io = 0 To 8                                          'extra bytes for future.
                    uint16Temp = bReader.ReadUInt16()
                Next
                For io = 0 To 8
                    int16Temp = bReader.ReadInt16()
                Next
                For io = 0 To 7
                    temp8 = bReader.ReadByte()
                Next
                ' The digital output types are all read first, and only then the digital output
                ' values. They are not stored in interleaved pairs.
                For io = 0 To UBound(engineData.digitalOutputType)
                    engineData.digitalOutputType(io) = bReader.ReadByte
                Next
                For io = 0 To UBound(engineData.digitalOutputValues)
                    engineData.digitalOutputValues(io) = bReader.ReadInt16
                Next


                'New Variables
                For io = 0 To UBound(engineData.digitalInputType)
                    engineData.digitalInputType(io) = bReader.ReadByte
                Next
                For io = 0 To UBound(engineData.extraArray)
                    engineData.extraArray(io) = bReader.ReadByte
                Next
                ' These loops skip 8 × 17 = 136 Int16 values, which is 272 bytes, before the IAC
                ' settings.
                For io = 0 To 7
                    For ko = 0 To 16
                        int16Temp = bReader.ReadInt16
                    Next
                Next
                engineData.iacEnable = bReader.ReadByte
                engineData.iacPolarity = bReader.ReadByte
                engineData.iacType = bReader.ReadByte
                engineData.iacGainP = bReader.ReadInt16
                ' A single Int16 between iacGainP and iacDesiredPositionStart is read and not
                ' kept.
                int16Temp = bReader.ReadInt16
                engineData.iacDesiredPositionStart = bReader.ReadInt16
                engineData.iacDesiredPositionPark = bReader.ReadInt16
                engineData.iacDesiredPositionMin = bReader.ReadInt16
                engineData.iacDesiredPositionMax = bReader.ReadInt16
                engineData.iacIdleRpm0 = bReader.ReadInt16
                engineData.iacIdleRpm1 = bReader.ReadInt16
                engineData.iacRpmStart = bReader.ReadInt16
                engineData.iacTpsPercent = bReader.ReadInt16
                engineData.iacRpmDeadBand = bReader.ReadInt16
                ' Another Int16 is dropped before the every-other-rev open time.
                int16Temp = bReader.ReadInt16
                engineData.everOtherRevOpenTime = bReader.ReadUInt16
                engineData.everyOtherRevOpenTimeEnable = bReader.ReadByte
                engineData.peakAndHoldEnable = bReader.ReadByte
                ' Only entries 0 to 3 of dataAcqSaveList are stored here. Entries 4 to 8 come much
                ' later, after the PWM block.
                engineData.dataAcqSaveList(0) = bReader.ReadByte
                engineData.dataAcqSaveList(1) = bReader.ReadByte
                engineData.dataAcqSaveList(2) = bReader.ReadByte
                engineData.dataAcqSaveList(3) = bReader.ReadByte
                engineData.iacDesiredPositionManual = bReader.ReadInt16
                engineData.iacMode = bReader.ReadByte
                engineData.modelSpecificSetup = bReader.ReadByte
                engineData.barometerType = bReader.ReadByte
                engineData.barometerChannel = bReader.ReadByte
                engineData.barometerLatch = bReader.ReadByte
                engineData.fuelCompBaroEnable = bReader.ReadByte
                engineData.ignitionCompBaroEnable = bReader.ReadByte
                ' lambdaEnable is read here and read again after the trigger and sync types. The
                ' later read is the value that remains.
                engineData.lambdaEnable = bReader.ReadByte
                For io = 0 To UBound(engineData.baroFuelCompArray)
                    engineData.baroFuelCompArray(io) = bReader.ReadUInt16
                Next
                For io = 0 To UBound(engineData.baroIgnCompArray)
                    engineData.baroIgnCompArray(io) = bReader.ReadInt16
                Next
                ' The three swapped tables follow with the same row-by-row layout and the same
                ' dimensions as the main tables. They are read only for index 0.
                For io = 0 To arrayData.rpmPoints
                    For jo = 0 To arrayData.loadPoints
                        arrayData.fuelSwapped(io, jo) = bReader.ReadUInt16()
                    Next
                Next
                For io = 0 To arrayData.rpmPoints
                    For jo = 0 To arrayData.loadPoints
                        arrayData.ignitionSwapped(io, jo) = bReader.ReadUInt16()
                    Next
                Next
                For io = 0 To arrayData.rpmPoints
                    For jo = 0 To arrayData.loadPoints
                        arrayData.desiredLambdaSwapped(io, jo) = bReader.ReadUInt16()
                    Next
                Next
                engineData.triggerPolarityType = bReader.ReadByte
                engineData.triggerPeakType = bReader.ReadByte
                engineData.syncPolarityType = bReader.ReadByte
                engineData.syncPeakType = bReader.ReadByte
                engineData.lambdaSensorType = bReader.ReadByte
                engineData.lambda1SensorChannel = bReader.ReadByte
                ' This second read overwrites the lambdaEnable value taken earlier.
                engineData.lambdaEnable = bReader.ReadByte
                engineData.lambdaTransport = bReader.ReadUInt16
                engineData.lambdaResponse = bReader.ReadUInt16
                engineData.lambda1Cal_0V = bReader.ReadUInt16
                engineData.lambda1Cal_5V = bReader.ReadUInt16
                engineData.lambda1Cal_1_Lambda_Volt = bReader.ReadUInt16
                engineData.lambdaMaxStfEvents = bReader.ReadUInt16
                engineData.lambdaMaxStf = bReader.ReadInt16
                engineData.lambdaMaxLtf = bReader.ReadInt16
                engineData.lambdaLtfStep = bReader.ReadInt16
                engineData.lambdaStfStep = bReader.ReadInt16
                engineData.lambdaDeadband = bReader.ReadInt16
                engineData.lambdaMaxPosTpsRate = bReader.ReadInt16
                engineData.lambdaMinTemp = bReader.ReadInt16
                engineData.floodClearEnable = bReader.ReadByte
                engineData.lambdaStartupDelay = bReader.ReadUInt16
                engineData.lambdaStfDeadband = bReader.ReadInt16
                engineData.primaryRevLimitDeadband = bReader.ReadUInt16
                engineData.secondaryRevLimitDeadband = bReader.ReadUInt16
                engineData.dataAcqStartChannel = bReader.ReadByte
                engineData.dataAcqStartAndOr = bReader.ReadByte
                engineData.dataAcqStartCondition = bReader.ReadByte
                engineData.dataAcqUpdateCountMax = bReader.ReadByte
                ' Each of the 8 analog channels takes 16 bytes: 8 name bytes, then 4 scale bytes
                ' and 4 offset bytes stored alternately. The order is scale 0, offset 0, scale 1,
                ' offset 1, and so on, for 128 bytes in all.
                For io = 0 To 7
                    For jo = 0 To 7
                        engineData.analogChannelName(io).nameArray(jo) = bReader.ReadByte
                    Next
                    ' nameString is rebuilt from nameArray as soon as the 8 name bytes are in, so
                    ' the text and the bytes stay consistent.
                    engineData.analogChannelName(io).nameString = ByteArrayToString(engineData.analogChannelName(io).nameArray)
                    For jo = 0 To 3
                        engineData.analogChannelScale(io).calArray(jo) = bReader.ReadByte
                        engineData.analogChannelOffset(io).calArray(jo) = bReader.ReadByte
                    Next
                Next
                ' One enable byte comes before the 4 frequency channels. Each channel then takes 8
                ' name bytes and 4 scale bytes, for 48 bytes in all.
                engineData.frequencyChannelEnable = bReader.ReadByte
                For io = 0 To 3
                    For jo = 0 To 7
                        engineData.frequencyChannelName(io).nameArray(jo) = bReader.ReadByte
                    Next
                    engineData.frequencyChannelName(io).nameString = ByteArrayToString(engineData.frequencyChannelName(io).nameArray)
                    For jo = 0 To 3
                        engineData.frequencyChannelScale(io).calArray(jo) = bReader.ReadByte()
                    Next
                Next
                ' The sensor bounds come in lower/upper pairs for each sensor, all as signed
                ' 16-bit values.
                engineData.tpsSensorLowerBounds = bReader.ReadInt16
                engineData.tpsSensorUpperBounds = bReader.ReadInt16
                engineData.airTempLowerBounds = bReader.ReadInt16
                engineData.airTempUpperBounds = bReader.ReadInt16
                engineData.waterTempLowerBounds = bReader.ReadInt16
                engineData.waterTempUpperBounds = bReader.ReadInt16
                engineData.mapSensorLowerBounds = bReader.ReadInt16
                engineData.mapSensorUpperBounds = bReader.ReadInt16
                engineData.barometerLowerBounds = bReader.ReadInt16
                engineData.barometerUpperBounds = bReader.ReadInt16
                engineData.peakAndHoldAdaptiveEnable = bReader.ReadByte
                ' Delay, duty and flyback are stored interleaved for each of the 8 entries, so 8 ×
                ' 3 UInt16 values make 48 bytes.
                For io = 0 To 7
                    engineData.peakAndHoldDelay(io) = bReader.ReadUInt16
                    engineData.peakAndHoldDuty(io) = bReader.ReadUInt16
                    engineData.peakAndHoldFlyback(io) = bReader.ReadUInt16
                Next
                engineData.basicModeEnable = bReader.ReadByte
                engineData.basicModeRevLimitBump = bReader.ReadByte
                ' Fuel and ignition values for basic mode alternate, three pairs of Int16.
                For io = 0 To 2
                    engineData.basicModeFuelArray(io) = bReader.ReadInt16
                    engineData.basicModeIgnitionArray(io) = bReader.ReadInt16
                Next
                engineData.stagedEnable = bReader.ReadByte
                engineData.stagedLoadIndex = bReader.ReadByte
                engineData.stagedRpmIndex = bReader.ReadByte
                engineData.boostRevLimitType = bReader.ReadUInt16
                engineData.boostRevLimitMap = bReader.ReadUInt16
                engineData.boostRevLimitDeadband = bReader.ReadUInt16
                engineData.fastInterruptType = bReader.ReadByte
                engineData.fastInterruptDelayIndex = bReader.ReadByte
                engineData.pwmFrequencyIndexA = bReader.ReadByte
                engineData.pwmFrequencyIndexB = bReader.ReadByte
                ' This loop reuses the ByVal parameter index as its counter. The caller's value is
                ' unaffected, and every test on index has already been made, so nothing later
                ' depends on it.
                For index = 0 To UBound(engineData.pwm)
                    ' Each PWM entry is stored as three type bytes, then its x/y breakpoint pairs,
                    ' then its byte table.
                    With engineData.pwm(index)
                        .enable = bReader.ReadByte
                        .xType = bReader.ReadByte
                        .yType = bReader.ReadByte
                        ' The x and y breakpoints are stored as interleaved pairs. The loop bound
                        ' comes from xArray, so yArray must be at least as long.
                        For io = 0 To (UBound(.xArray))
                            .xArray(io) = bReader.ReadInt16
                            .yArray(io) = bReader.ReadInt16
                        Next
                        ' The PWM table is read row by row, one byte per cell, using both
                        ' dimensions of the in-memory array.
                        For io = 0 To UBound(.array, 1)
                            For ko = 0 To UBound(.array, 2)
                                .array(io, ko) = bReader.ReadByte
                            Next
                        Next
                    End With
                Next
                ' The remaining dataAcqSaveList entries, 4 to 8, are read here, continuing from
                ' the four read before the PWM block.
                engineData.dataAcqSaveList(4) = bReader.ReadByte
                engineData.dataAcqSaveList(5) = bReader.ReadByte
                engineData.dataAcqSaveList(6) = bReader.ReadByte
                engineData.dataAcqSaveList(7) = bReader.ReadByte
                engineData.dataAcqSaveList(8) = bReader.ReadByte

                engineData.engineType = bReader.ReadByte
                engineData.modelConfig = bReader.ReadByte
                ' Each comp entry holds its load axis, then its temperature axis, then a 2D Int16
                ' table read row by row. All the sizes come from the arrays already in memory.
                For io = 0 To UBound(engineData.comp)
                    With engineData.comp(io)
                        For jo = 0 To UBound(.loadArray)
                            .loadArray(jo) = bReader.ReadInt16
                        Next
                        For jo = 0 To UBound(.tempArray)
                            .tempArray(jo) = bReader.ReadInt16
                        Next
                        For jo = 0 To UBound(.array, 1)
                            For ko = 0 To UBound(.array, 2)
                                .array(jo, ko) = bReader.ReadInt16
                            Next
                        Next
                    End With
                Next
                For io = 0 To UBound(engineData.fuelAngleArray)
                    engineData.fuelAngleArray(io) = bReader.ReadInt16
                Next
                For io = 0 To UBound(engineData.UIextraS)
                    engineData.UIextraS(io) = bReader.ReadUInt16
                Next
                For io = 0 To UBound(engineData.SIextraS)
                    engineData.SIextraS(io) = bReader.ReadInt16
                Next
                engineData.user1TempSensorType = bReader.ReadByte
                engineData.user2TempSensorType = bReader.ReadByte
                ' The resistance table is 4 rows of 3 UInt16 values read row by row, 12 values in
                ' all.
                For io = 0 To 3
                    For jo = 0 To 2
                        engineData.tempSensorResistance(io, jo) = bReader.ReadUInt16
                    Next
                Next
                ' Each of the 4 analog cut entries takes 6 bytes: a channel byte, a type byte and
                ' two Int16 cut points.
                For io = 0 To 3
                    engineData.analogCutChannel(io) = bReader.ReadByte
                    engineData.analogCutType(io) = bReader.ReadByte
                    For jo = 0 To 1
                        engineData.analogCutPoints(io, jo) = bReader.ReadInt16
                    Next
                Next
                ' Another single byte is read without being tested. It only keeps the following
                ' calibration values aligned.
                counter = bReader.ReadByte                                        '2 byte engine Constants
                engineData.mapSensorUpperCal = bReader.ReadInt16
                engineData.mapSensorLowerCal = bReader.ReadInt16
                engineData.barometerUpperCal = bReader.ReadInt16
                engineData.barometerLowerCal = bReader.ReadInt16
                engineData.ignitionAngleMax = bReader.ReadInt16
                engineData.ignitionAngleMin = bReader.ReadInt16
                engineData.dataAcqStartValue = bReader.ReadInt16
                engineData.dataAcqStartGreaterLess = bReader.ReadByte
                engineData.tcType = bReader.ReadByte
                engineData.tcEnable = bReader.ReadByte
                ' The traction control channels (4), pulses (2), distances (2) and averaging
                ' factors (2) are each read as a separate run, not interleaved per wheel.
                For io = 0 To 3
                    engineData.tcChannel(io) = bReader.ReadByte
                Next
                For io = 0 To 1
                    engineData.tcPulses(io) = bReader.ReadByte
                Next
                For io = 0 To 1
                    engineData.tcDistance(io) = bReader.ReadUInt16
                Next
                For io = 0 To 1
                    engineData.tcAverageFactor(io) = bReader.ReadByte
                Next
                engineData.tcDesiredValue = bReader.ReadInt16
                engineData.tcMaxIgnitionReduction = bReader.ReadInt16
                engineData.tcMaxIgnitionCutPercent = bReader.ReadInt16
                engineData.tcGainP = bReader.ReadInt16
                engineData.tcGainI = bReader.ReadInt16
                engineData.tcCutGainP = bReader.ReadInt16
                engineData.tcCutGainI = bReader.ReadInt16
                ' This untested byte separates the traction control gains from the per-cylinder
                ' tooth and offset bytes.
                counter = bReader.ReadByte
                For io = 0 To 7
                    engineData.cylinderTooth(io) = bReader.ReadByte
                Next
                For io = 0 To 7
                    engineData.cylinderOffsetAngle(io) = bReader.ReadByte
                Next
                engineData.lambda1UpperBounds = bReader.ReadInt16
                engineData.lambda1LowerBounds = bReader.ReadInt16
                engineData.syncTooth = bReader.ReadByte
                engineData.airTempFilterType = bReader.ReadByte
                engineData.waterTempFilterType = bReader.ReadByte
                engineData.mapFilterType = bReader.ReadByte
                engineData.tpsFilterType = bReader.ReadByte
                engineData.baroFilterType = bReader.ReadByte
                engineData.lambda1FilterType = bReader.ReadByte
                ' After the 8 analog filter bytes, 126 bytes are skipped to reach the footer.
                For io = 0 To 7
                    engineData.analogChannelFilter(io) = bReader.ReadByte
                Next
                For io = 0 To 125
                    counter = bReader.ReadByte                                          'extra bytes for future use
                Next

                ' The footer must be 85 (0x55) followed by 170 (0xAA). For example, the bytes 55
                ' AA give True, while AA 55 or any other pair gives False.
                counter = bReader.ReadByte                                                              'Read two footer
                temp8 = bReader.ReadByte                                                                '0xAA55 and 55AA
                If counter = 85 And temp8 = 170 Then                                                    'depending on
                    ReadData_V_2 = True                                                                 'Configuration
                Else                                                                                    'file or RAM.
                    ReadData_V_2 = False
                End If

                ' This call runs after the footer test whether or not it passed. By then
                ' extraArray and the rest of the block have been filled from the file.
                frmEthernet.decodeExtraArray()

            End If

        Catch
            ' Any exception lands here, such as reaching the end of the stream when the file is
            ' shorter than this layout. Fields assigned before the failure keep their new values;
            ' nothing is restored.
            Dim errorMsg2 As String = "An error has occured while reading your file." & vbNewLine & "Please resave the file and try to load it again."
            frmMain.myMsgBox(errorMsg2, myMsgBoxType.critical)

            ReadData_V_2 = False
        End Try

    End Function

End Module
