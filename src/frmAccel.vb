''' <summary>
''' Shows the accel and decel fuel compensation settings held in frmGlobal.engineData for editing,
''' next to a read-only panel of live accel values filled by displayAccel. Load runs setupForm,
''' which builds the controls once. SetupWindow then sets the unit names with updateType, copies
''' engineData into the controls with loadData and colours the rows from the two enables, so the
''' form must have been shown before those calls reach the controls. Each edit handler converts the
''' shown value back to ECU units, writes engineData only when the stored value differs, and sends
''' it through frmEthernet. Grid and text edits then reload the controls. The shared setupFlag keeps
''' the combo, text and check handlers and moveForm quiet while controls are filled, and getArray,
''' getKind and isDecelRow map a grid and row to its array, its unit and its enable.
''' </summary>
Public Class frmAccel
    ''' <summary>
    ''' Index into frmGlobal.saveWindow, and the value written to windowWithFocus while this form is
    ''' active; taken from frmAccelWindowNumber in New.
    ''' </summary>
    Private windowNumber As Integer
    ''' <summary>
    ''' While True, the change handlers and moveForm do nothing, so filling the controls from
    ''' engineData sends nothing to the unit.
    ''' </summary>
    Private setupFlag As Boolean = True
    ''' <summary>
    ''' colorRows paints enabled rate and axis rows in the axis colours and enabled percent and time
    ''' rows in the grid colours; disabled rows take DISABLE_COLOR instead.
    ''' </summary>
    Private axisForeColor As Color
    Private axisBackColor As Color
    Private gridForeColor As Color
    Private gridBackColor As Color

    ''' <summary>
    ''' Index into myGrid and frame, and each grid's Tag. Row 0 of every grid is its axis. The base
    ''' grid holds accel rate, accel comp, decel rate and decel comp; the others hold the axis, the
    ''' accel row and the decel row, since decel shares the accel time, load, temperature and rpm
    ''' axes.
    ''' </summary>
    Const GRID_BASE = 0
    Const GRID_TIME = 1
    Const GRID_LOAD = 2
    Const GRID_TEMP = 3
    Const GRID_RPM = 4

    ''' <summary>
    ''' How a row is shown; also the index into kindFormat.
    ''' </summary>
    Const KIND_RATE = 0
    Const KIND_PERCENT = 1
    Const KIND_TIME = 2
    Const KIND_RPM = 3
    Const KIND_LOAD = 4
    Const KIND_TEMP = 5
    ''' <summary>
    ''' Indexed by the KIND_ constants, so the order must match them; for example KIND_TIME picks
    ''' "F2", so a time of 0.5 s shows as "0.50".
    ''' </summary>
    Private ReadOnly kindFormat() As String = {"F0", "F1", "F2", "F0", "F1", "F1"}

    ''' <summary>
    ''' Rows of dataGrid. Column 0 holds the label and column 1 the live value.
    ''' </summary>
    Const DATA_ROW_INPUT = 0
    Const DATA_ROW_RATE = 1
    Const DATA_ROW_RATE_PEAK = 2
    Const DATA_ROW_BASE = 3
    Const DATA_ROW_TIME = 4
    Const DATA_ROW_LOAD = 5
    Const DATA_ROW_TEMP_COMP = 6
    Const DATA_ROW_RPM_COMP = 7
    Const DATA_ROW_RPM = 8
    Const DATA_ROW_TEMP = 9
    Const DATA_ROW_FUEL_COMP = 10
    ''' <summary>
    ''' This is the last of twelve rows, and setupForm sets dataGrid.RowCount to 12 to match, so a
    ''' new row needs both changed.
    ''' </summary>
    Const DATA_ROW_FUEL_COMP_PEAK = 11

    ''' <summary>
    ''' Disabled in setupForm, so the user cannot edit it; column 1 is written only by displayAccel,
    ''' column 0 by setupForm and updateType.
    ''' </summary>
    Private dataGrid As simpleGrid
    Private settingsFrame As MyFrameBox
    Private accelEnable As CheckBox
    Private decelEnable As CheckBox
    ''' <summary>
    ''' Type, temperature sensor and filter; the Tag of each is its index.
    ''' </summary>
    Dim myCombo(2) As MyComboBox
    Dim comboLabel(2) As Label
    ''' <summary>
    ''' 0 is the accel minimum input (accelMinLoad), 1 the decel minimum rpm.
    ''' </summary>
    Dim myText(1) As MyTextBox
    Dim textLabel(1) As Label
    ''' <summary>
    ''' frame(i) holds myGrid(i), both indexed by the GRID_ constants, and moveForm sizes each frame
    ''' from its grid.
    ''' </summary>
    Dim frame(4) As MyFrameBox
    Dim myGrid(4) As simpleGrid

    ''' <summary>
    ''' The colours are set here so that they exist before SetupWindow runs colorRows, which reads
    ''' them.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        Me.Text = "Accel / Decel Compensation"
        windowNumber = frmAccelWindowNumber
        Me.DoubleBuffered = True

        axisBackColor = Color.SkyBlue
        axisForeColor = Color.Black
        gridBackColor = Color.Aquamarine
        gridForeColor = Color.Black
    End Sub
    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        frmGlobal.windowWithFocus = windowNumber
    End Sub
    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        ' The form no longer has focus, so 0 is written in place of windowNumber.
        frmGlobal.windowWithFocus = 0
    End Sub
    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Only a user close clears the open flag, while the window state is saved either way.
        If e.CloseReason = CloseReason.UserClosing Then
            frmGlobal.saveWindow(windowNumber).open = False
        End If
        ' Stored as an Integer; SetupWindow casts it back to FormWindowState when the window is
        ' opened again.
        frmGlobal.saveWindow(windowNumber).windowState = CInt(Me.WindowState)

        ' When the close is cancelled the form is only hidden, so the controls built by setupForm
        ' survive and Load does not run again on the next SetupWindow.
        If frmGlobal.overrideDisposeFlag = True Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub
    Public Sub SetupWindow()
        frmGlobal.saveWindow(windowNumber).open = True

        ' Position is restored only while the form is in the Normal state; the client size is
        ' fixed at 800 x 565, and only top and left are read from saveWindow.
        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = frmGlobal.saveWindow(windowNumber).top
            Me.Left = frmGlobal.saveWindow(windowNumber).left
            Me.ClientSize = New Point(800, 565)
        End If
        Me.WindowState = CType(frmGlobal.saveWindow(windowNumber).windowState, FormWindowState)

        ' Showing the form raises Load the first time, and Load creates the controls that are
        ' filled below.
        Me.Visible = True

        ' Kept True while the controls are filled, so the calls below send nothing and moveForm is
        ' not run part way through.
        setupFlag = True
        Call updateType()
        Call loadData()
        Call setupAccelEnables()
        Call setupDecelEnables()
        setupFlag = False
        ' Run only after setupFlag is cleared, because moveForm does nothing while it is set.
        Call moveForm()
        ' Called last, once the data is in place, so that no cell of the five edit grids shows as
        ' current or selected; dataGrid is not touched.
        Call clearAllGrids()
    End Sub
    Private Sub clearAllGrids()
        Dim i As Integer
        For i = 0 To UBound(myGrid)
            myGrid(i).CurrentCell = Nothing
            myGrid(i).ClearSelection()
        Next
    End Sub
    ''' <summary>
    ''' Only a Normal window is recorded, so the bounds of a minimized or maximized window never
    ''' overwrite the saved ones; called from ResizeEnd.
    ''' </summary>
    Sub SaveFormPosition()
        If Me.WindowState = FormWindowState.Normal Then
            frmGlobal.saveWindow(windowNumber).top = Me.Top
            frmGlobal.saveWindow(windowNumber).left = Me.Left
            frmGlobal.saveWindow(windowNumber).width = Me.Width
            frmGlobal.saveWindow(windowNumber).height = Me.Height
        End If
    End Sub
    ''' <summary>
    ''' setupFlag is held True while setupForm creates and wires the controls, so Resize and the
    ''' handlers it adds ignore events raised during construction.
    ''' </summary>
    Private Sub frmAccel_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        setupFlag = True
        Call setupForm()
        setupFlag = False
    End Sub
    ''' <summary>
    ''' moveForm checks setupFlag itself as well, so this test only saves the call.
    ''' </summary>
    Private Sub frmAccel_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        If Not (setupFlag) Then
            Call moveForm()
        End If
    End Sub
    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As EventArgs) Handles Me.ResizeEnd
        Call SaveFormPosition()
    End Sub

    ''' <summary>
    ''' Fills the value column from live data. Offline every value is blank.
    ''' </summary>
    Public Sub displayAccel()
        Dim i As Integer

        ' Offline, the else branch below blanks column 1 of every row and leaves the labels in
        ' column 0.
        If frmGlobal.ecuOnline = True Then
            With frmGlobal.realTimeData
                dataGrid(1, DATA_ROW_INPUT).Value = .accelInput.ToString("F1")
                dataGrid(1, DATA_ROW_RATE).Value = .accelInputRateOfChange.ToString("F0")
                dataGrid(1, DATA_ROW_RATE_PEAK).Value = .accelInputRateOfChangePeak.ToString("F0")
                dataGrid(1, DATA_ROW_BASE).Value = .accelBaseComp.ToString("F1") & " %"
                dataGrid(1, DATA_ROW_TIME).Value = .accelTime.ToString("F2") & " s"
                dataGrid(1, DATA_ROW_LOAD).Value = .accelLoadComp.ToString("F1") & " %"
                dataGrid(1, DATA_ROW_TEMP_COMP).Value = .accelTempComp.ToString("F1") & " %"
                dataGrid(1, DATA_ROW_RPM_COMP).Value = .accelRpmComp.ToString("F1") & " %"
                dataGrid(1, DATA_ROW_RPM).Value = .accelRpm.ToString("F0")
                ' The temperature takes its unit text from the water sensor's unit.
                dataGrid(1, DATA_ROW_TEMP).Value = .accelTemp.ToString("F1") & .water.unit
                ' Both fuel comps arrive in tenths of a percent.
                dataGrid(1, DATA_ROW_FUEL_COMP).Value = (frmGlobal.compFactors.accelFuelComp / 10).ToString("F1") & " %"
                ' For example a stored peak of 125 shows as "12.5 %".
                dataGrid(1, DATA_ROW_FUEL_COMP_PEAK).Value = (.accelFuelCompPeak / 10).ToString("F1") & " %"
            End With
        Else
            For i = 0 To dataGrid.RowCount - 1
                dataGrid(1, i).Value = ""
            Next
        End If
    End Sub

    ''' <summary>
    ''' Copies engineData into the controls. The change handlers compare with engineData before
    ''' writing, so this reload sends nothing.
    ''' </summary>
    Public Sub loadData()
        ' The caller's flag is saved and put back at the end, so a call from SetupWindow, where
        ' setupFlag is already True, leaves it True.
        Dim oldFlag As Boolean = setupFlag
        Dim grid As Integer
        Dim row As Integer
        Dim col As Integer
        Dim values() As Short
        Dim i As Integer
        Dim j As Integer = 0

        setupFlag = True
        ' For every cell, the engineData array for the row is read at the cell's column, converted
        ' by ecuToValue and formatted by the row's kind; each array must therefore hold at least
        ' as many elements as the grid has columns (8).
        For grid = 0 To UBound(myGrid)
            For row = 0 To myGrid(grid).RowCount - 1
                values = getArray(grid, row)
                For col = 0 To myGrid(grid).ColumnCount - 1
                    myGrid(grid)(col, row).Value = ecuToValue(getKind(grid, row), values(col)).ToString(kindFormat(getKind(grid, row)))
                Next
            Next
        Next

        ' Set while setupFlag is True, so myComboSelectedIndexChanged returns without sending.
        myCombo(0).SelectedIndex = frmGlobal.engineData.accelType
        ' Entries before ACCEL_TEMP_TYPE_USER_1 are fixed sensors and later entries take the
        ' analog channel names in order, as on the starting window.
        myCombo(1).Items.Clear()
        ' j counts the channel names used so far: with ACCEL_TEMP_TYPE_USER_1 equal to n, entry n
        ' takes channel 0, entry n + 1 channel 1, and so on.
        For i = 0 To UBound(frmGlobal.accelTempTypeArray)
            If i < frmGlobal.ACCEL_TEMP_TYPE_USER_1 Then
                myCombo(1).Items.Add(frmGlobal.accelTempTypeArray(i))
            Else
                myCombo(1).Items.Add(frmGlobal.engineData.analogChannelName(j).nameString)
                j += 1
            End If
        Next
        myCombo(1).SelectedIndex = frmGlobal.engineData.accelTempType
        myCombo(2).SelectedIndex = frmGlobal.engineData.accelFilterType

        With myText(0)
            ' myValue holds the converted number and Text its display in myFormat ("F1" for this
            ' box, set in setupForm).
            .myValue = inputToValue(frmGlobal.engineData.accelMinLoad)
            .Text = .myValue.ToString(.myFormat)
        End With
        With myText(1)
            ' The decel minimum rpm is shown as stored, with no unit conversion.
            .myValue = CSng(frmGlobal.engineData.decelMinRpm)
            .Text = .myValue.ToString(.myFormat)
        End With

        ' The temperature unit may have changed, and this is the only call made for it.
        Call adjustLables()
        setupFlag = oldFlag
    End Sub

    ''' <summary>
    ''' Sets the row names that carry a temperature or load unit. The load axis follows the
    ''' engine load type, as on the lambda window.
    ''' </summary>
    Public Sub adjustLables()
        Dim loadUnit As String

        ' Only the header text changes here; ecuToValue and valueToEcu read loadType on their own
        ' to convert the load axis.
        Select Case frmGlobal.engineData.loadType
            Case frmGlobal.LOAD_TYPE_TPS
                loadUnit = "(%)"
            Case frmGlobal.LOAD_TYPE_MAP
                ' A systemPressureType of 0 selects psi and any other value kPa; likewise
                ' systemTempType 0 selects Fahrenheit below.
                If frmGlobal.engineData.systemPressureType = 0 Then
                    loadUnit = "(psi)"
                Else
                    loadUnit = "(kPa)"
                End If
            Case Else
                loadUnit = "(g/rev)"
        End Select
        myGrid(GRID_LOAD).Rows(0).HeaderCell.Value = "Load " & loadUnit

        If frmGlobal.engineData.systemTempType = 0 Then
            myGrid(GRID_TEMP).Rows(0).HeaderCell.Value = "Temp (" & frmGlobal.myDegChar & "F)"
        Else
            myGrid(GRID_TEMP).Rows(0).HeaderCell.Value = "Temp (" & frmGlobal.myDegChar & "C)"
        End If
    End Sub

    ''' <summary>
    ''' Sets the names that follow the accel input, TPS or MAP, and the limits of its minimum.
    ''' </summary>
    Public Sub updateType()
        Dim inputName As String
        Dim inputUnit As String

        ' Any accelType other than ACCEL_TYPE_MAP is named and limited as TPS; the MAP minimum may
        ' reach 600 kPa, the TPS minimum 100 %.
        If frmGlobal.engineData.accelType = frmGlobal.ACCEL_TYPE_MAP Then
            inputName = "MAP"
            inputUnit = "kPa"
            myText(0).myMaxValue = 600
        Else
            inputName = "TPS"
            inputUnit = "%"
            myText(0).myMaxValue = 100
        End If
        ' Rows 0 and 2 of the base grid are the rate axes; rows 1 and 3 get their percent names in
        ' setupForm.
        myGrid(GRID_BASE).Rows(0).HeaderCell.Value = "Accel Rate (" & inputUnit & "/s)"
        myGrid(GRID_BASE).Rows(2).HeaderCell.Value = "Decel Rate (" & inputUnit & "/s)"
        textLabel(0).Text = "Min " & inputName & " (" & inputUnit & ")"
        ' The first three dataGrid labels name the input, so setupForm leaves them for this
        ' method; it must run after setupForm has created dataGrid, the grids and textLabel.
        dataGrid(0, DATA_ROW_INPUT).Value = inputName & " (" & inputUnit & ")"
        dataGrid(0, DATA_ROW_RATE).Value = inputName & " Rate (" & inputUnit & "/s)"
        dataGrid(0, DATA_ROW_RATE_PEAK).Value = inputName & " Rate Peak"
    End Sub

    ''' <summary>
    ''' Shows the accel enable and greys out the accel rows while it is off.
    ''' </summary>
    Public Sub setupAccelEnables()
        Dim oldFlag As Boolean = setupFlag
        ' setupFlag is raised around the change to Checked so enableCheckChanged does not send the
        ' value straight back.
        setupFlag = True
        accelEnable.Checked = (frmGlobal.engineData.fuelCompAccelEnable > 0)
        setupFlag = oldFlag
        ' Any nonzero enable byte counts as on; False selects the accel rows, which include row 0
        ' of every grid.
        Call colorRows(False, frmGlobal.engineData.fuelCompAccelEnable > 0)
    End Sub

    ''' <summary>
    ''' Shows the decel enable and greys out the decel rows while it is off.
    ''' </summary>
    Public Sub setupDecelEnables()
        Dim oldFlag As Boolean = setupFlag
        setupFlag = True
        decelEnable.Checked = (frmGlobal.engineData.fuelCompDecelEnable > 0)
        setupFlag = oldFlag
        Call colorRows(True, frmGlobal.engineData.fuelCompDecelEnable > 0)
    End Sub

    ''' <summary>
    ''' Colours the accel or the decel rows of every grid. The axis rows take the accel colours.
    ''' </summary>
    Private Sub colorRows(ByVal decelFlag As Boolean, ByVal enableFlag As Boolean)
        Dim grid As Integer
        Dim row As Integer
        Dim col As Integer
        Dim backColor As Color
        Dim foreColor As Color

        For grid = 0 To UBound(myGrid)
            For row = 0 To myGrid(grid).RowCount - 1
                ' Only rows on the requested side change colour; since row 0 is never a decel row,
                ' every axis row follows the accel enable.
                If isDecelRow(grid, row) = decelFlag Then
                    If Not enableFlag Then
                        backColor = frmGlobal.DISABLE_COLOR
                        foreColor = Color.Black
                    ElseIf getKind(grid, row) = KIND_PERCENT Or getKind(grid, row) = KIND_TIME Then
                        backColor = gridBackColor
                        foreColor = gridForeColor
                    Else
                        backColor = axisBackColor
                        foreColor = axisForeColor
                    End If
                    For col = 0 To myGrid(grid).ColumnCount - 1
                        myGrid(grid)(col, row).Style.BackColor = backColor
                        myGrid(grid)(col, row).Style.ForeColor = foreColor
                    Next
                End If
            Next
            ' The style changes are followed by a repaint request for the whole grid.
            myGrid(grid).Invalidate()
        Next
    End Sub

    ''' <summary>
    ''' Rows 2 and 3 of the base grid and row 2 of the others are decel rows.
    ''' </summary>
    Private Function isDecelRow(ByVal grid As Integer, ByVal row As Integer) As Boolean
        If grid = GRID_BASE Then
            Return row >= 2
        End If
        ' Row 0 of any grid is the shared axis and is never counted as decel.
        Return row = 2
    End Function

    ''' <summary>
    ''' The engineData array behind a grid row. Arrays are references, so writing an element
    ''' writes engineData.
    ''' </summary>
    Private Function getArray(ByVal grid As Integer, ByVal row As Integer) As Short()
        With frmGlobal.engineData
            Select Case grid
                Case GRID_BASE
                    Select Case row
                        Case 0 : Return .accelRateArray
                        Case 1 : Return .accelBaseArray
                        Case 2 : Return .decelRateArray
                        ' The base grid has four rows, so only row 3 arrives here.
                        Case Else : Return .decelBaseArray
                    End Select
                Case GRID_TIME
                    Select Case row
                        Case 0 : Return .accelTimeRpmArray
                        Case 1 : Return .accelTimeArray
                        Case Else : Return .decelTimeArray
                    End Select
                Case GRID_LOAD
                    Select Case row
                        Case 0 : Return .accelLoadArray
                        Case 1 : Return .accelLoadCompArray
                        Case Else : Return .decelLoadCompArray
                    End Select
                Case GRID_TEMP
                    Select Case row
                        Case 0 : Return .accelTempArray
                        Case 1 : Return .accelTempCompArray
                        Case Else : Return .decelTempCompArray
                    End Select
                ' The grid Case Else is GRID_RPM; in each inner Select, Case Else is row 2, the
                ' decel row.
                Case Else
                    Select Case row
                        Case 0 : Return .accelRpmArray
                        Case 1 : Return .accelRpmCompArray
                        Case Else : Return .decelRpmCompArray
                    End Select
            End Select
        End With
    End Function

    Private Function getKind(ByVal grid As Integer, ByVal row As Integer) As Integer
        If grid = GRID_BASE Then
            ' Even rows of the base grid (0 and 2) are rates, odd rows (1 and 3) are percent
            ' comps.
            If row Mod 2 = 0 Then Return KIND_RATE
            Return KIND_PERCENT
        End If
        ' Rows 1 and 2 of the other grids are the accel and decel values: times in the time grid,
        ' percent comps elsewhere.
        If row > 0 Then
            If grid = GRID_TIME Then Return KIND_TIME
            Return KIND_PERCENT
        End If
        ' Row 0 is the axis; the time grid falls through to Case Else and is read as rpm, which
        ' matches its accelTimeRpmArray axis and its "RPM" header.
        Select Case grid
            Case GRID_LOAD : Return KIND_LOAD
            Case GRID_TEMP : Return KIND_TEMP
            Case Else : Return KIND_RPM
        End Select
    End Function

    Private Function ecuToValue(ByVal kind As Integer, ByVal x As Short) As Single
        Select Case kind
            Case KIND_RATE
                ' As decodeRealTime shows the live rate: a MAP rate goes through psi2kpa, a TPS
                ' rate is shown as sent.
                If frmGlobal.engineData.accelType = frmGlobal.ACCEL_TYPE_MAP Then Return frmGlobal.psi2kpa(x)
                Return x
            Case KIND_PERCENT
                Return frmGlobal.EcuUnitsToPercent(x)
            Case KIND_TIME
                Return frmGlobal.EcuUnitsToTime(CType(x, UInt16))
            Case KIND_TEMP
                Return frmGlobal.EcuUnitsToTemperature(x)
            Case KIND_LOAD
                Select Case frmGlobal.engineData.loadType
                    Case frmGlobal.LOAD_TYPE_TPS : Return frmGlobal.EcuUnitsToPercent(x)
                    Case frmGlobal.LOAD_TYPE_MAP : Return frmGlobal.EcuUnitsToPressure(x)
                    Case Else : Return frmGlobal.EcuUnitsToGramsPerRev(x)
                End Select
            ' KIND_RPM values are shown as stored, so 3000 shows as "3000".
            Case Else
                Return x
        End Select
    End Function

    ''' <summary>
    ''' Rates and rpm are held to what a Short can store, and times to 300 s (30000 units).
    ''' </summary>
    Private Function valueToEcu(ByVal kind As Integer, ByVal value As Single) As Short
        Select Case kind
            Case KIND_RATE
                If frmGlobal.engineData.accelType = frmGlobal.ACCEL_TYPE_MAP Then value = frmGlobal.kpa2psi(value)
                ' Typed rates are clamped before CShort, so 40000 is stored as 32000, and CShort
                ' rounds a fraction to the nearest whole number, halves to even.
                Return CShort(Math.Max(-32000, Math.Min(32000, value)))
            Case KIND_PERCENT
                Return frmGlobal.PercentToEcuUnits(value)
            Case KIND_TIME
                ' The time is clamped first, so a typed 400 s is stored as the units for 300 s.
                Return CShort(frmGlobal.TimeToEcuUnits(Math.Min(300, value)))
            Case KIND_TEMP
                Return frmGlobal.TemperatureToEcuUnits(value)
            Case KIND_LOAD
                Select Case frmGlobal.engineData.loadType
                    Case frmGlobal.LOAD_TYPE_TPS : Return frmGlobal.PercentToEcuUnits(value)
                    Case frmGlobal.LOAD_TYPE_MAP : Return frmGlobal.PressureToEcuUnits(value)
                    Case Else : Return frmGlobal.GramsPerRevToEcuUnits(value)
                End Select
            Case Else
                ' Only KIND_RPM reaches here; rpm is held to 0 through MAX_RPM, so a typed -50 is
                ' stored as 0.
                Return CShort(Math.Max(0, Math.Min(frmGlobal.MAX_RPM, value)))
        End Select
    End Function

    ''' <summary>
    ''' The minimum accel input is kept in tenths, as the live accel input arrives: tenths of a
    ''' percent for TPS, tenths of a psi for MAP, which decodeRealTime shows in kPa.
    ''' </summary>
    Private Function inputToValue(ByVal x As Short) As Single
        If frmGlobal.engineData.accelType = frmGlobal.ACCEL_TYPE_MAP Then
            ' For example a stored 150 is 15.0 psi, shown after psi2kpa in kPa.
            Return frmGlobal.psi2kpa(x / 10)
        End If
        Return frmGlobal.EcuUnitsToPercent(x)
    End Function

    Private Function valueToInput(ByVal value As Single) As Short
        If frmGlobal.engineData.accelType = frmGlobal.ACCEL_TYPE_MAP Then
            ' The inverse of inputToValue: kPa to psi, then times ten and rounded by CShort, so
            ' the shown value may move slightly after the reload.
            Return CShort(frmGlobal.kpa2psi(value) * 10)
        End If
        Return frmGlobal.PercentToEcuUnits(value)
    End Function

    Private Sub moveForm()
        Dim i As Integer

        If Not (setupFlag) Then
            dataGrid.Location = New Point(10, 10)
            settingsFrame.Location = New Point(10, dataGrid.Bottom + 10)
            ' The settings frame spans dataGrid's width and fills the height below it, leaving a
            ' 10 pixel margin at the bottom.
            settingsFrame.Size = New Point(dataGrid.Width, Me.ClientSize.Height - settingsFrame.Top - 10)

            ' The five frames are stacked down a column to the right of dataGrid, 5 pixels apart,
            ' each 20 pixels wider and 30 taller than its grid.
            For i = 0 To UBound(frame)
                frame(i).Size = New Point(myGrid(i).Width + 20, myGrid(i).Height + 30)
                If i = 0 Then
                    frame(i).Location = New Point(dataGrid.Right + 10, 10)
                Else
                    frame(i).Location = New Point(frame(0).Left, frame(i - 1).Bottom + 5)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Creates the controls. Their values are filled by loadData.
    ''' </summary>
    Private Sub setupForm()
        Dim index As Integer
        Dim row As Integer
        Dim col As Integer

        dataGrid = New simpleGrid
        Me.Controls.Add(dataGrid)
        With dataGrid
            .RowCount = 12
            .ColumnCount = 2
            .RowHeadersVisible = False
            .ColumnHeadersVisible = False
            .ScrollBars = ScrollBars.None
            .Enabled = False
            .Columns(0).Width = 150
            .Columns(1).Width = 100
            For row = 0 To .RowCount - 1
                .Rows(row).Height = 22
                For col = 0 To .ColumnCount - 1
                    .Item(col, row).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .Item(col, row).Style.BackColor = Color.Blue
                    .Item(col, row).Style.ForeColor = Color.White
                    .Item(col, row).Style.Font = New System.Drawing.Font("Arial", frmGlobal.fontSize10, FontStyle.Regular)
                    .Item(col, row).Style.SelectionBackColor = Color.Blue
                    .Item(col, row).Style.SelectionForeColor = Color.White
                Next
            Next
            ' Each column adds one pixel for its grid line.
            .Size = New System.Drawing.Point(150 + 1 + 100 + 1, 22 * .RowCount + 4)
            .ClearSelection()
        End With
        dataGrid(0, DATA_ROW_BASE).Value = "Base Comp"
        dataGrid(0, DATA_ROW_TIME).Value = "Time"
        dataGrid(0, DATA_ROW_LOAD).Value = "Load Comp"
        dataGrid(0, DATA_ROW_TEMP_COMP).Value = "Temp Comp"
        dataGrid(0, DATA_ROW_RPM_COMP).Value = "RPM Comp"
        dataGrid(0, DATA_ROW_RPM).Value = "RPM"
        dataGrid(0, DATA_ROW_TEMP).Value = "Temperature"
        dataGrid(0, DATA_ROW_FUEL_COMP).Value = "Fuel Comp"
        dataGrid(0, DATA_ROW_FUEL_COMP_PEAK).Value = "Fuel Comp Peak"

        settingsFrame = New MyFrameBox
        Me.Controls.Add(settingsFrame)
        settingsFrame.Text = "Setup"
        settingsFrame.Font = New System.Drawing.Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)

        accelEnable = New CheckBox
        settingsFrame.Controls.Add(accelEnable)
        accelEnable.Text = "Enable Accel"
        accelEnable.AutoSize = True
        accelEnable.Location = New Point(10, 20)
        ' Both check boxes share enableCheckChanged, which tells them apart by sender rather than
        ' by Tag.
        AddHandler accelEnable.CheckedChanged, AddressOf enableCheckChanged

        For index = 0 To UBound(myCombo)
            comboLabel(index) = New Label
            settingsFrame.Controls.Add(comboLabel(index))
            comboLabel(index).AutoSize = True
            comboLabel(index).Location = New Point(10, accelEnable.Bottom + 10 + index * 27)
            myCombo(index) = New MyComboBox
            settingsFrame.Controls.Add(myCombo(index))
            With myCombo(index)
                ' The Tag is the index that myComboSelectedIndexChanged switches on: 0 type, 1
                ' temperature sensor, anything else filter.
                .Tag = index
                .Width = 130
                .MyFormatFlag = TextFormatFlags.HorizontalCenter
                .Location = New Point(110, comboLabel(index).Top - frmGlobal.LabelToTextBoxOffset)
                AddHandler .SelectedIndexChanged, AddressOf myComboSelectedIndexChanged
            End With
        Next
        comboLabel(0).Text = "Input"
        comboLabel(1).Text = "Temp Sensor"
        comboLabel(2).Text = "Filter"
        ' The type and filter lists are filled once here; the temperature sensor list is rebuilt
        ' in loadData because it carries channel names.
        For index = 0 To UBound(frmGlobal.accelTypeArray)
            myCombo(0).Items.Add(frmGlobal.accelTypeArray(index))
        Next
        For index = 0 To UBound(frmGlobal.filterTypeArray)
            myCombo(2).Items.Add(frmGlobal.filterTypeArray(index))
        Next

        decelEnable = New CheckBox
        settingsFrame.Controls.Add(decelEnable)
        decelEnable.Text = "Enable Decel"
        decelEnable.AutoSize = True
        AddHandler decelEnable.CheckedChanged, AddressOf enableCheckChanged

        For index = 0 To UBound(myText)
            textLabel(index) = New Label
            settingsFrame.Controls.Add(textLabel(index))
            textLabel(index).AutoSize = True
            myText(index) = New MyTextBox
            settingsFrame.Controls.Add(myText(index))
            With myText(index)
                ' The Tag picks the field in myTextLostFocus: 0 the minimum input, 1 the decel
                ' minimum rpm.
                .Tag = index
                .Width = 75
                .TextAlign = HorizontalAlignment.Center
                .myMinValue = 0
                AddHandler .LostFocus, AddressOf myTextLostFocus
            End With
        Next
        ' The maximum for myText(0) is left to updateType, since it depends on the accel type.
        myText(0).myFormat = "F1"
        textLabel(1).Text = "Min RPM"
        myText(1).myFormat = "F0"
        myText(1).myMaxValue = frmGlobal.MAX_RPM

        ' Each control is placed relative to the one above it, so moving one moves everything
        ' below.
        textLabel(0).Location = New Point(10, myCombo(UBound(myCombo)).Bottom + 12)
        myText(0).Location = New Point(110, textLabel(0).Top - frmGlobal.LabelToTextBoxOffset)
        decelEnable.Location = New Point(10, myText(0).Bottom + 15)
        textLabel(1).Location = New Point(10, decelEnable.Bottom + 12)
        myText(1).Location = New Point(110, textLabel(1).Top - frmGlobal.LabelToTextBoxOffset)

        For index = 0 To UBound(frame)
            frame(index) = New MyFrameBox
            Me.Controls.Add(frame(index))
            frame(index).Font = New System.Drawing.Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
            myGrid(index) = New simpleGrid
            frame(index).Controls.Add(myGrid(index))
            With myGrid(index)
                .Tag = index
                .Location = New Point(10, 18)
                .ColumnCount = 8
                .RowCount = 3
                .ColumnHeadersVisible = False
                .RowHeadersVisible = True
                .RowHeadersWidth = 130
                .ScrollBars = ScrollBars.None
                ' One handler serves all five grids and finds which grid raised the event from its
                ' Tag.
                AddHandler .CellEndEdit, AddressOf myGridEndEdit
            End With
        Next
        ' Set before the loop below, so the base grid's fourth row gets its height, style, name
        ' and size.
        myGrid(GRID_BASE).RowCount = 4
        frame(GRID_BASE).Text = "Base Compensation"
        frame(GRID_TIME).Text = "Time"
        frame(GRID_LOAD).Text = "Load Compensation"
        frame(GRID_TEMP).Text = "Temperature Compensation"
        frame(GRID_RPM).Text = "RPM Compensation"

        For index = 0 To UBound(myGrid)
            With myGrid(index)
                For row = 0 To .RowCount - 1
                    .Rows(row).Height = 22
                    ' Only percent rows are named here; rate, axis and time rows are named by
                    ' updateType, adjustLables and the lines after this loop.
                    If getKind(index, row) = KIND_PERCENT And isDecelRow(index, row) Then
                        .Rows(row).HeaderCell.Value = "Decel Comp (%)"
                    ElseIf getKind(index, row) = KIND_PERCENT Then
                        .Rows(row).HeaderCell.Value = "Accel Comp (%)"
                    End If
                    For col = 0 To .ColumnCount - 1
                        .Item(col, row).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                        .Item(col, row).Style.Font = New System.Drawing.Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
                    Next
                Next
                For col = 0 To .ColumnCount - 1
                    .Columns(col).Width = 45
                Next
                ' The row header plus eight 45 pixel columns plus 3 for borders gives 130 + 360 +
                ' 3 = 493 pixels wide; the height is 69 pixels for three rows and 91 for the base
                ' grid's four.
                .Size = New Point(.RowHeadersWidth + 45 * .ColumnCount + 3, 22 * .RowCount + 3)
            End With
        Next
        myGrid(GRID_TIME).Rows(0).HeaderCell.Value = "RPM"
        myGrid(GRID_TIME).Rows(1).HeaderCell.Value = "Accel Time (s)"
        myGrid(GRID_TIME).Rows(2).HeaderCell.Value = "Decel Time (s)"
        myGrid(GRID_RPM).Rows(0).HeaderCell.Value = "RPM"
    End Sub

    ''' <summary>
    ''' Stores the edited cell in its engineData array and sends the block when it changed. The
    ''' whole window is reloaded, because the decel rows share the accel axes.
    ''' </summary>
    Private Sub myGridEndEdit(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
        Dim grid As Integer = CInt(CType(sender, simpleGrid).Tag)
        Dim kind As Integer = getKind(grid, e.RowIndex)
        ' values is the engineData array itself, so the store below changes engineData directly.
        Dim values() As Short = getArray(grid, e.RowIndex)
        Dim newFloat As Single
        Dim newShort As Short

        ' Text that is not a number keeps the stored value.
        Try
            newFloat = CSng(myGrid(grid)(e.ColumnIndex, e.RowIndex).Value)
        Catch
            ' The fallback is the stored value run through ecuToValue, so the comparison below
            ' finds no change and nothing is sent.
            newFloat = ecuToValue(kind, values(e.ColumnIndex))
        End Try
        ' The value is converted and clamped here; for example 400 typed in an Accel Time cell
        ' becomes the units for 300 s.
        newShort = valueToEcu(kind, newFloat)
        If values(e.ColumnIndex) <> newShort Then
            values(e.ColumnIndex) = newShort
            frmEthernet.WriteAccel()
        End If
        ' The reload rewrites every cell, so the edited cell shows the stored value in its row's
        ' format.
        Call loadData()
    End Sub

    Private Sub myComboSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim tmpByte As Byte

        If Not (setupFlag) Then
            ' The combo's Tag picks which engineData field the new index is written to.
            tmpByte = CByte(CType(sender, MyComboBox).SelectedIndex)
            Select Case CInt(CType(sender, MyComboBox).Tag)
                Case 0
                    If frmGlobal.engineData.accelType <> tmpByte Then
                        frmGlobal.engineData.accelType = tmpByte
                        ' Only a type change reloads the window; temperature sensor and filter
                        ' changes just send.
                        frmEthernet.WriteAccel()
                        ' The rate rows and the minimum input change their unit with the type.
                        Call updateType()
                        Call loadData()
                    End If
                Case 1
                    If frmGlobal.engineData.accelTempType <> tmpByte Then
                        frmGlobal.engineData.accelTempType = tmpByte
                        frmEthernet.WriteAccel()
                    End If
                Case Else
                    If frmGlobal.engineData.accelFilterType <> tmpByte Then
                        frmGlobal.engineData.accelFilterType = tmpByte
                        frmEthernet.WriteAccel()
                    End If
            End Select
        End If
    End Sub

    Private Sub myTextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim tmpShort As Short

        If Not (setupFlag) Then
            If CInt(CType(sender, MyTextBox).Tag) = 0 Then
                ' The text box's SingleValue is converted to tenths of the input unit by
                ' valueToInput before it is compared with the stored minimum.
                tmpShort = valueToInput(myText(0).SingleValue)
                If frmGlobal.engineData.accelMinLoad <> tmpShort Then
                    frmGlobal.engineData.accelMinLoad = tmpShort
                    frmEthernet.WriteAccel()
                End If
            Else
                ' The rpm is stored without conversion; CShort rounds any fraction.
                tmpShort = CShort(myText(1).SingleValue)
                If frmGlobal.engineData.decelMinRpm <> tmpShort Then
                    frmGlobal.engineData.decelMinRpm = tmpShort
                    frmEthernet.WriteAccel()
                End If
            End If
            ' The reload rewrites both boxes from engineData, so each shows the value that was
            ' kept.
            Call loadData()
        End If
    End Sub

    ''' <summary>
    ''' The accel enable travels in the accel block; the decel enable only in the setup block.
    ''' The setup window shows both, so it is refreshed when open.
    ''' </summary>
    Private Sub enableCheckChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim tmpByte As Byte

        If Not (setupFlag) Then
            ' The byte written is 1 for checked and 0 for cleared.
            If CType(sender, CheckBox).Checked Then
                tmpByte = 1
            Else
                tmpByte = 0
            End If
            If sender Is accelEnable Then
                If frmGlobal.engineData.fuelCompAccelEnable <> tmpByte Then
                    frmGlobal.engineData.fuelCompAccelEnable = tmpByte
                    frmEthernet.WriteAccel()
                End If
            Else
                If frmGlobal.engineData.fuelCompDecelEnable <> tmpByte Then
                    frmGlobal.engineData.fuelCompDecelEnable = tmpByte
                    frmEthernet.WriteSetupBlock()
                End If
            End If
            ' The setup window is refreshed only while it is visible.
            If frmSetup.Visible = True Then
                Call frmSetup.setupFuelEnables()
            End If
            ' Both sides are recoloured after either change, and each call sets Checked again from
            ' engineData.
            Call setupAccelEnables()
            Call setupDecelEnables()
        End If
    End Sub

End Class
