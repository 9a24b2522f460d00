' Builds and fills two setup tabs from the engine data: a per-cylinder tooth and angle grid, and
' three rev limit panels (primary, secondary and boost). initTdcTab places one column of controls
' per cylinder, loads each column's values and then hands off to EnableCylinders. EnableCylinders
' recomputes the active coil and injector count, enables that many columns and picks captions for
' the reference frame. It then refreshes the per-cylinder fuel and ignition forms if they are
' open. InitRevLimitTab lays out the three panels, loads their values and maps each stored limit
' type onto radio buttons, then calls SetupSecondaryRevLimit to show or hide the secondary panel
' according to the digital input configuration.
Partial Public Class frmSetup
    Inherits System.Windows.Forms.Form
#Region "Fields"

#End Region
#Region "Tooth Definition tab & shared functions"
    ''' <summary>
    ''' Must run before EnableCylinders because the column positions computed here depend on the
    ''' placeholder label height, and EnableCylinders replaces that text afterwards.
    ''' </summary>
    Private Sub initTdcTab()
        Dim h As Integer
        ' Columns start at x = 200 and step by 70 px; with 50 px boxes that leaves a 20 px gap,
        ' e.g. column h = 3 sits at 200 + 210 = 410.
        Dim xbase As Integer = 200
        tdcFrame.Location = New System.Drawing.Point(5, 5)
        For h = 0 To UBound(cylinderLabel)
            ' A three-line blank placeholder gives each auto-sized label the height of the real
            ' three-line captions, so the text boxes placed from its Bottom below do not move when
            ' the captions are filled in later.
            cylinderLabel(h).Text = " " & vbNewLine & " " & vbNewLine
            cylinderLabel(h).Location = New Point(xbase + (h * 70), 10)
            cylinderLabel(h).AutoSize = True
            cylinderLabel(h).TextAlign = System.Drawing.ContentAlignment.MiddleCenter

            ' Each row is stacked from the control above it plus 20 px: label, then tooth box,
            ' then angle box.
            cylinderToothText(h).Location = New Point(xbase + (h * 70), cylinderLabel(h).Bottom + 20)
            cylinderToothText(h).Width = 50
            cylinderAngleText(h).Location = New Point(xbase + (h * 70), cylinderToothText(h).Bottom + 20)
            cylinderAngleText(h).Width = 50

            With cylinderToothText(h)
                .myFormat = "F0"
                'max tooth is 120
                .myMaxValue = 120
                .myMinValue = 0
                ' Displayed with no decimals; the box then holds the value to the 0 to 120 tooth
                ' range set just above.
                .Text = frmGlobal.engineData.cylinderTooth(h).ToString("F0")
                .TextAlign = HorizontalAlignment.Center
            End With

            With cylinderAngleText(h)
                .myFormat = "F0"
                'Right now set to 180 deg but maybe later this should be changed to 120 or whatever is max
                'If the tooth before TDC is 0 then there should be no max angle 

                .myMaxValue = 180
                .myMinValue = 0
                ' The offset angle is limited to 0 to 180 degrees by the bounds set above.
                .Text = frmGlobal.engineData.cylinderOffsetAngle(h).ToString("F0")
                .TextAlign = HorizontalAlignment.Center
            End With
        Next

        ' Row titles sit at x = 10, to the left of the first column at x = 200, and are aligned
        ' vertically with column 0's boxes by the shared label offset.
        cylinderTitle(0).Location = New Point(10, cylinderToothText(0).Top + LabelToTextBoxOffset)
        cylinderTitle(1).Location = New Point(10, cylinderAngleText(0).Top + LabelToTextBoxOffset)
        ' The two note lines go below the grid, and the frame height is then taken from the last
        ' one.
        cylinderTitle(2).Location = New Point(10, cylinderAngleText(0).Bottom + 20 + LabelToTextBoxOffset)
        cylinderTitle(3).Location = New Point(10, cylinderTitle(2).Bottom + 10)
        ' The width comes from the eighth angle box, the last of the eight columns that
        ' EnableCylinders walks.
        tdcFrame.Width = cylinderAngleText(7).Right + 10
        tdcFrame.Height = cylinderTitle(3).Bottom + 10
        ' Anchored 10 px in from the frame's right and bottom edges, so this has to come after the
        ' frame is sized.
        cylinderOrderButton.Location = New Point(tdcFrame.Right - cylinderOrderButton.Width - 10, tdcFrame.Bottom - cylinderOrderButton.Height - 10)

        EnableCylinders()
    End Sub

    ''' <summary>
    ''' Can be rerun on its own to refresh enables and captions; it changes no positions and reads
    ''' only global engine data.
    ''' </summary>
    Private Sub EnableCylinders()
        Dim i As Integer
        Dim j As Integer
        'Next line is CRITICAL - when the value of cylinderSequenceNumber changes we need to recachue the number of coils and injectors
        frmGlobal.computeNumberOfCoilsAndInjectors()
        ' Columns are enabled only below the computed count; e.g. a count of 4 enables columns 0
        ' to 3 and disables 4 to 7. A count of 0 disables every column.
        For i = 0 To 7
            If i >= frmGlobal.numberOfCoilsAndInjectors Then
                cylinderLabel(i).Enabled = False
                cylinderAngleText(i).Enabled = False
                cylinderToothText(i).Enabled = False
            Else
                cylinderLabel(i).Enabled = True
                cylinderAngleText(i).Enabled = True
                cylinderToothText(i).Enabled = True
            End If
        Next

        'for all cycle events

        cylinderTitle(0).Text = "Tooth Before TDC"
        cylinderTitle(1).Text = "Angle from Tooth to Sensor at TDC"
        cylinderTitle(2).Text = "Tooth before TDC = 0 - means cylinder NOT USED"
        cylinderTitle(3).ForeColor = Color.Red
        cylinderTitle(3).Text = "Save changes and reboot the ecu with TDC changes!"
        cylinderOrderButton.Text = "Define Cylinder Pairing"

        ' Revolution frame labels each column as a paired cylinder and notes that the trigger
        ' tooth serves both compression and exhaust. Cycle frame labels single cylinders for
        ' compression only. Any other value blanks every label and the first title.
        Select Case frmGlobal.engineData.referenceFrame
            Case frmGlobal.REFERENCE_FRAME_REVOLUTION:
                For j = 0 To UBound(cylinderLabel)
                    cylinderLabel(j).Text = "Paired" & vbNewLine & "Cylinder" & vbNewLine & "#" & j + 1
                Next
                cylinderTitle(0).Text = "Trigger Tooth Before TDC" & vbNewLine & _
                    " (Compression and Exhaust)"
            Case frmGlobal.REFERENCE_FRAME_CYCLE:
                For j = 0 To UBound(cylinderLabel)
                    ' The leading blank line keeps this caption at three lines, matching the
                    ' placeholder height used for layout.
                    cylinderLabel(j).Text = " " & vbNewLine & "Cylinder" & vbNewLine & "#" & j + 1
                Next
                cylinderTitle(0).Text = "Trigger Tooth Before TDC" & vbNewLine & _
                    "(Compression Only)"
            Case Else:
                For j = 0 To UBound(cylinderLabel)
                    cylinderLabel(j).Text = ""
                Next
                cylinderTitle(0).Text = ""
        End Select

        ' Only forms that are already showing are refreshed here; hidden ones are left untouched
        ' by this method.
        If My.Forms.frmCylinderFuel.Visible Then
            My.Forms.frmCylinderFuel.setupEnables()
        End If
        If My.Forms.frmCylinderIgnition.Visible Then
            My.Forms.frmCylinderIgnition.setupEnables()
        End If

        ' The pairing button is shown only when both conditions hold: cycle reference frame and
        ' wasted spark ignition.
        If (frmGlobal.engineData.referenceFrame = frmGlobal.REFERENCE_FRAME_CYCLE) And (frmGlobal.engineData.ignitionType = frmGlobal.IGNITION_SYSTEM_TYPE_WASTED_SPARK) Then
            cylinderOrderButton.Visible = True
        Else
            cylinderOrderButton.Visible = False
        End If
    End Sub
#End Region
#Region "Rev Limit Tab"
    ''' <summary>
    ''' All three panels share the same inner layout: two labelled boxes at y = 20 and 45, then five
    ''' radio buttons from y = 75 in 20 px steps. Each panel is 190 px wide and placed 200 px apart.
    ''' </summary>
    Public Sub InitRevLimitTab()
        Dim xstart As Integer
        Dim cb As MyTextBox
        Dim e As MyTextBox
        Dim f As MyTextBox
        Dim g As MyTextBox
        Dim h As MyTextBox
        Dim i As MyTextBox

        'SETUP TAB TO PROGRAM REV LIMIT SETTINGS
        PrimaryRevLimitFrame.Text = "Primary Rev Limit  "
        PrimaryRevLimitFrame.Location = New Point(5, 5)
        PrimaryRevLimitFrame.Width = 190
        PrimaryRevLimitFrame.Height = 185
        SecondaryRevLimitFrame.Location = New Point(205, 5)
        SecondaryRevLimitFrame.Width = 190
        SecondaryRevLimitFrame.Height = 185
        BoostRevLimitFrame.Location = New Point(405, 5)
        BoostRevLimitFrame.Width = 190
        BoostRevLimitFrame.Height = 185

        PrimaryRevLimitLabel.Text = "RPM"
        PrimaryRevLimitLabel.Location = New Point(20, 20 + LabelToTextBoxOffset)
        PrimaryRevLimitLabel.Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)

        PrevlimitDeadBandlabel.Text = "Deadband (RPM)"
        PrevlimitDeadBandlabel.Location = New Point(20, 45 + LabelToTextBoxOffset)
        PrevlimitDeadBandlabel.Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)

        SecondaryRevLimitFrame.Text = "Secondary Rev Limit  "
        SecondaryRevLimitLabel.Text = "RPM"
        SecondaryRevLimitLabel.Location = New Point(20, 20 + LabelToTextBoxOffset)
        SecondaryRevLimitLabel.Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)

        SecondaryRevLimitRpmText.Location = New Point(50, 30)

        SrevLimitDeadbandLabel.Text = "Deadband (RPM)"
        SrevLimitDeadbandLabel.Location = New Point(20, 45 + LabelToTextBoxOffset)
        SrevLimitDeadbandLabel.Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)

        BoostRevLimitFrame.Text = "Boost Rev Limit  "

        bRevLimitLabel.Location = New Point(20, 20 + LabelToTextBoxOffset)
        bRevLimitLabel.Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)

        bRevLimitMapText.Location = New Point(50, 30 + LabelToTextBoxOffset)

        ' A pressure type of 0 selects psi captions; any other value selects kPa.
        If engineData.systemPressureType = 0 Then
            bRevLimitDeadBandLabel.Text = "Deadband (psi)"
            bRevLimitLabel.Text = "MAP (psi)"
        Else
            bRevLimitDeadBandLabel.Text = "Deadband (kPa)"
            bRevLimitLabel.Text = "MAP (kPa)"
        End If

        bRevLimitDeadBandLabel.Location = New Point(20, 45 + LabelToTextBoxOffset)
        bRevLimitDeadBandLabel.Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)

        ' The column for every text box in all three panels is set from the boost deadband label's
        ' right edge plus 10 px, after its units caption has been assigned, so the boxes line up
        ' across panels.
        xstart = bRevLimitDeadBandLabel.Right + 10

        ' RPM fields accept 0 to 30000 with no decimals; each box's value is set first and its
        ' text is formatted from it.
        cb = PrimaryRevLimitRpmText
        With cb
            .myMinValue = 0
            .myMaxValue = 30000
            .myFormat = "F0"
            .myValue = engineData.primaryRevLimitRpm
            .Text = .myValue.ToString(.myFormat)
            .Location = New Point(xstart, 20)
            .Width = 50
            .TextAlign = HorizontalAlignment.Center
        End With

        e = PrevLimitDeadbandText
        With e
            .myMinValue = 0
            .myMaxValue = 30000
            .myFormat = "F0"
            .myValue = engineData.primaryRevLimitDeadband
            .Text = .myValue.ToString(.myFormat)
            .Location = New Point(xstart, 45)
            .Width = 50
            .TextAlign = HorizontalAlignment.Center
        End With

        f = SecondaryRevLimitRpmText
        With f
            .myMinValue = 0
            .myMaxValue = 30000
            .myFormat = "F0"
            .myValue = engineData.secondaryRevLimitRpm
            .Text = .myValue.ToString(.myFormat)
            .Location = New Point(xstart, 20)
            .Width = 50
            .TextAlign = HorizontalAlignment.Center
        End With

        g = SrevLimitDeadbandText
        With g
            .myMinValue = 0
            .myMaxValue = 30000
            .myFormat = "F0"
            .myValue = engineData.secondaryRevLimitDeadband
            .Text = .myValue.ToString(.myFormat)
            .Location = New Point(xstart, 45)
            .Width = 50
            .TextAlign = HorizontalAlignment.Center
        End With

        h = bRevLimitMapText
        With h
            .myMinValue = 0
            .myMaxValue = 1000
            .myFormat = "F1"
            ' Boost values are stored in ECU units and converted for display, allowing 0 to 1000
            ' with one decimal in the psi or kPa chosen above.
            .myValue = EcuUnitsToPressure(engineData.boostRevLimitMap)
            .Text = .myValue.ToString(.myFormat)
            .Location = New Point(xstart, 20)
            .Width = 50
            .TextAlign = HorizontalAlignment.Center
        End With

        i = bRevLimitDeadBandText
        With i
            .myMinValue = 0
            .myMaxValue = 1000
            .myFormat = "F1"
            .myValue = EcuUnitsToPressure(engineData.boostRevLimitDeadband)
            .Text = .myValue.ToString(.myFormat)
            .Location = New Point(xstart, 45)
            .Width = 50
            .TextAlign = HorizontalAlignment.Center
        End With

        RadioButton0.Location = New Point(20, 75)
        RadioButton1.Location = New Point(20, 95)
        RadioButton2.Location = New Point(20, 115)
        RadioButton3.Location = New Point(20, 135)
        RadioButton4.Location = New Point(20, 155)
        RadioButton0.Text = "None"
        RadioButton1.Text = "Cut Ignition"
        RadioButton2.Text = "Cut Fuel"
        RadioButton3.Text = "Cut Fuel and Ignition"
        RadioButton4.Text = "Soft"

        RadioButton0.Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)
        RadioButton1.Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)
        RadioButton2.Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)
        RadioButton3.Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)
        RadioButton4.Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)
        ' The stored type 0 to 4 maps in order to None, Cut Ignition, Cut Fuel, Cut Fuel and
        ' Ignition and Soft. Any other value checks no button here.
        Select Case engineData.primaryRevLimitType
            Case 0
                RadioButton0.Checked = True
            Case 1
                RadioButton1.Checked = True
            Case 2
                RadioButton2.Checked = True
            Case 3
                RadioButton3.Checked = True
            Case 4
                RadioButton4.Checked = True
        End Select
        ' With the ignition-only flag set, the two fuel-cutting choices are disabled. This happens
        ' after the Checked state is applied, so a stored type of 2 or 3 stays selected but greyed
        ' out.
        If ignitionOnlyFlag Then
            RadioButton2.Enabled = False
            RadioButton3.Enabled = False
        Else
            RadioButton2.Enabled = True
            RadioButton3.Enabled = True
        End If

        ' The secondary panel repeats the primary layout and type mapping with its own five
        ' buttons.
        RadioButton5.Location = New Point(20, 75)
        RadioButton6.Location = New Point(20, 95)
        RadioButton7.Location = New Point(20, 115)
        RadioButton8.Location = New Point(20, 135)
        RadioButton9.Location = New Point(20, 155)
        RadioButton5.Text = "None"
        RadioButton6.Text = "Cut Ignition"
        RadioButton7.Text = "Cut Fuel"
        RadioButton8.Text = "Cut Fuel and Ignition"
        RadioButton9.Text = "Soft"

        RadioButton5.Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)
        RadioButton6.Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)
        RadioButton7.Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)
        RadioButton8.Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)
        RadioButton9.Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)
        Select Case engineData.secondaryRevLimitType
            Case 0
                RadioButton5.Checked = True
            Case 1
                RadioButton6.Checked = True
            Case 2
                RadioButton7.Checked = True
            Case 3
                RadioButton8.Checked = True
            Case 4
                RadioButton9.Checked = True
        End Select
        If ignitionOnlyFlag Then
            RadioButton7.Enabled = False
            RadioButton8.Enabled = False
        Else
            RadioButton7.Enabled = True
            RadioButton8.Enabled = True
        End If
        ' Called after the secondary controls have been positioned and loaded, so hiding them
        ' keeps their values for when they are shown again.
        SetupSecondaryRevLimit()

        ' The boost panel uses the same layout, type mapping and ignition-only rule as the two
        ' panels above.
        RadioButton10.Location = New Point(20, 75)
        RadioButton11.Location = New Point(20, 95)
        RadioButton12.Location = New Point(20, 115)
        RadioButton13.Location = New Point(20, 135)
        RadioButton14.Location = New Point(20, 155)
        RadioButton10.Text = "None"
        RadioButton11.Text = "Cut Ignition"
        RadioButton12.Text = "Cut Fuel"
        RadioButton13.Text = "Cut Fuel and Ignition"
        RadioButton14.Text = "Soft"

        RadioButton10.Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)
        RadioButton11.Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)
        RadioButton12.Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)
        RadioButton13.Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)
        RadioButton14.Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)
        Select Case engineData.boostRevLimitType
            Case 0
                RadioButton10.Checked = True
            Case 1
                RadioButton11.Checked = True
            Case 2
                RadioButton12.Checked = True
            Case 3
                RadioButton13.Checked = True
            Case 4
                RadioButton14.Checked = True
        End Select
        If ignitionOnlyFlag Then
            RadioButton12.Enabled = False
            RadioButton13.Enabled = False
        Else
            RadioButton12.Enabled = True
            RadioButton13.Enabled = True
        End If
    End Sub
    ''' <summary>
    ''' Public and dependent only on engine data, so it can be called again whenever the digital
    ''' input assignments change.
    ''' </summary>
    Public Sub SetupSecondaryRevLimit()
        Dim h As Integer
        'show the digital input function must be set to enable the secondary input in order to configure the secondary rev limit
        Dim displayActive As Boolean = False
        ' Every digital input is scanned without stopping early; one input set to the secondary
        ' enable type is enough to show the panel.
        For h = 0 To UBound(engineData.digitalInputType)
            If engineData.digitalInputType(h) = DIGITAL_INPUT_TYPE_SECONDARY_REV_LIMIT_ENABLE Then
                displayActive = True
            End If
        Next

        SecondaryRevLimitLabel.Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)
        ' Shown: restore the RPM caption and all secondary controls. Hidden: the RPM label is
        ' reused as a two-line instruction, and every other secondary control, including the
        ' deadband label, is hidden.
        If displayActive Then

            SecondaryRevLimitLabel.Text = "RPM"
            SecondaryRevLimitRpmText.Visible = True
            RadioButton5.Visible = True
            RadioButton6.Visible = True
            RadioButton7.Visible = True
            RadioButton8.Visible = True
            RadioButton9.Visible = True
            SrevLimitDeadbandLabel.Visible = True
            SrevLimitDeadbandText.Visible = True
        Else
            SecondaryRevLimitLabel.Text = "Enable digital input to " & vbNewLine & "configure secondary rev limit"
            SecondaryRevLimitRpmText.Visible = False
            RadioButton5.Visible = False
            RadioButton6.Visible = False
            RadioButton7.Visible = False
            RadioButton8.Visible = False
            RadioButton9.Visible = False
            SrevLimitDeadbandLabel.Visible = False
            SrevLimitDeadbandText.Visible = False
        End If
    End Sub
#End Region
End Class
