Public Class frmAnalog1

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        windowNumber = 52
        ' This stays True until SetupFrame has finished. The first updateWindow sets SelectedIndex
        ' on every combo, and the change handlers must ignore those events rather than write to
        ' the controller.
        setupFlag = True

    End Sub

#Region "Variables"
    Private windowNumber As Integer
    Private setupFlag As Boolean

    'MyFrame variables
    Private myFrame(3) As MyFrameBox
    Private myChannelCombo(3) As MyComboBox
    Private myTypeCombo(3) As MyComboBox

    Private myLabel(3, 2) As Label
    Private myText(3, 1) As MyTextBox
#End Region

#Region "Form management"
    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated

        'Remember that this window has the focus
        windowWithFocus = 52

        If ignitionOnlyFlag = True Then
            Me.Text = "User Inputs: Cut Ignition"
        Else : Me.Text = "User Inputs: Cut Fuel/Ignition"
        End If

    End Sub
    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate

        'Set the windows with focus to zero
        windowWithFocus = 0

    End Sub
    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles MyBase.FormClosing

        'Capture the 'X' button
        If e.CloseReason = CloseReason.UserClosing Then
            ' Only a user close marks the window as not open. Closes for other reasons leave the
            ' flag as it was.
            saveWindow(windowNumber).open = False
        End If

        'Save the current form state (normal/minimized/maximized)
        saveWindow(windowNumber).windowState = CInt(Me.WindowState)

        'During a program close sequence, the window is not given the option to save its current state.
        'It is assumed by the close sequence that all forms are elligible to be destroyed.
        'Since I am preventing this, I make sure the window does not close when it shouldn't, and just hide.
        'Other close/hide/show code in this form intentionally set windows####open=false even during a program close sequence.
        If overrideDisposeFlag = True Then
            ' Cancelling the close keeps the form alive and only hides it. The open flag set above
            ' is kept, so SetupWindow can show it again later.
            e.Cancel = True
            Me.Visible = False
        End If

    End Sub
    Public Sub SetupWindow()
        'Set Open flag
        saveWindow(windowNumber).open = True

        'Set to last position and size
        If Me.WindowState = FormWindowState.Normal Then
            ' The saved position is applied only in Normal state, and before the saved WindowState
            ' is restored.
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
            ' The fixed size fits four frames: 10 + 4 × (10 + 200) = 850 wide and 10 + 150 + 10 =
            ' 170 high.
            Me.ClientSize = New Point(850, 170)
        End If
        Me.WindowState = CType(saveWindow(windowNumber).windowState, FormWindowState)

        'Now show the window
        Me.Visible = True

        'Setup the rest for first time opened
        If setupFlag = True Then
            ' Controls are built once, on first show. Later shows only refresh their values.
            SetupFrame()
            setupFlag = False
            'Else setup this form for next time opened 
        Else : updateWindow() 'Update this form with current data
        End If
    End Sub

    ''' <summary>
    ''' Bounds are stored only in Normal state, so a minimized or maximized window never overwrites
    ''' the restore position.
    ''' </summary>
    Public Sub SaveFormPosition()

        'Do not save any information unless window is normal
        If Me.WindowState <> FormWindowState.Normal Then Exit Sub

        'Save top,left,width,height for restoring window to original size and location
        saveWindow(windowNumber).top = Me.Top
        saveWindow(windowNumber).left = Me.Left
        saveWindow(windowNumber).width = Me.Width
        saveWindow(windowNumber).height = Me.Height

    End Sub
    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        'Save new window position
        SaveFormPosition()
        Me.Refresh()
    End Sub
#End Region

#Region "Setup form"
    Private Sub SetupFrame()

        'Create the number of Frames needed
        For i As Integer = 0 To UBound(myFrame)
            myFrame(i) = New MyFrameBox
            Me.Controls.Add(myFrame(i))
            myFrame(i).Text = "Cut #" & CStr(i + 1)
            myFrame(i).Font = New Font("Arial", fontSize8, FontStyle.Regular)

            'Create Channel Combo's
            myChannelCombo(i) = New MyComboBox
            myFrame(i).Controls.Add(myChannelCombo(i))
            myChannelCombo(i).Tag = i 'Remember our frame index

            'Create Type Combo's
            myTypeCombo(i) = New MyComboBox
            myFrame(i).Controls.Add(myTypeCombo(i))
            myTypeCombo(i).Tag = i 'Remember our frame index

            'Set fonts
            myTypeCombo(i).Font = New Font("Arial", fontSize8, FontStyle.Regular)
            myChannelCombo(i).Font = New Font("Arial", fontSize8, FontStyle.Regular)

        Next i

        'Create Textboxes
        For x As Integer = 0 To UBound(myLabel)

            For y As Integer = 0 To 1
                myLabel(x, y) = New Label
                myText(x, y) = New MyTextBox

                myFrame(x).Controls.Add(myLabel(x, y))
                myFrame(x).Controls.Add(myText(x, y))

                'Setup Labels
                myLabel(x, y).AutoSize = True
                myLabel(x, y).Text = "Point #" & CStr(y + 1)
                myLabel(x, y).Font = New Font("Arial", fontSize8, FontStyle.Regular)

                'Setup Textboxes
                myText(x, y).Width = 50
                myText(x, y).TextAlign = HorizontalAlignment.Center
                ' This encodes the frame and point for myText_LostFocus, which gets only the
                ' sender. Keep the two in step.
                myText(x, y).Tag = x + (10 * y) 'Remember our array indexes for use later
                myText(x, y).Font = New Font("Arial", fontSize8, FontStyle.Regular)
                AddHandler myText(x, y).LostFocus, AddressOf myText_LostFocus
                ' Entry is limited to 0-6000, whatever units the channel shows.
                myText(x, y).myMinValue = 0
                myText(x, y).myMaxValue = 6000
            Next y
            ' Index 2 is the units label. updateWindow changes its text to match the channel.
            myLabel(x, 2) = New Label
            myFrame(x).Controls.Add(myLabel(x, 2))
            myLabel(x, 2).AutoSize = True
            myLabel(x, 2).Text = "(Volts)"
            myLabel(x, 2).Font = New Font("Arial", fontSize8, FontStyle.Regular)
        Next x

        'Load channel/type combo for each frame
        For f As Integer = 0 To UBound(myTypeCombo)
            ' Each combo's item index is the stored value, so the item order must match
            ' analogCutTypeArray and analogCutChannelArray.
            myTypeCombo(f).Items.Clear()
            For i As Integer = 0 To UBound(analogCutTypeArray)
                myTypeCombo(f).Items.Add(analogCutTypeArray(i))
                myTypeCombo(f).MyFormatFlag = Windows.Forms.TextFormatFlags.HorizontalCenter
            Next i
            'add handler to combo box
            AddHandler myTypeCombo(f).SelectedIndexChanged, AddressOf myTypeCombo_SelectedIndexChanged
        Next f

        'Channel combo
        For f As Integer = 0 To UBound(myChannelCombo)
            myChannelCombo(f).Items.Clear()
            For i As Integer = 0 To UBound(analogCutChannelArray)
                myChannelCombo(f).Items.Add(analogCutChannelArray(i))
                myChannelCombo(f).MyFormatFlag = Windows.Forms.TextFormatFlags.HorizontalCenter
            Next i
            'add handler to combo box
            AddHandler myChannelCombo(f).SelectedIndexChanged, AddressOf myChannelCombo_SelectedIndexChanged
        Next f

        'Set current values and move window
        updateWindow()
        moveFrame()

    End Sub
    Private Sub moveFrame()
        Dim frameHeight As Integer = 150
        Dim frameWidth As Integer = 200
        Dim textBoxX As Integer

        'Place Frames
        For i As Integer = 0 To UBound(myFrame)
            ' Frames are spaced 210 apart, at x = 10, 220, 430 and 640.
            myFrame(i).Location = New Point(10 + ((10 + frameWidth) * i), 10)
            myFrame(i).Size = New Point(frameWidth, frameHeight)
        Next i

        'Now place the channel & type combos inside the frames
        For f As Integer = 0 To UBound(myChannelCombo)
            myChannelCombo(f).Location = New Point(10, 20)
            myChannelCombo(f).Width = frameWidth - 20
            myChannelCombo(f).Tag = f 'Remember our frame index

            myTypeCombo(f).Location = New Point(10, 50)
            myTypeCombo(f).Width = frameWidth - 20
        Next f

        'Write text items
        For x As Integer = 0 To UBound(myLabel)
            'Place the second myText against the right side of the frame
            textBoxX = myFrame(x).Width - myText(x, 1).Width - 15
            myLabel(x, 0).Location = New Point(15, 100)
            myText(x, 0).Location = New Point(15, 120)
            myLabel(x, 1).Location = New Point(textBoxX, 100)
            myText(x, 1).Location = New Point(textBoxX, 120)
            ' The units label sits to the right of point 1, at 15 + 50 + 15 = 80.
            myLabel(x, 2).Location = New Point(myText(x, 0).Right + 15, 120)
        Next x

    End Sub
#End Region

#Region "User Changes"
    Private Sub myTypeCombo_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim myFrame As Integer
        Dim myCombo As MyComboBox
        Dim selectedIndex As Integer

        'Get the combo box tag (frame) and combobox
        myCombo = DirectCast(sender, MyComboBox)
        ' The tag gives the frame index set in SetupFrame.
        myFrame = CInt(myCombo.Tag)

        'Avoid change during during setups
        If setupFlag = False Then

            'Update if user made change
            selectedIndex = myTypeCombo(myFrame).SelectedIndex
            ' updateWindow sets SelectedIndex again, which can re-enter this handler. This
            ' comparison with engineData stops that from sending the same data a second time.
            If selectedIndex <> engineData.analogCutType(myFrame) Then
                engineData.analogCutType(myFrame) = CByte(selectedIndex)

                'Send new data
                WriteAnalogArrays()

            End If

            'Update window
            updateWindow()
        End If
    End Sub

    Private Sub myChannelCombo_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim myFrame As Integer
        Dim myCombo As MyComboBox
        Dim selectedIndex As Integer

        'Get the combo box tag (frame) and combobox
        myCombo = DirectCast(sender, MyComboBox)
        myFrame = CInt(myCombo.Tag)

        'Avoid change during during setups
        If setupFlag = False Then

            'Update if user made change
            selectedIndex = myChannelCombo(myFrame).SelectedIndex
            ' A change made by updateWindow finds the stored channel equal to the selection. That
            ' skips the write, so the re-entry settles.
            If selectedIndex <> engineData.analogCutChannel(myFrame) Then
                engineData.analogCutChannel(myFrame) = CByte(selectedIndex)

                'Select type automatically
                If selectedIndex = 0 Then
                    engineData.analogCutType(myFrame) = 0
                ElseIf ignitionOnlyFlag = True Then
                    engineData.analogCutType(myFrame) = 2
                End If

                'Send new data
                WriteAnalogArrays()

            End If

            'Update window
            updateWindow()
        End If
    End Sub

    Public Sub updateWindow()

        'Set current combo settings
        For x As Integer = 0 To UBound(engineData.analogCutType)
            myTypeCombo(x).SelectedIndex = engineData.analogCutType(x)
            myChannelCombo(x).SelectedIndex = engineData.analogCutChannel(x)

            'Fill textboxes then hide/show textboxes
            For y As Integer = 0 To UBound(engineData.analogCutPoints, 2)
                ' Channels 1-8 show volts, 9-12 temperature and 13-16 hertz. Any other channel
                ' leaves the points blank.
                Select Case engineData.analogCutChannel(x)
                    Case 1 To 8
                        myText(x, y).Text = EcuUnitsToVolts(engineData.analogCutPoints(x, y)).ToString("F2")
                        myLabel(x, 2).Text = "(Volts)"
                    Case 9 To 12
                        myText(x, y).Text = EcuUnitsToTemperature(engineData.analogCutPoints(x, y)).ToString("F1")
                        If engineData.systemTempType = 0 Then myLabel(x, 2).Text = "(" & myDegChar & "F)" Else myLabel(x, 2).Text = "(" & myDegChar & "C)"
                    Case 13 To 16
                        myText(x, y).Text = CStr(EcuUnitsToFrequency(CShort(engineData.analogCutPoints(x, y).ToString("F1"))))
                        myLabel(x, 2).Text = "(Hz)"
                    Case Else
                        myText(x, y).Text = ""
                End Select
            Next y
        Next x

        'Hide entire frame if there are no points
        For x As Integer = 0 To UBound(engineData.analogCutChannel)
            Dim visibleFlag As Boolean
            ' A frame with channel 0 hides its type combo. A frame with type 0 hides both points
            ' and the units label.
            If engineData.analogCutChannel(x) = 0 Then
                visibleFlag = False
            Else : visibleFlag = True
            End If
            myTypeCombo(x).Visible = visibleFlag
            If engineData.analogCutType(x) = 0 Then
                visibleFlag = False
            Else : visibleFlag = True
            End If
            For y As Integer = 0 To UBound(engineData.analogCutPoints, 2)
                myLabel(x, y).Visible = visibleFlag
                myText(x, y).Visible = visibleFlag
            Next y
            myLabel(x, 2).Visible = visibleFlag
        Next x

        'If ignition only, hide cut type box
        For c As Integer = 0 To 3
            If ignitionOnlyFlag = True Then
                myTypeCombo(c).Visible = False
            End If
        Next c
    End Sub

    Private Sub myText_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim myData As MyTextBox
        Dim myArrayIndex As Integer
        Dim myCutChannel As Integer
        Dim myCutPoint As Integer
        Dim myVoltage As Single
        Dim myUpdateValue As Short

        'Avoid changes during setup
        If setupFlag = False Then

            'Get myText item that changed
            myData = DirectCast(sender, MyTextBox)
            'Get the array value passed earlier
            myArrayIndex = CInt(myData.Tag)

            'Determine point and channel based on passed information
            myCutPoint = myArrayIndex \ 10
            ' The tag stores the frame index plus ten times the point index, so frame 2, point 1
            ' gives 12, which decodes back to point 1 and frame 2. This variable holds the frame
            ' index, not a channel number. The scheme only works while there are fewer than ten
            ' frames.
            myCutChannel = myArrayIndex - (myCutPoint * 10)

            myVoltage = Convert.ToSingle(myText(myCutChannel, myCutPoint).SingleValue)

            'Convert data based on channel setting
            Select Case engineData.analogCutChannel(myCutChannel)
                Case 1 To 7
                    myUpdateValue = VoltsToEcuUnits(myVoltage, 5)
                Case 8
                    myUpdateValue = VoltsToEcuUnits(myVoltage, 22)
                Case 9 To 12
                    myUpdateValue = TemperatureToEcuUnits(myVoltage)
                Case 13 To 16
                    myUpdateValue = frequencyToEcuUnits(myVoltage)
                ' An unrecognised channel stores 0, and that is sent if it differs from the stored
                ' point.
                Case Else
                    'Other items are fixed set point, unknown
                    myUpdateValue = 0
            End Select

            'Set array entry to new value
            If myUpdateValue <> engineData.analogCutPoints(myCutChannel, myCutPoint) Then
                engineData.analogCutPoints(myCutChannel, myCutPoint) = myUpdateValue

                'Send new data
                WriteAnalogArrays()

            End If

            'Update window
            updateWindow()
        End If
    End Sub
#End Region

End Class
