''' <summary>
''' Shows and edits an engine controller's oil-injection settings: an enable switch, a 17-point
''' table pairing RPM break points with pulses-per-minute values, a pulse width, and the digital
''' output channel that drives the pump. The Load event builds every control in setupForm, and
''' SetupWindow then fills them from engineData through loadData and lays them out with moveForm.
''' Each edit handler writes the changed value into engineData and then calls WriteOilInjection,
''' plus WriteDigitalArrays when output ownership changes. The shared setupFlag is True while
''' controls are being filled, so the change events raised by that filling don't write back or move
''' controls. updateDisplay is called from outside to refresh the live RPM and pulse-rate readout.
''' </summary>
Public Class frmOilInjection

    ''' <summary>
    ''' Index into saveWindow for this form's stored position and state; frmActivated writes the
    ''' same number to windowWithFocus.
    ''' </summary>
    Private windowNumber As Integer
    ''' <summary>
    ''' True while controls are being built or filled. The change handlers and moveForm check it so
    ''' that programmatic updates are not treated as user edits.
    ''' </summary>
    Private setupFlag As Boolean = True

    ' colors
    Private axisForeColor As Color
    Private axisBackColor As Color
    Private gridForeColor As Color
    Private gridBackColor As Color

    ''' <summary>
    ''' Index of the table grid that last got focus. It holds GRID_NONE (255) until then, and Smooth
    ''' does nothing while it does.
    ''' </summary>
    Private gridWithFocus As Byte
    Private Const GRID_NONE As Integer = 255
    ''' <summary>
    ''' The pulse grid is myGrid(0) inside frame(0), which sits above the RPM grid myGrid(1) in
    ''' frame(1).
    ''' </summary>
    Private Const GRID_PULSE As Integer = 0
    Private Const GRID_RPM As Integer = 1

    ' data array
    Private Const DATA_ROW_RPM As Integer = 0
    Private Const DATA_ROW_PULSE As Integer = 1
    Private dataGrid As simpleGrid

    Private myEnable As CheckBox
    Private oilInjectionFrame As quateTra.MyFrameBox
    Private myGrid() As simpleGrid = New simpleGrid(1) {}
    Private frame() As MyFrameBox = New MyFrameBox(1) {}

    Private pwText As MyTextBox
    Private pwLabel As System.Windows.Forms.Label
    Private channelCombo As MyComboBox
    Private channelLabel As Label

    ''' <summary>
    ''' Bounding box of the selected cells in the focused grid, set by FindMaxMinSelectedRegion and
    ''' read by the end-edit and smoothing code.
    ''' </summary>
    Private selectedRowMax As Integer
    Private selectedRowMin As Integer
    Private selectedColMax As Integer
    Private selectedColMin As Integer

    Private afFrame As quateTra.MyFrameBox
    Private afButton(1) As Button
    Private afLabel(1) As Label
    Private afText(1) As MyTextBox

    Private infoLabel As Label
    ''' <summary>
    ''' Highest pulses-per-minute value allowed at the current pulse width, set by computeMaxPulse.
    ''' Every pulse entry is clamped to it.
    ''' </summary>
    Private maxPulse As UInt16

    Public Sub New()
        InitializeComponent()
        Me.Text = "Oil Injection"
        windowNumber = 88
        Me.DoubleBuffered = True
        gridWithFocus = GRID_NONE

        axisBackColor = Color.SkyBlue
        axisForeColor = Color.Black
        gridBackColor = Color.Aquamarine
        gridForeColor = Color.Black
    End Sub

    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        ' Tells the rest of the program that this window, under the same number as windowNumber,
        ' has focus. Deactivate resets it to 0.
        quateTra.frmGlobal.windowWithFocus = 88
        ' Clears the selection in every grid except the one that last had focus. With GRID_NONE
        ' (255), no grid matches, so all selections are cleared.
        updateSelectedGrid(gridWithFocus)
    End Sub

    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
        quateTra.frmGlobal.windowWithFocus = 0
    End Sub

    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Only a close by the user marks the saved slot as closed. Other close reasons leave the
        ' open flag as it was.
        If e.CloseReason = CloseReason.UserClosing Then
            saveWindow(windowNumber).open = False
        End If
        saveWindow(windowNumber).windowState = Me.WindowState
        ' With overrideDisposeFlag set, the close is cancelled and the form is only hidden, so the
        ' instance and its controls stay alive for a later SetupWindow.
        If overrideDisposeFlag Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub

    Public Sub SetupWindow()
        saveWindow(windowNumber).open = True
        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
            ' Only the client size is fixed here. The saved width and height are not restored.
            Me.ClientSize = New Point(900, 240)
        End If
        Me.WindowState = saveWindow(windowNumber).windowState
        ' Showing the form the first time raises Load, which runs setupForm, so the controls exist
        ' before setupFrame fills them below.
        Me.Visible = True
        setupFlag = True
        ' setupFlag stays True while the values are loaded, so the CheckedChanged,
        ' SelectedIndexChanged and LostFocus handlers don't write anything back to the controller.
        setupFrame()
        setupFlag = False
        moveForm()
        clearAllGrids()
    End Sub

    Public Sub SaveFormPosition()
        ' Position is saved only in the Normal state, so minimized or maximized bounds never
        ' overwrite the stored ones.
        If Me.WindowState = FormWindowState.Normal Then
            saveWindow(windowNumber).top = Me.Top
            saveWindow(windowNumber).left = Me.Left
            saveWindow(windowNumber).width = Me.Width
            saveWindow(windowNumber).height = Me.Height
        End If
    End Sub

    Private Sub frmLaunchControl_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        setupFlag = True
        setupForm()
        setupFlag = False
    End Sub

    Public Sub updateDisplay()
        Dim i As Integer
        ' Column 1 of dataGrid holds the live values: blank when the controller is offline, "--"
        ' when oil injection is disabled, and otherwise the current RPM and pulse rate.
        If ecuOnline Then
            If engineData.oilInjectionEnable = 0 Then
                For i = 0 To dataGrid.RowCount - 1
                    dataGrid(1, i).Value = "--"
                Next
            Else
                dataGrid(1, 0).Value = realTimeData.rpm.cal.ToString("F0")
                dataGrid(1, 1).Value = realTimeData.oilInjectionPulsePerMin.ToString("F0")
            End If
        Else
            For i = 0 To dataGrid.RowCount - 1
                dataGrid(1, i).Value = ""
            Next
        End If

    End Sub

    Private Sub updateEnable()
        Dim configuredFlag As Boolean
        If engineData.lcStartChannel > LC_CHANNEL_DIGITAL_INPUT_7 Then
            ' nothing here yet ... if start button is configured
            configuredFlag = True
        Else
            configuredFlag = False
        End If
        If engineData.lcArmChannel > LC_CHANNEL_DIGITAL_INPUT_7 Then
            ' nothing here yet ... if arm button is configured
            configuredFlag = True
        Else
            configuredFlag = False
        End If
    End Sub

    Private Sub moveForm()
        ' Skipped during setup because the frames are sized from the grids, which setupEnable
        ' sizes only at the end of setupForm.
        If setupFlag Then Exit Sub
        afFrame.Width = 120
        Dim i As Integer
        For i = 0 To UBound(frame)
            ' Each frame is the grid's size plus a margin. For example, a 684-pixel-wide grid
            ' gives a 704-pixel frame.
            frame(i).Size = New Point(myGrid(i).Width + 20, myGrid(i).Height + 35)
        Next
        myEnable.Location = New Point(10, 10)
        dataGrid.Location = New Point(10, myEnable.Bottom + 7)

        oilInjectionFrame.Location = New Point(dataGrid.Right + 10, 10)
        oilInjectionFrame.Width = 725
        oilInjectionFrame.Height = 215

        frame(0).Location = New Point(10, 20)
        frame(1).Location = New Point(10, frame(0).Bottom + 10)
        ' The frame height follows the RPM auto-fill button, so setupAutoFill must have placed the
        ' buttons before this runs.
        afFrame.Height = afButton(0).Bottom + 10
        afFrame.Location = New Point(dataGrid.Left, dataGrid.Bottom + 10)

        channelLabel.Location = New Point(10, frame(1).Bottom + 20)
        ' LabelToTextBoxOffset raises the combo box so that its text lines up with the label.
        channelCombo.Location = New Point(channelLabel.Right + 20, channelLabel.Top - LabelToTextBoxOffset)

        pwLabel.Location = New Point(channelCombo.Right + 20, frame(1).Bottom + 20)
        pwText.Location = New Point(pwLabel.Right + 10, pwLabel.Top - LabelToTextBoxOffset)

        infoLabel.Location = New Point(pwText.Right + 20, pwLabel.Top)
    End Sub

    Private Sub setupFrame()
        ' Column 0 of dataGrid holds the fixed captions, and updateDisplay fills column 1.
        dataGrid(0, 0).Value = "RPM"
        dataGrid(0, 1).Value = "Pulses/Min"
        loadData()
    End Sub

    Private Sub loadData()
        Dim needToFixArrayFlag As Boolean = False
        Dim index As Integer
        Dim i As Integer

        ' Setting Checked raises myEnableCheckChanged. During SetupWindow setupFlag blocks the
        ' write, but recoloring and output-channel checks still run.
        If engineData.oilInjectionEnable > 0 Then
            myEnable.Checked = True
        Else
            myEnable.Checked = False
        End If

        ' maxPulse must come from the current pulse width before the stored pulse values are
        ' checked against it.
        computeMaxPulse()

        ' make sure that no values are larger than the selected pulse width
        For index = 0 To UBound(engineData.oilInjectionRpmArray)
            ' Example: at a pulse width of 90 ms, maxPulse is 600, so a stored 750 is lowered to
            ' 600 and the corrected table is written back below.
            If engineData.oilInjectionPulseArray(index) > maxPulse Then
                engineData.oilInjectionPulseArray(index) = maxPulse
                needToFixArrayFlag = True
            End If
        Next

        For i = 0 To UBound(engineData.oilInjectionRpmArray)
            ' Grid column i shows array entry i. Both grids have a single row.
            myGrid(GRID_RPM)(i, 0).Value = engineData.oilInjectionRpmArray(i).ToString("F0")
            myGrid(GRID_PULSE)(i, 0).Value = engineData.oilInjectionPulseArray(i).ToString("F0")
        Next

        pwText.Text = engineData.oilInjectionPulseWidth.ToString("F0")
        ' The combo's item index is the stored channel number. This raises
        ' channelComboSelectedIndexChanged, which does nothing while setupFlag is set, and
        ' otherwise sees no difference when the stored value is reloaded.
        channelCombo.SelectedIndex = engineData.oilInjectionChannel
        updateEnable()
        ' The write happens only if clamping changed a value, so that the controller matches what
        ' is displayed.
        If needToFixArrayFlag Then
            Debug.Print("writeOilInjection 1")
            WriteOilInjection()
        End If
    End Sub

    Private Sub clearAllGrids()
    End Sub

    Private Sub setupForm()
        Dim index As Integer
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim width As Integer
        Dim temp As simpleGrid

        myEnable = New CheckBox
        Me.Controls.Add(myEnable)
        With myEnable
            .Text = "Enable"
            ' The handler is attached before any value is loaded, so loadData's assignment to
            ' Checked reaches it.
            AddHandler .CheckedChanged, AddressOf myEnableCheckChanged
        End With

        ' Read-only two-by-two readout, with captions in column 0 and live values in column 1. It
        ' is disabled so the user can't edit or select it.
        dataGrid = New simpleGrid()
        Me.Controls.Add(dataGrid)
        With dataGrid
            .RowCount = 2
            .ColumnCount = 2
            .RowHeadersVisible = False
            .ColumnHeadersVisible = False
            .Visible = True
            .ScrollBars = ScrollBars.None
            .Enabled = False
            ' Despite its name, the variable width adds up the row heights (2 × 24 + 4 = 52) and
            ' becomes the grid's height.
            width = 0
            For i = 0 To .RowCount() - 1
                .Rows(i).Height = 24
                width = width + .Rows(i).Height
            Next
            width = width + 4
            .Columns(0).Width = 80
            .Columns(1).Width = 60
            index = 0
            ' The width is each column plus one pixel: (80 + 1) + (60 + 1) = 142.
            For i = 0 To .ColumnCount - 1
                index = index + .Columns(i).Width + 1
            Next i
            .ClearSelection()
            .Size = New Point(index, width)
            For i = 0 To .ColumnCount() - 1
                For j = 0 To .RowCount() - 1
                    .Item(i, j).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .Item(i, j).Style.Format = "F0"
                    .Item(i, j).Style.BackColor = Color.Blue
                    .Item(i, j).Style.ForeColor = Color.White
                    .Item(i, j).Style.Font = New Font("Arial", fontSize10, FontStyle.Regular)
                    ' Selection colors are the same as the normal colors, so a selected cell looks
                    ' the same as any other.
                    .Item(i, j).Style.SelectionBackColor = .Item(i, j).Style.BackColor
                    .Item(i, j).Style.SelectionForeColor = .Item(i, j).Style.ForeColor
                Next
            Next
        End With

        oilInjectionFrame = New quateTra.MyFrameBox()
        Me.Controls.Add(oilInjectionFrame)
        oilInjectionFrame.Text = "Oil Injection"

        For i = 0 To UBound(frame)
            frame(i) = New MyFrameBox()
            If i < 2 Then oilInjectionFrame.Controls.Add(frame(i))

            'Adding grid to the frame
            myGrid(i) = New simpleGrid()
            frame(i).Controls.Add(myGrid(i))

            temp = myGrid(i)
            With temp
                ' Tag holds the grid's index (0 = pulses, 1 = RPM). The focus and edit handlers
                ' use it to find the grid and choose the matching engineData array.
                .Tag = i
                .Location = New Point(10, 20)
                .RowCount = 1
                ' Seventeen columns, one per table point. adjustArray relies on this count by
                ' treating column 16 as the last column.
                .ColumnCount = 17
                AddHandler temp.GotFocus, AddressOf myGridGotFocus
                AddHandler temp.CellBeginEdit, AddressOf myGridBeginEdit
                AddHandler temp.CellEndEdit, AddressOf myGridEndEdit
            End With
        Next

        pwLabel = New System.Windows.Forms.Label()
        oilInjectionFrame.Controls.Add(pwLabel)
        With pwLabel
            .Text = "Pulse Width (ms)"
            .AutoSize = True
        End With

        pwText = New MyTextBox()
        oilInjectionFrame.Controls.Add(pwText)
        With pwText
            .TextAlign = HorizontalAlignment.Center
            .myFormat = "F0"
            ' The limits apply to what is typed. pwTextLostFocus then rounds the value to tens
            ' with a minimum of 10.
            .myMaxValue = 500
            .myMinValue = 0
            AddHandler .LostFocus, AddressOf pwTextLostFocus
            .Width = 50
        End With

        infoLabel = New System.Windows.Forms.Label()
        oilInjectionFrame.Controls.Add(infoLabel)
        With infoLabel
            .AutoSize = True
        End With

        channelCombo = New MyComboBox()
        oilInjectionFrame.Controls.Add(channelCombo)

        With channelCombo
            .Font = New Font("Arial", fontSize8, FontStyle.Regular)
            .Width = 150
            .MyFormatFlag = TextFormatFlags.HorizontalCenter
            .Items.Clear()
            ' Items are added in OilInjectionOutputArray order, so SelectedIndex equals the
            ' channel number stored in engineData.oilInjectionChannel.
            For index = 0 To UBound(OilInjectionOutputArray)
                .Items.Add(OilInjectionOutputArray(index))
            Next


            AddHandler .SelectedIndexChanged, AddressOf channelComboSelectedIndexChanged
        End With
        channelLabel = New System.Windows.Forms.Label()
        oilInjectionFrame.Controls.Add(channelLabel)
        With channelLabel
            .AutoSize = True
            .Text = "Output Channel"
        End With

        frame(GRID_RPM).Text = "RPM"
        frame(GRID_PULSE).Text = "Pulses per Minute"
        ' Colors and sizes the grids now, so moveForm can size the frames from them later.
        setupEnable()
        setupAutoFill()
    End Sub

    Private Sub setupEnable()
        Dim myForeColor As Color
        Dim myBackColor As Color
        Dim k As Integer
        Dim j As Integer
        Dim i As Integer

        Dim temp As simpleGrid
        For i = 0 To UBound(myGrid)
            ' Enabled tables use the axis colors for the RPM grid and the grid colors for the
            ' pulse grid. A disabled feature shows both grids in DISABLE_COLOR.
            If engineData.oilInjectionEnable > 0 Then
                If i = GRID_RPM Then
                    myForeColor = axisForeColor
                    myBackColor = axisBackColor
                Else
                    myForeColor = gridForeColor
                    myBackColor = gridBackColor
                End If
            Else
                ' disable color
                myForeColor = Color.Black
                myBackColor = DISABLE_COLOR
            End If
            temp = myGrid(i)
            With temp
                .ScrollBars = ScrollBars.None
                .Visible = True
                For k = 0 To .ColumnCount - 1
                    .Columns(k).Width = 40
                    For j = 0 To .RowCount - 1
                        .Item(k, j).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                        .Item(k, j).Style.Format = "F1"
                        .Item(k, j).Style.BackColor = myBackColor
                        .Item(k, j).Style.ForeColor = myForeColor
                        .Item(k, j).Style.Font = New Font("Arial", fontSize8, FontStyle.Regular)
                    Next
                Next
                ' With one row and 40-pixel columns, the grid is 40 × 17 + 4 = 684 pixels wide and
                ' one row plus 5 pixels high.
                .Height = (.Rows(0).Height + 1) * .RowCount + 4
                .Width = .Columns(0).Width * .ColumnCount + 4
            End With
        Next
    End Sub


    Private Sub frm_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' Resize can be raised while controls are still being created, and moveForm needs all of
        ' them.
        If setupFlag Then Exit Sub
        moveForm()
    End Sub

    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ResizeEnd
        SaveFormPosition()
    End Sub

    Private Sub updateSelectedGrid(ByVal gridNumber As Byte)
        Dim i As Integer
        For i = 0 To UBound(myGrid)
            ' Only one grid keeps a visible selection at a time. Every other grid is cleared.
            If gridNumber <> i Then
                myGrid(i).ClearSelection()
            End If
        Next
    End Sub

    Private Sub myGridGotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim tag As Object = CType(sender, simpleGrid).Tag
        ' Tag is the grid index set in setupForm. It is stored so that Smooth and SmoothRow know
        ' which grid to work on.
        updateSelectedGrid(tag)
        gridWithFocus = tag
    End Sub

    Private Sub FindMaxMinSelectedRegion(ByVal tmpGrid As simpleGrid)
        Dim i As Integer
        Dim j As Integer
        Dim myRow As Integer
        Dim myCol As Integer

        Dim numSelectedCells As Integer

        ' With no cells selected, the previous bounds are left as they were.
        numSelectedCells = tmpGrid.GetCellCount(DataGridViewElementStates.Selected)
        If numSelectedCells <> 0 Then
            selectedRowMax = tmpGrid.SelectedCells(0).RowIndex
            selectedRowMin = tmpGrid.SelectedCells(0).RowIndex
            selectedColMax = tmpGrid.SelectedCells(0).ColumnIndex
            selectedColMin = tmpGrid.SelectedCells(0).ColumnIndex
            If numSelectedCells >= 2 Then
                ' Grows the box from the first selected cell. For example, cells at columns 7, 3
                ' and 5 of row 0 give columns 3 to 7, row 0.
                For j = 1 To numSelectedCells - 1
                    myRow = tmpGrid.SelectedCells(j).RowIndex
                    myCol = tmpGrid.SelectedCells(j).ColumnIndex

                    If selectedRowMax < myRow Then selectedRowMax = myRow
                    If selectedRowMin > myRow Then selectedRowMin = myRow
                    If selectedColMax < myCol Then selectedColMax = myCol
                    If selectedColMin > myCol Then selectedColMin = myCol
                Next j
            End If
        End If
    End Sub

    Private Sub myGridBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs)
        Dim tag As Object = CType(sender, simpleGrid).Tag
        ' The cell is shown in white while it is being edited. myGridEndEdit restores the grid's
        ' colors.
        myGrid(tag)(e.ColumnIndex, e.RowIndex).Style.BackColor = Color.White
        ' The selection is captured when editing starts, so the edited value can later be applied
        ' to every selected cell.
        FindMaxMinSelectedRegion(myGrid(tag))
    End Sub

    Private Sub myGridEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)
        Dim myValue As Single
        Dim tag As Object = CType(sender, simpleGrid).Tag
        Dim i As Integer
        Dim j As Integer
        With myGrid(tag)
            ' Tag 1 is the RPM grid and gets the axis colors. The pulse grid gets the grid colors.
            If tag = 1 Then
                .Item(e.ColumnIndex, e.RowIndex).Style.BackColor = axisBackColor
                .Item(e.ColumnIndex, e.RowIndex).Style.ForeColor = axisForeColor
            Else
                .Item(e.ColumnIndex, e.RowIndex).Style.BackColor = gridBackColor
                .Item(e.ColumnIndex, e.RowIndex).Style.ForeColor = gridForeColor
            End If

            Select Case tag
                Case 1
                    Try
                        ' The cell value is converted to Single. If the text can't be converted,
                        ' the stored array value is used, and the region shrinks to just this
                        ' cell, so only this cell is rewritten.
                        myValue = .Item(e.ColumnIndex, e.RowIndex).Value
                    Catch
                        myValue = engineData.oilInjectionRpmArray(e.ColumnIndex)
                        selectedRowMin = e.RowIndex : selectedRowMax = e.RowIndex : selectedColMin = e.ColumnIndex : selectedColMax = e.ColumnIndex
                    End Try
                Case 0
                    Try
                        myValue = .Item(e.ColumnIndex, e.RowIndex).Value
                    Catch
                        myValue = engineData.oilInjectionPulseArray(e.ColumnIndex)
                        selectedRowMin = e.RowIndex : selectedRowMax = e.RowIndex : selectedColMin = e.ColumnIndex : selectedColMax = e.ColumnIndex
                    End Try
                Case Else
                    MsgBox("unknown")
            End Select
        End With
        ' only do the selected cells
        For i = selectedRowMin To selectedRowMax
            For j = selectedColMin To selectedColMax
                ' Passing True turns on the increasing-order check, which adjustArray applies only
                ' to the RPM row.
                adjustArray(myValue, j, i, tag, True)
            Next
        Next
        Debug.Print("writeOilInjection 2")
        WriteOilInjection()
    End Sub

    ''' <summary>
    ''' Stores one value into engineData and the grid cell after limiting and rounding it. index
    ''' picks the table (1 = RPM, 0 = pulses), and col is both the array index and the grid column.
    ''' </summary>
    Private Sub adjustArray(ByVal newValue As Single, ByVal col As Integer, ByVal row As Integer, ByVal index As Integer, Optional ByVal checkForIncreasingFlag As Boolean = False)
        Dim myValue As UInt16
        Dim check As Boolean
        If newValue > 30000 Then ' max allowed value in the ECU
            newValue = 30000.0 ' max 16 bit signed integer
        End If
        Select Case index
            Case 1    ' rpm row
                ' Negative RPM becomes 0. Math.Round uses banker's rounding, so 2.5 becomes 2
                ' before the value is stored as UInt16.
                If newValue < 0 Then newValue = 0
                myValue = Math.Round(newValue)
                ' An RPM entry must stay strictly between its stored neighbours. Column 0 is
                ' checked only against column 1, and column 16 only against column 15.
                If checkForIncreasingFlag Then
                    check = False
                    Select Case col
                        Case 0
                            If myValue < engineData.oilInjectionRpmArray(col + 1) Then
                                check = True
                            End If
                        Case 16
                            If myValue > engineData.oilInjectionRpmArray(col - 1) Then
                                check = True
                            End If
                        Case Else
                            ' Example: with neighbours 2000 and 3000, a value of 2500 is accepted,
                            ' while 3500 or 2000 is rejected.
                            If myValue < engineData.oilInjectionRpmArray(col + 1) And myValue > engineData.oilInjectionRpmArray(col - 1) Then
                                check = True
                            End If
                    End Select
                Else
                    check = True
                End If
                If check Then
                    engineData.oilInjectionRpmArray(col) = myValue
                    myGrid(index)(col, row).Value = myValue.ToString("F0")
                Else
                    frmMain.myMsgBox("RPM axis must be increasing", myMsgBoxType.Ok)
                    ' After a rejection, reloading from engineData puts the stored values back
                    ' into the grids.
                    loadData()
                End If
            Case GRID_PULSE  ' pulse row
                ' A pulse rate is limited to 0 … maxPulse. There is no ordering rule for this row.
                If newValue > maxPulse Then newValue = maxPulse
                If newValue < 0 Then newValue = 0
                myValue = Math.Round(newValue)
                engineData.oilInjectionPulseArray(col) = myValue
                myGrid(index)(col, row).Value = myValue.ToString("F0")
            Case Else
                MsgBox("unknown")
        End Select

    End Sub

    Private Sub SmoothCol(ByVal col As Integer, ByVal rowMin As Integer, ByVal rowMax As Integer, ByVal myGrid As simpleGrid)
        Dim oldValue As Single
        Dim myValue As Single
        Dim slope As Single
        Dim newValue As Single
        Dim i As Integer
        Dim deltaRows As Integer

        ' Linear interpolation down a column, between the values already shown in the first and
        ' last selected rows. Zero rows to span does nothing.
        deltaRows = rowMax - rowMin
        If deltaRows <> 0 Then
            oldValue = myGrid(col, rowMax).Value
            myValue = myGrid(col, rowMin).Value
            slope = (oldValue - myValue) / deltaRows
            For i = rowMin To rowMax
                newValue = myValue + slope * (i - rowMin)
                ' The focused grid's index chooses the table, and the increasing check is not
                ' applied.
                adjustArray(newValue, col, i, gridWithFocus)
            Next i
        End If
    End Sub


    Private Sub SmoothRow(ByVal row As Integer, ByVal colMin As Integer, ByVal colMax As Integer, ByVal myGrid As simpleGrid)
        Dim oldValue As Single
        Dim myValue As Single
        Dim slope As Single
        Dim newValue As Single
        Dim i As Integer
        Dim deltaCols As Integer

        ' Example: columns 2 to 6 holding 100 and 300 give a slope of (300 − 100) / 4 = 50, so the
        ' cells become 100, 150, 200, 250, 300. A single column does nothing.
        deltaCols = colMax - colMin
        If deltaCols <> 0 Then
            ' The end values are read from the grid cells' displayed values, not from engineData.
            oldValue = myGrid(colMax, row).Value
            myValue = myGrid(colMin, row).Value
            slope = (oldValue - myValue) / deltaCols
            For i = colMin To colMax
                newValue = myValue + slope * (i - colMin)
                adjustArray(newValue, i, row, gridWithFocus)
            Next i
        End If
    End Sub

    Public Sub Smooth()
        Dim writeFlag As Boolean = True
        ' Does nothing until a table grid has had focus.
        If gridWithFocus = GRID_NONE Then Exit Sub
        FindMaxMinSelectedRegion(myGrid(gridWithFocus))

        ' Only row 0 is smoothed, since each table grid has one row.
        SmoothRow(0, selectedColMin, selectedColMax, myGrid(gridWithFocus))

        If writeFlag Then
            Debug.Print("writeOilInjection 3")
            WriteOilInjection()
            ' Reloading redisplays the stored values and clamps them again to maxPulse.
            loadData()
        End If
    End Sub

    Private Sub setupAutoFill()
        afFrame = New MyFrameBox()
        afFrame.Text = "Auto Fill"
        Me.Controls.Add(afFrame)

        Dim index As Integer


        ' Only afButton(0), labelled RPM, is shown. afButton(1) is created and placed but kept
        ' hidden.
        For index = 0 To UBound(afButton)
            afButton(index) = New Button()
            afFrame.Controls.Add(afButton(index))
            With afButton(index)
                .Font = New Font("Arial", fontSize8, FontStyle.Regular)
                AddHandler .Click, AddressOf afbuttonClick
                .Tag = index
                .Width = 100
            End With
        Next

        For index = 0 To 1
            afText(index) = New MyTextBox()
            afFrame.Controls.Add(afText(index))
            With afText(index)
                .Font = New Font("Arial", fontSize8, FontStyle.Regular)
                .TextAlign = HorizontalAlignment.Center
                ' The limit matches the 30000 cap in adjustArray.
                .myMaxValue = 30000   ' 16 bit integer 
                .myMinValue = 0
            End With
            afLabel(index) = New Label
            afFrame.Controls.Add(afLabel(index))
            With afLabel(index)
                .AutoSize = True
                .Font = New Font("Arial", fontSize8, FontStyle.Regular)
                afText(index).myFormat = "F0"
            End With
        Next

        afLabel(0).Text = "Max"
        afLabel(1).Text = "Min"
        afButton(0).Text = "RPM"
        afButton(1).Visible = False
        afText(0).Width = 50
        afText(1).Width = 50
        ' The defaults spread RPM from 0 to 8000.
        afText(0).Text = "8000"
        afText(1).Text = "0"

        afLabel(0).Location = New Point(10, 20)
        afLabel(1).Location = New Point(10, afLabel(0).Bottom + 10)
        afText(0).Location = New Point(50, 20 - LabelToTextBoxOffset)
        afText(1).Location = New Point(50, afLabel(0).Bottom + 10 - LabelToTextBoxOffset)
        afButton(0).Location = New Point(10, afText(1).Bottom + 10)
        afButton(1).Location = New Point(afButton(0).Left, afButton(0).Bottom + 10)

    End Sub

    Private Sub afbuttonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim tag As Integer
        Dim fromValue As Single
        Dim toValue As Single
        Dim sweep As Single
        Dim numSteps As Integer
        Dim myValue As Single
        Dim i As Integer

        tag = CType(sender, Button).Tag
        ' afText(1) holds the Min value and afText(0) holds the Max value.
        myValue = Convert.ToSingle(afText(1).SingleValue)
        toValue = Convert.ToSingle(afText(0).SingleValue)

        ' Min must be strictly below Max. Equal or reversed values only produce a message.
        If myValue < toValue Then
            numSteps = 16
            fromValue = toValue
            toValue = myValue
            ' The range is split into 16 equal steps over the 17 columns. With the defaults, sweep
            ' = (8000 − 0) / 16 = 500, giving 0, 500, … 8000.
            sweep = (fromValue - toValue) / numSteps

            For i = 0 To 16
                myValue = toValue + sweep * i
                ' The RPM row is filled without the increasing check. The evenly rising values
                ' meet that rule anyway when sweep is positive.
                adjustArray(myValue, i, 0, 1)
            Next
            Debug.Print("writeOilInjection 4")
            WriteOilInjection()
        Else
            frmMain.myMsgBox("min must be less than max", myMsgBoxType.Ok)
        End If
    End Sub

    Private Sub myEnableCheckChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim value As Byte
        ' During setup the checkbox only reflects the stored value, so nothing is written. The
        ' recoloring and channel fix-up below run in every case.
        If Not setupFlag Then
            If myEnable.Checked Then
                value = 1
            Else
                value = 0
            End If
            ' The controller is written only when the enable value actually changes.
            If value <> engineData.oilInjectionEnable Then
                engineData.oilInjectionEnable = value
                Debug.Print("writeOilInjection 5")
                WriteOilInjection()
            End If
        End If
        setupEnable()
        ' Flag 0 means a conflicting output channel is dropped to OIL_INJECTION_OUTPUT_NONE rather
        ' than kept.
        fixOutputChannel(0)
        updateAllFormsWithDigitalOutputs()
    End Sub

    Private Sub pwTextLostFocus(ByVal sender As Object, ByVal e As EventArgs)
        Dim value As Int16
        Dim writeFlag As Boolean = False
        If setupFlag Then Exit Sub
        ' The entry is cut down to a multiple of 10 with a minimum of 10. For example, 125 becomes
        ' 120, and 5 becomes 0 and then 10.
        value = Convert.ToInt16(pwText.SingleValue)
        value = (value \ 10) * 10
        If value < 10 Then value = 10
        If value <> engineData.oilInjectionPulseWidth Then
            engineData.oilInjectionPulseWidth = value
            Debug.Print("writeOilInjection 5")
            WriteOilInjection()
        End If
        ' Reloading recomputes maxPulse for the new width and clamps the stored pulse values to
        ' it, writing them back if any changed.
        loadData()
    End Sub

    Private Sub computeMaxPulse()
        Dim temp As Single

        ' Each pulse is taken to occupy its width plus 10 ms out of 60000 ms per minute. For
        ' example, a width of 90 gives 60000 / 100 = 600.
        temp = 60000.0 / (engineData.oilInjectionPulseWidth + 10)
        ' A result that is not between 0 and 30000 (exclusive) sets the limit to 0, which forces
        ' every pulse value to 0.
        If temp > 0 And temp < 30000 Then
            maxPulse = temp
        Else
            maxPulse = 0
        End If

        infoLabel.Text = "Max Pulses per Minute for this Pulse Width " & maxPulse.ToString("F0")
    End Sub

    Private Sub menuInterp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuInterp.Click
        Smooth()
    End Sub

    Private Sub channelComboSelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim writeFlag As Boolean
        Dim newValue As Byte
        ' The index is read before the setupFlag check, but it is acted on only outside setup.
        newValue = channelCombo.SelectedIndex
        If setupFlag Then Exit Sub
        If newValue <> engineData.oilInjectionChannel Then
            ' A new channel is accepted only if it is "none" or its digital output is currently
            ' OFF. A channel used by another function is refused, and loadData puts the combo back
            ' to the stored channel.
            If newValue = OIL_INJECTION_OUTPUT_NONE Then
                writeFlag = True
            ElseIf engineData.digitalOutputType(newValue) = DIGITAL_OUTPUT_TYPE_OFF Then
                writeFlag = True
            Else
                frmMain.myMsgBox("This Output is Currently being used!", myMsgBoxType.Critical)
                loadData()
            End If
        End If
        If writeFlag Then
            engineData.oilInjectionChannel = newValue
            ' Flag 1 keeps the chosen channel even if the output can't be claimed. It also frees
            ' any other output still marked for oil injection.
            fixOutputChannel(1)
            Debug.Print("writeOilInjection 7")
            WriteOilInjection()
            WriteDigitalArrays()
            updateAllFormsWithDigitalOutputs()
        End If
    End Sub

    ''' <summary>
    ''' Keeps the digital output table consistent with oil injection: while enabled, the selected
    ''' channel is marked as the oil-injection output and no other output is. While disabled, no
    ''' output is. WriteDigitalArrays runs only if an entry changed.
    ''' </summary>
    Private Sub fixOutputChannel(ByVal myFlag As Byte)
        Dim writeFlag As Boolean = False
        Dim index As Integer
        Dim outputChannel As Byte
        Debug.Print("fixOutputChannel")
        If engineData.oilInjectionEnable > 0 Then
            outputChannel = engineData.oilInjectionChannel
            If outputChannel <> OIL_INJECTION_OUTPUT_NONE Then
                ' A channel already marked for oil injection needs nothing. An OFF output is
                ' claimed. Any other type belongs to another function and is not taken over.
                If engineData.digitalOutputType(outputChannel) <> DIGITAL_OUTPUT_TYPE_OIL_INJECTION Then
                    If engineData.digitalOutputType(outputChannel) = DIGITAL_OUTPUT_TYPE_OFF Then
                        engineData.digitalOutputType(outputChannel) = DIGITAL_OUTPUT_TYPE_OIL_INJECTION
                        writeFlag = True
                    Else
                        frmMain.myMsgBox("This Output is currently being used!", myMsgBoxType.Critical)
                        ' When called from the enable checkbox (flag 0), the conflicting channel
                        ' is replaced by OIL_INJECTION_OUTPUT_NONE and saved. When called from the
                        ' combo (flag 1), the channel stays as selected.
                        If myFlag = 0 Then
                            engineData.oilInjectionChannel = OIL_INJECTION_OUTPUT_NONE
                            Debug.Print("writeOilInjection 8")
                            WriteOilInjection()
                        End If
                        loadData()
                    End If
                End If
            End If

            ' Releases every other output still marked for oil injection, such as the previously
            ' selected channel after a change of channel.
            For index = 0 To UBound(engineData.digitalOutputType)
                If index <> outputChannel Then
                    If engineData.digitalOutputType(index) = DIGITAL_OUTPUT_TYPE_OIL_INJECTION Then
                        engineData.digitalOutputType(index) = DIGITAL_OUTPUT_TYPE_OFF
                        writeFlag = True
                    End If
                End If
            Next index
        Else
            ' With the feature disabled, every output marked for oil injection is set to OFF.
            For index = 0 To UBound(engineData.digitalOutputType)
                If engineData.digitalOutputType(index) = DIGITAL_OUTPUT_TYPE_OIL_INJECTION Then
                    engineData.digitalOutputType(index) = DIGITAL_OUTPUT_TYPE_OFF
                    writeFlag = True
                End If
            Next index
        End If
        If writeFlag Then WriteDigitalArrays()
    End Sub


End Class
