' Edits the engineData.user entry chosen by the constructor's index. The entry has a 17-column
' input axis (channelArray), shown in channelGrid, and a matching row of fuel or ignition
' compensation values (typeArray), shown in typeGrid. The constructor builds every control through
' SetupFrame while setupFlag is True. SetupWindow must be called afterwards to restore the saved
' bounds, clear setupFlag and fill the controls through setupEnables and loadData. Grid, combo,
' checkbox and name edits are validated into engineData, then WriteUserArrays(myIndex) is called
' and loadData reloads the grids from the stored arrays. selectedColMin and selectedColMax carry a
' column range between the selection scans, the cell-edit handlers, smoothing and Auto Fill.
Imports System.Math
Public Class frmUser
    ''' <summary>
    ''' Inclusive column range that the next edit, smooth or auto fill applies to. It is set by the
    ''' FindMaxMinSelectedRegion methods, by setButtonClick and by the catch branches of the
    ''' CellEndEdit handlers. It keeps its last value when nothing is selected.
    ''' </summary>
    Dim selectedColMax, selectedColMin As Integer
    ''' <summary>
    ''' Holds NO_GRID, CHANNEL_GRID or TYPE_GRID. It is set only by the grids' GotFocus handlers and
    ''' read by Smooth. It starts at zero, which is NO_GRID.
    ''' </summary>
    Dim gridWithFocus As Byte
    Const NO_GRID As Integer = 0
    Const CHANNEL_GRID As Integer = 1
    Const TYPE_GRID As Integer = 2

    ''' <summary>
    ''' myIndex selects engineData.user(myIndex). windowNumber indexes saveWindow and stays 0 when
    ''' the constructor's index falls outside 0 to 7.
    ''' </summary>
    Dim myIndex, windowNumber As Integer
    ''' <summary>
    ''' While True, the resize, checkbox, combo and name handlers do nothing. SetupWindow clears it,
    ''' so control changes made during construction never write to engineData.
    ''' </summary>
    Dim setupFlag As Boolean = True

    Dim enableCheckBox As CheckBox
    ''' <summary>
    ''' Only elements 0 and 1 are created. frame(0) holds the input-parameter grid and combo, and
    ''' frame(1) holds the compensation-type grid and combo.
    ''' </summary>
    Dim frame(2) As MyFrameBox
    Dim typeCombo, channelCombo As MyComboBox
    ''' <summary>
    ''' Declared WithEvents so the CellBeginEdit and CellEndEdit handlers below can use Handles
    ''' clauses. The other events are wired with AddHandler in SetupFrame.
    ''' </summary>
    Private WithEvents typeGrid, channelGrid As MyOtherDataGridView

    Dim setFrame As MyFrameBox
    Dim setButton As Button
    ''' <summary>
    ''' The Min and Max labels and text boxes of the Auto Fill frame. setText(0) is the value for
    ''' the first axis column and setText(1) for the last.
    ''' </summary>
    Dim setLabel(1) As Label
    Dim setText(1) As MyTextBox

    Dim nameLabel As Label
    Dim nameText As MyStringBox

    ''' <summary>
    ''' Cell back colours applied by setupEnables. They come from setupColors when the entry is
    ''' enabled, or are set to DISABLE_COLOR when it is not.
    ''' </summary>
    Dim axisBackColor, myColor As Color

    ''' <summary>
    ''' Index 0 to 7 maps to saved-window slot 60 to 67. SetupFrame then builds the controls while
    ''' setupFlag is still True, so no handler writes data during construction.
    ''' </summary>
    Public Sub New(ByVal typeFlag As Byte)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        myIndex = typeFlag

        Select Case myIndex
            Case 0
                windowNumber = 60
            Case 1
                windowNumber = 61
            Case 2
                windowNumber = 62
            Case 3
                windowNumber = 63
            Case 4
                windowNumber = 64
            Case 5
                windowNumber = 65
            Case 6
                windowNumber = 66
            Case 7
                windowNumber = 67
        End Select

        Call SetupFrame()

    End Sub

    ''' <summary>
    ''' Reports this form's slot (60 plus index) in windowWithFocus for the rest of the program, and
    ''' reapplies the ignition-only mode on every activation.
    ''' </summary>
    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        Select Case myIndex
            Case 0
                windowWithFocus = 60
            Case 1
                windowWithFocus = 61
            Case 2
                windowWithFocus = 62
            Case 3
                windowWithFocus = 63
            Case 4
                windowWithFocus = 64
            Case 5
                windowWithFocus = 65
            Case 6
                windowWithFocus = 66
            Case 7
                windowWithFocus = 67
        End Select

        ' In ignition-only mode, an entry of any other type is forced to ignition. Its typeArray
        ' is reset to defaults, the controls are refreshed and the arrays are written. The type
        ' combo is hidden so the type cannot be changed back.
        If ignitionOnlyFlag = True Then
            Me.Text = "U" & (myIndex + 1) & " - Modify Ignition"
            If engineData.user(myIndex).type <> USER_TYPE_MODIFY_IGNITION Then
                engineData.user(myIndex).type = USER_TYPE_MODIFY_IGNITION
                Call setupTypeDefaults()
                Call setupEnables()
                WriteUserArrays(myIndex)
            End If
            typeCombo.Visible = False
        Else
            Me.Text = "U" & (myIndex + 1) & " - Modify Fuel/Ignition"
            typeCombo.Visible = True
        End If

        ' Called on every activation, including when nothing changed.
        frmMain.draw2Dgraph()
    End Sub

    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
        windowWithFocus = 0
    End Sub

    ''' <summary>
    ''' Only a close by the user marks the window as not open; other close reasons leave the saved
    ''' open flag unchanged. The window state is saved in every case.
    ''' </summary>
    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        If e.CloseReason = CloseReason.UserClosing Then
            saveWindow(windowNumber).open = False
        End If

        saveWindow(windowNumber).windowState = Me.WindowState

        ' When overrideDisposeFlag is set, the close is cancelled and the form is only hidden, so
        ' this instance and its controls stay alive.
        If overrideDisposeFlag = True Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Must run after the constructor and before the form is used. It marks the window open,
    ''' restores the saved bounds, then clears setupFlag and fills the controls.
    ''' </summary>
    Public Sub SetupWindow()

        saveWindow(windowNumber).open = True

        ' Bounds are applied only in the Normal state, so a saved maximized or minimized state is
        ' set after the bounds are in place.
        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
            Me.Width = saveWindow(windowNumber).width
            Me.Height = saveWindow(windowNumber).height

        End If
        Me.WindowState = saveWindow(windowNumber).windowState

        ' setupFlag is cleared before setupEnables and loadData. Their programmatic Checked and
        ' SelectedIndex changes therefore reach the handlers, which find the value unchanged and
        ' skip the write.
        setupFlag = False
        setupEnables()
        loadData()
        Me.Visible = True
        channelGrid.ClearSelection()
        typeGrid.ClearSelection()
        MoveGridFrame()
    End Sub

    ''' <summary>
    ''' Rebuilds the channel combo, the name box, both grids and the Auto Fill defaults from
    ''' engineData.user(myIndex). Every edit path calls it afterwards, so the grids always show the
    ''' decoded, clamped stored values rather than the typed text.
    ''' </summary>
    Public Sub loadData()
        Dim channelFormat, typeFormat As String

        Dim row, col As Integer

        channelCombo.Items.Clear()

        For i = 0 To UBound(userInputChannelArray)
            channelCombo.Items.Add(userInputChannelArray(i).ToString & pickUnits(i))
        Next


        ' The stored channel code is used directly as the combo index, so item i of
        ' userInputChannelArray must be channel code i.
        channelCombo.SelectedIndex = engineData.user(myIndex).channel

        nameText.Text = ByteArrayToString(engineData.user(myIndex).nameArray)
        ' This assignment replaces the text from the previous line, so the box shows the trimmed
        ' nameString.
        nameText.Text = Trim(engineData.user(myIndex).nameString)

        channelFormat = engineData.user(myIndex).channelFormat
        typeFormat = engineData.user(myIndex).typeFormat

        '***************************************************
        For col = 0 To channelGrid.ColumnCount - 1
            For row = 0 To channelGrid.RowCount - 1
                ' The grids have one row, so each column col shows element col of channelArray and
                ' of typeArray. The row loop repeats the same write once.
                channelGrid.Item(col, row).Value = decodeEcuDataChannel(engineData.user(myIndex).channelArray(col))
                typeGrid.Item(col, row).Value = decodeEcuDataType(engineData.user(myIndex).typeArray(col))
            Next
        Next

        ' Any type other than fuel is titled as ignition.
        If engineData.user(myIndex).type = USER_TYPE_MODIFY_FUEL Then
            frame(1).Text = "Compensation - Fuel (%)  "
        Else
            frame(1).Text = "Compensation - Ignition (deg) (Positive Degrees Advance Timing)  "
        End If

        ' Auto Fill Min and Max start as the current first and last axis values. For example, an
        ' analog axis of 0.00 to 5.00 fills in 0.00 and 5.00.
        setText(0).Text = channelGrid.Item(0, 0).Value
        setText(1).Text = channelGrid.Item(channelGrid.ColumnCount - 1, 0).Value
    End Sub

    ''' <summary>
    ''' Bounds are saved only in the Normal state, so a maximized or minimized window never
    ''' overwrites the stored normal size.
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
    ''' Skipped until SetupWindow has run, because SetupFrame already lays the controls out once.
    ''' </summary>
    Private Sub frmUser_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        If setupFlag = False Then
            'Resize is not called when moving from a secondary screen to a primary screen using Windows7 and aero
            'is not called when resizing from a secondary screen to a primary screen.
            'The interaction of using custom scaling settings and a multiple monitor setup triggers a bug in windows that doesn't call resize.

            Call MoveGridFrame()
        End If
    End Sub
    ''' <summary>
    ''' Saves the position once a drag or resize finishes, not on every Resize event.
    ''' </summary>
    Private Sub frmUser_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        Call SaveFormPosition()
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Lays out the form top to bottom: the enable checkbox and name row, frame(1) (type), frame(0)
    ''' (input parameter), then the Auto Fill frame. Frame widths follow ClientSize and grid column
    ''' widths follow the frame width.
    ''' </summary>
    Private Sub MoveGridFrame()
        Dim x, y As Single
        Dim row, col As Integer

        enableCheckBox.Location = New Point(10, 10)

        nameLabel.Location = New Point(enableCheckBox.Right + 20, 15)
        ' Centres the label vertically against the taller text box. For example, heights 20 and 14
        ' give y = 3, so the box sits 3 pixels above the label top.
        y = (nameText.Height - nameLabel.Height) / 2
        nameText.Location = New Point(nameLabel.Right + 10, nameLabel.Top - y)

        frame(0).Width = Me.ClientSize.Width - 20
        frame(1).Width = Me.ClientSize.Width - 20


        channelGrid.Location = New Point(10, 25)
        channelGrid.Width = frame(0).Width - 22
        channelGrid.Height = channelGrid.Rows(0).Height

        ' Splits the grid width evenly across the 17 columns. For example, a width of 680 gives
        ' columns 40 pixels wide. The assignment to Columns(col).Width converts x to a whole
        ' number.
        x = channelGrid.Width / channelGrid.ColumnCount
        For col = 0 To channelGrid.ColumnCount - 1
            channelGrid.Columns(col).Width = x
            For row = 0 To channelGrid.RowCount - 1
                channelGrid.Item(col, row).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            Next
        Next

        ' Centres the combo within the frame under the grid. The frame height then follows the
        ' combo, so the frame always encloses it.
        x = frame(0).Width / 2 - channelCombo.Width / 2
        channelCombo.Location = New Point(x, channelGrid.Bottom + 10)
        frame(0).Height = channelCombo.Bottom + 10

        typeGrid.Location = New Point(10, 25)
        typeGrid.Width = frame(0).Width - 22
        typeGrid.Height = typeGrid.Rows(0).Height

        x = typeGrid.Width / typeGrid.ColumnCount
        For col = 0 To typeGrid.ColumnCount - 1
            typeGrid.Columns(col).Width = x
            For row = 0 To typeGrid.RowCount - 1
                typeGrid.Item(col, row).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            Next
        Next

        x = frame(0).Width / 2 - typeCombo.Width / 2
        typeCombo.Location = New Point(x, typeGrid.Bottom + 10)
        frame(1).Height = typeCombo.Bottom + 10
        ' frame(1) is placed first because frame(0) is positioned from frame(1).Bottom.
        frame(1).Location = New Point(10, enableCheckBox.Bottom + 10)
        frame(0).Location = New Point(frame(1).Left, frame(1).Bottom + 10)

        ' The Auto Fill frame goes under frame(0). The labels are offset by LabelToTextBoxOffset
        ' to line up with their text boxes.
        setFrame.Location = New Point(10, frame(0).Bottom + 10)
        setLabel(0).Location = New Point(10, 20 + LabelToTextBoxOffset)
        y = setLabel(0).Bottom + 10
        setLabel(1).Location = New Point(10, y + LabelToTextBoxOffset)
        x = setLabel(0).Right + 10
        setText(0).Location = New Point(x, 20)
        setText(1).Location = New Point(x, y)

        setText(0).Width = setButton.Width
        setText(1).Width = setButton.Width
        setFrame.Width = setButton.Width + 75
        ' The button is centred inside setFrame, whose width is the button width plus 75. The
        ' frame height ends 10 pixels below the button.
        setButton.Location = New Point(setFrame.Width / 2 - setButton.Width / 2, setText(1).Bottom + 10)
        setFrame.Height = setButton.Bottom + 10


    End Sub

    ''' <summary>
    ''' Creates every control of the form and wires its handlers. It ends with one layout pass. The
    ''' data is loaded later by SetupWindow.
    ''' </summary>
    Public Sub SetupFrame()
        Dim i As Integer

        nameLabel = New Label
        Me.Controls.Add(nameLabel)
        With nameLabel
            .Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)
            .AutoSize = True
            .Text = "Name (8 character max)"
        End With

        nameText = New MyStringBox
        Me.Controls.Add(nameText)
        With nameText
            .TextAlign = HorizontalAlignment.Center
            .Text = "testing"
            .Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)

            .Width = 75 'Scaling issues this is not auto sized right
            AddHandler nameText.LostFocus, AddressOf nameTextLostFocus
        End With

        enableCheckBox = New CheckBox
        Me.Controls.Add(enableCheckBox)
        enableCheckBox.Text = "Enable"
        AddHandler enableCheckBox.CheckedChanged, AddressOf enableCheckBoxCheckChanged

        For i = 0 To 1
            frame(i) = New MyFrameBox
            Me.Controls.Add(frame(i))
        Next

        frame(0).Text = "Input Parameter "
        frame(1).Text = "Compensation Type "

        channelCombo = New MyComboBox
        channelCombo.Width = 250
        channelCombo.Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)
        channelCombo.MyFormatFlag = TextFormatFlags.HorizontalCenter

        ' Each item is the channel name plus the unit suffix from pickUnits, so the item index
        ' doubles as the channel code.
        For i = 0 To UBound(userInputChannelArray)
            channelCombo.Items.Add(userInputChannelArray(i).ToString & pickUnits(i))
        Next
        frame(0).Controls.Add(channelCombo)

        typeCombo = New MyComboBox
        typeCombo.Width = 250
        typeCombo.Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)
        typeCombo.MyFormatFlag = TextFormatFlags.HorizontalCenter
        ' As with channels, the item index is stored as the type code, so the order of
        ' userInputTypeArray must match the USER_TYPE constants.
        For i = 0 To UBound(userInputTypeArray)
            typeCombo.Items.Add(userInputTypeArray(i).ToString)
        Next
        frame(1).Controls.Add(typeCombo)


        channelGrid = New MyOtherDataGridView
        frame(0).Controls.Add(channelGrid)
        With channelGrid
            .Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)
            .RowCount = 1
            ' 17 columns match the elements of channelArray and typeArray that loadData reads by
            ' column index.
            .ColumnCount = 17
            .RowHeadersVisible = False
            .ColumnHeadersVisible = False
            .Visible = True
            .ScrollBars = ScrollBars.None
            .ClearSelection()

        End With

        typeGrid = New MyOtherDataGridView
        frame(1).Controls.Add(typeGrid)
        With typeGrid
            .Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)
            .RowCount = 1
            .ColumnCount = 17
            .RowHeadersVisible = False
            .ColumnHeadersVisible = False
            .Visible = True
            .ScrollBars = ScrollBars.None
            .ClearSelection()

        End With

        ' Focus tracking clears the other grid's selection, so Smooth acts on only one grid.
        AddHandler typeGrid.GotFocus, AddressOf typeGridGotFocus
        AddHandler channelGrid.GotFocus, AddressOf channelGridGotFocus
        AddHandler channelCombo.SelectedIndexChanged, AddressOf channelComboSelectedIndexChanged
        AddHandler typeCombo.SelectedIndexChanged, AddressOf typeComboSelectedIndexChanged


        setFrame = New MyFrameBox
        Me.Controls.Add(setFrame)
        setFrame.Text = "Auto Fill "

        setButton = New Button
        setFrame.Controls.Add(setButton)
        setButton.AutoSize = True
        setButton.Text = "Input Parameter"

        For i = 0 To 1
            setText(i) = New MyTextBox
            setFrame.Controls.Add(setText(i))
            setText(i).Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)
            setText(i).Width = 50
            setText(i).TextAlign = HorizontalAlignment.Center

            ' The Auto Fill boxes accept -30000 to 30000. The channel-specific limits are applied
            ' later in adjustChannelArray.
            setText(i).myMaxValue = 30000
            setText(i).myMinValue = -30000


            setLabel(i) = New Label
            setFrame.Controls.Add(setLabel(i))
            setLabel(i).AutoSize = True
            setLabel(i).Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)

        Next

        setLabel(0).Text = "Min"
        setLabel(1).Text = "Max"

        AddHandler setButton.Click, AddressOf setButtonClick

        MoveGridFrame()
    End Sub

    ''' <summary>
    ''' Fills the whole input axis by linear interpolation between the Min and Max boxes, then
    ''' reloads the grids from the stored values.
    ''' </summary>
    Private Sub setButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim min, max As Single

        min = setText(0).SingleValue
        max = setText(1).SingleValue

        ' Equal values are rejected too, because an axis of one repeated value cannot be strictly
        ' increasing.
        If min < max Then
            selectedColMin = 0
            selectedColMax = channelGrid.ColumnCount - 1

            ' The endpoints are put into the grid first because SmoothChannel reads its start and
            ' end values from the grid cells, not from engineData.
            channelGrid.Item(selectedColMin, 0).Value = setText(0).Text
            channelGrid.Item(selectedColMax, 0).Value = setText(1).Text

            ' For example, Min 0 and Max 5 over columns 0 to 16 give a step of 5/16 = 0.3125, so
            ' column 1 gets 0.3125 and column 8 gets 2.5. The override skips the increasing-axis
            ' check, because neighbours are rewritten in order.
            Call SmoothChannel(selectedColMin, selectedColMax)

            loadData()
            WriteUserArrays(myIndex)
        Else
            frmMain.myMsgBox("min must be less than max!", myMsgBoxType.Ok)
        End If
    End Sub

    ''' <summary>
    ''' Brings the enable checkbox, the name box, the type combo and the grid colours in line with
    ''' the stored entry. It runs during setup and after any change of enable, type or channel.
    ''' </summary>
    Public Sub setupEnables()
        Dim r, c As Integer


        ' Setting Checked here raises enableCheckBoxCheckChanged. That handler finds the stored
        ' value unchanged and does not write.
        If engineData.user(myIndex).enable > 0 Then
            enableCheckBox.Checked = True
            nameText.Enabled = True
        Else
            enableCheckBox.Checked = False
            nameText.Enabled = False

        End If

        ' This can raise typeComboSelectedIndexChanged. The handler writes only when the index
        ' differs from the stored type.
        typeCombo.SelectedIndex = engineData.user(myIndex).type


        If engineData.user(myIndex).enable > 0 Then
            setupColors()

            channelGrid.ClearSelection()
            typeGrid.ClearSelection()


        Else
            ' A disabled entry greys out both grids with the same colour.
            myColor = DISABLE_COLOR
            axisBackColor = DISABLE_COLOR
        End If

        For c = 0 To channelGrid.ColumnCount - 1
            For r = 0 To channelGrid.RowCount - 1
                channelGrid.Item(c, r).Style.BackColor = axisBackColor
                typeGrid.Item(c, r).Style.BackColor = myColor
            Next
        Next
    End Sub

    ''' <summary>
    ''' Maps the checkbox to enable = 1 or 0. It does nothing during setup or when the value is
    ''' unchanged, so programmatic Checked changes cause no extra write.
    ''' </summary>
    Private Sub enableCheckBoxCheckChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim value As Byte

        If setupFlag = False Then
            If enableCheckBox.Checked = True Then
                value = 1
            Else
                value = 0

            End If

            If engineData.user(myIndex).enable <> value Then
                engineData.user(myIndex).enable = value
                Call setupEnables()
                WriteUserArrays(myIndex)

                ' The setup form's fuel and ignition enables depend on this entry, so they are
                ' refreshed only when that form is visible.
                If frmSetup.Visible = True Then
                    frmSetup.setupFuelEnables()
                    frmSetup.setupIgnitionEnables()
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Records which grid Smooth should act on and drops the other grid's selection.
    ''' </summary>
    Private Sub channelGridGotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        typeGrid.ClearSelection()
        gridWithFocus = CHANNEL_GRID
    End Sub


    Private Sub typeGridGotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        channelGrid.ClearSelection()
        gridWithFocus = TYPE_GRID
    End Sub

    ''' <summary>
    ''' A new type invalidates the old compensation values. typeArray is reset to that type's
    ''' defaults before the arrays are written and the dependent forms are updated.
    ''' </summary>
    Private Sub typeComboSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If setupFlag = False Then
            If engineData.user(myIndex).type <> typeCombo.SelectedIndex Then
                engineData.user(myIndex).type = typeCombo.SelectedIndex
                ' The order matters: setupTypeDefaults reloads the grids with the new type's
                ' formatting, then setupEnables applies the new type's colour.
                Call setupTypeDefaults()
                Call setupEnables()
                WriteUserArrays(myIndex)

                If frmSetup.Visible = True Then
                    frmSetup.setupFuelEnables()
                    frmSetup.setupIgnitionEnables()
                End If
                frmMain.setupMenus()

                If frmDataAcquisitionChannel.Visible = True Then
                    frmDataAcquisitionChannel.updateValues()
                End If
            End If
        End If

        ' Selections are cleared and the graph is drawn even when nothing changed, including
        ' during setup.
        typeGrid.ClearSelection()
        channelGrid.ClearSelection()

        frmMain.draw2Dgraph()
    End Sub

    ''' <summary>
    ''' A new input channel changes the axis units, so channelArray is reset to that channel's
    ''' default axis before the write and the updates of the dependent forms.
    ''' </summary>
    Private Sub channelComboSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If setupFlag = False Then
            If engineData.user(myIndex).channel <> channelCombo.SelectedIndex Then
                engineData.user(myIndex).channel = channelCombo.SelectedIndex

                ' setupChannelDefaults also calls setupEnables, which is needed because choosing
                ' USER_CHANNEL_NONE disables the entry.
                Call setupChannelDefaults()

                WriteUserArrays(myIndex)

                If frmSetup.Visible = True Then
                    frmSetup.setupFuelEnables()
                    frmSetup.setupIgnitionEnables()
                End If
                frmMain.setupMenus()

                If frmDataAcquisitionChannel.Visible = True Then
                    frmDataAcquisitionChannel.updateValues()
                End If
            End If
        End If

        typeGrid.ClearSelection()
        channelGrid.ClearSelection()

        frmMain.draw2Dgraph()
    End Sub

    ''' <summary>
    ''' Fills every typeArray element with the neutral value of the current type, 100 percent for
    ''' fuel or 0 degrees for ignition, and then reloads the grids.
    ''' </summary>
    Private Sub setupTypeDefaults()
        Dim defaultValue As Short
        Dim i As Integer
        Select Case engineData.user(myIndex).type
            Case USER_TYPE_MODIFY_FUEL
                ' 100 percent is the neutral fuel value; adjustTypeArray allows 0 to 500.
                defaultValue = PercentToEcuUnits(100)

            Case USER_TYPE_MODIFY_IGNITION
                defaultValue = AngleToEcuUnits(0)

            Case Else
                Debug.Print("Defaults: Invalid Type")
                defaultValue = 0
        End Select

        ' Uses the array's own upper bound, so the fill does not depend on the grid's column
        ' count.
        For i = 0 To UBound(engineData.user(myIndex).typeArray)
            engineData.user(myIndex).typeArray(i) = defaultValue
        Next

        Call loadData()
    End Sub

    ''' <summary>
    ''' Returns the unit suffix for a channel code, such as " (volts)" or " (Hz)". Channel codes not
    ''' covered by any case, such as NONE and RPM, return an empty string.
    ''' </summary>
    Private Function pickUnits(ByVal channel As Byte) As String
        Dim tempName As String = ""

        Select Case channel
            ' Range cases depend on the USER_CHANNEL constants being consecutive within each
            ' group.
            Case USER_CHANNEL_ANALOG_1 To USER_CHANNEL_ANALOG_8
                tempName = " (volts)"
            Case USER_CHANNEL_IAC_POSITION
                If engineData.iacType = IAC_TYPE_STEPPER Then
                    tempName = " (steps)"
                Else
                    tempName = " (PWM Duty Cycle %)"
                End If
            Case USER_CHANNEL_TPS
                tempName = " (%)"
            Case USER_CHANNEL_USER_TEMP_1 To USER_CHANNEL_USER_TEMP_2
                ' systemTempType 0 selects Fahrenheit and any other value Celsius.
                ' systemPressureType below works the same way for psi and kPa.
                If engineData.systemTempType = 0 Then
                    tempName = " (" & myDegChar & "F)"
                Else
                    tempName = " (" & myDegChar & "C)"
                End If
            Case USER_CHANNEL_PWM_DUTY_1 To USER_CHANNEL_PWM_DUTY_8
                tempName = " (%)"
            Case USER_CHANNEL_FREQUENCY_1 To USER_CHANNEL_FREQUENCY_4
                tempName = " (Hz)"
            Case USER_CHANNEL_MAP To USER_CHANNEL_BARO
                If engineData.systemPressureType = 0 Then
                    tempName = " (psi)"
                Else
                    tempName = " (kPa)"
                End If
        End Select

        Return tempName
    End Function

    ''' <summary>
    ''' Builds an evenly spaced, increasing default axis for the current channel, one value per
    ''' typeArray element. The index i runs from 0 to the upper bound, which is 16 for the 17 grid
    ''' columns.
    ''' </summary>
    Private Sub setupChannelDefaults()

        Dim i As Integer
        Dim defaultValue As Short

        ' The bound is taken from typeArray but the values are stored in channelArray, so both
        ' arrays must have the same length.
        For i = 0 To UBound(engineData.user(myIndex).typeArray)
            Select Case engineData.user(myIndex).channel
                Case USER_CHANNEL_NONE
                    ' With no input channel, the axis is just 0, 1, 2 and so on, and the entry is
                    ' forced off.
                    defaultValue = i
                    engineData.user(myIndex).enable = 0

                Case USER_CHANNEL_ANALOG_1 To USER_CHANNEL_ANALOG_8
                    ' The / operator divides as floating point, so i = 4 gives 1.25 V and i = 16
                    ' gives 5 V.
                    defaultValue = VoltsToEcuUnits((i / 16) * 5, 5)

                Case USER_CHANNEL_IAC_POSITION
                    defaultValue = i * 15 ' 3825 max  16*15=240

                Case USER_CHANNEL_FREQUENCY_1 To USER_CHANNEL_FREQUENCY_4
                    ' Gives 0 to 1600 Hz in steps of 100. The TPS and PWM cases give 0 to 96
                    ' percent in steps of 6, and temperature gives 0 to 160 in steps of 10.
                    defaultValue = frequencyToEcuUnits(i * 100)

                Case USER_CHANNEL_TPS
                    defaultValue = PercentToEcuUnits(i * 6)

                Case USER_CHANNEL_PWM_DUTY_1 To USER_CHANNEL_PWM_DUTY_8
                    defaultValue = PwmToEcuUnits(i * 6)

                Case USER_CHANNEL_USER_TEMP_1 To USER_CHANNEL_USER_TEMP_2
                    defaultValue = TemperatureToEcuUnits(i * 10)

                Case USER_CHANNEL_MAP To USER_CHANNEL_BARO
                    ' Pressure defaults are 0 to 16 in whole units of the current pressure
                    ' setting.
                    defaultValue = PressureToEcuUnits(i)

                Case USER_CHANNEL_RPM
                    defaultValue = i

                Case Else
                    Debug.Print("SetDefaults: Invalid Type")
                    defaultValue = 0
            End Select
            engineData.user(myIndex).channelArray(i) = defaultValue
        Next

        ' setupEnables comes first so a NONE channel's forced disable is reflected before loadData
        ' redraws the grids.
        Call setupEnables()
        Call loadData()

    End Sub

    ''' <summary>
    ''' The selected column range is captured when editing starts, because CellEndEdit applies the
    ''' typed value to every column in that range.
    ''' </summary>
    Private Sub typeGrid_CellBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles typeGrid.CellBeginEdit
        typeGrid.Item(e.ColumnIndex, e.RowIndex).Style.BackColor = Color.White
        Call FindMaxMinSelectedRegionType()
    End Sub

    ''' <summary>
    ''' Restores the edited cell's colour, then writes the typed value to each selected column
    ''' through adjustTypeArray. The cells are reloaded from the stored, clamped values.
    ''' </summary>
    Private Sub typeGrid_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles typeGrid.CellEndEdit
        Dim value As Single

        ' The enabled colour here is Aquamarine, whatever colour setupColors chose.
        If engineData.user(myIndex).enable > 0 Then
            typeGrid.Item(e.ColumnIndex, 0).Style.BackColor = Color.Aquamarine
        Else
            typeGrid.Item(e.ColumnIndex, 0).Style.BackColor = DISABLE_COLOR

        End If

        ' When the edit was abandoned with Esc, nothing is written.
        If typeGrid.myEscKeyPressedFlag = False Then
            Try
                ' The cell value is converted implicitly to Single. Text that cannot be converted
                ' raises an exception and falls into the catch.
                value = typeGrid.Item(e.ColumnIndex, 0).Value
            Catch
                ' On bad input the stored value is written back to the edited column only, so the
                ' cell returns to its previous value.
                value = decodeEcuDataType(engineData.user(myIndex).typeArray(e.ColumnIndex))
                selectedColMin = e.ColumnIndex : selectedColMax = e.ColumnIndex
            End Try

            ' Every column in the selected range receives the same value. For example, columns 3
            ' to 5 selected and 110 typed sets all three to 110 percent.
            For i = selectedColMin To selectedColMax
                adjustTypeArray(value, i)
                typeGrid.Item(i, 0).Value = decodeEcuDataType(engineData.user(myIndex).typeArray(i))
            Next

            WriteUserArrays(myIndex)
        End If
    End Sub

    ''' <summary>
    ''' Converts a stored typeArray value into display text with one decimal for fuel percent or
    ''' ignition degrees. Any other type shows the raw number.
    ''' </summary>
    Private Function decodeEcuDataType(ByVal data As Short) As String
        Dim value As Single
        Dim temp As String = ""

        Select Case engineData.user(myIndex).type
            Case USER_TYPE_MODIFY_FUEL
                value = EcuUnitsToPercent(data)
                temp = value.ToString("F1")

            Case USER_TYPE_MODIFY_IGNITION
                value = EcuUnitsToAngle(data)
                temp = value.ToString("F1")

            Case Else
                Debug.Print("Invalid Type")
                temp = data.ToString("F0")
        End Select

        Return temp

    End Function

    ''' <summary>
    ''' Clamps a value to the current type's range and stores it in typeArray at index. Fuel allows
    ''' 0 to 500 percent, so 600 is stored as 500. Ignition allows -20 to +20 degrees, so -25 is
    ''' stored as -20.
    ''' </summary>
    Private Sub adjustTypeArray(ByVal value As Single, ByVal index As Integer)
        Dim typeOK As Boolean = True
        Dim tempType As Short

        Select Case engineData.user(myIndex).type

            Case USER_TYPE_MODIFY_FUEL
                If value > 500 Then value = 500
                If value < 0 Then value = 0
                tempType = PercentToEcuUnits(value)

            Case USER_TYPE_MODIFY_IGNITION
                If value < -20 Then value = -20
                If value > +20 Then value = +20
                tempType = AngleToEcuUnits(value)
            Case Else
                Debug.Print("AdjustUserType: Undefined Case ")
                typeOK = False
        End Select

        ' For an unknown type, the array is left unchanged.
        If typeOK = True Then
            engineData.user(myIndex).typeArray(index) = tempType
        End If

        ' The graph is drawn once per column adjusted, so a range edit or smooth draws it several
        ' times.
        frmMain.draw2Dgraph()
    End Sub

    ''' <summary>
    ''' Finds the lowest and highest column index among the selected typeGrid cells. With one row,
    ''' selected cells map one to one to columns. With no selection, the previous range is left in
    ''' place.
    ''' </summary>
    Private Sub FindMaxMinSelectedRegionType()
        Dim selectedCellCount As Integer
        Dim columnIndex As Integer

        ' SelectedCells does not come in column order, so every cell is compared rather than only
        ' the first and last.
        selectedCellCount = typeGrid.GetCellCount(DataGridViewElementStates.Selected)

        If (selectedCellCount <> 0) Then
            selectedColMax = typeGrid.SelectedCells(0).ColumnIndex
            selectedColMin = typeGrid.SelectedCells(0).ColumnIndex

            If selectedCellCount >= 2 Then
                For i = 1 To selectedCellCount - 1
                    columnIndex = typeGrid.SelectedCells(i).ColumnIndex
                    If selectedColMax < columnIndex Then
                        selectedColMax = columnIndex
                    End If
                    If selectedColMin > columnIndex Then
                        selectedColMin = columnIndex
                    End If
                Next

            End If

        End If
    End Sub

    ''' <summary>
    ''' The same scan as FindMaxMinSelectedRegionType, applied to channelGrid's selection.
    ''' </summary>
    Private Sub FindMaxMinSelectedRegionChannel()
        Dim selectedCellCount As Integer
        Dim columnIndex As Integer

        selectedCellCount = channelGrid.GetCellCount(DataGridViewElementStates.Selected)

        If (selectedCellCount <> 0) Then
            selectedColMax = channelGrid.SelectedCells(0).ColumnIndex
            selectedColMin = channelGrid.SelectedCells(0).ColumnIndex

            If selectedCellCount >= 2 Then
                For i = 1 To selectedCellCount - 1
                    columnIndex = channelGrid.SelectedCells(i).ColumnIndex
                    If selectedColMax < columnIndex Then
                        selectedColMax = columnIndex
                    End If
                    If selectedColMin > columnIndex Then
                        selectedColMin = columnIndex
                    End If
                Next

            End If

        End If
    End Sub

    ''' <summary>
    ''' Records the selected column range before editing, for use by channelGrid_CellEndEdit.
    ''' </summary>
    Private Sub channelGrid_CellBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles channelGrid.CellBeginEdit
        channelGrid.Item(e.ColumnIndex, e.RowIndex).Style.BackColor = Color.White
        Call FindMaxMinSelectedRegionChannel()
    End Sub

    ''' <summary>
    ''' Writes the typed axis value to each selected column through adjustChannelArray, which clamps
    ''' it and enforces an increasing axis. The cells then show the stored values, so rejected
    ''' columns revert.
    ''' </summary>
    Private Sub channelGrid_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles channelGrid.CellEndEdit
        Dim value As Single
        If engineData.user(myIndex).enable > 0 Then
            channelGrid.Item(e.ColumnIndex, 0).Style.BackColor = Color.Aquamarine
        Else
            channelGrid.Item(e.ColumnIndex, 0).Style.BackColor = DISABLE_COLOR
        End If

        If channelGrid.myEscKeyPressedFlag = False Then
            Try
                ' A value that cannot be converted to Single falls back to the stored value for
                ' the edited column alone.
                value = channelGrid.Item(e.ColumnIndex, 0).Value
            Catch
                value = decodeEcuDataChannel(engineData.user(myIndex).channelArray(e.ColumnIndex))
                selectedColMin = e.ColumnIndex : selectedColMax = e.ColumnIndex
            End Try

            ' The override is False here, so every column must stay strictly between its
            ' neighbours or the user gets a message.
            For i = selectedColMin To selectedColMax
                Call adjustChannelArray(value, i, False)
                channelGrid.Item(i, 0).Value = decodeEcuDataChannel(engineData.user(myIndex).channelArray(i))

            Next

            WriteUserArrays(myIndex)
        End If
    End Sub

    ''' <summary>
    ''' Formats a stored channelArray value for its channel. Analog values show two decimals.
    ''' Frequency, TPS, PWM and pressure show one. Temperature shows none. IAC, RPM, NONE and
    ''' unknown channels show the raw integer.
    ''' </summary>
    Private Function decodeEcuDataChannel(ByVal data As Short) As String
        Dim value As Single
        Dim temp As String = ""

        Select Case engineData.user(myIndex).channel
            Case USER_CHANNEL_NONE
                temp = data.ToString("F0")

            Case USER_CHANNEL_ANALOG_1 To USER_CHANNEL_ANALOG_8
                value = EcuUnitsToVolts(data)
                temp = value.ToString("F2")

            Case USER_CHANNEL_IAC_POSITION
                temp = data.ToString("F0")

            Case USER_CHANNEL_FREQUENCY_1 To USER_CHANNEL_FREQUENCY_4
                value = EcuUnitsToFrequency(data)
                temp = value.ToString("F1")

            Case USER_CHANNEL_TPS
                value = EcuUnitsToPercent(data)
                temp = value.ToString("F1")

            Case USER_CHANNEL_PWM_DUTY_1 To USER_CHANNEL_PWM_DUTY_8
                value = EcuUnitsToPwm(data)
                temp = value.ToString("F1")

            Case USER_CHANNEL_USER_TEMP_1 To USER_CHANNEL_USER_TEMP_2
                value = EcuUnitsToTemperature(data)
                temp = value.ToString("F0")

            Case USER_CHANNEL_MAP To USER_CHANNEL_BARO
                value = EcuUnitsToPressure(data)
                temp = value.ToString("F1")

            Case USER_CHANNEL_RPM
                temp = data.ToString("F0")

            Case Else
                Debug.Print("Invalid Channel")
                temp = data.ToString("F0")
        End Select

        Return temp
    End Function

    ''' <summary>
    ''' Clamps value to the channel's range, converts it to stored units, and writes it to
    ''' channelArray(index) only if the axis stays strictly increasing or overRideCheck is True. The
    ''' increasing check is skipped only when the override is set, as SmoothChannel does.
    ''' </summary>
    Private Sub adjustChannelArray(ByVal value As Single, ByVal index As Integer, Optional ByVal overRideCheck As Boolean = False)
        Dim typeOK As Boolean = True
        Dim tempInput As Short

        Select Case engineData.user(myIndex).channel

            Case USER_CHANNEL_NONE
                tempInput = 0

            ' Analog inputs 1 to 7 use a 0 to 5 V range, while analog 8 uses 0 to 22 V with a 22 V
            ' scale in the conversion.
            Case USER_CHANNEL_ANALOG_1 To USER_CHANNEL_ANALOG_7
                If value > 5 Then value = 5
                If value < 0 Then value = 0
                tempInput = VoltsToEcuUnits(value, 5)

            Case USER_CHANNEL_ANALOG_8
                If value > 22 Then value = 22
                If value < 0 Then value = 0
                tempInput = VoltsToEcuUnits(value, 22)

            ' IAC position and RPM are stored unconverted. The Single value is rounded into the
            ' Short, within 0 to 255 and 0 to 30000 respectively.
            Case USER_CHANNEL_IAC_POSITION
                If value > 255 Then value = 255
                If value < 0 Then value = 0
                tempInput = value

            Case USER_CHANNEL_FREQUENCY_1 To USER_CHANNEL_FREQUENCY_4
                If value > 6000 Then value = 6000
                If value < 0 Then value = 0
                tempInput = frequencyToEcuUnits(value)

            Case USER_CHANNEL_TPS
                If value > 100 Then value = 100
                If value < 0 Then value = 0
                tempInput = PercentToEcuUnits(value)

            Case USER_CHANNEL_PWM_DUTY_1 To USER_CHANNEL_PWM_DUTY_8
                If value > 100 Then value = 100
                If (value < 0) Then value = 0
                tempInput = PwmToEcuUnits(value)

            Case USER_CHANNEL_USER_TEMP_1 To USER_CHANNEL_USER_TEMP_2
                If value > 300 Then value = 300
                If value < -40 Then value = -40
                tempInput = TemperatureToEcuUnits(value)

            Case USER_CHANNEL_MAP To USER_CHANNEL_BARO
                If value < 0 Then value = 0
                If value > 3000 Then value = 3000
                tempInput = PressureToEcuUnits(value)

            Case USER_CHANNEL_RPM
                If value < 0 Then value = 0
                If value > 30000 Then value = 30000
                tempInput = value

            Case Else
                Debug.Print("AdjustUserType: Undefined Case ")
                typeOK = False
                tempInput = 0
        End Select
        Dim i As Integer
        Dim j As Byte

        typeOK = False ' Clear this flag becuase we check if the type is OK now specific to channels.

        'If 16 channels
        i = myIndex
        ' j is the last axis index, 16 for a 17-element array.
        j = UBound(engineData.user(i).channelArray)

        ' The first point needs only to be below point 1, and the last only above point j - 1. Any
        ' other point must be strictly between both neighbours. For example, with neighbours 100
        ' and 200, 150 is accepted while 100 or 250 is rejected.
        If index = 0 Then

            If tempInput < engineData.user(i).channelArray(1) Then typeOK = True
        ElseIf index = j Then
            If tempInput > engineData.user(i).channelArray(j - 1) Then typeOK = True
        ElseIf tempInput > engineData.user(i).channelArray(index - 1) And tempInput < engineData.user(i).channelArray(index + 1) Then
            typeOK = True
        End If

        ' Rejected values leave the stored point unchanged. The caller's reload then shows the old
        ' value again.
        If typeOK = True Or overRideCheck = True Then
            engineData.user(i).channelArray(index) = tempInput
        Else
            frmMain.myMsgBox("Type axis must be increasing", myMsgBoxType.Ok)
        End If

        frmMain.draw2Dgraph()
    End Sub

    Private Sub menuSmooth_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuSmooth.Click
        Smooth()
    End Sub

    ''' <summary>
    ''' Linearly interpolates the selected column range of whichever grid last took focus, then
    ''' calls WriteUserArrays and reloads the grids.
    ''' </summary>
    Sub Smooth()

        ' The range comes from the current selection. With no selection it falls back to the last
        ' range used.
        Select Case gridWithFocus
            Case NO_GRID
                MsgBox("No grid")
            Case TYPE_GRID

                FindMaxMinSelectedRegionType()
                SmoothType(selectedColMin, selectedColMax)
                WriteUserArrays(myIndex)
                loadData()

            Case CHANNEL_GRID

                FindMaxMinSelectedRegionChannel()
                SmoothChannel(selectedColMin, selectedColMax)
                WriteUserArrays(myIndex)
                loadData()
            Case Else
                MsgBox("Unknown ")
        End Select
    End Sub

    ''' <summary>
    ''' Sets the columns from colMin to colMax on a straight line between the two end cells'
    ''' displayed values. The end cells are rewritten with their own clamped values.
    ''' </summary>
    Private Sub SmoothType(ByVal colMin As Integer, ByVal colMax As Integer)
        Dim numCells As Integer
        Dim minValue, value, deltaValue As Single


        ' A single-column range leaves nothing to interpolate, and returning here also avoids a
        ' division by zero.
        numCells = colMax - colMin

        If numCells = 0 Then
            Exit Sub
        End If

        ' minValue first holds the end column's value; the loop then reuses it for each
        ' interpolated value. Both are read from the grid text, so they carry the display
        ' rounding.
        minValue = typeGrid.Item(colMax, 0).Value
        value = typeGrid.Item(colMin, 0).Value

        ' For example, columns 2 to 6 holding 100 and 120 give numCells 4 and a step of 5, so the
        ' columns become 100, 105, 110, 115 and 120.
        deltaValue = (minValue - value) / (numCells)
        'cells between
        For i = colMin To colMax

            ' Each point passes through adjustTypeArray, so the type's clamp still applies.
            minValue = value + deltaValue * (i - colMin)
            adjustTypeArray(minValue, i)

        Next


    End Sub

    ''' <summary>
    ''' The same interpolation as SmoothType, applied to the input axis.
    ''' </summary>
    Private Sub SmoothChannel(ByVal colMin As Integer, ByVal colMax As Integer)
        Dim numCells As Integer
        Dim minValue, value, deltaValue As Single


        numCells = colMax - colMin

        If numCells = 0 Then
            Exit Sub
        End If

        ' Both end values are read from the grid text, which is why setButtonClick writes its Min
        ' and Max into the cells first.
        minValue = channelGrid.Item(colMax, 0).Value
        value = channelGrid.Item(colMin, 0).Value

        deltaValue = (minValue - value) / (numCells)
        'cells between
        For i = colMin To colMax

            minValue = value + deltaValue * (i - colMin)
            ' The override is needed because each point is checked against a right-hand neighbour
            ' that has not been rewritten yet, so a valid new line could otherwise be rejected.
            Call adjustChannelArray(minValue, i, True)

        Next


    End Sub

    ''' <summary>
    ''' Normalises the name to exactly 8 characters and stores it as both nameString and nameArray.
    ''' It writes and refreshes the other forms only when the name actually changed.
    ''' </summary>
    Private Sub nameTextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim txt As String
        Dim textBox As MyStringBox
        If setupFlag = False Then
            textBox = sender
            txt = textBox.Text
            txt = Trim(txt)
            ' Shorter names are passed to pad with length 8, and longer ones are cut to 8. For
            ' example, a ten-character name keeps only its first eight characters.
            If Len(txt) < 8 Then
                txt = pad(txt, 8)
            Else
                txt = Strings.Left(txt, 8)
            End If

            ' The comparison uses the name rebuilt from nameArray, not the previous nameString.
            engineData.user(myIndex).nameString = ByteArrayToString(engineData.user(myIndex).nameArray)

            If engineData.user(myIndex).nameString <> txt Then ' avoids unneeded ecu writes
                engineData.user(myIndex).nameString = txt
                engineData.user(myIndex).nameArray = StringToByteArray(txt)
                WriteUserArrays(myIndex)
                ' After the change, loadData redisplays the stored name and
                ' updateAllFormsWithUserNames is called to carry it to the other forms.
                Call loadData()
                updateAllFormsWithUserNames()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Picks the typeGrid colour from the marker colour for the entry's type, using element 0 of
    ''' FuelArrayMarkerColor or IgnitionArrayMarkerColor. Other types get Aquamarine.
    ''' </summary>
    Private Sub setupColors()
        Select Case engineData.user(myIndex).type
            Case USER_TYPE_MODIFY_FUEL
                myColor = FuelArrayMarkerColor(0)

            Case USER_TYPE_MODIFY_IGNITION
                myColor = IgnitionArrayMarkerColor(0)

            Case Else
                myColor = Color.Aquamarine
        End Select
        ' The input-axis grid always uses SkyBlue when the entry is enabled, whatever the type.
        axisBackColor = Color.SkyBlue
    End Sub
End Class
