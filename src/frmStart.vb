' Shows and edits the engine's starting compensation settings: a read-only grid of live starting
' values, ignition starting options, and fuel tables for cranking time, before-start and
' after-start percentages, delay, decay, priming pulse and the temperature axis. Load builds every
' control once through setupForm. SetupWindow restores the window, fills the value labels and
' control contents from frmGlobal.engineData through loadData, and then lays everything out with
' moveForm. Each user edit is converted from display units to ECU units, stored in engineData, and
' sent with frmEthernet.WriteStarting, usually followed by loadData to show the stored, rounded
' value. setupFlag silences handlers and layout while controls are being built or filled, and
' gridWithFocus tells smoothing which table to work on.
Option Explicit On

Imports System.ComponentModel


Public Class frmStart
    ''' <summary>
    ''' The same number is published in frmGlobal.windowWithFocus while the form is active.
    ''' </summary>
    Private windowNumber As Integer 'used when saving and retrieving the window from savedAttributes
    ''' <summary>
    ''' Starts True so that handlers firing while controls are created and first filled return
    ''' without writing to the ECU, and so that moveForm does nothing until every control exists;
    ''' Load and SetupWindow clear it when they finish.
    ''' </summary>
    Private setupFlag As Boolean = True
    Private axisForeColor As Color
    Private axisBackColor As Color
    Private gridForeColor As Color
    Private gridBackColor As Color
    ''' <summary>
    ''' Holds the Tag of the table grid that last got focus, or GRID_NONE; Smooth and
    ''' updateSelectedGrid read it. It is a Byte, so GRID_NONE (255) fits.
    ''' </summary>
    Private gridWithFocus As Byte

    ''' <summary>
    ''' The GRID_ values index both frame() and myGrid() and equal each grid's Tag; GRID_NONE lies
    ''' outside 0 to 6, so it never matches a grid.
    ''' </summary>
    Const GRID_NONE = 255
    Const GRID_TIME = 0
    Const GRID_BEFORE = 1
    Const GRID_TEMP = 2
    Const GRID_AFTER = 3
    Const GRID_DELAY = 4
    Const GRID_DECAY = 5
    Const GRID_PRIME = 6

    ''' <summary>
    ''' Codes compared with realTimeData.startingCompState in updateDisplay; any other code is shown
    ''' as "Unknown".
    ''' </summary>
    Const START_COMP_STATE_DISABLED = 0
    Const START_COMP_STATE_START = 1
    Const START_COMP_STATE_DELAY = 2
    Const START_COMP_STATE_DECAY = 3
    Const START_COMP_STATE_DONE = 4

    ''' <summary>
    ''' Row indices of dataGrid: column 0 holds the caption written by setupFrame and column 1 the
    ''' live value written by updateDisplay. There are ten rows, matching RowCount = 10.
    ''' </summary>
    Const DATA_ROW_STATE = 0
    Const DATA_ROW_FUEL_COMP = 1
    Const DATA_ROW_RPM = 2
    Const DATA_ROW_TEMP = 3
    Const DATA_ROW_CRANK_TIME = 4
    Const DATA_ROW_DECAY = 5
    Const DATA_ROW_DELAY = 6
    Const DATA_ROW_AFTER_START = 7
    Const DATA_ROW_BEFORE_START = 8
    Const DATA_ROW_PRIMING = 9

    Private dataGrid As simpleGrid

    Private ignFrame As MyFrameBox
    Private ignEnable As CheckBox
    ''' <summary>
    ''' Index 0 is starting RPM, 1 the ignition angle and 2 the number of revs; each box's Tag
    ''' equals its index, and ignTextLostFocus uses it to pick the setting.
    ''' </summary>
    Dim ignText(2) As MyTextBox
    Dim ignLabel(2) As Label
    Private ignFireOnToothEdgeEnable As CheckBox

    Private fuelFrame As MyFrameBox
    Private fuelEnable As CheckBox
    Private fuelText As MyTextBox
    Private fuelLabel As Label
    Private fuelSensorCombo As MyComboBox
    Private fuelSensorLabel As Label

    ''' <summary>
    ''' Seven frames and grids indexed by the GRID_ constants; each grid sits inside the frame with
    ''' the same index, and all frames sit inside fuelFrame.
    ''' </summary>
    Dim frame(6) As MyFrameBox
    Dim myGrid(6) As simpleGrid
    Dim primeFrame As MyFrameBox
    ''' <summary>
    ''' Radio 0 stands for priming on first RPM and radio 1 for priming at power up;
    ''' primeRadioCheckedChanged maps them to 0 and 1.
    ''' </summary>
    Dim primeRadio(1) As RadioButton
    Dim primeButton As Button

    ''' <summary>
    ''' Bounding box of the selected cells, filled by FindMaxMinSelectedRegion when an edit begins
    ''' or smoothing starts; myGridEndEdit and Smooth read it.
    ''' </summary>
    Private selectedRowMax As Integer
    Private selectedRowMin As Integer
    Private selectedColMax As Integer
    Private selectedColMin As Integer


    ''' <summary>
    ''' Auto-fill controls for the temperature axis: afText(0) is the maximum and afText(1) the
    ''' minimum.
    ''' </summary>
    Private afFrame As MyFrameBox
    Private afButton As Button
    Dim afLabel(1) As Label
    Dim afText(1) As MyTextBox

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        Me.Text = "Starting Compensation"

        ' Fixed slot of this form in frmGlobal.saveWindow.
        windowNumber = 76
        Me.DoubleBuffered = True


        ' No table has focus yet, so Smooth refuses to run until the user clicks a grid.
        gridWithFocus = GRID_NONE
        ' The axis colours paint the GRID_TIME and GRID_TEMP grids and the grid colours paint the
        ' other tables; setupEnable and myGridEndEdit both use them.
        axisBackColor = Color.SkyBlue
        axisForeColor = Color.Black
        gridBackColor = Color.Aquamarine
        gridForeColor = Color.Black
    End Sub
    ''' <summary>
    ''' Clears the selection of every grid except the one recorded in gridWithFocus, so only one
    ''' table ever shows a selection; with GRID_NONE every grid is cleared.
    ''' </summary>
    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        frmGlobal.windowWithFocus = windowNumber
        updateSelectedGrid(gridWithFocus)

    End Sub
    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        frmGlobal.windowWithFocus = 0
    End Sub
    ''' <summary>
    ''' The open flag is cleared only when the user closes the window, so a close for any other
    ''' reason leaves the window marked open in saveWindow. The window state is saved in every case.
    ''' When overrideDisposeFlag is set the close is cancelled and the form is only hidden, so its
    ''' controls survive for the next showing.
    ''' </summary>
    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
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
    ''' Order matters here. Setting Visible raises Load the first time, and setupForm runs there to
    ''' create the controls that setupFrame and loadData then fill. moveForm is called only after
    ''' setupFlag is cleared, because it does nothing while the flag is set.
    ''' </summary>
    Sub SetupWindow()
        Dim tmpPoint As Point

        frmGlobal.saveWindow(windowNumber).open = True

        'set up the position before showing the window
        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = frmGlobal.saveWindow(windowNumber).top
            Me.Left = frmGlobal.saveWindow(windowNumber).left
            If frmGlobal.ignitionOnlyFlag = True Then
                Me.ClientSize = New Point(280, 240)
            Else
                Me.ClientSize = New Point(920, 495)
            End If
        End If
        ' The saved state is applied after the normal bounds are set, so a maximised window still
        ' gets sensible bounds when it is restored.
        Me.WindowState = CType(frmGlobal.saveWindow(windowNumber).windowState, FormWindowState)

        Me.Visible = True

        setupFlag = True
        Call setupFrame()
        setupFlag = False
        Call moveForm()
        Call clearAllGrids()
    End Sub
    Sub SaveFormPosition()

        ' Called from ResizeEnd; saving in Normal state only keeps maximised or minimised bounds
        ' out of saveWindow.
        If Me.WindowState = FormWindowState.Normal Then 'only save when in normal state
            frmGlobal.saveWindow(windowNumber).top = Me.Top
            frmGlobal.saveWindow(windowNumber).left = Me.Left
            frmGlobal.saveWindow(windowNumber).width = Me.Width
            frmGlobal.saveWindow(windowNumber).height = Me.Height
        End If

    End Sub
    Private Sub frmStart_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' setupForm attaches handlers while it sets control properties, so the flag keeps any
        ' handler that fires from writing to the ECU.
        setupFlag = True
        Call setupForm()
        setupFlag = False

    End Sub
    ''' <summary>
    ''' Refreshes column 1 of dataGrid from frmGlobal.realTimeData. While the ECU is offline every
    ''' value cell is blanked. While starting compensation is disabled every value shows "--" and
    ''' the state row shows "Disabled".
    ''' </summary>
    Public Sub updateDisplay()
        Dim tmpValue As Single
        Dim tmpByte As Byte
        Dim i As Integer

        If frmGlobal.ecuOnline = True Then

            ' Priming is offered only while RPM is below 10, the same test that primebuttonClick
            ' makes before it sends the prime request.
            If frmGlobal.realTimeData.rpm.cal < 10 Then
                primeButton.Enabled = True
            Else
                primeButton.Enabled = False
            End If

            If frmGlobal.realTimeData.startingCompState = START_COMP_STATE_DISABLED Then
                For i = 0 To dataGrid.RowCount - 1
                    dataGrid(1, i).Value = "--"
                Next
                dataGrid(1, DATA_ROW_STATE).Value = "Disabled"
            Else

                ' Percentages arrive in tenths and the priming pulse in hundredths of a
                ' millisecond. For example, a raw after-start value of 125 shows as "12.5 %" and a
                ' priming value of 250 shows as "2.5 ms". Times are shown as they arrive, with one
                ' decimal.
                dataGrid(1, DATA_ROW_TEMP).Value = frmGlobal.EcuUnitsToTemperature(CShort(frmGlobal.realTimeData.startingCompTemp)).ToString("F0") & " " & frmGlobal.realTimeData.water.unit
                dataGrid(1, DATA_ROW_AFTER_START).Value = (frmGlobal.realTimeData.startingCompPercentAfterStart / 10).ToString("F1") & " %"
                dataGrid(1, DATA_ROW_BEFORE_START).Value = (frmGlobal.realTimeData.startingCompPercentBeforeStart / 10).ToString("F1") & " %"
                dataGrid(1, DATA_ROW_FUEL_COMP).Value = (frmGlobal.compFactors.startingFuelComp / 10).ToString("F1") & " %"
                dataGrid(1, DATA_ROW_CRANK_TIME).Value = frmGlobal.realTimeData.startingCompTime.ToString("F1") & " s"
                dataGrid(1, DATA_ROW_DECAY).Value = frmGlobal.realTimeData.startingCompDecayTime.ToString("F1") & " s"
                dataGrid(1, DATA_ROW_DELAY).Value = frmGlobal.realTimeData.startingCompDelayTime.ToString("F1") & " s"
                dataGrid(1, DATA_ROW_RPM).Value = frmGlobal.realTimeData.rpm.cal.ToString("F0")
                dataGrid(1, DATA_ROW_PRIMING).Value = (frmGlobal.realTimeData.startingCompPrimingPulse / 100).ToString("F1") & " ms"
                ' Maps the state code to text; any code not listed shows as "Unknown".
                Select Case frmGlobal.realTimeData.startingCompState
                    Case START_COMP_STATE_DISABLED
                        dataGrid(1, DATA_ROW_STATE).Value = "Disabled"
                    Case START_COMP_STATE_DONE
                        dataGrid(1, DATA_ROW_STATE).Value = "Done"
                    Case START_COMP_STATE_DECAY
                        dataGrid(1, DATA_ROW_STATE).Value = "Decay"
                    Case START_COMP_STATE_DELAY
                        dataGrid(1, DATA_ROW_STATE).Value = "Delay"
                    Case START_COMP_STATE_START
                        dataGrid(1, DATA_ROW_STATE).Value = "Start"
                    Case Else
                        dataGrid(1, DATA_ROW_STATE).Value = "Unknown"
                End Select
            End If
        Else
            For i = 0 To dataGrid.RowCount - 1
                dataGrid(1, i).Value = ""
            Next
        End If

    End Sub
    Sub updateUnits()
        ' Only the title of frame(2), the GRID_TEMP frame, changes: 0 selects Fahrenheit and any
        ' other value Celsius. The numbers themselves come from EcuUnitsToTemperature.
        If frmGlobal.engineData.systemTempType = 0 Then
            frame(2).Text = "Temperature (" & frmGlobal.myDegChar & "F)"
        Else
            frame(2).Text = "Temperature (" & frmGlobal.myDegChar & "C)"
        End If
    End Sub

    ''' <summary>
    ''' Lays out the form from the control sizes and does nothing while setupFlag is set. In
    ''' ignition-only mode the data grid and fuel frame are hidden and the ignition frame moves to
    ''' the top. The table frames are sized from their grids, which setupEnable sized earlier.
    ''' </summary>
    Private Sub moveForm()
        Dim s4 As Integer
        Dim s3 As Integer

        If Not (setupFlag) Then

            'draw the  frame
            Me.dataGrid.Location = New Point(10, 15)
            If (frmGlobal.ignitionOnlyFlag = True) Then
                Me.dataGrid.Visible = False
                Me.fuelFrame.Visible = False
                Me.ignFrame.Location = New Point(10, 15)
            Else
                Me.dataGrid.Visible = True
                Me.fuelFrame.Visible = True
                Me.ignFrame.Location = New Point(10, Me.dataGrid.Bottom + 10)
            End If
            Me.ignFrame.Size = New Point(Me.dataGrid.Width, 200)


            ' The cranking-time grid is narrowed to 150 before the frames are sized, so its frame
            ' comes out 170 wide.
            Me.myGrid(GRID_TIME).Width = 150

            For i = 0 To UBound(frame)
                ' Each frame is its grid plus 20 wide and 35 high. For example, an eight-column
                ' grid is 8 × 50 + 4 = 404 wide, so its frame is 424 wide.
                Me.frame(i).Size = New Point(Me.myGrid(i).Width + 20, Me.myGrid(i).Height + 35)
            Next i


            Me.fuelFrame.Location = New Point(Me.dataGrid.Right + 10, 10)
            ' The fuel frame fills the rest of the client area, keeping a 20-pixel margin.
            Me.fuelFrame.Width = Me.ClientSize.Width - Me.fuelFrame.Left - 20
            Me.fuelFrame.Height = Me.ClientSize.Height - 20
            s4 = 10
            ' s4 is the left column inside fuelFrame and s3 the right one. With a 170-wide time
            ' frame, s3 = 10 + 170 + 10 = 190, just clear of the 170-wide priming frame and sensor
            ' combo at x = 10.
            s3 = s4 + frame(GRID_TIME).Width + 10
            ' The tables stack down the right column in this order: priming, decay, delay,
            ' after-start, before-start, then temperature.
            Me.frame(GRID_PRIME).Location = New Point(s3, 10)
            Me.frame(GRID_DECAY).Location = New Point(s3, Me.frame(GRID_PRIME).Bottom + 10)
            Me.frame(GRID_DELAY).Location = New Point(s3, Me.frame(GRID_DECAY).Bottom + 10)
            Me.frame(GRID_AFTER).Location = New Point(s3, Me.frame(GRID_DELAY).Bottom + 10)
            Me.frame(GRID_BEFORE).Location = New Point(s3, Me.frame(GRID_AFTER).Bottom + 10)

            Me.frame(GRID_TEMP).Location = New Point(s3, Me.frame(GRID_BEFORE).Bottom + 10)
            ' The cranking-time grid sits level with the before-start grid, whose two rows pair
            ' with the two time values (loadData fills both from row 0 and row 1). The temperature
            ' grid below supplies the column axis.
            Me.frame(GRID_TIME).Location = New Point(s4, Me.frame(GRID_BEFORE).Top)
            ' The auto-fill box goes under the before-start grid on the left, beside the
            ' temperature grid it fills.
            Me.afFrame.Location = New Point(s4, Me.frame(GRID_BEFORE).Bottom + 10)
            'maybe autosize when labels are added or move it into another frame
            Me.afFrame.Size = New Point(Me.frame(GRID_TIME).Width, 70)

        End If
    End Sub
    ''' <summary>
    ''' Writes the caption column of dataGrid, sets the temperature unit title, and loads every
    ''' editable value.
    ''' </summary>
    Private Sub setupFrame()

        ' setup the resolution labels
        dataGrid(0, DATA_ROW_STATE).Value = "State"
        dataGrid(0, DATA_ROW_TEMP).Value = "Temperature"
        dataGrid(0, DATA_ROW_CRANK_TIME).Value = "Crank Time"
        dataGrid(0, DATA_ROW_DELAY).Value = "Delay Time"
        dataGrid(0, DATA_ROW_DECAY).Value = "Decay Time"
        dataGrid(0, DATA_ROW_BEFORE_START).Value = "Before Start Comp"
        dataGrid(0, DATA_ROW_AFTER_START).Value = "After Start Comp"
        dataGrid(0, DATA_ROW_FUEL_COMP).Value = "Fuel Comp"
        dataGrid(0, DATA_ROW_RPM).Value = "RPM"
        dataGrid(0, DATA_ROW_PRIMING).Value = "Priming Pulse"

        Call updateUnits()
        Call loadData()

    End Sub
    ''' <summary>
    ''' Copies engineData into the controls, converting from ECU units for display. It runs after
    ''' each write, so the grid shows the rounded stored value, and after a rejected axis edit, to
    ''' restore the old value. Handlers that fire while it sets controls compare the new value with
    ''' engineData and find it equal, so they send nothing.
    ''' </summary>
    Public Sub loadData()
        Dim index As Integer
        Dim tmpSingle As Single


        If frmGlobal.engineData.ignitionCompStartingEnable > 0 Then
            Me.ignEnable.Checked = True
        Else
            Me.ignEnable.Checked = False
        End If
        If frmGlobal.engineData.startingIgnitionFireOnToothEdgeFlag > 0 Then
            Me.ignFireOnToothEdgeEnable.Checked = True
        Else
            Me.ignFireOnToothEdgeEnable.Checked = False
        End If

        ' myFormat was set in setupForm; the text is built from myValue so the box shows the
        ' converted value in that format.
        With Me.ignText(0)
            .myValue = CSng(frmGlobal.engineData.startingIgnitionRpm)
            .Text = .myValue.ToString(.myFormat)
        End With
        With Me.ignText(1)
            .myValue = frmGlobal.EcuUnitsToAngle(frmGlobal.engineData.startingIgnitionAngle)
            .Text = .myValue.ToString(.myFormat)
        End With
        With Me.ignText(2)
            .myValue = CSng(frmGlobal.engineData.startingIgnitionCycles)
            .Text = .myValue.ToString(.myFormat)
        End With

        If frmGlobal.engineData.fuelCompStartingEnable > 0 Then
            Me.fuelEnable.Checked = True
        Else
            Me.fuelEnable.Checked = False
        End If


        ' The loop bound comes from the temperature array, and the same index addresses the other
        ' single-row arrays and the grid columns. Those arrays must be at least as long, and the
        ' eight-column grids hold at most eight entries.
        For index = 0 To UBound(frmGlobal.engineData.startingFuelTempArray)
            tmpSingle = frmGlobal.EcuUnitsToTemperature(frmGlobal.engineData.startingFuelTempArray(index))
            myGrid(GRID_TEMP).Item(index, 0).Value = tmpSingle.ToString("F1")
            tmpSingle = frmGlobal.EcuUnitsToPercent(frmGlobal.engineData.startingFuelAfterArray(index))
            myGrid(GRID_AFTER).Item(index, 0).Value = tmpSingle.ToString("F1")
            tmpSingle = frmGlobal.EcuUnitsToTime(CType(frmGlobal.engineData.startingFuelDecayArray(index), UInt16))
            myGrid(GRID_DECAY).Item(index, 0).Value = tmpSingle.ToString("F1")
            tmpSingle = frmGlobal.EcuUnitsToTime(CType(frmGlobal.engineData.startingFuelDelayArray(index), UInt16))
            myGrid(GRID_DELAY).Item(index, 0).Value = tmpSingle.ToString("F1")
            tmpSingle = frmGlobal.EcuUnitsToTime(frmGlobal.engineData.startingFuelPrimingPulseArray(index))
            myGrid(GRID_PRIME).Item(index, 0).Value = tmpSingle.ToString("F1")

            ' The before-start table is two-dimensional: the first index is the column and the
            ' second the row, 0 or 1.
            tmpSingle = frmGlobal.EcuUnitsToPercent(frmGlobal.engineData.startingFuelBeforeArray(index, 0))
            myGrid(GRID_BEFORE).Item(index, 0).Value = tmpSingle.ToString("F1")
            tmpSingle = frmGlobal.EcuUnitsToPercent(frmGlobal.engineData.startingFuelBeforeArray(index, 1))
            myGrid(GRID_BEFORE).Item(index, 1).Value = tmpSingle.ToString("F1")

        Next

        ' The cranking-time grid has one column and two rows, so its values go to (0, 0) and (0,
        ' 1).
        tmpSingle = frmGlobal.EcuUnitsToTime(frmGlobal.engineData.startingFuelTimeArray(0))
        myGrid(GRID_TIME).Item(0, 0).Value = tmpSingle.ToString("F1")
        tmpSingle = frmGlobal.EcuUnitsToTime(frmGlobal.engineData.startingFuelTimeArray(1))
        myGrid(GRID_TIME).Item(0, 1).Value = tmpSingle.ToString("F1")

        With Me.fuelText
            .myValue = CSng(frmGlobal.engineData.startingFuelRpm)
            .Text = .myValue.ToString(.myFormat)
        End With

        ' Entries below STARTING_TEMP_TYPE_USER_1 come from the fixed name list; later entries
        ' take analog channel names in order, so USER_1 shows channel 0 and USER_1 + 1 shows
        ' channel 1. The combo index therefore equals the stored sensor type, which the selection
        ' below and fuelSensorComboSelectedIndexChanged rely on.
        Dim j As Integer = 0
        Me.fuelSensorCombo.Items.Clear()
        For i = 0 To UBound(frmGlobal.startingTempTypeArray)
            If i < frmGlobal.STARTING_TEMP_TYPE_USER_1 Then
                Me.fuelSensorCombo.Items.Add(frmGlobal.startingTempTypeArray(i))
            Else
                Me.fuelSensorCombo.Items.Add(frmGlobal.engineData.analogChannelName(j).nameString)
                j += 1
            End If
        Next


        ' Only PRIMING_FUEL_TYPE_FIRST_RPM selects radio 0; any other stored value selects radio
        ' 1.
        If frmGlobal.engineData.startingFuelPrimingType = frmGlobal.PRIMING_FUEL_TYPE_FIRST_RPM Then
            Me.primeRadio(0).Checked = True 'first round and cycles
        Else
            Me.primeRadio(1).Checked = True
        End If

        ' The index is set after the items are rebuilt, because Items.Clear drops the previous
        ' selection.
        Me.fuelSensorCombo.SelectedIndex = CInt(frmGlobal.engineData.startingFuelTempType)

        ' The enable state of the ignition angle input follows the fuel-on-tooth-edge flag that
        ' was just loaded.
        Call updateEnables()


    End Sub
    Private Sub clearAllGrids()

    End Sub
    ''' <summary>
    ''' Builds every control once, attaches its handlers and places the controls that keep fixed
    ''' positions inside their frames; moveForm later positions the frames themselves.
    ''' </summary>
    Private Sub setupForm()
        Dim index As Integer
        dataGrid = New simpleGrid
        Me.Controls.Add(dataGrid)

        'create simple grid to display data
        With dataGrid
            .RowCount = 10
            .ColumnCount = 2
            .RowHeadersVisible = False
            .ColumnHeadersVisible = False
            .Visible = True
            .ScrollBars = ScrollBars.None
            .Enabled = False
        End With
        ' Sizes the data grid to fit its cells exactly: height = 10 × 24 + 4 = 244, and width =
        ' (150 + 1) + (100 + 1) = 252. That is why scroll bars can be turned off.
        Dim propertyHeight As Integer = 0
        Dim propertyWidth As Integer
        For i = 0 To dataGrid.RowCount - 1
            dataGrid.Rows(i).Height = 24
            propertyHeight += dataGrid.Rows(i).Height
        Next
        propertyHeight += 4
        dataGrid.Columns(0).Width = 150
        dataGrid.Columns(1).Width = 100

        propertyWidth = 0
        For i = 0 To dataGrid.ColumnCount - 1
            propertyWidth += dataGrid.Columns(i).Width + 1
        Next
        dataGrid.ClearSelection()

        dataGrid.Size = New System.Drawing.Point(propertyWidth, propertyHeight)

        Dim col As Integer
        Dim row As Integer
        For col = 0 To dataGrid.ColumnCount - 1
            For row = 0 To dataGrid.RowCount - 1
                dataGrid(col, row).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                dataGrid(col, row).Style.Format = "F0"
                dataGrid(col, row).Style.BackColor = Color.Blue
                dataGrid(col, row).Style.ForeColor = Color.White
                dataGrid(col, row).Style.Font = New System.Drawing.Font("Arial", frmGlobal.fontSize10, FontStyle.Regular)
                ' Selection colours equal the normal colours, so selecting a cell in this
                ' read-only grid shows no highlight.
                dataGrid(col, row).Style.SelectionBackColor = dataGrid(col, row).Style.BackColor
                dataGrid(col, row).Style.SelectionForeColor = dataGrid(col, row).Style.ForeColor
            Next
        Next

        Me.ignFrame = New MyFrameBox
        Me.Controls.Add(Me.ignFrame)
        Me.ignFrame.Text = "Ignition"

        Me.ignEnable = New CheckBox
        Me.ignFrame.Controls.Add(Me.ignEnable)
        Me.ignEnable.Text = "Enable"
        AddHandler Me.ignEnable.CheckedChanged, AddressOf ignEnableCheckChanged

        Me.ignFireOnToothEdgeEnable = New CheckBox
        Me.ignFrame.Controls.Add(Me.ignFireOnToothEdgeEnable)
        Me.ignFireOnToothEdgeEnable.Text = "Charge/Fire Coil at TDC Tooth"
        Me.ignFireOnToothEdgeEnable.AutoSize = True
        AddHandler Me.ignFireOnToothEdgeEnable.CheckedChanged, AddressOf ignFireOnToothEdgeEnableCheckChanged

        For index = 0 To UBound(ignText)
            Me.ignText(index) = New MyTextBox
            Me.ignFrame.Controls.Add(Me.ignText(index))
            With Me.ignText(index)
                .Tag = index
                .Width = 75
                .TextAlign = HorizontalAlignment.Center
                .Font = New System.Drawing.Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
                AddHandler .LostFocus, AddressOf ignTextLostFocus
            End With
            Me.ignLabel(index) = New Label
            Me.ignFrame.Controls.Add(Me.ignLabel(index))
            With Me.ignLabel(index)
                .AutoSize = True
                .Font = New System.Drawing.Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
            End With
        Next

        ' MyTextBox holds the format and the allowed range. The angle takes one decimal between
        ' -20 and 20; RPM and revs are whole numbers.
        Me.ignLabel(0).Text = "Starting RPM"
        With Me.ignText(0)
            .myFormat = "F0"
            .myMinValue = 0
            .myMaxValue = 30000
        End With
        Me.ignLabel(1).Text = "Ignition Angle (DBTDC)"
        With Me.ignText(1)
            .myFormat = "F1"
            .myMinValue = -20
            .myMaxValue = 20
        End With
        Me.ignLabel(2).Text = "Number of Revs"
        With Me.ignText(2)
            .myFormat = "F0"
            .myMinValue = 0
            .myMaxValue = 100
        End With

        Me.ignEnable.Location = New Point(10, 15)
        Me.ignFireOnToothEdgeEnable.Location = New Point(10, Me.ignEnable.Bottom + 10)
        Me.ignLabel(0).Location = New Point(10, Me.ignFireOnToothEdgeEnable.Bottom + 10)
        Me.ignLabel(1).Location = New Point(10, Me.ignLabel(0).Bottom + 15)
        Me.ignLabel(2).Location = New Point(10, Me.ignLabel(1).Bottom + 15)

        ' Text boxes are raised by LabelToTextBoxOffset so their text lines up with the label next
        ' to them.
        Me.ignText(0).Location = New Point(140, Me.ignLabel(0).Top - frmGlobal.LabelToTextBoxOffset)
        Me.ignText(1).Location = New Point(140, Me.ignLabel(1).Top - frmGlobal.LabelToTextBoxOffset)
        Me.ignText(2).Location = New Point(140, Me.ignLabel(2).Top - frmGlobal.LabelToTextBoxOffset)


        Me.fuelFrame = New MyFrameBox
        Me.Controls.Add(Me.fuelFrame)
        Me.fuelFrame.Text = "Fuel"

        Me.fuelEnable = New CheckBox
        Me.fuelFrame.Controls.Add(Me.fuelEnable)
        Me.fuelEnable.Text = "Enable"
        AddHandler Me.fuelEnable.CheckedChanged, AddressOf fuelEnableCheckChanged

        Me.fuelText = New MyTextBox
        Me.fuelFrame.Controls.Add(Me.fuelText)
        With Me.fuelText
            .Width = 50
            .TextAlign = HorizontalAlignment.Center
            .Font = New System.Drawing.Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
            AddHandler .LostFocus, AddressOf fuelTextLostFocus
        End With
        Me.fuelLabel = New Label
        Me.fuelFrame.Controls.Add(Me.fuelLabel)
        With Me.fuelLabel
            .AutoSize = True
            .Font = New System.Drawing.Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
        End With
        fuelLabel.Text = "Starting RPM"
        With Me.fuelText
            .myFormat = "F0"
            .myMinValue = 0
            .myMaxValue = 30000
        End With

        Me.fuelSensorLabel = New Label
        Me.fuelFrame.Controls.Add(Me.fuelSensorLabel)
        With Me.fuelSensorLabel
            .AutoSize = True
            .Font = New System.Drawing.Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
            .Text = "Temperature Sensor"
        End With


        Me.fuelSensorCombo = New MyComboBox
        Me.fuelFrame.Controls.Add(Me.fuelSensorCombo)
        With Me.fuelSensorCombo
            .Width = 170
            .MyFormatFlag = TextFormatFlags.HorizontalCenter
            .Tag = index
            .Items.Clear()
        End With
        AddHandler Me.fuelSensorCombo.SelectedIndexChanged, AddressOf fuelSensorComboSelectedIndexChanged


        Me.primeFrame = New MyFrameBox
        Me.fuelFrame.Controls.Add(Me.primeFrame)
        With Me.primeFrame
            .Text = "Priming Pulse Occurs:"
        End With

        For index = 0 To UBound(Me.primeRadio)
            Me.primeRadio(index) = New RadioButton
            Me.primeFrame.Controls.Add(Me.primeRadio(index))
            With primeRadio(index)
                .Tag = index
                .AutoSize = True
                AddHandler .CheckedChanged, AddressOf primeRadioCheckedChanged
            End With
        Next
        Me.primeRadio(0).Text = "on First RPM"
        Me.primeRadio(1).Text = "at Power Up"

        Me.primeButton = New Button
        Me.primeFrame.Controls.Add(Me.primeButton)
        With Me.primeButton
            .Text = "Now"
            .Width = 40
            AddHandler .Click, AddressOf primebuttonClick
        End With

        Me.fuelEnable.Location = New Point(10, 20)

        Me.primeFrame.Location = New Point(10, Me.fuelEnable.Bottom + 10)
        Me.primeFrame.Size = New Point(170, 70)

        Me.primeRadio(0).Location = New Point(10, 20)
        Me.primeRadio(1).Location = New Point(10, Me.primeRadio(0).Bottom + 1)

        ' Right-aligns the "Now" button at x = 160 inside the 170-wide priming frame.
        Me.primeButton.Location = New Point(160 - Me.primeButton.Width, 30)

        Me.fuelLabel.Location = New Point(10, Me.primeFrame.Bottom + 15)

        Me.fuelText.Location = New Point(Me.fuelLabel.Right + 10, Me.fuelLabel.Top - frmGlobal.LabelToTextBoxOffset)

        Me.fuelSensorLabel.Location = New Point(10, Me.fuelText.Bottom + 15)
        Me.fuelSensorCombo.Location = New Point(10, Me.fuelSensorLabel.Bottom + 5)


        ' Each table grid gets its GRID_ index as its Tag. The shared focus and edit handlers use
        ' that Tag to find the grid, its engineData array and its conversion.
        For index = 0 To UBound(Me.frame)
            Me.frame(index) = New MyFrameBox
            Me.fuelFrame.Controls.Add(Me.frame(index))
            Me.myGrid(index) = New simpleGrid
            Me.frame(index).Controls.Add(Me.myGrid(index))
            With Me.myGrid(index)
                .Tag = index
                .Location = New Point(10, 20)
                AddHandler .GotFocus, AddressOf myGridGotFocus
                AddHandler .CellBeginEdit, AddressOf myGridBeginEdit
                AddHandler .CellEndEdit, AddressOf myGridEndEdit
            End With
        Next index

        Me.frame(GRID_TIME).Text = "Cranking Time (s)"
        Me.frame(GRID_BEFORE).Text = "Before Start Compensation (%)"
        Me.frame(GRID_AFTER).Text = "After Start Compensation (%)"
        Me.frame(GRID_DELAY).Text = "After Start Delay (s)"
        Me.frame(GRID_DECAY).Text = "After Start Decay (s)"
        Me.frame(GRID_PRIME).Text = "Priming Pulse (ms)"

        ' Indices 2 to 6 are the temperature, after-start, delay, decay and priming tables, each
        ' one row of eight columns.
        For index = 2 To 6
            With Me.myGrid(index)
                .RowCount = 1
                .ColumnCount = 8
            End With
        Next

        With Me.myGrid(GRID_TIME)
            .RowCount = 2
            .ColumnCount = 1
        End With

        With Me.myGrid(GRID_BEFORE)
            .RowCount = 2
            .ColumnCount = 8
        End With

        ' setupEnable needs the row and column counts set above to size the grids. setupAutoFill
        ' creates afFrame, which moveForm positions later.
        Call setupEnable()
        Call setupAutoFill()
    End Sub
    ''' <summary>
    ''' Sets colours, column widths and size for each table grid. While fuel compensation is
    ''' enabled, the axis grids (time and temperature) get the axis colours and the others the grid
    ''' colours. While it is disabled, every grid turns black on DISABLE_COLOR.
    ''' fuelEnableCheckChanged calls this again so the colours follow the enable flag.
    ''' </summary>
    Private Sub setupEnable()
        Dim axisColor As System.Drawing.Color
        Dim gridColor As System.Drawing.Color
        Dim index As Integer
        Dim whichColumn As Integer
        Dim whichRow As Integer


        For index = 0 To UBound(myGrid)


            If frmGlobal.engineData.fuelCompStartingEnable > 0 Then

                ' gridColor holds the text colour and axisColor the cell background.
                If index = GRID_TIME Or index = GRID_TEMP Then
                    gridColor = axisForeColor
                    axisColor = axisBackColor
                Else
                    gridColor = gridForeColor
                    axisColor = gridBackColor
                End If
            Else
                gridColor = Color.Black
                axisColor = frmGlobal.DISABLE_COLOR
            End If

            With Me.myGrid(index)
                .ScrollBars = ScrollBars.None
                .Visible = True
                For whichColumn = 0 To .ColumnCount - 1
                    If index = GRID_TIME Then
                        .Columns(whichColumn).Width = 150
                    Else
                        .Columns(whichColumn).Width = 50
                    End If
                    For whichRow = 0 To .RowCount - 1

                        .Item(whichColumn, whichRow).Style.Alignment = DataGridViewContentAlignment.MiddleCenter


                        .Item(whichColumn, whichRow).Style.Format = "F1"
                        .Item(whichColumn, whichRow).Style.BackColor = axisColor
                        .Item(whichColumn, whichRow).Style.ForeColor = gridColor
                        .Item(whichColumn, whichRow).Style.Font = New System.Drawing.Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
                    Next
                Next
                ' Size is derived from the first row and column. For example, a two-row,
                ' eight-column grid with 50-wide columns is 404 wide, and the time grid is 150 + 4
                ' = 154 wide until moveForm sets it to 150.
                .Height = (.Rows(0).Height + 1) * .RowCount + 4
                .Width = (.Columns(0).Width) * .ColumnCount + 4
            End With

        Next
    End Sub

    Private Sub frmStart_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Resize fires when the bounds are set in SetupWindow, before setupFlag is cleared, so
        ' layout is skipped until the controls are ready.
        If (Not (setupFlag)) Then       ' if resizing during initial setup, don't mess with all the controls
            Call moveForm()
        End If
    End Sub

    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As EventArgs) Handles Me.ResizeEnd
        Call SaveFormPosition()
    End Sub
    ''' <summary>
    ''' Reads the edited ignition box and converts it to ECU units: RPM and revs are rounded to
    ''' UInt16 and the angle goes through AngleToEcuUnits. engineData is written and sent only when
    ''' the value changed. loadData then shows the value as stored, so a rounded entry is replaced
    ''' by its rounded form.
    ''' </summary>
    Private Sub ignTextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim whichBox As Integer
        Dim tmpSingle As Single
        Dim tmpUShort As UInt16
        Dim tmpShort As Int16
        Dim writeFlag As Boolean = False
        If Not (setupFlag) Then
            whichBox = CInt(CType(sender, TextBox).Tag)
            tmpSingle = CSng(ignText(whichBox).SingleValue)
            Select Case whichBox
                Case 0
                    tmpUShort = CUShort(tmpSingle)
                    If Not (frmGlobal.engineData.startingIgnitionRpm = tmpUShort) Then
                        frmGlobal.engineData.startingIgnitionRpm = tmpUShort
                        writeFlag = True
                    End If
                Case 1
                    tmpShort = frmGlobal.AngleToEcuUnits(tmpSingle)
                    If Not (frmGlobal.engineData.startingIgnitionAngle = tmpShort) Then
                        frmGlobal.engineData.startingIgnitionAngle = tmpShort
                        writeFlag = True
                    End If
                Case 2
                    tmpUShort = CUShort(tmpSingle)
                    If Not (frmGlobal.engineData.startingIgnitionCycles = tmpUShort) Then
                        frmGlobal.engineData.startingIgnitionCycles = tmpUShort
                        writeFlag = True
                    End If
                Case Else
                    MsgBox("unknown")
            End Select
        End If

        ' writeFlag stays False during setup and for unchanged values, so nothing is sent in those
        ' cases.
        If writeFlag = True Then
            frmEthernet.WriteStarting()
            Call loadData()
        End If

    End Sub
    ''' <summary>
    ''' Stores 1 or 0 and sends only on a change. When frmSetup is open, its ignition enables are
    ''' refreshed so both windows agree.
    ''' </summary>
    Private Sub ignEnableCheckChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not (setupFlag) Then
            Dim tmpByte As Byte
            If ignEnable.Checked = True Then
                tmpByte = 1
            Else
                tmpByte = 0
            End If
            If Not (tmpByte = frmGlobal.engineData.ignitionCompStartingEnable) Then
                frmGlobal.engineData.ignitionCompStartingEnable = tmpByte
                frmEthernet.WriteStarting()
            End If

            If frmSetup.Visible = True Then
                Call frmSetup.setupIgnitionEnables()
            End If
        End If
    End Sub
    Private Sub ignFireOnToothEdgeEnableCheckChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not (setupFlag) Then
            Dim tmpByte As Byte
            If ignFireOnToothEdgeEnable.Checked = True Then
                tmpByte = 1
            Else
                tmpByte = 0
            End If
            If Not (tmpByte = frmGlobal.engineData.startingIgnitionFireOnToothEdgeFlag) Then
                frmGlobal.engineData.startingIgnitionFireOnToothEdgeFlag = tmpByte
                frmEthernet.WriteStarting()
            End If
        End If
        ' Runs even during setup, because it reads the flag from engineData and not from the
        ' checkbox.
        Call updateEnables()
    End Sub
    ''' <summary>
    ''' The ignition angle box and its label are greyed out while the fire-on-tooth-edge flag is
    ''' nonzero. The flag must be stored in engineData before this is called.
    ''' </summary>
    Private Sub updateEnables()
        If (frmGlobal.engineData.startingIgnitionFireOnToothEdgeFlag > 0) Then
            ignLabel(1).Enabled = False
            ignText(1).Enabled = False
        Else
            ignLabel(1).Enabled = True
            ignText(1).Enabled = True
        End If
    End Sub
    ''' <summary>
    ''' After storing and sending the new flag, it refreshes frmSetup if that window is open and
    ''' recolours the tables through setupEnable to show the enabled or disabled state.
    ''' </summary>
    Private Sub fuelEnableCheckChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not (setupFlag) Then
            Dim tmpByte As Byte
            If fuelEnable.Checked = True Then
                tmpByte = 1
            Else
                tmpByte = 0
            End If
            If Not (tmpByte = frmGlobal.engineData.fuelCompStartingEnable) Then
                frmGlobal.engineData.fuelCompStartingEnable = tmpByte
                frmEthernet.WriteStarting()
            End If

            If frmSetup.Visible = True Then
                Call frmSetup.setupFuelEnables()
            End If
            Call setupEnable()
        End If
    End Sub
    ''' <summary>
    ''' Clears the selection in every table except gridNumber; passing GRID_NONE clears them all.
    ''' </summary>
    Private Sub updateSelectedGrid(ByVal gridNumber As Byte)
        'clear all other grids of their selection
        Dim i As Integer
        For i = 0 To UBound(myGrid)
            If Not (gridNumber = i) Then
                myGrid(i).ClearSelection()
            End If
        Next
    End Sub
    Private Sub myGridGotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim whichGrid As Object
        whichGrid = CType(sender, simpleGrid).Tag
        Call updateSelectedGrid(CByte(whichGrid))
        Me.gridWithFocus = CByte(whichGrid)
    End Sub
    ''' <summary>
    ''' Finds the smallest and largest row and column over all selected cells. For example, selected
    ''' cells at (row 0, column 2) and (row 1, column 5) give rows 0 to 1 and columns 2 to 5. With
    ''' nothing selected, the previous bounds are kept.
    ''' </summary>
    Private Sub FindMaxMinSelectedRegion(ByVal tmpGrid As simpleGrid)
        Dim index As Integer
        Dim tmpRow As Integer
        Dim tmpCol As Integer
        Dim coordinateCount As Integer
        coordinateCount = tmpGrid.GetCellCount(DataGridViewElementStates.Selected)
        If Not (coordinateCount = 0) Then
            selectedRowMax = tmpGrid.SelectedCells.Item(0).RowIndex
            selectedRowMin = tmpGrid.SelectedCells.Item(0).RowIndex
            selectedColMax = tmpGrid.SelectedCells.Item(0).ColumnIndex
            selectedColMin = tmpGrid.SelectedCells.Item(0).ColumnIndex
            If coordinateCount >= 2 Then
                For index = 1 To coordinateCount - 1
                    tmpRow = tmpGrid.SelectedCells.Item(index).RowIndex
                    tmpCol = tmpGrid.SelectedCells.Item(index).ColumnIndex

                    If selectedRowMax < tmpRow Then selectedRowMax = tmpRow
                    If selectedRowMin > tmpRow Then selectedRowMin = tmpRow

                    If selectedColMax < tmpCol Then selectedColMax = tmpCol
                    If selectedColMin > tmpCol Then selectedColMin = tmpCol

                Next
            End If
        End If
    End Sub
    ''' <summary>
    ''' Paints the edited cell white and records the selection before editing starts, so that
    ''' myGridEndEdit can fill the whole selected block with the new value.
    ''' </summary>
    Private Sub myGridBeginEdit(ByVal sender As Object, ByVal e As DataGridViewCellCancelEventArgs)
        Dim whichFrame As Object
        whichFrame = CType(sender, simpleGrid).Tag
        myGrid(CInt(whichFrame))(e.ColumnIndex, e.RowIndex).Style.BackColor = Color.White
        Call FindMaxMinSelectedRegion(myGrid(CInt(whichFrame)))
    End Sub
    ''' <summary>
    ''' Restores the cell colours, then parses the entered text. If parsing fails, the cell's stored
    ''' value is used instead and the region shrinks to that one cell, so bad input only restores
    ''' that cell. Otherwise every cell in the recorded block receives the new value through
    ''' adjustArray with axis checks on, and the changes are sent once at the end.
    ''' </summary>
    Private Sub myGridEndEdit(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
        Dim newFloat As Single

        Dim whichFrame As Object
        whichFrame = CType(sender, simpleGrid).Tag
        With Me.myGrid(CInt(whichFrame))
            If whichFrame = GRID_TIME Or whichFrame = GRID_TEMP Then
                .Item(e.ColumnIndex, e.RowIndex).Style.BackColor = Me.axisBackColor
                .Item(e.ColumnIndex, e.RowIndex).Style.ForeColor = Me.axisForeColor
            Else
                .Item(e.ColumnIndex, e.RowIndex).Style.BackColor = Me.gridBackColor
                .Item(e.ColumnIndex, e.RowIndex).Style.ForeColor = Me.gridForeColor
            End If

            Select Case whichFrame
                Case GRID_DELAY
                    Try
                        newFloat = CSng(.Item(e.ColumnIndex, e.RowIndex).Value)
                    Catch
                        ' The delay, decay, after-start, temperature and priming arrays are one
                        ' row, so the column alone finds the stored value; the time array uses the
                        ' row and the before-start array uses both.
                        newFloat = frmGlobal.EcuUnitsToTime(CType(frmGlobal.engineData.startingFuelDelayArray(e.ColumnIndex), UInt16))
                        selectedRowMin = e.RowIndex : selectedRowMax = e.RowIndex : selectedColMin = e.ColumnIndex : selectedColMax = e.ColumnIndex
                    End Try
                Case GRID_DECAY
                    Try
                        newFloat = CSng(.Item(e.ColumnIndex, e.RowIndex).Value)
                    Catch
                        newFloat = frmGlobal.EcuUnitsToTime(CType(frmGlobal.engineData.startingFuelDecayArray(e.ColumnIndex), UInt16))
                        selectedRowMin = e.RowIndex : selectedRowMax = e.RowIndex : selectedColMin = e.ColumnIndex : selectedColMax = e.ColumnIndex
                    End Try
                Case GRID_AFTER
                    Try
                        newFloat = CSng(CType(.Item(CInt(e.ColumnIndex), e.RowIndex).Value, Single))
                    Catch
                        newFloat = frmGlobal.EcuUnitsToPercent(frmGlobal.engineData.startingFuelAfterArray(e.ColumnIndex))
                        selectedRowMin = e.RowIndex : selectedRowMax = e.RowIndex : selectedColMin = e.ColumnIndex : selectedColMax = e.ColumnIndex
                    End Try
                Case GRID_BEFORE
                    Try
                        newFloat = CSng(.Item(e.ColumnIndex, e.RowIndex).Value)
                    Catch
                        newFloat = frmGlobal.EcuUnitsToPercent(frmGlobal.engineData.startingFuelBeforeArray(e.ColumnIndex, e.RowIndex))
                        selectedRowMin = e.RowIndex : selectedRowMax = e.RowIndex : selectedColMin = e.ColumnIndex : selectedColMax = e.ColumnIndex
                    End Try
                Case GRID_TEMP
                    Try
                        newFloat = CSng(.Item(e.ColumnIndex, e.RowIndex).Value)
                    Catch e1 As Exception
                        newFloat = frmGlobal.EcuUnitsToTemperature(frmGlobal.engineData.startingFuelTempArray(e.ColumnIndex))
                        selectedRowMin = e.RowIndex : selectedRowMax = e.RowIndex : selectedColMin = e.ColumnIndex : selectedColMax = e.ColumnIndex
                    End Try
                Case GRID_TIME
                    Try
                        newFloat = CSng(.Item(e.ColumnIndex, e.RowIndex).Value)
                    Catch
                        newFloat = frmGlobal.EcuUnitsToTime(frmGlobal.engineData.startingFuelTimeArray(e.RowIndex))
                        selectedRowMin = e.RowIndex : selectedRowMax = e.RowIndex : selectedColMin = e.ColumnIndex : selectedColMax = e.ColumnIndex
                    End Try
                Case GRID_PRIME
                    Try
                        newFloat = CSng(.Item(e.ColumnIndex, e.RowIndex).Value)
                    Catch
                        newFloat = frmGlobal.EcuUnitsToTime(frmGlobal.engineData.startingFuelPrimingPulseArray(e.ColumnIndex))
                        selectedRowMin = e.RowIndex : selectedRowMax = e.RowIndex : selectedColMin = e.ColumnIndex : selectedColMax = e.ColumnIndex
                    End Try
                Case Else
                    MsgBox("unknown")
            End Select
        End With
        Dim col As Integer
        Dim row As Integer
        ' For example, selecting three after-start cells and typing 12 stores 12 % in all three.
        For row = selectedRowMin To selectedRowMax
            For col = selectedColMin To selectedColMax
                Call adjustArray(newFloat, CInt(col), CInt(row), CInt(whichFrame), True)
            Next
        Next
        frmEthernet.WriteStarting()
    End Sub
    ''' <summary>
    ''' Converts one display value to ECU units for the chosen table, limits it, stores it in
    ''' engineData and writes the value converted back into the grid, so the cell shows what the ECU
    ''' will hold. checkForIncreasingFlag turns on the axis order checks for the time and
    ''' temperature tables.
    ''' </summary>
    Private Sub adjustArray(ByVal newValue As Single, ByVal col As Integer, ByVal row As Integer, ByVal index As Integer, Optional ByVal checkForIncreasingFlag As Boolean = False)
        Dim newUShort As UInt16
        Dim newShort As Int16
        Dim skipInc As Boolean

        Select Case index
            Case GRID_DECAY
                ' Delay and decay are capped at 25 s before conversion.
                If newValue > 25 Then newValue = 25
                newShort = frmGlobal.TimeToEcuUnits(newValue)
                frmGlobal.engineData.startingFuelDecayArray(col) = newShort
                myGrid(index)(col, row).Value = frmGlobal.EcuUnitsToTime(CType(newShort, UInt16)).ToString("F1")
            Case GRID_DELAY
                If newValue > 25 Then newValue = 25
                newShort = frmGlobal.TimeToEcuUnits(newValue)
                frmGlobal.engineData.startingFuelDelayArray(col) = newShort
                myGrid(index)(col, row).Value = frmGlobal.EcuUnitsToTime(CType(newShort, UInt16)).ToString("F1")
            ' The time value is stored only when checkForIncreasingFlag is set and the order stays
            ' strictly decreasing: row 0 must be above row 1, and row 1 below row 0. For example,
            ' with row 1 at 2.0 s, entering 5.0 in row 0 is kept, while 1.0 or 2.0 shows the
            ' message and loadData restores the grid.
            Case GRID_TIME
                newUShort = frmGlobal.TimeToEcuUnits(newValue)
                If checkForIncreasingFlag = True Then
                    skipInc = False
                    Select Case row
                        Case 0
                            If newUShort > frmGlobal.engineData.startingFuelTimeArray(1) Then
                                skipInc = True
                            End If
                        Case 1
                            If newUShort < frmGlobal.engineData.startingFuelTimeArray(0) Then
                                skipInc = True
                            End If
                    End Select
                End If
                If skipInc = True Then
                    frmGlobal.engineData.startingFuelTimeArray(row) = newUShort
                    myGrid(index)(col, row).Value = frmGlobal.EcuUnitsToTime(CType(newUShort, UInt16)).ToString("F1")
                Else
                    frmMain.myMsgBox("Time axis must be decreasing", myMsgBoxType.Ok)
                    Call loadData()
                End If
            ' Temperatures must increase strictly across the columns. Column 0 must be below
            ' column 1, column 7 above column 6, and any other column between its neighbours.
            ' Equal values are rejected. Without the flag the value is stored unchecked, which
            ' auto-fill and smoothing use.
            Case GRID_TEMP
                newShort = frmGlobal.TemperatureToEcuUnits(newValue)
                If checkForIncreasingFlag = True Then
                    skipInc = False
                    Select Case col
                        Case 0
                            If newShort < frmGlobal.engineData.startingFuelTempArray(col + 1) Then
                                skipInc = True
                            End If
                        Case 7
                            If newShort > frmGlobal.engineData.startingFuelTempArray(col - 1) Then
                                skipInc = True
                            End If
                        Case Else
                            If newShort < frmGlobal.engineData.startingFuelTempArray(col + 1) And newShort > frmGlobal.engineData.startingFuelTempArray(col - 1) Then
                                skipInc = True
                            End If
                    End Select
                Else
                    skipInc = True
                End If
                If skipInc = True Then
                    frmGlobal.engineData.startingFuelTempArray(col) = newShort
                    myGrid(index)(col, row).Value = frmGlobal.EcuUnitsToTemperature(newShort).ToString("F1")
                Else
                    frmMain.myMsgBox("Temp axis must be increasing", myMsgBoxType.Ok)
                    Call loadData()
                End If
            ' The percentage is stored as Int16 and redisplayed from the stored units, so the grid
            ' shows the rounding.
            Case GRID_AFTER
                newUShort = frmGlobal.PercentToEcuUnits(newValue)
                frmGlobal.engineData.startingFuelAfterArray(col) = CType(newUShort, Int16)
                myGrid(index)(col, row).Value = frmGlobal.EcuUnitsToPercent(CType(newUShort, Int16)).ToString("F1")
            Case GRID_BEFORE
                newUShort = frmGlobal.PercentToEcuUnits(newValue)
                frmGlobal.engineData.startingFuelBeforeArray(col, row) = CType(newUShort, Int16)
                myGrid(index)(col, row).Value = frmGlobal.EcuUnitsToPercent(CType(newUShort, Int16)).ToString("F1")
            Case GRID_PRIME
                newUShort = frmGlobal.TimeToEcuUnits(newValue)
                ' The priming cap is applied in ECU units after conversion, unlike delay and
                ' decay, which are capped in seconds.
                If newUShort > 20000 Then
                    newUShort = 20000
                End If
                frmGlobal.engineData.startingFuelPrimingPulseArray(col) = newUShort
                myGrid(index)(col, row).Value = frmGlobal.EcuUnitsToTime(newUShort).ToString("F1")
            Case Else
                MsgBox("unknown")
        End Select

    End Sub
    ''' <summary>
    ''' The selected index is stored as the sensor type and sent only when it changes; this relies
    ''' on the item order built in loadData.
    ''' </summary>
    Private Sub fuelSensorComboSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not (setupFlag) Then
            Dim tmpByte As Byte
            tmpByte = CByte(fuelSensorCombo.SelectedIndex)
            If Not (frmGlobal.engineData.startingFuelTempType = tmpByte) Then
                frmGlobal.engineData.startingFuelTempType = tmpByte
                frmEthernet.WriteStarting()
            End If
        End If

    End Sub
    ''' <summary>
    ''' Same pattern as the ignition boxes: the value is rounded to UInt16, stored and sent only on
    ''' a change, and then shown again as stored.
    ''' </summary>
    Private Sub fuelTextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim whichBox As Int32
        Dim tmpSingle As Single
        Dim tmpUShort As UInt16
        Dim writeFlag As Boolean = False
        If Not (setupFlag) Then
            whichBox = CInt(CType(sender, TextBox).Tag)
            tmpSingle = CSng(fuelText.SingleValue)
            tmpUShort = CUShort(tmpSingle)
            If Not (frmGlobal.engineData.startingFuelRpm = tmpUShort) Then
                frmGlobal.engineData.startingFuelRpm = tmpUShort  ' RPM
                writeFlag = True
            End If
        End If
        If writeFlag = True Then


            frmEthernet.WriteStarting()
            Call loadData()
        End If

    End Sub

    Private Sub menuSmooth_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuSmooth.Click
        Call Smooth()
    End Sub
    ''' <summary>
    ''' Interpolates linearly down one column between its end cells. For example, values 10 at
    ''' rowMin and 20 at rowMax with a span of 2 become 10, 15 and 20. Values are read from the grid
    ''' text and written through adjustArray without the axis checks, into the grid named by
    ''' gridWithFocus. The grid passed in must therefore be that same grid.
    ''' </summary>
    Private Sub SmoothCol(ByVal col As Integer, ByVal rowMin As Integer, ByVal rowMax As Integer, ByVal myGrid As simpleGrid)
        Dim index As Integer
        Dim tmpSingle As Single
        Dim rowDiff As Single
        Dim newSingle As Single
        Dim span As Integer

        span = rowMax - rowMin
        If Not (span = 0) Then

            tmpSingle = CSng(myGrid.Item(CInt(col), rowMax).Value)
            newSingle = CSng(myGrid.Item(CInt(col), rowMin).Value)
            rowDiff = (tmpSingle - newSingle) / span
            For index = rowMin To rowMax
                tmpSingle = newSingle + rowDiff * (index - rowMin)

                Call adjustArray(tmpSingle, col, index, gridWithFocus, False)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Interpolates linearly across one row between its end cells. For example, 0 at column 0 and
    ''' 14 at column 7 give steps of 2. A single-cell span does nothing.
    ''' </summary>
    Private Sub SmoothRow(ByVal row As Integer, ByVal colMin As Integer, ByVal colMax As Integer, ByVal myGrid As simpleGrid)
        Dim index As Integer
        Dim tmpSingle As Single
        Dim colDiff As Single
        Dim newSingle As Single
        Dim span As Integer

        span = colMax - colMin
        If Not (span = 0) Then
            tmpSingle = CSng(myGrid.Item(colMax, CInt(row)).Value)
            newSingle = CSng(myGrid.Item(colMin, CInt(row)).Value)
            colDiff = (tmpSingle - newSingle) / span
            For index = colMin To colMax
                tmpSingle = newSingle + colDiff * (index - colMin)

                Call adjustArray(tmpSingle, index, row, gridWithFocus, False)
            Next
        End If


    End Sub
    ''' <summary>
    ''' Smooths the selected block of the focused table. The two-row before-start table can smooth a
    ''' row, a column, or both edge rows followed by the columns. Every other table is smoothed
    ''' along row 0 between the outer selected columns. With no grid focused it only shows a
    ''' message; otherwise the result is sent and reloaded.
    ''' </summary>
    Public Sub Smooth()
        Dim writeToEcu As Boolean = True
        Dim i As Integer
        Select Case gridWithFocus
            Case GRID_NONE
                writeToEcu = False
                MsgBox("No grid")
            Case GRID_BEFORE
                Call FindMaxMinSelectedRegion(myGrid(gridWithFocus))
                If selectedRowMax = selectedRowMin Then
                    Call SmoothRow(CInt(selectedRowMax), CInt(selectedColMin), CInt(selectedColMax), myGrid(gridWithFocus))
                ElseIf selectedColMax = selectedColMin Then
                    Call SmoothCol(CInt(selectedColMax), CInt(selectedRowMin), CInt(selectedRowMax), myGrid(gridWithFocus))
                Else
                    Call SmoothRow(CInt(selectedRowMin), CInt(selectedColMin), CInt(selectedColMax), myGrid(gridWithFocus))
                    Call SmoothRow(CInt(selectedRowMax), CInt(selectedColMin), CInt(selectedColMax), myGrid(gridWithFocus))
                    ' With only two rows, both rows are already edges, so the columns are smoothed
                    ' only when rows lie between them.
                    If selectedRowMin + 1 < selectedRowMax Then
                        'smoothCols when there are rows in the middle to smooth
                        For i = selectedColMin To selectedColMax
                            Call SmoothCol(i, CInt(selectedRowMin), CInt(selectedRowMax), myGrid(gridWithFocus))
                        Next
                    End If
                End If
            Case Else

                Call FindMaxMinSelectedRegion(myGrid(gridWithFocus))
                Call SmoothRow(0, CInt(selectedColMin), CInt(selectedColMax), myGrid(gridWithFocus))
        End Select
        If writeToEcu = True Then
            frmEthernet.WriteStarting()
            Call loadData()
        End If

    End Sub
    ''' <summary>
    ''' Builds the temperature auto-fill box with default maximum 180.0 and minimum 40.0. Each box
    ''' accepts -1000 to 1000.
    ''' </summary>
    Private Sub setupAutoFill()
        Me.afFrame = New MyFrameBox
        Me.afFrame.Text = "Auto Fill Temperature"

        Me.fuelFrame.Controls.Add(Me.afFrame)

        Me.afButton = New Button
        Me.afFrame.Controls.Add(Me.afButton)
        With Me.afButton
            .AutoSize = True
            .Font = New System.Drawing.Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
            AddHandler .Click, AddressOf afbuttonClick
        End With

        For index = 0 To 1


            Me.afText(index) = New MyTextBox
            Me.afFrame.Controls.Add(Me.afText(index))
            With Me.afText(index)
                .Font = New System.Drawing.Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
                .TextAlign = HorizontalAlignment.Center
                .myMaxValue = 1000
                .myMinValue = -1000
            End With


            Me.afLabel(index) = New Label
            Me.afFrame.Controls.Add(Me.afLabel(index))
            With Me.afLabel(index)
                .AutoSize = True
                .Font = New System.Drawing.Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
            End With
        Next
        Me.afLabel(0).Text = "Max"
        Me.afLabel(1).Text = "Min"

        Me.afButton.Text = "Go"
        Me.afButton.Width = 40

        Me.afText(0).Width = 50
        Me.afText(1).Width = 50
        Me.afText(0).Text = "180.0"
        Me.afText(1).Text = "40.0"
        Me.afLabel(0).Location = New Point(10, 20)
        Me.afLabel(1).Location = New Point(10, 45)
        Me.afText(0).Location = New Point(50, 20 - frmGlobal.LabelToTextBoxOffset)
        Me.afText(1).Location = New Point(50, 45 - frmGlobal.LabelToTextBoxOffset)
        Me.afButton.Location = New Point(110, 25)

    End Sub
    ''' <summary>
    ''' Fills the eight temperature columns evenly from minimum to maximum with a step of (max -
    ''' min) / 7. For example, 40 to 180 gives 40, 60, 80 and so on up to 180. The axis check is
    ''' off, but the values rise by construction. When min is not below max, nothing changes.
    ''' </summary>
    Private Sub afbuttonClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim index As Integer
        index = CInt(CType(sender, Button).Tag)
        Dim i As Integer
        Dim newSingle As Single
        Dim colDiff As Single
        Dim tmpSingle2 As Single
        Dim tmpSingle3 As Single
        Dim arraySpan As Integer
        tmpSingle2 = CSng(afText(1).SingleValue)
        tmpSingle3 = CSng(afText(0).SingleValue)

        If tmpSingle2 < tmpSingle3 Then
            arraySpan = 7
            newSingle = tmpSingle3
            colDiff = (newSingle - tmpSingle2) / arraySpan
            For i = 0 To 7
                newSingle = tmpSingle2 + colDiff * i
                Call adjustArray(newSingle, i, 0, GRID_TEMP, False)
            Next
            frmEthernet.WriteStarting()
        Else
            frmMain.myMsgBox("min must be less than max", myMsgBoxType.Ok)
        End If

    End Sub

    ''' <summary>
    ''' Radio 0 maps to 0 and radio 1 to 1. The bool guard skips the event fired while neither radio
    ''' is checked during a switch. The value is sent only when it differs from engineData, so when
    ''' loadData sets the radios to match a stored 0 or 1, nothing is sent.
    ''' </summary>
    Private Sub primeRadioCheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim bool As Boolean = False
        Dim tmpByte As Byte

        If primeRadio(0).Checked = True Then
            tmpByte = 0
            bool = True
        End If
        If primeRadio(1).Checked = True Then
            tmpByte = 1
            bool = True
        End If
        If bool = True Then
            If Not (frmGlobal.engineData.startingFuelPrimingType = tmpByte) Then
                frmGlobal.engineData.startingFuelPrimingType = tmpByte
                frmEthernet.WriteStarting()
                Debug.Print("write startingFuelPrimingType " & frmGlobal.engineData.startingFuelPrimingType)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Repeats the RPM check made when the button is enabled, so priming is requested only while
    ''' the engine reads below 10 RPM.
    ''' </summary>
    Private Sub primebuttonClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If frmGlobal.realTimeData.rpm.cal < 10 Then
            frmEthernet.primeEngine()
        End If

    End Sub

End Class
