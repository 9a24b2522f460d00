''' <summary>
''' Battery voltage fuel compensation (ms over 8 to 16 volts) and the barometer fuel (%) and
''' ignition (deg) compensation curves (over 0 to 16 psi), one single-row grid each. A grid whose
''' compensation is disabled in Setup is greyed. Each accepted edit is kept in engineData and the
''' curves are sent together with WriteCompArrays.
''' </summary>
Public Class frmComp

    Private windowNumber As Integer
    Private setupFlag As Boolean = True
    Private selectedColMax As Integer
    Private selectedColMin As Integer

    Private frame(2) As MyFrameBox
    Private myGrid(2) As MyOtherDataGridView
    Const BATTERY_GRID As Integer = 0
    Const BARO_FUEL_GRID As Integer = 1
    Const BARO_IGNITION_GRID As Integer = 2
    ''' <summary>
    ''' The grid that last took focus; ModifyGrid and Smooth act on it.
    ''' </summary>
    Private gridWithFocus As Integer = BATTERY_GRID

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        windowNumber = COMP_DISPLAY
        Me.Text = "Battery Compensation"

    End Sub

    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        frmGlobal.windowWithFocus = 9
        frmMain.SetupAddMultSmooth(9)
        setupGridMenuStrip()
    End Sub

    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        frmGlobal.windowWithFocus = 0
    End Sub

    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If e.CloseReason = CloseReason.UserClosing Then
            frmGlobal.saveWindow(windowNumber).open = False
        End If
        frmGlobal.saveWindow(windowNumber).windowState = CInt(Me.WindowState)
        If frmGlobal.overrideDisposeFlag Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub

    Public Sub SetupWindow()
        frmGlobal.saveWindow(windowNumber).open = True

        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = frmGlobal.saveWindow(windowNumber).top
            Me.Left = frmGlobal.saveWindow(windowNumber).left
        End If
        Me.WindowState = CType(frmGlobal.saveWindow(windowNumber).windowState, FormWindowState)
        Me.Visible = True

        If setupFlag Then
            SetupFrame()
            setupFlag = False
        End If
        setupGrids()
    End Sub

    Public Sub SaveFormPosition()
        If Me.WindowState = FormWindowState.Normal Then
            frmGlobal.saveWindow(windowNumber).top = Me.Top
            frmGlobal.saveWindow(windowNumber).left = Me.Left
            frmGlobal.saveWindow(windowNumber).width = Me.Width
            frmGlobal.saveWindow(windowNumber).height = Me.Height
        End If
    End Sub

    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As EventArgs) Handles Me.ResizeEnd
        SaveFormPosition()
        Me.Refresh()
    End Sub

#Region " Setup Form "

    ''' <summary>
    ''' One frame and one single-row grid for each curve, stacked. Columns come from the array
    ''' bounds, 17 points each with the defaults.
    ''' </summary>
    Private Sub SetupFrame()
        Dim a, col As Integer
        Dim topPos As Integer = 10

        Me.SuspendLayout()
        Me.Font = New Font("Arial", CSng(frmGlobal.fontSize8), FontStyle.Regular)

        For a = 0 To UBound(myGrid)
            frame(a) = New MyFrameBox
            Me.Controls.Add(frame(a))
            myGrid(a) = New MyOtherDataGridView
            frame(a).Controls.Add(myGrid(a))
            With myGrid(a)
                .RowCount = 1
                Select Case a
                    Case BATTERY_GRID
                        .ColumnCount = UBound(frmGlobal.engineData.batteryFuelCompArray) + 1
                        .MyUnitFlag = 2
                        .MyTypeFlag = 2
                    Case BARO_FUEL_GRID
                        .ColumnCount = UBound(frmGlobal.engineData.baroFuelCompArray) + 1
                        .MyTypeFlag = 0
                    Case BARO_IGNITION_GRID
                        .ColumnCount = UBound(frmGlobal.engineData.baroIgnCompArray) + 1
                        .MyTypeFlag = 1
                End Select
                .ScrollBars = ScrollBars.None
                .RowHeadersWidth = 45
                For col = 0 To .ColumnCount - 1
                    .Columns(col).Width = 42
                    .Columns(col).SortMode = DataGridViewColumnSortMode.NotSortable
                    .Item(col, 0).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                Next
                .SelectionMode = DataGridViewSelectionMode.ColumnHeaderSelect
                .Size = New Point(.RowHeadersWidth + 42 * .ColumnCount + 3, .ColumnHeadersHeight + .Rows(0).Height + 3)
                .Location = New Point(10, 20)
                .Visible = True
                .Tag = a
            End With
            AddHandler myGrid(a).GotFocus, AddressOf myGrid_GotFocus
            AddHandler myGrid(a).CellBeginEdit, AddressOf myGrid_CellBeginEdit
            AddHandler myGrid(a).CellEndEdit, AddressOf myGrid_CellEndEdit

            frame(a).Location = New Point(10, topPos)
            frame(a).Size = New Point(myGrid(a).Width + 20, myGrid(a).Bottom + 10)
            topPos = frame(a).Bottom + 10
        Next
        frame(BATTERY_GRID).Text = "Battery Voltage Compensation - Fuel (ms)"
        frame(BARO_FUEL_GRID).Text = "Barometer Compensation - Fuel (%)"
        frame(BARO_IGNITION_GRID).Text = "Barometer Compensation - Ignition (deg)"

        Me.ClientSize = New Point(frame(0).Right + 10, topPos)
        Me.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Fills the three grids from engineData. The barometer axis is shown in psi or kPa as the
    ''' system pressure unit says, so this runs again when that unit changes.
    ''' </summary>
    Public Sub setupGrids()
        Dim col As Integer

        If frmGlobal.engineData.systemPressureType = 0 Then
            myGrid(BARO_FUEL_GRID).MyUnitFlag = 5
            myGrid(BARO_IGNITION_GRID).MyUnitFlag = 5
        Else
            myGrid(BARO_FUEL_GRID).MyUnitFlag = 6
            myGrid(BARO_IGNITION_GRID).MyUnitFlag = 6
        End If

        For col = 0 To myGrid(BATTERY_GRID).ColumnCount - 1
            myGrid(BATTERY_GRID).Item(col, 0).Value = frmGlobal.EcuUnitsToTime(frmGlobal.engineData.batteryFuelCompArray(col)).ToString("F2")
        Next
        For col = 0 To myGrid(BARO_FUEL_GRID).ColumnCount - 1
            myGrid(BARO_FUEL_GRID).Item(col, 0).Value = frmGlobal.EcuUnitsToPercent(frmGlobal.engineData.baroFuelCompArray(col)).ToString("F1")
        Next
        For col = 0 To myGrid(BARO_IGNITION_GRID).ColumnCount - 1
            myGrid(BARO_IGNITION_GRID).Item(col, 0).Value = frmGlobal.EcuUnitsToAngle(frmGlobal.engineData.baroIgnCompArray(col)).ToString("F1")
        Next

        setupEnables()
    End Sub

    ''' <summary>
    ''' A grid takes edits only while its compensation is enabled; the barometer grids also need a
    ''' barometer sensor. A disabled grid is greyed.
    ''' </summary>
    Public Sub setupEnables()
        Dim a, col As Integer
        Dim enableFlag As Boolean
        Dim gridColor As Color

        For a = 0 To UBound(myGrid)
            Select Case a
                Case BATTERY_GRID
                    enableFlag = frmGlobal.engineData.fuelCompBatteryEnable > 0
                    gridColor = frmGlobal.FuelArrayMarkerColor(0)
                Case BARO_FUEL_GRID
                    enableFlag = frmGlobal.engineData.fuelCompBaroEnable > 0 And frmGlobal.engineData.barometerType <> frmGlobal.MAP_SENSOR_TYPE_NONE
                    gridColor = frmGlobal.FuelArrayMarkerColor(0)
                Case Else
                    enableFlag = frmGlobal.engineData.ignitionCompBaroEnable > 0 And frmGlobal.engineData.barometerType <> frmGlobal.MAP_SENSOR_TYPE_NONE
                    gridColor = frmGlobal.IgnitionArrayMarkerColor(0)
            End Select
            If Not enableFlag Then gridColor = frmGlobal.DISABLE_COLOR
            myGrid(a).Enabled = enableFlag
            For col = 0 To myGrid(a).ColumnCount - 1
                myGrid(a).Item(col, 0).Style.BackColor = gridColor
            Next
        Next
    End Sub

#End Region
#Region "Grid Routines"

    Private Sub myGrid_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim a As Integer

        gridWithFocus = CInt(CType(sender, MyOtherDataGridView).Tag)
        For a = 0 To UBound(myGrid)
            If a <> gridWithFocus Then myGrid(a).ClearSelection()
        Next
    End Sub

    ''' <summary>
    ''' Records the selected column span when editing starts, so CellEndEdit can apply the typed
    ''' value to every selected column.
    ''' </summary>
    Private Sub myGrid_CellBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs)
        FindMaxMinSelectedRegion(CType(sender, MyOtherDataGridView))
    End Sub

    ''' <summary>
    ''' Text that is not a number leaves the curve as it was; Escape sends nothing.
    ''' </summary>
    Private Sub myGrid_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)
        Dim grid As MyOtherDataGridView = CType(sender, MyOtherDataGridView)
        Dim index As Integer = CInt(grid.Tag)
        Dim a As Integer
        Dim value As Single

        If grid.myEscKeyPressedFlag = False And Single.TryParse(CStr(grid.Item(e.ColumnIndex, e.RowIndex).Value), value) Then
            For a = selectedColMin To selectedColMax
                AdjustCompArray(index, value, a)
            Next
            frmEthernet.WriteCompArrays()
        End If
        setupGrids()
    End Sub

    ''' <summary>
    ''' Leaves the span unchanged when nothing is selected. Only columns count, the grids have one
    ''' row.
    ''' </summary>
    Private Sub FindMaxMinSelectedRegion(ByVal Grid As MyOtherDataGridView)
        Dim a, i As Integer
        Dim total As Integer

        total = Grid.GetCellCount(DataGridViewElementStates.Selected)
        If total <> 0 Then
            selectedColMax = Grid.SelectedCells(0).ColumnIndex
            selectedColMin = Grid.SelectedCells(0).ColumnIndex
            For i = 1 To total - 1
                a = Grid.SelectedCells(i).ColumnIndex
                If selectedColMax < a Then selectedColMax = a
                If selectedColMin > a Then selectedColMin = a
            Next
        End If
    End Sub

    ''' <summary>
    ''' Stores one point of a curve in ECU units; the conversions hold time, percent and angle to
    ''' their ranges. The cell then shows what the array holds.
    ''' </summary>
    Private Sub AdjustCompArray(ByVal index As Integer, ByVal value As Single, ByVal col As Integer)
        Select Case index
            Case BATTERY_GRID
                frmGlobal.engineData.batteryFuelCompArray(col) = frmGlobal.TimeToEcuUnits(value)
                myGrid(index).Item(col, 0).Value = frmGlobal.EcuUnitsToTime(frmGlobal.engineData.batteryFuelCompArray(col)).ToString("F2")
            Case BARO_FUEL_GRID
                frmGlobal.engineData.baroFuelCompArray(col) = CUShort(frmGlobal.PercentToEcuUnits(value))
                myGrid(index).Item(col, 0).Value = frmGlobal.EcuUnitsToPercent(frmGlobal.engineData.baroFuelCompArray(col)).ToString("F1")
            Case BARO_IGNITION_GRID
                frmGlobal.engineData.baroIgnCompArray(col) = frmGlobal.AngleToEcuUnits(value)
                myGrid(index).Item(col, 0).Value = frmGlobal.EcuUnitsToAngle(frmGlobal.engineData.baroIgnCompArray(col)).ToString("F1")
        End Select
    End Sub

    ''' <summary>
    ''' Each selected point of the focused grid becomes value * mult + add.
    ''' </summary>
    Public Sub ModifyGrid(ByVal [add] As Single, ByVal mult As Single)
        Dim a As Integer
        Dim grid As MyOtherDataGridView = myGrid(gridWithFocus)

        FindMaxMinSelectedRegion(grid)
        For a = selectedColMin To selectedColMax
            AdjustCompArray(gridWithFocus, CSng(grid.Item(a, 0).Value) * mult + [add], a)
        Next
        frmEthernet.WriteCompArrays()
    End Sub

    ''' <summary>
    ''' Replaces the selected span of the focused grid with a straight line between its end points.
    ''' A single point changes nothing and sends nothing.
    ''' </summary>
    Public Sub Smooth()
        Dim i As Integer
        Dim stepp As Single
        Dim value1, value2 As Single
        Dim grid As MyOtherDataGridView = myGrid(gridWithFocus)

        FindMaxMinSelectedRegion(grid)
        If selectedColMax = selectedColMin Then Exit Sub

        value1 = CSng(grid.Item(selectedColMax, 0).Value)
        value2 = CSng(grid.Item(selectedColMin, 0).Value)
        stepp = (value1 - value2) / (selectedColMax - selectedColMin)

        For i = selectedColMin To selectedColMax
            AdjustCompArray(gridWithFocus, value2 + (stepp * (i - selectedColMin)), i)
        Next
        frmEthernet.WriteCompArrays()
    End Sub

#End Region
#Region "Button/Menu"

    ''' <summary>
    ''' Operand text comes from frmMain's toolbar boxes, reread on every activation.
    ''' </summary>
    Public Sub setupGridMenuStrip()
        MenuItemAdd.Text = "Add Selected         " & Trim(frmMain.ToolStripAddSubText.Text)
        MenuItemSubtract.Text = "Subtract Selected    " & Trim(frmMain.ToolStripAddSubText.Text)
        MenuItemDivide.Text = "Divide Selected      " & Trim(frmMain.ToolStripMultDivideText.Text)
        MenuItemMultiply.Text = "Multiply  Selected   " & Trim(frmMain.ToolStripMultDivideText.Text)
    End Sub

    Private Sub MenuItemAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItemAdd.Click
        frmMain.AddMultiply(1)
    End Sub

    Private Sub MenuItemSubtract_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItemSubtract.Click
        frmMain.AddMultiply(2)
    End Sub

    Private Sub MenuItemMultiply_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItemMultiply.Click
        frmMain.AddMultiply(3)
    End Sub

    Private Sub MenuItemDivide_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItemDivide.Click
        frmMain.AddMultiply(4)
    End Sub

    Private Sub MenuItemSmooth_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItemSmooth.Click
        frmMain.Smooth()
    End Sub

#End Region
End Class
