''' <summary>
''' Shows a window with four stacked strip charts that plot live engine channels over a selectable
''' time span, with two draggable cursors that read values and the time between them. Timer1 drives
''' the data path: each tick, LoadGraphicsData writes the selected channels into the graphData
''' sample buffer, and Refresh triggers DrawGraph. DrawGraph rescales the raw samples to pixels in
''' ScalePlot, draws the grid, traces and cursors, then updateCursors fills in the cursor readouts.
''' Layout lives in graphData's windowLeft/Top/Width/Height arrays, which MoveGrid computes and the
''' painting code reads. setupFinishedFlag keeps event handlers idle until the constructor has built
''' every control.
''' </summary>
Public Class frmRealTimePlot
    Const NUM_PLOTS As Integer = 4
    Dim cursorAColor As Color = Color.Red
    ''' <summary>
    ''' Pens are built from the colour fields above them as the form is created, so changing a
    ''' colour field later does not change its pen.
    ''' </summary>
    Dim cursorAPen As Pen = New Pen(cursorAColor, 1)
    Dim cursorBColor As Color = Color.Blue
    Dim cursorBPen As Pen = New Pen(cursorBColor, 1)
    ''' <summary>
    ''' Takes the form's BackColor as it stands when the field initialisers run, before the
    ''' constructor body sets anything.
    ''' </summary>
    Dim gridBackgroundColor As Color = BackColor
    Dim gridColor As Color = Color.Black
    Dim plotBackgroundColor As Color = Color.Black
    Dim plotLineColor As Color = Color.LimeGreen
    Dim plotLinePen As Pen = New Pen(plotLineColor, 1)
    Dim plotGridColor As Color = Color.Green
    Dim plotGridPen As Pen = New Pen(plotGridColor, 0.1)
    Dim plotGridPen1 As Pen = New Pen(Color.LightGreen, 0.1)
    ''' <summary>
    ''' Key into the shared saveWindow array and the value placed in windowWithFocus; the
    ''' constructor sets it to 26.
    ''' </summary>
    Dim windowNumber As Integer
    Dim startButton As Button
    ''' <summary>
    ''' Tracks whether Timer1 is sampling; startButtonClick toggles it.
    ''' </summary>
    Dim startFlag As Boolean
    ''' <summary>
    ''' Kept False while the constructor builds controls, so that handlers fired by that setup
    ''' (combo selections, the default radio button) return without touching graphData or the
    ''' layout.
    ''' </summary>
    Dim setupFinishedFlag As Boolean
    Dim graphData As realTimegraphType
    ''' <summary>
    ''' Next buffer slot to write while the buffer is still filling; it runs from 0 up to
    ''' maxDataLength.
    ''' </summary>
    Dim currentDataIndex As Integer
    ''' <summary>
    ''' True while samples are appended left to right; False once the buffer is full, after which
    ''' each new sample scrolls the buffer one slot left.
    ''' </summary>
    Dim fillingBufferFlag As Boolean
    ''' <summary>
    ''' Arrays declared with NUM_PLOTS get elements 0 to 4 in VB; the code only uses 0 to 3, one per
    ''' plot.
    ''' </summary>
    Dim timeRange(NUM_PLOTS) As RadioButton
    Dim timeRangeLabel As Label
    Dim timeLabel As Label
    Dim channelCombo(NUM_PLOTS) As MyComboBox
    Dim maxText(NUM_PLOTS) As MyTextBox
    Dim maxLabel(NUM_PLOTS) As Label
    Dim minText(NUM_PLOTS) As MyTextBox
    Dim currentValueLabel(NUM_PLOTS) As Label
    Dim minLabel(NUM_PLOTS) As Label
    Dim cursorLabel(2) As Label
    Dim cursorALabel(NUM_PLOTS) As Label
    Dim cursorBLabel(NUM_PLOTS) As Label
    ''' <summary>
    ''' Indexed by the channel combo's SelectedIndex (0 to 30), giving the .NET numeric format
    ''' string used to show values of that channel.
    ''' </summary>
    Dim channelFormat(30) As String
    Dim channelUnit(30) As String
    Dim mouseX As Integer
    Dim mouseY As Integer
    Dim mouseDownFlag As Boolean
    ''' <summary>
    ''' Pixel x where cursor A was last drawn; the mouse-down hit test and AdjustCursor read it.
    ''' </summary>
    Dim cursorAx As Single
    Dim moveCursorAFlag As Boolean
    Dim cursorBx As Single
    Dim moveCursorBFlag As Boolean
    Dim movePlotFlag As Boolean
    Dim plotX1 As Integer
    Dim plotX2 As Integer
    ''' <summary>
    ''' Sample count of the visible time span and the last buffer index in use; the plot holds
    ''' indexes 0 through maxDataLength, so 150 gives 151 points.
    ''' </summary>
    Dim maxDataLength As Integer

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        ' Set before anything else so handlers raised while controls are created below see False
        ' and return.
        setupFinishedFlag = False
        ' Double buffering stops flicker, since the form repaints on every timer tick and every
        ' mouse move while a cursor is dragged.
        DoubleBuffered = True
        SetStyle(ControlStyles.DoubleBuffer, True)
        SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        ' Add any initialization after the InitializeComponent() call.
        InitGraphicsData()
        SetupFrame()
        Me.Text = "Real Time Plot"
        windowNumber = 26
        startFlag = False
        setupFinishedFlag = True
        ' Samples at the same rate as the main form's timer.
        Timer1.Interval = frmMain.Timer1.Interval
    End Sub

    ''' <summary>
    ''' Sizes the sample buffer to indexes 0 to 2048 and the per-plot arrays to indexes 0 to 4; the
    ''' largest time span (60 × 10 = 600 samples) fits well inside.
    ''' </summary>
    Private Sub InitGraphicsData()

        ReDim graphData.xRaw(2048)
        ReDim graphData.timeCounter(2048)
        ReDim graphData.yRaw(2048, 4)
        ReDim graphData.xData(2048, 4)
        ReDim graphData.yData(2048, 4)
        ReDim graphData.yMin(4)
        ReDim graphData.yMax(4)
        ReDim graphData.windowHeight(4)
        ReDim graphData.windowLeft(4)
        ReDim graphData.windowTop(4)
        ReDim graphData.windowWidth(4)

    End Sub

    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        ' Publishes this window's number as the one with focus; frmDeactivate clears it to 0.
        windowWithFocus = windowNumber
    End Sub

    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        windowWithFocus = 0
    End Sub

    ''' <summary>
    ''' Copies each plot's channel selection and min/max text into the shared realTimePlot arrays;
    ''' SetupFrame and buildCombo read them back when the form is built.
    ''' </summary>
    Public Sub saveData()

        Dim i As Integer

        For i = 0 To 3

            realTimePlotChannel(i) = channelCombo(i).SelectedIndex
            realTimePlotMax(i) = maxText(i).Text
            realTimePlotMin(i) = minText(i).Text
        Next

    End Sub

    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' Only a user close marks the window closed; other close reasons leave the open flag as it
        ' was, so the window comes back when the saved layout is restored.
        If e.CloseReason = CloseReason.UserClosing Then
            saveWindow(windowNumber).open = False 'save the window state in case the update command was used
        End If
        saveWindow(windowNumber).windowState = Me.WindowState
        saveData()
        ' When overrideDisposeFlag is set, the close is cancelled and the form is hidden, so the
        ' same instance and its buffer survive to be shown again.
        If overrideDisposeFlag = True Then 'check for flag 
            e.Cancel = True 'override close command
            Me.Visible = False 'and hide form instead
        End If

    End Sub

    ''' <summary>
    ''' Restores saved bounds only in the Normal state, because bounds set while minimised or
    ''' maximised would be wrong, then applies the saved WindowState, shows the form and redoes the
    ''' layout and formats.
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
        MoveGrid()
        fixUnits()
    End Sub

    ''' <summary>
    ''' Saves bounds only in the Normal state, so a maximised or minimised size never overwrites the
    ''' saved normal bounds.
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
    ''' Draws the left panel's divider lines: one at the top of each plot strip, one under the last
    ''' strip, and vertical lines at x = 150 and 200 that frame the cursor A and B value columns
    ''' placed by MoveGrid.
    ''' </summary>
    Private Sub LeftPanel_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles LeftPanel.Paint

        Dim myPen As Pen
        Dim i As Integer

        myPen = New Pen(Color.Black, 1)
        For i = 0 To 3
            e.Graphics.DrawLine(myPen, 0, graphData.windowTop(i), graphData.windowLeft(i), graphData.windowTop(i))
        Next
        e.Graphics.DrawLine(myPen, 0, graphData.windowTop(3) + graphData.windowHeight(3), graphData.windowWidth(3), graphData.windowTop(3) + graphData.windowHeight(3))
        e.Graphics.DrawLine(myPen, 150, Me.ClientRectangle.Top, 150, graphData.windowTop(3) + graphData.windowHeight(3))
        e.Graphics.DrawLine(myPen, 200, Me.ClientRectangle.Top, 200, graphData.windowTop(3) + graphData.windowHeight(3))
        myPen.Dispose()

    End Sub

    Private Sub frmRealTimePlot_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        DrawGraph(e.Graphics)

    End Sub

    ''' <summary>
    ''' Runs once when a drag-resize ends rather than on every size step: saves the new bounds,
    ''' recomputes the strip layout and repaints.
    ''' </summary>
    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        SaveFormPosition()
        MoveGrid()
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Fills all four channel combos with the same 31 entries, so an entry's position (0 = Off up
    ''' to 30 = Lambda #2) is the channel number used by LoadGraphicsData, updateRealTimeData and
    ''' the channelFormat/channelUnit tables; adding or reordering entries has to be matched in all
    ''' of them.
    ''' </summary>
    Public Sub buildCombo()

        Dim ChannelNum As Integer
        Dim i As Integer
        Dim FirstNumber As Integer
        Dim maxNumber As Byte

        For ChannelNum = 0 To 3
            channelCombo(ChannelNum).Items.Clear()
            channelCombo(ChannelNum).Items.Add("Off")
            channelCombo(ChannelNum).Items.Add("RPM")
            channelCombo(ChannelNum).Items.Add("TPS")
            channelCombo(ChannelNum).Items.Add("MAP")
            ' Slot 4 always gets an entry, even when there is no fuel, so that every later channel
            ' keeps its index.
            If ignitionOnlyFlag = True Then
                channelCombo(ChannelNum).Items.Add("Not Available")
            Else
                channelCombo(ChannelNum).Items.Add("Fuel Open Time")
            End If
            channelCombo(ChannelNum).Items.Add("Ignition Angle")
            channelCombo(ChannelNum).Items.Add("Air")
            channelCombo(ChannelNum).Items.Add("Coolant")
            channelCombo(ChannelNum).Items.Add("Battery")
            channelCombo(ChannelNum).Items.Add(engineData.analogChannelName(0).nameString)
            channelCombo(ChannelNum).Items.Add(engineData.analogChannelName(1).nameString)
            channelCombo(ChannelNum).Items.Add(engineData.analogChannelName(2).nameString)
            channelCombo(ChannelNum).Items.Add(engineData.analogChannelName(3).nameString)
            channelCombo(ChannelNum).Items.Add(engineData.analogChannelName(4).nameString)
            channelCombo(ChannelNum).Items.Add(engineData.analogChannelName(5).nameString)
            channelCombo(ChannelNum).Items.Add(engineData.analogChannelName(6).nameString)
            channelCombo(ChannelNum).Items.Add(engineData.analogChannelName(7).nameString)
            channelCombo(ChannelNum).Items.Add("IAC Position")
            channelCombo(ChannelNum).Items.Add("Digital Input #1")
            channelCombo(ChannelNum).Items.Add("Digital Input #2")
            channelCombo(ChannelNum).Items.Add("Digital Input #3")
            channelCombo(ChannelNum).Items.Add("Digital Input #4")
            channelCombo(ChannelNum).Items.Add("Digital Input #5")
            channelCombo(ChannelNum).Items.Add("Digital Input #6")
            channelCombo(ChannelNum).Items.Add("Digital Input #7")
            channelCombo(ChannelNum).Items.Add(engineData.frequencyChannelName(0).nameString)
            channelCombo(ChannelNum).Items.Add(engineData.frequencyChannelName(1).nameString)
            channelCombo(ChannelNum).Items.Add(engineData.frequencyChannelName(2).nameString)
            channelCombo(ChannelNum).Items.Add(engineData.frequencyChannelName(3).nameString)
            channelCombo(ChannelNum).Items.Add("Lambda #1")
            channelCombo(ChannelNum).Items.Add("Lambda #2")
        Next

        ' Highest valid channel index, matching the last combo entry added above.
        maxNumber = 30

        'set combos to current selection 

        FirstNumber = 0

        ' Restores each plot's saved channel; a saved value outside 0 to 30 falls back to Off and
        ' is written back that way. Setting SelectedIndex raises SelectedIndexChanged, which only
        ' acts once setupFinishedFlag is True.
        For i = FirstNumber To NUM_PLOTS - 1
            If realTimePlotChannel(i) <= maxNumber And realTimePlotChannel(i) >= 0 Then
                channelCombo(i).SelectedIndex = realTimePlotChannel(i)
            Else 'default to off
                channelCombo(i).SelectedIndex = 0
                realTimePlotChannel(i) = 0
            End If
        Next
        fixUnits()

    End Sub

    ''' <summary>
    ''' Rebuilds the format and unit tables indexed by channel number. Channels 1 to 8 take their
    ''' format and unit from realTimeData after SetupUnits runs; the rest get fixed formats with no
    ''' unit: "F0" (no decimals) for IAC and digital inputs (17 to 24) and frequency inputs (25 to
    ''' 28), and "F2" (two decimals) for user analog channels (9 to 16) and both lambdas (29, 30).
    ''' </summary>
    Private Sub fixUnits()

        Dim i As Integer

        SetupUnits()
        channelFormat(0) = ""
        channelUnit(0) = ""
        channelFormat(1) = realTimeData.rpm.format
        channelUnit(1) = realTimeData.rpm.unit
        channelFormat(2) = realTimeData.tps.format
        channelUnit(2) = realTimeData.tps.unit
        channelFormat(3) = realTimeData.map.format
        channelUnit(3) = realTimeData.map.unit
        channelFormat(4) = realTimeData.fuel.format
        channelUnit(4) = realTimeData.fuel.unit
        channelFormat(5) = realTimeData.ignition.format
        channelUnit(5) = realTimeData.ignition.unit
        channelFormat(6) = realTimeData.air.format
        channelUnit(6) = realTimeData.air.unit
        channelFormat(7) = realTimeData.water.format
        channelUnit(7) = realTimeData.water.unit
        channelFormat(8) = realTimeData.battery.format
        channelUnit(8) = realTimeData.battery.unit
        channelFormat(17) = "F0"
        channelUnit(17) = ""
        For i = 18 To 24
            channelFormat(i) = "F0"
            channelUnit(i) = ""
        Next
        For i = 0 To 7
            channelFormat(9 + i) = "F2"
            channelUnit(9 + i) = ""
        Next
        For i = 25 To 28
            channelFormat(i) = "F0"
            channelUnit(i) = ""
        Next
        channelFormat(29) = "F2"
        channelUnit(29) = ""
        channelFormat(30) = "F2"
        channelUnit(30) = ""
    End Sub

    ''' <summary>
    ''' Creates every runtime control, wires their handlers, and sets the starting scale, time span
    ''' and cursor positions. It runs from the constructor while setupFinishedFlag is still False,
    ''' and MoveGrid later places the controls.
    ''' </summary>
    Private Sub SetupFrame()

        Dim i As Integer

        'make start Button
        startButton = New Button
        startButton.Text = "Start"
        startButton.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        LeftPanel.Controls.Add(startButton)
        AddHandler startButton.Click, AddressOf Me.startButtonClick

        'make time label
        timeLabel = New Label
        timeLabel.Text = "Interval A->B:"
        Me.Controls.Add(timeLabel)
        timeLabel.ForeColor = Color.White
        timeLabel.BackColor = Me.plotBackgroundColor
        timeLabel.AutoSize = True
        timeLabel.Font = New Font("Arial", fontSize8, FontStyle.Regular)

        'make time range label
        timeRangeLabel = New Label
        timeRangeLabel.Text = "Time Range:"
        Me.Controls.Add(timeRangeLabel)
        timeRangeLabel.ForeColor = Color.White
        timeRangeLabel.BackColor = Me.plotBackgroundColor
        timeRangeLabel.AutoSize = True
        timeRangeLabel.Font = New Font("Arial", fontSize8, FontStyle.Regular)


        For i = 0 To 3
            timeRange(i) = New RadioButton()
            Me.Controls.Add(timeRange(i))
            timeRange(i).ForeColor = Color.White
            timeRange(i).BackColor = Me.plotBackgroundColor
            timeRange(i).AutoSize = True
            timeRange(i).Font = New Font("Arial", fontSize8, FontStyle.Regular)
            AddHandler timeRange(i).CheckedChanged, AddressOf Me.timeRangeChanged
        Next

        ' Each radio button's Tag is its time span; timeRangeChanged multiplies it by 10 to get
        ' the buffer length.
        timeRange(0).Tag = 5
        timeRange(1).Tag = 15
        timeRange(2).Tag = 30
        timeRange(3).Tag = 60

        For i = 0 To 3
            timeRange(i).Text = CStr(timeRange(i).Tag)
        Next
        ' Selecting the button here raises CheckedChanged while setupFinishedFlag is False, so the
        ' handler does nothing; maxDataLength is set to the matching 150 by hand further down.
        timeRange(1).Select() 'default to 15

        'set the plot grid dash style
        plotGridPen.DashStyle = Drawing2D.DashStyle.Dash
        plotGridPen1.DashStyle = Drawing2D.DashStyle.Dash


        'make the combos
        For i = 0 To 3 'note new combo count is 4

            channelCombo(i) = New MyComboBox()
            LeftPanel.Controls.Add(channelCombo(i))
            channelCombo(i).Font = New Font("Arial", fontSize8, FontStyle.Regular)
            channelCombo(i).Width = 130
            ' The Tag holds the plot number, so the shared SelectedIndexChanged handler knows
            ' which plot changed.
            channelCombo(i).Tag = i
            channelCombo(i).MyFormatFlag = TextFormatFlags.HorizontalCenter
            channelCombo(i).Font = New Font("Arial", fontSize8, FontStyle.Bold)
            channelCombo(i).Tag = i
            AddHandler channelCombo(i).SelectedIndexChanged, AddressOf Me.channelSelectedIndexChanged

        Next
        ' Called only after all four combos exist, because it fills and selects every one of them.
        buildCombo()
        LeftPanel.BackColor = Me.BackColor

        'make the value labels for max and min
        For i = 0 To 3
            currentValueLabel(i) = New Label
            LeftPanel.Controls.Add(currentValueLabel(i))
            currentValueLabel(i).AutoSize = True
            currentValueLabel(i).TextAlign = ContentAlignment.MiddleRight

            maxLabel(i) = New Label
            LeftPanel.Controls.Add(maxLabel(i))
            maxLabel(i).Text = "Max"
            maxLabel(i).AutoSize = True
            maxLabel(i).ForeColor = Color.Black
            maxLabel(i).Font = New Font("Arial", fontSize8, FontStyle.Bold)

            minLabel(i) = New Label
            LeftPanel.Controls.Add(minLabel(i))
            minLabel(i).Text = "Min"
            minLabel(i).AutoSize = True
            minLabel(i).ForeColor = Color.Black
            minLabel(i).Font = New Font("Arial", fontSize8, FontStyle.Bold)

            maxText(i) = New MyTextBox()
            LeftPanel.Controls.Add(maxText(i))
            maxText(i).Width = 50
            ' The Tag holds the plot number for the shared LostFocus handlers, as it does for the
            ' combos.
            maxText(i).Tag = i
            maxText(i).Enabled = True
            AddHandler maxText(i).LostFocus, AddressOf Me.maxTextLostFocus
            maxText(i).myMaxValue = 100000
            maxText(i).myMinValue = -100000
            maxText(i).TextAlign = HorizontalAlignment.Center

            minText(i) = New MyTextBox()
            LeftPanel.Controls.Add(minText(i))
            minText(i).Width = 50
            minText(i).Tag = i
            minText(i).Enabled = True
            AddHandler minText(i).LostFocus, AddressOf Me.minTextLostFocus
            minText(i).myMaxValue = 100000
            minText(i).myMinValue = -100000
            minText(i).TextAlign = HorizontalAlignment.Center

        Next

        For i = 0 To 1
            cursorLabel(i) = New Label
            LeftPanel.Controls.Add(cursorLabel(i))
            cursorLabel(i).TextAlign = ContentAlignment.MiddleCenter
            cursorLabel(i).AutoSize = True
            cursorLabel(i).Font = New Font("Arial", fontSize8, FontStyle.Bold)
        Next i
        cursorLabel(0).Text = "Cursor" & Chr(13) & Chr(10) & "A"
        cursorLabel(1).Text = "Cursor" & Chr(13) & Chr(10) & "B"
        cursorLabel(0).ForeColor = cursorAColor
        cursorLabel(1).ForeColor = cursorBColor
        For i = 0 To 3
            cursorALabel(i) = New Label
            LeftPanel.Controls.Add(cursorALabel(i))
            cursorALabel(i).Font = New Font("Arial", fontSize8, FontStyle.Bold)
            cursorALabel(i).Text = ""
            cursorALabel(i).AutoSize = True
            cursorBLabel(i) = New Label
            LeftPanel.Controls.Add(cursorBLabel(i))
            cursorBLabel(i).Font = New Font("Arial", fontSize8, FontStyle.Bold)
            cursorBLabel(i).Text = ""
            cursorBLabel(i).AutoSize = True
        Next

        Me.BackColor = Me.plotBackgroundColor
        ' 150 samples matches the default 15 selection (15 × 10) made above.
        maxDataLength = 150
        graphData.xMin = 0
        graphData.xMax = maxDataLength
        For i = 0 To 3
            ' Vertical scales start from the saved min/max of the last session.
            graphData.yMin(i) = realTimePlotMin(i)
            graphData.yMax(i) = realTimePlotMax(i)
        Next
        graphData.indexMax = maxDataLength
        ' Cursor A starts on sample 10 and cursor B on sample 20; they show values once the buffer
        ' has filled past them.
        graphData.cursorAIndex = 10
        graphData.cursorBIndex = 20
        updateData()

    End Sub

    ''' <summary>
    ''' Rewrites the max/min boxes from graphData, using the number of decimals of each plot's
    ''' current channel.
    ''' </summary>
    Private Sub updateData()

        Dim i As Integer
        Dim channelNumber As Byte

        For i = 0 To 3
            channelNumber = channelCombo(i).SelectedIndex
            maxText(i).Text = graphData.yMax(i).ToString(channelFormat(channelNumber))
            minText(i).Text = graphData.yMin(i).ToString(channelFormat(channelNumber))
        Next
    End Sub

    Private Sub timeRangeChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim rb As RadioButton

        If setupFinishedFlag = True Then
            rb = CType(sender, RadioButton)
            If rb.Checked = True Then
                ' Buffer length is 10 samples per unit of the Tag; for example, 30 gives 300, so
                ' indexes 0 to 300 are plotted.
                maxDataLength = rb.Tag * 10

                graphData.xMax = maxDataLength
                graphData.indexMax = maxDataLength
                ' Clamping keeps the write position and the last drawn index inside the new,
                ' possibly shorter, range.
                If currentDataIndex > maxDataLength Then currentDataIndex = maxDataLength
                If graphData.indexEnd > maxDataLength Then graphData.indexEnd = maxDataLength
                ' Switching to filling mode makes the buffer grow again from currentDataIndex,
                ' rather than scrolling at a length that no longer matches the new span.
                fillingBufferFlag = True
            End If
        End If
    End Sub

    Private Sub channelSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim myCombo As MyComboBox
        Dim plotNumber As Integer
        Dim currentIndex As Integer

        If setupFinishedFlag = True Then
            myCombo = CType(sender, MyComboBox)
            plotNumber = myCombo.Tag
            currentIndex = channelCombo(plotNumber).SelectedIndex
            ' Choosing a channel clears the drawn trace (indexEnd = 0) so old samples from another
            ' channel are not plotted on the new scale; choosing Off keeps it. The fill position
            ' is not reset, so the trace reappears on the next tick.
            If currentIndex <> 0 Then
                graphData.indexEnd = 0 'empty the buffer if this is not setup to deal with varying length data
            End If
            updateData()
            ' The strip layout depends on how many plots are Off, so it is recomputed after any
            ' channel change.
            MoveGrid()
            Me.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Start resets the buffer to fill from slot 0; Stop just halts the timer and leaves the buffer
    ''' in place for inspection with the cursors.
    ''' </summary>
    Private Sub startButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)

        startFlag = Not startFlag
        If startFlag = True Then
            ' start the timer to start taking data
            Timer1.Enabled = True
            startButton.Text = "Stop"
            fillingBufferFlag = True
            currentDataIndex = 0
        Else
            'stop the timer from taking data
            Timer1.Enabled = False
            startButton.Text = "Start"
        End If

    End Sub

    ''' <summary>
    ''' Lays out the form: top-row controls at fixed points, a 250-pixel left panel, and four strips
    ''' stacked to the right of it. Each Off plot collapses to a 30-pixel strip and the others share
    ''' the rest of the panel height minus a 40-pixel spacer; for example, with a panel height of
    ''' 440 and one plot Off, the live strips get (400 - 30) / 3 ≈ 123.3 pixels each.
    ''' </summary>
    Private Sub MoveGrid()
        Dim i As Integer
        Dim deltaY As Single
        Dim x As Single
        Dim Y As Single
        Dim height As Single
        Dim maxFlag As Integer
        Dim currentIndex As Integer
        Dim heightMinusSpacer As Single
        Dim heightAdjust As Single
        Dim H As Single

        If setupFinishedFlag = True Then

            'position labels
            timeLabel.Location = New Point(300, 5)
            startButton.Location = New Point(35, 5)
            timeRangeLabel.Location = New Point(425, 5)
            For i = 0 To 3
                timeRange(i).Location = New Point(500 + (i) * 50, 5)
            Next i


            'move and size LeftPanel and set up left side
            LeftPanel.Location = New Point(0, 0)
            LeftPanel.Height = Me.ClientSize.Height
            LeftPanel.Width = 250
            Y = LeftPanel.Top
            x = LeftPanel.Left + LeftPanel.Width
            ' This value is not read again below; the strip heights come from heightAdjust.
            deltaY = (LeftPanel.Height - 40) / 4

            'find out how many channels are off
            maxFlag = 0
            For i = 0 To 3
                currentIndex = channelCombo(i).SelectedIndex
                If currentIndex = 0 Then
                    maxFlag = maxFlag + 1
                End If
            Next
            H = 30
            heightMinusSpacer = LeftPanel.Height - 40
            ' With all four plots Off no case matches and heightAdjust stays 0, but no strip uses
            ' it then, since every strip takes H.
            Select Case maxFlag
                Case 0
                    heightAdjust = heightMinusSpacer / 4
                Case 1
                    heightAdjust = (heightMinusSpacer - H) / 3
                Case 2
                    heightAdjust = (heightMinusSpacer - (H * 2)) / 2
                Case 3
                    heightAdjust = (heightMinusSpacer - (H * 3))

            End Select
            For i = 0 To 3
                currentIndex = channelCombo(i).SelectedIndex
                graphData.windowLeft(i) = x
                graphData.windowWidth(i) = Me.ClientSize.Width - x
                If currentIndex = 0 Then
                    graphData.windowHeight(i) = H
                Else
                    graphData.windowHeight(i) = heightAdjust
                End If
                ' The first strip starts 35 pixels below the panel top to leave room for the
                ' top-row controls; each later strip starts where the one above ends.
                If i = 0 Then
                    graphData.windowTop(i) = 35 + Y 'carefull, windowTop and Y affect each other
                Else
                    graphData.windowTop(i) = graphData.windowTop(i - 1) + graphData.windowHeight(i - 1)
                End If
            Next
            ' Places each plot's controls relative to its strip top: combo and cursor readouts on
            ' the first row, then Max, Min and the current value 30 pixels apart. Max/Min are
            ' hidden for Off plots, whose 30-pixel strip only has room for the combo.
            For i = 0 To 3
                height = graphData.windowTop(i)
                channelCombo(i).Location = New Point(10, 5 + height)
                cursorALabel(i).Location = New Point(150 + 10, 5 + height)
                cursorBLabel(i).Location = New Point(200 + 10, 5 + height)
                If channelCombo(i).SelectedIndex = 0 Then
                    maxLabel(i).Visible = False
                    maxText(i).Visible = False
                    minLabel(i).Visible = False
                    minText(i).Visible = False
                Else
                    maxLabel(i).Visible = True
                    maxText(i).Visible = True
                    minLabel(i).Visible = True
                    minText(i).Visible = True
                End If

                maxLabel(i).Location = New Point(10, 31 + 5 + height)
                maxText(i).Location = New Point(40, 30 + 5 + height)
                minLabel(i).Location = New Point(10, 61 + 5 + height)
                minText(i).Location = New Point(40, 60 + 5 + height)
                currentValueLabel(i).Location = New Point(10, 90 + 5 + height)

            Next i
            cursorLabel(0).Location = New Point(150 + 4, 5)
            cursorLabel(1).Location = New Point(200 + 4, 5)
        End If
    End Sub


    ''' <summary>
    ''' Samples one point per tick. While filling, currentDataIndex climbs from 0 to maxDataLength.
    ''' The tick that writes at maxDataLength leaves filling on, and the next tick turns it off, so
    ''' from then on LoadGraphicsData scrolls. For example, with 150 the buffer fills slots 0 to 150
    ''' over 151 ticks.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick

        LoadGraphicsData(currentDataIndex)

        If currentDataIndex < maxDataLength Then
            currentDataIndex = currentDataIndex + 1
            'value used to insert data in buffer
        Else
            fillingBufferFlag = False
        End If

        Me.Refresh()

    End Sub

    ''' <summary>
    ''' Joins consecutive scaled points of one plot from sample 0 to indexEnd; with indexEnd at 0
    ''' nothing is drawn.
    ''' </summary>
    Private Sub DrawAnalogGraph(ByVal e As Graphics, ByVal index As Integer)

        Dim i As Integer

        For i = 0 To graphData.indexEnd - 1 'if there is a problem here we may want to do only one graph to figure it out

            e.DrawLine(Me.plotLinePen, graphData.xData(i, index), graphData.yData(i, index), graphData.xData(i + 1, index), graphData.yData(i + 1, index))
        Next

    End Sub

    ''' <summary>
    ''' Stores one sample per plot at a buffer slot. While filling, the slot is the given index and
    ''' xRaw gets the index itself, so x positions form a ramp 0, 1, 2, … After the buffer fills,
    ''' every plot's values and time stamps move one slot left and the new sample goes in the last
    ''' slot. xRaw is left alone, so the ramp keeps the same positions while the data scrolls.
    ''' </summary>
    Private Sub LoadGraphicsData(ByVal index As Integer)

        'index is tbe buffer index
        Dim channelNumber As Integer
        Dim i As Integer

        If fillingBufferFlag = False Then 'we are not writing data to the buffer
            For i = 0 To maxDataLength - 1
                graphData.yRaw(i, 0) = graphData.yRaw(i + 1, 0)
                graphData.yRaw(i, 1) = graphData.yRaw(i + 1, 1)
                graphData.yRaw(i, 2) = graphData.yRaw(i + 1, 2)
                graphData.yRaw(i, 3) = graphData.yRaw(i + 1, 3)
                graphData.timeCounter(i) = graphData.timeCounter(i + 1)
            Next
            index = maxDataLength 'set index to the end of buffer
            graphData.timeCounter(index) = realTimeData.timeCounter
        Else
            graphData.xRaw(index) = index 'generate the data as a ramp
            graphData.timeCounter(index) = realTimeData.timeCounter
        End If

        'update end latch
        graphData.indexEnd = index
        'load the data from the channel selected
        For i = 0 To 3
            channelNumber = channelCombo(i).SelectedIndex
            ' Case numbers follow the combo order built in buildCombo.
            Select Case channelNumber
                Case 0
                    graphData.yRaw(index, i) = 0 'default value for Off
                Case 1
                    graphData.yRaw(index, i) = realTimeData.rpm.cal
                Case 2
                    graphData.yRaw(index, i) = realTimeData.tps.cal
                Case 3
                    graphData.yRaw(index, i) = realTimeData.map.cal
                Case 4
                    graphData.yRaw(index, i) = realTimeData.fuel.cal
                Case 5
                    graphData.yRaw(index, i) = realTimeData.ignition.cal
                Case 6
                    graphData.yRaw(index, i) = realTimeData.air.cal
                Case 7
                    graphData.yRaw(index, i) = realTimeData.water.cal
                Case 8
                    graphData.yRaw(index, i) = realTimeData.battery.cal
                Case 9
                    graphData.yRaw(index, i) = realTimeData.userAnalog(0).userValue
                Case 10
                    graphData.yRaw(index, i) = realTimeData.userAnalog(1).userValue
                Case 11
                    graphData.yRaw(index, i) = realTimeData.userAnalog(2).userValue
                Case 12
                    graphData.yRaw(index, i) = realTimeData.userAnalog(3).userValue
                Case 13
                    graphData.yRaw(index, i) = realTimeData.userAnalog(4).userValue
                Case 14
                    graphData.yRaw(index, i) = realTimeData.userAnalog(5).userValue
                Case 15
                    graphData.yRaw(index, i) = realTimeData.userAnalog(6).userValue
                Case 16
                    graphData.yRaw(index, i) = realTimeData.userAnalog(7).userValue
                Case 17
                    graphData.yRaw(index, i) = realTimeData.iacPosition
                Case 18
                    graphData.yRaw(index, i) = realTimeData.digitalInput(0)
                Case 19
                    graphData.yRaw(index, i) = realTimeData.digitalInput(1)
                Case 20
                    graphData.yRaw(index, i) = realTimeData.digitalInput(2)
                Case 21
                    graphData.yRaw(index, i) = realTimeData.digitalInput(3)
                Case 22
                    graphData.yRaw(index, i) = realTimeData.digitalInput(4)
                Case 23
                    graphData.yRaw(index, i) = realTimeData.digitalInput(5)
                Case 24
                    graphData.yRaw(index, i) = realTimeData.digitalInput(6)
                Case 25
                    graphData.yRaw(index, i) = realTimeData.digitalInputFrequency(0).userValue
                Case 26
                    graphData.yRaw(index, i) = realTimeData.digitalInputFrequency(1).userValue
                Case 27
                    graphData.yRaw(index, i) = realTimeData.digitalInputFrequency(2).userValue
                Case 28
                    graphData.yRaw(index, i) = realTimeData.digitalInputFrequency(3).userValue
                Case 29
                    graphData.yRaw(index, i) = realTimeData.lambda1.cal
                Case 30
                    graphData.yRaw(index, i) = realTimeData.lambda2.cal
                Case Else
                    graphData.yRaw(index, i) = 0
            End Select
            ' The current-value readout is refreshed from the sample just stored, with the
            ' channel's format and unit.
            If channelNumber = 0 Then
                currentValueLabel(i).Text = ""
            Else
                currentValueLabel(i).Text = graphData.yRaw(index, i).ToString(channelFormat(channelNumber)) & " " & channelUnit(channelNumber)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Refreshes only the current-value readouts from realTimeData, with the same channel mapping
    ''' as LoadGraphicsData; it does not touch the sample buffer, so it can run while sampling is
    ''' stopped.
    ''' </summary>
    Public Sub updateRealTimeData()

        Dim channelNumber As Integer
        Dim dataPoint As Single
        Dim plotNumber As Integer

        'load the data from the channel selected
        For plotNumber = 0 To 3
            channelNumber = channelCombo(plotNumber).SelectedIndex
            Select Case channelNumber
                Case 0
                    dataPoint = 0 'default value for Off

                Case 1
                    dataPoint = realTimeData.rpm.cal
                Case 2
                    dataPoint = realTimeData.tps.cal
                Case 3
                    dataPoint = realTimeData.map.cal
                Case 4
                    dataPoint = realTimeData.fuel.cal
                Case 5
                    dataPoint = realTimeData.ignition.cal
                Case 6
                    dataPoint = realTimeData.air.cal
                Case 7
                    dataPoint = realTimeData.water.cal
                Case 8
                    dataPoint = realTimeData.battery.cal
                Case 9
                    dataPoint = realTimeData.userAnalog(0).userValue
                Case 10
                    dataPoint = realTimeData.userAnalog(1).userValue
                Case 11
                    dataPoint = realTimeData.userAnalog(2).userValue
                Case 12
                    dataPoint = realTimeData.userAnalog(3).userValue
                Case 13
                    dataPoint = realTimeData.userAnalog(4).userValue
                Case 14
                    dataPoint = realTimeData.userAnalog(5).userValue
                Case 15
                    dataPoint = realTimeData.userAnalog(6).userValue
                Case 16
                    dataPoint = realTimeData.userAnalog(7).userValue
                Case 17
                    dataPoint = realTimeData.iacPosition
                Case 18
                    dataPoint = realTimeData.digitalInput(0)
                Case 19
                    dataPoint = realTimeData.digitalInput(1)
                Case 20
                    dataPoint = realTimeData.digitalInput(2)
                Case 21
                    dataPoint = realTimeData.digitalInput(3)
                Case 22
                    dataPoint = realTimeData.digitalInput(4)
                Case 23
                    dataPoint = realTimeData.digitalInput(5)
                Case 24
                    dataPoint = realTimeData.digitalInput(6)
                Case 25
                    dataPoint = realTimeData.digitalInputFrequency(0).userValue
                Case 26
                    dataPoint = realTimeData.digitalInputFrequency(1).userValue
                Case 27
                    dataPoint = realTimeData.digitalInputFrequency(2).userValue
                Case 28
                    dataPoint = realTimeData.digitalInputFrequency(3).userValue
                Case 29
                    dataPoint = realTimeData.lambda1.cal
                Case 30
                    dataPoint = realTimeData.lambda2.cal
                Case Else
                    dataPoint = 0

            End Select
            If channelNumber > 0 Then
                currentValueLabel(plotNumber).Text = dataPoint.ToString(channelFormat(channelNumber)) & " " & channelUnit(channelNumber)
            Else
                currentValueLabel(plotNumber).Text = ""

            End If


        Next
    End Sub
    ''' <summary>
    ''' Updates the cursor readouts for each active plot: a cursor shows a value only once the
    ''' buffer has been written up to its index. When at least one plot shows both cursors, the
    ''' A-to-B interval is worked out from the stored time stamps.
    ''' </summary>
    Private Sub updateCursors()

        Dim goFlagA As Boolean
        Dim goFlagB As Boolean
        Dim currentIndex As Integer
        Dim i As Integer
        Dim timeValue As Single
        Dim timeValueCount As Long

        'note: current selected channel 
        goFlagA = False
        goFlagB = False
        For i = 0 To 3
            currentIndex = channelCombo(i).SelectedIndex
            If currentIndex = 0 Then
                'setup Current Values
                currentValueLabel(i).Text = ""
                cursorALabel(i).Text = ""
                cursorBLabel(i).Text = ""
            Else
                If graphData.indexEnd < graphData.cursorAIndex Then
                    cursorALabel(i).Text = ""
                Else
                    cursorALabel(i).Text = (graphData.yRaw(graphData.cursorAIndex, i).ToString(channelFormat(currentIndex)))
                    goFlagA = True
                End If

                If graphData.indexEnd < graphData.cursorBIndex Then
                    cursorBLabel(i).Text = ""
                Else
                    cursorBLabel(i).Text = (graphData.yRaw(graphData.cursorBIndex, i).ToString(channelFormat(currentIndex)))
                    goFlagB = True
                End If
            End If

        Next
        If goFlagA = True And goFlagB = True Then
            ' The sign of the pixel distance on plot 0 shows which side of A cursor B is on; the
            ' time stamp difference is scaled down by 800.
            timeValueCount = graphData.xData(graphData.cursorBIndex, 0) - graphData.xData(graphData.cursorAIndex, 0)
            timeValue = (graphData.timeCounter(graphData.cursorBIndex) - graphData.timeCounter(graphData.cursorAIndex)) / 800

            ' If B is to the right of A but the time difference is negative, the counter wrapped
            ' between the two samples, so one full rollover (81.91875 in these units) is added;
            ' for example, -1.5 becomes 80.41875.
            If timeValueCount > 0 Then
                If timeValue < 0 Then
                    timeValue = 81.91875 + timeValue 'add a full rolloverr
                End If
            End If


            ' If B is to the left of A but the difference is positive, the value is measured the
            ' other way round the rollover.
            If timeValueCount < 0 Then
                If timeValue > 0 Then
                    timeValue = 81.91875 - timeValue
                End If
            End If

            timeLabel.Text = "Interval A->B: " & timeValue.ToString("F2")
        Else
            timeLabel.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Paints one frame: it rescales the data to the current layout, draws each strip's top border
    ''' (plus quarter lines for live plots), the bottom border, the live traces, and the two
    ''' full-height cursor lines, then refreshes the cursor readouts. It runs on every Paint event.
    ''' </summary>
    Private Sub DrawGraph(ByVal e As Graphics)

        Dim x As Single
        Dim Y As Single
        Dim y1 As Single
        Dim i As Integer

        If setupFinishedFlag = True Then
            Me.SuspendLayout()
            ScalePlot()
            'draw the boarders of the graph box
            For i = 0 To 3
                e.DrawLine(plotGridPen, graphData.windowLeft(i), graphData.windowTop(i), graphData.windowLeft(i) + graphData.windowWidth(i), graphData.windowTop(i))
                If channelCombo(i).SelectedIndex <> 0 Then
                    Y = graphData.windowTop(i) + (graphData.windowHeight(i) / 4)
                    e.DrawLine(plotGridPen1, graphData.windowLeft(i), Y, graphData.windowLeft(i) + graphData.windowWidth(i), Y)
                    Y = graphData.windowTop(i) + (graphData.windowHeight(i) / 2)
                    e.DrawLine(plotGridPen1, graphData.windowLeft(i), Y, graphData.windowLeft(i) + graphData.windowWidth(i), Y)
                    Y = graphData.windowTop(i) + (graphData.windowHeight(i) * 3 / 4)
                    e.DrawLine(plotGridPen1, graphData.windowLeft(i), Y, graphData.windowLeft(i) + graphData.windowWidth(i), Y)
                End If

            Next
            'draw the last line
            e.DrawLine(plotGridPen, graphData.windowLeft(3), graphData.windowTop(3) + graphData.windowHeight(3), graphData.windowLeft(3) + graphData.windowWidth(3), graphData.windowTop(3) + graphData.windowHeight(3))

            For i = 0 To 3
                If Me.channelCombo(i).SelectedIndex <> 0 Then
                    DrawAnalogGraph(e, i)
                End If
            Next

            'draw cursors
            If graphData.cursorAIndex <= graphData.indexMax Then
                ' While a cursor is being dragged it follows the mouse; otherwise it sits on its
                ' sample's x from plot 0, which every strip shares because all strips have the
                ' same left and width.
                If Me.moveCursorAFlag = True Then
                    x = Me.mouseX
                Else
                    x = graphData.xData(graphData.cursorAIndex, 0)
                End If

                y1 = graphData.windowTop(0)
                Y = graphData.windowTop(3) + graphData.windowHeight(3)
                e.DrawLine(cursorAPen, x, y1, x, Y)
                ' The drawn x is saved for the mouse-down hit test and for AdjustCursor when the
                ' drag ends.
                cursorAx = x
            End If

            If graphData.cursorBIndex <= graphData.indexMax Then

                If Me.moveCursorBFlag = True Then
                    x = Me.mouseX
                Else
                    x = graphData.xData(graphData.cursorBIndex, 0)
                End If
                y1 = graphData.windowTop(0)
                Y = graphData.windowTop(3) + graphData.windowHeight(3)
                e.DrawLine(Me.cursorBPen, x, y1, x, Y)
                cursorBx = x
            End If
            Me.ResumeLayout()
            updateCursors()
        End If
    End Sub

    ''' <summary>
    ''' Converts raw samples to pixels for every plot from 0 to indexMax. x is xRaw mapped from xMin
    ''' to xMax across the strip width; y is flipped so that yMin is at the strip bottom and yMax at
    ''' the top. For example, with top 35, height 100, yMin 0, yMax 8000, a value of 2000 maps to 35
    ''' + 100 - 25 = 110.
    ''' </summary>
    Private Sub ScalePlot()

        Dim i As Integer
        Dim j As Integer

        'make sure there is a range 
        For i = 0 To 3
            ' Equal min and max would divide by zero below, so min is pulled one unit under max
            ' and the box shows the new value.
            If graphData.yMin(i) = graphData.yMax(i) Then
                graphData.yMin(i) = graphData.yMax(i) - 1
                minText(i).Text = graphData.yMin(i)

                minText(i).Text = graphData.yMin(i).ToString(channelFormat(channelCombo(i).SelectedIndex))
            End If
        Next

        For j = 0 To UBound(graphData.yRaw, 2)
            For i = 0 To graphData.indexMax
                graphData.xData(i, j) = graphData.windowLeft(j) + ((graphData.xRaw(i) - graphData.xMin) * graphData.windowWidth(j) / (graphData.xMax - graphData.xMin))
                graphData.yData(i, j) = graphData.windowTop(j) + graphData.windowHeight(j) - ((graphData.windowHeight(j)) * (graphData.yRaw(i, j) - graphData.yMin(j)) / (graphData.yMax(j) - graphData.yMin(j)))
            Next
        Next

    End Sub

    ''' <summary>
    ''' Accepts a typed maximum only if it is above the plot's current minimum; otherwise it shows a
    ''' message and puts the old maximum back. Either way the box is rewritten in the channel's
    ''' format and the plot repaints with the new scale.
    ''' </summary>
    Private Sub maxTextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim T As Integer
        Dim s As Single
        Dim mt As MyTextBox
        Dim currentIndex As Integer

        If setupFinishedFlag = True Then
            mt = CType(sender, MyTextBox)
            T = mt.Tag
            s = maxText(T).Text
            If s > graphData.yMin(T) Then
                graphData.yMax(T) = s
            Else
                frmMain.myMsgBox("Max must be greater that Min!", MyMsgBoxType.Ok)
                s = graphData.yMax(T)
            End If
            currentIndex = channelCombo(T).SelectedIndex
            maxText(T).myFormat = channelFormat(currentIndex)
            maxText(T).Text = s.ToString(channelFormat(currentIndex))
            Me.Refresh()
        End If
    End Sub


    ''' <summary>
    ''' Mirrors maxTextLostFocus: a typed minimum is accepted only if it is below the current
    ''' maximum.
    ''' </summary>
    Private Sub minTextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim T As Integer
        Dim s As Single
        Dim mt As MyTextBox
        Dim currentIndex As Integer

        If setupFinishedFlag = True Then
            mt = CType(sender, MyTextBox)
            T = mt.Tag
            s = minText(T).Text
            If s < graphData.yMax(T) Then
                graphData.yMin(T) = s
            Else
                frmMain.myMsgBox("Min must be less that Max!", MyMsgBoxType.Ok)
                s = graphData.yMin(T)
            End If
            currentIndex = channelCombo(T).SelectedIndex
            minText(T).myFormat = channelFormat(currentIndex)
            minText(T).Text = s.ToString(channelFormat(currentIndex))
            Me.Refresh()
        End If
    End Sub


    ''' <summary>
    ''' Starts dragging a cursor when the press is within 5 pixels of it; cursor A wins when both
    ''' are that close.
    ''' </summary>
    Private Sub PlotMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown

        mouseDownFlag = True
        If Math.Abs(e.X - cursorAx) < 5 Then
            moveCursorAFlag = True
        ElseIf Math.Abs(e.X - cursorBx) < 5 Then
            moveCursorBFlag = True
        End If
    End Sub

    ''' <summary>
    ''' Repaints on each move during a drag so the cursor line follows mouseX; without a drag, mouse
    ''' moves do nothing.
    ''' </summary>
    Private Sub PlotMouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        If moveCursorAFlag Or moveCursorBFlag Then
            mouseX = e.X
            Me.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Ends the drag and snaps the released cursor to a sample.
    ''' </summary>
    Private Sub PlotMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp

        mouseDownFlag = False
        If moveCursorAFlag = True Then
            moveCursorAFlag = False
            AdjustCursor(0)
        End If
        If moveCursorBFlag = True Then
            moveCursorBFlag = False
            AdjustCursor(1)
        End If

    End Sub

    ''' <summary>
    ''' Snaps a cursor to the sample nearest its last drawn x. It searches plot 0's x positions for
    ''' the pair that brackets x and picks the closer end. For example, with samples at 283.3 and
    ''' 286.7 and x = 286, the distances are 2.7 and 0.7, so the later sample is chosen. If no pair
    ''' brackets x (the cursor is dropped left of the first sample or right of the last one), the
    ''' cursor goes to indexEnd, the newest valid sample.
    ''' </summary>
    Private Sub AdjustCursor(ByVal index As Integer)

        Dim i As Integer
        Dim x As Single
        Dim d1 As Single
        Dim d2 As Single
        Dim goFlag As Boolean
        Dim xIndex As Integer

        Select Case index
            Case 0
                x = cursorAx
            Case 1
                x = cursorBx
            Case Else
                x = 0
                MsgBox("Unknown Cursor")
        End Select

        i = 0
        goFlag = False
        Do While i < graphData.indexMax And goFlag = False
            If x >= graphData.xData(i, 0) And x < graphData.xData(i + 1, 0) Then
                goFlag = True
                xIndex = i
            End If
            i = i + 1
        Loop

        If goFlag = True Then
            d1 = Math.Abs(x - graphData.xData(xIndex, 0))
            d2 = Math.Abs(x - graphData.xData(xIndex + 1, 0))
            If d1 > d2 Then
                xIndex = xIndex + 1
            End If
            Select Case index
                Case 0
                    graphData.cursorAIndex = xIndex
                    Me.Refresh()

                Case 1
                    graphData.cursorBIndex = xIndex
                    Me.Refresh()
            End Select

        Else
            'if index is not found due to data overflow restrict cursor to buffer end
            Select Case index
                Case 0
                    graphData.cursorAIndex = graphData.indexEnd
                    Me.Refresh()

                Case 1
                    graphData.cursorBIndex = graphData.indexEnd
                    Me.Refresh()
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Steps a cursor by x samples, with B moved when flag is True and A otherwise, and clamps the
    ''' result to 0 through indexMax.
    ''' </summary>
    Private Sub moveCursors(ByVal x As Integer, ByVal flag As Boolean)

        If flag = True Then
            graphData.cursorBIndex = graphData.cursorBIndex + x
            If graphData.cursorBIndex < 0 Then
                graphData.cursorBIndex = 0
            End If

            If graphData.cursorBIndex > graphData.indexMax Then
                graphData.cursorBIndex = graphData.indexMax
            End If
        Else
            graphData.cursorAIndex = graphData.cursorAIndex + x
            If graphData.cursorAIndex < 0 Then
                graphData.cursorAIndex = 0
            End If
            If graphData.cursorAIndex > graphData.indexMax Then
                graphData.cursorAIndex = graphData.indexMax
            End If
        End If

    End Sub
    ''' <summary>
    ''' Arrow-key handling: Left and Right move cursor A one sample, or cursor B when Shift is held,
    ''' then the readouts and plot are redrawn. The key is always passed on to the base
    ''' ProcessCmdKey, and its result is returned.
    ''' </summary>
    Public Function NotInUse(ByRef msg As Message, ByVal keyData As Keys) As Boolean
        Dim i As Integer
        ' This local hides the form's movePlotFlag field, so the assignments below do not change
        ' the field.
        Dim movePlotFlag As Boolean
        Dim plotNumber As Integer
        Dim Success As Boolean
        Dim itermCount As Integer
        Dim plotIndex As Integer
        Dim currentIndex As Integer

        Success = True
        movePlotFlag = True
        currentIndex = 0
        Dim shiftFlag As Boolean

        ' Shift is tested as a modifier bit in keyData, and the key code is masked out separately
        ' below.
        If (keyData And Keys.Shift) > 0 Then
            shiftFlag = True
        Else
            shiftFlag = False
        End If
        Dim keyPress = keyData And Keys.KeyCode

        Select Case keyPress
            Case Keys.Left 'decrease count
                movePlotFlag = True
                moveCursors(-1, shiftFlag)
            Case Keys.Right 'increase count
                Call moveCursors(+1, shiftFlag)
                movePlotFlag = True
            Case Else
                movePlotFlag = False
        End Select
        If movePlotFlag = True Then
            updateCursors()
            Me.Refresh()
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function


End Class
