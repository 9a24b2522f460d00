''' <summary>
''' Data acquisition channels (modal, from the Channel button of Data Acquisition): one check box
''' for each bit of engineData.dataAcqSaveList that logs a channel, named as in the downloaded
''' file's header. Done sends a changed list with the setup block and sets
''' dataAcquisitionChannelsChangedFlag, so that Data Acquisition erases the old recordings.
''' </summary>
Public Class frmDataAcquisitionChannel
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Index into frmGlobal.saveWindow, where this dialog's bounds are stored and read back.
    ''' </summary>
    Private windowNumber As Integer
    ''' <summary>
    ''' True while updateValues rebuilds the list. ItemCheck then does nothing, so filling the list
    ''' can never change saveList or read itemBit while it is being rebuilt.
    ''' </summary>
    Private setupFlag As Boolean
    Friend WithEvents channelList As CheckedListBox
    Friend doneButton As Button
    ''' <summary>
    ''' Set as the form's CancelButton in New, so Escape clicks it and closes the dialog without
    ''' sending anything.
    ''' </summary>
    Private myCancelButton As Button
    ''' <summary>
    ''' The list being edited, copied from engineData each time the dialog opens.
    ''' </summary>
    Private saveList() As Byte
    ''' <summary>
    ''' For each item of channelList its bit in the save list: byte * 8 + bit.
    ''' </summary>
    Private itemBit As New List(Of Integer)

    Public Sub New()

        Me.Text = "Data Acquisition Channels"
        Me.Font = New Font("Arial", CSng(frmGlobal.fontSize8), FontStyle.Regular)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        ' Manual placement lets the saved Top and Left applied in VisibleChanged take effect.
        Me.StartPosition = FormStartPosition.Manual
        windowNumber = frmDataAcquisitionChannelWindowNumber

        channelList = New CheckedListBox
        ' One click toggles a check, and items flow into 270-pixel columns across the width. With
        ' IntegralHeight off, the list takes exactly the height frmResize gives it.
        With channelList
            .CheckOnClick = True
            .MultiColumn = True
            .ColumnWidth = 270
            .IntegralHeight = False
        End With
        Me.Controls.Add(channelList)

        doneButton = New Button
        myCancelButton = New Button
        doneButton.Text = "Done"
        myCancelButton.Text = "Cancel"
        Me.Controls.Add(doneButton)
        Me.Controls.Add(myCancelButton)
        ' The buttons are not WithEvents, so their Click handlers are attached here.
        AddHandler doneButton.Click, AddressOf doneButtonClick
        AddHandler myCancelButton.Click, AddressOf cancelButtonClick
        Me.CancelButton = myCancelButton
    End Sub

    Private Sub frmVisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        ' Runs only when the dialog is shown, not when it hides. The list is cloned so that checks
        ' change a private copy and engineData stays as it was until Done. The changed flag is
        ' cleared so that a cancelled dialog leaves it False.
        If Me.Visible Then
            Me.Top = frmGlobal.saveWindow(windowNumber).top
            Me.Left = frmGlobal.saveWindow(windowNumber).left
            Me.Width = frmGlobal.saveWindow(windowNumber).width
            Me.Height = frmGlobal.saveWindow(windowNumber).height
            saveList = CType(frmGlobal.engineData.dataAcqSaveList.Clone(), Byte())
            frmGlobal.dataAcquisitionChannelsChangedFlag = False
            updateValues()
        End If
    End Sub

    Private Sub frmResize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        If doneButton Is Nothing Then Exit Sub
        ' Done sits bottom left and Cancel bottom right at the same height, with the list filling
        ' the rest. A 600 by 400 client with 23-pixel buttons puts Done at top 367 and makes the
        ' list 580 by 347. Max(10, ...) keeps the list size positive in a very small window.
        doneButton.Location = New Point(10, Me.ClientSize.Height - doneButton.Height - 10)
        myCancelButton.Location = New Point(Me.ClientSize.Width - myCancelButton.Width - 10, doneButton.Top)
        channelList.Location = New Point(10, 10)
        channelList.Size = New Size(Math.Max(10, Me.ClientSize.Width - 20), Math.Max(10, doneButton.Top - 20))
    End Sub

    Private Sub frmResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        ' Bounds are saved only when a move or resize by the user ends; the dialog has no maximize
        ' or minimize box, so no window-state check is made.
        frmGlobal.saveWindow(windowNumber).top = Me.Top
        frmGlobal.saveWindow(windowNumber).left = Me.Left
        frmGlobal.saveWindow(windowNumber).width = Me.Width
        frmGlobal.saveWindow(windowNumber).height = Me.Height
    End Sub

    ''' <summary>
    ''' Rebuilds the list with the current names (user inputs, analogs, frequencies, digital inputs
    ''' and outputs, data expander, units), keeping the checks being edited.
    ''' </summary>
    Public Sub updateValues()
        Dim names As List(Of String) = channelNames()
        Dim bit As Integer

        setupFlag = True
        channelList.BeginUpdate()
        channelList.Items.Clear()
        itemBit.Clear()
        ' Only bits that both have a name and fit in saveList get an item. With a 30-byte list
        ' that is at most 240 bits, and channelNames gives 169 entries, so bits 169 and up never
        ' show. Bit n is tested in byte n \ 8 with mask 2 ^ (n Mod 8): bit 19 is byte 2, mask 8.
        For bit = 0 To Math.Min(names.Count, (UBound(saveList) + 1) * 8) - 1
            ' A blank name gets no item, which is why itemBit is kept: if bit 3 were blank, item 3
            ' would stand for bit 4.
            If names(bit) <> "" Then
                channelList.Items.Add(names(bit), (saveList(bit \ 8) And CByte(2 ^ (bit Mod 8))) <> 0)
                itemBit.Add(bit)
            End If
        Next
        channelList.EndUpdate()
        setupFlag = False
    End Sub

    Private Sub channelList_ItemCheck(ByVal sender As Object, ByVal e As ItemCheckEventArgs) Handles channelList.ItemCheck
        If setupFlag Then Exit Sub
        ' ItemCheck is raised before the check changes, so NewValue is the state to store; only
        ' the copy in saveList is altered.
        Dim bit As Integer = itemBit(e.Index)
        Dim mask As Byte = CByte(2 ^ (bit Mod 8))
        If e.NewValue = CheckState.Checked Then
            saveList(bit \ 8) = saveList(bit \ 8) Or mask
        Else
            ' And Not mask clears just that bit: byte 13 with mask 4 becomes 9.
            saveList(bit \ 8) = saveList(bit \ 8) And Not mask
        End If
    End Sub

    Private Sub doneButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim i As Integer
        ' Compares the copy with engineData byte by byte, and any difference sets the flag. Only
        ' then is the list stored in engineData and sent with the setup block; an unchanged list
        ' closes without writing anything.
        For i = 0 To UBound(saveList)
            If saveList(i) <> frmGlobal.engineData.dataAcqSaveList(i) Then
                frmGlobal.dataAcquisitionChannelsChangedFlag = True
            End If
        Next
        If frmGlobal.dataAcquisitionChannelsChangedFlag Then
            ' engineData now holds this array itself; the next opening clones it again, so later
            ' edits stay apart until Done.
            frmGlobal.engineData.dataAcqSaveList = saveList
            frmEthernet.WriteSetupBlock()
        End If
        Me.Close()
    End Sub

    Private Sub cancelButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Edits are dropped: the next showing clones engineData afresh, and the changed flag stays
        ' False.
        Me.Close()
    End Sub

    ''' <summary>
    ''' The channel of each bit, byte after byte, in the order of the file header that
    ''' frmDataAcquisition writes; "" for a bit that logs nothing.
    ''' </summary>
    Private Function channelNames() As List(Of String)
        ' Position in this list is the bit number, so adding or removing an entry moves every
        ' channel after it. RPM is bit 0, MAF (gram/sec) bit 8, the digital inputs entry bit 48
        ' and the oil injection entry bit 168. Unit text follows the system settings; for example,
        ' systemTempType 0 gives " (F)".
        Dim n As New List(Of String)
        Dim i As Integer
        Dim temp, press, lambda, s As String

        With frmGlobal.engineData
            temp = If(.systemTempType = 0, " (F)", " (C)")
            press = If(.systemPressureType = 0, "psi", "kPa")
            lambda = If(.lambdaDisplayType = 0, "Lambda", "AFR")

            n.AddRange(New String() {"RPM", "RPM Rate (RPM/sec)", "Air Temp" & temp, "Coolant Temp" & temp, _
                "TPS (%)", "TPS Rate (%/sec)", "MAP (" & press & ")", "MAP Rate (" & press & "/sec)"})
            n.AddRange(New String() {"MAF (gram/sec)", "MAF Load (gram/rev)", "MAF Load Rate (gram/rev/sec)", _
                "Barometer (" & press & ")", "Battery Volt (V)", "Fuel Flow (grams/hr)", "Fuel Consumption (grams)", _
                "Fuel Flow Correction Factor"})
            n.AddRange(New String() {"Fuel Open Time (ms)", "Fuel Duty Cycle (%)", "Fuel Angle (deg)", _
                "Accel Compensation - Fuel (%)", "Starting Compensation - Fuel (%)", "Air Temp Compensation - Fuel (%)", _
                "Coolant Temp Compensation - Fuel (%)", "Barometer Compensation - Fuel (%)", "Map Compensation - Fuel (%)"})
            For i = 0 To 7
                n.Add("U" & (i + 1) & ": " & Trim(.user(i).nameString) & " Compensation - Fuel (%)")
            Next
            n.AddRange(New String() {"Ignition Angle (DBTDC)", "Air Temp Compensation - Ignition (deg)", _
                "Coolant Temp Compensation - Ignition (deg)", "Digital Input Compensation - Ignition (deg)", _
                "Digital Input Compensation - Fuel (%)"})
            For i = 0 To 7
                n.Add("U" & (i + 1) & ": " & Trim(.user(i).nameString) & " Compensation - Ignition (deg)")
            Next
            n.AddRange(New String() {"Traction Control Compensation - Ignition (deg)", "Launch Control Compensation - Ignition (deg)"})

            s = ""
            For i = 0 To UBound(.digitalInputName)
                ' All digital input names are joined into one entry, so they share a single bit.
                s = s & If(i = 0, "", ", ") & Trim(.digitalInputName(i).nameString)
            Next
            n.Add("Digital Inputs: " & s)
            For i = 0 To 7
                ' analogs 5 and 7 can be temperature inputs
                If (i = 4 And .user1TempEnable > 0) Or (i = 6 And .user2TempEnable > 0) Then
                    n.Add(Trim(.analogChannelName(i).nameString) & temp)
                Else
                    n.Add(Trim(.analogChannelName(i).nameString))
                End If
            Next
            For i = 0 To 3
                n.Add(Trim(.frequencyChannelName(i).nameString))
            Next
            s = ""
            For i = 0 To UBound(.digitalOutputName)
                s = s & If(i = 0, "", ", ") & Trim(.digitalOutputName(i).nameString)
            Next
            n.AddRange(New String() {"Digital Outputs: " & s, "Digital Output Over Current", "Digital Output Current (A)"})
            n.AddRange(New String() {"IAC Position", "IAC RPM", "IAC State, IAC Adaptive Offset", "IAC Position Desired", _
                "Injector and Coil Over Current", "System Temperature" & temp, "Sensor Error", "Open Time Clip, Charge Time Clip"})
            n.AddRange(New String() {"Driven Wheel Speed #1 (ft/sec)", "Driven Wheel Speed #2 (ft/sec)", _
                "Avg Driven Wheel Speed (ft/sec)", "Non Driven Wheel Speed #1 (ft/sec)", "Non Driven Wheel Speed #2 (ft/sec)", _
                "Avg Non Driven Wheel Speed (ft/sec)", "Percent Slip", "Driven Wheel Speed Rate of Change (ft/sec/sec)"})
            n.AddRange(New String() {"Traction Control Compensation - Ignition Cut (%)", "Traction Control Desired Percent Slip", _
                "Traction Control Desired Wheel Speed Rate of Change", "Measured " & lambda & " #1", "Measured " & lambda & " #2", _
                "Target " & lambda, "Measured #1-Target (" & lambda & ")", "Measured #2-Target (" & lambda & ")"})
            n.AddRange(New String() {"Lambda/AFR Status", "Lambda/AFR STF #1 (%)", "Lambda/AFR STF #2 (%)", "Lambda/AFR LTF (%)", _
                "PWM Duty Cycle % #1, #2", "PWM Duty Cycle % #3, #4", "PWM Duty Cycle % #5, #6", "PWM Duty Cycle % #7, #8"})
            ' Always sixteen entries, with "" for any past the end of dataExpander, so the later
            ' bits keep their numbers and those slots get no check box.
            For i = 0 To 15
                n.Add(If(i <= UBound(frmGlobal.dataExpander), Trim(frmGlobal.dataExpander(i).nameString), ""))
            Next
            For i = 0 To 3
                n.Add("siExtra[" & i & "]")
            Next
            For i = 0 To 3
                n.Add("uiExtra[" & i & "]")
            Next
            For i = 1 To 8
                n.Add("pwmCtrlDesired[" & i & "]")
            Next
            For i = 1 To 8
                n.Add("Analog #" & i & " (volts)")
            Next
            For i = 1 To 8
                n.Add("pwmCtrlMeasured[" & i & "]")
            Next
            n.AddRange(New String() {"Accel Base Comp (%)", "Accel Time (sec)", "Accel Load Comp (%)", "Accel Temp Comp (%)", _
                "Accel RPM Comp (%)", "IAC Compensation - Ignition (deg)", "Crank Error Count", "Power On Count"})
            For i = 1 To 8
                n.Add("Cylinder #" & i & " Compensation - Fuel (%)")
            Next
            For i = 1 To 8
                n.Add("Cylinder #" & i & " Compensation - Ignition (deg)")
            Next
            n.Add("Oil Injection (Pulses per Minute)")
        End With

        Return n
    End Function

End Class
