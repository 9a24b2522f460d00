' Keeps the main form's status bar and toolbars in step with the ECU state, and handles several
' toolbar and menu actions. UpdateStatusBar reads realTimeData and engineData, may clear ecuOnline
' on hardware or firmware faults, and then repaints the labels. It repaints the background and the
' save button only when ecuOnline or dataChangedFlag differ from their Old copies, which it then
' updates. SetupMarkers and SetupAddMultSmooth load the toolbars for the active grid window.
' SetupAddMultSmooth also tags each text box with a factor slot, which the LostFocus handlers read
' back to store edited values. Delay and Delay1 wait by pumping messages until a timer-driven
' counter reaches a target.
Imports System.IO

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' The fault checks run first because they can clear ecuOnline, so every later label decision
    ''' in this pass already sees the offline state.
    ''' </summary>
    Sub UpdateStatusBar()
        Dim lb As Integer
        Dim lb1 As Boolean
        Dim dataCount As Long
        Dim index0, index1, index2, index3, index4 As Integer
        Dim index11 As Integer

        ' While the override flag is set nothing below runs, including the Old-copy change
        ' tracking, so a transition is picked up on the first pass after the flag clears.
        If overrideCheckStatusFlag = True Then Exit Sub

        ' ((status1 And &H2) = 0) is a Boolean (-1 or 0), Or'd with masked status2 (0 or 2), then
        ' And'd with ecuOnline (-1 when True). Example: status1 = &H2, status2 = &H2, online gives
        ' (0 Or 2) And -1 = 2, nonzero, so a fault. A clear status1 bit only prints to the debug
        ' output, on every pass while it stays clear. The status2 bit shows a box and sets
        ' ecuOnline False.
        If (((((realTimeData.systemStatus1 And &H2) = 0) Or ((realTimeData.systemStatus2 And &H2))) And ecuOnline) <> 0) Then
            StatusBarLabel3.Visible = True
            StatusBarLabel3.Text = "Hardware Failure:"
            If (realTimeData.systemStatus1 And &H2) = 0 Then
                Debug.Print("------------- Hardware Fail: " & hex1(realTimeData.systemStatus1))
            Else
                myMsgBox("Hardware Failure: F-Ram", myMsgBoxType.Critical)
                ecuOnline = False
            End If
        End If

        ' VB mixes Boolean and integer here: a True operand becomes -1 (all bits set), so bit &H4
        ' survives the And only while superUserFlag is False. A super user never gets this box.
        ' Like the F-Ram test, this one is gated on ecuOnline, so the box does not repeat.
        If (((realTimeData.systemStatus2 And &H4) And (superUserFlag = False)) <> 0) And ecuOnline Then
            myMsgBox("Hardware Failure: Firmware", myMsgBoxType.Critical)
            ecuOnline = False
        End If

        ' This test is gated on ecuOnline, so the box appears once and not again while ecuOnline
        ' stays False.
        If ((realTimeData.systemStatus2 And &H8) <> 0) And ecuOnline Then
            myMsgBox("Firmware Failure: Stack Overflow", myMsgBoxType.Critical)
            ecuOnline = False
        End If


        ' Comparing with ecuOnlineOld repaints the background and toolbar image only on a
        ' transition, not on every pass.
        If ecuOnline <> ecuOnlineOld Then
            ecuOnlineOld = ecuOnline
            If ecuOnline = True Then
                SetMainBackGroundColor(ONLINE_COLOR)
            Else
                SetMainBackGroundColor(OFFLINE_COLOR)

                ToolStripLabel1.Image = myImageList.Images(8)

            End If
        End If

        ' Label text follows a fixed priority: Online, then Bootload, then Program Mode, then
        ' Offline. A set bootload flag is ignored while online.
        If ecuOnline = True Then
            StatusBarLabel1.Text = "    Online     "
            StatusBarLabel1.BackColor = Color.Lime
            StatusBarLabel1.ForeColor = Color.Black
        Else
            If bootLoadModeFlag = True Then
                StatusBarLabel1.Text = "    Bootload  Mode "
                StatusBarLabel1.BackColor = Color.Yellow
                StatusBarLabel1.ForeColor = Color.Black
            ElseIf incorrectVersionModeFlag = True Then
                StatusBarLabel1.Text = "    Program Mode   "
                StatusBarLabel1.BackColor = Color.Cyan
                StatusBarLabel1.ForeColor = Color.Black
            Else
                StatusBarLabel1.Text = "    Offline    "
                StatusBarLabel1.BackColor = Color.Red
                StatusBarLabel1.ForeColor = Color.Black
            End If
        End If

        ' VB string comparison treats Nothing as equal to "", so both a null filename and a path
        ' ending in a separator hide the file label.
        If Path.GetFileName(currentSaveFilename) = "" Then
            StatusBarLabel2.Visible = False
        Else
            StatusBarLabel2.Visible = True
            StatusBarLabel2.Text = "File: " & Path.GetFileName(currentSaveFilename)
        End If


        If ((realTimeData.p2CrankStatus > 0) Or (realTimeData.crankErrorCount > 0)) Then
            StatusBarLabel4.Visible = True
            StatusBarLabel4.Text = "    Crank Error    "
            StatusBarLabel4.BackColor = Color.Red
            StatusBarLabel4.ForeColor = Color.Black
        Else
            StatusBarLabel4.Visible = False
            StatusBarLabel4.Text = "               "
            StatusBarLabel4.BackColor = Color.Lime
            StatusBarLabel4.ForeColor = Color.Black
        End If

        lb1 = False
        ' UBound is inclusive, so every digital output is checked. One fuel-pump output anywhere
        ' is enough to show the pump label.
        For index11 = 0 To UBound(engineData.digitalOutputType)
            If engineData.digitalOutputType(index11) = DIGITAL_OUTPUT_TYPE_FUEL_PUMP Then
                lb1 = True
            End If
        Next
        If (lb1 And ecuOnline) Then
            StatusBarLabel5.Visible = True
            If (realTimeData.fuelPumpOnFlag > 0) Or (realTimeData.fuelPumpDelayFalg > 0) Then

                If (realTimeData.fuelPumpDisable1 > 0) Or (realTimeData.fuelPumpDisable2 > 0) Then
                    ' If both disable flags are set, the analog text is assigned second and wins.
                    If (realTimeData.fuelPumpDisable1 > 0) Then
                        StatusBarLabel5.Text = " Fuel Pump off (Cut Digital) "
                    End If
                    If (realTimeData.fuelPumpDisable2 > 0) Then
                        StatusBarLabel5.Text = " Fuel Pump off (Cut Analog) "
                    End If
                    StatusBarLabel5.BackColor = Color.Yellow
                Else
                    StatusBarLabel5.Text = " Fuel Pump On "
                    StatusBarLabel5.BackColor = Color.Lime
                End If
            Else
                StatusBarLabel5.Text = " Fuel Pump Off "
                StatusBarLabel5.BackColor = Color.Gray
            End If
        Else
            StatusBarLabel5.Visible = False
        End If


        ' The shown count is one less than the stored total. A total of 3 displays "Total Crank
        ' Errors 2", and 0 or 1 hides the label.
        If (realTimeData.totalCrankErrors < 2) Then
            StatusBarLabel6.Visible = False
        Else
            StatusBarLabel6.Visible = True
            StatusBarLabel6.Text = "Total Crank Errors " & (realTimeData.totalCrankErrors - 1).ToString("F0")
        End If

        ' lb becomes 1 only when online and bit 0 of p2SystemStatus is clear. Offline it stays 0.
        lb = 0
        If (ecuOnline) Then
            If (realTimeData.p2SystemStatus And &H1) = 0 Then
                lb += 1
            End If
        End If

        ' The five counter arrays are summed into a Long, so any nonzero counter makes dataCount
        ' positive and feeds the check below.
        dataCount = 0
        For index0 = 0 To UBound(engineData.digitalOutputOverCurrentCounter)
            dataCount = dataCount + engineData.digitalOutputOverCurrentCounter(index0)
        Next
        For index1 = 0 To UBound(engineData.sensorOutOfRangeCounters)
            dataCount = dataCount + engineData.sensorOutOfRangeCounters(index1)
        Next
        For index2 = 0 To UBound(engineData.injectorOverCurrentCounter)
            dataCount = dataCount + engineData.injectorOverCurrentCounter(index2)
        Next
        For index3 = 0 To UBound(engineData.coilOverCurrentCounter)
            dataCount = dataCount + engineData.coilOverCurrentCounter(index3)
        Next

        For index4 = 0 To UBound(engineData.coilInjectorClippedCounter)
            dataCount = dataCount + engineData.coilInjectorClippedCounter(index4)
        Next

        ' Same fault test as above, without the explicit <> 0; VB treats any nonzero result as
        ' True. A hardware failure takes priority over "Check System Status". The other condition
        ' fires on any latched sensor, injector or coil status, counters, lb, or either enable
        ' byte differing from 255.
        If ((((realTimeData.systemStatus1 And &H2) = 0) Or ((realTimeData.systemStatus2 And &H2))) And ecuOnline) Then
            StatusBarLabel3.Visible = True
            If (realTimeData.systemStatus1 And &H2) = 0 Then
                StatusBarLabel3.Text = "Hardware Failure: Co-Processor"
            Else
                StatusBarLabel3.Text = "Hardware Failure: F-Ram"
            End If
        ElseIf ((lb > 0) Or (realTimeData.sensorHighStatusLatched > 0) Or (realTimeData.sensorLowStatusLatched > 0) Or _
                (realTimeData.p2InjectorStatus > 0) Or (realTimeData.p2CoilStatus > 0) Or (dataCount > 0)) Or (realTimeData.digitalOutputEnable1 <> 255) Or _
                (realTimeData.digitalOutputEnable2 <> 255) Then
            ' Outside the hardware branch, label 3 is shown only while online, even if the other
            ' conditions hold.
            If (ecuOnline = True) Then
                StatusBarLabel3.Visible = True
                StatusBarLabel3.Text = "Check System Status"
            Else
                StatusBarLabel3.Visible = False
            End If
        Else
            StatusBarLabel3.Visible = False
        End If


        ' The Old config fields are refreshed on every pass that gets past the override check, so
        ' they always hold the values from the latest update.
        realTimeData.p2ConfigStatus1Old = realTimeData.p2ConfigStatus1
        realTimeData.p2ConfigStatus2Old = realTimeData.p2ConfigStatus2
        realTimeData.p2ConfigStatus3Old = realTimeData.p2ConfigStatus3

        ' Only a change in dataChangedFlag repaints the button. Unsaved changes show the ECU
        ' marked with asterisks on yellow.
        If dataChangedFlag <> dataChangedFlagOld Then
            If dataChangedFlag = True Then
                ToolStripButton1.Text = "Save" & vbNewLine & "Settings To The" & vbNewLine & "**ECU**"
                ToolStripButton1.BackColor = Color.Yellow
                ToolStripButton1.ForeColor = Color.Black
            Else
                ToolStripButton1.Text = "Save" & vbNewLine & "Settings To The" & vbNewLine & "ECU"
                ToolStripButton1.BackColor = Color.Black
                ToolStripButton1.ForeColor = Color.Yellow
            End If
            dataChangedFlagOld = dataChangedFlag
        End If
    End Sub

    Private Sub StatusBarLabel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles StatusBarLabel3.Click
        OpenStatus()
    End Sub

    Private Sub UpdateFirmware_Click(sender As Object, e As EventArgs) Handles UpdateFirmware.Click
        ' A port of 0 is taken to mean no ECU has been found yet, and the load dialog is not
        ' opened.
        If (myIpPort = 0) Then
            myMsgBox("Please Find the ECU", myMsgBoxType.Critical)
            Exit Sub
        End If

        frmLoad.Owner = Me
        frmLoad.ShowDialog(Me)
        frmLoad.Dispose()
    End Sub

    ''' <summary>
    ''' Each Timer3 tick adds one at a 10 ms interval, so Delay1(50) waits about 0.5 s. A value of 0
    ''' or less returns at once.
    ''' </summary>
    Sub Delay1(delayTimeIn10ms As Integer)
        Timer3.Interval = 10

        Timer3Count = 0
        Timer3.Enabled = True
        ' DoEvents keeps the UI responsive during the wait, but other handlers can run here,
        ' including one that calls Delay1 again and resets Timer3Count.
        While (Timer3Count < delayTimeIn10ms)
            Application.DoEvents()
        End While
        Timer3.Enabled = False
    End Sub
    Private Sub Timer3_Tick(sender As Object, e As EventArgs) Handles Timer3.Tick
        Timer3Count += 1
    End Sub

    ''' <summary>
    ''' Same pattern as Delay1, with a 100 ms interval: Delay(5) waits about half a second. Timer
    ''' ticks can arrive later than the interval, so the wait is a minimum.
    ''' </summary>
    Sub Delay(delayTimeInTenthsOfSeconds As Integer)
        Timer2.Interval = 100

        Timer2Count = 0
        Timer2.Enabled = True
        While (Timer2Count < delayTimeInTenthsOfSeconds)
            Application.DoEvents()
        End While
        Timer2.Enabled = False
    End Sub
    Private Sub Timer2_Tick(sender As Object, e As EventArgs) Handles Timer2.Tick
        Timer2Count += 1
    End Sub

    ''' <summary>
    ''' Nothing is sent while offline. The user gets a message instead.
    ''' </summary>
    Private Sub SaveToEcu()
        Dim errorCode As Long
        If ecuOnline = True Then
            errorCode = frmEthernet.SaveEcuData()
            ' Codes below 4096 count as success, and only super users see the number. 100000 is
            ' reported as a timeout, and any other code is shown raw.
            If (errorCode < 4096) Then
                If (superUserFlag = True) Then
                    myMsgBox("Save Success: " & CStr(errorCode), myMsgBoxType.Ok)
                Else
                    myMsgBox("Save Success", myMsgBoxType.Ok)
                End If
            Else
                If (errorCode = 100000) Then
                    myMsgBox("Save Error: Timeout - Please Save Again", myMsgBoxType.Critical)
                Else
                    myMsgBox("Save Error: " & CStr(errorCode), myMsgBoxType.Critical)
                End If
            End If
        Else
            myMsgBox("ECU NOT Online!", myMsgBoxType.Critical)
        End If

    End Sub
    Private Sub SaveButton_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles SaveButton.Click
        SaveToEcu()
    End Sub

    Private Sub MenuSaveEcuData_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuSaveEcuData.Click
        SaveToEcu()
    End Sub

    ''' <summary>
    ''' The stop command is sent only while online; otherwise the click does nothing.
    ''' </summary>
    Private Sub MenuStopEngine_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MenuStopEngine.Click
        If ecuOnline = True Then
            frmEthernet.StopEngine()
        End If
    End Sub

    ''' <summary>
    ''' This handler has no Handles clause, so it runs only where it is attached with AddHandler or
    ''' called directly. Unlike stop engine, it does not check ecuOnline.
    ''' </summary>
    Private Sub MenuReboot_Click(ByVal sender As Object, ByVal e As EventArgs)
        frmEthernet.SendReboot()
    End Sub


    ''' <summary>
    ''' Windows are hidden with Visible = False, not closed, so their instances and state remain for
    ''' the next time they are shown.
    ''' </summary>
    Sub CloseAllWindows()
        Dim index3, index4, index5, index6 As Integer

        frmFuelGrid.Visible = False
        frmData.Visible = False
        frmIgnitionGrid.Visible = False
        frmRealTimePlot.Visible = False
        frmSetup.Visible = False
        frmComp.Visible = False
        frmAccel.Visible = False
        frmTriggerDiagnostics.Visible = False
        frmCylinderIgnition.Visible = False
        frmCylinderFuel.Visible = False
        frmTriggerDiagnostics.Visible = False
        frmAnalog1.Visible = False
        frmTables.Visible = False
        frmDigitalInput.Visible = False
        frmDigitalOutput.Visible = False
        frmOutputDiagnostics.Visible = False
        frmDigitalNames.Visible = False

        frm3DFuelPlot.Visible = False
        frm3DIgnitionPlot.Visible = False
        frm3DLambdaCorrection.Visible = False
        frm3DLambdaDesired.Visible = False

        frmFuelFactors.Visible = False
        frmIgnitionFactors.Visible = False

        frmStatus.Visible = False
        frmStatus1.Visible = False

        frmDataAcquisition.Visible = False
        frmInputDiagnostics.Visible = False
        frmIac.Visible = False
        frmKnock.Visible = False
        frmStart.Visible = False
        frmYfz.Visible = False
        frmLambda.Visible = False

        frmDesiredLambdaGrid.Visible = False
        frmLambdaArray.Visible = False

        frmSensor.Visible = False

        frmDataUser.Visible = False
        frmSetupUserData.Visible = False

        frmPeakAndHold.Visible = False

        frmSystemColors.Visible = False
        frmEthernetSetup.Visible = False

        For index3 = 0 To UBound(frmPwmArray)
            frmPwmArray(index3).Visible = False
        Next
        For index4 = 0 To UBound(frmCompArray)
            frmCompArray(index4).Visible = False
        Next
        For index5 = 0 To UBound(frmCompBArray)
            frmCompBArray(index5).Visible = False
        Next
        For index6 = 0 To UBound(frmUserArray)
            frmUserArray(index6).Visible = False
        Next

        'NEW VERSION FORMS ARE BELOW
        frmNotes.Visible = False
        frmFuelAngle.Visible = False
        frmSensor.Visible = False

        frmTractionControl.Visible = False
        frmLaunchControl.Visible = False
        frmAntiLagControl.Visible = False
        frmUav.Visible = False

        frmCanBus.Visible = False

        frmSecondaryTables.Visible = False

        frmExtra.Visible = False

        frm2dGraph.Visible = False
        frm3dGraph.Visible = False

        frmCompMap.Visible = False

        frmLight.Visible = False
        frmDisplayArray(0).Visible = False
        frmDisplayArray(1).Visible = False
        frmDisplayArray(2).Visible = False

        frmDataExpander.Visible = False

        frmSpeedLimit.Visible = False

        frmChargeTime.Visible = False

        frmDigitalInputModify.Visible = False

        frmLambda2.Visible = False

        frmOilInjection.Visible = False

        ' The slider is reset before hiding, and only if it is currently visible.
        If frmSlider.Visible = True Then
            frmSlider.resetData()
            frmSlider.Visible = False
        End If
    End Sub

    Private Sub MarkerButton1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MarkerButton1.Click, MarkerButton2.Click, _
        MarkerButton3.Click, MarkerButton4.Click
        Dim i As System.Drawing.Color


        ' Each of the four marker buttons shares this handler. The clicked button's BackColor is
        ' the marker colour passed to the grid.
        i = CType(sender, ToolStripButton).BackColor
        ' windowWithFocus codes 1, 2 and 19 select the fuel, ignition and desired-lambda grids.
        ' Any other window ignores the click.
        Select Case windowWithFocus
            Case 1
                frmFuelGrid.updateMarker(i)
            Case 2
                frmIgnitionGrid.updateMarker(i)
            Case 19
                frmDesiredLambdaGrid.updateMarker(i)
            Case Else
        End Select

    End Sub
    ''' <summary>
    ''' Index 0 hides the marker toolbar and returns. 1, 2 and 3 load fuel, ignition and
    ''' desired-lambda colours. Any other value shows the toolbar but keeps the previous colours.
    ''' </summary>
    Sub SetupMarkers(index As Integer)
        If index = 0 Then
            ToolStrip1.Visible = False
            Exit Sub
        Else
            ToolStrip1.Visible = True
        End If
        Select Case index
            Case 1
                MarkerButton1.BackColor = FuelArrayMarkerColor(0)
                MarkerButton2.BackColor = FuelArrayMarkerColor(1)
                MarkerButton3.BackColor = FuelArrayMarkerColor(2)
                MarkerButton4.BackColor = FuelArrayMarkerColor(3)

                ' Setting Checked can raise CheckedChanged synchronously, so the flag is True only
                ' while the value is assigned from code.
                toolStripGradientCheckedChangeFlag = True
                toolStripGradientEnable.Checked = fuelGradient.gradientEnable
                toolStripGradientCheckedChangeFlag = False
            Case 2
                MarkerButton1.BackColor = IgnitionArrayMarkerColor(0)
                MarkerButton2.BackColor = IgnitionArrayMarkerColor(1)
                MarkerButton3.BackColor = IgnitionArrayMarkerColor(2)
                MarkerButton4.BackColor = IgnitionArrayMarkerColor(3)

                toolStripGradientCheckedChangeFlag = True
                toolStripGradientEnable.Checked = ignitionGradient.gradientEnable
                toolStripGradientCheckedChangeFlag = False
            Case 3
                MarkerButton1.BackColor = DesiredLambdaArrayMarkerColor(0)
                MarkerButton2.BackColor = DesiredLambdaArrayMarkerColor(1)
                MarkerButton3.BackColor = DesiredLambdaArrayMarkerColor(2)
                MarkerButton4.BackColor = DesiredLambdaArrayMarkerColor(3)

                toolStripGradientCheckedChangeFlag = True
                toolStripGradientEnable.Checked = desiredLambdaGradient.gradientEnable
                toolStripGradientCheckedChangeFlag = False
            Case Else

        End Select
    End Sub

    ''' <summary>
    ''' Unlike SetupMarkers, index 0 hides the toolbar but still falls through to Case Else and
    ''' loads slot 6.
    ''' </summary>
    Sub SetupAddMultSmooth(index As Integer)
        If index = 0 Then
            ToolStrip2.Visible = False
        Else
            ToolStrip2.Visible = True
        End If
        ' Index-to-slot map: 1→0, 19→1, 2→2, 9→3, 15→5, anything else →6. The Tag stores the slot,
        ' which the LostFocus handlers use to write the edited value back.
        Select Case index
            Case 1
                If engineData.lambda1SensorChannel > 0 Then
                    ToolStripAfrText.Visible = True
                    ToolStripAfrLabel.Visible = True
                Else
                    ToolStripAfrText.Visible = False
                    ToolStripAfrLabel.Visible = False
                End If
                ToolStripAfrText.Text = afrMultFactor(0).ToString("F2")
                ToolStripAddSubText.Text = AddSubFactor(0).ToString("F2")
                ToolStripMultDivideText.Text = MultDivideFactor(0).ToString("F2")
                ToolStripAddSubText.Tag = 0
                ToolStripMultDivideText.Tag = 0
            Case 19
                ToolStripAddSubText.Text = AddSubFactor(1).ToString("F2")
                ToolStripMultDivideText.Text = MultDivideFactor(1).ToString("F2")
                ToolStripAddSubText.Tag = 1
                ToolStripMultDivideText.Tag = 1
                ToolStripAfrText.Visible = False
                ToolStripAfrLabel.Visible = False
            Case 2
                ToolStripAddSubText.Text = AddSubFactor(2).ToString("F2")
                ToolStripMultDivideText.Text = MultDivideFactor(2).ToString("F2")
                ToolStripAddSubText.Tag = 2
                ToolStripMultDivideText.Tag = 2
                ToolStripAfrText.Visible = False
                ToolStripAfrLabel.Visible = False
            Case 9
                ToolStripAddSubText.Text = AddSubFactor(3).ToString("F2")
                ToolStripMultDivideText.Text = MultDivideFactor(3).ToString("F2")
                ToolStripAddSubText.Tag = 3
                ToolStripMultDivideText.Tag = 3
                ToolStripAfrText.Visible = False
                ToolStripAfrLabel.Visible = False
            Case 15
                ToolStripAddSubText.Text = AddSubFactor(5).ToString("F2")
                ToolStripMultDivideText.Text = MultDivideFactor(5).ToString("F2")
                ToolStripAddSubText.Tag = 5
                ToolStripMultDivideText.Tag = 5
                ToolStripAfrText.Visible = False
                ToolStripAfrLabel.Visible = False
            Case Else
                ToolStripAddSubText.Text = AddSubFactor(6).ToString("F2")
                ToolStripMultDivideText.Text = MultDivideFactor(6).ToString("F2")
                ToolStripAddSubText.Tag = 6
                ToolStripMultDivideText.Tag = 6
                ToolStripAfrText.Visible = False
                ToolStripAfrLabel.Visible = False
        End Select
    End Sub

    Private Sub ToolStripAfrText_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles ToolStripAfrText.LostFocus
        Dim s As MyToolStripTextBox
        Dim f As Single


        s = CType(sender, MyToolStripTextBox) ' cast sender
        Try
            ' Parsing uses the current culture. Empty or invalid text falls back to 1 when
            ' lambdaDisplayType is 0, else 14.7.
            f = CType(s.Text, Single)
        Catch
            If (engineData.lambdaDisplayType = 0) Then 'lambda
                f = 1
            Else
                f = 14.7
            End If
        End Try
        ' The unrounded value is stored, while the box shows two decimals. Only the fuel grid menu
        ' is refreshed.
        afrMultFactor(0) = f
        ToolStripAfrText.Text = f.ToString("F2")

        If frmFuelGrid.Visible = True Then frmFuelGrid.setupGridMenuStrip()
    End Sub

    Private Sub ToolStripAddSubText_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles ToolStripAddSubText.LostFocus
        Dim s As MyToolStripTextBox
        Dim f As Single


        s = CType(sender, MyToolStripTextBox) ' cast sender
        Try
            f = CType(s.Text, Single)
        Catch
            ' Unparseable text resets the factor to 0.
            f = 0
        End Try

        ToolStripAddSubText.Text = f.ToString("F2")
        ' The value is reparsed from the F2 text, so it is stored rounded: "1.236" shows and
        ' stores 1.24. CInt of an unset Tag gives 0.
        AddSubFactor(CInt(s.Tag)) = CType(ToolStripAddSubText.Text, Single)

        If frmFuelGrid.Visible = True Then frmFuelGrid.setupGridMenuStrip()
        If frmIgnitionGrid.Visible = True Then frmIgnitionGrid.setupGridMenuStrip()
        If frmDesiredLambdaGrid.Visible = True Then frmDesiredLambdaGrid.setupGridMenuStrip()
        If frmFuelAngle.Visible = True Then frmFuelAngle.setupGridMenuStrip()

    End Sub

    Private Sub ToolStripMultDivideText_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles ToolStripMultDivideText.LostFocus
        Dim s As MyToolStripTextBox
        Dim f As Single


        s = CType(sender, MyToolStripTextBox) ' cast sender
        Try
            f = CType(s.Text, Single)
        Catch
            ' Unparseable text resets the factor to 1.
            f = 1
        End Try

        ToolStripMultDivideText.Text = f.ToString("F2")
        ' As in the add/subtract handler, the value stored is the rounded one, in the slot held in
        ' the Tag. Every visible grid menu is then rebuilt to reflect it.
        MultDivideFactor(CInt(s.Tag)) = CType(ToolStripMultDivideText.Text, Single)


        If frmFuelGrid.Visible = True Then frmFuelGrid.setupGridMenuStrip()
        If frmIgnitionGrid.Visible = True Then frmIgnitionGrid.setupGridMenuStrip()
        If frmDesiredLambdaGrid.Visible = True Then frmDesiredLambdaGrid.setupGridMenuStrip()
        If frmFuelAngle.Visible = True Then frmFuelAngle.setupGridMenuStrip()

    End Sub

End Class
