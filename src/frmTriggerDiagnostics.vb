' Shows a captured trigger diagnostics record as stacked strip plots beside a three-column Grid,
' with two movable cursors, and fetches, saves, reloads and exports that record. A capture arrives
' through frmEthernet in GetData, or from a file in readTheData, and LoadGraphicsData decodes the
' module-level sample arrays into graphData.yRaw, whose channel k is drawn in the strip beside
' Grid row k+1. Every view change then runs reDrawGraph, which in turn hides rows, lays out
' controls, finds axis ranges, scales samples to pixels, refreshes the cursor text and repaints;
' the Paint handler draws from the scaled arrays. graphData holds the shared view state: the
' visible sample range indexMin..indexMax and the two cursor indices that the mouse, keyboard and
' menu handlers move. setupFinishedFlag keeps redraws off until the constructor has built every
' control.
Option Explicit On

Imports System.IO

Public Class frmTriggerDiagnostics
  'class constants
  Private cursorAColor As Color = Color.Red
  ''' <summary>
  ''' Each pen is built once from the colour field above it when the form is created, so changing a
  ''' colour field later does not change its pen; the cursor colours are also reused for the Grid
  ''' header cells in SetupFrame.
  ''' </summary>
  Private cursorAPen As New Pen(cursorAColor, 1)
  Private cursorBColor As Color = Color.Blue
  Private cursorBPen As New Pen(cursorBColor, 1)
  ''' <summary>
  ''' Captured from the form's colour at field initialisation, before SetupFrame turns the form
  ''' background black, so the Grid cells keep the original window colour rather than the plot
  ''' colour.
  ''' </summary>
  Private gridBackgroundColor As Color = Me.BackColor
  Private gridColor As Color = Color.Black
  Private plotBackgroundColor As Color = Color.Black
  Private plotLineColor As Color = Color.LimeGreen
  Private plotLinePen As New Pen(plotLineColor, 1)
  Private plotGridColor As Color = Color.LightGreen
  ''' <summary>
  ''' The thin width is paired with a dotted dash style set in SetupFrame; DrawGraph uses this pen
  ''' for the row separator lines across the plot area.
  ''' </summary>
  Private plotGridPen As New Pen(plotGridColor, 0.1F)
  ''' <summary>
  ''' Index into frmGlobal.saveWindow for this form's saved bounds and open state; the constructor
  ''' sets it to 8, the same number frmActivated writes into windowWithFocus.
  ''' </summary>
  Private windowNumber As Integer

  'module level variables
  Private setupFinishedFlag As Boolean
  ''' <summary>
  ''' The buttons below are all created hidden in SetupFrame, so the menus carry the visible
  ''' commands, but MoveGrid still positions each one and chains its x position off the previous
  ''' control's Right edge.
  ''' </summary>
  Private zoomButton As Button
  Private unZoomButton As Button
  Private getButton As Button
  Private redrawButton As Button
  Private saveButton As Button
  Private readButton As Button
  Private extractButton As Button
  ''' <summary>
  ''' No click handler is attached to this button; its caption and enabled state are driven by
  ''' updateArmButton and checkForAutoStart.
  ''' </summary>
  Private armButton As Button
  ''' <summary>
  ''' Counts checkForAutoStart calls made while armed without the trigger condition being met;
  ''' updateArmButton resets it to 0 and the arming is abandoned once it passes 100.
  ''' </summary>
  Private armedCounter As Short
  ''' <summary>
  ''' 0 or 1, toggled by menuCapturePW or restored from a version 3 file; when non-zero GetData
  ''' requests a high-resolution capture and channel 23's label reads TBT instead of RPM.
  ''' </summary>
  Public capturePulseWidth As Byte

  ''' <summary>
  ''' Holds one of the ARMED_TYPE constants; GetData starts a fresh capture only when it is
  ''' ARMED_TYPE_NONE, and for any other value it unwraps the diagnostics array that was started
  ''' when the trigger was armed.
  ''' </summary>
  Public armedType As Byte
  Private Const ARMED_TYPE_NONE As Integer = 0
  Private Const ARMED_TYPE_RPM As Integer = 1
  Private Const ARMED_TYPE_CRANK_ERROR As Integer = 2
  Private Const ARMED_TYPE_CRANK_SYNC As Integer = 3

  ''' <summary>
  ''' Two check boxes, Tag 0 for injectors and Tag 1 for coils, both kept hidden; the menu items are
  ''' what hidePlots reads.
  ''' </summary>
  Private hideCheckBox(1) As CheckBox

  Private drawGraphFlag As Boolean

  ''' <summary>
  ''' label1 and label2 show the cursor A and B text strings over the plot, label3 holds the info
  ''' text inside FillPanel, and label4 and label5 sit hidden in TopPanel.
  ''' </summary>
  Private label1 As Label
  Private label2 As Label
  Private label3 As Label
  Private label4 As Label
  Private label5 As Label
  Private armLabel As Label
  Private label1Offset(1) As Single
  Private label2Offset(1) As Single


  Dim graphX(2048) As Single
  Dim graphY(2048, 2) As Single
  ''' <summary>
  ''' Central view and data state: raw samples (xRaw and yRaw with 24 channels), their pixel
  ''' positions (xData and yData), the visible window indexMin..indexMax shifted by indexOffset, and
  ''' both cursor indices; LoadGraphicsData sizes all of its arrays.
  ''' </summary>
  Dim graphData As graphType

  ''' <summary>
  ''' While a cursor is being dragged, DrawGraph draws it at this pixel x instead of at its sample
  ''' position, so it follows the mouse before AdjustCursor snaps it on release.
  ''' </summary>
  Dim mouseX As Single
  Dim mouseY As Single
  Dim mouseDownFlag As Boolean

  ''' <summary>
  ''' Pixel x where DrawGraph last drew cursor A; PlotMouseDown compares the click to it within 5
  ''' pixels to decide whether a drag grabs this cursor.
  ''' </summary>
  Dim cursorAx As Single
  Dim moveCursorAFlag As Boolean
  Dim cursorBx As Single
  Dim moveCursorBFlag As Boolean
  ''' <summary>
  ''' Set when a drag starts away from both cursors, so mouse moves pan the window instead of moving
  ''' a cursor.
  ''' </summary>
  Dim movePlotFlag As Boolean
  Dim plotX1 As Integer
  Dim plotX2 As Integer

  Dim myCheckBox(10) As CheckBox

  ''' <summary>
  ''' Milliseconds per sample, as used by updateText and the CSV export; the value 1 marks captures
  ''' without timing information, and intervals are then shown in samples.
  ''' </summary>
  Private deltaTime As Single
  ''' <summary>
  ''' Counts Timer1 ticks; Timer1_Tick only fetches data from the second tick onward.
  ''' </summary>
  Private tmpCounter As Long
  ''' <summary>
  ''' panStart is the pixel x of the previous mouse position during a pan and panDistance the pixel
  ''' movement since then, which pan converts into samples.
  ''' </summary>
  Public panStart As Integer
  Public panDistance As Single
  ''' <summary>
  ''' Engine layout recorded with the capture, filled by GetData from live data or by readTheData
  ''' from the file header; hidePlots lays out the rows from these, not from the current engine
  ''' settings, so a loaded file displays with its own layout.
  ''' </summary>
  Private myNumberOfInjectors As Byte
  Private myNumberOfCoils As Byte
  Private mySyncSensorType As Byte


  ''' <summary>
  ''' Multi-line summary built by createInfoText, shown in label3, and stored in saved files after
  ''' the sample data.
  ''' </summary>
  Private infoText As String

  ''' <summary>
  ''' Set by Timer3_Tick; GetData loops on Application.DoEvents until it turns True, which gives the
  ''' capture time to complete.
  ''' </summary>
  Private waitForDelayFlag As Boolean

  ''' <summary>
  ''' Cursor interval and angle texts built by updateText and copied into label1 and label2 by
  ''' DrawGraph.
  ''' </summary>
  Dim myLabelStrA As String
  Dim myLabelStrB As String


  ''' <summary>
  ''' SetupFrame runs while setupFinishedFlag is still False, so row height changes it causes
  ''' through setupPlots and LoadGraphicsData do not trigger reDrawGraph via Grid_RowHeightChanged
  ''' before every control exists.
  ''' </summary>
  Public Sub New()

    ' This call is required by the Windows Form Designer.
    InitializeComponent()

    ' Add any initialization after the InitializeComponent() call.
    setupFinishedFlag = False
    'special code for double-buffering to reduce flicker on resize
    DoubleBuffered = True
    ' Drawing happens directly on the form in the Paint handler, and these styles buffer it so
    ' that the frequent Refresh calls during cursor drags and pans do not flicker.
    SetStyle(ControlStyles.DoubleBuffer, True)
    SetStyle(ControlStyles.AllPaintingInWmPaint, True)

    SetupFrame()

    Me.Text = "Trigger Diagnostics"
    windowNumber = 8

    ' From here on, resize, scroll and row height events are allowed to run the full redraw
    ' pipeline.
    setupFinishedFlag = True

    ' The first view shows samples 500 to 600 with cursor A at the left edge and cursor B at the
    ' right edge of that window.
    graphData.indexMin = 500
    graphData.indexMax = 600
    graphData.indexOffset = 0
    graphData.cursorBIndex = 600
    graphData.cursorAIndex = 500
    deltaTime = 1
    ' These strings only label the menu items; the keys themselves are handled in ProcessCmdKey.
    menuZoomIn.ShortcutKeyDisplayString = "+"
    menuZoomOut.ShortcutKeyDisplayString = "-"
    menuMoveA.ShortcutKeyDisplayString = "Arrow or drag with mouse"
    menuMoveB.ShortcutKeyDisplayString = "Shift arrow or drag with mouse"
    ' Runs after SetupFrame has already filled yRaw through LoadGraphicsData, and zeroes it, so
    ' the window opens with flat traces until a capture is fetched or read.
    LoadDebugData()

    capturePulseWidth = 0

  End Sub
  ''' <summary>
  ''' Relies on graphData.yRaw and xRaw already having been allocated by LoadGraphicsData, since it
  ''' takes its loop bounds from UBound; it sets each x to its sample index and every channel value
  ''' to 0.
  ''' </summary>
  Private Sub LoadDebugData()
    Dim i As Integer
    Dim j As Integer

    'create a h array to work with
    For i = 0 To UBound(graphData.yRaw, 1)
      graphData.xRaw(i) = i
      For j = 0 To UBound(graphData.yRaw, 2)
        graphData.yRaw(i, j) = 0
      Next
    Next

  End Sub

  ''' <summary>
  ''' Reapplies the fixed row heights each time the window gains focus, and syncs the rate menus
  ''' with the global settings; a value outside 0..2 is replaced by 1 and shown as the middle item.
  ''' </summary>
  Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
    frmGlobal.windowWithFocus = 8

    setupPlots()


    Select Case frmGlobal.zeroRpmSampleRate
      Case 0
        menuZeroRpmRate1.Checked = True
      Case 1
        menuZeroRpmRate2.Checked = True
      Case 2
        menuZeroRpmRate3.Checked = True
      Case Else
        menuZeroRpmRate2.Checked = True
        frmGlobal.zeroRpmSampleRate = 1
    End Select

    Select Case frmGlobal.validRpmSampleRate
      Case 0
        menuValidRpmRate1.Checked = True
      Case 1
        menuValidRpmRate2.Checked = True
      Case 2
        menuValidRpmRate3.Checked = True
      Case Else
        menuValidRpmRate2.Checked = True
        frmGlobal.validRpmSampleRate = 1
    End Select

  End Sub

  ''' <summary>
  ''' Clearing the focus number to 0 tells other code that no diagnostics window has focus.
  ''' </summary>
  Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
    frmGlobal.windowWithFocus = 0

  End Sub

  ''' <summary>
  ''' Only a user close marks the window as closed in saveWindow, but the window state is saved for
  ''' every close reason; with overrideDisposeFlag set, the close is cancelled and the form only
  ''' hidden, so it keeps its captured data and SetupWindow can show it again.
  ''' </summary>
  Private Sub frmFormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
    If e.CloseReason = CloseReason.UserClosing Then
      frmGlobal.saveWindow(windowNumber).open = False
    End If

    frmGlobal.saveWindow(windowNumber).windowState = CInt(WindowState)
    If overrideDisposeFlag = True Then
      e.Cancel = True
      Me.Visible = False
    End If
  End Sub

  ''' <summary>
  ''' Builds the controls that are not in the designer: the hidden buttons and check boxes, the
  ''' cursor labels drawn over the plot, the info label, the scroll bar range, and a 25 by 3 Grid
  ''' whose column 0 names a signal, column 1 shows its value at cursor A and column 2 at cursor B.
  ''' </summary>
  Private Sub SetupFrame()
    Dim i As Integer
    getButton = New Button
    getButton.Text = "Get"
    getButton.AutoSize = True
    TopPanel.Controls.Add(getButton)
    AddHandler getButton.Click, AddressOf getButtonClick
    getButton.Visible = False


    zoomButton = New Button
    zoomButton.Text = "Zoom In"
    zoomButton.AutoSize = True
    TopPanel.Controls.Add(zoomButton)
    AddHandler zoomButton.Click, AddressOf zoomButtonClick
    zoomButton.Visible = False

    unZoomButton = New Button
    unZoomButton.Text = "Zoom Out"
    unZoomButton.AutoSize = True
    TopPanel.Controls.Add(unZoomButton)
    AddHandler unZoomButton.Click, AddressOf unZoomButtonClick
    unZoomButton.Visible = False

    redrawButton = New Button
    redrawButton.Text = "Redraw"
    redrawButton.AutoSize = True
    TopPanel.Controls.Add(redrawButton)
    AddHandler redrawButton.Click, AddressOf redrawButtonClick
    redrawButton.Visible = False

    saveButton = New Button
    saveButton.Text = "Save to File"
    saveButton.AutoSize = True
    TopPanel.Controls.Add(saveButton)
    AddHandler saveButton.Click, AddressOf saveButtonClick
    saveButton.Visible = False

    extractButton = New Button
    extractButton.Text = "Extract Analog Data"
    extractButton.AutoSize = True
    TopPanel.Controls.Add(extractButton)
    AddHandler extractButton.Click, AddressOf extractButtonClick
    extractButton.Visible = False

    armButton = New Button
    armButton.Text = "Auto Trigger"
    armButton.AutoSize = True
    TopPanel.Controls.Add(armButton)
    armedCounter = 0
    armButton.Visible = False


    readButton = New Button
    readButton.Text = "Read from File"
    readButton.AutoSize = True
    TopPanel.Controls.Add(readButton)
    AddHandler readButton.Click, AddressOf readButtonClick
    readButton.Visible = False

    ' The Tag keeps the check box index, and both boxes share one handler that only triggers a
    ' redraw.
    For i = 0 To 1
      hideCheckBox(i) = New CheckBox
      hideCheckBox(i).AutoSize = True
      TopPanel.Controls.Add(hideCheckBox(i))
      hideCheckBox(i).Tag = i
      AddHandler hideCheckBox(i).CheckedChanged, AddressOf hideCheckBoxCheckChanged
    Next
    hideCheckBox(0).Text = "Hide Injectors"
    hideCheckBox(1).Text = "Hide Coils"
    hideCheckBox(0).Visible = False
    hideCheckBox(1).Visible = False

    ' Makes the separator lines across the plot area dotted rather than solid.
    plotGridPen.DashStyle = Drawing2D.DashStyle.Dot

    ' Shows the arming status text, centred over the plot area by DrawGraph; it uses the plot
    ' background so it blends into the black drawing area.
    armLabel = New Label
    Me.Controls.Add(armLabel)
    With armLabel
      .Visible = True
      .AutoSize = True
      .ForeColor = Color.White
      .BackColor = plotBackgroundColor
      .Font = New System.Drawing.Font("Arial", fontSize9, FontStyle.Regular)
      .Text = ""
    End With

    label1 = New Label
    Me.Controls.Add(label1)
    With label1
      label1.Visible = True
      label1.AutoSize = True
      label1.ForeColor = Color.White
      label1.BackColor = plotBackgroundColor
      label1.Font = New System.Drawing.Font("Arial", fontSize9, FontStyle.Regular)
      label1.Text = "A"
    End With
    ' The offsets are set here for both cursor labels; DrawGraph places the labels from Grid
    ' positions instead.
    label1Offset(0) = -6.8
    label1Offset(1) = -19.56
    label2Offset(0) = -6.8
    label2Offset(1) = -19.56

    label2 = New Label
    Me.Controls.Add(label2)
    With label2
      label2.Visible = True
      label2.AutoSize = True
      label2.ForeColor = Color.White
      label2.BackColor = plotBackgroundColor
      label2.Font = New System.Drawing.Font("Arial", fontSize9, FontStyle.Regular)
      label2.Text = "B"
    End With
    label4 = New Label
    TopPanel.Controls.Add(label4)
    With label4
      label4.Visible = True
      label4.AutoSize = True
      label4.Text = "Interval A->B:       "
    End With

    ' Placed inside FillPanel below the Grid, so the info text fills the space under the plots; a
    ' fixed-width font keeps the padded columns of createInfoText aligned.
    label3 = New Label
    FillPanel.Controls.Add(label3)
    With label3
      label3.Font = New System.Drawing.Font("Courier New", fontSize8, FontStyle.Bold)
      label3.AutoSize = True
      label3.Visible = True
      label3.Text = ""
    End With

    label5 = New Label
    TopPanel.Controls.Add(label5)
    With label5
      label5.Visible = True
      label5.AutoSize = True
      ' label4 is also hidden here, so neither top-panel label is shown, though MoveGrid still
      ' uses label4's Right edge to place the save button.
      label5.Text = "Drag cursors with mouse to move." & vbCrLf & "Arrow to move Cursor A, shift-Arrow to move Cursor B"
      label5.Visible = False
      label4.Visible = False
    End With

    ' The value is the number of visible plot rows that hidePlots hides from the top, which is how
    ' the plot list scrolls; LargeChange 1 makes Maximum reachable, and GetData widens Maximum to
    ' 8 plus the injector and coil counts.
    With VScrollBar1
      .Minimum = 0
      .Maximum = 15
      .SmallChange = 1
      .LargeChange = 1
      .Value = 0
    End With


    ' Row 0 is the header and row k+1 names channel k of graphData.yRaw: rows 1 to 6 are trigger
    ' and sync signals, rows 7 to 14 injectors 1 to 8, rows 15 to 22 coils 1 to 8, row 23 the
    ' tooth count and row 24 RPM.
    With Grid
      .RowCount = 25
      .ColumnCount = 3
      .Item(0, 0).Value = "Signal"
      .Item(1, 0).Value = "Cursor" & vbCrLf & "A"
      .Item(1, 0).Style.WrapMode = DataGridViewTriState.True
      .Item(2, 0).Value = "Cursor" & vbCrLf & "B"
      .Item(2, 0).Style.WrapMode = DataGridViewTriState.True
      .Item(0, 1).Value = "Trigger" & vbCrLf & "Analog"
      .Item(0, 1).Style.WrapMode = DataGridViewTriState.True
      .Item(0, 2).Value = "Trigger"
      .Item(0, 3).Value = "Trigger Error"
      .Item(0, 4).Value = "Sync" & vbCrLf & "Analog"
      .Item(0, 4).Style.WrapMode = DataGridViewTriState.True
      .Item(0, 5).Value = "Sync"
      .Item(0, 6).Value = "Sync Error"

      .Item(0, 7).Value = "Injector #1"
      .Item(0, 8).Value = "Injector #2"
      .Item(0, 9).Value = "Injector #3"
      .Item(0, 10).Value = "Injector #4"
      .Item(0, 11).Value = "Injector #5"
      .Item(0, 12).Value = "Injector #6"
      .Item(0, 13).Value = "Injector #7"
      .Item(0, 14).Value = "Injector #8"

      .Item(0, 15).Value = "Coil #1"
      .Item(0, 16).Value = "Coil #2"
      .Item(0, 17).Value = "Coil #3"
      .Item(0, 18).Value = "Coil #4"
      .Item(0, 19).Value = "Coil #5"
      .Item(0, 20).Value = "Coil #6"
      .Item(0, 21).Value = "Coil #7"
      .Item(0, 22).Value = "Coil #8"

      .Item(0, 23).Value = "Trigger" & vbCrLf & "Tooth"
      .Item(0, 23).Style.WrapMode = DataGridViewTriState.True
      .Item(0, 24).Value = "RPM"
      .Item(0, 24).Style.WrapMode = DataGridViewTriState.True

      ' Selection colours are set equal to the normal colours so that clicking a cell shows no
      ' highlight over the plot labels.
      For j As Integer = 0 To 2
        For i = 0 To .RowCount - 1
          .Item(j, i).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
          .Item(j, i).Style.ForeColor = gridColor
          .Item(j, i).Style.BackColor = gridBackgroundColor
          .Item(j, i).Style.Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Bold)

          .Item(j, i).Style.SelectionBackColor = .Item(j, i).Style.BackColor
          .Item(j, i).Style.SelectionForeColor = .Item(j, i).Style.ForeColor
        Next
      Next
      ' The cursor column headers take the same colours as the cursor pens, linking each column to
      ' its line on the plot.
      .Item(2, 0).Style.ForeColor = cursorBColor
      .Item(2, 0).Style.SelectionForeColor = cursorBColor

      .Item(1, 0).Style.ForeColor = cursorAColor
      .Item(1, 0).Style.SelectionForeColor = cursorAColor

      ' Fixes the row heights of the taller analog strips before the first layout pass.
      setupPlots()

    End With

    ' The panels keep the original window colour, and only then does the form background turn
    ' black, so the exposed form area where DrawGraph paints the traces is black.
    TopPanel.BackColor = Me.BackColor
    LeftPanel.BackColor = Me.BackColor
    RightPanel.BackColor = Me.BackColor
    FillPanel.BackColor = Me.BackColor
    Me.BackColor = plotBackgroundColor

    ' With all counts at zero, hidePlots hides the sync, injector and coil rows until a capture or
    ' file provides real counts.
    mySyncSensorType = 0
    myNumberOfCoils = 0
    myNumberOfInjectors = 0

    ' Sizes every graphData array from triggerDiagnosticsTmpArray, which LoadDebugData and
    ' readTheData later depend on.
    LoadGraphicsData()

  End Sub

  ''' <summary>
  ''' Rows 1, 23 and 24 get tall strips for the analog and tooth plots while rows 2 and 3 get 30
  ''' pixels; hidePlots then sets the sync, injector and coil rows according to the capture.
  ''' </summary>
  Private Sub setupPlots()
    With Grid
      .Columns(0).Width = 85 ' text name column width
      .Columns(1).Width = 50 ' cursor A column width
      .Rows(0).Height = 30
      .Rows(1).Height = 90 'plot height includes gridlines
      .Rows(2).Height = 30
      .Rows(3).Height = 30
      .Rows(23).Height = 90 'plot height includes gridlines
      .Rows(24).Height = 60 'plot height includes gridlines

    End With

    hidePlots()
  End Sub

  ''' <summary>
  ''' Recomputes row visibility from scratch on every call: all rows are shown first, then the sync,
  ''' unused or hidden injector and coil rows are removed, then the scroll offset hides rows from
  ''' the top, and finally the header row goes when no plot row is left.
  ''' </summary>
  Private Sub hidePlots()
    Dim j As Integer
    Dim i As Integer
    Dim k As Integer
    Dim l As Integer
    Dim m As Integer
    Dim n As Integer
    Dim p As Integer


    With Grid

      ' make all the Rows visible
      For j = 0 To .RowCount - 1
        .Rows(j).Visible = True
      Next

      ' if there is no cam sync, then don't show cam related Rows
      If mySyncSensorType = 0 Then
        .Rows(4).Visible = False
        ' Hidden rows also get their least height (a row is never lower), because ScalePlot reads row heights without checking
        ' visibility.
        .Rows(4).Height = .Rows(4).MinimumHeight 'turn off row
        .Rows(5).Visible = False
        .Rows(5).Height = .Rows(5).MinimumHeight 'turn off row
        .Rows(6).Visible = False
        .Rows(6).Height = .Rows(6).MinimumHeight 'turn off row
      Else
        .Rows(4).Visible = True
        .Rows(4).Height = 90 'plot height includes gridlines
        .Rows(5).Visible = True
        .Rows(5).Height = 30
        .Rows(6).Visible = True
        .Rows(6).Height = 30
      End If

      ' Injector i sits in row 6+i, which displays channel 5+i; with 4 injectors, rows 7 to 10
      ' follow the hide menu and rows 11 to 14 are hidden by the next loop.
      For i = 1 To myNumberOfInjectors
        If menuHideInjectors.Checked = True Then
          .Rows(6 + i).Visible = False
          .Rows(6 + i).Height = .Rows(6 + i).MinimumHeight 'turn off row
        Else
          .Rows(6 + i).Visible = True
          .Rows(6 + i).Height = 30
        End If

      Next

      For k = (myNumberOfInjectors + 1) To 8
        .Rows(6 + k).Visible = False
        .Rows(6 + k).Height = .Rows(6 + k).MinimumHeight 'turn off row
      Next

      ' Coil l sits in row 14+l, which displays channel 13+l, following the same show or hide
      ' pattern as the injectors.
      For l = 1 To myNumberOfCoils
        If menuHideCoils.Checked = True Then
          .Rows(14 + l).Visible = False
          .Rows(14 + l).Height = .Rows(14 + l).MinimumHeight
        Else
          .Rows(14 + l).Visible = True
          .Rows(14 + l).Height = 30
        End If
      Next
      For m = myNumberOfCoils + 1 To 8
        .Rows(14 + m).Visible = False
        .Rows(14 + m).Height = .Rows(14 + m).MinimumHeight
      Next

      ' Scrolling works by hiding the first VScrollBar1.Value visible plot rows; with value 3 and
      ' rows 1 to 6 visible, rows 1, 2 and 3 are hidden. Row 0, the header, is never counted here.
      n = 0
      For i = 1 To .RowCount - 1
        If .Rows(i).Visible = True Then
          If n < VScrollBar1.Value Then
            .Rows(i).Visible = False
            n = n + 1
          End If
        End If
      Next

      ' Counts the plot rows still visible after scrolling, so the header row can be hidden when
      ' the scroll has hidden every plot.
      n = 0
      For i = 1 To .RowCount - 1
        If .Rows(i).Visible = True Then
          n = n + 1
        End If
      Next

      If .Rows(0).Visible = True Then
        If n = 0 Then
          .Rows(0).Visible = False
        End If
      End If

    End With

    ' On ignition-only systems the injector hide menus are removed, since no injector rows apply.
    If ignitionOnlyFlag = True Then
      menuHideInjectors.Visible = False
      menuHideInjectors1.Visible = False
    Else
      menuHideInjectors.Visible = True
      menuHideInjectors1.Visible = True
    End If
  End Sub

  ''' <summary>
  ''' Writes the capture in a binary layout that readTheData mirrors: a 4-byte header whose third
  ''' byte is the format version, the sync type and the injector and coil counts as bytes, deltaTime
  ''' as a Single, capturePulseWidth, the samples, the x array, the info string, deltaTime again,
  ''' zero padding, and then data appended by frmMain.SaveDataToFile.
  ''' </summary>
  Private Sub saveTheData()
    Dim aByte As Byte
    Dim anInt16 As UInt16
    Dim aFileInfo As FileInfo
    Dim aFileName As String
    Dim aBinaryWriter As BinaryWriter
    Dim i As Integer
    Dim j As Integer
    Dim k As Long
    Dim myFileLength As Long

    'get file name to save to
    Dim saveFileDialog1 As New SaveFileDialog()

    ' Set Filter Properties
    saveFileDialog1.InitialDirectory = directoryForPeDiag
    saveFileDialog1.Filter = "peDiag Files (*.peDiag)|*.peDiag|All Files (*.*)|*.*"
    saveFileDialog1.AddExtension = True
    If saveFileDialog1.ShowDialog(Me) = DialogResult.OK Then

      'if file exists, delete it
      If FileExists(saveFileDialog1.FileName) = True Then
        ' FileInfo.OpenWrite does not truncate an existing file, so the old file is deleted first
        ' to keep stale bytes from a longer earlier save out of the new file.
        File.Delete(saveFileDialog1.FileName)
      End If

      'create file
      aFileName = saveFileDialog1.FileName
      aFileInfo = New FileInfo(aFileName)
      ' Remembers the chosen folder so the next save or open dialog starts there.
      directoryForPeDiag = Path.GetDirectoryName(aFileName)
      aBinaryWriter = New BinaryWriter(aFileInfo.OpenWrite)

      Try

        'file header - first 4 characters in the file to identify the type of file
        'the last character reperesents the version of this file save format
        aByte = Asc("P")
        aBinaryWriter.Write(aByte)
        aByte = Asc("E")
        aBinaryWriter.Write(aByte)
        ' Version 3 tells readTheData that both deltaTime and the capturePulseWidth byte follow
        ' the three count bytes.
        aByte = 3
        aBinaryWriter.Write(aByte)
        aByte = 26
        aBinaryWriter.Write(aByte)

        aBinaryWriter.Write(mySyncSensorType)
        aBinaryWriter.Write(myNumberOfInjectors)
        aBinaryWriter.Write(myNumberOfCoils)
        aBinaryWriter.Write(deltaTime)

        aBinaryWriter.Write(capturePulseWidth)

        ' Each sample is written channel by channel: channels 0 and 3 as 4-byte Singles, channel
        ' 23 as a 2-byte UInt16 and the other 21 channels as single bytes, so one sample takes 31
        ' bytes and the x array adds 2 bytes more per sample.
        For i = 0 To UBound(graphData.yRaw, 1)
          For j = 0 To UBound(graphData.yRaw, 2)
            Select Case j
              Case 0, 3
                aBinaryWriter.Write(graphData.yRaw(i, j))
              Case 23
                ' CType rounds the Single and raises OverflowException outside the target type's
                ' range, which skips the rest of the write while the Finally block still disposes
                ' the writer.
                anInt16 = CType(graphData.yRaw(i, j), UInt16)
                aBinaryWriter.Write(anInt16)
              Case Else
                aByte = CType(graphData.yRaw(i, j), Byte)
                aBinaryWriter.Write(aByte)
            End Select
          Next
        Next

        'write X array data
        For j = 0 To UBound(graphData.xRaw)
          anInt16 = CType(graphData.xRaw(j), UInt16)
          aBinaryWriter.Write(anInt16)
        Next

        'write out info string
        aBinaryWriter.Write(If(infoText, ""))

        'write out delta time parameter so older versions will still work
        aBinaryWriter.Write(deltaTime)

        'pad the file out so that it is 40K or more
        myFileLength = aBinaryWriter.BaseStream.Length
        aByte = 0
        ' Pads with zero bytes until the stream reaches 40000 bytes; for a 35000-byte stream,
        ' bytes 35001 to 40000 are added. A stream already at or over 40000 gets no padding.
        For k = myFileLength + 1 To 40000
          aBinaryWriter.Write(aByte)
        Next

        'close file
        aBinaryWriter.Close()

      Finally
        If Not aBinaryWriter Is Nothing Then
          CType(aBinaryWriter, IDisposable).Dispose()
        End If
      End Try

      'save rpm data to the next file
      frmMain.SaveDataToFile(aFileName, True)
    End If 'if okay

  End Sub


  Private Sub saveButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
    saveTheData()
  End Sub

  ''' <summary>
  ''' Builds infoText only while ecuOnline is True, from the live engine and real-time settings
  ''' rather than from the capture, and sets it empty otherwise; padEnd widths of 36, 25 and 30
  ''' characters keep the fields of each section in aligned columns in label3's fixed-width font.
  ''' </summary>
  Private Sub createInfoText()
    Dim blanks As String = "      "
    Dim s1, s2, s3, s4 As String
    Dim i As Integer
    Dim k As Integer
    Dim aByte As Byte
    Dim aDouble As Double
    Dim aNumber As Integer
    Dim aStringArray() As String


    If ecuOnline = True Then
      s1 = ""

      s1 = s1 & "Version: " & p1VersionString
      If singleProcessorFlag = True Then
        s1 = s1 & " SP "
      End If

      s1 = s1 & "   Serial Number: " + myMacAddressNoDashes
      s1 = s1 & "   IP Address: " + myIpAddress

      'Zero RPM Sample Rate
      s1 = s1 & "   Zero RPM Sample Rate"
      ' A lower rate number reads as a higher rate: 0 is High, 1 Medium and 2 Low, and any other
      ' value adds only the heading.
      Select Case zeroRpmSampleRate
        Case 2
          s1 += " Low"
        Case 1
          s1 += " Medium"
        Case 0
          s1 += " High"
      End Select

      'Valid RPM Sample Rate
      s1 = s1 & "   Valid RPM Sample Rate"
      Select Case validRpmSampleRate
        Case 2
          s1 += " Low"
        Case 1
          s1 += " Medium"
        Case 0
          s1 += " High"
      End Select

      s1 = s1 & vbCrLf & vbCrLf

      'Trigger Sensor 
      s1 = s1 & padEnd("Trigger Sensor: " & triggerSensorTypeArray(engineData.triggerSensorType), 36)

      'Trigger Wheel Type
      s1 = s1 & padEnd(triggerWheelTypeArray(engineData.triggerWheelType), 25)

      ' Sensor type 0 reports peak tracking and zero crossing settings, and every other trigger
      ' sensor type reports only its edge setting.
      If engineData.triggerSensorType = 0 Then
        If engineData.triggerPeakType > 0 Then
          s1 = s1 & padEnd("Peak Track Low Checked", 30)
        Else
          s1 = s1 & padEnd("Peak Track Low NOT Checked", 30)
        End If
        If engineData.triggerPolarityType > 0 Then
          s1 = s1 & "Positive Going Zero Crossing Checked"
        Else
          s1 = s1 & "Positive Going Zero Crossing NOT Checked"
        End If

      Else
        If engineData.triggerPolarityType > 0 Then
          s1 = s1 & "Rising Edge Checked"
        Else
          s1 = s1 & "Rising Edge NOT Checked"
        End If
      End If

      ' Gap sensitivity applies to the two missing-tooth wheels only; a sensitivity value matching
      ' none of the four constants adds no text.
      If engineData.triggerWheelType = CRANK_WHEEL_TYPE_12_1 Or engineData.triggerWheelType = CRANK_WHEEL_TYPE_36_1 Then
        aByte = engineData.missingToothSensitivityType

        If aByte = MISSING_TOOTH_SENSITIVITY_NORMAL Then
          s1 += "  Gap Sensitivity Normal Level"
        ElseIf aByte = MISSING_TOOTH_SENSITIVITY_LOW_1 Then
          s1 += "  Gap Sensitivity Low Level 1"
        ElseIf aByte = MISSING_TOOTH_SENSITIVITY_LOW_2 Then
          s1 += "  Gap Sensitivity Low Level 2"
        ElseIf aByte = MISSING_TOOTH_SENSITIVITY_HIGH Then
          s1 += "  Gap Sensitivity High Level"
        End If

      End If

      s1 = s1 & vbCrLf & vbCrLf
      '***********************************************************************
      'Sync Sensor 
      s1 = s1 & padEnd("Sync Sensor: " & syncSensorTypeArray(engineData.syncSensorType), 36)

      ' Sync type 0 prints only the sensor name; type 4 skips the pulse count text and prints
      ' channel, RPM, delta and percent instead, with delta divided by 1000 and percent by 10, so
      ' 1500 shows as "Delta 1.50" and 125 as "Percent 12.5".
      If engineData.syncSensorType <> 0 Then

        If engineData.syncSensorType <> 4 Then
          s1 = s1 & padEnd(syncPulsesArray(engineData.syncPulsesType), 25)
        End If

        If engineData.syncSensorType = 1 Then
          If engineData.syncPeakType > 0 Then
            s1 = s1 & padEnd("Peak Track Low Checked", 30)
          Else
            s1 = s1 & padEnd("Peak Track Low NOT Checked", 30)
          End If
          If engineData.syncPolarityType > 0 Then
            s1 = s1 & padEnd("Positive Going Zero Crossing Checked", 45)
          Else
            s1 = s1 & padEnd("Positive Going Zero Crossing NOT Checked", 45)
          End If

        ElseIf engineData.syncSensorType = 4 Then
          'if using pulse 2 sync, then add extra text
          If engineData.pulse2syncChannel = 0 Then
            s1 = s1 & padEnd("Channel MAP", 25)
          Else
            ' A channel value of 0 means MAP, so the named channels are stored from index 0 and
            ' the stored value is reduced by one; channel 3 reads analogChannelName(2).
            s1 = s1 & padEnd("Channel" & engineData.analogChannelName(engineData.pulse2syncChannel - 1).nameString, 25)
          End If

          s1 = s1 & padEnd("RPM " & engineData.pulse2SyncRpm.ToString("F0"), 30)
          s1 = s1 & padEnd("Delta " & (engineData.pulse2SyncDelta / 1000).ToString("F2"), 25)
          s1 = s1 & padEnd("Percent " & (engineData.pulse2SyncPercent / 10).ToString("F1"), 25)

        Else
          If engineData.syncPolarityType > 0 Then
            s1 = s1 & padEnd("Rising Edge Checked", 30)
          Else
            s1 = s1 & padEnd("Rising Edge NOT Checked", 30)
          End If
        End If


        ' With run-2-sync disabled the sync tooth is listed, except for sync type 4, which reports
        ' its own RPM above.
        If engineData.run2SyncEnable = 0 Then
          If engineData.syncSensorType <> 4 Then
            s1 = s1 & "Sync Tooth " & CStr(engineData.syncTooth)
          End If
        Else
          s1 = s1 & "Run-2-Sync Rpm " & engineData.pulse2SyncRpm.ToString("F0")
        End If
      End If
      '***********************************************************************
      s1 = s1 & vbCrLf & vbCrLf

      s1 = s1 & padEnd("Fuel Type: " & injectionTypeArray(engineData.injectionType), 36)

      'Open Time
      s1 = s1 & padEnd("Open Time " & realTimeData.fuel.cal.ToString("F2"), 25)

      'Fuel Angle
      s1 = s1 & padEnd("Fuel Angle " & realTimeData.fuelAngle.ToString("F1"), 30)


      'part of status string (low priority, medium priority, etc
      computeFuelStatusString()
      s2 = fuelStatusString

      ' InStr returns the match position, and any non-zero position counts as True, so a
      ' multi-line status string starts on a new line while a single-line one continues the
      ' current line.
      If InStr(s2, vbCrLf) Then
        s1 = s1 & vbCrLf & s2
      Else
        s1 = s1 & s2
      End If

      s1 = s1 & vbCrLf & vbCrLf 'leave a blank line

      s1 = s1 & padEnd("Ignition Type: " & ignitionTypeArray(engineData.ignitionType), 36)

      'Ignition Angle
      s1 = s1 & padEnd("Angle " & realTimeData.ignition.cal.ToString("F1"), 25)

      'Charge Time
      s1 = s1 & padEnd("Charge Time " & (realTimeData.chargeTime / 100).ToString("F2"), 30)

      If engineData.smartCoilEnable > 0 Then
        'Smart Coils
        s1 = s1 & "Smart Coils     "
      End If
      s2 = computeIgnitionStatusString()
      If InStr(s2, vbCrLf) Then
        s1 = s1 & vbCrLf & s2
      Else
        s1 = s1 & s2
      End If
      'preparing data for phase 2.   Used to be injector data, but now its cyl data
      s1 = s1 & vbCrLf & vbCrLf
      ' Sets numberOfCoilsAndInjectors, which bounds the tooth and angle columns built below, each
      ' padded to 5 characters.
      computeNumberOfCoilsAndInjectors()
      s2 = "TDC Tooth:    "
      s3 = "TDC Angle:    "

      For i = 0 To numberOfCoilsAndInjectors - 1
        s2 = s2 & pad(CStr(engineData.cylinderTooth(i)), 5)
        s3 = s3 & pad(CStr(engineData.cylinderOffsetAngle(i)), 5)
      Next

      s1 = s1 & vbCrLf & s2 & vbCrLf & s3

      ' The cylinder order is listed only for wasted spark in the cycle reference frame, and
      ' covers half of the cylinders; with 8 cylinders, entries 0 to 3 are printed.
      If engineData.referenceFrame = REFERENCE_FRAME_CYCLE And engineData.ignitionType = IGNITION_SYSTEM_TYPE_WASTED_SPARK Then
        s1 = s1 + vbCrLf + "CylinderOrder:"
        For i = 0 To numberOfCoilsAndInjectors \ 2 - 1
          s1 = s1 + "   " + hex1(engineData.cylinderOrder(i))
          Debug.Print(hex1(engineData.cylinderOrder(i)))
        Next i
      End If

      infoText = s1
    Else
      infoText = ""
    End If

  End Sub

  ''' <summary>
  ''' Mirrors saveTheData: the header is checked, the version byte decides which optional fields
  ''' follow, and the sample loops reuse the sizes of the arrays already allocated, so a file only
  ''' reads correctly when it was written with the same sample count and 24 channels.
  ''' </summary>
  Private Sub readTheData()
    Dim i As Integer
    Dim j As Integer
    Dim m As Integer
    Dim myString As String
    Dim tmpInt16 As Int16
    Dim tmpByte(3) As Byte
    Dim myFileVersion As Integer
    Dim okayFlag As Boolean
    Dim openFileDialog1 As New OpenFileDialog()

    'get data from peDiag file

    menuCapturePW.Checked = False
    capturePulseWidth = 0

    okayFlag = True
    'get file name to open
    ' Set Filter Properties
    openFileDialog1.InitialDirectory = directoryForPeDiag
    openFileDialog1.Filter = "peDiag Files (*.peDiag)|*.peDiag|All Files (*.*)|*.*"


    If openFileDialog1.ShowDialog(Me) = DialogResult.OK Then
      Dim aFileInfo As FileInfo
      Dim aFileName As String
      Dim aBinaryReader As BinaryReader

      aFileName = openFileDialog1.FileName

      'create file
      aFileInfo = New FileInfo(aFileName)
      directoryForPeDiag = Path.GetDirectoryName(aFileName)
      aBinaryReader = New BinaryReader(aFileInfo.OpenRead)

      Try
        For i = 0 To 3
          tmpByte(i) = aBinaryReader.ReadByte
        Next

        ' Bytes 0, 1 and 3 identify the file type and byte 2 is only the version; any other first
        ' bytes leave okayFlag False and end in the version message.
        If tmpByte(0) = Asc("P") And tmpByte(1) = Asc("E") And tmpByte(3) = 26 Then
          mySyncSensorType = aBinaryReader.ReadByte
          myNumberOfInjectors = aBinaryReader.ReadByte
          myNumberOfCoils = aBinaryReader.ReadByte
          ' Versions 2 and 3 carry a deltaTime; any other version gets 1, so intervals are shown
          ' in samples.
          If tmpByte(2) = 2 Or tmpByte(2) = 3 Then
            deltaTime = aBinaryReader.ReadSingle
            If tmpByte(2) = 3 Then
              capturePulseWidth = aBinaryReader.ReadByte
              If capturePulseWidth > 0 Then
                menuCapturePW.Checked = True
              End If
            End If
          Else
            deltaTime = 1
          End If

          For i = 0 To UBound(graphData.yRaw, 1)
            For j = 0 To UBound(graphData.yRaw, 2)
              ' Channel widths must match saveTheData exactly: 0 and 3 as Singles, 23 as a UInt16
              ' and all others as bytes, or every later field is read from the wrong offset.
              If (j = 0) Or (j = 3) Then
                graphData.yRaw(i, j) = aBinaryReader.ReadSingle
              ElseIf j = 23 Then
                graphData.yRaw(i, j) = aBinaryReader.ReadUInt16
              Else
                graphData.yRaw(i, j) = aBinaryReader.ReadByte
              End If
            Next
          Next

          'read X array data
          For j = 0 To UBound(graphData.xRaw)
            graphData.xRaw(j) = aBinaryReader.ReadUInt16
          Next

          'read string, if available
          Try
            myString = (aBinaryReader.ReadString)
          Catch
            myString = ""
          End Try

          'close file
          aBinaryReader.Close()

          infoText = myString

          label3.Text = infoText & vbCrLf & vbCrLf & "File: " & aFileName
        Else
          okayFlag = False
        End If

      Finally
        If Not aBinaryReader Is Nothing Then
          CType(aBinaryReader, IDisposable).Dispose()
        End If
      End Try


      'If file okay, then read the saved rpm values
      If okayFlag = True Then
        ' Rows are laid out from the counts just read; the view then shows the whole capture with
        ' the cursors at 5/16 and 11/16 of its length, so a last index of 2000 puts A at 625 and B
        ' at 1375.
        hidePlots()
        graphData.indexMin = 0
        graphData.indexMax = UBound(graphData.xData, 1)
        graphData.cursorAIndex = CInt(graphData.indexMax * 5 / 16)
        graphData.cursorBIndex = CInt(graphData.indexMax * 11 / 16)
        graphData.indexOffset = 0
        reDrawGraph()

        ' Super users also load the ECU data stored past the first 40000 bytes, after the status
        ' is switched offline so nothing is read from a live unit.
        If superUserFlag = True Then
          'ecu offline, so read data
          frmGlobal.ecuOnline = False
          frmMain.UpdateStatusBar()
          okayFlag = frmMain.ReadDataFromFile(aFileName, 0, 40000)
          If okayFlag = True Then
            frmMain.myMsgBox("ECU Data has been read from the peDiag file!", myMsgBoxType.Ok)
          Else
            frmMain.myMsgBox("An error occured while reading ECU Data from the peDiag file!", myMsgBoxType.Ok)
          End If
        End If

      Else
        frmMain.myMsgBox("Invalid peDiag file version. Please try v3.02.11", myMsgBoxType.Ok)
      End If

    End If    ' Dialog

  End Sub

  Private Sub readButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs)

    readTheData()
  End Sub
  ''' <summary>
  ''' Writes one CSV line per sample: time in seconds as sample index times deltaTime divided by
  ''' 1000, then the trigger and sync analog values (channels 0 and 3) with two decimals; with
  ''' deltaTime 0.5, sample 3 is at 0.0015 s, and with deltaTime 1 the time column is the sample
  ''' index divided by 1000.
  ''' </summary>
  Private Sub extractTheData()
    Dim myString As String
    Dim fileName As String
    Dim i As Integer

    'get file name to save to
    Dim saveFileDialog1 As New SaveFileDialog()

    ' Set Filter Properties
    saveFileDialog1.InitialDirectory = directoryForCsv
    saveFileDialog1.Filter = "csv Files (*.csv)|*.csv|All Files (*.*)|*.*"
    Dim theTime As Single


    If saveFileDialog1.ShowDialog(Me) = DialogResult.OK Then
      fileName = saveFileDialog1.FileName
      directoryForCsv = System.IO.Path.GetDirectoryName(fileName)
      Using sw As New System.IO.StreamWriter(fileName)
        sw.WriteLine("Time (sec),Trigger (crank),Sync (cam)")
        For i = 0 To UBound(graphData.yRaw, 1)
          theTime = i * deltaTime / 1000.0!
          myString = theTime.ToString("F4") & ", " & graphData.yRaw(i, 0).ToString("F2") & ", " & graphData.yRaw(i, 3).ToString("F2")
          sw.WriteLine(myString)
        Next

        sw.Close()
        frmMain.myMsgBox("Done!", myMsgBoxType.Ok)
      End Using
    End If


  End Sub

  Private Sub extractButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs)

    extractTheData()
  End Sub
  'Button event to handle redraw
  Private Sub redrawButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
    reDrawGraph()
  End Sub
  'Button event to handle zoom in 
  Private Sub zoomButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
    'zoom in on the selected section
    'set new index limits in graphData
    zoom()
  End Sub
  ''' <summary>
  ''' Sets the window to the span between the cursors plus 2 percent of that span on each side,
  ''' whichever cursor is on the left, then clamps it to the array bounds.
  ''' </summary>
  Private Sub zoom()
    Dim myInterval As Single
    Dim newIndexMin As Integer
    Dim newIndexMax As Integer

    ' The interval is negative when A is left of B; with A=500 and B=600 it is -2, so the window
    ' becomes 498..602, and swapping the cursors gives +2 and the same window.
    myInterval = CSng((graphData.cursorAIndex - graphData.cursorBIndex) / 50)
    If graphData.cursorAIndex < graphData.cursorBIndex Then
      newIndexMin = CInt(graphData.cursorAIndex + myInterval)
      newIndexMax = CInt(graphData.cursorBIndex - myInterval)
    Else
      newIndexMin = CInt(graphData.cursorBIndex - myInterval)
      newIndexMax = CInt(graphData.cursorAIndex + myInterval)
    End If
    If newIndexMin < LBound(graphData.xData, 1) Then newIndexMin = LBound(graphData.xData, 1)
    If newIndexMax > UBound(graphData.xData, 1) Then newIndexMax = UBound(graphData.xData, 1)


    graphData.indexMin = newIndexMin
    graphData.indexMax = newIndexMax
    reDrawGraph()

  End Sub

  'Button event to handle zoom out
  Private Sub unZoomButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
    unZoom()

  End Sub
  ''' <summary>
  ''' Widens the window by half its width on each side, at least 10 samples each, and clamps it to
  ''' the array; a window of 498..602 (width 104) grows by 52 to 446..654.
  ''' </summary>
  Private Sub unZoom()
    Dim myInterval As Integer
    Dim yMin As Integer
    Dim yMax As Integer

    yMin = LBound(graphData.xData, 1)
    yMax = UBound(graphData.xData, 1)

    myInterval = CInt((graphData.indexMax - graphData.indexMin) / 2)
    If myInterval < 10 Then myInterval = 10

    graphData.indexMax = graphData.indexMax + myInterval
    If graphData.indexMax > yMax Then graphData.indexMax = yMax

    graphData.indexMin = graphData.indexMin - myInterval
    If graphData.indexMin < yMin Then graphData.indexMin = yMin
    reDrawGraph()

  End Sub

  ''' <summary>
  ''' Reads 18 banks, trying sub-banks 0 to 7 of each until frmEthernet.GetDiagnosticsP1 reports
  ''' data; if a bank yields nothing after 8 tries the result turns False and the remaining banks
  ''' are skipped, though the loop still runs through them.
  ''' </summary>
  Private Function GetDataPulseToSync() As Boolean
    Dim retVal As Boolean
    Dim doneFlag As Boolean
    Dim dataFlag As Boolean
    Dim i As Integer
    Dim j As Integer

    'return value
    retVal = True

    'loop once for each bank of returned values
    For j = 0 To 17
      'for each bank, look for next piece of data
      i = 0 'start fresh with sub-bank 0
      doneFlag = False 'not done
      If retVal = True Then
        While doneFlag = False
          'get data starting with bank j, sub-bank i
          dataFlag = frmEthernet.GetDiagnosticsP1(CType(j, Byte), CType(i, Byte))
          If dataFlag Then 'if data received, then this bank is done
            doneFlag = True
          Else 'no more data
            'go to next sub-bank
            i += 1
            If i = 8 Then 'no more banks
              retVal = False
              doneFlag = True
            End If
          End If
        End While
      End If
    Next

    Return retVal
  End Function

  ''' <summary>
  ''' Runs a full fetch: pauses frmMain's timer, starts a capture unless one was armed, waits for it
  ''' to fill, reads 18 banks with up to 8 tries each, stops the capture, decodes the samples and
  ''' resets the view to the whole record; on any failure it shows a data error and keeps the old
  ''' display.
  ''' </summary>
  Private Sub GetData()
    Dim j As Integer
    Dim i As Integer
    Dim validData As Boolean
    Dim dataOK As Boolean

    'turn off ECU update code while we wait up to 5 seconds to get the data
    'this allows code in frmMain_Timer that gets rpm and other data from the p1 to be bypassed
    'this is important as the trigger diagnostics data stored in the p1 can take 3 seconds to read
    frmMain.Timer1.Enabled = False
    frmMain.Cursor = Cursors.WaitCursor
    ' An armed trigger has already started its capture from the menu handler, so only an unarmed
    ' fetch starts one here.
    If armedType = ARMED_TYPE_NONE Then
      Dim hiresDataFlag As Boolean

      If capturePulseWidth = 0 Then
        hiresDataFlag = False
      Else
        hiresDataFlag = True
      End If

      frmEthernet.StartDiagnostics(validRpmSampleRate, zeroRpmSampleRate, ARMED_TYPE_NONE, hiresDataFlag)

    End If

    ' Scrolls the plot list back to the top so the new capture starts with its first rows visible.
    VScrollBar1.Value = 0

    ' setup wait for delay
    If realTimeData.rpm.cal < 500 Then
      Timer3.Interval = 3000
      If realTimeData.rpm.cal < 200 Then
        Timer3.Interval = 4000
      End If
    Else
      Timer3.Interval = 2000
    End If
    Timer3.Enabled = True

    'wait for delay at low rpm.  Used when new data is available
    waitForDelayFlag = False
    ' Application.DoEvents keeps the window responsive during the wait, which also means other
    ' menu handlers and timer ticks can run while this loop is still waiting.
    While waitForDelayFlag = False
      Application.DoEvents()
    End While

    'generate infoText
    createInfoText()
    label3.Text = infoText

    'try to get all of the trigger diagnostic data
    dataOK = True
    'on failure loop, reinitialize data transfer
    Dim retry As Integer = 0
    ' The retry count doubles as the offset passed to GetDiagnostics, so each failed call asks for
    ' the next offset; 8 failures in a bank mark the fetch as failed and the later banks are
    ' skipped.
    For j = 0 To 17
      retry = 0
      validData = False
      If dataOK = True Then
        While validData = False

          validData = frmEthernet.GetDiagnostics(CType(j, Byte), CType(retry, Byte))
          'GetDiagnostics peels off one line of data

          'The main loop walks through each line of data to retrieve all lines of data 
          'GetDiagnostics(line, offSet)

          'This basically returns the big trigger diagnostics array, wrapped around itself to make the life of the ECUs easier (predictable packet sizes)

          'GetDiagnostics(0,0) peels off line 0 with offset 0
          'Then GetDiagnostics(0,1) peels off the line with offset 1
          'This continues on until line 0 is finished, then goes to GetDiagnostics(1,0), etc.

          'GetDiagnostic code decides when a line is finished or not.

          If validData = True Then 'if valid return, then process data bank
          Else 'if invalid return, call again and increment offset
            retry += 1
            If retry = 8 Then
              dataOK = False
              validData = True
            End If
          End If

        End While
      End If
    Next

    If dataOK = True Then
      'not a single processor, so try to fetch pulse-2-sync data if this is a corner condition
      If engineData.syncSensorType = 4 And singleProcessorFlag = False Then
        dataOK = GetDataPulseToSync()
      End If
    End If

    If dataOK = True Then
      frmEthernet.StopDiagnostics()

      ' Spreads the total sample time over the sample intervals; a total of 1000 with a last index
      ' of 2000 gives 0.5 per sample.
      deltaTime = triggerDiagnosticsSampleTime / UBound(graphData.xData, 1)
    End If

    If dataOK = True Then

      'unwrap string
      If armedType <> ARMED_TYPE_NONE Then
        frmEthernet.unWrapDiagnosticsArray()

      End If
      frmEthernet.fixDiagnosticsArray()
      ' Snapshots the layout with the capture, so later changes to the engine settings do not
      ' change how this record is shown or saved.
      mySyncSensorType = engineData.syncSensorType
      myNumberOfCoils = realTimeData.numberOfCoils
      myNumberOfInjectors = realTimeData.numberOfInjectors
      VScrollBar1.Maximum = 8 + (myNumberOfCoils + myNumberOfInjectors)
      ' LoadGraphicsData reallocates the arrays without keeping old contents, so the previous
      ' capture is discarded at this point.
      LoadGraphicsData()
      graphData.indexMin = 0
      graphData.indexMax = UBound(graphData.xData, 1)
      graphData.cursorAIndex = CInt(graphData.indexMax * 5 / 16)
      graphData.cursorBIndex = CInt(graphData.indexMax * 11 / 16)
      graphData.indexOffset = 0

      reDrawGraph()

      'reenable mouse pointer and screen updates
      frmMain.Cursor = Cursors.Default

    Else ' dataOK = false
      ' reenable mouse pointer and screen updates
      frmMain.Cursor = Cursors.Default
      ' Stops this form's own repeat timer so a failing fetch is not retried on every tick.
      Timer1.Enabled = False
      frmMain.Cursor = Cursors.Default
      frmMain.myMsgBox("Data Error", myMsgBoxType.Critical)
    End If

    'restore ECU updates
    frmMain.Timer1.Enabled = True

  End Sub
  ''' <summary>
  ''' The Get button stays disabled while GetData runs and for 3 s afterwards; Timer2_Tick enables
  ''' it again and refreshes the arm state.
  ''' </summary>
  Private Sub getTheData()
    getButton.Enabled = False
    GetData()
    'wait for time delay
    Timer2.Interval = 3000
    Timer2.Enabled = True
  End Sub

  Private Sub getButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
    getTheData()
  End Sub

  Private Sub Timer3_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer3.Tick

    ' Disabling first makes Timer3 a one-shot delay that releases the wait loop in GetData.
    Timer3.Enabled = False
    waitForDelayFlag = True
  End Sub
  ''' <summary>
  ''' One-shot end of the post-fetch delay: re-enables fetching and redraws the arm label and
  ''' button.
  ''' </summary>
  Private Sub Timer2_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer2.Tick
    Timer2.Enabled = False
    getButton.Enabled = True
    updateArmButton()

  End Sub

  ''' <summary>
  ''' Saved bounds are applied only while the window is in the normal state, then the saved window
  ''' state is applied, so a maximised window keeps its normal-state size for later.
  ''' </summary>
  Public Sub SetupWindow()

    frmGlobal.saveWindow(windowNumber).open = True
    If Me.WindowState = FormWindowState.Normal Then
      Me.Top = frmGlobal.saveWindow(windowNumber).top
      Me.Left = frmGlobal.saveWindow(windowNumber).left
      Me.Width = frmGlobal.saveWindow(windowNumber).width
      Me.Height = frmGlobal.saveWindow(windowNumber).height
    End If
    Me.WindowState = CType(frmGlobal.saveWindow(windowNumber).windowState, System.Windows.Forms.FormWindowState)

    drawGraphFlag = True
    Me.Visible = True


  End Sub

  ''' <summary>
  ''' Bounds are saved only in the normal state, so a maximised or minimised size never overwrites
  ''' the stored window position.
  ''' </summary>
  Public Sub SaveFormPosition()
    If Me.WindowState = FormWindowState.Normal Then
      frmGlobal.saveWindow(windowNumber).top = Me.Top
      frmGlobal.saveWindow(windowNumber).left = Me.Left
      frmGlobal.saveWindow(windowNumber).width = Me.Width
      frmGlobal.saveWindow(windowNumber).height = Me.Height
    End If

  End Sub

  ''' <summary>
  ''' A press within 5 pixels of cursor A grabs A, then one within 5 pixels of B grabs B, so A wins
  ''' when both are that close; any other press starts a pan from this x.
  ''' </summary>
  Private Sub PlotMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown

    mouseDownFlag = True
    If Math.Abs(e.X - cursorAx) < 5 Then
      moveCursorAFlag = True
    ElseIf Math.Abs(e.X - cursorBx) < 5 Then
      moveCursorBFlag = True
    Else
      movePlotFlag = True
      plotX1 = e.X
      panStart = e.X
    End If

  End Sub

  ''' <summary>
  ''' Dragging a cursor only repaints, using mouseX; panning converts each move into a window shift
  ''' and runs the full redraw, and any exception there resets indexOffset and redraws.
  ''' </summary>
  Private Sub PlotMouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
    If moveCursorAFlag = True Or moveCursorBFlag = True Then
      mouseX = e.X
      Me.Refresh() 'refresh graph screen
    End If

    'move the whole graph, using panning
    Try
      If movePlotFlag = True Then
        panDistance = e.X - panStart
        pan()
        panStart = e.X
        graphData.indexOffset = 0
        reDrawGraph()
      End If

    Catch
      graphData.indexOffset = 0
      reDrawGraph()
    End Try

  End Sub
  ''' <summary>
  ''' Converts the pixel drag into samples using the samples per pixel of the current view, with the
  ''' sign flipped so that dragging right shows earlier samples; a move that would push either end
  ''' past the array leaves the window unchanged.
  ''' </summary>
  Private Sub pan()
    Dim leftOver As Boolean
    Dim xMin As Long
    Dim xMax As Long
    Dim newIndexMin As Long
    Dim newIndexMax As Long
    Dim intervalSizeInSteps As Single

    xMin = LBound(graphData.xData, 1)
    xMax = UBound(graphData.xData, 1)


    ' With a window of 0..1000 and a frame 500 pixels wide this is 2 samples per pixel, so a
    ' 10-pixel drag to the right shifts both ends by -20.
    intervalSizeInSteps = (graphData.indexMax - graphData.indexMin) / graphData.frameWidth
    intervalSizeInSteps = -intervalSizeInSteps * panDistance

    'check memory bounds
    newIndexMin = CLng(graphData.indexMin + intervalSizeInSteps)
    newIndexMax = CLng(graphData.indexMax + intervalSizeInSteps)

    leftOver = False
    If newIndexMin < xMin Then
      leftOver = True
    End If
    If newIndexMax > xMax Then
      leftOver = True
    End If
    If leftOver = False Then 'if interval remains inside memory limits then keep it
      graphData.indexMin = newIndexMin
      graphData.indexMax = newIndexMax
    End If
  End Sub


  ''' <summary>
  ''' Dropping a cursor snaps it to the nearest sample through AdjustCursor; ending a pan folds
  ''' indexOffset into the window and clamps its ends to the array.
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
    If movePlotFlag = True Then
      movePlotFlag = False
      graphData.indexMin = graphData.indexMin + graphData.indexOffset
      graphData.indexMax = graphData.indexMax + graphData.indexOffset
      graphData.indexOffset = 0
      If graphData.indexMin < 0 Then graphData.indexMin = 0
      If graphData.indexMax > UBound(graphData.xData, 1) Then graphData.indexMax = UBound(graphData.xData, 1)

    End If

  End Sub
  'convert mouse click to grid point
  Private Sub AdjustCursor(ByVal index As Integer)
    ' Scans the visible window for two neighbouring samples whose pixel x values bracket the
    ' cursor's pixel x and takes the nearer of the two; a cursor left of or right of the window
    ' snaps to the window's first or last sample. Column 0 of xData is used because every channel
    ' shares the same x positions.
    Dim xCursor As Single
    Dim myIndexHolder As Integer  'index of last point less than cursorAx
    Dim myIndexStart As Integer
    Dim pointFound As Boolean
    Dim i As Integer
    Dim delta1 As Single
    Dim delta2 As Single


    'find mouse x value in the graphData xData array
    Select Case index
      Case 0
        xCursor = cursorAx
      Case 1
        xCursor = cursorBx
      Case Else
        xCursor = 0
        MsgBox("Unknown Cursor")
    End Select
    'init vars
    myIndexStart = graphData.indexMin
    'search for the interval that cursorAx sits on
    pointFound = False
    i = myIndexStart
    While i < graphData.indexMax And pointFound = False
      ' For neighbours at pixels 100 and 104 and a cursor at 103, delta1 is 3 and delta2 is 1, so
      ' the cursor snaps to the right-hand sample.
      If xCursor >= graphData.xData(i, 0) And xCursor < graphData.xData(i + 1, 0) Then
        pointFound = True
        myIndexHolder = i
      End If
      i = i + 1
    End While
    'find out if xCursor is closer to left edge or right edge
    If pointFound = True Then
      delta1 = Math.Abs(xCursor - graphData.xData(myIndexHolder, 0))
      delta2 = Math.Abs(xCursor - graphData.xData(myIndexHolder + 1, 0))
      If delta1 > delta2 Then
        myIndexHolder = myIndexHolder + 1
      End If

      Select Case index
        Case 0
          graphData.cursorAIndex = myIndexHolder
          updateText()
          Me.Refresh()
        Case 1
          graphData.cursorBIndex = myIndexHolder
          updateText()
          Me.Refresh()
      End Select
    Else 'if point not found, then it must be off one of the two edges

      If xCursor < graphData.xData(graphData.indexMin, 0) Then
        Select Case index
          Case 0
            graphData.cursorAIndex = graphData.indexMin
            updateText()
            Me.Refresh()
          Case 1
            graphData.cursorBIndex = graphData.indexMin
            updateText()
            Me.Refresh()
        End Select
      End If
      If xCursor > graphData.xData(graphData.indexMax, 0) Then
        Select Case index
          Case 0
            graphData.cursorAIndex = graphData.indexMax
            updateText()
            Me.Refresh()
          Case 1
            graphData.cursorBIndex = graphData.indexMax
            updateText()
            Me.Refresh()
        End Select
      End If
    End If
  End Sub
  Private Sub frmTriggerDiagnostics_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    Grid.ClearSelection()
  End Sub
  ''' <summary>
  ''' Lays out the panels, the row of top buttons, the Grid at a fixed width of 185 (85+50+50) and
  ''' FillPanel beneath it, then derives frameWidth, the pixel width left for the plots, which
  ''' ScalePlot and pan depend on.
  ''' </summary>
  Private Sub MoveGrid()
    Dim myWidth As Single
    Dim myHeight As Single
    Dim offset As Single
    Dim i As Integer

    With Grid
      If setupFinishedFlag = True Then

        'move panels to correct place
        TopPanel.Location = New Point(0, MenuStrip1.Bottom)
        ' TopPanel is given a height of 1, so the Grid starts just under the menu strip.
        TopPanel.Size = New Point(Me.ClientSize.Width, 1)

        LeftPanel.Location = New Point(0, TopPanel.Bottom)
        LeftPanel.Size = New Point(10, (Me.ClientSize.Height - TopPanel.Bottom))
        RightPanel.Location = New Point(Me.ClientSize.Width - VScrollBar1.Width - 4, TopPanel.Bottom)
        RightPanel.Size = New Point(30, (Me.ClientSize.Height - TopPanel.Bottom))
        myWidth = Me.ClientSize.Width - VScrollBar1.Width - 2
        VScrollBar1.Location = New Point(myWidth, TopPanel.Bottom)
        VScrollBar1.Height = (Me.ClientSize.Height - TopPanel.Bottom - 2)

        'place buttons
        Dim spacerX As Single
        Dim spacerY As Single
        Dim myButtonHeight As Single

        myButtonHeight = 100
        spacerX = 10
        spacerY = 10

        getButton.Location = New Point(CInt(spacerX), CInt(spacerY))
        armButton.Location = New Point(CInt(getButton.Right + spacerX), CInt(spacerY))
        redrawButton.Location = New Point(CInt(armButton.Right + spacerX), CInt(spacerY))
        zoomButton.Location = New Point(CInt(redrawButton.Right + spacerX), CInt(spacerY))
        unZoomButton.Location = New Point(CInt(zoomButton.Right + spacerX), CInt(spacerY))
        label4.Location = New Point(CInt(unZoomButton.Right + spacerX), CInt(spacerY + 2))
        saveButton.Location = New Point(CInt(label4.Right + spacerX), CInt(spacerY))
        readButton.Location = New Point(CInt(saveButton.Right + 10), CInt(spacerY))
        hideCheckBox(0).Location = New Point(CInt(readButton.Right + spacerX), 5)
        hideCheckBox(1).Location = New Point(CInt(readButton.Right + spacerX), 25)
        label5.Location = New Point(CInt(hideCheckBox(0).Right + 10), 5)
        extractButton.Location = New Point(CInt(label5.Right + 10), CInt(spacerY))
        'place Grid
        ' widen y-axis names section of grid
        With Grid
          .Location = New Point(10, TopPanel.Bottom)
          .Columns(0).Width = 85
          .Columns(1).Width = 50
          .Columns(2).Width = 50
          .Width = 185
          myHeight = 0
          For i = 0 To .RowCount - 1
            myHeight = myHeight + .Rows(i).Height
          Next
          .Height = CInt(myHeight)
        End With
        label3.Location = New Point(10, 10)
      End If

      ' This pass runs even before setup has finished, and sizes the Grid to its visible rows
      ' only, so hidden and scrolled rows leave no gap above FillPanel.
      myHeight = 0
      For i = 0 To Grid.RowCount - 1
        If Grid.Rows(i).Visible = True Then
          myHeight = myHeight + Grid.Rows(i).Height
        End If
      Next
      Grid.Height = CInt(myHeight)
      offset = Grid.Top + Grid.Height
      myWidth = Grid.Left
      FillPanel.Location = New Point(CInt(myWidth), CInt(offset))
      myWidth = RightPanel.Left - LeftPanel.Right
      myHeight = Me.ClientSize.Height - Grid.Bottom
      FillPanel.Size = New Point(CInt(myWidth), CInt(myHeight))

      'calculate graph area
      graphData.frameWidth = Me.ClientSize.Width - LeftPanel.Width - RightPanel.Width - Grid.Width
    End With

  End Sub

  Private Sub frmTriggerDiagnostics_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Resize
    reDrawGraph()
  End Sub

  Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
    SaveFormPosition()
  End Sub
  ''' <summary>
  ''' Draws a step trace: from each sample a horizontal line at its level to the next sample's x,
  ''' then a vertical line to the next level; the loop ends one sample early because each step reads
  ''' sample i+1.
  ''' </summary>
  Private Sub DrawDigitalGraph(ByVal e As Graphics, ByVal index As Integer)
    Dim i As Integer
    Dim indexMin As Integer
    Dim indexMax As Integer
    indexMin = graphData.indexMin + graphData.indexOffset
    indexMax = graphData.indexMax + graphData.indexOffset - 1


    For i = indexMin To indexMax
      'draw horizontal line and vertical line
      e.DrawLine(plotLinePen, graphData.xData(i, index), graphData.yData(i, index), graphData.xData(i + 1, index), graphData.yData(i, index))
      e.DrawLine(plotLinePen, graphData.xData(i + 1, index), graphData.yData(i, index), graphData.xData(i + 1, index), graphData.yData(i + 1, index))
    Next

  End Sub
  ''' <summary>
  ''' Draws straight segments between neighbouring samples, then rewrites the name cells of channels
  ''' 0, 3 and 23 with the window's max and min, which FindMaxMin must already have computed.
  ''' </summary>
  Private Sub DrawAnalogGraph(ByVal e As Graphics, ByVal index As Integer)
    Dim i As Integer
    Dim indexMin As Integer
    Dim indexMax As Integer
    indexMin = graphData.indexMin + graphData.indexOffset
    indexMax = graphData.indexMax + graphData.indexOffset - 1


    'draw lines
    For i = indexMin To indexMax
      e.DrawLine(plotLinePen, graphData.xData(i, index), graphData.yData(i, index), graphData.xData(i + 1, index), graphData.yData(i + 1, index))
    Next

    'do text
    If index = 0 Then
      Grid.Item(0, 1).Value = "Trigger" & vbCrLf & "Analog" & vbCrLf & "max= " & Format(graphData.yMax(0), "F2") & vbCrLf & "min= " & Format(graphData.yMin(0), "F2")
    End If
    If index = 3 Then
      If mySyncSensorType = 4 Then
        Grid.Item(0, 4).Value = "Pulse-2-Sync" & vbCrLf & "Analog" & vbCrLf & "max= " & Format(graphData.yMax(3), "F2") & vbCrLf & "min= " & Format(graphData.yMin(3), "F2")
      Else
        Grid.Item(0, 4).Value = "Sync" & vbCrLf & "Analog" & vbCrLf & "max= " & Format(graphData.yMax(3), "F2") & vbCrLf & "min= " & Format(graphData.yMin(3), "F2")
      End If
    End If
    If index = 23 Then
      ' Channel 23 is labelled TBT while capturePulseWidth is set, and RPM otherwise, with the
      ' same max and min values.
      If capturePulseWidth > 0 Then
        Grid.Item(0, 24).Value = "TBT" & vbCrLf & "max= " & Format(graphData.yMax(23), "F0") & vbCrLf & "min= " & Format(graphData.yMin(23), "F0")
      Else
        Grid.Item(0, 24).Value = "RPM" & vbCrLf & "max= " & Format(graphData.yMax(23), "F0") & vbCrLf & "min= " & Format(graphData.yMin(23), "F0")
      End If
    End If

  End Sub
  Private Sub frmTriggerDiagnostics_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
    DrawGraph(e.Graphics)
  End Sub
  ''' <summary>
  ''' Draws a dotted line under every visible row across the plot area, the traces of visible rows,
  ''' and each cursor that lies in the window; y2 ends as the bottom of the last visible row and
  ''' serves as the lower end of both cursor lines.
  ''' </summary>
  Private Sub DrawGraph(ByVal e As Graphics)
    Dim i As Integer
    Dim myWidth As Single
    Dim myHeight As Single
    Dim offset As Single
    Dim x1 As Single
    Dim x2 As Single
    Dim y1 As Single
    Dim y2 As Single

    If setupFinishedFlag = True Then
      ' The plot area starts 4 pixels right of the Grid's three columns, matching windowLeft in
      ' ScalePlot so the separators line up with the traces.
      x1 = Grid.Left + Grid.Columns(0).Width + Grid.Columns(1).Width + Grid.Columns(2).Width + 4
      x2 = x1 + graphData.frameWidth - 4  'for graph scroll bar, one char wide
      y1 = Grid.Top
      For i = 0 To Grid.RowCount - 1
        If Grid.Rows(i).Visible = True Then
          'draw minor tic only
          y1 = y1 + Grid.Rows(i).Height
          y2 = y1
          e.DrawLine(plotGridPen, CSng(x1), CSng(y1), CSng(x2), CSng(y2))

        End If
      Next


      'draw digital plots
      'draw analog plots
      If Grid.Rows(1).Visible = True Then DrawAnalogGraph(e, 0)
      If Grid.Rows(2).Visible = True Then DrawDigitalGraph(e, 1)
      If Grid.Rows(3).Visible = True Then DrawDigitalGraph(e, 2)
      If Grid.Rows(4).Visible = True Then DrawAnalogGraph(e, 3)
      If Grid.Rows(5).Visible = True Then DrawDigitalGraph(e, 4)
      If Grid.Rows(6).Visible = True Then DrawDigitalGraph(e, 5)

      If Grid.Rows(7).Visible = True Then DrawDigitalGraph(e, 6)
      If Grid.Rows(8).Visible = True Then DrawDigitalGraph(e, 7)
      If Grid.Rows(9).Visible = True Then DrawDigitalGraph(e, 8)
      If Grid.Rows(10).Visible = True Then DrawDigitalGraph(e, 9)
      If Grid.Rows(11).Visible = True Then DrawDigitalGraph(e, 10)
      If Grid.Rows(12).Visible = True Then DrawDigitalGraph(e, 11)
      If Grid.Rows(13).Visible = True Then DrawDigitalGraph(e, 12)
      If Grid.Rows(14).Visible = True Then DrawDigitalGraph(e, 13)
      If Grid.Rows(15).Visible = True Then DrawDigitalGraph(e, 14)
      If Grid.Rows(16).Visible = True Then DrawDigitalGraph(e, 15)
      If Grid.Rows(17).Visible = True Then DrawDigitalGraph(e, 16)
      If Grid.Rows(18).Visible = True Then DrawDigitalGraph(e, 17)
      If Grid.Rows(19).Visible = True Then DrawDigitalGraph(e, 18)
      If Grid.Rows(20).Visible = True Then DrawDigitalGraph(e, 19)
      If Grid.Rows(21).Visible = True Then DrawDigitalGraph(e, 20)
      If Grid.Rows(22).Visible = True Then DrawDigitalGraph(e, 21)
      If Grid.Rows(23).Visible = True Then DrawDigitalGraph(e, 22)
      If Grid.Rows(24).Visible = True Then DrawAnalogGraph(e, 23)
      ' A cursor is drawn only while its index lies in the visible window; its drawn x is stored
      ' in cursorAx or cursorBx, which PlotMouseDown uses for hit testing on the next click.
      If graphData.indexMin <= graphData.cursorAIndex And graphData.cursorAIndex <= graphData.indexMax Then
        If moveCursorAFlag = True Then
          x1 = mouseX
        Else
          x1 = graphData.xData(graphData.cursorAIndex, 0)
        End If
        cursorAx = x1
        y1 = Grid.Top + 1 + Grid.Rows(0).Height
        e.DrawLine(cursorAPen, x1, y1, x1, y2)
        label1.Visible = True
        label1.Text = myLabelStrA
        label1.Location = New Point(Grid.Right, Grid.Top + 4)
      Else
        label1.Visible = False
      End If
      ' Centred between the Grid and the right panel, each paint keeps the arming label over the
      ' middle of the plot area.
      armLabel.Location = New Point(CInt((Grid.Right + RightPanel.Left) / 2 - armLabel.Width / 2), Grid.Top + 4)

      If graphData.indexMin <= graphData.cursorBIndex And graphData.cursorBIndex <= graphData.indexMax Then
        If moveCursorBFlag = True Then
          x1 = mouseX
        Else
          x1 = graphData.xData(graphData.cursorBIndex, 0)
        End If
        cursorBx = x1
        y1 = Grid.Top + 1 + Grid.Rows(0).Height
        e.DrawLine(cursorBPen, x1, y1, x1, y2)
        label2.Text = myLabelStrB
        label2.Location = New Point(CInt(RightPanel.Left - label2.Width - 10), CInt(Grid.Top + 4))


        label2.Visible = True
      Else
        label2.Visible = False
      End If
      myHeight = 0
      For i = 0 To Grid.RowCount - 1
        If Grid.Rows(i).Visible = True Then
          myHeight = myHeight + Grid.Rows(i).Height
        End If
      Next
      Grid.Height = CInt(myHeight)
    End If

  End Sub
  ''' <summary>
  ''' The order is required: hidePlots sets row visibility, MoveGrid uses it to size the Grid and
  ''' frameWidth, FindMaxMin sets the axis ranges, ScalePlot needs both to compute pixels, and
  ''' updateText fills the labels before Refresh paints them.
  ''' </summary>
  Private Sub reDrawGraph()
    If setupFinishedFlag = True Then
      SuspendLayout()
      hidePlots()
      MoveGrid()
      FindMaxMin()
      ScalePlot()
      updateText()
      Refresh()
      ResumeLayout()
    End If
  End Sub

  ''' <summary>
  ''' Sizes all graphData arrays from triggerDiagnosticsTmpArray and decodes the module-level crank,
  ''' cam, status, injector, coil, tooth and RPM arrays into the 24 channels; since ReDim keeps
  ''' nothing, every array is refilled for each sample.
  ''' </summary>
  Private Sub LoadGraphicsData()
    Dim i As Integer
    Dim maxIndex As Integer

    ' Integer division by 8, then minus 2: an upper bound of 16383 gives 2047 and then a last
    ' sample index of 2045.
    maxIndex = UBound(frmGlobal.triggerDiagnosticsTmpArray, 1) \ 8 - 2

    'create a h array to work with
    ReDim graphData.xRaw(maxIndex)

    ReDim graphData.yRaw(maxIndex, 23)
    ReDim graphData.xData(maxIndex, 23)
    ReDim graphData.yData(maxIndex, 23)

    ReDim graphData.yMin(23)
    ReDim graphData.yMax(23)
    ReDim graphData.yMaxAxis(23)
    ReDim graphData.yMinAxis(23)
    ReDim graphData.windowHeight(23)
    ReDim graphData.windowLeft(23)
    ReDim graphData.windowTop(23)
    ReDim graphData.windowWidth(23)


    For i = 0 To maxIndex

      ' Two scalings turn the raw analog bytes into values: with a raw value of 100, the first
      ' formula gives 10.83 - 4.67*100*5/256 = 1.71 and the second 7.5*(122-100)*5/256 = 3.22.
      If singleProcessorFlag = True Then
        graphData.yRaw(i, 0) = CSng(10.83 - ((4.67 * CType(triggerDiagnosticsArrayCrank(i), Integer) * 5 / 256)))
        graphData.yRaw(i, 3) = CSng(10.83 - ((4.67 * CType(triggerDiagnosticsArrayCam(i), Integer) * 5 / 256)))
      Else
        Select Case boardId
          Case 2
            graphData.yRaw(i, 0) = CSng(10.83 - ((4.67 * CType(triggerDiagnosticsArrayCrank(i), Integer) * 5 / 256)))
            graphData.yRaw(i, 3) = CSng(10.83 - ((4.67 * CType(triggerDiagnosticsArrayCam(i), Integer) * 5 / 256)))
          Case Else
            graphData.yRaw(i, 0) = CSng(7.5 * (122 - CType(triggerDiagnosticsArrayCrank(i), Integer)) * 5 / 256)
            graphData.yRaw(i, 3) = CSng(7.5 * (122 - CType(triggerDiagnosticsArrayCam(i), Integer)) * 5 / 256)
        End Select
      End If

      ' Sync type 4 replaces the sync channel with a plain scaling of the cam byte, so a raw 128
      ' gives 2.5.
      If engineData.syncSensorType = 4 Then
        graphData.yRaw(i, 3) = CSng(((CType(triggerDiagnosticsArrayCam(i), Integer) * 5 / 256)))
      End If

      ' Any non-zero result of the bit test counts as True: status bits 4 and 8 feed channels 1
      ' and 2, and bits 1 and 2 feed channels 4 and 5.
      If (triggerDiagnosticsArrayStatus(i) And (4)) Then
        graphData.yRaw(i, 1) = 1
      Else
        graphData.yRaw(i, 1) = 0
      End If

      If (triggerDiagnosticsArrayStatus(i) And (8)) Then
        graphData.yRaw(i, 2) = 1
      Else
        graphData.yRaw(i, 2) = 0
      End If

      If (triggerDiagnosticsArrayStatus(i) And (1)) Then
        graphData.yRaw(i, 4) = 1
      Else
        graphData.yRaw(i, 4) = 0
      End If

      If (triggerDiagnosticsArrayStatus(i) And (2)) Then
        graphData.yRaw(i, 5) = 1
      Else
        graphData.yRaw(i, 5) = 0
      End If

      ' Injector bits 1 to 128 map in order to channels 6 to 13, that is, Grid rows 7 to 14.
      If (triggerDiagnosticsArrayInjector(i) And (1)) Then
        graphData.yRaw(i, 6) = 1
      Else
        graphData.yRaw(i, 6) = 0
      End If

      If (triggerDiagnosticsArrayInjector(i) And (2)) Then
        graphData.yRaw(i, 7) = 1
      Else
        graphData.yRaw(i, 7) = 0
      End If

      If (triggerDiagnosticsArrayInjector(i) And (4)) Then
        graphData.yRaw(i, 8) = 1
      Else
        graphData.yRaw(i, 8) = 0
      End If

      If (triggerDiagnosticsArrayInjector(i) And (8)) Then
        graphData.yRaw(i, 9) = 1
      Else
        graphData.yRaw(i, 9) = 0
      End If

      If (triggerDiagnosticsArrayInjector(i) And (16)) Then
        graphData.yRaw(i, 10) = 1
      Else
        graphData.yRaw(i, 10) = 0
      End If

      If (triggerDiagnosticsArrayInjector(i) And (32)) Then
        graphData.yRaw(i, 11) = 1
      Else
        graphData.yRaw(i, 11) = 0
      End If

      If (triggerDiagnosticsArrayInjector(i) And (64)) Then
        graphData.yRaw(i, 12) = 1
      Else
        graphData.yRaw(i, 12) = 0
      End If

      If (triggerDiagnosticsArrayInjector(i) And (128)) Then
        graphData.yRaw(i, 13) = 1
      Else
        graphData.yRaw(i, 13) = 0
      End If

      '*****************************************************************************************************************
      If singleProcessorFlag = True Then
        If daughterBoardID = DAUGHTER_BOARD_ID_IG_001 Or daughterBoardID = DAUGHTER_BOARD_ID_IG_003 Then
          If (triggerDiagnosticsArrayInjector(i) And (1)) Then
            graphData.yRaw(i, 14) = 1
          Else
            graphData.yRaw(i, 14) = 0
          End If
        Else
          If (triggerDiagnosticsArrayInjector(i) And (4)) Then
            graphData.yRaw(i, 14) = 1
          Else
            graphData.yRaw(i, 14) = 0
          End If
        End If
      Else
        If (triggerDiagnosticsArrayCoil(i) And (1)) Then
          graphData.yRaw(i, 14) = 1
        Else
          graphData.yRaw(i, 14) = 0
        End If
      End If

      If singleProcessorFlag = True Then
        If daughterBoardID = DAUGHTER_BOARD_ID_IG_001 Or daughterBoardID = DAUGHTER_BOARD_ID_IG_003 Then
          If (triggerDiagnosticsArrayInjector(i) And (2)) Then
            graphData.yRaw(i, 15) = 1
          Else
            graphData.yRaw(i, 15) = 0
          End If
        Else
          If (triggerDiagnosticsArrayInjector(i) And (8)) Then
            graphData.yRaw(i, 15) = 1
          Else
            graphData.yRaw(i, 15) = 0
          End If
        End If
      Else
        If (triggerDiagnosticsArrayCoil(i) And (2)) Then
          graphData.yRaw(i, 15) = 1
        Else
          graphData.yRaw(i, 15) = 0
        End If
      End If


      ' On single-processor units coils 3 to 8 reuse injector bits 4 to 128, so these coil
      ' channels repeat injector channels 8 to 13.
      If singleProcessorFlag = True Then
        If (triggerDiagnosticsArrayInjector(i) And (4)) Then
          graphData.yRaw(i, 16) = 1
        Else
          graphData.yRaw(i, 16) = 0
        End If
      Else
        If (triggerDiagnosticsArrayCoil(i) And (4)) Then
          graphData.yRaw(i, 16) = 1
        Else
          graphData.yRaw(i, 16) = 0
        End If
      End If

      If singleProcessorFlag = True Then
        If (triggerDiagnosticsArrayInjector(i) And (8)) Then
          graphData.yRaw(i, 17) = 1
        Else
          graphData.yRaw(i, 17) = 0
        End If
      Else
        If (triggerDiagnosticsArrayCoil(i) And (8)) Then
          graphData.yRaw(i, 17) = 1
        Else
          graphData.yRaw(i, 17) = 0
        End If
      End If

      If singleProcessorFlag = True Then
        If (triggerDiagnosticsArrayInjector(i) And (16)) Then
          graphData.yRaw(i, 18) = 1
        Else
          graphData.yRaw(i, 18) = 0
        End If
      Else
        If (triggerDiagnosticsArrayCoil(i) And (16)) Then
          graphData.yRaw(i, 18) = 1
        Else
          graphData.yRaw(i, 18) = 0
        End If
      End If

      If singleProcessorFlag = True Then
        If (triggerDiagnosticsArrayInjector(i) And (32)) Then
          graphData.yRaw(i, 19) = 1
        Else
          graphData.yRaw(i, 19) = 0
        End If
      Else
        If (triggerDiagnosticsArrayCoil(i) And (32)) Then
          graphData.yRaw(i, 19) = 1
        Else
          graphData.yRaw(i, 19) = 0
        End If
      End If

      If singleProcessorFlag = True Then
        If (triggerDiagnosticsArrayInjector(i) And (64)) Then
          graphData.yRaw(i, 20) = 1
        Else
          graphData.yRaw(i, 20) = 0
        End If
      Else
        If (triggerDiagnosticsArrayCoil(i) And (64)) Then
          graphData.yRaw(i, 20) = 1
        Else
          graphData.yRaw(i, 20) = 0
        End If
      End If

      If singleProcessorFlag = True Then
        If (triggerDiagnosticsArrayInjector(i) And (128)) Then
          graphData.yRaw(i, 21) = 1
        Else
          graphData.yRaw(i, 21) = 0
        End If
      Else
        If (triggerDiagnosticsArrayCoil(i) And (128)) Then
          graphData.yRaw(i, 21) = 1
        Else
          graphData.yRaw(i, 21) = 0
        End If
      End If

      'Tooth Plot
      graphData.yRaw(i, 22) = triggerDiagnosticsArrayTooth(i)

      graphData.yRaw(i, 23) = triggerDiagnosticArrayRpm(i)

      'x values
      graphData.xRaw(i) = i


    Next
    ' Applies the row layout for the counts in effect at the time of the call; GetData sets the
    ' new counts before calling this.
    hidePlots()
  End Sub

  ''' <summary>
  ''' Clamps both cursors into the array, keeps them on different samples, copies each channel's
  ''' value at both cursors into the Grid, and builds the interval and angle texts that DrawGraph
  ''' shows in label1 and label2.
  ''' </summary>
  Private Sub updateText()
    Dim deltaCrank As Single
    Dim deltaCam As Single
    Dim avCrankTooth As Single
    Dim angle As Single
    Dim indexLHS As Integer
    Dim indexRHS As Integer
    Dim xMax As Int16
    Dim deltaIndex As Single
    Dim stringArray As String()
    Dim myIndex As Integer
    Dim myTime As Single
    Dim i As Integer
    Dim j As Integer


    xMax = CType(UBound(graphData.xData, 1), Int16)
    If graphData.cursorAIndex < 0 Then graphData.cursorAIndex = 0
    If graphData.cursorAIndex > xMax Then graphData.cursorAIndex = xMax
    If graphData.cursorBIndex < 0 Then graphData.cursorBIndex = 0
    If graphData.cursorBIndex > xMax Then graphData.cursorBIndex = xMax

    'make sure cursors do not overlap too closely
    'increment cursorA index if they do overlap
    If graphData.cursorAIndex = graphData.cursorBIndex Then
      If graphData.cursorAIndex < xMax Then
        graphData.cursorBIndex = graphData.cursorAIndex + 1
      Else
        graphData.cursorBIndex = graphData.cursorAIndex - 1
      End If
    End If

    'update cursor values
    Grid.Item(1, 1).Value = graphData.yRaw(graphData.cursorAIndex, 0).ToString("F2")
    Grid.Item(2, 1).Value = graphData.yRaw(graphData.cursorBIndex, 0).ToString("F2")
    Grid.Item(1, 2).Value = graphData.yRaw(graphData.cursorAIndex, 1).ToString("F0")
    Grid.Item(2, 2).Value = graphData.yRaw(graphData.cursorBIndex, 1).ToString("F0")
    Grid.Item(1, 3).Value = graphData.yRaw(graphData.cursorAIndex, 2).ToString("F0")
    Grid.Item(2, 3).Value = graphData.yRaw(graphData.cursorBIndex, 2).ToString("F0")
    Grid.Item(1, 4).Value = graphData.yRaw(graphData.cursorAIndex, 3).ToString("F2")
    Grid.Item(2, 4).Value = graphData.yRaw(graphData.cursorBIndex, 3).ToString("F2")

    For i = 4 To 23
      Grid.Item(1, i + 1).Value = graphData.yRaw(graphData.cursorAIndex, i).ToString("F0")
      Grid.Item(2, i + 1).Value = graphData.yRaw(graphData.cursorBIndex, i).ToString("F0")
    Next

    ' Signed interval in deltaTime units; it is negative when B is left of A and then still takes
    ' the first branch.
    myTime = (graphData.cursorBIndex - graphData.cursorAIndex) * deltaTime
    If myTime < 1000 Then
      Dim y1 As Integer
      Dim y2 As Integer
      Dim avRPM As Single

      If graphData.cursorAIndex > graphData.cursorBIndex Then
        y1 = graphData.cursorBIndex
        y2 = graphData.cursorAIndex
      Else
        y1 = graphData.cursorAIndex
        y2 = graphData.cursorBIndex
      End If

      'find average rpm between points
      avRPM = 0
      ' Averages channel 23 over both cursors and every sample between them, inclusive, so cursors
      ' at 10 and 12 average three samples.
      For j = y1 To y2
        avRPM = avRPM + graphData.yRaw(j, 23)
      Next
      avRPM = avRPM / (y2 - y1 + 1)

      ' Revolutions per second times the interval in seconds times 360; an average of 3000 RPM
      ' over 10 ms gives 50 * 0.01 * 360 = 180 degrees.
      angle = (avRPM / 60) * myTime / 1000 * 360

      myLabelStrB = ""
      ' Only super users see the angle label and the extra figures in brackets, and only when real
      ' timing exists, that is, when deltaTime is not 1.
      If superUserFlag = True Then
        If deltaTime = 1 Then
          myLabelStrA = "Interval A->B: " & myTime.ToString("F0") & " (samples)"
        Else
          myLabelStrA = "Interval A->B: " & myTime.ToString("F1") & " ms" & "   ( " & _
          deltaTime & "  " & graphData.cursorAIndex & "  " & graphData.cursorBIndex & " " & avRPM.ToString("F0") & " )"
          myLabelStrB = "Angle A->B: " & angle.ToString("F0") & " deg"
        End If
      Else
        If deltaTime = 1 Then
          myLabelStrA = "Interval A->B: " & myTime.ToString("F0") & " (samples)"
        Else
          myLabelStrA = "Interval A->B: " & myTime.ToString("F1") & " (ms)"
        End If
      End If

    Else
      ' From 1000 up the interval is shown in seconds when deltaTime is above 1, and in samples
      ' otherwise.
      If deltaTime > 1 Then
        myLabelStrA = "Interval A->B: " & (myTime / 1000).ToString("F3") & " (s)"
      Else
        myLabelStrA = "Interval A->B: " & myTime.ToString("F0") & " (samples)"
      End If
    End If
  End Sub

  ''' <summary>
  ''' Finds the x range and each channel's y range over the visible window, then pads each y axis by
  ''' 10 percent per side, so a channel between 1 and 3 gets an axis of 0.8 to 3.2.
  ''' </summary>
  Private Sub FindMaxMin()
    Dim delta As Single
    Dim i As Integer
    Dim j As Integer

    'find smaller and larger to determine which is min and which is max

    'check for index offset
    If graphData.indexMin + graphData.indexOffset < 0 Then graphData.indexMin = -graphData.indexOffset

    'x max and min
    graphData.xMin = graphData.xRaw(graphData.indexMin + graphData.indexOffset)
    graphData.xMax = graphData.xRaw(graphData.indexMax + graphData.indexOffset)
    For i = graphData.indexMin + graphData.indexOffset To graphData.indexMax + graphData.indexOffset - 1
      If graphData.xRaw(i) > graphData.xMax Then
        graphData.xMax = graphData.xRaw(i)
      End If
      If graphData.xRaw(i) < graphData.xMin Then
        graphData.xMin = graphData.xRaw(i)
      End If
    Next

    'y max and min
    For j = 0 To UBound(graphData.yRaw, 2)
      graphData.yMax(j) = graphData.yRaw(graphData.indexMin + graphData.indexOffset, j)
      graphData.yMin(j) = graphData.yMax(j)

      For i = graphData.indexMin + graphData.indexOffset To graphData.indexMax + graphData.indexOffset
        If graphData.yRaw(i, j) > graphData.yMax(j) Then
          graphData.yMax(j) = graphData.yRaw(i, j)
        End If
        If graphData.yRaw(i, j) < graphData.yMin(j) Then
          graphData.yMin(j) = graphData.yRaw(i, j)
        End If
      Next

      'make y axis bigger by 10%
      delta = CSng((graphData.yMax(j) - graphData.yMin(j)) * 0.1)
      ' A flat trace would leave a zero-height axis, so it gets 1 unit on each side; a digital
      ' channel that stays at 0 is scaled from -1 to 1.
      If delta = 0 Then delta = 1
      graphData.yMaxAxis(j) = graphData.yMax(j) + delta
      graphData.yMinAxis(j) = graphData.yMin(j) - delta
    Next

    ' The analog channels 0 and 3 are widened by 1 per side whenever their axis span is below 2.
    If graphData.yMaxAxis(0) - graphData.yMinAxis(0) < 2 Then
      graphData.yMaxAxis(0) = graphData.yMaxAxis(0) + 1
      graphData.yMinAxis(0) = graphData.yMinAxis(0) - 1
    End If

    If graphData.yMaxAxis(3) - graphData.yMinAxis(3) < 2 Then
      graphData.yMaxAxis(3) = graphData.yMaxAxis(3) + 1
      graphData.yMinAxis(3) = graphData.yMinAxis(3) - 1
    End If

    ' The RPM axis is widened by 50 per side when its span is under 100; a constant 3000 first
    ' gets 2999..3001 and then 2949..3051.
    If graphData.yMaxAxis(23) - graphData.yMinAxis(23) < 100 Then
      graphData.yMaxAxis(23) = graphData.yMaxAxis(23) + 50
      graphData.yMinAxis(23) = graphData.yMinAxis(23) - 50
    End If

  End Sub

  ''' <summary>
  ''' Gives channel i a strip at the position of Grid row i+1, then maps the visible samples into
  ''' it: x linearly across windowWidth and y inverted so larger values sit higher. Entries outside
  ''' the window keep older pixel values, which is why the drawing code reads only the visible
  ''' range.
  ''' </summary>
  Private Sub ScalePlot()
    Dim i As Integer
    Dim j As Integer
    Dim x1 As Single
    Dim y1 As Single

    x1 = Grid.Left + Grid.Columns(0).Width + Grid.Columns(1).Width + Grid.Columns(2).Width
    y1 = Grid.Top

    'set graph window height  and width
    For i = 0 To UBound(graphData.yRaw, 2)
      graphData.windowLeft(i) = CInt(x1 + 4)
      ' The top of each strip is the Grid top plus the heights of the visible rows 0 to i, which
      ' is the top edge of row i+1.
      If Grid.Rows(i).Visible = True Then y1 = y1 + Grid.Rows(i).Height
      graphData.windowTop(i) = CInt(y1)
      graphData.windowWidth(i) = CInt(graphData.frameWidth - 4)
      graphData.windowHeight(i) = Grid.Rows(i + 1).Height


    Next

    'now scale all graphData.yData
    For j = 0 To UBound(graphData.yRaw, 2)
      For i = graphData.indexMin + graphData.indexOffset To graphData.indexMax + graphData.indexOffset


        graphData.xData(i, j) = graphData.windowLeft(j) + ((graphData.xRaw(i) - graphData.xMin) * graphData.windowWidth(j) / (graphData.xMax - graphData.xMin))
        ' With a strip top of 100, height 90 and axis -1..1, a value of 1 maps to pixel 100 and a
        ' value of 0 to 100 + 90 - 45 = 145.
        graphData.yData(i, j) = graphData.windowTop(j) + graphData.windowHeight(j) - (((graphData.yRaw(i, j) - graphData.yMinAxis(j)) * graphData.windowHeight(j)) / (graphData.yMaxAxis(j) - graphData.yMinAxis(j)))

      Next
    Next
  End Sub

  ''' <summary>
  ''' Row heights change when hidePlots runs as well as when the user drags a row, so after setup
  ''' every height change rebuilds the layout and the scaling.
  ''' </summary>
  Private Sub Grid_RowHeightChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowEventArgs) Handles Grid.RowHeightChanged
    If setupFinishedFlag = True Then
      reDrawGraph()
    End If
  End Sub

  ''' <summary>
  ''' The first tick only counts, later ticks fetch a new capture each, and the timer stops itself
  ''' once the unit is offline.
  ''' </summary>
  Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
    tmpCounter = tmpCounter + 1

    If tmpCounter > 1 Then 'time over ride for debugging

      GetData()
    End If

    If ecuOnline = False Then 'if offline, no need to get more data
      Timer1.Enabled = False
    End If


  End Sub


  ''' <summary>
  ''' Shift, the &amp;H10000 bit of keyData, picks cursor B and otherwise cursor A; the low 16 bits
  ''' give the key code, where Left and Right move the cursor one sample, and the plus and minus
  ''' keys on the main keyboard or keypad zoom.
  ''' </summary>
  Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean
    Dim nDelta As Integer = 0
    Dim cursorIndex As Byte
    Dim retValue As Boolean = True

    Dim nChar As Long
    If ((keyData And &H10000) > 0) Then
      cursorIndex = 1
    Else
      cursorIndex = 0
    End If
    nChar = (keyData And &HFFFF)


    Select Case nChar
      Case 37
        nDelta = -1
      Case 39
        nDelta = 1

      Case 107, 187
        zoom()
      Case 109, 189
        unZoom()
      Case Else

    End Select

    ' Arrow keys are consumed so the focused control does not also act on them; updateText clamps
    ' the index, so repeated presses stop at either end of the array. Zoom keys still pass through
    ' to the base handler.
    If nDelta <> 0 Then

      If cursorIndex = 0 Then
        graphData.cursorAIndex = graphData.cursorAIndex + nDelta
        updateText()
        Refresh()
      Else
        graphData.cursorBIndex = graphData.cursorBIndex + nDelta
        updateText()
        Refresh()


      End If
      Return True 'trap the arrow key
    Else
      Return MyBase.ProcessCmdKey(msg, keyData)
    End If

  End Function

  Private Sub hideCheckBoxCheckChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    If setupFinishedFlag = True Then
      reDrawGraph()
    End If
  End Sub

  ''' <summary>
  ''' The scroll value is read by hidePlots, so a redraw is enough to scroll the plot rows.
  ''' </summary>
  Private Sub VScrollBar1_Scroll(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles VScrollBar1.Scroll
    If setupFinishedFlag = True Then
      reDrawGraph()
      MoveGrid()
    End If
  End Sub

  ''' <summary>
  ''' Resets the give-up counter and shows the search text for the armed mode with a wait cursor;
  ''' for ARMED_TYPE_NONE it clears the text and restores the button caption.
  ''' </summary>
  Private Sub updateArmButton()
    If setupFinishedFlag = True Then
      armButton.Enabled = True
      Select Case armedType
        Case ARMED_TYPE_NONE
          armLabel.Text = ""
          armButton.Text = "Auto Trigger"

        Case ARMED_TYPE_RPM
          armLabel.Text = "Searching for RPM"
          frmMain.Cursor = Cursors.WaitCursor

        Case ARMED_TYPE_CRANK_ERROR
          armLabel.Text = "Searching for crank error"
          frmMain.Cursor = Cursors.WaitCursor

        Case ARMED_TYPE_CRANK_SYNC
          armLabel.Text = "Searching for crank sync"
          frmMain.Cursor = Cursors.WaitCursor
      End Select
      armedCounter = 0
      Me.Refresh()
    End If

  End Sub


  ''' <summary>
  ''' Polled while a trigger is armed: when the armed condition is seen it fetches the capture, then
  ''' disarms; otherwise it counts the call and gives up after 101 calls, stopping the capture and
  ''' clearing the menus. armedType must stay set until GetData returns, because GetData reads it to
  ''' skip a restart and to unwrap the array.
  ''' </summary>
  Public Sub checkForAutoStart()
    Select Case armedType
      Case ARMED_TYPE_NONE
      ' Reserved, do Nothing

      Case ARMED_TYPE_RPM
        'if armed, check for auto enable (trigger detected)
        If realTimeData.rpm.cal > 10 Then
          getButton.Enabled = False
          armButton.Enabled = False
          GetData()
          'wait for time delay
          Timer2.Interval = 3000
          Timer2.Enabled = True
          armButton.Text = "Triggered"
          armLabel.Text = ""
          menuAutoTrigger.Checked = False
          menuAutoTriggerError.Checked = False
          armedType = ARMED_TYPE_NONE
        Else
          'count the time of the wait.  After a minute, give up
          armedCounter = armedCounter + 1S
          If armedCounter > 100 Then
            frmMain.Cursor = Cursors.Default
            frmEthernet.StopDiagnostics()
            frmMain.myMsgBox("Trigger NOT found!", myMsgBoxType.Ok)
            armLabel.Text = ""
            menuAutoTrigger.Checked = False
            menuAutoTriggerError.Checked = False
            armedType = ARMED_TYPE_NONE
          End If
        End If

      Case ARMED_TYPE_CRANK_ERROR
        'if armed for crank error, look for a crank error count
        If realTimeData.p2CrankStatus > 0 Or realTimeData.crankErrorCount > 0 Then
          getButton.Enabled = False
          armButton.Enabled = False
          GetData()
          'wait for time delay
          Timer2.Interval = 3000
          Timer2.Enabled = True
          armButton.Text = "Triggered"
          armLabel.Text = ""
          menuAutoTrigger.Checked = False
          menuAutoTriggerError.Checked = False
          armedType = ARMED_TYPE_NONE
        Else
          'count the time of the wait.  After a minute, give up
          armedCounter = armedCounter + 1S
          If armedCounter > 100 Then
            frmMain.Cursor = Cursors.Default
            frmEthernet.StopDiagnostics()
            frmMain.myMsgBox("Trigger NOT found!", myMsgBoxType.Ok)
            armLabel.Text = ""
            menuAutoTrigger.Checked = False
            menuAutoTriggerError.Checked = False
            armedType = ARMED_TYPE_NONE
          End If
        End If
      Case ARMED_TYPE_CRANK_SYNC
        If realTimeData.pulse2SyncFlag > 0 Or realTimeData.crankErrorCount > 0 Then
          getButton.Enabled = False
          armButton.Enabled = False
          GetData()
          'wait for time delay
          Timer2.Interval = 3000
          Timer2.Enabled = True
          armButton.Text = "Triggered"
          armLabel.Text = ""
          menuAutoTrigger.Checked = False
          menuAutoTriggerError.Checked = False
          armedType = ARMED_TYPE_NONE
        Else
          'count the time of the wait.  After a minute, give up
          armedCounter = armedCounter + 1S
          If armedCounter > 100 Then
            frmMain.Cursor = Cursors.Default
            frmEthernet.StopDiagnostics()
            frmMain.myMsgBox("Trigger NOT found!", myMsgBoxType.Ok)
            armLabel.Text = ""
            menuAutoTrigger.Checked = False
            menuAutoTriggerError.Checked = False
            armedType = ARMED_TYPE_NONE
          End If
        End If

    End Select

  End Sub

  Private Sub menuRedraw1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuRedraw1.Click
    reDrawGraph()
  End Sub

  Private Sub menuRedraw_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuRedraw.Click
    reDrawGraph()
  End Sub

  Private Sub menuZoomIn1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuZoomIn1.Click
    zoom()
  End Sub

  Private Sub menuZoomOut1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuZoomOut1.Click
    unZoom()
  End Sub

  Private Sub menuZoomIn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuZoomIn.Click
    zoom()
  End Sub

  Private Sub menuZoomOut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuZoomOut.Click
    unZoom()
  End Sub


  Private Sub menuSaveData_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuSaveData.Click
    saveTheData()
  End Sub

  Private Sub menuReadData_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuReadData.Click
    readTheData()
  End Sub

  Private Sub menuExtract_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuExtract.Click
    extractTheData()
  End Sub

  Private Sub menuHideInjectors1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuHideInjectors1.Click
    menuHideInjectors.Checked = Not menuHideInjectors.Checked
    menuHideInjectors1.Checked = menuHideInjectors.Checked
    If setupFinishedFlag = True Then
      reDrawGraph()
    End If
  End Sub

  Private Sub menuHideInjectors_Click(sender As System.Object, e As System.EventArgs) Handles menuHideInjectors.Click
    menuHideInjectors.Checked = Not menuHideInjectors.Checked
    If setupFinishedFlag = True Then
      reDrawGraph()
    End If
  End Sub

  Private Sub menuHideCoils1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuHideCoils1.Click
    menuHideCoils.Checked = Not menuHideCoils.Checked
    menuHideCoils1.Checked = menuHideCoils.Checked
    If setupFinishedFlag = True Then
      reDrawGraph()
    End If
  End Sub

  Private Sub menuHideCoils_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuHideCoils.Click
    menuHideCoils.Checked = Not menuHideCoils.Checked
    If setupFinishedFlag = True Then
      reDrawGraph()
    End If
  End Sub


  ''' <summary>
  ''' Clearing the armed type makes GetData start its own capture instead of reading an armed one.
  ''' </summary>
  Private Sub menuGet_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuGet.Click
    armedType = ARMED_TYPE_NONE
    getTheData()
  End Sub

  ''' <summary>
  ''' Unlike the other arming menus this one does not toggle, so each click re-arms the crank sync
  ''' search and restarts the capture.
  ''' </summary>
  Private Sub menuAutoTriggerSync_Click(sender As System.Object, e As System.EventArgs) Handles menuAutoTriggerSync.Click
    armedType = ARMED_TYPE_CRANK_SYNC
    frmMain.Cursor = Cursors.WaitCursor
    frmEthernet.StartDiagnostics(validRpmSampleRate, zeroRpmSampleRate, ARMED_TYPE_CRANK_SYNC, capturePulseWidth)
    updateArmButton()
  End Sub

  Private Sub menuAutoTriggerError_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuAutoTriggerError.Click
    ' The menu check state decides the action: checking arms for crank errors and starts a
    ' capture, unchecking disarms and stops it.
    menuAutoTriggerError.Checked = Not menuAutoTriggerError.Checked
    If menuAutoTriggerError.Checked = True Then
      armedType = ARMED_TYPE_CRANK_ERROR
      frmMain.Cursor = Cursors.WaitCursor
      frmEthernet.StartDiagnostics(validRpmSampleRate, zeroRpmSampleRate, ARMED_TYPE_CRANK_ERROR, capturePulseWidth)
    Else
      armedType = ARMED_TYPE_NONE
      frmMain.Cursor = Cursors.Default
      frmEthernet.StopDiagnostics()
    End If
    updateArmButton()
  End Sub


  Private Sub menuAutoTrigger_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuAutoTrigger.Click
    ' Checking arms the RPM trigger and starts a capture, and unchecking disarms it and stops the
    ' capture.
    menuAutoTrigger.Checked = Not menuAutoTrigger.Checked
    If menuAutoTrigger.Checked = True Then
      armedType = ARMED_TYPE_RPM
      frmMain.Cursor = Cursors.WaitCursor
      frmEthernet.StartDiagnostics(validRpmSampleRate, zeroRpmSampleRate, ARMED_TYPE_RPM, capturePulseWidth)
    Else
      armedType = ARMED_TYPE_NONE
      frmMain.Cursor = Cursors.Default
      frmEthernet.StopDiagnostics()
    End If
    updateArmButton()
  End Sub

  ''' <summary>
  ''' The three rate menus act as a radio group: each click stores its rate and checks only its own
  ''' item; the value applies from the next StartDiagnostics call.
  ''' </summary>
  Private Sub menuZeroRpmRate1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuZeroRpmRate1.Click
    setupZeroRpmRate(0)
    menuZeroRpmRate1.Checked = True
    menuZeroRpmRate2.Checked = False
    menuZeroRpmRate3.Checked = False

  End Sub

  Private Sub menuZeroRpmRate2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuZeroRpmRate2.Click
    setupZeroRpmRate(1)
    menuZeroRpmRate1.Checked = False
    menuZeroRpmRate2.Checked = True
    menuZeroRpmRate3.Checked = False

  End Sub

  Private Sub menuZeroRpmRate3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuZeroRpmRate3.Click
    setupZeroRpmRate(2)
    menuZeroRpmRate1.Checked = False
    menuZeroRpmRate2.Checked = False
    menuZeroRpmRate3.Checked = True

  End Sub

  ''' <summary>
  ''' Stores the rate that GetData and the arming menus pass to StartDiagnostics and that
  ''' createInfoText reports.
  ''' </summary>
  Private Sub setupZeroRpmRate(ByVal rate As Byte)
    zeroRpmSampleRate = rate
  End Sub

  ''' <summary>
  ''' Same radio-group pattern for the valid RPM rate, where 0 reads as High and 2 as Low in the
  ''' info text.
  ''' </summary>
  Private Sub menuValidRpmRate1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuValidRpmRate1.Click
    setupValidRpmRate(0)
    menuValidRpmRate1.Checked = True
    menuValidRpmRate2.Checked = False
    menuValidRpmRate3.Checked = False
  End Sub
  Private Sub menuValidRpmRate2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuValidRpmRate2.Click
    setupValidRpmRate(1)
    menuValidRpmRate1.Checked = False
    menuValidRpmRate2.Checked = True
    menuValidRpmRate3.Checked = False

  End Sub

  Private Sub menuValidRpmRate3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuValidRpmRate3.Click
    setupValidRpmRate(2)
    menuValidRpmRate1.Checked = False
    menuValidRpmRate2.Checked = False
    menuValidRpmRate3.Checked = True

  End Sub

  Private Sub setupValidRpmRate(ByVal rate As Byte)
    validRpmSampleRate = rate
  End Sub

  Private Sub menuGetQuick_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuGetQuick.Click
    armedType = ARMED_TYPE_NONE
    getTheData()
  End Sub

  Private Sub menuGet1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuGet1.Click
    armedType = ARMED_TYPE_NONE
    getTheData()
  End Sub

  ''' <summary>
  ''' Toggles pulse-width capture for later fetches; the redraw relabels channel 23 straight away,
  ''' even for data already shown.
  ''' </summary>
  Private Sub menuCapturePW_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuCapturePW.Click
    menuCapturePW.Checked = Not menuCapturePW.Checked
    If menuCapturePW.Checked = True Then
      capturePulseWidth = 1
    Else
      capturePulseWidth = 0
    End If
    reDrawGraph()
  End Sub
End Class
