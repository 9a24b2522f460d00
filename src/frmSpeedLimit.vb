' A Windows Forms window that edits the speed limiter settings held in engineData and shows live
' limiter status from realTimeData. setupForm builds every control once at Load. SetupWindow
' restores the saved window state, runs setupFrame to set unit-dependent labels and call loadData,
' which copies engineData into the controls, and then lays them out with moveForm. The edit
' handlers write changed values back into engineData and send them with WriteLaunchControl.
' setupFlag is raised whenever controls are filled from code, so their change events do not write
' back, and updateDisplay refreshes the two-row status grid whenever it is invoked.
Imports System.Drawing
Imports System.Windows.Forms
Imports quateTra.frmGlobal
Imports quateTra.frmEthernet
Imports quateTra.simpleGrid
Imports quateTra.MyCustomControls
Imports System.Diagnostics.Debug
Public Class frmSpeedLimit
    '
    Private windowNumber As Integer
    ''' <summary>
    ''' True while controls are being created or filled from code; every change handler and the
    ''' Resize handler do nothing while it is set, and moveForm only lays out once it is cleared.
    ''' </summary>
    Private setupFlag As Boolean
    ''' <summary>
    ''' Row indices of the status grid: row 0 holds the limiter state and row 1 the measured speed,
    ''' with captions in column 0 and values in column 1.
    ''' </summary>
    Const DATA_ROW_STATE = 0
    Const DATA_ROW_MPH = 1
    ''' <summary>
    ''' Bit masks tested against realTimeData.slState in updateDisplay; the control bit is only
    ''' examined when the armed bit is set.
    ''' </summary>
    Const SL_STATE_ARMED = &H1
    Const SL_STATE_CONTROL = &H2
    '
    Private dataGrid As simpleGrid
    Private myEnable As CheckBox
    ''' <summary>
    ''' VB bounds are upper indices, so this gives 9 labels, 4 combos and 5 text boxes. Label rows
    ''' map to controls as 0 type combo, 1 arm channel combo plus invert box, 2 speed channel combo,
    ''' 3 ignition angle in myText(4), 4 to 7 in myText(0) to myText(3), and 8 filter combo.
    ''' </summary>
    Private myLabel(8) As Label
    Private myCombo(3) As MyComboBox
    Private myText(4) As MyTextBox
    Private invertCheckbox As CheckBox
    Private myFrame As MyFrameBox
    Sub New()
        MyBase.New()
        ' Raised before InitializeComponent so events fired during designer initialisation are
        ' ignored.
        setupFlag = True
        InitializeComponent()
        Me.Text = "Speed Limiter"
        windowNumber = 81
    End Sub
    '
    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        windowWithFocus = 81
    End Sub
    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        windowWithFocus = 0
    End Sub
    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Only a user close clears the open flag; other close reasons leave it set, so the saved
        ' state still records the window as open.
        If e.CloseReason = CloseReason.UserClosing Then saveWindow(windowNumber).open = False
        saveWindow(windowNumber).windowState = Me.WindowState
        ' With overrideDisposeFlag set the close is cancelled and the form is only hidden, so this
        ' instance and its controls survive for a later SetupWindow.
        If overrideDisposeFlag Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub

    Sub SetupWindow()
        '
        saveWindow(windowNumber).open = True
        ' Position is restored only in the Normal state, and the client area is fixed at 600 by
        ' 340; the saved width and height are not applied here.
        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
            Me.ClientSize = New Point(600, 340)
        End If
        Me.WindowState = saveWindow(windowNumber).windowState
        Me.Visible = True
        '
        setupFlag = True
        setupFrame()
        setupFlag = False
        moveForm()
    End Sub

    Public Sub SaveFormPosition()
        If Me.WindowState = FormWindowState.Normal Then
            saveWindow(windowNumber).top = Me.Top
            saveWindow(windowNumber).left = Me.Left
            saveWindow(windowNumber).width = Me.Width
            saveWindow(windowNumber).height = Me.Height
        End If
    End Sub

    Private Sub frmSpeedLimit_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        setupFlag = True
        setupForm()
        setupFlag = False
    End Sub

    ''' <summary>
    ''' Needs setupForm to have run first, because it writes into the grid and labels created there.
    ''' A systemDistanceType of 0 selects mph and inch captions; any other value selects km/h and
    ''' cm. Labels 4, 5 and 7 get their only text here.
    ''' </summary>
    Public Sub setupFrame()
        dataGrid(0, 0).Value = "State"
        If engineData.systemDistanceType = 0 Then
            dataGrid(0, DATA_ROW_MPH).Value = "Speed (mph)"
            myLabel(4).Text = "Desired Speed (mph)"
            myLabel(5).Text = "Speed Deadband (mph)"
            myLabel(6).Text = "Pulses Per Tire Rev"
            myLabel(7).Text = "Distance Per Tire Rev (in)"
        Else
            dataGrid(0, DATA_ROW_MPH).Value = "Speed (km/h)"
            myLabel(4).Text = "Desired Speed (km/h)"
            myLabel(5).Text = "Speed Deadband (km/h)"
            myLabel(6).Text = "Pulses Per Tire Rev"
            myLabel(7).Text = "Distance Per Tire Rev (cm)"
        End If
        '
        loadData()
    End Sub

    Private Sub moveForm()
        Dim y, i, col1 As Integer
        '
        If Not setupFlag Then
            ' Labels are stacked 20 pixels apart inside the frame, starting at y 20, and every
            ' input sits at x 150, raised by LabelToTextBoxOffset so it lines up with its label.
            ' myText(4) sits beside label 3, so text box index and row order differ.
            myEnable.Location = New Point(10, 10)
            dataGrid.Location = New Point(10, myEnable.Bottom + 7)
            myFrame.Location = New Point(dataGrid.Right + 10, 10)
            myFrame.Size = New Point(350, 320)
            myLabel(0).Location = New Point(10, 20)
            For i = 1 To UBound(myLabel)
                myLabel(i).Location = New Point(10, myLabel(i - 1).Bottom + 20)
            Next
            col1 = 150
            myCombo(0).Location = New Point(col1, myLabel(0).Top - LabelToTextBoxOffset)
            myCombo(1).Location = New Point(col1, myLabel(1).Top - LabelToTextBoxOffset)
            myCombo(2).Location = New Point(col1, myLabel(2).Top - LabelToTextBoxOffset)
            '
            myText(4).Location = New Point(col1, myLabel(3).Top - LabelToTextBoxOffset)
            myText(0).Location = New Point(col1, myLabel(4).Top - LabelToTextBoxOffset)
            myText(1).Location = New Point(col1, myLabel(5).Top - LabelToTextBoxOffset)
            myText(2).Location = New Point(col1, myLabel(6).Top - LabelToTextBoxOffset)
            myText(3).Location = New Point(col1, myLabel(7).Top - LabelToTextBoxOffset)
            myCombo(3).Location = New Point(col1, myLabel(8).Top - LabelToTextBoxOffset)
            ' Placed just after the arm channel label's autosized text, which is padded with
            ' spaces to leave room for it.
            invertCheckbox.Location = New Point(myLabel(1).Right + 2, myLabel(1).Top - 1)
        End If
    End Sub
    Private Sub setupForm()
        Dim x, y, totalHeight, totalWidth As Integer
        Dim tag As Integer
        '
        '  enable
        '
        myEnable = New CheckBox()
        Me.Controls.Add(myEnable)
        With myEnable
            .Text = "Enable"
            AddHandler .CheckedChanged, AddressOf myEnableCheckChanged
        End With
        '
        dataGrid = New simpleGrid()
        Me.Controls.Add(dataGrid)
        With dataGrid
            ' Size is computed from the cells: 2 rows of 24 plus 4 gives a height of 52, and
            ' (110+1)+(100+1) gives a width of 212.
            .RowCount = 2
            .ColumnCount = 2
            .RowHeadersVisible = False
            .ColumnHeadersVisible = False
            .Visible = True
            .ScrollBars = Windows.Forms.ScrollBars.None
            ' Disabled so the user cannot edit or select cells; the selection colours below copy
            ' the normal colours, so any selection stays invisible.
            .Enabled = False
            '
            totalHeight = 0
            For y = DATA_ROW_STATE To .RowCount - 1
                .Rows(y).Height = 24
                totalHeight += .Rows(y).Height
            Next
            totalHeight += 4
            .Columns(0).Width = 110
            .Columns(1).Width = 100
            totalWidth = 0
            For x = 0 To .ColumnCount - 1
                totalWidth += .Columns(x).Width + 1
            Next
            .ClearSelection()
            .Size = New Point(totalWidth, totalHeight)
            '
            For x = 0 To .ColumnCount - 1
                For y = 0 To .RowCount - 1
                    .Item(x, y).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .Item(x, y).Style.Format = "F0"
                    .Item(x, y).Style.BackColor = Color.Blue
                    .Item(x, y).Style.ForeColor = Color.White
                    .Item(x, y).Style.Font = New Font("Arial", fontSize10, FontStyle.Regular)
                    .Item(x, y).Style.SelectionBackColor = .Item(x, y).Style.BackColor
                    .Item(x, y).Style.SelectionForeColor = .Item(x, y).Style.ForeColor
                Next
            Next
        End With
        '
        myFrame = New MyFrameBox()
        Me.Controls.Add(myFrame)
        For x = 0 To UBound(myLabel)
            myLabel(x) = New Label()
            myFrame.Controls.Add(myLabel(x))
            With myLabel(x)
                .AutoSize = True
                .Font = New Font("Arial", fontSize8, FontStyle.Regular)
            End With
        Next
        myLabel(0).Text = "Type"
        myLabel(1).Text = "Arm Channel  " 'add extra so checkbox fits after autosize
        myLabel(2).Text = "Speed Channel"
        myLabel(3).Text = "Ignition Angle (DBTDC)"
        myLabel(6).Text = "Pulses Per Tire Rev"
        myLabel(8).Text = "Filter"
        '
        For x = 0 To UBound(myCombo)
            myCombo(x) = New MyComboBox()
            myFrame.Controls.Add(myCombo(x))
            With myCombo(x)
                AddHandler .SelectedIndexChanged, AddressOf myCombo_SelectedIndexChanged
                ' The tag is how myCombo_SelectedIndexChanged tells the combos apart. The selected
                ' index itself is the value stored in engineData, so item order in each list
                ' defines the encoding sent to the ECU.
                .Tag = x
                .Font = New Font("Arial", fontSize8, FontStyle.Regular)
                .Width = 120
                .MyFormatFlag = TextFormatFlags.HorizontalCenter
                .Items.Clear()
            End With
        Next
        With myCombo(0)
            For x = 0 To UBound(slTypeArray)
                .Items.Add(slTypeArray(x))
            Next
        End With
        With myCombo(1)
            For x = 0 To UBound(slChannelArray)
                .Items.Add(slChannelArray(x))
            Next
        End With
        With myCombo(2)
            For x = 0 To UBound(slFrequencyTypeArray)
                .Items.Add(slFrequencyTypeArray(x))
            Next
        End With
        With myCombo(3)
            For x = 0 To UBound(filterTypeArray)
                .Items.Add(filterTypeArray(x))
            Next
        End With
        '
        For x = 0 To UBound(myText)
            myText(x) = New MyTextBox()
            myFrame.Controls.Add(myText(x))
            With myText(x)
                ' The tag selects the Case in mytext_LostFocus that converts and stores this box's
                ' value.
                .Tag = x
                .Width = 120
                .TextAlign = HorizontalAlignment.Center
                AddHandler .LostFocus, AddressOf mytext_LostFocus
            End With
        Next
        ' Limits and display format handed to each MyTextBox; loadData also uses myFormat to
        ' render the stored value. myText(4) holds the ignition angle and allows -40 to 40.
        With myText(0)
            .myMinValue = 0
            .myMaxValue = 3000
            .myFormat = "F1"
        End With
        With myText(1)
            .myMinValue = 0
            .myMaxValue = 3000
            .myFormat = "F1"
        End With
        With myText(2)
            .myMinValue = 0
            .myMaxValue = 3000
            .myFormat = "F0"
        End With
        With myText(3)
            .myMinValue = 0
            .myMaxValue = 3000
            .myFormat = "F1"
        End With
        With myText(4)
            .myMinValue = -40
            .myMaxValue = 40
            .myFormat = "F1"
        End With
        '
        invertCheckbox = New CheckBox()
        myFrame.Controls.Add(invertCheckbox)
        With invertCheckbox
            .Text = "Invert"
            .Font = New Font("Arial", fontSize8, FontStyle.Regular)
            .AutoSize = True
            AddHandler .CheckedChanged, AddressOf invertCheckedChanged
        End With
    End Sub
    ''' <summary>
    ''' Copies engineData into the controls, treating any non-zero enable or invert value as
    ''' checked. Stored combo values are assigned straight to SelectedIndex, so they must be valid
    ''' item indices. When called after an edit, any change events these assignments raise find the
    ''' values equal to engineData and write nothing.
    ''' </summary>
    Private Sub loadData()
        Debug.Print("SL: loadData " & engineData.systemDistanceType)
        If engineData.slEnable > 0 Then
            myEnable.Checked = True
        Else
            myEnable.Checked = False
        End If
        myCombo(0).SelectedIndex = engineData.slType
        myCombo(1).SelectedIndex = engineData.slArmChannel
        invertCheckbox.Checked = (engineData.slArmInvertFlag > 0)
        myCombo(2).SelectedIndex = engineData.slChannel
        myCombo(3).SelectedIndex = engineData.slFilterType
        '
        myText(0).Text = ecuUnitsToSpeed(engineData.slMaxSpeed).ToString(myText(0).myFormat)
        myText(1).Text = ecuUnitsToSpeed(engineData.slDeadBand).ToString(myText(1).myFormat)
        myText(2).Text = engineData.slPulses.ToString(myText(2).myFormat)
        myText(3).Text = ecuUnitsToDistance(engineData.slDistance).ToString(myText(3).myFormat)
        myText(4).Text = EcuUnitsToAngle(engineData.slIgnitionAngle).ToString("F1")
    End Sub
    ''' <summary>
    ''' Writes 1 or 0 and sends only when it differs from the stored value; like every handler here
    ''' it sends through WriteLaunchControl.
    ''' </summary>
    Private Sub myEnableCheckChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not setupFlag Then
            Dim x As Byte
            '
            If myEnable.Checked Then x = 1 Else x = 0
            If x <> engineData.slEnable Then
                engineData.slEnable = x
                WriteLaunchControl()
            End If
        End If
    End Sub
    Private Sub frmLaunchControl_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Re-lays out on every resize once setup is done; ResizeEnd below then records the final
        ' position.
        If Not setupFlag Then moveForm()
    End Sub
    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        SaveFormPosition()
        Debug.Print(Me.ClientSize.ToString())
    End Sub
    ''' <summary>
    ''' Reads the value parsed by the text box, converts it to ECU units according to the tag, and
    ''' sends only when the converted integer differs from engineData. loadData then redisplays
    ''' every field as stored, so rounding shows at once.
    ''' </summary>
    Private Sub mytext_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not setupFlag Then
            Dim tag As Byte
            Dim anything_changed As Boolean = False

            tag = CType(sender, MyTextBox).Tag
            Dim tempSingle As Single = myText(tag).myValue

            Select Case tag
                Case 0
                    Dim tempUint16 As UInt16 = speedToEcuUnits(tempSingle)
                    If tempUint16 <> engineData.slMaxSpeed Then
                        engineData.slMaxSpeed = tempUint16
                        anything_changed = True
                    End If
                Case 1
                    Dim tempUint16 As UInt16 = speedToEcuUnits(tempSingle)
                    If tempUint16 <> engineData.slDeadBand Then
                        engineData.slDeadBand = tempUint16
                        anything_changed = True
                    End If
                Case 2
                    ' The implicit Single to UInt16 conversion rounds to the nearest integer, with
                    ' halves going to the even neighbour: 48.6 becomes 49 and 2.5 becomes 2.
                    Dim tempUint16 As UInt16 = tempSingle
                    If tempUint16 <> engineData.slPulses Then
                        engineData.slPulses = tempUint16
                        anything_changed = True
                    End If
                Case 3
                    Dim tempUint16 As UInt16 = distanceToEcuUnits(tempSingle)
                    If tempUint16 <> engineData.slDistance Then
                        engineData.slDistance = tempUint16
                        anything_changed = True
                    End If
                Case 4
                    Dim tempInt16 As Int16 = AngleToEcuUnits(tempSingle)
                    If tempInt16 <> engineData.slIgnitionAngle Then
                        engineData.slIgnitionAngle = tempInt16
                        anything_changed = True
                    End If
            End Select
            If anything_changed Then
                WriteLaunchControl()
                loadData()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Stores the selected index as a byte in the setting picked by the combo's tag and sends only
    ''' when it changed.
    ''' </summary>
    Private Sub myCombo_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not setupFlag Then
            Dim tag As Byte
            Dim ecuValue As Byte

            tag = CType(sender, MyComboBox).Tag
            ecuValue = myCombo(tag).SelectedIndex
            Select Case tag
                Case 0
                    If engineData.slType <> ecuValue Then
                        engineData.slType = ecuValue
                        WriteLaunchControl()
                    End If
                Case 1
                    If engineData.slArmChannel <> ecuValue Then
                        engineData.slArmChannel = ecuValue
                        WriteLaunchControl()
                    End If
                Case 2
                    If engineData.slChannel <> ecuValue Then
                        engineData.slChannel = ecuValue
                        WriteLaunchControl()
                        ' Index 0 means no speed channel; index n uses digital input n-1, which is
                        ' switched to frequency type and sent with WriteDigitalArrays. Picking
                        ' index 3, for example, sets digitalInputType(2). Going back to 0 leaves
                        ' the previous input's type as it was.
                        If ecuValue > 0 Then
                            engineData.digitalInputType(ecuValue - 1) = DIGITAL_INPUT_TYPE_FREQUENCY
                            WriteDigitalArrays()
                        End If
                    End If
                Case 3
                    If engineData.slFilterType <> ecuValue Then
                        engineData.slFilterType = ecuValue
                        WriteLaunchControl()
                    End If
            End Select
        End If
    End Sub
    ''' <summary>
    ''' Stores 1 or 0 as the arm input invert flag and sends it only when it differs from
    ''' engineData.
    ''' </summary>
    Private Sub invertCheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not setupFlag Then
            Dim byteValue As Byte
            '
            If invertCheckbox.Checked Then byteValue = 1 Else byteValue = 0
            If byteValue <> engineData.slArmInvertFlag Then
                engineData.slArmInvertFlag = byteValue
                WriteLaunchControl()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Offline, the value column is blanked. When disabled, every value shows "--" and row 0 is
    ''' then overwritten with "Disabled". When enabled, speed is shown with one decimal and the
    ''' state is decoded from the bits: slState 3 gives "Control", 1 gives "Armed", and 2 or 0 give
    ''' "Not Armed", since the control bit is ignored without the armed bit.
    ''' </summary>
    Sub updateDisplay()
        Dim temp_uint16 As Single
        Dim x, y As Integer
        '
        If ecuOnline Then
            If engineData.slEnable = 0 Then
                For x = 0 To dataGrid.RowCount - 1
                    dataGrid(1, x).Value = "--"
                Next
                dataGrid(1, 0).Value = "Disabled"
            Else
                temp_uint16 = ecuUnitsToSpeed(realTimeData.slSpeed)
                dataGrid(1, 1).Value = temp_uint16.ToString("F1")
                If (realTimeData.slState And SL_STATE_ARMED) Then
                    If (realTimeData.slState And SL_STATE_CONTROL) Then
                        dataGrid(1, 0).Value = "Control"
                    Else
                        dataGrid(1, 0).Value = "Armed"
                    End If
                Else
                    dataGrid(1, 0).Value = "Not Armed"
                End If
            End If
        Else
            For x = 0 To dataGrid.RowCount - 1
                dataGrid(1, x).Value = ""
            Next
        End If
    End Sub

End Class
