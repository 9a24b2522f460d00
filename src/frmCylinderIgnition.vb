''' <summary>
''' Edits per-coil ignition timing compensation: a four-column input axis (RPM, TPS or MAP, chosen
''' in the combo box) and eight one-row grids of degree offsets, one per coil, all held in
''' frmGlobal.engineData. SetupFrame builds the controls in the constructor. SetupWindow restores
''' the saved placement and calls loadData, which fills the grids and then calls setupEnables to
''' colour and enable them. A cell edit runs BeginEdit, which records the selected column span in
''' selectedColMin/selectedColMax, and then EndEdit, which converts and stores the typed value
''' across that span and calls frmEthernet.WriteCylinderComp. The smoothing menu uses gridWithFocus
''' to choose which grid to interpolate, and setupFlag holds back layout and engine-data writes
''' until SetupWindow has run.
''' </summary>
Public Class frmCylinderIgnition
    ''' <summary>
    ''' Index into frmGlobal.saveWindow for this form's stored bounds, open state and window state.
    ''' </summary>
    Private windowNumber As Int32
    ''' <summary>
    ''' True until SetupWindow runs; while it is set, Resize does no layout and the enable checkbox
    ''' and input combo handlers do not change engine data.
    ''' </summary>
    Private setupFlag As Boolean = True
    Private inputLabel As Label                         ' Input
    Private inputCombo As MyComboBox
    Private inputGrid As simpleGrid
    ''' <summary>
    ''' Eight labels and grids, indices 0 to 7, one per coil; grid i shows
    ''' cylinderCompIgnitionValueArray(column, i) and carries Tag i.
    ''' </summary>
    Private compLabel(7) As Label
    Private compGrid(7) As simpleGrid
    Private gridWithFocus As Byte ' 0=no grid, 1=input, 2-9=coil 1-8
    Private compEnable As CheckBox

    ''' <summary>
    ''' Values for gridWithFocus; each INJ_n_GRID equals the coil grid index plus 2, so INJ_1_GRID
    ''' is compGrid(0) and INJ_8_GRID is compGrid(7).
    ''' </summary>
    Private Const NO_GRID As Int32 = 0
    Private Const INPUT_GRID As Int32 = 1
    Private Const INJ_1_GRID As Int32 = 2
    Private Const INJ_2_GRID As Int32 = 3
    Private Const INJ_3_GRID As Int32 = 4
    Private Const INJ_4_GRID As Int32 = 5
    Private Const INJ_5_GRID As Int32 = 6
    Private Const INJ_6_GRID As Int32 = 7
    Private Const INJ_7_GRID As Int32 = 8
    Private Const INJ_8_GRID As Int32 = 9

    ''' <summary>
    ''' Inclusive column span of the selection, set by the FindMaxMin routines at begin edit or
    ''' smoothing and read by the next end edit or smoothing; every column from min to max is
    ''' written, including unselected columns in between.
    ''' </summary>
    Private selectedColMax As Int32
    Private selectedColMin As Int32
    ''' <summary>
    ''' Set while a mouse button is held on a coil grid; a begin edit raised during that time skips
    ''' the white highlight and the span calculation, so the span from the last calculation stays in
    ''' place.
    ''' </summary>
    Private delayBeginEditFlag As Boolean
    Private myLabel As Label

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        Me.Text = "Cylinder Compensation - Ignition"

        windowNumber = quateTra.FormWindowNumber.cylinderIgnitionW
        ' windowNumber must be set before the first SetupWindow or close, and the controls are
        ' built here so they exist before any of their handlers can run.
        SetupFrame()

        Me.gridWithFocus = NO_GRID
        Me.delayBeginEditFlag = False

    End Sub

    Private Sub frmActivated(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles MyBase.Activated

        ' Records this window as the focused one in frmGlobal; deactivation resets it to none.
        frmGlobal.windowWithFocus = FormWindowNumber.cylinderIgnitionW

    End Sub

    Private Sub frmDeactivate(ByVal sender As System.Object, ByVal e As System.EventArgs) _
       Handles MyBase.Deactivate

        frmGlobal.windowWithFocus = FormWindowNumber.none

    End Sub

    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) _
       Handles MyBase.FormClosing


        ' Only a user close marks the window as closed in the saved state; the window state is
        ' saved for every close reason.
        If e.CloseReason = CloseReason.UserClosing Then
            frmGlobal.saveWindow(windowNumber).open = False
        End If

        frmGlobal.saveWindow(windowNumber).windowState = WindowState

        ' With overrideDisposeFlag set the close is cancelled and the form is only hidden, so the
        ' same instance and its grids remain for a later SetupWindow.
        If frmGlobal.overrideDisposeFlag = True Then
            e.Cancel = True
            Visible = False
        End If

    End Sub

    Public Sub SetupWindow()

        frmGlobal.saveWindow(windowNumber).open = True
        ' Saved bounds are applied only while the form is in normal state, and the saved window
        ' state is applied after them, so a form that opens maximized still has its normal bounds
        ' for when it is restored.
        If WindowState = FormWindowState.Normal Then
            Top = frmGlobal.saveWindow(windowNumber).top
            Left = frmGlobal.saveWindow(windowNumber).left
            Width = frmGlobal.saveWindow(windowNumber).width
            Height = frmGlobal.saveWindow(windowNumber).height
        End If
        WindowState = frmGlobal.saveWindow(windowNumber).windowState
        ' Cleared before loadData, so from here on the enable checkbox and input combo handlers
        ' act on changes; each one writes only when the control differs from the stored value.
        setupFlag = False

        loadData()
        Me.Visible = True
        ' Clears any cell selection left over from loading, so no grid starts with a highlighted
        ' range.
        inputGrid.ClearSelection()
        Dim row As Int32
        For row = 0 To UBound(compGrid)
            compGrid(row).ClearSelection()
        Next row
        MoveGridFrame()


    End Sub

    Public Sub setupEnables()
        Dim color As System.Drawing.Color
        ' The checkbox mirrors the enable byte: any value above 0 checks it.
        If frmGlobal.engineData.cylinderCompIgnitionEnable > 0 Then
            Me.compEnable.Checked = True
        Else
            Me.compEnable.Checked = False
        End If

        ' Refreshes frmGlobal.numberOfCoilsAndInjectors, which decides below how many coil grids
        ' are usable.
        frmGlobal.computeNumberOfCoilsAndInjectors()

        Dim i As Int32
        ' For each grid: all are disabled when compensation is off; otherwise grids with an index
        ' below the coil count are enabled, except that distributor ignition leaves only grid 0.
        ' Example: with 4 coils, a non-distributor system enables grids 0 to 3 and greys 4 to 7,
        ' while a distributor enables grid 0 only.
        For i = 0 To UBound(Me.compGrid)
            ' Find active grid
            If frmGlobal.engineData.cylinderCompIgnitionEnable = 0 Then
                color = frmGlobal.DISABLE_COLOR
                Me.compGrid(i).Enabled = False
            Else
                If i < frmGlobal.numberOfCoilsAndInjectors Then
                    color = System.Drawing.Color.Aquamarine
                    If frmGlobal.engineData.ignitionType = frmGlobal.IGNITION_SYSTEM_TYPE_DISTRIBUTOR Then
                        If i = 0 Then
                            Me.compGrid(i).Enabled = True
                        Else
                            color = frmGlobal.DISABLE_COLOR
                            Me.compGrid(i).Enabled = False
                        End If
                    Else
                        Me.compGrid(i).Enabled = True
                    End If
                Else
                    color = frmGlobal.DISABLE_COLOR
                    Me.compGrid(i).Enabled = False
                End If
            End If

            Dim j As Int32
            ' The chosen colour goes on each cell of the single row, because the Enabled setting
            ' alone does not recolour the cells.
            For j = 0 To Me.compGrid(i).ColumnCount - 1
                Me.compGrid(i).Item(j, 0).Style.BackColor = color
            Next j
        Next i

        ' The input axis is sky blue when compensation is on and grey when off, the same colours
        ' inputGridEndEdit restores after an edit.
        If frmGlobal.engineData.cylinderCompIgnitionEnable = 0 Then
            color = frmGlobal.DISABLE_COLOR
        Else
            color = System.Drawing.Color.SkyBlue
        End If
        Dim k As Int32
        For k = 0 To Me.inputGrid.ColumnCount - 1
            inputGrid.Item(k, 0).Style.BackColor = color
        Next k


    End Sub

    Public Sub loadData()
        Dim i As Int32, j As Int32
        Dim l As Byte

        ' The items are replaced with three labels in type order, so SelectedIndex equals
        ' cylinderCompIgnitionType; the MAP label says psi when systemPressureType is 0 and kPa
        ' otherwise.
        Me.inputCombo.items.Clear()
        Me.inputCombo.items.Add("RPM")
        Me.inputCombo.items.Add("TPS (%)")
        If frmGlobal.engineData.systemPressureType = 0 Then
            Me.inputCombo.items.Add("MAP (psi)")
        Else
            Me.inputCombo.items.Add("MAP (kPa)")
        End If

        Me.inputCombo.SelectedIndex = frmGlobal.engineData.cylinderCompIgnitionType

        ' Each stored axis breakpoint is converted from ECU units for display, MAP to pressure and
        ' TPS to percent with one decimal and RPM as a whole number; an unknown type shows a
        ' message once per breakpoint.
        For i = 0 To UBound(frmGlobal.engineData.cylinderCompIgnitionInputArray)
            l = frmGlobal.engineData.cylinderCompIgnitionType

            If l = frmGlobal.CYLINDER_COMP_IGNITION_TYPE_MAP Then
                Me.inputGrid.Item(i, 0).Value = frmGlobal.EcuUnitsToPressure(frmGlobal.engineData.cylinderCompIgnitionInputArray(i)).ToString("F1")
            ElseIf l = frmGlobal.CYLINDER_COMP_IGNITION_TYPE_RPM Then
                Me.inputGrid.Item(i, 0).Value = (frmGlobal.engineData.cylinderCompIgnitionInputArray(i)).ToString("F0")
            ElseIf l = frmGlobal.CYLINDER_COMP_IGNITION_TYPE_TPS Then
                Me.inputGrid.Item(i, 0).Value = frmGlobal.EcuUnitsToPercent(frmGlobal.engineData.cylinderCompIgnitionInputArray(i)).ToString("F1")
            Else
                MsgBox("bad data")
            End If
        Next i

        ' setup compensation factor
        For i = 0 To UBound(frmGlobal.engineData.cylinderCompIgnitionValueArray, 1)
            For j = 0 To UBound(frmGlobal.engineData.cylinderCompIgnitionValueArray, 2)
                Me.compGrid(j).Item(i, 0).Value = frmGlobal.EcuUnitsToAngle(frmGlobal.engineData.cylinderCompIgnitionValueArray(i, j)).ToString("F1")
            Next j
        Next i

        ' Colouring runs after the values are filled, so the grids follow the loaded enable flag
        ' and coil count.
        setupEnables()

    End Sub

    Public Sub SaveFormPosition()

        ' Bounds are stored only in normal state, so a maximized or minimized size never replaces
        ' the saved normal bounds.
        If WindowState = FormWindowState.Normal Then
            frmGlobal.saveWindow(windowNumber).top = Top
            frmGlobal.saveWindow(windowNumber).left = Left
            frmGlobal.saveWindow(windowNumber).width = Width
            frmGlobal.saveWindow(windowNumber).height = Height
        End If

    End Sub

    Protected Overrides Function ProcessDialogChar(ByVal charCode As Char) As Boolean

        Return MyBase.ProcessDialogChar(charCode)
    End Function

    Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)

        MyBase.OnKeyPress(e)


    End Sub

    Private Sub frm_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles MyBase.Resize

        ' Layout waits until SetupWindow has cleared setupFlag; SetupFrame and SetupWindow call
        ' MoveGridFrame directly.
        If setupFlag = False Then
            MoveGridFrame()
        End If

    End Sub

    Private Sub frm_ResizeEnd(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles MyBase.ResizeEnd

        ' Placement is saved once at the end of a drag resize rather than on every Resize event.
        SaveFormPosition()
        Refresh()
    End Sub

    Private Sub MoveGridFrame()

        ' Layout is recomputed from fixed offsets and the current client width, so it can be
        ' repeated on every resize.
        compEnable.Location = New Point(10, 20)

        With inputCombo
            .Width = 100
            .Location = New Point(100, 20)
        End With

        With inputGrid
            .Location = New Point(100, Me.inputCombo.Bottom + 10)
            ' The input grid spans the client width minus 120 pixels and is one row tall; the
            ' columns share the width less 4 pixels, so a 520 pixel client area gives a 400 pixel
            ' grid and four 99 pixel columns.
            .Width = Me.ClientSize.Width - 120
            .Height = .Rows(0).Height

            Dim columnWidth As Single = (.Width - 4) / .ColumnCount

            Dim i As Int32
            For i = 0 To .ColumnCount - 1
                .Columns(i).Width = columnWidth
                Dim j As Int32
                For j = 0 To .RowCount - 1
                    .Item(i, j).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                Next j
            Next i
        End With

        ' LabelToTextBoxOffset lines the label text up with the grid row.
        Me.inputLabel.Location = New System.Drawing.Point(10, inputGrid.Top + LabelToTextBoxOffset)

        Dim index As Int32
        ' Each coil grid copies the input grid's width and height, so its columns line up under
        ' the input axis columns.
        For index = 0 To UBound(Me.compGrid)
            With compGrid(index)
                .Width = inputGrid.Width
                .Height = Me.inputGrid.Height
                Dim columnWidth As Single = (.Width - 4) / .ColumnCount
                Dim i As Int32, j As Int32
                For i = 0 To .ColumnCount - 1
                    .Columns(i).Width = columnWidth
                    For j = 0 To .RowCount - 1
                        .Item(i, j).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    Next j
                Next i
            End With
        Next index

        ' Coil grids stack 20 pixels below the input grid and 10 pixels apart, each placed from
        ' the bottom of the previous one, so the loop must run in index order.
        compGrid(0).Location = New System.Drawing.Point(inputGrid.Left, Me.inputGrid.Bottom + 20)
        compLabel(0).Location = New Point(10, Me.inputGrid.Bottom + 20)
        For i As Int32 = 1 To UBound(Me.compGrid)
            compGrid(i).Location = New Point(compGrid(i - 1).Left, compGrid(i - 1).Bottom + 10)
            compLabel(i).Location = New Point(10, compGrid(i - 1).Bottom + 10 + LabelToTextBoxOffset)
        Next i

        ' The sign note sits 15 pixels below the last coil grid.
        Me.myLabel.Location = New Point(compGrid(7).Left, compGrid(7).Bottom + 15)

    End Sub

    Private Sub SetupFrame()
        Dim i As Int32

        ' enable and disable
        inputLabel = New Label
        ' Every control is created once here; MoveGridFrame later only positions and sizes them.
        Controls.Add(inputLabel)
        With inputLabel
            .Font = New System.Drawing.Font("Arial", fontSize8, System.Drawing.FontStyle.Regular)
            .Text = "Input Parameter"
            .AutoSize = True
        End With

        compEnable = New CheckBox
        Controls.Add(compEnable)
        With compEnable
            .AutoSize = True
            .Text = "Enable"
            .Font = New System.Drawing.Font("Arial", fontSize8, System.Drawing.FontStyle.Regular)
            AddHandler .CheckedChanged, AddressOf compEnableCheckChanged
        End With

        ' Find compensation type
        inputCombo = New MyComboBox         ' used to select the input parameter type (rpm, tps, map). 
        Controls.Add(inputCombo)
        With inputCombo
            .Width = 150
            .Font = New System.Drawing.Font("Arial", fontSize8, System.Drawing.FontStyle.Regular)
            .MyFormatFlag = TextFormatFlags.HorizontalCenter
            ' These starting items are replaced by loadData with unit-specific labels.
            For i = 0 To UBound(frmGlobal.cylinderCompIgnitionTypeArray)
                .Items.Add(cylinderCompIgnitionTypeArray(i).ToString)
            Next i
            AddHandler .SelectedIndexChanged, AddressOf inputComboSelectedIndexChanged
        End With


        ' setup the input parameter grid
        inputGrid = New simpleGrid
        Controls.Add(inputGrid)
        With inputGrid
            .Font = New System.Drawing.Font("Arial", fontSize8, System.Drawing.FontStyle.Regular)
            .RowCount = 1
            ' Four columns match the four axis breakpoints that setupChannelDefaults writes.
            .ColumnCount = 4
            .RowHeadersVisible = False
            .ColumnHeadersVisible = False
            .Visible = True
            .ScrollBars = ScrollBars.None
            .ClearSelection() ' no initially selected cell
            AddHandler .GotFocus, AddressOf inputGridGotFocus
            AddHandler .CellBeginEdit, AddressOf inputGridBeginEdit
            AddHandler .CellEndEdit, AddressOf inputGridEndEdit
            .TabIndex = 5
        End With

        ' setup compensation factor grid coil label
        For i = 0 To UBound(compLabel)
            compLabel(i) = New Label
            Controls.Add(compLabel(i))
            With compLabel(i)
                .Font = New System.Drawing.Font("Arial", fontSize8, System.Drawing.FontStyle.Regular)
                .Text = "Coil #" & CStr(i + 1)
                .AutoSize = True
                .TabIndex = 10 + i
            End With
        Next i


        ' setup compensation factor grid
        For i = 0 To UBound(compGrid)
            compGrid(i) = New simpleGrid
            Controls.Add(compGrid(i))
            With compGrid(i)
                .Font = New System.Drawing.Font("Arial", fontSize8, System.Drawing.FontStyle.Regular)
                .RowCount = 1
                .ColumnCount = 4
                .RowHeadersVisible = False
                .ColumnHeadersVisible = False
                .Visible = True
                .ScrollBars = ScrollBars.None
                .ClearSelection() ' no initially selected cell
                ' Tag holds the grid index; the focus and edit handlers read it back to find the
                ' grid and the coil index of the value array.
                .Tag = i
                .EditMode = DataGridViewEditMode.EditOnKeystrokeOrF2
                AddHandler .GotFocus, AddressOf compGridGotFocus
                AddHandler .LostFocus, AddressOf compGridlostFocus
                AddHandler .CellBeginEdit, AddressOf compGridBeginEdit
                AddHandler .CellEndEdit, AddressOf compGridEndEdit
                AddHandler .MouseDown, AddressOf compGridMouseDown
                AddHandler .MouseUp, AddressOf compGridMouseUp
            End With
        Next i


        myLabel = New Label
        Controls.Add(myLabel)
        myLabel.Text = "Positive Degrees Advance Timing"
        myLabel.AutoSize = True
        MoveGridFrame()


    End Sub

    Private Sub clearGrids()
        ' clears selected regions for all grids beside the one with focus
        Dim inj As Int32
        ' Grid index inj corresponds to focus code inj plus 2, the same mapping compGridGotFocus
        ' uses.
        If gridWithFocus <> INPUT_GRID Then
            Me.inputGrid.ClearSelection()
        End If
        For inj = 0 To UBound(Me.compGrid)
            If gridWithFocus <> inj + 2 Then
                compGrid(inj).ClearSelection()
            End If
        Next inj
    End Sub


#Region "Comp Grid event handlers"

    Private Sub compGridMouseUp(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Releasing the button lets later begin edits highlight and measure the span again.
        delayBeginEditFlag = False
    End Sub

    Private Sub compGridMouseDown(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' we turn off the current cell highlight when a begin edit is generated from mouse_up.
        ' (If on has corrupts the highlighted range (ie. does not include all of the cells))
        delayBeginEditFlag = True
    End Sub

    Private Sub inputGridGotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs)
        gridWithFocus = INPUT_GRID
        ' Entering the input grid clears the selections in every coil grid, so only one grid shows
        ' a range.
        clearGrids()
    End Sub

    Private Sub compGridlostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ' A coil grid clears its own selection when it loses focus.
        Dim index As Int32 = CInt(CType(sender, simpleGrid).Tag)
        Me.compGrid(index).ClearSelection()

    End Sub

    Private Sub compGridGotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim index As Int32 = CInt(CType(sender, simpleGrid).Tag)
        ' The focus code is the grid's Tag plus 2; unlike the input grid, this handler does not
        ' clear the other grids.
        gridWithFocus = 2 + index
    End Sub

#End Region

    Private Sub compEnableCheckChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim value As Byte

        If setupFlag = False Then
            If compEnable.Checked Then
                value = 1
            Else
                value = 0
            End If
            ' Writes only when the box differs from the stored byte, so the Checked assignment in
            ' setupEnables sends nothing.
            If frmGlobal.engineData.cylinderCompIgnitionEnable <> value Then
                frmGlobal.engineData.cylinderCompIgnitionEnable = value
                frmEthernet.WriteCylinderComp()
                setupEnables()
                ' frmSetup also shows the ignition enables and is refreshed only while it is
                ' visible.
                If frmSetup.Visible Then
                    frmSetup.setupIgnitionEnables()
                End If
            End If
        End If
    End Sub

#Region "Input Grid Handlers"

    Private Sub inputComboSelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ' this event is generated by clicking on grid or selecting input parameter type.

        If setupFlag = False Then
            ' A new input type replaces the axis with that type's defaults before the write,
            ' because breakpoints in the old units would not fit the new input.
            If Me.inputCombo.SelectedIndex <> frmGlobal.engineData.cylinderCompIgnitionType Then
                ' update ecu
                frmGlobal.engineData.cylinderCompIgnitionType = inputCombo.SelectedIndex
                setupChannelDefaults()
                frmEthernet.WriteCylinderComp()
            End If
        End If
        ' Runs on every selection change, including during setup, so afterwards no grid has focus
        ' and smoothing reports no grid.
        gridWithFocus = NO_GRID
        clearGrids()
    End Sub

    Private Sub setupChannelDefaults()

        ' Writes breakpoints 0 to 3 in increasing order; MAP defaults are 6 to 14 when
        ' systemPressureType is 0 and 70 to 100 otherwise. loadData then redisplays the table.
        Select Case frmGlobal.engineData.cylinderCompIgnitionType
            Case CYLINDER_COMP_IGNITION_TYPE_MAP
                If frmGlobal.engineData.systemPressureType = 0 Then
                    frmGlobal.engineData.cylinderCompIgnitionInputArray(0) = PressureToEcuUnits(6)
                    frmGlobal.engineData.cylinderCompIgnitionInputArray(1) = PressureToEcuUnits(8)
                    frmGlobal.engineData.cylinderCompIgnitionInputArray(2) = PressureToEcuUnits(12)
                    frmGlobal.engineData.cylinderCompIgnitionInputArray(3) = PressureToEcuUnits(14)
                Else
                    frmGlobal.engineData.cylinderCompIgnitionInputArray(0) = PressureToEcuUnits(70)
                    frmGlobal.engineData.cylinderCompIgnitionInputArray(1) = PressureToEcuUnits(80)
                    frmGlobal.engineData.cylinderCompIgnitionInputArray(2) = PressureToEcuUnits(90)
                    frmGlobal.engineData.cylinderCompIgnitionInputArray(3) = PressureToEcuUnits(100)
                End If
            Case CYLINDER_COMP_IGNITION_TYPE_RPM
                frmGlobal.engineData.cylinderCompIgnitionInputArray(0) = 0
                frmGlobal.engineData.cylinderCompIgnitionInputArray(1) = 1000
                frmGlobal.engineData.cylinderCompIgnitionInputArray(2) = 2000
                frmGlobal.engineData.cylinderCompIgnitionInputArray(3) = 3000
            Case CYLINDER_COMP_IGNITION_TYPE_TPS
                frmGlobal.engineData.cylinderCompIgnitionInputArray(0) = PercentToEcuUnits(0)
                frmGlobal.engineData.cylinderCompIgnitionInputArray(1) = PercentToEcuUnits(25)
                frmGlobal.engineData.cylinderCompIgnitionInputArray(2) = PercentToEcuUnits(50)
                frmGlobal.engineData.cylinderCompIgnitionInputArray(3) = PercentToEcuUnits(100)
            Case Else
                MsgBox("Not Defined")
        End Select
        loadData()
    End Sub


    Private Function decodeEcuDataType(ByVal data As Int16) As String
        ' convert the ecu's input type to a string
        ' Comment: a string is returned just in case the data is not defined.

        Dim text As String = ""
        ' Formats a raw axis value for the current type, using the same formats as loadData; an
        ' unknown type falls back to the raw integer.
        Select Case frmGlobal.engineData.cylinderCompIgnitionType
            Case frmGlobal.CYLINDER_COMP_IGNITION_TYPE_MAP
                text = frmGlobal.EcuUnitsToPressure(data).ToString("F1")
            Case frmGlobal.CYLINDER_COMP_IGNITION_TYPE_RPM
                text = (data).ToString("F0")
            Case frmGlobal.CYLINDER_COMP_IGNITION_TYPE_TPS
                text = frmGlobal.EcuUnitsToPercent(data).ToString("F1")
            Case Else
                Debug.Print("Invalid Type")
                text = (data).ToString("F0")
        End Select

        Return text

    End Function

    Private Sub FindMaxMinSelectedRegionInput()
        Dim count As Int32     ' # of adjacent cells
        Dim index As Int32
        Dim newCol As Int32
        ' Scans every selected cell and keeps the smallest and largest column index; for example,
        ' selected columns 3 and 1 give min 1 and max 3. With nothing selected, the previous span
        ' is kept.
        count = inputGrid.GetCellCount(DataGridViewElementStates.Selected)
        If count <> 0 Then
            selectedColMax = inputGrid.SelectedCells(0).ColumnIndex
            selectedColMin = inputGrid.SelectedCells(0).ColumnIndex
            If count >= 2 Then
                For index = 1 To count - 1
                    newCol = inputGrid.SelectedCells(index).ColumnIndex
                    If selectedColMax < newCol Then
                        selectedColMax = newCol
                    End If
                    If selectedColMin > newCol Then
                        selectedColMin = newCol
                    End If
                Next index
            End If
        End If
    End Sub

    Private Sub inputGridBeginEdit(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs)

        ' The edited cell turns white and the span is taken from the selection at this point, for
        ' use by inputGridEndEdit.
        If delayBeginEditFlag = False Then
            Me.inputGrid.Item(e.ColumnIndex, e.RowIndex).Style.BackColor = Color.White
            FindMaxMinSelectedRegionInput()
        End If


    End Sub

    Private Sub inputGridEndEdit(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)

        Dim value As Single
        Dim index As Int32

        ' Restores the axis colour that begin edit replaced with white.
        If frmGlobal.engineData.cylinderCompIgnitionEnable = 0 Then
            inputGrid.Item(e.ColumnIndex, 0).Style.BackColor = frmGlobal.DISABLE_COLOR
        Else
            inputGrid.Item(e.ColumnIndex, 0).Style.BackColor = Color.SkyBlue
        End If

        ' The cell value is converted to Single; if that throws, the stored breakpoint is used
        ' instead and the span is narrowed to the edited column, so no other column is
        ' overwritten.
        Try
            value = inputGrid.Item(e.ColumnIndex, 0).Value
        Catch
            value = decodeEcuDataType(frmGlobal.engineData.cylinderCompIgnitionInputArray(e.ColumnIndex))
            selectedColMin = e.ColumnIndex : selectedColMax = e.ColumnIndex
        End Try

        ' Copy edited cell data to those not edited
        ' Find if any of the value were modified.
        For index = selectedColMin To selectedColMax
            ' The single typed value is tried at every column in the span, and each cell is
            ' re-shown from the stored array, so rejected entries revert. Example: axis 0, 1000,
            ' 2000, 3000 with columns 1 and 2 selected and 1500 typed; column 1 accepts it, and
            ' column 2 rejects it because 1500 is not above 1500.
            adjustInputArray(value, index, True)
            Me.inputGrid.Item(index, 0).Value = decodeEcuDataType(frmGlobal.engineData.cylinderCompIgnitionInputArray(index))
        Next index
        ' The whole table is sent once after all the columns are updated.
        frmEthernet.WriteCylinderComp()


    End Sub

    Private Sub adjustInputArray(ByVal value As Single, ByVal index As Int32, _
                               ByVal checkForIncreasingFlag As Boolean)

        Dim valueOKflag As Boolean = True
        ' Holds the last index, 3 for four breakpoints.
        Dim length As Int32 = UBound(frmGlobal.engineData.cylinderCompIgnitionInputArray)
        Dim data As Int16
        ' Converts to ECU units by type: RPM is clamped to 0 to 30000 and stored directly, TPS is
        ' clamped to 0 to 100 percent, and MAP goes unclamped to PressureToEcuUnits; an unknown
        ' type stores nothing.
        Select Case frmGlobal.engineData.cylinderCompIgnitionType
            Case CYLINDER_COMP_IGNITION_TYPE_MAP
                data = PressureToEcuUnits(value)
            Case CYLINDER_COMP_IGNITION_TYPE_RPM
                If value > 30000 Then value = 30000
                If value < 0 Then value = 0
                data = value
            Case CYLINDER_COMP_IGNITION_TYPE_TPS
                If value < 0 Then value = 0
                If value > 100 Then value = 100
                data = PercentToEcuUnits(value)
            Case Else
                Debug.Print("AdjustInputType: Undefined Case ")
                valueOKflag = False
        End Select


        Dim increasingFlag As Boolean
        If valueOKflag Then
            ' With checking on, the value must lie strictly between its stored neighbours; the
            ' first breakpoint only needs to be below the second and the last above the one
            ' before. Example: on axis 0, 1000, 2000, 3000, the value 500 at index 0 is accepted
            ' and 2500 at index 1 is rejected with a message.
            If checkForIncreasingFlag = True Then
                increasingFlag = False
                If index = 0 Then
                    ' check that new value is less than next value (better be increasing axis)
                    If data < frmGlobal.engineData.cylinderCompIgnitionInputArray(index + 1) Then
                        increasingFlag = True
                    End If
                ElseIf index = length Then
                    ' check that new value is greater than previous value
                    If data > frmGlobal.engineData.cylinderCompIgnitionInputArray(index - 1) Then
                        increasingFlag = True
                    End If
                Else
                    ' check that value is between previous and next value
                    If data > frmGlobal.engineData.cylinderCompIgnitionInputArray(index - 1) And _
                      data < frmGlobal.engineData.cylinderCompIgnitionInputArray(index + 1) Then
                        increasingFlag = True
                    End If
                End If
            Else
                ' Smoothing passes False and stores without the neighbour check.
                increasingFlag = True
            End If
            If increasingFlag Then
                frmGlobal.engineData.cylinderCompIgnitionInputArray(index) = data
            Else
                frmMain.myMsgBox("Input parameter axis must be increasing!", myMsgBoxType.Ok)
            End If
        End If

    End Sub

#End Region


#Region "Compensation Grid Handlers"

    Private Sub compGridBeginEdit(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs)

        ' Tag is read as a string and converted back to the grid index for the highlight and the
        ' span scan.
        Dim index_String As String = CType(sender, simpleGrid).Tag
        If delayBeginEditFlag = False Then
            compGrid(CInt(index_String)).Item(e.ColumnIndex, e.RowIndex).Style.BackColor = Color.White
            FindMaxMinSelectedRegionValue(index_String)
        End If

    End Sub

    Private Sub adjustCompArray(ByVal value As Single, ByVal col As Int32, ByVal index As Int32)

        Dim data As Int16
        ' Offsets are clamped to plus or minus 20 degrees before conversion, so 25 is stored as
        ' 20.
        If value < -20 Then value = -20
        If value > 20 Then value = 20
        data = AngleToEcuUnits(value)

        frmGlobal.engineData.cylinderCompIgnitionValueArray(col, index) = data
        ' The cell is rewritten from the stored ECU value, so it shows the value after clamping
        ' and unit conversion rather than the typed text.
        Me.compGrid(CInt(index)).Item(col, 0).Value = decodeEcuDataComp(frmGlobal.engineData.cylinderCompIgnitionValueArray(col, index))
    End Sub

    Private Function decodeEcuDataComp(ByVal data As Int16) As String
        Dim text As String

        text = frmGlobal.EcuUnitsToAngle(data).ToString("F1")
        Return text

    End Function

    Private Sub compGridEndEdit(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)

        Dim value As Single
        Dim index As Int32
        Dim index_String As String

        index_String = CType(sender, simpleGrid).Tag ' returns index of grid (0 to n)

        ' Restores the enabled colour that begin edit replaced with white.
        compGrid(CInt(index_String)).Item(e.ColumnIndex, 0).Style.BackColor = Color.Aquamarine

        Try
            ' If the conversion throws, the stored offset is reused and the span is narrowed to
            ' the edited column.
            value = compGrid(CInt(index_String)).Item(e.ColumnIndex, 0).Value
        Catch
            value = decodeEcuDataComp(frmGlobal.engineData.cylinderCompIgnitionValueArray(e.ColumnIndex, CInt(index_String)))
            selectedColMin = e.ColumnIndex : selectedColMax = e.ColumnIndex
        End Try


        ' Copy edited cell data to those not edited
        For index = selectedColMin To selectedColMax
            ' Copies the typed offset to each column in the span; offsets have no ordering rule.
            adjustCompArray(value, index, index_String)
        Next index
        frmEthernet.WriteCylinderComp()

    End Sub


    Private Sub FindMaxMinSelectedRegionValue(ByVal index As Byte)
        Dim count As Int32     ' # of adjacent cells
        Dim i As Int32
        Dim newCol As Int32
        ' Same scan as the input version, applied to one coil grid chosen by index.
        count = Me.compGrid(index).GetCellCount(DataGridViewElementStates.Selected)
        If count <> 0 Then
            selectedColMax = Me.compGrid(index).SelectedCells(0).ColumnIndex
            selectedColMin = Me.compGrid(index).SelectedCells(0).ColumnIndex
            If count >= 2 Then
                For i = 1 To count - 1
                    newCol = Me.compGrid(index).SelectedCells(i).ColumnIndex
                    If selectedColMax < newCol Then
                        selectedColMax = newCol
                    End If
                    If selectedColMin > newCol Then
                        selectedColMin = newCol
                    End If
                Next i
            End If
        End If

    End Sub

#End Region

    Private Sub menuSmooth_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuSmooth.Click
        smooth()
    End Sub

    Private Sub smooth()


        ' The focus code selects the grid, the span is recomputed from its current selection
        ' before interpolating, and the table is written once afterwards.
        Select Case gridWithFocus
            Case Is = 0
                MsgBox("No grid")
            Case Is = INPUT_GRID
                FindMaxMinSelectedRegionInput()
                SmoothInput(selectedColMin, selectedColMax)
                frmEthernet.WriteCylinderComp()
            Case INJ_1_GRID To INJ_8_GRID
                Dim inj As Int32
                ' Code minus INJ_1_GRID gives the coil grid index, so code 5 smooths compGrid(3).
                inj = gridWithFocus - INJ_1_GRID
                FindMaxMinSelectedRegionValue(inj)
                SmoothValue(selectedColMin, selectedColMax, inj)
                frmEthernet.WriteCylinderComp()
            Case Else
                MsgBox("Unknown ")
        End Select

    End Sub

    Private Sub SmoothInput(ByVal colMin As Int32, ByVal colMax As Int32)

        Dim i As Int32
        Dim nCol As Int32 = colMax - colMin
        Dim slope As Single
        Dim valueMin As Single
        Dim valueMax As Single
        Dim value As Single

        If nCol <> 0 Then       ' if results are equal no smoothing is needed
            valueMax = Me.inputGrid.Item(colMax, 0).Value
            valueMin = Me.inputGrid.Item(colMin, 0).Value
            ' Straight-line interpolation between the end cells of the span, done only when the
            ' last value exceeds the first; for example, columns 0 to 3 holding 0 and 3000 give a
            ' slope of 1000 and values 0, 1000, 2000, 3000.
            If valueMax > valueMin Then
                slope = (valueMax - valueMin) / nCol

                For i = colMin To colMax
                    value = valueMin + slope * (i - colMin)
                    adjustInputArray(value, i, False)
                    Me.inputGrid.Item(i, 0).Value = decodeEcuDataType(frmGlobal.engineData.cylinderCompIgnitionInputArray(i))
                Next i
            End If
        End If

    End Sub

    Private Sub SmoothValue(ByVal colMin As Int32, ByVal colMax As Int32, ByVal index As Int32)

        Dim i As Int32
        Dim nCol As Int32 = colMax - colMin

        If nCol <> 0 Then       ' if results are equal no smoothing is needed
            Dim valueMax As Single = Me.compGrid(index).Item(colMax, 0).Value
            Dim valueMin As Single = Me.compGrid(index).Item(colMin, 0).Value
            ' Offsets interpolate in either direction: -2 to 4 over columns 0 to 3 gives a slope
            ' of 2 and values -2, 0, 2, 4, each clamped and stored by adjustCompArray.
            Dim slope As Single = (valueMax - valueMin) / nCol
            Dim value As Single
            For i = colMin To colMax
                value = valueMin + slope * (i - colMin)
                adjustCompArray(value, i, index)
            Next i
        End If
    End Sub

End Class
