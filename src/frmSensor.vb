' Builds and runs a sensor-setup window whose controls mirror fields of frmGlobal.engineData and
' send every accepted edit to the controller through frmEthernet. SetupWindow builds every frame
' once through SetupFrame, then refreshes all of them with UpdateValues each time the window is
' shown. Each sensor section has a Setup method that creates and places its controls and an Update
' method that reads engineData, converts stored units to display units and sets visibility. Edits
' come back through LostFocus and SelectedIndexChanged handlers, which convert to stored units,
' compare with engineData, write only on a change, and usually re-run the section's Update method.
' The form-level setupFlag holds most handlers idle until construction ends, and the shared filter
' and out-of-range arrays must exist before any section setup places them.
Imports System.Math
Imports System.Windows.Forms

Public Class frmSensor
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Slot of this form in frmGlobal.saveWindow. The constructor sets it to 32, and frmActivated
    ''' writes the literal 32 to windowWithFocus, so the two values must be changed together.
    ''' </summary>
    Dim windowNumber As Integer

    ''' <summary>
    ''' True from construction until SetupWindow has run SetupFrame. While it is True, most
    ''' SelectedIndexChanged and LostFocus handlers return without touching engineData, so
    ''' selections made while controls are being built are not sent back to the controller. Several
    ''' Update methods declare a local Boolean with the same name that hides this field inside those
    ''' methods.
    ''' </summary>
    Dim setupFlag As Boolean

    Public mapFrame As MyFrameBox
    ''' <summary>
    ''' Four rows (Visual Basic array bounds 0 to 3). Rows 0 and 1 are the out-of-range limits in
    ''' the chosen pressure unit. Rows 2 and 3 are the two calibration points, shown either as a
    ''' frequency or as a pressure depending on the MAP sensor type.
    ''' </summary>
    Dim maplabel(3) As Label
    Dim mapCombo As MyComboBox
    Dim mapText(3) As MyTextBox

    ''' <summary>
    ''' Eight filter selectors shared by the sections, indexed 0 air, 1 water, 2 MAP, 3 TPS, 4
    ''' barometer, 5 lambda 1, 6 lambda 2, 7 MAF. setupFilter creates them without a parent, and
    ''' each section setup moves its own pair into its frame. The Tag holds the index, which
    ''' filterComboSelectedIndexChanged uses to choose the engineData field.
    ''' </summary>
    Dim filterCombo(7) As MyComboBox
    Dim filterLabel(7) As Label

    Public unitFrame As MyFrameBox
    ''' <summary>
    ''' unitCombo entries are 0 pressure, 1 temperature, 2 lambda display and 3 distance units.
    ''' unitLabel has three captions. unitText has two boxes, for the primary and secondary
    ''' stoichiometric ratios.
    ''' </summary>
    Dim unitCombo(3) As MyComboBox
    Dim unitLabel(2) As Label
    Dim unitText(1) As MyTextBox

    Public tpsFrame As MyFrameBox

    Dim tpsCombo As MyComboBox
    ''' <summary>
    ''' There are five labels but only four text boxes. Labels 0 to 3 caption the boxes, and label 4
    ''' shows the live TPS voltage written by UpdateTpsVoltage.
    ''' </summary>
    Dim tpsLabel(4) As Label
    Dim tpsText(3) As MyTextBox

    Public airFrame As MyFrameBox
    ''' <summary>
    ''' Seven rows. Rows 0 and 1 are the out-of-range limits. Rows 2 to 4 show thermistor reference
    ''' resistances inside the label text, and UpdateAir keeps their text boxes hidden on every
    ''' path. Rows 5 and 6 hold temperatures at 0.5 V and 4.5 V for voltage-output channels. They
    ''' are placed on top of rows 3 and 4, and only one group is shown at a time.
    ''' </summary>
    Dim airlabel(6) As Label
    Dim airCombo As MyComboBox
    Dim airText(6) As MyTextBox
    Dim airButton As Button
    Dim airChannelCombo As MyComboBox

    Public waterFrame As MyFrameBox
    ''' <summary>
    ''' Same seven-row arrangement as the air arrays, used for the water temperature sensor and its
    ''' engineData fields.
    ''' </summary>
    Dim waterlabel(6) As Label
    Dim waterCombo As MyComboBox
    Dim waterText(6) As MyTextBox
    Dim waterButton As Button
    Dim waterChannelCombo As MyComboBox

    Public baroFrame As MyFrameBox
    Dim barolabel(3) As Label
    ''' <summary>
    ''' baroCombo(0) picks the input channel and baroCombo(1) the sensor type. The four baroText
    ''' rows follow the MAP arrangement: two limits, then two calibration points.
    ''' </summary>
    Dim baroCombo(1) As MyComboBox
    Dim baroText(3) As MyTextBox
    Dim baroButton As Button

    Dim lambdaTypeFrame As MyFrameBox
    Dim lambdaFrame As MyFrameBox
    Dim lambdaSensorCombo As MyComboBox
    Dim lambdaChannelCombo As MyComboBox
    ''' <summary>
    ''' Rows 0 and 1 hold lambda at 0 V and at 5 V. Row 2 holds the voltage at lambda 1.00. Rows 3
    ''' and 4 hold the voltage out-of-range limits. updateLambda shows either rows 0 and 1 or row 2,
    ''' depending on lambdaSensorType, which lets row 2 share row 1's position.
    ''' </summary>
    Dim lambdaLabel(4) As Label
    Dim lambdaText(4) As MyTextBox

    Dim otherlambdaFrame As MyFrameBox
    Dim otherlambdaChannelCombo As MyComboBox
    ''' <summary>
    ''' Second lambda sensor. Row meanings match lambdaText, but the values come from the lambda2
    ''' fields of engineData.
    ''' </summary>
    Dim otherlambdaLabel(4) As Label
    Dim otherlambdaText(4) As MyTextBox

    Dim mafFrame As MyFrameBox
    Dim mafChannelCombo As MyComboBox
    Dim mafTypeCombo As MyComboBox
    ''' <summary>
    ''' Low and high out-of-range limits for the MAF sensor. updateMaf shows them in Hz or in volts
    ''' depending on the MAF channel.
    ''' </summary>
    Public mafLabel(1) As Label
    Dim mafText(1) As MyTextBox
    Dim mafButton As Button

    ''' <summary>
    ''' Out-of-range value controls, one per sensor, using the same index mapping as filterCombo.
    ''' setupOutOfRange creates them and each section setup moves its pair into its own frame.
    ''' </summary>
    Dim outOfRangeLabel(7) As Label
    Dim outOfRangeText(7) As MyTextBox

    Public Sub New()

        InitializeComponent()

        Me.Text = "Setup Sensors"
        windowNumber = 32

        ' No sensor controls are built here. SetupWindow builds them on its first call, and
        ' setupFlag stays True until then so handlers ignore the selections made while building.
        setupFlag = True

    End Sub
    ''' <summary>
    ''' Marks this window as the focused one while it is active. frmDeactivate resets the shared
    ''' value to 0.
    ''' </summary>
    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        frmGlobal.windowWithFocus = 32
    End Sub
    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        frmGlobal.windowWithFocus = 0
    End Sub
    'called on window close 
    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Only a close started by the user clears the saved open flag. A close for any other
        ' CloseReason leaves the flag as it was.
        If (e.CloseReason = CloseReason.UserClosing) Then
            frmGlobal.saveWindow(windowNumber).open = False
        End If

        ' The window state is saved for every close reason, and SetupWindow restores it on the
        ' next showing.
        frmGlobal.saveWindow(windowNumber).windowState = CInt(Me.WindowState)

        ' With overrideDisposeFlag set, the close is cancelled and the form is only hidden, so
        ' this instance keeps its controls. The next SetupWindow call then takes the refresh-only
        ' path, because setupFlag is already False.
        If (frmGlobal.overrideDisposeFlag) Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub
    ''' <summary>
    ''' Marks the window open in saveWindow, restores the saved position and a fixed 1090 by 665
    ''' client size only when the form is in the Normal state, then applies the saved window state.
    ''' The first call builds every control inside SuspendLayout and ResumeLayout and then refreshes
    ''' values. Later calls only refresh values from engineData before making the form visible.
    ''' </summary>
    Public Sub SetupWindow()

        frmGlobal.saveWindow(windowNumber).open = True

        ' Bounds are applied only in the Normal state, which matches SaveFormPosition, so the
        ' stored position always belongs to a normal window.
        If (Me.WindowState = FormWindowState.Normal) Then

            Me.Top = frmGlobal.saveWindow(windowNumber).top
            Me.Left = frmGlobal.saveWindow(windowNumber).left

            Me.ClientSize = New Point(1090, 665)
        End If

        Me.WindowState = CType(frmGlobal.saveWindow(windowNumber).windowState, FormWindowState)

        If (setupFlag) Then
            Me.SuspendLayout()
            SetupFrame()
            ' setupFlag is cleared before UpdateValues, not after it. Index changes that
            ' UpdateValues makes can therefore reach the guarded handlers. Each handler compares
            ' the new index with engineData before writing, and UpdateValues takes every index
            ' from engineData, so these selections send nothing to the controller, although some
            ' handlers re-run their section's Update method.
            setupFlag = False
            UpdateValues()
            Me.ResumeLayout()
        Else
            UpdateValues()
        End If

        Me.Visible = True

    End Sub

    ''' <summary>
    ''' Records bounds only in the Normal state, so the size of a minimized or maximized window
    ''' never replaces the restore position kept in saveWindow.
    ''' </summary>
    Public Sub SaveFormPosition()
        If (Me.WindowState = FormWindowState.Normal) Then
            frmGlobal.saveWindow(windowNumber).top = Me.Top
            frmGlobal.saveWindow(windowNumber).left = Me.Left
            frmGlobal.saveWindow(windowNumber).width = Me.Width
            frmGlobal.saveWindow(windowNumber).height = Me.Height
        End If
    End Sub

    ''' <summary>
    ''' Stores the new position after each user move or resize, then repaints the form.
    ''' </summary>
    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        SaveFormPosition()
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' The order of these calls matters. SetupUnitsFrame runs while setupFlag is True, so its
    ''' UpdateUnits call skips the lambda out-of-range boxes, which setupOutOfRange has not yet
    ''' created. setupFilter and setupOutOfRange must come before every section that moves their
    ''' controls into a frame. SetupMap must precede SetupBaro, which sizes its combos from
    ''' mapFrame.Width. setupLambda must precede setupOtherLambda, which reads lambdaFrame and
    ''' lambdaTypeFrame. moveframes needs every frame to exist.
    ''' </summary>
    Private Sub SetupFrame()

        SetupUnitsFrame()
        setupFilter()
        setupOutOfRange()
        SetupMap()
        SetupBaro()
        SetupTps()
        SetupAir()
        setupWater()
        setupLambda()
        setupOtherLambda()
        setupMaf()

        moveframes()

        ' Help topics are attached to six frames only. The lambda and MAF frames get no help
        ' string here.
        With frmMain.myHelp

            .SetHelpString(Me.mapFrame, CStr(frmGlobal.HELP_FILE_TOPICS.MP_SENSORS_MAP))
            .SetHelpString(Me.tpsFrame, CStr(frmGlobal.HELP_FILE_TOPICS.MP_SENSORS_TPS))
            .SetHelpString(Me.baroFrame, CStr(frmGlobal.HELP_FILE_TOPICS.MP_SENSORS_BAR))
            .SetHelpString(Me.airFrame, CStr(frmGlobal.HELP_FILE_TOPICS.MP_SENSORS_AIR))
            .SetHelpString(Me.waterFrame, CStr(frmGlobal.HELP_FILE_TOPICS.MP_SENSORS_WATER))
            .SetHelpString(Me.unitFrame, CStr(frmGlobal.HELP_FILE_TOPICS.MP_SENSORS_UNITS))


        End With

    End Sub
    ''' <summary>
    ''' Three 250-pixel columns start at x 10, 270 and 530 below the units frame, whose width of 770
    ''' spans them exactly (530 + 250 = 780 = 10 + 770). Each column stacks two frames with 10-pixel
    ''' gaps: TPS over MAF, MAP over barometer, and air over water. Stacked positions read each
    ''' upper frame's Bottom, so frame heights must already be set by the Setup methods.
    ''' </summary>
    Private Sub moveframes()
        unitFrame.Location = New Point(10, 10)
        unitFrame.Width = 770
        airFrame.Location = New Point(530, unitFrame.Bottom + 10)
        waterFrame.Location = New Point(530, airFrame.Bottom + 10)
        mapFrame.Location = New Point(270, unitFrame.Bottom + 10)
        baroFrame.Location = New Point(270, mapFrame.Bottom + 10)

        tpsFrame.Location = New Point(10, unitFrame.Bottom + 10)
        mafFrame.Location = New Point(10, tpsFrame.Bottom + 10)

        ' The lambda frame opens a fourth column 10 pixels right of the air frame, at x 530 + 250
        ' + 10 = 790, with its top level with the units frame.
        lambdaTypeFrame.Location = New Point(airFrame.Right + 10, 10)

        lambdaTypeFrame.Size = New Point(270, 510)
        lambdaFrame.Size = New Point(250, 215)
        otherlambdaFrame.Size = New Point(250, 215)

        ' The two sensor sub-frames stack under the shared type combo with 10-pixel gaps. Two
        ' frames of 215 plus the gaps need 450 pixels below the combo, which fits inside the outer
        ' height of 510.
        lambdaFrame.Location = New Point(10, lambdaSensorCombo.Bottom + 10)
        otherlambdaFrame.Location = New Point(10, lambdaFrame.Bottom + 10)

    End Sub
    ''' <summary>
    ''' Builds the MAF frame from the top down: channel combo, type combo, two limit rows, a
    ''' Calibrate button, then the shared filter 7 and out-of-range 7 controls. Each combo's
    ''' SelectedIndex is set from engineData before AddHandler runs, so these first selections do
    ''' not call the handlers at all.
    ''' </summary>
    Private Sub setupMaf()
        mafFrame = New MyFrameBox
        Me.Controls.Add(mafFrame)
        mafFrame.Text = "MAF"
        mafFrame.Size = New Point(250, 240)

        mafChannelCombo = New MyComboBox
        mafFrame.Controls.Add(mafChannelCombo)
        With mafChannelCombo
            .Items.Clear()
            For i As Integer = 0 To UBound(frmGlobal.mafSensorChannelArray)
                .Items.Add(frmGlobal.mafSensorChannelArray(i))
            Next
            .MyFormatFlag = TextFormatFlags.HorizontalCenter
            .Location = New Point(10, 20)
            .Width = mafFrame.Width - 20
            .Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
            .SelectedIndex = CInt(frmGlobal.engineData.mafSensorChannel)
            AddHandler .SelectedIndexChanged, AddressOf mafChannelComboSelectedIndexChanged
        End With

        mafTypeCombo = New MyComboBox
        mafFrame.Controls.Add(mafTypeCombo)
        With mafTypeCombo
            .Items.Clear()
            For i As Integer = 0 To UBound(frmGlobal.mafSensorTypeArray)
                .Items.Add(frmGlobal.mafSensorTypeArray(i))
            Next
            .MyFormatFlag = TextFormatFlags.HorizontalCenter
            .Location = New Point(10, mafChannelCombo.Bottom + 10)
            .Width = mafFrame.Width - 20
            .Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
            .SelectedIndex = CInt(frmGlobal.engineData.mafSensorType)
            AddHandler .SelectedIndexChanged, AddressOf mafTypeComboSelectedIndexChanged
        End With

        ' mafLabel has two entries (bounds 0 to 1), so this creates two label and text-box pairs.
        ' The Tag on each box is the row index that mafTextLostFocus uses to choose the lower or
        ' upper bound.
        For i As Integer = 0 To UBound(mafLabel)
            mafLabel(i) = New Label
            mafFrame.Controls.Add(mafLabel(i))
            With mafLabel(i)

                .AutoSize = True
                .Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)

            End With

            mafText(i) = New MyTextBox
            mafFrame.Controls.Add(mafText(i))
            With mafText(i)

                .Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)

                .TextAlign = HorizontalAlignment.Center
                .Tag = i
                .Width = 60
                AddHandler .LostFocus, AddressOf mafTextLostFocus
            End With

        Next

        mafLabel(0).Location = New Point(10, mafTypeCombo.Bottom + 15)
        mafLabel(1).Location = New Point(10, mafLabel(0).Bottom + 15)

        ' Boxes are right-aligned 10 pixels inside the frame and raised by LabelToTextBoxOffset so
        ' their text sits level with the label. The second box copies the first box's Left so the
        ' two line up.
        mafText(0).Location = New Point(mafFrame.Width - mafText(0).Width - 10, mafLabel(0).Top - frmGlobal.LabelToTextBoxOffset)
        mafText(1).Location = New Point(mafText(0).Left, mafLabel(1).Top - frmGlobal.LabelToTextBoxOffset)

        mafButton = New Button
        mafFrame.Controls.Add(mafButton)
        With mafButton
            .Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
            .Location = New Point(mafFrame.Width - mafButton.Width - 10, mafLabel(1).Bottom + 15)
            .Text = "Calibrate"
            AddHandler .Click, AddressOf mafButtonClick
        End With

        ' Adding filter 7 and out-of-range 7 to mafFrame's Controls moves these shared controls
        ' into the MAF frame. Their positions follow the button's Bottom, so the button must be
        ' placed first.
        mafFrame.Controls.Add(filterLabel(7))
        mafFrame.Controls.Add(filterCombo(7))
        filterCombo(7).Width = 90
        filterLabel(7).Location = New Point(10, mafButton.Bottom + 15)
        filterCombo(7).Location = New Point(mafFrame.Width - filterCombo(7).Width - 10, filterLabel(7).Top - frmGlobal.LabelToTextBoxOffset)

        mafFrame.Controls.Add(outOfRangeLabel(7))
        mafFrame.Controls.Add(outOfRangeText(7))


        outOfRangeLabel(7).Location = New Point(10, filterLabel(7).Bottom + 10)
        outOfRangeText(7).Location = New Point(180, filterLabel(7).Bottom + 10)

    End Sub

    ''' <summary>
    ''' The local setupFlag hides the form field. Here it only means a MAF channel other than
    ''' MAF_CHANNEL_NONE is chosen, and all rows are hidden when it is False. The Calibrate button
    ''' appears only when a channel is chosen and the type is MAF_SENSOR_TYPE_USER_DEFINED.
    ''' </summary>
    Private Sub updateMaf()

        Dim setupFlag As Boolean
        If frmGlobal.engineData.mafSensorChannel = frmGlobal.MAF_CHANNEL_NONE Then
            setupFlag = False
        Else
            setupFlag = True
        End If
        mafLabel(0).Visible = setupFlag
        mafLabel(1).Visible = setupFlag
        mafText(0).Visible = setupFlag
        mafText(1).Visible = setupFlag
        filterLabel(7).Visible = setupFlag
        filterCombo(7).Visible = setupFlag
        outOfRangeLabel(7).Visible = setupFlag
        outOfRangeText(7).Visible = setupFlag
        mafTypeCombo.Visible = setupFlag
        If setupFlag Then
            If frmGlobal.engineData.mafSensorType = frmGlobal.MAF_SENSOR_TYPE_USER_DEFINED Then
                mafButton.Visible = True
            Else
                mafButton.Visible = False
            End If
        Else
            mafButton.Visible = False
        End If

        ' These assignments copy engineData back into the combos. When the index is unchanged the
        ' handlers have nothing to write. When it differs, the handlers find engineData already
        ' equal and only call updateMaf again.
        mafChannelCombo.SelectedIndex = CInt(frmGlobal.engineData.mafSensorChannel)
        mafTypeCombo.SelectedIndex = CInt(frmGlobal.engineData.mafSensorType)

        Dim freqFlag As Boolean

        ' Channels numbered at or above MAF_CHANNEL_DIGITAL_1 are treated as frequency inputs,
        ' which depends on the channel list placing the digital entries after all others.
        If frmGlobal.engineData.mafSensorChannel >= frmGlobal.MAF_CHANNEL_DIGITAL_1 Then
            freqFlag = True
        Else
            freqFlag = False
        End If

        outOfRangeLabel(7).Text = "Out of Range Value (g/sec)"

        If freqFlag Then

            mafLabel(0).Text = "Low Out of Range Limit (Hz)"
            mafLabel(1).Text = "High Out of Range Limit (Hz)"

            With mafText(0)

                .myMinValue = 0
                .myMaxValue = 15000
                .myFormat = "F1"

                ' Frequency limits are stored at twice the Hz value. A stored 3000 shows as 1500.0
                ' Hz, and mafTextLostFocus multiplies the entry by 2 to store it again. The 0 to
                ' 15000 Hz range reaches 30000 stored, which still fits a Short.
                .myValue = CSng(frmGlobal.engineData.mafLowerBounds / 2)
                .Text = Format(mafText(0).myValue, mafText(0).myFormat)

            End With

            With mafText(1)

                .myMinValue = 0
                .myMaxValue = 15000
                .myFormat = "F1"


                .myValue = CSng(frmGlobal.engineData.mafUpperBounds / 2)
                .Text = Format(mafText(1).myValue, mafText(1).myFormat)

            End With
        Else
            mafLabel(0).Text = "Low Out of Range Limit (Volts)"
            mafLabel(1).Text = "High Out of Range Limit (Volts)"

            With mafText(0)

                .myMinValue = 0
                .myMaxValue = 5
                .myFormat = "F2"


                ' For voltage channels the limits go through EcuUnitsToVolts for display. On
                ' entry, mafTextLostFocus uses the matching VoltsToEcuUnits call with a 5 V span,
                ' which is why the box range is 0 to 5.
                .myValue = frmGlobal.EcuUnitsToVolts(CShort(frmGlobal.engineData.mafLowerBounds))
                .Text = Format(mafText(0).myValue, mafText(0).myFormat)

            End With

            With mafText(1)

                .myMinValue = 0
                .myMaxValue = 5
                .myFormat = "F2"


                .myValue = frmGlobal.EcuUnitsToVolts(CShort(frmGlobal.engineData.mafUpperBounds))
                .Text = Format(mafText(1).myValue, mafText(1).myFormat)

            End With

        End If

        With outOfRangeText(7)

            ' The out-of-range flow is stored at 50 counts per gram per second. A stored 625 shows
            ' as 12.5, and outOfRangeText_LostFocus multiplies by 50 on the way back. The box
            ' limit of 300 g/sec corresponds to 15000 counts.
            .myValue = CSng(frmGlobal.engineData.mafSensorOutOfRangeValue / 50)
            .myMinValue = 0
            .myMaxValue = 300
            .myFormat = "F1"
            .Text = Me.outOfRangeText(7).myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

    End Sub
    ''' <summary>
    ''' Builds the outer lambda frame with one sensor-type combo shared by both sensors, then the
    ''' sensor 1 sub-frame with its channel combo and five rows. The type combo sits in the outer
    ''' frame, while the channel combo sits inside sensor 1's frame at the same relative position
    ''' (10, 20).
    ''' </summary>
    Private Sub setupLambda()
        lambdaTypeFrame = New MyFrameBox
        Me.Controls.Add(lambdaTypeFrame)
        lambdaTypeFrame.Text = "Lambda"

        lambdaFrame = New MyFrameBox
        lambdaTypeFrame.Controls.Add(lambdaFrame)
        lambdaFrame.Text = "Sensor #1"
        lambdaFrame.Location = New Point(10, 10)

        lambdaSensorCombo = New MyComboBox
        lambdaTypeFrame.Controls.Add(lambdaSensorCombo)

        lambdaChannelCombo = New MyComboBox
        lambdaFrame.Controls.Add(lambdaChannelCombo)

        With lambdaSensorCombo
            .MyFormatFlag = TextFormatFlags.HorizontalCenter
            .Location = New Point(10, 20)
            .Width = lambdaFrame.Width - 20
            .Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
            .Items.Clear()
            For i As Integer = 0 To UBound(frmGlobal.lambdaSensorTypeArray)
                .Items.Add(frmGlobal.lambdaSensorTypeArray(i).ToString)
            Next
            ' Selection is set before AddHandler, so these first selections do not call
            ' LambdaSensorComboSelectedIndexChanged.
            .SelectedIndex = CInt(frmGlobal.engineData.lambdaSensorType)
            AddHandler .SelectedIndexChanged, AddressOf LambdaSensorComboSelectedIndexChanged
        End With

        With lambdaChannelCombo
            .MyFormatFlag = TextFormatFlags.HorizontalCenter
            .Location = New Point(10, 20)
            .Width = lambdaFrame.Width - 20
            .Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
            .Items.Clear()
            For i As Integer = 0 To UBound(frmGlobal.lambdaSensorChannelArray)
                .Items.Add(frmGlobal.lambdaSensorChannelArray(i).ToString)
            Next
            .SelectedIndex = CInt(frmGlobal.engineData.lambda1SensorChannel)
            AddHandler .SelectedIndexChanged, AddressOf LambdaChannelComboSelectedIndexChanged
        End With

        ' Rows are 25 pixels apart, starting at y 55 (20 + 35). After row 1, totalCount becomes
        ' -1, so the rows land at 55, 80, 80, 105 and 130. Row 2 takes row 1's place, which works
        ' because updateLambda never shows row 2 together with rows 0 and 1. Labels are shifted
        ' down by LabelToTextBoxOffset relative to their boxes.
        Dim lambdaTextBoxHeight As Single = 25
        Dim offSet As Integer = 35
        Dim totalCount As Integer = 0
        For lambdaIndex As Integer = 0 To 4

            lambdaLabel(lambdaIndex) = New Label
            With lambdaLabel(lambdaIndex)
                .Location = New Point(10, CInt(20 + offSet + lambdaTextBoxHeight * (lambdaIndex + totalCount) + frmGlobal.LabelToTextBoxOffset))
                .AutoSize = True
                .Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
            End With
            lambdaFrame.Controls.Add(lambdaLabel(lambdaIndex))

            lambdaText(lambdaIndex) = New MyTextBox
            With lambdaText(lambdaIndex)
                .Location = New Point(180, CInt(20 + offSet + lambdaTextBoxHeight * (lambdaIndex + totalCount)))
                .TextAlign = HorizontalAlignment.Center
                .Tag = lambdaIndex
                .Width = 60
            End With
            lambdaFrame.Controls.Add(lambdaText(lambdaIndex))
            AddHandler lambdaText(lambdaIndex).LostFocus, AddressOf lambdaTextBoxLostFocus

            If lambdaIndex = 1 Then
                totalCount = -1
            End If

        Next lambdaIndex


        lambdaLabel(0).Text = "Lambda at 0 (V)"
        lambdaLabel(1).Text = "Lambda at 5 (V)"
        lambdaLabel(2).Text = "Voltage at (lambda=1.00)"
        lambdaLabel(3).Text = "Low Out Of Range Limit (V)"
        lambdaLabel(4).Text = "High Out of Range Limit (V)"

        lambdaFrame.Controls.Add(filterLabel(5))
        lambdaFrame.Controls.Add(filterCombo(5))
        filterCombo(5).Width = 90
        ' Filter and out-of-range rows continue the same grid at 55 + 4 × 25 = 155 and 55 + 5 × 25
        ' = 180, just below the last data row at 130.
        filterLabel(5).Location = New Point(10, CInt(20 + offSet + lambdaTextBoxHeight * 4))
        filterCombo(5).Location = New Point(150, CInt(20 + offSet + lambdaTextBoxHeight * 4))

        lambdaFrame.Controls.Add(outOfRangeLabel(5))
        lambdaFrame.Controls.Add(outOfRangeText(5))


        outOfRangeLabel(5).Location = New Point(10, CInt(20 + offSet + lambdaTextBoxHeight * 5))
        outOfRangeText(5).Location = New Point(180, CInt(20 + offSet + lambdaTextBoxHeight * 5))

    End Sub
    ''' <summary>
    ''' Builds the sensor 2 frame with the same row grid and row overlap as sensor 1, but with no
    ''' type combo of its own. Both sensors follow lambdaSensorType. Filter 6 and out-of-range 6 are
    ''' moved into this frame.
    ''' </summary>
    Private Sub setupOtherLambda()

        otherlambdaFrame = New MyFrameBox
        lambdaTypeFrame.Controls.Add(otherlambdaFrame)
        otherlambdaFrame.Text = "Sensor #2"

        otherlambdaChannelCombo = New MyComboBox
        otherlambdaFrame.Controls.Add(otherlambdaChannelCombo)

        With otherlambdaChannelCombo
            .MyFormatFlag = TextFormatFlags.HorizontalCenter
            .Location = New Point(10, 20)
            ' The width is taken from lambdaFrame, not from otherlambdaFrame, so the two channel
            ' combos come out the same width.
            .Width = lambdaFrame.Width - 20
            .Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
            .Items.Clear()
            For i As Integer = 0 To UBound(frmGlobal.lambdaSensorChannelArray)
                .Items.Add(frmGlobal.lambdaSensorChannelArray(i).ToString)
            Next
            .SelectedIndex = CInt(frmGlobal.engineData.lambda2SensorChannel)
            AddHandler .SelectedIndexChanged, AddressOf otherLambdaChannelComboSelectedIndexChanged
        End With

        Dim lambdaTextBoxHeight As Single = 25
        Dim offSet As Integer = 35
        Dim totalCount As Integer = 0
        For lambdaIndex As Integer = 0 To 4

            otherlambdaLabel(lambdaIndex) = New Label
            With otherlambdaLabel(lambdaIndex)
                .Location = New Point(10, CInt(20 + offSet + lambdaTextBoxHeight * (lambdaIndex + totalCount) + frmGlobal.LabelToTextBoxOffset))
                .AutoSize = True
                .Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
            End With
            otherlambdaFrame.Controls.Add(otherlambdaLabel(lambdaIndex))

            otherlambdaText(lambdaIndex) = New MyTextBox
            With otherlambdaText(lambdaIndex)
                .Location = New Point(180, CInt(20 + offSet + lambdaTextBoxHeight * (lambdaIndex + totalCount)))
                .TextAlign = HorizontalAlignment.Center
                .Tag = lambdaIndex
                .Width = 60
            End With
            otherlambdaFrame.Controls.Add(otherlambdaText(lambdaIndex))
            AddHandler otherlambdaText(lambdaIndex).LostFocus, AddressOf otherLambdaTextBoxLostFocus

            If lambdaIndex = 1 Then
                totalCount = -1
            End If

        Next lambdaIndex


        otherlambdaLabel(0).Text = "Lambda at 0 (V)"
        otherlambdaLabel(1).Text = "Lambda at 5 (V)"
        otherlambdaLabel(2).Text = "Voltage at (lambda=1.00)"
        otherlambdaLabel(3).Text = "Low Out Of Range Limit (V)"
        otherlambdaLabel(4).Text = "High Out of Range Limit (V)"

        otherlambdaFrame.Controls.Add(filterLabel(6))
        otherlambdaFrame.Controls.Add(filterCombo(6))
        filterCombo(6).Width = 90
        filterLabel(6).Location = New Point(10, CInt(20 + offSet + lambdaTextBoxHeight * 4))
        filterCombo(6).Location = New Point(150, CInt(20 + offSet + lambdaTextBoxHeight * 4))

        otherlambdaFrame.Controls.Add(outOfRangeLabel(6))
        otherlambdaFrame.Controls.Add(outOfRangeText(6))

        outOfRangeLabel(6).Location = New Point(10, CInt(20 + offSet + lambdaTextBoxHeight * 5))
        outOfRangeText(6).Location = New Point(180, CInt(20 + offSet + lambdaTextBoxHeight * 5))

    End Sub
    ''' <summary>
    ''' Builds the air frame: channel combo at the top, sensor-type combo under it, seven label and
    ''' box rows, and a Calibrate button. No SelectedIndex is set here. The first selections happen
    ''' in UpdateAir after setupFlag is cleared, so they do reach the handlers, which find
    ''' engineData equal and only refresh.
    ''' </summary>
    Private Sub SetupAir()

        airFrame = New MyFrameBox
        Me.Controls.Add(airFrame)
        airFrame.Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)

        airFrame.Width = 250
        airFrame.Height = 245
        airFrame.Text = "Air Temperature "

        airCombo = New MyComboBox
        airFrame.Controls.Add(airCombo)

        airCombo.Width = airFrame.Width - 20
        airCombo.MyFormatFlag = TextFormatFlags.HorizontalCenter
        airCombo.Items.Clear()

        For i As Integer = 0 To UBound(frmGlobal.tempSensorArray)
            airCombo.Items.Add(frmGlobal.tempSensorArray(i).ToString)
        Next
        AddHandler airCombo.SelectedIndexChanged, AddressOf AirComboSelectedIndexChanged


        airChannelCombo = New MyComboBox
        airFrame.Controls.Add(airChannelCombo)
        airChannelCombo.Width = airFrame.Width - 20
        airChannelCombo.MyFormatFlag = TextFormatFlags.HorizontalCenter
        airChannelCombo.Items.Clear()
        For i As Integer = 0 To UBound(frmGlobal.tempSensorChannelArray)
            airChannelCombo.Items.Add(frmGlobal.tempSensorChannelArray(i).ToString)
        Next
        AddHandler airChannelCombo.SelectedIndexChanged, AddressOf AirChannelComboSelectedIndexChanged


        airButton = New Button
        airFrame.Controls.Add(airButton)
        With airButton
            .Text = "Calibrate"
            AddHandler .Click, AddressOf airButtonClick
        End With

        ' Each text box's Tag is its row index, which AirTextLostFocus uses to pick the engineData
        ' field.
        For i As Integer = 0 To 6
            airlabel(i) = New Label
            airFrame.Controls.Add(airlabel(i))
            airlabel(i).AutoSize = True

            airText(i) = New MyTextBox
            airFrame.Controls.Add(airText(i))
            airText(i).Tag = i
            AddHandler airText(i).LostFocus, AddressOf AirTextLostFocus
        Next

        For i As Integer = 0 To 6
            airText(i).Width = 60
        Next

        airFrame.Controls.Add(filterLabel(0))
        airFrame.Controls.Add(filterCombo(0))
        filterCombo(0).Width = 90

        airFrame.Controls.Add(outOfRangeLabel(0))
        airFrame.Controls.Add(outOfRangeText(0))

        airChannelCombo.Location = New Point(10, 20)
        airCombo.Location = New Point(10, airChannelCombo.Bottom + 5)
        airlabel(0).Location = New Point(10, airCombo.Bottom + 10)
        airText(0).Location = New Point(180, airlabel(0).Top - frmGlobal.LabelToTextBoxOffset)
        ' Rows 1 to 4 each sit 10 pixels below the previous label's Bottom. Rows 5 and 6 below are
        ' copied from rows 3 and 4, so the voltage-calibration rows take the places of the 20 °C
        ' and 80 °C resistance rows.
        For i As Integer = 1 To 4
            airlabel(i).Location = New Point(10, airlabel(i - 1).Bottom + 10)
            airText(i).Location = New Point(180, airlabel(i).Top - frmGlobal.LabelToTextBoxOffset)
        Next

        For i As Integer = 5 To 6
            airlabel(i).Location = New Point(airlabel(i - 2).Location)
            airText(i).Location = New Point(airText(i - 2).Location)
        Next

        ' The filter row follows row 6, which has row 4's position, so it sits under the last
        ' visible row in either mode.
        filterLabel(0).Location = New Point(10, airlabel(6).Bottom + 10)
        filterCombo(0).Location = New Point(150, filterLabel(0).Top - frmGlobal.LabelToTextBoxOffset)

        outOfRangeLabel(0).Location = New Point(10, filterLabel(0).Bottom + 10)
        outOfRangeText(0).Location = New Point(180, outOfRangeLabel(0).Top - frmGlobal.LabelToTextBoxOffset)

        ' The Calibrate button sits at the frame's right edge on row 3's line. Row 3's text box is
        ' hidden there, so the button does not cover a visible box.
        airButton.Location = New Point(airFrame.Width - airButton.Width - 10, airlabel(3).Top - frmGlobal.LabelToTextBoxOffset)


    End Sub
    ''' <summary>
    ''' Sets the shared thermistorCalIndex to 0 before opening frmSensor1 modally, then reloads the
    ''' air section from engineData. Water uses 1. These slot numbers match the first index of
    ''' tempSensorResistance and the argument of WriteTemperatureArray.
    ''' </summary>
    Private Sub airButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        frmGlobal.thermistorCalIndex = 0
        frmSensor1.ShowDialog(Me)
        UpdateAir()
    End Sub
    ''' <summary>
    ''' Converts the entered temperature with TemperatureToEcuUnits and stores it in the field
    ''' chosen by the row Tag. A write goes to the controller only when the converted value differs
    ''' from engineData.
    ''' </summary>
    Private Sub AirTextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim mText As MyTextBox = CType(sender, MyTextBox)
        Dim ecuUnits As Short
        Select Case CInt(mText.Tag)
            Case 0
                ecuUnits = frmGlobal.TemperatureToEcuUnits(CSng(mText.SingleValue))
                If ecuUnits <> frmGlobal.engineData.airTempLowerBounds Then
                    frmGlobal.engineData.airTempLowerBounds = ecuUnits
                    frmEthernet.WriteSetupBlock()
                End If
            Case 1
                ecuUnits = frmGlobal.TemperatureToEcuUnits(CSng(mText.SingleValue))
                If ecuUnits <> frmGlobal.engineData.airTempUpperBounds Then
                    frmGlobal.engineData.airTempUpperBounds = ecuUnits
                    frmEthernet.WriteSetupBlock()
                End If
            ' Empty Case clauses in Visual Basic do not fall through, so rows 2 to 4 are ignored
            ' here. Their boxes are hidden by UpdateAir, and the resistances appear only in the
            ' label text.
            Case 2
            Case 3
            Case 4
            Case 5
                ecuUnits = frmGlobal.TemperatureToEcuUnits(CSng(mText.SingleValue))
                If ecuUnits <> frmGlobal.engineData.airTempAnalogCal1 Then
                    frmGlobal.engineData.airTempAnalogCal1 = ecuUnits
                    frmEthernet.WriteSetupBlock()
                End If
            Case 6
                ecuUnits = frmGlobal.TemperatureToEcuUnits(CSng(mText.SingleValue))
                If ecuUnits <> frmGlobal.engineData.airTempAnalogCal2 Then
                    frmGlobal.engineData.airTempAnalogCal2 = ecuUnits
                    frmEthernet.WriteSetupBlock()
                End If
            Case Else
                MsgBox("Not Defined")
        End Select

    End Sub

    ''' <summary>
    ''' Same flow as airButtonClick, but with thermistorCalIndex 1 for the water sensor, followed by
    ''' a water-section refresh.
    ''' </summary>
    Private Sub waterButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        frmGlobal.thermistorCalIndex = 1
        frmSensor1.ShowDialog(Me)
        updateWater()
    End Sub

    ''' <summary>
    ''' Unlike AirTextLostFocus, the conversion runs once before the Select. Every row, including
    ''' the ignored rows 2 to 4, is converted with TemperatureToEcuUnits.
    ''' </summary>
    Private Sub WaterTextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim mText As MyTextBox = CType(sender, MyTextBox)
        Dim index As Integer = CInt(mText.Tag)
        Dim ecuUnits As Short = frmGlobal.TemperatureToEcuUnits(CSng(mText.SingleValue))
        Select Case index
            Case 0
                If ecuUnits <> frmGlobal.engineData.waterTempLowerBounds Then
                    frmGlobal.engineData.waterTempLowerBounds = ecuUnits
                    frmEthernet.WriteSetupBlock()
                End If
            Case 1
                If ecuUnits <> frmGlobal.engineData.waterTempUpperBounds Then
                    frmGlobal.engineData.waterTempUpperBounds = ecuUnits
                    frmEthernet.WriteSetupBlock()
                End If
            Case 2
            Case 3
            Case 4
            Case 5
                If ecuUnits <> frmGlobal.engineData.waterTempAnalogCal1 Then
                    frmGlobal.engineData.waterTempAnalogCal1 = ecuUnits
                    frmEthernet.WriteSetupBlock()
                End If
            Case 6
                If ecuUnits <> frmGlobal.engineData.waterTempAnalogCal2 Then
                    frmGlobal.engineData.waterTempAnalogCal2 = ecuUnits
                    frmEthernet.WriteSetupBlock()
                End If
            Case Else
                MsgBox("Not Defined")
        End Select

    End Sub

    ''' <summary>
    ''' Visibility is decided in three steps. Channel 0 hides every row and the type combo, then
    ''' returns. A nonzero channel with sensor type 0 hides every row. Otherwise the rows are
    ''' labelled and filled, and the channel picks which row group is shown. The local setupFlag
    ''' here means a sensor type is chosen, not the form field.
    ''' </summary>
    Private Sub UpdateAir()
        airCombo.SelectedIndex = CInt(frmGlobal.engineData.airTempSensorType)
        airChannelCombo.SelectedIndex = CInt(frmGlobal.engineData.airTempSensorChannel)

        Dim setupFlag As Boolean
        If frmGlobal.engineData.airTempSensorChannel = 0 Then
            For i As Integer = 0 To 6
                airlabel(i).Visible = False
                airText(i).Visible = False
            Next
            airButton.Visible = False
            filterCombo(0).Visible = False
            filterLabel(0).Visible = False
            outOfRangeLabel(0).Visible = False
            outOfRangeText(0).Visible = False
            airCombo.Visible = False
            Exit Sub
        Else
            airCombo.Visible = True
        End If

        If frmGlobal.engineData.airTempSensorType = 0 Then
            setupFlag = False
        Else
            setupFlag = True
        End If
        For i As Integer = 0 To 6
            airlabel(i).Visible = setupFlag
            airText(i).Visible = setupFlag
        Next

        airButton.Visible = setupFlag
        filterCombo(0).Visible = setupFlag
        filterLabel(0).Visible = setupFlag
        outOfRangeLabel(0).Visible = setupFlag
        outOfRangeText(0).Visible = setupFlag

        If setupFlag Then

            Dim label_s As String

            ' systemTempType 0 selects Fahrenheit captions and any other value Celsius. Row 5 and
            ' 6 captions below test for 1 instead, so both tests must be kept in step.
            If frmGlobal.engineData.systemTempType = 0 Then
                label_s = frmGlobal.myDegChar & "F"
            Else
                label_s = frmGlobal.myDegChar & "C"
            End If
            airlabel(0).Text = "Low Out Of Range Limit (" & label_s & ")"
            airlabel(1).Text = "High Out Of Range Limit (" & label_s & ")"
            outOfRangeLabel(0).Text = "Out of Range Value (" & label_s & ")"


            ' Each reference row's caption includes the resistance from tempSensorResistance for
            ' slot 0 (air) at index 0, 1 or 2, converted with EcuUnitsToTempResistance. This is
            ' how the resistances are shown, since their text boxes stay hidden.
            airlabel(2).Text = " 0" & frmGlobal.myDegChar & "C ( 32" & frmGlobal.myDegChar & "F) " & " ~ " & frmGlobal.EcuUnitsToTempResistance(frmGlobal.engineData.tempSensorResistance(0, 0)) & " Ohms"
            airlabel(3).Text = "20" & frmGlobal.myDegChar & "C ( 68" & frmGlobal.myDegChar & "F) " & " ~ " & frmGlobal.EcuUnitsToTempResistance(frmGlobal.engineData.tempSensorResistance(0, 1)) & " Ohms"
            airlabel(4).Text = "80" & frmGlobal.myDegChar & "C (176" & frmGlobal.myDegChar & "F) " & " ~ " & frmGlobal.EcuUnitsToTempResistance(frmGlobal.engineData.tempSensorResistance(0, 2)) & " Ohms"
            If frmGlobal.engineData.systemTempType = 1 Then
                airlabel(5).Text = "Temperature (" & frmGlobal.myDegChar & "C) at 0.5v"
                airlabel(6).Text = "Temperature (" & frmGlobal.myDegChar & "C) at 4.5v"
            Else
                airlabel(5).Text = "Temperature (" & frmGlobal.myDegChar & "F) at 0.5v"
                airlabel(6).Text = "Temperature (" & frmGlobal.myDegChar & "F) at 4.5v"
            End If


            airText(2).Visible = False
            airText(3).Visible = False
            airText(4).Visible = False

            ' Channels above 1 take voltage-output calibration (rows 5 and 6) and hide the
            ' resistance rows and the button. Channel 1 shows the resistance rows and the button.
            ' Because type 0 never reaches this point, the button is enabled only for sensor type
            ' 1.
            If frmGlobal.engineData.airTempSensorChannel > 1 Then

                airlabel(2).Visible = False
                airlabel(3).Visible = False
                airlabel(4).Visible = False
                airlabel(5).Visible = True
                airlabel(6).Visible = True
                airButton.Visible = False
                airText(5).Visible = True
                airText(6).Visible = True
            Else

                Debug.Print("Default/User")
                'set cal button
                If frmGlobal.engineData.airTempSensorType > 1 Then
                    airButton.Enabled = False
                Else
                    airButton.Enabled = True
                End If

                airButton.Visible = True

                'set up label
                airlabel(2).Visible = True
                airlabel(3).Visible = True
                airlabel(4).Visible = True

                airlabel(2).Enabled = True
                airlabel(3).Enabled = True
                airlabel(4).Enabled = True

                airlabel(5).Visible = False
                airlabel(6).Visible = False
                airText(5).Visible = False
                airText(6).Visible = False
            End If

            ' Limits use F0 and the analog calibration points use F1. Every temperature box
            ' accepts -100 to 3000 in the chosen display unit.
            With airText(0)
                .myMinValue = -100
                .myMaxValue = 3000
                .myFormat = "F0"
                .myValue = frmGlobal.EcuUnitsToTemperature(frmGlobal.engineData.airTempLowerBounds)
                .Text = Me.airText(0).myValue.ToString(.myFormat)
                .TextAlign = HorizontalAlignment.Center
            End With

            With airText(1)
                .myMinValue = -100
                .myMaxValue = 3000
                .myFormat = "F0"
                .myValue = frmGlobal.EcuUnitsToTemperature(frmGlobal.engineData.airTempUpperBounds)
                .Text = Me.airText(1).myValue.ToString(.myFormat)
                .TextAlign = HorizontalAlignment.Center
            End With
            With airText(5)
                .myMinValue = -100
                .myMaxValue = 3000
                .myFormat = "F1"
                .myValue = frmGlobal.EcuUnitsToTemperature(frmGlobal.engineData.airTempAnalogCal1)
                .Text = Me.airText(5).myValue.ToString(.myFormat)
                .TextAlign = HorizontalAlignment.Center
            End With

            With airText(6)
                .myMinValue = -100
                .myMaxValue = 3000
                .myFormat = "F1"
                .myValue = frmGlobal.EcuUnitsToTemperature(frmGlobal.engineData.airTempAnalogCal2)
                .Text = Me.airText(6).myValue.ToString(.myFormat)
                .TextAlign = HorizontalAlignment.Center
            End With

            ' The hidden resistance boxes still get values (0 to 116000) from the air column of
            ' tempSensorResistance, so they hold current data.
            For i As Integer = 2 To 4
                With airText(i)
                    .myMinValue = 0
                    .myMaxValue = 116000
                    .myFormat = "F0"
                    .myValue = frmGlobal.EcuUnitsToTempResistance(frmGlobal.engineData.tempSensorResistance(0, i - 2))
                    .Text = Me.airText(i).myValue.ToString(.myFormat)
                    .TextAlign = HorizontalAlignment.Center
                End With
            Next

            With outOfRangeText(0)

                .myMinValue = -3000
                .myMaxValue = 3000
                .myFormat = "F1"
                .myValue = frmGlobal.EcuUnitsToTemperature(frmGlobal.engineData.airTempSensorOutOfRangeValue)
                .Text = outOfRangeText(0).myValue.ToString(.myFormat)
                .TextAlign = HorizontalAlignment.Center
            End With

            ' Channel 1 shows the type combo, and other channels hide it. This block runs only
            ' when a sensor type is chosen, so on a channel above 1 with type 0 the combo stays
            ' visible from the earlier assignment.
            If frmGlobal.engineData.airTempSensorChannel = 1 Then
                airCombo.Visible = True
            Else
                airCombo.Visible = False
            End If
        End If


    End Sub

    ''' <summary>
    ''' Mirrors SetupAir for the water sensor, with filter 1 and out-of-range 1. Unlike SetupAir, it
    ''' sets both combos' SelectedIndex before AddHandler, so those first selections call no
    ''' handler.
    ''' </summary>
    Private Sub setupWater()

        waterFrame = New MyFrameBox
        Me.Controls.Add(waterFrame)
        waterFrame.Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)

        waterFrame.Width = 250
        waterFrame.Height = 245
        waterFrame.Text = "Water Temperature "

        waterCombo = New MyComboBox
        waterFrame.Controls.Add(waterCombo)

        waterCombo.Width = waterFrame.Width - 20
        waterCombo.MyFormatFlag = TextFormatFlags.HorizontalCenter
        waterCombo.Items.Clear()
        For i As Integer = 0 To UBound(frmGlobal.tempSensorArray)
            waterCombo.Items.Add(frmGlobal.tempSensorArray(i).ToString)
        Next
        waterCombo.SelectedIndex = CInt(frmGlobal.engineData.waterTempSensorType)
        AddHandler waterCombo.SelectedIndexChanged, AddressOf WaterComboSelectedIndexChanged


        waterChannelCombo = New MyComboBox
        waterFrame.Controls.Add(waterChannelCombo)
        waterChannelCombo.Width = waterFrame.Width - 20
        waterChannelCombo.MyFormatFlag = TextFormatFlags.HorizontalCenter
        waterChannelCombo.Items.Clear()
        For i As Integer = 0 To UBound(frmGlobal.tempSensorChannelArray)
            waterChannelCombo.Items.Add(frmGlobal.tempSensorChannelArray(i).ToString)
        Next
        waterChannelCombo.SelectedIndex = CInt(frmGlobal.engineData.waterTempSensorChannel)
        AddHandler waterChannelCombo.SelectedIndexChanged, AddressOf WaterChannelComboSelectedIndexChanged


        waterButton = New Button
        waterFrame.Controls.Add(waterButton)
        With waterButton
            .Text = "Calibrate"
            AddHandler .Click, AddressOf waterButtonClick
        End With

        For i As Integer = 0 To 6
            waterlabel(i) = New Label
            waterFrame.Controls.Add(waterlabel(i))
            waterlabel(i).AutoSize = True

            waterText(i) = New MyTextBox
            waterFrame.Controls.Add(waterText(i))
            waterText(i).Tag = i
            AddHandler waterText(i).LostFocus, AddressOf WaterTextLostFocus
        Next

        For i As Integer = 0 To 6
            waterText(i).Width = 60
        Next

        waterFrame.Controls.Add(filterLabel(1))
        waterFrame.Controls.Add(filterCombo(1))
        filterCombo(1).Width = 90

        waterFrame.Controls.Add(outOfRangeLabel(1))
        waterFrame.Controls.Add(outOfRangeText(1))

        waterChannelCombo.Location = New Point(10, 20)
        waterCombo.Location = New Point(10, waterChannelCombo.Bottom + 5)
        waterlabel(0).Location = New Point(10, waterCombo.Bottom + 10)
        waterText(0).Location = New Point(180, waterlabel(0).Top - frmGlobal.LabelToTextBoxOffset)
        For i As Integer = 1 To 4
            waterlabel(i).Location = New Point(10, waterlabel(i - 1).Bottom + 10)
            waterText(i).Location = New Point(180, waterlabel(i).Top - frmGlobal.LabelToTextBoxOffset)
        Next

        ' Rows 5 and 6 reuse the positions of rows 3 and 4, as in the air frame.
        For i As Integer = 5 To 6
            waterlabel(i).Location = New Point(waterlabel(i - 2).Location)
            waterText(i).Location = New Point(waterText(i - 2).Location)
        Next

        filterLabel(1).Location = New Point(10, waterlabel(6).Bottom + 10)
        filterCombo(1).Location = New Point(150, filterLabel(1).Top - frmGlobal.LabelToTextBoxOffset)

        outOfRangeLabel(1).Location = New Point(10, filterLabel(1).Bottom + 10)
        outOfRangeText(1).Location = New Point(180, outOfRangeLabel(0).Top - frmGlobal.LabelToTextBoxOffset)

        waterButton.Location = New Point(waterFrame.Width - waterButton.Width - 10, waterlabel(3).Top - frmGlobal.LabelToTextBoxOffset)

    End Sub

    Private Sub SetupWaterOld()

        waterFrame = New MyFrameBox
        Me.Controls.Add(waterFrame)
        waterFrame.Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)

        waterFrame.Width = 250
        waterFrame.Height = 230
        waterFrame.Text = "Coolant Temperature "

        waterCombo = New MyComboBox
        waterFrame.Controls.Add(waterCombo)
        waterCombo.Location = New Point(10, 20)
        waterCombo.Width = waterFrame.Width - 20
        waterCombo.MyFormatFlag = TextFormatFlags.HorizontalCenter
        waterCombo.Items.Clear()
        For i As Integer = 0 To UBound(frmGlobal.tempSensorArray)
            waterCombo.Items.Add(frmGlobal.tempSensorArray(i).ToString)
        Next
        waterCombo.SelectedIndex = CInt(frmGlobal.engineData.waterTempSensorType)
        AddHandler waterCombo.SelectedIndexChanged, AddressOf WaterComboSelectedIndexChanged


        waterButton = New Button
        waterFrame.Controls.Add(waterButton)
        With waterButton
            .Text = "Calibrate"
            AddHandler .Click, AddressOf waterButtonClick
        End With

        For i As Integer = 0 To 6
            waterlabel(i) = New Label
            waterFrame.Controls.Add(waterlabel(i))
            waterlabel(i).AutoSize = True

            waterText(i) = New MyTextBox
            waterFrame.Controls.Add(waterText(i))
            waterText(i).Tag = i
            AddHandler waterText(i).LostFocus, AddressOf WaterTextLostFocus
        Next

        Dim waterTextHeight As Single = CSng((waterText(0).Height - waterlabel(0).Height) / 2)


        For i As Integer = 0 To 6
            waterlabel(i).Location = New Point(10, CInt(50 + waterTextHeight + i * 25))
            waterText(i).Location = New Point(180, 50 + i * 25)
            waterText(i).Width = 60
        Next


        waterButton.Location = New Point(waterFrame.Width - waterButton.Width - 10, 125)

        waterFrame.Controls.Add(filterLabel(1))
        waterFrame.Controls.Add(filterCombo(1))
        filterCombo(1).Width = 90

        filterLabel(1).Location = New Point(10, CInt(50 + waterTextHeight + 125))
        filterCombo(1).Location = New Point(150, 175)

        waterFrame.Controls.Add(outOfRangeLabel(1))
        waterFrame.Controls.Add(outOfRangeText(1))

        outOfRangeLabel(1).Location = New Point(10, CInt(50 + waterTextHeight + 150))
        outOfRangeText(1).Location = New Point(180, 200)

    End Sub

    ''' <summary>
    ''' Same three-step visibility logic as UpdateAir, using the water fields, out-of-range slot 1
    ''' and the water column of tempSensorResistance. Channel 0 hides everything and returns early.
    ''' Sensor type 0 hides the rows. Channels above 1 use the 0.5 V and 4.5 V calibration rows.
    ''' </summary>
    Private Sub updateWater()

        waterCombo.SelectedIndex = CInt(frmGlobal.engineData.waterTempSensorType)
        waterChannelCombo.SelectedIndex = CInt(frmGlobal.engineData.waterTempSensorChannel)

        Dim setupFlag As Boolean

        If frmGlobal.engineData.waterTempSensorChannel = 0 Then
            For i As Integer = 0 To 6
                waterlabel(i).Visible = False
                waterText(i).Visible = False
            Next
            waterButton.Visible = False
            filterCombo(1).Visible = False
            filterLabel(1).Visible = False
            outOfRangeLabel(1).Visible = False
            outOfRangeText(1).Visible = False
            waterCombo.Visible = False
            Exit Sub
        Else
            waterCombo.Visible = True
        End If

        If frmGlobal.engineData.waterTempSensorType = 0 Then
            setupFlag = False
        Else
            setupFlag = True
        End If

        For i As Integer = 0 To 6
            waterlabel(i).Visible = setupFlag
            waterText(i).Visible = setupFlag
        Next

        waterButton.Visible = setupFlag
        filterCombo(1).Visible = setupFlag
        filterLabel(1).Visible = setupFlag
        outOfRangeLabel(1).Visible = setupFlag
        outOfRangeText(1).Visible = setupFlag

        If setupFlag Then
            Dim label_s As String

            If frmGlobal.engineData.systemTempType = 0 Then
                label_s = frmGlobal.myDegChar & "F"
            Else
                label_s = frmGlobal.myDegChar & "C"
            End If
            waterlabel(0).Text = "Low Out Of Range Limit (" & label_s & ")"
            waterlabel(1).Text = "High Out Of Range Limit (" & label_s & ")"
            outOfRangeLabel(1).Text = "Out of Range Value (" & label_s & ")"

            waterlabel(2).Text = " 0" & frmGlobal.myDegChar & "C ( 32" & frmGlobal.myDegChar & "F) " & " ~ " & frmGlobal.EcuUnitsToTempResistance(frmGlobal.engineData.tempSensorResistance(1, 0)) & " Ohms"
            waterlabel(3).Text = "20" & frmGlobal.myDegChar & "C ( 68" & frmGlobal.myDegChar & "F) " & " ~ " & frmGlobal.EcuUnitsToTempResistance(frmGlobal.engineData.tempSensorResistance(1, 1)) & " Ohms"
            waterlabel(4).Text = "80" & frmGlobal.myDegChar & "C (176" & frmGlobal.myDegChar & "F) " & " ~ " & frmGlobal.EcuUnitsToTempResistance(frmGlobal.engineData.tempSensorResistance(1, 2)) & " Ohms"
            If frmGlobal.engineData.systemTempType = 1 Then
                waterlabel(5).Text = "Temperature (" & frmGlobal.myDegChar & "C) at 0.5v"
                waterlabel(6).Text = "Temperature (" & frmGlobal.myDegChar & "C) at 4.5v"
            Else
                waterlabel(5).Text = "Temperature (" & frmGlobal.myDegChar & "F) at 0.5v"
                waterlabel(6).Text = "Temperature (" & frmGlobal.myDegChar & "F) at 4.5v"
            End If
            waterText(2).Visible = False
            waterText(3).Visible = False
            waterText(4).Visible = False

            ' Channels above 1 show the voltage calibration rows. Channel 1 shows the resistance
            ' rows and the Calibrate button, which is enabled only when the sensor type is not
            ' above 1; type 0 has already returned, so that means type 1.
            If frmGlobal.engineData.waterTempSensorChannel > 1 Then

                waterlabel(2).Visible = False
                waterlabel(3).Visible = False
                waterlabel(4).Visible = False
                waterlabel(5).Visible = True
                waterlabel(6).Visible = True
                waterButton.Visible = False
                waterText(5).Visible = True
                waterText(6).Visible = True
            Else

                Debug.Print("Default/User")
                'set cal button
                If frmGlobal.engineData.waterTempSensorType > 1 Then
                    waterButton.Enabled = False
                Else
                    waterButton.Enabled = True
                End If

                waterButton.Visible = True

                'set up label
                waterlabel(2).Visible = True
                waterlabel(3).Visible = True
                waterlabel(4).Visible = True

                waterlabel(2).Enabled = True
                waterlabel(3).Enabled = True
                waterlabel(4).Enabled = True

                waterlabel(5).Visible = False
                waterlabel(6).Visible = False
                waterText(5).Visible = False
                waterText(6).Visible = False
            End If

            With waterText(0)
                .myMinValue = -100
                .myMaxValue = 3000
                .myFormat = "F0"
                .myValue = frmGlobal.EcuUnitsToTemperature(frmGlobal.engineData.waterTempLowerBounds)
                .Text = Me.waterText(0).myValue.ToString(.myFormat)
                .TextAlign = HorizontalAlignment.Center
            End With

            With waterText(1)
                .myMinValue = -100
                .myMaxValue = 3000
                .myFormat = "F0"
                .myValue = frmGlobal.EcuUnitsToTemperature(frmGlobal.engineData.waterTempUpperBounds)
                .Text = Me.waterText(1).myValue.ToString(.myFormat)
                .TextAlign = HorizontalAlignment.Center
            End With
            With waterText(5)
                .myMinValue = -100
                .myMaxValue = 3000
                .myFormat = "F1"
                .myValue = frmGlobal.EcuUnitsToTemperature(frmGlobal.engineData.waterTempAnalogCal1)
                .Text = Me.waterText(5).myValue.ToString(.myFormat)
                .TextAlign = HorizontalAlignment.Center
            End With

            With waterText(6)
                .myMinValue = -100
                .myMaxValue = 3000
                .myFormat = "F1"
                .myValue = frmGlobal.EcuUnitsToTemperature(frmGlobal.engineData.waterTempAnalogCal2)
                .Text = Me.waterText(6).myValue.ToString(.myFormat)
                .TextAlign = HorizontalAlignment.Center
            End With

            ' The hidden resistance boxes are filled from the water column of tempSensorResistance
            ' (first index 1), kept in step with the captions above.
            For i As Integer = 2 To 4
                With waterText(i)
                    .myMinValue = 0
                    .myMaxValue = 116000
                    .myFormat = "F0"
                    .myValue = frmGlobal.EcuUnitsToTempResistance(frmGlobal.engineData.tempSensorResistance(1, i - 2))
                    .Text = Me.waterText(i).myValue.ToString(.myFormat)
                    .TextAlign = HorizontalAlignment.Center
                End With
            Next

            With outOfRangeText(1)

                .myMinValue = -3000
                .myMaxValue = 3000
                .myFormat = "F1"
                .myValue = frmGlobal.EcuUnitsToTemperature(frmGlobal.engineData.waterTempSensorOutOfRangeValue)
                .Text = outOfRangeText(1).myValue.ToString(.myFormat)
                .TextAlign = HorizontalAlignment.Center
            End With

            ' As in UpdateAir, the type combo is shown only on channel 1 when rows are shown.
            If frmGlobal.engineData.waterTempSensorChannel = 1 Then
                waterCombo.Visible = True
            Else
                waterCombo.Visible = False
            End If
        End If

    End Sub
     
    Private Sub UpdateWaterOld()

        Dim setupFlag As Boolean

        If frmGlobal.engineData.waterTempSensorType = 0 Then
            setupFlag = False
        Else
            setupFlag = True
        End If

        For i As Integer = 0 To 4
            waterlabel(i).Visible = setupFlag
            waterText(i).Visible = setupFlag
        Next

        waterButton.Visible = setupFlag
        filterLabel(1).Visible = setupFlag
        filterCombo(1).Visible = setupFlag
        outOfRangeLabel(1).Visible = setupFlag
        outOfRangeText(1).Visible = setupFlag

        waterCombo.SelectedIndex = CInt(frmGlobal.engineData.waterTempSensorType)
        Dim label_s As String

        If frmGlobal.engineData.systemTempType = 0 Then
            label_s = frmGlobal.myDegChar & "F"
        Else
            label_s = frmGlobal.myDegChar & "C"
        End If
        waterlabel(0).Text = "Low Out Of Range Limit (" & label_s & ")"
        waterlabel(1).Text = "High Out Of Range Limit (" & label_s & ")"
        outOfRangeLabel(1).Text = "Out of Range Value (" & label_s & ")"

        waterlabel(2).Text = " 0" & frmGlobal.myDegChar & "C ( 32" & frmGlobal.myDegChar & "F) " & " ~ " & frmGlobal.EcuUnitsToTempResistance(frmGlobal.engineData.tempSensorResistance(1, 0)) & " Ohms"
        waterlabel(3).Text = "20" & frmGlobal.myDegChar & "C ( 68" & frmGlobal.myDegChar & "F) " & " ~ " & frmGlobal.EcuUnitsToTempResistance(frmGlobal.engineData.tempSensorResistance(1, 1)) & " Ohms"
        waterlabel(4).Text = "80" & frmGlobal.myDegChar & "C (176" & frmGlobal.myDegChar & "F) " & " ~ " & frmGlobal.EcuUnitsToTempResistance(frmGlobal.engineData.tempSensorResistance(1, 2)) & " Ohms"
        If frmGlobal.engineData.systemTempType = 1 Then
            waterlabel(5).Text = "Temperature (" & frmGlobal.myDegChar & "C) at 0.5v"
            waterlabel(6).Text = "Temperature (" & frmGlobal.myDegChar & "C) at 4.5v"
        Else
            waterlabel(5).Text = "Temperature (" & frmGlobal.myDegChar & "F) at 0.5v"
            waterlabel(6).Text = "Temperature (" & frmGlobal.myDegChar & "F) at 4.5v"
        End If
        waterlabel(5).Location = New Point(waterlabel(2).Location.X, waterlabel(2).Location.Y)
        waterlabel(6).Location = New Point(waterlabel(3).Location.X, waterlabel(3).Location.Y)

        waterText(5).Location = New Point(waterText(4).Left, waterlabel(5).Top)
        waterText(6).Location = New Point(waterText(4).Left, waterlabel(6).Top)

        If frmGlobal.engineData.waterTempSensorChannel >= 2 Then

            waterlabel(2).Visible = False
            waterlabel(3).Visible = False
            waterlabel(4).Visible = False
            waterlabel(5).Visible = True
            waterlabel(6).Visible = True
            waterButton.Visible = False
            waterText(5).Visible = True
            waterText(6).Visible = True
        Else
            waterlabel(2).Visible = True
            waterlabel(3).Visible = True
            waterlabel(4).Visible = True
            waterlabel(5).Visible = False
            waterlabel(6).Visible = False
            waterButton.Visible = True
            waterText(5).Visible = False
            waterText(6).Visible = False
        End If

        If frmGlobal.engineData.waterTempSensorType = 1 Then
            setupFlag = True
        Else
            setupFlag = False
        End If
        For i As Integer = 2 To 4
            waterButton.Enabled = setupFlag
            waterlabel(i).Enabled = setupFlag
            waterText(i).Enabled = setupFlag
            waterText(i).Visible = False
        Next

        With waterText(0)
            .myMinValue = -100
            .myMaxValue = 3000
            .myFormat = "F0"
            .myValue = frmGlobal.EcuUnitsToTemperature(frmGlobal.engineData.waterTempLowerBounds)
            .Text = Me.waterText(0).myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        With waterText(1)
            .myMinValue = -100
            .myMaxValue = 3000
            .myFormat = "F0"
            .myValue = frmGlobal.EcuUnitsToTemperature(frmGlobal.engineData.waterTempUpperBounds)
            .Text = Me.waterText(1).myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With
        With waterText(5)
            .myMinValue = -100
            .myMaxValue = 3000
            .myFormat = "F1"
            .myValue = frmGlobal.EcuUnitsToTemperature(frmGlobal.engineData.waterTempAnalogCal1)
            .Text = Me.waterText(5).myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        With waterText(6)
            .myMinValue = -100
            .myMaxValue = 3000
            .myFormat = "F1"
            .myValue = frmGlobal.EcuUnitsToTemperature(frmGlobal.engineData.waterTempAnalogCal2)
            .Text = Me.waterText(6).myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        For i As Integer = 2 To 4
            With waterText(i)
                .myMinValue = 0
                .myMaxValue = 116000
                .myFormat = "F0"
                .myValue = frmGlobal.EcuUnitsToTempResistance(frmGlobal.engineData.tempSensorResistance(1, i - 2))
                .Text = Me.waterText(i).myValue.ToString(.myFormat)
                .TextAlign = HorizontalAlignment.Center
            End With
        Next

        With outOfRangeText(1)

            .myValue = frmGlobal.EcuUnitsToTemperature(frmGlobal.engineData.waterTempSensorOutOfRangeValue)
            .myMinValue = -3000
            .myMaxValue = 3000
            .myFormat = "F1"
            .Text = outOfRangeText(1).myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        If frmMain.frmCompArray(3).Visible Then
            frmMain.frmCompArray(3).setupEnables()
            frmMain.frmCompArray(3).updateFrame()
        End If

        If frmMain.frmCompArray(1).Visible Then
            frmMain.frmCompArray(1).setupEnables()
            frmMain.frmCompArray(1).updateFrame()
        End If

        If frmSetup.Visible Then
            frmSetup.setupFuelEnables()
            frmSetup.setupIgnitionEnables()
        End If

    End Sub
    ''' <summary>
    ''' Builds the TPS frame. The type combo is 120 pixels narrower than the frame's inner width,
    ''' which leaves room for the live voltage label placed 10 pixels to its right. Setting
    ''' SelectedIndex before AddHandler keeps that first selection from calling the handler.
    ''' </summary>
    Private Sub SetupTps()
        tpsFrame = New MyFrameBox
        Me.Controls.Add(tpsFrame)
        tpsFrame.Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)

        tpsFrame.Width = 250
        tpsFrame.Height = 205
        tpsFrame.Text = "TPS "

        tpsCombo = New MyComboBox
        tpsFrame.Controls.Add(tpsCombo)
        tpsCombo.Location = New Point(10, 20)
        tpsCombo.Width = tpsFrame.Width - 120
        tpsCombo.MyFormatFlag = TextFormatFlags.HorizontalCenter
        tpsCombo.Items.Clear()
        For i As Integer = 0 To UBound(frmGlobal.tpsSensorArray)
            tpsCombo.Items.Add(frmGlobal.tpsSensorArray(i).ToString)
        Next
        tpsCombo.SelectedIndex = CInt(frmGlobal.engineData.tpsSensorType)
        AddHandler tpsCombo.SelectedIndexChanged, AddressOf TpsComboSelectedIndexChanged


        For i As Integer = 0 To 3
            tpsLabel(i) = New Label
            tpsFrame.Controls.Add(tpsLabel(i))
            tpsLabel(i).AutoSize = True

            tpsText(i) = New MyTextBox
            tpsFrame.Controls.Add(tpsText(i))
            tpsText(i).Tag = i
            AddHandler tpsText(i).LostFocus, AddressOf TpsTextLostFocus
        Next

        tpsLabel(4) = New Label
        tpsFrame.Controls.Add(tpsLabel(4))
        tpsLabel(4).AutoSize = True

        ' Half the height difference between a text box and a label. Adding it to each label's top
        ' centres the label on its box's 25-pixel row.
        Dim tpsTextHeight As Single = CSng((tpsText(0).Height - tpsLabel(0).Height) / 2)

        For i As Integer = 0 To 3
            ' Rows sit at y 50, 75, 100 and 125. The filter at 150 and the out-of-range value at
            ' 175 continue the same 25-pixel grid.
            tpsLabel(i).Location = New Point(10, CInt(50 + 25 * i + tpsTextHeight))
            tpsText(i).Location = New Point(180, 50 + 25 * i)
            tpsText(i).Width = 60
        Next

        tpsLabel(0).Text = "  0% Throttle Voltage"
        tpsLabel(1).Text = "100% Throttle Voltage"
        tpsLabel(2).Text = "Low Out Of Range Limit (V)"
        tpsLabel(3).Text = "High Out Of Range Limit (V)"
        tpsLabel(4).Text = "TPS Voltage"

        tpsLabel(4).Location = New Point(tpsCombo.Right + 10, 20)

        tpsFrame.Controls.Add(filterLabel(3))
        tpsFrame.Controls.Add(filterCombo(3))
        filterCombo(3).Width = 90
        filterLabel(3).Location = New Point(10, CInt(50 + tpsTextHeight + 100))
        filterCombo(3).Location = New Point(150, 150)

        tpsFrame.Controls.Add(outOfRangeLabel(3))
        tpsFrame.Controls.Add(outOfRangeText(3))
        outOfRangeLabel(3).Text = "Out of Range (%)"
        outOfRangeLabel(3).Location = New Point(10, CInt(50 + tpsTextHeight + 125))
        outOfRangeText(3).Location = New Point(180, 175)

    End Sub
    ''' <summary>
    ''' Called from outside this form with the latest realTimeData. It only rewrites the caption, to
    ''' two decimals.
    ''' </summary>
    Public Sub UpdateTpsVoltage()
        tpsLabel(4).Text = "TPS Voltage " & frmGlobal.realTimeData.tpsVolts.ToString("F2")
    End Sub

    ''' <summary>
    ''' All four TPS rows are volts, converted with a 5 V span and narrowed to Short. Rows 0 and 1
    ''' are stored as UShort and rows 2 and 3 as Short. The text boxes' Tags run only from 0 to 3,
    ''' so there is no Case Else.
    ''' </summary>
    Private Sub TpsTextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim mText As MyTextBox = CType(sender, MyTextBox)
        Dim index As Integer = CInt(mText.Tag)
        Dim ecuUnits As Short = CShort(frmGlobal.VoltsToEcuUnits(CSng(mText.SingleValue), 5.0!))
        Select Case index
            Case 0
                If ecuUnits <> frmGlobal.engineData.tpsSensorMinVolts Then
                    frmGlobal.engineData.tpsSensorMinVolts = CUShort(ecuUnits)
                    frmEthernet.WriteSetupBlock()
                End If
            Case 1
                If ecuUnits <> frmGlobal.engineData.tpsSensorMaxVolts Then
                    frmGlobal.engineData.tpsSensorMaxVolts = CUShort(ecuUnits)
                    frmEthernet.WriteSetupBlock()
                End If
            Case 2
                If ecuUnits <> frmGlobal.engineData.tpsSensorLowerBounds Then
                    frmGlobal.engineData.tpsSensorLowerBounds = ecuUnits
                    frmEthernet.WriteSetupBlock()
                End If

            Case 3
                If ecuUnits <> frmGlobal.engineData.tpsSensorUpperBounds Then
                    frmGlobal.engineData.tpsSensorUpperBounds = ecuUnits
                    frmEthernet.WriteSetupBlock()
                End If

        End Select

    End Sub

    ''' <summary>
    ''' Sensor type 0 hides all rows, including the live voltage label, but the values are refreshed
    ''' either way. The out-of-range value is shown in percent through EcuUnitsToPercent, the
    ''' counterpart of PercentToEcuUnits in outOfRangeText_LostFocus.
    ''' </summary>
    Private Sub UpdateTps()

        Dim setupFlag As Boolean
        If frmGlobal.engineData.tpsSensorType = 0 Then
            setupFlag = False
        Else
            setupFlag = True
        End If

        For i As Integer = 0 To 3
            tpsLabel(i).Visible = setupFlag
            tpsText(i).Visible = setupFlag
        Next
        tpsLabel(4).Visible = setupFlag
        filterCombo(3).Visible = setupFlag
        filterLabel(3).Visible = setupFlag
        Me.outOfRangeLabel(3).Visible = setupFlag
        Me.outOfRangeText(3).Visible = setupFlag

        tpsCombo.SelectedIndex = CInt(frmGlobal.engineData.tpsSensorType)

        With tpsText(0)
            .myMinValue = 0
            .myMaxValue = 5
            .myFormat = "F2"
            .myValue = frmGlobal.EcuUnitsToVolts(CShort(frmGlobal.engineData.tpsSensorMinVolts))
            .Text = Me.tpsText(0).myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        With tpsText(1)
            .myMinValue = 0
            .myMaxValue = 5
            .myFormat = "F2"
            .myValue = frmGlobal.EcuUnitsToVolts(CShort(frmGlobal.engineData.tpsSensorMaxVolts))
            .Text = Me.tpsText(1).myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        With tpsText(2)
            .myMinValue = 0
            .myMaxValue = 5
            .myFormat = "F2"
            .myValue = frmGlobal.EcuUnitsToVolts(frmGlobal.engineData.tpsSensorLowerBounds)
            .Text = Me.tpsText(2).myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        With tpsText(3)
            .myMinValue = 0
            .myMaxValue = 5
            .myFormat = "F2"
            .myValue = frmGlobal.EcuUnitsToVolts(frmGlobal.engineData.tpsSensorUpperBounds)
            .Text = Me.tpsText(3).myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        With Me.outOfRangeText(3)
            .myMaxValue = 3000
            .myMinValue = -3000
            .myFormat = "F1"
            .myValue = frmGlobal.EcuUnitsToPercent(frmGlobal.engineData.tpsSensorOutOfRangeValue)
            .Text = Me.outOfRangeText(3).myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

    End Sub

    ''' <summary>
    ''' Builds the display-units frame: three unit combos down the left, and on the right the lambda
    ''' display combo above two stoichiometric ratio rows and a list of common ratios. Items and
    ''' handlers are all set before UpdateUnits makes the first selections while setupFlag is still
    ''' True.
    ''' </summary>
    Private Sub SetupUnitsFrame()
        unitFrame = New MyFrameBox
        Me.Controls.Add(unitFrame)
        unitFrame.Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)

        unitFrame.Height = 125
        unitFrame.Text = "Display Units "

        For i As Integer = 0 To UBound(unitCombo)
            unitCombo(i) = New MyComboBox
            unitFrame.Controls.Add(unitCombo(i))
            ' Combos 0 and 1 go to y 20 and 50 and combo 3 to y 80 in the left column. Combo 2
            ' heads the right-hand block at (250, 10).
            If i < 2 Then
                unitCombo(i).Location = New Point(10, 20 + i * 30)
            ElseIf i = 3 Then
                unitCombo(i).Location = New Point(10, 80)
            Else
                unitCombo(i).Location = New Point(250, 10)
            End If

            unitCombo(i).Width = 200
            unitCombo(i).MyFormatFlag = TextFormatFlags.HorizontalCenter
            unitCombo(i).Items.Clear()
            unitCombo(i).Tag = i
        Next

        For i As Integer = 0 To UBound(unitLabel)
            unitLabel(i) = New Label
            unitFrame.Controls.Add(unitLabel(i))
            With unitLabel(i)
                .AutoSize = True
                .Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
            End With
        Next

        unitLabel(0).Text = "Primary Table Stoichiometric Air-Fuel Ratio"
        unitLabel(1).Text = "Secondary Table Stoichiometric Air-Fuel Ratio"
        unitLabel(2).Text = "Common Stoichiometric Air-Fuel Ratios" & vbNewLine & _
        "14.7 - Gasoline" & vbNewLine & _
        "15.5 - LPG" & vbNewLine & _
        "6.4 - Methanol" & vbNewLine & _
        "9.0 - Ethanol" & vbNewLine & _
        "17.2 - CNG" & vbNewLine & _
        "14.6 - Diesel"

        unitLabel(0).Location = New Point(250, 40)
        unitLabel(1).Location = New Point(250, 70)
        unitLabel(2).Location = New Point(560, 10)

        For i As Integer = 0 To UBound(unitText)
            unitText(i) = New MyTextBox
            unitFrame.Controls.Add(unitText(i))
            With unitText(i)
                .Width = 60
                .Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
                .TextAlign = HorizontalAlignment.Center
                .myMaxValue = 20
                .myMinValue = 0
                ' Both ratio boxes take their x from unitLabel(1).Right, the longer caption, so
                ' they share one column. Their y follows their own label. The 0 to 20 range with
                ' two decimals covers the listed ratios.
                .Location = New Point(unitLabel(1).Right + 10, CInt(unitLabel(i).Top + frmGlobal.LabelToTextBoxOffset))
                .myFormat = "F2"
                .Tag = i
                AddHandler unitText(i).LostFocus, AddressOf unitTextLostFocus

            End With
        Next

        ' Widens the lambda display combo so it spans from the ratio captions' left edge to the
        ' boxes' right edge.
        unitCombo(2).Width = unitText(0).Right - unitLabel(0).Left

        unitCombo(0).Items.Clear()
        For i As Integer = 0 To UBound(frmGlobal.systemPressureTypeArray)
            unitCombo(0).Items.Add(frmGlobal.systemPressureTypeArray(i).ToString)
        Next

        unitCombo(1).Items.Clear()
        For i As Integer = 0 To UBound(frmGlobal.systemTemperatureTypeArray)
            unitCombo(1).Items.Add(frmGlobal.systemTemperatureTypeArray(i).ToString)
        Next

        unitCombo(2).Items.Clear()
        For i As Integer = 0 To UBound(frmGlobal.lambdaDisplayTypeArray)
            unitCombo(2).Items.Add(frmGlobal.lambdaDisplayTypeArray(i).ToString)
        Next

        unitCombo(3).Items.Clear()
        For i As Integer = 0 To UBound(frmGlobal.systemDistanceTypeArray)
            unitCombo(3).Items.Add(frmGlobal.systemDistanceTypeArray(i).ToString)
        Next

        ' Handlers are attached after the item lists are filled, so filling raises no selection
        ' events. The UpdateUnits call that follows does raise them, while setupFlag is still
        ' True.
        AddHandler unitCombo(0).SelectedIndexChanged, AddressOf PressureUnitComboSelectedIndexChanged
        AddHandler unitCombo(1).SelectedIndexChanged, AddressOf TemperatureUnitComboSelectedIndexChanged
        AddHandler unitCombo(2).SelectedIndexChanged, AddressOf lambdaUnitComboSelectedIndexChanged
        AddHandler unitCombo(3).SelectedIndexChanged, AddressOf DistanceUnitComboSelectedIndexChanged
        UpdateUnits()
    End Sub

    ''' <summary>
    ''' Ratios are stored times 100, so 1470 shows as 14.70. The ratio rows are enabled only when
    ''' lambdaDisplayType is nonzero. The same value chooses the captions for the lambda
    ''' out-of-range rows: "Lambda" for 0, "AFR" otherwise.
    ''' </summary>
    Private Sub UpdateUnits()

        unitCombo(0).SelectedIndex = CInt(frmGlobal.engineData.systemPressureType)
        unitCombo(1).SelectedIndex = CInt(frmGlobal.engineData.systemTempType)
        unitCombo(2).SelectedIndex = CInt(frmGlobal.engineData.lambdaDisplayType)
        unitCombo(3).SelectedIndex = CInt(frmGlobal.engineData.systemDistanceType)

        unitText(0).myValue = CSng(frmGlobal.engineData.lambdaPrimaryStochRatio / 100)
        unitText(1).myValue = CSng(frmGlobal.engineData.lambdaSecondaryStochRatio / 100)

        unitText(0).Text = Format(unitText(0).myValue, unitText(0).myFormat)
        unitText(1).Text = Format(unitText(1).myValue, unitText(1).myFormat)

        Dim enableFlag As Boolean

        If frmGlobal.engineData.lambdaDisplayType = 0 Then
            enableFlag = False
        Else
            enableFlag = True
        End If

        unitLabel(0).Enabled = enableFlag
        unitLabel(1).Enabled = enableFlag

        unitText(0).Enabled = enableFlag
        unitText(1).Enabled = enableFlag

        ' Uses the form-level setupFlag. During SetupUnitsFrame it is True and outOfRangeLabel and
        ' outOfRangeText are still empty, because setupOutOfRange runs later in SetupFrame.
        If Not setupFlag Then
            If frmGlobal.engineData.lambdaDisplayType = 0 Then
                outOfRangeLabel(5).Text = "Out of Range Value (Lambda)"
                outOfRangeLabel(6).Text = "Out of Range Value (Lambda)"
            Else
                outOfRangeLabel(5).Text = "Out of Range Value (AFR)"
                outOfRangeLabel(6).Text = "Out of Range Value (AFR)"
            End If

            With outOfRangeText(6)

                ' Both lambda out-of-range boxes use the True form of EcuUnitsToLambda, the same
                ' flag used by updateLambda and by LambdaToEcuUnits in outOfRangeText_LostFocus.
                .myValue = frmGlobal.EcuUnitsToLambda(frmGlobal.engineData.lambda2SensorOutOfRangeValue, True)
                .myMinValue = 0
                .myMaxValue = 100
                .myFormat = "F2"
                .Text = outOfRangeText(6).myValue.ToString(.myFormat)
                .TextAlign = HorizontalAlignment.Center
            End With

            With outOfRangeText(5)

                .myValue = frmGlobal.EcuUnitsToLambda(frmGlobal.engineData.lambda1SensorOutOfRangeValue, True)
                .myMinValue = 0
                .myMaxValue = 100
                .myFormat = "F2"
                .Text = outOfRangeText(5).myValue.ToString(.myFormat)
                .TextAlign = HorizontalAlignment.Center
            End With

        End If

    End Sub
    ''' <summary>
    ''' Units run first, so every section's captions use the current units. The filter selections
    ''' are applied last, with the same index mapping as filterCombo. Because setupFlag is already
    ''' False when this runs, each changed selection calls its handler, which finds engineData
    ''' equal.
    ''' </summary>
    Private Sub UpdateValues()

        UpdateUnits()

        UpdateMap()
        UpdateBaro()
        UpdateTps()
        UpdateAir()
        updateWater()
        updateLambda()
        updateOtherLambda()
        updateMaf()

        filterCombo(0).SelectedIndex = CInt(frmGlobal.engineData.airTempFilterType)
        filterCombo(1).SelectedIndex = CInt(frmGlobal.engineData.waterTempFilterType)
        filterCombo(2).SelectedIndex = CInt(frmGlobal.engineData.mapFilterType)
        filterCombo(3).SelectedIndex = CInt(frmGlobal.engineData.tpsFilterType)
        filterCombo(4).SelectedIndex = CInt(frmGlobal.engineData.baroFilterType)
        filterCombo(5).SelectedIndex = CInt(frmGlobal.engineData.lambda1FilterType)
        filterCombo(6).SelectedIndex = CInt(frmGlobal.engineData.lambda2FilterType)
        filterCombo(7).SelectedIndex = CInt(frmGlobal.engineData.mafFilterType)

    End Sub

    ''' <summary>
    ''' Builds the MAP frame: one type combo, four rows on a 25-pixel grid starting at y 50, then
    ''' the shared filter 2 and out-of-range 2 at 150 and 175. Setting the selection before
    ''' AddHandler keeps it from calling MapComboSelectedIndexChanged.
    ''' </summary>
    Private Sub SetupMap()
        mapFrame = New MyFrameBox
        Me.Controls.Add(mapFrame)
        mapFrame.Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)

        mapFrame.Width = 250
        mapFrame.Height = 205
        mapFrame.Text = "MAP "

        mapCombo = New MyComboBox
        mapFrame.Controls.Add(mapCombo)

        With mapCombo
            .Location = New Point(10, 20)
            .Width = mapFrame.Width - 20
            .MyFormatFlag = TextFormatFlags.HorizontalCenter
            .Items.Clear()
            For i As Integer = 0 To UBound(frmGlobal.mapSensorArray)
                .Items.Add(frmGlobal.mapSensorArray(i).ToString)
            Next
            .SelectedIndex = CInt(frmGlobal.engineData.mapSensorType)
            AddHandler .SelectedIndexChanged, AddressOf MapComboSelectedIndexChanged
        End With

        For i As Integer = 0 To UBound(mapText)
            maplabel(i) = New Label
            mapFrame.Controls.Add(maplabel(i))
            maplabel(i).AutoSize = True

            mapText(i) = New MyTextBox
            mapFrame.Controls.Add(mapText(i))
            mapText(i).Tag = i
            AddHandler mapText(i).LostFocus, AddressOf MapTextLostFocus
        Next

        ' Half the height difference between box and label, used to centre each label on its box's
        ' row.
        Dim mapTextHeight As Single = CSng((mapText(0).Height - maplabel(0).Height) / 2)

        For i As Integer = 0 To UBound(mapText)
            maplabel(i).Location = New Point(10, CInt(50 + 25 * i + mapTextHeight))
            mapText(i).Location = New Point(180, 50 + 25 * i)
            mapText(i).Width = 60
        Next

        mapFrame.Controls.Add(filterLabel(2))
        mapFrame.Controls.Add(filterCombo(2))
        filterCombo(2).Width = 90
        filterLabel(2).Location = New Point(10, CInt(50 + mapTextHeight + 100))
        filterCombo(2).Location = New Point(150, 150)


        mapFrame.Controls.Add(outOfRangeLabel(2))
        mapFrame.Controls.Add(outOfRangeText(2))
        outOfRangeLabel(2).Location = New Point(10, CInt(50 + mapTextHeight + 125))
        outOfRangeText(2).Location = New Point(180, 175)



    End Sub
    ''' <summary>
    ''' Creates eight filter label and combo pairs with no parent and fills each from
    ''' filterTypeArray. The handler is attached before the items are added, but adding items does
    ''' not change the selection, so nothing is written here.
    ''' </summary>
    Private Sub setupFilter()

        For i As Integer = 0 To UBound(filterCombo)
            filterLabel(i) = New Label
            filterLabel(i).Text = "Filter"
            filterLabel(i).AutoSize = True

            filterCombo(i) = New MyComboBox
            filterCombo(i).MyFormatFlag = TextFormatFlags.HorizontalCenter
            filterCombo(i).Tag = i
            AddHandler filterCombo(i).SelectedIndexChanged, AddressOf filterComboSelectedIndexChanged
            filterCombo(i).Items.Clear()
            For j As Integer = 0 To UBound(frmGlobal.filterTypeArray)
                filterCombo(i).Items.Add(frmGlobal.filterTypeArray(j))
            Next
        Next i

    End Sub
    ''' <summary>
    ''' This handler has no setupFlag check and depends only on comparing with engineData. The
    ''' selected index is narrowed to Byte and stored in the field chosen by the Tag. The MAF filter
    ''' goes out through WriteMaf, every other filter through WriteSetupBlock.
    ''' </summary>
    Private Sub filterComboSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim tagIndex As Integer = CInt(CType(sender, MyComboBox).Tag)
        Dim sendValue As Byte = CByte(filterCombo(tagIndex).SelectedIndex)

        Select Case tagIndex
            Case 0
                If frmGlobal.engineData.airTempFilterType <> sendValue Then
                    frmGlobal.engineData.airTempFilterType = sendValue
                    frmEthernet.WriteSetupBlock()
                End If
            Case 1
                If frmGlobal.engineData.waterTempFilterType <> sendValue Then
                    frmGlobal.engineData.waterTempFilterType = sendValue
                    frmEthernet.WriteSetupBlock()
                End If
            Case 2
                If frmGlobal.engineData.mapFilterType <> sendValue Then
                    frmGlobal.engineData.mapFilterType = sendValue
                    frmEthernet.WriteSetupBlock()
                End If
            Case 3
                If frmGlobal.engineData.tpsFilterType <> sendValue Then
                    frmGlobal.engineData.tpsFilterType = sendValue
                    frmEthernet.WriteSetupBlock()
                End If
            Case 4
                If frmGlobal.engineData.baroFilterType <> sendValue Then
                    frmGlobal.engineData.baroFilterType = sendValue
                    frmEthernet.WriteSetupBlock()
                End If
            Case 5
                If frmGlobal.engineData.lambda1FilterType <> sendValue Then
                    frmGlobal.engineData.lambda1FilterType = sendValue
                    frmEthernet.WriteSetupBlock()
                End If
            Case 6
                If frmGlobal.engineData.lambda2FilterType <> sendValue Then
                    frmGlobal.engineData.lambda2FilterType = sendValue
                    frmEthernet.WriteSetupBlock()
                End If
            Case 7
                If frmGlobal.engineData.mafFilterType <> sendValue Then
                    frmGlobal.engineData.mafFilterType = sendValue
                    frmEthernet.WriteMaf()
                End If
        End Select

    End Sub

    ''' <summary>
    ''' Rows 0 and 1 are pressures in the display unit. The box text is rewritten from the converted
    ''' value, so it shows what will be stored after rounding. Rows 2 and 3 are calibration points:
    ''' frequency for types at or above MAP_SENSOR_TYPE_FREQ_1, otherwise kPa stored as psi times
    ''' 100.
    ''' </summary>
    Private Sub MapTextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim mText As MyTextBox = CType(sender, MyTextBox)
        Dim index As Integer = CInt(mText.Tag)
        Dim ecuUnits As Short

        If index < 2 Then
            ecuUnits = frmGlobal.PressureToEcuUnits(CSng(mText.SingleValue))
            mapText(index).Text = frmGlobal.EcuUnitsToPressure(ecuUnits).ToString(Me.mapText(index).myFormat)
        Else

            If frmGlobal.engineData.mapSensorType >= frmGlobal.MAP_SENSOR_TYPE_FREQ_1 Then
                ecuUnits = frmGlobal.frequencyToEcuUnits(CSng(mText.SingleValue))
                Dim freq As Single = frmGlobal.EcuUnitsToFrequency(ecuUnits)
                mapText(index).Text = freq.ToString("F1")
            Else
                ' Example of the analog branch: if kpa2psi returns 14.5 for the entry, 1450 is
                ' stored, and the box is rewritten from psi2kpa(14.5) with one decimal, matching
                ' how UpdateMap reads the field back.
                ecuUnits = CShort(frmGlobal.kpa2psi(CSng(mText.SingleValue)) * 100)
                Dim pressure As Single = frmGlobal.psi2kpa(CSng(ecuUnits / 100))
                mapText(index).Text = pressure.ToString("F1")
            End If

        End If

        ' The write goes out only when the converted value differs from the stored field. A Tag
        ' outside 0 to 3 shows a message box and stores nothing.
        Select Case index
            Case 0
                If ecuUnits <> frmGlobal.engineData.mapSensorLowerBounds Then
                    frmGlobal.engineData.mapSensorLowerBounds = ecuUnits
                    frmEthernet.WriteSetupBlock()
                End If
            Case 1
                If ecuUnits <> frmGlobal.engineData.mapSensorUpperBounds Then
                    frmGlobal.engineData.mapSensorUpperBounds = ecuUnits
                    frmEthernet.WriteSetupBlock()
                End If
            Case 2
                If ecuUnits <> frmGlobal.engineData.mapSensorLowerCal Then
                    frmGlobal.engineData.mapSensorLowerCal = ecuUnits
                    frmEthernet.WriteSetupBlock()
                End If
            Case 3
                If ecuUnits <> frmGlobal.engineData.mapSensorUpperCal Then
                    frmGlobal.engineData.mapSensorUpperCal = ecuUnits
                    frmEthernet.WriteSetupBlock()
                End If
            Case Else
                MsgBox("MapTextLostFocus")
        End Select

    End Sub

    ''' <summary>
    ''' The local setupFlag first means "a MAP sensor type is chosen" and hides every row when it is
    ''' False. Further down, it is reused for a second decision: whether the calibration rows can be
    ''' edited.
    ''' </summary>
    Private Sub UpdateMap()

        Dim setupFlag As Boolean
        If frmGlobal.engineData.mapSensorType = frmGlobal.MAP_SENSOR_TYPE_NONE Then
            setupFlag = False
        Else
            setupFlag = True
        End If

        For i As Integer = 0 To UBound(mapText)
            maplabel(i).Visible = setupFlag
            mapText(i).Visible = setupFlag
        Next
        filterCombo(2).Visible = setupFlag
        filterLabel(2).Visible = setupFlag
        outOfRangeLabel(2).Visible = setupFlag
        outOfRangeText(2).Visible = setupFlag

        mapCombo.SelectedIndex = CInt(frmGlobal.engineData.mapSensorType)

        Dim label_s As String

        ' systemPressureType 0 shows psi and any other value kPa. This affects only the limit and
        ' out-of-range captions. The calibration rows are captioned in kPa or Hz whatever the unit
        ' setting.
        If frmGlobal.engineData.systemPressureType = 0 Then
            label_s = "(psi)"
        Else
            label_s = "(kPa)"
        End If

        maplabel(0).Text = "Low Out Of Range Limit " & label_s
        maplabel(1).Text = "High Out Of Range Limit " & label_s
        ' Types numbered at or above MAP_SENSOR_TYPE_FREQ_1 are treated as frequency sensors, so
        ' the type list must keep those entries after the analog ones.
        If frmGlobal.engineData.mapSensorType >= frmGlobal.MAP_SENSOR_TYPE_FREQ_1 Then
            maplabel(2).Text = "Freqeuncy (hz) at 10  (kPa)"
            maplabel(3).Text = "Frequency (hz) at 100 (kPa)"
        Else
            maplabel(2).Text = "Pressure (kPa) at 0.5 (V)"
            maplabel(3).Text = "Pressure (kPa) at 4.5 (V)"
        End If

        outOfRangeLabel(2).Text = "Out of Range Value " & label_s

        With mapText(0)
            .myMinValue = -3000
            .myMaxValue = 3000
            .myFormat = "F2"
            .myValue = frmGlobal.EcuUnitsToPressure(frmGlobal.engineData.mapSensorLowerBounds)
            .Text = Me.mapText(0).myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center

        End With

        With mapText(1)
            .myMinValue = -3000
            .myMaxValue = 3000
            .myFormat = "F2"
            .myValue = frmGlobal.EcuUnitsToPressure(frmGlobal.engineData.mapSensorUpperBounds)
            .Text = Me.mapText(1).myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center

        End With
        With mapText(2)
            If frmGlobal.engineData.mapSensorType >= frmGlobal.MAP_SENSOR_TYPE_FREQ_1 Then

                .myValue = frmGlobal.EcuUnitsToFrequency(frmGlobal.engineData.mapSensorLowerCal)
                .myFormat = "F1"
                .myMinValue = -3000
                .myMaxValue = 3000

            Else
                ' The analog calibration points are stored in psi times 100. A stored 1450 goes
                ' through psi2kpa(14.5) and is shown with two decimals.
                .myValue = frmGlobal.psi2kpa(CSng(frmGlobal.engineData.mapSensorLowerCal / 100))
                .myMinValue = -3000
                .myMaxValue = 3000
                .myFormat = "F2"
            End If
            .Text = Me.mapText(2).myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center

        End With
        With mapText(3)
            If frmGlobal.engineData.mapSensorType >= frmGlobal.MAP_SENSOR_TYPE_FREQ_1 Then

                .myValue = frmGlobal.EcuUnitsToFrequency(frmGlobal.engineData.mapSensorUpperCal)
                .myFormat = "F1"
                .myMinValue = 0
                .myMaxValue = 6000
            Else
                .myValue = frmGlobal.psi2kpa(CSng(frmGlobal.engineData.mapSensorUpperCal / 100))
                .myFormat = "F2"
                .myMinValue = -3000
                .myMaxValue = 3000
            End If
            .Text = Me.mapText(3).myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        With Me.outOfRangeText(2)

            .myValue = frmGlobal.EcuUnitsToPressure(frmGlobal.engineData.mapSensorOutOfRangeValue)
            .myMinValue = -3000
            .myMaxValue = 3000
            .myFormat = "F2"
            .Text = outOfRangeText(2).myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center

        End With

        ' The calibration rows can be edited only for the user-defined type or a frequency type.
        ' For other types they are display-only, and MapComboSelectedIndexChanged calls
        ' pickMapCalValues whenever the type changes.
        If frmGlobal.engineData.mapSensorType = frmGlobal.MAP_SENSOR_TYPE_USER_DEFINED Or _
           frmGlobal.engineData.mapSensorType >= frmGlobal.MAP_SENSOR_TYPE_FREQ_1 Then
            setupFlag = True
        Else
            setupFlag = False
        End If

        For i As Integer = 2 To 3
            mapText(i).Enabled = setupFlag
        Next

        ' If frmSetup is open, it re-runs its fuel and ignition enable setup after every MAP
        ' refresh.
        If frmSetup.Visible Then
            frmSetup.setupFuelEnables()
            frmSetup.setupIgnitionEnables()
        End If

    End Sub

    ''' <summary>
    ''' Builds the barometer frame: channel combo at y 20, type combo at y 45, so the four rows
    ''' start at y 75. The filter and out-of-range rows continue at 200 and 225, with an Advanced
    ''' button centred under row 3. Both combos are sized from mapFrame, so SetupMap must run first.
    ''' </summary>
    Private Sub SetupBaro()
        baroFrame = New MyFrameBox
        Me.Controls.Add(baroFrame)
        baroFrame.Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)

        baroFrame.Width = 250
        baroFrame.Height = 255
        baroFrame.Text = "Barometer "

        For i As Integer = 0 To 1
            baroCombo(i) = New MyComboBox
            baroFrame.Controls.Add(baroCombo(i))
            baroCombo(i).Location = New Point(10, 20 + i * 25)
            baroCombo(i).Width = mapFrame.Width - 20
            baroCombo(i).MyFormatFlag = TextFormatFlags.HorizontalCenter
            baroCombo(i).Items.Clear()
        Next
        ' Handlers are attached before the items and selections are set. The selections made here
        ' are ignored by the handlers because setupFlag is still True.
        AddHandler baroCombo(0).SelectedIndexChanged, AddressOf BaroChannelComboSelectedIndexChanged
        AddHandler baroCombo(1).SelectedIndexChanged, AddressOf BaroTypeComboSelectedIndexChanged

        For i As Integer = 0 To UBound(frmGlobal.baroChannelArray)
            baroCombo(0).Items.Add(frmGlobal.baroChannelArray(i).ToString)
        Next
        baroCombo(0).SelectedIndex = CInt(frmGlobal.engineData.barometerChannel)

        For i As Integer = 0 To UBound(frmGlobal.baroSensorArray)
            baroCombo(1).Items.Add(frmGlobal.baroSensorArray(i).ToString)
        Next
        baroCombo(1).SelectedIndex = CInt(frmGlobal.engineData.barometerType)

        For i As Integer = 0 To UBound(baroText)
            barolabel(i) = New Label
            baroFrame.Controls.Add(barolabel(i))
            barolabel(i).AutoSize = True

            baroText(i) = New MyTextBox
            baroFrame.Controls.Add(baroText(i))
            baroText(i).Tag = i
            AddHandler baroText(i).LostFocus, AddressOf BaroTextLostFocus
        Next

        Dim baroTextHeight As Single = CSng((baroText(0).Height - barolabel(0).Height) / 2)

        For i As Integer = 0 To UBound(baroText)
            ' The grid matches the MAP frame, but starts 25 pixels lower to clear the second
            ' combo.
            barolabel(i).Location = New Point(10, CInt(75 + i * 25 + baroTextHeight))
            baroText(i).Location = New Point(180, 75 + i * 25)
            baroText(i).Width = 60
        Next


        baroFrame.Controls.Add(filterLabel(4))
        baroFrame.Controls.Add(filterCombo(4))
        filterCombo(4).Width = 90
        filterLabel(4).Location = New Point(10, CInt(50 + baroTextHeight + 150))
        filterCombo(4).Location = New Point(150, 200)

        baroFrame.Controls.Add(outOfRangeLabel(4))
        baroFrame.Controls.Add(outOfRangeText(4))
        outOfRangeLabel(4).Location = New Point(10, CInt(50 + baroTextHeight + 175))
        outOfRangeText(4).Location = New Point(180, 225)

        baroButton = New Button
        baroFrame.Controls.Add(baroButton)
        baroButton.Text = "Advanced"

        ' Centres the button: (250 minus the button width) divided by 2, placed 5 pixels under row
        ' 3's label.
        baroButton.Location = New Point(CInt((baroFrame.Width - baroButton.Width) / 2), barolabel(3).Bottom + 5)
        AddHandler baroButton.Click, AddressOf BaroButtonClick
    End Sub

    ''' <summary>
    ''' Rows 0 and 1 are pressure limits. Rows 2 and 3 are calibration points, treated as frequency
    ''' when barometerChannel is 10 or higher and otherwise stored as psi times 100, as in
    ''' MapTextLostFocus. Only changed values are written.
    ''' </summary>
    Private Sub BaroTextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim mText As MyTextBox = CType(sender, MyTextBox)
        Dim index As Integer = CInt(mText.Tag)
        Dim ecuUnits As Short
        If index < 2 Then
            ecuUnits = frmGlobal.PressureToEcuUnits(CSng(mText.SingleValue))
            baroText(index).Text = frmGlobal.EcuUnitsToPressure(ecuUnits).ToString(Me.mapText(index).myFormat)
        Else
            If frmGlobal.engineData.barometerChannel >= 10 Then
                ecuUnits = frmGlobal.frequencyToEcuUnits(CSng(mText.SingleValue))
                Dim freq As Single = frmGlobal.EcuUnitsToFrequency(ecuUnits)
                baroText(index).Text = freq.ToString("F1")
            Else
                ecuUnits = CShort(frmGlobal.kpa2psi(CSng(mText.SingleValue)) * 100)
                Dim pressure As Single = frmGlobal.psi2kpa(CSng(ecuUnits / 100))
                baroText(index).Text = pressure.ToString("F1")
            End If

        End If

        Select Case index
            Case 0
                If ecuUnits <> frmGlobal.engineData.barometerLowerBounds Then
                    frmGlobal.engineData.barometerLowerBounds = ecuUnits
                    frmEthernet.WriteSetupBlock()
                End If
            Case 1
                If ecuUnits <> frmGlobal.engineData.barometerUpperBounds Then
                    frmGlobal.engineData.barometerUpperBounds = ecuUnits
                    frmEthernet.WriteSetupBlock()
                End If
            Case 2
                If ecuUnits <> frmGlobal.engineData.barometerLowerCal Then
                    frmGlobal.engineData.barometerLowerCal = ecuUnits
                    frmEthernet.WriteSetupBlock()
                End If
            Case 3
                If ecuUnits <> frmGlobal.engineData.barometerUpperCal Then
                    frmGlobal.engineData.barometerUpperCal = ecuUnits
                    frmEthernet.WriteSetupBlock()
                End If
        End Select

    End Sub

    ''' <summary>
    ''' Channel 0 hides the type combo and all rows. With a channel chosen, type 0 hides the rows
    ''' but keeps the type combo. The captions and values are refreshed in every case, so they are
    ''' current when the rows reappear.
    ''' </summary>
    Private Sub UpdateBaro()

        baroCombo(0).SelectedIndex = CInt(frmGlobal.engineData.barometerChannel)
        baroCombo(1).SelectedIndex = CInt(frmGlobal.engineData.barometerType)

        Dim setupFlag As Boolean
        If frmGlobal.engineData.barometerChannel = 0 Then
            setupFlag = False
            baroCombo(1).Visible = False
        Else
            baroCombo(1).Visible = True
            If frmGlobal.engineData.barometerType = 0 Then
                setupFlag = False
            Else
                setupFlag = True
            End If
        End If


        For i As Integer = 0 To UBound(barolabel)
            barolabel(i).Visible = setupFlag
            baroText(i).Visible = setupFlag
        Next

        filterCombo(4).Visible = setupFlag
        filterLabel(4).Visible = setupFlag

        outOfRangeLabel(4).Visible = setupFlag
        outOfRangeText(4).Visible = setupFlag

        ' Calibration rows 2 and 3 are enabled only when barometerType equals
        ' MAP_SENSOR_TYPE_USER_DEFINED. The barometer types are compared against the MAP type
        ' constants here.
        If frmGlobal.engineData.barometerType = frmGlobal.MAP_SENSOR_TYPE_USER_DEFINED Then
            setupFlag = True
        Else
            setupFlag = False
        End If

        For i As Integer = 2 To 3
            barolabel(i).Enabled = setupFlag
            baroText(i).Enabled = setupFlag
        Next

        ' The Advanced button appears only on channel 1 with a nonzero sensor type.
        If frmGlobal.engineData.barometerChannel = 1 And frmGlobal.engineData.barometerType > 0 Then
            baroButton.Visible = True
        Else
            baroButton.Visible = False
        End If

        Dim label_s As String

        If frmGlobal.engineData.systemPressureType = 0 Then
            label_s = "(psi)"
        Else
            label_s = "(kPa)"
        End If

        barolabel(0).Text = "Low Out Of Range Limit " & label_s
        barolabel(1).Text = "High Out Of Range Limit " & label_s

        ' Channels 10 and up are treated as frequency inputs. This switches both the calibration
        ' captions and the unit, range and format of rows 2 and 3.
        If frmGlobal.engineData.barometerChannel >= 10 Then
            barolabel(2).Text = "Freqeuncy (hz) at 10  (kPa)"
            barolabel(3).Text = "Frequency (hz) at 100 (kPa)"
        Else
            barolabel(2).Text = "Pressure (kPa) at 0.5 (V)"
            barolabel(3).Text = "Pressure (kPa) at 4.5 (V)"
        End If

        outOfRangeLabel(4).Text = "Out of Range Value " & label_s

        With baroText(0)
            .myMinValue = -3000
            .myMaxValue = 3000
            .myFormat = "F2"
            .myValue = frmGlobal.EcuUnitsToPressure(frmGlobal.engineData.barometerLowerBounds)
            .Text = Me.baroText(0).myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        With baroText(1)
            .myMinValue = -3000
            .myMaxValue = 3000
            .myFormat = "F2"
            .myValue = frmGlobal.EcuUnitsToPressure(frmGlobal.engineData.barometerUpperBounds)
            .Text = Me.baroText(1).myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With


        With Me.baroText(2)

            If frmGlobal.engineData.barometerChannel >= 10 Then
                .myValue = frmGlobal.EcuUnitsToFrequency(frmGlobal.engineData.barometerLowerCal)
                .myFormat = "F1"
                .myMinValue = 0
                .myMaxValue = 6000
            Else
                .myMinValue = -3000
                .myMaxValue = 3000
                .myFormat = "F2"
                .myValue = frmGlobal.psi2kpa(CSng(frmGlobal.engineData.barometerLowerCal / 100))
            End If
            .Text = Me.baroText(2).myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        With baroText(3)
            If frmGlobal.engineData.barometerChannel >= 10 Then
                .myValue = frmGlobal.EcuUnitsToFrequency(frmGlobal.engineData.barometerUpperCal)
                .myFormat = "F1"
                .myMinValue = 0
                .myMaxValue = 6000
            Else
                .myMinValue = -3000
                .myMaxValue = 3000
                .myFormat = "F2"
                .myValue = frmGlobal.psi2kpa(CSng(frmGlobal.engineData.barometerUpperCal / 100))
            End If
            .Text = Me.baroText(3).myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With
        With Me.outOfRangeText(4)

            .myValue = frmGlobal.EcuUnitsToPressure(frmGlobal.engineData.barometerSensorOutOfRangeValue)
            .myMinValue = -3000
            .myMaxValue = 3000
            .myFormat = "F2"
            .Text = outOfRangeText(4).myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        ' Other open forms whose enable state reads the barometer settings are asked to rebuild it
        ' after each refresh.
        If frmComp.Visible Then
            frmComp.setupEnables()
        End If
        If frmMain.frmCompBArray(1).Visible Then
            frmMain.frmCompBArray(1).setupEnables()
        End If
        If frmSetup.Visible Then
            frmSetup.setupFuelEnables()
            frmSetup.setupIgnitionEnables()
        End If
    End Sub
    ''' <summary>
    ''' When the type changes, stores it and runs checkForDisabledSensors. Open compensation forms
    ''' refresh their enables. pickMapCalValues runs for slot 0 (MAP) before WriteSetupBlock, so
    ''' whatever it places in engineData goes out in the same write. UpdateMap runs whether or not
    ''' anything changed.
    ''' </summary>
    Private Sub MapComboSelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Not setupFlag Then

            If frmGlobal.engineData.mapSensorType <> mapCombo.SelectedIndex Then
                frmGlobal.engineData.mapSensorType = CByte(mapCombo.SelectedIndex)
                frmGlobal.checkForDisabledSensors()
                If frmCompMap.Visible Then
                    frmCompMap.setupEnables()
                End If
                If frmMain.frmCompBArray(0).Visible Then
                    frmMain.frmCompBArray(0).setupEnables()
                End If
                frmGlobal.pickMapCalValues(frmGlobal.engineData.mapSensorType, 0)
                frmEthernet.WriteSetupBlock()
            End If
            UpdateMap()

        End If
    End Sub

    ''' <summary>
    ''' Stores and writes the new TPS type only when it differs, then refreshes the TPS section so
    ''' rows hide or show to match.
    ''' </summary>
    Private Sub TpsComboSelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Not setupFlag Then
            If frmGlobal.engineData.tpsSensorType <> tpsCombo.SelectedIndex Then
                frmGlobal.engineData.tpsSensorType = CByte(tpsCombo.SelectedIndex)
                frmEthernet.WriteSetupBlock()
            End If
            UpdateTps()

        End If
    End Sub

    ''' <summary>
    ''' When the index differs, stores it and calls frmGlobal.SetupUnits before WriteSetupBlock. MAP
    ''' and barometer captions and values are then redrawn, and other forms are told about the
    ''' pressure unit, even when nothing changed. The warning text is built but not shown.
    ''' </summary>
    Private Sub PressureUnitComboSelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim index As Integer = CType(sender, MyComboBox).SelectedIndex
        Dim warning As String = "Warning! Changing the units does not convert values from one unit to the other elsewhere in the Monitor program." & vbCrLf
        warning &= "Values entered in other areas of the program must be changed manually by the user to reflect the correct pressure units."


        If Not setupFlag Then

            If frmGlobal.engineData.systemPressureType <> index Then
                frmGlobal.engineData.systemPressureType = CByte(index)
                frmGlobal.SetupUnits()
                frmEthernet.WriteSetupBlock()
            End If
            UpdateMap()
            UpdateBaro()

            frmGlobal.updateAllFormsWithPressureUnits()
        End If

    End Sub
    ''' <summary>
    ''' Stores a changed display type, reruns SetupUnits and writes it. The two calls after the
    ''' guard run even while setupFlag is True, so they also run when SetupUnitsFrame's first
    ''' UpdateUnits selects the lambda display entry.
    ''' </summary>
    Private Sub lambdaUnitComboSelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim index As Integer = CType(sender, MyComboBox).SelectedIndex
        If Not setupFlag Then
            If frmGlobal.engineData.lambdaDisplayType <> index Then
                frmGlobal.engineData.lambdaDisplayType = CByte(index)

                frmGlobal.SetupUnits()
                frmEthernet.WriteSetupBlock()
            End If
        End If
        frmGlobal.updateAllFormsWithLambdaUnits()
        UpdateUnits()


    End Sub
    ''' <summary>
    ''' Stores a changed temperature unit, reruns SetupUnits and writes it, then redraws the air and
    ''' water sections in the new unit. updateAllFormsWithTempUnits sits outside the guard and runs
    ''' on every call.
    ''' </summary>
    Private Sub TemperatureUnitComboSelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim index As Integer = CType(sender, MyComboBox).SelectedIndex
        Dim warning As String = "Warning! Changing the units does not convert values from one unit to the other elsewhere in the Monitor program." & vbCrLf
        warning &= "Values entered in other areas of the program must be changed manually by the user to reflect the correct temperature units."

        If Not setupFlag Then

            If frmGlobal.engineData.systemTempType <> index Then
                frmGlobal.engineData.systemTempType = CByte(index)

                frmGlobal.SetupUnits()
                frmEthernet.WriteSetupBlock()
            End If
            UpdateAir()
            updateWater()

        End If
        frmGlobal.updateAllFormsWithTempUnits()
    End Sub
    ''' <summary>
    ''' Distance units affect no control on this form, so only SetupUnits, the write and the
    ''' broadcast to other forms happen.
    ''' </summary>
    Private Sub DistanceUnitComboSelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim index As Integer = CType(sender, MyComboBox).SelectedIndex
        If Not setupFlag Then

            If frmGlobal.engineData.systemDistanceType <> index Then
                frmGlobal.engineData.systemDistanceType = CByte(index)

                frmGlobal.SetupUnits()
                frmEthernet.WriteSetupBlock()
            End If
            frmGlobal.updateAllFormsWithDistanceUnits()
        End If

    End Sub

    ''' <summary>
    ''' When the air channel changes to 1, the slot 0 thermistor table is rebuilt with
    ''' pickThermistorResistance and ComputeTemperatureArray and sent before the setup block. Other
    ''' channels send only the setup block. UpdateAir and the unit broadcast run even when nothing
    ''' changed.
    ''' </summary>
    Private Sub AirChannelComboSelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Not setupFlag Then
            If frmGlobal.engineData.airTempSensorChannel <> airChannelCombo.SelectedIndex Then
                frmGlobal.engineData.airTempSensorChannel = CByte(airChannelCombo.SelectedIndex)
                frmGlobal.checkForDisabledSensors()
                If frmGlobal.engineData.airTempSensorChannel = 1 Then
                    frmGlobal.pickThermistorResistance(frmGlobal.engineData.airTempSensorType, 0)
                    frmGlobal.ComputeTemperatureArray(frmGlobal.engineData.airTempSensorType, 0)
                    frmEthernet.WriteTemperatureArray(0)
                End If
                frmEthernet.WriteSetupBlock()
            End If

            UpdateAir()
            frmGlobal.updateAllFormsWithTempUnits()

        End If
    End Sub
    ''' <summary>
    ''' A change of air sensor type always rebuilds and sends the slot 0 temperature table, whatever
    ''' the channel, then writes the setup block and refreshes.
    ''' </summary>
    Private Sub AirComboSelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Not setupFlag Then
            If frmGlobal.engineData.airTempSensorType <> airCombo.SelectedIndex Then
                frmGlobal.engineData.airTempSensorType = CByte(airCombo.SelectedIndex)
                frmGlobal.checkForDisabledSensors()
                frmGlobal.pickThermistorResistance(frmGlobal.engineData.airTempSensorType, 0)
                frmGlobal.ComputeTemperatureArray(frmGlobal.engineData.airTempSensorType, 0)
                frmEthernet.WriteTemperatureArray(0)
                frmEthernet.WriteSetupBlock()
            End If
            UpdateAir()
            frmGlobal.updateAllFormsWithTempUnits()
        End If
    End Sub

    ''' <summary>
    ''' Water version of the channel handler, using temperature table slot 1.
    ''' </summary>
    Private Sub WaterChannelComboSelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Not setupFlag Then
            If frmGlobal.engineData.waterTempSensorChannel <> waterChannelCombo.SelectedIndex Then
                frmGlobal.engineData.waterTempSensorChannel = CByte(waterChannelCombo.SelectedIndex)
                frmGlobal.checkForDisabledSensors()
                If frmGlobal.engineData.waterTempSensorChannel = 1 Then
                    frmGlobal.pickThermistorResistance(frmGlobal.engineData.waterTempSensorType, 1)
                    frmGlobal.ComputeTemperatureArray(frmGlobal.engineData.waterTempSensorType, 1)
                    frmEthernet.WriteTemperatureArray(1)
                End If
                frmEthernet.WriteSetupBlock()
            End If
            updateWater()
            frmGlobal.updateAllFormsWithTempUnits()
        End If
    End Sub
    ''' <summary>
    ''' Water version of the type handler: a change rebuilds and sends table slot 1 before the setup
    ''' block.
    ''' </summary>
    Private Sub WaterComboSelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Not setupFlag Then
            If frmGlobal.engineData.waterTempSensorType <> waterCombo.SelectedIndex Then
                frmGlobal.engineData.waterTempSensorType = CByte(waterCombo.SelectedIndex)
                frmGlobal.checkForDisabledSensors()
                frmGlobal.pickThermistorResistance(frmGlobal.engineData.waterTempSensorType, 1)
                frmGlobal.ComputeTemperatureArray(frmGlobal.engineData.waterTempSensorType, 1)
                frmEthernet.WriteTemperatureArray(1)
                frmEthernet.WriteSetupBlock()
            End If
            updateWater()
            frmGlobal.updateAllFormsWithTempUnits()
        End If
    End Sub

    ''' <summary>
    ''' Channels 6 and 8 are refused when the first or second user thermistor input is enabled, and
    ''' the channel falls back to 0. Example: choosing 6 with user1TempEnable above 0 shows the
    ''' message, stores 0 and writes it. UpdateBaro then moves the combo back to entry 0, which runs
    ''' this handler again with nothing to write.
    ''' </summary>
    Private Sub BaroChannelComboSelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

        If Not setupFlag Then
            Dim baroChannel As Integer = baroCombo(0).SelectedIndex
            If frmGlobal.engineData.barometerChannel <> baroChannel Then
                If frmGlobal.engineData.user1TempEnable > 0 And baroChannel = 6 Then
                    frmMain.myMsgBox("This channel is configured as a thermistor input!" & vbCrLf & "See - Setup User Data", myMsgBoxType.Ok)
                    baroChannel = 0
                End If
                If frmGlobal.engineData.user2TempEnable > 0 And baroChannel = 8 Then
                    frmMain.myMsgBox("This channel is configured as a thermistor input!" & vbCrLf & "See - Setup User Data", myMsgBoxType.Ok)
                    baroChannel = 0
                End If

                frmGlobal.engineData.barometerChannel = CByte(baroChannel)
                frmGlobal.checkForDisabledSensors()

                frmEthernet.WriteSetupBlock()

            End If
            UpdateBaro()

        End If
    End Sub
    ''' <summary>
    ''' A changed type is stored, checked with checkForDisabledSensors, and passed to
    ''' pickMapCalValues for slot 1 (barometer) before the single WriteSetupBlock.
    ''' </summary>
    Private Sub BaroTypeComboSelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

        If Not setupFlag Then
            If frmGlobal.engineData.barometerType <> baroCombo(1).SelectedIndex Then
                frmGlobal.engineData.barometerType = CByte(baroCombo(1).SelectedIndex)
                frmGlobal.checkForDisabledSensors()
                frmGlobal.pickMapCalValues(frmGlobal.engineData.barometerType, 1)
                frmEthernet.WriteSetupBlock()
            End If
            UpdateBaro()

        End If
    End Sub
    Private Sub BaroButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        frmSensor3.ShowDialog(Me)
    End Sub


    ''' <summary>
    ''' ShowFlag is True for lambdaSensorType 0, which shows the 0 V and 5 V rows and hides the
    ''' lambda 1.00 voltage row. Other types do the reverse. Channel 0 hides every row, the filter
    ''' and the out-of-range value. All boxes are filled even while hidden.
    ''' </summary>
    Public Sub updateLambda()

        Dim ShowFlag As Boolean
        If frmGlobal.engineData.lambdaSensorType = 0 Then
            ShowFlag = True
        Else
            ShowFlag = False
        End If
        If frmGlobal.engineData.lambda1SensorChannel > 0 Then
            Me.lambdaText(0).Visible = ShowFlag
            Me.lambdaLabel(0).Visible = ShowFlag
            Me.lambdaText(1).Visible = ShowFlag
            Me.lambdaLabel(1).Visible = ShowFlag
            Me.lambdaText(2).Visible = Not ShowFlag
            Me.lambdaLabel(2).Visible = Not ShowFlag
            Me.lambdaLabel(3).Visible = True
            Me.lambdaText(3).Visible = True
            Me.lambdaLabel(4).Visible = True
            Me.lambdaText(4).Visible = True

            Me.filterCombo(5).Visible = True
            Me.filterLabel(5).Visible = True
            Me.outOfRangeLabel(5).Visible = True
            Me.outOfRangeText(5).Visible = True

        Else

            Me.lambdaLabel(0).Visible = False
            Me.lambdaText(0).Visible = False
            Me.lambdaLabel(1).Visible = False
            Me.lambdaText(1).Visible = False
            Me.lambdaLabel(2).Visible = False
            Me.lambdaText(2).Visible = False
            Me.lambdaLabel(3).Visible = False
            Me.lambdaText(3).Visible = False
            Me.lambdaLabel(4).Visible = False
            Me.lambdaText(4).Visible = False

            Me.filterCombo(5).Visible = False
            Me.filterLabel(5).Visible = False
            Me.outOfRangeLabel(5).Visible = False
            Me.outOfRangeText(5).Visible = False

        End If
        With lambdaText(0)
            .myMinValue = 0
            .myMaxValue = 10
            .myFormat = "F2"
            ' The 0 V and 5 V points use the False form of EcuUnitsToLambda, the same flag
            ' lambdaTextBoxLostFocus passes to LambdaToEcuUnits.
            .myValue = frmGlobal.EcuUnitsToLambda(CShort(frmGlobal.engineData.lambda1Cal_0V), False)
            .Text = Me.lambdaText(0).myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        With lambdaText(1)
            .myMinValue = 0
            .myMaxValue = 10
            .myFormat = "F2"
            .myValue = frmGlobal.EcuUnitsToLambda(CShort(frmGlobal.engineData.lambda1Cal_5V), False)
            .Text = Me.lambdaText(1).myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        With lambdaText(2)
            .myMinValue = 0
            .myMaxValue = 5
            .myFormat = "F2"
            .myValue = frmGlobal.EcuUnitsToVolts(CShort(frmGlobal.engineData.lambda1Cal_1_Lambda_Volt))
            .Text = Me.lambdaText(2).myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        With lambdaText(3)
            .myMinValue = 0
            .myMaxValue = 5
            .myFormat = "F2"
            .myValue = frmGlobal.EcuUnitsToVolts(frmGlobal.engineData.lambda1LowerBounds)
            .Text = Me.lambdaText(3).myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        With lambdaText(4)
            .myMinValue = 0
            .myMaxValue = 5
            .myFormat = "F2"
            .myValue = frmGlobal.EcuUnitsToVolts(frmGlobal.engineData.lambda1UpperBounds)
            .Text = Me.lambdaText(4).myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With
        With outOfRangeText(5)

            .myValue = frmGlobal.EcuUnitsToLambda(frmGlobal.engineData.lambda1SensorOutOfRangeValue, True)
            .myMinValue = 0
            .myMaxValue = 100
            .myFormat = "F2"
            .Text = outOfRangeText(5).myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        ' The combos are set last. After setup, a changed index calls the channel or type handler,
        ' which finds engineData equal and writes nothing.
        lambdaSensorCombo.SelectedIndex = CInt(frmGlobal.engineData.lambdaSensorType)
        lambdaChannelCombo.SelectedIndex = CInt(frmGlobal.engineData.lambda1SensorChannel)

        ' An open frmLambda reloads its values, and an open frmSetup rebuilds its fuel enables,
        ' after each refresh.
        If frmLambda.Visible Then
            frmLambda.updateValues()
        End If
        If frmSetup.Visible Then
            frmSetup.setupFuelEnables()
        End If


    End Sub


    ''' <summary>
    ''' Sensor 2 counterpart of updateLambda, reading lambda2SensorChannel and the lambda2 fields.
    ''' It follows the same lambdaSensorType as sensor 1, since the two share one type combo.
    ''' </summary>
    Public Sub updateOtherLambda()

        Dim ShowFlag As Boolean
        If frmGlobal.engineData.lambdaSensorType = 0 Then
            ShowFlag = True
        Else
            ShowFlag = False
        End If
        If frmGlobal.engineData.lambda2SensorChannel > 0 Then
            Me.otherlambdaText(0).Visible = ShowFlag
            Me.otherlambdaLabel(0).Visible = ShowFlag
            Me.otherlambdaText(1).Visible = ShowFlag
            Me.otherlambdaLabel(1).Visible = ShowFlag
            Me.otherlambdaText(2).Visible = Not ShowFlag
            Me.otherlambdaLabel(2).Visible = Not ShowFlag
            Me.otherlambdaLabel(3).Visible = True
            Me.otherlambdaText(3).Visible = True
            Me.otherlambdaLabel(4).Visible = True
            Me.otherlambdaText(4).Visible = True

            Me.filterCombo(6).Visible = True
            Me.filterLabel(6).Visible = True
            Me.outOfRangeLabel(6).Visible = True
            Me.outOfRangeText(6).Visible = True

        Else

            Me.otherlambdaLabel(0).Visible = False
            Me.otherlambdaText(0).Visible = False
            Me.otherlambdaLabel(1).Visible = False
            Me.otherlambdaText(1).Visible = False
            Me.otherlambdaLabel(2).Visible = False
            Me.otherlambdaText(2).Visible = False
            Me.otherlambdaLabel(3).Visible = False
            Me.otherlambdaText(3).Visible = False
            Me.otherlambdaLabel(4).Visible = False
            Me.otherlambdaText(4).Visible = False

            Me.filterCombo(6).Visible = False
            Me.filterLabel(6).Visible = False
            Me.outOfRangeLabel(6).Visible = False
            Me.outOfRangeText(6).Visible = False

        End If

        With otherlambdaText(0)
            .myMinValue = 0
            .myMaxValue = 10
            .myFormat = "F2"
            .myValue = frmGlobal.EcuUnitsToLambda(CShort(frmGlobal.engineData.lambda2Cal_0V), False)
            .Text = Me.otherlambdaText(0).myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        With otherlambdaText(1)
            .myMinValue = 0
            .myMaxValue = 10
            .myFormat = "F2"
            .myValue = frmGlobal.EcuUnitsToLambda(CShort(frmGlobal.engineData.lambda2Cal_5V), False)
            .Text = Me.otherlambdaText(1).myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        With otherlambdaText(2)
            .myMinValue = 0
            .myMaxValue = 5
            .myFormat = "F2"
            .myValue = frmGlobal.EcuUnitsToVolts(CShort(frmGlobal.engineData.lambda2Cal_1_Lambda_Volt))
            .Text = Me.otherlambdaText(2).myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        With otherlambdaText(3)
            .myMinValue = 0
            .myMaxValue = 5
            .myFormat = "F2"
            .myValue = frmGlobal.EcuUnitsToVolts(frmGlobal.engineData.lambda2LowerBounds)
            .Text = Me.otherlambdaText(3).myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        With otherlambdaText(4)
            .myMinValue = 0
            .myMaxValue = 5
            .myFormat = "F2"
            .myValue = frmGlobal.EcuUnitsToVolts(frmGlobal.engineData.lambda2UpperBounds)
            .Text = Me.otherlambdaText(4).myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With
        With outOfRangeText(6)

            .myValue = frmGlobal.EcuUnitsToLambda(frmGlobal.engineData.lambda2SensorOutOfRangeValue, True)
            .myMinValue = 0
            .myMaxValue = 100
            .myFormat = "F2"
            .Text = outOfRangeText(6).myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With


        otherlambdaChannelCombo.SelectedIndex = CInt(frmGlobal.engineData.lambda2SensorChannel)

        If frmLambda.Visible Then
            frmLambda.updateValues()
        End If
        If frmSetup.Visible Then
            frmSetup.setupFuelEnables()
        End If

    End Sub
    ''' <summary>
    ''' Rows 0 and 1 convert the entered lambda with LambdaToEcuUnits(False). Rows 2 to 4 convert
    ''' volts with a 5 V span. Each changed value is stored, and WriteLambda sends it rather than
    ''' WriteSetupBlock. The section is not redrawn afterwards, so the box keeps the text as typed.
    ''' </summary>
    Private Sub lambdaTextBoxLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)

        If Not setupFlag Then
            Dim mText As MyTextBox = CType(sender, MyTextBox)
            Dim index As Integer = CInt(mText.Tag)
            Dim value As Single = CSng(Me.lambdaText(index).SingleValue)
            Dim temp As Short = CShort(value)

            Select Case index

                Case 0
                    temp = frmGlobal.LambdaToEcuUnits(value, False)
                    If temp <> frmGlobal.engineData.lambda1Cal_0V Then
                        frmGlobal.engineData.lambda1Cal_0V = CUShort(temp)
                        frmEthernet.WriteLambda()
                    End If
                Case 1
                    temp = frmGlobal.LambdaToEcuUnits(value, False)
                    If temp <> frmGlobal.engineData.lambda1Cal_5V Then
                        frmGlobal.engineData.lambda1Cal_5V = CUShort(temp)
                        frmEthernet.WriteLambda()
                    End If
                Case 2
                    temp = CShort(frmGlobal.VoltsToEcuUnits(value, 5.0!))
                    If temp <> frmGlobal.engineData.lambda1Cal_1_Lambda_Volt Then
                        frmGlobal.engineData.lambda1Cal_1_Lambda_Volt = CUShort(temp)
                        frmEthernet.WriteLambda()
                    End If
                Case 3
                    temp = CShort(frmGlobal.VoltsToEcuUnits(value, 5.0!))
                    If temp <> frmGlobal.engineData.lambda1LowerBounds Then
                        frmGlobal.engineData.lambda1LowerBounds = temp
                        frmEthernet.WriteLambda()
                    End If
                Case 4
                    temp = CShort(frmGlobal.VoltsToEcuUnits(value, 5.0!))
                    If temp <> frmGlobal.engineData.lambda1UpperBounds Then
                        frmGlobal.engineData.lambda1UpperBounds = temp
                        frmEthernet.WriteLambda()
                    End If
                Case Else
                    MsgBox("frmLambda unknown case: " & CStr(index))
            End Select
        End If
    End Sub

    ''' <summary>
    ''' lambdaSensorType drives row visibility in both sensor frames, so a change runs the full
    ''' UpdateValues instead of one section's refresh, then broadcasts the lambda units.
    ''' </summary>
    Private Sub LambdaSensorComboSelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Not setupFlag Then

            If frmGlobal.engineData.lambdaSensorType <> lambdaSensorCombo.SelectedIndex Then
                frmGlobal.engineData.lambdaSensorType = CByte(lambdaSensorCombo.SelectedIndex)
                frmEthernet.WriteSetupBlock()
                UpdateValues()
                frmGlobal.updateAllFormsWithLambdaUnits()
            End If

        End If
    End Sub

    ''' <summary>
    ''' Channels 5 and 7 are refused when the first or second user thermistor input is enabled, and
    ''' the channel falls back to 0. Storing channel 0 also sets lambdaEnable to 0 before the write.
    ''' The full refresh follows because channel visibility and frmSetup enables depend on it.
    ''' </summary>
    Private Sub LambdaChannelComboSelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

        If Not setupFlag Then

            Dim lambdaChannel As Integer = lambdaChannelCombo.SelectedIndex

            If frmGlobal.engineData.lambda1SensorChannel <> lambdaChannel Then
                If frmGlobal.engineData.user1TempEnable > 0 And lambdaChannel = 5 Then
                    frmMain.myMsgBox("This channel is configured as a thermistor input!" & vbCrLf & "See - Setup User Data", myMsgBoxType.Ok)
                    lambdaChannel = 0
                End If
                If frmGlobal.engineData.user2TempEnable > 0 And lambdaChannel = 7 Then
                    frmMain.myMsgBox("This channel is configured as a thermistor input!" & vbCrLf & "See - Setup User Data", myMsgBoxType.Ok)
                    lambdaChannel = 0
                End If
                frmGlobal.engineData.lambda1SensorChannel = CByte(lambdaChannel)
                If frmGlobal.engineData.lambda1SensorChannel = 0 Then
                    frmGlobal.engineData.lambdaEnable = 0
                End If
                frmEthernet.WriteSetupBlock()
                UpdateValues()
                frmGlobal.updateAllFormsWithLambdaUnits()
            End If

        End If
    End Sub
    ''' <summary>
    ''' Same thermistor checks as sensor 1 (channels 5 and 7), but choosing channel 0 here leaves
    ''' lambdaEnable unchanged.
    ''' </summary>
    Private Sub otherLambdaChannelComboSelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

        If Not setupFlag Then
            Dim lambdaChannel As Integer = otherlambdaChannelCombo.SelectedIndex
            If frmGlobal.engineData.lambda2SensorChannel <> lambdaChannel Then
                If frmGlobal.engineData.user1TempEnable > 0 And lambdaChannel = 5 Then
                    frmMain.myMsgBox("This channel is configured as a thermistor input!" & vbCrLf & "See - Setup User Data", myMsgBoxType.Ok)
                    lambdaChannel = 0
                End If
                If frmGlobal.engineData.user2TempEnable > 0 And lambdaChannel = 7 Then
                    frmMain.myMsgBox("This channel is configured as a thermistor input!" & vbCrLf & "See - Setup User Data", myMsgBoxType.Ok)
                    lambdaChannel = 0
                End If
                frmGlobal.engineData.lambda2SensorChannel = CByte(lambdaChannel)
                frmEthernet.WriteSetupBlock()
                UpdateValues()
                frmGlobal.updateAllFormsWithLambdaUnits()
            End If

        End If
    End Sub
    ''' <summary>
    ''' Sensor 2 version of lambdaTextBoxLostFocus, storing into the lambda2 fields and sending with
    ''' WriteLambda.
    ''' </summary>
    Private Sub otherLambdaTextBoxLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not setupFlag Then
            Dim mText As MyTextBox = CType(sender, MyTextBox)
            Dim index As Integer = CInt(mText.Tag)
            Dim value As Single = CSng(Me.otherlambdaText(index).SingleValue)
            Dim temp As Short = CShort(value)

            Select Case index
                Case 0
                    temp = frmGlobal.LambdaToEcuUnits(value, False)
                    If temp <> frmGlobal.engineData.lambda2Cal_0V Then
                        frmGlobal.engineData.lambda2Cal_0V = CUShort(temp)
                        frmEthernet.WriteLambda()
                    End If
                Case 1
                    temp = frmGlobal.LambdaToEcuUnits(value, False)
                    If temp <> frmGlobal.engineData.lambda2Cal_5V Then
                        frmGlobal.engineData.lambda2Cal_5V = CUShort(temp)
                        frmEthernet.WriteLambda()
                    End If
                Case 2
                    temp = CShort(frmGlobal.VoltsToEcuUnits(value, 5.0!))
                    If temp <> frmGlobal.engineData.lambda2Cal_1_Lambda_Volt Then
                        frmGlobal.engineData.lambda2Cal_1_Lambda_Volt = CUShort(temp)
                        frmEthernet.WriteLambda()
                    End If
                Case 3
                    temp = CShort(frmGlobal.VoltsToEcuUnits(value, 5.0!))
                    If temp <> frmGlobal.engineData.lambda2LowerBounds Then
                        frmGlobal.engineData.lambda2LowerBounds = temp
                        frmEthernet.WriteLambda()
                    End If
                Case 4
                    temp = CShort(frmGlobal.VoltsToEcuUnits(value, 5.0!))
                    If temp <> frmGlobal.engineData.lambda2UpperBounds Then
                        frmGlobal.engineData.lambda2UpperBounds = temp
                        frmEthernet.WriteLambda()
                    End If
                Case Else
                    MsgBox("frmLambda unknown case: " & CStr(index))
            End Select
        End If

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        frmGlobal.pickThermistorResistance(CByte(2), 0)
        frmGlobal.ComputeTemperatureArray(CByte(2), 0)
        frmEthernet.WriteTemperatureArray(0)

        frmGlobal.pickThermistorResistance(CByte(7), 1)
        frmGlobal.ComputeTemperatureArray(CByte(7), 1)
        frmEthernet.WriteTemperatureArray(1)

        frmGlobal.pickThermistorResistance(CByte(10), 2)
        frmGlobal.ComputeTemperatureArray(CByte(10), 2)
        frmEthernet.WriteTemperatureArray(2)

        frmGlobal.pickThermistorResistance(CByte(4), 3)
        frmGlobal.ComputeTemperatureArray(CByte(4), 3)
        frmEthernet.WriteTemperatureArray(3)
    End Sub

    ''' <summary>
    ''' Rebuilds the four thermistor tables in slot order: 0 air, 1 water, 2 first user sensor, 3
    ''' second user sensor. A table is sent only when ComputeTemperatureArray succeeds. On failure
    ''' that sensor type is reset to 0 and counted. The result is True only when all four succeed;
    ''' otherwise one critical message is shown and False is returned.
    ''' </summary>
    Public Function updateTemperatureArrays() As Boolean
        Dim errorCount As Byte = 0
        Dim retCode As Boolean
        frmGlobal.pickThermistorResistance(frmGlobal.engineData.airTempSensorType, 0)
        retCode = frmGlobal.ComputeTemperatureArray(frmGlobal.engineData.airTempSensorType, 0)
        If retCode Then
            frmEthernet.WriteTemperatureArray(0)
        Else
            frmGlobal.engineData.airTempSensorType = 0
            errorCount += CByte(1)
        End If

        frmGlobal.pickThermistorResistance(frmGlobal.engineData.waterTempSensorType, 1)
        retCode = frmGlobal.ComputeTemperatureArray(frmGlobal.engineData.waterTempSensorType, 1)
        If retCode Then
            frmEthernet.WriteTemperatureArray(1)
        Else
            frmGlobal.engineData.waterTempSensorType = 0
            errorCount += CByte(1)
        End If

        frmGlobal.pickThermistorResistance(frmGlobal.engineData.user1TempSensorType, 2)
        retCode = frmGlobal.ComputeTemperatureArray(frmGlobal.engineData.user1TempSensorType, 2)
        If retCode Then
            frmEthernet.WriteTemperatureArray(2)
        Else
            frmGlobal.engineData.user1TempSensorType = 0
            errorCount += CByte(1)
        End If

        frmGlobal.pickThermistorResistance(frmGlobal.engineData.user2TempSensorType, 3)
        retCode = frmGlobal.ComputeTemperatureArray(frmGlobal.engineData.user2TempSensorType, 3)
        If retCode Then
            frmEthernet.WriteTemperatureArray(3)
        Else
            frmGlobal.engineData.user2TempSensorType = 0
            errorCount += CByte(1)
        End If

        If errorCount = 0 Then
            retCode = True
        Else
            retCode = False
            frmMain.myMsgBox("An Error occured with one or more Temperature Calibration(s). Please check your sensor settings.", myMsgBoxType.Critical)
        End If
        Return retCode
    End Function

    ''' <summary>
    ''' Ratios are stored times 100 and rounded, so 14.7 becomes 1470. The box range of 0 to 20
    ''' keeps the result at or below 2000. A change is written and broadcast to the forms that show
    ''' lambda.
    ''' </summary>
    Private Sub unitTextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim mText As MyTextBox = CType(sender, MyTextBox)
        Dim index As Integer = CInt(mText.Tag)
        Dim ecuUnits As Short = CShort(mText.SingleValue * 100)
        If index = 0 Then
            If frmGlobal.engineData.lambdaPrimaryStochRatio <> ecuUnits Then
                frmGlobal.engineData.lambdaPrimaryStochRatio = CUShort(ecuUnits)
                frmEthernet.WriteSetupBlock()
                frmGlobal.updateAllFormsWithLambdaUnits()
            End If
        Else
            If frmGlobal.engineData.lambdaSecondaryStochRatio <> ecuUnits Then
                frmGlobal.engineData.lambdaSecondaryStochRatio = CUShort(ecuUnits)
                frmEthernet.WriteSetupBlock()
                frmGlobal.updateAllFormsWithLambdaUnits()
            End If
        End If

    End Sub
    ''' <summary>
    ''' A new MAF type is stored and frmGlobal.initMaf runs before WriteMaf, so whatever initMaf
    ''' sets goes out with it. updateMaf then refreshes visibility, including the Calibrate button.
    ''' </summary>
    Private Sub mafTypeComboSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not setupFlag Then
            If frmGlobal.engineData.mafSensorType <> mafTypeCombo.SelectedIndex Then
                frmGlobal.engineData.mafSensorType = CByte(mafTypeCombo.SelectedIndex)
                frmGlobal.initMaf()
                frmEthernet.WriteMaf()
            End If
            updateMaf()
        End If
    End Sub
    ''' <summary>
    ''' A new MAF channel is stored and sent with WriteMaf. updateMaf then switches the limit rows
    ''' between Hz and volts.
    ''' </summary>
    Private Sub mafChannelComboSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not setupFlag Then
            If frmGlobal.engineData.mafSensorChannel <> mafChannelCombo.SelectedIndex Then
                frmGlobal.engineData.mafSensorChannel = CByte(mafChannelCombo.SelectedIndex)
                frmEthernet.WriteMaf()
            End If
            updateMaf()
        End If
    End Sub

    ''' <summary>
    ''' Frequency channels store the entry times 2 (1500 Hz becomes 3000). Voltage channels use
    ''' VoltsToEcuUnits with a 5 V span. The rounded value is written with WriteMaf only when it
    ''' differs from the stored bound.
    ''' </summary>
    Private Sub mafTextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not setupFlag Then
            Dim mText As MyTextBox = CType(sender, MyTextBox)
            Dim index As Integer = CInt(mText.Tag)
            Dim value As Single = CSng(Me.mafText(index).SingleValue)
            Dim temp As Short
            If frmGlobal.engineData.mafSensorChannel >= frmGlobal.MAF_CHANNEL_DIGITAL_1 Then
                temp = CShort(value * 2)
            Else
                temp = CShort(frmGlobal.VoltsToEcuUnits(value, 5.0!))
            End If

            Select Case index
                Case 0

                    If temp <> frmGlobal.engineData.mafLowerBounds Then
                        frmGlobal.engineData.mafLowerBounds = CUShort(temp)
                        frmEthernet.WriteMaf()
                    End If
                Case 1
                    If temp <> frmGlobal.engineData.mafUpperBounds Then
                        frmGlobal.engineData.mafUpperBounds = CUShort(temp)
                        frmEthernet.WriteMaf()
                    End If

                Case Else
                    MsgBox("frmSensor unknown case: " & CStr(index))
            End Select
        End If
    End Sub
    ''' <summary>
    ''' Opens frmSensor2 modally, then reloads the MAF section from engineData.
    ''' </summary>
    Private Sub mafButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        frmSensor2.ShowDialog(Me)
        updateMaf()
    End Sub

    ''' <summary>
    ''' Creates eight unparented out-of-range label and box pairs, one per sensor, using the
    ''' filterCombo index mapping. The Tag carries the index that outOfRangeText_LostFocus switches
    ''' on.
    ''' </summary>
    Private Sub setupOutOfRange()

        For i As Integer = 0 To UBound(outOfRangeLabel)
            outOfRangeLabel(i) = New Label
            With outOfRangeLabel(i)
                .AutoSize = True
            End With

            outOfRangeText(i) = New MyTextBox
            With outOfRangeText(i)
                .Width = 60
                .TextAlign = HorizontalAlignment.Center
                .Tag = i
                AddHandler .LostFocus, AddressOf outOfRangeText_LostFocus
            End With

        Next i

    End Sub

    ''' <summary>
    ''' Each case converts the entry with the counterpart of the conversion its Update method uses
    ''' for display: temperature for 0 and 1, pressure for 2 and 4, percent for 3, lambda with True
    ''' for 5 and 6, and times 50 for 7. A changed value is written with WriteSetupBlock, then the
    ''' section redraws and shows the stored, rounded value.
    ''' </summary>
    Private Sub outOfRangeText_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not setupFlag Then

            Dim value As Single
            Dim ecuunits As Short

            Select Case CInt(CType(sender, MyTextBox).Tag)
                Case 0
                    value = CSng(outOfRangeText(0).SingleValue)
                    ecuunits = frmGlobal.TemperatureToEcuUnits(value)
                    If ecuunits <> frmGlobal.engineData.airTempSensorOutOfRangeValue Then
                        frmGlobal.engineData.airTempSensorOutOfRangeValue = ecuunits
                        frmEthernet.WriteSetupBlock()
                        UpdateAir()
                    End If
                Case 1
                    value = CSng(outOfRangeText(1).SingleValue)
                    ecuunits = frmGlobal.TemperatureToEcuUnits(value)
                    If ecuunits <> frmGlobal.engineData.waterTempSensorOutOfRangeValue Then
                        frmGlobal.engineData.waterTempSensorOutOfRangeValue = ecuunits
                        frmEthernet.WriteSetupBlock()
                        updateWater()
                    End If
                Case 2
                    value = CSng(outOfRangeText(2).SingleValue)
                    ecuunits = frmGlobal.PressureToEcuUnits(value)
                    If ecuunits <> frmGlobal.engineData.mapSensorOutOfRangeValue Then
                        frmGlobal.engineData.mapSensorOutOfRangeValue = ecuunits
                        frmEthernet.WriteSetupBlock()
                        UpdateMap()
                    End If
                Case 3
                    value = CSng(outOfRangeText(3).SingleValue)
                    ecuunits = frmGlobal.PercentToEcuUnits(value)
                    If ecuunits <> frmGlobal.engineData.tpsSensorOutOfRangeValue Then
                        frmGlobal.engineData.tpsSensorOutOfRangeValue = ecuunits
                        frmEthernet.WriteSetupBlock()
                        UpdateTps()
                    End If
                Case 4
                    value = CSng(outOfRangeText(4).SingleValue)
                    ecuunits = frmGlobal.PressureToEcuUnits(value)
                    If ecuunits <> frmGlobal.engineData.barometerSensorOutOfRangeValue Then
                        frmGlobal.engineData.barometerSensorOutOfRangeValue = ecuunits
                        frmEthernet.WriteSetupBlock()
                        UpdateBaro()
                    End If
                Case 5
                    value = CSng(outOfRangeText(5).SingleValue)
                    ecuunits = frmGlobal.LambdaToEcuUnits(value, True)
                    If ecuunits <> frmGlobal.engineData.lambda1SensorOutOfRangeValue Then
                        frmGlobal.engineData.lambda1SensorOutOfRangeValue = ecuunits
                        frmEthernet.WriteSetupBlock()
                        updateLambda()
                    End If
                Case 6
                    value = CSng(outOfRangeText(6).SingleValue)
                    ecuunits = frmGlobal.LambdaToEcuUnits(value, True)
                    If ecuunits <> frmGlobal.engineData.lambda2SensorOutOfRangeValue Then
                        frmGlobal.engineData.lambda2SensorOutOfRangeValue = ecuunits
                        frmEthernet.WriteSetupBlock()
                        updateOtherLambda()
                    End If
                Case 7
                    value = CSng(outOfRangeText(7).SingleValue)
                    ' MAF out-of-range flow is stored at 50 counts per gram per second, the
                    ' inverse of the divide by 50 in updateMaf. An entry of 12.5 stores 625.
                    ecuunits = CShort(value * 50)
                    If ecuunits <> frmGlobal.engineData.mafSensorOutOfRangeValue Then
                        frmGlobal.engineData.mafSensorOutOfRangeValue = ecuunits
                        frmEthernet.WriteSetupBlock()
                        updateMaf()
                    End If
                Case Else
                    MsgBox("unknown case")
            End Select
        End If
    End Sub

End Class
