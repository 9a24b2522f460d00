' Restores an engine-tuning setup from a binary stream with a fixed, position-dependent layout,
' writing straight into the shared frmGlobal.arrayData, frmGlobal.engineData and
' frmGlobal.dataExpander state. ReadData_V_3 reads a header, the load and rpm axis arrays and,
' after a section-marker check, the three main tables in file order. The index argument decides
' which tables are kept: 0 keeps all of them and also reads the long setup block, while 1, 2 or 3
' keeps one table and reads past the others so the stream position stays aligned. versionFlag adds
' one or two more sections, each ending in fixed filler bytes. False comes from a bad section
' marker, a failed read, or, for index 0, a bad end marker; fixFile then runs on every path except
' the bad-section-marker exit.
Partial Module oldCode

#Region "version 3"
    ''' <summary>
    ''' The reader must sit on the first byte of this layout, because every value is taken in strict
    ''' sequence and nothing is located by offset. Index 0 loads everything, 1 loads only fuel, 2
    ''' only ignition and 3 only desired lambda. For example, with index 2 the fuel table is read
    ''' and dropped, ignition is stored, lambda is read and dropped, the setup block is skipped and
    ''' the result stays True with no end-marker check. Any other index value stores no table and
    ''' also returns True.
    ''' </summary>
    Public Function ReadData_V_3(ByVal bReader As System.IO.BinaryReader, ByVal index As Integer, ByVal versionFlag As Byte) As Boolean
        ' Both temporaries are sized from the arrays already in memory, so the number of axis
        ' values read is fixed by the current array lengths, not by the file. A file written with
        ' a different axis count would shift every later field. Elements are Object, so each
        ' UInt16 is boxed and compared and copied back through late binding.
        Dim rpmTemp(UBound(frmGlobal.arrayData.rpmArray)) As Object
        Dim loadTemp(UBound(frmGlobal.arrayData.loadArray)) As Object
        Dim data As Byte
        Dim data1 As Byte
        Dim wData As UInt16
        Dim sTemp As Int16
        Dim rsn As MyMsgBoxAnswer
        Dim rpmIndexArrayEqual As Boolean
        Dim errMessage As String

        Debug.Print("ReadData_V_3")

        ' True is the default result, and only the bad section marker, the end-marker check and
        ' the Catch block can change it.
        ReadData_V_3 = True
        Try
            rpmIndexArrayEqual = True
            ' These two bytes are stored before any check runs, so they stay changed even if the
            ' section marker below fails.
            frmGlobal.engineData.loadType = bReader.ReadByte
            frmGlobal.engineData.openTimeRangeType = bReader.ReadByte

            ' The file holds the load axis first and the rpm axis after it. Any single value that
            ' differs from memory clears rpmIndexArrayEqual, and the same flag covers both axes.
            For I As Integer = 0 To UBound(frmGlobal.arrayData.loadArray)
                loadTemp(I) = bReader.ReadUInt16
                If (loadTemp(I) <> frmGlobal.arrayData.loadArray(I)) Then rpmIndexArrayEqual = False
            Next I

            For I As Integer = 0 To UBound(frmGlobal.arrayData.rpmArray)
                rpmTemp(I) = bReader.ReadUInt16
                If (rpmTemp(I) <> frmGlobal.arrayData.rpmArray(I)) Then rpmIndexArrayEqual = False
            Next I

            ' The warning appears only when a single table is loaded, where the other tables in
            ' memory were built on the old axes. A full load with index 0 replaces everything, so
            ' it stays silent.
            If index = 3 Or index = 1 Or index = 2 Then
                If rpmIndexArrayEqual = False Then
                    ' The answer is stored in rsn but nothing reads it, so the load continues
                    ' whichever button the user picks.
                    rsn = frmMain.myMsgBox("Load or RPM Indices were" + ControlChars.CrLf + _
                               "different from current.Other tables maybe affected!", myMsgBoxType.Critical)
                End If
            End If

            ' The axes from the file replace the ones in memory for every index value and whatever
            ' the user answered. Even a single-table load therefore changes both axes.
            For I As Integer = 0 To UBound(frmGlobal.arrayData.rpmArray)
                frmGlobal.arrayData.rpmArray(I) = rpmTemp(I)
            Next I

            For I As Integer = 0 To UBound(frmGlobal.arrayData.loadArray)
                frmGlobal.arrayData.loadArray(I) = loadTemp(I)
            Next I

            ' Twenty-six bytes (0 to 25) are read and dropped to reach the section marker; their
            ' content is not used here.
            For J As Integer = 0 To 25
                data = bReader.ReadByte
            Next J

            ' A wrong section marker shows a message and stops reading before any table is
            ' touched, and the function returns False.
            data = bReader.ReadByte
            If (data <> 170) Then
                MsgBox("File Error")
                ReadData_V_3 = False
                ' Leaving here also skips the fixFile call at the end, which every other path
                ' reaches. The two type bytes and both axis arrays have already been replaced by
                ' this point.
                Exit Function
            End If

            If (index = 0) Or (index = 1) Then
                For I As Integer = 0 To frmGlobal.arrayData.rpmPoints
                    For J As Integer = 0 To frmGlobal.arrayData.loadPoints
                        frmGlobal.arrayData.fuel.raw(I, J) = bReader.ReadUInt16
                    Next J
                Next I
            Else
                ' The table that is not wanted is still read value by value into wData and
                ' dropped. This keeps the reader on the next table's first byte. Without it, the
                ' ignition and lambda data would be read from the wrong place.
                For I As Integer = 0 To frmGlobal.arrayData.rpmPoints
                    For J As Integer = 0 To frmGlobal.arrayData.loadPoints
                        wData = bReader.ReadUInt16
                    Next J
                Next I
            End If

            ' The rule is the same as for fuel: ignition is kept for index 0 or 2 and skipped over
            ' with the same number of reads otherwise.
            If (index = 0) Or (index = 2) Then
                For I As Integer = 0 To frmGlobal.arrayData.rpmPoints
                    For J As Integer = 0 To frmGlobal.arrayData.loadPoints
                        frmGlobal.arrayData.ignition.raw(I, J) = bReader.ReadUInt16
                    Next J
                Next I
            Else
                For I As Integer = 0 To frmGlobal.arrayData.rpmPoints
                    For J As Integer = 0 To frmGlobal.arrayData.loadPoints
                        wData = bReader.ReadUInt16
                    Next J
                Next I
            End If

            ' Desired lambda is kept for index 0 or 3. It is the last table of the common section,
            ' so after this loop the reader sits at the start of the setup block for every index.
            If (index = 0) Or (index = 3) Then
                For I As Integer = 0 To frmGlobal.arrayData.rpmPoints
                    For J As Integer = 0 To frmGlobal.arrayData.loadPoints
                        frmGlobal.arrayData.desiredLambda.raw(I, J) = bReader.ReadUInt16
                    Next J
                Next I
            Else
                For I As Integer = 0 To frmGlobal.arrayData.rpmPoints
                    For J As Integer = 0 To frmGlobal.arrayData.loadPoints
                        wData = bReader.ReadUInt16
                    Next J
                Next I
            End If

            ' Only a full load reads past this point. Single-table loads end here with True and
            ' never read or check the end marker, so a damaged tail goes unnoticed for them.
            If (index = 0) Then
                ' The setup block opens with fourteen single-byte type selectors, one after
                ' another in this order.
                frmGlobal.engineData.systemTempType = bReader.ReadByte
                frmGlobal.engineData.systemPressureType = bReader.ReadByte

                frmGlobal.engineData.numberOfTachPulsesType = bReader.ReadByte
                frmGlobal.engineData.numberOfCylindersType = bReader.ReadByte
                frmGlobal.engineData.mapSensorType = bReader.ReadByte
                frmGlobal.engineData.tpsSensorType = bReader.ReadByte

                frmGlobal.engineData.airTempSensorType = bReader.ReadByte
                frmGlobal.engineData.waterTempSensorType = bReader.ReadByte
                frmGlobal.engineData.triggerWheelType = bReader.ReadByte
                frmGlobal.engineData.triggerSensorType = bReader.ReadByte

                frmGlobal.engineData.syncPulsesType = bReader.ReadByte
                frmGlobal.engineData.syncSensorType = bReader.ReadByte
                frmGlobal.engineData.injectionType = bReader.ReadByte
                frmGlobal.engineData.ignitionType = bReader.ReadByte

                ' One byte between ignitionType and tpsSensorMaxVolts is read into data and not
                ' used.
                data = bReader.ReadByte

                frmGlobal.engineData.tpsSensorMaxVolts = bReader.ReadUInt16
                frmGlobal.engineData.tpsSensorMinVolts = bReader.ReadUInt16
                frmGlobal.engineData.triggerReferenceAngle = bReader.ReadUInt16
                frmGlobal.engineData.minOpenTime = bReader.ReadUInt16
                frmGlobal.engineData.peakCurrent = bReader.ReadUInt16
                frmGlobal.engineData.holdCurrent = bReader.ReadUInt16
                ' fuelAngle is read as a signed Int16 while its neighbours are unsigned. The two
                ' bytes are the same size either way, so the choice changes only how the value is
                ' interpreted.
                frmGlobal.engineData.fuelAngle = bReader.ReadInt16
                frmGlobal.engineData.primaryRevLimitRpm = bReader.ReadUInt16
                frmGlobal.engineData.primaryRevLimitType = bReader.ReadUInt16
                frmGlobal.engineData.secondaryRevLimitRpm = bReader.ReadUInt16
                frmGlobal.engineData.secondaryRevLimitType = bReader.ReadUInt16

                ' Eleven enable bytes follow in fixed order: seven for fuel and its compensations,
                ' then four for ignition.
                frmGlobal.engineData.fuelEnable = bReader.ReadByte
                frmGlobal.engineData.fuelCompAirEnable = bReader.ReadByte
                frmGlobal.engineData.fuelCompWaterEnable = bReader.ReadByte
                frmGlobal.engineData.fuelCompBatteryEnable = bReader.ReadByte
                frmGlobal.engineData.fuelCompStartingEnable = bReader.ReadByte
                frmGlobal.engineData.fuelCompAccelEnable = bReader.ReadByte
                frmGlobal.engineData.fuelCompDecelEnable = bReader.ReadByte
                frmGlobal.engineData.ignitionEnable = bReader.ReadByte
                frmGlobal.engineData.ignitionCompAirEnable = bReader.ReadByte
                frmGlobal.engineData.ignitionCompWaterEnable = bReader.ReadByte
                frmGlobal.engineData.ignitionCompStartingEnable = bReader.ReadByte

                ' Five UInt16 values (10 bytes) are read and dropped here, and startingFuelRpm
                ' follows them.
                wData = bReader.ReadUInt16
                wData = bReader.ReadUInt16
                wData = bReader.ReadUInt16
                wData = bReader.ReadUInt16
                wData = bReader.ReadUInt16

                frmGlobal.engineData.startingFuelRpm = bReader.ReadUInt16

                ' One UInt16 between startingFuelRpm and startingIgnitionAngle is dropped, and
                ' five more are dropped after startingIgnitionRpm.
                wData = bReader.ReadUInt16
                frmGlobal.engineData.startingIgnitionAngle = bReader.ReadInt16
                frmGlobal.engineData.startingIgnitionRpm = bReader.ReadUInt16
                wData = bReader.ReadUInt16
                wData = bReader.ReadUInt16
                wData = bReader.ReadUInt16
                wData = bReader.ReadUInt16
                wData = bReader.ReadUInt16

                frmGlobal.engineData.decelFuelCompRpm = bReader.ReadUInt16
                frmGlobal.engineData.decelFuelCompMinTpsPercent = bReader.ReadUInt16
                frmGlobal.engineData.decelFuelCompRpmDelta = bReader.ReadUInt16

                ' The length of each of these arrays in memory sets how many values are taken. The
                ' file must have been written with the same lengths, or every later field shifts.
                For I As Integer = 0 To UBound(frmGlobal.engineData.chargeTimeArray)
                    frmGlobal.engineData.chargeTimeArray(I) = bReader.ReadUInt16
                Next I

                For I As Integer = 0 To UBound(frmGlobal.engineData.batteryFuelCompArray)
                    frmGlobal.engineData.batteryFuelCompArray(I) = bReader.ReadUInt16
                Next I

                '9 of each
                For I As Integer = 0 To 8
                    ' Nine Int16 values (18 bytes) are read into sTemp and dropped. Only the
                    ' stream position matters for them.
                    sTemp = bReader.ReadInt16
                Next I

                'digital in/output temp
                For I As Integer = 0 To UBound(frmGlobal.engineData.digitalOutputType)
                    ' The digital setup is read as three separate runs: output type bytes, then
                    ' output values as Int16, then input type bytes. The runs are not interleaved
                    ' per channel.
                    frmGlobal.engineData.digitalOutputType(I) = bReader.ReadByte
                Next I

                For I As Integer = 0 To UBound(frmGlobal.engineData.digitalOutputValues)
                    frmGlobal.engineData.digitalOutputValues(I) = bReader.ReadInt16
                Next I

                For I As Integer = 0 To UBound(frmGlobal.engineData.digitalInputType)
                    frmGlobal.engineData.digitalInputType(I) = bReader.ReadByte
                Next I

                'read extra array -future
                For I As Integer = 0 To UBound(frmGlobal.engineData.extraArray)
                    ' The extraArray bytes are kept as raw bytes. They are stored here before
                    ' decodeExtraArray is called at the end of the full load.
                    frmGlobal.engineData.extraArray(I) = bReader.ReadByte
                Next I

                ' When versionFlag is above 1, iacEnable, iacPolarity, iacType, iacGainP,
                ' iacRpmDeadBand, iacRpmStart and iacTpsPercent are read again later, and those
                ' later values replace the ones read here.
                frmGlobal.engineData.iacEnable = bReader.ReadByte
                frmGlobal.engineData.iacPolarity = bReader.ReadByte
                frmGlobal.engineData.iacType = bReader.ReadByte

                frmGlobal.engineData.iacGainP = bReader.ReadInt16

                ' One Int16 between iacGainP and the desired-position fields is read and dropped.
                sTemp = bReader.ReadInt16

                frmGlobal.engineData.iacDesiredPositionStart = bReader.ReadInt16
                frmGlobal.engineData.iacDesiredPositionPark = bReader.ReadInt16
                frmGlobal.engineData.iacDesiredPositionMin = bReader.ReadInt16
                frmGlobal.engineData.iacDesiredPositionMax = bReader.ReadInt16

                frmGlobal.engineData.iacIdleRpm0 = bReader.ReadInt16
                frmGlobal.engineData.iacIdleRpm1 = bReader.ReadInt16
                frmGlobal.engineData.iacRpmStart = bReader.ReadInt16
                frmGlobal.engineData.iacTpsPercent = bReader.ReadInt16
                frmGlobal.engineData.iacRpmDeadBand = bReader.ReadInt16

                frmGlobal.engineData.everOtherRevOpenTime = bReader.ReadUInt16
                ' The raw byte is converted to everyOtherRevOpenTimeType without a range check, so
                ' any byte value becomes an enum value.
                frmGlobal.engineData.everyOtherRevOpenTimeEnable = CType(bReader.ReadByte, everyOtherRevOpenTimeType)
                frmGlobal.engineData.peakAndHoldEnable = bReader.ReadByte()

                For I As Integer = 0 To 3

                    ' Slots 0 to 3 of dataAcqSaveList are filled here. Slots 4 to 8 come after the
                    ' pwm section, and slots 9 to 14 are filled only when versionFlag is above 0.
                    frmGlobal.engineData.dataAcqSaveList(I) = bReader.ReadByte

                Next I

                'pressure sensor
                frmGlobal.engineData.iacDesiredPositionManual = bReader.ReadInt16
                frmGlobal.engineData.iacMode = bReader.ReadByte
                frmGlobal.engineData.modelSpecificSetup = bReader.ReadByte
                frmGlobal.engineData.barometerType = bReader.ReadByte
                frmGlobal.engineData.barometerChannel = bReader.ReadByte
                frmGlobal.engineData.barometerLatch = bReader.ReadByte
                frmGlobal.engineData.fuelCompBaroEnable = bReader.ReadByte
                frmGlobal.engineData.ignitionCompBaroEnable = bReader.ReadByte
                ' lambdaEnable is read here as a plain byte and read again a few fields later with
                ' a cast. The second read wins, but both bytes must still be consumed.
                frmGlobal.engineData.lambdaEnable = bReader.ReadByte
                ' The barometer fuel compensation values are read as UInt16 and the barometer
                ' ignition values as Int16. Each run's length comes from the array in memory.
                For I As Integer = 0 To UBound(frmGlobal.engineData.baroFuelCompArray)
                    frmGlobal.engineData.baroFuelCompArray(I) = bReader.ReadUInt16
                Next I

                For I As Integer = 0 To UBound(frmGlobal.engineData.baroIgnCompArray)
                    frmGlobal.engineData.baroIgnCompArray(I) = bReader.ReadInt16
                Next I

                ' The three swapped tables use the same rpmPoints × loadPoints shape as the main
                ' tables. Unlike those, they are always stored in full, with no index-based
                ' selection.
                For I As Integer = 0 To frmGlobal.arrayData.rpmPoints
                    For J As Integer = 0 To frmGlobal.arrayData.loadPoints
                        frmGlobal.arrayData.fuelSwapped(I, J) = bReader.ReadUInt16
                    Next J
                Next I

                For I As Integer = 0 To frmGlobal.arrayData.rpmPoints
                    For J As Integer = 0 To frmGlobal.arrayData.loadPoints
                        frmGlobal.arrayData.ignitionSwapped(I, J) = bReader.ReadUInt16
                    Next J
                Next I

                For I As Integer = 0 To frmGlobal.arrayData.rpmPoints
                    For J As Integer = 0 To frmGlobal.arrayData.loadPoints
                        frmGlobal.arrayData.desiredLambdaSwapped(I, J) = bReader.ReadUInt16
                    Next J
                Next I

                'sensors
                frmGlobal.engineData.triggerPolarityType = bReader.ReadByte
                frmGlobal.engineData.triggerPeakType = bReader.ReadByte
                frmGlobal.engineData.syncPolarityType = bReader.ReadByte
                frmGlobal.engineData.syncPeakType = bReader.ReadByte
                ' The lambda sensor type byte is cast to EnumLambdaSensorType, and the enable byte
                ' two fields later is cast to enableFlagType. Neither cast checks the range.
                frmGlobal.engineData.lambdaSensorType = CType(bReader.ReadByte, EnumLambdaSensorType)
                frmGlobal.engineData.lambda1SensorChannel = bReader.ReadByte
                ' This value overwrites the lambdaEnable stored earlier from the baro section.
                frmGlobal.engineData.lambdaEnable = CType(bReader.ReadByte, enableFlagType)

                frmGlobal.engineData.lambdaTransport = bReader.ReadUInt16
                frmGlobal.engineData.lambdaResponse = bReader.ReadUInt16
                frmGlobal.engineData.lambda1Cal_0V = bReader.ReadUInt16
                frmGlobal.engineData.lambda1Cal_5V = bReader.ReadUInt16
                frmGlobal.engineData.lambda1Cal_1_Lambda_Volt = bReader.ReadUInt16

                frmGlobal.engineData.lambdaMaxStfEvents = bReader.ReadUInt16
                frmGlobal.engineData.lambdaMaxStf = bReader.ReadInt16
                frmGlobal.engineData.lambdaMaxLtf = bReader.ReadInt16
                frmGlobal.engineData.lambdaLtfStep = bReader.ReadInt16

                frmGlobal.engineData.lambdaStfStep = bReader.ReadInt16
                frmGlobal.engineData.lambdaDeadband = bReader.ReadInt16
                frmGlobal.engineData.lambdaMaxPosTpsRate = bReader.ReadInt16
                frmGlobal.engineData.lambdaMinTemp = bReader.ReadInt16
                ' The layout has no alignment padding: this single byte sits between 16-bit
                ' fields, and everything after it continues at an odd offset.
                frmGlobal.engineData.floodClearEnable = CType(bReader.ReadByte, flagType)
                frmGlobal.engineData.lambdaStartupDelay = bReader.ReadUInt16
                frmGlobal.engineData.lambdaStfDeadband = bReader.ReadInt16
                frmGlobal.engineData.primaryRevLimitDeadband = bReader.ReadUInt16
                frmGlobal.engineData.secondaryRevLimitDeadband = bReader.ReadUInt16

                ' The data-acquisition start settings take four single bytes, and the AndOr byte
                ' is cast to DataAcqAndOrType.
                frmGlobal.engineData.dataAcqStartChannel = bReader.ReadByte
                frmGlobal.engineData.dataAcqStartAndOr = CType(bReader.ReadByte, DataAcqAndOrType)
                frmGlobal.engineData.dataAcqStartCondition = bReader.ReadByte
                frmGlobal.engineData.dataAcqUpdateCountMax = bReader.ReadByte
                For I As Integer = 0 To 7
                    'Analog Channel Name
                    For J As Integer = 0 To 7
                        ' Each of the eight analog channels starts with eight name bytes.
                        ' ByteArrayToString then builds nameString from them, so nameArray and
                        ' nameString stay in step.
                        frmGlobal.engineData.analogChannelName(I).nameArray(J) = bReader.ReadByte
                    Next J
                    'convert from array to string
                    frmGlobal.engineData.analogChannelName(I).nameString = ByteArrayToString(frmGlobal.engineData.analogChannelName(I).nameArray)

                    'channel Scale - convert from array to string
                    For J As Integer = 0 To 3
                        ' Scale and offset bytes alternate in the file, so the stream order is
                        ' scale0, offset0, scale1, offset1 up to index 3. Each channel therefore
                        ' takes 8 name bytes plus 8 calibration bytes, which makes 128 bytes for
                        ' all eight channels.
                        frmGlobal.engineData.analogChannelScale(I).calArray(J) = bReader.ReadByte
                        frmGlobal.engineData.analogChannelOffset(I).calArray(J) = bReader.ReadByte
                    Next J

                    ' The four collected bytes of each array are passed to ByteArrayToSingle only
                    ' after all four are read, and the result is stored in calValue.
                    frmGlobal.engineData.analogChannelScale(I).calValue = ByteArrayToSingle(frmGlobal.engineData.analogChannelScale(I).calArray)
                    frmGlobal.engineData.analogChannelOffset(I).calValue = ByteArrayToSingle(frmGlobal.engineData.analogChannelOffset(I).calArray)
                Next I

                frmGlobal.engineData.frequencyChannelEnable = CType(bReader.ReadByte, flagType)

                'frequency channel name and scale
                For I As Integer = 0 To 3
                    'Frequency Channel Name
                    For J As Integer = 0 To 7
                        ' Frequency channels carry a name and a scale but no offset: 12 bytes
                        ' each, which makes 48 bytes for the four channels.
                        frmGlobal.engineData.frequencyChannelName(I).nameArray(J) = bReader.ReadByte
                    Next J
                    'convert from array to string
                    frmGlobal.engineData.frequencyChannelName(I).nameString = ByteArrayToString(frmGlobal.engineData.frequencyChannelName(I).nameArray)

                    'channel Scale - convert from array to string
                    For J As Integer = 0 To 3
                        frmGlobal.engineData.frequencyChannelScale(I).calArray(J) = bReader.ReadByte
                    Next J

                    frmGlobal.engineData.frequencyChannelScale(I).calValue = ByteArrayToSingle(frmGlobal.engineData.frequencyChannelScale(I).calArray)
                Next I

                ' Ten Int16 bounds follow in fixed pairs, lower before upper, for TPS, air
                ' temperature, water temperature, MAP and barometer.
                frmGlobal.engineData.tpsSensorLowerBounds = bReader.ReadInt16
                frmGlobal.engineData.tpsSensorUpperBounds = bReader.ReadInt16
                frmGlobal.engineData.airTempLowerBounds = bReader.ReadInt16
                frmGlobal.engineData.airTempUpperBounds = bReader.ReadInt16
                frmGlobal.engineData.waterTempLowerBounds = bReader.ReadInt16
                frmGlobal.engineData.waterTempUpperBounds = bReader.ReadInt16
                frmGlobal.engineData.mapSensorLowerBounds = bReader.ReadInt16
                frmGlobal.engineData.mapSensorUpperBounds = bReader.ReadInt16
                frmGlobal.engineData.barometerLowerBounds = bReader.ReadInt16
                frmGlobal.engineData.barometerUpperBounds = bReader.ReadInt16
                frmGlobal.engineData.peakAndHoldAdaptiveEnable = bReader.ReadByte

                For I As Integer = 0 To 7

                    ' The three arrays are interleaved per entry: delay, duty and flyback for
                    ' entry 0, then for entry 1, and so on. That is 8 × 3 × 2 = 48 bytes.
                    frmGlobal.engineData.peakAndHoldDelay(I) = bReader.ReadUInt16
                    frmGlobal.engineData.peakAndHoldDuty(I) = bReader.ReadUInt16
                    frmGlobal.engineData.peakAndHoldFlyback(I) = bReader.ReadUInt16

                Next I

                frmGlobal.engineData.basicModeEnable = bReader.ReadByte
                frmGlobal.engineData.basicModeRevLimitBump = bReader.ReadByte

                For I As Integer = 0 To 2

                    ' The fuel and ignition values alternate per entry across the three basic-mode
                    ' slots, 12 bytes in all.
                    frmGlobal.engineData.basicModeFuelArray(I) = bReader.ReadInt16
                    frmGlobal.engineData.basicModeIgnitionArray(I) = bReader.ReadInt16

                Next I

                ' The staged settings are one enable byte cast to flagType and two index bytes,
                ' read in that order.
                frmGlobal.engineData.stagedEnable = CType(bReader.ReadByte, flagType)

                frmGlobal.engineData.stagedLoadIndex = bReader.ReadByte

                frmGlobal.engineData.stagedRpmIndex = bReader.ReadByte

                frmGlobal.engineData.boostRevLimitType = bReader.ReadUInt16

                frmGlobal.engineData.boostRevLimitMap = bReader.ReadUInt16

                frmGlobal.engineData.boostRevLimitDeadband = bReader.ReadUInt16

                frmGlobal.engineData.fastInterruptType = bReader.ReadByte
                frmGlobal.engineData.fastInterruptDelayIndex = bReader.ReadByte
                frmGlobal.engineData.pwmFrequencyIndexA = bReader.ReadByte
                frmGlobal.engineData.pwmFrequencyIndexB = bReader.ReadByte


                ' The ByVal index parameter is reused here as a loop counter, and it is reused
                ' again in later loops. The caller is unaffected, and table selection finished
                ' before this point, so no later code depends on its original value.
                For index = 0 To UBound(frmGlobal.engineData.pwm)

                    frmGlobal.engineData.pwm(index).enable = CType(bReader.ReadByte, enableFlagType)

                    frmGlobal.engineData.pwm(index).xType = bReader.ReadByte

                    frmGlobal.engineData.pwm(index).yType = bReader.ReadByte


                    ' The x and y axis values alternate per position, and the count comes from
                    ' xArray alone. yArray must therefore be at least as long as xArray.
                    For J As Integer = 0 To UBound(frmGlobal.engineData.pwm(index).xArray)

                        frmGlobal.engineData.pwm(index).xArray(J) = bReader.ReadInt16

                        frmGlobal.engineData.pwm(index).yArray(J) = bReader.ReadInt16

                    Next J

                    ' After its axes, each pwm map is a byte matrix read row by row, with the
                    ' first dimension outer and the second inner.
                    For I As Integer = 0 To UBound(frmGlobal.engineData.pwm(index).array, 1)

                        For J As Integer = 0 To UBound(frmGlobal.engineData.pwm(index).array, 2)

                            frmGlobal.engineData.pwm(index).array(I, J) = bReader.ReadByte

                        Next J
                    Next I
                Next index

                ' Save-list slots 4 to 8 sit here in the stream, away from slots 0 to 3 read
                ' earlier.
                frmGlobal.engineData.dataAcqSaveList(4) = bReader.ReadByte
                frmGlobal.engineData.dataAcqSaveList(5) = bReader.ReadByte
                frmGlobal.engineData.dataAcqSaveList(6) = bReader.ReadByte
                frmGlobal.engineData.dataAcqSaveList(7) = bReader.ReadByte
                frmGlobal.engineData.dataAcqSaveList(8) = bReader.ReadByte

                frmGlobal.engineData.engineType = bReader.ReadByte 'V4=0 v6=1 v8=2

                'model config
                'D3=0 Turbo=1 SC=2 Agent V=3 PE3D=4 Flux=5 D4=6 PE3E=7 NONE=255
                frmGlobal.engineData.modelConfig = bReader.ReadByte


                ' Each comp entry holds its load axis, then its temperature axis, then its Int16
                ' matrix row by row. All sizes come from the arrays in memory.
                For index = 0 To UBound(frmGlobal.engineData.comp)

                    For I As Integer = 0 To UBound(frmGlobal.engineData.comp(index).loadArray)

                        frmGlobal.engineData.comp(index).loadArray(I) = bReader.ReadInt16

                    Next I

                    For I As Integer = 0 To UBound(frmGlobal.engineData.comp(index).tempArray)

                        frmGlobal.engineData.comp(index).tempArray(I) = bReader.ReadInt16

                    Next I

                    For I As Integer = 0 To UBound(frmGlobal.engineData.comp(index).array, 1)

                        For J As Integer = 0 To UBound(frmGlobal.engineData.comp(index).array, 2)

                            frmGlobal.engineData.comp(index).array(I, J) = bReader.ReadInt16

                        Next J

                    Next I

                Next index

                For I As Integer = 0 To UBound(frmGlobal.engineData.fuelAngleArray)
                    frmGlobal.engineData.fuelAngleArray(I) = bReader.ReadInt16
                Next I

                'unknown
                For I As Integer = 0 To UBound(frmGlobal.engineData.UIextraS)
                    ' UIextraS is read as unsigned and SIextraS as signed, each filling its whole
                    ' array in memory.
                    frmGlobal.engineData.UIextraS(I) = bReader.ReadUInt16
                Next I

                'other unknown
                For I As Integer = 0 To UBound(frmGlobal.engineData.SIextraS)
                    frmGlobal.engineData.SIextraS(I) = bReader.ReadInt16
                Next I

                frmGlobal.engineData.user1TempSensorType = bReader.ReadByte
                frmGlobal.engineData.user2TempSensorType = bReader.ReadByte

                For index = 0 To 3

                    For J As Integer = 0 To 2

                        ' The resistance table is 4 sensors by 3 values, stored sensor by sensor:
                        ' 12 UInt16 values, or 24 bytes.
                        frmGlobal.engineData.tempSensorResistance(index, J) = bReader.ReadUInt16
                    Next J
                Next index

                'analog cut
                For index = 0 To 3
                    ' Each of the four analog-cut entries is one channel byte, one type byte and
                    ' two Int16 points, which makes 6 bytes per entry and 24 bytes in all.
                    frmGlobal.engineData.analogCutChannel(index) = bReader.ReadByte

                    frmGlobal.engineData.analogCutType(index) = bReader.ReadByte
                    For J As Integer = 0 To 1
                        frmGlobal.engineData.analogCutPoints(index, J) = bReader.ReadInt16
                    Next J
                Next index


                ' One byte between the analog-cut entries and the MAP calibration values is read
                ' and dropped.
                data = bReader.ReadByte

                frmGlobal.engineData.mapSensorUpperCal = bReader.ReadInt16
                frmGlobal.engineData.mapSensorLowerCal = bReader.ReadInt16
                frmGlobal.engineData.barometerUpperCal = bReader.ReadInt16
                frmGlobal.engineData.barometerLowerCal = bReader.ReadInt16
                frmGlobal.engineData.ignitionAngleMax = bReader.ReadInt16
                frmGlobal.engineData.ignitionAngleMin = bReader.ReadInt16
                frmGlobal.engineData.dataAcqStartValue = bReader.ReadInt16
                frmGlobal.engineData.dataAcqStartGreaterLess = bReader.ReadByte

                ' Two single bytes come first, then four channel bytes, two pulse bytes, two
                ' UInt16 distances, two average-factor bytes and seven Int16 values, all in this
                ' fixed order.
                frmGlobal.engineData.tcType = bReader.ReadByte
                frmGlobal.engineData.tcEnable = bReader.ReadByte

                For I As Integer = 0 To 3

                    frmGlobal.engineData.tcChannel(I) = bReader.ReadByte

                Next I

                For I As Integer = 0 To 1

                    frmGlobal.engineData.tcPulses(I) = bReader.ReadByte

                Next I

                For I As Integer = 0 To 1

                    frmGlobal.engineData.tcDistance(I) = bReader.ReadUInt16

                Next I

                For I As Integer = 0 To 1

                    frmGlobal.engineData.tcAverageFactor(I) = bReader.ReadByte

                Next I

                frmGlobal.engineData.tcDesiredValue = bReader.ReadInt16
                frmGlobal.engineData.tcMaxIgnitionReduction = bReader.ReadInt16
                frmGlobal.engineData.tcMaxIgnitionCutPercent = bReader.ReadInt16
                frmGlobal.engineData.tcGainP = bReader.ReadInt16
                frmGlobal.engineData.tcGainI = bReader.ReadInt16
                frmGlobal.engineData.tcCutGainP = bReader.ReadInt16
                frmGlobal.engineData.tcCutGainI = bReader.ReadInt16

                ' Another single unused byte comes before the eight cylinder tooth bytes.
                data = bReader.ReadByte

                For I As Integer = 0 To 7
                    frmGlobal.engineData.cylinderTooth(I) = bReader.ReadByte
                Next I

                'cylinder offset angle
                For I As Integer = 0 To 7
                    frmGlobal.engineData.cylinderOffsetAngle(I) = bReader.ReadByte
                Next I


                frmGlobal.engineData.lambda1UpperBounds = bReader.ReadInt16
                frmGlobal.engineData.lambda1LowerBounds = bReader.ReadInt16
                frmGlobal.engineData.syncTooth = bReader.ReadByte
                ' Six sensor filter bytes and, below, eight analog channel filter bytes are each
                ' cast to EnumFilter with no range check.
                frmGlobal.engineData.airTempFilterType = CType(bReader.ReadByte, EnumFilter)
                frmGlobal.engineData.waterTempFilterType = CType(bReader.ReadByte, EnumFilter)
                frmGlobal.engineData.mapFilterType = CType(bReader.ReadByte, EnumFilter)
                frmGlobal.engineData.tpsFilterType = CType(bReader.ReadByte, EnumFilter)
                frmGlobal.engineData.baroFilterType = CType(bReader.ReadByte, EnumFilter)
                frmGlobal.engineData.lambda1FilterType = CType(bReader.ReadByte, EnumFilter)

                For I As Integer = 0 To 7

                    frmGlobal.engineData.analogChannelFilter(I) = CType(bReader.ReadByte, EnumFilter)

                Next I

                frmGlobal.engineData.fuelCompMapEnable = bReader.ReadByte
                frmGlobal.engineData.ignitionCompMapEnable = bReader.ReadByte

                'map compensation
                For I As Integer = 0 To UBound(frmGlobal.engineData.mapCompMapArray)
                    ' The map, fuel and ignition compensation values alternate per entry as
                    ' triples. The count comes from mapCompMapArray, so the other two arrays must
                    ' be at least as long.
                    frmGlobal.engineData.mapCompMapArray(I) = bReader.ReadInt16
                    frmGlobal.engineData.mapCompFuelArray(I) = bReader.ReadInt16
                    frmGlobal.engineData.mapCompIgnitionArray(I) = bReader.ReadInt16
                Next I

                For I As Integer = 0 To UBound(frmGlobal.engineData.digitalInputFixedAdvance)
                    frmGlobal.engineData.digitalInputFixedAdvance(I) = bReader.ReadInt16
                Next I

                frmGlobal.engineData.lambdaMinRpm = bReader.ReadInt16
                frmGlobal.engineData.lambdaMaxRpm = bReader.ReadInt16
                frmGlobal.engineData.lambdaMinLoad = bReader.ReadInt16
                frmGlobal.engineData.lambdaMaxLoad = bReader.ReadInt16

                For I As Integer = 0 To UBound(frmGlobal.engineData.user)

                    ' Each user entry has three bytes, then its typeArray and channelArray values
                    ' alternating. The count comes from typeArray, so channelArray must be at
                    ' least as long.
                    frmGlobal.engineData.user(I).enable = bReader.ReadByte
                    frmGlobal.engineData.user(I).type = bReader.ReadByte
                    frmGlobal.engineData.user(I).channel = bReader.ReadByte

                    For J As Integer = 0 To UBound(frmGlobal.engineData.user(I).typeArray)

                        frmGlobal.engineData.user(I).typeArray(J) = bReader.ReadInt16
                        frmGlobal.engineData.user(I).channelArray(J) = bReader.ReadInt16
                    Next J

                Next I

                frmGlobal.engineData.smartCoilEnable = bReader.ReadByte

                frmGlobal.engineData.infoLightEnable1 = bReader.ReadByte
                frmGlobal.engineData.infoLightEnable2 = bReader.ReadByte

                ' The fuel cylinder compensation type byte comes first, then the input axis, then
                ' the value matrix row by row.
                frmGlobal.engineData.cylinderCompFuelType = CType(bReader.ReadByte, cylinderType)
                For I As Integer = 0 To UBound(frmGlobal.engineData.cylinderCompFuelInputArray)

                    frmGlobal.engineData.cylinderCompFuelInputArray(I) = bReader.ReadInt16
                Next I

                For I As Integer = 0 To UBound(frmGlobal.engineData.cylinderCompFuelValueArray, 1)
                    For J As Integer = 0 To UBound(frmGlobal.engineData.cylinderCompFuelValueArray, 2)
                        frmGlobal.engineData.cylinderCompFuelValueArray(I, J) = bReader.ReadInt16
                    Next J
                Next I

                'iac rpm bump
                For I As Integer = 0 To UBound(frmGlobal.engineData.iacRpmBump)
                    ' iacRpmBump is filled here and, when versionFlag is above 1, filled again
                    ' from a later part of the stream.
                    frmGlobal.engineData.iacRpmBump(I) = bReader.ReadInt16
                Next I

                frmGlobal.engineData.cylinderCompFuelEnable = bReader.ReadByte

                ' The four frequency channel filter bytes are stored as read, without the
                ' EnumFilter cast used for the analog channels.
                frmGlobal.engineData.frequencyChannelFilter(0) = bReader.ReadByte
                frmGlobal.engineData.frequencyChannelFilter(1) = bReader.ReadByte
                frmGlobal.engineData.frequencyChannelFilter(2) = bReader.ReadByte
                frmGlobal.engineData.frequencyChannelFilter(3) = bReader.ReadByte

                frmGlobal.engineData.iacRpmFilterType = bReader.ReadByte


                frmGlobal.engineData.tcMinTps = bReader.ReadInt16

                frmGlobal.engineData.tcMinNonDrivenSpeed = bReader.ReadUInt16

                frmGlobal.engineData.tcDesiredArray.xType = bReader.ReadByte
                frmGlobal.engineData.tcDesiredArray.yType = bReader.ReadByte

                ' For tcDesiredArray the matrix comes before its axes, which is the reverse of the
                ' pwm maps, where the axes come first.
                For I As Integer = 0 To UBound(frmGlobal.engineData.tcDesiredArray.array, 1)

                    For J As Integer = 0 To UBound(frmGlobal.engineData.tcDesiredArray.array, 2)

                        frmGlobal.engineData.tcDesiredArray.array(I, J) = bReader.ReadInt16

                    Next J

                Next I

                For I As Integer = 0 To UBound(frmGlobal.engineData.tcDesiredArray.xArray)

                    frmGlobal.engineData.tcDesiredArray.xArray(I) = bReader.ReadInt16
                Next I

                For I As Integer = 0 To UBound(frmGlobal.engineData.tcDesiredArray.yArray)

                    frmGlobal.engineData.tcDesiredArray.yArray(I) = bReader.ReadInt16
                Next I


                ' Eighty-four bytes (0 to 83) are read and dropped after the tcDesiredArray block.
                For I As Integer = 0 To 83

                    data = bReader.ReadByte()

                Next I

                ' Everything up to the matching End If is present only when versionFlag is above
                ' 0. With versionFlag 0, the reader goes straight from the 84 dropped bytes to the
                ' end marker.
                If versionFlag > 0 Then 'Cd

                    'digital input name
                    For I As Integer = 0 To UBound(frmGlobal.engineData.digitalInputName)

                        ' Name lengths come from each nameArray in memory. nameString is rebuilt
                        ' right after each name so the two stay in step.
                        For J As Integer = 0 To UBound(frmGlobal.engineData.digitalInputName(I).nameArray)
                            frmGlobal.engineData.digitalInputName(I).nameArray(J) = bReader.ReadByte
                        Next J
                        frmGlobal.engineData.digitalInputName(I).nameString = ByteArrayToString(frmGlobal.engineData.digitalInputName(I).nameArray)
                    Next I

                    For I As Integer = 0 To UBound(frmGlobal.engineData.digitalOutputName)

                        For J As Integer = 0 To UBound(frmGlobal.engineData.digitalOutputName(I).nameArray)
                            frmGlobal.engineData.digitalOutputName(I).nameArray(J) = bReader.ReadByte
                        Next J
                        frmGlobal.engineData.digitalOutputName(I).nameString = ByteArrayToString(frmGlobal.engineData.digitalOutputName(I).nameArray)
                    Next I

                    frmGlobal.engineData.lambdaDisplayType = bReader.ReadByte

                    ' Both stoichiometric ratios are read as UInt16.
                    frmGlobal.engineData.lambdaPrimaryStochRatio = bReader.ReadUInt16
                    frmGlobal.engineData.lambdaSecondaryStochRatio = bReader.ReadUInt16

                    frmGlobal.engineData.digitalInputDirection = bReader.ReadByte

                    'iac overrrun
                    frmGlobal.engineData.iacUpdateRate = bReader.ReadUInt16
                    frmGlobal.engineData.iacStartTime = bReader.ReadUInt16

                    ' Four filter bytes for tcFilterType are read in slot order.
                    frmGlobal.engineData.tcFilterType(0) = bReader.ReadByte
                    frmGlobal.engineData.tcFilterType(1) = bReader.ReadByte
                    frmGlobal.engineData.tcFilterType(2) = bReader.ReadByte
                    frmGlobal.engineData.tcFilterType(3) = bReader.ReadByte

                    'unused test input
                    For I As Integer = 0 To 9
                        ' Ten flag bytes fill digitalOutputTestLightFlag slots 0 to 9.
                        frmGlobal.engineData.digitalOutputTestLightFlag(I) = bReader.ReadByte
                    Next I

                    ' One UInt16 is dropped, then save-list slots 9 to 14 are filled.
                    wData = bReader.ReadUInt16
                    frmGlobal.engineData.dataAcqSaveList(9) = bReader.ReadByte
                    frmGlobal.engineData.dataAcqSaveList(10) = bReader.ReadByte
                    frmGlobal.engineData.dataAcqSaveList(11) = bReader.ReadByte
                    frmGlobal.engineData.dataAcqSaveList(12) = bReader.ReadByte
                    frmGlobal.engineData.dataAcqSaveList(13) = bReader.ReadByte
                    frmGlobal.engineData.dataAcqSaveList(14) = bReader.ReadByte

                    'faked data to keep it working with version 3.0
                    For I As Integer = 0 To 228
                        data = bReader.ReadByte
                    Next I

                    ' This nested section needs versionFlag above 1, so it is read only after the
                    ' whole versionFlag > 0 section, including its 229 filler bytes.
                    If versionFlag > 1 Then 'ce
                        frmGlobal.engineData.dataExpanderMode = CType(bReader.ReadByte, flagType)
                        ' Each dataExpander entry holds name, offset and scale as three separate
                        ' runs, not interleaved as for the analog channels. All three conversions
                        ' run only after the whole entry is read.
                        For I As Integer = 0 To UBound(frmGlobal.dataExpander)

                            For J As Integer = 0 To UBound(frmGlobal.dataExpander(I).nameArray)
                                frmGlobal.dataExpander(I).nameArray(J) = bReader.ReadByte
                            Next J

                            For J As Integer = 0 To UBound(frmGlobal.dataExpander(I).offsetArray)
                                frmGlobal.dataExpander(I).offsetArray(J) = bReader.ReadByte
                            Next J

                            For J As Integer = 0 To UBound(frmGlobal.dataExpander(I).scaleArray)
                                frmGlobal.dataExpander(I).scaleArray(J) = bReader.ReadByte
                            Next J

                            frmGlobal.dataExpander(I).nameString = ByteArrayToString(frmGlobal.dataExpander(I).nameArray)
                            frmGlobal.dataExpander(I).offsetValue = ByteArrayToSingle(frmGlobal.dataExpander(I).offsetArray)
                            frmGlobal.dataExpander(I).scaleValue = ByteArrayToSingle(frmGlobal.dataExpander(I).scaleArray)
                        Next I

                        ' This run repeats many IAC fields read earlier. Because it comes later,
                        ' these values replace the earlier ones whenever versionFlag is above 1.
                        frmGlobal.engineData.iacEnable = CType(bReader.ReadByte, flagType)
                        frmGlobal.engineData.iacPolarity = bReader.ReadByte
                        frmGlobal.engineData.iacType = CType(bReader.ReadByte, EnumIacType)
                        frmGlobal.engineData.iacGainP = bReader.ReadInt16
                        frmGlobal.engineData.iacGainI = bReader.ReadInt16
                        frmGlobal.engineData.iacGainD = bReader.ReadInt16
                        frmGlobal.engineData.iacRpmDeadBand = bReader.ReadInt16
                        frmGlobal.engineData.iacMaxRpm = bReader.ReadInt16
                        frmGlobal.engineData.iacMaxLoad = bReader.ReadInt16
                        frmGlobal.engineData.iacRpmStart = bReader.ReadInt16
                        frmGlobal.engineData.iacMinPosition = bReader.ReadInt16
                        frmGlobal.engineData.iacMaxPosition = bReader.ReadInt16

                        frmGlobal.engineData.iacStepRateType = CType(bReader.ReadByte, EnumIacStepRateType)
                        frmGlobal.engineData.iacPowerLevelType = CType(bReader.ReadByte, EnumIacPowerLevelType)
                        frmGlobal.engineData.iacRpmFilterType = CType(bReader.ReadByte, EnumFilter)
                        frmGlobal.engineData.iacLoadType = bReader.ReadByte
                        frmGlobal.engineData.iacTempType = bReader.ReadByte
                        frmGlobal.engineData.iacTpsPercent = bReader.ReadInt16
                        frmGlobal.engineData.iacStartTime = bReader.ReadUInt16
                        frmGlobal.engineData.iacUpdateRate = bReader.ReadUInt16
                        frmGlobal.engineData.iacDesiredPositionManual = bReader.ReadInt16
                        frmGlobal.engineData.iacMode = CType(bReader.ReadByte, EnumIacMode)
                        frmGlobal.engineData.iacIgnCompEnable = CType(bReader.ReadByte, flagType)

                        For I As Integer = 0 To UBound(frmGlobal.engineData.iacLoadArray)
                            frmGlobal.engineData.iacLoadArray(I) = bReader.ReadInt16
                        Next I

                        For I As Integer = 0 To UBound(frmGlobal.engineData.iacTempArray)
                            frmGlobal.engineData.iacTempArray(I) = bReader.ReadInt16
                        Next I

                        ' iacParkArray is a byte matrix read row by row. The start and target
                        ' position arrays below are also bytes, while the other IAC arrays are
                        ' Int16.
                        For I As Integer = 0 To UBound(frmGlobal.engineData.iacParkArray, 1)
                            For J As Integer = 0 To UBound(frmGlobal.engineData.iacParkArray, 2)
                                frmGlobal.engineData.iacParkArray(I, J) = bReader.ReadByte
                            Next J
                        Next I

                        For I As Integer = 0 To UBound(frmGlobal.engineData.iacTargetRpmArray)
                            frmGlobal.engineData.iacTargetRpmArray(I) = bReader.ReadInt16
                        Next I

                        For I As Integer = 0 To UBound(frmGlobal.engineData.iacStartPositionArray)
                            frmGlobal.engineData.iacStartPositionArray(I) = bReader.ReadByte
                        Next I
                        For I As Integer = 0 To UBound(frmGlobal.engineData.iacTargetPositionArray)
                            frmGlobal.engineData.iacTargetPositionArray(I) = bReader.ReadByte
                        Next I

                        For I As Integer = 0 To UBound(frmGlobal.engineData.iacIgnCompArray)
                            frmGlobal.engineData.iacIgnCompArray(I) = bReader.ReadInt16
                        Next I

                        For I As Integer = 0 To UBound(frmGlobal.engineData.iacIgnTargetErrorArray)
                            frmGlobal.engineData.iacIgnTargetErrorArray(I) = bReader.ReadInt16
                        Next I

                        For I As Integer = 0 To UBound(frmGlobal.engineData.iacRpmBump)
                            frmGlobal.engineData.iacRpmBump(I) = bReader.ReadInt16
                        Next I

                        ' The starting-fuel enable and rpm read here replace the values from the
                        ' setup block's start. The two UInt16 values that follow are dropped.
                        frmGlobal.engineData.fuelCompStartingEnable = bReader.ReadByte

                        frmGlobal.engineData.startingFuelRpm = bReader.ReadUInt16
                        wData = bReader.ReadUInt16
                        wData = bReader.ReadUInt16

                        frmGlobal.engineData.startingFuelTempType = bReader.ReadByte
                        For I As Integer = 0 To UBound(frmGlobal.engineData.startingFuelTempArray)
                            frmGlobal.engineData.startingFuelTempArray(I) = bReader.ReadInt16
                        Next I


                        For I As Integer = 0 To UBound(frmGlobal.engineData.startingFuelBeforeArray, 1)
                            For J As Integer = 0 To UBound(frmGlobal.engineData.startingFuelBeforeArray, 2)
                                frmGlobal.engineData.startingFuelBeforeArray(I, J) = bReader.ReadInt16
                            Next J
                        Next I

                        For I As Integer = 0 To UBound(frmGlobal.engineData.startingFuelAfterArray)
                            frmGlobal.engineData.startingFuelAfterArray(I) = bReader.ReadInt16
                        Next I

                        For I As Integer = 0 To UBound(frmGlobal.engineData.startingFuelDelayArray)
                            frmGlobal.engineData.startingFuelDelayArray(I) = bReader.ReadInt16
                        Next I
                        For I As Integer = 0 To UBound(frmGlobal.engineData.startingFuelDecayArray)
                            frmGlobal.engineData.startingFuelDecayArray(I) = bReader.ReadInt16
                        Next I

                        For I As Integer = 0 To UBound(frmGlobal.engineData.startingFuelTimeArray)
                            frmGlobal.engineData.startingFuelTimeArray(I) = bReader.ReadUInt16
                        Next I

                        ' These three starting-ignition values also replace the ones read in the
                        ' setup block.
                        frmGlobal.engineData.ignitionCompStartingEnable = bReader.ReadByte
                        frmGlobal.engineData.startingIgnitionRpm = bReader.ReadUInt16
                        frmGlobal.engineData.startingIgnitionAngle = bReader.ReadInt16
                        frmGlobal.engineData.accelType = bReader.ReadByte
                        frmGlobal.engineData.accelTempType = bReader.ReadByte
                        ' Ten acceleration arrays are read interleaved per index, which makes 20
                        ' bytes per record. The count comes from accelBaseArray, so the other nine
                        ' must be at least as long.
                        For I As Integer = 0 To UBound(frmGlobal.engineData.accelBaseArray)
                            frmGlobal.engineData.accelBaseArray(I) = bReader.ReadInt16
                            frmGlobal.engineData.accelRateArray(I) = bReader.ReadInt16
                            frmGlobal.engineData.accelTimeArray(I) = bReader.ReadInt16
                            frmGlobal.engineData.accelTimeRpmArray(I) = bReader.ReadInt16
                            frmGlobal.engineData.accelLoadArray(I) = bReader.ReadInt16
                            frmGlobal.engineData.accelLoadCompArray(I) = bReader.ReadInt16
                            frmGlobal.engineData.accelRpmArray(I) = bReader.ReadInt16
                            frmGlobal.engineData.accelRpmCompArray(I) = bReader.ReadInt16
                            frmGlobal.engineData.accelTempArray(I) = bReader.ReadInt16
                            frmGlobal.engineData.accelTempCompArray(I) = bReader.ReadInt16
                        Next I

                        ' The trigger filter byte is cast to filterType, a different enum from the
                        ' EnumFilter used for the sensor filters.
                        frmGlobal.engineData.triggerFilterType = CType(bReader.ReadByte, filterType)

                        ' The ignition cylinder compensation has a type and an enable byte, then
                        ' an input axis and a value matrix read row by row.
                        frmGlobal.engineData.cylinderCompIgnitionType = CType(bReader.ReadByte, cylinderType)
                        frmGlobal.engineData.cylinderCompIgnitionEnable = bReader.ReadByte

                        For I As Integer = 0 To UBound(frmGlobal.engineData.cylinderCompIgnitionInputArray)

                            frmGlobal.engineData.cylinderCompIgnitionInputArray(I) = bReader.ReadInt16
                        Next I

                        For I As Integer = 0 To UBound(frmGlobal.engineData.cylinderCompIgnitionValueArray, 1)
                            For J As Integer = 0 To UBound(frmGlobal.engineData.cylinderCompIgnitionValueArray, 2)
                                frmGlobal.engineData.cylinderCompIgnitionValueArray(I, J) = bReader.ReadInt16
                            Next J
                        Next I

                        frmGlobal.engineData.missingToothSensitivityType = bReader.ReadByte

                        'starting fuel primming pulse array
                        For I As Integer = 0 To UBound(frmGlobal.engineData.startingFuelPrimingPulseArray)
                            frmGlobal.engineData.startingFuelPrimingPulseArray(I) = bReader.ReadUInt16
                        Next I
                        ' accelDecelTimePercent is the last real field, and 238 filler bytes
                        ' follow it.
                        frmGlobal.engineData.accelDecelTimePercent = bReader.ReadByte

                        'faked data to keep it working with version 3.1
                        For I As Integer = 0 To 237
                            data = bReader.ReadByte
                        Next I

                    End If 'end of ce
                End If 'end of cd

                ' Every full load ends with the same two end-marker bytes, whatever versionFlag
                ' was, so a layout mismatch anywhere above usually shows up here.
                data = bReader.ReadByte()
                data1 = bReader.ReadByte()

                ' Both bytes must match, &H55 first and &HAA second. A stream ending in &HAA &H55
                ' fails the check, and the result becomes False.
                If ((data = &H55) And (data1 = &HAA)) Then

                    ReadData_V_3 = True

                Else
                    ReadData_V_3 = False
                End If

                ' decodeExtraArray runs whether or not the end marker matched, and only on a full
                ' load.
                frmEthernet.decodeExtraArray()


            End If


        Catch
            ' Any exception lands here, for example EndOfStreamException from BinaryReader when
            ' the stream is shorter than the layout. Fields already assigned keep their new
            ' values, so a failed load can leave the setup half replaced.
            errMessage = "An error has occured while reading your file." + ControlChars.CrLf + _
                         "Please resave the file and try to load it again."

            frmMain.myMsgBox(errMessage, myMsgBoxType.Critical)
            ReadData_V_3 = False
        End Try

        ' fixFile runs after a normal finish, after a failed end-marker check and after the Catch
        ' block, with the same versionFlag that steered the reading.
        fixFile(versionFlag)

    End Function
#End Region

End Module
