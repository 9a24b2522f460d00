''' <summary>
''' Draws one horizontal bar for each active compensation factor, for either fuel or ignition,
''' against a range the user picks, with a column of calibrated values and a column of raw values
''' beside the bars. The constructor flag chooses the row set (the F_ROW_* or I_ROW_* indices) and
''' sizes every per-row array to it. It then builds the labels in SetupFrame while setupFlag is
''' True, so the layout, loading and range handlers do nothing during that build. SetupWindow then
''' restores the saved geometry and selects a range, which fires PlotCombo_SelectedIndexChanged to
''' set xMin and xMax. Each paint runs DrawGraph, which calls LoadData to reread compFactors,
''' rebuild the row enables from engineData and place the row labels before the bars are drawn.
''' Window position, window state and the chosen range are stored in frmGlobal under windowNumber.
''' </summary>
Public Class frmFactors

    ''' <summary>
    ''' Ignition row indices into the graphData arrays and the three label columns, giving 23 rows
    ''' (0 to 22). Rows from I_ROW_COIL_1 onward are per-cylinder rows: they are drawn with Pen1
    ''' instead of PenGreen, and their calibrated column is left blank.
    ''' </summary>
    Private Const I_ROW_ACCEL As Integer = 0
    Private Const I_ROW_AIR As Integer = 1
    Private Const I_ROW_WATER As Integer = 2
    Private Const I_ROW_USER_1 As Integer = 3
    Private Const I_ROW_USER_2 As Integer = 4
    Private Const I_ROW_USER_3 As Integer = 5
    Private Const I_ROW_USER_4 As Integer = 6
    Private Const I_ROW_USER_5 As Integer = 7
    Private Const I_ROW_USER_6 As Integer = 8
    Private Const I_ROW_USER_7 As Integer = 9
    Private Const I_ROW_USER_8 As Integer = 10
    Private Const I_ROW_TRACTION As Integer = 11
    Private Const I_ROW_IAC As Integer = 12
    Private Const I_ROW_LC As Integer = 13
    Private Const I_ROW_DI As Integer = 14
    Private Const I_ROW_COIL_1 As Integer = 15
    Private Const I_ROW_COIL_2 As Integer = 16
    Private Const I_ROW_COIL_3 As Integer = 17
    Private Const I_ROW_COIL_4 As Integer = 18
    Private Const I_ROW_COIL_5 As Integer = 19
    Private Const I_ROW_COIL_6 As Integer = 20
    Private Const I_ROW_COIL_7 As Integer = 21
    Private Const I_ROW_COIL_8 As Integer = 22
    ''' <summary>
    ''' I_ROW_LAST is the bound passed to ReDim for every per-row array, so it must equal the
    ''' highest I_ROW value; a new row needs this raised as well.
    ''' </summary>
    Private Const I_ROW_LAST As Integer = 22

    ''' <summary>
    ''' Fuel row indices, giving 26 rows (0 to 25). Rows from F_ROW_INJECTOR_1 onward are
    ''' per-cylinder: they are drawn blue and show no calibrated value.
    ''' </summary>
    Private Const F_ROW_ACCEL As Integer = 0
    Private Const F_ROW_STARTING As Integer = 1
    Private Const F_ROW_AIR As Integer = 2
    Private Const F_ROW_WATER As Integer = 3
    Private Const F_ROW_BARO As Integer = 4
    Private Const F_ROW_MAP As Integer = 5
    Private Const F_ROW_USER_1 As Integer = 6
    Private Const F_ROW_USER_2 As Integer = 7
    Private Const F_ROW_USER_3 As Integer = 8
    Private Const F_ROW_USER_4 As Integer = 9
    Private Const F_ROW_USER_5 As Integer = 10
    Private Const F_ROW_USER_6 As Integer = 11
    Private Const F_ROW_USER_7 As Integer = 12
    Private Const F_ROW_USER_8 As Integer = 13
    Private Const F_ROW_STF_1 As Integer = 14
    Private Const F_ROW_STF_2 As Integer = 15
    Private Const F_ROW_LTF As Integer = 16
    Private Const F_ROW_DI As Integer = 17
    Private Const F_ROW_INJECTOR_1 As Integer = 18
    Private Const F_ROW_INJECTOR_2 As Integer = 19
    Private Const F_ROW_INJECTOR_3 As Integer = 20
    Private Const F_ROW_INJECTOR_4 As Integer = 21
    Private Const F_ROW_INJECTOR_5 As Integer = 22
    Private Const F_ROW_INJECTOR_6 As Integer = 23
    Private Const F_ROW_INJECTOR_7 As Integer = 24
    Private Const F_ROW_INJECTOR_8 As Integer = 25

    ''' <summary>
    ''' As with I_ROW_LAST, this bound sizes dataY, dataX, dataCal, dataEnable and all three label
    ''' columns, and every loop here runs to UBound of those arrays.
    ''' </summary>
    Private Const F_ROW_LAST As Integer = 25

    ''' <summary>
    ''' Holds the plot layout in pixels (the frame rectangle and the horizontal span of the grid)
    ''' and the per-row arrays indexed by the row constants. xMin and xMax give the value range that
    ''' is mapped onto the pixels from GridMin to GridMax.
    ''' </summary>
    Private Structure graphType
        Dim windowLeft As Integer  'output window
        Dim windowTop As Integer
        Dim windowHeight As Integer
        Dim windowWidth As Integer
        Dim GridMin As Single 'left coordinate of the grid
        Dim GridMax As Single 'right coordinate of grid
        Dim GridCenter As Single
        Dim GridNum As Integer 'number of grid lines per inch
        ''' <summary>
        ''' Per row: dataY is the pixel y of the bar (0 when the row is hidden); dataX is the ECU
        ''' figure divided by 10; dataCal is the value shown in the middle column; dataEnable is
        ''' nonzero for rows that are plotted and labelled.
        ''' </summary>
        Dim dataY() As Single
        Dim dataX() As Single
        Dim dataCal() As Single
        Dim dataEnable() As Byte
        ''' <summary>
        ''' Set only by the range combo. For example, fuel ±10% gives 90 and 110, and ignition ±5
        ''' gives -5 and 5.
        ''' </summary>
        Dim xMin As Single
        Dim xMax As Single
    End Structure

    Dim graphData As graphType
    ''' <summary>
    ''' The ten-pixel pens: red draws the left, centre and right grid lines, green draws the general
    ''' factor bars, and Pen1 draws the per-cylinder bars in blue.
    ''' </summary>
    Private PenRed As New Pen(Color.Red, 10)
    Private PenGreen As New Pen(Color.Green, 10)
    Private Pen1 As New Pen(Color.Blue, 10)

    Private PenBlue As New Pen(Color.Blue, 2)
    ''' <summary>
    ''' Draws the frame rectangle and the eleven tick lines.
    ''' </summary>
    Private PenBlack As New Pen(Color.Black, 1)

    ''' <summary>
    ''' Index into frmGlobal.saveWindow for position, size, state and open flag. The same number is
    ''' written to frmGlobal.windowWithFocus on activation.
    ''' </summary>
    Dim windowNumber As Integer  '16/17

    ''' <summary>
    ''' Stays True until the constructor has finished SetupFrame. While it is set, MoveFrame,
    ''' LoadData, the range handler and the drawing part of DrawGraph skip their work, so events
    ''' raised while the labels and combo are still being built have no effect.
    ''' </summary>
    Private setupFlag As Boolean = True
    Private Const FUEL_ARRAY_INDEX As Integer = 1
    Private Const IGNITION_ARRAY_INDEX As Integer = 2
    ''' <summary>
    ''' Set once in the constructor. Every Select Case on it chooses between the fuel and ignition
    ''' row sets.
    ''' </summary>
    Private arrayIndex As Integer  'uses fuel or ignition array
    ''' <summary>
    ''' Three parallel label columns, one entry per row: myLabels holds the factor name, myLabels1
    ''' holds dataCal formatted with formatStr, and mylabels2 holds dataX with one decimal.
    ''' </summary>
    Private myLabels() As Label
    Private myLabels1() As Label
    Private mylabels2() As Label
    ''' <summary>
    ''' baseLabel(0) shows the actual output, baseLabel(1) the base value, and baseLabel(2) the
    ''' battery compensation or starting ignition, or is left empty.
    ''' </summary>
    Private baseLabel(2) As Label
    ''' <summary>
    ''' unitLabels(0) heads the calibrated column and unitLabels(1) heads the raw column.
    ''' </summary>
    Private unitLabels(1) As Label
    ''' <summary>
    ''' Used in top/bottom pairs: 0 and 1 at GridMin, 2 and 3 at GridCenter, 4 and 5 at GridMax.
    ''' </summary>
    Private rangeLabels(5) As Label
    ''' <summary>
    ''' Set to plus and minus the selected half-width in the range handler.
    ''' </summary>
    Private rangeMax As Single   'number of deg for the max value
    Private rangeMin As Single
    Private yTop As Single  'min and max values displayed in the graph - includes grid and scales
    Private yBottom As Single
    Private xLeft As Single
    Private xRight As Single
    ''' <summary>
    ''' "F2" for fuel and "F1" for ignition. It formats only the myLabels1 column; mylabels2 always
    ''' uses "F1".
    ''' </summary>
    Public formatStr As String

    ''' <summary>
    ''' typeFlag True builds the fuel window and False builds the ignition window. The ReDims must
    ''' come before SetupFrame, because SetupFrame loops to UBound of the label arrays and writes
    ''' labels by row constant.
    ''' </summary>
    Public Sub New(ByVal typeFlag As Boolean)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        If typeFlag Then
            arrayIndex = FUEL_ARRAY_INDEX
            windowNumber = 16
            Me.Text = "Fuel Compensation Factors"

            ' ReDim leaves every element at zero, so each row starts hidden until setupEnables
            ' sets its enable.
            ReDim graphData.dataY(F_ROW_LAST)
            ReDim graphData.dataX(F_ROW_LAST)
            ReDim graphData.dataCal(F_ROW_LAST)
            ReDim graphData.dataEnable(F_ROW_LAST)

            ReDim myLabels(F_ROW_LAST)   'n rows plus a title
            ReDim myLabels1(F_ROW_LAST)   'n rows plus a title
            ReDim mylabels2(F_ROW_LAST)   'n rows plus a title
            formatStr = "F2"
        Else
            'ignition
            arrayIndex = IGNITION_ARRAY_INDEX
            windowNumber = 17
            Me.Text = "Ignition Compensation Factors"

            ReDim graphData.dataY(I_ROW_LAST)
            ReDim graphData.dataX(I_ROW_LAST)
            ReDim graphData.dataCal(I_ROW_LAST)
            ReDim graphData.dataEnable(I_ROW_LAST)

            ReDim myLabels(I_ROW_LAST)   'n rows plus a title
            ReDim myLabels1(I_ROW_LAST)   'n rows plus a title
            ReDim mylabels2(I_ROW_LAST)   'n rows plus a title

            formatStr = "F1"
        End If

        Me.DoubleBuffered = True 'removes screen flicker

        ' Layout stays suspended while SetupFrame adds its labels: 89 for fuel (26 rows times 3,
        ' plus 11 others) or 80 for ignition.
        Me.SuspendLayout()

        SetupFrame()  'setup labels and such not sized to the window

        ' From here on, MoveFrame, LoadData and the range handler assume that every label slot
        ' exists.
        setupFlag = False

        Me.ResumeLayout()  'moves setup labels and such

    End Sub

    ''' <summary>
    ''' Publishes 16 or 17, the same value as windowNumber, so frmGlobal knows which factor window
    ''' has focus.
    ''' </summary>
    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        Select Case arrayIndex
            Case FUEL_ARRAY_INDEX
                frmGlobal.windowWithFocus = 16
            Case IGNITION_ARRAY_INDEX
                frmGlobal.windowWithFocus = 17
        End Select

    End Sub
    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
        frmGlobal.windowWithFocus = 0  'no screen active - any bad data will not be routed here

    End Sub

    ''' <summary>
    ''' Only a close by the user clears the saved open flag; other close reasons leave it as it was.
    ''' The window state is saved for every reason. When overrideDisposeFlag is set, the close is
    ''' cancelled and the form is hidden, so this instance and its labels remain for SetupWindow to
    ''' show again.
    ''' </summary>
    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles MyBase.FormClosing

        If e.CloseReason = CloseReason.UserClosing Then
            'want to just hide the form
            frmGlobal.saveWindow(windowNumber).open = False

        End If
        'debug need to save current state for next time
        frmGlobal.saveWindow(windowNumber).windowState = Me.WindowState

        If frmGlobal.overrideDisposeFlag Then
            e.Cancel = True  'not sure why this should work - but it does
            Me.Visible = False

        End If

    End Sub
    ''' <summary>
    ''' Shows the form. The saved bounds are applied only while the form is in the Normal state, and
    ''' the saved window state is applied after them. Setting PlotCombo.SelectedIndex raises
    ''' SelectedIndexChanged; setupFlag is already False by then, so xMin, xMax and the range labels
    ''' get set.
    ''' </summary>
    Public Sub SetupWindow()

        frmGlobal.saveWindow(windowNumber).open = True  'reopen this window if the window was closed

        'debug need to check the state before sizing 
        If Me.WindowState = FormWindowState.Normal Then
            'restore last window size and location
            Me.Top = frmGlobal.saveWindow(windowNumber).top
            Me.Left = frmGlobal.saveWindow(windowNumber).left
            Me.Width = frmGlobal.saveWindow(windowNumber).width
            Me.Height = frmGlobal.saveWindow(windowNumber).height
        End If
        Me.WindowState = frmGlobal.saveWindow(windowNumber).windowState
        Me.Visible = True

        Select Case arrayIndex
            Case FUEL_ARRAY_INDEX

                ' A saved fuel index above the item count falls back to 0, the ±5% entry. The
                ' ignition index is used as stored.
                If frmGlobal.frmFuelFactorsIndex > PlotCombo.Items.Count Then
                    frmGlobal.frmFuelFactorsIndex = 0
                End If

                PlotCombo.SelectedIndex = frmGlobal.frmFuelFactorsIndex
            Case IGNITION_ARRAY_INDEX
                PlotCombo.SelectedIndex = frmGlobal.frmIgnitionFactorsIndex
        End Select

        ' Fonts are set after the form is shown. MoveFrame runs last because the heights of these
        ' auto-sized labels feed its row spacing and the positions of the baseLabels.
        PlotCombo.Font = New Font("Arial", CSng(fontSize8), FontStyle.Regular)

        Dim i As Integer
        For i = 0 To UBound(myLabels)
            myLabels(i).Font = New Font("Arial", CSng(fontSize8), FontStyle.Regular)
            myLabels1(i).Font = New Font("Arial", CSng(fontSize8), FontStyle.Regular)
            mylabels2(i).Font = New Font("Arial", CSng(fontSize8), FontStyle.Regular)
        Next

        unitLabels(0).Font = New Font("Arial", CSng(fontSize8), FontStyle.Regular)
        unitLabels(1).Font = New Font("Arial", CSng(fontSize8), FontStyle.Regular)

        MoveFrame()
    End Sub

    ''' <summary>
    ''' Stores the bounds only in the Normal state, so minimized or maximized bounds never replace
    ''' the saved ones. ResizeEnd calls this once per move or resize.
    ''' </summary>
    Public Sub SaveFormPosition()
        'debug need to check the state before saving a neg pos
        If Me.WindowState = FormWindowState.Normal Then
            frmGlobal.saveWindow(windowNumber).top = Me.Top
            frmGlobal.saveWindow(windowNumber).left = Me.Left
            frmGlobal.saveWindow(windowNumber).width = Me.Width
            frmGlobal.saveWindow(windowNumber).height = Me.Height
        End If
    End Sub

    ''' <summary>
    ''' Resize lays the form out again, then Refresh forces a paint. The paint reloads the data and
    ''' places the row labels for the new frame size.
    ''' </summary>
    Private Sub frmFactors_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        MoveFrame()
        Me.Refresh()
    End Sub
    ''' <summary>
    ''' ResizeEnd fires once when a drag finishes, so the position is saved once instead of on every
    ''' Resize step.
    ''' </summary>
    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ResizeEnd

        'debug there is a bug some place that resizes the form when changing tabs
        'save window size and location
        SaveFormPosition()

        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Places the fixed controls and derives the plot rectangle and grid span from the client size.
    ''' Example: a 620 x 470 client gives windowWidth 560, windowHeight 400, GridMin 130, GridMax
    ''' 570 and GridCenter 350.
    ''' </summary>
    Private Sub MoveFrame()

        If setupFlag = False Then

            PlotLabel.Location = New Point(10, 10)
            ' PlotLabel is hidden and the combo takes its place at (10, 10).
            PlotLabel.Visible = False

            PlotCombo.Location = New Point(10, 10)
            PlotCombo.Width = 125

            ' baseLabel(0) sits half a label height below y = 10 and baseLabel(1) half a height
            ' above it, so the two stack to the right of the combo. baseLabel(2) sits right of
            ' baseLabel(0) but at the height of baseLabel(1).
            baseLabel(0).Location = New Point(PlotCombo.Right + 10, 10 + baseLabel(0).Height / 2 + LabelToTextBoxOffset)
            baseLabel(1).Location = New Point(PlotCombo.Right + 10, 10 - baseLabel(0).Height / 2 + LabelToTextBoxOffset)
            baseLabel(2).Location = New Point(baseLabel(0).Right + 10, 10 - baseLabel(0).Height / 2 + LabelToTextBoxOffset)

            ' shift the graph right and down a bit 
            graphData.windowTop = 50
            graphData.windowLeft = 10

            ' The frame starts 50 px down and ends 20 px above the client bottom, which leaves
            ' space for the bottom range labels. Its right edge is 50 px short of the client edge,
            ' which leaves space for the mylabels2 column.
            graphData.windowHeight = Me.ClientRectangle.Height - 70
            graphData.windowWidth = Me.ClientRectangle.Width - 60

            Dim verticalSpacer As Single  'make the label and textbox higher
            ' Divides the height among the row count plus one gaps. For example, ignition with a
            ' height of 400 gives 400 / 24 ≈ 16.7 px, raised to the label height if that is
            ' taller. These dataY values are provisional, because LoadData recomputes dataY from
            ' the enabled rows on each paint.
            verticalSpacer = graphData.windowHeight / (UBound(myLabels) + 2)
            If verticalSpacer < myLabels(0).Height Then
                verticalSpacer = myLabels(0).Height
            End If

            Dim lineLeft, cylDataLeft, lineTop As Single
            lineLeft = graphData.windowLeft + 2
            Dim lineRight2 As Single
            lineRight2 = graphData.windowLeft + 75

            ' Places the raw-value column 5 px right of the frame's right edge (windowLeft +
            ' windowWidth).
            cylDataLeft = graphData.windowWidth + 15 'left edge of labels
            lineTop = graphData.windowTop + 5
            ' Both unit headings sit at windowTop + 2, just inside the top of the frame, above the
            ' calibrated and raw columns.
            unitLabels(0).Location = New Point(lineRight2, lineTop - 3)
            unitLabels(1).Location = New Point(cylDataLeft, lineTop - 3)
            Dim i As Integer

            For i = 0 To UBound(myLabels)
                graphData.dataY(i) = lineTop + (verticalSpacer * (i + 1))
            Next

            'these vars need to be set to allow for a label to track with the mouse
            ' and snap to the nearest row when the left mouse button is released
            graphData.GridMin = graphData.windowLeft + 120 'left edge of the grids
            graphData.GridMax = graphData.windowLeft + graphData.windowWidth
            graphData.GridCenter = graphData.GridMin + (graphData.GridMax - graphData.GridMin) / 2  'center of the grid

            Dim sp As Single
            ' sp is one label height, so the top range labels sit just above the frame and the
            ' bottom ones start 1 px below it. Each label is centred on its grid line by
            ' subtracting half its width.
            sp = rangeLabels(0).Height  'extra space above upper grid
            rangeLabels(0).Location = New Point(CInt(graphData.GridMin - rangeLabels(0).Width / 2), CInt(graphData.windowTop - sp))
            rangeLabels(1).Location = New Point(CInt(graphData.GridMin - rangeLabels(1).Width / 2), graphData.windowTop + graphData.windowHeight + 1)  'bottom left
            rangeLabels(2).Location = New Point(CInt(graphData.GridCenter - rangeLabels(2).Width / 2), CInt(graphData.windowTop - sp))
            rangeLabels(3).Location = New Point(CInt(graphData.GridCenter - rangeLabels(3).Width / 2), graphData.windowTop + graphData.windowHeight + 1)  'bottom center
            rangeLabels(4).Location = New Point(CInt(graphData.GridMax - rangeLabels(4).Width / 2), CInt(graphData.windowTop - sp))
            rangeLabels(5).Location = New Point(CInt(graphData.GridMax - rangeLabels(5).Width / 2), graphData.windowTop + graphData.windowHeight + 1)  'bottom right

        End If

    End Sub
    ''' <summary>
    ''' Creates every label, adds it to Controls and sets the fixed texts and combo entries. It runs
    ''' with setupFlag True. Each loop runs to UBound of its array, so the ReDims in the constructor
    ''' decide how many row labels exist.
    ''' </summary>
    Private Sub SetupFrame()

        Dim i As Integer
        For i = 0 To UBound(unitLabels)
            unitLabels(i) = New Label
            unitLabels(i).AutoSize = True
            unitLabels(i).TextAlign = ContentAlignment.MiddleLeft
            Me.Controls.Add(unitLabels(i))
        Next

        For i = 0 To UBound(myLabels)
            myLabels(i) = New Label
            myLabels(i).AutoSize = True
            myLabels(i).TextAlign = ContentAlignment.MiddleLeft
            Me.Controls.Add(myLabels(i))
        Next

        For i = 0 To UBound(myLabels1)
            myLabels1(i) = New Label
            myLabels1(i).AutoSize = True
            myLabels1(i).TextAlign = ContentAlignment.MiddleLeft
            Me.Controls.Add(myLabels1(i))
        Next

        For i = 0 To UBound(mylabels2)
            mylabels2(i) = New Label
            mylabels2(i).AutoSize = True
            mylabels2(i).TextAlign = ContentAlignment.MiddleLeft
            Me.Controls.Add(mylabels2(i))
        Next

        For i = 0 To UBound(baseLabel)
            baseLabel(i) = New Label
            baseLabel(i).AutoSize = True
            baseLabel(i).TextAlign = ContentAlignment.MiddleLeft
            Me.Controls.Add(baseLabel(i))
        Next

        For i = 0 To UBound(rangeLabels)
            rangeLabels(i) = New Label
            rangeLabels(i).Anchor = AnchorStyles.None
            rangeLabels(i).AutoSize = True
            Me.Controls.Add(rangeLabels(i))
        Next

        ' The user-row texts here are placeholders; setupEnables replaces them on every load with
        ' "U1: " and so on, followed by the trimmed user name. For ignition, row 0 gets no text
        ' here, and the coil rows are labelled in setupEnables.
        Select Case arrayIndex
            Case FUEL_ARRAY_INDEX
                myLabels(F_ROW_ACCEL).Text = "Accel"
                myLabels(F_ROW_STARTING).Text = "Starting"
                myLabels(F_ROW_AIR).Text = "Air"
                myLabels(F_ROW_WATER).Text = "Coolant"
                myLabels(F_ROW_BARO).Text = "Barometer"
                myLabels(F_ROW_MAP).Text = "MAP"

                myLabels(F_ROW_USER_1).Text = "User #1"
                myLabels(F_ROW_USER_2).Text = "User #2"
                myLabels(F_ROW_USER_3).Text = "User #3"
                myLabels(F_ROW_USER_4).Text = "User #4"
                myLabels(F_ROW_USER_5).Text = "User #5"
                myLabels(F_ROW_USER_6).Text = "User #6"
                myLabels(F_ROW_USER_7).Text = "User #7"
                myLabels(F_ROW_USER_8).Text = "User #8"
                myLabels(F_ROW_STF_1).Text = "Lam - STF #1"
                myLabels(F_ROW_STF_2).Text = "Lam - STF #2"
                myLabels(F_ROW_LTF).Text = "Lam - LTF"
                myLabels(F_ROW_DI).Text = "Digital Input"
                myLabels(F_ROW_INJECTOR_1).Text = "Injector #1"
                myLabels(F_ROW_INJECTOR_2).Text = "Injector #2"
                myLabels(F_ROW_INJECTOR_3).Text = "Injector #3"
                myLabels(F_ROW_INJECTOR_4).Text = "Injector #4"
                myLabels(F_ROW_INJECTOR_5).Text = "Injector #5"
                myLabels(F_ROW_INJECTOR_6).Text = "Injector #6"
                myLabels(F_ROW_INJECTOR_7).Text = "Injector #7"
                myLabels(F_ROW_INJECTOR_8).Text = "Injector #8"

                'format the combo box to center the string
                PlotCombo.MyFormatFlag = TextFormatFlags.HorizontalCenter

                ' The order of these items must match the Select Case in
                ' PlotCombo_SelectedIndexChanged: indexes 0 to 6 map to half-widths 5, 10, 25, 50,
                ' 100, 200 and 500 around 100.
                PlotCombo.Items.Clear()
                PlotCombo.Items.Add("Range +\- 5%")
                PlotCombo.Items.Add("Range +\- 10%")
                PlotCombo.Items.Add("Range +\- 25%")
                PlotCombo.Items.Add("Range +\- 50%")
                PlotCombo.Items.Add("Range +\- 100%")
                PlotCombo.Items.Add("Range +\- 200%")
                PlotCombo.Items.Add("Range +\- 500%")

                ' The calibrated column is a change in open time in ms; the raw column is the
                ' factor in percent.
                unitLabels(0).Text = "(ms)"
                unitLabels(1).Text = "(%)"

            Case IGNITION_ARRAY_INDEX
                myLabels(I_ROW_AIR).Text = "Air"
                myLabels(I_ROW_WATER).Text = "Coolant"
                myLabels(I_ROW_USER_1).Text = "User #1"
                myLabels(I_ROW_USER_2).Text = "User #2"
                myLabels(I_ROW_USER_3).Text = "User #3"
                myLabels(I_ROW_USER_4).Text = "User #4"
                myLabels(I_ROW_USER_5).Text = "User #5"
                myLabels(I_ROW_USER_6).Text = "User #6"
                myLabels(I_ROW_USER_7).Text = "User #7"
                myLabels(I_ROW_USER_8).Text = "User #8"
                myLabels(I_ROW_TRACTION).Text = "Trac Ctrl"
                myLabels(I_ROW_IAC).Text = "Idle"
                myLabels(I_ROW_LC).Text = "Launch Control"
                myLabels(I_ROW_DI).Text = "Digital Input"

                'format the combo box to center the string
                PlotCombo.MyFormatFlag = TextFormatFlags.HorizontalCenter

                PlotCombo.Items.Clear()
                ' These four items map to half-widths of 5, 10, 20 and 50 degrees around 0 in the
                ' range handler. Both columns use degrees here.
                PlotCombo.Items.Add("Range +\- 5" & myDegChar)
                PlotCombo.Items.Add("Range +\- 10" & myDegChar)
                PlotCombo.Items.Add("Range +\- 20" & myDegChar)
                PlotCombo.Items.Add("Range +\- 50" & myDegChar)

                unitLabels(0).Text = "(" & myDegChar & ")"
                unitLabels(1).Text = "(" & myDegChar & ")"

        End Select
    End Sub
    ''' <summary>
    ''' Entry point for the rest of the program. Refresh paints straight away, and the paint calls
    ''' LoadData again through DrawGraph, so the data is read twice per call.
    ''' </summary>
    Public Sub UpdateGraph()

        LoadData()
        Me.Refresh()
    End Sub
    ''' <summary>
    ''' Rebuilds dataEnable from engineData and refreshes the user-row names on every load. A row
    ''' this method never assigns keeps its earlier value; for ignition, I_ROW_ACCEL keeps the zero
    ''' from ReDim, so that row is never plotted.
    ''' </summary>
    Private Sub setupEnables()

        Dim i As Integer
        Select Case arrayIndex
            Case FUEL_ARRAY_INDEX
                graphData.dataEnable(F_ROW_ACCEL) = engineData.fuelCompAccelEnable
                graphData.dataEnable(F_ROW_STARTING) = engineData.fuelCompStartingEnable
                graphData.dataEnable(F_ROW_AIR) = engineData.fuelCompAirEnable
                graphData.dataEnable(F_ROW_WATER) = engineData.fuelCompWaterEnable
                graphData.dataEnable(F_ROW_BARO) = engineData.fuelCompBaroEnable
                graphData.dataEnable(F_ROW_MAP) = engineData.fuelCompMapEnable

                ' A user channel shows in the fuel view when it is enabled and its type is not
                ' USER_TYPE_MODIFY_IGNITION. The ignition view applies the opposite test with
                ' USER_TYPE_MODIFY_FUEL, so a user of any other type can appear in both windows.
                graphData.dataEnable(F_ROW_USER_1) = engineData.user(0).enable
                If engineData.user(0).type = USER_TYPE_MODIFY_IGNITION Then
                    graphData.dataEnable(F_ROW_USER_1) = 0
                End If
                graphData.dataEnable(F_ROW_USER_2) = engineData.user(1).enable
                If engineData.user(1).type = USER_TYPE_MODIFY_IGNITION Then
                    graphData.dataEnable(F_ROW_USER_2) = 0
                End If
                graphData.dataEnable(F_ROW_USER_3) = engineData.user(2).enable
                If engineData.user(2).type = USER_TYPE_MODIFY_IGNITION Then
                    graphData.dataEnable(F_ROW_USER_3) = 0
                End If
                graphData.dataEnable(F_ROW_USER_4) = engineData.user(3).enable
                If engineData.user(3).type = USER_TYPE_MODIFY_IGNITION Then
                    graphData.dataEnable(F_ROW_USER_4) = 0
                End If
                graphData.dataEnable(F_ROW_USER_5) = engineData.user(4).enable
                If engineData.user(4).type = USER_TYPE_MODIFY_IGNITION Then
                    graphData.dataEnable(F_ROW_USER_5) = 0
                End If
                graphData.dataEnable(F_ROW_USER_6) = engineData.user(5).enable
                If engineData.user(5).type = USER_TYPE_MODIFY_IGNITION Then
                    graphData.dataEnable(F_ROW_USER_6) = 0
                End If
                graphData.dataEnable(F_ROW_USER_7) = engineData.user(6).enable
                If engineData.user(6).type = USER_TYPE_MODIFY_IGNITION Then
                    graphData.dataEnable(F_ROW_USER_7) = 0
                End If
                graphData.dataEnable(F_ROW_USER_8) = engineData.user(7).enable
                If engineData.user(7).type = USER_TYPE_MODIFY_IGNITION Then
                    graphData.dataEnable(F_ROW_USER_8) = 0
                End If

                ' A short-term lambda row needs lambdaEnable and an assigned sensor channel; a
                ' channel of 0 zeroes the row whatever lambdaEnable holds. The long-term row needs
                ' only lambdaEnable.
                graphData.dataEnable(F_ROW_STF_1) = engineData.lambdaEnable And (engineData.lambda1SensorChannel > 0) 'make sure the sensor is assigned as well
                graphData.dataEnable(F_ROW_STF_2) = engineData.lambdaEnable And (engineData.lambda2SensorChannel > 0) 'make sure the sensor is assigned as well
                graphData.dataEnable(F_ROW_LTF) = engineData.lambdaEnable

                graphData.dataEnable(F_ROW_DI) = engineData.digitalInputFuelCompEnable


                myLabels(F_ROW_USER_1).Text = "U1: " & Trim(engineData.user(0).nameString)
                myLabels(F_ROW_USER_2).Text = "U2: " & Trim(engineData.user(1).nameString)
                myLabels(F_ROW_USER_3).Text = "U3: " & Trim(engineData.user(2).nameString)
                myLabels(F_ROW_USER_4).Text = "U4: " & Trim(engineData.user(3).nameString)
                myLabels(F_ROW_USER_5).Text = "U5: " & Trim(engineData.user(4).nameString)
                myLabels(F_ROW_USER_6).Text = "U6: " & Trim(engineData.user(5).nameString)
                myLabels(F_ROW_USER_7).Text = "U7: " & Trim(engineData.user(6).nameString)
                myLabels(F_ROW_USER_8).Text = "U8: " & Trim(engineData.user(7).nameString)

                ' With cylinder fuel compensation off, all eight injector rows are hidden.
                ' Otherwise the rows below numberOfCoilsAndInjectors are shown; for example, a
                ' count of 4 shows injectors 1 to 4 and hides 5 to 8.
                ' computeNumberOfCoilsAndInjectors is called before the count is read.
                If engineData.cylinderCompFuelEnable = 0 Then
                    For i = 0 To 7
                        graphData.dataEnable(F_ROW_INJECTOR_1 + i) = 0
                    Next
                Else
                    computeNumberOfCoilsAndInjectors()
                    For i = 0 To 7
                        If numberOfCoilsAndInjectors > i Then
                            graphData.dataEnable(F_ROW_INJECTOR_1 + i) = 1
                        Else
                            graphData.dataEnable(F_ROW_INJECTOR_1 + i) = 0
                        End If
                    Next
                End If


            Case IGNITION_ARRAY_INDEX
                graphData.dataEnable(I_ROW_AIR) = engineData.ignitionCompAirEnable
                graphData.dataEnable(I_ROW_WATER) = engineData.ignitionCompWaterEnable

                graphData.dataEnable(I_ROW_USER_1) = engineData.user(0).enable
                If engineData.user(0).type = USER_TYPE_MODIFY_FUEL Then
                    graphData.dataEnable(I_ROW_USER_1) = 0
                End If
                graphData.dataEnable(I_ROW_USER_2) = engineData.user(1).enable
                If engineData.user(1).type = USER_TYPE_MODIFY_FUEL Then
                    graphData.dataEnable(I_ROW_USER_2) = 0
                End If
                graphData.dataEnable(I_ROW_USER_3) = engineData.user(2).enable
                If engineData.user(2).type = USER_TYPE_MODIFY_FUEL Then
                    graphData.dataEnable(I_ROW_USER_3) = 0
                End If
                graphData.dataEnable(I_ROW_USER_4) = engineData.user(3).enable
                If engineData.user(3).type = USER_TYPE_MODIFY_FUEL Then
                    graphData.dataEnable(I_ROW_USER_4) = 0
                End If
                graphData.dataEnable(I_ROW_USER_5) = engineData.user(4).enable
                If engineData.user(4).type = USER_TYPE_MODIFY_FUEL Then
                    graphData.dataEnable(I_ROW_USER_5) = 0
                End If
                graphData.dataEnable(I_ROW_USER_6) = engineData.user(5).enable
                If engineData.user(5).type = USER_TYPE_MODIFY_FUEL Then
                    graphData.dataEnable(I_ROW_USER_6) = 0
                End If
                graphData.dataEnable(I_ROW_USER_7) = engineData.user(6).enable
                If engineData.user(6).type = USER_TYPE_MODIFY_FUEL Then
                    graphData.dataEnable(I_ROW_USER_7) = 0
                End If
                graphData.dataEnable(I_ROW_USER_8) = engineData.user(7).enable
                If engineData.user(7).type = USER_TYPE_MODIFY_FUEL Then
                    graphData.dataEnable(I_ROW_USER_8) = 0
                End If

                graphData.dataEnable(I_ROW_TRACTION) = engineData.tcEnable
                ' The idle row uses an And of its two flags, so it shows only when that result is
                ' nonzero.
                graphData.dataEnable(I_ROW_IAC) = engineData.iacIgnCompEnable And engineData.iacEnable
                graphData.dataEnable(I_ROW_LC) = engineData.lcEnable
                graphData.dataEnable(I_ROW_DI) = engineData.digitalInputIgnCompEnable

                Dim i1 As Integer
                ' A coil row is shown when it is within the coil count and
                ' cylinderCompIgnitionEnable is above 0. A distributor ignition type keeps only
                ' Coil #1. For example, 6 coils with any other ignition type shows coils 1 to 6,
                ' and a distributor shows coil 1 alone.
                computeNumberOfCoilsAndInjectors()
                For i1 = 0 To 7
                    If numberOfCoilsAndInjectors > i1 Then
                        If engineData.cylinderCompIgnitionEnable > 0 Then
                            If engineData.ignitionType = IGNITION_SYSTEM_TYPE_DISTRIBUTOR Then
                                If i1 = 0 Then
                                    graphData.dataEnable(I_ROW_COIL_1 + i1) = 1
                                Else
                                    graphData.dataEnable(I_ROW_COIL_1 + i1) = 0
                                End If
                            Else
                                graphData.dataEnable(I_ROW_COIL_1 + i1) = 1
                            End If
                        Else
                            graphData.dataEnable(I_ROW_COIL_1 + i1) = 0
                        End If
                    Else
                        graphData.dataEnable(I_ROW_COIL_1 + i1) = 0
                    End If


                Next

                myLabels(I_ROW_USER_1).Text = "U1: " & Trim(engineData.user(0).nameString)
                myLabels(I_ROW_USER_2).Text = "U2: " & Trim(engineData.user(1).nameString)
                myLabels(I_ROW_USER_3).Text = "U3: " & Trim(engineData.user(2).nameString)
                myLabels(I_ROW_USER_4).Text = "U4: " & Trim(engineData.user(3).nameString)
                myLabels(I_ROW_USER_5).Text = "U5: " & Trim(engineData.user(4).nameString)
                myLabels(I_ROW_USER_6).Text = "U6: " & Trim(engineData.user(5).nameString)
                myLabels(I_ROW_USER_7).Text = "U7: " & Trim(engineData.user(6).nameString)
                myLabels(I_ROW_USER_8).Text = "U8: " & Trim(engineData.user(7).nameString)

                ' Coil names are set here because SetupFrame leaves the ignition coil labels
                ' blank.
                myLabels(I_ROW_COIL_1).Text = "Coil #1"
                myLabels(I_ROW_COIL_2).Text = "Coil #2"
                myLabels(I_ROW_COIL_3).Text = "Coil #3"
                myLabels(I_ROW_COIL_4).Text = "Coil #4"
                myLabels(I_ROW_COIL_5).Text = "Coil #5"
                myLabels(I_ROW_COIL_6).Text = "Coil #6"
                myLabels(I_ROW_COIL_7).Text = "Coil #7"
                myLabels(I_ROW_COIL_8).Text = "Coil #8"


        End Select

    End Sub
    ''' <summary>
    ''' Works only after setup. The steps run in order: fill dataX from compFactors (or with demo
    ''' values), rebuild the enables, count the enabled rows, spread those rows down the frame and
    ''' place their labels, then compute dataCal and the base labels. DrawGraph calls this on each
    ''' paint, so the display follows the latest compFactors.
    ''' </summary>
    Private Sub LoadData()
        'set the X values only if the enable = 1
        'set the Y values only if the enable = 1

        If setupFlag = False Then

            Dim i As Integer


            ' Each ECU figure is divided by 10. For example, a fuel figure of 1050 becomes 105.0
            ' on the percent scale, and an ignition figure of -25 becomes -2.5 degrees.
            If ecuOnline Then
                Select Case arrayIndex
                    Case FUEL_ARRAY_INDEX
                        graphData.dataX(F_ROW_ACCEL) = compFactors.accelFuelComp / 10  '10 scale factor
                        graphData.dataX(F_ROW_STARTING) = compFactors.startingFuelComp / 10  '10 scale factor
                        graphData.dataX(F_ROW_AIR) = compFactors.airTempFuelComp / 10  '10 scale factor
                        graphData.dataX(F_ROW_WATER) = compFactors.waterTempFuelComp / 10 '10 scale factor
                        graphData.dataX(F_ROW_BARO) = compFactors.barometerFuelComp / 10 '10 scale factor
                        graphData.dataX(F_ROW_MAP) = compFactors.mapFuelComp / 10 '10 scale factor

                        graphData.dataX(F_ROW_USER_1) = compFactors.userFuelComp(0) / 10  '10 scale factor
                        graphData.dataX(F_ROW_USER_2) = compFactors.userFuelComp(1) / 10  '10 scale factor
                        graphData.dataX(F_ROW_USER_3) = compFactors.userFuelComp(2) / 10  '10 scale factor
                        graphData.dataX(F_ROW_USER_4) = compFactors.userFuelComp(3) / 10  '10 scale factor
                        graphData.dataX(F_ROW_USER_5) = compFactors.userFuelComp(4) / 10  '10 scale factor
                        graphData.dataX(F_ROW_USER_6) = compFactors.userFuelComp(5) / 10  '10 scale factor
                        graphData.dataX(F_ROW_USER_7) = compFactors.userFuelComp(6) / 10  '10 scale factor
                        graphData.dataX(F_ROW_USER_8) = compFactors.userFuelComp(7) / 10  '10 scale factor

                        graphData.dataX(F_ROW_STF_1) = compFactors.lambda1Stf / 10  '10 scale factor
                        graphData.dataX(F_ROW_STF_2) = compFactors.lambda2Stf / 10  '10 scale factor
                        graphData.dataX(F_ROW_LTF) = compFactors.lambdaLtf / 10  '10 scale factor
                        graphData.dataX(F_ROW_DI) = compFactors.digitalInputFuelComp / 10  '10 scale factor

                        graphData.dataX(F_ROW_INJECTOR_1) = compFactors.cylinderCompFuel(0) / 10  '10 scale factor
                        graphData.dataX(F_ROW_INJECTOR_2) = compFactors.cylinderCompFuel(1) / 10  '10 scale factor
                        graphData.dataX(F_ROW_INJECTOR_3) = compFactors.cylinderCompFuel(2) / 10  '10 scale factor
                        graphData.dataX(F_ROW_INJECTOR_4) = compFactors.cylinderCompFuel(3) / 10  '10 scale factor
                        graphData.dataX(F_ROW_INJECTOR_5) = compFactors.cylinderCompFuel(4) / 10  '10 scale factor
                        graphData.dataX(F_ROW_INJECTOR_6) = compFactors.cylinderCompFuel(5) / 10  '10 scale factor
                        graphData.dataX(F_ROW_INJECTOR_7) = compFactors.cylinderCompFuel(6) / 10  '10 scale factor
                        graphData.dataX(F_ROW_INJECTOR_8) = compFactors.cylinderCompFuel(7) / 10  '10 scale factor

                    Case IGNITION_ARRAY_INDEX
                        graphData.dataX(I_ROW_AIR) = compFactors.airTempIgnitionComp / 10     '10 scale factor
                        graphData.dataX(I_ROW_WATER) = compFactors.waterTempIgnitionComp / 10 '10 scale factor

                        graphData.dataX(I_ROW_USER_1) = compFactors.userIgnitionComp(0) / 10  '10 scale factor
                        graphData.dataX(I_ROW_USER_2) = compFactors.userIgnitionComp(1) / 10  '10 scale factor
                        graphData.dataX(I_ROW_USER_3) = compFactors.userIgnitionComp(2) / 10  '10 scale factor
                        graphData.dataX(I_ROW_USER_4) = compFactors.userIgnitionComp(3) / 10  '10 scale factor
                        graphData.dataX(I_ROW_USER_5) = compFactors.userIgnitionComp(4) / 10  '10 scale factor
                        graphData.dataX(I_ROW_USER_6) = compFactors.userIgnitionComp(5) / 10  '10 scale factor
                        graphData.dataX(I_ROW_USER_7) = compFactors.userIgnitionComp(6) / 10  '10 scale factor
                        graphData.dataX(I_ROW_USER_8) = compFactors.userIgnitionComp(7) / 10  '10 scale factor

                        graphData.dataX(I_ROW_TRACTION) = compFactors.tcIgnitionComp / 10  '10 scale factor
                        graphData.dataX(I_ROW_IAC) = compFactors.iacIgnitionComp / 10     '10 scale factor
                        graphData.dataX(I_ROW_LC) = compFactors.lcIgnitionComp / 10
                        graphData.dataX(I_ROW_DI) = compFactors.digitalInputIgnComp / 10 '10 scale factor

                        graphData.dataX(I_ROW_COIL_1) = compFactors.cylinderCompIgnition(0) / 10  '10 scale factor
                        graphData.dataX(I_ROW_COIL_2) = compFactors.cylinderCompIgnition(1) / 10  '10 scale factor
                        graphData.dataX(I_ROW_COIL_3) = compFactors.cylinderCompIgnition(2) / 10  '10 scale factor
                        graphData.dataX(I_ROW_COIL_4) = compFactors.cylinderCompIgnition(3) / 10  '10 scale factor
                        graphData.dataX(I_ROW_COIL_5) = compFactors.cylinderCompIgnition(4) / 10  '10 scale factor
                        graphData.dataX(I_ROW_COIL_6) = compFactors.cylinderCompIgnition(5) / 10  '10 scale factor
                        graphData.dataX(I_ROW_COIL_7) = compFactors.cylinderCompIgnition(6) / 10  '10 scale factor
                        graphData.dataX(I_ROW_COIL_8) = compFactors.cylinderCompIgnition(7) / 10  '10 scale factor

                End Select

            Else
                'test menu with demo data
                'set the X values to 100 for fuel and 0 for ignition
                Select Case arrayIndex
                    ' Offline, every row gets the neutral value (100 for fuel, 0 for ignition).
                    ' That value is the centre of every range, so each enabled bar ends on the
                    ' centre line.
                    Case FUEL_ARRAY_INDEX
                        For i = 0 To UBound(graphData.dataX)
                            graphData.dataX(i) = 100
                        Next i

                    Case IGNITION_ARRAY_INDEX
                        For i = 0 To UBound(graphData.dataX)
                            graphData.dataX(i) = 0
                        Next
                End Select

            End If
            ' Must run before the count below, because the count and the row placement read
            ' dataEnable.
            setupEnables()

            'set up the Y values based on the enables
            Dim enableCount As Integer = 0
            For i = 0 To UBound(graphData.dataEnable)
                If graphData.dataEnable(i) > 0 Then
                    enableCount = enableCount + 1
                End If
            Next

            Dim rowCount As Single
            rowCount = enableCount
            enableCount = 0

            Dim lineLeft, cylDataLeft As Single
            lineLeft = graphData.windowLeft + 2
            Dim lineRight2 As Single
            lineRight2 = graphData.windowLeft + 80

            cylDataLeft = graphData.windowWidth + 15 'left edge of labels

            ' Enabled rows are spaced evenly over the frame height whatever their index. For
            ' example, windowTop 50, height 400 and 3 enabled rows give y values of 155, 255 and
            ' 355. The labels go 5 px above the bar's y so that the text lines up with the bar.
            For i = 0 To UBound(graphData.dataEnable)
                If graphData.dataEnable(i) > 0 Then
                    graphData.dataY(i) = graphData.windowTop + 5 + (graphData.windowHeight * (enableCount + 1)) / (rowCount + 1)
                    enableCount = enableCount + 1
                    myLabels(i).Location = New Point(lineLeft, graphData.dataY(i) - 5)
                    myLabels(i).Visible = True
                    myLabels1(i).Location = New Point(lineRight2, graphData.dataY(i) - 5)
                    myLabels1(i).Visible = True
                    mylabels2(i).Location = New Point(cylDataLeft, graphData.dataY(i) - 5)
                    mylabels2(i).Visible = True

                Else
                    graphData.dataY(i) = 0
                    ' Row 0 stays shown when it carries the "No Factors Defined" message below;
                    ' hiding and showing it again on every paint made the window paint without end.
                    myLabels(i).Visible = (i = 0 And rowCount < 1)
                    myLabels1(i).Visible = False
                    mylabels2(i).Visible = False

                End If


            Next

            ' With no rows enabled, the row-0 label shows the message near the top of the frame.
            ' Otherwise its text is restored: "Accel" for fuel, or "Air" for ignition, whose row 0
            ' is never enabled, so that label stays hidden.
            If rowCount < 1 Then
                With myLabels(0)
                    .Text = "No Factors Defined"
                    .Location = New Point(graphData.windowLeft + 2, graphData.windowTop + 20)
                    .Visible = True
                End With
            Else
                Select Case arrayIndex
                    Case FUEL_ARRAY_INDEX
                        myLabels(0).Text = "Accel"
                    Case IGNITION_ARRAY_INDEX
                        myLabels(0).Text = "Air"
                End Select

            End If

            'now calibrate the X
            Dim degBase As Single
            Select Case arrayIndex
                Case FUEL_ARRAY_INDEX
                    For i = 0 To UBound(graphData.dataCal)
                        ' Fuel dataCal is the fractional deviation from 100 multiplied by the base
                        ' open time (fuelOpenTimeLookup / 100). Example: dataX 110 with a lookup
                        ' of 500 gives 0.10 × 5.00 = 0.50 ms; dataX 100 gives 0.
                        graphData.dataCal(i) = ((graphData.dataX(i) - 100) / 100.0) * (compFactors.fuelOpenTimeLookup / 100)
                    Next
                    baseLabel(0).Text = "Actual Fuel " & Format(realTimeData.fuel.cal, "F2")
                    ' When bit 0 of systemStatus2 is set, "(Every Other Rev)" is appended to the
                    ' actual-fuel text.
                    If (realTimeData.systemStatus2 And 1) Then
                        baseLabel(0).Text = baseLabel(0).Text & "  (Every Other Rev)"
                    End If
                    baseLabel(1).Text = "Base Fuel " & Format(compFactors.fuelOpenTimeLookup / 100, "F2")
                    ' The battery compensation is shown (its figure divided by 100) only when
                    ' fuelCompBatteryEnable is above 0; otherwise the label is emptied so it shows
                    ' no stale text.
                    If engineData.fuelCompBatteryEnable > 0 Then
                        baseLabel(2).Text = "Battery Comp " & Format(compFactors.batteryVoltFuelComp / 100, "F2")
                    Else
                        baseLabel(2).Text = ""
                    End If
                Case IGNITION_ARRAY_INDEX
                    ' The base ignition is the lookup divided by 100 and passed through
                    ' EcuUnitsToIgnitionAngle. Ignition dataCal is dataX unchanged, so both
                    ' columns show the same degrees to one decimal.
                    degBase = EcuUnitsToIgnitionAngle(compFactors.ignitionAngleLookup / 100)   'move the decimal point
                    For i = 0 To UBound(graphData.dataCal)
                        graphData.dataCal(i) = graphData.dataX(i)
                    Next
                    baseLabel(0).Text = "Actual Ignition " & Format(realTimeData.ignition.cal, "F1")
                    baseLabel(1).Text = "Base Ignition " & Format(degBase, "F1")
                    ' The starting ignition angle is divided by 10 and shown only when
                    ' ignitionCompStartingEnable is above 0.
                    If engineData.ignitionCompStartingEnable > 0 Then
                        baseLabel(2).Text = "Starting Ignition " & Format(engineData.startingIgnitionAngle / 10, "F1")
                    Else
                        baseLabel(2).Text = ""
                    End If
            End Select

        End If 'setup flag

    End Sub

    ''' <summary>
    ''' Maps the combo index to a half-width and sets xMin and xMax for DrawGraph, the range label
    ''' texts and the saved index in frmGlobal. Fuel is centred on 100 (±25 gives 75, 100 and 125);
    ''' ignition is centred on 0. The Refresh at the end runs even while setupFlag is True.
    ''' </summary>
    Private Sub PlotCombo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PlotCombo.SelectedIndexChanged


        If setupFlag = False Then
            Dim range As Integer
            Select Case arrayIndex
                Case FUEL_ARRAY_INDEX
                    Select Case PlotCombo.SelectedIndex
                        Case 0
                            range = 5
                        Case 1
                            range = 10
                        Case 2
                            range = 25
                        Case 3
                            range = 50
                        Case 4
                            range = 100
                        Case 5
                            range = 200
                        Case 6
                            range = 500
                        ' Any other fuel index, including -1 when nothing is selected, is treated
                        ' as ±5%.
                        Case Else
                            range = 5
                    End Select

                    rangeMax = range
                    rangeMin = -range
                    rangeLabels(0).Text = (100 - range).ToString("F0")
                    rangeLabels(1).Text = (100 - range).ToString("F0")
                    rangeLabels(2).Text = (100).ToString("F0")
                    rangeLabels(3).Text = (100).ToString("F0")
                    rangeLabels(4).Text = (100 + range).ToString("F0")
                    rangeLabels(5).Text = (100 + range).ToString("F0")

                    graphData.xMin = 100 - range
                    graphData.xMax = 100 + range
                    frmGlobal.frmFuelFactorsIndex = PlotCombo.SelectedIndex

                Case IGNITION_ARRAY_INDEX
                    ' An index outside 0 to 3 leaves range at its default of 0, so xMin equals
                    ' xMax; DrawGraph then draws zero-length bars.
                    Select Case PlotCombo.SelectedIndex
                        Case 0
                            range = 5
                        Case 1
                            range = 10
                        Case 2
                            range = 20
                        Case 3
                            range = 50
                    End Select

                    rangeMax = range
                    rangeMin = -range
                    rangeLabels(0).Text = (-range).ToString("F0")
                    rangeLabels(1).Text = (-range).ToString("F0")
                    rangeLabels(2).Text = (0).ToString("F0")
                    rangeLabels(3).Text = (0).ToString("F0")
                    rangeLabels(4).Text = (range).ToString("F0")
                    rangeLabels(5).Text = (range).ToString("F0")

                    graphData.xMin = -range
                    graphData.xMax = range
                    frmGlobal.frmIgnitionFactorsIndex = PlotCombo.SelectedIndex

            End Select

        End If 'setup flag
        Me.Refresh()

    End Sub

    ''' <summary>
    ''' Calls LoadData first so that the enables, dataY and dataX are current. It then draws the
    ''' frame, the three red grid lines, the bars and the ticks. The column texts at the end are
    ''' written whatever the state of setupFlag.
    ''' </summary>
    Private Sub DrawGraph(ByVal e As System.Drawing.Graphics)

        'draws from the border to the border
        '10 vertical lines for the tick marks in the grid

        Dim i As Integer
        Dim tempY As Single
        Dim lineLeft, lineRight As Single

        If setupFlag = False Then

            LoadData()

            e.DrawRectangle(PenBlack, graphData.windowLeft, graphData.windowTop, graphData.windowWidth, graphData.windowHeight)

            'red lines for the main grid
            e.DrawLine(PenRed, graphData.GridMin, graphData.windowTop, graphData.GridMin, graphData.windowTop + graphData.windowHeight)  'left vertical line
            e.DrawLine(PenRed, graphData.GridMax, graphData.windowTop, graphData.GridMax, graphData.windowTop + graphData.windowHeight) 'right vertical line
            e.DrawLine(PenRed, graphData.GridCenter, graphData.windowTop, graphData.GridCenter, graphData.windowTop + graphData.windowHeight)

            For i = 0 To UBound(graphData.dataX)

                If graphData.dataEnable(i) > 0 Then

                    lineLeft = graphData.GridMin

                    ' Maps a value linearly from xMin..xMax to GridMin..GridMax. Example: grid 130
                    ' to 570 with fuel ±10 (90 to 110) and dataX 105 gives 130 + 440 / 20 × 15 =
                    ' 460. Values are not clamped, so dataX 120 reaches 790, past GridMax. Equal
                    ' bounds fall back to GridMin, which avoids a zero divisor.
                    If graphData.xMax <> graphData.xMin Then
                        lineRight = graphData.GridMin + (graphData.GridMax - graphData.GridMin) / (graphData.xMax - graphData.xMin) * (graphData.dataX(i) - graphData.xMin)
                    Else
                        lineRight = graphData.GridMin
                    End If

                    tempY = graphData.dataY(i)
                    ' Per-cylinder rows (from the first injector or coil row on) use Pen1; all
                    ' other rows use PenGreen.
                    If arrayIndex = FUEL_ARRAY_INDEX Then
                        If i >= F_ROW_INJECTOR_1 Then
                            e.DrawLine(Pen1, lineLeft, tempY, lineRight, tempY)
                        Else
                            e.DrawLine(PenGreen, lineLeft, tempY, lineRight, tempY)
                        End If
                    Else
                        If i >= I_ROW_COIL_1 Then
                            e.DrawLine(Pen1, lineLeft, tempY, lineRight, tempY)
                        Else
                            e.DrawLine(PenGreen, lineLeft, tempY, lineRight, tempY)
                        End If
                    End If

                End If '' enable
            Next i  'row loop

            Dim spacer As Single
            ' Ten equal intervals give eleven lines, both grid edges included; for example 440 /
            ' 10 = 44 px apart. They are drawn after the bars, so they lie on top of them.
            spacer = (graphData.GridMax - graphData.GridMin) / 10
            For i = 0 To 10
                e.DrawLine(PenBlack, graphData.GridMin + (spacer * i), graphData.windowTop, graphData.GridMin + (spacer * i), graphData.windowTop + graphData.windowHeight)

            Next


            ''======== done drawing enabled items

        End If 'setup flag

        ' cylCount is the first per-cylinder row. Rows below it show dataCal with formatStr,
        ' per-cylinder rows get a blank middle column, and the right column always shows dataX to
        ' one decimal.
        Dim cylCount As Byte
        If arrayIndex = FUEL_ARRAY_INDEX Then
            cylCount = F_ROW_INJECTOR_1
        Else
            cylCount = I_ROW_COIL_1
        End If

        For i = 0 To UBound(graphData.dataCal)
            If i < cylCount Then
                myLabels1(i).Text = graphData.dataCal(i).ToString(formatStr)
            Else
                myLabels1(i).Text = ""
            End If
            mylabels2(i).Text = graphData.dataX(i).ToString("F1")
        Next


    End Sub 'end drawGraph

    ''' <summary>
    ''' Refresh invalidates the form and repaints it at once, which goes through OnPaint and so
    ''' reloads the data.
    ''' </summary>
    Private Sub reDrawGraph()

        Me.Refresh()

    End Sub

    ''' <summary>
    ''' Draws the graph onto the form surface before the base OnPaint raises the Paint event for
    ''' other handlers.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)

        DrawGraph(e.Graphics) 'draw into the main form
        MyBase.OnPaint(e)

    End Sub

End Class
