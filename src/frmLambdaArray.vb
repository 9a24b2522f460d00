''' <summary>
''' Shows the closed-loop lambda long-term correction table as a read-only grid of percentages, with
''' one column per rpm point and one row per load point, and lets the user reset those factors or
''' fold them into the base fuel table over the ECU link. SetupWindow restores the saved window
''' geometry, sizes the grid from arrayData and calls LoadData, which formats every cell; GridMove
''' then lays out the grid, the rotated load label and the buttons. A live cursor follows
''' realTimeData: updateCursor recolours the four cells around the current lookup point, and
''' updateCursorDot computes an interpolated marker and a staged-fuel border that Grid_Paint draws.
''' The button handlers take the selected bounding box from FindMaxMinSelectedRegion, call
''' frmEthernet, then re-read the device and reload the grid, restoring the local fuel table when a
''' write or reset fails. Window position and open state persist through saveWindow(windowNumber).
''' </summary>
Public Class frmLambdaArray
    ''' <summary>
    ''' Stays False until SetupWindow has sized the grid, so GridMove ignores Resize events raised
    ''' before then.
    ''' </summary>
    Private gridSetupFlag As Boolean
    Private windowNumber As Integer
    ''' <summary>
    ''' True only while SetupFrame runs; HighlightGrid does nothing while it is set.
    ''' </summary>
    Private setupFlag As Boolean
    Public WithEvents Grid As New MyDataGridView

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Index into saveWindow for this form; frmActivated writes the same number into
        ' windowWithFocus.
        windowNumber = 27
        ' The grid is created in code rather than by the designer, so it must be added to Controls
        ' here before it can be shown.
        Me.Controls.Add(Grid)

    End Sub

    ''' <summary>
    ''' Draws the load-axis caption rotated to read bottom to top beside the grid.
    ''' </summary>
    Private Sub PictureBox1_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PictureBox1.Paint

        Dim labelString As String = ""
        ' The caption follows the engine's load source; for MAP, a systemPressureType of 0 selects
        ' psi and any other value selects kPa.
        Select Case engineData.loadType
            Case LOAD_TYPE_TPS
                labelString = "TPS (%)"
            Case LOAD_TYPE_MAP
                If engineData.systemPressureType = 0 Then
                    labelString = "MAP (psi)"
                Else
                    labelString = "MAP (kPa)"
                End If
            Case LOAD_TYPE_MAF
                labelString = "MAF LOAD (g/rev)"
        End Select
        Dim TextExtent As SizeF = e.Graphics.MeasureString(labelString, Label1.Font)

        ' Width and height are swapped from the measured text because the text is drawn turned a
        ' quarter turn.
        PictureBox1.Width = TextExtent.Height
        PictureBox1.Height = TextExtent.Width

        ' Rotating by -90 degrees about the origin would put the text above the box, so the origin
        ' first moves down by the text length and the text then runs upward from the bottom edge.
        e.Graphics.TranslateTransform(0, TextExtent.Width)
        e.Graphics.RotateTransform(-90)
        Using textBrush As New SolidBrush(Me.ForeColor)
            e.Graphics.DrawString(labelString, Label1.Font, textBrush, 0, 0)
        End Using

    End Sub

    ''' <summary>
    ''' Grid indices of the four corner cells currently painted red; updateCursor compares these
    ''' with realTimeData to decide whether to repaint.
    ''' </summary>
    Private cursorCurrent As New cursorDataType
    ''' <summary>
    ''' Grid-client position of the live marker drawn by Grid_Paint; -10 places it outside the
    ''' visible area.
    ''' </summary>
    Private cursorDotX As Single
    Private cursorDotY As Single
    Dim PenB2 As New Pen(Color.Blue, 2.0)
    ''' <summary>
    ''' Set by updateCursorDot when the staged-fuel cell is on screen; Grid_Paint draws the border
    ''' only when this is True.
    ''' </summary>
    Private drawStagedBordersFlag As Boolean
    ''' <summary>
    ''' Index 0 is where the horizontal border line starts and index 1 is the x of the vertical
    ''' line.
    ''' </summary>
    Private stagedBorderX(1) As Single
    ''' <summary>
    ''' Index 0 is the y of the horizontal line and the top of the vertical line; index 1 is the
    ''' bottom of the vertical line.
    ''' </summary>
    Private stagedBorderY(1) As Single
    Private stagedBorderDrawRpmLine As Boolean
    Private stagedBorderDrawLoadLine As Boolean
    Private PenBlack2 As New Pen(Color.Black, 2.0)

    ''' <summary>
    ''' Marks this window as focused and jumps the cursor straight to the live lookup cell, without
    ''' erasing the previous corners.
    ''' </summary>
    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated

        windowWithFocus = 27
        cursorCurrent.loadIndexLow = realTimeData.lookupLoad1
        cursorCurrent.loadIndexHigh = realTimeData.lookupLoad2
        cursorCurrent.rpmIndexLow = realTimeData.lookupRpm1
        cursorCurrent.rpmIndexHigh = realTimeData.lookupRpm2

        ' Guards against activation before SetupWindow has created rows and columns, when indexing
        ' Grid.Item would fail.
        If Grid.RowCount > 0 And Grid.ColumnCount > 0 Then
            HighlightGrid(cursorCurrent, False)
        End If

    End Sub

    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate

        windowWithFocus = 0

    End Sub

    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' Only a user-initiated close clears the saved open state; other close reasons leave it as
        ' it was.
        If e.CloseReason = CloseReason.UserClosing Then
            saveWindow(windowNumber).open = False
        End If

        saveWindow(windowNumber).windowState = Me.WindowState
        ' With overrideDisposeFlag set, the close is cancelled and the form is only hidden, so
        ' this instance survives and can be shown again.
        If overrideDisposeFlag Then
            e.Cancel = True
            Me.Visible = False
        End If

    End Sub

    Private Sub SetupFrame()
    End Sub

    ''' <summary>
    ''' Builds the grid from arrayData and shows the window; it must run before LoadData,
    ''' updateCursor or the button handlers, which all index into the grid.
    ''' </summary>
    Public Sub SetupWindow()

        saveWindow(windowNumber).open = True

        ' Saved bounds are applied only while the form is in the Normal state, and the saved state
        ' (for example Maximized) is applied afterwards so it does not overwrite those bounds.
        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
            Me.Width = saveWindow(windowNumber).width
            Me.Height = saveWindow(windowNumber).height
        End If

        Me.WindowState = saveWindow(windowNumber).windowState
        Me.Visible = True

        PictureBox1.Height = 77
        PictureBox1.Width = 77

        Label1.Font = New Font("Arial", fontSize8, FontStyle.Regular)

        SetupLoadLabels()

        With Grid

            .ReadOnly = True

            ' rpmPoints and loadPoints are upper indices, so a value of 15 gives 16 columns
            ' numbered 0 to 15.
            .ColumnCount = arrayData.rpmPoints + 1
            .RowCount = arrayData.loadPoints + 1

            Dim c As Integer

            For c = 0 To .ColumnCount - 1
                .Columns(c).Name = arrayData.rpmLabels(c)
                .Columns(c).SortMode = DataGridViewColumnSortMode.NotSortable
                .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                .Columns(c).DefaultCellStyle.Format = "F2"
            Next c
            ' Clicking a column header selects the whole column, which FindMaxMinSelectedRegion
            ' then treats as a full-height region.
            .SelectionMode = DataGridViewSelectionMode.ColumnHeaderSelect
            .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .RowHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

            LoadData()

            PictureBox1.Visible = True
            ' Set before GridMove so the first layout pass is not skipped.
            gridSetupFlag = True
            GridMove()
            .Visible = True
            Me.Visible = True
        End With
        ' setupFlag makes any HighlightGrid call made during SetupFrame return at once; it is
        ' cleared before the final highlight below.
        setupFlag = True
        SetupFrame()
        setupFlag = False
        HighlightGrid(cursorCurrent, False)
    End Sub

    'cursorDataType() declared in mdlMain

    Sub LoadData()
        ' Fills every cell from the device arrays and resets each cell's background, which also
        ' wipes the red cursor corners; callers follow it with updateCursor(True) to restore them.
        With Grid
            ' Bit value 8 of systemStatus1 selects the Secondary title, otherwise the Primary
            ' title is shown.
            If (realTimeData.systemStatus1 And 8) = 8 Then
                Me.Text = "Secondary - Closed Loop Lambda Control - Long Term Factor (%)"

            Else
                Me.Text = "Primary - Closed Loop Lambda Control - Long Term Factor (%)"
            End If

            For col As Integer = 0 To Grid.ColumnCount - 1
                For row As Integer = 0 To Grid.RowCount - 1

                    ' A flag of 255 marks a cell whose long-term factor is disabled (see
                    ' EnableDisableLtf), and it is shown as "--" instead of a number.
                    If arrayData.lambdaCorrectionFlagArray(col, row) = 255 Then
                        .Item(col, row).Value = "--"
                    Else
                        ' The raw correction is converted to a percentage of nominal: a raw value
                        ' of 10 gives (1000 + 20) / 10 = 102.0, and -50 gives 90.0.
                        Dim temp As Single = (1000 + 2 * arrayData.lambdaCorrectionArray(col, row)) / 10
                        .Item(col, row).Value = temp.ToString("F1")
                    End If

                    ' Backgrounds come from the fuel table's colour map, so this grid is coloured
                    ' to match the fuel grid.
                    .Item(col, row).Style.BackColor = arrayData.fuel.backgroundColor(col, row)
                    .Item(col, row).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .Item(col, row).Style.Format = "F1"

                Next

            Next

        End With

    End Sub
    ''' <summary>
    ''' Only Normal-state bounds are stored, so maximized or minimized sizes never replace the last
    ''' normal position.
    ''' </summary>
    Public Sub SaveFormPosition()
        If Me.WindowState = FormWindowState.Normal Then
            saveWindow(windowNumber).top = Me.Top
            saveWindow(windowNumber).left = Me.Left
            saveWindow(windowNumber).width = Me.Width
            saveWindow(windowNumber).height = Me.Height
        End If
    End Sub
    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd

        SaveFormPosition()
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Relays every size change to GridMove, which returns early until SetupWindow has set
    ''' gridSetupFlag.
    ''' </summary>
    Private Sub frmGrid_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize

        GridMove()

    End Sub

    ''' <summary>
    ''' The rotated label is hidden during a drag and shown again when resizing ends.
    ''' </summary>
    Private Sub frmGrid_ResizeBegin(ByVal sender As Object, ByVal e As EventArgs) Handles Me.ResizeBegin
        PictureBox1.Visible = False
    End Sub

    Private Sub frmGrid_ResizeEnd(ByVal sender As Object, ByVal e As EventArgs) Handles Me.ResizeEnd
        PictureBox1.Visible = True
        SaveFormPosition()
    End Sub

    ''' <summary>
    ''' Lays the controls out from the current form size: the grid fills the form less fixed
    ''' margins, the buttons sit in one row 25 pixels above the client bottom, and all columns get
    ''' one width.
    ''' </summary>
    Private Sub GridMove()

        Dim top As Integer
        If Not gridSetupFlag Then
            Exit Sub
        End If

        ''''' Move Needed Grid
        top = 20
        PictureBox1.Location = New Point(0, top)

        With Grid
            If Not .ColumnCount = 0 Then

                .Location = New Point(20, 20)
                Grid.Width = Me.Width - 35
                Grid.Height = Me.Height - 60 - 25

                Label1.Location = New Point(Me.Width / 2, 2)
                Label1.Text = "RPM"
                Label1.TextAlign = ContentAlignment.TopCenter

                ReloadButton.Location = New Point(20, Me.ClientRectangle.Height - 25)
                ' Each button is placed 20 pixels to the right of the previous one, so their order
                ' along the row is fixed here.
                top = ReloadButton.Left + ReloadButton.Width + 20

                ResetButton.Location = New Point(top, Me.ClientRectangle.Height - 25)
                top = ResetButton.Left + ResetButton.Width + 20

                ApplyButton.Location = New Point(top, Me.ClientRectangle.Height - 25)

                ResetSelectedButton.Location = New Point(ApplyButton.Right + 20, Me.ClientRectangle.Height - 25)
                ApplySelectedButton.Location = New Point(ResetSelectedButton.Right + 20, Me.ClientRectangle.Height - 25)

                'center height of Load Picture Box with height of Grid
                PictureBox1.Location = New Point(3, (Grid.Top + Grid.Height / 2) - PictureBox1.Height / 2)

                ''''''''''''''''' Fix column widths
                Dim fixColumnWidth As Integer = (Grid.Width - 25) \ (Grid.ColumnCount + 1)
                If fixColumnWidth < 42 Then
                    fixColumnWidth = 42
                End If

                ' Giving every column and the row header the same width lets updateCursorDot treat
                ' column 2's width as the width of every column.
                Grid.RowHeadersWidth = fixColumnWidth
                Dim cc As Integer
                For cc = 0 To Grid.ColumnCount - 1
                    Grid.Columns(cc).Width = fixColumnWidth
                Next cc

            End If
        End With

    End Sub

    ''' <summary>
    ''' Re-reads the correction table from the ECU and refreshes the cells only if that read
    ''' succeeds; the cursor is redrawn either way.
    ''' </summary>
    Private Sub ReloadButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ReloadButton.Click
        Dim success As Boolean = frmEthernet.ReadAfrCorrectionArray
        If success Then
            LoadData()
        End If
        updateCursor(True)
    End Sub

    ''' <summary>
    ''' Resets only the rectangle bounding the selected cells, after confirmation, then re-reads the
    ''' table so the grid shows what the device now holds.
    ''' </summary>
    Private Sub ResetSelectedButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ResetSelectedButton.Click
        Dim success As Boolean
        If FindMaxMinSelectedRegion() Then
            Dim answer As myMsgBoxAnswer
            answer = frmMain.myMsgBox("Are you sure you want to" & vbCrLf & "reset the Long Term Factors?", myMsgBoxType.YesNo)
            If answer = myMsgBoxAnswer.Yes Then
                ' The argument order is rows (load) first, then columns (rpm).
                success = frmEthernet.ResetLambdaCorrectionArray(selectedRowMin, selectedRowMax, selectedColMin, selectedColMax)
                If success Then
                    success = frmEthernet.ReadAfrCorrectionArray
                    If success Then
                        LoadData()
                        updateCursor(True)
                    End If
                End If
            End If
        Else
            frmMain.myMsgBox("Nothing Selected!", myMsgBoxType.Ok)
        End If
    End Sub

    ''' <summary>
    ''' Resets the whole table by passing the full index ranges 0 to loadPoints and 0 to rpmPoints.
    ''' </summary>
    Private Sub ResetButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ResetButton.Click
        Dim success As Boolean
        Dim answer As myMsgBoxAnswer
        answer = frmMain.myMsgBox("Are you sure you want to" & vbCrLf & "reset the Long Term Factors?", myMsgBoxType.YesNo)
        If answer = myMsgBoxAnswer.Yes Then
            success = frmEthernet.ResetLambdaCorrectionArray(0, arrayData.loadPoints, 0, arrayData.rpmPoints)
            If success Then
                success = frmEthernet.ReadAfrCorrectionArray
                If success Then
                    LoadData()
                    updateCursor(True)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Scales the base fuel table by the long-term factors inside the selected rectangle, writes
    ''' that region to the ECU, clears its factors there and re-reads both tables.
    ''' </summary>
    Private Sub ApplySelectedButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ApplySelectedButton.Click
        If FindMaxMinSelectedRegion() Then
            Dim answer As myMsgBoxAnswer
            answer = frmMain.myMsgBox("Are you sure you want to " & vbCrLf & " apply the Long Term Factors " & vbCrLf & " to the base fuel table?", myMsgBoxType.YesNo)
            If answer = myMsgBoxAnswer.Yes Then
                ' Snapshots of the calibrated and raw fuel arrays, taken before the loop changes
                ' them, let a failed write or reset put the local table back.
                Dim savedCal As Array = DirectCast(arrayData.fuel.cal.Clone(), Array)
                Dim savedRaw As Array = DirectCast(arrayData.fuel.raw.Clone(), Array)
                For row As Integer = selectedRowMin To selectedRowMax
                    For col As Integer = selectedColMin To selectedColMax
                        ' The factor is the same percentage LoadData displays, divided by 100: a
                        ' cal of 5.0 with raw correction 10 becomes 5.0 * 102.0 / 100 = 5.1.
                        arrayData.fuel.cal(col, row) = arrayData.fuel.cal(col, row) * ((1000 + arrayData.lambdaCorrectionArray(col, row) * 2) / 10) / 100
                        ' The raw ECU value is recomputed from the new cal so the two arrays stay
                        ' consistent before the write.
                        arrayData.fuel.raw(col, row) = FuelTimeToEcuUnits(arrayData.fuel.cal(col, row))
                    Next
                Next

                Dim success As Boolean
                success = frmEthernet.WriteFuelArray(selectedRowMin, selectedRowMax, selectedColMin, selectedColMax)
                If success Then
                    ' Factors are reset only after the fuel write succeeds, so a correction is
                    ' never cleared without its effect being stored in the fuel table.
                    success = frmEthernet.ResetLambdaCorrectionArray(selectedRowMin, selectedRowMax, selectedColMin, selectedColMax)
                    If success Then
                        success = frmEthernet.ReadAfrCorrectionArray
                        If success Then
                            success = frmEthernet.ReadFuelArray
                            If success Then
                                LoadData()
                                ' The fuel grid form is refreshed only when visible, so an open
                                ' fuel table shows the new values at once.
                                If frmMain.frmFuelGrid.Visible Then
                                    frmMain.frmFuelGrid.LoadData()
                                End If
                            End If
                        End If
                    Else
                        ' Restoring covers failed writes and resets only; if one of the later
                        ' reads fails, the local arrays keep the scaled values.
                        RestoreFuelTable(savedCal, savedRaw)
                    End If
                Else
                    RestoreFuelTable(savedCal, savedRaw)
                End If
            End If
        Else
            frmMain.myMsgBox("Nothing Selected!", myMsgBoxType.Ok)
        End If

    End Sub

    ''' <summary>
    ''' Same sequence as ApplySelectedButton_Click but over every cell of the table.
    ''' </summary>
    Private Sub ApplyButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ApplyButton.Click

        Dim answer As myMsgBoxAnswer
        answer = frmMain.myMsgBox("Are you sure you want to " & vbCrLf & " apply the Long Term Factors " & vbCrLf & " to the base fuel table?", myMsgBoxType.YesNo)
        If answer = myMsgBoxAnswer.Yes Then
            Dim savedCal As Array = DirectCast(arrayData.fuel.cal.Clone(), Array)
            Dim savedRaw As Array = DirectCast(arrayData.fuel.raw.Clone(), Array)
            For row As Integer = 0 To arrayData.loadPoints
                For col As Integer = 0 To arrayData.rpmPoints
                    arrayData.fuel.cal(col, row) = arrayData.fuel.cal(col, row) * ((1000 + arrayData.lambdaCorrectionArray(col, row) * 2) / 10) / 100
                    arrayData.fuel.raw(col, row) = FuelTimeToEcuUnits(arrayData.fuel.cal(col, row))
                Next
            Next


            Dim success As Boolean
            ' The bounds come from the raw array itself: dimension 2 is the load (row) index and
            ' dimension 1 the rpm (column) index, matching the row-then-column argument order.
            success = frmEthernet.WriteFuelArray(0, UBound(arrayData.fuel.raw, 2), 0, UBound(arrayData.fuel.raw, 1))

            If success Then

                success = frmEthernet.ResetLambdaCorrectionArray(0, arrayData.loadPoints, 0, arrayData.rpmPoints)
                If success Then
                    success = frmEthernet.ReadAfrCorrectionArray
                    If success Then
                        success = frmEthernet.ReadFuelArray
                        If success Then
                            LoadData()
                            If frmMain.frmFuelGrid.Visible Then
                                frmMain.frmFuelGrid.LoadData()
                            End If
                        End If
                    End If
                Else
                    RestoreFuelTable(savedCal, savedRaw)
                End If
            Else
                RestoreFuelTable(savedCal, savedRaw)
            End If
        End If

    End Sub

    ''' <summary>
    ''' The snapshots have the same shape as the live arrays, so copying Length elements restores
    ''' every cell.
    ''' </summary>
    Private Sub RestoreFuelTable(ByVal savedCal As Array, ByVal savedRaw As Array)
        Array.Copy(savedCal, arrayData.fuel.cal, savedCal.Length)
        Array.Copy(savedRaw, arrayData.fuel.raw, savedRaw.Length)
    End Sub
    ''' <summary>
    ''' Repaints the red corners only when any of the four live lookup indices has changed, or when
    ''' forced after a reload; the marker position is recomputed on every call.
    ''' </summary>
    Public Sub updateCursor(Optional ByVal forceUpdataFlag As Boolean = False)
        Dim updateFlag As Boolean
        If cursorCurrent.loadIndexHigh = realTimeData.lookupLoad2 And cursorCurrent.loadIndexLow = realTimeData.lookupLoad1 And cursorCurrent.rpmIndexHigh = realTimeData.lookupRpm2 And cursorCurrent.rpmIndexLow = realTimeData.lookupRpm1 Then
            updateFlag = False
        Else
            updateFlag = True
        End If
        If updateFlag Or forceUpdataFlag Then
            ' The old corners are set back to marker colour 0 before the stored indices change,
            ' then the new corners are painted red.
            HighlightGrid(cursorCurrent, True)
            cursorCurrent.loadIndexLow = realTimeData.lookupLoad1
            cursorCurrent.loadIndexHigh = realTimeData.lookupLoad2
            cursorCurrent.rpmIndexLow = realTimeData.lookupRpm1
            cursorCurrent.rpmIndexHigh = realTimeData.lookupRpm2
            HighlightGrid(cursorCurrent, False)
        End If
        updateCursorDot()
    End Sub

    ''' <summary>
    ''' Colours the four cells at the low and high rpm and load indices, which are the corners used
    ''' for the current table lookup; it does nothing while setupFlag is set.
    ''' </summary>
    Private Sub HighlightGrid(ByVal cursor As cursorDataType, ByVal backGroundFlag As Boolean)
        If Not setupFlag Then
            Me.SuspendLayout()
            If backGroundFlag Then
                Grid.Item(cursor.rpmIndexLow, cursor.loadIndexLow).Style.BackColor = FuelArrayMarkerColor(0)
                Grid.Item(cursor.rpmIndexHigh, cursor.loadIndexLow).Style.BackColor = FuelArrayMarkerColor(0)
                Grid.Item(cursor.rpmIndexLow, cursor.loadIndexHigh).Style.BackColor = FuelArrayMarkerColor(0)
                Grid.Item(cursor.rpmIndexHigh, cursor.loadIndexHigh).Style.BackColor = FuelArrayMarkerColor(0)
            Else
                Grid.Item(cursor.rpmIndexLow, cursor.loadIndexLow).Style.BackColor = Color.Red
                Grid.Item(cursor.rpmIndexHigh, cursor.loadIndexLow).Style.BackColor = Color.Red
                Grid.Item(cursor.rpmIndexLow, cursor.loadIndexHigh).Style.BackColor = Color.Red
                Grid.Item(cursor.rpmIndexHigh, cursor.loadIndexHigh).Style.BackColor = Color.Red
            End If
            Me.ResumeLayout()
        End If

    End Sub

    ''' <summary>
    ''' Draws a blue X spanning 10 pixels, centred on the marker, only while the ECU is online, and
    ''' the staged-fuel border lines computed by updateCursorDot.
    ''' </summary>
    Private Sub Grid_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Grid.Paint
        If ecuOnline Then
            e.Graphics.DrawLine(PenB2, cursorDotX - 5, cursorDotY - 5, cursorDotX + 5, cursorDotY + 5)
            e.Graphics.DrawLine(PenB2, cursorDotX - 5, cursorDotY + 5, cursorDotX + 5, cursorDotY - 5)
        End If
        If engineData.stagedEnable > 0 Then
            If drawStagedBordersFlag Then
                With e.Graphics
                    If stagedBorderDrawLoadLine Then
                        .DrawLine(PenBlack2, stagedBorderX(0), stagedBorderY(0), stagedBorderX(1), stagedBorderY(0))
                    End If
                    If stagedBorderDrawRpmLine Then
                        .DrawLine(PenBlack2, stagedBorderX(1), stagedBorderY(0), stagedBorderX(1), stagedBorderY(1))
                    End If
                End With
            End If
        End If

    End Sub


    ''' <summary>
    ''' Places the live marker inside the grid by interpolating the current rpm and load between the
    ''' stored corner indices, then recomputes the staged-fuel border; Refresh at the end repaints
    ''' the grid so Grid_Paint draws both.
    ''' </summary>
    Private Sub updateCursorDot()

        Dim horizontalOffset As Single
        Dim verticalOffset As Single
        Dim loadVal As Single
        With Grid
            ' Column 2 and row 2 stand in for every column width and row height, which relies on
            ' GridMove giving all columns the same width.
            Dim horizontalBuffer As Single = .Columns(2).Width
            Dim verticalBuffer As Single = .Rows(2).Height

            Dim xSnap As Single = .RowHeadersWidth + horizontalBuffer * (cursorCurrent.rpmIndexLow + 1)
            Dim ySnap As Single = .ColumnHeadersHeight + verticalBuffer * (cursorCurrent.loadIndexLow + 1)

            Dim cellDisplayRec As System.Drawing.Rectangle
            ' The reference cell is the next column and row when they exist; at the last column or
            ' row the current one is used, with the half-cell offsets changed so the start point
            ' is the same.
            If cursorCurrent.rpmIndexLow + 1 < .ColumnCount And cursorCurrent.loadIndexLow + 1 < .RowCount Then
                cellDisplayRec = .GetCellDisplayRectangle(cursorCurrent.rpmIndexLow + 1, cursorCurrent.loadIndexLow + 1, True)
                ' The right edge of column low+1 minus one and a half widths is the centre of
                ' column rpmIndexLow.
                xSnap = cellDisplayRec.Left + cellDisplayRec.Width - 3 * horizontalBuffer / 2
                ySnap = cellDisplayRec.Top + cellDisplayRec.Height - verticalBuffer / 2
            ElseIf cursorCurrent.rpmIndexLow + 1 >= .ColumnCount And cursorCurrent.loadIndexLow + 1 < .RowCount Then
                cellDisplayRec = .GetCellDisplayRectangle(cursorCurrent.rpmIndexLow, cursorCurrent.loadIndexLow + 1, True)
                xSnap = cellDisplayRec.Left + cellDisplayRec.Width - 1 * horizontalBuffer / 2
                ySnap = cellDisplayRec.Top + cellDisplayRec.Height - verticalBuffer / 2
            ElseIf cursorCurrent.rpmIndexLow + 1 < .ColumnCount And cursorCurrent.loadIndexLow + 1 >= .RowCount Then
                cellDisplayRec = .GetCellDisplayRectangle(cursorCurrent.rpmIndexLow + 1, cursorCurrent.loadIndexLow, True)
                xSnap = cellDisplayRec.Left + cellDisplayRec.Width - 3 * horizontalBuffer / 2
                ySnap = cellDisplayRec.Top + cellDisplayRec.Height + verticalBuffer / 2
            Else
                cellDisplayRec = .GetCellDisplayRectangle(cursorCurrent.rpmIndexLow, cursorCurrent.loadIndexLow, True)
                xSnap = cellDisplayRec.Left + cellDisplayRec.Width - 1 * horizontalBuffer / 2
                ySnap = cellDisplayRec.Top + cellDisplayRec.Height + verticalBuffer / 2
            End If

            Dim rpmVal As Single = realTimeData.rpm.cal
            Dim rpmLowVal As Single = arrayData.rpmArray(cursorCurrent.rpmIndexLow)
            Dim rpmHighVal As Single = arrayData.rpmArray(cursorCurrent.rpmIndexHigh)

            ' Equal breakpoints would divide by zero, so no horizontal offset is applied;
            ' otherwise rpm 2250 between breakpoints 2000 and 2500 moves the marker half a column
            ' to the right.
            If rpmLowVal = rpmHighVal Then
                horizontalOffset = 0
            Else
                horizontalOffset = (rpmVal - rpmLowVal) / (rpmHighVal - rpmLowVal) * horizontalBuffer
                ' GetCellDisplayRectangle returns an empty rectangle for a cell that is not on
                ' screen, so an X of 0 means the reference cell is scrolled away.
                If cellDisplayRec.X = 0 Then
                    horizontalOffset = -xSnap + 5
                End If
            End If
            xSnap += horizontalOffset
            'End rpm scaling

            Dim loadLowVal As Single
            Dim loadHighVal As Single

            ' Live load is scaled to the units held in loadArray: TPS by 10, MAP and MAF by 100.
            Select Case engineData.loadType
                Case LOAD_TYPE_TPS
                    loadVal = realTimeData.tps.cal * 10

                Case LOAD_TYPE_MAP
                    loadVal = realTimeData.map.cal * 100 'enough 100* resolution to use F2 format

                Case LOAD_TYPE_MAF
                    loadVal = realTimeData.mafLoad.cal * 100 'enough 100* resolution to use F2 format
            End Select
            ' Grid rows run in the reverse order of loadArray, so row index i reads
            ' loadArray(UBound - i).
            loadLowVal = arrayData.loadArray(UBound(arrayData.loadArray, 1) - cursorCurrent.loadIndexLow)
            loadHighVal = arrayData.loadArray(UBound(arrayData.loadArray, 1) - cursorCurrent.loadIndexHigh)
            If loadHighVal = loadLowVal Then
                verticalOffset = -verticalBuffer
            Else
                ' At loadVal equal to loadHighVal the offset is 0 and at loadLowVal it is one full
                ' row upward; equal breakpoints take the full upward step.
                verticalOffset = -(loadVal - loadHighVal) / (loadLowVal - loadHighVal) * verticalBuffer
            End If
            ySnap += verticalOffset

            'End loadScaling

            If cellDisplayRec.X < 2 Then
                cursorDotX = -10
            Else
                cursorDotX = xSnap
            End If

            If cellDisplayRec.Y < 2 Then
                cursorDotY = -10
            Else
                cursorDotY = ySnap
            End If

            'staged  ===============================================

            If engineData.stagedEnable > 0 Then
                Dim rpmIndex As Integer
                Dim loadIndex As Integer
                ' A staged rpm index past the last breakpoint uses the previous column and drops
                ' the vertical line; a load index past the last breakpoint uses row 0 and drops
                ' the horizontal line.
                If engineData.stagedRpmIndex > UBound(arrayData.rpmArray) Then
                    rpmIndex = engineData.stagedRpmIndex - 1
                    stagedBorderDrawRpmLine = False
                Else
                    stagedBorderDrawRpmLine = True
                    rpmIndex = engineData.stagedRpmIndex
                End If
                If engineData.stagedLoadIndex > UBound(arrayData.loadArray) Then
                    loadIndex = 0
                    stagedBorderDrawLoadLine = False
                Else
                    stagedBorderDrawLoadLine = True
                    loadIndex = engineData.stagedLoadIndex
                End If

                cellDisplayRec = .GetCellDisplayRectangle(rpmIndex, loadIndex, True)
                ' An empty rectangle means the staged cell is scrolled out of view, so no border
                ' is drawn.
                If cellDisplayRec.Height = 0 Or cellDisplayRec.Width = 0 Then
                    drawStagedBordersFlag = False
                Else
                    drawStagedBordersFlag = True
                    ' The horizontal line starts one column width left of the grid's left edge and
                    ' ends at the staged cell's left edge, at the bottom of the staged row.
                    stagedBorderX(0) = Grid.Left - horizontalBuffer
                    stagedBorderY(0) = cellDisplayRec.Y + verticalBuffer
                    stagedBorderX(1) = cellDisplayRec.X
                    If stagedBorderDrawRpmLine = False Then
                        ' Without a vertical line the horizontal one is extended one column
                        ' further right; without a horizontal line its y is moved up to the top of
                        ' the staged cell.
                        stagedBorderX(1) += horizontalBuffer
                    End If
                    If stagedBorderDrawLoadLine = False Then
                        stagedBorderY(0) -= verticalBuffer
                    End If
                    ' The vertical line runs down to the bottom of the last load row, or to the
                    ' grid's bottom edge when that row is not displayed.
                    cellDisplayRec = .GetCellDisplayRectangle(rpmIndex, UBound(arrayData.loadArray), True)
                    If cellDisplayRec.Height = 0 Or cellDisplayRec.Width = 0 Then
                        stagedBorderY(1) = Grid.Bottom
                    Else
                        stagedBorderY(1) = cellDisplayRec.Y + verticalBuffer
                    End If
                End If
            End If

            'End staged  ===============================================

            Me.Refresh()
        End With
    End Sub

    Private Sub menuEnableLtf_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuEnableLtf.Click
        EnableDisableLtf(True)
    End Sub

    Private Sub menuDisableLtf_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuDisableLtf.Click
        EnableDisableLtf(False)
    End Sub


    ''' <summary>
    ''' Sets the flag to 0 (enabled) or 255 (disabled) for every cell in the selected rectangle,
    ''' then writes the flag array and reloads the grid.
    ''' </summary>
    Private Sub EnableDisableLtf(ByVal flag As Boolean)
        If FindMaxMinSelectedRegion() Then
            For row As Integer = selectedRowMin To selectedRowMax
                For col As Integer = selectedColMin To selectedColMax
                    If flag = False Then
                        arrayData.lambdaCorrectionFlagArray(col, row) = 255
                    Else
                        arrayData.lambdaCorrectionFlagArray(col, row) = 0
                    End If
                Next
            Next
        End If
        ' The write, reload and cursor redraw run even when nothing is selected, in which case the
        ' flag array is sent unchanged.
        Call frmEthernet.WriteLambdaCorrectionFlagArray()
        LoadData()
        updateCursor(True)
    End Sub

    ''' <summary>
    ''' Bounds of the last selection, filled by FindMaxMinSelectedRegion and read by the reset,
    ''' apply and enable handlers.
    ''' </summary>
    Private selectedRowMax, selectedRowMin, selectedColMax, selectedColMin As Integer
    ''' <summary>
    ''' Returns False when no cell is selected; otherwise it stores the smallest rectangle holding
    ''' every selected cell, so selecting row 2 column 3 and row 5 column 1 gives rows 2 to 5 and
    ''' columns 1 to 3, and a non-contiguous selection is widened to that full rectangle.
    ''' </summary>
    Private Function FindMaxMinSelectedRegion() As Boolean
        If Grid.GetCellCount(DataGridViewElementStates.Selected) = 0 Then
            Return False
        End If

        ' The first selected cell seeds all four bounds, so a single selection gives a one-cell
        ' rectangle.
        selectedRowMax = Grid.SelectedCells(0).RowIndex
        selectedRowMin = Grid.SelectedCells(0).RowIndex
        selectedColMax = Grid.SelectedCells(0).ColumnIndex
        selectedColMin = Grid.SelectedCells(0).ColumnIndex


        If Grid.GetCellCount(DataGridViewElementStates.Selected) >= 2 Then
            For x As Integer = 1 To Grid.GetCellCount(DataGridViewElementStates.Selected) - 1
                Dim r As Integer = Grid.SelectedCells(x).RowIndex
                Dim c As Integer = Grid.SelectedCells(x).ColumnIndex

                If selectedRowMax < r Then
                    selectedRowMax = r
                End If
                If selectedRowMin > r Then
                    selectedRowMin = r
                End If
                If selectedColMax < c Then
                    selectedColMax = c
                End If
                If selectedColMin > c Then
                    selectedColMin = c
                End If

            Next
        End If

        Return True
    End Function

End Class
