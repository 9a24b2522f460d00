' Event handlers for the setup form that copy control edits into the shared engineData record and
' push them to the ECU through frmEthernet. Every handler follows one pattern: read the control,
' turn it into ECU units or a 0/1 byte, compare it with the stored field, and only on a difference
' store the value and send a write. Most settings go out in the setup block via WriteSetupBlock.
' Lambda, cylinder compensation, traction control, peak-and-hold adaptive and the fuel and table
' arrays have their own write calls. Checkbox and combo handlers do nothing while setupFlag is
' True, and other forms are refreshed only while they are Visible.
Partial Public Class frmSetup
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Maps fuelEnableCheckBox positions to settings: 0 is the master fuel enable, 1–8 are the
    ''' compensations, 9 is lambda, 10 is cylinder compensation, and 11 onward are user slots. The
    ''' compensation bytes are overwritten every time without a comparison, and the setup block is
    ''' sent on every call, even when nothing changed.
    ''' </summary>
    Private Sub Fuel_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If setupFlag = False Then
            engineData.fuelEnable = CheckDisable(fuelEnableCheckBox(0).Checked)
            engineData.fuelCompAirEnable = CheckDisable(fuelEnableCheckBox(1).Checked)
            engineData.fuelCompWaterEnable = CheckDisable(fuelEnableCheckBox(2).Checked)
            engineData.fuelCompMapEnable = CheckDisable(fuelEnableCheckBox(3).Checked)
            engineData.fuelCompBaroEnable = CheckDisable(fuelEnableCheckBox(4).Checked)
            engineData.fuelCompBatteryEnable = CheckDisable(fuelEnableCheckBox(5).Checked)
            engineData.fuelCompStartingEnable = CheckDisable(fuelEnableCheckBox(6).Checked)
            engineData.fuelCompAccelEnable = CheckDisable(fuelEnableCheckBox(7).Checked)
            engineData.fuelCompDecelEnable = CheckDisable(fuelEnableCheckBox(8).Checked)

            ' Lambda and cylinder compensation are compared first, so their separate write runs
            ' only on a real change. Both writes happen before the setup block is sent.
            Dim temp As Byte = CheckDisable(fuelEnableCheckBox(9).Checked)
            If temp <> engineData.lambdaEnable Then
                engineData.lambdaEnable = temp
                'send block to ecu
                frmEthernet.WriteLambda()
            End If

            temp = CheckDisable(fuelEnableCheckBox(10).Checked)
            If temp <> engineData.cylinderCompFuelEnable Then
                engineData.cylinderCompFuelEnable = temp
                frmEthernet.WriteCylinderComp()
            End If

            ' The checkbox index is taken from the slot's position in engineData.user, not from a
            ' count of fuel-type slots. For example, slot 2 of type USER_TYPE_MODIFY_FUEL reads
            ' fuelEnableCheckBox(13). Slots of other types keep their enable value.
            For i As Integer = 0 To engineData.user.Length - 1
                If engineData.user(i).type = USER_TYPE_MODIFY_FUEL Then
                    engineData.user(i).enable = CheckDisable(fuelEnableCheckBox(11 + i).Checked)
                End If
            Next
            ' Sent after every field above has been updated, so the block carries the whole new
            ' enable state in a single write.
            frmEthernet.WriteSetupBlock()

            ' Each dependent window re-reads the enables only while it is visible. Hidden windows
            ' are not touched here.
            If frmCompMap.Visible Then
                frmCompMap.setupEnables()
            End If
            If frmComp.Visible Then
                frmComp.setupEnables()
            End If
            If frmMain.frmCompArray(0).Visible Then
                frmMain.frmCompArray(0).setupEnables()
            End If
            If frmMain.frmCompArray(1).Visible Then
                frmMain.frmCompArray(1).setupEnables()
            End If
            If frmAccel.Visible Then
                frmAccel.setupAccelEnables()
                frmAccel.setupDecelEnables()
            End If
            If frmComp.Visible Then
                frmComp.setupEnables()
            End If
            For i As Integer = 0 To frmMain.frmUserArray.Length - 1
                If frmMain.frmUserArray(i).Visible Then
                    frmMain.frmUserArray(i).setupEnables()
                End If
            Next
            If frmMain.frmFuelGrid.Visible Then
                frmMain.frmFuelGrid.UpdateEnable()
            End If
            If frmLambda.Visible Then
                frmLambda.updateValues()
            End If
            If frmCylinderFuel.Visible Then
                frmCylinderFuel.loadData()
            End If
            If frmStart.Visible Then
                frmStart.loadData()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Converts a checkbox state into the 1/0 byte form that engineData uses for every enable flag.
    ''' </summary>
    Private Function CheckDisable(ByVal flag As Boolean) As Byte
        If flag Then
            Return 1
        Else : Return 0
        End If
    End Function

    ''' <summary>
    ''' Inverse of CheckDisable. Only a stored value of exactly 1 maps to True, so any other byte,
    ''' such as 2, reads as unchecked.
    ''' </summary>
    Private Function EnableCheck(ByVal value As Byte) As Boolean
        If value = 1 Then : Return True
        Else : Return False
        End If
    End Function

    ''' <summary>
    ''' Maps ignitionEnableCheckBox positions to settings: 0 is the master ignition enable, 1–3 are
    ''' the compensations, 4 is cylinder compensation, 5 is traction control, and 6 onward are user
    ''' slots. As in the fuel handler, the setup block is sent on every call.
    ''' </summary>
    Private Sub Ignition_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If setupFlag = False Then
            engineData.ignitionEnable = CheckDisable(ignitionEnableCheckBox(0).Checked)
            engineData.ignitionCompAirEnable = CheckDisable(ignitionEnableCheckBox(1).Checked)
            engineData.ignitionCompWaterEnable = CheckDisable(ignitionEnableCheckBox(2).Checked)
            engineData.ignitionCompStartingEnable = CheckDisable(ignitionEnableCheckBox(3).Checked)

            Dim temp As Byte = CheckDisable(ignitionEnableCheckBox(4).Checked)
            If temp <> engineData.cylinderCompIgnitionEnable Then
                engineData.cylinderCompIgnitionEnable = temp
                'send block to ecu
                frmEthernet.WriteCylinderComp()
            End If

            ' The checkbox index follows the slot position, so slot 1 of type
            ' USER_TYPE_MODIFY_IGNITION reads ignitionEnableCheckBox(7).
            For i As Integer = 0 To engineData.user.Length - 1
                If engineData.user(i).type = USER_TYPE_MODIFY_IGNITION Then
                    engineData.user(i).enable = CheckDisable(ignitionEnableCheckBox(6 + i).Checked)
                End If
            Next
            frmEthernet.WriteSetupBlock()

            If frmCompMap.Visible Then
                frmCompMap.setupEnables()
            End If
            If frmComp.Visible Then
                frmComp.setupEnables()
            End If
            If frmMain.frmCompArray(2).Visible Then
                frmMain.frmCompArray(2).setupEnables()
            End If
            If frmMain.frmCompArray(3).Visible Then
                frmMain.frmCompArray(3).setupEnables()
            End If
            If frmAccel.Visible Then
                frmAccel.setupAccelEnables()
            End If
            If frmMain.frmIgnitionGrid.Visible Then
                frmMain.frmIgnitionGrid.UpdateEnable()
            End If
            'tc
            temp = CheckDisable(ignitionEnableCheckBox(5).Checked)
            ' Traction control is handled after the setup block and the grid refreshes. It goes
            ' out through WriteTractionControl, and its window is refreshed only when the value
            ' actually changes.
            If temp <> engineData.tcEnable Then
                engineData.tcEnable = temp
                'send block to ecu
                frmEthernet.WriteTractionControl()
                If frmTractionControl.Visible Then
                    frmTractionControl.setupEnables()
                End If
            End If
            If frmCylinderIgnition.Visible Then
                frmCylinderIgnition.setupEnables()
            End If
            If frmStart.Visible Then
                frmStart.loadData()
            End If
        End If
    End Sub

    ''' <summary>
    ''' One handler serves all five charge time boxes. Each box's Tag gives its index in
    ''' chargeTimeArray, and the entry is converted with TimeToEcuUnits and sent only when it
    ''' differs from the stored value.
    ''' </summary>
    Private Sub chargeTimeText_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chargeTimeText1.LostFocus, chargeTimeText2.LostFocus, chargeTimeText3.LostFocus, chargeTimeText4.LostFocus, chargeTimeText5.LostFocus
        If setupFlag = False Then
            Dim myText As MyTextBox = sender
            ' The Tag must convert to an integer that lies within the bounds of chargeTimeArray,
            ' or CInt or the array access will raise.
            Dim location As Integer = CInt(myText.Tag)
            Dim val As UInt16 = TimeToEcuUnits(CSng(myText.SingleValue))

            If engineData.chargeTimeArray(location) <> val Then
                engineData.chargeTimeArray(location) = val
                frmEthernet.WriteSetupBlock()
            End If
        End If
    End Sub

    ''' <summary>
    ''' CByte rounds to the nearest whole number and raises for values outside 0–255. This handler
    ''' runs on every focus loss, and the comparison keeps it from resending an unchanged tooth
    ''' number.
    ''' </summary>
    Private Sub syncToothText_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles syncToothText.LostFocus
        Dim val As Byte = CByte(syncToothText.SingleValue)
        If engineData.syncTooth <> val Then
            engineData.syncTooth = val
            'send block to ecu
            frmEthernet.WriteSetupBlock()
        End If
    End Sub

    ''' <summary>
    ''' The displayed time is converted to ECU time units before the comparison, so an edit that
    ''' rounds to the same unit value sends nothing.
    ''' </summary>
    Private Sub MinOpenTimeText_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MinOpenTimeText.LostFocus
        Dim val As UInt16 = TimeToEcuUnits(CSng(MinOpenTimeText.SingleValue))
        If engineData.minOpenTime <> val Then
            engineData.minOpenTime = val
            'send block to ecu
            frmEthernet.WriteSetupBlock()
        End If
    End Sub

    ''' <summary>
    ''' The prime time uses the same time-unit conversion and the same rule of sending only on a
    ''' difference.
    ''' </summary>
    Private Sub primeTextBox_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles primeTextBox.LostFocus
        Dim val As UInt16 = TimeToEcuUnits(CSng(primeTextBox.SingleValue))
        If engineData.fuelPumpPrimeTime <> val Then
            engineData.fuelPumpPrimeTime = val
            'send block to ecu
            frmEthernet.WriteSetupBlock()
        End If
    End Sub

    ''' <summary>
    ''' AngleToEcuUnits returns a signed Short, so the fuel angle is stored as a signed ECU value.
    ''' </summary>
    Private Sub FuelAngleText_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FuelAngleText.LostFocus
        Dim val As Short = AngleToEcuUnits(CSng(FuelAngleText.SingleValue))
        If engineData.fuelAngle <> val Then
            engineData.fuelAngle = val
            'send block to ecu
            frmEthernet.WriteSetupBlock()
        End If
    End Sub

    ''' <summary>
    ''' The peak-and-hold graph is drawn from the stored currents, so it is redrawn only after a
    ''' changed value has been stored.
    ''' </summary>
    Private Sub PeakCurrentText_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PeakCurrentText.LostFocus
        Dim val As UInt16 = CurrentToEcuUnits(CSng(PeakCurrentText.SingleValue))
        If engineData.peakCurrent <> val Then
            engineData.peakCurrent = val
            'send block to ecu
            frmEthernet.WriteSetupBlock()
            If frmPeakAndHold.Visible Then
                frmPeakAndHold.reDrawGraph()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Mirrors the peak current handler for the hold current, with the same conversion and the same
    ''' graph redraw.
    ''' </summary>
    Private Sub HoldCurrentText_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HoldCurrentText.LostFocus
        Dim val As UInt16 = CurrentToEcuUnits(CSng(HoldCurrentText.SingleValue))
        If engineData.holdCurrent <> val Then
            engineData.holdCurrent = val
            'send block to ecu
            frmEthernet.WriteSetupBlock()
            If frmPeakAndHold.Visible Then
                frmPeakAndHold.reDrawGraph()
            End If
        End If
    End Sub

    ''' <summary>
    ''' The combo's SelectedIndex is stored directly as the cylinder count type code.
    ''' EnableCylinders and the smart coil setup run after the store, so they see the new count.
    ''' </summary>
    Private Sub CylinderCombo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CylinderCombo.SelectedIndexChanged
        If setupFlag = False Then
            If engineData.numberOfCylindersType <> CylinderCombo.SelectedIndex Then
                engineData.numberOfCylindersType = CylinderCombo.SelectedIndex
                'send block to ecu
                frmEthernet.WriteSetupBlock()
                EnableCylinders()
                frmGlobal.setupSmartCoils()
            End If
        End If
    End Sub

    Private Sub FuelAngleCombo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FuelAngleCombo.SelectedIndexChanged
        If setupFlag = False Then
        End If
    End Sub

    ''' <summary>
    ''' Changing the ignition type also affects which cylinders and smart coils apply and whether
    ''' random-to-sync is available. Those three refreshes run after the new type is stored and
    ''' sent.
    ''' </summary>
    Private Sub IgnitionTypeCombo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IgnitionTypeCombo.SelectedIndexChanged
        If setupFlag = False Then
            If engineData.ignitionType <> IgnitionTypeCombo.SelectedIndex Then
                engineData.ignitionType = IgnitionTypeCombo.SelectedIndex
                'send block to ecu
                frmEthernet.WriteSetupBlock()
                EnableCylinders()
                frmGlobal.setupSmartCoils()
                enableRandom2Sync()
            End If
        End If
    End Sub

    ''' <summary>
    ''' UpdateEveryOther runs before EnableCylinders and enableRandom2Sync. All three read the new
    ''' injection type, which is stored first.
    ''' </summary>
    Private Sub InjectionTypeCombo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles InjectionTypeCombo.SelectedIndexChanged
        If setupFlag = False Then
            If engineData.injectionType <> InjectionTypeCombo.SelectedIndex Then
                engineData.injectionType = InjectionTypeCombo.SelectedIndex
                'send block to ecu
                frmEthernet.WriteSetupBlock()
                UpdateEveryOther()
                EnableCylinders()
                enableRandom2Sync()
            End If
        End If
    End Sub

    ''' <summary>
    ''' On a new load type, default fuel and ignition tables are built first, then every table is
    ''' sent, then the setup block. The local grids and any open windows are refreshed only after
    ''' that.
    ''' </summary>
    Private Sub LoadControlCombo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LoadControlCombo.SelectedIndexChanged
        If setupFlag = False Then
            If engineData.loadType <> LoadControlCombo.SelectedIndex Then
                engineData.loadType = LoadControlCombo.SelectedIndex
                'create normal tables of fuel and ignition
                createLoadControlDefaults()
                'send all tables to the ecu
                frmEthernet.WriteTableArrays()
                'send block to ecu
                frmEthernet.WriteSetupBlock()
                'update fuel and ignition grids
                setupStaged()
                If frmTables.Visible Then
                    frmTables.LoadData(0)
                End If
                If frmLambda.Visible Then
                    frmLambda.updateValues()
                End If
                ' For each visible compensation window, the frame is rebuilt before its text is
                ' updated.
                For i As Integer = 0 To frmMain.frmCompArray.Length - 1
                    If frmMain.frmCompArray(i).Visible Then
                        frmMain.frmCompArray(i).updateFrame()
                        frmMain.frmCompArray(i).UpdateText()
                    End If
                Next
            End If
        End If


    End Sub

    ''' <summary>
    ''' The filter type code is the combo index, sent only when it differs from the stored value.
    ''' </summary>
    Private Sub TriggerFilterCombo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TriggerFilterCombo.SelectedIndexChanged
        If setupFlag = False Then
            If engineData.triggerFilterType <> TriggerFilterCombo.SelectedIndex Then
                engineData.triggerFilterType = TriggerFilterCombo.SelectedIndex
                'send block to ecu
                frmEthernet.WriteSetupBlock()
            End If
        End If
    End Sub

    ''' <summary>
    ''' fixOpenTime receives the stored index before the field is overwritten, because it needs the
    ''' old range to rescale the fuel table. The setup block and the window refresh follow once the
    ''' table has been sent.
    ''' </summary>
    Private Sub OpenTimeCombo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OpenTimeCombo.SelectedIndexChanged
        If setupFlag = False Then
            If engineData.openTimeRangeType <> OpenTimeCombo.SelectedIndex Then
                fixOpenTime(engineData.openTimeRangeType, OpenTimeCombo.SelectedIndex)
                engineData.openTimeRangeType = OpenTimeCombo.SelectedIndex
                'send block to ecu
                frmEthernet.WriteSetupBlock()
                frmMain.UpdateOpenWindows()
            End If

        End If
    End Sub
    ''' <summary>
    ''' Rescales every fuel table byte so it keeps the same open time under a new range. Each range
    ''' index maps to a full scale of (index+1)*4, so index 0 gives 4 and index 1 gives 8. The
    ''' arguments are late-bound Objects.
    ''' </summary>
    Private Sub fixOpenTime(ByVal oldIndex As Object, ByVal newIndex As Object)
        ' When both indexes are equal the scale factor would be 1 and no byte would change, so the
        ' method returns without sending anything.
        If oldIndex = newIndex Then Exit Sub
        Dim oldIndexSingle As Single = (oldIndex + 1) * 4
        Dim newIndexSingle As Single = (newIndex + 1) * 4

        Dim ratio As Single = oldIndexSingle / newIndexSingle
        engineData.openTimeRangeType = newIndex
        For i As Integer = 0 To arrayData.fuel.raw.GetUpperBound(0)
            For j As Integer = 0 To arrayData.fuel.raw.GetUpperBound(1)
                ' Converts a raw byte to a time and then back under the new scale. For example,
                ' going from index 0 to index 1 with raw 255 gives 256/256*4 = 4, then 4*256/8 - 1
                ' = 127, and raw 127 becomes 63.
                Dim temp As Single = (arrayData.fuel.raw(i, j) + 1) / 256 * oldIndexSingle
                Dim temp2 As Single = temp * 256 / newIndexSingle - 1
                ' Clamping is needed when moving to a smaller range. From index 1 to index 0, raw
                ' 200 gives 201/256*8 = 6.28125 and 6.28125*256/4 - 1 = 401, which is clamped to
                ' 255.
                If temp2 > 255 Then temp2 = 255
                If temp2 < 0 Then temp2 = 0
                ' The implicit Single-to-Byte conversion rounds the value rather than truncating
                ' it.
                Dim temp3 As Byte = temp2
                arrayData.fuel.raw(i, j) = temp3
            Next
        Next
        ' The bounds passed cover every index of both dimensions, so the whole rescaled table is
        ' written to the ECU.
        frmEthernet.WriteFuelArray(0, arrayData.fuel.raw.GetUpperBound(1), 0, arrayData.fuel.raw.GetUpperBound(0))
    End Sub

    Private Sub SyncPulseCombo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SyncPulseCombo.SelectedIndexChanged
        If setupFlag = False Then
            If engineData.syncPulsesType <> SyncPulseCombo.SelectedIndex Then
                engineData.syncPulsesType = SyncPulseCombo.SelectedIndex
                'send block to ecu
                frmEthernet.WriteSetupBlock()
            End If
        End If
    End Sub

    ''' <summary>
    ''' EnableCylinders and enablePeakAndPolarity run on every selection event, even when the sensor
    ''' type did not change.
    ''' </summary>
    Private Sub SyncSensorCombo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SyncSensorCombo.SelectedIndexChanged
        If setupFlag = False Then
            If engineData.syncSensorType <> SyncSensorCombo.SelectedIndex Then
                engineData.syncSensorType = SyncSensorCombo.SelectedIndex
                ' Sensor types 0 and 3 hide the sync pulse and sync tooth controls. Their stored
                ' values are left as they are and are still sent in the setup block.
                If engineData.syncSensorType = 0 Or engineData.syncSensorType = 3 Then
                    SyncPulseCombo.Visible = False
                    syncToothText.Visible = False
                    syncToothLabel.Visible = False
                Else
                    SyncPulseCombo.Visible = True
                    syncToothText.Visible = True
                    syncToothLabel.Visible = True
                End If

                'send block to ecu
                frmEthernet.WriteSetupBlock()
            End If
            enablePeakAndPolarity()
            EnableCylinders()
        End If
    End Sub

    ''' <summary>
    ''' enablePeakAndPolarity runs whenever the selection event fires, whether or not the stored
    ''' trigger sensor type changed.
    ''' </summary>
    Private Sub TriggerSensorCombo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TriggerSensorCombo.SelectedIndexChanged
        If setupFlag = False Then
            If engineData.triggerSensorType <> TriggerSensorCombo.SelectedIndex Then
                engineData.triggerSensorType = TriggerSensorCombo.SelectedIndex
                'send block to ecu
                frmEthernet.WriteSetupBlock()
            End If
            enablePeakAndPolarity()
        End If
    End Sub

    ''' <summary>
    ''' A new wheel type is stored and sent, and then fuel, cylinder and peak/polarity controls are
    ''' refreshed. The power-cycle prompt appears only when ecuOnline is set.
    ''' </summary>
    Private Sub TriggerTypeCombo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TriggerTypeCombo.SelectedIndexChanged
        If setupFlag = False Then
            If engineData.triggerWheelType <> TriggerTypeCombo.SelectedIndex Then
                engineData.triggerWheelType = TriggerTypeCombo.SelectedIndex
                'send block to ecu
                frmEthernet.WriteSetupBlock()
                UpdateFuel()
                EnableCylinders()
                enablePeakAndPolarity()
                If ecuOnline Then
                    frmMain.myMsgBox("Please save your data and cycle the power on the ECU for this change!", myMsgBoxType.Ok)
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' The smart coil setup on the global form runs before the setup block is sent.
    ''' </summary>
    Private Sub smartCoilCheck_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles smartCoilCheck.CheckedChanged
        If setupFlag = False Then
            Dim val As Byte
            If smartCoilCheck.Checked Then
                val = 1
            Else
                val = 0
            End If
            If val <> engineData.smartCoilEnable Then
                engineData.smartCoilEnable = val
                frmGlobal.setupSmartCoils()
                'send block to ecu
                frmEthernet.WriteSetupBlock()
            End If

            'put a warning in about needing external resistors for 0-05 atleast board
            If daughterBoardID = DAUGHTER_BOARD_ID_IG_001 Or daughterBoardID = DAUGHTER_BOARD_ID_IG_003 Then
            ElseIf engineData.smartCoilEnable = 1 Then
                ' This warning appears whenever the enable is 1 and the daughter board is neither
                ' IG_001 nor IG_003. It also appears on events where the stored value did not
                ' change.
                Dim msgStr As String = "Warning: To use external coil drivers on this box you MUST use external pullup resistors!"

                frmMain.myMsgBox(msgStr, myMsgBoxType.Ok)

            End If
        End If

    End Sub

    ''' <summary>
    ''' This setting is sent with WritePeakAndHold instead of the setup block. When its window is
    ''' open, values, enables, layout and graph are refreshed in that order.
    ''' </summary>
    Private Sub PeakAndHoldAdaptive_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PeakAndHoldAdaptiveEnable.CheckedChanged
        If setupFlag = False Then
            Dim val As Byte
            If PeakAndHoldAdaptiveEnable.Checked Then
                val = 1
            Else
                val = 0
            End If
            If val <> engineData.peakAndHoldAdaptiveEnable Then
                engineData.peakAndHoldAdaptiveEnable = val
                'send block to ecu
                frmEthernet.WritePeakAndHold()
                If frmPeakAndHold.Visible Then
                    frmPeakAndHold.updateValues()
                    frmPeakAndHold.setupEnables()
                    frmPeakAndHold.moveFrame()
                    frmPeakAndHold.reDrawGraph()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Unlike the adaptive setting, this enable goes out in the setup block. Its window refresh
    ''' skips updateValues.
    ''' </summary>
    Private Sub PeakAndHoldEnable_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PeakAndHoldEnable.CheckedChanged
        If setupFlag = False Then
            Dim val As Byte
            If PeakAndHoldEnable.Checked Then
                val = 1
            Else
                val = 0
            End If
            If val <> engineData.peakAndHoldEnable Then
                engineData.peakAndHoldEnable = val
                'send block to ecu
                frmEthernet.WriteSetupBlock()
                If frmPeakAndHold.Visible Then
                    frmPeakAndHold.setupEnables()
                    frmPeakAndHold.moveFrame()
                    frmPeakAndHold.reDrawGraph()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Stored as 1/0 and sent only on change. The open time itself is handled by
    ''' EveryOtherRevText_LostFocus.
    ''' </summary>
    Private Sub EveryOtherRevEnable_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EveryOtherRevEnable.CheckedChanged
        If setupFlag = False Then
            Dim val As Byte
            If EveryOtherRevEnable.Checked Then
                val = 1
            Else
                val = 0
            End If
            If val <> engineData.everyOtherRevOpenTimeEnable Then
                engineData.everyOtherRevOpenTimeEnable = val
                'send block to ecu
                frmEthernet.WriteSetupBlock()
            End If

        End If
    End Sub

    ''' <summary>
    ''' RadioButton0–4 map to types 0–4. Every button in the group raises this event, and if none is
    ''' checked, val stays 0. The comparison stops repeated events from resending the same type.
    ''' </summary>
    Private Sub PrimaryRevLimitType_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton0.CheckedChanged, RadioButton1.CheckedChanged, RadioButton2.CheckedChanged, RadioButton3.CheckedChanged, RadioButton4.CheckedChanged
        If setupFlag = False Then
            Dim val As Byte
            If RadioButton0.Checked Then
                val = 0
            End If
            If RadioButton1.Checked Then
                val = 1
            End If
            If RadioButton2.Checked Then
                val = 2
            End If
            If RadioButton3.Checked Then
                val = 3
            End If
            If RadioButton4.Checked Then
                val = 4
            End If

            If val <> engineData.primaryRevLimitType Then
                engineData.primaryRevLimitType = val
                'send block to ecu
                frmEthernet.WriteSetupBlock()
            End If

        End If
    End Sub

    ''' <summary>
    ''' The mapping comes from the If chain, not from the order of the Handles list: RadioButton10
    ''' is type 0 and RadioButton14 is type 4.
    ''' </summary>
    Private Sub BoostRevLimitType_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton10.CheckedChanged, RadioButton14.CheckedChanged, RadioButton13.CheckedChanged, RadioButton12.CheckedChanged, RadioButton11.CheckedChanged
        If setupFlag = False Then
            Dim val As Byte
            If RadioButton10.Checked Then
                val = 0
            End If
            If RadioButton11.Checked Then
                val = 1
            End If
            If RadioButton12.Checked Then
                val = 2
            End If
            If RadioButton13.Checked Then
                val = 3
            End If
            If RadioButton14.Checked Then
                val = 4
            End If

            If val <> engineData.boostRevLimitType Then
                engineData.boostRevLimitType = val
                'send block to ecu
                frmEthernet.WriteSetupBlock()
            End If

        End If
    End Sub

    ''' <summary>
    ''' RadioButton5 through RadioButton9 map to secondary types 0 through 4, with 0 as the fallback
    ''' when none is checked.
    ''' </summary>
    Private Sub SecondaryRevLimitType_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton9.CheckedChanged, RadioButton8.CheckedChanged, RadioButton7.CheckedChanged, RadioButton6.CheckedChanged, RadioButton5.CheckedChanged
        If setupFlag = False Then
            Dim val As Byte
            If RadioButton5.Checked Then
                val = 0
            End If
            If RadioButton6.Checked Then
                val = 1
            End If
            If RadioButton7.Checked Then
                val = 2
            End If
            If RadioButton8.Checked Then
                val = 3
            End If
            If RadioButton9.Checked Then
                val = 4
            End If

            If val <> engineData.secondaryRevLimitType Then
                engineData.secondaryRevLimitType = val
                'send block to ecu
                frmEthernet.WriteSetupBlock()
            End If

        End If
    End Sub

    ''' <summary>
    ''' The deadband is narrowed straight to UInt16 with no unit conversion, so the stored value is
    ''' the number as typed.
    ''' </summary>
    Private Sub PrevLimitDeadbandText_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PrevLimitDeadbandText.LostFocus
        Dim val As UInt16 = PrevLimitDeadbandText.SingleValue
        If engineData.primaryRevLimitDeadband <> val Then
            engineData.primaryRevLimitDeadband = val
            frmEthernet.WriteSetupBlock()
        End If
    End Sub

    ''' <summary>
    ''' Like the primary deadband, this is stored as typed with no unit conversion.
    ''' </summary>
    Private Sub SrevLimitDeadbandText_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SrevLimitDeadbandText.LostFocus
        Dim val As UInt16 = SrevLimitDeadbandText.SingleValue
        If engineData.secondaryRevLimitDeadband <> val Then
            engineData.secondaryRevLimitDeadband = val
            frmEthernet.WriteSetupBlock()
        End If
    End Sub

    ''' <summary>
    ''' The boost deadband is a pressure, converted with PressureToEcuUnits into a signed Short.
    ''' </summary>
    Private Sub brevLimitDeadbandText_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bRevLimitDeadBandText.LostFocus
        Dim val As Short = PressureToEcuUnits(CSng(bRevLimitDeadBandText.SingleValue))
        If engineData.boostRevLimitDeadband <> val Then
            engineData.boostRevLimitDeadband = val
            frmEthernet.WriteSetupBlock()
        End If
    End Sub

    ''' <summary>
    ''' The RPM is stored as typed, narrowed to UInt16.
    ''' </summary>
    Private Sub PrimaryRevLimitRpmText_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PrimaryRevLimitRpmText.LostFocus
        Dim val As UInt16 = PrimaryRevLimitRpmText.SingleValue
        If engineData.primaryRevLimitRpm <> val Then
            engineData.primaryRevLimitRpm = val
            frmEthernet.WriteSetupBlock()
        End If
    End Sub

    ''' <summary>
    ''' Same handling as the primary limit, written to the secondary limit field.
    ''' </summary>
    Private Sub SecondaryRevLimitRpmText_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SecondaryRevLimitRpmText.LostFocus
        Dim val As UInt16 = SecondaryRevLimitRpmText.SingleValue
        If engineData.secondaryRevLimitRpm <> val Then
            engineData.secondaryRevLimitRpm = val
            frmEthernet.WriteSetupBlock()
        End If
    End Sub

    ''' <summary>
    ''' The boost limit MAP is converted with PressureToEcuUnits, the same conversion used for the
    ''' boost deadband.
    ''' </summary>
    Private Sub bRevLimitMapText_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bRevLimitMapText.LostFocus
        Dim val As Short = PressureToEcuUnits(CSng(bRevLimitMapText.SingleValue))
        If engineData.boostRevLimitMap <> val Then
            engineData.boostRevLimitMap = val
            frmEthernet.WriteSetupBlock()
        End If
    End Sub

    ''' <summary>
    ''' The time is converted with TimeToEcuUnits and stored in everOtherRevOpenTime. Sending it
    ''' only on change follows the same rule as the other time fields.
    ''' </summary>
    Private Sub EveryOtherRevText_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EveryOtherRevText.LostFocus
        Dim val As UInt16 = TimeToEcuUnits(CSng(EveryOtherRevText.SingleValue))
        If engineData.everOtherRevOpenTime <> val Then
            engineData.everOtherRevOpenTime = val
            'send block to ecu
            frmEthernet.WriteSetupBlock()
        End If


    End Sub

    ''' <summary>
    ''' The checkbox maps to a 1/0 peak type, which is sent only when it differs from the stored
    ''' value.
    ''' </summary>
    Private Sub SyncPeakCheck_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SyncPeakCheck.CheckedChanged
        If setupFlag = False Then
            Dim val As Byte
            If SyncPeakCheck.Checked Then
                val = 1
            Else
                val = 0
            End If
            If engineData.syncPeakType <> val Then
                engineData.syncPeakType = val
                'send block to ecu
                frmEthernet.WriteSetupBlock()
            End If

        End If
    End Sub

    ''' <summary>
    ''' The polarity uses the same 1/0 mapping and the same rule of sending only on change as the
    ''' sync peak type.
    ''' </summary>
    Private Sub SyncPolarityCheck_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SyncPolarityCheck.CheckedChanged
        If setupFlag = False Then
            Dim val As Byte
            If SyncPolarityCheck.Checked Then
                val = 1
            Else
                val = 0
            End If
            If engineData.syncPolarityType <> val Then
                engineData.syncPolarityType = val
                'send block to ecu
                frmEthernet.WriteSetupBlock()
            End If

        End If
    End Sub

    ''' <summary>
    ''' enablePeakAndPolarity reruns only when the stored value actually changes, so those controls
    ''' reflect the new mode.
    ''' </summary>
    Private Sub run2SyncCheckBox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles run2SyncCheckBox.CheckedChanged
        If setupFlag = False Then
            Dim val As Byte
            If run2SyncCheckBox.Checked Then
                val = 1
            Else
                val = 0
            End If

            If engineData.run2SyncEnable <> val Then
                engineData.run2SyncEnable = val
                'send block to ecu
                frmEthernet.WriteSetupBlock()
                enablePeakAndPolarity()
            End If

        End If

    End Sub

    ''' <summary>
    ''' Handled the same way as run2Sync: a 1/0 store, a setup block write, and a peak/polarity
    ''' refresh, all only on change.
    ''' </summary>
    Private Sub random2SyncCheckBox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles random2SyncCheckBox.CheckedChanged
        If setupFlag = False Then
            Dim val As Byte

            If random2SyncCheckBox.Checked Then
                val = 1
            Else
                val = 0
            End If

            If engineData.random2SyncEnable <> val Then
                engineData.random2SyncEnable = val
                'send block to ecu
                frmEthernet.WriteSetupBlock()
                enablePeakAndPolarity()
            End If

        End If
    End Sub

    ''' <summary>
    ''' The trigger peak type is 1/0 from the checkbox and goes out in the setup block only when it
    ''' changes.
    ''' </summary>
    Private Sub TriggerPeakCheck_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TriggerPeakCheck.CheckedChanged
        If setupFlag = False Then
            Dim val As Byte
            If TriggerPeakCheck.Checked Then
                val = 1
            Else
                val = 0
            End If
            If engineData.triggerPeakType <> val Then
                engineData.triggerPeakType = val
                'send block to ecu
                frmEthernet.WriteSetupBlock()
            End If

        End If
    End Sub
End Class
