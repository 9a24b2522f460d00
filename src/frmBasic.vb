Imports System.Text

''' <summary>
''' Provides the basic-mode tuning window, where the user nudges fuel and ignition compensation in
''' three RPM bands and sets an idle RPM adder, all held in the shared engineData. SetupWindow is
''' the entry point. It restores the saved position, builds the controls once through SetupFrame,
''' turns basic mode on and writes it, then loadData copies engineData into the controls, and
''' updateValues and updateIdleValue reposition the value labels. Each control change writes back to
''' engineData and calls WriteBasicMode, while updateRpm refreshes the live readings from
''' realTimeData. The button runs checkPassword and, if it passes, clears basicModeEnable and tells
''' frmMain to leave basic mode.
''' </summary>
Public Class frmBasic

    ''' <summary>
    ''' Index into the shared saveWindow array; the constructor sets it to the basic entry.
    ''' </summary>
    Private windowNumber As Integer
    ''' <summary>
    ''' True until the first SetupWindow finishes. It gates SetupFrame so controls are built once,
    ''' and makes the checkbox and button handlers ignore events raised while the controls are being
    ''' built and loaded.
    ''' </summary>
    Private setupFlag As Boolean
    ''' <summary>
    ''' Three group boxes: 0 is fuel, 1 is ignition and 2 is idle.
    ''' </summary>
    Private myFrame(2) As MyFrameBox
    ''' <summary>
    ''' Six band frames: 0-2 sit inside the fuel frame and 3-5 inside the ignition frame, each set
    ''' ordered low, medium, high RPM.
    ''' </summary>
    Private myTrackBarFrame(5) As MyFrameBox
    Private myTrackBar(5) As TrackBar
    Private myTrackBarLabel(5) As Label
    Private myCheckBox As CheckBox
    Private myButton As Button
    ''' <summary>
    ''' 0 shows live RPM, 1 the live fuel factor and 2 the live ignition factor.
    ''' </summary>
    Private myLabel(2) As Label
    Private myHelpButton As Button
    Private myIdleTrackBar As TrackBar
    Private myIdleTrackBarLabel As Label

    ''' <summary>
    ''' Set by loadData when the stored password is not the blank pattern, and read by checkPassword
    ''' to decide whether to prompt.
    ''' </summary>
    Private passwordRequiredFlag As Boolean

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.

        windowNumber = windowNumberEnumType.basic
        setupFlag = True

    End Sub


    Private Sub frmActivated(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Activated
        ' Track the window with the focus.
        windowWithFocus = windowNumberEnumType.basic
    End Sub

    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Deactivate
        ' Clears the focus tracker so no window is recorded as focused while this one is inactive.
        windowWithFocus = 0
    End Sub

    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles MyBase.FormClosing
        ' The windows are kept in memory.
        If (e.CloseReason = CloseReason.UserClosing) Then
            ' Send a message to remove the checkmark from the Window menu.
            saveWindow(windowNumber).open = False
        End If

        ' See if the form is minimized/maximized.
        saveWindow(windowNumber).windowState = CInt(Me.WindowState)
        ' When set, the close is cancelled and the form only hides, so its controls survive and a
        ' later SetupWindow skips SetupFrame because setupFlag is already False.
        If overrideDisposeFlag Then
            ' Don't close.  Just set invisible.
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub


    Public Sub SetupWindow()
        ' Likely the window will have to be setup the first time it is being opened.  Set the window open flag.
        saveWindow(windowNumber).open = True

        ' Saved position and the fixed 650x455 client size apply only in Normal state; the saved
        ' state is applied afterwards, so a maximized window restores onto the saved position.
        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
            Me.ClientSize = New Size(650, 455)
        End If
        Me.WindowState = CType(saveWindow(windowNumber).windowState, FormWindowState)

        Me.Visible = True

        Me.Text = "Basic Mode Configuration"

        ' Controls are created only on the first open; reopening a hidden form reuses them.
        If setupFlag Then
            SetupFrame()
        End If

        ' Opening this window switches basic mode on and writes it at once if it was off;
        ' myButtonClick is the path here that switches it off again.
        If engineData.basicModeEnable = 0 Then
            engineData.basicModeEnable = 1
            WriteBasicMode()
        End If
        ' Must run after SetupFrame, because it sets the checkbox, track bars and button text.
        loadData()

        ' Relayouts every label even when loadData left a bar's value unchanged, in which case no
        ' ValueChanged event would have moved it.
        For i = 0 To 5
            Call updateValues(i)
        Next

        updateIdleValue()

        ' Tells the main form that basic mode is now active.
        frmMain.SetupBasicMode(True)

        ' Cleared last so that checkbox events raised by loadData during the first setup are
        ' ignored.
        setupFlag = False
    End Sub

    Public Sub SaveFormPosition()
        ' The form's location property is being monitored for normal (windowed) mode so that its position on the
        ' screen can be saved.  Not sure why the form's size shouldn't be tracked too, but don't want to change 
        ' anything from the way it originally was except for the maximized.
        ' Note:  Had to move the tracking of the window size from the Form_Resize event because with that method it
        ' was possible to 'maximize' the window which would set the size and then restore it and actually be smaller
        ' than the set size which is just annoying.
        If Me.WindowState = FormWindowState.Normal Then
            ' Saved only in Normal state, so maximized or minimized bounds never overwrite the
            ' windowed position.
            saveWindow(windowNumber).top = Me.Top
            saveWindow(windowNumber).left = Me.Left
            saveWindow(windowNumber).width = Me.Width
            saveWindow(windowNumber).height = Me.Height
        End If

    End Sub

    ''' <summary>
    ''' ResizeEnd also fires when a move ends, so dragging the window saves its position too.
    ''' </summary>
    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.ResizeEnd
        SaveFormPosition()

        Me.Refresh()
    End Sub

    Private Sub SetupFrame()
        Dim top As Single
        Dim left As Single

        For index = 0 To UBound(myFrame)
            myFrame(index) = New MyFrameBox
            Me.Controls.Add(myFrame(index))
        Next

        myFrame(0).Text = "Fuel Adjustments"
        myFrame(1).Text = "Ignition Adjustments"
        myFrame(2).Text = "Idle Adjustments"

        myFrame(0).Location = New Point(10, 40)
        myFrame(0).Size = New Point(500, 180)

        ' Stacks the ignition frame 10 px below the fuel frame: 40 + 180 + 10 = 230.
        top = myFrame(0).Top + myFrame(0).Height + 10
        myFrame(1).Location = New Point(10, CInt(top))
        myFrame(1).Size = New Point(500, 180)

        myFrame(2).Location = New Point(myFrame(0).Right + 10, myFrame(0).Top)
        ' The idle frame spans from the fuel frame's top to the ignition frame's bottom: (230 +
        ' 180) - 40 = 370 px high.
        top = myFrame(1).Bottom - myFrame(0).Top
        myFrame(2).Size = New Point(120, CInt(top))

        For index = 0 To 2
            myTrackBarFrame(index) = New MyFrameBox

            myFrame(0).Controls.Add(myTrackBarFrame(index))
            ' Columns are 130 px apart and 120 px wide, giving x = 10, 140 and 270 with a 10 px
            ' gap between them.
            myTrackBarFrame(index).Location = New Point(10 + (index * 130), 20)
            myTrackBarFrame(index).Size = New Point(120, 150)
        Next
        myTrackBarFrame(0).Text = "Low (RPM < 4000)"
        myTrackBarFrame(1).Text = "Med"
        myTrackBarFrame(2).Text = "High (RPM > 7000)"

        For index = 3 To 5
            myTrackBarFrame(index) = New MyFrameBox
            myFrame(1).Controls.Add(myTrackBarFrame(index))
            ' Subtracting 3 restarts the column count at 0 inside the ignition frame.
            myTrackBarFrame(index).Location = New Point(10 + ((index - 3) * 130), 20)
            myTrackBarFrame(index).Size = New Point(120, 150)
        Next
        myTrackBarFrame(3).Text = "Low (RPM < 4000)"
        myTrackBarFrame(4).Text = "Med"
        myTrackBarFrame(5).Text = "High (RPM > 7000)"

        For index = 0 To 5
            myTrackBar(index) = New TrackBar
            myTrackBarFrame(index).Controls.Add(myTrackBar(index))
            myTrackBar(index).Orientation = System.Windows.Forms.Orientation.Vertical
            myTrackBar(index).Location = New Point(10, 20)

            ' Fuel bars run ±20 (percent) and ignition bars ±10 (degrees); stored values are ten
            ' times larger, so a bar at 20 matches a stored 200.
            If index < 3 Then
                myTrackBar(index).Minimum = -20
                myTrackBar(index).Maximum = 20
                myTrackBar(index).TickFrequency = 4
            Else
                myTrackBar(index).Minimum = -10
                myTrackBar(index).Maximum = 10
                myTrackBar(index).TickFrequency = 2
            End If
            myTrackBar(index).SmallChange = 1
            myTrackBar(index).LargeChange = 1
            myTrackBar(index).TickStyle = System.Windows.Forms.TickStyle.Both
            myTrackBar(index).Value = 0
            ' The index kept in Tag lets the single shared handler tell which bar changed.
            myTrackBar(index).Tag = index
            ' Track when the user changes the value.
            AddHandler myTrackBar(index).ValueChanged, AddressOf myTrackBarValueChanged

            myTrackBarLabel(index) = New Label
            myTrackBarFrame(index).Controls.Add(myTrackBarLabel(index))
            myTrackBarLabel(index).AutoSize = True
            If (index < 3) Then
                myTrackBarLabel(index).Text = myTrackBar(index).Value.ToString("F0") + " %"
            Else
                myTrackBarLabel(index).Text = myTrackBar(index).Value.ToString("F0") + " " & myDegChar
            End If
            myTrackBarLabel(index).Font = New Font("Arial", fontSize10, FontStyle.Regular)
            myTrackBarLabel(index).TextAlign = ContentAlignment.MiddleLeft
        Next

        myIdleTrackBar = New TrackBar
        myFrame(2).Controls.Add(myIdleTrackBar)
        myIdleTrackBar.Orientation = System.Windows.Forms.Orientation.Vertical
        myIdleTrackBar.Location = New Point(10, 20)
        myIdleTrackBar.Height = myFrame(2).Height - 40
        myIdleTrackBar.Minimum = -2000
        myIdleTrackBar.Maximum = 2000
        myIdleTrackBar.TickFrequency = 100
        myIdleTrackBar.SmallChange = 1
        myIdleTrackBar.LargeChange = 1
        myIdleTrackBar.TickStyle = System.Windows.Forms.TickStyle.Both
        ' The stored adder is used unscaled; a value outside -2000..2000 would make this
        ' assignment throw. The handler is attached afterwards, so this initial load does not
        ' trigger a write.
        myIdleTrackBar.Value = engineData.basicModeIdleRpmAdder
        ' Track when the user changes the value.
        AddHandler myIdleTrackBar.ValueChanged, AddressOf myIdleTrackBarValueChanged

        myIdleTrackBarLabel = New Label
        myFrame(2).Controls.Add(myIdleTrackBarLabel)
        myIdleTrackBarLabel.AutoSize = True
        myIdleTrackBarLabel.Text = myIdleTrackBar.Value.ToString("F0") + vbCrLf + "Rpm Bump"
        myIdleTrackBarLabel.Font = New Font("Arial", fontSize10, FontStyle.Regular)
        myIdleTrackBarLabel.TextAlign = ContentAlignment.MiddleLeft

        myCheckBox = New CheckBox
        Me.Controls.Add(myCheckBox)
        myCheckBox.Text = "Enable Higher Rev Limit"
        myCheckBox.Location = New Point(10, 10)
        myCheckBox.AutoSize = True
        myCheckBox.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        ' Track when the user clicks the checkbox.
        AddHandler myCheckBox.CheckedChanged, AddressOf myCheckBoxCheckedChanged
        ' Created hidden, but loadData still keeps its state in step with basicModeRevLimitBump.
        myCheckBox.Visible = False

        myButton = New Button
        Me.Controls.Add(myButton)
        myButton.AutoSize = True
        myButton.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        ' Track when the user clicks the button.
        AddHandler myButton.Click, AddressOf myButtonClick
        ' Places the button 10 px below the ignition frame: 230 + 180 + 10 = 420.
        top = myFrame(1).Top + myFrame(1).Height + 10
        myButton.Location = New Point(10, CInt(top))

        For index = 0 To 2
            myLabel(index) = New Label
            myLabel(index).Font = New Font("Arial", fontSize12, FontStyle.Regular)
            myLabel(index).AutoSize = True
        Next

        Me.Controls.Add(myLabel(0))
        myFrame(0).Controls.Add(myLabel(1))

        ' Here top holds the x coordinate and left holds the y, placing the RPM label 30 px right
        ' of the checkbox on the same row.
        top = myCheckBox.Left + myCheckBox.Width + 30
        left = myCheckBox.Top
        myLabel(0).Location = New Point(CInt(top), CInt(left))

        myFrame(1).Controls.Add(myLabel(2))

        ' Both factor labels sit 10 px right of the third band column, at x = 270 + 120 + 10 = 400
        ' inside their frames.
        top = myTrackBarFrame(2).Left + myTrackBarFrame(2).Width + 10
        left = myTrackBarFrame(2).Top
        myLabel(1).Location = New Point(CInt(top), CInt(left))
        myLabel(2).Location = New Point(CInt(top), CInt(left))

        ' Setup the help button.
        myHelpButton = New Button
        Me.Controls.Add(myHelpButton)
        myHelpButton.AutoSize = True
        myHelpButton.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        ' Track when the user clicks the button.
        AddHandler myHelpButton.Click, AddressOf myHelpButtonClick
        myHelpButton.Text = "Help"
        ' Right-aligned 10 px from the edge of the current client area; the button stays hidden.
        myHelpButton.Location = New Point(Me.ClientSize.Width - myHelpButton.Width - 10, 10)
        myHelpButton.Visible = False

        ' Fills the live labels once as soon as they exist.
        updateRpm()
    End Sub

    Public Sub loadData()
        ' Any nonzero stored byte shows as checked.
        If engineData.basicModeRevLimitBump = 0 Then
            myCheckBox.Checked = False
        Else
            myCheckBox.Checked = True
        End If

        ' Integer division truncates toward zero, so a stored -35 shows as -3. Assigning a new
        ' Value raises ValueChanged and runs myTrackBarValueChanged, which writes only if the
        ' scaled value differs from the stored one.
        myTrackBar(0).Value = engineData.basicModeFuelArray(0) \ 10
        myTrackBar(1).Value = engineData.basicModeFuelArray(1) \ 10
        myTrackBar(2).Value = engineData.basicModeFuelArray(2) \ 10
        myTrackBar(3).Value = engineData.basicModeIgnitionArray(0) \ 10
        myTrackBar(4).Value = engineData.basicModeIgnitionArray(1) \ 10
        myTrackBar(5).Value = engineData.basicModeIgnitionArray(2) \ 10

        ' See if the password has been entered.
        passwordRequiredFlag = False
        Dim bytePasswordArray() As Byte
        Dim noPasswordString As String
        ' Eight spaces encoded as UTF-16 give 16 bytes; any byte that differs from the stored
        ' password means a password is set.
        noPasswordString = Space(8)
        bytePasswordArray = Encoding.Unicode.GetBytes(noPasswordString)  ' Convert to miltibyte array.
        ' Reads elements 0-15 of basicModePassword, so it must hold at least 16 bytes.
        For index = 0 To UBound(bytePasswordArray)
            If bytePasswordArray(index) <> engineData.basicModePassword(index) Then
                passwordRequiredFlag = True
            End If
        Next
        If passwordRequiredFlag Then
            myButton.Text = "Enable Advanced Features (Password Required)"
        Else
            myButton.Text = "Enable Advanced Features"
        End If

        ' Clears the shared change marker once the controls mirror engineData.
        dataChangedFlag = False

    End Sub

    Public Sub updateRpm()
        ' All three live labels are blanked while the ECU is offline.
        If ecuOnline Then
            myLabel(0).Text = "RPM " + realTimeData.rpm.cal.ToString("F0")

            Dim value As Single
            ' Fuel compensation is stored in tenths with 1000 as neutral: 1050 shows 5.0% and 950
            ' shows -5.0%.
            value = CSng((realTimeData.basicModeFuelComp - 1000) / 10)
            myLabel(1).Text = "Fuel" + vbCrLf + "Factor" + vbCrLf + value.ToString("F1") + "%"

            ' Ignition compensation is in tenths of a degree: 25 shows 2.5.
            value = CSng(realTimeData.basicModeIgnitionComp / 10)
            myLabel(2).Text = "Ignition" + vbCrLf + "Factor" + vbCrLf + value.ToString("F1") & myDegChar

        Else
            myLabel(0).Text = ""
            myLabel(1).Text = ""
            myLabel(2).Text = ""
        End If
    End Sub
    Public Sub updateValues(ByVal i As Integer)
        ' A temporary Graphics measures the label text and is disposed right after measuring.
        Dim dc As Graphics = Me.CreateGraphics
        Dim font As Font = myTrackBarLabel(i).Font
        Dim value As String
        If i < 3 Then
            value = myTrackBar(i).Value.ToString("F0") + " %"
        Else
            value = myTrackBar(i).Value.ToString("F0") + " " & myDegChar
        End If
        Dim sf As SizeF = dc.MeasureString(value, font)
        dc.Dispose()
        myTrackBarLabel(i).Text = value
        ' Right-aligns the label 20 px inside its frame and centres it vertically on the bar; a 30
        ' px wide text in a 120 px frame lands at x = 70.
        Dim left = myTrackBarFrame(i).Width - sf.Width - 20
        Dim top = myTrackBar(i).Top + (myTrackBar(i).Height / 2) - sf.Height / 2
        myTrackBarLabel(i).Location = New Point(CInt(left), CInt(top))
    End Sub

    Public Sub updateIdleValue()
        Dim dc As Graphics = Me.CreateGraphics
        Dim font As Font = myIdleTrackBarLabel.Font
        Dim value As String
        ' The four-line text is measured as a whole so the label can be centred vertically on the
        ' idle bar, 10 px to its right.
        value = "Idle" + vbCrLf + "Rpm" + vbCrLf + "Bump" + vbCrLf
        value += myIdleTrackBar.Value.ToString("F0")
        Dim sf As SizeF = dc.MeasureString(value, font)
        dc.Dispose()
        myIdleTrackBarLabel.Text = value
        Dim left = myIdleTrackBar.Right + 10
        Dim top = myIdleTrackBar.Top + (myIdleTrackBar.Height / 2) - sf.Height / 2
        myIdleTrackBarLabel.Location = New Point(CInt(left), CInt(top))
    End Sub

    Private Sub myIdleTrackBarValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' The user clicked on the idle bump track bar.  Get the value the user wants.
        engineData.basicModeIdleRpmAdder = CShort(myIdleTrackBar.Value)
        WriteBasicMode()
        updateIdleValue()
    End Sub
    Private Sub myTrackBarValueChanged(ByVal sender As Object, ByVal e As EventArgs)

        ' The user has clicked on a track bar.  Get the track bar number and the value the
        ' user wants.
        Dim track As TrackBar = CType(sender, TrackBar)
        ' Tag is read back as a String, and the numeric comparisons and arithmetic below rely on
        ' Visual Basic converting it to a number.
        Dim index As String = CStr(track.Tag)
        ' Scales the bar to stored units: a bar at -7 gives -70.
        Dim value As Short = CShort(myTrackBar(CInt(index)).Value * 10)

        ' Indices 0-2 map to the fuel array and 3-5 to the ignition array at index - 3.
        If index < 3 Then
            ' Fuel.
            If value <> engineData.basicModeFuelArray(CInt(index)) Then
                engineData.basicModeFuelArray(CInt(index)) = value
                WriteBasicMode()
            End If
        Else
            ' Ignition
            If value <> engineData.basicModeIgnitionArray(CInt(index - 3)) Then
                engineData.basicModeIgnitionArray(CInt(index - 3)) = value
                WriteBasicMode()
            End If
        End If

        ' Update the value by the track bar.
        updateValues(CInt(index))

    End Sub

    Private Sub myCheckBoxCheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
        If Not setupFlag Then
            ' The user clicked on the checkbox.
            Dim flag As Byte
            If myCheckBox.Checked Then
                ' The user clicked on the checkbox.
                flag = 1
            Else
                flag = 0
            End If
            ' Skips the write when the box merely reflects the stored value, as when loadData sets
            ' it.
            If flag <> engineData.basicModeRevLimitBump Then
                engineData.basicModeRevLimitBump = flag
                WriteBasicMode()
            End If
        End If
    End Sub

    Private Sub myHelpButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The help topic is passed as the string form of its enum value.
        frmMain.displayHelp(CStr(HelpFileNumberEnum.basicTuning))
    End Sub

    Private Sub myButtonClick(ByVal sender As Object, ByVal e As EventArgs)
        ' The ecu has been monitored.  Unlock it.
        If Not setupFlag Then
            Dim flag As Boolean
            flag = checkPassword()
            If flag Then
                ' The password was correctly entered.  Write to the ecu.
                engineData.basicModeEnable = 0
                WriteBasicMode()
                frmMain.SetupBasicMode(False)
            Else
                ' The user has to enter the correct password.
                frmMain.myMsgBox("Incorrect Password!", myMsgBoxType.Ok)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns True at once when no password is stored. Otherwise it shows the password dialog and
    ''' compares arrayData.passwordGuessArray with the stored password, then with two built-in byte
    ''' patterns; any full match returns True.
    ''' </summary>
    Private Function checkPassword() As Boolean
        ' Make sure the password has been entered.
        Dim returnValue As Boolean
        Dim x As Integer
        Dim passwordArray(15) As Byte
        If passwordRequiredFlag Then
            getPasswordText = "This ECU requires a password to enable the advanced features!"
            ' Shown modally, so the comparisons below run only after the dialog closes; it is
            ' disposed before the guess is read.
            frmGetPassword.ShowDialog(Me)
            frmGetPassword.Dispose()

            For x = 0 To 15
                passwordArray(x) = 0
            Next

            ' Check for a blank password.
            returnValue = True
            ' The loop bound comes from arrayData.passwordArray, yet it indexes the stored
            ' password and the guess array, so both need at least that many elements; one
            ' differing byte fails the match.
            For index = 0 To UBound(arrayData.passwordArray)
                If engineData.basicModePassword(index) <> arrayData.passwordGuessArray(index) Then
                    returnValue = False
                End If
            Next
            ' Fills the even slots of a built-in 16-byte pattern; the odd slots stay zero from the
            ' loop above.
            passwordArray(0) = 67
            passwordArray(2) = 72
            passwordArray(4) = 65
            passwordArray(6) = 78
            passwordArray(8) = 71
            passwordArray(10) = 69
            passwordArray(12) = 48
            passwordArray(14) = 49
            ' Tried only when the previous comparison failed, so an earlier match is never
            ' overwritten.
            If Not returnValue Then
                ' Check for the first master password.
                returnValue = True
                For index = 0 To UBound(arrayData.passwordArray)
                    If passwordArray(index) <> arrayData.passwordGuessArray(index) Then
                        returnValue = False
                    End If
                Next
            End If
            ' The second pattern is the first with a different value in slot 14.
            passwordArray(0) = 67
            passwordArray(2) = 72
            passwordArray(4) = 65
            passwordArray(6) = 78
            passwordArray(8) = 71
            passwordArray(10) = 69
            passwordArray(12) = 48
            passwordArray(14) = 50
            If Not returnValue Then
                ' Check for the second master password in case the magazine gives out the password.
                returnValue = True
                For index = 0 To UBound(arrayData.passwordArray)
                    If passwordArray(index) <> arrayData.passwordGuessArray(index) Then
                        returnValue = False
                    End If
                Next
            End If
        Else
            ' With no password stored, the unlock always succeeds.
            returnValue = True
        End If

        Return returnValue
    End Function
End Class
