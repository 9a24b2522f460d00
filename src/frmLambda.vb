' Edits the closed-loop lambda/AFR settings held in engineData and shows live lambda-control
' status in a two-column grid. SetupWindow restores the saved window position, builds every
' control once through SetupFrame and setupDataGrid, and then calls updateValues to copy
' engineData into labels, text boxes, check boxes and the sensor combo, converting from ECU units
' to display units. Edits come back through LostFocus, CheckedChanged and SelectedIndexChanged
' handlers. These convert display units back to ECU units, store a field only when it differs from
' engineData, and then send the lambda block. The shared setupFlag makes those handlers ignore
' events while the form is setting control values itself. displayLambdaPosition is public and
' refreshes the grid's value column from realTimeData and compFactors.
Imports System
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Runtime.InteropServices

''' <summary>
''' Window number 25 in the shared window bookkeeping, built from code rather than the designer
''' apart from InitializeComponent.
''' </summary>
Public Class frmLambda
    ''' <summary>
    ''' Index into frmGlobal.saveWindow for this form's saved position, size, state and open flag.
    ''' </summary>
    Private windowNumber As Integer
    ''' <summary>
    ''' True while controls are being created or filled by the form itself. Every edit handler
    ''' checks it is False before touching engineData, so setting Checked, SelectedIndex or Text
    ''' from code does not echo back as a write. It starts True in New and is cleared at the end of
    ''' SetupWindow.
    ''' </summary>
    Private setupFlag As Boolean
    ''' <summary>
    ''' Twenty-five text boxes (0 to 24) paired by index with myLabel. Each box's Tag holds its
    ''' index, so one LostFocus handler can pick the engineData field with a Select Case.
    ''' </summary>
    Private myText(24) As MyTextBox
    Private myLabel(24) As Label
    Private myCheckBox As CheckBox
    ''' <summary>
    ''' Four group frames. Index 0 holds the STF event settings, 1 the LTF event settings, 2 the
    ''' closed loop enables and 3 the Lambda #2 injector mapping.
    ''' </summary>
    Private myFrame(3) As MyFrameBox
    Private LambdaSensorCombo As MyComboBox
    Private LambdaChannelCombo As MyComboBox
    ''' <summary>
    ''' Read-only status grid with 13 rows; column 0 holds titles and column 1 holds live values.
    ''' </summary>
    Private dataGrid As simpleGrid
    ''' <summary>
    ''' Read-only text under the grid that shows decodeLambdaStatus output while the control is open
    ''' loop.
    ''' </summary>
    Private infoText As TextBox
    ''' <summary>
    ''' Grid row indexes. displayLambdaPosition also writes rows 0 to 7 by literal number, and those
    ''' numbers match these constants, so renumbering one means renumbering both; the 13 rows must
    ''' match RowCount in setupDataGrid.
    ''' </summary>
    Private Const DATA_ROW_STATE As Integer = 0
    Private Const DATA_ROW_RPM As Integer = 1
    Private Const DATA_ROW_LOAD As Integer = 2
    Private Const DATA_ROW_LOAD_RATE As Integer = 3
    Private Const DATA_ROW_COOLANT_TEMP As Integer = 4
    Private Const DATA_ROW_START_TIME As Integer = 5
    Private Const DATA_ROW_TRANSPORT As Integer = 6
    Private Const DATA_ROW_LAMBDA_TARGET As Integer = 7
    Private Const DATA_ROW_LAMBDA_1 As Integer = 8
    Private Const DATA_ROW_STF_1 As Integer = 9
    Private Const DATA_ROW_LAMBDA_2 As Integer = 10
    Private Const DATA_ROW_STF_2 As Integer = 11
    Private Const DATA_ROW_LTF As Integer = 12
    ''' <summary>
    ''' Eight check boxes; box i stands for bit i (value 2^i) of engineData.lambda2InjectorMapping.
    ''' </summary>
    Private injectorMappingCheckBox() As CheckBox = New CheckBox(7) {}
    Private injectorMappingLabel As Label
    Private sensorFrame As MyFrameBox
    Private sensorLabel As Label
    Private sensorCombo As MyComboBox
    ''' <summary>
    ''' Sits over the slot of myText(4), which updateValues hides, and opens frmLambda2 when
    ''' clicked.
    ''' </summary>
    Private transportButton As Button

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        windowNumber = 25
        ' Keeps every handler silent until SetupWindow has built and filled the controls for the
        ' first time.
        setupFlag = True
    End Sub

    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        ' Records this window as focused; frmDeactivate clears the value to 0 when focus leaves.
        frmGlobal.windowWithFocus = 25
    End Sub
    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        frmGlobal.windowWithFocus = 0
    End Sub
    ''' <summary>
    ''' Only a close started by the user clears the saved open flag; other close reasons leave it as
    ''' it was. The window state is saved either way. When overrideDisposeFlag is set, the close is
    ''' cancelled and the form only hidden, so its controls and setupFlag survive for a later
    ''' SetupWindow.
    ''' </summary>
    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' e.CloseReason tells you how the form is attemting to close
        If e.CloseReason = CloseReason.UserClosing Then
            frmGlobal.saveWindow(windowNumber).open = False
        End If
        frmGlobal.saveWindow(windowNumber).windowState = CInt(Me.WindowState)
        If frmGlobal.overrideDisposeFlag = True Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub
    ''' <summary>
    ''' Shows the window and brings it up to date. The order matters: position and client size are
    ''' set first, then controls are built once (SetupFrame runs only while setupFlag is still True
    ''' from New), then updateValues fills them. setupFlag is cleared last, so events raised while
    ''' filling are ignored.
    ''' </summary>
    Public Sub SetupWindow()
        frmGlobal.saveWindow(windowNumber).open = True
        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = frmGlobal.saveWindow(windowNumber).top
            Me.Left = frmGlobal.saveWindow(windowNumber).left
            ' SetupFrame sizes infoText from ClientSize.Height, so this fixed 870 x 450 client
            ' area must be set before the first SetupFrame. The layout below fits inside it.
            Me.ClientSize = New System.Drawing.Point(870, 450)
        End If
        ' Restores the saved state after position, so a window saved maximized still has a
        ' sensible normal position to return to.
        Me.WindowState = frmGlobal.saveWindow(windowNumber).windowState
        Me.Visible = True
        Me.Text = "Closed Loop Lambda/AFR Control"
        If setupFlag = True Then SetupFrame()
        Call updateValues()
        setupFlag = False
    End Sub
    Public Sub SaveFormPosition()
        ' Bounds are recorded only in the Normal state, so minimized or maximized bounds never
        ' overwrite the restore position.
        If Me.WindowState = FormWindowState.Normal Then
            frmGlobal.saveWindow(windowNumber).top = Me.Top
            frmGlobal.saveWindow(windowNumber).left = Me.Left
            frmGlobal.saveWindow(windowNumber).width = Me.Width
            frmGlobal.saveWindow(windowNumber).height = Me.Height
        End If
    End Sub
    ''' <summary>
    ''' ResizeEnd also fires when the user finishes dragging the form, so moves are saved as well as
    ''' resizes.
    ''' </summary>
    Private Sub frm_ResizeEnd(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.ResizeEnd
        SaveFormPosition()
        Me.Refresh()
    End Sub
    ''' <summary>
    ''' Creates every dynamic control and lays it out; called once per form instance. The frames and
    ''' the grid are created first because later positions are computed from dataGrid.Right and the
    ''' frame bounds.
    ''' </summary>
    Private Sub SetupFrame()
        Dim i As Integer
        Dim j As Integer
        Dim x() As Byte
        Dim y() As Byte
        Dim yMargin As Integer

        Dim xlabel As Label
        Dim checkbox As System.Windows.Forms.CheckBox
        Dim controlLabel As System.Windows.Forms.Label
        Dim controlCombo As MyComboBox

        myCheckBox = New CheckBox
        Me.Controls.Add(myCheckBox)
        AddHandler myCheckBox.CheckedChanged, AddressOf myCheckBox_CheckChanged
        myCheckBox.Text = "Enable Lambda/AFR Control"
        myCheckBox.AutoSize = True

        ' create the control arrays
        For i = 0 To UBound(myFrame)
            myFrame(i) = New MyFrameBox
            Me.Controls.Add(myFrame(i))
            myFrame(i).Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)
        Next

        ' Must run before anything reads dataGrid's bounds below.
        setupDataGrid()

        myCheckBox.Location = New System.Drawing.Point(10, 10)
        dataGrid.Location = New System.Drawing.Point(10, myCheckBox.Bottom + 10)

        ' All 25 text boxes are first added to frame 0; the layout loops below move the shown ones
        ' to their frame by adding them to another Controls collection. Labels join a frame only
        ' when placed, so hidden pairs leave their labels unparented.
        For i = 0 To UBound(myLabel)
            myLabel(i) = New System.Windows.Forms.Label
            myLabel(i).AutoSize = True
            myLabel(i).Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)

            myText(i) = New MyTextBox
            myText(i).TextAlign = System.Windows.Forms.HorizontalAlignment.Center
            ' The index stored here is what myTextBoxLostFocus uses to choose which engineData
            ' field to update.
            myText(i).Tag = i
            Me.myFrame(0).Controls.Add(myText(i))
            ' Edits are committed when focus leaves a box, not on every keystroke.
            AddHandler myText(i).LostFocus, AddressOf myTextBoxLostFocus
        Next

        ' special control
        transportButton = New Button
        Me.myFrame(0).Controls.Add(transportButton)
        transportButton.Text = "Configure"
        AddHandler transportButton.Click, AddressOf transportButton_Click

        myFrame(0).Text = "STF Event "
        ' With the grid 252 wide at x = 10, frame 0 starts at x = 272 and ends at 562. Frame 2
        ' then starts at 572 and ends at 862, inside the 870 client width.
        myFrame(0).Location = New System.Drawing.Point(dataGrid.Right + 10, 10)
        myFrame(0).Size = New System.Drawing.Point(290, 175)

        myFrame(1).Text = "LTF Event "
        ' Frame 0 ends at y = 185, so frame 1 spans y = 195 to 370, leaving room for the 60-high
        ' sensor frame at y = 380 to 440.
        myFrame(1).Location = New System.Drawing.Point(myFrame(0).Left, myFrame(0).Bottom + 10)
        myFrame(1).Size = New System.Drawing.Point(myFrame(0).Width, 175)

        myFrame(2).Text = "Closed Loop Enables "
        ' Frame 2 spans y = 10 to 260, tall enough for its nine rows at 25 px spacing; frame 3
        ' below it spans 270 to 395.
        myFrame(2).Location = New System.Drawing.Point(myFrame(0).Right + 10, myFrame(0).Top)
        myFrame(2).Size = New System.Drawing.Point(myFrame(1).Width, 250)

        myFrame(3).Text = "Lambda #2 Setup"
        myFrame(3).Location = New System.Drawing.Point(myFrame(2).Left, myFrame(2).Bottom + 10)
        myFrame(3).Size = New System.Drawing.Point(myFrame(2).Width, 125)

        ' labels for the Data Logging Frame
        myLabel(0).Text = "Lambda at 0V"
        myLabel(1).Text = "Lambda at 5V"
        myLabel(2).Text = "Voltage at (lambda=1.00)"
        myLabel(3).Text = "Response Time (ms)"
        myLabel(4).Text = "Transport Delay (rev)"
        myLabel(5).Text = "STF Step Size per Event (%)"
        myLabel(6).Text = "Max STF (%)"
        myLabel(11).Text = "Lambda Deadband (lambda)"
        myLabel(7).Text = "STF Deadband (%)"
        myLabel(8).Text = "Max LTF (%)"
        myLabel(9).Text = "STF Events per LTF Event"
        myLabel(10).Text = "LTF Step Size per Event (%)"
        myLabel(15).Text = "Gain"
        myLabel(12).Text = "Max Positive TPS Rate (%/sec)"
        ' systemTempType 0 gives Fahrenheit labels, any other value Celsius; updateValues repeats
        ' this so the labels follow later unit changes.
        If engineData.systemTempType = 0 Then
            myLabel(13).Text = "Min Coolant Temperature (" & myDegChar & "F)"
            myLabel(14).Text = "Min Coolant Temperature (" & myDegChar & "F)"
        Else
            myLabel(13).Text = "Min Coolant Temperature (" & myDegChar & "C)"
            myLabel(14).Text = "Min Coolant Temperature (" & myDegChar & "C)"
        End If
        myLabel(16).Text = "Startup Time (sec)"
        myLabel(19).Text = "Min Load (%)"
        myLabel(20).Text = "Max Load (%)"
        myLabel(21).Text = "Min RPM"
        myLabel(22).Text = "Max RPM"
        myLabel(23).Text = "Max Negative TPS Rate (%/sec)"
        myLabel(24).Text = "Enable Delay Time (sec)"
        myLabel(17).Text = "Low Out Of Range Volts"
        myLabel(18).Text = "High Out of Range Volts"

        ' hide the labels and text boxes that are not used
        x = New Byte() {0, 1, 2, 17, 18}
        For i = 0 To UBound(x)
            j = x(i)
            myLabel(j).Visible = False
            myText(j).Visible = False
        Next

        ' put labels and controls in STF event frame
        y = New Byte() {3, 4, 5, 6, 11, 15}
        yMargin = 0
        For i = 0 To UBound(y)
            j = y(i)
            If i = 1 Then yMargin = 4
            myFrame(0).Controls.Add(myLabel(j))
            myFrame(0).Controls.Add(myText(j))
            myLabel(j).Location = New System.Drawing.Point(10, 20 + i * 25 + yMargin)
            myText(j).Location = New System.Drawing.Point(170, 20 + i * 25 + yMargin)
        Next

        ' yMargin is still 4 after the loop, so the button starts 2 px above the hidden transport
        ' box and ends 2 px below it, centered on that row.
        transportButton.Location = New Point(myText(4).Location.X, myText(4).Location.Y - (yMargin / 2))
        transportButton.Size = New Point(myText(4).Width, myText(4).Height + yMargin)

        ' LTF frame rows for indexes 7, 8, 9, 10 and 14 land at y = 20, 45, 70, 95 and 120.
        y = New Byte() {7, 8, 9, 10, 14}
        ' put labels and controls in LTF event frame
        For i = 0 To UBound(y)
            j = y(i)
            myFrame(1).Controls.Add(myLabel(j))
            myFrame(1).Controls.Add(myText(j))
            myLabel(j).Location = New System.Drawing.Point(10, 20 + i * 25)
            myText(j).Location = New System.Drawing.Point(170, 20 + i * 25)
        Next

        ' put labels and controls in the lambda closed loop enables frame
        y = New Byte() {12, _
                        23, _
                        13, _
                        16, _
                        19, _
                        20, _
                        21, _
                        22, _
                        24}
        ' Nine rows land at y = 20 to 220. TabIndex 100 + i makes Tab move down this frame in
        ' display order, whatever the creation order of the boxes was.
        For i = 0 To UBound(y)
            j = y(i)
            myFrame(2).Controls.Add(myLabel(j))
            myFrame(2).Controls.Add(myText(j))
            myLabel(j).Location = New System.Drawing.Point(10, 20 + i * 25)
            myText(j).Location = New System.Drawing.Point(170, 20 + i * 25)
            myText(j).TabIndex = 100 + i
        Next

        ' info text
        infoText = New TextBox
        Me.Controls.Add(infoText)
        With infoText
            .Multiline = True
            .ScrollBars = ScrollBars.Vertical
            .ReadOnly = True
            .TabStop = False
            .Location = New System.Drawing.Point(dataGrid.Left, dataGrid.Bottom + 10)
            ' Fills the client width of the grid and runs from 10 px under the grid to 10 px above
            ' the bottom of the 450-high client area.
            .Size = New System.Drawing.Point(dataGrid.Width, ClientSize.Height - dataGrid.Bottom - 20)
        End With

        ' injector mapping label
        injectorMappingLabel = New Label
        myFrame(3).Controls.Add(injectorMappingLabel)
        xlabel = injectorMappingLabel
        xlabel.Text = "Select the injector drivers that control Lambda #2."
        xlabel.Location = New System.Drawing.Point(10, 15)
        xlabel.Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)
        xlabel.AutoSize = True
        ' Only the local alias is dropped; the label stays owned by frame 3's Controls collection.
        xlabel = Nothing

        ' injector mapping check boxes
        j = injectorMappingLabel.Bottom + 10
        ' Two columns of four, 20 px apart: boxes 0 to 3 at x = 10 and boxes 4 to 7 at x = 150.
        ' For example, "Injector #6" (i = 5) lands at (150, j + 20).
        For i = 0 To UBound(injectorMappingCheckBox)
            injectorMappingCheckBox(i) = New CheckBox
            myFrame(3).Controls.Add(injectorMappingCheckBox(i))
            checkbox = injectorMappingCheckBox(i)
            checkbox.Text = "Injector #" & i + 1
            checkbox.Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)
            checkbox.AutoSize = True
            If i < 4 Then
                checkbox.Location = New Point(10, j + i * 20)
            Else
                checkbox.Location = New Point(150, j + (i - 4) * 20)
            End If
            ' Tag holds the bit index; the change handler rebuilds the whole mask from all eight
            ' boxes.
            checkbox.Tag = i
            AddHandler checkbox.CheckedChanged, AddressOf injectorMappingCheckBox_checkedChanged
            checkbox = Nothing
        Next

        ' sensor frame
        sensorFrame = New MyFrameBox
        Me.Controls.Add(sensorFrame)
        sensorLabel = New Label
        sensorFrame.Controls.Add(sensorLabel)
        controlLabel = sensorLabel
        controlLabel.Text = "Temperature Sensor"
        controlLabel.Location = New Point(10, 15)
        controlLabel.Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)
        controlLabel.AutoSize = True
        controlLabel = Nothing

        ' sensor combo
        sensorCombo = New MyComboBox
        sensorFrame.Controls.Add(sensorCombo)
        controlCombo = sensorCombo
        controlCombo.Width = 100
        controlCombo.MyFormatFlag = TextFormatFlags.HorizontalCenter
        AddHandler controlCombo.SelectedIndexChanged, AddressOf sensorComboSelectedIndexChanged
        ' The combo's y is the label's y of 15 minus LabelToTextBoxOffset, placing it on the same
        ' line as the label text at x = 170 like the text boxes.
        controlCombo.Location = New Point(170, 15 - LabelToTextBoxOffset)
        controlCombo = Nothing

        ' Placed under the LTF frame with the same width.
        sensorFrame.Location = New Point(myFrame(1).Left, myFrame(1).Bottom + 10)
        sensorFrame.Size = New Point(myFrame(1).Width, 60)

    End Sub
    ''' <summary>
    ''' Stores the selected index as the lambda temperature sensor type and sends it, but only
    ''' outside setup and only when it differs. When updateValues later sets SelectedIndex to the
    ''' stored value, the equality test keeps that from becoming a redundant write.
    ''' </summary>
    Private Sub sensorComboSelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If setupFlag = False Then
            If sensorCombo.SelectedIndex <> engineData.lambdaTempSensorType Then
                engineData.lambdaTempSensorType = sensorCombo.SelectedIndex
                WriteLambda()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Copies engineData into every label, text box, check box and combo on the form. Each text box
    ''' gets its allowed range, a display format, a value converted from ECU units where needed, and
    ''' matching Text. The frames are then enabled or disabled from the master check box. Called by
    ''' SetupWindow and after the enable check box changes.
    ''' </summary>
    Sub updateValues()
        Dim zb As Byte
        Dim zw As Integer
        Dim i As Integer
        Dim checkbox As Boolean

        ' lambdaDisplayType 0 shows lambda units; any other value shows AFR.
        If engineData.lambdaDisplayType = 0 Then
            myLabel(11).Text = "Lambda Deadband (lambda)"
        Else
            myLabel(11).Text = "AFR Deadband (AFR)"
        End If

        ' change coolant temps to metric if needed
        If engineData.systemTempType = 0 Then
            myLabel(13).Text = "Min Coolant Temperature (" & myDegChar & "F)"
            myLabel(14).Text = "Min Coolant Temperature (" & myDegChar & "F)"
        Else
            myLabel(13).Text = "Min Coolant Temperature (" & myDegChar & "C)"
            myLabel(14).Text = "Min Coolant Temperature (" & myDegChar & "C)"
        End If

        ' change load labels
        Select Case engineData.loadType
            Case LOAD_TYPE_TPS
                myLabel(19).Text = "Min Load (%)"
                myLabel(20).Text = "Max Load (%)"
            Case LOAD_TYPE_MAP
                If engineData.systemPressureType = 0 Then
                    myLabel(19).Text = "Min Load (psi)"
                    myLabel(20).Text = "Max Load (psi)"
                Else
                    myLabel(19).Text = "Min Load (kPa)"
                    myLabel(20).Text = "Max Load (kPa)"
                End If
            Case LOAD_TYPE_MAF
                myLabel(19).Text = "Min Load (g/rev)"
                myLabel(20).Text = "Max Load (g/rev)"
        End Select

        ' turn on the analog enables
        If engineData.lambdaSensorType = 0 Then
            checkbox = True
        Else
            checkbox = False
        End If
        ' check to see if control is disabled so it doesnt stay enabled
        If engineData.lambda1SensorChannel = 0 Then
            myCheckBox.Enabled = False
            If engineData.lambdaEnable > 0 Then
                engineData.lambdaEnable = 0
                frmEthernet.WriteLambda()
            End If
        Else
            myCheckBox.Enabled = True
        End If

        ' check box control
        If engineData.lambdaEnable = 0 Then
            myCheckBox.Checked = False
        Else
            myCheckBox.Checked = True
        End If
        checkbox = myCheckBox.Enabled

        ' fuel transport delay
        With myText(4)
            .myMinValue = 0
            .myMaxValue = 10000
            .myFormat = "F0"
            ' Transport delay is shown raw, and the box is hidden just below; the transport button
            ' takes its place.
            .myValue = engineData.lambdaTransport
            .Text = CStr(.myValue.ToString(.myFormat))
            .TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        End With
        myText(4).Visible = False

        ' lambda response
        With myText(3)
            .myMinValue = 0
            .myMaxValue = 10000
            .myFormat = "F0"
            .myValue = engineData.lambdaResponse
            .Text = CStr(.myValue.ToString(.myFormat))
            .TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        End With

        ' lambda#1 at 0V cal
        With myText(0)
            .myMinValue = 0
            .myMaxValue = 3
            .myFormat = "F2"
            ' Calibration points convert with the second argument False, while the deadband below
            ' uses True.
            .myValue = EcuUnitsToLambda(engineData.lambda1Cal_0V, False)
            .Text = CStr(.myValue.ToString(.myFormat))
            .TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        End With

        ' lambda#1 at 5V cal
        With myText(1)
            .myMinValue = 0
            .myMaxValue = 3
            .myFormat = "F2"
            .myValue = EcuUnitsToLambda(engineData.lambda1Cal_5V, False)
            .Text = CStr(.myValue.ToString(.myFormat))
            .TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        End With

        ' lambda#1 at 1.00 Lambda Volt
        With myText(2)
            .myMinValue = 0
            .myMaxValue = 5
            .myFormat = "F2"
            .myValue = EcuUnitsToVolts(engineData.lambda1Cal_1_Lambda_Volt)
            .Text = CStr(.myValue.ToString(.myFormat))
            .TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        End With

        ' lambda max STF
        With myText(6)
            .myMinValue = 0
            .myMaxValue = 25
            .myFormat = "F1"
            ' The STF, deadband and LTF limits are shown in percent converted from ECU units, with
            ' one decimal and a range of 0 to 25.
            .myValue = EcuUnitsToPercent(engineData.lambdaMaxStf)
            .Text = CStr(.myValue.ToString(.myFormat))
            .TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        End With

        ' lambda STF deadband
        With myText(7)
            .myMinValue = 0
            .myMaxValue = 25
            .myFormat = "F1"
            .myValue = EcuUnitsToPercent(engineData.lambdaStfDeadband)
            .Text = CStr(.myValue.ToString(.myFormat))
            .TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        End With

        ' lambda max LTF
        With myText(8)
            .myMinValue = 0
            .myMaxValue = 25
            .myFormat = "F1"
            .myValue = EcuUnitsToPercent(engineData.lambdaMaxLtf)
            .Text = CStr(.myValue.ToString(.myFormat))
            .TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        End With

        ' lambda STF events per LTF event
        With myText(9)
            .myMinValue = 0
            .myMaxValue = 1000
            .myFormat = "F0"
            ' Event count is shown raw as a whole number.
            .myValue = engineData.lambdaMaxStfEvents
            .Text = CStr(.myValue.ToString(.myFormat))
            .TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        End With

        ' lambda LTF step size
        With myText(10)
            .myMinValue = 0
            .myMaxValue = 10
            .myFormat = "F1"
            .myValue = EcuUnitsToPercent(engineData.lambdaLtfStep)
            .Text = CStr(.myValue.ToString(.myFormat))
            .TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        End With

        ' lambda STF events step size
        With myText(5)
            .myMinValue = 0
            .myMaxValue = 5
            .myFormat = "F1"
            .myValue = EcuUnitsToPercent(engineData.lambdaStfStep)
            .Text = CStr(.myValue.ToString(.myFormat))
            .TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        End With

        ' lambda deadband
        With myText(11)
            .myMinValue = 0
            .myMaxValue = 1000
            .myFormat = "F2"
            ' Deadband uses the same converter as the calibration points but with the flag True;
            ' its label says lambda or AFR by lambdaDisplayType.
            .myValue = EcuUnitsToLambda(engineData.lambdaDeadband, True)
            .Text = CStr(.myValue.ToString(.myFormat))
            .TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        End With

        ' lambda max positive TPS rate
        With myText(12)
            .myMinValue = 0
            .myMaxValue = 1000
            .myFormat = "F1"
            ' TPS rates are stored raw in %/sec with no unit conversion; the negative rate box
            ' further down is limited to -1000 to 0.
            .myValue = engineData.lambdaMaxPosTpsRate
            .Text = CStr(.myValue.ToString(.myFormat))
            .TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        End With

        ' lambda min coolant temp for STF corrections
        With myText(13)
            .myMinValue = 0
            .myMaxValue = 1000
            .myFormat = "F1"
            ' Both coolant limits go through EcuUnitsToTemperature, matching the F or C label
            ' chosen from systemTempType.
            .myValue = EcuUnitsToTemperature(engineData.lambdaMinTemp)
            .Text = CStr(.myValue.ToString(.myFormat))
            .TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        End With

        ' lambda min coolant temp for LTF corrections
        With myText(14)
            .myMinValue = 0
            .myMaxValue = 200
            .myFormat = "F1"
            .myValue = EcuUnitsToTemperature(engineData.lambdaMinLtfTemp)
            .Text = CStr(.myValue.ToString(.myFormat))
            .TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        End With

        ' lambda STF gain
        With myText(15)
            .myMinValue = 0
            .myMaxValue = 100
            .myFormat = "F0"
            .myValue = engineData.lambdaStfGain
            .Text = CStr(.myValue.ToString(.myFormat))
            .TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        End With

        ' lambda startup delay
        With myText(16)
            .myMinValue = 0
            .myMaxValue = 600
            .myFormat = "F0"
            ' Startup delay and enable delay convert through EcuUnitsToTime to seconds.
            .myValue = EcuUnitsToTime(engineData.lambdaStartupDelay)
            .Text = CStr(.myValue.ToString(.myFormat))
            .TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        End With

        ' lambda low error voltage
        With myText(17)
            .myMinValue = 0
            .myMaxValue = 5
            .myFormat = "F2"
            .myValue = EcuUnitsToVolts(engineData.lambda1LowerBounds)
            .Text = CStr(.myValue.ToString(.myFormat))
            .TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        End With

        ' lambda high error voltage
        With myText(18)
            .myMinValue = 0
            .myMaxValue = 5
            .myFormat = "F2"
            .myValue = EcuUnitsToVolts(engineData.lambda1UpperBounds)
            .Text = CStr(.myValue.ToString(.myFormat))
            .TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        End With

        ' Load Lambda Enable
        With myText(19)
            .myMinValue = 0
            .myMaxValue = 600
            .myFormat = "F1"
            ' The load limit is read in the unit family of the current loadType: percent for TPS,
            ' pressure for MAP, grams per rev for MAF. If loadType matches none of the three,
            ' myValue keeps whatever the box held before.
            Select Case engineData.loadType
                Case LOAD_TYPE_TPS
                    .myValue = EcuUnitsToPercent(engineData.lambdaMinLoad)
                Case LOAD_TYPE_MAP
                    .myValue = EcuUnitsToPressure(engineData.lambdaMinLoad)
                Case LOAD_TYPE_MAF
                    .myValue = EcuUnitsToGramsPerRev(engineData.lambdaMinLoad)
            End Select
            .Text = CStr(.myValue.ToString(.myFormat))
            .TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        End With

        ' Load Lambda Disable
        With myText(20)
            .myMinValue = 0
            .myMaxValue = 600
            .myFormat = "F1"
            Select Case engineData.loadType
                Case LOAD_TYPE_TPS
                    .myValue = EcuUnitsToPercent(engineData.lambdaMaxLoad)
                Case LOAD_TYPE_MAP
                    .myValue = EcuUnitsToPressure(engineData.lambdaMaxLoad)
                Case LOAD_TYPE_MAF
                    .myValue = EcuUnitsToGramsPerRev(engineData.lambdaMaxLoad)
            End Select
            .Text = CStr(.myValue.ToString(.myFormat))
            .TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        End With

        ' RPM Lambda Enable
        With myText(21)
            .myMinValue = 0
            .myMaxValue = 30000
            .myFormat = "F0"
            ' RPM limits are raw whole numbers, 0 to 30000.
            .myValue = engineData.lambdaMinRpm
            .Text = CStr(.myValue.ToString(.myFormat))
            .TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        End With

        ' RPM Lambda Disable
        With myText(22)
            .myMinValue = 0
            .myMaxValue = 30000
            .myFormat = "F0"
            .myValue = engineData.lambdaMaxRpm
            .Text = CStr(.myValue.ToString(.myFormat))
            .TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        End With

        ' lambda max negative TPS rate
        With myText(23)
            .myMinValue = -1000
            .myMaxValue = 0
            .myFormat = "F1"
            .myValue = engineData.lambdaMaxNegTpsRate
            .Text = CStr(.myValue.ToString(.myFormat))
            .TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        End With

        ' Lambda Control Enable Delay Time
        With myText(24)
            .myMinValue = 0
            .myMaxValue = 10
            .myFormat = "F1"
            .myValue = EcuUnitsToTime(engineData.lambdaEnableDelayTime)
            .Text = CStr(.myValue.ToString(.myFormat))
            .TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        End With

        ' The STF, LTF and enables frames and the sensor frame are usable only while control is
        ' checked. Frame 3 also needs a nonzero lambda #2 channel.
        checkbox = myCheckBox.Checked
        myFrame(0).Enabled = checkbox
        myFrame(1).Enabled = checkbox
        myFrame(2).Enabled = checkbox
        sensorFrame.Enabled = checkbox

        ' lambda #2 settings
        If engineData.lambda2SensorChannel = 0 Then
            myFrame(3).Enabled = False
        Else
            myFrame(3).Enabled = checkbox
        End If

        ' update the data grid
        dataGrid(0, DATA_ROW_STATE).Value = "State"
        dataGrid(0, DATA_ROW_RPM).Value = "RPM"
        dataGrid(0, DATA_ROW_LOAD_RATE).Value = "TPS Rate"
        dataGrid(0, DATA_ROW_TRANSPORT).Value = "Transport"

        ' set load labels
        Select Case engineData.loadType
            Case LOAD_TYPE_TPS
                dataGrid(0, DATA_ROW_LOAD).Value = "TPS"
                dataGrid(0, DATA_ROW_LOAD_RATE).Value = "TPS Rate"
            Case LOAD_TYPE_MAP
                dataGrid(0, DATA_ROW_LOAD).Value = "MAP"
            Case LOAD_TYPE_MAF
                dataGrid(0, DATA_ROW_LOAD).Value = "MAF Load"
        End Select

        dataGrid(0, DATA_ROW_COOLANT_TEMP).Value = "Temperature"
        dataGrid(0, DATA_ROW_START_TIME).Value = "Time Until Start"
        dataGrid(0, DATA_ROW_LAMBDA_TARGET).Value = "Target Lambda"
        dataGrid(0, DATA_ROW_LAMBDA_1).Value = "Lambda #1"
        dataGrid(0, DATA_ROW_LAMBDA_2).Value = "Lambda #2"
        dataGrid(0, DATA_ROW_STF_1).Value = "STF #1"
        dataGrid(0, DATA_ROW_STF_2).Value = "STF #2"
        dataGrid(0, DATA_ROW_LTF).Value = "LTF"

        ' Temperature Sensor conbo box
        sensorCombo.Items.Clear()
        For zw = 0 To UBound(lambdaTempTypeArray)
            If zw >= LAMBDA_TEMP_TYPE_USER_1 Then
                sensorCombo.Items.Add(engineData.analogChannelName(zw - LAMBDA_TEMP_TYPE_USER_1).nameString)
            Else
                sensorCombo.Items.Add(lambdaTempTypeArray(zw))
            End If
        Next
        sensorCombo.SelectedIndex = engineData.lambdaTempSensorType

        ' setupFlag is saved, forced True, then restored, so ticking the boxes from the stored
        ' mask does not run injectorMappingCheckBox_checkedChanged and resend the mapping.
        checkbox = setupFlag
        setupFlag = True
        For i = 0 To 7
            ' Bit mask 2^i for injector i + 1. For example, a mapping of 5 (binary 101) ticks
            ' Injector #1 (bit 1) and Injector #3 (bit 4) and clears the rest.
            zb = Math.Pow(2, i)
            If (zb And engineData.lambda2InjectorMapping) <> 0 Then
                injectorMappingCheckBox(i).Checked = True
            Else
                injectorMappingCheckBox(i).Checked = False
            End If
        Next
        setupFlag = checkbox
    End Sub
    ''' <summary>
    ''' Commits one text box when it loses focus. The box's Tag selects the engineData field. The
    ''' typed value is read as Single, converted to ECU units where the field needs it, compared
    ''' with the stored value, and sent only when it differs. Nothing happens while setupFlag is
    ''' True.
    ''' </summary>
    Private Sub myTextBoxLostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim value16 As Int16
        Dim myFloat As Single
        Dim myBox As MyTextBox
        Dim index As Integer

        If setupFlag = False Then
            myBox = CType(sender, MyTextBox)
            index = myBox.Tag
            myFloat = CSng(myText(index).SingleValue)
            ' CShort rounds half to even (2.5 gives 2) and raises an overflow error outside -32768
            ' to 32767. Fields with no conversion below use this rounded number directly.
            value16 = CShort(myFloat)
            Select Case index
                Case 4
                    If value16 <> engineData.lambdaTransport Then
                        engineData.lambdaTransport = CShort(value16)
                        WriteLambda()
                    End If
                Case 3
                    If value16 <> engineData.lambdaResponse Then
                        engineData.lambdaResponse = CUShort(value16)
                        WriteLambda()
                    End If
                Case 0
                    value16 = EcuUnitsToLambda(CShort(myFloat), False)
                    If value16 <> engineData.lambda1Cal_0V Then
                        engineData.lambda1Cal_0V = CUShort(value16)
                        WriteLambda()
                    End If
                Case 1
                    value16 = EcuUnitsToLambda(CShort(myFloat), False)
                    If value16 <> engineData.lambda1Cal_5V Then
                        engineData.lambda1Cal_5V = CUShort(value16)
                        WriteLambda()
                    End If
                Case 2
                    ' The volts-to-ECU conversion is given 5 as its second argument, matching the
                    ' 0 to 5 V range of the box.
                    value16 = VoltsToEcuUnits(myFloat, 5)
                    If value16 <> engineData.lambda1Cal_1_Lambda_Volt Then
                        engineData.lambda1Cal_1_Lambda_Volt = CUShort(value16)
                        WriteLambda()
                    End If
                Case 6
                    ' Percent fields are stored in ECU units through PercentToEcuUnits; the
                    ' comparison is done in ECU units, so retyping the shown value causes no
                    ' write.
                    value16 = PercentToEcuUnits(myFloat)
                    If value16 <> engineData.lambdaMaxStf Then
                        engineData.lambdaMaxStf = CShort(value16)
                        WriteLambda()
                    End If
                Case 7
                    value16 = PercentToEcuUnits(myFloat)
                    If value16 <> engineData.lambdaStfDeadband Then
                        engineData.lambdaStfDeadband = CShort(value16)
                        WriteLambda()
                    End If
                Case 8
                    value16 = PercentToEcuUnits(myFloat)
                    If value16 <> engineData.lambdaMaxLtf Then
                        engineData.lambdaMaxLtf = CShort(value16)
                        WriteLambda()
                    End If
                Case 9
                    If value16 <> engineData.lambdaMaxStfEvents Then
                        engineData.lambdaMaxStfEvents = CUShort(value16)
                        WriteLambda()
                    End If
                Case 10
                    value16 = PercentToEcuUnits(myFloat)
                    If value16 <> engineData.lambdaLtfStep Then
                        engineData.lambdaLtfStep = CShort(value16)
                        WriteLambda()
                    End If
                    ' use this to range check it
                    With myText(10)
                        ' The box text is rewritten from the stored field, so it shows the value
                        ' as it round-trips through ECU units rather than exactly what was typed.
                        .myValue = EcuUnitsToPercent(engineData.lambdaLtfStep)
                        .Text = CStr(.myValue.ToString(.myFormat))
                    End With
                Case 5
                    value16 = PercentToEcuUnits(myFloat)
                    If value16 <> engineData.lambdaStfStep Then
                        engineData.lambdaStfStep = CShort(value16)
                        WriteLambda()
                    End If
                Case 11
                    ' Deadband converts back with the flag True, matching how updateValues
                    ' displayed it.
                    value16 = LambdaToEcuUnits(myFloat, True)
                    If value16 <> engineData.lambdaDeadband Then
                        engineData.lambdaDeadband = CShort(value16)
                        WriteLambda()
                    End If
                Case 12
                    If value16 <> engineData.lambdaMaxPosTpsRate Then
                        engineData.lambdaMaxPosTpsRate = CShort(value16)
                        WriteLambda()
                    End If
                Case 13
                    ' Typed temperatures are in the unit shown on the label and convert through
                    ' TemperatureToEcuUnits before the comparison.
                    value16 = TemperatureToEcuUnits(myFloat)
                    If value16 <> engineData.lambdaMinTemp Then
                        engineData.lambdaMinTemp = value16
                        WriteLambda()
                    End If
                Case 14
                    value16 = TemperatureToEcuUnits(myFloat)
                    If value16 <> engineData.lambdaMinLtfTemp Then
                        engineData.lambdaMinLtfTemp = value16
                        WriteLambda()
                    End If
                Case 15
                    value16 = CShort(myFloat)
                    If value16 <> engineData.lambdaStfGain Then
                        ' Gain is stored as a Byte; CByte raises an overflow error outside 0 to
                        ' 255, and the box range is 0 to 100.
                        engineData.lambdaStfGain = CByte(value16)
                        WriteLambda()
                    End If
                Case 16
                    ' Seconds convert through TimeToEcuUnits, the inverse of the EcuUnitsToTime
                    ' used in updateValues.
                    value16 = TimeToEcuUnits(myFloat)
                    If value16 <> engineData.lambdaStartupDelay Then
                        engineData.lambdaStartupDelay = CUShort(value16)
                        WriteLambda()
                    End If
                Case 17
                    value16 = VoltsToEcuUnits(myFloat, 5)
                    If value16 <> engineData.lambda1LowerBounds Then
                        engineData.lambda1LowerBounds = CShort(value16)
                        WriteLambda()
                    End If
                Case 18
                    value16 = VoltsToEcuUnits(myFloat, 5)
                    If value16 <> engineData.lambda1UpperBounds Then
                        engineData.lambda1UpperBounds = CShort(value16)
                        WriteLambda()
                    End If
                Case 19
                    ' The load limit is converted with the converter for the current loadType; if
                    ' loadType matches none of the three, value16 keeps the rounded typed number.
                    Select Case engineData.loadType
                        Case LOAD_TYPE_TPS
                            value16 = PercentToEcuUnits(myFloat)
                        Case LOAD_TYPE_MAP
                            value16 = PressureToEcuUnits(myFloat)
                        Case LOAD_TYPE_MAF
                            value16 = GramsPerRevToEcuUnits(myFloat)
                    End Select
                    If value16 <> engineData.lambdaMinLoad Then
                        engineData.lambdaMinLoad = value16
                        WriteLambda()
                    End If
                Case 20
                    Select Case engineData.loadType
                        Case LOAD_TYPE_TPS
                            value16 = PercentToEcuUnits(myFloat)
                        Case LOAD_TYPE_MAP
                            value16 = PressureToEcuUnits(myFloat)
                        Case LOAD_TYPE_MAF
                            value16 = GramsPerRevToEcuUnits(myFloat)
                    End Select
                    If value16 <> engineData.lambdaMaxLoad Then
                        engineData.lambdaMaxLoad = value16
                        WriteLambda()
                    End If
                Case 21
                    If value16 <> engineData.lambdaMinRpm Then
                        engineData.lambdaMinRpm = value16
                        WriteLambda()
                    End If
                Case 22
                    If value16 <> engineData.lambdaMaxRpm Then
                        engineData.lambdaMaxRpm = value16
                        WriteLambda()
                    End If
                Case 23
                    If value16 <> engineData.lambdaMaxNegTpsRate Then
                        engineData.lambdaMaxNegTpsRate = value16
                        WriteLambda()
                    End If
                Case 24
                    value16 = TimeToEcuUnits(myFloat)
                    If value16 <> engineData.lambdaEnableDelayTime Then
                        engineData.lambdaEnableDelayTime = CUShort(value16)
                        WriteLambda()
                    End If
                ' Every index 0 to 24 has its own case, so this is reached only when a box's Tag
                ' lies outside that range.
                Case Else
                    MsgBox("frmLambda unknown case: " & index)
            End Select
        End If
    End Sub
    ''' <summary>
    ''' Stores 1 or 0 from the master check box and sends it. It then reruns updateValues so the
    ''' frames follow the new state, and refreshes frmSetup's fuel enables when that form is
    ''' showing.
    ''' </summary>
    Private Sub myCheckBox_CheckChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If setupFlag = False Then
            If myCheckBox.Checked = True Then
                engineData.lambdaEnable = 1
            Else
                engineData.lambdaEnable = 0
            End If
            WriteLambda()
            Call updateValues()
            If frmSetup.Visible = True Then frmSetup.setupFuelEnables()
        End If
    End Sub
    Private Sub LambdaSensorComboSelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If setupFlag = False Then
            If engineData.lambdaSensorType <> LambdaSensorCombo.SelectedIndex Then
                engineData.lambdaSensorType = CByte(LambdaSensorCombo.SelectedIndex)
                frmEthernet.WriteSetupBlock()
                Call updateValues()
                updateAllFormsWithLambdaUnits()
            End If
        End If
    End Sub
    Private Sub LambdaChannelComboSelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If setupFlag = False Then
            If engineData.lambda1SensorChannel <> LambdaChannelCombo.SelectedIndex Then
                engineData.lambda1SensorChannel = CByte(LambdaChannelCombo.SelectedIndex)
                frmEthernet.WriteSetupBlock()
                Call updateValues()
                updateAllFormsWithLambdaUnits()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds the whole lambda #2 injector mask from all eight boxes rather than flipping one
    ''' bit. For example, Injector #1 and #4 ticked give 1 + 8 = 9. The mask is sent only when it
    ''' differs from the stored value, and never while setupFlag is True.
    ''' </summary>
    Private Sub injectorMappingCheckBox_checkedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If setupFlag = False Then
            Dim value As Byte = 0
            Dim i As Integer
            ' compute value based on checkboxes
            For i = 0 To 7
                If injectorMappingCheckBox(i).Checked = True Then
                    ' Math.Pow returns a Double that is converted back to Byte on the add; the
                    ' largest total, all eight boxes, is 255.
                    value += Math.Pow(2, i)
                End If
            Next
            If engineData.lambda2InjectorMapping <> value Then
                engineData.lambda2InjectorMapping = value
                frmEthernet.WriteLambda()
            End If
        End If
    End Sub
#Region "Setup Data Grid"
    ''' <summary>
    ''' Builds a fixed 13 x 2 grid with no headers or scroll bars, and disabled so users cannot edit
    ''' or select cells. The grid is sized to fit all its cells: 13 rows of 24 px plus 1 px each
    ''' give a height of 325, and columns of 150 and 100 plus 1 px each give a width of 252.
    ''' </summary>
    Private Sub setupDataGrid()
        Dim dataGridHeight As Integer
        Dim dataGridWidth As Integer
        Dim dataGridRowIndex As Integer
        Dim dataGridColumnIndex As Integer

        dataGrid = New simpleGrid
        Me.Controls.Add(dataGrid)
        With dataGrid
            .RowCount = 13
            .ColumnCount = 2
            .RowHeadersVisible = False
            .ColumnHeadersVisible = False
            .Visible = True
            .ScrollBars = ScrollBars.None
            .Enabled = False

            ' compute the desired height and width of the grid
            dataGridHeight = 0
            For dataGridRowIndex = 0 To .RowCount - 1
                .Rows(dataGridRowIndex).Height = 24
                dataGridHeight += (.Rows(dataGridRowIndex).Height + 1)
            Next

            .Columns(0).Width = 150
            .Columns(1).Width = 100

            dataGridWidth = 0
            For dataGridColumnIndex = 0 To .ColumnCount - 1
                dataGridWidth += .Columns(dataGridColumnIndex).Width + 1
            Next

            ' size the grid to be the sum of the rows
            .ClearSelection()
            .Size = New Point(dataGridWidth, dataGridHeight)

            For dataGridColumnIndex = 0 To .ColumnCount - 1
                For dataGridRowIndex = 0 To .RowCount - 1
                    ' Every cell gets the same style. The selection colours are copied from the
                    ' normal colours, so a selected cell looks the same as any other.
                    .Item(dataGridColumnIndex, dataGridRowIndex).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    ' F0 applies only to numeric cell values; displayLambdaPosition writes
                    ' preformatted strings.
                    .Item(dataGridColumnIndex, dataGridRowIndex).Style.Format = "F0"
                    .Item(dataGridColumnIndex, dataGridRowIndex).Style.BackColor = Color.Blue
                    .Item(dataGridColumnIndex, dataGridRowIndex).Style.ForeColor = Color.White
                    .Item(dataGridColumnIndex, dataGridRowIndex).Style.Font = New Font("Arial", fontSize10, FontStyle.Regular)
                    .Item(dataGridColumnIndex, dataGridRowIndex).Style.SelectionBackColor = .Item(dataGridColumnIndex, dataGridRowIndex).Style.BackColor
                    .Item(dataGridColumnIndex, dataGridRowIndex).Style.SelectionForeColor = .Item(dataGridColumnIndex, dataGridRowIndex).Style.ForeColor
                Next
            Next

        End With
    End Sub
#End Region
    ''' <summary>
    ''' Fills column 1 of the grid in one of three ways. When the ECU is offline every value is
    ''' blanked. When control is disabled every row shows "--" except row 0, which reads "Disabled".
    ''' Otherwise each row shows live data, with "--" wherever the needed sensor or channel is not
    ''' configured.
    ''' </summary>
    Public Sub displayLambdaPosition()
        Dim myString As String
        Dim i As Integer
        Dim zFloat As Single
        Dim zdouble As Double

        If ecuOnline = True Then
            If engineData.lambdaEnable = 0 Then

                For i = 0 To dataGrid.RowCount - 1
                    dataGrid(1, i).Value = "--"
                Next
                dataGrid(1, 0).Value = "Disabled"
                infoText.Text = ""

            Else

                ' Closed loop is reported only when both disable values are 0; any other value
                ' shows Open Loop, and the status text explains why.
                If realTimeData.lambdaControlDisable1 = 0 And realTimeData.lambdaControlDisable2 = 0 Then
                    dataGrid(1, 0).Value = "Closed Loop"
                    infoText.Text = ""
                Else
                    dataGrid(1, 0).Value = "Open Loop"
                    infoText.Text = decodeLambdaStatus()
                End If
                dataGrid(1, 1).Value = realTimeData.rpm.cal.ToString("F0")
                ' Row 6 is the transport row and row 3 the TPS rate row.
                dataGrid(1, 6).Value = Format(realTimeData.lambdaTransportDelay, "F0") & " revs"

                With realTimeData.tps
                    ' The TPS rate row depends only on a TPS sensor being configured, whatever the
                    ' load type is.
                    If engineData.tpsSensorType <> 0 Then
                        dataGrid(1, 3).Value = Format(realTimeData.tpsRateOfChange, "F0") & " %/sec"
                    Else
                        dataGrid(1, 3).Value = "--"
                    End If
                End With

                ' Row 2 shows the live load source picked by loadType, each with its own test for
                ' a missing sensor.
                Select Case engineData.loadType
                    Case LOAD_TYPE_TPS
                        If engineData.tpsSensorType <> 0 Then
                            With realTimeData.tps
                                dataGrid(1, 2).Value = Format(.cal, .format) & .unit
                            End With
                        Else
                            dataGrid(1, 2).Value = "--"
                        End If

                    Case LOAD_TYPE_MAP
                        If engineData.mapSensorType <> MAP_SENSOR_TYPE_NONE Then
                            With realTimeData.map
                                dataGrid(1, 2).Value = Format(.cal, .format) & .unit
                            End With
                        Else
                            dataGrid(1, 2).Value = "--"
                        End If

                    Case LOAD_TYPE_MAF
                        If engineData.mafSensorChannel <> MAF_CHANNEL_NONE Then
                            With realTimeData.mafLoad
                                dataGrid(1, 2).Value = Format(.cal, .format) & .unit
                            End With
                        Else
                            dataGrid(1, 2).Value = "--"
                        End If
                End Select

                If engineData.lambdaTempSensorType = LAMBDA_TEMP_TYPE_NONE Then
                    dataGrid(1, 4).Value = "Not Used"
                Else
                    With realTimeData.water
                        ' The temperature uses lambdaControlTempUnits but borrows the water
                        ' channel's format and unit text.
                        dataGrid(1, 4).Value = Format(realTimeData.lambdaControlTempUnits, .format) & .unit
                    End With
                End If

                If engineData.lambda1SensorChannel <> 0 Then
                    With realTimeData.lambda1
                        dataGrid(1, DATA_ROW_LAMBDA_1).Value = Format(.cal, .format) & .unit
                    End With
                    zFloat = compFactors.lambda1Stf
                    ' The STF factor is divided by 10 and shown with one decimal, so a raw 37
                    ' displays as "3.7 %"; the LTF row below uses the same scale.
                    dataGrid(1, DATA_ROW_STF_1).Value = (zFloat / 10).ToString("F1") & " %"
                Else
                    dataGrid(1, DATA_ROW_LAMBDA_1).Value = "--"
                    dataGrid(1, DATA_ROW_STF_1).Value = "--"
                End If

                If engineData.lambda2SensorChannel <> 0 Then
                    With realTimeData.lambda2
                        dataGrid(1, DATA_ROW_LAMBDA_2).Value = Format(.cal, .format) & .unit
                    End With
                    zFloat = compFactors.lambda2Stf
                    dataGrid(1, DATA_ROW_STF_2).Value = (zFloat / 10).ToString("F1") & " %"
                Else
                    dataGrid(1, DATA_ROW_LAMBDA_2).Value = "--"
                    dataGrid(1, DATA_ROW_STF_2).Value = "--"
                End If

                zFloat = compFactors.lambdaLtf
                dataGrid(1, DATA_ROW_LTF).Value = (zFloat / 10).ToString("F1") & " %"

                zdouble = realTimeData.lambdaControlStartupDelayCounter
                ' The startup counter is divided by 10 to show seconds, so 125 displays as "12.5
                ' sec".
                dataGrid(1, 5).Value = (zdouble / 10).ToString("F1") & " sec"

                ' The target lambda is shown only when decodeLambdaStatus returns an empty string.
                ' It uses lambda #1's number format with the target's own unit.
                myString = decodeLambdaStatus()
                If myString = "" Then
                    With realTimeData.lambdaControlDesiredLambda
                        dataGrid(1, 7).Value = Format(.cal, realTimeData.lambda1.format) & .unit
                    End With
                Else
                    dataGrid(1, 7).Value = "--"
                End If
            End If
        Else

            ' Offline: every value cell and the status text are blanked.
            For i = 0 To dataGrid.RowCount - 1
                dataGrid(1, i).Value = ""
            Next
            infoText.Text = ""
        End If
    End Sub
    Private Sub transportButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' Show makes frmLambda2 visible and BringToFront raises it above other windows.
        frmLambda2.Show()
        frmLambda2.BringToFront()
    End Sub
End Class
