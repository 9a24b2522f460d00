' Unpacks one real-time frame of at least 523 bytes into the shared frmGlobal.realTimeData and
' frmGlobal.compFactors records, and sets frmGlobal.usingSecondaryTablesFlag and
' frmGlobal.dataAcquisitionSfmDevice. Each value sits at a fixed byte offset, as one byte or as a
' byte pair with the high byte first, and is then scaled by a fixed divisor or passed through a
' frmGlobal unit helper. After the plain decodes, several fields are corrected from values decoded
' earlier in the same call. These are the fuel disable, the MAP-based acceleration inputs, the
' temperature display unit and the stoichiometric lambda display. The result is then copied into
' frmGlobal.lambdaArray. DecodeUserOutputs, decodeOtherStuff, calPwmCtrlData and CalUserData run
' at fixed points in this sequence, so moving a decode line across one of those calls changes
' whether that call sees this frame's value or the previous frame's.
Partial Module frmEthernet

    '
    '-------------------------------------------------------------------
    ' Decode Receive Byte Array
    '-------------------------------------------------------------------
    '
    Private Sub decodeRealTime(ByVal receiveBytes As Byte())
    
        ' The highest index read below is 522, so 523 bytes is the minimum frame. A Nothing or
        ' shorter array returns at once and writes nothing, so every shared field keeps its value
        ' from the last good frame rather than being partly overwritten.
        If receiveBytes Is Nothing OrElse receiveBytes.Length < 523 Then
            Exit Sub
        End If

        ' Unsigned pairs are built as high*256 + low. The Integer literal 256 widens the Byte
        ' operand, so the product cannot overflow Byte. For example, bytes 0x0B and 0xB8 give
        ' 11*256 + 184 = 3000.
        frmGlobal.realTimeData.rpm.cal = (receiveBytes(4) * 256) + receiveBytes(5)
        ' Temperature and pressure pairs go through the frmGlobal conversion helpers instead of a
        ' fixed divisor, so the display unit is decided there and not in this routine.
        frmGlobal.realTimeData.air.cal = frmGlobal.EcuUnitsToTemperature(SignedIntConversion(receiveBytes(6), receiveBytes(7)))
        frmGlobal.realTimeData.water.cal = frmGlobal.EcuUnitsToTemperature(SignedIntConversion(receiveBytes(8), receiveBytes(9)))
        frmGlobal.realTimeData.tps.cal = SignedIntConversion(receiveBytes(10), receiveBytes(11)) / 10.0
        frmGlobal.realTimeData.map.cal = frmGlobal.EcuUnitsToPressure(SignedIntConversion(receiveBytes(12), receiveBytes(13)))
        ' This value can be overwritten with 0.0 further down when the fuel-disable word decoded
        ' later in the frame is nonzero.
        frmGlobal.realTimeData.fuel.cal = SignedIntConversion(receiveBytes(14), receiveBytes(15)) / 100.0
        ' This is a single byte, so the per-frame count ranges from 0 to 255. The two-byte running
        ' total is decoded separately from bytes 118 and 119.
        frmGlobal.realTimeData.crankErrorCount = receiveBytes(16)
        frmGlobal.realTimeData.ignition.cal = SignedIntConversion(receiveBytes(17), receiveBytes(18)) / 10.0
        frmGlobal.realTimeData.battery.cal = SignedIntConversion(receiveBytes(19), receiveBytes(20)) / 100.0
        ' The eight user analog channels occupy consecutive pairs from byte 21 to byte 36 and are
        ' scaled in thousandths. For example, a decoded 2500 stores 2.5.
        frmGlobal.realTimeData.userAnalog(0).cal = SignedIntConversion(receiveBytes(21), receiveBytes(22)) / 1000.0
        frmGlobal.realTimeData.userAnalog(1).cal = SignedIntConversion(receiveBytes(23), receiveBytes(24)) / 1000.0
        frmGlobal.realTimeData.userAnalog(2).cal = SignedIntConversion(receiveBytes(25), receiveBytes(26)) / 1000.0
        frmGlobal.realTimeData.userAnalog(3).cal = SignedIntConversion(receiveBytes(27), receiveBytes(28)) / 1000.0
        frmGlobal.realTimeData.userAnalog(4).cal = SignedIntConversion(receiveBytes(29), receiveBytes(30)) / 1000.0
        frmGlobal.realTimeData.userAnalog(5).cal = SignedIntConversion(receiveBytes(31), receiveBytes(32)) / 1000.0
        frmGlobal.realTimeData.userAnalog(6).cal = SignedIntConversion(receiveBytes(33), receiveBytes(34)) / 1000.0
        frmGlobal.realTimeData.userAnalog(7).cal = SignedIntConversion(receiveBytes(35), receiveBytes(36)) / 1000.0
        frmGlobal.realTimeData.fuelAngle = SignedIntConversion(receiveBytes(37), receiveBytes(38)) / 10.0
        frmGlobal.realTimeData.barometer.cal = frmGlobal.EcuUnitsToPressure(SignedIntConversion(receiveBytes(39), receiveBytes(40)))
        ' Bytes 41 and 43 are skipped here on purpose. They are the low bytes of the fuel and
        ' ignition disable words, which are assembled later with their high bytes from 132 and
        ' 133.
        frmGlobal.realTimeData.fuelDisableUserInputs = receiveBytes(42)
        frmGlobal.realTimeData.ignitionDisableUserInputs = receiveBytes(44)
        frmGlobal.realTimeData.inputStatus = receiveBytes(45)
        frmGlobal.realTimeData.output1Status = receiveBytes(46)
        frmGlobal.realTimeData.output2Status = receiveBytes(47)
        ' systemStatus1 is tested again after the decode: its bit &H8 selects the secondary tables
        ' flag, which in turn picks the stoichiometric ratio for the lambda display.
        frmGlobal.realTimeData.systemStatus1 = receiveBytes(48)
        ' These four single-byte lookup positions are stored as received. The fuel-specific lookup
        ' positions at bytes 240 to 243 are the ones used to index lambdaArray at the end of this
        ' routine.
        frmGlobal.realTimeData.lookupLoad1 = receiveBytes(49)
        frmGlobal.realTimeData.lookupLoad2 = receiveBytes(50)
        frmGlobal.realTimeData.lookupRpm1 = receiveBytes(51)
        frmGlobal.realTimeData.lookupRpm2 = receiveBytes(52)
        frmGlobal.realTimeData.p2SystemStatus = receiveBytes(53)
        frmGlobal.realTimeData.p2CrankStatus = receiveBytes(54)
        frmGlobal.realTimeData.p2InjectorStatus = receiveBytes(55)
        frmGlobal.realTimeData.p2CoilStatus = receiveBytes(56)
        frmGlobal.realTimeData.digitalOutputEnable1 = receiveBytes(57)
        frmGlobal.realTimeData.digitalOutputEnable2 = receiveBytes(58)
        ' This is a single byte in tenths, so the range is 0.0 to 25.5. For example, 35 stores
        ' 3.5.
        frmGlobal.realTimeData.digitalOutputCurrent.cal = receiveBytes(59) / 10.0
        ' tpsVolts and duty are treated as unsigned, unlike most pairs, which go through
        ' SignedIntConversion. A high byte of 0x80 or more therefore gives a large positive value
        ' here rather than a negative one.
        frmGlobal.realTimeData.tpsVolts = ((receiveBytes(60) * 256) + receiveBytes(61)) / 1000.0
        frmGlobal.realTimeData.duty.cal = ((receiveBytes(62) * 256) + receiveBytes(63)) / 100.0
        ' Both calls run after the fields from bytes 4 to 63 are written and before the raw fields
        ' from byte 64 on. Whatever they read from realTimeData beyond byte 63 still holds the
        ' previous frame's values at this point.
        DecodeUserOutputs()
        decodeOtherStuff()
        ' Raw channel readings are unsigned pairs divided by 64. For example, bytes 0x10 and 0x00
        ' give 4096 / 64 = 64.0.
        frmGlobal.realTimeData.map.raw = ((receiveBytes(64) * 256) + receiveBytes(65)) / 64.0
        frmGlobal.realTimeData.tps.raw = ((receiveBytes(66) * 256) + receiveBytes(67)) / 64.0
        frmGlobal.realTimeData.air.raw = ((receiveBytes(68) * 256) + receiveBytes(69)) / 64.0
        frmGlobal.realTimeData.water.raw = ((receiveBytes(70) * 256) + receiveBytes(71)) / 64.0
        frmGlobal.realTimeData.battery.raw = ((receiveBytes(72) * 256) + receiveBytes(73)) / 64.0
        frmGlobal.realTimeData.userAnalog(0).raw = ((receiveBytes(74) * 256) + receiveBytes(75)) / 64.0
        frmGlobal.realTimeData.userAnalog(1).raw = ((receiveBytes(76) * 256) + receiveBytes(77)) / 64.0
        frmGlobal.realTimeData.userAnalog(2).raw = ((receiveBytes(78) * 256) + receiveBytes(79)) / 64.0
        frmGlobal.realTimeData.userAnalog(3).raw = ((receiveBytes(80) * 256) + receiveBytes(81)) / 64.0
        frmGlobal.realTimeData.userAnalog(4).raw = ((receiveBytes(82) * 256) + receiveBytes(83)) / 64.0
        frmGlobal.realTimeData.userAnalog(5).raw = ((receiveBytes(84) * 256) + receiveBytes(85)) / 64.0
        frmGlobal.realTimeData.userAnalog(6).raw = ((receiveBytes(86) * 256) + receiveBytes(87)) / 64.0
        frmGlobal.realTimeData.userAnalog(7).raw = ((receiveBytes(88) * 256) + receiveBytes(89)) / 64.0
        frmGlobal.realTimeData.digitalOutputCurrent.raw = ((receiveBytes(90) * 256) + receiveBytes(91)) / 64.0
        ' This unsigned pair is stored without scaling.
        frmGlobal.realTimeData.startingCompPrimingPulse = (receiveBytes(92) * 256) + receiveBytes(93)
        frmGlobal.realTimeData.systemTemperature.raw = (receiveBytes(94) * 256 + receiveBytes(95)) / 64.0
        ' The seven digital input states are single bytes at 96 to 102, stored as received.
        frmGlobal.realTimeData.digitalInput(0) = receiveBytes(96)
        frmGlobal.realTimeData.digitalInput(1) = receiveBytes(97)
        frmGlobal.realTimeData.digitalInput(2) = receiveBytes(98)
        frmGlobal.realTimeData.digitalInput(3) = receiveBytes(99)
        frmGlobal.realTimeData.digitalInput(4) = receiveBytes(100)
        frmGlobal.realTimeData.digitalInput(5) = receiveBytes(101)
        frmGlobal.realTimeData.digitalInput(6) = receiveBytes(102)
        ' Frequency channels 0 to 3 use a divisor of 5, so a decoded 1000 stores 200.0. Channels 4
        ' to 6, decoded later from bytes 397 to 402, use a divisor of 2 instead.
        frmGlobal.realTimeData.digitalInputFrequency(0).cal = SignedIntConversion(receiveBytes(103), receiveBytes(104)) / 5.0
        frmGlobal.realTimeData.digitalInputFrequency(1).cal = SignedIntConversion(receiveBytes(105), receiveBytes(106)) / 5.0
        frmGlobal.realTimeData.digitalInputFrequency(2).cal = SignedIntConversion(receiveBytes(107), receiveBytes(108)) / 5.0
        frmGlobal.realTimeData.digitalInputFrequency(3).cal = SignedIntConversion(receiveBytes(109), receiveBytes(110)) / 5.0
        ' The IAC position is an unsigned unscaled pair. The other IAC values from byte 268 on go
        ' through SignedIntConversion.
        frmGlobal.realTimeData.iacPosition = (receiveBytes(111) * 256) + receiveBytes(112)
        ' Lambda is in thousandths: 1000 stores 1.000. When lambdaDisplayType is 1, this value and
        ' the desired lambda are rescaled further down.
        frmGlobal.realTimeData.lambda1.cal = SignedIntConversion(receiveBytes(113), receiveBytes(114)) / 1000.0
        frmGlobal.realTimeData.lambdaControlDisable1 = receiveBytes(115)
        frmGlobal.realTimeData.lambdaControlDesiredLambda.cal = SignedIntConversion(receiveBytes(116), receiveBytes(117)) / 1000.0
        frmGlobal.realTimeData.totalCrankErrors = (receiveBytes(118) * 256) + receiveBytes(119)
        ' This device byte is written to frmGlobal directly rather than into realTimeData, so
        ' anything reading it must look on frmGlobal.
        frmGlobal.dataAcquisitionSfmDevice = receiveBytes(121)
        frmGlobal.realTimeData.primarySoftRevLimitFlag = receiveBytes(122)
        frmGlobal.realTimeData.secondarySoftRevLimitFlag = receiveBytes(123)
        frmGlobal.realTimeData.lambdaControlDisable2 = receiveBytes(124)
        frmGlobal.realTimeData.systemStatus2 = receiveBytes(125)
        frmGlobal.realTimeData.timeCounter = (receiveBytes(126) * 256) + receiveBytes(127)
        frmGlobal.realTimeData.fireOnToothEdgeFlag = receiveBytes(128)
        frmGlobal.realTimeData.stackSpace = (receiveBytes(129) * 256) + receiveBytes(130)
        ' The fuel-disable word is split across the frame, with byte 41 as the low byte and byte
        ' 132 as the high byte. For example, 4 and 1 give 4 + 256 = 260.
        frmGlobal.realTimeData.fuelDisable = receiveBytes(41) + (receiveBytes(132) * 256)
        If frmGlobal.realTimeData.fuelDisable > 0 Then
            frmGlobal.realTimeData.fuel.cal = 0.0
        End If
        ' The ignition-disable word has the same split layout as the fuel word, with byte 43 low
        ' and byte 133 high. No calibrated value is zeroed here, though.
        frmGlobal.realTimeData.ignitionDisable = receiveBytes(43) + (receiveBytes(133) * 256)
        frmGlobal.realTimeData.sensorHighStatus = receiveBytes(134)
        frmGlobal.realTimeData.sensorHighStatusLatched = receiveBytes(135)
        frmGlobal.realTimeData.sensorLowStatus = receiveBytes(136)
        frmGlobal.realTimeData.sensorLowStatusLatched = receiveBytes(137)
        ' The eight PWM duty values are single unscaled bytes at 138 to 145.
        frmGlobal.realTimeData.pwmDuty(0) = receiveBytes(138)
        frmGlobal.realTimeData.pwmDuty(1) = receiveBytes(139)
        frmGlobal.realTimeData.pwmDuty(2) = receiveBytes(140)
        frmGlobal.realTimeData.pwmDuty(3) = receiveBytes(141)
        frmGlobal.realTimeData.pwmDuty(4) = receiveBytes(142)
        frmGlobal.realTimeData.pwmDuty(5) = receiveBytes(143)
        frmGlobal.realTimeData.pwmDuty(6) = receiveBytes(144)
        frmGlobal.realTimeData.pwmDuty(7) = receiveBytes(145)
        frmGlobal.realTimeData.p2ConfigStatus1 = receiveBytes(146)
        frmGlobal.realTimeData.p2ConfigStatus2 = receiveBytes(147)
        frmGlobal.realTimeData.p2ConfigStatus3 = receiveBytes(148)
        frmGlobal.realTimeData.user1Temp.cal = frmGlobal.EcuUnitsToTemperature(SignedIntConversion(receiveBytes(149), receiveBytes(150)))
        frmGlobal.realTimeData.user2Temp.cal = frmGlobal.EcuUnitsToTemperature(SignedIntConversion(receiveBytes(151), receiveBytes(152)))
        ' Driven and non-driven wheel speeds come as three pairs each and are converted by
        ' frmGlobal.ecuUnitsToSpeed. The traction-control target at bytes 266 and 267 uses the
        ' same helper.
        frmGlobal.realTimeData.tcDrivenWheelSpeed(0) = frmGlobal.ecuUnitsToSpeed(SignedIntConversion(receiveBytes(153), receiveBytes(154)))
        frmGlobal.realTimeData.tcDrivenWheelSpeed(1) = frmGlobal.ecuUnitsToSpeed(SignedIntConversion(receiveBytes(155), receiveBytes(156)))
        frmGlobal.realTimeData.tcDrivenWheelSpeed(2) = frmGlobal.ecuUnitsToSpeed(SignedIntConversion(receiveBytes(157), receiveBytes(158)))
        frmGlobal.realTimeData.tcNonDrivenWheelSpeed(0) = frmGlobal.ecuUnitsToSpeed(SignedIntConversion(receiveBytes(159), receiveBytes(160)))
        frmGlobal.realTimeData.tcNonDrivenWheelSpeed(1) = frmGlobal.ecuUnitsToSpeed(SignedIntConversion(receiveBytes(161), receiveBytes(162)))
        frmGlobal.realTimeData.tcNonDrivenWheelSpeed(2) = frmGlobal.ecuUnitsToSpeed(SignedIntConversion(receiveBytes(163), receiveBytes(164)))
        frmGlobal.realTimeData.tcSlipPercent = SignedIntConversion(receiveBytes(165), receiveBytes(166)) / 10.0
        frmGlobal.realTimeData.tcState = receiveBytes(167)
        frmGlobal.realTimeData.otherStatus = receiveBytes(168)
        frmGlobal.realTimeData.tcIgnitionCutPercent = receiveBytes(169)
       
        ' The pair is held in a Short before conversion, so SignedIntConversion's result must fit
        ' the signed 16-bit range.
        Dim temp As Short = SignedIntConversion(receiveBytes(170), receiveBytes(171))
        frmGlobal.realTimeData.tcWheelSpeedRateOfChange = frmGlobal.ecuUnitsToSpeedRateOfChange(temp)
        frmGlobal.realTimeData.numberOfInjectors = receiveBytes(172)
        frmGlobal.realTimeData.numberOfCoils = receiveBytes(173)
        ' Charge time is an unsigned unscaled pair.
        frmGlobal.realTimeData.chargeTime = receiveBytes(174) * 256 + receiveBytes(175)
        frmGlobal.realTimeData.boostSoftRevLimitFlag = receiveBytes(176)
        frmGlobal.realTimeData.dataAcqWrapFlag = receiveBytes(177)
        frmGlobal.realTimeData.iacRpm = SignedIntConversion(receiveBytes(178), receiveBytes(179))
        ' Only bit 3 of systemStatus1 is tested. For example, &H0C has that bit set and gives
        ' True, while &H04 gives False. The flag is recomputed from every frame and drives the
        ' stoichiometric ratio choice near the end of this routine.
        If (frmGlobal.realTimeData.systemStatus1 And &H8) = &H8 Then
            frmGlobal.usingSecondaryTablesFlag = True
        Else
            frmGlobal.usingSecondaryTablesFlag = False
        End If
        ' Compensation factors are stored as the signed pair values with no scaling, unlike the
        ' realTimeData fields. Any scaling for display has to happen where compFactors is read.
        frmGlobal.compFactors.airTempFuelComp = SignedIntConversion(receiveBytes(180), receiveBytes(181))
        frmGlobal.compFactors.waterTempFuelComp = SignedIntConversion(receiveBytes(182), receiveBytes(183))
        frmGlobal.compFactors.startingFuelComp = SignedIntConversion(receiveBytes(184), receiveBytes(185))
        frmGlobal.compFactors.accelFuelComp = SignedIntConversion(receiveBytes(186), receiveBytes(187))
        ' User fuel comps 0 to 7 fill consecutive pairs from 188 to 203. User ignition comps 0 to
        ' 7 follow the same pattern from 208 to 223.
        frmGlobal.compFactors.userFuelComp(0) = SignedIntConversion(receiveBytes(188), receiveBytes(189))
        frmGlobal.compFactors.userFuelComp(1) = SignedIntConversion(receiveBytes(190), receiveBytes(191))
        frmGlobal.compFactors.userFuelComp(2) = SignedIntConversion(receiveBytes(192), receiveBytes(193))
        frmGlobal.compFactors.userFuelComp(3) = SignedIntConversion(receiveBytes(194), receiveBytes(195))
        frmGlobal.compFactors.userFuelComp(4) = SignedIntConversion(receiveBytes(196), receiveBytes(197))
        frmGlobal.compFactors.userFuelComp(5) = SignedIntConversion(receiveBytes(198), receiveBytes(199))
        frmGlobal.compFactors.userFuelComp(6) = SignedIntConversion(receiveBytes(200), receiveBytes(201))
        frmGlobal.compFactors.userFuelComp(7) = SignedIntConversion(receiveBytes(202), receiveBytes(203))
        frmGlobal.compFactors.airTempIgnitionComp = SignedIntConversion(receiveBytes(204), receiveBytes(205))
        frmGlobal.compFactors.waterTempIgnitionComp = SignedIntConversion(receiveBytes(206), receiveBytes(207))
        frmGlobal.compFactors.userIgnitionComp(0) = SignedIntConversion(receiveBytes(208), receiveBytes(209))
        frmGlobal.compFactors.userIgnitionComp(1) = SignedIntConversion(receiveBytes(210), receiveBytes(211))
        frmGlobal.compFactors.userIgnitionComp(2) = SignedIntConversion(receiveBytes(212), receiveBytes(213))
        frmGlobal.compFactors.userIgnitionComp(3) = SignedIntConversion(receiveBytes(214), receiveBytes(215))
        frmGlobal.compFactors.userIgnitionComp(4) = SignedIntConversion(receiveBytes(216), receiveBytes(217))
        frmGlobal.compFactors.userIgnitionComp(5) = SignedIntConversion(receiveBytes(218), receiveBytes(219))
        frmGlobal.compFactors.userIgnitionComp(6) = SignedIntConversion(receiveBytes(220), receiveBytes(221))
        frmGlobal.compFactors.userIgnitionComp(7) = SignedIntConversion(receiveBytes(222), receiveBytes(223))
        frmGlobal.compFactors.batteryVoltFuelComp = SignedIntConversion(receiveBytes(224), receiveBytes(225))
        frmGlobal.compFactors.fuelOpenTimeLookup = SignedIntConversion(receiveBytes(226), receiveBytes(227))
        frmGlobal.compFactors.ignitionAngleLookup = SignedIntConversion(receiveBytes(228), receiveBytes(229))
        frmGlobal.compFactors.barometerFuelComp = SignedIntConversion(receiveBytes(230), receiveBytes(231))
        frmGlobal.compFactors.digitalInputFuelComp = SignedIntConversion(receiveBytes(232), receiveBytes(233))
        frmGlobal.compFactors.lambda1Stf = SignedIntConversion(receiveBytes(234), receiveBytes(235))
        frmGlobal.compFactors.lambdaLtf = SignedIntConversion(receiveBytes(236), receiveBytes(237))
        frmGlobal.compFactors.tcIgnitionComp = SignedIntConversion(receiveBytes(238), receiveBytes(239))
        ' Bytes 240 to 243 are skipped in this run of pairs because they hold the single-byte fuel
        ' lookup positions, decoded below.
        frmGlobal.compFactors.mapFuelComp = SignedIntConversion(receiveBytes(244), receiveBytes(245))
        frmGlobal.compFactors.digitalInputIgnComp = SignedIntConversion(receiveBytes(246), receiveBytes(247))
        ' Per-cylinder fuel comps occupy pairs 250 to 265. The matching ignition comps sit much
        ' later in the frame, at 403 to 418.
        frmGlobal.compFactors.cylinderCompFuel(0) = SignedIntConversion(receiveBytes(250), receiveBytes(251))
        frmGlobal.compFactors.cylinderCompFuel(1) = SignedIntConversion(receiveBytes(252), receiveBytes(253))
        frmGlobal.compFactors.cylinderCompFuel(2) = SignedIntConversion(receiveBytes(254), receiveBytes(255))
        frmGlobal.compFactors.cylinderCompFuel(3) = SignedIntConversion(receiveBytes(256), receiveBytes(257))
        frmGlobal.compFactors.cylinderCompFuel(4) = SignedIntConversion(receiveBytes(258), receiveBytes(259))
        frmGlobal.compFactors.cylinderCompFuel(5) = SignedIntConversion(receiveBytes(260), receiveBytes(261))
        frmGlobal.compFactors.cylinderCompFuel(6) = SignedIntConversion(receiveBytes(262), receiveBytes(263))
        frmGlobal.compFactors.cylinderCompFuel(7) = SignedIntConversion(receiveBytes(264), receiveBytes(265))
        ' The same bytes are decoded again as realTimeData.iacIgnitionComp a few lines down. There
        ' they are divided by 10, while this compFactors copy is left unscaled.
        frmGlobal.compFactors.iacIgnitionComp = SignedIntConversion(receiveBytes(283), receiveBytes(284))
        frmGlobal.compFactors.cylinderCompIgnition(0) = SignedIntConversion(receiveBytes(403), receiveBytes(404))
        frmGlobal.compFactors.cylinderCompIgnition(1) = SignedIntConversion(receiveBytes(405), receiveBytes(406))
        frmGlobal.compFactors.cylinderCompIgnition(2) = SignedIntConversion(receiveBytes(407), receiveBytes(408))
        frmGlobal.compFactors.cylinderCompIgnition(3) = SignedIntConversion(receiveBytes(409), receiveBytes(410))
        frmGlobal.compFactors.cylinderCompIgnition(4) = SignedIntConversion(receiveBytes(411), receiveBytes(412))
        frmGlobal.compFactors.cylinderCompIgnition(5) = SignedIntConversion(receiveBytes(413), receiveBytes(414))
        frmGlobal.compFactors.cylinderCompIgnition(6) = SignedIntConversion(receiveBytes(415), receiveBytes(416))
        frmGlobal.compFactors.cylinderCompIgnition(7) = SignedIntConversion(receiveBytes(417), receiveBytes(418))
        ' These four bytes are the row and column positions used to index lambdaArray at the end
        ' of the routine. Each one is checked against the array's bounds before use, not here.
        frmGlobal.realTimeData.lookupLoad1Fuel = receiveBytes(240)
        frmGlobal.realTimeData.lookupLoad2Fuel = receiveBytes(241)
        frmGlobal.realTimeData.lookupRpm1Fuel = receiveBytes(242)
        frmGlobal.realTimeData.lookupRpm2Fuel = receiveBytes(243)
        frmGlobal.realTimeData.stagedFlag = receiveBytes(248)
        frmGlobal.realTimeData.random2SyncFlag = receiveBytes(249)
        frmGlobal.realTimeData.tcDesiredValue = frmGlobal.ecuUnitsToSpeed(SignedIntConversion(receiveBytes(266), receiveBytes(267)))
        ' IAC load, temperature and the various positions are signed unscaled pairs.
        frmGlobal.realTimeData.iacLoad = SignedIntConversion(receiveBytes(268), receiveBytes(269))
        frmGlobal.realTimeData.iacState = receiveBytes(270)
        frmGlobal.realTimeData.iacTemp = SignedIntConversion(receiveBytes(271), receiveBytes(272))
        frmGlobal.realTimeData.iacDesiredPosition = SignedIntConversion(receiveBytes(273), receiveBytes(274))
        frmGlobal.realTimeData.iacStartPosition = SignedIntConversion(receiveBytes(275), receiveBytes(276))
        frmGlobal.realTimeData.iacTargetRpm = SignedIntConversion(receiveBytes(277), receiveBytes(278))
        frmGlobal.realTimeData.pulse2SyncFlag = receiveBytes(279)
        frmGlobal.realTimeData.iacNominalPosition = SignedIntConversion(receiveBytes(279), receiveBytes(280))
        frmGlobal.realTimeData.iacParkPosition = SignedIntConversion(receiveBytes(281), receiveBytes(282))
        ' Same bytes as compFactors.iacIgnitionComp, but in tenths: 45 stores 4.5.
        frmGlobal.realTimeData.iacIgnitionComp = SignedIntConversion(receiveBytes(283), receiveBytes(284)) / 10.0
        frmGlobal.realTimeData.startingCompState = receiveBytes(287)
        ' The three starting-comp times are unsigned pairs in hundredths, so 250 stores 2.50.
        frmGlobal.realTimeData.startingCompTime = ((receiveBytes(288) * 256) + receiveBytes(289)) / 100.0
        frmGlobal.realTimeData.startingCompDecayTime = ((receiveBytes(290) * 256) + receiveBytes(291)) / 100.0
        frmGlobal.realTimeData.startingCompDelayTime = ((receiveBytes(292) * 256) + receiveBytes(293)) / 100.0
        frmGlobal.realTimeData.startingCompTemp = SignedIntConversion(receiveBytes(294), receiveBytes(295))
        frmGlobal.realTimeData.startingCompPercentAfterStart = SignedIntConversion(receiveBytes(296), receiveBytes(297))
        frmGlobal.realTimeData.startingCompPercentBeforeStart = SignedIntConversion(receiveBytes(298), receiveBytes(299))
        frmGlobal.realTimeData.lambda2.cal = SignedIntConversion(receiveBytes(300), receiveBytes(301)) / 1000.0
        frmGlobal.compFactors.lambda2Stf = SignedIntConversion(receiveBytes(302), receiveBytes(303))
        ' MAF uses a divisor of 50, so 500 stores 10.0. MAF load uses hundredths, and the load
        ' rate again uses 50.
        frmGlobal.realTimeData.maf.cal = SignedIntConversion(receiveBytes(304), receiveBytes(305)) / 50.0
        frmGlobal.realTimeData.mafLoad.cal = SignedIntConversion(receiveBytes(306), receiveBytes(307)) / 100.0
        frmGlobal.realTimeData.mafLoadRate = SignedIntConversion(receiveBytes(308), receiveBytes(309)) / 50.0
        frmGlobal.realTimeData.mafInput = SignedIntConversion(receiveBytes(310), receiveBytes(311))
        frmGlobal.realTimeData.lambdaControlStartupDelayCounter = receiveBytes(312) * 256 + receiveBytes(313)
        frmGlobal.realTimeData.lcTime = SignedIntConversion(receiveBytes(314), receiveBytes(315)) / 100.0
        frmGlobal.realTimeData.lcState = receiveBytes(316)
        frmGlobal.realTimeData.lcRevLimitRpm = SignedIntConversion(receiveBytes(317), receiveBytes(318))
        '319
        frmGlobal.realTimeData.accelState = receiveBytes(320)
        frmGlobal.realTimeData.accelBaseComp = SignedIntConversion(receiveBytes(321), receiveBytes(322)) / 10.0
        frmGlobal.realTimeData.accelTime = SignedIntConversion(receiveBytes(323), receiveBytes(324)) / 100.0
        frmGlobal.realTimeData.accelLoadComp = SignedIntConversion(receiveBytes(325), receiveBytes(326)) / 10.0
        frmGlobal.realTimeData.accelTempComp = SignedIntConversion(receiveBytes(327), receiveBytes(328)) / 10.0
        frmGlobal.realTimeData.accelRpmComp = SignedIntConversion(receiveBytes(329), receiveBytes(330)) / 10.0
        frmGlobal.realTimeData.accelInput = SignedIntConversion(receiveBytes(331), receiveBytes(332)) / 10.0
        frmGlobal.realTimeData.accelInputRateOfChange = SignedIntConversion(receiveBytes(333), receiveBytes(334))

        ' The peak at bytes 339 and 340 is decoded ahead of its neighbours at 335 to 338 so that
        ' all three values are in place before the MAP conversion below.
        frmGlobal.realTimeData.accelInputRateOfChangePeak = SignedIntConversion(receiveBytes(339), receiveBytes(340))


        ' When the acceleration type is ACCEL_TYPE_MAP, the input, its rate of change and the peak
        ' are each passed through frmGlobal.psi2kpa. This happens after the tenths scaling of
        ' accelInput. Because every frame re-decodes these fields first, the conversion is applied
        ' once per frame and does not compound.
        If (frmGlobal.engineData.accelType = frmGlobal.ACCEL_TYPE_MAP) Then
            frmGlobal.realTimeData.accelInput = frmGlobal.psi2kpa(frmGlobal.realTimeData.accelInput)
            frmGlobal.realTimeData.accelInputRateOfChange = frmGlobal.psi2kpa(frmGlobal.realTimeData.accelInputRateOfChange)
            frmGlobal.realTimeData.accelInputRateOfChangePeak = frmGlobal.psi2kpa(frmGlobal.realTimeData.accelInputRateOfChangePeak)
        End If


        frmGlobal.realTimeData.accelRpm = SignedIntConversion(receiveBytes(335), receiveBytes(336))
        frmGlobal.realTimeData.accelTemp = frmGlobal.EcuUnitsToTemperature(SignedIntConversion(receiveBytes(337), receiveBytes(338)))
        ' A fixed 1000 is added to the signed pair. For example, a decoded -50 stores 950.
        frmGlobal.realTimeData.accelFuelCompPeak = SignedIntConversion(receiveBytes(341), receiveBytes(342)) + 1000


        ' RPM, TPS and MAP rates of change are signed unscaled pairs.
        frmGlobal.realTimeData.rpmRateOfChange = SignedIntConversion(receiveBytes(345), receiveBytes(346))
        frmGlobal.realTimeData.tpsRateOfChange = SignedIntConversion(receiveBytes(347), receiveBytes(348))
        frmGlobal.realTimeData.mapRateOfChange = SignedIntConversion(receiveBytes(349), receiveBytes(350))
        frmGlobal.realTimeData.fuelPumpOnFlag = receiveBytes(351)
        frmGlobal.realTimeData.fuelPumpDelayFalg = receiveBytes(352)
        frmGlobal.realTimeData.fuelPumpDisable2 = receiveBytes(353)
        frmGlobal.realTimeData.fuelPumpDisable1 = receiveBytes(354)
        ' Measured and desired values for each PWM channel are interleaved. Channel n has measured
        ' at 355 + 4n and desired at 357 + 4n, so channel 7 ends at byte 386.
        frmGlobal.realTimeData.pwmCtrlMeasured(0) = SignedIntConversion(receiveBytes(355), receiveBytes(356))
        frmGlobal.realTimeData.pwmCtrlDesired(0) = SignedIntConversion(receiveBytes(357), receiveBytes(358))
        frmGlobal.realTimeData.pwmCtrlMeasured(1) = SignedIntConversion(receiveBytes(359), receiveBytes(360))
        frmGlobal.realTimeData.pwmCtrlDesired(1) = SignedIntConversion(receiveBytes(361), receiveBytes(362))
        frmGlobal.realTimeData.pwmCtrlMeasured(2) = SignedIntConversion(receiveBytes(363), receiveBytes(364))
        frmGlobal.realTimeData.pwmCtrlDesired(2) = SignedIntConversion(receiveBytes(365), receiveBytes(366))
        frmGlobal.realTimeData.pwmCtrlMeasured(3) = SignedIntConversion(receiveBytes(367), receiveBytes(368))
        frmGlobal.realTimeData.pwmCtrlDesired(3) = SignedIntConversion(receiveBytes(369), receiveBytes(370))
        frmGlobal.realTimeData.pwmCtrlMeasured(4) = SignedIntConversion(receiveBytes(371), receiveBytes(372))
        frmGlobal.realTimeData.pwmCtrlDesired(4) = SignedIntConversion(receiveBytes(373), receiveBytes(374))
        frmGlobal.realTimeData.pwmCtrlMeasured(5) = SignedIntConversion(receiveBytes(375), receiveBytes(376))
        frmGlobal.realTimeData.pwmCtrlDesired(5) = SignedIntConversion(receiveBytes(377), receiveBytes(378))
        frmGlobal.realTimeData.pwmCtrlMeasured(6) = SignedIntConversion(receiveBytes(379), receiveBytes(380))
        frmGlobal.realTimeData.pwmCtrlDesired(6) = SignedIntConversion(receiveBytes(381), receiveBytes(382))
        frmGlobal.realTimeData.pwmCtrlMeasured(7) = SignedIntConversion(receiveBytes(383), receiveBytes(384))
        frmGlobal.realTimeData.pwmCtrlDesired(7) = SignedIntConversion(receiveBytes(385), receiveBytes(386))
        ' The PWM error values for channels 0 to 7 are consecutive pairs from 465 to 480, separate
        ' from the measured and desired block.
        frmGlobal.realTimeData.pwmCtrlError(0) = SignedIntConversion(receiveBytes(465), receiveBytes(466))
        frmGlobal.realTimeData.pwmCtrlError(1) = SignedIntConversion(receiveBytes(467), receiveBytes(468))
        frmGlobal.realTimeData.pwmCtrlError(2) = SignedIntConversion(receiveBytes(469), receiveBytes(470))
        frmGlobal.realTimeData.pwmCtrlError(3) = SignedIntConversion(receiveBytes(471), receiveBytes(472))
        frmGlobal.realTimeData.pwmCtrlError(4) = SignedIntConversion(receiveBytes(473), receiveBytes(474))
        frmGlobal.realTimeData.pwmCtrlError(5) = SignedIntConversion(receiveBytes(475), receiveBytes(476))
        frmGlobal.realTimeData.pwmCtrlError(6) = SignedIntConversion(receiveBytes(477), receiveBytes(478))
        frmGlobal.realTimeData.pwmCtrlError(7) = SignedIntConversion(receiveBytes(479), receiveBytes(480))
        ' This call runs only after the measured, desired and error arrays for all eight channels
        ' have been filled from this frame.
        calPwmCtrlData()
        frmGlobal.realTimeData.uavFuelFlow = (receiveBytes(343) * 256) + receiveBytes(344)
        ' Four bytes form a 32-bit unsigned value, high byte first. The 256.0 Double literals keep
        ' the arithmetic in floating point, so it cannot overflow Integer. For example, bytes 0,
        ' 0, 0x1C and 0x20 give 7200.
        frmGlobal.realTimeData.uavFuelConsumption = ((receiveBytes(387) * 256.0 + receiveBytes(388)) * 256.0 + receiveBytes(389)) * 256.0 + receiveBytes(390)
        ' The 32-bit count is divided by 2 and then by 3600, so the 7200 from the example above
        ' becomes 1.0.
        frmGlobal.realTimeData.uavFuelConsumption = frmGlobal.realTimeData.uavFuelConsumption / 2.0F / 3600.0F
        frmGlobal.realTimeData.uavFuelConsumption = frmGlobal.realTimeData.uavFuelConsumption
        frmGlobal.realTimeData.uavMapUnits = frmGlobal.EcuUnitsToPressure(SignedIntConversion(receiveBytes(393), receiveBytes(394)))
        frmGlobal.realTimeData.uavFuelCorrectionFactor = ((receiveBytes(395) * 256) + receiveBytes(396)) / 1000.0
        frmGlobal.realTimeData.lambdaTransportDelay = SignedIntConversion(receiveBytes(391), receiveBytes(392))

        ' These three later frequency channels use a divisor of 2, so 1000 stores 500.0. That
        ' differs from the divisor of 5 used for channels 0 to 3.
        frmGlobal.realTimeData.digitalInputFrequency(4).cal = SignedIntConversion(receiveBytes(397), receiveBytes(398)) / 2.0
        frmGlobal.realTimeData.digitalInputFrequency(5).cal = SignedIntConversion(receiveBytes(399), receiveBytes(400)) / 2.0
        frmGlobal.realTimeData.digitalInputFrequency(6).cal = SignedIntConversion(receiveBytes(401), receiveBytes(402)) / 2.0

        ' PWM states are single bytes. The PWM times that follow are signed pairs in hundredths
        ' from 427 to 442.
        frmGlobal.realTimeData.pwmState(0) = receiveBytes(419)
        frmGlobal.realTimeData.pwmState(1) = receiveBytes(420)
        frmGlobal.realTimeData.pwmState(2) = receiveBytes(421)
        frmGlobal.realTimeData.pwmState(3) = receiveBytes(422)
        frmGlobal.realTimeData.pwmState(4) = receiveBytes(423)
        frmGlobal.realTimeData.pwmState(5) = receiveBytes(424)
        frmGlobal.realTimeData.pwmState(6) = receiveBytes(425)
        frmGlobal.realTimeData.pwmState(7) = receiveBytes(426)
        frmGlobal.realTimeData.pwmTime(0) = SignedIntConversion(receiveBytes(427), receiveBytes(428)) / 100.0
        frmGlobal.realTimeData.pwmTime(1) = SignedIntConversion(receiveBytes(429), receiveBytes(430)) / 100.0
        frmGlobal.realTimeData.pwmTime(2) = SignedIntConversion(receiveBytes(431), receiveBytes(432)) / 100.0
        frmGlobal.realTimeData.pwmTime(3) = SignedIntConversion(receiveBytes(433), receiveBytes(434)) / 100.0
        frmGlobal.realTimeData.pwmTime(4) = SignedIntConversion(receiveBytes(435), receiveBytes(436)) / 100.0
        frmGlobal.realTimeData.pwmTime(5) = SignedIntConversion(receiveBytes(437), receiveBytes(438)) / 100.0
        frmGlobal.realTimeData.pwmTime(6) = SignedIntConversion(receiveBytes(439), receiveBytes(440)) / 100.0
        frmGlobal.realTimeData.pwmTime(7) = SignedIntConversion(receiveBytes(441), receiveBytes(442)) / 100.0
        frmGlobal.realTimeData.testInjectorCounter = receiveBytes(443) * 256 + receiveBytes(444)
        frmGlobal.realTimeData.testInjectorStatus = receiveBytes(445)
        frmGlobal.realTimeData.slSpeed = receiveBytes(446) * 256 + receiveBytes(447)
        frmGlobal.realTimeData.slState = receiveBytes(448)
        ' userRaw holds the unscaled signed value for each user analog channel, next to the
        ' thousandths-scaled cal and the /64 raw decoded earlier.
        frmGlobal.realTimeData.userAnalog(0).userRaw = SignedIntConversion(receiveBytes(449), receiveBytes(450))
        frmGlobal.realTimeData.userAnalog(1).userRaw = SignedIntConversion(receiveBytes(451), receiveBytes(452))
        frmGlobal.realTimeData.userAnalog(2).userRaw = SignedIntConversion(receiveBytes(453), receiveBytes(454))
        frmGlobal.realTimeData.userAnalog(3).userRaw = SignedIntConversion(receiveBytes(455), receiveBytes(456))
        frmGlobal.realTimeData.userAnalog(4).userRaw = SignedIntConversion(receiveBytes(457), receiveBytes(458))
        frmGlobal.realTimeData.userAnalog(5).userRaw = SignedIntConversion(receiveBytes(459), receiveBytes(460))
        frmGlobal.realTimeData.userAnalog(6).userRaw = SignedIntConversion(receiveBytes(461), receiveBytes(462))
        frmGlobal.realTimeData.userAnalog(7).userRaw = SignedIntConversion(receiveBytes(463), receiveBytes(464))
        frmGlobal.compFactors.lcIgnitionComp = SignedIntConversion(receiveBytes(481), receiveBytes(482))
        ' The lambda raw readings are unsigned pairs divided by 64, the same as the other raw
        ' channels.
        frmGlobal.realTimeData.lambda1.raw = ((receiveBytes(492) * 256) + receiveBytes(493)) / 64.0
        frmGlobal.realTimeData.lambda2.raw = ((receiveBytes(494) * 256) + receiveBytes(495)) / 64.0
        ' Cylinder and exhaust temperatures arrive in tenths: 1000 stores 100.0.
        frmGlobal.realTimeData.uavCylinderTemp1 = SignedIntConversion(receiveBytes(496), receiveBytes(497)) / 10.0
        frmGlobal.realTimeData.uavCylinderTemp2 = SignedIntConversion(receiveBytes(498), receiveBytes(499)) / 10.0
        frmGlobal.realTimeData.uavExhaustTemp1 = SignedIntConversion(receiveBytes(500), receiveBytes(501)) / 10.0
        frmGlobal.realTimeData.uavExhaustTemp2 = SignedIntConversion(receiveBytes(502), receiveBytes(503)) / 10.0
        ' When systemTempType is 0, all four temperatures are converted with value*9/5 + 32.2. For
        ' example, 100.0 becomes 212.2. Any other systemTempType leaves them as decoded.
        If (frmGlobal.engineData.systemTempType = 0) Then
            frmGlobal.realTimeData.uavCylinderTemp1 = frmGlobal.realTimeData.uavCylinderTemp1 * 9.0F / 5.0F + 32.2
            frmGlobal.realTimeData.uavCylinderTemp2 = frmGlobal.realTimeData.uavCylinderTemp2 * 9.0F / 5.0F + 32.2
            frmGlobal.realTimeData.uavExhaustTemp1 = frmGlobal.realTimeData.uavExhaustTemp1 * 9.0F / 5.0F + 32.2
            frmGlobal.realTimeData.uavExhaustTemp2 = frmGlobal.realTimeData.uavExhaustTemp2 * 9.0F / 5.0F + 32.2
        End If
        frmGlobal.realTimeData.barometer.raw = ((receiveBytes(504) * 256) + receiveBytes(505)) / 64.0

        ' The data-acquisition page is sub-sector*16 + sub-sub-sector. For example, 3 and 5 give
        ' 53.
        frmGlobal.realTimeData.dataAcqSubSector = (receiveBytes(506) * 256) + receiveBytes(507)
        frmGlobal.realTimeData.dataAcqSubSubSector = receiveBytes(508)
        frmGlobal.realTimeData.dataAcqPage = (frmGlobal.realTimeData.dataAcqSubSector * 16) + frmGlobal.realTimeData.dataAcqSubSubSector
        ' Feed-forward values for PWM channels 0 to 7 are single unscaled bytes at 509 to 516.
        ' They are the last per-channel block before the trailing pairs ending at byte 522.
        frmGlobal.realTimeData.pwmFeedForward(0) = receiveBytes(509)
        frmGlobal.realTimeData.pwmFeedForward(1) = receiveBytes(510)
        frmGlobal.realTimeData.pwmFeedForward(2) = receiveBytes(511)
        frmGlobal.realTimeData.pwmFeedForward(3) = receiveBytes(512)
        frmGlobal.realTimeData.pwmFeedForward(4) = receiveBytes(513)
        frmGlobal.realTimeData.pwmFeedForward(5) = receiveBytes(514)
        frmGlobal.realTimeData.pwmFeedForward(6) = receiveBytes(515)
        frmGlobal.realTimeData.pwmFeedForward(7) = receiveBytes(516)
        frmGlobal.realTimeData.iacAdaptiveOffset = SignedIntConversion(receiveBytes(517), receiveBytes(518))
        ' This temperature goes through the same helper as the other temperatures, so its unit
        ' follows that helper.
        frmGlobal.realTimeData.lambdaControlTempUnits = frmGlobal.EcuUnitsToTemperature(SignedIntConversion(receiveBytes(519), receiveBytes(520)))
        frmGlobal.realTimeData.oilInjectionPulsePerMin = receiveBytes(521) * 256 + receiveBytes(522)
        'stoich
        If (frmGlobal.engineData.lambdaDisplayType = 1) Then
            If (frmGlobal.usingSecondaryTablesFlag) Then
                frmGlobal.realTimeData.lambda1.cal = (frmGlobal.realTimeData.lambda1.cal * frmGlobal.engineData.lambdaSecondaryStochRatio) / 100.0F
                frmGlobal.realTimeData.lambda2.cal = (frmGlobal.realTimeData.lambda2.cal * frmGlobal.engineData.lambdaSecondaryStochRatio) / 100.0F
                frmGlobal.realTimeData.lambdaControlDesiredLambda.cal = (frmGlobal.realTimeData.lambdaControlDesiredLambda.cal * frmGlobal.engineData.lambdaSecondaryStochRatio) / 100.0F
            Else
                frmGlobal.realTimeData.lambda1.cal = (frmGlobal.realTimeData.lambda1.cal * frmGlobal.engineData.lambdaPrimaryStochRatio) / 100.0F
                frmGlobal.realTimeData.lambda2.cal = (frmGlobal.realTimeData.lambda2.cal * frmGlobal.engineData.lambdaPrimaryStochRatio) / 100.0F
                frmGlobal.realTimeData.lambdaControlDesiredLambda.cal = (frmGlobal.realTimeData.lambdaControlDesiredLambda.cal * frmGlobal.engineData.lambdaPrimaryStochRatio) / 100.0F

            End If


        End If

        ' The upper bounds of both dimensions of lambdaArray limit which lookup positions may be
        ' written. Row index is RPM, column index is load.
        Dim rpmMax As Integer = frmGlobal.lambdaArray.GetUpperBound(0)
        Dim loadMax As Integer = frmGlobal.lambdaArray.GetUpperBound(1)
        ' Each lookup position is checked on its own axis, so one out-of-range position only drops
        ' the cells that use it.
        Dim rpm1Valid As Boolean = frmGlobal.realTimeData.lookupRpm1Fuel >= 0 AndAlso frmGlobal.realTimeData.lookupRpm1Fuel <= rpmMax
        Dim rpm2Valid As Boolean = frmGlobal.realTimeData.lookupRpm2Fuel >= 0 AndAlso frmGlobal.realTimeData.lookupRpm2Fuel <= rpmMax
        Dim load1Valid As Boolean = frmGlobal.realTimeData.lookupLoad1Fuel >= 0 AndAlso frmGlobal.realTimeData.lookupLoad1Fuel <= loadMax
        Dim load2Valid As Boolean = frmGlobal.realTimeData.lookupLoad2Fuel >= 0 AndAlso frmGlobal.realTimeData.lookupLoad2Fuel <= loadMax

        ' The current lambda1 value, already rescaled for display if lambdaDisplayType is 1, is
        ' written into up to four cells at the corners formed by the two RPM and two load
        ' positions. For example, RPM 3 and 4 with load 7 and 8 write (3,7), (3,8), (4,7) and
        ' (4,8). If RPM 2 exceeds the bound, only the two RPM 1 cells are written. Equal positions
        ' write the same cell more than once.
        If rpm1Valid AndAlso load1Valid Then
            frmGlobal.lambdaArray(frmGlobal.realTimeData.lookupRpm1Fuel, frmGlobal.realTimeData.lookupLoad1Fuel) = frmGlobal.realTimeData.lambda1.cal
        End If
        If rpm1Valid AndAlso load2Valid Then
            frmGlobal.lambdaArray(frmGlobal.realTimeData.lookupRpm1Fuel, frmGlobal.realTimeData.lookupLoad2Fuel) = frmGlobal.realTimeData.lambda1.cal
        End If
        If rpm2Valid AndAlso load1Valid Then
            frmGlobal.lambdaArray(frmGlobal.realTimeData.lookupRpm2Fuel, frmGlobal.realTimeData.lookupLoad1Fuel) = frmGlobal.realTimeData.lambda1.cal
        End If
        If rpm2Valid AndAlso load2Valid Then
            frmGlobal.lambdaArray(frmGlobal.realTimeData.lookupRpm2Fuel, frmGlobal.realTimeData.lookupLoad2Fuel) = frmGlobal.realTimeData.lambda1.cal
        End If


        ' This runs last, after every field in the frame, the display rescaling and the lambda
        ' grid update are complete.
        CalUserData()

    End Sub


End Module
