' Provides a diagnostics window for pulsing the ECU's injectors, coils and digital outputs one at
' a time, for toggling per-channel disables, for turning digital outputs on continuously, and for
' forcing a fixed ignition angle. Each action writes bit masks and values into shared frmGlobal
' fields and then calls frmEthernet.WriteDiagnosticOutputs to send them. A pulse arms Timer1,
' whose tick runs turnAllOff: it reads fresh real-time data, recomputes every button through
' setEnable, reports an overcurrent on the channel just fired, and lets Timer2 replay that channel
' when repeat mode is running. All controls are built in code by SetupButtons on Load, so
' SetupWindow makes the form visible before it calls ResetDisables. setupFlag keeps several
' handlers from sending writes while controls are given their initial values.
Option Explicit On

Public Class frmOutputDiagnostics

    ''' <summary>
    ''' Index of this form in frmGlobal.saveWindow, and the value put in frmGlobal.windowWithFocus
    ''' while the form is active; the constructor sets it to 7.
    ''' </summary>
    Private windowNumber As Integer
    ''' <summary>
    ''' While True, the repeat, injector continuous-on, fixed-angle check and fixed-angle text
    ''' handlers return at once. digitalOutputCheckedChanged does not test this flag.
    ''' </summary>
    Private setupFlag As Boolean

    ''' <summary>
    ''' Each 8-element array holds one control per channel 0 to 7. Every control's Tag is its index,
    ''' which the click handlers use to pick the channel and its bit.
    ''' </summary>
    Public disableInjectorButton(7) As Button
    Public injectorButton(7) As Button
    Public injectorCheckBox(7) As CheckBox
    Public coilButton(7) As Button
    Public disableCoilButton(7) As Button
    Public myLabel As Label
    ''' <summary>
    ''' Ten digital outputs, 0 to 9. SetupButtons sizes its loop by the bound of
    ''' frmGlobal.engineData.digitalOutputType, so that bound must not exceed 9.
    ''' </summary>
    Public digitalOutputbutton(9) As Button
    Public digitalOutputCheck(9) As CheckBox
    ''' <summary>
    ''' Three group boxes: 0 holds injectors, 1 holds coils and the fixed-angle controls, 2 holds
    ''' the on-time combo and the digital outputs.
    ''' </summary>
    Public myFrame(2) As MyFrameBox
    Public myButtonColor As Color

    ''' <summary>
    ''' Record the last fired output so turnAllOff can check that output's status bit. eventChannel
    ''' is 1-based for coils and injectors, where it only appears in messages, but 0-based for
    ''' digital outputs, where it indexes digitalOutputCheck.
    ''' </summary>
    Public eventType As Byte
    Public eventChannel As Byte
    Public eventBitMask As Byte

    ''' <summary>
    ''' eventType and repeatTask hold these values; zero means nothing is pending.
    ''' </summary>
    Public Const EVENT_TYPE_NONE As Integer = 0
    Public Const EVENT_TYPE_FIRE_COIL As Integer = 1
    Public Const EVENT_TYPE_OPEN_INJECTOR As Integer = 2
    Public Const EVENT_TYPE_FIRE_DIGITAL As Integer = 3
    ''' <summary>
    ''' The enable flag follows the repeat check box. The running flag is set by the first fire
    ''' click while repeat is enabled, and is cleared by clicking the same channel again.
    ''' </summary>
    Public repeatModeRunningFlag As Boolean
    Public repeatModeEnableFlag As Boolean
    Public repeatCheckBox As CheckBox
    ''' <summary>
    ''' The last fired group and 0-based channel, which Timer2_Tick fires again.
    ''' </summary>
    Public repeatTask As Byte
    Public repeatChannel As Byte
    Public repeatLabel As Label

    ''' <summary>
    ''' The last clicked channel in each group, or -1. After any click only that group's index is
    ''' not -1, so clicking the same channel twice can be told apart from switching to another
    ''' group.
    ''' </summary>
    Public doSaveIndex As Integer
    Public coilSaveIndex As Integer
    Public injectorSaveIndex As Integer

    Public fixedCheckBox As CheckBox
    Public fixedText As MyTextBox
    Public onTimeCombo As MyComboBox
    Public onTimeLabel As Label
    ''' <summary>
    ''' Read only by SetupButtons, so it must be set before the form's first Load; SetupWindow
    ''' clears it on single-processor systems before it sets Visible. When it is False the injector
    ''' frame is narrower and the continuous-on check boxes are hidden.
    ''' </summary>
    Private INCLUDE_INJECTOR_CONT_ON As Boolean = True

    ''' <summary>
    ''' The Timer2 interval of 1000 ms gives the one-second repeat gap. Timer2 starts disabled and
    ''' is armed only by updateRepeatTask.
    ''' </summary>
    Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.Text = "Output Diagnostics"
        windowNumber = 7
        myButtonColor = SystemColors.Control
        DoubleBuffered = True
        Timer2.Enabled = False
        Timer2.Interval = 1000
    End Sub

    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        frmGlobal.windowWithFocus = windowNumber
    End Sub

    ''' <summary>
    ''' Losing focus always stops repeat mode, so repeated firing never continues while the user
    ''' works in another window.
    ''' </summary>
    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        frmGlobal.windowWithFocus = 0
        repeatCheckBox.Checked = False
        resetRepeatMode()
    End Sub

    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Only a user close marks the window as not open; other close reasons leave the saved open
        ' state untouched.
        If e.CloseReason = CloseReason.UserClosing Then
            frmGlobal.saveWindow(windowNumber).open = False
        End If
        frmGlobal.saveWindow(windowNumber).windowState = Me.WindowState
        ' When the close is cancelled, the instance is only hidden and is reused later.
        ' ResetDisables runs in both cases, so ECU disables, fixed advance and continuous outputs
        ' never outlive the window; a window never opened has built no outputs to reset.
        If frmGlobal.overrideDisposeFlag = True Then
            e.Cancel = True 'this cancels the close event.
            Me.Visible = False
        End If
        If digitalOutputCheck(0) IsNot Nothing Then ResetDisables()
        ' fireDigital sets a wait cursor on the main form; it is cleared here in case a pulse was
        ' still running.
        frmMain.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Returns the ECU to normal operation: it clears the coil and injector disable masks, fixed
    ''' advance and every continuous digital output, and stops both timers and repeat mode. It sends
    ''' a single write at the end, and only if one of those was actually set.
    ''' </summary>
    Public Sub ResetDisables()
        Dim ethernetUpdateFlag As Boolean = False
        If frmGlobal.diagnosticDisableCoil <> 0 Then
            frmGlobal.diagnosticDisableCoil = 0
            ethernetUpdateFlag = True
        End If
        If frmGlobal.diagnosticDisableInjector <> 0 Then
            frmGlobal.diagnosticDisableInjector = 0
            ethernetUpdateFlag = True
        End If
        If frmGlobal.diagnosticFixedAdvanceEnable <> 0 Then
            frmGlobal.diagnosticFixedAdvanceEnable = 0
            ' Unchecking this box runs fixedCheckBoxCheckChanged, which sends its own write when
            ' setupFlag is False.
            fixedCheckBox.Checked = False
            ethernetUpdateFlag = True
        End If
        ' setupFlag is cleared before the loop. Each uncheck below runs
        ' digitalOutputCheckedChanged, which calls fireDigital with overrideFlag and arms Timer1
        ' with a 1 ms interval.
        setupFlag = False
        For index = 0 To UBound(digitalOutputCheck)
            If digitalOutputCheck(index).Checked Then
                digitalOutputCheck(index).Checked = False
                digitalOutputbutton(index).BackColor = myButtonColor
                ethernetUpdateFlag = True
            End If
        Next
        ' The override masks are zeroed even when no check box was on, so no continuous output
        ' survives in the next write.
        frmGlobal.diagnosticFireDigital1Override = 0
        frmGlobal.diagnosticFireDigital2Override = 0
        If ethernetUpdateFlag = True Then
            frmEthernet.WriteDiagnosticOutputs()
        End If
        ' Timer1 is stopped after the unchecks above have armed it, so no turnAllOff follows from
        ' them.
        Timer1.Enabled = False
        Timer2.Enabled = False
        resetRepeatMode()
    End Sub

    ''' <summary>
    ''' Shows the window with its saved placement and clears any leftover diagnostic state.
    ''' </summary>
    Public Sub SetupWindow()
        frmGlobal.saveWindow(windowNumber).open = True
        If WindowState = FormWindowState.Normal Then
            'top/left are in pixels
            Top = frmGlobal.saveWindow(windowNumber).top
            Left = frmGlobal.saveWindow(windowNumber).left
            ' The 100 px difference in client width matches the injector frame: 230 wide without
            ' the continuous-on column and 330 wide with it.
            If frmGlobal.singleProcessorFlag Then
                INCLUDE_INJECTOR_CONT_ON = False
                Me.ClientSize = New Point(730, 550)
            Else
                ClientSize = New Point(830, 550)
            End If

        End If
        'if window is maximized, calling this will achieve that. But, this should not be done before
        'the top/left/width/height values are initialized.
        WindowState = frmGlobal.saveWindow(windowNumber).windowState
        ' The first time it becomes visible the form raises Load, which runs SetupButtons. That is
        ' why ResetDisables, which needs the built controls, comes after this line.
        Visible = True

        ResetDisables()

        ' Ignition-only systems hide the whole injector frame. Its buttons still exist and
        ' setEnable still updates them.
        If frmGlobal.ignitionOnlyFlag Then
            myFrame(0).Visible = False
        Else
            myFrame(0).Visible = True
        End If

    End Sub

    ''' <summary>
    ''' Saves the position only in the Normal state, so minimized or maximized bounds never replace
    ''' the restorable ones.
    ''' </summary>
    Public Sub SaveFormPosition()
        If WindowState = FormWindowState.Normal Then
            frmGlobal.saveWindow(windowNumber).top = Top
            frmGlobal.saveWindow(windowNumber).left = Left
            frmGlobal.saveWindow(windowNumber).width = Width
            frmGlobal.saveWindow(windowNumber).height = Height
        End If
    End Sub

    ''' <summary>
    ''' SetupButtons runs with setupFlag set, so the check boxes and text it initialises send
    ''' nothing to the ECU.
    ''' </summary>
    Private Sub frmOutputDiagnostics_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        setupFlag = True
        SetupButtons()
        setupFlag = False
    End Sub

    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        SaveFormPosition()
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Builds every control at run time. Rows in each frame are 45 px apart, and buttons are 40 px
    ''' tall, leaving a 5 px gap.
    ''' </summary>
    Private Sub SetupButtons()
        Dim DEFAULT_BUTTON_LABEL_SPACING As Integer = 45

        '--------------------------------------------------------------------------
        'setup the repeat combo box. This is always visable
        repeatCheckBox = New CheckBox
        Me.Controls.Add(repeatCheckBox)
        With repeatCheckBox
            .Location = New Point(10, 10)
            .Font = New System.Drawing.Font("Arial", frmGlobal.fontSize8, System.Drawing.FontStyle.Regular)
            .AutoSize = True
            .Checked = False
            .Enabled = False
        End With
        AddHandler repeatCheckBox.CheckedChanged, AddressOf repeatCheckBoxCheckChanged
        repeatLabel = New Label
        Me.Controls.Add(repeatLabel)
        With repeatLabel
            .AutoSize = True
            .Text = "Repeat Mode"
            .Font = New System.Drawing.Font("Arial", frmGlobal.fontSize12, System.Drawing.FontStyle.Bold)
            .BackColor = Color.Lime
            .Location = New Point(ClientSize.Width / 2 - (.Width / 2), ClientSize.Height - .Height)
            .Visible = False
        End With
        '--------------------------------------------------------------------------

        For index As Integer = 0 To UBound(myFrame)
            myFrame(index) = New MyFrameBox
            Me.Controls.Add(myFrame(index))
        Next
        With myFrame(0)
            ' The injector frame sits below the repeat box. Frames 1 and 2 start at the top edge
            ' and are placed left to right with 10 px gaps.
            .Location = New Point(10, repeatCheckBox.Bottom + 10)
            If INCLUDE_INJECTOR_CONT_ON = False Then
                .Size = New Point(230, 390)
            Else
                .Size = New Point(330, 390)
            End If
        End With
        With myFrame(1)
            ' With the 330 px injector frame, frame 1 starts at x 350 and frame 2 at x 590, ending
            ' at 820 inside the 830 client width. With 230 px the same chain ends at 720 inside
            ' 730.
            .Location = New Point(myFrame(0).Left + myFrame(0).Width + 10, 10)
            .Size = New Point(230, 425)
        End With
        With myFrame(2)
            .Location = New Point(myFrame(1).Left + myFrame(1).Width + 10, 10)
            .Size = New Point(230, 530)
        End With

        'setup the on time Label and Combo boxes
        onTimeLabel = New Label
        myFrame(2).Controls.Add(onTimeLabel)
        With onTimeLabel
            .Font = New System.Drawing.Font("Arial", frmGlobal.fontSize8, System.Drawing.FontStyle.Regular)
            .Text = "On Time (seconds)"
            .Location = New Point(10, 20)
        End With
        onTimeCombo = New MyComboBox
        myFrame(2).Controls.Add(onTimeCombo)
        With onTimeCombo
            .Font = New System.Drawing.Font("Arial", frmGlobal.fontSize8, System.Drawing.FontStyle.Regular)
            .Width = myFrame(2).Width - 20
            .MyFormatFlag = TextFormatFlags.HorizontalCenter
            .Items.Clear()
            ' The items are the seconds 1 to 10, so SelectedIndex is one less than the seconds;
            ' fireDigital converts the index into the on time.
            For c As Integer = 0 To 9
                .Items.Add(c + 1)
            Next
            .Location = New Point(10, onTimeLabel.Bottom + 2)
        End With
        ' Defaults to a 1-second pulse.
        onTimeCombo.SelectedIndex = 0

        myFrame(0).Text = "Injectors"
        myFrame(1).Text = "Coils"
        myFrame(2).Text = "Digital Outputs"

        '-----------------------------------------------
        For i As Integer = 0 To UBound(injectorButton)
            injectorButton(i) = New Button
            With injectorButton(i)
                .Font = New System.Drawing.Font("Arial", frmGlobal.fontSize8, System.Drawing.FontStyle.Regular)
                .Text = "Fire #" & i + 1
                .TextAlign = ContentAlignment.MiddleCenter
                .Location = New Point(10, 25 + DEFAULT_BUTTON_LABEL_SPACING * i)
                .Width = 100
                .Height = 40
                .Tag = i
                .BackColor = myButtonColor
            End With
            myFrame(0).Controls.Add(injectorButton(i))
            AddHandler injectorButton(i).Click, AddressOf injectorButtonClick
        Next
        '-----------------------------------------------
        For i As Integer = 0 To UBound(disableInjectorButton)
            disableInjectorButton(i) = New Button
            With disableInjectorButton(i)
                .Font = New System.Drawing.Font("Arial", frmGlobal.fontSize8, System.Drawing.FontStyle.Regular)
                .Text = "Disable #" & i + 1
                .TextAlign = ContentAlignment.MiddleCenter
                .Location = New Point(120, 25 + DEFAULT_BUTTON_LABEL_SPACING * i)
                .Width = 100
                .Height = 40
                .Tag = i
                .BackColor = myButtonColor
            End With
            myFrame(0).Controls.Add(disableInjectorButton(i))
            AddHandler disableInjectorButton(i).Click, AddressOf disableInjectorButtonClick
        Next
        '-----------------------------------------------
        '----------------------------------------------------------
        'setup the injector check box. Set to to AutoSize so we know how wide it will be.
        For i As Integer = 0 To UBound(injectorCheckBox)
            injectorCheckBox(i) = New CheckBox
            myFrame(0).Controls.Add(injectorCheckBox(i))
            With injectorCheckBox(i)
                .Font = New System.Drawing.Font("Arial", frmGlobal.fontSize8, System.Drawing.FontStyle.Regular)
                .Text = "Turn on" & Chr(13) & Chr(10) & "continuously"
                .AutoSize = True
                .Location = New Point(disableInjectorButton(i).Right + 10, 25 + DEFAULT_BUTTON_LABEL_SPACING * i)
                .Tag = i
            End With
            AddHandler injectorCheckBox(i).CheckedChanged, AddressOf injectorCheckBoxCheckedChanged
            ' The check boxes are still created when hidden, so code that indexes injectorCheckBox
            ' keeps working.
            If INCLUDE_INJECTOR_CONT_ON = False Then
                injectorCheckBox(i).Visible = False
            End If
        Next
        '------------------------------
        myLabel = New Label
        Me.Controls.Add(myLabel)
        With myLabel
            .Location = New Point(myFrame(0).Left + 10, myFrame(0).Bottom + 8)
            .AutoSize = True
            .Text = "Yellow button means that the output is locked out due to overcurrent" & Chr(13) & Chr(10) & _
            "Reduce the amount of current in the circuit." & Chr(13) & Chr(10) & _
            "Clear the error in:" & Chr(13) & Chr(10) & _
            "Diagnostics" & Chr(13) & Chr(10) & _
            "- System Status"
            .Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
        End With

        '(FIXED IGNITION ANGLE)
        '--------------------------------------------------------------------------
        'setup the repeat combo box. This is always visable
        repeatCheckBox.AutoSize = False 'override default of autosize property
        repeatCheckBox.Width = 200
        repeatCheckBox.Text = "Repeat Mode (once a second)"

        '---------------------------------------------
        'setup the fixed ignition angle check box & text box
        fixedCheckBox = New CheckBox
        myFrame(1).Controls.Add(fixedCheckBox)
        With fixedCheckBox
            .AutoSize = True
            .Font = New System.Drawing.Font("Arial", frmGlobal.fontSize8, System.Drawing.FontStyle.Regular)
            .Text = "Enable fixed ignition" & Chr(13) & Chr(10) & "angle (DBTDC)"
            .Checked = False
            .Location = New Point(10, 15)
        End With
        AddHandler fixedCheckBox.CheckedChanged, AddressOf fixedCheckBoxCheckChanged

        ' The text is converted to ECU units and back when it loses focus, in fixedTextLostFocus.
        ' The format and limits are settings of MyTextBox.
        fixedText = New MyTextBox
        myFrame(1).Controls.Add(fixedText)
        With fixedText
            .Font = New System.Drawing.Font("Arial", frmGlobal.fontSize8, System.Drawing.FontStyle.Regular)
            .Width = 75
            .Location = New Point(fixedCheckBox.Right + 10, fixedCheckBox.Top + 5)
            .Text = "0.0"
            .myFormat = "F1"
            .myMaxValue = 100
            .myMinValue = -20
            .TextAlign = HorizontalAlignment.Center
        End With
        AddHandler fixedText.LostFocus, AddressOf fixedTextLostFocus

        '------------------------------
        For i As Integer = 0 To UBound(coilButton)
            coilButton(i) = New Button
            With coilButton(i)
                .Text = "Fire #" & i + 1
                .Font = New System.Drawing.Font("Arial", frmGlobal.fontSize8, System.Drawing.FontStyle.Regular)
                .TextAlign = ContentAlignment.MiddleCenter
                .Location = New Point(10, 60 + DEFAULT_BUTTON_LABEL_SPACING * i)
                .Width = 100
                .Height = 40
                .Tag = i
                .BackColor = myButtonColor
            End With
            myFrame(1).Controls.Add(coilButton(i))
            AddHandler coilButton(i).Click, AddressOf coilButtonClick
        Next
        '------------------------------
        '------------------------------
        For i As Integer = 0 To UBound(disableCoilButton)
            disableCoilButton(i) = New Button
            With disableCoilButton(i)
                .Text = "Disable #" & i + 1
                .Font = New System.Drawing.Font("Arial", frmGlobal.fontSize8, System.Drawing.FontStyle.Regular)
                .TextAlign = ContentAlignment.MiddleCenter
                .Location = New Point(120, coilButton(i).Top)
                .Width = 100
                .Height = 40
                .Tag = i
                .BackColor = myButtonColor
            End With
            myFrame(1).Controls.Add(disableCoilButton(i))
            AddHandler disableCoilButton(i).Click, AddressOf disableCoilButtonClick
        Next
        '------------------------------
        'hide the high amp coils if they are not in use
        '------------------------------
        For index As Integer = 4 To 7
            'if this is a hardware type 7, then leave it enabled, since we know the processor 2 outputs work. We may have combined with an original type 4 or 6
            If frmGlobal.hardwareId = 5 Or frmGlobal.engineData.digitalOutputType(index + 2) = frmGlobal.DIGITAL_OUTPUT_TYPE_SMART_COIL Then
                coilButton(index).Visible = True
                disableCoilButton(index).Visible = True
            Else
                coilButton(index).Enabled = False
                disableCoilButton(index).Enabled = False
            End If

        Next
        '-----------------------------------------------
        For i As Integer = 0 To UBound(frmGlobal.engineData.digitalOutputType)
            digitalOutputbutton(i) = New Button
            With digitalOutputbutton(i)
                .Font = New System.Drawing.Font("Arial", frmGlobal.fontSize8, System.Drawing.FontStyle.Regular)
                .Text = "Fire #" & i + 1 & Chr(13) & Chr(10) & "(" & Trim(frmGlobal.engineData.digitalOutputName(i).nameString) & ")"
                .TextAlign = ContentAlignment.MiddleCenter
                .Location = New Point(10, (onTimeCombo.Bottom + 10) + DEFAULT_BUTTON_LABEL_SPACING * i)
                .Width = 100
                .Height = 40
                .Tag = i
                .BackColor = myButtonColor
            End With
            myFrame(2).Controls.Add(digitalOutputbutton(i))
            AddHandler digitalOutputbutton(i).Click, AddressOf digitalOutputButtonClick
        Next
        For i As Integer = 0 To UBound(digitalOutputCheck)
            digitalOutputCheck(i) = New CheckBox
            myFrame(2).Controls.Add(digitalOutputCheck(i))
            With digitalOutputCheck(i)
                .Tag = i
                .AutoSize = True
                .Font = New System.Drawing.Font("Arial", frmGlobal.fontSize8, System.Drawing.FontStyle.Regular)
                .Text = "Turn on" & Chr(13) & Chr(10) & "continuously"
                ' Every check box is placed from button 0's right edge, so all of them line up in
                ' one column.
                .Location = New Point(digitalOutputbutton(0).Right + 10, (onTimeCombo.Bottom + 10) + DEFAULT_BUTTON_LABEL_SPACING * i)

            End With
            ' This handler has no setupFlag guard. Any change of Checked, including one made by
            ' code, writes to the ECU through fireDigital.
            AddHandler digitalOutputCheck(i).CheckedChanged, AddressOf digitalOutputCheckedChanged
        Next

        ' resetRepeatMode unchecks the repeat box while setupFlag is still True, so its handler
        ' ignores that change.
        setEnable()
        resetRepeatMode()

    End Sub

    ''' <summary>
    ''' Pulses one coil for 500 ms. All fire masks are cleared first so that exactly one bit is
    ''' sent; for index 3, diagnosticFireCoil becomes 8 and eventChannel 4. Unlike the injector and
    ''' digital paths, the override masks are not recomputed here and keep their last values.
    ''' </summary>
    Private Sub fireCoil(ByVal index As Integer)

        repeatTask = EVENT_TYPE_FIRE_COIL
        repeatChannel = index
        ' Stops a pending repeat tick during the pulse. turnAllOff re-arms Timer2 through
        ' updateRepeatTask once the pulse ends.
        Timer2.Enabled = False
        coilButton(index).BackColor = Color.Lime

        frmGlobal.diagnosticFireCoil = 0
        frmGlobal.diagnosticFireInjector = 0
        frmGlobal.diagnosticFireDigital1 = 0
        frmGlobal.diagnosticFireDigital2 = 0
        frmGlobal.diagnosticFireCoil = Math.Pow(2, index)
        frmEthernet.WriteDiagnosticOutputs()
        Timer1.Interval = 500
        Timer1.Enabled = True

        eventType = EVENT_TYPE_FIRE_COIL
        eventChannel = index + 1
        eventBitMask = frmGlobal.diagnosticFireCoil

    End Sub

    ''' <summary>
    ''' The Tag is read as a String and compared with the Integer save index by implicit conversion.
    ''' With repeat enabled, a click on coil 2 starts repeating. A second click on coil 2 stops it
    ''' but still fires once. A click on another channel keeps it running on the new channel.
    ''' </summary>
    Private Sub coilButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim senderValue As String = CType(sender, Button).Tag
        If (repeatModeRunningFlag = False) And (repeatModeEnableFlag = True) Then
            repeatModeRunningFlag = True
        ElseIf coilSaveIndex = senderValue Then
            repeatModeRunningFlag = False
        End If

        fireCoil(senderValue)

        ' Saved after firing, and the other groups' indexes are set to -1, so the next click on
        ' this channel counts as a repeat of it.
        coilSaveIndex = senderValue
        doSaveIndex = -1
        injectorSaveIndex = -1
    End Sub

    ''' <summary>
    ''' Pulses one injector for 500 ms. computeAlwaysOnOutputs runs after the fire masks are cleared
    ''' and before the injector bit is set, so digital outputs that are on continuously stay on
    ''' during the pulse.
    ''' </summary>
    Private Sub fireInjector(ByVal index As Integer)

        repeatTask = EVENT_TYPE_OPEN_INJECTOR
        repeatChannel = index
        Timer2.Enabled = False
        injectorButton(index).BackColor = Color.Lime
        frmGlobal.diagnosticFireCoil = 0
        frmGlobal.diagnosticFireInjector = 0
        frmGlobal.diagnosticFireDigital1 = 0
        frmGlobal.diagnosticFireDigital2 = 0
        computeAlwaysOnOutputs()
        frmGlobal.diagnosticFireInjector = Math.Pow(2, index)
        frmEthernet.WriteDiagnosticOutputs()
        Timer1.Interval = 500
        Timer1.Enabled = True
 
        eventType = EVENT_TYPE_OPEN_INJECTOR
        eventChannel = index + 1
        eventBitMask = frmGlobal.diagnosticFireInjector

    End Sub

    ''' <summary>
    ''' Same repeat start and stop rule as coilButtonClick, tracked by injectorSaveIndex.
    ''' </summary>
    Private Sub injectorButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim senderValue As String = CType(sender, Button).Tag
        If (repeatModeRunningFlag = False) And (repeatModeEnableFlag = True) Then
            repeatModeRunningFlag = True
        ElseIf injectorSaveIndex = senderValue Then
            repeatModeRunningFlag = False
        End If
        fireInjector(senderValue)

        injectorSaveIndex = senderValue
        coilSaveIndex = -1
        doSaveIndex = -1

    End Sub

    ''' <summary>
    ''' Pulses a digital output, or, with overrideFlag, only resends the continuous-on masks after a
    ''' check box changes. Outputs 0 to 7 set bit index of diagnosticFireDigital1. Outputs 8 and 9
    ''' set bit 0 or 1 of diagnosticFireDigital2, but their readback masks are &amp;H20 and
    ''' &amp;H10.
    ''' </summary>
    Private Sub fireDigital(ByVal index As Integer, Optional ByVal overrideFlag As Boolean = False)

        repeatTask = EVENT_TYPE_FIRE_DIGITAL
        repeatChannel = index
        frmGlobal.diagnosticFireCoil = 0
        frmGlobal.diagnosticFireInjector = 0
        frmGlobal.diagnosticFireDigital1 = 0
        frmGlobal.diagnosticFireDigital2 = 0

        If index < 8 Then
            frmGlobal.diagnosticFireDigital1 = Math.Pow(2, index)
            eventType = EVENT_TYPE_FIRE_DIGITAL
            ' eventChannel stays 0-based here, because turnAllOff uses it directly as an index
            ' into digitalOutputCheck.
            eventChannel = index
            eventBitMask = frmGlobal.diagnosticFireDigital1
        Else
            frmGlobal.diagnosticFireDigital2 = Math.Pow(2, index - 8)
            eventType = EVENT_TYPE_FIRE_DIGITAL
            eventChannel = index
            If index = 8 Then
                eventBitMask = &H20
            End If
            If index = 9 Then
                eventBitMask = &H10
            End If
        End If
        ' Runs after the fire mask is set, so the override masks match the check boxes, including
        ' the box whose change led here.
        computeAlwaysOnOutputs()

        'back color is the color of the button before we changed it. If the digital 
        'out times out, we need to set the color back to this
        Dim backColor As Color = digitalOutputbutton(index).BackColor
        digitalOutputbutton(index).BackColor = Color.Lime
        ' The wait cursor stays until turnAllOff or FormClosing restores the default.
        frmMain.Cursor = Cursors.WaitCursor

        'We need to know how long labview needs to run (in seconds). See the 
        'Labview help file in 'showHelp("Help.htm#Outputs/Outputs.htm#DIGITAL_OUTPUTS", True)'
        'DIGITAL OUTPUT HARD CODE OPTION 2:
        'one_shot_time
        '0 - used only by electronic injectors, so do not worry about it
        '1 to 10 - 1 to 10 second one shot time
        'byte 2 is one_shot_time
        If overrideFlag = True Then
            frmGlobal.diagnosticDigitalOutputOnTime = 10
        Else
            ' SelectedIndex 0 gives 100 and index 9 gives 1000, which is 100 units per second of
            ' the combo's value.
            frmGlobal.diagnosticDigitalOutputOnTime = 100 + (onTimeCombo.SelectedIndex * 100)
        End If
        frmEthernet.WriteDiagnosticOutputs()
        'how long does Timer1 run? Use the onTimeCombo 
        'box. onTimeCombo box is 0 to 9, seconds are 1 to 10
        If overrideFlag = True Then
            ' A 1 ms interval makes turnAllOff run on the next timer tick, refreshing the buttons
            ' right after a check box toggles.
            Timer1.Interval = 1
        Else
            ' The timer takes 10 ms per unit: index 2 gives an on time of 300 and a 3000 ms timer,
            ' the 3 seconds shown in the combo.
            Timer1.Interval = frmGlobal.diagnosticDigitalOutputOnTime * 10
        End If
        Timer1.Enabled = True
        ' Stops a pending repeat tick; turnAllOff decides whether to re-arm it.
        Timer2.Enabled = False

    End Sub

    'computes output setting to use for always on digital outputs (Hardcode option 2)
    'always on outputs are given in oneShotTime byte 2 of digitalOutputInterface
    Private Sub computeAlwaysOnOutputs()
        frmGlobal.diagnosticFireDigital1Override = 0
        frmGlobal.diagnosticFireDigital2Override = 0
        Dim bitMask As Byte
        Dim saveBackColor As Color
        'digitalOutputInterface byte 2 (DIGITAL_OUTPUT_BYTE_ONE_SHOT_TIME), bitmap is in group1BitMap according to Hardcode option 2:
        'group1 - bit 0 to 7 is digital outputs 1 to 8, use diagnosticFireDigital1Override
        'group2 - bit 0 is digital output 9 (bit mask &h20), bit 1 is digital output 10 (bit mask &h10), use diagnosticFireDigital2
        For i = 0 To 7
            bitMask = Math.Pow(2, i)
            If digitalOutputCheck(i).Checked Then
                frmGlobal.diagnosticFireDigital1Override = frmGlobal.diagnosticFireDigital1Override + bitMask
                saveBackColor = digitalOutputbutton(i).BackColor
                digitalOutputbutton(i).BackColor = Color.Lime
                digitalOutputbutton(i).Enabled = False
            End If
        Next

        If digitalOutputCheck(8).Checked Then
            frmGlobal.diagnosticFireDigital2Override = frmGlobal.diagnosticFireDigital2Override + &H20
            saveBackColor = digitalOutputbutton(8).BackColor
            digitalOutputbutton(8).BackColor = Color.Lime
            digitalOutputbutton(8).Enabled = False
        End If
        If digitalOutputCheck(9).Checked Then
            frmGlobal.diagnosticFireDigital2Override = frmGlobal.diagnosticFireDigital2Override + &H10
            saveBackColor = digitalOutputbutton(9).BackColor
            digitalOutputbutton(9).BackColor = Color.Lime
            digitalOutputbutton(9).Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Same repeat start and stop rule as coilButtonClick, tracked by doSaveIndex.
    ''' </summary>
    Private Sub digitalOutputButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim senderValue As String = CType(sender, Button).Tag
        If (repeatModeRunningFlag = False) And (repeatModeEnableFlag = True) Then
            repeatModeRunningFlag = True
        ElseIf doSaveIndex = senderValue Then
            repeatModeRunningFlag = False
        End If

        fireDigital(senderValue)

        doSaveIndex = senderValue
        injectorSaveIndex = -1
        coilSaveIndex = -1
    End Sub

    ''' <summary>
    ''' Checking and unchecking both resend the override masks. fireDigital with overrideFlag sends
    ''' on time 10 and ends with a 1 ms Timer1 tick.
    ''' </summary>
    Private Sub digitalOutputCheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim senderValue As String = CType(sender, CheckBox).Tag
        eventType = EVENT_TYPE_FIRE_DIGITAL
        fireDigital(senderValue, True)
    End Sub

    ''' <summary>
    ''' Ends a pulse. It restores the colours of every button except continuous-on digital outputs,
    ''' reads fresh status, recomputes all buttons, shows an overcurrent message for the last fired
    ''' output if needed, and re-arms repeat.
    ''' </summary>
    Public Sub turnAllOff()
        Dim msgString As String = ""
        frmMain.Cursor = Cursors.Default
        Timer1.Enabled = False 'timer1 will call this function so don't leave it on
        For i As Integer = 0 To UBound(digitalOutputbutton)
            If digitalOutputCheck(i).Checked = False Then
                digitalOutputbutton(i).BackColor = myButtonColor
            End If
        Next
        For i As Integer = 0 To UBound(coilButton)
            coilButton(i).BackColor = myButtonColor
        Next
        For i As Integer = 0 To UBound(injectorButton)
            injectorButton(i).BackColor = myButtonColor
        Next

        ' The status must be read before setEnable and the checks below, which both depend on
        ' frmGlobal.realTimeData.
        frmEthernet.ReadRealTimeData()
        setEnable()

        ' The polarities differ: for coils and injectors a set status bit means overcurrent, while
        ' for digital outputs a cleared enable bit means the output is locked out. For example,
        ' after coil index 3 with mask 8, p2CoilStatus 8 gives "Coil 4 Over Current".
        Select Case eventType
            Case EVENT_TYPE_NONE
                'nothing to do
            Case EVENT_TYPE_FIRE_COIL
                If (frmGlobal.realTimeData.p2CoilStatus And eventBitMask) <> 0 Then
                    msgString = "Coil " & eventChannel & " Over Current" & Chr(13) & Chr(10) & _
                    "Please fix it!" & Chr(13) & Chr(10) & _
                    "Clear it in Diagnostics/System Status."
                End If
            Case EVENT_TYPE_OPEN_INJECTOR
                If (frmGlobal.realTimeData.p2InjectorStatus And eventBitMask) <> 0 Then
                    msgString = "Injector " & eventChannel & " Over Current" & Chr(13) & Chr(10) & _
                    "Please fix it!" & Chr(13) & Chr(10) & _
                    "Clear it in Diagnostics/System Status."
                End If
            Case EVENT_TYPE_FIRE_DIGITAL
                If eventChannel < 8 Then
                    If (frmGlobal.realTimeData.digitalOutputEnable1 And eventBitMask) = 0 Then
                        ' Unchecking runs digitalOutputCheckedChanged, which arms Timer1 again, so
                        ' turnAllOff runs once more on the next tick. The check box is then
                        ' disabled until setEnable finds the output enabled again.
                        digitalOutputCheck(eventChannel).Checked = False
                        digitalOutputCheck(eventChannel).Enabled = False
                        ' Single-processor systems get a message without the output number.
                        If frmGlobal.singleProcessorFlag = True Then
                            msgString = "Digital Output Over Current" & Chr(13) & Chr(10) & _
                                "Please fix it!" & Chr(13) & Chr(10) & _
                                "Clear it in Diagnostics/System Status."
                        Else
                            msgString = "Digital Output " & eventChannel + 1 & " Over Current" & Chr(13) & Chr(10) & _
                              "Please fix it!" & Chr(13) & Chr(10) & _
                              "Clear it in Diagnostics/System Status."
                        End If

                    End If
                Else
                    ' Outputs 8 and 9 are checked against digitalOutputEnable2 with the &H20 and
                    ' &H10 masks set in fireDigital.
                    If (frmGlobal.realTimeData.digitalOutputEnable2 And eventBitMask) = 0 Then
                        digitalOutputCheck(eventChannel).Checked = False
                        digitalOutputCheck(eventChannel).Enabled = False
                        If frmGlobal.singleProcessorFlag = True Then
                            msgString = "Digital Output Over Current" & Chr(13) & Chr(10) & _
                                "Please fix it!" & Chr(13) & Chr(10) & _
                                "Clear it in Diagnostics/System Status."
                        Else
                            msgString = "Digital Output " & eventChannel + 1 & " Over Current" & Chr(13) & Chr(10) & _
                              "Please fix it!" & Chr(13) & Chr(10) & _
                              "Clear it in Diagnostics/System Status."
                        End If
                    End If
                End If
            ' An eventType outside the four constants gives the message "Unknown".
            Case Else
                msgString = "Unknown"
        End Select
        If msgString <> "" Then
            frmMain.myMsgBox(msgString, myMsgBoxType.Critical)
        End If
        ' Runs last, so the Timer2 delay of one second starts only after the pulse has ended.
        updateRepeatTask()
    End Sub

    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        turnAllOff()
    End Sub

    ''' <summary>
    ''' Timer2 runs only while repeat is both enabled by the check box and started by a click.
    ''' </summary>
    Private Sub updateRepeatTask()
        If repeatModeEnableFlag And repeatModeRunningFlag Then
            Timer2.Enabled = True
        Else
            Timer2.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Unchecking the repeat box here re-enters this method through repeatCheckBoxCheckChanged when
    ''' setupFlag is False. The box is already unchecked by then, so the second pass raises no
    ''' further event.
    ''' </summary>
    Private Sub resetRepeatMode()
        Timer2.Enabled = False
        repeatTask = 0
        repeatModeEnableFlag = False
        repeatModeRunningFlag = False
        repeatCheckBox.Checked = False
        doSaveIndex = -1
        injectorSaveIndex = -1
        coilSaveIndex = -1
    End Sub

    ''' <summary>
    ''' Only turning the box off resets state. Turning it on just enables repeat; the next fire
    ''' click starts it.
    ''' </summary>
    Private Sub repeatCheckBoxCheckChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If setupFlag = False Then
            repeatModeEnableFlag = repeatCheckBox.Checked
            If repeatModeEnableFlag = False Then
                resetRepeatMode()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Holds the computed state of one button pair until setEnable applies it. flag1 enables the
    ''' fire button and flag2 the disable button or check box. BackColor1 and BackColor2 colour the
    ''' fire and disable buttons, text is the disable button's caption, and isAvalible decides
    ''' visibility or enablement.
    ''' </summary>
    Private Structure myButtonStruct
        Public isAvalible As Boolean
        Public flag1 As Boolean
        Public BackColor1 As Drawing.Color
        Public flag2 As Boolean
        Public BackColor2 As Drawing.Color
        Public text As String
    End Structure

    ''' <summary>
    ''' Recomputes every button from the latest status and disable masks. While the engine runs,
    ''' fire buttons are off and disable buttons are on. While it is stopped the reverse holds, and
    ''' any coil or injector disables are cleared and sent.
    ''' </summary>
    Public Sub setEnable()
        Dim bitMask As Byte
        Dim updateRequest As Boolean
        Dim myButtonArrayCoil(7) As myButtonStruct
        Dim myButtonArrayDigitalOut(9) As myButtonStruct

        Dim inputCoilNumber As Integer 'number of coils on input

        Dim disableEnableAllFlag As Boolean

        SuspendLayout()
        'if we are running an engine, disable the repeat. if we try to repeat with the engine 
        'off, the repeat shuts off
        If frmGlobal.realTimeData.rpm.cal > 10 Then
            disableEnableAllFlag = True
            Timer2.Enabled = False
            repeatCheckBox.Checked = False
            repeatCheckBox.Enabled = False
        Else
            'repeat is enabled for the setup
            disableEnableAllFlag = False
            repeatCheckBox.Enabled = True
        End If

        'injector outputs
        For index As Integer = 0 To UBound(injectorButton)
            bitMask = Math.Pow(2, index)
            ' An injector whose status bit is set is locked out: it turns yellow and all three of
            ' its controls are disabled.
            If (frmGlobal.realTimeData.p2InjectorStatus And bitMask) <> 0 Then
                injectorButton(index).BackColor = Color.Yellow
                injectorButton(index).Enabled = False
                disableInjectorButton(index).Enabled = False
                disableInjectorButton(index).BackColor = myButtonColor
                injectorCheckBox(index).Enabled = False
            Else
                injectorButton(index).BackColor = myButtonColor
                injectorButton(index).Enabled = Not disableEnableAllFlag
                disableInjectorButton(index).Enabled = disableEnableAllFlag
                injectorCheckBox(index).Enabled = Not disableEnableAllFlag
            End If

            ' A set disable bit relabels the button "Enable" and colours it red, so the next click
            ' toggles that bit back.
            If (frmGlobal.diagnosticDisableInjector And bitMask) <> 0 Then
                disableInjectorButton(index).Text = "Enable #" & index + 1
                disableInjectorButton(index).BackColor = Color.Red
            Else
                disableInjectorButton(index).Text = "Disable #" & index + 1
                disableInjectorButton(index).BackColor = myButtonColor
            End If

        Next

        'initialize myButtonArray(coil and digital)
        For index2 As Integer = 0 To UBound(myButtonArrayCoil)
            myButtonArrayCoil(index2).flag1 = False
            myButtonArrayCoil(index2).isAvalible = False
        Next
        For index2 As Integer = 0 To UBound(myButtonArrayDigitalOut)
            myButtonArrayDigitalOut(index2).flag1 = False
            If frmGlobal.engineData.digitalOutputType(index2) = frmGlobal.DIGITAL_OUTPUT_TYPE_TABLE_PWM Then
                myButtonArrayDigitalOut(index2).isAvalible = False
            Else
                myButtonArrayDigitalOut(index2).isAvalible = True
            End If

        Next

        'coil outputs (Actually aligned with the digital outputs)
        If frmGlobal.hardwareId = 5 Then
            inputCoilNumber = 7
        Else
            inputCoilNumber = 3
            For index3 As Integer = 6 To 9
                If frmGlobal.engineData.digitalOutputType(index3) = frmGlobal.DIGITAL_OUTPUT_TYPE_SMART_COIL Then
                    inputCoilNumber = inputCoilNumber + 1
                    myButtonArrayDigitalOut(index3).isAvalible = False
                End If
            Next
        End If
     
        For index As Integer = 0 To inputCoilNumber
            myButtonArrayCoil(index).isAvalible = True
            bitMask = Math.Pow(2, index)
            'coil input pins
            If (frmGlobal.realTimeData.p2CoilStatus And bitMask) <> 0 Then
                myButtonArrayCoil(index).BackColor1 = Color.Yellow
                myButtonArrayCoil(index).flag1 = False
                myButtonArrayCoil(index).flag2 = False
                myButtonArrayCoil(index).text = "Disable #" & index + 1
            Else
                myButtonArrayCoil(index).BackColor1 = myButtonColor
                myButtonArrayCoil(index).flag1 = Not disableEnableAllFlag
                myButtonArrayCoil(index).flag2 = disableEnableAllFlag
                ' On single-processor systems coil disable bits are shifted by two, matching
                ' disableCoilButtonClick: coil 0 uses bit value 4 and coil 1 uses 8.
                If frmGlobal.singleProcessorFlag Then
                    bitMask = Math.Pow(2, index + 2)
                End If

                If (frmGlobal.diagnosticDisableCoil And bitMask) <> 0 Then
                    myButtonArrayCoil(index).text = "Enable #" & index + 1
                    myButtonArrayCoil(index).BackColor2 = Color.Red
                Else
                    myButtonArrayCoil(index).text = "Disable #" & index + 1
                    myButtonArrayCoil(index).BackColor2 = myButtonColor
                End If

            End If
        Next
        'now set the end coil outputs button flags
        For index As Integer = 0 To UBound(coilButton)
            With coilButton(index)
                .Enabled = myButtonArrayCoil(index).flag1 And myButtonArrayCoil(index).isAvalible
                .BackColor = myButtonArrayCoil(index).BackColor1
                .Visible = myButtonArrayCoil(index).isAvalible
            End With
            With disableCoilButton(index)
                .Enabled = myButtonArrayCoil(index).flag2 And myButtonArrayCoil(index).isAvalible
                .BackColor = myButtonArrayCoil(index).BackColor2
                .Text = myButtonArrayCoil(index).text
                .Visible = myButtonArrayCoil(index).isAvalible
            End With
        Next

        'digital outputs
        For index As Integer = 0 To UBound(digitalOutputbutton)
            ' Outputs 0 to 7 with their enable bit clear turn yellow, lose continuous-on, and end
            ' any running pulse at once. Unchecking arms Timer1 through the check handler, so the
            ' test below calls turnAllOff. That call re-enters setEnable with Timer1 already off,
            ' which ends the nesting.
            If index < 8 Then
                bitMask = Math.Pow(2, index)
                If (frmGlobal.realTimeData.digitalOutputEnable1 And bitMask) = 0 Then
                    digitalOutputbutton(index).BackColor = Color.Yellow
                    myButtonArrayDigitalOut(index).flag1 = False
                    myButtonArrayDigitalOut(index).flag2 = False
                    If digitalOutputCheck(index).Checked = True Then
                        digitalOutputCheck(index).Checked = False
                    End If
                    If Timer1.Enabled = True Then
                        Timer1.Enabled = False
                        turnAllOff()
                    End If
                Else
                    'looks like the output wasn't shorted out
                    If digitalOutputCheck(index).Checked = False Then
                        myButtonArrayDigitalOut(index).flag1 = True
                        myButtonArrayDigitalOut(index).flag2 = True
                    Else
                        myButtonArrayDigitalOut(index).flag1 = False
                        myButtonArrayDigitalOut(index).flag2 = True
                    End If
                End If
            Else
                If index = 8 Then
                    bitMask = &H20
                End If
                If index = 9 Then
                    bitMask = &H10
                End If

                ' For outputs 8 and 9 a cleared enable bit only colours and disables the controls;
                ' the check box and Timer1 are left alone.
                If (frmGlobal.realTimeData.digitalOutputEnable2 And bitMask) = 0 Then
                    digitalOutputbutton(index).BackColor = Color.Yellow
                    myButtonArrayDigitalOut(index).flag1 = False
                    myButtonArrayDigitalOut(index).flag2 = False
                Else
                    If digitalOutputCheck(index).Checked = False Then
                        myButtonArrayDigitalOut(index).flag1 = True
                        myButtonArrayDigitalOut(index).flag2 = True
                    Else
                        myButtonArrayDigitalOut(index).flag1 = False
                        myButtonArrayDigitalOut(index).flag2 = True
                    End If
                End If
            End If

        Next

        'now set the final digital output states
        For index As Integer = 0 To UBound(digitalOutputbutton)
            digitalOutputbutton(index).Enabled = myButtonArrayDigitalOut(index).isAvalible And myButtonArrayDigitalOut(index).flag1
            digitalOutputCheck(index).Enabled = myButtonArrayDigitalOut(index).isAvalible And myButtonArrayDigitalOut(index).flag2
        Next

        ' With the engine stopped, disables are dropped and only sent when one was set.
        ' updateRequest is otherwise False by default.
        If disableEnableAllFlag = False Then 'we are in the setup
            updateRequest = False
            If frmGlobal.diagnosticDisableCoil <> 0 Then
                frmGlobal.diagnosticDisableCoil = 0
                updateRequest = True
            End If
            If frmGlobal.diagnosticDisableInjector <> 0 Then
                frmGlobal.diagnosticDisableInjector = 0
                updateRequest = True
            End If
        End If
        If updateRequest = True Then
            frmEthernet.WriteDiagnosticOutputs()
        End If
        ResumeLayout()

    End Sub


    ''' <summary>
    ''' Sets the same controls directly, without the staging array. Coils past the computed count
    ''' are disabled rather than hidden, and the disable masks are cleared before the coil disable
    ''' captions are drawn.
    ''' </summary>
    Public Sub setEnableOld()
        Dim bitMask As Byte
        Dim updateRequest As Boolean
        Dim digitalOutputNumber As Integer 'number of resisitive outputs

        Dim disableEnableAllFlag As Boolean

        SuspendLayout()
        'if we are running an engine, disable the repeat. if we try to repeat with the engine 
        'off, the repeat shuts off
        If frmGlobal.realTimeData.rpm.cal > 10 Then
            disableEnableAllFlag = True
            Timer2.Enabled = False
            repeatCheckBox.Checked = False
            repeatCheckBox.Enabled = False
        Else
            'repeat is enabled for the setup
            disableEnableAllFlag = False
            repeatCheckBox.Enabled = True
        End If
        For index As Integer = 0 To UBound(injectorButton)
            bitMask = Math.Pow(2, index)
            If (frmGlobal.realTimeData.p2InjectorStatus And bitMask) <> 0 Then
                injectorButton(index).BackColor = Color.Yellow
                injectorButton(index).Enabled = False
                disableInjectorButton(index).Enabled = False
            Else
                injectorButton(index).BackColor = myButtonColor
                injectorButton(index).Enabled = Not disableEnableAllFlag
                disableInjectorButton(index).Enabled = disableEnableAllFlag
            End If
        Next

        ' Counts coil channels the same way as setEnable, and also disables the digital output
        ' buttons of smart-coil outputs directly.
        If frmGlobal.hardwareId = 5 Then
            digitalOutputNumber = 7
        Else
            digitalOutputNumber = 3
            For index As Integer = 6 To 9
                If frmGlobal.engineData.digitalOutputType(index) = frmGlobal.DIGITAL_OUTPUT_TYPE_SMART_COIL Then
                    digitalOutputNumber = digitalOutputNumber + 1
                    digitalOutputbutton(index).Enabled = False
                    digitalOutputCheck(index).Enabled = False
                Else
                    digitalOutputbutton(index).Enabled = True
                    digitalOutputCheck(index).Enabled = True
                End If
            Next
        End If

        'enable the coil outputs (Actually aligned with the digital outputs)
        For index As Integer = 0 To digitalOutputNumber
            bitMask = Math.Pow(2, index)
            If (frmGlobal.realTimeData.p2CoilStatus And bitMask) <> 0 Then
                coilButton(index).BackColor = Color.Yellow
                coilButton(index).Enabled = False
            Else
                coilButton(index).Enabled = Not disableEnableAllFlag
                disableCoilButton(index).Enabled = disableEnableAllFlag
            End If
        Next
        For index As Integer = (digitalOutputNumber + 1) To UBound(coilButton)
            coilButton(index).Enabled = False
            disableCoilButton(index).Enabled = False
        Next

        For index As Integer = 0 To UBound(disableInjectorButton)
            bitMask = Math.Pow(2, index)
            If (frmGlobal.diagnosticDisableInjector And bitMask) <> 0 Then
                disableInjectorButton(index).Text = "Enable #" & index + 1
                disableInjectorButton(index).BackColor = Color.Red
            Else
                disableInjectorButton(index).Text = "Disable #" & index + 1
                disableInjectorButton(index).BackColor = myButtonColor
            End If
        Next
        If disableEnableAllFlag = False Then
            updateRequest = False
            If frmGlobal.diagnosticDisableCoil <> 0 Then
                frmGlobal.diagnosticDisableCoil = 0
                updateRequest = True
            End If
            If frmGlobal.diagnosticDisableInjector <> 0 Then
                frmGlobal.diagnosticDisableInjector = 0
                updateRequest = True
            End If
        End If
        For index As Integer = 0 To UBound(disableCoilButton)
            bitMask = Math.Pow(2, index)
            If (frmGlobal.diagnosticDisableCoil And bitMask) <> 0 Then
                disableCoilButton(index).Text = "Enable #" & index + 1
                disableCoilButton(index).BackColor = Color.Red
            Else
                disableCoilButton(index).Text = "Disable #" & index + 1
                disableCoilButton(index).BackColor = myButtonColor
            End If
        Next
        If updateRequest = True Then
            frmEthernet.WriteDiagnosticOutputs()
        End If

    End Sub

    ''' <summary>
    ''' XOR toggles one injector's disable bit. For tag 2 the mask is 4: 0 becomes 4 (disabled), and
    ''' a second click gives 0 again. The digital fire masks are zeroed before the write, and
    ''' setEnable then redraws the caption and colour.
    ''' </summary>
    Private Sub disableInjectorButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim senderValue As String = CType(sender, Button).Tag
        Dim bitMask As Byte = Math.Pow(2, senderValue)
        frmGlobal.diagnosticDisableInjector = frmGlobal.diagnosticDisableInjector Xor bitMask
        'we need to make sure there aren't fires left in the outputs just in case
        'we are stopped with the engine running
        frmGlobal.diagnosticFireDigital1 = 0
        frmGlobal.diagnosticFireDigital2 = 0
        frmEthernet.WriteDiagnosticOutputs()
        setEnable()

    End Sub

    Private Sub disableCoilButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim senderValue As String = CType(sender, Button).Tag
        Dim bitMask As Byte


        ' The disable bit is shifted by two on single-processor systems, as in setEnable: tag 1
        ' toggles value 8 instead of 2.
        If frmGlobal.singleProcessorFlag = True Then
            bitMask = Math.Pow(2, CType(senderValue, Double) + 2)
            frmGlobal.diagnosticDisableCoil = frmGlobal.diagnosticDisableCoil Xor bitMask
            'we need to make sure there aren't fires left in the outputs just in case
            'we are stopped with the engine running
            frmGlobal.diagnosticFireDigital1 = 0
            frmGlobal.diagnosticFireDigital2 = 0
        Else
            bitMask = Math.Pow(2, CType(senderValue, Double))
            frmGlobal.diagnosticDisableCoil = frmGlobal.diagnosticDisableCoil Xor bitMask
            'we need to make sure there aren't fires left in the outputs just in case
            'we are stopped with the engine running
            frmGlobal.diagnosticFireDigital1 = 0
            frmGlobal.diagnosticFireDigital2 = 0
        End If

        frmEthernet.WriteDiagnosticOutputs()
        setEnable()
    End Sub

    ''' <summary>
    ''' Rebuilds the digital output captions in the same format as SetupButtons, after the
    ''' configured names change.
    ''' </summary>
    Public Sub updateForm()
        'update the digital output names
        For i As Integer = 0 To UBound(frmGlobal.engineData.digitalOutputType)
            digitalOutputbutton(i).Text = "Fire #" & i + 1 & Chr(13) & Chr(10) & "(" & Trim(frmGlobal.engineData.digitalOutputName(i).nameString) & ")"
        Next

    End Sub

    ''' <summary>
    ''' Replays the last fired channel once. The fire methods and this line both stop Timer2, so
    ''' only turnAllOff re-arms it. A repeated coil therefore cycles as 500 ms on plus 1000 ms wait,
    ''' 1.5 s per fire. repeatTask 0 fires nothing.
    ''' </summary>
    Private Sub Timer2_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer2.Tick
        Select Case repeatTask
            Case EVENT_TYPE_OPEN_INJECTOR
                fireInjector(repeatChannel)
            Case EVENT_TYPE_FIRE_COIL
                fireCoil(repeatChannel)
            Case EVENT_TYPE_FIRE_DIGITAL
                fireDigital(repeatChannel)
        End Select
        Timer2.Enabled = False
    End Sub

    Private Sub injectorCheckBoxCheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        'by sending malformed commands to the ECU we can run the injector continuous so we don't
        'have to use the buttons. (i.e. the button normally toggles the output digital state,
        'this keeps it on all the time. Once the dialog box opens, the ECU will be running normally)
        If setupFlag = True Then
            Exit Sub
        End If
        ' Tag 0 opens the dialog for channel 1. The box is unchecked once the modal dialog closes;
        ' that uncheck re-enters this handler, but with Checked False it opens nothing.
        Dim senderValue As String = CType(sender, CheckBox).Tag
        If injectorCheckBox(senderValue).Checked = True Then
            Dim x As New frmOutputDiagnostics1(senderValue + 1)
            x.ShowDialog(Me)
            injectorCheckBox(senderValue).Checked = False
        End If
    End Sub

    ''' <summary>
    ''' Sends the new enable value with every fire mask zeroed, so the write cannot also start a
    ''' pulse.
    ''' </summary>
    Private Sub fixedCheckBoxCheckChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If setupFlag = True Then
            Exit Sub
        End If
        If fixedCheckBox.Checked = True Then
            frmGlobal.diagnosticFixedAdvanceEnable = 1
        Else
            frmGlobal.diagnosticFixedAdvanceEnable = 0
        End If
        frmGlobal.diagnosticFireCoil = 0
        frmGlobal.diagnosticFireInjector = 0
        frmGlobal.diagnosticFireDigital1 = 0
        frmGlobal.diagnosticFireDigital2 = 0

        frmEthernet.WriteDiagnosticOutputs()
    End Sub

    ''' <summary>
    ''' The typed angle is converted to ECU units and back, and the box then shows the value the ECU
    ''' will actually use. A write is sent only when the converted value differs from the current
    ''' diagnosticFixedAdvance, with every fire mask zeroed.
    ''' </summary>
    Private Sub fixedTextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim value As Short
        If setupFlag = True Then
            Exit Sub
        End If
        Dim x As MyTextBox = sender
        value = frmGlobal.AngleToEcuUnits(CType(x.SingleValue, Single))
        fixedText.Text = Format(frmGlobal.EcuUnitsToAngle(CType(value, Short)), "F1")
        If frmGlobal.diagnosticFixedAdvance <> value Then
            frmGlobal.diagnosticFixedAdvance = value
            frmGlobal.diagnosticFireCoil = 0
            frmGlobal.diagnosticFireInjector = 0
            frmGlobal.diagnosticFireDigital1 = 0
            frmGlobal.diagnosticFireDigital2 = 0
            frmEthernet.WriteDiagnosticOutputs()
        End If

    End Sub
End Class
