Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows
Imports System.Windows.Forms
Imports System.Environment


''' <summary>
''' Shows one row of fuel close angles, one column per engine speed point, below a small grid of
''' live values. Edits are clamped, stored in the shared engine data and then sent.
''' </summary>
Public Class frmFuelAngle

    Private windowNumber As Integer
    Private setupFlag As Boolean = True
    Private selectedColMax As Integer
    Private selectedColMin As Integer
    Private dataGrid As simpleGrid

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        windowNumber = 50
        ' Add any initialization after the InitializeComponent() call.
        Me.Text = "Fuel Angle - Injector Close Angle (deg) BTDC"

        ' Creates dataGrid, which MoveGrids and updateValues both read. It must exist before
        ' setupFlag is cleared.
        Me.Font = New Font("Arial", CSng(frmGlobal.fontSize8), FontStyle.Regular)
        setupDataGrid()
        setupGrids()

        ' From here on, Resize events reposition the grids. Until now MoveGrids returned early.
        setupFlag = False

        ' Only Interpolate stays visible in the menu. The hidden items' Click handlers and the
        ' plus and minus keys still reach frmMain.AddMultiply.
        MenuItemAdd.Visible = False
        MenuItemDivide.Visible = False
        MenuItemMultiply.Visible = False
        MenuItemSubtract.Visible = False

    End Sub


#Region " Setup Form "
    Public Sub setupGrids()
        Dim a, b, ii As Integer
        b = frmGlobal.arrayData.rpmPoints

        ' The loop is inclusive of rpmPoints, so rpmLabels and rpmArray need at least rpmPoints +
        ' 1 entries.
        For a = 0 To b
            frmGlobal.arrayData.rpmLabels(a) = frmGlobal.arrayData.rpmArray(a).ToString(frmGlobal.arrayData.rpmFormat)
        Next

        Me.SuspendLayout()

        With myGrid1
            .Font = New Font("Arial", CSng(frmGlobal.fontSize8), FontStyle.Regular)
            .MyUnitFlag = 7
            .MyTypeFlag = 1    ' angle setup is identical to Timing, so it will be used instead of a new Type 
            ' The column count comes from the upper bound of rpmArray, not from rpmPoints.
            ' fuelAngleArray needs at least this many entries or the fill loop below fails.
            .ColumnCount = (UBound(frmGlobal.arrayData.rpmArray) + 1)
            .RowCount = 1

            For a = 0 To .ColumnCount - 1
                .Columns(a).Name = "X"
                .Columns(a).SortMode = DataGridViewColumnSortMode.NotSortable
                .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                .Columns(a).DefaultCellStyle.Format = "F1"
            Next

            .SelectionMode = DataGridViewSelectionMode.ColumnHeaderSelect
            .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .RowHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

            ' Values are stored as text already rounded to one decimal. ModifyLocalGrid and
            ' SmoothLocalGrid read them back from this text.
            For a = 0 To .ColumnCount - 1

                ' ``````````````FUEL ANGLE ARRAY````````````````
                .Item(a, 0).Value = frmGlobal.EcuUnitsToAngle(frmGlobal.engineData.fuelAngleArray(a)).ToString("F1")
                .Item(a, 0).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                .Item(a, 0).Style.BackColor = frmGlobal.FuelArrayMarkerColor(0)
                .Item(a, 0).Style.Format = "F1"
            Next
        End With

        Me.ResumeLayout()
        Me.Refresh()

    End Sub
    ''' <summary>
    ''' Uses the same id 50 as windowNumber; frmDeactivate resets it to 0.
    ''' </summary>
    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated

        ' Grids use data table for scroll bars so after setting visible, must update the values.
        frmGlobal.windowWithFocus = 50
        'Need to setup menu help and button
        ' The grid which has focus is the one used.
        With quateTra.frmMain
            .SetupAddMultSmooth(6)

        End With

        setupGridMenuStrip()		' update button and menu text.
        quateTra.frmMain.draw2Dgraph()

    End Sub
    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        frmGlobal.windowWithFocus = 0

        ' Calling unselectAll from within the deactivate routine creates a null sort exception, I think because both tables don't have the same # of columns.
        ' It works fine when called from the form.activated routine though because any new Selection's always cancel out existing ones.
    End Sub
    ''' <summary>
    ''' When overrideDisposeFlag is set, the close is cancelled and the form is only hidden, so the
    ''' same instance can be shown again. The window state is saved on every close, but the open
    ''' flag is cleared only on user closes.
    ''' </summary>
    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If e.CloseReason = CloseReason.UserClosing Then
            frmGlobal.saveWindow(windowNumber).open = False    ' MDI Forms don't close, so their menu checkboxes are always valid unless we update here when closing.
        End If
        frmGlobal.saveWindow(windowNumber).windowState = CInt(Me.WindowState)
        If frmGlobal.overrideDisposeFlag Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Bounds are restored only while the form is Normal, and then the saved state is applied,
    ''' which matches SaveFormPosition. setupFlag stays True through setupGrids so that Resize
    ''' events raised by these changes do not run MoveGrids early.
    ''' </summary>
    Public Sub SetupWindow()
        Me.SuspendLayout()

        setupFlag = True
        ' Set MDI window visibility
        frmGlobal.saveWindow(windowNumber).open = True

        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = frmGlobal.saveWindow(windowNumber).top
            Me.Left = frmGlobal.saveWindow(windowNumber).left
            Me.Width = frmGlobal.saveWindow(windowNumber).width
            Me.Height = frmGlobal.saveWindow(windowNumber).height
        End If

        Me.WindowState = CType(frmGlobal.saveWindow(windowNumber).windowState, FormWindowState)


        Me.Visible = False

        ' Need this so .visible Tags are correct when I move them.
        setupGrids()
        setupFlag = False

        ' Runs only after setupFlag is cleared; otherwise it lays nothing out.
        MoveGrids()
        Me.Visible = True
        myGrid1.Visible = True

        MenuItemAdd.Font = New Font("Courier New", CSng(frmGlobal.fontSize8), FontStyle.Regular)
        MenuItemSubtract.Font = New Font("Courier New", CSng(frmGlobal.fontSize8), FontStyle.Regular)
        MenuItemMultiply.Font = New Font("Courier New", CSng(frmGlobal.fontSize8), FontStyle.Regular)
        MenuItemDivide.Font = New Font("Courier New", CSng(frmGlobal.fontSize8), FontStyle.Regular)
        MenuItemSmooth.Font = New Font("Courier New", CSng(frmGlobal.fontSize8), FontStyle.Regular)

        ' Set up the Add, Subtract, Multiply, Divide and Smooth menuitems once.
        MenuItemAdd.ShortcutKeys = Keys.Add Or Keys.Control
        MenuItemSubtract.ShortcutKeys = Keys.Subtract Or Keys.Control
        MenuItemMultiply.ShortcutKeys = Keys.Multiply Or Keys.Control
        MenuItemDivide.ShortcutKeys = Keys.Divide Or Keys.Control
        Me.ResumeLayout()
    End Sub

#End Region
#Region " Form Resize and Move "
    ''' <summary>
    ''' Places myGrid1 10 pixels below dataGrid and 30 pixels narrower than the client area. The
    ''' columns and the row header share the width evenly, with a 42 pixel floor. For example, width
    ''' 600 with 12 columns gives (600 - 25) \ 13 = 44.
    ''' </summary>
    Public Sub MoveGrids()
        Dim a As Integer
        Dim F As Single

        If setupFlag Then Exit Sub

        Dim leftPos As Integer = 10
        Dim topPos As Integer = 10
        Dim rowOffset As Integer = 110

        Dim w, h, scaleFactor As Single
        w = Me.ClientSize.Width - 30

        dataGrid.Location = New Point(10, 10)

        ' -- Fuel Angle Grid --
        myGrid1.Location = New Point(leftPos, dataGrid.Bottom + 10)
        myGrid1.Width = CInt(w)
        myGrid1.Height = 65

        ' Do this so columnwidth will change.
        F = (myGrid1.Width - 25) \ (myGrid1.ColumnCount + 1)
        If (F < 42) Then F = 42
        myGrid1.RowHeadersWidth = CInt(F)
        For a = 0 To myGrid1.ColumnCount - 1
            myGrid1.Columns(a).Width = CInt(F)
        Next
    End Sub

    Public Sub SaveFormPosition()
        ' There are 2 problems with MDI child forms and the maximized state.
        ' First, if you maximize a Child Form, the parent is always in the !Maximized state
        ' even though the parent quateTra width/last change because of it.  (so it's basically
        ' maximized with extra width in the quateTra form) So if I save the form position and
        ' then try to resize from menu or anywhere except the actual form itself you have
        ' problems returinng back to the same size because it basically moves each time a
        ' small that - extra for the width parent.
        ' Second problems occurs if you maximize from the parent menu and then must close
        ' and reopen this form.  The size setup is ignored causing again the window
        ' to jump down with the title bar off the screen.
        ' So for MDI child maximized windows, I don't save/reset the !size - just the maximized state
        If Me.WindowState = FormWindowState.Normal Then
            frmGlobal.saveWindow(windowNumber).top = Me.Top
            frmGlobal.saveWindow(windowNumber).left = Me.Left
            frmGlobal.saveWindow(windowNumber).width = Me.Width
            frmGlobal.saveWindow(windowNumber).height = Me.Height
        End If
    End Sub

    Private Sub frmComp_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SetupForm()
    End Sub

    Private Sub frmComp_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        If setupFlag Then Exit Sub
        MoveGrids()
    End Sub
    ''' <summary>
    ''' Position is saved only when a move or resize finishes, not on every Resize event.
    ''' </summary>
    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As EventArgs) Handles Me.ResizeEnd
        SaveFormPosition()
        Me.Refresh()
    End Sub


#End Region
#Region "Update"
    ''' <summary>
    ''' Column 1 shows engine speed with no decimals and column 3 the fuel angle with one decimal.
    ''' Both show -- while the unit is offline.
    ''' </summary>
    Public Sub updateValues()
        If setupFlag Then Exit Sub

        If (frmGlobal.ecuOnline) Then
            dataGrid.Item(3, 0).Value = frmGlobal.realTimeData.fuelAngle.ToString("F1")
            dataGrid.Item(1, 0).Value = frmGlobal.realTimeData.rpm.cal.ToString("F0")
        Else
            dataGrid.Item(3, 0).Value = "--"
            dataGrid.Item(1, 0).Value = "--"
        End If
    End Sub

#End Region
#Region "Grid Routines"

    Private Sub SetupForm()
    End Sub

    ''' <summary>
    ''' Records the selected column span when editing starts, so CellEndEdit can apply the typed
    ''' value to every selected column, not just the edited cell.
    ''' </summary>
    Private Sub myGrid_CellBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles myGrid1.CellBeginEdit
        ' find the selected cells so we can multiply, add or smooth them
        ' find the maximum and minimum columnns
        ' for fuel, there's onkly 1 row (0) so we only work with columns.
        FindMaxMinSelectedRegion(myGrid1)
    End Sub

    ''' <summary>
    ''' Text that does not convert to Single falls back to the stored angle of the edited cell. That
    ''' angle is then written back to the edited column only. The whole array is sent once, after
    ''' all columns are adjusted.
    ''' </summary>
    Private Sub myGrid_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles myGrid1.CellEndEdit
        ' Update the array if the EscKey (cell value reset) was not pressed.
        Dim a, i As Integer
        Dim value As Single

        ' originally I had a rowarray to handle manual or all/timed rpm view.  Since broken, it 
        ' was removed - but if re-instated, then this routine array variable should be readded to both EthernetRcv Modules.

        myGrid1.Item(e.ColumnIndex, e.RowIndex).Style.BackColor = frmGlobal.FuelArrayMarkerColor(0)

        ' get value or reset to existing if cell contents don't convert to single single
        If myGrid1.myEscKeyPressedFlag = False Then

            With myGrid1
                Try
                    value = CSng(.Item(e.ColumnIndex, e.RowIndex).Value)
                Catch
                    value = frmGlobal.EcuUnitsToAngle(frmGlobal.engineData.fuelAngleArray(e.ColumnIndex))
                    selectedColMin = e.ColumnIndex : selectedColMax = e.ColumnIndex
                End Try

                For a = selectedColMin To selectedColMax
                    AdjustFuelAngleArray(value, a)
                Next
            End With

            frmEthernet.WriteFuelAngleArrays()
            frmMain.draw2Dgraph()
        End If

    End Sub

    ''' <summary>
    ''' Leaves selectedColMin and selectedColMax unchanged when nothing is selected, so callers then
    ''' act on the previous span. Only column indices are compared because the grid has one row. A
    ''' selection of columns 2, 5 and 3 gives min 2 and max 5, and every column between them is
    ''' changed, including column 4.
    ''' </summary>
    Private Sub FindMaxMinSelectedRegion(ByVal Grid As MyOtherDataGridView)

        ' find the selected cells that can be + - Multiplied, Added, Subtracted and Smoothed
        Dim a, i As Integer
        Dim total As Integer

        total = Grid.GetCellCount(DataGridViewElementStates.Selected)
        ' find the maximum and minimum columnns
        ' for fuel, there's onkly 1 row (0) so we only work with columns.

        If total <> 0 Then
            selectedColMax = Grid.SelectedCells(0).ColumnIndex
            selectedColMin = Grid.SelectedCells(0).ColumnIndex
            If total >= 2 Then
                For i = 1 To total - 1
                    a = Grid.SelectedCells(i).ColumnIndex
                    If selectedColMax < a Then selectedColMax = a
                    If selectedColMin > a Then selectedColMin = a
                Next
            End If
        End If

    End Sub

    Public Sub ModifyGrid(ByVal [add] As Single, ByVal mult As Single)
        ModifyLocalGrid(myGrid1, add, mult)
    End Sub

    ''' <summary>
    ''' Each selected column becomes value * mult + add and is then clamped to 0..720. For example,
    ''' 10.0 with mult 1.1 and add 2 gives 13. The value is read from the one-decimal cell text, so
    ''' repeated operations build on rounded values.
    ''' </summary>
    Public Sub ModifyLocalGrid(ByVal Grid As MyOtherDataGridView, ByVal [add] As Single, ByVal mult As Single)
        Dim a As Integer
        Dim value As Single

        FindMaxMinSelectedRegion(Grid)

        For a = selectedColMin To selectedColMax
            value = CSng((Grid.Item(a, 0).Value * mult) + [add])
            AdjustFuelAngleArray(value, a)
        Next

        frmEthernet.WriteFuelAngleArrays()
        frmMain.draw2Dgraph()
    End Sub

    ''' <summary>
    ''' Clamps to 0..720 degrees before converting to unit counts. The cell is then redisplayed from
    ''' the converted array value, so it shows what the array holds rather than what was typed.
    ''' </summary>
    Private Sub AdjustFuelAngleArray(ByVal value As Single, ByVal col As Integer)
        Dim arrayVal As Single

        arrayVal = value
        If arrayVal > 720 Then arrayVal = 720
        If arrayVal < 0 Then arrayVal = 0

        frmGlobal.engineData.fuelAngleArray(col) = frmGlobal.AngleToEcuUnits(arrayVal)

        myGrid1.Item(col, 0).Value = frmGlobal.EcuUnitsToAngle(frmGlobal.engineData.fuelAngleArray(col)).ToString("F1")
    End Sub

    Public Sub Smooth()
        ' find the maximum and minimum columnns
        ' for fuel, there's onkly 1 row (0) so we only work with columns.
        SmoothLocalGrid(myGrid1)
    End Sub

    ''' <summary>
    ''' Replaces the selected span with a straight line between its end cells. For example, ends 10
    ''' and 30 over columns 2 to 6 give a step of 5 and values 10, 15, 20, 25, 30. A single-column
    ''' span exits before sending anything, which also keeps the division below away from zero.
    ''' </summary>
    Private Sub SmoothLocalGrid(ByVal Grid As MyOtherDataGridView)
        Dim a, i As Integer
        Dim stepp As Single
        Dim value1, value2 As Single

        FindMaxMinSelectedRegion(Grid)
        a = (selectedColMax - selectedColMin)
        If a = 0 Then Exit Sub

        value1 = CSng(Grid.Item(selectedColMax, 0).Value)
        value2 = CSng(Grid.Item(selectedColMin, 0).Value)

        stepp = CSng((value1 - value2) / a)

        For i = selectedColMin To selectedColMax
            value1 = value2 + (stepp * (i - selectedColMin))
            AdjustFuelAngleArray(value1, i)
        Next

        frmEthernet.WriteFuelAngleArrays()
        frmMain.draw2Dgraph()
    End Sub

    Private Sub menuSmooth_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' corrected routine for pe4 Version 29
        Smooth()
    End Sub


#End Region
#Region "Button/Menu"

    ''' <summary>
    ''' Operand text comes from frmMain's toolbar boxes. It is reread on every activation so the
    ''' labels track the current operands.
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

    ''' <summary>
    ''' Plus and minus, from the keypad or the main keyboard, go to frmMain.AddMultiply with codes 1
    ''' and 2. They are consumed here, so they are not typed into a cell. Modifier bits are masked
    ''' off, so Ctrl or Shift combinations act the same. All other keys take the normal path.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean

        Dim GoodKey As Boolean = True

        Select Case (keyData And Keys.KeyCode)
            Case Keys.Add, Keys.Oemplus

                frmMain.AddMultiply(1)

            Case Keys.Subtract, Keys.OemMinus
                frmMain.AddMultiply(2)
            Case Else
                Return MyBase.ProcessCmdKey(msg, keyData)
        End Select

        Return GoodKey

    End Function
#End Region
#Region " Setup Data Grid Size"

    ''' <summary>
    ''' Builds the fixed one-row, four-column display grid: labels in columns 0 and 2, live values
    ''' in 1 and 3. It is disabled so it takes no focus or user input. Size is the row heights plus
    ''' 4 and the column widths plus 1 each, giving 404 by 28.
    ''' </summary>
    Private Sub setupDataGrid()
        Dim gridHeight, gridWidth, rowIndex, colIndex, col, row As Integer
        Dim pt As Point

        ' ------------------
        dataGrid = New simpleGrid

        Me.Controls.Add(dataGrid)

        With dataGrid
            ' Need to set the grid value so updateValues works correctly; if disabled, there is problem
            ' This grid used to just show the values, but is now just used to show the current RPM.
            .RowCount = 1
            .ColumnCount = 4
            .RowHeadersVisible() = False
            .ColumnHeadersVisible() = False
            .Visible = True
            .ScrollBars = ScrollBars.None
            .Enabled = False

            gridHeight = 0   ' amount to add for Grid Y Size
            For rowIndex = 0 To (.RowCount - 1)
                .Rows(rowIndex).Height = 24
                gridHeight = gridHeight + .Rows(rowIndex).Height
            Next
            gridHeight = gridHeight + 4   ' add for borders

            .Columns(0).Width = 100
            .Columns(1).Width = 100
            .Columns(2).Width = 100
            .Columns(3).Width = 100

            gridWidth = 0
            For colIndex = 0 To (.ColumnCount - 1)
                gridWidth = gridWidth + .Columns(colIndex).Width + 1
            Next

            .ClearSelection()
            .Size = New Point(gridWidth, gridHeight)

            For col = 0 To (.ColumnCount - 1)
                For row = 0 To (.RowCount - 1)
                    .Item(col, row).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .Item(col, row).Style.Format = "F0"
                    .Item(col, row).Style.BackColor = Color.Blue
                    .Item(col, row).Style.ForeColor = Color.White
                    .Item(col, row).Style.Font = New Font("Arial", CSng(frmGlobal.fontSize10), FontStyle.Regular)
                    .Item(col, row).Style.SelectionBackColor = .Item(col, row).Style.BackColor   ' can't be empty
                    .Item(col, row).Style.SelectionForeColor = .Item(col, row).Style.ForeColor   ' can't be empty
                Next
            Next

            .Item(0, 0).Value = ("RPM")
            .Item(2, 0).Value = ("Fuel Angle")
        End With

    End Sub


#End Region
End Class
