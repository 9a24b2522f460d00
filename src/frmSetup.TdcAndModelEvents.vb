' Event handlers for the engine setup form that copy each edited control value into engineData and
' then call WriteSetupBlock. Most handlers do nothing while setupFlag is nonzero, and skip the
' write when the converted value already equals the stored one. setupTDCFrame builds the
' per-cylinder labels and text boxes at runtime and tags each box with its cylinder index; the two
' cylinder LostFocus handlers read that tag to pick the array slot. Changes to engine type, model
' or pulse-to-sync settings also call InitEngineTab after the write.
Imports System.Drawing.Imaging
Imports System.Windows.Forms.Control

Partial Public Class frmSetup
    Inherits System.Windows.Forms.Form


    Private Sub TriggerPolarityCheck_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TriggerPolarityCheck.CheckedChanged

        Dim temp As Byte

        ' A nonzero setupFlag suppresses the change, so the stored polarity is left as it was.
        If setupFlag = 0 Then
            If TriggerPolarityCheck.Checked Then
                temp = 1
            Else
                temp = 0
            End If

            If engineData.triggerPolarityType <> temp Then

                engineData.triggerPolarityType = temp
                ' On the 18+1 and 24+1 crank wheels the sync polarity is kept opposite to the
                ' trigger polarity; for example, checking the box gives trigger 1 and sync 0.
                ' Other wheel types leave syncPolarityType unchanged.
                If (engineData.triggerWheelType = CRANK_WHEEL_TYPE_18_PLUS_1 Or engineData.triggerWheelType = CRANK_WHEEL_TYPE_24_PLUS_1) Then
                    If engineData.triggerPolarityType = 0 Then
                        engineData.syncPolarityType = 1
                    Else
                        engineData.syncPolarityType = 0
                    End If
                End If
                ' A single write carries both the trigger and the sync polarity.
                WriteSetupBlock()
            End If

        End If
    End Sub


    Private Sub FloodCheckBox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FloodCheckBox.CheckedChanged
        If setupFlag = 0 Then

            If FloodCheckBox.Checked Then
                engineData.floodClearEnable = 1
            Else
                engineData.floodClearEnable = 0
            End If
            ' This handler has no equality check, so every checked-state change outside setup
            ' triggers a write, even if the stored value already matches.
            WriteSetupBlock()

        End If
    End Sub

    Private Sub stagedEnable_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles stagedEnable.CheckedChanged
        If setupFlag = 0 Then

            Dim temp As Byte

            If stagedEnable.Checked Then
                temp = 1
            Else
                temp = 0
            End If

            If temp <> engineData.stagedEnable Then
                engineData.stagedEnable = temp
                WriteSetupBlock()
            End If

        End If
    End Sub


    Private Sub stagedLoadCombo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles stagedLoadCombo.SelectedIndexChanged
        If setupFlag = 0 Then

            ' The combo index itself is stored, so the combo's item order must match the index
            ' meaning that engineData expects.
            If engineData.stagedLoadIndex <> stagedLoadCombo.SelectedIndex Then
                engineData.stagedLoadIndex = CByte(stagedLoadCombo.SelectedIndex)
                WriteSetupBlock()
            End If

        End If
    End Sub

    Private Sub stagedRpmCombo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles stagedRpmCombo.SelectedIndexChanged
        If setupFlag = 0 Then

            If engineData.stagedRpmIndex <> stagedRpmCombo.SelectedIndex Then
                engineData.stagedRpmIndex = CByte(stagedRpmCombo.SelectedIndex)
                WriteSetupBlock()
            End If

        End If
    End Sub

    Private Sub tachCombo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tachCombo.SelectedIndexChanged
        If setupFlag = 0 Then

            If engineData.numberOfTachPulsesType <> tachCombo.SelectedIndex Then
                engineData.numberOfTachPulsesType = CByte(tachCombo.SelectedIndex)
                WriteSetupBlock()
            End If

        End If
    End Sub

    Private Sub TypeCombo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TypeCombo.SelectedIndexChanged

        If setupFlag = 0 Then

            ' After a type change the engine tab is rebuilt and the cylinder controls are
            ' re-enabled to fit the new type; this happens only after the write.
            If engineData.engineType <> TypeCombo.SelectedIndex Then
                engineData.engineType = CByte(TypeCombo.SelectedIndex)
                WriteSetupBlock()
                InitEngineTab()
                EnableCylinders()
            End If

        End If


    End Sub

    Private Sub modelCombo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles modelCombo.SelectedIndexChanged

        If setupFlag = 0 Then

            If engineData.modelConfig <> modelCombo.SelectedIndex Then
                engineData.modelConfig = CByte(modelCombo.SelectedIndex)
                ' A new model invalidates any model-specific options, so they are cleared to 0
                ' before the block is written.
                engineData.modelSpecificSetup = 0
                WriteSetupBlock()
                adjustModelSpecificInsAndOuts()
                ' The model window is refreshed only if it is open; otherwise it keeps its old
                ' configuration until it is opened again.
                If frmYfz.Visible = True Then
                    frmYfz.resetModelConfig()
                    frmYfz.SetupFrame()
                End If
                InitEngineTab()
                frmMain.ConfigMonitorBasedOnHardware()
            End If

        End If

    End Sub

    Private Sub IgnRangeTextMax_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IgnRangeTextMax.LostFocus
        Dim temp As Short

        If setupFlag = 0 Then

            ' The comparison is made in ECU units, so an edit that converts to the same Short
            ' value causes no write.
            temp = AngleToEcuUnits(Convert.ToSingle(IgnRangeTextMax.SingleValue))
            If engineData.ignitionAngleMax <> temp Then
                engineData.ignitionAngleMax = temp
                WriteSetupBlock()
            End If

        End If
    End Sub

    Private Sub IgnRangeTextMin_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IgnRangeTextMin.LostFocus
        Dim temp As Short

        If setupFlag = 0 Then

            ' As with the maximum, only a change that survives conversion to ECU units is written;
            ' the minimum is not checked against the maximum here.
            temp = AngleToEcuUnits(Convert.ToSingle(IgnRangeTextMin.SingleValue))
            If engineData.ignitionAngleMin <> temp Then
                engineData.ignitionAngleMin = temp
                WriteSetupBlock()
            End If

        End If

    End Sub

    Private Sub setupTDCFrame()
        Dim i As Integer


        ' Titles get their own loop because cylinderTitle can have a different length from
        ' cylinderLabel.
        For i = 0 To UBound(cylinderTitle)
            cylinderTitle(i) = New System.Windows.Forms.Label()
            tdcFrame.Controls.Add(cylinderTitle(i))
            cylinderTitle(i).AutoSize = True
        Next

        ' cylinderToothText and cylinderAngleText are indexed with cylinderLabel's bounds, so both
        ' must be at least as long as cylinderLabel.
        For i = 0 To UBound(cylinderLabel)
            cylinderLabel(i) = New System.Windows.Forms.Label()
            tdcFrame.Controls.Add(cylinderLabel(i))
            cylinderLabel(i).AutoSize = True

            cylinderToothText(i) = New MyTextBox()
            tdcFrame.Controls.Add(cylinderToothText(i))
            ' The Tag holds the cylinder index that the LostFocus handlers use to index
            ' cylinderTooth and cylinderOffsetAngle.
            cylinderToothText(i).Tag = i
            AddHandler cylinderToothText(i).LostFocus, AddressOf cylinderToothTextLostFocus

            cylinderAngleText(i) = New MyTextBox()
            tdcFrame.Controls.Add(cylinderAngleText(i))
            cylinderAngleText(i).Tag = i
            AddHandler cylinderAngleText(i).LostFocus, AddressOf cylinderAngleTextLostFocus

        Next

        cylinderOrderButton = New Windows.Forms.Button()
        tdcFrame.Controls.Add(cylinderOrderButton)
        AddHandler cylinderOrderButton.Click, AddressOf cylinderOrderButtonClick
        ' Only the width is set here; the button's other layout properties are not set.
        cylinderOrderButton.Width = 200

    End Sub

    Private Sub cylinderOrderButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The pairing dialog is modal and owned by this form, so this form cannot be used until
        ' the dialog closes.
        frmCylinderPairing.ShowDialog(Me)
    End Sub


    ''' <summary>
    ''' Unlike the combo and checkbox handlers, this one does not check setupFlag, so focus loss
    ''' writes whenever the value differs.
    ''' </summary>
    Private Sub cylinderToothTextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim logicalType As Integer
        Dim temp As UInt16
        Dim temp2 As MyTextBox

        temp2 = CType(sender, MyTextBox)

        logicalType = CType(temp2.Tag, Integer)
        ' Convert.ToUInt16 rounds to the nearest whole number and throws OverflowException for
        ' values outside 0 to 65535.
        temp = Convert.ToUInt16(temp2.SingleValue)
        If engineData.cylinderTooth(logicalType) <> temp Then
            engineData.cylinderTooth(logicalType) = temp
            WriteSetupBlock()
        End If

    End Sub

    Private Sub cylinderAngleTextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim logicalType As Integer
        Dim temp As UInt16
        Dim temp2 As MyTextBox

        temp2 = CType(sender, MyTextBox)

        logicalType = CType(temp2.Tag, Integer)
        ' The offset angle is stored as a raw rounded UInt16, with no ECU-unit conversion like the
        ' ignition range fields use.
        temp = Convert.ToUInt16(temp2.SingleValue)

        If engineData.cylinderOffsetAngle(logicalType) <> temp Then
            engineData.cylinderOffsetAngle(logicalType) = temp
            WriteSetupBlock()
        End If

    End Sub


    Private Sub modelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles modelButton.Click
        frmMain.OpenYfz()
    End Sub

    Private Sub sensitivityCombo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles sensitivityCombo.SelectedIndexChanged
        If setupFlag = 0 Then
            If sensitivityCombo.SelectedIndex <> engineData.missingToothSensitivityType Then
                engineData.missingToothSensitivityType = CByte(sensitivityCombo.SelectedIndex)
                WriteSetupBlock()
            End If
        End If
    End Sub

    Private Sub p2sTextBoxLostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim temp As MyTextBox
        Dim ua As UInt16

        If setupFlag = 0 Then
            temp = CType(sender, MyTextBox)

            ' The Tag picks which pulse-to-sync field the box edits; any tag other than 0, 1 or 2
            ' changes nothing.
            Select Case CInt(temp.Tag)
                Case 0
                    ' The value is converted against a 5.0 V reference before it is compared and
                    ' stored.
                    ua = VoltsToEcuUnits(temp.myValue, 5.0F)
                    If (engineData.pulse2SyncDelta <> ua) Then
                        engineData.pulse2SyncDelta = ua
                        WriteSetupBlock()
                        InitEngineTab()
                    End If
                Case 1
                    ua = PercentToEcuUnits(temp.myValue)
                    If (engineData.pulse2SyncPercent <> ua) Then
                        engineData.pulse2SyncPercent = ua
                        WriteSetupBlock()
                        InitEngineTab()
                    End If
                Case 2
                    ' Math.Round uses banker's rounding, so 1500.4 becomes 1500 and 2.5 becomes 2
                    ' before conversion to UInt16.
                    ua = Math.Round(temp.myValue)
                    If (engineData.pulse2SyncRpm <> ua) Then
                        engineData.pulse2SyncRpm = ua
                        WriteSetupBlock()
                        InitEngineTab()
                    End If
            End Select

        End If

    End Sub

    Private Sub p2sChannelSelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim ia As Integer

        If setupFlag = 0 Then
            ' The sender is cast to MyComboBox, so this handler may only be attached to MyComboBox
            ' controls.
            ia = CType(sender, MyComboBox).SelectedIndex
            If engineData.pulse2syncChannel <> ia Then
                engineData.pulse2syncChannel = ia
                WriteSetupBlock()
            End If
        End If
    End Sub


    Private Sub ChargeTimeButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChargeTimeButton.Click
        ' The window is filled by SetupWindow before it is raised, so it shows current data when
        ' it comes to the front.
        frmChargeTime.SetupWindow()
        frmChargeTime.BringToFront()
    End Sub

    Private Sub tachDutyCheckBox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tachDutyCheckBox.CheckedChanged
        Dim temp As Byte

        If setupFlag = 0 Then

            If tachDutyCheckBox.Checked Then
                temp = 1
            Else
                temp = 0
            End If

            ' The flag is written only when the checkbox state differs from the stored 0 or 1.
            If engineData.tachDutyFlag <> temp Then
                engineData.tachDutyFlag = temp
                WriteSetupBlock()
            End If

        End If

    End Sub


End Class
