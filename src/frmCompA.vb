''' <summary>
''' Edits one of four compensation tables, picked by the constructor's type value: a 4-row by
''' 8-column factor table in engineData.comp(myIndex). Rows are indexed by a load axis of 4 entries
''' and columns by a temperature axis of 8 entries. SetupWindow builds the controls once (setupFlag)
''' and on later calls only refreshes titles and text. Every edit, smooth or auto fill first
''' converts display values to ECU units in engineData and then calls frmEthernet.WriteCompA with
''' myIndex. updateDataGridValues fills a live status panel and then calls compALookup, which marks
''' the four table cells around the current temperature and load and places a cursor cross that
''' Grid_Paint draws.
''' </summary>
Public Class frmCompA
    ''' <summary>
    ''' Key into the shared saveWindow array and the value written to windowWithFocus; set only for
    ''' type values 0 to 3.
    ''' </summary>
    Private windowNumber As Integer
    Private setupFlag As Boolean
    ''' <summary>
    ''' Type value 0 to 3 from the constructor; 0 and 1 are shown as percent, 2 and 3 as angle, and
    ''' it also indexes engineData.comp.
    ''' </summary>
    Private myIndex As Integer

    'Compensation Factor Array
    Private frame(2) As MyFrameBox
    ''' <summary>
    ''' Main factor table, 8 columns by 4 rows; cells are addressed grid(column, row), while
    ''' engineData's array is (row, column).
    ''' </summary>
    WithEvents grid As MyOtherDataGridView
    ''' <summary>
    ''' Load axis: one column of 4 rows, row r showing loadArray(r).
    ''' </summary>
    WithEvents loadGrid As MyOtherDataGridView
    ''' <summary>
    ''' Temperature axis: one row of 8 columns, column c showing tempArray(c).
    ''' </summary>
    WithEvents tempGrid As MyOtherDataGridView
    Private compEnable As CheckBox

    ''' <summary>
    ''' Bounding box of the last selection, filled by the FindMaxMinSelectedRegion routines and read
    ''' by the edit and smooth code; it is shared by all three grids.
    ''' </summary>
    Private selectedRowMax, selectedRowMin, selectedColMax, selectedColMin As Integer
    ''' <summary>
    ''' Which grid last got focus (NO_GRID, MAIN_GRID, LOAD_GRID or TEMP_GRID); the Smooth commands
    ''' use it to choose what to work on.
    ''' </summary>
    Private gridWithFocus As Byte
    Private Const NO_GRID As Integer = 0
    Private Const MAIN_GRID As Integer = 1
    Private Const LOAD_GRID As Integer = 2
    Private Const TEMP_GRID As Integer = 3

    ''' <summary>
    ''' Row numbers of the status panel (dataGrid); column 0 holds the label and column 1 the live
    ''' value.
    ''' </summary>
    Private Const DATA_ROW_STATE As Integer = 0
    Private Const DATA_ROW_FACTOR As Integer = 1
    Private Const DATA_ROW_TEMP As Integer = 2
    Private Const DATA_ROW_LOAD As Integer = 3
    ''' <summary>
    ''' Read-only status panel showing state, live factor, temperature and load.
    ''' </summary>
    Private dataGrid As simpleGrid
    Private tempFormat, loadFormat, gridFormat As String
    Private axisBackColor As Color
    Private myColor As Color

    ''' <summary>
    ''' Values for the flag argument of adjustCompXYArray: True selects the temperature axis and
    ''' False the load axis.
    ''' </summary>
    Private Const TEMP_FLAG As Boolean = True
    Private Const LOAD_FLAG As Boolean = False

    'auto fill frame
    Private afFrame As MyFrameBox
    ''' <summary>
    ''' Auto fill controls; index 0 is Max and index 1 is Min, and each button's Tag holds its
    ''' index.
    ''' </summary>
    Private afButton(2) As Button
    Private afLabel(2) As Label
    Private afText(2) As MyTextBox

    'lookup variables
    Private lookupX1, lookupX2, lookupY1, lookupY2 As Byte
    ''' <summary>
    ''' Live temperature and load in the same units as the axis arrays, set in compALookup and read
    ''' by updateCursorDot.
    ''' </summary>
    Private loadValue, tempValue, xValue, yValue As Single
    ''' <summary>
    ''' Pixel position of the cursor cross in grid coordinates; -10 puts it outside the drawn area.
    ''' </summary>
    Private cursorDotX, cursorDotY As Single
    Private PenB2 As New Pen(Color.Blue, 2)

    ''' <summary>
    ''' True when the compensation picked by myIndex is enabled in engineData; refreshed by
    ''' updateDataGridValues and checked before highlighting or drawing the cross.
    ''' </summary>
    Private myEnable As Boolean

    ''' <summary>
    ''' Sets only the title, help string and window number; the controls are built later by
    ''' SetupWindow because setupFlag stays True.
    ''' </summary>
    Public Sub New(ByVal typeFlag As Byte)
        InitializeComponent()
        myIndex = typeFlag

        ' A value outside 0 to 3 gets only a title and leaves windowNumber at 0.
        Select Case typeFlag

            Case 0 'Fuel Air
                windowNumber = 46
                Text = "Air Temp Compensation - Fuel (F: Air)"
                frmMain.myHelp.SetHelpString(Me, CStr(5001))

            Case 1 'Fuel Water
                windowNumber = 47
                Text = "Coolant Temp Compensation - Fuel (F: Coolant)"
                frmMain.myHelp.SetHelpString(Me, CStr(5002))


            Case 2 'Ignition Air
                windowNumber = 48
                Text = "Air Temp Compensation - Ignition (I: Air)"
                frmMain.myHelp.SetHelpString(Me, CStr(5003))

            Case 3 'Ignition Water
                windowNumber = 49
                Text = "Coolant Temp Compensation - Ignition (I: Coolant)"
                frmMain.myHelp.SetHelpString(Me, CStr(5004))

            Case Else
                Text = "Unknow Comp Grid"

        End Select

        ' Tells SetupWindow to build the controls on its first call.
        setupFlag = True

    End Sub

    ''' <summary>
    ''' Chooses the cell and form colours from myIndex; cases 0 and 1 use the fuel colours and 2 and
    ''' 3 the ignition colours.
    ''' </summary>
    Public Sub setupColors()

        Select Case myIndex

            Case 0

                myColor = FuelArrayMarkerColor(0)
                BackColor = FuelFormsBackGroundColor

            Case 1
                myColor = FuelArrayMarkerColor(0)
                BackColor = FuelFormsBackGroundColor

            Case 2

                myColor = IgnitionArrayMarkerColor(0)
                BackColor = IgnitionFormsBackGroundColor

            Case 3
                myColor = IgnitionArrayMarkerColor(0)
                BackColor = IgnitionFormsBackGroundColor

            Case Else
                myColor = Color.Aquamarine
                BackColor = SystemColors.Control

        End Select

        ' Background used for both axis grids by resetColor and enableGrid.
        axisBackColor = Color.SkyBlue

    End Sub

    ''' <summary>
    ''' Records this window in the shared windowWithFocus and clears the focused grid, so a Smooth
    ''' command shows "No grid" until one of the grids gets focus again.
    ''' </summary>
    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated

        Select Case myIndex

            Case 0
                windowWithFocus = windowNumber
            Case 1
                windowWithFocus = windowNumber
            Case 2
                windowWithFocus = windowNumber
            Case 3
                windowWithFocus = windowNumber
            Case Else
                MsgBox("unknown Case")
        End Select

        ' Same value as NO_GRID.
        gridWithFocus = 0
    End Sub

    ''' <summary>
    ''' Clears the shared focus marker whenever this form loses activation.
    ''' </summary>
    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        windowWithFocus = 0
    End Sub

    ''' <summary>
    ''' Only a close by the user marks the window as closed in saveWindow; the window state is saved
    ''' for every close reason.
    ''' </summary>
    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        If e.CloseReason = CloseReason.UserClosing Then
            saveWindow(windowNumber).open = False
        End If
        saveWindow(windowNumber).windowState = WindowState
        ' When overrideDisposeFlag is set, the close is cancelled and the form is hidden, so the
        ' instance and its built controls survive; setupFlag stays False and the next SetupWindow
        ' takes the refresh path.
        If overrideDisposeFlag Then
            e.Cancel = True
            Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Entry point for showing the form: restores the saved position and state, applies colours,
    ''' then builds or refreshes the controls.
    ''' </summary>
    Public Sub SetupWindow()
        saveWindow(windowNumber).open = True

        ' Position and the fixed client size are applied only while the form is in the Normal
        ' state, before the saved state (which may be minimized or maximized) is restored.
        If WindowState = FormWindowState.Normal Then
            Top = saveWindow(windowNumber).top
            Left = saveWindow(windowNumber).left

            ClientSize = New Point(810, 220) 'fixed size
        End If
        WindowState = saveWindow(windowNumber).windowState

        Visible = True

        setupColors()

        ' First call: build the controls inside Suspend/ResumeLayout. setupFlag is cleared before
        ' UpdateText so that compEnableCheckChanged, fired when setupEnables sets the box, runs
        ' its compare-and-write logic.
        If setupFlag Then
            SuspendLayout()
            SetupFrame()
            setupFlag = False
            UpdateText()
            ResumeLayout()

        Else
            updateFrame()
            UpdateText()
        End If

        Me.Visible = True

    End Sub

    ''' <summary>
    ''' Repaints every cell of the three grids with the current colours after setupColors.
    ''' </summary>
    Public Sub resetColor()
        setupColors()
        ' r walks columns and c walks rows; grid(r, c) takes the column first, so every cell is
        ' covered.
        For r As Integer = 0 To grid.ColumnCount - 1


            For c As Integer = 0 To grid.RowCount - 1

                grid(r, c).Style.BackColor = myColor

            Next

        Next

        For r As Integer = 0 To loadGrid.ColumnCount - 1


            For c As Integer = 0 To loadGrid.RowCount - 1

                loadGrid(r, c).Style.BackColor = axisBackColor

            Next

        Next

        For r As Integer = 0 To tempGrid.ColumnCount - 1


            For c As Integer = 0 To tempGrid.RowCount - 1

                tempGrid(r, c).Style.BackColor = axisBackColor

            Next

        Next

    End Sub

    ''' <summary>
    ''' Saves bounds only in the Normal state, so minimized or maximized sizes never replace the
    ''' stored normal position.
    ''' </summary>
    Public Sub SaveFormPosition()
        If WindowState = FormWindowState.Normal Then
            saveWindow(windowNumber).top = Top
            saveWindow(windowNumber).left = Left
            saveWindow(windowNumber).width = Width
            saveWindow(windowNumber).height = Height
        End If
    End Sub

    ''' <summary>
    ''' Saves position and size once a move or resize ends, not during the drag.
    ''' </summary>
    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        SaveFormPosition()
        Refresh()
    End Sub

    ''' <summary>
    ''' Builds all child controls once and lays them out from measured sizes, so each control's
    ''' position depends on those placed before it.
    ''' </summary>
    Private Sub SetupFrame()

        Font = New Font("Arial", fontSize8, FontStyle.Regular)

        frame(0) = New MyFrameBox
        Me.Controls.Add(frame(0))

        frame(1) = New MyFrameBox
        Me.Controls.Add(frame(1))

        frame(2) = New MyFrameBox
        Me.Controls.Add(frame(2))

        grid = New MyOtherDataGridView
        frame(0).Controls.Add(grid)


        ' Four load rows by eight temperature columns, matching the loops in UpdateText.
        grid.RowCount = 4
        grid.ColumnCount = 8
        grid.RowHeadersVisible = False
        grid.ColumnHeadersVisible = False
        grid.Visible = True


        Dim rowheight As Single = grid.Rows(0).Height
        Dim columnwidth As Single = 50

        ' Width is 8 columns of 50 plus 8 for borders: 408 pixels.
        grid.Size = New Point(CInt((columnwidth * 8) + 8), CInt((rowheight * 4) + 8))

        For c As Integer = 0 To grid.ColumnCount - 1
            grid.Columns(c).Width = CInt(columnwidth)

            For r As Integer = 0 To grid.RowCount - 1

                grid(c, r).Style.Alignment = DataGridViewContentAlignment.MiddleCenter

                grid(c, r).Style.Format = "F0"
                grid(c, r).Style.BackColor = myColor

            Next
        Next

        loadGrid = New MyOtherDataGridView
        frame(1).Controls.Add(loadGrid)

        loadGrid.RowCount = 4
        loadGrid.ColumnCount = 1
        loadGrid.RowHeadersVisible = False
        loadGrid.ColumnHeadersVisible = False
        loadGrid.Visible = True
        loadGrid.ScrollBars = ScrollBars.None


        rowheight = loadGrid.Rows(0).Height
        columnwidth = 105

        ' 105 plus 5 gives a 110-pixel load grid inside frame(1), which is 130 wide.
        loadGrid.Size = New Point(CInt((columnwidth) + 5), CInt((rowheight * 4) + 8))

        For c As Integer = 0 To loadGrid.ColumnCount - 1
            loadGrid.Columns(c).Width = CInt(columnwidth)
            For r As Integer = 0 To loadGrid.RowCount - 1

                loadGrid(c, r).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                loadGrid(c, r).Style.Format = "F0"
                loadGrid(c, r).Style.BackColor = myColor

            Next
        Next

        tempGrid = New MyOtherDataGridView
        frame(2).Controls.Add(tempGrid)

        tempGrid.RowCount = 1
        tempGrid.ColumnCount = 8
        tempGrid.RowHeadersVisible = False
        tempGrid.ColumnHeadersVisible = False
        tempGrid.Visible = True
        tempGrid.ScrollBars = ScrollBars.None

        ' The temperature grid's height is taken from a loadGrid row height.
        rowheight = loadGrid.Rows(0).Height
        columnwidth = 50

        tempGrid.Size = New Point(CInt((columnwidth * 8) + 8), CInt((rowheight) + 8))

        For c As Integer = 0 To tempGrid.ColumnCount - 1
            tempGrid.Columns(c).Width = CInt(columnwidth)
            For r As Integer = 0 To tempGrid.RowCount - 1

                tempGrid(c, r).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                tempGrid(c, r).Style.Format = "F0"
                tempGrid(c, r).Style.BackColor = myColor

            Next
        Next

        compEnable = New CheckBox
        Me.Controls.Add(compEnable)
        compEnable.Text = "Enable"
        ' The handler is attached after the box is created; while setupFlag is still True it does
        ' nothing.
        AddHandler compEnable.CheckedChanged, AddressOf compEnableCheckChanged

        ' These focus handlers keep gridWithFocus current and clear the other grids' selections,
        ' so the selection routines only see the grid in use.
        AddHandler grid.GotFocus, AddressOf gridGotFocus
        AddHandler loadGrid.GotFocus, AddressOf loadGridGotFocus
        AddHandler tempGrid.GotFocus, AddressOf tempGridGotFocus


        ' Starts with nothing selected, so no stray selection feeds the first edit or smooth.
        loadGrid.ClearSelection()
        tempGrid.ClearSelection()
        grid.ClearSelection()

        dataGrid = New simpleGrid()
        Me.Controls.Add(dataGrid)

        With dataGrid
            .RowCount = 4
            .ColumnCount = 2
            .RowHeadersVisible = False
            .ColumnHeadersVisible = False
            .Visible = True
            .ScrollBars = ScrollBars.None
            ' The panel is display only; its selection colours are set equal to its normal colours
            ' further down.
            .Enabled = False


            rowheight = 0

            For r = 0 To .RowCount - 1
                .Rows(r).Height = 24
                rowheight = rowheight + .Rows(r).Height
            Next

            ' Four rows of 24 plus 4 gives a height of 100.
            rowheight = rowheight + 4 'fudge factor

            .Columns(0).Width = 100
            .Columns(1).Width = 100

            columnwidth = 0
            For c = 0 To .ColumnCount - 1
                ' Two columns of 100, each plus 1, gives a width of 202.
                columnwidth = columnwidth + .Columns(c).Width + 1 '1 for margin
            Next

            .ClearSelection() 'no predefined selection please

            .Size = New Point(CInt(columnwidth), CInt(rowheight))

            For c = 0 To .ColumnCount - 1

                For r = 0 To .RowCount - 1
                    .Item(c, r).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .Item(c, r).Style.Format = "F0"
                    .Item(c, r).Style.BackColor = Color.Blue
                    .Item(c, r).Style.ForeColor = Color.White
                    .Item(c, r).Style.Font = New Font("Arial", fontSize10, FontStyle.Regular)
                    ' Selected cells look the same as unselected ones.
                    .Item(c, r).Style.SelectionBackColor = .Item(c, r).Style.BackColor
                    .Item(c, r).Style.SelectionForeColor = .Item(c, r).Style.ForeColor

                Next
            Next

        End With

        afFrame = New MyFrameBox
        Me.Controls.Add(afFrame)
        afFrame.Text = "Auto Fill"

        For i = 0 To 1

            afButton(i) = New Button
            afFrame.Controls.Add(afButton(i))
            afButton(i).AutoSize = True
            afButton(i).Font = New Font("Arial", fontSize8, FontStyle.Regular)
            ' The Tag is read back in afbuttonClick to tell the load button (0) from the
            ' temperature button (1).
            afButton(i).Tag = i
            AddHandler afButton(i).Click, AddressOf afbuttonClick

            afText(i) = New MyTextBox
            afFrame.Controls.Add(afText(i))
            afText(i).Font = New Font("Arial", fontSize8, FontStyle.Regular)
            afText(i).TextAlign = HorizontalAlignment.Center
            ' Bounds checked by MyTextBox for the auto fill Max and Min entries.
            afText(i).myMaxValue = 30000
            afText(i).myMinValue = -30000

            afLabel(i) = New Label
            afFrame.Controls.Add(afLabel(i))
            afLabel(i).AutoSize = True
            afLabel(i).Font = New Font("Arial", fontSize8, FontStyle.Regular)

        Next

        afLabel(0).Text = "Max"
        afLabel(1).Text = "Min"
        afButton(0).Text = "Load"
        afButton(1).Text = "Temperature"

        afButton(0).Width = 40
        afButton(1).Width = 40

        afText(0).Width = 65
        afText(1).Width = 65

        ' Default auto fill range of 0 to 100.
        afText(0).Text = "100.0"
        afText(1).Text = "0.0"

        afLabel(0).Location = New Point(10, 15)
        afLabel(1).Location = New Point(10, 40)

        afText(0).Location = New Point(60, 15 - LabelToTextBoxOffset)
        afText(1).Location = New Point(60, 40 - LabelToTextBoxOffset)

        ' Buttons are placed from the text box's Right edge, so the text box width must be set
        ' first.
        afButton(0).Location = New Point(afText(0).Right + 20, 20)
        afButton(1).Location = New Point(afButton(0).Right + 20, afButton(0).Top)

        compEnable.Location = New Point(10, 10)
        dataGrid.Location = New Point(10, compEnable.Bottom + 5)

        loadGrid.Location = New Point(10, 20)
        tempGrid.Location = New Point(10, 20)
        grid.Location = New Point(10, 20)


        ' frame(1) sits 10 past the status panel; frame(0) starts 160 past it, which leaves room
        ' for frame(1)'s width of 130 plus gaps.
        frame(1).Location = New Point(dataGrid.Right + 10, 10)
        frame(0).Location = New Point(160 + dataGrid.Right, 10)

        ' The frame size follows the grid's Bottom, which includes its Location, so the grid must
        ' be placed first.
        frame(0).Size = New Point(grid.Width + 25, grid.Bottom + 10)
        frame(1).Size = New Point(130, frame(0).Height)
        frame(2).Location = New Point(frame(0).Left, frame(0).Bottom + 10)
        frame(2).Size = New Point(frame(0).Width, tempGrid.Bottom + 10)

        afFrame.Location = New Point(10, dataGrid.Bottom + 10)
        ' The auto fill frame spans from the status panel's left edge to frame(1)'s right edge.
        afFrame.Size = New Point(frame(1).Right - dataGrid.Left, afText(1).Bottom + 10)

        updateFrame()

    End Sub

    ''' <summary>
    ''' Sets the frame titles and number formats from myIndex, the load type and the unit settings;
    ''' it runs on every SetupWindow so that unit changes show up.
    ''' </summary>
    Public Sub updateFrame()
        Dim loadType As Byte

        If myIndex = 0 Or myIndex = 1 Then
            frame(0).Text = "Compensation Factor - Percent "
            gridFormat = "F1"
        Else
            frame(0).Text = "Compensation Factor - Degrees (Positive Degrees Advance Timing)  "
            gridFormat = "F1"
        End If

        ' If the load type matches none of the three cases, frame(1)'s title and loadFormat keep
        ' their previous values.
        loadType = engineData.loadType
        If loadType = LOAD_TYPE_TPS Then
            frame(1).Text = "Load - TPS (%) "
            loadFormat = "F1"

        ElseIf loadType = LOAD_TYPE_MAP Then
            If engineData.systemPressureType = 0 Then
                frame(1).Text = "Load - MAP (psi) "
                loadFormat = "F1"
            Else
                frame(1).Text = "Load - MAP (kPa) "
                loadFormat = "F1"
            End If
        ElseIf loadType = LOAD_TYPE_MAF Then
            frame(1).Text = "Load - MAF (g/rev) "
            loadFormat = "F1"
        End If

        tempFormat = "F1"
        ' A systemTempType of 0 selects Fahrenheit in the title; any other value selects Celsius.
        If engineData.systemTempType = 0 Then
            frame(2).Text = "Temperature (" & myDegChar & "F) "
        Else
            frame(2).Text = "Temperature (" & myDegChar & "C) "
        End If

    End Sub

    ''' <summary>
    ''' Converts the stored ECU values to display units in all three grids, then refreshes the
    ''' enable box, the colours and the status panel.
    ''' </summary>
    Public Sub UpdateText()

        For c As Integer = 0 To grid.ColumnCount - 1

            For r As Integer = 0 To grid.RowCount - 1

                If myIndex = 0 Or myIndex = 1 Then
                    ' engineData's array is indexed (row, column), the reverse of grid(column,
                    ' row).
                    grid(c, r).Value = EcuUnitsToPercent(engineData.comp(myIndex).array(r, c)).ToString(gridFormat)
                Else
                    grid(c, r).Value = EcuUnitsToAngle(engineData.comp(myIndex).array(r, c)).ToString(gridFormat)
                End If

            Next

        Next

        ' c walks the load rows; loadGrid has only column 0. A load type outside the three cases
        ' leaves the cell unchanged.
        For c As Integer = 0 To loadGrid.RowCount - 1

            Select Case engineData.loadType

                Case LOAD_TYPE_TPS
                    loadGrid(0, c).Value = EcuUnitsToPercent(engineData.comp(myIndex).loadArray(c)).ToString(loadFormat)

                Case LOAD_TYPE_MAP
                    loadGrid(0, c).Value = EcuUnitsToPressure(engineData.comp(myIndex).loadArray(c)).ToString(loadFormat)

                Case LOAD_TYPE_MAF
                    loadGrid(0, c).Value = EcuUnitsToGramsPerRev(engineData.comp(myIndex).loadArray(c)).ToString(loadFormat)

            End Select

        Next

        ' Temperature values fill the single row of tempGrid.
        For c As Integer = 0 To tempGrid.ColumnCount - 1
            tempGrid(c, 0).Value = EcuUnitsToTemperature(engineData.comp(myIndex).tempArray(c)).ToString(tempFormat)
        Next

        ' setupEnables must run before the status panel is refreshed, since it may force the
        ' enable value to 0 and sets the box's checked state.
        setupEnables()
        updateDataGridValues()
        updateDataGridText()


    End Sub

    ''' <summary>
    ''' Fixed labels in column 0 of the status panel.
    ''' </summary>
    Private Sub updateDataGridText()

        With dataGrid
            .Item(0, DATA_ROW_STATE).Value = "State"
            .Item(0, DATA_ROW_FACTOR).Value = "Factor"
            .Item(0, DATA_ROW_TEMP).Value = "Temperature"
            .Item(0, DATA_ROW_LOAD).Value = "Load"
        End With

    End Sub

    ''' <summary>
    ''' Recomputes myEnable and column 1 of the status panel from the live ECU data, then moves the
    ''' lookup highlight and the cursor cross.
    ''' </summary>
    Public Sub updateDataGridValues()

        ' myEnable stays False for a myIndex outside 0 to 3.
        myEnable = False

        Select Case myIndex

            Case 0

                If engineData.fuelCompAirEnable > 0 Then
                    myEnable = True
                End If

            Case 1

                If engineData.fuelCompWaterEnable > 0 Then
                    myEnable = True
                End If

            Case 2

                If engineData.ignitionCompAirEnable > 0 Then
                    myEnable = True
                End If

            Case 3

                If engineData.ignitionCompWaterEnable > 0 Then
                    myEnable = True
                End If

        End Select

        Dim myLoadText As String

        myLoadText = ""
        ' Load text is built from the calibrated live value using its own format and unit string.
        Select Case engineData.loadType

            Case LOAD_TYPE_MAP

                myLoadText = Format$(realTimeData.map.cal, realTimeData.map.format) & realTimeData.map.unit

            Case LOAD_TYPE_MAF
                myLoadText = Format$(realTimeData.mafLoad.cal, realTimeData.mafLoad.format) & realTimeData.mafLoad.unit

            Case LOAD_TYPE_TPS
                myLoadText = Format$(realTimeData.tps.cal, realTimeData.tps.format) & realTimeData.tps.unit

        End Select

        ' Offline comes first: every value shows "--" and the state row says "Offline", whatever
        ' the enable setting.
        If Not ecuOnline Then
            For i = 0 To dataGrid.RowCount - 1
                dataGrid(1, i).Value = "--"
            Next
            dataGrid(1, 0).Value = "Offline"


        ElseIf myEnable Then
            dataGrid(1, 0).Value = "Enabled"
            dataGrid(1, 3).Value = myLoadText

            Select Case myIndex

                Case 0 'Air Temp Fuel

                    ' The live factor is divided by 10 and shown with one decimal, for example
                    ' 1053 is shown as "105.3 %".
                    dataGrid(1, 1).Value = (compFactors.airTempFuelComp / 10).ToString("F1") & " %"
                    dataGrid(1, 2).Value = realTimeData.air.cal.ToString(realTimeData.air.format) & realTimeData.air.unit

                Case 1 'water temp fuel
                    dataGrid(1, 1).Value = (compFactors.waterTempFuelComp / 10).ToString("F1") & " %"
                    dataGrid(1, 2).Value = realTimeData.water.cal.ToString(realTimeData.water.format) & realTimeData.water.unit

                Case 2 'air temp Ignition

                    dataGrid(1, 1).Value = (compFactors.airTempIgnitionComp / 10).ToString("F1") & myDegChar
                    dataGrid(1, 2).Value = realTimeData.air.cal.ToString(realTimeData.air.format) & realTimeData.air.unit

                Case 3 'water temp Ignition

                    dataGrid(1, 1).Value = (compFactors.waterTempIgnitionComp / 10).ToString("F1") & myDegChar
                    dataGrid(1, 2).Value = realTimeData.water.cal.ToString(realTimeData.water.format) & realTimeData.water.unit

            End Select

        Else
            For i = 0 To dataGrid.RowCount - 1
                dataGrid(1, i).Value = "--"
            Next
            dataGrid(1, 0).Value = "Disabled"

        End If

        ' Runs on every status refresh, so the highlight follows the live data.
        compALookup()

    End Sub

    ''' <summary>
    ''' Syncs the enable box with engineData for myIndex; when the matching sensor type is 0 the
    ''' enable is forced to 0 in engineData and the box is locked.
    ''' </summary>
    Public Sub setupEnables()

        Select Case myIndex

            Case 0
                ' Cases 0 and 2 depend on the air sensor and cases 1 and 3 on the water sensor.
                If engineData.airTempSensorType = 0 Then
                    engineData.fuelCompAirEnable = 0
                    compEnable.Enabled = False
                Else
                    compEnable.Enabled = True
                End If
                ' Setting Checked fires compEnableCheckChanged; the values already match there, so
                ' nothing is written to the ECU.
                If engineData.fuelCompAirEnable = 0 Then
                    compEnable.Checked = False
                Else
                    compEnable.Checked = True
                End If


            Case 2
                If engineData.airTempSensorType = 0 Then
                    engineData.ignitionCompAirEnable = 0
                    compEnable.Enabled = False
                Else
                    compEnable.Enabled = True
                End If
                If engineData.ignitionCompAirEnable = 0 Then
                    compEnable.Checked = False
                Else
                    compEnable.Checked = True
                End If


            Case 1
                If engineData.waterTempSensorType = 0 Then
                    engineData.fuelCompWaterEnable = 0
                    compEnable.Enabled = False
                Else
                    compEnable.Enabled = True
                End If
                If engineData.fuelCompWaterEnable = 0 Then
                    compEnable.Checked = False
                Else
                    compEnable.Checked = True
                End If
            Case 3
                If engineData.waterTempSensorType = 0 Then
                    engineData.ignitionCompWaterEnable = 0
                    compEnable.Enabled = False
                Else
                    compEnable.Enabled = True
                End If
                If engineData.ignitionCompWaterEnable = 0 Then
                    compEnable.Checked = False
                Else
                    compEnable.Checked = True
                End If

        End Select

        enableGrid()

    End Sub


    ''' <summary>
    ''' Turns the checkbox state into 0 or 1 and writes it to the ECU only when it differs from
    ''' engineData, which stops the syncs done by setupEnables from causing writes.
    ''' </summary>
    Private Sub compEnableCheckChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        ' Ignored while the form is still being built.
        If setupFlag = False Then
            Dim newState As Byte
            If compEnable.Checked Then
                newState = 1
            Else
                newState = 0
            End If

            Select Case myIndex

                Case 0
                    ' Compare before write: only a real change updates engineData and sends the
                    ' table.
                    If engineData.fuelCompAirEnable <> newState Then
                        engineData.fuelCompAirEnable = newState
                        frmEthernet.WriteCompA(CByte(myIndex))
                    End If
                    ' Keeps the setup form's enable controls in step when it is shown.
                    If frmSetup.Visible Then
                        frmSetup.setupFuelEnables()
                    End If
                Case 2
                    If engineData.ignitionCompAirEnable <> newState Then
                        engineData.ignitionCompAirEnable = newState
                        frmEthernet.WriteCompA(CByte(myIndex))
                    End If
                    If frmSetup.Visible Then
                        frmSetup.setupIgnitionEnables()
                    End If
                Case 1
                    If engineData.fuelCompWaterEnable <> newState Then
                        engineData.fuelCompWaterEnable = newState
                        frmEthernet.WriteCompA(CByte(myIndex))
                    End If
                    If frmSetup.Visible Then
                        frmSetup.setupFuelEnables()
                    End If
                Case 3
                    If engineData.ignitionCompWaterEnable <> newState Then
                        engineData.ignitionCompWaterEnable = newState
                        frmEthernet.WriteCompA(CByte(myIndex))
                    End If
                    If frmSetup.Visible Then
                        frmSetup.setupIgnitionEnables()
                    End If
                Case Else
                    MsgBox("bad enable")
            End Select

            ' Recolours and enables or disables all three grids to match the box.
            enableGrid()

        End If
    End Sub

    ''' <summary>
    ''' The three focus handlers each clear the selections of the other two grids and record their
    ''' own grid.
    ''' </summary>
    Private Sub gridGotFocus(ByVal sender As Object, ByVal e As System.EventArgs)

        loadGrid.ClearSelection()
        tempGrid.ClearSelection()

        gridWithFocus = MAIN_GRID

    End Sub
    Private Sub loadGridGotFocus(ByVal sender As Object, ByVal e As System.EventArgs)

        grid.ClearSelection()
        tempGrid.ClearSelection()
        gridWithFocus = LOAD_GRID

    End Sub
    Private Sub tempGridGotFocus(ByVal sender As Object, ByVal e As System.EventArgs)

        loadGrid.ClearSelection()
        grid.ClearSelection()
        gridWithFocus = TEMP_GRID

    End Sub

    ''' <summary>
    ''' Shows the cell being edited in white and records the selection's bounding box, which the
    ''' end-edit handler fills with the typed value.
    ''' </summary>
    Private Sub Grid_CellBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles grid.CellBeginEdit

        grid(e.ColumnIndex(), e.RowIndex()).Style.BackColor = Color.White
        FindMaxMinSelectedRegion()

    End Sub
    ''' <summary>
    ''' The typed value is applied to every cell of the bounding box found at CellBeginEdit, not
    ''' just the edited cell. The table is then sent once. Text that doesn't parse falls back to the
    ''' stored value of the edited cell in display units, which is put back in that cell only.
    ''' </summary>
    Private Sub Grid_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grid.CellEndEdit

        ' The edited cell's colour goes back to myColor here, even when the edit was cancelled.
        grid(e.ColumnIndex(), e.RowIndex()).Style.BackColor = myColor

        Dim c, r As Integer
        ' When the edit was cancelled with Escape, nothing is written.
        If Not grid.myEscKeyPressedFlag Then
            Dim newValue As Single
            Dim newValue2 As Single
            Try
                ' CSng on the cell text throws for text that is not numeric, which sends the code
                ' to the Catch block.
                newValue = CSng(grid(e.ColumnIndex(), e.RowIndex()).Value)
            Catch
                If myIndex = 0 Or myIndex = 1 Then
                    newValue = EcuUnitsToPercent(engineData.comp(myIndex).array(e.RowIndex(), e.ColumnIndex()))
                Else
                    newValue = EcuUnitsToAngle(engineData.comp(myIndex).array(e.RowIndex(), e.ColumnIndex()))
                End If
                selectedRowMin = e.RowIndex() : selectedRowMax = e.RowIndex() : selectedColMin = e.ColumnIndex() : selectedColMax = e.ColumnIndex()

            End Try


            ' Each cell is clamped and converted separately in adjustCompArray; for example,
            ' typing 600 into a 2x3 box of a fuel table stores the 500 limit in all 6 cells.
            For r = selectedRowMin To selectedRowMax
                For c = selectedColMin To selectedColMax

                    newValue2 = adjustCompArray(newValue, c, r)

                Next
            Next


            ' Sends the whole table once after all cells have been updated.
            frmEthernet.WriteCompA(CByte(myIndex))

        End If

    End Sub

    ''' <summary>
    ''' Clamps a display value, converts it to ECU units, stores it at (row, col), and rewrites the
    ''' cell from the stored value, so the cell shows any rounding from the conversion.
    ''' </summary>
    Private Function adjustCompArray(ByVal value As Single, ByVal col As Integer, ByVal row As Integer) As Short

        Dim myValue As Short

        If myIndex = 0 Or myIndex = 1 Then

            ' Fuel tables are limited to 0 to 500 percent.
            If value > 500 Then
                value = 500
            ElseIf value < 0 Then
                value = 0
            End If
            myValue = PercentToEcuUnits(value)

        Else

            ' Ignition tables are limited to -20 to +20 degrees; for example, -25 is stored as
            ' -20.
            If value > 20 Then
                value = 20
            ElseIf value < -20 Then
                value = -20
            End If


            myValue = AngleToEcuUnits(value)

        End If

        ' Note the (row, col) order of the stored array.
        engineData.comp(myIndex).array(row, col) = myValue

        ' Shows the value converted back from the stored ECU units, not the typed text.
        If myIndex = 0 Or myIndex = 1 Then
            grid(col, row).Value = EcuUnitsToPercent(myValue).ToString(gridFormat)
        Else
            grid(col, row).Value = EcuUnitsToAngle(myValue).ToString(gridFormat)
        End If


        Return myValue

    End Function

    ''' <summary>
    ''' Sets the four selection bounds of the main grid to the smallest rectangle that holds every
    ''' selected cell; with no selection the previous bounds are kept.
    ''' </summary>
    Private Sub FindMaxMinSelectedRegion()

        Dim s, r, c As Integer
        ' Counts the selected cells; SelectedCells is then scanned starting from element 0.
        s = grid.GetCellCount(DataGridViewElementStates.Selected)

        If s <> 0 Then

            selectedRowMax = grid.SelectedCells(0).RowIndex
            selectedRowMin = grid.SelectedCells(0).RowIndex
            selectedColMax = grid.SelectedCells(0).ColumnIndex
            selectedColMin = grid.SelectedCells(0).ColumnIndex

            ' Element 0 seeds the bounds, and each further cell widens them.
            If s >= 2 Then

                For i = 1 To s - 1
                    r = grid.SelectedCells(i).RowIndex
                    c = grid.SelectedCells(i).ColumnIndex


                    If selectedRowMax < r Then
                        selectedRowMax = r
                    End If
                    If selectedRowMin > r Then
                        selectedRowMin = r
                    End If
                    If selectedColMax < c Then
                        selectedColMax = c
                    End If
                    If selectedColMin > c Then
                        selectedColMin = c
                    End If

                Next
            End If
        End If

    End Sub
    ''' <summary>
    ''' Load-axis version: only the row bounds change, and the column bounds keep their previous
    ''' values.
    ''' </summary>
    Private Sub FindMaxMinSelectedRegionX()

        Dim s, r As Integer
        s = loadGrid.GetCellCount(DataGridViewElementStates.Selected)

        If s <> 0 Then

            selectedRowMax = loadGrid.SelectedCells(0).RowIndex
            selectedRowMin = loadGrid.SelectedCells(0).RowIndex

            If s >= 2 Then

                For i = 1 To s - 1
                    r = loadGrid.SelectedCells(i).RowIndex

                    If selectedRowMax < r Then
                        selectedRowMax = r
                    End If
                    If selectedRowMin > r Then
                        selectedRowMin = r
                    End If

                Next
            End If
        End If

    End Sub

    ''' <summary>
    ''' Temperature-axis version: only the column bounds change.
    ''' </summary>
    Private Sub FindMaxMinSelectedRegionY()

        Dim s, c As Integer
        s = tempGrid.GetCellCount(DataGridViewElementStates.Selected)

        If s <> 0 Then

            selectedColMax = tempGrid.SelectedCells(0).ColumnIndex
            selectedColMin = tempGrid.SelectedCells(0).ColumnIndex

            If s >= 2 Then

                For i = 1 To s - 1
                    c = tempGrid.SelectedCells(i).ColumnIndex

                    If selectedColMax < c Then
                        selectedColMax = c
                    End If
                    If selectedColMin > c Then
                        selectedColMin = c
                    End If

                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Smooths the focused grid by linear interpolation between the ends of the selection, then
    ''' sends the table.
    ''' </summary>
    Public Sub Smooth()

        Select Case gridWithFocus

            Case NO_GRID
                MsgBox("No grid")

            Case MAIN_GRID
                FindMaxMinSelectedRegion()
                ' A selection in one row is smoothed along that row; a selection in one column
                ' (next branch) along that column.
                If selectedRowMax = selectedRowMin Then

                    SmoothRow(selectedRowMax, selectedColMin, selectedColMax)

                ElseIf selectedColMax = selectedColMin Then

                    SmoothCol(selectedColMax, selectedRowMin, selectedRowMax)

                Else

                    ' For a block, the top and bottom rows are smoothed first; each column is then
                    ' interpolated between those new end values.
                    SmoothRow(selectedRowMin, selectedColMin, selectedColMax)
                    SmoothRow(selectedRowMax, selectedColMin, selectedColMax)

                    ' Only needed when there are rows between the top and bottom rows.
                    If selectedRowMin + 1 < selectedRowMax Then
                        For col = selectedColMin To selectedColMax
                            SmoothCol(col, selectedRowMin, selectedRowMax)
                        Next
                    End If

                End If
                ' Sent even when the selection was a single cell and nothing changed.
                frmEthernet.WriteCompA(CByte(myIndex))

            Case LOAD_GRID
                FindMaxMinSelectedRegionX()
                SmoothLoad(selectedRowMin, selectedRowMax)
                frmEthernet.WriteCompA(CByte(myIndex))

            Case TEMP_GRID
                FindMaxMinSelectedRegionY()
                SmoothTemp(selectedColMin, selectedColMax)
                frmEthernet.WriteCompA(CByte(myIndex))

            Case Else
                MsgBox("Unknown ")

        End Select


    End Sub


    ''' <summary>
    ''' Interpolates each selected row separately; the axis grids are handled as in Smooth.
    ''' </summary>
    Public Sub SmoothR()

        Select Case gridWithFocus

            Case NO_GRID
                MsgBox("No grid")

            Case MAIN_GRID

                FindMaxMinSelectedRegion()
                For row = selectedRowMin To selectedRowMax
                    SmoothRow(row, selectedColMin, selectedColMax)
                Next
                frmEthernet.WriteCompA(CByte(myIndex))

            Case LOAD_GRID
                FindMaxMinSelectedRegionX()
                SmoothLoad(selectedRowMin, selectedRowMax)
                frmEthernet.WriteCompA(CByte(myIndex))


            Case TEMP_GRID
                FindMaxMinSelectedRegionY()
                SmoothTemp(selectedColMin, selectedColMax)
                frmEthernet.WriteCompA(CByte(myIndex))

            Case Else
                MsgBox("Unknown ")


        End Select

    End Sub
    ''' <summary>
    ''' Interpolates each selected column separately; the axis grids are handled as in Smooth.
    ''' </summary>
    Public Sub SmoothC()

        Select Case gridWithFocus

            Case NO_GRID
                MsgBox("No grid")


            Case MAIN_GRID

                FindMaxMinSelectedRegion()
                For col = selectedColMin To selectedColMax
                    SmoothCol(col, selectedRowMin, selectedRowMax)
                Next
                frmEthernet.WriteCompA(CByte(myIndex))

            Case LOAD_GRID
                FindMaxMinSelectedRegionX()
                SmoothLoad(selectedRowMin, selectedRowMax)
                frmEthernet.WriteCompA(CByte(myIndex))

            Case TEMP_GRID
                FindMaxMinSelectedRegionY()
                SmoothTemp(selectedColMin, selectedColMax)
                frmEthernet.WriteCompA(CByte(myIndex))

            Case Else
                MsgBox("Unknown ")


        End Select

    End Sub

    ''' <summary>
    ''' Sets rowMin..rowMax of one column on a straight line between the two end cells; a span of 0
    ''' leaves the cells unchanged.
    ''' </summary>
    Private Sub SmoothCol(ByVal col As Integer, ByVal rowMin As Integer, ByVal rowMax As Integer)

        Dim delta, value1, value2, value3 As Single
        Dim rowsSpacing As Integer = rowMax - rowMin
        Dim row As Integer

        If rowsSpacing <> 0 Then

            ' The ends are read from the displayed text, so they use the values as shown after
            ' formatting.
            value1 = CSng(grid(col, rowMax).Value)
            value2 = CSng(grid(col, rowMin).Value)
            ' For example, 10 at rowMin and 16 at rowMin+3 gives a step of 2, so the cells become
            ' 10, 12, 14, 16.
            delta = (value1 - value2) / rowsSpacing

            For row = rowMin To rowMax
                value3 = value2 + delta * (row - rowMin)
                adjustCompArray(value3, col, row)
            Next

        End If

    End Sub
    ''' <summary>
    ''' Row version of SmoothCol: for example, 10 at column 0 and 24 at column 7 gives 10, 12, ...,
    ''' 24.
    ''' </summary>
    Private Sub SmoothRow(ByVal row As Integer, ByVal colMin As Integer, ByVal colMax As Integer)

        Dim delta, value1, value2, value3 As Single
        Dim colSpacing As Integer = colMax - colMin
        Dim col As Integer
        If colSpacing <> 0 Then

            value1 = CSng(grid(colMax, row).Value)
            value2 = CSng(grid(colMin, row).Value)
            delta = (value1 - value2) / colSpacing

            For col = colMin To colMax
                value3 = value2 + delta * (col - colMin)
                adjustCompArray(value3, col, row)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Interpolates load entries rowMin..rowMax between the two end values; each point goes through
    ''' the ordering check in adjustCompXYArray.
    ''' </summary>
    Private Sub SmoothLoad(ByVal rowMin As Integer, ByVal rowMax As Integer)

        Dim delta, value1, value2, value3 As Single
        Dim rowsSpacing As Integer = rowMax - rowMin
        Dim row As Integer

        If rowsSpacing <> 0 Then

            ' Each point is checked against its neighbours as stored at that moment, so the
            ' neighbour below is still the old value when a point is checked.
            value1 = CSng(loadGrid(0, rowMax).Value)
            value2 = CSng(loadGrid(0, rowMin).Value)
            delta = (value1 - value2) / rowsSpacing

            For row = rowMin To rowMax
                value3 = value2 + delta * (row - rowMin)
                adjustCompXYArray(value3, row, LOAD_FLAG)
            Next

        End If

    End Sub
    ''' <summary>
    ''' Temperature-axis version of SmoothLoad, interpolating across columns.
    ''' </summary>
    Private Sub SmoothTemp(ByVal colMin As Integer, ByVal colMax As Integer)

        Dim delta, value1, value2, value3 As Single
        Dim colSpacing As Integer = colMax - colMin
        Dim col As Integer

        If colSpacing <> 0 Then

            value1 = CSng(tempGrid(colMax, 0).Value)
            value2 = CSng(tempGrid(colMin, 0).Value)
            delta = (value1 - value2) / colSpacing

            For col = colMin To colMax
                value3 = value2 + delta * (col - colMin)
                adjustCompXYArray(value3, col, TEMP_FLAG)
            Next
        End If

    End Sub

    ''' <summary>
    ''' The three menu items pass to Smooth, SmoothR and SmoothC.
    ''' </summary>
    Private Sub menuSmooth_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuSmooth.Click
        Smooth()
    End Sub


    ''' <summary>
    ''' Shows the load cell being edited in white and records the selected row range.
    ''' </summary>
    Private Sub xGrid_CellBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles loadGrid.CellBeginEdit

        loadGrid(e.ColumnIndex(), e.RowIndex()).Style.BackColor = Color.White
        FindMaxMinSelectedRegionX()

    End Sub

    ''' <summary>
    ''' Applies the typed load value to every row in the range found at begin edit, checks each
    ''' against the axis ordering, then sends the table.
    ''' </summary>
    Private Sub xGrid_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles loadGrid.CellEndEdit

        ' loadGrid has one column, so column 0 is used directly.
        loadGrid(0, e.RowIndex()).Style.BackColor = axisBackColor

        If loadGrid.myEscKeyPressedFlag = False Then

            Dim newValue As Single

            Try
                newValue = CSng(loadGrid(0, e.RowIndex()).Value)
            Catch
                Select Case engineData.loadType
                    Case LOAD_TYPE_TPS
                        newValue = EcuUnitsToPercent(engineData.comp(myIndex).loadArray(e.RowIndex))
                    Case LOAD_TYPE_MAP
                        newValue = EcuUnitsToPressure(engineData.comp(myIndex).loadArray(e.RowIndex))
                    Case LOAD_TYPE_MAF
                        newValue = EcuUnitsToGramsPerRev(engineData.comp(myIndex).loadArray(e.RowIndex))
                End Select
                ' Text that cannot be parsed falls back to the stored value of the edited row
                ' only, so it is rewritten unchanged.
                selectedRowMin = e.RowIndex : selectedRowMax = e.RowIndex
            End Try

            ' The same value goes to each selected row; a value equal to a neighbouring entry
            ' fails the ordering check.
            For r As Integer = selectedRowMin To selectedRowMax
                adjustCompXYArray(newValue, r, LOAD_FLAG)
            Next

            frmEthernet.WriteCompA(CByte(myIndex))
        End If

    End Sub

    ''' <summary>
    ''' Shows the temperature cell being edited in white and records the selected column range.
    ''' </summary>
    Private Sub yGrid_CellBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles tempGrid.CellBeginEdit

        tempGrid(e.ColumnIndex(), e.RowIndex()).Style.BackColor = Color.White
        FindMaxMinSelectedRegionY()

    End Sub

    ''' <summary>
    ''' Temperature-axis version of xGrid_CellEndEdit, working across columns of the single row.
    ''' </summary>
    Private Sub yGrid_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles tempGrid.CellEndEdit

        tempGrid(e.ColumnIndex(), 0).Style.BackColor = axisBackColor

        If tempGrid.myEscKeyPressedFlag = False Then

            Dim newValue As Single

            Try
                newValue = CSng(tempGrid(e.ColumnIndex(), 0).Value)
            Catch
                ' Unparsable text falls back to the edited column's stored value, and the range
                ' shrinks to that column.
                newValue = EcuUnitsToTemperature(engineData.comp(myIndex).tempArray(e.ColumnIndex()))
                selectedColMin = e.ColumnIndex() : selectedColMax = e.ColumnIndex()
            End Try

            For c As Integer = selectedColMin To selectedColMax
                adjustCompXYArray(newValue, c, TEMP_FLAG)
            Next

            frmEthernet.WriteCompA(CByte(myIndex))
        End If

    End Sub
    ''' <summary>
    ''' Converts an axis value to ECU units and stores it only if it keeps the axis ordered;
    ''' doNotCheckFlag forces storage. errorFlag set to True means the value is accepted.
    ''' </summary>
    Private Sub adjustCompXYArray(ByVal value As Single, ByVal index As Integer, ByVal flag As Boolean, Optional ByVal doNotCheckFlag As Boolean = False)

        Dim value2 As Short

        ' The temperature axis always uses the temperature conversion; the load axis uses the
        ' conversion for the current load type.
        If flag Then 'temp
            value2 = TemperatureToEcuUnits(value)
        Else
            Select Case engineData.loadType
                Case LOAD_TYPE_TPS
                    value2 = PercentToEcuUnits(value)
                Case LOAD_TYPE_MAP
                    value2 = PressureToEcuUnits(value)
                Case LOAD_TYPE_MAF
                    value2 = GramsPerRevToEcuUnits(value)
            End Select
        End If

        Dim errorFlag As Boolean = False

        Dim myType As Integer = myIndex

        ' Load axis: entries must fall strictly as the index rises.
        If Not flag Then

            Dim maxIndex As Byte = CByte(UBound(engineData.comp(myType).loadArray))

            ' The first entry only has to be above entry 1, and the last entry only below the one
            ' before it.
            If index = 0 Then
                If value2 > engineData.comp(myType).loadArray(1) Then
                    errorFlag = True
                End If
            ElseIf index = maxIndex Then
                If value2 < engineData.comp(myType).loadArray(maxIndex - 1) Then
                    errorFlag = True
                End If
            Else
                ' A middle entry must lie strictly between its neighbours; for example, with
                ' neighbours 600 and 300, a value of 450 is accepted and 600 is refused.
                If value2 < engineData.comp(myType).loadArray(index - 1) And value2 > engineData.comp(myType).loadArray(index + 1) Then
                    errorFlag = True
                End If
            End If

            ' The auto fill passes True here because it rewrites the whole axis in order.
            If doNotCheckFlag Then
                errorFlag = True
            End If

            ' Accepted: store the value and show it converted back from ECU units.
            If errorFlag Then
                engineData.comp(myType).loadArray(index) = value2
                Select Case engineData.loadType
                    Case LOAD_TYPE_TPS
                        loadGrid(0, index).Value = EcuUnitsToPercent(engineData.comp(myIndex).loadArray(index)).ToString(loadFormat)

                    Case LOAD_TYPE_MAP
                        loadGrid(0, index).Value = EcuUnitsToPressure(engineData.comp(myIndex).loadArray(index)).ToString(loadFormat)

                    Case LOAD_TYPE_MAF
                        loadGrid(0, index).Value = EcuUnitsToGramsPerRev(engineData.comp(myIndex).loadArray(index)).ToString(loadFormat)

                End Select

            Else
                ' Refused: a message is shown, and the cell is reset to the stored value so the
                ' rejected text does not stay.
                frmMain.myMsgBox("load axis must be decreasing", myMsgBoxType.Ok)
                Select Case engineData.loadType
                    Case LOAD_TYPE_TPS
                        loadGrid(0, index).Value = EcuUnitsToPercent(engineData.comp(myIndex).loadArray(index)).ToString(loadFormat)

                    Case LOAD_TYPE_MAP
                        loadGrid(0, index).Value = EcuUnitsToPressure(engineData.comp(myIndex).loadArray(index)).ToString(loadFormat)

                    Case LOAD_TYPE_MAF
                        loadGrid(0, index).Value = EcuUnitsToGramsPerRev(engineData.comp(myIndex).loadArray(index)).ToString(loadFormat)

                End Select
            End If

        Else

            ' Temperature axis: the same checks with the direction reversed, so entries must rise
            ' strictly with the index.
            Dim maxIndex As Byte = CByte(UBound(engineData.comp(myType).tempArray))

            If index = 0 Then
                If value2 < engineData.comp(myType).tempArray(1) Then
                    errorFlag = True
                End If
            ElseIf index = maxIndex Then
                If value2 > engineData.comp(myType).tempArray(maxIndex - 1) Then
                    errorFlag = True
                End If
            Else
                ' For example, with neighbours 20 and 40, a value of 30 is accepted.
                If value2 > engineData.comp(myType).tempArray(index - 1) And value2 < engineData.comp(myType).tempArray(index + 1) Then
                    errorFlag = True
                End If
            End If

            If doNotCheckFlag Then
                errorFlag = True
            End If

            If errorFlag Then
                engineData.comp(myType).tempArray(index) = value2
                tempGrid(index, 0).Value = EcuUnitsToTemperature(engineData.comp(myIndex).tempArray(index)).ToString(tempFormat)
            Else
                ' Refused: the message is shown and the cell is reset from the stored value.
                frmMain.myMsgBox("Temp axis must be increasing", myMsgBoxType.Ok)
                tempGrid(index, 0).Value = EcuUnitsToTemperature(engineData.comp(myIndex).tempArray(index)).ToString(tempFormat)

            End If
        End If


    End Sub

    ''' <summary>
    ''' Enables or disables all three grids together and recolours every cell; disabled grids take
    ''' DISABLE_COLOR.
    ''' </summary>
    Private Sub enableGrid()
        ' Checked means normal colours and editable grids.
        If compEnable.Checked Then
            Dim gridColor As Color = myColor
            Dim axisColor As Color = axisBackColor
            Dim flag As Boolean = True
            With grid
                .Enabled = flag
                For c As Integer = 0 To .ColumnCount - 1
                    For r As Integer = 0 To .RowCount - 1
                        .Item(c, r).Style.BackColor = gridColor
                    Next
                Next
            End With

            With loadGrid
                .Enabled = flag
                For c As Integer = 0 To .ColumnCount - 1
                    For r As Integer = 0 To .RowCount - 1
                        .Item(c, r).Style.BackColor = axisColor
                    Next
                Next
            End With

            With tempGrid
                .Enabled = flag
                For c As Integer = 0 To .ColumnCount - 1
                    For r As Integer = 0 To .RowCount - 1
                        .Item(c, r).Style.BackColor = axisColor
                    Next
                Next
            End With

        Else
            ' Unchecked means the same colour for the table and both axes, and no editing.
            Dim gridColor As Color = DISABLE_COLOR
            Dim axisColor As Color = DISABLE_COLOR
            Dim flag As Boolean = False
            With grid
                .Enabled = flag
                For c As Integer = 0 To .ColumnCount - 1
                    For r As Integer = 0 To .RowCount - 1
                        .Item(c, r).Style.BackColor = gridColor
                    Next
                Next
            End With

            With loadGrid
                .Enabled = flag
                For c As Integer = 0 To .ColumnCount - 1
                    For r As Integer = 0 To .RowCount - 1
                        .Item(c, r).Style.BackColor = axisColor
                    Next
                Next
            End With

            With tempGrid
                .Enabled = flag
                For c As Integer = 0 To .ColumnCount - 1
                    For r As Integer = 0 To .RowCount - 1
                        .Item(c, r).Style.BackColor = axisColor
                    Next
                Next
            End With

        End If

    End Sub

    ''' <summary>
    ''' Menu shortcut for row-wise smoothing.
    ''' </summary>
    Private Sub menuSmoothR_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuSmoothR.Click
        SmoothR()
    End Sub

    ''' <summary>
    ''' Menu shortcut for column-wise smoothing.
    ''' </summary>
    Private Sub menuSmoothC_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuSmoothC.Click
        SmoothC()
    End Sub

    ''' <summary>
    ''' Auto fill: spreads the Max to Min range evenly over the load axis (button 0) or the
    ''' temperature axis (button 1), bypassing the ordering check, then refreshes the grids and
    ''' sends the table.
    ''' </summary>
    Private Sub afbuttonClick(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ' Tag 0 is the Load button and Tag 1 is the Temperature button.
        Dim index As Integer = CInt(DirectCast(sender, Button).Tag)
        Dim delta, value1, value2, value3 As Single
        Dim i As Integer

        ' value1 is Min and value2 is Max.
        value1 = CSng(afText(1).SingleValue)
        value2 = CSng(afText(0).SingleValue)


        ' Max must be strictly above Min; equal values are refused.
        If value1 < value2 Then
            If index = 0 Then
                i = 3 'load array size
                ' The load axis runs down from Max: for example, Max 100 and Min 0 give 100, 66.7,
                ' 33.3, 0 over the 4 entries.
                delta = (value1 - value2) / i
                For aa = 0 To 3
                    value3 = value2 + delta * aa
                    adjustCompXYArray(value3, aa, LOAD_FLAG, True)
                Next
            Else
                i = 7 'temp array size
                ' The temperature axis runs up from Min: for example, Min 0 and Max 70 give 0, 10,
                ' ..., 70 over the 8 entries.
                delta = (value2 - value1) / i
                For aa = 0 To 7
                    value3 = value1 + delta * aa
                    adjustCompXYArray(value3, aa, TEMP_FLAG, True)
                Next

            End If
            ' Refreshes every display, since adjustCompXYArray only wrote the axis cells.
            UpdateText()
            frmEthernet.WriteCompA(CByte(myIndex))
        Else
            ' Nothing is changed when Min is not below Max.
            frmMain.myMsgBox("min must be less than max", myMsgBoxType.Ok)
        End If

    End Sub

    ''' <summary>
    ''' Finds the two load rows and the two temperature columns around the live operating point,
    ''' then moves the highlight and the cursor cross.
    ''' </summary>
    Private Sub compALookup()
        ' Paints the previous four lookup cells Aquamarine before the indices are recomputed.
        HighlightGrid(True)


        Dim aa As Integer
        Dim loadArraySize As Byte = 3
        Dim tempArraySize As Byte = 7


        'temp, load values

        lookupX1 = 0
        ' Defaults to 0, which is used when no axis entry passes the tests below.
        lookupX2 = 0
        lookupY1 = 0
        lookupY2 = 0

        ' Fuel air (0) and ignition air (2) use air temperature; fuel coolant (1) and ignition
        ' coolant (3) use water temperature.
        Select Case myIndex

            Case 0
                tempValue = TemperatureToEcuUnits(realTimeData.air.cal)
            Case 2
                tempValue = TemperatureToEcuUnits(realTimeData.air.cal)
            Case 1
                tempValue = TemperatureToEcuUnits(realTimeData.water.cal)
            Case 3
                tempValue = TemperatureToEcuUnits(realTimeData.water.cal)

        End Select

        ' The live load is scaled to the units of loadArray: MAF times 100 and TPS times 10.
        Select Case engineData.loadType

            Case LOAD_TYPE_MAP

                loadValue = realTimeData.map.cal 'in kpa
            Case LOAD_TYPE_MAF
                loadValue = realTimeData.mafLoad.cal * 100

            Case LOAD_TYPE_TPS
                loadValue = realTimeData.tps.cal * 10

        End Select

        ' Because the load axis falls, the last entry still above the live load gives the bracket;
        ' for example, axis 1000, 600, 300, 0 with load 450 gives rows 1 and 2.
        For aa = 0 To loadArraySize
            If loadValue < engineData.comp(myIndex).loadArray(aa) Then
                lookupY1 = CByte(aa)
                lookupY2 = CByte(aa + 1)
            End If
        Next

        ' A load below every entry gives rows 3 and 4, and 4 is clipped to the last row.
        If lookupY2 > loadArraySize Then
            lookupY2 = loadArraySize
        End If

        ' Because the temperature axis rises, the last entry below the live temperature gives the
        ' bracket, found the same way.
        For aa = 0 To tempArraySize
            If tempValue > engineData.comp(myIndex).tempArray(aa) Then
                lookupX1 = CByte(aa)
                lookupX2 = CByte(aa + 1)
            End If
        Next

        If lookupX2 > tempArraySize Then
            lookupX2 = tempArraySize
        End If

        ' Paints the newly found four cells red.
        HighlightGrid(False)

    End Sub

    ''' <summary>
    ''' Paints the four bracketing cells Aquamarine (True) or red (False) and recomputes the cross
    ''' position; nothing happens offline or when disabled.
    ''' </summary>
    Private Sub HighlightGrid(ByVal backGroundFlag As Boolean)
        'restore back color to  normal
        If ecuOnline Then
            Dim highLightColor As Color
            If myEnable Then

                SuspendLayout()

                If backGroundFlag Then
                    highLightColor = Color.Aquamarine
                Else
                    highLightColor = Color.Red
                End If


                ' X indices pick columns and Y indices pick rows; when both indices of a pair are
                ' the same, the same cell is painted twice.
                grid(lookupX1, lookupY1).Style.BackColor = highLightColor
                grid(lookupX1, lookupY2).Style.BackColor = highLightColor
                grid(lookupX2, lookupY1).Style.BackColor = highLightColor
                grid(lookupX2, lookupY2).Style.BackColor = highLightColor


                updateCursorDot()
                ResumeLayout()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Places the cross by interpolating between the centres of the bracketing cells, using the
    ''' live values against the axis entries.
    ''' </summary>
    Private Sub updateCursorDot()
        ' The cell below and to the right of the lower bracket indices is used as the reference;
        ' its display rectangle gives pixel positions.
        Dim col As Byte = CByte(lookupX1 + 1)
        Dim row As Byte = CByte(lookupY1 + 1)


        Dim columnWidth As Single = grid.Columns(2).Width
        Dim rowHeight As Single = grid.Rows(2).Height


        Dim x1, y1 As Single

        ' Starting estimate, replaced in every branch below by a position measured from a display
        ' rectangle.
        x1 = grid.RowHeadersWidth + columnWidth * col
        y1 = grid.ColumnHeadersHeight + rowHeight * row


        Dim yRect As Rectangle

        ' Inside the grid: the right edge minus 1.5 column widths is the centre of column
        ' lookupX1, and the bottom minus half a row is the centre of row lookupY1+1.
        If col < grid.ColumnCount And row < grid.RowCount Then
            yRect = grid.GetCellDisplayRectangle(col, row, True)
            x1 = yRect.Left + yRect.Width - (3 * columnWidth) / 2
            y1 = yRect.Top + yRect.Height - rowHeight / 2
        ElseIf col >= grid.ColumnCount And row < grid.RowCount Then
            yRect = grid.GetCellDisplayRectangle(col - 1, row, True)
            x1 = yRect.Left + yRect.Width - (columnWidth) / 2
            y1 = yRect.Top + yRect.Height - rowHeight / 2
        ElseIf col < grid.ColumnCount And row >= grid.RowCount Then
            yRect = grid.GetCellDisplayRectangle(col, row - 1, True)
            x1 = yRect.Left + yRect.Width - (3 * columnWidth) / 2
            y1 = yRect.Top + yRect.Height + rowHeight / 2
        Else
            ' Both past the edge: the bottom-right cell is used, and the centre of the row below
            ' it is taken as the row position.
            yRect = grid.GetCellDisplayRectangle(col - 1, row - 1, True)
            x1 = yRect.Left + yRect.Width - (columnWidth) / 2
            y1 = yRect.Top + yRect.Height + rowHeight / 2
        End If


        Dim x, x_2, x_1, y, y_2, y_1 As Single
        Dim offset As Single


        x = tempValue

        x_1 = engineData.comp(myIndex).tempArray(lookupX1)
        x_2 = engineData.comp(myIndex).tempArray(lookupX2)

        ' Identical bracketing temperatures add no horizontal offset.
        If x_1 = x_2 Then
            offset = 0
        Else
            ' The fraction of the way from x_1 to x_2, in column widths; for example, halfway
            ' gives half a column.
            offset = ((x - x_1) / (x_2 - x_1)) * columnWidth
            ' An X of 0 in the rectangle pins x1 to 5 pixels.
            If yRect.X = 0 Then
                offset = (-x1) + 5

            End If
        End If

        x1 = x1 + offset


        y = loadValue

        y_1 = engineData.comp(myIndex).loadArray(lookupY1)
        y_2 = engineData.comp(myIndex).loadArray(lookupY2)

        ' Identical load entries place the cross on the centre of row lookupY1.
        If y_1 = y_2 Then
            offset = (-rowHeight)

        Else
            ' y equal to y_2 gives 0 (centre of row lookupY2) and y equal to y_1 gives minus one
            ' row (centre of row lookupY1).
            offset = (-(y - y_2) / (y_1 - y_2)) * rowHeight
        End If

        y1 = y1 + offset

        ' A rectangle at or near the origin moves the cross to -10, outside the drawn area.
        If yRect.X < 2 Then
            cursorDotX = -10
        Else
            cursorDotX = x1
        End If

        If yRect.Y < 2 Then
            cursorDotY = -10
        Else
            cursorDotY = y1
        End If


    End Sub

    ''' <summary>
    ''' Draws the cursor as a blue cross, 10 pixels wide, only while online and enabled.
    ''' </summary>
    Private Sub Grid_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles grid.Paint
        If ecuOnline Then
            If myEnable Then
                e.Graphics.DrawLine(PenB2, cursorDotX - 5, cursorDotY - 5, cursorDotX + 5, cursorDotY + 5)
                e.Graphics.DrawLine(PenB2, cursorDotX - 5, cursorDotY + 5, cursorDotX + 5, cursorDotY - 5)
            End If
        End If
    End Sub


End Class
