''' <summary>
''' Lets the user view and edit the UAV engine settings held in frmGlobal.engineData, and shows the
''' matching live values from frmGlobal.realTimeData in a two-column grid. On first show, Load
''' builds every control in code through setupForm. SetupWindow then restores the window, labels the
''' grid and copies the stored settings into the controls through setupFrame and loadData, and
''' finally lays everything out with moveForm. updateDisplay refreshes the value column and enables
''' or disables the edit controls. Each user edit updates engineData only when the value changes,
''' then sends it through frmEthernet; the shared setupFlag stops writes and layout while the code
''' itself is filling or building controls.
''' </summary>
Public Class frmUav
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Converts the gram-based fuel values to pounds, e.g. 907.184 grams/hr / 453.592 = 2.00
    ''' lbs/hr.
    ''' </summary>
    Private Const GRAMS_PER_LB As Double = 453.592
    ''' <summary>
    ''' Index into frmGlobal.saveWindow, set once in the constructor; every save and restore of
    ''' position, state and open flag goes through it.
    ''' </summary>
    Private windowNumber As Integer
    ''' <summary>
    ''' True while controls are being created or filled by code. Handlers check it so that
    ''' SelectedIndex or Checked changes made by loadData are not written back to the device, and
    ''' moveForm checks it so layout is not attempted before setupForm has created the controls.
    ''' </summary>
    Private setupFlag As Boolean
    ''' <summary>
    ''' Row indexes into dataGrid, 0 to 14, matching the RowCount of 15 set in setupForm; column 0
    ''' holds the captions written by setupFrame and column 1 holds the values written by
    ''' updateDisplay.
    ''' </summary>
    Private Const DATA_ROW_RPM As Integer = 0
    Private Const DATA_ROW_TPS As Integer = 1
    Private Const DATA_ROW_FUEL_FLOW As Integer = 2
    Private Const DATA_ROW_FUEL_FLOW_GRAMS As Integer = 3
    Private Const DATA_ROW_FUEL_COMSUMPTION As Integer = 4
    Private Const DATA_ROW_FUEL_COMSUMPTION_GRAMS As Integer = 5
    Private Const DATA_ROW_ENGINE_HOURS As Integer = 6
    Private Const DATA_ROW_CYLINDER_TEMP_1 As Integer = 7
    Private Const DATA_ROW_CYLINDER_TEMP_2 As Integer = 8
    Private Const DATA_ROW_EXHAUST_TEMP_1 As Integer = 9
    Private Const DATA_ROW_EXHAUST_TEMP_2 As Integer = 10
    Private Const DATA_ROW_SUPPLY_VOLTS As Integer = 11
    Private Const DATA_ROW_FUEL_CORRECTION As Integer = 12
    Private Const DATA_ROW_MAP As Integer = 13
    Private Const DATA_ROW_BARO As Integer = 14
    ''' <summary>
    ''' Created in setupForm rather than by the designer, so it is Nothing until Load has run.
    ''' </summary>
    Private dataGrid As simpleGrid

    Private fuelFrame As MyFrameBox
    ''' <summary>
    ''' Both buttons are children of fuelFrame, so checking one unchecks the other.
    ''' </summary>
    Private fuelRefRadioButton(1) As System.Windows.Forms.RadioButton
    Private fuelLabel(4) As System.Windows.Forms.Label
    Private fuelButton As System.Windows.Forms.Button
    Private fuelCombo As MyComboBox
    ''' <summary>
    ''' Index 0 edits the injector flow rate and index 1 the max correction factor; each box's Tag
    ''' holds its index so fuelTextBoxLostFocus can tell them apart.
    ''' </summary>
    Private fuelTextBox(1) As MyTextBox

    Private tempFrame As MyFrameBox
    Private tempLabel(3) As System.Windows.Forms.Label
    ''' <summary>
    ''' One combo per temperature source; each Tag holds its array index, which
    ''' tempComboSelectedIndexChanged compares with the TEMP_COMBO constants below.
    ''' </summary>
    Private tempCombo(3) As MyComboBox

    Private engineHoursButton As System.Windows.Forms.Button
    Private enableCheckBox As System.Windows.Forms.CheckBox

    Private rateLabel As System.Windows.Forms.Label
    Private rateCombo As MyComboBox

    ''' <summary>
    ''' Indexes shared by tempLabel and tempCombo, and the values matched against a combo's Tag to
    ''' pick which engineData channel field to update.
    ''' </summary>
    Private TEMP_COMBO_CYLINDER_1 = 0
    Private TEMP_COMBO_CYLINDER_2 = 1
    Private TEMP_COMBO_EXHAUST_1 = 2
    Private TEMP_COMBO_EXHAUST_2 = 3

    Public Sub New()
        ' Set before InitializeComponent so that any Resize raised while the designer code runs
        ' skips moveForm, whose controls do not exist yet.
        setupFlag = True

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.Text = "UAV Setup"
        windowNumber = windowNumberEnum.UAV
        Me.DoubleBuffered = True ' reduce WM_ERASEBKGND messages
    End Sub
    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        ' Marks this window as the focused one in frmGlobal; Deactivate resets it to NONE.
        frmGlobal.windowWithFocus = windowNumberEnum.UAV
    End Sub
    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
        frmGlobal.windowWithFocus = windowNumberEnum.NONE
    End Sub
    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' Only a close by the user marks the window as not open; for other close reasons the saved
        ' open flag keeps its value.
        If e.CloseReason = CloseReason.UserClosing Then
            frmGlobal.saveWindow(windowNumber).open = False
        End If
        ' The window state is saved on every close so SetupWindow can restore it.
        frmGlobal.saveWindow(windowNumber).windowState = CInt(Me.WindowState)
        ' With the override set, the close is cancelled and the form is only hidden, so this
        ' instance and its built controls stay alive for the next SetupWindow.
        If frmGlobal.overrideDisposeFlag = True Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub
    ''' <summary>
    ''' Setting Visible True raises Load the first time the form is shown, which builds the controls
    ''' through setupForm; setupFrame must come after that because it writes into dataGrid and the
    ''' combos.
    ''' </summary>
    Sub SetupWindow()
        ' restore the forms size and postion on the screen
        frmGlobal.saveWindow(windowNumber).open = True
        ' Top and left are restored only in the normal state, and the client size is fixed at 895
        ' by 475 rather than taken from the saved width and height.
        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = frmGlobal.saveWindow(windowNumber).top
            Me.Left = frmGlobal.saveWindow(windowNumber).left
            Me.ClientSize = New Drawing.Point(895, 475)
        End If
        Me.WindowState = CType(frmGlobal.saveWindow(windowNumber).windowState, FormWindowState)
        Me.Visible = True
        ' The flag stays True around setupFrame so the control changes made by loadData fire no
        ' writes, then it is cleared first because moveForm does nothing while it is True.
        setupFlag = True
        setupFrame()
        setupFlag = False
        moveForm()
    End Sub
    ''' <summary>
    ''' Bounds are stored only in the normal state, so a maximized or minimized window keeps its
    ''' last normal bounds; called from ResizeEnd.
    ''' </summary>
    Sub SaveFormPosition()
        If Me.WindowState = FormWindowState.Normal Then
            frmGlobal.saveWindow(windowNumber).top = Me.Top
            frmGlobal.saveWindow(windowNumber).left = Me.Left
            frmGlobal.saveWindow(windowNumber).width = Me.Width
            frmGlobal.saveWindow(windowNumber).height = Me.Height
        End If
    End Sub
    Private Sub frm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The flag is held True while setupForm creates and adds controls, so any events raised
        ' during that are ignored.
        setupFlag = True
        setupForm()
        setupFlag = False
    End Sub
    ''' <summary>
    ''' Fills column 1 of the grid from realTimeData. Every row shows "--" when the ECU is offline
    ''' or the UAV function is disabled. Otherwise each row is filled, and rows whose channel, type
    ''' or sensor setting is 0 show "--".
    ''' </summary>
    Sub updateDisplay()
        Dim uavFunctionEnable As Boolean

        ' Any nonzero uavEnable counts as enabled, the same test loadData uses for the checkbox.
        If frmGlobal.engineData.uavEnable > 0 Then
            uavFunctionEnable = True
        Else
            uavFunctionEnable = False
        End If
        If frmGlobal.ecuOnline = True Then
            If uavFunctionEnable Then
                dataGrid(1, DATA_ROW_RPM).Value = frmGlobal.realTimeData.rpm.cal.ToString("F0")
                dataGrid(1, DATA_ROW_TPS).Value = frmGlobal.realTimeData.tps.cal.ToString("F1") & " %"
                dataGrid(1, DATA_ROW_SUPPLY_VOLTS).Value = frmGlobal.realTimeData.battery.cal.ToString("F1") & " V"
                Dim totalSeconds As Long
                Try
                    ' Bytes 4 to 7 of runningCounter form one count of seconds, byte 7 most
                    ' significant. For example, bytes 7 down to 4 of 0, 0, 14, 141 give 14*256+141
                    ' = 3725. If the expression throws, -1 is used instead.
                    totalSeconds = ((frmGlobal.engineData.runningCounter(7) * 256 + frmGlobal.engineData.runningCounter(6)) * 256 _
                        + frmGlobal.engineData.runningCounter(5)) * 256 + frmGlobal.engineData.runningCounter(4)
                Catch ex As Exception
                    totalSeconds = -1
                End Try
                ' Integer division splits the seconds into H:M:S. For 3725: hours 1, minutes
                ' (3725-3600)\60 = 2, seconds 5, giving "01:02:05". The "00" format sets a minimum
                ' width, so hours above 99 simply print more digits.
                Dim hours As Long = totalSeconds \ 3600
                Dim minutes As Long = (totalSeconds - hours * 3600) \ 60
                Dim seconds As Long = totalSeconds - ((hours * 3600) + (minutes * 60))
                dataGrid(1, DATA_ROW_ENGINE_HOURS).Value = Format(hours, "00") _
                        & ":" & Format(minutes, "00") & ":" & Format(seconds, "00")
                ' Channel 0 is the "Not Defined" entry in tempCombo, so it shows "--". All four
                ' temperatures take their unit text from the water channel's unit.
                If frmGlobal.engineData.uavCylinderTemp1Channel > 0 Then
                    dataGrid(1, DATA_ROW_CYLINDER_TEMP_1).Value = frmGlobal.realTimeData.uavCylinderTemp1.ToString("F1") _
                        & frmGlobal.realTimeData.water.unit
                Else
                    dataGrid(1, DATA_ROW_CYLINDER_TEMP_1).Value = "--"
                End If
                If frmGlobal.engineData.uavCylinderTemp2Channel > 0 Then
                    dataGrid(1, DATA_ROW_CYLINDER_TEMP_2).Value = frmGlobal.realTimeData.uavCylinderTemp2.ToString("F1") _
                        & frmGlobal.realTimeData.water.unit
                Else
                    dataGrid(1, DATA_ROW_CYLINDER_TEMP_2).Value = "--"
                End If
                If frmGlobal.engineData.uavExhaustTemp1Channel > 0 Then
                    dataGrid(1, DATA_ROW_EXHAUST_TEMP_1).Value = frmGlobal.realTimeData.uavExhaustTemp1.ToString("F1") _
                        & frmGlobal.realTimeData.water.unit
                Else
                    dataGrid(1, DATA_ROW_EXHAUST_TEMP_1).Value = "--"
                End If
                If frmGlobal.engineData.uavExhaustTemp2Channel > 0 Then
                    dataGrid(1, DATA_ROW_EXHAUST_TEMP_2).Value = frmGlobal.realTimeData.uavExhaustTemp2.ToString("F1") _
                        & frmGlobal.realTimeData.water.unit
                Else
                    dataGrid(1, DATA_ROW_EXHAUST_TEMP_2).Value = "--"
                End If
                ' Fuel values arrive in grams. The pound rows divide by GRAMS_PER_LB and show two
                ' decimals, while the gram rows show whole numbers.
                dataGrid(1, DATA_ROW_FUEL_FLOW).Value = (frmGlobal.realTimeData.uavFuelFlow / GRAMS_PER_LB).ToString("F2")
                dataGrid(1, DATA_ROW_FUEL_COMSUMPTION).Value = (frmGlobal.realTimeData.uavFuelConsumption / GRAMS_PER_LB).ToString("F2")
                dataGrid(1, DATA_ROW_FUEL_FLOW_GRAMS).Value = frmGlobal.realTimeData.uavFuelFlow.ToString("F0")
                dataGrid(1, DATA_ROW_FUEL_COMSUMPTION_GRAMS).Value = frmGlobal.realTimeData.uavFuelConsumption.ToString("F0")
                dataGrid(1, DATA_ROW_FUEL_CORRECTION).Value = frmGlobal.realTimeData.uavFuelCorrectionFactor.ToString("F2")
                ' MAP is shown only for a nonzero sensor type. The barometer needs both its type
                ' and its channel set, and both rows use the MAP unit.
                If frmGlobal.engineData.mapSensorType > 0 Then
                    dataGrid(1, DATA_ROW_MAP).Value = frmGlobal.realTimeData.uavMapUnits.ToString("F1") & frmGlobal.realTimeData.map.unit
                Else
                    dataGrid(1, DATA_ROW_MAP).Value = "--"
                End If
                If (frmGlobal.engineData.barometerType > 0) And (frmGlobal.engineData.barometerChannel > 0) Then
                    dataGrid(1, DATA_ROW_BARO).Value = frmGlobal.realTimeData.barometer.cal.ToString("F1") & frmGlobal.realTimeData.map.unit
                Else
                    dataGrid(1, DATA_ROW_BARO).Value = "--"
                End If
            Else
                For index As Integer = 0 To dataGrid.RowCount - 1
                    dataGrid(1, index).Value = "--"
                Next
            End If
        Else
            For index As Integer = 0 To dataGrid.RowCount - 1
                dataGrid(1, index).Value = "--"
            Next
        End If

        ' Enabling depends on uavEnable alone, not on ecuOnline, so the edit controls stay usable
        ' while offline.
        fuelFrame.Enabled = uavFunctionEnable
        tempFrame.Enabled = uavFunctionEnable
        engineHoursButton.Enabled = uavFunctionEnable

    End Sub
    ''' <summary>
    ''' Each control is placed relative to the Right or Bottom of a control placed before it, so the
    ''' order of these assignments matters. Everything inside a frame uses coordinates relative to
    ''' that frame.
    ''' </summary>
    Private Sub moveForm()
        Dim objectPosition As Integer
        If Not setupFlag Then

            enableCheckBox.Location = New System.Drawing.Point(10, 10)
            rateLabel.Location = New System.Drawing.Point(enableCheckBox.Right + 10, 12)
            ' LabelToTextBoxOffset lifts an input so its text lines up with the label beside it;
            ' every label and input pair below uses it the same way.
            rateCombo.Location = New System.Drawing.Point(rateLabel.Right + 10, rateLabel.Top - frmGlobal.LabelToTextBoxOffset)
            dataGrid.Location = New System.Drawing.Point(10, enableCheckBox.Bottom + 10)

            ' The fuel frame sits right of the grid, with the same top and the same height (15
            ' rows of 24 plus 4 = 364).
            fuelFrame.Location = New System.Drawing.Point(dataGrid.Right + 10, dataGrid.Top)
            fuelFrame.Width = 250
            fuelFrame.Height = dataGrid.Height
            fuelLabel(0).Location = New System.Drawing.Point(10, 20)
            fuelLabel(1).Location = New System.Drawing.Point(10, fuelLabel(0).Bottom + 15)
            fuelRefRadioButton(0).Location = New System.Drawing.Point(10, fuelLabel(1).Bottom + 15)
            fuelRefRadioButton(1).Location = New System.Drawing.Point(10, fuelRefRadioButton(0).Bottom + 15)
            fuelLabel(2).Location = New System.Drawing.Point(10, fuelRefRadioButton(1).Bottom + 15)
            ' Centers the button across the frame and places it 5 px above the frame's bottom
            ' edge; for example, a 190-wide button in the 250-wide frame lands at x = 30.
            fuelButton.Location = New System.Drawing.Point(CInt((fuelFrame.Width - fuelButton.Width) / 2), fuelFrame.Height - fuelButton.Height - 5)

            ' Inputs are right-aligned 10 px from the frame edge: the 125-wide combo lands at x =
            ' 250 - 10 - 125 = 115.
            objectPosition = fuelFrame.Width - 10 - fuelCombo.Width
            fuelCombo.Location = New System.Drawing.Point(objectPosition, fuelLabel(1).Top - frmGlobal.LabelToTextBoxOffset)

            objectPosition = fuelFrame.Width - 10 - fuelTextBox(0).Width
            fuelTextBox(0).Location = New System.Drawing.Point(objectPosition, fuelLabel(0).Top - frmGlobal.LabelToTextBoxOffset)
            objectPosition = fuelFrame.Width - 10 - fuelTextBox(1).Width
            fuelTextBox(1).Location = New System.Drawing.Point(objectPosition, fuelLabel(2).Top - frmGlobal.LabelToTextBoxOffset)

            tempFrame.Location = New System.Drawing.Point(fuelFrame.Right + 10, dataGrid.Top)
            ' 250 + 50 + 25 gives a 325-wide temperature frame.
            tempFrame.Width = fuelFrame.Width + 50 + 25
            tempFrame.Height = 200
            ' The multi-line note goes 30 px below the max correction factor label.
            fuelLabel(3).Location = New System.Drawing.Point(10, fuelLabel(2).Bottom + 30)
            tempLabel(0).Location = New System.Drawing.Point(10, 20)
            tempCombo(0).Location = New System.Drawing.Point(150, 20 - frmGlobal.LabelToTextBoxOffset)

            ' Each remaining temperature row sits 20 px below the previous label, with its combo
            ' at a fixed x of 150.
            For index As Integer = 1 To UBound(tempLabel)
                tempLabel(index).Location = New System.Drawing.Point(10, tempLabel(index - 1).Bottom + 20)
                tempCombo(index).Location = New System.Drawing.Point(150, tempLabel(index).Top - frmGlobal.LabelToTextBoxOffset)
            Next

            ' The engine hours button belongs to the form, not to tempFrame, so it is centered
            ' using tempFrame.Left plus half the spare width and placed 15 px below the frame.
            objectPosition = CInt(tempFrame.Left + (tempFrame.Width - engineHoursButton.Width) / 2)
            engineHoursButton.Location = New System.Drawing.Point(objectPosition, tempFrame.Bottom + 15)
        End If
    End Sub
    ''' <summary>
    ''' Writes the captions into column 0, then loads the settings; it is called from SetupWindow
    ''' with setupFlag already True.
    ''' </summary>
    Private Sub setupFrame()
        dataGrid(0, DATA_ROW_RPM).Value = "RPM"
        dataGrid(0, DATA_ROW_TPS).Value = "TPS"
        dataGrid(0, DATA_ROW_FUEL_FLOW).Value = "Fuel Flow (lbs/hr)"
        dataGrid(0, DATA_ROW_FUEL_FLOW_GRAMS).Value = "Fuel Flow (grams/hr)"
        dataGrid(0, DATA_ROW_FUEL_COMSUMPTION).Value = "Fuel Consumption (lbs)"
        dataGrid(0, DATA_ROW_FUEL_COMSUMPTION_GRAMS).Value = "Fuel Consumption (grams)"
        dataGrid(0, DATA_ROW_ENGINE_HOURS).Value = "Engine Hours (HH:MM:SS)"
        dataGrid(0, DATA_ROW_CYLINDER_TEMP_1).Value = "Cylinder Temp #1"
        dataGrid(0, DATA_ROW_CYLINDER_TEMP_2).Value = "Cylinder Temp #2"
        dataGrid(0, DATA_ROW_EXHAUST_TEMP_1).Value = "Exhaust Temp #1"
        dataGrid(0, DATA_ROW_EXHAUST_TEMP_2).Value = "Exhaust Temp #2"
        dataGrid(0, DATA_ROW_SUPPLY_VOLTS).Value = "Supply Volts"
        dataGrid(0, DATA_ROW_FUEL_CORRECTION).Value = "Fuel Correction Factor"
        dataGrid(0, DATA_ROW_MAP).Value = "MAP"
        dataGrid(0, DATA_ROW_BARO).Value = "Barometer"
        loadData()
    End Sub

    ''' <summary>
    ''' Copies the stored engineData settings into the controls. It saves and restores setupFlag so
    ''' it can run both during setup and after a user edit in fuelTextBoxLostFocus, without its own
    ''' control changes triggering writes.
    ''' </summary>
    Private Sub loadData()
        Dim oldSetupFlag As Boolean
        oldSetupFlag = setupFlag
        setupFlag = True
        If frmGlobal.engineData.uavEnable > 0 Then
            enableCheckBox.Checked = True
        Else
            enableCheckBox.Checked = False
        End If
        fuelCombo.SelectedIndex = CInt(frmGlobal.engineData.uavFuelPressureRefFlag)
        rateCombo.SelectedIndex = frmGlobal.engineData.canBusRate
        ' A flag of 0 selects "Referenced to MAP"; any other value selects the "NOT Referenced"
        ' button.
        If frmGlobal.engineData.uavFuelPressureRefFlag = 0 Then
            fuelRefRadioButton(0).Checked = True
        Else
            fuelRefRadioButton(1).Checked = True
        End If
        With fuelTextBox(0)
            ' MyTextBox keeps the numeric myValue and the displayed Text separately, so both are
            ' set, with Text formatted by myFormat.
            .myValue = frmGlobal.engineData.uavFuelFlowRate
            .Text = .myValue.ToString(.myFormat)
        End With
        With fuelTextBox(1)
            ' The factor is stored in thousandths, so 1250 shows as 1.25.
            .myValue = CSng(frmGlobal.engineData.uavFuelCorrectionMaxFactor / 1000)
            .Text = .myValue.ToString(.myFormat)
        End With
        ' A stored channel above the upper bound of uavTempArray falls back to index 0, "Not
        ' Defined", rather than being used as the SelectedIndex.
        If frmGlobal.engineData.uavCylinderTemp1Channel <= UBound(frmGlobal.uavTempArray) Then
            tempCombo(TEMP_COMBO_CYLINDER_1).SelectedIndex = CInt(frmGlobal.engineData.uavCylinderTemp1Channel)
        Else
            tempCombo(TEMP_COMBO_CYLINDER_1).SelectedIndex = 0
        End If
        If frmGlobal.engineData.uavCylinderTemp2Channel <= UBound(frmGlobal.uavTempArray) Then
            tempCombo(TEMP_COMBO_CYLINDER_2).SelectedIndex = CInt(frmGlobal.engineData.uavCylinderTemp2Channel)
        Else
            tempCombo(TEMP_COMBO_CYLINDER_2).SelectedIndex = 0
        End If
        If frmGlobal.engineData.uavExhaustTemp1Channel <= UBound(frmGlobal.uavTempArray) Then
            tempCombo(TEMP_COMBO_EXHAUST_1).SelectedIndex = CInt(frmGlobal.engineData.uavExhaustTemp1Channel)
        Else
            tempCombo(TEMP_COMBO_EXHAUST_1).SelectedIndex = 0
        End If
        If frmGlobal.engineData.uavExhaustTemp2Channel <= UBound(frmGlobal.uavTempArray) Then
            tempCombo(TEMP_COMBO_EXHAUST_2).SelectedIndex = CInt(frmGlobal.engineData.uavExhaustTemp2Channel)
        Else
            tempCombo(TEMP_COMBO_EXHAUST_2).SelectedIndex = 0
        End If

        ' Applies the same fallback to the fuel reset port, checked against uavFuelResetArray,
        ' whose entries fill fuelCombo.
        If frmGlobal.engineData.uavFuelResetPort <= UBound(frmGlobal.uavFuelResetArray) Then
            fuelCombo.SelectedIndex = frmGlobal.engineData.uavFuelResetPort
        Else
            fuelCombo.SelectedIndex = 0
        End If

        setupFlag = oldSetupFlag

    End Sub

    ''' <summary>
    ''' Creates every control not made by the designer, adds it to the form or to a frame, styles it
    ''' and attaches its handler. It runs from Load, so the handlers exist only after the first
    ''' show.
    ''' </summary>
    Private Sub setupForm()
        Dim index As Integer

        enableCheckBox = New System.Windows.Forms.CheckBox
        MyBase.Controls.Add(enableCheckBox)
        enableCheckBox.Text = "Enable"
        AddHandler enableCheckBox.CheckedChanged, AddressOf Me.EnableCheckBoxCheckChanged

        dataGrid = New simpleGrid
        MyBase.Controls.Add(dataGrid)
        With dataGrid
            ' One row for each DATA_ROW constant.
            .RowCount = 15
            .ColumnCount = 2
            .RowHeadersVisible = False
            .ColumnHeadersVisible = False
            .Visible = True
            .ScrollBars = ScrollBars.None
            ' Disabling the grid leaves it for display only.
            .Enabled = False
            Dim tot As Integer = 0
            For index = 0 To .RowCount - 1
                .Rows(index).Height = 24
                tot = tot + .Rows(index).Height
            Next
            ' The height is 15*24 + 4 = 364, and the width loop adds 1 per column, giving 201 + 76
            ' = 277, so the grid shows every cell without scroll bars.
            tot = tot + 4
            .Columns(0).Width = 200
            .Columns(1).Width = 75
            Dim wid As Integer = 0
            For index = 0 To .ColumnCount - 1
                wid = wid + .Columns(index).Width + 1
            Next
            .ClearSelection()
            .Size = New System.Drawing.Point(wid, tot)

            For colNdx As Integer = 0 To .ColumnCount - 1
                For rowNdx As Integer = 0 To .RowCount - 1
                    .Item(colNdx, rowNdx).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .Item(colNdx, rowNdx).Style.Format = "F0"
                    .Item(colNdx, rowNdx).Style.BackColor = Color.Blue
                    .Item(colNdx, rowNdx).Style.ForeColor = Color.White
                    .Item(colNdx, rowNdx).Style.Font = New System.Drawing.Font("Arial", frmGlobal.fontSize10, FontStyle.Regular)
                    ' Selection colors match the normal colors so a selected cell looks no
                    ' different.
                    .Item(colNdx, rowNdx).Style.SelectionBackColor = .Item(colNdx, rowNdx).Style.BackColor
                    .Item(colNdx, rowNdx).Style.SelectionForeColor = .Item(colNdx, rowNdx).Style.ForeColor
                Next
            Next
        End With
        fuelFrame = New MyFrameBox
        MyBase.Controls.Add(fuelFrame)
        With fuelFrame
            .Text = "Fuel Consumption"
        End With

        For index = 0 To UBound(fuelLabel)
            fuelLabel(index) = New System.Windows.Forms.Label
            fuelFrame.Controls.Add(fuelLabel(index))
            With fuelLabel(index)
                .Font = New System.Drawing.Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
                .AutoSize = True
            End With
        Next
        fuelLabel(0).Text = "Injector Flow Rate (grams/hour)"
        fuelLabel(1).Text = "Fuel Reset Method"
        fuelLabel(2).Text = "Max Correction Factor"
        fuelLabel(3).Text = "Flow Rate is measured at 4000rpm" & vbNewLine & _
            "with a 3.5ms open time." & vbNewLine & vbNewLine & _
            "Max Factor =" & vbNewLine & _
            "sqrt((Fuel Pressure + 14.7)/(Fuel Pressure))"

        fuelButton = New System.Windows.Forms.Button
        fuelFrame.Controls.Add(fuelButton)
        With fuelButton
            .AutoSize = True
            .Text = "Click to Reset Fuel Consumption"
            AddHandler .Click, AddressOf Me.fuelButtonClick
        End With

        ' Both buttons share one handler, and a click changes both buttons' Checked state, so the
        ' handler runs twice per click.
        For index = 0 To UBound(fuelRefRadioButton)
            fuelRefRadioButton(index) = New System.Windows.Forms.RadioButton
            fuelFrame.Controls.Add(fuelRefRadioButton(index))
            With fuelRefRadioButton(index)
                .Font = New System.Drawing.Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
                .AutoSize = True
                AddHandler .CheckedChanged, AddressOf Me.fuelRefRadioButtonCheckedChanged
            End With
        Next
        fuelRefRadioButton(0).Text = "Fuel Pressure Referenced to MAP"
        fuelRefRadioButton(1).Text = "Fuel Pressure NOT Referenced to MAP"

        fuelCombo = New MyComboBox
        fuelFrame.Controls.Add(fuelCombo)
        With fuelCombo
            .MyFormatFlag = TextFormatFlags.Left Or TextFormatFlags.HorizontalCenter
            .Width = 125
            .Tag = index
            .Items.Clear()
            ' The selected index of this list is what gets stored as uavFuelResetPort.
            For index = 0 To UBound(frmGlobal.uavFuelResetArray)
                .Items.Add(frmGlobal.uavFuelResetArray(index))
            Next
            AddHandler .SelectedIndexChanged, AddressOf Me.fuelComboSelectedIndexChanged
        End With

        For index = 0 To UBound(fuelTextBox)
            fuelTextBox(index) = New MyTextBox
            fuelFrame.Controls.Add(fuelTextBox(index))
            With fuelTextBox(index)
                .Tag = index
                .Width = 50
                .Font = New System.Drawing.Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
                .TextAlign = System.Windows.Forms.HorizontalAlignment.Center
                AddHandler .LostFocus, AddressOf Me.fuelTextBoxLostFocus

            End With
        Next
        ' The limits of 1 to 60000 keep a flow rate within UInt16 (0 to 65535) for the conversion
        ' in fuelTextBoxLostFocus.
        With fuelTextBox(0)
            .myFormat = "F0"
            .myMaxValue = 60000
            .myMinValue = 1
        End With
        ' Limits of 1.00 to 2.00 become 1000 to 2000 once multiplied by 1000 for storage.
        With fuelTextBox(1)
            .myFormat = "F2"
            .myMaxValue = 2
            .myMinValue = 1
        End With

        tempFrame = New MyFrameBox
        MyBase.Controls.Add(tempFrame)
        With tempFrame
            .Text = "Temperature Setup"
        End With
        For index = 0 To UBound(tempLabel)
            tempLabel(index) = New System.Windows.Forms.Label
            tempFrame.Controls.Add(tempLabel(index))
            With tempLabel(index)
                .Font = New System.Drawing.Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
                .AutoSize = True
            End With
        Next
        tempLabel(0).Text = "Cylinder Head #1 Channel"
        tempLabel(1).Text = "Cylinder Head #2 Channel"
        tempLabel(2).Text = "Exhaust #1 Channel"
        tempLabel(3).Text = "Exhaust #2 Channel"

        ' The item index is the channel number stored in engineData: 0 is Not Defined, 1 to 8 are
        ' analog 1 to 8, 9 is Air, 10 is Coolant, and 11 and 12 are thermistors labeled with the
        ' names of analog channels 5 and 7. The names are read only when setupForm runs.
        For index = 0 To UBound(tempCombo)
            tempCombo(index) = New MyComboBox
            tempFrame.Controls.Add(tempCombo(index))
            With tempCombo(index)
                .MyFormatFlag = TextFormatFlags.Left Or TextFormatFlags.HorizontalCenter
                .Width = 150
                .Tag = index
                .Items.Clear()
                .Items.Add("Not Defined")
                .Items.Add(frmGlobal.engineData.analogChannelName(0).nameString & " (Analog #1)")
                .Items.Add(frmGlobal.engineData.analogChannelName(1).nameString & " (Analog #2)")
                .Items.Add(frmGlobal.engineData.analogChannelName(2).nameString & " (Analog #3)")
                .Items.Add(frmGlobal.engineData.analogChannelName(3).nameString & " (Analog #4)")
                .Items.Add(frmGlobal.engineData.analogChannelName(4).nameString & " (Analog #5)")
                .Items.Add(frmGlobal.engineData.analogChannelName(5).nameString & " (Analog #6)")
                .Items.Add(frmGlobal.engineData.analogChannelName(6).nameString & " (Analog #7)")
                .Items.Add(frmGlobal.engineData.analogChannelName(7).nameString & " (Analog #8)")
                .Items.Add("Air")
                .Items.Add("Coolant")
                .Items.Add(frmGlobal.engineData.analogChannelName(4).nameString & " (Thermistor #1)")
                .Items.Add(frmGlobal.engineData.analogChannelName(6).nameString & " (Thermistor #2)")
                AddHandler .SelectedIndexChanged, AddressOf Me.tempComboSelectedIndexChanged
            End With
        Next
        engineHoursButton = New System.Windows.Forms.Button
        MyBase.Controls.Add(engineHoursButton)
        With engineHoursButton
            .AutoSize = True
            .Text = "Click to Reset Engine Hours"
            AddHandler .Click, AddressOf Me.engineHoursButtonClick
        End With

        rateLabel = New System.Windows.Forms.Label
        MyBase.Controls.Add(rateLabel)
        With rateLabel
            .AutoSize = True
            .Text = "Can Bus Speed"
            .Font = New System.Drawing.Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
        End With

        rateCombo = New MyComboBox
        MyBase.Controls.Add(rateCombo)
        With rateCombo
            .Font = New System.Drawing.Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
            .MyFormatFlag = TextFormatFlags.Left Or TextFormatFlags.HorizontalCenter
            For optionNumber As Integer = 0 To UBound(frmGlobal.canBusRateArray)
                .Items.Add(frmGlobal.canBusRateArray(optionNumber))
            Next
            AddHandler .SelectedIndexChanged, AddressOf Me.rateComboSelectedIndexChanged

        End With

        ' temp
        rateCombo.Visible = False
        rateLabel.Visible = False

    End Sub
    ''' <summary>
    ''' The reset is requested through frmEthernet with a fixed code, and no local value changes
    ''' here; the grid shows the new count only after updateDisplay reads updated runningCounter
    ''' data.
    ''' </summary>
    Private Sub engineHoursButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        frmEthernet.ResetEventCounters(4)
    End Sub
    Private Sub fuelButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        frmEthernet.ResetEventCounters(10)
    End Sub
    ''' <summary>
    ''' The flag check keeps Resize events during construction and setup from laying out controls
    ''' that are missing or not yet filled.
    ''' </summary>
    Private Sub frm_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        If Not setupFlag Then
            moveForm()
        End If
    End Sub
    ''' <summary>
    ''' Saves the bounds once a user move or resize finishes.
    ''' </summary>
    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ResizeEnd
        SaveFormPosition()
    End Sub

    ''' <summary>
    ''' When a fuel box loses focus, its value is converted to the stored integer form and written
    ''' only if it differs. Index 0 is stored as is, and index 1 is multiplied by 1000, e.g. 1.255
    ''' becomes 1255. After a write, loadData shows the stored value in its formatted form.
    ''' </summary>
    Private Sub fuelTextBoxLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim writeDataFlag As Boolean = False
        If Not setupFlag Then
            Dim source As MyTextBox = CType(sender, MyTextBox)
            Dim index As Integer = CInt(source.Tag)
            Dim myValue As Single = CType(fuelTextBox(index).SingleValue, Single)
            Select Case index
                Case 0
                    ' CType from Single to UInt16 rounds to the nearest integer and raises
                    ' OverflowException outside 0 to 65535.
                    Dim temp As UInt16 = CType(myValue, UInt16)
                    If frmGlobal.engineData.uavFuelFlowRate <> temp Then
                        frmGlobal.engineData.uavFuelFlowRate = temp
                        writeDataFlag = True
                    End If
                Case 1
                    Dim temp As UInt16 = CType(myValue * 1000, UInt16)
                    If frmGlobal.engineData.uavFuelCorrectionMaxFactor <> temp Then
                        frmGlobal.engineData.uavFuelCorrectionMaxFactor = temp
                        writeDataFlag = True
                    End If
                Case Else
                    MsgBox("unknown")
            End Select
        End If
        If writeDataFlag Then
            frmEthernet.WriteUav()
            loadData()
        End If
    End Sub
    ''' <summary>
    ''' 0 means referenced to MAP. Because the handler runs for both buttons on one click, the
    ''' second run finds the value already equal and sends no second write.
    ''' </summary>
    Private Sub fuelRefRadioButtonCheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim myValue As Byte
        If Not setupFlag Then
            If fuelRefRadioButton(0).Checked Then
                myValue = 0
            Else
                myValue = 1
            End If
            If myValue <> frmGlobal.engineData.uavFuelPressureRefFlag Then
                frmGlobal.engineData.uavFuelPressureRefFlag = myValue
                frmEthernet.WriteUav()
            End If
        End If
    End Sub
    ''' <summary>
    ''' The combo index is stored directly as the reset port byte and is sent only when it changes.
    ''' </summary>
    Private Sub fuelComboSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim myValue As Byte
        If Not setupFlag Then
            myValue = CType(fuelCombo.SelectedIndex, Byte)
            If frmGlobal.engineData.uavFuelResetPort <> myValue Then
                frmGlobal.engineData.uavFuelResetPort = myValue
                frmEthernet.WriteUav()
            End If
        End If
    End Sub
    ''' <summary>
    ''' The sender's Tag says which temperature combo changed, and its SelectedIndex is the channel
    ''' number written to the matching engineData field.
    ''' </summary>
    Private Sub tempComboSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim source As MyComboBox = CType(sender, MyComboBox)
        Dim index1 As Object = source.Tag
        Dim index As Integer
        Dim myValue As Byte
        If Not setupFlag Then
            index = CType(index1, Integer)
            myValue = CType(tempCombo(index).SelectedIndex, Byte)
            Select Case index1
                Case TEMP_COMBO_CYLINDER_1
                    If frmGlobal.engineData.uavCylinderTemp1Channel <> myValue Then
                        frmGlobal.engineData.uavCylinderTemp1Channel = myValue
                        frmEthernet.WriteUav()
                    End If
                Case TEMP_COMBO_CYLINDER_2
                    If frmGlobal.engineData.uavCylinderTemp2Channel <> myValue Then
                        frmGlobal.engineData.uavCylinderTemp2Channel = myValue
                        frmEthernet.WriteUav()
                    End If
                Case TEMP_COMBO_EXHAUST_1
                    If frmGlobal.engineData.uavExhaustTemp1Channel <> myValue Then
                        frmGlobal.engineData.uavExhaustTemp1Channel = myValue
                        frmEthernet.WriteUav()
                    End If
                Case TEMP_COMBO_EXHAUST_2
                    If frmGlobal.engineData.uavExhaustTemp2Channel <> myValue Then
                        frmGlobal.engineData.uavExhaustTemp2Channel = myValue
                        frmEthernet.WriteUav()
                    End If
            End Select
        End If
    End Sub
    ''' <summary>
    ''' Checked stores 1 and unchecked stores 0; the write happens only on a change.
    ''' </summary>
    Private Sub EnableCheckBoxCheckChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim myValue As Byte
        If Not setupFlag Then
            If enableCheckBox.Checked Then
                myValue = 1
            Else
                myValue = 0
            End If
            If myValue <> frmGlobal.engineData.uavEnable Then
                frmGlobal.engineData.uavEnable = myValue
                frmEthernet.WriteUav()
            End If
        End If
    End Sub
    ''' <summary>
    ''' A bus speed change is sent with WriteSetupBlock instead of WriteUav.
    ''' </summary>
    Private Sub rateComboSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not setupFlag Then
            If frmGlobal.engineData.canBusRate <> rateCombo.SelectedIndex Then
                frmGlobal.engineData.canBusRate = CType(rateCombo.SelectedIndex, Byte)
                frmEthernet.WriteSetupBlock()
            End If
        End If
    End Sub
End Class
