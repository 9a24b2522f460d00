''' <summary>
''' The engine data window: the main live values as label and value pairs in a two-row grid. Each
''' value goes to the label and data cells that InitData gives it in realTimeData (.cell).
''' </summary>
Public Class frmData
    Inherits System.Windows.Forms.Form

    Private windowNumber As Integer
    ''' <summary>
    ''' Built in New rather than by the designer, and the only control on the form; DataGridMove
    ''' stretches it over the whole client area.
    ''' </summary>
    Friend WithEvents dataGrid As simpleGrid

    Public Sub New()

        dataGrid = New simpleGrid
        ' A display-only grid: read-only, one cell selectable, no headers or scroll bars and no
        ' auto-sizing, because DataGridMove sets every column width and row height by hand.
        With dataGrid
            .ShowEditingIcon = False
            .ColumnHeadersVisible = False
            .RowHeadersVisible = False
            .ScrollBars = ScrollBars.None
            .MultiSelect = False
            .ReadOnly = True
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
            .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.None
            ' Six label/value pairs: the label in the even column, the value to its right.
            .ColumnCount = 12
            ' Every .cell position in realTimeData must fall within these 12 columns and 2 rows.
            ' SetupDataGrid and UpdateDataGrid index the grid with those positions directly, and
            ' an index outside the grid throws.
            .RowCount = 2
        End With
        Me.Controls.Add(dataGrid)

        ' The grid sets no font of its own, so it takes this one.
        Me.Font = New Font("Arial", CSng(frmGlobal.fontSize9), FontStyle.Regular)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        ' Manual placement lets the Top and Left that SetupWindow reads from saveWindow take
        ' effect, rather than a position chosen by Windows.
        Me.StartPosition = FormStartPosition.Manual
        Me.DoubleBuffered = True

        ' Index into frmGlobal.saveWindow, also the windowWithFocus value.
        windowNumber = DATA_DISPLAY
    End Sub

    ''' <summary>
    ''' Other code can read windowWithFocus to tell which window is in front; Deactivate sets it
    ''' back to 0.
    ''' </summary>
    Private Sub frmData_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        frmGlobal.windowWithFocus = windowNumber
    End Sub

    Private Sub frmData_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        frmGlobal.windowWithFocus = 0
    End Sub

    ''' <summary>
    ''' Only a close by the user marks the window as closed in saveWindow, but the window state is
    ''' stored on every close. With overrideDisposeFlag set, the close is cancelled and the form is
    ''' only hidden, so this instance and its grid stay alive for the next SetupWindow.
    ''' </summary>
    Private Sub frmData_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If e.CloseReason = CloseReason.UserClosing Then
            frmGlobal.saveWindow(windowNumber).open = False
        End If
        frmGlobal.saveWindow(windowNumber).windowState = CInt(Me.WindowState)
        If frmGlobal.overrideDisposeFlag Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Also called when the lambda display changes, so the labels are written here each time.
    ''' </summary>
    Public Sub SetupWindow()
        frmGlobal.saveWindow(windowNumber).open = True

        ' Bounds are applied only while the window is Normal, and the saved state is set after
        ' them. A window saved maximized therefore still gets its normal bounds back when it is
        ' restored.
        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = frmGlobal.saveWindow(windowNumber).top
            Me.Left = frmGlobal.saveWindow(windowNumber).left
            Me.Width = frmGlobal.saveWindow(windowNumber).width
            Me.Height = frmGlobal.saveWindow(windowNumber).height
        End If
        Me.WindowState = frmGlobal.saveWindow(windowNumber).windowState

        Me.Visible = True

        ' Order matters: SetupDataGrid styles the cells and writes the labels, UpdateDataGrid
        ' fills the values, and DataGridMove then fits the grid to the window at its restored
        ' size.
        SetupDataGrid()
        UpdateDataGrid()
        DataGridMove()
    End Sub

    Sub SaveFormPosition()
        ' Only Normal bounds are saved, so a minimized or maximized size never replaces the stored
        ' normal one.
        If Me.WindowState = FormWindowState.Normal Then
            frmGlobal.saveWindow(windowNumber).top = Me.Top
            frmGlobal.saveWindow(windowNumber).left = Me.Left
            frmGlobal.saveWindow(windowNumber).width = Me.Width
            frmGlobal.saveWindow(windowNumber).height = Me.Height
        End If
    End Sub

    ''' <summary>
    ''' Resize fires on every size change, including maximize and restore, so the layout follows all
    ''' of them; the position is saved only in ResizeEnd.
    ''' </summary>
    Private Sub frmData_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        DataGridMove()
    End Sub

    Private Sub frmData_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        SaveFormPosition()
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' The grid fills the window; the width is split evenly over the 12 columns and the height
    ''' over the 2 rows.
    ''' </summary>
    Private Sub DataGridMove()
        Dim i As Integer

        With dataGrid
            .Location = New System.Drawing.Point(0, 0)
            .Size = New System.Drawing.Size(Me.ClientSize.Width, Me.ClientSize.Height)
            For i = 0 To .ColumnCount - 1
                ' Integer division gives each column an equal share and leaves the remainder
                ' unused: a 605-pixel client width gives 605 \ 12 = 50 pixels per column, with 5
                ' pixels to spare. The floor of 5 keeps columns and rows above zero in a tiny
                ' window.
                .Columns(i).Width = Math.Max(5, .Width \ .ColumnCount)
            Next
            For i = 0 To .RowCount - 1
                .Rows(i).Height = Math.Max(5, .Height \ .RowCount)
            Next
        End With
    End Sub

    Private Sub SetupDataGrid()
        Dim col As Integer
        Dim row As Integer

        With dataGrid
            For col = 0 To .ColumnCount - 1
                .Columns(col).SortMode = DataGridViewColumnSortMode.NotSortable
                For row = 0 To .RowCount - 1
                    ' Even columns take the label colours and odd columns the data colours, so the
                    ' colours only match when each colLabel is even and each colData is odd.
                    If col Mod 2 = 0 Then
                        .Item(col, row).Style.ForeColor = frmGlobal.foreColorLabel
                        .Item(col, row).Style.BackColor = frmGlobal.backColorLabel
                    Else
                        .Item(col, row).Style.ForeColor = frmGlobal.foreColorData
                        .Item(col, row).Style.BackColor = frmGlobal.backColorData
                    End If
                    .Item(col, row).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    ' A selected cell looks the same as the others.
                    .Item(col, row).Style.SelectionBackColor = .Item(col, row).Style.BackColor
                    .Item(col, row).Style.SelectionForeColor = .Item(col, row).Style.ForeColor
                Next
            Next
        End With

        ' Lambda #2 and the extra value share the cells of Lambda #1 and Desired, which are shown.
        With frmGlobal.realTimeData
            ' Each label goes to its own colLabel and rowLabel; if two entries named the same
            ' cell, the later write here would be the one shown.
            dataGrid.Item(.rpm.cell.colLabel, .rpm.cell.rowLabel).Value = .rpm.label
            dataGrid.Item(.ignition.cell.colLabel, .ignition.cell.rowLabel).Value = .ignition.label
            dataGrid.Item(.fuel.cell.colLabel, .fuel.cell.rowLabel).Value = .fuel.label
            dataGrid.Item(.duty.cell.colLabel, .duty.cell.rowLabel).Value = .duty.label
            dataGrid.Item(.tps.cell.colLabel, .tps.cell.rowLabel).Value = .tps.label
            dataGrid.Item(.map.cell.colLabel, .map.cell.rowLabel).Value = .map.label
            dataGrid.Item(.air.cell.colLabel, .air.cell.rowLabel).Value = .air.label
            dataGrid.Item(.water.cell.colLabel, .water.cell.rowLabel).Value = .water.label
            dataGrid.Item(.battery.cell.colLabel, .battery.cell.rowLabel).Value = .battery.label
            dataGrid.Item(.barometer.cell.colLabel, .barometer.cell.rowLabel).Value = .barometer.label
            dataGrid.Item(.lambda1.cell.colLabel, .lambda1.cell.rowLabel).Value = .lambda1.label
            dataGrid.Item(.lambdaControlDesiredLambda.cell.colLabel, .lambdaControlDesiredLambda.cell.rowLabel).Value = .lambdaControlDesiredLambda.label
        End With
    End Sub

    ''' <summary>
    ''' Called by the live poll: each value in its own format with its unit, e.g. 3456 RPM in
    ''' format "0" shows "3456".
    ''' </summary>
    Public Sub UpdateDataGrid()
        With frmGlobal.realTimeData
            ' The calibrated value is formatted with the entry's format string, and its unit is
            ' appended with nothing in between: a battery value of 13.84 with format "0.0" and
            ' unit "V" would show "13.8V".
            dataGrid.Item(.rpm.cell.colData, .rpm.cell.rowData).Value = Format$(.rpm.cal, .rpm.format) & .rpm.unit
            dataGrid.Item(.ignition.cell.colData, .ignition.cell.rowData).Value = Format$(.ignition.cal, .ignition.format) & .ignition.unit
            dataGrid.Item(.fuel.cell.colData, .fuel.cell.rowData).Value = Format$(.fuel.cal, .fuel.format) & .fuel.unit
            dataGrid.Item(.duty.cell.colData, .duty.cell.rowData).Value = Format$(.duty.cal, .duty.format) & .duty.unit
            dataGrid.Item(.tps.cell.colData, .tps.cell.rowData).Value = Format$(.tps.cal, .tps.format) & .tps.unit
            dataGrid.Item(.map.cell.colData, .map.cell.rowData).Value = Format$(.map.cal, .map.format) & .map.unit
            dataGrid.Item(.air.cell.colData, .air.cell.rowData).Value = Format$(.air.cal, .air.format) & .air.unit
            dataGrid.Item(.water.cell.colData, .water.cell.rowData).Value = Format$(.water.cal, .water.format) & .water.unit
            dataGrid.Item(.battery.cell.colData, .battery.cell.rowData).Value = Format$(.battery.cal, .battery.format) & .battery.unit
            dataGrid.Item(.barometer.cell.colData, .barometer.cell.rowData).Value = Format$(.barometer.cal, .barometer.format) & .barometer.unit
            dataGrid.Item(.lambda1.cell.colData, .lambda1.cell.rowData).Value = Format$(.lambda1.cal, .lambda1.format) & .lambda1.unit
            dataGrid.Item(.lambdaControlDesiredLambda.cell.colData, .lambdaControlDesiredLambda.cell.rowData).Value = Format$(.lambdaControlDesiredLambda.cal, .lambdaControlDesiredLambda.format) & .lambdaControlDesiredLambda.unit
        End With
    End Sub

End Class
