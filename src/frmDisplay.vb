' Shows one of three configurable live-data windows: up to twelve name/value pairs from
' realTimeData, engineData and compFactors laid out in a grid, with optional rows of digital input
' and output lamps painted underneath. The index passed to the constructor picks the window slot.
' That slot selects the saveWindow entry for bounds and the column this window uses in the shared
' myDisplaySize, myDisplayFont, myDisplayNames and myDisplayIncludeDigital arrays. SetupWindow
' must run first to build the labels, the grid and the right-click menu combos once. After that,
' loadData turns the chosen size into rows and columns and names each position, moveGrid stretches
' the cells to the client area, and the public updateValues formats and colors every value. Menu
' and combo handlers change the shared settings, save or read them as a small binary file, and
' rerun loadData and moveGrid.
#Region " Imports "

Imports System.IO

#End Region
Public Class frmDisplay

#Region " Structures "

    ''' <summary>
    ''' One entry per display position: the label shown in the name cell, the formatted text shown
    ''' in the value cell, and the colors and tooltip that updateValues applies to both cells of the
    ''' pair.
    ''' </summary>
    Private Structure valueStruct
        Dim name As String
        Dim value As String
        Dim backColor As System.Drawing.Color
        Dim foreColor As System.Drawing.Color
        Dim toolTip As String
    End Structure

#End Region

#Region " Variables "

    ''' <summary>
    ''' Even columns hold names and odd columns hold values, so a pair at position p in row y sits
    ''' at columns 2p and 2p+1. loadData sets the column and row counts, and moveGrid sets the cell
    ''' sizes.
    ''' </summary>
    Private grid As New displayGrid

    ''' <summary>
    ''' Key into the saveWindow array and the value written to windowWithFocus; updateForm sets it
    ''' to 72, 73 or 74 from myIndex.
    ''' </summary>
    Private windowNumber As Int32
    ''' <summary>
    ''' Stays True until SetupWindow has run SetupFrame. The combo, menu and resize handlers do
    ''' nothing while it is True, because the controls they touch do not exist yet or are still
    ''' being filled.
    ''' </summary>
    Private setupFlag As Boolean = True
    ''' <summary>
    ''' 0, 1 or 2, taken from the constructor argument; it selects this window's column in every
    ''' shared myDisplay array.
    ''' </summary>
    Private myIndex As Int32

    Private displaySizeCombo As ToolStripComboBox
    ''' <summary>
    ''' Point size looked up in displayFontArray through myDisplayFont; loadData applies it to every
    ''' grid cell.
    ''' </summary>
    Private displayFontSize As Byte
    Private displayFontCombo As ToolStripComboBox
    ''' <summary>
    ''' Twelve positions, indexed 0 to 11, matching the first index of myDisplayNames. Every layout
    ''' in loadData has at most twelve cells (for example 2 x 6, 3 x 4 or 4 x 3), so the fill loop
    ''' in updateValues never runs past index 11.
    ''' </summary>
    Private value(11) As valueStruct
    ''' <summary>
    ''' One menu combo per position; each combo's Tag holds its position index, so a single handler
    ''' serves all twelve.
    ''' </summary>
    Private displayNameCombo(11) As ToolStripComboBox
    ''' <summary>
    ''' 97 labels whose index is the code stored in myDisplayNames and matched by the Select Case in
    ''' updateValues, so the order of this list and those case numbers must stay in step.
    ''' </summary>
    Private displayNameArray(96) As String
    ''' <summary>
    ''' Layout chosen by loadData from myDisplaySize; the grid has numCols pairs, so it has twice
    ''' that many columns.
    ''' </summary>
    Private numRows As Int32
    Private numCols As Int32
    Private drawFormFlag As Boolean
    ''' <summary>
    ''' Captions "Digital Inputs" and "Digital Outputs" placed below the grid; drawInputs measures
    ''' them to position the lamps drawn after each caption.
    ''' </summary>
    Private myLabel(1) As Label

#End Region

    ''' <summary>
    ''' typeFlag becomes myIndex, and updateForm must run before SetupWindow or the Activated and
    ''' FormClosing handlers use windowNumber. Any value other than 0, 1 or 2 leaves windowNumber at
    ''' 0 and the title as the designer set it.
    ''' </summary>
    Public Sub New(ByVal typeFlag As Byte)

        myIndex = typeFlag

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.DoubleBuffered = True
        drawFormFlag = True
        updateForm()
    End Sub

    ''' <summary>
    ''' Maps myIndex to its fixed saveWindow slot and title: 0 gives slot 72, 1 gives 73 and 2 gives
    ''' 74.
    ''' </summary>
    Private Sub updateForm()
        Select Case myIndex
            Case 0
                windowNumber = 72
                Me.Text = "Engine Data:  (right click to configure)"
            Case 1
                windowNumber = 73
                Me.Text = "Data Display A: (right click to configure)"
            Case 2
                windowNumber = 74
                Me.Text = "Data Display B:  (right click to configure)"
        End Select
    End Sub

    ''' <summary>
    ''' Fills the 97 label entries and rebuilds every position combo from them, then selects each
    ''' combo's stored code. The lambda labels and the user channel names come from engineData, so
    ''' this runs again after the menu and file handlers change settings.
    ''' </summary>
    Public Sub createDisplayNameArray()

        displayNameArray(0) = "Not Used"
        displayNameArray(1) = "RPM"
        displayNameArray(2) = "RPM Rate"
        displayNameArray(3) = "Fuel"
        displayNameArray(4) = "F: Duty"
        displayNameArray(5) = "Ignition"
        displayNameArray(6) = "TPS"
        displayNameArray(7) = "TPS Rate"
        displayNameArray(8) = "MAP"
        displayNameArray(9) = "MAP Rate"
        ' Entries are assigned out of numeric order here; only the index matters, and 10 to 16
        ' still end up as MAF, MAF Load, MAF Load Rate, Baro, Air, Coolant and Battery.
        displayNameArray(13) = "Baro"
        displayNameArray(14) = "Air"
        displayNameArray(15) = "Coolant"
        displayNameArray(16) = "Battery"
        displayNameArray(10) = "MAF"
        displayNameArray(11) = "MAF Load"
        displayNameArray(12) = "MAF Load Rate"
        ' lambdaDisplayType 0 labels positions 17 to 19 as lambda; any other value labels them as
        ' air/fuel ratio. Only the label changes, not the case code updateValues uses.
        If engineData.lambdaDisplayType = 0 Then
            displayNameArray(17) = "Lambda #1"
            displayNameArray(18) = "Lambda #2"
            displayNameArray(19) = "Target Lambda"
        Else
            displayNameArray(17) = "AFR #1"
            displayNameArray(18) = "AFR #2"
            displayNameArray(19) = "Target AFR"
        End If
        ' Codes 20 to 27 take their labels from the configured analog channel names, while 28 to
        ' 35 are fixed labels for the same eight channels shown in volts.
        displayNameArray(20) = engineData.analogChannelName(0).nameString
        displayNameArray(21) = engineData.analogChannelName(1).nameString
        displayNameArray(22) = engineData.analogChannelName(2).nameString
        displayNameArray(23) = engineData.analogChannelName(3).nameString
        displayNameArray(24) = engineData.analogChannelName(4).nameString
        displayNameArray(25) = engineData.analogChannelName(5).nameString
        displayNameArray(26) = engineData.analogChannelName(6).nameString
        displayNameArray(27) = engineData.analogChannelName(7).nameString
        displayNameArray(28) = "Analog #1"
        displayNameArray(29) = "Analog #2"
        displayNameArray(30) = "Analog #3"
        displayNameArray(31) = "Analog #4"
        displayNameArray(32) = "Analog #5"
        displayNameArray(33) = "Analog #6"
        displayNameArray(34) = "Analog #7"
        displayNameArray(35) = "Analog #8"
        ' Codes 43 to 46 carry the user names for the first four frequency channels; codes 36 to
        ' 42 are fixed labels for the raw frequency readings.
        displayNameArray(43) = engineData.frequencyChannelName(0).nameString
        displayNameArray(44) = engineData.frequencyChannelName(1).nameString
        displayNameArray(45) = engineData.frequencyChannelName(2).nameString
        displayNameArray(46) = engineData.frequencyChannelName(3).nameString
        displayNameArray(36) = "Frequency #1"
        displayNameArray(37) = "Frequency #2"
        displayNameArray(38) = "Frequency #3"
        displayNameArray(39) = "Frequency #4"
        displayNameArray(40) = "Frequency #5"
        displayNameArray(41) = "Frequency #6"
        displayNameArray(42) = "Frequency #7"
        displayNameArray(47) = "F: Accel"
        displayNameArray(48) = "F: Starting"
        displayNameArray(49) = "F: Air"
        displayNameArray(50) = "F: Coolant"
        displayNameArray(51) = "F: Baro"
        displayNameArray(52) = "F: MAP"
        displayNameArray(53) = "F: User #1"
        displayNameArray(54) = "F: User #2"
        displayNameArray(55) = "F: User #3"
        displayNameArray(56) = "F: User #4"
        displayNameArray(57) = "F: User #5"
        displayNameArray(58) = "F: User #6"
        displayNameArray(59) = "F: User #7"
        displayNameArray(60) = "F: User #8"
        displayNameArray(61) = "F: STF #1"
        displayNameArray(62) = "F: STF #2"
        displayNameArray(63) = "F: LTF"
        displayNameArray(64) = "I: Air"
        displayNameArray(65) = "I: Coolant"
        displayNameArray(66) = "I: Baro"
        displayNameArray(67) = "I: MAP"
        displayNameArray(68) = "I: User #1"
        displayNameArray(69) = "I: User #2"
        displayNameArray(70) = "I: User #3"
        displayNameArray(71) = "I: User #4"
        displayNameArray(72) = "I: User #5"
        displayNameArray(73) = "I: User #6"
        displayNameArray(74) = "I: User #7"
        displayNameArray(75) = "I: User #8"
        displayNameArray(76) = "IAC Rpm"
        displayNameArray(77) = "IAC Position"
        displayNameArray(78) = "PWM #1"
        displayNameArray(79) = "PWM #2"
        displayNameArray(80) = "PWM #3"
        displayNameArray(81) = "PWM #4"
        displayNameArray(82) = "PWM #5"
        displayNameArray(83) = "PWM #6"
        displayNameArray(84) = "PWM #7"
        displayNameArray(85) = "PWM #8"
        displayNameArray(86) = "TC: Driven #1 "
        displayNameArray(87) = "TC: Driven #2 "
        displayNameArray(88) = "TC: Driven"
        displayNameArray(89) = "TC: Non-Driven #1 "
        displayNameArray(90) = "TC: Non-Driven #2 "
        displayNameArray(91) = "TC: Non-Driven"
        displayNameArray(92) = "TC: Desired"
        displayNameArray(93) = "TC: Measured"
        displayNameArray(94) = "TC: Ign Comp"
        displayNameArray(95) = "TC: Ign Cut"
        displayNameArray(96) = "SL: Speed"

        ' Each combo gets all 97 labels prefixed with its position number, for example "Position
        ' 3: TPS" at index 6 of the third combo.
        For j As Int32 = 0 To UBound(displayNameCombo)

            With displayNameCombo(j)
                .Items.Clear()

                For i As Int32 = 0 To UBound(displayNameArray)
                    .Items.Add("Position " & (j + 1) & ": " & displayNameArray(i))
                Next

                ' The stored code is used directly as the list index, so it must lie between 0 and
                ' 96. Once setupFlag is False, this assignment can raise
                ' displayNameComboSelectedIndexChanged, which writes the same code back and calls
                ' loadData.
                .SelectedIndex = myDisplayNames(j, myIndex)
            End With

        Next
    End Sub

    ''' <summary>
    ''' Publishes this window's slot number in the shared windowWithFocus while it is the active
    ''' form.
    ''' </summary>
    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        Select Case myIndex
            Case 0
                windowWithFocus = 72
            Case 1
                windowWithFocus = 73
            Case 2
                windowWithFocus = 74
        End Select
    End Sub

    ''' <summary>
    ''' Clears the shared focus marker so no display window is reported as focused once this one
    ''' loses activation.
    ''' </summary>
    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
        windowWithFocus = 0
    End Sub

    ''' <summary>
    ''' Only a close started by the user marks the window as not open, so a close caused by
    ''' application shutdown keeps open as True in saveWindow.
    ''' </summary>
    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing

        If e.CloseReason = CloseReason.UserClosing Then
            saveWindow(windowNumber).open = False
        End If

        ' The window state is recorded on every close so SetupWindow can restore it, for example
        ' Maximized.
        saveWindow(windowNumber).windowState = Me.WindowState

        ' With overrideDisposeFlag set, the close is cancelled and the form is only hidden, so the
        ' same instance and its built controls can be shown again by SetupWindow.
        If overrideDisposeFlag = True Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Shows the window with its saved bounds and state. The first call also builds the controls;
    ''' every call reloads the layout and values before showing and resizing the grid.
    ''' </summary>
    Public Sub SetupWindow()

        'Set Bounds.
        saveWindow(windowNumber).open = True
        ' Bounds are applied only while the form is Normal, and before the saved state is applied,
        ' so a maximized or minimized window's size does not replace the stored normal bounds.
        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
            Me.Width = saveWindow(windowNumber).width
            Me.Height = saveWindow(windowNumber).height
        End If
        Me.WindowState = saveWindow(windowNumber).windowState

        'One time only.
        If setupFlag = True Then

            Me.SuspendLayout()

            ' SetupFrame assigns combo selections while setupFlag is still True, so the handlers
            ' ignore those events. setupFlag is cleared before loadData, and later user changes
            ' take effect.
            Call SetupFrame()
            setupFlag = False
            Call loadData()

            Me.ResumeLayout()

        Else
            Call loadData()
        End If

        ' moveGrid runs after loadData because it divides the grid's size by the row and column
        ' counts that loadData sets.
        Me.Visible = True
        Call moveGrid()
        Me.Refresh()

    End Sub


    ''' <summary>
    ''' Only a Normal window's bounds are stored, so a maximized or minimized size never overwrites
    ''' the saved normal position.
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
    ''' Builds the controls once: the two captions, the grid and the fourteen context-menu combos.
    ''' It wires their change handlers and fills the combos from the shared settings for this
    ''' window.
    ''' </summary>
    Private Sub SetupFrame()

        For i As Int32 = 0 To UBound(myLabel)
            myLabel(i) = New Label
            Me.Controls.Add(myLabel(i))
            With myLabel(i)
                .AutoSize = True
                .Font = New System.Drawing.Font("Arial", fontSize10, FontStyle.Regular)
            End With
        Next
        myLabel(0).Text = "Digital Inputs"
        myLabel(1).Text = "Digital Outputs"


        ' The grid starts at the top left; moveGrid later stretches it to the client width and the
        ' height left over.
        Me.Controls.Add(grid)
        grid.Location = New Point(0, 0)

        For i As Int32 = 0 To UBound(displayNameCombo)
            displayNameCombo(i) = New ToolStripComboBox
            With displayNameCombo(i)
                .Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)
                ' The handler reads this Tag back to know which of the twelve positions the user
                ' changed.
                .Tag = i
                .AutoSize = False
                .Width = 200
                AddHandler .SelectedIndexChanged, AddressOf displayNameComboSelectedIndexChanged
            End With
        Next

        ' Runs after the combos exist, because it clears and refills each one and sets its
        ' selection.
        createDisplayNameArray()

        displaySizeCombo = New ToolStripComboBox
        With displaySizeCombo
            For i As Int32 = 0 To UBound(displaySizeArray)
                .Items.Add("Display Size: " & displaySizeArray(i))
            Next
            ' The stored size is selected before AddHandler, so this first selection never reaches
            ' displaySizeComboSelectedIndexChanged.
            .SelectedIndex = myDisplaySize(myIndex)

            .AutoSize = False
            .Width = 200
            AddHandler .SelectedIndexChanged, AddressOf displaySizeComboSelectedIndexChanged
        End With

        ' The font size is fixed here, before loadData first runs, so the first layout uses the
        ' saved font.
        displayFontSize = displayFontArray(myDisplayFont(myIndex))
        displayFontCombo = New ToolStripComboBox
        With displayFontCombo
            For i As Int32 = 0 To UBound(displayFontArray)
                .Items.Add("Font Size: " & displayFontArray(i))
            Next
            .SelectedIndex = myDisplayFont(myIndex)

            .AutoSize = False
            .Width = 200
            AddHandler .SelectedIndexChanged, AddressOf displayFontComboSelectedIndexChanged
        End With

        ' Menu order is size combo, font combo, then positions 1 to 12, added after any items the
        ' designer already put in ContextMenuStrip1.
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {displaySizeCombo})
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {displayFontCombo})

        For i As Int32 = 0 To 11
            Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {displayNameCombo(i)})
        Next

    End Sub

    ''' <summary>
    ''' Stores the new code for the position given by the sender's Tag, then calls loadData, which
    ''' relabels every position and recomputes the values.
    ''' </summary>
    Private Sub displayNameComboSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim index As Int32 = CInt(CType(sender, ToolStripComboBox).Tag)
        If setupFlag = False Then
            myDisplayNames(index, myIndex) = displayNameCombo(index).SelectedIndex

            Call loadData()
        End If
    End Sub

    ''' <summary>
    ''' Acts only when the selection differs from the stored font index, so assigning the same index
    ''' in code (as menuRead does) does not reload the grid.
    ''' </summary>
    Private Sub displayFontComboSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If setupFlag = False Then
            If myDisplayFont(myIndex) <> displayFontCombo.SelectedIndex Then
                myDisplayFont(myIndex) = displayFontCombo.SelectedIndex
                displayFontSize = displayFontArray(myDisplayFont(myIndex))
                Call loadData()
            End If
        End If
    End Sub


    ''' <summary>
    ''' A new size changes the row and column counts, so loadData rebuilds the grid and moveGrid
    ''' must then resize its cells to fill the window again.
    ''' </summary>
    Private Sub displaySizeComboSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If setupFlag = False Then
            If myDisplaySize(myIndex) <> displaySizeCombo.SelectedIndex Then
                myDisplaySize(myIndex) = displaySizeCombo.SelectedIndex

                Call loadData()

                Call moveGrid()
                Me.Refresh()
            End If
        End If
    End Sub


    ''' <summary>
    ''' Fits the grid to the client area and divides it evenly among the rows and columns. It then
    ''' places the two captions just below the grid.
    ''' </summary>
    Private Sub moveGrid()
        Dim colWidth As Single
        Dim rowHeight As Single

        With grid
            .Location = New Point(0, 0)
            .Width = Me.ClientSize.Width

            If myDisplayIncludeDigital(myIndex) = True Then
                ' When the digital lamps are shown, a 20-pixel strip at the bottom is left for the
                ' captions and lamps drawn in drawInputs.
                .Height = Me.ClientSize.Height - 20
            Else
                .Height = Me.ClientSize.Height
            End If
        End With

        ' For example, a client width of 600 with 2 x 5 pairs (10 columns) gives 60 pixels per
        ' column. With 2 rows in a 180-pixel grid, each row is 90 pixels high.
        colWidth = grid.Width / grid.ColumnCount
        rowHeight = grid.Height / grid.RowCount

        For y As Int32 = 0 To grid.RowCount - 1
            grid.Rows(y).Height = CInt(rowHeight)
        Next

        For i As Int32 = 0 To grid.ColumnCount - 1
            grid.Columns(i).Width = CInt(colWidth)
        Next

        ' Both captions sit 2 pixels under the grid, one 10 pixels from the left edge and one 300
        ' pixels from the left edge. drawInputs reads these positions to draw the lamps.
        myLabel(0).Location = New Point(10, grid.Bottom + 2)
        myLabel(1).Location = New Point(300, grid.Bottom + 2)

        ' Selecting the first cell gives the grid a defined current cell; updateValues makes
        ' selection colors match the cell colors, so this selection is not visible.
        grid(0, 0).Selected = True
    End Sub

    ''' <summary>
    ''' For each of the twelve positions, picks the stored code, formats the live reading with its
    ''' unit and sets warning or error colors and a tooltip. It then copies the pairs into the grid
    ''' row by row. Positions beyond the current layout are computed but never shown.
    ''' </summary>
    Public Sub updateValues()

        Dim speedUnits As String
        Dim lambdaStatusString As String
        Dim index As Int32


        ' systemDistanceType 1 gives km/h; every other value gives mph. The unit is added to the
        ' traction-control and speed readings below.
        If engineData.systemDistanceType = 1 Then
            speedUnits = " km/h"
        Else
            speedUnits = " mph"
        End If

        ' Each position starts with the normal data colors, no tooltip and "--". A case that does
        ' not assign a value, such as a disabled sensor, therefore shows "--".
        For i As Int32 = 0 To UBound(value)

            'Initialize display status.
            value(i).foreColor = foreColorData
            value(i).backColor = backColorData
            value(i).toolTip = ""
            value(i).value = "--"

            Select Case myDisplayNames(i, myIndex)
                ' Code 0 is the "Not Used" entry; both its cells end up blank, because the name
                ' check below also matches it.
                Case 0
                    value(i).value = ""

                ' Shown with no decimals and no unit, for example 3452.6 becomes "3453".
                Case 1  'RPM
                    value(i).value = Format$(realTimeData.rpm.cal, "F0")

                Case 2  'RPM Rate
                    value(i).value = Format$(realTimeData.rpmRateOfChange, "F0") & " rpm/sec"

                ' With no TPS sensor configured the cell stays "--". If the TPS bit is set in
                ' either the high or the low sensor status, the cell is marked with warning
                ' colors, but the reading is still shown.
                Case 6  'TPS
                    If engineData.tpsSensorType > 0 Then
                        If ((realTimeData.sensorHighStatus And TPS_BIT) Or (realTimeData.sensorLowStatus And TPS_BIT)) Then
                            'TPS is out of range (either high or low.
                            value(i).foreColor = foreColorDataWarning
                            value(i).backColor = backColorDataWarning
                            value(i).toolTip = "Out of Range"
                        End If
                        value(i).value = Format$(realTimeData.tps.cal, realTimeData.tps.format) & realTimeData.tps.unit
                    End If

                Case 7  'TPS Rate
                    If engineData.tpsSensorType > 0 Then
                        value(i).value = Format$(realTimeData.tpsRateOfChange, "F0") & " %/sec"
                    End If

                Case 8  'MAP 
                    If engineData.mapSensorType > 0 Then
                        If ((realTimeData.sensorHighStatus And MAP_BIT) Or (realTimeData.sensorLowStatus And MAP_BIT)) Then
                            'MAP is out of range (either high or low.
                            value(i).foreColor = foreColorDataWarning
                            value(i).backColor = backColorDataWarning
                            value(i).toolTip = "Out of Range"
                        End If
                        value(i).value = Format$(realTimeData.map.cal, realTimeData.map.format) & realTimeData.map.unit
                    End If


                Case 9  'MAP Rate
                    If engineData.mapSensorType > 0 Then
                        value(i).value = Format$(realTimeData.mapRateOfChange, "F0") & realTimeData.map.unit & "/sec"
                    End If

                ' Needs both a barometer type and a channel. The reading uses the barometer's own
                ' format but the MAP unit string.
                Case 13 'Barometer
                    If engineData.barometerType > 0 And engineData.barometerChannel > 0 Then
                        If ((realTimeData.sensorHighStatus And BAROMETER_BIT) Or (realTimeData.sensorLowStatus And BAROMETER_BIT)) Then
                            value(i).foreColor = foreColorDataWarning
                            value(i).backColor = backColorDataWarning
                            value(i).toolTip = "Out of Range"
                        End If

                        value(i).value = Format$(realTimeData.barometer.cal, realTimeData.barometer.format) & realTimeData.map.unit
                    End If

                Case 14 'Air
                    If engineData.airTempSensorType > 0 Then
                        If ((realTimeData.sensorHighStatus And AIR_TEMP_BIT) Or (realTimeData.sensorLowStatus And AIR_TEMP_BIT)) Then
                            'Air is out of range (either high or low.
                            value(i).foreColor = foreColorDataWarning
                            value(i).backColor = backColorDataWarning
                            value(i).toolTip = "Out of Range"
                        End If
                        value(i).value = Format$(realTimeData.air.cal, realTimeData.air.format) & realTimeData.air.unit
                    End If

                Case 15 'Water
                    If engineData.waterTempSensorType > 0 Then
                        If ((realTimeData.sensorHighStatus And WATER_TEMP_BIT) Or (realTimeData.sensorLowStatus And WATER_TEMP_BIT)) Then
                            'Water is out of range (either high or low.
                            value(i).foreColor = foreColorDataWarning
                            value(i).backColor = backColorDataWarning
                            value(i).toolTip = "Out of Range"
                        End If
                        value(i).value = Format$(realTimeData.water.cal, realTimeData.water.format) & realTimeData.water.unit
                    End If

                ' The pattern is the same as for TPS, but it is keyed on LAMBDA1_BIT, and the
                ' value uses lambda1's format and unit.
                Case 17 'Lambda 1
                    If engineData.lambda1SensorChannel > 0 Then 'lambda1SensorChannel is set to 0 if not enabled.
                        If ((realTimeData.sensorHighStatus And LAMBDA1_BIT) Or (realTimeData.sensorLowStatus And LAMBDA1_BIT)) Then
                            'value(i) is out of range (either high or low.
                            value(i).foreColor = foreColorDataWarning
                            value(i).backColor = backColorDataWarning
                            value(i).toolTip = "Out of Range"
                        End If
                        value(i).value = Format$(realTimeData.lambda1.cal, realTimeData.lambda1.format) & realTimeData.lambda1.unit
                    End If

                Case 18 'Lambda 2
                    If engineData.lambda2SensorChannel > 0 Then 'lambda2SensorChannel is set to 0 if not enabled.
                        If ((realTimeData.sensorHighStatus And LAMBDA2_BIT) Or (realTimeData.sensorLowStatus And LAMBDA2_BIT)) Then
                            'value(i) is out of range (either high or low.
                            value(i).foreColor = foreColorDataWarning
                            value(i).backColor = backColorDataWarning
                            value(i).toolTip = "Out of Range"
                        End If
                        value(i).value = Format$(realTimeData.lambda2.cal, realTimeData.lambda2.format) & realTimeData.lambda2.unit
                    End If

                ' A non-empty decodeLambdaStatus result turns the cell to warning colors and
                ' becomes the tooltip. The target value is shown either way, with lambda1's number
                ' format.
                Case 19 'Desired Lambda
                    lambdaStatusString = decodeLambdaStatus()
                    If lambdaStatusString = "" Then
                        value(i).value = Format$(realTimeData.lambdaControlDesiredLambda.cal, realTimeData.lambda1.format) & realTimeData.lambdaControlDesiredLambda.unit

                    Else
                        value(i).foreColor = foreColorDataWarning
                        value(i).backColor = backColorDataWarning
                        value(i).value = Format$(realTimeData.lambdaControlDesiredLambda.cal, realTimeData.lambda1.format) & realTimeData.lambdaControlDesiredLambda.unit
                        value(i).toolTip = decodeLambdaStatus()

                    End If
                ' With p2CoilStatus set, the cell keeps "--" and error colors. Otherwise, with
                ' ignition disabled the cell shows the ignition reading with error colors, and
                ' with ignition enabled the checks below run in order and each one that applies
                ' overwrites the colors and tooltip set before it.
                Case 5  'Ignition
                    If realTimeData.p2CoilStatus > 0 Then
                        value(i).foreColor = foreColorDataError
                        value(i).backColor = backColorDataError
                        value(i).toolTip = computeIgnitionStatusString()
                    ElseIf engineData.ignitionEnable > 0 Then
                        value(i).value = Format$(realTimeData.ignition.cal, realTimeData.ignition.format) & realTimeData.ignition.unit


                        If realTimeData.ignitionDisable > 0 Then
                            value(i).foreColor = foreColorDataError
                            value(i).backColor = backColorDataError
                            value(i).toolTip = computeIgnitionStatusString()

                        Else
                            ' Any of the three soft rev-limit flags gives warning colors, with the
                            ' tooltip built by computeIgnitionStatusString.
                            If realTimeData.primarySoftRevLimitFlag > 0 Or realTimeData.secondarySoftRevLimitFlag > 0 Or realTimeData.boostSoftRevLimitFlag > 0 Then
                                value(i).foreColor = foreColorDataWarning
                                value(i).backColor = backColorDataWarning
                                value(i).toolTip = computeIgnitionStatusString()
                            End If

                            ' Bit &H80 or &H40 of systemStatus1 marks a clipped charge angle. This
                            ' overrides the rev-limit tooltip; for example, when both apply the
                            ' tooltip reads "Ignition: Charge Angle Clipped".
                            If ((realTimeData.systemStatus1 And &H80) Or (realTimeData.systemStatus1 And &H40)) <> 0 Then
                                value(i).foreColor = foreColorDataWarning
                                value(i).backColor = backColorDataWarning
                                value(i).toolTip = "Ignition: Charge Angle Clipped"
                            End If

                            ' Bit &H20 of p2SystemStatus marks a clipped charge time and overrides
                            ' both earlier warnings when it is set.
                            If (realTimeData.p2SystemStatus And &H20) = &H20 Then
                                value(i).foreColor = foreColorDataWarning
                                value(i).backColor = backColorDataWarning
                                value(i).toolTip = "Ignition: Charge Time Clipped"
                            End If

                            ' With sync sensor type 4 and no pulse-2-sync flag, the cell turns
                            ' magenta on black. This takes priority over every clipping warning
                            ' above.
                            If (engineData.syncSensorType = 4) Then
                                If (realTimeData.pulse2SyncFlag = 0) Then
                                    value(i).toolTip = "Ignition: No Pulse-2-Sync"
                                    value(i).backColor = Color.Magenta
                                    value(i).foreColor = Color.Black
                                End If
                            End If

                            ' The run-2-sync check comes last, so when it applies its magenta
                            ' state and tooltip win. It applies only when pulse2SyncFlag is 0 and
                            ' bit &H1 of p2ConfigStatus3 is clear.
                            If engineData.run2SyncEnable > 0 Then
                                If realTimeData.pulse2SyncFlag = 0 And (realTimeData.p2ConfigStatus3 And &H1) = 0 Then
                                    value(i).toolTip = "Ignition: No Run-2-Sync"
                                    value(i).backColor = Color.Magenta
                                    value(i).foreColor = Color.Black
                                End If
                            End If
                        End If


                        'Added version 1.6.2.
                        If realTimeData.rpm.cal < 10 Then
                            'Time slice is approx 100 ms.
                            value(i).value = "--"

                        End If

                        'added for version 2.0.12
                        If realTimeData.fireOnToothEdgeFlag > 0 Then
                            ' This runs after the low-rpm check, so with firing on the tooth edge
                            ' the cell reads "TDC Tooth" even below 10 rpm.
                            value(i).value = "TDC Tooth"
                        End If


                    Else
                        value(i).value = "Not Enabled"
                    End If

                ' The colors and tooltip come from the shared fuelStatusForeColor,
                ' fuelStatusBackColor and fuelStatusString, which computeFuelStatusString fills,
                ' so that call must come first.
                Case 3  'Fuel
                    If engineData.fuelEnable > 0 Then
                        computeFuelStatusString()
                        value(i).foreColor = fuelStatusForeColor
                        value(i).backColor = fuelStatusBackColor
                        value(i).toolTip = fuelStatusString

                        ' fuelStatusDisplayFlag, also set by computeFuelStatusString, decides
                        ' whether a number is shown. Below 10 rpm the cell shows "--" even when
                        ' the flag is set.
                        If fuelStatusDisplayFlag = True Then
                            If realTimeData.rpm.cal < 10 Then
                                'Time slice is approx 100 ms.
                                value(i).value = "--"
                            Else
                                value(i).value = Format$(realTimeData.fuel.cal, realTimeData.fuel.format) & realTimeData.fuel.unit
                            End If
                        Else
                            value(i).value = "--"
                        End If
                    Else
                        value(i).value = "Not Enabled"
                    End If

                ' With fuel disabled the cell keeps "--". It also stays "--" at 9 rpm or less,
                ' where no duty is shown.
                Case 4  'F: Duty

                    If engineData.fuelEnable > 0 Then
                        If realTimeData.rpm.cal > 9 Then
                            'fuel duty is not meaningful if not running.
                            If (realTimeData.systemStatus1 And &H10) = &H10 Then
                                value(i).foreColor = foreColorDataWarning
                                value(i).backColor = backColorDataWarning
                                value(i).toolTip = "Duty Cycle: Clipped"
                            End If
                            value(i).value = Format$(realTimeData.duty.cal, realTimeData.duty.format) & realTimeData.duty.unit
                        End If

                    Else
                    End If

                ' MAF_CHANNEL_NONE means no MAF sensor is configured, and all three MAF codes then
                ' keep "--".
                Case 10 'MAF
                    'add 7/19/07
                    If engineData.mafSensorChannel <> MAF_CHANNEL_NONE Then
                        If ((realTimeData.sensorHighStatus And MAF_BIT) Or (realTimeData.sensorLowStatus And MAF_BIT)) Then
                            'value(i) is out of range (either high or low.
                            value(i).foreColor = foreColorDataWarning
                            value(i).backColor = backColorDataWarning
                            value(i).toolTip = "Out of Range"
                        End If
                        value(i).value = Format$(realTimeData.maf.cal, "F2") & " g/sec"
                    End If

                Case 11 'MAF Load
                    'add 7/19/07
                    If engineData.mafSensorChannel <> MAF_CHANNEL_NONE Then
                        value(i).value = Format$(realTimeData.mafLoad.cal, "F2") & " g/rev"
                    End If


                Case 12 'MAF Load Rate
                    'add 7/19/07
                    If engineData.mafSensorChannel <> MAF_CHANNEL_NONE Then
                        value(i).value = Format$(realTimeData.mafLoadRate, "F1") & " g/rev/sec"
                    End If


                ' Battery is always shown, with no enable check.
                Case 16 'Battery
                    value(i).value = Format$(realTimeData.battery.cal, realTimeData.battery.format) & realTimeData.battery.unit


                ' Codes 20 to 27 show each analog channel's userValue with two decimals and no
                ' unit.
                Case 20 'User Analog #1
                    value(i).value = realTimeData.userAnalog(0).userValue.ToString("F2")

                Case 21 'User Analog #2
                    value(i).value = realTimeData.userAnalog(1).userValue.ToString("F2")

                Case 22 'User Analog #3
                    value(i).value = realTimeData.userAnalog(2).userValue.ToString("F2")

                Case 23 'User Analog #4
                    value(i).value = realTimeData.userAnalog(3).userValue.ToString("F2")

                Case 24 'User Analog #5
                    ' When user temperature 1 is enabled, channel 5 shows that temperature with
                    ' one decimal and the air-temperature unit instead of its userValue.
                    If engineData.user1TempEnable > 0 Then
                        value(i).value = realTimeData.user1Temp.cal.ToString("F1") & realTimeData.air.unit
                    Else
                        value(i).value = realTimeData.userAnalog(4).userValue.ToString("F2")
                    End If

                Case 25 'User Analog #6
                    value(i).value = realTimeData.userAnalog(5).userValue.ToString("F2")

                Case 26 'User Analog #7
                    If engineData.user2TempEnable > 0 Then
                        value(i).value = realTimeData.user2Temp.cal.ToString("F1") & realTimeData.air.unit
                    Else
                        value(i).value = realTimeData.userAnalog(6).userValue.ToString("F2")
                    End If

                Case 27 'User Analog #8
                    value(i).value = realTimeData.userAnalog(7).userValue.ToString("F2")


                ' Codes 28 to 35 show the same eight channels as cal values in volts.
                Case 28 'Analog #1
                    value(i).value = realTimeData.userAnalog(0).cal.ToString("F2") & " V"
                Case 29 'Analog #2
                    value(i).value = realTimeData.userAnalog(1).cal.ToString("F2") & " V"
                Case 30 'Analog #3
                    value(i).value = realTimeData.userAnalog(2).cal.ToString("F2") & " V"
                Case 31 'Analog #4
                    value(i).value = realTimeData.userAnalog(3).cal.ToString("F2") & " V"
                Case 32 'Analog #5
                    value(i).value = realTimeData.userAnalog(4).cal.ToString("F2") & " V"
                Case 33 'Analog #6
                    value(i).value = realTimeData.userAnalog(5).cal.ToString("F2") & " V"
                Case 34 'Analog #7
                    value(i).value = realTimeData.userAnalog(6).cal.ToString("F2") & " V"
                Case 35 'Analog #8
                    value(i).value = realTimeData.userAnalog(7).cal.ToString("F2") & " V"

                ' Each user frequency code tests its own bit of frequencyChannelEnable, &H1 to &H8
                ' for channels 1 to 4. For example, an enable value of &H5 shows channels 1 and 3
                ' and leaves 2 and 4 as "--".
                Case 43 'Digital Frequency #1
                    If engineData.frequencyChannelEnable And &H1 Then
                        value(i).value = realTimeData.digitalInputFrequency(0).userValue.ToString("F1")
                    Else
                        value(i).value = "--"
                    End If

                ' The raw frequency codes 36 to 42 show Hz only for inputs configured as frequency
                ' type.
                Case 36 'Digital Frequency #1
                    If engineData.digitalInputType(0) = frmGlobal.DIGITAL_INPUT_TYPE_FREQUENCY Then
                        value(i).value = realTimeData.digitalInputFrequency(0).cal.ToString("F1") & " Hz"
                    Else
                        value(i).value = "--"
                    End If


                Case 44 'Digital Frequency #2
                    If engineData.frequencyChannelEnable And &H2 Then
                        value(i).value = realTimeData.digitalInputFrequency(1).userValue.ToString("F1")
                    Else
                        value(i).value = "--"
                    End If

                Case 37 'Digital Frequency #2
                    If engineData.digitalInputType(1) = frmGlobal.DIGITAL_INPUT_TYPE_FREQUENCY Then
                        value(i).value = realTimeData.digitalInputFrequency(1).cal.ToString("F1") & " Hz"
                    Else
                        value(i).value = "--"
                    End If

                Case 45 'Digital Frequency #3
                    If engineData.frequencyChannelEnable And &H4 Then
                        value(i).value = realTimeData.digitalInputFrequency(2).userValue.ToString("F1")
                    Else
                        value(i).value = "--"
                    End If

                Case 38 'Digital Frequency #3
                    If engineData.digitalInputType(2) = frmGlobal.DIGITAL_INPUT_TYPE_FREQUENCY Then
                        value(i).value = realTimeData.digitalInputFrequency(2).cal.ToString("F1") & " Hz"
                    Else
                        value(i).value = "--"
                    End If

                Case 46 'Digital Frequency #4
                    If engineData.frequencyChannelEnable And &H8 Then
                        value(i).value = realTimeData.digitalInputFrequency(3).userValue.ToString("F1")
                    Else
                        value(i).value = "--"
                    End If

                Case 39 'Digital Frequency #4
                    If engineData.digitalInputType(3) = frmGlobal.DIGITAL_INPUT_TYPE_FREQUENCY Then
                        value(i).value = realTimeData.digitalInputFrequency(3).cal.ToString("F1") & " Hz"
                    Else
                        value(i).value = "--"
                    End If

                Case 40 'Digital Frequency #5
                    If engineData.digitalInputType(4) = frmGlobal.DIGITAL_INPUT_TYPE_FREQUENCY Then
                        value(i).value = realTimeData.digitalInputFrequency(4).cal.ToString("F1") & " Hz"
                    Else
                        value(i).value = "--"
                    End If

                Case 41 'Digital Frequency #6
                    If engineData.digitalInputType(5) = frmGlobal.DIGITAL_INPUT_TYPE_FREQUENCY Then
                        value(i).value = realTimeData.digitalInputFrequency(5).cal.ToString("F1") & " Hz"
                    Else
                        value(i).value = "--"
                    End If

                Case 42 'Digital Frequency #7
                    If engineData.digitalInputType(6) = frmGlobal.DIGITAL_INPUT_TYPE_FREQUENCY Then
                        value(i).value = realTimeData.digitalInputFrequency(6).cal.ToString("F1") & " Hz"
                    Else
                        value(i).value = "--"
                    End If


                ' Compensation factors are held in tenths of a percent, so a stored 125 shows as
                ' "12.5 %".
                Case 47 'F: Accel Comp
                    value(i).value = (compFactors.accelFuelComp / 10.0F).ToString("F1") & " %"

                Case 48 'F: Starting Comp
                    value(i).value = (compFactors.startingFuelComp / 10.0F).ToString("F1") & " %"

                Case 49 'F: Air Comp
                    If engineData.fuelCompAirEnable > 0 Then
                        value(i).value = (compFactors.airTempFuelComp / 10.0F).ToString("F1") & " %"
                    Else
                        value(i).value = "--"
                    End If


                Case 50 'F: Water Comp
                    value(i).value = (compFactors.waterTempFuelComp / 10.0F).ToString("F1") & " %"

                Case 51 'F: Barometer Comp
                    value(i).value = (compFactors.barometerFuelComp / 10.0F).ToString("F1") & " %"

                Case 52 'F: MAP Comp
                    value(i).value = (compFactors.mapFuelComp / 10.0F).ToString("F1") & " %"

                Case 53 'F: User #1 Comp
                    value(i).value = (compFactors.userFuelComp(0) / 10.0F).ToString("F1") & " %"


                Case 54 'F: User #2 Comp
                    value(i).value = (compFactors.userFuelComp(1) / 10.0F).ToString("F1") & " %"

                Case 55 'F: User #3 Comp
                    value(i).value = (compFactors.userFuelComp(2) / 10.0F).ToString("F1") & " %"

                Case 56 'F: User #4 Comp
                    value(i).value = (compFactors.userFuelComp(3) / 10.0F).ToString("F1") & " %"

                Case 57 'F: User #5 Comp
                    value(i).value = (compFactors.userFuelComp(4) / 10.0F).ToString("F1") & " %"

                Case 58 'F: User #6 Comp
                    value(i).value = (compFactors.userFuelComp(5) / 10.0F).ToString("F1") & " %"

                Case 59 'F: User #7 Comp
                    value(i).value = (compFactors.userFuelComp(6) / 10.0F).ToString("F1") & " %"

                Case 60 'F: User #8 Comp
                    value(i).value = (compFactors.userFuelComp(7) / 10.0F).ToString("F1") & " %"

                Case 61 'F: STF #1
                    ' The short-term trims show only when their lambda sensor channel is set,
                    ' because a channel of 0 means the sensor is disabled.
                    If engineData.lambda1SensorChannel > 0 Then
                        value(i).value = (compFactors.lambda1Stf / 10.0F).ToString("F1") & " %"
                    Else
                        value(i).value = "--"
                    End If

                Case 62 'F: STF #2
                    If engineData.lambda2SensorChannel > 0 Then
                        value(i).value = (compFactors.lambda2Stf / 10.0F).ToString("F1") & " %"
                    Else
                        value(i).value = "--"
                    End If

                Case 63 'F: LTF
                    value(i).value = (compFactors.lambdaLtf / 10.0F).ToString("F1") & " %"

                ' The ignition compensations are also in tenths, but they are shown in degrees
                ' using myDegChar; for example, -35 shows as "-3.5" followed by that character.
                Case 64 'Air Comp
                    If engineData.ignitionCompAirEnable > 0 Then
                        value(i).value = (compFactors.airTempIgnitionComp / 10.0F).ToString("F1") & myDegChar
                    End If

                Case 65 'Water Comp
                    If engineData.ignitionCompWaterEnable > 0 Then
                        value(i).value = (compFactors.waterTempIgnitionComp / 10.0F).ToString("F1") & myDegChar
                    End If

                Case 68 'User #1 Comp
                    ' A user ignition compensation shows only when its slot is both enabled and
                    ' set to modify ignition; otherwise it keeps "--".
                    If engineData.user(0).type = USER_TYPE_MODIFY_IGNITION And engineData.user(0).enable > 0 Then
                        value(i).value = (compFactors.userIgnitionComp(0) / 10.0F).ToString("F1") & myDegChar
                    End If

                Case 69 'User #2 Comp
                    If engineData.user(1).type = USER_TYPE_MODIFY_IGNITION And engineData.user(1).enable > 0 Then
                        value(i).value = (compFactors.userIgnitionComp(1) / 10.0F).ToString("F1") & myDegChar
                    End If

                Case 70 'User #3 Comp
                    If engineData.user(2).type = USER_TYPE_MODIFY_IGNITION And engineData.user(2).enable > 0 Then
                        value(i).value = (compFactors.userIgnitionComp(2) / 10.0F).ToString("F1") & myDegChar
                    End If

                Case 71 'User #4 Comp
                    If engineData.user(3).type = USER_TYPE_MODIFY_IGNITION And engineData.user(3).enable > 0 Then
                        value(i).value = (compFactors.userIgnitionComp(3) / 10.0F).ToString("F1") & myDegChar
                    End If
                Case 72 'User #5 Comp
                    If engineData.user(4).type = USER_TYPE_MODIFY_IGNITION And engineData.user(4).enable > 0 Then
                        value(i).value = (compFactors.userIgnitionComp(4) / 10.0F).ToString("F1") & myDegChar
                    End If
                Case 73 'User #6 Comp
                    If engineData.user(5).type = USER_TYPE_MODIFY_IGNITION And engineData.user(5).enable > 0 Then
                        value(i).value = (compFactors.userIgnitionComp(5) / 10.0F).ToString("F1") & myDegChar
                    End If
                Case 74 'User #7 Comp
                    If engineData.user(6).type = USER_TYPE_MODIFY_IGNITION And engineData.user(6).enable > 0 Then
                        value(i).value = (compFactors.userIgnitionComp(6) / 10.0F).ToString("F1") & myDegChar
                    End If
                Case 75 'User #8 Comp
                    If engineData.user(7).type = USER_TYPE_MODIFY_IGNITION And engineData.user(7).enable > 0 Then
                        value(i).value = (compFactors.userIgnitionComp(7) / 10.0F).ToString("F1") & myDegChar
                    End If

                ' The idle speed target is shown with no decimals and no unit, and only when IAC
                ' is enabled.
                Case 76 'IAC Rpm
                    If engineData.iacEnable > 0 Then
                        value(i).value = realTimeData.iacRpm.ToString("F0")
                    End If

                Case 77 'IAC Position
                    If engineData.iacEnable > 0 Then
                        ' Stepper and STAR idle valves show the raw position as a step count.
                        ' Other types treat the position as half-percent units, so 150 shows as
                        ' "75.0 %".
                        If engineData.iacType = IAC_TYPE_STEPPER Or engineData.iacType = IAC_TYPE_STAR Then
                            value(i).value = realTimeData.iacPosition.ToString("F0")
                        Else
                            value(i).value = (realTimeData.iacPosition / 2.0F).ToString("F1") & " %"
                        End If
                    End If

                ' Raw PWM duty is converted by EcuUnitsToPwm and shown with one decimal. A
                ' disabled PWM output keeps "--".
                Case 78 'PWM #1
                    If engineData.pwm(0).enable > 0 Then
                        value(i).value = (EcuUnitsToPwm(realTimeData.pwmDuty(0))).ToString("F1") & " %"
                    End If

                Case 79 'PWM #2
                    If engineData.pwm(1).enable > 0 Then
                        value(i).value = (EcuUnitsToPwm(realTimeData.pwmDuty(1))).ToString("F1") & " %"
                    End If

                Case 80 'PWM #3
                    If engineData.pwm(2).enable > 0 Then
                        value(i).value = (EcuUnitsToPwm(realTimeData.pwmDuty(2))).ToString("F1") & " %"
                    End If

                Case 81 'PWM #4
                    If engineData.pwm(3).enable > 0 Then
                        value(i).value = (EcuUnitsToPwm(realTimeData.pwmDuty(3))).ToString("F1") & " %"
                    End If

                Case 82 'PWM #5
                    If engineData.pwm(4).enable > 0 Then
                        value(i).value = (EcuUnitsToPwm(realTimeData.pwmDuty(4))).ToString("F1") & " %"
                    End If

                Case 83 'PWM #6
                    If engineData.pwm(5).enable > 0 Then
                        value(i).value = (EcuUnitsToPwm(realTimeData.pwmDuty(5))).ToString("F1") & " %"
                    End If

                Case 84 'PWM #7
                    If engineData.pwm(6).enable > 0 Then
                        value(i).value = (EcuUnitsToPwm(realTimeData.pwmDuty(6))).ToString("F1") & " %"
                    End If

                Case 85 'PWM #8
                    If engineData.pwm(7).enable > 0 Then
                        value(i).value = (EcuUnitsToPwm(realTimeData.pwmDuty(7))).ToString("F1") & " %"
                    End If


                ' The wheel speeds show only with traction control enabled. Index 2 of each array
                ' backs the combined "Driven" and "Non-Driven" entries.
                Case 86 'TC: Driven #1 
                    If engineData.tcEnable > 0 Then
                        value(i).value = realTimeData.tcDrivenWheelSpeed(0).ToString("F1") & speedUnits
                    End If

                Case 87 'TC: Driven #2 
                    If engineData.tcEnable > 0 Then
                        value(i).value = realTimeData.tcDrivenWheelSpeed(1).ToString("F1") & speedUnits
                    End If

                Case 88 'TC: Driven
                    If engineData.tcEnable > 0 Then
                        value(i).value = realTimeData.tcDrivenWheelSpeed(2).ToString("F1") & speedUnits
                    End If

                Case 89 'TC: Non-Driven #1
                    If engineData.tcEnable > 0 Then
                        value(i).value = realTimeData.tcNonDrivenWheelSpeed(0).ToString("F1") & speedUnits
                    End If

                Case 90 'TC: Non-Driven #2
                    If engineData.tcEnable > 0 Then
                        value(i).value = realTimeData.tcNonDrivenWheelSpeed(1).ToString("F1") & speedUnits
                    End If

                Case 91 'TC: Non-Driven
                    If engineData.tcEnable > 0 Then
                        value(i).value = realTimeData.tcNonDrivenWheelSpeed(2).ToString("F1") & speedUnits
                    End If


                ' The desired value is stored in tenths and is read as a speed rate or as a slip
                ' percent, depending on tcType. Any other tcType leaves "--".
                Case 92 'TC: Desired
                    If engineData.tcEnable > 0 Then
                        Select Case engineData.tcType
                            Case frmGlobal.TC_TYPE_RATE
                                value(i).value = (realTimeData.tcDesiredValue / 10.0F).ToString("F1") & speedUnits & "/sec"
                            Case frmGlobal.TC_TYPE_SLIP
                                value(i).value = (realTimeData.tcDesiredValue / 10.0F).ToString("F1") & " %"
                        End Select
                    End If

                Case 93 'TC: Measured
                    If engineData.tcEnable > 0 Then
                        Select Case engineData.tcType
                            Case frmGlobal.TC_TYPE_RATE
                                value(i).value = realTimeData.tcWheelSpeedRateOfChange.ToString("F1") & speedUnits & "/sec"
                            Case frmGlobal.TC_TYPE_SLIP
                                value(i).value = realTimeData.tcSlipPercent.ToString("F1") & " %"
                        End Select
                    End If

                Case 94 'TC: Ign Comp
                    If engineData.tcEnable > 0 Then
                        value(i).value = (compFactors.tcIgnitionComp / 10.0F).ToString("F1") & myDegChar

                    End If

                Case 95 'TC: Ign cut
                    If engineData.tcEnable > 0 Then
                        value(i).value = realTimeData.tcIgnitionCutPercent.ToString("F1") & " %"
                    End If

                ' The speed limiter reading is converted by ecuUnitsToSpeed and shown with no
                ' decimals in the selected speed unit.
                Case 96 'SL Speed
                    If engineData.slEnable > 0 Then
                        value(i).value = ecuUnitsToSpeed(realTimeData.slSpeed).ToString("F0") & speedUnits
                    Else
                        value(i).value = "--"
                    End If


                ' A code not handled above shows "Unknown"; for example, 66 and 67 (I: Baro and I:
                ' MAP) are listed but have no case here.
                Case Else
                    value(i).value = "Unknown"
            End Select
        Next

        ' Pairs are filled row by row, so the pair at column x of row y takes index y * numCols +
        ' x / 2. In a 2 x 5 layout, row 1, columns 4 and 5 show position 8.
        index = 0
        For y As Int32 = 0 To grid.RowCount - 1
            For x As Int32 = 0 To grid.ColumnCount - 1 Step 2
                ' Positions set to "Not Used" get an empty name cell, so together with case 0 the
                ' whole pair shows blank.
                If value(index).name = displayNameArray(0) Then
                    grid(x, y).Value = ""
                Else
                    grid(x, y).Value = value(index).name
                End If
                grid(x, y).Style.BackColor = value(index).backColor
                grid(x, y).Style.ForeColor = value(index).foreColor
                grid(x, y).ToolTipText = value(index).toolTip
                ' Cell borders are switched off for the whole grid, not only for this cell.
                grid.CellBorderStyle = DataGridViewCellBorderStyle.None

                ' The value cell repeats the name cell's colors and tooltip, so a warning colors
                ' the whole pair.
                grid(x + 1, y).Value = value(index).value
                grid(x + 1, y).Style.ForeColor = value(index).foreColor
                grid(x + 1, y).Style.BackColor = value(index).backColor
                grid(x + 1, y).ToolTipText = value(index).toolTip

                index += 1
            Next
        Next

        ' Selection colors are made equal to each cell's own colors, so the selected cell looks
        ' like the others.
        With grid
            For y As Int32 = 0 To .RowCount - 1
                For x As Int32 = 0 To .ColumnCount - 1
                    .Item(x, y).Style.SelectionBackColor = .Item(x, y).Style.BackColor
                    .Item(x, y).Style.SelectionForeColor = .Item(x, y).Style.ForeColor
                Next
            Next
        End With

        ' Refresh also repaints the form, which redraws the digital lamps from the latest
        ' realTimeData.
        Me.Refresh()

    End Sub

    ''' <summary>
    ''' Turns the stored size index into a grid layout, resizes the grid and relabels every position
    ''' from myDisplayNames. It also sets cell fonts and the digital menu check, then fills in
    ''' values; the cell sizes are set later by moveGrid.
    ''' </summary>
    Private Sub loadData()

        ' Sizes 0 to 5 give 1 row of 1 to 6 pairs, 6 to 11 give 2 rows, 12 to 15 give 3 rows, and
        ' so on. For example, size 10 gives 2 rows of 5 pairs, which is 10 grid columns.
        Select Case myDisplaySize(myIndex)
            Case 0
                numRows = 1
                numCols = 1
            Case 1
                numRows = 1
                numCols = 2
            Case 2
                numRows = 1
                numCols = 3
            Case 3
                numRows = 1
                numCols = 4
            Case 4
                numRows = 1
                numCols = 5
            Case 5
                numRows = 1
                numCols = 6
            Case 6
                numRows = 2
                numCols = 1
            Case 7
                numRows = 2
                numCols = 2
            Case 8
                numRows = 2
                numCols = 3
            Case 9
                numRows = 2
                numCols = 4
            Case 10
                numRows = 2
                numCols = 5
            Case 11
                numRows = 2
                numCols = 6
            Case 12
                numRows = 3
                numCols = 1
            Case 13
                numRows = 3
                numCols = 2
            Case 14
                numRows = 3
                numCols = 3
            Case 15
                numRows = 3
                numCols = 4
            Case 16
                numRows = 4
                numCols = 1
            Case 17
                numRows = 4
                numCols = 2
            Case 18
                numRows = 4
                numCols = 3
            Case 19
                numRows = 5
                numCols = 1
            Case 20
                numRows = 5
                numCols = 2
            Case 21
                numRows = 6
                numCols = 1
            Case 22
                numRows = 6
                numCols = 2
            ' Any size index outside 0 to 22 falls back to a single pair.
            Case Else
                numRows = 1
                numCols = 1
        End Select

        ' Each pair needs a name column and a value column, hence twice the pair count.
        grid.ColumnCount = numCols * 2
        grid.RowCount = numRows


        ' Names are taken for all twelve positions, not only the visible ones, so displayNameArray
        ' must already be filled (SetupFrame does that first).
        For i As Int32 = 0 To UBound(value)
            value(i).name = displayNameArray(myDisplayNames(i, myIndex))
        Next

        'Define font size.
        For y As Int32 = 0 To grid.RowCount - 1
            For x As Int32 = 0 To grid.ColumnCount - 1
                ' A new Font object is created for every cell at the current displayFontSize.
                grid(x, y).Style.Font = New System.Drawing.Font("Arial", displayFontSize, FontStyle.Regular)
            Next
        Next

        ' The menu check mark follows the stored setting each time the layout is reloaded.
        menuInlcudeDigital.Checked = myDisplayIncludeDigital(myIndex)

        Call updateValues()


    End Sub

    ''' <summary>
    ''' Ignored until SetupWindow has built the controls, because moveGrid positions the labels that
    ''' SetupFrame creates.
    ''' </summary>
    Private Sub frmDisplay_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        If setupFlag = False Then
            Call moveGrid()
            Call updateValues()
            Me.Refresh()
        End If

    End Sub

    ''' <summary>
    ''' Bounds are saved only when the user finishes dragging or resizing, not on every Resize
    ''' event.
    ''' </summary>
    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ResizeEnd
        Call SaveFormPosition()
        Me.Refresh()
    End Sub


    ''' <summary>
    ''' Paints the digital input and output lamps beside the two captions below the grid, using the
    ''' form's Graphics. Green means on, gray off, and yellow is the third state of the output loop.
    ''' </summary>
    Private Sub drawInputs(ByVal e As System.Drawing.Graphics)
        Dim digitalFlag As Byte
        Dim colorFlag As Int32

        Dim yellowBrush As New SolidBrush(Color.Yellow)
        Dim redBrush As New SolidBrush(Color.Red)
        Dim greenBrush As New SolidBrush(Color.LimeGreen)
        Dim blackPen As New Pen(Color.Black)
        Dim grayBrush As New SolidBrush(Color.Gray)
        Dim digitalSize As Single
        Dim digitalTop As Single
        Dim digitalLeft As Single
        Dim digitalSizeF As SizeF
        Dim increment As Int32


        ' Nothing is drawn when this window's digital rows are turned off; moveGrid then gives the
        ' grid the full height.
        If (myDisplayIncludeDigital(myIndex) = False) Then
            Exit Sub
        End If

        With myLabel(0)
            digitalSizeF = e.MeasureString(.Text, .Font)
            'Set digital size.
            digitalSize = CSng(digitalSizeF.Height / 1.4)
            ' Lamp diameter is the caption's text height divided by 1.4 and is centred on it. A
            ' 16-pixel text height gives a diameter of about 11.4 and a top offset of about 2.3.
            digitalTop = .Top + (digitalSizeF.Height - digitalSize) / 2
            increment = 0

            ' Only inputs 0, 1, 5 and 6 get lamps, and a blank slot follows input 1. The lamps
            ' therefore sit at slots 0, 1, 3 and 4 after the caption.
            For i As Int32 = 0 To UBound(engineData.digitalInputType)

                If ((i = 0) Or (i = 1) Or (i = 5) Or (i = 6)) Then
                    ' Input i is tested against bit 2^i of inputStatus; for example, input 5 uses
                    ' &H20.
                    digitalFlag = CByte(2 ^ i)
                    ' Each lamp slot is the diameter plus 6 pixels wide, and the first slot starts
                    ' 10 pixels after the caption text.
                    digitalLeft = myLabel(0).Left + digitalSizeF.Width + 10 + (digitalSize + 6) * increment

                    ' An input configured for frequency shows green when its measured frequency is
                    ' above zero, instead of reading its status bit.
                    If engineData.digitalInputType(i) = frmGlobal.DIGITAL_INPUT_TYPE_FREQUENCY Then
                        If realTimeData.digitalInputFrequency(i).cal > 0 Then
                            e.FillEllipse(greenBrush, digitalLeft, digitalTop, digitalSize, digitalSize)
                            e.DrawEllipse(blackPen, digitalLeft, digitalTop, digitalSize, digitalSize)
                        Else
                            e.FillEllipse(grayBrush, digitalLeft, digitalTop, digitalSize, digitalSize)
                            e.DrawEllipse(blackPen, digitalLeft, digitalTop, digitalSize, digitalSize)
                        End If
                    Else
                        If (digitalFlag And realTimeData.inputStatus) Then
                            'On.
                            e.FillEllipse(greenBrush, digitalLeft, digitalTop, digitalSize, digitalSize)
                            e.DrawEllipse(blackPen, digitalLeft, digitalTop, digitalSize, digitalSize)
                        Else
                            e.FillEllipse(grayBrush, digitalLeft, digitalTop, digitalSize, digitalSize)
                            e.DrawEllipse(blackPen, digitalLeft, digitalTop, digitalSize, digitalSize)
                        End If
                    End If
                    increment += 1
                End If

                If (i = 1) Then
                    'Insert space.
                    increment += 1
                End If
            Next
        End With

        With myLabel(1)
            digitalSizeF = e.MeasureString(.Text, .Font)
            'Set digital size.
            digitalSize = CSng(digitalSizeF.Height / 1.4)
            digitalTop = .Top + (digitalSizeF.Height - digitalSize) / 2
            increment = 0

            ' Outputs 0 to 7 use bit 2^i of the first enable and status bytes. Outputs 8 and 9 use
            ' bits &H20 and &H10 of the second pair of bytes.
            For i As Int32 = 0 To UBound(engineData.digitalOutputType)

                digitalLeft = myLabel(1).Left + digitalSizeF.Width + 10 + (digitalSize + 6) * increment

                If i < 8 Then
                    digitalFlag = CByte(2 ^ i)

                    If (realTimeData.digitalOutputEnable1 And digitalFlag) Then
                        ' An enabled output also shows as on when its PWM duty is above zero, even
                        ' if its status bit is clear.
                        If (realTimeData.output1Status And digitalFlag) Or (realTimeData.pwmDuty(i) > 0) Then
                            colorFlag = 1 'On.
                        Else
                            colorFlag = 2 'Off.
                        End If
                        ' An idle-PWM output is shown as on while IAC is enabled and the idle
                        ' position is above zero.
                        If engineData.digitalOutputType(i) = frmGlobal.DIGITAL_OUTPUT_TYPE_IDLE_PWM Then
                            If realTimeData.iacPosition > 0 And engineData.iacEnable > 0 Then
                                colorFlag = 1 'On.
                            End If
                        End If

                    Else
                        colorFlag = 3 'not used.
                    End If

                Else
                    If i = 8 Then
                        digitalFlag = &H20
                    End If

                    If i = 9 Then
                        digitalFlag = &H10
                    End If

                    If (realTimeData.digitalOutputEnable2 And digitalFlag) Then
                        If (realTimeData.output2Status And digitalFlag) Then
                            colorFlag = 1 'On.
                        Else
                            colorFlag = 2 'Off.
                        End If
                    Else
                        colorFlag = 3 'not used.
                    End If
                End If

                ' With the ECU offline, every output lamp is drawn gray, whatever the stored
                ' status says.
                If ecuOnline = False Then
                    colorFlag = 2 'Off.
                End If

                ' colorFlag 1, 2 and 3 become cases 0, 1 and 2: green, gray and yellow.
                Select Case colorFlag - 1
                    Case 0 'On.
                        e.FillEllipse(greenBrush, digitalLeft, digitalTop, digitalSize, digitalSize)
                        e.DrawEllipse(blackPen, digitalLeft, digitalTop, digitalSize, digitalSize)
                    Case 1 'Off.
                        e.FillEllipse(grayBrush, digitalLeft, digitalTop, digitalSize, digitalSize)
                        e.DrawEllipse(blackPen, digitalLeft, digitalTop, digitalSize, digitalSize)
                    Case 2 'Error.
                        e.FillEllipse(yellowBrush, digitalLeft, digitalTop, digitalSize, digitalSize)
                        e.DrawEllipse(blackPen, digitalLeft, digitalTop, digitalSize, digitalSize)
                    Case Else
                        Debug.Print("Unknown Case drawInputs")
                End Select

                increment += 1

                ' Blank slots after outputs 3 and 7 split the lamps into groups of four, four, and
                ' the rest.
                If (i = 3) Then
                    'Insert space.
                    increment += 1
                End If

                If (i = 7) Then
                    'Insert space.
                    increment += 1
                End If
            Next
        End With

    End Sub

    ''' <summary>
    ''' The lamps are not controls, so they are redrawn on every paint; the Refresh calls elsewhere
    ''' trigger this.
    ''' </summary>
    Private Sub frmDisplay_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        Call drawInputs(e.Graphics)
    End Sub

    ''' <summary>
    ''' The check is toggled here by hand; before setup, the menu only flips its mark and the stored
    ''' setting is left unchanged.
    ''' </summary>
    Private Sub menuInlcudeDigital_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuInlcudeDigital.Click
        menuInlcudeDigital.Checked = Not menuInlcudeDigital.Checked

        If setupFlag = False Then
            myDisplayIncludeDigital(myIndex) = menuInlcudeDigital.Checked
            Call moveGrid()
            Me.Refresh()
        End If

    End Sub

    ''' <summary>
    ''' Restores a preset layout: 2 rows of 4 pairs with ignition values when
    ''' frmGlobal.ignitionOnlyFlag is set, otherwise 2 rows of 5 pairs with fuel values added.
    ''' Digital lamps are turned on in both cases.
    ''' </summary>
    Private Sub menuDefault1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuDefault1.Click
        myDisplayIncludeDigital(myIndex) = True
        ' Only the first eight positions (or ten in the standard preset) are overwritten;
        ' positions beyond the layout keep their old codes.
        If frmGlobal.ignitionOnlyFlag Then
            myDisplaySize(myIndex) = 9
            myDisplayNames(0, myIndex) = 1 'rpm
            myDisplayNames(1, myIndex) = 6 'TPS
            myDisplayNames(2, myIndex) = 14 ' air
            myDisplayNames(3, myIndex) = 16 'battery
            myDisplayNames(4, myIndex) = 5 'ignition
            myDisplayNames(5, myIndex) = 8 'MAP
            myDisplayNames(6, myIndex) = 15 'coolant
            myDisplayNames(7, myIndex) = 13 ' baro
        Else
            'Standard Display.
            myDisplaySize(myIndex) = 10
            myDisplayNames(0, myIndex) = 1 'rpm
            myDisplayNames(1, myIndex) = 3 'fuel
            myDisplayNames(2, myIndex) = 6 'TPS
            myDisplayNames(3, myIndex) = 14 ' air
            myDisplayNames(4, myIndex) = 16 'battery
            myDisplayNames(5, myIndex) = 5 'ignition
            myDisplayNames(6, myIndex) = 4 ' F duty
            myDisplayNames(7, myIndex) = 8 'MAP
            myDisplayNames(8, myIndex) = 15 'coolant
            myDisplayNames(9, myIndex) = 13 ' baro
        End If

        ' loadData and moveGrid apply the new layout; createDisplayNameArray then resets the
        ' twelve combos so the menu shows the new selections.
        Call loadData()
        Call moveGrid()
        Call createDisplayNameArray()

    End Sub
    ''' <summary>
    ''' Second preset: 2 rows of 6 pairs covering RPM, fuel, both lambda sensors with their
    ''' short-term trims, the target lambda and the long-term trim.
    ''' </summary>
    Private Sub menuDefault2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuDefault2.Click
        myDisplaySize(myIndex) = 11
        myDisplayIncludeDigital(myIndex) = True
        myDisplayNames(0, myIndex) = 1 'RPM
        myDisplayNames(1, myIndex) = 3 'Fuel
        myDisplayNames(2, myIndex) = 6 'TPS
        myDisplayNames(3, myIndex) = 17 'Lambda #1
        myDisplayNames(4, myIndex) = 61 'STF #1

        myDisplayNames(5, myIndex) = 19 'Desired Lambda
        myDisplayNames(6, myIndex) = 5 ' Ignition
        myDisplayNames(7, myIndex) = 15 'Coolant
        myDisplayNames(8, myIndex) = 8 'MAP
        myDisplayNames(9, myIndex) = 18 'Lambda 2
        myDisplayNames(10, myIndex) = 62 'STF 2
        myDisplayNames(11, myIndex) = 63 'LTF


        Call loadData()
        Call moveGrid()
        Call createDisplayNameArray()
    End Sub

    ''' <summary>
    ''' Saves this window's layout settings to a file chosen by the user, and remembers that file's
    ''' folder for the next save or read dialog.
    ''' </summary>
    Private Sub menuSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuSave.Click

        Dim saveFileDialog1 As New SaveFileDialog
        saveFileDialog1.InitialDirectory = directoryForPeDisp
        saveFileDialog1.Filter = "peDisp Files (*.peDisp)|*.peDisp|All Files (*.*)|*.*"
        saveFileDialog1.AddExtension = True

        If saveFileDialog1.ShowDialog(Me) = DialogResult.OK Then
            ' An existing file is deleted first because FileInfo.OpenWrite does not truncate, so a
            ' shorter new write would leave old bytes at the end.
            If FileExists(saveFileDialog1.FileName) Then
                File.Delete(saveFileDialog1.FileName)
            End If

            Dim strFilePath As String = saveFileDialog1.FileName
            Dim dispFile As New FileInfo(strFilePath)
            'Set the current directory of the program to the 
            'same directory as the file we are saving to.
            directoryForPeDisp = Path.GetDirectoryName(strFilePath)

            Using writer As BinaryWriter = New BinaryWriter(dispFile.OpenWrite())

                ' Layout: size, font, the include-digital flag, then one code per position along
                ' the first dimension of myDisplayNames. menuRead reads these back as ReadByte,
                ' ReadByte, ReadBoolean and one ReadByte per code, so the order and element types
                ' written here must stay matched.
                writer.Write(myDisplaySize(myIndex))
                writer.Write(myDisplayFont(myIndex))
                writer.Write(myDisplayIncludeDigital(myIndex))
                For i As Int32 = 0 To UBound(myDisplayNames)
                    writer.Write(myDisplayNames(i, myIndex))
                Next

                writer.Close()
            End Using
        End If

    End Sub

    ''' <summary>
    ''' Loads a layout saved by menuSave into this window's column of the shared settings, then
    ''' rebuilds the grid and combos. Any exception, such as a short or unreadable file, is shown in
    ''' a message box.
    ''' </summary>
    Private Sub menuRead_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuRead.Click

        Dim openFileDialog1 As New OpenFileDialog
        openFileDialog1.InitialDirectory = directoryForPeDisp
        openFileDialog1.Filter = "peDisp Files (*.peDisp)|*.peDisp|All Files (*.*)|*.*"

        Try
            If openFileDialog1.ShowDialog(Me) = DialogResult.OK Then

                Dim strFilePath As String = openFileDialog1.FileName
                Dim dispFile As New FileInfo(strFilePath)
                'Set the current directory of the program to the 
                'same directory as the file we are reading from.
                directoryForPeDisp = Path.GetDirectoryName(strFilePath)

                Using reader As BinaryReader = New BinaryReader(dispFile.OpenRead())
                    ' The fields are read in the same order menuSave wrote them. Values are not
                    ' range-checked, so a size outside 0 to 22 falls back to one pair in loadData.
                    myDisplaySize(myIndex) = reader.ReadByte
                    myDisplayFont(myIndex) = reader.ReadByte
                    myDisplayIncludeDigital(myIndex) = reader.ReadBoolean
                    For i As Int32 = 0 To UBound(myDisplayNames)
                        myDisplayNames(i, myIndex) = reader.ReadByte
                    Next
                    reader.Close()

                End Using
            End If

            ' This runs even when the dialog was cancelled, reapplying the current settings.
            ' Setting the combo's index to the stored value leaves its handler with nothing to
            ' change.
            displayFontSize = displayFontArray(myDisplayFont(myIndex))
            ' Only the font combo is updated here; the position combos are refreshed by
            ' createDisplayNameArray below.
            displayFontCombo.SelectedIndex = myDisplayFont(myIndex)
            Call loadData()

            Call moveGrid()
            Call createDisplayNameArray()

        Catch ex As Exception
            ' The message box shows the exception's message; the settings already read before the
            ' failure stay in place.
            MsgBox(ex.Message)
        End Try
    End Sub
End Class
