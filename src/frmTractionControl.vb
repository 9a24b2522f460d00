' Builds and runs the traction control window. The Setup tab holds the wheel sensor channels,
' filters, pulse and distance settings, gains and arm channel. The Set Point tab holds an 8×8
' desired-value table and its two axis grids, and a read-only status grid sits beside the tabs.
' Each edit handler converts the shown value to raw units, stores it in frmGlobal.engineData only
' when it differs, and then calls frmEthernet.WriteTractionControl. setupFlag stays True from
' construction until the first SetupWindow ends, so control events raised while filling from
' engineData do not write back. updateOutputs fills the live rows, and tcLookup then marks the
' four table cells around the live axis values and places the cross drawn by Grid_Paint.
Option Explicit On

Public Class frmTractionControl

    ''' <summary>
    ''' Index into frmGlobal.saveWindow for this form's position, state and open flag; it is also
    ''' the value placed in frmGlobal.windowWithFocus while the form is active.
    ''' </summary>
    Private windowNumber As Integer
    ''' <summary>
    ''' True from the constructor until the end of the first SetupWindow call. Every change handler
    ''' tests it, so the SelectedIndex, Checked and text assignments made while controls are first
    ''' loaded are not taken as user edits.
    ''' </summary>
    Private setupFlag As Boolean
    ''' <summary>
    ''' Index 0 is the driven-wheel frame and index 1 the non-driven frame; the pulses, distance and
    ''' factor arrays below use the same 0/1 index, which is also their index into
    ''' engineData.tcPulses, tcDistance and tcAverageFactor.
    ''' </summary>
    Private wheelFrame(1) As MyFrameBox
    ''' <summary>
    ''' Indices 0 and 1 sit in the driven frame and 2 and 3 in the non-driven frame. The index, also
    ''' kept in Tag, is the position in engineData.tcChannel that the combo edits.
    ''' </summary>
    Private frequencyChannelCombo(3) As MyComboBox
    Private frequencyChannelLabel(3) As Label
    ''' <summary>
    ''' Same 0–3 layout as frequencyChannelCombo; the Tag index selects the entry of
    ''' engineData.tcFilterType that the combo edits.
    ''' </summary>
    Private filterCombo(3) As MyComboBox
    Private filterLabel(3) As Label
    Private wheelPulsesText(1) As MyTextBox
    Private wheelPulsesLabel(1) As Label
    Private wheelDistanceText(1) As MyTextBox
    Private wheelDistanceLabel(1) As Label
    Private wheelFactorLabel(1) As Label
    Private wheelFactorText(1) As MyTextBox

    Private enableCheckBox As CheckBox

    Private configFrame As MyFrameBox
    ''' <summary>
    ''' The Tag index picks the engineData field in configTextBoxLostFocus: 0 max ignition reduction
    ''' in tenths, 1 and 2 ignition gains, 3 max cut percent, 4 and 5 cut gains, 6 min TPS, 7 min
    ''' non-driven speed in tenths.
    ''' </summary>
    Private configTextBox(7) As MyTextBox
    Private configLabel(7) As Label

    Private typeLable As Label
    Private typeComboBox As MyComboBox

    Private channelLabel As Label
    Private channelComboBox As MyComboBox

    Private channelInvertCheckBox As CheckBox

    Private channelValueText As MyTextBox
    Private channelValueLabel As Label

    Private WithEvents tcTab As New TabControl
    Private setupTab As TabPage
    Private desiredTab As TabPage

    ''' <summary>
    ''' frame(0) holds the main table, frame(1) (captioned "y Axis") holds xGrid, and frame(2)
    ''' (captioned "x Axis") holds yGrid.
    ''' </summary>
    Private frame(2) As MyFrameBox

    ''' <summary>
    ''' grid is the 8×8 desired-value table: its column index is a position in tcDesiredArray.yArray
    ''' and its row index a position in xArray, matching yGrid laid out across and xGrid laid out
    ''' down.
    ''' </summary>
    Private WithEvents grid As MyOtherDataGridView
    Private WithEvents xGrid As MyOtherDataGridView
    Private WithEvents yGrid As MyOtherDataGridView

    ''' <summary>
    ''' typeCombo(0) selects tcDesiredArray.xType and typeCombo(1) selects yType; both share one
    ''' change handler.
    ''' </summary>
    Private typeCombo(1) As MyComboBox

    Private afFrame As MyFrameBox
    Private afButton(2) As Button
    Private afLabel(2) As Label
    Private afText(2) As MyTextBox

    ''' <summary>
    ''' Holds one of the grid constants below, set by the GotFocus handlers and cleared on form
    ''' activation; Smooth uses it to pick which grid's selection to work on.
    ''' </summary>
    Private gridWithFocus As Byte
    Private Const NO_GRID As Integer = 0
    Private Const MAIN_GRID As Integer = 1
    Private Const X_GRID As Integer = 2
    Private Const Y_GRID As Integer = 3

    ''' <summary>
    ''' Bounding rectangle of the current selection. It is filled by the FindMaxMinSelectedRegion
    ''' methods at begin-edit or smoothing time and read later by the end-edit and smoothing loops;
    ''' the X and Y variants only update the row or column pair they need.
    ''' </summary>
    Private selectedRowMax As Integer
    Private selectedRowMin As Integer
    Private selectedColMax As Integer
    Private selectedColMin As Integer

    ''' <summary>
    ''' Bracketing indices found by tcLookup: X1/X2 index xArray (grid rows) and Y1/Y2 index yArray
    ''' (grid columns). HighlightGrid reads the previous values before tcLookup overwrites them.
    ''' </summary>
    Private lookupX1 As Byte
    Private lookupX2 As Byte
    Private lookupY1 As Byte
    Private lookupY2 As Byte

    ''' <summary>
    ''' Live axis values in raw units from tcPickValue, so they can be compared directly with the
    ''' raw xArray and yArray breakpoints.
    ''' </summary>
    Private xValue As Single
    Private yValue As Single

    ''' <summary>
    ''' Pixel position inside grid where Grid_Paint draws the live cross; -10 places it outside the
    ''' visible area.
    ''' </summary>
    Private cursorDotX As Single
    Private cursorDotY As Single

    Private PenB2 As New Pen(Color.Blue, 2)

    'Declare new grid
    Private dataGrid As simpleGrid
    ''' <summary>
    ''' Row indices in dataGrid. Rows 4, 8 and 13 have no constant and stay as blank spacer rows,
    ''' since updateOutputs only writes "--" into rows whose label cell is not empty.
    ''' </summary>
    Private Const DATA_ROW_STATE As Integer = 0
    Private Const DATA_ROW_DRIVEN_1 As Integer = 1
    Private Const DATA_ROW_DRIVEN_2 As Integer = 2
    Private Const DATA_ROW_DRIVEN As Integer = 3
    Private Const DATA_ROW_NON_DRIVEN_1 As Integer = 5
    Private Const DATA_ROW_NON_DRIVEN_2 As Integer = 6
    Private Const DATA_ROW_NON_DRIVEN As Integer = 7
    Private Const DATA_ROW_DESIRED As Integer = 9
    Private Const DATA_ROW_MEASURED As Integer = 10
    Private Const DATA_ROW_IGN_COMP As Integer = 11
    Private Const DATA_ROW_IGN_CUT As Integer = 12

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        'set the window number
        windowNumber = 53
        ' Set before any control exists, so every handler wired in SetupFrame starts out ignoring
        ' events until SetupWindow clears it.
        setupFlag = True
        Me.Font = New System.Drawing.Font("Arial", frmGlobal.fontSize8, System.Drawing.FontStyle.Regular)

    End Sub

    ''' <summary>
    ''' Clearing gridWithFocus here means Smooth reports no grid until one of the three grids
    ''' receives focus again after the form is re-activated.
    ''' </summary>
    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        frmGlobal.windowWithFocus = windowNumber
        gridWithFocus = NO_GRID
    End Sub
    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        frmGlobal.windowWithFocus = 0
    End Sub
    ''' <summary>
    ''' A close by the user marks the window as not open for the next session; closes for other
    ''' reasons leave the open flag set. The window state is saved in both cases.
    ''' </summary>
    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If e.CloseReason = CloseReason.UserClosing Then
            frmGlobal.saveWindow(windowNumber).open = False
        End If

        frmGlobal.saveWindow(windowNumber).windowState = CInt(Me.WindowState)
        ' When overrideDisposeFlag is set, the close is cancelled and the form is only hidden, so
        ' the same instance, with setupFlag already False, is reused; a later SetupWindow then
        ' skips SetupFrame and only reloads values.
        If frmGlobal.overrideDisposeFlag = True Then
            ' This should make us invisible or just unload us from
            ' memory.
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub
    ''' <summary>
    ''' Shows the form at its saved place and state. On the first call it builds all controls
    ''' through SetupFrame. Each call then reloads values from engineData before setupFlag is
    ''' cleared, so that reload raises no writes.
    ''' </summary>
    Public Sub SetupWindow()
        'register this window as open
        frmGlobal.saveWindow(windowNumber).open = True
        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = frmGlobal.saveWindow(windowNumber).top
            Me.Left = frmGlobal.saveWindow(windowNumber).left
            ' The fixed client size is applied only in the normal state; the saved width and
            ' height from SaveFormPosition are not read back here.
            Me.ClientSize = New Point(1135, 465)
        End If
        ' The saved state is applied after the normal-state position, so a window restored later
        ' from minimised or maximised returns to the saved top and left.
        Me.WindowState = CType(frmGlobal.saveWindow(windowNumber).windowState, FormWindowState)
        Me.Visible = True
        Me.Text = "Traction Control"
        If setupFlag = True Then
            SetupFrame()
        End If
        updateValues()
        setupFlag = False
    End Sub
    ''' <summary>
    ''' Stores bounds only in the normal state, so a minimised or maximised size never overwrites
    ''' the stored normal position and size.
    ''' </summary>
    Public Sub SaveFormPosition()
        If Me.WindowState = FormWindowState.Normal Then
            frmGlobal.saveWindow(windowNumber).top = Me.Top
            frmGlobal.saveWindow(windowNumber).left = Me.Left
            frmGlobal.saveWindow(windowNumber).width = Me.Width
            frmGlobal.saveWindow(windowNumber).height = Me.Height
        End If
    End Sub
    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        SaveFormPosition()
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Rewrites unit-dependent labels for metric when systemDistanceType is 1, otherwise imperial,
    ''' and the wheel-speed row captions of dataGrid. Values are reloaded only after setup, because
    ''' during SetupFrame the controls that updateValues touches may not exist yet.
    ''' </summary>
    Public Sub updateUnits()
        Dim i As Integer

        For i = 0 To 1
            If (frmGlobal.engineData.systemDistanceType = 1) Then
                wheelDistanceLabel(i).Text = "Distance per Tire Rev (cm)"
                configLabel(7).Text = "Min Non Driven Wheel Speed (km/h)"
            Else
                wheelDistanceLabel(i).Text = "Distance per Tire Rev (in)"
                configLabel(7).Text = "Min Non Driven Wheel Speed (mph)"
            End If
            dataGrid.Item(0, DATA_ROW_STATE).Value = "State"
            dataGrid.Item(0, DATA_ROW_DRIVEN_1).Value = "Driven Wheel #1 Speed"
            dataGrid.Item(0, DATA_ROW_DRIVEN_2).Value = "Driven Wheel #2 Speed"
            dataGrid.Item(0, DATA_ROW_DRIVEN).Value = "Driven Wheel Speed"
            dataGrid.Item(0, DATA_ROW_NON_DRIVEN_1).Value = "Non Driven Wheel #1 Speed"
            dataGrid.Item(0, DATA_ROW_NON_DRIVEN_2).Value = "Non Driven Wheel #2 Speed"
            dataGrid.Item(0, DATA_ROW_NON_DRIVEN).Value = "Non Driven Wheel Speed"
        Next i
        ' During the first build, SetupWindow calls updateValues itself after SetupFrame returns.
        If setupFlag = False Then
            updateValues()
        End If
    End Sub

    ''' <summary>
    ''' Creates every control in a fixed order. The tabs and status grid come first. Then loadData
    ''' fills the Setup controls, updateUnits and setupDesiredTab build the table side, setupLabels
    ''' sets the captions, moveWindow lays everything out and updateOutputs fills live values.
    ''' setupLabels needs frame(0) from setupDesiredTab, and moveWindow needs the label texts set so
    ''' auto-sized widths are known.
    ''' </summary>
    Private Sub SetupFrame()
        Dim iMin, i, j As Integer
        Dim m, n As Integer
        Dim tempInt As Integer

        'setup page
        Me.tcTab = New TabControl
        Me.Controls.Add(Me.tcTab)

        With Me.tcTab
            .Appearance = TabAppearance.Normal
            ' OwnerDrawFixed hands all tab caption painting to tcTab_DrawItem; the fixed item size
            ' keeps both tabs 100×20.
            .DrawMode = TabDrawMode.OwnerDrawFixed
            .SizeMode = TabSizeMode.Fixed
            .ItemSize = New Size(100, 20)
        End With

        Me.setupTab = New TabPage
        Me.tcTab.Controls.Add(Me.setupTab)
        Me.setupTab.Text = "Setup"

        Me.desiredTab = New TabPage
        Me.tcTab.Controls.Add(Me.desiredTab)
        Me.desiredTab.Text = "Set Point"

        'enable checkbox
        enableCheckBox = New CheckBox
        ' The enable box is added to the form itself, not a tab, and is placed above dataGrid in
        ' moveWindow.
        Me.Controls.Add(enableCheckBox)
        enableCheckBox.AutoSize = True
        enableCheckBox.Text = "Enable"
        AddHandler enableCheckBox.CheckedChanged, AddressOf enableCheckBoxCheckedChanged

        'wheels
        For i = 0 To UBound(Me.wheelFrame)
            Me.wheelFrame(i) = New MyFrameBox
            Me.setupTab.Controls.Add(Me.wheelFrame(i))
        Next i

        Me.wheelFrame(0).Text = "Driven Wheel(s) "
        Me.wheelFrame(1).Text = "Non-Driven Wheel(s) "

        For i = 0 To UBound(Me.frequencyChannelCombo)
            Me.frequencyChannelCombo(i) = New MyComboBox
            Me.frequencyChannelCombo(i).Items.Clear()
            Me.frequencyChannelCombo(i).MyFormatFlag = TextFormatFlags.HorizontalCenter
            For j = 0 To UBound(frmGlobal.tcFrequencyTypeArray)
                Me.frequencyChannelCombo(i).Items.Add(frmGlobal.tcFrequencyTypeArray(j).ToString())
            Next j
            ' Setting index 0 raises SelectedIndexChanged, but setupFlag is still True so nothing
            ' is written; updateValues later selects the stored channel.
            Me.frequencyChannelCombo(i).SelectedIndex = 0
            Me.frequencyChannelLabel(i) = New Label
            Me.frequencyChannelLabel(i).AutoSize = True
            ' The handler reads Tag back to know which of the four combos raised the event, since
            ' all four share one handler.
            Me.frequencyChannelCombo(i).Tag = i
            AddHandler Me.frequencyChannelCombo(i).SelectedIndexChanged, AddressOf frequencyChannelComboSelectedIndexChanged
        Next i

        For i = 0 To UBound(Me.filterCombo)
            Me.filterCombo(i) = New MyComboBox
            With Me.filterCombo(i)
                .Tag = i
                .Items.Clear()
                .Width = 80
                .MyFormatFlag = TextFormatFlags.HorizontalCenter

                For j = 0 To UBound(frmGlobal.filterTypeArray)
                    .Items.Add(frmGlobal.filterTypeArray(j))
                Next j

            End With

            AddHandler Me.filterCombo(i).SelectedIndexChanged, AddressOf filterComboSelectedIndexChanged

            Me.filterLabel(i) = New Label
            With Me.filterLabel(i)
                .AutoSize = True
                .Text = "Filter"
            End With
        Next i

        Me.wheelFrame(0).Controls.Add(Me.frequencyChannelCombo(0))
        Me.wheelFrame(0).Controls.Add(Me.frequencyChannelCombo(1))
        Me.wheelFrame(1).Controls.Add(Me.frequencyChannelCombo(2))
        Me.wheelFrame(1).Controls.Add(Me.frequencyChannelCombo(3))
        Me.wheelFrame(0).Controls.Add(Me.frequencyChannelLabel(0))
        Me.wheelFrame(0).Controls.Add(Me.frequencyChannelLabel(1))
        Me.wheelFrame(1).Controls.Add(Me.frequencyChannelLabel(2))
        Me.wheelFrame(1).Controls.Add(Me.frequencyChannelLabel(3))
        Me.wheelFrame(0).Controls.Add(Me.filterCombo(0))
        Me.wheelFrame(0).Controls.Add(Me.filterCombo(1))
        Me.wheelFrame(1).Controls.Add(Me.filterCombo(2))
        Me.wheelFrame(1).Controls.Add(Me.filterCombo(3))
        Me.wheelFrame(0).Controls.Add(Me.filterLabel(0))
        Me.wheelFrame(0).Controls.Add(Me.filterLabel(1))
        Me.wheelFrame(1).Controls.Add(Me.filterLabel(2))
        Me.wheelFrame(1).Controls.Add(Me.filterLabel(3))
        Me.frequencyChannelLabel(0).Text = "Wheel #1"
        Me.frequencyChannelLabel(1).Text = "Wheel #2"
        Me.frequencyChannelLabel(2).Text = "Wheel #1"
        Me.frequencyChannelLabel(3).Text = "Wheel #2"

        For i = 0 To UBound(Me.wheelPulsesText)
            Me.wheelPulsesLabel(i) = New Label
            Me.wheelPulsesLabel(i).AutoSize = True
            Me.wheelPulsesLabel(i).Text = "Pulses per Tire Rev"
            Me.wheelDistanceLabel(i) = New Label
            Me.wheelDistanceLabel(i).AutoSize = True
            Me.wheelDistanceLabel(i).Text = "Distance per Tire Rev    "
            Me.wheelFactorLabel(i) = New Label
            Me.wheelFactorLabel(i).AutoSize = True
            ' The three-line caption makes this label taller than the others, which is why
            ' moveWindow places its text box lower, at y 30.
            Me.wheelFactorLabel(i).Text = "Weighting Factor" & vbNewLine & "0 - only largest" & vbNewLine & "100 - only smallest"
            Me.wheelPulsesText(i) = New MyTextBox
            Me.wheelDistanceText(i) = New MyTextBox
            Me.wheelFactorText(i) = New MyTextBox
            Me.wheelPulsesText(i).Width = 50
            Me.wheelDistanceText(i).Width = 50
            Me.wheelFactorText(i).Width = 50

            ' The shared LostFocus handlers use Tag to map the box back to engineData index 0
            ' (driven) or 1 (non-driven).
            Me.wheelPulsesText(i).Tag = i
            Me.wheelDistanceText(i).Tag = i
            Me.wheelFactorText(i).Tag = i

            AddHandler Me.wheelPulsesText(i).LostFocus, AddressOf wheelPulsesTextLostFocus
            AddHandler Me.wheelDistanceText(i).LostFocus, AddressOf wheelDistanceTextLostFocus
            AddHandler Me.wheelFactorText(i).LostFocus, AddressOf wheelFactorTextLostFocus
            Me.wheelFrame(i).Controls.Add(Me.wheelPulsesLabel(i))
            Me.wheelFrame(i).Controls.Add(Me.wheelPulsesText(i))
            Me.wheelFrame(i).Controls.Add(Me.wheelDistanceLabel(i))
            Me.wheelFrame(i).Controls.Add(Me.wheelDistanceText(i))
            Me.wheelFrame(i).Controls.Add(Me.wheelFactorLabel(i))
            Me.wheelFrame(i).Controls.Add(Me.wheelFactorText(i))
        Next i

        Me.configFrame = New MyFrameBox
        Me.setupTab.Controls.Add(Me.configFrame)
        Me.configFrame.Text = "Setup "

        'config
        For i = 0 To UBound(Me.configTextBox)
            Me.configTextBox(i) = New MyTextBox
            Me.configFrame.Controls.Add(Me.configTextBox(i))
            Me.configTextBox(i).Width = 75
            Me.configTextBox(i).Tag = i
            Me.configLabel(i) = New Label
            Me.configFrame.Controls.Add(Me.configLabel(i))
            Me.configLabel(i).AutoSize = True

            AddHandler Me.configTextBox(i).LostFocus, AddressOf configTextBoxLostFocus
        Next i

        'typeLabel
        Me.typeLable = New Label
        Me.configFrame.Controls.Add(Me.typeLable)
        With Me.typeLable
            .AutoSize = True
            .Text = "Type"
        End With

        'typeComboBox
        Me.typeComboBox = New MyComboBox
        Me.configFrame.Controls.Add(Me.typeComboBox)
        Me.typeComboBox.MyFormatFlag = TextFormatFlags.HorizontalCenter
        Me.typeComboBox.Items.Clear()
        For j = 0 To UBound(frmGlobal.tcTypeArray)
            Me.typeComboBox.Items.Add(frmGlobal.tcTypeArray(j))
        Next j
        AddHandler Me.typeComboBox.SelectedIndexChanged, AddressOf typeComboBoxSelectedIndexChanged

        'channelLabel
        Me.channelLabel = New Label
        Me.configFrame.Controls.Add(Me.channelLabel)
        With Me.channelLabel
            .AutoSize = True
            .Text = "Arm Channel"
        End With

        'channel Combo box
        Me.channelComboBox = New MyComboBox
        Me.configFrame.Controls.Add(Me.channelComboBox)

        With Me.channelComboBox
            .Font = New System.Drawing.Font("Arial", frmGlobal.fontSize8, System.Drawing.FontStyle.Regular)
            .Width = 130
            .MyFormatFlag = TextFormatFlags.HorizontalCenter
            .Items.Clear()
            'display the full desired list
            For j = 0 To UBound(frmGlobal.lcChannelArray)
                .Items.Add(frmGlobal.lcChannelArray(j))
            Next j
            'use an add handler instead of putting code in the selected case because
            'the combo could already be set to the desired value
            AddHandler .SelectedIndexChanged, AddressOf channelComboSelectedIndexChanged
        End With

        'channel Invert
        Me.channelInvertCheckBox = New CheckBox
        Me.configFrame.Controls.Add(Me.channelInvertCheckBox)
        With Me.channelInvertCheckBox
            .AutoSize = True
            .Font = New System.Drawing.Font("Arial", frmGlobal.fontSize8, System.Drawing.FontStyle.Regular)
            .Text = "Invert"

            AddHandler .CheckedChanged, AddressOf channelInvertCheckBoxCheckedChanged

        End With

        Me.channelValueText = New MyTextBox
        Me.configFrame.Controls.Add(Me.channelValueText)
        With Me.channelValueText
            .Font = New System.Drawing.Font("Arial", frmGlobal.fontSize8, System.Drawing.FontStyle.Regular)
            .Width = 60
            .TextAlign = HorizontalAlignment.Center
            ' These limits bound what the MyTextBox accepts for the arm value in display units
            ' before channelValueTextLostFocus converts it with lcToEcuUnits.
            .myMinValue = -30000
            .myMaxValue = 30000

            AddHandler .LostFocus, AddressOf channelValueTextLostFocus

        End With
        Me.channelValueLabel = New Label
        Me.configFrame.Controls.Add(Me.channelValueLabel)
        With Me.channelValueLabel
            .AutoSize = True
            .Font = New System.Drawing.Font("Arial", frmGlobal.fontSize8, System.Drawing.FontStyle.Regular)
            .Text = "Value"
        End With

        'set up a grid
        Me.dataGrid = New simpleGrid
        Me.Controls.Add(Me.dataGrid)
        With Me.dataGrid
            ' Fourteen rows of 24 px plus one pixel each give a height of 350, and columns of 200
            ' and 120 plus one pixel each give a width of 322, so the grid shows every row without
            ' scroll bars.
            .RowCount = 14
            .ColumnCount = 2
            .RowHeadersVisible = False
            .ColumnHeadersVisible = False
            .Visible = True
            .ScrollBars = ScrollBars.None
            ' Disabled because dataGrid is display only; its cells are written from code in
            ' updateOutputs, setupLabels and updateUnits.
            .Enabled = False
        End With

        'convert it to the size needed
        tempInt = 0
        For j = 0 To Me.dataGrid.RowCount - 1
            Me.dataGrid.Rows(j).Height = 24
            tempInt = CInt(tempInt + Me.dataGrid.Rows(j).Height + 1)
        Next j
        Me.dataGrid.Columns(0).Width = 200
        Me.dataGrid.Columns(1).Width = 120
        iMin = 0
        For j = 0 To Me.dataGrid.ColumnCount - 1
            iMin = CInt(iMin + Me.dataGrid.Columns(j).Width + 1)
        Next j
        Me.dataGrid.ClearSelection()
        Me.dataGrid.Size = New Point(iMin, tempInt)


        'center
        For m = 0 To Me.dataGrid.ColumnCount - 1
            For n = 0 To Me.dataGrid.RowCount - 1
                ' Selection colours are copied from the normal colours so any selected cell looks
                ' the same as the rest of the blue status grid.
                Me.dataGrid(m, n).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                Me.dataGrid(m, n).Style.Format = "F0"
                Me.dataGrid(m, n).Style.BackColor = Color.Blue
                Me.dataGrid(m, n).Style.ForeColor = Color.White
                Me.dataGrid(m, n).Style.Font = New System.Drawing.Font("Arial", frmGlobal.fontSize10, System.Drawing.FontStyle.Regular)
                Me.dataGrid(m, n).Style.SelectionBackColor = Me.dataGrid(m, n).Style.BackColor
                Me.dataGrid(m, n).Style.SelectionForeColor = Me.dataGrid(m, n).Style.ForeColor
            Next
        Next

        ' loadData must run before updateValues, because it sets each box's myFormat, which
        ' updateValues uses when formatting text.
        loadData()

        updateUnits()

        'call setup functions to setup labels and call move window 
        setupDesiredTab()

        'setup labels for this setup
        setupLabels()

        'move everything to the current settings
        moveWindow()

        'setup current values
        updateOutputs()

        ' Runs last so the enable state and grid colours reflect engineData after all controls
        ' exist; tcEnable decides whether grids are coloured Aquamarine or DISABLE_COLOR.
        setupEnables()
    End Sub
    ''' <summary>
    ''' Refreshes column 1 of dataGrid from frmGlobal.realTimeData, then calls tcLookup to move the
    ''' table highlight and cursor. Speeds get " km/h" or " mph" from systemDistanceType, matching
    ''' the captions set by updateUnits.
    ''' </summary>
    Public Sub updateOutputs()
        Dim speedUnits As String
        Dim i As Integer

        Dim tempSingle As Single
        Dim tempByte As Byte

        If (frmGlobal.engineData.systemDistanceType = 1) Then
            speedUnits = " km/h"
        Else
            speedUnits = " mph"
        End If

        ' Index 2 of each wheel speed array is the combined driven or non-driven value shown in
        ' the rows without a wheel number; indices 0 and 1 are the two wheels.
        If frmGlobal.engineData.tcEnable > 0 Then
            Me.dataGrid.Item(1, DATA_ROW_DRIVEN_1).Value = frmGlobal.realTimeData.tcDrivenWheelSpeed(0).ToString("F1") & speedUnits
            Me.dataGrid.Item(1, DATA_ROW_DRIVEN_2).Value = frmGlobal.realTimeData.tcDrivenWheelSpeed(1).ToString("F1") & speedUnits
            Me.dataGrid.Item(1, DATA_ROW_DRIVEN).Value = frmGlobal.realTimeData.tcDrivenWheelSpeed(2).ToString("F1") & speedUnits

            Me.dataGrid.Item(1, DATA_ROW_NON_DRIVEN_1).Value = frmGlobal.realTimeData.tcNonDrivenWheelSpeed(0).ToString("F1") & speedUnits
            Me.dataGrid.Item(1, DATA_ROW_NON_DRIVEN_2).Value = frmGlobal.realTimeData.tcNonDrivenWheelSpeed(1).ToString("F1") & speedUnits
            Me.dataGrid.Item(1, DATA_ROW_NON_DRIVEN).Value = frmGlobal.realTimeData.tcNonDrivenWheelSpeed(2).ToString("F1") & speedUnits

            ' tcIgnitionComp is held in tenths of a degree, so a raw 125 shows as "12.5 deg".
            tempSingle = frmGlobal.compFactors.tcIgnitionComp / 10
            Me.dataGrid.Item(1, DATA_ROW_IGN_COMP).Value = tempSingle.ToString("F1") & " deg"
            Me.dataGrid.Item(1, DATA_ROW_IGN_CUT).Value = frmGlobal.realTimeData.tcIgnitionCutPercent.ToString("F1") & " %"

            tempByte = frmGlobal.engineData.tcType
            ' For the rate type, measured and desired values are rates shown per second; for the
            ' slip type they are percentages. Any other type leaves those two rows unchanged.
            If tempByte = frmGlobal.TC_TYPE_RATE Then
                'max and min
                Me.dataGrid.Item(1, DATA_ROW_MEASURED).Value = frmGlobal.realTimeData.tcWheelSpeedRateOfChange.ToString("F1") & speedUnits & "/sec"
                Me.dataGrid.Item(1, DATA_ROW_DESIRED).Value = frmGlobal.realTimeData.tcDesiredValue.ToString("F1") & speedUnits & "/sec"

            ElseIf tempByte = frmGlobal.TC_TYPE_SLIP Then
                'max and min
                Me.dataGrid.Item(1, DATA_ROW_MEASURED).Value = frmGlobal.realTimeData.tcSlipPercent.ToString("F1") & " %"
                Me.dataGrid.Item(1, DATA_ROW_DESIRED).Value = frmGlobal.realTimeData.tcDesiredValue.ToString("F1") & " %"
            End If

            'bit wise and
            If (frmGlobal.realTimeData.tcState And frmGlobal.TC_STATE_ARMED) Then
                Me.dataGrid.Item(1, DATA_ROW_STATE).Value = "Armed"
            Else
                Me.dataGrid.Item(1, DATA_ROW_STATE).Value = "Not Armed"
            End If
        Else
            Me.dataGrid.Item(1, DATA_ROW_STATE).Value = "Not Enabled"

            ' Starts at row 1 because row 0 has just been set to "Not Enabled"; rows with empty
            ' captions stay blank.
            For i = 1 To Me.dataGrid.RowCount - 1
                If (Me.dataGrid.Item(0, i).Value <> "") Then

                    Me.dataGrid.Item(1, i).Value = "--"
                End If
            Next i
        End If

        ' Runs in both branches; HighlightGrid inside tcLookup returns at once when traction
        ' control is off, so no cells are recoloured then.
        tcLookup()

    End Sub
    ''' <summary>
    ''' Lays out every Setup tab control relative to ones already placed, so the statement order
    ''' matters: each Right or Bottom read must come after that control has its final position and,
    ''' for auto-size labels, its final text.
    ''' </summary>
    Public Sub moveWindow()
        Dim i, myHeight As Integer

        'dataGrid
        Me.enableCheckBox.Location = New System.Drawing.Point(10, 10)
        Me.dataGrid.Location = New System.Drawing.Point(10, Me.enableCheckBox.Bottom + 10)

        Me.wheelFrame(0).Location = New System.Drawing.Point(10, 10)
        Me.wheelFrame(0).Size = New Point(680, 80)
        Me.wheelFrame(1).Location = New System.Drawing.Point(10, Me.wheelFrame(0).Bottom + 10)
        Me.wheelFrame(1).Size = New Point(680, 80)

        For i = 0 To UBound(Me.frequencyChannelCombo)
            Me.frequencyChannelCombo(i).Width = 100
            If i < 2 Then
                ' Each wheel row sits 25 px below the previous one (y 20, then 45); labels are
                ' shifted down by LabelToTextBoxOffset to line up with the combo text.
                Me.frequencyChannelLabel(i).Location = New System.Drawing.Point(10, CInt(20 + 25 * i + frmGlobal.LabelToTextBoxOffset))
                Me.frequencyChannelCombo(i).Location = New System.Drawing.Point(75, 20 + 25 * i)
                Me.filterLabel(i).Location = New System.Drawing.Point(Me.frequencyChannelCombo(i).Right + 10, CInt(20 + 25 * i + frmGlobal.LabelToTextBoxOffset))
                Me.filterCombo(i).Location = New System.Drawing.Point(Me.filterLabel(i).Right + 10, 20 + 25 * i)
            Else
                ' Combos 2 and 3 live in the second frame, so i - 2 restarts their rows at y 20
                ' and 45 inside that frame.
                Me.frequencyChannelLabel(i).Location = New System.Drawing.Point(10, CInt(20 + 25 * (i - 2) + frmGlobal.LabelToTextBoxOffset))
                Me.frequencyChannelCombo(i).Location = New System.Drawing.Point(75, 20 + 25 * (i - 2))
                Me.filterLabel(i).Location = New System.Drawing.Point(Me.frequencyChannelCombo(i).Right + 10, CInt(20 + 25 * (i - 2) + frmGlobal.LabelToTextBoxOffset))
                Me.filterCombo(i).Location = New System.Drawing.Point(Me.filterLabel(i).Right + 10, 20 + 25 * (i - 2))
            End If
        Next i

        myHeight = 150
        For i = 0 To UBound(Me.wheelPulsesText)
            ' filterCombo(0) and (1) are both in the driven frame, but the two frames use
            ' identical x positions, so the same right edge places the pulses and distance column
            ' in both frames.
            Me.wheelPulsesLabel(i).Location = New System.Drawing.Point(CInt(Me.filterCombo(i).Right + 10), CInt(20 + frmGlobal.LabelToTextBoxOffset))
            Me.wheelDistanceLabel(i).Location = New System.Drawing.Point(CInt(Me.filterCombo(i).Right + 10), CInt(45 + frmGlobal.LabelToTextBoxOffset))
            Me.wheelDistanceText(i).Location = New System.Drawing.Point(Me.wheelDistanceLabel(i).Right + 10, 45)
            Me.wheelPulsesText(i).Location = New System.Drawing.Point(Me.wheelDistanceLabel(i).Right + 10, 20)
            Me.wheelFactorLabel(i).Location = New System.Drawing.Point(CInt(Me.wheelDistanceText(i).Right + 10), 20)
            ' The factor box is placed at y 30, roughly centred against its three-line label,
            ' while the pulses and distance boxes align with rows 20 and 45.
            Me.wheelFactorText(i).Location = New System.Drawing.Point(CInt(Me.wheelFactorLabel(i).Right + 10), 30)
        Next i

        Me.configFrame.Location = New System.Drawing.Point(10, CInt(Me.wheelFrame(1).Bottom + 10))
        Me.configFrame.Size = New Point(CInt(Me.wheelFrame(0).Width), CInt(220))

        Me.typeLable.Location = New System.Drawing.Point(10, 20)
        Me.typeComboBox.Location = New System.Drawing.Point(10, CInt(Me.typeLable.Bottom + 10))
        Me.typeComboBox.Width = 280

        Me.channelLabel.Location = New System.Drawing.Point(10, CInt(Me.typeComboBox.Bottom + 10))
        Me.channelInvertCheckBox.Location = New System.Drawing.Point(CInt(Me.channelLabel.Right + 10), CInt(Me.channelLabel.Top - 1))
        Me.channelComboBox.Location = New System.Drawing.Point(10, CInt(Me.channelLabel.Bottom + 10))
        Me.channelValueLabel.Location = New System.Drawing.Point(10, CInt(Me.channelComboBox.Bottom + 10))
        Me.channelValueText.Location = New System.Drawing.Point(CInt(Me.channelValueLabel.Right + 10), CInt(Me.channelValueLabel.Top - frmGlobal.LabelToTextBoxOffset))

        'me.Config location
        Me.configLabel(0).Location = New System.Drawing.Point(310, 20)
        Me.configTextBox(0).Location = New System.Drawing.Point(500, CInt(Me.configLabel(0).Top - frmGlobal.LabelToTextBoxOffset))

        'lower configs
        For i = 1 To UBound(Me.configLabel)
            ' Each label goes 10 px below the one above; each box is aligned to that label row
            ' minus the label-to-box offset, so row spacing follows label heights.
            Me.configLabel(i).Location = New System.Drawing.Point(Me.configLabel(i - 1).Left, CInt(Me.configLabel(i - 1).Bottom + 10))
            Me.configTextBox(i).Location = New System.Drawing.Point(Me.configTextBox(i - 1).Left, CInt(Me.configLabel(i - 1).Bottom + 10 - frmGlobal.LabelToTextBoxOffset))
        Next i

        ' The tab control sits right of the status grid and is 25 px wider than the wheel frames
        ' so the frames fit inside a tab page.
        Me.tcTab.Location = New System.Drawing.Point(CInt(Me.dataGrid.Right + 10), 10)
        Me.tcTab.Size = New System.Drawing.Point(CInt(Me.wheelFrame(0).Width + 25), CInt(445))

    End Sub

    ''' <summary>
    ''' Copies the arm channel and setup settings from engineData into the Setup tab controls,
    ''' scaling raw values to display units and setting each MyTextBox's range and format. It sets
    ''' combo indices and Checked, which raise change events; the handlers see values equal to
    ''' engineData and write nothing back.
    ''' </summary>
    Private Sub loadData()
        Dim i As Integer
        Dim tempString As String = ""
        Dim tempString2 As String = ""
        Dim tempSingle As Single

        Debug.Print("TC: LoadData")

        'setup the load channel and set the load min and max
        channelComboBox.SelectedIndex = CInt(frmGlobal.engineData.tcArmChannel)
        If frmGlobal.engineData.tcArmInvertFlag > 0 Then
            channelInvertCheckBox.Checked = True
        Else
            channelInvertCheckBox.Checked = False
        End If

        ' The raw arm value is converted for the chosen channel; tempString is then used as the
        ' number format and tempString2 as the unit text in the value label.
        tempSingle = frmGlobal.ecuUnitsToLc(frmGlobal.engineData.tcArmChannel, frmGlobal.engineData.tcArmValue, tempString, tempString2)
        Me.channelValueText.Text = CStr(tempSingle.ToString(tempString))
        Me.channelValueLabel.Text = "Value " & tempString2
        ' The label's auto-size width changes with its unit text, so the value box is moved again
        ' to stay 10 px right of it.
        Me.channelValueText.Location = New System.Drawing.Point(CInt(Me.channelValueLabel.Right + 10), CInt(Me.channelValueLabel.Top - frmGlobal.LabelToTextBoxOffset))

        For i = 0 To UBound(Me.wheelPulsesText)
            With Me.wheelPulsesText(i)
                ' Pulses are limited to 1–255, which fits the Byte conversion in
                ' wheelPulsesTextLostFocus.
                .myMinValue = 1
                .myMaxValue = 255
                .myFormat = "F0"
                .myValue = frmGlobal.engineData.tcPulses(i)
                .TextAlign = HorizontalAlignment.Center
            End With
        Next i
        For i = 0 To UBound(Me.wheelDistanceText)
            With Me.wheelDistanceText(i)
                .myMinValue = 1
                .myMaxValue = 30000
                .myFormat = "F1"
                .myValue = frmGlobal.ecuUnitsToDistance(frmGlobal.engineData.tcDistance(i))
                .TextAlign = HorizontalAlignment.Center
            End With
        Next i
        For i = 0 To UBound(Me.wheelFactorText)
            With Me.wheelFactorText(i)
                .myMaxValue = 255
                .myMinValue = 0
                .myFormat = "F0"
                .myValue = frmGlobal.engineData.tcAverageFactor(i)
                .TextAlign = HorizontalAlignment.Center
            End With
        Next i

        ''setup config lowerTexts
        With Me.configTextBox(0)
            .myMaxValue = 100
            .myMinValue = 0
            .myFormat = "F0"
            ' tcMaxIgnitionReduction is in tenths of a degree, so a raw 125 loads as 12.5;
            ' configTextBoxLostFocus multiplies by 10 on the way back.
            .myValue = CSng(frmGlobal.engineData.tcMaxIgnitionReduction / 10)
            .TextAlign = HorizontalAlignment.Center
        End With
        With Me.configTextBox(1)
            .myMaxValue = 10
            .myMinValue = 0
            .myFormat = "F0"
            .myValue = frmGlobal.engineData.tcGainP
            .TextAlign = HorizontalAlignment.Center
        End With
        With Me.configTextBox(2)
            .myMaxValue = 10
            .myMinValue = 0
            .myFormat = "F0"
            .myValue = frmGlobal.engineData.tcGainI
            .TextAlign = HorizontalAlignment.Center
        End With
        With Me.configTextBox(3)
            .myMaxValue = 100
            .myMinValue = 0
            .myFormat = "F0"
            .myValue = frmGlobal.engineData.tcMaxIgnitionCutPercent
            .TextAlign = HorizontalAlignment.Center
        End With
        With Me.configTextBox(4)
            .myMaxValue = 10
            .myMinValue = 0
            .myFormat = "F0"
            .myValue = frmGlobal.engineData.tcCutGainP
            .TextAlign = HorizontalAlignment.Center
        End With
        With Me.configTextBox(5)
            .myMaxValue = 10
            .myMinValue = 0
            .myFormat = "F0"
            .myValue = frmGlobal.engineData.tcCutGainI
            .TextAlign = HorizontalAlignment.Center
        End With

        With Me.configTextBox(6)
            .myMaxValue = 100
            .myMinValue = 0
            .myFormat = "F1"
            ' Min TPS is stored in raw units and shown as a percent with one decimal through
            ' EcuUnitsToPercent; PercentToEcuUnits reverses it on edit.
            .myValue = frmGlobal.EcuUnitsToPercent(frmGlobal.engineData.tcMinTps)
            .TextAlign = HorizontalAlignment.Center
        End With
        With Me.configTextBox(7)
            .myMaxValue = 3000
            .myMinValue = 0
            .myFormat = "F1"
            .myValue = CSng(frmGlobal.engineData.tcMinNonDrivenSpeed / 10)
            .TextAlign = HorizontalAlignment.Center
        End With

        ' Filter types are stored as indices into filterTypeArray, the list the combos were filled
        ' from in SetupFrame.
        For i = 0 To UBound(Me.filterCombo)
            Me.filterCombo(i).SelectedIndex = CInt(frmGlobal.engineData.tcFilterType(i))
        Next i

    End Sub
    ''' <summary>
    ''' Rewrites every editable control and all three table grids from engineData, formatting each
    ''' value with the format loadData gave its box. It requires all controls from SetupFrame and
    ''' setupDesiredTab to exist, and is called after edits to show the stored, rounded or clamped
    ''' result.
    ''' </summary>
    Private Sub updateValues()
        Dim i, j As Integer

        ' Setting these indices can raise typeComboSelectedIndexChanged; it compares against
        ' engineData first, so reloading the same value does not reset an axis.
        Me.typeCombo(0).SelectedIndex = CInt(frmGlobal.engineData.tcDesiredArray.xType)
        Me.typeCombo(1).SelectedIndex = CInt(frmGlobal.engineData.tcDesiredArray.yType)

        Me.typeComboBox.SelectedIndex = CInt(frmGlobal.engineData.tcType)

        If frmGlobal.engineData.tcEnable = 0 Then
            Me.enableCheckBox.Checked = False
        Else
            Me.enableCheckBox.Checked = True
        End If

        Me.frequencyChannelCombo(0).SelectedIndex = CInt(frmGlobal.engineData.tcChannel(0))
        Me.frequencyChannelCombo(1).SelectedIndex = CInt(frmGlobal.engineData.tcChannel(1))
        Me.frequencyChannelCombo(2).SelectedIndex = CInt(frmGlobal.engineData.tcChannel(2))
        Me.frequencyChannelCombo(3).SelectedIndex = CInt(frmGlobal.engineData.tcChannel(3))

        ' Format with the box's own myFormat keeps refreshed text consistent with what MyTextBox
        ' shows after an edit, for example "F1" for distance.
        Me.wheelDistanceText(0).Text = Format(frmGlobal.ecuUnitsToDistance(frmGlobal.engineData.tcDistance(0)), CStr(Me.wheelDistanceText(0).myFormat))
        Me.wheelDistanceText(1).Text = Format(frmGlobal.ecuUnitsToDistance(frmGlobal.engineData.tcDistance(1)), CStr(Me.wheelDistanceText(1).myFormat))

        Me.wheelPulsesText(0).Text = CStr(frmGlobal.engineData.tcPulses(0).ToString("F0"))
        Me.wheelPulsesText(1).Text = CStr(frmGlobal.engineData.tcPulses(1).ToString("F0"))

        Me.wheelFactorText(0).Text = CStr(frmGlobal.engineData.tcAverageFactor(0).ToString("F0"))
        Me.wheelFactorText(1).Text = CStr(frmGlobal.engineData.tcAverageFactor(1).ToString("F0"))

        ''setup config lowerTexts
        Me.configTextBox(0).Text = Format(frmGlobal.engineData.tcMaxIgnitionReduction / 10, CStr(Me.configTextBox(0).myFormat))
        Me.configTextBox(1).Text = Format(CShort(frmGlobal.engineData.tcGainP), CStr(Me.configTextBox(1).myFormat))
        Me.configTextBox(2).Text = Format(CShort(frmGlobal.engineData.tcGainI), CStr(Me.configTextBox(2).myFormat))
        Me.configTextBox(3).Text = Format(CShort(frmGlobal.engineData.tcMaxIgnitionCutPercent), CStr(Me.configTextBox(3).myFormat))
        Me.configTextBox(4).Text = Format(CShort(frmGlobal.engineData.tcCutGainP), CStr(Me.configTextBox(4).myFormat))
        Me.configTextBox(5).Text = Format(CShort(frmGlobal.engineData.tcCutGainI), CStr(Me.configTextBox(5).myFormat))
        ''''''''min throttle
        Me.configTextBox(6).Text = Format(CSng(frmGlobal.EcuUnitsToPercent(frmGlobal.engineData.tcMinTps)), CStr(Me.configTextBox(6).myFormat))
        ''''''''min non driven speed
        Me.configTextBox(7).Text = Format(frmGlobal.engineData.tcMinNonDrivenSpeed / 10, CStr(Me.configTextBox(7).myFormat))

        'setup the type combo box
        Me.typeComboBox.SelectedIndex = CInt(frmGlobal.engineData.tcType)

        ' Cells show the stored raw value through ecuUnitsToTc, which depends on tcType; the same
        ' stored numbers are read as speed for the rate type and as percent otherwise.
        For i = 0 To Me.grid.ColumnCount - 1
            For j = 0 To Me.grid.RowCount - 1
                Me.grid.Item(i, j).Value = ecuUnitsToTc(frmGlobal.engineData.tcDesiredArray.array(i, j)).ToString("F1")
            Next j
        Next i

        ' xGrid is one column of eight rows and yGrid one row of eight columns; each raw
        ' breakpoint is decoded with its axis type, e.g. a wheel speed of 125 shows "12.5".
        For i = 0 To Me.xGrid.RowCount - 1
            Me.xGrid.Item(0, i).Value = decodeEcuData(frmGlobal.engineData.tcDesiredArray.xArray(i), frmGlobal.engineData.tcDesiredArray.xType)
        Next i

        For j = 0 To Me.yGrid.ColumnCount - 1
            Me.yGrid.Item(j, 0).Value = decodeEcuData(frmGlobal.engineData.tcDesiredArray.yArray(j), frmGlobal.engineData.tcDesiredArray.yType)
        Next j

    End Sub


    ''' <summary>
    ''' Sets captions that depend on tcType on the config labels, the table frame and the measured
    ''' and desired rows of dataGrid. Unknown types show a message box and leave those captions
    ''' unchanged. It finishes with updateUnits so unit-dependent labels match systemDistanceType.
    ''' </summary>
    Public Sub setupLabels()
        Dim tempByte As Byte
        tempByte = frmGlobal.engineData.tcType
        If tempByte = frmGlobal.TC_TYPE_RATE Then
            If frmGlobal.engineData.systemDistanceType = 1 Then
                Me.configLabel(0).Text = "Desired Rate of Change (km/h/sec)"
                Me.frame(0).Text = "Desired Rate of Change (km/h/sec)"
            Else
                Me.configLabel(0).Text = "Desired Rate of Change (mph/sec)"
                Me.frame(0).Text = "Desired Rate of Change (mph/sec)"
            End If
            Me.dataGrid.Item(0, DATA_ROW_DESIRED).Value = "Desired Rate of Change"
            Me.dataGrid.Item(0, DATA_ROW_MEASURED).Value = "Measured Rate of Change"
            ' Min non-driven speed is hidden for the rate type; setupEnables also disables the
            ' non-driven frame for that type.
            Me.configLabel(7).Visible = False
            Me.configTextBox(7).Visible = False
        ElseIf tempByte = frmGlobal.TC_TYPE_SLIP Then
            Me.frame(0).Text = "Desired Percent Slip (%)"
            Me.dataGrid.Item(0, DATA_ROW_DESIRED).Value = "Desired Percent Slip"
            Me.dataGrid.Item(0, DATA_ROW_MEASURED).Value = "Measured Percent Slip"
            Me.configLabel(7).Visible = True
            Me.configTextBox(7).Visible = True
        Else
            MsgBox("frmTractionControl: error")
        End If
        ' These captions are set for every type, after the branch above, so configLabel(0) ends up
        ' with this text in all cases.
        Me.configLabel(0).Text = "Max Ignition Compensation (deg)"
        Me.configLabel(1).Text = "Gain P - Ignition Compensation"
        Me.configLabel(2).Text = "Gain I - Ignition Compensation"
        Me.configLabel(3).Text = "Max Ignition Cut Percent (%)"
        Me.configLabel(4).Text = "Gain P - Ignition Cut"
        Me.configLabel(5).Text = "Gain I - Ignition Cut"
        Me.configLabel(6).Text = "Min TPS (%)"

        Me.dataGrid.Item(0, DATA_ROW_STATE).Value = "State"
        Me.dataGrid.Item(0, DATA_ROW_IGN_COMP).Value = "Ignition Compensation"
        Me.dataGrid.Item(0, DATA_ROW_IGN_CUT).Value = "Ignition Cut Percent"

        ' updateUnits also reloads values once setupFlag is False, so a type change made by the
        ' user refreshes the controls too.
        updateUnits()

    End Sub
    ''' <summary>
    ''' Enables or disables frames from tcType, syncs the enable box with tcEnable, recolours the
    ''' table grids and shows the arm value only for some arm channels. Types other than rate and
    ''' slip leave both wheel frames enabled.
    ''' </summary>
    Public Sub setupEnables()
        Dim enableOther As Boolean
        Dim enableDriven As Boolean
        Dim enableNonDriven As Boolean
        Dim tempByte As Byte

        enableDriven = True
        enableNonDriven = True

        tempByte = frmGlobal.engineData.tcType
        'roc
        If tempByte = frmGlobal.TC_TYPE_RATE Then
            enableDriven = True
            enableNonDriven = False
        ElseIf tempByte = frmGlobal.TC_TYPE_SLIP Then
            enableDriven = True
            enableNonDriven = True
        End If

        If frmGlobal.engineData.tcEnable > 0 Then
            enableOther = True
            ' Setting Checked raises enableCheckBoxCheckedChanged, which calls this method again;
            ' the second pass assigns the same Checked value, so no further event is raised.
            Me.enableCheckBox.Checked = True
        Else
            enableOther = False
            Me.enableCheckBox.Checked = False
        End If

        Me.enableCheckBox.Enabled = enableDriven
        Me.wheelFrame(0).Enabled = enableDriven
        Me.wheelFrame(1).Enabled = enableNonDriven
        Me.configFrame.Enabled = enableDriven

        ' Recolours the three table grids, since their colour reflects tcEnable, which may just
        ' have changed.
        setupGridEnables()

        'arm threshold
        If frmGlobal.engineData.tcArmChannel > frmGlobal.LC_CHANNEL_DIGITAL_INPUT_7 Then
            enableOther = True
        Else
            enableOther = False
        End If
        Me.channelValueText.Visible = enableOther
        Me.channelValueLabel.Visible = enableOther

    End Sub
    ''' <summary>
    ''' Stores the chosen channel for the wheel given by the sender's Tag. Writing happens only
    ''' after setup and only when the index differs, so reloads from engineData cause no traffic.
    ''' </summary>
    Private Sub frequencyChannelComboSelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim temp As Integer = CInt(CType(sender, MyComboBox).Tag)
        Dim tempByte As Byte

        tempByte = CByte(Me.frequencyChannelCombo(temp).SelectedIndex)

        If Me.setupFlag = False Then
            If frmGlobal.engineData.tcChannel(temp) <> tempByte Then
                frmGlobal.engineData.tcChannel(temp) = tempByte
                frmEthernet.WriteTractionControl()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same pattern as the channel combos, for engineData.tcFilterType.
    ''' </summary>
    Private Sub filterComboSelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim temp As Integer = CInt(CType(sender, MyComboBox).Tag)
        Dim tempByte As Byte

        tempByte = CByte(Me.filterCombo(temp).SelectedIndex)

        If Me.setupFlag = False Then
            If frmGlobal.engineData.tcFilterType(temp) <> tempByte Then
                frmGlobal.engineData.tcFilterType(temp) = tempByte
                frmEthernet.WriteTractionControl()
            End If
        End If
    End Sub
    ''' <summary>
    ''' A type change re-captions labels and re-runs enables before the write, because captions,
    ''' visible fields and the meaning of the desired table depend on tcType.
    ''' </summary>
    Private Sub typeComboBoxSelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Me.setupFlag = False Then
            If frmGlobal.engineData.tcType <> Me.typeComboBox.SelectedIndex Then
                frmGlobal.engineData.tcType = CByte(Me.typeComboBox.SelectedIndex)
                setupLabels()
                setupEnables()
                frmEthernet.WriteTractionControl()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Stores 1 or 0 in tcEnable when changed after setup. setupEnables runs on every change,
    ''' including during setup, and the setup form's ignition enables are refreshed when that form
    ''' is visible.
    ''' </summary>
    Private Sub enableCheckBoxCheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim tempByte As Byte
        If Me.setupFlag = False Then
            If Me.enableCheckBox.Checked Then
                tempByte = 1
            Else
                tempByte = 0
            End If

            If frmGlobal.engineData.tcEnable <> tempByte Then
                frmGlobal.engineData.tcEnable = tempByte
                frmEthernet.WriteTractionControl()
            End If
        End If
        setupEnables()
        If frmSetup.Visible = True Then
            frmSetup.setupIgnitionEnables()
        End If
    End Sub
    ''' <summary>
    ''' Converts the typed distance (cm or in) to raw units before the setupFlag check; the write
    ''' happens only after setup and when the raw value changed.
    ''' </summary>
    Private Sub wheelDistanceTextLostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim temp As Integer = CInt(CType(sender, MyTextBox).Tag)
        Dim tempCalc As UShort

        tempCalc = frmGlobal.distanceToEcuUnits((Me.wheelDistanceText(temp).myValue))

        If Me.setupFlag = False Then
            If frmGlobal.engineData.tcDistance(temp) <> tempCalc Then
                frmGlobal.engineData.tcDistance(temp) = tempCalc
                frmEthernet.WriteTractionControl()
            End If
        End If
    End Sub
    ''' <summary>
    ''' CByte relies on the 0–255 range set on the box in loadData.
    ''' </summary>
    Private Sub wheelFactorTextLostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim temp As Integer = CInt(CType(sender, MyTextBox).Tag)
        Dim tempCalc As Byte

        tempCalc = CByte(Me.wheelFactorText(temp).myValue)

        If Me.setupFlag = False Then
            If frmGlobal.engineData.tcAverageFactor(temp) <> tempCalc Then
                frmGlobal.engineData.tcAverageFactor(temp) = tempCalc
                frmEthernet.WriteTractionControl()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Pulses per tire revolution; CByte relies on the 1–255 range set in loadData.
    ''' </summary>
    Private Sub wheelPulsesTextLostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim temp As Integer = CInt(CType(sender, MyTextBox).Tag)
        Dim tempCalc As Byte

        tempCalc = CByte(Me.wheelPulsesText(temp).myValue)

        If Me.setupFlag = False Then
            If frmGlobal.engineData.tcPulses(temp) <> tempCalc Then
                frmGlobal.engineData.tcPulses(temp) = tempCalc
                frmEthernet.WriteTractionControl()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Uses the Tag index to pick which engineData field to update, converting display units to
    ''' stored units. Each field is written only if it changed, and the whole form is reloaded
    ''' afterwards so the box shows the stored value.
    ''' </summary>
    Private Sub configTextBoxLostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim temp As Integer = CInt(CType(sender, MyTextBox).Tag)
        Dim tempCalc As Short
        Dim tempSingle As Single

        If Me.setupFlag = False Then
            Select Case temp
                Case 0
                    ' Entering 12.5 stores 125 because this field is in tenths of a degree.
                    tempCalc = CShort(Me.configTextBox(temp).myValue * 10)
                    If frmGlobal.engineData.tcMaxIgnitionReduction <> tempCalc Then
                        frmGlobal.engineData.tcMaxIgnitionReduction = tempCalc
                        frmEthernet.WriteTractionControl()
                    End If
                Case 1
                    tempCalc = CShort(Me.configTextBox(temp).myValue)
                    If frmGlobal.engineData.tcGainP <> tempCalc Then
                        frmGlobal.engineData.tcGainP = tempCalc
                        frmEthernet.WriteTractionControl()
                    End If
                Case 2
                    tempCalc = CShort(Me.configTextBox(temp).myValue)
                    If frmGlobal.engineData.tcGainI <> tempCalc Then
                        frmGlobal.engineData.tcGainI = tempCalc
                        frmEthernet.WriteTractionControl()
                    End If
                Case 3
                    tempCalc = CShort(Me.configTextBox(temp).myValue)
                    If frmGlobal.engineData.tcMaxIgnitionCutPercent <> tempCalc Then
                        frmGlobal.engineData.tcMaxIgnitionCutPercent = tempCalc
                        frmEthernet.WriteTractionControl()
                    End If
                Case 4
                    tempCalc = CShort(Me.configTextBox(temp).myValue)
                    If frmGlobal.engineData.tcCutGainP <> tempCalc Then
                        frmGlobal.engineData.tcCutGainP = tempCalc
                        frmEthernet.WriteTractionControl()
                    End If
                Case 5
                    tempCalc = CShort(Me.configTextBox(temp).myValue)
                    If frmGlobal.engineData.tcCutGainI <> tempCalc Then
                        frmGlobal.engineData.tcCutGainI = tempCalc
                        frmEthernet.WriteTractionControl()
                    End If

                Case 6
                    tempSingle = Me.configTextBox(temp).myValue
                    tempCalc = CShort(frmGlobal.PercentToEcuUnits(tempSingle))
                    If frmGlobal.engineData.tcMinTps <> tempCalc Then
                        frmGlobal.engineData.tcMinTps = tempCalc
                        frmEthernet.WriteTractionControl()
                    End If
                ' Speed is stored in tenths, so 25.3 becomes 253; the Short result is then stored
                ' as UShort.
                Case 7
                    tempSingle = CSng(Me.configTextBox(temp).myValue)
                    tempCalc = CShort(tempSingle * 10)
                    If frmGlobal.engineData.tcMinNonDrivenSpeed <> tempCalc Then
                        frmGlobal.engineData.tcMinNonDrivenSpeed = CUShort(tempCalc)
                        frmEthernet.WriteTractionControl()
                    End If
                Case Else
                    MsgBox("configTextBox")
            End Select
            ' Reloading reformats every box, for example turning "3" into the stored and formatted
            ' value, even when nothing was written.
            updateValues()
        End If
    End Sub

    ''' <summary>
    ''' Clearing all three grids on a tab click keeps a stale selection from being picked up by the
    ''' smoothing and end-edit code.
    ''' </summary>
    Private Sub tcTab_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tcTab.Click
        xGrid.ClearSelection()
        yGrid.ClearSelection()
        grid.ClearSelection()
    End Sub

    ''' <summary>
    ''' Paints each tab caption centred in its bounds, bold for the selected tab and regular
    ''' otherwise; the font made for each draw is disposed at the end of the call.
    ''' </summary>
    Private Sub tcTab_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles tcTab.DrawItem
        Dim tabs As TabControl
        Dim rectCaption As System.Drawing.Rectangle
        Dim fontCaption As System.Drawing.Font

        Dim sf As System.Drawing.StringFormat = New System.Drawing.StringFormat

        tabs = CType(sender, TabControl)

        sf.Alignment = StringAlignment.Center
        sf.LineAlignment = StringAlignment.Center

        With tabs
            Dim caption As String = CStr(.TabPages(e.Index).Text)
            rectCaption = New Rectangle(e.Bounds.Left, e.Bounds.Top, _
                                        e.Bounds.Width, e.Bounds.Height)
            ' State is compared for equality with Selected, so a tab whose state combines Selected
            ' with other flags is drawn regular.
            If (e.State = DrawItemState.Selected) Then

                fontCaption = New System.Drawing.Font(.Font, FontStyle.Bold)
                e.Graphics.DrawString(caption, fontCaption, Brushes.Black, _
                                      rectCaption, sf)
            Else
                fontCaption = New System.Drawing.Font(.Font, FontStyle.Regular)
                e.Graphics.DrawString(caption, fontCaption, Brushes.Black, _
                              rectCaption, sf)
            End If
            fontCaption.Dispose()

        End With

    End Sub

    ''' <summary>
    ''' Builds the Set Point tab: the 8×8 table in frame(0), xGrid in frame(1), yGrid in frame(2),
    ''' the two axis type combos and the auto-fill box. It then loads values and colours while
    ''' layout is suspended.
    ''' </summary>
    Private Sub setupDesiredTab()
        Me.SuspendLayout()

        Me.frame(0) = New MyFrameBox
        Me.desiredTab.Controls.Add(Me.frame(0))
        If frmGlobal.engineData.tcType = frmGlobal.TC_TYPE_RATE Then
            ' Initial caption only; setupLabels later sets frame(0) text again, with units from
            ' systemDistanceType for the rate type.
            Me.frame(0).Text = "Desired Rate of Change (ft/sec/sec)"
        ElseIf frmGlobal.engineData.tcType = frmGlobal.TC_TYPE_SLIP Then
            Me.frame(0).Text = "Desired Percent Slip (%)"
        End If
        Me.frame(1) = New MyFrameBox
        Me.desiredTab.Controls.Add(Me.frame(1))
        Me.frame(1).Text = "y Axis"

        Me.frame(2) = New MyFrameBox
        Me.desiredTab.Controls.Add(Me.frame(2))
        Me.frame(2).Text = "x Axis"

        Dim i, j As Integer
        Dim rowSize, colSize As Single

        'grid
        Me.grid = New MyOtherDataGridView
        Me.frame(0).Controls.Add(Me.grid)
        With Me.grid
            .RowCount = 8
            .ColumnCount = 8
            .RowHeadersVisible = False
            .ColumnHeadersVisible = False
            .ClearSelection()
        End With

        'convert it to the size needed
        rowSize = Me.grid.Rows(0).Height
        colSize = 50
        ' Eight 50 px columns plus 8 px for borders gives a width of 408; height is eight default
        ' rows plus 8 px.
        Me.grid.Size = New Point(CInt(colSize * 8 + 8), CInt(rowSize * 8 + 8))

        For i = 0 To Me.grid.ColumnCount - 1
            Me.grid.Columns(i).Width = CInt(colSize)
            For j = 0 To Me.grid.RowCount - 1
                Me.grid.Item(i, j).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                Me.grid.Item(i, j).Style.Format = "F0"
            Next j
        Next i

        ''setup xgrid
        Me.xGrid = New MyOtherDataGridView
        Me.frame(1).Controls.Add(Me.xGrid)

        With Me.xGrid
            .RowCount = 8
            .ColumnCount = 1
            .RowHeadersVisible = False
            .ColumnHeadersVisible = False
            .ScrollBars = ScrollBars.None
            .ClearSelection()
        End With

        rowSize = Me.xGrid.Rows(0).Height
        colSize = 105
        'convert it to the size needed
        Me.xGrid.Size = New Point(CInt(colSize + 5), CInt(rowSize * 8 + 8))

        For i = 0 To Me.xGrid.ColumnCount - 1
            Me.xGrid.Columns(i).Width = CInt(colSize)
            For j = 0 To Me.xGrid.RowCount - 1
                Me.xGrid.Item(i, j).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                Me.xGrid.Item(i, j).Style.Format = "F0"
            Next j
        Next i

        ''setup ygrid
        Me.yGrid = New MyOtherDataGridView
        Me.frame(2).Controls.Add(Me.yGrid)
        With Me.yGrid
            .RowCount = 1
            .ColumnCount = 8
            .RowHeadersVisible = False
            .ColumnHeadersVisible = False
            .ScrollBars = ScrollBars.None
            .ClearSelection()
        End With


        ' yGrid height is derived from xGrid's default row height; both grids are new, so the
        ' default heights match.
        rowSize = Me.xGrid.Rows(0).Height
        colSize = 50
        'convert it to the size needed
        Me.yGrid.Size = New Point(CInt(colSize * 8 + 8), CInt(rowSize + 8))

        For i = 0 To Me.yGrid.ColumnCount - 1
            Me.yGrid.Columns(i).Width = CInt(colSize)

            For j = 0 To Me.yGrid.RowCount - 1
                Me.yGrid.Item(i, j).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                Me.yGrid.Item(i, j).Style.Format = "F0"
            Next j
        Next i

        'Location
        Me.grid.Location = New System.Drawing.Point(10, 45)
        Me.xGrid.Location = New System.Drawing.Point(10, 45)
        Me.yGrid.Location = New System.Drawing.Point(10, 20)
        Me.frame(1).Location = New System.Drawing.Point(10, 10)

        ' Order matters: frame(0) is sized from grid, frame(1) takes frame(0)'s height, and only
        ' then can frame(0) be moved right of frame(1) and frame(2) placed below it.
        Me.frame(0).Size = New Point(CInt(Me.grid.Width + 25), CInt(Me.grid.Bottom + 10))
        Me.frame(1).Size = New Point(200, CInt(Me.frame(0).Height))
        Me.frame(0).Location = New System.Drawing.Point(CInt(Me.frame(1).Right + 10), 10)
        ' xGrid is widened to fill its frame, and its single column is kept 5 px narrower than the
        ' grid so no horizontal scroll bar appears.
        Me.xGrid.Width = CInt(Me.frame(1).Width - 20)
        Me.xGrid.Columns(0).Width = CInt(xGrid.Width - 5)
        Me.frame(2).Location = New System.Drawing.Point(CInt(Me.frame(0).Left), CInt(Me.frame(0).Bottom + 10))
        Me.frame(2).Size = New Point(CInt(Me.frame(0).Width), CInt(rowSize + 70))

        'Type
        For i = 0 To 1
            ' Items come from tcDesiredTypeArray in order, so a combo index equals the axis type
            ' code stored in xType or yType.
            Me.typeCombo(i) = New MyComboBox
            Me.typeCombo(i).Items.Clear()
            Me.typeCombo(i).MyFormatFlag = TextFormatFlags.HorizontalCenter
            Me.typeCombo(i).Tag = i
            For j = 0 To UBound(frmGlobal.tcDesiredTypeArray)
                Me.typeCombo(i).Items.Add(frmGlobal.tcDesiredTypeArray(j))
            Next j
        Next i
        Me.typeCombo(0).Width = CInt(Me.frame(1).Width - 20)
        Me.typeCombo(1).Width = Me.typeCombo(0).Width


        ' Handlers are attached before updateValues selects the stored types; setupFlag is still
        ' True then, so those selections change nothing.
        AddHandler Me.typeCombo(0).SelectedIndexChanged, AddressOf typeComboSelectedIndexChanged
        AddHandler Me.typeCombo(1).SelectedIndexChanged, AddressOf typeComboSelectedIndexChanged


        'center the pulldown combo boxes
        Me.frame(1).Controls.Add(Me.typeCombo(0))
        Me.typeCombo(0).Location = New System.Drawing.Point(10, 20)
        Me.frame(2).Controls.Add(Me.typeCombo(1))
        ' Centres the combo under yGrid: with a 428 px frame and a 180 px combo, it starts at 214
        ' - 90 = 124.
        Me.typeCombo(1).Location = New System.Drawing.Point(CInt((Me.frame(2).Width / 2) - (Me.typeCombo(1).Width / 2)), Me.yGrid.Top + Me.yGrid.Height + 10)

        'wire up the grids so we know which has focus
        AddHandler Me.grid.GotFocus, AddressOf gridGotFocus
        ' Tracks which grid was last focused so Smooth knows which selection to use; each handler
        ' also clears the other grids' selections.
        AddHandler Me.xGrid.GotFocus, AddressOf xgridGotFocus
        AddHandler Me.yGrid.GotFocus, AddressOf ygridGotFocus

        'setup af frame
        Me.afFrame = New MyFrameBox
        desiredTab.Controls.Add(Me.afFrame)
        Me.afFrame.Text = "Auto Fill"
        ' The auto-fill box sits under frame(1) and matches frame(2)'s height, so it lines up with
        ' the x Axis frame on the right.
        Me.afFrame.Location = New System.Drawing.Point(frame(1).Left, frame(1).Bottom + 10)
        Me.afFrame.Size = New Point(Me.frame(1).Width, Me.frame(2).Height)

        'setup the buttons
        For i = 0 To 1
            Me.afButton(i) = New Button
            Me.afFrame.Controls.Add(Me.afButton(i))
            With Me.afButton(i)
                .AutoSize = True
                .Font = New System.Drawing.Font("Arial", frmGlobal.fontSize8, CType(FontStyle.Regular, FontStyle))
                ' Tag 0 (button captioned "y Axis") fills xArray and Tag 1 (captioned "x Axis")
                ' fills yArray in afbuttonClick.
                .Tag = i
                AddHandler Me.afButton(i).Click, AddressOf afbuttonClick
            End With

            'setup the text boxes
            Me.afText(i) = New MyTextBox
            Me.afFrame.Controls.Add(Me.afText(i))
            With Me.afText(i)
                .Font = New System.Drawing.Font("Arial", frmGlobal.fontSize8, CType(FontStyle.Regular, FontStyle))
                .TextAlign = HorizontalAlignment.Center
                .myMaxValue = 30000
                .myMinValue = -30000
            End With

            'setup the labels
            Me.afLabel(i) = New Label
            Me.afFrame.Controls.Add(Me.afLabel(i))
            With Me.afLabel(i)
                .AutoSize = True
                .Font = New System.Drawing.Font("Arial", frmGlobal.fontSize8, CType(FontStyle.Regular, FontStyle))
            End With
        Next i
        ' afText(0) is the Max value and afText(1) the Min value read by afbuttonClick; they start
        ' at 100.0 and 0.0.
        Me.afLabel(0).Text = "Max"
        Me.afLabel(1).Text = "Min"
        Me.afButton(0).Text = "y Axis"
        Me.afButton(1).Text = "x Axis"

        'resize
        Me.afButton(0).Width = 40
        Me.afButton(1).Width = 40
        Me.afText(0).Width = 65
        Me.afText(1).Width = 65

        'set the default values
        Me.afText(0).Text = "100.0"
        Me.afText(1).Text = "0.0"

        'move stuff to corrent locations
        Me.afLabel(0).Location = New System.Drawing.Point(10, 15)
        Me.afLabel(1).Location = New System.Drawing.Point(10, 40)
        Me.afButton(0).Location = New System.Drawing.Point(10, 60)
        Me.afButton(1).Location = New System.Drawing.Point(CInt(Me.afButton(0).Right + 10), 60)
        Me.afText(0).Location = New System.Drawing.Point(60, CInt(15 - frmGlobal.LabelToTextBoxOffset))
        Me.afText(1).Location = New System.Drawing.Point(60, CInt(40 - frmGlobal.LabelToTextBoxOffset))

        ' After the grids are filled and coloured, the default first-cell selection of each grid
        ' is cleared so nothing appears selected.
        updateValues()
        setupGridEnables()
        Me.xGrid.ClearSelection()
        Me.yGrid.ClearSelection()
        Me.grid.ClearSelection()

        Me.yGrid.Visible = True
        Me.xGrid.Visible = True
        Me.grid.Visible = True

        Me.ResumeLayout()

    End Sub

    ''' <summary>
    ''' Turns a raw axis value into display text for its axis type: RPM as whole numbers, wheel
    ''' speeds divided by 10, TPS as percent, MAP through EcuUnitsToPressure and analog inputs as
    ''' volts with two decimals. Unrecognised types give "TBD".
    ''' </summary>
    Private Function decodeEcuData(ByVal data As Int16, ByVal dataType As Byte) As String
        Dim tempString As String = ""
        Dim tempSingle As Single

        Select Case dataType
            Case frmGlobal.TC_DESIRED_TYPE_RPM
                tempString = data.ToString("F0")
            Case frmGlobal.TC_DESIRED_TYPE_DRIVEN_WHEEL
                ' Wheel speeds are stored in tenths, so 125 becomes "12.5", matching the ×10 in
                ' adjusttcXYArray and tcPickValue.
                Dim tempDouble As Double = data / 10
                tempString = tempDouble.ToString("F1")
            Case frmGlobal.TC_DESIRED_TYPE_NON_DRIVEN_WHEEL
                Dim tempDouble As Double = data / 10
                tempString = tempDouble.ToString("F1")
            Case frmGlobal.TC_DESIRED_TYPE_TPS
                tempSingle = frmGlobal.EcuUnitsToPercent(data)
                tempString = tempSingle.ToString("F1")
            Case frmGlobal.TC_DESIRED_TYPE_MAP
                tempSingle = frmGlobal.EcuUnitsToPressure(data)
                tempString = tempSingle.ToString("F1")
            Case frmGlobal.TC_DESIRED_TYPE_ANALOG_1 To frmGlobal.PWM_TYPE_ANALOG_7
                tempSingle = frmGlobal.EcuUnitsToVolts(data)
                tempString = tempSingle.ToString("F2")
            Case frmGlobal.TC_DESIRED_TYPE_ANALOG_8
                tempSingle = frmGlobal.EcuUnitsToVolts(data)
                tempString = tempSingle.ToString("F2")
            Case Else
                tempString = "TBD"
        End Select
        decodeEcuData = tempString
    End Function
    ''' <summary>
    ''' Colours every cell of the three table grids Aquamarine when traction control is enabled and
    ''' DISABLE_COLOR otherwise; end-edit handlers restore the same colours after the white edit
    ''' colour.
    ''' </summary>
    Private Sub setupGridEnables()
        Dim backColor As Color
        Dim i, j As Integer
        If frmGlobal.engineData.tcEnable > 0 Then
            backColor = Color.Aquamarine
        Else
            backColor = frmGlobal.DISABLE_COLOR
        End If

        For i = 0 To Me.grid.ColumnCount - 1
            For j = 0 To Me.grid.RowCount - 1
                Me.grid.Item(i, j).Style.BackColor = backColor
            Next j
        Next i

        For i = 0 To Me.xGrid.ColumnCount - 1
            For j = 0 To Me.xGrid.RowCount - 1
                Me.xGrid.Item(i, j).Style.BackColor = backColor
            Next j
        Next i

        For i = 0 To Me.yGrid.ColumnCount - 1
            For j = 0 To Me.yGrid.RowCount - 1
                Me.yGrid.Item(i, j).Style.BackColor = backColor
            Next j
        Next i
    End Sub
    ''' <summary>
    ''' Clears the other two grids' selections so only one grid shows a selection, and records the
    ''' main grid for Smooth.
    ''' </summary>
    Private Sub gridGotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.xGrid.ClearSelection()
        Me.yGrid.ClearSelection()
        gridWithFocus = MAIN_GRID
    End Sub
    Private Sub xgridGotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.grid.ClearSelection()
        Me.yGrid.ClearSelection()
        gridWithFocus = X_GRID
    End Sub
    Private Sub ygridGotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.xGrid.ClearSelection()
        Me.grid.ClearSelection()
        gridWithFocus = Y_GRID
    End Sub
    ''' <summary>
    ''' Replaces one axis with eight evenly spaced default breakpoints for the given type. myAxis 0
    ''' is xArray, stored in descending order; any other value is yArray, stored ascending. For RPM,
    ''' yArray becomes 0, 1000 … 7000 and xArray 7000, 6000 … 0.
    ''' </summary>
    Private Sub setupDefaultAxis(ByVal myType As Byte, ByVal myAxis As Byte)
        ' The array has nine slots but only indices 0 to 7 are filled and copied.
        Dim data() As Short = New Short(8) {}
        Dim i As Integer
        Dim max As Byte = 7

        For i = 0 To max
            Select Case myType
                Case frmGlobal.TC_DESIRED_TYPE_RPM
                    data(i) = CShort(1000 * i)
                Case frmGlobal.TC_DESIRED_TYPE_DRIVEN_WHEEL
                    data(i) = CShort(i * 10)
                Case frmGlobal.TC_DESIRED_TYPE_NON_DRIVEN_WHEEL
                    data(i) = CShort(i * 10)
                Case frmGlobal.TC_DESIRED_TYPE_TPS
                    ' TPS steps are 100/7 percent, so the eight points run 0, about 14.29, about
                    ' 28.57 … 100.
                    data(i) = frmGlobal.PercentToEcuUnits(CSng((100 / max) * i))
                Case frmGlobal.TC_DESIRED_TYPE_MAP
                    ' The MAP range tops out at 14.7 when systemPressureType is 0 and at 101
                    ' otherwise, split into seven equal steps.
                    If frmGlobal.engineData.systemPressureType = 0 Then
                        data(i) = frmGlobal.PressureToEcuUnits(CSng((14.7 / max) * i))
                    Else
                        data(i) = frmGlobal.PressureToEcuUnits(CSng((101 / max) * i))
                    End If
                Case frmGlobal.TC_DESIRED_TYPE_ANALOG_1 To frmGlobal.TC_DESIRED_TYPE_ANALOG_7
                    data(i) = CShort(frmGlobal.VoltsToEcuUnits(CSng((i / max) * 5), 5))
                Case frmGlobal.TC_DESIRED_TYPE_ANALOG_8
                    data(i) = CShort(frmGlobal.VoltsToEcuUnits(CSng((i / max) * 22), 22))
                Case Else
                    data(i) = CShort(i * 10)
            End Select
        Next

        'load the data into the array
        For i = 0 To max
            If myAxis = 0 Then
                ' Reversing with max - i keeps xArray descending, which is the order
                ' adjusttcXYArray checks for the x axis.
                frmGlobal.engineData.tcDesiredArray.xArray(i) = data(max - i)
            Else
                'y i = unchanged
                frmGlobal.engineData.tcDesiredArray.yArray(i) = data(i)
            End If
        Next i

    End Sub
    ''' <summary>
    ''' Shared by both axis type combos, so it checks each axis. A changed type resets that axis to
    ''' defaults, because the old raw breakpoints mean different quantities under a new type. The
    ''' table values themselves are not changed.
    ''' </summary>
    Private Sub typeComboSelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Me.setupFlag = False Then
            If frmGlobal.engineData.tcDesiredArray.xType <> Me.typeCombo(0).SelectedIndex Then
                frmGlobal.engineData.tcDesiredArray.xType = CByte(Me.typeCombo(0).SelectedIndex)
                setupDefaultAxis(frmGlobal.engineData.tcDesiredArray.xType, 0)
                updateValues()
                frmEthernet.WriteTractionControl()
            End If
            If frmGlobal.engineData.tcDesiredArray.yType <> Me.typeCombo(1).SelectedIndex Then
                frmGlobal.engineData.tcDesiredArray.yType = CByte(Me.typeCombo(1).SelectedIndex)
                setupDefaultAxis(frmGlobal.engineData.tcDesiredArray.yType, 1)
                updateValues()
                frmEthernet.WriteTractionControl()
            End If
        End If
    End Sub

    'main grid
    Private Sub Grid_CellBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles grid.CellBeginEdit
        'background color
        Me.grid.Item(e.ColumnIndex, e.RowIndex).Style.BackColor = Color.White
        ' The selection is captured when editing starts so CellEndEdit knows which rectangle of
        ' cells should receive the typed value.
        FindMaxMinSelectedRegion()
    End Sub
    ''' <summary>
    ''' Applies the committed value to every cell of the selection rectangle captured at begin-edit,
    ''' stores each through adjustTcArray, shows the stored result and calls WriteTractionControl
    ''' once. Nothing is stored when the edit was cancelled with Escape.
    ''' </summary>
    Private Sub Grid_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grid.CellEndEdit
        Dim i, j As Integer
        Dim mySingle As Single
        Dim myBackColor As Color
        Dim myBool As Boolean
        Dim myAdjustValue As Single

        'set the background color
        If frmGlobal.engineData.tcEnable > 0 Then
            myBackColor = Color.Aquamarine
        Else
            myBackColor = frmGlobal.DISABLE_COLOR
        End If

        Me.grid.Item(e.ColumnIndex, e.RowIndex).Style.BackColor = myBackColor

        ' myEscKeyPressedFlag on MyOtherDataGridView marks a cancelled edit; in that case only the
        ' colour is restored.
        If Me.grid.myEscKeyPressedFlag = False Then
            'use the no value change from user entry
            'Must do as a single entry in case of a change on the main grid
            'To be consistant we'll do the x and y grids the same
            Try
                ' Text that does not convert falls back to the edited cell's stored value, which is
                ' put back in that cell only.
                mySingle = CSng(Me.grid.Item(e.ColumnIndex, e.RowIndex).Value)
            Catch
                mySingle = ecuUnitsToTc(frmGlobal.engineData.tcDesiredArray.array(e.ColumnIndex, e.RowIndex))
                Me.selectedRowMin = e.RowIndex : Me.selectedRowMax = e.RowIndex : Me.selectedColMin = e.ColumnIndex : Me.selectedColMax = e.ColumnIndex
            End Try

            ' With columns 2–4 and rows 1–2 selected, the same value is stored into all six cells.
            For j = Me.selectedRowMin To Me.selectedRowMax
                For i = Me.selectedColMin To Me.selectedColMax
                    myAdjustValue = Me.adjustTcArray(mySingle, i, j)
                    ' The cell shows the value converted back from stored units, so rounding or
                    ' clamping made by adjustTcArray is visible right away.
                    Me.grid.Item(i, j).Value = ecuUnitsToTc(CShort(myAdjustValue)).ToString("F1")
                Next i
            Next j
            myBool = frmEthernet.WriteTractionControl()
        End If
    End Sub

    ''' <summary>
    ''' Clamps a display value to 0–3000, converts it with tcToEcuUnits for the current tcType,
    ''' stores it in the table at (col, row) and returns the stored raw value.
    ''' </summary>
    Private Function adjustTcArray(ByVal Value As Single, ByVal col As Integer, ByVal row As Integer) As Short
        Dim tmpShort As Short

        If Value > 3000 Then Value = 3000
        If Value < 0 Then Value = 0
        tmpShort = Me.tcToEcuUnits(Value)
        frmGlobal.engineData.tcDesiredArray.array(col, row) = tmpShort
        Return tmpShort

    End Function
    ''' <summary>
    ''' Computes the row and column bounds over all selected cells of grid, not only contiguous
    ''' ones, so a scattered selection becomes its bounding rectangle. With no selection the
    ''' previous bounds are kept.
    ''' </summary>
    Private Sub FindMaxMinSelectedRegion()
        Dim i, iTemp As Integer
        Dim numSelectedCells As Integer

        numSelectedCells = Me.grid.GetCellCount(DataGridViewElementStates.Selected)
        If numSelectedCells Then
            Me.selectedRowMax = Me.grid.SelectedCells(0).RowIndex
            Me.selectedRowMin = Me.grid.SelectedCells(0).RowIndex
            Me.selectedColMax = Me.grid.SelectedCells(0).ColumnIndex
            Me.selectedColMin = Me.grid.SelectedCells(0).ColumnIndex
            If numSelectedCells >= 2 Then
                For i = 1 To numSelectedCells - 1
                    iTemp = Me.grid.SelectedCells(i).RowIndex
                    If Me.selectedRowMax < iTemp Then Me.selectedRowMax = iTemp
                    If Me.selectedRowMin > iTemp Then Me.selectedRowMin = iTemp
                    iTemp = Me.grid.SelectedCells(i).ColumnIndex
                    If Me.selectedColMax < iTemp Then Me.selectedColMax = iTemp
                    If Me.selectedColMin > iTemp Then Me.selectedColMin = iTemp
                Next
            End If
        End If

    End Sub
    ''' <summary>
    ''' Same as FindMaxMinSelectedRegion for xGrid, but only the row bounds are updated, since xGrid
    ''' has one column.
    ''' </summary>
    Private Sub FindMaxMinSelectedRegionX()
        Dim i, iTemp As Integer
        Dim numSelectedCells As Integer

        numSelectedCells = Me.xGrid.GetCellCount(DataGridViewElementStates.Selected)
        If numSelectedCells Then
            Me.selectedRowMax = Me.xGrid.SelectedCells(0).RowIndex
            Me.selectedRowMin = Me.xGrid.SelectedCells(0).RowIndex
            If numSelectedCells >= 2 Then
                For i = 1 To numSelectedCells - 1
                    iTemp = Me.xGrid.SelectedCells(i).RowIndex
                    If Me.selectedRowMax < iTemp Then Me.selectedRowMax = iTemp
                    If Me.selectedRowMin > iTemp Then Me.selectedRowMin = iTemp
                Next
            End If
        End If

    End Sub
    'toolbar
    Private Sub menuSmooth_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuSmooth.Click
        Smooth()
    End Sub
    ''' <summary>
    ''' Linearly interpolates the selection of the focused grid between its end values, stores the
    ''' results, calls WriteTractionControl and reloads the grids.
    ''' </summary>
    Public Sub Smooth()
        Dim myBool As Boolean
        Dim i As Integer

        Select Case Me.gridWithFocus
            Case frmTractionControl.NO_GRID
                MsgBox("No grid")
            Case frmTractionControl.MAIN_GRID
                ' One selected row is smoothed along its columns and one selected column along its
                ' rows. A rectangle has its top and bottom rows smoothed first, and then each
                ' column between them.
                Me.FindMaxMinSelectedRegion()
                'If only one row, smooth on the columns
                If Me.selectedRowMax = Me.selectedRowMin Then
                    Me.SmoothRow(Me.selectedRowMax, Me.selectedColMin, Me.selectedColMax)
                ElseIf Me.selectedColMax = Me.selectedColMin Then
                    Me.SmoothCol(Me.selectedColMax, Me.selectedRowMin, Me.selectedRowMax)
                Else
                    Me.SmoothRow(Me.selectedRowMin, Me.selectedColMin, Me.selectedColMax)
                    Me.SmoothRow(Me.selectedRowMax, Me.selectedColMin, Me.selectedColMax)
                    ' Columns are only smoothed when rows lie between the two edge rows.
                    ' updateValues first refreshes the grid text, since SmoothCol reads its end
                    ' points from the displayed cells and the edge rows were changed only in
                    ' engineData.
                    If Me.selectedRowMin + 1 < Me.selectedRowMax Then
                        updateValues()
                        For i = Me.selectedColMin To Me.selectedColMax
                            Me.SmoothCol(i, Me.selectedRowMin, Me.selectedRowMax)
                        Next i
                    End If
                End If


                ' Written once after all cells of the region are stored, not per cell.
                myBool = frmEthernet.WriteTractionControl()

                updateValues()

            Case frmTractionControl.X_GRID
                Me.FindMaxMinSelectedRegionX()
                Me.SmoothX(Me.selectedRowMin, Me.selectedRowMax)
                myBool = frmEthernet.WriteTractionControl()

                updateValues()

            Case frmTractionControl.Y_GRID
                Me.FindMaxMinSelectedRegionY()
                Me.SmoothY(Me.selectedColMin, Me.selectedColMax)
                myBool = frmEthernet.WriteTractionControl()

                updateValues()

            Case Else
                MsgBox("Unknown ")
        End Select
    End Sub
    ''' <summary>
    ''' Replaces the cells of one column from rowMin to rowMax with a straight line between the
    ''' displayed end values. A single-row range does nothing.
    ''' </summary>
    Private Sub SmoothCol(ByVal col As Integer, ByVal rowMin As Integer, ByVal rowMax As Integer)
        Dim mySmoothVal As Single
        Dim myStartVal As Single
        Dim tempSmooth As Single
        Dim tempInt As Integer
        Dim i As Integer

        ' For end values 10 at row 0 and 24 at row 7, the step is 14/7 = 2, giving 10, 12 … 24,
        ' each stored through adjustTcArray.
        tempInt = rowMax - rowMin
        If tempInt <> 0 Then
            tempSmooth = CSng(Me.grid.Item(col, rowMax).Value)
            myStartVal = CSng(Me.grid.Item(col, rowMin).Value)
            'linearize
            mySmoothVal = (tempSmooth - myStartVal) / tempInt
            For i = rowMin To rowMax
                tempSmooth = myStartVal + mySmoothVal * (i - rowMin)
                adjustTcArray(tempSmooth, col, i)
            Next i
        End If
    End Sub
    ''' <summary>
    ''' Same straight-line fill as SmoothCol, across one row from colMin to colMax.
    ''' </summary>
    Private Sub SmoothRow(ByVal row As Integer, ByVal colMin As Integer, ByVal colMax As Integer)
        Dim mySmoothVal As Single
        Dim myStartVal As Single
        Dim tempSmooth As Single
        Dim tempInt As Integer
        Dim i As Integer

        tempInt = colMax - colMin
        If tempInt <> 0 Then
            tempSmooth = CSng(Me.grid.Item(colMax, row).Value)
            myStartVal = CSng(Me.grid.Item(colMin, row).Value)
            'linearize
            mySmoothVal = (tempSmooth - myStartVal) / tempInt
            For i = colMin To colMax
                tempSmooth = myStartVal + mySmoothVal * (i - colMin)
                adjustTcArray(tempSmooth, i, row)
            Next i
        End If
    End Sub


    'xGrid
    Private Sub SmoothX(ByVal rowMin As Integer, ByVal rowMax As Integer)
        Dim myOut As Single
        Dim myStartVal As Single
        Dim mySmoothVal As Single
        Dim tempInt As Integer
        Dim i As Integer

        ' Straight-line fill of xGrid rows from the displayed end values; overRideCheck is True so
        ' intermediate cells are stored even while neighbours still hold old, out-of-order values.
        tempInt = rowMax - rowMin
        If tempInt <> 0 Then
            myOut = CSng(Me.xGrid.Item(0, rowMax).Value)
            myStartVal = CSng(Me.xGrid.Item(0, rowMin).Value)
            mySmoothVal = (myOut - myStartVal) / tempInt 'spread between end points
            For i = rowMin To rowMax
                myOut = myStartVal + mySmoothVal * (i - rowMin)
                adjusttcXYArray(myOut, i, True, True)
            Next i
        End If
    End Sub
    ''' <summary>
    ''' Straight-line fill across yGrid columns, storing into yArray with the ordering check
    ''' skipped.
    ''' </summary>
    Private Sub SmoothY(ByVal colMin As Integer, ByVal colMax As Integer)
        Dim myOut As Single
        Dim myStartVal As Single
        Dim mySmoothVal As Single
        Dim tempInt As Integer
        Dim j As Integer

        tempInt = colMax - colMin
        If tempInt <> 0 Then
            myOut = CSng(Me.yGrid.Item(colMax, 0).Value)
            myStartVal = CSng(Me.yGrid.Item(colMin, 0).Value)
            mySmoothVal = (myOut - myStartVal) / tempInt 'spread between end points
            For j = colMin To colMax
                myOut = myStartVal + mySmoothVal * (j - colMin)
                adjusttcXYArray(myOut, j, False, True)
            Next j
        End If
    End Sub

    ''' <summary>
    ''' Converts one axis value in display units to raw units for that axis's type, clamping it to
    ''' the type's range. flag True targets xArray and False yArray. The value is stored only when
    ''' it keeps the axis strictly ordered against its neighbours, or when overRideCheck is set;
    ''' otherwise a message is shown and the array is unchanged.
    ''' </summary>
    Private Sub adjusttcXYArray(ByVal value As Single, ByVal index As Integer, ByVal flag As Boolean, Optional ByVal overRideCheck As Boolean = False)
        Debug.Print("AdjustXY")
        Dim axisType As Byte
        Dim myInt As Short
        Dim myMax As Byte
        Dim rangeFlag As Boolean

        If flag = True Then
            axisType = frmGlobal.engineData.tcDesiredArray.xType
        Else
            axisType = frmGlobal.engineData.tcDesiredArray.yType
        End If

        ' Each type has its own clamp before conversion: TPS 0–100, RPM 0–30000, wheel speeds
        ' 0–3000, analog 0–5 V or 0–22 V, MAP 0–200.
        Select Case axisType
            Case frmGlobal.TC_DESIRED_TYPE_TPS
                If value > 100 Then value = 100
                If value < 0 Then value = 0
                myInt = frmGlobal.PercentToEcuUnits(value)
            Case frmGlobal.TC_DESIRED_TYPE_RPM
                If value > 30000 Then value = 30000
                If value < 0 Then value = 0
                myInt = CShort(value)
            Case frmGlobal.TC_DESIRED_TYPE_NON_DRIVEN_WHEEL
                If value > 3000 Then value = 3000
                If value < 0 Then value = 0
                ' Wheel speeds are stored in tenths, so 12.5 becomes 125.
                myInt = CShort(value * 10)
            Case frmGlobal.TC_DESIRED_TYPE_DRIVEN_WHEEL
                If value > 3000 Then value = 3000
                If value < 0 Then value = 0
                myInt = CShort(value * 10)
            Case frmGlobal.TC_DESIRED_TYPE_ANALOG_1 To frmGlobal.PWM_TYPE_ANALOG_7
                If value > 5 Then value = 5
                If value < 0 Then value = 0
                myInt = CShort(frmGlobal.VoltsToEcuUnits(value, 5))
            Case frmGlobal.TC_DESIRED_TYPE_ANALOG_8
                If value > 22 Then value = 22
                If value < 0 Then value = 0
                myInt = CShort(frmGlobal.VoltsToEcuUnits(value, 22))
            Case frmGlobal.TC_DESIRED_TYPE_MAP
                If value < 0 Then value = 0
                If value > 200 Then value = 200
                myInt = CShort(frmGlobal.PressureToEcuUnits(value))
            Case Else
                myInt = 0
                MsgBox("AdjustPwmXY: Undefined Case " & CStr(axisType))
        End Select

        rangeFlag = False
        ' The last index is taken from xArray and used for both axes.
        myMax = CByte(UBound(frmGlobal.engineData.tcDesiredArray.xArray))
        ' xArray must strictly decrease with index. With 7000, 6000, 5000, a new index 1 value of
        ' 6500 passes (below 7000, above 5000), but 7500 or 5000 is rejected.
        If flag = True Then
            'X Grid
            If index = 0 Then
                'must be less then the value next to it
                If myInt > frmGlobal.engineData.tcDesiredArray.xArray(1) Then
                    rangeFlag = True
                End If
            ElseIf index = myMax Then
                If myInt < frmGlobal.engineData.tcDesiredArray.xArray(myMax - 1) Then
                    rangeFlag = True
                End If
            Else
                If (myInt < frmGlobal.engineData.tcDesiredArray.xArray(index - 1)) And (myInt > frmGlobal.engineData.tcDesiredArray.xArray(index + 1)) Then
                    rangeFlag = True
                End If
            End If

            ' With overRideCheck the value is stored unchecked; auto-fill and smoothing use this
            ' while writing a whole axis in order.
            If (rangeFlag = True) Or (overRideCheck = True) Then
                frmGlobal.engineData.tcDesiredArray.xArray(index) = myInt
                Debug.Print("Y tmpInt " & CInt(myInt))
            Else
                frmMain.myMsgBox("Y axis must be decreasing", myMsgBoxType.Ok)
            End If

        Else
            'Y Grid
            If index = 0 Then
                'must be less then the value next to it
                If myInt < frmGlobal.engineData.tcDesiredArray.yArray(1) Then
                    rangeFlag = True
                End If
            ElseIf index = myMax Then
                If myInt > frmGlobal.engineData.tcDesiredArray.yArray(myMax - 1) Then
                    rangeFlag = True
                End If
            Else
                If (myInt > frmGlobal.engineData.tcDesiredArray.yArray(index - 1)) And (myInt < frmGlobal.engineData.tcDesiredArray.yArray(index + 1)) Then
                    rangeFlag = True
                End If
            End If

            ' yArray must strictly increase with index: index 0 below yArray(1), the last above
            ' its left neighbour, others strictly between their neighbours.
            If (rangeFlag = True) Or (overRideCheck = True) Then
                frmGlobal.engineData.tcDesiredArray.yArray(index) = myInt
            Else
                frmMain.myMsgBox("X axis must be increasing", myMsgBoxType.Ok)
            End If

        End If

        ' Redraws the 3D surface on every stored or rejected axis edit while that graph is
        ' visible.
        If frmGlobal.frm3dGraph.Visible = True Then
            'update3d
            Debug.Print("drawSurface")
            frmGlobal.frm3dGraph.DrawSurface()
        End If

    End Sub


    'yGrid
    Private Sub FindMaxMinSelectedRegionY()
        ' Same as FindMaxMinSelectedRegion for yGrid, updating only the column bounds since yGrid
        ' has one row.
        Dim i, iTemp As Integer
        Dim numSelectedCells As Integer

        numSelectedCells = Me.yGrid.GetCellCount(DataGridViewElementStates.Selected)
        If numSelectedCells Then
            Me.selectedColMax = Me.yGrid.SelectedCells(0).ColumnIndex
            Me.selectedColMin = Me.yGrid.SelectedCells(0).ColumnIndex
            If numSelectedCells >= 2 Then
                For i = 1 To numSelectedCells - 1
                    iTemp = Me.yGrid.SelectedCells(i).ColumnIndex
                    If Me.selectedColMax < iTemp Then Me.selectedColMax = iTemp
                    If Me.selectedColMin > iTemp Then Me.selectedColMin = iTemp
                Next
            End If
        End If

    End Sub


    ''' <summary>
    ''' Colours the four table cells at the current lookup indices: True restores Aquamarine, False
    ''' paints red. It then recomputes the cursor position. It does nothing while traction control
    ''' is disabled.
    ''' </summary>
    Private Sub HighlightGrid(ByVal backGroundFlag As Boolean)
        Dim highlightColor As Color
        If frmGlobal.engineData.tcEnable = 0 Then Exit Sub
        Me.SuspendLayout()

        If backGroundFlag = True Then
            highlightColor = Color.Aquamarine
        Else
            highlightColor = Color.Red
        End If

        ' Column is the y lookup index and row the x lookup index, matching the layout of
        ' tcDesiredArray.array in the grid.
        Me.grid.Item(CInt(Me.lookupY1), CInt(Me.lookupX1)).Style.BackColor = highlightColor
        Me.grid.Item(CInt(Me.lookupY1), CInt(Me.lookupX2)).Style.BackColor = highlightColor
        Me.grid.Item(CInt(Me.lookupY2), CInt(Me.lookupX1)).Style.BackColor = highlightColor
        Me.grid.Item(CInt(Me.lookupY2), CInt(Me.lookupX2)).Style.BackColor = highlightColor

        ' The cursor is recomputed here, after each highlight, so it follows the lookup indices
        ' used for the colours.
        Me.updateCursorDot()

        Me.ResumeLayout()


    End Sub
    ''' <summary>
    ''' Finds the table cells around the live axis values. It first un-highlights the previous four
    ''' cells, then scans both axes for the bracketing breakpoints, clamps the upper index to the
    ''' last entry and paints the new four cells red.
    ''' </summary>
    Private Sub tcLookup()
        Dim tempByte As Byte
        Dim i As Integer

        ' Must run before the indices are reset below, so the old highlighted cells are restored
        ' to Aquamarine.
        Me.HighlightGrid(True)

        tempByte = CByte(UBound(frmGlobal.engineData.tcDesiredArray.yArray))

        'X1 is the lower point, X2 is the higher point in the table
        lookupX1 = 0
        lookupX2 = 0
        lookupY1 = 0
        lookupY2 = 0

        ' Live values are in raw units so they compare directly with the stored breakpoints.
        Me.xValue = tcPickValue(frmGlobal.engineData.tcDesiredArray.xType)
        Me.yValue = tcPickValue(frmGlobal.engineData.tcDesiredArray.yType)

        ' yArray rises, so the last breakpoint below yValue wins: with 0, 10 … 70 and yValue 25,
        ' Y1 = 2 and Y2 = 3. xArray falls, so the last breakpoint above xValue wins. A value at or
        ' below the first y point leaves both indices at 0.
        For i = 0 To CInt(tempByte)

            'If the current parameter is less than the high value store the high value 
            'This will end up being the largest x less then rpm   
            If yValue > frmGlobal.engineData.tcDesiredArray.yArray(i) Then
                lookupY1 = CByte(i)
                lookupY2 = CByte(i + 1)
            End If
            If xValue < frmGlobal.engineData.tcDesiredArray.xArray(i) Then
                lookupX1 = CByte(i)
                lookupX2 = CByte(i + 1)
            End If

        Next i

        'Do a error check for high parameter
        'When current load / rpm is higher then any of the x/y parameter then high x/y parameter = high parameter 
        If lookupY2 > tempByte Then lookupY2 = tempByte
        ' When the live value is beyond the last breakpoint, the index past the end (8) is pulled
        ' back to 7, so both bracket indices point at the last cell.
        If lookupX2 > tempByte Then lookupX2 = tempByte

        'never need to convert units for tc
        HighlightGrid(False)

    End Sub

    ''' <summary>
    ''' Computes the pixel position of the live cross inside grid. It anchors on the display
    ''' rectangle of a cell next to the lower bracket cell, then offsets the position by linear
    ''' interpolation between the bracketing breakpoints on each axis.
    ''' </summary>
    Private Sub updateCursorDot()
        Dim myX1 As Byte = CByte(Me.lookupY1 + 1)
        Dim myY1 As Byte = CByte(Me.lookupX1 + 1)

        'left
        Dim colWidth As Single = Me.grid.Columns(2).Width
        'top
        Dim rowHeight As Single = Me.grid.Rows(2).Height

        Dim tempX, tempY As Single, tempZ As Single
        Dim myRectangle As Rectangle
        Dim x1, y1, x2, y2, z1 As Single

        'calculate the upper left corner first
        'approximate to handle values over 8
        tempX = CSng(Me.grid.RowHeadersWidth + colWidth * myX1)
        ' First estimate from header sizes and fixed cell sizes; it is replaced below in every
        ' branch by a position from the displayed cell rectangle.
        tempY = CSng(Me.grid.ColumnHeadersHeight + rowHeight * myY1)

        ' When the cell one past the lower bracket exists, its rectangle is used and the position
        ' backed off by 1.5 column widths; at the last column or row the neighbour before it is
        ' used with a smaller back-off, and the row offset changes sign.
        If (myX1 < Me.grid.RowCount) And (myY1 < Me.grid.ColumnCount) Then
            myRectangle = Me.grid.GetCellDisplayRectangle(CInt(myX1), CInt(myY1), True)
            tempX = CSng(myRectangle.Left + myRectangle.Width - 3 * colWidth / 2)
            tempY = CSng(myRectangle.Top + myRectangle.Height - 1 / 2 * rowHeight)
        ElseIf (myX1 >= Me.grid.ColumnCount) And (myY1 < Me.grid.RowCount) Then
            myRectangle = Me.grid.GetCellDisplayRectangle(myX1 - 1, CInt(myY1), True)
            tempX = CSng(myRectangle.Left + myRectangle.Width - 1 * colWidth / 2)
            tempY = CSng(myRectangle.Top + myRectangle.Height - 1 / 2 * rowHeight)
        ElseIf (myX1 < Me.grid.ColumnCount) And (myY1 >= Me.grid.RowCount) Then
            myRectangle = Me.grid.GetCellDisplayRectangle(CInt(myX1), myY1 - 1, True)
            tempX = CSng(myRectangle.Left + myRectangle.Width - 3 * colWidth / 2)
            tempY = CSng(myRectangle.Top + myRectangle.Height + 1 / 2 * rowHeight)
        Else
            myRectangle = Me.grid.GetCellDisplayRectangle(myX1 - 1, myY1 - 1, True)
            tempX = CSng(myRectangle.Left + myRectangle.Width - 1 * colWidth / 2)
            tempY = CSng(myRectangle.Top + myRectangle.Height + 1 / 2 * rowHeight)
        End If

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        'Calculate the x component 
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        'Note: y1 and y2 are the axis values of the left and the right grid locations
        'x = (z - y1)(colWidth)/(y2 - y1)

        'Z related
        x1 = Me.yValue
        ' Horizontal offset inside the bracket: with y1 20, y2 30, yValue 25 and 50 px columns,
        ' (25 - 20) × 50 / 10 = 25 px. Equal breakpoints, as at the clamped end, give no offset.
        y1 = frmGlobal.engineData.tcDesiredArray.yArray(lookupY1)
        y2 = frmGlobal.engineData.tcDesiredArray.yArray(lookupY2)
        If y1 = y2 Then
            tempZ = 0
        Else
            tempZ = CSng(((x1 - y1) * (colWidth)) / (y2 - y1))
            ' A rectangle at X 0 means the anchor cell was not displayed; the offset is then set
            ' so the position lands 5 px into the grid.
            If myRectangle.X = 0 Then tempZ = -tempX + 5
        End If
        tempX = CSng(tempX + tempZ)

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        z1 = Me.xValue
        ' Vertical offset, with xArray falling: for x1 40, x2 30, xValue 35 and 22 px rows, -(35 -
        ' 30) × 22 / 10 = -11 px, moving the cross up half a row.
        x1 = frmGlobal.engineData.tcDesiredArray.xArray(lookupX1)
        x2 = frmGlobal.engineData.tcDesiredArray.xArray(lookupX2)
        'Their is no change in runDelta
        If (x2 = x1) Then
            ' Equal breakpoints move the cross up one full row.
            tempZ = -rowHeight
        Else
            tempZ = -CSng(((z1 - x2) * (rowHeight)) / (x1 - x2))
        End If
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

        tempY = CSng(tempY + tempZ)

        ' A rectangle near the grid edge marks a cell that is not displayed; -10 puts the cross
        ' outside the visible area on that axis.
        If (myRectangle.X < 2) Then
            Me.cursorDotX = -10
        Else
            Me.cursorDotX = tempX
        End If

        If (myRectangle.Y < 2) Then
            Me.cursorDotY = -10
        Else
            Me.cursorDotY = tempY
        End If

    End Sub
    ''' <summary>
    ''' Draws a 10 px blue cross at the position from updateCursorDot, only while the ECU is online
    ''' and traction control is enabled.
    ''' </summary>
    Private Sub Grid_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles grid.Paint
        'don't draw the cursor dot if not connected
        If frmGlobal.ecuOnline Then
            If frmGlobal.engineData.tcEnable > 0 Then
                e.Graphics.DrawLine(PenB2, Me.cursorDotX - 5, Me.cursorDotY - 5, Me.cursorDotX + 5, Me.cursorDotY + 5)
                e.Graphics.DrawLine(PenB2, Me.cursorDotX - 5, Me.cursorDotY + 5, Me.cursorDotX + 5, Me.cursorDotY - 5)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Returns the live reading for an axis type in the same raw units as the stored breakpoints,
    ''' so tcLookup can compare them directly. Unknown types give 0.
    ''' </summary>
    Private Function tcPickValue(ByVal channelType As Byte) As Single
        Dim temp As Single

        Select Case channelType
            Case frmGlobal.TC_DESIRED_TYPE_RPM
                temp = CSng(frmGlobal.realTimeData.rpm.cal)
            Case frmGlobal.TC_DESIRED_TYPE_TPS
                temp = CSng(frmGlobal.PercentToEcuUnits(frmGlobal.realTimeData.tps.cal))
            Case frmGlobal.TC_DESIRED_TYPE_MAP
                temp = CSng(frmGlobal.PressureToEcuUnits(frmGlobal.realTimeData.map.cal))
            Case frmGlobal.TC_DESIRED_TYPE_ANALOG_1
                temp = CSng(frmGlobal.VoltsToEcuUnits(frmGlobal.realTimeData.userAnalog(0).cal, 5))
            Case frmGlobal.TC_DESIRED_TYPE_ANALOG_2
                temp = CSng(frmGlobal.VoltsToEcuUnits(frmGlobal.realTimeData.userAnalog(1).cal, 5))
            Case frmGlobal.TC_DESIRED_TYPE_ANALOG_3
                temp = CSng(frmGlobal.VoltsToEcuUnits(frmGlobal.realTimeData.userAnalog(2).cal, 5))
            Case frmGlobal.TC_DESIRED_TYPE_ANALOG_4
                temp = CSng(frmGlobal.VoltsToEcuUnits(frmGlobal.realTimeData.userAnalog(3).cal, 5))
            Case frmGlobal.TC_DESIRED_TYPE_ANALOG_5
                temp = CSng(frmGlobal.VoltsToEcuUnits(frmGlobal.realTimeData.userAnalog(4).cal, 5))
            Case frmGlobal.TC_DESIRED_TYPE_ANALOG_6
                temp = CSng(frmGlobal.VoltsToEcuUnits(frmGlobal.realTimeData.userAnalog(5).cal, 5))
            Case frmGlobal.TC_DESIRED_TYPE_ANALOG_7
                temp = CSng(frmGlobal.VoltsToEcuUnits(frmGlobal.realTimeData.userAnalog(6).cal, 5))
            Case frmGlobal.TC_DESIRED_TYPE_ANALOG_8
                temp = CSng(frmGlobal.VoltsToEcuUnits(frmGlobal.realTimeData.userAnalog(7).cal, 22))
            Case frmGlobal.TC_DESIRED_TYPE_DRIVEN_WHEEL
                ' Index 2 is the combined wheel speed; ×10 matches the tenths used by the
                ' wheel-speed axes, so 12.5 becomes 125.
                temp = CSng(frmGlobal.realTimeData.tcDrivenWheelSpeed(2) * 10)
            Case frmGlobal.TC_DESIRED_TYPE_NON_DRIVEN_WHEEL
                temp = CSng(frmGlobal.realTimeData.tcNonDrivenWheelSpeed(2) * 10)
            Case Else
                temp = 0
        End Select

        Return temp

    End Function

    ''' <summary>
    ''' Fills a whole axis with eight evenly spaced values between the Max and Min boxes, stores
    ''' them with the ordering check skipped, then reloads the grids and writes once.
    ''' </summary>
    Private Sub afbuttonClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim i, numSteps As Integer
        Dim min, max As Single
        Dim temp As Integer = CInt(CType(sender, Button).Tag)
        Dim step1 As Single
        Dim data As Single

        min = Convert.ToSingle(Me.afText(1).SingleValue)
        max = Convert.ToSingle(Me.afText(0).SingleValue)

        ' Rejects equal or reversed limits before anything is stored, so neither axis is partly
        ' filled.
        If min >= max Then
            'err
            frmMain.myMsgBox("min must be less than max", myMsgBoxType.Ok)
            Exit Sub
        End If

        ' Button 0 fills xArray falling from max to min: for 100 and 0 the step is -100/7, about
        ' -14.29, giving 100, 85.71 … 0. Button 1 fills yArray rising from min to max.
        If temp = 0 Then
            numSteps = 7
            'setup xGrid, decreasing from max to min
            step1 = (min - max) / numSteps
            For i = 0 To 7
                data = max + step1 * i
                adjusttcXYArray(data, i, True, True)
            Next i
        Else
            numSteps = 7
            'setup yGrid, increasing from min to max
            step1 = (max - min) / numSteps
            For i = 0 To 7
                data = min + step1 * i
                adjusttcXYArray(data, i, False, True)
            Next i
        End If

        ' Grids are reloaded from the stored arrays, so they show clamped and converted values
        ' rather than the raw fill values.
        updateValues()
        frmEthernet.WriteTractionControl()
    End Sub

    'xgrid
    Private Sub xGrid_CellBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles xGrid.CellBeginEdit
        'background color
        Me.xGrid.Item(e.ColumnIndex, e.RowIndex).Style.BackColor = Color.White
        ' Captures the selected rows of xGrid before the edit commits so CellEndEdit can copy the
        ' value to each of them.
        FindMaxMinSelectedRegionX()
    End Sub
    ''' <summary>
    ''' Applies the committed x axis value to each selected row through adjusttcXYArray with the
    ''' ordering check on, then shows each row's stored value decoded again, and writes once.
    ''' </summary>
    Private Sub xGrid_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles xGrid.CellEndEdit
        Dim i As Integer
        Dim mySingle As Single
        Dim myBool As Boolean

        'set the background color
        Dim myBackColor As Color
        If frmGlobal.engineData.tcEnable > 0 Then
            myBackColor = Color.Aquamarine
        Else
            myBackColor = frmGlobal.DISABLE_COLOR
        End If
        Me.xGrid.Item(0, e.RowIndex).Style.BackColor = myBackColor

        If Me.xGrid.myEscKeyPressedFlag = False Then
            Try
                mySingle = CSng(Me.xGrid.Item(0, e.RowIndex).Value)
            Catch
                ' Unconvertible text falls back to the stored value of the edited row, and the
                ' range is narrowed to that row alone.
                mySingle = CSng(decodeEcuData(frmGlobal.engineData.tcDesiredArray.xArray(e.RowIndex), frmGlobal.engineData.tcDesiredArray.xType))
                Me.selectedRowMin = e.RowIndex : Me.selectedRowMax = e.RowIndex
            End Try

            ' The ordering check is strict, so two neighbouring rows cannot both take the same
            ' value; a rejected row keeps its old value, which is then shown again.
            For i = Me.selectedRowMin To Me.selectedRowMax
                Me.adjusttcXYArray(mySingle, i, True)
                Me.xGrid.Item(0, i).Value = decodeEcuData( _
                frmGlobal.engineData.tcDesiredArray.xArray(i), _
                frmGlobal.engineData.tcDesiredArray.xType)

            Next i
            myBool = frmEthernet.WriteTractionControl()
        End If
    End Sub

    'ygrid
    Private Sub yGrid_CellBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles yGrid.CellBeginEdit
        'background color
        Me.yGrid.Item(e.ColumnIndex, e.RowIndex).Style.BackColor = Color.White
        ' Captures the selected columns of yGrid before the edit commits so CellEndEdit can apply
        ' the value across them.
        FindMaxMinSelectedRegionY()
    End Sub
    ''' <summary>
    ''' Applies the committed y axis value to each selected column with the ordering check on, shows
    ''' the stored results and writes once; an unconvertible entry reverts the edited column to its
    ''' stored value.
    ''' </summary>
    Private Sub yGrid_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles yGrid.CellEndEdit
        Dim i As Integer
        Dim mySingle As Single
        Dim myBool As Boolean

        'set the background color
        Dim myBackColor As Color
        If frmGlobal.engineData.tcEnable > 0 Then
            myBackColor = Color.Aquamarine
        Else
            myBackColor = frmGlobal.DISABLE_COLOR
        End If

        Me.yGrid.Item(e.ColumnIndex, 0).Style.BackColor = myBackColor

        If Me.yGrid.myEscKeyPressedFlag = False Then
            'use the no value change from user entry
            'Must do as a single entry in case of a change on the main grid
            'To be consistant we'll do the x and y grids the same
            Try
                mySingle = CSng(Me.yGrid.Item(e.ColumnIndex, 0).Value)
            Catch
                mySingle = CSng(decodeEcuData(frmGlobal.engineData.tcDesiredArray.yArray(e.ColumnIndex), frmGlobal.engineData.tcDesiredArray.yType))
                Me.selectedColMin = e.ColumnIndex : Me.selectedColMax = e.ColumnIndex
            End Try

            For i = Me.selectedColMin To Me.selectedColMax
                adjusttcXYArray(mySingle, i, False)
                Me.yGrid.Item(i, 0).Value = decodeEcuData(frmGlobal.engineData.tcDesiredArray.yArray(i), frmGlobal.engineData.tcDesiredArray.yType)
            Next i
            myBool = frmEthernet.WriteTractionControl()
        End If
    End Sub

    'setup
    Private Sub channelComboSelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' A new arm channel changes whether the value is shown and how it is scaled, so enables
        ' and loadData run before the write; loadData redisplays the stored raw arm value under
        ' the new channel's units.
        If Me.setupFlag = False Then
            If frmGlobal.engineData.tcArmChannel <> Me.channelComboBox.SelectedIndex Then
                frmGlobal.engineData.tcArmChannel = CByte(Me.channelComboBox.SelectedIndex)
                setupEnables()
                loadData()
                frmEthernet.WriteTractionControl()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Converts the typed value to raw units for the current arm channel, stores it if it changed,
    ''' then reloads so the box shows the value as stored and formatted.
    ''' </summary>
    Private Sub channelValueTextLostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim tmpSingle As Single
        Dim tmpInt As Short

        If Me.setupFlag = False Then
            tmpSingle = Me.channelValueText.myValue
            tmpInt = frmGlobal.lcToEcuUnits(frmGlobal.engineData.tcArmChannel, tmpSingle)
            If frmGlobal.engineData.tcArmValue <> tmpInt Then
                frmGlobal.engineData.tcArmValue = tmpInt
                frmEthernet.WriteTractionControl()
            End If
            loadData()
        End If

    End Sub
    ''' <summary>
    ''' Stores 1 when Invert is checked and 0 otherwise, writing only after setup and when the value
    ''' changed.
    ''' </summary>
    Private Sub channelInvertCheckBoxCheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim tempByte As Byte
        If Me.setupFlag = False Then
            If Me.channelInvertCheckBox.Checked = True Then
                tempByte = 1
            Else
                tempByte = 0
            End If
            If frmGlobal.engineData.tcArmInvertFlag <> tempByte Then
                frmGlobal.engineData.tcArmInvertFlag = tempByte
                frmEthernet.WriteTractionControl()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Converts a table value from display units to raw units: through speedToEcuUnits for the rate
    ''' type, and as a percent for any other type.
    ''' </summary>
    Private Function tcToEcuUnits(ByVal Value As Single) As Short
        Dim myReturn As Short
        If frmGlobal.engineData.tcType = frmGlobal.TC_TYPE_RATE Then
            myReturn = CType(frmGlobal.speedToEcuUnits(Value), Short)
        Else
            myReturn = CShort(frmGlobal.PercentToEcuUnits(Value))
        End If
        Return myReturn
    End Function
    ''' <summary>
    ''' Reverse of tcToEcuUnits for display; the rate branch reinterprets the Short as UShort for
    ''' ecuUnitsToSpeed.
    ''' </summary>
    Private Function ecuUnitsToTc(ByVal value As Short) As Single
        Dim myReturn As Single
        If frmGlobal.engineData.tcType = frmGlobal.TC_TYPE_RATE Then
            myReturn = frmGlobal.ecuUnitsToSpeed(CUShort(value))
        Else
            myReturn = CSng(frmGlobal.EcuUnitsToPercent(value))
        End If
        Return myReturn
    End Function


End Class
