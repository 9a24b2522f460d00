' Hosts one editable lookup table (fuel, ignition or desired lambda, fixed by the constructor's
' typeFlag) in a MyDataGridView whose columns are rpm break points and whose rows are load break
' points, and keeps the grid, the shared frmGlobal arrays and the unit in step. Value edits
' (typing, paste, add and multiply, interpolation, weighted averages, lambda corrections) take an
' undo snapshot, quantize values through AdjustArray or replace the raw array and reload it, then
' send the changed cells through frmEthernet and redraw any visible 3D plot. The
' selected-rectangle fields are shared by all of these edits and are filled by
' FindMaxMinSelectedRegion, which a pending red-block request overrides. Live data drives
' updateCursor, which restores the previous red block, paints the new one and places the blue
' cursor cross and staged borders that Grid_Paint draws. Cell colours come from getGridColor,
' which picks the tracer colour, a five-stop gradient or a stored marker colour.
Imports System.Math
Public Class frmGrid

    ''' <summary>
    ''' False until SetupWindow has finished building the grid; GridMove, enableGradient and the
    ''' enable checkbox handler return early while it is false, so layout work and writes to the
    ''' unit are not triggered during construction or a rebuild.
    ''' </summary>
    Private gridSetupFlag As Boolean
    ''' <summary>
    ''' Table kinds chosen by the constructor's typeFlag; the Select Case blocks on arrayIndex
    ''' branch on these three values, and any other value reaches a Case Else that only prints a
    ''' debug message.
    ''' </summary>
    Const FUEL_ARRAY_INDEX As Integer = 1
    Const IGNITION_ARRAY_INDEX As Integer = 2
    Const DESIRED_LAMBDA_INDEX As Integer = 3
    Private arrayIndex As Integer
    ''' <summary>
    ''' Slot in frmGlobal.saveWindow holding this window's position, size, state and open flag;
    ''' Activated writes the same number into frmGlobal.windowWithFocus.
    ''' </summary>
    Private WindowNumber As Integer

    Public WithEvents Grid As New MyDataGridView

    Private editLeaveCellFlag As Boolean
    Private editCellFlag As Boolean

    ''' <summary>
    ''' Inclusive bounds of the cell rectangle the next edit works on, as grid row (load) and column
    ''' (rpm) indices. They are shared state: FindMaxMinSelectedRegion, the catch blocks in
    ''' Grid_CellEndEdit and menuAfrMultiply2 all overwrite them, and the write calls send exactly
    ''' this rectangle.
    ''' </summary>
    Private selectedRowMax As Integer
    Private selectedRowMin As Integer
    Private selectedColMax As Integer
    Private selectedColMin As Integer

    ''' <summary>
    ''' Lookup indices of the cell block the table is reading from, which is painted red;
    ''' updateCursor compares fresh indices with these to decide whether to repaint.
    ''' </summary>
    Private cursorCurrent As New cursorDataType
    ''' <summary>
    ''' Position, in grid pixels, of the blue cross Grid_Paint draws; -10 places it outside the
    ''' visible area when its cell is scrolled out of view.
    ''' </summary>
    Private cursorDotX As Single
    Private cursorDotY As Single

    Private PenB2 As New Pen(Color.Blue, 2)
    ''' <summary>
    ''' Staged border state built by updateCursorDot and drawn by Grid_Paint; each line flag is
    ''' turned off when the staged index sits on the last rpm or load break point, so no border is
    ''' drawn beyond the table.
    ''' </summary>
    Private drawStagedBordersFlag As Boolean
    Dim stagedBorderX() As Single = New Single(1) {}
    Dim stagedBorderY() As Single = New Single(1) {}
    Dim stagedBorderDrawRpmLine As Boolean
    Dim stagedBorderDrawLoadLine As Boolean
    Private PenBlack2 As New Pen(Color.Black, 2)
    ''' <summary>
    ''' Set by anything that repaints cell backgrounds (LoadData, edits, tracer and red-block
    ''' actions), since that paint covers the red block; the next updateCursor then repaints it even
    ''' when the lookup indices have not moved, and clears the flag.
    ''' </summary>
    Private forceCursorUpdateFlag As Boolean

    ''' <summary>
    ''' Cells visited while a real-time tracer is on, indexed (rpm, load) with indices 0 to 26 in
    ''' each direction; getGridColor gives these cells the tracer colour ahead of any other
    ''' colouring until clearTracer resets them.
    ''' </summary>
    Private tracerArray(26, 26) As Boolean
    ''' <summary>
    ''' Per-cell correction state for the lambda correction commands: only cells still at
    ''' FACTOR_ARRAY_OK are adjusted, an adjusted cell becomes FACTOR_ARRAY_LOCKED so repeating a
    ''' command does not apply its factor twice, and setupTracer resets every cell to OK before
    ''' marking under-sampled ones as too low.
    ''' </summary>
    Private factorArray(26, 26) As Byte
    Const FACTOR_ARRAY_OK = 0
    Const FACTOR_ARRAY_LOCKED = 1
    Const FACTOR_ARRAY_AVERAGE_TOO_LOW = 2

    ''' <summary>
    ''' Scratch rectangle reused by updateCursorDot for each cell it measures.
    ''' </summary>
    Private testRectCol As Rectangle
    Private testRectRow As Rectangle
    ''' <summary>
    ''' Corner points of the staged border polylines, up to 51 each; after updateCursorDot each
    ''' count holds the index of the last point, so Grid_Paint draws count segments from point i to
    ''' point i + 1, and a count of -1 draws nothing.
    ''' </summary>
    Private stagedPointRpmCount As Integer
    Private stagedPointRpmX(50) As Integer
    Private stagedPointRpmY(50) As Integer
    Private stagedPointLoadCount As Integer
    Private stagedPointLoadX(50) As Integer
    Private stagedPointLoadY(50) As Integer
    ''' <summary>
    ''' Largest and smallest values currently shown, refreshed by pickMaxMinGradient and handed to
    ''' the gradient dialog as the grid range; the cell colours themselves come from the stops in
    ''' gridGradientColor.
    ''' </summary>
    Private gridMaxValue As Single
    Private gridMinValue As Single
    ''' <summary>
    ''' Dialogs created once with the form and reused; setupGradient and setupTracer load them with
    ''' the current settings before ShowDialog and read results back afterwards.
    ''' </summary>
    Public myFrmGradient As New frmGradient(0)
    Public myFrmTracer As New frmGradient(1)
    ''' <summary>
    ''' Five colour stops, index 0 for the low end and 4 for the high end, filled by initGridColor
    ''' and blended by pickColor.
    ''' </summary>
    Private gridGradientColor(4) As myGradientColorStruct

    ''' <summary>
    ''' This table's gradient and tracer settings: loaded from frmGlobal in SetupWindow, changed by
    ''' the dialogs and enableGradient, and stored back to frmGlobal on Deactivate.
    ''' </summary>
    Private gridGradient As myGradientStruct
    ''' <summary>
    ''' Custom tool strip items created in the constructor; they replace everything the designer
    ''' placed in MenuStrip1.
    ''' </summary>
    Private WithEvents EnableCheck As MyToolStripCheckBox
    Private WithEvents tracerSetupButton As MyToolStripButton
    Private WithEvents tracerClearButton As MyToolStripButton

    ''' <summary>
    ''' Makes this table the focused one for the main form, syncs the enable checkbox and paints the
    ''' red block at the current lookup indices; the fuel table reads the fuel-specific lookup
    ''' indices, the others the common ones. Because gridSetupFlag is already true here, a checkbox
    ''' state that differs from engineData raises CheckBox1_CheckedChanged and the value is written
    ''' back to the unit.
    ''' </summary>
    Private Sub frmGrid_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        Select Case arrayIndex
            Case FUEL_ARRAY_INDEX
                frmGlobal.windowWithFocus = 1
                frmMain.SetupMarkers(1)
            Case IGNITION_ARRAY_INDEX
                frmGlobal.windowWithFocus = 2
                frmMain.SetupMarkers(2)
            Case DESIRED_LAMBDA_INDEX
                frmGlobal.windowWithFocus = 19
                frmMain.SetupMarkers(3)
            Case Else
                Debug.Print("Error 13")
        End Select
        ' Tells the main form which table its add, multiply and smooth controls now act on;
        ' Deactivate resets this to 0.
        frmMain.SetupAddMultSmooth(arrayIndex)
        editCellFlag = False
        UpdateEnable()
        Select Case arrayIndex
            Case FUEL_ARRAY_INDEX
                cursorCurrent.loadIndexLow = frmGlobal.realTimeData.lookupLoad1Fuel
                cursorCurrent.loadIndexHigh = frmGlobal.realTimeData.lookupLoad2Fuel
                cursorCurrent.rpmIndexLow = frmGlobal.realTimeData.lookupRpm1Fuel
                cursorCurrent.rpmIndexHigh = frmGlobal.realTimeData.lookupRpm2Fuel
            Case Else
                cursorCurrent.loadIndexLow = frmGlobal.realTimeData.lookupLoad1
                cursorCurrent.loadIndexHigh = frmGlobal.realTimeData.lookupLoad2
                cursorCurrent.rpmIndexLow = frmGlobal.realTimeData.lookupRpm1
                cursorCurrent.rpmIndexHigh = frmGlobal.realTimeData.lookupRpm2
        End Select
        ' cursorCurrent already holds the new indices, so this paints them red; the force flag
        ' below makes the next updateCursor repeat the highlight with fresh data.
        HighlightGrid(cursorCurrent, False)
        setupGridMenuStrip()
        forceCursorUpdateFlag = True
    End Sub
    ''' <summary>
    ''' Copies the current add/subtract, multiply/divide and lambda values from the main tool strip
    ''' into the menu captions; the fixed padding lines the values up in a column because
    ''' SetupWindow gives these items the fixed-width Courier New font. Called on each activation,
    ''' so the captions follow changes made in the main window.
    ''' </summary>
    Public Sub setupGridMenuStrip()
        MenuItemAdd.Text = "Add Selected                  " & Trim(frmMain.ToolStripAddSubText.Text)
        MenuItemSubtract.Text = "Subtract Selected             " & Trim(frmMain.ToolStripAddSubText.Text)
        MenuItemDivide.Text = "Divide Selected               " & Trim(frmMain.ToolStripMultDivideText.Text)
        MenuItemMultiply.Text = "Multiply  Selected            " & Trim(frmMain.ToolStripMultDivideText.Text)

        MenuItemSmartAdd.Text = "Add Red Block                 " & Trim(frmMain.ToolStripAddSubText.Text)
        MenuItemSmartSubtract.Text = "Subtract Red Block            " & Trim(frmMain.ToolStripAddSubText.Text)
        MenuItemSmartDivide.Text = "Divide Red Block              " & Trim(frmMain.ToolStripMultDivideText.Text)
        MenuItemSmartMultiply.Text = "Multiply Red Block            " & Trim(frmMain.ToolStripMultDivideText.Text)

        menuAfrMultiply.Text = "Lambda/AFR Red Block Adjust   " & Trim(frmMain.ToolStripAfrText.Text)
        menuAfrMultiply1.Text = "Lambda/AFR Selected Adjust    " & Trim(frmMain.ToolStripAfrText.Text)
        menuAfrMultiply2.Text = "Lambda/AFR Target Red Block Adjust"
        menuAfrMultiply3.Text = "Lambda/AFR Target Selected Adjust"
    End Sub

    ''' <summary>
    ''' Hands focus state back to the main form and stores this table's gradient settings in
    ''' frmGlobal, where SetupWindow reads them the next time the window is built.
    ''' </summary>
    Private Sub frmGrid_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        Dim i As Integer
        Grid.ClearSelection()
        frmGlobal.windowWithFocus = 0
        frmMain.SetupMarkers(0)
        frmMain.SetupAddMultSmooth(0)
        Select Case arrayIndex
            Case FUEL_ARRAY_INDEX
                frmGlobal.fuelGradient = gridGradient
            Case IGNITION_ARRAY_INDEX
                frmGlobal.ignitionGradient = gridGradient
            Case DESIRED_LAMBDA_INDEX
                frmGlobal.desiredLambdaGradient = gridGradient
            Case Else
        End Select
    End Sub
    ''' <summary>
    ''' Only a close by the user marks the window as not open in the saved layout, while the window
    ''' state is saved whatever the reason. With frmGlobal.overrideDisposeFlag set the close is
    ''' cancelled and the form just hidden, so the same instance, with its grid, tracer trail and
    ''' correction states, can be shown again.
    ''' </summary>
    Private Sub frmGrid_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        If e.CloseReason = CloseReason.UserClosing Then
            frmGlobal.saveWindow(WindowNumber).open = False
        End If
        frmGlobal.saveWindow(WindowNumber).windowState = WindowState
        If frmGlobal.overrideDisposeFlag Then
            e.Cancel = True
            Visible = False
        End If
    End Sub
    
    ''' <summary>
    ''' Applies value * mult + add to each cell of the selected rectangle, or of the red block when
    ''' a red-block request is pending, so an add uses mult 1 and a multiply uses add 0. Example:
    ''' mult 1.05 and add 0 on a cell showing 4.00 give 4.2, which AdjustArray then rounds through
    ''' the unit's raw encoding before storing and showing it. With no selection and no pending
    ''' request nothing changes and no snapshot is taken.
    ''' </summary>
    Public Sub ModifyGrid(ByVal add As Single, ByVal mult As Single)
        Dim column As Integer
        Dim row As Integer
        Dim value As Single
        Dim saveFlag As Boolean

        If Not (FindMaxMinSelectedRegion()) Then Exit Sub
        ' The snapshot is taken before any cell changes, so undo returns to the table as it was
        ' before this edit.
        undoSave()
        For row = selectedRowMin To selectedRowMax
            For column = selectedColMin To selectedColMax

                ' The source is the cell's displayed text, converted to a number at run time, not
                ' the calibrated array.
                value = CSng(Grid.Item(column, row).Value * mult + add)
                AdjustArray(value, column, row)
            Next
        Next
        Select Case arrayIndex
            Case FUEL_ARRAY_INDEX
                ' The write covers the bounding rectangle, including any unselected cells inside
                ' it, which keep their values.
                saveFlag = frmEthernet.WriteFuelArray(selectedRowMin, selectedRowMax, selectedColMin, selectedColMax)
            Case IGNITION_ARRAY_INDEX
                saveFlag = frmEthernet.WriteIgnitionArray(selectedRowMin, selectedRowMax, selectedColMin, selectedColMax)
            Case DESIRED_LAMBDA_INDEX
                saveFlag = frmEthernet.WriteDesiredLambdaArray(selectedRowMin, selectedRowMax, selectedColMin, selectedColMax)
            Case Else
                Debug.Print("Error 12")
        End Select
        Update3Dplots()
    End Sub
    ''' <summary>
    ''' Single-cell write used by most edits: the value goes through the table's Adjust function,
    ''' which converts it to the raw unit encoding and back and stores both forms in
    ''' frmGlobal.arrayData, and the grid then shows that round-tripped value in the table's format,
    ''' so the screen matches what will be sent rather than what was typed. The background is
    ''' recomputed because a magnitude gradient depends on the value.
    ''' </summary>
    Public Sub AdjustArray(ByVal value As Single, ByVal col As Integer, ByVal row As Integer)
        Dim newvalue As Single = value
        Select Case arrayIndex
            Case FUEL_ARRAY_INDEX
                newvalue = AdjustFuelArray(newvalue, col, row)
                Grid.Item(col, row).Value = newvalue.ToString(frmGlobal.arrayData.fuel.format)
                Grid.Item(col, row).Style.BackColor = getGridColor(col, row)
            Case IGNITION_ARRAY_INDEX
                newvalue = AdjustIgnitionArray(newvalue, col, row)
                Grid.Item(col, row).Value = newvalue.ToString(frmGlobal.arrayData.ignition.format)
                Grid.Item(col, row).Style.BackColor = getGridColor(col, row)
            Case DESIRED_LAMBDA_INDEX
                newvalue = AdjustDesiredLambdaArray(newvalue, col, row)
                Grid.Item(col, row).Value = newvalue.ToString(frmGlobal.arrayData.desiredLambda.format)
                Grid.Item(col, row).Style.BackColor = getGridColor(col, row)
            Case Else
                Debug.Print("Error 11")
        End Select

    End Sub


    
    ''' <summary>
    ''' Replaces rows rowMin to rowMax of one column with a straight line between its two end
    ''' values. Example: 10 at row 2 and 18 at row 6 give a slope of 2, so rows 2 to 6 receive 10,
    ''' 12, 14, 16 and 18 before quantization. The end cells are rewritten as well, which can only
    ''' change them by rounding; a single row (dRow 0) is left untouched, avoiding a division by
    ''' zero.
    ''' </summary>
    Private Sub SmoothCol(ByVal col As Integer, ByVal rowMin As Integer, ByVal rowMax As Integer)
        Dim slope As Single
        Dim value As Single
        Dim row As Integer
        Dim dRow As Integer = rowMax - rowMin
        If dRow = 0 Then Exit Sub
        ' End values come from the grid text, so when smooth runs SmoothRow first the columns pick
        ' up the already straightened rows.
        Dim valueMax As Single = CSng(Grid.Item(col, rowMax).Value)
        Dim valueMin As Single = CSng(Grid.Item(col, rowMin).Value)
        slope = (valueMax - valueMin) / dRow
        For row = rowMin To rowMax
            value = valueMin + slope * (row - rowMin)
            AdjustArray(value, col, row)
        Next

    End Sub
    ''' <summary>
    ''' Same straight-line fill across columns colMin to colMax of one row; a single column is left
    ''' unchanged.
    ''' </summary>
    Private Sub SmoothRow(ByVal row As Integer, ByVal colMin As Integer, ByVal colMax As Integer)
        Dim slope As Single
        Dim value As Single
        Dim col As Integer
        Dim dCol As Integer = colMax - colMin
        If dCol = 0 Then Exit Sub
        Dim valueMax As Single = CSng(Grid.Item(colMax, row).Value)
        Dim valueMin As Single = CSng(Grid.Item(colMin, row).Value)
        slope = (valueMax - valueMin) / dCol
        For col = colMin To colMax
            value = valueMin + slope * (col - colMin)
            AdjustArray(value, col, row)
        Next
    End Sub
    ''' <summary>
    ''' Quantizes a lambda value to the byte the unit stores and converts it back, keeping the raw
    ''' and calibrated arrays for this cell in step; the returned value is the one the grid should
    ''' show.
    ''' </summary>
    Private Function AdjustDesiredLambdaArray(ByVal value As Single, ByVal col As Integer, ByVal row As Integer) As Single
        Dim rawData As Byte = frmGlobal.LambdaByteToEcuUnits(value)
        Dim CalData As Single = frmGlobal.EcuUnitsToLambdaByte(rawData)
        frmGlobal.arrayData.desiredLambda.raw(col, row) = rawData
        frmGlobal.arrayData.desiredLambda.cal(col, row) = CalData
        Return CalData
    End Function
    ''' <summary>
    ''' Fuel counterpart of the lambda quantizer: the raw array holds a Byte, so typed values
    ''' collapse onto the values that encoding can represent.
    ''' </summary>
    Private Function AdjustFuelArray(ByVal value As Single, ByVal col As Integer, ByVal row As Integer) As Single
        Dim rawData As Byte = frmGlobal.FuelTimeToEcuUnits(value)
        Dim CalData As Single = frmGlobal.EcuUnitsToFuelTime(rawData)
        frmGlobal.arrayData.fuel.raw(col, row) = rawData
        frmGlobal.arrayData.fuel.cal(col, row) = CalData
        Return CalData
    End Function
    ''' <summary>
    ''' Ignition counterpart: the angle is stored as a Byte and the displayed angle is the one
    ''' recovered from it.
    ''' </summary>
    Private Function AdjustIgnitionArray(ByVal value As Single, ByVal col As Integer, ByVal row As Integer) As Single
        Dim rawData As Byte = frmGlobal.IgnitionAngleToEcuUnits(value)
        Dim CalData As Single = frmGlobal.EcuUnitsToIgnitionAngle(rawData)
        frmGlobal.arrayData.ignition.raw(col, row) = rawData
        frmGlobal.arrayData.ignition.cal(col, row) = CalData
        Return CalData
    End Function
    ''' <summary>
    ''' Redraws the matching 3D surface only while that plot window is visible; a hidden plot is
    ''' left as it is.
    ''' </summary>
    Public Sub Update3Dplots()
        Select Case arrayIndex
            Case FUEL_ARRAY_INDEX
                If frmGlobal.frm3DFuelPlot.Visible Then
                    frmGlobal.frm3DFuelPlot.DrawSurface()
                    frmGlobal.frm3DFuelPlot.Refresh()
                End If
            Case IGNITION_ARRAY_INDEX
                If frmGlobal.frm3DIgnitionPlot.Visible Then
                    frmGlobal.frm3DIgnitionPlot.DrawSurface()
                    frmGlobal.frm3DIgnitionPlot.Refresh()
                End If

            Case DESIRED_LAMBDA_INDEX
                If frmGlobal.frm3DLambdaDesired.Visible Then
                    frmGlobal.frm3DLambdaDesired.DrawSurface()
                    frmGlobal.frm3DLambdaDesired.Refresh()
                End If
                
            Case Else
                Debug.Print("Error 15")
        End Select

    End Sub
    
    ''' <summary>
    ''' typeFlag 1, 2 or 3 selects fuel, ignition or desired lambda: it sets arrayIndex, the window
    ''' save slot and the checkbox caption, and only the fuel table shows the four lambda correction
    ''' menu items. Any other typeFlag leaves arrayIndex at 0, so later Select Case blocks only
    ''' reach their debug Case Else. The grid cells themselves are created later by SetupWindow.
    ''' </summary>
    Public Sub New(ByVal typeFlag As Byte)

        Me.SetStyle(0, True)
        Me.UpdateStyles()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Kept false until SetupWindow completes, so resize and checkbox events raised while the
        ' designer layout is applied do nothing.
        gridSetupFlag = False

        EnableCheck = New MyToolStripCheckBox

        tracerClearButton = New MyToolStripButton
        tracerClearButton.Text = "Clear Tracer"
        tracerSetupButton = New MyToolStripButton
        tracerSetupButton.Text = "Setup Tracer"

        ' Add any initialization after the InitializeComponent() call.
        Select Case typeFlag
            Case 1
                arrayIndex = FUEL_ARRAY_INDEX
                WindowNumber = 1
                EnableCheck.Text = "Enable Fuel"
                menuAfrMultiply.Visible = True
                menuAfrMultiply1.Visible = True
                menuAfrMultiply2.Visible = True
                menuAfrMultiply3.Visible = True
            Case 2
                arrayIndex = IGNITION_ARRAY_INDEX
                WindowNumber = 2
                EnableCheck.Text = "Enable Ignition"
                menuAfrMultiply.Visible = False
                menuAfrMultiply1.Visible = False
                menuAfrMultiply2.Visible = False
                menuAfrMultiply3.Visible = False
            Case 3
                arrayIndex = DESIRED_LAMBDA_INDEX
                WindowNumber = 19
                EnableCheck.Text = "Enable Closed Loop Lambda Control"
                menuAfrMultiply.Visible = False
                menuAfrMultiply1.Visible = False
                menuAfrMultiply2.Visible = False
                menuAfrMultiply3.Visible = False
            Case Else
                Debug.Print("----- Unknown Grid -----")
        End Select

        Me.Controls.Add(Grid)
        ' Copying then yields plain tab-separated values without header text, the layout
        ' pasteFromClipboardToDataGridView splits on.
        Grid.ClipboardCopyMode = DataGridViewClipboardCopyMode.EnableWithoutHeaderText
        MenuStrip1.Items.Clear()
        MenuStrip1.Items.Add(EnableCheck)
        MenuStrip1.Items.Add(tracerSetupButton)
        MenuStrip1.Items.Add(tracerClearButton)

    End Sub
    ''' <summary>
    ''' Builds the grid from frmGlobal.arrayData and restores the saved window layout; it can run
    ''' again to rebuild. The form is hidden and gridSetupFlag cleared while it runs, so
    ''' resize-driven GridMove calls and checkbox events are ignored until everything exists.
    ''' </summary>
    Public Sub SetupWindow()
        Dim idx As Integer
        gridSetupFlag = False
        Visible = False
        frmGlobal.saveWindow(WindowNumber).open = True
        ' Saved bounds are applied only in the normal state and before the saved state is set, so
        ' a window saved maximized still keeps its earlier normal size for when it is restored.
        If WindowState = FormWindowState.Normal Then
            Top = frmGlobal.saveWindow(WindowNumber).top
            Left = frmGlobal.saveWindow(WindowNumber).left
            Width = frmGlobal.saveWindow(WindowNumber).width
            Height = frmGlobal.saveWindow(WindowNumber).height
        End If
        WindowState = frmGlobal.saveWindow(WindowNumber).windowState
        PictureBox1.Height = 77
        PictureBox1.Width = 77
        Label1.Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
        ' label font loaded in form
        MenuItemAdd.Font = New Font("Courier New", frmGlobal.fontSize8, FontStyle.Regular)
        MenuItemSubtract.Font = New Font("Courier New", frmGlobal.fontSize8, FontStyle.Regular)
        MenuItemMultiply.Font = New Font("Courier New", frmGlobal.fontSize8, FontStyle.Regular)
        MenuItemDivide.Font = New Font("Courier New", frmGlobal.fontSize8, FontStyle.Regular)
        menuInterpolate.Font = New Font("Courier New", frmGlobal.fontSize8, FontStyle.Regular)
        menuInterpolateC.Font = New Font("Courier New", frmGlobal.fontSize8, FontStyle.Regular)
        menuInterpolateR.Font = New Font("Courier New", frmGlobal.fontSize8, FontStyle.Regular)
        MenuItemSmartAdd.Font = New Font("Courier New", frmGlobal.fontSize8, FontStyle.Regular)
        MenuItemSmartSubtract.Font = New Font("Courier New", frmGlobal.fontSize8, FontStyle.Regular)
        MenuItemSmartMultiply.Font = New Font("Courier New", frmGlobal.fontSize8, FontStyle.Regular)
        MenuItemSmartDivide.Font = New Font("Courier New", frmGlobal.fontSize8, FontStyle.Regular)
        menuItemCopy.Font = New Font("Courier New", frmGlobal.fontSize8, FontStyle.Regular)
        menuItemPaste.Font = New Font("Courier New", frmGlobal.fontSize8, FontStyle.Regular)
        menuUndo.Font = New Font("Courier New", frmGlobal.fontSize8, FontStyle.Regular)
        menuWeightedAverage.Font = New Font("Courier New", frmGlobal.fontSize8, FontStyle.Regular)
        menuWeightedAverageC.Font = New Font("Courier New", frmGlobal.fontSize8, FontStyle.Regular)
        menuWeightedAverageR.Font = New Font("Courier New", frmGlobal.fontSize8, FontStyle.Regular)

        menuAfrMultiply.Font = New Font("Courier New", frmGlobal.fontSize8, FontStyle.Regular)
        menuAfrMultiply1.Font = New Font("Courier New", frmGlobal.fontSize8, FontStyle.Regular)
        menuAfrMultiply2.Font = New Font("Courier New", frmGlobal.fontSize8, FontStyle.Regular)
        menuAfrMultiply3.Font = New Font("Courier New", frmGlobal.fontSize8, FontStyle.Regular)

        ' Ctrl with a keypad operator acts on the selection and Alt with the same operator on the
        ' red block, matching the Click handlers these items are wired to.
        MenuItemAdd.ShortcutKeys = CType((Keys.Control Or Keys.Add), Keys)
        MenuItemSubtract.ShortcutKeys = CType((Keys.Control Or Keys.Subtract), Keys)
        MenuItemMultiply.ShortcutKeys = CType((Keys.Control Or Keys.Multiply), Keys)
        MenuItemDivide.ShortcutKeys = CType((Keys.Control Or Keys.Divide), Keys)

        MenuItemSmartAdd.ShortcutKeys = CType((Keys.Alt Or Keys.Add), Keys)
        MenuItemSmartSubtract.ShortcutKeys = CType((Keys.Alt Or Keys.Subtract), Keys)
        MenuItemSmartMultiply.ShortcutKeys = CType((Keys.Alt Or Keys.Multiply), Keys)
        MenuItemSmartDivide.ShortcutKeys = CType((Keys.Alt Or Keys.Divide), Keys)

        menuInterpolate.ShortcutKeys = CType((Keys.Control Or Keys.H), Keys)
        menuUndo.ShortcutKeys = CType((Keys.Control Or Keys.Z), Keys)
        menuWeightedAverage.ShortcutKeys = CType((Keys.Control Or Keys.W), Keys)


        ' These hidden items carry second shortcuts on the main keyboard (plus, minus, 8, slash)
        ' and share their Click handlers with the matching keypad items; ToolStripMenuItem9 calls
        ' the reboot handler.
        ToolStripMenuItem1.Visible = False
        ToolStripMenuItem2.Visible = False
        ToolStripMenuItem3.Visible = False
        ToolStripMenuItem4.Visible = False
        ToolStripMenuItem5.Visible = False
        ToolStripMenuItem6.Visible = False
        ToolStripMenuItem7.Visible = False
        ToolStripMenuItem8.Visible = False
        ToolStripMenuItem9.Visible = False

        ToolStripMenuItem1.ShortcutKeys = CType((Keys.Oemplus Or Keys.Control), Keys)
        ToolStripMenuItem2.ShortcutKeys = CType((Keys.OemMinus Or Keys.Control), Keys)
        ToolStripMenuItem3.ShortcutKeys = CType((Keys.D8 Or Keys.Control), Keys)
        ToolStripMenuItem4.ShortcutKeys = CType((Keys.OemQuestion Or Keys.Control), Keys)

        ToolStripMenuItem5.ShortcutKeys = CType((Keys.Oemplus Or Keys.Alt), Keys)
        ToolStripMenuItem6.ShortcutKeys = CType((Keys.OemMinus Or Keys.Alt), Keys)
        ToolStripMenuItem7.ShortcutKeys = CType((Keys.D8 Or Keys.Alt), Keys)
        ToolStripMenuItem8.ShortcutKeys = CType((Keys.OemQuestion Or Keys.Alt), Keys)

        ToolStripMenuItem9.ShortcutKeys = CType((Keys.Control Or Keys.R), Keys)
        menuItemCopy.ShortcutKeys = CType((Keys.Control Or Keys.C), Keys)
        menuItemPaste.ShortcutKeys = CType((Keys.Control Or Keys.V), Keys)

        frmGlobal.SetupLoadLabels()
        
        Grid.Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)

        With Grid
            ' rpmPoints and loadPoints are used as last indices (updateLoadRpmLables also loops 0
            ' to rpmPoints), so a last rpm index of 16 gives 17 columns.
            .ColumnCount = frmGlobal.arrayData.rpmPoints + 1
            .RowCount = frmGlobal.arrayData.loadPoints + 1

            For idx = 0 To .ColumnCount - 1
                .Columns(idx).Name = frmGlobal.arrayData.rpmLabels(idx)
                .Columns(idx).SortMode = DataGridViewColumnSortMode.NotSortable
                .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                .Columns(idx).DefaultCellStyle.Format = "F2"
            Next

            ' Clicking a column header selects a whole rpm column.
            .SelectionMode = DataGridViewSelectionMode.ColumnHeaderSelect
            
            .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .RowHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

            ' The colour stops are built before LoadData because LoadData colours every cell
            ' through getGridColor and pickColor, which read them.
            Select Case arrayIndex
                Case FUEL_ARRAY_INDEX
                    gridGradient = frmGlobal.fuelGradient
                    gridGradient.tracerColor = frmGlobal.FuelTracerColor

                    initGridColor()

                Case IGNITION_ARRAY_INDEX
                    gridGradient = frmGlobal.ignitionGradient
                    gridGradient.tracerColor = frmGlobal.IgnitionTracerColor

                    initGridColor()
                Case DESIRED_LAMBDA_INDEX
                    gridGradient = frmGlobal.desiredLambdaGradient
                    gridGradient.tracerColor = frmGlobal.DesiredLambdaTracerColor

                    initGridColor()
            End Select

            LoadData()

            PictureBox1.Visible = True
            ' Runs while gridSetupFlag is still false, so setting the checkbox here does not write
            ' the enable flag back to the unit.
            UpdateEnable()
            ' GridMove returns at once unless the flag is already set, hence this order.
            gridSetupFlag = True
            GridMove()
            .Visible = True
            Visible = True

        End With

    End Sub
    ''' <summary>
    ''' Rebuilds every cell from the raw arrays, which serve as the source: calibrated values are
    ''' recomputed from raw, shown in the table's format, and then every background is recoloured.
    ''' It also sets the caption for primary or secondary tables and for lambda or AFR display.
    ''' Repainting all backgrounds covers the red block, which is why the force flag is set at the
    ''' end.
    ''' </summary>
    Public Sub LoadData()
        Dim col As Integer
        Dim row As Integer

        With Grid
            Select Case arrayIndex
                Case FUEL_ARRAY_INDEX
                    BackColor = frmGlobal.FuelFormsBackGroundColor
                    If frmGlobal.usingSecondaryTablesFlag Then
                        Text = "Secondary - Fuel Table - Injector Open Time (ms)"
                    Else
                        Text = "Primary - Fuel Table - Injector Open Time (ms)"
                    End If

                Case IGNITION_ARRAY_INDEX
                    BackColor = frmGlobal.IgnitionFormsBackGroundColor
                    If frmGlobal.usingSecondaryTablesFlag Then
                        Text = "Secondary - Ignition Table - Degrees Before Top Dead Center"
                    Else
                        Text = "Primary - Ignition Table - Degrees Before Top Dead Center"
                    End If
                Case DESIRED_LAMBDA_INDEX
                    BackColor = frmGlobal.FuelFormsBackGroundColor
                    If frmGlobal.usingSecondaryTablesFlag Then
                        If frmGlobal.engineData.lambdaDisplayType = 0 Then
                            Text = "Secondary - Closed Loop Target Lambda Table"
                        Else    ' AFR
                            Text = "Secondary - Closed Loop Target AFR Table"
                        End If
                    Else        ' Primary
                        If frmGlobal.engineData.lambdaDisplayType = 0 Then
                            Text = "Primary - Closed Loop Target Lambda Table"
                        Else    ' AFR
                            Text = "Primary - Closed Loop Target AFR Table"
                        End If
                    End If
                Case Else
                    Debug.Print("Error 16")
            End Select

            For col = 0 To Grid.ColumnCount - 1
                For row = 0 To Grid.RowCount - 1
                    Select Case arrayIndex
                        Case FUEL_ARRAY_INDEX
                            ' For fuel with a lambda sensor channel configured, the tooltip shows
                            ' the averaged lambda, its sample count in parentheses and the
                            ' correction factor in brackets; cells without data (0, or the -1 set
                            ' by clearGradient) get no tooltip.
                            frmGlobal.arrayData.fuel.cal(col, row) = frmGlobal.EcuUnitsToFuelTime(frmGlobal.arrayData.fuel.raw(col, row))
                            .Item(col, row).Value = frmGlobal.arrayData.fuel.cal(col, row).ToString(frmGlobal.arrayData.fuel.format)
                            If (frmGlobal.engineData.lambda1SensorChannel <> 0) Then
                                If (frmGlobal.lambdaArray(col, row) > 0) Then
                                    If (frmGlobal.lambdaArrayCounts(col, row) > 0) Then
                                        Me.Grid.Item(col, row).ToolTipText = frmGlobal.lambdaArray(col, row).ToString("F2") & " (" _
                                                                             & frmGlobal.lambdaArrayCounts(col, row) & ") [" _
                                                                             & frmGlobal.lambdaArrayFactor(col, row) & "]"

                                    Else
                                        Me.Grid.Item(col, row).ToolTipText = frmGlobal.lambdaArray(col, row).ToString("F2")
                                    End If
                                Else
                                    Me.Grid.Item(col, row).ToolTipText = ""
                                End If
                            Else
                                Me.Grid.Item(col, row).ToolTipText = ""
                            End If

                        Case IGNITION_ARRAY_INDEX
                            frmGlobal.arrayData.ignition.cal(col, row) = frmGlobal.EcuUnitsToIgnitionAngle(frmGlobal.arrayData.ignition.raw(col, row))
                            .Item(col, row).Value = frmGlobal.arrayData.ignition.cal(col, row).ToString(frmGlobal.arrayData.ignition.format)
                        Case DESIRED_LAMBDA_INDEX
                            frmGlobal.arrayData.desiredLambda.cal(col, row) = frmGlobal.EcuUnitsToLambdaByte(frmGlobal.arrayData.desiredLambda.raw(col, row))
                            .Item(col, row).Value = frmGlobal.arrayData.desiredLambda.cal(col, row).ToString(frmGlobal.arrayData.desiredLambda.format)
                        Case Else
                            Debug.Print("Error 17")

                    End Select
                    .Item(col, row).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .Item(col, row).Style.Format = "F2"

                Next
            Next
            ' Colouring runs in a second pass after all values are written, so the max and min
            ' scan sees the whole table before any colour is chosen.
            If gridGradient.gradientType = frmGlobal.GRADIENT_TYPE_MAGNITUDE Then
                pickMaxMinGradient()
            End If
            For col = 0 To Grid.ColumnCount - 1
                For row = 0 To Grid.RowCount - 1
                    .Item(col, row).Style.BackColor = getGridColor(col, row)
                Next
            Next
        End With
        forceCursorUpdateFlag = True
    End Sub
    ''' <summary>
    ''' Any nonzero enable byte shows as checked. Setting Checked raises CheckBox1_CheckedChanged,
    ''' which writes to the unit only while gridSetupFlag is true.
    ''' </summary>
    Public Sub UpdateEnable()
        Select Case arrayIndex
            Case FUEL_ARRAY_INDEX
                If (frmGlobal.engineData.fuelEnable = 0) Then
                    EnableCheck.Checked = False
                Else
                    EnableCheck.Checked = True
                End If

            Case IGNITION_ARRAY_INDEX
                If (frmGlobal.engineData.ignitionEnable = 0) Then
                    EnableCheck.Checked = False
                Else
                    EnableCheck.Checked = True
                End If

            Case DESIRED_LAMBDA_INDEX
                If (frmGlobal.engineData.lambdaEnable = 0) Then
                    EnableCheck.Checked = False
                Else
                    EnableCheck.Checked = True
                End If

            Case Else
                Debug.Print("Error 18")
        End Select

    End Sub
    Private Sub frmGrid_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        GridMove()
    End Sub
    ''' <summary>
    ''' The rotated axis label is hidden while the border is dragged and shown again when the drag
    ''' ends, at which point the new bounds are also saved.
    ''' </summary>
    Private Sub frmGrid_ResizeBegin(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeBegin
        PictureBox1.Visible = False
    End Sub
    Private Sub frmGrid_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        PictureBox1.Visible = True

        SaveFormPosition()
    End Sub
    ''' <summary>
    ''' Lays out the menu strip, grid and rotated load label for the current client size and gives
    ''' the row header and each column the same width. Example: a grid 700 pixels wide with 17
    ''' columns gives (700 - 25) \ 18 = 37, raised to the 42-pixel minimum; the 18 counts the row
    ''' header as one more column.
    ''' </summary>
    Private Sub GridMove()
        Dim col As Integer
        Dim colWidth As Integer
        With Grid
            If Not (gridSetupFlag) Then Exit Sub
            MenuStrip1.AutoSize = True
            MenuStrip1.Location = New Point(10, 0)
            PictureBox1.Location = New Point(0, 20)
            If Not .ColumnCount = 0 Then
                .Location = New Point(20, MenuStrip1.Bottom + 2)
                .Width = Me.ClientRectangle.Width - 22
                .Height = Me.ClientRectangle.Height - 35

                Label1.Location = New Point(Me.Width / 2, 2)
                Label1.Text = "RPM"
                Label1.TextAlign = ContentAlignment.TopCenter
                PictureBox1.Location = New Point(3, Grid.Top + Grid.Height / 2 - PictureBox1.Height / 2)
                colWidth = (.Width - 25) \ (.ColumnCount + 1)
                If (colWidth < 42) Then colWidth = 42
                .RowHeadersWidth = colWidth
                For col = 0 To .ColumnCount - 1
                    .Columns(col).Width = colWidth
                Next
            End If
        End With
    End Sub

    ''' <summary>
    ''' Draws the load axis name turned a quarter turn; the name follows the configured load type
    ''' and, for manifold pressure, the pressure unit setting. The box is resized on each paint to
    ''' the measured text with width and height swapped.
    ''' </summary>
    Private Sub PictureBox1_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PictureBox1.Paint
        Dim TextToDraw As String
        Dim TextSize As SizeF

        Select Case frmGlobal.engineData.loadType
            Case frmGlobal.LOAD_TYPE_TPS
                TextToDraw = "TPS (%)"
            Case frmGlobal.LOAD_TYPE_MAP
                If (frmGlobal.engineData.systemPressureType) = 0 Then
                    TextToDraw = "MAP (psi)"
                Else
                    TextToDraw = "MAP (kPa)"
                End If
            Case frmGlobal.LOAD_TYPE_MAF
                TextToDraw = "MAF Load (g/rev)"
            Case Else
                TextToDraw = "unknown"
        End Select

        TextSize = e.Graphics.MeasureString(TextToDraw, Label1.Font)
        PictureBox1.Width = CInt(TextSize.Height)            ' Ensure that rectangle is large enough
        PictureBox1.Height = CInt(TextSize.Width)            ' for text after it has been rotated.

        ' When you rotate in GDI you rotate the entire canvas.  To get the
        ' desired rotation you usually apply a translation as well.  First,
        ' you translate the canvas by the amount you wish to rotate about
        ' (think of it as moving the origin of the canvas).  Usually you
        ' translate just shy of the dimensions of your bounding rectangle. 
        ' The width is large engough to ensure that the rectangle is large
        ' enough for the text after it has been rotated.  
        e.Graphics.TranslateTransform(0, TextSize.Width)


        ' The second operation is to rotate the canvas.  Rotations are always
        ' done about the origin of the canvas.
        e.Graphics.RotateTransform(-90)


        ' Finally you draw your text at the desired coordinates in the new
        ' coordinate system.  The 0,0 coordinate is the upper left corner
        ' of the bounding rectangle.
        e.Graphics.DrawString(TextToDraw, Label1.Font, New SolidBrush(ForeColor), 0, 0)


    End Sub

    ''' <summary>
    ''' Paints or restores the four corner cells of a lookup block. With backGroundFlag False they
    ''' turn red; with True they return to the colour getGridColor picks, and when a real-time
    ''' tracer is on they are first marked in tracerArray, so that colour becomes the tracer colour
    ''' and a trail of every block the engine used is left behind. Equal low and high indices simply
    ''' repaint the same cell.
    ''' </summary>
    Private Sub HighlightGrid(ByVal cursor As cursorDataType, ByVal backGroundFlag As Boolean)
        Dim currentColor As Color
        Me.SuspendLayout()
        If backGroundFlag Then
            If (gridGradient.tracerEnable And (gridGradient.tracerType = frmGlobal.TRACER_TYPE_REAL_TIME)) Then
                tracerArray(cursor.rpmIndexLow, cursor.loadIndexLow) = True
                tracerArray(cursor.rpmIndexHigh, cursor.loadIndexLow) = True
                tracerArray(cursor.rpmIndexLow, cursor.loadIndexHigh) = True
                tracerArray(cursor.rpmIndexHigh, cursor.loadIndexHigh) = True
            End If
            currentColor = getGridColor(cursor.rpmIndexLow, cursor.loadIndexLow)
            Grid.Item(cursor.rpmIndexLow, cursor.loadIndexLow).Style.BackColor = currentColor
            currentColor = getGridColor(cursor.rpmIndexHigh, cursor.loadIndexLow)
            Grid.Item(cursor.rpmIndexHigh, cursor.loadIndexLow).Style.BackColor = currentColor
            currentColor = getGridColor(cursor.rpmIndexLow, cursor.loadIndexHigh)
            Grid.Item(cursor.rpmIndexLow, cursor.loadIndexHigh).Style.BackColor = currentColor
            currentColor = getGridColor(cursor.rpmIndexHigh, cursor.loadIndexHigh)
            Grid.Item(cursor.rpmIndexHigh, cursor.loadIndexHigh).Style.BackColor = currentColor
        Else
            Grid.Item(cursor.rpmIndexLow, cursor.loadIndexLow).Style.BackColor = Color.Red
            Grid.Item(cursor.rpmIndexHigh, cursor.loadIndexLow).Style.BackColor = Color.Red
            Grid.Item(cursor.rpmIndexLow, cursor.loadIndexHigh).Style.BackColor = Color.Red
            Grid.Item(cursor.rpmIndexHigh, cursor.loadIndexHigh).Style.BackColor = Color.Red
        End If
        Me.ResumeLayout()
    End Sub
    ''' <summary>
    ''' Chooses a cell colour in priority order: a traced cell gets the tracer colour; with the
    ''' magnitude gradient on, the cell value picks a gradient colour; with an AFR or DRIVE_2_TUNE
    ''' tracer on, the collected lambda picks it; otherwise the stored marker colour is used. The
    ''' gradient and tracer branches also rewrite the cell tooltip, so some callers use this for
    ''' that side effect and discard the colour.
    ''' </summary>
    Public Function getGridColor(ByVal rpmIndex As Integer, ByVal loadIndex As Integer) As Color
        If (tracerArray(rpmIndex, loadIndex)) Then
            Select Case arrayIndex
                Case FUEL_ARRAY_INDEX
                    Return gridGradient.tracerColor
                Case IGNITION_ARRAY_INDEX
                    Return gridGradient.tracerColor
                Case DESIRED_LAMBDA_INDEX
                    Return gridGradient.tracerColor
                Case Else
                    Return Color.Aquamarine
            End Select

        End If
        If (gridGradient.gradientEnable Or gridGradient.tracerEnable) Then    ' first - check to see if gridGradient is active
            If ((gridGradient.gradientType = frmGlobal.GRADIENT_TYPE_MAGNITUDE) And gridGradient.gradientEnable) Then    ' gridGradient is a magnitude gridGradient
                getGridColor = pickColor(Grid.Item(rpmIndex, loadIndex).Value)
                Grid.Item(rpmIndex, loadIndex).ToolTipText = ""
            ElseIf ((gridGradient.tracerType = frmGlobal.TRACER_TYPE_AFR) Or (gridGradient.tracerType = frmGlobal.TRACER_TYPE_DRIVE_2_TUNE)) And gridGradient.tracerEnable Then
                ' The override flag makes pickColor show negative lambda, the no-data marker, as
                ' white.
                getGridColor = pickColor(frmGlobal.lambdaArray(rpmIndex, loadIndex), True)
                If (frmGlobal.lambdaArray(rpmIndex, loadIndex) > 0) Then
                    If (frmGlobal.lambdaArrayCounts(rpmIndex, loadIndex) > 0) Then
                        Me.Grid.Item(rpmIndex, loadIndex).ToolTipText = frmGlobal.lambdaArray(rpmIndex, loadIndex).ToString("F2") & " (" _
                                                             & frmGlobal.lambdaArrayCounts(rpmIndex, loadIndex) & ") [" _
                                                             & frmGlobal.lambdaArrayFactor(rpmIndex, loadIndex).ToString("F2") & "]"
                    Else
                        Me.Grid.Item(rpmIndex, loadIndex).ToolTipText = frmGlobal.lambdaArray(rpmIndex, loadIndex).ToString("F2")
                    End If
                    ' The suffix tells the user why the lambda correction commands will skip this
                    ' cell.
                    If (factorArray(rpmIndex, loadIndex) = FACTOR_ARRAY_LOCKED) Then Me.Grid.Item(rpmIndex, loadIndex).ToolTipText = Me.Grid.Item(rpmIndex, loadIndex).ToolTipText & " Locked"
                    If (factorArray(rpmIndex, loadIndex) = FACTOR_ARRAY_AVERAGE_TOO_LOW) Then Me.Grid.Item(rpmIndex, loadIndex).ToolTipText = Me.Grid.Item(rpmIndex, loadIndex).ToolTipText & " Avg Too Low"
                Else
                    Me.Grid.Item(rpmIndex, loadIndex).ToolTipText = ""
                End If
            Else
                Select Case arrayIndex
                    Case FUEL_ARRAY_INDEX
                        getGridColor = frmGlobal.arrayData.fuel.backgroundColor(rpmIndex, loadIndex)
                    Case IGNITION_ARRAY_INDEX
                        getGridColor = frmGlobal.arrayData.ignition.backgroundColor(rpmIndex, loadIndex)
                    Case DESIRED_LAMBDA_INDEX
                        getGridColor = frmGlobal.arrayData.desiredLambda.backgroundColor(rpmIndex, loadIndex)
                    Case Else
                        getGridColor = Color.Aquamarine
                End Select
            End If
        Else
            Select Case arrayIndex
                Case FUEL_ARRAY_INDEX
                    getGridColor = frmGlobal.arrayData.fuel.backgroundColor(rpmIndex, loadIndex)
                Case IGNITION_ARRAY_INDEX
                    getGridColor = frmGlobal.arrayData.ignition.backgroundColor(rpmIndex, loadIndex)
                Case DESIRED_LAMBDA_INDEX
                    getGridColor = frmGlobal.arrayData.desiredLambda.backgroundColor(rpmIndex, loadIndex)
                Case Else
                    getGridColor = Color.Aquamarine
            End Select
        End If

    End Function
    ''' <summary>
    ''' Maps a value onto the five stops, blending red, green and blue linearly inside the band that
    ''' holds it, and gives values beyond either end the end colour. Example with stops 0, 5, 10,
    ''' 15, 20: x = 7.5 lies in band 2 at position 0.5, halfway from stop 1 (0, 255, 255) to stop 2
    ''' (0, 255, 0), so red is 0, green 255 and blue midway between 255 and 0. When stop 0 is not
    ''' below stop 4 the comparisons are mirrored.
    ''' </summary>
    Private Function pickColor(ByVal x As Single, Optional ByVal overRideFlag As Boolean = False) As Color
        Dim gradientPosition As Single
        Dim currentColor As New myGradientColorStruct
        Dim i As Integer
        ' Only the tracer path passes overRideFlag; negative values come from clearGradient and
        ' mean no data yet.
        If overRideFlag And x < 0 Then Return Color.White
        If gridGradientColor(0).value < gridGradientColor(4).value Then
            If x <= (gridGradientColor(0).value) Then
                currentColor.red = gridGradientColor(0).red
                currentColor.green = gridGradientColor(0).green
                currentColor.blue = gridGradientColor(0).blue
            ElseIf x > (gridGradientColor(4).value) Then
                currentColor.red = gridGradientColor(4).red
                currentColor.green = gridGradientColor(4).green
                currentColor.blue = gridGradientColor(4).blue
            Else
                For i = 1 To 4
                    ' The half-open band test (above the lower stop, up to the upper stop) puts
                    ' each value in one band; a value exactly on stop 0 was already handled by the
                    ' first branch.
                    If (x <= gridGradientColor(i).value And x > gridGradientColor(i - 1).value) Then
                        gradientPosition = (x - gridGradientColor(i - 1).value) / (gridGradientColor(i).value - gridGradientColor(i - 1).value)
                        currentColor.red = gridGradientColor(i - 1).red + gradientPosition * (gridGradientColor(i).red - gridGradientColor(i - 1).red)
                        currentColor.green = gridGradientColor(i - 1).green + gradientPosition * (gridGradientColor(i).green - gridGradientColor(i - 1).green)
                        currentColor.blue = gridGradientColor(i - 1).blue + gradientPosition * (gridGradientColor(i).blue - gridGradientColor(i - 1).blue)
                    End If
                Next
            End If

        Else
            If (x > gridGradientColor(0).value) Then
                currentColor.red = gridGradientColor(0).red
                currentColor.green = gridGradientColor(0).green
                currentColor.blue = gridGradientColor(0).blue
            ElseIf (x <= gridGradientColor(4).value) Then
                currentColor.red = gridGradientColor(4).red
                currentColor.green = gridGradientColor(4).green
                currentColor.blue = gridGradientColor(4).blue
            Else
                For i = 1 To 4
                    ' Descending order: the tests are reversed, but the blend formula is the same,
                    ' since both the numerator and the denominator change sign.
                    If (x > gridGradientColor(i).value And x <= gridGradientColor(i - 1).value) Then
                        gradientPosition = (x - gridGradientColor(i - 1).value) / (gridGradientColor(i).value - gridGradientColor(i - 1).value)
                        currentColor.red = gridGradientColor(i - 1).red + gradientPosition * (gridGradientColor(i).red - gridGradientColor(i - 1).red)
                        currentColor.green = gridGradientColor(i - 1).green + gradientPosition * (gridGradientColor(i).green - gridGradientColor(i - 1).green)
                        currentColor.blue = gridGradientColor(i - 1).blue + gradientPosition * (gridGradientColor(i).blue - gridGradientColor(i - 1).blue)
                    End If
                Next
            End If
        End If
        Return Color.FromArgb(currentColor.red, currentColor.green, currentColor.blue)
    End Function
    ''' <summary>
    ''' Called with fresh live data. When the lookup indices differ from cursorCurrent or a forced
    ''' update is pending, the old block is restored first so it does not stay red, the new indices
    ''' are stored and the new block is painted red. The cursor cross and staged borders are
    ''' recomputed on every call, whether or not the indices changed.
    ''' </summary>
    Public Sub updateCursor()

        Dim loadIndexLowNew As Byte
        Dim loadIndexHighNew As Byte
        Dim rpmIndexLowNew As Byte
        Dim rpmIndexHighNew As Byte
        Dim update As Boolean

        If (arrayIndex = FUEL_ARRAY_INDEX) Then
            loadIndexLowNew = frmGlobal.realTimeData.lookupLoad1Fuel
            loadIndexHighNew = frmGlobal.realTimeData.lookupLoad2Fuel
            rpmIndexLowNew = frmGlobal.realTimeData.lookupRpm1Fuel
            rpmIndexHighNew = frmGlobal.realTimeData.lookupRpm2Fuel
        Else
            loadIndexLowNew = frmGlobal.realTimeData.lookupLoad1
            loadIndexHighNew = frmGlobal.realTimeData.lookupLoad2
            rpmIndexLowNew = frmGlobal.realTimeData.lookupRpm1
            rpmIndexHighNew = frmGlobal.realTimeData.lookupRpm2
        End If
        If ((cursorCurrent.loadIndexHigh = loadIndexHighNew) And ((cursorCurrent.loadIndexLow = loadIndexLowNew)) And ((cursorCurrent.rpmIndexHigh = rpmIndexHighNew)) And ((cursorCurrent.rpmIndexLow = rpmIndexLowNew))) Then
            update = False
        Else
            update = True
        End If

        If forceCursorUpdateFlag Then
            forceCursorUpdateFlag = False
            update = True
        End If

        If update Then
            ' Restoring before cursorCurrent is overwritten is what removes the previous red
            ' block; swapping these steps would leave it red.
            HighlightGrid(cursorCurrent, True)
            cursorCurrent.loadIndexLow = loadIndexLowNew
            cursorCurrent.loadIndexHigh = loadIndexHighNew
            cursorCurrent.rpmIndexLow = rpmIndexLowNew
            cursorCurrent.rpmIndexHigh = rpmIndexHighNew
            HighlightGrid(cursorCurrent, False)
        End If
        Me.updateCursorDot()

    End Sub
    ''' <summary>
    ''' Only the normal state is saved, so maximized or minimized bounds never replace the
    ''' restorable size.
    ''' </summary>
    Public Sub SaveFormPosition()
        If (WindowState = FormWindowState.Normal) Then
            frmGlobal.saveWindow(WindowNumber).top = Me.Top
            frmGlobal.saveWindow(WindowNumber).left = Me.Left
            frmGlobal.saveWindow(WindowNumber).width = Me.Width
            frmGlobal.saveWindow(WindowNumber).height = Me.Height
        End If
    End Sub
    ''' <summary>
    ''' Captures the selection rectangle when editing starts, because Grid_CellEndEdit writes the
    ''' typed value into every cell of that rectangle. Example: with a 3 by 2 block selected, typing
    ''' 5 into one cell sets all six cells to 5 after quantization. The white background marks the
    ''' cell being edited.
    ''' </summary>
    Private Sub Grid_CellBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles Grid.CellBeginEdit
        Grid.Item(e.ColumnIndex, e.RowIndex).Style.BackColor = Color.White
        FindMaxMinSelectedRegion()
    End Sub
    ''' <summary>
    ''' Unless Grid.myEscKeyPressedFlag is set, takes an undo snapshot, quantizes the entered value
    ''' into each cell of the captured rectangle through the table's Adjust function and sends that
    ''' rectangle. Afterwards the edited cell is recoloured, the 3D plot redrawn and a red-block
    ''' repaint forced. When the flag is set, no value is stored or sent.
    ''' </summary>
    Private Sub Grid_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles Grid.CellEndEdit

        Dim col As Integer
        Dim row As Integer
        Dim value As Single
        Dim newColor As Color
        Dim newValue As Single
        Dim saveFlag As Boolean

        If (Not (Grid.myEscKeyPressedFlag)) Then
            undoSave()
            Select Case arrayIndex
                Case FUEL_ARRAY_INDEX
                    Try
                        ' If the text does not convert to Single, the cell's stored calibrated
                        ' value is used and only that cell is written, so an unreadable entry puts
                        ' back the old value instead of raising an error.
                        value = Grid.Item(e.ColumnIndex, e.RowIndex).Value
                    Catch
                        value = frmGlobal.arrayData.fuel.cal(e.ColumnIndex, e.RowIndex)
                        selectedRowMin = e.RowIndex : selectedRowMax = e.RowIndex : selectedColMin = e.ColumnIndex : selectedColMax = e.ColumnIndex
                    End Try
                    For row = selectedRowMin To selectedRowMax
                        For col = selectedColMin To selectedColMax
                            newValue = AdjustFuelArray(value, col, row)
                            Grid.Item(col, row).Value = newValue.ToString(frmGlobal.arrayData.fuel.format)
                            Grid.Item(col, row).Style.BackColor = newColor
                        Next
                    Next
                    saveFlag = frmEthernet.WriteFuelArray(selectedRowMin, selectedRowMax, selectedColMin, selectedColMax)
                Case IGNITION_ARRAY_INDEX
                    ' As in the fuel case, an unreadable entry narrows the write to this one cell
                    ' and restores its stored calibrated value.
                    Try
                        value = Grid.Item(e.ColumnIndex, e.RowIndex).Value
                    Catch
                        value = frmGlobal.arrayData.ignition.cal(e.ColumnIndex, e.RowIndex)
                        selectedRowMin = e.RowIndex : selectedRowMax = e.RowIndex : selectedColMin = e.ColumnIndex : selectedColMax = e.ColumnIndex
                    End Try
                    For row = selectedRowMin To selectedRowMax
                        For col = selectedColMin To selectedColMax
                            newValue = AdjustIgnitionArray(value, col, row)
                            Grid.Item(col, row).Value = newValue.ToString(frmGlobal.arrayData.ignition.format)
                            Grid.Item(col, row).Style.BackColor = newColor
                        Next
                    Next
                    saveFlag = frmEthernet.WriteIgnitionArray(selectedRowMin, selectedRowMax, selectedColMin, selectedColMax)
                Case DESIRED_LAMBDA_INDEX
                    ' Same single-cell fallback for the desired lambda table.
                    Try
                        value = Grid.Item(e.ColumnIndex, e.RowIndex).Value
                    Catch
                        value = frmGlobal.arrayData.desiredLambda.cal(e.ColumnIndex, e.RowIndex)
                        selectedRowMin = e.RowIndex : selectedRowMax = e.RowIndex : selectedColMin = e.ColumnIndex : selectedColMax = e.ColumnIndex

                    End Try
                    For row = selectedRowMin To selectedRowMax
                        For col = selectedColMin To selectedColMax
                            newValue = AdjustDesiredLambdaArray(value, col, row)
                            Grid.Item(col, row).Value = newValue.ToString(frmGlobal.arrayData.desiredLambda.format)
                            Grid.Item(col, row).Style.BackColor = newColor
                        Next
                    Next
                    saveFlag = frmEthernet.WriteDesiredLambdaArray(selectedRowMin, selectedRowMax, selectedColMin, selectedColMax)
                Case Else
                    Debug.Print("Error 20")

            End Select

        Else
            For row = selectedRowMin To selectedRowMax
                For col = selectedColMin To selectedColMax
                    Grid.Item(col, row).Style.BackColor = newColor
                Next
            Next


        End If
        ' The edited cell gets its proper colour again, replacing the white set in
        ' Grid_CellBeginEdit.
        newColor = getGridColor(e.ColumnIndex, e.RowIndex)
        Grid.Item(e.ColumnIndex, e.RowIndex).Style.BackColor = newColor
        Update3Dplots()
        forceCursorUpdateFlag = True

    End Sub
    ''' <summary>
    ''' Returns False when no cell is selected and no red-block request is pending, leaving the
    ''' bounds as they were. Otherwise the bounds become the smallest rectangle holding every
    ''' selected cell, so a scattered selection is widened: cells at column 1, row 2 and column 3,
    ''' row 5 give rows 2 to 5 and columns 1 to 3, twelve cells in all.
    ''' </summary>
    Private Function FindMaxMinSelectedRegion() As Boolean
        Dim cCount As Integer
        Dim x As Integer
        Dim y As Integer
        Dim i As Integer
        ' A pending red-block request overrides the selection. It uses the lookup indices that
        ' this table draws its red block from, and the flag is consumed here.
        If (frmGlobal.smartAddFlag) Then
            If (arrayIndex = FUEL_ARRAY_INDEX) Then
                selectedRowMin = frmGlobal.realTimeData.lookupLoad1Fuel
                selectedRowMax = frmGlobal.realTimeData.lookupLoad2Fuel
                selectedColMin = frmGlobal.realTimeData.lookupRpm1Fuel
                selectedColMax = frmGlobal.realTimeData.lookupRpm2Fuel
            Else
                selectedRowMin = frmGlobal.realTimeData.lookupLoad1
                selectedRowMax = frmGlobal.realTimeData.lookupLoad2
                selectedColMin = frmGlobal.realTimeData.lookupRpm1
                selectedColMax = frmGlobal.realTimeData.lookupRpm2
            End If
            frmGlobal.smartAddFlag = False
            Return True
        End If
        cCount = Grid.GetCellCount(DataGridViewElementStates.Selected)
        If (cCount = 0) Then
            Return False
        End If
        selectedRowMax = Grid.SelectedCells(0).RowIndex
        selectedRowMin = Grid.SelectedCells(0).RowIndex
        selectedColMax = Grid.SelectedCells(0).ColumnIndex
        selectedColMin = Grid.SelectedCells(0).ColumnIndex
        If cCount >= 2 Then
            For i = 1 To cCount - 1
                y = Grid.SelectedCells(i).RowIndex
                x = Grid.SelectedCells(i).ColumnIndex
                If (selectedRowMax < y) Then selectedRowMax = y
                If (selectedRowMin > y) Then selectedRowMin = y
                If (selectedColMax < x) Then selectedColMax = x
                If (selectedColMin > x) Then selectedColMin = x
            Next
        End If
        Return True
    End Function
    
    ''' <summary>
    ''' Stores a marker colour for each cell of the selection in the table's backgroundColor array
    ''' and shows it; these colours are the ones getGridColor falls back to when neither gradient
    ''' nor tracer is on. Each table then sends its own fixed index range of the extra array to the
    ''' unit. No undo snapshot is taken, since table values do not change.
    ''' </summary>
    Public Sub updateMarker(ByVal myColor As Color)
        Dim row As Integer
        Dim col As Integer
        If Not (FindMaxMinSelectedRegion()) Then Exit Sub
        Select Case arrayIndex
            Case FUEL_ARRAY_INDEX
                For row = selectedRowMin To selectedRowMax
                    For col = selectedColMin To selectedColMax
                        frmGlobal.arrayData.fuel.backgroundColor(col, row) = myColor
                        Grid.Item(col, row).Style.BackColor = frmGlobal.arrayData.fuel.backgroundColor(col, row)
                    Next
                Next
                frmEthernet.WriteExtraArray(0, 168)
            Case IGNITION_ARRAY_INDEX
                For row = selectedRowMin To selectedRowMax
                    For col = selectedColMin To selectedColMax
                        frmGlobal.arrayData.ignition.backgroundColor(col, row) = myColor
                        Grid.Item(col, row).Style.BackColor = frmGlobal.arrayData.ignition.backgroundColor(col, row)
                    Next
                Next
                frmEthernet.WriteExtraArray(169, 337)

            Case DESIRED_LAMBDA_INDEX
                For row = selectedRowMin To selectedRowMax
                    For col = selectedColMin To selectedColMax
                        frmGlobal.arrayData.desiredLambda.backgroundColor(col, row) = myColor
                        Grid.Item(col, row).Style.BackColor = frmGlobal.arrayData.desiredLambda.backgroundColor(col, row)

                    Next
                Next
                frmEthernet.WriteExtraArray(338, 506)

            Case Else
                Debug.Print("Error 21")
        End Select
    End Sub

    Private Sub DisableCheckBox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    End Sub

    
    ''' <summary>
    ''' The add, subtract, multiply and divide handlers pass codes 1 to 4 to frmMain.AddMultiply,
    ''' each wired to both its keypad item and its hidden main-keyboard item.
    ''' </summary>
    Private Sub MenuItemAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItemAdd.Click, ToolStripMenuItem1.Click
        frmMain.AddMultiply(1)
    End Sub

    Private Sub MenuItemSubtract_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItemSubtract.Click, ToolStripMenuItem2.Click
        frmMain.AddMultiply(2)
    End Sub

    Private Sub MenuItemMultiply_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItemMultiply.Click, ToolStripMenuItem3.Click
        frmMain.AddMultiply(3)
    End Sub

    Private Sub MenuItemDivide_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItemDivide.Click, ToolStripMenuItem4.Click
        frmMain.AddMultiply(4)
    End Sub

    ''' <summary>
    ''' Setting smartAddFlag first makes the next FindMaxMinSelectedRegion call use the red block
    ''' instead of the selection; the force flag repaints the red block that the edit recolours.
    ''' </summary>
    Private Sub MenuItemSmartAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItemSmartAdd.Click, ToolStripMenuItem5.Click
        frmGlobal.smartAddFlag = True
        frmMain.AddMultiply(1)
        forceCursorUpdateFlag = True
    End Sub

    Private Sub MenuItemSmartSubtract_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItemSmartSubtract.Click, ToolStripMenuItem6.Click
        frmGlobal.smartAddFlag = True
        frmMain.AddMultiply(2)
        forceCursorUpdateFlag = True
    End Sub

    Private Sub MenuItemSmartMultiply_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItemSmartMultiply.Click, ToolStripMenuItem7.Click
        frmGlobal.smartAddFlag = True
        frmMain.AddMultiply(3)
        forceCursorUpdateFlag = True
    End Sub

    Private Sub MenuItemSmartDivide_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItemSmartDivide.Click, ToolStripMenuItem8.Click
        frmGlobal.smartAddFlag = True
        frmMain.AddMultiply(4)
        forceCursorUpdateFlag = True
    End Sub
    ''' <summary>
    ''' Places the blue cross: the base point is the centre of the low rpm column and of row
    ''' loadIndexLow + 1, then it is shifted right by the rpm fraction between the two rpm break
    ''' points and vertically by the load fraction between the two load break points. It then
    ''' rebuilds the staged border points and refreshes the form so Grid_Paint runs.
    ''' </summary>
    Private Sub updateCursorDot()
        Dim load As Single

        Dim cursor As New cursorDataType
        cursor.loadIndexLow = frmGlobal.realTimeData.lookupLoad1
        cursor.loadIndexHigh = frmGlobal.realTimeData.lookupLoad2
        cursor.rpmIndexLow = frmGlobal.realTimeData.lookupRpm1
        cursor.rpmIndexHigh = frmGlobal.realTimeData.lookupRpm2

        ' Column 2 and row 2 serve as typical sizes; GridMove gives every column the same width.
        Dim colWidth As Single = Grid.Columns(2).Width
        Dim rowHeight As Single = Grid.Rows(2).Height

        Dim loadHigh As Single
        Dim loadLow As Single

        Dim cellRect As Rectangle

        Dim x1 As Single = Grid.RowHeadersWidth + colWidth * (cursor.rpmIndexLow + 1)
        Dim y1 As Single = Grid.ColumnHeadersHeight + rowHeight * (cursor.loadIndexLow + 1)
        Dim y2 As Single
        ' Each branch reaches the same point. Example with 50-pixel columns: if column low + 1
        ' spans 150 to 200, x1 = 200 - 75 = 125, the centre of column low (100 to 150); when low +
        ' 1 is past the last column, the low column's own right edge 150 minus 25 gives the same
        ' 125. Rows work alike, reaching the centre of row low + 1 either from that row or half a
        ' row below row low.
        If ((cursor.rpmIndexLow + 1) < Grid.ColumnCount And (cursor.loadIndexLow + 1) < Grid.RowCount) Then
            cellRect = Grid.GetCellDisplayRectangle(cursor.rpmIndexLow + 1, cursor.loadIndexLow + 1, True)
            x1 = cellRect.Left + cellRect.Width - (colWidth * 3 / 2)
            y1 = cellRect.Top + cellRect.Height - rowHeight / 2
        ElseIf ((cursor.rpmIndexLow + 1) >= Grid.ColumnCount And (cursor.loadIndexLow + 1) < Grid.RowCount) Then
            cellRect = Grid.GetCellDisplayRectangle(cursor.rpmIndexLow, cursor.loadIndexLow + 1, True)
            x1 = cellRect.Left + cellRect.Width - (colWidth * 1 / 2)
            y1 = cellRect.Top + cellRect.Height - rowHeight / 2

        ElseIf ((cursor.rpmIndexLow + 1) < Grid.ColumnCount And (cursor.loadIndexLow + 1) >= Grid.RowCount) Then
            cellRect = Grid.GetCellDisplayRectangle(cursor.rpmIndexLow + 1, cursor.loadIndexLow, True)
            x1 = cellRect.Left + cellRect.Width - (colWidth * 3 / 2)
            y1 = cellRect.Top + cellRect.Height + rowHeight / 2

        Else
            cellRect = Grid.GetCellDisplayRectangle(cursor.rpmIndexLow, cursor.loadIndexLow, True)
            x1 = cellRect.Left + cellRect.Width - (colWidth * 1 / 2)
            y1 = cellRect.Top + cellRect.Height + rowHeight / 2

        End If
        Dim rpm As Single = frmGlobal.realTimeData.rpm.cal
        Dim x2 As Single
        Dim x As Integer
        Dim y As Integer
        Dim rpmLow As Single = frmGlobal.arrayData.rpmArray(cursor.rpmIndexLow)
        Dim rpmHigh As Single = frmGlobal.arrayData.rpmArray(cursor.rpmIndexHigh)
        ' Equal break points, both indices on the same point, give no horizontal offset. Example:
        ' break points 2000 and 2500 with 2250 rpm move the cross half a column to the right.
        If (rpmLow = rpmHigh) Then
            x2 = 0
        Else
            x2 = ((rpm - rpmLow) / (rpmHigh - rpmLow)) * colWidth
            If (cellRect.X = 0) Then
                x2 = -(x1) + 5
            End If
        End If
        x1 = x1 + x2
        Select Case frmGlobal.engineData.loadType
            Case frmGlobal.LOAD_TYPE_TPS
                ' The live load is scaled before it is compared with the loadArray break points:
                ' TPS times 10, MAP through PressureToEcuUnits, MAF load times 100.
                load = frmGlobal.realTimeData.tps.cal * 10
            Case frmGlobal.LOAD_TYPE_MAP
                load = frmGlobal.PressureToEcuUnits(frmGlobal.realTimeData.map.cal)
            Case frmGlobal.LOAD_TYPE_MAF
                load = frmGlobal.realTimeData.mafLoad.cal * 100
        End Select
        ' loadArray is read from its end: row index r uses entry UBound - r.
        loadLow = frmGlobal.arrayData.loadArray(UBound(frmGlobal.arrayData.loadArray) - cursor.loadIndexLow)
        loadHigh = frmGlobal.arrayData.loadArray(UBound(frmGlobal.arrayData.loadArray) - cursor.loadIndexHigh)

        ' Example: with loadHigh 80, loadLow 60 and load 70, y2 = -(70 - 80) / (60 - 80) = -0.5
        ' row heights, so the cross moves up half a row. Equal break points move it up a full row.
        If (loadHigh = loadLow) Then
            y2 = -rowHeight
        Else
            y2 = -(load - loadHigh) / (loadLow - loadHigh) * rowHeight
        End If
        y1 = y1 + y2
        ' GetCellDisplayRectangle returns an empty rectangle for a cell that is not on screen, so
        ' a base cell at the origin hides the cross by putting it at -10.
        If (cellRect.X < 2) Then
            cursorDotX = -10
        Else
            cursorDotX = x1
        End If
        If (cellRect.Y < 2) Then
            cursorDotY = -10
        Else
            cursorDotY = y1
        End If
        ' With staging on, one border runs along the bottom of load row stagedLoadIndex across
        ' columns 0 to stagedRpmIndex, and another down the left edge of column stagedRpmIndex + 1
        ' from the last row up to row stagedLoadIndex + 1, outlining that corner of the table.
        If (frmGlobal.engineData.stagedEnable > 0) Then
            drawStagedBordersFlag = True
            stagedBorderDrawRpmLine = False
            stagedBorderDrawLoadLine = False
            If (frmGlobal.engineData.stagedRpmIndex >= UBound(frmGlobal.arrayData.rpmArray)) Then
                x = frmGlobal.engineData.stagedRpmIndex
            Else
                stagedBorderDrawLoadLine = True
                x = frmGlobal.engineData.stagedRpmIndex + 1
            End If
            If (frmGlobal.engineData.stagedLoadIndex >= UBound(frmGlobal.arrayData.loadArray)) Then
                y = -1
            Else
                stagedBorderDrawRpmLine = True
                y = frmGlobal.engineData.stagedLoadIndex
            End If
            stagedPointRpmCount = 0
            Dim pointEntered As Boolean = False
            For xIncr As Integer = 0 To frmGlobal.engineData.stagedRpmIndex
                ' Cells scrolled out of view have height 0 and are skipped; the first visible cell
                ' adds both its bottom-left and bottom-right corners and later ones only their
                ' bottom-right, so n visible cells give n + 1 points.
                testRectCol = Grid.GetCellDisplayRectangle(xIncr, y, True)
                If (testRectCol.Height <> 0) Then
                    If (pointEntered = False) Then
                        ' Then this is the corner point on the left
                        pointEntered = True
                        stagedPointRpmX(stagedPointRpmCount) = testRectCol.X
                        stagedPointRpmY(stagedPointRpmCount) = testRectCol.Y + testRectCol.Height
                        stagedPointRpmCount += 1
                        stagedPointRpmX(stagedPointRpmCount) = testRectCol.X + testRectCol.Width
                        stagedPointRpmY(stagedPointRpmCount) = (testRectCol.Y + testRectCol.Height)

                    Else
                        stagedPointRpmX(stagedPointRpmCount) = testRectCol.X + testRectCol.Width
                        stagedPointRpmY(stagedPointRpmCount) = (testRectCol.Y + testRectCol.Height)

                    End If
                    stagedPointRpmCount += 1
                End If

            Next xIncr
            ' Turns the count into the index of the last point, which Grid_Paint uses as the
            ' number of segments.
            stagedPointRpmCount -= 1
            stagedPointLoadCount = 0
            pointEntered = False
            ' Walks up from the bottom row along the column's left edge; the first visible cell
            ' records both its top and its bottom, each later visible cell only its top.
            For yIncr As Integer = UBound(frmGlobal.arrayData.loadArray) To y + 1 Step -1
                testRectCol = Grid.GetCellDisplayRectangle(x, yIncr, True)
                If (testRectCol.Height <> 0) Then
                    If (pointEntered = False) Then
                        ' Then this is the corner point on the left
                        pointEntered = True
                        stagedPointLoadY(stagedPointLoadCount) = testRectCol.Y
                        stagedPointLoadX(stagedPointLoadCount) = testRectCol.X
                        stagedPointLoadCount += 1
                        stagedPointLoadY(stagedPointLoadCount) = testRectCol.Y + testRectCol.Height
                    Else
                        stagedPointLoadY(stagedPointLoadCount) = testRectCol.Y
                    End If
                    stagedPointLoadX(stagedPointLoadCount) = testRectCol.X
                    stagedPointLoadCount += 1

                End If
            Next yIncr
        End If
        stagedPointLoadCount -= 1
        Me.Refresh()
    End Sub
    ''' <summary>
    ''' Shows the cell's tooltip just below and to the right of the cell, turning the cell rectangle
    ''' into form coordinates by adding the grid's location; header cells (index -1) and cells with
    ''' empty tooltip text are ignored.
    ''' </summary>
    Private Sub Grid_CellMouseEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles Grid.CellMouseEnter
        Dim rowIndex As Integer = e.RowIndex
        Dim colIndex As Integer = e.ColumnIndex
        If (rowIndex > -1) And (colIndex > -1) Then
            Dim rect As Rectangle = Grid.GetCellDisplayRectangle(colIndex, rowIndex, False)
            Dim xPos As Integer = rect.Right + Grid.Left + 5
            Dim yPos As Integer = rect.Bottom + Grid.Top - 5

            If (xPos > 0) And (yPos > 0) Then
                If (Me.Grid.Item(colIndex, rowIndex).ToolTipText <> "") Then
                    ToolTip1.Show(Me.Grid.Item(colIndex, rowIndex).ToolTipText, Me, xPos, yPos)
                End If

            End If
        End If
    End Sub
    Private Sub Grid_CellMouseLeave(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles Grid.CellMouseLeave
        ToolTip1.Hide(Me)
    End Sub
    ''' <summary>
    ''' Draws over the finished grid: while the unit is online a blue cross 10 pixels across at the
    ''' cursor position, then, with staging on, the staged borders as black segments between
    ''' consecutive stored points.
    ''' </summary>
    Private Sub Grid_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Grid.Paint
        Dim i As Integer
        If (frmGlobal.ecuOnline) Then
            e.Graphics.DrawLine(PenB2, cursorDotX - 5, cursorDotY - 5, cursorDotX + 5, cursorDotY + 5)
            e.Graphics.DrawLine(PenB2, cursorDotX - 5, cursorDotY + 5, cursorDotX + 5, cursorDotY - 5)

        End If
        If (frmGlobal.engineData.stagedEnable > 0) Then
            If (drawStagedBordersFlag) Then
                If (stagedBorderDrawRpmLine) Then

                    For i = 0 To stagedPointRpmCount - 1
                        e.Graphics.DrawLine(PenBlack2, stagedPointRpmX(i), stagedPointRpmY(i), stagedPointRpmX(i + 1), stagedPointRpmY(i + 1))

                    Next
                End If
                If (stagedBorderDrawLoadLine) Then

                    For i = 0 To stagedPointLoadCount - 1
                        e.Graphics.DrawLine(PenBlack2, stagedPointLoadX(i), stagedPointLoadY(i), stagedPointLoadX(i + 1), stagedPointLoadY(i + 1))

                    Next
                End If
            End If
        End If
    End Sub 

    Private Sub Grid_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Grid.SelectionChanged
    End Sub
    ''' <summary>
    ''' Regenerates the rpm label text from rpmArray with rpmFormat for entries 0 to rpmPoints, one
    ''' per column, renames the columns to match, rebuilds the load labels and repaints.
    ''' </summary>
    Public Sub updateLoadRpmLables()
        Dim column As Integer
        For column = 0 To frmGlobal.arrayData.rpmPoints
            frmGlobal.arrayData.rpmLabels(column) = frmGlobal.arrayData.rpmArray(column).ToString(frmGlobal.arrayData.rpmFormat)
        Next
        For column = 0 To Grid.ColumnCount - 1
            Grid.Columns(column).Name = frmGlobal.arrayData.rpmLabels(column)
        Next
        frmGlobal.SetupLoadLabels()
        Me.Refresh()
    End Sub
    ''' <summary>
    ''' Copies the selection in the grid's clipboard format (values only, tab separated, since
    ''' header text is disabled in the constructor); any failure is shown in a message box rather
    ''' than thrown.
    ''' </summary>
    Private Sub menuItemCut_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuItemCopy.Click
        Try
            If (Grid.GetCellCount(DataGridViewElementStates.Selected) > 0) Then
                Clipboard.SetDataObject(Grid.GetClipboardContent)
            End If

        Catch excep As Exception
            frmMain.myMsgBox("Copy error!" & vbCrLf & excep.Message, myMsgBoxType.Ok)

        End Try
    End Sub
    ''' <summary>
    ''' Any exception from the paste, including text that does not convert to a number, ends in a
    ''' message box.
    ''' </summary>
    Private Sub menuItemPaste_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuItemPaste.Click
        Try

            pasteFromClipboardToDataGridView(Grid)
        Catch excep As Exception
            frmMain.myMsgBox("Paste errpr!" & vbCrLf & excep.Message, myMsgBoxType.Ok)
        End Try
    End Sub
    ''' <summary>
    ''' Pastes a tab and line separated block with its top-left corner at the top-left of the
    ''' current selection. Rows split on carriage return or line feed with empty entries removed, so
    ''' Windows line endings and blank lines add no empty rows; cells split on tabs only. Values
    ''' beyond the last column or row are dropped: a block three columns wide whose left column
    ''' lands on the second-last grid column fills only two columns. The return of
    ''' FindMaxMinSelectedRegion is not checked, so with nothing selected the last stored bounds set
    ''' the anchor.
    ''' </summary>
    Public Sub pasteFromClipboardToDataGridView(ByVal dgv As MyDataGridView)
        ' Convert the new content to a string.
        Dim newcontent As String
        Dim arrow As IDataObject
        Dim RowSplitter As Char() = New Char() {vbCr, vbLf}
        Dim ColumnSplitter As Char() = New Char() {vbTab}

        arrow = Clipboard.GetDataObject()
        newcontent = arrow.GetData(DataFormats.Text)
        ' Split the content to multiple rows.
        Dim Rows() As String = newcontent.Split(RowSplitter, StringSplitOptions.RemoveEmptyEntries)
        ' Split the rows to calls and place them in the data grid view.
        Dim r As Integer
        Dim c As Integer
        FindMaxMinSelectedRegion()
        r = selectedRowMin
        c = selectedColMin
        ' Clearing first means the selection afterwards is exactly the pasted cells, which
        ' ModifyGrid then reads.
        dgv.ClearSelection()
        For i As Integer = 0 To Rows.Length - 1
            Dim RowCells() As String = Rows(i).Split(ColumnSplitter)
            For j As Integer = 0 To RowCells.Length - 1
                If ((dgv.ColumnCount - 1) >= (c + j)) Then
                    If ((r + i) < dgv.RowCount) Then
                        ' Only the grid cell takes the value here. Text that cannot be converted
                        ' throws, and menuItemPaste_Click reports it after any earlier grid cells
                        ' have already been changed; nothing is stored or sent then.
                        dgv.Rows(r + i).Cells(c + j).Value = CSng(RowCells(j))
                        dgv.Rows(r + i).Cells(c + j).Selected = True
                    End If

                End If

            Next
        Next
        ' Each pasted cell is selected as it is written, so this call with add 0 and mult 1 takes
        ' the undo snapshot before the table changes, stores the pasted values and sends the
        ' bounding rectangle of the pasted block to the unit once.
        ModifyGrid(0, 1)
    End Sub
    ''' <summary>
    ''' Pushes a copy of the whole raw table into this table's ring of snapshots in frmGlobal: the
    ''' counter names the slot to fill, its flag marks the slot as holding data, and the counter
    ''' wraps to 0 after the flag array's last index, so once the ring is full the oldest snapshot
    ''' is overwritten. Example with flag indices 0 to 9: the eleventh save lands in slot 0 again.
    ''' </summary>
    Private Sub undoSave()
        Dim row As Integer
        Dim col As Integer
        Select Case arrayIndex
            Case FUEL_ARRAY_INDEX
                frmGlobal.undoFuelArrayFlag(frmGlobal.undoFuelArrayCounter) = True
                For col = 0 To UBound(frmGlobal.arrayData.fuel.raw, 1)
                    For row = 0 To UBound(frmGlobal.arrayData.fuel.raw, 2)
                        frmGlobal.undoFuelArray(col, row, frmGlobal.undoFuelArrayCounter) = frmGlobal.arrayData.fuel.raw(col, row)
                    Next
                Next
                frmGlobal.undoFuelArrayCounter = frmGlobal.undoFuelArrayCounter + 1
                If (frmGlobal.undoFuelArrayCounter > UBound(frmGlobal.undoFuelArrayFlag)) Then frmGlobal.undoFuelArrayCounter = 0
            Case IGNITION_ARRAY_INDEX
                frmGlobal.undoIgnitionArrayFlag(frmGlobal.undoIgnitionArrayCounter) = True
                For col = 0 To UBound(frmGlobal.arrayData.ignition.raw, 1)
                    For row = 0 To UBound(frmGlobal.arrayData.ignition.raw, 2)
                        frmGlobal.undoIgnitionArray(col, row, frmGlobal.undoIgnitionArrayCounter) = frmGlobal.arrayData.ignition.raw(col, row)
                    Next
                Next
                frmGlobal.undoIgnitionArrayCounter = frmGlobal.undoIgnitionArrayCounter + 1
                If (frmGlobal.undoIgnitionArrayCounter > UBound(frmGlobal.undoIgnitionArrayFlag)) Then frmGlobal.undoIgnitionArrayCounter = 0
            Case DESIRED_LAMBDA_INDEX
                frmGlobal.undoLambdaArrayFlag(frmGlobal.undoLambdaArrayCounter) = True
                For col = 0 To UBound(frmGlobal.arrayData.desiredLambda.raw, 1)
                    For row = 0 To UBound(frmGlobal.arrayData.desiredLambda.raw, 2)
                        frmGlobal.undoLambdaArray(col, row, frmGlobal.undoLambdaArrayCounter) = frmGlobal.arrayData.desiredLambda.raw(col, row)
                    Next
                Next
                frmGlobal.undoLambdaArrayCounter = frmGlobal.undoLambdaArrayCounter + 1
                If (frmGlobal.undoLambdaArrayCounter > UBound(frmGlobal.undoLambdaArrayFlag)) Then frmGlobal.undoLambdaArrayCounter = 0
        End Select
    End Sub
    ''' <summary>
    ''' Steps the counter back one slot, wrapping from 0 to the last index, and if that slot holds a
    ''' snapshot, restores it into the raw table, clears its flag so each snapshot is used once,
    ''' sends the whole table, rebuilds the grid from raw and refreshes plots and cursor. An empty
    ''' slot restores nothing, though the counter still moves back.
    ''' </summary>
    Private Sub undo()
        Dim row As Integer
        Dim col As Integer
        Select Case arrayIndex
            Case FUEL_ARRAY_INDEX
                If (frmGlobal.undoFuelArrayCounter = 0) Then
                    frmGlobal.undoFuelArrayCounter = UBound(frmGlobal.undoFuelArrayFlag)
                Else
                    frmGlobal.undoFuelArrayCounter = frmGlobal.undoFuelArrayCounter - 1
                End If
                If (frmGlobal.undoFuelArrayFlag(frmGlobal.undoFuelArrayCounter) = True) Then
                    frmGlobal.undoFuelArrayFlag(frmGlobal.undoFuelArrayCounter) = False
                    For col = 0 To UBound(frmGlobal.arrayData.fuel.raw, 1)
                        For row = 0 To UBound(frmGlobal.arrayData.fuel.raw, 2)
                            frmGlobal.arrayData.fuel.raw(col, row) = frmGlobal.undoFuelArray(col, row, frmGlobal.undoFuelArrayCounter)
                        Next
                    Next
                    ' Whole-table write: rows 0 to the last index of the second dimension and
                    ' columns 0 to the last of the first, in the (rowMin, rowMax, colMin, colMax)
                    ' order used throughout this form.
                    frmEthernet.WriteFuelArray(0, UBound(frmGlobal.arrayData.fuel.raw, 2), 0, UBound(frmGlobal.arrayData.fuel.raw, 1))
                    Me.LoadData()
                    Me.Update3Dplots()
                    Me.forceCursorUpdateFlag = True
                End If

            Case IGNITION_ARRAY_INDEX
                If (frmGlobal.undoIgnitionArrayCounter = 0) Then
                    frmGlobal.undoIgnitionArrayCounter = UBound(frmGlobal.undoIgnitionArrayFlag)
                Else
                    frmGlobal.undoIgnitionArrayCounter = frmGlobal.undoIgnitionArrayCounter - 1
                End If
                If (frmGlobal.undoIgnitionArrayFlag(frmGlobal.undoIgnitionArrayCounter) = True) Then
                    frmGlobal.undoIgnitionArrayFlag(frmGlobal.undoIgnitionArrayCounter) = False
                    For col = 0 To UBound(frmGlobal.arrayData.ignition.raw, 1)
                        For row = 0 To UBound(frmGlobal.arrayData.ignition.raw, 2)
                            frmGlobal.arrayData.ignition.raw(col, row) = frmGlobal.undoIgnitionArray(col, row, frmGlobal.undoIgnitionArrayCounter)
                        Next
                    Next
                    frmEthernet.WriteIgnitionArray(0, UBound(frmGlobal.arrayData.ignition.raw, 2), 0, UBound(frmGlobal.arrayData.ignition.raw, 1))
                    Me.LoadData()
                    Me.Update3Dplots()
                    Me.forceCursorUpdateFlag = True
                End If

            Case DESIRED_LAMBDA_INDEX
                If (frmGlobal.undoLambdaArrayCounter = 0) Then
                    frmGlobal.undoLambdaArrayCounter = UBound(frmGlobal.undoLambdaArrayFlag)
                Else
                    frmGlobal.undoLambdaArrayCounter = frmGlobal.undoLambdaArrayCounter - 1
                End If

                If (frmGlobal.undoLambdaArrayFlag(frmGlobal.undoLambdaArrayCounter) = True) Then
                    frmGlobal.undoLambdaArrayFlag(frmGlobal.undoLambdaArrayCounter) = False
                    For col = 0 To UBound(frmGlobal.arrayData.desiredLambda.raw, 1)
                        For row = 0 To UBound(frmGlobal.arrayData.desiredLambda.raw, 2)
                            frmGlobal.arrayData.desiredLambda.raw(col, row) = frmGlobal.undoLambdaArray(col, row, frmGlobal.undoLambdaArrayCounter)
                        Next
                    Next
                    frmEthernet.WriteDesiredLambdaArray(0, UBound(frmGlobal.arrayData.desiredLambda.raw, 2), 0, UBound(frmGlobal.arrayData.desiredLambda.raw, 1))
                    Me.LoadData()
                    Me.Update3Dplots()
                    Me.forceCursorUpdateFlag = True
                End If

        End Select

    End Sub
    Private Sub menuUndo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuUndo.Click
        undo()
    End Sub
    ''' <summary>
    ''' Lets other forms ask for a red-block repaint on the next updateCursor call.
    ''' </summary>
    Public Sub refreshCursor()
        forceCursorUpdateFlag = True
    End Sub
    ''' <summary>
    ''' Scans every displayed value for the table's largest and smallest; starting from cell (0, 0)
    ''' means no sentinel value is needed.
    ''' </summary>
    Private Sub pickMaxMinGradient()
        Dim maxValue As Single = Grid(0, 0).Value
        Dim minValue As Single = maxValue
        Dim row As Integer
        Dim col As Integer
        Dim value As Single

        For row = 0 To Grid.RowCount - 1
            For col = 0 To Grid.ColumnCount - 1
                value = Grid(col, row).Value
                If (value < minValue) Then minValue = value
                If (value > maxValue) Then maxValue = value
            Next
        Next
        gridMaxValue = maxValue
        gridMinValue = minValue
    End Sub
    ''' <summary>
    ''' Turns the magnitude gradient on or off, forcing the magnitude type, and applies it; ignored
    ''' until the grid has been set up.
    ''' </summary>
    Public Sub enableGradient(ByVal openDialogFlag As Boolean, ByVal myEnableFlag As Boolean)
        If Not (gridSetupFlag) Then Return
        gridGradient.gradientEnable = myEnableFlag
        gridGradient.gradientType = frmGlobal.GRADIENT_TYPE_MAGNITUDE
        setupGradient(openDialogFlag)
    End Sub
    ''' <summary>
    ''' When gradient or tracer colouring is on, refreshes the grid range and loads the gradient
    ''' dialog; with openDialogFlag set the dialog runs modally and only the value ranges and
    ''' gradient type are read back, so the enable flags and tracer settings stay as they are here.
    ''' The colour stops are then rebuilt and the grid reloaded; with both off the grid is just
    ''' reloaded with marker colours.
    ''' </summary>
    Private Sub setupGradient(ByVal openDialogFlag As Boolean)
        If (gridGradient.gradientEnable Or gridGradient.tracerEnable) Then
            pickMaxMinGradient()
            myFrmGradient.myGradient = gridGradient
            myFrmGradient.myGradient.gridMax = gridMaxValue
            myFrmGradient.myGradient.gridMin = gridMinValue
            myFrmGradient.myGradientColor = gridGradientColor
            If (openDialogFlag) Then
                myFrmGradient.ShowDialog(Me)
                gridGradient.maxValue = myFrmGradient.myGradient.maxValue
                gridGradient.minValue = myFrmGradient.myGradient.minValue
                gridGradient.gradientType = myFrmGradient.myGradient.gradientType
                gridGradient.maxLambdaValue = myFrmGradient.myGradient.maxLambdaValue
                gridGradient.minLambdaValue = myFrmGradient.myGradient.minLambdaValue

            End If
            initGridColor()
            LoadData()
        Else
            LoadData()
        End If
    End Sub
    
    Private Sub menuSetupGradient_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        setupGradient(False)
    End Sub

    ''' <summary>
    ''' Writes the checkbox state to the matching enable byte (1 or 0) and sends it, fuel and
    ''' ignition through the setup block and closed-loop lambda through the lambda block, then
    ''' refreshes the open setup or lambda window so it shows the same state. Nothing is sent before
    ''' SetupWindow has finished.
    ''' </summary>
    Private Sub CheckBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EnableCheck.CheckedChanged
        Dim enableFlag As Byte

        If Not gridSetupFlag Then Exit Sub
        If EnableCheck.Checked Then
            enableFlag = 1
        Else
            enableFlag = 0
        End If

        Select Case arrayIndex
            Case FUEL_ARRAY_INDEX
                frmGlobal.engineData.fuelEnable = enableFlag
                frmEthernet.WriteSetupBlock()
                If frmSetup.Visible Then frmSetup.setupFuelEnables()
            Case IGNITION_ARRAY_INDEX
                frmGlobal.engineData.ignitionEnable = enableFlag
                frmEthernet.WriteSetupBlock()
                If frmSetup.Visible Then frmSetup.setupIgnitionEnables()
            Case DESIRED_LAMBDA_INDEX
                frmGlobal.engineData.lambdaEnable = enableFlag
                frmEthernet.WriteLambda()
                If frmLambda.Visible Then frmLambda.updateValues()
            Case Else
                Debug.Print("Error 22")
        End Select

    End Sub
    ''' <summary>
    ''' Runs frmGlobal.smoothFilter over the selected rectangle of the raw table, then reloads the
    ''' grid from raw and sends the rectangle. colCount and rowCount are index differences, so the
    ''' test against 2 needs at least 3 rows and 3 columns: columns 4 to 6 give colCount 2 and pass.
    ''' </summary>
    Public Sub weightedAverage()
        Dim colCount As Integer
        Dim rowCount As Integer
        Dim saveFlag As Boolean
        If Not (FindMaxMinSelectedRegion()) Then Exit Sub
        colCount = selectedColMax - selectedColMin
        rowCount = selectedRowMax - selectedRowMin
        If (rowCount >= 2) And (colCount >= 2) Then
            undoSave()
            Select Case arrayIndex
                Case FUEL_ARRAY_INDEX
                    frmGlobal.arrayData.fuel.raw = frmGlobal.smoothFilter(frmGlobal.arrayData.fuel.raw, selectedColMin, selectedColMax, selectedRowMin, selectedRowMax)
                Case IGNITION_ARRAY_INDEX
                    frmGlobal.arrayData.ignition.raw = frmGlobal.smoothFilter(frmGlobal.arrayData.ignition.raw, selectedColMin, selectedColMax, selectedRowMin, selectedRowMax)
                Case DESIRED_LAMBDA_INDEX
                    frmGlobal.arrayData.desiredLambda.raw = frmGlobal.smoothFilter(frmGlobal.arrayData.desiredLambda.raw, selectedColMin, selectedColMax, selectedRowMin, selectedRowMax)
            End Select
            ' LoadData recomputes calibrated values and text from the new raw table, since the
            ' filter does not go through AdjustArray.
            LoadData()
            Select Case arrayIndex
                Case FUEL_ARRAY_INDEX
                    saveFlag = frmEthernet.WriteFuelArray(selectedRowMin, selectedRowMax, selectedColMin, selectedColMax)
                Case IGNITION_ARRAY_INDEX
                    saveFlag = frmEthernet.WriteIgnitionArray(selectedRowMin, selectedRowMax, selectedColMin, selectedColMax)
                Case DESIRED_LAMBDA_INDEX
                    saveFlag = frmEthernet.WriteDesiredLambdaArray(selectedRowMin, selectedRowMax, selectedColMin, selectedColMax)
                Case Else
                    Debug.Print("Error 14")
            End Select
            Update3Dplots()
        Else
            frmMain.myMsgBox("At least 3 rows and 3 columns must be selected!", myMsgBoxType.Ok)
        End If
    End Sub
    ''' <summary>
    ''' Variant using smoothFilterR that needs at least 3 columns; the row count is not checked, so
    ''' a single row is accepted.
    ''' </summary>
    Public Sub weightedAverageR()
        Dim colCount As Integer
        Dim rowCount As Integer
        Dim saveFlag As Boolean
        If Not (FindMaxMinSelectedRegion()) Then Exit Sub
        colCount = selectedColMax - selectedColMin
        rowCount = selectedRowMax - selectedRowMin
        If (colCount >= 2) Then
            undoSave()
            Select Case arrayIndex
                Case FUEL_ARRAY_INDEX
                    frmGlobal.arrayData.fuel.raw = frmGlobal.smoothFilterR(frmGlobal.arrayData.fuel.raw, selectedColMin, selectedColMax, selectedRowMin, selectedRowMax)
                Case IGNITION_ARRAY_INDEX
                    frmGlobal.arrayData.ignition.raw = frmGlobal.smoothFilterR(frmGlobal.arrayData.ignition.raw, selectedColMin, selectedColMax, selectedRowMin, selectedRowMax)
                Case DESIRED_LAMBDA_INDEX
                    frmGlobal.arrayData.desiredLambda.raw = frmGlobal.smoothFilterR(frmGlobal.arrayData.desiredLambda.raw, selectedColMin, selectedColMax, selectedRowMin, selectedRowMax)
            End Select
            LoadData()
            Select Case arrayIndex
                Case FUEL_ARRAY_INDEX
                    saveFlag = frmEthernet.WriteFuelArray(selectedRowMin, selectedRowMax, selectedColMin, selectedColMax)
                Case IGNITION_ARRAY_INDEX
                    saveFlag = frmEthernet.WriteIgnitionArray(selectedRowMin, selectedRowMax, selectedColMin, selectedColMax)
                Case DESIRED_LAMBDA_INDEX
                    saveFlag = frmEthernet.WriteDesiredLambdaArray(selectedRowMin, selectedRowMax, selectedColMin, selectedColMax)
                Case Else
                    Debug.Print("Error 14")
            End Select
            Update3Dplots()
        Else
            frmMain.myMsgBox("At least 3 columns must be selected!", myMsgBoxType.Ok)
        End If
    End Sub
    ''' <summary>
    ''' Variant using smoothFilterC that needs at least 3 rows; the column count is not checked, so
    ''' a single column is accepted.
    ''' </summary>
    Public Sub weightedAverageC()
        Dim colCount As Integer
        Dim rowCount As Integer
        Dim saveFlag As Boolean

        If Not (FindMaxMinSelectedRegion()) Then Exit Sub
        colCount = selectedColMax - selectedColMin
        rowCount = selectedRowMax - selectedRowMin
        If (rowCount >= 2) Then
            undoSave()
            Select Case arrayIndex
                Case FUEL_ARRAY_INDEX
                    frmGlobal.arrayData.fuel.raw = frmGlobal.smoothFilterC(frmGlobal.arrayData.fuel.raw, selectedColMin, selectedColMax, selectedRowMin, selectedRowMax)
                Case IGNITION_ARRAY_INDEX
                    frmGlobal.arrayData.ignition.raw = frmGlobal.smoothFilterC(frmGlobal.arrayData.ignition.raw, selectedColMin, selectedColMax, selectedRowMin, selectedRowMax)
                Case DESIRED_LAMBDA_INDEX
                    frmGlobal.arrayData.desiredLambda.raw = frmGlobal.smoothFilterC(frmGlobal.arrayData.desiredLambda.raw, selectedColMin, selectedColMax, selectedRowMin, selectedRowMax)

            End Select
            LoadData()
            Select Case arrayIndex
                Case FUEL_ARRAY_INDEX
                    saveFlag = frmEthernet.WriteFuelArray(selectedRowMin, selectedRowMax, selectedColMin, selectedColMax)
                Case IGNITION_ARRAY_INDEX
                    saveFlag = frmEthernet.WriteIgnitionArray(selectedRowMin, selectedRowMax, selectedColMin, selectedColMax)
                Case DESIRED_LAMBDA_INDEX
                    saveFlag = frmEthernet.WriteDesiredLambdaArray(selectedRowMin, selectedRowMax, selectedColMin, selectedColMax)
                Case Else
                    Debug.Print("Error 14")
            End Select

            Update3Dplots()
        Else
            frmMain.myMsgBox("At least 3 rows must be selected!", myMsgBoxType.Ok)
        End If
    End Sub
    Private Sub menuWeightedAverage_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuWeightedAverage.Click
        weightedAverage()
    End Sub
    Private Sub menuWeightedAverageR_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuWeightedAverageR.Click
        weightedAverageR()
    End Sub
    Private Sub menuWeightedAverageC_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuWeightedAverageC.Click
        weightedAverageC()
    End Sub

    Private Sub menuInterpolateR_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuInterpolateR.Click
        smoothR()
    End Sub
    Private Sub menuInterpolateC_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuInterpolateC.Click
        smoothC()
    End Sub
    Private Sub menuInterpolate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuInterpolate.Click
        smooth()
    End Sub
    ''' <summary>
    ''' Interpolates the selection: a single row or single column becomes a straight line between
    ''' its ends, and a block first has its top and bottom rows straightened, then every column
    ''' interpolated between them. The order matters because SmoothCol reads its ends from the grid,
    ''' so the columns pick up the straightened edges. A single cell is left unchanged.
    ''' </summary>
    Public Sub smooth()
        Dim col As Integer
        Dim row As Integer
        Dim saveFlag As Boolean
        If Not (FindMaxMinSelectedRegion()) Then Exit Sub
        undoSave()
        If (selectedRowMax = selectedRowMin) Then
            SmoothRow(selectedRowMax, selectedColMin, selectedColMax)
        ElseIf (selectedColMax = selectedColMin) Then
            SmoothCol(selectedColMax, selectedRowMin, selectedRowMax)
        Else
            SmoothRow(selectedRowMin, selectedColMin, selectedColMax)
            SmoothRow(selectedRowMax, selectedColMin, selectedColMax)
            ' A two-row block has no interior rows, so after smoothing both rows nothing is left
            ' to do.
            If ((selectedRowMin + 1) < selectedRowMax) Then
                For col = selectedColMin To selectedColMax
                    SmoothCol(col, selectedRowMin, selectedRowMax)
                Next col
            End If
        End If
        Select Case arrayIndex
            Case FUEL_ARRAY_INDEX
                saveFlag = frmEthernet.WriteFuelArray(selectedRowMin, selectedRowMax, selectedColMin, selectedColMax)
            Case IGNITION_ARRAY_INDEX
                saveFlag = frmEthernet.WriteIgnitionArray(selectedRowMin, selectedRowMax, selectedColMin, selectedColMax)
            Case DESIRED_LAMBDA_INDEX
                saveFlag = frmEthernet.WriteDesiredLambdaArray(selectedRowMin, selectedRowMax, selectedColMin, selectedColMax)
            Case Else
                Debug.Print("Error 14")
        End Select
        Update3Dplots()

    End Sub
    ''' <summary>
    ''' Straightens each selected row between its own end cells, independently of the rows around
    ''' it.
    ''' </summary>
    Public Sub smoothR()
        Dim col As Integer
        Dim row As Integer
        Dim saveFlag As Boolean
        If Not (FindMaxMinSelectedRegion()) Then Exit Sub
        undoSave()
        For row = selectedRowMin To selectedRowMax
            SmoothRow(row, selectedColMin, selectedColMax)
        Next row
        Select Case arrayIndex
            Case FUEL_ARRAY_INDEX
                saveFlag = frmEthernet.WriteFuelArray(selectedRowMin, selectedRowMax, selectedColMin, selectedColMax)
            Case IGNITION_ARRAY_INDEX
                saveFlag = frmEthernet.WriteIgnitionArray(selectedRowMin, selectedRowMax, selectedColMin, selectedColMax)
            Case DESIRED_LAMBDA_INDEX
                saveFlag = frmEthernet.WriteDesiredLambdaArray(selectedRowMin, selectedRowMax, selectedColMin, selectedColMax)
            Case Else
                Debug.Print("Error 14")
        End Select
        Update3Dplots()

    End Sub
    ''' <summary>
    ''' Straightens each selected column between its own end cells, independently of the columns
    ''' beside it.
    ''' </summary>
    Public Sub smoothC()
        Dim col As Integer
        Dim row As Integer
        Dim saveFlag As Boolean
        If Not (FindMaxMinSelectedRegion()) Then Exit Sub
        undoSave()
        For col = selectedColMin To selectedColMax
            SmoothCol(col, selectedRowMin, selectedRowMax)
        Next col
        Select Case arrayIndex
            Case FUEL_ARRAY_INDEX
                saveFlag = frmEthernet.WriteFuelArray(selectedRowMin, selectedRowMax, selectedColMin, selectedColMax)
            Case IGNITION_ARRAY_INDEX
                saveFlag = frmEthernet.WriteIgnitionArray(selectedRowMin, selectedRowMax, selectedColMin, selectedColMax)
            Case DESIRED_LAMBDA_INDEX
                saveFlag = frmEthernet.WriteDesiredLambdaArray(selectedRowMin, selectedRowMax, selectedColMin, selectedColMax)
            Case Else
                Debug.Print("Error 14")
        End Select
        Update3Dplots()

    End Sub

    Private Sub menuRefreshGradient_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        LoadData()
    End Sub
    ''' <summary>
    ''' Sets five evenly spaced stop values and fixed colours running from blue at stop 0 through
    ''' cyan, green and yellow to red at stop 4. With the magnitude gradient on, the range is
    ''' minValue to maxValue; otherwise the lambda range is used for tracer colouring. Example: a
    ''' lambda range of 0.8 to 1.2 gives a step of 0.1 and stops 0.8, 0.9, 1.0, 1.1 and 1.2.
    ''' </summary>
    Private Sub initGridColor()
        Dim x As Single
        Dim i As Integer
        If gridGradient.gradientEnable Then
            x = (gridGradient.maxValue - gridGradient.minValue) / 4!
            gridGradientColor(4).value = gridGradient.maxValue
            gridGradientColor(3).value = gridGradient.minValue + x * 3
            gridGradientColor(2).value = gridGradient.minValue + x * 2
            gridGradientColor(1).value = gridGradient.minValue + x
            gridGradientColor(0).value = gridGradient.minValue
        Else
            x = (gridGradient.maxLambdaValue - gridGradient.minLambdaValue) / 4!
            gridGradientColor(4).value = gridGradient.maxLambdaValue
            gridGradientColor(3).value = gridGradient.minLambdaValue + x * 3
            gridGradientColor(2).value = gridGradient.minLambdaValue + x * 2
            gridGradientColor(1).value = gridGradient.minLambdaValue + x * 1
            gridGradientColor(0).value = gridGradient.minLambdaValue

        End If
        gridGradientColor(4).red = 255
        gridGradientColor(4).green = 30
        gridGradientColor(4).blue = 0

        gridGradientColor(3).red = 255
        gridGradientColor(3).green = 255
        gridGradientColor(3).blue = 0

        gridGradientColor(2).red = 0
        gridGradientColor(2).green = 255
        gridGradientColor(2).blue = 0

        gridGradientColor(1).red = 0
        gridGradientColor(1).green = 255
        gridGradientColor(1).blue = 255

        gridGradientColor(0).red = 0
        gridGradientColor(0).green = 60
        gridGradientColor(0).blue = 255

        For i = 0 To 4
            gridGradientColor(i).rgb = Color.FromArgb(gridGradientColor(i).red, gridGradientColor(i).green, gridGradientColor(i).blue)
        Next

    End Sub
    ''' <summary>
    ''' Discards all collected lambda data: -1 marks a cell as having none, which the checks for
    ''' values above 0 skip and pickColor shows as white, and counts and totals restart at zero. The
    ''' arrays live in frmGlobal, so every table window sees the cleared data; this grid is reloaded
    ''' so its colours and tooltips follow.
    ''' </summary>
    Public Sub clearGradient()
        Dim row As Integer
        Dim col As Integer
        For col = 0 To UBound(frmGlobal.lambdaArray, 1)
            For row = 0 To UBound(frmGlobal.lambdaArray, 2)
                frmGlobal.lambdaArray(col, row) = -1
                frmGlobal.lambdaArrayCounts(col, row) = 0
                frmGlobal.lambdaArrayTotal(col, row) = 0
            Next
        Next
        LoadData()
    End Sub
    Private Sub menuClearGradient_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        clearGradient()

    End Sub
    ''' <summary>
    ''' Red-block lambda correction: the multiplier is measured lambda over the target in
    ''' afrMultFactor(0); for example 0.90 measured against 0.85 gives about 1.059, raising the
    ''' cells by roughly 5.9 percent. A zero target or a negative result gives 1, meaning no change.
    ''' The multiplier is put into the main multiply field just long enough for the ordinary
    ''' multiply path to run on the red block, then the field's text is put back.
    ''' </summary>
    Private Sub menuAfrMultiply_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuAfrMultiply.Click
        Dim lambdaTarget As Single = frmGlobal.afrMultFactor(0)
        Dim lambdaCurrent As Single = frmGlobal.realTimeData.lambda1.cal
        Dim AFR As Single
        If (lambdaTarget = 0) Then
            AFR = 1
        Else
            AFR = lambdaCurrent / lambdaTarget
        End If
        If (AFR < 0) Then AFR = 1

        Dim myStore As String = frmMain.ToolStripMultDivideText.Text

        frmMain.ToolStripMultDivideText.Text = AFR
        frmGlobal.smartAddFlag = True
        frmMain.AddMultiply(3)
        forceCursorUpdateFlag = True
        frmMain.ToolStripMultDivideText.Text = myStore
    End Sub
    ''' <summary>
    ''' Per-cell lambda correction on the selection: each cell with collected lambda above 0 and
    ''' state OK is multiplied by its own measured lambda over afrMultFactor(0), then locked so
    ''' repeating the command leaves it alone. Only the fuel table, the one that shows this menu,
    ''' sends the result to the unit.
    ''' </summary>
    Private Sub menuAfrMultiply1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuAfrMultiply1.Click
        Dim lambda As Single
        Dim col As Integer
        Dim row As Integer
        Dim value As Single
        Dim saveFlag As Boolean
        If Not (FindMaxMinSelectedRegion()) Then Exit Sub
        undoSave()
        For row = selectedRowMin To selectedRowMax
            For col = selectedColMin To selectedColMax
                If (frmGlobal.lambdaArray(col, row) > 0) Then
                    lambda = frmGlobal.lambdaArray(col, row) / frmGlobal.afrMultFactor(0)
                    value = CSng(Grid.Item(col, row).Value * lambda)
                    If (factorArray(col, row) = FACTOR_ARRAY_OK) Then
                        AdjustArray(value, col, row)
                        factorArray(col, row) = FACTOR_ARRAY_LOCKED

                        ' The returned colour is discarded; the call refreshes the cell tooltip,
                        ' which now reports the lock.
                        getGridColor(col, row)
                    End If
                End If

            Next
        Next
        If (arrayIndex = FUEL_ARRAY_INDEX) Then
            saveFlag = frmEthernet.WriteFuelArray(selectedRowMin, selectedRowMax, selectedColMin, selectedColMax)
        End If
        Update3Dplots()
    End Sub
    ''' <summary>
    ''' Selection variant using the stored per-cell factor from lambdaArrayFactor, applied only
    ''' where lambda data exists, the desired lambda table holds a positive target for the cell and
    ''' the state is OK. A cell with no counted samples has its lambdaArray set to 0 so later runs
    ''' skip it; otherwise the cell is locked.
    ''' </summary>
    Private Sub menuAfrMultiply3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuAfrMultiply3.Click
        Dim lambda As Single
        Dim AFR As Single
        Dim col As Integer
        Dim row As Integer
        Dim value As Single
        Dim saveFlag As Boolean
        If Not (FindMaxMinSelectedRegion()) Then Exit Sub
        undoSave()
        For row = selectedRowMin To selectedRowMax
            For col = selectedColMin To selectedColMax
                If (frmGlobal.lambdaArray(col, row) > 0) Then
                    ' Reads the desired lambda table in frmGlobal whichever table this window
                    ' shows, so a cell is corrected only where a target exists for it.
                    lambda = frmGlobal.EcuUnitsToLambdaByte(frmGlobal.arrayData.desiredLambda.raw(col, row))
                    If (lambda > 0) Then
                        AFR = frmGlobal.lambdaArrayFactor(col, row)
                        value = CSng(Grid.Item(col, row).Value * AFR)
                        If (factorArray(col, row) = FACTOR_ARRAY_OK) Then
                            AdjustArray(value, col, row)
                            If (frmGlobal.lambdaArrayCounts(col, row) = 0) Then
                                frmGlobal.lambdaArray(col, row) = 0
                            Else
                                factorArray(col, row) = FACTOR_ARRAY_LOCKED
                            End If

                            getGridColor(col, row)
                        End If
                    End If
                End If

            Next
        Next
        If (arrayIndex = FUEL_ARRAY_INDEX) Then
            saveFlag = frmEthernet.WriteFuelArray(selectedRowMin, selectedRowMax, selectedColMin, selectedColMax)
        End If
        Update3Dplots()
    End Sub
    ''' <summary>
    ''' Same correction as menuAfrMultiply3, but on the red block taken from cursorCurrent instead
    ''' of the selection; the shared selection bounds are overwritten with that block, and the undo
    ''' snapshot is taken before any cell is checked.
    ''' </summary>
    Private Sub menuAfrMultiply2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuAfrMultiply2.Click
        Dim lambda As Single
        Dim AFR As Single
        Dim col As Integer
        Dim row As Integer
        Dim value As Single
        Dim saveFlag As Boolean
        If True Then
            undoSave()
            selectedRowMin = cursorCurrent.loadIndexLow
            selectedRowMax = cursorCurrent.loadIndexHigh
            selectedColMin = cursorCurrent.rpmIndexLow
            selectedColMax = cursorCurrent.rpmIndexHigh
            For row = selectedRowMin To selectedRowMax
                For col = selectedColMin To selectedColMax
                    If (frmGlobal.lambdaArray(col, row) > 0) Then
                        lambda = frmGlobal.EcuUnitsToLambdaByte(frmGlobal.arrayData.desiredLambda.raw(col, row))
                        If (lambda > 0) Then
                            AFR = frmGlobal.lambdaArrayFactor(col, row)
                            value = CSng(Grid.Item(col, row).Value * AFR)
                            If (factorArray(col, row) = FACTOR_ARRAY_OK) Then
                                AdjustArray(value, col, row)
                                If (frmGlobal.lambdaArrayCounts(col, row) = 0) Then
                                    frmGlobal.lambdaArray(col, row) = 0
                                Else
                                    factorArray(col, row) = FACTOR_ARRAY_LOCKED
                                End If

                                getGridColor(col, row)
                            End If
                        End If
                    End If

                Next
            Next
            If (arrayIndex = FUEL_ARRAY_INDEX) Then
                saveFlag = frmEthernet.WriteFuelArray(selectedRowMin, selectedRowMax, selectedColMin, selectedColMax)
            End If
            Update3Dplots()
            forceCursorUpdateFlag = True
        End If
    End Sub
    ''' <summary>
    ''' Forgets every traced cell, recolouring only those cells, then repaints the red block, which
    ''' the recolouring may have covered.
    ''' </summary>
    Private Sub clearTracer()
        Dim col As Integer
        Dim row As Integer
        Dim currentColor As Color
        For col = 0 To UBound(tracerArray, 1)
            For row = 0 To UBound(tracerArray, 2)
                If (tracerArray(col, row)) Then
                    tracerArray(col, row) = False
                    currentColor = getGridColor(col, row)
                    Grid.Item(col, row).Style.BackColor = currentColor
                End If
            Next
        Next
        HighlightGrid(cursorCurrent, False)

    End Sub
    ''' <summary>
    ''' Clears both the visited-cell trail and the collected lambda data.
    ''' </summary>
    Private Sub tracerClearButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tracerClearButton.Click
        clearTracer()
        clearGradient()
    End Sub
    Private Sub tracerSetupButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tracerSetupButton.Click
        setupTracer()
    End Sub
    ''' <summary>
    ''' Resets every correction state to OK, lets the tracer dialog edit this table's settings
    ''' modally and takes all of them back, saves the tracer colour in frmGlobal for this table, and
    ''' rebuilds the colour stops. For a DRIVE_2_TUNE tracer, cells with fewer samples than
    ''' numAverages are marked too low so the correction commands skip them. Turning the tracer off
    ''' clears the trail and the collected data.
    ''' </summary>
    Private Sub setupTracer()
        Dim count As Integer
        Dim col As Integer
        Dim row As Integer
        For col = 0 To UBound(factorArray, 1)
            For row = 0 To UBound(factorArray, 2)
                factorArray(col, row) = FACTOR_ARRAY_OK
            Next
        Next
        myFrmTracer.myGradient = gridGradient
        myFrmTracer.myGradientColor = gridGradientColor
        myFrmTracer.ShowDialog(Me)

        gridGradient = myFrmTracer.myGradient
        Select Case arrayIndex
            Case FUEL_ARRAY_INDEX
                frmGlobal.FuelTracerColor = gridGradient.tracerColor
            Case IGNITION_ARRAY_INDEX
                frmGlobal.IgnitionTracerColor = gridGradient.tracerColor
            Case DESIRED_LAMBDA_INDEX
                frmGlobal.DesiredLambdaTracerColor = gridGradient.tracerColor
        End Select
        initGridColor()
        ' The too-low marks are set after the reset above, so they reflect the sample counts at
        ' the moment the dialog closes.
        If (gridGradient.tracerEnable And (gridGradient.tracerType = frmGlobal.TRACER_TYPE_DRIVE_2_TUNE)) Then
            For col = 0 To UBound(frmGlobal.lambdaArrayCounts, 2)
                For row = 0 To UBound(frmGlobal.lambdaArrayCounts, 1)
                    If (frmGlobal.lambdaArrayCounts(row, col) < gridGradient.numAverages) Then
                        factorArray(row, col) = FACTOR_ARRAY_AVERAGE_TOO_LOW
                    End If
                Next
            Next
        End If
        LoadData()
        If Not (gridGradient.tracerEnable) Then
            clearTracer()
            clearGradient()
        End If
    End Sub
  
    ''' <summary>
    ''' The hidden Ctrl+R item calls frmMain.reBootEcu.
    ''' </summary>
    Private Sub ToolStripMenuItem9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem9.Click
        frmMain.reBootEcu()

    End Sub
End Class
