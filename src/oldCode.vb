' Loads a saved engine calibration from a binary stream into the shared arrayData and engineData
' stores, reading every field strictly in file order. ReadData_V_1 always walks the three main
' rpm-by-load tables first. It keeps only the tables the index selects and reads the others into
' throwaway variables, so the stream position stays aligned. For a single-table load (index 1 to
' 3) it then picks two settings and the rpm and load axes out of the config block that follows.
' For a full load (index 0) it reads the whole config block, the swapped tables, an extended block
' when versionFlag is 1, and a two-byte trailer; any exception ends the read with an error box and
' a False result.
Option Explicit On
Partial Module oldCode
#Region "Read"
    ''' <summary>
    ''' Index 0 loads everything, 1 loads only the fuel table, 2 only ignition and 3 only desired
    ''' lambda. Any other index skips the three tables and returns True without touching any other
    ''' setting. The reader must be positioned at the start of the table data. versionFlag is
    ''' consulted only in the index 0 path.
    ''' </summary>
    Public Function ReadData_V_1(ByVal bReader As System.IO.BinaryReader, ByVal index As Integer, ByVal versionFlag As Byte) As Boolean
        Dim i As Integer

        Dim pass As Boolean
        Dim enable As Byte, blank As Byte
        Dim fixedArray As Short()
        Dim valid As Boolean
        Dim test As Short
        Dim tempRpmArray As Object()
        Dim tempLoadArray As Object()
        ' Holds 21 entries (indices 0 to 20) and is reused as a buffer for the four compensation
        ' blocks passed to fixArray.
        fixedArray = New Short(20) {}
        ' Starts True so that single-table loads, which have no trailer check, succeed unless
        ' something throws.
        valid = True

        'begin reading data, starting with the selected table
        tempRpmArray = New Object(UBound(arrayData.rpmArray)) {}
        tempLoadArray = New Object(UBound(arrayData.loadArray)) {}

        Try


            Dim u As UInt16
            Dim tr, td, tl, trange, tload As Integer


            If (index = 0) Or (index = 1) Then 'the whole tableTempfuel group is read before each call to update a single table
                ' Both loops are inclusive, so each table is (rpmPoints + 1) x (loadPoints + 1)
                ' UInt16 values. For example, rpmPoints = 15 and loadPoints = 15 gives 256 values,
                ' or 512 bytes.
                For tr = 0 To arrayData.rpmPoints
                    For td = 0 To arrayData.loadPoints


                        arrayData.fuel.raw(tr, td) = bReader.ReadUInt16

                    Next td
                Next tr
            Else
                ' The fuel table is consumed but discarded so that the ignition table after it
                ' starts at the right byte.
                For tr = 0 To arrayData.rpmPoints
                    For td = 0 To arrayData.loadPoints


                        u = bReader.ReadUInt16

                    Next td
                Next tr

            End If
            ' Same grid size and row-by-row order as the fuel table; ignition is stored second in
            ' the file.
            If (index = 0) Or (index = 2) Then 'Ignition
                For tr = 0 To arrayData.rpmPoints
                    For td = 0 To arrayData.loadPoints


                        arrayData.ignition.raw(tr, td) = bReader.ReadUInt16

                    Next td
                Next tr
            Else
                ' A discarded read that keeps the desired lambda table aligned.
                For tr = 0 To arrayData.rpmPoints
                    For td = 0 To arrayData.loadPoints


                        u = bReader.ReadUInt16

                    Next td
                Next tr

            End If

            If (index = 0) Or (index = 3) Then 'Desired Lambda
                For tr = 0 To arrayData.rpmPoints
                    For td = 0 To arrayData.loadPoints
                        arrayData.desiredLambda.raw(tr, td) = bReader.ReadUInt16

                    Next td
                Next tr
            Else
                ' Discarded read; after this point the stream sits at the start of the config
                ' block for every index.
                For tr = 0 To arrayData.rpmPoints
                    For td = 0 To arrayData.loadPoints


                        u = bReader.ReadUInt16

                    Next td
                Next tr

            End If
            ' Index 0 is excluded because its full config read below reads these same fields
            ' again. For example, index 2 has read ignition and skipped fuel and lambda; it now
            ' takes only what a single table needs from the config block.
            If (index = 3) Or (index = 1) Or (index = 2) Then


                ' Offsets 0 and 1 of the config block are skipped. That puts loadType at offset 2,
                ' the same third byte the index 0 branch reads it from.
                For i = 0 To 1
                    enable = bReader.ReadByte

                Next i
                engineData.loadType = bReader.ReadByte
                For i = 3 To 13
                    enable = bReader.ReadByte

                Next i
                ' Read at offset 14 after skipping offsets 3 to 13, which matches the fifteenth
                ' byte read as openTimeRangeType in the full config read.
                engineData.openTimeRangeType = bReader.ReadByte

                ' Skips offsets 15 through 1323, which is 1309 bytes, so the next word read is
                ' taken as the first rpm axis point.
                For i = 15 To 1323 'number of total bytes to skip
                    enable = bReader.ReadByte

                Next i
                'update new rpm and load ranges for main tables
                pass = True
                ' pass turns False if any rpm or load point differs from the current axis. The
                ' comparison is made on the boxed values held in the staging arrays.
                For i = 0 To UBound(arrayData.rpmArray)
                    tempRpmArray(i) = bReader.ReadUInt16
                    If (tempRpmArray(i) <> arrayData.rpmArray(i)) Then pass = False
                Next i

                For i = 0 To UBound(arrayData.loadArray)
                    tempLoadArray(i) = bReader.ReadUInt16
                    If (tempLoadArray(i) <> arrayData.loadArray(i)) Then pass = False
                Next i
                ' The warning is shown but the read continues. The new axes replace the current
                ' ones whatever answer the message box returns.
                If (pass = False) Then
                    Dim z As myMsgBoxAnswer
                    z = frmMain.myMsgBox("Load or RPM Indices were" & vbCrLf & "different from current.Other tables maybe affected!", myMsgBoxType.Critical)

                End If
                ' Copies back only after both axes were read. A stream that ends mid-axis
                ' therefore throws before either live axis is changed.
                For i = 0 To UBound(arrayData.rpmArray)
                    arrayData.rpmArray(i) = CType(tempRpmArray(i), UInt16)
                Next i

                For i = 0 To UBound(arrayData.loadArray)
                    arrayData.loadArray(i) = CType(tempLoadArray(i), UInt16)
                Next i


            End If


            ' Full load: every setting is read in a fixed order, so adding, removing or resizing
            ' any field here shifts every later field.
            If index = 0 Then 'Config file
                engineData.systemTempType = bReader.ReadByte
                engineData.systemPressureType = bReader.ReadByte
                engineData.loadType = bReader.ReadByte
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
                engineData.openTimeRangeType = bReader.ReadByte
                engineData.ignitionType = bReader.ReadByte
                ' One unused byte keeps the following UInt16 fields at their stored positions.
                enable = bReader.ReadByte  ' skip byte
                engineData.tpsSensorMaxVolts = bReader.ReadUInt16
                engineData.tpsSensorMinVolts = bReader.ReadUInt16
                ' The field is unsigned, so the stored value is read unsigned, as the other readers
                ' do; a negative angle (stored above 32767) loads as stored.
                engineData.triggerReferenceAngle = bReader.ReadUInt16
                engineData.minOpenTime = bReader.ReadUInt16
                engineData.peakCurrent = bReader.ReadUInt16
                engineData.holdCurrent = bReader.ReadUInt16
                ' Read signed, unlike the neighbouring time and current words, so a negative angle
                ' keeps its sign.
                engineData.fuelAngle = bReader.ReadInt16


                engineData.primaryRevLimitRpm = bReader.ReadUInt16
                engineData.primaryRevLimitType = bReader.ReadUInt16
                engineData.secondaryRevLimitRpm = bReader.ReadUInt16
                engineData.secondaryRevLimitType = bReader.ReadUInt16

                engineData.fuelEnable = bReader.ReadByte
                engineData.fuelCompAirEnable = bReader.ReadByte
                engineData.fuelCompWaterEnable = bReader.ReadByte
                engineData.fuelCompBatteryEnable = bReader.ReadByte
                engineData.fuelCompStartingEnable = bReader.ReadByte
                engineData.fuelCompAccelEnable = bReader.ReadByte
                engineData.fuelCompDecelEnable = bReader.ReadByte
                engineData.ignitionEnable = bReader.ReadByte

                engineData.ignitionCompAirEnable = bReader.ReadByte
                engineData.ignitionCompWaterEnable = bReader.ReadByte
                engineData.ignitionCompStartingEnable = bReader.ReadByte
                ' Five rev-limit words are consumed and discarded. Removing these reads would
                ' shift startingFuelRpm and everything after it.
                u = bReader.ReadUInt16  'skip Rev_limit_cool_threshold
                u = bReader.ReadUInt16   'skip Rev_limit_cold_decrement
                u = bReader.ReadUInt16 'skip rev_limit_ltft_threshold
                u = bReader.ReadUInt16  'skip rev_limit_ltft_decrement
                u = bReader.ReadUInt16  'skip rev_limit_hot_decrement
                engineData.startingFuelRpm = bReader.ReadUInt16
                ' Another discarded word sits between the starting fuel and starting ignition
                ' settings.
                u = bReader.ReadUInt16


                engineData.startingIgnitionAngle = bReader.ReadInt16
                engineData.startingIgnitionRpm = bReader.ReadUInt16

                u = bReader.ReadUInt16 'skip completed with arraying
                u = bReader.ReadUInt16
                u = bReader.ReadUInt16
                u = bReader.ReadUInt16
                u = bReader.ReadUInt16
                engineData.decelFuelCompRpm = bReader.ReadUInt16
                engineData.decelFuelCompMinTpsPercent = bReader.ReadUInt16
                engineData.decelFuelCompRpmDelta = bReader.ReadUInt16

                ' Array lengths come from engineData, so the file layout depends on how those
                ' arrays are sized elsewhere.
                For tl = 0 To UBound(engineData.chargeTimeArray)
                    engineData.chargeTimeArray(tl) = bReader.ReadUInt16
                Next tl

                ' These loops take their count from batteryFuelCompArray but fill the 21-entry
                ' fixedArray. That array's upper bound must therefore be at most 20, or the write
                ' throws and the Catch reports a failed load. CType to Short is overflow-checked
                ' by default, so a stored word above 32767 also fails the load.
                For tl = 0 To UBound(engineData.batteryFuelCompArray)
                    fixedArray(tl) = CType(bReader.ReadUInt16, Short)
                Next tl

                ' Each of the four blocks is handed to fixArray with a selector from 0 to 3. The
                ' next loop overwrites the buffer, so each block's contents exist only for the
                ' duration of its call.
                fixArray(fixedArray, 0)

                For tl = 0 To UBound(engineData.batteryFuelCompArray)
                    fixedArray(tl) = CType(bReader.ReadUInt16, Short)
                Next tl

                fixArray(fixedArray, 1)


                ' The third block goes straight into batteryFuelCompArray instead of through
                ' fixArray.
                For tl = 0 To UBound(engineData.batteryFuelCompArray)
                    engineData.batteryFuelCompArray(tl) = bReader.ReadUInt16

                Next tl

                ' These two blocks are read signed, so no conversion is involved.
                For tl = 0 To UBound(engineData.batteryFuelCompArray)
                    fixedArray(tl) = bReader.ReadInt16

                Next tl

                fixArray(fixedArray, 2)

                For tl = 0 To UBound(engineData.batteryFuelCompArray)
                    fixedArray(tl) = bReader.ReadInt16

                Next tl

                fixArray(fixedArray, 3)


                ' Discards 9 unsigned words, 9 signed words and 8 bytes, 44 bytes in total.
                For i = 0 To 8
                    u = bReader.ReadUInt16

                Next i

                For i = 0 To 8

                    ' The signed value is read as stored and discarded.
                    test = bReader.ReadInt16

                Next i

                For i = 0 To 7
                    enable = bReader.ReadByte

                Next i
                For tl = 0 To UBound(engineData.digitalOutputType)
                    engineData.digitalOutputType(tl) = bReader.ReadByte

                Next tl

                For tl = 0 To UBound(engineData.digitalOutputValues)
                    engineData.digitalOutputValues(tl) = bReader.ReadInt16

                Next tl

                For tl = 0 To UBound(engineData.digitalInputType)
                    engineData.digitalInputType(tl) = bReader.ReadByte

                Next tl

                For tl = 0 To UBound(engineData.extraArray)
                    engineData.extraArray(tl) = bReader.ReadByte

                Next tl

                ' Discards an 8 by 17 block of signed words: 136 values, or 272 bytes.
                For i = 0 To 7
                    For tl = 0 To 16
                        test = bReader.ReadInt16
                    Next tl
                Next i

                engineData.iacEnable = bReader.ReadByte

                engineData.iacPolarity = bReader.ReadByte
                engineData.iacType = bReader.ReadByte

                engineData.iacGainP = bReader.ReadInt16


                ' A word between the gain and the desired positions is consumed and ignored;
                ' another follows the dead band.
                test = bReader.ReadInt16
                engineData.iacDesiredPositionStart = bReader.ReadInt16
                engineData.iacDesiredPositionPark = bReader.ReadInt16
                engineData.iacDesiredPositionMin = bReader.ReadInt16
                engineData.iacDesiredPositionMax = bReader.ReadInt16

                engineData.iacIdleRpm0 = bReader.ReadInt16
                engineData.iacIdleRpm1 = bReader.ReadInt16
                engineData.iacRpmStart = bReader.ReadInt16
                engineData.iacTpsPercent = bReader.ReadInt16
                engineData.iacRpmDeadBand = bReader.ReadInt16
                test = bReader.ReadInt16


                engineData.everOtherRevOpenTime = bReader.ReadUInt16
                engineData.everyOtherRevOpenTimeEnable = bReader.ReadByte
                engineData.peakAndHoldEnable = bReader.ReadByte

                ' Only the first four save-list slots come from this part. Slots 4 to 8 are in the
                ' extended block read when versionFlag is 1.
                engineData.dataAcqSaveList(0) = bReader.ReadByte
                engineData.dataAcqSaveList(1) = bReader.ReadByte
                engineData.dataAcqSaveList(2) = bReader.ReadByte
                engineData.dataAcqSaveList(3) = bReader.ReadByte

                'update rpm and load arrays
                For tl = 0 To UBound(arrayData.rpmArray)
                    ' Unlike the single-table path, the axes are overwritten here without being
                    ' compared to the current values.
                    arrayData.rpmArray(tl) = bReader.ReadUInt16
                Next tl

                For tl = 0 To UBound(arrayData.loadArray)
                    arrayData.loadArray(tl) = bReader.ReadUInt16
                Next tl


                engineData.iacDesiredPositionManual = bReader.ReadInt16

                engineData.iacMode = bReader.ReadByte
                engineData.modelSpecificSetup = bReader.ReadByte
                engineData.barometerType = bReader.ReadByte
                engineData.barometerChannel = bReader.ReadByte
                engineData.barometerLatch = bReader.ReadByte
                engineData.fuelCompBaroEnable = bReader.ReadByte
                engineData.ignitionCompBaroEnable = bReader.ReadByte
                ' lambdaEnable is assigned again further down, so the later byte is the value that
                ' remains.
                engineData.lambdaEnable = bReader.ReadByte
                ' Baro fuel compensation is read unsigned, while the baro ignition compensation
                ' below is read signed.
                For tl = 0 To UBound(engineData.baroFuelCompArray)

                    engineData.baroFuelCompArray(tl) = bReader.ReadUInt16

                Next tl

                For tl = 0 To UBound(engineData.baroIgnCompArray)

                    engineData.baroIgnCompArray(tl) = bReader.ReadInt16

                Next tl


                'swapped tables


                'The swapped fuel group is read
                For tr = 0 To arrayData.rpmPoints
                    For td = 0 To arrayData.loadPoints
                        ' The swapped tables use the same inclusive grid size as the main tables.
                        ' They are read in the same row-by-row order: fuel, then ignition, then
                        ' desired lambda.
                        arrayData.fuelSwapped(tr, td) = bReader.ReadUInt16

                    Next td
                Next tr



                'the swapped spark Tables for Ne, Cyl, Egt...
                For tr = 0 To arrayData.rpmPoints
                    For td = 0 To arrayData.loadPoints
                        arrayData.ignitionSwapped(tr, td) = bReader.ReadUInt16

                    Next td
                Next tr


                'the swapped Fuel Trims for Ne, Cyl, Egt...

                For tr = 0 To arrayData.rpmPoints
                    For td = 0 To arrayData.loadPoints
                        arrayData.desiredLambdaSwapped(tr, td) = bReader.ReadUInt16

                    Next td
                Next tr

                engineData.triggerPolarityType = bReader.ReadByte
                engineData.triggerPeakType = bReader.ReadByte
                engineData.syncPolarityType = bReader.ReadByte
                engineData.syncPeakType = bReader.ReadByte
                engineData.lambdaSensorType = bReader.ReadByte
                engineData.lambda1SensorChannel = bReader.ReadByte
                engineData.lambdaEnable = bReader.ReadByte

                ' Stored unsigned but converted to Short, so a value above 32767 throws under
                ' default overflow checking and fails the load.
                engineData.lambdaTransport = CType(bReader.ReadUInt16, Short)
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


                ' Discards 33 bytes before the version-dependent part.
                For td = 0 To 32 'number of total bytes to skip
                    enable = bReader.ReadByte

                Next td


                ' The extended block is present only when versionFlag is 1. For any other value
                ' the reader goes straight to the two trailer bytes, so a wrong flag makes the
                ' trailer check read bytes from the wrong place.
                If (versionFlag = 1) Then

                    ' One byte before the channel data is read and discarded.
                    enable = bReader.ReadByte

                    ' Each of the 8 analog channels takes 16 bytes: 8 name bytes, then 4 scale and
                    ' offset byte pairs, interleaved. That is 128 bytes in all.
                    For tr = 0 To 7 'analog channels name & scale

                        For td = 0 To 7 'analog channels names
                            engineData.analogChannelName(tr).nameArray(td) = bReader.ReadByte
                        Next td

                        For td = 0 To 3 'analog channels scale & offset
                            engineData.analogChannelScale(tr).calArray(td) = bReader.ReadByte
                            engineData.analogChannelOffset(tr).calArray(td) = bReader.ReadByte

                        Next td
                    Next tr

                    engineData.frequencyChannelEnable = bReader.ReadByte

                    ' Each of the 4 frequency channels takes 12 bytes (8 name bytes and 4 scale
                    ' bytes), 48 bytes in all.
                    For tr = 0 To 3 'frequency channels name & scale

                        For td = 0 To 7 'frequency channels names
                            engineData.frequencyChannelName(tr).nameArray(td) = bReader.ReadByte
                        Next td

                        For td = 0 To 3 'frequency channels scale
                            engineData.frequencyChannelScale(tr).calArray(td) = bReader.ReadByte
                        Next td
                    Next tr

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

                    ' Delay, duty and flyback are interleaved per entry at three words each, 48
                    ' bytes for the 8 entries.
                    For tr = 0 To 7 ' for pk and hold arrays
                        engineData.peakAndHoldDelay(tr) = bReader.ReadUInt16

                        engineData.peakAndHoldDuty(tr) = bReader.ReadUInt16
                        engineData.peakAndHoldFlyback(tr) = bReader.ReadUInt16
                    Next tr

                    engineData.basicModeEnable = bReader.ReadByte

                    engineData.basicModeRevLimitBump = bReader.ReadByte
                    ' Fuel and ignition values alternate for each of the 3 entries.
                    For tr = 0 To 2 'basic mode rev-limiters
                        engineData.basicModeFuelArray(tr) = bReader.ReadInt16
                        engineData.basicModeIgnitionArray(tr) = bReader.ReadInt16
                    Next tr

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


                    'Read in new PWMs for the new PWM tables
                    For index = 0 To UBound(engineData.pwm)

                        ' The index parameter is reused as the loop counter here; it is passed
                        ' ByVal and no later line reads it. Each PWM record is enable, x type and
                        ' y type, then interleaved x and y axis words using xArray's bound for
                        ' both. Last comes the byte grid, with the first dimension outer.
                        engineData.pwm(index).enable = bReader.ReadByte

                        engineData.pwm(index).xType = bReader.ReadByte
                        engineData.pwm(index).yType = bReader.ReadByte

                        For tr = 0 To UBound(engineData.pwm(index).xArray)

                            engineData.pwm(index).xArray(tr) = bReader.ReadInt16
                            engineData.pwm(index).yArray(tr) = bReader.ReadInt16

                        Next tr
                        For tt As Integer = 0 To UBound(engineData.pwm(index).array, 1)

                            For td = 0 To UBound(engineData.pwm(index).array, 2)

                                engineData.pwm(index).array(tt, td) = bReader.ReadByte
                            Next td
                        Next tt
                    Next index

                    ' Completes slots 4 to 8 of the save list begun in the base config.
                    engineData.dataAcqSaveList(4) = bReader.ReadByte
                    engineData.dataAcqSaveList(5) = bReader.ReadByte
                    engineData.dataAcqSaveList(6) = bReader.ReadByte
                    engineData.dataAcqSaveList(7) = bReader.ReadByte
                    engineData.dataAcqSaveList(8) = bReader.ReadByte

                    engineData.engineType = bReader.ReadByte
                    engineData.modelConfig = bReader.ReadByte


                    ' Discards 65 bytes after the model settings.
                    For tr = 0 To 64
                        enable = bReader.ReadByte
                    Next tr

                End If

                ' The config must end with bytes 85 then 170; any other pair sets valid to False.
                ' This is the only way a full load fails without an exception.
                enable = bReader.ReadByte
                blank = bReader.ReadByte
                If ((enable = 85) And (blank = 170)) Then valid = True Else valid = False

                ' Runs after extraArray and every other field are loaded, and is called whether or
                ' not the trailer matched.
                frmEthernet.decodeExtraArray()

            End If

        Catch

            ' Any failure lands here, including the stream ending early. Nothing is rolled back,
            ' so tables and settings read before the failure keep their new values.
            Dim errorMsg As String = "An error has occured while reading your file." & vbCrLf & _
                                                       "Please resave the file and try to load it again."

            frmMain.myMsgBox(errorMsg, myMsgBoxType.Critical)
            valid = False
        End Try

        Return valid
    End Function

#End Region


End Module
