' Shows live launch-control status and edits the launch-control calibration held in engineData:
' the rev-limit, ignition-comp and time tables, the limit type and deadband, and the arm and start
' channels. On first show the Load handler runs setupForm, which builds every control and attaches
' its handler. SetupWindow then restores the window, fills the controls through setupFrame and
' loadData, and lays them out with moveForm. Each edit handler updates engineData, calls
' WriteLaunchControl when the value changed, and usually calls loadData so the control shows the
' stored value. setupFlag is shared state that stops handlers writing while controls are filled in
' code. updateDisplay is called from the main display update routine to refresh the read-only
' status grid.
Option Explicit On

Imports System.Drawing
Imports System.Windows.Forms


Public Class frmLaunchControl
    ''' <summary>
    ''' Index of this form's entry in saveWindow; the same number is written to
    ''' frmGlobal.windowWithFocus when the form is activated.
    ''' </summary>
    Private windowNumber As Integer
    ''' <summary>
    ''' True while controls are being created or filled from the calibration; handlers test it so
    ''' these changes are not written back, and moveForm does no layout while it is set.
    ''' </summary>
    Private setupFlag As Boolean = True
    Private axisForeColor, axisBackColor, gridForeColor, gridBackColor As Color 'cell colors
    Private gridWithFocus As Byte '255 for none, Grid number 0-2 for grids with focus
    Private Const GRID_NONE As Integer = &HFF 'no grid selected
    Private Const GRID_REV_LIMIT_LC As Integer = 0 'must match script
    Private Const GRID_IGN_LC As Integer = 1 'must match script
    Private Const GRID_TIME_LC As Integer = 2 'must match script
    Private Const DATA_ROW_STATE As Integer = 0
    Private Const DATA_ROW_REV_LIMIT As Integer = 1
    Private Const DATA_ROW_IGNITION_LC As Integer = 2
    Private Const DATA_ROW_TIME As Integer = 3
    Private Const DATA_ROW_PRI_REV_LIMIT As Integer = 4
    Private dataGrid As simpleGrid 'displays real time data

    'launch control
    Private myEnable As CheckBox 'enabled or disabled
    ''' <summary>
    ''' One-row tables indexed by the GRID_* constants; each grid's Tag holds its index, which the
    ''' handlers use to find the grid and adjustArray uses to pick the conversion.
    ''' </summary>
    Private myGrid(5) As simpleGrid 'tables
    Private frame(5) As MyFrameBox
    Private myFrame As MyFrameBox 'start and arm channel set
    Private typeLabel As Label 'start and arm type
    Private typeCombo As MyComboBox
    Private deadBandLabel As Label
    Private deadBandText As MyTextBox
    Private channelLabel(1) As Label 'start and arm channel
    Private channelCombo(1) As MyComboBox
    Private channelCheck(1) As CheckBox
    Private channelValueText(1) As MyTextBox
    Private channelValueLabel(1) As Label
    '0 = arm, 1 = start
    Private selectedRowMax, selectedRowMin, selectedColMax, selectedColMin As Integer 'grid selected max and min
    'auto fill
    Private afFrame As MyFrameBox
    ''' <summary>
    ''' Each button's Tag holds its index; only button 0, labelled Time, is shown.
    ''' </summary>
    Private afButton(1) As Button
    Private afLabel(1) As Label
    ''' <summary>
    ''' afText(0) holds the Max value and afText(1) the Min value used by afbuttonClick.
    ''' </summary>
    Private afText(1) As MyTextBox
    ''' <summary>
    ''' Shown only while updateDisplay finds a launch-control fuel or ignition cut.
    ''' </summary>
    Private infoText As TextBox 'text box

    Private lcFrame As MyFrameBox

    Sub New()
        MyBase.New()

        InitializeComponent()

        Me.Text = "Launch Control"
        windowNumber = 79

        Me.DoubleBuffered = True 'smother display when going full screen
        gridWithFocus = GRID_NONE
        axisBackColor = Color.SkyBlue
        axisForeColor = Color.Black
        gridBackColor = Color.Aquamarine
        gridForeColor = Color.Black
    End Sub

    ''' <summary>
    ''' Re-applies the remembered focus grid, so every other table loses any selection it still
    ''' shows.
    ''' </summary>
    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        frmGlobal.windowWithFocus = 79
        updateSelectedGrid(gridWithFocus)
    End Sub

    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        ' Resets the global focus value to 0 when this form loses activation.
        frmGlobal.windowWithFocus = 0
    End Sub

    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        ' Only a close by the user marks the window as closed; any other close reason leaves the
        ' stored open flag as it was.
        If e.CloseReason = CloseReason.UserClosing Then
            saveWindow(windowNumber).open = False
        End If

        ' The window state is saved on every close, whatever the reason.
        saveWindow(windowNumber).windowState = CInt(Me.WindowState)

        ' With overrideDisposeFlag set, the close is cancelled and the form is only hidden, so
        ' this instance and its controls stay alive and SetupWindow can show them again.
        If overrideDisposeFlag Then
            e.Cancel = True
            Me.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Restores the stored window state, makes the form visible, fills the controls from the
    ''' calibration and lays them out; the controls must already exist, which the Load handler
    ''' ensures.
    ''' </summary>
    Public Sub SetupWindow()
        saveWindow(windowNumber).open = True
        ' The stored position is applied only in Normal state, and the client area is always set
        ' to 910 by 370 rather than to the saved width and height.
        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
            Me.ClientSize = New System.Drawing.Point(910, 370)
        End If
        Me.WindowState = CType(saveWindow(windowNumber).windowState, FormWindowState)
        ' The first time the form becomes visible its Load handler runs setupForm, so the controls
        ' exist before setupFrame fills them.
        Me.Visible = True
        ' Keeping setupFlag set while setupFrame runs stops the handlers fired by loadData from
        ' writing to the ECU.
        setupFlag = True

        setupFrame()

        setupFlag = False
        ' Layout runs only after setupFlag is cleared, because moveForm does nothing while the
        ' flag is set.
        moveForm()

        'clear all grids

        clearAllGrids()


    End Sub

    ''' <summary>
    ''' Called at the end of a user resize; a maximised or minimised window keeps the last normal
    ''' bounds.
    ''' </summary>
    Public Sub SaveFormPosition()
        'don't save size and location unless window is normal
        If Me.WindowState = FormWindowState.Normal Then
            saveWindow(windowNumber).top = Me.Top
            saveWindow(windowNumber).left = Me.Left
            saveWindow(windowNumber).width = Me.Width
            saveWindow(windowNumber).height = Me.Height
        End If
    End Sub

    ''' <summary>
    ''' Creates all controls once, with setupFlag set so handlers fired during creation do not
    ''' write.
    ''' </summary>
    Private Sub frmLaunchControl_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        setupFlag = True
        setupForm()
        setupFlag = False
    End Sub

    ''' <summary>
    ''' Value cells are in column 1 and labels in column 0, one row per DATA_ROW_* constant.
    ''' </summary>
    Public Sub updateDisplay()
        'called from main display update routine
        Dim i As Integer
        If ecuOnline Then
            'online
            If engineData.lcEnable = 0 Then
                'disabled
                For i = 0 To dataGrid.RowCount - 1
                    ' A disabled feature shows "--" in every value cell; the State row is then
                    ' overwritten with "Disabled".
                    dataGrid(1, i).Value = "--"
                Next
                dataGrid(1, DATA_ROW_STATE).Value = "Disabled"
            Else
                ' Time, rev limit and ignition comp are written on every call while enabled; the
                ' rev-limit row depends on the state bits below.
                dataGrid(1, DATA_ROW_TIME).Value = realTimeData.lcTime.ToString("F2")
                If engineData.primaryRevLimitType > 0 Then
                    'limiter is being used
                    dataGrid(1, DATA_ROW_PRI_REV_LIMIT).Value = engineData.primaryRevLimitRpm.ToString("F0")
                Else
                    dataGrid(1, DATA_ROW_PRI_REV_LIMIT).Value = "--"
                End If

                ' The ignition comp value is stored in tenths, so a raw value of 25 shows as
                ' "2.5".
                dataGrid(1, DATA_ROW_IGNITION_LC).Value = (compFactors.lcIgnitionComp / 10).ToString("F1")

                ' The state bits are tested in order: running wins; otherwise armed plus start
                ' shows Done; armed without start shows Armed; anything else shows Not Armed. Only
                ' Running and Armed show the live rev limit.
                If CBool(realTimeData.lcState And LC_STATE_RUNNING) Then
                    'lc running
                    dataGrid(1, DATA_ROW_STATE).Value = "Running"
                    dataGrid(1, DATA_ROW_REV_LIMIT).Value = realTimeData.lcRevLimitRpm.ToString("F0")
                Else
                    'not running
                    If CBool(realTimeData.lcState And LC_STATE_ARMED) Then
                        'armed
                        If CBool(realTimeData.lcState And LC_STATE_START) Then
                            'started, launch control done
                            dataGrid(1, DATA_ROW_STATE).Value = "Done"
                            dataGrid(1, DATA_ROW_REV_LIMIT).Value = "--"
                        Else
                            dataGrid(1, DATA_ROW_STATE).Value = "Armed"
                            dataGrid(1, DATA_ROW_REV_LIMIT).Value = realTimeData.lcRevLimitRpm.ToString("F0")
                        End If
                    Else
                        'not armed
                        dataGrid(1, DATA_ROW_STATE).Value = "Not Armed"
                        dataGrid(1, DATA_ROW_REV_LIMIT).Value = "--"
                    End If
                End If
            End If

            ' Bit value 32 in either disable mask is reported as a launch-control cut; the box
            ' lists the fuel cut, the ignition cut or both, and is hidden when neither bit is set.
            If CBool((realTimeData.fuelDisable And 32) Or (realTimeData.ignitionDisable And 32)) Then
                infoText.Text = "Launch Control Active:" & vbCrLf
                If CBool((realTimeData.fuelDisable And 32)) Then
                    infoText.AppendText("Cut Fuel" & vbCrLf)
                End If
                If CBool((realTimeData.ignitionDisable And 32)) Then
                    infoText.AppendText("Cut Ignition" & vbCrLf)
                End If
                infoText.Visible = True
            Else
                infoText.Visible = False
            End If

        Else
            'clear display
            For i = 0 To dataGrid.RowCount - 1
                ' When offline every value cell is blanked, and infoText keeps whatever visibility
                ' it last had.
                dataGrid(1, i).Value = ""
            Next
        End If
    End Sub

    ''' <summary>
    ''' A value box and its label are shown for a channel only when its index in lcChannelArray is
    ''' above LC_CHANNEL_DIGITAL_INPUT_7; index 1 is the start channel and index 0 the arm channel.
    ''' </summary>
    Private Sub updateEnable()
        Dim visibleFlag As Boolean
        If engineData.lcStartChannel > LC_CHANNEL_DIGITAL_INPUT_7 Then
            visibleFlag = True
        Else
            visibleFlag = False
        End If

        channelValueText(1).Visible = visibleFlag
        channelValueLabel(1).Visible = visibleFlag

        If engineData.lcArmChannel > LC_CHANNEL_DIGITAL_INPUT_7 Then
            visibleFlag = True
        Else
            visibleFlag = False
        End If

        channelValueText(0).Visible = visibleFlag
        channelValueLabel(0).Visible = visibleFlag

    End Sub

    ''' <summary>
    ''' Positions depend on each other, so the order matters: frames are sized from their grids
    ''' first, then lcFrame from frame(0), then the auto-fill and Start/Arm frames below it.
    ''' </summary>
    Private Sub moveForm()
        Dim i As Integer
        If setupFlag = False Then
            ' afFrame's width must be fixed before myFrame's width is computed from it.
            afFrame.Width = 120 'max width needs to be set before moving

            For i = 0 To UBound(frame)
                ' Each frame is 20 pixels wider than its grid and 35 taller, which leaves room for
                ' the frame title above the grid at offset (10, 20).
                frame(i).Size = New System.Drawing.Point(myGrid(i).Width + 20, myGrid(i).Height + 35)
            Next

            myEnable.Location = New Point(10, 10)
            dataGrid.Location = New Point(10, myEnable.Bottom + 7)

            lcFrame.Location = New Point(dataGrid.Right + 10, 10)
            ' lcFrame fits one frame column plus the type and deadband controls beside it, and the
            ' height of three stacked frames plus 50.
            lcFrame.Size = New Point((frame(0).Width + 20) + typeCombo.Width + 10, (frame(0).Height * 3) + 50)

            frame(0).Location = New Point(10, 20)
            frame(1).Location = New Point(10, frame(0).Bottom + 10)
            frame(2).Location = New Point(10, frame(1).Bottom + 10)
            frame(3).Location = New Point(10, 20)
            frame(4).Location = New Point(10, frame(3).Bottom + 10)
            frame(5).Location = New Point(10, frame(4).Bottom + 10)

            typeLabel.Location = New Point(frame(0).Right + 10, 30)
            typeCombo.Location = New Point(typeLabel.Left, typeLabel.Bottom + 10)
            deadBandLabel.Location = New Point(typeLabel.Left, typeCombo.Bottom + 10)
            deadBandText.Location = New Point(typeLabel.Left, deadBandLabel.Bottom + 10)

            channelLabel(0).Location = New Point(10, 20)
            channelCombo(0).Location = New Point(channelLabel(0).Left, channelLabel(0).Bottom + 10)
            channelCheck(0).Location = New Point(channelCombo(0).Right - 50, 19)
            channelValueLabel(0).Location = New Point(channelCombo(0).Left, channelCombo(0).Bottom + 10)
            ' The value box is right-aligned with its combo and raised by LabelToTextBoxOffset so
            ' its text lines up with the label to its left.
            channelValueText(0).Location = New Point(channelCombo(0).Right - channelValueText(0).Width, (channelValueLabel(0).Top - LabelToTextBoxOffset))

            ' The start-channel column begins 30 pixels to the right of the arm value box.
            channelLabel(1).Location = New Point(channelValueText(0).Right + 30, 20)
            channelCombo(1).Location = New Point(channelLabel(1).Left, channelLabel(1).Bottom + 10)
            channelCheck(1).Location = New Point(channelCombo(1).Right - 50, 19)
            channelValueLabel(1).Location = New Point(channelCombo(1).Left, channelCombo(1).Bottom + 10)
            channelValueText(1).Location = New Point(channelCombo(1).Right - channelValueText(1).Width, (channelValueLabel(1).Top - LabelToTextBoxOffset))

            ' afFrame's height ends 10 pixels below the first button; the second button is hidden.
            afFrame.Height = afButton(0).Bottom + 10

            afFrame.Location = New Point(lcFrame.Left, lcFrame.Bottom + 10)

            ' myFrame fills the rest of lcFrame's width beside afFrame and matches its height.
            myFrame.Width = lcFrame.Width - afFrame.Width - 10
            myFrame.Height = afFrame.Height


            myFrame.Location = New Point(afFrame.Right + 10, lcFrame.Bottom + 10)

            'textbox

            infoText.Location = New Point(channelCombo(1).Right + 40, 10)
            ' infoText takes the remaining space in myFrame to the right of the start-channel
            ' controls.
            infoText.Size = New Point(myFrame.Width - infoText.Left - 10, myFrame.Height - 20)

        End If
    End Sub

    ''' <summary>
    ''' The label column of the status grid is written here once; loadData then copies the
    ''' calibration into the editable controls.
    ''' </summary>
    Private Sub setupFrame()

        'setup data grid, values dont change
        dataGrid(0, DATA_ROW_STATE).Value = "State"
        dataGrid(0, DATA_ROW_REV_LIMIT).Value = "Rev Limit"
        dataGrid(0, DATA_ROW_IGNITION_LC).Value = "Ignition Comp"
        dataGrid(0, DATA_ROW_TIME).Value = "Time (sec)"
        dataGrid(0, DATA_ROW_PRI_REV_LIMIT).Value = "Primary Rev Limit"

        loadData()
    End Sub

    ''' <summary>
    ''' Copies every launch-control value from engineData into the controls. When setupFlag is
    ''' clear, the change handlers this fires compare the values with engineData, find them equal
    ''' and write nothing.
    ''' </summary>
    Private Sub loadData() 'load data from cal
        Dim buffer, suffix As String
        Dim f As Single
        Dim row As Integer
        'enable
        If engineData.lcEnable > 0 Then
            myEnable.Checked = True
        Else
            myEnable.Checked = False
        End If

        If engineData.lcArmInvertFlag > 0 Then
            channelCheck(0).Checked = True
        Else
            channelCheck(0).Checked = False
        End If

        If engineData.lcStartInvertFlag > 0 Then
            channelCheck(1).Checked = True
        Else
            channelCheck(1).Checked = False
        End If

        ' The stored channel numbers are used directly as combo indexes, so they must be in range
        ' for lcChannelArray.
        channelCombo(0).SelectedIndex = engineData.lcArmChannel
        channelCombo(1).SelectedIndex = engineData.lcStartChannel

        deadBandText.Text = engineData.lcRevLimitRpmDeadBand.ToString("F0")

        ' The stored type is likewise an index into lcTypeArray.
        typeCombo.SelectedIndex = engineData.lcType

        ' Each array element goes to the column of the same number in row 0 of its single-row
        ' table; the loop variable indexes columns, not rows.
        For row = 0 To UBound(engineData.lcTimeArray)
            myGrid(GRID_TIME_LC)(row, 0).Value = EcuUnitsToTime(CUShort(engineData.lcTimeArray(row))).ToString("F2")
            myGrid(GRID_REV_LIMIT_LC)(row, 0).Value = engineData.lcRevLimitRpmArray(row).ToString("F0")
            myGrid(GRID_IGN_LC)(row, 0).Value = EcuUnitsToAngle(engineData.lcIgnitionCompArray(row)).ToString("F1")
        Next

        'setup channel values and labels

        buffer = ""
        suffix = ""

        ' ecuUnitsToLc returns the scaled value for the selected channel and sets buffer to the
        ' number format and suffix to the unit text, so both change with the channel.
        f = ecuUnitsToLc(engineData.lcArmChannel, engineData.lcArmValue, buffer, suffix)
        channelValueText(0).Text = f.ToString(buffer)
        channelValueLabel(0).Text = "Value " & suffix

        f = ecuUnitsToLc(engineData.lcStartChannel, engineData.lcStartValue, buffer, suffix)
        channelValueText(1).Text = f.ToString(buffer)
        channelValueLabel(1).Text = "Value " & suffix

        ' The value boxes are shown or hidden only after the channel indexes have been set above.
        updateEnable()
    End Sub

    Private Sub clearAllGrids()


    End Sub

    Private Sub setupForm()
        'create control objects and setup control characteristics, only called once during setup
        Dim i, j As Integer

        'enable
        myEnable = New CheckBox
        Me.Controls.Add(myEnable)
        With myEnable
            .Text = "Enable"
            AddHandler .CheckedChanged, AddressOf myEnableCheckChanged
        End With

        'data grid
        dataGrid = New simpleGrid
        Me.Controls.Add(dataGrid)

        'setup grid
        With dataGrid

            ' Five rows, one per DATA_ROW_* constant from 0 to DATA_ROW_PRI_REV_LIMIT.
            .RowCount = DATA_ROW_PRI_REV_LIMIT + 1
            .ColumnCount = 2

            .RowHeadersVisible = False
            .ColumnHeadersVisible = False

            .Visible = True
            .ScrollBars = ScrollBars.None

            ' Disabling the grid stops the user selecting or editing the status cells.
            .Enabled = False 'make sure it cant be selected
            'adjust height and width
            Dim height As Integer = 0
            For i = 0 To .RowCount - 1
                .Rows(i).Height = 24
                height += .Rows(i).Height
            Next
            ' Height is 5 rows of 24 plus 4, which is 124 pixels.
            height += 4

            .Columns(0).Width = 200
            .Columns(1).Width = 75

            Dim width As Integer = 0
            For i = 0 To .ColumnCount - 1
                ' Width counts one extra pixel per column, so (200+1) + (75+1) gives 277.
                width += (.Columns(i).Width + 1)
            Next

            .ClearSelection()
            .Size = New Size(width, height)

            For i = 0 To .ColumnCount - 1
                For j = 0 To .RowCount - 1
                    .Item(i, j).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .Item(i, j).Style.Format = "F0"
                    .Item(i, j).Style.BackColor = Color.Blue
                    .Item(i, j).Style.ForeColor = Color.White
                    .Item(i, j).Style.Font = New Font("Arial", CSng(fontSize10), FontStyle.Regular)
                    ' Selection colours equal the normal colours, so a selected cell looks
                    ' unchanged.
                    .Item(i, j).Style.SelectionBackColor = .Item(i, j).Style.BackColor
                    .Item(i, j).Style.SelectionForeColor = .Item(i, j).Style.ForeColor
                Next
            Next
        End With 'dataGrid

        lcFrame = New MyFrameBox
        Me.Controls.Add(lcFrame)
        lcFrame.Text = "Launch Control"

        'setup tables
        For i = 0 To UBound(frame)
            'make new tables
            frame(i) = New MyFrameBox

            If i < 3 Then lcFrame.Controls.Add(frame(i))

            myGrid(i) = New simpleGrid
            frame(i).Controls.Add(myGrid(i))
            With myGrid(i)
                ' The Tag lets the shared handlers below find which table raised an event.
                .Tag = i
                .Location = New Point(10, 20) 'make room for label
                .RowCount = 1
                ' The grids have 8 columns and one row, which matches the column 7 bound in
                ' adjustArray and the 8-point auto fill.
                .ColumnCount = 8
                AddHandler .GotFocus, AddressOf myGridGotFocus
                AddHandler .CellBeginEdit, AddressOf myGridBeginEdit
                AddHandler .CellEndEdit, AddressOf myGridEndEdit

            End With

        Next i

        frame(GRID_REV_LIMIT_LC).Text = "Rev Limit"
        frame(GRID_TIME_LC).Text = "Time (sec)"
        frame(GRID_IGN_LC).Text = "Ignition Comp"

        'start and arm
        myFrame = New MyFrameBox
        Me.Controls.Add(myFrame)
        myFrame.Text = "Start/Arm"

        'lc type
        typeLabel = New Label
        lcFrame.Controls.Add(typeLabel)
        With typeLabel
            .AutoSize = True
            .Font = New Font("Arial", CSng(fontSize8), FontStyle.Regular)
            .Text = "Rev Limit Type"
        End With

        typeCombo = New MyComboBox
        lcFrame.Controls.Add(typeCombo)
        With typeCombo
            .Font = New Font("Arial", CSng(fontSize8), FontStyle.Regular)
            .Width = 150
            .MyFormatFlag = TextFormatFlags.HorizontalCenter
            .Items.Clear()
            ' The item order in lcTypeArray must match the stored lcType values, since
            ' SelectedIndex is stored directly.
            For i = 0 To UBound(lcTypeArray)
                .Items.Add(lcTypeArray(i))
            Next
            AddHandler .SelectedIndexChanged, AddressOf typeComboSelectedIndexChanged
        End With

        'deadband
        deadBandLabel = New Label
        lcFrame.Controls.Add(deadBandLabel)
        With deadBandLabel
            .AutoSize = True
            .Font = New Font("Arial", CSng(fontSize8), FontStyle.Regular)
            .Text = "Rev Limit Deadband (RPM)"
        End With

        deadBandText = New MyTextBox
        lcFrame.Controls.Add(deadBandText)
        With deadBandText
            .Width = 150
            .myMinValue = 0
            .myMaxValue = 1000
            .myFormat = "F0"
            ' The box starts from the stored deadband; loadData later overwrites its text.
            .myValue = CSng(engineData.lcRevLimitRpmDeadBand)
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
            AddHandler .LostFocus, AddressOf deadBandtextLostFocus
        End With

        'start and arm channels
        For i = 0 To 1
            channelLabel(i) = New Label
            myFrame.Controls.Add(channelLabel(i))
            With channelLabel(i)
                .AutoSize = True
                .Font = New Font("Arial", CSng(fontSize8), FontStyle.Regular)
            End With

            channelCheck(i) = New CheckBox
            myFrame.Controls.Add(channelCheck(i))
            With channelCheck(i)
                .AutoSize = True
                .Font = New Font("Arial", CSng(fontSize8), FontStyle.Regular)
                .Text = "Invert"
                ' Tag 0 is the arm channel and Tag 1 the start channel; the handlers use it to
                ' pick the engineData field.
                .Tag = i
                AddHandler .CheckedChanged, AddressOf channelCheckCheckedChanged
            End With

            channelCombo(i) = New MyComboBox
            myFrame.Controls.Add(channelCombo(i))
            With channelCombo(i)
                .Font = New Font("Arial", CSng(fontSize8), FontStyle.Regular)
                .Width = 130
                .MyFormatFlag = TextFormatFlags.HorizontalCenter
                .Items.Clear()
                For j = 0 To UBound(lcChannelArray)
                    .Items.Add(lcChannelArray(j))
                Next
                ' The item index becomes the stored channel number, so the list order must match
                ' the channel numbers used by the conversion routines.
                .Tag = i
                AddHandler .SelectedIndexChanged, AddressOf channelComboSelectedIndexChanged
            End With

            channelValueText(i) = New MyTextBox
            myFrame.Controls.Add(channelValueText(i))
            With channelValueText(i)
                .Font = New Font("Arial", CSng(fontSize8), FontStyle.Regular)
                .Width = 60
                .TextAlign = HorizontalAlignment.Center
                .Tag = i
                ' The limits of ±30000 sit inside the Int16 range used by the stored arm and start
                ' values.
                .myMinValue = -30000
                .myMaxValue = 30000
                AddHandler .LostFocus, AddressOf channelValueTextLostFocus
            End With

            channelValueLabel(i) = New Label
            myFrame.Controls.Add(channelValueLabel(i))
            With channelValueLabel(i)
                .AutoSize = True
                .Font = New Font("Arial", CSng(fontSize8), FontStyle.Regular)
            End With

        Next

        channelLabel(0).Text = "Arm Channel"
        channelLabel(1).Text = "Start Channel"

        infoText = New System.Windows.Forms.TextBox
        ' Hidden until updateDisplay finds an active cut.
        infoText.Visible = False
        myFrame.Controls.Add(infoText)

        With infoText
            .Font = New Font("Arial", CSng(fontSize10), FontStyle.Regular)
            .Text = ""
            .BackColor = Color.Red
            .ForeColor = Color.White
            .Multiline = True
        End With

        ' Grid colours and sizes are set here, after all the grids exist, because setupEnable
        ' loops over every grid.
        setupEnable()


        setupAutoFill()
    End Sub

    ''' <summary>
    ''' Colours and sizes every table; with launch control enabled the time table gets the axis
    ''' colours and the others the grid colours, and with it disabled all of them get DISABLE_COLOR.
    ''' </summary>
    Private Sub setupEnable()
        'sets up grid enable
        Dim i, j, k As Integer
        Dim tmpForeColor, tmpBackColor As Color
        For i = 0 To UBound(myGrid)
            If engineData.lcEnable > 0 Then
                If i = GRID_TIME_LC Then 'time table
                    tmpForeColor = axisForeColor
                    tmpBackColor = axisBackColor
                Else
                    'not time table
                    tmpForeColor = gridForeColor
                    tmpBackColor = gridBackColor
                End If
            Else
                'lc disabled
                tmpForeColor = Color.Black
                tmpBackColor = DISABLE_COLOR
            End If

            With myGrid(i)
                .ScrollBars = ScrollBars.None
                .Visible = True
                For j = 0 To .ColumnCount - 1
                    .Columns(j).Width = 50
                    For k = 0 To .RowCount - 1
                        .Item(j, k).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                        .Item(j, k).Style.Format = "F1"
                        .Item(j, k).Style.BackColor = tmpBackColor
                        .Item(j, k).Style.ForeColor = tmpForeColor
                        .Item(j, k).Style.Font = New Font("Arial", CSng(fontSize8), FontStyle.Regular)
                    Next
                Next
                ' With one row the height is one row plus 1, plus 4 for the border; with 8 columns
                ' of 50 the width is 404.
                .Height = (.Rows(0).Height + 1) * .RowCount + 4 'add room for border
                .Width = .Columns(0).Width * .ColumnCount + 4 'add room for border
            End With
        Next i
    End Sub

    Private Sub frmLaunchControl_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' Resize events raised during setup are ignored, because layout then runs from
        ' SetupWindow.
        If setupFlag = False Then
            moveForm()
        End If
    End Sub

    Private Sub frm_ResizeEnd(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.ResizeEnd
        SaveFormPosition()
    End Sub

    ''' <summary>
    ''' Passing GRID_NONE (255) clears the selection in every table, since no index equals it.
    ''' </summary>
    Private Sub updateSelectedGrid(ByVal gridNumber As Byte)
        Dim i As Integer
        For i = 0 To UBound(myGrid)
            If gridNumber <> i Then myGrid(i).ClearSelection()
        Next
    End Sub

    ''' <summary>
    ''' Recording the focused table lets Smooth and adjustArray act on it, and clears the selection
    ''' shown in the others.
    ''' </summary>
    Private Sub myGridGotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim gridNumber As Object = CType(sender, simpleGrid).Tag
        updateSelectedGrid(CByte(gridNumber))
        gridWithFocus = CByte(gridNumber)
    End Sub

    ''' <summary>
    ''' Computes the bounding rectangle of the selected cells into the selectedRow and selectedCol
    ''' fields that myGridEndEdit and Smooth read; for example, cells at columns 2 and 5 of row 0
    ''' give columns 2 to 5 and rows 0 to 0.
    ''' </summary>
    Private Sub FindMaxMinSelectedRegion(ByVal tmpGrid As simpleGrid)
        Dim cellCount As Integer
        Dim i, row, col As Integer

        cellCount = tmpGrid.GetCellCount(DataGridViewElementStates.Selected)
        ' With nothing selected the fields keep the values from the previous call.
        If cellCount <> 0 Then
            'we have some selected cells, find max and min 
            selectedRowMax = tmpGrid.SelectedCells.Item(0).RowIndex
            selectedRowMin = tmpGrid.SelectedCells.Item(0).RowIndex
            selectedColMax = tmpGrid.SelectedCells.Item(0).ColumnIndex
            selectedColMin = tmpGrid.SelectedCells.Item(0).ColumnIndex

            If cellCount >= 2 Then
                For i = 1 To cellCount - 1
                    row = tmpGrid.SelectedCells.Item(i).RowIndex
                    col = tmpGrid.SelectedCells.Item(i).ColumnIndex
                    If selectedRowMax < row Then selectedRowMax = row
                    If selectedRowMin > row Then selectedRowMin = row
                    If selectedColMax < col Then selectedColMax = col
                    If selectedColMin > col Then selectedColMin = col
                Next
            End If
        End If


    End Sub

    ''' <summary>
    ''' The edited cell turns white while it is edited, and the selected block is recorded so
    ''' myGridEndEdit can apply the typed value to all of it.
    ''' </summary>
    Private Sub myGridBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs)
        Dim gridNumber As Object = CType(sender, simpleGrid).Tag
        myGrid(CInt(gridNumber))(e.ColumnIndex, e.RowIndex).Style.BackColor = Color.White
        FindMaxMinSelectedRegion(myGrid(CInt(gridNumber)))
    End Sub

    ''' <summary>
    ''' Restores the cell colours, parses the typed text, then writes that one value into every cell
    ''' of the block recorded at edit start and sends the calibration.
    ''' </summary>
    Private Sub myGridEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)
        Dim cellValue As Single = Nothing
        Dim gridNumber As Object = CType(sender, simpleGrid).Tag
        Dim tmpGrid As simpleGrid = myGrid(CInt(gridNumber))
        ' The time table uses the axis colours and the other tables the grid colours, matching
        ' setupEnable.
        If gridNumber = GRID_TIME_LC Then
            tmpGrid(e.ColumnIndex, e.RowIndex).Style.BackColor = axisBackColor
            tmpGrid(e.ColumnIndex, e.RowIndex).Style.ForeColor = axisForeColor
        Else
            tmpGrid(e.ColumnIndex, e.RowIndex).Style.BackColor = gridBackColor 'need to reset backcolor to un selected color
            tmpGrid(e.ColumnIndex, e.RowIndex).Style.ForeColor = gridForeColor
        End If
        Select Case gridNumber
            Case GRID_TIME_LC
                ' Text that CSng cannot convert throws. The tables are then reloaded from the
                ' stored values and nothing is written.
                Try
                    cellValue = CSng(tmpGrid(e.ColumnIndex, e.RowIndex).Value)
                Catch
                    loadData()
                    Exit Sub
                End Try
            Case GRID_REV_LIMIT_LC
                Try
                    cellValue = CSng(tmpGrid(e.ColumnIndex, e.RowIndex).Value)
                Catch
                    loadData()
                    Exit Sub
                End Try
            Case GRID_IGN_LC
                Try
                    cellValue = CSng(tmpGrid(e.ColumnIndex, e.RowIndex).Value)
                Catch
                    loadData()
                    Exit Sub
                End Try
            Case Else
                MsgBox("unknown")
        End Select
        tmpGrid = Nothing

        Dim i, j As Integer
        ' The same value goes to every cell of the recorded block, and the time table is checked
        ' for increasing order on each cell.
        For i = selectedRowMin To selectedRowMax
            For j = selectedColMin To selectedColMax
                adjustArray(cellValue, j, i, CInt(gridNumber), True)
            Next
        Next

        ' The calibration is sent once after all the cells have been updated.
        WriteLaunchControl()

    End Sub

    ''' <summary>
    ''' Converts a display value into ECU units for the table given by index, stores it in the
    ''' matching engineData array at position col and shows the stored value back in the grid; row
    ''' is used only for the grid cell.
    ''' </summary>
    Private Sub adjustArray(ByVal newValue As Single, ByVal col As Integer, ByVal row As Integer, ByVal index As Integer, Optional ByVal checkForIncreasingFlag As Boolean = False)
        'newValue is what the value should be
        Dim number16 As UInt16
        Dim number8 As Int16
        Dim oKToChangeFlag As Boolean
        Select Case index
            Case GRID_TIME_LC
                number16 = TimeToEcuUnits(newValue)
                If checkForIncreasingFlag Then
                    oKToChangeFlag = False
                    ' Each time value must be strictly between the stored values of its
                    ' neighbours, using only one neighbour at columns 0 and 7; a value equal to a
                    ' neighbour is rejected.
                    Select Case col
                        Case 0
                            'first column
                            If number16 < engineData.lcTimeArray(col + 1) Then
                                oKToChangeFlag = True
                            End If
                        Case 7
                            'last column
                            If number16 > engineData.lcTimeArray(col - 1) Then
                                oKToChangeFlag = True
                            End If
                        Case Else
                            'middle columns
                            If number16 < engineData.lcTimeArray(col + 1) And _
                             number16 > engineData.lcTimeArray(col - 1) Then
                                oKToChangeFlag = True
                            End If
                    End Select
                Else
                    'not checking
                    oKToChangeFlag = True
                End If
                If oKToChangeFlag Then
                    engineData.lcTimeArray(col) = CShort(number16)
                    myGrid(index)(col, row).Value = EcuUnitsToTime(number16).ToString("F2")
                Else
                    ' On rejection nothing is stored, and loadData puts the stored values back
                    ' into the grid, including the typed text.
                    frmMain.myMsgBox("Time axis must be increasing", myMsgBoxType.Ok)
                    loadData()
                End If
            Case GRID_REV_LIMIT_LC
                ' Rev limits are clamped to 0 to 30000, so 31000 becomes 30000 and -5 becomes 0;
                ' CUShort then rounds a fraction such as 4500.6 to 4501.
                If newValue > 30000 Then
                    newValue = 30000
                End If
                If newValue < 0 Then
                    newValue = 0
                End If
                ' The clamp keeps the value within Int16, so the CShort below cannot overflow.
                number16 = CUShort(newValue)
                engineData.lcRevLimitRpmArray(col) = CShort(number16)
                myGrid(index)(col, row).Value = number16.ToString("F0")
            Case GRID_IGN_LC
                If newValue > 100 Then
                    newValue = 100
                End If
                If newValue < -100 Then
                    newValue = -100
                End If
                ' Angles are clamped to ±100 before conversion, and the grid shows the
                ' round-tripped value at the stored resolution.
                number8 = AngleToEcuUnits(newValue)
                engineData.lcIgnitionCompArray(col) = number8
                myGrid(index)(col, row).Value = EcuUnitsToAngle(number8).ToString("F1")

            Case Else
                MsgBox("unknown")
        End Select

    End Sub

    Private Sub menuSmooth_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuSmooth.Click
        Smooth()
    End Sub

    ''' <summary>
    ''' Linear interpolation down one column between the values at rowMin and rowMax, using the
    ''' grid's text as the endpoints; the tables have one row, so Smooth uses SmoothRow.
    ''' </summary>
    Private Sub SmoothCol(ByVal col As Integer, _
                                ByVal rowMin As Integer, _
                                ByVal rowMax As Integer, _
                                ByVal myGrid As simpleGrid)
        Dim startValue, endValue, stepSize, tmp As Single
        Dim i, diff As Integer
        diff = rowMax - rowMin
        If diff = 0 Then
            'only one row selected, return for now
            Exit Sub
        End If

        endValue = CSng(myGrid(col, rowMax).Value)
        startValue = CSng(myGrid(col, rowMin).Value)
        stepSize = (endValue - startValue) / (diff)

        For i = rowMin To rowMax
            tmp = startValue + stepSize * (i - rowMin)
            adjustArray(tmp, col, i, gridWithFocus)
        Next

    End Sub 'SmoothCol()

    ''' <summary>
    ''' Sets each cell from colMin to colMax on a straight line between the two end cells; for
    ''' example, 1000 at column 2 and 3000 at column 6 give a step of 500 and the values 1000, 1500,
    ''' 2000, 2500 and 3000.
    ''' </summary>
    Private Sub SmoothRow(ByVal row As Integer, _
                                ByVal colMin As Integer, _
                                ByVal colMax As Integer, _
                                ByVal myGrid As simpleGrid)
        Dim startValue, endValue, stepSize, tmp As Single
        Dim i, diff As Integer
        diff = colMax - colMin
        If diff = 0 Then
            'only one col selected, return for now
            Exit Sub
        End If

        endValue = CSng(myGrid(colMax, row).Value)
        startValue = CSng(myGrid(colMin, row).Value)
        stepSize = (endValue - startValue) / (diff)

        For i = colMin To colMax
            tmp = startValue + stepSize * (i - colMin)
            ' No increasing check is made here, so interpolated time values are stored without it.
            adjustArray(tmp, i, row, gridWithFocus)
        Next

    End Sub

    ''' <summary>
    ''' Smooths the selection in the focused table along row 0, then sends the calibration and
    ''' reloads the controls.
    ''' </summary>
    Public Sub Smooth()
        Dim tmpFlag As Boolean = True
        ' gridWithFocus is 255 until a table has had focus, which is above every grid index.
        If gridWithFocus > UBound(myGrid) Then Exit Sub 'no grid selected
        FindMaxMinSelectedRegion(myGrid(gridWithFocus))

        ' Only row 0 is smoothed because every table has a single row.
        SmoothRow(0, selectedColMin, selectedColMax, myGrid(gridWithFocus))

        If tmpFlag Then
            WriteLaunchControl()
            loadData()
        End If

    End Sub 'Smooth()

    ''' <summary>
    ''' Builds the Auto Fill frame with the Max and Min boxes and the Time button; layout inside the
    ''' frame is fixed here and is not redone by moveForm.
    ''' </summary>
    Private Sub setupAutoFill()
        afFrame = New MyFrameBox
        afFrame.Text = "Auto Fill"
        Me.Controls.Add(afFrame)

        Dim i As Integer

        For i = 0 To UBound(afButton)
            afButton(i) = New Button
            afFrame.Controls.Add(afButton(i))
            With afButton(i)
                .Font = New Font("Arial", CSng(fontSize8), FontStyle.Regular)
                AddHandler .Click, AddressOf afbuttonClick
                .Tag = i
                .Width = 100
            End With
        Next i

        For i = 0 To 1
            afText(i) = New MyTextBox
            afFrame.Controls.Add(afText(i))
            afText(i).Font = New Font("Arial", CSng(fontSize8), FontStyle.Regular)
            afText(i).TextAlign = HorizontalAlignment.Center
            afText(i).myMaxValue = 1000
            afText(i).myMinValue = -1000
            afLabel(i) = New Label
            afFrame.Controls.Add(afLabel(i))
            afLabel(i).AutoSize = True
            afLabel(i).Font = New Font("Arial", CSng(fontSize8), FontStyle.Regular)
        Next

        'set up labels
        afLabel(0).Text = "Max"
        afLabel(1).Text = "Min"
        afButton(0).Text = "Time"
        afButton(1).Visible = False
        afText(0).Width = 50
        afText(1).Width = 50

        ' The defaults give the time axis 0, 1, 2 and so on up to 7 seconds.
        afText(0).Text = "7.00"
        afText(1).Text = "0.00"

        'locations
        afLabel(0).Location = New Point(10, 20)
        afLabel(1).Location = New Point(10, afLabel(0).Bottom + 10)
        ' The text boxes are raised by LabelToTextBoxOffset so their text lines up with the
        ' labels.
        afText(0).Location = New Point(50, 20 - LabelToTextBoxOffset)
        afText(1).Location = New Point(50, (afLabel(0).Bottom + 10) - LabelToTextBoxOffset)
        afButton(0).Location = New Point(10, afText(1).Bottom + 10)
        afButton(1).Location = New Point(afButton(0).Left, afButton(0).Bottom + 10)

    End Sub

    ''' <summary>
    ''' Fills the 8 time columns evenly from Min to Max and sends the calibration once.
    ''' </summary>
    Private Sub afbuttonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim f, minValue, maxValue, delta As Single
        Dim axis, n, i As Integer
        axis = CInt(CType(sender, Button).Tag)
        minValue = Convert.ToSingle(afText(1).SingleValue)
        maxValue = Convert.ToSingle(afText(0).SingleValue)
        If minValue < maxValue Then
            n = 7
            ' Seven steps span the eight columns; Min 0 and Max 3.5 give a step of 0.5 and the
            ' values 0, 0.5 up to 3.5.
            delta = (maxValue - minValue) / n
            For i = 0 To n
                f = CSng(minValue + delta * i)
                ' No increasing check is passed here, because an ascending fill already meets it.
                adjustArray(f, i, 0, GRID_TIME_LC)
            Next
            WriteLaunchControl()
        Else
            frmMain.myMsgBox("min must be less than max", myMsgBoxType.Ok)
        End If
    End Sub

    ''' <summary>
    ''' Stores and sends the enable flag only when it changed, then recolours the tables to match
    ''' the stored flag.
    ''' </summary>
    Private Sub myEnableCheckChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not setupFlag Then
            Dim tmp As Byte
            If myEnable.Checked Then
                tmp = 1
            Else
                tmp = 0
            End If
            ' The comparison avoids a write when loadData sets the box to the value already
            ' stored.
            If tmp <> engineData.lcEnable Then
                engineData.lcEnable = tmp
                WriteLaunchControl()
            End If
        End If
        ' Runs even during setup, so the table colours always follow engineData.lcEnable.
        setupEnable()

    End Sub

    ''' <summary>
    ''' The selected index is stored directly as the limit type and sent only when it changed.
    ''' </summary>
    Private Sub typeComboSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not setupFlag Then
            Dim tmp As Byte
            tmp = CByte(typeCombo.SelectedIndex)
            If engineData.lcType <> tmp Then
                engineData.lcType = tmp
                WriteLaunchControl()
            End If
        End If

    End Sub

    Private Sub deadBandtextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim flag As Boolean = False
        If Not setupFlag Then
            ' Convert.ToInt16 rounds the box value to a whole RPM before the comparison.
            Dim tmp As Int16 = Convert.ToInt16(deadBandText.SingleValue)
            If engineData.lcRevLimitRpmDeadBand <> tmp Then
                engineData.lcRevLimitRpmDeadBand = tmp
                WriteLaunchControl()
            End If
            ' The reload shows the stored deadband formatted as a whole number.
            loadData()
        End If

    End Sub

    ''' <summary>
    ''' Tag 0 updates the arm invert flag and Tag 1 the start invert flag; each is sent only when it
    ''' changed.
    ''' </summary>
    Private Sub channelCheckCheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim channel, tmp As Byte
        If Not setupFlag Then
            channel = CByte(CType(sender, CheckBox).Tag)
            If channelCheck(channel).Checked Then
                tmp = 1
            Else
                tmp = 0
            End If
            Select Case channel
                Case 0
                    If engineData.lcArmInvertFlag <> tmp Then
                        engineData.lcArmInvertFlag = tmp
                        WriteLaunchControl()
                    End If
                Case 1
                    If engineData.lcStartInvertFlag <> tmp Then
                        engineData.lcStartInvertFlag = tmp
                        WriteLaunchControl()
                    End If
            End Select
        End If

    End Sub

    ''' <summary>
    ''' Tag 0 sets the arm channel and Tag 1 the start channel; the new index is stored and sent
    ''' only when it changed.
    ''' </summary>
    Private Sub channelComboSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)


        Dim tmpinteger As Byte
        If Not setupFlag Then
            tmpinteger = CByte(CType(sender, MyComboBox).Tag)
            Dim tmp16 As Byte = CType(channelCombo(tmpinteger).SelectedIndex, Byte)
            Select Case tmpinteger
                Case 0
                    If engineData.lcArmChannel <> tmp16 Then
                        engineData.lcArmChannel = tmp16
                        WriteLaunchControl()
                    End If
                Case 1
                    If engineData.lcStartChannel <> tmp16 Then
                        engineData.lcStartChannel = tmp16
                        WriteLaunchControl()
                    End If
            End Select

            ' The reload converts the stored arm and start values with the units of the new
            ' channel and shows or hides the value boxes to suit it.
            loadData()
        End If

    End Sub

    ''' <summary>
    ''' Converts the typed value into ECU units for the currently selected channel, then stores and
    ''' sends it only when the raw value changed.
    ''' </summary>
    Private Sub channelValueTextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim channel As Integer = CInt(CType(sender, MyTextBox).Tag)
        If Not setupFlag Then
            Select Case channel
                Case 0
                    Dim tmp As Single = channelValueText(channel).myValue
                    ' The conversion depends on the channel selected at this moment, so the same
                    ' typed number can store different raw values on different channels.
                    Dim tmp16 As Int16 = lcToEcuUnits(engineData.lcArmChannel, tmp)
                    If engineData.lcArmValue <> tmp16 Then
                        engineData.lcArmValue = tmp16
                        WriteLaunchControl()
                    End If
                Case 1
                    Dim tmp As Single = channelValueText(channel).myValue
                    Dim tmp16 As Int16 = lcToEcuUnits(engineData.lcStartChannel, tmp)
                    If engineData.lcStartValue <> tmp16 Then
                        engineData.lcStartValue = tmp16
                        WriteLaunchControl()
                    End If
            End Select
            ' The reload shows the stored value back in the channel's format, so the box shows the
            ' value as stored.
            loadData()
        End If
    End Sub

End Class 'frmLaunchControl
