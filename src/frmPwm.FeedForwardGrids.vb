' Edits the PWM feed-forward map of the output selected by myIndex: a duty-cycle row (grid 0) over
' a reference axis row (grid 1), with four columns each. Begin-edit records the selected cells'
' bounding box in shared fields. End-edit writes the typed value to every selected column through
' adjustFFArray, which converts it to ECU units, stores it in engineData and redisplays it. Axis
' values must rise strictly from left to right unless a smoothing caller bypasses the check. Each
' accepted change is sent with frmEthernet.WritePwm. updateNames relabels the channel list and
' axis captions from the current closed-loop type.
Partial Public Class frmPwm
    Inherits Form


    Private Sub updateNames()
        Dim label As String
        ' The whole refresh is skipped while setupFlag is set, so controls are not rewritten as
        ' the form is being filled.
        If setupFlag = False Then
            ' update names of channels
            With ctrlType
                .Items.Clear()
                Dim i As Integer = 0
                Dim upperBound As Integer = UBound(pwmClosedLoopTypeArray)
                For j As Integer = i To upperBound
                    ' Slots in the user range show the configured analog channel name instead of
                    ' the fixed text: USER_1 maps to analogChannelName(0), USER_2 to (1), and so
                    ' on.
                    If j >= PWM_CLOSED_LOOP_TYPE_USER_1 AndAlso j <= PWM_CLOSED_LOOP_TYPE_USER_8 Then
                        .Items.Add(engineData.analogChannelName(j - PWM_CLOSED_LOOP_TYPE_USER_1).nameString)
                    Else
                        .Items.Add(pwmClosedLoopTypeArray(j))
                    End If
                Next
            End With
            ' This only works because the list was built with one entry per type number, so list
            ' position equals closedLoopType.
            ctrlType.SelectedIndex = engineData.pwm(myIndex).closedLoopType

            ' update labels on x axis of feed forward map
            label = ""
            ' In open loop the axis is duty cycle; in closed loop it is the input selected by
            ' closedLoopType, with units taken from the live data where they vary.
            If engineData.pwm(myIndex).closedLoopFlag = 0 Then
                label = "PWM Duty Cycle (%)"
            Else
                Dim tableType As Byte
                tableType = engineData.pwm(myIndex).closedLoopType
                Select Case tableType
                    Case PWM_CLOSED_LOOP_TYPE_ANALOG_1
                        label = "Analog #1 (volts)"
                    Case PWM_CLOSED_LOOP_TYPE_ANALOG_2
                        label = "Analog #2 (volts)"
                    Case PWM_CLOSED_LOOP_TYPE_ANALOG_3
                        label = "Analog #3 (volts)"
                    Case PWM_CLOSED_LOOP_TYPE_ANALOG_4
                        label = "Analog #4 (volts)"
                    Case PWM_CLOSED_LOOP_TYPE_ANALOG_5
                        label = "Analog #5 (volts)"
                    Case PWM_CLOSED_LOOP_TYPE_ANALOG_6
                        label = "Analog #6 (volts)"
                    Case PWM_CLOSED_LOOP_TYPE_ANALOG_7
                        label = "Analog #7 (volts)"
                    Case PWM_CLOSED_LOOP_TYPE_ANALOG_8
                        label = "Analog #8 (volts)"
                    Case PWM_CLOSED_LOOP_TYPE_USER_1
                        label = engineData.analogChannelName(0).nameString
                    Case PWM_CLOSED_LOOP_TYPE_USER_2
                        label = engineData.analogChannelName(1).nameString
                    Case PWM_CLOSED_LOOP_TYPE_USER_3
                        label = engineData.analogChannelName(2).nameString
                    Case PWM_CLOSED_LOOP_TYPE_USER_4
                        label = engineData.analogChannelName(3).nameString
                    Case PWM_CLOSED_LOOP_TYPE_USER_5
                        label = engineData.analogChannelName(4).nameString
                    Case PWM_CLOSED_LOOP_TYPE_USER_6
                        label = engineData.analogChannelName(5).nameString
                    Case PWM_CLOSED_LOOP_TYPE_USER_7
                        label = engineData.analogChannelName(6).nameString
                    Case PWM_CLOSED_LOOP_TYPE_USER_8
                        label = engineData.analogChannelName(7).nameString
                    Case PWM_CLOSED_LOOP_TYPE_AIR
                        label = "Air Temp (" + realTimeData.air.unit + ")"
                    Case PWM_CLOSED_LOOP_TYPE_WATER
                        label = "Water Temp (" + realTimeData.water.unit + ")"
                    Case PWM_CLOSED_LOOP_TYPE_TPS
                        label = "TPS (%)"
                    Case PWM_CLOSED_LOOP_TYPE_MAP
                        label = "MAP (" + Trim(realTimeData.map.unit) + ")"
                    Case Else
                        label = "Unknown"
                End Select
            End If
            frame(0).Text = label
            ' The same caption is used for the map axis and for the desired-value frame.
            myFrame(1).Text = "Desired Value: " + label
        End If
    End Sub


#Region "feed forward grid"

    Private Sub myGridBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs)
        Dim senderGrid As MyOtherDataGridView = DirectCast(sender, MyOtherDataGridView)
        ' The grid's Tag holds its index: 0 for the duty-cycle row, 1 for the reference axis.
        Dim gridIndex As Integer = CInt(senderGrid.Tag)

        ' began editing
        myGrid(gridIndex).Item(e.ColumnIndex, e.RowIndex).Style.BackColor = Color.White
        ' The selection is captured before the edit so that end-edit can apply the new value to
        ' every selected cell, not only the edited one.
        FindMaxMinSelectedRegionMyGrid(CByte(gridIndex))
    End Sub

    Private Sub myGridEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)
        Dim senderGrid As MyOtherDataGridView = DirectCast(sender, MyOtherDataGridView)
        Dim gridIndex As Integer = CInt(senderGrid.Tag)

        ' finished editing
        Dim myBackColor As Color
        Dim adjusted As Single
        ' The normal colour is kept only when the output is enabled and in closed loop; otherwise
        ' the cell goes back to the disabled colour.
        If engineData.pwm(myIndex).enable > 0 And engineData.pwm(myIndex).closedLoopFlag > 0 Then
            If gridIndex = 0 Then
                myBackColor = myGridColor
            Else
                myBackColor = myAxisColor
            End If
        Else
            myBackColor = DISABLE_COLOR
        End If
        With myGrid(gridIndex)
            .Item(e.ColumnIndex, e.RowIndex).Style.BackColor = myBackColor

            ' If Escape cancelled the edit, nothing is stored or sent.
            If .myEscKeyPressedFlag = False Then
                Dim value As Single
                Try
                    value = CSng(.Item(e.ColumnIndex, e.RowIndex).Value)
                Catch
                    ' When the text cannot be parsed, the stored ECU value is converted back to
                    ' display units, so the cell returns to its previous value.
                    If gridIndex = 0 Then
                        value = EcuUnitsToClosedLoopPwmByte(engineData.pwm(myIndex).feedForwardPwmArray(e.ColumnIndex), True)
                    Else
                        value = EcuUnitsToClosedLoopPwmByte(engineData.pwm(myIndex).feedForwardRefArray(e.ColumnIndex), False)
                    End If
                    ' The selection box is narrowed to the edited cell, so a bad entry never
                    ' rewrites other selected cells.
                    selectedRowMin = e.RowIndex : selectedRowMax = e.RowIndex : selectedColMin = e.ColumnIndex : selectedColMax = e.ColumnIndex
                End Try
                ' Only the column index reaches adjustFFArray, because each grid has a single row.
                ' A selection over columns 1 to 3 writes the same value into all three.
                For row As Int32 = selectedRowMin To selectedRowMax
                    For col As Int32 = selectedColMin To selectedColMax
                        adjusted = adjustFFArray(value, col, CByte(gridIndex), False)
                    Next
                Next
                Dim ret As Boolean
                ' The whole PWM channel is sent to the ECU once, after all columns are updated.
                ret = frmEthernet.WritePwm(CByte(myIndex))
            End If
        End With
    End Sub
#End Region

#Region "cursor"
    Private Sub FindMaxMinSelectedRegionMyGrid(ByVal index As Byte)
        Dim col As Int32
        Dim row As Int32
        With myGrid(index)
            Dim cnt As Int32 = .GetCellCount(DataGridViewElementStates.Selected)

            ' With no selected cells the previous bounds stay in the shared fields unchanged.
            If cnt <> 0 Then
                selectedRowMax = .SelectedCells(0).RowIndex
                selectedRowMin = .SelectedCells(0).RowIndex
                selectedColMax = .SelectedCells(0).ColumnIndex
                selectedColMin = .SelectedCells(0).ColumnIndex

                ' The first selected cell sets the starting bounds, and the rest widen them to the
                ' smallest enclosing rectangle.
                If cnt >= 2 Then
                    For i As Int32 = 1 To cnt - 1
                        row = .SelectedCells(i).RowIndex
                        col = .SelectedCells(i).ColumnIndex
                        If selectedRowMax < row Then selectedRowMax = row
                        If selectedRowMin > row Then selectedRowMin = row
                        If selectedColMax < col Then selectedColMax = col
                        If selectedColMin > col Then selectedColMin = col
                    Next
                End If
            End If
        End With
    End Sub
#End Region

#Region "helper functions"
    ''' <summary>
    ''' Converts a display value to its ECU byte, stores it in the map and shows the round-tripped
    ''' value. The byte is returned even when an axis value is rejected.
    ''' </summary>
    Private Function adjustFFArray(ByVal value As Single, ByVal col As Int32, ByVal index As Byte, ByVal doNotCheck As Boolean) As Byte
        Dim returnValue As Byte
        If index = 0 Then
            returnValue = ClosedLoopPwmToEcuUnitsByte(value, True)
            engineData.pwm(myIndex).feedForwardPwmArray(col) = returnValue
            myGrid(index).Item(col, 0).Value = decodeCtrlData(returnValue, True)
        Else
            Dim outOfBounds As Boolean = False
            returnValue = ClosedLoopPwmToEcuUnitsByte(value, False)
            ' Each axis cell must lie strictly between its neighbours. For example, with a stored
            ' axis of 10, 20, 30, 40, a new column 1 value of 30 equals column 2 and is rejected.
            If col = 0 Then
                If returnValue >= engineData.pwm(myIndex).feedForwardRefArray(1) Then outOfBounds = True
            ElseIf col = 3 Then
                If returnValue <= engineData.pwm(myIndex).feedForwardRefArray(2) Then outOfBounds = True
            End If
            If col = 1 Then
                If returnValue <= engineData.pwm(myIndex).feedForwardRefArray(0) _
                Or returnValue >= engineData.pwm(myIndex).feedForwardRefArray(2) Then outOfBounds = True
            End If
            If col = 2 Then
                If returnValue <= engineData.pwm(myIndex).feedForwardRefArray(1) _
                Or returnValue >= engineData.pwm(myIndex).feedForwardRefArray(3) Then outOfBounds = True
            End If

            ' Smoothing writes columns left to right, so an intermediate state can break the
            ' ordering even when the final result is increasing; doNotCheck skips the test for
            ' those callers.
            If doNotCheck = True Then outOfBounds = False

            If outOfBounds = False Then
                engineData.pwm(myIndex).feedForwardRefArray(col) = returnValue
                myGrid(index).Item(col, 0).Value = decodeCtrlData(returnValue, False)
            Else
                frmMain.myMsgBox("axis must be increasing!", myMsgBoxType.Critical)
                ' After a rejection the grid is redrawn from the stored data, which discards the
                ' typed value.
                Call UpdateText()
            End If
        End If

        Return returnValue
    End Function

    ''' <summary>
    ''' Replaces columns colMin to colMax with a straight line between the two end cells' shown
    ''' values. For ends of 10 and 40 over columns 0 to 3, the slope is 10, giving 10, 20, 30, 40.
    ''' </summary>
    Private Sub SmoothGrid(ByVal colMin As Integer, ByVal colMax As Integer, ByVal index As Integer)
        Dim n As Integer
        Dim totalCols As Integer = colMax - colMin
        ' A one-column range would divide by zero, so it is left as is.
        If totalCols <> 0 Then
            Dim m As Single
            Dim y As Single
            Dim yMin As Single
            Dim yMax As Single
            yMax = CSng(myGrid(index).Item(colMax, 0).Value)
            yMin = CSng(myGrid(index).Item(colMin, 0).Value)
            m = (yMax - yMin) / totalCols
            For n = colMin To colMax
                y = yMin + m * (n - colMin)
                Call adjustFFArray(y, n, CByte(index), True)
            Next
        End If
    End Sub
#End Region

#Region "smooth options"


    Private Sub afbutton1Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' smooth 1st row
        Dim n As Int32
        Dim senderButton As Button = CType(sender, Button)
        Dim index As Int32 = CInt(senderButton.Tag)
        Dim y As Single
        Dim yMax As Single
        Dim yMin As Single

        Dim m As Single
        ' Here afText1(1) is taken as the minimum and afText1(0) as the maximum.
        yMin = afText1(1).SingleValue
        yMax = afText1(0).SingleValue
        If yMin < yMax Then
            ' Four evenly spaced axis points are written into grid 1. For a min of 1 and a max of
            ' 4 the step is 1, giving 1, 2, 3, 4, which is always increasing because min < max.
            m = (yMax - yMin) / 3
            For n = 0 To 3
                y = yMin + m * n
                adjustFFArray(y, n, 1, True)
            Next
            Call UpdateText()
            frmEthernet.WritePwm(CByte(myIndex))
        Else
            frmMain.myMsgBox("min must be less than max", myMsgBoxType.Ok)
        End If
    End Sub
#End Region

#Region "misc"
    Private Sub advancedDisabletextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        If setupFlag = False Then
            Dim value As Byte = PwmToEcuUnits(CSng(advancedDisableText.SingleValue))
            ' The value is compared in ECU units, so a text change that converts to the same byte
            ' does not trigger a send.
            If value <> engineData.pwm(myIndex).disableValue Then
                engineData.pwm(myIndex).disableValue = value
                frmEthernet.WritePwm(CByte(myIndex))
            End If
        End If
    End Sub
#End Region

End Class
