''' <summary>
''' TPS quick calibration (modal): the live TPS voltage is taken as the closed (0 %) or the open
''' (100 %) throttle voltage and sent with the setup block, as the Setup Sensors window does.
''' </summary>
Public Class frmTps
    Inherits System.Windows.Forms.Form

    Private infoLabel As Label
    Private voltsLabel As Label
    Private closedLabel As Label
    Private openLabel As Label
    Friend closedButton As Button
    Friend openButton As Button
    Private doneButton As Button

    Public Sub New()

        Me.Text = "TPS Quick Calibrate"
        Me.Font = New Font("Arial", CSng(frmGlobal.fontSize9), FontStyle.Regular)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ClientSize = New Size(360, 200)

        infoLabel = New Label
        voltsLabel = New Label
        closedLabel = New Label
        openLabel = New Label
        For Each x As Label In New Label() {infoLabel, voltsLabel, closedLabel, openLabel}
            x.AutoSize = True
            Me.Controls.Add(x)
        Next
        infoLabel.Text = "Close the throttle and click Set Closed." & vbCrLf & _
                         "Open the throttle fully and click Set Open."
        infoLabel.Location = New Point(10, 10)
        voltsLabel.Font = New Font("Arial", CSng(frmGlobal.fontSize12), FontStyle.Bold)
        voltsLabel.Location = New Point(10, 55)
        closedLabel.Location = New Point(130, 100)
        openLabel.Location = New Point(130, 135)

        closedButton = New Button
        openButton = New Button
        doneButton = New Button
        For Each b As Button In New Button() {closedButton, openButton, doneButton}
            b.Width = 110
            Me.Controls.Add(b)
        Next
        closedButton.Text = "Set Closed"
        closedButton.Location = New Point(10, 95)
        openButton.Text = "Set Open"
        openButton.Location = New Point(10, 130)
        doneButton.Text = "Done"
        ' Only Width was set on the buttons, so the default height is used here. The Done button
        ' is placed 10 pixels in from the bottom-right corner, for example 360 - 110 - 10 = 240
        ' across, which needs ClientSize to be set first, as it is above.
        doneButton.Location = New Point(Me.ClientSize.Width - doneButton.Width - 10, Me.ClientSize.Height - doneButton.Height - 10)
        ' Clicking Done closes the modal dialog with OK, and AcceptButton makes Enter do the same,
        ' so Done needs no Click handler.
        doneButton.DialogResult = DialogResult.OK
        Me.AcceptButton = doneButton

        AddHandler closedButton.Click, AddressOf closedButtonClick
        AddHandler openButton.Click, AddressOf openButtonClick
    End Sub

    ''' <summary>
    ''' VisibleChanged is raised on hide as well as show, so the labels are filled only when the
    ''' dialog appears and are not blank before the first poll.
    ''' </summary>
    Private Sub frmTps_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        If Me.Visible Then updateValues()
    End Sub

    ''' <summary>
    ''' Called by the live poll while the dialog is open.
    ''' </summary>
    Public Sub updateValues()
        voltsLabel.Text = "TPS Voltage " & frmGlobal.realTimeData.tpsVolts.ToString("F2") & " V"
        ' The stored limits are kept in ECU units and turned back into volts for display, so the
        ' labels show the values as stored, not the raw live reading.
        closedLabel.Text = "  0% Throttle Voltage " & frmGlobal.EcuUnitsToVolts(CShort(frmGlobal.engineData.tpsSensorMinVolts)).ToString("F2") & " V"
        openLabel.Text = "100% Throttle Voltage " & frmGlobal.EcuUnitsToVolts(CShort(frmGlobal.engineData.tpsSensorMaxVolts)).ToString("F2") & " V"
    End Sub

    Private Sub closedButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The live TPS voltage at the moment of the click is converted to ECU units, with 5.0
        ' passed as the second argument to the conversion.
        Dim ecuUnits As UShort = frmGlobal.VoltsToEcuUnits(frmGlobal.realTimeData.tpsVolts, 5.0!)
        ' The setup block is sent only when the stored value really changes, so repeated clicks at
        ' the same throttle position send nothing. The order is store, send, then refresh the
        ' sensor window.
        If ecuUnits <> frmGlobal.engineData.tpsSensorMinVolts Then
            frmGlobal.engineData.tpsSensorMinVolts = ecuUnits
            frmEthernet.WriteSetupBlock()
            updateSensorWindow()
        End If
        ' Runs whether or not anything changed, so the labels always show the stored limits after
        ' a click.
        updateValues()
    End Sub

    Private Sub openButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Mirrors the Set Closed handler but fills the 100 % (maximum) limit.
        Dim ecuUnits As UShort = frmGlobal.VoltsToEcuUnits(frmGlobal.realTimeData.tpsVolts, 5.0!)
        If ecuUnits <> frmGlobal.engineData.tpsSensorMaxVolts Then
            frmGlobal.engineData.tpsSensorMaxVolts = ecuUnits
            frmEthernet.WriteSetupBlock()
            updateSensorWindow()
        End If
        updateValues()
    End Sub

    ''' <summary>
    ''' An open Setup Sensors window would otherwise keep the old voltages in its boxes, and send
    ''' them back when a box loses focus.
    ''' </summary>
    Private Sub updateSensorWindow()
        ' A hidden Setup Sensors window is left alone, because its boxes are refreshed when it is
        ' next set up.
        If frmSensor.Visible = True Then
            frmSensor.SetupWindow()
        End If
    End Sub

End Class
