Partial Public Class frmPwm
	Inherits System.Windows.Forms.Form

	' Open Loop:   percent*2 = byte ( range 0 to 200 )
	' Closed Loop: bytes as required for hole as signed 16 bit number

    ' ctrl objects

	Public Function ClosedLoopPwmToEcuUnits(ByVal pwm As Single, Optional ByVal deadBandFlag As Boolean = False) As Int16
		Dim n As Byte
        Dim closedLoopType As Byte
		Dim closedLoopFlag As Byte
		Dim i16 As Int16

		closedLoopFlag = frmGlobal.engineData.pwm(myIndex).closedLoopFlag
		closedLoopType = frmGlobal.engineData.pwm(myIndex).closedLoopType

		If closedLoopFlag = 0 Then
			' Open-Loop
			If pwm > 100.0 Then pwm = 100.0
			If pwm < 0.0 Then pwm = 0.0
			' Clamped to 0 to 100 percent, then doubled into the 0 to 200 byte range, so 37.5
			' becomes 75. Assigning a Single to Int16 rounds to nearest, with ties going to even.
			i16 = pwm * 2
		Else
            Select Case closedLoopType
                Case frmGlobal.PWM_CLOSED_LOOP_TYPE_ANALOG_1 To frmGlobal.PWM_CLOSED_LOOP_TYPE_ANALOG_7
                    i16 = frmGlobal.VoltsToEcuUnits(pwm, 5.0) ' units in volts * 100

                Case frmGlobal.PWM_CLOSED_LOOP_TYPE_ANALOG_8
                    i16 = frmGlobal.VoltsToEcuUnits(pwm, 22.0) ' units in volts * 100

                Case frmGlobal.PWM_CLOSED_LOOP_TYPE_WATER To frmGlobal.PWM_CLOSED_LOOP_TYPE_AIR
                    If deadBandFlag = True Then
                        ' Dead band is a temperature difference scaled by 5 with no conversion
                        ' offset. For example, 2.0 gives 10, and with systemTempType 1 it becomes
                        ' 18 after the 9/5 step.
                        i16 = pwm * 5
                        If frmGlobal.engineData.systemTempType = 1 Then
                            i16 = i16 * 9 / 5
                        End If
                    Else
                        i16 = frmGlobal.TemperatureToEcuUnits(pwm)
                    End If

                Case frmGlobal.PWM_CLOSED_LOOP_TYPE_MAP
                    i16 = frmGlobal.PressureToEcuUnits(pwm)

                Case frmGlobal.PWM_CLOSED_LOOP_TYPE_TPS
                    i16 = frmGlobal.PercentToEcuUnits(pwm)

                Case frmGlobal.PWM_CLOSED_LOOP_TYPE_USER_1 To frmGlobal.PWM_CLOSED_LOOP_TYPE_USER_8
                    ' Within this case the difference is 0 to 7, the zero-based index into
                    ' analogChannelCalRange.
                    n = closedLoopType - frmGlobal.PWM_CLOSED_LOOP_TYPE_USER_1 ' 0 based
                    i16 = frmGlobal.UserAnalogToEcuUnits(pwm, frmGlobal.engineData.analogChannelCalRange(n))

                Case Else
                    i16 = 0
                    ' Unknown types show a message and return 0, which the caller may still store
                    ' and write.
                    MsgBox("ClosedLoopPWM error")
            End Select
		End If

		ClosedLoopPwmToEcuUnits = i16
	End Function

	' Convert pwm control byte to string for display. Note that for openloop pwm, the 
	' data may be duty-cycle or percent ( depending on the setting ) and the values 
	' are bytes. For close-loop the values are in i16 ecu units.

    Private Function decodeCtrlData(ByVal pwm As Byte, Optional ByVal overRideFlag As Boolean = False) As String
        Dim data As String
        Dim closedLoopType As Byte
        Dim closedLoopFlag As Byte
        Dim temp As Single

        ' pwm is a byte but may represents open loop percents with a range 0 to 200 (0 to 100%)
        closedLoopFlag = frmGlobal.engineData.pwm(myIndex).closedLoopFlag
        ' overRideFlag forces open-loop formatting whatever the stored flag says.
        If overRideFlag = True Then closedLoopFlag = 0

        closedLoopType = frmGlobal.engineData.pwm(myIndex).closedLoopType

        ' Map to engineering units
        data = ""
        temp = EcuUnitsToClosedLoopPwmByte(pwm, overRideFlag)

        If closedLoopFlag = 0 Then
            'Open loop
            data = temp.ToString("F1")
        Else
            Select Case closedLoopType
                Case frmGlobal.PWM_CLOSED_LOOP_TYPE_ANALOG_1 To frmGlobal.PWM_CLOSED_LOOP_TYPE_ANALOG_7
                    data = temp.ToString("F2") ' volts in 5 volt range with 0.01 volt per bit
                Case frmGlobal.PWM_CLOSED_LOOP_TYPE_ANALOG_8
                    data = temp.ToString("F1") ' volts in 10 volt range with 0.05 volt per bit

                Case frmGlobal.PWM_CLOSED_LOOP_TYPE_AIR
                    If frmGlobal.engineData.systemTempType = 1 Then
                        data = temp.ToString("F1") ' degrees F
                    Else
                        data = temp.ToString("F0") ' degrees C
                    End If
                Case frmGlobal.PWM_CLOSED_LOOP_TYPE_WATER
                    data = temp.ToString("F1") ' degrees F

                Case frmGlobal.PWM_CLOSED_LOOP_TYPE_MAP
                    data = temp.ToString("F1") ' inches HG, kpa, or psi

                Case frmGlobal.PWM_CLOSED_LOOP_TYPE_TPS
                    data = temp.ToString("F1")

                Case frmGlobal.PWM_CLOSED_LOOP_TYPE_USER_1 To frmGlobal.PWM_CLOSED_LOOP_TYPE_USER_8
                    data = temp.ToString("F1")

                Case Else
                    data = "unKnown"
            End Select
        End If

        Return data
    End Function

	Private Function decodeEcuData(ByVal data As Int16, ByVal dataType As Byte) As String
		Dim strData As String
		Dim f32 As Single
		Dim r64 As Double

		strData = ""
		Select Case dataType
			Case frmGlobal.PWM_TYPE_RPM
				strData = data.ToString("F0")

			Case frmGlobal.PWM_TYPE_BATTERY_VOLT
				' Battery volts are in hundredths, so 1234 shows as 12.34.
				r64 = data / 100
				strData = r64.ToString("F2")

			Case frmGlobal.PWM_TYPE_TPS
				f32 = frmGlobal.EcuUnitsToPercent(data)
				strData = f32.ToString("F1")

			Case frmGlobal.PWM_TYPE_MAP
				f32 = frmGlobal.EcuUnitsToPressure(data)
				strData = f32.ToString("F1")

			Case frmGlobal.PWM_TYPE_BAROMETER
				f32 = frmGlobal.EcuUnitsToPressure(data)
				strData = f32.ToString("F1")

			Case frmGlobal.PWM_TYPE_AIR_TEMP, frmGlobal.PWM_TYPE_WATER_TEMP, _
			  frmGlobal.PWM_TYPE_USER_1_TEMP, frmGlobal.PWM_TYPE_USER_2_TEMP
				f32 = frmGlobal.EcuUnitsToTemperature(data)
				strData = f32.ToString("F1")

			Case frmGlobal.PWM_TYPE_ANALOG_1 To frmGlobal.PWM_TYPE_ANALOG_7
				f32 = frmGlobal.EcuUnitsToVolts(data)
				strData = f32.ToString("F2")
			Case frmGlobal.PWM_TYPE_ANALOG_8
				f32 = frmGlobal.EcuUnitsToVolts(data)
				strData = f32.ToString("F2")

			Case frmGlobal.PWM_TYPE_TRACTION_CONTROL_IGNITION
				' Traction control ignition is in tenths, so 125 shows as 12.5.
				r64 = data / 10
				strData = r64.ToString("F1")

			Case frmGlobal.PWM_TYPE_FREQ_1 To frmGlobal.PWM_TYPE_FREQ_4
				f32 = frmGlobal.EcuUnitsToFrequency(data)
				strData = f32.ToString("F1")

			Case frmGlobal.PWM_TYPE_TIME
				f32 = frmGlobal.EcuUnitsToTime(data)
				strData = f32.ToString("F2")

			Case frmGlobal.PWM_TYPE_IAC
				strData = frmGlobal.EcuUnitsToIacPosition(data)

			Case Else
				' Types without a conversion show "TBD".
				strData = "TBD"
		End Select

		Return (strData)
	End Function


	Private Sub ctrlTypeSelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
		' While setupFlag is set, a selection change stores nothing and sends nothing to the unit.
		If setupFlag = True Then Exit Sub
		' SelectedIndex is stored directly as closedLoopType, so the combo item order must match
		' the closed-loop type numbering. An unchanged value returns early so nothing is resent to
		' the unit.
		If frmGlobal.engineData.pwm(myIndex).closedLoopType = ctrlType.SelectedIndex Then Exit Sub

		frmGlobal.engineData.pwm(myIndex).closedLoopType = ctrlType.SelectedIndex
		' The type decides the units and formats of the fields, so they are refreshed before the
		' write.
		UpdateText()

		frmEthernet.WritePwm(myIndex)
	End Sub

	Private Sub ctrlTextLostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs)
		Dim fIndex As Int32
		Dim f32 As Single

		Dim data16 As Int16


		' While setupFlag is set, focus changes store nothing and send nothing to the unit.
		If setupFlag = True Then Exit Sub

		' Tag is the index into ctrlText: 0 maximum, 1 minimum, 2 Gain-P, 3 Gain-I, 4 Gain-D, 5
		' dead band. It must match the indices used in setupCtrlLimtis.
		fIndex = CType(sender, MyTextBox).Tag
		f32 = Convert.ToSingle(ctrlText(fIndex).SingleValue)
		' Gains are stored as this rounded whole number. Their 0 to 100 limits keep the value well
		' inside Int16.
		data16 = f32

		Select Case fIndex
			Case 1 ' minimum 
				data16 = frmGlobal.PwmToEcuUnits(f32)
				' Writes go to the unit only when the stored value changes, and each edit sends
				' the whole pwm entry for myIndex.
				If data16 <> frmGlobal.engineData.pwm(myIndex).minPwm Then
					frmGlobal.engineData.pwm(myIndex).minPwm = data16
					frmEthernet.WritePwm(myIndex)
				End If

			Case 0 ' maximum 
				data16 = frmGlobal.PwmToEcuUnits(f32)
				If data16 <> frmGlobal.engineData.pwm(myIndex).maxPwm Then
					frmGlobal.engineData.pwm(myIndex).maxPwm = data16
					frmEthernet.WritePwm(myIndex)
				End If

			Case 2 ' Gain-P
				If data16 <> frmGlobal.engineData.pwm(myIndex).gainP Then
					frmGlobal.engineData.pwm(myIndex).gainP = data16
					frmEthernet.WritePwm(myIndex)
				End If

			Case 4 ' Gain-D
				If data16 <> frmGlobal.engineData.pwm(myIndex).gainD Then
					frmGlobal.engineData.pwm(myIndex).gainD = data16
					frmEthernet.WritePwm(myIndex)
				End If

			Case 3 ' Gain-I
				If data16 <> frmGlobal.engineData.pwm(myIndex).gainI Then
					frmGlobal.engineData.pwm(myIndex).gainI = data16
					frmEthernet.WritePwm(myIndex)
				End If

			Case 5 ' Dead Band
				' Dead band goes through the closed-loop conversion with deadBandFlag, so
				' temperature types use the scale-only path rather than TemperatureToEcuUnits.
				data16 = ClosedLoopPwmToEcuUnits(f32, deadBandFlag:=True)
				If data16 <> frmGlobal.engineData.pwm(myIndex).deadBand Then
					frmGlobal.engineData.pwm(myIndex).deadBand = data16
					frmEthernet.WritePwm(myIndex)
				End If

			Case Else
				Debug.Print("Not Defined")
		End Select

		' Every edit, changed or not, redisplays the fields in their formats.
		UpdateText()
	End Sub

	' Set ctrl min and max values depending on the closed loop type which may change depending
	' on user preference.
	Private Sub setupCtrlLimtis()
		' Set control limits.
		With ctrlText(1) ' minimum pwm
			.myMaxValue = 100.0
			.myMinValue = 0.0
			.myFormat = "F1"
		End With

		With ctrlText(0) ' maximum pwm
			.myMaxValue = 100.0
			.myMinValue = 0.0
			.myFormat = "F1"
		End With

		With ctrlText(2) ' Gain-P
			.myMaxValue = 100.0
			.myMinValue = 0.0
			.myFormat = "F0"
		End With

		With ctrlText(4) ' Gain-D
			.myMaxValue = 100.0
			.myMinValue = 0.0
			.myFormat = "F0"
		End With

		With ctrlText(3) ' Gain-I
			.myMaxValue = 100.0
			.myMinValue = 0.0
			.myFormat = "F0"
		End With

		With ctrlText(5) ' Dead Band
			.myMaxValue = 30000.0
			.myMinValue = -30000.0
			' The dead band format follows closedLoopType, so this must run again after the type
			' changes.
			.myFormat = pickClosedLoopFormat()
		End With
	End Sub

	Public Function pickClosedLoopUnits() As String
		Dim data As String
		Dim closedLoopType As Byte

		' Map to engineering units
		closedLoopType = frmGlobal.engineData.pwm(myIndex).closedLoopType

		Select Case closedLoopType
            Case frmGlobal.PWM_CLOSED_LOOP_TYPE_ANALOG_1 To frmGlobal.PWM_CLOSED_LOOP_TYPE_ANALOG_7
				data = " V" ' volts in 5 volt range with 0.01 volt per bit
			Case frmGlobal.PWM_CLOSED_LOOP_TYPE_ANALOG_8
				data = " V" ' volts in 10 volt range with 0.05 volt per bit

			Case frmGlobal.PWM_CLOSED_LOOP_TYPE_AIR
				data = frmGlobal.realTimeData.air.unit ' degrees F or C
			Case frmGlobal.PWM_CLOSED_LOOP_TYPE_WATER
				data = frmGlobal.realTimeData.water.unit ' degrees F or C

			Case frmGlobal.PWM_CLOSED_LOOP_TYPE_MAP
				data = frmGlobal.realTimeData.map.unit ' inches HG, kpa, or psi

			Case frmGlobal.PWM_CLOSED_LOOP_TYPE_TPS
				data = frmGlobal.realTimeData.tps.unit

            Case frmGlobal.PWM_CLOSED_LOOP_TYPE_USER_1 To frmGlobal.PWM_CLOSED_LOOP_TYPE_USER_8
				' User channels carry no unit text.
				data = ""

			Case Else
				data = "" ' open loop (No Units)
		End Select

		Return (data)
	End Function

	Public Function pickClosedLoopFormat() As String
		Dim data As String
		Dim closedLoopType As Byte


		closedLoopType = frmGlobal.engineData.pwm(myIndex).closedLoopType

		Select Case closedLoopType
            Case frmGlobal.PWM_CLOSED_LOOP_TYPE_ANALOG_1 To frmGlobal.PWM_CLOSED_LOOP_TYPE_ANALOG_7
				data = "F2" ' volts 5 volt range with 0.01 volt per bit
			Case frmGlobal.PWM_CLOSED_LOOP_TYPE_ANALOG_8
				data = "F2" ' volts 10 volt range with 0.05 volt per bit

			' This range depends on WATER and AIR being numbered as the ends of a contiguous block
			' of temperature types.
			Case frmGlobal.PWM_CLOSED_LOOP_TYPE_WATER To frmGlobal.PWM_CLOSED_LOOP_TYPE_AIR
				If frmGlobal.engineData.systemTempType = 1 Then
					data = "F1" ' degrees F
				Else
					data = "F0" ' degrees C
				End If

			Case frmGlobal.PWM_CLOSED_LOOP_TYPE_MAP
				' The MAP format follows the real-time MAP setting, since pressure units vary.
				data = frmGlobal.realTimeData.map.format ' inches HG, kpa, or psi

			Case frmGlobal.PWM_CLOSED_LOOP_TYPE_TPS
				data = "F1"

            Case frmGlobal.PWM_CLOSED_LOOP_TYPE_USER_1 To frmGlobal.PWM_CLOSED_LOOP_TYPE_USER_8
				data = "F2"

			Case Else
				data = "" ' open loop (No Units)
		End Select

		Return (data)
	End Function

	' OwnerDraw is used to allow colors, etc when drawing. One could consider using it 
	' for all the forms.
	Private Sub pwmTab_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles pwmTabControl.DrawItem
		Dim tc As TabControl
		Dim drawFont As Font
		Dim sf As New StringFormat
		Dim title As String
		Dim rec As Rectangle

		' Tab headers are not drawn while setupFlag is set.
		If setupFlag = True Then
			sf.Dispose()
			Exit Sub
		End If

		tc = CType(sender, TabControl)

		sf.Alignment = StringAlignment.Center
		sf.LineAlignment = StringAlignment.Center

		title = tc.TabPages(e.Index).Text
		rec = New Rectangle(e.Bounds.Left, e.Bounds.Top, e.Bounds.Width, e.Bounds.Height)
        ' Only the selected tab header is drawn bold, and every header is centered in its bounds.
        If e.State = DrawItemState.Selected Then
            drawFont = New Font(tc.Font, FontStyle.Bold)
            e.Graphics.DrawString(title, drawFont, Brushes.Black, rec, sf)
        Else
            drawFont = New Font(tc.Font, FontStyle.Regular)
            e.Graphics.DrawString(title, drawFont, Brushes.Black, rec, sf)
        End If
        drawFont.Dispose()
        sf.Dispose()
    End Sub
End Class
