''' <summary>
''' Coil charge time: a 5 x 5 table of charge times in ms, battery volts down the rows and rpm
''' across the columns, with both axes editable and the live cell marked. Each accepted edit is
''' kept in engineData and sent whole with WriteChargeTime.
''' </summary>
Public Class frmChargeTime

    Private windowNumber As Integer
    ''' <summary>
    ''' True until SetupFrame has built the controls; the edit handlers ignore events until then.
    ''' </summary>
    Private setupFlag As Boolean

    Private frame(2) As MyFrameBox
    Private WithEvents grid As MyOtherDataGridView
    Private WithEvents voltGrid As MyOtherDataGridView
    Private WithEvents rpmGrid As MyOtherDataGridView
    Private dataGrid As simpleGrid
    Const DATA_ROW_RPM As Integer = 0
    Const DATA_ROW_BATTERY As Integer = 1
    Const DATA_ROW_CHARGE As Integer = 2

    Private selectedRowMax As Integer
    Private selectedRowMin As Integer
    Private selectedColMax As Integer
    Private selectedColMin As Integer
    ''' <summary>
    ''' The cell marked by the last live update, repainted in the normal colour before the next.
    ''' </summary>
    Private liveRow As Integer
    Private liveCol As Integer

    Private myColor As Color
    Private axisBackColor As Color

    Public Sub New()
        ' Resize fires inside InitializeComponent before any controls exist.
        setupFlag = True
        InitializeComponent()
        ' Index into saveWindow, and the value written to windowWithFocus on activation.
        windowNumber = CHARGE_TIME_WINDOW
        Me.Text = "Coil Charge Time"
    End Sub

    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        windowWithFocus = 82
    End Sub

    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
        windowWithFocus = 0
    End Sub

    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        ' Only a user close clears the open flag. Other close reasons leave it as saved.
        If e.CloseReason = CloseReason.UserClosing Then
            saveWindow(windowNumber).open = False
        End If
        saveWindow(windowNumber).windowState = Me.WindowState
        ' Hiding instead of closing keeps the controls for the next SetupWindow.
        If overrideDisposeFlag = True Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub

    Public Sub SetupWindow()
        saveWindow(windowNumber).open = True
        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
            Me.ClientSize = New Point(590, 225)
        End If
        Me.WindowState = saveWindow(windowNumber).windowState
        Me.Visible = True

        If setupFlag = True Then
            SetupFrame()
            setupFlag = False
        End If
        UpdateText()
    End Sub

    Public Sub SaveFormPosition()
        If Me.WindowState = FormWindowState.Normal Then
            saveWindow(windowNumber).top = Me.Top
            saveWindow(windowNumber).left = Me.Left
            saveWindow(windowNumber).width = Me.Width
            saveWindow(windowNumber).height = Me.Height
        End If
    End Sub

    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As EventArgs) Handles Me.ResizeEnd
        SaveFormPosition()
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Builds the live panel, the table and its two axis grids, the volts to the left of the table
    ''' and the rpm below it.
    ''' </summary>
    Private Sub SetupFrame()
        Dim col, row As Integer

        Me.SuspendLayout()
        Me.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        myColor = IgnitionArrayMarkerColor(0)
        axisBackColor = Color.SkyBlue

        For col = 0 To UBound(frame)
            frame(col) = New MyFrameBox
            Me.Controls.Add(frame(col))
        Next
        frame(0).Text = "Charge Time (ms)"
        frame(1).Text = "Battery (V)"
        frame(2).Text = "RPM"

        grid = newGrid(5, 5, myColor)
        frame(0).Controls.Add(grid)
        voltGrid = newGrid(5, 1, axisBackColor)
        frame(1).Controls.Add(voltGrid)
        rpmGrid = newGrid(1, 5, axisBackColor)
        frame(2).Controls.Add(rpmGrid)

        dataGrid = New simpleGrid
        Me.Controls.Add(dataGrid)
        With dataGrid
            .RowCount = 3
            .ColumnCount = 2
            .RowHeadersVisible = False
            .ColumnHeadersVisible = False
            .ScrollBars = ScrollBars.None
            .Enabled = False
            .Columns(0).Width = 100
            .Columns(1).Width = 100
            For row = 0 To .RowCount - 1
                .Rows(row).Height = 24
            Next
            ' 3 rows of 24 plus 4 for borders, and 2 columns of 100 plus 1 each.
            .Size = New Point(202, 76)
            For col = 0 To .ColumnCount - 1
                For row = 0 To .RowCount - 1
                    .Item(col, row).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .Item(col, row).Style.BackColor = Color.Blue
                    .Item(col, row).Style.ForeColor = Color.White
                    .Item(col, row).Style.Font = New Font("Arial", fontSize10, FontStyle.Regular)
                    .Item(col, row).Style.SelectionBackColor = .Item(col, row).Style.BackColor
                    .Item(col, row).Style.SelectionForeColor = .Item(col, row).Style.ForeColor
                Next
            Next
            .Item(0, DATA_ROW_RPM).Value = "RPM"
            .Item(0, DATA_ROW_BATTERY).Value = "Battery"
            .Item(0, DATA_ROW_CHARGE).Value = "Charge Time"
            .ClearSelection()
        End With

        ' Place the controls.
        dataGrid.Location = New Point(10, 10)
        voltGrid.Location = New Point(10, 20)
        grid.Location = New Point(10, 20)
        rpmGrid.Location = New Point(10, 20)
        frame(1).Location = New Point(dataGrid.Right + 10, 10)
        frame(1).Size = New Point(voltGrid.Width + 20, grid.Bottom + 10)
        frame(0).Location = New Point(frame(1).Right + 10, 10)
        frame(0).Size = New Point(grid.Width + 20, grid.Bottom + 10)
        frame(2).Location = New Point(frame(0).Left, frame(0).Bottom + 10)
        frame(2).Size = New Point(frame(0).Width, rpmGrid.Bottom + 10)

        Me.ResumeLayout()
    End Sub

    ''' <summary>
    ''' A headerless grid of 50 pixel cells, in the one colour given.
    ''' </summary>
    Private Function newGrid(ByVal rows As Integer, ByVal cols As Integer, ByVal backColor As Color) As MyOtherDataGridView
        Dim col, row As Integer
        Dim myGrid As New MyOtherDataGridView

        With myGrid
            .RowCount = rows
            .ColumnCount = cols
            .RowHeadersVisible = False
            .ColumnHeadersVisible = False
            .ScrollBars = ScrollBars.None
            .Visible = True
            .Size = New Point(50 * cols + 3, .Rows(0).Height * rows + 3)
            For col = 0 To cols - 1
                .Columns(col).Width = 50
                .Columns(col).SortMode = DataGridViewColumnSortMode.NotSortable
                For row = 0 To rows - 1
                    .Item(col, row).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .Item(col, row).Style.BackColor = backColor
                Next
            Next
            .ClearSelection()
        End With
        newGrid = myGrid
    End Function

    ''' <summary>
    ''' Shows the table and both axes as engineData holds them.
    ''' </summary>
    Public Sub UpdateText()
        Dim col, row As Integer

        For row = 0 To 4
            voltGrid(0, row).Value = EcuUnitsToBatteryVolts(engineData.chargeTimeVoltArray(row)).ToString("F1")
            For col = 0 To 4
                grid(col, row).Value = EcuUnitsToDwellTime(engineData.chargeTimeValueArray(row, col)).ToString("F2")
            Next
        Next
        For col = 0 To 4
            rpmGrid(col, 0).Value = engineData.chargeTimeRpmArray(col).ToString("F0")
        Next
        updateDataGridValues()
    End Sub

    ''' <summary>
    ''' Live rpm, battery and charge time, and the table cell nearest to the live rpm and volts
    ''' painted red. Offline the values show "--" and no cell is marked.
    ''' </summary>
    Public Sub updateDataGridValues()
        Dim index As Integer
        Dim row As Integer
        Dim col As Integer

        If setupFlag Then Exit Sub

        grid(liveCol, liveRow).Style.BackColor = myColor

        If ecuOnline = False Then
            dataGrid(1, DATA_ROW_RPM).Value = "--"
            dataGrid(1, DATA_ROW_BATTERY).Value = "--"
            dataGrid(1, DATA_ROW_CHARGE).Value = "--"
        Else
            dataGrid(1, DATA_ROW_RPM).Value = realTimeData.rpm.cal.ToString("F0")
            dataGrid(1, DATA_ROW_BATTERY).Value = realTimeData.battery.cal.ToString("F1")
            ' The live charge time arrives in hundredths of a ms.
            dataGrid(1, DATA_ROW_CHARGE).Value = (realTimeData.chargeTime / 100).ToString("F2")

            row = 0
            col = 0
            For index = 1 To 4
                If Math.Abs(realTimeData.battery.cal - EcuUnitsToBatteryVolts(engineData.chargeTimeVoltArray(index))) < _
                   Math.Abs(realTimeData.battery.cal - EcuUnitsToBatteryVolts(engineData.chargeTimeVoltArray(row))) Then
                    row = index
                End If
                If Math.Abs(realTimeData.rpm.cal - engineData.chargeTimeRpmArray(index)) < _
                   Math.Abs(realTimeData.rpm.cal - engineData.chargeTimeRpmArray(col)) Then
                    col = index
                End If
            Next
            liveRow = row
            liveCol = col
            grid(liveCol, liveRow).Style.BackColor = Color.Red
        End If
    End Sub

#Region "Grid edits"

    ''' <summary>
    ''' The bounding box of the selection is taken when editing starts. CellEndEdit writes the
    ''' typed value to every cell inside it.
    ''' </summary>
    Private Sub FindMaxMinSelectedRegion(ByVal myGrid As MyOtherDataGridView)
        Dim index As Integer
        Dim cnt As Integer
        Dim row As Integer
        Dim col As Integer

        cnt = myGrid.GetCellCount(DataGridViewElementStates.Selected)
        If cnt <> 0 Then
            selectedRowMax = myGrid.SelectedCells(0).RowIndex
            selectedRowMin = myGrid.SelectedCells(0).RowIndex
            selectedColMax = myGrid.SelectedCells(0).ColumnIndex
            selectedColMin = myGrid.SelectedCells(0).ColumnIndex
            For index = 1 To cnt - 1
                row = myGrid.SelectedCells(index).RowIndex
                col = myGrid.SelectedCells(index).ColumnIndex
                If selectedRowMax < row Then selectedRowMax = row
                If selectedRowMin > row Then selectedRowMin = row
                If selectedColMax < col Then selectedColMax = col
                If selectedColMin > col Then selectedColMin = col
            Next
        End If
    End Sub

    Private Sub anyGrid_CellBeginEdit(ByVal sender As Object, ByVal e As DataGridViewCellCancelEventArgs) Handles grid.CellBeginEdit, voltGrid.CellBeginEdit, rpmGrid.CellBeginEdit
        FindMaxMinSelectedRegion(CType(sender, MyOtherDataGridView))
    End Sub

    ''' <summary>
    ''' Text that is not a number leaves the stored values as they were. Each cell is then shown
    ''' again from engineData, so it shows what is kept, rounded to the ECU's units.
    ''' </summary>
    Private Sub anyGrid_CellEndEdit(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles grid.CellEndEdit, voltGrid.CellEndEdit, rpmGrid.CellEndEdit
        Dim myGrid As MyOtherDataGridView = CType(sender, MyOtherDataGridView)
        Dim value As Single
        Dim row, col As Integer

        If setupFlag Then Exit Sub

        If myGrid.myEscKeyPressedFlag = False And Single.TryParse(CStr(myGrid(e.ColumnIndex, e.RowIndex).Value), value) Then
            For row = selectedRowMin To selectedRowMax
                For col = selectedColMin To selectedColMax
                    If myGrid Is grid Then
                        ' DwellTimeToEcuUnits holds the time to 0..12.5 ms.
                        engineData.chargeTimeValueArray(row, col) = DwellTimeToEcuUnits(value)
                    ElseIf myGrid Is voltGrid Then
                        engineData.chargeTimeVoltArray(row) = BatteryVoltsToEcuUnits(value)
                    Else
                        If value < 0 Then value = 0
                        If value > 65535 Then value = 65535
                        engineData.chargeTimeRpmArray(col) = CUShort(value)
                    End If
                Next
            Next
            frmEthernet.WriteChargeTime()
        End If
        UpdateText()
    End Sub

#End Region

End Class
