' Converts between the values shown to the user (lambda or air/fuel ratio, speed, distance, PWM
' duty, temperature) and the integer units the ECU stores, choosing units from the settings in
' engineData and clamping each value before the narrowing cast. CheckForBadData walks the
' engineData settings and resets any out-of-range selector to a default, collecting a name for
' each fix. If anything was fixed it shows one critical message and resends the data to the ECU,
' then it always rebuilds the load and RPM labels. The byte-split helpers break 16-bit values into
' low and high bytes, and BitsToVolts scales a count against 1024.
#Region "Imports"


Imports pe4Interface

#End Region

Partial Module frmGlobal

    ''' <summary>
    ''' Only when scaleFlag is set and lambdaDisplayType is 1 is the input treated as an air/fuel
    ''' ratio and divided by the active stoich ratio (stored x100) to get lambda;
    ''' usingSecondaryTablesFlag picks the primary or secondary ratio. For example, with a stored
    ''' ratio of 1470, 14.7 becomes 14.7/14.7 = 1.0 and returns 1000.
    ''' </summary>
    Public Function LambdaToEcuUnits(ByVal lambda As Single, Optional ByVal scaleFlag As Boolean = False) As Short
        If scaleFlag = True Then
            If engineData.lambdaDisplayType = 1 Then
                If usingSecondaryTablesFlag = True Then
                    lambda = lambda / (engineData.lambdaSecondaryStochRatio / 100.0)
                Else
                    lambda = lambda / (engineData.lambdaPrimaryStochRatio / 100.0)
                End If
            End If
        End If

        ' The clamp to 0..30 keeps 30 x 1000 = 30000 under the Short maximum of 32767, because
        ' CShort throws an OverflowException on out-of-range values and rounds to the nearest
        ' integer.
        If lambda > 30.0 Then
            lambda = 30.0
        End If
        If lambda < 0.0 Then
            lambda = 0.0
        End If

        LambdaToEcuUnits = CShort(lambda * 1000)

    End Function

    ''' <summary>
    ''' Inverse of LambdaByteToEcuUnits. The raw value is divided by 100 to get lambda, and when
    ''' lambdaDisplayType is 1 it is multiplied by the active stoich ratio / 100. For example, 100
    ''' gives 1.0, which with a stored ratio of 1470 is shown as 14.7.
    ''' </summary>
    Public Function EcuUnitsToLambdaByte(ByVal lambda As Short) As Single
        'ecu units are stoich ratio*100
        EcuUnitsToLambdaByte = lambda / 100.0
        If engineData.lambdaDisplayType = 1 Then
            If usingSecondaryTablesFlag = True Then
                EcuUnitsToLambdaByte = EcuUnitsToLambdaByte * engineData.lambdaSecondaryStochRatio / 100
            Else
                EcuUnitsToLambdaByte = EcuUnitsToLambdaByte * engineData.lambdaPrimaryStochRatio / 100
            End If
        End If

    End Function

    ''' <summary>
    ''' Same air/fuel-to-lambda step as LambdaToEcuUnits, but it always applies when
    ''' lambdaDisplayType is 1 and scales by 100 instead of 1000. For example, 13.23 with a ratio of
    ''' 1470 gives 0.9, which returns 90.
    ''' </summary>
    Public Function LambdaByteToEcuUnits(ByVal lambda As Single) As Short

        If engineData.lambdaDisplayType = 1 Then
            If usingSecondaryTablesFlag = True Then
                lambda = lambda / (engineData.lambdaSecondaryStochRatio / 100.0)
            Else
                lambda = lambda / (engineData.lambdaPrimaryStochRatio / 100.0)
            End If
        End If

        ' A ceiling of 2.5 caps the result at 250, a much narrower range than the x1000 form in
        ' LambdaToEcuUnits.
        If lambda > 2.5 Then
            lambda = 2.5
        End If
        If lambda < 0.0 Then
            lambda = 0.0
        End If

        LambdaByteToEcuUnits = CShort(lambda * 100)

    End Function

    ''' <summary>
    ''' Kilometres per hour are first turned into miles per hour by dividing by 1.60934, then scaled
    ''' by 88/60 and by 10. For example, 60 mph gives 60 x 88 / 60 x 10 = 880, and 100 kph gives
    ''' 62.14 mph, which returns 911.
    ''' </summary>
    Public Function speedToEcuUnits(ByVal mph As Single) As UShort

        If engineData.systemDistanceType = 1 Then
            mph = mph / 1.60934 'kph - kilometers/hour
        End If

        Dim speed As Single
        'ecu units are meters / 6 seconds
        speed = mph * 88.0 / 60.0 * 10.0
        ' The upper clamp of 10000 matches about 681.8 mph after the inverse in ecuUnitsToSpeed.
        ' The lower clamp matters because CUShort throws on any negative value.
        If speed > 10000.0 Then
            speed = 10000.0
        End If

        If speed < 0.0 Then
            speed = 0.0
        End If

        speedToEcuUnits = CUShort(speed)

    End Function

    ''' <summary>
    ''' Uses the same arithmetic as ecuUnitsToSpeed but takes a signed Short, so a negative rate
    ''' such as -88 comes back as -6 mph, or -9.66 kph when systemDistanceType is 1.
    ''' </summary>
    Public Function ecuUnitsToSpeedRateOfChange(ByVal speed As Short) As Single
        'ecu units are meters / 6 seconds

        ecuUnitsToSpeedRateOfChange = speed / 10.0 * 60.0 / 88.0 '( value read from ECU in meters(divide by 10) in 6 seconds (multiply by 60 to get feet per second)) 1 mile = 88 feet
        If engineData.systemDistanceType = 1 Then
            ecuUnitsToSpeedRateOfChange = ecuUnitsToSpeedRateOfChange * 1.60934 'kph - kilometers/hour
        End If

    End Function

    ''' <summary>
    ''' Inverse of speedToEcuUnits: 880 gives 880 / 10 x 60 / 88 = 60 mph, or 96.56 kph when
    ''' systemDistanceType is 1.
    ''' </summary>
    Public Function ecuUnitsToSpeed(ByVal speed As UShort) As Single
        'ecu units are meters / 6 seconds

        ecuUnitsToSpeed = speed / 10.0 * 60.0 / 88.0 '( value read from ECU in meters(divide by 10) in 6 seconds (multiply by 60 to get feet per second)) 1 mile = 88 feet
        If engineData.systemDistanceType = 1 Then
            ecuUnitsToSpeed = ecuUnitsToSpeed * 1.60934 'kph - kilometers/hour
        End If
    End Function

    ''' <summary>
    ''' Centimetres are converted to inches first, then stored in tenths of an inch and clamped to
    ''' 0..3000, which is 300 inches. For example, 25.4 cm gives 10 inches and returns 100. The
    ''' clamp also keeps CUShort from throwing on negatives.
    ''' </summary>
    Public Function distanceToEcuUnits(ByVal dist As Single) As UShort

        If engineData.systemDistanceType = 1 Then
            dist = dist / 2.54 'cm  - inches
        End If

        Dim distance As Single
        'ecu units are 1/10 inches
        distance = dist * 10
        If distance > 3000.0 Then
            distance = 3000.0
        End If

        If distance < 0.0 Then
            distance = 0.0
        End If

        distanceToEcuUnits = CUShort(distance)

    End Function

    ''' <summary>
    ''' Inverse of distanceToEcuUnits: 100 gives 10.0 inches, or 25.4 cm when systemDistanceType is
    ''' 1.
    ''' </summary>
    Public Function ecuUnitsToDistance(ByVal dist As UShort) As Single

        ecuUnitsToDistance = dist / 10.0 ' ecu returns value in 1/10 inches
        If engineData.systemDistanceType = 1 Then
            ecuUnitsToDistance = ecuUnitsToDistance * 2.54 'cm  - inches
        End If

    End Function

    ''' <summary>
    ''' Duty is a percentage clamped to 0..100 and stored in half-percent steps, so the result stays
    ''' within 0..200 and fits a Byte. For example, 37.3 gives 74.6, which CByte rounds to 75.
    ''' </summary>
    Public Function PwmToEcuUnits(ByVal pwm As Single) As Byte

        If pwm > 100.0 Then
            pwm = 100.0
        End If
        If pwm < 0.0 Then
            pwm = 0.0
        End If

        PwmToEcuUnits = CByte(pwm * 2)

    End Function

    ''' <summary>
    ''' Inverse of PwmToEcuUnits: 75 gives 37.5 percent. No clamp is needed because a Byte divided
    ''' by 2 is at most 127.5.
    ''' </summary>
    Public Function EcuUnitsToPwm(ByVal pwm As Byte) As Single

        EcuUnitsToPwm = pwm / 2.0

    End Function

    ''' <summary>
    ''' When systemTempType is 1 the input is treated as Celsius and converted with a +32.2 offset.
    ''' The Fahrenheit value is clamped to ±3200 so that x10 stays within ±32000 for the Short. For
    ''' example, 100 C gives 212.2 F and returns 2122.
    ''' </summary>
    Public Function TemperatureToEcuUnits(ByVal temp As Single) As Short

        Dim tempF As Single

        If engineData.systemTempType = 1 Then
            tempF = temp * 9 / 5 + 32.2
        Else
            tempF = temp
        End If

        'check range limits
        If tempF > 3200.0 Then
            tempF = 3200.0
        End If

        If tempF < -3200.0 Then
            tempF = -3200.0
        End If

        'ecu units are 1/10 degree F
        TemperatureToEcuUnits = CShort(tempF * 10)

    End Function

    ''' <summary>
    ''' Inverse of TemperatureToEcuUnits, using the same 32.2 offset so the two round-trip. For
    ''' example, 2122 gives 212.2 F, and (212.2 - 32.2) x 5 / 9 = 100 C.
    ''' </summary>
    Public Function EcuUnitsToTemperature(ByVal tempF As Short) As Single

        EcuUnitsToTemperature = tempF / 10.0

        If engineData.systemTempType = 1 Then
            EcuUnitsToTemperature = (EcuUnitsToTemperature - 32.2) * 5.0 / 9.0
        End If
    End Function

    ''' <summary>
    ''' Each check compares a stored selector against the bounds of the array that lists its
    ''' choices, or against a fixed limit, and on failure resets it to a default (mostly 0) and
    ''' appends a label. The order matters at the end: the MAP table rebuild relies on
    ''' systemPressureType having been checked earlier, and the labels are rebuilt after every fix.
    ''' </summary>
    Public Sub CheckForBadData()
        ' An empty msgString doubles as the "nothing changed" flag. Only a non-empty string
        ' triggers the message box and the send to the ECU.
        Dim msgString As String = ""
        Dim i, x As Integer

        'just check values to make sure something wasnt messed up

        'byte
        If engineData.triggerWheelType > UBound(triggerWheelTypeArray) Or engineData.triggerWheelType < LBound(triggerWheelTypeArray) Then
            engineData.triggerWheelType = 0
            msgString += "Trigger Wheel" & vbCrLf
        End If
        If engineData.triggerSensorType > UBound(triggerSensorTypeArray) Or engineData.triggerSensorType < LBound(triggerSensorTypeArray) Then
            engineData.triggerSensorType = 0
            msgString += "Trigger Sensor" & vbCrLf
        End If
        If engineData.syncSensorType > UBound(syncSensorTypeArray) Or engineData.syncSensorType < LBound(syncSensorTypeArray) Then
            engineData.syncSensorType = 0
            msgString += "Sync Sensor" & vbCrLf
        End If
        If engineData.syncPulsesType > UBound(syncPulsesArray) Or engineData.syncPulsesType < LBound(syncPulsesArray) Then
            engineData.syncPulsesType = 0
            msgString += "Sync Pulses" & vbCrLf
        End If
        If engineData.systemPressureType > UBound(systemPressureTypeArray) Or engineData.systemPressureType < LBound(systemPressureTypeArray) Then
            engineData.systemPressureType = 0
            msgString += "Pressure Units" & vbCrLf
        End If
        If engineData.injectionType > UBound(injectionTypeArray) Or engineData.injectionType < LBound(injectionTypeArray) Then
            engineData.injectionType = 0
            msgString += "Injection Type" & vbCrLf
        End If
        If engineData.ignitionType > UBound(ignitionTypeArray) Or engineData.ignitionType < LBound(ignitionTypeArray) Then
            engineData.ignitionType = 0
            msgString += "Ignition Type" & vbCrLf
        End If
        If engineData.tpsSensorType > UBound(tpsSensorArray) Or engineData.tpsSensorType < LBound(tpsSensorArray) Then
            engineData.tpsSensorType = 0
            msgString += "TPS Type" & vbCrLf
        End If
        If engineData.mapSensorType > UBound(mapSensorArray) Or engineData.mapSensorType < LBound(mapSensorArray) Then
            engineData.mapSensorType = 0
            msgString += "MAP Type" & vbCrLf
        End If
        ' The barometer type is validated against mapSensorArray, so it draws on the same list of
        ' choices as the MAP sensor.
        If engineData.barometerType > UBound(mapSensorArray) Or engineData.barometerType < LBound(mapSensorArray) Then
            engineData.barometerType = 0
            msgString += "Barometer Type" & vbCrLf
        End If
        If engineData.barometerChannel > UBound(baroChannelArray) Or engineData.barometerChannel < LBound(baroChannelArray) Then
            engineData.barometerChannel = 0
            msgString += "Barometer Channel" & vbCrLf
        End If

        If engineData.airTempSensorType > UBound(tempSensorArray) Or engineData.airTempSensorType < LBound(tempSensorArray) Then
            engineData.airTempSensorType = 0
            msgString += "Air Temp Type" & vbCrLf
        End If
        If engineData.waterTempSensorType > UBound(tempSensorArray) Or engineData.waterTempSensorType < LBound(tempSensorArray) Then
            engineData.waterTempSensorType = 0
            msgString += "Coolant Temp Type" & vbCrLf
        End If
        If engineData.openTimeRangeType > UBound(openTimeRangeArray) Or engineData.openTimeRangeType < LBound(openTimeRangeArray) Then
            engineData.openTimeRangeType = 0
            msgString += "Open Time Range" & vbCrLf
        End If
        If engineData.numberOfCylindersType > UBound(numberOfCylindersArray) Or engineData.numberOfCylindersType < LBound(numberOfCylindersArray) Then
            engineData.numberOfCylindersType = 0
            msgString += "Number of Cylinders" & vbCrLf
        End If
        If engineData.numberOfTachPulsesType > UBound(numberOfTachPulsesArray) Or engineData.numberOfTachPulsesType < LBound(numberOfTachPulsesArray) Then
            engineData.numberOfTachPulsesType = 0
            msgString += "Number of Tach Pulses" & vbCrLf
        End If
        If engineData.loadType > UBound(loadControlArray) Or engineData.loadType < LBound(loadControlArray) Then
            engineData.loadType = 0
            msgString += "Load Control" & vbCrLf
        End If
        If engineData.systemTempType > UBound(systemTemperatureTypeArray) Or engineData.systemTempType < LBound(systemTemperatureTypeArray) Then
            engineData.systemTempType = 0
            msgString += "System Temperature Type" & vbCrLf
        End If
        If engineData.systemPressureType > UBound(systemPressureTypeArray) Or engineData.systemPressureType < LBound(systemPressureTypeArray) Then
            engineData.systemPressureType = 0
            msgString += "System Pressure Type" & vbCrLf
        End If
        If engineData.lambdaSensorType > UBound(lambdaSensorTypeArray) Or engineData.lambdaSensorType < LBound(lambdaSensorTypeArray) Then
            engineData.lambdaSensorType = 0
            msgString += "Lambda Sensor Type" & vbCrLf
        End If
        If engineData.lambda1SensorChannel > UBound(lambdaSensorChannelArray) Or engineData.lambda1SensorChannel < LBound(lambdaSensorChannelArray) Then
            engineData.lambda1SensorChannel = 0
            msgString += "Lambda #1 Sensor Channel" & vbCrLf
        End If
        If engineData.lambda2SensorChannel > UBound(lambdaSensorChannelArray) Or engineData.lambda2SensorChannel < LBound(lambdaSensorChannelArray) Then
            engineData.lambda2SensorChannel = 0
            msgString += "Lambda #2 Sensor Channel" & vbCrLf
        End If

        ' An input code above the array bound is reset only if it is below 200, so codes of 200 or
        ' more are kept as they are. Messages number channels from 1 (i + 1).
        For i = 0 To UBound(engineData.digitalInputType)
            If engineData.digitalInputType(i) > UBound(digitalInputTypeArray) Then
                If engineData.digitalInputType(i) < 200 Then
                    engineData.digitalInputType(i) = 0
                    msgString += "Digital Input #" & i + 1 & vbCrLf
                End If
            End If
        Next

        ' Output codes follow the same rule as the digital inputs: codes of 200 or more pass even
        ' though they exceed digitalOutputTypeArray.
        For i = 0 To UBound(engineData.digitalOutputType)
            If engineData.digitalOutputType(i) > UBound(digitalOutputTypeArray) Then
                If engineData.digitalOutputType(i) < 200 Then
                    engineData.digitalOutputType(i) = 0
                    msgString += "Digital Output #" & i + 1 & vbCrLf
                End If
            End If
        Next

        ' These data acquisition settings use fixed limits instead of array bounds: update count
        ' 0..6, start channel 0..7, and/or flag 0..1.
        If engineData.dataAcqUpdateCountMax > 6 Then
            engineData.dataAcqUpdateCountMax = 0
            msgString += "Data Acquisition Update Frequency" & vbCrLf
        End If
        If engineData.dataAcqStartChannel > 7 Then
            engineData.dataAcqStartChannel = 0
            msgString += "Data Acquisition Start Channel" & vbCrLf
        End If
        If engineData.dataAcqStartAndOr > 1 Then
            engineData.dataAcqStartAndOr = 0
            msgString += "Data Acquisition Start Logical" & vbCrLf
        End If
        If engineData.dataAcqStartCondition > UBound(dataAcqStartConditionArray) Then
            engineData.dataAcqStartCondition = 0
            msgString += "Data Acquisition Start Condition" & vbCrLf
        End If

        'short
        If engineData.triggerReferenceAngle > 6000 Then
            engineData.triggerReferenceAngle = 0
            msgString += "Trigger Reference Angle Overflow" & vbCrLf
        End If

        If engineData.fuelAngle > 6000 Then
            engineData.fuelAngle = 0
            msgString += "Fuel Angle Overflow" & vbCrLf
        End If
        ' Every element is checked, and the same label is appended once per bad element, so the
        ' message can list it more than once.
        For x = 0 To UBound(engineData.baroIgnCompArray)
            If engineData.baroIgnCompArray(x) > 6000 Then
                engineData.baroIgnCompArray(x) = 0
                msgString += "Ignition Comp Baro Overflow" & vbCrLf
            End If
        Next
        If engineData.startingIgnitionAngle > 6000 Then
            engineData.startingIgnitionAngle = 0
            msgString += "Ignition Starting Angle OverFlow" & vbCrLf
        End If

        For x = 0 To UBound(engineData.digitalOutputValues)
            ' Each digital output value is capped by MAX_RPM, and one label is appended per
            ' element reset.
            If engineData.digitalOutputValues(x) > MAX_RPM Then
                engineData.digitalOutputValues(x) = 0
                msgString += "Digital Output Overflow" & vbCrLf
            End If
        Next

        ' A staged index may equal UBound + 1, one past the last table element; only larger values
        ' are reset.
        If engineData.stagedLoadIndex > UBound(arrayData.loadArray) + 1 Then
            engineData.stagedLoadIndex = 0
            msgString += "Staged Load Index" & vbCrLf
        End If
        If engineData.stagedRpmIndex > UBound(arrayData.rpmArray) + 1 Then
            engineData.stagedRpmIndex = 0
            msgString += "Staged RPM Index" & vbCrLf
        End If

        ' Fixed limits apply here: the fast interrupt type allows 0..2 and the delay index allows
        ' 0..15.
        If engineData.fastInterruptType > 2 Then
            engineData.fastInterruptType = 0
            msgString += "Shift Cut Type" & vbCrLf
        End If

        If engineData.fastInterruptDelayIndex > 15 Then
            engineData.fastInterruptDelayIndex = 0
            msgString += "Shift Cut Time" & vbCrLf
        End If

        If engineData.pwmFrequencyIndexA > UBound(pwmFrequencyArray) Then
            engineData.pwmFrequencyIndexA = 0
            msgString += "PWM Frequency CH 1,2,5,6" & vbCrLf
        End If

        If engineData.pwmFrequencyIndexB > UBound(pwmFrequencyArray) Then
            engineData.pwmFrequencyIndexB = 0
            msgString += "PWM Frequency CH 3,4,7,8" & vbCrLf
        End If

        If engineData.engineType > UBound(engineTypeArray) Then
            engineData.engineType = 0
            msgString += "Engine Type" & vbCrLf
        End If

        If engineData.modelConfig > UBound(modelConfigArray) Then
            engineData.modelConfig = 0
            msgString += "Model Config" & vbCrLf
        End If

        'traction control channel byte
        If engineData.tcType > UBound(tcTypeArray) Then
            engineData.tcType = 0
            msgString += "Traction Control Type" & vbCrLf
        End If
        ' Channel codes are checked against tcFrequencyTypeArray, not tcTypeArray.
        For i = 0 To UBound(engineData.tcChannel)
            If engineData.tcChannel(i) > UBound(tcFrequencyTypeArray) Then
                engineData.tcChannel(i) = 0
                msgString += "Traction Control Channel " & i + 1 & vbCrLf
            End If
        Next
        For i = 0 To UBound(engineData.analogChannelFilter)
            If engineData.analogChannelFilter(i) > UBound(filterTypeArray) Then
                engineData.analogChannelFilter(i) = 0
                msgString += "Analog Filter " & i + 1 & vbCrLf
            End If
        Next
        For i = 0 To UBound(engineData.frequencyChannelFilter)
            If engineData.frequencyChannelFilter(i) > UBound(filterTypeArray) Then
                engineData.frequencyChannelFilter(i) = 0
                msgString += "Frequency Filter " & i + 1 & vbCrLf
            End If
        Next

        If engineData.accelFilterType > UBound(filterTypeArray) Then
            engineData.accelFilterType = 0
            msgString += "Accel Filter " & vbCrLf
        End If

        ' The defaults differ by field: a bad channel becomes USER_CHANNEL_NONE, while a bad type
        ' becomes USER_TYPE_MODIFY_FUEL rather than 0.
        For i = 0 To UBound(engineData.user)
            'user input channel
            If engineData.user(i).channel > UBound(userInputChannelArray) Then
                engineData.user(i).channel = USER_CHANNEL_NONE
                msgString += "User Input Channel " & i + 1 & vbCrLf
            End If
            'user input type
            If engineData.user(i).type > UBound(userInputTypeArray) Then
                engineData.user(i).type = USER_TYPE_MODIFY_FUEL
                msgString += "User Input Type " & i + 1 & vbCrLf
            End If
        Next

        If engineData.cylinderCompFuelType > UBound(cylinderCompFuelTypeArray) Then
            engineData.cylinderCompFuelType = CYLINDER_COMP_FUEL_TYPE_RPM
            msgString += "Cylinder Comp Fuel Type " & vbCrLf
        End If

        ' Equal limits leave a zero-width ignition range, so both limits are reset through
        ' AngleToEcuUnits to 100 and -20. The label appended is only a space, which still makes
        ' msgString non-empty, so the dialog and the send still happen.
        If engineData.ignitionAngleMax = engineData.ignitionAngleMin Then
            engineData.ignitionAngleMax = AngleToEcuUnits(100.0)
            engineData.ignitionAngleMin = AngleToEcuUnits(-20.0)
            msgString += " " & vbCrLf
        End If

        If engineData.iacType > UBound(iacOutputTypeArray) Then
            engineData.iacType = IAC_TYPE_NOT_USED
            msgString += "IAC Type " & vbCrLf
        End If

        'barometer channel cannot equal zero if map compensation is on
        If engineData.barometerType = MAP_SENSOR_TYPE_NONE Or engineData.barometerChannel = 0 Then
            If engineData.fuelCompBaroEnable <> 0 Then
                engineData.fuelCompBaroEnable = 0
                msgString += "Barometer Compensation Turned Off" & vbCrLf
            End If
        End If

        'short x 100 - map pressure
        'make sure we dont have an array with zero in the second array data point
        If engineData.mapCompMapArray(0) = engineData.mapCompMapArray(1) Then
            mapFuelCompInit()
        End If

        If engineData.lambdaDisplayType > UBound(lambdaDisplayTypeArray) Then
            engineData.lambdaDisplayType = 0
            msgString += "Lambda Display Type" & vbCrLf
        End If

        If engineData.mafSensorChannel > UBound(mafSensorChannelArray) Then
            engineData.mafSensorChannel = 0
            msgString += "MAF Channel" & vbCrLf
        End If

        If engineData.mafSensorType > UBound(mafSensorTypeArray) Then
            engineData.mafSensorType = 0
            msgString += "MAF Sensor" & vbCrLf
        End If

        If engineData.missingToothSensitivityType > UBound(missingToothSensitivityArray) Then
            engineData.missingToothSensitivityType = 0
            msgString += "Missing Tooth Sensitivity" & vbCrLf
        End If

        If engineData.dataAcqStartGreaterLess > 1 Then
            engineData.dataAcqStartGreaterLess = 0
            msgString += "Data Acquisition Start Condition" & vbCrLf
        End If

        ' A bad x or y axis type also sets enable to 0, so the PWM channel is switched off as well
        ' as reset.
        For i = 0 To UBound(engineData.pwm)
            If engineData.pwm(i).xType > UBound(pwmTypeArray) Then
                engineData.pwm(i).xType = 0
                engineData.pwm(i).enable = 0
                msgString += "PWM " & i + 1 & " xType" & vbCrLf
            End If
            If engineData.pwm(i).yType > UBound(pwmTypeArray) Then
                engineData.pwm(i).yType = 0
                engineData.pwm(i).enable = 0
                msgString += "PWM " & i + 1 & " yType" & vbCrLf
            End If
        Next

        ' analogCutChannel is indexed with the same i, bounded by analogCutType, so it must have
        ' at least as many elements.
        For i = 0 To UBound(engineData.analogCutType)
            If engineData.analogCutType(i) > UBound(analogCutTypeArray) Then
                engineData.analogCutType(i) = 0
                msgString += "Analog Cut Type " & i + 1 & vbCrLf
            End If
            If engineData.analogCutChannel(i) > UBound(analogCutChannelArray) Then
                engineData.analogCutChannel(i) = 0
                msgString += "Analog Cut Channel " & i + 1 & vbCrLf
            End If
        Next

        If engineData.airTempFilterType > UBound(filterTypeArray) Then
            engineData.airTempFilterType = 0
            msgString += "Air Temp Filter " & vbCrLf
        End If

        If engineData.waterTempFilterType > UBound(filterTypeArray) Then
            engineData.waterTempFilterType = 0
            msgString += "Coolant Temp Filter " & vbCrLf
        End If

        If engineData.mapFilterType > UBound(filterTypeArray) Then
            engineData.mapFilterType = 0
            msgString += "MAP Filter " & vbCrLf
        End If

        If engineData.tpsFilterType > UBound(filterTypeArray) Then
            engineData.tpsFilterType = 0
            msgString += "TPS Filter " & vbCrLf
        End If

        If engineData.baroFilterType > UBound(filterTypeArray) Then
            engineData.baroFilterType = 0
            msgString += "Barometer Filter " & vbCrLf
        End If

        If engineData.lambda1FilterType > UBound(filterTypeArray) Then
            engineData.lambda1FilterType = 0
            msgString += "Lambda #1 Filter " & vbCrLf
        End If

        If engineData.lambda2FilterType > UBound(filterTypeArray) Then
            engineData.lambda2FilterType = 0
            msgString += "Lambda #2 Filter " & vbCrLf
        End If

        If engineData.mafFilterType > UBound(filterTypeArray) Then
            engineData.mafFilterType = 0
            msgString += "MAF Filter " & vbCrLf
        End If

        ' A bad value is reset to IAC_RESET_HOME_CHANNEL_NONE instead of 0, following the same
        ' pattern as iacType above.
        If engineData.iacResetHomeChannel > UBound(iacResetHomeChannelArray) Then
            engineData.iacResetHomeChannel = IAC_RESET_HOME_CHANNEL_NONE
            msgString += "IAC Reset Home" & vbCrLf
        End If

        ' The header is put in front of the collected labels. After the user dismisses the
        ' critical box, the corrected engineData is sent to the ECU.
        If msgString <> "" Then
            msgString = "Data Errors Found and fixed!" & vbCrLf & msgString
            MsgBox(msgString, MsgBoxStyle.Critical, msgBoxTitle)
            frmMain.SendDataToECU(0) 'save changes to ecu
        End If

        ' These run on every call, whether or not anything was fixed, so the labels always reflect
        ' the current arrays.
        SetupLoadLabels()
        setupRpmLables()

    End Sub

    ''' <summary>
    ''' Refills the MAP compensation tables for the current systemPressureType. mapCompFuelArray and
    ''' mapCompIgnitionArray must be at least as long as mapCompMapArray, and every ignition entry
    ''' is set to 0.
    ''' </summary>
    Public Sub mapFuelCompInit()

        Dim x As Integer

        If engineData.systemPressureType = 1 Then

            For x = 0 To UBound(engineData.mapCompMapArray)
                ' The points 1000, 2000, 3000... and fuel values 100, 200, 300... rise steadily,
                ' so the first two points always differ and the equality test in CheckForBadData
                ' will not fire again.
                engineData.mapCompMapArray(x) = (x + 1) * 1000  'absolute map array
                engineData.mapCompFuelArray(x) = (x + 1) * 100  'fuel
                engineData.mapCompIgnitionArray(x) = 0 'ignition
            Next

        Else
            For x = 0 To UBound(engineData.mapCompMapArray)
                ' CShort rounds half to even, so the points run 200, 288 (287.5), 375, 462 (462.5)
                ' and so on. Each fuel value is that point divided by 1.45037; for example, 200
                ' gives 137.9, which rounds to 138.
                engineData.mapCompMapArray(x) = CShort(200.0 + (x * 87.5))
                engineData.mapCompFuelArray(x) = CShort(engineData.mapCompMapArray(x) / 1.45037)
                engineData.mapCompIgnitionArray(x) = 0 'ignition
            Next

        End If


    End Sub

    ''' <summary>
    ''' A negative Short is lifted into 0..65535 by adding 65536, which keeps the same 16-bit
    ''' pattern and avoids the overflow a direct UShort conversion would raise. For example, -2
    ''' becomes 65534, whose low byte is 254.
    ''' </summary>
    Public Function LowbyteSI(ByVal data As Short) As Byte
        'return low byte of signed integer
        Dim unsignedInt As UShort

        If data < 0 Then
            unsignedInt = data + 65536
        Else
            unsignedInt = data
        End If

        LowbyteSI = LowByteUI(unsignedInt)
    End Function

    ''' <summary>
    ''' Uses the same lift as LowbyteSI before taking the top byte, so -2 (65534) gives 255 and 300
    ''' gives 1.
    ''' </summary>
    Public Function HighByteSI(ByVal data As Short) As Byte
        'return high byte of signed integer
        Dim unsignedInt As UShort

        If data < 0 Then
            unsignedInt = data + 65536
        Else
            unsignedInt = data
        End If

        HighByteSI = HighByteUI(unsignedInt)
    End Function

    ''' <summary>
    ''' Masking keeps bits 0..7, so the result is at most 255 and always fits a Byte. For example,
    ''' &amp;H1234 gives &amp;H34.
    ''' </summary>
    Public Function LowByteUI(ByVal data As UShort) As Byte
        'return low byte as unsigned
        LowByteUI = data And &HFF
    End Function

    ''' <summary>
    ''' The top byte is taken with integer division by 256, so &amp;H1234 gives &amp;H12; the
    ''' largest input, 65535, gives 255, which still fits a Byte.
    ''' </summary>
    Public Function HighByteUI(ByVal data As UShort) As Byte
        'remember that shift > or < wont work here because we are working with unsigned
        'ints and if the high bit it on we run into and overflow

        HighByteUI = CByte(data \ 256)   'right shift 8

    End Function

    ''' <summary>
    ''' The count is scaled against 1024 for a 5 V span: 512 gives 2.5 V and 1023 gives about 4.995
    ''' V.
    ''' </summary>
    Public Function BitsToVolts(ByVal data As UShort) As Single
        BitsToVolts = data / 1024 * 5.0
    End Function

    ''' <summary>
    ''' Same scaling over a 22 V span: 512 gives 11 V.
    ''' </summary>
    Public Function BitsToVolts22(ByVal data As UShort) As Single
        BitsToVolts22 = data / 1024 * 22.0
    End Function

    ''' <summary>
    ''' The loop runs from 0 to rpmPoints inclusive, so both rpmArray and rpmLabels need rpmPoints +
    ''' 1 entries. Each label is formatted with rpmFormat.
    ''' </summary>
    Public Sub setupRpmLables()
        Dim i As Integer

        For i = 0 To arrayData.rpmPoints
            arrayData.rpmLabels(i) = arrayData.rpmArray(i).ToString(arrayData.rpmFormat)
        Next
    End Sub

End Module
