' Validates the engine configuration in engineData and realTimeData, collects every problem found
' into one text, and shows or hides frmConfig when that text changes. It also works out which sync
' modes the crank wheel allows, clears compensation flags for sensors that are not configured and
' writes the changes through frmEthernet, and refreshes visible forms after a change of units.
' checkForConfigErrors calls checkForPulse2Sync, which uses doesCrankWheelHaveMissingTooth, so
' that wheel list decides several results at once. configErrorStringOld carries state from one
' checkForConfigErrors call to the next and controls when the window is raised again.
Option Strict Off
Option Explicit On
Partial Module frmGlobal
    
    ' This function checks to see if a user has tried a non standard configuration
    Public Function checkForConfigErrors() As Boolean
        ' All checks are skipped until okToCheckForErrorsFlag is set; this early exit returns
        ' False and leaves configErrorString and the config form as they were.
        If Not okToCheckForErrorsFlag Then
            Exit Function
        End If
        
        ' Nothing below ever sets this to True, so the function returns False on every path;
        ' callers learn about problems through configErrorString and frmConfig instead.
        Dim returnCode As Boolean
        returnCode = False
        
        ' Each failing check appends its message ending in vbCrLf, so several problems are
        ' reported together rather than stopping at the first.
        Dim errorString As String
        errorString = ""
        
        ' Check to see if configuration word is bad
        ' first check to see if realTimeData is valid
        
        If ecuOnline Then
            ' A clear bit 0 of p2SystemStatus is reported as an invalid configuration, but this is
            ' tested only while ecuOnline is true.
            If (realTimeData.p2SystemStatus And &H1) = 0 Then
                errorString = errorString & "Invalid Configuration" & vbCrLf
            End If
        End If
        
        ' A count of -1 skips the reference-frame checks entirely; a count of 0 is accepted only
        ' when both the fuel and ignition types are NONE.
        If numberOfCoilsAndInjectors = -1 Then
            ' initial version of PE4 don't have this data
            returnCode = False
        ElseIf numberOfCoilsAndInjectors = 0 Then
            If engineData.injectionType = FUEL_SYSTEM_TYPE_NONE And engineData.ignitionType = IGNITION_SYSTEM_TYPE_NONE Then
            Else
                errorString = errorString + "This configuration is not supported!" & vbCrLf
            End If
        Else
            ' With a per-revolution reference frame, sequential fuel and sequential ignition are
            ' rejected, and an unknown type code is reported with its raw number so it can be
            ' identified; any other reference frame passes without checks here.
            If engineData.referenceFrame = REFERENCE_FRAME_REVOLUTION Then
                If engineData.fuelEnable > 0 Then
                    Select Case engineData.injectionType
                        Case Is = FUEL_SYSTEM_TYPE_NONE
                            
                        Case Is = FUEL_SYSTEM_TYPE_SEMI_SEQUENTIAL
                            
                        Case Is = FUEL_SYSTEM_TYPE_SEQUENTIAL
                            errorString = errorString + "This injection type needs a cycle based reference frame! " & vbCrLf
                        Case FUEL_SYSTEM_TYPE_THROTTLE_BODY
                        
                        Case FUEL_SYSTEM_TYPE_RANDOM_SEQUENTIAL
                        
                        Case Else
                            errorString = errorString & "checkForConfigError 1: " & engineData.injectionType & vbCrLf
                    End Select
                
                End If
                
                If engineData.ignitionEnable > 0 Then
                    Select Case engineData.ignitionType
                        Case IGNITION_SYSTEM_TYPE_NONE
                            
                        Case IGNITION_SYSTEM_TYPE_WASTED_SPARK
                            
                        Case IGNITION_SYSTEM_TYPE_DISTRIBUTOR
                            
                        Case IGNITION_SYSTEM_TYPE_SEQUENTIAL
                            errorString = errorString + "This ignition type needs a cycle based reference frame!" & vbCrLf
                        Case Else
                            errorString = errorString & "checkForConfigError 2:" & engineData.ignitionType & vbCrLf
                    End Select
                End If
            
            Else
                
            End If
        End If
        
        ' Random sequential fuel is rejected whenever a sync sensor is selected, whether or not
        ' fuelEnable is set.
        If engineData.injectionType = FUEL_SYSTEM_TYPE_RANDOM_SEQUENTIAL Then
            If engineData.syncSensorType > 0 Then
                errorString = errorString + "This configuration only valid if no sync input is selected! " + vbCrLf
            End If
        End If
        
        ' For the evenly spaced wheels listed here with no sync input, enabled fuel must be random
        ' sequential or NONE and enabled ignition must be distributor or NONE; the 1-0 wheel
        ' instead allows other types on one- or two-cylinder engines. Example: a 36-1 wheel falls
        ' to Case Else, where only random sequential fuel is rejected.
        Select Case engineData.triggerWheelType
            Case CRANK_WHEEL_TYPE_12_0, CRANK_WHEEL_TYPE_2_0, CRANK_WHEEL_TYPE_4_0, CRANK_WHEEL_TYPE_8_0, CRANK_WHEEL_TYPE_24_0, CRANK_WHEEL_TYPE_60_0, CRANK_WHEEL_TYPE_9_0, CRANK_WHEEL_TYPE_3_0, CRANK_WHEEL_TYPE_1_0
                
                If engineData.syncSensorType = 0 Then    ' No sync input specified
                    If engineData.fuelEnable > 0 Then
                        If engineData.injectionType <> FUEL_SYSTEM_TYPE_RANDOM_SEQUENTIAL And engineData.injectionType <> FUEL_SYSTEM_TYPE_NONE Then
                            If engineData.triggerWheelType = CRANK_WHEEL_TYPE_1_0 Then
                                If engineData.numberOfCylindersType = CYLINDER_TYPE_1 Or engineData.numberOfCylindersType = CYLINDER_TYPE_2 Then
                                Else
                                    errorString = errorString + "This configuration is NOT valid for a 1-0 crank wheel! " + vbCrLf
                                End If
                            Else
                                errorString = errorString + "This configuration is only valid for random sequential or no fuel!" + vbCrLf
                            End If
                        End If
                    End If
                    
                    If engineData.ignitionEnable > 0 Then
                        If engineData.ignitionType <> IGNITION_SYSTEM_TYPE_NONE And engineData.ignitionType <> IGNITION_SYSTEM_TYPE_DISTRIBUTOR Then
                            If engineData.triggerWheelType = CRANK_WHEEL_TYPE_1_0 Then
                                If engineData.numberOfCylindersType = CYLINDER_TYPE_1 Or engineData.numberOfCylindersType = CYLINDER_TYPE_2 Then
                                Else
                                    errorString = errorString + "This configuration is NOT valid for a 1-0 crank wheel! " + vbCrLf
                                End If
                            Else
                                errorString = errorString + "This configuration is only valid for a distributor or no ignition! " + vbCrLf
                            End If
                        End If
                    End If
                End If
            Case Else
                If engineData.fuelEnable > 0 Then
                    If engineData.injectionType = FUEL_SYSTEM_TYPE_RANDOM_SEQUENTIAL Then
                        errorString = errorString + "This configuration is NOT valid for random sequential!" + vbCrLf
                    End If
                End If
        End Select
        
        ' Sequential ignition with a sync sensor on any cylinder type above CYLINDER_TYPE_4 needs
        ' smartCoilEnable, unless hardwareId is 5; the > comparison treats the cylinder type codes
        ' as ordered.
        If engineData.ignitionEnable > 0 Then
            If engineData.syncSensorType <> 0 Then
                If engineData.ignitionType = IGNITION_SYSTEM_TYPE_SEQUENTIAL Then
                    If engineData.numberOfCylindersType > CYLINDER_TYPE_4 Then
                        If engineData.smartCoilEnable > 0 Or hardwareId = 5 Then
                        Else
                            errorString = errorString + "This configuration requires you to enable external coil drivers." + vbCrLf
                        End If
                    End If
                End If
            End If
        End If
        
        ' Wasted spark on three- or five-cylinder engines is reported as unsupported only when
        ' engineType is 0; other engineType values pass.
        If engineData.ignitionEnable > 0 Then
            If engineData.ignitionType = IGNITION_SYSTEM_TYPE_WASTED_SPARK Then
                If engineData.numberOfCylindersType = CYLINDER_TYPE_3 Or engineData.numberOfCylindersType = CYLINDER_TYPE_5 Then
                    If engineData.engineType = 0 Then
                        errorString = errorString + "This configuration is not supported." + vbCrLf
                    End If
                End If
            End If
        End If
        
        ' Staged injection is refused for sequential or random sequential fuel on cylinder types
        ' above CYLINDER_TYPE_4.
        If engineData.fuelEnable > 0 Then
            If engineData.stagedEnable > 0 Then
                If engineData.injectionType = FUEL_SYSTEM_TYPE_SEQUENTIAL Or engineData.injectionType = FUEL_SYSTEM_TYPE_RANDOM_SEQUENTIAL Then
                    If engineData.numberOfCylindersType > CYLINDER_TYPE_4 Then
                        errorString = errorString + "Staged is not valid for this configration." + vbCrLf
                    End If
                End If
            End If
        End If
        
        ' Is specified sync method valid?
        If engineData.syncSensorType > 0 Then
            ' Each cam sync pattern is tied to a single crank wheel: Honda Y to 12-0, and the
            ' Subaru cam pattern to the Subaru crank wheel.
            If engineData.syncPulsesType = CAM_WHEEL_TYPE_HONDA_Y Then
                If Not engineData.triggerWheelType = CRANK_WHEEL_TYPE_12_0 Then
                    errorString = errorString + "Honda Y sync only valid with a 12-0 trigger wheel!" + vbCrLf
                End If
            End If
            
            If engineData.syncPulsesType = CAM_WHEEL_TYPE_SUBARU Then
                If Not engineData.triggerWheelType = CRANK_WHEEL_TYPE_SUBARU Then
                    errorString = errorString + "Subaru sync only valid with 36-2-2-2 trigger wheel!" + vbCrLf
                End If
            End If
        End If
        
        ' Bit 7 (&H80) of p2SystemStatus is reported regardless of ecuOnline, unlike the bit 0
        ' test above.
        If (realTimeData.p2SystemStatus And &H80) = &H80 Then
            errorString = errorString + "System Overcurrent! All outputs disabled." & vbCrLf
        End If
            
        ' 4 is the only syncSensorType for which checkForPulse2Sync can return True, so this
        ' message appears only when the crank wheel is not in doesCrankWheelHaveMissingTooth's
        ' list.
        If (engineData.syncSensorType = 4) Then
            If Not checkForPulse2Sync() Then
                errorString = errorString + "Pulse-2-Sync NOT supported with this configuration." & vbCrLf
            End If
        End If
                
        ' Bit 1 of p2ConfigStatus3 signals that cylinder pairing has to be defined.
        If (realTimeData.p2ConfigStatus3 And &H2) = &H2 Then
            errorString = errorString + "This configuration requires you to Define Cylinder Pairing." & vbCrLf
        End If
        
        ' When no specific rule fired but the controller still reports any nonzero config status
        ' byte, a generic message is built so the form still appears; the contact text depends on
        ' whether monitorModeFlag is 3, and the three status bytes follow in brackets, formatted
        ' by hex1 and separated by two spaces.
        If errorString = "" Then
            If realTimeData.p2ConfigStatus1 > 0 Or realTimeData.p2ConfigStatus2 > 0 Or realTimeData.p2ConfigStatus3 > 0 Then
                Select Case monitorModeFlag
                    Case 3
                        errorString = "Unexpected configuration error! Please Contact Skyline Drone Works."
                         
                    Case Else
                        errorString = "Unexpected configuration error! Please Contact Fabrikam Engine Controls."
                End Select
                
                errorString += vbCrLf & "(" + hex1(realTimeData.p2ConfigStatus1) + "  " + hex1(realTimeData.p2ConfigStatus2) + "  " + hex1(realTimeData.p2ConfigStatus3) + ")"
            End If
        End If
        
        ' configErrorString holds the latest result for other code to read, including when it is
        ' empty.
        configErrorString = errorString
        
        ' An empty result hides the form on every call; a non-empty one re-shows and refreshes the
        ' form only when its text differs from the previous call, so repeated checks that find the
        ' same errors do not keep pulling the form to the front.
        If configErrorString = "" Then
            frmConfig.Visible = False
        Else
            If Not configErrorString = configErrorStringOld Then
                frmConfig.Visible = True
                frmConfig.updateMessage()
                frmConfig.BringToFront()
            End If
        End If
            
        ' This is saved after the comparison so the next call compares against it; an error-free
        ' pass stores an empty text, so an error that comes back later shows the form again.
        configErrorStringOld = configErrorString
        
        checkForConfigErrors = returnCode
    End Function
    
    ''' <summary>
    ''' Returns True only for sequential fuel with distributor ignition on a wheel with no missing
    ''' or extra tooth, and only when syncSensorType is 1 or 2; the sensor test runs last and
    ''' overrides the earlier result.
    ''' </summary>
    Public Function checkForRandom2Sync() As Boolean
        checkForRandom2Sync = False
          
        ' If not Sequential fuel don't continue
        If engineData.injectionType = FUEL_SYSTEM_TYPE_SEQUENTIAL Then
            ' If not distributor ignition don't continue
            If engineData.ignitionType = IGNITION_SYSTEM_TYPE_DISTRIBUTOR Then
                ' If we are missing crank teeth don't continue
                If Not doesCrankWheelHaveMissingTooth() Then
                    checkForRandom2Sync = True
                End If
            End If
        End If
        
        If engineData.syncSensorType = 1 Or engineData.syncSensorType = 2 Then
        Else
            checkForRandom2Sync = False
        End If
    End Function

    ''' <summary>
    ''' Any wheel with a missing or extra tooth qualifies unless syncSensorType is 0 or 4. Example:
    ''' a 60-2 wheel with syncSensorType 1 gives True; the same wheel with 4 gives False here, while
    ''' checkForPulse2Sync then gives True.
    ''' </summary>
    Public Function checkForRun2Sync() As Boolean
        checkForRun2Sync = doesCrankWheelHaveMissingTooth()
        
        If engineData.syncSensorType = 4 Or engineData.syncSensorType = 0 Then
            checkForRun2Sync = False
        End If
    End Function
    
    ''' <summary>
    ''' Needs syncSensorType 4 plus a wheel from doesCrankWheelHaveMissingTooth's list, so for a
    ''' given wheel this and checkForRun2Sync are never both True.
    ''' </summary>
    Public Function checkForPulse2Sync() As Boolean
        checkForPulse2Sync = doesCrankWheelHaveMissingTooth()
        
        If Not engineData.syncSensorType = 4 Then
            checkForPulse2Sync = False
        End If
    End Function

    
    ''' <summary>
    ''' The empty Case branches fall through to the True assignment; only unlisted wheel types reach
    ''' Exit Function and keep the False default. Adding a wheel here changes run2sync, pulse2sync
    ''' and random2sync results and the Pulse-2-Sync error check together.
    ''' </summary>
    Private Function doesCrankWheelHaveMissingTooth() As Boolean
        ' Is the crank wheel one that we can run2sync with?
        doesCrankWheelHaveMissingTooth = False
        
        Select Case engineData.triggerWheelType
            Case CRANK_WHEEL_TYPE_12_1
            
            Case CRANK_WHEEL_TYPE_24_1
                
            Case CRANK_WHEEL_TYPE_24_2
            
            Case CRANK_WHEEL_TYPE_30_2
            
            Case CRANK_WHEEL_TYPE_32_2
                
            Case CRANK_WHEEL_TYPE_36_1
            
            Case CRANK_WHEEL_TYPE_36_2
            
            Case CRANK_WHEEL_TYPE_60_2
            
            Case CRANK_WHEEL_TYPE_18_PLUS_1
            
            Case Else
                Exit Function  ' no missing or extra tooth.  return false!
        End Select
        
        doesCrankWheelHaveMissingTooth = True
    End Function

    ''' <summary>
    ''' For each absent sensor, fuel and ignition compensation are both cleared if either was 1, and
    ''' outputBlock records that the setup block must be sent; a sensor whose compensations are
    ''' already off causes no write.
    ''' </summary>
    Public Sub checkForDisabledSensors()
        Dim outputBlock As Boolean
        outputBlock = False
        
        ' A barometer counts as absent if its type is NONE or its channel is 0, whereas the MAP,
        ' water and air checks below look only at the type.
        If engineData.barometerType = MAP_SENSOR_TYPE_NONE Or engineData.barometerChannel = 0 Then
            If engineData.fuelCompBaroEnable = 1 Or engineData.ignitionCompBaroEnable = 1 Then
                engineData.fuelCompBaroEnable = 0
                engineData.ignitionCompBaroEnable = 0
                outputBlock = True
            End If
        End If
        
        If engineData.mapSensorType = MAP_SENSOR_TYPE_NONE Then
            If engineData.fuelCompMapEnable = 1 Or engineData.ignitionCompMapEnable = 1 Then
                engineData.fuelCompMapEnable = 0
                engineData.ignitionCompMapEnable = 0
                outputBlock = True
            End If
        End If
        
        If engineData.waterTempSensorType = 0 Then
            If engineData.fuelCompWaterEnable = 1 Or engineData.ignitionCompWaterEnable = 1 Then
                engineData.fuelCompWaterEnable = 0
                engineData.ignitionCompWaterEnable = 0
                outputBlock = True
            End If
        End If
        
        If engineData.airTempSensorType = 0 Then
            If engineData.fuelCompAirEnable = 1 Or engineData.ignitionCompAirEnable = 1 Then
                engineData.fuelCompAirEnable = 0
                engineData.ignitionCompAirEnable = 0
                outputBlock = True
            End If
        End If
        
        ' While the lambda channel is 0, lambda is disabled and written through WriteLambda on
        ' every call, independent of outputBlock.
        If engineData.lambda1SensorChannel = 0 Then
            engineData.lambdaEnable = 0
            frmEthernet.WriteLambda()
        End If
        
        ' One WriteSetupBlock covers all the compensation changes above and is skipped when none
        ' were made.
        If outputBlock Then
            frmEthernet.WriteSetupBlock()
        End If
    End Sub

    ''' <summary>
    ''' Distance units are not part of this chain; updateAllFormsWithDistanceUnits has to be called
    ''' separately.
    ''' </summary>
    Public Sub updateAllFormsWithUnits()
        updateAllFormsWithTempUnits()
        updateAllFormsWithPressureUnits()
        updateAllFormsWithLambdaUnits()
        updateAllFormsWithUserNames()
    End Sub

    ''' <summary>
    ''' Each block refreshes a form only if it is currently visible; hidden forms are not touched.
    ''' </summary>
    Public Sub updateAllFormsWithTempUnits()
        If frmDataAcquisition.Visible Then
            frmDataAcquisition.updateValues()
        End If
        
        If frmLambda.Visible Then
            frmLambda.updateValues()
        End If
        
        If frmIac.Visible Then
            frmIac.loadData()
            frmIac.updateFrame()
        End If
        
        If frmDigitalOutput.Visible Then
            frmDigitalOutput.UpdateForm()
        End If
        
        If frmStart.Visible Then
            frmStart.loadData()
            frmStart.updateUnits()
        End If
        
        ' The four frmCompArray entries are refreshed by fixed index in the order 2, 0, 3, 1,
        ' whereas the pressure routine loops over the whole array.
        If frmMain.frmCompArray(2).Visible Then
            frmMain.frmCompArray(2).updateFrame()
            frmMain.frmCompArray(2).UpdateText()
        End If
        
        If frmMain.frmCompArray(0).Visible Then
            frmMain.frmCompArray(0).updateFrame()
            frmMain.frmCompArray(0).UpdateText()
        End If
        
        If frmMain.frmCompArray(3).Visible Then
            frmMain.frmCompArray(3).updateFrame()
            frmMain.frmCompArray(3).UpdateText()
        End If
        
        If frmMain.frmCompArray(1).Visible Then
            frmMain.frmCompArray(1).updateFrame()
            frmMain.frmCompArray(1).UpdateText()
        End If
        
        Dim t As Integer
        
        ' UBound gives the last index, so these loops visit every PWM and user window, including
        ' the last.
        For t = 0 To UBound(frmMain.frmPwmArray)
            If frmMain.frmPwmArray(t).Visible Then
                frmMain.frmPwmArray(t).SetupWindow()
            End If
        Next t
        
        If frmAccel.Visible Then
            frmAccel.loadData()
        End If
        
        For t = 0 To UBound(frmMain.frmUserArray)
            If frmMain.frmUserArray(t).Visible Then
                frmMain.frmUserArray(t).SetupWindow()
            End If
        Next t
        
        If frmAnalog1.Visible Then
            frmAnalog1.updateWindow()
        End If
    End Sub

    ''' <summary>
    ''' Only the speed limit and traction control forms depend on distance units here, and each is
    ''' refreshed only while visible.
    ''' </summary>
    Public Sub updateAllFormsWithDistanceUnits()
        If frmSpeedLimit.Visible Then
            frmSpeedLimit.setupFrame()
        End If
        
        If frmTractionControl.Visible Then
            frmTractionControl.updateUnits()
        End If
        
    End Sub

    ''' <summary>
    ''' Several forms refreshed here are also refreshed by the temperature routine, so
    ''' updateAllFormsWithUnits reloads frmAccel, frmLambda, frmIac, frmDataAcquisition,
    ''' frmDigitalOutput, the comp windows and the PWM windows twice.
    ''' </summary>
    Public Sub updateAllFormsWithPressureUnits()
        If frmAccel.Visible Then
            frmAccel.loadData()
            frmAccel.adjustLables()
            frmAccel.updateType()
        End If
        
        If frmTables.Visible Then
            frmTables.SetupWindow()
        End If

        If frmSetup.Visible Then
            frmSetup.InitRevLimitTab()
        End If
        
        If frmLambda.Visible Then
            frmLambda.updateValues()
        End If
        
        If frmDataAcquisition.Visible Then
            frmDataAcquisition.updateValues()
        End If
        
        If frmCompMap.Visible Then
            frmCompMap.loadData()
        End If
        
        Dim t As Integer
        
        For t = 0 To UBound(frmMain.frmCompArray)
            If frmMain.frmCompArray(t).Visible Then
                frmMain.frmCompArray(t).updateFrame()
                frmMain.frmCompArray(t).UpdateText()
            End If
        Next t
        
        If frmComp.Visible Then
            frmComp.setupGrids()
            frmComp.Refresh()
        End If
        
        If frmDigitalOutput.Visible Then
            frmDigitalOutput.UpdateForm()
        End If
        
        If frmIac.Visible Then
            frmIac.loadData()
            frmIac.updateFrame()
        End If
        
        If frmMain.frmFuelGrid.Visible Then
            frmMain.frmFuelGrid.updateLoadRpmLables()
        End If
        
        If frmMain.frmIgnitionGrid.Visible Then
            frmMain.frmIgnitionGrid.updateLoadRpmLables()
        End If
        
        If frmMain.frmDesiredLambdaGrid.Visible Then
            frmMain.frmDesiredLambdaGrid.updateLoadRpmLables()
        End If
        
        If frmLambdaArray.Visible Then
            frmLambdaArray.LoadData()
        End If
        
        Dim t1 As Integer
        
        For t1 = 0 To UBound(frmMain.frmPwmArray)
            If frmMain.frmPwmArray(t1).Visible Then
                frmMain.frmPwmArray(t1).SetupWindow()
            End If
        Next
        
        ' User windows get loadData here but SetupWindow in the temperature routine.
        For t1 = 0 To UBound(frmMain.frmUserArray)
            If frmMain.frmUserArray(t1).Visible Then
                frmMain.frmUserArray(t1).loadData()
            End If
        Next
        
        For t1 = 0 To UBound(frmMain.frmCompBArray)
            If frmMain.frmCompBArray(t1).Visible Then
                frmMain.frmCompBArray(t1).UpdateText()
            End If
        Next
    End Sub
End Module
