' Converts the engine calibration tables in engineData and related arrays into UDP command frames
' for the ECU, and parses the ECU's replies back into the same structures. Every request starts
' with the bytes "PE" and a command byte. Most requests then carry '|' and a big-endian 16-bit
' length. Write functions fill a zeroed fixed-size buffer, send it through SendUdpData and return
' CheckForOK's verdict on the reply. Read functions send a short request directly on
' sendingUdpClient and accept a reply from receivingUdpClient only if it has the exact expected
' length. Where a read and a write pair up (compensations, user arrays), both use the same field
' order and widths, so the two must change together. When ecuOnline is False, writes return True
' without sending anything and reads return False.
Imports System.Math
Imports System.io.Ports
Imports System.threading
Imports System.Net.Sockets
Imports System.Net

Partial Module frmEthernet

    ''' <summary>
    ''' Sends one PWM output's full configuration, selected by index, with command byte ')'. The
    ''' payload is the index, three type bytes, the x/y axis pairs, a square duty matrix, then a
    ''' 31-byte block of closed-loop, arming, start, filter and feed-forward settings.
    ''' </summary>
    Public Function WritePwm(ByVal index As Byte) As Boolean
        Dim i As Integer
        Dim ii As Integer
        Dim j As Integer
        Dim byteCount As UInt16
        Dim byteArrayCounter As Integer
        Dim byteResponseArray() As Byte
        Dim byteArray() As Byte
        Dim ind As Byte

        ' Offline, the function reports success, so callers can keep editing without a connection.
        If ecuOnline Then
            ' The flag is raised before sending and stays raised even if the ECU rejects the
            ' frame.
            dataChangedFlag = True

            byteCount = 200
            ' ReDim takes an upper bound, so the buffer holds byteCount + 7 = 207 bytes; any bytes
            ' not written below stay zero.
            ReDim byteArray(byteCount + 6) ' 6 bytes in addition to the lenght number of bytes.

            byteArray(0) = 80 ' P
            byteArray(1) = 69 ' E
            byteArray(2) = 41 ' )
            byteArray(3) = 124 ' |

            ' The length goes out big-endian: 200 becomes high byte 0 and low byte 200.
            byteArray(4) = HighByteUI(byteCount)
            byteArray(5) = LowByteUI(byteCount)

            byteArray(6) = index
            i = index
            byteArray(7) = engineData.pwm(i).enable
            byteArray(8) = engineData.pwm(i).xType
            byteArray(9) = engineData.pwm(i).yType

            byteArrayCounter = 10
            ' The bound of xArray drives both axis loops and the matrix, so yArray must be at
            ' least as long and the matrix must be at least (j+1) by (j+1).
            j = UBound(engineData.pwm(i).xArray)
            ' Each axis point takes 4 bytes: x high, x low, y high, y low, all split as signed
            ' values. With 8 points this fills bytes 10 to 41 and leaves the counter at 42.
            For ii = 0 To j
                byteArray(byteArrayCounter) = HighByteSI(engineData.pwm(i).xArray(ii))
                byteArray(byteArrayCounter + 1) = LowbyteSI(engineData.pwm(i).xArray(ii))
                byteArray(byteArrayCounter + 2) = HighByteSI(engineData.pwm(i).yArray(ii))
                byteArray(byteArrayCounter + 3) = LowbyteSI(engineData.pwm(i).yArray(ii))
                byteArrayCounter += 4
            Next ii
            ' The matrix is written row by row at one byte per cell. With 8 points that is 64
            ' bytes, so the counter moves from 42 to 106.
            For ii = 0 To j
                For jj = 0 To j
                    byteArray(byteArrayCounter) = engineData.pwm(i).array(ii, jj)
                    byteArrayCounter += 1
                Next jj
            Next ii
            ' The trailer fills counter to counter+30. The whole layout needs 10 + 4n + n² + 31
            ' bytes for n points, which fits the 207-byte buffer for n up to 11 (206 bytes) but
            ' not for 12 (234 bytes).
            byteArray(byteArrayCounter) = engineData.pwm(i).closedLoopFlag
            byteArray(byteArrayCounter + 1) = engineData.pwm(i).closedLoopType
            byteArray(byteArrayCounter + 2) = engineData.pwm(i).maxPwm
            byteArray(byteArrayCounter + 3) = engineData.pwm(i).minPwm
            byteArray(byteArrayCounter + 4) = HighByteSI(engineData.pwm(i).gainP)
            byteArray(byteArrayCounter + 5) = LowbyteSI(engineData.pwm(i).gainP)
            byteArray(byteArrayCounter + 6) = HighByteSI(engineData.pwm(i).gainI)
            byteArray(byteArrayCounter + 7) = LowbyteSI(engineData.pwm(i).gainI)
            byteArray(byteArrayCounter + 8) = HighByteSI(engineData.pwm(i).gainD)
            byteArray(byteArrayCounter + 9) = LowbyteSI(engineData.pwm(i).gainD)
            byteArray(byteArrayCounter + 10) = engineData.pwm(i).armChannel
            byteArray(byteArrayCounter + 11) = engineData.pwm(i).armCondition
            byteArray(byteArrayCounter + 12) = HighByteSI(engineData.pwm(i).armValue)
            byteArray(byteArrayCounter + 13) = LowbyteSI(engineData.pwm(i).armValue)
            byteArray(byteArrayCounter + 14) = engineData.pwm(i).startChannel
            byteArray(byteArrayCounter + 15) = engineData.pwm(i).startCondition
            byteArray(byteArrayCounter + 16) = HighByteSI(engineData.pwm(i).startValue)
            byteArray(byteArrayCounter + 17) = LowbyteSI(engineData.pwm(i).startValue)
            byteArray(byteArrayCounter + 18) = HighByteSI(engineData.pwm(i).deadBand)
            byteArray(byteArrayCounter + 19) = LowbyteSI(engineData.pwm(i).deadBand)
            byteArray(byteArrayCounter + 20) = engineData.pwm(i).filter
            byteArray(byteArrayCounter + 21) = engineData.pwm(i).direction
            ' The four feed-forward reference bytes come first, followed by the four feed-forward
            ' PWM bytes, one byte per entry.
            byteArray(byteArrayCounter + 22) = engineData.pwm(i).feedForwardRefArray(0)
            byteArray(byteArrayCounter + 23) = engineData.pwm(i).feedForwardRefArray(1)
            byteArray(byteArrayCounter + 24) = engineData.pwm(i).feedForwardRefArray(2)
            byteArray(byteArrayCounter + 25) = engineData.pwm(i).feedForwardRefArray(3)
            byteArray(byteArrayCounter + 26) = engineData.pwm(i).feedForwardPwmArray(0)
            byteArray(byteArrayCounter + 27) = engineData.pwm(i).feedForwardPwmArray(1)
            byteArray(byteArrayCounter + 28) = engineData.pwm(i).feedForwardPwmArray(2)
            byteArray(byteArrayCounter + 29) = engineData.pwm(i).feedForwardPwmArray(3)
            byteArray(byteArrayCounter + 30) = engineData.pwm(i).disableValue

            ' The reply from SendUdpData is passed to CheckForOK, and its result becomes the
            ' return value.
            byteResponseArray = SendUdpData(byteArray, -1)
            WritePwm = CheckForOK(byteResponseArray)
        Else
            WritePwm = True
        End If
    End Function
    ''' <summary>
    ''' Reads one of the air/water compensation tables (index 0 to 3) into engineData.comp(index)
    ''' and its matching enable flag. It returns True only when a reply of exactly 100 bytes arrived
    ''' and was fully unpacked.
    ''' </summary>
    Public Function ReadCompA(ByVal index As Byte) As Boolean

        Dim i As Integer
        Dim j As Integer
        Dim previousBytes As Integer
        Dim ind As Integer
        Dim byteResponseArray() As Byte
        ' This one-byte placeholder stands in for a failed receive, so the length test below fails
        ' and the function returns False.
        Dim t(0) As Byte

        ' The request is 7 bytes long: "PE?|", a length of 1 that covers only the index byte, then
        ' the index.
        Dim byteArray(6) As Byte ' File location
        ReadCompA = False
        byteArray(0) = 80
        byteArray(1) = 69
        byteArray(2) = 63 ' ?
        byteArray(3) = 124 ' |
        byteArray(4) = 0 ' High byte of length
        byteArray(5) = 1 ' Low byte of length
        byteArray(6) = index

        If ecuOnline Then
            ' The request goes straight onto sendingUdpClient rather than through SendUdpData, and
            ' the reply is read separately.
            sendingUdpClient.Send(byteArray, byteArray.Length) ' Send data
            Try
                ' Receive fills myIpEndPoint with the sender's address. Any exception, such as a
                ' receive timeout, is swallowed by the Catch below.
                byteResponseArray = receivingUdpClient.Receive(myIpEndPoint) ' Receive response
            Catch
                byteResponseArray = t
            End Try
            If byteResponseArray.Length = 100 Then ' Check if we got enough data fom the PE4
                ' The index must lie within engineData.comp; otherwise nothing is stored and the
                ' function returns False.
                If index <= UBound(engineData.comp) Then
                    ind = index
                    ' Index 0 and 1 set the fuel air and fuel water enables, and index 2 and 3 set
                    ' the ignition air and ignition water enables. Any other index within range
                    ' still loads the tables but stores no flag.
                    Select Case index
                        Case 0
                            engineData.fuelCompAirEnable = byteResponseArray(4)
                        Case 2
                            engineData.ignitionCompAirEnable = byteResponseArray(4)
                        Case 1
                            engineData.fuelCompWaterEnable = byteResponseArray(4)
                        Case 3
                            engineData.ignitionCompWaterEnable = byteResponseArray(4)
                    End Select

                    ' Table values start at reply offset 5, two bytes each, converted with
                    ' SignedIntConversion. The temperature axis, load axis and matrix together
                    ' must fit the 95 bytes from offset 5 onward, which is at most 47 values.
                    previousBytes = 5
                    For i = 0 To UBound(engineData.comp(ind).tempArray)
                        engineData.comp(ind).tempArray(i) = SignedIntConversion(byteResponseArray(previousBytes), byteResponseArray(previousBytes + 1))
                        previousBytes += 2
                    Next i

                    For i = 0 To UBound(engineData.comp(ind).loadArray)
                        engineData.comp(ind).loadArray(i) = SignedIntConversion(byteResponseArray(previousBytes), byteResponseArray(previousBytes + 1))
                        previousBytes += 2
                    Next i

                    ' The matrix is read row by row, in the same order WriteCompA sends it.
                    For i = 0 To UBound(engineData.comp(ind).array, 1)
                        For j = 0 To UBound(engineData.comp(ind).array, 2)
                            engineData.comp(ind).array(i, j) = SignedIntConversion(byteResponseArray(previousBytes), byteResponseArray(previousBytes + 1))
                            previousBytes += 2
                        Next j
                    Next i
                    ReadCompA = True
                End If
            End If
        End If

    End Function ' Fuel Compensation
    ''' <summary>
    ''' Reads one pressure compensation table (index 0 for MAP, 1 for baro) into
    ''' engineData.pComp(index). It uses the same '?' request as ReadCompA and the same 100-byte
    ''' reply rule.
    ''' </summary>
    Public Function ReadCompB(ByVal index As Byte) As Boolean
        Dim i As Integer
        Dim j As Integer
        Dim previousBytes As Integer
        Dim ind As Integer
        Dim byteResponseArray() As Byte
        Dim t(0) As Byte

        Dim byteArray(6) As Byte ' File location
        ReadCompB = False
        byteArray(0) = 80
        byteArray(1) = 69
        byteArray(2) = 63 ' ?
        byteArray(3) = 124 ' |
        byteArray(4) = 0 ' High byte of length
        byteArray(5) = 1 ' Low byte of length
        ' Pressure tables sit above the four air/water tables in the ECU's numbering, so index 0
        ' is requested as 4 and index 1 as 5.
        byteArray(6) = index + 4

        If ecuOnline Then
            sendingUdpClient.Send(byteArray, byteArray.Length) ' Send data
            Try
                byteResponseArray = receivingUdpClient.Receive(myIpEndPoint) ' Receive response
            Catch
                byteResponseArray = t
            End Try
            If byteResponseArray.Length = 100 Then ' Check if we got enough data fom the PE4
                If index <= UBound(engineData.comp) Then
                    ind = index
                    ' Only index 0 and 1 carry an enable flag here; other indices leave the flags
                    ' unchanged.
                    Select Case index
                        Case 1
                            engineData.fuelCompBaroEnable = byteResponseArray(4)
                        Case 0
                            engineData.fuelCompMapEnable = byteResponseArray(4)
                    End Select

                    ' The TPS axis comes first, then the pressure axis, then the matrix, each as
                    ' signed two-byte values starting at offset 5.
                    previousBytes = 5
                    For i = 0 To UBound(engineData.pComp(ind).tpsArray)
                        engineData.pComp(ind).tpsArray(i) = SignedIntConversion(byteResponseArray(previousBytes), byteResponseArray(previousBytes + 1))
                        previousBytes += 2
                    Next i

                    For i = 0 To UBound(engineData.pComp(ind).pressureArray)
                        engineData.pComp(ind).pressureArray(i) = SignedIntConversion(byteResponseArray(previousBytes), byteResponseArray(previousBytes + 1))
                        previousBytes += 2
                    Next i

                    ' The outer loop runs over the second dimension, so the matrix is read column
                    ' by column, matching the order WriteCompB sends it.
                    For i = 0 To UBound(engineData.pComp(ind).array, 2)
                        For j = 0 To UBound(engineData.pComp(ind).array, 1)
                            engineData.pComp(ind).array(j, i) = SignedIntConversion(byteResponseArray(previousBytes), byteResponseArray(previousBytes + 1))
                            previousBytes += 2
                        Next j
                    Next i
                    ReadCompB = True
                End If
            End If
        End If
    End Function ' All purpose compensation
    ''' <summary>
    ''' Sends the per-cylinder fuel and ignition trims with command byte 'S'. No return type is
    ''' declared, so the Boolean status is returned as an Object.
    ''' </summary>
    Public Function WriteCylinderComp()
        Dim i As Integer
        Dim j As Integer
        Dim byteArrayCounter As Integer
        Dim byteCount As UInt16
        Dim byteResponseArray() As Byte
        Dim byteArray() As Byte
        Dim stat As Boolean

        If ecuOnline Then
            dataChangedFlag = True
            ' A 150-byte length gives a 157-byte buffer and length bytes 0 and 150.
            byteCount = 150
            ReDim byteArray(byteCount + 6) ' 6 bytes in addition to the lenght number of bytes.

            byteArray(0) = 80 ' P
            byteArray(1) = 69 ' E
            byteArray(2) = 83 ' S
            byteArray(3) = 124 ' |

            byteArray(4) = HighByteUI(byteCount)
            byteArray(5) = LowByteUI(byteCount)

            byteArrayCounter = 6

            ' This frame has no index byte: the fuel type goes straight into byte 6 and the fuel
            ' input axis starts at 7.
            byteArray(byteArrayCounter) = engineData.cylinderCompFuelType
            byteArrayCounter = 7
            For i = 0 To UBound(engineData.cylinderCompFuelInputArray)
                byteArray(byteArrayCounter) = HighByteSI(engineData.cylinderCompFuelInputArray(i))
                byteArray(byteArrayCounter + 1) = LowbyteSI(engineData.cylinderCompFuelInputArray(i))
                byteArrayCounter += 2
            Next i
            ' The fuel trim matrix is written row by row, two signed bytes per cell.
            For i = 0 To UBound(engineData.cylinderCompFuelValueArray, 1)
                For j = 0 To UBound(engineData.cylinderCompFuelValueArray, 2)
                    byteArray(byteArrayCounter) = HighByteSI(engineData.cylinderCompFuelValueArray(i, j))
                    byteArray(byteArrayCounter + 1) = LowbyteSI(engineData.cylinderCompFuelValueArray(i, j))
                    byteArrayCounter += 2
                Next j
            Next i
            ' The ignition block repeats the fuel layout (enable, type, input axis, matrix), so
            ' its offsets shift whenever any fuel array changes size.
            byteArray(byteArrayCounter) = engineData.cylinderCompFuelEnable
            byteArrayCounter += 1
            byteArray(byteArrayCounter) = engineData.cylinderCompIgnitionType
            byteArrayCounter += 1
            For i = 0 To UBound(engineData.cylinderCompIgnitionInputArray)
                byteArray(byteArrayCounter) = HighByteSI(engineData.cylinderCompIgnitionInputArray(i))
                byteArray(byteArrayCounter + 1) = LowbyteSI(engineData.cylinderCompIgnitionInputArray(i))
                byteArrayCounter += 2
            Next i
            For i = 0 To UBound(engineData.cylinderCompIgnitionValueArray, 1)
                For j = 0 To UBound(engineData.cylinderCompIgnitionValueArray, 2)
                    byteArray(byteArrayCounter) = HighByteSI(engineData.cylinderCompIgnitionValueArray(i, j))
                    byteArray(byteArrayCounter + 1) = LowbyteSI(engineData.cylinderCompIgnitionValueArray(i, j))
                    byteArrayCounter += 2
                Next j
            Next i
            ' The ignition enable is the last byte written, and the counter is not advanced past
            ' it.
            byteArray(byteArrayCounter) = engineData.cylinderCompIgnitionEnable

            byteResponseArray = SendUdpData(byteArray, -1)
            stat = CheckForOK(byteResponseArray)
        Else
            stat = True
        End If
        WriteCylinderComp = stat
    End Function
    ''' <summary>
    ''' Sends one air/water compensation table (index 0 to 3) with command byte '+'. The layout
    ''' mirrors what ReadCompA parses: index, enable flag, temperature axis, load axis, then the
    ''' matrix.
    ''' </summary>
    Public Function WriteCompA(ByVal index As Byte) As Boolean
        Dim i As Integer
        Dim j As Integer
        Dim byteArrayCounter As Integer
        Dim byteCount As UInt16
        Dim byteResponseArray() As Byte
        Dim byteArray() As Byte
        Dim stat As Boolean

        Dim ind As Integer

        If ecuOnline Then
            dataChangedFlag = True
            byteCount = 100
            ReDim byteArray(byteCount + 6) ' 6 bytes in addition to the lenght number of bytes.

            byteArray(0) = 80 ' P
            byteArray(1) = 69 ' E
            byteArray(2) = 43 ' +
            byteArray(3) = 124 ' |

            byteArray(4) = HighByteUI(byteCount)
            byteArray(5) = LowByteUI(byteCount)

            ' Unlike WriteCompB, the index is sent as given, without an offset.
            byteArray(6) = index

            byteArrayCounter = 7
            ind = index
            ' The flag mapping matches ReadCompA. For any index outside 0 to 3, byte 7 stays zero.
            Select Case index
                Case 0
                    byteArray(byteArrayCounter) = engineData.fuelCompAirEnable
                Case 2
                    byteArray(byteArrayCounter) = engineData.ignitionCompAirEnable
                Case 1
                    byteArray(byteArrayCounter) = engineData.fuelCompWaterEnable
                Case 3
                    byteArray(byteArrayCounter) = engineData.ignitionCompWaterEnable
            End Select
            byteArrayCounter += 1
            ' Values start at byte 8 of a 107-byte buffer, which leaves room for at most 49
            ' two-byte values across both axes and the matrix.
            For i = 0 To UBound(engineData.comp(ind).tempArray)
                byteArray(byteArrayCounter) = HighByteSI(engineData.comp(ind).tempArray(i))
                byteArray(byteArrayCounter + 1) = LowbyteSI(engineData.comp(ind).tempArray(i))
                byteArrayCounter += 2
            Next i
            For i = 0 To UBound(engineData.comp(ind).loadArray)
                byteArray(byteArrayCounter) = HighByteSI(engineData.comp(ind).loadArray(i))
                byteArray(byteArrayCounter + 1) = LowbyteSI(engineData.comp(ind).loadArray(i))
                byteArrayCounter += 2
            Next i
            ' The matrix is written row by row, matching ReadCompA.
            For i = 0 To UBound(engineData.comp(ind).array, 1)
                For j = 0 To UBound(engineData.comp(ind).array, 2)
                    byteArray(byteArrayCounter) = HighByteSI(engineData.comp(ind).array(i, j))
                    byteArray(byteArrayCounter + 1) = LowbyteSI(engineData.comp(ind).array(i, j))
                    byteArrayCounter += 2
                Next j
            Next i

            byteResponseArray = SendUdpData(byteArray, -1)
            stat = CheckForOK(byteResponseArray)
        Else
            stat = True
        End If
        WriteCompA = stat
    End Function ' Fuel Compensation
    ''' <summary>
    ''' Sends one pressure compensation table (index 0 for MAP, 1 for baro). It shares the '+'
    ''' command with WriteCompA and is told apart only by the shifted index.
    ''' </summary>
    Public Function WriteCompB(ByVal index As Byte) As Boolean
        Dim i As Integer
        Dim j As Integer
        Dim byteArrayCounter As Integer
        Dim byteCount As UInt16
        Dim byteResponseArray() As Byte
        Dim byteArray() As Byte
        Dim stat As Boolean

        Dim ind As Integer

        If ecuOnline Then
            dataChangedFlag = True
            byteCount = 100
            ReDim byteArray(byteCount + 6) ' 6 bytes in addition to the lenght number of bytes.

            byteArray(0) = 80 ' P
            byteArray(1) = 69 ' E
            byteArray(2) = 43 ' +
            byteArray(3) = 124 ' |

            byteArray(4) = HighByteUI(byteCount)
            byteArray(5) = LowByteUI(byteCount)

            ' Index 0 goes out as 4 and index 1 as 5, matching the numbering ReadCompB requests.
            byteArray(6) = index + 4

            byteArrayCounter = 7
            ind = index
            ' Here the MAP enable belongs to index 0 and the baro enable to index 1, as in
            ' ReadCompB. Other indices leave byte 7 zero.
            Select Case index
                Case 0
                    byteArray(byteArrayCounter) = engineData.fuelCompMapEnable
                Case 1
                    byteArray(byteArrayCounter) = engineData.fuelCompBaroEnable
            End Select
            byteArrayCounter += 1
            For i = 0 To UBound(engineData.pComp(ind).tpsArray)
                byteArray(byteArrayCounter) = HighByteSI(engineData.pComp(ind).tpsArray(i))
                byteArray(byteArrayCounter + 1) = LowbyteSI(engineData.pComp(ind).tpsArray(i))
                byteArrayCounter += 2
            Next i
            For i = 0 To UBound(engineData.pComp(ind).pressureArray)
                byteArray(byteArrayCounter) = HighByteSI(engineData.pComp(ind).pressureArray(i))
                byteArray(byteArrayCounter + 1) = LowbyteSI(engineData.pComp(ind).pressureArray(i))
                byteArrayCounter += 2
            Next i
            ' The matrix is written column by column (the inner loop runs over dimension 1),
            ' matching ReadCompB.
            For i = 0 To UBound(engineData.pComp(ind).array, 2)
                For j = 0 To UBound(engineData.pComp(ind).array, 1)
                    byteArray(byteArrayCounter) = HighByteSI(engineData.pComp(ind).array(j, i))
                    byteArray(byteArrayCounter + 1) = LowbyteSI(engineData.pComp(ind).array(j, i))
                    byteArrayCounter += 2
                Next j
            Next i

            byteResponseArray = SendUdpData(byteArray, -1)
            stat = CheckForOK(byteResponseArray)
        Else
            stat = True
        End If
        WriteCompB = stat
    End Function 'All purpose compensation
    ''' <summary>
    ''' Fetches the live extra values: eight unsigned and then eight signed 16-bit numbers, stored
    ''' into realTimeData.
    ''' </summary>
    Public Function ReadExtraData() As Boolean
        Dim t(0) As Byte
        ' This 5-byte request has neither '|' nor a two-byte length, unlike the other commands in
        ' this module.
        Dim byteArray(4) As Byte ' File location
        Dim byteResponseArray() As Byte
        Dim i As Integer
        Dim previousBytes As Integer

        ReadExtraData = False
        byteArray(0) = 80
        byteArray(1) = 69
        byteArray(2) = 11
        byteArray(3) = 123
        byteArray(4) = 0
        If ecuOnline Then
            sendingUdpClient.Send(byteArray, byteArray.Length) ' Send data
            Try
                byteResponseArray = receivingUdpClient.Receive(myIpEndPoint) ' Receive response
                ' Success depends only on a datagram arriving. There is no length check, so the
                ' reply must hold at least 36 bytes (offset 4 plus 32 data bytes).
                ReadExtraData = True
            Catch
                byteResponseArray = t
                ReadExtraData = False
            End Try
            previousBytes = 4
            If ReadExtraData Then
                For i = 0 To 7
                    ' Unsigned values are rebuilt as high*256 + low; for example, bytes 1 and 44
                    ' give 300.
                    realTimeData.UIextraD(i) = byteResponseArray(previousBytes) * 256 + byteResponseArray(previousBytes + 1)
                    previousBytes += 2
                Next i
                For i = 0 To 7
                    ' The signed values follow right after the unsigned ones, from offset 20.
                    realTimeData.SIextraD(i) = SignedIntConversion(byteResponseArray(previousBytes), byteResponseArray(previousBytes + 1))
                    previousBytes += 2
                Next i
            End If
        End If
    End Function
    ''' <summary>
    ''' Sends fuelAngleArray with command byte '-'. There is no index byte, and each angle takes two
    ''' signed bytes starting at byte 6.
    ''' </summary>
    Public Function WriteFuelAngleArrays() As Boolean
        Dim i As Integer
        Dim byteArrayCounter As Integer
        Dim byteCount As UInt16
        Dim byteResponseArray() As Byte
        Dim byteArray() As Byte
        Dim stat As Boolean

        If ecuOnline Then
            dataChangedFlag = True
            byteCount = 60
            ' The 67-byte buffer leaves 61 bytes after offset 6, room for 30 angles.
            ReDim byteArray(byteCount + 6) ' 6 bytes in addition to the lenght number of bytes.

            byteArray(0) = 80 ' P
            byteArray(1) = 69 ' E
            byteArray(2) = 45 ' -
            byteArray(3) = 124 ' |

            byteArray(4) = HighByteUI(byteCount)
            byteArray(5) = LowByteUI(byteCount)

            byteArrayCounter = 6
            For i = 0 To UBound(engineData.fuelAngleArray)
                byteArray(byteArrayCounter) = HighByteSI(engineData.fuelAngleArray(i))
                byteArray(byteArrayCounter + 1) = LowbyteSI(engineData.fuelAngleArray(i))
                byteArrayCounter += 2
            Next i
            byteResponseArray = SendUdpData(byteArray, -1)
            stat = CheckForOK(byteResponseArray)
        Else
            stat = True
        End If
        WriteFuelAngleArrays = stat
    End Function
    ''' <summary>
    ''' Sends the stored extra settings with command byte ','. The unsigned array goes first,
    ''' followed by the signed array, the same order ReadExtraData uses for the live values.
    ''' </summary>
    Public Function WriteExtra() As Boolean
        Dim i As Integer
        Dim byteArrayCounter As Integer
        Dim byteCount As UInt16
        Dim byteResponseArray() As Byte
        Dim byteArray() As Byte
        Dim stat As Boolean

        If ecuOnline Then
            dataChangedFlag = True
            byteCount = 50
            ReDim byteArray(byteCount + 6) ' 6 bytes in addition to the lenght number of bytes.

            byteArray(0) = 80 ' P
            byteArray(1) = 69 ' E
            byteArray(2) = 44 ' ,
            byteArray(3) = 124 ' |

            byteArray(4) = HighByteUI(byteCount)
            byteArray(5) = LowByteUI(byteCount)
            byteArrayCounter = 6
            ' Unsigned entries are split with HighByteUI and LowByteUI, and the signed ones below
            ' with the SI helpers. Both arrays together must fit 25 two-byte values.
            For i = 0 To UBound(engineData.UIextraS)
                byteArray(byteArrayCounter) = HighByteUI(engineData.UIextraS(i))
                byteArray(byteArrayCounter + 1) = LowByteUI(engineData.UIextraS(i))
                byteArrayCounter += 2
            Next i
            For i = 0 To UBound(engineData.SIextraS)
                byteArray(byteArrayCounter) = HighByteSI(engineData.SIextraS(i))
                byteArray(byteArrayCounter + 1) = LowbyteSI(engineData.SIextraS(i))
                byteArrayCounter += 2
            Next i

            byteResponseArray = SendUdpData(byteArray, -1)
            stat = CheckForOK(byteResponseArray)
        Else
            stat = True
        End If
        WriteExtra = stat
    End Function
    ''' <summary>
    ''' Sends the module-level temperatureArray, not an engineData field, under the given index with
    ''' command byte '4'.
    ''' </summary>
    Public Function WriteTemperatureArray(ByVal index As Byte) As Boolean
        Dim i As Integer
        Dim byteArrayCounter As Integer
        Dim byteCount As UInt16
        Dim byteResponseArray() As Byte
        Dim byteArray() As Byte
        Dim stat As Boolean

        If ecuOnline Then
            dataChangedFlag = True
            byteCount = 600
            ReDim byteArray(byteCount + 6) ' 6 bytes in addition to the lenght number of bytes.

            byteArray(0) = 80 ' P
            byteArray(1) = 69 ' E
            byteArray(2) = 52 ' 4
            byteArray(3) = 124 ' |

            byteArray(4) = HighByteUI(byteCount)
            byteArray(5) = LowByteUI(byteCount)

            byteArray(6) = index

            byteArrayCounter = 7
            ' Values start at byte 7 of a 607-byte buffer, which gives room for 300 two-byte
            ' entries.
            For i = 0 To UBound(temperatureArray)
                byteArray(byteArrayCounter) = HighByteSI(temperatureArray(i))
                byteArray(byteArrayCounter + 1) = LowbyteSI(temperatureArray(i))
                byteArrayCounter += 2
            Next i

            byteResponseArray = SendUdpData(byteArray, -1)
            stat = CheckForOK(byteResponseArray)
        Else
            stat = True
        End If
        WriteTemperatureArray = stat
    End Function
    ''' <summary>
    ''' Sends one user-defined array (selected by index) with command byte 'Q'. The layout is what
    ''' ReadUserArrays expects back: enable, type, channel, interleaved type/channel pairs, then an
    ''' 8-byte name.
    ''' </summary>
    Public Function WriteUserArrays(ByVal index As Byte) As Boolean
        Dim i As Integer
        Dim byteArrayCounter As Integer
        Dim byteCount As UInt16
        Dim ind As Integer
        Dim byteResponseArray() As Byte
        Dim byteArray() As Byte
        Dim stat As Boolean

        If ecuOnline Then
            dataChangedFlag = True
            byteCount = 100
            ReDim byteArray(byteCount + 6) ' 6 bytes in addition to the lenght number of bytes.

            byteArray(0) = 80 ' P
            byteArray(1) = 69 ' E
            byteArray(2) = 81 ' Q
            byteArray(3) = 124 ' |

            byteArray(4) = HighByteUI(byteCount)
            byteArray(5) = LowByteUI(byteCount)

            byteArray(6) = index

            ind = index
            ' Enable, type and channel take one byte each at bytes 7 to 9, which is why the pairs
            ' start at 10.
            byteArray(7) = engineData.user(ind).enable
            byteArray(8) = engineData.user(ind).type
            byteArray(9) = engineData.user(ind).channel

            byteArrayCounter = 10
            ' The pair count comes from typeArray, so channelArray must be at least as long.
            i = UBound(engineData.user(ind).typeArray)
            For ii = 0 To i
                byteArray(byteArrayCounter) = HighByteSI(engineData.user(ind).typeArray(ii))
                byteArray(byteArrayCounter + 1) = LowbyteSI(engineData.user(ind).typeArray(ii))
                byteArray(byteArrayCounter + 2) = HighByteSI(engineData.user(ind).channelArray(ii))
                byteArray(byteArrayCounter + 3) = LowbyteSI(engineData.user(ind).channelArray(ii))

                byteArrayCounter += 4
            Next ii
            ' Exactly 8 name bytes are copied after the last pair, and the counter is not advanced
            ' past them.
            For ii = 0 To 7
                byteArray(ii + byteArrayCounter) = engineData.user(ind).nameArray(ii)
            Next ii

            byteResponseArray = SendUdpData(byteArray, -1)
            stat = CheckForOK(byteResponseArray)
        Else
            stat = True
        End If
        WriteUserArrays = stat
    End Function
    ''' <summary>
    ''' Reads one user-defined array back into engineData.user(index) and rebuilds its name string.
    ''' It returns True only for a reply of exactly 200 bytes and an index within engineData.user.
    ''' </summary>
    Public Function ReadUserArrays(ByVal index As Byte) As Boolean

        Dim i As Integer
        Dim j As Integer
        Dim previousBytes As Integer
        Dim ind As Integer
        Dim byteResponseArray() As Byte
        Dim t(0) As Byte

        Dim byteArray(6) As Byte ' File location
        ReadUserArrays = False
        byteArray(0) = 80
        byteArray(1) = 69
        byteArray(2) = 64 ' @
        byteArray(3) = 124 ' |
        byteArray(4) = 0 ' High byte of length
        byteArray(5) = 1 ' Low byte of length
        byteArray(6) = index

        If ecuOnline Then
            sendingUdpClient.Send(byteArray, byteArray.Length) ' Send data
            Try
                byteResponseArray = receivingUdpClient.Receive(myIpEndPoint) ' Receive response
            Catch
                byteResponseArray = t
            End Try
            If byteResponseArray.Length = 200 Then ' Check if we got enough data fom the PE4
                If index <= UBound(engineData.user) Then
                    ind = index
                    ' Enable, type and channel sit at reply offsets 4 to 6, so the pairs begin at
                    ' 7.
                    engineData.user(ind).enable = byteResponseArray(4)
                    engineData.user(ind).type = byteResponseArray(5)
                    engineData.user(ind).channel = byteResponseArray(6)
                    previousBytes = 7
                    j = UBound(engineData.user(ind).channelArray)
                    ' In the reply each step holds typeArray first, then channelArray, as
                    ' WriteUserArrays sends them. The loop bound comes from channelArray, so
                    ' typeArray must be at least as long.
                    For ii = 0 To j
                        engineData.user(ind).typeArray(ii) = SignedIntConversion(byteResponseArray(previousBytes), byteResponseArray(previousBytes + 1))
                        engineData.user(ind).channelArray(ii) = SignedIntConversion(byteResponseArray(previousBytes + 2), byteResponseArray(previousBytes + 3))
                        previousBytes += 4
                    Next ii
                    ' The 8 name bytes follow directly after the last pair, as WriteUserArrays
                    ' places them.
                    For ii = 0 To 7
                        engineData.user(ind).nameArray(ii) = byteResponseArray(ii + previousBytes)
                    Next ii
                    ' nameString is rebuilt from the bytes just read, so it stays in step with
                    ' nameArray.
                    engineData.user(ind).nameString = ByteArrayToString(engineData.user(ind).nameArray)
                    ReadUserArrays = True
                End If
            End If
        End If
    End Function

End Module
