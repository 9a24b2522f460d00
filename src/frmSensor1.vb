' Lets the user enter three thermistor calibration resistances for the sensor picked by
' frmGlobal.thermistorCalIndex, then rebuilds that sensor's temperature table. On Load, setupFrame
' builds every control in code and calls loadData, which fills the boxes from engineData and keeps
' the raw values. Calibrate stores the entries in engineData and runs ComputeTemperatureArray. On
' success it sends the setup block and that sensor's array through frmEthernet and closes; on
' failure it restores the kept values and stays open. Cancel closes without touching engineData.
Imports System.Windows.Forms

Public Class frmSensor1
    Private infoText As Label
    Private myText(2) As MyTextBox
    Private myLabel(2) As Label
    Private myButton(1) As Button

    ''' <summary>
    ''' Raw stored resistances of the three points as loaded, used to roll engineData back if the
    ''' table computation fails.
    ''' </summary>
    Dim resistanceSave(2) As UInt16

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub setupFrame()
        Dim index As Integer

        ClientSize = New System.Drawing.Point(350, 200)

        infoText = New System.Windows.Forms.Label
        Me.Controls.Add(infoText)
        With infoText
            .AutoSize = True
            .Text = "Thermistor calibration requires three resistance/temperature points." & Chr(13) & Chr(10) & Chr(13) & Chr(10) & _
                    " Please enter the calibration points and click calibrate." & Chr(13) & Chr(10)
            .Location = New Point(10, 10)
        End With

        For index = 0 To UBound(myButton)
            myButton(index) = New System.Windows.Forms.Button
            Me.Controls.Add(myButton(index))
            With myButton(index)
                .Width = 75
            End With
        Next
        myButton(0).Text = "Calibrate"
        myButton(1).Text = "Cancel"
        ' Both buttons sit 10 pixels above the bottom edge, Calibrate at the left and Cancel 20
        ' pixels in from the right.
        myButton(0).Location = New Point(20, ClientSize.Height - myButton(0).Height - 10)
        myButton(1).Location = New Point(ClientSize.Width - 20 - myButton(1).Width, ClientSize.Height - myButton(0).Height - 10)
        AddHandler myButton(0).Click, New EventHandler(AddressOf myDoneButtonClick)
        AddHandler myButton(1).Click, New EventHandler(AddressOf myCancelButtonClick)

        ' Each box accepts 0 to 116000 and shows no decimals; boxes 0, 1 and 2 pair with the
        ' labels for the 0, 20 and 80 °C points.
        For index = 0 To UBound(myText)
            myText(index) = New MyTextBox
            Me.Controls.Add(myText(index))
            With myText(index)
                .Width = 100
                .TextAlign = HorizontalAlignment.Center
                .myMinValue = 0
                .myMaxValue = 116000
                .myFormat = "F0"
            End With
            myLabel(index) = New System.Windows.Forms.Label
            Me.Controls.Add(myLabel(index))
            With myLabel(index)
                .AutoSize = True
            End With
        Next
        myLabel(0).Text = " Resistance at  0" & frmGlobal.myDegChar & "C (32" & frmGlobal.myDegChar & "F)"
        myLabel(1).Text = " Resistance at 20" & frmGlobal.myDegChar & "C (68" & frmGlobal.myDegChar & "F)"
        myLabel(2).Text = " Resistance at 80" & frmGlobal.myDegChar & "C (176" & frmGlobal.myDegChar & "F)"

        myLabel(0).Location = New Point(10, infoText.Bottom + 15)
        For index = 1 To UBound(myLabel)
            myLabel(index).Location = New Point(10, myLabel(index - 1).Bottom + 15)
        Next
        ' All boxes share one column 30 pixels right of the first label, and sit 2 pixels above
        ' their label's top.
        For index = 0 To UBound(myText)
            myText(index).Location = New Point(myLabel(0).Right + 30, myLabel(index).Top - 2)
        Next
        loadData()

    End Sub

    Private Sub loadData()
        Dim index As Integer

        For index = 0 To 2
            ' The box shows the converted resistance, while resistanceSave keeps the unconverted
            ' stored value, so a rollback restores exactly what was there.
            myText(index).Text = frmGlobal.EcuUnitsToTempResistance(frmGlobal.engineData.tempSensorResistance(frmGlobal.thermistorCalIndex, index))
            resistanceSave(index) = frmGlobal.engineData.tempSensorResistance(frmGlobal.thermistorCalIndex, index)
        Next
    End Sub

    Private Sub myDoneButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim index As Integer
        Dim retStat As Boolean
        ' Element order must match thermistorCalIndex: 0 air, 1 water, 2 user1, 3 user2.
        Dim sensorType() As Byte = {frmGlobal.engineData.airTempSensorType, frmGlobal.engineData.waterTempSensorType, frmGlobal.engineData.user1TempSensorType, frmGlobal.engineData.user2TempSensorType}
        For index = 0 To 2
            frmGlobal.engineData.tempSensorResistance(frmGlobal.thermistorCalIndex, index) = frmGlobal.TempResistanceToEcuUnits(myText(index).SingleValue)
        Next
        ' The table is computed from the values just written to engineData, so they must be stored
        ' before this call.
        retStat = frmGlobal.ComputeTemperatureArray(sensorType(frmGlobal.thermistorCalIndex), frmGlobal.thermistorCalIndex)
        If retStat = True Then
            frmEthernet.WriteSetupBlock()
            frmEthernet.WriteTemperatureArray(frmGlobal.thermistorCalIndex)
        Else
            ' Failure puts back the resistances that were in engineData before Calibrate was
            ' clicked.
            For index = 0 To 2
                frmGlobal.engineData.tempSensorResistance(frmGlobal.thermistorCalIndex, index) = resistanceSave(index)
            Next
        End If
        ' The form closes only on success, leaving the entries open for correction after a
        ' failure.
        If retStat = True Then Close() : Dispose()

    End Sub

    Private Sub myCancelButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Close() : Dispose()
    End Sub

    Private Sub frmSensor1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        setupFrame()
        ' Title choice follows the same index order as the sensorType array in myDoneButtonClick.
        Select Case frmGlobal.thermistorCalIndex
            Case 0
                Text = "Air Temperature - Calibration"
            Case 1
                Text = "Coolant Temperature - Calibration"
            Case 2
                Text = "Analog Input #5 - Thermistor Calibration"
            Case 3
                Text = "Analog Input #7 - Thermistor Calibration"
        End Select
    End Sub
End Class
