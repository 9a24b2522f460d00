' Builds a knock-control window with three parts: a read-only two-column grid of labelled values,
' an Enable checkbox, and an owner-drawn tab control whose Sensor Setup tab holds six combo boxes
' and a two-row grid of cylinder checkboxes. The first showing in SetupWindow raises Load, which
' runs SetupButtons to create every control and fill the combos from shared arrays. SetupWindow
' then clears setupFlag and lays the controls out. setupFlag is shared by moveForm and the change
' handlers, which all return early while controls are being built. Checking cylinders folds each
' sensor row into a bit mask, which is written to the debug output.
Option Explicit On

Imports System.Math
Imports System.Drawing.Printing

Public Class frmKnock
    ''' <summary>
    ''' Index of this window's slot in the shared saveWindow array, and the value written to
    ''' windowWithFocus while this form is active.
    ''' </summary>
    Dim windowNumber As Integer

    ''' <summary>
    ''' Starts True so that change events and moveForm do nothing until SetupWindow has finished
    ''' building the form.
    ''' </summary>
    Dim setupFlag As Boolean = True
    Public enableCheck As CheckBox

    Dim dataGrid As simpleGrid
    ' Momentary Values
    Const DATA_ROW_STATE As Integer = 0
    ''' <summary>
    ''' Row indices into dataGrid. loadData puts each row's caption in column 0, and the value
    ''' column is 1. Rows 9 and 10 of the 11 get no caption.
    ''' </summary>
    Const DATA_KNOCK_VALUE_CH_1 As Integer = 1
    Const DATA_KNOCK_VALUE_CH_2 As Integer = 2
    Const DATA_ROW_X_VALUE As Integer = 3
    Const DATA_ROW_Y_VALUE As Integer = 4
    Const DATA_OK_VALUE As Integer = 5
    Const DATA_CONTROL_VALUE As Integer = 6
    ' Accumulator Values
    Const DATA_TABLE_VALUE_CH_1 As Integer = 7
    Const DATA_TABLE_VALUE_CH_2 As Integer = 8

    ''' <summary>
    ''' Held as a Byte and compared against the Integer GRID_NONE. It is only reset to GRID_NONE
    ''' here.
    ''' </summary>
    Dim gridWithFocus As Byte
    Const GRID_NONE As Integer = 0

    Private WithEvents knockTab As TabControl = New TabControl()
    Dim sensorTab As TabPage
    Dim setupTab As TabPage
    Dim okValueTab As TabPage

    Public Sub New()

        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        Me.Text = "Knock Control"
        windowNumber = 85
        Me.DoubleBuffered = True

        gridWithFocus = GRID_NONE
    End Sub

    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' Publishes this window's number while it is active, and deactivation resets it to 0.
        windowWithFocus = 85
    End Sub

    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        windowWithFocus = 0
    End Sub

    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Only a user close marks the slot as closed. Closes for other reasons leave the saved
        ' open flag as it was, while the window state is still recorded.
        If e.CloseReason = CloseReason.UserClosing Then
            saveWindow(windowNumber).open = False
        End If
        saveWindow(windowNumber).windowState = WindowState
        ' When overrideDisposeFlag is set, the close is cancelled and the form is hidden instead,
        ' so this instance and its controls survive for the next SetupWindow call.
        If overrideDisposeFlag Then
            e.Cancel = True
            Visible = False
        End If

    End Sub

    Public Sub SetupWindow()
        saveWindow(windowNumber).open = True
        ' The saved position and the fixed 900x450 client size apply only in the Normal state. The
        ' saved window state is applied afterwards.
        If WindowState = FormWindowState.Normal Then
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
            ClientSize = New Point(900, 450)
        End If
        WindowState = CType(saveWindow(windowNumber).windowState, FormWindowState)
        ' The first time the form is shown, this raises Load, so SetupButtons has created the
        ' controls before setupFrame and moveForm below use them.
        Visible = True
        Me.setupFlag = True
        setupFrame()

        With frmMain.myHelp
            .SetHelpString(Me, 7000)
        End With

        ' setupFlag must be cleared first, because moveForm exits immediately while it is set.
        ' This call is what actually positions the controls.
        setupFlag = False
        moveForm()
        clearAllGrids()
    End Sub


    Private Sub clearAllGrids()

    End Sub


    Private Sub setupFrame()

    End Sub


    ''' <summary>
    ''' Records bounds only in the Normal state, so a minimized or maximized form does not overwrite
    ''' the restorable position.
    ''' </summary>
    Public Sub SaveFormPosition()
        If WindowState = FormWindowState.Normal Then
            saveWindow(windowNumber).top = Me.Top
            saveWindow(windowNumber).left = Me.Left
            saveWindow(windowNumber).width = Me.Width
            saveWindow(windowNumber).height = Me.Height
        End If
    End Sub


    Private Sub frmIac_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' While setupFlag is True, the moveForm call inside SetupButtons returns at once, and the
        ' CheckedChanged handlers ignore changes made during setup.
        setupFlag = True
        SetupButtons()
        setupFlag = False
    End Sub

    Dim sensorLabel(5) As Label
    Dim sensorCombo(5) As MyComboBox
    Dim cylinderText As Label
    Dim cylinderLabel(7) As Label
    Dim cylinderCheckBox(7, 1) As CheckBox

    ''' <summary>
    ''' Creates every control in a fixed order: grid, Enable checkbox, tab control and pages, then
    ''' sensor labels, combos, cylinder checkboxes and cylinder labels. loadData fills them
    ''' afterwards, and it depends on the arrays built here.
    ''' </summary>
    Private Sub SetupButtons()
        Dim dataRowPos As Integer
        Dim j, k As Integer


        dataGrid = New simpleGrid
        Me.Controls.Add(dataGrid)

        With dataGrid
            .RowCount = 11
            .ColumnCount = 2
            .RowHeadersVisible = False
            .ColumnHeadersVisible = False
            .Visible = True
            .ScrollBars = ScrollBars.None
            ' Disabled because the grid is display-only; the user cannot select or edit cells.
            .Enabled = False

            dataRowPos = 0
            For k = 0 To .RowCount - 1
                .Rows(k).Height = 24
                ' Adds one pixel per row for grid lines. With 11 rows of 24 pixels, the height is
                ' 11 * 25 = 275.
                dataRowPos = dataRowPos + .Rows(k).Height + 1
            Next k

            .Columns(0).Width = 170
            .Columns(1).Width = 80

            ' Force fonts onto the cells
            j = 0
            For i As Integer = 0 To .ColumnCount - 1
                ' Widths are summed the same way: (170 + 1) + (80 + 1) = 252, which gives a
                ' 252x275 grid with no scroll bars.
                j = j + .Columns(i).Width + 1
            Next i

            .ClearSelection()
            .Size = New Drawing.Point(j, dataRowPos)

            For x = 0 To .ColumnCount - 1
                For y = 0 To .RowCount - 1
                    .Item(x, y).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .Item(x, y).Style.Format = "F0"
                    .Item(x, y).Style.BackColor = Color.Blue
                    .Item(x, y).Style.ForeColor = Color.White
                    .Item(x, y).Style.Font = New Font("Arial", fontSize10, FontStyle.Regular)
                    ' The selection colours copy the normal colours, so a selected cell looks the
                    ' same as any other.
                    .Item(x, y).Style.SelectionBackColor = .Item(x, y).Style.BackColor
                    .Item(x, y).Style.SelectionForeColor = .Item(x, y).Style.ForeColor
                Next y
            Next x


        End With


        enableCheck = New CheckBox
        Me.Controls.Add(enableCheck)
        With enableCheck
            .Text = "Enable"
            AddHandler enableCheck.CheckedChanged, AddressOf EnableCheckedChanged
        End With

        ' Because knockTab is declared WithEvents, this reassignment moves the DrawItem handler
        ' onto the new control.
        knockTab = New TabControl()
        Me.Controls.Add(knockTab)
        With knockTab
            .Appearance = TabAppearance.Normal
            ' Owner-draw mode means tab captions appear only through knockTab_DrawItem.
            .DrawMode = TabDrawMode.OwnerDrawFixed
            .SizeMode = TabSizeMode.Fixed
            .ItemSize = New Size(100, 20)
        End With

        sensorTab = New TabPage
        knockTab.Controls.Add(sensorTab)
        sensorTab.Text = "Sensor Setup"

        setupTab = New TabPage
        knockTab.Controls.Add(setupTab)
        setupTab.Text = "Setup"

        For j = 0 To UBound(sensorLabel)
            sensorLabel(j) = New Label
            sensorTab.Controls.Add(sensorLabel(j))
            With sensorLabel(j)
                .Font = New Font("Arial", fontSize8, FontStyle.Regular)
                .AutoSize = True
            End With
        Next j

        sensorLabel(0).Text = "Sensor Channel #1"
        sensorLabel(1).Text = "Sensor Channel #2"
        sensorLabel(2).Text = "Control Channel #1"
        sensorLabel(3).Text = "Control Channel #2"
        sensorLabel(4).Text = "Knock Gain"
        sensorLabel(5).Text = "Knock Frequency (Hz)"

        For j = 0 To UBound(sensorCombo)
            sensorCombo(j) = New MyComboBox
            sensorTab.Controls.Add(sensorCombo(j))
            With sensorCombo(j)
                .MyFormatFlag = TextFormatFlags.HorizontalCenter
                .Font = New Font("Arial", fontSize8, FontStyle.Regular)
                .Width = 120
            End With
        Next j


        ' The first dimension is cylinder columns 0..7 and the second is sensor rows 0..1, giving
        ' 16 boxes that all share one handler.
        For j = 0 To UBound(cylinderCheckBox, 1)
            For k = 0 To UBound(cylinderCheckBox, 2)
                cylinderCheckBox(j, k) = New CheckBox
                sensorTab.Controls.Add(cylinderCheckBox(j, k))
                With cylinderCheckBox(j, k)
                    .Text = ""
                    .AutoSize = True
                    AddHandler .CheckedChanged, AddressOf cylinderCheckBox_checkChanged
                End With
            Next k
        Next j

        For j = 0 To UBound(cylinderLabel)
            cylinderLabel(j) = New Label
            sensorTab.Controls.Add(cylinderLabel(j))
            With cylinderLabel(j)
                .AutoSize = True
                .Font = New Font("Arial", fontSize8, FontStyle.Regular)
                ' + binds tighter than &, so the label texts are "#1" through "#8".
                .Text = "#" & j + 1
            End With
        Next j


        cylinderText = New Label
        sensorTab.Controls.Add(cylinderText)
        With cylinderText
            .AutoSize = True
            .Font = New Font("Arial", fontSize8, FontStyle.Regular)
            .Text = "Select the cylinder pairing for each sensor."
            .TextAlign = ContentAlignment.MiddleCenter
        End With

        loadData()
        moveForm() ' must come after the setting of the tabs text
        clearAllGrids()

    End Sub

    ''' <summary>
    ''' Fills the grid captions and the combo lists. Combos 0 and 1 take the analog channel array,
    ''' combos 2 and 3 the digital channel array, 4 the gain array and 5 the frequency array.
    ''' </summary>
    Private Sub loadData()
        dataGrid(0, DATA_ROW_STATE).Value = "State"
        dataGrid(0, DATA_ROW_X_VALUE).Value = "RPM"
        dataGrid(0, DATA_ROW_Y_VALUE).Value = "Load"
        dataGrid(0, DATA_KNOCK_VALUE_CH_1).Value = "Knock Level Channel #1"
        dataGrid(0, DATA_KNOCK_VALUE_CH_2).Value = "Knock Level Channel #2"
        dataGrid(0, DATA_OK_VALUE).Value = "OK Level"
        dataGrid(0, DATA_TABLE_VALUE_CH_1).Value = "Stored Control #1"
        dataGrid(0, DATA_TABLE_VALUE_CH_2).Value = "Stored Control #2"
        dataGrid(0, DATA_CONTROL_VALUE).Value = "Control"

        sensorCombo(0).Items.Clear()
        sensorCombo(1).Items.Clear()
        For j As Integer = 0 To UBound(knockAnalogChannelArray)
            sensorCombo(0).Items.Add(knockAnalogChannelArray(j))
            sensorCombo(1).Items.Add(knockAnalogChannelArray(j))
        Next j
        ' Setting SelectedIndex to 0 requires each source array to have at least one element; an
        ' empty list throws ArgumentOutOfRangeException.
        sensorCombo(0).SelectedIndex = 0
        sensorCombo(1).SelectedIndex = 0

        sensorCombo(2).Items.Clear()
        sensorCombo(3).Items.Clear()
        For j As Integer = 0 To UBound(knockDigitalChannelArray)
            sensorCombo(2).Items.Add(knockDigitalChannelArray(j))
            sensorCombo(3).Items.Add(knockDigitalChannelArray(j))
        Next j
        sensorCombo(2).SelectedIndex = 0
        sensorCombo(3).SelectedIndex = 0

        sensorCombo(4).Items.Clear()
        For j As Integer = 0 To UBound(knockGainArray)
            sensorCombo(4).Items.Add(knockGainArray(j))
        Next j
        sensorCombo(4).SelectedIndex = 0


        sensorCombo(5).Items.Clear()
        For j As Integer = 0 To UBound(knockFreqArray)
            sensorCombo(5).Items.Add(knockFreqArray(j))
        Next j
        sensorCombo(5).SelectedIndex = 0

    End Sub

    ' static display, not changing all the time
    Public Sub updateDisplay()


    End Sub

    ''' <summary>
    ''' Lays out all controls relative to one another, so the calls must follow the order of the
    ''' lines below. It does nothing while setupFlag is set.
    ''' </summary>
    Private Sub moveForm()

        If Me.setupFlag Then Exit Sub

        Dim offset As Single = 30
        enableCheck.Location = New Point(10, 15)
        dataGrid.Location = New Point(10, enableCheck.Bottom + 10)

        knockTab.Location = New Point(dataGrid.Right + 10, 10)
        knockTab.Width = ClientSize.Width - knockTab.Left - 10
        knockTab.Height = ClientSize.Height - 20

        sensorLabel(0).Location = New Point(20, 80)
        For j As Integer = 1 To UBound(sensorLabel)
            ' Stacks each label 20 pixels below the bottom of the one above, starting at y = 80.
            sensorLabel(j).Location = New Point(sensorLabel(j - 1).Left, sensorLabel(j - 1).Bottom + 20)
        Next j
        ' Now move the combo boxes to follow the labels
        For j As Integer = 0 To UBound(sensorCombo)
            ' Combo j sits at x = 150, raised by LabelToTextBoxOffset so that it lines up with
            ' label j.
            sensorCombo(j).Location = New Point(150, sensorLabel(j).Top - LabelToTextBoxOffset)
        Next j

        ' Cylinder mapping
        For col As Integer = 0 To UBound(cylinderCheckBox, 1)
            ' Columns are 40 pixels apart after the first combo. With that combo at x = 150 and
            ' 120 wide, its Right is 270, so column 2 lands at 270 + 10 + 80 = 360. Row 0 lines up
            ' with the Sensor Channel #1 label and row 1 with Sensor Channel #2.
            cylinderCheckBox(col, 0).Location = New Point(sensorCombo(0).Right + 10 + col * 40, sensorLabel(0).Top)
            cylinderCheckBox(col, 1).Location = New Point(sensorCombo(0).Right + 10 + col * 40, sensorLabel(1).Top)
            ' The Tag records which sensor row a box belongs to.
            cylinderCheckBox(col, 0).Tag = 0
            cylinderCheckBox(col, 1).Tag = 1
        Next col
        ' Now move the labels
        offset = cylinderLabel(0).Height + 10
        For j = 0 To UBound(cylinderLabel)
            ' Places each cylinder number one label height plus 10 pixels above its row-0
            ' checkbox.
            cylinderLabel(j).Location = New Point(cylinderCheckBox(j, 0).Left, cylinderCheckBox(j, 0).Top - offset)
        Next j
        cylinderText.Location = New Point(cylinderLabel(0).Left, cylinderLabel(0).Top - 20)
    End Sub

    Private Sub EnableCheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Ignores toggles made while the form is being set up.
        If setupFlag Then Exit Sub
        If enableCheck.Checked Then
        Else
        End If

    End Sub

    Private Sub cylinderCheckBox_checkChanged(sender As Object, e As System.EventArgs)
        ' Compute the cylinder mapping byte.
        If setupFlag Then Exit Sub
        computeCylinderMapping()
    End Sub

    ''' <summary>
    ''' For each sensor row, bit col is set when cylinder col + 1 is checked. For example, checking
    ''' #1 and #3 gives 1 + 4 = 5. With 8 columns the maximum is 255, which fits in a Byte.
    ''' </summary>
    Private Sub computeCylinderMapping()
        Dim cylinderMapping As Byte

        For row As Integer = 0 To 1
            cylinderMapping = 0
            For col As Integer = 0 To UBound(cylinderCheckBox, 1)
                If Me.cylinderCheckBox(col, row).Checked Then
                    cylinderMapping += 2 ^ col
                End If
            Next col
            If row = 0 Then
                Debug.Print("#1 " & cylinderMapping)
            Else
                Debug.Print("#2 " & cylinderMapping)
            End If
        Next row
    End Sub

    ''' <summary>
    ''' Draws each tab caption centred in its bounds, bold for the selected tab and regular for the
    ''' others. Both the temporary font and the StringFormat are disposed after each draw.
    ''' </summary>
    Private Sub knockTab_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles knockTab.DrawItem
        Dim sf As StringFormat = New StringFormat
        Dim TabNames As String
        Dim tc As TabControl = CType(sender, TabControl)
        Dim rec As Rectangle
        Dim cf As Font

        sf.Alignment = StringAlignment.Center
        sf.LineAlignment = StringAlignment.Center
        TabNames = tc.TabPages(e.Index).Text
        rec = New System.Drawing.Rectangle(e.Bounds.Left, e.Bounds.Top, e.Bounds.Width, e.Bounds.Height)

        If e.State = DrawItemState.Selected Then
            cf = New Font(tc.Font, FontStyle.Bold)
            e.Graphics.DrawString(TabNames, cf, Brushes.Black, rec, sf)
        Else
            cf = New Font(tc.Font, FontStyle.Regular)
            e.Graphics.DrawString(TabNames, cf, Brushes.Black, rec, sf)
        End If
        cf.Dispose()
        sf.Dispose()
    End Sub


End Class
