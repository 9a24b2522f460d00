' Edits three single-row, 17-column tables held in engineData: a MAP axis, a fuel compensation row
' and an ignition compensation row. SetupWindow builds the controls once through SetupFrame, which
' loads the arrays into the grids with loadData and lays them out with moveFrame. Each grid edit
' first records the selected column span in the shared selectedColMin/selectedColMax fields. When
' the edit ends, the typed value is converted to ECU units and stored for every column in that
' span, and the arrays are then sent with frmEthernet.WriteCompArrays and the graph on frmMain is
' redrawn. The enable checkboxes, the auto-fill buttons and the Smooth menu all end in the same
' store, send and redraw sequence.
Option Explicit On

Imports vb = Microsoft.VisualBasic
Imports System.Math
Imports System.ComponentModel

Public Class frmCompMap

    ''' <summary>
    ''' Index into saveWindow used to persist this form's position, size, state and open flag; set
    ''' to 59 in the constructor, the same number written to windowWithFocus on activation.
    ''' </summary>
    Private windowNumber As Integer
    ''' <summary>
    ''' True until SetupFrame has built the controls; Resize skips moveFrame and the checkbox
    ''' handlers skip writing engineData while it is True.
    ''' </summary>
    Private setupFlag As Boolean = True
    Private fuelCompEnable, ignitionCompEnable As CheckBox

    Private WithEvents fuelGrid As MyOtherDataGridView
    Private WithEvents mapGrid As MyOtherDataGridView
    Private WithEvents ignitionGrid As MyOtherDataGridView

    ''' <summary>
    ''' Index 0 titles the MAP grid, 1 the fuel grid and 2 the ignition grid, as loadData assigns
    ''' their texts and moveFrame centres each over its grid.
    ''' </summary>
    Private myLabel(2) As Label
    Private axisBackColor As Color
    Private myColor As Color

    ''' <summary>
    ''' The four selection bounds are shared by all three grids: the CellBeginEdit handlers and
    ''' Smooth fill them from the current selection, and the CellEndEdit handlers and the Smooth*
    ''' methods read them; setButtonClick and the conversion-failure branches overwrite them.
    ''' </summary>
    Private selectedRowMax As Integer
    Private selectedRowMin As Integer
    Private selectedColMax As Integer
    Private selectedColMin As Integer

    ''' <summary>
    ''' Records which grid last received focus so Smooth knows which table to act on; reset to
    ''' NO_GRID on every activation.
    ''' </summary>
    Private gridWithFocus As Byte = NO_GRID
    Private Const NO_GRID As Integer = 0
    Private Const MAP_GRID As Integer = 1
    Private Const PERCENT_GRID As Integer = 2
    Private Const DEG_GRID As Integer = 3

    ''' <summary>
    ''' Auto-fill frame holding the min/max MAP text boxes (setText 0 and 1, labelled by setLabel 0
    ''' and 1) and the two fill buttons.
    ''' </summary>
    Private setFrame As MyFrameBox
    Private setButton As Button
    Private setLabel(1) As Label
    Private setText(1) As MyTextBox
    Private setFuelButton As Button

    ''' <summary>
    ''' Only the window number and colours are set here; the grids and other controls are created
    ''' later, on the first SetupWindow call.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        windowNumber = 59
        Me.Text = "MAP Compensation"

        myColor = Color.Aquamarine
        axisBackColor = Color.SkyBlue

    End Sub

    ''' <summary>
    ''' Marks this window as focused and clears the grid focus, so smoothing needs a grid to be
    ''' clicked again after switching windows.
    ''' </summary>
    Private Sub frmActivated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Activated

        windowWithFocus = 59
        gridWithFocus = NO_GRID
        frmMain.draw2Dgraph()

    End Sub

    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate

        windowWithFocus = 0

    End Sub

    ''' <summary>
    ''' Only a user close clears the saved open flag; any other close reason leaves it as it was,
    ''' while the window state is saved in every case.
    ''' </summary>
    Private Sub frmFormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        If e.CloseReason = CloseReason.UserClosing Then
            saveWindow(windowNumber).open = False
        End If

        saveWindow(windowNumber).windowState = CInt(Me.WindowState)

        ' When overrideDisposeFlag is set, the close is cancelled and the form is hidden, so this
        ' instance and the controls built by SetupFrame survive for the next SetupWindow call.
        If overrideDisposeFlag = True Then
            e.Cancel = True
            Me.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Restores the saved position only in the Normal state, then applies the saved window state,
    ''' shows the form and builds the controls on the first call only.
    ''' </summary>
    Public Sub SetupWindow()

        saveWindow(windowNumber).open = True

        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
            Me.ClientSize = New Point(715, 370)
        End If

        Me.WindowState = saveWindow(windowNumber).windowState

        Me.Visible = True

        If setupFlag = True Then
            SetupFrame()
        End If


    End Sub

    ''' <summary>
    ''' Stores bounds only in the Normal state, so minimized or maximized bounds never overwrite the
    ''' restorable ones.
    ''' </summary>
    Public Sub SaveFormPosition()

        If Me.WindowState = FormWindowState.Normal Then
            saveWindow(windowNumber).top = Me.Top
            saveWindow(windowNumber).left = Me.Left
            saveWindow(windowNumber).width = Me.Width
            saveWindow(windowNumber).height = Me.Height
        End If

    End Sub

    ''' <summary>
    ''' Resize can fire while SetupWindow changes the window state before the controls exist, so
    ''' moveFrame waits until setupFlag is cleared.
    ''' </summary>
    Private Sub frmCompMap_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize

        If setupFlag = False Then
            moveFrame()
        End If

    End Sub
    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd

        SaveFormPosition()
        Me.Refresh()

    End Sub

    ''' <summary>
    ''' Creates all controls and wires their handlers, clears setupFlag, fills the grids, applies
    ''' the ignition-only visibility and finally lays everything out; moveFrame has to come after
    ''' loadData because it centres the auto-sized labels using widths that depend on the texts
    ''' loadData sets.
    ''' </summary>
    Private Sub SetupFrame()

        Me.Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)

        myLabel(0) = New Label
        Me.Controls.Add(myLabel(0))
        With myLabel(0)
            .Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)
            .AutoSize = True
        End With

        myLabel(1) = New Label
        Me.Controls.Add(myLabel(1))
        With myLabel(1)
            .Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)
            .AutoSize = True
        End With

        myLabel(2) = New Label
        Me.Controls.Add(myLabel(2))
        With myLabel(2)
            .Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)
            .AutoSize = True
        End With

        'Percent Of Injector Grid
        fuelGrid = New MyOtherDataGridView
        Me.Controls.Add(fuelGrid)
        With fuelGrid
            ' Each grid has one row of 17 columns; loadData and the adjust methods index the
            ' engineData arrays by column number, so every array must hold at least 17 entries.
            .RowCount = 1
            .ColumnCount = 17
            .RowHeadersVisible = False
            .ColumnHeadersVisible = False
            .Visible = True
            Dim myCol, myRow As Integer

            ' Fill the Table 
            For myCol = 0 To .ColumnCount - 1
                For myRow = 0 To .RowCount - 1

                    .Item(myCol, myRow).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .Item(myCol, myRow).Style.Format = "F0"

                    .Item(myCol, myRow).Style.BackColor = myColor

                Next myRow
            Next myCol

        End With

        ignitionGrid = New MyOtherDataGridView
        Me.Controls.Add(ignitionGrid)
        With ignitionGrid
            .RowCount = 1
            .ColumnCount = 17
            .RowHeadersVisible = False
            .ColumnHeadersVisible = False
            .Visible = True
            Dim myCol, myRow As Integer

            ' Fill the Table 
            For myCol = 0 To .ColumnCount - 1
                For myRow = 0 To .RowCount - 1

                    .Item(myCol, myRow).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .Item(myCol, myRow).Style.Format = "F0"

                    .Item(myCol, myRow).Style.BackColor = myColor

                Next myRow
            Next myCol

        End With

        mapGrid = New MyOtherDataGridView
        Me.Controls.Add(mapGrid)
        With mapGrid
            .RowCount = 1
            .ColumnCount = 17
            .RowHeadersVisible = False
            .ColumnHeadersVisible = False
            .Visible = True
            Dim myCol, myRow As Integer

            ' Fill the Table 
            For myCol = 0 To .ColumnCount - 1
                For myRow = 0 To .RowCount - 1

                    .Item(myCol, myRow).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .Item(myCol, myRow).Style.Format = "F0"

                    ' The MAP axis grid uses axisBackColor so it stands apart from the two
                    ' compensation rows, which share myColor.
                    .Item(myCol, myRow).Style.BackColor = axisBackColor

                Next myRow
            Next myCol

        End With


        'checkbox to enable mapComp
        fuelCompEnable = New CheckBox
        Me.Controls.Add(fuelCompEnable)
        With fuelCompEnable
            .AutoSize = True

            .Text = "Enable"
        End With

        ignitionCompEnable = New CheckBox
        Me.Controls.Add(ignitionCompEnable)
        With ignitionCompEnable
            .AutoSize = True

            .Text = "Enable"
        End With

        AddHandler fuelCompEnable.CheckedChanged, AddressOf fuelCompEnableCheckChanged
        AddHandler ignitionCompEnable.CheckedChanged, AddressOf ignitioncompEnableCheckChanged

        ' The focus handlers set gridWithFocus and clear the other grids' selections so that only
        ' one grid shows a selected span.
        AddHandler mapGrid.GotFocus, AddressOf mapGridGotFocus
        AddHandler fuelGrid.GotFocus, AddressOf percentGridGotFocus
        AddHandler ignitionGrid.GotFocus, AddressOf degGridGotFocus

        gridWithFocus = NO_GRID
        mapGrid.ClearSelection()
        fuelGrid.ClearSelection()
        ignitionGrid.ClearSelection()

        'auto fill buttons
        setFrame = New MyFrameBox
        Me.Controls.Add(setFrame)
        With setFrame
            .Text = "Auto Fill "
        End With

        setButton = New Button
        setFrame.Controls.Add(setButton)
        With setButton
            .AutoSize = True
            .Text = "MAP Values"

        End With
        setFuelButton = New Button
        setFrame.Controls.Add(setFuelButton)
        With setFuelButton
            .AutoSize = True
            .Text = "Calculate Fuel based on MAP Values"

        End With


        ' setText(0) holds the minimum MAP and setText(1) the maximum, each with its label; both
        ' boxes get the same limits.
        Dim i As Integer
        For i = 0 To 1
            setText(i) = New MyTextBox
            setFrame.Controls.Add(setText(i))
            With setText(i)
                .Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)
                .Width = 50
                .TextAlign = HorizontalAlignment.Center
                .myMaxValue = 500
                .myMinValue = 0
            End With
            setLabel(i) = New Label
            setFrame.Controls.Add(setLabel(i))
            With setLabel(i)
                .AutoSize = True
                .Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)
            End With
        Next i
        setLabel(0).Text = "min MAP"
        setLabel(1).Text = "max MAP"

        AddHandler setButton.Click, AddressOf setButtonClick
        AddHandler setFuelButton.Click, AddressOf setFuelButtonClick

        ' Cleared before loadData, so the checkbox changes made by setupEnables reach the
        ' handlers; those handlers then find engineData already equal to the box state and write
        ' nothing.
        setupFlag = False


        loadData()


        'set visiblility based on if ignition only mode is enabled
        If ignitionOnlyFlag = True Then
            myLabel(1).Visible = False
            fuelCompEnable.Visible = False
            fuelGrid.Visible = False
        Else
            myLabel(1).Visible = True
            fuelCompEnable.Visible = True
            fuelGrid.Visible = True

        End If

        moveFrame()

    End Sub

    ''' <summary>
    ''' Puts the typed min into the first MAP cell and the max into the last, then SmoothMap fills
    ''' the columns between linearly; for example min 20 and max 180 across columns 0 to 16 gives a
    ''' step of 160/16 = 10, so the cells become 20, 30, … 180.
    ''' </summary>
    Private Sub setButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim min, max As Single

        min = Convert.ToSingle(setText(0).SingleValue)
        max = Convert.ToSingle(setText(1).SingleValue)

        If min < max Then

            ' The whole row replaces any earlier edit selection as the span.
            selectedColMin = 0
            selectedColMax = mapGrid.ColumnCount - 1

            mapGrid.Item(selectedColMin, 0).Value = setText(0).Text
            mapGrid.Item(selectedColMax, 0).Value = setText(1).Text

            SmoothMap(selectedColMin, selectedColMax)
            ' loadData reloads every grid from engineData and reapplies the enables before the
            ' arrays are sent.
            loadData()
            frmEthernet.WriteCompArrays()
            frmMain.draw2Dgraph()
        Else

            frmMain.myMsgBox("min must be less than max!", myMsgBoxType.Ok)
        End If

    End Sub

    ''' <summary>
    ''' Derives every fuel entry from the MAP entry in the same column, both in ECU units, and
    ''' rounds with CShort. With pressure type 1, a MAP value of 1013 gives 1013 / 10.1325 ≈ 99.98,
    ''' stored as 100. Type 0 also divides by 0.145037, so 147 gives 147 / 1.469587 ≈ 100.03, stored
    ''' as 100. Any other pressure type matches no Case and leaves the fuel array unchanged.
    ''' </summary>
    Private Sub setFuelButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim b As Integer

        For b = 0 To mapGrid.ColumnCount - 1

            Select Case engineData.systemPressureType
                Case 1
                    engineData.mapCompFuelArray(b) = CShort(engineData.mapCompMapArray(b) / 10.1325)
                Case 0
                    engineData.mapCompFuelArray(b) = CShort(engineData.mapCompMapArray(b) / 0.145037 / 10.1325)
            End Select


        Next b

        loadData()
        frmEthernet.WriteCompArrays()
        frmMain.draw2Dgraph()

    End Sub

    ''' <summary>
    ''' After setup, maps the box state to 1 or 0 and writes the setup block only when that differs
    ''' from engineData, so reapplying an unchanged state sends nothing; the setup form's fuel
    ''' enables are refreshed only while that form is visible.
    ''' </summary>
    Private Sub fuelCompEnableCheckChanged(ByVal sender As System.Object _
                                           , ByVal e As System.EventArgs)
        Dim newValue As Byte

        If setupFlag = False Then

            If fuelCompEnable.Checked = True Then
                newValue = 1
            Else
                newValue = 0
            End If

            If engineData.fuelCompMapEnable <> newValue Then

                engineData.fuelCompMapEnable = newValue
                frmEthernet.WriteSetupBlock()

            End If

        End If

        If frmSetup.Visible = True Then
            frmSetup.setupFuelEnables()
        End If

        ' setupEnables sets Checked again, but to the value just stored, so CheckedChanged is not
        ' raised a second time.
        setupEnables()

    End Sub

    ''' <summary>
    ''' Same flow as the fuel handler, for the ignition enable and the setup form's ignition
    ''' enables.
    ''' </summary>
    Private Sub ignitioncompEnableCheckChanged(ByVal sender As System.Object _
                                               , ByVal e As System.EventArgs)
        Dim newValue As Byte

        If setupFlag = False Then

            If ignitionCompEnable.Checked = True Then
                newValue = 1
            Else
                newValue = 0
            End If

            If engineData.ignitionCompMapEnable <> newValue Then

                engineData.ignitionCompMapEnable = newValue
                frmEthernet.WriteSetupBlock()

            End If

        End If

        If frmSetup.Visible = True Then
            frmSetup.setupIgnitionEnables()
        End If

        setupEnables()

    End Sub

    ''' <summary>
    ''' Derives every enable and colour from engineData: with no MAP sensor the MAP grid, auto-fill
    ''' frame and both checkboxes are disabled and grey, and each compensation grid is active only
    ''' when its engineData enable is nonzero.
    ''' </summary>
    Public Sub setupEnables()

        Dim mapEnabled, fuelEnabled, ignitionEnabled As Boolean
        Dim myCol, myRow As Integer

        If engineData.mapSensorType = MAP_SENSOR_TYPE_NONE Then
            ' Clearing a checked box here raises CheckedChanged, whose handler stores 0 into
            ' engineData and writes the setup block, so a missing MAP sensor also turns the stored
            ' enables off.
            fuelCompEnable.Checked = False
            fuelCompEnable.Enabled = False
            ignitionCompEnable.Checked = False
            ignitionCompEnable.Enabled = False
            Debug.Print("SetupEnables False")
            setFrame.Enabled = False
            mapEnabled = False
        Else
            mapEnabled = True
        End If

        With mapGrid
            .Enabled = mapEnabled

            For myCol = 0 To .ColumnCount - 1
                For myRow = 0 To .RowCount - 1

                    If mapEnabled = True Then
                        .Item(myCol, myRow).Style.BackColor = axisBackColor
                    Else
                        .Item(myCol, myRow).Style.BackColor = DISABLE_COLOR
                    End If

                Next myRow
            Next myCol
        End With

        setFrame.Enabled = mapEnabled

        fuelCompEnable.Enabled = mapEnabled
        ignitionCompEnable.Enabled = mapEnabled

        ' The selection of a disabled grid is cleared so it shows no highlighted cells while
        ' greyed out.
        If engineData.fuelCompMapEnable = 0 Or mapEnabled = False Then
            fuelCompEnable.Checked = False
            fuelEnabled = False
            fuelGrid.ClearSelection()
        Else
            fuelCompEnable.Checked = True
            fuelEnabled = True
        End If

        If engineData.ignitionCompMapEnable = 0 Or mapEnabled = False Then
            ignitionCompEnable.Checked = False
            ignitionEnabled = False
            ignitionGrid.ClearSelection()
        Else
            ignitionCompEnable.Checked = True
            ignitionEnabled = True
        End If

        With fuelGrid
            .Enabled = fuelEnabled

            For myCol = 0 To .ColumnCount - 1
                For myRow = 0 To .RowCount - 1

                    If fuelEnabled = True Then
                        .Item(myCol, myRow).Style.BackColor = myColor
                    Else
                        .Item(myCol, myRow).Style.BackColor = DISABLE_COLOR
                    End If

                Next myRow
            Next myCol
        End With

        With ignitionGrid
            .Enabled = ignitionEnabled

            For myCol = 0 To .ColumnCount - 1
                For myRow = 0 To .RowCount - 1

                    If ignitionEnabled = True Then
                        .Item(myCol, myRow).Style.BackColor = myColor
                    Else
                        .Item(myCol, myRow).Style.BackColor = DISABLE_COLOR
                    End If

                Next myRow
            Next myCol
        End With

    End Sub

    ''' <summary>
    ''' Converts each ECU-unit entry to display units with one decimal for the three grids. The
    ''' min/max text boxes show the first and the last entry of the MAP array; the last one matches
    ''' grid column 16 only when the array has exactly 17 entries. Only the MAP label's unit text
    ''' depends on systemPressureType, since the same EcuUnitsToPressure call is made in every case.
    ''' Ends with setupEnables so colours and checkboxes follow the loaded enables.
    ''' </summary>
    Public Sub loadData()

        Dim myCol, c As Integer

        With fuelGrid

            For myCol = 0 To .ColumnCount - 1

                .Item(myCol, 0).Value = EcuUnitsToPercent(engineData.mapCompFuelArray(myCol)).ToString("F1")

            Next myCol

        End With

        With mapGrid

            For myCol = 0 To .ColumnCount - 1
                .Item(myCol, 0).Value = EcuUnitsToPressure(engineData.mapCompMapArray(myCol)).ToString("F1")

            Next myCol
        End With

        With ignitionGrid

            For c = 0 To .ColumnCount - 1
                .Item(c, 0).Value = EcuUnitsToAngle(engineData.mapCompIgnitionArray(c)).ToString("F1")
            Next c

        End With

        myLabel(1).Text = "MAP Compensation - Fuel (%)"
        myLabel(2).Text = "MAP Compensation - Ignition (deg)"

        Select Case engineData.systemPressureType
            Case 1
                myLabel(0).Text = "MAP Values (kPa)"
                setText(0).Text = EcuUnitsToPressure(engineData.mapCompMapArray(0)).ToString("F1")
                setText(1).Text = EcuUnitsToPressure(engineData.mapCompMapArray(UBound(engineData.mapCompMapArray))).ToString("F1")
            Case 0
                myLabel(0).Text = "MAP Values (psi)"
                setText(0).Text = EcuUnitsToPressure(engineData.mapCompMapArray(0)).ToString("F1")
                setText(1).Text = EcuUnitsToPressure(engineData.mapCompMapArray(UBound(engineData.mapCompMapArray))).ToString("F1")
            Case Else
                myLabel(0).Text = "MAP Values (unknown)"
                setText(0).Text = EcuUnitsToPressure(engineData.mapCompMapArray(0)).ToString("F1")
                setText(1).Text = EcuUnitsToPressure(engineData.mapCompMapArray(UBound(engineData.mapCompMapArray))).ToString("F1")
        End Select

        setupEnables()

    End Sub

    ''' <summary>
    ''' Stacks the sections top to bottom: fuel checkbox and label, fuel grid, ignition checkbox and
    ''' label, ignition grid, MAP label and grid, then the auto-fill frame. Each grid is sized to
    ''' its cells: one 24-pixel row plus 4 gives 28 high, and 17 columns of 40 plus 1 pixel each
    ''' give 697 wide.
    ''' </summary>
    Private Sub moveFrame()

        Dim r, g, b, maxWidth, maxHeight As Single
        Dim i, c As Integer


        fuelCompEnable.Location = New Point(10, 20)

        With fuelGrid

            maxHeight = 0
            For i = 0 To .RowCount - 1
                .Rows(i).Height = 24
                maxHeight = maxHeight + .Rows(i).Height
            Next i

            maxHeight = maxHeight + 4

            maxWidth = 0
            For c = 0 To .ColumnCount - 1
                .Columns(c).Width = 40
                maxWidth = maxWidth + .Columns(c).Width + 1
            Next c

            .ClearSelection()
            .Size = New Point(CInt(maxWidth), CInt(maxHeight))

        End With

        'center  label 
        r = fuelGrid.Width / 2 - myLabel(1).Width / 2
        myLabel(1).Location = New Point(CInt(r), fuelCompEnable.Top)

        fuelGrid.Location = New Point(10, myLabel(1).Bottom + 10)

        ignitionCompEnable.Location = New Point(10, fuelGrid.Bottom + 15)

        With ignitionGrid

            maxHeight = 0
            For i = 0 To .RowCount - 1
                .Rows(i).Height = 24
                maxHeight = maxHeight + .Rows(i).Height
            Next i

            maxHeight = maxHeight + 4

            maxWidth = 0
            For c = 0 To .ColumnCount - 1
                .Columns(c).Width = 40
                maxWidth = maxWidth + .Columns(c).Width + 1
            Next c

            .ClearSelection()
            .Size = New Point(CInt(maxWidth), CInt(maxHeight))

        End With

        'center  label 
        g = ignitionGrid.Width / 2 - myLabel(2).Width / 2
        myLabel(2).Location = New Point(CInt(g), ignitionCompEnable.Top)

        ignitionGrid.Location = New Point(10, myLabel(2).Bottom + 10)


        With mapGrid

            maxHeight = 0
            For i = 0 To .RowCount - 1
                .Rows(i).Height = 24
                maxHeight = maxHeight + .Rows(i).Height
            Next i

            maxHeight = maxHeight + 4

            maxWidth = 0
            For c = 0 To .ColumnCount - 1
                .Columns(c).Width = 40
                maxWidth = maxWidth + .Columns(c).Width + 1
            Next c

            .ClearSelection()
            .Size = New Point(CInt(maxWidth), CInt(maxHeight))

        End With

        b = mapGrid.Width / 2 - myLabel(0).Width / 2
        myLabel(0).Location = New Point(CInt(b), ignitionGrid.Bottom + 15)


        mapGrid.Location = New Point(10, myLabel(0).Bottom + 10)

        setFrame.Location = New Point(10, mapGrid.Bottom + 10)

        ' The labels are shifted down by LabelToTextBoxOffset to line up with the text boxes. Both
        ' boxes start 10 pixels right of label 0, and the second row starts 10 pixels below label
        ' 0.
        setLabel(0).Location = New Point(40, 20 + LabelToTextBoxOffset)
        Dim row2 As Single = setLabel(0).Bottom + 10
        setLabel(1).Location = New Point(40, row2 + LabelToTextBoxOffset)

        Dim col2 As Single = setLabel(0).Right + 10
        setText(0).Location = New Point(CInt(col2), 20)
        setText(1).Location = New Point(CInt(col2), CInt(row2))

        ' The frame width follows the widest button plus a 20-pixel margin, and both buttons are
        ' centred in that width.
        setFrame.Width = setFuelButton.Width + 20

        setButton.Location = New Point(CInt(setFrame.Width / 2 - setButton.Width / 2), setText(1).Bottom + 10)
        setFuelButton.Location = New Point(CInt(setFrame.Width / 2 - setFuelButton.Width / 2), setButton.Bottom + 10)

        setFrame.Height = setFuelButton.Bottom + 10

    End Sub

    ''' <summary>
    ''' The MAP grid leaves mapCompWindowFocusFlag unchanged, while the fuel and ignition grids set
    ''' it to 2 and 1 before redrawing the graph.
    ''' </summary>
    Private Sub mapGridGotFocus(ByVal sender As Object, ByVal e As System.EventArgs)

        gridWithFocus = MAP_GRID
        fuelGrid.ClearSelection()
        ignitionGrid.ClearSelection()

    End Sub

    Private Sub percentGridGotFocus(ByVal sender As Object, ByVal e As System.EventArgs)

        gridWithFocus = PERCENT_GRID
        mapGrid.ClearSelection()
        ignitionGrid.ClearSelection()

        mapCompWindowFocusFlag = 2
        frmMain.draw2Dgraph()

    End Sub

    Private Sub degGridGotFocus(ByVal sender As Object, ByVal e As System.EventArgs)

        gridWithFocus = DEG_GRID
        mapGrid.ClearSelection()
        fuelGrid.ClearSelection()

        mapCompWindowFocusFlag = 1
        frmMain.draw2Dgraph()

    End Sub

    ''' <summary>
    ''' The selected span is captured when editing starts, so the end-edit handler can apply the
    ''' typed value to every selected column.
    ''' </summary>
    Private Sub mapGrid_CellBeginEdit(ByVal sender As Object, ByVal e As DataGridViewCellCancelEventArgs) _
        Handles mapGrid.CellBeginEdit

        mapGrid.Item(e.ColumnIndex, e.RowIndex).Style.BackColor = Color.White

        FindMaxMinSelectedRegionMap()

    End Sub

    ''' <summary>
    ''' Restores the axis colour. Unless the edit was cancelled with Esc, it stores the value column
    ''' by column through adjustMapArray with the increasing check on, then sends the arrays.
    ''' </summary>
    Private Sub mapGrid_CellEndEdit(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) _
        Handles mapGrid.CellEndEdit

        Dim value As Single
        Dim index As Integer

        mapGrid.Item(e.ColumnIndex, e.RowIndex).Style.BackColor = axisBackColor

        If mapGrid.myEscKeyPressedFlag = True Then
            Exit Sub
        End If

        ' If the text cannot be converted, the stored value of the edited column is used, and only
        ' that column is written, so the rest of the selected range keeps its values.
        Try
            value = CType(mapGrid.Item(e.ColumnIndex, e.RowIndex).Value, Single)
        Catch
            value = EcuUnitsToPressure(engineData.mapCompMapArray(e.ColumnIndex))
            selectedColMin = e.ColumnIndex : selectedColMax = e.ColumnIndex
        End Try

        For index = selectedColMin To selectedColMax
            adjustMapArray(value, index, True)
        Next

        frmEthernet.WriteCompArrays()
        frmMain.draw2Dgraph()

    End Sub

    ''' <summary>
    ''' Scans the selected cells for the smallest and largest column index; rows are ignored since
    ''' each grid has one row. Selecting columns 5, 2 and 9 gives 2 to 9, and the callers then treat
    ''' every column from 2 to 9 as selected. With no selection the previous bounds stay in place.
    ''' </summary>
    Private Sub FindMaxMinSelectedRegionMap()

        Dim i, cellCount, colTemp As Integer

        cellCount = mapGrid.GetCellCount(DataGridViewElementStates.Selected)

        If cellCount <> 0 Then
            selectedColMax = mapGrid.SelectedCells.Item(0).ColumnIndex
            selectedColMin = mapGrid.SelectedCells.Item(0).ColumnIndex

            If cellCount >= 2 Then
                For i = 1 To cellCount - 1

                    colTemp = mapGrid.SelectedCells.Item(i).ColumnIndex

                    If selectedColMax < colTemp Then
                        selectedColMax = colTemp
                    End If

                    If selectedColMin > colTemp Then
                        selectedColMin = colTemp
                    End If
                Next i

            End If

        End If

    End Sub

    ''' <summary>
    ''' Converts a display value to ECU units and stores it. With checkForIncreasingFlag,
    ''' showWarning ends True only when the stored neighbours allow the value: it must be above the
    ''' previous entry and below the next, with the first column checking only the next and the last
    ''' only the previous. With stored neighbours 40 and 60, 50 is accepted, while 40 or 60 are
    ''' rejected.
    ''' </summary>
    Private Sub adjustMapArray(ByVal Value As Single, ByVal index As Integer, ByVal checkForIncreasingFlag As Boolean)

        Dim showWarning As Boolean

        Dim EcuUnits As Short = PressureToEcuUnits(Value)

        Dim high As Integer = UBound(engineData.mapCompMapArray)

        If checkForIncreasingFlag = True Then

            showWarning = False

            'validate that MAP values always increase


            If index = 0 Then
                'first index
                If EcuUnits < engineData.mapCompMapArray(index + 1) Then
                    showWarning = True
                End If
            ElseIf index = high Then
                'last index
                If EcuUnits > engineData.mapCompMapArray(index - 1) Then
                    showWarning = True
                End If
            Else
                'in between
                If EcuUnits > engineData.mapCompMapArray(index - 1) And _
                    EcuUnits < engineData.mapCompMapArray(index + 1) Then
                    showWarning = True
                End If
            End If
        Else
            ' Without the check every value is accepted; SmoothMap relies on this because its
            ' interpolated series already rises.
            showWarning = True
        End If


        If showWarning = True Then
            ' On acceptance the array and cell change only when the units differ, and the cell is
            ' rewritten in the one-decimal form of the stored units.
            If EcuUnits <> engineData.mapCompMapArray(index) Then
                engineData.mapCompMapArray(index) = EcuUnits
                mapGrid.Item(index, 0).Value = EcuUnitsToPressure(EcuUnits).ToString("F1")
            End If
        Else
            frmMain.myMsgBox("MAP axis must be increasing!", myMsgBoxType.Ok)
            ' On rejection the cell text is put back to the stored value, so the grid never shows
            ' an unstored number.
            mapGrid.Item(index, 0).Value = EcuUnitsToPressure(engineData.mapCompMapArray(index)).ToString("F1")
        End If


    End Sub

    Private Sub percentGrid_CellBeginEdit(ByVal sender As Object, ByVal e As DataGridViewCellCancelEventArgs) _
    Handles fuelGrid.CellBeginEdit

        fuelGrid.Item(e.ColumnIndex, e.RowIndex).Style.BackColor = Color.White

        FindMaxMinSelectedRegionPercent()

    End Sub

    ''' <summary>
    ''' Same flow as the MAP end-edit handler, but percent values have no ordering rule and go
    ''' through adjustPercentArray.
    ''' </summary>
    Private Sub percentGrid_CellEndEdit(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) _
        Handles fuelGrid.CellEndEdit

        Dim value As Single
        Dim index As Integer

        fuelGrid.Item(e.ColumnIndex, e.RowIndex).Style.BackColor = myColor

        If fuelGrid.myEscKeyPressedFlag = True Then
            Exit Sub
        End If

        Try
            value = CType(fuelGrid.Item(e.ColumnIndex, e.RowIndex).Value, Single)
        Catch
            value = EcuUnitsToPercent(engineData.mapCompFuelArray(e.ColumnIndex))
            selectedColMin = e.ColumnIndex : selectedColMax = e.ColumnIndex
        End Try

        For index = selectedColMin To selectedColMax
            adjustPercentArray(value, index)
        Next

        frmEthernet.WriteCompArrays()
        frmMain.draw2Dgraph()

    End Sub

    ''' <summary>
    ''' Selection scan for the fuel grid, filling the same shared bounds.
    ''' </summary>
    Private Sub FindMaxMinSelectedRegionPercent()

        Dim i, cellCount, colTemp As Integer

        cellCount = fuelGrid.GetCellCount(DataGridViewElementStates.Selected)

        If cellCount <> 0 Then
            selectedColMax = fuelGrid.SelectedCells.Item(0).ColumnIndex
            selectedColMin = fuelGrid.SelectedCells.Item(0).ColumnIndex

            If cellCount >= 2 Then
                For i = 1 To cellCount - 1

                    colTemp = fuelGrid.SelectedCells.Item(i).ColumnIndex

                    If selectedColMax < colTemp Then
                        selectedColMax = colTemp
                    End If

                    If selectedColMin > colTemp Then
                        selectedColMin = colTemp
                    End If

                Next i

            End If

        End If

    End Sub

    ''' <summary>
    ''' Stores the percent in ECU units only when it differs, then rewrites the cell from the stored
    ''' units, so the grid shows the rounded value that was actually kept.
    ''' </summary>
    Private Sub adjustPercentArray(ByVal Value As Single, ByVal index As Integer)

        Dim Percent As Short

        Percent = PercentToEcuUnits(Value)

        If Percent <> engineData.mapCompFuelArray(index) Then

            engineData.mapCompFuelArray(index) = Percent

            fuelGrid.Item(index, 0).Value = EcuUnitsToPercent(Percent).ToString("F1")

        End If

    End Sub

    Private Sub degGrid_CellBeginEdit(ByVal sender As Object, ByVal e As DataGridViewCellCancelEventArgs) _
    Handles ignitionGrid.CellBeginEdit

        ignitionGrid.Item(e.ColumnIndex, e.RowIndex).Style.BackColor = Color.White

        FindMaxMinSelectedRegionDeg()

    End Sub

    ''' <summary>
    ''' Ignition version of the end-edit flow, using angle conversions and adjustDegArray.
    ''' </summary>
    Private Sub degGrid_CellEndEdit(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) _
        Handles ignitionGrid.CellEndEdit

        Dim value As Single
        Dim index As Integer

        ignitionGrid.Item(e.ColumnIndex, e.RowIndex).Style.BackColor = myColor

        If ignitionGrid.myEscKeyPressedFlag = True Then
            Exit Sub
        End If

        Try
            value = CType(ignitionGrid.Item(e.ColumnIndex, e.RowIndex).Value, Single)
        Catch
            value = EcuUnitsToAngle(engineData.mapCompIgnitionArray(e.ColumnIndex))
            selectedColMin = e.ColumnIndex : selectedColMax = e.ColumnIndex
        End Try

        For index = selectedColMin To selectedColMax
            adjustDegArray(value, index)
        Next

        frmEthernet.WriteCompArrays()
        frmMain.draw2Dgraph()

    End Sub

    Private Sub FindMaxMinSelectedRegionDeg()

        Dim i, cellCount, colTemp As Integer

        cellCount = ignitionGrid.GetCellCount(DataGridViewElementStates.Selected)

        If cellCount <> 0 Then
            selectedColMax = ignitionGrid.SelectedCells.Item(0).ColumnIndex
            selectedColMin = ignitionGrid.SelectedCells.Item(0).ColumnIndex

            If cellCount >= 2 Then
                For i = 1 To cellCount - 1

                    colTemp = ignitionGrid.SelectedCells.Item(i).ColumnIndex

                    If selectedColMax < colTemp Then
                        selectedColMax = colTemp
                    End If

                    If selectedColMin > colTemp Then
                        selectedColMin = colTemp
                    End If

                Next i

            End If

        End If

    End Sub

    ''' <summary>
    ''' Same store-if-changed and rewrite pattern as adjustPercentArray, for ignition degrees.
    ''' </summary>
    Private Sub adjustDegArray(ByVal Value As Single, ByVal index As Integer)

        Dim Deg As Short

        Deg = AngleToEcuUnits(Value)

        If Deg <> engineData.mapCompIgnitionArray(index) Then

            engineData.mapCompIgnitionArray(index) = Deg

            ignitionGrid.Item(index, 0).Value = EcuUnitsToAngle(Deg).ToString("F1")

        End If

    End Sub

    Private Sub menuSmooth_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles menuSmooth.Click

        Smooth()

    End Sub

    ''' <summary>
    ''' Recomputes the selected span of the grid recorded in gridWithFocus, interpolates it, and
    ''' then sends the arrays and redraws; NO_GRID, as set on every activation, only shows a
    ''' message.
    ''' </summary>
    Private Sub Smooth()

        Select Case gridWithFocus

            Case NO_GRID

                MsgBox("No grid")

            Case MAP_GRID

                FindMaxMinSelectedRegionMap()
                SmoothMap(selectedColMin, selectedColMax)
                frmEthernet.WriteCompArrays()
                frmMain.draw2Dgraph()

            Case PERCENT_GRID

                FindMaxMinSelectedRegionPercent()
                SmoothPercent(selectedColMin, selectedColMax)
                frmEthernet.WriteCompArrays()
                frmMain.draw2Dgraph()

            Case DEG_GRID

                FindMaxMinSelectedRegionDeg()
                SmoothDeg(selectedColMin, selectedColMax)
                frmEthernet.WriteCompArrays()
                frmMain.draw2Dgraph()

            Case Else

                MsgBox("Unknown ")

        End Select

    End Sub

    ''' <summary>
    ''' Interpolates linearly between the two end cells of the span, reading the display values back
    ''' from the grid text. For columns 2 to 6 holding 10 and 30, the step is 20/4 = 5, giving 10,
    ''' 15, 20, 25, 30. A single-column span (length 0) changes nothing, and a non-rising span shows
    ''' the message and leaves the row as it is.
    ''' </summary>
    Private Sub SmoothMap(ByVal colMin As Integer, ByVal colMax As Integer)

        Dim i, length As Integer
        Dim dif, delta, second, first, Value As Single

        length = colMax - colMin

        If length <> 0 Then

            second = CType(mapGrid.Item(colMax, 0).Value, Single)
            first = CType(mapGrid.Item(colMin, 0).Value, Single)

            If second > first Then
                dif = second - first
                delta = dif / length

                For i = colMin To colMax
                    Value = first + (delta * (i - colMin))

                    adjustMapArray(Value, i, False)

                Next i
            Else
                frmMain.myMsgBox("MAP axis must be increasing!", myMsgBoxType.Ok)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Same interpolation as SmoothMap without the rising check, so falling runs are allowed: 0 to
    ''' -4 over columns 0 to 4 gives 0, -1, -2, -3, -4.
    ''' </summary>
    Private Sub SmoothPercent(ByVal colMin As Integer, ByVal colMax As Integer)

        Dim i, length As Integer
        Dim dif, delta, second, first, Value As Single

        length = colMax - colMin

        If length <> 0 Then

            second = CType(fuelGrid.Item(colMax, 0).Value, Single)
            first = CType(fuelGrid.Item(colMin, 0).Value, Single)

            dif = second - first
            delta = dif / length

            For i = colMin To colMax
                Value = first + (delta * (i - colMin))

                adjustPercentArray(Value, i)

            Next i
        End If

    End Sub

    ''' <summary>
    ''' Ignition version of the interpolation; like SmoothPercent it accepts rising or falling end
    ''' values and writes through adjustDegArray.
    ''' </summary>
    Private Sub SmoothDeg(ByVal colMin As Integer, ByVal colMax As Integer)

        Dim i, length As Integer
        Dim dif, delta, second, first, Value As Single

        length = colMax - colMin

        If length <> 0 Then

            second = CType(ignitionGrid.Item(colMax, 0).Value, Single)
            first = CType(ignitionGrid.Item(colMin, 0).Value, Single)

            dif = second - first
            delta = dif / length

            For i = colMin To colMax
                Value = first + (delta * (i - colMin))

                adjustDegArray(Value, i)

            Next i
        End If

    End Sub

End Class
