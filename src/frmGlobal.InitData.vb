' Builds the program's complete default state in one pass: the display colours, the fuel, ignition
' and desired-lambda tables with their rpm and load axes, the real-time gauge descriptors, and the
' arrays and scalars of the engine configuration, the compensation factors and the
' data-acquisition name holders. Most physical defaults are written in engineering units through
' helpers such as PercentToEcuUnits, TimeToEcuUnits, AngleToEcuUnits, PressureToEcuUnits and
' VoltsToEcuUnits, so the stored values are converted units rather than the literals shown. Arrays
' are dimensioned with ReDim just before their elements are written, and since no ReDim here uses
' Preserve, a second call rebuilds them from scratch and discards what they held. A few steps
' depend on earlier ones: calibrated table values are derived from raw tables filled just before,
' pickThermistorResistance runs after the temperature sensor types are set, and the display, label
' and window helpers are called near the end.
Option Strict Off
Option Explicit On
Partial Module frmGlobal

    ''' <summary>
    ''' Takes no arguments and returns nothing, so its whole effect is on module-level state. Most
    ''' blocks below are independent, but the order noted at individual steps (raw before cal,
    ''' zeroing before a single override, axes before labels) must be kept when moving code around.
    ''' </summary>
    Public Sub InitData()
        Dim i, j As Integer
        ' x carries the ignition offset from one rpm row to the next and must start at zero before
        ' that loop; y receives the bytes of a space character that are copied into part of
        ' extraArray.
        Dim x As Single
        Dim r, c As Integer
        Dim s As String
        Dim y() As Byte
        Dim k As Integer
        Dim m As Integer
        ' zCount drives the outer loops over comp, pComp, user and pwm, and k, rowCount1 and m
        ' copy it as the index used inside those loops; k also serves as an inner column counter
        ' in several nested loops, so its value is never kept between blocks.
        Dim zCount As Integer
        Dim rowCount1 As Integer
        Dim colCount1 As Integer

        Call resetTheDisplays()

        numberOfCoilsAndInjectors = -1

        '
        ' Default to running mode on start
        '
        bootLoadModeFlag = False

        '
        ' This variable is used to prevent erasing any pop windows
        '
        OverridePaintFlag = False

        '
        ' This fun is used to control access to read and write engine data
        '
        dataChangedFlag = False

        '
        ' No help file defined or found at startup
        '
        useHelpFileFlag = False


        '
        ' No TCP/IP port assigned 
        '
        myIpPort = 0


        passwordValidFlag = True


        '
        ' Assign values to fuel array
        '

        For r = 0 To UBound(lambdaArray, 1)
            ' Both bounds come from UBound, so the loop follows whatever size lambdaArray was
            ' declared with; it is not redimensioned here, and every cell in both dimensions ends
            ' at -1.0.
            For c = 0 To UBound(lambdaArray, 2)
                lambdaArray(r, c) = -1.0
            Next
        Next


        '
        ' Make some assignments so we need only refer to arrayData when hooking up the display array
        '

        arrayData.fuel.format = "F2"
        ' These are .NET numeric format strings: F2 shows two decimals and F1 one, so a value of
        ' 12.345 displays as 12.35 with F2 and 12.3 with F1.
        arrayData.ignition.format = "F1"
        arrayData.desiredLambda.format = "F2"


        '
        ' Set dimensions for various constants
        '
        arrayData.rpmPoints = 24
        ' ReDim(n) creates indices 0 to n, so these two values give 25 rpm rows (0..24) and 26
        ' load columns (0..25) in every table below. The rpm axis, load axis, fuelAngleArray and
        ' the table-filling loops all take their bounds from these two fields, so changing them
        ' here resizes all of them together.
        arrayData.loadPoints = 25

        '
        ' Init the display arrays
        '
        ReDim arrayData.fuelSwapped(arrayData.rpmPoints, arrayData.loadPoints)
        ' Each table has a Swapped array of the same shape alongside its raw data; in this routine
        ' the fuel, ignition and desired-lambda Swapped arrays receive the same values as their
        ' raw counterparts. lambdaCorrectionArray, lambdaCorrectionSwapped and
        ' lambdaCorrectionFlagArray get no explicit values, so they keep the defaults ReDim gives
        ' them.
        ReDim arrayData.ignitionSwapped(arrayData.rpmPoints, arrayData.loadPoints)
        ReDim arrayData.desiredLambdaSwapped(arrayData.rpmPoints, arrayData.loadPoints)
        ReDim arrayData.lambdaCorrectionArray(arrayData.rpmPoints, arrayData.loadPoints)
        ReDim arrayData.lambdaCorrectionSwapped(arrayData.rpmPoints, arrayData.loadPoints)
        ReDim arrayData.lambdaCorrectionFlagArray(arrayData.rpmPoints, arrayData.loadPoints)
        ReDim arrayData.lambdaCorrectionFlagSwapped(arrayData.rpmPoints, arrayData.loadPoints)

        ' raw holds ECU units and cal holds the value converted for display; the second pass
        ' further down computes cal from raw, so raw has to be filled first.
        ReDim arrayData.ignition.raw(arrayData.rpmPoints, arrayData.loadPoints)
        ReDim arrayData.ignition.cal(arrayData.rpmPoints, arrayData.loadPoints)
        ReDim arrayData.ignition.backgroundColor(arrayData.rpmPoints, arrayData.loadPoints + 1)


        ReDim arrayData.desiredLambda.raw(arrayData.rpmPoints, arrayData.loadPoints)
        ReDim arrayData.desiredLambda.cal(arrayData.rpmPoints, arrayData.loadPoints)
        ReDim arrayData.desiredLambda.backgroundColor(arrayData.rpmPoints, arrayData.loadPoints)

        ReDim arrayData.fuel.raw(arrayData.rpmPoints, arrayData.loadPoints)
        ReDim arrayData.fuel.cal(arrayData.rpmPoints, arrayData.loadPoints)
        ReDim arrayData.fuel.backgroundColor(arrayData.rpmPoints, arrayData.loadPoints)


        '
        ' These are the three array shared by ignition, fuel and lambda 
        '
        ReDim arrayData.rpmArray(arrayData.rpmPoints)
        ' rpmArray and rpmLabels are parallel arrays: label r is the formatted text of breakpoint
        ' r, both with rpmPoints + 1 entries.
        ReDim arrayData.rpmLabels(arrayData.rpmPoints)

        ReDim arrayData.loadArray(arrayData.loadPoints)
        ' loadLabels is not written by the loops here; SetupLoadLabels is called after the tables
        ' are built and the load axis is in place.
        ReDim arrayData.loadLabels(arrayData.loadPoints)

        ' Fixed sizes: 128 entries for infoStringArray and 16 each for the two password arrays,
        ' the same length as engineData.basicModePassword set later; without Preserve they start
        ' at their element type's default.
        ReDim arrayData.infoStringArray(127)
        ReDim arrayData.passwordArray(15)
        ReDim arrayData.passwordGuessArray(15)

        arrayData.infoString = ""
        arrayData.infoString = ConvertToDisplayableString(arrayData.infoString)

        '
        ' These are the defaults for internal purposes
        '
        arrayData.rpmMax = 7800.0!
        arrayData.rpmMin = 0.0!

        '
        ' Used to display the row labels in the 3d plot
        '
        arrayData.rpmFormat = "0"

        For r = 0 To arrayData.rpmPoints
            ' Breakpoints are evenly spaced from rpmMin to rpmMax: the step is (7800 - 0) / 24 =
            ' 325, so r = 0, 1, 12 and 24 give 0, 325, 3900 and 7800. rpmMin and rpmMax must be
            ' set before this loop, as they are just above.
            arrayData.rpmArray(r) = CSng(arrayData.rpmMin + (arrayData.rpmMax - arrayData.rpmMin) / arrayData.rpmPoints * r)
            ' The custom format "0" rounds to a whole number with no group separators, so the
            ' labels read 0, 325, 650 and so on up to 7800.
            arrayData.rpmLabels(r) = arrayData.rpmArray(r).ToString(arrayData.rpmFormat)
        Next


        For c = 0 To arrayData.loadPoints
            ' The load axis steps by 4 percent before conversion: c = 0, 1 and 25 give 0%, 4% and
            ' 100%. CUShort throws an OverflowException if the converted value falls outside
            ' 0..65535.
            arrayData.loadArray(c) = CUShort(PercentToEcuUnits(c * 4))
        Next

        ' Init ignition kept for backwards web compatibility
        x = 0.0#

        ' Rows 0 to 2 stay at 60; each row from 3 to 16 adds 3.6 to x before its cells are
        ' written, so row 3 holds 60 + 3.6 = 63.6, rounded to 64 by CUShort, row 4 holds 67, and
        ' row 16 holds 60 + 50.4, rounded to 110. Rows 17 to 24 keep the last x and also hold 110.
        ' Every load column in a row gets the same value.
        For r = 0 To arrayData.rpmPoints

            ' The condition is true for exactly 14 rows, 3 through 16, which sets how far the
            ' offset climbs.
            If (r > 2) And (r < 17) Then
                x = CSng(x + 3.6)
            End If

            For c = 0 To arrayData.loadPoints

                arrayData.ignition.raw(r, c) = CUShort(60 + x)
                arrayData.ignitionSwapped(r, c) = CUShort(60 + x)


            Next
        Next

        ' i starts 6 above the first column's value because it is decremented before use: column 0
        ' gets 191, column 1 gets 185, and column 25 gets 197 - 6 × 26 = 41. Every rpm row in a
        ' column shares the value, so the default fuel table varies only with load.
        i = 197
        For c = 0 To arrayData.loadPoints


            i = i - 6
            For r = 0 To arrayData.rpmPoints
                arrayData.fuel.raw(r, c) = CUShort(i)
                arrayData.fuelSwapped(r, c) = CUShort(i)

            Next
        Next


        ' Second pass over the whole table: it derives the cal values and background colours from
        ' the raw tables filled above, so it must stay after both of those loops.
        For r = 0 To arrayData.rpmPoints
            For c = 0 To arrayData.loadPoints

                ' CByte narrows the raw value to a byte before conversion. The defaults top out at
                ' 191 for fuel and 110 for ignition, so they fit; a raw default above 255 would
                ' make CByte throw an OverflowException here.
                arrayData.fuel.cal(r, c) = EcuUnitsToFuelTime(CByte(arrayData.fuel.raw(r, c)))
                arrayData.fuel.backgroundColor(r, c) = Color.Aquamarine

                arrayData.ignition.cal(r, c) = EcuUnitsToIgnitionAngle(CByte(arrayData.ignition.raw(r, c)))
                arrayData.ignition.backgroundColor(r, c) = Color.Aquamarine

                ' Desired lambda is built the other way round: the calibrated value 1.0 is fixed
                ' first and the raw and Swapped entries are computed from it, so both start
                ' identical in every cell.
                arrayData.desiredLambda.cal(r, c) = 1.0#
                arrayData.desiredLambda.raw(r, c) = LambdaByteToEcuUnits(arrayData.desiredLambda.cal(r, c))
                arrayData.desiredLambdaSwapped(r, c) = arrayData.desiredLambda.raw(r, c)
                arrayData.desiredLambda.backgroundColor(r, c) = Color.Aquamarine

                '
                ' The following don't come from the pe unit. They are allowed to be edited
                '

                arrayData.lambdaCorrectionFlagSwapped(r, c) = 0
            Next
        Next

        ' Called only after loadArray has been filled, since the labels are produced once the load
        ' axis exists.
        Call SetupLoadLabels()


        ' Five foreground and background colour pairs follow, for labels, normal data, errors,
        ' warnings and info text; each pair is set together so text stays readable against its
        ' background.
        foreColorLabel = Color.Yellow
        backColorLabel = Color.DodgerBlue

        foreColorData = Color.White
        backColorData = Color.Blue

        foreColorDataError = Color.White
        backColorDataError = Color.Red

        foreColorDataWarning = Color.Black
        backColorDataWarning = Color.Yellow

        foreColorDataInfo = Color.White
        backColorDataInfo = Color.Black


        ' Seven entries, indices 0..6, the same count used for digitalInputFrequency here and for
        ' engineData.digitalInputType, digitalInputFixedAdvance and digitalInputName further down.
        ReDim realTimeData.digitalInput(6)

        ' Each gauge descriptor holds a byte width, unit text, label, format and a grid placement:
        ' cell.rowLabel and colLabel place the caption, rowData and colData place the value. In
        ' each descriptor given a cell, the value sits in the same row one column to the right,
        ' for example the RPM caption at row 0 column 0 and its value at row 0 column 1.
        realTimeData.rpm.numBytes = 2
        realTimeData.rpm.unit = ""
        realTimeData.rpm.label = "RPM"
        realTimeData.rpm.format = "0"
        realTimeData.rpm.raw = 0.0!
        realTimeData.rpm.cal = 0.0!
        realTimeData.rpm.cell.rowLabel = 0
        realTimeData.rpm.cell.colLabel = 0
        realTimeData.rpm.cell.rowData = 0
        realTimeData.rpm.cell.colData = 1


        realTimeData.ignition.numBytes = 1
        realTimeData.ignition.unit = myDegChar
        realTimeData.ignition.label = "Ignition"
        ' The "0.0" custom format always shows one decimal place, while "F0" used below for
        ' temperatures rounds to a whole number.
        realTimeData.ignition.format = "0.0"
        realTimeData.ignition.raw = 0.0!
        realTimeData.ignition.cal = 0.0!
        realTimeData.ignition.cell.rowLabel = 1
        realTimeData.ignition.cell.colLabel = 0
        realTimeData.ignition.cell.rowData = 1
        realTimeData.ignition.cell.colData = 1


        realTimeData.fuel.numBytes = 1
        realTimeData.fuel.unit = UNIT_TIME_MSEC
        realTimeData.fuel.label = "Fuel"
        realTimeData.fuel.format = "0.00"
        realTimeData.fuel.raw = 100.0!
        realTimeData.fuel.cal = 0.0!
        realTimeData.fuel.cell.rowLabel = 0
        realTimeData.fuel.cell.colLabel = 2
        realTimeData.fuel.cell.rowData = 0
        realTimeData.fuel.cell.colData = 3


        ' "%"
        realTimeData.duty.numBytes = 1
        realTimeData.duty.unit = UNIT_PECENT
        realTimeData.duty.label = "Duty"
        realTimeData.duty.format = "F1"
        realTimeData.duty.raw = 100.0!
        realTimeData.duty.cal = 80
        realTimeData.duty.cell.rowLabel = 1
        realTimeData.duty.cell.colLabel = 2
        realTimeData.duty.cell.rowData = 1
        realTimeData.duty.cell.colData = 3

        ' "% .0 to 6.5"
        realTimeData.tps.numBytes = 1
        realTimeData.tps.unit = UNIT_PECENT
        realTimeData.tps.label = "TPS"
        realTimeData.tps.format = "0.0"
        realTimeData.tps.raw = 100.0!
        realTimeData.tps.cal = 100.0!
        realTimeData.tps.cell.rowLabel = 0
        realTimeData.tps.cell.colLabel = 4
        realTimeData.tps.cell.rowData = 0
        realTimeData.tps.cell.colData = 5

        realTimeData.barometer.numBytes = 1
        realTimeData.barometer.unit = " psi"
        realTimeData.barometer.label = "Barometer"
        realTimeData.barometer.format = "F1"
        realTimeData.barometer.raw = 100.0!
        realTimeData.barometer.cal = 0.0!
        realTimeData.barometer.cell.rowLabel = 1
        realTimeData.barometer.cell.colLabel = 8
        realTimeData.barometer.cell.rowData = 1
        realTimeData.barometer.cell.colData = 9

        realTimeData.map.numBytes = 1
        realTimeData.map.unit = " psi"
        realTimeData.map.label = "MAP"
        realTimeData.map.format = "0.0"
        realTimeData.map.raw = 100.0!
        realTimeData.map.cal = 0.0!
        realTimeData.map.cell.rowLabel = 1
        realTimeData.map.cell.colLabel = 4
        realTimeData.map.cell.rowData = 1
        realTimeData.map.cell.colData = 5

        ' mafLoad receives a width, unit, label, format and values but no cell placement in this
        ' routine.
        realTimeData.mafLoad.numBytes = 1
        realTimeData.mafLoad.unit = " g/rev"
        realTimeData.mafLoad.label = "MAF"
        realTimeData.mafLoad.format = "0.0"
        realTimeData.mafLoad.raw = 100.0!
        realTimeData.mafLoad.cal = 0.0!

        realTimeData.air.numBytes = 2
        ' Air and coolant share the same unit text, a space, myDegChar and F joined together, so
        ' the unit follows the number with a gap.
        realTimeData.air.unit = " " & myDegChar & "F"
        realTimeData.air.label = "Air"
        realTimeData.air.format = "F0"
        realTimeData.air.raw = 100.0!
        realTimeData.air.cal = 0.0!
        realTimeData.air.cell.rowLabel = 0
        realTimeData.air.cell.colLabel = 6
        realTimeData.air.cell.rowData = 0
        realTimeData.air.cell.colData = 7

        realTimeData.water.numBytes = 1
        realTimeData.water.unit = " " & myDegChar & "F"
        realTimeData.water.label = "Coolant"
        realTimeData.water.format = "F0"
        realTimeData.water.raw = 100.0!
        realTimeData.water.cal = 0.0!
        realTimeData.water.cell.rowLabel = 1
        realTimeData.water.cell.colLabel = 6
        realTimeData.water.cell.rowData = 1
        realTimeData.water.cell.colData = 7


        realTimeData.battery.unit = " V"
        realTimeData.battery.label = "Battery"
        realTimeData.battery.format = "F1"
        realTimeData.battery.raw = 100.0!
        realTimeData.battery.cal = 14.5!
        realTimeData.battery.cell.rowLabel = 0
        realTimeData.battery.cell.colLabel = 8
        realTimeData.battery.cell.rowData = 0
        realTimeData.battery.cell.colData = 9

        realTimeData.lambda1.unit = " "
        realTimeData.lambda1.label = "Lambda #1"
        realTimeData.lambda1.format = "F2"
        ' Must be non zero to avoid infinity exception in ecatest window use for now until we get it fixed
        realTimeData.lambda1.cal = 1.0
        realTimeData.lambda1.cell.rowLabel = 0
        realTimeData.lambda1.cell.colLabel = 10
        realTimeData.lambda1.cell.rowData = 0
        realTimeData.lambda1.cell.colData = 11

        realTimeData.lambda2.unit = " "
        realTimeData.lambda2.label = "Lambda #2"
        realTimeData.lambda2.format = "F2"
        ' Must be non zero to avoid infinity exception in ecatest window use for now until we get it fixed  
        realTimeData.lambda2.cal = 1.0
        realTimeData.lambda2.cell.rowLabel = 0
        realTimeData.lambda2.cell.colLabel = 10
        realTimeData.lambda2.cell.rowData = 0
        realTimeData.lambda2.cell.colData = 11

        realTimeData.lambdaControlDesiredLambda.unit = " "
        realTimeData.lambdaControlDesiredLambda.label = "Desired"
        realTimeData.lambdaControlDesiredLambda.format = "F2"
        realTimeData.lambdaControlDesiredLambda.cal = 1.0
        realTimeData.lambdaControlDesiredLambda.cell.rowLabel = 1
        realTimeData.lambdaControlDesiredLambda.cell.colLabel = 10
        realTimeData.lambdaControlDesiredLambda.cell.rowData = 1
        realTimeData.lambdaControlDesiredLambda.cell.colData = 11

        realTimeData.extra.unit = ""
        realTimeData.extra.label = ""
        realTimeData.extra.format = "F2"
        realTimeData.extra.cal = 1.0
        realTimeData.extra.cell.rowLabel = 1
        realTimeData.extra.cell.colLabel = 10
        realTimeData.extra.cell.rowData = 1
        realTimeData.extra.cell.colData = 11


        ' Eight user analog entries, indices 0..7; the same count of eight recurs for the analog
        ' channel and user arrays in engineData.
        ReDim realTimeData.userAnalog(7)



        ReDim realTimeData.digitalInputFrequency(6)

        ' The bound is taken from the array itself, so the loop follows the ReDim on the line
        ' above if that size changes.
        For r = 0 To UBound(realTimeData.digitalInputFrequency)
            realTimeData.digitalInputFrequency(r).cal = 0.0
        Next


        ' The per-channel PWM arrays use eight entries, 0..7, matching the eight engineData.pwm
        ' channels set up near the end; pwmXindex and pwmYindex add a second dimension of two per
        ' channel.
        ReDim realTimeData.pwmCtrlMeasured(7)
        ReDim realTimeData.pwmCtrlDesired(7)
        ReDim realTimeData.pwmCtrlError(7)
        ReDim realTimeData.pwmXindex(7, 1)
        ReDim realTimeData.pwmYindex(7, 1)
        ReDim realTimeData.pwmDuty(7)
        ReDim realTimeData.pwmState(7)
        ReDim realTimeData.pwmTime(7)
        ReDim realTimeData.pwmFeedForward(7)

        ReDim realTimeData.UIextraD(7)
        ReDim realTimeData.SIextraD(7)

        ' dataExpander is not redimensioned here, so its length comes from its declaration. Each
        ' entry is first given an 8-byte name array and two 4-byte arrays, 4 bytes being the size
        ' of a Single, before the conversion calls below assign their own results.
        For j = 0 To UBound(dataExpander)
            k = j
            ReDim dataExpander(k).nameArray(7)
            ReDim dataExpander(k).offsetArray(3)
            ReDim dataExpander(k).scaleArray(3)

            ' j + 1 makes the names start at DE #1 rather than DE #0; the text is passed through
            ' pad with a length of 8 before being converted to bytes.
            dataExpander(k).nameString = "DE #" & j + 1
            dataExpander(k).nameString = pad(dataExpander(k).nameString, 8)
            ' Each value is kept twice, as text or Single and as a byte array; the value is set
            ' first and the byte form is derived from it, so any later change to one needs the
            ' other reconverted to stay in step.
            dataExpander(k).nameArray = StringToByteArray(dataExpander(k).nameString)

            dataExpander(k).scaleValue = 1.0!
            dataExpander(k).scaleArray = SingleToByteArray(dataExpander(k).scaleValue)

            dataExpander(k).offsetValue = 0.0!
            dataExpander(k).offsetArray = SingleToByteArray(dataExpander(k).offsetValue)

        Next

        ' Four compensation arrays of eight entries each; nothing is written into them here, so
        ' they start at their element defaults.
        ReDim compFactors.userFuelComp(7)

        ReDim compFactors.userIgnitionComp(7)

        ReDim compFactors.cylinderCompFuel(7)

        ReDim compFactors.cylinderCompIgnition(7)

        '
        ' Init the engine data structure
        '

        ReDim engineData.basicModePassword(15)
        engineData.systemTempType = 0
        engineData.systemPressureType = 0
        engineData.systemDistanceType = 0
        engineData.loadType = LOAD_TYPE_TPS
        engineData.numberOfTachPulsesType = 1
        engineData.tachDutyFlag = 0

        engineData.numberOfCylindersType = 3
        engineData.mapSensorType = MAP_SENSOR_TYPE_1_ATM
        ' Bounds and limits are passed in engineering units and converted on the way in, so
        ' changing one of these defaults means editing the literal inside the call, not the stored
        ' number.
        engineData.mapSensorLowerBounds = PressureToEcuUnits(1.0!)
        engineData.mapSensorUpperBounds = PressureToEcuUnits(18.0!)
        engineData.minOpenTime = CByte(140)
        engineData.fuelPumpPrimeTime = TimeToEcuUnits(6.0!)

        engineData.ignitionAngleMax = AngleToEcuUnits(100.0!)
        engineData.ignitionAngleMin = AngleToEcuUnits(-20.0!)

        engineData.barometerType = 0
        engineData.barometerChannel = 0
        engineData.barometerLatch = 0
        engineData.barometerLowerBounds = PressureToEcuUnits(10.0!)
        engineData.barometerUpperBounds = PressureToEcuUnits(16.0!)
        engineData.barometerRpmMax = 1000
        engineData.barometerLoadMax = PercentToEcuUnits(5.0!)
        engineData.barometerDelayTime = TimeToEcuUnits(10.0!)

        engineData.tpsSensorType = 1
        ' Every VoltsToEcuUnits call in this routine passes 5.0 as its second argument; the TPS
        ' sensor window is 0.5 to 4.44 and its bounds span 0 to 5.
        engineData.tpsSensorMinVolts = VoltsToEcuUnits(0.5!, 5.0!)
        engineData.tpsSensorMaxVolts = VoltsToEcuUnits(4.44!, 5.0!)
        engineData.tpsSensorLowerBounds = VoltsToEcuUnits(0.0!, 5.0!)
        engineData.tpsSensorUpperBounds = VoltsToEcuUnits(5.0!, 5.0!)


        engineData.airTempSensorChannel = 1
        engineData.airTempSensorType = 2
        engineData.airTempLowerBounds = TemperatureToEcuUnits(-30.0!)
        engineData.airTempUpperBounds = TemperatureToEcuUnits(250.0!)
        engineData.airTempAnalogCal1 = TemperatureToEcuUnits(266.0!)
        engineData.airTempAnalogCal2 = TemperatureToEcuUnits(2012.0!)


        engineData.waterTempSensorChannel = 1
        engineData.waterTempSensorType = 2
        engineData.waterTempLowerBounds = TemperatureToEcuUnits(-30.0!)
        engineData.waterTempUpperBounds = TemperatureToEcuUnits(250.0!)
        engineData.waterTempAnalogCal1 = TemperatureToEcuUnits(266.0!)
        engineData.waterTempAnalogCal2 = TemperatureToEcuUnits(2012.0!)

        engineData.user1TempEnable = 0
        engineData.user2TempEnable = 0

        engineData.user1TempSensorType = 0
        engineData.user2TempSensorType = 0

        engineData.triggerReferenceAngle = AngleToEcuUnits(0.0!)


        engineData.triggerSensorType = 0
        engineData.triggerWheelType = CRANK_WHEEL_TYPE_12_0
        engineData.missingToothSensitivityType = MISSING_TOOTH_SENSITIVITY_NORMAL
        engineData.triggerPeakType = 0
        engineData.triggerPolarityType = 0

        engineData.syncTooth = 1
        engineData.syncSensorType = 1
        engineData.syncPulsesType = 0
        engineData.syncPeakType = 0
        engineData.syncPolarityType = 0

        engineData.peakCurrent = CurrentToEcuUnits(4.0!)
        engineData.holdCurrent = CurrentToEcuUnits(1.0!)

        engineData.peakAndHoldEnable = 0
        ' All three peak-and-hold arrays are filled in one loop bounded by peakAndHoldDuty, so
        ' they must keep the same length of eight.
        ReDim engineData.peakAndHoldDelay(7)
        ReDim engineData.peakAndHoldDuty(7)
        ReDim engineData.peakAndHoldFlyback(7)
        For r = 0 To UBound(engineData.peakAndHoldDuty)
            engineData.peakAndHoldDelay(r) = CUShort(100)
            engineData.peakAndHoldDuty(r) = CUShort(193)
            engineData.peakAndHoldFlyback(r) = CUShort(41)

        Next

        engineData.engineType = 0

        engineData.modelConfig = 0

        engineData.stagedEnable = 0
        engineData.stagedLoadIndex = 0
        engineData.stagedRpmIndex = 0

        engineData.everyOtherRevOpenTimeEnable = 0
        engineData.everOtherRevOpenTime = TimeToEcuUnits(2.0#)

        engineData.openTimeRangeType = 1

        engineData.injectionType = FUEL_SYSTEM_TYPE_SEQUENTIAL
        engineData.ignitionType = IGNITION_SYSTEM_TYPE_SEQUENTIAL
        engineData.smartCoilEnable = 0


        ' Five charge times falling from 4.0 to 1.2; the volt array below descends from 16 to 8 in
        ' steps of 2 and the rpm array rises from 0 to 4000 in steps of 1000, each with five
        ' entries matching one dimension of the 5 × 5 chargeTimeValueArray.
        ReDim engineData.chargeTimeArray(4)
        engineData.chargeTimeArray(0) = TimeToEcuUnits(4.0!)
        engineData.chargeTimeArray(1) = TimeToEcuUnits(3.0!)
        engineData.chargeTimeArray(2) = TimeToEcuUnits(2.0!)
        engineData.chargeTimeArray(3) = TimeToEcuUnits(1.5!)
        engineData.chargeTimeArray(4) = TimeToEcuUnits(1.2!)

        ReDim engineData.chargeTimeRpmArray(4)
        ReDim engineData.chargeTimeVoltArray(4)
        ReDim engineData.chargeTimeValueArray(4, 4)
        engineData.chargeTimeVoltArray(0) = BatteryVoltsToEcuUnits(16.0!)
        engineData.chargeTimeVoltArray(1) = BatteryVoltsToEcuUnits(14.0!)
        engineData.chargeTimeVoltArray(2) = BatteryVoltsToEcuUnits(12.0!)
        engineData.chargeTimeVoltArray(3) = BatteryVoltsToEcuUnits(10.0!)
        engineData.chargeTimeVoltArray(4) = BatteryVoltsToEcuUnits(8.0!)
        engineData.chargeTimeRpmArray(0) = 0
        engineData.chargeTimeRpmArray(1) = 1000
        engineData.chargeTimeRpmArray(2) = 2000
        engineData.chargeTimeRpmArray(3) = 3000
        engineData.chargeTimeRpmArray(4) = 4000

        ' Both bounds are hard-coded 0..4, so this loop depends on the ReDim(4, 4) above and
        ' clears every one of the 25 cells.
        For j = 0 To 4
            engineData.chargeTimeValueArray(j, 0) = CByte(0)
            engineData.chargeTimeValueArray(j, 1) = CByte(0)
            engineData.chargeTimeValueArray(j, 2) = CByte(0)
            engineData.chargeTimeValueArray(j, 3) = CByte(0)
            engineData.chargeTimeValueArray(j, 4) = CByte(0)
        Next

        engineData.primaryRevLimitRpm = 7500
        engineData.primaryRevLimitDeadband = 250

        engineData.secondaryRevLimitRpm = 8000


        engineData.primaryRevLimitType = 3
        engineData.secondaryRevLimitType = 0
        engineData.boostRevLimitType = 0
        ' CUShort requires the converted pressure to fit an unsigned 16-bit value; the same holds
        ' for the deadband on the next line.
        engineData.boostRevLimitMap = CUShort(PressureToEcuUnits(2.0!))
        engineData.boostRevLimitDeadband = CUShort(PressureToEcuUnits(0.1!))


        engineData.fuelEnable = 1
        engineData.fuelCompAirEnable = 1
        engineData.fuelCompWaterEnable = 1
        engineData.fuelCompBatteryEnable = 1
        engineData.fuelCompStartingEnable = 1
        engineData.fuelCompAccelEnable = 0
        engineData.fuelCompDecelEnable = 0


        engineData.ignitionEnable = 1
        engineData.ignitionCompAirEnable = 1
        engineData.ignitionCompWaterEnable = 1
        engineData.ignitionCompStartingEnable = 0

        ' 0 To 6 is the explicit form of ReDim(6), giving seven entries, one per digital input.
        ReDim engineData.digitalInputFuelComp(0 To 6)
        ReDim engineData.digitalInputIgnComp(0 To 6)
        engineData.digitalInputFuelCompEnable = 0
        engineData.digitalInputFuelCompFilter = 0
        engineData.digitalInputFuelCompInvertFlag = 0
        For j = 0 To 6
            ' The % suffix is VB's Integer type character, so 100% passes the integer 100 rather
            ' than a fraction; mapCompFuelArray below uses the same form.
            engineData.digitalInputFuelComp(j) = PercentToEcuUnits(100%)
        Next

        engineData.digitalInputIgnCompEnable = 0
        engineData.digitalInputIgnCompFilter = 0
        engineData.digitalInputIgnCompInvertFlag = 0
        For j = 0 To 6
            engineData.digitalInputIgnComp(j) = AngleToEcuUnits(0.0!)
        Next


        ' userInput gets eight entries and userOutput nine; the two wheel-speed arrays get three
        ' each.
        ReDim realTimeData.userInput(0 To 7)
        ReDim realTimeData.userOutput(0 To 8)
        ReDim realTimeData.tcDrivenWheelSpeed(0 To 2)
        ReDim realTimeData.tcNonDrivenWheelSpeed(0 To 2)


        ' Four analog cut channels, each with a pair of cut points in the second dimension of
        ' analogCutPoints; the loop bound is a literal 3, tied to these ReDims.
        ReDim engineData.analogCutType(0 To 3)
        ReDim engineData.analogCutChannel(0 To 3)
        ReDim engineData.analogCutPoints(0 To 3, 1)
        For j = 0 To 3
            engineData.analogCutType(j) = 0
            engineData.analogCutChannel(j) = 0
            engineData.analogCutPoints(j, 0) = CShort(0)
            engineData.analogCutPoints(j, 1) = CShort(0)
        Next

        ReDim engineData.otherIpAddress(3)
        ' The four bytes are stored one per octet in order, while otherIpEnable = 0 leaves the
        ' feature switched off by default.
        engineData.otherIpAddress(0) = CByte(169)
        engineData.otherIpAddress(1) = CByte(254)
        engineData.otherIpAddress(2) = CByte(112)
        engineData.otherIpAddress(3) = CByte(101)
        engineData.otherIpEnable = 0

        engineData.digitalInputDirection = 0

        ReDim engineData.digitalOutputTestLightFlag(9)
        ReDim engineData.digitalOutputType(0 To 9)
        ' Twenty entries, twice the count of the ten digitalOutputType entries; all are zeroed by
        ' the loop below.
        ReDim engineData.digitalOutputValues(0 To 19)
        ReDim engineData.digitalInputType(0 To 6)
        ReDim engineData.digitalInputFixedAdvance(0 To 6)
        ReDim engineData.iacRpmBump(0 To 6)

        ' The loop clears every output type and its test-light flag, and only then is the last
        ' slot, index 9, set to the fuel pump; swapping the two steps would wipe that assignment.
        ' The flag array shares this loop's bound, so both arrays must keep ten entries.
        For j = 0 To UBound(engineData.digitalOutputType)
            engineData.digitalOutputType(j) = 0
            engineData.digitalOutputTestLightFlag(j) = 0
        Next
        engineData.digitalOutputType(UBound(engineData.digitalOutputType)) = DIGITAL_OUTPUT_TYPE_FUEL_PUMP

        For j = 0 To UBound(engineData.digitalOutputValues)
            engineData.digitalOutputValues(j) = CShort(0)
        Next

        For j = 0 To UBound(engineData.digitalInputType)
            engineData.digitalInputType(j) = 0
        Next


        For j = 0 To UBound(engineData.digitalInputFixedAdvance)
            engineData.digitalInputFixedAdvance(j) = AngleToEcuUnits(0.0!)
        Next


        ' Eight temperature-indexed entries and four load entries; iacParkArray is 4 × 8, the same
        ' two counts.
        ReDim engineData.iacTargetRpmArray(7)
        ReDim engineData.iacStartPositionArray(7)
        ReDim engineData.iacTargetPositionArray(7)
        ReDim engineData.iacLoadArray(3)
        ReDim engineData.iacTempArray(7)
        ReDim engineData.iacParkArray(3, 7)

        '
        ' Updated for new ignition compensation
        '
        ReDim engineData.iacIgnCompArray(7)
        ReDim engineData.iacIgnTargetErrorArray(7)

        engineData.iacIgnCompEnable = 0
        engineData.iacMode = IAC_MODE_MANUAL
        engineData.iacLoadType = IAC_LOAD_TYPE_TPS
        engineData.iacTempType = IAC_TEMP_TYPE_WATER

        engineData.iacRangeExtender = IAC_RANGE_ENTENDER_OFF
        engineData.iacDesiredPositionManual = 75
        engineData.iacPowerLevelType = IAC_POWER_LEVEL_ON
        engineData.iacStepRateType = IAC_STEP_RATE_100
        engineData.iacControlTime = CByte(TimeToEcuUnits(0.1!))
        engineData.iacResetHomeChannel = 0


        For j = 0 To UBound(engineData.iacLoadArray)
            ' Load breakpoints fall in 20 percent steps: 80, 60, 40 and 20 percent for j = 0..3.
            engineData.iacLoadArray(j) = PercentToEcuUnits(80 - 20 * j)
        Next

        For j = 0 To UBound(engineData.iacTempArray)
            ' For j = 0..7: temperature 20 to 160 in steps of 20, target rpm 1200 down to 850 in
            ' steps of 50, start position 40 to 110 in steps of 10, target position 50 to 134 in
            ' steps of 12, and ignition target error -175 to 175 in steps of 50. All of these
            ' share the bound of iacTempArray, so the five arrays must keep the same length.
            engineData.iacTempArray(j) = TemperatureToEcuUnits(20 + 20 * j)
            engineData.iacTargetRpmArray(j) = CShort(1200 - (50 * j))
            engineData.iacStartPositionArray(j) = CByte(40 + (j * 10))
            engineData.iacTargetPositionArray(j) = CByte(50 + (j * 12))
            engineData.iacIgnTargetErrorArray(j) = CShort(-175 + (j * 50))
        Next

        '
        ' Updated for int IacIgnCompArray() As Short, Short, Short
        '
        engineData.iacIgnCompArray(0) = AngleToEcuUnits(30.0!)
        ' Index 0 was set just above; the eight entries run 30, 20, 10, 0, 0, -10, -20 and -30
        ' degrees before conversion, one per entry of iacIgnTargetErrorArray.
        engineData.iacIgnCompArray(1) = AngleToEcuUnits(20.0!)
        engineData.iacIgnCompArray(2) = AngleToEcuUnits(10.0!)
        engineData.iacIgnCompArray(3) = AngleToEcuUnits(0.0!)
        engineData.iacIgnCompArray(4) = AngleToEcuUnits(0.0!)
        engineData.iacIgnCompArray(5) = AngleToEcuUnits(-10.0!)
        engineData.iacIgnCompArray(6) = AngleToEcuUnits(-20.0!)
        engineData.iacIgnCompArray(7) = AngleToEcuUnits(-30.0!)


        ' Init default park values
        For r = 0 To UBound(engineData.iacParkArray, 1)
            For c = 0 To UBound(engineData.iacParkArray, 2)
                ' 10 × r + c gives 0..7 in row 0 and 30..37 in row 3, so every cell starts with a
                ' distinct value; the largest, 37, fits comfortably in CByte.
                engineData.iacParkArray(r, c) = CByte(10 * r + c)
            Next
        Next


        For j = 0 To UBound(engineData.iacRpmBump)
            ' All seven entries, one per digital input, start at 100.
            engineData.iacRpmBump(j) = 100
        Next
        engineData.iacType = IAC_TYPE_NOT_USED

        engineData.iacRpmFilterType = 0
        engineData.iacStartTime = TimeToEcuUnits(1.0!)
        engineData.iacUpdateRate = TimeToEcuUnits(0.5!)
        engineData.iacUpdateRateDecrease = TimeToEcuUnits(0.5!)
        engineData.iacUpdateRateIncrease = TimeToEcuUnits(0.1!)
        engineData.iacUpdateRatePark = TimeToEcuUnits(0.1!)
        engineData.iacGainP = 1
        engineData.iacPolarity = 0
        engineData.iacRpmStart = 300
        engineData.iacIdleRpm0 = 1000
        engineData.iacIdleRpm1 = 850
        engineData.iacTpsPercent = PercentToEcuUnits(20.0!)
        engineData.iacRpmDeadBand = 100
        engineData.iacDesiredPositionMin = 0
        engineData.iacDesiredPositionMax = 100
        engineData.iacDesiredPositionStart = 50
        engineData.iacDesiredPositionPark = 10
        engineData.iacEnable = 0
        engineData.iacDisableChannel = 0
        engineData.iacDisableCondition = 0
        engineData.iacDisableValue = 0
        engineData.iacFiveWireUserOtherPortsFlag = 0
        engineData.iacAdaptiveEnable = 0
        engineData.iacAdaptiveMinTemp = TemperatureToEcuUnits(180.0!)
        engineData.iacAdaptiveMaxTemp = TemperatureToEcuUnits(200.0!)

        engineData.iacAdaptivePosition = 20

        engineData.mapCompPoints = 16
        ' Seventeen points, indices 0..16, because ReDim takes the upper bound; the MAP axis runs
        ' from 0 to 16 in whole units passed to PressureToEcuUnits, with fuel at 100 percent and
        ' ignition at 0 at every point.
        ReDim engineData.mapCompMapArray(engineData.mapCompPoints)
        ReDim engineData.mapCompFuelArray(engineData.mapCompPoints)
        ReDim engineData.mapCompIgnitionArray(engineData.mapCompPoints)
        For j = 0 To engineData.mapCompPoints
            engineData.mapCompFuelArray(j) = PercentToEcuUnits(100%)
            engineData.mapCompMapArray(j) = PressureToEcuUnits(j)
            engineData.mapCompIgnitionArray(j) = AngleToEcuUnits(0.0!)
        Next

        engineData.baroFuelCompPoints = 16
        ReDim engineData.baroFuelCompArray(engineData.baroFuelCompPoints)
        For j = 0 To engineData.baroFuelCompPoints
            ' j × 108.8 / 16 gives a step of 6.8 percent: j = 0 gives 0%, j = 8 gives 54.4% and j
            ' = 16 gives 108.8%, converted and then narrowed with CUShort.
            engineData.baroFuelCompArray(j) = CUShort(PercentToEcuUnits(j * 108.8 / 16))
        Next

        engineData.batteryFuelCompPoints = 16
        ReDim engineData.batteryFuelCompArray(engineData.batteryFuelCompPoints)
        ' Seventeen points falling from 1.66 to 0.52, written out one by one; the last three
        ' entries hold the same value, so the curve flattens at its top end.
        engineData.batteryFuelCompArray(0) = TimeToEcuUnits(1.66!)
        engineData.batteryFuelCompArray(1) = TimeToEcuUnits(1.5!)
        engineData.batteryFuelCompArray(2) = TimeToEcuUnits(1.34!)
        engineData.batteryFuelCompArray(3) = TimeToEcuUnits(1.24!)
        engineData.batteryFuelCompArray(4) = TimeToEcuUnits(1.14!)
        engineData.batteryFuelCompArray(5) = TimeToEcuUnits(1.06!)
        engineData.batteryFuelCompArray(6) = TimeToEcuUnits(0.97!)
        engineData.batteryFuelCompArray(7) = TimeToEcuUnits(0.91!)
        engineData.batteryFuelCompArray(8) = TimeToEcuUnits(0.85!)
        engineData.batteryFuelCompArray(9) = TimeToEcuUnits(0.8!)
        engineData.batteryFuelCompArray(10) = TimeToEcuUnits(0.74!)
        engineData.batteryFuelCompArray(11) = TimeToEcuUnits(0.68!)
        engineData.batteryFuelCompArray(12) = TimeToEcuUnits(0.61!)
        engineData.batteryFuelCompArray(13) = TimeToEcuUnits(0.56!)
        engineData.batteryFuelCompArray(14) = TimeToEcuUnits(0.52!)
        engineData.batteryFuelCompArray(15) = TimeToEcuUnits(0.52!)
        engineData.batteryFuelCompArray(16) = TimeToEcuUnits(0.52!)

        engineData.baroIgnCompPoints = 16
        ReDim engineData.baroIgnCompArray(engineData.baroIgnCompPoints)
        For j = 0 To engineData.baroIgnCompPoints
            engineData.baroIgnCompArray(j) = AngleToEcuUnits(0.0)
        Next

        ' Nine analog channel arrays of eight entries each; the loop further down uses a literal
        ' bound of 7, so all nine must keep upper bound 7.
        ReDim engineData.analogChannelFilter(7)
        ReDim engineData.analogChannelName(7)
        ReDim engineData.analogChannelScale(7)
        ReDim engineData.analogChannelOffset(7)
        ReDim engineData.analogChannelCalRange(7)
        ReDim engineData.analogChannelCalVoltage1(7)
        ReDim engineData.analogChannelCalVoltage2(7)
        ReDim engineData.analogChannelCalValue1(7)
        ReDim engineData.analogChannelCalValue2(7)

        ReDim engineData.digitalOutputName(9)
        For j = 0 To UBound(engineData.digitalOutputName)
            ' Names are 1-based, padded through pad with a length of 8 and converted to bytes
            ' right after, so nameString and nameArray start in agreement for each of the ten
            ' outputs.
            s = "DO # " & j + 1
            s = pad(s, 8)
            engineData.digitalOutputName(j).nameString = s
            engineData.digitalOutputName(j).nameArray = StringToByteArray(engineData.digitalOutputName(j).nameString)
        Next

        ReDim engineData.digitalInputName(6)
        For j = 0 To UBound(engineData.digitalInputName)
            ' Same pattern for the seven digital inputs: 1-based name, padded, then converted.
            s = "DI #" & j + 1
            s = pad(s, 8)
            engineData.digitalInputName(j).nameString = s
            engineData.digitalInputName(j).nameArray = StringToByteArray(engineData.digitalInputName(j).nameString)
        Next

        ReDim engineData.UIextraS(7)
        ReDim engineData.SIextraS(7)


        For j = 0 To 7
            s = "Anlg #" & j + 1
            s = pad(s, 8)
            engineData.analogChannelName(j).nameString = s

            ' Scale starts at 1 and offset at 0 for each channel, with their byte forms derived
            ' straight after so the Single and the 4-byte array hold the same value.
            engineData.analogChannelScale(j).calValue = 1.0!
            engineData.analogChannelOffset(j).calValue = 0.0!
            engineData.analogChannelScale(j).calArray = SingleToByteArray(engineData.analogChannelScale(j).calValue)
            engineData.analogChannelOffset(j).calArray = SingleToByteArray(engineData.analogChannelOffset(j).calValue)

            engineData.analogChannelName(j).nameArray = StringToByteArray(engineData.analogChannelName(j).nameString)
            engineData.analogChannelFilter(j) = 0

            ' Each channel starts with the calibration pair 0 V to 0 and 5 V to 5000, and
            ' calibration range 3.
            engineData.analogChannelCalRange(j) = 3
            engineData.analogChannelCalVoltage1(j) = VoltsToEcuUnits(0.0!, 5.0!)
            engineData.analogChannelCalVoltage2(j) = VoltsToEcuUnits(5.0!, 5.0!)
            engineData.analogChannelCalValue1(j) = CShort(0)
            engineData.analogChannelCalValue2(j) = CShort(5000)
        Next


        engineData.airTempFilterType = 0
        engineData.waterTempFilterType = 0
        engineData.mapFilterType = 0
        engineData.tpsFilterType = 0
        engineData.baroFilterType = 0
        engineData.lambda1FilterType = 0
        engineData.lambda2FilterType = 0
        engineData.mafFilterType = 0
        ' These fallback values are given in engineering units: 68 and 180 for the temperatures,
        ' 14.7 for the pressures, 0 percent for TPS and 1.0 for both lambda inputs.
        engineData.airTempSensorOutOfRangeValue = TemperatureToEcuUnits(68.0!)
        engineData.waterTempSensorOutOfRangeValue = TemperatureToEcuUnits(180.0!)
        engineData.mapSensorOutOfRangeValue = PressureToEcuUnits(14.7!)
        engineData.tpsSensorOutOfRangeValue = PercentToEcuUnits(0.0)
        engineData.barometerSensorOutOfRangeValue = PressureToEcuUnits(14.7!)
        engineData.lambda1SensorOutOfRangeValue = LambdaToEcuUnits(1.0, False)
        engineData.lambda2SensorOutOfRangeValue = LambdaToEcuUnits(1.0, False)
        engineData.mafSensorOutOfRangeValue = 0


        engineData.frequencyChannelEnable = 0

        ReDim engineData.frequencyChannelName(3)
        ReDim engineData.frequencyChannelScale(3)
        ReDim engineData.frequencyChannelFilter(3)
        ' Four frequency channels, each named 1-based and padded, with a scale of 1 whose byte
        ' form is derived right after.
        For j = 0 To 3
            s = "Freq #" & j + 1
            s = pad(s, 8)
            engineData.frequencyChannelName(j).nameString = s
            engineData.frequencyChannelScale(j).calValue = 1.0!
            engineData.frequencyChannelScale(j).calArray = SingleToByteArray(engineData.frequencyChannelScale(j).calValue)
            engineData.frequencyChannelName(j).nameArray = StringToByteArray(engineData.frequencyChannelName(j).nameString)
            engineData.frequencyChannelFilter(j) = 0
        Next

        engineData.startingFuelTempType = STARTING_TEMP_TYPE_WATER
        engineData.startingFuelRpm = 400

        ReDim engineData.startingFuelTempArray(7)
        ReDim engineData.startingFuelBeforeArray(7, 1)
        ReDim engineData.startingFuelAfterArray(7)
        ReDim engineData.startingFuelDelayArray(7)
        ReDim engineData.startingFuelDecayArray(7)
        ReDim engineData.startingFuelTimeArray(1)
        ReDim engineData.startingFuelPrimingPulseArray(7)


        For j = 0 To UBound(engineData.startingFuelTempArray)
            ' For j = 0: temperature 40, after-start 300%, delay 5.0, decay 10.0 and before-start
            ' 500%; for j = 7: 180, 160%, 3.6, 7.2 and 220%. The temperature term (j + 2) × 20
            ' keeps the axis from starting at zero.
            engineData.startingFuelTempArray(j) = TemperatureToEcuUnits((j + 2) * 20)
            engineData.startingFuelAfterArray(j) = PercentToEcuUnits(300 - j * 20)
            engineData.startingFuelDelayArray(j) = CShort(TimeToEcuUnits(5.0! - j * 0.2))
            engineData.startingFuelDecayArray(j) = CShort(TimeToEcuUnits(10.0! - j * 0.4))
            engineData.startingFuelPrimingPulseArray(j) = CUShort(0)
            engineData.startingFuelBeforeArray(j, 1) = PercentToEcuUnits(400 - j * 40 + 100)
            ' Column 0 of each row is 1000 ECU units below column 1, so it must be computed after
            ' column 1 is set on the line above.
            engineData.startingFuelBeforeArray(j, 0) = CShort(engineData.startingFuelBeforeArray(j, 1) - 1000)
        Next
        engineData.startingFuelTimeArray(0) = TimeToEcuUnits(5.0!)
        engineData.startingFuelTimeArray(1) = TimeToEcuUnits(1.0!)

        engineData.startingFuelPrimingType = PRIMING_FUEL_TYPE_FIRST_RPM
        engineData.startingIgnitionAngle = AngleToEcuUnits(10.0!)
        engineData.startingIgnitionRpm = 400
        engineData.startingIgnitionCycles = 10
        engineData.startingIgnitionFireOnToothEdgeFlag = 0

        engineData.decelFuelCompRpm = 2450
        engineData.decelFuelCompMinTpsPercent = CUShort(PercentToEcuUnits(1.0!))
        engineData.decelFuelCompRpmDelta = 250

        engineData.cylinderCompFuelEnable = 0
        engineData.cylinderCompFuelType = CYLINDER_COMP_FUEL_TYPE_RPM

        ReDim engineData.cylinderCompFuelInputArray(3)
        ReDim engineData.cylinderCompFuelValueArray(3, 7)
        For j = 0 To UBound(engineData.cylinderCompFuelInputArray)
            ' Input breakpoints are 0, 1000, 2000 and 3000, and every one of the 4 × 8 values
            ' starts at 100 percent, so the default compensation changes nothing between
            ' cylinders.
            engineData.cylinderCompFuelInputArray(j) = CShort(j * 1000)
            For k = 0 To UBound(engineData.cylinderCompFuelValueArray, 2)
                engineData.cylinderCompFuelValueArray(j, k) = PercentToEcuUnits(100!)
            Next k
        Next j

        engineData.cylinderCompIgnitionEnable = 0
        engineData.cylinderCompFuelType = CYLINDER_COMP_IGNITION_TYPE_RPM

        ReDim engineData.cylinderCompIgnitionInputArray(3)
        ReDim engineData.cylinderCompIgnitionValueArray(3, 7)
        For j = 0 To UBound(engineData.cylinderCompIgnitionInputArray)
            ' The ignition table uses the same 0..3000 input breakpoints, with every cell at an
            ' angle of 0.
            engineData.cylinderCompIgnitionInputArray(j) = CShort(j * 1000)
            For k = 0 To UBound(engineData.cylinderCompIgnitionValueArray, 2)
                engineData.cylinderCompIgnitionValueArray(j, k) = AngleToEcuUnits(0.0!)
            Next k
        Next j


        ReDim engineData.runningCounter(7)
        ' 652 entries, indices 0..651, all zeroed by the loop below before part of the range is
        ' overwritten with space characters.
        ReDim engineData.extraArray(651)
        For j = 0 To UBound(engineData.extraArray)
            engineData.extraArray(j) = 0
        Next

        ReDim engineData.dataAcqSaveList(22)

        For j = 0 To UBound(engineData.dataAcqSaveList)
            engineData.dataAcqSaveList(j) = 0
        Next
        engineData.dataAcqUpdateCountMax = 0
        engineData.dataAcqStartCondition = 0
        engineData.dataAcqStartAndOr = 0


        ' Unicode here is UTF-16 little-endian, so a single space encodes to exactly two bytes,
        ' which the loop below copies as pairs.
        y = System.Text.Encoding.Unicode.GetBytes(" ")
        ' j runs 510, 512, … 648 because the bound is 651 - 2 = 649 and the step is 2, so 70
        ' character pairs fill indices 510 to 649; indices 0 to 509 and 650 to 651 keep the zeros
        ' written above.
        For j = 510 To UBound(engineData.extraArray) - 2 Step 2
            engineData.extraArray(j) = y(0)
            engineData.extraArray(j + 1) = y(1)
        Next


        '
        ' Injector over current
        '
        ReDim engineData.injectorOverCurrentCounter(8)
        ReDim engineData.injectorOverCurrentCounterTotal(8)
        ' Counter and total arrays are zeroed together and the loop takes its bound from the first
        ' array, so each pair must keep equal length: nine entries for injectors and coils, eleven
        ' for digital outputs, two for the clipped counters.
        For j = 0 To UBound(engineData.injectorOverCurrentCounter)
            engineData.injectorOverCurrentCounter(j) = 0
            engineData.injectorOverCurrentCounterTotal(j) = 0
        Next j

        '
        ' Coil over current
        '
        ReDim engineData.coilOverCurrentCounter(8)
        ReDim engineData.coilOverCurrentCounterTotal(8)
        For j = 0 To UBound(engineData.coilOverCurrentCounter)
            engineData.coilOverCurrentCounter(j) = 0
            engineData.coilOverCurrentCounterTotal(j) = 0
        Next j


        '
        ' Digital output over current
        '
        ReDim engineData.digitalOutputOverCurrentCounter(10)
        ReDim engineData.digitalOutputOverCurrentCounterTotal(10)
        For j = 0 To UBound(engineData.digitalOutputOverCurrentCounter)
            engineData.digitalOutputOverCurrentCounter(j) = 0
            engineData.digitalOutputOverCurrentCounterTotal(j) = 0
        Next j

        '
        ' Dual input clipped
        '
        ReDim engineData.coilInjectorClippedCounter(1)
        ReDim engineData.coilInjectorClippedCounterTotal(1)
        For j = 0 To UBound(engineData.coilInjectorClippedCounter)
            engineData.coilInjectorClippedCounter(j) = 0
            engineData.coilInjectorClippedCounterTotal(j) = 0
        Next j

        ' Sized from arrayData.rpmPoints, so fuelAngleArray has one entry per rpm row of the
        ' tables, 25 by default, and follows any change to rpmPoints.
        ReDim engineData.fuelAngleArray(arrayData.rpmPoints)
        For j = 0 To UBound(engineData.fuelAngleArray)
            engineData.fuelAngleArray(j) = CShort(EcuUnitsToAngle(0))
        Next j


        '
        ' Sensor out of range counters
        '
        ReDim engineData.sensorOutOfRangeCounters(15)
        ReDim engineData.sensorOutOfRangeCountersTotal(15)
        For j = 0 To UBound(engineData.sensorOutOfRangeCounters)
            engineData.sensorOutOfRangeCounters(j) = 0
            engineData.sensorOutOfRangeCountersTotal(j) = 0
        Next j

        engineData.lambdaDisplayType = 0

        engineData.lambdaPrimaryStochRatio = 1470
        engineData.lambdaSecondaryStochRatio = 1470
        engineData.lambdaMaxLoad = PercentToEcuUnits(90.0!)
        engineData.lambdaMinLoad = PercentToEcuUnits(10.0!)
        engineData.lambdaMinRpm = 1000
        engineData.lambdaMaxRpm = 10000
        engineData.lambdaTransport = 10


        ' Four load breakpoints, 0, 25, 50 and 100 percent, paired by index with the transport
        ' values 10, 5, 2 and 2.
        ReDim engineData.lambdaTransportLoad(3)
        ReDim engineData.lambdaTransportValue(3)
        engineData.lambdaTransportValue(0) = CShort(10)
        engineData.lambdaTransportValue(1) = CShort(5)
        engineData.lambdaTransportValue(2) = CShort(2)
        engineData.lambdaTransportValue(3) = CShort(2)
        engineData.lambdaTransportLoad(0) = PercentToEcuUnits(0)
        engineData.lambdaTransportLoad(1) = PercentToEcuUnits(25)
        engineData.lambdaTransportLoad(2) = PercentToEcuUnits(50)
        engineData.lambdaTransportLoad(3) = PercentToEcuUnits(100)

        engineData.lambdaResponse = 100
        ' Sensor 1 is calibrated from 0.68 at its low end to 1.36 at its high end, and sensor 2
        ' below from 0.58 to 1.46; every LambdaToEcuUnits call in this routine passes False as its
        ' second argument.
        engineData.lambda1Cal_0V = CUShort(LambdaToEcuUnits(0.68!, False))
        engineData.lambda1Cal_5V = CUShort(LambdaToEcuUnits(1.36!, False))
        engineData.lambda1Cal_1_Lambda_Volt = VoltsToEcuUnits(0.45!, 5.0!)
        engineData.lambdaMaxStfEvents = 10
        engineData.lambdaMaxStf = PercentToEcuUnits(25.0!)
        engineData.lambdaMaxLtf = PercentToEcuUnits(25.0!)
        engineData.lambdaLtfStep = PercentToEcuUnits(1.0!)
        engineData.lambdaStfStep = PercentToEcuUnits(1.0!)
        engineData.lambdaDeadband = LambdaToEcuUnits(0.05!, False)
        engineData.lambdaMaxPosTpsRate = 40
        engineData.lambdaMaxNegTpsRate = -40

        engineData.lambdaEnableDelayTime = TimeToEcuUnits(1.0!)
        engineData.lambdaMinTemp = 120
        engineData.lambdaMinLtfTemp = 100
        engineData.lambdaStfGain = 0
        engineData.lambdaStartupDelay = TimeToEcuUnits(10.0!)
        engineData.lambdaStfDeadband = PercentToEcuUnits(5.0!)
        engineData.floodClearEnable = 0

        engineData.lambda1LowerBounds = VoltsToEcuUnits(0.3!, 5.0!)
        engineData.lambda1UpperBounds = VoltsToEcuUnits(4.7!, 5.0!)
        engineData.lambda1SensorChannel = 0
        engineData.lambda2LowerBounds = VoltsToEcuUnits(0.2!, 5.0!)
        engineData.lambda2UpperBounds = VoltsToEcuUnits(4.8!, 5.0!)
        engineData.lambda2Cal_0V = CUShort(LambdaToEcuUnits(0.58!, False))
        engineData.lambda2Cal_5V = CUShort(LambdaToEcuUnits(1.46!, False))
        engineData.lambda2Cal_1_Lambda_Volt = VoltsToEcuUnits(0.45!, 5.0!)
        engineData.lambda2SensorChannel = 0

        ' Three entries each for basic-mode fuel and ignition, all zeroed along with basic mode
        ' left disabled.
        ReDim engineData.basicModeFuelArray(2)
        ReDim engineData.basicModeIgnitionArray(2)

        engineData.basicModeEnable = 0
        engineData.basicModeRevLimitBump = 0
        engineData.basicModeFuelArray(0) = CShort(0)
        engineData.basicModeFuelArray(1) = CShort(0)
        engineData.basicModeFuelArray(2) = CShort(0)
        engineData.basicModeIgnitionArray(0) = CShort(0)
        engineData.basicModeIgnitionArray(1) = CShort(0)
        engineData.basicModeIgnitionArray(2) = CShort(0)


        engineData.fastInterruptDelayIndex = 0

        engineData.fastInterruptType = 0

        engineData.tcType = TC_TYPE_SLIP
        engineData.tcEnable = 0
        engineData.tcArmChannel = 0
        engineData.tcArmInvertFlag = 0
        engineData.tcArmValue = 0

        ReDim engineData.tcFilterType(3)
        ReDim engineData.tcChannel(3)
        ReDim engineData.tcDistance(1)
        ReDim engineData.tcPulses(1)
        ReDim engineData.tcAverageFactor(1)

        ' Only the first of the four channels is assigned TC_CHANNEL_1; the other three start off.
        engineData.tcChannel(0) = TC_CHANNEL_1
        engineData.tcChannel(1) = TC_CHANNEL_OFF
        engineData.tcChannel(2) = TC_CHANNEL_OFF
        engineData.tcChannel(3) = TC_CHANNEL_OFF

        ' Pulse count, distance and averaging factor are set identically for both entries, 12, 262
        ' and 0.
        engineData.tcPulses(0) = CByte(12)
        engineData.tcPulses(1) = CByte(12)

        engineData.tcDistance(0) = CUShort(262)
        engineData.tcDistance(1) = CUShort(262)

        engineData.tcAverageFactor(0) = CByte(0)
        engineData.tcAverageFactor(1) = CByte(0)

        engineData.tcDesiredValue = CUShort(10)

        engineData.tcMaxIgnitionReduction = CUShort(20)
        engineData.tcMaxIgnitionCutPercent = 30


        engineData.tcGainP = 1
        engineData.tcGainI = 0
        engineData.tcCutGainP = 1
        engineData.tcCutGainI = 0

        engineData.tcMinNonDrivenSpeed = CUShort(100)
        engineData.tcMinTps = PercentToEcuUnits(5)

        engineData.tcFilterType(0) = 0
        engineData.tcFilterType(1) = 0
        engineData.tcFilterType(2) = 0
        engineData.tcFilterType(3) = 0


        ReDim engineData.lcRevLimitRpmArray(7)
        ReDim engineData.lcTimeArray(7)
        ReDim engineData.lcIgnitionCompArray(7)
        ReDim engineData.alFuelCompArray(7)
        ReDim engineData.alIgnitionCompArray(7)
        ReDim engineData.alLoadArray(7)

        engineData.lcEnable = 0
        engineData.lcArmChannel = LC_CHANNEL_DIGITAL_INPUT_1
        engineData.lcStartChannel = LC_CHANNEL_DIGITAL_INPUT_2
        engineData.lcArmInvertFlag = 0
        engineData.lcArmValue = 0
        engineData.lcStartInvertFlag = 0
        engineData.lcStartValue = 0
        engineData.lcRevLimitRpmDeadBand = 250

        For j = 0 To UBound(engineData.lcRevLimitRpmArray)
            ' For j = 0..7 the rev limit rises from 1000 to 1700 in steps of 100 and the time from
            ' 0 to 700 in steps of 100, while the compensations stay neutral.
            engineData.lcRevLimitRpmArray(j) = CShort((1000 + (j * 100)))
            engineData.lcTimeArray(j) = CShort((100 * j))
            engineData.lcIgnitionCompArray(j) = AngleToEcuUnits(0.0!)
            engineData.alFuelCompArray(j) = PercentToEcuUnits(100.0!)
            engineData.alIgnitionCompArray(j) = AngleToEcuUnits(0.0!)
            ' j × 12.5 spaces the eight load breakpoints evenly from 0 to 87.5 percent.
            engineData.alLoadArray(j) = PercentToEcuUnits((j * 12.5))
        Next

        engineData.alTempType = AL_TEMP_TYPE_WATER

        engineData.alRevLimitRpmDeadBand = 200
        engineData.alRevLimitRpm = 4000

        engineData.slEnable = 0
        engineData.slArmChannel = SL_CHANNEL_DIGITAL_INPUT_5
        engineData.slChannel = SL_CHANNEL_1
        engineData.slMaxSpeed = 440
        engineData.slDeadBand = 29
        engineData.slDistance = 262
        engineData.slPulses = 12
        engineData.slFilterType = 3
        engineData.slType = 0
        engineData.slIgnitionAngle = 0


        ReDim engineData.etcSensorChannel(3)
        ReDim engineData.etcSensorHighRange(3)
        ReDim engineData.etcSensorLowRange(3)
        ReDim engineData.etcSensor0Percent(3)
        ReDim engineData.etcSensor100Percent(3)
        ReDim engineData.etcPpsToDesiredTpsArray(10)

        For j = 0 To UBound(engineData.etcPpsToDesiredTpsArray)
            ' Eleven entries, 0 to 100 percent in steps of 10, so the default pedal-to-throttle
            ' mapping is one to one.
            engineData.etcPpsToDesiredTpsArray(j) = PercentToEcuUnits(j * 10)
        Next

        engineData.etcEnable = 0
        engineData.etcSensorChannel(0) = 0
        engineData.etcSensorChannel(1) = ETC_SENSOR_CHANNEL_ANALOG_1
        engineData.etcSensorChannel(2) = ETC_SENSOR_CHANNEL_ANALOG_2
        engineData.etcSensorChannel(3) = ETC_SENSOR_CHANNEL_ANALOG_3

        engineData.etcSensorHighRange(0) = VoltsToEcuUnits(4.81!, 5.0!)
        engineData.etcSensorHighRange(1) = VoltsToEcuUnits(4.82!, 5.0!)
        engineData.etcSensorHighRange(2) = VoltsToEcuUnits(4.83!, 5.0!)
        engineData.etcSensorHighRange(3) = VoltsToEcuUnits(4.84!, 5.0!)

        engineData.etcSensorLowRange(0) = VoltsToEcuUnits(0.21!, 5.0!)
        engineData.etcSensorLowRange(1) = VoltsToEcuUnits(0.22!, 5.0!)
        engineData.etcSensorLowRange(2) = VoltsToEcuUnits(0.23!, 5.0!)
        engineData.etcSensorLowRange(3) = VoltsToEcuUnits(0.24!, 5.0!)

        engineData.etcSensor100Percent(0) = VoltsToEcuUnits(4.0!, 5.0!)
        ' The 0 and 100 percent voltages run upward for entries 0 and 2 (0.5 to 4.0 and 0.6 to
        ' 4.1) and downward for entries 1 and 3 (4.5 to 1.0 and 4.6 to 1.1), so paired sensors
        ' move in opposite directions.
        engineData.etcSensor100Percent(1) = VoltsToEcuUnits(1.0!, 5.0!)
        engineData.etcSensor100Percent(2) = VoltsToEcuUnits(4.1!, 5.0!)
        engineData.etcSensor100Percent(3) = VoltsToEcuUnits(1.1!, 5.0!)

        engineData.etcSensor0Percent(0) = VoltsToEcuUnits(0.5!, 5.0!)
        engineData.etcSensor0Percent(1) = VoltsToEcuUnits(4.5!, 5.0!)
        engineData.etcSensor0Percent(2) = VoltsToEcuUnits(0.6!, 5.0!)
        engineData.etcSensor0Percent(3) = VoltsToEcuUnits(4.6!, 5.0!)

        engineData.etcMode = ETC_MODE_MANUAL
        engineData.etcPwmChannel = ETC_PWM_CHANNEL_NOT_DEFINED
        engineData.etcDirectionChannel = ETC_PWM_CHANNEL_NOT_DEFINED
        engineData.etcManualDirection = 0
        engineData.etcManualValue = 0
        engineData.etcDriverStatusChannel = ETC_DRIVER_STATUS_CHANNEL_NOT_DEFINED
        engineData.etcGainP = 1
        engineData.etcGainI = 0
        engineData.etcGainD = 0
        engineData.etcTpsHomePercent = CByte(0)

        engineData.pulse2syncChannel = 0
        engineData.pulse2SyncDelta = VoltsToEcuUnits(4.0!, 5.0!)
        engineData.pulse2SyncPercent = CUShort(PercentToEcuUnits(2.0))
        engineData.pulse2SyncRpm = 1000

        engineData.run2SyncEnable = 0
        engineData.random2SyncEnable = 0

        ReDim engineData.accelBaseArray(7)
        ReDim engineData.accelRateArray(7)
        ReDim engineData.decelBaseArray(7)
        ReDim engineData.decelRateArray(7)
        ReDim engineData.accelTimeArray(7)
        ReDim engineData.decelTimeArray(7)
        ReDim engineData.accelTimeRpmArray(7)
        ReDim engineData.accelLoadCompArray(7)
        ReDim engineData.decelLoadCompArray(7)
        ReDim engineData.accelLoadArray(7)
        ReDim engineData.accelTempCompArray(7)
        ReDim engineData.decelTempCompArray(7)
        ReDim engineData.accelTempArray(7)
        ReDim engineData.accelRpmCompArray(7)
        ReDim engineData.decelRpmCompArray(7)
        ReDim engineData.accelRpmArray(7)

        engineData.accelType = ACCEL_TYPE_TPS
        engineData.accelTempType = ACCEL_TEMP_TYPE_WATER
        engineData.accelFilterType = 0
        engineData.accelMinLoad = PercentToEcuUnits(2.0!)


        For j = 0 To 7

            engineData.accelBaseArray(j) = PercentToEcuUnits(100.0!)
            ' Accel rates rise from 30 to 1010 in steps of 140 and decel rates on the next lines
            ' run from -1010 to -30, mirroring them; the time, rpm, load and temperature axes are
            ' j, j × 500, j × 10 and j × 20.
            engineData.accelRateArray(j) = CShort(30 + j * 140)
            engineData.decelBaseArray(j) = PercentToEcuUnits(100.0!)
            engineData.decelRateArray(j) = CShort(-1010 + j * 140)
            engineData.accelTimeArray(j) = CShort(TimeToEcuUnits(j))
            engineData.decelTimeArray(j) = CShort(TimeToEcuUnits(j))
            engineData.accelTimeRpmArray(j) = CShort(j * 500)
            engineData.accelLoadArray(j) = CShort(PercentToEcuUnits(j * 10))
            engineData.accelLoadCompArray(j) = PercentToEcuUnits(100.0!)
            engineData.decelLoadCompArray(j) = PercentToEcuUnits(100.0!)
            engineData.accelTempArray(j) = CShort(TemperatureToEcuUnits(j * 20))
            engineData.accelTempCompArray(j) = PercentToEcuUnits(100.0!)
            engineData.decelTempCompArray(j) = PercentToEcuUnits(100.0!)
            engineData.accelRpmArray(j) = CShort(j * 500)
            engineData.accelRpmCompArray(j) = PercentToEcuUnits(100.0!)
            engineData.decelRpmCompArray(j) = PercentToEcuUnits(100.0!)

        Next j


        ReDim engineData.canBusChannelList(5)
        ReDim engineData.canBusChannelMapping(7)

        engineData.canBusChannelList(0) = 0
        engineData.canBusChannelList(1) = 0
        engineData.canBusChannelList(2) = 0
        engineData.canBusChannelList(3) = 0
        engineData.canBusChannelList(4) = 0
        engineData.canBusRate = CAN_BUS_RATE_OFF

        engineData.canBusChannelMapping(0) = 0
        engineData.canBusChannelMapping(1) = 0
        engineData.canBusChannelMapping(2) = 0
        engineData.canBusChannelMapping(3) = 0
        engineData.canBusChannelMapping(4) = 0
        engineData.canBusChannelMapping(5) = 0
        engineData.canBusChannelMapping(6) = 0
        engineData.canBusChannelMapping(7) = 0


        ReDim engineData.cylinderOrder(3)
        ReDim engineData.cylinderTooth(7)
        ReDim engineData.cylinderOffsetAngle(7)

        For j = 0 To 7
            engineData.cylinderOffsetAngle(j) = 0
            engineData.cylinderTooth(j) = 0

        Next

        ' The loop above zeroes all eight teeth first, so these four assignments must come after
        ' it; the values 15, 21, 3 and 9 are 6 apart and the remaining four entries stay 0.
        engineData.cylinderTooth(0) = 15
        engineData.cylinderTooth(1) = 21
        engineData.cylinderTooth(2) = 3
        engineData.cylinderTooth(3) = 9


        ReDim engineData.tempSensorResistance(3, 2)

        ReDim engineData.comp(3)

        For zCount = 0 To UBound(engineData.comp)

            k = zCount
            ReDim engineData.comp(k).array(3, 7)

            ReDim engineData.comp(k).loadArray(3)

            ReDim engineData.comp(k).tempArray(7)

            For j = 0 To UBound(engineData.comp(k).tempArray)
                ' The temperature axis runs -40 to 240 in steps of 40 across the eight entries,
                ' and the load axis below falls 80, 60, 40 and 20 percent.
                engineData.comp(k).tempArray(j) = CShort(TemperatureToEcuUnits(-40 + j * 40))
            Next

            For j = 0 To UBound(engineData.comp(k).loadArray)
                engineData.comp(k).loadArray(j) = CShort(PercentToEcuUnits(80 - 20 * j))
            Next

            For j = 0 To UBound(engineData.comp(k).array, 1)
                For c = 0 To UBound(engineData.comp(k).array, 2)

                    ' Table 0 gets a falling set of 125 down to 77 percent across its eight
                    ' columns, table 1 gets 160 down to 100 percent, and tables 2 and 3 get an
                    ' angle of 0 in every cell; within a table each of the four rows receives the
                    ' same column values.
                    Select Case zCount
                        Case 0
                            Select Case c
                                Case 0
                                    engineData.comp(k).array(j, c) = CShort(PercentToEcuUnits(125.0!))
                                Case 1
                                    engineData.comp(k).array(j, c) = CShort(PercentToEcuUnits(116.0!))
                                Case 2
                                    engineData.comp(k).array(j, c) = CShort(PercentToEcuUnits(108.0!))
                                Case 3
                                    engineData.comp(k).array(j, c) = CShort(PercentToEcuUnits(100.0!))
                                Case 4
                                    engineData.comp(k).array(j, c) = CShort(PercentToEcuUnits(93.1!))
                                Case 5
                                    engineData.comp(k).array(j, c) = CShort(PercentToEcuUnits(86.8!))
                                Case 6
                                    engineData.comp(k).array(j, c) = CShort(PercentToEcuUnits(81.0!))
                                Case 7
                                    engineData.comp(k).array(j, c) = CShort(PercentToEcuUnits(77.0!))
                            End Select
                        Case 1

                            Select Case c
                                Case 0
                                    engineData.comp(k).array(j, c) = CShort(PercentToEcuUnits(160.0!))
                                Case 1
                                    engineData.comp(k).array(j, c) = CShort(PercentToEcuUnits(150.0!))
                                Case 2
                                    engineData.comp(k).array(j, c) = CShort(PercentToEcuUnits(140.0!))
                                Case 3
                                    engineData.comp(k).array(j, c) = CShort(PercentToEcuUnits(130.0!))
                                Case 4
                                    engineData.comp(k).array(j, c) = CShort(PercentToEcuUnits(120.0!))
                                Case 5
                                    engineData.comp(k).array(j, c) = CShort(PercentToEcuUnits(110.0!))
                                Case 6
                                    engineData.comp(k).array(j, c) = CShort(PercentToEcuUnits(100.0!))
                                Case 7
                                    engineData.comp(k).array(j, c) = CShort(PercentToEcuUnits(100.0!))
                            End Select
                        Case Else
                            engineData.comp(k).array(j, c) = CShort(AngleToEcuUnits(0.0!))
                    End Select

                Next
            Next
        Next


        ReDim engineData.pComp(1)

        For zCount = 0 To UBound(engineData.pComp)
            rowCount1 = zCount
            ReDim engineData.pComp(rowCount1).array(3, 7)

            ReDim engineData.pComp(rowCount1).pressureArray(7)
            ReDim engineData.pComp(rowCount1).tpsArray(3)

            For j = 0 To UBound(engineData.pComp(rowCount1).array, 1)
                For k = 0 To UBound(engineData.pComp(rowCount1).array, 2)
                    ' All 4 × 8 cells start at 100 percent in both pressure compensation tables.
                    engineData.pComp(rowCount1).array(j, k) = PercentToEcuUnits(100)
                Next
            Next

            For j = 0 To UBound(engineData.pComp(rowCount1).pressureArray)
                ' The pressure axis runs 0, 2, 4 … 14 and the TPS axis below falls 100, 75, 50 and
                ' 25 percent.
                engineData.pComp(rowCount1).pressureArray(j) = PressureToEcuUnits(CInt(2 * j))
            Next

            For j = 0 To UBound(engineData.pComp(rowCount1).tpsArray)
                engineData.pComp(rowCount1).tpsArray(j) = PercentToEcuUnits(100 - j * 25)
            Next
        Next

        ReDim engineData.user(7)

        For zCount = 0 To UBound(engineData.user)
            rowCount1 = zCount
            ReDim engineData.user(rowCount1).channelArray(16)
            ReDim engineData.user(rowCount1).typeArray(16)

            ReDim engineData.user(rowCount1).nameArray(7)
            ' The name is built with a trailing space, for example "User #1 ", and converted to
            ' bytes directly, without pad.
            engineData.user(rowCount1).nameString = "User #" & rowCount1 + 1 & " "
            engineData.user(rowCount1).nameArray = StringToByteArray(engineData.user(rowCount1).nameString)

            engineData.user(rowCount1).enable = 0
            engineData.user(rowCount1).type = USER_TYPE_MODIFY_FUEL
            engineData.user(rowCount1).channel = USER_CHANNEL_NONE


            For colCount1 = 0 To UBound(engineData.user(rowCount1).channelArray)
                ' channelArray has seventeen entries holding 1 to 17, and each typeArray entry
                ' starts at 100 percent.
                engineData.user(rowCount1).channelArray(colCount1) = CShort(colCount1 + 1)

                engineData.user(rowCount1).typeArray(colCount1) = PercentToEcuUnits(100.0!)
            Next
        Next


        ReDim engineData.mafSensorGramsPerSecCal(15)
        ReDim engineData.mafSensorVoltageCal(15)


        ' Sixteen calibration pairs matched by index with the flow table below, both ascending,
        ' the voltage table ending at 5000; any edit must keep the two tables the same length and
        ' in step.
        engineData.mafSensorVoltageCal(0) = 32
        engineData.mafSensorVoltageCal(1) = 528
        engineData.mafSensorVoltageCal(2) = 743
        engineData.mafSensorVoltageCal(3) = 964
        engineData.mafSensorVoltageCal(4) = 1195
        engineData.mafSensorVoltageCal(5) = 1450
        engineData.mafSensorVoltageCal(6) = 1660
        engineData.mafSensorVoltageCal(7) = 1992
        engineData.mafSensorVoltageCal(8) = 2316
        engineData.mafSensorVoltageCal(9) = 2582

        engineData.mafSensorVoltageCal(10) = 2997
        engineData.mafSensorVoltageCal(11) = 3214
        engineData.mafSensorVoltageCal(12) = 3580
        engineData.mafSensorVoltageCal(13) = 3884
        engineData.mafSensorVoltageCal(14) = 4381
        engineData.mafSensorVoltageCal(15) = 5000

        engineData.mafSensorGramsPerSecCal(0) = 0
        engineData.mafSensorGramsPerSecCal(1) = 277
        engineData.mafSensorGramsPerSecCal(2) = 425
        engineData.mafSensorGramsPerSecCal(3) = 640
        engineData.mafSensorGramsPerSecCal(4) = 935
        engineData.mafSensorGramsPerSecCal(5) = 1388
        engineData.mafSensorGramsPerSecCal(6) = 1845
        engineData.mafSensorGramsPerSecCal(7) = 2709
        engineData.mafSensorGramsPerSecCal(8) = 3862
        engineData.mafSensorGramsPerSecCal(9) = 5047

        engineData.mafSensorGramsPerSecCal(10) = 7305
        engineData.mafSensorGramsPerSecCal(11) = 8829
        engineData.mafSensorGramsPerSecCal(12) = 11847
        engineData.mafSensorGramsPerSecCal(13) = 14771
        engineData.mafSensorGramsPerSecCal(14) = 20741
        engineData.mafSensorGramsPerSecCal(15) = 30094

        engineData.mafSensorType = 0
        engineData.mafSensorChannel = MAF_CHANNEL_NONE

        engineData.mafSensorType = MAF_SENSOR_TYPE_MUSTANG
        engineData.mafLowerBounds = VoltsToEcuUnits(0.0!, 5.0!)
        engineData.mafUpperBounds = VoltsToEcuUnits(5.0!, 5.0!)


        ReDim engineData.tcDesiredArray.xArray(7)
        ReDim engineData.tcDesiredArray.yArray(7)
        ReDim engineData.tcDesiredArray.array(7, 7)

        engineData.tcDesiredArray.enable = 0
        engineData.tcDesiredArray.xType = TC_DESIRED_TYPE_TPS
        engineData.tcDesiredArray.yType = TC_DESIRED_TYPE_RPM

        For j = 0 To 7
            ' The x axis falls from 1000 to 300 in steps of 100 and the y axis rises from 0 to
            ' 7000 in steps of 1000, with every cell of the 8 × 8 table at 0.
            engineData.tcDesiredArray.xArray(j) = CShort(1000 - 100 * j)
            engineData.tcDesiredArray.yArray(j) = CShort(1000 * j)

            For k = 0 To 7
                engineData.tcDesiredArray.array(j, k) = CShort(0)
            Next

        Next


        ReDim engineData.pwm(7)

        For zCount = 0 To UBound(engineData.pwm)

            m = zCount
            ' Each of the eight PWM channels gets its own 8 × 8 table with the same axes as the
            ' traction-control table above, every cell at 128.
            ReDim engineData.pwm(m).xArray(7)
            ReDim engineData.pwm(m).yArray(7)
            ReDim engineData.pwm(m).array(7, 7)

            ReDim engineData.pwm(m).feedForwardPwmArray(3)
            ReDim engineData.pwm(m).feedForwardRefArray(3)

            engineData.pwm(m).enable = 0
            engineData.pwm(m).xType = PWM_TYPE_TPS
            engineData.pwm(m).yType = PWM_TYPE_RPM

            For j = 0 To 7
                engineData.pwm(m).xArray(j) = CShort(1000 - 100 * j)
                engineData.pwm(m).yArray(j) = CShort(1000 * j)

                For k = 0 To 7
                    engineData.pwm(m).array(j, k) = CByte(128)
                Next
            Next

            engineData.pwm(m).closedLoopFlag = 0
            engineData.pwm(m).closedLoopType = PWM_CLOSED_LOOP_TYPE_ANALOG_1
            engineData.pwm(m).deadBand = CShort(VoltsToEcuUnits(0.1!, 5.0!))
            engineData.pwm(m).gainD = 0
            engineData.pwm(m).gainP = 1
            engineData.pwm(m).gainI = 0
            engineData.pwm(m).maxPwm = 100
            engineData.pwm(m).minPwm = 0
            engineData.pwm(m).filter = 0
            engineData.pwm(m).direction = 0

            For k = 0 To 3
                engineData.pwm(m).feedForwardPwmArray(k) = CByte(0)
                ' Feed-forward reference points are 0, 32, 64 and 96 with every PWM value at 0.
                engineData.pwm(m).feedForwardRefArray(k) = CByte(k * 32)
            Next
            engineData.pwm(m).startChannel = CByte(PWM_ARM_START_TYPE_ALWAYS)
            engineData.pwm(m).startCondition = 0
            engineData.pwm(m).startValue = 0
            engineData.pwm(m).armChannel = CByte(PWM_ARM_START_TYPE_ALWAYS)
            engineData.pwm(m).armCondition = 0
            engineData.pwm(m).armValue = 0
            engineData.pwm(m).disableValue = 0
        Next

        engineData.dataAcqStartValue = 0
        engineData.dataAcqStartChannel = 0
        engineData.dataAcqStartAndOr = 0
        engineData.dataAcqStartCondition = 0
        engineData.dataAcqUpdateCountMax = 0
        engineData.dataAcqStartGreaterLess = 0

        engineData.uavEnable = 0
        engineData.uavFuelFlowRate = 5443
        engineData.uavFuelPressureRefFlag = 0
        engineData.uavFuelResetPort = 0
        engineData.uavFuelCorrectionMaxFactor = 100
        engineData.uavCylinderTemp1Channel = 0
        engineData.uavCylinderTemp2Channel = 0
        engineData.uavExhaustTemp1Channel = 0
        engineData.uavExhaustTemp2Channel = 0

        ' Called after airTempSensorType and waterTempSensorType were set earlier in this routine
        ' and after tempSensorResistance was dimensioned, passing 0 for air and 1 for coolant.
        Call pickThermistorResistance(engineData.airTempSensorType, 0)
        Call pickThermistorResistance(engineData.waterTempSensorType, 1)

        ReDim engineData.oilInjectionPulseArray(16)
        ReDim engineData.oilInjectionRpmArray(16)
        engineData.oilInjectionEnable = 0
        engineData.oilInjectionChannel = 0
        engineData.oilInjectionPulseWidth = 160

        For j = 0 To UBound(engineData.oilInjectionRpmArray)
            ' The rpm axis runs 0 to 8000 in steps of 500 and the pulse values 0 to 320 in steps
            ' of 20 across the seventeen entries.
            engineData.oilInjectionRpmArray(j) = CShort(j * 500)
            engineData.oilInjectionPulseArray(j) = CShort(j * 20)
        Next

        '
        ' Safety check to make sure some of the names don't come into play if garbage is sent to them
        '
        For j = 0 To UBound(dataAcquisitionUserInputName)
            ' ReDim without Preserve replaces each array with a zero-filled one of fixed length:
            ' eight bytes for names and four for scale and offset values.
            ReDim dataAcquisitionUserInputName(j).nameArray(7)
        Next

        For j = 0 To UBound(dataAcquisitionAnalogName)
            ReDim dataAcquisitionAnalogName(j).nameArray(7)
            ReDim dataAcquisitionAnalogScale(j).calArray(3)
            ReDim dataAcquisitionAnalogOffset(j).calArray(3)
        Next

        For j = 0 To UBound(dataAcquisitionFrequencyName)
            ReDim dataAcquisitionFrequencyName(j).nameArray(7)
            ReDim dataAcquisitionFrequencyScale(j).calArray(3)
        Next

        For j = 0 To UBound(dataAcquisitionDataExpander)
            ReDim dataAcquisitionDataExpander(j).nameArray(7)
            ReDim dataAcquisitionDataExpander(j).scaleArray(3)
            ReDim dataAcquisitionDataExpander(j).offsetArray(3)
        Next

        ' Called once the engine configuration arrays above have all been dimensioned and filled.
        Call mapFuelCompInit()

        ' The crank array's bound is used for both arrays, so triggerDiagnosticsArrayCam must be
        ' at least as long as triggerDiagnosticsArrayCrank.
        For j = 0 To UBound(triggerDiagnosticsArrayCrank)

            triggerDiagnosticsArrayCrank(j) = 0
            triggerDiagnosticsArrayCam(j) = 0

        Next

        Call ResetWindowPositions()

        ' All three arrays are indexed with AddSubFactor's bound, so MultDivideFactor and
        ' afrMultFactor must be at least as long; the values 0 and 1 are the neutral elements of
        ' addition and multiplication.
        For j = 0 To UBound(AddSubFactor)
            AddSubFactor(j) = 0.0!
            MultDivideFactor(j) = 1.0!
            afrMultFactor(j) = 1.0!
        Next


        frm3DFuelPlot.Visible = False
        Call ResetRealTimePlot()
        frmFuelFactorsIndex = 0
        frmIgnitionFactorsIndex = 0

        dataWindowLabel = "Engine Data"
        setupWindowLabel = "Setup Engine"

        Call ResetSystemColors()


        '''''''''''''''''''''''''''''''''''''''''''''''''''
        '
        ' Set Ip address, ID, and Mac address to zero
        '
        myMacAddressNoDashes = ""

        hardwareId = HARDWARE_ID_OFFLINE


        Call setupLables()


        Call fixIpAddress()


    End Sub

End Module
