Partial Public Class frmPwm
    Inherits System.Windows.Forms.Form

    '***********************************************************************
    'My Stuff

    'Debugging

#Region "quateTra required methods"

#Region "quateTra methods for this module"
    Private Function pickLabel(ByVal myType As Byte) As String

        Dim label As String = ""

        Select Case myType
            Case frmGlobal.PWM_TYPE_RPM
                label = "RPM"
            Case frmGlobal.PWM_TYPE_TPS
                ' Some labels keep a trailing space, and lookups against these strings must match
                ' it.
                label = "TPS "
            Case frmGlobal.PWM_TYPE_MAP
                label = "MAP"
            Case frmGlobal.PWM_TYPE_BAROMETER
                label = "Barometer"
            Case frmGlobal.PWM_TYPE_AIR_TEMP
                label = "Air Temp "
            Case frmGlobal.PWM_TYPE_WATER_TEMP
                label = "Coolant Temp"
            Case frmGlobal.PWM_TYPE_BATTERY_VOLT
                label = "Battery Volt"
            Case frmGlobal.PWM_TYPE_ANALOG_1
                label = "Analog #1"
            Case frmGlobal.PWM_TYPE_ANALOG_2
                label = "Analog #2"
            Case frmGlobal.PWM_TYPE_ANALOG_3
                label = "Analog #3"
            Case frmGlobal.PWM_TYPE_ANALOG_4
                label = "Analog #4"
            Case frmGlobal.PWM_TYPE_ANALOG_5
                label = "Analog #5"
            Case frmGlobal.PWM_TYPE_ANALOG_6
                label = "Analog #6"
            Case frmGlobal.PWM_TYPE_ANALOG_7
                label = "Analog #7"
            Case frmGlobal.PWM_TYPE_ANALOG_8
                label = "Analog #8"
            Case frmGlobal.PWM_TYPE_USER_1_TEMP
                label = "User Temp #1"
            Case frmGlobal.PWM_TYPE_USER_2_TEMP
                label = "User Temp #2"
            Case frmGlobal.PWM_TYPE_FREQ_1
                label = "Frequency #1"
            Case frmGlobal.PWM_TYPE_FREQ_2
                label = "Frequency #2"
            Case frmGlobal.PWM_TYPE_FREQ_3
                label = "Frequency #3"
            Case frmGlobal.PWM_TYPE_FREQ_4
                label = "Frequency #4"
            Case frmGlobal.PWM_TYPE_TRACTION_CONTROL_IGNITION
                label = "TC - Ignition"
            Case frmGlobal.PWM_TYPE_TIME
                label = "Time"
            Case frmGlobal.PWM_TYPE_IAC
                label = "IAC"
            ' Types not listed fall back to "unKnown" rather than failing.
            Case Else
                label = "unKnown"
        End Select
        Return label

    End Function 'End pickLabel	


    Private Function pickValuewithUnits(ByVal myType As Byte) As String
        Dim myValue As String = ""

        If frmGlobal.ecuOnline Then
            Select Case myType
                Case frmGlobal.PWM_TYPE_RPM
                    myValue = frmGlobal.realTimeData.rpm.cal.ToString("F0")
                Case frmGlobal.PWM_TYPE_TPS
                    myValue = frmGlobal.realTimeData.tps.cal.ToString("F1") + " " + _
                                frmGlobal.realTimeData.tps.unit
                Case frmGlobal.PWM_TYPE_MAP
                    myValue = frmGlobal.realTimeData.map.cal.ToString("F1") + " " + _
                                frmGlobal.realTimeData.map.unit
                Case frmGlobal.PWM_TYPE_BAROMETER
                    ' Barometer shares the MAP pressure unit.
                    myValue = frmGlobal.realTimeData.barometer.cal.ToString("F1") + " " + _
                                frmGlobal.realTimeData.map.unit
                Case frmGlobal.PWM_TYPE_AIR_TEMP
                    myValue = frmGlobal.realTimeData.air.cal.ToString("F1") + " " + _
                                frmGlobal.realTimeData.air.unit
                Case frmGlobal.PWM_TYPE_WATER_TEMP
                    myValue = frmGlobal.realTimeData.water.cal.ToString("F1") + " " + _
                                frmGlobal.realTimeData.water.unit
                Case frmGlobal.PWM_TYPE_BATTERY_VOLT
                    myValue = frmGlobal.realTimeData.battery.cal.ToString("F1") + " " + _
                                frmGlobal.realTimeData.battery.unit
                Case frmGlobal.PWM_TYPE_ANALOG_1
                    ' User analog types always show volts at 2 decimals, whatever their cal range.
                    myValue = frmGlobal.realTimeData.userAnalog(0).cal.ToString("F2") + " V"
                Case frmGlobal.PWM_TYPE_ANALOG_2
                    myValue = frmGlobal.realTimeData.userAnalog(1).cal.ToString("F2") + " V"
                Case frmGlobal.PWM_TYPE_ANALOG_3
                    myValue = frmGlobal.realTimeData.userAnalog(2).cal.ToString("F2") + " V"
                Case frmGlobal.PWM_TYPE_ANALOG_4
                    myValue = frmGlobal.realTimeData.userAnalog(3).cal.ToString("F2") + " V"
                Case frmGlobal.PWM_TYPE_ANALOG_5
                    myValue = frmGlobal.realTimeData.userAnalog(4).cal.ToString("F2") + " V"
                Case frmGlobal.PWM_TYPE_ANALOG_6
                    myValue = frmGlobal.realTimeData.userAnalog(5).cal.ToString("F2") + " V"
                Case frmGlobal.PWM_TYPE_ANALOG_7
                    myValue = frmGlobal.realTimeData.userAnalog(6).cal.ToString("F2") + " V"
                Case frmGlobal.PWM_TYPE_ANALOG_8
                    myValue = frmGlobal.realTimeData.userAnalog(7).cal.ToString("F2") + " V"
                Case frmGlobal.PWM_TYPE_USER_1_TEMP
                    myValue = frmGlobal.realTimeData.user1Temp.cal.ToString("F1") + " " + _
                                frmGlobal.realTimeData.water.unit
                Case frmGlobal.PWM_TYPE_USER_2_TEMP
                    myValue = frmGlobal.realTimeData.user2Temp.cal.ToString("F1") + " " + _
                                frmGlobal.realTimeData.water.unit
                Case frmGlobal.PWM_TYPE_FREQ_1
                    myValue = frmGlobal.realTimeData.digitalInputFrequency(0).cal.ToString("F1") + " Hz"
                Case frmGlobal.PWM_TYPE_FREQ_2
                    myValue = frmGlobal.realTimeData.digitalInputFrequency(1).cal.ToString("F1") + " Hz"
                Case frmGlobal.PWM_TYPE_FREQ_3
                    myValue = frmGlobal.realTimeData.digitalInputFrequency(2).cal.ToString("F1") + " Hz"
                Case frmGlobal.PWM_TYPE_FREQ_4
                    myValue = frmGlobal.realTimeData.digitalInputFrequency(3).cal.ToString("F1") + " Hz"
                Case frmGlobal.PWM_TYPE_TRACTION_CONTROL_IGNITION
                    Dim myFloat As Single
                    ' tcIgnitionComp is held in tenths. A value of 25 shows as 2.5.
                    myFloat = frmGlobal.compFactors.tcIgnitionComp / 10.0F
                    myValue = myFloat.ToString("F1") + frmGlobal.realTimeData.ignition.unit
                Case frmGlobal.PWM_TYPE_TIME
                    ' Time is read per output through myIndex, not from a shared value.
                    myValue = frmGlobal.realTimeData.pwmTime(myIndex).ToString("F2") + " sec"
                Case frmGlobal.PWM_TYPE_IAC
                    ' Star and stepper valves report whole steps. Other IAC types store position
                    ' at 2 counts per percent, so 150 shows as 75.0 %.
                    If frmGlobal.engineData.iacType = frmGlobal.IAC_TYPE_STAR Or _
                        frmGlobal.engineData.iacType = frmGlobal.IAC_TYPE_STEPPER Then
                        myValue = frmGlobal.realTimeData.iacPosition.ToString("F0") + " steps"
                    Else
                        Dim myDouble As Double
                        myDouble = frmGlobal.realTimeData.iacPosition / 2.0
                        myValue = myDouble.ToString("F1") + " %"
                    End If
                Case Else
                    ' The unknown-type text matches pickLabel's fallback.
                    myValue = "unKnown"
            End Select
        Else
            ' When the ECU is offline, every type shows "-" instead of a stale value.
            myValue = "-"                           'Not online
        End If

        Return myValue
    End Function 'End pickValuewithUnits
#End Region

#Region "quateTra methods for events"
    Private Sub ctrlEnableCheckChanged(ByVal sender As Object, ByVal e As System.EventArgs)


        Dim localFlag As Byte

        ' setupFlag suppresses the handler while controls are being filled in, so setting Checked
        ' in code never writes to the ECU.
        If setupFlag = False Then

            'Find if button is checked or not
            If ctrlEnable.Checked = True Then
                localFlag = 1
            Else
                localFlag = 0
            End If

            'See if something changed
            If localFlag <> frmGlobal.engineData.pwm(myIndex).closedLoopFlag Then
                'Value changed.
                frmGlobal.engineData.pwm(myIndex).closedLoopFlag = localFlag
                ' The new flag is stored before the refresh and write calls below, so any of them
                ' that read closedLoopFlag see the new value.
                Call UpdateText()
                Call updateValues()
                'Write to the ECU.
                'identify ECU parameter to be written.
                Call frmEthernet.WritePwm(myIndex)
                Call updateNames()
                Call setupEnables()
            End If
        End If
    End Sub 'End ctrlEnableCheckChanged
#End Region

#End Region

    Public Function ClosedLoopPwmToEcuUnitsByte(ByVal pwm As Single, Optional ByVal overRideFlag As Boolean = False) As Byte

        'Return value based on full 255 range
        Dim myByte As Byte
        Dim analogChan As Byte
        Dim range, analog As Single
        Dim lFlag As Byte = frmGlobal.engineData.pwm(myIndex).closedLoopFlag        'Get closed loop flag
        Dim lType As Byte = frmGlobal.engineData.pwm(myIndex).closedLoopType        'Get closed loop type

        ' overRideFlag forces percent scaling (0..100 to 0..200) whatever closed-loop flag is
        ' stored for this output.
        If overRideFlag Then
            lFlag = 0
        End If
        'Error check loop type

        'If lFlag = 0 we just format based on frequencey

        'Otherwise we format based on loop type
        If lFlag = 0 Then
            'Here we use frequency
            If pwm > 100.0 Then
                pwm = 100.0
            End If
            If pwm < 0.0 Then
                pwm = 0.0
            End If
            ' The Single-to-Byte assignment rounds to the nearest whole count, with halves going
            ' to the even count. 37.3% gives 74.6, which is stored as 75.
            myByte = pwm * 2.0F
        Else
            Select Case lType
                Case frmGlobal.PWM_CLOSED_LOOP_TYPE_ANALOG_1 To frmGlobal.PWM_CLOSED_LOOP_TYPE_ANALOG_7
                    'Here we use Volts
                    If pwm > 5.0 Then
                        pwm = 5.0
                    End If
                    If pwm < 0.0 Then
                        pwm = 0.0
                    End If
                    ' 0..5 V at 50 counts per volt fills 0..250. For example, 2.5 V becomes 125.
                    myByte = pwm * 50.0F
                Case frmGlobal.PWM_CLOSED_LOOP_TYPE_ANALOG_8
                    If pwm > 22.0 Then
                        pwm = 22.0
                    End If
                    If pwm < 0.0 Then
                        pwm = 0.0
                    End If
                    ' 0..22 V at 10 counts per volt fills 0..220.
                    myByte = pwm * 10.0F
                Case frmGlobal.PWM_CLOSED_LOOP_TYPE_WATER To frmGlobal.PWM_CLOSED_LOOP_TYPE_AIR
                    ' When systemTempType is 1, the caller's value is in Celsius and the byte is
                    ' stored in Fahrenheit at 2 degrees per count. 100 C becomes 212 F, which is
                    ' stored as byte 106.
                    If frmGlobal.engineData.systemTempType = 1 Then
                        'if system temp type is 1, convert from celsius to fahrenheit
                        pwm = (pwm * 9.0F / 5.0F) + 32.0F
                    End If
                    If pwm > 500.0 Then
                        pwm = 500.0
                    End If
                    If pwm < 0.0 Then
                        pwm = 0.0
                    End If
                    myByte = pwm / 2.0F
                Case frmGlobal.PWM_CLOSED_LOOP_TYPE_MAP
                    ' The caller always passes kPa. With systemPressureType 1 it is scaled to psi,
                    ' then clamped to 0..100 and stored at 2 counts per unit.
                    If frmGlobal.engineData.systemPressureType = 1 Then
                        pwm = frmGlobal.kpa2psi(pwm) 'Incoming data is always in KPA
                    End If
                    If pwm > 100.0 Then
                        pwm = 100.0
                    End If
                    If pwm < 0.0 Then
                        pwm = 0.0
                    End If
                    myByte = pwm * 2.0F
                Case frmGlobal.PWM_CLOSED_LOOP_TYPE_TPS
                    If pwm > 100.0 Then
                        pwm = 100.0
                    End If
                    If pwm < 0.0 Then
                        pwm = 0.0
                    End If
                    myByte = pwm * 2.0F
                    'Here We deal with user analogs
                Case frmGlobal.PWM_CLOSED_LOOP_TYPE_USER_1 To frmGlobal.PWM_CLOSED_LOOP_TYPE_USER_8
                    'First get the analog channel number. It is in the Closed loop type minus the cloosed loop type user analog
                    'first channel enumeration
                    analogChan = lType - frmGlobal.PWM_CLOSED_LOOP_TYPE_USER_1
                    'now we have the analog channel. We first find the max analog range
                    range = frmGlobal.userAnalogRange(frmGlobal.engineData.analogChannelCalRange(analogChan))
                    'Now we change this to byte resolution.
                    analog = 128.0F + pwm / range * 128.0F 'Analog range is -range to +range
                    'We now seem to have a byte and we limit this
                    If analog > 255.0 Then           'This can't happen but it is possible the buffer
                        ' The clamps must stay ahead of the Byte assignment, because converting a
                        ' Single outside 0 to 255 to a Byte throws an OverflowException. A target
                        ' of exactly +range gives 128 + 128 = 256, which lands here.
                        analog = 255.0               'could be either less than 0 or greater than 255.0
                    End If
                    If analog < 0.0 Then
                        analog = 0.0
                    End If
                    'Our final byte is either analog * 128.0 / range + 128 for a -range to +range analog
                    myByte = analog     'This converts a singel to a byte. It rounds numbers to the 1's digit
                    'It limits volts to 2.45 to 2.55 for plus and minus 2.5 volt sensors
                    If frmGlobal.engineData.analogChannelCalRange(analogChan) < 11 Then
                        If myByte < 128 Then
                            myByte = 128
                        End If
                    End If
                Case Else
                    ' An unknown loop type writes 0 and shows a message box, so a bad
                    ' closedLoopType still returns a byte rather than failing.
                    myByte = 0.0
                    MsgBox("ClosedLoopPWM error")
            End Select
        End If

        Return myByte
    End Function

    Public Function EcuUnitsToClosedLoopPwmByte(ByVal pwm As Byte, Optional ByVal overRideFlag As Boolean = False) As Single

        'Return value in proper units
        Dim myFloat As Single
        Dim analogChan As Byte
        Dim range, analog As Single
        Dim lFlag As Byte = frmGlobal.engineData.pwm(myIndex).closedLoopFlag        'Get closed loop flag
        Dim lType As Byte = frmGlobal.engineData.pwm(myIndex).closedLoopType        'Get closed loop type

        ' overRideFlag must match the value passed to the forward conversion, or the byte is read
        ' with the wrong scale.
        If overRideFlag Then
            lFlag = 0
        End If

        If lFlag = 0 Then
            myFloat = pwm / 2.0
        Else
            Select Case lType
                Case frmGlobal.PWM_CLOSED_LOOP_TYPE_ANALOG_1 To frmGlobal.PWM_CLOSED_LOOP_TYPE_ANALOG_7
                    myFloat = pwm / 50.0
                Case frmGlobal.PWM_CLOSED_LOOP_TYPE_ANALOG_8
                    myFloat = pwm / 10.0
                Case frmGlobal.PWM_CLOSED_LOOP_TYPE_WATER To frmGlobal.PWM_CLOSED_LOOP_TYPE_AIR
                    myFloat = pwm * 2
                    ' This undoes the forward conversion, so with systemTempType 1 the result
                    ' comes back in Celsius. Byte 106 gives 212 F, which is 100 C.
                    If frmGlobal.engineData.systemTempType = 1 Then
                        'if system temp type is 1, convert from fahrenheit to celsius
                        myFloat = ((myFloat - 32.0F) * 5.0F) / 9.0F
                    End If
                Case frmGlobal.PWM_CLOSED_LOOP_TYPE_MAP
                    myFloat = pwm / 2.0
                    ' The byte holds psi when systemPressureType is 1, so it is converted back to
                    ' kPa to match what the forward conversion accepts.
                    If frmGlobal.engineData.systemPressureType = 1 Then
                        myFloat = frmGlobal.psi2kpa(myFloat)
                    End If
                Case frmGlobal.PWM_CLOSED_LOOP_TYPE_TPS
                    myFloat = pwm / 2.0
                Case frmGlobal.PWM_CLOSED_LOOP_TYPE_USER_1 To frmGlobal.PWM_CLOSED_LOOP_TYPE_USER_8
                    analogChan = lType - frmGlobal.PWM_CLOSED_LOOP_TYPE_USER_1
                    'now we have the analog channel. We first find the max analog range
                    range = frmGlobal.userAnalogRange(frmGlobal.engineData.analogChannelCalRange(analogChan))
                    'Analog = (Byte - 128) * range / 128
                    'This gives us a plus and minus analog range
                    analog = ((pwm - 128) * range) / 128.0F
                    myFloat = analog
                Case Else
                    ' An unknown loop type returns 0, the default Single, after the message.
                    MsgBox("ClosedLoopPWM error")
            End Select
        End If

        Return myFloat
    End Function

    ''' <summary>
    ''' This one takes a signed Short, not a byte, and has no override. The scaling for the
    ''' non-dead-band temperature case and the other types is left to the frmGlobal converters.
    ''' </summary>
    Public Function EcuUnitsToClosedLoopPwm(ByVal pwm As Short, Optional ByVal deadBandFlag As Boolean = False) As Single

        Dim myFloat As Single
        Dim analogChan As Byte
        Dim myLoopFlag As Byte = frmGlobal.engineData.pwm(myIndex).closedLoopFlag           'Get closed loop flag
        Dim myType As Byte = frmGlobal.engineData.pwm(myIndex).closedLoopType               'Get closed loop type

        'If loop flag is zero, we are using the ECU type
        If myLoopFlag = 0 Then
            'We are doing frequency mode
            myFloat = pwm / 2.0
        Else
            'Otherwise we need to look at the actual closed lopp type
            'Otherwise we use the closed loop type
            Select Case myType
                Case frmGlobal.PWM_CLOSED_LOOP_TYPE_ANALOG_1 To frmGlobal.PWM_CLOSED_LOOP_TYPE_ANALOG_7
                    'Here We deal with volts
                    myFloat = frmGlobal.EcuUnitsToVolts(pwm)
                Case frmGlobal.PWM_CLOSED_LOOP_TYPE_ANALOG_8
                    'Here we deal with 0 to 22 volt input
                    myFloat = frmGlobal.EcuUnitsToVolts(pwm) 'This a limited range device
                Case frmGlobal.PWM_CLOSED_LOOP_TYPE_WATER To frmGlobal.PWM_CLOSED_LOOP_TYPE_AIR
                    'Here we deal with temperature
                    If deadBandFlag Then
                        'aIR TEMPERATURE HAS RANGE 0 TO 125 WHICH WON'T FIT IN A BYTE
                        'SO WE HAVE TO DEAD BAND THE DATA
                        myFloat = pwm / 5.0
                        If frmGlobal.engineData.systemTempType = 1 Then
                            myFloat = myFloat * 5.0F / 9.0F
                        End If
                    Else
                        myFloat = frmGlobal.EcuUnitsToTemperature(pwm)
                    End If
                Case frmGlobal.PWM_CLOSED_LOOP_TYPE_MAP
                    'Here we deal with pressure
                    myFloat = frmGlobal.EcuUnitsToPressure(pwm)
                Case frmGlobal.PWM_CLOSED_LOOP_TYPE_TPS
                    'Here we deal with TPS
                    myFloat = frmGlobal.EcuUnitsToPercent(pwm)
                Case frmGlobal.PWM_CLOSED_LOOP_TYPE_USER_1 To frmGlobal.PWM_CLOSED_LOOP_TYPE_USER_8
                    'Here we deal with user analogs
                    'First get the analog channel number. It is in the Closed loop type minus the cloosed loop type user analog
                    'first channel enumeration
                    analogChan = myType - frmGlobal.PWM_CLOSED_LOOP_TYPE_USER_1
                    'Note that we can skip the plus and minus flags because that type information is incorparated in the analog channel
                    'cal range byte. The digital conversion includes the high bit from that information
                    'All we have to do here is plug the analog channel cal range in to convert to appropriate units
                    myFloat = frmGlobal.EcuUnitsToUserAnalog(pwm, frmGlobal.engineData.analogChannelCalRange(analogChan))
                Case Else
                    MsgBox("ClosedLoopPWM error")
            End Select
        End If
        Return myFloat
    End Function

End Class
