''' <summary>
''' Edits the barometer settings held in frmGlobal.engineData: a load maximum and an RPM maximum, a
''' delay time, a latch-at-startup flag and a reference-to-manifold flag. Load lays out the
''' controls, seeds them from engineData and clears setupFlag so the handlers begin acting. Each
''' LostFocus or CheckedChanged handler turns the control's value into ECU units and stores it. It
''' calls frmEthernet.WriteSetupBlock only when the value differs from the stored one. It then calls
''' updateValues, which redisplays all fields from engineData and re-decides which controls are
''' enabled.
''' </summary>
Public Class frmSensor3

    ''' <summary>
    ''' Stays True for the whole of Load, so CheckedChanged events raised by setting baroCheck and
    ''' refCheck there return early instead of writing back to the ECU.
    ''' </summary>
    Dim setupFlag As Boolean = True

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Private Sub frmSensor3_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.ClientSize = New Point(350, 300)

        Label1.Text = "When a MAP sensor is connected to the manifold and is used " & vbCrLf & _
            "for a Barometer the value must be sampled over a cycle of the engine " & vbCrLf & _
            "or it must be latched at startup." & vbCrLf

        ' Label2's caption follows the load type, with the unit taken from the matching
        ' realTimeData channel; any other load type leaves its designer text.
        Select Case frmGlobal.engineData.loadType
            Case frmGlobal.LOAD_TYPE_MAP
                Label2.Text = "Max MAP (" & frmGlobal.realTimeData.map.unit & ")"
            Case frmGlobal.LOAD_TYPE_TPS
                Label2.Text = "Max TPS (" & frmGlobal.realTimeData.tps.unit & ")"
            Case frmGlobal.LOAD_TYPE_MAF
                Label2.Text = "Max MAF Load (" & frmGlobal.realTimeData.mafLoad.unit & ")"
        End Select

        Label3.Text = "Max RPM"

        Label4.Text = "Delay Time (sec)"

        MyTextBox1.Width = 75
        MyTextBox2.Width = 75
        MyTextBox3.Width = 75

        Label1.Location = New Point(10, 20)
        ' Each label sits 20 pixels below the bottom of the one above, so labels must be placed
        ' before the text boxes, which take their positions from each label's Top.
        Label2.Location = New Point(10, Label1.Bottom + 20)
        Label3.Location = New Point(10, Label2.Bottom + 20)
        Label4.Location = New Point(10, Label3.Bottom + 20)

        MyTextBox1.Location = New Point(150, Label2.Top - frmGlobal.LabelToTextBoxOffset)
        MyTextBox2.Location = New Point(150, Label3.Top - frmGlobal.LabelToTextBoxOffset)
        MyTextBox3.Location = New Point(150, Label4.Top - frmGlobal.LabelToTextBoxOffset)

        baroCheck.Location = New Point(10, Label4.Bottom + 20)
        refCheck.Location = New Point(10, baroCheck.Bottom + 20)

        With MyTextBox2
            .TextAlign = HorizontalAlignment.Center
            .myFormat = "F0"
            .myMaxValue = 30000.0
            .myMinValue = 0.0
            ' MyTextBox2's value is seeded here; MyTextBox1 and MyTextBox3 get their text only
            ' from updateValues at the end of Load.
            .myValue = frmGlobal.engineData.barometerRpmMax
        End With

        With MyTextBox1
            .TextAlign = HorizontalAlignment.Center
            .myFormat = "F2"
            .myMaxValue = 5000.0
            .myMinValue = 0.0
        End With

        With MyTextBox3
            .TextAlign = HorizontalAlignment.Center
            .myFormat = "F2"
            .myMaxValue = 10.0
            .myMinValue = 0.0
        End With

        ' The flags are stored as numbers, and any value above zero counts as set.
        If frmGlobal.engineData.barometerLatch > 0 Then
            baroCheck.Checked = True
        Else
            baroCheck.Checked = False
        End If

        If frmGlobal.engineData.barometerRefToManifoldFlag > 0 Then
            refCheck.Checked = True
        Else
            refCheck.Checked = False
        End If

        updateValues()

        ' From here on the change handlers act on user input.
        setupFlag = False
    End Sub

    ''' <summary>
    ''' Rewrites the three text boxes from engineData in display units, then sets which controls are
    ''' enabled from the two flags.
    ''' </summary>
    Private Sub updateValues()
        Select Case frmGlobal.engineData.loadType
            Case frmGlobal.LOAD_TYPE_TPS
                MyTextBox1.Text = Format(frmGlobal.EcuUnitsToPercent _
                    (frmGlobal.engineData.barometerLoadMax), "F1")

            Case frmGlobal.LOAD_TYPE_MAP
                MyTextBox1.Text = Format(frmGlobal.EcuUnitsToPressure _
                    (frmGlobal.engineData.barometerLoadMax), "F1")

            Case frmGlobal.LOAD_TYPE_MAF
                MyTextBox1.Text = Format(frmGlobal.EcuUnitsToGramsPerRev _
                    (frmGlobal.engineData.barometerLoadMax), "F2")
        End Select

        MyTextBox2.Text = Format(frmGlobal.engineData.barometerRpmMax, "F0")
        MyTextBox3.Text = Format(frmGlobal.EcuUnitsToTime(frmGlobal.engineData.barometerDelayTime), "F2")

        ' With the reference flag set, load, RPM, delay and the latch box are all disabled. With
        ' only the latch set, load and RPM are disabled while delay and the latch box stay
        ' enabled. With neither flag set, everything is enabled.
        Dim delayEnabled As Boolean = True
        Dim sensorDisabled As Boolean = True
        If frmGlobal.engineData.barometerRefToManifoldFlag > 0 Then
            sensorDisabled = False
            delayEnabled = False
        Else
            If frmGlobal.engineData.barometerLatch > 0 Then
                sensorDisabled = False
            End If
        End If
        MyTextBox1.Enabled = sensorDisabled
        MyTextBox2.Enabled = sensorDisabled
        Label2.Enabled = sensorDisabled
        Label3.Enabled = sensorDisabled

        baroCheck.Enabled = delayEnabled
        MyTextBox3.Enabled = delayEnabled
        Label4.Enabled = delayEnabled
    End Sub

    Private Sub MyTextBox1_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyTextBox1.LostFocus
        If setupFlag Then
            Return
        End If
        ' If the load type matches none of the cases, MapMax stays 0 and that value is compared
        ' and stored.
        Dim MapMax As Short
        Select Case frmGlobal.engineData.loadType
            Case frmGlobal.LOAD_TYPE_TPS
                MapMax = frmGlobal.PercentToEcuUnits(MyTextBox1.myValue)
            Case frmGlobal.LOAD_TYPE_MAP
                MapMax = frmGlobal.PressureToEcuUnits(MyTextBox1.myValue)
            Case frmGlobal.LOAD_TYPE_MAF
                MapMax = frmGlobal.GramsPerRevToEcuUnits(MyTextBox1.myValue)
        End Select
        ' Writing only on a change avoids a setup-block transfer every time the field merely loses
        ' focus.
        If MapMax <> frmGlobal.engineData.barometerLoadMax Then
            frmGlobal.engineData.barometerLoadMax = MapMax
            frmEthernet.WriteSetupBlock()
        End If

        ' The text is redisplayed from the stored ECU units, so the box shows the value after its
        ' round trip through the conversion.
        updateValues()
    End Sub

    Private Sub MyTextBox2_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyTextBox2.LostFocus
        If setupFlag Then
            Return
        End If
        ' RPM is stored as entered, with no unit conversion, and is limited to 0–30000 by the text
        ' box.
        If MyTextBox2.myValue <> frmGlobal.engineData.barometerRpmMax Then
            frmGlobal.engineData.barometerRpmMax = MyTextBox2.myValue
            frmEthernet.WriteSetupBlock()
        End If

        updateValues()
    End Sub

    Private Sub MyTextBox3_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyTextBox3.LostFocus
        If setupFlag Then
            Return
        End If
        ' The delay is entered in seconds, from 0 to 10, and stored as a UShort in ECU time units.
        Dim baroDelay As UShort = frmGlobal.TimeToEcuUnits(MyTextBox3.myValue)
        If baroDelay <> frmGlobal.engineData.barometerDelayTime Then
            frmGlobal.engineData.barometerDelayTime = baroDelay
            frmEthernet.WriteSetupBlock()
        End If

        updateValues()
    End Sub

    Private Sub BaroCheckChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles baroCheck.CheckedChanged
        If setupFlag Then
            Return
        End If
        ' The checkbox is stored as 1 or 0 so it matches the "greater than zero" test used in Load
        ' and updateValues.
        Dim latch As Byte
        If baroCheck.Checked Then
            latch = 1
        Else
            latch = 0
        End If
        If latch <> frmGlobal.engineData.barometerLatch Then
            frmGlobal.engineData.barometerLatch = latch
            frmEthernet.WriteSetupBlock()
        End If

        updateValues()
    End Sub

    Private Sub refCheck_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles refCheck.CheckedChanged
        If setupFlag Then
            Return
        End If
        Dim refFlag As Byte
        If refCheck.Checked Then
            refFlag = 1
        Else
            refFlag = 0
        End If
        ' Turning this flag on makes updateValues disable the latch box and the delay field as
        ' well as the load and RPM fields.
        If refFlag <> frmGlobal.engineData.barometerRefToManifoldFlag Then
            frmGlobal.engineData.barometerRefToManifoldFlag = refFlag
            frmEthernet.WriteSetupBlock()
        End If

        updateValues()
    End Sub

End Class
