''' <summary>
''' Shows and edits the idle air control settings held in engineData, and shows live idle values
''' from realTimeData when the unit is online. setupForm builds every control in code on the first
''' Load. SetupWindow then sets the unit labels through updateFrame, fills the values through
''' loadData and places the controls with moveForm. Each editable control carries its index in Tag,
''' and its handler uses that index to pick the matching get and set routine and converts between
''' shown and stored numbers with toValue and toEcu. A handler writes engineData and calls WriteIdle
''' only when the stored integer changes, and setupFlag is raised around programmatic fills so those
''' fills are not taken as edits.
''' </summary>
Public Class frmIac
    ''' <summary>
    ''' Index into saveWindow, and the value put in windowWithFocus while this form is active; it is
    ''' taken from frmIacWindowNumber in the constructor.
    ''' </summary>
    Private windowNumber As Integer
    ''' <summary>
    ''' While True, the change handlers and moveForm do nothing, so filling the controls from
    ''' engineData sends nothing to the unit.
    ''' </summary>
    Private setupFlag As Boolean = True
    ''' <summary>
    ''' Axis cells (temperature row, park load column, rpm error row) get the axis pair and table
    ''' bodies get the grid pair, but only while the tables are enabled; UpdateEnable applies them.
    ''' </summary>
    Private axisForeColor As Color
    Private axisBackColor As Color
    Private gridForeColor As Color
    Private gridBackColor As Color

    ''' <summary>
    ''' How a value is shown and stored; also the index into kindFormat.
    ''' </summary>
    Const KIND_POSITION = 0
    Const KIND_NUMBER = 1
    Const KIND_RPM = 2
    Const KIND_LOAD = 3
    Const KIND_TIME = 4
    Const KIND_TEMP = 5
    Const KIND_ANGLE = 6
    ''' <summary>
    ''' Indexed by the KIND_ constants, so its order must follow their values; for example KIND_TIME
    ''' is 4 and picks "F2", so a time shows with two decimals.
    ''' </summary>
    Private ReadOnly kindFormat() As String = {"F1", "F0", "F0", "F1", "F2", "F1", "F1"}

    ''' <summary>
    ''' Index into myGrid and frame, and each grid's Tag. The temperature grid holds the
    ''' temperature axis, target rpm, start position and target position; the park grid holds the
    ''' load axis in column 0 and a park position for each load and temperature in columns 1 to 8,
    ''' under the temperature axis.
    ''' </summary>
    Const GRID_TEMP = 0
    Const GRID_PARK = 1
    Const GRID_IGN = 2
    ''' <summary>
    ''' GRID_BUMP is reached through Case Else in cellKind, getCell and setCell, so any grid index
    ''' above GRID_IGN is treated as the bump grid.
    ''' </summary>
    Const GRID_BUMP = 3

    ''' <summary>
    ''' The text boxes, in the order of textName; each box's Tag is its index.
    ''' </summary>
    Private ReadOnly textName() As String = {"Manual Position", "Min Position", "Max Position", _
                                            "P Gain", "I Gain", "D Gain", "RPM Deadband", "Max Load", _
                                            "Start RPM", "Max RPM", "Start Time (s)", "Control Time (s)", _
                                            "Park Update Time (s)", "Increase Update Time (s)", _
                                            "Decrease Update Time (s)", "Adaptive Position", _
                                            "Adaptive Min Temp", "Adaptive Max Temp"}
    ''' <summary>
    ''' Parallel to textName: the kind at each index sets both the conversion in toValue and toEcu
    ''' and the display format of that box, so textName, textKind and the Select cases in getText
    ''' and setText must keep the same order.
    ''' </summary>
    Private ReadOnly textKind() As Integer = {KIND_POSITION, KIND_POSITION, KIND_POSITION, _
                                              KIND_NUMBER, KIND_NUMBER, KIND_NUMBER, KIND_RPM, KIND_LOAD, _
                                              KIND_RPM, KIND_RPM, KIND_TIME, KIND_TIME, _
                                              KIND_TIME, KIND_TIME, KIND_TIME, KIND_POSITION, _
                                              KIND_TEMP, KIND_TEMP}
    ''' <summary>
    ''' Boxes that need handling of their own: labels with units in updateFrame, and a lower maximum
    ''' for the control time in setupForm.
    ''' </summary>
    Const TEXT_MAX_LOAD = 7
    Const TEXT_CONTROL_TIME = 11
    Const TEXT_ADAPTIVE_MIN_TEMP = 16
    Const TEXT_ADAPTIVE_MAX_TEMP = 17

    ''' <summary>
    ''' The combo boxes, in the order of comboName; each combo's Tag is its index.
    ''' </summary>
    Private ReadOnly comboName() As String = {"Output", "Direction", "Mode", "Load Type", "Temp Sensor", _
                                             "RPM Filter", "Stepper Power", "Step Rate", "Range Extender", _
                                             "Disable Input", "Reset Home Input"}
    ''' <summary>
    ''' A change to COMBO_TYPE or COMBO_LOAD_TYPE reloads the whole form; COMBO_TEMP_TYPE is the
    ''' combo whose item list loadData rebuilds.
    ''' </summary>
    Const COMBO_TYPE = 0
    Const COMBO_LOAD_TYPE = 3
    Const COMBO_TEMP_TYPE = 4

    ''' <summary>
    ''' Rows of dataGrid. Column 0 holds the label and column 1 the live value.
    ''' </summary>
    Const DATA_ROW_RPM = 0
    Const DATA_ROW_TARGET_RPM = 1
    Const DATA_ROW_POSITION = 2
    Const DATA_ROW_DESIRED = 3
    Const DATA_ROW_START = 4
    Const DATA_ROW_NOMINAL = 5
    Const DATA_ROW_PARK = 6
    Const DATA_ROW_ADAPTIVE = 7
    Const DATA_ROW_LOAD = 8
    Const DATA_ROW_TEMP = 9
    Const DATA_ROW_IGN = 10

    Private dataGrid As simpleGrid
    Private infoText As Label
    ''' <summary>
    ''' Enable, ignition comp enable, adaptive enable and the five wire flag.
    ''' </summary>
    Dim myCheck(3) As CheckBox
    Private setupFrame As MyFrameBox
    Private controlFrame As MyFrameBox
    ''' <summary>
    ''' Sizes are upper bounds: 11 combos, 18 text boxes and 4 frames and grids. Loops run to UBound
    ''' of these arrays and use the same counter to index comboName, textName and the GRID_
    ''' constants, so the sizes must match them.
    ''' </summary>
    Dim myCombo(10) As MyComboBox
    Dim comboLabel(10) As Label
    Dim myText(17) As MyTextBox
    Dim textLabel(17) As Label
    Dim frame(3) As MyFrameBox
    Dim myGrid(3) As simpleGrid

    ''' <summary>
    ''' Only the title, window index and colors are set here; the controls are created later by
    ''' setupForm on Load, so nothing that touches them can run in the constructor.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        Me.Text = "Idle Air Control"
        windowNumber = frmIacWindowNumber
        Me.DoubleBuffered = True

        axisBackColor = Color.SkyBlue
        axisForeColor = Color.Black
        gridBackColor = Color.Aquamarine
        gridForeColor = Color.Black
    End Sub
    ''' <summary>
    ''' windowWithFocus is not a member of this class; it holds this window's number while the form
    ''' is active and returns to 0 on deactivate.
    ''' </summary>
    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        windowWithFocus = windowNumber
    End Sub
    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
        windowWithFocus = 0
    End Sub
    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Only a user close clears the open flag; the window state is saved either way.
        If e.CloseReason = CloseReason.UserClosing Then
            saveWindow(windowNumber).open = False
        End If
        saveWindow(windowNumber).windowState = Me.WindowState
        ' While overrideDisposeFlag is set, closing only hides the form, so this same instance is
        ' shown again later.
        If overrideDisposeFlag Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub
    ''' <summary>
    ''' The order matters: Visible must be set before updateFrame and loadData because the controls
    ''' only exist once Load has run, and moveForm comes after setupFlag is cleared because it exits
    ''' while the flag is set.
    ''' </summary>
    Public Sub SetupWindow()
        saveWindow(windowNumber).open = True
        ' Position is restored only in the Normal state; the form then takes the saved window
        ' state, which may maximize or minimize it.
        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
            Me.ClientSize = New Point(1100, 610)
        End If
        Me.WindowState = saveWindow(windowNumber).windowState
        ' Showing the form raises Load the first time, and Load creates the controls that are
        ' filled below.
        Me.Visible = True
        setupFlag = True
        updateFrame()
        loadData()
        setupFlag = False
        moveForm()
        ' Removes the current cell and the selection so that no table cell shows as highlighted
        ' after the fill.
        clearAllGrids()
    End Sub
    ''' <summary>
    ''' Bounds are stored only in the Normal state, so a maximized or minimized size never replaces
    ''' the last normal bounds; frm_ResizeEnd calls this after each resize.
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
    ''' Runs once, on the first show inside SetupWindow; the raised flag keeps control creation from
    ''' firing the change handlers or the layout.
    ''' </summary>
    Private Sub frmIac_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        setupFlag = True
        setupForm()
        setupFlag = False
    End Sub
    Private Sub frm_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Resize
        ' moveForm also exits under setupFlag; this check only avoids the call.
        If setupFlag = False Then
            moveForm()
        End If
    End Sub
    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As EventArgs) Handles Me.ResizeEnd
        SaveFormPosition()
    End Sub
    Private Sub clearAllGrids()
        Dim i As Integer
        For i = 0 To UBound(myGrid)
            myGrid(i).CurrentCell = Nothing
            myGrid(i).ClearSelection()
        Next
    End Sub

    ''' <summary>
    ''' Fills the value column from live data. Offline every value is blank.
    ''' </summary>
    Public Sub displayIacPosition()
        Dim i As Integer
        If ecuOnline Then
            dataGrid(1, DATA_ROW_RPM).Value = realTimeData.iacRpm.ToString("F0")
            dataGrid(1, DATA_ROW_TARGET_RPM).Value = realTimeData.iacTargetRpm.ToString("F0")
            ' Positions go through positionValue, so a raw 37 shows as 18.5 for a PWM valve and as
            ' 37.0 for a stepper.
            dataGrid(1, DATA_ROW_POSITION).Value = positionValue(realTimeData.iacPosition).ToString("F1")
            dataGrid(1, DATA_ROW_DESIRED).Value = positionValue(realTimeData.iacDesiredPosition).ToString("F1")
            dataGrid(1, DATA_ROW_START).Value = positionValue(realTimeData.iacStartPosition).ToString("F1")
            dataGrid(1, DATA_ROW_NOMINAL).Value = positionValue(realTimeData.iacNominalPosition).ToString("F1")
            dataGrid(1, DATA_ROW_PARK).Value = positionValue(realTimeData.iacParkPosition).ToString("F1")
            dataGrid(1, DATA_ROW_ADAPTIVE).Value = positionValue(realTimeData.iacAdaptiveOffset).ToString("F1")
            dataGrid(1, DATA_ROW_LOAD).Value = toValue(KIND_LOAD, realTimeData.iacLoad).ToString("F1")
            ' The temperature takes the water sensor's unit text as its suffix.
            dataGrid(1, DATA_ROW_TEMP).Value = EcuUnitsToTemperature(realTimeData.iacTemp).ToString("F1") & realTimeData.water.unit
            ' Ignition comp is shown as stored, with no conversion, followed by a degree sign.
            dataGrid(1, DATA_ROW_IGN).Value = realTimeData.iacIgnitionComp.ToString("F1") & myDegChar
        Else
            ' Only column 1 is cleared, so the row labels in column 0 stay.
            For i = 0 To dataGrid.RowCount - 1
                dataGrid(1, i).Value = ""
            Next
        End If
    End Sub

    ''' <summary>
    ''' Copies engineData into the controls. The change handlers compare with engineData before
    ''' writing, so this reload sends nothing.
    ''' </summary>
    Public Sub loadData()
        ' The caller's flag is kept so loadData can run inside SetupWindow, where the flag is
        ' already set, and from the combo handler, where it is clear, and can leave it as it was
        ' found.
        Dim oldFlag As Boolean = setupFlag
        Dim i As Integer
        Dim j As Integer = 0
        Dim grid As Integer
        Dim row As Integer
        Dim col As Integer
        Dim kind As Integer

        setupFlag = True
        For i = 0 To UBound(myCheck)
            ' Any stored byte above zero counts as checked, not only 1.
            myCheck(i).Checked = (getCheck(i) > 0)
        Next

        ' Entries before IAC_TEMP_TYPE_USER_1 are fixed sensors and later entries take the analog
        ' channel names in order, as on the starting window.
        myCombo(COMBO_TEMP_TYPE).Items.Clear()
        ' The temperature sensor list is rebuilt on each load so that renamed analog channels
        ' show. It has to be refilled before SelectedIndex is set below, because clearing the
        ' items drops the selection.
        For i = 0 To UBound(iacTempTypeArray)
            If i < IAC_TEMP_TYPE_USER_1 Then
                myCombo(COMBO_TEMP_TYPE).Items.Add(iacTempTypeArray(i))
            Else
                ' j counts only the user entries, so the first user entry takes analog channel 0;
                ' if IAC_TEMP_TYPE_USER_1 were 3, entry 5 would take channel name 2.
                myCombo(COMBO_TEMP_TYPE).Items.Add(engineData.analogChannelName(j).nameString)
                j += 1
            End If
        Next
        For i = 0 To UBound(myCombo)
            ' The stored byte becomes the index directly; the change handler sees setupFlag and
            ' does nothing.
            myCombo(i).SelectedIndex = getCombo(i)
        Next

        For i = 0 To UBound(myText)
            With myText(i)
                ' myValue holds the converted number and Text its formatted form, using the format
                ' given to the box from kindFormat in setupForm.
                .myValue = toValue(textKind(i), getText(i))
                .Text = .myValue.ToString(.myFormat)
            End With
        Next

        For grid = 0 To UBound(myGrid)
            For row = 0 To myGrid(grid).RowCount - 1
                For col = 0 To myGrid(grid).ColumnCount - 1
                    kind = cellKind(grid, row, col)
                    ' Each cell converts by the kind cellKind gives its position, so the same raw
                    ' integer reads differently by place: row 0 of the temperature grid as a
                    ' temperature, rows 2 and 3 as positions.
                    myGrid(grid)(col, row).Value = toValue(kind, getCell(grid, row, col)).ToString(kindFormat(kind))
                Next
            Next
        Next

        ' UpdateEnable and updateInfoText read iacEnable, iacType and the PWM frequency indexes,
        ' so they run after the fill.
        UpdateEnable()
        updateInfoText()
        setupFlag = oldFlag
    End Sub

    ''' <summary>
    ''' Sets the names that carry a temperature or load unit.
    ''' </summary>
    Public Sub updateFrame()
        Dim loadUnit As String
        Dim tempUnit As String

        ' The load unit follows the load type as toValue and toEcu convert it: TPS gives percent,
        ' MAP gives psi when systemPressureType is 0 and kPa otherwise, and any other type gives
        ' grams per revolution.
        Select Case engineData.iacLoadType
            Case IAC_LOAD_TYPE_TPS
                loadUnit = "(%)"
            Case IAC_LOAD_TYPE_MAP
                If engineData.systemPressureType = 0 Then
                    loadUnit = "(psi)"
                Else
                    loadUnit = "(kPa)"
                End If
            Case Else
                loadUnit = "(g/rev)"
        End Select
        ' systemTempType 0 selects Fahrenheit; any other value selects Celsius.
        If engineData.systemTempType = 0 Then
            tempUnit = "(" & myDegChar & "F)"
        Else
            tempUnit = "(" & myDegChar & "C)"
        End If

        textLabel(TEXT_MAX_LOAD).Text = textName(TEXT_MAX_LOAD) & " " & loadUnit
        textLabel(TEXT_ADAPTIVE_MIN_TEMP).Text = textName(TEXT_ADAPTIVE_MIN_TEMP) & " " & tempUnit
        textLabel(TEXT_ADAPTIVE_MAX_TEMP).Text = textName(TEXT_ADAPTIVE_MAX_TEMP) & " " & tempUnit
        ' The temperature row header carries the unit, and the park frame title refers to it
        ' because the park columns share that axis.
        myGrid(GRID_TEMP).Rows(0).HeaderCell.Value = "Temp " & tempUnit
        frame(GRID_PARK).Text = "Park Position: Load " & loadUnit & " in Column 1, Temperature as Above"
        dataGrid(0, DATA_ROW_LOAD).Value = "Load " & loadUnit
    End Sub

    ''' <summary>
    ''' Shows the enable and greys out the tables while idle air control is off or has no output.
    ''' </summary>
    Public Sub UpdateEnable()
        ' The enable box is set while setupFlag is raised so that its CheckedChanged handler
        ' writes nothing back; the caller's flag is then restored.
        Dim oldFlag As Boolean = setupFlag
        Dim enableFlag As Boolean
        Dim grid As Integer
        Dim row As Integer
        Dim col As Integer

        setupFlag = True
        myCheck(0).Checked = (engineData.iacEnable > 0)
        setupFlag = oldFlag

        ' The tables count as live only when idle control is enabled and an output is chosen;
        ' otherwise every cell takes DISABLE_COLOR. Only the colors change, and the cells stay
        ' editable either way.
        enableFlag = (engineData.iacEnable > 0) And (engineData.iacType <> IAC_TYPE_NOT_USED)
        For grid = 0 To UBound(myGrid)
            For row = 0 To myGrid(grid).RowCount - 1
                For col = 0 To myGrid(grid).ColumnCount - 1
                    With myGrid(grid)(col, row).Style
                        If Not enableFlag Then
                            .BackColor = DISABLE_COLOR
                            .ForeColor = Color.Black
                        ElseIf (row = 0 And grid = GRID_TEMP) Or (col = 0 And grid = GRID_PARK) Or (row = 0 And grid = GRID_IGN) Then
                            .BackColor = axisBackColor
                            .ForeColor = axisForeColor
                        Else
                            .BackColor = gridBackColor
                            .ForeColor = gridForeColor
                        End If
                    End With
                Next
            Next
            ' Repaints the grid so the new cell styles show at once.
            myGrid(grid).Invalidate()
        Next
    End Sub

    ''' <summary>
    ''' For a PWM valve, names the PWM frequency it runs at. Digital outputs 1, 2, 5 and 6 use
    ''' frequency A and 3, 4, 7 and 8 frequency B, as on the digital output window; the three wire
    ''' valve drives outputs 5 and 6.
    ''' </summary>
    Public Sub updateInfoText()
        Dim output As Integer
        Dim frequency As Single

        ' Types up to IAC_TYPE_PWM_7 use their own value as a zero-based output index. The three
        ' wire valve takes index 4, the first of the outputs it drives, and any other type clears
        ' the text.
        If engineData.iacType <= IAC_TYPE_PWM_7 Then
            output = engineData.iacType
        ElseIf engineData.iacType = IAC_TYPE_THREE_WIRE Then
            output = 4
        Else
            infoText.Text = ""
            Exit Sub
        End If
        ' Indexes 0, 1, 4 and 5 are outputs 1, 2, 5 and 6 and read frequency A. For example, type
        ' 2 is output 3 and reads pwmFrequencyIndexB.
        If output = 0 Or output = 1 Or output = 4 Or output = 5 Then
            frequency = pwmFrequencyArray(engineData.pwmFrequencyIndexA)
            infoText.Text = "PWM Frequency A: "
        Else
            frequency = pwmFrequencyArray(engineData.pwmFrequencyIndexB)
            infoText.Text = "PWM Frequency B: "
        End If
        infoText.Text = infoText.Text & frequency.ToString("F1") & " Hz (set on the Digital Outputs window)"
    End Sub

    ''' <summary>
    ''' Steppers count whole steps; every other valve is kept in half percent steps, as
    ''' EcuUnitsToIacPosition shows it.
    ''' </summary>
    Private Function positionValue(ByVal x As Integer) As Single
        ' Only IAC_TYPE_STAR and IAC_TYPE_STEPPER keep the raw count; every other type is halved,
        ' so a raw 101 gives 50.5.
        If engineData.iacType = IAC_TYPE_STAR Or engineData.iacType = IAC_TYPE_STEPPER Then
            Return x
        End If
        Return CSng(x / 2)
    End Function

    ''' <summary>
    ''' Turns a stored integer into the shown number by kind. A load depends on the current load
    ''' type, so its meaning changes when that type changes, which is why the combo handler reloads.
    ''' KIND_NUMBER and KIND_RPM reach Case Else and show the raw integer.
    ''' </summary>
    Private Function toValue(ByVal kind As Integer, ByVal x As Integer) As Single
        Select Case kind
            Case KIND_POSITION
                Return positionValue(x)
            Case KIND_LOAD
                Select Case engineData.iacLoadType
                    Case IAC_LOAD_TYPE_TPS : Return EcuUnitsToPercent(x)
                    Case IAC_LOAD_TYPE_MAP : Return EcuUnitsToPressure(x)
                    Case Else : Return EcuUnitsToGramsPerRev(x)
                End Select
            Case KIND_TIME
                Return EcuUnitsToTime(x)
            Case KIND_TEMP
                Return EcuUnitsToTemperature(x)
            Case KIND_ANGLE
                Return EcuUnitsToAngle(x)
            Case Else
                Return x
        End Select
    End Function

    ''' <summary>
    ''' Rpm is held to +/- MAX_RPM, since the rpm error axis is signed.
    ''' </summary>
    Private Function toEcu(ByVal kind As Integer, ByVal value As Single) As Integer
        ' The inverse of toValue, used when storing an edit. Positions go through
        ' IacPositionToEcuUnits, and every other kind uses the converter that matches its toValue
        ' case.
        Select Case kind
            Case KIND_POSITION
                Return IacPositionToEcuUnits(value)
            Case KIND_LOAD
                Select Case engineData.iacLoadType
                    Case IAC_LOAD_TYPE_TPS : Return PercentToEcuUnits(value)
                    Case IAC_LOAD_TYPE_MAP : Return PressureToEcuUnits(value)
                    Case Else : Return GramsPerRevToEcuUnits(value)
                End Select
            Case KIND_TIME
                Return TimeToEcuUnits(value)
            Case KIND_TEMP
                Return TemperatureToEcuUnits(value)
            Case KIND_ANGLE
                Return AngleToEcuUnits(value)
            Case KIND_RPM
                ' A typed rpm above MAX_RPM stores MAX_RPM, and one below -MAX_RPM stores
                ' -MAX_RPM.
                Return CInt(Math.Max(-MAX_RPM, Math.Min(MAX_RPM, value)))
            Case Else
                ' CInt rounds halves to even, so 2.5 stores 2 and 3.5 stores 4.
                Return CInt(value)
        End Select
    End Function

    ''' <summary>
    ''' The cases must follow textName and textKind; index 17 and any index out of range reach Case
    ''' Else.
    ''' </summary>
    Private Function getText(ByVal index As Integer) As Integer
        Select Case index
            Case 0 : Return engineData.iacDesiredPositionManual
            Case 1 : Return engineData.iacMinPosition
            Case 2 : Return engineData.iacMaxPosition
            Case 3 : Return engineData.iacGainP
            Case 4 : Return engineData.iacGainI
            Case 5 : Return engineData.iacGainD
            Case 6 : Return engineData.iacRpmDeadBand
            Case 7 : Return engineData.iacMaxLoad
            Case 8 : Return engineData.iacRpmStart
            Case 9 : Return engineData.iacMaxRpm
            Case 10 : Return engineData.iacStartTime
            Case 11 : Return engineData.iacControlTime
            Case 12 : Return engineData.iacUpdateRatePark
            Case 13 : Return engineData.iacUpdateRateIncrease
            Case 14 : Return engineData.iacUpdateRateDecrease
            Case 15 : Return engineData.iacAdaptivePosition
            Case 16 : Return engineData.iacAdaptiveMinTemp
            Case Else : Return engineData.iacAdaptiveMaxTemp
        End Select
    End Function

    ''' <summary>
    ''' Mirrors getText; both must list the same fields in the same order, or an edit would be
    ''' compared with one field and written to another.
    ''' </summary>
    Private Sub setText(ByVal index As Integer, ByVal x As Integer)
        Select Case index
            Case 0 : engineData.iacDesiredPositionManual = x
            Case 1 : engineData.iacMinPosition = x
            Case 2 : engineData.iacMaxPosition = x
            Case 3 : engineData.iacGainP = x
            Case 4 : engineData.iacGainI = x
            Case 5 : engineData.iacGainD = x
            Case 6 : engineData.iacRpmDeadBand = x
            Case 7 : engineData.iacMaxLoad = x
            Case 8 : engineData.iacRpmStart = x
            Case 9 : engineData.iacMaxRpm = x
            Case 10 : engineData.iacStartTime = x
            Case 11 : engineData.iacControlTime = x
            Case 12 : engineData.iacUpdateRatePark = x
            Case 13 : engineData.iacUpdateRateIncrease = x
            Case 14 : engineData.iacUpdateRateDecrease = x
            Case 15 : engineData.iacAdaptivePosition = x
            Case 16 : engineData.iacAdaptiveMinTemp = x
            Case Else : engineData.iacAdaptiveMaxTemp = x
        End Select
    End Sub

    ''' <summary>
    ''' The order follows comboName and the lists array in setupForm, so each index matches the item
    ''' list its combo shows.
    ''' </summary>
    Private Function getCombo(ByVal index As Integer) As Integer
        Select Case index
            Case 0 : Return engineData.iacType
            Case 1 : Return engineData.iacPolarity
            Case 2 : Return engineData.iacMode
            Case 3 : Return engineData.iacLoadType
            Case 4 : Return engineData.iacTempType
            Case 5 : Return engineData.iacRpmFilterType
            Case 6 : Return engineData.iacPowerLevelType
            Case 7 : Return engineData.iacStepRateType
            Case 8 : Return engineData.iacRangeExtender
            Case 9 : Return engineData.iacDisableChannel
            Case Else : Return engineData.iacResetHomeChannel
        End Select
    End Function

    ''' <summary>
    ''' Takes a Byte, so the handler converts SelectedIndex with CByte before calling.
    ''' </summary>
    Private Sub setCombo(ByVal index As Integer, ByVal x As Byte)
        Select Case index
            Case 0 : engineData.iacType = x
            Case 1 : engineData.iacPolarity = x
            Case 2 : engineData.iacMode = x
            Case 3 : engineData.iacLoadType = x
            Case 4 : engineData.iacTempType = x
            Case 5 : engineData.iacRpmFilterType = x
            Case 6 : engineData.iacPowerLevelType = x
            Case 7 : engineData.iacStepRateType = x
            Case 8 : engineData.iacRangeExtender = x
            Case 9 : engineData.iacDisableChannel = x
            Case Else : engineData.iacResetHomeChannel = x
        End Select
    End Sub

    ''' <summary>
    ''' Returns the raw byte; loadData treats any value above zero as checked.
    ''' </summary>
    Private Function getCheck(ByVal index As Integer) As Byte
        Select Case index
            Case 0 : Return engineData.iacEnable
            Case 1 : Return engineData.iacIgnCompEnable
            Case 2 : Return engineData.iacAdaptiveEnable
            Case Else : Return engineData.iacFiveWireUserOtherPortsFlag
        End Select
    End Function

    ''' <summary>
    ''' Receives only 1 or 0, as chosen in myCheckChanged.
    ''' </summary>
    Private Sub setCheck(ByVal index As Integer, ByVal x As Byte)
        Select Case index
            Case 0 : engineData.iacEnable = x
            Case 1 : engineData.iacIgnCompEnable = x
            Case 2 : engineData.iacAdaptiveEnable = x
            Case Else : engineData.iacFiveWireUserOtherPortsFlag = x
        End Select
    End Sub

    ''' <summary>
    ''' Display and storage both use this kind, so a cell converts the same way in each direction.
    ''' Temperature grid: row 0 temperature, row 1 rpm, rows 2 and 3 positions. Park grid: column 0
    ''' load, the rest positions. Ignition grid: row 0 rpm, row 1 angle. Bump grid: rpm.
    ''' </summary>
    Private Function cellKind(ByVal grid As Integer, ByVal row As Integer, ByVal col As Integer) As Integer
        Select Case grid
            Case GRID_TEMP
                Select Case row
                    Case 0 : Return KIND_TEMP
                    Case 1 : Return KIND_RPM
                    Case Else : Return KIND_POSITION
                End Select
            Case GRID_PARK
                If col = 0 Then Return KIND_LOAD
                Return KIND_POSITION
            Case GRID_IGN
                If row = 0 Then Return KIND_RPM
                Return KIND_ANGLE
            Case Else
                Return KIND_RPM
        End Select
    End Function

    ''' <summary>
    ''' In the park grid column 0 is the load axis, so park column c reads iacParkArray(row, c - 1);
    ''' for example row 2, column 1 is iacParkArray(2, 0). The other grids pick an array by row and
    ''' index it by column.
    ''' </summary>
    Private Function getCell(ByVal grid As Integer, ByVal row As Integer, ByVal col As Integer) As Integer
        Select Case grid
            Case GRID_TEMP
                Select Case row
                    Case 0 : Return engineData.iacTempArray(col)
                    Case 1 : Return engineData.iacTargetRpmArray(col)
                    Case 2 : Return engineData.iacStartPositionArray(col)
                    Case Else : Return engineData.iacTargetPositionArray(col)
                End Select
            Case GRID_PARK
                If col = 0 Then Return engineData.iacLoadArray(row)
                Return engineData.iacParkArray(row, col - 1)
            Case GRID_IGN
                If row = 0 Then Return engineData.iacIgnTargetErrorArray(col)
                Return engineData.iacIgnCompArray(col)
            Case Else
                Return engineData.iacRpmBump(col)
        End Select
    End Function

    ''' <summary>
    ''' Must map each position exactly as getCell does, because myGridEndEdit compares with getCell
    ''' before it calls this.
    ''' </summary>
    Private Sub setCell(ByVal grid As Integer, ByVal row As Integer, ByVal col As Integer, ByVal x As Integer)
        Select Case grid
            Case GRID_TEMP
                Select Case row
                    Case 0 : engineData.iacTempArray(col) = x
                    Case 1 : engineData.iacTargetRpmArray(col) = x
                    Case 2 : engineData.iacStartPositionArray(col) = x
                    Case Else : engineData.iacTargetPositionArray(col) = x
                End Select
            Case GRID_PARK
                If col = 0 Then
                    engineData.iacLoadArray(row) = x
                Else
                    engineData.iacParkArray(row, col - 1) = x
                End If
            Case GRID_IGN
                If row = 0 Then
                    engineData.iacIgnTargetErrorArray(col) = x
                Else
                    engineData.iacIgnCompArray(col) = x
                End If
            Case Else
                engineData.iacRpmBump(col) = x
        End Select
    End Sub

    ''' <summary>
    ''' Places the top-level controls from fixed offsets and from the sizes of other controls, so
    ''' setupForm must already have sized the grids and placed the combos. The enable box, live grid
    ''' and two frames run along the top; the temperature and park frames sit below on the left, and
    ''' the ignition and bump frames to their right.
    ''' </summary>
    Private Sub moveForm()
        Dim i As Integer
        If setupFlag Then Exit Sub

        myCheck(0).Location = New Point(10, 10)
        dataGrid.Location = New Point(10, myCheck(0).Bottom + 5)
        infoText.Location = New Point(10, dataGrid.Bottom + 10)
        infoText.Size = New Point(dataGrid.Width, 45)
        setupFrame.Location = New Point(dataGrid.Right + 10, 10)
        ' The setup frame ends 10 px below the last combo, and the control frame copies that
        ' height so the two frames end level.
        setupFrame.Size = New Point(330, myCombo(UBound(myCombo)).Bottom + 10)
        controlFrame.Location = New Point(setupFrame.Right + 10, 10)
        controlFrame.Size = New Point(470, setupFrame.Height)

        For i = 0 To UBound(frame)
            ' Each frame leaves 10 px at each side of its grid and 18 px above it for the title,
            ' matching the grid's Location of (10, 18).
            frame(i).Size = New Point(myGrid(i).Width + 20, myGrid(i).Height + 30)
        Next
        frame(GRID_TEMP).Location = New Point(10, setupFrame.Bottom + 10)
        frame(GRID_PARK).Location = New Point(10, frame(GRID_TEMP).Bottom + 5)
        frame(GRID_IGN).Location = New Point(frame(GRID_TEMP).Right + 10, frame(GRID_TEMP).Top)
        frame(GRID_BUMP).Location = New Point(frame(GRID_IGN).Left, frame(GRID_IGN).Bottom + 5)
    End Sub

    ''' <summary>
    ''' Creates the controls. Their values are filled by loadData.
    ''' </summary>
    Private Sub setupForm()
        Dim i As Integer
        Dim row As Integer
        Dim col As Integer
        ' One item list per combo, in comboName order; lists(i) fills myCombo(i).
        Dim lists()() As String = {iacOutputTypeArray, iacDirectionTypeArray, iacModeTypeArray, _
                                   iacLoadTypeArray, iacTempTypeArray, filterTypeArray, iacPowerLevelArray, _
                                   iacStepRateArray, iacRangeExtenderArray, iacDisableChannelArray, _
                                   iacResetHomeChannelArray}

        Me.Font = New Font("Arial", fontSize8, FontStyle.Regular)

        dataGrid = New simpleGrid
        Me.Controls.Add(dataGrid)
        With dataGrid
            ' One row per DATA_ROW_ constant.
            .RowCount = 11
            .ColumnCount = 2
            .RowHeadersVisible = False
            .ColumnHeadersVisible = False
            .ScrollBars = ScrollBars.None
            ' Disabled so the live values cannot be selected or edited; the selection colors equal
            ' the normal ones so nothing highlights.
            .Enabled = False
            .Columns(0).Width = 150
            .Columns(1).Width = 100
            For row = 0 To .RowCount - 1
                .Rows(row).Height = 22
                For col = 0 To .ColumnCount - 1
                    .Item(col, row).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .Item(col, row).Style.BackColor = Color.Blue
                    .Item(col, row).Style.ForeColor = Color.White
                    .Item(col, row).Style.Font = New Font("Arial", fontSize10, FontStyle.Regular)
                    .Item(col, row).Style.SelectionBackColor = Color.Blue
                    .Item(col, row).Style.SelectionForeColor = Color.White
                Next
            Next
            ' Each column adds one pixel for its grid line.
            .Size = New Point(150 + 1 + 100 + 1, 22 * .RowCount + 4)
        End With
        ' The load row is left blank here because updateFrame labels it with the load unit.
        dataGrid(0, DATA_ROW_RPM).Value = "RPM"
        dataGrid(0, DATA_ROW_TARGET_RPM).Value = "Target RPM"
        dataGrid(0, DATA_ROW_POSITION).Value = "Position"
        dataGrid(0, DATA_ROW_DESIRED).Value = "Desired Position"
        dataGrid(0, DATA_ROW_START).Value = "Start Position"
        dataGrid(0, DATA_ROW_NOMINAL).Value = "Nominal Position"
        dataGrid(0, DATA_ROW_PARK).Value = "Park Position"
        dataGrid(0, DATA_ROW_ADAPTIVE).Value = "Adaptive Offset"
        dataGrid(0, DATA_ROW_TEMP).Value = "Temperature"
        dataGrid(0, DATA_ROW_IGN).Value = "Ignition Comp"

        infoText = New Label
        Me.Controls.Add(infoText)

        setupFrame = New MyFrameBox
        Me.Controls.Add(setupFrame)
        setupFrame.Text = "Setup"
        controlFrame = New MyFrameBox
        Me.Controls.Add(controlFrame)
        controlFrame.Text = "Control"

        For i = 0 To UBound(myCheck)
            myCheck(i) = New CheckBox
            myCheck(i).Tag = i
            myCheck(i).AutoSize = True
            ' All four boxes share one handler, which finds the box from its Tag.
            AddHandler myCheck(i).CheckedChanged, AddressOf myCheckChanged
        Next
        ' Only the enable box sits on the form itself; the other three are added to controlFrame
        ' further down.
        Me.Controls.Add(myCheck(0))
        myCheck(0).Text = "Enable Idle Air Control"
        myCheck(1).Text = "Ignition Compensation"
        myCheck(2).Text = "Adaptive"
        myCheck(3).Text = "Five Wire: Use Other Ports"

        For i = 0 To UBound(myCombo)
            comboLabel(i) = New Label
            setupFrame.Controls.Add(comboLabel(i))
            comboLabel(i).AutoSize = True
            comboLabel(i).Text = comboName(i)
            ' Rows are 27 px apart from 22, so the eleventh combo's label sits at y = 292.
            comboLabel(i).Location = New Point(10, 22 + i * 27)
            myCombo(i) = New MyComboBox
            setupFrame.Controls.Add(myCombo(i))
            With myCombo(i)
                .Tag = i
                .Width = 190
                .MyFormatFlag = TextFormatFlags.HorizontalCenter
                .Location = New Point(125, comboLabel(i).Top - LabelToTextBoxOffset)
                For row = 0 To UBound(lists(i))
                    .Items.Add(lists(i)(row))
                Next
                AddHandler .SelectedIndexChanged, AddressOf myComboSelectedIndexChanged
            End With
        Next

        ' Two columns of nine boxes, the check boxes below the second.
        For i = 0 To UBound(myText)
            textLabel(i) = New Label
            controlFrame.Controls.Add(textLabel(i))
            textLabel(i).AutoSize = True
            textLabel(i).Text = textName(i)
            ' i \ 9 picks the column and i Mod 9 the row; for example box 11 goes to column 1, row
            ' 2, at x = 240 and y = 76.
            textLabel(i).Location = New Point(10 + (i \ 9) * 230, 22 + (i Mod 9) * 27)
            myText(i) = New MyTextBox
            controlFrame.Controls.Add(myText(i))
            With myText(i)
                .Tag = i
                .Width = 60
                .TextAlign = HorizontalAlignment.Center
                .myFormat = kindFormat(textKind(i))
                .Location = New Point(textLabel(i).Left + 160, textLabel(i).Top - LabelToTextBoxOffset)
                ' Temperature boxes get a floor of -100 and all others a floor of 0; every box
                ' gets a ceiling of 30000 until the override below.
                If textKind(i) = KIND_TEMP Then
                    .myMinValue = -100
                Else
                    .myMinValue = 0
                End If
                .myMaxValue = 30000
                ' An edit is stored when the box loses focus, not on each keystroke.
                AddHandler .LostFocus, AddressOf myTextLostFocus
            End With
        Next
        ' The control time is held in a byte of hundredths.
        myText(TEXT_CONTROL_TIME).myMaxValue = 2.55
        For i = 1 To UBound(myCheck)
            controlFrame.Controls.Add(myCheck(i))
            ' The three remaining boxes sit two to a row under the ninth text box, myText(8), in
            ' the same two columns as the text boxes.
            myCheck(i).Location = New Point(10 + ((i - 1) Mod 2) * 230, myText(8).Bottom + 12 + ((i - 1) \ 2) * 25)
        Next

        ' Each grid sits in its own frame and carries its GRID_ index in Tag, which myGridEndEdit
        ' reads.
        For i = 0 To UBound(frame)
            frame(i) = New MyFrameBox
            Me.Controls.Add(frame(i))
            myGrid(i) = New simpleGrid
            frame(i).Controls.Add(myGrid(i))
            With myGrid(i)
                .Tag = i
                .Location = New Point(10, 18)
                .ColumnHeadersVisible = False
                .RowHeadersVisible = True
                .RowHeadersWidth = 110
                .ScrollBars = ScrollBars.None
                AddHandler .CellEndEdit, AddressOf myGridEndEdit
            End With
        Next
        myGrid(GRID_TEMP).RowCount = 4
        myGrid(GRID_TEMP).ColumnCount = 8
        myGrid(GRID_TEMP).Rows(1).HeaderCell.Value = "Target RPM"
        myGrid(GRID_TEMP).Rows(2).HeaderCell.Value = "Start Position"
        myGrid(GRID_TEMP).Rows(3).HeaderCell.Value = "Target Position"
        frame(GRID_TEMP).Text = "Temperature"
        ' Column 0 is as wide as the row names above it, so columns 1 to 8 sit under the
        ' temperature axis.
        myGrid(GRID_PARK).RowCount = 4
        myGrid(GRID_PARK).ColumnCount = 9
        ' The park grid hides its row headers, and its wide column 0 takes their place.
        myGrid(GRID_PARK).RowHeadersVisible = False
        myGrid(GRID_IGN).RowCount = 2
        myGrid(GRID_IGN).ColumnCount = 8
        myGrid(GRID_IGN).Rows(0).HeaderCell.Value = "RPM Error"
        myGrid(GRID_IGN).Rows(1).HeaderCell.Value = "Ignition Comp"
        frame(GRID_IGN).Text = "Ignition Compensation (" & myDegChar & ")"
        myGrid(GRID_BUMP).RowCount = 1
        myGrid(GRID_BUMP).ColumnCount = 7
        ' Only the bump grid shows column headers, numbering its inputs #1 to #7.
        myGrid(GRID_BUMP).ColumnHeadersVisible = True
        myGrid(GRID_BUMP).RowHeadersVisible = False
        frame(GRID_BUMP).Text = "Idle Speed Increase (RPM) by Digital Input"

        For i = 0 To UBound(myGrid)
            With myGrid(i)
                For col = 0 To .ColumnCount - 1
                    .Columns(col).Width = 45
                    ' Header text is set on every grid but is visible only on the bump grid.
                    .Columns(col).HeaderText = "#" & (col + 1)
                Next
                For row = 0 To .RowCount - 1
                    .Rows(row).Height = 22
                    For col = 0 To .ColumnCount - 1
                        .Item(col, row).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    Next
                Next
            End With
        Next
        myGrid(GRID_PARK).Columns(0).Width = myGrid(GRID_TEMP).RowHeadersWidth
        ' Each grid is sized from 45 px columns and 22 px rows plus 3 px, then any visible headers
        ' are added; for example the temperature grid is 45 * 8 + 3 + 110 = 473 wide and 22 * 4 +
        ' 3 = 91 high.
        For i = 0 To UBound(myGrid)
            With myGrid(i)
                .Size = New Point(45 * .ColumnCount + 3, 22 * .RowCount + 3)
                If .RowHeadersVisible Then .Width += .RowHeadersWidth
                If .ColumnHeadersVisible Then .Height += .ColumnHeadersHeight
            End With
        Next
        ' The size above assumed 45 px for every column, so the park grid grows by the extra width
        ' of column 0: 45 * 9 + 3 + 110 - 45 = 473, the same width as the temperature grid.
        myGrid(GRID_PARK).Width += myGrid(GRID_PARK).Columns(0).Width - 45
    End Sub

    ''' <summary>
    ''' Stores the edited cell and sends the idle block when it changed.
    ''' </summary>
    Private Sub myGridEndEdit(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
        ' The grid index comes from the sender's Tag, set in setupForm.
        Dim grid As Integer = CInt(CType(sender, simpleGrid).Tag)
        Dim kind As Integer = cellKind(grid, e.RowIndex, e.ColumnIndex)
        Dim newFloat As Single
        Dim newValue As Integer

        ' Text that is not a number keeps the stored value.
        Try
            newFloat = CSng(myGrid(grid)(e.ColumnIndex, e.RowIndex).Value)
        Catch
            ' On failure the stored value, converted for display, is used instead of the typed
            ' text.
            newFloat = toValue(kind, getCell(grid, e.RowIndex, e.ColumnIndex))
        End Try
        newValue = toEcu(kind, newFloat)
        ' The comparison is in stored units, so a typed value that converts to the stored integer
        ' causes no write.
        If newValue <> getCell(grid, e.RowIndex, e.ColumnIndex) Then
            setCell(grid, e.RowIndex, e.ColumnIndex, newValue)
            ' WriteIdle comes after setCell so that the block it sends holds the new value.
            WriteIdle()
        End If
        ' Shows the value as stored.
        myGrid(grid)(e.ColumnIndex, e.RowIndex).Value = toValue(kind, getCell(grid, e.RowIndex, e.ColumnIndex)).ToString(kindFormat(kind))
    End Sub

    Private Sub myTextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim index As Integer
        Dim newValue As Integer

        ' Like every handler here, it does nothing while setupFlag is raised.
        If setupFlag Then Exit Sub
        index = CInt(CType(sender, MyTextBox).Tag)
        ' SingleValue is the number MyTextBox holds; the box's kind chooses the conversion, so a
        ' Control Time entry goes through TimeToEcuUnits.
        newValue = toEcu(textKind(index), myText(index).SingleValue)
        If newValue <> getText(index) Then
            setText(index, newValue)
            WriteIdle()
        End If
        ' Shows the value as stored.
        With myText(index)
            .myValue = toValue(textKind(index), getText(index))
            .Text = .myValue.ToString(.myFormat)
        End With
    End Sub

    Private Sub myComboSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim index As Integer

        If setupFlag Then Exit Sub
        index = CInt(CType(sender, MyComboBox).Tag)
        ' Only a real change writes; choosing the item that is already stored does nothing.
        If myCombo(index).SelectedIndex <> getCombo(index) Then
            setCombo(index, CByte(myCombo(index).SelectedIndex))
            WriteIdle()
            ' The valve type changes how positions are shown and the load type the load unit.
            If index = COMBO_TYPE Or index = COMBO_LOAD_TYPE Then
                updateFrame()
                ' setupFlag is clear here, and loadData raises it itself so the refill sends
                ' nothing.
                loadData()
            End If
            ' The output type affects the table colors and the PWM frequency text, so both are
            ' refreshed after any stored combo change.
            UpdateEnable()
            updateInfoText()
        End If
    End Sub

    Private Sub myCheckChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim index As Integer
        Dim tmpByte As Byte

        If setupFlag Then Exit Sub
        index = CInt(CType(sender, CheckBox).Tag)
        ' The box state becomes 1 or 0 so that it can be compared with the stored byte.
        If myCheck(index).Checked Then
            tmpByte = 1
        Else
            tmpByte = 0
        End If
        If tmpByte <> getCheck(index) Then
            setCheck(index, tmpByte)
            WriteIdle()
        End If
        ' Runs after every check change, not only the enable box, and also resets the enable box
        ' from engineData while setupFlag is raised.
        UpdateEnable()
    End Sub

End Class
