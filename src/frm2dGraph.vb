''' <summary>
''' The 2D parameter plot: the curve of the MAP compensation, fuel angle or user input window that
''' last had focus, one parameter (y) against another (x). Those windows call frmMain.draw2Dgraph
''' when they are activated or changed.
''' </summary>
Public Class frm2dGraph
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Indexes frmGlobal.saveWindow for this window's saved bounds and state, and is the value put
    ''' in windowWithFocus while this window is active.
    ''' </summary>
    Private windowNumber As Integer
    ''' <summary>
    ''' The window whose curve is drawn, 0 until one of them has had focus. The plot keeps it
    ''' while it has focus itself.
    ''' </summary>
    Friend graphWindow As Integer
    ''' <summary>
    ''' Paint takes the first element as the left edge and the last as the right edge of the x
    ''' range, so the points map left to right in array order.
    ''' </summary>
    Friend xValue() As Single
    ''' <summary>
    ''' yValue(curve, point); the MAP compensation has two curves, fuel and ignition.
    ''' </summary>
    Friend yValue(,) As Single
    ''' <summary>
    ''' One label per curve, indexed like the first dimension of yValue.
    ''' </summary>
    Private yName() As String
    Private xName As String
    Private titleText As String
    ''' <summary>
    ''' Curve c is drawn in curveColor(c); the two entries cover the one or two curves updateGraph
    ''' builds.
    ''' </summary>
    Private curveColor() As Color = {Color.LimeGreen, Color.Yellow}
    Private plotGridPen As Pen = New Pen(Color.Green, 1)

    Public Sub New()
        Me.Text = "2D Parameter Plot"
        Me.Font = New Font("Arial", CSng(frmGlobal.fontSize8), FontStyle.Regular)
        Me.BackColor = Color.Black
        Me.StartPosition = FormStartPosition.Manual
        ' Double buffering with AllPaintingInWmPaint draws each frame off screen, and ResizeRedraw
        ' repaints the whole client area on every resize, which the plot needs because its
        ' rectangle is computed from ClientSize.
        Me.DoubleBuffered = True
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        Me.SetStyle(ControlStyles.ResizeRedraw, True)
        ' Because this is GRAPH2D_WINDOW, focus on the plot itself matches no case in updateGraph,
        ' so graphWindow and the current curve stay as they were.
        windowNumber = GRAPH2D_WINDOW
    End Sub

    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        frmGlobal.windowWithFocus = windowNumber
    End Sub

    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        frmGlobal.windowWithFocus = 0
    End Sub

    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Only a user close clears the open flag; any other close reason leaves it as it was.
        If e.CloseReason = CloseReason.UserClosing Then
            frmGlobal.saveWindow(windowNumber).open = False
        End If
        frmGlobal.saveWindow(windowNumber).windowState = CInt(Me.WindowState)
        ' With the flag set the close is cancelled and the form is only hidden, so this instance
        ' and its arrays remain for a later SetupWindow.
        If frmGlobal.overrideDisposeFlag Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' The graph is loaded before the window is shown: showing it moves the focus, and with it
    ''' windowWithFocus, to this window.
    ''' </summary>
    Public Sub SetupWindow()
        frmGlobal.saveWindow(windowNumber).open = True
        ' Saved bounds are applied only in the normal state; the saved state is then restored over
        ' them.
        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = frmGlobal.saveWindow(windowNumber).top
            Me.Left = frmGlobal.saveWindow(windowNumber).left
            Me.Width = frmGlobal.saveWindow(windowNumber).width
            Me.Height = frmGlobal.saveWindow(windowNumber).height
        End If
        Me.WindowState = frmGlobal.saveWindow(windowNumber).windowState
        updateGraph()
        Me.Visible = True
    End Sub

    Public Sub SaveFormPosition()
        ' Only normal-state bounds are saved, so a maximized or minimized size never overwrites
        ' them.
        If Me.WindowState = FormWindowState.Normal Then
            frmGlobal.saveWindow(windowNumber).top = Me.Top
            frmGlobal.saveWindow(windowNumber).left = Me.Left
            frmGlobal.saveWindow(windowNumber).width = Me.Width
            frmGlobal.saveWindow(windowNumber).height = Me.Height
        End If
    End Sub

    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        ' ResizeEnd is raised after a move as well as a resize, so both are saved.
        SaveFormPosition()
    End Sub

    ''' <summary>
    ''' Reloads the curve from the window with focus, or from the last one plotted when the focus
    ''' is on a window without a curve.
    ''' </summary>
    Public Sub updateGraph()
        Dim i As Integer
        Dim n As Integer

        ' Any other window with focus, or none (0), leaves graphWindow and therefore the plotted
        ' curve unchanged.
        Select Case frmGlobal.windowWithFocus
            Case FUEL_ANGLE_WINDOW, COMP_MAP_WINDOW, USER0_WINDOW To USER7_WINDOW
                graphWindow = frmGlobal.windowWithFocus
        End Select

        With frmGlobal.engineData
            ' While graphWindow is 0 no case matches and the arrays stay unset; Paint checks for 0
            ' before it touches them.
            Select Case graphWindow
                Case FUEL_ANGLE_WINDOW
                    ' n is an upper bound, so each curve has n + 1 points; fuelAngleArray is read
                    ' over the same index range as rpmArray.
                    n = UBound(frmGlobal.arrayData.rpmArray)
                    ReDim xValue(n)
                    ' ReDim discards the previous contents; the loop below refills every element.
                    ReDim yValue(0, n)
                    For i = 0 To n
                        xValue(i) = frmGlobal.arrayData.rpmArray(i)
                        yValue(0, i) = frmGlobal.EcuUnitsToAngle(.fuelAngleArray(i))
                    Next
                    titleText = "Fuel Angle"
                    xName = "RPM"
                    yName = New String() {"Fuel Angle (deg)"}

                Case COMP_MAP_WINDOW
                    n = UBound(.mapCompMapArray)
                    ReDim xValue(n)
                    ' Two rows share the pressure breakpoints: row 0 is fuel in percent
                    ' (LimeGreen), row 1 ignition in degrees (Yellow).
                    ReDim yValue(1, n)
                    For i = 0 To n
                        xValue(i) = frmGlobal.EcuUnitsToPressure(.mapCompMapArray(i))
                        yValue(0, i) = frmGlobal.EcuUnitsToPercent(.mapCompFuelArray(i))
                        yValue(1, i) = frmGlobal.EcuUnitsToAngle(.mapCompIgnitionArray(i))
                    Next
                    titleText = "MAP Compensation"
                    ' A systemPressureType of 1 is labelled kPa and any other value psi.
                    If .systemPressureType = 1 Then
                        xName = "MAP (kPa)"
                    Else
                        xName = "MAP (psi)"
                    End If
                    yName = New String() {"Fuel (%)", "Ignition (deg)"}

                Case USER0_WINDOW To USER7_WINDOW
                    ' u runs 0 to 7 and selects engineData.user(u); the title counts from 1, so
                    ' USER0_WINDOW + 2 gives u = 2 and "U3: " plus the name.
                    Dim u As Integer = graphWindow - USER0_WINDOW
                    ' channelArray is read over the same index range as typeArray.
                    n = UBound(.user(u).typeArray)
                    ReDim xValue(n)
                    ReDim yValue(0, n)
                    For i = 0 To n
                        xValue(i) = userChannelValue(.user(u).channel, .user(u).channelArray(i))
                        ' Only USER_TYPE_MODIFY_FUEL is shown as a percentage; every other type is
                        ' shown as an ignition angle.
                        If .user(u).type = USER_TYPE_MODIFY_FUEL Then
                            yValue(0, i) = frmGlobal.EcuUnitsToPercent(.user(u).typeArray(i))
                        Else
                            yValue(0, i) = frmGlobal.EcuUnitsToAngle(.user(u).typeArray(i))
                        End If
                    Next
                    titleText = "U" & (u + 1) & ": " & Trim(.user(u).nameString)
                    xName = frmGlobal.userInputChannelArray(.user(u).channel)
                    If .user(u).type = USER_TYPE_MODIFY_FUEL Then
                        yName = New String() {"Compensation - Fuel (%)"}
                    Else
                        yName = New String() {"Compensation - Ignition (deg)"}
                    End If
            End Select
        End With

        ' Refresh invalidates and repaints at once, so the new curve appears without waiting for
        ' the next paint.
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' A user input breakpoint in the units of its channel, as the user input window shows it.
    ''' </summary>
    Private Function userChannelValue(ByVal channel As Integer, ByVal data As Short) As Single
        ' Each Case range covers the channel constants between its two ends; a channel outside
        ' every range is plotted in raw units, so data 250 plots as 250.
        Select Case channel
            Case USER_CHANNEL_ANALOG_1 To USER_CHANNEL_ANALOG_8
                Return frmGlobal.EcuUnitsToVolts(data)
            Case USER_CHANNEL_FREQUENCY_1 To USER_CHANNEL_FREQUENCY_4
                Return frmGlobal.EcuUnitsToFrequency(data)
            Case USER_CHANNEL_TPS
                Return frmGlobal.EcuUnitsToPercent(data)
            Case USER_CHANNEL_PWM_DUTY_1 To USER_CHANNEL_PWM_DUTY_8
                Return frmGlobal.EcuUnitsToPwm(data)
            Case USER_CHANNEL_USER_TEMP_1 To USER_CHANNEL_USER_TEMP_2
                Return frmGlobal.EcuUnitsToTemperature(data)
            Case USER_CHANNEL_MAP To USER_CHANNEL_BARO
                Return frmGlobal.EcuUnitsToPressure(data)
            Case Else
                Return data
        End Select
    End Function

    ''' <summary>
    ''' x runs over the breakpoints from left to right; each curve has its own y range, with its
    ''' limits written in its colour, the first curve on the left and the second on the right.
    ''' </summary>
    Private Sub frm2dGraph_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        Dim g As Graphics = e.Graphics
        ' Leaves 60 px on each side for the y limits and 25 px above and below for the title and x
        ' labels; a 400 x 300 client area gives a 280 x 250 plot at (60, 25).
        Dim plot As New Rectangle(60, 25, Me.ClientSize.Width - 120, Me.ClientSize.Height - 50)
        Dim xMin, xMax, yMin, yMax As Single
        Dim i, c As Integer
        Dim pts() As PointF

        ' Also shows the hint when the window is too small, for example a client width under 130
        ' makes the plot narrower than 10 px.
        If graphWindow = 0 Or plot.Width < 10 Or plot.Height < 10 Then
            g.DrawString("Click a MAP compensation, fuel angle or user input window to plot it.", Me.Font, Brushes.White, 10, 10)
            Exit Sub
        End If

        g.DrawString(titleText, Me.Font, Brushes.White, plot.Left + (plot.Width - g.MeasureString(titleText, Me.Font).Width) / 2, 5)
        g.DrawString(xName, Me.Font, Brushes.White, plot.Left + (plot.Width - g.MeasureString(xName, Me.Font).Width) / 2, plot.Bottom + 5)

        xMin = xValue(0)
        xMax = xValue(UBound(xValue))
        ' Equal ends would divide by zero below; a single breakpoint at 1000 gives the range 1000
        ' to 1001 and sits on the left edge.
        If xMax = xMin Then xMax = xMin + 1
        g.DrawString(xMin.ToString("G5"), Me.Font, Brushes.White, plot.Left, plot.Bottom + 5)
        g.DrawString(xMax.ToString("G5"), Me.Font, Brushes.White, plot.Right - g.MeasureString(xMax.ToString("G5"), Me.Font).Width, plot.Bottom + 5)

        ' one grid line at each breakpoint, and the quarters of the y range
        For i = 0 To UBound(xValue)
            ' With xMin 500, xMax 6500, plot left 60 and width 280, a breakpoint at 3500 maps to
            ' 60 + 0.5 * 280 = 200.
            Dim x As Single = plot.Left + (xValue(i) - xMin) / (xMax - xMin) * plot.Width
            g.DrawLine(plotGridPen, x, plot.Top, x, plot.Bottom)
        Next
        ' Five lines, i = 0 to 4: top, the three quarters and bottom; they divide the plot height,
        ' not particular y values.
        For i = 0 To 4
            g.DrawLine(plotGridPen, plot.Left, plot.Top + i * plot.Height / 4.0!, plot.Right, plot.Top + i * plot.Height / 4.0!)
        Next

        ' UBound(yValue, 1) is 0 for a single curve and 1 for MAP compensation; each curve is
        ' scaled to its own minimum and maximum.
        For c = 0 To UBound(yValue, 1)
            yMin = yValue(c, 0)
            yMax = yValue(c, 0)
            For i = 1 To UBound(xValue)
                If yValue(c, i) < yMin Then yMin = yValue(c, i)
                If yValue(c, i) > yMax Then yMax = yValue(c, i)
            Next
            ' A flat curve is widened by 1 each way so it sits at half height; all values at 5
            ' give the range 4 to 6.
            If yMax = yMin Then
                yMax = yMax + 1
                yMin = yMin - 1
            End If

            ReDim pts(UBound(xValue))
            For i = 0 To UBound(xValue)
                ' Screen y grows downward, so yMax maps to plot.Top and yMin to plot.Bottom; with
                ' yMin 0, yMax 20, top 25 and height 250, a value of 5 lands at 275 - 0.25 * 250 =
                ' 212.5.
                pts(i) = New PointF(plot.Left + (xValue(i) - xMin) / (xMax - xMin) * plot.Width, _
                                    plot.Bottom - (yValue(c, i) - yMin) / (yMax - yMin) * plot.Height)
            Next

            ' Using disposes the pen and brush after each curve.
            Using myPen As New Pen(curveColor(c), 2), myBrush As New SolidBrush(curveColor(c))
                g.DrawLines(myPen, pts)
                For i = 0 To UBound(pts)
                    ' A 5 x 5 marker centred on each point, starting 2 px up and left of it.
                    g.FillRectangle(myBrush, pts(i).X - 2, pts(i).Y - 2, 5, 5)
                Next
                ' Curve 0 labels its limits at x = 2 in the left margin, curve 1 just right of the
                ' plot; the limits shown are the widened ones when the curve was flat.
                Dim labelX As Single = If(c = 0, 2, plot.Right + 4)
                g.DrawString(yMax.ToString("G5"), Me.Font, myBrush, labelX, plot.Top)
                g.DrawString(yMin.ToString("G5"), Me.Font, myBrush, labelX, plot.Bottom - Me.Font.Height)
                ' Curve 0's name is aligned to the plot's left edge and curve 1's to its right
                ' edge, on the title's line.
                g.DrawString(yName(c), Me.Font, myBrush, If(c = 0, plot.Left, plot.Right - g.MeasureString(yName(c), Me.Font).Width), 5)
            End Using
        Next
    End Sub

End Class
