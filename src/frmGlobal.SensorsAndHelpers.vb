' Helpers that build the default load axis and its labels, set MAP and thermistor calibration
' values, and convert between bytes, strings and numbers. Defaults flow from
' createLoadControlDefaults into the shared arrayData.loadArray, then through SetupLoadLabels into
' loadLabels, and then into any grid window that is visible. Thermistor setup runs in two steps:
' pickThermistorResistance stores three resistances per channel in engineData, and
' ComputeTemperatureArray fits a curve through them with computeInverse and fills the shared
' temperatureArray. Everything else is a standalone conversion or padding helper.
Option Strict Off
Option Explicit On
Imports System.IO
Imports System.Text

Partial Module frmGlobal


    ''' <summary>
    ''' Writes the labels in reverse order: loadArray(0) becomes loadLabels(loadPoints). With
    ''' loadPoints = 3, loadArray(3) ends up in loadLabels(0). Any load type not listed here leaves
    ''' both loadFormat and loadLabels unchanged.
    ''' </summary>
    Public Sub SetupLoadLabels()
        Dim i As Int32
        Select Case engineData.loadType
            Case LOAD_TYPE_TPS
                arrayData.loadFormat = "F1"
                For i = 0 To arrayData.loadPoints
                    arrayData.loadLabels(arrayData.loadPoints - i) = EcuUnitsToPercent(arrayData.loadArray(i)).ToString("F1")
                Next
            Case LOAD_TYPE_MAP
                arrayData.loadFormat = "F2"
                For i = 0 To arrayData.loadPoints
                    arrayData.loadLabels(arrayData.loadPoints - i) = EcuUnitsToPressure(arrayData.loadArray(i)).ToString("F2")
                Next
            Case LOAD_TYPE_MAF
                arrayData.loadFormat = "F2"
                For i = 0 To arrayData.loadPoints
                    arrayData.loadLabels(arrayData.loadPoints - i) = EcuUnitsToGramsPerRev(arrayData.loadArray(i)).ToString("F2")
                Next
        End Select
    End Sub

    Public Sub createLoadControlDefaults()
        Dim var_default As Single
        Dim var_increment As Single
        Dim i As Int32

        ' These starting values are used only by the MAP branch, which always overwrites them
        ' before use.
        var_default = 0 : var_increment = 1

        Select Case engineData.loadType
            Case LOAD_TYPE_MAP
                If engineData.systemPressureType = 0 Then
                    Select Case engineData.mapSensorType
                        Case MAP_SENSOR_TYPE_2_ATM
                            ' The value for point i is var_default + var_increment * i. For
                            ' example, a 3 ATM sensor at i = 4 gives 2.5 + 1.5 * 4 = 8.5 before
                            ' conversion to ECU units.
                            var_default = 2.5 : var_increment = 1
                        Case MAP_SENSOR_TYPE_3_ATM
                            var_default = 2.5 : var_increment = 1.5
                        Case Else
                            var_default = 2.5 : var_increment = 0.5
                    End Select
                    For i = 0 To arrayData.loadPoints
                        arrayData.loadArray(i) = PressureToEcuUnits(var_default + var_increment * i)
                    Next
                Else
                    Select Case engineData.mapSensorType
                        Case MAP_SENSOR_TYPE_2_ATM
                            ' In this pressure mode the axis starts at 10 instead of 2.5, and the
                            ' step depends on the sensor range.
                            var_default = 10 : var_increment = 7.6
                        Case MAP_SENSOR_TYPE_3_ATM
                            var_default = 10 : var_increment = 11.4
                        Case Else
                            var_default = 10 : var_increment = 3.8
                    End Select
                    For i = 0 To arrayData.loadPoints
                        arrayData.loadArray(i) = PressureToEcuUnits(var_default + var_increment * i)
                    Next


                End If
            Case LOAD_TYPE_TPS
                For i = 0 To arrayData.loadPoints
                    ' Gives a linear axis in steps of 4 percent, so i = 10 is 40 percent.
                    arrayData.loadArray(i) = PercentToEcuUnits(i * 4)
                Next
            Case LOAD_TYPE_MAF
                For i = 0 To arrayData.loadPoints
                    ' Gives a linear axis in steps of 0.5, so i = 10 is 5 grams per rev.
                    arrayData.loadArray(i) = GramsPerRevToEcuUnits(i * 0.5)
                Next
        End Select

        ' Labels are rebuilt even when the load type matched no case, so they always match the
        ' current loadArray.
        SetupLoadLabels()

        ' Only visible grid windows are refreshed here. A hidden window keeps its old axis until
        ' its own SetupWindow runs.
        If frmMain.frmFuelGrid.Visible Then
            frmMain.frmFuelGrid.SetupWindow()
        End If

        If frmMain.frmIgnitionGrid.Visible Then
            frmMain.frmIgnitionGrid.SetupWindow()
        End If

        If frmMain.frmDesiredLambdaGrid.Visible Then
            frmMain.frmDesiredLambdaGrid.SetupWindow()
        End If

    End Sub

    ''' <summary>
    ''' Returns two uppercase hex digits, padding with a leading zero, so 10 becomes "0A" and 200
    ''' becomes "C8".
    ''' </summary>
    Function hex1(ByVal x As Byte) As String
        If x < &H10 Then
            hex1 = "0" & Hex(x)
        Else
            hex1 = Hex(x)
        End If
    End Function

    ''' <summary>
    ''' BinaryWriter writes the Single as four little-endian bytes, which are copied out of the
    ''' stream before it is disposed.
    ''' </summary>
    Public Function SingleToByteArray(ByVal data As Single) As Byte()
        Using s As New MemoryStream()
            Using writer As New BinaryWriter(s)
                writer.Write(data)
                Return s.ToArray()
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Reads only the first four bytes and ignores any extra. An array shorter than four bytes
    ''' makes ReadSingle throw.
    ''' </summary>
    Public Function ByteArrayToSingle(ByVal data As Byte()) As Single
        Using s As New MemoryStream(data)
            Using reader As New BinaryReader(s)
                Return reader.ReadSingle()
            End Using
        End Using
    End Function

    Public Function StringToByteArray(ByVal tmpStr As String) As Byte()
        Dim UTF8Conv As UTF8Encoding
        Dim returnVal() As Byte
        Dim i As Int32
        UTF8Conv = New UTF8Encoding

        ' For an empty string GetBytes returns zero bytes, UBound is -1, and the loop below does
        ' not run.
        returnVal = UTF8Conv.GetBytes(tmpStr)

        'change ',' to ' ' to work around ' , as a terminator' bug in VB.
        For i = 0 To UBound(returnVal)
            If returnVal(i) = &H2C Then returnVal(i) = &H20
        Next

        Return returnVal
    End Function

    Public Function ByteArrayToString(ByVal dataArray() As Byte) As String
        Dim returnVal, charStr As String
        Dim itr As Int32

        returnVal = ""
        For itr = 0 To UBound(dataArray)
            ' Chr maps each byte to exactly one character, so a multi-byte UTF-8 sequence from
            ' StringToByteArray comes back as several characters, not the original one.
            charStr = Chr(dataArray(itr))
            returnVal += charStr
        Next

        Return returnVal
    End Function

    ''' <summary>
    ''' Pads with trailing spaces. Strings that are already long enough are returned unchanged, not
    ''' truncated.
    ''' </summary>
    Public Function padEnd(ByVal tmpStr As String, ByVal length As Int32) As String
        Dim returnStr As String
        returnStr = tmpStr
        If Len(returnStr) < length Then returnStr += Space(length - Len(returnStr))
        padEnd = returnStr
    End Function

    Public Function pad(ByVal tmpStr As String, ByVal length As Int32) As String
        Dim returnStr As String
        returnStr = tmpStr
        ' Pads on the left, so pad("7", 3) gives "  7". Longer strings are left as they are.
        If Len(returnStr) < length Then returnStr = Space(length - Len(returnStr)) + tmpStr
        pad = returnStr
    End Function

    Public Function kpa2psi(ByVal kpa As Single) As Single
        ' Scales by 14.696 psi per 101.325 kPa, one standard atmosphere either way, so
        ' kpa2psi(101.325) is 14.696.
        kpa2psi = kpa * 14.696 / 101.325
    End Function

    Public Function psi2kpa(ByVal psi As Single) As Single
        psi2kpa = psi * 101.325 / 14.696
    End Function


    ''' <summary>
    ''' Both parameters are Object, so the Select and the comparisons below are late-bound on
    ''' whatever numeric type the caller passes.
    ''' </summary>
    Public Sub pickMapCalValues(ByVal sensorType As Object, ByVal channelIndex As Object)
        Dim lowerKpa, upperKpa As Int16

        ' An unknown type shows the message and then continues with both bounds still 0, so zeros
        ' are written to the calibration fields.
        Select Case sensorType
            Case MAP_SENSOR_TYPE_NONE
                ' default case , 0.0 to 0.0 psi
                upperKpa = 0
                lowerKpa = 0
            Case MAP_SENSOR_TYPE_USER_DEFINED
                'nothing to do 
            Case MAP_SENSOR_TYPE_1_ATM
                ' 1-atmosphere sensor
                lowerKpa = 1977
                upperKpa = 9531
            Case MAP_SENSOR_TYPE_2_ATM
                ' 2-atmosphere sensor
                lowerKpa = 2800
                upperKpa = 18800
            Case MAP_SENSOR_TYPE_3_ATM
                ' 3-atmosphere sensor
                lowerKpa = 3255
                upperKpa = 28412
            Case MAP_SENSOR_TYPE_KAWASAKI_1
                ' Kawasaki sensor
                lowerKpa = 1189
                upperKpa = 11409
            Case MAP_SENSOR_TYPE_YAMAHA_1
                ' Yamaha sensor
                lowerKpa = -98
                upperKpa = 12937
            Case MAP_SENSOR_TYPE_YAHAHA_2
                ' Yamaha sensor
                lowerKpa = 1247
                upperKpa = 11129
            Case MAP_SENSOR_TYPE_FREQ_1, MAP_SENSOR_TYPE_FREQ_2, MAP_SENSOR_TYPE_FREQ_3, MAP_SENSOR_TYPE_FREQ_4
                ' frequency based setting
                lowerKpa = 15010
                upperKpa = 8170
            Case Else
                MsgBox("unknown Map Type")
        End Select

        ' Because lowerKpa and upperKpa are Int16, the Single result is rounded back to a whole
        ' number. For example, 1977 becomes about 286.7 and is stored as 287.
        lowerKpa = kpa2psi(lowerKpa)
        upperKpa = kpa2psi(upperKpa)

        ' Channel 0 updates the MAP sensor calibration, and any other channel index updates the
        ' barometer. A user-defined type keeps whatever values are already stored.
        If sensorType <> MAP_SENSOR_TYPE_USER_DEFINED Then
            If channelIndex = 0 Then
                engineData.mapSensorLowerCal = lowerKpa
                engineData.mapSensorUpperCal = upperKpa
            Else
                engineData.barometerLowerCal = lowerKpa
                engineData.barometerUpperCal = upperKpa
            End If
        End If

        ' This runs after the conversion above, so 8950 and 15700 are stored exactly as written,
        ' without kpa2psi scaling.
        If channelIndex = 1 Then
            If sensorType = MAP_SENSOR_TYPE_USER_DEFINED Then
                If engineData.barometerChannel >= 10 Then
                    ' if the channel ain9 or max map (when set below to ain 10) assume that this is a barometer and set to the full range 
                    engineData.barometerLowerCal = 8950
                    engineData.barometerUpperCal = 15700
                End If
            End If
        End If


    End Sub

    ''' <summary>
    ''' Stores three resistance points per channel. ComputeTemperatureArray fits them in order at 0,
    ''' 20 and 80 degrees C, so index 0 must be the coldest point.
    ''' </summary>
    Public Sub pickThermistorResistance(ByVal sensorType As Byte, ByVal channelIndex As Byte)
        Select Case sensorType
            Case 0 ' user defined
                engineData.tempSensorResistance(channelIndex, 0) = 9256   'set ohmic values to that of a GM Brass
                engineData.tempSensorResistance(channelIndex, 1) = 3457
                engineData.tempSensorResistance(channelIndex, 2) = 329
            ' Type 1 leaves the channel's existing resistances untouched. Type 0 instead loads the
            ' same values as type 2.
            Case 1
                'user defined
            Case 2 ' GM Brass
                engineData.tempSensorResistance(channelIndex, 0) = 9256   'set ohmic values to that of a GM Brass
                engineData.tempSensorResistance(channelIndex, 1) = 3457
                engineData.tempSensorResistance(channelIndex, 2) = 329
            Case 3 ' GM RED
                engineData.tempSensorResistance(channelIndex, 0) = 9516
                engineData.tempSensorResistance(channelIndex, 1) = 3555
                engineData.tempSensorResistance(channelIndex, 2) = 338
            Case 4 ' GM NHSP
                engineData.tempSensorResistance(channelIndex, 0) = 9750
                engineData.tempSensorResistance(channelIndex, 1) = 3747
                engineData.tempSensorResistance(channelIndex, 2) = 377
            Case 5 ' Honda Orange
                engineData.tempSensorResistance(channelIndex, 0) = 6310
                engineData.tempSensorResistance(channelIndex, 1) = 2469
                engineData.tempSensorResistance(channelIndex, 2) = 254
            Case 6 ' GM / Ford Brown
                engineData.tempSensorResistance(channelIndex, 0) = 6200
                engineData.tempSensorResistance(channelIndex, 1) = 2500
                engineData.tempSensorResistance(channelIndex, 2) = 270
            Case 7 ' GM Green
                engineData.tempSensorResistance(channelIndex, 0) = 5896
                engineData.tempSensorResistance(channelIndex, 1) = 2500
                engineData.tempSensorResistance(channelIndex, 2) = 323
            Case 8
                engineData.tempSensorResistance(channelIndex, 0) = 5896
                engineData.tempSensorResistance(channelIndex, 1) = 2500
                engineData.tempSensorResistance(channelIndex, 2) = 323
            Case 9
                engineData.tempSensorResistance(channelIndex, 0) = 5896
                engineData.tempSensorResistance(channelIndex, 1) = 2500
                engineData.tempSensorResistance(channelIndex, 2) = 323
            Case 10 ' Delphi Dodge Calibrations
                engineData.tempSensorResistance(channelIndex, 0) = 6552
                engineData.tempSensorResistance(channelIndex, 1) = 2587
                engineData.tempSensorResistance(channelIndex, 2) = 281
            Case Else
                ' An unknown type only shows a message, and the channel's stored resistances stay
                ' as they were.
                MsgBox("error: pickThermistorArray")
        End Select
    End Sub

    ''' <summary>
    ''' Up to 15000 (&amp;H3A98) one unit is one ohm. Above that each unit counts as two ohms, so
    ''' 20000 becomes 15000 + 5000 * 2 = 25000.
    ''' </summary>
    Public Function EcuUnitsToTempResistance(ByVal data As UInt16) As Single
        If data > &H3A98 Then
            EcuUnitsToTempResistance = &H3A98 + (data - &H3A98) * 2
        Else
            EcuUnitsToTempResistance = data
        End If
    End Function

    Public Function TempResistanceToEcuUnits(ByVal value As Single) As UInt16
        If value > &H3A98 Then
            ' This inverts the mapping above, so 25000 goes back to 20000. Inputs above 116070, or
            ' below zero, do not fit in UInt16 and the conversion throws.
            TempResistanceToEcuUnits = &H3A98 + (value - &H3A98) / 2
        Else
            TempResistanceToEcuUnits = value
        End If
    End Function

    'these are the functions that need to be called to convert Ohms to degrees

    'when computting the coefficents use the internal units and use at least 3 significant decimal places
    Public Function ComputeTemperatureArray(ByVal sensorType As Byte, ByVal channelIndex As Byte) As Boolean
        ' Fits 1/T = A + B*ln(R) + C*ln(R)^3 through the three stored points. It then fills
        ' temperatureArray with one value per 8-bit reading, stored as tenths of a degree F.
        Dim newInverse(255) As Single
        Dim temp(2) As Single
        Dim inverseTemp(2) As Single
        Dim x(2, 2) As Single
        Dim inverse(2, 2) As Single
        Dim coeffs(2) As Single
        Dim R As Single
        Dim Rt As Single
        Dim Vref As Single
        Dim tempC As Single
        Dim kelvinOffset As Single
        Dim i As Int32
        Dim retVal As Boolean

        'assign inputs
        kelvinOffset = 273.15
        retVal = True

        Try

            temp(0) = EcuUnitsToTempResistance(engineData.tempSensorResistance(channelIndex, 0))
            temp(1) = EcuUnitsToTempResistance(engineData.tempSensorResistance(channelIndex, 1))
            temp(2) = EcuUnitsToTempResistance(engineData.tempSensorResistance(channelIndex, 2))

            ' Type 0 skips the fit and fills a flat table. This differs from
            ' pickThermistorResistance, which stores resistances for type 0.
            If sensorType <> 0 Then

                inverseTemp(0) = 1 / (0 + kelvinOffset)
                inverseTemp(1) = 1 / (20 + kelvinOffset)
                inverseTemp(2) = 1 / (80 + kelvinOffset)

                ' Each row of x is [1, ln R, (ln R)^3] for one calibration point. Multiplying the
                ' inverse of x by the vector of 1/T values gives coeffs A, B and C.
                x(0, 0) = 1
                x(1, 0) = 1
                x(2, 0) = 1
                x(0, 1) = Math.Log(temp(0))
                x(1, 1) = Math.Log(temp(1))
                x(2, 1) = Math.Log(temp(2))
                x(0, 2) = Math.Log(temp(0)) ^ 3
                x(1, 2) = Math.Log(temp(1)) ^ 3
                x(2, 2) = Math.Log(temp(2)) ^ 3

                ' If the determinant is zero the inverse stays all zeros, so every coeff is zero.
                ' The formula below then divides by zero, gives Infinity, and each entry clamps to
                ' 32760.
                computeInverse(x, inverse)
                coeffs(0) = inverseTemp(0) * inverse(0, 0) + inverseTemp(1) * inverse(0, 1) + inverseTemp(2) * inverse(0, 2)
                coeffs(1) = inverseTemp(0) * inverse(1, 0) + inverseTemp(1) * inverse(1, 1) + inverseTemp(2) * inverse(1, 2)
                coeffs(2) = inverseTemp(0) * inverse(2, 0) + inverseTemp(1) * inverse(2, 1) + inverseTemp(2) * inverse(2, 2)
                'now we have our coefficents set!

                Vref = 5
                ' R is the pull-up resistor in a divider with the thermistor on the low side.
                ' Channels 2 and 3 always use 2100. Other channels use 20000 when the 20 C
                ' resistance is 15000 ohms or more.
                If channelIndex = 2 Or channelIndex = 3 Then ' manifold sensors
                    R = 2100
                ElseIf temp(1) >= &H3A98 Then
                    R = 20000
                Else
                    R = 2100
                End If

                For i = 1 To 254
                    ' Turns reading i into a voltage on a 5 V, 255-step scale. For example, i =
                    ' 128 gives about 2.510 V, and with R = 2100 that gives Rt = 2.510 * 2100 /
                    ' 2.490, about 2116 ohms.
                    newInverse(i) = CSng(i * Vref / &HFF)
                    If Vref - newInverse(i) <> 0 Then
                        Rt = newInverse(i) * R / (Vref - newInverse(i))
                    Else
                        Rt = 0
                    End If

                    temperatureArray(i) = 1 / (coeffs(0) + coeffs(1) * Math.Log(Rt) + coeffs(2) * Math.Log(Rt) ^ 3) - kelvinOffset
                    ' now we have C lets convert to F
                    tempC = (temperatureArray(i) * 9 / 5 + 32.2) * 10
                    ' The clamp keeps every entry within a 16-bit signed range.
                    If tempC > 32760 Then tempC = 32760
                    If tempC < -32760 Then tempC = -32760
                    temperatureArray(i) = tempC
                Next i


                ' The end readings are copied from their neighbours because reading 0 gives Rt = 0
                ' and reading 255 would divide by zero.
                temperatureArray(0) = temperatureArray(1)
                temperatureArray(255) = temperatureArray(254)

            Else
                'user defined
                For i = 0 To 255
                    temperatureArray(i) = 680    'this is 20C if fah = (C*9/5)+32
                Next
            End If

        Catch
            ' Any exception makes the function return False. Entries already written to
            ' temperatureArray stay as they are.
            retVal = False
            frmMain.myMsgBox("An error occured while calibrating your temperature sensor (thermistor). Please check you values and try again!", myMsgBoxType.Critical)
        End Try

        Return retVal

    End Function

    Public Function computeDeterminate(ByVal x(,) As Single) As Single
        'assume that the array is 3x3
        If UBound(x, 1) = 2 And UBound(x, 2) = 2 Then
            ' Cofactor expansion down the first column. For an array that is not 3x3, the function
            ' returns its default value of 0.
            computeDeterminate = x(0, 0) * (x(2, 2) * x(1, 1) - x(2, 1) * x(1, 2)) - x(1, 0) * (x(2, 2) * x(0, 1) - x(2, 1) * x(0, 2)) + x(2, 0) * (x(1, 2) * x(0, 1) - x(1, 1) * x(0, 2))
        End If
    End Function

    Public Sub computeInverse(ByVal x(,) As Single, ByRef y(,) As Single)
        Dim det As Single
        det = computeDeterminate(x)

        ' The adjugate is divided by the determinant. When det is 0, y is not written at all, so
        ' the caller's array keeps its previous contents.
        If det <> 0 Then
            y(0, 0) = (x(2, 2) * x(1, 1) - x(2, 1) * x(1, 2)) / det
            y(0, 1) = (-(x(2, 2) * x(0, 1) - x(2, 1) * x(0, 2))) / det
            y(0, 2) = (x(1, 2) * x(0, 1) - x(1, 1) * x(0, 2)) / det

            y(1, 0) = (-(x(2, 2) * x(1, 0) - x(2, 0) * x(1, 2))) / det
            y(1, 1) = (x(2, 2) * x(0, 0) - x(2, 0) * x(0, 2)) / det
            y(1, 2) = (-(x(1, 2) * x(0, 0) - x(1, 0) * x(0, 2))) / det

            y(2, 0) = (x(2, 1) * x(1, 0) - x(2, 0) * x(1, 1)) / det
            y(2, 1) = (-(x(2, 1) * x(0, 0) - x(2, 0) * x(0, 1))) / det
            y(2, 2) = (x(1, 1) * x(0, 0) - x(1, 0) * x(0, 1)) / det
        End If
    End Sub

    Public Function FileExists(ByVal FileFullPath As String) As Boolean
        Dim fi As FileInfo = New FileInfo(FileFullPath)
        ' Returns False for a path that names a directory instead of a file.
        Return fi.Exists
    End Function

    Public Function ConvertToDisplayableString(ByVal inStr As String) As String
        Dim retStr As String = ""
        Dim i As Char = vbNullChar
        Dim j As Integer

        For j = 0 To Len(inStr) - 1
            ' Mid is 1-based, so j + 1 picks the character at zero-based index j.
            i = Mid(inStr, j + 1, 1)
            ' Control characters and other non-printing characters are each replaced by one space,
            ' so the result has the same length as the input before padding.
            If Char.IsLetterOrDigit(i) Or Char.IsPunctuation(i) Or Char.IsSymbol(i) Or Char.IsWhiteSpace(i) Then
                retStr += i
            Else
                retStr += " "
            End If
        Next j

        ' Pads to at least 64 characters. An empty input gives 64 spaces, and longer text is left
        ' as is.
        If Len(retStr) < 64 Then retStr += Space(64 - Len(retStr))

        Return retStr
    End Function

End Module
