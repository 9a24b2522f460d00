' Edits a PWM table held in engineData.pwm(myIndex) through a main value grid (grid), an x-axis
' grid (xGrid), a y-axis grid (yGrid) and two myGrid views. Focus handlers record the active grid
' in gridWithFocus and clear the other grids' selections, and Smooth, SmoothR and SmoothC dispatch
' on that code. Begin-edit handlers store the selection's bounding rectangle in the shared
' selectedRow/ColMin/Max fields. End-edit handlers then write the typed value to every cell in
' that rectangle through adjustPwmArray or adjustPwmXYArray and call WritePwm(myIndex). Smoothing
' replaces a range with a straight line between its end cells, and setupDefaultAxis seeds an axis
' with evenly spaced defaults for a sensor type.
Partial Public Class frmPwm
    Inherits System.Windows.Forms.Form
#Region "Variable Declarations"
#End Region

#Region "Form Initialization and other events"

    ''' <summary>
    ''' Builds eight breakpoints (indices 0 to 7) for the sensor type and stores them in the x or y
    ''' axis of the current table. It does this only while doNotChangeDefaultFlag is True, and it
    ''' clears the flag on every call, so a second call changes nothing unless the flag is set
    ''' again. tmp has nine slots, but index 8 is never filled.
    ''' </summary>
    Private Sub setupDefaultAxis(ByVal myType As Byte, ByVal myAxis As Byte)
        Dim tmp(8) As Short
        Dim gridColCount As Byte

        gridColCount = 7
        If doNotChangeDefaultFlag Then
            For i As Integer = 0 To gridColCount
                Select Case myType
                    Case PWM_TYPE_RPM
                        tmp(i) = 1000 * i
                    Case PWM_TYPE_TPS
                        ' For example, with gridColCount 7, i = 1 gives 100 / 7 ≈ 14.29 percent
                        ' and i = 7 gives exactly 100 percent.
                        tmp(i) = PercentToEcuUnits(100 / gridColCount * i)
                    Case PWM_TYPE_MAP
                        ' Need to check if system is in baro or Metric
                        If (engineData.systemPressureType = 0) Then
                            ' The top breakpoint is one standard atmosphere in either unit set:
                            ' 14.7 when systemPressureType is 0, otherwise 101.
                            tmp(i) = PressureToEcuUnits(14.7 / gridColCount * i)
                        Else
                            tmp(i) = PressureToEcuUnits(101 / gridColCount * i)
                        End If
                    Case PWM_TYPE_BAROMETER
                        ' Need to check if system is in baro or Metric
                        If (engineData.systemPressureType = 0) Then
                            tmp(i) = PressureToEcuUnits(14.7 / gridColCount * i)
                        Else
                            tmp(i) = PressureToEcuUnits(101 / gridColCount * i)
                        End If
                    Case PWM_TYPE_AIR_TEMP, PWM_TYPE_WATER_TEMP, PWM_TYPE_USER_1_TEMP, PWM_TYPE_USER_2_TEMP
                        ' Need to check if system is in C or F
                        If (engineData.systemTempType = 1) Then
                            ' Celcius
                            tmp(i) = TemperatureToEcuUnits(i * 20)
                        Else
                            ' Non-Celsius axis runs from -40 up to -40 + 7 * 30 = 170 in steps of
                            ' 30. The Celsius axis above runs from 0 to 140 in steps of 20.
                            tmp(i) = TemperatureToEcuUnits(-40 + i * 30)
                        End If
                    Case PWM_TYPE_ANALOG_1 To PWM_TYPE_ANALOG_7
                        ' Spreads 0 to 5 volts across the axis. For example, i = 7 gives 7 / 7 * 5
                        ' = 5 and i = 1 gives about 0.714.
                        tmp(i) = VoltsToEcuUnits(i / gridColCount * 5, 5)
                    Case PWM_TYPE_ANALOG_8
                        tmp(i) = VoltsToEcuUnits(i / gridColCount * 22, 22)
                    Case PWM_TYPE_BATTERY_VOLT
                        ' Battery, IAC and default values are stored as raw numbers with no unit
                        ' conversion. For battery, that gives 800, 900, ... 1500.
                        tmp(i) = 800 + 100 * i
                    Case PWM_TYPE_IAC
                        tmp(i) = 10 * i
                    Case Else
                        tmp(i) = i * 10
                End Select
            Next
            ' The x axis is stored reversed, so xArray(0) = tmp(7) and xArray(7) = tmp(0). The x
            ' axis therefore descends from its first row, while the y axis ascends from its first
            ' column.
            For i = 0 To gridColCount
                If myAxis = 0 Then
                    engineData.pwm(myIndex).xArray(i) = tmp(gridColCount - i)
                Else
                    engineData.pwm(myIndex).yArray(i) = tmp(i)
                End If
            Next
        End If

        doNotChangeDefaultFlag = False
    End Sub
    ''' <summary>
    ''' gridWithFocus codes are 1 for the main grid, 2 for xGrid, 3 for yGrid, and 4 or 5 for
    ''' myGrid(0) or myGrid(1). Code 0 makes every smoothing routine show "No grid" instead of
    ''' acting.
    ''' </summary>
    Private Sub gridGotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        xGrid.ClearSelection()
        yGrid.ClearSelection()
        myGrid(0).ClearSelection()
        myGrid(1).ClearSelection()
        gridWithFocus = 1
    End Sub
    Private Sub xgridGotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        grid.ClearSelection()
        yGrid.ClearSelection()
        myGrid(0).ClearSelection()
        myGrid(1).ClearSelection()
        gridWithFocus = 2
    End Sub
    Private Sub ygridGotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        xGrid.ClearSelection()
        grid.ClearSelection()
        myGrid(0).ClearSelection()
        myGrid(1).ClearSelection()
        gridWithFocus = 3
    End Sub
    ''' <summary>
    ''' Clears every selection but leaves gridWithFocus as it was, so a later Smooth call still
    ''' targets the last focused grid.
    ''' </summary>
    Private Sub ctrlFrameVisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        xGrid.ClearSelection()
        grid.ClearSelection()
        myGrid(0).ClearSelection()
        myGrid(1).ClearSelection()
        yGrid.ClearSelection()
    End Sub
    ''' <summary>
    ''' The sender's Tag picks which myGrid has focus. Tag 0 gives code 4, and any other tag is
    ''' treated as the second grid and gives code 5.
    ''' </summary>
    Private Sub myGridGotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim index As Integer
        Dim tmp As MyOtherDataGridView
        tmp = DirectCast(sender, MyOtherDataGridView)
        index = tmp.Tag
        xGrid.ClearSelection()
        yGrid.ClearSelection()
        grid.ClearSelection()
        If index = 0 Then
            myGrid(1).ClearSelection()
            gridWithFocus = 4
        Else
            myGrid(0).ClearSelection()
            gridWithFocus = 5
        End If
    End Sub
    ''' <summary>
    ''' The selection rectangle must be captured here, before the edit commits, because
    ''' Grid_CellEndEdit fills exactly the rectangle stored now.
    ''' </summary>
    Private Sub Grid_CellBeginEdit(ByVal sender As Object, ByVal e As DataGridViewCellCancelEventArgs) Handles grid.CellBeginEdit
        grid.Item(e.ColumnIndex, e.RowIndex).Style.BackColor = System.Drawing.Color.White
        FindMaxMinSelectedRegion()
    End Sub
    Private Sub Grid_CellEndEdit(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles grid.CellEndEdit
        Dim myColor As Color
        Dim value As Single
        Dim ok As Boolean
        Dim myRow As Integer
        Dim myCol As Integer
        Dim result As Single

        ' Restores the cell's normal background after the white editing color: gridColor for an
        ' enabled table, DISABLE_COLOR otherwise.
        If engineData.pwm(myIndex).enable > 0 Then
            myColor = gridColor
        Else
            myColor = DISABLE_COLOR
        End If
        grid.Item(e.ColumnIndex, e.RowIndex).Style.BackColor = myColor

        ' When the edit ended with Escape, nothing is stored and no write is sent.
        If grid.myEscKeyPressedFlag = False Then
            Try
                value = CType(grid.Item(e.ColumnIndex, e.RowIndex).Value, System.Single)
            Catch
                ' Input that cannot convert to Single falls back to the stored value for the
                ' edited cell. The rectangle also shrinks to that one cell, so only the bad entry
                ' is rewritten and the rest of the selection is left alone.
                value = EcuUnitsToClosedLoopPwmByte(engineData.pwm(myIndex).array(e.ColumnIndex, e.RowIndex), False)
                selectedRowMin = e.RowIndex : selectedRowMax = e.RowIndex : selectedColMin = e.ColumnIndex : selectedColMax = e.ColumnIndex
            End Try

            ' Change all values in between to match this value. routine adjustPwmArray will also change
            ' the value stored. This is a smoothing function.
            For myRow = selectedRowMin To selectedRowMax
                For myCol = selectedColMin To selectedColMax
                    ' Every cell in the rectangle gets the same typed value. For example, typing
                    ' 40 with rows 1–2 and columns 3–5 selected sets six cells. The table is sent
                    ' once, after the loop.
                    result = adjustPwmArray(value, myCol, myRow)
                    grid.Item(myCol, myRow).Value = decodeCtrlData(result, False)
                Next
            Next
            ok = WritePwm(myIndex)
        End If

    End Sub
    ''' <summary>
    ''' Converts a display value to the stored byte with ClosedLoopPwmToEcuUnitsByte and writes it
    ''' into the table. It then shows the byte decoded back, so the grid displays the quantized
    ''' value rather than the raw typed number. Smoothing and editing both store cells only through
    ''' this routine.
    ''' </summary>
    Private Function adjustPwmArray(ByVal value As Single, ByVal col As Integer, ByVal row As Integer) As Byte
        Dim result As Byte

        result = ClosedLoopPwmToEcuUnitsByte(value, False)
        engineData.pwm(myIndex).array(col, row) = result

        grid.Item(col, row).Value = decodeCtrlData(result, False)

        If (row = 0) And (col = 0) Then
        End If

        Return result
    End Function
    ''' <summary>
    ''' Computes the bounding box of all selected cells, so a scattered selection is treated as the
    ''' full rectangle around it. For example, cells at row 1, column 2 and row 3, column 5 give
    ''' rows 1–3 and columns 2–5. With nothing selected, the fields keep their previous values.
    ''' </summary>
    Private Sub FindMaxMinSelectedRegion()
        Dim cellCount As Integer
        Dim Row As Integer
        Dim col As Integer

        cellCount = grid.GetCellCount(DataGridViewElementStates.Selected)
        If cellCount <> 0 Then
            selectedRowMax = grid.SelectedCells(0).RowIndex
            selectedRowMin = grid.SelectedCells(0).RowIndex
            selectedColMax = grid.SelectedCells(0).ColumnIndex
            selectedColMin = grid.SelectedCells(0).ColumnIndex
            If cellCount >= 2 Then
                For i As Integer = 1 To cellCount - 1
                    Row = grid.SelectedCells(i).RowIndex
                    col = grid.SelectedCells(i).ColumnIndex
                    If selectedRowMax < Row Then selectedRowMax = Row
                    If selectedRowMin > Row Then selectedRowMin = Row
                    If selectedColMax < col Then selectedColMax = col
                    If selectedColMin > col Then selectedColMin = col
                Next
            End If
        End If
    End Sub
    ''' <summary>
    ''' Only the row bounds are updated, because xGrid is a single column. The column fields keep
    ''' whatever earlier code left in them.
    ''' </summary>
    Private Sub FindMaxMinSelectedRegionX()
        Dim cellCount As Integer
        Dim Row As Integer

        cellCount = xGrid.GetCellCount(DataGridViewElementStates.Selected)
        If cellCount <> 0 Then
            selectedRowMax = xGrid.SelectedCells(0).RowIndex
            selectedRowMin = xGrid.SelectedCells(0).RowIndex
            If cellCount >= 2 Then
                For i As Integer = 1 To cellCount - 1
                    Row = xGrid.SelectedCells(i).RowIndex
                    If selectedRowMax < Row Then selectedRowMax = Row
                    If selectedRowMin > Row Then selectedRowMin = Row
                Next
            End If
        End If
    End Sub
    ''' <summary>
    ''' Only the column bounds are updated, because yGrid is a single row.
    ''' </summary>
    Private Sub FindMaxMinSelectedRegionY()
        Dim cellCount As Integer
        Dim col As Integer

        cellCount = yGrid.GetCellCount(DataGridViewElementStates.Selected)
        If cellCount <> 0 Then
            selectedColMax = yGrid.SelectedCells(0).ColumnIndex
            selectedColMin = yGrid.SelectedCells(0).ColumnIndex
            If cellCount >= 2 Then
                For i As Integer = 1 To cellCount - 1
                    col = yGrid.SelectedCells(i).ColumnIndex
                    If selectedColMax < col Then selectedColMax = col
                    If selectedColMin > col Then selectedColMin = col
                Next
            End If
        End If
    End Sub
    ''' <summary>
    ''' On the main grid, a single row or single column is interpolated directly. A larger block
    ''' first gets its top and bottom rows interpolated, then each column interpolated between those
    ''' new end values, so the four corner cells anchor the whole surface. The myGrid cases do not
    ''' call WritePwm or UpdateText.
    ''' </summary>
    Public Sub Smooth()
        Dim ok As Boolean

        Select Case gridWithFocus
            Case 0
                MsgBox("No grid")
            Case 1
                FindMaxMinSelectedRegion()
                If selectedRowMax = selectedRowMin Then
                    SmoothRow(selectedRowMax, selectedColMin, selectedColMax)
                ElseIf selectedColMax = selectedColMin Then
                    SmoothCol(selectedColMax, selectedRowMin, selectedRowMax)
                Else
                    SmoothRow(selectedRowMin, selectedColMin, selectedColMax)
                    SmoothRow(selectedRowMax, selectedColMin, selectedColMax)
                    ' Columns are smoothed only when an interior row exists. With exactly two
                    ' rows, both rows have already been smoothed and there is nothing between
                    ' them.
                    If selectedRowMin + 1 < selectedRowMax Then
                        For col As Integer = selectedColMin To selectedColMax
                            SmoothCol(col, selectedRowMin, selectedRowMax)
                        Next
                    End If
                End If
                ok = WritePwm(myIndex)
                UpdateText()
            Case 2
                FindMaxMinSelectedRegionX()
                SmoothX(selectedRowMin, selectedRowMax)
                ok = WritePwm(myIndex)
                UpdateText()
            Case 3
                FindMaxMinSelectedRegionY()
                SmoothY(selectedColMin, selectedColMax)
                ok = WritePwm(myIndex)
                UpdateText()
            Case 4
                FindMaxMinSelectedRegionMyGrid(0)
                SmoothGrid(selectedColMin, selectedColMax, 0)
            Case 5
                FindMaxMinSelectedRegionMyGrid(1)
                SmoothGrid(selectedColMin, selectedColMax, 1)
            Case Else
                MsgBox("Unknown ")
        End Select
    End Sub
    ''' <summary>
    ''' Interpolates each selected row independently across the column range. The axis cases behave
    ''' as in Smooth, and the myGrid codes 4 and 5 do nothing.
    ''' </summary>
    Public Sub SmoothR()
        Dim ok As Boolean

        Select Case gridWithFocus
            Case 0
                MsgBox("No grid")
            Case 1
                FindMaxMinSelectedRegion()
                For row As Integer = selectedRowMin To selectedRowMax
                    SmoothRow(row, selectedColMin, selectedColMax)
                Next
                ok = WritePwm(myIndex)
                UpdateText()
            Case 2
                FindMaxMinSelectedRegionX()
                SmoothX(selectedRowMin, selectedRowMax)
                ok = WritePwm(myIndex)
                UpdateText()
            Case 3
                FindMaxMinSelectedRegionY()
                SmoothY(selectedColMin, selectedColMax)
                ok = WritePwm(myIndex)
                UpdateText()
            Case 4
            Case 5
            Case Else
                MsgBox("Unknown ")
        End Select
    End Sub
    ''' <summary>
    ''' Interpolates each selected column independently down the row range. The axis and myGrid
    ''' cases match Smooth.
    ''' </summary>
    Public Sub SmoothC()
        Dim ok As Boolean

        Select Case gridWithFocus
            Case 0
                MsgBox("No grid")
            Case 1
                FindMaxMinSelectedRegion()
                For col As Integer = selectedColMin To selectedColMax
                    SmoothCol(col, selectedRowMin, selectedRowMax)
                Next
                ok = WritePwm(myIndex)
                UpdateText()
            Case 2
                FindMaxMinSelectedRegionX()
                SmoothX(selectedRowMin, selectedRowMax)
                ok = WritePwm(myIndex)
                UpdateText()
            Case 3
                FindMaxMinSelectedRegionY()
                SmoothY(selectedColMin, selectedColMax)
                ok = WritePwm(myIndex)
                UpdateText()
            Case 4
                FindMaxMinSelectedRegionMyGrid(0)
                SmoothGrid(selectedColMin, selectedColMax, 0)
            Case 5
                FindMaxMinSelectedRegionMyGrid(1)
                SmoothGrid(selectedColMin, selectedColMax, 1)
            Case Else
                MsgBox("Unknown ")
        End Select
    End Sub
    ''' <summary>
    ''' Reads the displayed end values and fills the rows between them with a straight line. For
    ''' example, rows 2 to 5 holding 10 and 40 give slope 30 / 3 = 10, so the rows get 10, 20, 30
    ''' and 40. Each value is re-quantized by adjustPwmArray, and a single-row range is skipped.
    ''' </summary>
    Private Sub SmoothCol(ByVal col As Integer, ByVal rowMin As Integer, ByVal rowMax As Integer)
        Dim start As Single
        Dim ending As Single
        Dim slope As Single
        Dim value As Single
        Dim delta As Integer

        delta = rowMax - rowMin
        If delta <> 0 Then
            ending = CSng(grid.Item(col, rowMax).Value)
            start = CSng(grid.Item(col, rowMin).Value)
            slope = (ending - start) / delta
            For row As Integer = rowMin To rowMax
                value = start + slope * (row - rowMin)
                adjustPwmArray(value, col, row)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Same straight-line fill as SmoothCol, but along a row. For example, columns 0 to 4 holding 0
    ''' and 100 give 0, 25, 50, 75 and 100.
    ''' </summary>
    Private Sub SmoothRow(ByVal row As Integer, ByVal colMin As Integer, ByVal colMax As Integer)
        Dim start As Single
        Dim ending As Single
        Dim slope As Single
        Dim value As Single
        Dim delta As Integer

        delta = colMax - colMin
        If delta <> 0 Then
            ending = CSng(grid.Item(colMax, row).Value)
            start = CSng(grid.Item(colMin, row).Value)
            slope = (ending - start) / delta
            For col As Integer = colMin To colMax
                value = start + slope * (col - colMin)
                adjustPwmArray(value, col, row)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Interpolates axis values in column 0 of xGrid across the row range. It stores them through
    ''' adjustPwmXYArray, with True selecting the x axis as in the x edit handler.
    ''' </summary>
    Private Sub SmoothX(ByVal rowMin As Integer, ByVal rowMax As Integer)
        Dim start As Single
        Dim ending As Single
        Dim slope As Single
        Dim value As Single
        Dim delta As Integer

        delta = rowMax - rowMin
        If delta <> 0 Then
            ending = CSng(xGrid.Item(0, rowMax).Value)
            start = CSng(xGrid.Item(0, rowMin).Value)
            slope = (ending - start) / delta
            For row As Integer = rowMin To rowMax
                value = start + slope * (row - rowMin)
                adjustPwmXYArray(value, row, True, True)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Interpolates row 0 of yGrid across the column range, storing through adjustPwmXYArray with
    ''' False for the y axis.
    ''' </summary>
    Private Sub SmoothY(ByVal colMin As Integer, ByVal colMax As Integer)
        Dim start As Single
        Dim ending As Single
        Dim slope As Single
        Dim value As Single
        Dim delta As Integer

        delta = colMax - colMin
        If delta <> 0 Then
            ending = CSng(yGrid.Item(colMax, 0).Value)
            start = CSng(yGrid.Item(colMin, 0).Value)
            slope = (ending - start) / delta
            For col As Integer = colMin To colMax
                value = start + slope * (col - colMin)
                adjustPwmXYArray(value, col, False, True)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Captures the selected row range before the edit commits, for use by xGrid_CellEndEdit.
    ''' </summary>
    Private Sub xGrid_CellBeginEdit(ByVal sender As Object, ByVal e As DataGridViewCellCancelEventArgs) Handles xGrid.CellBeginEdit
        xGrid.Item(e.ColumnIndex, e.RowIndex).Style.BackColor = System.Drawing.Color.White
        FindMaxMinSelectedRegionX()
    End Sub
    Private Sub xGrid_CellEndEdit(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles xGrid.CellEndEdit
        Dim myColor As Color
        Dim value As Single
        Dim dataType As Byte
        Dim ok As Boolean

        If engineData.pwm(myIndex).enable > 0 Then
            myColor = axisColor
        Else
            myColor = DISABLE_COLOR
        End If
        ' Only column 0 is recolored and read, because the x axis is one column of rows.
        xGrid.Item(0, e.RowIndex).Style.BackColor = myColor

        If xGrid.myEscKeyPressedFlag = False Then
            Try
                value = CType(xGrid.Item(0, e.RowIndex).Value, System.Single)
            Catch
                ' Unparseable input falls back to the stored axis value, decoded with the axis
                ' type, and limits the write to the edited row.
                value = CSng(decodeEcuData(engineData.pwm(myIndex).xArray(e.RowIndex), engineData.pwm(myIndex).xType))
                selectedRowMin = e.RowIndex : selectedRowMax = e.RowIndex
            End Try

            dataType = engineData.pwm(myIndex).xType
            ' Writes the same value to every selected axis row, then sends the table once.
            For myI As Integer = selectedRowMin To selectedRowMax
                adjustPwmXYArray(value, myI, True, False)
                xGrid.Item(0, myI).Value = decodeEcuData(engineData.pwm(myIndex).xArray(e.RowIndex), dataType)
            Next
            ok = WritePwm(myIndex)
        End If
    End Sub
    ''' <summary>
    ''' Captures the selected column range for yGrid_CellEndEdit.
    ''' </summary>
    Private Sub yGrid_CellBeginEdit(ByVal sender As Object, ByVal e As DataGridViewCellCancelEventArgs) Handles yGrid.CellBeginEdit
        yGrid.Item(e.ColumnIndex, e.RowIndex).Style.BackColor = System.Drawing.Color.White
        FindMaxMinSelectedRegionY()
    End Sub
    Private Sub yGrid_CellEndEdit(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles yGrid.CellEndEdit
        Dim myColor As Color
        Dim value As Single
        Dim dataType As Byte
        Dim ok As Boolean

        If engineData.pwm(myIndex).enable > 0 Then
            myColor = axisColor
        Else
            myColor = DISABLE_COLOR
        End If
        ' The y axis is a single row, so row 0 is always the one recolored and read.
        yGrid.Item(e.ColumnIndex, 0).Style.BackColor = myColor

        If yGrid.myEscKeyPressedFlag = False Then
            Try
                value = CType(yGrid.Item(e.ColumnIndex, 0).Value, Single)
            Catch
                ' Falls back to the stored y value and limits the write to the edited column when
                ' the input cannot convert.
                value = CSng(decodeEcuData(engineData.pwm(myIndex).yArray(e.ColumnIndex), engineData.pwm(myIndex).yType))
                selectedColMin = e.ColumnIndex : selectedColMax = e.ColumnIndex
            End Try

            dataType = engineData.pwm(myIndex).yType
            ' Applies the value to each selected column, refreshes its display, then writes the
            ' table once.
            For colI As Integer = selectedColMin To selectedColMax
                adjustPwmXYArray(value, colI, False, False)
                yGrid.Item(colI, 0).Value = decodeEcuData(engineData.pwm(myIndex).yArray(e.ColumnIndex), dataType)
            Next
            ok = WritePwm(myIndex)
        End If
    End Sub
#End Region

End Class
