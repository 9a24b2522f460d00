' Copies the PWM record engineData.pwm(myIndex) into the controls of the PWM output form, and
' copies user edits back into that record before sending it with frmEthernet.WritePwm. The arm and
' start triggers follow one scheme: a control Tag of 0 means arm and 1 means start, and the chosen
' channel decides both the unit conversion and which condition and threshold controls are shown.
' UpdateText refreshes every control and ends by calling updateAdvancedTab. Each
' SelectedIndexChanged, LostFocus and CheckChanged handler skips its edit while setupFlag is set.
' Each one also compares against the stored field before writing, so refilling controls in code
' does not turn into repeated writes.
Option Strict Off
Imports System.Runtime.InteropServices
Partial Public Class frmPwm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Turns the stored arm (index 0) or start (any other index) threshold from raw ECU units into
    ''' a display value and string, chosen by the matching channel. Temperature is shown with no
    ''' decimals, volts and pressure with two, and percent with one. For example, 2.5 V becomes
    ''' "2.50". Digital-input channels and unrecognised channels leave value at 0 and do not touch
    ''' displayStr, so the caller's own string is kept.
    ''' </summary>
    Private Sub pickAdvancedValue(ByVal index As Byte, ByRef value As Single, ByRef displayStr As String)
        Dim ecuData As Int16
        Dim rawChannel As Byte
        Dim tempStr As String

        tempStr = ""
        value = 0.0

        If (index = 0) Then
            ecuData = engineData.pwm(myIndex).armValue
            rawChannel = engineData.pwm(myIndex).armChannel
        Else
            ecuData = engineData.pwm(myIndex).startValue
            rawChannel = engineData.pwm(myIndex).startChannel
        End If

        If (rawChannel = PWM_ARM_START_TYPE_AIR) Or _
        (rawChannel = PWM_ARM_START_TYPE_WATER) Or _
        (rawChannel = PWM_ARM_START_TYPE_USER_TEMP_1) Or _
        (rawChannel = PWM_ARM_START_TYPE_USER_TEMP_2) Then
            value = EcuUnitsToTemperature(ecuData)
            displayStr = value.ToString("F0")
            Return
        End If

        If (rawChannel >= PWM_ARM_START_TYPE_ANALOG_1) And _
          (rawChannel <= PWM_ARM_START_TYPE_ANALOG_8) Then
            value = EcuUnitsToVolts(ecuData)
            displayStr = value.ToString("F2")
            Return
        End If

        If rawChannel = PWM_ARM_START_TYPE_BAT Then
            value = EcuUnitsToVolts(ecuData)
            displayStr = value.ToString("F2")
            Return
        End If

        If (rawChannel >= PWM_ARM_START_TYPE_DIGITAL_IN_1) And _
         (rawChannel <= PWM_ARM_START_TYPE_DIGITAL_IN_7) Then
            Return
        End If

        If (rawChannel >= PWM_ARM_START_TYPE_FREQ_1) And _
           (rawChannel <= PWM_ARM_START_TYPE_FREQ_4) Then
            value = frequencyToEcuUnits(ecuData)
            displayStr = value.ToString("F1")
            Return
        End If

        If rawChannel = PWM_ARM_START_TYPE_MAP Then
            value = EcuUnitsToPressure(ecuData)
            displayStr = value.ToString("F2")
            Return
        End If

        If rawChannel = PWM_ARM_START_TYPE_TPS Then
            value = EcuUnitsToPercent(ecuData)
            displayStr = value.ToString("F1")
            Return
        End If

        ' RPM is stored unscaled, so the raw number is shown directly.
        If rawChannel = PWM_ARM_START_TYPE_RPM Then
            value = ecuData
            displayStr = value.ToString("F0")
            Return
        End If

        Debug.Print("Unknown")

    End Sub

    ''' <summary>
    ''' Sets up the arm controls and then the start controls in the same way. An ALWAYS channel
    ''' hides both the condition combo and the threshold box. A channel at or above DIGITAL_IN_1
    ''' shows an On/Off combo and hides the threshold. Any other channel shows a Greater Than/Less
    ''' Than combo and the converted threshold text. condition controls the text box and condition2
    ''' controls the combo.
    ''' </summary>
    Private Sub updateAdvancedTab()
        Dim condition As Boolean
        Dim condition2 As Boolean
        Dim value As Single
        Dim tempStr As String
        Dim choiceCombo As MyComboBox

        ' The flags start out visible and the strings start empty each pass, so values from the
        ' arm half cannot leak into the start half.
        condition = True
        condition2 = True
        tempStr = ""
        value = 0.0

        If engineData.pwm(myIndex).armChannel = PWM_ARM_START_TYPE_ALWAYS Then
            condition = False
            condition2 = False
        Else
            If engineData.pwm(myIndex).armChannel >= PWM_ARM_START_TYPE_DIGITAL_IN_1 Then
                condition = False
                choiceCombo = advancedCondition(0)
                choiceCombo.Items.Clear()
                choiceCombo.Items.Add("On")
                choiceCombo.Items.Add("Off")
                ' The stored condition is used directly as the item position, so 0 and 1 map to
                ' the two items in the order they are added.
                choiceCombo.SelectedIndex = engineData.pwm(myIndex).armCondition
                choiceCombo = Nothing
            Else
                choiceCombo = advancedCondition(0)
                choiceCombo.Items.Clear()
                choiceCombo.Items.Add("Greater Than")
                choiceCombo.Items.Add("Less Than")
                choiceCombo.SelectedIndex = engineData.pwm(myIndex).armCondition
                choiceCombo = Nothing

                pickAdvancedValue(0, value, tempStr)
                advancedText(0).Text = tempStr
            End If
        End If
        advancedCondition(0).Visible = condition2
        advancedText(0).Visible = condition

        condition = True
        condition2 = True
        tempStr = ""
        value = 0.0

        If engineData.pwm(myIndex).startChannel = PWM_ARM_START_TYPE_ALWAYS Then
            condition = False
            condition2 = False
        Else
            If engineData.pwm(myIndex).startChannel >= PWM_ARM_START_TYPE_DIGITAL_IN_1 Then
                condition = False
                choiceCombo = advancedCondition(1)
                choiceCombo.Items.Clear()
                choiceCombo.Items.Add("On")
                choiceCombo.Items.Add("Off")
                choiceCombo.SelectedIndex = engineData.pwm(myIndex).startCondition
                choiceCombo = Nothing
            Else
                choiceCombo = advancedCondition(1)
                choiceCombo.Items.Clear()
                choiceCombo.Items.Add("Greater Than")
                choiceCombo.Items.Add("Less Than")
                choiceCombo.SelectedIndex = engineData.pwm(myIndex).startCondition
                choiceCombo = Nothing

                pickAdvancedValue(1, value, tempStr)
                advancedText(1).Text = tempStr
            End If
        End If
        advancedCondition(1).Visible = condition2
        advancedText(1).Visible = condition

        ' Each channel combo's item position equals the PWM_ARM_START_TYPE code, and
        ' advancedChannelSelectedIndexChanged relies on the same mapping in reverse. Setting the
        ' combo fires its handler, but the stored channel already matches, so nothing is written.
        advancedChannel(0).SelectedIndex = engineData.pwm(myIndex).armChannel
        advancedChannel(1).SelectedIndex = engineData.pwm(myIndex).startChannel

    End Sub

    ''' <summary>
    ''' Stores the arm or start condition chosen in the combo named by its Tag, and sends the record
    ''' only if the condition changed.
    ''' </summary>
    Private Sub advancedConditionSelectedIndexChanged(ByVal sender As System.Object, _
    ByVal e As System.EventArgs)
        Dim index As Int32
        Dim pTemp As MyComboBox

        pTemp = sender
        index = pTemp.Tag

        If setupFlag = True Then Return

        If index = 0 Then
            If (advancedCondition(0).SelectedIndex <> engineData.pwm(myIndex).armCondition) Then
                engineData.pwm(myIndex).armCondition = advancedCondition(0).SelectedIndex
                frmEthernet.WritePwm(myIndex)
            End If
        Else
            If (advancedCondition(1).SelectedIndex <> engineData.pwm(myIndex).startCondition) Then
                engineData.pwm(myIndex).startCondition = advancedCondition(1).SelectedIndex
                frmEthernet.WritePwm(myIndex)
            End If
        End If
    End Sub

    ''' <summary>
    ''' When a threshold box loses focus, its typed number is converted into ECU units for the
    ''' current channel, and the changed arm or start value is stored and sent. The form is then
    ''' redrawn so the box shows the value as the ECU holds it.
    ''' </summary>
    Private Sub advancedTextLostFocus(ByVal sender As System.Object, _
 ByVal e As System.EventArgs)
        Dim ecuData As Int16
        Dim rawChannel As Byte
        Dim index As Int32
        Dim pTemp As MyTextBox
        Dim tempValue As Single

        If setupFlag = True Then Return

        pTemp = sender
        index = pTemp.Tag
        tempValue = advancedText(index).SingleValue
        ' Digital-input channels and unrecognised channels reach gotData with ecuData still 0, and
        ' that 0 is compared and stored like any other result.
        ecuData = 0

        If index = 0 Then
            rawChannel = engineData.pwm(myIndex).armChannel
        Else
            rawChannel = engineData.pwm(myIndex).startChannel
        End If

        If (rawChannel = PWM_ARM_START_TYPE_AIR) Or _
        (rawChannel = PWM_ARM_START_TYPE_WATER) Or _
        (rawChannel = PWM_ARM_START_TYPE_USER_TEMP_1) Or _
        (rawChannel = PWM_ARM_START_TYPE_USER_TEMP_2) Then
            ecuData = TemperatureToEcuUnits(tempValue)
            GoTo gotData
        End If

        If (rawChannel >= PWM_ARM_START_TYPE_ANALOG_1) And _
          (rawChannel <= PWM_ARM_START_TYPE_ANALOG_8) Then
            ecuData = VoltsToEcuUnits(tempValue, 5.0)
            GoTo gotData
        End If

        If rawChannel = PWM_ARM_START_TYPE_BAT Then
            ecuData = VoltsToEcuUnits(tempValue, 5.0)
            GoTo gotData
        End If

        If (rawChannel >= PWM_ARM_START_TYPE_DIGITAL_IN_1) And _
         (rawChannel <= PWM_ARM_START_TYPE_DIGITAL_IN_7) Then
            GoTo gotData
        End If

        If (rawChannel >= PWM_ARM_START_TYPE_FREQ_1) And _
           (rawChannel <= PWM_ARM_START_TYPE_FREQ_4) Then
            ecuData = frequencyToEcuUnits(tempValue)
            GoTo gotData
        End If

        If rawChannel = PWM_ARM_START_TYPE_MAP Then
            ecuData = PressureToEcuUnits(tempValue)
            GoTo gotData
        End If

        If rawChannel = PWM_ARM_START_TYPE_TPS Then
            ecuData = PercentToEcuUnits(tempValue)
            GoTo gotData
        End If

        If rawChannel = PWM_ARM_START_TYPE_RPM Then
            ' Assigning a Single to an Int16 with Option Strict Off rounds to the nearest whole
            ' number, with halves going to the even number. For example, 6500.5 becomes 6500. A
            ' value above 32767 raises an OverflowException.
            ecuData = tempValue
            GoTo gotData
        End If

        Debug.Print("Unknown")

gotData:

        If index = 0 Then
            If ecuData <> engineData.pwm(myIndex).armValue Then
                engineData.pwm(myIndex).armValue = ecuData
                frmEthernet.WritePwm(myIndex)
                ' Redraws the threshold from the stored units, so the box shows the value after
                ' conversion and rounding.
                updateAdvancedTab()
            End If
        Else
            If ecuData <> engineData.pwm(myIndex).startValue Then
                engineData.pwm(myIndex).startValue = ecuData
                frmEthernet.WritePwm(myIndex)
                updateAdvancedTab()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Stores a new arm or start channel, redraws the tab so the condition and threshold controls
    ''' match the new channel type, and then sends the record. The combo position is used directly
    ''' as the channel code.
    ''' </summary>
    Private Sub advancedChannelSelectedIndexChanged(ByVal sender As System.Object, _
        ByVal e As System.EventArgs)
        Dim index As Int32
        Dim pTemp As MyComboBox

        pTemp = sender
        index = pTemp.Tag

        If setupFlag = True Then Return

        If index = 0 Then
            If (advancedChannel(0).SelectedIndex <> engineData.pwm(myIndex).armChannel) Then
                engineData.pwm(myIndex).armChannel = advancedChannel(0).SelectedIndex
                updateAdvancedTab()
                frmEthernet.WritePwm(myIndex)
            End If
        Else
            If (advancedChannel(1).SelectedIndex <> engineData.pwm(myIndex).startChannel) Then
                engineData.pwm(myIndex).startChannel = advancedChannel(1).SelectedIndex
                updateAdvancedTab()
                frmEthernet.WritePwm(myIndex)
            End If
        End If

    End Sub


    ''' <summary>
    ''' Fills the information panel with a fixed list of the places where PWM frequency is set.
    ''' </summary>
    Private Sub upDataInfoText()
        Dim infoString As String

        infoString = vbCrLf & "Configure PWM Frequency In: " & vbCrLf
        infoString = infoString & "  - Tuning" & vbCrLf
        infoString = infoString & "  - Digital Outputs" & vbCrLf
        infoString = infoString & "  - On/Off Control"

        infoText.Text = infoString

    End Sub

#Region "Interface Update"

    ''' <summary>
    ''' Refreshes all controls on the form from the current PWM record: axis types, the table, both
    ''' axis grids, the enable flags, closed-loop settings, dead band and its units label, the
    ''' disable value, and feed-forward rows. It then calls the helpers that update values, labels,
    ''' the Advanced tab and names.
    ''' </summary>
    Public Sub UpdateText()

        If myIndex = 0 Then
            Debug.Print("updateText pwm " & (engineData.pwm(0).yArray(0)) & " " & (engineData.pwm(0).yArray(7)))
        End If

        typeCombo(0).SelectedIndex = engineData.pwm(myIndex).xType
        typeCombo(1).SelectedIndex = engineData.pwm(myIndex).yType

        ' Table cells are addressed as (column, row), which matches array(x, y). The x axis fills
        ' column 0 of xGrid row by row, and the y axis fills row 0 of yGrid column by column, each
        ' decoded by its own axis type.
        For x = 0 To (grid.ColumnCount - 1)
            For y = 0 To (grid.RowCount - 1)
                grid.Item(x, y).Value = decodeCtrlData(engineData.pwm(myIndex).array(x, y), False)
            Next
        Next

        For y = 0 To (xGrid.RowCount - 1)
            xGrid.Item(0, y).Value = decodeEcuData(engineData.pwm(myIndex).xArray(y), engineData.pwm(myIndex).xType)
        Next
        For x = 0 To (yGrid.ColumnCount - 1)
            yGrid.Item(x, 0).Value = decodeEcuData(engineData.pwm(myIndex).yArray(x), engineData.pwm(myIndex).yType)
        Next

        If engineData.pwm(myIndex).enable > 0 Then
            pwmEnable.Checked = True
        Else
            pwmEnable.Checked = False
        End If


        Dim myPwm As Int32
        myPwm = myIndex
        Dim open As Boolean

        If engineData.pwm(myPwm).closedLoopFlag > 0 Then
            ctrlEnable.Checked = True
            open = True
        Else
            ctrlEnable.Checked = False
            open = False
        End If

        ctrlCombo(1).SelectedIndex = engineData.pwm(myPwm).filter
        ctrlCombo(0).SelectedIndex = engineData.pwm(myPwm).direction

        ctrlText(1).Text = EcuUnitsToPwm(engineData.pwm(myPwm).minPwm).ToString("F1")
        ctrlText(0).Text = EcuUnitsToPwm(engineData.pwm(myPwm).maxPwm).ToString("F1")
        ctrlText(2).Text = engineData.pwm(myPwm).gainP.ToString("F0")
        ctrlText(4).Text = engineData.pwm(myPwm).gainD.ToString("F0")
        ctrlText(3).Text = engineData.pwm(myPwm).gainI.ToString("F0")

        Dim tempValue As Single
        Dim myStr As String
        Dim displayFormat As String

        tempValue = EcuUnitsToClosedLoopPwm(engineData.pwm(myPwm).deadBand, True)
        displayFormat = pickClosedLoopFormat()
        ctrlText(5).Text = Format(tempValue, displayFormat)

        myStr = pickClosedLoopUnits()

        ' When the closed-loop units string is empty, the label drops the parentheses.
        If myStr = "" Then
            ctrlTextLabel(5).Text = "DeadBand "
        Else
            ctrlTextLabel(5).Text = "DeadBand (" & myStr & ")"
        End If

        advancedDisableText.Text = EcuUnitsToPwm(engineData.pwm(myPwm).disableValue).ToString("F1")

        updateValues()
        setupLables()
        updateAdvancedTab()

        ' Both feed-forward grids are looped using the column count of myGrid(0), so myGrid(1)
        ' needs at least as many columns. Row 0 of myGrid(1) holds reference values and row 0 of
        ' myGrid(0) holds PWM values.
        For i = 0 To (myGrid(0).ColumnCount - 1)
            myGrid(1).Item(i, 0).Value = decodeCtrlData(engineData.pwm(myIndex).feedForwardRefArray(i), False)
            myGrid(0).Item(i, 0).Value = decodeCtrlData(engineData.pwm(myIndex).feedForwardPwmArray(i), True)
        Next
        updateNames()

    End Sub


    ''' <summary>
    ''' Stores the PWM enable flag and keeps the digital output type of the same output in step with
    ''' it, TABLE_PWM when enabled and OFF when disabled, then writes both to the ECU. While
    ''' setupFlag is set, the edit is skipped but the main form's PWM checks are still refreshed.
    ''' </summary>
    Private Sub pwmEnableCheckChanged(ByVal sender As System.Object, _
        ByVal e As System.EventArgs)
        Dim tempByte As Byte
        Dim accept As Boolean

        accept = False
        If setupFlag Then GoTo gotData

        If pwmEnable.Checked = True Then
            tempByte = 1
        Else
            tempByte = 0
        End If

        If engineData.pwm(myIndex).enable <> tempByte Then
            engineData.pwm(myIndex).enable = tempByte

            ' Outputs 4–5 with a three-wire idle valve, or 4–7 with the STAR type, are refused.
            ' The enable flag is put back to 0, a message is shown and the form is closed. Here
            ' accept = True means the request was refused.
            If tempByte = 1 Then
                If (engineData.iacType = IAC_TYPE_THREE_WIRE) And _
                ((myIndex = 4) Or (myIndex = 5)) Then
                    accept = True
                    engineData.pwm(myIndex).enable = 0
                    frmMain.myMsgBox("This output is currently setup for Idle Air Control!", myMsgBoxType.Ok)
                    ' Close does not end this method. The code after it still runs, so the record,
                    ' now holding enable 0, is still sent and setupEnables still runs.
                    Me.Close()
                End If
                If (engineData.iacType = IAC_TYPE_STAR) And _
                ((myIndex = 4) Or (myIndex = 5) Or (myIndex = 6) Or (myIndex = 7)) Then
                    accept = True
                    engineData.pwm(myIndex).enable = 0
                    frmMain.myMsgBox("This output is currently setup for Idle Air Control!", myMsgBoxType.Ok)
                    Me.Close()
                End If

                If accept = False Then
                    If engineData.digitalOutputType(myIndex) <> DIGITAL_OUTPUT_TYPE_TABLE_PWM Then
                        engineData.digitalOutputType(myIndex) = DIGITAL_OUTPUT_TYPE_TABLE_PWM
                        frmEthernet.WriteDigitalArrays()
                        If frmDigitalOutput.Visible = True Then
                            frmDigitalOutput.UpdateForm()
                        End If
                    End If
                End If
            Else
                If engineData.digitalOutputType(myIndex) <> DIGITAL_OUTPUT_TYPE_OFF Then
                    engineData.digitalOutputType(myIndex) = DIGITAL_OUTPUT_TYPE_OFF
                    frmEthernet.WriteDigitalArrays()
                    If frmDigitalOutput.Visible = True Then
                        ' The digital output form is refreshed only if it is open. When an output
                        ' is switched off, that form also rebuilds this output's combo.
                        frmDigitalOutput.reBuildCombo(myIndex)
                        frmDigitalOutput.UpdateForm()
                    End If
                End If
            End If

            frmEthernet.WritePwm(myIndex)
            setupEnables()
        End If

gotData:
        frmMain.setupPwmChecks()

    End Sub

    ''' <summary>
    ''' Stores the closed-loop direction (Tag 0) or filter (Tag 1) from the combo's position, and
    ''' sends the record only if the value changed.
    ''' </summary>
    Private Sub ctrlComboSelectedIndexChanged(ByVal sender As System.Object, _
    ByVal e As System.EventArgs)
        Dim index As Int32
        Dim checkByte As Byte
        Dim temp As MyComboBox

        temp = sender
        index = temp.Tag
        checkByte = ctrlCombo(index).SelectedIndex()
        If setupFlag = True Then Return

        Select Case index
            Case 0
                If engineData.pwm(myIndex).direction <> checkByte Then
                    engineData.pwm(myIndex).direction = checkByte
                    frmEthernet.WritePwm(myIndex)
                End If
            Case 1
                If engineData.pwm(myIndex).filter <> checkByte Then
                    engineData.pwm(myIndex).filter = checkByte
                    frmEthernet.WritePwm(myIndex)
                End If
        End Select

    End Sub


    ''' <summary>
    ''' Only sets doNotChangeDefaultFlag when an axis-type combo is clicked. The flag is not cleared
    ''' here.
    ''' </summary>
    Private Sub typeComboMouseClick(ByVal sender As System.Object, _
    ByVal e As System.EventArgs)

        Debug.Print("Mouse Click")
        doNotChangeDefaultFlag = True

    End Sub

    ''' <summary>
    ''' Changing an axis type stores it and calls setupDefaultAxis with the new type and the axis
    ''' number (0 for x, 1 for y). The whole form is then refreshed before the record is sent, so
    ''' the grids show whatever breakpoints setupDefaultAxis leaves.
    ''' </summary>
    Private Sub typeComboSelectedIndexChanged(ByVal sender As System.Object, _
    ByVal e As System.EventArgs)
        Dim index As Int32
        Dim temp As MyComboBox

        temp = sender
        index = temp.Tag
        If setupFlag = True Then Return

        Select Case index
            Case 0
                If engineData.pwm(myIndex).xType <> typeCombo(0).SelectedIndex Then
                    engineData.pwm(myIndex).xType = typeCombo(0).SelectedIndex
                    setupDefaultAxis(engineData.pwm(myIndex).xType, 0)
                    UpdateText()
                    frmEthernet.WritePwm(myIndex)
                End If
            Case 1
                If engineData.pwm(myIndex).yType <> typeCombo(1).SelectedIndex Then
                    engineData.pwm(myIndex).yType = typeCombo(1).SelectedIndex
                    setupDefaultAxis(engineData.pwm(myIndex).yType, 1)
                    UpdateText()
                    frmEthernet.WritePwm(myIndex)
                End If
            Case Else
                Debug.Print("case not defined --------------")
        End Select


    End Sub

#End Region

End Class
