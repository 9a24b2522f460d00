''' <summary>
''' Setup Tables, a modal window: the load and rpm breakpoints shared by the fuel, ignition and
''' target lambda tables, one single-row grid each. Load is shown in the unit of the load type
''' (TPS %, MAP pressure or MAF g/rev). Each accepted edit is kept in arrayData, sent with
''' WriteTableArrays, and the table windows relabelled.
''' </summary>
Public Class frmTables

    Private windowNumber As Integer
    Private setupFlag As Boolean = True
    Private selectedColMax As Integer
    Private selectedColMin As Integer

    Private frame(1) As MyFrameBox
    Private WithEvents loadGrid As MyOtherDataGridView
    Private WithEvents rpmGrid As MyOtherDataGridView
    ''' <summary>
    ''' LoadData fills both grids for 0, or only the one named by these.
    ''' </summary>
    Const LOAD_GRID As Integer = 1
    Const RPM_GRID As Integer = 2
    ''' <summary>
    ''' The grid that last took focus; ModifyGrid and Smooth act on it.
    ''' </summary>
    Private gridWithFocus As Integer = LOAD_GRID

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        windowNumber = TABLE_WINDOW
        Me.Text = "Setup Tables"

    End Sub

    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        frmGlobal.windowWithFocus = 15
        frmMain.SetupAddMultSmooth(15)
        setupGridMenuStrip()
    End Sub

    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        frmGlobal.windowWithFocus = 0
    End Sub

    ''' <summary>
    ''' A modal window is only hidden when it closes, so the same instance is shown next time.
    ''' </summary>
    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If e.CloseReason = CloseReason.UserClosing Then
            frmGlobal.saveWindow(windowNumber).open = False
        End If
        frmGlobal.saveWindow(windowNumber).windowState = CInt(Me.WindowState)
    End Sub

    ''' <summary>
    ''' ShowDialog shows the window, so it is set up each time it becomes visible.
    ''' </summary>
    Private Sub frmVisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        If Me.Visible Then SetupWindow()
    End Sub

    Public Sub SetupWindow()
        frmGlobal.saveWindow(windowNumber).open = True

        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = frmGlobal.saveWindow(windowNumber).top
            Me.Left = frmGlobal.saveWindow(windowNumber).left
        End If

        If setupFlag Then
            SetupFrame()
            setupFlag = False
        End If
        LoadData(0)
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

    Private Sub SetupFrame()
        Me.SuspendLayout()
        Me.Font = New Font("Arial", CSng(frmGlobal.fontSize8), FontStyle.Regular)

        frame(0) = New MyFrameBox
        Me.Controls.Add(frame(0))
        frame(1) = New MyFrameBox
        Me.Controls.Add(frame(1))
        frame(1).Text = "RPM Breakpoints"

        loadGrid = newGrid(UBound(frmGlobal.arrayData.loadArray) + 1)
        frame(0).Controls.Add(loadGrid)
        rpmGrid = newGrid(UBound(frmGlobal.arrayData.rpmArray) + 1)
        rpmGrid.MyTypeFlag = 3
        frame(1).Controls.Add(rpmGrid)

        frame(0).Location = New Point(10, 10)
        frame(0).Size = New Point(loadGrid.Width + 20, loadGrid.Bottom + 10)
        frame(1).Location = New Point(10, frame(0).Bottom + 10)
        frame(1).Size = New Point(rpmGrid.Width + 20, rpmGrid.Bottom + 10)
        Me.ClientSize = New Point(frame(0).Right + 10, frame(1).Bottom + 10)

        Me.ResumeLayout()
    End Sub

    ''' <summary>
    ''' A single-row grid of 40 pixel columns headed by point number (MyUnitFlag 4).
    ''' </summary>
    Private Function newGrid(ByVal cols As Integer) As MyOtherDataGridView
        Dim col As Integer
        Dim grid As New MyOtherDataGridView

        With grid
            .RowCount = 1
            .ColumnCount = cols
            .MyUnitFlag = 4
            .ScrollBars = ScrollBars.None
            .RowHeadersWidth = 45
            For col = 0 To cols - 1
                .Columns(col).Width = 40
                .Columns(col).SortMode = DataGridViewColumnSortMode.NotSortable
                .Item(col, 0).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                .Item(col, 0).Style.BackColor = Color.SkyBlue
            Next
            .SelectionMode = DataGridViewSelectionMode.ColumnHeaderSelect
            .Size = New Point(.RowHeadersWidth + 40 * cols + 3, .ColumnHeadersHeight + .Rows(0).Height + 3)
            .Location = New Point(10, 20)
            .Visible = True
        End With
        newGrid = grid
    End Function

    ''' <summary>
    ''' Fills the grids from arrayData: 0 both, LOAD_GRID or RPM_GRID one of them. The load unit
    ''' follows the load type and the system pressure unit.
    ''' </summary>
    Public Sub LoadData(ByVal index As Integer)
        Dim col As Integer

        If index <> RPM_GRID Then
            Select Case frmGlobal.engineData.loadType
                Case frmGlobal.LOAD_TYPE_TPS
                    frame(0).Text = "Load Breakpoints - TPS (%)"
                    loadGrid.MyTypeFlag = 0
                Case frmGlobal.LOAD_TYPE_MAP
                    If frmGlobal.engineData.systemPressureType = 0 Then
                        frame(0).Text = "Load Breakpoints - MAP (psi)"
                        loadGrid.MyTypeFlag = 4
                    Else
                        frame(0).Text = "Load Breakpoints - MAP (kPa)"
                        loadGrid.MyTypeFlag = 5
                    End If
                Case Else
                    frame(0).Text = "Load Breakpoints - MAF (g/rev)"
                    loadGrid.MyTypeFlag = 7
            End Select
            For col = 0 To loadGrid.ColumnCount - 1
                loadGrid.Item(col, 0).Value = EcuUnitsToLoad(frmGlobal.arrayData.loadArray(col)).ToString(frmGlobal.arrayData.loadFormat)
            Next
            loadGrid.Refresh()
        End If

        If index <> LOAD_GRID Then
            For col = 0 To rpmGrid.ColumnCount - 1
                rpmGrid.Item(col, 0).Value = frmGlobal.arrayData.rpmArray(col).ToString(frmGlobal.arrayData.rpmFormat)
            Next
        End If
    End Sub

    Private Function EcuUnitsToLoad(ByVal value As UShort) As Single
        Select Case frmGlobal.engineData.loadType
            Case frmGlobal.LOAD_TYPE_TPS
                EcuUnitsToLoad = frmGlobal.EcuUnitsToPercent(value)
            Case frmGlobal.LOAD_TYPE_MAP
                EcuUnitsToLoad = frmGlobal.EcuUnitsToPressure(value)
            Case Else
                EcuUnitsToLoad = frmGlobal.EcuUnitsToGramsPerRev(value)
        End Select
    End Function

#End Region
#Region "Grid Routines"

    Private Sub loadGrid_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles loadGrid.GotFocus
        gridWithFocus = LOAD_GRID
        rpmGrid.ClearSelection()
    End Sub

    Private Sub rpmGrid_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles rpmGrid.GotFocus
        gridWithFocus = RPM_GRID
        loadGrid.ClearSelection()
    End Sub

    Private Sub myGrid_CellBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles loadGrid.CellBeginEdit, rpmGrid.CellBeginEdit
        FindMaxMinSelectedRegion(CType(sender, MyOtherDataGridView))
    End Sub

    ''' <summary>
    ''' The typed value goes to every selected column. Text that is not a number leaves the
    ''' breakpoints as they were; Escape sends nothing.
    ''' </summary>
    Private Sub myGrid_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles loadGrid.CellEndEdit, rpmGrid.CellEndEdit
        Dim grid As MyOtherDataGridView = CType(sender, MyOtherDataGridView)
        Dim index As Integer
        Dim a As Integer
        Dim value As Single

        If grid Is loadGrid Then index = LOAD_GRID Else index = RPM_GRID
        If grid.myEscKeyPressedFlag = False And Single.TryParse(CStr(grid.Item(e.ColumnIndex, e.RowIndex).Value), value) Then
            For a = selectedColMin To selectedColMax
                AdjustArray(index, value, a)
            Next
            sendArrays()
        End If
        LoadData(index)
    End Sub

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
    ''' Stores one breakpoint in ECU units. The load conversions hold the value to their ranges;
    ''' below zero is held at 0 and rpm at most 65535, as the unsigned arrays need.
    ''' </summary>
    Private Sub AdjustArray(ByVal index As Integer, ByVal value As Single, ByVal col As Integer)
        If value < 0 Then value = 0
        If index = LOAD_GRID Then
            Select Case frmGlobal.engineData.loadType
                Case frmGlobal.LOAD_TYPE_TPS
                    frmGlobal.arrayData.loadArray(col) = CUShort(frmGlobal.PercentToEcuUnits(value))
                Case frmGlobal.LOAD_TYPE_MAP
                    frmGlobal.arrayData.loadArray(col) = CUShort(frmGlobal.PressureToEcuUnits(value))
                Case Else
                    frmGlobal.arrayData.loadArray(col) = CUShort(frmGlobal.GramsPerRevToEcuUnits(value))
            End Select
            loadGrid.Item(col, 0).Value = EcuUnitsToLoad(frmGlobal.arrayData.loadArray(col)).ToString(frmGlobal.arrayData.loadFormat)
        Else
            If value > 65535 Then value = 65535
            frmGlobal.arrayData.rpmArray(col) = CUShort(value)
            rpmGrid.Item(col, 0).Value = frmGlobal.arrayData.rpmArray(col).ToString(frmGlobal.arrayData.rpmFormat)
        End If
    End Sub

    ''' <summary>
    ''' Sends both breakpoint arrays and relabels the open table windows.
    ''' </summary>
    Private Sub sendArrays()
        frmEthernet.WriteTableArrays()
        frmGlobal.SetupLoadLabels()
        frmGlobal.setupRpmLables()
        If frmMain.frmFuelGrid.Visible Then frmMain.frmFuelGrid.updateLoadRpmLables()
        If frmMain.frmIgnitionGrid.Visible Then frmMain.frmIgnitionGrid.updateLoadRpmLables()
        If frmMain.frmDesiredLambdaGrid.Visible Then frmMain.frmDesiredLambdaGrid.updateLoadRpmLables()
    End Sub

    Private Function focusedGrid() As MyOtherDataGridView
        If gridWithFocus = LOAD_GRID Then
            focusedGrid = loadGrid
        Else
            focusedGrid = rpmGrid
        End If
    End Function

    ''' <summary>
    ''' Each selected breakpoint of the focused grid becomes value * mult + add.
    ''' </summary>
    Public Sub ModifyGrid(ByVal addValue As Single, ByVal multiplyValue As Single)
        Dim a As Integer
        Dim grid As MyOtherDataGridView = focusedGrid()

        FindMaxMinSelectedRegion(grid)
        For a = selectedColMin To selectedColMax
            AdjustArray(gridWithFocus, CSng(grid.Item(a, 0).Value) * multiplyValue + addValue, a)
        Next
        sendArrays()
    End Sub

    ''' <summary>
    ''' Replaces the selected span of the focused grid with a straight line between its ends. A
    ''' single breakpoint changes nothing and sends nothing.
    ''' </summary>
    Public Sub Smooth()
        Dim i As Integer
        Dim stepp As Single
        Dim value1, value2 As Single
        Dim grid As MyOtherDataGridView = focusedGrid()

        FindMaxMinSelectedRegion(grid)
        If selectedColMax = selectedColMin Then Exit Sub

        value1 = CSng(grid.Item(selectedColMax, 0).Value)
        value2 = CSng(grid.Item(selectedColMin, 0).Value)
        stepp = (value1 - value2) / (selectedColMax - selectedColMin)

        For i = selectedColMin To selectedColMax
            AdjustArray(gridWithFocus, value2 + (stepp * (i - selectedColMin)), i)
        Next
        sendArrays()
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
