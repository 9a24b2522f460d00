' Builds and runs a settings window for the Ethernet receive timeout and for a fallback IP address
' kept in engineData. The constructor creates every control in code through SetupFrame, then
' positions them with moveForm. SetupWindow restores the saved position and state, then reloads
' the values from engineData. The boolean setupFlag stays True while values are pushed into
' controls, so the change handlers do not write them back. User edits update ethernetTimeOutValue
' or engineData directly; IP changes are then passed on through WriteUav and fixIpAddress.
Partial Public Class frmEthernetSetup

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Index into saveWindow for this form; frmActivated uses the same literal 58 for
        ' windowWithFocus.
        windowNumber = 58
        Me.Text = "Ethernet Setup"

        ' Theset statement must be added to the .new function or the controls won't work
        Me.Font = New System.Drawing.Font("Arial", CType(fontSize10, Single), System.Drawing.FontStyle.Regular)


        setupFlag = False
        ' SetupFrame must run before moveForm, because moveForm uses controls that only SetupFrame
        ' creates.
        SetupFrame()
        moveForm()
    End Sub

    ' Form crap
    ' to save the Active status and the Window Position
    ' This window number
    Private windowNumber As Integer

    '////////////////////////////////////////////////
    ' SetupFrame Variables
    '////////////////////////////////////////////////

    Private setupFlag As Boolean

    '////////////////////////////////////////////////
    ' Global Variables
    '////////////////////////////////////////////////

    Private timeOutFrame As MyFrameBox
    Private timeOutCombo As MyComboBox
    Private timeOutLabel As System.Windows.Forms.Label

    Private myLabel As System.Windows.Forms.Label

    Private ipFrame As MyFrameBox
    Private ipText(3) As MyTextBox
    Private ipLabel(3) As System.Windows.Forms.Label
    Private ipEnable As System.Windows.Forms.CheckBox


    ' Form Handeling

    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        windowWithFocus = 58
    End Sub

    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
        windowWithFocus = 0
    End Sub

    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        If e.CloseReason = CloseReason.UserClosing Then
            ' Only a user close clears the open flag, so a window closed by other means keeps its
            ' open status.
            saveWindow(windowNumber).open = False
        End If
        ' Save the last window state so the window can be restored correctly
        ' The window state is restored in SETPUPWINDOW function
        saveWindow(windowNumber).windowState = Me.WindowState

        ' NOTE: windows don't get disposed by the GUI
        If overrideDisposeFlag = True Then
            ' When overrideDisposeFlag is set, the close is cancelled and the form is hidden, so
            ' the same instance and its controls can be shown again through SetupWindow.
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub

    Public Sub SetupWindow()
        Debug.Print("frmEthernetSetup: setupWindow")
        ' Save the position
        saveWindow(windowNumber).open = True
        ' Position and a fixed 400x280 client size are applied only in Normal state; the saved
        ' WindowState is applied afterwards, so a maximized form still gets its restore bounds
        ' first.
        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
            Me.ClientSize = New Point(400, 280)
        End If
        Me.WindowState = saveWindow(windowNumber).windowState
        Me.Visible = True

        ' Raising setupFlag makes the timeout and IP handlers ignore the control changes that
        ' loadData causes.
        setupFlag = True
        moveForm()
        loadData()
        setupFlag = False
    End Sub

    Public Sub SaveFormPosition()
        ' Remember the window state to force dowloads when you reopen the windows
        ' The new code can be tested by pulling down the bar menu Help ... About
        ' Open a few windows then check the .INI file then
        ' Pulling Down the bar menu Help ... About should not change anything in the open window
        ' Save the position.
        If WindowState = FormWindowState.Normal Then
            saveWindow(windowNumber).top = Me.Top
            saveWindow(windowNumber).left = Me.Left
            saveWindow(windowNumber).width = Me.Width
            saveWindow(windowNumber).height = Me.Height
        End If
    End Sub

    Private Sub frm_ResizeEnd(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.ResizeEnd
        SaveFormPosition()
        Me.Refresh()
    End Sub

    Private Sub SetupFrame()
        Dim setupTime As Integer
        Dim index As Integer


        timeOutFrame = New MyFrameBox
        Me.Controls.Add(timeOutFrame)

        timeOutCombo = New MyComboBox
        timeOutFrame.Controls.Add(timeOutCombo)
        timeOutCombo.MyFormatFlag = TextFormatFlags.HorizontalCenter

        With timeOutCombo
            .Items.Clear()

            For index = 0 To UBound(ethernetTimeOutArray)
                .Items.Add(ethernetTimeOutArray(index))
            Next

            ' Converts milliseconds to a combo index. CInt rounds half to even, so 500 gives 0.5,
            ' which becomes index 0, and 3000 gives index 3.
            setupTime = CInt(ethernetTimeOutValue / 1000.0#)
            ' A timeout past the end of the list falls back to the first entry.
            If setupTime <= UBound(ethernetTimeOutArray) Then
                .SelectedIndex = setupTime
            Else
                .SelectedIndex = 0
            End If
            ' The handler is attached after the initial SelectedIndex is set, so building the list
            ' does not overwrite ethernetTimeOutValue.
            AddHandler timeOutCombo.SelectedIndexChanged, AddressOf timeOutComboSelectedIndexChanged
        End With

        timeOutLabel = New System.Windows.Forms.Label
        timeOutFrame.Controls.Add(timeOutLabel)

        With timeOutLabel
            .Text = "Receive Timeout"
            .Visible = False
            .AutoSize = True
        End With

        With timeOutFrame
            .Text = "Receive Timeout "
            .Location = New System.Drawing.Point(10, 20)
        End With


        timeOutLabel.Location = New System.Drawing.Point(20, 20)
        timeOutCombo.Location = New System.Drawing.Point(20, 20)


        myLabel = New System.Windows.Forms.Label
        Me.Controls.Add(myLabel)
        With myLabel
            .AutoSize = True
            .Location = New System.Drawing.Point(10, timeOutCombo.Bottom + 20)
            .Text = "Note:" + vbNewLine + "In order to improve direct connection performance." + vbNewLine + "Please set your PC IP address to 169.254.112.100"
        End With
        ' This note label and timeOutLabel are created but kept hidden.
        myLabel.Visible = False

        ipFrame = New MyFrameBox
        Me.Controls.Add(ipFrame)
        With ipFrame
            .Text = "Default IP Address "
            .Size = New Point(Me.ClientSize.Width - 20, 170)
        End With

        For index = 0 To UBound(ipLabel)
            ipLabel(index) = New System.Windows.Forms.Label
            ipFrame.Controls.Add(ipLabel(index))
            With ipLabel(index)
                .AutoSize = True
            End With
        Next
        ' ipLabel(0) holds the explanation; labels 1 to 3 are the dots shown between the four
        ' octet boxes.
        ipLabel(0).Text = "Pick an IP address that wll be used by the ECU " + vbCrLf + _
            "if DHCP fails." + vbCrLf + vbCrLf + "The default is 169.254.112.101"
        ipLabel(1).Text = "."
        ipLabel(2).Text = "."
        ipLabel(3).Text = "."


        ipEnable = New System.Windows.Forms.CheckBox
        ipFrame.Controls.Add(ipEnable)
        With ipEnable
            .Text = "Enable"
            AddHandler ipEnable.CheckedChanged, AddressOf ipEnable_CheckedChanged
        End With

        For index = 0 To UBound(ipText)
            ipText(index) = New MyTextBox
            ipFrame.Controls.Add(ipText(index))
            With ipText(index)
                .myMaxValue = 255
                .myMinValue = 0
                .myFormat = "F0"
                ' Tag holds the octet position, which ipText_LostFocus uses to find the matching
                ' entry in otherIpAddress.
                .Tag = index
                .Width = 30
                .TextAlign = HorizontalAlignment.Center
                AddHandler ipText(index).LostFocus, AddressOf ipText_LostFocus
            End With
        Next


        moveForm()
        setupEnables()
        ' Here setupFlag is still False, so setting ipEnable.Checked raises CheckedChanged. The
        ' handler writes nothing, because the value it compares matches engineData.
        loadData()
    End Sub

    Private Sub loadData()
        Dim index As Integer

        ' Any value above zero counts as enabled; the check box maps it back to 1 or 0.
        If engineData.otherIpEnable > 0 Then
            ipEnable.Checked = True
        Else
            ipEnable.Checked = False
        End If

        For index = 0 To UBound(ipText)
            With ipText(index)
                .myValue = CSng(engineData.otherIpAddress(index))
                ' Rewrites the text in the box's own format, so the display matches the stored
                ' byte.
                .Text = .myValue.ToString(.myFormat)
            End With
        Next
    End Sub

    Private Sub moveForm()
        Dim index As Integer

        With timeOutFrame
            .Size = New Point(Me.ClientSize.Width - 20, 60)
        End With
        With ipFrame
            ' The IP frame is placed below the timeout frame, so timeOutFrame must be sized first.
            .Location = New System.Drawing.Point(10, timeOutFrame.Bottom + 20)
            .Size = New Point(Me.ClientSize.Width - 20, 170)
        End With

        ipLabel(0).Location = New System.Drawing.Point(10, 20)
        ipEnable.Location = New System.Drawing.Point(10, ipLabel(0).Bottom + 20)

        ipText(0).Location = New System.Drawing.Point(20, ipEnable.Bottom + 10)
        For index = 1 To UBound(ipText)
            ' Octet boxes are chained left to right, 20 px apart, all on one row below the check
            ' box.
            ipText(index).Location = New Point(ipText(index - 1).Right + 20, ipEnable.Bottom + 10)
        Next


        For index = 1 To UBound(ipLabel)
            ' Each dot label sits 5 px right of the box before it and 20 px above that box's
            ' bottom edge.
            ipLabel(index).Location = New Point(ipText(index - 1).Right + 5, ipText(index - 1).Bottom - 20)
        Next
    End Sub

    Private Sub timeOutComboSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If setupFlag = True Then Exit Sub
        ' Index 0 means half a second; any other index n means n seconds, so index 2 gives 2000.
        If timeOutCombo.SelectedIndex = 0 Then
            ethernetTimeOutValue = 500
        Else
            ethernetTimeOutValue = CInt(1000 * timeOutCombo.SelectedIndex)
        End If
    End Sub


    Private Sub ipEnable_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim tmp As Byte

        If setupFlag = False Then
            If ipEnable.Checked = True Then
                tmp = 1
            Else
                tmp = 0
            End If
            Debug.Print("tmp " + CStr(tmp) + " " + CStr(ipEnable.Checked))
            ' Work is done only on a real change, which stops the CheckedChanged raised by
            ' loadData from causing a write.
            If engineData.otherIpEnable <> tmp Then
                engineData.otherIpEnable = tmp
                setupEnables()
                ' The order is store, enable or disable the octet boxes, then WriteUav and
                ' fixIpAddress with the new flag already in engineData.
                WriteUav()
                fixIpAddress()
            End If
        End If
        Debug.Print("ipEnable_checkChanged " + CStr(engineData.otherIpEnable) + " SetupFlag " + CStr(setupFlag))
    End Sub

    Private Sub ipText_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim index As Integer = CInt(CType(sender, MyTextBox).Tag)
        Dim tmp As Byte
        If setupFlag = True Then Exit Sub
        ' CByte rounds the box value to a whole number; the boxes were set up with a 0 to 255
        ' range in SetupFrame.
        tmp = CByte(ipText(index).myValue)
        If Not engineData.otherIpAddress(index) = tmp Then
            engineData.otherIpAddress(index) = tmp
            WriteUav()
            ' Reloads all four boxes so their text shows the stored, rounded octets before
            ' fixIpAddress runs.
            loadData()
            fixIpAddress()
        End If
    End Sub

    Private Sub setupEnables()
        Dim enableFlag As Boolean
        Dim index As Integer

        If engineData.otherIpEnable > 0 Then
            enableFlag = True
        Else
            enableFlag = False
        End If
        For index = 0 To UBound(ipText)
            ' The octet boxes can be edited only while the fallback address is enabled.
            ipText(index).Enabled = enableFlag
        Next
    End Sub
End Class
