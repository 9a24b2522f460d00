''' <summary>
''' Shows a two-column grid of controller status (power-on count, hour meters, board temperature,
''' output current, status-bit messages, fault counters and stack value), with buttons that call
''' ResetEventCounters and WriteIdle. The constructor builds the grid through SetupFrame, which
''' fills it once with UpdateValues. SetupWindow must then be called to restore saved bounds and
''' state from saveWindow, mark the window open and clear setupFlag. UpdateValues reads the shared
''' engineData and realTimeData and can be called again to refresh; when ecuOnline is false it
''' writes only labels through displayOffline. Close, resize and focus events keep saveWindow and
''' windowWithFocus in step with the form.
''' </summary>
Public Class frmStatus1

    ''' <summary>
    ''' Index into the shared saveWindow array under which this form's bounds, window state and open
    ''' flag are stored.
    ''' </summary>
    Dim windowNumber As Integer
    ''' <summary>
    ''' True from construction until SetupWindow finishes; Button2 ignores clicks while it is set.
    ''' </summary>
    Dim setupFlag As Boolean
    Dim grid As New statusGrid
    Dim infoGrid As statusGrid

    ''' <summary>
    ''' Assigned in SetupFrame; UpdateValues uses the grid pair to reset every cleared cell and the
    ''' error pair only for the invalid-configuration line.
    ''' </summary>
    Public errorBackColor As Color
    Public errorForeColor As Color
    Public gridBackColor As Color
    Public gridForeColor As Color

    ''' <summary>
    ''' setupFlag is raised before SetupFrame, so the grid is filled while Button2 stays inert until
    ''' SetupWindow runs.
    ''' </summary>
    Sub New()
        InitializeComponent()
        grid.Visible = True
        Text = "System Information"
        Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)

        windowNumber = windowNames.systemWindowNum

        setupFlag = True

        SetupFrame()
        DoubleBuffered = True
    End Sub

    ''' <summary>
    ''' windowWithFocus holds systemWindowNum only while this form is active and noWindow after it
    ''' loses focus.
    ''' </summary>
    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        windowWithFocus = windowNames.systemWindowNum
    End Sub

    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        windowWithFocus = windowNames.noWindow
    End Sub

    ''' <summary>
    ''' A user close marks the window closed, while closes for other reasons keep the open flag as
    ''' it was; the window state is stored either way. With overrideDisposeFlag set the close is
    ''' cancelled and the form only hidden, so the same instance can be shown again through
    ''' SetupWindow.
    ''' </summary>
    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        If e.CloseReason = CloseReason.UserClosing Then
            saveWindow(windowNumber).open = False
        End If

        saveWindow(windowNumber).windowState = WindowState

        If overrideDisposeFlag = True Then
            e.Cancel = True
            Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Bounds are applied only while the form is in Normal state and before the saved state is set,
    ''' so they become the normal bounds instead of being applied to a minimized or maximized
    ''' window.
    ''' </summary>
    Public Sub SetupWindow()

        saveWindow(windowNumber).open = True

        If WindowState = FormWindowState.Normal Then
            Top = saveWindow(windowNumber).top
            Left = saveWindow(windowNumber).left
            Width = saveWindow(windowNumber).width
            Height = saveWindow(windowNumber).height
        End If

        WindowState = CType(saveWindow(windowNumber).windowState, FormWindowState)

        Visible = True

        setupFlag = False

        ' Button2 is shown only when passwordValidFlag is false.
        If Not passwordValidFlag Then
            Button2.Visible = True
        Else
            Button2.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Saves bounds only in Normal state, so minimizing or maximizing never replaces the stored
    ''' normal-size bounds.
    ''' </summary>
    Public Sub SaveFormPosition()

        If WindowState = FormWindowState.Normal Then
            saveWindow(windowNumber).top = Top
            saveWindow(windowNumber).left = Left
            saveWindow(windowNumber).width = Width
            saveWindow(windowNumber).height = Height
        End If

    End Sub

    ''' <summary>
    ''' Buttons sit side by side 10 pixels from the top with a 20-pixel gap, and the grid fills the
    ''' rest with 10-pixel margins; a 600-pixel-wide client area gives a 580-pixel-wide grid.
    ''' </summary>
    Private Sub frmStatus_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize

        Button1.Width = 150
        Button1.Location = New Point(10, 10)

        Button2.Width = 150
        Button2.Location = New Point(Button1.Right + 20, 10)

        grid.Location = New Point(10, Button1.Bottom + 10)
        grid.Width = ClientSize.Width - 20
        grid.Height = ClientSize.Height - grid.Top - 10

    End Sub

    ''' <summary>
    ''' Stores bounds once a drag ends rather than on every Resize event.
    ''' </summary>
    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        SaveFormPosition()
        Refresh()
    End Sub

    ''' <summary>
    ''' Runs once from the constructor: adds the grid to the form, sets two columns and eight rows,
    ''' fills it through UpdateValues, and sizes both columns from the measured width of the longest
    ''' label.
    ''' </summary>
    Private Sub SetupFrame()

        Dim myGraphics As Graphics
        myGraphics = CreateGraphics()

        errorBackColor = Color.Yellow
        errorForeColor = Color.Black

        gridBackColor = Color.LightBlue     ' grid background color
        gridForeColor = Color.Black         ' grid text color

        Button1.Text = "Reset User Hour Meter"
        Button2.Text = "Reset Adaptive Idle "

        Controls.Add(grid)
        grid.ColumnCount = 2
        grid.ReadOnly = True
        grid.RowCount = 8
        grid.Visible = True
        ' The padding spaces in the measured text give the cells a margin on both sides; the
        ' Graphics object is disposed only after UpdateValues has run.
        Dim textSize As SizeF = myGraphics.MeasureString("  Total Digital Output Current   ", grid.Font)            ' size of the longest parameter name
        grid.Columns(0).Width = textSize.Width                                                          ' set width of column and center
        textSize = myGraphics.MeasureString("  Total Digital Output Current   ", grid.Font)                  ' size of the longest status name
        grid.Columns(1).Width = textSize.Width                                                          ' set width of column and center

        UpdateValues()

        myGraphics.Dispose()

    End Sub

    ''' <summary>
    ''' Grows RowCount just enough that index newRow exists and never shrinks it; with 13 rows,
    ''' newRow 13 makes 14.
    ''' </summary>
    Private Sub checkForNewRow(ByVal newRow As Integer)
        If newRow >= grid.RowCount Then
            grid.RowCount = newRow + 1
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the grid from the shared engineData and realTimeData: rows 1 to 5 are fixed, row 6
    ''' onward holds one message per failed status check or OK, then a blank row, then the fault
    ''' counters and stack value. Rows are only ever added here, so rows left from an earlier call
    ''' with more status lines remain, cleared.
    ''' </summary>
    Public Sub UpdateValues()

        Dim hours As Int64
        Dim minutes As Int64
        Dim seconds As Int64

        Dim uHours As Int64
        Dim uMinutes As Int64
        Dim uSeconds As Int64

        Dim rowCounter As Integer
        Dim tempStr As String
        Dim errorFlag As Integer

        Dim runningCounter As Int64
        Dim userRunningCounter As Int64

        ' Offline, these shared realTimeData fields are overwritten; the online branch below is
        ' then skipped, so this call shows only labels.
        If Not ecuOnline Then                           ' base status off of configuration if offline
            realTimeData.p2SystemStatus = 1
            realTimeData.digitalOutputEnable1 = 255
            realTimeData.digitalOutputEnable2 = 255
        End If


        ' clear each row beginning with row 2
        For i As Integer = 0 To grid.ColumnCount - 1
            ' Starts at row 1 and resets colors so values and error highlighting from the previous
            ' call do not linger; row 0 is rewritten just after.
            For j As Integer = 1 To grid.RowCount - 1
                grid(i, j).Value = ""
                grid(i, j).Style.BackColor = gridBackColor
                grid(i, j).Style.ForeColor = gridForeColor
            Next
        Next

        grid(0, 0).Value = "Parameter"
        grid(1, 0).Value = "Value"

        If ecuOnline Then

            grid(0, 1).Value = "Power On Events"
            grid(1, 1).Value = engineData.powerOnCounter.ToString("F0")

            Try
                ' Each counter is four bytes, least significant first: bytes 0 to 3 give total
                ' running seconds and bytes 4 to 7 user running seconds. If reading them throws,
                ' both fall back to 0 and display 00:00:00.
                runningCounter = (((engineData.runningCounter(3) * 256) + engineData.runningCounter(2)) * 256 + engineData.runningCounter(1)) * 256 + engineData.runningCounter(0)

                userRunningCounter = (((engineData.runningCounter(7) * 256) + engineData.runningCounter(6)) * 256 + engineData.runningCounter(5)) * 256 + engineData.runningCounter(4)
            Catch
                runningCounter = 0
                userRunningCounter = 0
            End Try

            ' Integer division splits the seconds: 3725 gives 1 hour, 2 minutes and 5 seconds,
            ' shown as 01:02:05; hours above 99 print with more digits.
            hours = runningCounter \ 3600
            minutes = (runningCounter - (hours * 3600)) \ 60
            seconds = runningCounter - (hours * 3600) - (minutes * 60)

            uHours = userRunningCounter \ 3600
            uMinutes = (userRunningCounter - (uHours * 3600)) \ 60
            uSeconds = userRunningCounter - (uHours * 3600) - (uMinutes * 60)

            grid(0, 2).Value = "Hour Meter HH:MM:SS"
            grid(1, 2).Value = Format(hours, "00") & ":" & Format(minutes, "00") & ":" & Format(seconds, "00")

            grid(0, 3).Value = "User Hour Meter HH:MM:SS"
            grid(1, 3).Value = Format(uHours, "00") & ":" & Format(uMinutes, "00") & ":" & Format(uSeconds, "00")

            ' systemTempType 0 selects Fahrenheit and any other value Celsius.
            If engineData.systemTempType = 0 Then
                tempStr = " " & myDegChar & "F"
            Else
                tempStr = " " & myDegChar & "C"
            End If

            grid(0, 4).Value = "Board Temperature"
            grid(1, 4).Value = realTimeData.systemTemperature.cal.ToString("F0") & tempStr

            grid(0, 5).Value = "Total Digital Output Current"
            ' Values up to and including 0.5 show as text; 1.23 shows as 1.2 Amps.
            If realTimeData.digitalOutputCurrent.cal <= 0.5 Then
                grid(1, 5).Value = "less than 0.5 Amp"
            Else
                grid(1, 5).Value = realTimeData.digitalOutputCurrent.cal.ToString("F1") & " Amps"
            End If

            ' this is a dual processor status
            If singleProcessorFlag Then
                ' Rows 4 and 5, temperature and output current, are hidden when
                ' singleProcessorFlag is set.
                grid.Rows(4).Visible = False
                grid.Rows(5).Visible = False
            Else
                grid.Rows(4).Visible = True
                grid.Rows(5).Visible = True
            End If

            ' rowCounter is the next free row in column 1; each failed check writes there and
            ' advances it, and errorFlag records that at least one check failed.
            rowCounter = 6
            errorFlag = 0

            grid(0, 6).Value = "System Information"

            ' Bits 0 and 2 of p2SystemStatus and bit 1 of systemStatus1 must all be set for OK;
            ' each clear bit adds one message line, and only this first message gets the error
            ' colors.
            If (realTimeData.p2SystemStatus And 1) = 0 Then              'is configuration valid
                grid(1, rowCounter).Value = "Invalid Configuration"
                grid(1, rowCounter).Style.BackColor = errorBackColor
                grid(1, rowCounter).Style.ForeColor = errorForeColor
                rowCounter += 1
                errorFlag = 1
                checkForNewRow(rowCounter)
            End If

            If (realTimeData.systemStatus1 And 2) = 0 Then               'is co-processor up and running
                grid(1, rowCounter).Value = "Co-Processor Error"
                rowCounter += 1
                errorFlag = 1
                checkForNewRow(rowCounter)
            End If

            If (realTimeData.p2SystemStatus And 4) = 0 Then
                grid(1, rowCounter).Value = "Invalid State"
                rowCounter += 1
                errorFlag = 1
                checkForNewRow(rowCounter)
            End If

            If errorFlag = 0 Then
                grid(1, rowCounter).Value = "OK"
                grid(1, rowCounter).Style.BackColor = gridBackColor
                grid(1, rowCounter).Style.ForeColor = gridForeColor
                rowCounter += 1
                checkForNewRow(rowCounter)
            End If

            ' After the status lines rowCounter is one past the last message, and each item below
            ' increments first, leaving a blank row. With no errors and injector rows shown, OK is
            ' on row 6, counters on rows 8 to 11 and Stack on row 12, so RowCount ends at 13.
            checkForNewRow(rowCounter)

            ' With ignitionOnlyFlag set the injector rows are skipped and the coil rows move up by
            ' two.
            If Not ignitionOnlyFlag Then
                rowCounter += 1
                checkForNewRow(rowCounter)
                grid(0, rowCounter).Value = "Injector Force Close Count"
                grid(1, rowCounter).Value = Format(engineData.stuckInjectorCounter, "F0")

                rowCounter += 1
                checkForNewRow(rowCounter)
                grid(0, rowCounter).Value = "Injector Force Open Count"
                grid(1, rowCounter).Value = Format(engineData.allReadyOnInjectorCounter, "F0")
            End If

            rowCounter += 1
            checkForNewRow(rowCounter)
            grid(0, rowCounter).Value = "Coil Force Close Count"
            grid(1, rowCounter).Value = Format(engineData.stuckCoilCounter, "F0")

            rowCounter += 1
            checkForNewRow(rowCounter)
            grid(0, rowCounter).Value = "Coil Force Open Count"
            grid(1, rowCounter).Value = Format(engineData.allReadyOnCoilCounter, "F0")

            rowCounter += 1
            checkForNewRow(rowCounter)
            grid(0, rowCounter).Value = "Stack"
            grid(1, rowCounter).Value = realTimeData.stackSpace

        Else
            displayOffline()
        End If

    End Sub

    ''' <summary>
    ''' The grid is not refreshed here; the new counter value appears on the next UpdateValues call.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ResetEventCounters(4)
    End Sub

    ''' <summary>
    ''' Writes labels only; the value column stays blank from the clearing in UpdateValues. RowCount
    ''' 13 matches the online layout with one status line and injector rows and drops any extra rows
    ''' left from earlier error lines; row 7 stays as the blank separator.
    ''' </summary>
    Private Sub displayOffline()

        grid.RowCount = 13

        grid(0, 1).Value = "Power On Events"

        grid(0, 2).Value = "Hour Meter HH:MM:SS"

        grid(0, 3).Value = "User Hour Meter HH:MM:SS"

        grid(0, 4).Value = "Board Temperature"

        grid(0, 5).Value = "Total Digital Output Current"

        ' this is a dual processor status
        If singleProcessorFlag Then
            grid.Rows(4).Visible = False
            grid.Rows(5).Visible = False
        Else
            grid.Rows(4).Visible = True
            grid.Rows(5).Visible = True
        End If

        grid(0, 6).Value = "System Information"

        grid(0, 8).Value = "Injector Force Close Count"

        grid(0, 9).Value = "Injector Force Open Count"

        grid(0, 10).Value = "Coil Force Close Count"

        grid(0, 11).Value = "Coil Force Open Count"

    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        ' Ignores clicks until SetupWindow has cleared setupFlag.
        If Not setupFlag Then
            WriteIdle(True)
        End If
    End Sub

End Class
