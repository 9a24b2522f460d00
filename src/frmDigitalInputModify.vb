' Edits the digital-input fuel and ignition compensation settings held in engineData and shows
' live input states in a read-only grid. The constructor builds the controls in setupFrame, and
' SetupWindow restores the saved window placement, lays the controls out in moveForm and fills
' them from engineData in loadData. While setupFlag is True, every change handler ignores events,
' so loading values into the controls never writes them back. After setup, each user edit updates
' the matching engineData field and calls WriteDigitalInputComp only when the value actually
' changed. updateGrid is public and repaints the status column from compFactors and realTimeData.
Option Explicit On
#Region " Imports "

Imports System.Windows.Forms

#End Region

Partial Public Class frmDigitalInputModify

#Region " Windows Form Variables "
    ''' <summary>
    ''' Index into saveWindow and the value published to windowWithFocus; fixed in the constructor
    ''' to the fuel/ignition entry.
    ''' </summary>
    Private windowNumber As Integer

    ' flag set when loading form data so we don't trigger change routines
    Private setupFlag As Boolean

    ' 'Digital Input Fuel Comp (%)
    Private fuelFrame As MyFrameBox
    Private fuelEnable As CheckBox
    ''' <summary>
    ''' Bound 6 gives seven boxes, indexes 0 to 6, labelled DI #1 to DI #7; the same index selects
    ''' the engineData.digitalInputFuelComp entry and the invert bit.
    ''' </summary>
    Private fuelText(6) As MyTextBox
    Private fuelLabel(6) As Label
    Private fuelInvertCheckBox(6) As CheckBox
    Private fuelFilter As MyComboBox
    Private fuelFilterLabel As Label

    ' 'Digital Input Ecu Ign Comp (?CA)
    Private ignFrame As MyFrameBox
    Private ignEnable As CheckBox
    ''' <summary>
    ''' Parallel to fuelText, but each entry maps to engineData.digitalInputIgnComp and is converted
    ''' with the angle routines instead of percent.
    ''' </summary>
    Private ignText(6) As MyTextBox
    Private ignlabel(6) As Label
    Private ignInvertCheckBox(6) As CheckBox
    Private ignFilter As MyComboBox
    Private ignFilterLabel As Label


    ''' <summary>
    ''' Two columns, a caption and a live value, with one row per DATA_ROW_* constant below.
    ''' </summary>
    Private dataGrid As simpleGrid

    ''' <summary>
    ''' Row numbers in dataGrid; DATA_ROW_DI_1 + n is the row for input index n, so the digital
    ''' input rows must stay consecutive.
    ''' </summary>
    Const DATA_ROW_FUEL As Integer = 0
    Const DATA_ROW_IGN As Integer = 1
    Const DATA_ROW_DI_1 As Integer = 2
    Const DATA_ROW_DI_2 As Integer = 3
    Const DATA_ROW_DI_3 As Integer = 4
    Const DATA_ROW_DI_4 As Integer = 5
    Const DATA_ROW_DI_5 As Integer = 6
    Const DATA_ROW_DI_6 As Integer = 7
    Const DATA_ROW_DI_7 As Integer = 8


#End Region

#Region " Form Constructor "
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' structures to load it with defaults
        setupFlag = True
        ' Set before setupFrame so AutoSize labels and checkboxes are measured in this font when
        ' moveForm later reads their widths.
        Font = New Drawing.Font("Arial", fontSize8, FontStyle.Regular)
        setupFrame()

        windowNumber = WindowName.win_frmDigitalInputModify_Fuel_Ign
        Me.Text = "Digital Inputs Modify Fuel/Ignition"


    End Sub
#End Region

#Region " Form Event Handlers "

    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        windowWithFocus = windowNumber
    End Sub

    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
        windowWithFocus = WindowName.win_None
    End Sub

    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing

        'only save window as closed if the user wants it closed, not if Windows or the system wants to
        If e.CloseReason = CloseReason.UserClosing Then
            'do not close, windows/etc are calling to close when application shutting down and saving as not
            ' open wrong next time

            saveWindow(windowNumber).open = False
        End If

        ' The window state is saved on every close, including system shutdown, while the open flag
        ' is cleared only on a user close.
        saveWindow(windowNumber).windowState = Me.WindowState

        ' When overrideDisposeFlag is set the close is cancelled and the form is only hidden, so
        ' this instance and its controls survive and SetupWindow can show it again.
        If overrideDisposeFlag Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Shows the form and loads it; setupFlag is raised first so that loadData's assignments to
    ''' Checked, SelectedIndex and Text fire handlers that do nothing.
    ''' </summary>
    Public Sub SetupWindow()
        setupFlag = True

        saveWindow(windowNumber).open = True

        ' Saved position and the fixed 765x320 client size apply only in Normal state, so a
        ' maximized or minimized form keeps the bounds Windows manages.
        If (Me.WindowState = FormWindowState.Normal) Then
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
            ClientSize = New Point(765, 320)
        End If
        Me.WindowState = saveWindow(windowNumber).windowState
        Me.Visible = True

        ' Layout must come before the values are loaded, and moveForm sizes the frames from
        ' ClientSize set just above.
        moveForm()
        loadData()

        setupFlag = False

    End Sub

    ''' <summary>
    ''' Only Normal-state bounds are stored, so the restore size of a maximized window is never
    ''' overwritten with its maximized size.
    ''' </summary>
    Public Sub SaveFormPosition()

        If (Me.WindowState = FormWindowState.Normal) Then
            saveWindow(windowNumber).top = Me.Top
            saveWindow(windowNumber).left = Me.Left
            saveWindow(windowNumber).width = Me.Width
            saveWindow(windowNumber).height = Me.Height
        End If
    End Sub

    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ResizeEnd
        SaveFormPosition()
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Creates every control once and wires its handler; the controls get no positions here,
    ''' because moveForm places them.
    ''' </summary>
    Private Sub setupFrame()
        Dim x As Integer
        Dim y As Integer
        Dim z As Integer
        Dim z1 As Integer
        Dim z2 As Integer
        Dim col As Integer
        Dim row As Integer


        fuelFrame = New MyFrameBox
        Me.Controls.Add(fuelFrame)
        With fuelFrame
            .Text = "Digital Input Fuel Comp (%)"
        End With

        fuelEnable = New CheckBox
        fuelFrame.Controls.Add(fuelEnable)
        With fuelEnable
            .AutoSize = True
            .Text = "Enable"

            AddHandler .CheckedChanged, AddressOf fuelEnable_CheckChanged
        End With

        ' Each box's Tag holds its array index, which the LostFocus handlers read back to find the
        ' matching engineData slot.
        For x = 0 To UBound(fuelText)
            fuelText(x) = New MyTextBox
            fuelFrame.Controls.Add(fuelText(x))
            With fuelText(x)
                .Tag = x
                .Width = 50
                ' Fuel bounds of 50 to 200 are in the same percent units that loadData displays
                ' and PercentToEcuUnits converts.
                .myMinValue = 50
                .myMaxValue = 200
                .TextAlign = HorizontalAlignment.Center

                AddHandler .LostFocus, AddressOf fuelText_LostFocus
            End With

            fuelLabel(x) = New Label
            fuelFrame.Controls.Add(fuelLabel(x))
            With fuelLabel(x)
                .AutoSize = True
                .Text = "DI #" & x + 1
            End With
        Next

        For y = 0 To UBound(fuelInvertCheckBox)
            fuelInvertCheckBox(y) = New CheckBox
            fuelFrame.Controls.Add(fuelInvertCheckBox(y))
            With fuelInvertCheckBox(y)
                .Text = "Invert"
                .AutoSize = True
                .Tag = y

                AddHandler .CheckedChanged, AddressOf fuelInvertCheckBox_CheckChanged
            End With
        Next

        ' Items come from filterTypeArray in order, so the selected index is stored in engineData
        ' as the filter value unchanged.
        fuelFilter = New MyComboBox
        fuelFrame.Controls.Add(fuelFilter)
        With fuelFilter
            .Items.Clear()
            For z = 0 To UBound(filterTypeArray)
                .Items.Add(filterTypeArray(z))
            Next

            .Width = 100
            .MyFormatFlag = TextFormatFlags.HorizontalCenter

            AddHandler .SelectedIndexChanged, AddressOf fuelFilter_selectedIndexChanged
        End With

        fuelFilterLabel = New Label
        fuelFrame.Controls.Add(fuelFilterLabel)
        With fuelFilterLabel
            .AutoSize = True
            .Text = "Filter"
        End With


        ignFrame = New MyFrameBox
        Me.Controls.Add(ignFrame)
        With ignFrame
            .Text = "Digital Input Ignition Comp (Positive Degrees Advance Timing)"
        End With

        ignEnable = New CheckBox
        ignFrame.Controls.Add(ignEnable)
        With ignEnable
            .AutoSize = True
            .Text = "Enable"

            AddHandler .CheckedChanged, AddressOf ignEnable_CheckChanged
        End With

        For x = 0 To UBound(ignText)
            ignText(x) = New MyTextBox
            ignFrame.Controls.Add(ignText(x))
            With ignText(x)
                .Tag = x
                .Width = 50
                ' Ignition bounds of -40 to 40 allow retard as well as advance, matching the
                ' signed angle shown by loadData.
                .myMinValue = -40
                .myMaxValue = 40
                .TextAlign = HorizontalAlignment.Center

                AddHandler .LostFocus, AddressOf ignText_LostFocus
            End With

            ignlabel(x) = New Label
            ignFrame.Controls.Add(ignlabel(x))
            With ignlabel(x)
                .AutoSize = True
                .Text = "DI #" & x + 1
            End With
        Next

        For y = 0 To UBound(ignInvertCheckBox)
            ignInvertCheckBox(y) = New CheckBox
            ignFrame.Controls.Add(ignInvertCheckBox(y))
            With ignInvertCheckBox(y)
                .Text = "Invert"
                .AutoSize = True
                .Tag = y

                AddHandler .CheckedChanged, AddressOf ignInvertCheckBox_CheckChanged
            End With
        Next

        ignFilter = New MyComboBox
        ignFrame.Controls.Add(ignFilter)
        With ignFilter
            .Items.Clear()
            For z = 0 To UBound(filterTypeArray)
                .Items.Add(filterTypeArray(z))
            Next

            .Width = 100
            .MyFormatFlag = TextFormatFlags.HorizontalCenter

            AddHandler .SelectedIndexChanged, AddressOf ignFilter_selectedIndexChanged
        End With

        ignFilterLabel = New Label
        ignFrame.Controls.Add(ignFilterLabel)
        With ignFilterLabel
            .AutoSize = True
            .Text = "Filter"
        End With


        ' setup data grid
        dataGrid = New simpleGrid
        Me.Controls.Add(dataGrid)
        With dataGrid
            .RowCount = 9
            .ColumnCount = 2

            .RowHeadersVisible = False
            .ColumnHeadersVisible = False

            .Visible = True
            .ScrollBars = ScrollBars.None
            ' The grid is display only; disabling it keeps the user from selecting or editing
            ' cells.
            .Enabled = False

            ' setup row
            y = 0 'total height of rows
            For z1 = 0 To .RowCount - 1
                ' Rows for DI #3 to DI #5 get zero height and are hidden, matching the text boxes
                ' hidden at the end of this method.
                If (z1 = DATA_ROW_DI_3 Or z1 = DATA_ROW_DI_4 Or z1 = DATA_ROW_DI_5) Then
                    .Rows(z1).Height = 0
                    .Rows(z1).Visible = False
                Else
                    .Rows(z1).Height = 24
                End If
                y += .Rows(z1).Height
            Next z1
            ' Six visible rows of 24 give 144, plus 4 makes a height of 148 with no scroll bars.
            y += 4

            ' setup columns
            .Columns(0).Width = 200
            .Columns(1).Width = 75

            ' Width sums each column plus one pixel: 201 + 76 = 277.
            x = 0
            For z2 = 0 To .ColumnCount - 1
                x += .Columns(z2).Width + 1
            Next

            ' setup default format for all cells
            .ClearSelection()

            .Size = New Point(x, y + 0)

            For col = 0 To .ColumnCount - 1
                For row = 0 To .RowCount - 1
                    .Item(col, row).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .Item(col, row).Style.Format = "F0"
                    .Item(col, row).Style.BackColor = Color.Blue
                    .Item(col, row).Style.ForeColor = Color.White
                    .Item(col, row).Style.Font = New Drawing.Font("Arial", fontSize10, FontStyle.Regular)
                    ' Selection colours equal the normal colours, so a selected cell looks no
                    ' different.
                    .Item(col, row).Style.SelectionBackColor = .Item(col, row).Style.BackColor
                    .Item(col, row).Style.SelectionForeColor = .Item(col, row).Style.ForeColor
                Next
            Next

        End With

        ' Column 0 holds fixed captions; column 1 is filled only by updateGrid.
        dataGrid.Item(0, DATA_ROW_FUEL).Value = "Digital Input Fuel Comp"
        dataGrid.Item(0, DATA_ROW_IGN).Value = "Digital Input Ignition Comp"
        dataGrid.Item(0, DATA_ROW_DI_1).Value = "Digital Input #1"
        dataGrid.Item(0, DATA_ROW_DI_2).Value = "Digital Input #2"
        dataGrid.Item(0, DATA_ROW_DI_3).Value = ""
        dataGrid.Item(0, DATA_ROW_DI_4).Value = ""
        dataGrid.Item(0, DATA_ROW_DI_5).Value = ""
        dataGrid.Item(0, DATA_ROW_DI_6).Value = "Digital Input #6"
        dataGrid.Item(0, DATA_ROW_DI_7).Value = "Digital Input #7"

        ' hide edit boxes - until supported
        For z = 2 To 4
            ' Indexes 2 to 4 are DI #3 to DI #5; they are hidden but still exist, so loadData
            ' still fills them and their invert checkboxes still feed the bitmask.
            fuelText(z).Visible = False
            fuelLabel(z).Visible = False
            fuelInvertCheckBox(z).Visible = False

            ignText(z).Visible = False
            ignlabel(z).Visible = False
            ignInvertCheckBox(z).Visible = False
        Next

    End Sub


    ''' <summary>
    ''' Repaints column 1; while the ECU is offline every value cell reads "--", and otherwise the
    ''' two comp rows and the seven input rows are refreshed.
    ''' </summary>
    Public Sub updateGrid()
        Dim x As Integer
        Dim y As Single

        ' data grid
        If Not ecuOnline Then
            For x = 0 To dataGrid.RowCount - 1
                dataGrid.Item(1, x).Value = "--"
            Next
        Else
            ' An enable value of 0 shows "Disabled"; any positive value shows the live comp
            ' factor, the fuel one as a percent with one decimal.
            If (engineData.digitalInputFuelCompEnable > 0) Then 'factor is in percent, no need to invert to bike terms like RPM adder
                y = EcuUnitsToPercent(compFactors.digitalInputFuelComp)
                dataGrid.Item(1, DATA_ROW_FUEL).Value = y.ToString("F1") & " %"
            Else
                dataGrid.Item(1, DATA_ROW_FUEL).Value = "Disabled"
            End If

            If (engineData.digitalInputIgnCompEnable > 0) Then
                ' Converted to degrees and shown with its sign, so a negative comp appears as, for
                ' example, "-2.5" with the degree character.
                y = EcuUnitsToAngle(compFactors.digitalInputIgnComp)
                dataGrid.Item(1, DATA_ROW_IGN).Value = y.ToString("F1") & " " & myDegChar 'allow negatives
            Else
                dataGrid.Item(1, DATA_ROW_IGN).Value = "Disabled"
            End If

            ' Input index x maps to row DATA_ROW_DI_1 + x, so input 0 lands in row 2 and input 6
            ' in row 8; any value above 0 counts as On and turns the cell green.
            For x = 0 To 6
                If (realTimeData.digitalInput(x) > 0) Then
                    dataGrid.Item(1, DATA_ROW_DI_1 + x).Value = "On"
                    dataGrid.Item(1, DATA_ROW_DI_1 + x).Style.BackColor = Color.LimeGreen
                Else
                    dataGrid.Item(1, DATA_ROW_DI_1 + x).Value = "Off"
                    dataGrid.Item(1, DATA_ROW_DI_1 + x).Style.BackColor = Color.Blue
                End If
            Next
        End If

    End Sub


    ''' <summary>
    ''' Positions everything relative to the grid and the client area; label widths come from
    ''' AutoSize, so this must run after the controls exist and have their text.
    ''' </summary>
    Private Sub moveForm()
        Dim x As Integer

        With dataGrid
            .Location = New Point(10, 10)
        End With

        With fuelFrame
            .Location = New Point(dataGrid.Right + 10, 10)
            ' With the 765 client width and the 277 grid width, this gives 458; the frame starts
            ' at x = 297, which leaves a 10-pixel right margin.
            .Width = ClientSize.Width - dataGrid.Width - 30
            .Height = 140
        End With

        With fuelEnable
            .Location = New Point(10, 20)
        End With

        With fuelText(0)
            .Location = New Point(10, fuelEnable.Bottom + 10)
        End With

        ' Boxes are chained 15 pixels apart, 65 per slot, so box 6 starts at x = 400; hidden boxes
        ' keep their slots, leaving a gap between DI #2 and DI #6.
        For x = 1 To UBound(fuelText)
            With fuelText(x)
                .Location = New Point(fuelText(x - 1).Right + 15, fuelText(0).Top)
            End With
        Next

        For x = 0 To UBound(fuelLabel)
            With fuelLabel(x)
                ' Centres each label under its box: box left + 25 - half the label width, rounded
                ' by CInt.
                .Location = New Point(CInt(fuelText(x).Left + (fuelText(x).Width / 2) - (fuelLabel(x).Width / 2)), fuelText(x).Bottom + 10)
            End With

            With fuelInvertCheckBox(x)
                .Location = New Point(fuelText(x).Left, fuelLabel(x).Bottom + 10)
            End With
        Next

        With fuelFilter
            ' The filter combo is right-aligned in the frame, raised 2 pixels against the Enable
            ' checkbox; its label sits 10 pixels to its left.
            .Location = New Point(fuelFrame.Width - fuelFilter.Width - 10, fuelEnable.Top - 2)
        End With

        With fuelFilterLabel
            .Location = New Point(fuelFilter.Left - fuelFilterLabel.Width - 10, fuelEnable.Top)
        End With


        With ignFrame
            ' The ignition frame repeats the fuel layout 15 pixels below the fuel frame.
            .Location = New Point(dataGrid.Right + 10, fuelFrame.Bottom + 15)
            .Width = ClientSize.Width - dataGrid.Width - 30
            .Height = 140
        End With

        With ignEnable
            .Location = New Point(10, 20)
        End With

        With ignText(0)
            .Location = New Point(10, ignEnable.Bottom + 10)
        End With

        For x = 1 To UBound(ignText)
            With ignText(x)
                .Location = New Point(ignText(x - 1).Right + 15, ignText(0).Top)
            End With
        Next

        For x = 0 To UBound(ignlabel)
            With ignlabel(x)
                .Location = New Point(CInt(ignText(x).Left + (ignText(x).Width / 2) - (ignlabel(x).Width / 2)), ignText(x).Bottom + 10)
            End With

            With ignInvertCheckBox(x)
                .Location = New Point(ignText(x).Left, ignlabel(x).Bottom + 10)
            End With
        Next

        With ignFilter
            .Location = New Point(ignFrame.Width - ignFilter.Width - 10, ignEnable.Top - 2)
        End With

        With ignFilterLabel
            .Location = New Point(ignFilter.Left - ignFilterLabel.Width - 10, ignEnable.Top)
        End With

    End Sub

    ''' <summary>
    ''' Copies engineData into every control, then converts ECU units to display units; callers hold
    ''' setupFlag True or accept that the handlers compare against engineData before writing.
    ''' </summary>
    Private Sub loadData()
        Dim bitValue As Byte
        Dim z1 As Integer
        Dim z4 As Integer
        Dim x As Single

        If engineData.digitalInputFuelCompEnable > 0 Then
            fuelEnable.Checked = True
        Else
            fuelEnable.Checked = False
        End If

        ' The stored filter value is used directly as a list index, so it must be a valid position
        ' in the list built from filterTypeArray.
        fuelFilter.SelectedIndex = engineData.digitalInputFuelCompFilter

        For z4 = 0 To UBound(fuelInvertCheckBox)
            ' Bit z4 of the invert flag belongs to input z4; for example, a flag of 5 (binary 101)
            ' checks DI #1 and DI #3.
            bitValue = CByte(2 ^ z4)

            If ((engineData.digitalInputFuelCompInvertFlag And bitValue) <> 0) Then
                fuelInvertCheckBox(z4).Checked = True
            Else
                fuelInvertCheckBox(z4).Checked = False
            End If
        Next

        ' Each percent value is shown with one decimal, so a re-load after an edit displays the
        ' value as rounded through ECU units.
        For z1 = 0 To UBound(fuelText)
            x = EcuUnitsToPercent(engineData.digitalInputFuelComp(z1))
            fuelText(z1).Text = x.ToString("F1")
        Next

        '---
        If engineData.digitalInputIgnCompEnable > 0 Then
            ignEnable.Checked = True
        Else
            ignEnable.Checked = False
        End If

        ignFilter.SelectedIndex = engineData.digitalInputIgnCompFilter

        For z4 = 0 To UBound(ignInvertCheckBox)
            bitValue = CByte(2 ^ z4)

            If ((engineData.digitalInputIgnCompInvertFlag And bitValue) <> 0) Then
                ignInvertCheckBox(z4).Checked = True
            Else
                ignInvertCheckBox(z4).Checked = False
            End If
        Next

        For z1 = 0 To UBound(ignText)
            ' Each value is shown as a signed angle with one decimal.
            x = EcuUnitsToAngle(engineData.digitalInputIgnComp(z1))
            ignText(z1).Text = x.ToString("F1") 'allow negatives
        Next

    End Sub


    ' FUEL checkboxes
    Private Sub fuelInvertCheckBox_CheckChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' Rebuilds the whole invert byte from all seven checkboxes rather than toggling one bit;
        ' for example, DI #1 and DI #7 checked give 1 + 64 = 65, and the maximum of 127 fits in a
        ' Byte.
        Dim bitValue, sumValue As Byte
        Dim z4 As Integer

        If Not setupFlag Then

            sumValue = 0
            For z4 = 0 To UBound(fuelInvertCheckBox)
                bitValue = CByte(2 ^ z4)

                If fuelInvertCheckBox(z4).Checked Then
                    sumValue += bitValue
                End If
            Next

            ' Write only on a real change, so repeated events with the same checkbox state cause
            ' no ECU traffic.
            If (engineData.digitalInputFuelCompInvertFlag <> sumValue) Then
                engineData.digitalInputFuelCompInvertFlag = sumValue
                WriteDigitalInputComp()
            End If
        End If
    End Sub

    ' IGN checkboxes
    Private Sub ignInvertCheckBox_CheckChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim bitValue, sumValue As Byte
        Dim z4 As Integer

        If Not setupFlag Then

            sumValue = 0
            For z4 = 0 To UBound(ignInvertCheckBox)
                bitValue = CByte(2 ^ z4)

                If ignInvertCheckBox(z4).Checked Then
                    sumValue += bitValue
                End If
            Next

            If (engineData.digitalInputIgnCompInvertFlag <> sumValue) Then
                engineData.digitalInputIgnCompInvertFlag = sumValue
                WriteDigitalInputComp()
            End If
        End If
    End Sub


    ' FUEL
    Private Sub fuelFilter_selectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)

        ' Skipping an unchanged index avoids a write when the selection is reassigned to the same
        ' value.
        If Not setupFlag Then
            If (fuelFilter.SelectedIndex = engineData.digitalInputFuelCompFilter) Then
                Exit Sub
            End If

            engineData.digitalInputFuelCompFilter = fuelFilter.SelectedIndex
            WriteDigitalInputComp()
        End If
    End Sub

    ' IGN
    Private Sub ignFilter_selectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)

        If Not setupFlag Then
            If (ignFilter.SelectedIndex = engineData.digitalInputIgnCompFilter) Then
                Exit Sub
            End If

            engineData.digitalInputIgnCompFilter = ignFilter.SelectedIndex
            WriteDigitalInputComp()
        End If
    End Sub


    ' FUEL
    Private Sub fuelEnable_CheckChanged(ByVal sender As Object, ByVal e As EventArgs)

        ' Stores the enable as 1 or 0, writes it, and then refreshes the grid so the comp row
        ' switches between the live value and "Disabled" at once.
        If Not setupFlag Then
            Debug.Print("fuelEnable " & fuelEnable.Checked & " " & engineData.digitalInputFuelCompEnable)

            If fuelEnable.Checked Then
                engineData.digitalInputFuelCompEnable = 1
            Else
                engineData.digitalInputFuelCompEnable = 0
            End If

            WriteDigitalInputComp()
            updateGrid()
        End If
    End Sub

    ' IGN
    Private Sub ignEnable_CheckChanged(ByVal sender As Object, ByVal e As EventArgs)

        If Not setupFlag Then

            If ignEnable.Checked Then
                engineData.digitalInputIgnCompEnable = 1
            Else
                engineData.digitalInputIgnCompEnable = 0
            End If

            ' Same sequence as the fuel enable: store 1 or 0, write, then repaint the status grid.
            WriteDigitalInputComp()
            updateGrid()
        End If
    End Sub

    ''' <summary>
    ''' Commits a fuel box when it loses focus: its value goes through PercentToEcuUnits, and only a
    ''' different stored value is written.
    ''' </summary>
    Private Sub fuelText_LostFocus(ByVal sender As Object, ByVal e As EventArgs)
        Dim x As Single
        Dim y As Short
        ' Tag was set to the array index in setupFrame, so one handler serves all seven boxes.
        Dim i As Integer = CInt(CType(sender, MyTextBox).Tag) ' use tag property to store channel numbers

        If Not setupFlag Then
            x = fuelText(i).myValue
            y = PercentToEcuUnits(x)

            If y <> engineData.digitalInputFuelComp(i) Then
                engineData.digitalInputFuelComp(i) = y
                WriteDigitalInputComp()
            End If

            ' Reloads every control so this box shows the value actually kept in ECU units, not
            ' the raw text that was typed.
            loadData()
        End If
    End Sub

    ''' <summary>
    ''' Ignition counterpart of fuelText_LostFocus, using AngleToEcuUnits and
    ''' engineData.digitalInputIgnComp.
    ''' </summary>
    Private Sub ignText_LostFocus(ByVal sender As Object, ByVal e As EventArgs)
        Dim x As Single
        Dim y As Short
        Dim i As Integer = CInt(CType(sender, MyTextBox).Tag) ' use tag property to store channel numbers

        If Not setupFlag Then
            x = ignText(i).myValue
            y = AngleToEcuUnits(x)

            If y <> engineData.digitalInputIgnComp(i) Then
                engineData.digitalInputIgnComp(i) = y
                WriteDigitalInputComp()
            End If

            ' As on the fuel side, the reload replaces the typed text with the stored value
            ' converted back to degrees.
            loadData()
        End If
    End Sub
End Class
