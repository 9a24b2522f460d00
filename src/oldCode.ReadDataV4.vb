Option Explicit On


Partial Module oldCode
    ''' <summary>
    ''' Returns True when reading finishes; for index 0 it also needs the closing &amp;H55, &amp;HAA
    ''' bytes. index picks what is kept: 0 keeps all three tables and all settings, 1 keeps only the
    ''' fuel table, 2 only the ignition table, and 3 only the desired-lambda table. With 1 to 3 the
    ''' other tables are still read so the stream stays aligned, and reading stops after the third
    ''' table with no end-marker check. Any other value, for example 4, reads past all three tables,
    ''' keeps none and returns True. bReader is not closed here.
    ''' </summary>
    Public Function ReadData_V_4(ByVal bReader As System.IO.BinaryReader, ByVal index As Integer, ByVal versionFlag As Byte) As Boolean

        Dim xChecksum As Byte
        Dim status As Boolean
        Dim flag1, flag2 As Byte
        Dim flag As Boolean
        Dim digitalValue As Short
        Dim unsignedValue As UShort
        ' The local copies are sized from the current global axis arrays, so exactly that many
        ' axis entries are read from the file, whatever the file holds; a file with a different
        ' count shifts every later read. These declarations run before the Try, so a failure while
        ' sizing them is not caught by the handler below.
        Dim loadArray(UBound(frmGlobal.arrayData.loadArray)) As Object
        Dim rpmArray(UBound(frmGlobal.arrayData.rpmArray)) As Object
        Dim answer As myMsgBoxAnswer

        ' status starts True and changes only at the trailer check in the index 0 path or in the
        ' Catch block. The partial loads (index 1 to 3) therefore return True whenever no
        ' exception occurs.
        status = True

        Try
            ' flag is cleared on the first axis value that differs from the one in memory and is
            ' never set back, so a single mismatch anywhere in either axis triggers the warning.
            flag = True

            ' These two bytes are written straight into engineData for every index, including the
            ' partial loads, before the file is checked in any way.
            frmGlobal.engineData.loadType = bReader.ReadByte
            frmGlobal.engineData.openTimeRangeType = bReader.ReadByte

            'first get the arrays and then display the wrong ones
            For x As Integer = 0 To UBound(frmGlobal.arrayData.loadArray)
                ' Each axis entry is an unsigned little-endian 16-bit value (two bytes), as
                ' BinaryReader.ReadUInt16 reads it. All load entries come before all RPM entries.
                loadArray(x) = bReader.ReadUInt16
                ' The comparison uses the value still in memory, because the globals are
                ' overwritten only after both axes have been read and compared.
                If loadArray(x) <> frmGlobal.arrayData.loadArray(x) Then flag = False
            Next

            For x As Integer = 0 To UBound(frmGlobal.arrayData.rpmArray)
                rpmArray(x) = bReader.ReadUInt16
                If rpmArray(x) <> frmGlobal.arrayData.rpmArray(x) Then flag = False
            Next

            ' The warning is shown only for single-table loads (index 1, 2 or 3). Those loads
            ' replace the axes but only one table, so the tables not read now sit on the new axes.
            ' A full load (index 0) replaces all tables, so no warning is raised. The answer from
            ' the dialog does not change what happens next.
            If index = 3 Or index = 1 Or index = 2 Then
                If flag = False Then
                    answer = frmMain.myMsgBox("Load or RPM Indices were" & vbNewLine & "different from current." & _
                           "Other tables maybe affected!", myMsgBoxType.Critical)
                End If
            End If

            'we write over current entry so that tables contain the indices in the file
            For x As Integer = 0 To UBound(frmGlobal.arrayData.rpmArray)
                ' The axes are copied into the globals whether or not they matched and for every
                ' index. After a partial load the tables that were not read keep their old values
                ' but now sit on the axes from the file.
                frmGlobal.arrayData.rpmArray(x) = rpmArray(x)
            Next
            For x As Integer = 0 To UBound(frmGlobal.arrayData.loadArray)
                frmGlobal.arrayData.loadArray(x) = loadArray(x)
            Next

            'skip over the pelrilin file name
            For i As Integer = 0 To 25
                ' Twenty-six bytes (0 To 25) are read and thrown away. xChecksum is only a scratch
                ' variable here, and the marker read that follows overwrites it.
                xChecksum = bReader.ReadByte
            Next

            ' This byte must be &HAA. By this point the two type bytes and both axis arrays have
            ' already been written to the globals, and those writes remain after the early return.
            xChecksum = bReader.ReadByte
            ' A wrong marker stops reading before any table is touched, and the load fails.
            If xChecksum <> &HAA Then
                MsgBox("File Error")
                Return False
            End If
            'end of pelrilin file name

            'data is always stored 1 point past max value

            If index = 0 Or index = 1 Then
                ' The loops run 0 To rpmPoints and 0 To loadPoints inclusive, so each table holds
                ' (rpmPoints + 1) * (loadPoints + 1) UInt16 values with RPM as the outer index.
                ' For rpmPoints = 3 and loadPoints = 2 that is 4 * 3 = 12 values, 24 bytes, in the
                ' order (0,0), (0,1), (0,2), (1,0) and so on. The fuel table is kept for index 0
                ' or 1.
                For x As Integer = 0 To frmGlobal.arrayData.rpmPoints
                    For y As Integer = 0 To frmGlobal.arrayData.loadPoints
                        frmGlobal.arrayData.fuel.raw(x, y) = bReader.ReadUInt16
                    Next
                Next
            Else
                For x As Integer = 0 To frmGlobal.arrayData.rpmPoints
                    For y As Integer = 0 To frmGlobal.arrayData.loadPoints
                        ' When the fuel table is not wanted, the same number of values is still
                        ' read, so the ignition table starts at the right byte. unsignedValue is
                        ' discarded.
                        unsignedValue = bReader.ReadUInt16
                    Next
                Next
            End If

            If index = 0 Or index = 2 Then
                For x As Integer = 0 To frmGlobal.arrayData.rpmPoints
                    For y As Integer = 0 To frmGlobal.arrayData.loadPoints
                        ' The ignition table follows the fuel table with the same size and order
                        ' and is kept for index 0 or 2.
                        frmGlobal.arrayData.ignition.raw(x, y) = bReader.ReadUInt16
                    Next
                Next
            Else
                For x As Integer = 0 To frmGlobal.arrayData.rpmPoints
                    For y As Integer = 0 To frmGlobal.arrayData.loadPoints
                        ' Reading past the unwanted ignition values keeps the desired-lambda table
                        ' aligned.
                        unsignedValue = bReader.ReadUInt16
                    Next
                Next
            End If

            If index = 0 Or index = 3 Then
                For x As Integer = 0 To frmGlobal.arrayData.rpmPoints
                    For y As Integer = 0 To frmGlobal.arrayData.loadPoints
                        ' The desired-lambda table is kept for index 0 or 3. For index 1 or 2 it
                        ' is read past, and then nothing more is read, so any bytes after it in
                        ' the stream are left unread.
                        frmGlobal.arrayData.desiredLambda.raw(x, y) = bReader.ReadUInt16
                    Next
                Next
            Else
                For x As Integer = 0 To frmGlobal.arrayData.rpmPoints
                    For y As Integer = 0 To frmGlobal.arrayData.loadPoints
                        unsignedValue = bReader.ReadUInt16
                    Next
                Next
            End If

            ' Everything from here to the trailer is read only for a full load. The layout is
            ' strictly by position: adding, removing or resizing any read, or changing the size of
            ' any global array used as a loop bound, moves every later field and breaks loading of
            ' existing files. Several fields are read twice further down; the later read
            ' overwrites the earlier one, but both reads must stay to keep the offsets right.
            If index = 0 Then

                ' The fourteen type bytes from here through ignitionType are stored directly with
                ' no range check, so any byte value from 0 to 255 is accepted.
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

                ' One byte between the sensor types and the TPS voltages is read and discarded
                ' without being checked.
                xChecksum = bReader.ReadByte

                frmGlobal.engineData.tpsSensorMaxVolts = bReader.ReadUInt16
                frmGlobal.engineData.tpsSensorMinVolts = bReader.ReadUInt16

                frmGlobal.engineData.triggerReferenceAngle = bReader.ReadUInt16
                frmGlobal.engineData.minOpenTime = bReader.ReadUInt16
                frmGlobal.engineData.peakCurrent = bReader.ReadUInt16
                frmGlobal.engineData.holdCurrent = bReader.ReadUInt16

                ' fuelAngle is read signed while its neighbours are unsigned. The same two bytes
                ' &HFF, &HFF give -1 here but would give 65535 through ReadUInt16.
                frmGlobal.engineData.fuelAngle = bReader.ReadInt16

                ' Each rev limit is read as RPM then type, primary first and secondary second, all
                ' UInt16.
                frmGlobal.engineData.primaryRevLimitRpm = bReader.ReadUInt16
                frmGlobal.engineData.primaryRevLimitType = bReader.ReadUInt16
                frmGlobal.engineData.secondaryRevLimitRpm = bReader.ReadUInt16
                frmGlobal.engineData.secondaryRevLimitType = bReader.ReadUInt16

                ' Eleven single-byte enable settings follow in this fixed order. The starting-fuel
                ' and starting-ignition enables read here are overwritten by later reads in the
                ' starting blocks.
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

                ' These five 16-bit values, like the other discarded reads below, only move the
                ' stream forward. The trailing comments name the slots, but nothing is stored.
                unsignedValue = bReader.ReadUInt16 'fuelCompAirLowerC
                unsignedValue = bReader.ReadUInt16 'fuelCompAirLowerP
                unsignedValue = bReader.ReadUInt16 'fuelCompAirUpperC
                unsignedValue = bReader.ReadUInt16 'fuelCompAirUpperP
                unsignedValue = bReader.ReadUInt16 'fuelCompWaterLowerC

                ' startingFuelRpm, startingIgnitionAngle and startingIgnitionRpm read here are
                ' replaced later in the starting-fuel and starting-ignition blocks, so the values
                ' left in engineData are the later ones.
                frmGlobal.engineData.startingFuelRpm = bReader.ReadUInt16

                unsignedValue = bReader.ReadUInt16 'fuelCompWaterLowerP
                frmGlobal.engineData.startingIgnitionAngle = bReader.ReadInt16
                frmGlobal.engineData.startingIgnitionRpm = bReader.ReadUInt16

                unsignedValue = bReader.ReadUInt16 'ignitionCompWaterLowerC
                unsignedValue = bReader.ReadUInt16 'ignitionCompWaterLowerP
                unsignedValue = bReader.ReadUInt16 'ignitionCompWaterUpperC
                unsignedValue = bReader.ReadUInt16 'ignitionCompWaterUpperP
                unsignedValue = bReader.ReadUInt16 'UNKNOWN

                frmGlobal.engineData.decelFuelCompRpm = bReader.ReadUInt16
                frmGlobal.engineData.decelFuelCompMinTpsPercent = bReader.ReadUInt16
                frmGlobal.engineData.decelFuelCompRpmDelta = bReader.ReadUInt16

                ' Array lengths come from the current global arrays. chargeTimeArray,
                ' batteryFuelCompArray and the other arrays read with UBound must keep their sizes
                ' for files in this layout to load.
                For x As Integer = 0 To UBound(frmGlobal.engineData.chargeTimeArray)
                    frmGlobal.engineData.chargeTimeArray(x) = bReader.ReadUInt16
                Next

                For x As Integer = 0 To UBound(frmGlobal.engineData.batteryFuelCompArray)
                    frmGlobal.engineData.batteryFuelCompArray(x) = bReader.ReadUInt16
                Next

                ' Nine Int16 values, 18 bytes, are read and discarded.
                For x As Integer = 0 To 8
                    digitalValue = bReader.ReadInt16 ' should be fuelCompBaroLower
                Next

                For x As Integer = 0 To UBound(frmGlobal.engineData.digitalOutputType)
                    frmGlobal.engineData.digitalOutputType(x) = bReader.ReadByte
                Next

                For x As Integer = 0 To UBound(frmGlobal.engineData.digitalOutputValues)
                    frmGlobal.engineData.digitalOutputValues(x) = bReader.ReadInt16
                Next

                For x As Integer = 0 To UBound(frmGlobal.engineData.digitalInputType)
                    frmGlobal.engineData.digitalInputType(x) = bReader.ReadByte
                Next

                ' extraArray is filled here but is only used by frmEthernet.decodeExtraArray at
                ' the end of this branch, after all other fields have been read.
                For x As Integer = 0 To UBound(frmGlobal.engineData.extraArray)
                    frmGlobal.engineData.extraArray(x) = bReader.ReadByte
                Next

                ' This first set of IAC fields is read again later in a second IAC block, and only
                ' those later values remain. The Int16 read into digitalValue after iacGainP is
                ' dropped.
                frmGlobal.engineData.iacEnable = bReader.ReadByte
                frmGlobal.engineData.iacPolarity = bReader.ReadByte
                frmGlobal.engineData.iacType = bReader.ReadByte

                frmGlobal.engineData.iacGainP = bReader.ReadInt16
                digitalValue = bReader.ReadInt16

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
                frmGlobal.engineData.everyOtherRevOpenTimeEnable = bReader.ReadByte
                frmGlobal.engineData.peakAndHoldEnable = bReader.ReadByte
                ' dataAcqSaveList is filled in three separate groups: elements 0 to 3 here, 4 to 8
                ' after the PWM block, and 9 to 14 after the test-light flags. The array therefore
                ' needs at least 15 elements, or the read fails in the Catch.
                frmGlobal.engineData.dataAcqSaveList(0) = bReader.ReadByte
                frmGlobal.engineData.dataAcqSaveList(1) = bReader.ReadByte
                frmGlobal.engineData.dataAcqSaveList(2) = bReader.ReadByte
                frmGlobal.engineData.dataAcqSaveList(3) = bReader.ReadByte

                frmGlobal.engineData.iacDesiredPositionManual = bReader.ReadInt16
                frmGlobal.engineData.iacMode = bReader.ReadByte

                frmGlobal.engineData.modelSpecificSetup = bReader.ReadByte

                frmGlobal.engineData.barometerType = bReader.ReadByte
                frmGlobal.engineData.barometerChannel = bReader.ReadByte
                frmGlobal.engineData.barometerLatch = bReader.ReadByte

                frmGlobal.engineData.fuelCompBaroEnable = bReader.ReadByte
                frmGlobal.engineData.ignitionCompBaroEnable = bReader.ReadByte

                ' lambdaEnable is read here and again in the lambda block below, and the second
                ' value is the one kept.
                frmGlobal.engineData.lambdaEnable = bReader.ReadByte

                For x As Integer = 0 To UBound(frmGlobal.engineData.baroFuelCompArray)
                    frmGlobal.engineData.baroFuelCompArray(x) = bReader.ReadUInt16
                Next

                For x As Integer = 0 To UBound(frmGlobal.engineData.baroIgnCompArray)
                    frmGlobal.engineData.baroIgnCompArray(x) = bReader.ReadInt16
                Next

                ' The three swapped tables have the same size and RPM-outer order as the main
                ' tables and are read only in a full load.
                For x As Integer = 0 To frmGlobal.arrayData.rpmPoints
                    For y As Integer = 0 To frmGlobal.arrayData.loadPoints
                        frmGlobal.arrayData.fuelSwapped(x, y) = bReader.ReadUInt16
                    Next
                Next

                For x As Integer = 0 To frmGlobal.arrayData.rpmPoints
                    For y As Integer = 0 To frmGlobal.arrayData.loadPoints
                        frmGlobal.arrayData.ignitionSwapped(x, y) = bReader.ReadUInt16
                    Next
                Next

                For x As Integer = 0 To frmGlobal.arrayData.rpmPoints
                    For y As Integer = 0 To frmGlobal.arrayData.loadPoints
                        frmGlobal.arrayData.desiredLambdaSwapped(x, y) = bReader.ReadUInt16
                    Next
                Next

                frmGlobal.engineData.triggerPolarityType = bReader.ReadByte
                frmGlobal.engineData.triggerPeakType = bReader.ReadByte
                frmGlobal.engineData.syncPolarityType = bReader.ReadByte
                frmGlobal.engineData.syncPeakType = bReader.ReadByte

                frmGlobal.engineData.lambdaSensorType = bReader.ReadByte
                frmGlobal.engineData.lambda1SensorChannel = bReader.ReadByte
                ' This second lambdaEnable read overwrites the one taken among the baro settings
                ' above.
                frmGlobal.engineData.lambdaEnable = bReader.ReadByte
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

                frmGlobal.engineData.floodClearEnable = bReader.ReadByte
                frmGlobal.engineData.lambdaStartupDelay = bReader.ReadUInt16

                frmGlobal.engineData.lambdaStfDeadband = bReader.ReadInt16
                frmGlobal.engineData.primaryRevLimitDeadband = bReader.ReadUInt16
                frmGlobal.engineData.secondaryRevLimitDeadband = bReader.ReadUInt16

                frmGlobal.engineData.dataAcqStartChannel = bReader.ReadByte
                frmGlobal.engineData.dataAcqStartAndOr = bReader.ReadByte
                frmGlobal.engineData.dataAcqStartCondition = bReader.ReadByte
                frmGlobal.engineData.dataAcqUpdateCountMax = bReader.ReadByte

                ' Each of the 8 analog channels takes 16 bytes: 8 name bytes, then 8 calibration
                ' bytes in which scale and offset bytes alternate (scale 0, offset 0, scale 1,
                ' offset 1 and so on). The Single values are built only after all four bytes of
                ' both arrays are in place.
                For x As Integer = 0 To 7 'analog channels
                    For i = 0 To 7 'name array
                        frmGlobal.engineData.analogChannelName(x).nameArray(i) = bReader.ReadByte
                    Next
                    ' The raw bytes stay in nameArray and the converted text goes to nameString,
                    ' so both forms are kept.
                    frmGlobal.engineData.analogChannelName(x).nameString = frmGlobal.ByteArrayToString(frmGlobal.engineData.analogChannelName(x).nameArray)

                    For i = 0 To 3 'each cal has 4 bytes
                        frmGlobal.engineData.analogChannelScale(x).calArray(i) = bReader.ReadByte
                        frmGlobal.engineData.analogChannelOffset(x).calArray(i) = bReader.ReadByte
                    Next
                    frmGlobal.engineData.analogChannelScale(x).calValue = frmGlobal.ByteArrayToSingle(frmGlobal.engineData.analogChannelScale(x).calArray)
                    frmGlobal.engineData.analogChannelOffset(x).calValue = frmGlobal.ByteArrayToSingle(frmGlobal.engineData.analogChannelOffset(x).calArray)

                Next

                ' The frequency enable byte comes before the 4 channels. Each channel takes 12
                ' bytes: 8 name bytes and a 4-byte scale, with no offset.
                frmGlobal.engineData.frequencyChannelEnable = bReader.ReadByte
                For x As Integer = 0 To 3 'frequency channels
                    For i = 0 To 7 'name array
                        frmGlobal.engineData.frequencyChannelName(x).nameArray(i) = bReader.ReadByte
                    Next
                    frmGlobal.engineData.frequencyChannelName(x).nameString = frmGlobal.ByteArrayToString(frmGlobal.engineData.frequencyChannelName(x).nameArray)

                    'cal is 4 bytes.
                    For i = 0 To 3
                        frmGlobal.engineData.frequencyChannelScale(x).calArray(i) = bReader.ReadByte
                    Next
                    frmGlobal.engineData.frequencyChannelScale(x).calValue = frmGlobal.ByteArrayToSingle(frmGlobal.engineData.frequencyChannelScale(x).calArray)
                Next

                ' Ten sensor bounds follow as lower/upper Int16 pairs for TPS, air temperature,
                ' water temperature, MAP and barometer, 20 bytes in all.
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

                ' Each of the 8 peak-and-hold entries is three UInt16 values read together (delay,
                ' duty, flyback), 6 bytes per entry and 48 bytes in all.
                For x As Integer = 0 To 7
                    frmGlobal.engineData.peakAndHoldDelay(x) = bReader.ReadUInt16
                    frmGlobal.engineData.peakAndHoldDuty(x) = bReader.ReadUInt16
                    frmGlobal.engineData.peakAndHoldFlyback(x) = bReader.ReadUInt16
                Next

                frmGlobal.engineData.basicModeEnable = bReader.ReadByte
                frmGlobal.engineData.basicModeRevLimitBump = bReader.ReadByte

                ' Basic-mode fuel and ignition values alternate, giving 3 pairs of Int16.
                For x As Integer = 0 To 2
                    frmGlobal.engineData.basicModeFuelArray(x) = bReader.ReadInt16
                    frmGlobal.engineData.basicModeIgnitionArray(x) = bReader.ReadInt16
                Next

                frmGlobal.engineData.stagedEnable = bReader.ReadByte
                frmGlobal.engineData.stagedLoadIndex = bReader.ReadByte
                frmGlobal.engineData.stagedRpmIndex = bReader.ReadByte
                frmGlobal.engineData.boostRevLimitType = bReader.ReadUInt16
                frmGlobal.engineData.boostRevLimitMap = bReader.ReadUInt16
                frmGlobal.engineData.boostRevLimitDeadband = bReader.ReadUInt16
                frmGlobal.engineData.fastInterruptType = bReader.ReadByte
                frmGlobal.engineData.fastInterruptDelayIndex = bReader.ReadByte

                frmGlobal.engineData.pwmFrequencyIndexA = bReader.ReadByte
                frmGlobal.engineData.pwmFrequencyIndexB = bReader.ReadByte

                ' This loop reuses the index parameter as its counter. The If index = 0 test has
                ' already been evaluated and index is not read again afterwards, so the branch and
                ' the return value are unaffected. Any later code in this function that read index
                ' would see the last PWM number instead of the caller's value.
                For index = 0 To UBound(frmGlobal.engineData.pwm)
                    ' Each PWM entry holds three type bytes, then x and y axis values as
                    ' interleaved Int16 pairs (x0, y0, x1, y1 ...), then its byte table row by
                    ' row.
                    frmGlobal.engineData.pwm(index).enable = bReader.ReadByte
                    frmGlobal.engineData.pwm(index).xType = bReader.ReadByte
                    frmGlobal.engineData.pwm(index).yType = bReader.ReadByte

                    For i = 0 To UBound(frmGlobal.engineData.pwm(index).xArray) 'same array can be used for all 4 pwm's
                        frmGlobal.engineData.pwm(index).xArray(i) = bReader.ReadInt16
                        frmGlobal.engineData.pwm(index).yArray(i) = bReader.ReadInt16
                    Next

                    For row = 0 To UBound(frmGlobal.engineData.pwm(index).array, 1)
                        For column = 0 To UBound(frmGlobal.engineData.pwm(index).array, 2)
                            frmGlobal.engineData.pwm(index).array(row, column) = bReader.ReadByte
                        Next
                    Next

                Next

                frmGlobal.engineData.dataAcqSaveList(4) = bReader.ReadByte
                frmGlobal.engineData.dataAcqSaveList(5) = bReader.ReadByte
                frmGlobal.engineData.dataAcqSaveList(6) = bReader.ReadByte
                frmGlobal.engineData.dataAcqSaveList(7) = bReader.ReadByte
                frmGlobal.engineData.dataAcqSaveList(8) = bReader.ReadByte

                frmGlobal.engineData.engineType = bReader.ReadByte
                frmGlobal.engineData.modelConfig = bReader.ReadByte

                ' Each comp entry holds its load axis, then its temperature axis, then its table
                ' row by row, all Int16, with every size taken from the global arrays.
                For x As Integer = 0 To UBound(frmGlobal.engineData.comp)
                    For y As Integer = 0 To UBound(frmGlobal.engineData.comp(x).loadArray)
                        frmGlobal.engineData.comp(x).loadArray(y) = bReader.ReadInt16
                    Next
                    For y As Integer = 0 To UBound(frmGlobal.engineData.comp(x).tempArray)
                        frmGlobal.engineData.comp(x).tempArray(y) = bReader.ReadInt16
                    Next
                    For y As Integer = 0 To UBound(frmGlobal.engineData.comp(x).array, 1)
                        For z As Integer = 0 To UBound(frmGlobal.engineData.comp(x).array, 2)
                            frmGlobal.engineData.comp(x).array(y, z) = bReader.ReadInt16
                        Next
                    Next
                Next

                ' fuelAngleArray and the two extra arrays take their lengths from the globals.
                ' UIextraS is read unsigned and SIextraS signed.
                For x As Integer = 0 To UBound(frmGlobal.engineData.fuelAngleArray)
                    frmGlobal.engineData.fuelAngleArray(x) = bReader.ReadInt16
                Next

                For x As Integer = 0 To UBound(frmGlobal.engineData.UIextraS)
                    frmGlobal.engineData.UIextraS(x) = bReader.ReadUInt16
                Next

                For x As Integer = 0 To UBound(frmGlobal.engineData.SIextraS)
                    frmGlobal.engineData.SIextraS(x) = bReader.ReadInt16
                Next

                frmGlobal.engineData.user1TempSensorType = bReader.ReadByte
                frmGlobal.engineData.user2TempSensorType = bReader.ReadByte

                ' Four sensors with three UInt16 values each, 24 bytes, read sensor by sensor.
                For x As Integer = 0 To 3
                    For y As Integer = 0 To 2
                        frmGlobal.engineData.tempSensorResistance(x, y) = bReader.ReadUInt16
                    Next
                Next

                ' Each analog cut entry is a channel byte, a type byte and two Int16 points, 6
                ' bytes per entry, for 4 entries.
                For x As Integer = 0 To 3
                    frmGlobal.engineData.analogCutChannel(x) = bReader.ReadByte
                    frmGlobal.engineData.analogCutType(x) = bReader.ReadByte
                    For y As Integer = 0 To 1
                        frmGlobal.engineData.analogCutPoints(x, y) = bReader.ReadInt16
                    Next
                Next

                ' Another single byte sits between the analog cut points and the MAP calibration;
                ' it is read and not checked.
                xChecksum = bReader.ReadByte

                frmGlobal.engineData.mapSensorUpperCal = bReader.ReadInt16
                frmGlobal.engineData.mapSensorLowerCal = bReader.ReadInt16
                frmGlobal.engineData.barometerUpperCal = bReader.ReadInt16
                frmGlobal.engineData.barometerLowerCal = bReader.ReadInt16
                frmGlobal.engineData.ignitionAngleMax = bReader.ReadInt16
                frmGlobal.engineData.ignitionAngleMin = bReader.ReadInt16
                frmGlobal.engineData.dataAcqStartValue = bReader.ReadInt16
                frmGlobal.engineData.dataAcqStartGreaterLess = bReader.ReadByte
                frmGlobal.engineData.tcType = bReader.ReadByte
                frmGlobal.engineData.tcEnable = bReader.ReadByte

                frmGlobal.engineData.tcChannel(0) = bReader.ReadByte
                frmGlobal.engineData.tcChannel(1) = bReader.ReadByte
                frmGlobal.engineData.tcChannel(2) = bReader.ReadByte
                frmGlobal.engineData.tcChannel(3) = bReader.ReadByte
                frmGlobal.engineData.tcPulses(0) = bReader.ReadByte
                frmGlobal.engineData.tcPulses(1) = bReader.ReadByte
                frmGlobal.engineData.tcDistance(0) = bReader.ReadUInt16
                frmGlobal.engineData.tcDistance(1) = bReader.ReadUInt16
                frmGlobal.engineData.tcAverageFactor(0) = bReader.ReadByte
                frmGlobal.engineData.tcAverageFactor(1) = bReader.ReadByte

                frmGlobal.engineData.tcDesiredValue = bReader.ReadInt16
                frmGlobal.engineData.tcMaxIgnitionReduction = bReader.ReadInt16
                frmGlobal.engineData.tcMaxIgnitionCutPercent = bReader.ReadInt16
                frmGlobal.engineData.tcGainP = bReader.ReadInt16
                frmGlobal.engineData.tcGainI = bReader.ReadInt16
                frmGlobal.engineData.tcCutGainP = bReader.ReadInt16
                frmGlobal.engineData.tcCutGainI = bReader.ReadInt16

                ' One more unchecked byte separates the traction-control gains from the cylinder
                ' tooth values.
                xChecksum = bReader.ReadByte

                ' All eight tooth bytes come first, then all eight offset-angle bytes; they are
                ' not interleaved.
                frmGlobal.engineData.cylinderTooth(0) = bReader.ReadByte
                frmGlobal.engineData.cylinderTooth(1) = bReader.ReadByte
                frmGlobal.engineData.cylinderTooth(2) = bReader.ReadByte
                frmGlobal.engineData.cylinderTooth(3) = bReader.ReadByte
                frmGlobal.engineData.cylinderTooth(4) = bReader.ReadByte
                frmGlobal.engineData.cylinderTooth(5) = bReader.ReadByte
                frmGlobal.engineData.cylinderTooth(6) = bReader.ReadByte
                frmGlobal.engineData.cylinderTooth(7) = bReader.ReadByte
                frmGlobal.engineData.cylinderOffsetAngle(0) = bReader.ReadByte
                frmGlobal.engineData.cylinderOffsetAngle(1) = bReader.ReadByte
                frmGlobal.engineData.cylinderOffsetAngle(2) = bReader.ReadByte
                frmGlobal.engineData.cylinderOffsetAngle(3) = bReader.ReadByte
                frmGlobal.engineData.cylinderOffsetAngle(4) = bReader.ReadByte
                frmGlobal.engineData.cylinderOffsetAngle(5) = bReader.ReadByte
                frmGlobal.engineData.cylinderOffsetAngle(6) = bReader.ReadByte
                frmGlobal.engineData.cylinderOffsetAngle(7) = bReader.ReadByte
                frmGlobal.engineData.lambda1UpperBounds = bReader.ReadInt16
                frmGlobal.engineData.lambda1LowerBounds = bReader.ReadInt16
                frmGlobal.engineData.syncTooth = bReader.ReadByte
                frmGlobal.engineData.airTempFilterType = bReader.ReadByte
                frmGlobal.engineData.waterTempFilterType = bReader.ReadByte

                frmGlobal.engineData.mapFilterType = bReader.ReadByte
                frmGlobal.engineData.tpsFilterType = bReader.ReadByte
                frmGlobal.engineData.baroFilterType = bReader.ReadByte
                frmGlobal.engineData.lambda1FilterType = bReader.ReadByte

                frmGlobal.engineData.analogChannelFilter(0) = bReader.ReadByte
                frmGlobal.engineData.analogChannelFilter(1) = bReader.ReadByte
                frmGlobal.engineData.analogChannelFilter(2) = bReader.ReadByte
                frmGlobal.engineData.analogChannelFilter(3) = bReader.ReadByte
                frmGlobal.engineData.analogChannelFilter(4) = bReader.ReadByte
                frmGlobal.engineData.analogChannelFilter(5) = bReader.ReadByte
                frmGlobal.engineData.analogChannelFilter(6) = bReader.ReadByte
                frmGlobal.engineData.analogChannelFilter(7) = bReader.ReadByte

                frmGlobal.engineData.fuelCompMapEnable = bReader.ReadByte
                frmGlobal.engineData.ignitionCompMapEnable = bReader.ReadByte

                ' Map compensation is stored as triplets per point (map, fuel, ignition).
                ' mapCompFuelArray and mapCompIgnitionArray must therefore be at least as long as
                ' mapCompMapArray.
                For x As Integer = 0 To UBound(frmGlobal.engineData.mapCompMapArray)
                    frmGlobal.engineData.mapCompMapArray(x) = bReader.ReadInt16
                    frmGlobal.engineData.mapCompFuelArray(x) = bReader.ReadInt16
                    frmGlobal.engineData.mapCompIgnitionArray(x) = bReader.ReadInt16
                Next

                For x As Integer = 0 To UBound(frmGlobal.engineData.digitalInputFixedAdvance)
                    frmGlobal.engineData.digitalInputFixedAdvance(x) = bReader.ReadInt16
                Next

                ' The lambda operating window is four Int16 values: minimum and maximum RPM, then
                ' minimum and maximum load.
                frmGlobal.engineData.lambdaMinRpm = bReader.ReadInt16
                frmGlobal.engineData.lambdaMaxRpm = bReader.ReadInt16
                frmGlobal.engineData.lambdaMinLoad = bReader.ReadInt16
                frmGlobal.engineData.lambdaMaxLoad = bReader.ReadInt16

                ' Each user entry is enable, type and channel bytes, then typeArray and
                ' channelArray values interleaved as Int16 pairs. channelArray must be at least as
                ' long as typeArray.
                For x As Integer = 0 To UBound(frmGlobal.engineData.user)
                    frmGlobal.engineData.user(x).enable = bReader.ReadByte
                    frmGlobal.engineData.user(x).type = bReader.ReadByte
                    frmGlobal.engineData.user(x).channel = bReader.ReadByte
                    For y As Integer = 0 To UBound(frmGlobal.engineData.user(x).typeArray)
                        frmGlobal.engineData.user(x).typeArray(y) = bReader.ReadInt16
                        frmGlobal.engineData.user(x).channelArray(y) = bReader.ReadInt16
                    Next
                Next

                frmGlobal.engineData.smartCoilEnable = bReader.ReadByte
                frmGlobal.engineData.infoLightEnable1 = bReader.ReadByte
                frmGlobal.engineData.infoLightEnable2 = bReader.ReadByte
                frmGlobal.engineData.cylinderCompFuelType = bReader.ReadByte

                ' The cylinder fuel compensation input axis comes before its value table, and the
                ' table is read with its first dimension outer.
                For x As Integer = 0 To UBound(frmGlobal.engineData.cylinderCompFuelInputArray)
                    frmGlobal.engineData.cylinderCompFuelInputArray(x) = bReader.ReadInt16
                Next

                For x As Integer = 0 To UBound(frmGlobal.engineData.cylinderCompFuelValueArray)
                    For y As Integer = 0 To UBound(frmGlobal.engineData.cylinderCompFuelValueArray, 2)
                        frmGlobal.engineData.cylinderCompFuelValueArray(x, y) = bReader.ReadInt16
                    Next
                Next

                ' iacRpmBump is read here and again at the end of the second IAC block, where the
                ' later read replaces these values.
                For x As Integer = 0 To UBound(frmGlobal.engineData.iacRpmBump)
                    frmGlobal.engineData.iacRpmBump(x) = bReader.ReadInt16
                Next

                frmGlobal.engineData.cylinderCompFuelEnable = bReader.ReadByte
                frmGlobal.engineData.frequencyChannelFilter(0) = bReader.ReadByte
                frmGlobal.engineData.frequencyChannelFilter(1) = bReader.ReadByte
                frmGlobal.engineData.frequencyChannelFilter(2) = bReader.ReadByte
                frmGlobal.engineData.frequencyChannelFilter(3) = bReader.ReadByte
                frmGlobal.engineData.iacRpmFilterType = bReader.ReadByte
                frmGlobal.engineData.tcMinTps = bReader.ReadInt16
                frmGlobal.engineData.tcMinNonDrivenSpeed = bReader.ReadUInt16

                ' Unlike the PWM entries, this table stores its body before its axes: two type
                ' bytes, the table row by row, then the x axis, then the y axis.
                frmGlobal.engineData.tcDesiredArray.xType = bReader.ReadByte
                frmGlobal.engineData.tcDesiredArray.yType = bReader.ReadByte
                For x As Integer = 0 To UBound(frmGlobal.engineData.tcDesiredArray.array, 1)
                    For y As Integer = 0 To UBound(frmGlobal.engineData.tcDesiredArray.array, 2)
                        frmGlobal.engineData.tcDesiredArray.array(x, y) = bReader.ReadInt16
                    Next
                Next

                For x As Integer = 0 To UBound(frmGlobal.engineData.tcDesiredArray.xArray)
                    frmGlobal.engineData.tcDesiredArray.xArray(x) = bReader.ReadInt16
                Next

                For x As Integer = 0 To UBound(frmGlobal.engineData.tcDesiredArray.yArray)
                    frmGlobal.engineData.tcDesiredArray.yArray(x) = bReader.ReadInt16
                Next

                ' Eighty-four bytes are read and dropped here.
                For x As Integer = 0 To 83 Step 1 'missing points
                    xChecksum = bReader.ReadByte
                Next

                ' Digital input and output names follow the same pattern as the analog channels:
                ' raw name bytes, then the converted string.
                For x As Integer = 0 To UBound(frmGlobal.engineData.digitalInputName)
                    For y As Integer = 0 To UBound(frmGlobal.engineData.digitalInputName(x).nameArray)
                        frmGlobal.engineData.digitalInputName(x).nameArray(y) = bReader.ReadByte
                    Next
                    frmGlobal.engineData.digitalInputName(x).nameString = frmGlobal.ByteArrayToString(frmGlobal.engineData.digitalInputName(x).nameArray)
                Next

                For x As Integer = 0 To UBound(frmGlobal.engineData.digitalOutputName)
                    For y As Integer = 0 To UBound(frmGlobal.engineData.digitalOutputName(x).nameArray)
                        frmGlobal.engineData.digitalOutputName(x).nameArray(y) = bReader.ReadByte
                    Next
                    frmGlobal.engineData.digitalOutputName(x).nameString = frmGlobal.ByteArrayToString(frmGlobal.engineData.digitalOutputName(x).nameArray)
                Next

                ' The two stoichiometric ratios are unsigned 16-bit. digitalInputDirection after
                ' them is a single byte, and the IAC timing values are UInt16 again.
                frmGlobal.engineData.lambdaDisplayType = bReader.ReadByte
                frmGlobal.engineData.lambdaPrimaryStochRatio = bReader.ReadUInt16
                frmGlobal.engineData.lambdaSecondaryStochRatio = bReader.ReadUInt16
                frmGlobal.engineData.digitalInputDirection = bReader.ReadByte
                frmGlobal.engineData.iacUpdateRate = bReader.ReadUInt16
                frmGlobal.engineData.iacStartTime = bReader.ReadUInt16

                frmGlobal.engineData.tcFilterType(0) = bReader.ReadByte
                frmGlobal.engineData.tcFilterType(1) = bReader.ReadByte
                frmGlobal.engineData.tcFilterType(2) = bReader.ReadByte
                frmGlobal.engineData.tcFilterType(3) = bReader.ReadByte

                ' Ten test-light flags take one byte each, and the UInt16 after them is dropped.
                For x As Integer = 0 To 9
                    frmGlobal.engineData.digitalOutputTestLightFlag(x) = bReader.ReadByte
                Next

                unsignedValue = bReader.ReadUInt16

                frmGlobal.engineData.dataAcqSaveList(9) = bReader.ReadByte
                frmGlobal.engineData.dataAcqSaveList(10) = bReader.ReadByte
                frmGlobal.engineData.dataAcqSaveList(11) = bReader.ReadByte
                frmGlobal.engineData.dataAcqSaveList(12) = bReader.ReadByte
                frmGlobal.engineData.dataAcqSaveList(13) = bReader.ReadByte
                frmGlobal.engineData.dataAcqSaveList(14) = bReader.ReadByte

                ' 229 bytes (0 To 228) are read and discarded before the data-expander block.
                For t = 0 To 228
                    xChecksum = bReader.ReadByte
                Next

                frmGlobal.engineData.dataExpanderMode = bReader.ReadByte

                ' Each data-expander entry holds its name bytes, then its offset bytes, then its
                ' scale bytes, and each array is converted only once it is full. Unlike the analog
                ' channels, offset and scale are not interleaved. These go into
                ' frmGlobal.dataExpander, not engineData.
                For x As Integer = 0 To UBound(frmGlobal.dataExpander)
                    For i = 0 To UBound(frmGlobal.dataExpander(x).nameArray)
                        frmGlobal.dataExpander(x).nameArray(i) = bReader.ReadByte
                    Next
                    For i = 0 To UBound(frmGlobal.dataExpander(x).offsetArray)
                        frmGlobal.dataExpander(x).offsetArray(i) = bReader.ReadByte
                    Next
                    For i = 0 To UBound(frmGlobal.dataExpander(x).scaleArray)
                        frmGlobal.dataExpander(x).scaleArray(i) = bReader.ReadByte
                    Next
                    frmGlobal.dataExpander(x).nameString = frmGlobal.ByteArrayToString(frmGlobal.dataExpander(x).nameArray)
                    frmGlobal.dataExpander(x).offsetValue = frmGlobal.ByteArrayToSingle(frmGlobal.dataExpander(x).offsetArray)
                    frmGlobal.dataExpander(x).scaleValue = frmGlobal.ByteArrayToSingle(frmGlobal.dataExpander(x).scaleArray)
                Next

                ' This second IAC block replaces iacEnable, iacPolarity, iacType, iacGainP,
                ' iacRpmDeadBand, iacRpmStart, iacTpsPercent, iacStartTime, iacUpdateRate,
                ' iacDesiredPositionManual, iacMode and iacRpmFilterType read earlier. The earlier
                ' reads still have to stay because they move the stream forward.
                frmGlobal.engineData.iacEnable = bReader.ReadByte
                frmGlobal.engineData.iacPolarity = bReader.ReadByte
                frmGlobal.engineData.iacType = bReader.ReadByte

                frmGlobal.engineData.iacGainP = bReader.ReadInt16
                frmGlobal.engineData.iacGainI = bReader.ReadInt16
                frmGlobal.engineData.iacGainD = bReader.ReadInt16

                frmGlobal.engineData.iacRpmDeadBand = bReader.ReadInt16
                frmGlobal.engineData.iacMaxRpm = bReader.ReadInt16
                frmGlobal.engineData.iacMaxLoad = bReader.ReadInt16

                frmGlobal.engineData.iacRpmStart = bReader.ReadInt16
                frmGlobal.engineData.iacMinPosition = bReader.ReadInt16
                frmGlobal.engineData.iacMaxPosition = bReader.ReadInt16

                frmGlobal.engineData.iacStepRateType = bReader.ReadByte
                frmGlobal.engineData.iacPowerLevelType = bReader.ReadByte
                frmGlobal.engineData.iacRpmFilterType = bReader.ReadByte
                frmGlobal.engineData.iacLoadType = bReader.ReadByte
                frmGlobal.engineData.iacTempType = bReader.ReadByte
                frmGlobal.engineData.iacTpsPercent = bReader.ReadInt16
                frmGlobal.engineData.iacStartTime = bReader.ReadUInt16
                frmGlobal.engineData.iacUpdateRate = bReader.ReadUInt16
                frmGlobal.engineData.iacDesiredPositionManual = bReader.ReadInt16
                frmGlobal.engineData.iacMode = bReader.ReadByte
                frmGlobal.engineData.iacIgnCompEnable = bReader.ReadByte

                For x As Integer = 0 To UBound(frmGlobal.engineData.iacLoadArray)
                    frmGlobal.engineData.iacLoadArray(x) = bReader.ReadInt16
                Next

                For x As Integer = 0 To UBound(frmGlobal.engineData.iacTempArray)
                    frmGlobal.engineData.iacTempArray(x) = bReader.ReadInt16
                Next

                ' iacParkArray and the start and target position arrays use one byte per element,
                ' while the other IAC arrays are Int16.
                For x As Integer = 0 To UBound(frmGlobal.engineData.iacParkArray, 1)
                    For y As Integer = 0 To UBound(frmGlobal.engineData.iacParkArray, 2)
                        frmGlobal.engineData.iacParkArray(x, y) = bReader.ReadByte
                    Next
                Next

                For x As Integer = 0 To UBound(frmGlobal.engineData.iacTargetRpmArray)
                    frmGlobal.engineData.iacTargetRpmArray(x) = bReader.ReadInt16
                Next

                For x As Integer = 0 To UBound(frmGlobal.engineData.iacStartPositionArray)
                    frmGlobal.engineData.iacStartPositionArray(x) = bReader.ReadByte
                Next

                For x As Integer = 0 To UBound(frmGlobal.engineData.iacTargetPositionArray)
                    frmGlobal.engineData.iacTargetPositionArray(x) = bReader.ReadByte
                Next

                For x As Integer = 0 To UBound(frmGlobal.engineData.iacIgnCompArray)
                    frmGlobal.engineData.iacIgnCompArray(x) = bReader.ReadInt16
                Next

                For x As Integer = 0 To UBound(frmGlobal.engineData.iacIgnTargetErrorArray)
                    frmGlobal.engineData.iacIgnTargetErrorArray(x) = bReader.ReadInt16
                Next

                For x As Integer = 0 To UBound(frmGlobal.engineData.iacRpmBump)
                    frmGlobal.engineData.iacRpmBump(x) = bReader.ReadInt16
                Next

                ' The starting-fuel block repeats fuelCompStartingEnable and startingFuelRpm from
                ' the early settings, and these later values are the ones kept. The two UInt16
                ' values after them are dropped.
                frmGlobal.engineData.fuelCompStartingEnable = bReader.ReadByte

                frmGlobal.engineData.startingFuelRpm = bReader.ReadUInt16
                unsignedValue = bReader.ReadUInt16 'fuelCompStartingLower
                unsignedValue = bReader.ReadUInt16 'fuelCompStartingUpper

                frmGlobal.engineData.startingFuelTempType = bReader.ReadByte

                For x As Integer = 0 To UBound(frmGlobal.engineData.startingFuelTempArray)
                    frmGlobal.engineData.startingFuelTempArray(x) = bReader.ReadInt16
                Next

                ' startingFuelBeforeArray is two-dimensional and read row by row. The other
                ' starting-fuel arrays are one-dimensional, with startingFuelTimeArray unsigned
                ' and the rest signed.
                For x As Integer = 0 To UBound(frmGlobal.engineData.startingFuelBeforeArray, 1)
                    For y As Integer = 0 To UBound(frmGlobal.engineData.startingFuelBeforeArray, 2)
                        frmGlobal.engineData.startingFuelBeforeArray(x, y) = bReader.ReadInt16
                    Next
                Next
                For x As Integer = 0 To UBound(frmGlobal.engineData.startingFuelAfterArray)
                    frmGlobal.engineData.startingFuelAfterArray(x) = bReader.ReadInt16
                Next
                For x As Integer = 0 To UBound(frmGlobal.engineData.startingFuelDelayArray)
                    frmGlobal.engineData.startingFuelDelayArray(x) = bReader.ReadInt16
                Next
                For x As Integer = 0 To UBound(frmGlobal.engineData.startingFuelDecayArray)
                    frmGlobal.engineData.startingFuelDecayArray(x) = bReader.ReadInt16
                Next
                For x As Integer = 0 To UBound(frmGlobal.engineData.startingFuelTimeArray)
                    frmGlobal.engineData.startingFuelTimeArray(x) = bReader.ReadUInt16
                Next

                ' These three replace the starting-ignition values read near the start of the
                ' settings. The order here is RPM then angle, the reverse of the earlier pair, so
                ' each value must be read into its own field in this order.
                frmGlobal.engineData.ignitionCompStartingEnable = bReader.ReadByte
                frmGlobal.engineData.startingIgnitionRpm = bReader.ReadUInt16
                frmGlobal.engineData.startingIgnitionAngle = bReader.ReadInt16

                frmGlobal.engineData.accelType = bReader.ReadByte
                frmGlobal.engineData.accelTempType = bReader.ReadByte

                ' Acceleration data is ten Int16 values per point stored together, 20 bytes per
                ' point, so all ten accel arrays must be at least as long as accelBaseArray. If
                ' accelBaseArray had 8 elements, this loop would read 160 bytes.
                For x As Integer = 0 To UBound(frmGlobal.engineData.accelBaseArray)
                    frmGlobal.engineData.accelBaseArray(x) = bReader.ReadInt16
                    frmGlobal.engineData.accelRateArray(x) = bReader.ReadInt16
                    frmGlobal.engineData.accelTimeArray(x) = bReader.ReadInt16
                    frmGlobal.engineData.accelTimeRpmArray(x) = bReader.ReadInt16
                    frmGlobal.engineData.accelLoadArray(x) = bReader.ReadInt16
                    frmGlobal.engineData.accelLoadCompArray(x) = bReader.ReadInt16
                    frmGlobal.engineData.accelRpmArray(x) = bReader.ReadInt16
                    frmGlobal.engineData.accelRpmCompArray(x) = bReader.ReadInt16
                    frmGlobal.engineData.accelTempArray(x) = bReader.ReadInt16
                    frmGlobal.engineData.accelTempCompArray(x) = bReader.ReadInt16
                Next

                frmGlobal.engineData.triggerFilterType = bReader.ReadByte

                frmGlobal.engineData.cylinderCompIgnitionType = bReader.ReadByte
                frmGlobal.engineData.cylinderCompIgnitionEnable = bReader.ReadByte

                For x As Integer = 0 To UBound(frmGlobal.engineData.cylinderCompIgnitionInputArray)
                    frmGlobal.engineData.cylinderCompIgnitionInputArray(x) = bReader.ReadInt16
                Next

                ' As with the fuel version, the value table is walked with its first dimension
                ' outer, after its input axis.
                For x As Integer = 0 To UBound(frmGlobal.engineData.cylinderCompIgnitionValueArray)
                    For y As Integer = 0 To UBound(frmGlobal.engineData.cylinderCompIgnitionValueArray, 2)
                        frmGlobal.engineData.cylinderCompIgnitionValueArray(x, y) = bReader.ReadInt16
                    Next
                Next

                frmGlobal.engineData.missingToothSensitivityType = bReader.ReadByte

                For x As Integer = 0 To UBound(frmGlobal.engineData.startingFuelPrimingPulseArray)
                    frmGlobal.engineData.startingFuelPrimingPulseArray(x) = bReader.ReadUInt16
                Next

                frmGlobal.engineData.accelDecelTimePercent = bReader.ReadByte

                ' The second lambda sensor follows the first sensor's calibration pattern: a
                ' channel byte, three UInt16 calibration points, then upper and lower bounds as
                ' Int16.
                frmGlobal.engineData.lambda2SensorChannel = bReader.ReadByte
                frmGlobal.engineData.lambda2Cal_0V = bReader.ReadUInt16
                frmGlobal.engineData.lambda2Cal_5V = bReader.ReadUInt16
                frmGlobal.engineData.lambda2Cal_1_Lambda_Volt = bReader.ReadUInt16
                frmGlobal.engineData.lambda2UpperBounds = bReader.ReadInt16
                frmGlobal.engineData.lambda2LowerBounds = bReader.ReadInt16
                frmGlobal.engineData.lambda2InjectorMapping = bReader.ReadByte

                frmGlobal.engineData.lambda2FilterType = bReader.ReadByte

                ' MAF bounds are read unsigned, unlike the Int16 bounds of the other sensors.
                frmGlobal.engineData.mafLowerBounds = bReader.ReadUInt16
                frmGlobal.engineData.mafUpperBounds = bReader.ReadUInt16
                frmGlobal.engineData.mafSensorChannel = bReader.ReadByte
                frmGlobal.engineData.mafSensorType = bReader.ReadByte

                frmGlobal.engineData.mafFilterType = bReader.ReadByte

                ' All sixteen voltage points come first, then all sixteen grams-per-second points,
                ' not interleaved, 64 bytes in all.
                For x As Integer = 0 To 15
                    frmGlobal.engineData.mafSensorVoltageCal(x) = bReader.ReadInt16
                Next
                For x As Integer = 0 To 15
                    frmGlobal.engineData.mafSensorGramsPerSecCal(x) = bReader.ReadInt16
                Next

                ' The CAN bus settings are three bytes. The launch-control settings follow as six
                ' single bytes and a signed dead band.
                frmGlobal.engineData.canBusRate = bReader.ReadByte
                frmGlobal.engineData.canBusChannelList(0) = bReader.ReadByte
                frmGlobal.engineData.canBusChannelList(1) = bReader.ReadByte
                frmGlobal.engineData.lcEnable = bReader.ReadByte
                frmGlobal.engineData.lcType = bReader.ReadByte
                frmGlobal.engineData.lcArmChannel = bReader.ReadByte
                frmGlobal.engineData.lcArmInvertFlag = bReader.ReadByte
                frmGlobal.engineData.lcStartChannel = bReader.ReadByte
                frmGlobal.engineData.lcStartInvertFlag = bReader.ReadByte
                frmGlobal.engineData.lcRevLimitRpmDeadBand = bReader.ReadInt16
                ' The launch-control time array and RPM array each have 8 Int16 entries, read one
                ' array after the other.
                For x As Integer = 0 To 7
                    frmGlobal.engineData.lcTimeArray(x) = bReader.ReadInt16
                Next
                For x As Integer = 0 To 7
                    frmGlobal.engineData.lcRevLimitRpmArray(x) = bReader.ReadInt16
                Next
                frmGlobal.engineData.iacControlTime = bReader.ReadByte

                ' This byte, and the byte read before the two dropped Int16 values below, are read
                ' and discarded. The trailing comments name these slots.
                xChecksum = bReader.ReadByte 'was fuelCompDecelLower
                frmGlobal.engineData.uavEnable = bReader.ReadByte
                frmGlobal.engineData.uavFuelFlowRate = bReader.ReadUInt16
                frmGlobal.engineData.uavFuelPressureRefFlag = bReader.ReadByte
                frmGlobal.engineData.uavFuelResetPort = bReader.ReadByte
                frmGlobal.engineData.uavFuelCorrectionMaxFactor = bReader.ReadUInt16

                xChecksum = bReader.ReadByte 'was uavFuelBottomStartupCorFac
                ' Two Int16 values are read into a Short and dropped.
                digitalValue = bReader.ReadInt16 'was uavFuelBottomStartup stuff
                digitalValue = bReader.ReadInt16 'unknown

                'read off the last empty points
                For i As Integer = 0 To 241
                    ' 242 bytes (0 To 241) fill the space before the trailer and are discarded.
                    xChecksum = bReader.ReadByte
                Next

                ' The last two bytes must be &H55 then &HAA for the load to report success. Any
                ' other pair sets status to False, but every value read above stays in the
                ' globals. Both comparisons are evaluated, because And does not short-circuit.
                xChecksum = bReader.ReadByte
                flag1 = bReader.ReadByte

                If xChecksum = &H55 And flag1 = &HAA Then status = True Else status = False

                ' decodeExtraArray runs after the trailer check whatever its result, so it sees
                ' the extraArray just read even when status is False.
                frmEthernet.decodeExtraArray()
            End If
        Catch
            ' Any exception inside the Try ends up here. Examples are the EndOfStreamException
            ' that BinaryReader raises when the file is shorter than this layout, or an index
            ' error from a global array that is too small. Fields read before the failure are not
            ' rolled back, so the globals can hold a mix of file values and earlier values.
            Dim message As String
            message = "An error has occured while reading your file." & vbNewLine & _
            "Please resave the file and try to load it again."
            frmMain.myMsgBox(message, myMsgBoxType.Critical)
            status = False
        End Try
        ' The result is True only when no exception occurred and, for index 0, the trailer
        ' matched; a wrong &HAA marker has already returned False above.
        Return status
    End Function

End Module
