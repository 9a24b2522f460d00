''' <summary>
''' Edits and displays the anti-lag settings held in the shared engineData structure, and shows live
''' state from realTimeData. On Load, setupForm builds every control in code; SetupWindow restores
''' the saved window, fills values through setupFrame and loadData, and moveForm lays the controls
''' out from their measured sizes. Each edit handler converts the shown value to ECU units, stores
''' it in engineData only when it differs, and calls writeLaunchControl; most then call loadData so
''' the controls show the stored, converted value. setupFlag is held True while values are loaded,
''' so the change handlers do not write back what they are being given. Three one-row grids hold the
''' fuel, ignition and load tables, and gridWithFocus plus the selected* bounds tie grid selection
''' to editing, smoothing and auto fill.
''' </summary>
Public Class frmAntiLagControl

  ''' <summary>
  ''' Index into frmGlobal.saveWindow for this form's saved position and state; frmActivated writes
  ''' the same number (86) to frmGlobal.windowWithFocus.
  ''' </summary>
  Private windowNumber As Integer
  ''' <summary>
  ''' Starts True, so Resize and change events raised while controls are created or filled do
  ''' nothing; the handlers act only when it is False.
  ''' </summary>
  Private setupFlag As Boolean = True
  Private axisForeColor As Color
  Private axisBackColor As Color
  Private gridForeColor As Color
  Private gridBackColor As Color

  ''' <summary>
  ''' Index of the table grid that last got focus, one of the GRID_ values; GRID_NONE means none
  ''' yet, and Smooth checks it before indexing myGrid.
  ''' </summary>
  Private gridWithFocus As Byte

  ''' <summary>
  ''' Indexes into myGrid and frame; each grid's Tag holds the same number so the shared handlers
  ''' can find their grid.
  ''' </summary>
  Private Const GRID_NONE As Integer = 255
  Private Const GRID_FUEL_AL As Integer = 0
  Private Const GRID_IGN_AL As Integer = 1
  Private Const GRID_LOAD_AL As Integer = 2

  ''' <summary>
  ''' Row indexes of the status grid. updateDisplay fills column 1 of the state row, sets every row
  ''' to "--" when anti-lag is disabled, and blanks every row when offline.
  ''' </summary>
  Private Const DATA_ROW_STATE As Integer = 0
  Private Const DATA_ROW_FUEL_AL As Integer = 1
  Private Const DATA_ROW_IGNITION_AL As Integer = 2
  Private Const DATA_ROW_LOAD As Integer = 3
  Private Const DATA_ROW_TEMP As Integer = 4

  ''' <summary>
  ''' Two-column, five-row status grid: column 0 holds the labels set in setupFrame and column 1 the
  ''' live values.
  ''' </summary>
  Private dataGrid As simpleGrid

  Private myEnable As CheckBox
  ''' <summary>
  ''' Three one-row, eight-column table grids (fuel, ignition, load), each inside the frame box with
  ''' the same index.
  ''' </summary>
  Private myGrid(2) As simpleGrid
  Private frame(2) As MyFrameBox
  Private myFrame As MyFrameBox
  ''' <summary>
  ''' In each channel array, index 0 is the arm channel and index 1 the start channel; the controls'
  ''' Tags carry that index to the shared handlers.
  ''' </summary>
  Private channelLabel(1) As Label
  Private channelCombo(1) As MyComboBox
  Private channelCheck(1) As CheckBox
  Private channelValueText(1) As MyTextBox
  Private channelValueLabel(1) As Label

  ''' <summary>
  ''' Bounding box of the selected cells, set by FindMaxMinSelectedRegion and read by myGridEndEdit
  ''' and Smooth.
  ''' </summary>
  Private selectedRowMax As Integer
  Private selectedRowMin As Integer
  Private selectedColMax As Integer
  Private selectedColMin As Integer

  Private afFrame As MyFrameBox
  ''' <summary>
  ''' afText(0) holds the maximum and afText(1) the minimum; afButton(0) fills the load axis between
  ''' them.
  ''' </summary>
  Private afButton(1) As Button
  Private afLabel(1) As Label
  Private afText(1) As MyTextBox

  Private infoText As TextBox
  Private alFrame As MyFrameBox
  Private alTypeLabel As Label
  Private alTypeCombo As MyComboBox
  Private alDeadBandLabel As Label
  Private alDeadBandText As MyTextBox

  Private alRpmLabel As Label
  Private alRpmText As MyTextBox


  Private tempFrame As MyFrameBox
  Private tempCombo As MyComboBox
  Private tempValue As MyTextBox
  Private tempLabel As Label


  ''' <summary>
  ''' Only sets fields and appearance; the controls themselves are created later, in setupForm
  ''' during Load.
  ''' </summary>
  Public Sub New()
    ' This call is required by the Windows Form Designer.
    InitializeComponent()

    ' Add any initialization after the InitializeComponent() call.
    Me.Text = "Anti-Lag Control"
    windowNumber = 86
    Me.DoubleBuffered = True
    gridWithFocus = GRID_NONE
    Me.axisBackColor = Color.SkyBlue
    Me.axisForeColor = Color.Black
    Me.gridBackColor = Color.Aquamarine
    Me.gridForeColor = Color.Black
  End Sub

  ''' <summary>
  ''' Records this window as focused and clears the selection in every grid except the remembered
  ''' one.
  ''' </summary>
  Private Sub frmActivated(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Activated
    frmGlobal.windowWithFocus = 86
    updateSelectedGrid(Me.gridWithFocus)
  End Sub

  Private Sub frmDeactivate(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Deactivate
    frmGlobal.windowWithFocus = 0
  End Sub

  ''' <summary>
  ''' Only a close by the user marks the window as not open, so windows closed by the application
  ''' are reopened next time; the window state is saved on every close.
  ''' </summary>
  Private Sub frmFormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
    If e.CloseReason = CloseReason.UserClosing Then
      frmGlobal.saveWindow(windowNumber).open = False
    End If
    frmGlobal.saveWindow(windowNumber).windowState = Me.WindowState

    ' When overrideDisposeFlag is set, the close is cancelled and the form is hidden, which keeps
    ' this instance and its controls for reuse.
    If frmGlobal.overrideDisposeFlag Then
      e.Cancel = True
      Me.Visible = False
    End If
  End Sub

  Public Sub SetupWindow()
    frmGlobal.saveWindow(windowNumber).open = True
    ' Saved position and the fixed 910 by 370 client size are applied only in the normal state.
    If Me.WindowState = FormWindowState.Normal Then
      Me.Top = frmGlobal.saveWindow(windowNumber).top
      Me.Left = frmGlobal.saveWindow(windowNumber).left
      Me.ClientSize = New Size(910, 370)
    End If
    Me.WindowState = frmGlobal.saveWindow(windowNumber).windowState
    ' Showing the form the first time raises Load, and setupForm there creates the controls that
    ' setupFrame and moveForm use next.
    Me.Visible = True
    ' setupFlag stays True while loadData sets checkboxes and combos, so their handlers do not
    ' write the values back.
    setupFlag = True
    setupFrame()
    setupFlag = False
    ' Layout runs only after setupFlag is cleared, because moveForm does nothing while it is True.
    moveForm()
    clearAllGrids()
  End Sub

  Public Sub SaveFormPosition()
    ' Only the normal state is saved, so minimized or maximized bounds never overwrite the
    ' restored ones.
    If Me.WindowState = FormWindowState.Normal Then
      frmGlobal.saveWindow(windowNumber).top = Me.Top
      frmGlobal.saveWindow(windowNumber).left = Me.Left
      frmGlobal.saveWindow(windowNumber).width = Me.Width
      frmGlobal.saveWindow(windowNumber).height = Me.Height
    End If
  End Sub

  Private Sub frmAntiLagControl_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
    ' Events raised while the controls are built are ignored because setupFlag is True.
    setupFlag = True
    setupForm()
    setupFlag = False
  End Sub

  ''' <summary>
  ''' Refreshes the status grid and the red warning box from realTimeData; while offline it blanks
  ''' column 1.
  ''' </summary>
  Public Sub updateDisplay()
    Dim i As Integer

    If ecuOnline Then

      If engineData.alEnable = 0 Then
        For i = 0 To dataGrid.RowCount - 1
          dataGrid(1, i).Value = "--"
        Next
        dataGrid(1, 0).Value = "Disabled"
      Else
        ' Running wins over the other bits; armed together with the start bit shows "Done", armed
        ' alone "Armed", and neither "Not Armed". Example: running and armed both set shows
        ' "Running".
        If (realTimeData.alState And frmGlobal.AL_STATE_RUNNING) Then
          dataGrid(1, 0).Value = "Running"
        ElseIf ((realTimeData.alState) And frmGlobal.AL_STATE_ARMED) Then
          If (realTimeData.alState And frmGlobal.AL_STATE_START) Then
            dataGrid(1, 0).Value = "Done"
          Else
            dataGrid(1, 0).Value = "Armed"
          End If
        Else
          dataGrid(1, 0).Value = "Not Armed"
        End If
      End If

      'info
      If (realTimeData.fuelDisable And 32) Or (realTimeData.ignitionDisable And 32) Then
        ' Reached when bit 32 is set in either disable mask; the text is rebuilt on each call with
        ' one line for each mask that has the bit, and the box is hidden when neither has it.
        infoText.Text = "Launch Control Active:" & vbCrLf
        If (realTimeData.fuelDisable And 32) Then
          infoText.AppendText("Cut Fuel" & vbCrLf)
        End If
        If (realTimeData.ignitionDisable And 32) Then
          infoText.AppendText("Cut Ignition" & vbCrLf)
        End If
        infoText.Visible = True
      Else
        infoText.Visible = False
      End If
    Else
      For i = 0 To dataGrid.RowCount - 1
        dataGrid(1, i).Value = ""
      Next
    End If

  End Sub

  ''' <summary>
  ''' Converts a threshold entered in display units to the ECU's Short value for the channel. Analog
  ''' 1 to 7 use a 5 V scale and analog 8 a 22 V scale; digital inputs and unknown channels give 0,
  ''' and RPM is rounded to a whole number (2500.6 gives 2501). The value boxes are limited to
  ''' ±30000, inside the Short range.
  ''' </summary>
  Private Function lcToEcuUnits(ByVal channelType As Byte, ByVal channelValue As Single) As Short
    Dim tempX As Short

    Select Case channelType
      Case LC_CHANNEL_ANALOG_1 To LC_CHANNEL_ANALOG_7
        tempX = VoltsToEcuUnits(channelValue, 5.0!)
      Case LC_CHANNEL_ANALOG_8
        tempX = VoltsToEcuUnits(channelValue, 22.0!)
      Case LC_CHANNEL_DIGITAL_INPUT_1 To LC_CHANNEL_DIGITAL_INPUT_7
        tempX = 0
      Case LC_CHANNEL_TPS
        tempX = PercentToEcuUnits(channelValue)
      Case LC_CHANNEL_MAP
        tempX = PressureToEcuUnits(channelValue)
      Case LC_CHANNEL_MAF
        tempX = GramsPerRevToEcuUnits(channelValue)
      Case LC_CHANNEL_RPM
        tempX = CShort(channelValue)
      Case Else
        tempX = 0
    End Select

    Return tempX
  End Function

  ''' <summary>
  ''' Inverse of lcToEcuUnits: returns the display value and sets the format string and unit text
  ''' for the value box. myUnit is always reset, but for RPM myFormat is left as the caller passed
  ''' it. RPM is clamped to 0..30000, so -5 shows as 0.
  ''' </summary>
  Private Function ecuUnitsToLc(ByVal channelType As Byte, ByVal channelValue As Short, ByRef myFormat As String, ByRef myUnit As String) As Single
    Dim tempX As Single
    myUnit = ""
    Select Case channelType
      Case LC_CHANNEL_ANALOG_1 To LC_CHANNEL_ANALOG_8
        myFormat = "F2"
        myUnit = "(V)"
        tempX = EcuUnitsToVolts(channelValue)
      Case LC_CHANNEL_DIGITAL_INPUT_1 To LC_CHANNEL_DIGITAL_INPUT_7
        myFormat = "F0"
        tempX = 0
      Case LC_CHANNEL_TPS
        tempX = EcuUnitsToPercent(channelValue)
        myFormat = "F1"
        myUnit = "(%)"
      Case LC_CHANNEL_MAP
        tempX = EcuUnitsToPressure(channelValue)
        myFormat = realTimeData.map.format
        myUnit = realTimeData.map.unit
      Case LC_CHANNEL_MAF
        tempX = EcuUnitsToGramsPerRev(channelValue)
        myFormat = "F1"
        myUnit = "(g/rev)"
      Case LC_CHANNEL_RPM
        If channelValue < 0 Then channelValue = 0
        If channelValue > 30000 Then channelValue = 30000
        tempX = channelValue
      Case Else
        tempX = 0
        myFormat = "F0"
    End Select

    Return tempX
  End Function

  ''' <summary>
  ''' A threshold box and its label are shown only when the channel index is above
  ''' LC_CHANNEL_DIGITAL_INPUT_7; digital inputs give no threshold in ecuUnitsToLc.
  ''' </summary>
  Private Sub updateEnable()
    Dim enableFlag As Boolean

    If engineData.alStartChannel > LC_CHANNEL_DIGITAL_INPUT_7 Then
      enableFlag = True
    Else
      enableFlag = False
    End If

    channelValueText(1).Visible = enableFlag
    channelValueLabel(1).Visible = enableFlag

    If engineData.alArmChannel > LC_CHANNEL_DIGITAL_INPUT_7 Then
      enableFlag = True
    Else
      enableFlag = False
    End If

    channelValueText(0).Visible = enableFlag
    channelValueLabel(0).Visible = enableFlag

  End Sub

  ''' <summary>
  ''' Positions controls from one another's sizes, so the order matters: frames are sized from their
  ''' grids before alFrame is sized from frame(0), and tempFrame is placed before myFrame and
  ''' afFrame are laid out leftward from it.
  ''' </summary>
  Private Sub moveForm()
    Dim i As Integer
    If setupFlag = False Then
      afFrame.Width = 120

      For i = 0 To UBound(frame)
        ' Example: a grid 404 pixels wide gets a frame 424 wide, and the frame is 35 pixels taller
        ' than its grid to leave room for the caption.
        frame(i).Size = New Point(myGrid(i).Width + 20, myGrid(i).Height + 35)
      Next

      myEnable.Location = New Point(10, 10)
      dataGrid.Location = New Point(10, myEnable.Bottom + 7)

      alFrame.Location = New Point(dataGrid.Right + 10, 10)
      ' Width is one table frame plus the column for the type combo; height fits three stacked
      ' frames plus 50 for caption and margins.
      alFrame.Size = New Point(frame(0).Width + 20 + alTypeCombo.Width + 10, frame(0).Height * 3 + 50)

      frame(0).Location = New Point(10, 20)
      frame(1).Location = New Point(10, frame(0).Bottom + 10)
      frame(2).Location = New Point(10, frame(1).Bottom + 10)

      channelLabel(0).Location = New Point(10, 20)
      channelCombo(0).Location = New Point(channelLabel(0).Left, channelLabel(0).Bottom + 10)
      channelCheck(0).Location = New Point(channelCombo(0).Right - 50, 19)
      channelValueLabel(0).Location = New Point(channelCombo(0).Left, channelCombo(0).Bottom + 10)
      ' The arm value box is right-aligned with the arm combo, above which the Invert box also
      ' sits.
      channelValueText(0).Location = New Point(channelCombo(0).Right - channelValueText(0).Width, channelValueLabel(0).Top - LabelToTextBoxOffset)

      channelLabel(1).Location = New Point(channelValueText(0).Right + 30, 20)
      channelCombo(1).Location = New Point(channelLabel(1).Left, channelLabel(1).Bottom + 10)
      channelCheck(1).Location = New Point(channelCombo(1).Right - 50, 19)
      channelValueLabel(1).Location = New Point(channelCombo(1).Left, channelCombo(1).Bottom + 10)
      channelValueText(1).Location = New Point(channelValueLabel(1).Right - channelValueText(1).Width, channelValueLabel(1).Top - LabelToTextBoxOffset)

      ' The bottom row takes its height from the auto-fill frame's content, so the three frames
      ' line up.
      tempFrame.Height = afButton(0).Bottom + 10
      afFrame.Height = afButton(0).Bottom + 10
      myFrame.Width = 320
      myFrame.Height = afFrame.Height

      ' Bottom row, right-aligned under alFrame: the temperature frame at the right edge, then
      ' Start/Arm, then Auto Fill, each 10 pixels apart.
      tempFrame.Location = New Point(alFrame.Right - tempFrame.Width, alFrame.Bottom + 10)
      myFrame.Location = New Point(tempFrame.Left - myFrame.Width - 10, alFrame.Bottom + 10)
      afFrame.Location = New Point(myFrame.Left - afFrame.Width - 10, alFrame.Bottom + 10)

      infoText.Location = New Point(channelCombo(1).Right + 40, 10)
      ' Fills the rest of myFrame to the right of the start channel controls.
      infoText.Size = New Point(myFrame.Width - infoText.Left - 10, myFrame.Height - 20)

      alTypeLabel.Location = New Point(frame(0).Right + 10, 30)
      alTypeCombo.Location = New Point(alTypeLabel.Left, alTypeLabel.Bottom + 10)
      alRpmLabel.Location = New Point(alTypeLabel.Left, alTypeCombo.Bottom + 10)
      alRpmText.Location = New Point(alTypeLabel.Left, alRpmLabel.Bottom + 10)
      alDeadBandLabel.Location = New Point(alRpmLabel.Left, alRpmText.Bottom + 10)
      alDeadBandText.Location = New Point(alRpmLabel.Left, alDeadBandLabel.Bottom + 10)

      tempCombo.Location = New Point(10, 20)
      tempLabel.Location = New Point(10, tempCombo.Bottom + 10)
      tempValue.Location = New Point(10, tempLabel.Bottom + 10)
    End If
  End Sub

  ''' <summary>
  ''' Labels the status grid and loads all values; SetupWindow calls it with setupFlag True.
  ''' </summary>
  Private Sub setupFrame()
    Dim i As Integer

    dataGrid(0, DATA_ROW_STATE).Value = "State"
    dataGrid(0, DATA_ROW_FUEL_AL).Value = "Fuel Comp"
    dataGrid(0, DATA_ROW_IGNITION_AL).Value = "Ignition Comp"
    dataGrid(0, DATA_ROW_LOAD).Value = "Load"
    dataGrid(0, DATA_ROW_TEMP).Value = "Temp"
    loadData()
  End Sub

  ''' <summary>
  ''' Copies every engineData setting into the controls, converting ECU units to display units, and
  ''' is called after most edits so the controls show the stored values. SelectedIndex and Checked
  ''' raise their change events only when the value changes, and because the values come from
  ''' engineData, the handlers find nothing new to write.
  ''' </summary>
  Private Sub loadData()
    Dim myFormat As String
    Dim myUnit As String
    Dim tempF As Single
    Dim i As Integer
    Dim j As Integer

    If engineData.alEnable > 0 Then
      myEnable.Checked = True
    Else
      myEnable.Checked = False
    End If

    If engineData.alArmInvertFlag > 0 Then
      channelCheck(0).Checked = True
    Else
      channelCheck(0).Checked = False
    End If
    If engineData.alStartInvertFlag > 0 Then
      channelCheck(1).Checked = True
    Else
      channelCheck(1).Checked = False
    End If
    ' The combo index is the channel code itself, so the item order in lcChannelArray must match
    ' the channel codes.
    channelCombo(0).SelectedIndex = CInt(engineData.alArmChannel)
    channelCombo(1).SelectedIndex = CInt(engineData.alStartChannel)

    alDeadBandText.Text = engineData.alRevLimitRpmDeadBand.ToString("F0")
    alTypeCombo.SelectedIndex = CInt(engineData.alType)
    alRpmText.Text = engineData.alRevLimitRpm.ToString("F0")

    ' One column per table entry, bounded by the fuel array. The load row is shown in the unit of
    ' engineData.loadType, and a load type outside the three cases leaves that cell as it was.
    For j = 0 To UBound(engineData.alFuelCompArray)
      myGrid(0).Item(j, 0).Value = EcuUnitsToPercent(engineData.alFuelCompArray(j)).ToString("F1")
      myGrid(1).Item(j, 0).Value = EcuUnitsToAngle(engineData.alIgnitionCompArray(j)).ToString("F1")
      Select Case engineData.loadType
        Case frmGlobal.LOAD_TYPE_TPS
          myGrid(2).Item(j, 0).Value = EcuUnitsToPercent(engineData.alLoadArray(j)).ToString("F1")
        Case frmGlobal.LOAD_TYPE_MAP
          myGrid(2).Item(j, 0).Value = EcuUnitsToPressure(engineData.alLoadArray(j)).ToString("F1")
        Case frmGlobal.LOAD_TYPE_MAF
          myGrid(2).Item(j, 0).Value = EcuUnitsToGramsPerRev(engineData.alLoadArray(j)).ToString("F1")
      End Select
    Next

    ' Reset before the first conversion, since ecuUnitsToLc leaves the format as passed in for
    ' RPM.
    myFormat = ""
    myUnit = ""
    tempF = ecuUnitsToLc(engineData.alArmChannel, engineData.alArmValue, myFormat, myUnit)
    channelValueText(0).Text = tempF.ToString(myFormat)
    channelValueLabel(0).Text = "Value " & myUnit

    tempF = ecuUnitsToLc(engineData.alStartChannel, engineData.alStartValue, myFormat, myUnit)
    channelValueText(1).Text = tempF.ToString(myFormat)
    channelValueLabel(1).Text = "Value " & myUnit

    tempCombo.SelectedIndex = engineData.alTempType
    tempLabel.Text = "Temperature (" & realTimeData.air.unit & ")"
    tempValue.Text = EcuUnitsToTemperature(engineData.alTempLimit).ToString("F1")

    ' Runs after the combos are set, so the threshold boxes match the selected channels.
    updateEnable()
  End Sub


  Private Sub clearAllGrids()
  End Sub

  ''' <summary>
  ''' Creates every control and wires its handler; only the auto-fill controls are positioned here,
  ''' and moveForm places the rest.
  ''' </summary>
  Private Sub setupForm()
    Dim i As Integer
    Dim j As Integer

    myEnable = New CheckBox
    Me.Controls.Add(myEnable)
    With myEnable
      .Text = "Enable"
      AddHandler .CheckedChanged, AddressOf myEnableCheckChanged
    End With

    dataGrid = New simpleGrid
    Me.Controls.Add(dataGrid)
    With dataGrid
      .RowCount = 5
      .ColumnCount = 2
      .RowHeadersVisible = False
      .ColumnHeadersVisible = False
      .Visible = True
      .ScrollBars = ScrollBars.None
      ' Disabled so the status grid cannot be edited or focused; the selection colours below equal
      ' the normal ones, so any selection stays invisible.
      .Enabled = False
    End With

    ' Example: five rows of 24 plus 4 for the border give 124 pixels; the width adds one pixel per
    ' column, 201 + 76 = 277.
    Dim gridHeight As Integer
    For i = 0 To dataGrid.RowCount - 1
      dataGrid.Rows(i).Height = 24
      gridHeight += dataGrid.Rows(i).Height
    Next
    gridHeight += 4

    dataGrid.Columns(0).Width = 200
    dataGrid.Columns(1).Width = 75

    Dim gridWidth As Integer = 0
    For i = 0 To dataGrid.ColumnCount - 1
      gridWidth += dataGrid.Columns(i).Width + 1
    Next

    dataGrid.ClearSelection()

    dataGrid.Size = New Point(gridWidth, gridHeight)

    For i = 0 To dataGrid.ColumnCount - 1
      For j = 0 To dataGrid.RowCount - 1
        dataGrid.Item(i, j).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
        dataGrid.Item(i, j).Style.Format = "F0"
        dataGrid.Item(i, j).Style.BackColor = Color.Blue
        dataGrid.Item(i, j).Style.ForeColor = Color.White
        dataGrid.Item(i, j).Style.Font = New Font("Arial", fontSize10, FontStyle.Regular)
        dataGrid.Item(i, j).Style.SelectionBackColor = dataGrid.Item(i, j).Style.BackColor
        dataGrid.Item(i, j).Style.SelectionForeColor = dataGrid.Item(i, j).Style.ForeColor
      Next
    Next

    alFrame = New MyFrameBox
    Me.Controls.Add(alFrame)
    alFrame.Text = "Anti_Lag Control"

    ' Each table grid sits in its own frame inside alFrame; BeginEdit, EndEdit and GotFocus are
    ' shared and tell the grids apart by Tag.
    For i = 0 To UBound(frame)
      frame(i) = New MyFrameBox
      alFrame.Controls.Add(frame(i))
      myGrid(i) = New simpleGrid
      frame(i).Controls.Add(myGrid(i))
      With myGrid(i)
        .Tag = i
        .Location = New Point(10, 20)
        .RowCount = 1
        .ColumnCount = 8
        AddHandler .GotFocus, AddressOf myGridGotFocus
        AddHandler .CellBeginEdit, AddressOf myGridBeginEdit
        AddHandler .CellEndEdit, AddressOf myGridEndEdit
      End With
    Next

    ' Captions indexed by the GRID_ constants: 0 fuel, 1 ignition, 2 load.
    frame(GRID_IGN_AL).Text = "Ignition Comp"
    frame(GRID_FUEL_AL).Text = "Fuel Comp"
    frame(GRID_LOAD_AL).Text = "Load"


    myFrame = New MyFrameBox
    Me.Controls.Add(myFrame)
    myFrame.Text = "Start/Arm"
    For i = 0 To 1
      channelLabel(i) = New Label
      myFrame.Controls.Add(channelLabel(i))
      With channelLabel(i)
        .AutoSize = True
        .Font = New Font("Arial", fontSize8, FontStyle.Regular)
      End With

      channelCheck(i) = New CheckBox
      myFrame.Controls.Add(channelCheck(i))
      With channelCheck(i)
        .AutoSize = True
        .Font = New Font("Arial", fontSize8, FontStyle.Regular)
        .Text = "Invert"
        .Tag = i
        AddHandler .CheckedChanged, AddressOf channelCheckCheckedChanged
      End With

      channelCombo(i) = New MyComboBox
      myFrame.Controls.Add(channelCombo(i))
      With channelCombo(i)
        .Font = New Font("Arial", fontSize8, FontStyle.Regular)
        .Width = 130
        .MyFormatFlag = TextFormatFlags.HorizontalCenter
        .Items.Clear()
        ' Items are added in lcChannelArray order, so SelectedIndex equals the channel code stored
        ' in engineData.
        For j = 0 To UBound(lcChannelArray)
          .Items.Add(lcChannelArray(j))
        Next
        .Tag = i
        AddHandler .SelectedIndexChanged, AddressOf channelComboSelectedIndexChanged
      End With

      channelValueText(i) = New MyTextBox
      myFrame.Controls.Add(channelValueText(i))
      With channelValueText(i)
        .Font = New Font("Arial", fontSize8, FontStyle.Regular)
        .Width = 60
        .TextAlign = HorizontalAlignment.Center
        .Tag = i
        ' ±30000 keeps entered thresholds inside the Short range used by lcToEcuUnits.
        .myMinValue = -30000
        .myMaxValue = 30000
        AddHandler .LostFocus, AddressOf channelValueTextLostFocus
      End With

      channelValueLabel(i) = New Label
      myFrame.Controls.Add(channelValueLabel(i))
      With channelValueLabel(i)
        .AutoSize = True
        .Font = New Font("Arial", fontSize8, FontStyle.Regular)
      End With

    Next
    channelLabel(0).Text = "Arm Channel"
    channelLabel(1).Text = "Start Channel"

    infoText = New TextBox
    infoText.Visible = False
    myFrame.Controls.Add(infoText)
    With infoText
      .Font = New Font("Arial", fontSize10, FontStyle.Regular)
      .Text = ""
      .BackColor = Color.Red
      .ForeColor = Color.White
      .Multiline = True
    End With

    alTypeLabel = New Label
    alFrame.Controls.Add(alTypeLabel)
    With alTypeLabel
      .AutoSize = True
      .Font = New Font("Arial", fontSize8, FontStyle.Regular)
      .Text = "Rev Limit Type"
    End With

    alTypeCombo = New MyComboBox
    alFrame.Controls.Add(alTypeCombo)
    With alTypeCombo
      .Font = New Font("Arial", fontSize8, FontStyle.Regular)
      .Width = 150
      .MyFormatFlag = TextFormatFlags.HorizontalCenter
      .Items.Clear()
      For i = 0 To UBound(lcTypeArray)
        .Items.Add(lcTypeArray(i))
      Next
      AddHandler .SelectedIndexChanged, AddressOf typeComboSelectedIndexChanged
    End With

    alDeadBandLabel = New Label
    alFrame.Controls.Add(alDeadBandLabel)
    With alDeadBandLabel
      .AutoSize = True
      .Font = New Font("Arial", fontSize8, FontStyle.Regular)
      .Text = "Rev Limit Deadband (RPM)"
    End With

    alDeadBandText = New MyTextBox
    alFrame.Controls.Add(alDeadBandText)
    With alDeadBandText
      .Width = 150
      .myMinValue = 0
      .myMaxValue = 1000
      .myFormat = "F0"
      ' Initial value from engineData; loadData sets Text again when the window is set up.
      .myValue = engineData.alRevLimitRpmDeadBand
      .Text = .myValue.ToString(.myFormat)
      .TextAlign = HorizontalAlignment.Center
      AddHandler .LostFocus, AddressOf deadBandtextLostFocus
    End With

    alRpmLabel = New Label
    alFrame.Controls.Add(alRpmLabel)
    With alRpmLabel
      .AutoSize = True
      .Font = New Font("Arial", fontSize8, FontStyle.Regular)
      .Text = "Rev Limit"
    End With

    alRpmText = New MyTextBox
    alFrame.Controls.Add(alRpmText)
    With alRpmText
      .Width = 150
      .myMinValue = 0
      .myMaxValue = 30000
      .myFormat = "F0"
      .myValue = engineData.alRevLimitRpm
      .Text = .myValue.ToString(.myFormat)
      .TextAlign = HorizontalAlignment.Center
      AddHandler .LostFocus, AddressOf rpmTextLostFocus
    End With


    tempFrame = New MyFrameBox
    Me.Controls.Add(tempFrame)
    With tempFrame
      .Text = "Disable Temperature"
      .Width = 200
    End With

    tempCombo = New MyComboBox
    tempFrame.Controls.Add(tempCombo)
    With tempCombo
      .Width = tempFrame.Width - 20
      .Items.Clear()
      For i = 0 To UBound(alTempTypeArray)
        .Items.Add(alTempTypeArray(i))
      Next
      .MyFormatFlag = TextFormatFlags.HorizontalCenter
      AddHandler .SelectedIndexChanged, AddressOf tempComboSelectedIndexChanged
    End With

    tempValue = New MyTextBox
    tempFrame.Controls.Add(tempValue)
    With tempValue
      .Width = 10
      .myMinValue = 0
      .myMaxValue = 3000
      .myFormat = "F1"
      ' The limit is shown in display units converted from ECU units; the box accepts 0 to 3000.
      .myValue = EcuUnitsToTemperature(engineData.alTempLimit)
      .Text = .myValue.ToString(.myFormat)
      .TextAlign = HorizontalAlignment.Center
      .Width = 100
      AddHandler .LostFocus, AddressOf tempValueLostFocus
    End With

    tempLabel = New Label
    tempFrame.Controls.Add(tempLabel)
    With tempLabel
      .AutoSize = True
      .Font = New Font("Arial", fontSize8, FontStyle.Regular)
    End With

    ' setupEnable sizes the table grids, which moveForm later needs to size their frames.
    setupEnable()
    setupAutoFill()
  End Sub

  ''' <summary>
  ''' Colours and sizes the three table grids. When anti-lag is enabled, the load grid gets the axis
  ''' colours and the two comp grids get the grid colours; when disabled, all three are black on
  ''' DISABLE_COLOR. It runs at setup and on every change of the enable box.
  ''' </summary>
  Private Sub setupEnable()
    Dim cellBackColor As Color
    Dim cellForeColor As Color

    For i As Integer = 0 To UBound(myGrid)
      If engineData.alEnable > 0 Then
        If i = 2 Then
          cellForeColor = Me.axisForeColor
          cellBackColor = Me.axisBackColor
        Else
          cellForeColor = Me.gridForeColor
          cellBackColor = Me.gridBackColor
        End If
      Else
        cellForeColor = Color.Black
        cellBackColor = DISABLE_COLOR
      End If
      With myGrid(i)
        .ScrollBars = ScrollBars.None
        .Visible = True
        For j As Integer = 0 To .ColumnCount - 1
          .Columns(j).Width = 50
          For k As Integer = 0 To .RowCount - 1
            .Item(j, k).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            .Item(j, k).Style.Format = "F1"
            .Item(j, k).Style.BackColor = cellBackColor
            .Item(j, k).Style.ForeColor = cellForeColor
            .Item(j, k).Style.Font = New Font("Arial", fontSize8, FontStyle.Regular)
          Next
        Next
        ' Example: eight columns of 50 give 8 × 50 + 4 = 404 pixels wide; one row gives the row
        ' height plus 5.
        .Height = (.Rows(0).Height + 1) * (.RowCount) + 4
        .Width = .Columns(0).Width * .ColumnCount + 4
      End With
    Next
  End Sub

  ''' <summary>
  ''' Resize also fires while the window is created and resized in SetupWindow; setupFlag keeps
  ''' moveForm from touching controls before they exist.
  ''' </summary>
  Private Sub frmAntiLagControl_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Resize
    If setupFlag = False Then
      moveForm()
    End If
  End Sub

  ''' <summary>
  ''' Saves only when the user finishes moving or sizing, not on every Resize.
  ''' </summary>
  Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As EventArgs) Handles Me.ResizeEnd
    SaveFormPosition()
  End Sub


  ''' <summary>
  ''' Clears every grid except gridNumber, so only one grid shows a selection; GRID_NONE clears all
  ''' three.
  ''' </summary>
  Private Sub updateSelectedGrid(ByVal gridNumber As Byte)
    Dim i As Integer

    For i = 0 To UBound(myGrid)
      If Not (gridNumber = i) Then
        myGrid(i).ClearSelection()
      End If
    Next
  End Sub

  ''' <summary>
  ''' The grid's Tag gives its index, which becomes gridWithFocus for Smooth.
  ''' </summary>
  Private Sub myGridGotFocus(ByVal sender As Object, ByVal e As EventArgs)
    Dim gridNumber As Object = CType(sender, simpleGrid).Tag
    Me.updateSelectedGrid(CByte(gridNumber))
    Me.gridWithFocus = CByte(gridNumber)
  End Sub


  ''' <summary>
  ''' Scans the selected cells for their bounding box; with no selection the previous bounds are
  ''' kept. Example: selecting columns 2, 5 and 3 of row 0 gives colMin 2, colMax 5, and rowMin =
  ''' rowMax = 0. A selection with gaps is widened to its full box.
  ''' </summary>
  Private Sub FindMaxMinSelectedRegion(ByVal tmpGrid As simpleGrid)
    Dim tmpCount As Integer

    tmpCount = tmpGrid.GetCellCount(DataGridViewElementStates.Selected)

    ' The count is used as a condition: any nonzero count is True.
    If tmpCount Then

      selectedRowMax = tmpGrid.SelectedCells(0).RowIndex
      selectedRowMin = tmpGrid.SelectedCells(0).RowIndex
      selectedColMax = tmpGrid.SelectedCells(0).ColumnIndex
      selectedColMin = tmpGrid.SelectedCells(0).ColumnIndex

      If (tmpCount >= 2) Then

        For index As Integer = 1 To tmpCount - 1
          Dim i, j As Integer

          i = tmpGrid.SelectedCells(index).RowIndex
          j = tmpGrid.SelectedCells(index).ColumnIndex

          If selectedRowMax < i Then
            selectedRowMax = i
          End If
          If selectedRowMin > i Then
            selectedRowMin = i
          End If

          If selectedColMax < j Then
            selectedColMax = j
          End If
          If selectedColMin > j Then
            selectedColMin = j
          End If
        Next
      End If
    End If

  End Sub

  ''' <summary>
  ''' The cell turns white while it is edited, and the selection bounds are captured now so that
  ''' EndEdit applies the value to the whole selection.
  ''' </summary>
  Private Sub myGridBeginEdit(ByVal sender As Object, ByVal e As DataGridViewCellCancelEventArgs)
    Dim gridNumber As Integer = CInt(CType(sender, simpleGrid).Tag)

    myGrid(gridNumber).Item(e.ColumnIndex, e.RowIndex).Style.BackColor = Color.White
    Me.FindMaxMinSelectedRegion(myGrid(gridNumber))
  End Sub

  ''' <summary>
  ''' Restores the cell colours, parses the typed text, stores it in every cell of the captured
  ''' selection, then calls writeLaunchControl.
  ''' </summary>
  Private Sub myGridEndEdit(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
    Dim newValue As Single
    Dim gridNumber As Integer = CInt(CType(sender, simpleGrid).Tag)
    With myGrid(gridNumber)
      If gridNumber = 2 Then
        .Item(e.ColumnIndex, e.RowIndex).Style.BackColor = Me.axisBackColor
        .Item(e.ColumnIndex, e.RowIndex).Style.ForeColor = Me.axisForeColor
      Else
        .Item(e.ColumnIndex, e.RowIndex).Style.BackColor = Me.gridBackColor
        .Item(e.ColumnIndex, e.RowIndex).Style.ForeColor = Me.gridForeColor
      End If
    End With

    ' Text that is not a number changes nothing; the stored values are shown again.
    Try
      newValue = CSng(myGrid(gridNumber).Item(e.ColumnIndex, e.RowIndex).Value)
    Catch
      loadData()
      Exit Sub
    End Try

    ' Each cell in the captured box gets the same value with the increasing check on, so on the
    ' load grid each cell is checked against its neighbours as stored in engineData.
    For i As Integer = selectedRowMin To selectedRowMax
      For j As Integer = selectedColMin To selectedColMax
        Me.adjustArray(newValue, j, i, gridNumber, True)
      Next
    Next

    writeLaunchControl()
  End Sub

  ''' <summary>
  ''' Converts one display value to ECU units and stores it in the table chosen by index. For fuel
  ''' and ignition, the cell is rewritten from the stored value. For load, the value is checked
  ''' first when asked, and loadData then runs on every call, redrawing all the controls.
  ''' </summary>
  Private Sub adjustArray(ByVal newValue As Single, ByVal col As Integer, ByVal row As Integer, ByVal index As Integer, Optional ByVal checkForIncreasingFlag As Boolean = False)
    Dim checkFlag As Boolean
    Dim tempX As Short
    Select Case index
      Case 2
        ' The load row is entered in the unit of the engine's load type, as loadData shows it.
        Select Case engineData.loadType
          Case frmGlobal.LOAD_TYPE_TPS
            tempX = PercentToEcuUnits(newValue)
          Case frmGlobal.LOAD_TYPE_MAP
            tempX = PressureToEcuUnits(newValue)
          Case frmGlobal.LOAD_TYPE_MAF
            tempX = GramsPerRevToEcuUnits(newValue)
        End Select
        ' With the check on, a load value must lie strictly between its stored neighbours,
        ' compared in ECU units; column 0 only needs to be below column 1, and column 7 only above
        ' column 6. Example: stored 10, 20, 30, setting column 1 to 25 is accepted, while 35 is
        ' rejected.
        If checkForIncreasingFlag = True Then
          checkFlag = False
          Select Case col
            Case 0
              If tempX < engineData.alLoadArray(col + 1) Then
                checkFlag = True
              End If
            Case 7
              If tempX > engineData.alLoadArray(col - 1) Then
                checkFlag = True
              End If
            Case Else
              If tempX < engineData.alLoadArray(col + 1) And tempX > engineData.alLoadArray(col - 1) Then
                checkFlag = True
              End If
          End Select
        Else
          checkFlag = True
        End If

        If checkFlag = True Then
          engineData.alLoadArray(col) = tempX
          loadData()
        Else
          ' On rejection, engineData is unchanged and loadData puts the stored value back in the
          ' grid.
          frmMain.myMsgBox("Load axis must be increasing", myMsgBoxType.Ok)
          loadData()
        End If

      Case 0
        tempX = PercentToEcuUnits(newValue)
        engineData.alFuelCompArray(col) = tempX
        ' Shows the value after the round trip through ECU units, so the cell displays what was
        ' actually stored.
        myGrid(index).Item(col, row).Value = EcuUnitsToPercent(tempX).ToString("F1")

      Case 1
        tempX = AngleToEcuUnits(newValue)
        engineData.alIgnitionCompArray(col) = tempX
        myGrid(index).Item(col, row).Value = EcuUnitsToAngle(tempX).ToString("F1")

      Case Else
        MsgBox("unknown")
    End Select

  End Sub


  Private Sub menuSmooth_Click(ByVal sender As Object, ByVal e As EventArgs) Handles menuSmooth.Click
    Smooth()
  End Sub

  ''' <summary>
  ''' Fills a column linearly between its two end cells; a span of one row does nothing. The values
  ''' go to adjustArray without the increasing check.
  ''' </summary>
  Private Sub SmoothCol(ByVal col As Integer, ByVal rowMin As Integer, ByVal rowMax As Integer, ByVal myGrid As simpleGrid)
    Dim increment As Single
    Dim max As Single
    Dim min As Single
    Dim tmpValue As Single
    Dim tmpRow As Integer

    Dim tempDiff As Integer = rowMax - rowMin

    If Not tempDiff = 0 Then
      max = myGrid.Item(col, rowMax).Value
      min = myGrid.Item(col, rowMin).Value
      increment = (max - min) / tempDiff
      For tmpRow = rowMin To rowMax
        tmpValue = min + (increment * (tmpRow - rowMin))
        adjustArray(tmpValue, col, tmpRow, gridWithFocus)
      Next
    End If

  End Sub

  ''' <summary>
  ''' Fills a row linearly between its two end cells, read from the grid. Example: cells 2 and 5
  ''' holding 10 and 40 give an increment of 10 and the values 10, 20, 30, 40; the end cells are
  ''' rewritten with their own values. No increasing check is made.
  ''' </summary>
  Private Sub SmoothRow(ByVal row As Integer, ByVal colMin As Integer, ByVal colMax As Integer, ByVal myGrid As simpleGrid)
    Dim increment As Single
    Dim max As Single
    Dim min As Single
    Dim tmpValue As Single
    Dim tmpCol As Integer

    Dim tempDiff As Integer = colMax - colMin

    If Not tempDiff = 0 Then
      ' Both ends are read before the loop, so it does not matter that a load-grid adjustArray
      ' reloads the grid on each call.
      max = myGrid.Item(colMax, row).Value
      min = myGrid.Item(colMin, row).Value
      increment = (max - min) / tempDiff
      For tmpCol = colMin To colMax
        tmpValue = min + (increment * (tmpCol - colMin))
        adjustArray(tmpValue, tmpCol, row, gridWithFocus)
      Next
    End If
  End Sub

  ''' <summary>
  ''' Smooths row 0 of the focused grid across the selected columns, then writes the settings and
  ''' reloads the display.
  ''' </summary>
  Sub Smooth()
    Dim tmpFlag As Boolean = True
    ' gridWithFocus starts at GRID_NONE (255), so Smooth does nothing until a grid has had focus.
    If gridWithFocus > UBound(myGrid) Then Exit Sub 'no grid selected

    ' Bounds come from the current selection, not from the last edit.
    FindMaxMinSelectedRegion(myGrid(gridWithFocus))

    SmoothRow(0, selectedColMin, selectedColMax, myGrid(gridWithFocus))
    If tmpFlag Then
      writeLaunchControl()
      loadData()
    End If
  End Sub

  ''' <summary>
  ''' Builds the Auto Fill frame and places its controls; moveForm later sets the frame's width,
  ''' height and position. The second button is hidden, so only the Load button is used.
  ''' </summary>
  Private Sub setupAutoFill()
    afFrame = New MyFrameBox
    afFrame.Text = "Auto Fill"
    Me.Controls.Add(afFrame)

    For i As Integer = 0 To UBound(afButton)
      afButton(i) = New Button
      afFrame.Controls.Add(afButton(i))
      With afButton(i)
        .Font = New Font("Arial", fontSize8, FontStyle.Regular)
        AddHandler .Click, AddressOf afbuttonClick
        .Tag = i
        .Width = 100
      End With
    Next

    For i As Integer = 0 To 1
      afText(i) = New MyTextBox
      afFrame.Controls.Add(afText(i))
      afText(i).Font = New Font("Arial", fontSize8, FontStyle.Regular)
      afText(i).TextAlign = HorizontalAlignment.Center
      afText(i).myMaxValue = 1000
      afText(i).myMinValue = -1000

      afLabel(i) = New Label
      afFrame.Controls.Add(afLabel(i))
      afLabel(i).AutoSize = True
      afLabel(i).Font = New Font("Arial", fontSize8, FontStyle.Regular)
    Next

    afLabel(0).Text = "Max"
    afLabel(1).Text = "Min"

    afButton(0).Text = "Load"
    afButton(1).Visible = False

    afText(0).Width = 50
    afText(1).Width = 50
    afText(0).Text = "100.0"
    afText(1).Text = "0.0"

    afLabel(0).Location = New Point(10, 20)
    afLabel(1).Location = New Point(10, afLabel(0).Bottom + 10)
    afText(0).Location = New Point(50, 20 - LabelToTextBoxOffset)
    afText(1).Location = New Point(50, (afLabel(0).Bottom + 10) - LabelToTextBoxOffset)

    afButton(0).Location = New Point(10, afText(1).Bottom + 10)
    afButton(1).Location = New Point(afButton(0).Left, afButton(0).Bottom + 10)

  End Sub

  ''' <summary>
  ''' Spreads the load axis evenly over eight columns from min to max. Example: min 0 and max 100
  ''' give an increment of 100/7 ≈ 14.29, so the values are 0, 14.29, 28.57 … 100. The increasing
  ''' check is not used, since min &lt; max already makes the series increase.
  ''' </summary>
  Private Sub afbuttonClick(ByVal sender As Object, ByVal e As EventArgs)
    Dim index As Integer = CInt(CType(sender, Button).Tag)

    Dim min As Single = CSng(afText(1).SingleValue)
    Dim max As Single = CSng(afText(0).SingleValue)

    ' Equal or reversed limits are refused with a message and nothing is written.
    If min < max Then
      Dim maxCol As Integer = 7
      Dim increment As Single = (max - min) / maxCol
      Dim i As Integer
      Dim x As Single

      For i = 0 To 7
        x = min + (increment * i)
        adjustArray(x, i, 0, GRID_LOAD_AL)
      Next
      writeLaunchControl()
    Else
      frmMain.myMsgBox("min must be less than max", myMsgBoxType.Ok)
    End If
  End Sub

  ''' <summary>
  ''' Writes only when the state differs from engineData; setupEnable runs every time, so the grids
  ''' are recoloured even while loadData sets the box during setup.
  ''' </summary>
  Private Sub myEnableCheckChanged(ByVal sender As Object, ByVal e As EventArgs)
    Dim tempB As Byte

    If setupFlag = False Then
      If myEnable.Checked Then
        tempB = 1
      Else
        tempB = 0
      End If

      If Not tempB = engineData.alEnable Then
        engineData.alEnable = tempB
        writeLaunchControl()
      End If
    End If

    setupEnable()
  End Sub

  ''' <summary>
  ''' The combo index is stored directly as the rev-limit type.
  ''' </summary>
  Private Sub typeComboSelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
    Dim newTemp As Byte

    If setupFlag = False Then
      newTemp = CByte(alTypeCombo.SelectedIndex)
      If Not engineData.alType = newTemp Then
        engineData.alType = newTemp
        writeLaunchControl()
      End If
    End If
  End Sub

  Private Sub deadBandtextLostFocus(ByVal sender As Object, ByVal e As EventArgs)
    Dim tempF As Short
    Dim writeFlag As Boolean = False

    If setupFlag = False Then
      ' CShort rounds to the nearest whole number, for example 250.7 gives 251; the box limits the
      ' value to 0..1000, and loadData afterwards shows the stored value.
      tempF = CShort(alDeadBandText.SingleValue)
      If Not engineData.alRevLimitRpmDeadBand = tempF Then
        engineData.alRevLimitRpmDeadBand = tempF
        writeLaunchControl()
      End If
      loadData()
    End If
  End Sub

  Private Sub rpmTextLostFocus(ByVal sender As Object, ByVal e As EventArgs)
    Dim tempF As Short

    If setupFlag = False Then
      ' The box is limited to 0..30000, so CShort cannot overflow.
      tempF = CShort(alRpmText.SingleValue)
      ' Written only when the value changed; loadData then refreshes every control.
      If Not engineData.alRevLimitRpm = tempF Then
        engineData.alRevLimitRpm = tempF
        writeLaunchControl()
      End If
      loadData()
    End If
  End Sub

  Private Sub tempComboSelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
    Dim newTemp As Byte

    If setupFlag = False Then
      ' The combo index is stored directly as the temperature type.
      newTemp = CByte(tempCombo.SelectedIndex)
      If Not engineData.alTempType = newTemp Then
        engineData.alTempType = newTemp
        writeLaunchControl()
      End If
    End If
  End Sub

  Private Sub tempValueLostFocus(ByVal sender As Object, ByVal e As EventArgs)
    Dim tempX As Short

    If setupFlag = False Then
      ' Compared in ECU units, so a re-entered value that converts to the stored one causes no
      ' write; loadData then shows the stored value converted back.
      tempX = TemperatureToEcuUnits(tempValue.SingleValue)
      If Not engineData.alTempLimit = tempX Then
        engineData.alTempLimit = tempX
        writeLaunchControl()
      End If
      loadData()
    End If
  End Sub

  ''' <summary>
  ''' Invert flags are stored as 1 or 0; the Tag picks arm (0) or start (1).
  ''' </summary>
  Private Sub channelCheckCheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
    Dim index As Byte
    Dim tempB As Byte

    If setupFlag = False Then
      index = CByte(CType(sender, CheckBox).Tag)
      If channelCheck(index).Checked Then
        tempB = 1
      Else
        tempB = 0
      End If

      Select Case index
        Case 0
          If Not engineData.alArmInvertFlag = tempB Then
            engineData.alArmInvertFlag = tempB
            writeLaunchControl()
          End If
        Case 1
          If Not engineData.alStartInvertFlag = tempB Then
            engineData.alStartInvertFlag = tempB
            writeLaunchControl()
          End If
      End Select

    End If
  End Sub

  ''' <summary>
  ''' After a channel change, loadData shows the stored threshold number in the new channel's units
  ''' and shows or hides the value box through updateEnable; the threshold itself is not converted.
  ''' </summary>
  Private Sub channelComboSelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
    Dim index As Byte
    Dim newValue As Byte

    If setupFlag = False Then
      index = CByte(CType(sender, MyComboBox).Tag)
      newValue = CByte(channelCombo(index).SelectedIndex)

      Select Case index
        Case 0
          If Not engineData.alArmChannel = newValue Then
            engineData.alArmChannel = newValue
            writeLaunchControl()
          End If
        Case 1
          If Not engineData.alStartChannel = newValue Then
            engineData.alStartChannel = newValue
            writeLaunchControl()
          End If
      End Select
      loadData()
    End If
  End Sub

  ''' <summary>
  ''' Converts the box value using the channel currently stored in engineData, so changing the
  ''' channel first sets which conversion applies to the threshold.
  ''' </summary>
  Private Sub channelValueTextLostFocus(ByVal sender As Object, ByVal e As EventArgs)
    Dim index As Integer
    Dim tempF As Single
    Dim tempX As Short

    index = CInt(CType(sender, MyTextBox).Tag)

    If setupFlag = False Then

      Select Case index
        Case 0
          tempF = channelValueText(index).myValue
          tempX = lcToEcuUnits(engineData.alArmChannel, tempF)
          If Not engineData.alArmValue = tempX Then
            engineData.alArmValue = tempX
            writeLaunchControl()
          End If
        Case 1
          tempF = channelValueText(index).myValue
          tempX = lcToEcuUnits(engineData.alStartChannel, tempF)
          If Not engineData.alStartValue = tempX Then
            engineData.alStartValue = tempX
            writeLaunchControl()
          End If
      End Select

      loadData()
    End If
  End Sub

End Class
