Option Explicit On

Imports System.Drawing.Drawing2D

Public Class frmPeakAndHold

#Region "Form Specific Variables"
    Private plotLinePen As New Pen(Color.Yellow, 1)
    Private boundsLinePen As New Pen(Color.Gray, 1)
    Private gridLinePen As New Pen(Color.White, 1)
    Private borderLinePen As New Pen(Color.White, 1)
    Private targetBrush As New HatchBrush(HatchStyle.DiagonalCross, Color.Gray, Color.Black)

    Private windowNumber As Integer
    Private setupFlag As Boolean = True


    Public injectorButton(7) As Button
    Public myFrame(3) As MyFrameBox
    Public myLabel(3) As Label
    Public controlText(23) As MyTextBox

    Private graphData As graphType
    Private myBackgroundColor As Color
    Private injectorCurrent(2000) As UInt16 'raw values from engine
    Private injectorTime(2000) As UInt16 'raw values from engine

    Public axisLabel(8) As Label
    Public titleLabel As Label
    Public targetLabel(1) As Label

    Structure graphType
        Dim frameWidth As Single
        Dim xRaw() As Single
        Dim yRaw() As Single
        Dim xScreen() As Single
        Dim yScreen() As Single
        Dim yScreenCurrentLimits() As Single
        Dim yRawCurrentLimits() As Single
        Dim yScreenGridLines() As Single
        Dim yRawGridLines() As Single
        Dim indexMin As Integer
        Dim indexMax As Integer
        Dim xMin As Single
        Dim xMax As Single
        Dim yMin As Single
        Dim yMax As Single
        Dim windowLeft As Integer
        Dim windowTop As Integer
        Dim windowHeight As Integer
        Dim windowWidth As Integer
    End Structure
    Private badDataFlag As Boolean = True
    Private currentInjector As Byte

#End Region


#Region "Window and Form Routines"

    Public Sub New()

        'This method is required by Windows Form Designer.
        InitializeComponent()

        ' 35 is the index into saveWindow, and also the value frmActivated writes to
        ' windowWithFocus.
        windowNumber = 35
        Me.Text = "Injector Diagnostics"

        'need to store background color value before changing it to black so when 
        'pallet changes back to day or night the background will be the correct color.
        myBackgroundColor = Me.BackColor
        Me.BackColor = Color.Black

        ' These are starting sizes only. LoadGraphicsData resizes the data arrays to the sample
        ' count.
        ReDim graphData.yScreenCurrentLimits(3)
        ReDim graphData.yRawCurrentLimits(3)
        ReDim graphData.yScreenGridLines(7)
        ReDim graphData.yRawGridLines(7)
        ReDim graphData.xRaw(10)
        ReDim graphData.yRaw(10)
        ReDim graphData.xScreen(10)
        ReDim graphData.yScreen(10)
        boundsLinePen.DashStyle = Drawing.Drawing2D.DashStyle.Dot
        gridLinePen.DashStyle = Drawing.Drawing2D.DashStyle.DashDot

    End Sub '[New]


    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        windowWithFocus = 35
    End Sub '[frmActivated]


    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        windowWithFocus = 0
    End Sub '[frmDeactivate]


    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        With e
            ' Only a user close clears the open flag. A close for any other reason leaves it set.
            If .CloseReason = CloseReason.UserClosing Then
                saveWindow(windowNumber).open = False
            End If
            saveWindow(windowNumber).windowState = Me.WindowState

            ' With overrideDisposeFlag set, the close is cancelled and the form is only hidden, so
            ' SetupWindow can show the same instance again.
            If overrideDisposeFlag Then
                .Cancel = True
                Me.Visible = False
            End If
        End With

    End Sub '[formClosing]
#End Region


#Region "Form Specific Functions"
    Public Sub SetupWindow()
        saveWindow(windowNumber).open = True
        ' Stored bounds are applied only in the Normal state. SaveFormPosition likewise records
        ' them only in that state.
        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = saveWindow(windowNumber).Top
            Me.Left = saveWindow(windowNumber).Left
            Me.Width = saveWindow(windowNumber).Width
            Me.Height = saveWindow(windowNumber).Height
        End If
        Me.WindowState = saveWindow(windowNumber).windowState

        ' setupFlag stays True until the controls exist. Resize, Paint and the redraw routines
        ' check it, so they never touch controls before SetupButtons has created them.
        If setupFlag Then
            '' Suspend the layout logic for the form
            Me.SuspendLayout()
            ''main screen setup
            SetupButtons()
            setupFlag = False

            '' Resume the normal layout logic
            Me.ResumeLayout()
        End If
        Me.Visible = True

        updateValues()
        setupEnables()

        moveFrame()
        Me.Refresh()
    End Sub '[SetupWindow]


    Public Sub SaveFormPosition()
        ' saves the form position

        If Me.WindowState = FormWindowState.Normal Then
            saveWindow(windowNumber).top = Me.Top
            saveWindow(windowNumber).Left = Me.Left
            saveWindow(windowNumber).Width = Me.Width
            saveWindow(windowNumber).Height = Me.Height
        End If
    End Sub '[SaveFormPosition]


    Private Sub frmPeakAndHold_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint

        DrawAnalogGraph(e.Graphics)

    End Sub '[frmPeakAndHold_Paint()]


    Private Sub frmPeakAndHold_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        If setupFlag Then Exit Sub
        moveFrame()
    End Sub '[frmPeakAndHold_Resize]


    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ResizeEnd

        SaveFormPosition()
        reDrawGraph()

    End Sub '[frm_ResizeEnd]

#End Region


#Region "Window Specific Routines"
    Private Sub SetupButtons()

        Dim dh As Integer
        Dim dv As Integer
        Dim nX As Integer
        Dim i As Integer


        CheckBox1.Text = "Enable Adaptive Mode"
        CheckBox1.Location = New Point(10, 10)

        ' set control attributes
        For nX = 0 To 3
            myFrame(nX) = New MyFrameBox()
            Panel1.Controls.Add(myFrame(nX))
            myFrame(nX).Width = 80
            myFrame(nX).Height = 320
            myFrame(nX).Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)

            myLabel(nX) = New Label()
            myFrame(nX).Controls.Add(myLabel(nX))
            myLabel(nX).AutoSize = True
            myLabel(nX).Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)
        Next nX


        For i = 0 To UBound(axisLabel)
            axisLabel(i) = New Label
            Me.Controls.Add(axisLabel(i))
            axisLabel(i).AutoSize = True
            axisLabel(i).Text = CStr(i)
            axisLabel(i).Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)
            axisLabel(i).ForeColor = Color.White
        Next

        titleLabel = New Label
        Me.Controls.Add(titleLabel)
        titleLabel.AutoSize = True
        titleLabel.Text = "Injector Current (Amps)"
        titleLabel.Font = New System.Drawing.Font("Arial", fontSize10, FontStyle.Regular)
        titleLabel.ForeColor = Color.Yellow

        For i = 0 To UBound(targetLabel)
            targetLabel(i) = New Label
            Me.Controls.Add(targetLabel(i))
            With targetLabel(i)
                .AutoSize = True
                .Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)
                .ForeColor = Color.White
            End With
        Next
        targetLabel(0).Text = "Target Peak Current"
        targetLabel(1).Text = "Target Hold Current"

        ' Set property values.
        myFrame(0).Text = "Fire Injector "
        myLabel(0).Text = ""

        myFrame(1).Text = "Peak"
        myLabel(1).Text = "Factor"

        myFrame(2).Text = "Hold"
        myLabel(2).Text = "Factor"

        myFrame(3).Text = "Shape"
        myLabel(3).Text = "Factor"

        ' Set property values.
        myFrame(0).Location = New Point(10, 40)
        ' The frames are 80 px wide with 10 px gaps, giving left edges of 10, 100, 190 and 280.
        myFrame(1).Location = New Point(myFrame(0).Left + myFrame(0).Width + 10, 40)
        myFrame(2).Location = New Point(myFrame(1).Left + myFrame(1).Width + 10, 40)
        myFrame(3).Location = New Point(myFrame(2).Left + myFrame(2).Width + 10, 40)

        ' Set property values.
        myLabel(0).Location = New Point(5, 15)
        myLabel(1).Location = New Point(5, 15)
        myLabel(2).Location = New Point(5, 15)
        myLabel(3).Location = New Point(5, 15)

        ' Rows are 35 px apart starting at 40, so the eighth row sits at 285, inside the 320 px
        ' frame.
        dh = 35
        dv = 40
        ' create a button array of controls
        For i = 0 To 7
            injectorButton(i) = New Button
            With injectorButton(i)
                .Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)
                .Text = "#" & i + 1
                .TextAlign = System.Drawing.ContentAlignment.MiddleCenter
                .Location = New Point(15, dv + dh * i)
                .Width = 50
                .Height = 30
                .Tag = i
                .BackColor = myBackgroundColor
            End With
            myFrame(0).Controls.Add(injectorButton(i))
            AddHandler injectorButton(i).Click, AddressOf injectorButtonClick
        Next

        ' Peak boxes accept 50 to 800, hold boxes 10 to 254 and shape boxes 20 to 2000. The Tag of
        ' each box is its index into controlText.
        For i = 0 To 7
            controlText(i) = New MyTextBox

            With controlText(i)
                .myMinValue = 50
                .myMaxValue = 800
                .myValue = 100
                .myFormat = "F0"
                .Location = New Point(15, dv + dh * i)
                .Width = 50
                .Tag = i 'pass control number to event routine
                .TextAlign = HorizontalAlignment.Center
                myFrame(1).Controls.Add(controlText(i))
            End With
        Next

        For i = 8 To 15
            controlText(i) = New MyTextBox

            With controlText(i)
                .myMinValue = 10
                .myMaxValue = 254
                .myValue = 128
                .myFormat = "F0"
                .Location = New Point(15, dv + dh * (i - 8))
                .Width = 50
                .Tag = i 'pass control number to event routine
                .TextAlign = HorizontalAlignment.Center
                myFrame(2).Controls.Add(controlText(i))

            End With
        Next

        For i = 16 To 23
            controlText(i) = New MyTextBox

            With controlText(i)
                .myMinValue = 20
                .myMaxValue = 2000
                .myValue = 40
                .myFormat = "F0"
                .Location = New Point(15, dv + dh * (i - 16))
                .Width = 50
                .Tag = i 'pass control number to event routine
                .TextAlign = HorizontalAlignment.Center
                myFrame(3).Controls.Add(controlText(i))

            End With
        Next

        For i = 0 To 23
            AddHandler controlText(i).LostFocus, AddressOf controlTextLostFocus
        Next

        updateValues()


        With frmMain.myHelp
            .SetHelpString(Me, CStr(8000))
        End With

    End Sub '[setupButtons]


    Public Sub updateValues()
        Dim i As Integer

        ' Setting Checked here raises CheckedChanged. That handler writes to the ECU only if the
        ' new state differs from engineData, so reloading the values does not echo a write back.
        If engineData.peakAndHoldAdaptiveEnable = 0 Then
            CheckBox1.Checked = False
        Else
            CheckBox1.Checked = True
        End If


        For i = 0 To 7
            controlText(i).myValue = engineData.peakAndHoldDelay(i)
            controlText(i).Text = CStr(controlText(i).myValue.ToString(controlText(i).myFormat))
            controlText(i + 8).myValue = engineData.peakAndHoldDuty(i)
            controlText(i + 8).Text = CStr(controlText(i + 8).myValue.ToString(controlText(i + 8).myFormat))
            controlText(i + 16).myValue = engineData.peakAndHoldFlyback(i)
            controlText(i + 16).Text = CStr(controlText(i + 16).myValue.ToString(controlText(i + 16).myFormat))
        Next

    End Sub 'updateValues


    Public Sub moveFrame()

        'frame is an array used to hold the controls that disappear when 
        'GENIII interface is used, frame location left is the same as the left 
        'edge of the panel.
        If setupFlag Then Exit Sub
        Panel1.Location = New Point(0, 0)
        Panel1.Height = Me.ClientSize.Height


        Panel1.BackColor = myBackgroundColor
        If myFrame(3).Visible Then
            ' 50 + 30 + 300 = 380 px holds all four frames, the last of which ends at 360. With
            ' only the fire frame showing, the panel is 80 + 20 = 100 px wide.
            Panel1.Width = injectorButton(0).Width + 30 + 300
            myFrame(0).Location = New Point(10, 40)
            myFrame(1).Location = New Point(myFrame(0).Left + myFrame(0).Width + 10, 40)
            myFrame(2).Location = New Point(myFrame(1).Left + myFrame(1).Width + 10, 40)
            myFrame(3).Location = New Point(myFrame(2).Left + myFrame(2).Width + 10, 40)
        Else
            myFrame(0).Location = New Point(10, 10)
            Panel1.Width = myFrame(0).Width + 20
        End If
        Panel1.Visible = True
        Me.Refresh()
    End Sub '[moveFrame]


    Private Sub controlTextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim tag As String
        Dim index As Integer
        Dim intVariable As UInt16
        With CType(sender, MyTextBox)
            tag = CStr(.Tag)
        End With

        ' Convert.ToUInt16 rounds the value to the nearest whole number and throws for values
        ' outside 0 to 65535.
        intVariable = Convert.ToUInt16(controlText(CInt(tag)).SingleValue)

        ' Tags 0 to 7 are the peak delay, 8 to 15 the hold duty and 16 to 23 the flyback.
        ' updateValues uses the same layout. The ECU is written only when the value has actually
        ' changed.
        If tag < 8 Then
            If intVariable <> engineData.peakAndHoldDelay(CInt(tag)) Then
                engineData.peakAndHoldDelay(CInt(tag)) = intVariable
                WritePeakAndHold()
            End If
        ElseIf tag < 16 Then
            index = tag - 8
            If intVariable <> engineData.peakAndHoldDuty(index) Then
                engineData.peakAndHoldDuty(index) = intVariable
                WritePeakAndHold()
            End If
        Else
            index = tag - 16
            If intVariable <> engineData.peakAndHoldFlyback(index) Then
                engineData.peakAndHoldFlyback(index) = intVariable
                WritePeakAndHold()
            End If
        End If

    End Sub '[controlTextLostFocus]


    Private Sub injectorButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim button As Button = DirectCast(sender, System.Windows.Forms.Button)
        Dim injectorNumber As String

        With button
            injectorNumber = CStr(.Tag)
        End With

        ' currentInjector holds the 1-based number shown in the title, and the fire command sets
        ' one bit per injector: button #3 has Tag 2 and sets 2^2 = 4. badDataFlag is set before
        ' the online check, so even an offline click hides the old trace on the next paint.
        currentInjector = CByte(injectorNumber + 1)
        'make sure function gets updated return value from getTheData
        badDataFlag = True

        'if we are not connected to the ECU do not execute the rest of the function
        If ecuOnline = False Then Exit Sub

        Dim myTimer1State As Boolean
        ' The main window's timer is paused for the fire and download, then put back to whatever
        ' state it had before.
        myTimer1State = frmMain.Timer1.Enabled
        frmMain.Timer1.Enabled = False

        ' The fire buttons stay disabled until Timer1 ticks and setupEnables runs again. When the
        ' ECU is offline the routine exits above, so they are never disabled.
        For index = 0 To UBound(injectorButton)
            injectorButton(index).Enabled = False
        Next

        Dim downloadGood As Boolean

        'clear all bits so only one coil will fire
        diagnosticFireCoil = 0
        diagnosticFireInjector = 0
        diagnosticFireDigital1 = 0
        diagnosticFireDigital2 = 0

        'set the injector bit that corresponds to the injector button clicked.
        diagnosticFireInjector = CByte(2 ^ injectorNumber)

        frmMain.Cursor = Cursors.WaitCursor
        StopDiagnostics()

        'commanding the injector to fire is done in the ECU interrupt thread.  This can interupt communication 
        'with the PC, so sending this command can occur while the PC is in the middle of data communications.
        'If this happens the PC will loose synch with the ECU,  will get an error message when trying to receive data,
        'and wait for the proper synch byte to start the next data transfer.  This data is garbage,
        'Adding a small delay here, to let this communication end of communication has happened allows the interrupt to work 
        'reliably.  This kludge should be replaced by using ring buffers and putting the ECU command to fire the injector in the main loop.
        'send command to fire the injector a length of time equivalent to the peak current time.
        frmMain.Delay(1)
        WriteDiagnosticOutputs()
        frmMain.Delay(2)

        downloadGood = getTheData()
        If downloadGood Then
            badDataFlag = False
            fixArray()
            LoadGraphicsData()
            graphData.indexMin = 0
            graphData.indexMax = UBound(graphData.xRaw)

            reDrawGraph()
        Else

            frmMain.myMsgBox("Data Error (click)!", myMsgBoxType.Ok)
        End If
        'This is to allow the PC to get out of synch if the timing is bad.
        ' Reset the timer to program interrupt can communicate with the ECU.
        Timer1.Interval = 1000
        ' This is a one-shot wait. One second after the download, Timer1_Tick turns itself off,
        ' re-enables the buttons and restores the cursor.
        Timer1.Enabled = True
        frmMain.Timer1.Enabled = myTimer1State

    End Sub


    Private Function getTheData() As Boolean
        Dim timedOut As Boolean
        Dim index As Byte = 0
        Dim groupsReceived As Integer
        Dim getDiagnosticsFunctionStatus As Boolean

        getTheData = True
        For groupsReceived = 0 To 4
            index = 0
            timedOut = False
            If getTheData Then
                Do Until timedOut
                    ' A False return moves on to the next index. Eight False returns within one
                    ' group mark the whole download as bad, and the remaining groups of the five
                    ' (0 to 4) are then skipped.
                    getDiagnosticsFunctionStatus = GetDiagnostics(CByte(groupsReceived), index)
                    If getDiagnosticsFunctionStatus Then
                        timedOut = True
                    Else
                        'sets the array in the PC so that correct data gets placed.
                        index += CByte(1)
                        If index = CByte(8) Then
                            'set funcction to bad data.
                            getTheData = False
                            timedOut = True
                        End If
                    End If
                Loop
            End If
        Next groupsReceived


    End Function

    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' Turning the timer off before setupEnables matters, because setupEnables keeps the fire
        ' buttons disabled while Timer1 is running.
        Timer1.Enabled = False
        setupEnables()
        frmMain.Cursor = Cursors.Default
    End Sub '[Timer1_Tick()]


    Private Sub myTrackBarValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim tag As String
        With CType(sender, TrackBar)
            tag = CStr(.Tag)
        End With
        If setupFlag Then Exit Sub


    End Sub

    Private Sub LoadGraphicsData()
        Dim i As Integer

        'load the data into graphData structure and set the unit limits 

        ReDim graphData.yScreenCurrentLimits(3)
        ReDim graphData.yRawCurrentLimits(3)
        ReDim graphData.xRaw(UBound(injectorCurrent))
        ReDim graphData.yRaw(UBound(injectorCurrent))

        ReDim graphData.xScreen(UBound(injectorCurrent))
        ReDim graphData.yScreen(UBound(injectorCurrent))

        For i = 0 To UBound(graphData.xRaw)
            ' A raw count converts to amps as raw / 256 * 4 / 88. For example, a raw value of
            ' 11264 gives 44 * 4 / 88 = 2.0 A.
            graphData.yRaw(i) = CSng(injectorCurrent(i) / 256 * 4 / 88)  'convert to current
            graphData.xRaw(i) = injectorTime(i)
        Next

        ' peakCurrent and holdCurrent are in tenths of an amp. The peak band runs from the target
        ' down by 0.25 A, and the hold band runs from the target up by 0.25 A. A peakCurrent of 40
        ' gives limits of 4.0 A and 3.75 A.
        graphData.yRawCurrentLimits(0) = CSng(engineData.peakCurrent / 10)
        graphData.yRawCurrentLimits(1) = CSng((engineData.peakCurrent - 2.5) / 10)
        graphData.yRawCurrentLimits(2) = CSng(engineData.holdCurrent / 10)
        graphData.yRawCurrentLimits(3) = CSng((engineData.holdCurrent + 2.5) / 10)

        ' Grid lines sit at whole amps from 0 to 7. They meet the axis edges because FindMaxMin
        ' rounds the y range outward to whole amps.
        For i = 0 To UBound(graphData.yRawGridLines)
            graphData.yRawGridLines(i) = i
        Next

    End Sub '[LoadGraphicsData]

    Public Sub fixArray()

        Dim i As Integer
        Dim j As Integer = 0
        Dim goodData As Boolean = True
        Dim intData1 As UInt16
        Dim intData2 As UInt16

        ReDim injectorCurrent(2000)
        ReDim injectorTime(2000)

        'the array passed to the PC has extra high bytes with invalid data.
        'These are 255 (0XFF) high and low.  Remove these elements and reality check the data.
        For i = 0 To UBound(injectorCurrent) * 4 Step 4
            ' Each sample is four bytes, high byte first: the current word, then the time word.
            ' The bytes 01 80 00 10 give a current of 384 and a time of 16. Samples are kept only
            ' up to the first time word equal to &HFFFF. Nothing after that point is copied, even
            ' if it looks valid.
            If goodData Then
                intData1 = CUShort(triggerDiagnosticsTmpArray(i) * 256 + triggerDiagnosticsTmpArray(i + 1))
                intData2 = CUShort(triggerDiagnosticsTmpArray(i + 2) * 256 + triggerDiagnosticsTmpArray(i + 3))
                If Not intData2 = &HFFFF Then
                    injectorCurrent(j) = intData1
                    injectorTime(j) = intData2
                    j = j + 1
                Else
                    goodData = False
                End If
            End If
        Next i
        'change the size of the array to be reallity checked
        If Not goodData Then
            ' The arrays keep this shorter length until the next call restores the full size, and
            ' LoadGraphicsData sizes every graph array from it.
            ReDim Preserve injectorCurrent(Math.Max(j - 1, 0))
            ReDim Preserve injectorTime(Math.Max(j - 1, 0))
        End If

    End Sub

    Private Sub FindMaxMin()
        Dim i As Integer

        ' Seeding from indexMax covers the last sample, which the loop stops one short of. When
        ' every x is equal, xMax is widened by 1 so ScalePlot never divides by a zero x range.
        graphData.xMin = graphData.xRaw(graphData.indexMin)
        graphData.xMax = graphData.xRaw(graphData.indexMax)
        For i = graphData.indexMin To (graphData.indexMax - 1)
            If graphData.xRaw(i) > graphData.xMax Then
                graphData.xMax = graphData.xRaw(i)
            End If
            If graphData.xRaw(i) < graphData.xMin Then
                graphData.xMin = graphData.xRaw(i)
            End If
        Next i

        ' if xmin and xmax are the same increment xmax so that a range exists.
        If graphData.xMin = graphData.xMax Then graphData.xMax = graphData.xMin + 1


        'Also set the maximum and minumum of the (vertical); assume y(i) can't be lower than 0
        graphData.yMax = graphData.yRaw(graphData.indexMin)
        graphData.yMin = graphData.yMax
        For i = graphData.indexMin To graphData.indexMax
            If graphData.yRaw(i) > graphData.yMax Then
                graphData.yMax = graphData.yRaw(i)
            End If
            If graphData.yRaw(i) < graphData.yMin Then
                graphData.yMin = graphData.yRaw(i)
            End If
        Next

        'If the peakandhold is active extend the y range down to 0 and up to the peak current limit.
        If engineData.peakAndHoldEnable > 0 Then
            ' With peak and hold active, the axis always includes 0 and the peak target, so the
            ' target bands stay on screen.
            If graphData.yMin > 0 Then
                graphData.yMin = 0
            End If
            If graphData.yMax < graphData.yRawCurrentLimits(0) Then
                graphData.yMax = graphData.yRawCurrentLimits(0)
            End If
        End If


        ' Rounding outward to whole amps lines the grid up with the axis edges. For example, a
        ' range of 0.3 to 3.6 A becomes 0 to 4.
        graphData.yMax = CSng(Math.Ceiling(graphData.yMax))
        graphData.yMin = CSng(Math.Floor(graphData.yMin))
        If graphData.yMin = graphData.yMax Then graphData.yMax = graphData.yMin + 1
    End Sub '[FindMaxMin]

    Private Sub ScalePlot()
        Dim i As Integer
        Dim xScreenLeft As Single
        Dim yScreenTop As Single

        ' The plot starts 10 px right of the panel. 30 px are left free on the right for the axis
        ' labels, which are placed 10 px past the last sample.
        xScreenLeft = Panel1.Left + Panel1.Width + 10
        yScreenTop = Panel1.Top + 20


        graphData.windowLeft = CInt(xScreenLeft)
        graphData.windowTop = CInt(yScreenTop)
        graphData.windowWidth = CInt(ClientSize.Width - xScreenLeft - 30)
        graphData.windowHeight = CInt(ClientSize.Height - 10 - yScreenTop)


        ' Screen y grows downward, so yMax maps to windowTop. With a top of 20, a height of 200
        ' and a 0 to 4 A range, 1 A lands at 20 + 200 - 50 = 170.
        For i = graphData.indexMin To graphData.indexMax
            ' xscreen = xorigin + (xRaw-xRawMin)* xScale
            graphData.xScreen(i) = CSng(graphData.windowLeft + (graphData.xRaw(i) - graphData.xMin) * graphData.windowWidth / (graphData.xMax - graphData.xMin))
            ' yscreen = yorigin + YHeight - (yRaw - yRawMin)* yScale
            graphData.yScreen(i) = CSng(graphData.windowTop + graphData.windowHeight - graphData.windowHeight * (graphData.yRaw(i) - graphData.yMin) / (graphData.yMax - graphData.yMin))
        Next

        For i = 0 To 3
            graphData.yScreenCurrentLimits(i) = CSng(graphData.windowTop + graphData.windowHeight - graphData.windowHeight * (graphData.yRawCurrentLimits(i) - graphData.yMin) / (graphData.yMax - graphData.yMin))
        Next


        For i = 0 To UBound(graphData.yScreenGridLines)
            ' yscreen = yorigin + YHeight - (yRaw - yRawMin)* yScale
            graphData.yScreenGridLines(i) = CSng(graphData.windowTop + graphData.windowHeight - graphData.windowHeight * (graphData.yRawGridLines(i) - graphData.yMin) / (graphData.yMax - graphData.yMin))
        Next

    End Sub '[SCALE]


    Public Sub reDrawGraph()
        If setupFlag Then Exit Sub
        'Find the max and min values of the data, then scale the screen.
        FindMaxMin()
        ScalePlot()
        Me.Refresh()
    End Sub


    Private Sub DrawAnalogGraph(ByVal e As System.Drawing.Graphics)
        Dim k As Integer
        Dim rectWidth As Single
        Dim rectHeight As Single
        Dim location As Point
        Dim titleLeft As Single

        If setupFlag Then Exit Sub
        If badDataFlag = False Then
            Try  ' can't remember why I put this in to have a try/catch  might find out later.


                ' center the text in the top of the graph
                titleLabel.Text = "Injector #" & currentInjector & " Current (Amps)"
                titleLabel.Visible = True
                titleLeft = CSng(graphData.windowLeft + (graphData.windowWidth - titleLabel.Width) / 2)
                titleLabel.Location = New System.Drawing.Point(CInt(titleLeft), 1)


                'If peak and hold is enabled draw lines and rectangles to indicate levels.
                'also if these are withing the limit of the y axis scale draw them on the screen.
                If engineData.peakAndHoldEnable <> 0 Then
                    ' Each target label sits just under the upper line of its band.
                    targetLabel(0).Location = New Point(CInt(graphData.xScreen(0) + 1), CInt(graphData.yScreenCurrentLimits(0) + 2))
                    targetLabel(1).Location = New Point(CInt(graphData.xScreen(0) + 1), CInt(graphData.yScreenCurrentLimits(3) + 2))
                    targetLabel(0).Visible = True
                    targetLabel(1).Visible = True
                    ' Higher current plots higher on screen. Limit 1 therefore lies below limit 0,
                    ' and limit 2 below limit 3, so both rectangle heights come out positive.
                    rectWidth = graphData.xScreen(UBound(graphData.xScreen)) - graphData.xScreen(0)
                    rectHeight = graphData.yScreenCurrentLimits(1) - graphData.yScreenCurrentLimits(0)
                    e.FillRectangle(targetBrush, graphData.xScreen(0), graphData.yScreenCurrentLimits(0), rectWidth, rectHeight)
                    rectWidth = graphData.xScreen(UBound(graphData.xScreen)) - graphData.xScreen(0)
                    rectHeight = graphData.yScreenCurrentLimits(2) - graphData.yScreenCurrentLimits(3)
                    e.FillRectangle(targetBrush, graphData.xScreen(0), graphData.yScreenCurrentLimits(3), rectWidth, rectHeight)
                    For i = 0 To 3
                        e.DrawLine(boundsLinePen, graphData.xScreen(0), graphData.yScreenCurrentLimits(i), graphData.xScreen(UBound(graphData.xScreen)), graphData.yScreenCurrentLimits(i))
                    Next

                Else
                    targetLabel(0).Visible = False
                    targetLabel(1).Visible = False
                End If

                'draw the border around the graph
                e.DrawRectangle(borderLinePen, graphData.windowLeft, graphData.windowTop, graphData.windowWidth, graphData.windowHeight)
                For i = graphData.indexMin To (graphData.indexMax - 1)
                    e.DrawLine(plotLinePen, graphData.xScreen(i), graphData.yScreen(i), graphData.xScreen(i + 1), graphData.yScreen(i + 1))
                Next

                For k = 0 To UBound(graphData.yRawGridLines)
                    e.DrawLine(gridLinePen, graphData.xScreen(0), graphData.yScreenGridLines(k), graphData.xScreen(UBound(graphData.xScreen)), graphData.yScreenGridLines(k))
                    axisLabel(k).Location = New Point(CInt(graphData.xScreen(UBound(graphData.xScreen)) + 10), CInt(graphData.yScreenGridLines(k) - axisLabel(k).Height / 2))
                Next
            Catch
            End Try
        Else
            titleLabel.Visible = False

        End If

    End Sub '[DrawAnalogGraph]


    Private Sub CheckBox1_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBox1.CheckedChanged
        If setupFlag Then Exit Sub
        Dim newValue As Byte

        If CheckBox1.Checked Then
            newValue = 1
        Else
            newValue = 0
        End If

        If engineData.peakAndHoldAdaptiveEnable <> newValue Then
            engineData.peakAndHoldAdaptiveEnable = newValue
            WritePeakAndHold()
            setupEnables()
        End If

        If frmSetup.Visible = True Then frmSetup.setupPeakAndHold()

    End Sub

    Public Sub setupEnables()
        Dim enableFlag As Boolean
        Dim i, j As Integer

        If engineData.peakAndHoldEnable = 0 Then
            myFrame(1).Visible = False
            myFrame(2).Visible = False
            myFrame(3).Visible = False
            CheckBox1.Visible = False
        Else
            myFrame(1).Visible = True
            myFrame(2).Visible = True
            myFrame(3).Visible = True
            CheckBox1.Visible = True
        End If

        If engineData.peakAndHoldAdaptiveEnable = 0 Then
            enableFlag = True
        Else
            enableFlag = False
        End If

        If engineData.peakAndHoldEnable = 0 Then
            enableFlag = False
            CheckBox1.Enabled = False
        Else
            CheckBox1.Enabled = True

        End If

        For i = 1 To 2
            myFrame(i).Enabled = enableFlag
        Next

        ' Adaptive mode, or peak and hold being off, locks the peak and hold boxes (0 to 15). The
        ' shape boxes (16 to 23) are not touched here.
        For i = 0 To 15
            controlText(i).Enabled = enableFlag
        Next

        'if the controls are enabled then set up the engine run button enables

        If realTimeData.rpm.cal > 10 Then
            enableFlag = False
        Else
            enableFlag = True
        End If
        ' Firing is blocked above 10 rpm and for the duration of the one-second wait after a fire.
        If Timer1.Enabled Then
            enableFlag = False
        End If


        myFrame(0).Enabled = enableFlag


        For j = 0 To UBound(injectorButton)
            injectorButton(j).Enabled = enableFlag
        Next

        'only enable timer2 (reading data) if the PHA is active and active in the 
        'adaptive mode.
        If (engineData.peakAndHoldEnable > 0) And (engineData.peakAndHoldAdaptiveEnable > 0) Then
            ' In adaptive mode the values are re-read from the ECU every 5 s.
            Timer2.Interval = 5000
            Timer2.Enabled = True
        Else
            Timer2.Enabled = False
        End If


    End Sub '[setupEnables]

    Private Sub Timer2_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer2.Tick

        'this reads the PHA values from the EEPROM in case they have been updated
        'by the adaptive modes
        ReadPeakAndHoldShort()
        updateValues()
    End Sub '[Timer2_Tick]


#End Region

End Class
