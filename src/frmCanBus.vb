''' <summary>
''' Lets the user set the CAN bus speed, pick which user channel goes out on each of six CAN
''' channels, and enter eight one-byte mapping values, all held in engineData. SetupWindow restores
''' the saved placement, builds the controls once through SetupFrame, then calls loadData to fill
''' them from engineData. Each change handler writes its value back into engineData and calls
''' WriteSetupBlock, but only when the value differs and loadDataFlag is clear. Placement and open
''' state live in this window's saveWindow entry, and closing may only hide the form so the built
''' controls are reused.
''' </summary>
Public Class frmCanBus
    Inherits System.Windows.Forms.Form

    Private windowNumber As Integer
    Private setupFlag As Boolean 'setup flag causes the form to be setup first time it opens
    ''' <summary>
    ''' Set only while loadData fills the controls, so the change handlers that fire then write
    ''' nothing and send nothing.
    ''' </summary>
    Private loadDataFlag As Boolean
    Private rateLabel As Label
    Private rateCombo As MyComboBox
    Private channelFrame As MyFrameBox
    Private channelLabel(5) As Label
    ''' <summary>
    ''' Six selectors, indices 0 to 5, one per entry of canBusChannelList.
    ''' </summary>
    Private channelCombo(5) As MyComboBox
    Private mapFrame As MyFrameBox
    Private mapLabel(7) As Label
    ''' <summary>
    ''' Eight boxes, indices 0 to 7, one per entry of canBusChannelMapping.
    ''' </summary>
    Private mapText(7) As MyTextBox

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.Text = "CAN Bus Setup"

        windowNumber = CANBUS_WINDOW
        setupFlag = True

    End Sub

    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        windowWithFocus = CANBUS_WINDOW
    End Sub

    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        windowWithFocus = 0
    End Sub

    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If (e.CloseReason = CloseReason.UserClosing) Then
            saveWindow(windowNumber).open = False 'window is not open
        End If

        ' The state is saved on every close, whatever the reason, so SetupWindow can restore it as
        ' minimized or maximized.
        saveWindow(windowNumber).windowState = CInt(WindowState)

        If overrideDisposeFlag = True Then
            ' Cancelling and hiding keeps the controls, and setupFlag stays False, so the next
            ' SetupWindow only reloads the data.
            e.Cancel = True
            Me.Visible = False 'just makes window invisible
        End If

    End Sub

    Public Sub SetupWindow()

        saveWindow(windowNumber).open = True 'window is being opened

        ' Position is restored only while the form is normal, and before the saved state is
        ' applied.
        If WindowState = FormWindowState.Normal Then
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
        End If

        WindowState = CType(saveWindow(windowNumber).windowState, FormWindowState)

        Me.ClientSize = New System.Drawing.Point(430, 330)

        If setupFlag Then 'only setup the form configuration the first time the window is opened
            Me.SuspendLayout()
            SetupFrame()
            setupFlag = False
            Me.ResumeLayout()
        End If
        ' Runs on every open, so the controls show engineData and the current channel names even
        ' if they changed while the form was hidden.
        loadData()
        Me.Visible = True

    End Sub

    Public Sub SaveFormPosition()

        ' Bounds are stored only in the normal state, so a minimized or maximized size never
        ' overwrites the restore position.
        If WindowState = FormWindowState.Normal Then
            saveWindow(windowNumber).top = Top
            saveWindow(windowNumber).left = Left
            saveWindow(windowNumber).width = Width
            saveWindow(windowNumber).height = Height
        End If
    End Sub

    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd

        SaveFormPosition()
        Refresh()

    End Sub

    Private Sub SetupFrame()

        Dim i As Integer
        Dim j As Integer

        Me.Font = New Font("Arial", fontSize8, FontStyle.Regular)

        rateLabel = New Label
        Me.Controls.Add(rateLabel)
        rateLabel.Text = "CAN Bus Speed"
        rateLabel.AutoSize = True
        rateLabel.Location = New Point(15, 15)

        rateCombo = New MyComboBox
        Me.Controls.Add(rateCombo)
        rateCombo.Location = New Point(120, 12)
        rateCombo.Width = 120
        rateCombo.MyFormatFlag = TextFormatFlags.HorizontalCenter
        For j = 0 To UBound(canBusRateArray)
            rateCombo.Items.Add(canBusRateArray(j))
        Next
        AddHandler rateCombo.SelectedIndexChanged, AddressOf rateComboSelectedIndexChanged

        ' canBusChannelList: which user channel goes out on each CAN channel.
        channelFrame = New MyFrameBox
        Me.Controls.Add(channelFrame)
        channelFrame.Text = "CAN Bus Channels "
        channelFrame.Location = New Point(10, 45)
        channelFrame.Size = New Point(240, 275)

        For i = 0 To UBound(channelCombo)
            channelLabel(i) = New Label
            channelFrame.Controls.Add(channelLabel(i))
            channelLabel(i).Text = "Channel #" + CStr(i + 1)
            channelLabel(i).AutoSize = True
            ' Rows are 30 pixels apart, so the sixth channel, i = 5, sits at y = 178.
            channelLabel(i).Location = New Point(10, 28 + i * 30)

            channelCombo(i) = New MyComboBox
            channelFrame.Controls.Add(channelCombo(i))
            channelCombo(i).Location = New Point(85, 25 + i * 30)
            channelCombo(i).Width = 145
            ' The Tag lets the one shared handler find which list entry to change.
            channelCombo(i).Tag = i
            channelCombo(i).MyFormatFlag = TextFormatFlags.HorizontalCenter
            AddHandler channelCombo(i).SelectedIndexChanged, AddressOf channelComboSelectedIndexChanged
        Next

        mapFrame = New MyFrameBox
        Me.Controls.Add(mapFrame)
        mapFrame.Text = "Channel Mapping "
        ' The map frame starts at 10 + 240 + 10 = 260 and is 160 wide, so it ends at 420, inside
        ' the 430 pixel client width set in SetupWindow.
        mapFrame.Location = New Point(channelFrame.Right + 10, channelFrame.Top)
        mapFrame.Size = New Point(160, channelFrame.Height)

        For i = 0 To UBound(mapText)
            mapLabel(i) = New Label
            mapFrame.Controls.Add(mapLabel(i))
            mapLabel(i).Text = "Mapping #" + CStr(i + 1)
            mapLabel(i).AutoSize = True
            mapLabel(i).Location = New Point(10, 28 + i * 30)

            mapText(i) = New MyTextBox
            mapFrame.Controls.Add(mapText(i))
            mapText(i).Location = New Point(90, 25 + i * 30)
            mapText(i).Width = 50
            mapText(i).TextAlign = HorizontalAlignment.Center
            mapText(i).Tag = i
            ' One byte each.
            mapText(i).myMinValue = 0
            mapText(i).myMaxValue = 255
            mapText(i).myFormat = "F0"
            AddHandler mapText(i).LostFocus, AddressOf mapTextLostFocus
        Next

    End Sub

    ''' <summary>
    ''' Loads the controls from engineData. The channel lists are rebuilt each time, so they show the
    ''' current user channel names.
    ''' </summary>
    Public Sub loadData()

        Dim i As Integer
        Dim j As Integer

        ' Selecting items in code must not write anything back.
        loadDataFlag = True

        ' The combo items follow canBusRateArray order, so the stored rate is used directly as the
        ' index.
        rateCombo.SelectedIndex = engineData.canBusRate

        For i = 0 To UBound(channelCombo)
            channelCombo(i).Items.Clear()
            ' Code n is user channel n, 0 is none.
            channelCombo(i).Items.Add(canBusChannelArray(0))
            For j = 1 To UBound(canBusChannelArray)
                ' Item j pairs code j with user channel name j - 1, so for code 3 the text uses
                ' analogChannelName(2).
                channelCombo(i).Items.Add(canBusChannelArray(j) & " (" & Trim(engineData.analogChannelName(j - 1).nameString) & ")")
            Next
            ' Set after the items are rebuilt, since clearing the items drops the selection.
            channelCombo(i).SelectedIndex = engineData.canBusChannelList(i)
        Next

        For i = 0 To UBound(mapText)
            mapText(i).myValue = engineData.canBusChannelMapping(i)
            ' Written with the same F0 format given to myFormat, so the box shows a whole number.
            mapText(i).Text = mapText(i).myValue.ToString("F0")
        Next

        loadDataFlag = False

    End Sub

    ' The rate, channels and mapping are all sent in the setup block.
    Private Sub rateComboSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If loadDataFlag = False Then
            ' Sending only on a real change stops a reselection of the current item from resending
            ' the block.
            If engineData.canBusRate <> rateCombo.SelectedIndex Then
                engineData.canBusRate = CByte(rateCombo.SelectedIndex)
                WriteSetupBlock()
            End If
        End If
    End Sub

    Private Sub channelComboSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim index As Integer

        If loadDataFlag = False Then
            ' The Tag set in SetupFrame gives the index of the list entry this combo edits.
            index = CInt(CType(sender, MyComboBox).Tag)
            If engineData.canBusChannelList(index) <> channelCombo(index).SelectedIndex Then
                engineData.canBusChannelList(index) = CByte(channelCombo(index).SelectedIndex)
                WriteSetupBlock()
            End If
        End If
    End Sub

    Private Sub mapTextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim index As Integer

        If loadDataFlag = False Then
            index = CInt(CType(sender, MyTextBox).Tag)
            ' Runs when the box loses focus, so it compares the value the box holds then, and an
            ' unchanged value sends nothing.
            If engineData.canBusChannelMapping(index) <> CByte(mapText(index).myValue) Then
                engineData.canBusChannelMapping(index) = CByte(mapText(index).myValue)
                WriteSetupBlock()
            End If
        End If
    End Sub

End Class
