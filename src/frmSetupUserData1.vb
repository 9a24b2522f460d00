' Edits the two-point calibration of one analog channel in a small dialog; the channel is the
' index passed to the constructor. The constructor builds the controls and then fills them from
' frmGlobal.engineData. Each edit in a text box or the range combo is converted back to ECU units
' and stored in engineData. It is sent with frmEthernet.WriteUserData only when the stored value
' actually changes, and then every box is reloaded. Voltages use the volts helpers, while the two
' values use the user-analog helpers, which depend on the stored range, so changing the range
' redisplays both values.
Option Explicit On
Public Class frmSetupUserData1

    ''' <summary>
    ''' Five captions: the range caption, the two point rows, and the Voltage and Value column
    ''' headings.
    ''' </summary>
    Dim calLabel(4) As Label
    ''' <summary>
    ''' Four boxes in a 2x2 grid: indexes 0 and 2 hold the voltages of points 1 and 2, and indexes 1
    ''' and 3 hold their values.
    ''' </summary>
    Dim calText(3) As MyTextBox
    Dim calCombo As MyComboBox
    Dim doneButton As Button

    Dim titleStr As String
    Dim nameLabel As Label
    ''' <summary>
    ''' Channel index into the engineData calibration arrays, kept for every later read and write.
    ''' </summary>
    Dim myIndex As Byte

    Public Sub New(ByVal typeFlag As Byte, ByVal nameStr As String)
        InitializeComponent()

        myIndex = typeFlag

        Me.Size = New Point(200, 250)
        Me.Text = "Calibrate"

        titleStr = Trim(nameStr)

        ' setupForm must run first, because loadData writes into the controls it creates.
        setupForm()
        loadData()
    End Sub

    Private Sub setupForm()
        Dim i, j, k As Integer

        nameLabel = New Label
        Me.Controls.Add(nameLabel)
        With nameLabel
            .AutoSize = True
            .Text = titleStr
            ' With AutoSize on, Width already matches the text here, so this centers the title in
            ' the client area.
            .Location = New Point((Me.ClientSize.Width - .Width) / 2, 15)
        End With
        For i = 0 To UBound(calLabel)
            calLabel(i) = New Label : Me.Controls.Add(calLabel(i)) : With calLabel(i) : .AutoSize = True : End With
        Next i
        calLabel(0).Text = "Range"
        calLabel(1).Text = "Point #1"
        calLabel(2).Text = "Point #2"
        calLabel(3).Text = "Voltage"
        calLabel(4).Text = "Value"
        calLabel(0).Location = New Point(10, nameLabel.Bottom + 20)

        calCombo = New MyComboBox
        Me.Controls.Add(calCombo)
        With calCombo
            .Width = 100
            .MyFormatFlag = TextFormatFlags.HorizontalCenter
            .Items.Clear()
            For j = 0 To UBound(frmGlobal.analogChannelRangeArray)
                .Items.Add(frmGlobal.analogChannelRangeArray(j))
            Next j
            ' Set before the handler is attached, so this default never triggers a write; loadData
            ' then selects the stored range.
            .SelectedIndex = 0
            .Location = New Point(calLabel(0).Right + 20, calLabel(0).Top - frmGlobal.LabelToTextBoxOffset)
            AddHandler .SelectedIndexChanged, AddressOf calCombo_SelectedIndexChanged
        End With

        For k = 0 To UBound(calText)
            calText(k) = New MyTextBox : Me.Controls.Add(calText(k))
            With calText(k)
                .Width = 50 : .TextAlign = HorizontalAlignment.Center
                .myMinValue = -32000 : .myMaxValue = 32000 : .myFormat = "F2"
                ' The Tag carries the grid slot so the one LostFocus handler can tell which box
                ' lost focus.
                .Tag = k
                AddHandler .LostFocus, AddressOf calText_LostFocus
            End With
        Next k

        doneButton = New Button
        Me.Controls.Add(doneButton)
        With doneButton
            .Text = "Done"
            .Location = New Point((Me.ClientSize.Width - doneButton.Width) / 2, Me.ClientSize.Height - doneButton.Height - 10)
            AddHandler .Click, AddressOf doneButton_click
        End With

        ' Column positions hang off the Voltage and Value headings; the Voltage column starts just
        ' past the Point #1 label's width plus 20, so the row captions fit to its left.
        calLabel(3).Location = New Point(calLabel(1).Width + 20, calCombo.Bottom + 20)
        calLabel(4).Location = New Point(calLabel(3).Right + 20, calLabel(3).Top)
        calLabel(1).Location = New Point(10, calLabel(3).Bottom + 20)
        calLabel(2).Location = New Point(10, calLabel(1).Bottom + 20)

        calText(0).Location = New Point(calLabel(3).Left, calLabel(1).Top - frmGlobal.LabelToTextBoxOffset)
        calText(1).Location = New Point(calLabel(4).Left, calText(0).Top)
        calText(2).Location = New Point(calLabel(3).Left, calLabel(2).Top - frmGlobal.LabelToTextBoxOffset)
        calText(3).Location = New Point(calLabel(4).Left, calText(2).Top)

    End Sub

    Private Sub doneButton_click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

    Private Sub loadData()
        ' The handler is attached by now, but the selection it sees equals the stored range, so it
        ' writes nothing.
        calCombo.SelectedIndex = frmGlobal.engineData.analogChannelCalRange(myIndex)
        calText(0).Text = frmGlobal.EcuUnitsToVolts(frmGlobal.engineData.analogChannelCalVoltage1(myIndex)).ToString("F2")
        calText(2).Text = frmGlobal.EcuUnitsToVolts(frmGlobal.engineData.analogChannelCalVoltage2(myIndex)).ToString("F2")
        ' Values are scaled by the stored range, so the same raw ECU value shows differently after
        ' a range change.
        calText(1).Text = frmGlobal.EcuUnitsToUserAnalog(frmGlobal.engineData.analogChannelCalValue1(myIndex), frmGlobal.engineData.analogChannelCalRange(myIndex)).ToString("F2")
        calText(3).Text = frmGlobal.EcuUnitsToUserAnalog(frmGlobal.engineData.analogChannelCalValue2(myIndex), frmGlobal.engineData.analogChannelCalRange(myIndex)).ToString("F2")
    End Sub

    Private Sub calText_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim index As Integer = CInt(CType(sender, MyTextBox).Tag)
        Dim value As Short
        Dim newValue As Single = calText(index).myValue


        ' Each slot is converted to ECU units and compared with the stored Short; only a real
        ' change is stored and sent, so tabbing through a box without editing sends nothing.
        Select Case index
            Case Is = 0
                value = frmGlobal.VoltsToEcuUnits(newValue, 5)
                If value <> frmGlobal.engineData.analogChannelCalVoltage1(myIndex) Then
                    frmGlobal.engineData.analogChannelCalVoltage1(myIndex) = value
                    frmEthernet.WriteUserData()
                End If
            Case Is = 2
                value = frmGlobal.VoltsToEcuUnits(newValue, 5)
                If value <> frmGlobal.engineData.analogChannelCalVoltage2(myIndex) Then
                    frmGlobal.engineData.analogChannelCalVoltage2(myIndex) = value
                    frmEthernet.WriteUserData()
                End If
            Case Is = 1
                value = frmGlobal.UserAnalogToEcuUnits(newValue, frmGlobal.engineData.analogChannelCalRange(myIndex))
                If value <> frmGlobal.engineData.analogChannelCalValue1(myIndex) Then
                    frmGlobal.engineData.analogChannelCalValue1(myIndex) = value
                    frmEthernet.WriteUserData()
                End If
            Case Is = 3
                value = frmGlobal.UserAnalogToEcuUnits(newValue, frmGlobal.engineData.analogChannelCalRange(myIndex))
                If value <> frmGlobal.engineData.analogChannelCalValue2(myIndex) Then
                    frmGlobal.engineData.analogChannelCalValue2(myIndex) = value
                    frmEthernet.WriteUserData()
                End If
            Case Else
                Debug.Print("Case " & index & " not done")

        End Select
        ' Reloading replaces the typed text with the value converted back from the stored ECU
        ' units, which shows any rounding the conversion introduced.
        loadData()
    End Sub

    Private Sub calCombo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' This guard also stops the SelectedIndex assignment in loadData from sending the range
        ' again.
        If calCombo.SelectedIndex <> frmGlobal.engineData.analogChannelCalRange(myIndex) Then
            frmGlobal.engineData.analogChannelCalRange(myIndex) = calCombo.SelectedIndex
            frmEthernet.WriteUserData()
            loadData()
        End If
    End Sub
End Class
