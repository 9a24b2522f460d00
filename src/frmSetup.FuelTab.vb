' Fills the fuel and ignition tabs of the setup form from engineData and arrayData. InitFuelTab
' sizes each frame, loads the combo lists from lookup arrays, converts stored ECU values into
' display units for the numeric boxes, and sets check states from stored flags. Parts of this work
' go to helpers. setupFuelEnables and setupIgnitionEnables set the compensation check boxes and
' grey out those whose sensor or user channel is not configured. setupStaged builds the staging
' thresholds as midpoints between load and rpm breakpoints, UpdateEveryOther greys the
' every-other-rev controls for sequential injection, and setupChargeMethod replaces the charge
' frame's contents. Frames are positioned only after all are sized, because each location is taken
' from the Bottom or Right of a neighbouring frame.
Partial Public Class frmSetup
    Inherits System.Windows.Forms.Form

#Region " Fuel Tab Routines "

    ''' <summary>
    ''' Sizes come first and locations are assigned in the layout blocks near the end, since each
    ''' frame's position is computed from the edges of frames placed before it.
    ''' </summary>
    Private Sub InitFuelTab()

        Dim index As Integer
        Dim ignIndex As Integer

        ' Setup Fuel Enables
        setupFuelEnables()

        fuelEnableBox.Text = "Fuel "
        fuelEnableBox.Width = 140
        fuelEnableBox.Height = 50

        InjectionTypeFrame.Width = 140
        InjectionTypeFrame.Height = 60

        InjectionTypeCombo.MyFormatFlag = TextFormatFlags.HorizontalCenter
        InjectionTypeCombo.Location = New Point(10, 25)
        InjectionTypeCombo.Width = 120
        InjectionTypeCombo.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        InjectionTypeCombo.Items.Clear()

        ' Setup Fuel Types
        UpdateFuel()

        ' The stored injectionType is used directly as a list position, so the order of
        ' injectionTypeArray must match the stored codes.
        InjectionTypeCombo.SelectedIndex = engineData.injectionType

        ' Setup Every Other Enable
        UpdateEveryOther()

        MinOpenTimeFrame.Width = 140
        MinOpenTimeFrame.Height = 60

        OpenTimeFrame.Width = 180
        OpenTimeFrame.Height = 60

        OpenTimeCombo.MyFormatFlag = TextFormatFlags.HorizontalCenter
        OpenTimeCombo.Location = New Point(10, 25)
        OpenTimeCombo.Width = 120
        OpenTimeCombo.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        OpenTimeCombo.Items.Clear()
        ' The list is filled in array order, so openTimeRangeType below is simply a position in
        ' openTimeRangeArray.
        For index = 0 To UBound(openTimeRangeArray)
            OpenTimeCombo.Items.Add(openTimeRangeArray(index).ToString())
        Next index

        OpenTimeCombo.SelectedIndex = engineData.openTimeRangeType

        FloodFrame.Width = 180
        FloodFrame.Height = 40
        FloodCheckBox.Location = New Point(10, 15)

        ' Any nonzero floodClearEnable counts as on, not just 1.
        If (engineData.floodClearEnable <> 0) Then
            FloodCheckBox.Checked = True
        Else
            FloodCheckBox.Checked = False
        End If

        primeFrame.Width = 180
        primeFrame.Height = 50

        With primeTextBox
            .myMinValue = 0
            .myMaxValue = 60
            .myFormat = "F1"

            ' fuelPumpPrimeTime is kept in ECU units and converted for display; the box is bounded
            ' 0 to 60 and shows one decimal, e.g. 2.5.
            .myValue = EcuUnitsToTime(engineData.fuelPumpPrimeTime)
            .Text = .myValue.ToString(.myFormat)
            .Location = New Point(10, 20)
            .Width = 120
            .TextAlign = HorizontalAlignment.Center
        End With

        With MinOpenTimeText
            .myMinValue = 0
            .myMaxValue = 32
            .myFormat = "F2"

            ' Same time conversion as the prime box, but bounded 0 to 32 and shown with two
            ' decimals, e.g. 1.25.
            .myValue = EcuUnitsToTime(engineData.minOpenTime)
            .Text = .myValue.ToString(.myFormat)
            .Location = New Point(10, 25)
            .Width = 120
            .TextAlign = HorizontalAlignment.Center
        End With

        ' FuelAngleFrame is hidden and is not placed in the layout block below.
        FuelAngleFrame.Visible = False

        PeakAndHoldFrame.Width = 180
        PeakAndHoldFrame.Height = 120
        PeakAndHoldEnable.Location = New Point(10, 20)
        PeakAndHoldEnable.Font = New Font("Arial", fontSize8, FontStyle.Regular)

        ' The label is offset by LabelToTextBoxOffset from the text box top (39 here, 62 for hold)
        ' so its text lines up with the box beside it.
        PeakLabel.Location = New Point(10, 39 + LabelToTextBoxOffset)
        PeakLabel.Font = New Font("Arial", fontSize8, FontStyle.Regular)

        HoldLabel.Font = New Font("Arial", fontSize8, FontStyle.Regular)

        PeakAndHoldAdaptiveEnable.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        PeakAndHoldAdaptiveEnable.Text = "Enable Adaptive Mode"

        With PeakCurrentText
            .myMinValue = 0.0
            .myMaxValue = 8.0
            .myFormat = "F1"
            ' Currents use their own conversion; peak is bounded 0 to 8 and hold 0 to 3, both with
            ' one decimal.
            .myValue = EcuUnitsToCurrent(engineData.peakCurrent)
            .Text = .myValue.ToString(.myFormat)
            .Location = New Point(90, 39)
            .Width = 80
            .TextAlign = HorizontalAlignment.Center
        End With

        HoldLabel.Location = New Point(10, 62 + LabelToTextBoxOffset)
        With HoldCurrentText
            .myMinValue = 0.0
            .myMaxValue = 3.0
            .myFormat = "F1"
            .myValue = EcuUnitsToCurrent(engineData.holdCurrent)
            .Text = .myValue.ToString(.myFormat)
            .Location = New Point(90, 62)
            .Width = 80
            .TextAlign = HorizontalAlignment.Center
        End With

        PeakAndHoldEnable.Checked = EnableCheck(engineData.peakAndHoldEnable)

        ' setupPeakAndHold sets only the adaptive check; the main enable was set on the line
        ' above.
        setupPeakAndHold()

        ' Placed from HoldCurrentText.Bottom, so the hold box must be positioned first; a hold box
        ' 20 high at top 62 puts this check at 92.
        PeakAndHoldAdaptiveEnable.Location = New Point(10, HoldCurrentText.Bottom + 10)

        ' Setup everyOtherFrame here after PeakAndHoldAdaptiveEnable is setup
        everyOtherFrame.Width = 180
        everyOtherFrame.Height = 80
        EveryOtherRevEnable.Location = New Point(10, 20)
        EveryOtherRevEnable.Font = New Font("Arial", fontSize8, FontStyle.Regular)

        EveryOtherRevLabel.Location = New Point(10, 45)
        EveryOtherRevLabel.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        EveryOtherRevLabel.Text = "Max Open" & vbCrLf & "Time"

        With EveryOtherRevText
            .myMinValue = 0
            .myMaxValue = 500
            .myFormat = "F1"
            ' The field name everOtherRevOpenTime is used as it stands; the value goes through the
            ' same time conversion, bounded 0 to 500.
            .myValue = EcuUnitsToTime(engineData.everOtherRevOpenTime)
            .Text = .myValue.ToString(.myFormat)
            .Location = New Point(90, 45)
            .Width = 80
            .TextAlign = HorizontalAlignment.Center
        End With

        EveryOtherRevEnable.Checked = EnableCheck(engineData.everyOtherRevOpenTimeEnable)

        ' Setup Staging
        stagedFrame.Width = 120
        stagedFrame.Height = 190
        stagedEnable.Location = New Point(10, 20)
        stagedLoadLabel.Location = New Point(10, 45)
        stagedLoadCombo.Location = New Point(10, 70)
        stagedRpmLabel.Location = New Point(10, 100)
        stagedRpmCombo.Location = New Point(10, 125)

        stagedEnable.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        stagedLoadLabel.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        stagedLoadCombo.MyFormatFlag = TextFormatFlags.HorizontalCenter
        stagedLoadCombo.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        stagedLoadCombo.Width = 100

        stagedRpmLabel.Text = "Min RPM"
        stagedRpmLabel.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        stagedRpmCombo.MyFormatFlag = TextFormatFlags.HorizontalCenter
        stagedRpmCombo.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        stagedRpmCombo.Width = 100

        ' setupStaged clears and refills both staged lists, so it must run before the stored
        ' indices are applied below.
        setupStaged()
        stagedEnable.Checked = EnableCheck(engineData.stagedEnable)

        ' Load items run from the highest threshold down and end with Not Used, while rpm items
        ' run upward; the stored indices are positions in those lists.
        stagedLoadCombo.SelectedIndex = engineData.stagedLoadIndex
        stagedRpmCombo.SelectedIndex = engineData.stagedRpmIndex

        stagedLoadLabel.Text = "Min Load"
        stagedRpmCombo.Visible = True
        stagedRpmLabel.Visible = True
        stagedLoadCombo.Visible = True
        stagedEnable.Visible = True

        ' Layout the fuel tab
        fuelEnableBox.Location = New Point(10, 10)
        ' With the sizes above: fuelEnableBox spans y 10 to 60, InjectionTypeFrame sits at (10,
        ' 70) down to 130, and MinOpenTimeFrame at (10, 140).
        InjectionTypeFrame.Location = New Point(fuelEnableBox.Left, fuelEnableBox.Bottom + 10)
        MinOpenTimeFrame.Location = New Point(InjectionTypeFrame.Left, InjectionTypeFrame.Bottom + 10)
        ' PeakAndHoldFrame starts at x = 10 + 140 + 10 = 160, level with the top of the fuel
        ' enables.
        PeakAndHoldFrame.Location = New Point(InjectionTypeFrame.Right + 10, fuelEnableBox.Top)
        OpenTimeFrame.Location = New Point(PeakAndHoldFrame.Left, PeakAndHoldFrame.Bottom + 10)
        ' Staged frame at x = 160 + 180 + 10 = 350, then FloodFrame at x = 350 + 120 + 10 = 480.
        stagedFrame.Location = New Point(PeakAndHoldFrame.Right + 10, fuelEnableBox.Top)
        FloodFrame.Location = New Point(stagedFrame.Right + 10, fuelEnableBox.Top)
        ' everyOtherFrame is placed again here because UpdateEveryOther ran before FloodFrame had
        ' its final location.
        everyOtherFrame.Location = New Point(FloodFrame.Left, FloodFrame.Bottom + 10)
        primeFrame.Location = New Point(FloodFrame.Left, everyOtherFrame.Bottom + 10)

        ' Setup Ignition Enables
        setupIgnitionEnables()

        ignitionEnableBox.Text = "Ignition "
        ignitionEnableBox.Width = 140
        ignitionEnableBox.Height = 50

        IgnitionTypeFrame.Width = 140
        IgnitionTypeFrame.Height = 120

        IgnitionTypeCombo.MyFormatFlag = TextFormatFlags.HorizontalCenter
        IgnitionTypeCombo.Location = New Point(10, 30)

        smartCoilCheck.Location = New Point(10, 65)
        smartCoilCheck.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        smartCoilCheck.Text = "Enable external" & vbCrLf & "coil drivers." & vbCrLf & "(Fire on rising edge)"

        ' When hardwareId is 5 the smart coil check is forced on and greyed out, regardless of
        ' engineData.smartCoilEnable.
        If hardwareId = 5 Then
            smartCoilCheck.Enabled = False
            smartCoilCheck.Checked = True
        Else
            smartCoilCheck.Visible = True
            smartCoilCheck.Enabled = True
            ' Unlike the flood check, only a stored value of exactly 1 counts as enabled here.
            If engineData.smartCoilEnable = 1 Then
                smartCoilCheck.Checked = True
            Else
                smartCoilCheck.Checked = False
            End If
        End If

        IgnitionTypeCombo.Width = 120
        IgnitionTypeCombo.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        IgnitionTypeCombo.Items.Clear()
        For ignIndex = 0 To UBound(ignitionTypeArray)
            IgnitionTypeCombo.Items.Add(ignitionTypeArray(ignIndex).ToString())
        Next ignIndex

        ' ignitionType is likewise a direct position in ignitionTypeArray.
        IgnitionTypeCombo.SelectedIndex = engineData.ignitionType

        IgnRangeFrame.Size = New Point(140, 90)

        ChargeTimeFrame.Width = 140
        ChargeTimeFrame.Height = 90

        ' Layout the ignition tab
        ignitionEnableBox.Location = New Point(10, 10)
        ' Ignition layout: type frame at (10, 70), range frame at x = 10 + 140 + 10 = 160, and
        ' charge frame at x = 160 + 140 + 10 = 310.
        IgnitionTypeFrame.Location = New Point(10, ignitionEnableBox.Bottom + 10)
        IgnRangeFrame.Location = New Point(IgnitionTypeFrame.Right + 10, 10)
        ChargeTimeFrame.Location = New Point(IgnRangeFrame.Right + 10, ignitionEnableBox.Top)

        ' Runs after ChargeTimeFrame is sized, because the button is centred using the frame
        ' width.
        setupChargeMethod()

    End Sub

    ''' <summary>
    ''' Created once with the form and added to ChargeTimeFrame by setupChargeMethod.
    ''' </summary>
    Private chargeMethodCombo As New MyComboBox

    ''' <summary>
    ''' The 140 x 90 charge frame holds the charge method and the Configure button that opens the
    ''' charge table. The five single charge time boxes of the designer do not fit and stay hidden.
    ''' engineData holds no method, only times, so the list shows time and cannot be changed.
    ''' </summary>
    Private Sub setupChargeMethod()
        Dim index As Integer

        ' Every child of the frame is hidden first. Anything that should show, such as the combo
        ' and button below, is made visible again afterwards.
        For Each c As Control In ChargeTimeFrame.Controls
            c.Visible = False
        Next
        ChargeTimeFrame.Controls.Add(chargeMethodCombo)

        With chargeMethodCombo
            .MyFormatFlag = TextFormatFlags.HorizontalCenter
            .Location = New Point(10, 25)
            .Width = 120
            .Font = New Font("Arial", fontSize8, FontStyle.Regular)
            .Items.Clear()
            ' Items are added in array order, and the first one is always the one shown.
            For index = 0 To UBound(chargeMethodTypeArray)
                .Items.Add(chargeMethodTypeArray(index))
            Next index
            .SelectedIndex = 0
            .Enabled = False
            .Visible = True
        End With

        ' Centres the button horizontally with integer division, e.g. a 75 wide button in the 140
        ' wide frame gets x = 65 \ 2 = 32, placed 10 below the combo.
        ChargeTimeButton.Location = New Point((ChargeTimeFrame.Width - ChargeTimeButton.Width) \ 2, chargeMethodCombo.Bottom + 10)
        ChargeTimeButton.Visible = True
    End Sub

    ''' <summary>
    ''' Builds staging thresholds as midpoints between adjacent breakpoints, so N breakpoints give N
    ''' - 1 items plus a final Not Used. For TPS with loadArray 0, 100, 200 the scaled values are
    ''' 0.0, 10.0 and 20.0, and the items are "15.0", "5.0", "Not Used".
    ''' </summary>
    Sub setupStaged()

        Dim index As Integer
        Dim tempFloat As Single

        index = UBound(arrayData.loadArray)
        stagedLoadCombo.Items.Clear()
        ' Walks loadArray from the top index down, so the load list is ordered from highest to
        ' lowest threshold.
        Do While index >= 0

            ' Only the three known load types add items; any other loadType leaves the list
            ' holding just Not Used.
            Select Case engineData.loadType
                Case LOAD_TYPE_TPS

                    ' Index 0 has no lower neighbour, so it produces no item.
                    If (index = 0) Then
                        tempFloat = arrayData.loadArray(index) / 10
                    Else
                        ' TPS breakpoints are stored in tenths and shown with one decimal.
                        tempFloat = (arrayData.loadArray(index) / 10 + arrayData.loadArray(index - 1) / 10) / 2
                        stagedLoadCombo.Items.Add(tempFloat.ToString("F1"))
                    End If

                Case LOAD_TYPE_MAP

                    If (index = 0) Then
                        tempFloat = arrayData.loadArray(index) / 100
                    Else
                        ' MAP breakpoints are stored in hundredths and shown with two decimals.
                        tempFloat = (arrayData.loadArray(index) / 100 + arrayData.loadArray(index - 1) / 100) / 2
                        stagedLoadCombo.Items.Add(tempFloat.ToString("F2"))
                    End If

                Case LOAD_TYPE_MAF

                    If (index = 0) Then
                        tempFloat = arrayData.loadArray(index) / 100
                    Else
                        tempFloat = (arrayData.loadArray(index) / 100 + arrayData.loadArray(index - 1) / 100) / 2
                        stagedLoadCombo.Items.Add(tempFloat.ToString("F2"))
                    End If

            End Select

            index = index - 1

        Loop

        ' Not Used goes last, so its position equals the number of midpoint items.
        stagedLoadCombo.Items.Add("Not Used")
        stagedLoadCombo.SelectedIndex = engineData.stagedLoadIndex

        stagedRpmCombo.Items.Clear()
        ' rpm breakpoints are taken upward with no scaling; rpmArray 500, 1000, 2000 gives "750",
        ' "1500", "Not Used", and F0 rounds values such as 750.5.
        For index = 0 To UBound(arrayData.rpmArray)
            If (index = 0) Then
                tempFloat = arrayData.rpmArray(index)
            Else
                tempFloat = ((arrayData.rpmArray(index) + arrayData.rpmArray(index - 1)) / 2)
                stagedRpmCombo.Items.Add(tempFloat.ToString("F0"))
            End If
        Next index

        stagedRpmCombo.Items.Add("Not Used")
        stagedRpmCombo.SelectedIndex = engineData.stagedRpmIndex

    End Sub

    ''' <summary>
    ''' Rebuilds the injection type list from injectionTypeArray and reselects the stored type, so
    ''' engineData.injectionType must be a valid position in that array.
    ''' </summary>
    Private Sub UpdateFuel()

        Dim index As Integer

        ' Setup Fuel Types
        InjectionTypeCombo.Items.Clear()
        For index = 0 To UBound(injectionTypeArray)
            InjectionTypeCombo.Items.Add(injectionTypeArray(index).ToString())
        Next index

        InjectionTypeCombo.SelectedIndex = engineData.injectionType

    End Sub

    ''' <summary>
    ''' Greys out the every-other-rev controls when engineData.injectionType is sequential and
    ''' enables them otherwise; the frame itself stays shown either way. It reads only the stored
    ''' type, so engineData must be updated before this runs.
    ''' </summary>
    Private Sub UpdateEveryOther()

        Dim visible As Boolean

        If engineData.injectionType = FUEL_SYSTEM_TYPE_SEQUENTIAL Then
            ' Disable these items
            visible = False
        Else
            ' Enable these items
            visible = True
        End If

        ' Always visible
        everyOtherFrame.Enabled = True
        everyOtherFrame.Visible = True

        ' Setup Every Other Enable
        everyOtherFrame.Enabled = visible
        EveryOtherRevLabel.Enabled = visible
        EveryOtherRevText.Enabled = visible
        EveryOtherRevEnable.Enabled = visible

        ' Placed from FloodFrame's current position; InitFuelTab sets it again once FloodFrame has
        ' its final location.
        everyOtherFrame.Location = New Point(FloodFrame.Left, FloodFrame.Bottom + 10)

    End Sub

#End Region

#Region " Fuel Enables "

    ''' <summary>
    ''' Sets each fuel check box from its stored flag. Boxes 0 to 10 map to fixed compensations and
    ''' 11 onward to the user channels. A box whose sensor is not configured is greyed out but still
    ''' shows its stored state.
    ''' </summary>
    Sub setupFuelEnables()

        fuelEnableCheckBox(0).Checked = EnableCheck(engineData.fuelEnable)
        fuelEnableCheckBox(1).Checked = EnableCheck(engineData.fuelCompAirEnable)
        fuelEnableCheckBox(2).Checked = EnableCheck(engineData.fuelCompWaterEnable)

        fuelEnableCheckBox(5).Checked = EnableCheck(engineData.fuelCompBatteryEnable)
        fuelEnableCheckBox(6).Checked = EnableCheck(engineData.fuelCompStartingEnable)
        fuelEnableCheckBox(7).Checked = EnableCheck(engineData.fuelCompAccelEnable)
        fuelEnableCheckBox(8).Checked = EnableCheck(engineData.fuelCompDecelEnable)
        fuelEnableCheckBox(4).Checked = EnableCheck(engineData.fuelCompBaroEnable)
        fuelEnableCheckBox(3).Checked = EnableCheck(engineData.fuelCompMapEnable)
        fuelEnableCheckBox(9).Checked = EnableCheck(engineData.lambdaEnable)
        fuelEnableCheckBox(10).Checked = EnableCheck(engineData.cylinderCompFuelEnable)

        fuelEnableCheckBox(11).Checked = EnableCheck(engineData.user(0).enable)
        fuelEnableCheckBox(12).Checked = EnableCheck(engineData.user(1).enable)
        fuelEnableCheckBox(13).Checked = EnableCheck(engineData.user(2).enable)
        fuelEnableCheckBox(FUEL_ENABLE_USER_4).Checked = EnableCheck(engineData.user(3).enable)
        fuelEnableCheckBox(FUEL_ENABLE_USER_5).Checked = EnableCheck(engineData.user(4).enable)
        fuelEnableCheckBox(16).Checked = EnableCheck(engineData.user(5).enable)
        fuelEnableCheckBox(FUEL_ENABLE_USER_7).Checked = EnableCheck(engineData.user(6).enable)
        fuelEnableCheckBox(FUEL_ENABLE_USER_8).Checked = EnableCheck(engineData.user(7).enable)

        ' A sensor type of 0 means there is no sensor, so air and water compensation cannot be
        ' toggled.
        If engineData.airTempSensorType = 0 Then
            fuelEnableCheckBox(1).Enabled = False
        Else
            fuelEnableCheckBox(1).Enabled = True
        End If

        If engineData.waterTempSensorType = 0 Then
            fuelEnableCheckBox(2).Enabled = False
        Else
            fuelEnableCheckBox(2).Enabled = True
        End If

        ' Baro compensation needs both a barometer type and a nonzero channel; either one missing
        ' greys it out.
        If engineData.barometerType = MAP_SENSOR_TYPE_NONE Or engineData.barometerChannel = 0 Then
            fuelEnableCheckBox(4).Enabled = False
        Else
            fuelEnableCheckBox(4).Enabled = True
        End If

        If engineData.mapSensorType = MAP_SENSOR_TYPE_NONE Then
            fuelEnableCheckBox(3).Enabled = False
        Else
            fuelEnableCheckBox(3).Enabled = True
        End If

        If engineData.lambda1SensorChannel = 0 Then
            fuelEnableCheckBox(9).Enabled = False
        Else
            fuelEnableCheckBox(9).Enabled = True
        End If

        Dim index As Integer
        ' User channel i uses box 11 + i, so the check box array must reach 11 +
        ' UBound(engineData.user).
        For index = 0 To UBound(engineData.user)

            If engineData.user(index).channel = USER_CHANNEL_NONE Then
                fuelEnableCheckBox(11 + index).Enabled = False
                fuelEnableCheckBox(11 + index).Text = "User #" & (index + 1)
                fuelEnableCheckBox(11 + index).Visible = True
            Else

                ' Users that modify ignition are hidden from the fuel list. They show on the
                ' ignition tab instead, sharing the same enable flag.
                If engineData.user(index).type = USER_TYPE_MODIFY_IGNITION Then
                    fuelEnableCheckBox(11 + index).Visible = False
                Else
                    fuelEnableCheckBox(11 + index).Enabled = True
                    ' Trim strips padding from the stored name, e.g. user 3 named "Boost  " is
                    ' labelled "U3: Boost".
                    fuelEnableCheckBox(11 + index).Text = "U" & (index + 1) & ": " & Trim((engineData.user(index).nameString))
                    fuelEnableCheckBox(11 + index).Visible = True
                End If
            End If
        Next index

    End Sub

    ''' <summary>
    ''' Only the adaptive check is set here; InitFuelTab calls it after PeakAndHoldEnable is set.
    ''' </summary>
    Sub setupPeakAndHold()

        PeakAndHoldAdaptiveEnable.Checked = EnableCheck(engineData.peakAndHoldAdaptiveEnable)

    End Sub

    ''' <summary>
    ''' Works like setupFuelEnables for the ignition tab. Boxes 0 to 5 map to fixed compensations,
    ''' and user channel i uses box 6 + i. Users that modify fuel are hidden here, the reverse of
    ''' the fuel tab.
    ''' </summary>
    Sub setupIgnitionEnables()

        ignitionEnableCheckBox(0).Checked = EnableCheck(engineData.ignitionEnable)
        ignitionEnableCheckBox(1).Checked = EnableCheck(engineData.ignitionCompAirEnable)
        ignitionEnableCheckBox(2).Checked = EnableCheck(engineData.ignitionCompWaterEnable)
        ignitionEnableCheckBox(3).Checked = EnableCheck(engineData.ignitionCompStartingEnable)
        ignitionEnableCheckBox(4).Checked = EnableCheck(engineData.cylinderCompIgnitionEnable)
        ignitionEnableCheckBox(5).Checked = EnableCheck(engineData.tcEnable)

        ignitionEnableCheckBox(6).Checked = EnableCheck(engineData.user(0).enable)
        ignitionEnableCheckBox(7).Checked = EnableCheck(engineData.user(1).enable)
        ignitionEnableCheckBox(8).Checked = EnableCheck(engineData.user(2).enable)
        ignitionEnableCheckBox(9).Checked = EnableCheck(engineData.user(3).enable)
        ignitionEnableCheckBox(10).Checked = EnableCheck(engineData.user(4).enable)
        ignitionEnableCheckBox(11).Checked = EnableCheck(engineData.user(5).enable)
        ignitionEnableCheckBox(12).Checked = EnableCheck(engineData.user(6).enable)
        ignitionEnableCheckBox(13).Checked = EnableCheck(engineData.user(7).enable)

        If engineData.airTempSensorType = 0 Then
            ignitionEnableCheckBox(1).Enabled = False
        Else
            ignitionEnableCheckBox(1).Enabled = True
        End If

        ' Air and water gating follows the same sensor type rule as the fuel tab.
        If engineData.waterTempSensorType = 0 Then
            ignitionEnableCheckBox(2).Enabled = False
        Else
            ignitionEnableCheckBox(2).Enabled = True
        End If

        Dim index As Integer
        For index = 0 To UBound(engineData.user)

            If engineData.user(index).channel = USER_CHANNEL_NONE Then
                ignitionEnableCheckBox(6 + index).Enabled = False
                ignitionEnableCheckBox(6 + index).Text = "User #" & (index + 1)
                ignitionEnableCheckBox(6 + index).Visible = True
            Else

                ' A user channel appears on only one tab at a time, but both tabs read the same
                ' engineData.user(i).enable flag.
                If engineData.user(index).type = USER_TYPE_MODIFY_FUEL Then
                    ignitionEnableCheckBox(6 + index).Visible = False
                Else
                    ignitionEnableCheckBox(6 + index).Enabled = True
                    ignitionEnableCheckBox(6 + index).Text = "U" & (index + 1) & ": " & Trim((engineData.user(index).nameString))
                    ignitionEnableCheckBox(6 + index).Visible = True
                End If
            End If
        Next index

    End Sub

#End Region

End Class
