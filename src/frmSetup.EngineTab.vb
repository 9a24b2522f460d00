' Builds the Engine tab of the setup form by placing each frame and control at fixed coordinates,
' filling every combo box from its option array and loading the current selections from
' engineData. InitEngineTab does this layout and loading, then calls enablePeakAndPolarity. That
' method reads engineData rather than the controls and decides which peak, polarity, sync-tooth,
' pulse-2-sync, sensitivity and run/random-2-sync controls are visible. It ends by calling
' enableRandom2Sync, which can clear the random-2-sync option and call WriteSetupBlock when
' checkForRandom2Sync rejects it. The remaining handler owner-draws the tab headers, drawing the
' selected tab's caption in bold.
Partial Public Class frmSetup
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Frames sit in columns: the cylinder, load-control and tach frames stack at x=5, with trigger
    ''' at x=135, sync at x=345, and engine type and model at x=555. Each combo is cleared, refilled
    ''' from its array and then given SelectedIndex from engineData. So each stored engineData index
    ''' is the item's position in that array and must lie between 0 and the array's upper bound.
    ''' </summary>
    Private Sub InitEngineTab()

        Dim k As Integer
        Dim m As Integer

        ' The crank frame is hidden here, and nothing below makes it visible again.
        CrankFrame.Visible = False

        ' ****************************************************************************************
        ' EngineTab -> # of Cyinder (1-16)
        '*****************************************************************************************

        CylinderFrame.Location = New Point(5, 5)

        CylinderFrame.Width = 120
        CylinderFrame.Height = 55


        CylinderCombo.Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)

        ' Clearing first means a second call to InitEngineTab rebuilds the list instead of
        ' appending duplicate entries.
        CylinderCombo.Items.Clear()
        CylinderCombo.MyFormatFlag = TextFormatFlags.HorizontalCenter
        CylinderCombo.Location = New Point(10, 20)
        CylinderCombo.Width = 100

        For k = 0 To UBound(numberOfCylindersArray)
            CylinderCombo.Items.Add(numberOfCylindersArray(k).ToString)
        Next k
        CylinderCombo.SelectedIndex = engineData.numberOfCylindersType

        ' ****************************************************************************************
        ' EngineTab -> Load Control Type  
        '*****************************************************************************************

        LoadControlFrame.Location = New Point(5, 70)
        LoadControlFrame.Width = 120
        LoadControlFrame.Height = 55

        LoadControlCombo.Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)

        LoadControlCombo.Items.Clear()
        LoadControlCombo.MyFormatFlag = TextFormatFlags.HorizontalCenter
        LoadControlCombo.Location = New Point(10, 25)
        LoadControlCombo.Width = 100

        For k = 0 To UBound(loadControlArray)
            LoadControlCombo.Items.Add(loadControlArray(k).ToString)
        Next k
        LoadControlCombo.SelectedIndex = engineData.loadType

        ' ****************************************************************************************
        ' EngineTab -> # tach Pulses(ie 1/2,2,4,8)
        '*****************************************************************************************

        tachFrame.Location = New Point(5, 135)
        tachFrame.Width = 120
        tachFrame.Height = 70


        tachCombo.Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)
        tachCombo.Location = New Point(10, 20)
        tachCombo.MyFormatFlag = TextFormatFlags.HorizontalCenter
        tachCombo.Width = 100

        tachCombo.Items.Clear()
        For m = 0 To UBound(numberOfTachPulsesArray)
            tachCombo.Items.Add(numberOfTachPulsesArray(m))
        Next m
        tachCombo.SelectedIndex = engineData.numberOfTachPulsesType

        tachDutyCheckBox.Location = New Point(tachCombo.Left, tachCombo.Bottom + 8)
        ' The stored flags are numeric, so any value above zero checks the box and zero or a
        ' negative value clears it. The same rule is used for every check box below.
        If engineData.tachDutyFlag > 0 Then
            tachDutyCheckBox.Checked = True
        Else
            tachDutyCheckBox.Checked = False
        End If

        ' ****************************************************************************************
        ' EngineTab -> Trigger Wheel Type (ie. uni in-line 1-7,12-1, GM 6-60-2 ....)
        '*****************************************************************************************

        TriggerFrame.Location = New Point(135, 5)
        TriggerFrame.Width = 200
        TriggerFrame.Height = 200


        TriggerTypeCombo.Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)

        TriggerTypeCombo.Items.Clear()
        TriggerTypeCombo.MyFormatFlag = TextFormatFlags.HorizontalCenter
        TriggerTypeCombo.Location = New Point(10, 55)
        TriggerTypeCombo.Width = 180
        For k = 0 To UBound(triggerWheelTypeArray)
            TriggerTypeCombo.Items.Add(triggerWheelTypeArray(k).ToString)
        Next k
        TriggerTypeCombo.SelectedIndex = engineData.triggerWheelType

        ' ****************************************************************************************
        ' EngineTab -> Trigger Sensor Type ( Variable Reluctance, Optical, 3 wire hall)
        '*****************************************************************************************
        TriggerSensorCombo.Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)

        TriggerSensorCombo.MyFormatFlag = TextFormatFlags.HorizontalCenter
        TriggerSensorCombo.Location = New Point(10, 20)
        TriggerSensorCombo.Width = 180

        TriggerSensorCombo.Items.Clear()
        For k = 0 To UBound(triggerSensorTypeArray)
            TriggerSensorCombo.Items.Add(triggerSensorTypeArray(k).ToString)
        Next k
        TriggerSensorCombo.SelectedIndex = engineData.triggerSensorType

        ' ****************************************************************************************
        ' EngineTab -> Pulse Filters (pulse filter #,1-16)
        '*****************************************************************************************

        triggerLabel.Text = "Pulse Filter"
        ' The label sits LabelToTextBoxOffset lower than the combo at y=90, which lines its text
        ' up with the combo's text.
        triggerLabel.Location = New Point(10, 90 + LabelToTextBoxOffset)
        triggerLabel.Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)

        With TriggerFilterCombo
            .MyFormatFlag = TextFormatFlags.HorizontalCenter
            .Location = New Point(80, 90)
            .Width = 110

            .Items.Clear()
            For k = 0 To UBound(triggerFilterTypeArray)
                .Items.Add(triggerFilterTypeArray(k))
            Next k
            .SelectedIndex = engineData.triggerFilterType
        End With

        ' ****************************************************************************************
        ' EngineTab -> Trigger Wheel Polarity Type (Falling/Rising Edge)
        '*****************************************************************************************


        TriggerPolarityCheck.Location = New Point(10, 125)
        TriggerPeakCheck.Location = New Point(10, 145)

        TriggerPolarityCheck.Text = "Positive Going Zero Crossing"
        TriggerPeakCheck.Text = "Peak Track Low"

        sensitivityLabel.Text = "Gap Sensitivity"
        sensitivityLabel.Location = New Point(10, 165)

        ' Here the offset works the other way: the combo is lifted by LabelToTextBoxOffset above
        ' the label's top, which has the same aligning effect.
        sensitivityCombo.Location = New Point(90, sensitivityLabel.Top - LabelToTextBoxOffset)

        sensitivityCombo.MyFormatFlag = TextFormatFlags.HorizontalCenter
        sensitivityCombo.Width = 100


        TriggerPolarityCheck.Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)
        TriggerPeakCheck.Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)
        sensitivityCombo.Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)
        sensitivityLabel.Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)

        If engineData.triggerPolarityType > 0 Then
            TriggerPolarityCheck.Checked = True
        Else
            TriggerPolarityCheck.Checked = False
        End If

        If engineData.triggerPeakType > 0 Then
            TriggerPeakCheck.Checked = True
        Else
            TriggerPeakCheck.Checked = False
        End If


        ' ****************************************************************************************
        ' "enginetab" -> Sync Tooth #
        '*****************************************************************************************
        syncToothText.Location = New Point(100, 84)

        syncToothLabel.Location = New Point(10, 84 + LabelToTextBoxOffset)


        SyncPolarityCheck.Location = New Point(10, syncToothLabel.Bottom + 7)
        SyncPeakCheck.Location = New Point(10, SyncPolarityCheck.Bottom + 7)
        ' The run-2-sync and random-2-sync check boxes are both placed at the same point under the
        ' sync peak check. Which one the user sees depends on the visibility that
        ' enablePeakAndPolarity sets later.
        run2SyncCheckBox.Location = New Point(10, SyncPeakCheck.Bottom + 7)
        run2SyncCheckBox.Text = "Run-2-Sync"

        random2SyncCheckBox.Location = New Point(10, SyncPeakCheck.Bottom + 7)
        random2SyncCheckBox.Text = "Random-2-Sync"

        syncToothLabel.Text = "Sync Tooth"
        SyncPolarityCheck.Text = "Positive Going Zero Crossing"
        SyncPeakCheck.Text = "Peak Track Low"

        SyncPeakCheck.Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)
        SyncPolarityCheck.Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)

        If engineData.run2SyncEnable > 0 Then
            run2SyncCheckBox.Checked = True
        Else
            run2SyncCheckBox.Checked = False
        End If
        If engineData.random2SyncEnable > 0 Then
            random2SyncCheckBox.Checked = True
        Else
            random2SyncCheckBox.Checked = False
        End If

        If engineData.syncPolarityType > 0 Then
            SyncPolarityCheck.Checked = True
        Else
            SyncPolarityCheck.Checked = False
        End If

        If engineData.syncPeakType > 0 Then
            SyncPeakCheck.Checked = True
        Else
            SyncPeakCheck.Checked = False
        End If

        ' The sensitivity combo's layout was set earlier, but its items are only loaded here.
        ' Whether it is shown depends on the trigger wheel type, which enablePeakAndPolarity
        ' checks.
        With sensitivityCombo
            .Items.Clear()

            For k = 0 To UBound(missingToothSensitivityArray)
                .Items.Add(missingToothSensitivityArray(k))
            Next k
            .SelectedIndex = engineData.missingToothSensitivityType
        End With

        SyncFrame.Location = New Point(345, 5)
        SyncFrame.Width = 200
        SyncFrame.Height = 200

        SyncPulseCombo.Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)
        SyncPulseCombo.Items.Clear()
        SyncPulseCombo.MyFormatFlag = TextFormatFlags.HorizontalCenter
        SyncPulseCombo.Location = New Point(10, 55)
        SyncPulseCombo.Width = 180

        SyncPulseCombo.Items.Clear()
        For k = 0 To UBound(syncPulsesArray)
            SyncPulseCombo.Items.Add(syncPulsesArray(k).ToString)
        Next k
        SyncPulseCombo.SelectedIndex = engineData.syncPulsesType

        SyncSensorCombo.Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)

        SyncSensorCombo.MyFormatFlag = TextFormatFlags.HorizontalCenter
        SyncSensorCombo.Location = New Point(10, 20)
        SyncSensorCombo.Width = 180

        SyncSensorCombo.Items.Clear()
        For k = 0 To UBound(syncSensorTypeArray)
            SyncSensorCombo.Items.Add(syncSensorTypeArray(k).ToString)
        Next k
        SyncSensorCombo.SelectedIndex = engineData.syncSensorType

        ' The sync tooth is kept as a whole number from 0 to 120; with format F0 a stored value of
        ' 12 is shown as "12".
        With syncToothText
            .myMinValue = 0
            .myMaxValue = 120
            .myFormat = "F0"
            .myValue = engineData.syncTooth
            .Text = .myValue.ToString(.myFormat)
            .Width = 50
            .TextAlign = HorizontalAlignment.Center
        End With

        ' ****************************************************************************************
        ' "enginetab" -> Select Engine Type
        '*****************************************************************************************

        TypeFrame.Location = New Point(555, 5)
        TypeFrame.Width = 200
        TypeFrame.Height = 85

        TypeCombo.Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)
        TypeCombo.Items.Clear()
        TypeCombo.MyFormatFlag = TextFormatFlags.HorizontalCenter
        TypeCombo.Location = New Point(10, 20)
        TypeCombo.Width = 180

        For k = 0 To UBound(engineTypeArray)
            TypeCombo.Items.Add(engineTypeArray(k).ToString)
        Next
        TypeCombo.SelectedIndex = engineData.engineType
        ' ****************************************************************************************
        ' "enginetab" -> Model Type or Config
        '*****************************************************************************************
        modelFrame.Location = New Point(555, 105)
        modelFrame.Width = 200
        modelFrame.Height = 100

        modelCombo.Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)
        modelCombo.Items.Clear()
        modelCombo.MyFormatFlag = TextFormatFlags.HorizontalCenter
        modelCombo.Location = New Point(10, 20)
        modelCombo.Width = 180
        For k = 0 To UBound(modelConfigArray)
            modelCombo.Items.Add(modelConfigArray(k).ToString)
        Next k
        modelCombo.SelectedIndex = engineData.modelConfig

        With modelButton
            .Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)
            ' Centres the button across the frame. With the frame 200 wide and a button 75 wide,
            ' 200/2 - 75/2 = 62.5, and CInt rounds that to the even value 62. The button sits 10
            ' pixels below the model combo.
            .Location = New Point(CInt(modelFrame.Width / 2 - .Width / 2), modelCombo.Bottom + 10)
        End With


        ' Indexes 0 to 4 are used below, so p2sLabel needs at least five elements.
        For k = 0 To UBound(p2sLabel)
            With p2sLabel(k)
                .AutoSize = True
                .Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)
            End With
        Next

        p2sLabel(0).Location = New Point(10, SyncSensorCombo.Bottom + 10)
        ' "Switch RPM" takes the sync tooth label's slot, so it occupies that space whenever the
        ' sync tooth row is hidden. Label 3 is positioned before label 1 because label 1 is
        ' stacked from label 3's Bottom.
        p2sLabel(3).Location = syncToothLabel.Location
        p2sLabel(1).Location = New Point(10, p2sLabel(3).Bottom + 10)
        p2sLabel(2).Location = New Point(10, p2sLabel(1).Bottom + 10)

        p2sLabel(0).Text = "Channel"
        p2sLabel(1).Text = "Valid Voltage Delta"
        p2sLabel(2).Text = "Switch Percent"
        p2sLabel(3).Text = "Switch RPM"
        p2sLabel(4).Text = ""


        With p2sChannel
            .MyFormatFlag = TextFormatFlags.HorizontalCenter
            .Width = 100

            ' Right-aligns the channel combo inside the sync frame: 200 - 100 - 10 gives x = 90.
            ' It is lifted by the label offset so it lines up with the "Channel" label.
            .Location = New Point(SyncFrame.Width - .Width - 10, p2sLabel(0).Top - LabelToTextBoxOffset)


            .Items.Clear()
            For k = 0 To UBound(pulse2SyncChannelArray)
                .Items.Add(pulse2SyncChannelArray(k))
            Next k
            ' The handler is detached while the stored channel is loaded, so setting SelectedIndex
            ' does not run p2sChannelSelectedIndexChanged as if the user had changed it.
            ' Re-attaching it afterwards keeps exactly one subscription, even across repeated
            ' calls.
            RemoveHandler .SelectedIndexChanged, AddressOf p2sChannelSelectedIndexChanged
            .SelectedIndex = engineData.pulse2syncChannel
            AddHandler .SelectedIndexChanged, AddressOf p2sChannelSelectedIndexChanged


        End With

        For k = 0 To UBound(p2sTextBox)
            With p2sTextBox(k)
                .TextAlign = HorizontalAlignment.Center
                .Width = 75
                .Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)
                ' The index stored in Tag lets the single shared LostFocus handler tell which of
                ' the boxes lost focus.
                .Tag = k
                ' Removing before adding keeps one LostFocus subscription per box when
                ' InitEngineTab runs more than once. A RemoveHandler for a handler that is not
                ' attached does nothing.
                RemoveHandler .LostFocus, AddressOf p2sTextBoxLostFocus
                AddHandler .LostFocus, AddressOf p2sTextBoxLostFocus
            End With
        Next
        ' Boxes pair with the label one index above them: box 0 with "Valid Voltage Delta", box 1
        ' with "Switch Percent" and box 2 with "Switch RPM". Each is right-aligned at x = 200 - 75
        ' - 10 = 115.
        p2sTextBox(0).Location = New Point(SyncFrame.Width - p2sTextBox(0).Width - 10, p2sLabel(1).Top - LabelToTextBoxOffset)
        p2sTextBox(1).Location = New Point(SyncFrame.Width - p2sTextBox(1).Width - 10, p2sLabel(2).Top - LabelToTextBoxOffset)
        p2sTextBox(2).Location = New Point(SyncFrame.Width - p2sTextBox(2).Width - 10, p2sLabel(3).Top - LabelToTextBoxOffset)

        With p2sTextBox(0)
            .myMinValue = 0.1
            .myMaxValue = 5
            .myFormat = "F2"
            ' The delta is stored in ECU units and converted to volts for display, limited to 0.1
            ' to 5 and shown with two decimals. CShort requires the stored value to fit in a
            ' 16-bit signed range.
            .myValue = EcuUnitsToVolts(CShort(engineData.pulse2SyncDelta))
            .Text = Format(.myValue, .myFormat)
        End With

        With p2sTextBox(1)
            .myMinValue = 0
            .myMaxValue = 50
            .myFormat = "F2"
            ' The switch percent is likewise stored in ECU units, converted for display and
            ' limited to 0 to 50.
            .myValue = EcuUnitsToPercent(CShort(engineData.pulse2SyncPercent))
            .Text = Format(.myValue, .myFormat)
        End With

        With p2sTextBox(2)
            .myMinValue = 0
            .myMaxValue = 10000
            .myFormat = "F0"
            ' The RPM is shown as stored, with no unit conversion, and is limited to 0 to 10000.
            .myValue = (engineData.pulse2SyncRpm)
            .Text = Format(.myValue, .myFormat)
        End With

        ' Sync sensor types 0 and 3 hide the sync pulse combo and the sync tooth row.
        ' enablePeakAndPolarity repeats the sync tooth decision and can override it.
        If engineData.syncSensorType = 0 Or engineData.syncSensorType = 3 Then
            SyncPulseCombo.Visible = False
            syncToothText.Visible = False
            syncToothLabel.Visible = False
        Else
            SyncPulseCombo.Visible = True
            syncToothText.Visible = True
            syncToothLabel.Visible = True
        End If
        ' Called last because it overrides visibility set above, and because it expects the p2s
        ' controls to be fully set up.
        enablePeakAndPolarity()

    End Sub
    ''' <summary>
    ''' Reads only engineData, so the relevant engineData fields must already hold the new value
    ''' when this runs after a user change. Otherwise the visibility shown follows the old
    ''' selection.
    ''' </summary>
    Private Sub enablePeakAndPolarity()   ' any things in the EngineTab can turn OFF the peak and polarity
        ' checks depending on sensor type selected: (if Rising Egde or Falling Edge/neg pk track - options for that type of sensor
        ' if Reluctancy then only one option for positoive going zero crossing - that sets peak detect value (NegPk Disable)
        Dim p2sFlag As Boolean
        Dim k As Integer

        ' Trigger sensor type 0 offers both a peak-track option and zero-crossing polarity. Every
        ' other trigger type hides peak tracking and relabels polarity as an edge choice.
        If engineData.triggerSensorType = 0 Then
            TriggerPeakCheck.Visible = True
            TriggerPolarityCheck.Text = "Positive Going Zero Crossing"
        Else
            TriggerPeakCheck.Visible = False
            TriggerPolarityCheck.Text = "Rising Edge"
        End If

        ' Sync sensor type 1 shows both peak and zero-crossing polarity, and type 2 shows only a
        ' rising-edge polarity. Every other type, including 4, hides both.
        If engineData.syncSensorType = 1 Then
            SyncPeakCheck.Visible = True
            SyncPolarityCheck.Visible = True
            SyncPolarityCheck.Text = "Positive Going Zero Crossing"
        ElseIf engineData.syncSensorType = 2 Then
            SyncPeakCheck.Visible = False
            SyncPolarityCheck.Visible = True
            SyncPolarityCheck.Text = "Rising Edge"
        Else
            SyncPeakCheck.Visible = False
            SyncPolarityCheck.Visible = False
        End If

        ' Sync sensor type 4 selects pulse-2-sync mode. The sync tooth row is replaced by the
        ' Switch RPM field, and p2sFlag later shows the rest of the p2s controls.
        If engineData.syncSensorType = 4 Then
            SyncPulseCombo.Visible = False
            syncToothText.Visible = False
            syncToothLabel.Visible = False
            p2sTextBox(2).Visible = True
            p2sLabel(3).Visible = True
            p2sFlag = True
        Else
            p2sFlag = False
            ' When run-2-sync or random-2-sync is enabled, the sync tooth is not used and the
            ' Switch RPM field takes its place.
            If (engineData.run2SyncEnable > 0) Or (engineData.random2SyncEnable > 0) Then
                syncToothText.Visible = False
                syncToothLabel.Visible = False
                p2sTextBox(2).Visible = True
                p2sLabel(3).Visible = True
            Else
                ' In this branch the Switch RPM field always ends up hidden, and only the sync
                ' tooth row depends on the sensor type. For example, types 0 and 3 hide it, while
                ' type 1 shows it.
                If (engineData.syncSensorType = 0) Or (engineData.syncSensorType = 3) Then
                    syncToothText.Visible = False
                    syncToothLabel.Visible = False
                    p2sTextBox(2).Visible = False
                    p2sLabel(3).Visible = False
                Else
                    syncToothText.Visible = True
                    syncToothLabel.Visible = True
                End If
                p2sTextBox(2).Visible = False
                p2sLabel(3).Visible = False
            End If

        End If
        ' p2sFlag drives the remaining p2s controls. Label 3 and box 2 are skipped because the
        ' branches above already set them. With sync type 4, the channel combo, labels 0, 1, 2 and
        ' 4, and boxes 0 and 1 all become visible.
        p2sChannel.Visible = p2sFlag
        For k = 0 To UBound(p2sLabel)
            If k <> 3 Then
                p2sLabel(k).Visible = p2sFlag
            End If
        Next k

        For k = 0 To UBound(p2sTextBox)
            If k <> 2 Then
                p2sTextBox(k).Visible = p2sFlag
            End If
        Next k

        ' Gap sensitivity is offered only for the two wheel types named by these constants; for
        ' all other wheels it is hidden.
        If engineData.triggerWheelType = CRANK_WHEEL_TYPE_12_1 Or engineData.triggerWheelType = CRANK_WHEEL_TYPE_36_1 Then
            sensitivityCombo.Visible = True
            sensitivityLabel.Visible = True
        Else
            sensitivityCombo.Visible = False
            sensitivityLabel.Visible = False
        End If

        ' If checkForRun2Sync rejects run-2-sync, the box is hidden, and it is also unchecked when
        ' engineData still has the option enabled.
        If checkForRun2Sync() Then
            run2SyncCheckBox.Visible = True
        Else
            run2SyncCheckBox.Visible = False
            If engineData.run2SyncEnable > 0 Then
                run2SyncCheckBox.Checked = False
            End If
        End If

        enableRandom2Sync()

    End Sub
    ''' <summary>
    ''' Applies the same show-or-clear rule to random-2-sync. When the option is not allowed but
    ''' still enabled, the box is unchecked before WriteSetupBlock is called and is then hidden.
    ''' </summary>
    Private Sub enableRandom2Sync()
        Dim temp As Boolean

        temp = checkForRandom2Sync()

        If temp Then
            random2SyncCheckBox.Visible = True
        Else
            If engineData.random2SyncEnable > 0 Then
                random2SyncCheckBox.Checked = False
                WriteSetupBlock()
            End If
            random2SyncCheckBox.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Owner-draws each tab header, centring its caption both ways. This event is raised only when
    ''' the tab control's DrawMode is set to an owner-draw mode.
    ''' </summary>
    Private Sub SetupTabControl_DrawItem(sender As Object, e As System.Windows.Forms.DrawItemEventArgs) Handles SetupTabControl.DrawItem

        Dim sf As New StringFormat()
        Dim tc As TabControl = CType(sender, TabControl)
        sf.Alignment = StringAlignment.Center
        sf.LineAlignment = StringAlignment.Center
        ' e.Index is the position of the tab being painted, so each caption is read from its own
        ' tab page.
        Dim s As String = tc.TabPages(e.Index).Text
        Dim r As New Rectangle(e.Bounds.Left, e.Bounds.Top, e.Bounds.Width, e.Bounds.Height)

        ' A header whose state equals Selected is drawn with a bold copy of the control font, and
        ' any other header with a regular copy. The caption is black either way.
        If e.State = DrawItemState.Selected Then
            ' A new Font is created for every paint and disposed straight after drawing, so GDI
            ' font handles do not build up over repeated redraws.
            Dim f As New Font(tc.Font, FontStyle.Bold)
            e.Graphics.DrawString(s, f, Brushes.Black, r, sf)
            f.Dispose()
        Else  ' Not selected, simpley draw with default font & color
            Dim f As New Font(tc.Font, FontStyle.Regular)
            e.Graphics.DrawString(s, f, Brushes.Black, r, sf)
            f.Dispose()
        End If
        ' The StringFormat is also created on every paint, so it is disposed before the handler
        ' returns.
        sf.Dispose()

    End Sub

End Class
