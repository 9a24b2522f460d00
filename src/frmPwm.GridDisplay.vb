' Maps the selected PWM channel's two-axis table between engineering units and ECU units, keeps
' the axis breakpoints ordered when they are edited, and shows where the live inputs fall in the
' table. pwmLookup converts the live inputs through pwmPickValue into the same ECU units the
' arrays hold and finds the bracketing breakpoints. It then has HighlightGrid recolour those four
' cells and updateCursorDot compute a pixel point, which Grid_Paint draws as a cross. displayState
' fills a two-column status grid whose labels come from setupLables, and all of these share
' myIndex, the lookup indices and the cursor coordinates held on the form.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Drawing.Text
Imports System.Math


Partial Public Class frmPwm
    Inherits System.Windows.Forms.Form

#Region "Variables"
    ' member variables


#End Region

    ''' <summary>
    ''' Clamps value to the range of the axis's input type, converts it to ECU units, and stores it
    ''' only if it stays strictly between its neighbours. With flag True the xType range applies and
    ''' xArray is written, which must decrease. With flag False the yType range applies and yArray
    ''' is written, which must increase. A rejected value shows a message and leaves the array
    ''' unchanged.
    ''' </summary>
    Private Sub adjustPwmXYArray(ByVal value As Single, ByVal index As Integer, ByVal flag As Boolean, Optional ByVal overRideCheck As Boolean = False)
        ' flag corresponds to adjusting either X or Y axis
        ' true = y array
        ' if overridecheck is sent check of greater or less array to
        ' ensure no overlap
        Dim valueType As Byte
        Dim ecuValue As Short
        Dim index2 As Byte
        Dim checkFlag As Boolean
        If flag = True Then
            valueType = engineData.pwm(myIndex).xType
        Else
            valueType = engineData.pwm(myIndex).yType
        End If

        ' For example, TPS 120 is clamped to 100 before conversion, and a battery reading of 13.8
        ' V is stored as 1380.
        Select Case valueType
            Case PWM_TYPE_TPS
                If value > 100.0! Then value = 100.0!
                If value < 0.0! Then value = 0.0!
                ecuValue = PercentToEcuUnits(value)
            Case PWM_TYPE_RPM
                If value > 30000.0! Then value = 30000.0!
                If value < 0.0! Then value = 0.0!
                ecuValue = CShort(value)
            Case PWM_TYPE_BATTERY_VOLT
                If value > 24.0! Then value = 24.0!
                If value < 0.0! Then value = 0.0!
                ecuValue = CShort(value * 100.0!)
            Case PWM_TYPE_ANALOG_1 To PWM_TYPE_ANALOG_7
                If value > 5.0! Then value = 5.0!
                If value < 0.0! Then value = 0.0!
                ecuValue = VoltsToEcuUnits(value, 5.0!)
            Case PWM_TYPE_ANALOG_8
                If value > 22.0! Then value = 22.0!
                If value < 0.0! Then value = 0.0!
                ecuValue = VoltsToEcuUnits(value, 22.0!)
            Case PWM_TYPE_AIR_TEMP, PWM_TYPE_WATER_TEMP, PWM_TYPE_USER_1_TEMP, PWM_TYPE_USER_2_TEMP
                If value < -40.0! Then value = -40.0
                If value > 300.0! Then value = 300.0
                ecuValue = TemperatureToEcuUnits(value)
            Case PWM_TYPE_MAP
                If value < -3000.0! Then value = -3000.0!
                If value > 3000.0! Then value = 3000.0!
                ecuValue = PressureToEcuUnits(value)
            Case PWM_TYPE_BAROMETER
                If value < -3000.0! Then value = -3000.0!
                If value > 3000.0! Then value = 3000.0!
                ecuValue = PressureToEcuUnits(value)
            Case PWM_TYPE_TRACTION_CONTROL_IGNITION
                If value < -100.0! Then value = -100.0!
                If value > 100.0! Then value = 100.0!
                ' Scaled by ten, so -12.5 is stored as -125.
                ecuValue = CShort(value * 10.0!)
            Case PWM_TYPE_FREQ_1 To PWM_TYPE_FREQ_4
                If value < 0.0! Then value = 0.0!
                If value > 6000.0! Then value = 6000.0!
                ecuValue = frequencyToEcuUnits(value)
            Case PWM_TYPE_TIME
                If value < 0.0! Then value = 0.0!
                If value > 300.0! Then value = 300.0!
                ecuValue = TimeToEcuUnits(value)
            Case PWM_TYPE_IAC
                If value < 0.0! Then value = 0.0!
                ecuValue = IacPositionToEcuUnits(value)
            ' An unknown type still falls through to the order check below with ecuValue 0.
            Case Else
                ecuValue = 0
                MsgBox("AdjustPwmXY: Undefined Case " & valueType)
        End Select

        ' make sure in increasing / decreasing array
        checkFlag = False

        Dim k As Integer = myIndex
        ' The upper index of xArray also bounds yArray in the checks below, so both axes are
        ' treated as the same length.
        index2 = UBound(engineData.pwm(k).xArray)

        If flag = True Then
            ' changing y array
            If index = 0 Then
                ' The first entry only has to exceed its right neighbour, and the last only has to
                ' sit below its left neighbour.
                If ecuValue > engineData.pwm(k).xArray(1) Then
                    checkFlag = True
                End If
            ElseIf index = index2 Then
                If ecuValue < engineData.pwm(k).xArray(index2 - 1) Then
                    checkFlag = True
                End If
            Else
                If (ecuValue < engineData.pwm(k).xArray(index - 1)) And _
                    (ecuValue > engineData.pwm(k).xArray(index + 1)) Then
                    checkFlag = True
                End If
            End If

            ' overRideCheck skips the order test so a whole axis can be rewritten in sequence,
            ' even while its entries pass through unordered states.
            If checkFlag = True Or overRideCheck = True Then
                engineData.pwm(k).xArray(index) = ecuValue
            Else
                frmMain.myMsgBox("Y axis must be decreasing", myMsgBoxType.Ok)
            End If
        Else
            ' changing x array
            If index = 0 Then
                ' Mirror of the xArray test with the comparisons reversed, because yArray must
                ' increase.
                If ecuValue < engineData.pwm(k).yArray(1) Then
                    checkFlag = True
                End If
            ElseIf index = index2 Then
                If ecuValue > engineData.pwm(k).yArray(index2 - 1) Then
                    checkFlag = True
                End If
            Else
                If (ecuValue > engineData.pwm(k).yArray(index - 1)) And _
                    (ecuValue < engineData.pwm(k).yArray(index + 1)) Then
                    checkFlag = True
                End If
            End If

            If checkFlag = True Or overRideCheck = True Then
                engineData.pwm(k).yArray(index) = ecuValue
            Else
                frmMain.myMsgBox("X axis must be increasing", myMsgBoxType.Ok)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Paints the four cells around the current lookup red (False) or restores the form's grid
    ''' colour (True), then recomputes the cursor point. Nothing is drawn while offline or when the
    ''' channel is disabled. Cells are addressed as column lookupY and row lookupX, so yArray runs
    ''' across the columns and xArray down the rows.
    ''' </summary>
    Private Sub HighlightGrid(ByVal backGroundFlag As Boolean)
        Dim i As Integer = myIndex
        Dim myColor As Color
        If ecuOnline = False Then
            Return
        End If

        If engineData.pwm(i).enable <= 0 Then
            Return
        End If

        Me.SuspendLayout()
        If backGroundFlag = True Then
            myColor = Me.gridColor
        Else
            myColor = System.Drawing.Color.Red
        End If

        grid.Item(lookupY1, lookupX1).Style.BackColor = myColor
        grid.Item(lookupY1, lookupX2).Style.BackColor = myColor
        grid.Item(lookupY2, lookupX1).Style.BackColor = myColor
        grid.Item(lookupY2, lookupX2).Style.BackColor = myColor
        updateCursorDot()
        Me.ResumeLayout()
        Return
    End Sub

    Private Sub pwmLookup()
        Dim i As Integer = myIndex
        ' The old highlight must be cleared before the lookup indices are reset, or the previously
        ' red cells would stay red.
        HighlightGrid(True)
        Dim index As Byte
        index = UBound(engineData.pwm(i).yArray)

        lookupX1 = 0
        lookupX2 = 0
        lookupY1 = 0
        lookupY2 = 0
        ' look at X array

        xValue = pwmPickValue(engineData.pwm(i).xType)
        yValue = pwmPickValue(engineData.pwm(i).yType)

        ' Each loop keeps the last breakpoint the live value has passed. For yArray 0,1000,2000
        ' and yValue 1500, lookupY1=1 and lookupY2=2. For decreasing xArray the test is reversed.
        ' Below every breakpoint both indices stay 0, and above every breakpoint the upper index
        ' reaches index+1 and is clamped back to index.
        For j As Integer = 0 To index
            If yValue > engineData.pwm(i).yArray(j) Then
                lookupY1 = j
                lookupY2 = CByte(j + 1)
            End If

            If xValue < (engineData.pwm(i).xArray(j)) Then
                lookupX1 = j
                lookupX2 = CByte(j + 1)
            End If
        Next

        ' keep the lookup within the array
        If lookupY2 > index Then lookupY2 = index
        If lookupX2 > index Then lookupX2 = index


        HighlightGrid(False)

    End Sub

    ''' <summary>
    ''' Returns the live reading for an input type in the same units the axis arrays are stored in,
    ''' so pwmLookup can compare them directly. Unknown types yield 0.
    ''' </summary>
    Private Function pwmPickValue(ByVal channelType As Byte) As Single
        Select Case channelType
            Case PWM_TYPE_RPM
                Return realTimeData.rpm.cal
            Case PWM_TYPE_BATTERY_VOLT
                Return realTimeData.battery.cal * 100.0!
            Case PWM_TYPE_TPS
                Return PercentToEcuUnits(realTimeData.tps.cal)
            Case PWM_TYPE_MAP
                Return PressureToEcuUnits(realTimeData.map.cal)
            Case PWM_TYPE_BAROMETER
                Return PressureToEcuUnits(realTimeData.barometer.cal)
            Case PWM_TYPE_AIR_TEMP
                Return TemperatureToEcuUnits(realTimeData.air.cal)
            Case PWM_TYPE_WATER_TEMP
                Return TemperatureToEcuUnits(realTimeData.water.cal)
            Case PWM_TYPE_ANALOG_1
                Return VoltsToEcuUnits(realTimeData.userAnalog(0).cal, 5.0!)
            Case PWM_TYPE_ANALOG_2
                Return VoltsToEcuUnits(realTimeData.userAnalog(1).cal, 5.0!)
            Case PWM_TYPE_ANALOG_3
                Return VoltsToEcuUnits(realTimeData.userAnalog(2).cal, 5.0!)
            Case PWM_TYPE_ANALOG_4
                Return VoltsToEcuUnits(realTimeData.userAnalog(3).cal, 5.0!)
            Case PWM_TYPE_ANALOG_5
                Return VoltsToEcuUnits(realTimeData.userAnalog(4).cal, 5.0!)
            Case PWM_TYPE_ANALOG_6
                Return VoltsToEcuUnits(realTimeData.userAnalog(5).cal, 5.0!)
            Case PWM_TYPE_ANALOG_7
                Return VoltsToEcuUnits(realTimeData.userAnalog(6).cal, 5.0!)
            Case PWM_TYPE_ANALOG_8
                Return VoltsToEcuUnits(realTimeData.userAnalog(7).cal, 22.0!)
            Case PWM_TYPE_USER_1_TEMP
                Return TemperatureToEcuUnits(realTimeData.user1Temp.cal)
            Case PWM_TYPE_USER_2_TEMP
                Return TemperatureToEcuUnits(realTimeData.user2Temp.cal)
            Case PWM_TYPE_TRACTION_CONTROL_IGNITION
                Return compFactors.tcIgnitionComp
            Case PWM_TYPE_FREQ_1
                Return frequencyToEcuUnits(realTimeData.digitalInputFrequency(0).cal)
            Case PWM_TYPE_FREQ_2
                Return frequencyToEcuUnits(realTimeData.digitalInputFrequency(1).cal)
            Case PWM_TYPE_FREQ_3
                Return frequencyToEcuUnits(realTimeData.digitalInputFrequency(2).cal)
            Case PWM_TYPE_FREQ_4
                Return frequencyToEcuUnits(realTimeData.digitalInputFrequency(3).cal)
            Case PWM_TYPE_TIME
                Return TimeToEcuUnits(realTimeData.pwmTime(myIndex))
            Case PWM_TYPE_IAC
                Return realTimeData.iacPosition
        End Select
        Return 0.0!
    End Function


    ''' <summary>
    ''' Computes the pixel position of the operating-point cross. It starts from the centre of the
    ''' cell after the lookup cell in each direction, then offsets it by linear interpolation
    ''' between the bracketing breakpoints.
    ''' </summary>
    Private Sub updateCursorDot()
        Dim j, k As Byte
        Dim x1, y1, x3, y3, y4, y5 As Single
        k = lookupY1 + 1 'cursors should start drawing at grid column and row 1
        j = lookupX1 + 1

        Dim dx, dy As Single
        ' Column 2 and row 2 set the cell size, so all cells are treated as equal in size.
        dx = Grid.Columns(2).Width
        dy = Grid.Rows(2).Height

        x1 = Grid.RowHeadersWidth + (dx * k)
        y1 = Grid.ColumnHeadersHeight + (dy * j)

        Dim myRect As Rectangle
        ' Each branch lands on the same target point: half a column left of cell k and mid-height
        ' of row j. When k or j lies past the last cell, the rectangle of the previous cell is
        ' used instead and the half-cell offset changes sign to compensate.
        If k < Grid.RowCount And j < Grid.ColumnCount Then
            myRect = Grid.GetCellDisplayRectangle(k, j, True)
            x1 = myRect.Left + myRect.Width - 3.0! * dx / 2.0!
            y1 = myRect.Top + myRect.Height - dy / 2.0!
        ElseIf k >= Grid.ColumnCount And j < Grid.RowCount Then
            myRect = Grid.GetCellDisplayRectangle(k - 1, j, True)
            x1 = myRect.Left + myRect.Width - 1.0! * dx / 2.0!
            y1 = myRect.Top + myRect.Height - dy / 2.0!
        ElseIf k < Grid.ColumnCount And j >= Grid.RowCount Then
            myRect = Grid.GetCellDisplayRectangle(k, j - 1, True)
            x1 = myRect.Left + myRect.Width - 3.0! * dx / 2.0!
            y1 = myRect.Top + myRect.Height + dy / 2.0!
        Else
            myRect = Grid.GetCellDisplayRectangle(k - 1, j - 1, True)
            x1 = myRect.Left + myRect.Width - 1.0! * dx / 2.0!
            y1 = myRect.Top + myRect.Height + dy / 2.0!
        End If

        Dim delta As Single
        y3 = yValue
        y4 = engineData.pwm(myIndex).yArray(lookupY1)
        y5 = engineData.pwm(myIndex).yArray(lookupY2)

        ' Example: yArray values 1000 and 2000 with yValue 1500 shift the point right by 0.5*dx.
        ' Equal breakpoints give no shift.
        If y4 = y5 Then
            delta = 0.0!
        Else
            delta = (y3 - y4) / (y5 - y4) * dx
            ' GetCellDisplayRectangle returns an empty rectangle for a cell that is not displayed,
            ' so x1 is pinned near the left edge instead.
            If myRect.X = 0 Then delta = (-x1 + 5)
        End If
        x1 += delta

        x3 = xValue
        y3 = engineData.pwm(myIndex).xArray(lookupX1)
        y4 = engineData.pwm(myIndex).xArray(lookupX2)

        If y4 = y3 Then
            delta = -dy
        Else
            ' Because xArray decreases, a value nearer the upper entry moves the point up. For
            ' xArray(lookupX1)=80, xArray(lookupX2)=60 and xValue 70 this gives -0.5*dy. Equal
            ' entries move it one full row up.
            delta = -(x3 - y4) / (y3 - y4) * dy
        End If
        y1 += delta

        ' A rectangle at the grid's origin edge means the cell is not on screen. Parking the point
        ' at -10 puts the whole cross drawn in Grid_Paint outside the visible area.
        If myRect.X < 2 Then
            cursorDotX = -10.0!
        Else
            cursorDotX = x1
        End If
        If myRect.Y < 2 Then
            cursorDotY = -10.0!
        Else
            cursorDotY = y1
        End If
    End Sub


    ''' <summary>
    ''' Draws the cursor as a 10-pixel X centred on the point stored by updateCursorDot. It paints
    ''' nothing while offline or when the channel is disabled.
    ''' </summary>
    Private Sub Grid_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles grid.Paint

        If ecuOnline = False Then Return
        Dim i As Integer = myIndex
        If engineData.pwm(i).enable <= 0 Then
            Return
        End If

        Dim x1, y1 As Single
        x1 = cursorDotX
        y1 = cursorDotY


        e.Graphics.DrawLine(PenB2, x1 - 5, y1 - 5, x1 + 5, y1 + 5)
        e.Graphics.DrawLine(PenB2, x1 - 5, y1 + 5, x1 + 5, y1 - 5)

    End Sub

    ''' <summary>
    ''' Fills a whole axis with eight evenly spaced values between the two entry boxes, chosen by
    ''' the button's Tag. Example: afText(0)=100 and afText(1)=30 give a step of 10. Tag 0 then
    ''' writes 100,90,...,30 into the decreasing xArray, and any other Tag writes 30,40,...,100 into
    ''' the increasing yArray.
    ''' </summary>
    Private Sub afbuttonClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' button to auto populate the array
        Dim button As Button
        button = CType(sender, Button)

        Dim index As Integer
        index = CType(button.Tag, Integer)

        Dim value1, value2 As Single
        value2 = afText(1).SingleValue
        value1 = afText(0).SingleValue

        ' afText(0) must be the larger value; equal values are rejected as well, which also avoids
        ' a zero step.
        If value2 >= value1 Then
            frmMain.myMsgBox("min must be less than max", myMsgBoxType.Ok)
            Return
        End If

        Dim delta, value As Single
        Dim i As Integer
        If index = 0 Then
            delta = (value2 - value1) / 7.0!
            For i = 0 To 7
                value = value1 + delta * i
                ' The order check is overridden because each entry is compared with neighbours
                ' that have not yet been rewritten.
                Me.adjustPwmXYArray(value, i, True, True)
            Next
        Else
            delta = (value1 - value2) / 7.0!
            For i = 0 To 7
                value = value2 + delta * i
                Me.adjustPwmXYArray(value, i, False, True)
            Next
        End If

        ' The display is refreshed and then the edited channel is sent to the ECU.
        UpdateText()
        frmEthernet.WritePwm(CByte(myIndex))
    End Sub


    ''' <summary>
    ''' The smoothing menu entries each delegate to a routine that acts on the table.
    ''' </summary>
    Private Sub menuSmooth_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuSmooth.Click
        Smooth()
    End Sub

    Private Sub menuSmoothR_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuSmoothR.Click
        SmoothR()
    End Sub

    Private Sub menuSmoothC_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuSmoothC.Click
        SmoothC()
    End Sub

    ''' <summary>
    ''' The grid highlight and cursor are refreshed first, then the status panel text.
    ''' </summary>
    Public Sub updateValues()

        pwmLookup()
        displayState()

    End Sub

    ''' <summary>
    ''' Fills the value column (column 1) of the status grid; column 0 holds the labels. Rows 0 to 4
    ''' are state, Y input, X input, duty and frequency, and rows 5 to 8 are used only in closed
    ''' loop.
    ''' </summary>
    Public Sub displayState()
        Dim i, j As Integer
        Dim pwmState As Byte
        Dim result As Single

        ' Offline, rows whose label is empty stay blank and labelled rows show "--". This keeps
        ' the closed-loop rows hidden after open loop has cleared their labels.
        If ecuOnline = False Then
            For i = 0 To dataGrid.RowCount - 1
                If dataGrid.Item(0, i).Value = "" Then
                    dataGrid.Item(1, i).Value = ""
                Else
                    dataGrid.Item(1, i).Value = "--"
                End If
            Next
            dataGrid.Item(1, 0).Value = "Offline"
            Return
        End If

        If engineData.pwm(myIndex).enable = 0 Then
            dataGrid.Item(1, 0).Value = "Disabled"
            For i = 1 To dataGrid.RowCount - 1
                If dataGrid.Item(0, i).Value = "" Then
                    dataGrid.Item(1, i).Value = ""
                Else
                    dataGrid.Item(1, i).Value = "--"
                End If
            Next
            Return
        End If

        ' Open loop reports the ECU's PWM state and clears both the labels and the values of the
        ' closed-loop rows 5 to 8.
        If engineData.pwm(myIndex).closedLoopFlag = 0 Then



            ' open loop
            pwmState = realTimeData.pwmState(myIndex)
            If pwmState = PWM_STATE_OFF Then
                dataGrid.Item(1, 0).Value = "Off"
            ElseIf pwmState = PWM_STATE_ARMED Then
                dataGrid.Item(1, 0).Value = "Armed"
            ElseIf pwmState = PWM_STATE_START Then
                dataGrid.Item(1, 0).Value = "On"
            Else
                dataGrid.Item(1, 0).Value = "Unknown"
            End If

            dataGrid.Item(0, 6).Value = ""
            dataGrid.Item(0, 5).Value = ""
            dataGrid.Item(0, 7).Value = ""
            dataGrid.Item(0, 8).Value = ""

            dataGrid.Item(1, 6).Value = ""
            dataGrid.Item(1, 5).Value = ""
            dataGrid.Item(1, 7).Value = ""
            dataGrid.Item(1, 8).Value = ""


        Else
            ' closed loop
            dataGrid.Item(1, 0).Value = "Closed Loop"
            ' Labels are assigned in closed loop only, so switching modes shows or hides rows 5 to
            ' 8 on the next refresh.
            dataGrid.Item(0, 6).Value = "Measured Value"
            dataGrid.Item(0, 5).Value = "Desired Value"
            dataGrid.Item(0, 7).Value = "Error"
            dataGrid.Item(0, 8).Value = "Feed Forward"

            ' get format from control type
            Dim myFormat As String
            Dim units As String
            myFormat = pickClosedLoopFormat()
            units = pickClosedLoopUnits()

            dataGrid.Item(1, 5).Value = realTimeData.pwmCtrlDesired(myIndex).ToString(myFormat) & _
                    " " & units
            dataGrid.Item(1, 6).Value = realTimeData.pwmCtrlMeasured(myIndex).ToString(myFormat) & _
                    " " & units
            dataGrid.Item(1, 7).Value = realTimeData.pwmCtrlError(myIndex).ToString(myFormat) & _
                    " " & units
            ' The feed-forward term is converted to a byte and shown as percent duty.
            dataGrid.Item(1, 8).Value = (EcuUnitsToPwm(CByte(realTimeData.pwmFeedForward(myIndex))).ToString("F1") & " %")

        End If

        ' Row 1 shows the Y input (yType) and row 2 the X input (xType), matching the labels set
        ' in setupLables.
        dataGrid.Item(1, 1).Value = pickValuewithUnits(engineData.pwm(myIndex).yType)
        dataGrid.Item(1, 2).Value = pickValuewithUnits(engineData.pwm(myIndex).xType)

        dataGrid.Item(1, 3).Value = (EcuUnitsToPwm(realTimeData.pwmDuty(myIndex)).ToString("F1") & " %")

        ' Channels 0, 1, 4 and 5 share frequency index A; every other channel uses index B.
        If myIndex = 0 Or myIndex = 1 Or myIndex = 4 Or myIndex = 5 Then
            dataGrid.Item(1, 4).Value = pwmFrequencyArray(engineData.pwmFrequencyIndexA).ToString("F1") & " Hz"
        Else
            dataGrid.Item(1, 4).Value = pwmFrequencyArray(engineData.pwmFrequencyIndexB).ToString("F1") & " Hz"
        End If


    End Sub


    ''' <summary>
    ''' Writes the fixed labels for rows 0 to 4. The labels for rows 1 and 2 follow the channel's
    ''' yType and xType, so they must be refreshed when those types change.
    ''' </summary>
    Private Sub setupLables()
        dataGrid.Item(0, 0).Value = "State"
        dataGrid.Item(0, 2).Value = pickLabel(engineData.pwm(myIndex).xType)
        dataGrid.Item(0, 1).Value = pickLabel(engineData.pwm(myIndex).yType)
        dataGrid.Item(0, 3).Value = "PWM Duty Cycle"
        dataGrid.Item(0, 4).Value = "PWM Frequency"
    End Sub


End Class
