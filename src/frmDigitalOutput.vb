''' <summary>
''' Window for assigning a function to each of ten digital outputs. It also sets the two switching
''' points for outputs driven by a sensor value, picks the two shared PWM frequencies, and toggles a
''' per-output light-bulb test and a global over-current override. The constructor builds every
''' control in code through SetupFrame while setupFlag is True. SetupWindow then restores the saved
''' position, fills the controls from engineData through UpdateForm and UpdateLimits, and only after
''' that clears setupFlag so the edit handlers start storing. Controls find their data slot through
''' their Tag: combos, check boxes and buttons hold the output number 0 to 9, and the twenty point
''' text boxes hold 2 × output and 2 × output + 1.
''' </summary>
Public Class frmDigitalOutput
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Slot in saveWindow that holds this window's saved position and state. The same value, 14, is
    ''' written to windowWithFocus on activation.
    ''' </summary>
    Dim windowNumber As Integer
    ''' <summary>
    ''' While True, SelectedIndexChanged returns at once, so a selection made from code is not taken
    ''' as a user edit.
    ''' </summary>
    Dim updateFormFlag As Boolean
    ''' <summary>
    ''' True from construction until the end of SetupWindow. The light-test, text box, type combo,
    ''' frequency combo and override handlers skip all writes while it is set.
    ''' </summary>
    Dim setupFlag As Boolean
    ''' <summary>
    ''' One group box per output, indexed 0 to 9. Each holds that output's type combo, two point
    ''' boxes with labels, a Setup button, info and unit labels, and a light-test check box.
    ''' </summary>
    Dim Frame(9) As MyFrameBox
    Dim Combo(9) As MyComboBox
    ''' <summary>
    ''' Two boxes per output: entries 2n and 2n+1 are Point 1 and Point 2 of output n, and each
    ''' box's Tag is its own array index.
    ''' </summary>
    Dim TextBox1(19) As MyTextBox
    Dim Label1(19) As Label
    Dim pwmButton(9) As Button
    ''' <summary>
    ''' Frames for the shared PWM frequencies A and B, placed in the free outer columns of the third
    ''' row.
    ''' </summary>
    Dim freqFrame(1) As MyFrameBox
    Dim freqCombo(1) As MyComboBox
    Dim freqLabel(1) As Label
    Dim infoLabel(9) As Label
    Dim unitLabel(9) As Label
    Dim lightCheckBox(9) As CheckBox
    Dim overRideCheckBox As CheckBox

    Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        setupFlag = True
        ' setupFlag is already True, so nothing raised while the controls are built and filled is
        ' written back.
        SetupFrame()

        windowNumber = 14
        Me.Text = "Digital Outputs for On/Off Control"

        Me.Font = New System.Drawing.Font("Arial", fontSize8, System.Drawing.FontStyle.Regular)


    End Sub

    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated

        windowWithFocus = 14

    End Sub

    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate

        windowWithFocus = 0

    End Sub


    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing

        ' Only a user close marks the window as not open; other close reasons leave the saved open
        ' flag unchanged.
        If e.CloseReason = CloseReason.UserClosing Then
            saveWindow(windowNumber).open = False
        End If

        ' The window state is saved on every close, whatever the reason.
        saveWindow(windowNumber).windowState = Me.WindowState

        ' When overrideDisposeFlag is set, the close is cancelled and the form is only hidden, so
        ' this instance and its controls stay alive.
        If overrideDisposeFlag = True Then
            e.Cancel = True
            Me.Visible = False
        End If


    End Sub

    Public Sub SetupWindow()

        saveWindow(windowNumber).open = True

        ' The saved position applies only in the Normal state. The client area is set to a fixed
        ' 850 × 465 rather than the saved width and height.
        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
            Me.ClientSize = New System.Drawing.Point(850, 465)
        End If

        ' The saved state is applied after the bounds, which were set only if the form was Normal
        ' at that moment.
        Me.WindowState = saveWindow(windowNumber).windowState

        Me.Visible = True

        ' UpdateForm and UpdateLimits run while setupFlag is still True, so the values they put
        ' into controls cause no writes. Clearing the flag last turns the handlers on.
        UpdateForm()
        UpdateLimits()

        setupFlag = False

    End Sub

    Public Sub SaveFormPosition()

        ' Only Normal-state bounds are saved, so a minimized or maximized window does not
        ' overwrite the last normal position.
        If Me.WindowState = FormWindowState.Normal Then
            saveWindow(windowNumber).top = Me.Top
            saveWindow(windowNumber).left = Me.Left
            saveWindow(windowNumber).width = Me.Width
            saveWindow(windowNumber).height = Me.Height
        End If

    End Sub

    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ResizeEnd

        ' Saves the new bounds each time a move or resize finishes, then repaints.
        SaveFormPosition()
        Me.Refresh()

    End Sub


    ''' <summary>
    ''' Creates all controls and wires their handlers. Frames sit on a grid with a 210-pixel column
    ''' pitch and 131-pixel row pitch, 30 pixels lower to clear the override check box. Outputs 0–3
    ''' fill row one, 4–7 fill row two, and 8–9 take columns 1 and 2 of row three.
    ''' </summary>
    Private Sub SetupFrame()

        Dim ii, cnt As Integer
        Dim frameWidth As Single
        Dim frameHeight As Single
        Dim frameSpacingX As Single
        Dim frameSpacingY As Single
        Dim labelX As Single
        Dim labelY As Single
        Dim pixelAdjust As Integer

        labelX = 10
        labelY = 10
        frameWidth = 200
        frameHeight = 121
        frameSpacingX = frameWidth + 10
        frameSpacingY = frameHeight + 10
        pixelAdjust = 30

        'setup overcurrent checkbox
        overRideCheckBox = New System.Windows.Forms.CheckBox
        Me.Controls.Add(overRideCheckBox)
        overRideCheckBox.AutoSize = True
        overRideCheckBox.Text = "Disable Digital Output Over Current Protection"
        overRideCheckBox.Location = New System.Drawing.Point(10, 10)
        AddHandler overRideCheckBox.CheckedChanged, AddressOf overRideCheckBoxCheckedChanged


        For ii = 0 To 9

            Frame(ii) = New quateTra.MyFrameBox

            If ii < 4 Then
                Frame(ii).Location = New System.Drawing.Point(labelX + frameSpacingX * ii, labelY + pixelAdjust)
            ElseIf ii < 8 Then
                Frame(ii).Location = New System.Drawing.Point(labelX + frameSpacingX * (ii - 4), labelY + frameSpacingY + pixelAdjust)
            Else
                ' ii - 7 puts output 8 at x = 10 + 210 × 1 = 220 and output 9 at x = 430, both at
                ' y = 10 + 131 × 2 + 30 = 302. That leaves columns 0 and 3 of that row for the
                ' frequency frames.
                Frame(ii).Location = New System.Drawing.Point(labelX + frameSpacingX * (ii - 7), labelY + frameSpacingY * 2 + pixelAdjust)
            End If


            Frame(ii).Size = New System.Drawing.Point(frameWidth, frameHeight)
            Frame(ii).Text = "Digital Output #" & (ii + 1).ToString & " "
            Me.Controls.Add(Frame(ii))

            Combo(ii) = New MyComboBox
            Combo(ii).Location = New System.Drawing.Point(labelX, 2 * labelY)
            Combo(ii).Width = frameWidth - 2 * labelX
            Combo(ii).Font = New System.Drawing.Font("Arial", fontSize8, System.Drawing.FontStyle.Regular)
            ' The Tag holds the output number that SelectedIndexChanged uses to pick the
            ' engineData slot.
            Combo(ii).Tag = ii
            Combo(ii).MyFormatFlag = TextFormatFlags.HorizontalCenter

            ' loop and add output types
            For cnt = 0 To UBound(digitalOutputTypeArray)
                ' Items follow digitalOutputTypeArray in order, so a combo's SelectedIndex is used
                ' directly as the stored output type code.
                Combo(ii).Items.Add(digitalOutputTypeArray(cnt).ToString)
            Next
            Frame(ii).Controls.Add(Combo(ii))

        Next

        'setup pwm frequency frame
        For ii = 0 To UBound(freqFrame)

            freqFrame(ii) = New quateTra.MyFrameBox
            Me.Controls.Add(freqFrame(ii))

            freqLabel(ii) = New System.Windows.Forms.Label
            freqFrame(ii).Controls.Add(freqLabel(ii))
            freqLabel(ii).Location = New System.Drawing.Point(2 * labelX, 5 * labelY)
            freqLabel(ii).AutoSize = True

            freqCombo(ii) = New MyComboBox
            freqFrame(ii).Controls.Add(freqCombo(ii))
            freqCombo(ii).Items.Clear()
            freqCombo(ii).MyFormatFlag = TextFormatFlags.HorizontalCenter
            ' Tag 0 means frequency A and Tag 1 frequency B in freqComboSelectedIndexChanged.
            freqCombo(ii).Tag = ii

            For cnt = 0 To UBound(pwmFrequencyArray)
                ' Each entry shows the frequency with one decimal, so a value of 50 reads "50.0
                ' Hz". List order matches pwmFrequencyArray, so the selected index is what gets
                ' stored.
                freqCombo(ii).Items.Add(pwmFrequencyArray(cnt).ToString("F1") & " Hz")
            Next

            freqCombo(ii).Location = New System.Drawing.Point(labelX, 2 * labelY)
            freqCombo(ii).Width = frameWidth - 2 * labelX

        Next

        ' Frequency A goes to x = 10 and B to x = 10 + 210 × 3 = 640, the row-three slots outputs
        ' 8 and 9 leave free.
        freqFrame(0).Location = New System.Drawing.Point(labelX, labelY + frameSpacingY * 2 + pixelAdjust)
        freqFrame(1).Location = New System.Drawing.Point(labelX + frameSpacingX * 3, labelY + frameSpacingY * 2 + pixelAdjust)
        freqFrame(0).Size = New System.Drawing.Point(frameWidth, frameHeight)
        freqFrame(1).Size = New System.Drawing.Point(frameWidth, frameHeight)
        freqFrame(0).Text = "PWM Frequency A "
        freqFrame(1).Text = "PWM Frequency B "
        freqLabel(0).Text = "For Digital Outputs 1,2,5,6"
        freqLabel(1).Text = "For Digital Outputs 3,4,7,8"

        ' cnt counts outputs while ii steps through the text boxes two at a time, so each pass
        ' fills frame ii / 2.
        cnt = 0

        'setup point textboxes
        'pwm setup button
        For ii = 0 To UBound(TextBox1) Step 2
            TextBox1(ii) = New MyTextBox
            TextBox1(ii + 1) = New MyTextBox
            Label1(ii) = New Label
            Label1(ii + 1) = New Label
            Label1(ii).AutoSize = True
            Label1(ii + 1).AutoSize = True
            ' Point 1 box at x 10 and Point 2 box at x 130, both at y 70 within the frame. Each
            ' label sits 20 pixels above and 10 pixels to the right of its box.
            TextBox1(ii).Location = New System.Drawing.Point(1 * labelX, 7 * labelY)
            Label1(ii).Location = New System.Drawing.Point(2 * labelX, 5 * labelY)
            Label1(ii).Width = 6 * labelX
            TextBox1(ii).Width = 6 * labelX
            TextBox1(ii + 1).Location = New System.Drawing.Point(13 * labelX, 7 * labelY)
            Label1(ii + 1).Location = New System.Drawing.Point(14 * labelX, 5 * labelY)
            Label1(ii + 1).Width = 6 * labelX
            TextBox1(ii + 1).Width = 6 * labelX
            TextBox1(ii).TextAlign = HorizontalAlignment.Center
            TextBox1(ii + 1).TextAlign = HorizontalAlignment.Center
            TextBox1(ii).myFormat = "F0"
            TextBox1(ii + 1).myFormat = "F0"

            ' Each Tag is the box's own index. TextBoxLostFocus halves it with integer division to
            ' find the output, so box 7 belongs to output 3 (Digital Output #4).
            TextBox1(ii).Tag = ii
            TextBox1(ii + 1).Tag = ii + 1

            'pwm setup button
            pwmButton(cnt) = New Button
            pwmButton(cnt).Location = New System.Drawing.Point(5 * labelX, 6 * labelY)
            pwmButton(cnt).Text = "Setup"
            pwmButton(cnt).Tag = cnt

            Frame(cnt).Controls.Add(TextBox1(ii))
            Frame(cnt).Controls.Add(TextBox1(ii + 1))
            Frame(cnt).Controls.Add(Label1(ii))
            Frame(cnt).Controls.Add(Label1(ii + 1))
            Frame(cnt).Controls.Add(pwmButton(cnt))

            cnt += 1

        Next

        'setup combo boxes
        For ii = 0 To UBound(Combo)
            ' All type combos share one handler, which tells them apart by Tag.
            AddHandler Combo(ii).SelectedIndexChanged, AddressOf SelectedIndexChanged
        Next

        For ii = 0 To UBound(TextBox1)
            ' Point values are read back when a box loses focus, not on each keystroke.
            AddHandler TextBox1(ii).LostFocus, AddressOf TextBoxLostFocus
        Next

        For ii = 0 To UBound(pwmButton)
            AddHandler pwmButton(ii).Click, AddressOf pwmButtonClick
        Next

        For ii = 0 To UBound(freqCombo)
            AddHandler freqCombo(ii).SelectedIndexChanged, AddressOf freqComboSelectedIndexChanged
        Next

        For ii = 0 To UBound(infoLabel)

            infoLabel(ii) = New Label
            Frame(ii).Controls.Add(infoLabel(ii))
            infoLabel(ii).Text = ""
            infoLabel(ii).AutoSize = True
            infoLabel(ii).Font = New System.Drawing.Font("Arial", fontSize8, System.Drawing.FontStyle.Regular)
            ' Sits 8 pixels under the combo of the same frame.
            infoLabel(ii).Location = New System.Drawing.Point(10, Combo(ii).Bottom + 8)

        Next

        For ii = 0 To UBound(unitLabel)

            unitLabel(ii) = New Label
            ' No position is set here; UpdateForm centres each unit label once its text, and so
            ' its width, is known.
            Frame(ii).Controls.Add(unitLabel(ii))

            With unitLabel(ii)
                .Text = ""
                .AutoSize = True
                .Font = New System.Drawing.Font("Arial", fontSize8, System.Drawing.FontStyle.Regular)
            End With

        Next

        For ii = 0 To UBound(lightCheckBox)
            lightCheckBox(ii) = New CheckBox
            Frame(ii).Controls.Add(lightCheckBox(ii))
            With lightCheckBox(ii)
                lightCheckBox(ii).Text = "Enable Light Bulb Test"
                .AutoSize = True
                .Tag = ii
                ' Placed 10 pixels below the output's Point 1 box, which sits at y 70.
                .Location = New System.Drawing.Point(10, TextBox1(ii * 2).Bottom + 10)
                AddHandler lightCheckBox(ii).CheckedChanged, AddressOf lightCheckBoxCheckedChanged
            End With
        Next


    End Sub

    ''' <summary>
    ''' Stores the light-bulb test flag for the output in the check box Tag as 1 or 0. The digital
    ''' arrays are written only when the stored flag actually changes, so UpdateForm can set the box
    ''' during setup without a write.
    ''' </summary>
    Private Sub lightCheckBoxCheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim index As Integer
        Dim tempVal As Byte

        index = CType(sender, CheckBox).Tag

        If setupFlag = False Then 'only process if we are not setting up the form
            If lightCheckBox(index).Checked = True Then
                tempVal = 1
            Else
                tempVal = 0
            End If

            If engineData.digitalOutputTestLightFlag(index) <> tempVal Then
                engineData.digitalOutputTestLightFlag(index) = tempVal
                WriteDigitalArrays()
            End If
        End If


    End Sub

    ''' <summary>
    ''' Refills one output's type list and selects its stored type under updateFormFlag, so no write
    ''' happens. The frame is re-enabled first and setupFeatures runs last, so a frame the feature
    ''' set does not allow ends up disabled again.
    ''' </summary>
    Public Sub reBuildCombo(ByVal index As Integer)


        Dim ii As Integer

        Combo(index).Items.Clear()
        Frame(index).Enabled = True

        For ii = 0 To UBound(digitalOutputTypeArray)
            Combo(index).Items.Add(digitalOutputTypeArray(ii).ToString)
        Next

        updateFormFlag = True
        Combo(index).SelectedIndex = engineData.digitalOutputType(index)
        updateFormFlag = False


        setupFeatures()


    End Sub


    ''' <summary>
    ''' Loads every control from engineData. Per output it fills the type combo, shows or hides the
    ''' point controls by type, and converts both stored points to display units with a matching
    ''' format and unit label. It then sets the frequency selections, info texts, frame captions and
    ''' light-test boxes, and applies the feature mask last. It runs from SetupWindow and again
    ''' after each type change or rejected duplicate.
    ''' </summary>
    Public Sub UpdateForm()

        Dim index As Integer
        Dim ii As Integer
        Dim temp As String
        Dim tempByte As Byte
        Dim cnt, cnt1 As Integer

        For index = 0 To UBound(engineData.digitalOutputType)

            ' Codes above 200 cannot be chosen from the list. The frame is disabled and the combo
            ' holds a single fixed caption, selected as index 0 while updateFormFlag blocks the
            ' handler.
            If engineData.digitalOutputType(index) > 200 Then 'a feature was selected that is in the future and we don't have support for it
                Frame(index).Enabled = False
                Combo(index).Items.Clear()
                tempByte = engineData.digitalOutputType(index)

                If tempByte = DIGITAL_OUTPUT_TYPE_COOLANT_LIGHT Then
                    Combo(index).Items.Add("Coolant Light")
                ElseIf tempByte = DIGITAL_OUTPUT_TYPE_STARTER Then
                    Combo(index).Items.Add("Starter")
                ElseIf tempByte = DIGITAL_OUTPUT_TYPE_FUEL_LIGHT Then
                    Combo(index).Items.Add("Fuel Light")
                ElseIf tempByte = DIGITAL_OUTPUT_TYPE_STEPPER Then
                    Combo(index).Items.Add("Stepper Idle Control")
                ElseIf tempByte = DIGITAL_OUTPUT_TYPE_IDLE_PWM Then
                    Combo(index).Items.Add("PWM Idle Control")
                ElseIf tempByte = DIGITAL_OUTPUT_TYPE_TABLE_PWM Then
                    Combo(index).Items.Add("Table based PWM")
                ElseIf tempByte = DIGITAL_OUTPUT_TYPE_STAR_IAC Then
                    Combo(index).Items.Add("5 Wire Stepper Idle Control")
                ElseIf tempByte = DIGITAL_OUTPUT_TYPE_THREE_WIRE_IAC Then
                    Combo(index).Items.Add("3 Wire PWM Idle Control")
                ElseIf tempByte = DIGITAL_OUTPUT_TYPE_NOT_USABLE Then
                    Combo(index).Items.Add("Not Available")
                ElseIf tempByte = DIGITAL_OUTPUT_TYPE_SMART_COIL Then
                    ' The driver number is the output index minus 1, so output index 2 (Digital
                    ' Output #3) shows "External Coil Driver #1".
                    Combo(index).Items.Add("External Coil Driver #" & CStr(index - 1))
                ElseIf tempByte = DIGITAL_OUTPUT_TYPE_ETC_PWM Then
                    Combo(index).Items.Add("ETC PWM")
                ElseIf tempByte = DIGITAL_OUTPUT_TYPE_ETC_DIRECTION Then
                    Combo(index).Items.Add("ETC Direction")
                ElseIf tempByte = DIGITAL_OUTPUT_TYPE_OIL_INJECTION Then
                    Combo(index).Items.Add("Oil Injection")
                Else
                    ' Any other code above 200 shows its raw number after "Unknown".
                    Combo(index).Items.Add("Unknown " & engineData.digitalOutputType(index))
                End If

                updateFormFlag = True
                Combo(index).SelectedIndex = 0
                updateFormFlag = False

            Else
                Frame(index).Enabled = True
                Combo(index).Items.Clear()

                For ii = 0 To UBound(digitalOutputTypeArray)
                    Combo(index).Items.Add(digitalOutputTypeArray(ii).ToString)
                Next

                ' The stored type is used as the list index. updateFormFlag is not raised here, so
                ' SelectedIndexChanged runs, but it stores only when the selection differs from
                ' the stored type.
                Combo(index).SelectedIndex = engineData.digitalOutputType(index)

            End If


        Next

        ' Any nonzero stored override value checks the box.
        If engineData.digitalOutputOverCurrentOverrideFlag > 0 Then
            overRideCheckBox.Checked = True
        Else
            overRideCheckBox.Checked = False
        End If

        ' cnt walks the text boxes two at a time while cnt1 is the output number, so cnt = 2 ×
        ' cnt1 throughout the loop.
        cnt1 = 0

        For cnt = 0 To 19 Step 2

            ' Some types switch without a threshold: off, info light, fuel pump, tach, the digital
            ' inputs and always on. These, and unsupported codes above 200, hide the point boxes,
            ' labels, unit label and light-test box.
            If engineData.digitalOutputType(cnt1) = DIGITAL_OUTPUT_TYPE_OFF Or _
                engineData.digitalOutputType(cnt1) = DIGITAL_OUTPUT_TYPE_INFO_LIGHT Or _
                engineData.digitalOutputType(cnt1) = DIGITAL_OUTPUT_TYPE_FUEL_PUMP Or _
                engineData.digitalOutputType(cnt1) = DIGITAL_OUTPUT_TYPE_TACH Or _
                engineData.digitalOutputType(cnt1) = DIGITAL_OUTPUT_TYPE_DIGITAL_INPUT_1 Or _
                engineData.digitalOutputType(cnt1) = DIGITAL_OUTPUT_TYPE_DIGITAL_INPUT_2 Or _
                engineData.digitalOutputType(cnt1) = DIGITAL_OUTPUT_TYPE_DIGITAL_INPUT_3 Or _
                engineData.digitalOutputType(cnt1) = DIGITAL_OUTPUT_TYPE_DIGITAL_INPUT_4 Or _
                engineData.digitalOutputType(cnt1) = DIGITAL_OUTPUT_TYPE_DIGITAL_INPUT_5 Or _
                engineData.digitalOutputType(cnt1) = DIGITAL_OUTPUT_TYPE_DIGITAL_INPUT_6 Or _
                engineData.digitalOutputType(cnt1) = DIGITAL_OUTPUT_TYPE_DIGITAL_INPUT_7 Or _
                engineData.digitalOutputType(cnt1) = DIGITAL_OUTPUT_TYPE_ALWAYS_ON Or _
                engineData.digitalOutputType(cnt1) > 200 Then

                TextBox1(cnt).Visible = False
                TextBox1(cnt + 1).Visible = False
                Label1(cnt).Visible = False
                Label1(cnt + 1).Visible = False
                pwmButton(cnt1).Visible = False
                lightCheckBox(cnt1).Visible = False
                unitLabel(cnt1).Visible = False

            Else

                ' Threshold types show both point boxes, their labels, the unit label and the
                ' light-test box.
                TextBox1(cnt).Visible = True
                TextBox1(cnt + 1).Visible = True
                Label1(cnt).Visible = True
                Label1(cnt + 1).Visible = True
                pwmButton(cnt1).Visible = False
                lightCheckBox(cnt1).Visible = True
                unitLabel(cnt1).Visible = True

            End If

            Label1(cnt).Text = "Point 1"
            Label1(cnt + 1).Text = "Point 2"

            ' Each branch converts the two raw ECU values for display and sets the format the box
            ' keeps for later edits. MAP, for example, shows one decimal in psi or kPa, chosen by
            ' systemPressureType.
            Select Case engineData.digitalOutputType(cnt1)
                Case DIGITAL_OUTPUT_TYPE_OFF

                Case DIGITAL_OUTPUT_TYPE_MAP

                    TextBox1(cnt).Text = EcuUnitsToPressure(engineData.digitalOutputValues(cnt)).ToString("F1")
                    TextBox1(cnt + 1).Text = EcuUnitsToPressure(engineData.digitalOutputValues(cnt + 1)).ToString("F1")
                    TextBox1(cnt).myFormat = "F1"
                    TextBox1(cnt + 1).myFormat = "F1"

                    If engineData.systemPressureType = 0 Then
                        unitLabel(cnt1).Text = "(psi)"
                    Else
                        unitLabel(cnt1).Text = "(kPa)"
                    End If

                Case DIGITAL_OUTPUT_TYPE_TPS

                    TextBox1(cnt).Text = EcuUnitsToPercent(engineData.digitalOutputValues(cnt)).ToString("F1")
                    TextBox1(cnt + 1).Text = EcuUnitsToPercent(engineData.digitalOutputValues(cnt + 1)).ToString("F1")
                    TextBox1(cnt).myFormat = "F1"
                    TextBox1(cnt + 1).myFormat = "F1"
                    unitLabel(cnt1).Text = "(%)"

                ' All eight analog inputs are shown in volts with two decimals.
                Case DIGITAL_OUTPUT_TYPE_ANALOG_1 To DIGITAL_OUTPUT_TYPE_ANALOG_8

                    TextBox1(cnt).Text = EcuUnitsToVolts(engineData.digitalOutputValues(cnt)).ToString("F2")
                    TextBox1(cnt + 1).Text = EcuUnitsToVolts(engineData.digitalOutputValues(cnt + 1)).ToString("F2")
                    TextBox1(cnt).myFormat = "F2"
                    TextBox1(cnt + 1).myFormat = "F2"
                    unitLabel(cnt1).Text = "(Volts)"

                Case DIGITAL_OUTPUT_TYPE_BATTERY_VOLTAGE

                    TextBox1(cnt).Text = EcuUnitsToVolts(engineData.digitalOutputValues(cnt)).ToString("F1")
                    TextBox1(cnt + 1).Text = EcuUnitsToVolts(engineData.digitalOutputValues(cnt + 1)).ToString("F1")
                    TextBox1(cnt).myFormat = "F1"
                    TextBox1(cnt + 1).myFormat = "F1"
                    unitLabel(cnt1).Text = "(Volts)"

                Case DIGITAL_OUTPUT_TYPE_FREQUENCY_1 To DIGITAL_OUTPUT_TYPE_FREQUENCY_4

                    TextBox1(cnt).Text = EcuUnitsToFrequency(engineData.digitalOutputValues(cnt)).ToString("F1")
                    TextBox1(cnt + 1).Text = EcuUnitsToFrequency(engineData.digitalOutputValues(cnt + 1)).ToString("F1")
                    TextBox1(cnt).myFormat = "F1"
                    TextBox1(cnt + 1).myFormat = "F1"
                    unitLabel(cnt1).Text = "(Hz)"

                Case DIGITAL_OUTPUT_TYPE_FUEL_PUMP

                Case DIGITAL_OUTPUT_TYPE_INFO_LIGHT

                Case DIGITAL_OUTPUT_TYPE_TACH

                ' Empty cases leave the boxes' previous text and format untouched.
                Case DIGITAL_OUTPUT_TYPE_TABLE_PWM

                Case DIGITAL_OUTPUT_TYPE_AIR, DIGITAL_OUTPUT_TYPE_WATER, DIGITAL_OUTPUT_TYPE_USER_TEMP_1, DIGITAL_OUTPUT_TYPE_USER_TEMP_2
                    If engineData.systemTempType = 0 Then
                        unitLabel(cnt1).Text = "(" & myDegChar & "F)"
                    Else
                        unitLabel(cnt1).Text = "(" & myDegChar & "C)"
                    End If

                    TextBox1(cnt).Text = EcuUnitsToTemperature(engineData.digitalOutputValues(cnt)).ToString("F1")
                    TextBox1(cnt + 1).Text = EcuUnitsToTemperature(engineData.digitalOutputValues(cnt + 1)).ToString("F1")
                    TextBox1(cnt).myFormat = "F1"
                    TextBox1(cnt + 1).myFormat = "F1"

                ' RPM points are stored as plain numbers and shown without conversion.
                Case DIGITAL_OUTPUT_TYPE_RPM

                    TextBox1(cnt).Text = engineData.digitalOutputValues(cnt).ToString("F0")
                    TextBox1(cnt + 1).Text = engineData.digitalOutputValues(cnt + 1).ToString("F0")
                    TextBox1(cnt).myFormat = "F0"
                    TextBox1(cnt + 1).myFormat = "F0"
                    unitLabel(cnt1).Text = "(RPM)"

                ' Any other type shows its raw stored values as whole numbers.
                Case Else

                    TextBox1(cnt).Text = engineData.digitalOutputValues(cnt).ToString("F0")
                    TextBox1(cnt + 1).Text = engineData.digitalOutputValues(cnt + 1).ToString("F0")
                    TextBox1(cnt).myFormat = "F0"
                    TextBox1(cnt + 1).myFormat = "F0"

            End Select

            ' Centres the unit label at y 75. On a 200-pixel frame, a 40-pixel label goes to x =
            ' 100 − 20 = 80.
            unitLabel(cnt1).Location = New System.Drawing.Point((Frame(cnt1).Width / 2 - unitLabel(cnt1).Width / 2), 75)

            cnt1 += 1

        Next


        ' The stored frequency indexes select list entries directly. This raises
        ' freqComboSelectedIndexChanged, which writes only if the index differs.
        freqCombo(0).SelectedIndex = engineData.pwmFrequencyIndexA
        freqCombo(1).SelectedIndex = engineData.pwmFrequencyIndexB

        ' Types configured in other windows get an info text instead of point controls. The info
        ' label is hidden when no text applies.
        For ii = 0 To UBound(engineData.digitalOutputType)

            temp = ""


            Select Case engineData.digitalOutputType(ii)
                Case DIGITAL_OUTPUT_TYPE_INFO_LIGHT
                    temp = "Configure In:" & vbCrLf & "  - Engine" & vbCrLf & "  - Info Light Config"
                Case DIGITAL_OUTPUT_TYPE_TACH
                    temp = "Configure In:" & vbCrLf & "  - Engine - Setup Engine" & vbCrLf & "  - Engine"
                Case DIGITAL_OUTPUT_TYPE_ALWAYS_ON
                    temp = "This output is on" & vbCrLf & "when the ECU is on"

                Case DIGITAL_OUTPUT_TYPE_DIGITAL_INPUT_1 To DIGITAL_OUTPUT_TYPE_DIGITAL_INPUT_7
                    temp = "This output is on" & vbCrLf & "when the digital input is active"
                Case DIGITAL_OUTPUT_TYPE_FUEL_PUMP
                    temp = "Configure In:" & vbCrLf & "  - Engine - Setup Engine" & vbCrLf & "  - Fuel"
            End Select

            If temp = "" Then
                infoLabel(ii).Visible = False
            Else
                infoLabel(ii).Visible = True
                infoLabel(ii).Text = temp
            End If


            ' The caption appends the output's stored name with surrounding spaces trimmed.
            Frame(ii).Text = "Digital Output #" & (ii + 1).ToString & " (" & Trim(engineData.digitalOutputName(ii).nameString) & ") "


        Next

        For ii = 0 To UBound(lightCheckBox)
            If engineData.digitalOutputTestLightFlag(ii) > 0 Then
                lightCheckBox(ii).Checked = True
            Else
                lightCheckBox(ii).Checked = False
            End If
        Next

        ' Runs last so the feature mask overrides the enabling done above.
        setupFeatures()


    End Sub

    ''' <summary>
    ''' Converts the edited point back to ECU units by the output's type and stores it only when it
    ''' changed. The output is Tag \ 2, so boxes 6 and 7 both feed output 3.
    ''' </summary>
    Private Sub TextBoxLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)

        If setupFlag = True Then
            Exit Sub
        End If

        Dim value As UShort
        Dim index As MyTextBox
        Dim ii As Integer
        Dim temp As Single
        Dim tempByte As Byte

        index = sender
        ii = index.Tag
        temp = TextBox1(ii).SingleValue
        tempByte = engineData.digitalOutputType(ii \ 2)


        Select Case tempByte
            Case DIGITAL_OUTPUT_TYPE_MAP
                value = PressureToEcuUnits(temp)
            Case DIGITAL_OUTPUT_TYPE_TPS
                value = PercentToEcuUnits(temp)
            ' Analog inputs 1–7 use a 5 V scale, while analog 8 and battery voltage use 22.
            ' UpdateLimits uses the same scales for their bounds.
            Case DIGITAL_OUTPUT_TYPE_ANALOG_1 To DIGITAL_OUTPUT_TYPE_ANALOG_7
                value = VoltsToEcuUnits(temp, 5)
            Case DIGITAL_OUTPUT_TYPE_ANALOG_8
                value = VoltsToEcuUnits(temp, 22)
            Case DIGITAL_OUTPUT_TYPE_BATTERY_VOLTAGE
                value = VoltsToEcuUnits(temp, 22)
            Case DIGITAL_OUTPUT_TYPE_FREQUENCY_1 To DIGITAL_OUTPUT_TYPE_FREQUENCY_4
                value = frequencyToEcuUnits(temp)
            Case DIGITAL_OUTPUT_TYPE_AIR
                value = TemperatureToEcuUnits(temp)
            Case DIGITAL_OUTPUT_TYPE_WATER
                value = TemperatureToEcuUnits(temp)
            Case DIGITAL_OUTPUT_TYPE_USER_TEMP_1
                value = TemperatureToEcuUnits(temp)
            Case DIGITAL_OUTPUT_TYPE_USER_TEMP_2
                value = TemperatureToEcuUnits(temp)
            ' RPM and every other type store the typed number as is. Assigning the Single to a
            ' UShort rounds it to a whole number and throws OverflowException outside 0 to 65535.
            Case Else
                value = temp

        End Select

        If value <> engineData.digitalOutputValues(ii) Then
            engineData.digitalOutputValues(ii) = value
            WriteDigitalArrays()
        End If


    End Sub

    ''' <summary>
    ''' Applies a new type chosen in an output's combo. Tach and info light may each be held by one
    ''' output only. If another output already holds the chosen one, a message is shown and
    ''' UpdateForm restores every combo from engineData.
    ''' </summary>
    Private Sub SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)


        If updateFormFlag = True Then 'skip if we are updating form
            Exit Sub
        End If

        Dim tempCombo As MyComboBox
        Dim index As Integer
        Dim ii As Integer
        Dim tachFlag, lightFlag As Boolean

        tachFlag = False
        lightFlag = False

        If setupFlag = False Then
            tempCombo = sender
            index = tempCombo.Tag

            ' The combo index is compared directly with the type code, which holds because the
            ' list follows digitalOutputTypeArray order.
            If tempCombo.SelectedIndex = DIGITAL_OUTPUT_TYPE_TACH Then
                For ii = 0 To UBound(engineData.digitalOutputType)
                    If engineData.digitalOutputType(ii) = DIGITAL_OUTPUT_TYPE_TACH Then
                        If index <> ii Then
                            tachFlag = True
                        End If
                    End If
                Next
            End If

            If tempCombo.SelectedIndex = DIGITAL_OUTPUT_TYPE_INFO_LIGHT Then
                For ii = 0 To UBound(engineData.digitalOutputType)
                    If engineData.digitalOutputType(ii) = DIGITAL_OUTPUT_TYPE_INFO_LIGHT Then
                        If index <> ii Then
                            lightFlag = True
                        End If
                    End If
                Next
            End If

            If tachFlag = True Then
                frmMain.myMsgBox("Only one tach allowed!", myMsgBoxType.Critical)
                UpdateForm()
            ElseIf lightFlag = True Then
                frmMain.myMsgBox("Only one info light allowed!", myMsgBoxType.Critical)
                UpdateForm()
            Else
                ' On a real change the write comes first, then UpdateLimits and UpdateForm refresh
                ' the bounds and display for the new type.
                If engineData.digitalOutputType(index) <> tempCombo.SelectedIndex Then
                    engineData.digitalOutputType(index) = tempCombo.SelectedIndex
                    WriteDigitalArrays()
                    UpdateLimits()
                    UpdateForm()
                End If

            End If

        End If

        ' frmIac is refreshed whenever it is visible, even when nothing was stored.
        If frmIac.Visible = True Then
            frmIac.UpdateEnable()
        End If

    End Sub

    ''' <summary>
    ''' Sets the max, min and display format on both point boxes of each output from its type; types
    ''' without thresholds get 0 and 0. Temperature, TPS, voltage and frequency bounds pass through
    ''' the same converters as stored values, while RPM and MAP use fixed numbers.
    ''' </summary>
    Private Sub UpdateLimits()

        Dim ii As Integer
        Dim max As Single
        Dim min As Single
        Dim format As String
        Dim tempByte As Byte
        Dim tempInt As Integer

        For ii = 0 To UBound(engineData.digitalOutputType)
            tempByte = engineData.digitalOutputType(ii)

            Select Case tempByte
                Case DIGITAL_OUTPUT_TYPE_AIR
                    max = TemperatureToEcuUnits(3000)
                    min = TemperatureToEcuUnits(-3000)
                    format = "F0"
                Case DIGITAL_OUTPUT_TYPE_WATER
                    max = TemperatureToEcuUnits(3000)
                    min = TemperatureToEcuUnits(-3000)
                    format = "F0"
                Case DIGITAL_OUTPUT_TYPE_RPM
                    max = 30000
                    min = 0
                    format = "F0"
                Case DIGITAL_OUTPUT_TYPE_MAP
                    max = 3000
                    min = -3000
                    format = "F1"
                Case DIGITAL_OUTPUT_TYPE_TPS
                    max = PercentToEcuUnits(100)
                    min = PercentToEcuUnits(0)
                    format = "F1"
                Case DIGITAL_OUTPUT_TYPE_ANALOG_1 To DIGITAL_OUTPUT_TYPE_ANALOG_7
                    max = VoltsToEcuUnits(5, 5)
                    min = VoltsToEcuUnits(0, 5)
                    format = "F2"
                Case DIGITAL_OUTPUT_TYPE_ANALOG_8
                    max = VoltsToEcuUnits(22, 22)
                    min = VoltsToEcuUnits(0, 22)
                    format = "F2"
                Case DIGITAL_OUTPUT_TYPE_BATTERY_VOLTAGE
                    max = VoltsToEcuUnits(30, 22)
                    min = VoltsToEcuUnits(0, 22)
                    format = "F2"
                Case DIGITAL_OUTPUT_TYPE_FREQUENCY_1 To DIGITAL_OUTPUT_TYPE_FREQUENCY_4
                    max = frequencyToEcuUnits(6000)
                    min = frequencyToEcuUnits(0)
                    format = "F1"

                Case DIGITAL_OUTPUT_TYPE_USER_TEMP_1, DIGITAL_OUTPUT_TYPE_USER_TEMP_2
                    max = TemperatureToEcuUnits(3000)
                    min = TemperatureToEcuUnits(-3000)
                    format = "F0"

                Case Else
                    max = 0
                    min = 0
                    format = "F0"

            End Select

            ' Output ii owns boxes 2ii and 2ii+1, so output 4 sets boxes 8 and 9.
            tempInt = ii * 2

            TextBox1(tempInt).myMaxValue = max
            TextBox1(tempInt).myMinValue = min
            TextBox1(tempInt).myFormat = format

            TextBox1(tempInt + 1).myMaxValue = max
            TextBox1(tempInt + 1).myMinValue = min
            TextBox1(tempInt + 1).myFormat = format
        Next

    End Sub

    ''' <summary>
    ''' Opens the PWM window for the output number in the button's Tag. The integer Tag passes
    ''' through a string before reaching frmMain.OpenPwm.
    ''' </summary>
    Private Sub pwmButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)

        'open the window to set the pwm
        Dim temp As String

        temp = CType(sender, Button).Tag

        frmMain.OpenPwm(temp, False)

    End Sub

    ''' <summary>
    ''' Stores the frequency index for group A or B, chosen by the combo Tag. On a change it writes
    ''' the setup block, not the digital arrays.
    ''' </summary>
    Private Sub freqComboSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim tempCombo As MyComboBox
        Dim text As String

        tempCombo = sender
        text = tempCombo.Tag

        If setupFlag = False Then

            ' text holds the Tag as a string; comparing it with 0 and 1 converts it back to a
            ' number.
            If text = 0 Then

                If engineData.pwmFrequencyIndexA <> freqCombo(0).SelectedIndex Then
                    engineData.pwmFrequencyIndexA = freqCombo(0).SelectedIndex
                    WriteSetupBlock()
                End If

            End If

            If text = 1 Then
                If engineData.pwmFrequencyIndexB <> freqCombo(1).SelectedIndex Then
                    engineData.pwmFrequencyIndexB = freqCombo(1).SelectedIndex
                    WriteSetupBlock()
                End If
            End If

        End If

        ' frmIac's info text is refreshed whenever that window is visible, including during setup.
        If frmIac.Visible = True Then
            frmIac.updateInfoText()
        End If


    End Sub


    ''' <summary>
    ''' Disables each frame whose entry in the current feature set's digitalOut list is False. It
    ''' never re-enables a frame; UpdateForm and reBuildCombo do that before calling it.
    ''' </summary>
    Private Sub setupFeatures()

        Dim ii, feature As Integer

        feature = myFeaturesIndex

        For ii = 0 To UBound(myFeatures(feature).digitalOut)
            If myFeatures(feature).digitalOut(ii) = False Then
                Frame(ii).Enabled = False
            End If
        Next


    End Sub

    ''' <summary>
    ''' Stores the over-current override as 1 or 0 and writes the digital arrays only on a real
    ''' change. The handler is ignored during setup.
    ''' </summary>
    Private Sub overRideCheckBoxCheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim tempVal As Byte

        If setupFlag = False Then 'only process if we are not setting up the form
            If overRideCheckBox.Checked = True Then
                tempVal = 1
            Else
                tempVal = 0
            End If

            If engineData.digitalOutputOverCurrentOverrideFlag <> tempVal Then
                engineData.digitalOutputOverCurrentOverrideFlag = tempVal
                WriteDigitalArrays()
            End If
        End If

    End Sub

End Class
