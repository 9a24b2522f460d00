' Turns the engine setup and the latest real-time readings into derived values and readable status
' text for the user interface. computeNumberOfCoilsAndInjectors works out the reference frame and
' the number of coil and injector outputs from engineData. It stores that number in
' numberOfCoilsAndInjectors and clears the per-cylinder tooth entries past it, sending the setup
' through frmEthernet.WriteSetupBlock when anything changed. computeFuelStatusString writes its
' text, colors and display flag into module-level fields, while computeIgnitionStatusString and
' computeFuelStatusStringOld return their text. The status routines only read realTimeData and
' engineData, so they reflect whatever those structures hold when called; resetDirectories points
' the file directories at the application folder and prepares a per-user settings folder.
Partial Module frmGlobal


    ''' <summary>
    ''' Reads syncSensorType, injectionType, ignitionType, engineType and numberOfCylindersType, so
    ''' engineData.referenceFrame, numberOfCoilsAndInjectors and cylinderTooth are only as current
    ''' as the last call made after those fields changed.
    ''' </summary>
    Public Sub computeNumberOfCoilsAndInjectors()

        ' A value of 1 means revolution frame and 2 means cycle frame; 0 or anything else maps to
        ' REFERENCE_FRAME_ERROR in the Select below.
        Dim referenceFrameValue As Byte = 0

        ' Sync sensor type 0 selects the revolution frame, and every other sensor type selects the
        ' cycle frame.
        If engineData.syncSensorType = 0 Then
            referenceFrameValue = 1
        Else
            referenceFrameValue = 2
        End If

        ' Random-sequential and throttle-body fuel systems force the cycle frame whatever the sync
        ' sensor, e.g. sensor type 0 with throttle body still ends up as 2.
        If engineData.injectionType = FUEL_SYSTEM_TYPE_RANDOM_SEQUENTIAL Then
            referenceFrameValue = 2
        End If

        If engineData.injectionType = FUEL_SYSTEM_TYPE_THROTTLE_BODY Then
            referenceFrameValue = 2
        End If

        ' Publishes the frame in engineData.referenceFrame, while the local referenceFrameValue
        ' keeps driving the output count below.
        Select Case referenceFrameValue
            Case 0
                engineData.referenceFrame = REFERENCE_FRAME_ERROR
            Case 1
                engineData.referenceFrame = REFERENCE_FRAME_REVOLUTION
            Case 2
                engineData.referenceFrame = REFERENCE_FRAME_CYCLE
            Case Else
                engineData.referenceFrame = REFERENCE_FRAME_ERROR
        End Select

        ' Stays 0 when numberOfCylindersType matches none of the listed types, and a count of 0
        ' clears all eight tooth entries further down.
        Dim numberOfFuelOrIgn As Byte = 0
        ' engineType 0 is handled as four-stroke; every other value takes the two-stroke branch.
        If engineData.engineType = 0 Then '4Strokes
            ' Revolution frame mapping for four-stroke: 1 or 2 cylinders give 1 output, 4 give 2,
            ' 6 give 3, 8 give 4.
            If referenceFrameValue = 1 Then
                If engineData.numberOfCylindersType = CYLINDER_TYPE_1 Then
                    numberOfFuelOrIgn = 1
                End If
                If engineData.numberOfCylindersType = CYLINDER_TYPE_2 Then
                    numberOfFuelOrIgn = 1
                End If
                ' Three and five cylinders have no revolution-frame count here and yield 0, which
                ' leaves no outputs and clears every tooth entry.
                If engineData.numberOfCylindersType = CYLINDER_TYPE_3 Then
                    numberOfFuelOrIgn = 0
                End If
                If engineData.numberOfCylindersType = CYLINDER_TYPE_4 Then
                    numberOfFuelOrIgn = 2
                End If
                If engineData.numberOfCylindersType = CYLINDER_TYPE_5 Then
                    numberOfFuelOrIgn = 0
                End If
                If engineData.numberOfCylindersType = CYLINDER_TYPE_6 Then
                    numberOfFuelOrIgn = 3
                End If
                If engineData.numberOfCylindersType = CYLINDER_TYPE_8 Then
                    numberOfFuelOrIgn = 4
                End If
            End If

            ' In the cycle frame the count equals the cylinder count, e.g. CYLINDER_TYPE_6 gives
            ' 6, with the single-cylinder exception below.
            If referenceFrameValue = 2 Then
                If engineData.numberOfCylindersType = CYLINDER_TYPE_1 Then
                    numberOfFuelOrIgn = 1
                    ' A single cylinder with semi-sequential injection or wasted-spark ignition
                    ' gets 2 outputs instead of 1; Or here evaluates both Boolean comparisons.
                    If engineData.injectionType = FUEL_SYSTEM_TYPE_SEMI_SEQUENTIAL Or engineData.ignitionType = IGNITION_SYSTEM_TYPE_WASTED_SPARK Then
                        numberOfFuelOrIgn = 2
                    End If
                End If
                ' Two cylinders give 2 outputs in the cycle frame regardless of injection or
                ' ignition type.
                If engineData.numberOfCylindersType = CYLINDER_TYPE_2 Then
                    numberOfFuelOrIgn = 2
                End If
                If engineData.numberOfCylindersType = CYLINDER_TYPE_3 Then
                    numberOfFuelOrIgn = 3
                End If
                If engineData.numberOfCylindersType = CYLINDER_TYPE_4 Then
                    numberOfFuelOrIgn = 4
                End If
                If engineData.numberOfCylindersType = CYLINDER_TYPE_5 Then
                    numberOfFuelOrIgn = 5
                End If
                If engineData.numberOfCylindersType = CYLINDER_TYPE_6 Then
                    numberOfFuelOrIgn = 6
                End If
                If engineData.numberOfCylindersType = CYLINDER_TYPE_8 Then
                    numberOfFuelOrIgn = 8
                End If
            End If
        Else '2Strokes
            ' For two-stroke engines both frames give the cylinder count, e.g. CYLINDER_TYPE_5
            ' gives 5 whether the frame is revolution or cycle.
            If referenceFrameValue = 1 Then
                If engineData.numberOfCylindersType = CYLINDER_TYPE_1 Then
                    numberOfFuelOrIgn = 1
                End If
                If engineData.numberOfCylindersType = CYLINDER_TYPE_2 Then
                    numberOfFuelOrIgn = 2
                End If
                If engineData.numberOfCylindersType = CYLINDER_TYPE_3 Then
                    numberOfFuelOrIgn = 3
                End If
                If engineData.numberOfCylindersType = CYLINDER_TYPE_4 Then
                    numberOfFuelOrIgn = 4
                End If
                If engineData.numberOfCylindersType = CYLINDER_TYPE_5 Then
                    numberOfFuelOrIgn = 5
                End If
                If engineData.numberOfCylindersType = CYLINDER_TYPE_6 Then
                    numberOfFuelOrIgn = 6
                End If
                If engineData.numberOfCylindersType = CYLINDER_TYPE_8 Then
                    numberOfFuelOrIgn = 8
                End If
            End If
            If referenceFrameValue = 2 Then
                If engineData.numberOfCylindersType = CYLINDER_TYPE_1 Then
                    numberOfFuelOrIgn = 1
                End If
                If engineData.numberOfCylindersType = CYLINDER_TYPE_2 Then
                    numberOfFuelOrIgn = 2
                End If
                If engineData.numberOfCylindersType = CYLINDER_TYPE_3 Then
                    numberOfFuelOrIgn = 3
                End If
                If engineData.numberOfCylindersType = CYLINDER_TYPE_4 Then
                    numberOfFuelOrIgn = 4
                End If
                If engineData.numberOfCylindersType = CYLINDER_TYPE_5 Then
                    numberOfFuelOrIgn = 5
                End If
                If engineData.numberOfCylindersType = CYLINDER_TYPE_6 Then
                    numberOfFuelOrIgn = 6
                End If
                If engineData.numberOfCylindersType = CYLINDER_TYPE_8 Then
                    numberOfFuelOrIgn = 8
                End If
            End If
        End If

        ' Only reports through Debug.Print when the stored frame is neither cycle nor revolution;
        ' no value is changed here.
        Select Case engineData.referenceFrame
            Case REFERENCE_FRAME_CYCLE
            Case REFERENCE_FRAME_REVOLUTION
            Case Else
                Debug.Print("Error Frame")
        End Select

        ' numberOfCoilsAndInjectors is module-level state, so every reader of it sees the new
        ' count from this point on.
        numberOfCoilsAndInjectors = numberOfFuelOrIgn

        ' Records whether any tooth entry was cleared, so the setup is resent only when something
        ' actually changed.
        Dim modified As Boolean = False
        ' Add in pulse2sync indexes
        For index = numberOfCoilsAndInjectors To 7
            ' Entries from the output count up to index 7 are zeroed: a count of 4 clears indexes
            ' 4 through 7, a count of 8 skips the loop, and a count of 0 clears 0 through 7, so
            ' cylinderTooth needs at least eight entries.
            If engineData.cylinderTooth(index) <> 0 Then
                engineData.cylinderTooth(index) = 0
                modified = True
            End If
        Next
        If modified = True Then
            ' Sends the changed setup block through frmEthernet, then rebuilds the setup tabs only
            ' if that form is showing, so its controls pick up the cleared values.
            frmEthernet.WriteSetupBlock()
            If frmSetup.Visible = True Then
                frmSetup.InitTabs()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Resets every file-type directory to the executable's folder and sets iniDirectory to a
    ''' per-user settings folder, creating it when needed.
    ''' </summary>
    Public Sub resetDirectories()
        startUpDirectory = My.Application.Info.DirectoryPath
        directoryForCsv = startUpDirectory
        directoryForPeb = startUpDirectory
        directoryForPed = startUpDirectory
        directoryForPeDiag = startUpDirectory
        directoryForPeDisp = startUpDirectory

        ' GetFolderPath returns an empty string when the folder is not available, which sends
        ' control to the fallback below.
        iniDirectory = System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData)
        If iniDirectory <> "" Then
            ' The subfolder path ends with a backslash so a file name can be appended directly;
            ' the fallback path assigned below has no trailing backslash.
            iniDirectory = iniDirectory + "\Contoso Engine Systems" + "\"
            If My.Computer.FileSystem.DirectoryExists(iniDirectory) Then
                ' Already there
            Else
                ' CreateDirectory also creates any missing parent folders; it is only reached when
                ' the folder is absent.
                System.IO.Directory.CreateDirectory(iniDirectory)
            End If
        Else
            iniDirectory = startUpDirectory
        End If

    End Sub

    ''' <summary>
    ''' Writes its result into fuelStatusString, fuelStatusBackColor, fuelStatusForeColor and
    ''' fuelStatusDisplayFlag instead of returning it; all are reset first so no text or color
    ''' carries over from the previous call.
    ''' </summary>
    Public Sub computeFuelStatusString()

        fuelStatusString = ""
        fuelStatusBackColor = backColorData
        fuelStatusForeColor = foreColorData

        ' Below 10 calibrated rpm the status is marked hidden, but an active fuel cut later forces
        ' the flag back to True.
        If realTimeData.rpm.cal < 10 Then
            fuelStatusDisplayFlag = False
        Else
            fuelStatusDisplayFlag = True
        End If

        ' Injector Status takes precedence over everything
        If realTimeData.p2InjectorStatus > 0 Then
            ' With singleProcessorFlag set, the string stays empty and the default colors remain,
            ' and the cut reasons below are not checked either.
            If singleProcessorFlag = True Then
            Else
                fuelStatusString = "Injector Over Current" + ControlChars.CrLf
                Dim localBit As Byte
                For index = 0 To 7
                    ' localBit is 2 to the power index, converted from Double to Byte, giving 1
                    ' through 128; bit 3 set (value 8) reports "Injector 4", one line per set bit
                    ' after the header.
                    localBit = Math.Pow(2, index)
                    If (realTimeData.p2InjectorStatus And localBit) Then
                        fuelStatusString = fuelStatusString + "Injector " + CStr(index + 1) + " Over Current" + ControlChars.CrLf
                        fuelStatusBackColor = backColorDataError
                        fuelStatusForeColor = foreColorDataError
                    End If
                Next
            End If
        Else
            ' The minimum-open-time warning outranks the OK branch but not the cut list, so with
            ' fuelDisable also nonzero the text becomes "Fuel: Min Open Time", a line break, then
            ' "Fuel Cut because:".
            If realTimeData.systemStatus1 And BIT5 Then
                fuelStatusString = "Fuel: Min Open Time"
                fuelStatusBackColor = backColorDataWarning
                fuelStatusForeColor = foreColorDataWarning
            ElseIf realTimeData.fuelDisable = 0 Then
                fuelStatusString = "Fuel: OK"
                If realTimeData.stagedFlag > 0 Then
                    fuelStatusString = "Fuel: Staged"
                    fuelStatusBackColor = System.Drawing.Color.Lime
                    fuelStatusForeColor = System.Drawing.Color.Black
                End If
                If realTimeData.systemStatus2 And BIT0 Then
                    fuelStatusString = "Fuel: Every Other Rev"
                    fuelStatusBackColor = backColorDataInfo
                    fuelStatusForeColor = foreColorDataInfo
                End If
                ' Sync sensor type 4 with a zero pulse2SyncFlag replaces any earlier text with a
                ' magenta warning.
                If engineData.syncSensorType = 4 Then
                    If realTimeData.pulse2SyncFlag = 0 Then
                        fuelStatusString = "Fuel: No Pulse-2-Sync"
                        fuelStatusBackColor = System.Drawing.Color.Magenta
                        fuelStatusForeColor = System.Drawing.Color.Black
                    End If
                End If
                If engineData.run2SyncEnable > 0 Then
                    ' Warns only when pulse2SyncFlag is zero and bit 0 of p2ConfigStatus3 is
                    ' clear; And evaluates both comparisons.
                    If realTimeData.pulse2SyncFlag = 0 And (realTimeData.p2ConfigStatus3 And BIT0) = 0 Then
                        fuelStatusString = "Fuel: No Run-2-Sync"
                        fuelStatusBackColor = System.Drawing.Color.Magenta
                        fuelStatusForeColor = System.Drawing.Color.Black
                    End If
                End If
                If engineData.random2SyncEnable > 0 Then
                    ' The warning appears when random2SyncFlag is nonzero, and since it is checked
                    ' last it overrides any earlier text from this branch.
                    If realTimeData.random2SyncFlag > 0 Then
                        fuelStatusString = "Fuel: No Random-2-Sync"
                        fuelStatusBackColor = System.Drawing.Color.Magenta
                        fuelStatusForeColor = System.Drawing.Color.Black
                    End If
                End If
            End If
            ' Reached after the min-open-time branch or with any nonzero fuelDisable; since the OK
            ' branch cannot have run here, the line break below is only added after the
            ' min-open-time text.
            If (realTimeData.fuelDisable > 0) Then
                If fuelStatusString <> "" Then
                    fuelStatusString = fuelStatusString + ControlChars.CrLf
                End If
                ' Each matching reason adds its own line and sets the error colors; if fuelDisable
                ' holds only bits none of these tests cover, the header stands alone with the
                ' earlier colors.
                fuelStatusString = fuelStatusString + "Fuel Cut because:"
                fuelStatusDisplayFlag = True
                ' Reasons appear in this test order, not bit order, so Launch Control (BIT5) is
                ' listed before the primary rev limit (BIT0).
                If (realTimeData.fuelDisable And BIT5) Then
                    fuelStatusString = fuelStatusString + ControlChars.CrLf + "Launch Control"
                    fuelStatusBackColor = backColorDataError
                    fuelStatusForeColor = foreColorDataError
                End If
                If (realTimeData.fuelDisable And BIT0) Then
                    fuelStatusString = fuelStatusString + ControlChars.CrLf + "Primary Rev Limit "
                    fuelStatusBackColor = backColorDataError
                    fuelStatusForeColor = foreColorDataError
                End If
                If (realTimeData.fuelDisable And BIT1) Then
                    fuelStatusString = fuelStatusString + ControlChars.CrLf + "Secondary Rev Limit "
                    fuelStatusBackColor = backColorDataError
                    fuelStatusForeColor = foreColorDataError
                End If
                If (realTimeData.fuelDisable And BIT2) Then
                    ' Names the inputs from bits 0 to 6 of fuelDisableUserInputs, e.g. a value of
                    ' 5 (bits 0 and 2) gives "Digital Input #1 #3"; bit 7 is not named.
                    fuelStatusString = fuelStatusString + ControlChars.CrLf + "Digital Input"
                    Dim localBit As Byte
                    For index = 0 To 6
                        localBit = Math.Pow(2, index)
                        If (realTimeData.fuelDisableUserInputs And localBit) Then
                            fuelStatusString = fuelStatusString + " #" + CStr(index + 1)
                        End If
                    Next
                    fuelStatusBackColor = backColorDataError
                    fuelStatusForeColor = foreColorDataError
                End If
                If (realTimeData.fuelDisable And BIT3) Then
                    fuelStatusString = fuelStatusString + ControlChars.CrLf + "Decel"
                    fuelStatusBackColor = backColorDataError
                    fuelStatusForeColor = foreColorDataError
                End If
                If (realTimeData.fuelDisable And BIT4) Then
                    fuelStatusString = fuelStatusString + ControlChars.CrLf + "Fuel Disabled"
                    fuelStatusBackColor = backColorDataError
                    fuelStatusForeColor = foreColorDataError
                End If
                If (realTimeData.fuelDisable And BIT6) Then
                    fuelStatusString = fuelStatusString + ControlChars.CrLf + "Stop Engine"
                    fuelStatusBackColor = backColorDataError
                    fuelStatusForeColor = foreColorDataError
                End If
                If (realTimeData.fuelDisable And BIT7) Then
                    fuelStatusString = fuelStatusString + ControlChars.CrLf + "Flood Clear"
                    fuelStatusBackColor = backColorDataError
                    fuelStatusForeColor = foreColorDataError
                End If
                If (realTimeData.fuelDisable And REV_LIMIT_BOOST_BIT) Then
                    fuelStatusString = fuelStatusString + ControlChars.CrLf + "Boost Rev Limit"
                    fuelStatusBackColor = backColorDataError
                    fuelStatusForeColor = foreColorDataError
                End If
                If (realTimeData.fuelDisable And ANALOG_CUT_1_BIT) Then
                    fuelStatusString = fuelStatusString + ControlChars.CrLf + "Cut #1"
                    fuelStatusBackColor = backColorDataError
                    fuelStatusForeColor = foreColorDataError
                End If
                If (realTimeData.fuelDisable And ANALOG_CUT_2_BIT) Then
                    fuelStatusString = fuelStatusString + ControlChars.CrLf + "Cut #2"
                    fuelStatusBackColor = backColorDataError
                    fuelStatusForeColor = foreColorDataError
                End If
                If (realTimeData.fuelDisable And ANALOG_CUT_3_BIT) Then
                    fuelStatusString = fuelStatusString + ControlChars.CrLf + "Cut #3"
                    fuelStatusBackColor = backColorDataError
                    fuelStatusForeColor = foreColorDataError
                End If
                If (realTimeData.fuelDisable And ANALOG_CUT_4_BIT) Then
                    fuelStatusString = fuelStatusString + ControlChars.CrLf + "Cut #4"
                    fuelStatusBackColor = backColorDataError
                    fuelStatusForeColor = foreColorDataError
                End If
                If (realTimeData.fuelDisable And MODEL_CUT_BIT) Then
                    fuelStatusString = fuelStatusString + ControlChars.CrLf + "Model Specific Cut"
                    fuelStatusBackColor = backColorDataError
                    fuelStatusForeColor = foreColorDataError
                End If
                If (realTimeData.fuelDisable And SPEED_LIMIT_BIT) Then
                    fuelStatusString = fuelStatusString + ControlChars.CrLf + "Speed Limit"
                    fuelStatusBackColor = backColorDataError
                    fuelStatusForeColor = foreColorDataError
                End If
            End If
        End If
        Return
    End Sub

    ''' <summary>
    ''' Returns the fuel text instead of writing module state; its local fuelStatusString shadows
    ''' the module-level field, so the fields set by computeFuelStatusString stay unchanged, and no
    ''' colors or display flag are set.
    ''' </summary>
    Public Function computeFuelStatusStringOld() As String
        Dim localBit As Byte
        Dim fuelStatusString As String = ""
        ' Injector lines are listed without a header, and this branch excludes every other check.
        If realTimeData.p2InjectorStatus > 0 Then
            For index = 0 To 7
                localBit = Math.Pow(2, index)
                If (realTimeData.p2InjectorStatus And localBit) Then
                    fuelStatusString = fuelStatusString + "Injector " + CStr(index + 1) + " Over Current" + ControlChars.CrLf
                End If
            Next
        ElseIf realTimeData.systemStatus1 And BIT5 Then
            fuelStatusString = fuelStatusString + "Fuel: Min Open Time"
        ElseIf realTimeData.fuelDisable = 0 Then
            ' With no cut the result stays empty unless staged or every-other-rev is set; if both
            ' apply, both texts are appended in that order.
            fuelStatusString = fuelStatusString + ""
            If realTimeData.stagedFlag > 0 Then
                fuelStatusString = fuelStatusString + "Fuel: Staged"
            End If
            If realTimeData.systemStatus2 And BIT0 Then
                fuelStatusString = fuelStatusString + "Fuel: Every Other Rev"
            End If
        Else
            ' Cut reasons follow the same order as in computeFuelStatusString, without
            ' digital-input numbers and without a speed-limit line.
            fuelStatusString = fuelStatusString + "Fuel Cut because:"
            If (realTimeData.fuelDisable And BIT5) Then
                fuelStatusString = fuelStatusString + ControlChars.CrLf + "Launch Control"
            End If
            If (realTimeData.fuelDisable And BIT0) Then
                fuelStatusString = fuelStatusString + ControlChars.CrLf + "Primary Rev Limit "
            End If
            If (realTimeData.fuelDisable And BIT1) Then
                fuelStatusString = fuelStatusString + ControlChars.CrLf + "Secondary Rev Limit "
            End If
            If (realTimeData.fuelDisable And BIT2) Then
                fuelStatusString = fuelStatusString + ControlChars.CrLf + "Digital Input"
            End If
            If (realTimeData.fuelDisable And BIT3) Then
                fuelStatusString = fuelStatusString + ControlChars.CrLf + "Decel"
            End If
            If (realTimeData.fuelDisable And BIT4) Then
                fuelStatusString = fuelStatusString + ControlChars.CrLf + "Fuel Disabled"
            End If
            If (realTimeData.fuelDisable And BIT6) Then
                fuelStatusString = fuelStatusString + ControlChars.CrLf + "Stop Engine"
            End If
            If (realTimeData.fuelDisable And BIT7) Then
                fuelStatusString = fuelStatusString + ControlChars.CrLf + "Flood Clear"
            End If
            If (realTimeData.fuelDisable And REV_LIMIT_BOOST_BIT) Then
                fuelStatusString = fuelStatusString + ControlChars.CrLf + "Boost Rev Limit"
            End If
            If (realTimeData.fuelDisable And ANALOG_CUT_1_BIT) Then
                fuelStatusString = fuelStatusString + ControlChars.CrLf + "Cut #1"
            End If
            If (realTimeData.fuelDisable And ANALOG_CUT_2_BIT) Then
                fuelStatusString = fuelStatusString + ControlChars.CrLf + "Cut #2"
            End If
            If (realTimeData.fuelDisable And ANALOG_CUT_3_BIT) Then
                fuelStatusString = fuelStatusString + ControlChars.CrLf + "Cut #3"
            End If
            If (realTimeData.fuelDisable And ANALOG_CUT_4_BIT) Then
                fuelStatusString = fuelStatusString + ControlChars.CrLf + "Cut #4"
            End If
            If (realTimeData.fuelDisable And MODEL_CUT_BIT) Then
                fuelStatusString = fuelStatusString + ControlChars.CrLf + "Model Specific Cut"
            End If
        End If
        Return fuelStatusString
    End Function
    ''' <summary>
    ''' Returns the ignition text and sets no colors or display flag, leaving presentation to the
    ''' caller.
    ''' </summary>
    Public Function computeIgnitionStatusString() As String
        Dim ignitionStatusString As String = ""

        ' Coil over-current outranks every other check and gives one fixed line without naming
        ' coils, unlike the per-injector list in the fuel text.
        If realTimeData.p2CoilStatus > 0 Then
            ignitionStatusString = "Coil OverCurrent"
        Else
            If (realTimeData.ignitionDisable = 0) And (realTimeData.p2CoilStatus = 0) Then
                ' With ignition enabled, any active soft rev limit flag gives a header plus one
                ' line per flag, e.g. primary and boost set produce two reason lines.
                If (realTimeData.primarySoftRevLimitFlag > 0) Or (realTimeData.secondarySoftRevLimitFlag > 0) _
                    Or (realTimeData.boostSoftRevLimitFlag > 0) Then
                    ignitionStatusString = "Ignition Advance 0 because:"
                    If realTimeData.primarySoftRevLimitFlag > 0 Then
                        ignitionStatusString = ignitionStatusString + ControlChars.CrLf + "Primary Soft Rev Limit"
                    End If
                    If realTimeData.secondarySoftRevLimitFlag > 0 Then
                        ignitionStatusString = ignitionStatusString + ControlChars.CrLf + "Secondary Soft Rev Limit"
                    End If
                    If realTimeData.boostSoftRevLimitFlag > 0 Then
                        ignitionStatusString = ignitionStatusString + ControlChars.CrLf + "Boost Soft Rev Limit"
                    End If
                Else
                    ' The clip checks overwrite one another in order, so the last match wins:
                    ' charge-time clipping (p2SystemStatus BIT5) is replaced by angle above max
                    ' (systemStatus1 BIT6), which is replaced by angle below min (BIT7).
                    ignitionStatusString = "Ignition Status: OK"
                    If (realTimeData.p2SystemStatus And BIT5) = BIT5 Then
                        ignitionStatusString = "Ignition Charge Time: Clipped"
                    End If
                    If realTimeData.systemStatus1 And BIT6 Then
                        ignitionStatusString = "Ignition Angle Clipped: " + "Greater Than Max"
                    End If
                    If realTimeData.systemStatus1 And BIT7 Then
                        ignitionStatusString = "Ignition Angle Clipped: " + "Less Than Min"
                    End If
                End If
            Else
                ' Lists each active ignitionDisable reason on its own line; unlike the fuel list,
                ' Launch Control comes after Digital Input here, and BIT3 and BIT7 are not tested.
                ignitionStatusString = "Ignition Cut because:"
                If (realTimeData.p2CoilStatus > 0) Then
                    ignitionStatusString = ignitionStatusString + ControlChars.CrLf + "OverCurrent"
                End If
                If (realTimeData.ignitionDisable And BIT0) Then
                    ignitionStatusString = ignitionStatusString + ControlChars.CrLf + "Primary Rev Limit"
                End If
                If (realTimeData.ignitionDisable And BIT1) Then
                    ignitionStatusString = ignitionStatusString + ControlChars.CrLf + "Secondary Rev Limit"
                End If
                If (realTimeData.ignitionDisable And BIT2) Then
                    ignitionStatusString = ignitionStatusString + ControlChars.CrLf + "Digital Input"
                End If
                If (realTimeData.ignitionDisable And BIT5) Then
                    ignitionStatusString = ignitionStatusString + ControlChars.CrLf + "Launch Control"
                End If
                If (realTimeData.ignitionDisable And BIT4) Then
                    ignitionStatusString = ignitionStatusString + ControlChars.CrLf + "Ignition Disabled"
                End If
                If (realTimeData.ignitionDisable And BIT6) Then
                    ignitionStatusString = ignitionStatusString + ControlChars.CrLf + "Stop Engine"
                End If
                If (realTimeData.ignitionDisable And REV_LIMIT_BOOST_BIT) Then
                    ignitionStatusString = ignitionStatusString + ControlChars.CrLf + "Boost Rev Limit"
                End If
                If (realTimeData.ignitionDisable And ANALOG_CUT_1_BIT) Then
                    ignitionStatusString = ignitionStatusString + ControlChars.CrLf + "Cut #1"
                End If
                If (realTimeData.ignitionDisable And ANALOG_CUT_2_BIT) Then
                    ignitionStatusString = ignitionStatusString + ControlChars.CrLf + "Cut #2"
                End If
                If (realTimeData.ignitionDisable And ANALOG_CUT_3_BIT) Then
                    ignitionStatusString = ignitionStatusString + ControlChars.CrLf + "Cut #3"
                End If
                If (realTimeData.ignitionDisable And ANALOG_CUT_4_BIT) Then
                    ignitionStatusString = ignitionStatusString + ControlChars.CrLf + "Cut #4"
                End If
                If (realTimeData.ignitionDisable And MODEL_CUT_BIT) Then
                    ignitionStatusString = ignitionStatusString + ControlChars.CrLf + "Model Specific Cut"
                End If
                If (realTimeData.ignitionDisable And SPEED_LIMIT_BIT) Then
                    ignitionStatusString = ignitionStatusString + ControlChars.CrLf + "Speed Limit"
                End If
            End If
        End If
        Return ignitionStatusString
    End Function

End Module
