Option Explicit On

Public Class frmDigitalNames
    Private windowNumber As Integer
    Private setupFlag As Boolean 'setup flag causes the form to be setup first time it opens
    Private inFrame As MyFrameBox
    ''' <summary>
    ''' Indexes 0 to 6 give 7 inputs, DI #1 to DI #7.
    ''' </summary>
    Private inLabel(6) As Label
    Private inText(6) As MyStringBox
    Private outFrame As MyFrameBox
    ''' <summary>
    ''' Indexes 0 to 9 give 10 outputs, DO #1 to DO #10.
    ''' </summary>
    Private outLabel(9) As Label
    Private outText(9) As MyStringBox

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.Text = "Setup Digital Input/Output Names"
        Label1.Text = "(8 character max)"

        ' Index into frmGlobal.saveWindow; must match the value set in frmActivated.
        windowNumber = 69
        setupFlag = True

    End Sub

    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        frmGlobal.windowWithFocus = 69
    End Sub

    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        frmGlobal.windowWithFocus = 0
    End Sub

    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Only a user close clears the open flag.
        If (e.CloseReason = CloseReason.UserClosing) Then
            frmGlobal.saveWindow(windowNumber).open = False 'window is not open
        End If

        frmGlobal.saveWindow(windowNumber).windowState = CInt(WindowState) 'save current state of window (maximized, normal, minimized)

        ' The form is hidden, not disposed, so its controls survive and the next SetupWindow only
        ' reloads the data.
        If frmGlobal.overrideDisposeFlag = True Then
            e.Cancel = True
            Me.Visible = False 'just makes window invisible
        End If

    End Sub

    Public Sub SetupWindow()

        frmGlobal.saveWindow(windowNumber).open = True 'window is being opened

        'check if window was minimized, or not open
        If WindowState = FormWindowState.Normal Then
            Me.Top = frmGlobal.saveWindow(windowNumber).top
            Me.Left = frmGlobal.saveWindow(windowNumber).left
        End If

        WindowState = CType(frmGlobal.saveWindow(windowNumber).windowState, FormWindowState)

        'size and location
        Me.ClientSize = New System.Drawing.Point(330, 375)

        ' Controls are added only once; a second SetupFrame would add a second set of frames.
        If setupFlag Then 'only setup the form configuration the first time the window is opened
            Me.SuspendLayout() 'suspend the layout to speed up creation of layout below
            SetupFrame() 'setup input and output frames
            setupFlag = False 'this section of code will never be run again
            ' loadData needs the text boxes SetupFrame creates.
            loadData()
            Me.ResumeLayout() 'enable layout after all the controls have been created
        Else
            loadData()
        End If
        Me.Visible = True 'window is visible

    End Sub

    Public Sub SaveFormPosition()

        'if window is not minimized, then save current window size and location
        If WindowState = FormWindowState.Normal Then
            'save current window size
            frmGlobal.saveWindow(windowNumber).top = Top
            frmGlobal.saveWindow(windowNumber).left = Left
            frmGlobal.saveWindow(windowNumber).width = Width
            frmGlobal.saveWindow(windowNumber).height = Height
        End If
    End Sub

    ''' <summary>
    ''' ResizeEnd also fires when a move ends, so moves are saved too.
    ''' </summary>
    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd

        SaveFormPosition()
        Refresh() 'redraw the whole window

    End Sub

    Private Sub SetupFrame()

        Label1.Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
        ' Centered in the 330 wide client area, e.g. a 100 wide label starts at x = 115.
        Label1.Location = New Point(CInt(ClientSize.Width / 2 - Label1.Width / 2), 10)

        '-----------this subroutine sets up the input and output frame boxes

        inFrame = New MyFrameBox
        Me.Controls.Add(inFrame)
        inFrame.Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
        inFrame.Text = "Digital Inputs Names "

        'inputs
        Dim i As Integer
        For i = 0 To UBound(inLabel)
            inLabel(i) = New Label
            inFrame.Controls.Add(inLabel(i))
            With inLabel(i)
                .Text = "DI #" + CStr(i + 1)
                .Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
                .AutoSize = True
                ' Rows are 30 pixels apart from y = 25, so DI #7 sits at 205.
                .Location = New Point(10, 25 + i * 30)
            End With


            inText(i) = New MyStringBox
            inFrame.Controls.Add(inText(i))
            With inText(i)
                .Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
                ' Half the height difference, e.g. box 20 and label 14 gives 3, so the box starts
                ' 3 pixels above its label.
                Dim h As Integer = CInt((.Height - inLabel(i).Height) / 2.0) 'this is so text box is in center of line

                ' Every box is placed right of the first label, so all boxes line up in one
                ' column.
                .Location = New Point(inLabel(0).Right + 10, inLabel(i).Top - h)
                .Width = 80
                ' Tag holds the array index, which the LostFocus handler uses to pick the name
                ' entry.
                .Tag = i
                .TextAlign = HorizontalAlignment.Center
                AddHandler inText(i).LostFocus, AddressOf inTextLostFocus
            End With
        Next

        'hide inputs 3 to 5
        For i = 2 To 4
            inLabel(i).Visible = False
            inText(i).Visible = False
        Next

        inFrame.Location = New Point(10, Label1.Bottom + 10)
        inFrame.Size = New Point(150, 330)

        'outputs 
        outFrame = New MyFrameBox
        Me.Controls.Add(outFrame)
        outFrame.Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
        outFrame.Text = "Digital Output Names"

        outFrame.Location = New Point(inFrame.Right + 10, inFrame.Top)
        outFrame.Width = inFrame.Width
        outFrame.Height = inFrame.Height

        Dim j As Integer
        For j = 0 To UBound(outLabel)
            outLabel(j) = New Label
            outFrame.Controls.Add(outLabel(j))
            With outLabel(j)
                .Text = "DO #" + CStr(j + 1)
                .Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
                .AutoSize = True
                .Location = New Point(10, 25 + j * 30)
            End With


            outText(j) = New MyStringBox
            outFrame.Controls.Add(outText(j))
            With outText(j)
                .Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
                Dim h As Integer = CInt((.Height - outLabel(j).Height) / 2.0) 'this is so text box is in center of line

                .Location = New Point(outLabel(0).Right + 10, outLabel(j).Top - h)
                .Width = 80
                .Tag = j
                .TextAlign = HorizontalAlignment.Center
                AddHandler outText(j).LostFocus, AddressOf outTextLostFocus
            End With
        Next

    End Sub

    Private Sub loadData()
        Dim i As Integer
        For i = 0 To UBound(outLabel)
            outText(i).Text = Trim(frmGlobal.engineData.digitalOutputName(i).nameString)
        Next

        For i = 0 To UBound(inLabel)
            inText(i).Text = Trim(frmGlobal.engineData.digitalInputName(i).nameString)
        Next
    End Sub

    Private Sub UpdateAnalog()

        Dim i As Integer

        ' The loop follows digitalInputName, so it must not hold more than 7 entries or inText(i)
        ' overruns.
        For i = 0 To UBound(frmGlobal.engineData.digitalInputName)
            frmGlobal.engineData.digitalInputName(i).nameString = frmGlobal.ByteArrayToString(frmGlobal.engineData.digitalInputName(i).nameArray)
            inText(i).Text = Trim(frmGlobal.engineData.digitalInputName(i).nameString)
        Next
    End Sub

    Private Sub inTextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        ' LostFocus is ignored until SetupFrame has finished building the controls.
        If setupFlag = False Then 'don't execute if loading window
            Dim output As MyStringBox = CType(sender, MyStringBox)
            Dim index As Integer = CInt(output.Tag)
            Dim str As String = CStr(output.Text)

            str = Trim(str)
            If Len(str) < 8 Then
                str = frmGlobal.pad(str, 8)
            Else
                str = Microsoft.VisualBasic.Left(str, 8)
            End If
            If frmGlobal.engineData.digitalInputName(index).nameString <> str Then 'only send data if it is different
                frmGlobal.engineData.digitalInputName(index).nameString = str
                ' nameArray is kept in step with nameString before WriteUserData runs.
                frmGlobal.engineData.digitalInputName(index).nameArray = frmGlobal.StringToByteArray(str)

                ' Reloads every box with the trimmed stored names, so the edited box shows the
                ' normalized name.
                loadData()

                'write data to engine
                frmEthernet.WriteUserData()
                frmGlobal.updateDigitalInputNames()

            End If

        End If
    End Sub

    Private Sub outTextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        If setupFlag = False Then 'don't execute if loading window
            Dim output As MyStringBox = CType(sender, MyStringBox)
            Dim index As Integer = CInt(output.Tag)
            Dim str As String = CStr(output.Text)

            str = Trim(str)
            If Len(str) < 8 Then
                str = frmGlobal.pad(str, 8)
            Else
                str = Microsoft.VisualBasic.Left(str, 8)
            End If
            ' Same 8 character rule as the inputs, so trailing spaces or extra characters alone
            ' never trigger a send.
            If frmGlobal.engineData.digitalOutputName(index).nameString <> str Then 'only send data if it is different
                frmGlobal.engineData.digitalOutputName(index).nameString = str
                frmGlobal.engineData.digitalOutputName(index).nameArray = frmGlobal.StringToByteArray(str)

                loadData()

                'write data to engine
                frmEthernet.WriteUserData()
                frmGlobal.updateDigitalOutputNames()

            End If
        End If
    End Sub


End Class
