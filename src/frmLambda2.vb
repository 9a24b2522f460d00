' A form for editing a four-point transport-delay table against a load axis, taken from
' frmGlobal.engineData, with every change sent on through frmEthernet.WriteLambda. setupFrame
' builds one grid for the delay values and one for the load breakpoints, then an auto-fill panel,
' and fills both grids from loadData. Cell edits flow from myGridBeginEdit, which records the
' selected column range, to myGridEndEdit, which applies the typed value across that range through
' adjustArray. Smooth and the auto-fill button also write through adjustArray. The range fields,
' gridWithFocus and engineData are the state these paths share.
Option Explicit On
Public Class frmLambda2
    '----------------------------------------------------------------------------------------
    ' Transport Delay from Transport Delay menu
    '----------------------------------------------------------------------------------------
    Dim setupFlag As Boolean = True
    ''' <summary>
    ''' Set from the Tag of whichever grid last got focus and read by Smooth to choose the grid to
    ''' smooth; GRID_NONE makes Smooth refuse.
    ''' </summary>
    Dim gridWithFocus As Byte
    '
    Const GRID_NONE As Integer = 255
    Const GRID_TRANSPORT As Integer = 0
    Const GRID_LOAD As Integer = 1

    ''' <summary>
    ''' Index 0 holds the transport-delay grid and index 1 the load grid, matching GRID_TRANSPORT
    ''' and GRID_LOAD. Each grid's Tag holds its index, so the shared handlers can find it again
    ''' from sender.
    ''' </summary>
    Dim myFrame(1) As MyFrameBox
    Dim myGrid(1) As simpleGrid
    Dim resistanceSave(2) As UShort
    '
    Dim axisForeColor As Drawing.Color
    Dim axisBackColor As Drawing.Color
    Dim gridForeColor As Drawing.Color
    Dim gridBackColor As Drawing.Color
    '
    Dim selectedColMax As Integer
    Dim selectedColMin As Integer
    '
    Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        axisBackColor = Drawing.Color.SkyBlue
        axisForeColor = Drawing.Color.Black
        gridBackColor = Drawing.Color.Aquamarine
        gridForeColor = Drawing.Color.Black

    End Sub
    ''' <summary>
    ''' Builds both frame/grid pairs, titles the load frame by load type, styles the cells, and adds
    ''' the auto-fill panel. It then loads the data and only after that clears setupFlag and lays
    ''' the form out.
    ''' </summary>
    Private Sub setupFrame()
        Dim GridBackColor2, GridForeColor2 As Drawing.Color
        Dim loadString As String
        '
        Me.ClientSize = New Drawing.Point(250, 250)
        '
        ' Setup frames and grids
        '
        For x = 0 To UBound(myFrame)
            myFrame(x) = New MyFrameBox
            Me.Controls.Add(myFrame(x))
            myGrid(x) = New simpleGrid
            myFrame(x).Controls.Add(myGrid(x))
            With myGrid(x)
                .Tag = x
                AddHandler .GotFocus, AddressOf myGridGotFocus
                AddHandler .CellBeginEdit, AddressOf myGridBeginEdit
                AddHandler .CellEndEdit, AddressOf myGridEndEdit
            End With
        Next
        '
        ' Setup titles and formats
        '
        For j = 0 To 1
            With myGrid(j)
                .RowCount = 1
                ' Four columns match the four breakpoints that adjustArray's column 0..3 cases and
                ' the auto-fill loop assume.
                .ColumnCount = 4
                .Location = New Drawing.Point(10, 20)
            End With
        Next
        '
        myFrame(0).Text = "Transport Delay (rev)"
        Select Case frmGlobal.engineData.loadType
            Case frmGlobal.LOAD_TYPE_TPS
                loadString = "TPS (%)"
            Case frmGlobal.LOAD_TYPE_MAP
                If frmGlobal.engineData.systemPressureType = 0 Then
                    loadString = "MAP (psi)"
                Else
                    loadString = "MAP (kPa)"
                End If
            Case frmGlobal.LOAD_TYPE_MAF
                loadString = "MAF Load (g/rev)"
            Case Else
                loadString = "unknown"
        End Select
        myFrame(1).Text = loadString
        '
        '
        '
        For ii = 0 To 1
            ' The load grid (1) takes the axis colours and the delay grid (0) the table colours;
            ' myGridEndEdit restores the same pairing after an edit.
            If ii = 1 Then
                GridForeColor2 = axisForeColor
                GridBackColor2 = axisBackColor
            Else
                GridForeColor2 = gridForeColor
                GridBackColor2 = gridBackColor
            End If
            With myGrid(ii)
                .ScrollBars = ScrollBars.None
                .Visible = True
                For j = 0 To .ColumnCount - 1
                    .Columns(j).Width = 50
                    For k = 0 To (.RowCount - 1)
                        .Item(j, k).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                        .Item(j, k).Style.Format = "F2"
                        .Item(j, k).Style.BackColor = GridBackColor2
                        .Item(j, k).Style.ForeColor = GridForeColor2
                        .Item(j, k).Style.Font = New Font("Arial", frmGlobal.fontSize8)
                    Next k
                Next j
                ' With 50-pixel columns, four columns give a width of 50*4+4 = 204; moveForm then
                ' sizes each frame 30 wider and 35 taller than its grid.
                .Height = (.Rows(0).Height + 1) * .RowCount + 4
                .Width = (.Columns(0).Width) * .ColumnCount + 4
            End With
        Next
        '
        ' setup Autofill grid
        '
        setupAutoFill()
        '
        ' Initialize Data
        '
        loadData()
        setupFlag = False
        '
        moveForm()
    End Sub
    Private Sub moveForm()
        ' Stacks the delay frame, the load frame and the auto-fill frame vertically, each placed
        ' 10 pixels below the previous frame's Bottom.
        For x = 0 To UBound(myFrame)
            myFrame(x).Size = New Drawing.Point(myGrid(x).Width + 30, myGrid(x).Height + 35)
        Next
        '
        myFrame(0).Location = New Drawing.Point(10, 20)
        myFrame(1).Location = New Drawing.Point(10, myFrame(0).Bottom + 10)
        afFrame.Location = New Drawing.Point(10, myFrame(1).Bottom + 10)
        afFrame.Size = New Drawing.Point(200, 70)
    End Sub
    Private Sub myCancelButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Dispose()
    End Sub
    Private Sub frmSensor2_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Opens offset 100 pixels right of and below the frmLambda window.
        Me.Location = New Drawing.Point(frmLambda.Left + 100, frmLambda.Top + 100)
        setupFrame()
    End Sub
    Private Sub myGridGotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim mytag As Object = CType(sender, simpleGrid).Tag
        ' Clears the selection in the other grid, so FindMaxMinSelectedRegion and Smooth only ever
        ' see cells selected in one grid.
        updateSelectedGrid(CType(mytag, Byte))
        gridWithFocus = CType(mytag, Byte)
    End Sub
    Private Sub updateSelectedGrid(ByVal gridNumber As Byte)
        For i = 0 To UBound(myGrid)
            If gridNumber <> i Then
                myGrid(i).ClearSelection()
            End If
        Next
    End Sub
    Private Sub frmSensor2_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        If setupFlag = False Then moveForm()
    End Sub
    ''' <summary>
    ''' Loads both grids from engineData, one column per entry of lambdaTransportValue, and indexes
    ''' lambdaTransportLoad with the same column. Loads are converted from ECU units to the display
    ''' unit of the load type with one decimal; delays are shown as whole numbers.
    ''' </summary>
    Private Sub loadData()
        For j = 0 To UBound(frmGlobal.engineData.lambdaTransportValue)
            Select Case frmGlobal.engineData.loadType
                Case frmGlobal.LOAD_TYPE_TPS
                    myGrid(GRID_LOAD).Item(j, 0).Value = frmGlobal.EcuUnitsToPercent(frmGlobal.engineData.lambdaTransportLoad(j)).ToString("F1")
                Case frmGlobal.LOAD_TYPE_MAP
                    myGrid(GRID_LOAD).Item(j, 0).Value = frmGlobal.EcuUnitsToPressure(frmGlobal.engineData.lambdaTransportLoad(j)).ToString("F1")
                Case frmGlobal.LOAD_TYPE_MAF
                    myGrid(GRID_LOAD).Item(j, 0).Value = frmGlobal.EcuUnitsToGramsPerRev(frmGlobal.engineData.lambdaTransportLoad(j)).ToString("F1")
                Case Else
                    myGrid(GRID_LOAD).Item(j, 0).Value = ("load error")
            End Select
            '
            myGrid(GRID_TRANSPORT).Item(j, 0).Value = frmGlobal.engineData.lambdaTransportValue(j).ToString("F0")
        Next
    End Sub
    ''' <summary>
    ''' Whitens the cell under edit and captures the selected column range before editing, so
    ''' myGridEndEdit can apply one typed value to every selected column.
    ''' </summary>
    Private Sub myGridBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs)
        Dim mytag As Object = CType(sender, simpleGrid).Tag
        '
        myGrid(CType(mytag, Integer)).Item(e.ColumnIndex, e.RowIndex).Style.BackColor = Drawing.Color.White
        '
        FindMaxMinSelectedRegion(myGrid(CType(mytag, Integer)))
    End Sub
    ''' <summary>
    ''' Restores the cell colours, then reads the typed value. On success it applies that value to
    ''' every column from selectedColMin to selectedColMax, with the increasing-axis check turned
    ''' on. For example, typing 50 in the load grid with columns 1–2 selected sends 50 to
    ''' adjustArray twice, then writes to the ECU once.
    ''' </summary>
    Private Sub myGridEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)
        Dim newValue As Single
        Dim mytag As Object = CType(sender, simpleGrid).Tag
        Dim thisGrid As simpleGrid = myGrid(CType(mytag, Integer))
        Dim loadLevel As Byte
        Dim newLoad As Single
        '
        If mytag = GRID_LOAD Then
            thisGrid.Item(e.ColumnIndex, e.RowIndex).Style.BackColor = axisBackColor
            thisGrid.Item(e.ColumnIndex, e.RowIndex).Style.ForeColor = axisForeColor
        Else
            thisGrid.Item(e.ColumnIndex, e.RowIndex).Style.BackColor = gridBackColor
            thisGrid.Item(e.ColumnIndex, e.RowIndex).Style.ForeColor = gridForeColor
        End If
        Select Case mytag
            Case GRID_LOAD
                Try
                    newValue = CType(thisGrid.Item(e.ColumnIndex, e.RowIndex).Value, Single)
                Catch
                    loadLevel = frmGlobal.engineData.loadType
                    Select Case loadLevel
                        Case frmGlobal.LOAD_TYPE_TPS
                            newLoad = frmGlobal.EcuUnitsToPercent(frmGlobal.engineData.lambdaTransportLoad(e.ColumnIndex))
                            newValue = CType(newLoad.ToString("F1"), Single)
                        Case frmGlobal.LOAD_TYPE_MAP
                            newLoad = frmGlobal.EcuUnitsToPressure(frmGlobal.engineData.lambdaTransportLoad(e.ColumnIndex))
                            newValue = CType(newLoad.ToString("F1"), Single)
                        Case frmGlobal.LOAD_TYPE_MAF
                            newLoad = frmGlobal.EcuUnitsToGramsPerRev(frmGlobal.engineData.lambdaTransportLoad(e.ColumnIndex))
                            newValue = CType(newLoad.ToString("F1"), Single)
                    End Select
                    selectedColMin = e.ColumnIndex : selectedColMax = e.ColumnIndex
                End Try
            Case GRID_TRANSPORT
                Try
                    newValue = CType(thisGrid.Item(e.ColumnIndex, e.RowIndex).Value, Single)
                Catch
                    newValue = frmGlobal.engineData.lambdaTransportValue(e.ColumnIndex)
                    selectedColMin = e.ColumnIndex : selectedColMax = e.ColumnIndex
                End Try
            Case Else
                MsgBox("endEdit: unknown")
        End Select
        For i = selectedColMin To selectedColMax
            adjustArray(newValue, i, CInt(mytag), True)
        Next
        '
        ' write data to ECU
        '
        frmEthernet.WriteLambda()
    End Sub
    ''' <summary>
    ''' Stores one display-unit value into engineData at column col and writes it back to the grid.
    ''' index picks the table (GRID_LOAD or GRID_TRANSPORT). When checkForIncreasingFlag is True, a
    ''' load is accepted only if it lies strictly between the stored neighbours.
    ''' </summary>
    Private Sub adjustArray(ByVal newValue As Single, ByVal col As Integer, ByVal index As Integer, _
                        Optional ByVal checkForIncreasingFlag As Boolean = False)
        Dim newValue2 As Short
        Dim okFlag As Boolean
        Dim loadLevel As Byte
        Dim newLoad As Single
        '
        Select Case index
            Case GRID_LOAD
                loadLevel = frmGlobal.engineData.loadType
                If loadLevel = frmGlobal.LOAD_TYPE_TPS Then
                    newValue = frmGlobal.PercentToEcuUnits(newValue)
                ElseIf loadLevel = frmGlobal.LOAD_TYPE_MAP Then
                    newValue = frmGlobal.PressureToEcuUnits(newValue)
                ElseIf loadLevel = frmGlobal.LOAD_TYPE_MAF Then
                    newValue = frmGlobal.GramsPerRevToEcuUnits(newValue)
                End If
                ' Converting to Short rounds to the nearest whole ECU unit. For an unknown load
                ' type no unit conversion is applied first.
                newValue2 = CType(newValue, Short)

                ' The check compares against the neighbours in their stored state. With stored
                ' loads 10, 20, 30, 40, a value of 25 in column 1 passes (10 < 25 < 30), while 35
                ' fails. Column 0 checks only its right neighbour and column 3 only its left.
                If checkForIncreasingFlag Then
                    okFlag = False
                    Select Case col
                        Case 0
                            If newValue2 < frmGlobal.engineData.lambdaTransportLoad(col + 1) Then okFlag = True
                        Case 3
                            If newValue2 > frmGlobal.engineData.lambdaTransportLoad(col - 1) Then okFlag = True
                        Case Else
                            If newValue2 < frmGlobal.engineData.lambdaTransportLoad(col + 1) And _
                                newValue2 > frmGlobal.engineData.lambdaTransportLoad(col - 1) Then okFlag = True
                    End Select
                Else
                    okFlag = True
                End If

                '
                If okFlag Then
                    ' After storing, the value is converted back from ECU units, so the grid shows
                    ' the rounded stored value rather than the typed text.
                    frmGlobal.engineData.lambdaTransportLoad(col) = newValue2
                    loadLevel = frmGlobal.engineData.loadType
                    If loadLevel = frmGlobal.LOAD_TYPE_TPS Then
                        newLoad = frmGlobal.EcuUnitsToPercent(frmGlobal.engineData.lambdaTransportLoad(col))
                        myGrid(GRID_LOAD).Item(col, 0).Value = newLoad.ToString("F1")
                    ElseIf loadLevel = frmGlobal.LOAD_TYPE_MAP Then
                        newLoad = frmGlobal.EcuUnitsToPressure(frmGlobal.engineData.lambdaTransportLoad(col))
                        myGrid(GRID_LOAD).Item(col, 0).Value = newLoad.ToString("F1")
                    ElseIf loadLevel = frmGlobal.LOAD_TYPE_MAF Then
                        newLoad = frmGlobal.EcuUnitsToGramsPerRev(frmGlobal.engineData.lambdaTransportLoad(col))
                        myGrid(GRID_LOAD).Item(col, 0).Value = newLoad.ToString("F1")
                    End If
                Else
                    frmMain.myMsgBox("Voltage axis must be increasing", myMsgBoxType.Ok)
                    ' A rejected value triggers loadData, which redraws both grids from engineData
                    ' and discards any text typed into them.
                    loadData()
                End If
            Case GRID_TRANSPORT
                ' Delays are clamped to 0..255 before storing, so 300 is stored as 255 and -5 as
                ' 0.
                If newValue > 255 Then newValue = 255
                If newValue < 0 Then newValue = 0
                newValue2 = CType(newValue, Short)
                frmGlobal.engineData.lambdaTransportValue(col) = newValue2
                myGrid(index).Item(col, 0).Value = newValue2.ToString("F0")
            Case Else
                MsgBox("adjustArray: unknown")
        End Select
    End Sub
    ''' <summary>
    ''' Scans every selected cell for the lowest and highest column index. Selected columns 2, 0 and
    ''' 3 give min 0 and max 3. With nothing selected, the previous range is left unchanged.
    ''' </summary>
    Private Sub FindMaxMinSelectedRegion(ByVal tmpGrid As simpleGrid)
        Dim tmpCount As Integer
        Dim tmpValue As Integer
        '
        tmpCount = tmpGrid.GetCellCount(DataGridViewElementStates.Selected)
        If tmpCount <> 0 Then
            selectedColMax = tmpGrid.SelectedCells(0).ColumnIndex
            selectedColMin = tmpGrid.SelectedCells(0).ColumnIndex
            If tmpCount >= 2 Then
                For i = 1 To tmpCount - 1
                    tmpValue = tmpGrid.SelectedCells(i).ColumnIndex
                    If selectedColMax < tmpValue Then selectedColMax = tmpValue
                    If selectedColMin > tmpValue Then selectedColMin = tmpValue
                Next
            End If
        End If
    End Sub
    ''' <summary>
    ''' Interpolates linearly between the values shown in the end columns and rewrites every column
    ''' in between, ends included. For ends 10 and 40 over columns 0..3, the step is (40-10)/3 = 10,
    ''' giving 10, 20, 30 and 40. A single-column range does nothing. Values go through adjustArray
    ''' without the increasing check.
    ''' </summary>
    Private Sub SmoothRow(ByVal row As Integer, ByVal colMin As Integer, ByVal colMax As Integer, ByVal myGrid As simpleGrid)
        Dim valueToChange As Single
        Dim maxValue As Single
        Dim minValue As Single
        Dim deltaValue As Single
        Dim deltaLevel As Integer
        '
        deltaLevel = colMax - colMin
        If deltaLevel <> 0 Then
            maxValue = CType(myGrid.Item(colMax, row).Value, Single)
            minValue = CType(myGrid.Item(colMin, row).Value, Single)
            deltaValue = (maxValue - minValue) / deltaLevel
            '
            For i = colMin To colMax
                valueToChange = minValue + deltaValue * (i - colMin)
                adjustArray(valueToChange, i, gridWithFocus)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Smooths the selected range of the focused grid, then sends the table to the ECU and reloads
    ''' both grids from engineData.
    ''' </summary>
    Sub Smooth()
        '
        ' only do this if the grid has focus
        '
        Dim okFlag As Boolean = True
        '
        Select Case gridWithFocus
            Case GRID_NONE
                okFlag = False
                MsgBox("No grid")
            Case Else
                FindMaxMinSelectedRegion(myGrid(gridWithFocus))
                SmoothRow(0, selectedColMin, selectedColMax, myGrid(gridWithFocus))
        End Select
        If okFlag Then
            '
            ' write data to ECU
            '
            frmEthernet.WriteLambda()
            '
            loadData()
        End If
    End Sub

    Private Sub menuSmooth_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuSmooth.Click
        Smooth()
    End Sub

    ' setup auto fill
    Private afFrame As MyFrameBox
    Private afButton As System.Windows.Forms.Button
    Private afLabel(1) As System.Windows.Forms.Label
    Private afText(1) As MyTextBox
    '
    Private Sub setupAutoFill()
        Dim xLevel As String
        '
        afFrame = New MyFrameBox
        '
        Select Case frmGlobal.engineData.loadType
            Case frmGlobal.LOAD_TYPE_TPS
                xLevel = "(%)"
            Case frmGlobal.LOAD_TYPE_MAP
                If frmGlobal.engineData.systemPressureType = 0 Then
                    xLevel = "(psi)"
                Else
                    xLevel = "(kPa)"
                End If
            Case frmGlobal.LOAD_TYPE_MAF
                xLevel = "(g/rev)"
            Case Else
                xLevel = "unknown"
        End Select
        afFrame.Text = "Auto Fill " & xLevel
        Me.Controls.Add(afFrame)
        '
        afButton = New System.Windows.Forms.Button()
        afFrame.Controls.Add(afButton)
        afButton.AutoSize = True
        afButton.Font = New Font("Arial", frmGlobal.fontSize8)
        AddHandler afButton.Click, AddressOf afbuttonClick
        '
        For j = 0 To 1
            afText(j) = New MyTextBox
            afFrame.Controls.Add(afText(j))
            afText(j).Font = New Font("Arial", frmGlobal.fontSize8)
            afText(j).TextAlign = HorizontalAlignment.Center
            afText(j).myMaxValue = 20000
            afText(j).myMinValue = 0

            afLabel(j) = New System.Windows.Forms.Label()
            afFrame.Controls.Add(afLabel(j))
            afLabel(j).AutoSize = True
            afLabel(j).Font = New Font("Arial", frmGlobal.fontSize8)
        Next j
        afLabel(0).Text = "Max"
        afLabel(1).Text = "Min"
        '
        afButton.Text = "Go"
        afButton.Width = 40
        afText(0).Width = 50
        afText(1).Width = 50
        '
        afText(0).Text = "100"
        afText(1).Text = "0"
        '
        afLabel(0).Location = New Drawing.Point(10, 20)
        afLabel(1).Location = New Drawing.Point(10, 45)

        ' Subtracting LabelToTextBoxOffset raises each text box so it lines up with its label on
        ' the same row.
        afText(0).Location = New Drawing.Point(50, 20 - frmGlobal.LabelToTextBoxOffset)
        afText(1).Location = New Drawing.Point(50, 45 - frmGlobal.LabelToTextBoxOffset)
        afButton.Location = New Drawing.Point(110, 25)
    End Sub
    ''' <summary>
    ''' Spreads four evenly spaced loads over load columns 0..3 and sends them to the ECU without
    ''' the increasing check. maxValue comes from afText(1) and minValue from afText(0). With the
    ''' defaults, maxValue is 0 and minValue is 100, so the step is 100/3 ≈ 33.33 and the loads are
    ''' 0, 33.33, 66.67 and 100.
    ''' </summary>
    Private Sub afbuttonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim mytag As Object = CType(sender, System.Windows.Forms.Button).Tag
        Dim myTagByte As Integer = CType(mytag, Integer)
        Dim myDelta, [myBase], newValue As Single
        Dim maxValue As Single = Convert.ToSingle(afText(1).SingleValue)
        Dim minValue As Single = Convert.ToSingle(afText(0).SingleValue)
        If maxValue < minValue Then
            Dim divisor As Integer = 3
            myDelta = (minValue - maxValue) / divisor
            [myBase] = maxValue
            ' Running i from 0 to divisor yields divisor+1 = 4 points, one for each column of the
            ' load grid.
            For i As Integer = 0 To divisor
                newValue = [myBase] + myDelta * i
                adjustArray(newValue, i, GRID_LOAD)
            Next
            frmEthernet.WriteLambda()
        Else
            frmMain.myMsgBox("min must be less than max", myMsgBoxType.Ok)
        End If
    End Sub
End Class
