' Packs the engine setup held in engineData into one fixed-layout byte frame, sends it to the ECU
' over UDP, and returns whether CheckForOK accepts the reply. The frame is a six-byte header
' followed by setup fields at fixed byte offsets. Each 16-bit value is split across two slots
' through the HighByte/LowByte helpers, using the SI variants for signed values. Positions come
' from offset arithmetic on i1 and cnt: i1 is rebased once mid-frame and then set outright to 296,
' so resizing a group shifts every field after it up to that reset. It reads the shared ecuOnline
' flag first and sets the shared dataChangedFlag before anything is sent.
Option Strict Off
Option Explicit On
Partial Module frmEthernet
	
	' ===============================================================================
	Public Function WriteSetupBlock() As Boolean
		
		' variable declarations
		Dim i1 As Integer
		' Payload length: it is written into header bytes 4 and 5, and the array adds six header
		' slots on top of it.
		Dim nn As UShort
		' cnt is used in two ways. In the thermistor loop it is an offset relative to i1;
		' afterwards it holds the absolute index where the password starts.
		Dim cnt As Integer
		' i2 and j2 index the thermistor table and the password array; they carry no state between
		' the two loops.
		Dim i2 As Integer
		Dim j2 As Integer


		
		' assume a failure condition
		WriteSetupBlock = False
		
		' exit this routine if ecu is not online
		If (Not ecuOnline) Then
			' When the ECU is offline the function reports success without sending anything, and
			' dataChangedFlag is left as it was, so callers cannot tell a skipped write from an
			' acknowledged one.
			WriteSetupBlock = True
			Exit Function
		End If
		
		
		' set the data changed flag
		dataChangedFlag = True
		
		' load the data array to be transmitted
		nn = 350
		' VB's Dim takes an upper bound, so this array has 357 elements (indices 0 to 356). Every
		' element starts at zero, so any slot the code never assigns goes out as 0.
		Dim txArray(nn + 6) As Byte
		
		' header information
		txArray(0) = Asc("P")
		txArray(1) = Asc("E")
		txArray(2) = &H1E
		txArray(3) = Asc("|")
		' The payload length is sent with the HighByteUI result first and the LowByteUI result
		' second, the same ordering every two-byte field below follows.
		txArray(4) = HighByteUI(nn)
		txArray(5) = LowByteUI(nn)
		' Payload offsets are relative to i1, so a field written at i1 + k lands at absolute index
		' 6 + k until i1 is rebased after the thermistor table.
		i1 = 6
		
		' data bytes
		txArray(i1 + 0) = engineData.systemTempType
		txArray(i1 + 1) = engineData.systemPressureType
		' With Option Strict Off, fields that are not already Byte are converted at run time
		' whether or not CByte is written. A value outside 0 to 255 raises an OverflowException
		' here instead of being truncated, and that aborts the whole write.
		txArray(i1 + 2) = CByte(engineData.modelSpecificSetup)
		txArray(i1 + 3) = engineData.loadType
		txArray(i1 + 4) = engineData.numberOfTachPulsesType
		txArray(i1 + 5) = engineData.numberOfCylindersType
		txArray(i1 + 6) = engineData.mapSensorType
		txArray(i1 + 7) = engineData.tpsSensorType
		txArray(i1 + 8) = engineData.airTempSensorType
		txArray(i1 + 9) = engineData.waterTempSensorType
		txArray(i1 + 10) = engineData.triggerWheelType
		txArray(i1 + 11) = engineData.triggerSensorType
		txArray(i1 + 12) = engineData.syncPulsesType
		txArray(i1 + 13) = engineData.syncSensorType
		txArray(i1 + 14) = engineData.injectionType
		txArray(i1 + 15) = engineData.openTimeRangeType
		txArray(i1 + 16) = engineData.ignitionType
		txArray(i1 + 17) = engineData.fuelCompMapEnable
		txArray(i1 + 18) = engineData.ignitionCompMapEnable
		txArray(i1 + 19) = engineData.smartCoilEnable
		txArray(i1 + 20) = engineData.everyOtherRevOpenTimeEnable
		' A two-byte field occupies two consecutive slots: this one is at absolute indices 27 and
		' 28, high part first.
		txArray(i1 + 21) = HighByteUI(engineData.everOtherRevOpenTime)
		txArray(i1 + 22) = LowByteUI(engineData.everOtherRevOpenTime)
		txArray(i1 + 23) = engineData.floodClearEnable
		txArray(i1 + 24) = HighByteUI(engineData.tpsSensorMaxVolts)
		txArray(i1 + 25) = LowByteUI(engineData.tpsSensorMaxVolts)
		txArray(i1 + 26) = HighByteUI(engineData.tpsSensorMinVolts)
		txArray(i1 + 27) = LowByteUI(engineData.tpsSensorMinVolts)
		txArray(i1 + 28) = HighByteUI(engineData.minOpenTime)
		txArray(i1 + 29) = LowByteUI(engineData.minOpenTime)
		txArray(i1 + 30) = HighByteUI(engineData.peakCurrent)
		txArray(i1 + 31) = LowByteUI(engineData.peakCurrent)
		txArray(i1 + 32) = HighByteUI(engineData.holdCurrent)
		txArray(i1 + 33) = LowByteUI(engineData.holdCurrent)
		txArray(i1 + 34) = engineData.peakAndHoldEnable
		txArray(i1 + 35) = CByte(engineData.syncTooth)
		txArray(i1 + 36) = HighByteSI(engineData.fuelAngle)
		txArray(i1 + 37) = LowbyteSI(engineData.fuelAngle)
		txArray(i1 + 38) = engineData.fuelEnable
		txArray(i1 + 39) = engineData.fuelCompAirEnable
		txArray(i1 + 40) = engineData.fuelCompWaterEnable
		txArray(i1 + 41) = engineData.fuelCompBatteryEnable
		txArray(i1 + 42) = engineData.fuelCompStartingEnable
		txArray(i1 + 43) = engineData.fuelCompAccelEnable
		txArray(i1 + 44) = engineData.fuelCompDecelEnable
		txArray(i1 + 45) = engineData.ignitionEnable
		txArray(i1 + 46) = engineData.ignitionCompAirEnable
		txArray(i1 + 47) = engineData.ignitionCompWaterEnable
		txArray(i1 + 48) = engineData.ignitionCompStartingEnable
		txArray(i1 + 49) = CByte(engineData.primaryRevLimitType)
		txArray(i1 + 50) = HighByteUI(engineData.primaryRevLimitRpm)
		txArray(i1 + 51) = LowByteUI(engineData.primaryRevLimitRpm)
		txArray(i1 + 52) = CByte(engineData.secondaryRevLimitType)
		txArray(i1 + 53) = HighByteUI(engineData.secondaryRevLimitRpm)
		txArray(i1 + 54) = LowByteUI(engineData.secondaryRevLimitRpm)
		txArray(i1 + 55) = engineData.triggerFilterType
		txArray(i1 + 56) = HighByteUI(engineData.fuelPumpPrimeTime)
		txArray(i1 + 57) = LowByteUI(engineData.fuelPumpPrimeTime)
		txArray(i1 + 58) = engineData.missingToothSensitivityType
		txArray(i1 + 59) = engineData.canBusRate
		' canBusChannelList is not stored in index order. Entries 0 and 1 go here, 2 and 3 at
		' offsets 107 and 108, 5 at 119 and 4 at 181, so each entry's slot is fixed by its offset,
		' not its index.
		txArray(i1 + 60) = engineData.canBusChannelList(0)
		txArray(i1 + 61) = engineData.canBusChannelList(1)
		txArray(i1 + 62) = engineData.fuelCompStartingEnable
		txArray(i1 + 63) = HighByteSI(engineData.barometerLoadMax)
		' The low byte goes through LowbyteSI, the same signed handling as its high byte.
		txArray(i1 + 64) = LowbyteSI(engineData.barometerLoadMax)
		txArray(i1 + 65) = HighByteUI(engineData.barometerRpmMax)
		txArray(i1 + 66) = LowByteUI(engineData.barometerRpmMax)
		txArray(i1 + 67) = HighByteUI(engineData.barometerDelayTime)
		txArray(i1 + 68) = LowByteUI(engineData.barometerDelayTime)
		txArray(i1 + 69) = HighByteSI(engineData.startingIgnitionAngle)
		txArray(i1 + 70) = LowbyteSI(engineData.startingIgnitionAngle)
		txArray(i1 + 71) = HighByteUI(engineData.pulse2SyncDelta)
		txArray(i1 + 72) = LowByteUI(engineData.pulse2SyncDelta)
		txArray(i1 + 73) = HighByteUI(engineData.pulse2SyncPercent)
		txArray(i1 + 74) = LowByteUI(engineData.pulse2SyncPercent)
		txArray(i1 + 75) = engineData.pulse2syncChannel
		txArray(i1 + 76) = HighByteUI(engineData.pulse2SyncRpm)
		txArray(i1 + 77) = LowByteUI(engineData.pulse2SyncRpm)
		txArray(i1 + 78) = engineData.run2SyncEnable
		txArray(i1 + 79) = engineData.systemDistanceType
		txArray(i1 + 80) = engineData.tachDutyFlag
		txArray(i1 + 81) = HighByteUI(engineData.decelFuelCompRpm)
		txArray(i1 + 82) = LowByteUI(engineData.decelFuelCompRpm)
		txArray(i1 + 83) = HighByteUI(engineData.decelFuelCompMinTpsPercent)
		txArray(i1 + 84) = LowByteUI(engineData.decelFuelCompMinTpsPercent)
		txArray(i1 + 85) = HighByteUI(engineData.decelFuelCompRpmDelta)
		txArray(i1 + 86) = LowByteUI(engineData.decelFuelCompRpmDelta)
		txArray(i1 + 87) = HighByteUI(engineData.lambdaPrimaryStochRatio)
		txArray(i1 + 88) = LowByteUI(engineData.lambdaPrimaryStochRatio)
		txArray(i1 + 89) = HighByteUI(engineData.lambdaSecondaryStochRatio)
		txArray(i1 + 90) = LowByteUI(engineData.lambdaSecondaryStochRatio)
		txArray(i1 + 91) = engineData.lambdaDisplayType
		' Offsets 92 and 93 are always sent as zero, whatever engineData holds.
		txArray(i1 + 92) = CByte(0)
		txArray(i1 + 93) = CByte(0)
		txArray(i1 + 94) = engineData.airTempSensorChannel
		txArray(i1 + 95) = engineData.waterTempSensorChannel
		txArray(i1 + 96) = engineData.barometerRefToManifoldFlag
		txArray(i1 + 97) = engineData.random2SyncEnable
		txArray(i1 + 98) = engineData.canBusType
		txArray(i1 + 99) = engineData.frequencyChannelFilter(0)
		txArray(i1 + 100) = engineData.frequencyChannelFilter(1)
		txArray(i1 + 101) = engineData.frequencyChannelFilter(2)
		txArray(i1 + 102) = engineData.frequencyChannelFilter(3)
		' Only cylinderOrder entries 0 to 3 are sent. cylinderTooth and cylinderOffsetAngle send
		' eight entries each further on.
		txArray(i1 + 103) = engineData.cylinderOrder(0)
		txArray(i1 + 104) = engineData.cylinderOrder(1)
		txArray(i1 + 105) = engineData.cylinderOrder(2)
		txArray(i1 + 106) = engineData.cylinderOrder(3)
		txArray(i1 + 107) = engineData.canBusChannelList(2)
		txArray(i1 + 108) = engineData.canBusChannelList(3)
		txArray(i1 + 109) = engineData.canBusChannelMapping(0)
		txArray(i1 + 110) = engineData.canBusChannelMapping(1)
		txArray(i1 + 111) = engineData.canBusChannelMapping(2)
		txArray(i1 + 112) = engineData.canBusChannelMapping(3)
		txArray(i1 + 113) = engineData.canBusChannelMapping(4)
		txArray(i1 + 114) = engineData.canBusChannelMapping(5)
		txArray(i1 + 115) = engineData.canBusChannelMapping(6)
		txArray(i1 + 116) = engineData.canBusChannelMapping(7)
		txArray(i1 + 117) = engineData.lambda2SensorChannel
		txArray(i1 + 118) = engineData.lambda2FilterType
		txArray(i1 + 119) = engineData.canBusChannelList(5)
		txArray(i1 + 120) = engineData.user1TempEnable
		txArray(i1 + 121) = engineData.user2TempEnable
		' Debug.Print is compiled only into debug builds, so this trace has no effect on the frame
		' or in release builds.
		Debug.Print("WriteSetupBlock " & CStr(engineData.user1TempEnable) & " " & CStr(engineData.user2TempEnable))
		' Offsets 122 through 128 (absolute 128 to 134) are always zero.
		txArray(i1 + 122) = CByte(0)
		txArray(i1 + 123) = CByte(0)
		txArray(i1 + 124) = CByte(0)
		txArray(i1 + 125) = CByte(0)
		txArray(i1 + 126) = CByte(0)
		txArray(i1 + 127) = CByte(0)
		txArray(i1 + 128) = CByte(0)
		txArray(i1 + 129) = HighByteUI(engineData.startingIgnitionRpm)
		txArray(i1 + 130) = LowByteUI(engineData.startingIgnitionRpm)
		' dataAcqSaveList is spread over the frame in groups: 0 to 3 here, 4 to 7 at offsets 173
		' to 176, 8 at 190, 9 to 11 after the thermistor table, then 12 to 14, 15 to 19 and 20 to
		' 21 in the last block.
		txArray(i1 + 131) = engineData.dataAcqSaveList(0)
		txArray(i1 + 132) = engineData.dataAcqSaveList(1)
		txArray(i1 + 133) = engineData.dataAcqSaveList(2)
		txArray(i1 + 134) = engineData.dataAcqSaveList(3)
		txArray(i1 + 135) = engineData.barometerType
		txArray(i1 + 136) = engineData.barometerChannel
		txArray(i1 + 137) = engineData.barometerLatch
		txArray(i1 + 138) = engineData.fuelCompBaroEnable
		txArray(i1 + 139) = engineData.ignitionCompBaroEnable
		txArray(i1 + 140) = engineData.lambda1SensorChannel
		txArray(i1 + 141) = engineData.lambdaSensorType
		txArray(i1 + 142) = engineData.triggerPolarityType
		txArray(i1 + 143) = engineData.triggerPeakType
		txArray(i1 + 144) = engineData.syncPolarityType
		txArray(i1 + 145) = engineData.syncPeakType
		txArray(i1 + 146) = HighByteUI(engineData.primaryRevLimitDeadband)
		txArray(i1 + 147) = LowByteUI(engineData.primaryRevLimitDeadband)
		txArray(i1 + 148) = HighByteUI(engineData.secondaryRevLimitDeadband)
		txArray(i1 + 149) = LowByteUI(engineData.secondaryRevLimitDeadband)
		txArray(i1 + 150) = engineData.dataAcqStartChannel
		txArray(i1 + 151) = engineData.dataAcqStartAndOr
		txArray(i1 + 152) = engineData.dataAcqStartCondition
		' Bounds may be negative, so they go through the signed helpers. The pairs from here to
		' offset 172 run lower bound then upper bound for each sensor.
		txArray(i1 + 153) = HighByteSI(engineData.airTempLowerBounds)
		txArray(i1 + 154) = LowbyteSI(engineData.airTempLowerBounds)
		txArray(i1 + 155) = HighByteSI(engineData.airTempUpperBounds)
		txArray(i1 + 156) = LowbyteSI(engineData.airTempUpperBounds)
		txArray(i1 + 157) = HighByteSI(engineData.waterTempLowerBounds)
		txArray(i1 + 158) = LowbyteSI(engineData.waterTempLowerBounds)
		txArray(i1 + 159) = HighByteSI(engineData.waterTempUpperBounds)
		txArray(i1 + 160) = LowbyteSI(engineData.waterTempUpperBounds)
		txArray(i1 + 161) = HighByteSI(engineData.tpsSensorLowerBounds)
		txArray(i1 + 162) = LowbyteSI(engineData.tpsSensorLowerBounds)
		txArray(i1 + 163) = HighByteSI(engineData.tpsSensorUpperBounds)
		txArray(i1 + 164) = LowbyteSI(engineData.tpsSensorUpperBounds)
		txArray(i1 + 165) = HighByteSI(engineData.mapSensorLowerBounds)
		txArray(i1 + 166) = LowbyteSI(engineData.mapSensorLowerBounds)
		txArray(i1 + 167) = HighByteSI(engineData.mapSensorUpperBounds)
		txArray(i1 + 168) = LowbyteSI(engineData.mapSensorUpperBounds)
		txArray(i1 + 169) = HighByteSI(engineData.barometerLowerBounds)
		txArray(i1 + 170) = LowbyteSI(engineData.barometerLowerBounds)
		txArray(i1 + 171) = HighByteSI(engineData.barometerUpperBounds)
		txArray(i1 + 172) = LowbyteSI(engineData.barometerUpperBounds)
		txArray(i1 + 173) = engineData.dataAcqSaveList(4)
		txArray(i1 + 174) = engineData.dataAcqSaveList(5)
		txArray(i1 + 175) = engineData.dataAcqSaveList(6)
		txArray(i1 + 176) = engineData.dataAcqSaveList(7)
		txArray(i1 + 177) = engineData.dataAcqUpdateCountMax
		txArray(i1 + 178) = engineData.stagedEnable
		txArray(i1 + 179) = engineData.stagedLoadIndex
		txArray(i1 + 180) = engineData.stagedRpmIndex
		txArray(i1 + 181) = engineData.canBusChannelList(4)
		txArray(i1 + 182) = CByte(engineData.boostRevLimitType)
		txArray(i1 + 183) = HighByteUI(engineData.boostRevLimitMap)
		txArray(i1 + 184) = LowByteUI(engineData.boostRevLimitMap)
		txArray(i1 + 185) = HighByteUI(engineData.boostRevLimitDeadband)
		txArray(i1 + 186) = LowByteUI(engineData.boostRevLimitDeadband)
		txArray(i1 + 187) = engineData.pwmFrequencyIndexA
		txArray(i1 + 188) = engineData.pwmFrequencyIndexB
		txArray(i1 + 189) = engineData.engineType
		txArray(i1 + 190) = engineData.dataAcqSaveList(8)
		txArray(i1 + 191) = engineData.modelConfig
		' Offset 192 is the first one free after the fixed fields 0 through 191.
		cnt = 192
		' The 4 by 3 resistance table is written row by row, with i2 outer and j2 inner, as 12
		' two-byte values taking 24 slots (offsets 192 to 215, absolute 198 to 221). For example,
		' entry (1,2) lands at offset 192 + 2*(1*3+2) = 202, absolute 208. cnt ends at 216.
		For i2 = 0 To 3
			' RevD.2 - Add ability to enter thermistor points
			For j2 = 0 To 2
				txArray(i1 + cnt) = HighByteUI(engineData.tempSensorResistance(i2, j2))
				txArray(i1 + cnt + 1) = LowByteUI(engineData.tempSensorResistance(i2, j2))
				cnt += 2
			Next 
		Next 
		' i1 becomes 6 + 216 = 222, so the offsets below restart at zero, covering absolute 222 to
		' 273.
		i1 += cnt
		txArray(i1) = engineData.user1TempSensorType
		txArray(i1 + 1) = engineData.user2TempSensorType
		' Offset 2 of this group (absolute 224) is always zero.
		txArray(i1 + 2) = CByte(0)
		txArray(i1 + 3) = engineData.dataAcqSaveList(9)
		txArray(i1 + 4) = engineData.dataAcqSaveList(10)
		txArray(i1 + 5) = engineData.dataAcqSaveList(11)
		' Calibration points are written upper then lower for each sensor, both signed, at
		' absolute 228 to 235.
		txArray(i1 + 6) = HighByteSI(engineData.mapSensorUpperCal)
		txArray(i1 + 7) = LowbyteSI(engineData.mapSensorUpperCal)
		txArray(i1 + 8) = HighByteSI(engineData.mapSensorLowerCal)
		txArray(i1 + 9) = LowbyteSI(engineData.mapSensorLowerCal)
		txArray(i1 + 10) = HighByteSI(engineData.barometerUpperCal)
		txArray(i1 + 11) = LowbyteSI(engineData.barometerUpperCal)
		txArray(i1 + 12) = HighByteSI(engineData.barometerLowerCal)
		txArray(i1 + 13) = LowbyteSI(engineData.barometerLowerCal)
		txArray(i1 + 14) = HighByteSI(engineData.ignitionAngleMax)
		txArray(i1 + 15) = LowbyteSI(engineData.ignitionAngleMax)
		txArray(i1 + 16) = HighByteSI(engineData.ignitionAngleMin)
		txArray(i1 + 17) = LowbyteSI(engineData.ignitionAngleMin)
		txArray(i1 + 18) = HighByteSI(engineData.dataAcqStartValue)
		txArray(i1 + 19) = LowbyteSI(engineData.dataAcqStartValue)
		txArray(i1 + 20) = engineData.dataAcqStartGreaterLess
		' Eight cylinderTooth entries occupy absolute 243 to 250, and the matching
		' cylinderOffsetAngle entries follow at 251 to 258.
		txArray(i1 + 21) = engineData.cylinderTooth(0)
		txArray(i1 + 22) = engineData.cylinderTooth(1)
		txArray(i1 + 23) = engineData.cylinderTooth(2)
		txArray(i1 + 24) = engineData.cylinderTooth(3)
		txArray(i1 + 25) = engineData.cylinderTooth(4)
		txArray(i1 + 26) = engineData.cylinderTooth(5)
		txArray(i1 + 27) = engineData.cylinderTooth(6)
		txArray(i1 + 28) = engineData.cylinderTooth(7)
		txArray(i1 + 29) = engineData.cylinderOffsetAngle(0)
		txArray(i1 + 30) = engineData.cylinderOffsetAngle(1)
		txArray(i1 + 31) = engineData.cylinderOffsetAngle(2)
		txArray(i1 + 32) = engineData.cylinderOffsetAngle(3)
		txArray(i1 + 33) = engineData.cylinderOffsetAngle(4)
		txArray(i1 + 34) = engineData.cylinderOffsetAngle(5)
		txArray(i1 + 35) = engineData.cylinderOffsetAngle(6)
		txArray(i1 + 36) = engineData.cylinderOffsetAngle(7)
		' Absolute index 259 is always zero.
		txArray(i1 + 37) = 0
		txArray(i1 + 38) = engineData.analogChannelFilter(0)
		txArray(i1 + 39) = engineData.analogChannelFilter(1)
		txArray(i1 + 40) = engineData.analogChannelFilter(2)
		txArray(i1 + 41) = engineData.analogChannelFilter(3)
		txArray(i1 + 42) = engineData.analogChannelFilter(4)
		txArray(i1 + 43) = engineData.analogChannelFilter(5)
		txArray(i1 + 44) = engineData.analogChannelFilter(6)
		txArray(i1 + 45) = engineData.analogChannelFilter(7)
		txArray(i1 + 46) = engineData.airTempFilterType
		txArray(i1 + 47) = engineData.waterTempFilterType
		txArray(i1 + 48) = engineData.mapFilterType
		txArray(i1 + 49) = engineData.tpsFilterType
		txArray(i1 + 50) = engineData.baroFilterType
		txArray(i1 + 51) = engineData.lambda1FilterType
		' cnt is now an absolute index: 222 + 52 = 274, the first password byte.
		cnt = i1 + 52
		' Each password element becomes one byte, starting at 274. Only slots 274 to 295 are free
		' before the fixed block at 296, so at most 22 elements keep all their bytes. Anything
		' past that is overwritten by the user enables, and a shorter password leaves trailing
		' zeros.
		For i2 = 0 To UBound(engineData.basicModePassword)
			txArray(cnt + i2) = CByte(engineData.basicModePassword(i2))
		Next 
		
		
		
		' This is an absolute index, not derived from the running offset, so growth of the earlier
		' groups does not move this block; it would collide with it instead.
		i1 = 296
		' The eight user enable flags go out in order at absolute 296 to 303, followed by
		' dataExpanderMode at 304 and three more save-list entries at 305 to 307.
		txArray(i1 + 0) = engineData.user(0).enable
		txArray(i1 + 1) = engineData.user(1).enable
		txArray(i1 + 2) = engineData.user(2).enable
		txArray(i1 + 3) = engineData.user(3).enable
		txArray(i1 + 4) = engineData.user(4).enable
		txArray(i1 + 5) = engineData.user(5).enable
		txArray(i1 + 6) = engineData.user(6).enable
		txArray(i1 + 7) = engineData.user(7).enable
		txArray(i1 + 8) = engineData.dataExpanderMode
		txArray(i1 + 9) = engineData.dataAcqSaveList(12)
		txArray(i1 + 10) = engineData.dataAcqSaveList(13)
		txArray(i1 + 11) = engineData.dataAcqSaveList(14)
		' i1 becomes 308, the base for the last block.
		i1 += 12
		
		' Out-of-range substitute values are signed pairs, eight sensors in all, at absolute 308
		' to 323.
		txArray(i1) = HighByteSI(engineData.airTempSensorOutOfRangeValue)
		txArray(i1 + 1) = LowbyteSI(engineData.airTempSensorOutOfRangeValue)
		txArray(i1 + 2) = HighByteSI(engineData.waterTempSensorOutOfRangeValue)
		txArray(i1 + 3) = LowbyteSI(engineData.waterTempSensorOutOfRangeValue)
		txArray(i1 + 4) = HighByteSI(engineData.mapSensorOutOfRangeValue)
		txArray(i1 + 5) = LowbyteSI(engineData.mapSensorOutOfRangeValue)
		txArray(i1 + 6) = HighByteSI(engineData.tpsSensorOutOfRangeValue)
		txArray(i1 + 7) = LowbyteSI(engineData.tpsSensorOutOfRangeValue)
		txArray(i1 + 8) = HighByteSI(engineData.barometerSensorOutOfRangeValue)
		txArray(i1 + 9) = LowbyteSI(engineData.barometerSensorOutOfRangeValue)
		txArray(i1 + 10) = HighByteSI(engineData.lambda1SensorOutOfRangeValue)
		txArray(i1 + 11) = LowbyteSI(engineData.lambda1SensorOutOfRangeValue)
		txArray(i1 + 12) = HighByteSI(engineData.lambda2SensorOutOfRangeValue)
		txArray(i1 + 13) = LowbyteSI(engineData.lambda2SensorOutOfRangeValue)
		txArray(i1 + 14) = HighByteSI(engineData.mafSensorOutOfRangeValue)
		txArray(i1 + 15) = LowbyteSI(engineData.mafSensorOutOfRangeValue)
		' Save-list entries 15 to 19 take absolute 324 to 328.
		txArray(i1 + 16) = engineData.dataAcqSaveList(15)
		txArray(i1 + 17) = engineData.dataAcqSaveList(16)
		txArray(i1 + 18) = engineData.dataAcqSaveList(17)
		txArray(i1 + 19) = engineData.dataAcqSaveList(18)
		txArray(i1 + 20) = engineData.dataAcqSaveList(19)
		
		' The analog temperature calibration pairs take absolute 329 to 336, air temperature
		' before water temperature.
		txArray(i1 + 21) = HighByteSI(engineData.airTempAnalogCal1)
		txArray(i1 + 22) = LowbyteSI(engineData.airTempAnalogCal1)
		txArray(i1 + 23) = HighByteSI(engineData.airTempAnalogCal2)
		txArray(i1 + 24) = LowbyteSI(engineData.airTempAnalogCal2)
		txArray(i1 + 25) = HighByteSI(engineData.waterTempAnalogCal1)
		txArray(i1 + 26) = LowbyteSI(engineData.waterTempAnalogCal1)
		txArray(i1 + 27) = HighByteSI(engineData.waterTempAnalogCal2)
		txArray(i1 + 28) = LowbyteSI(engineData.waterTempAnalogCal2)
		' Entries 20 and 21 at absolute 337 and 338 are the last bytes assigned. Indices 339 to
		' 356 keep their initial zeros but are still transmitted.
		txArray(i1 + 29) = engineData.dataAcqSaveList(20)
		txArray(i1 + 30) = engineData.dataAcqSaveList(21)
		
		' send the data block to the ecu
		Dim rxArray() As Byte
		' The full 357-byte array goes out in one call, and the function's result is whatever
		' CheckForOK makes of the reply. dataChangedFlag has already been set, even if the ECU
		' rejects the block.
		rxArray = SendUdpData(txArray, -1)
		
		' check for good response
		WriteSetupBlock = CheckForOK(rxArray)

	End Function
End Module
