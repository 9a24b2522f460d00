' Provides a settings window for eight analog inputs and four digital frequency inputs, and lets
' analog inputs #5 and #7 be switched into thermistor mode. SetupWindow is the entry point: it
' restores the saved window placement, builds every control once through SetupFrame, and then
' calls UpdateValues to copy the shared engineData record into the controls. Edits flow back
' through LostFocus, CheckedChanged and SelectedIndexChanged handlers. Each handler compares the
' new value with engineData, updates both the value and its byte-array form, and then calls
' WriteUserData, WriteSetupBlock or a related writer. UpdateAnalogValues separately copies live
' readings from realTimeData into the read-only labels. setupFlag keeps most handlers from writing
' until the controls exist.
Imports System.Math
Imports Microsoft.VisualBasic
Imports System.Drawing.Drawing2D
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Windows.Forms
Imports System.Windows.Forms.ComponentModel

Public Class frmSetupUserData
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Fixed at 34 by the constructor; it selects this form's slot in the shared saveWindow array.
    ''' </summary>
    Private windowNumber As Integer
    ''' <summary>
    ''' True from construction until the first SetupWindow call builds the controls. Handlers that
    ''' test it return without touching engineData while it is True, so events raised during
    ''' construction cannot write anything.
    ''' </summary>
    Private setupFlag As Boolean

    ''' <summary>
    ''' Analog control arrays are indexed by channel 0 to 7, shown to the user as #1 to #8. Each
    ''' frame owns the other controls of the same index.
    ''' </summary>
    Private analogFrame(7) As MyFrameBox
    Private analogNameLabel(7) As Label
    Private analogNameText(7) As MyStringBox
    Private analogCalScaleLabel(7) As Label
    Private analogCalScaleText(7) As MyTextBox
    Private analogCalOffsetLabel(7) As Label
    Private analogCalOffsetText(7) As MyTextBox
    Private analogVoltLabel1(7) As Label
    Private analogVoltLabel2(7) As Label
    Private analogCalLabel1(7) As Label
    Private analogCalLabel2(7) As Label
    Private analogFilterLabel(7) As Label
    Private analogFilterCombo(7) As MyComboBox
    Private analogCalButton(7) As Button

    ''' <summary>
    ''' Frequency control arrays are indexed by digital input 0 to 3.
    ''' </summary>
    Private frequencyFrame(3) As MyFrameBox
    Private frequencyNameLabel(3) As Label
    Private frequencyNameText(3) As MyStringBox
    Private frequencyCalScaleLabel(3) As Label
    Private frequencyCalScaleText(3) As MyTextBox
    Private frequencyEnable(3) As CheckBox
    Private frequencyFilterLabel(3) As Label
    Private frequencyFilterCombo(3) As MyComboBox
    Private frequencyHzLabel1(7) As Label
    Private frequencyHzLabel2(7) As Label
    Private frequencyCalLabel1(7) As Label
    Private frequencyCalLabel2(7) As Label

    ''' <summary>
    ''' Entry 0 switches thermistor mode for analog index 4 (input #5) and entry 1 for index 6
    ''' (input #7). Each Tag holds its index, so one handler serves both.
    ''' </summary>
    Private userTempCheck(1) As CheckBox

    ''' <summary>
    ''' The user1 widgets are hosted in analogFrame(4) and the user2 widgets in analogFrame(6). The
    ''' three labels in each group show the three thermistor calibration points.
    ''' </summary>
    Private user1label(2) As Label
    Private user1Combo As MyComboBox
    Private user1Button As Button
    Private user2label(2) As Label
    Private user2Combo As MyComboBox
    Private user2Button As Button

    ''' <summary>
    ''' Four RTD notices, placed in analog frames 0, 1, 5 and 6. SetupWindow shows them only when
    ''' daughterBoardID is 18.
    ''' </summary>
    Private rtdInfoLabel(3) As Label

    ''' <summary>
    ''' Only the designer controls are created here. The runtime controls are built later, by the
    ''' first SetupWindow call, while setupFlag is still True.
    ''' </summary>
    Public Sub New()
        InitializeComponent()

        Me.Text = "Setup User Data"
        windowNumber = 34
        setupFlag = True

    End Sub

    ''' <summary>
    ''' Publishes this form's number in the shared windowWithFocus while it is active; Deactivate
    ''' resets it to 0.
    ''' </summary>
    Private Sub frmActivated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Activated

        windowWithFocus = 34
    End Sub

    Private Sub frmDeactivate(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
        windowWithFocus = 0
    End Sub

    ''' <summary>
    ''' Stores the window state on every close, but clears the open flag only when the user closed
    ''' the window. A close for any other reason leaves the flag as it was, so the window can be
    ''' restored as open.
    ''' </summary>
    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        If (e.CloseReason = CloseReason.UserClosing) Then
            saveWindow(windowNumber).open = False
        End If
        saveWindow(windowNumber).windowState = CInt(Me.WindowState)
        ' With overrideDisposeFlag set, the close is cancelled and the form is only hidden. The
        ' instance and its controls survive, setupFlag stays False, and the next SetupWindow only
        ' refreshes the values.
        If overrideDisposeFlag = True Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Must run before the form is first shown. It marks the window open, restores its placement,
    ''' builds the controls on the first call only, and refreshes them from engineData on every
    ''' call.
    ''' </summary>
    Public Sub SetupWindow()

        saveWindow(windowNumber).open = True
        ' The stored top/left are applied only in the Normal state, because SaveFormPosition
        ' records them only in that state.
        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
        End If
        Me.WindowState = CInt(saveWindow(windowNumber).windowState)
        ' The client area is forced to a fixed 850 x 590 on every show, which is large enough for
        ' the two frame grids that SetupAnalog and SetupFrequency lay out.
        Me.ClientSize = New Point(850, 590)

        ' On the first call, layout is suspended while the many child controls are added.
        ' setupFlag is cleared before UpdateValues, so the checkbox and combo events raised by
        ' loading values reach their handlers, which write only when a value differs from
        ' engineData.
        If setupFlag = True Then
            Me.SuspendLayout()
            SetupFrame()
            setupFlag = False
            UpdateValues()
            Me.ResumeLayout()
        Else
            UpdateValues()
        End If
        Me.Visible = True

        ' Runs after UpdateValues and so overrides the calibrate-button visibility that
        ' setupEnable chose. For this board ID, channels 0, 1, 5 and 6 show the RTD notice in
        ' place of the Calibrate button, and the second thermistor checkbox is hidden.
        If (daughterBoardID = 18) Then
            analogCalButton(0).Visible = False
            analogCalButton(1).Visible = False
            analogCalButton(5).Visible = False
            analogCalButton(6).Visible = False
            rtdInfoLabel(0).Visible = True
            rtdInfoLabel(1).Visible = True
            rtdInfoLabel(2).Visible = True
            rtdInfoLabel(3).Visible = True
            userTempCheck(1).Visible = False

        Else
            analogCalButton(0).Visible = True
            analogCalButton(1).Visible = True
            analogCalButton(5).Visible = True
            ' Channel 6 keeps its Calibrate button only while thermistor 2 is disabled, matching
            ' the rule setupEnable applies.
            analogCalButton(6).Visible = (engineData.user2TempEnable = 0)
            rtdInfoLabel(0).Visible = False
            rtdInfoLabel(1).Visible = False
            rtdInfoLabel(2).Visible = False
            rtdInfoLabel(3).Visible = False
            userTempCheck(1).Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Records bounds only in the Normal state, so the saved values are never the full-screen or
    ''' taskbar bounds of a maximized or minimized window.
    ''' </summary>
    Public Sub SaveFormPosition()
        If Me.WindowState = FormWindowState.Normal Then
            saveWindow(windowNumber).top = Me.Top
            saveWindow(windowNumber).left = Me.Left
            saveWindow(windowNumber).width = Me.Width
            saveWindow(windowNumber).height = Me.Height
        End If
    End Sub

    ''' <summary>
    ''' ResizeEnd also fires when the user finishes dragging the window, so a plain move is saved
    ''' here as well.
    ''' </summary>
    Private Sub frm_ResizeEnd(sender As Object, e As System.EventArgs) Handles MyBase.ResizeEnd
        SaveFormPosition()
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' The order matters. SetupAnalog must come first, because SetupFrequency positions its frames
    ''' from analogFrame(0).Top and SetupUser1/SetupUser2 add their widgets into analog frames 4 and
    ''' 6. setupEnable needs all of those widgets to exist.
    ''' </summary>
    Private Sub SetupFrame()

        Dim i As Integer
        Dim j As Integer
        Dim myTop As Integer
        Dim myLeft As Integer

        'Analog 1-8
        SetupAnalog()

        'Frequency 1-4
        SetupFrequency()

        '2 User Temperature
        SetupUser1()
        SetupUser2()

        setupEnable()

        ' Every analog frame gets help id 6001 and every frequency frame gets 6002 through the
        ' main form's help provider.
        With frmMain.myHelp
            For i = 0 To UBound(analogFrame)
                .SetHelpString(analogFrame(i), CStr(6001))
            Next
            For j = 0 To UBound(frequencyFrame)
                .SetHelpString(frequencyFrame(j), CStr(6002))
            Next
        End With


    End Sub

    ''' <summary>
    ''' setupEnable must run last, because it overrides the per-channel visibility that UpdateAnalog
    ''' sets for the thermistor channels 4 and 6.
    ''' </summary>
    Private Sub UpdateValues()
        UpdateAnalog()
        UpdateFrequency()
        setupEnable()
    End Sub

    ''' <summary>
    ''' Builds eight 200 x 175 frames in a four-column grid, with two channels stacked in each
    ''' column, plus the two thermistor checkboxes and the RTD notices.
    ''' </summary>
    Private Sub SetupAnalog()

        Dim i As Integer
        Dim j As Integer
        Dim myControlHeight As Integer = 175
        Dim myControlWidth As Integer = 200
        Dim myYSpace As Integer = 10
        Dim myXSpace As Integer = 10
        Dim myTop As Integer
        Dim myLeft As Integer
        Dim myCenter As Integer
        Dim myLabelToTextBoxOffset As Integer
        Dim myCalTop As Integer

        For i = 0 To 7
            analogFrame(i) = New MyFrameBox
            Me.Controls.Add(analogFrame(i))
            analogFrame(i).Font = New Font("Arial", fontSize8, FontStyle.Regular)
            analogFrame(i).Width = myControlWidth
            analogFrame(i).Height = myControlHeight
            analogFrame(i).Text = "Analog Input #" & CStr(i + 1) & " "
        Next
        ' The frame for input #4 is created and kept up to date like the others, but is never
        ' shown.
        analogFrame(3).Visible = False

        j = 0
        ' Column j holds channels 2j and 2j+1. For i = 4, j = 2, so x = 10 + 210 * 2 = 430;
        ' channel 4 sits at y = 35 and channel 5 at y = 175 + 20 + 25 = 220.
        For i = 0 To 7 Step 2
            analogFrame(i).Location = New Point(myXSpace + (myXSpace + myControlWidth) * j, myYSpace + 25)
            analogFrame(i + 1).Location = New Point(myXSpace + (myXSpace + myControlWidth) * j, myControlHeight + myYSpace + myYSpace + 25)
            j += 1
        Next

        'Thermistor Inputs
        For i = 0 To UBound(userTempCheck)
            userTempCheck(i) = New CheckBox
            Me.Controls.Add(userTempCheck(i))
            userTempCheck(i).AutoSize = True
            userTempCheck(i).Tag = CInt(i)
            AddHandler userTempCheck(i).CheckedChanged, AddressOf Me.userTempCheckChanged
        Next
        userTempCheck(0).Text = "Enable Thermistor Inputs on Analog Input #5"
        userTempCheck(1).Text = "Enable Thermistor Inputs on Analog Input #7"
        userTempCheck(0).Location = New Point(10, 10)
        userTempCheck(1).Location = New Point(myControlWidth * 2 + myXSpace * 2, 10)

        For i = 0 To 7
            ' Both values are reset on each pass. Row n of a frame is at y = 20 + 25n: name,
            ' scale, offset, filter, voltage, calibrated value. Labels add the global
            ' LabelToTextBoxOffset so their text lines up with the box beside them.
            myLabelToTextBoxOffset = 20
            myTop = 25
            analogNameLabel(i) = New Label
            analogFrame(i).Controls.Add(analogNameLabel(i))
            analogNameLabel(i).Text = "Name"
            analogNameLabel(i).Location = New Point(10, CInt(myLabelToTextBoxOffset + LabelToTextBoxOffset))
            analogNameLabel(i).AutoSize = True

            analogCalButton(i) = New Button
            analogFrame(i).Controls.Add(analogCalButton(i))
            analogCalButton(i).Text = "Calibrate"
            analogCalButton(i).Tag = i
            analogCalButton(i).Width = 100
            ' y = CInt(20 + 25 * 1.5) = CInt(57.5) = 58, because CInt rounds halves to the even
            ' integer. This puts the button over the scale and offset rows, which UpdateAnalog
            ' always hides.
            analogCalButton(i).Location = New Point(50, CInt(myLabelToTextBoxOffset + myTop * 1.5))
            AddHandler analogCalButton(i).Click, AddressOf analogCalButton_Click

            analogCalScaleLabel(i) = New Label
            analogFrame(i).Controls.Add(analogCalScaleLabel(i))
            analogCalScaleLabel(i).Text = "Scale (Units/V)"
            analogCalScaleLabel(i).Location = New Point(10, CInt(myLabelToTextBoxOffset + myTop + LabelToTextBoxOffset))
            analogCalScaleLabel(i).AutoSize = True

            analogCalOffsetLabel(i) = New Label
            analogFrame(i).Controls.Add(analogCalOffsetLabel(i))
            analogCalOffsetLabel(i).Text = "Offset (V)"
            analogCalOffsetLabel(i).Location = New Point(10, CInt(myLabelToTextBoxOffset + myTop * 2 + LabelToTextBoxOffset))
            analogCalOffsetLabel(i).AutoSize = True

            analogFilterLabel(i) = New Label
            analogFrame(i).Controls.Add(analogFilterLabel(i))
            analogFilterLabel(i).Text = "Filter"
            analogFilterLabel(i).Location = New Point(10, CInt(myLabelToTextBoxOffset + myTop * 3 + LabelToTextBoxOffset))
            analogFilterLabel(i).AutoSize = True

            analogVoltLabel1(i) = New Label
            analogFrame(i).Controls.Add(analogVoltLabel1(i))
            analogVoltLabel1(i).Text = "Voltage (V):"
            analogVoltLabel1(i).Location = New Point(10, CInt(myLabelToTextBoxOffset + myTop * 4 + LabelToTextBoxOffset))
            analogVoltLabel1(i).AutoSize = True

            analogVoltLabel2(i) = New Label
            analogFrame(i).Controls.Add(analogVoltLabel2(i))
            analogVoltLabel2(i).Text = ""
            analogVoltLabel2(i).Location = New Point(110, CInt(myLabelToTextBoxOffset + myTop * 4 + LabelToTextBoxOffset))
            analogVoltLabel2(i).AutoSize = True

            analogCalLabel1(i) = New Label
            analogFrame(i).Controls.Add(analogCalLabel1(i))
            analogCalLabel1(i).Text = "Calibrated Value:"
            analogCalLabel1(i).Location = New Point(10, CInt(myLabelToTextBoxOffset + myTop * 5 + LabelToTextBoxOffset))
            analogCalLabel1(i).AutoSize = True

            analogCalLabel2(i) = New Label
            analogFrame(i).Controls.Add(analogCalLabel2(i))
            analogCalLabel2(i).Text = ""
            analogCalLabel2(i).Location = New Point(110, CInt(myLabelToTextBoxOffset + myTop * 5 + LabelToTextBoxOffset))
            analogCalLabel2(i).AutoSize = True

            analogNameText(i) = New MyStringBox
            analogFrame(i).Controls.Add(analogNameText(i))
            analogNameText(i).Location = New Point(110, CInt(myLabelToTextBoxOffset))
            analogNameText(i).Width = 80
            analogNameText(i).TextAlign = HorizontalAlignment.Center
            analogNameText(i).Tag = CInt(i)
            AddHandler analogNameText(i).LostFocus, AddressOf Me.analogNameTextLostFocus

            analogCalScaleText(i) = New MyTextBox
            analogFrame(i).Controls.Add(analogCalScaleText(i))
            analogCalScaleText(i).Location = New Point(110, CInt(myLabelToTextBoxOffset + myTop))
            analogCalScaleText(i).Width = 80
            analogCalScaleText(i).TextAlign = HorizontalAlignment.Center
            analogCalScaleText(i).Tag = CInt(i)
            ' Bounds of -1000 to 1000 and a three-decimal format for the MyTextBox. The LostFocus
            ' handler reads the entered number through myValue.
            analogCalScaleText(i).myMaxValue = 1000
            analogCalScaleText(i).myMinValue = -1000
            analogCalScaleText(i).myFormat = "F3"

            analogCalOffsetText(i) = New MyTextBox
            analogFrame(i).Controls.Add(analogCalOffsetText(i))
            analogCalOffsetText(i).Location = New Point(110, CInt(myLabelToTextBoxOffset + myTop * 2))
            analogCalOffsetText(i).Width = 80
            analogCalOffsetText(i).TextAlign = HorizontalAlignment.Center
            analogCalOffsetText(i).Tag = CInt(i)
            analogCalOffsetText(i).myMaxValue = 1000
            analogCalOffsetText(i).myMinValue = -1000
            analogCalOffsetText(i).myFormat = "F3"

            analogFilterCombo(i) = New MyComboBox
            analogFrame(i).Controls.Add(analogFilterCombo(i))
            analogFilterCombo(i).Location = New Point(110, CInt(myLabelToTextBoxOffset + myTop * 3))
            analogFilterCombo(i).Tag = CInt(i)
            analogFilterCombo(i).Width = 80
            analogFilterCombo(i).MyFormatFlag = TextFormatFlags.HorizontalCenter
            ' Combo item positions map one-to-one onto the stored filter byte, so filterTypeArray
            ' order defines the meaning of engineData.analogChannelFilter. The
            ' SelectedIndexChanged handler is attached after the items are added, and no selection
            ' is made here.
            analogFilterCombo(i).Items.Clear()
            For j = 0 To UBound(filterTypeArray)
                analogFilterCombo(i).Items.Add(filterTypeArray(j))
            Next
            AddHandler analogCalScaleText(i).LostFocus, AddressOf Me.analogCalScaleTextLostFocus
            AddHandler analogCalOffsetText(i).LostFocus, AddressOf Me.analogCalOffsetTextLostFocus
            AddHandler analogFilterCombo(i).SelectedIndexChanged, AddressOf Me.analogFilterComboSelectedIndexChanged
        Next

        ' All four notices take the Calibrate button's top (58), so they occupy the place of the
        ' buttons that SetupWindow hides when the notices are shown.
        For i = 0 To UBound(rtdInfoLabel)
            rtdInfoLabel(i) = New Label
            With rtdInfoLabel(i)
                .AutoSize = True
                .Text = "This is an RTD Channel (" & myDegChar & "C)"
                .Location = New Point(10, analogCalButton(0).Top)
            End With
        Next
        analogFrame(0).Controls.Add(rtdInfoLabel(0))
        analogFrame(1).Controls.Add(rtdInfoLabel(1))
        analogFrame(5).Controls.Add(rtdInfoLabel(2))
        analogFrame(6).Controls.Add(rtdInfoLabel(3))

    End Sub

    ''' <summary>
    ''' Copies live readings into the labels each time it is called. The loops run to the upper
    ''' bounds of engineData's name arrays, so the control arrays must be at least that long.
    ''' </summary>
    Public Sub UpdateAnalogValues()
        Dim i As Integer
        Dim j As Integer

        For i = 0 To UBound(engineData.analogChannelName)
            ' The voltage label shows the channel's cal reading to two decimals. The calibrated
            ' label normally shows userValue.
            analogVoltLabel2(i).Text = realTimeData.userAnalog(i).cal.ToString("F2")
            Select Case i
                ' In thermistor mode, channel 4 shows the user1 temperature with no decimals and
                ' the unit chosen by systemTempType (0 is °F). For example, a cal of 85.4 shows
                ' "85 (°F)". Sensor type 0 leaves the label blank.
                Case 4
                    If engineData.user1TempEnable > 0 Then
                        If engineData.user1TempSensorType = 0 Then
                            analogCalLabel2(i).Text = ""
                        Else
                            If engineData.systemTempType = 0 Then
                                analogCalLabel2(i).Text = realTimeData.user1Temp.cal.ToString("F0") & " (" & myDegChar & "F)"
                            Else
                                analogCalLabel2(i).Text = realTimeData.user1Temp.cal.ToString("F0") & " (" & myDegChar & "C)"
                            End If
                        End If
                    Else
                        analogCalLabel2(i).Text = realTimeData.userAnalog(i).userValue.ToString("F2")
                    End If
                Case 6
                    If engineData.user2TempEnable > 0 Then
                        If engineData.user2TempSensorType = 0 Then
                            analogCalLabel2(i).Text = ""
                        Else
                            If engineData.systemTempType = 0 Then
                                analogCalLabel2(i).Text = realTimeData.user2Temp.cal.ToString("F0") & " (" & myDegChar & "F)"
                            Else
                                analogCalLabel2(i).Text = realTimeData.user2Temp.cal.ToString("F0") & " (" & myDegChar & "C)"
                            End If
                        End If
                    Else
                        analogCalLabel2(i).Text = realTimeData.userAnalog(i).userValue.ToString("F2")
                    End If
                Case Else
                    analogCalLabel2(i).Text = realTimeData.userAnalog(i).userValue.ToString("F2")
            End Select
        Next
        ' The Hz label takes the cal field and the calibrated label takes userValue, both to one
        ' decimal.
        For j = 0 To UBound(engineData.frequencyChannelName)
            frequencyCalLabel2(j).Text = realTimeData.digitalInputFrequency(j).userValue.ToString("F1")
            frequencyHzLabel2(j).Text = realTimeData.digitalInputFrequency(j).cal.ToString("F1")
        Next
    End Sub

    ''' <summary>
    ''' Decodes each channel's stored byte arrays back into engineData's string and Single fields
    ''' before displaying them. Any calValue not mirrored into calArray is therefore replaced here.
    ''' </summary>
    Private Sub UpdateAnalog()

        Dim i As Integer
        Dim k As Integer
        Dim myVisible As Boolean

        For k = 0 To UBound(engineData.analogChannelName)
            myVisible = True

            'Name
            engineData.analogChannelName(k).nameString = ByteArrayToString(engineData.analogChannelName(k).nameArray)
            engineData.analogChannelScale(k).calValue = ByteArrayToSingle(engineData.analogChannelScale(k).calArray)
            engineData.analogChannelOffset(k).calValue = ByteArrayToSingle(engineData.analogChannelOffset(k).calArray)
            ' Names are stored padded to 8 characters, so they are trimmed for display.
            analogNameText(k).Text = Trim(engineData.analogChannelName(k).nameString)
            analogCalScaleText(k).Text = Format(engineData.analogChannelScale(k).calValue, "F3")
            analogCalOffsetText(k).Text = Format(engineData.analogChannelOffset(k).calValue, "F3")

            analogNameLabel(k).Visible = myVisible
            analogNameText(k).Visible = myVisible
            ' Scale and offset are always hidden on this form; their space is taken by the
            ' Calibrate button.
            analogCalOffsetLabel(k).Visible = False
            analogCalOffsetText(k).Visible = False
            analogCalScaleLabel(k).Visible = False
            analogCalScaleText(k).Visible = False
            analogVoltLabel1(k).Visible = myVisible
            analogVoltLabel2(k).Visible = myVisible
            analogCalLabel1(k).Visible = myVisible
            analogCalLabel2(k).Visible = myVisible

            ' Setting SelectedIndex raises analogFilterComboSelectedIndexChanged, which writes
            ' only if the value differs. The stored byte must be a valid item index, or the
            ' assignment throws ArgumentOutOfRangeException.
            analogFilterCombo(k).SelectedIndex = CInt(engineData.analogChannelFilter(k))
        Next

    End Sub

    ''' <summary>
    ''' Builds four frequency frames in a row below the two analog rows. Each frame has fixed inner
    ''' rows: Enable at 15, then name, scale, filter, Hz and calibrated value at 40, 65, 90, 115 and
    ''' 140.
    ''' </summary>
    Private Sub SetupFrequency()

        Dim i As Integer
        Dim j As Integer
        Dim myControlHeight As Integer = 175
        Dim myControlWidth As Integer = 200
        Dim myYSpace As Integer = 10
        Dim myXSpace As Integer = 10
        Dim myTop As Integer
        Dim myLeft As Integer
        Dim myCenter As Integer
        Dim myLabelToTextBoxOffset As Integer
        Dim myCalTop As Integer
        Dim myAnalogShift As Integer

        ' With analogFrame(0).Top at 35 the shift is 25, so every frequency frame top is 10 + 2 *
        ' 185 + 25 = 405. Frame i sits at x = 10 + 210i.
        myAnalogShift = analogFrame(0).Top - 10

        For i = 0 To 3
            frequencyFrame(i) = New MyFrameBox
            Me.Controls.Add(frequencyFrame(i))
            frequencyFrame(i).Font = New Font("Arial", fontSize8, FontStyle.Regular)
            frequencyFrame(i).Location = New Point(myXSpace + (myXSpace + myControlWidth) * i, myYSpace + 2 * (myYSpace + myControlHeight) + myAnalogShift)
            frequencyFrame(i).Width = myControlWidth
            frequencyFrame(i).Height = myControlHeight
            frequencyFrame(i).Text = "Digital Input # " & CStr(i + 1) & " - Frequency "
        Next
        For i = 0 To 3
            frequencyEnable(i) = New CheckBox
            frequencyFrame(i).Controls.Add(frequencyEnable(i))
            frequencyEnable(i).Location = New Point(10, 15)
            frequencyEnable(i).Text = "Enable"
            frequencyEnable(i).Tag = CInt(i)
            AddHandler frequencyEnable(i).CheckedChanged, AddressOf Me.frequencyEnableCheckChanged

            frequencyNameLabel(i) = New Label
            frequencyFrame(i).Controls.Add(frequencyNameLabel(i))
            frequencyNameLabel(i).Text = "Name"
            frequencyNameLabel(i).Location = New Point(10, 40)
            frequencyNameLabel(i).AutoSize = True

            frequencyCalScaleLabel(i) = New Label
            frequencyFrame(i).Controls.Add(frequencyCalScaleLabel(i))
            frequencyCalScaleLabel(i).Text = "Scale (Units/Hz)"
            frequencyCalScaleLabel(i).Location = New Point(10, 65)
            frequencyCalScaleLabel(i).AutoSize = True

            frequencyHzLabel1(i) = New Label
            frequencyFrame(i).Controls.Add(frequencyHzLabel1(i))
            frequencyHzLabel1(i).Text = "Frequency (Hz):"
            frequencyHzLabel1(i).Location = New Point(10, 115)
            frequencyHzLabel1(i).AutoSize = True

            frequencyHzLabel2(i) = New Label
            frequencyFrame(i).Controls.Add(frequencyHzLabel2(i))
            frequencyHzLabel2(i).Text = ""
            frequencyHzLabel2(i).Location = New Point(110, 115)
            frequencyHzLabel2(i).AutoSize = True

            frequencyCalLabel1(i) = New Label
            frequencyFrame(i).Controls.Add(frequencyCalLabel1(i))
            frequencyCalLabel1(i).Text = "Calibrated Value:"
            frequencyCalLabel1(i).Location = New Point(10, 140)
            frequencyCalLabel1(i).AutoSize = True

            frequencyCalLabel2(i) = New Label
            frequencyFrame(i).Controls.Add(frequencyCalLabel2(i))
            frequencyCalLabel2(i).Text = ""
            frequencyCalLabel2(i).Location = New Point(110, 140)
            frequencyCalLabel2(i).AutoSize = True

            frequencyNameText(i) = New MyStringBox
            frequencyFrame(i).Controls.Add(frequencyNameText(i))
            frequencyNameText(i).Location = New Point(110, 40)
            frequencyNameText(i).Width = 80
            frequencyNameText(i).TextAlign = HorizontalAlignment.Center
            frequencyNameText(i).Tag = CInt(i)
            AddHandler frequencyNameText(i).LostFocus, AddressOf Me.frequencyNameTextLostFocus

            frequencyCalScaleText(i) = New MyTextBox
            frequencyFrame(i).Controls.Add(frequencyCalScaleText(i))
            frequencyCalScaleText(i).Location = New Point(110, 65)
            frequencyCalScaleText(i).Width = 80
            frequencyCalScaleText(i).TextAlign = HorizontalAlignment.Center
            frequencyCalScaleText(i).Tag = CInt(i)
            frequencyCalScaleText(i).myMinValue = -1000
            frequencyCalScaleText(i).myMaxValue = 1000
            frequencyCalScaleText(i).myFormat = "F3"

            frequencyFilterLabel(i) = New Label
            frequencyFrame(i).Controls.Add(frequencyFilterLabel(i))
            frequencyFilterLabel(i).Text = "Filter"
            frequencyFilterLabel(i).Location = New Point(10, CInt(90 + LabelToTextBoxOffset))
            frequencyFilterLabel(i).AutoSize = True

            frequencyFilterCombo(i) = New MyComboBox
            frequencyFrame(i).Controls.Add(frequencyFilterCombo(i))
            frequencyFilterCombo(i).Location = New Point(110, 90)
            frequencyFilterCombo(i).Tag = CInt(i)
            frequencyFilterCombo(i).Width = 80
            frequencyFilterCombo(i).MyFormatFlag = TextFormatFlags.HorizontalCenter
            frequencyFilterCombo(i).Items.Clear()
            For j = 0 To UBound(filterTypeArray)
                frequencyFilterCombo(i).Items.Add(filterTypeArray(j))
            Next
            AddHandler frequencyCalScaleText(i).LostFocus, AddressOf Me.FrequencyCalScaleTextLostFocus
            AddHandler frequencyFilterCombo(i).SelectedIndexChanged, AddressOf Me.frequencyFilterComboSelectedIndexChanged
        Next
        ' Only the first two digital inputs are shown; frames 2 and 3 are still built and updated.
        frequencyFrame(2).Visible = False
        frequencyFrame(3).Visible = False

    End Sub

    ''' <summary>
    ''' Works in two passes. The first pass sets each Enable box and the frame's enabled state from
    ''' the input type. The second shows and loads the detail fields only for checked boxes.
    ''' </summary>
    Public Sub UpdateFrequency()
        Dim i As Integer
        Dim myByte As Byte
        Dim myVisible As Boolean

        For i = 0 To UBound(engineData.frequencyChannelName)
            ' A box is checked only when the input type is FREQUENCY and bit i of
            ' frequencyChannelEnable is set. For example, with an enable byte of 3 and both inputs
            ' set to FREQUENCY, boxes 0 and 1 are checked. Assigning Checked raises
            ' frequencyEnableCheckChanged for each box whose state changes.
            If engineData.digitalInputType(i) = DIGITAL_INPUT_TYPE_FREQUENCY Then
                myByte = CByte(2 ^ i)
                If (engineData.frequencyChannelEnable And myByte) Then
                    frequencyEnable(i).Checked = True
                Else
                    frequencyEnable(i).Checked = False
                End If
                frequencyFrame(i).Enabled = True
            Else
                frequencyEnable(i).Checked = False
                ' A frame stays usable for OFF as well as FREQUENCY. Any other type disables the
                ' whole frame, so the Enable box cannot take over an input that is configured
                ' another way.
                If engineData.digitalInputType(i) = DIGITAL_INPUT_TYPE_OFF Then
                    frequencyFrame(i).Enabled = True
                Else
                    frequencyFrame(i).Enabled = False
                End If
            End If
        Next

        For i = 0 To UBound(engineData.frequencyChannelName)
            If frequencyEnable(i).Checked = True Then
                myVisible = True
                ' Names and scales are decoded from their byte arrays only for enabled inputs, and
                ' they are shown only for those inputs.
                engineData.frequencyChannelName(i).nameString = ByteArrayToString(engineData.frequencyChannelName(i).nameArray)
                engineData.frequencyChannelScale(i).calValue = ByteArrayToSingle(engineData.frequencyChannelScale(i).calArray)
                frequencyNameText(i).Text = Trim(engineData.frequencyChannelName(i).nameString)
                frequencyCalScaleText(i).Text = Format(engineData.frequencyChannelScale(i).calValue, "F3")

            Else
                myVisible = False
            End If
            frequencyCalScaleLabel(i).Visible = myVisible
            frequencyCalScaleText(i).Visible = myVisible
            frequencyNameLabel(i).Visible = myVisible
            frequencyNameText(i).Visible = myVisible
            frequencyHzLabel1(i).Visible = myVisible
            frequencyHzLabel2(i).Visible = myVisible
            frequencyCalLabel1(i).Visible = myVisible
            frequencyCalLabel2(i).Visible = myVisible
            frequencyFilterCombo(i).Visible = myVisible
            frequencyFilterLabel(i).Visible = myVisible

            ' Filter selection is loaded even for hidden fields, so the combo is correct when the
            ' input is re-enabled.
            frequencyFilterCombo(i).SelectedIndex = CInt(engineData.frequencyChannelFilter(i))
        Next
    End Sub

    ''' <summary>
    ''' Toggles an input only between OFF and FREQUENCY; other types are left unchanged. After any
    ''' change it rebuilds the enable bitmask from all four boxes and refreshes the frame.
    ''' </summary>
    Private Sub frequencyEnableCheckChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim myIndex As Integer
        Dim HasChangedFlag As Boolean = False
        Dim myByte As Byte
        Dim myCheckBox As CheckBox
        Dim i As Integer

        If setupFlag = False Then
            myCheckBox = CType(sender, CheckBox)
            myIndex = CInt(myCheckBox.Tag)

            If myCheckBox.Checked = True Then
                If engineData.digitalInputType(myIndex) = DIGITAL_INPUT_TYPE_OFF Then
                    engineData.digitalInputType(myIndex) = DIGITAL_INPUT_TYPE_FREQUENCY
                    WriteDigitalArrays()
                    HasChangedFlag = True
                End If
            Else
                If engineData.digitalInputType(myIndex) = DIGITAL_INPUT_TYPE_FREQUENCY Then
                    engineData.digitalInputType(myIndex) = DIGITAL_INPUT_TYPE_OFF
                    WriteDigitalArrays()
                    HasChangedFlag = True
                End If
            End If
            ' The mask is rebuilt from the four boxes, one bit per input. For example, boxes 0 and
            ' 1 checked give 1 + 2 = 3.
            If HasChangedFlag = True Then
                myByte = 0
                For i = 0 To 3
                    If frequencyEnable(i).Checked = True Then
                        myByte += 2 ^ i
                    End If
                Next
                engineData.frequencyChannelEnable = myByte
                WriteUserData()
            End If

            ' Runs even when nothing changed, so the detail fields follow the box state.
            UpdateFrequency()
        End If
    End Sub

    ''' <summary>
    ''' Maps checkbox 0 to user1TempEnable and checkbox 1 to user2TempEnable, refusing thermistor
    ''' mode on channels that lambda or barometer settings already use.
    ''' </summary>
    Private Sub userTempCheckChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim myIndex As Integer = CInt(CType(sender, CheckBox).Tag)
        Dim myByte As Byte

        Debug.Print("Index " & CStr(myIndex))
        If setupFlag = False Then
            If userTempCheck(myIndex).Checked = True Then
                myByte = 1
            Else
                myByte = 0
            End If
            If myIndex = 0 Then
                ' Unchecking the box here raises this handler again with the box cleared. That
                ' nested call finds a 0 and writes only if engineData still holds 1.
                If engineData.lambda1SensorChannel = 5 Or engineData.lambda2SensorChannel = 5 Or engineData.barometerChannel = 6 Then
                    If myByte = 1 Then
                        myByte = 0
                        userTempCheck(0).Checked = False
                        frmMain.myMsgBox("Analog Channel 5 can not be used as a thermistor while confiured as lambda or barometer!", myMsgBoxType.Ok)
                    End If
                End If
                ' WriteSetupBlock is called only on a real change, so the echo of setupEnable
                ' assigning Checked from engineData causes no write.
                If myByte <> engineData.user1TempEnable Then
                    engineData.user1TempEnable = myByte
                    WriteSetupBlock()
                End If
            Else
                If engineData.lambda1SensorChannel = 7 Or engineData.lambda2SensorChannel = 7 Or engineData.barometerChannel = 8 Then
                    If myByte = 1 Then
                        myByte = 0
                        userTempCheck(1).Checked = False
                        frmMain.myMsgBox("Analog Channel 7 can not be used as a thermistor while confiured as lambda or barometer!", myMsgBoxType.Ok)
                    End If
                End If
                If myByte <> engineData.user2TempEnable Then
                    engineData.user2TempEnable = myByte
                    WriteSetupBlock()
                End If
            End If
            ' Re-derives every thermistor-related visibility and position from engineData after
            ' the change.
            setupEnable()
        End If
    End Sub

    ''' <summary>
    ''' Drives the checkboxes and both thermistor channels from engineData.user1TempEnable and
    ''' user2TempEnable. Any nonzero value counts as enabled.
    ''' </summary>
    Private Sub setupEnable()

        Dim Index As Integer
        Dim user1Disable As Boolean
        Dim user2Disable As Boolean
        Dim myLeft As Integer
        Dim myTop As Integer

        If engineData.user1TempEnable = 0 Then
            user1Disable = True
            ' Assigning Checked raises userTempCheckChanged; it finds engineData already equal and
            ' writes nothing.
            userTempCheck(0).Checked = False
        Else
            user1Disable = False
            userTempCheck(0).Checked = True
        End If
        If engineData.user2TempEnable = 0 Then
            user2Disable = True
            userTempCheck(1).Checked = False
        Else
            user2Disable = False
            userTempCheck(1).Checked = True
        End If

        Index = 4
        analogCalOffsetLabel(Index).Visible = False
        analogCalOffsetText(Index).Visible = False
        analogCalScaleLabel(Index).Visible = False
        analogCalScaleText(Index).Visible = False
        ' The Calibrate button and voltage row of channel 4 appear only in plain analog mode;
        ' scale and offset stay hidden in both modes.
        analogCalButton(Index).Visible = user1Disable
        analogVoltLabel1(Index).Visible = user1Disable
        analogVoltLabel2(Index).Visible = user1Disable

        Index = 6
        analogCalOffsetLabel(Index).Visible = False
        analogCalOffsetText(Index).Visible = False
        analogCalScaleLabel(Index).Visible = False
        analogCalScaleText(Index).Visible = False
        analogCalButton(Index).Visible = user2Disable
        analogVoltLabel1(Index).Visible = user2Disable
        analogVoltLabel2(Index).Visible = user2Disable

        ' Combos, buttons and labels follow the enable flags. The label visibility set here is
        ' refined afterwards by UpdateUser1 and UpdateUser2, which hide the labels when the sensor
        ' type is 0.
        For Index = 0 To 2
            user1Combo.Visible = Not user1Disable
            user2Combo.Visible = Not user2Disable
            user1label(Index).Visible = Not user1Disable
            user2label(Index).Visible = Not user2Disable
            user1Button.Visible = Not user1Disable
            user2Button.Visible = Not user2Disable
        Next


        ' In thermistor mode the filter row moves down to y = 145. It sits below the sensor combo
        ' at 45 and the three calibration labels at 70, 95 and 120, which together replace the
        ' calibrated-value row.
        If user1Disable = False Then
            UpdateUser1()

            analogFrame(4).Text = "Analog Input #" & CStr(4 + 1) & " - Thermistor "
            analogFilterLabel(4).Location = New Point(10, CInt(145 + LabelToTextBoxOffset))
            analogFilterCombo(4).Location = New Point(110, 145)
            analogCalLabel1(4).Visible = False
            analogCalLabel2(4).Visible = False
            analogCalButton(4).Visible = False
        Else
            ' Back in plain mode the filter returns to y = 95, which is row 3 of the SetupAnalog
            ' layout (20 + 3 * 25).
            analogFrame(4).Text = "Analog Input #" & CStr(4 + 1) & " "
            analogFilterLabel(4).Location = New Point(10, CInt(95 + LabelToTextBoxOffset))
            analogFilterCombo(4).Location = New Point(110, 95)
            analogCalLabel1(4).Visible = True
            analogCalLabel2(4).Visible = True
            analogCalButton(4).Visible = True
        End If
        If user2Disable = False Then
            UpdateUser2()

            analogFrame(6).Text = "Analog Input #" & CStr(6 + 1) & " - Thermistor "
            analogFilterLabel(6).Location = New Point(10, CInt(145 + LabelToTextBoxOffset))
            analogFilterCombo(6).Location = New Point(110, 145)
            analogCalLabel1(6).Visible = False
            analogCalLabel2(6).Visible = False
            analogCalButton(6).Visible = False
        Else
            analogFrame(6).Text = "Analog Input #" & CStr(6 + 1) & " "
            analogFilterLabel(6).Location = New Point(10, CInt(95 + LabelToTextBoxOffset))
            analogFilterCombo(6).Location = New Point(110, 95)
            analogCalLabel1(6).Visible = True
            analogCalLabel2(6).Visible = True
            analogCalButton(6).Visible = True
        End If
    End Sub

    ''' <summary>
    ''' No setupFlag test here. The handler also runs when UpdateFrequency sets SelectedIndex, but
    ''' it writes only when the byte differs. SelectedIndex must be 0 to 255, because CByte of -1
    ''' throws.
    ''' </summary>
    Private Sub frequencyFilterComboSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim Index As Integer = CInt(CType(sender, MyComboBox).Tag)
        Dim myByte As Byte

        myByte = CByte(frequencyFilterCombo(Index).SelectedIndex)
        If engineData.frequencyChannelFilter(Index) <> myByte Then
            engineData.frequencyChannelFilter(Index) = myByte
            WriteSetupBlock()
        End If
    End Sub

    ''' <summary>
    ''' Same rule for analog filters: it runs on programmatic loads too and writes WriteSetupBlock
    ''' only on a real change.
    ''' </summary>
    Private Sub analogFilterComboSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim Index As Integer = CInt(CType(sender, MyComboBox).Tag)
        Dim myByte As Byte

        myByte = CByte(analogFilterCombo(Index).SelectedIndex)
        If engineData.analogChannelFilter(Index) <> myByte Then
            engineData.analogChannelFilter(Index) = myByte
            WriteSetupBlock()
        End If
    End Sub

    ''' <summary>
    ''' Copies the parsed value into calValue and re-encodes it into calArray before WriteUserData.
    ''' UpdateAnalog rebuilds calValue from calArray, so the array must be kept in step or the edit
    ''' would be lost on the next refresh.
    ''' </summary>
    Private Sub analogCalScaleTextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim myIndex As Integer
        Dim myTextBox As MyTextBox

        If setupFlag = False Then
            myTextBox = CType(sender, MyTextBox)
            myIndex = CInt(myTextBox.Tag)
            If engineData.analogChannelScale(myIndex).calValue <> analogCalScaleText(myIndex).myValue Then
                engineData.analogChannelScale(myIndex).calValue = analogCalScaleText(myIndex).myValue
                engineData.analogChannelScale(myIndex).calArray = SingleToByteArray(engineData.analogChannelScale(myIndex).calValue)
                WriteUserData()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same pattern as the scale handler, applied to the offset Single and its byte array.
    ''' </summary>
    Private Sub analogCalOffsetTextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim myIndex As Integer
        Dim myTextBox As MyTextBox

        If setupFlag = False Then
            myTextBox = CType(sender, MyTextBox)
            myIndex = CInt(myTextBox.Tag)
            If engineData.analogChannelOffset(myIndex).calValue <> analogCalOffsetText(myIndex).myValue Then
                engineData.analogChannelOffset(myIndex).calValue = analogCalOffsetText(myIndex).myValue
                engineData.analogChannelOffset(myIndex).calArray = SingleToByteArray(engineData.analogChannelOffset(myIndex).calValue)
                WriteUserData()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same value-and-byte-array update for a frequency channel's scale.
    ''' </summary>
    Private Sub FrequencyCalScaleTextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim myIndex As Integer
        Dim myTextBox As MyTextBox

        If setupFlag = False Then
            myTextBox = CType(sender, MyTextBox)
            myIndex = CInt(myTextBox.Tag)
            If engineData.frequencyChannelScale(myIndex).calValue <> frequencyCalScaleText(myIndex).myValue Then
                engineData.frequencyChannelScale(myIndex).calValue = frequencyCalScaleText(myIndex).myValue
                engineData.frequencyChannelScale(myIndex).calArray = SingleToByteArray(engineData.frequencyChannelScale(myIndex).calValue)
                WriteUserData()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Normalizes the entry to exactly 8 characters before comparing. For example, "Engine oil
    ''' temp" becomes "Engine o", and "RPM" is extended to 8 by pad. Only a changed name is stored
    ''' and written, and visible name consumers are refreshed.
    ''' </summary>
    Private Sub analogNameTextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim myIndex As Integer
        Dim myString As String
        Dim myMyStringBox As MyStringBox
        Dim j As Integer
        Dim i As Integer

        If setupFlag = False Then
            myMyStringBox = CType(sender, MyStringBox)
            myIndex = CInt(myMyStringBox.Tag)
            myString = myMyStringBox.Text
            myString = Trim(myString)
            If Len(myString) < 8 Then
                myString = pad(myString, 8)
            Else
                myString = Strings.Left(myString, 8)
            End If

            ' The comparison is made against the stored padded string, so retyping the same name
            ' with extra spaces writes nothing.
            If engineData.analogChannelName(myIndex).nameString <> myString Then
                engineData.analogChannelName(myIndex).nameString = myString
                engineData.analogChannelName(myIndex).nameArray = StringToByteArray(myString)
                WriteUserData()
                If frmDataAcquisitionChannel.Visible = True Then
                    frmDataAcquisitionChannel.updateValues()
                End If
                ' Every visible display form rebuilds its name list so the new channel name
                ' appears at once.
                For j = 0 To UBound(frmMain.frmDisplayArray)
                    If frmMain.frmDisplayArray(j).Visible = True Then
                        frmMain.frmDisplayArray(j).createDisplayNameArray()
                    End If
                Next
            End If
            ' The box always shows the trimmed form and other forms are refreshed, even when the
            ' name did not change.
            analogNameText(myIndex).Text = Trim(myString)
            updateAllFormsWithUserNames()
        End If
    End Sub

    ''' <summary>
    ''' Uses the same 8-character rule for frequency names. The sender is cast to TextBox, which
    ''' works because MyStringBox boxes are passed in. On a change it refreshes only the data
    ''' acquisition form.
    ''' </summary>
    Private Sub frequencyNameTextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim myIndex As Integer
        Dim myString As String
        Dim myForm As TextBox

        If setupFlag = False Then
            myForm = CType(sender, TextBox)
            myIndex = CInt(myForm.Tag)
            myString = myForm.Text

            myString = Trim(myString)
            If Len(myString) < 8 Then
                myString = pad(myString, 8)
            Else
                myString = Strings.Left(myString, 8)
            End If

            If engineData.frequencyChannelName(myIndex).nameString <> myString Then
                engineData.frequencyChannelName(myIndex).nameString = myString
                engineData.frequencyChannelName(myIndex).nameArray = StringToByteArray(myString)
                WriteUserData()
                If frmDataAcquisitionChannel.Visible = True Then
                    frmDataAcquisitionChannel.updateValues()
                End If
            End If
            frequencyNameText(myIndex).Text = Trim(myString)
        End If
    End Sub

    ''' <summary>
    ''' Builds the thermistor 2 widgets inside analogFrame(6). Its combo selection is set before the
    ''' handler is attached, so the initial selection causes no write.
    ''' </summary>
    Private Sub SetupUser2()
        Dim i As Integer
        Dim myTop As Integer
        Dim myOffset As Integer
        Dim j As Integer

        user2Combo = New MyComboBox
        analogFrame(6).Controls.Add(user2Combo)
        user2Combo.Location = New Point(10, 20)
        user2Combo.Width = analogFrame(6).Width - 20
        user2Combo.MyFormatFlag = TextFormatFlags.HorizontalCenter
        user2Combo.Items.Clear()
        For j = 0 To UBound(tempSensorArray)
            user2Combo.Items.Add(tempSensorArray(j).ToString)
        Next
        user2Combo.SelectedIndex = CInt(engineData.user2TempSensorType)
        AddHandler user2Combo.SelectedIndexChanged, AddressOf Me.User2ComboSelectedIndexChanged

        For j = 0 To 2
            user2label(j) = New Label
            analogFrame(6).Controls.Add(user2label(j))
            user2label(j).AutoSize = True
        Next

        user2Button = New Button
        analogFrame(6).Controls.Add(user2Button)
        With user2Button
            .Width = 60
            .Text = "Calibrate"
            AddHandler .Click, AddressOf Me.user2ButtonClick
        End With
        myTop = 20
        myOffset = 25
        ' The final combo position is (10, 45). The labels go to y = 20 + 25 * (j + 2) +
        ' LabelToTextBoxOffset, which is 70, 95 and 120 plus the offset.
        user2Combo.Location = New Point(10, myTop + myOffset)
        user2Combo.Width = analogFrame(4).Width - 20
        For j = 0 To 2
            user2label(j).Location = New Point(10, CInt(myTop + myOffset * (j + 2) + LabelToTextBoxOffset))
        Next
        ' The button is right-aligned in the 200-wide frame at x = 200 - 60 - 5 = 135 and sits 2
        ' pixels above the middle label.
        user2Button.Location = New Point(analogFrame(6).Width - user2Button.Width - 5, user2label(1).Top - 2)

    End Sub

    ''' <summary>
    ''' Mirrors SetupUser2 for thermistor 1 in analogFrame(4), with the same positions and the
    ''' initial selection set before the handler is attached.
    ''' </summary>
    Private Sub SetupUser1()
        Dim i As Integer
        Dim myTop As Integer
        Dim myOffset As Integer
        Dim j As Integer

        user1Combo = New MyComboBox
        analogFrame(4).Controls.Add(user1Combo)
        user1Combo.MyFormatFlag = TextFormatFlags.HorizontalCenter
        user1Combo.Items.Clear()
        For j = 0 To UBound(tempSensorArray)
            user1Combo.Items.Add(tempSensorArray(j).ToString)
        Next
        user1Combo.SelectedIndex = CInt(engineData.user1TempSensorType)
        AddHandler user1Combo.SelectedIndexChanged, AddressOf Me.User1ComboSelectedIndexChanged

        For j = 0 To 2
            user1label(j) = New Label
            analogFrame(4).Controls.Add(user1label(j))
            user1label(j).AutoSize = True
        Next

        user1Button = New Button
        analogFrame(4).Controls.Add(user1Button)
        With user1Button
            .Width = 60
            .Text = "Calibrate"
            AddHandler .Click, AddressOf Me.user1ButtonClick
        End With
        myTop = 20
        myOffset = 25
        user1Combo.Location = New Point(10, myTop + myOffset)
        user1Combo.Width = analogFrame(4).Width - 20

        For j = 0 To 2
            user1label(j).Location = New Point(10, CInt(myTop + myOffset * (j + 2) + LabelToTextBoxOffset))
        Next
        user1Button.Location = New Point(analogFrame(4).Width - user1Button.Width - 5, user1label(1).Top - 2)

    End Sub

    ''' <summary>
    ''' When the sensor type changes, the thermistor 1 slot (index 2) is updated in this order: the
    ''' preset resistances are chosen first, then the temperature table is computed from them and
    ''' written, then the setup block is written. The labels are refreshed even when nothing
    ''' changed.
    ''' </summary>
    Private Sub User1ComboSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        If setupFlag = False Then
            If engineData.user1TempSensorType <> user1Combo.SelectedIndex Then
                engineData.user1TempSensorType = CByte(user1Combo.SelectedIndex)
                pickThermistorResistance(engineData.user1TempSensorType, 2)
                ComputeTemperatureArray(engineData.user1TempSensorType, 2)
                WriteTemperatureArray(2)
                WriteSetupBlock()
            End If
            UpdateUser1()
        End If
    End Sub

    ''' <summary>
    ''' Same sequence as User1ComboSelectedIndexChanged for thermistor 2, using slot index 3.
    ''' </summary>
    Private Sub User2ComboSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        If setupFlag = False Then
            If engineData.user2TempSensorType <> user2Combo.SelectedIndex Then
                engineData.user2TempSensorType = CByte(user2Combo.SelectedIndex)
                pickThermistorResistance(engineData.user2TempSensorType, 3)
                ComputeTemperatureArray(engineData.user2TempSensorType, 3)
                WriteTemperatureArray(3)
                WriteSetupBlock()
            End If
            UpdateUser2()
        End If
    End Sub


    ''' <summary>
    ''' Tag 0 to 2 selects a calibration point of slot 2. Convert.ToUInt16 rounds the entry and
    ''' throws outside 0 to 65535. If ComputeTemperatureArray returns False, the old resistance is
    ''' restored, written back and redisplayed.
    ''' </summary>
    Private Sub User1TextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim i As Integer
        Dim j As Integer
        Dim myUShort As UShort
        Dim myUShort1 As UShort
        Dim myForm As MyTextBox
        Dim myFlag As Boolean

        If setupFlag = False Then
            myForm = CType(sender, MyTextBox)
            j = CInt(myForm.Tag)

            Select Case j
                Case 0 To 2
                    i = j
                    myUShort1 = Convert.ToUInt16(myForm.SingleValue)
                    myUShort = engineData.tempSensorResistance(2, i)
                    If myUShort1 <> engineData.tempSensorResistance(2, i) Then
                        engineData.tempSensorResistance(2, i) = myUShort1
                        WriteSetupBlock()
                        myFlag = ComputeTemperatureArray(engineData.user1TempSensorType, 2)
                        If myFlag = True Then
                            WriteTemperatureArray(2)
                        Else
                            engineData.tempSensorResistance(2, i) = myUShort
                            WriteSetupBlock()
                            UpdateUser1()
                        End If
                    End If
                Case Else
                    MsgBox("Not Defined")
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Same edit-and-rollback sequence as User1TextLostFocus, applied to slot 3 and thermistor 2.
    ''' </summary>
    Private Sub User2TextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim i As Integer
        Dim j As Integer
        Dim myUShort As UShort
        Dim myUShort1 As UShort
        Dim myForm As MyTextBox
        Dim myFlag As Boolean

        If setupFlag = False Then
            myForm = CType(sender, MyTextBox)
            j = CInt(myForm.Tag)

            Select Case j
                Case 0 To 2
                    i = j
                    myUShort1 = Convert.ToUInt16(myForm.SingleValue)
                    myUShort = engineData.tempSensorResistance(3, i)
                    If myUShort1 <> engineData.tempSensorResistance(3, i) Then
                        engineData.tempSensorResistance(3, i) = myUShort1
                        WriteSetupBlock()
                        myFlag = ComputeTemperatureArray(engineData.user2TempSensorType, 3)
                        If myFlag = True Then
                            WriteTemperatureArray(3)
                        Else
                            engineData.tempSensorResistance(3, i) = myUShort
                            WriteSetupBlock()
                            UpdateUser2()
                        End If
                    End If
                Case Else
                    MsgBox("Not Defined")
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Shows the three calibration points of slot 2. Labels are hidden for sensor type 0 and
    ''' enabled only for type 1, so other types show them greyed.
    ''' </summary>
    Private Sub UpdateUser1()
        Dim myFlag As Boolean
        Dim i As Integer

        user1Combo.Visible = True
        If engineData.user1TempSensorType = 0 Then
            myFlag = False
        Else
            myFlag = True
        End If
        For i = 0 To 2
            user1label(i).Visible = myFlag
        Next

        ' 32, 68 and 176 °F are the same points as 0, 20 and 80 °C, so only the unit changes. The
        ' stored values are converted to ohms by EcuUnitsToTempResistance.
        If engineData.systemTempType = 0 Then
            user1label(0).Text = " 32 (" & myDegChar & "F) ~ " & EcuUnitsToTempResistance(engineData.tempSensorResistance(2, 0)) & " Ohms"
            user1label(1).Text = " 68 (" & myDegChar & "F) ~ " & EcuUnitsToTempResistance(engineData.tempSensorResistance(2, 1)) & " Ohms"
            user1label(2).Text = "176 (" & myDegChar & "F) ~ " & EcuUnitsToTempResistance(engineData.tempSensorResistance(2, 2)) & " Ohms"
        Else
            user1label(0).Text = " 0 (" & myDegChar & "C) ~ " & EcuUnitsToTempResistance(engineData.tempSensorResistance(2, 0)) & " Ohms"
            user1label(1).Text = "20 (" & myDegChar & "C) ~ " & EcuUnitsToTempResistance(engineData.tempSensorResistance(2, 1)) & " Ohms"
            user1label(2).Text = "80 (" & myDegChar & "C) ~ " & EcuUnitsToTempResistance(engineData.tempSensorResistance(2, 2)) & " Ohms"
        End If

        user1Combo.SelectedIndex = CInt(engineData.user1TempSensorType)

        If engineData.user1TempSensorType = 1 Then
            myFlag = True
        Else
            myFlag = False
        End If
        For i = 0 To 2
            user1label(i).Enabled = myFlag
        Next
    End Sub

    ''' <summary>
    ''' Mirrors UpdateUser1 for slot 3 and the user2 widgets.
    ''' </summary>
    Private Sub UpdateUser2()
        Dim myFlag As Boolean
        Dim i As Integer

        If engineData.user2TempSensorType = 0 Then
            myFlag = False
        Else
            myFlag = True
        End If
        For i = 0 To 2
            user2label(i).Visible = myFlag
        Next

        If engineData.systemTempType = 0 Then
            user2label(0).Text = " 32 (" & myDegChar & "F) ~ " & EcuUnitsToTempResistance(engineData.tempSensorResistance(3, 0)) & " Ohms"
            user2label(1).Text = " 68 (" & myDegChar & "F) ~" & EcuUnitsToTempResistance(engineData.tempSensorResistance(3, 1)) & " Ohms"
            user2label(2).Text = "176 (" & myDegChar & "F) ~" & EcuUnitsToTempResistance(engineData.tempSensorResistance(3, 2)) & " Ohms"
        Else
            user2label(0).Text = " 0 (" & myDegChar & "C) ~" & EcuUnitsToTempResistance(engineData.tempSensorResistance(3, 0)) & " Ohms"
            user2label(1).Text = "20 (" & myDegChar & "C) ~" & EcuUnitsToTempResistance(engineData.tempSensorResistance(3, 1)) & " Ohms"
            user2label(2).Text = "80 (" & myDegChar & "C) ~" & EcuUnitsToTempResistance(engineData.tempSensorResistance(3, 2)) & " Ohms"
        End If

        user2Combo.SelectedIndex = CInt(engineData.user2TempSensorType)

        If engineData.user2TempSensorType = 1 Then
            myFlag = True
        Else
            myFlag = False
        End If
        For i = 0 To 2
            user2label(i).Enabled = myFlag
        Next
    End Sub

    ''' <summary>
    ''' thermistorCalIndex must be set before the modal frmSensor1 opens; it tells the dialog which
    ''' slot to edit. The labels are refreshed after it closes.
    ''' </summary>
    Private Sub user1ButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)

        thermistorCalIndex = 2
        frmSensor1.ShowDialog(Me)
        UpdateUser1()
    End Sub

    ''' <summary>
    ''' Same as user1ButtonClick, with slot 3.
    ''' </summary>
    Private Sub user2ButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)

        thermistorCalIndex = 3
        frmSensor1.ShowDialog(Me)
        UpdateUser2()
    End Sub

    ''' <summary>
    ''' Opens the per-channel calibration dialog with the channel index from the button Tag and the
    ''' stored name. Afterwards it refreshes names everywhere and disposes the dialog, because a
    ''' form shown with ShowDialog is not disposed when it closes.
    ''' </summary>
    Private Sub analogCalButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim myIndex As Byte
        Dim myName As String
        Dim myForm As frmSetupUserData1
        Dim myButton As Button

        myButton = CType(sender, Button)
        myIndex = CByte(myButton.Tag)
        myName = engineData.analogChannelName(myIndex).nameString

        myForm = New frmSetupUserData1(myIndex, myName)
        myForm.ShowDialog(Me)
        updateAllFormsWithUserNames()
        myForm.Dispose()

    End Sub

End Class
