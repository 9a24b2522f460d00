' Shows a two-sided status grid of error flags and counters. `UpdateValues` either fills it from
' `realTimeData` and `engineData` or, when `ecuOnline` is False, hands off to `displayOffLine`,
' which writes labels only. The left half (columns 2 to 5) lists injector and coil over-current
' and clipping rows, and the right half (columns 7 to 10) lists digital outputs and sensor range
' checks through `upDateDo` and `upDateSensor`. Window size, position and open state are shared
' with the rest of the program through `saveWindow(windowNumber)`, and the buttons send counter
' resets through `frmEthernet`.
Option Explicit On
#Const DEBUG = 1

Imports System.Drawing
Imports System.Windows.Forms

Imports System.Net.Sockets
Imports System.Threading

Public Class frmStatus

    ''' <summary>
    ''' Index of this form's slot in `saveWindow`; the constructor sets it to 18, the same value
    ''' `frmActivated` writes into `windowWithFocus`.
    ''' </summary>
    Dim windowNumber As Integer
    ''' <summary>
    ''' True from construction until `SetupWindow` finishes, after which it stays False.
    ''' </summary>
    Dim setupFlag As Boolean
    ''' <summary>
    ''' Owned by this form: it is created in the constructor, added to `Controls` in `SetupFrame`,
    ''' and laid out again on every resize.
    ''' </summary>
    Dim grid As statusGrid

    ''' <summary>
    ''' Colours for a cell in error: a live fault or a non-zero error counter. The other two colours
    ''' are used for the normal state and to clear cells; all four are set in `SetupFrame`.
    ''' </summary>
    Public errorBackColor As System.Drawing.Color
    Public errorForeColor As System.Drawing.Color
    Public gridBackColor As System.Drawing.Color
    Public gridForeColor As System.Drawing.Color


    ''' <summary>
    ''' Creates the grid before `InitializeComponent`, so the later steps can use it. `SetupFrame`
    ''' then adds it to the form, sets its columns and row count, and fills it once.
    ''' </summary>
    Public Sub New()

        MyBase.New()

        grid = New statusGrid

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        grid.Visible = True

        Me.Text = "System Status"

        ' `fontSize8` is converted to Single because the `Font` constructor takes the size in
        ' points as a Single.
        Me.Font = New Font("Arial", CSng(fontSize8), FontStyle.Regular)

        ' Must be set before `SetupFrame` and before any of the `saveWindow` routines run, because
        ' they all index by it.
        windowNumber = 18
        setupFlag = True
        SetupFrame()
        Me.DoubleBuffered = True

    End Sub

    '***************************************************************************
    'Form and Window Operations
    '***************************************************************************

    'the user activated a window so this will be come the focus window
    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated

        ' Uses the same literal 18 as `windowNumber`, so the two must change together.
        windowWithFocus = 18

    End Sub

    'The window is no longer in focus
    'New window with focus will be done after this is done      
    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate

        windowWithFocus = 0

    End Sub

    ''' <summary>
    ''' A user close marks the window as not open, while other close reasons keep its open flag. The
    ''' window state is saved in either case.
    ''' </summary>
    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        If e.CloseReason = CloseReason.UserClosing Then
            saveWindow(windowNumber).open = False
        End If

        saveWindow(windowNumber).windowState = Me.WindowState

        ' When `overrideDisposeFlag` is set, the close is cancelled and the form is only hidden,
        ' so this instance and its grid stay alive and can be shown again.
        If overrideDisposeFlag = True Then
            e.Cancel = True
            Me.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Restores the saved bounds only while the form is in the Normal state, then applies the saved
    ''' window state. For example, a form saved as maximised gets its normal-size bounds first and
    ''' is then maximised, so restoring it later returns to those bounds.
    ''' </summary>
    Public Sub SetupWindow()

        saveWindow(windowNumber).open = True

        If Me.WindowState = FormWindowState.Normal Then

            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
            Me.Width = saveWindow(windowNumber).width
            Me.Height = saveWindow(windowNumber).height

        End If

        Me.WindowState = saveWindow(windowNumber).windowState

        Me.Visible = True

        setupFlag = False

    End Sub

    ''' <summary>
    ''' Records bounds only in the Normal state, so the stored size and position never hold
    ''' maximised or minimised values; `SetupWindow` depends on that.
    ''' </summary>
    Public Sub SaveFormPosition()

        If Me.WindowState = FormWindowState.Normal Then

            saveWindow(windowNumber).top = Me.Top
            saveWindow(windowNumber).left = Me.Left
            saveWindow(windowNumber).width = Me.Width
            saveWindow(windowNumber).height = Me.Height

        End If

    End Sub

    '***************************************************************************
    'Main Form Controls
    '***************************************************************************
  
    Private Sub frmStatus_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize

        ' The buttons keep a fixed width of 150 and sit in one row 10 pixels apart. Button1 is at
        ' x=10, Button4 at x=170 and Button3 at x=330, whether Button4 is visible or not. Button2
        ' is not placed.
        Button1.Width = 150
        Button2.Width = 150
        Button3.Width = 150
        Button4.Width = 150

        Button1.Location = New Point(10, 10)
        Button4.Location = New Point(Button1.Right + 10, 10)
        Button3.Location = New Point(Button4.Right + 10, 10)

        ' The grid starts 10 pixels below the button row and fills the rest of the client area
        ' with a 10-pixel margin. A client width of 800 gives a grid width of 780.
        grid.Location = New Point(10, Button1.Bottom + 10)
        grid.Width = Me.ClientSize.Width - 20
        grid.Height = Me.ClientSize.Height - grid.Top - 10


    End Sub

    ''' <summary>
    ''' Saves bounds only once a drag or resize ends, instead of on every intermediate `Resize`
    ''' event.
    ''' </summary>
    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As EventArgs) Handles Me.ResizeEnd
        SaveFormPosition()
        Me.Refresh()
    End Sub


    '***************************************************************************
    'Main Frame Controls
    '***************************************************************************

    'Create the layout, populate controls with text and create art
    Private Sub SetupFrame()

        ' This `Graphics` object exists only to measure sample strings for column widths and is
        ' disposed at the end of this method.
        Dim gx As Graphics = Me.CreateGraphics

        errorBackColor = System.Drawing.Color.Yellow
        errorForeColor = System.Drawing.Color.Black
        gridBackColor = System.Drawing.Color.LightBlue
        gridForeColor = System.Drawing.Color.Black

        Button1.Text = "Reset Error Counters"
        Button2.Text = ""
        Button3.Text = "Global Reset"
        Button4.Text = "Reset User Hour Meter"

        Button2.Visible = False
        Button4.Visible = False

        ' The grid must be added to the form and given its column count before any
        ' `grid.Columns(n)` access below, or those indexes would not exist.
        Me.Controls.Add(grid)
        grid.ColumnCount = 11
        grid.ReadOnly = True

        'only show some stuff to the skull crusher
        If superUserFlag = True Then
            grid.Columns(5).Visible = True
            Button3.Visible = True
            grid.Columns(10).Visible = True
        Else
            grid.Columns(5).Visible = False
            Button3.Visible = False
            grid.Columns(10).Visible = False
        End If

        ' Twenty-eight rows are row 0 for headers plus rows 1 to 27. The right half ends with the
        ' MAF (Low) sensor on row 27, so adding a row there needs a larger `RowCount`.
        grid.RowCount = 28
        grid.Visible = True
        grid.Columns(0).Width = 10
        grid.Columns(1).Width = 10
        ' Each width is the measured width of a sample string in the grid font plus 10 pixels of
        ' padding. The right-hand status, error and total columns copy the left-hand widths, so
        ' both halves line up.
        grid.Columns(2).Width = CInt(gx.MeasureString("  Injector #8 Over Current   ", grid.Font).Width + 10)
        grid.Columns(3).Width = CInt(gx.MeasureString("  Real Time Status", grid.Font).Width + 10)
        grid.Columns(4).Width = CInt(gx.MeasureString("   Total Error Count   ", grid.Font).Width + 10)
        grid.Columns(5).Width = CInt(gx.MeasureString("   Total Count   ", grid.Font).Width + 10)
        grid.Columns(6).Width = 30
        grid.Columns(7).Width = CInt(gx.MeasureString("  Digital Output #10 Over Current   ", grid.Font).Width + 10)
        grid.Columns(8).Width = grid.Columns(3).Width
        grid.Columns(9).Width = grid.Columns(4).Width
        grid.Columns(10).Width = grid.Columns(5).Width

        ' Fills the grid once here, so the form shows content before any other caller refreshes
        ' it.
        UpdateValues()

        gx.Dispose()

    End Sub


    '*************************
    'Data Refresh Routines
    '*************************

    Public Sub UpdateValues()

        Dim ii As Integer
        Dim jj As Integer
        Dim value As Byte

        'if we are not connected to the ecu then put
        'some bogus stuff in for status
        If ecuOnline = False Then
            realTimeData.p2SystemStatus = 1
            realTimeData.digitalOutputEnable1 = 255
            realTimeData.digitalOutputEnable2 = 255
        End If

        ' Starts at row 1 so the header row is not cleared. Every data cell is emptied and reset
        ' to the normal colours, so rows that this call does not rewrite stay blank.
        For ii = 0 To grid.ColumnCount - 1
            For jj = 1 To grid.RowCount - 1
                grid(ii, jj).Value = ""
                grid(ii, jj).Style.BackColor = gridBackColor
                grid(ii, jj).Style.ForeColor = gridForeColor
            Next
        Next

        ' Columns 0 and 1 are always hidden; they only push the visible columns to indexes 2 and
        ' up.
        grid.Columns(0).Visible = False
        grid.Columns(1).Visible = False

        grid(0, 0).Value = ""
        grid(1, 0).Value = ""

        grid(2, 0).Value = "Parameter"
        grid(3, 0).Value = "Real Time Status"
        grid(4, 0).Value = "Total Error Count"
        grid(5, 0).Value = "Total Count"

        ' Column 6 is a blank 30-pixel spacer between the left and right halves.
        grid(6, 0).Value = " "

        grid(7, 0).Value = "Parameter"
        grid(8, 0).Value = "Real Time Status"
        grid(9, 0).Value = "Total Error Count"
        grid(10, 0).Value = "Total Count"

        If ecuOnline = True Then

            ' Row counter for the left half. With injectors present, rows 1 to 8 are injectors,
            ' row 9 is Open Time Clipped and row 10 is blank. Coils then start at row 11. With
            ' `ignitionOnlyFlag` set, coils start at row 1.
            jj = 1

            If ignitionOnlyFlag = False Then
                'injectors
                For ii = 0 To 7

                    grid(2, jj).Value = "Injector # " & CStr(ii + 1) & " Over Current"
                    ' Column 4 shows the resettable counter and turns to the error colours when it
                    ' is above zero. Column 5 shows the running total. The "F0" format prints the
                    ' count with no decimals.
                    grid(4, jj).Value = Format(engineData.injectorOverCurrentCounter(ii), "F0")
                    grid(5, jj).Value = Format(engineData.injectorOverCurrentCounterTotal(ii), "F0")
                    If engineData.injectorOverCurrentCounter(ii) > 0 Then
                        grid(4, jj).Style.BackColor = errorBackColor
                        grid(4, jj).Style.ForeColor = errorForeColor
                    Else
                        grid(4, jj).Style.BackColor = gridBackColor
                        grid(4, jj).Style.ForeColor = gridForeColor
                    End If

                    ' Each injector has one bit in `p2InjectorStatus`; for example, injector 4
                    ' (ii=3) tests bit value 8. A set bit means a live over-current.
                    value = CByte(2 ^ ii)
                    If (realTimeData.p2InjectorStatus And value) <> 0 Then
                        grid(3, jj).Value = "Over Current"
                        grid(3, jj).Style.BackColor = errorBackColor
                        grid(3, jj).Style.ForeColor = errorForeColor
                    Else
                        grid(3, jj).Value = "OK"
                        grid(3, jj).Style.BackColor = gridBackColor
                        grid(3, jj).Style.ForeColor = gridForeColor
                    End If
                    jj = jj + 1

                Next

                'injector open loop timeout
                grid(2, jj).Value = "Open Time Clipped"
                grid(4, jj).Value = Format(engineData.coilInjectorClippedCounter(0), "F0")
                grid(5, jj).Value = Format(engineData.coilInjectorClippedCounterTotal(0), "F0")
                If engineData.coilInjectorClippedCounter(0) > 0 Then
                    grid(4, jj).Style.BackColor = errorBackColor
                    grid(4, jj).Style.ForeColor = errorForeColor
                Else
                    grid(4, jj).Style.BackColor = gridBackColor
                    grid(4, jj).Style.ForeColor = gridForeColor
                End If

                ' Open-time clipping is shown live from bit &H10 of `systemStatus1`. Its counters
                ' come from slot 0 of the clipped-counter arrays, while charge-time clipping uses
                ' slot 1.
                If (realTimeData.systemStatus1 And &H10) <> 0 Then
                    grid(3, jj).Value = "Clipped"
                    grid(3, jj).Style.BackColor = errorBackColor
                    grid(3, jj).Style.ForeColor = errorForeColor
                Else
                    grid(3, jj).Value = "OK"
                    grid(3, jj).Style.BackColor = gridBackColor
                    grid(3, jj).Style.ForeColor = gridForeColor
                End If

                jj = jj + 1

                ' Blank separator row. Only columns 2 to 4 are written; the others were already
                ' emptied by the clear loop.
                grid(2, jj).Value = ""
                grid(3, jj).Value = ""
                grid(4, jj).Value = ""
                jj = jj + 1

            End If

            ' Shows all eight coils, labelled 1 to 8, when `singleProcessorFlag` is False.
            ' Otherwise four coils are shown, labelled 1 to 4, whose counter slot and status bit
            ' depend on the daughter board.
            If singleProcessorFlag = False Then

                'coils 
                For ii = 0 To 7

                    grid(2, jj).Value = "Coil # " & CStr(ii + 1) & " Over Current"
                    grid(4, jj).Value = Format(engineData.coilOverCurrentCounter(ii), "F0")
                    grid(5, jj).Value = Format(engineData.coilOverCurrentCounterTotal(ii), "F0")

                    If engineData.coilOverCurrentCounter(ii) > 0 Then
                        grid(4, jj).Style.BackColor = errorBackColor
                        grid(4, jj).Style.ForeColor = errorForeColor
                    Else
                        grid(4, jj).Style.BackColor = gridBackColor
                        grid(4, jj).Style.ForeColor = gridForeColor
                    End If

                    value = CByte(2 ^ ii)
                    If (realTimeData.p2CoilStatus And value) <> 0 Then
                        grid(3, jj).Value = "Over Current"
                        grid(3, jj).Style.BackColor = errorBackColor
                        grid(3, jj).Style.ForeColor = errorForeColor
                    Else
                        grid(3, jj).Value = "OK"
                        grid(3, jj).Style.BackColor = gridBackColor
                        grid(3, jj).Style.ForeColor = gridForeColor
                    End If
                    jj = jj + 1

                Next

            Else

                'coils 
                For ii = 2 To 5

                    grid(2, jj).Value = "Coil # " & CStr(ii - 1) & " Over Current"

                    ' For IG_001 or IG_003 the slot is ii-2, giving 0 to 3. For any other board it
                    ' is ii, giving 2 to 5. For example, ii=2 (Coil # 1) reads slot 0 and status
                    ' bit 1 on those boards, but slot 2 and bit 4 otherwise. This selection must
                    ' stay the same as the one just below it.
                    If engineData.coilOverCurrentCounter(If(daughterBoardID = DAUGHTER_BOARD_ID_IG_001 Or daughterBoardID = DAUGHTER_BOARD_ID_IG_003, ii - 2, ii)) > 0 Then
                        grid(4, jj).Style.BackColor = errorBackColor
                        grid(4, jj).Style.ForeColor = errorForeColor
                    Else
                        grid(4, jj).Style.BackColor = gridBackColor
                        grid(4, jj).Style.ForeColor = gridForeColor
                    End If

                    If daughterBoardID = DAUGHTER_BOARD_ID_IG_001 Or daughterBoardID = DAUGHTER_BOARD_ID_IG_003 Then

                        value = CByte(2 ^ (ii - 2))

                        grid(4, jj).Value = Format(engineData.coilOverCurrentCounter(ii - 2), "F0")
                        grid(5, jj).Value = Format(engineData.coilOverCurrentCounterTotal(ii - 2), "F0")

                    Else

                        value = CByte(2 ^ ii)

                        grid(4, jj).Value = Format(engineData.coilOverCurrentCounter(ii), "F0")
                        grid(5, jj).Value = Format(engineData.coilOverCurrentCounterTotal(ii), "F0")

                    End If

                    If (realTimeData.p2CoilStatus And value) <> 0 Then
                        grid(3, jj).Value = "Over Current"
                        grid(3, jj).Style.BackColor = errorBackColor
                        grid(3, jj).Style.ForeColor = errorForeColor
                    Else
                        grid(3, jj).Value = "OK"
                        grid(3, jj).Style.BackColor = gridBackColor
                        grid(3, jj).Style.ForeColor = gridForeColor
                    End If
                    jj = jj + 1

                Next

            End If

            'coil charge timeout
            grid(2, jj).Value = "Charge Time Clipped"
            ' Charge-time clipping counts come from slot 1 of the clipped-counter arrays.
            grid(4, jj).Value = Format(engineData.coilInjectorClippedCounter(1), "F0")
            grid(5, jj).Value = Format(engineData.coilInjectorClippedCounterTotal(1), "F0")

            If engineData.coilInjectorClippedCounter(1) > 0 Then
                grid(4, jj).Style.BackColor = errorBackColor
                grid(4, jj).Style.ForeColor = errorForeColor
            Else
                grid(4, jj).Style.BackColor = gridBackColor
                grid(4, jj).Style.ForeColor = gridForeColor
            End If

            ' Flagged as clipped if bit &H80 or bit &H40 of `systemStatus1` is set, or bit &H20 of
            ' `p2SystemStatus` is set. If none of the three is set, it shows OK.
            If ((realTimeData.systemStatus1 And &H80) <> 0) Or ((realTimeData.systemStatus1 And &H40) <> 0) Or ((realTimeData.p2SystemStatus And &H20) = &H20) Then

                grid(3, jj).Value = "Clipped"
                grid(3, jj).Style.BackColor = errorBackColor
                grid(3, jj).Style.ForeColor = errorForeColor
            Else
                grid(3, jj).Value = "OK"
                grid(3, jj).Style.BackColor = gridBackColor
                grid(3, jj).Style.ForeColor = gridForeColor
            End If

            jj = jj + 1

            ' Blank row after Charge Time Clipped, row 20 when all sections are present. It is the
            ' last left-half row written.
            grid(2, jj).Value = ""
            grid(3, jj).Value = ""
            grid(4, jj).Value = ""

            ' Offset of 5 added to the base columns 2 to 5 inside the helpers, so they write to
            ' columns 7 to 10 on the right half.
            Dim column As Integer = 5

            ' setup columns and digital output enables for general purpose outputs
            jj = 0
            For ii = 0 To 7

                jj = jj + 1
                Dim tmpbit As Byte = CByte(2 ^ ii)
                Call upDateDo(column, jj, ii, tmpbit, "Digital Output # " & CStr(ii + 1) & " Over Current", True)

            Next

            jj = jj + 1
            ' Outputs 9 and 10 use counter indexes 8 and 9 and test `digitalOutputEnable2`. Output
            ' 9 tests bit value 32 and output 10 tests bit value 16, so their bits are not in
            ' output order.
            Call upDateDo(column, jj, 8, 32, "Digital Output #9 Over Current", False)
            jj = jj + 1
            Call upDateDo(column, jj, 9, 16, "Digital Output #10 Over Current", False)
            jj = jj + 1

            ' Skipping row 11 leaves it blank, so the sensor rows run from 12 to 27. Each sensor
            ' has a High row and a Low row that share one bit; the High row tests
            ' `sensorHighStatus` and the Low row tests `sensorLowStatus`.
            jj = jj + 1
            Call upDateSensor(column, jj, AIR_TEMP_HIGH_INDEX, AIR_TEMP_BIT, "Air Temp (High)", True)
            jj = jj + 1
            Call upDateSensor(column, jj, AIR_TEMP_LOW_INDEX, AIR_TEMP_BIT, "Air Temp (Low)", False)
            jj = jj + 1
            Call upDateSensor(column, jj, WATER_TEMP_HIGH_INDEX, WATER_TEMP_BIT, "Coolant Temp (High)", True)
            jj = jj + 1
            Call upDateSensor(column, jj, WATER_TEMP_LOW_INDEX, WATER_TEMP_BIT, "Coolant Temp (Low)", False)
            jj = jj + 1
            Call upDateSensor(column, jj, TPS_HIGH_INDEX, TPS_BIT, "TPS (High)", True)
            jj = jj + 1
            Call upDateSensor(column, jj, TPS_LOW_INDEX, TPS_BIT, "TPS (Low)", False)
            jj = jj + 1
            Call upDateSensor(column, jj, MAP_HIGH_INDEX, MAP_BIT, "MAP (High)", True)
            jj = jj + 1
            Call upDateSensor(column, jj, MAP_LOW_INDEX, MAP_BIT, "MAP (Low)", False)
            jj = jj + 1
            Call upDateSensor(column, jj, BAROMETER_HIGH_INDEX, BAROMETER_BIT, "Barometer (High)", True)
            jj = jj + 1
            Call upDateSensor(column, jj, BAROMETER_LOW_INDEX, BAROMETER_BIT, "Barometer (Low)", False)
            jj = jj + 1
            Call upDateSensor(column, jj, LAMBDA1_HIGH_INDEX, LAMBDA1_BIT, "Lambda/AFR #1 (High)", True)
            jj = jj + 1
            Call upDateSensor(column, jj, LAMBDA1_LOW_INDEX, LAMBDA1_BIT, "Lambda/AFR #1 (Low)", False)
            jj = jj + 1
            Call upDateSensor(column, jj, LAMBDA2_HIGH_INDEX, LAMBDA2_BIT, "Lambda/AFR #2 (High)", True)
            jj = jj + 1
            Call upDateSensor(column, jj, LAMBDA2_LOW_INDEX, LAMBDA2_BIT, "Lambda/AFR #2 (Low)", False)
            jj = jj + 1
            Call upDateSensor(column, jj, MAF_HIGH_INDEX, MAF_BIT, "MAF (High)", True)
            jj = jj + 1
            Call upDateSensor(column, jj, MAF_LOW_INDEX, MAF_BIT, "MAF (Low)", False)

        Else
            displayOffLine()
        End If

    End Sub

    ''' <summary>
    ''' Writes one digital-output row at base columns shifted by `offset`. Here a cleared enable bit
    ''' means over-current, the opposite of the sensor and injector tests. With bit 4 and an enable
    ''' byte of &amp;HFB, the AND gives 0, so the row shows Over Current.
    ''' </summary>
    Private Sub upDateDo(ByVal offset As Integer, ByVal row As Integer, ByVal index As Integer, ByVal bit As Byte, ByVal tmpStr As String, ByVal highFlag As Boolean)

        Dim value As Byte

        ' `highFlag` picks `digitalOutputEnable1`, used for outputs 1 to 8, or
        ' `digitalOutputEnable2`, used for outputs 9 and 10.
        If highFlag = True Then
            value = realTimeData.digitalOutputEnable1
        Else
            value = realTimeData.digitalOutputEnable2
        End If

        grid(2 + offset, row).Value = tmpStr
        ' `index` selects the counter slot, which is independent of the bit tested below. For
        ' example, output 9 uses slot 8 but bit 32.
        grid(4 + offset, row).Value = Format(engineData.digitalOutputOverCurrentCounter(index), "F0")
        grid(5 + offset, row).Value = Format(engineData.digitalOutputOverCurrentCounterTotal(index), "F0")
        If engineData.digitalOutputOverCurrentCounter(index) > 0 Then
            grid(4 + offset, row).Style.BackColor = errorBackColor
            grid(4 + offset, row).Style.ForeColor = errorForeColor
        Else
            grid(4 + offset, row).Style.BackColor = gridBackColor
            grid(4 + offset, row).Style.ForeColor = gridForeColor
        End If

        If (value And bit) = 0 Then
            grid(3 + offset, row).Value = "Over Current"
            grid(3 + offset, row).Style.BackColor = errorBackColor
            grid(3 + offset, row).Style.ForeColor = errorForeColor
        Else
            grid(3 + offset, row).Style.BackColor = gridBackColor
            grid(3 + offset, row).Style.ForeColor = gridForeColor
            grid(3 + offset, row).Value = "OK"
        End If

    End Sub

    ''' <summary>
    ''' Writes one sensor row. `index` picks the counter slot, and a set bit in the chosen status
    ''' byte means the reading is out of range. With `highFlag` True, the High status byte is
    ''' tested, otherwise the Low byte.
    ''' </summary>
    Private Sub upDateSensor(ByVal offset As Integer, ByVal row As Integer, ByVal index As Integer, ByVal bit As Byte, ByVal tmpStr As String, ByVal highFlag As Boolean)

        Dim value As Byte

        If highFlag = True Then
            value = realTimeData.sensorHighStatus
        Else
            value = realTimeData.sensorLowStatus
        End If

        grid(2 + offset, row).Value = tmpStr
        grid(4 + offset, row).Value = Format(engineData.sensorOutOfRangeCounters(index), "F0")
        grid(5 + offset, row).Value = Format(engineData.sensorOutOfRangeCountersTotal(index), "F0")
        If engineData.sensorOutOfRangeCounters(index) > 0 Then
            grid(4 + offset, row).Style.BackColor = errorBackColor
            grid(4 + offset, row).Style.ForeColor = errorForeColor
        Else
            grid(4 + offset, row).Style.BackColor = gridBackColor
            grid(4 + offset, row).Style.ForeColor = gridForeColor
        End If

        If (value And bit) <> 0 Then
            grid(3 + offset, row).Value = "Out Of Range"
            grid(3 + offset, row).Style.BackColor = errorBackColor
            grid(3 + offset, row).Style.ForeColor = errorForeColor
        Else
            grid(3 + offset, row).Style.BackColor = gridBackColor
            grid(3 + offset, row).Style.ForeColor = gridForeColor
            grid(3 + offset, row).Value = "OK"
        End If

    End Sub

    ''' <summary>
    ''' `overrideCheckStatusFlag` stays True for the whole reset sequence and is cleared only at the
    ''' end. Reset codes 0 and 1 are sent in that order, with a `Delay1(1)` after each.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        overrideCheckStatusFlag = True

        frmEthernet.ResetEventCounters(0)
        frmMain.Delay1(1)
        frmEthernet.ResetEventCounters(1)
        frmMain.Delay1(1)

        'the pulse test and reset button don't antagonize each other (pulse test turns stuff on, reset turns stuff off)
        'but we need to make sure that the reset button wins if they overlap
        If frmOutputDiagnostics.Visible = True Then
            Call frmOutputDiagnostics.turnAllOff()
        End If

        ' Reads status once, then polls up to four more times with `Delay1(5)` before each read
        ' while bit &H2 of `systemStatus1` is still clear. That makes at most five reads. The
        ' method returns even if the bit never sets.
        frmEthernet.ReadRealTimeData()

        If (realTimeData.systemStatus1 And &H2) = 0 Then
            frmMain.Delay1(5)
            frmEthernet.ReadRealTimeData()
            Debug.Print("---- status " & hex1(realTimeData.systemStatus1))
        End If
        If (realTimeData.systemStatus1 And &H2) = 0 Then
            frmMain.Delay1(5)
            frmEthernet.ReadRealTimeData()
            Debug.Print("---- status " & hex1(realTimeData.systemStatus1))
        End If
        If (realTimeData.systemStatus1 And &H2) = 0 Then
            frmMain.Delay1(5)
            frmEthernet.ReadRealTimeData()
            Debug.Print("---- status " & hex1(realTimeData.systemStatus1))
        End If
        If (realTimeData.systemStatus1 And &H2) = 0 Then
            frmMain.Delay1(5)
            frmEthernet.ReadRealTimeData()
            Debug.Print("---- status " & hex1(realTimeData.systemStatus1))
        End If

        overrideCheckStatusFlag = False

    End Sub

    ''' <summary>
    ''' Sends reset code 1, the same second reset that Button1 sends, but without the delays, output
    ''' shutdown or status polling.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click

        frmEthernet.ResetEventCounters(1)

    End Sub

    ''' <summary>
    ''' Sends reset code 2; this button is shown only to super users.
    ''' </summary>
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click

        frmEthernet.ResetEventCounters(2)

    End Sub

    ''' <summary>
    ''' Sends reset code 4.
    ''' </summary>
    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click

        frmEthernet.ResetEventCounters(4)

    End Sub

    '************************************
    'Display Off-line values
    '************************************

    Private Sub displayOffLine()

        Dim ii As Integer

        Dim kk As Integer

        kk = 1

        ' Injector rows are skipped when `ignitionOnlyFlag` is set, so the coil labels move up to
        ' start at row 1, as they do online.
        If ignitionOnlyFlag = False Then

            For ii = 0 To 7
                grid(2, kk).Value = "Injector # " & CStr(ii + 1) & " Over Current"
                kk = kk + 1
            Next

            grid(2, kk).Value = "Open Time Clipped"
            kk = kk + 1
            grid(2, kk).Value = ""
            kk = kk + 1

        End If

        If singleProcessorFlag = False Then

            For ii = 0 To 7
                grid(2, kk).Value = "Coil # " & CStr(ii + 1) & " Over Current"
                kk = kk + 1
            Next

        Else

            ' The four single-processor coils are labelled 1 to 4, matching the online labels; no
            ' counter slot is chosen here because only labels are written.
            For ii = 2 To 5
                grid(2, kk).Value = "Coil # " & CStr(ii - 1) & " Over Current"
                kk = kk + 1
            Next

        End If

        grid(2, kk).Value = "Charge Time Clipped"
        kk = kk + 1
        grid(2, kk).Value = ""

        ' The right half restarts at row 1 in column 7. Rows 1 to 10 are digital outputs, row 11
        ' is skipped, and rows 12 to 27 are sensor labels, matching the online rows.
        kk = 0
        For ii = 0 To 7
            kk = kk + 1
            grid(7, kk).Value = "Digital Output # " & CStr(ii + 1) & " Over Current"
        Next
        kk = kk + 1
        grid(7, kk).Value = "Digital Output # " & CStr(9) & " Over Current"
        kk = kk + 1
        grid(7, kk).Value = "Digital Output # " & CStr(10) & " Over Current"

        kk = kk + 1
        kk = kk + 1
        grid(7, kk).Value = "Air Temp (High)"
        kk = kk + 1
        grid(7, kk).Value = "Air Temp (Low)"
        kk = kk + 1
        grid(7, kk).Value = "Coolant Temp (High)"
        kk = kk + 1
        grid(7, kk).Value = "Coolant Temp (Low)"
        kk = kk + 1
        grid(7, kk).Value = "TPS (High)"
        kk = kk + 1
        grid(7, kk).Value = "TPS (Low)"
        kk = kk + 1
        grid(7, kk).Value = "MAP (High)"
        kk = kk + 1
        grid(7, kk).Value = "MAP (Low)"
        kk = kk + 1
        grid(7, kk).Value = "Barometer (High)"
        kk = kk + 1
        grid(7, kk).Value = "Barometer (Low)"
        kk = kk + 1
        grid(7, kk).Value = "Lambda/AFR #1 (High)"
        kk = kk + 1
        grid(7, kk).Value = "Lambda/AFR #1 (Low)"
        kk = kk + 1
        grid(7, kk).Value = "Lambda/AFR #2 (High)"
        kk = kk + 1
        grid(7, kk).Value = "Lambda/AFR #2 (Low)"
        kk = kk + 1
        grid(7, kk).Value = "MAF (High)"
        kk = kk + 1
        grid(7, kk).Value = "MAF (Low)"

    End Sub

End Class
