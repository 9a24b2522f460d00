Option Strict Off
Option Explicit On

Imports System

Partial Module frmGlobal
	
	''' <summary>
	''' Allocates one feature record per index up to MY_FEATURES_INDEX_LAST, enables every option
	''' and channel on all of them, then turns off channels for the SP and SP_COIL_ONLY records; run
	''' it before anything reads myFeatures.
	''' </summary>
	Sub setupMonitorFeatures()
		Dim i As Integer
		Dim j As Integer
		' ReDim without Preserve discards existing records, so calling this again resets every
		' flag to the defaults below.
		ReDim myFeatures(MY_FEATURES_INDEX_LAST)
		For j = 0 To UBound(myFeatures)
			' An upper bound of 8 - 1 gives eight entries indexed 0 to 7; the other arrays follow
			' the same pattern.
			ReDim myFeatures(j).injectors(8 - 1)
			ReDim myFeatures(j).coils(8 - 1)
			ReDim myFeatures(j).analog(8 - 1)
			ReDim myFeatures(j).digitalIn(7 - 1)
			ReDim myFeatures(j).digitalOut(10 - 1)
		Next 
		
		For j = 0 To UBound(myFeatures)
			With myFeatures(j)
				.cam = True
				.iac = True
				.canBus = True
				.pwmOutputs = True
				.showInjectors = True
				For i = 0 To UBound(.injectors)
					.injectors(i) = True
				Next 
				For i = 0 To UBound(.coils)
					.coils(i) = True
				Next 
				For i = 0 To UBound(.analog)
					.analog(i) = True
				Next 
				For i = 0 To UBound(.digitalIn)
					.digitalIn(i) = True
				Next 
				For i = 0 To UBound(.digitalOut)
					.digitalOut(i) = True
				Next 
			End With
		Next 
		
		' The SP record keeps only injectors and coils 0 and 1; entries 2 to 7 are switched off.
		With myFeatures(MY_FEATURES_INDEX_SP)
			For i = 2 To UBound(.injectors)
				.injectors(i) = False
			Next 
			For i = 2 To UBound(.coils)
				.coils(i) = False
			Next 
		End With
		' The SP_COIL_ONLY record has no injectors and keeps coils 0 to 3, and it also hides the
		' injector display below.
		With myFeatures(MY_FEATURES_INDEX_SP_COIL_ONLY)
			For i = 0 To UBound(.injectors)
				.injectors(i) = False
			Next 
			For i = 4 To UBound(.coils)
				.coils(i) = False
			Next 
		End With
		myFeatures(MY_FEATURES_INDEX_SP_COIL_ONLY).showInjectors = False
	End Sub
	'PELRILIN LOCAL CHANNEL
	
    Function lcToEcuUnits(ByVal channelType As Byte, ByVal channelValue As Single) As Short
        ' Converts a local channel value into ECU units according to its channel type; analog
        ' channels 1 to 7 pass 5 to the volts conversion while analog 8 passes 22, and digital
        ' inputs always yield 0.
        Select Case channelType
            Case LC_CHANNEL_ANALOG_1 To LC_CHANNEL_ANALOG_7
                lcToEcuUnits = VoltsToEcuUnits(channelValue, 5)
            Case LC_CHANNEL_ANALOG_8
                lcToEcuUnits = VoltsToEcuUnits(channelValue, 22)
            Case LC_CHANNEL_DIGITAL_INPUT_1 To LC_CHANNEL_DIGITAL_INPUT_7
                lcToEcuUnits = 0
            Case LC_CHANNEL_TPS
                lcToEcuUnits = PercentToEcuUnits(channelValue)
            Case LC_CHANNEL_MAP
                lcToEcuUnits = PressureToEcuUnits(channelValue)
            Case LC_CHANNEL_MAF
                lcToEcuUnits = GramsPerRevToEcuUnits(channelValue)
            Case LC_CHANNEL_RPM
                ' CShort rounds to the nearest integer and throws an OverflowException outside
                ' -32768 to 32767.
                lcToEcuUnits = CShort(channelValue)
            Case Else
                lcToEcuUnits = CShort(0)
        End Select
    End Function

    ''' <summary>
    ''' Reverses lcToEcuUnits and also returns the display format and unit through the ByRef
    ''' arguments; the RPM case leaves myFormat unassigned, so the caller's value stays.
    ''' </summary>
    Function ecuUnitsToLc(ByVal channelType As Byte, ByVal channelValue As Short, ByRef myFormat As String, ByRef myUnit As String) As Single
        myUnit = ""
        Select Case channelType
            Case LC_CHANNEL_ANALOG_1 To LC_CHANNEL_ANALOG_8
                myFormat = "F2"
                myUnit = "(V)"
                ecuUnitsToLc = EcuUnitsToVolts(channelValue)
            Case LC_CHANNEL_DIGITAL_INPUT_1 To LC_CHANNEL_DIGITAL_INPUT_7
                myFormat = "F0"
                ecuUnitsToLc = 0
            Case LC_CHANNEL_TPS
                ecuUnitsToLc = EcuUnitsToPercent(channelValue)
                myFormat = "F1"
                myUnit = "(%)"
            Case LC_CHANNEL_MAP
                ecuUnitsToLc = EcuUnitsToPressure(channelValue)
                myFormat = realTimeData.map.format
                myUnit = realTimeData.map.unit
            Case LC_CHANNEL_MAF
                ecuUnitsToLc = EcuUnitsToGramsPerRev(channelValue)
                myFormat = "F1"
                myUnit = "(g/rev)"
            Case LC_CHANNEL_RPM
                ' RPM is clamped to the range 0 to MAX_RPM, so -5 becomes 0.
                If (channelValue < 0) Then
                    channelValue = 0
                End If
                If (channelValue > MAX_RPM) Then
                    channelValue = MAX_RPM
                End If
                ecuUnitsToLc = channelValue
            Case Else
                ecuUnitsToLc = 0
                myFormat = "F0"
        End Select
    End Function
    ''' <summary>
    ''' Star and stepper valves show the raw byte; other types show half of it, so 150 gives "75.0".
    ''' </summary>
    Function EcuUnitsToIacPosition(ByVal pos As Byte) As String
		If (engineData.iacType = IAC_TYPE_STAR) Or (engineData.iacType = IAC_TYPE_STEPPER) Then
			EcuUnitsToIacPosition = pos.ToString("F0")
		Else
			EcuUnitsToIacPosition = (pos / 2#).ToString("F1")
		End If
	End Function
	
	''' <summary>
	''' Clamps to 0 to 255 for star and stepper valves, otherwise to 0 to 100 and then doubles, so
	''' 37.5 gives 75.
	''' </summary>
	Function IacPositionToEcuUnits(ByVal pos As Single) As Byte
        If pos < 0 Then pos = 0
        If (engineData.iacType = IAC_TYPE_STAR) Or (engineData.iacType = IAC_TYPE_STEPPER) Then
            If pos > 255 Then pos = 255
            IacPositionToEcuUnits = CByte(pos)
        Else
            If pos > 100 Then pos = 100
            IacPositionToEcuUnits = CByte(pos * 2)
        End If
    End Function
End Module
