    ''' <summary>
    ''' Declares the value types and numeric codes the program shares: structures for gradient
    ''' colouring, graph buffers, window placement, engine setup, tuning tables, live readings and
    ''' compensation factors, then a module of window ids, bit masks, array bounds and help topic
    ''' ids, and enums that name some of those ids and byte codes. No type here has a constructor or
    ''' method, so each field starts at its type's default and each array field stays Nothing until
    ''' the code that fills it sizes it. Assigning one of these structures copies its scalars and
    ''' nested structures, but the copy shares its arrays with the source.
    ''' </summary>
    Public Structure myGradientStruct
        Public numAverages As Integer
        Public tracerType As Byte
        ''' <summary>
        ''' gridMin and gridMax are separate fields with no code between them, so nothing here stops
        ''' gridMin from being set above gridMax.
        ''' </summary>
        Public gridMax As Single
        ''' <summary>
        ''' A format still at Nothing, when passed to a numeric ToString, makes .NET fall back to
        ''' the general "G" format rather than fail.
        ''' </summary>
        Public format As String
        Public gridMin As Single
        Public minValue As Single
        Public maxValue As Single
        Public minLambdaValue As Single
        Public maxLambdaValue As Single
        ''' <summary>
        ''' Until it is set, tracerColor is Color.Empty, whose alpha is 0, so anything drawn with it
        ''' is fully transparent.
        ''' </summary>
        Public tracerColor As Color
        ''' <summary>
        ''' Both enable flags default to False, so a new instance draws neither tracer nor gradient
        ''' until code turns them on.
        ''' </summary>
        Public tracerEnable As Boolean
        Public gradientType As Byte
        Public gradientEnable As Boolean
    End Structure
    Public Structure myGradientColorStruct
        Public value As Single
        ''' <summary>
        ''' The colour is held twice, as rgb and as separate red, green and blue integers. The
        ''' structure has no code linking them, so writing one leaves the other as it was until code
        ''' copies it across.
        ''' </summary>
        Public rgb As Color
        ''' <summary>
        ''' These are Integers and can hold any value, but if they are passed to Color.FromArgb each
        ''' must lie in 0 to 255 or the call throws ArgumentException.
        ''' </summary>
        Public red As Integer
        Public green As Integer
        Public blue As Integer
    End Structure
    ''' <summary>
    ''' Four separate Integer indexes, all 0 by default; the structure does not require a low index
    ''' to be at most its high index.
    ''' </summary>
    Public Structure cursorDataType
        Public loadIndexLow As Integer
        Public loadIndexHigh As Integer
        Public rpmIndexLow As Integer
        Public rpmIndexHigh As Integer
    End Structure
    Public Structure analogNameType
        ''' <summary>
        ''' The name is kept both as raw bytes and as a String. They are independent fields, so
        ''' editing nameString leaves nameArray unchanged, and the reverse, until code rebuilds the
        ''' other.
        ''' </summary>
        Public nameArray() As Byte
        Public nameString As String
    End Structure
    Public Structure analogCalType
        ''' <summary>
        ''' calArray and calValue are independent in the same way as the name fields above: changing
        ''' calValue does not rewrite calArray.
        ''' </summary>
        Public calArray() As Byte
        Public calValue As Single
    End Structure
    ''' <summary>
    ''' Name, offset and scale each have a byte-array form and a String or Single form, with nothing
    ''' tying each pair together; volts has only a Single form.
    ''' </summary>
    Public Structure dataExpanderType
        Public nameArray() As Byte
        Public offsetArray() As Byte
        Public scaleArray() As Byte
        Public nameString As String
        Public offsetValue As Single
        Public scaleValue As Single
        Public volts As Single
    End Structure
    ''' <summary>
    ''' A default windowType has open False and top, left, width and height all 0, so an entry that
    ''' was never filled describes a closed window of zero size at the origin.
    ''' </summary>
    Public Structure windowType
        Public open As Boolean
        Public windowState As Integer
        Public top As Integer
        Public left As Integer
        ''' <summary>
        ''' Width and height are Integers with no lower limit here, so a negative size is not
        ''' rejected by the structure itself.
        ''' </summary>
        Public width As Integer
        Public height As Integer
    End Structure
    Public Structure realTimegraphType
        ''' <summary>
        ''' xRaw is Integer here but UShort in graphType; copying a value outside 0 to 65535 from
        ''' here into graphType.xRaw throws OverflowException under VB's default checked
        ''' conversions.
        ''' </summary>
        Public xRaw() As Integer
        Public timeCounter() As Integer
        Public yRaw(,) As Single
        Public xData(,) As Single
        Public yData(,) As Single
        Public yMin() As Single
        Public yMax() As Single
        Public windowHeight() As Integer
        Public windowLeft() As Integer
        Public windowTop() As Integer
        Public windowWidth() As Integer
        ''' <summary>
        ''' xMin and xMax are Integers here but Singles in graphType. Copying graphType.xMin into
        ''' this field rounds half to even under VB's conversion rules: 2.5 becomes 2 and 3.5
        ''' becomes 4.
        ''' </summary>
        Public xMin As Integer
        Public xMax As Integer
        Public indexMax As Integer
        ''' <summary>
        ''' Both cursors default to index 0, so before they are set they sit together on the first
        ''' element.
        ''' </summary>
        Public cursorAIndex As Integer
        Public cursorBIndex As Integer
        Public indexEnd As Integer
    End Structure
    ''' <summary>
    ''' rpm and lambda are UShort, 0 to 65535, so neither can hold a negative value, while load is a
    ''' signed Short, -32768 to 32767.
    ''' </summary>
    Public Structure realTimeLambdaType
        Public rpm As UShort
        Public rpmI1 As Byte
        Public rpmI2 As Byte
        ''' <summary>
        ''' load is signed, so a negative load is representable here even though rpm and lambda
        ''' cannot go below 0.
        ''' </summary>
        Public load As Short
        Public loadI1 As Byte
        Public loadI2 As Byte
        Public lambda As UShort
    End Structure
    ''' <summary>
    ''' Every array in graphType is Nothing until sized, so a graph must be allocated before any
    ''' element of yRaw, xData or yData is written, or the write throws NullReferenceException.
    ''' </summary>
    Public Structure graphType
        Public indexMin As Integer
        Public indexMax As Integer
        Public indexOffset As Integer
        Public cursorBIndex As Integer
        Public cursorAIndex As Integer
        Public yRaw(,) As Single
        Public xRaw() As UShort
        Public xData(,) As Single
        Public frameWidth As Single
        Public yData(,) As Single
        ''' <summary>
        ''' yMax and yMin, and yMaxAxis and yMinAxis, are four separate arrays; the structure does
        ''' not derive one pair from the other.
        ''' </summary>
        Public yMax() As Single
        Public yMin() As Single
        Public yMaxAxis() As Single
        Public yMinAxis() As Single
        Public windowHeight() As Integer
        Public windowLeft() As Integer
        Public windowTop() As Integer
        Public windowWidth() As Integer
        ''' <summary>
        ''' xMin and xMax are Single here, so fractional x limits survive; see the Integer pair in
        ''' realTimegraphType.
        ''' </summary>
        Public xMin As Single
        Public xMax As Single
    End Structure
    ''' <summary>
    ''' Until set, every scalar feature flag reads False and every array is Nothing, so reading
    ''' digitalOut(0) before the array is sized throws NullReferenceException.
    ''' </summary>
    Public Structure featureStruct
        Public digitalOut() As Boolean
        Public pwmOutputs As Boolean
        Public canBus As Boolean
        Public analog() As Boolean
        Public injectors() As Boolean
        Public coils() As Boolean
        Public digitalIn() As Boolean
        Public cam As Boolean
        Public iac As Boolean
        Public showInjectors As Boolean
    End Structure
    ''' <summary>
    ''' Engine setup in the widths each field is declared with: Byte for codes and flags, Short for
    ''' values that may be negative, UShort for values that cannot. VB checks integer conversions by
    ''' default, so assigning 40000 to a Short field, or -1 to a UShort field, throws
    ''' OverflowException instead of wrapping.
    ''' </summary>
    Public Structure engineDataType
        ''' <summary>
        ''' A two-dimensional Short table with two axis arrays, loadArray and tempArray; nothing
        ''' here makes the axis lengths match the table's dimensions.
        ''' </summary>
        Public Structure compStruct
            Public array(,) As Short
            Public loadArray() As Short
            Public tempArray() As Short
        End Structure
        ''' <summary>
        ''' The table cells, maxPwm and minPwm are Bytes, so each lies in 0 to 255, while the axis
        ''' arrays, gains, deadBand and trigger values are Shorts and may be negative.
        ''' </summary>
        Public Structure pwmStruct
            Public enable As Byte
            Public xType As Byte
            Public yType As Byte
            Public xArray() As Short
            Public yArray() As Short
            ''' <summary>
            ''' A Byte table, so writing a cell value above 255 or below 0 throws OverflowException.
            ''' </summary>
            Public array(,) As Byte
            Public closedLoopFlag As Byte
            Public closedLoopType As Byte
            Public maxPwm As Byte
            Public minPwm As Byte
            Public gainP As Short
            Public gainI As Short
            Public gainD As Short
            Public armChannel As Byte
            Public armCondition As Byte
            Public armValue As Short
            Public startChannel As Byte
            Public startCondition As Byte
            Public startValue As Short
            Public deadBand As Short
            Public filter As Byte
            Public direction As Byte
            ''' <summary>
            ''' The reference and duty feed-forward arrays are separate Byte arrays; nothing here
            ''' keeps their lengths equal.
            ''' </summary>
            Public feedForwardRefArray() As Byte
            Public feedForwardPwmArray() As Byte
            Public disableValue As Byte
        End Structure
        ''' <summary>
        ''' Holds a name as bytes and as a String, like analogNameType, plus two format Strings that
        ''' stay Nothing until set.
        ''' </summary>
        Public Structure userStruct
            Public enable As Byte
            Public type As Byte
            Public channel As Byte
            Public typeArray() As Short
            Public channelArray() As Short
            Public nameArray() As Byte
            Public nameString As String
            ''' <summary>
            ''' channelFormat and typeFormat start as Nothing, which numeric ToString treats as the
            ''' general "G" format.
            ''' </summary>
            Public channelFormat As String
            Public typeFormat As String
        End Structure
        ''' <summary>
        ''' Same shape as the other tables: x and y axis arrays around a two-dimensional Short
        ''' array, with Byte codes for each axis.
        ''' </summary>
        Public Structure tcDesiredArrayStruct
            Public xArray() As Short
            Public yArray() As Short
            Public array(,) As Short
            Public xType As Byte
            Public yType As Byte
            Public enable As Integer
        End Structure
        ''' <summary>
        ''' Another table of the same shape, with tpsArray and pressureArray as its axes and all
        ''' values Short.
        ''' </summary>
        Public Structure pCompStruct
            Public array(,) As Short
            Public tpsArray() As Short
            Public pressureArray() As Short
        End Structure
        ''' <summary>
        ''' comp is an array of compStruct. Sizing comp gives elements whose own array, loadArray
        ''' and tempArray are still Nothing, so each element needs its arrays sized too.
        ''' </summary>
        Public comp() As compStruct
        Public systemTempType As Byte
        Public loadType As Byte
        Public openTimeRangeType As Byte
        Public systemPressureType As Byte
        Public numberOfTachPulsesType As Byte
        Public numberOfCylindersType As Byte
        Public mapSensorType As Byte
        Public tpsSensorType As Byte
        Public airTempSensorType As Byte
        Public waterTempSensorType As Byte
        Public triggerWheelType As Byte
        Public triggerSensorType As Byte
        Public syncPulsesType As Byte
        Public syncSensorType As Byte
        Public injectionType As Byte
        Public ignitionType As Byte
        ''' <summary>
        ''' Both TPS voltage limits are UShort, so neither can be negative.
        ''' </summary>
        Public tpsSensorMaxVolts As UShort
        Public tpsSensorMinVolts As UShort
        Public triggerReferenceAngle As UShort
        Public minOpenTime As UShort
        Public peakCurrent As UShort
        Public holdCurrent As UShort
        ''' <summary>
        ''' fuelAngle is signed, unlike the UShort rpm and current fields around it.
        ''' </summary>
        Public fuelAngle As Short
        Public primaryRevLimitRpm As UShort
        Public primaryRevLimitType As UShort
        Public secondaryRevLimitRpm As UShort
        Public secondaryRevLimitType As UShort
        Public fuelEnable As Byte
        Public fuelCompAirEnable As Byte
        Public fuelCompWaterEnable As Byte
        Public fuelCompBatteryEnable As Byte
        Public fuelCompStartingEnable As Byte
        Public fuelCompAccelEnable As Byte
        Public fuelCompDecelEnable As Byte
        Public ignitionEnable As Byte
        Public ignitionCompAirEnable As Byte
        Public ignitionCompWaterEnable As Byte
        Public ignitionCompStartingEnable As Byte
        Public startingFuelRpm As UShort
        Public startingIgnitionAngle As Short
        Public startingIgnitionRpm As UShort
        Public decelFuelCompRpm As UShort
        Public decelFuelCompMinTpsPercent As UShort
        Public decelFuelCompRpmDelta As UShort
        ''' <summary>
        ''' Like every array field in engineDataType, chargeTimeArray is Nothing until code sizes
        ''' it.
        ''' </summary>
        Public chargeTimeArray() As UShort
        Public batteryFuelCompArray() As UShort
        Public digitalOutputType() As Byte
        Public digitalOutputValues() As Short
        Public digitalInputType() As Byte
        Public extraArray() As Byte
        Public iacEnable As Byte
        Public iacPolarity As Byte
        Public iacType As Byte
        Public iacGainP As Short
        Public iacDesiredPositionStart As Short
        Public iacDesiredPositionPark As Short
        Public iacDesiredPositionMin As Short
        Public iacDesiredPositionMax As Short
        Public iacIdleRpm0 As Short
        Public iacIdleRpm1 As Short
        Public iacRpmStart As Short
        Public iacTpsPercent As Short
        Public iacRpmDeadBand As Short
        Public everOtherRevOpenTime As UShort
        Public everyOtherRevOpenTimeEnable As Byte
        Public peakAndHoldEnable As Byte
        Public dataAcqSaveList() As Byte
        Public iacDesiredPositionManual As Short
        Public iacMode As Byte
        Public modelSpecificSetup As Byte
        Public barometerType As Byte
        Public barometerChannel As Byte
        Public barometerLatch As Byte
        Public fuelCompBaroEnable As Byte
        Public ignitionCompBaroEnable As Byte
        Public lambdaEnable As Byte
        Public baroFuelCompArray() As UShort
        Public baroIgnCompArray() As Short
        Public triggerPolarityType As Byte
        Public triggerPeakType As Byte
        Public syncPolarityType As Byte
        Public syncPeakType As Byte
        Public lambdaSensorType As Byte
        Public lambda1SensorChannel As Byte
        Public lambdaTransport As UShort
        Public lambdaResponse As UShort
        Public lambda1Cal_0V As UShort
        Public lambda1Cal_5V As UShort
        Public lambda1Cal_1_Lambda_Volt As UShort
        Public lambdaMaxStfEvents As UShort
        Public lambdaMaxStf As Short
        Public lambdaMaxLtf As Short
        Public lambdaLtfStep As Short
        Public lambdaStfStep As Short
        Public lambdaDeadband As Short
        Public lambdaMaxPosTpsRate As Short
        Public lambdaMinTemp As Short
        Public floodClearEnable As Byte
        Public lambdaStartupDelay As UShort
        Public lambdaStfDeadband As Short
        Public primaryRevLimitDeadband As UShort
        Public secondaryRevLimitDeadband As UShort
        Public dataAcqStartChannel As Byte
        Public dataAcqStartAndOr As Byte
        Public dataAcqStartCondition As Byte
        Public dataAcqUpdateCountMax As Byte
        ''' <summary>
        ''' Reading analogChannelName(i) into a local copies the element, so changing the local's
        ''' nameString leaves the array unchanged; assign through analogChannelName(i).nameString to
        ''' change the stored one.
        ''' </summary>
        Public analogChannelName() As analogNameType
        Public analogChannelScale() As analogCalType
        Public analogChannelOffset() As analogCalType
        Public frequencyChannelEnable As Byte
        Public frequencyChannelName() As analogNameType
        Public frequencyChannelScale() As analogCalType
        Public tpsSensorLowerBounds As Short
        Public tpsSensorUpperBounds As Short
        Public airTempLowerBounds As Short
        Public airTempUpperBounds As Short
        Public waterTempLowerBounds As Short
        Public waterTempUpperBounds As Short
        Public mapSensorLowerBounds As Short
        Public mapSensorUpperBounds As Short
        Public barometerLowerBounds As Short
        Public barometerUpperBounds As Short
        Public peakAndHoldAdaptiveEnable As Byte
        Public peakAndHoldDelay() As UShort
        Public peakAndHoldDuty() As UShort
        Public peakAndHoldFlyback() As UShort
        Public basicModeEnable As Byte
        Public basicModeRevLimitBump As Byte
        Public basicModeFuelArray() As Short
        Public basicModeIgnitionArray() As Short
        Public stagedEnable As Byte
        Public stagedLoadIndex As Byte
        Public stagedRpmIndex As Byte
        Public boostRevLimitType As UShort
        Public boostRevLimitMap As UShort
        Public boostRevLimitDeadband As UShort
        Public fastInterruptType As Byte
        Public fastInterruptDelayIndex As Byte
        Public pwmFrequencyIndexA As Byte
        Public pwmFrequencyIndexB As Byte
        ''' <summary>
        ''' pwm elements are structures, so the copy rule for analogChannelName applies here too:
        ''' edit pwm(i).gainP in place rather than through a local copy.
        ''' </summary>
        Public pwm() As pwmStruct
        Public engineType As Byte
        Public modelConfig As Byte
        Public fuelAngleArray() As Short
        Public UIextraS() As UShort
        Public SIextraS() As Short
        Public user1TempSensorType As Byte
        Public user2TempSensorType As Byte
        ''' <summary>
        ''' A two-dimensional UShort array, so each cell is 0 to 65535.
        ''' </summary>
        Public tempSensorResistance(,) As UShort
        Public analogCutChannel() As Byte
        Public analogCutType() As Byte
        Public analogCutPoints(,) As Short
        Public mapSensorUpperCal As Short
        Public mapSensorLowerCal As Short
        Public barometerUpperCal As Short
        Public barometerLowerCal As Short
        Public ignitionAngleMax As Short
        Public ignitionAngleMin As Short
        Public dataAcqStartValue As Short
        Public dataAcqStartGreaterLess As Byte
        Public tcType As Byte
        Public tcEnable As Byte
        Public tcChannel() As Byte
        Public tcPulses() As Byte
        Public tcDistance() As UShort
        Public tcAverageFactor() As Byte
        Public tcDesiredValue As Short
        Public tcMaxIgnitionReduction As Short
        Public tcMaxIgnitionCutPercent As Short
        Public tcGainP As Short
        Public tcGainI As Short
        Public tcCutGainP As Short
        Public tcCutGainI As Short
        Public cylinderTooth() As Byte
        Public cylinderOffsetAngle() As Byte
        Public lambda1UpperBounds As Short
        Public lambda1LowerBounds As Short
        Public syncTooth As Byte
        Public airTempFilterType As Byte
        Public waterTempFilterType As Byte
        Public mapFilterType As Byte
        Public tpsFilterType As Byte
        Public baroFilterType As Byte
        Public lambda1FilterType As Byte
        Public analogChannelFilter() As Byte
        Public fuelCompMapEnable As Byte
        Public ignitionCompMapEnable As Byte
        Public mapCompMapArray() As Short
        Public mapCompFuelArray() As Short
        Public mapCompIgnitionArray() As Short
        Public digitalInputFixedAdvance() As Short
        Public lambdaMinRpm As Short
        Public lambdaMaxRpm As Short
        Public lambdaMinLoad As Short
        Public lambdaMaxLoad As Short
        ''' <summary>
        ''' user is an array of userStruct, with the same copy-on-read rule as analogChannelName and
        ''' pwm.
        ''' </summary>
        Public user() As userStruct
        Public smartCoilEnable As Byte
        Public infoLightEnable1 As Byte
        Public infoLightEnable2 As Byte
        Public cylinderCompFuelType As Byte
        Public cylinderCompFuelInputArray() As Short
        Public cylinderCompFuelValueArray(,) As Short
        Public iacRpmBump() As Short
        Public cylinderCompFuelEnable As Byte
        Public frequencyChannelFilter() As Byte
        Public iacRpmFilterType As Byte
        Public tcMinTps As Short
        Public tcMinNonDrivenSpeed As UShort
        ''' <summary>
        ''' tcDesiredArray is a single nested structure, not an array, so it exists as soon as
        ''' engineDataType does; only its xArray, yArray and array fields need sizing.
        ''' </summary>
        Public tcDesiredArray As tcDesiredArrayStruct
        Public digitalInputName() As analogNameType
        Public digitalOutputName() As analogNameType
        Public lambdaDisplayType As Byte
        Public lambdaPrimaryStochRatio As UShort
        Public lambdaSecondaryStochRatio As UShort
        Public digitalInputDirection As Byte
        Public iacUpdateRate As UShort
        Public iacStartTime As UShort
        Public tcFilterType() As Byte
        Public digitalOutputTestLightFlag() As Byte
        Public dataExpanderMode As Byte
        Public iacGainI As Short
        Public iacGainD As Short
        Public iacMaxRpm As Short
        Public iacMaxLoad As Short
        Public iacMinPosition As Short
        Public iacMaxPosition As Short
        Public iacStepRateType As Byte
        Public iacPowerLevelType As Byte
        Public iacLoadType As Byte
        Public iacTempType As Byte
        Public iacIgnCompEnable As Byte
        Public iacLoadArray() As Short
        Public iacTempArray() As Short
        Public iacParkArray(,) As Byte
        Public iacTargetRpmArray() As Short
        Public iacStartPositionArray() As Byte
        Public iacTargetPositionArray() As Byte
        Public iacIgnCompArray() As Short
        Public iacIgnTargetErrorArray() As Short
        Public startingFuelTempType As Byte
        Public startingFuelTempArray() As Short
        Public startingFuelBeforeArray(,) As Short
        Public startingFuelAfterArray() As Short
        Public startingFuelDelayArray() As Short
        Public startingFuelDecayArray() As Short
        Public startingFuelTimeArray() As UShort
        Public accelType As Byte
        Public accelTempType As Byte
        Public accelBaseArray() As Short
        Public accelRateArray() As Short
        Public accelTimeArray() As Short
        Public accelTimeRpmArray() As Short
        Public accelLoadArray() As Short
        Public accelLoadCompArray() As Short
        Public accelRpmArray() As Short
        Public accelRpmCompArray() As Short
        Public accelTempArray() As Short
        Public accelTempCompArray() As Short
        Public triggerFilterType As Byte
        Public cylinderCompIgnitionType As Byte
        Public cylinderCompIgnitionEnable As Byte
        Public cylinderCompIgnitionInputArray() As Short
        Public cylinderCompIgnitionValueArray(,) As Short
        Public missingToothSensitivityType As Byte
        Public startingFuelPrimingPulseArray() As UShort
        Public accelDecelTimePercent As Byte
        Public uavEnable As Byte
        Public runningCounter() As Byte
        Public uavCylinderTemp1Channel As Byte
        Public uavCylinderTemp2Channel As Byte
        Public uavExhaustTemp1Channel As Byte
        Public uavExhaustTemp2Channel As Byte
        Public lambda2SensorChannel As Byte
        Public lambda2Cal_0V As UShort
        Public lambda2Cal_5V As UShort
        Public lambda2Cal_1_Lambda_Volt As UShort
        Public lambda2UpperBounds As Short
        Public lambda2LowerBounds As Short
        Public lambda2InjectorMapping As Byte
        Public lambda2FilterType As Byte
        Public mafLowerBounds As UShort
        Public mafUpperBounds As UShort
        Public mafSensorChannel As Byte
        Public mafSensorType As Byte
        Public mafFilterType As Byte
        Public mafSensorVoltageCal() As Short
        Public mafSensorGramsPerSecCal() As Short
        Public canBusRate As Byte
        Public canBusChannelList() As Byte
        Public lcEnable As Byte
        Public lcType As Byte
        Public lcArmChannel As Byte
        Public lcArmInvertFlag As Byte
        Public lcStartChannel As Byte
        Public lcStartInvertFlag As Byte
        Public lcRevLimitRpmDeadBand As Short
        Public lcTimeArray() As Short
        Public lcRevLimitRpmArray() As Short
        Public iacControlTime As Byte
        Public uavFuelFlowRate As UShort
        Public uavFuelPressureRefFlag As Byte
        Public uavFuelResetPort As Byte
        Public uavFuelCorrectionMaxFactor As UShort
        Public systemDistanceType As Byte
        Public pulse2syncChannel As Byte
        Public pulse2SyncRpm As UShort
        Public pulse2SyncDelta As UShort
        Public pulse2SyncPercent As UShort
        Public run2SyncEnable As Byte
        Public referenceFrame As Byte
        Public cylinderOrder() As Byte
        Public tcArmChannel As Byte
        Public tcArmInvertFlag As Byte
        Public tcArmValue As Short
        Public injectorOverCurrentCounter() As Byte
        Public injectorOverCurrentCounterTotal() As UShort
        Public coilInjectorClippedCounter() As Byte
        Public coilInjectorClippedCounterTotal() As UShort
        Public coilOverCurrentCounter() As Byte
        Public coilOverCurrentCounterTotal() As UShort
        Public digitalOutputOverCurrentCounter() As Byte
        Public digitalOutputOverCurrentCounterTotal() As UShort
        Public sensorOutOfRangeCounters() As Byte
        Public sensorOutOfRangeCountersTotal() As UShort
        Public powerOnCounter As UShort
        Public stuckInjectorCounter As UShort
        Public allReadyOnInjectorCounter As UShort
        Public stuckCoilCounter As UShort
        Public allReadyOnCoilCounter As UShort
        Public slEnable As Byte
        Public slType As Byte
        Public slArmChannel As Byte
        Public slChannel As Byte
        Public slFilterType As Byte
        Public slMaxSpeed As UShort
        Public slDeadBand As UShort
        Public slPulses As UShort
        Public slDistance As UShort
        Public slIgnitionAngle As Short
        Public slArmInvertFlag As Byte
        Public startingIgnitionFireOnToothEdgeFlag As Byte
        Public startingIgnitionCycles As UShort
        Public startingFuelPrimingType As Byte
        Public analogChannelCalRange() As Byte
        Public analogChannelCalVoltage1() As Short
        Public analogChannelCalVoltage2() As Short
        Public analogChannelCalValue1() As Short
        Public analogChannelCalValue2() As Short
        Public user1TempEnable As Byte
        Public user2TempEnable As Byte
        Public barometerRpmMax As UShort
        Public barometerRefToManifoldFlag As Byte
        Public barometerDelayTime As UShort
        Public barometerLoadMax As Short
        Public mafSensorOutOfRangeValue As Short
        Public airTempAnalogCal1 As Short
        Public airTempAnalogCal2 As Short
        Public waterTempAnalogCal1 As Short
        Public waterTempAnalogCal2 As Short
        Public airTempSensorChannel As Byte
        Public airTempSensorOutOfRangeValue As Short
        Public waterTempSensorChannel As Byte
        Public waterTempSensorOutOfRangeValue As Short
        Public tpsSensorOutOfRangeValue As Short
        Public fuelPumpPrimeTime As Short
        Public lambda2SensorOutOfRangeValue As Short
        Public lambda1SensorOutOfRangeValue As Short
        Public mapSensorOutOfRangeValue As Short
        Public tachDutyFlag As Byte
        Public random2SyncEnable As Byte
        Public barometerSensorOutOfRangeValue As Short
        Public basicModePassword() As Byte
        Public oilInjectionEnable As Byte
        Public oilInjectionRpmArray() As Short
        Public oilInjectionPulseArray() As Short
        Public oilInjectionPulseWidth As Short
        Public oilInjectionChannel As Byte
        Public lcIgnitionCompArray() As Short
        Public lcArmValue As Short
        Public lcStartValue As Short
        Public lambdaTempSensorType As Byte
        Public lambdaTransportValue() As Short
        Public lambdaTransportLoad() As Short
        Public lambdaMinLtfTemp As Short
        Public lambdaStfGain As Byte
        Public lambdaMaxNegTpsRate As Short
        Public lambdaEnableDelayTime As UShort
        Public iacDisableValue As Short
        Public iacDisableCondition As Byte
        Public iacDisableChannel As Byte
        Public chargeTimeVoltArray() As UShort
        Public chargeTimeRpmArray() As UShort
        Public chargeTimeValueArray(,) As Byte
        Public canBusChannelMapping() As Byte
        Public pComp() As pCompStruct
        Public canBusType As Byte
        Public digitalInputFuelCompEnable As Byte
        Public digitalInputFuelCompFilter As Byte
        Public digitalInputFuelCompInvertFlag As Byte
        Public digitalInputFuelComp() As Short
        Public digitalInputIgnCompEnable As Byte
        Public digitalInputIgnCompFilter As Byte
        Public digitalInputIgnCompInvertFlag As Byte
        Public digitalInputIgnComp() As Short
        Public iacFiveWireUserOtherPortsFlag As Byte
        Public iacAdaptiveEnable As Byte
        Public iacAdaptiveMinTemp As Short
        Public iacAdaptivePosition As Short
        Public iacAdaptiveMaxTemp As Short
        Public decelBaseArray() As Short
        Public decelRateArray() As Short
        Public accelMinLoad As Short
        Public decelMinRpm As Short
        Public iacRangeExtender As Byte
        Public decelTimeArray() As Short
        Public decelLoadCompArray() As Short
        Public decelTempCompArray() As Short
        Public decelRpmCompArray() As Short
        Public iacUpdateRatePark As UShort
        Public iacUpdateRateIncrease As UShort
        Public iacUpdateRateDecrease As UShort
        Public accelFilterType As Byte
        Public digitalOutputOverCurrentOverrideFlag As Byte
        Public iacResetHomeChannel As Byte
        Public otherIpAddress() As Byte
        Public otherIpEnable As Byte
        ''' <summary>
        ''' The four point counts are Integers held separately from the arrays they sit beside; the
        ''' structure itself does not tie a count to any array's length.
        ''' </summary>
        Public mapCompPoints As Integer
        Public baroFuelCompPoints As Integer
        Public batteryFuelCompPoints As Integer
        Public baroIgnCompPoints As Integer
        Public alFuelCompArray() As Short
        Public alIgnitionCompArray() As Short
        Public alLoadArray() As Short
        Public alTempType As Byte
        Public alRevLimitRpmDeadBand As Short
        Public alRevLimitRpm As Short
        ''' <summary>
        ''' The etc sensor fields use Integer and Single arrays, unlike the Short arrays used for
        ''' most other tables here.
        ''' </summary>
        Public etcSensorChannel() As Integer
        Public etcSensorHighRange() As Single
        Public etcSensorLowRange() As Single
        Public etcSensor0Percent() As Single
        Public etcSensor100Percent() As Single
        Public etcPpsToDesiredTpsArray() As Short
        Public etcEnable As Integer
        Public etcMode As Byte
        Public etcPwmChannel As Byte
        Public etcDirectionChannel As Byte
        Public etcManualDirection As Integer
        Public etcManualValue As Integer
        Public etcDriverStatusChannel As Byte
        Public etcGainP As Integer
        Public etcGainI As Integer
        Public etcGainD As Integer
        Public etcTpsHomePercent As Byte
        Public alEnable As Byte
        Public alType As Byte
        Public alArmChannel As Byte
        Public alArmInvertFlag As Byte
        Public alArmValue As Short
        Public alStartChannel As Byte
        Public alStartInvertFlag As Byte
        Public alStartValue As Short
        Public alTempLimit As Short
        Public basicModeIdleRpmAdder As Short
    End Structure
    ''' <summary>
    ''' Tuning tables: fuel, ignition and desired lambda each hold raw UShort cells, a Color array
    ''' and a Single array, all two-dimensional, with rpm and load axes kept beside them.
    ''' </summary>
    Public Structure arrayDataType
        Public Structure fuelStruct
            ''' <summary>
            ''' raw and cal are separate arrays, and the structure does not compute one from the
            ''' other, so editing raw leaves cal as it was until code recomputes it.
            ''' </summary>
            Public raw(,) As UShort
            ''' <summary>
            ''' backgroundColor is its own array; a cell without an assigned colour holds
            ''' Color.Empty.
            ''' </summary>
            Public backgroundColor(,) As Color
            Public format As String
            Public cal(,) As Single
        End Structure
        Public Structure ignitionStruct
            Public raw(,) As UShort
            Public backgroundColor(,) As Color
            Public cal(,) As Single
            Public format As String
        End Structure
        Public Structure desiredLambdaStruct
            Public raw(,) As UShort
            Public backgroundColor(,) As Color
            Public format As String
            Public cal(,) As Single
        End Structure
        Public loadLabels() As String
        ''' <summary>
        ''' The rpm and load axes are UShort, so axis values cannot be negative; rpmPoints and
        ''' loadPoints are separate Integers.
        ''' </summary>
        Public rpmArray() As UShort
        Public rpmFormat As String
        Public loadArray() As UShort
        ''' <summary>
        ''' rpmPoints and loadPoints are not derived from the arrays' lengths, so code that resizes
        ''' rpmArray or loadArray must update them itself.
        ''' </summary>
        Public rpmPoints As Integer
        Public loadPoints As Integer
        Public fuel As fuelStruct
        Public ignition As ignitionStruct
        Public desiredLambda As desiredLambdaStruct
        ''' <summary>
        ''' The three Swapped arrays are further UShort arrays, separate from fuel.raw, ignition.raw
        ''' and desiredLambda.raw; writing one never updates its partner.
        ''' </summary>
        Public fuelSwapped(,) As UShort
        Public ignitionSwapped(,) As UShort
        Public desiredLambdaSwapped(,) As UShort
        Public rpmLabels() As String
        Public infoString As String
        ''' <summary>
        ''' The correction values are signed Shorts, so a cell can hold a negative correction, while
        ''' the matching flag array is Byte.
        ''' </summary>
        Public lambdaCorrectionFlagArray(,) As Byte
        Public lambdaCorrectionArray(,) As Short
        Public lambdaCorrectionFlagSwapped(,) As Byte
        Public infoStringArray() As Byte
        Public lambdaCorrectionSwapped(,) As Short
        Public passwordArray() As Byte
        Public passwordGuessArray() As Byte
        ''' <summary>
        ''' rpmMax and rpmMin are Singles even though rpmArray is UShort, so they can hold
        ''' fractional or negative values the axis cannot.
        ''' </summary>
        Public rpmMax As Single
        Public rpmMin As Single
        Public loadFormat As String
    End Structure
    ''' <summary>
    ''' Values declared as channelStruct carry their own format, unit, label and cell; the rest,
    ''' such as uavCylinderTemp1 or tpsVolts, are bare numbers with none of these.
    ''' </summary>
    Public Structure RealTimeDataType
        ''' <summary>One live value: calibrated and raw, how it is shown, and the grid cells that show it.</summary>
        Public Structure channelStruct
            ''' <summary>
            ''' Label and data each get their own row and column. All four default to 0, so a
            ''' channel whose cell was never set points at row 0, column 0 rather than at no cell.
            ''' </summary>
            Public Structure cellStruct
                Public rowLabel As Integer
                Public colLabel As Integer
                Public rowData As Integer
                Public colData As Integer
            End Structure
            ''' <summary>
            ''' cal and raw are both Single, while userRaw is a Short and userValue a Single.
            ''' </summary>
            Public cal As Single
            Public raw As Single
            ''' <summary>
            ''' format and unit start as Nothing; a Nothing format passed to numeric ToString gives
            ''' the "G" format.
            ''' </summary>
            Public format As String
            Public unit As String
            Public label As String
            Public numBytes As Integer
            Public userRaw As Short
            Public userValue As Single
            ''' <summary>
            ''' cell is a nested structure, so copying a channelStruct copies its cell position with
            ''' it.
            ''' </summary>
            Public cell As cellStruct
        End Structure
        Public rpm As channelStruct
        Public tps As channelStruct
        Public battery As channelStruct
        ''' <summary>
        ''' These uav readings are plain Singles, so they have no format, unit or cell of their own.
        ''' </summary>
        Public uavCylinderTemp1 As Single
        Public water As channelStruct
        Public uavCylinderTemp2 As Single
        Public uavExhaustTemp1 As Single
        Public uavExhaustTemp2 As Single
        Public uavFuelFlow As Single
        Public uavFuelConsumption As Single
        Public uavFuelCorrectionFactor As Single
        Public uavMapUnits As Single
        Public map As channelStruct
        Public barometer As channelStruct
        ''' <summary>
        ''' The wheel speed arrays are Nothing until sized, as are every other array in this
        ''' structure.
        ''' </summary>
        Public tcDrivenWheelSpeed() As Single
        Public tcNonDrivenWheelSpeed() As Single
        Public tcIgnitionCutPercent As Byte
        Public tcWheelSpeedRateOfChange As Single
        Public tcDesiredValue As Single
        Public tcSlipPercent As Single
        Public tcState As Byte
        Public fuel As channelStruct
        Public fuelAngle As Single
        Public ignition As channelStruct
        Public chargeTime As Integer
        Public numberOfCoils As Byte
        Public numberOfInjectors As Byte
        Public p2SystemStatus As Byte
        Public digitalOutputEnable1 As Byte
        Public digitalOutputEnable2 As Byte
        Public p2InjectorStatus As Byte
        ''' <summary>
        ''' Each status Byte holds eight bits, so only BIT0 to BIT7 can match; for systemStatus1 =
        ''' 5, 5 And BIT2 is 4 and 5 And BIT1 is 0, and BIT8 or higher always gives 0.
        ''' </summary>
        Public systemStatus1 As Byte
        Public p2CoilStatus As Byte
        Public sensorHighStatus As Byte
        Public sensorLowStatus As Byte
        Public systemTemperature As channelStruct
        Public digitalOutputCurrent As channelStruct
        Public stackSpace As Integer
        Public startingCompState As Byte
        Public startingCompTemp As Short
        Public startingCompPercentAfterStart As Short
        Public startingCompPercentBeforeStart As Short
        Public startingCompTime As Single
        Public startingCompDecayTime As Single
        Public startingCompDelayTime As Single
        Public startingCompPrimingPulse As Integer
        Public p2CrankStatus As Byte
        Public crankErrorCount As Byte
        Public pulse2SyncFlag As Byte
        ''' <summary>
        ''' userAnalog holds channelStruct elements, so read-modify-write must go through
        ''' userAnalog(i) itself, because a local copy leaves the stored element unchanged.
        ''' </summary>
        Public userAnalog() As channelStruct
        Public slSpeed As Integer
        Public slState As Byte
        Public lookupLoad1Fuel As Byte
        Public lookupLoad2Fuel As Byte
        Public lookupRpm1Fuel As Byte
        Public lookupRpm2Fuel As Byte
        Public lookupLoad1 As Byte
        Public lookupLoad2 As Byte
        Public lookupRpm1 As Byte
        Public lookupRpm2 As Byte
        Public user1Temp As channelStruct
        Public user2Temp As channelStruct
        Public digitalInputFrequency() As channelStruct
        Public air As channelStruct
        Public timeCounter As Integer
        Public iacPosition As Integer
        ''' <summary>
        ''' digitalInput is a Byte array, not Boolean, so each element can hold any value from 0 to
        ''' 255.
        ''' </summary>
        Public digitalInput() As Byte
        Public lambda1 As channelStruct
        Public lambda2 As channelStruct
        Public tpsVolts As Single
        Public oilInjectionPulsePerMin As Integer
        Public lcTime As Single
        Public lcState As Byte
        Public lcRevLimitRpm As Short
        Public fuelDisable As Integer
        Public ignitionDisable As Integer
        ''' <summary>
        ''' The pwm arrays are separate, and nothing here keeps their lengths in step with one
        ''' another.
        ''' </summary>
        Public pwmTime() As Single
        Public pwmState() As Byte
        Public pwmCtrlDesired() As Short
        Public pwmCtrlMeasured() As Short
        Public pwmCtrlError() As Short
        Public pwmFeedForward() As Byte
        Public pwmDuty() As Byte
        Public lambdaControlDisable1 As Byte
        Public lambdaControlDisable2 As Byte
        Public lambdaTransportDelay As Short
        Public tpsRateOfChange As Short
        Public lambdaControlTempUnits As Single
        Public lambdaControlStartupDelayCounter As Integer
        Public lambdaControlDesiredLambda As channelStruct
        Public mafInput As Short
        Public maf As channelStruct
        Public duty As channelStruct
        Public mafLoad As channelStruct
        Public extra As channelStruct
        ''' <summary>
        ''' pwmXindex and pwmYindex are two-dimensional Byte arrays, so each index lies in 0 to 255.
        ''' </summary>
        Public pwmXindex(,) As Byte
        Public pwmYindex(,) As Byte
        Public UIextraD() As Integer
        Public SIextraD() As Short
        Public userInput() As Boolean
        Public userOutput() As Boolean
        Public stagedFlag As Byte
        Public systemStatus2 As Byte
        Public p2ConfigStatus3 As Byte
        Public random2SyncFlag As Byte
        Public fuelDisableUserInputs As Byte
        Public primarySoftRevLimitFlag As Byte
        Public secondarySoftRevLimitFlag As Byte
        Public boostSoftRevLimitFlag As Byte
        Public p2ConfigStatus1 As Byte
        Public p2ConfigStatus2 As Byte
        ''' <summary>
        ''' The latched status bytes are fields separate from sensorHighStatus and sensorLowStatus;
        ''' writing one does not change the other.
        ''' </summary>
        Public sensorHighStatusLatched As Byte
        Public sensorLowStatusLatched As Byte
        Public rpmRateOfChange As Short
        Public mapRateOfChange As Short
        Public fireOnToothEdgeFlag As Byte
        Public mafLoadRate As Single
        Public iacRpm As Short
        Public inputStatus As Byte
        Public output1Status As Byte
        Public output2Status As Byte
        Public dataAcqPage As Integer
        Public dataAcqWrapFlag As Byte
        Public ignitionDisableUserInputs As Byte
        Public totalCrankErrors As Integer
        Public otherStatus As Byte
        Public iacLoad As Short
        Public iacState As Byte
        Public iacTemp As Short
        Public iacDesiredPosition As Short
        Public iacStartPosition As Short
        Public iacTargetRpm As Short
        Public iacNominalPosition As Short
        Public iacParkPosition As Short
        Public iacIgnitionComp As Single
        Public accelState As Byte
        Public accelBaseComp As Single
        Public accelTime As Single
        Public accelLoadComp As Single
        Public accelTempComp As Single
        Public accelRpmComp As Single
        Public accelInput As Single
        Public accelInputRateOfChange As Short
        Public accelInputRateOfChangePeak As Short
        Public accelRpm As Short
        Public accelTemp As Single
        Public accelFuelCompPeak As Short
        Public fuelPumpOnFlag As Byte
        Public fuelPumpDelayFalg As Byte
        Public fuelPumpDisable2 As Byte
        Public fuelPumpDisable1 As Byte
        Public testInjectorCounter As Integer
        Public testInjectorStatus As Byte
        Public dataAcqSubSector As Integer
        Public dataAcqSubSubSector As Byte
        Public iacAdaptiveOffset As Short
        Public alState As Byte
        Public basicModeFuelComp As Integer
        Public basicModeIgnitionComp As Integer
        ''' <summary>
        ''' The three Old bytes are independent of p2ConfigStatus1 to p2ConfigStatus3; nothing here
        ''' copies the current values into them.
        ''' </summary>
        Public p2ConfigStatus1Old As Byte
        Public p2ConfigStatus2Old As Byte
        Public p2ConfigStatus3Old As Byte
        Public systemBusVoltage As channelStruct
    End Structure
    ''' <summary>
    ''' Every factor is a signed Short, so each can be negative. The four arrays are Nothing until
    ''' sized.
    ''' </summary>
    Public Structure FactorsDataType
        Public tcIgnitionComp As Short
        Public startingFuelComp As Short
        Public lcIgnitionComp As Short
        Public lambda1Stf As Short
        Public lambda2Stf As Short
        Public lambdaLtf As Short
        ''' <summary>
        ''' The per-user and per-cylinder arrays follow the same rule as other array fields: they
        ''' must be sized before any element is read or written.
        ''' </summary>
        Public userFuelComp() As Short
        Public userIgnitionComp() As Short
        Public cylinderCompFuel() As Short
        Public cylinderCompIgnition() As Short
        Public accelFuelComp As Short
        Public airTempFuelComp As Short
        Public waterTempFuelComp As Short
        Public barometerFuelComp As Short
        Public mapFuelComp As Short
        Public digitalInputFuelComp As Short
        Public airTempIgnitionComp As Short
        Public waterTempIgnitionComp As Short
        Public iacIgnitionComp As Short
        Public digitalInputIgnComp As Short
        Public fuelOpenTimeLookup As Short
        Public batteryVoltFuelComp As Short
        Public ignitionAngleLookup As Short
    End Structure

' Window ids: saveWindow index and windowWithFocus value of each window. SetupAllWindows opens
' Case n as id n + 1, and each form sets its own windowNumber to the same id.
Partial Module frmGlobal
    ''' <summary>
    ''' The ids are not contiguous: no constant uses 31, 51, 58 or 77, and 36, 83 and 84 appear only
    ''' in the enums below. No two ids share a value, and the largest is 88, so an array indexed by
    ''' id needs an upper bound of at least 88.
    ''' </summary>
    Public Const FUEL_GRID As Integer = 1
    Public Const DATA_DISPLAY As Integer = 3
    Public Const IGNITION_GRID As Integer = 2
    Public Const PLOT_DISPLAY As Integer = 26
    Public Const SETUP_DISPLAY As Integer = 4
    Public Const COMP_DISPLAY As Integer = 9
    Public Const ACCEL_DISPLAY As Integer = 10
    Public Const CANBUS_WINDOW As Integer = 78
    Public Const TRIGGER_WINDOW As Integer = 8
    Public Const CYLINDER_IGNITION_WINDOW As Integer = 11
    Public Const CYLINDER_FUEL_WINDOW As Integer = 68
    Public Const ANALOG1_WINDOW As Integer = 52
    Public Const TABLE_WINDOW As Integer = 15
    Public Const DIGITAL_INPUT_WINDOW As Integer = 13
    Public Const DIGITAL_OUTPUT_WINDOW As Integer = 14
    Public Const OUTPUT_DIAGNOSTICS_WINDOW As Integer = 7
    Public Const DIGITAL_NAMES_WINDOW As Integer = 69
    Public Const FUEL_3D_WINDOW As Integer = 5
    Public Const IGNITION_3D_WINDOW As Integer = 6
    Public Const LAMBDA_CORRECTION_3D_WINDOW As Integer = 29
    Public Const LAMBDA_DESIRED_3D_WINDOW As Integer = 28
    Public Const FUEL_FACTORS As Integer = 16
    Public Const IGNITION_FACTORS As Integer = 17
    Public Const STATUS_WINDOW As Integer = 18
    Public Const STATUS1_WINDOW As Integer = 70
    Public Const DATA_ACQ_WINDOW As Integer = 21
    Public Const INPUT_DIAGNOSTIC_WINDOW As Integer = 22
    Public Const IAC_WINDOW As Integer = 23
    Public Const KNOCK_WINDOW As Integer = 85
    Public Const START_WINDOW As Integer = 76
    Public Const YFZ_WINDOW As Integer = 24
    Public Const LAMBDA_MANUAL_WINDOW As Integer = 25
    Public Const LAMBDA_DESIRED_GRID As Integer = 19
    Public Const LAMBDA_ARRAY_WINDOW As Integer = 27
    Public Const SENSOR_DISPLAY As Integer = 32
    Public Const DATA_USER_WINDOW As Integer = 33
    Public Const SETUP_USER_WINDOW As Integer = 34
    Public Const PEAK_HOLD_WINDOW As Integer = 35
    Public Const SYSTEM_COLORS_WINDOW As Integer = 20
    Public Const NOTES_WINDOW As Integer = 45
    Public Const FUEL_ANGLE_WINDOW As Integer = 50
    Public Const TRACTION_CONTROL_WINDOW As Integer = 53
    Public Const LAUNCH_CONTROL_WINDOW As Integer = 79
    Public Const ANTI_LAG_WINDOW As Integer = 86
    Public Const UAV_WINDOW As Integer = 80
    Public Const SECONDARY_TABLE_WINDOW As Integer = 54
    Public Const EXTRA_WINDOW As Integer = 55
    Public Const GRAPH2D_WINDOW As Integer = 56
    Public Const GRAPH3D_WINDOW As Integer = 57
    Public Const COMP_MAP_WINDOW As Integer = 59
    Public Const LIGHT_WINDOW As Integer = 12
    ''' <summary>
    ''' PWM0_WINDOW to PWM7_WINDOW are consecutive, 37 to 44, so PWM0_WINDOW + n gives the nth one
    ''' for n from 0 to 7; PWM0_WINDOW + 3 is 40, PWM3_WINDOW.
    ''' </summary>
    Public Const PWM0_WINDOW As Integer = 37
    Public Const PWM1_WINDOW As Integer = 38
    Public Const PWM2_WINDOW As Integer = 39
    Public Const PWM3_WINDOW As Integer = 40
    Public Const PWM4_WINDOW As Integer = 41
    Public Const PWM5_WINDOW As Integer = 42
    Public Const PWM6_WINDOW As Integer = 43
    Public Const PWM7_WINDOW As Integer = 44
    ''' <summary>
    ''' COMP0_WINDOW to COMP3_WINDOW run 46 to 49 with no gap, so COMP0_WINDOW + n works the same
    ''' way for n from 0 to 3.
    ''' </summary>
    Public Const COMP0_WINDOW As Integer = 46
    Public Const COMP1_WINDOW As Integer = 47
    Public Const COMP2_WINDOW As Integer = 48
    Public Const COMP3_WINDOW As Integer = 49
    ''' <summary>
    ''' USER0_WINDOW to USER7_WINDOW are 60 to 67, consecutive, so USER0_WINDOW + n gives the nth
    ''' for n from 0 to 7.
    ''' </summary>
    Public Const USER0_WINDOW As Integer = 60
    Public Const USER1_WINDOW As Integer = 61
    Public Const USER2_WINDOW As Integer = 62
    Public Const USER3_WINDOW As Integer = 63
    Public Const USER4_WINDOW As Integer = 64
    Public Const USER5_WINDOW As Integer = 65
    Public Const USER6_WINDOW As Integer = 66
    Public Const USER7_WINDOW As Integer = 67
    Public Const DATA_EXPANDER_WINDOW As Integer = 71
    ''' <summary>
    ''' DISPLAY0_WINDOW to DISPLAY2_WINDOW are 72 to 74.
    ''' </summary>
    Public Const DISPLAY0_WINDOW As Integer = 72
    Public Const DISPLAY1_WINDOW As Integer = 73
    Public Const DISPLAY2_WINDOW As Integer = 74
    Public Const SPEED_LIMIT_WINDOW As Integer = 81
    Public Const CHARGE_TIME_WINDOW As Integer = 82
    Public Const SLIDER_WINDOW As Integer = 75
    Public Const DIGITAL_INPUT_MODIFY_WINDOW As Integer = 87
    Public Const OIL_INJECT_WINDOW As Integer = 88
    ''' <summary>
    ''' TABLE_0B sits at 30, between LAMBDA_CORRECTION_3D_WINDOW at 29 and SENSOR_DISPLAY at 32.
    ''' </summary>
    Public Const TABLE_0B As Integer = 30

    ' frm3dPlot data types, as frmGlobal.Fields.vb creates the plots
    Public Const ecmFuel As Integer = 1
    ''' <summary>
    ''' These data-type numbers overlap the window ids, for example ecmFuel and FUEL_GRID are both 1
    ''' and compOrPwm and FUEL_3D_WINDOW are both 5, so a data type and a window id cannot be told
    ''' apart by value and must not be compared with each other.
    ''' </summary>
    Public Const ecmIgnition As Integer = 2
    Public Const ecmLambdaDesired As Integer = 3
    Public Const ecmLambdaCorrection As Integer = 4
    Public Const compOrPwm As Integer = 5
    ' windows whose tables frm3dGraph plots (windowWithFocus)
    Public Const pwm1 As Integer = PWM0_WINDOW
    ''' <summary>
    ''' The names are shifted by one from the window constants: pwm1 is PWM0_WINDOW, 37, and pwm8 is
    ''' PWM7_WINDOW, 44, so pwmN always equals the window numbered N - 1.
    ''' </summary>
    Public Const pwm2 As Integer = PWM1_WINDOW
    Public Const pwm3 As Integer = PWM2_WINDOW
    Public Const pwm4 As Integer = PWM3_WINDOW
    Public Const pwm5 As Integer = PWM4_WINDOW
    Public Const pwm6 As Integer = PWM5_WINDOW
    Public Const pwm7 As Integer = PWM6_WINDOW
    Public Const pwm8 As Integer = PWM7_WINDOW
    ''' <summary>
    ''' airTempCompFuel, coolantTempCompFuel, airTempCompIgn and coolantTempCompIgn are 46 to 49, so
    ''' testing windowWithFocus against one is the same test as against the matching COMPn_WINDOW.
    ''' </summary>
    Public Const airTempCompFuel As Integer = COMP0_WINDOW
    Public Const coolantTempCompFuel As Integer = COMP1_WINDOW
    Public Const airTempCompIgn As Integer = COMP2_WINDOW
    Public Const coolantTempCompIgn As Integer = COMP3_WINDOW
    ''' <summary>
    ''' tcDesired is 53, the same value as TRACTION_CONTROL_WINDOW.
    ''' </summary>
    Public Const tcDesired As Integer = TRACTION_CONTROL_WINDOW

    ''' <summary>
    ''' BITn is 2 to the power n, with one bit set. Combine them with Or and test with And: for a
    ''' value of 10, 10 And BIT1 is 2, so the bit is set, and 10 And BIT2 is 0, so it is clear.
    ''' </summary>
    Public Const BIT0 As Integer = 1
    Public Const BIT1 As Integer = 2
    Public Const BIT2 As Integer = 4
    Public Const BIT3 As Integer = 8
    Public Const BIT4 As Integer = 16
    Public Const BIT5 As Integer = 32
    Public Const BIT6 As Integer = 64
    Public Const BIT7 As Integer = 128
    Public Const BIT8 As Integer = 256
    Public Const BIT9 As Integer = 512
    Public Const BIT10 As Integer = 1024
    Public Const BIT11 As Integer = 2048
    Public Const BIT12 As Integer = 4096
    Public Const BIT13 As Integer = 8192
    Public Const BIT14 As Integer = 16384
    ''' <summary>
    ''' BIT15 is 32768, one above Short's maximum of 32767, so converting it to Short throws
    ''' OverflowException; it fits in Integer or UShort.
    ''' </summary>
    Public Const BIT15 As Integer = 32768

    ' array bounds
    Public Const FUEL_ARRAY_MAX As Integer = 24
    ''' <summary>
    ''' Each MAX is an upper bound, not a count: used as a VB array bound, 24 gives 25 elements, 0
    ''' to 24, and the load bound 25 gives 26.
    ''' </summary>
    Public Const FUEL_ARRAY_MAX_LOAD As Integer = 25
    ''' <summary>
    ''' Ignition and lambda use the same bounds as fuel, 24 and 25, so all three tables have the
    ''' same limits.
    ''' </summary>
    Public Const IGNITION_ARRAY_MAX As Integer = 24
    Public Const IGNITION_ARRAY_MAX_LOAD As Integer = 25
    Public Const LAMBDA_ARRAY_MAX As Integer = 24
    Public Const LAMBDA_ARRAY_MAX_LOAD As Integer = 25
    ''' <summary>
    ''' MAX_UNDO_COUNT is 10.
    ''' </summary>
    Public Const MAX_UNDO_COUNT As Integer = 10
    Public Const EXPANDER_ARRAY_INDEX_MAX As Integer = 11
    ''' <summary>
    ''' The INDEX_MAX values are highest indexes: For i = 0 To ANALOG_INPUT_CHANNEL_INDEX_MAX visits
    ''' 8 channels, the frequency bound 3 gives 4, the expander bound 11 gives 12, and the axis
    ''' bound 4 gives 5.
    ''' </summary>
    Public Const ANALOG_INPUT_CHANNEL_INDEX_MAX As Integer = 7
    Public Const FREQUENCY_INPUT_CHANNEL_INDEX_MAX As Integer = 3
    Public Const DA_TYPE_PAGE_MAX As Integer = 21
    Public Const WINDOW_AXIS_INDEX_MAX As Integer = 4
    ''' <summary>
    ''' Counting from zero, TRIGGER_DIAGNOSTICS_ARRAY_MAX gives 9216 elements and
    ''' TRIGGER_DIAGNOSTICS_ARRAY_INDEX_MAX gives 1152, and 9216 is exactly eight times 1152.
    ''' </summary>
    Public Const TRIGGER_DIAGNOSTICS_ARRAY_MAX As Integer = 9215
    Public Const TRIGGER_DIAGNOSTICS_ARRAY_INDEX_MAX As Integer = 1151

    ''' <summary>
    ''' Both are typed Byte, with the same values as flagType's disabled and enabled, so they
    ''' compare with Byte fields without conversion.
    ''' </summary>
    Public Const DATA_EXPANDER_DISABLE As Byte = 0
    Public Const DATA_EXPANDER_ENABLE As Byte = 1

    ' help topic ids, as the help file maps them
    Public Enum HELP_FILE_TOPICS
        TOPIC_MAIN_MENU = 1000
        BASIC_TUNING = 2000
        ''' <summary>
        ''' The sensor topics are consecutive, 3001 to 3006.
        ''' </summary>
        MP_SENSORS_MAP = 3001
        MP_SENSORS_TPS = 3002
        MP_SENSORS_BAR = 3003
        MP_SENSORS_AIR = 3004
        MP_SENSORS_WATER = 3005
        MP_SENSORS_UNITS = 3006
    End Enum
    ''' <summary>
    ''' An Integer copy of the enum member, 1000, so it can be passed where an Integer is expected
    ''' without a cast; frmGlobal.TOPIC_MAIN_MENU is this constant, and
    ''' frmGlobal.HELP_FILE_TOPICS.TOPIC_MAIN_MENU is the enum member.
    ''' </summary>
    Public Const TOPIC_MAIN_MENU As Integer = HELP_FILE_TOPICS.TOPIC_MAIN_MENU
End Module

''' <summary>
''' basicTuning takes its value, 2000, from HELP_FILE_TOPICS.BASIC_TUNING, so converting between the
''' two enums keeps the number.
''' </summary>
Public Enum HelpFileNumberEnum
    basicTuning = frmGlobal.HELP_FILE_TOPICS.BASIC_TUNING
End Enum

' The forms' own names for their window ids
Public Enum FormEnum
    ''' <summary>
    ''' 83 and 84 have no module constant, so frmFuelBaroCompGrid and frmFuelMapCompGrid are the
    ''' only names here for those ids.
    ''' </summary>
    frmNone = 0
    frmFuelBaroCompGrid = 83
    frmFuelMapCompGrid = 84
End Enum
''' <summary>
''' These enums hold the same integers as the module constants, so CInt(windowNumberEnum.UAV) equals
''' UAV_WINDOW, 80.
''' </summary>
Public Enum windowNumberEnum
    NONE = 0
    UAV = frmGlobal.UAV_WINDOW
End Enum
''' <summary>
''' systemWindowNum is STATUS1_WINDOW, 70, not STATUS_WINDOW, 18.
''' </summary>
Public Enum windowNames
    noWindow = 0
    systemWindowNum = frmGlobal.STATUS1_WINDOW
End Enum
''' <summary>
''' basic is 36, an id no module constant uses; cylinderIgnitionW below is 11 and
''' win_frmDigitalInputModify_Fuel_Ign is 87.
''' </summary>
Public Enum windowNumberEnumType
    basic = 36
End Enum
Public Enum FormWindowNumber
    none = 0
    cylinderIgnitionW = frmGlobal.CYLINDER_IGNITION_WINDOW
End Enum
Public Enum WindowName
    win_None = 0
    win_frmDigitalInputModify_Fuel_Ign = frmGlobal.DIGITAL_INPUT_MODIFY_WINDOW
End Enum

''' <summary>
''' With no explicit values, these take 0 to 4 in declaration order: Ok 0, critical 1, YesNo 2,
''' YesNoCancel 3 and FindEcu 4. They are not tied to MsgBoxStyle values, so a cast to MsgBoxStyle
''' does not keep their meaning.
''' </summary>
Public Enum myMsgBoxType
    Ok
    critical
    YesNo
    YesNoCancel
    FindEcu
End Enum

' Answers keep MsgBoxResult's values: the Find ECU callers read Direct as Abort and Networked as Retry.
Public Enum myMsgBoxAnswer
    ''' <summary>
    ''' The remaining members equal their MsgBoxResult values, Cancel 2, Yes 6 and No 7; Ok, 1, and
    ''' Ignore, 5, have no member, so casting either gives an unnamed value.
    ''' </summary>
    Cancel = MsgBoxResult.Cancel
    Direct = MsgBoxResult.Abort
    Networked = MsgBoxResult.Retry
    Yes = MsgBoxResult.Yes
    No = MsgBoxResult.No
End Enum

' Byte codes that the version 3 tuning file reader (oldCode.ReadDataV3.vb) casts its fields to.
Public Enum flagType As Byte
    ''' <summary>
    ''' Any Byte other than 0 or 1 still casts to these enums without error but matches neither
    ''' member, so a Select Case over disabled and enabled falls through for it.
    ''' </summary>
    disabled = 0
    enabled = 1
End Enum
Public Enum enableFlagType As Byte
    disabled = 0
    enabled = 1
End Enum
Public Enum everyOtherRevOpenTimeType As Byte
    disabled = 0
    enabled = 1
End Enum
Public Enum EnumLambdaSensorType As Byte
    ''' <summary>
    ''' Only none, 0, is named in these enums; any other Byte still converts, and ToString then
    ''' gives its digits, so CType(3, EnumFilter).ToString() is "3".
    ''' </summary>
    none = 0
End Enum
Public Enum DataAcqAndOrType As Byte
    ''' <summary>
    ''' andType is 0 and orType is 1; a Byte of any other value casts to neither.
    ''' </summary>
    andType = 0
    orType = 1
End Enum
''' <summary>
''' EnumFilter and filterType have the same single member but are different types, so under Option
''' Strict one converts to the other only through CType.
''' </summary>
Public Enum EnumFilter As Byte
    none = 0
End Enum
Public Enum filterType As Byte
    none = 0
End Enum
Public Enum cylinderType As Byte
    none = 0
End Enum
''' <summary>
''' Like the enums above, each iac enum names only none; its Byte underlying type matches the Byte
''' width of engineDataType's iacType, iacStepRateType, iacPowerLevelType and iacMode fields.
''' </summary>
Public Enum EnumIacType As Byte
    none = 0
End Enum
Public Enum EnumIacStepRateType As Byte
    none = 0
End Enum
Public Enum EnumIacPowerLevelType As Byte
    none = 0
End Enum
Public Enum EnumIacMode As Byte
    none = 0
End Enum
