' Edits a two-dimensional fuel compensation table held in frmGlobal.engineData.pComp(myIndex),
' where index 0 is the MAP table and index 1 is the barometer table; each table has a 4x8 factor
' grid, a 4-entry TPS axis and an 8-entry pressure axis. The constructor records the table type,
' and SetupWindow then either builds the controls once through SetupFrame or refreshes them, and
' fills them through UpdateText, which also refreshes the live-data panel and the operating-point
' highlight. Cell edits, smoothing commands and auto-fill convert display values to ECU units,
' store them in engineData and then call frmEthernet.WriteCompB(myIndex). The selection-bounds
' fields pass data from each CellBeginEdit handler to its CellEndEdit handler and to the smoothing
' routines. The lookup indices and cursor coordinates set by compALookup are read later by
' HighlightGrid and the grid's Paint handler.
Partial Public Class frmCompB

    ''' <summary>
    ''' Index into frmGlobal.saveWindow for the persisted open flag, position and window state; it
    ''' keeps its default of 0 when the constructor receives a type other than 0 or 1.
    ''' </summary>
    Private windowNumber As Integer
    ''' <summary>
    ''' True until SetupFrame has built the controls; SetupWindow uses it to choose a full build or
    ''' a refresh, and compEnableCheckChanged ignores checkbox changes while it is True.
    ''' </summary>
    Private setupFlag As Boolean

    ''' <summary>
    ''' Selects the table in pComp and the branch of each Select Case in this form: 0 for MAP, 1 for
    ''' barometer.
    ''' </summary>
    Private myIndex As Integer
    ''' <summary>
    ''' frame(0) holds the factor grid, frame(1) the TPS axis grid and frame(2) the pressure axis
    ''' grid.
    ''' </summary>
    Private frame(2) As MyFrameBox
    Private WithEvents grid As MyOtherDataGridView
    Private WithEvents tpsGrid As MyOtherDataGridView
    Private WithEvents pressureGrid As MyOtherDataGridView
    Private compEnable As CheckBox
    ''' <summary>
    ''' Bounding rectangle of the current selection, filled by the FindMaxMinSelectedRegion routines
    ''' when an edit begins and read when the edit ends or a smooth command runs; the X variant sets
    ''' only the rows and the Y variant sets only the columns.
    ''' </summary>
    Private selectedRowMax As Integer
    Private selectedRowMin As Integer
    Private selectedColMax As Integer
    Private selectedColMin As Integer
    ''' <summary>
    ''' Records which grid last got focus so the smooth commands know what to act on; frmActivated
    ''' resets it to NO_GRID.
    ''' </summary>
    Private gridWithFocus As Byte
    Const NO_GRID As Integer = 0
    Const MAIN_GRID As Integer = 1
    Const MAP_GRID As Integer = 2
    Const TPS_GRID As Integer = 3

    ''' <summary>
    ''' Display-only status panel: column 0 holds labels and column 1 holds live values, with rows
    ''' addressed by the DATA_ROW constants below.
    ''' </summary>
    Private dataGrid As simpleGrid
    Const DATA_ROW_STATE As Integer = 0
    Const DATA_ROW_FACTOR As Integer = 1
    Const DATA_ROW_TPS As Integer = 2
    Const DATA_ROW_PRESSURE As Integer = 3
    Private tpsFormat As String
    Private pressureFormat As String
    Private gridFormat As String
    ''' <summary>
    ''' Passed to adjustCompXYArray to choose which axis array and grid an entry belongs to.
    ''' </summary>
    Const TPS_FLAG As Boolean = True
    Const MAP_FLAG As Boolean = False

    Private axisBackColor As Color
    Private myColor As Color


    Private afFrame As MyFrameBox
    Private afButton(2) As Button
    Private afLabel(2) As Label
    Private afText(2) As MyTextBox
    Private computeButton As Button

    ''' <summary>
    ''' Lookup indices of the live operating point: X values index pressure-axis entries and
    ''' factor-grid columns, Y values index TPS-axis entries and factor-grid rows.
    ''' </summary>
    Private lookupX1 As Byte
    Private lookupX2 As Byte
    Private lookupY1 As Byte
    Private lookupY2 As Byte
    ''' <summary>
    ''' Live pressure and TPS converted for direct comparison with the stored axis arrays.
    ''' </summary>
    Private pressureValue As Single
    Private tpsValue As Single
    Private xValue As Single
    Private yValue As Single
    ''' <summary>
    ''' Pixel position of the operating-point marker in the factor grid's client area; -10 places it
    ''' outside the visible area.
    ''' </summary>
    Private cursorDotX As Single
    Private cursorDotY As Single
    Dim PenB2 As New System.Drawing.Pen(Color.Blue, 2)
    ''' <summary>
    ''' Whether this table's compensation is enabled in engineData, refreshed by
    ''' updateDataGridValues; HighlightGrid and Grid_Paint do nothing while it is False.
    ''' </summary>
    Private myEnable As Boolean

#Region ""

    ''' <summary>
    ''' typeFlag 1 selects the barometer table and 0 the MAP table; any other value only sets a
    ''' caption, so myIndex then matches none of the later cases.
    ''' </summary>
    Public Sub New(ByVal typeFlag As Byte)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        myIndex = typeFlag

        Select Case typeFlag
            Case 1
                windowNumber = FormEnum.frmFuelBaroCompGrid
                Me.Text = "Barometer Compensation - Fuel (F: Baro)"

            Case 0
                windowNumber = FormEnum.frmFuelMapCompGrid
                Me.Text = "MAP Compensation - Fuel (F: MAP)"

            Case Else
                Me.Text = "Unknow Comp Grid"
        End Select

        ' Makes the first SetupWindow call build the controls rather than just refresh them.
        setupFlag = True

    End Sub

    ''' <summary>
    ''' Both known table types currently get the same marker color and background from frmGlobal.
    ''' SetupWindow and resetColor call this again so later changes to the global colors take
    ''' effect.
    ''' </summary>
    Public Sub setupColors()

        Select Case myIndex
            Case 0
                myColor = frmGlobal.FuelArrayMarkerColor(0)
                Me.BackColor = frmGlobal.FuelFormsBackGroundColor

            Case 1
                myColor = frmGlobal.FuelArrayMarkerColor(0)
                Me.BackColor = frmGlobal.FuelFormsBackGroundColor
            Case Else
                myColor = Color.Aquamarine
                Me.BackColor = Color.FromKnownColor(KnownColor.Control)
        End Select

        ' Background color for the two axis grids, which resetColor and enableGrid apply.
        axisBackColor = Color.FromKnownColor(KnownColor.SkyBlue)


    End Sub

   
    ''' <summary>
    ''' Tells frmGlobal which window has focus using the form enum for this table type.
    ''' </summary>
    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        Select Case myIndex
            Case 0
                frmGlobal.windowWithFocus = FormEnum.frmFuelMapCompGrid
            Case 1
                frmGlobal.windowWithFocus = FormEnum.frmFuelBaroCompGrid
            Case Else
                MsgBox("unknown Case")
        End Select
        ' Until the user clicks into one of the grids, a smooth command reports "No grid" instead
        ' of acting on an old selection.
        gridWithFocus = NO_GRID
    End Sub

    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
        frmGlobal.windowWithFocus = FormEnum.frmNone
    End Sub

    ''' <summary>
    ''' The open flag is cleared only when the user closes the window, so a close for another reason
    ''' leaves it set; the window state is saved in every case.
    ''' </summary>
    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing

        If e.CloseReason = Windows.Forms.CloseReason.UserClosing Then
            frmGlobal.saveWindow(windowNumber).open = False
        End If

        frmGlobal.saveWindow(windowNumber).windowState = Me.WindowState


        ' With overrideDisposeFlag set, the close is cancelled and the form is only hidden, so its
        ' controls survive and the next SetupWindow takes the refresh branch instead of
        ' rebuilding.
        If frmGlobal.overrideDisposeFlag Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Restores the saved position only when the form is in Normal state and fixes the client area
    ''' at 810x220, then applies the saved window state and shows the form.
    ''' </summary>
    Public Sub SetupWindow()
        frmGlobal.saveWindow(windowNumber).open = True

        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = frmGlobal.saveWindow(windowNumber).top
            Me.Left = frmGlobal.saveWindow(windowNumber).left
            Me.ClientSize = New System.Drawing.Point(810, 220)
        End If

        Me.WindowState = frmGlobal.saveWindow(windowNumber).windowState
        Me.Visible = True

        ' Colors must be set before SetupFrame because the cell styles it creates copy myColor.
        setupColors()

        ' The first call builds every control inside a layout suspension; later calls only refresh
        ' captions and formats through updateFrame. Both paths end in UpdateText to load the table
        ' values.
        If setupFlag Then
            Me.SuspendLayout()

            SetupFrame()
            setupFlag = False
            UpdateText()

            Me.ResumeLayout()

        Else
            updateFrame()
            UpdateText()
        End If

        Me.Visible = True

    End Sub

    ''' <summary>
    ''' Paints every factor and axis cell with the enabled colors, whatever state compEnable is in,
    ''' so any disabled coloring from enableGrid is overwritten.
    ''' </summary>
    Public Sub resetColor()
        Dim row As Integer
        Dim col As Integer

        setupColors()

        For col = 0 To grid.ColumnCount - 1
            For row = 0 To grid.RowCount - 1
                grid(col, row).Style.BackColor = myColor
            Next
        Next

        For col = 0 To tpsGrid.ColumnCount - 1
            For row = 0 To tpsGrid.RowCount - 1
                tpsGrid(col, row).Style.BackColor = axisBackColor
            Next
        Next

        For col = 0 To pressureGrid.ColumnCount - 1
            For row = 0 To pressureGrid.RowCount - 1
                pressureGrid(col, row).Style.BackColor = axisBackColor
            Next
        Next

    End Sub

    ''' <summary>
    ''' Saves bounds only in Normal state, so the bounds of a maximized or minimized window never
    ''' replace the restore position.
    ''' </summary>
    Public Sub SaveFormPosition()
        If Me.WindowState = FormWindowState.Normal Then
            frmGlobal.saveWindow(windowNumber).top = Me.Top
            frmGlobal.saveWindow(windowNumber).left = Me.Left
            frmGlobal.saveWindow(windowNumber).width = Me.Width
            frmGlobal.saveWindow(windowNumber).height = Me.Height
        End If
    End Sub

    ''' <summary>
    ''' WinForms raises ResizeEnd when the user finishes moving as well as resizing, so both actions
    ''' save the position.
    ''' </summary>
    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ResizeEnd
        SaveFormPosition()
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Creates every control once and lays it out. The factor grid is 4 rows by 8 columns to match
    ''' pComp's array(row, col), the TPS grid is one column of 4 and the pressure grid is one row of
    ''' 8. Handlers are attached here rather than with Handles where the control is created at run
    ''' time.
    ''' </summary>
    Private Sub SetupFrame()
        Dim col As Integer
        Dim row As Integer

        Me.Font = New System.Drawing.Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)

        frame(0) = New MyFrameBox
        Me.Controls.Add(frame(0))

        frame(1) = New MyFrameBox
        Me.Controls.Add(frame(1))

        frame(2) = New MyFrameBox
        Me.Controls.Add(frame(2))

        grid = New MyOtherDataGridView
        frame(0).Controls.Add(grid)
        With grid
            .RowCount = 4
            .ColumnCount = 8
            .RowHeadersVisible = False
            .ColumnHeadersVisible = False
            .Visible = True

            ' The default row height is read before any row is resized. An 8-column grid of
            ' 50-pixel columns gives a width of 50*8+8 = 408.
            Dim rowHeight As Single = .Rows(0).Height
            Dim colWidth As Single = 50

            .Size = New Drawing.Point(colWidth * 8 + 8, rowHeight * 4 + 8)

            ' Each cell gets its own style; enableGrid and HighlightGrid later override BackColor
            ' per cell.
            For col = 0 To grid.ColumnCount - 1
                grid.Columns(col).Width = colWidth
                For row = 0 To grid.RowCount - 1
                    grid(col, row).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    grid(col, row).Style.Format = "F0"
                    grid(col, row).Style.BackColor = myColor
                Next
            Next

        End With


        tpsGrid = New MyOtherDataGridView
        frame(1).Controls.Add(tpsGrid)
        With tpsGrid
            .RowCount = 4
            .ColumnCount = 1
            .RowHeadersVisible = False
            .ColumnHeadersVisible = False
            .Visible = True
            .ScrollBars = ScrollBars.None

            Dim rowHeight As Single = .Rows(0).Height
            Dim colWidth As Single = 105

            ' One 105-pixel column plus 5 pixels of border gives a width of 110, which fits in the
            ' 130-pixel frame(1).
            .Size = New Drawing.Point(colWidth + 5, rowHeight * 4 + 8)

            For col = 0 To .ColumnCount - 1
                .Columns(col).Width = colWidth
                For row = 0 To .RowCount - 1
                    .Item(col, row).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .Item(col, row).Style.Format = "F0"
                    .Item(col, row).Style.BackColor = myColor
                Next
            Next

        End With

        pressureGrid = New MyOtherDataGridView
        frame(2).Controls.Add(pressureGrid)
        With pressureGrid
            .RowCount = 1
            .ColumnCount = 8
            .RowHeadersVisible = False
            .ColumnHeadersVisible = False
            .Visible = True
            .ScrollBars = ScrollBars.None

            ' Uses the TPS grid's row height so the single pressure row matches the other grids'
            ' rows.
            Dim rowHeight As Single = tpsGrid.Rows(0).Height
            Dim colWidth As Single = 50

            ' Same 408-pixel width and 50-pixel columns as the factor grid, so each pressure entry
            ' sits directly under its factor column.
            .Size = New Drawing.Point(colWidth * 8 + 8, rowHeight + 8)

            For col = 0 To pressureGrid.ColumnCount - 1
                .Columns(col).Width = colWidth
                For row = 0 To pressureGrid.RowCount - 1
                    .Item(col, row).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .Item(col, row).Style.Format = "F0"
                    .Item(col, row).Style.BackColor = myColor
                Next
            Next

        End With

        compEnable = New CheckBox
        Me.Controls.Add(compEnable)
        compEnable.Text = "Enable"
        ' Attached by AddHandler because compEnable is created here; the handler itself checks
        ' setupFlag.
        AddHandler compEnable.CheckedChanged, AddressOf compEnableCheckChanged

        ' These handlers record which grid has focus and clear the selection in the other two
        ' grids.
        AddHandler grid.GotFocus, AddressOf gridGotFocus
        AddHandler tpsGrid.GotFocus, AddressOf tpsGridGotFocus
        AddHandler pressureGrid.GotFocus, AddressOf pressureGridGotFocus

        tpsGrid.ClearSelection()
        pressureGrid.ClearSelection()
        grid.ClearSelection()

        dataGrid = New simpleGrid
        Me.Controls.Add(dataGrid)

        Dim dataGridHeight As Single
        Dim dataGridWidth As Single
        With dataGrid
            .RowCount = 4
            .ColumnCount = 2
            .RowHeadersVisible = False
            .ColumnHeadersVisible = False
            .Visible = True
            .ScrollBars = ScrollBars.None
            ' The panel is disabled so it cannot be edited or focused; it only shows values
            ' written by code.
            .Enabled = False

            'set row height
            dataGridHeight = 0
            ' Four rows of 24 pixels plus 4 pixels of border make the panel 100 pixels high.
            For row = 0 To .RowCount - 1
                .Rows(row).Height = 24
                dataGridHeight = dataGridHeight + .Rows(row).Height
            Next
            dataGridHeight = dataGridHeight + 4

            .Columns(0).Width = 100
            .Columns(1).Width = 100

            dataGridWidth = 0
            ' Two 100-pixel columns plus one pixel each make the panel 202 pixels wide.
            For col = 0 To .ColumnCount - 1
                dataGridWidth = dataGridWidth + .Columns(col).Width + 1
            Next

            .ClearSelection()
            .Size = New Drawing.Point(dataGridWidth, dataGridHeight)


            For col = 0 To .ColumnCount - 1
                For row = 0 To .RowCount - 1
                    .Item(col, row).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .Item(col, row).Style.Format = "F0"
                    .Item(col, row).Style.BackColor = Color.Blue
                    .Item(col, row).Style.ForeColor = Color.White
                    .Item(col, row).Style.Font = New System.Drawing.Font("Arial", frmGlobal.fontSize10, FontStyle.Regular)
                    ' Selection colors match the normal colors, so a selected cell looks the same
                    ' as the others.
                    .Item(col, row).Style.SelectionBackColor = .Item(col, row).Style.BackColor
                    .Item(col, row).Style.SelectionForeColor = .Item(col, row).Style.ForeColor
                Next
            Next

        End With

        afFrame = New MyFrameBox
        Me.Controls.Add(afFrame)
        afFrame.Text = "Auto Fill"

        ' Index 0 is the pressure-axis button, Max label and Max text box, and index 1 is the TPS
        ' button, Min label and Min text box; the button's Tag carries this index to
        ' afbuttonClick.
        For row = 0 To 1
            afButton(row) = New Button
            afFrame.Controls.Add(afButton(row))
            afButton(row).AutoSize = True
            afButton(row).Font = New System.Drawing.Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
            afButton(row).Tag = row
            AddHandler afButton(row).Click, AddressOf afbuttonClick

            afText(row) = New MyTextBox
            afFrame.Controls.Add(afText(row))
            afText(row).Font = New System.Drawing.Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
            afText(row).TextAlign = HorizontalAlignment.Center
            ' Limits passed to the text box control for the auto-fill values.
            afText(row).myMaxValue = 30000
            afText(row).myMinValue = -30000

            afLabel(row) = New Label
            afFrame.Controls.Add(afLabel(row))
            afLabel(row).AutoSize = True
            afLabel(row).Font = New System.Drawing.Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
        Next

        computeButton = New Button
        afFrame.Controls.Add(computeButton)
        With computeButton
            .AutoSize = True
            .Text = "Factor based on" & vbCrLf & "MAP values"
            .TextAlign = ContentAlignment.MiddleCenter
            .Font = New System.Drawing.Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
            AddHandler .Click, AddressOf computeButtonClick
        End With

        afLabel(0).Text = "Max"
        afLabel(1).Text = "Min"
        ' Only the MAP table shows the button that fills factors from the MAP axis; on the
        ' barometer table it is hidden.
        Select Case myIndex
            Case 1
                afButton(0).Text = "Baro"
                computeButton.Visible = False

            Case 0
                afButton(0).Text = "MAP"
                computeButton.Visible = True
        End Select

        afButton(1).Text = "TPS"
        afButton(0).Width = 40
        afButton(1).Width = 40

        afText(0).Width = 65
        afText(1).Width = 65
        ' Default auto-fill range of 0 to 100.
        afText(0).Text = "100.0"
        afText(1).Text = "0.0"

        afLabel(0).Location = New System.Drawing.Point(10, 15)
        afLabel(1).Location = New System.Drawing.Point(10, 40)

        ' The text boxes are raised by frmGlobal.LabelToTextBoxOffset so their text lines up with
        ' the labels.
        afText(0).Location = New System.Drawing.Point(60, 15 - frmGlobal.LabelToTextBoxOffset)
        afText(1).Location = New System.Drawing.Point(60, 40 - frmGlobal.LabelToTextBoxOffset)

        afButton(0).Location = New Drawing.Point(afText(0).Right + 10, 20)
        afButton(1).Location = New Drawing.Point(afButton(0).Right + 10, afButton(0).Top)
        computeButton.Location = New Drawing.Point(afButton(1).Right + 10, afButton(1).Top - 5)

        ''''''set position of various objects on form
        compEnable.Location = New System.Drawing.Point(10, 10)
        dataGrid.Location = New System.Drawing.Point(10, compEnable.Bottom + 5)
        ' These locations are relative to each grid's own frame.
        tpsGrid.Location = New System.Drawing.Point(10, 20)
        pressureGrid.Location = New System.Drawing.Point(10, 20)
        grid.Location = New System.Drawing.Point(10, 20)

        ' frame(1) starts 10 pixels right of the status panel (x = 222 with the panel at 10..212)
        ' and is 130 pixels wide, ending at 352; frame(0) starts at 160 + 212 = 372, to the right
        ' of it.
        frame(1).Location = New System.Drawing.Point(dataGrid.Right + 10, 10)
        frame(0).Location = New System.Drawing.Point(160 + dataGrid.Right, 10)

        frame(0).Size = New System.Drawing.Point(grid.Width + 25, grid.Bottom + 10)
        frame(1).Size = New System.Drawing.Point(130, frame(0).Height)
        ' frame(2) has frame(0)'s left edge and width, which keeps the pressure columns aligned
        ' under the factor columns.
        frame(2).Location = New System.Drawing.Point(frame(0).Left, frame(0).Bottom + 10)
        frame(2).Size = New System.Drawing.Point(frame(0).Width, pressureGrid.Bottom + 10)

        afFrame.Location = New System.Drawing.Point(10, dataGrid.Bottom + 10)
        ' The auto-fill frame spans from the panel's left edge to frame(1)'s right edge, 352 - 10
        ' = 342 pixels.
        afFrame.Size = New System.Drawing.Point(frame(1).Right - dataGrid.Left, afText(1).Bottom + 10)

        ' Captions and format strings must exist before UpdateText formats any value.
        updateFrame()

    End Sub

    ''' <summary>
    ''' Sets frame captions and number formats; the pressure caption's unit follows
    ''' engineData.systemPressureType (0 for psi, otherwise kPa). SetupWindow also calls it on each
    ''' reopen so a unit change is picked up.
    ''' </summary>
    Public Sub updateFrame()
        If myIndex = 1 Or myIndex = 0 Then
            frame(0).Text = "Compensation Factor - Percent "
            gridFormat = "F1"
        Else
            frame(0).Text = "Compensation Factor - Degrees (Positive Degrees Advance Timing)  "
            gridFormat = "F1"
        End If


        If myIndex = 1 Then
            If frmGlobal.engineData.systemPressureType = 0 Then
                frame(2).Text = "Baro (psi) "
                pressureFormat = "F1"
            Else
                frame(2).Text = "Baro (kPa) "
                pressureFormat = "F1"
            End If
        End If

        If myIndex = 0 Then
            If frmGlobal.engineData.systemPressureType = 0 Then
                frame(2).Text = "MAP (psi) "
                pressureFormat = "F1"
            Else
                frame(2).Text = "MAP (kPa) "
                pressureFormat = "F1"
            End If
        End If

        frame(1).Text = "TPS (%) "
        tpsFormat = "F1"

    End Sub


    ''' <summary>
    ''' Loads the display from engineData, converting from ECU units through frmGlobal. Grid cells
    ''' are addressed (col, row) while the stored array is (row, col), so column c of row r shows
    ''' array(r, c).
    ''' </summary>
    Public Sub UpdateText()
        Dim col As Integer
        Dim row As Integer

        For col = 0 To grid.ColumnCount - 1
            For row = 0 To grid.RowCount - 1
                grid(col, row).Value = frmGlobal.EcuUnitsToPercent(frmGlobal.engineData.pComp(myIndex).array(row, col)).ToString(gridFormat)
            Next
        Next

        For row = 0 To tpsGrid.RowCount - 1
            tpsGrid(0, row).Value = frmGlobal.EcuUnitsToPercent(frmGlobal.engineData.pComp(myIndex).tpsArray(row)).ToString(tpsFormat)
        Next

        For col = 0 To pressureGrid.ColumnCount - 1
            pressureGrid(col, 0).Value = frmGlobal.EcuUnitsToPressure(frmGlobal.engineData.pComp(myIndex).pressureArray(col)).ToString(pressureFormat)
        Next

        ' Synchronizes the checkbox and grid enable colors before the live panel and highlight are
        ' refreshed.
        setupEnables()

        updateDataGridValues()
        updateDataGridText()

    End Sub

    Private Sub updateDataGridText()

        ' Column 0 holds fixed labels; the pressure label depends on the table type.
        dataGrid(0, DATA_ROW_STATE).Value = "State"
        dataGrid(0, DATA_ROW_FACTOR).Value = "Factor"
        dataGrid(0, DATA_ROW_TPS).Value = "TPS"
        Select Case myIndex
            Case 1
                dataGrid(0, DATA_ROW_PRESSURE).Value = "Barometer"
            Case 0
                dataGrid(0, DATA_ROW_PRESSURE).Value = "MAP"
        End Select

    End Sub


    ''' <summary>
    ''' Fills the panel's value column in one of three states: offline, enabled with live values, or
    ''' disabled. The factor is stored in tenths, so a stored 1053 is shown as "105.3 %".
    ''' </summary>
    Public Sub updateDataGridValues()
        Dim row As Integer
        Dim dValue As Single

        myEnable = False
        Select Case myIndex
            Case 0
                If frmGlobal.engineData.fuelCompMapEnable > 0 Then myEnable = True
            Case 1
                If frmGlobal.engineData.fuelCompBaroEnable > 0 Then myEnable = True
        End Select

        ' Every value is first set to "--" and then the state row is overwritten, so only the
        ' state is shown when offline or disabled.
        If frmGlobal.ecuOnline = False Then
            For row = 0 To dataGrid.RowCount - 1
                dataGrid(1, row).Value = "--"
            Next
            dataGrid(1, DATA_ROW_STATE).Value = "Offline"

        ElseIf myEnable Then
            dataGrid(1, DATA_ROW_STATE).Value = "Enabled"
            dataGrid(1, DATA_ROW_TPS).Value = Format(frmGlobal.realTimeData.tps.cal, frmGlobal.realTimeData.tps.format) & frmGlobal.realTimeData.tps.unit
            Select Case myIndex
                Case 1
                    dValue = frmGlobal.compFactors.barometerFuelComp / 10
                    dataGrid(1, DATA_ROW_FACTOR).Value = dValue.ToString("F1") & " %"
                    dataGrid(1, DATA_ROW_PRESSURE).Value = frmGlobal.realTimeData.barometer.cal.ToString(frmGlobal.realTimeData.barometer.format) & frmGlobal.realTimeData.barometer.unit

                Case 0
                    dValue = frmGlobal.compFactors.mapFuelComp / 10
                    dataGrid(1, DATA_ROW_FACTOR).Value = dValue.ToString("F1") & " %"
                    dataGrid(1, DATA_ROW_PRESSURE).Value = frmGlobal.realTimeData.map.cal.ToString(frmGlobal.realTimeData.map.format) & frmGlobal.realTimeData.map.unit
            End Select

        Else
            For row = 0 To dataGrid.RowCount - 1
                dataGrid(1, row).Value = "--"
            Next
            dataGrid(1, DATA_ROW_STATE).Value = "Disabled"

        End If

        ' Runs on every refresh; HighlightGrid inside it does nothing when offline or disabled,
        ' but the lookup indices are still recomputed.
        compALookup()


    End Sub

    ''' <summary>
    ''' When the table's sensor type is MAP_SENSOR_TYPE_NONE, the enable flag in engineData is
    ''' forced to 0 and the checkbox is locked. The checkbox then mirrors the stored flag.
    ''' </summary>
    Public Sub setupEnables()

        Debug.Print("setupEnables")

        Select Case myIndex
            Case 0
                If frmGlobal.engineData.mapSensorType = frmGlobal.MAP_SENSOR_TYPE_NONE Then
                    frmGlobal.engineData.fuelCompMapEnable = 0
                    compEnable.Enabled = False
                Else
                    compEnable.Enabled = True
                End If

                ' Setting Checked raises CheckedChanged; because that handler writes only when the
                ' value differs from engineData, mirroring the stored flag causes no write.
                If frmGlobal.engineData.fuelCompMapEnable = 0 Then
                    compEnable.Checked = False
                Else
                    compEnable.Checked = True
                End If

            Case 1
                If frmGlobal.engineData.barometerType = frmGlobal.MAP_SENSOR_TYPE_NONE Then
                    frmGlobal.engineData.fuelCompBaroEnable = 0
                    compEnable.Enabled = False
                Else
                    compEnable.Enabled = True
                End If

                If frmGlobal.engineData.fuelCompBaroEnable = 0 Then
                    compEnable.Checked = False
                Else
                    compEnable.Checked = True
                End If
        End Select

        ' Recolors and enables or disables the three grids to match the checkbox.
        enableGrid()

    End Sub

    ''' <summary>
    ''' Turns the checkbox into a 0 or 1 flag, stores it and sends the table only when it changed.
    ''' The fuel enables on frmSetup are refreshed if that form is visible, and the grids are
    ''' recolored in every case.
    ''' </summary>
    Private Sub compEnableCheckChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim checkFlag As Byte

        If Not setupFlag Then
            If compEnable.Checked Then
                checkFlag = 1
            Else
                checkFlag = 0
            End If

            Select Case myIndex
                Case 0
                    If Not frmGlobal.engineData.fuelCompMapEnable = checkFlag Then 'must to this as it may trigger an EndEdit event
                        frmGlobal.engineData.fuelCompMapEnable = checkFlag
                        frmEthernet.WriteCompB(myIndex)
                    End If
                    If frmSetup.Visible Then frmSetup.setupFuelEnables()

                Case 1
                    If Not frmGlobal.engineData.fuelCompBaroEnable = checkFlag Then
                        frmGlobal.engineData.fuelCompBaroEnable = checkFlag
                        frmEthernet.WriteCompB(myIndex)
                    End If
                    If frmSetup.Visible Then frmSetup.setupFuelEnables()

                Case Else
                    MsgBox("bad enable")
            End Select
            enableGrid()

        End If


    End Sub


#End Region


#Region " Grid Functions"


    ''' <summary>
    ''' The factor grid supports all three smoothing commands, so all three menu items are shown.
    ''' </summary>
    Private Sub gridGotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        tpsGrid.ClearSelection()
        pressureGrid.ClearSelection()
        gridWithFocus = MAIN_GRID
        menuSmooth.Visible = True
        menuSmoothC.Visible = True
        menuSmoothR.Visible = True

    End Sub

    ''' <summary>
    ''' The TPS axis is a single column, so only the column-smoothing item is shown.
    ''' </summary>
    Private Sub tpsGridGotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        grid.ClearSelection()
        pressureGrid.ClearSelection()
        gridWithFocus = TPS_GRID
        menuSmooth.Visible = False
        menuSmoothC.Visible = True
        menuSmoothR.Visible = False
    End Sub

    ''' <summary>
    ''' The pressure axis is a single row, so only the row-smoothing item is shown.
    ''' </summary>
    Private Sub pressureGridGotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        tpsGrid.ClearSelection()
        grid.ClearSelection()
        gridWithFocus = MAP_GRID
        menuSmooth.Visible = False
        menuSmoothC.Visible = False
        menuSmoothR.Visible = True
    End Sub

    ''' <summary>
    ''' The cell turns white while it is edited. The selection bounds are captured now, before the
    ''' edit, so the end-edit handler can apply the new value to the whole selected rectangle.
    ''' </summary>
    Private Sub Grid_CellBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles grid.CellBeginEdit
        grid(e.ColumnIndex, e.RowIndex).Style.BackColor = Color.White
        FindMaxMinSelectedRegion()
    End Sub

    ''' <summary>
    ''' Applies the typed value to every cell in the rectangle captured at begin-edit; for example,
    ''' with columns 2-4 and rows 1-2 selected, typing 110 sets all six cells to 110. The table is
    ''' sent once after the loop, and nothing is stored when Esc ended the edit.
    ''' </summary>
    Private Sub Grid_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grid.CellEndEdit
        Dim col As Integer
        Dim row As Integer

        Dim dValue As Single
        Dim pValue As Single

        ' The edit color is removed whether or not the edit is kept.
        grid(e.ColumnIndex, e.RowIndex).Style.BackColor = myColor

        If Not grid.myEscKeyPressedFlag Then
            Try

                dValue = CSng(grid(e.ColumnIndex, e.RowIndex).Value)
            Catch 'provide a defalt value
                ' If the text does not convert to a number, the stored value for the edited cell
                ' is used and the rectangle shrinks to that single cell. The cell is then only
                ' redrawn and the rest of the selection is left as it was.
                If myIndex = 0 Or myIndex = 1 Then
                    dValue = frmGlobal.EcuUnitsToPercent(frmGlobal.engineData.pComp(myIndex).array(e.RowIndex, e.ColumnIndex))
                Else
                    dValue = frmGlobal.EcuUnitsToAngle(frmGlobal.engineData.pComp(myIndex).array(e.RowIndex, e.ColumnIndex))
                End If
                selectedRowMin = e.RowIndex : selectedRowMax = e.RowIndex : selectedColMin = e.ColumnIndex : selectedColMax = e.ColumnIndex
            End Try
            For row = selectedRowMin To selectedRowMax
                For col = selectedColMin To selectedColMax
                    pValue = adjustCompArray(dValue, col, row)
                Next
            Next

            frmEthernet.WriteCompB(myIndex)

        End If

    End Sub

    ''' <summary>
    ''' Clamps a percentage to 0..500 (620 becomes 500 and -5 becomes 0), converts it to ECU units
    ''' and stores it. The cell then shows the value converted back from ECU units, so the grid
    ''' displays what the stored units actually represent. Returns the stored ECU value.
    ''' </summary>
    Private Function adjustCompArray(ByVal value As Single, ByVal col As Integer, ByVal row As Integer) As Int16
        Dim newEcuValue As Int16
        Dim newValue As Single

        If myIndex = 0 Or myIndex = 1 Then
            If value > 500 Then value = 500
            If value < 0 Then value = 0
            newEcuValue = frmGlobal.PercentToEcuUnits(value)
        End If

        frmGlobal.engineData.pComp(myIndex).array(row, col) = newEcuValue

        If myIndex = 0 Or myIndex = 1 Then
            newValue = frmGlobal.EcuUnitsToPercent(newEcuValue)
            grid(col, row).Value = newValue.ToString(gridFormat)
        Else
            newValue = frmGlobal.EcuUnitsToAngle(newEcuValue)
            grid(col, row).Value = newValue.ToString(gridFormat)
        End If

        adjustCompArray = newEcuValue

    End Function


    ''' <summary>
    ''' Computes the bounding box of all selected cells, so a non-contiguous selection of (col 1,
    ''' row 0) and (col 5, row 2) gives rows 0..2 and columns 1..5, including unselected cells
    ''' between them. With nothing selected the previous bounds are kept.
    ''' </summary>
    Private Sub FindMaxMinSelectedRegion()
        Dim row As Integer
        Dim col As Integer
        Dim index As Integer
        Dim cnt As Integer

        cnt = grid.GetCellCount(DataGridViewElementStates.Selected)
        If cnt <> 0 Then
            selectedRowMax = grid.SelectedCells(0).RowIndex
            selectedRowMin = grid.SelectedCells(0).RowIndex
            selectedColMax = grid.SelectedCells(0).ColumnIndex
            selectedColMin = grid.SelectedCells(0).ColumnIndex

            If cnt >= 2 Then
                For index = 1 To cnt - 1
                    row = grid.SelectedCells(index).RowIndex
                    col = grid.SelectedCells(index).ColumnIndex
                    If selectedRowMax < row Then selectedRowMax = row
                    If selectedRowMin > row Then selectedRowMin = row
                    If selectedColMax < col Then selectedColMax = col
                    If selectedColMin > col Then selectedColMin = col
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same bounding search over the TPS grid's rows; the column bounds are left unchanged.
    ''' </summary>
    Private Sub FindMaxMinSelectedRegionX()
        Dim index As Integer
        Dim cnt As Integer
        Dim row As Integer

        cnt = tpsGrid.GetCellCount(DataGridViewElementStates.Selected)
        If cnt <> 0 Then
            selectedRowMax = tpsGrid.SelectedCells(0).RowIndex
            selectedRowMin = tpsGrid.SelectedCells(0).RowIndex
            If cnt >= 2 Then
                For index = 1 To cnt - 1
                    row = tpsGrid.SelectedCells(index).RowIndex
                    If selectedRowMax < row Then selectedRowMax = row
                    If selectedRowMin > row Then selectedRowMin = row
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same bounding search over the pressure grid's columns; the row bounds are left unchanged.
    ''' </summary>
    Private Sub FindMaxMinSelectedRegionY()
        Dim index As Integer
        Dim cnt As Integer
        Dim col As Integer

        cnt = pressureGrid.GetCellCount(DataGridViewElementStates.Selected)
        If cnt <> 0 Then
            selectedColMax = pressureGrid.SelectedCells(0).ColumnIndex
            selectedColMin = pressureGrid.SelectedCells(0).ColumnIndex
            If cnt >= 2 Then
                For index = 1 To cnt - 1
                    col = pressureGrid.SelectedCells(index).ColumnIndex
                    If selectedColMax < col Then selectedColMax = col
                    If selectedColMin > col Then selectedColMin = col
                Next
            End If
        End If
    End Sub



    ''' <summary>
    ''' Interpolates linearly across the selection of the focused grid and then sends the table.
    ''' </summary>
    Public Sub Smooth()
        Dim col As Integer

        Select Case gridWithFocus
            Case NO_GRID
                MsgBox("No grid")

            Case MAIN_GRID
                FindMaxMinSelectedRegion()

                'check validity
                If selectedRowMax = selectedRowMin Then
                    SmoothRow(selectedRowMax, selectedColMin, selectedColMax)
                ElseIf selectedColMax = selectedColMin Then
                    SmoothCol(selectedColMax, selectedRowMin, selectedRowMax)
                Else
                    SmoothRow(selectedRowMin, selectedColMin, selectedColMax)
                    SmoothRow(selectedRowMax, selectedColMin, selectedColMax)
                    ' When the top and bottom rows are adjacent there are no interior rows, so the
                    ' column pass is skipped.
                    If selectedRowMin + 1 < selectedRowMax Then
                        For col = selectedColMin To selectedColMax
                            SmoothCol(col, selectedRowMin, selectedRowMax)
                        Next
                    End If
                End If
                frmEthernet.WriteCompB(myIndex)

            Case TPS_GRID
                FindMaxMinSelectedRegionX()
                SmoothTps(selectedRowMin, selectedRowMax)
                frmEthernet.WriteCompB(myIndex)

            Case MAP_GRID
                FindMaxMinSelectedRegionY()

                SmoothMap(selectedColMin, selectedColMax)
                frmEthernet.WriteCompB(myIndex)

            Case Else
                MsgBox("Unknown ")
        End Select

    End Sub

    ''' <summary>
    ''' Interpolates each selected row of the factor grid separately between its own first and last
    ''' selected cells. The axis grids get the same linear smoothing as in Smooth.
    ''' </summary>
    Public Sub SmoothR()
        Dim row As Integer

        Debug.Print("SmoothR " & gridWithFocus)

        Select Case gridWithFocus
            Case NO_GRID
                MsgBox("No grid")

            Case MAIN_GRID
                FindMaxMinSelectedRegion()
                For row = selectedRowMin To selectedRowMax
                    SmoothRow(row, selectedColMin, selectedColMax)
                Next
                frmEthernet.WriteCompB(myIndex)

            Case TPS_GRID
                FindMaxMinSelectedRegionX()
                SmoothTps(selectedRowMin, selectedRowMax)
                frmEthernet.WriteCompB(myIndex)

            Case MAP_GRID
                FindMaxMinSelectedRegionY()

                SmoothMap(selectedColMin, selectedColMax)
                frmEthernet.WriteCompB(myIndex)

            Case Else
                MsgBox("Unknown ")
        End Select

    End Sub

    ''' <summary>
    ''' Interpolates each selected column of the factor grid separately between its own top and
    ''' bottom selected cells.
    ''' </summary>
    Public Sub SmoothC()
        Dim col As Integer

        Select Case gridWithFocus
            Case NO_GRID
                MsgBox("No grid")

            Case MAIN_GRID
                FindMaxMinSelectedRegion()
                For col = selectedColMin To selectedColMax
                    SmoothCol(col, selectedRowMin, selectedRowMax)
                Next
                frmEthernet.WriteCompB(myIndex)

            Case TPS_GRID
                FindMaxMinSelectedRegionX()
                SmoothTps(selectedRowMin, selectedRowMax)
                frmEthernet.WriteCompB(myIndex)

            Case MAP_GRID
                FindMaxMinSelectedRegionY()

                SmoothMap(selectedColMin, selectedColMax)
                frmEthernet.WriteCompB(myIndex)

            Case Else
                MsgBox("Unknown ")
        End Select
    End Sub

    ''' <summary>
    ''' Reads the two end values from the displayed cell text and rewrites every cell between them
    ''' on a straight line, including the ends, through adjustCompArray's clamp. For example, rows
    ''' 0..3 with 100 at the top and 130 at the bottom give a delta of 10 and values 100, 110, 120,
    ''' 130. A span of one cell does nothing.
    ''' </summary>
    Private Sub SmoothCol(ByVal col As Integer, ByVal rowMin As Integer, ByVal rowMax As Integer)
        Dim row As Integer
        Dim dValue As Single
        Dim startValue As Single
        Dim delta As Single
        Dim index As Integer

        index = rowMax - rowMin
        If index <> 0 Then
            dValue = CSng(grid(col, rowMax).Value)
            startValue = CSng(grid(col, rowMin).Value)
            delta = (dValue - startValue) / index

            For row = rowMin To rowMax
                dValue = startValue + (delta * (row - rowMin))
                adjustCompArray(dValue, col, row)
            Next
        End If
    End Sub


    ''' <summary>
    ''' Row version of SmoothCol: interpolates across columns colMin..colMax of one row using the
    ''' displayed end values.
    ''' </summary>
    Private Sub SmoothRow(ByVal row As Integer, ByVal colMin As Integer, ByVal colMax As Integer)
        Dim col As Integer
        Dim dValue As Single
        Dim startValue As Single
        Dim delta As Single
        Dim index As Integer

        index = colMax - colMin
        If index <> 0 Then
            dValue = CSng(grid(colMax, row).Value)
            startValue = CSng(grid(colMin, row).Value)
            delta = (dValue - startValue) / index

            For col = colMin To colMax
                dValue = startValue + (delta * (col - colMin))
                adjustCompArray(dValue, col, row)
            Next
        End If
    End Sub


    ''' <summary>
    ''' Linear interpolation down the TPS axis. Each value goes through adjustCompXYArray with the
    ''' ordering check, which compares it with the neighbouring entries stored at that moment.
    ''' </summary>
    Private Sub SmoothTps(ByVal rowMin As Integer, ByVal rowMax As Integer)
        Dim row As Integer
        Dim dValue As Single
        Dim startValue As Single
        Dim delta As Single
        Dim index As Integer

        Debug.Print("SmoothTps" & rowMin & " " & rowMax)

        index = rowMax - rowMin
        If index <> 0 Then
            dValue = CSng(tpsGrid(0, rowMax).Value)
            startValue = CSng(tpsGrid(0, rowMin).Value)
            delta = (dValue - startValue) / index

            For row = rowMin To rowMax
                dValue = startValue + (delta * (row - rowMin))
                adjustCompXYArray(dValue, row, TPS_FLAG)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Linear interpolation along the pressure axis; doNotCheckFlag is passed, so the entries are
    ''' stored without the increasing-order check.
    ''' </summary>
    Private Sub SmoothMap(ByVal colMin As Integer, ByVal colMax As Integer)
        Dim col As Integer
        Dim dValue As Single
        Dim startValue As Single
        Dim delta As Single
        Dim index As Integer

        index = colMax - colMin
        If index <> 0 Then
            dValue = CSng(pressureGrid(colMax, 0).Value)
            startValue = CSng(pressureGrid(colMin, 0).Value)
            delta = (dValue - startValue) / index

            For col = colMin To colMax
                dValue = startValue + (delta * (col - colMin))
                adjustCompXYArray(dValue, col, MAP_FLAG, True)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Gives every row of each factor column the same value: psi2kpa applied to that column's
    ''' pressure-axis entry, divided by 10. The array is written directly rather than through the
    ''' grid, so UpdateText is needed to show the result.
    ''' </summary>
    Private Sub computeButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim delta As Single
        Dim index As Integer
        Dim row As Integer

        For index = 0 To pressureGrid.ColumnCount - 1
            delta = frmGlobal.psi2kpa(frmGlobal.engineData.pComp(myIndex).pressureArray(index)) / 10
            For row = 0 To tpsGrid.RowCount - 1
                frmGlobal.engineData.pComp(myIndex).array(row, index) = delta
            Next
        Next
        frmEthernet.WriteCompB(myIndex)

        UpdateText()

    End Sub

    Private Sub menuSmooth_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuSmooth.Click
        Me.Smooth()
    End Sub

#End Region

#Region "TPS Grid"

    ''' <summary>
    ''' Same begin-edit handling as the factor grid: the cell turns white and the selected TPS rows
    ''' are captured for the end-edit handler.
    ''' </summary>
    Private Sub xGrid_CellBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles tpsGrid.CellBeginEdit
        tpsGrid(e.ColumnIndex, e.RowIndex).Style.BackColor = Color.White
        FindMaxMinSelectedRegionX()
    End Sub

    ''' <summary>
    ''' Applies the typed TPS value to each selected row through adjustCompXYArray, which may reject
    ''' entries that break the decreasing order. A value that does not convert falls back to the
    ''' stored entry and limits the change to the edited row.
    ''' </summary>
    Private Sub xGrid_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles tpsGrid.CellEndEdit
        Dim dataValue As Single
        Dim row As Integer

        tpsGrid(0, e.RowIndex).Style.BackColor = axisBackColor

        If Not tpsGrid.myEscKeyPressedFlag Then
            Try
                dataValue = CSng(tpsGrid(0, e.RowIndex).Value)
            Catch
                dataValue = frmGlobal.EcuUnitsToPercent(frmGlobal.engineData.pComp(myIndex).tpsArray(e.RowIndex))
                selectedRowMin = e.RowIndex : selectedRowMax = e.RowIndex
            End Try
            For row = selectedRowMin To selectedRowMax
                adjustCompXYArray(dataValue, row, TPS_FLAG)
            Next
            frmEthernet.WriteCompB(myIndex)

        End If

    End Sub


#End Region

#Region "Map Grid"
    ''' <summary>
    ''' The cell turns white and the selected pressure columns are captured for the end-edit
    ''' handler.
    ''' </summary>
    Private Sub yGrid_CellBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles pressureGrid.CellBeginEdit
        pressureGrid(e.ColumnIndex, e.RowIndex).Style.BackColor = Color.White
        FindMaxMinSelectedRegionY()
    End Sub

    ''' <summary>
    ''' Applies the typed pressure value to each selected column with the increasing-order check. A
    ''' value that does not convert falls back to the stored entry and limits the change to the
    ''' edited column.
    ''' </summary>
    Private Sub yGrid_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles pressureGrid.CellEndEdit
        Dim dataValue As Single
        Dim col As Integer
        pressureGrid(e.ColumnIndex, 0).Style.BackColor = axisBackColor

        If Not pressureGrid.myEscKeyPressedFlag Then
            Try
                dataValue = CSng(pressureGrid(e.ColumnIndex, 0).Value)
            Catch
                dataValue = frmGlobal.EcuUnitsToPressure(frmGlobal.engineData.pComp(myIndex).pressureArray(e.ColumnIndex))
                selectedColMin = e.ColumnIndex : selectedColMax = e.ColumnIndex
            End Try
            For col = selectedColMin To selectedColMax
                adjustCompXYArray(dataValue, col, MAP_FLAG)
            Next
            frmEthernet.WriteCompB(myIndex)
        End If

    End Sub

    ''' <summary>
    ''' Converts an axis value to ECU units and stores it only if ordering holds: the TPS axis must
    ''' fall as the index rises and the pressure axis must rise. Comparisons are strict, so a value
    ''' equal to a neighbour is rejected. For example, with a stored TPS axis of 1000, 700, 400, 0,
    ''' entry 1 accepts 800 but rejects 1100. A rejected entry shows a message and the cell is
    ''' redrawn from the stored value. doNotCheckFlag skips the check for callers that rewrite
    ''' entries one after another while a neighbour may still hold its old value.
    ''' </summary>
    Private Sub adjustCompXYArray(ByVal value As Single, ByVal index As Integer, ByVal flag As Boolean, Optional ByVal doNotCheckFlag As Boolean = False)
        Dim checkFlag As Boolean
        Dim ecuValue As Int16
        Dim num As Byte
        Dim index1 As Integer
        Dim value1 As Single

        If flag Then
            ecuValue = frmGlobal.PercentToEcuUnits(value)
        Else
            ecuValue = frmGlobal.PressureToEcuUnits(value)
        End If

        checkFlag = False

        index1 = myIndex
        If flag Then
            ' The last index comes from the array bound; index 0 is compared with element 1, index
            ' num with element num-1, and any other index with both neighbours.
            num = UBound(frmGlobal.engineData.pComp(index1).tpsArray)
            If index = 0 Then
                If ecuValue > frmGlobal.engineData.pComp(index1).tpsArray(1) Then
                    checkFlag = True
                End If
            ElseIf index = num Then
                If ecuValue < frmGlobal.engineData.pComp(index1).tpsArray(num - 1) Then 'index is zero based array
                    checkFlag = True
                End If
            Else
                If ecuValue < frmGlobal.engineData.pComp(index1).tpsArray(index - 1) And ecuValue > frmGlobal.engineData.pComp(index1).tpsArray(index + 1) Then
                    checkFlag = True
                End If
            End If

            If doNotCheckFlag Then checkFlag = True

            If checkFlag Then
                frmGlobal.engineData.pComp(index1).tpsArray(index) = ecuValue
                value1 = frmGlobal.EcuUnitsToPercent(frmGlobal.engineData.pComp(myIndex).tpsArray(index))
                tpsGrid(0, index).Value = value1.ToString(tpsFormat)
            Else
                frmMain.myMsgBox("TPS axis must be decreasing", myMsgBoxType.Ok)
                value1 = frmGlobal.EcuUnitsToPercent(frmGlobal.engineData.pComp(myIndex).tpsArray(index))
                tpsGrid(0, index).Value = value1.ToString(tpsFormat)
            End If

        Else 'if flag = false
            ' Mirror of the TPS branch with the comparisons reversed for an increasing axis.
            num = UBound(frmGlobal.engineData.pComp(index1).pressureArray)
            If index = 0 Then
                If ecuValue < frmGlobal.engineData.pComp(index1).pressureArray(1) Then
                    checkFlag = True
                End If
            ElseIf index = num Then
                If ecuValue > frmGlobal.engineData.pComp(index1).pressureArray(num - 1) Then
                    checkFlag = True
                End If
            Else
                If ecuValue > frmGlobal.engineData.pComp(index1).pressureArray(index - 1) And ecuValue < frmGlobal.engineData.pComp(index1).pressureArray(index + 1) Then
                    checkFlag = True
                End If
            End If

            If doNotCheckFlag Then checkFlag = True

            If checkFlag Then
                frmGlobal.engineData.pComp(index1).pressureArray(index) = ecuValue
                value1 = frmGlobal.EcuUnitsToPressure(frmGlobal.engineData.pComp(myIndex).pressureArray(index))
                pressureGrid(index, 0).Value = value1.ToString(pressureFormat)
            Else
                frmMain.myMsgBox("MAP axis must be increasing", myMsgBoxType.Ok)
                value1 = frmGlobal.EcuUnitsToPressure(frmGlobal.engineData.pComp(myIndex).pressureArray(index))
                pressureGrid(index, 0).Value = value1.ToString(pressureFormat)
            End If
        End If
    End Sub


#End Region

    ''' <summary>
    ''' Enables and colors the three grids from the checkbox: the normal colors when it is checked,
    ''' and frmGlobal.DISABLE_COLOR with the grids disabled when it is not.
    ''' </summary>
    Private Sub enableGrid()
        Dim col As Integer
        Dim row As Integer
        Dim gridColor As Color
        Dim axisColor As Color
        Dim enableFlag As Boolean


        If compEnable.Checked Then
            gridColor = myColor
            axisColor = axisBackColor
            enableFlag = True
        Else
            gridColor = frmGlobal.DISABLE_COLOR
            axisColor = frmGlobal.DISABLE_COLOR
            enableFlag = False
        End If

        With grid
            .Enabled = enableFlag
            For col = 0 To .ColumnCount - 1
                For row = 0 To .RowCount - 1
                    .Item(col, row).Style.BackColor = gridColor
                Next
            Next
        End With

        With tpsGrid
            .Enabled = enableFlag
            For col = 0 To .ColumnCount - 1
                For row = 0 To .RowCount - 1
                    .Item(col, row).Style.BackColor = axisColor
                Next
            Next
        End With

        With pressureGrid
            .Enabled = enableFlag
            For col = 0 To .ColumnCount - 1
                For row = 0 To .RowCount - 1
                    .Item(col, row).Style.BackColor = axisColor
                Next
            Next
        End With

    End Sub

    Private Sub menuSmoothR_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuSmoothR.Click
        SmoothR()
    End Sub

    Private Sub menuSmoothC_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuSmoothC.Click
        SmoothC()
    End Sub

    ''' <summary>
    ''' Fills an axis with evenly spaced values between the Min and Max boxes and then redraws and
    ''' sends the table. The TPS button (Tag 1) writes 4 entries falling from max to min, so 100 and
    ''' 0 give 100, 66.7, 33.3, 0. The pressure button writes 8 entries rising from min to max, in
    ''' steps of (max-min)/7. The counts 3 and 7 are the last indices of 4- and 8-entry axes.
    ''' </summary>
    Private Sub afbuttonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim flag As Integer
        Dim delta As Single
        Dim num As Integer
        Dim axis As Single
        Dim max As Single
        Dim min As Single
        Dim index As Integer

        flag = DirectCast(sender, Button).Tag
        min = CSng(afText(1).SingleValue)
        max = CSng(afText(0).SingleValue)

        ' An equal or inverted range is refused with a message and nothing is changed.
        If min < max Then
            If flag = 1 Then
                num = 3
                delta = (min - max) / num
                For index = 0 To num
                    axis = max + (delta * index)
                    ' Ordering checks are skipped because neighbours still hold old values while
                    ' the axis is rewritten in sequence.
                    adjustCompXYArray(axis, index, TPS_FLAG, True)
                Next
            Else
                num = 7
                delta = (max - min) / num
                For index = 0 To num
                    axis = min + (delta * index)
                    adjustCompXYArray(axis, index, MAP_FLAG, True)
                Next
            End If
            UpdateText()
            frmEthernet.WriteCompB(myIndex)
        Else
            frmMain.myMsgBox("min must be less than max", myMsgBoxType.Ok)
        End If
    End Sub


    ''' <summary>
    ''' Finds the factor cells bracketing the live operating point and marks them.
    ''' HighlightGrid(True) runs first, while the lookup indices still hold the previous point, so
    ''' the old four cells are repainted aquamarine before the new ones are marked red.
    ''' </summary>
    Private Sub compALookup()
        Dim index As Integer
        Dim ps As Byte
        Dim ts As Byte


        HighlightGrid(True)

        ps = 7
        ts = 3
        lookupX1 = 0
        lookupX2 = 0
        lookupY1 = 0
        lookupY2 = 0

        Select Case myIndex
            Case 1
                pressureValue = frmGlobal.PressureToEcuUnits(frmGlobal.realTimeData.barometer.cal)
            Case 0
                pressureValue = frmGlobal.PressureToEcuUnits(frmGlobal.realTimeData.map.cal)
        End Select

        ' Live TPS is multiplied by 10 before it is compared with the TPS axis entries.
        tpsValue = frmGlobal.realTimeData.tps.cal * 10


        ' X1 ends as the last pressure index whose entry is below the live value and X2 as the
        ' next index. With an axis of 20, 40, 60, ... and a value of 50, X1 = 1 and X2 = 2. A
        ' value above every entry gives 7 and 8, and X2 is then clamped to 7. A value at or below
        ' every entry leaves both at 0.
        For index = 0 To ps
            If pressureValue > frmGlobal.engineData.pComp(myIndex).pressureArray(index) Then
                lookupX1 = index
                lookupX2 = index + 1
            End If
        Next
        If lookupX2 > ps Then lookupX2 = ps


        ' Because the TPS axis decreases, Y1 ends as the last index whose entry exceeds the live
        ' value. With an axis of 1000, 700, 400, 0 and a scaled TPS of 500, entries 0 and 1 exceed
        ' it, so Y1 = 1 and Y2 = 2; Y2 is clamped to the last row.
        For index = 0 To ts
            If tpsValue < frmGlobal.engineData.pComp(myIndex).tpsArray(index) Then
                lookupY1 = index
                lookupY2 = index + 1
            End If
        Next
        If lookupY2 > ts Then lookupY2 = ts

        HighlightGrid(False)
    End Sub

    ''' <summary>
    ''' Colors the up to four factor cells at columns X1/X2 and rows Y1/Y2: aquamarine when clearing
    ''' and red when marking. When the two indices on an axis are equal, fewer distinct cells are
    ''' touched. It does nothing while offline or disabled, and after coloring it recomputes the
    ''' marker position.
    ''' </summary>
    Private Sub HighlightGrid(ByVal backGroundFlag As Boolean)

        Dim highlightColor As Drawing.Color

        If frmGlobal.ecuOnline = False Then Exit Sub

        If Not myEnable Then Exit Sub

        Me.SuspendLayout()

        If backGroundFlag Then
            highlightColor = Drawing.Color.Aquamarine
        Else
            highlightColor = Drawing.Color.Red
        End If


        grid.Item(lookupX1, lookupY1).Style.BackColor = highlightColor
        grid.Item(lookupX1, lookupY2).Style.BackColor = highlightColor
        grid.Item(lookupX2, lookupY1).Style.BackColor = highlightColor
        grid.Item(lookupX2, lookupY2).Style.BackColor = highlightColor

        updateCursorDot()

        Me.ResumeLayout()

    End Sub

    ''' <summary>
    ''' Places the marker between the centers of the bracketing cells. aLeft and bLow point one cell
    ''' past X1 and Y1, so subtracting 1.5 cell widths from that cell's right edge gives the center
    ''' of column X1, and the Y base is the center of row Y1+1.
    ''' </summary>
    Private Sub updateCursorDot()
        Dim aLeft As Byte
        Dim bLow As Byte
        Dim valueX As Single
        Dim div1X As Single
        Dim div2X As Single
        Dim delX As Single
        Dim fracX As Single
        Dim valueY As Single
        Dim div1Y As Single
        Dim div2Y As Single
        Dim delY As Single
        Dim fracY As Single
        Dim cellWidth As Single
        Dim cellHeight As Single
        Dim rec As System.Drawing.Rectangle

        aLeft = lookupX1 + 1

        bLow = lookupY1 + 1

        cellWidth = grid.Columns(2).Width
        cellHeight = grid.Rows(2).Height

        delX = grid.RowHeadersWidth + cellWidth * aLeft
        delY = grid.ColumnHeadersHeight + cellHeight * bLow

        ' When aLeft or bLow is past the last column or row, the last cell is used instead and the
        ' offset is adjusted by one cell so the base still lands on the same center; for example,
        ' X1 = 7 uses column 7 and subtracts half a width.
        If aLeft < grid.ColumnCount And bLow < grid.RowCount Then
            rec = grid.GetCellDisplayRectangle(aLeft, bLow, True)
            delX = rec.Left + rec.Width - (cellWidth * 3.0! / 2.0!)
            delY = rec.Top + rec.Height - (cellHeight / 2.0!)
        ElseIf aLeft >= grid.ColumnCount And bLow < grid.RowCount Then
            rec = grid.GetCellDisplayRectangle(aLeft - 1, bLow, True)
            delX = rec.Left + rec.Width - (cellWidth * 1.0! / 2.0!)
            delY = rec.Top + rec.Height - (cellHeight / 2.0!)
        ElseIf aLeft < grid.ColumnCount And bLow >= grid.RowCount Then
            rec = grid.GetCellDisplayRectangle(aLeft, bLow - 1, True)
            delX = rec.Left + rec.Width - (cellWidth * 3.0! / 2.0!)
            delY = rec.Top + rec.Height + cellHeight / 2.0!
        Else
            rec = grid.GetCellDisplayRectangle(aLeft - 1, bLow - 1, True)
            delX = rec.Left + rec.Width - (cellWidth * 1.0! / 2.0!)
            delY = rec.Top + rec.Height + cellHeight / 2.0!
        End If

        valueX = pressureValue
        div1X = frmGlobal.engineData.pComp(myIndex).pressureArray(lookupX1)
        div2X = frmGlobal.engineData.pComp(myIndex).pressureArray(lookupX2)
        ' The X fraction runs from 0 at X1's center to one cell width at X2's center; for example,
        ' entries 400 and 600 with a value of 450 give 0.25 * 50 = 12.5 pixels.
        If div2X = div1X Then
            fracX = 0
        Else
            fracX = (valueX - div1X) / (div2X - div1X)
            fracX = fracX * cellWidth
            ' A rectangle starting at x = 0 moves the marker to 5 pixels from the grid's left
            ' edge.
            If rec.X = 0 Then
                fracX = -delX + 5
            End If

        End If
        delX = delX + fracX

        valueY = tpsValue
        div1Y = frmGlobal.engineData.pComp(myIndex).tpsArray(lookupY1)
        div2Y = frmGlobal.engineData.pComp(myIndex).tpsArray(lookupY2)
        ' The Y offset runs from 0 at row Y1+1's center up to minus one cell height at Y1's
        ' center; equal entries, as when Y2 is clamped, use the full cell height.
        If div2Y = div1Y Then
            fracY = -cellHeight
        Else
            fracY = -(valueY - div2Y) / (div1Y - div2Y)
            fracY = fracY * cellHeight
        End If
        delY = delY + fracY

        ' GetCellDisplayRectangle returns an empty rectangle for a cell that is not displayed, so
        ' a rectangle near the origin moves the marker to -10, outside the visible area.
        If rec.X < 2 Then
            cursorDotX = -10
        Else
            cursorDotX = delX
        End If

        If rec.Y < 2 Then
            cursorDotY = -10
        Else
            cursorDotY = delY
        End If


    End Sub

    ''' <summary>
    ''' Draws a 10-pixel blue X centered on the last position computed by updateCursorDot, only
    ''' while the ECU is online and this table's compensation is enabled.
    ''' </summary>
    Private Sub Grid_Paint(sender As Object, e As PaintEventArgs) Handles grid.Paint
        If frmGlobal.ecuOnline Then

            If myEnable Then
                e.Graphics.DrawLine(PenB2, cursorDotX - 5, cursorDotY - 5, cursorDotX + 5, cursorDotY + 5)
                e.Graphics.DrawLine(PenB2, cursorDotX - 5, cursorDotY + 5, cursorDotX + 5, cursorDotY - 5)
            End If

        End If

    End Sub

End Class
