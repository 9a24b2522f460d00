''' <summary>
''' Shows and edits a MAF sensor calibration stored in frmGlobal.engineData. It uses two one-row,
''' 16-column grids: grid 0 holds grams per second, and grid 1 holds the axis, shown as volts or as
''' Hz depending on the sensor channel. Load builds the controls, fills both grids from the stored
''' arrays, and then enables layout on resize. A cell edit, a Smooth request or an Auto Fill goes
''' through adjustArray, which converts to ECU units, stores the value and redisplays the cell.
''' frmEthernet.WriteMaf then sends the arrays. The last grid to get focus and the selected column
''' range are shared state: they decide which grid Smooth works on and which columns one edit
''' writes.
''' </summary>
Public Class frmSensor2

    ''' <summary>
    ''' Stays True until setupFrame has created every control, so Resize cannot lay out a frame that
    ''' does not exist yet.
    ''' </summary>
    Private setupFlag As Boolean = True

    ' Keep track of which grid got focus last so right click works
    Dim gridWithFocus As Byte = GRID_NONE
    ''' <summary>
    ''' Each grid's Tag holds GRID_MAF or GRID_VOLT, and that value is used as the index into myGrid
    ''' and as the index argument of adjustArray; GRID_NONE means no grid has had focus yet.
    ''' </summary>
    Const GRID_NONE As Integer = 255
    Const GRID_MAF As Integer = 0
    Const GRID_VOLT As Integer = 1

    ''' <summary>
    ''' Index 0 holds grams per second and index 1 holds the axis; the frames and grids share these
    ''' indices.
    ''' </summary>
    Dim myFrame(1) As MyFrameBox            ' Create a border around each object.
    Dim myGrid(1) As simpleGrid             ' Objects to display
    Dim myButton As Button                  ' On screen button
    Dim resistanceSave(2) As UShort             ' Saved 

    Dim axisForeColor As Color                  ' Color of axis 
    Dim axisBackColor As Color                  ' Color of axis 
    Dim gridForeColor As Color                  ' Color of grid 
    Dim gridBackColor As Color                  ' Color of grid 

    ''' <summary>
    ''' Set by FindMaxMinSelectedRegion when an edit begins; myGridEndEdit writes the edited value
    ''' to every column from selectedColMin to selectedColMax.
    ''' </summary>
    Dim selectedColMax As Integer               ' Column of largest selected column
    Dim selectedColMin As Integer               ' Column of smallest selected column

    'Controls for autoFill
    Dim afFrame As MyFrameBox
    Dim afButton As Button
    Dim afLabel(1) As Label
    Dim afText(1) As MyTextBox

    ''' <summary>
    ''' True when the channel is digital (channel number at or above MAF_CHANNEL_DIGITAL_1). The
    ''' axis is then shown in Hz and stored as twice the Hz value; otherwise it is shown in volts.
    ''' </summary>
    Dim myChannelFlag As Boolean

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.

        axisBackColor = Color.SkyBlue
        axisForeColor = Color.Black
        gridBackColor = Color.Aquamarine
        gridForeColor = Color.Black

        If frmGlobal.engineData.mafSensorChannel >= frmGlobal.MAF_CHANNEL_DIGITAL_1 Then
            myChannelFlag = True
        Else
            myChannelFlag = False
        End If

    End Sub



    ''' <summary>
    ''' Creates the OK button, both frames and grids, and the auto-fill controls, then loads the
    ''' data and lays everything out; it runs once, from Load.
    ''' </summary>
    Private Sub setupFrame()
        Dim foreColor As Color
        Dim backColor As Color
        Dim i As Integer
        Dim x As Integer, y As Integer

        ' Resize main form
        Me.ClientSize = New Size(850, 250)

        ' Ok button
        myButton = New Button()
        Me.Controls.Add(myButton)
        myButton.Width = 75
        myButton.Text = "OK"
        ' Centres the button horizontally: (850 - 75) / 2 = 387.5, which CInt rounds to 388.
        myButton.Location = New Point(CInt((Me.ClientSize.Width - myButton.Width) / 2), _
                                              Me.ClientSize.Height - myButton.Height - 10)
        AddHandler myButton.Click, AddressOf Me.myDoneButtonClick

        ' Now do the frames and grids
        For i = 0 To UBound(myFrame) Step 1
            myFrame(i) = New MyFrameBox
            Me.Controls.Add(myFrame(i))
            myGrid(i) = New simpleGrid()
            myFrame(i).Controls.Add(myGrid(i))
            With myGrid(i)
                ' The handlers read Tag to find which grid raised the event, so Tag must equal the
                ' array index.
                .Tag = i
                AddHandler .GotFocus, AddressOf myGridGotFocus
                AddHandler .CellBeginEdit, AddressOf myGridBeginEdit
                AddHandler .CellEndEdit, AddressOf myGridEndEdit
            End With
        Next

        For i = 0 To 1 Step 1
            With myGrid(i)
                .RowCount = 1
                .ColumnCount = 16
                .Location = New Point(10, 20)
            End With
        Next

        ' Set frame labels
        myFrame(0).Text = "MAF g/sec"
        If myChannelFlag Then
            myFrame(1).Text = "Frequency (Hz)"
        Else
            myFrame(1).Text = "Voltage"
        End If


        ' Now set look of grids
        For i = 0 To 1 Step 1
            ' The axis grid uses the axis colours; myGridEndEdit restores these same colours after
            ' an edit turns a cell white.
            If (i = 1) Then
                foreColor = axisForeColor
                backColor = axisBackColor
            Else
                foreColor = gridForeColor
                backColor = gridBackColor
            End If

            With myGrid(i)
                .ScrollBars = ScrollBars.None
                .Visible = True
                For x = 0 To .ColumnCount - 1 Step 1
                    .Columns(x).Width = 50
                    For y = 0 To .RowCount - 1 Step 1
                        .Item(x, y).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                        .Item(x, y).Style.Format = "F2"
                        .Item(x, y).Style.BackColor = backColor
                        .Item(x, y).Style.ForeColor = foreColor
                        .Item(x, y).Style.Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)
                    Next
                Next

                ' Sizes each grid to fit its cells exactly, because scroll bars are off.
                .Height = ((.Rows(0).Height) + 1) * (.RowCount) + 4
                .Width = .Columns(0).Width * .ColumnCount + 4

            End With
        Next

        setupAutoFill()

        loadData()

        ' Clearing the flag before moveForm lets later Resize events reposition the frames.
        setupFlag = False
        moveForm()

    End Sub

    Private Sub moveForm()

        Dim i As Integer

        For i = 0 To UBound(myFrame) Step 1
            ' Each frame is sized from its grid, so the grids must already be sized, as setupFrame
            ' does.
            myFrame(i).Size = New Point(myGrid(i).Width + 30, myGrid(i).Height + 35)
        Next

        ' Stacks the MAF frame, the axis frame and the auto-fill frame vertically, with 10-pixel
        ' gaps.
        myFrame(0).Location = New Point(10, 20)
        myFrame(1).Location = New Point(10, myFrame(0).Bottom + 10)
        afFrame.Location = New Point(10, myFrame(1).Bottom + 10)
        afFrame.Size = New Point(200, 70)

    End Sub


    ' Done button clicked
    Private Sub myDoneButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.Close() : Me.Dispose()
    End Sub

    ' Cancel button clicked
    Private Sub myCancelButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.Close() : Me.Dispose()
    End Sub

    Private Sub frmSensor2_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        setupFrame()
    End Sub

    ' All of my grids call this when they get focus
    Private Sub myGridGotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Tag holds the grid index assigned in setupFrame.
        Dim whichGridNumber As Object = CType(sender, simpleGrid).Tag

        ' Keeps the selection in one grid only, so Smooth and the edit range never refer to cells
        ' in the other grid.
        updateSelectedGrid(whichGridNumber)

        ' Keep track of which grid got focus last so right click works
        gridWithFocus = CType(whichGridNumber, Byte)
    End Sub

    Private Sub updateSelectedGrid(ByVal gridNumber As Byte)
        Dim i As Integer

        For i = 0 To UBound(myGrid) Step 1
            If (gridNumber <> i) Then
                myGrid(i).ClearSelection()
            End If
        Next


    End Sub

    Private Sub frmSensor2_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        If setupFlag = False Then
            moveForm()
        End If
    End Sub

    ''' <summary>
    ''' Overwrites every cell of both grids from the stored arrays. Callers use it to discard
    ''' displayed values after a rejected or bulk change. It needs a grid column for each array
    ''' index.
    ''' </summary>
    Private Sub loadData()

        Dim i As Integer

        For i = 0 To UBound(frmGlobal.engineData.mafSensorVoltageCal) Step 1
            If myChannelFlag Then
                ' Digital axis values are stored doubled, so a stored 2469 shows as 1234.5.
                myGrid(1).Item(i, 0).Value = (frmGlobal.engineData.mafSensorVoltageCal(i) / 2).ToString("F1")
            Else
                myGrid(1).Item(i, 0).Value = frmGlobal.EcuUnitsToVolts(frmGlobal.engineData.mafSensorVoltageCal(i)).ToString("F2")
            End If
            myGrid(0).Item(i, 0).Value = frmGlobal.EcuUnitsToGramsPerSec(frmGlobal.engineData.mafSensorGramsPerSecCal(i)).ToString("F2")
        Next

    End Sub

    Private Sub myGridBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs)
        Dim gridName As Object = CType(sender, simpleGrid).Tag

        ' Marks the cell being edited; myGridEndEdit restores the grid's normal colours.
        myGrid(gridName).Item(e.ColumnIndex, e.RowIndex).Style.BackColor = Color.White

        ' Set these values
        FindMaxMinSelectedRegion(myGrid(gridName))
    End Sub

    ' Save value in grid to ECU
    Private Sub myGridEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)
        Dim editValue As Single

        Dim gridName As Object = CType(sender, simpleGrid).Tag
        Dim tmpGrid As simpleGrid = myGrid(gridName)
        Dim columnIndex As Integer



        If gridName = GRID_VOLT Then
            tmpGrid.Item(e.ColumnIndex, e.RowIndex).Style.BackColor = axisBackColor
            tmpGrid.Item(e.ColumnIndex, e.RowIndex).Style.ForeColor = axisForeColor
        Else
            tmpGrid.Item(e.ColumnIndex, e.RowIndex).Style.BackColor = gridBackColor
            tmpGrid.Item(e.ColumnIndex, e.RowIndex).Style.ForeColor = gridForeColor
        End If

        Select Case gridName

            Case GRID_VOLT
                Try
                    ' If the cell text cannot convert to Single, the Catch falls back to the
                    ' stored value and narrows the range to the edited column, so neighbouring
                    ' columns are not overwritten.
                    editValue = tmpGrid.Item(e.ColumnIndex, e.RowIndex).Value
                Catch
                    If myChannelFlag Then
                        editValue = frmGlobal.engineData.mafSensorVoltageCal(e.ColumnIndex) / 2
                    Else
                        editValue = frmGlobal.EcuUnitsToVolts(frmGlobal.engineData.mafSensorVoltageCal(e.ColumnIndex))
                    End If
                    selectedColMin = e.ColumnIndex : selectedColMax = e.ColumnIndex
                End Try

            Case GRID_MAF
                Try
                    editValue = tmpGrid.Item(e.ColumnIndex, e.RowIndex).Value
                Catch
                    editValue = frmGlobal.EcuUnitsToGramsPerSec(frmGlobal.engineData.mafSensorGramsPerSecCal(e.ColumnIndex))
                    selectedColMin = e.ColumnIndex : selectedColMax = e.ColumnIndex
                End Try

            Case Else
                MsgBox("endEdit: unknown")

        End Select

        ' Only the axis grid is checked for increasing order; adjustArray ignores the flag for the
        ' MAF grid.
        For columnIndex = selectedColMin To selectedColMax Step 1
            adjustArray(editValue, columnIndex, gridName, True)
        Next

        ' Write values to ECU
        frmEthernet.WriteMaf()

    End Sub


    ' Write mafsensorvoltage and mafsensorgramspersec array.
    Private Sub adjustArray(ByVal newValue As Single, ByVal col As Integer, ByVal index As Integer, Optional ByVal checkForIncreasingFlag As Boolean = False)
        ' Converts newValue for grid index 1 (axis) or 0 (g/s), stores it in the matching
        ' engineData array at col, and redisplays the cell from the stored value, so the cell
        ' shows the quantized result.
        Dim a As Short
        Dim savedFlag As Boolean


        Select Case index

            Case 1
                If myChannelFlag Then
                    ' Clamping to 16000 Hz keeps the doubled value at most 32000, which fits in a
                    ' Short.
                    If newValue > 16000 Then
                        newValue = 16000
                    End If
                    If newValue < 0 Then
                        newValue = 0
                    End If
                    ' Assigning to a Short rounds, so 1234.56 Hz gives 2469.12, stored as 2469 and
                    ' shown as 1234.5.
                    a = newValue * 2
                Else
                    a = VoltsToEcuUnits(newValue, 5)
                End If

                ' Each comparison uses the stored neighbour values, so when several columns are
                ' written in turn, each one is checked against neighbours that may already hold
                ' new values.
                If checkForIncreasingFlag Then
                    savedFlag = False

                    Select Case col
                        ' The first and last columns have one neighbour each; 15 is the last index
                        ' of the 16-column axis.
                        Case 0
                            If (a < engineData.mafSensorVoltageCal(col + 1)) Then
                                savedFlag = True
                            End If

                        Case 15
                            If (a > engineData.mafSensorVoltageCal(col - 1)) Then
                                savedFlag = True
                            End If
                        Case Else
                            ' Both strict comparisons must hold, so a value equal to a neighbour
                            ' is rejected.
                            If ((a < engineData.mafSensorVoltageCal(col + 1)) And _
                                (a > engineData.mafSensorVoltageCal(col - 1))) Then
                                savedFlag = True
                            End If
                    End Select
                Else
                    savedFlag = True
                End If

                If savedFlag Then
                    If myChannelFlag Then
                        engineData.mafSensorVoltageCal(col) = a
                        myGrid(index).Item(col, 0).Value = (a / 2).ToString("F1")
                    Else
                        engineData.mafSensorVoltageCal(col) = a
                        myGrid(index).Item(col, 0).Value = EcuUnitsToVolts(a).ToString("F2")
                    End If
                Else
                    ' On rejection, nothing is stored and loadData puts the stored values back
                    ' into the grid.
                    frmMain.myMsgBox("Voltage axis must be increasing", myMsgBoxType.Ok)
                    loadData()
                End If

            Case 0
                ' MAF values get no range or ordering check; they are only converted to ECU units.
                a = GramsPerSecToEcuUnits(newValue)
                engineData.mafSensorGramsPerSecCal(col) = a

                myGrid(index).Item(col, 0).Value = EcuUnitsToGramsPerSec(a).ToString("F2")

            Case Else
                MsgBox("adjustArray: unknown")
        End Select


    End Sub


    ' This function will find the max/min column locations within the selected grids.
    ' Vars selectedColMin, selectedColMax get set if anything is selected.
    Private Sub FindMaxMinSelectedRegion(ByVal tmpGrid As simpleGrid)
        Dim i As Integer
        Dim tmpColumnIndex As Integer
        Dim selCount As Integer

        ' Counts the selected cells; when none are selected, the previous min and max are kept.
        ' For selected columns 4, 7 and 5, the result is min 4 and max 7.
        selCount = tmpGrid.GetCellCount(DataGridViewElementStates.Selected)

        If selCount <> 0 Then
            selectedColMax = tmpGrid.SelectedCells(0).ColumnIndex
            selectedColMin = selectedColMax
            If selCount >= 2 Then
                For i = 1 To selCount - 1 Step 1
                    tmpColumnIndex = tmpGrid.SelectedCells(i).ColumnIndex
                    If selectedColMax < tmpColumnIndex Then
                        selectedColMax = tmpColumnIndex
                    End If
                    If selectedColMin > tmpColumnIndex Then
                        selectedColMin = tmpColumnIndex
                    End If
                Next
            End If
        End If

    End Sub

    ''' <summary>
    ''' Replaces the columns from colMin to colMax with a straight line between the two end cells'
    ''' displayed values. With 1.00 in column 2 and 3.00 in column 6: delta 4, slope 0.5, giving
    ''' 1.0, 1.5, 2.0, 2.5, 3.0.
    ''' </summary>
    Private Sub SmoothRow(ByVal row As Integer, ByVal colMin As Integer, ByVal colMax As Integer, ByVal myGrid As simpleGrid)
        Dim i As Integer
        Dim delta As Integer
        Dim v1 As Single, v2 As Single
        Dim total As Single
        Dim slope As Single


        delta = colMax - colMin
        ' A single-column range has nothing to interpolate and is left unchanged.
        If delta <> 0 Then

            v1 = myGrid.Item(colMax, row).Value()
            v2 = myGrid.Item(colMin, row).Value()

            slope = (v1 - v2) / delta

            For i = colMin To colMax Step 1
                total = v2 + (slope * (i - colMin))
                ' The increasing check applies only when the axis grid has focus; columns are
                ' written from left to right.
                adjustArray(total, i, gridWithFocus, gridWithFocus <> 0)
            Next
        End If


    End Sub

    ''' <summary>
    ''' Runs on the grid that last had focus, using its current selection; called from the Smooth
    ''' menu.
    ''' </summary>
    Public Sub Smooth()
        Dim successFlag As Boolean = True

        Select Case gridWithFocus

            Case GRID_NONE
                successFlag = False
                MsgBox("No grid")
            Case Else
                FindMaxMinSelectedRegion(myGrid(gridWithFocus))
                SmoothRow(0, selectedColMin, selectedColMax, myGrid(gridWithFocus))
        End Select

        If successFlag Then
            frmEthernet.WriteMaf()
            ' Reloads both grids so that any cell left showing a rejected value matches the stored
            ' arrays again.
            loadData()
        End If

    End Sub

    Private Sub menuSmooth_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuSmooth.Click
        Smooth()
    End Sub

    ''' <summary>
    ''' Builds the frame with the Max and Min boxes and the Go button, which fill the whole axis
    ''' evenly; moveForm positions the frame later.
    ''' </summary>
    Private Sub setupAutoFill()
        Dim i As Integer

        afFrame = New MyFrameBox
        If myChannelFlag Then
            afFrame.Text = "Auto Fill Frequency (Hz)"
        Else
            afFrame.Text = "Auto Fill Voltage"
        End If

        Me.Controls.Add(afFrame)

        afButton = New Button
        afFrame.Controls.Add(afButton)
        afButton.AutoSize = True
        afButton.Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)
        AddHandler afButton.Click, AddressOf afbuttonClick

        For i = 0 To 1 Step 1

            afText(i) = New MyTextBox
            afFrame.Controls.Add(afText(i))
            afText(i).Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)
            afText(i).TextAlign = HorizontalAlignment.Center
            ' Sets the text boxes' myMaxValue to 20000 and myMinValue to 0.
            afText(i).myMaxValue = 20000
            afText(i).myMinValue = 0

            afLabel(i) = New Label
            afFrame.Controls.Add(afLabel(i))
            afLabel(i).AutoSize = True
            afLabel(i).Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)
        Next

        afLabel(0).Text = "Max"
        afLabel(1).Text = "Min"

        afButton.Text = "Go"
        afButton.Width = 40
        afText(0).Width = 50
        afText(1).Width = 50

        ' Default range: 0 to 5000 Hz for a digital channel, or 0 to 5 volts.
        If myChannelFlag Then
            afText(0).Text = "5000.0"
            afText(1).Text = "0.0"
        Else
            afText(0).Text = "5.00"
            afText(1).Text = "0.00"
        End If


        afLabel(0).Location = New Point(10, 20)
        afLabel(1).Location = New Point(10, 45)
        ' Moves each text box up by LabelToTextBoxOffset so it lines up with its label.
        afText(0).Location = New Point(50, 20 - LabelToTextBoxOffset)
        afText(1).Location = New Point(50, 45 - LabelToTextBoxOffset)
        afButton.Location = New Point(110, 25)


    End Sub


    ''' <summary>
    ''' Writes 16 evenly spaced axis values from Min to Max inclusive into columns 0 to 15, then
    ''' sends them to the ECU.
    ''' </summary>
    Private Sub afbuttonClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim n As Integer
        Dim i As Integer
        Dim step1 As Single

        Dim gridName As Integer
        Dim min, max, val As Single


        gridName = CType(sender, Button).Tag


        ' afText(1) is the Min box and afText(0) is the Max box.
        min = Convert.ToSingle(afText(1).SingleValue)
        max = Convert.ToSingle(afText(0).SingleValue)

        If min < max Then

            n = 15
            val = max
            ' Fifteen steps span 16 points. With Min 0 and Max 5, the step is 0.3333, giving 0,
            ' 0.333 … 4.667, 5.0.
            step1 = (val - min) / n

            For i = 0 To 15 Step 1
                val = min + (step1 * i)
                ' The increasing check is not requested here, because evenly spaced values from
                ' Min below Max already rise column by column, so each value is stored directly.
                adjustArray(val, i, GRID_VOLT)
            Next
            frmEthernet.WriteMaf()

        Else
            frmMain.myMsgBox("min must be less than max", myMsgBoxType.Ok)
        End If


    End Sub


End Class
