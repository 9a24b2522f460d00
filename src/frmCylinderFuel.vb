' Edits fuel compensation for eight injectors against a four-point input axis whose parameter is
' RPM, TPS or MAP. The constructor builds the label, checkbox, combo and grids through SetupFrame,
' and SetupWindow must then run to restore the saved placement, clear setupFlag and fill the grids
' from the shared engineData through loadData. An edit runs from CellBeginEdit, which records the
' selected column range in selectedColMin and selectedColMax, to CellEndEdit, which converts and
' clamps the entry, stores it in ECU units, redraws the cells from the stored values and calls
' writeCylinderComp. gridWithFocus records which grid last gained focus, so the Smooth menu knows
' which row to interpolate.
Imports System.drawing.drawing2D
Imports System.ComponentModel

Public Class frmCylinderFuel

    ''' <summary>
    ''' Index into the shared saveWindow table that holds this form's bounds, state and open flag;
    ''' the same number 68 is written to windowWithFocus while the form is active.
    ''' </summary>
    Private windowNumber As Integer
    ''' <summary>
    ''' Besides the guard above, resize handling and the enable and type handlers skip their work
    ''' while this is True, so building controls in SetupFrame cannot write to engineData.
    ''' </summary>
    Private setupFlag As Boolean = True       'set this to prevent problems during initialization

    Private inputLabel As Label

    Private inputCombo As MyComboBox
    Private inputGrid As simpleGrid

    ''' <summary>
    ''' Element i is injector i+1; column c of compGrid(i) shows cylinderCompFuelValueArray(c, i).
    ''' </summary>
    Private compLabel(7) As Label
    Private compGrid(7) As simpleGrid
    ''' <summary>
    ''' Holds one of the grid constants below; values 2 to 9 map to compGrid(0) to compGrid(7) by
    ''' subtracting INJ_1_GRID.
    ''' </summary>
    Private gridWithFocus As Byte
    Private compEnable As CheckBox

    ''' <summary>
    ''' The injector IDs must stay consecutive from INJ_1_GRID, because compGridGotFocus adds a
    ''' grid's Tag to INJ_1_GRID and smooth subtracts 2 to get back the array index.
    ''' </summary>
    Private Const NO_GRID As Integer = 0
    Private Const INPUT_GRID As Integer = 1
    Private Const INJ_1_GRID As Integer = 2
    Private Const INJ_2_GRID As Integer = 3
    Private Const INJ_3_GRID As Integer = 4
    Private Const INJ_4_GRID As Integer = 5
    Private Const INJ_5_GRID As Integer = 6
    Private Const INJ_6_GRID As Integer = 7
    Private Const INJ_7_GRID As Integer = 8
    Private Const INJ_8_GRID As Integer = 9

    ''' <summary>
    ''' Shared by the input grid and all comp grids; the EndEdit handlers apply the entered value to
    ''' every column from selectedColMin to selectedColMax, so each edit or smoothing pass must
    ''' refresh them first.
    ''' </summary>
    Private selectedColMax As Integer
    Private selectedColMin As Integer


    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        Me.Text = "Cylinder Compensation - Fuel"

        windowNumber = 68
        ' Controls must exist before anything else touches them; gridWithFocus starts at NO_GRID,
        ' so Smooth reports "No grid" until a grid gains focus.
        SetupFrame()
        gridWithFocus = NO_GRID
    End Sub




#Region "Generic Form Stuff"
    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' The shared windowWithFocus carries this form's number only while it is active;
        ' Deactivate resets it to 0.
        windowWithFocus = 68
    End Sub

    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        windowWithFocus = 0
    End Sub

    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Only a close by the user clears the saved open flag, so a close for any other reason
        ' leaves the window recorded as open.
        If e.CloseReason = CloseReason.UserClosing Then
            saveWindow(windowNumber).open = False
        End If
        saveWindow(windowNumber).windowState = CInt(Me.WindowState)
        ' With overrideDisposeFlag set, the close is cancelled and the form only hidden, so this
        ' instance and its built controls survive and can be shown again through SetupWindow.
        If overrideDisposeFlag Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Must run after the constructor: bounds are restored only in Normal state, then the saved
    ''' window state is applied, and setupFlag is cleared before loadData so the handlers become
    ''' active.
    ''' </summary>
    Public Sub SetupWindow()
        Dim i As Integer
        saveWindow(windowNumber).open = True
        If (Me.WindowState = FormWindowState.Normal) Then
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
            Me.Width = saveWindow(windowNumber).width
            Me.Height = saveWindow(windowNumber).height
        End If
        Me.WindowState = CType((saveWindow(windowNumber).windowState), FormWindowState)
        setupFlag = False
        Call loadData()
        Me.Visible = True

        'Make sure all grid cells are not selected
        inputGrid.ClearSelection()
        For i = 0 To UBound(compGrid)
            compGrid(i).ClearSelection()
        Next
        Call MoveGridFrame()
    End Sub

    Public Sub setupEnables()
        Dim bColor As System.Drawing.Color
        ' This must run first, because numberOfCoilsAndInjectors decides which injector rows are
        ' usable.
        Call computeNumberOfCoilsAndInjectors()
        For rowIndex As Integer = 0 To UBound(compGrid)
            If engineData.cylinderCompFuelEnable = 0 Then
                bColor = DISABLE_COLOR
                compGrid(rowIndex).Enabled = False
            Else
                ' For example, with numberOfCoilsAndInjectors = 4, compGrid(0) to compGrid(3) are
                ' enabled and Aquamarine while 4 to 7 are grey and disabled; with compensation
                ' off, all eight go grey whatever the count.
                If (rowIndex < numberOfCoilsAndInjectors) Then
                    bColor = Drawing.Color.Aquamarine
                    compGrid(rowIndex).Enabled = True
                Else
                    bColor = DISABLE_COLOR
                    compGrid(rowIndex).Enabled = False
                End If
            End If
            ' Colour is set per cell, and the EndEdit handlers restore these same colours after
            ' the white used while editing.
            For cellIndex As Integer = 0 To compGrid(rowIndex).ColumnCount - 1
                compGrid(rowIndex).Item(cellIndex, 0).Style.BackColor = bColor
            Next cellIndex
        Next rowIndex
        If (engineData.cylinderCompFuelEnable = 0) Then
            bColor = DISABLE_COLOR
        Else
            bColor = Drawing.Color.SkyBlue
        End If
        For cellIndex As Integer = 0 To inputGrid.ColumnCount - 1
            inputGrid.Item(cellIndex, 0).Style.BackColor = bColor
        Next cellIndex
    End Sub

    Public Sub loadData()
        Dim cellIndex As Integer
        Dim rowIndex As Integer
        Dim tempTypeEcuUnits As Byte
        '*********************************************
        '******** Load Input Parameter **************
        inputCombo.Items.Clear()
        inputCombo.Items.Add("RPM")
        inputCombo.Items.Add("TPS (%)")
        If engineData.systemPressureType = 0 Then
            inputCombo.Items.Add("MAP (psi)")
        Else
            inputCombo.Items.Add("MAP (kPa)")
        End If
        ' The stored type is used directly as the combo index, so the item order RPM, TPS, MAP
        ' must match the type values; if this changes the selection, the change handler writes
        ' nothing because the index equals the stored type.
        inputCombo.SelectedIndex = engineData.cylinderCompFuelType


        For cellIndex = 0 To UBound(engineData.cylinderCompFuelInputArray) Step 1
            tempTypeEcuUnits = engineData.cylinderCompFuelType
            ' Each breakpoint is shown in the current type's units: RPM as a whole number, TPS and
            ' MAP with one decimal; an unknown type gives one "bad data" message per cell.
            If (tempTypeEcuUnits = CYLINDER_COMP_FUEL_TYPE_MAP) Then
                inputGrid.Item(cellIndex, 0).Value = EcuUnitsToPressure(engineData.cylinderCompFuelInputArray(cellIndex)).ToString("F1")
            ElseIf (tempTypeEcuUnits = CYLINDER_COMP_FUEL_TYPE_RPM) Then
                inputGrid.Item(cellIndex, 0).Value = engineData.cylinderCompFuelInputArray(cellIndex).ToString("F0")
            ElseIf (tempTypeEcuUnits = CYLINDER_COMP_FUEL_TYPE_TPS) Then
                inputGrid.Item(cellIndex, 0).Value = EcuUnitsToPercent(engineData.cylinderCompFuelInputArray(cellIndex)).ToString("F1")
            Else
                MsgBox("bad data")
            End If
        Next cellIndex

        ' The first dimension of the value array is the axis column and the second the injector,
        ' so value (c, n) lands in column c of compGrid(n); the loop variables are named the other
        ' way round from this use.
        For rowIndex = 0 To UBound(engineData.cylinderCompFuelValueArray, 1)
            For cellIndex = 0 To UBound(engineData.cylinderCompFuelValueArray, 2)
                compGrid(cellIndex).Item(rowIndex, 0).Value = EcuUnitsToPercent(engineData.cylinderCompFuelValueArray(rowIndex, cellIndex)).ToString("F1")
            Next cellIndex
        Next rowIndex

        ' Setting Checked may raise CheckedChanged, but that handler writes only when the box
        ' differs from engineData, so loading never writes back.
        If (engineData.cylinderCompFuelEnable > 0) Then
            compEnable.Checked = True
        Else
            compEnable.Checked = False
        End If
        ' Called last so the colours reflect the enable flag just loaded.
        Call setupEnables()

    End Sub
    Public Sub SaveFormPosition()
        ' Bounds are saved only in Normal state so a minimized or maximized size never replaces
        ' the restored size.
        If (Me.WindowState = FormWindowState.Normal) Then
            saveWindow(windowNumber).top = Me.Top
            saveWindow(windowNumber).left = Me.Left
            saveWindow(windowNumber).width = Me.Width
            saveWindow(windowNumber).height = Me.Height
        End If
    End Sub

    Protected Overrides Function ProcessDialogChar(ByVal charCode As Char) As Boolean
        Return MyBase.ProcessDialogChar(charCode)
    End Function

    Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
        MyBase.OnKeyPress(e)
    End Sub
    Private Sub frm_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Until SetupWindow clears setupFlag, layout is left to the call at the end of SetupFrame.
        If (setupFlag = False) Then
            Call MoveGridFrame()
        End If
    End Sub

    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ResizeEnd
        ' ResizeEnd fires once when a move or resize finishes, so the bounds are saved once
        ' instead of on every Resize step.
        Call SaveFormPosition()
        Me.Refresh()
    End Sub

    Private Sub MoveGridFrame()
        Dim i, j, k As Integer
        Dim tmp As Single

        compEnable.Location = New System.Drawing.Point(10, 20)
        With inputCombo
            .Width = 100
            .Location = New System.Drawing.Point(100, 20)
        End With
        With inputGrid
            .Location = New System.Drawing.Point(100, inputCombo.Bottom + 10)
            ' Grids sit 100 pixels in with a 20 pixel right margin; with a client width of 520 the
            ' grid is 400 wide and each of the four columns (400 - 4) / 4 = 99. Height is one row,
            ' since headers and scroll bars are off.
            .Width = ClientSize.Width - (20 + 100)
            .Height = .Rows(0).Height
            tmp = CSng((.Width - 4) / .ColumnCount)
            For i = 0 To .ColumnCount - 1
                .Columns(i).Width = CInt(tmp)
                For j = 0 To .RowCount - 1
                    .Item(i, j).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                Next
            Next
        End With
        inputLabel.Location = New System.Drawing.Point(10, inputGrid.Top + LabelToTextBoxOffset)

        ' Each comp grid copies the input grid's size so its columns line up under the matching
        ' breakpoints.
        For i = 0 To UBound(compGrid)
            With compGrid(i)
                .Width = inputGrid.Width
                .Height = inputGrid.Height
                tmp = CSng((.Width - 4) / .ColumnCount)
                For k = 0 To .ColumnCount - 1
                    .Columns(k).Width = CInt(tmp)
                    For j = 0 To .RowCount - 1
                        .Item(k, j).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    Next
                Next
            End With
        Next
        'Top Component
        compGrid(0).Location = New System.Drawing.Point(inputGrid.Left, inputGrid.Bottom + 20)
        ' The first injector grid sits 20 pixels below the input grid, each later one 10 pixels
        ' below the one before.
        compLabel(0).Location = New System.Drawing.Point(10, inputGrid.Bottom + 20)
        For i = 1 To UBound(compGrid)
            compGrid(i).Location = New System.Drawing.Point(compGrid(i - 1).Left, compGrid(i - 1).Bottom + 10)
            compLabel(i).Location = New System.Drawing.Point(10, compGrid(i - 1).Bottom + 10 + LabelToTextBoxOffset)
        Next

    End Sub

    ''' <summary>
    ''' Called once from the constructor; creates every control in code and attaches the shared
    ''' handlers that tell grids apart by Tag.
    ''' </summary>
    Private Sub SetupFrame()
        Dim compIndex As Integer
        Dim i As Integer


        inputLabel = New Label
        Me.Controls.Add(inputLabel)

        With inputLabel
            .Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)
            .Text = "Input Parameter"
            .AutoSize = True
        End With

        compEnable = New CheckBox
        Me.Controls.Add(compEnable)
        With compEnable
            .AutoSize = True
            .Text = "Enable"
            .Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)
            AddHandler .CheckedChanged, AddressOf compEnableCheckChanged
        End With

        '********************* Set up Input Parameter combo *******************
        inputCombo = New MyComboBox
        Me.Controls.Add(inputCombo)
        With inputCombo
            .Width = 150
            .Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)
            .MyFormatFlag = TextFormatFlags.HorizontalCenter

            ' These items last only until loadData, which clears the list and re-adds RPM, TPS and
            ' MAP with the current pressure unit.
            For i = 0 To UBound(cylinderCompFuelTypeArray)
                .Items.Add(cylinderCompFuelTypeArray(i).ToString)
            Next i
            AddHandler .SelectedIndexChanged, AddressOf inputComboSelectedIndexChanged

        End With

        inputGrid = New simpleGrid
        Me.Controls.Add(inputGrid)
        With inputGrid
            .Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)
            .RowCount = 1
            .ColumnCount = 4

            .RowHeadersVisible = False
            .ColumnHeadersVisible = False

            .Visible = True
            .ScrollBars = ScrollBars.None
            .ClearSelection()

            AddHandler .GotFocus, AddressOf inputGridGotFocus
            AddHandler .CellBeginEdit, AddressOf inputGridBeginEdit
            AddHandler .CellEndEdit, AddressOf inputGridEndEdit

            .TabIndex = 5
        End With

        For compIndex = 0 To UBound(compLabel)
            compLabel(compIndex) = New Label
            Me.Controls.Add(compLabel(compIndex))
            With compLabel(compIndex)
                .Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)
                ' In VB, & binds more loosely than +, so compIndex + 1 is added first, giving
                ' "Injector #1" to "Injector #8".
                .Text = "Injector #" & compIndex + 1
                .AutoSize = True
                .TabIndex = 10 + compIndex
            End With
        Next compIndex


        For compIndex = 0 To UBound(compGrid)
            compGrid(compIndex) = New simpleGrid
            Me.Controls.Add(compGrid(compIndex))
            With compGrid(compIndex)
                .Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)
                .RowCount = 1
                .ColumnCount = 4

                .RowHeadersVisible = False
                .ColumnHeadersVisible = False

                .Visible = True
                .ScrollBars = ScrollBars.None
                .ClearSelection()
                ' The Tag is the array index, so the shared handlers can find which compGrid
                ' raised the event.
                .Tag = compIndex
                ' Editing starts only on a keystroke or F2, so clicks and drags just select cells,
                ' which is how a column range is picked for multi-cell entry and smoothing.
                .EditMode = DataGridViewEditMode.EditOnKeystrokeOrF2
                AddHandler .GotFocus, AddressOf compGridGotFocus
                AddHandler .LostFocus, AddressOf compGridlostFocus
                AddHandler .CellBeginEdit, AddressOf compGridBeginEdit
                AddHandler .CellEndEdit, AddressOf compGridEndEdit
                AddHandler .MouseDown, AddressOf compGridMouseDown
                AddHandler .MouseUp, AddressOf compGridMouseUp

            End With

        Next compIndex
        Call MoveGridFrame()
    End Sub

    ''' <summary>
    ''' Keeps a selection only in the grid named by gridWithFocus; with NO_GRID every grid is
    ''' cleared.
    ''' </summary>
    Private Sub clearGrids()
        Dim j As Integer

        If gridWithFocus <> INPUT_GRID Then
            inputGrid.ClearSelection()
        End If

        For j = 0 To UBound(compGrid)
            If gridWithFocus <> (INJ_1_GRID + j) Then
                compGrid(j).ClearSelection()
            End If
        Next j
    End Sub

    Private Sub compGridMouseUp(ByVal sender As Object, ByVal e As EventArgs)
    End Sub

    Private Sub compGridMouseDown(ByVal sender As Object, ByVal e As EventArgs)
    End Sub

    ''' <summary>
    ''' Focusing the input grid clears every other selection, so edits and smoothing refer to one
    ''' grid; comp grids instead clear their own selection on LostFocus.
    ''' </summary>
    Private Sub inputGridGotFocus(ByVal sender As Object, ByVal e As EventArgs)
        gridWithFocus = INPUT_GRID
        Call clearGrids()
    End Sub

    Private Sub compGridlostFocus(ByVal sender As Object, ByVal e As EventArgs)
        Dim grid As simpleGrid
        grid = CType(sender, simpleGrid)
        Dim tag As Integer
        tag = CInt(grid.Tag)
        compGrid(tag).ClearSelection()
    End Sub

    Private Sub compGridGotFocus(ByVal sender As Object, ByVal e As EventArgs)

        Dim grid As simpleGrid
        grid = CType(sender, simpleGrid)
        Dim tag As Integer
        tag = CInt(grid.Tag)
        ' For example, Tag 2 gives 2 + 2 = 4, which is INJ_3_GRID.
        gridWithFocus = CByte(INJ_1_GRID + tag)
    End Sub

    ''' <summary>
    ''' Acts only after setup and only on a real change: stores 1 or 0, writes, recolours the grids
    ''' and, when frmSetup is visible, refreshes its fuel enables.
    ''' </summary>
    Private Sub compEnableCheckChanged(ByVal sender As Object, ByVal e As EventArgs)
        If (setupFlag = False) Then
            Dim newData As Byte
            If compEnable.Checked Then
                newData = 1
            Else
                newData = 0
            End If
            If engineData.cylinderCompFuelEnable <> newData Then
                engineData.cylinderCompFuelEnable = newData
                Call writeCylinderComp()
                Call setupEnables()
                If frmSetup.Visible Then
                    frmSetup.setupFuelEnables()
                End If
            End If
        End If
    End Sub

    Private Sub inputComboSelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)

        'Called when input parameter type changed
        If setupFlag = False Then
            If (engineData.cylinderCompFuelType <> inputCombo.SelectedIndex) Then   'read "real" value from combo
                ' A real type change replaces the four breakpoints with that type's defaults and
                ' reloads the grids before the write.
                engineData.cylinderCompFuelType = CByte(inputCombo.SelectedIndex)
                Call setupChannelDefaults()
                Call writeCylinderComp()
            End If
        End If

        ' Runs on every selection change, dropping the focus record and clearing all selections,
        ' so a grid must be focused again before smoothing.
        gridWithFocus = NO_GRID
        Call clearGrids()
    End Sub

    ''' <summary>
    ''' Every default set is strictly increasing, so it meets the ordering rule in adjustInputArray;
    ''' MAP defaults follow the pressure unit, 6 to 14 psi or 70 to 100 kPa, while RPM values are
    ''' stored unconverted.
    ''' </summary>
    Private Sub setupChannelDefaults()
        Select Case engineData.cylinderCompFuelType
            Case CYLINDER_COMP_FUEL_TYPE_MAP
                If (engineData.systemPressureType = 0) Then
                    engineData.cylinderCompFuelInputArray(0) = PressureToEcuUnits(6.0!)
                    engineData.cylinderCompFuelInputArray(1) = PressureToEcuUnits(8.0!)
                    engineData.cylinderCompFuelInputArray(2) = PressureToEcuUnits(12.0!)
                    engineData.cylinderCompFuelInputArray(3) = PressureToEcuUnits(14.0!)
                Else
                    engineData.cylinderCompFuelInputArray(0) = PressureToEcuUnits(70.0!)
                    engineData.cylinderCompFuelInputArray(1) = PressureToEcuUnits(80.0!)
                    engineData.cylinderCompFuelInputArray(2) = PressureToEcuUnits(90.0!)
                    engineData.cylinderCompFuelInputArray(3) = PressureToEcuUnits(100.0!)
                End If
            Case CYLINDER_COMP_FUEL_TYPE_RPM
                engineData.cylinderCompFuelInputArray(0) = CType(0, Short)
                engineData.cylinderCompFuelInputArray(1) = CType(1000, Short)
                engineData.cylinderCompFuelInputArray(2) = CType(2000, Short)
                engineData.cylinderCompFuelInputArray(3) = CType(3000, Short)
            Case CYLINDER_COMP_FUEL_TYPE_TPS
                engineData.cylinderCompFuelInputArray(0) = PercentToEcuUnits(0.0!)
                engineData.cylinderCompFuelInputArray(1) = PercentToEcuUnits(25.0!)
                engineData.cylinderCompFuelInputArray(2) = PercentToEcuUnits(50.0!)
                engineData.cylinderCompFuelInputArray(3) = PercentToEcuUnits(100.0!)
            Case Else
                MsgBox("Not Defined")
        End Select
        ' Reloading redisplays the new breakpoints in the units of the new type.
        Call loadData()
    End Sub

    ''' <summary>
    ''' The result is parsed back with CSng by the EndEdit fallback and by smoothing, so each format
    ''' must stay a plain number.
    ''' </summary>
    Private Function decodeEcuDataType(ByVal data As Short) As String
        Dim result As String
        result = ""

        Select Case engineData.cylinderCompFuelType
            Case CYLINDER_COMP_FUEL_TYPE_MAP
                result = EcuUnitsToPressure(data).ToString("F1")
            Case CYLINDER_COMP_FUEL_TYPE_RPM
                result = data.ToString("F0")
            Case CYLINDER_COMP_FUEL_TYPE_TPS
                result = EcuUnitsToPercent(data).ToString("F1")
            Case Else

                Debug.Print("Invalid Type")
                result = data.ToString("F0")
        End Select
        Return result
    End Function

    ''' <summary>
    ''' Scans the selected cells for the lowest and highest column; with columns 3, 1 and 2
    ''' selected, min is 1 and max is 3. Rows are ignored, since the grid has one row.
    ''' </summary>
    Private Sub FindMaxMinSelectedRegionInput()
        'COL
        Dim i, lastCol As Integer
        Dim numSelected As Integer
        numSelected = inputGrid.GetCellCount(DataGridViewElementStates.Selected)
        ' With no cell selected, the previous range is left unchanged.
        If numSelected <> 0 Then
            selectedColMax = inputGrid.SelectedCells(0).ColumnIndex
            selectedColMin = inputGrid.SelectedCells(0).ColumnIndex
            If numSelected >= 2 Then
                For i = 1 To numSelected - 1
                    lastCol = CInt(inputGrid.SelectedCells(i).ColumnIndex)
                    If selectedColMax < lastCol Then
                        selectedColMax = lastCol
                    End If
                    If selectedColMin > lastCol Then
                        selectedColMin = lastCol
                    End If
                Next i
            End If
        End If
    End Sub
    Private Sub inputGridBeginEdit(ByVal sender As Object, ByVal e As DataGridViewCellCancelEventArgs)
        inputGrid.Item(e.ColumnIndex, e.RowIndex).Style.BackColor = System.Drawing.Color.White
        ' The range is captured when editing starts and applied when it ends.
        Call FindMaxMinSelectedRegionInput()

    End Sub

    Private Sub inputGridEndEdit(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
        If engineData.cylinderCompFuelEnable = 0 Then
            inputGrid.Item(e.ColumnIndex, 0).Style.BackColor = DISABLE_COLOR
        Else
            inputGrid.Item(e.ColumnIndex, 0).Style.BackColor = Drawing.Color.SkyBlue
        End If

        'Coming out of edit must always be from # to # format in the correct format
        Dim newValue As Single
        Try
            newValue = CSng(inputGrid.Item(e.ColumnIndex, 0).Value)
        Catch
            ' Text that cannot be converted falls back to the stored value of the edited cell,
            ' with the range narrowed to that cell, so the entry simply reverts.
            newValue = CSng(decodeEcuDataType(engineData.cylinderCompFuelInputArray(e.ColumnIndex)))
            selectedColMin = e.ColumnIndex : selectedColMax = e.ColumnIndex
        End Try
        ' Every column in the range is offered the same value under the increasing rule, and each
        ' cell is redrawn from stored units, so clamped or rejected entries show what is actually
        ' stored.
        For cellIndex As Integer = selectedColMin To selectedColMax
            Call adjustInputArray(newValue, cellIndex, True)
            inputGrid.Item(cellIndex, 0).Value = decodeEcuDataType(engineData.cylinderCompFuelInputArray(cellIndex))
        Next cellIndex

        Call writeCylinderComp()
    End Sub

    ''' <summary>
    ''' Converts a value in display units to ECU units for the current type, clamps RPM and TPS, and
    ''' stores it at index; with checkForIncreasingFlag it stores only if the axis stays strictly
    ''' increasing, otherwise it shows a message and leaves the value.
    ''' </summary>
    Private Sub adjustInputArray(ByVal value As Single, ByVal index As Integer, ByVal checkForIncreasingFlag As Boolean)
        Dim ok As Boolean
        Dim ecuUnits As Short
        ok = True
        Select Case engineData.cylinderCompFuelType
            Case CYLINDER_COMP_FUEL_TYPE_MAP
                ecuUnits = PressureToEcuUnits(value)
            Case CYLINDER_COMP_FUEL_TYPE_RPM
                ' Clamping to 0 through 30000 keeps CShort within the Short range of 32767.
                If value > 30000 Then
                    value = 30000
                End If
                If value < 0 Then
                    value = 0
                End If
                ecuUnits = CShort(value)
            Case CYLINDER_COMP_FUEL_TYPE_TPS
                ' TPS is clamped to 0 through 100 percent; MAP gets no clamp here and is passed
                ' straight to PressureToEcuUnits.
                If (value < 0) Then value = 0
                If (value > 100) Then value = 100
                ecuUnits = PercentToEcuUnits(value)

            Case Else
                ' An unknown type stores nothing and shows no message.
                Debug.Print("AdjustInputType: Undefined Case ")
                ok = False
        End Select
        If ok Then
            If checkForIncreasingFlag Then
                ok = False
                ' The first breakpoint is checked only against its right neighbour, the last only
                ' against its left, the others against both; with stored RPM 0, 1000, 2000, 3000,
                ' setting index 1 to 2500 fails because 2500 is not below 2000, while 1500 is
                ' stored.
                If index = 0 Then
                    If (ecuUnits < engineData.cylinderCompFuelInputArray(index + 1)) Then
                        ok = True
                    End If
                ElseIf index = UBound(engineData.cylinderCompFuelInputArray) Then
                    If (ecuUnits > engineData.cylinderCompFuelInputArray(index - 1)) Then
                        ok = True
                    End If
                Else
                    If ecuUnits > engineData.cylinderCompFuelInputArray(index - 1) And ecuUnits < engineData.cylinderCompFuelInputArray(index + 1) Then
                        ok = True
                    End If
                End If
            Else
                ok = True
            End If

            If ok Then
                engineData.cylinderCompFuelInputArray(index) = ecuUnits
            Else
                frmMain.myMsgBox("Input parameter axis must be increasing!", myMsgBoxType.Ok)
            End If
        End If
    End Sub

    Private Sub compGridBeginEdit(ByVal sender As Object, ByVal e As DataGridViewCellCancelEventArgs)
        Dim grid As simpleGrid
        grid = CType(sender, simpleGrid)
        Dim index As String
        index = CStr(grid.Tag)
        ' Edited cells turn white while editing; compGridEndEdit restores the enabled colour.
        compGrid(CInt(index)).Item(e.ColumnIndex, e.RowIndex).Style.BackColor = System.Drawing.Color.White
        Call FindMaxMinSelectedRegionValue(CByte(index))
    End Sub

    ''' <summary>
    ''' Clamps the percentage to 70 through 130, stores it at (col, injector index) and redraws that
    ''' cell; entering 150 is stored and shown as 130.0, entering 65 as 70.0.
    ''' </summary>
    Private Sub adjustCompArray(ByVal value As Single, ByVal col As Integer, ByVal index As Integer)
        Dim ecuUnits As Short

        If (value < 70.0!) Then
            value = 70.0!
        End If
        If (value > 130.0!) Then
            value = 130.0!
        End If
        ecuUnits = PercentToEcuUnits(value)

        engineData.cylinderCompFuelValueArray(col, index) = ecuUnits
        compGrid(index).Item(col, 0).Value = decodeEcuDataComp(engineData.cylinderCompFuelValueArray(col, index))

    End Sub

    Private Function decodeEcuDataComp(ByVal data As Short) As String
        Dim result As String
        result = EcuUnitsToPercent(data).ToString("F1")
        Return result
    End Function

    Private Sub compGridEndEdit(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
        Dim index As String
        Dim grid As simpleGrid
        grid = CType(sender, simpleGrid)

        index = CStr(grid.Tag)

        ' Aquamarine is restored without checking the enable flag, since only enabled grids, which
        ' are Aquamarine, can be edited.
        compGrid(CInt(index)).Item(e.ColumnIndex, 0).Style.BackColor = System.Drawing.Color.Aquamarine

        'Coming out of edit must always be from # to # format in the correct format
        Dim newValue As Single
        ' Unconvertible text falls back to the stored percentage for the edited cell. That value
        ' is then put back in the edited cell only.
        Try
            newValue = CSng(compGrid(CInt(index)).Item(e.ColumnIndex, 0).Value)
        Catch
            newValue = CSng(decodeEcuDataComp(engineData.cylinderCompFuelValueArray(e.ColumnIndex, CInt(index))))
            selectedColMin = e.ColumnIndex : selectedColMax = e.ColumnIndex
        End Try

        ' Compensation values have no ordering rule, so every selected column takes the value;
        ' with columns 0 to 2 selected, typing 105 sets all three to 105.0.
        For cellIndex As Integer = selectedColMin To selectedColMax
            Call adjustCompArray(newValue, cellIndex, CInt(index))
        Next cellIndex

        Call writeCylinderComp()

    End Sub
    ''' <summary>
    ''' Same scan as FindMaxMinSelectedRegionInput, applied to the comp grid at the given array
    ''' index.
    ''' </summary>
    Private Sub FindMaxMinSelectedRegionValue(ByVal index As Byte)
        'COL
        Dim i, lastCol As Integer
        Dim numSelected As Integer

        numSelected = compGrid(index).GetCellCount(DataGridViewElementStates.Selected)
        If numSelected <> 0 Then
            selectedColMax = compGrid(index).SelectedCells(0).ColumnIndex
            selectedColMin = compGrid(index).SelectedCells(0).ColumnIndex
            If numSelected >= 2 Then
                For i = 1 To numSelected - 1
                    lastCol = CInt(compGrid(index).SelectedCells(i).ColumnIndex)
                    If selectedColMax < lastCol Then
                        selectedColMax = lastCol
                    End If
                    If selectedColMin > lastCol Then
                        selectedColMin = lastCol
                    End If
                Next i
            End If
        End If
    End Sub
#Region "Smoothing Code"
    Private Sub menuSmooth_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuSmooth.Click
        Call smooth()
    End Sub

    Private Sub smooth()
        Select Case gridWithFocus
            Case NO_GRID
                MsgBox("No grid")
            Case INPUT_GRID
                Call FindMaxMinSelectedRegionInput()
                ' Smoothing reads the selection at the moment the menu is used, not the range
                ' saved by the last edit.
                Call SmoothInput(selectedColMin, selectedColMax)
                Call writeCylinderComp()
            Case INJ_1_GRID To INJ_8_GRID
                Dim gridIndex As Integer
                ' For example, INJ_3_GRID (4) gives gridIndex 2, which is compGrid(2).
                gridIndex = gridWithFocus - 2
                Call FindMaxMinSelectedRegionValue(CByte(gridIndex))
                Call SmoothValue(selectedColMin, selectedColMax, gridIndex)
                Call writeCylinderComp()
            Case Else
                MsgBox("Unknown ")
        End Select
    End Sub

    ''' <summary>
    ''' Replaces the cells of the range with a straight line between its two end cells, but only
    ''' when the right end exceeds the left, so the axis stays increasing and the ordering check is
    ''' skipped; from 0 and 3000 over columns 0 to 3 the step is 1000, giving 0, 1000, 2000, 3000.
    ''' </summary>
    Private Sub SmoothInput(ByVal colMin As Integer, ByVal colMax As Integer)
        Dim i As Integer
        Dim deltaCol As Integer
        deltaCol = colMax - colMin
        Dim incDelta, yOne, yTwo As Single
        ' A range of one column, or no selection, leaves the axis unchanged.
        If (deltaCol <> 0) Then
            ' Values are read from the displayed text, so the interpolation runs in display units.
            yTwo = CSng(inputGrid.Item(colMax, 0).Value)
            yOne = CSng(inputGrid.Item(colMin, 0).Value)
            If yTwo > yOne Then
                incDelta = (yTwo - yOne) / deltaCol
                For i = colMin To colMax
                    yTwo = yOne + incDelta * (i - colMin)
                    Call adjustInputArray(yTwo, i, False)
                    inputGrid.Item(i, 0).Value = decodeEcuDataType(engineData.cylinderCompFuelInputArray(i))
                Next i
            End If
        End If

    End Sub

    ''' <summary>
    ''' Interpolates in either direction and clamps through adjustCompArray; from 90.0 to 110.0 over
    ''' columns 1 to 3 the step is 10, giving 90.0, 100.0, 110.0.
    ''' </summary>
    Private Sub SmoothValue(ByVal colMin As Integer, ByVal colMax As Integer, ByVal index As Integer)
        Dim i As Integer
        Dim deltaCol As Integer
        deltaCol = colMax - colMin
        Dim incDelta, yOne, yTwo As Single
        If (deltaCol <> 0) Then
            yTwo = CSng(compGrid(index).Item(colMax, 0).Value)
            yOne = CSng(compGrid(index).Item(colMin, 0).Value)
            incDelta = (yTwo - yOne) / deltaCol
            For i = colMin To colMax
                yTwo = yOne + incDelta * (i - colMin)
                Call adjustCompArray(yTwo, i, index)
            Next i
        End If

    End Sub

#End Region
#End Region




End Class
