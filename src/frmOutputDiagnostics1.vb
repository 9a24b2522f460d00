''' <summary>
''' The test of one injector (modal, from the "Turn on continuously" box of Output Diagnostics):
''' Start runs the injector with the given on time until Stop or until the dialog closes. The
''' ECU's test counter and status from the live data are shown while it is open.
''' </summary>
Public Class frmOutputDiagnostics1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Injector number from the constructor; it is narrowed with CByte each time it is sent to
    ''' testInjectors, so it must fit in 0 to 255.
    ''' </summary>
    Private injector As Integer
    ''' <summary>
    ''' Set only when a Start request succeeds and cleared by Stop; the closing handler reads it to
    ''' decide whether a stop must be sent.
    ''' </summary>
    Private runningFlag As Boolean
    Private onTimeLabel As Label
    Friend onTimeText As MyTextBox
    Friend counterLabel As Label
    Friend startButton As Button
    Friend stopButton As Button
    Private closeButton As Button
    Private WithEvents refreshTimer As Timer

    ''' <summary>
    ''' injectorNumber counts from 1.
    ''' </summary>
    Public Sub New(ByVal injectorNumber As Integer)

        injector = injectorNumber
        Me.Text = "Injector #" & injector & " Test"
        Me.Font = New Font("Arial", CSng(frmGlobal.fontSize9), FontStyle.Regular)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ClientSize = New Size(300, 150)

        onTimeLabel = New Label
        onTimeLabel.AutoSize = True
        onTimeLabel.Text = "On Time (ms)"
        onTimeLabel.Location = New Point(10, 15)
        Me.Controls.Add(onTimeLabel)

        onTimeText = New MyTextBox
        With onTimeText
            ' On time is limited to 0 to 600 ms and starts at 10, shown as "10.00" by the F2
            ' format.
            .myMinValue = 0
            .myMaxValue = 600
            .myFormat = "F2"
            .myValue = 10
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
            .Width = 80
            .Location = New Point(150, 12)
        End With
        Me.Controls.Add(onTimeText)

        counterLabel = New Label
        counterLabel.AutoSize = True
        counterLabel.Location = New Point(10, 50)
        Me.Controls.Add(counterLabel)

        startButton = New Button
        stopButton = New Button
        closeButton = New Button
        startButton.Text = "Start"
        stopButton.Text = "Stop"
        closeButton.Text = "Close"
        startButton.Location = New Point(10, 110)
        stopButton.Location = New Point(startButton.Right + 10, 110)
        ' Width is never set, so the button's default width is used to right-align it with a 10
        ' pixel margin.
        closeButton.Location = New Point(Me.ClientSize.Width - closeButton.Width - 10, 110)
        Me.Controls.Add(startButton)
        Me.Controls.Add(stopButton)
        Me.Controls.Add(closeButton)
        AddHandler startButton.Click, AddressOf startButtonClick
        AddHandler stopButton.Click, AddressOf stopButtonClick
        AddHandler closeButton.Click, AddressOf closeButtonClick
        ' Stop stays disabled until a Start succeeds, so only one of the two buttons is ever
        ' enabled.
        stopButton.Enabled = False

        refreshTimer = New Timer
        refreshTimer.Interval = 200
        ' The label refreshes every 200 ms. The direct call below fills it at once, so it is not
        ' blank until the first tick.
        refreshTimer.Enabled = True
        updateCounter()
    End Sub

    Private Sub updateCounter()
        ' The label only shows what is already in the shared live data; this form asks the unit
        ' for nothing.
        counterLabel.Text = "Test Counter " & frmGlobal.realTimeData.testInjectorCounter & _
                            "     Status " & frmGlobal.realTimeData.testInjectorStatus
    End Sub

    Private Sub refreshTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles refreshTimer.Tick
        updateCounter()
    End Sub

    Private Sub startButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The on time in ms is converted to ECU units. The buttons and flag change only if
        ' testInjectors returns True, so a failed start leaves Start enabled.
        If frmEthernet.testInjectors(CByte(injector), frmGlobal.TimeToEcuUnits(onTimeText.SingleValue), True) Then
            runningFlag = True
            startButton.Enabled = False
            stopButton.Enabled = True
        End If
    End Sub

    Private Sub stopButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Stop sends a zero on time with the off flag. The result is ignored, and the buttons and
        ' flag reset either way.
        frmEthernet.testInjectors(CByte(injector), 0, False)
        runningFlag = False
        startButton.Enabled = True
        stopButton.Enabled = False
    End Sub

    Private Sub closeButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

    ''' <summary>
    ''' The injector never stays on after the dialog is gone.
    ''' </summary>
    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' The timer is stopped first so no tick updates the label while the form closes.
        refreshTimer.Enabled = False
        If runningFlag Then
            ' The stop handler is reused; it does not read its sender or event arguments, so
            ' Nothing is passed for both.
            stopButtonClick(Nothing, Nothing)
        End If
    End Sub

End Class
