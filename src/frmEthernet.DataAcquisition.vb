' These routines exchange request and reply datagrams with the ECU over UDP and copy the decoded
' replies into shared module state such as engineData, the version fields and dataAcquisitionPage.
' Each request begins with "P", "E", a command byte and a fourth byte that is the caller's sync
' value in ReadDataAcqPage and &H7C everywhere else; where a payload follows, the next two bytes
' hold its length. Some functions send through sendingUdpClient and read receivingUdpClient
' themselves, while others go through SendUdpData. Reads accept a reply only when it has one exact
' length, and a failed receive is replaced by a one-byte array so that this test fails. Every
' exchange is gated on ecuOnline, apart from ReadVersion when it is overridden, and what a
' function returns while offline differs from one function to the next.
Imports System.Net.Sockets
Imports System.Net

Partial Module frmEthernet


    '/////////////////////////////////////////////////////////////////
    '//  Ethernet Port Definition
    '/////////////////////////////////////////////////////////////////


    '/////////////////////////////////////////////////////////////////
    '//  Send a command to ecu to perform a dataAcq pass
    '// only send indexes 0 to 9, skip over 10 and 11
    '/////////////////////////////////////////////////////////////////
    ''' <summary>
    ''' Asks for one 256-byte logged page. Returns True only when a 264-byte reply arrives;
    ''' otherwise dataAcquisitionPage is left as it was. Nothing is sent while ecuOnline is False.
    ''' </summary>
    Public Function ReadDataAcqPage(ByVal page As Integer, ByVal sync As Byte) As Boolean
        Dim i As Integer
        Dim tempCount As Integer
        Dim dummy() As Byte = New Byte() {0}
        ' Ten bytes in all: a six-byte header whose length field says 4, then four page bytes.
        Dim Sending(9) As Byte
        Dim receiveBytes As Byte()

        ReadDataAcqPage = False

        Sending(0) = Asc("P")
        Sending(1) = Asc("E")
        Sending(2) = &HA1
        ' The caller's sync value goes in the slot that every other request here fills with &H7C.
        Sending(3) = sync
        Sending(4) = 0
        Sending(5) = 4 'payload bytes
        ' The page number is split into page \ 16 and the remainder. For page 37, highNibble is 2
        ' and lowNibble is 5, so bytes 6 and 7 carry 2 as two bytes, byte 8 is 0 and byte 9
        ' carries 5.
        Dim highNibble As UInt16 = page \ 16
        Sending(6) = HighByteUI(highNibble)
        Sending(7) = LowByteUI(highNibble)
        Dim lowNibble As UInt16 = page - (highNibble * 16)
        Sending(8) = 0
        Sending(9) = LowByteUI(lowNibble)

        'Send the UDP message
        If ecuOnline = True Then
            ' This request is sent directly rather than through SendUdpData, so the reply is read
            ' right here.
            sendingUdpClient.Send(Sending, Sending.Length)


            Try
                ' Receive blocks until a datagram arrives or the socket's receive timeout expires,
                ' and it overwrites myIpEndPoint with the sender's endpoint. Any exception swaps
                ' in the one-byte dummy, so the length test below fails instead of the error
                ' propagating.
                receiveBytes = receivingUdpClient.Receive(myIpEndPoint)
            Catch
                receiveBytes = dummy
                Debug.Print("ReadDataAcqPage Fail " & highNibble & " " & lowNibble)
            End Try


            ' A good reply is 264 bytes: a four-byte prefix, 256 data bytes copied from reply
            ' bytes 4 to 259, and four trailing bytes that are not read.
            If (receiveBytes.Length = 264) Then
                tempCount = 0
                ' tempCount always equals i here, so page byte i comes from reply byte i + 4.
                For i = 0 To 255
                    dataAcquisitionPage(tempCount) = receiveBytes(4 + i)
                    tempCount = tempCount + 1
                Next
                'got data
                ReadDataAcqPage = True
            End If


        End If 'ecuOnline
    End Function

    '/////////////////////////////////////////////////////////////////
    '//  Erases the entire data acq area in ram
    '/////////////////////////////////////////////////////////////////
    Public Function DataAcqErase() As Boolean
        Dim receiveBytes As Byte()
        Dim sending(5) As Byte

        If ecuOnline = True Then
            ' When offline, the function returns True without sending anything, so callers carry
            ' on as if the erase had succeeded.
            DataAcqErase = False 'assume bad

            sending(0) = Asc("P")
            sending(1) = Asc("E")
            sending(2) = &HA2
            sending(3) = &H7C
            sending(4) = 0
            sending(5) = 0

            'Send the UDP message
            receiveBytes = SendUdpData(sending, -1)

            ' Success depends only on the reply being exactly 6 bytes long; its contents are not
            ' inspected.
            If receiveBytes.Length = 6 Then
                DataAcqErase = True
            End If

        Else
            DataAcqErase = True
        End If
    End Function 'dataAcqErase

    '/////////////////////////////////////////////////////////////////
    '//  Do a bulk erase of ENTIRE flash
    '/////////////////////////////////////////////////////////////////
    Public Function DataAcqBulkErase() As Boolean

        Dim receiveBytes As Byte()

        Dim sending(5) As Byte

        If ecuOnline = True Then
            DataAcqBulkErase = False 'assume bad

            sending(0) = Asc("P")
            sending(1) = Asc("E")
            ' The frame is the same as DataAcqErase apart from the command byte, and success is
            ' judged by the same 6-byte length rule.
            sending(2) = &HA5
            sending(3) = &H7C
            sending(4) = 0
            sending(5) = 0

            'Send the UDP message
            receiveBytes = SendUdpData(sending, -1)

            If (receiveBytes.Length = 6) Then
                DataAcqBulkErase = True
            End If
        Else
            DataAcqBulkErase = True
        End If


    End Function 'dataAcqBulkErase

    '/////////////////////////////////////////////////////////////////
    '//  Turn data acq on / off
    '/////////////////////////////////////////////////////////////////
    Public Function DataAcqStartStop() As Boolean

        If ecuOnline = True Then
            DataAcqStartStop = False 'assume bad


            Dim receiveBytes As Byte()
            Dim Sending(5) As Byte


            Sending(0) = Asc("P")
            Sending(1) = Asc("E")
            Sending(2) = &HA4
            Sending(3) = &H7C
            Sending(4) = 0
            Sending(5) = 0


            'Send the UDP message
            If ecuOnline = True Then
                receiveBytes = SendUdpData(Sending, -1)
                ' Here the result is whatever CheckForOK decides about the reply, not a length
                ' test; offline returns True.
                DataAcqStartStop = CheckForOK(receiveBytes)
            End If
        Else
            DataAcqStartStop = True
        End If
    End Function 'dataAcqStartStop


    '/////////////////////////////////////////////////////////////////
    '//  Request dataAcq status from the ECU
    '//  returns true if request got through, false otherwise
    '/////////////////////////////////////////////////////////////////
    Public Function DataAcqStatus() As Boolean
        Dim receiveBytes As Byte()
        Dim Sending(5) As Byte

        ' Assigning &HFF to a Boolean converts it to True, so the function returns True while
        ' offline. dataAcquisitionSfmStatus keeps &HFF unless a 6-byte reply arrives, and
        ' dataAcquisitionEvent keeps its previous value in that case.
        DataAcqStatus = &HFF
        dataAcquisitionSfmStatus = &HFF
        If ecuOnline = True Then
            DataAcqStatus = False 'assume bad

            Sending(0) = Asc("P")
            Sending(1) = Asc("E")
            Sending(2) = &HA3
            Sending(3) = &H7C
            Sending(4) = 0
            Sending(5) = 0


            'Send the UDP message
            receiveBytes = SendUdpData(Sending, -1)

            If (receiveBytes.Length = 6) Then
                ' In the 6-byte reply, byte 5 is the event value and byte 4 is the status value.
                dataAcquisitionEvent = receiveBytes(5)
                dataAcquisitionSfmStatus = receiveBytes(4)
                DataAcqStatus = True
            End If
        End If
    End Function


    '/////////////////////////////////////////////////////////////////
    '//  Resests the engine data counters.  Some are reset at power on event.
    '//  Flag:
    '//    bit7 = OCD counter
    '//    bit6 = CP trim table reset
    '//    bit5 = KS trim table reset
    '/////////////////////////////////////////////////////////////////
    Public Function ResetEventCounters(ByVal flag As Byte) As Boolean
        Dim receiveBytes As Byte()
        ' Seven bytes: a header whose length field says 1, followed by the flag byte as the
        ' payload.
        Dim Sending(6) As Byte


        ' Unlike the erase and write functions, this one returns False when offline.
        ResetEventCounters = False 'assume bad

        Sending(0) = Asc("P")
        Sending(1) = Asc("E")
        Sending(2) = &H30
        Sending(3) = &H7C
        Sending(4) = 0
        Sending(5) = 1
        Sending(6) = flag

        'Send the UDP message
        If ecuOnline = True Then
            ' The receive socket's timeout is set before the exchange, and Socket.ReceiveTimeout
            ' stays in force for later receives on the same socket.
            receivingUdpClient.Client.ReceiveTimeout = ethernetTimeOutValue
            receiveBytes = SendUdpData(Sending, -1)

            ' Flag value 6 has its own success rule: reply byte 4 must be non-zero and byte 5 must
            ' equal 85. Every other flag value goes through CheckForOK. The VB And evaluates both
            ' sides, so both bytes are always read.
            If flag = 6 Then
                If receiveBytes(4) > 0 And receiveBytes(5) = 85 Then
                    ResetEventCounters = True
                Else
                    ResetEventCounters = False
                End If

            Else
                ResetEventCounters = CheckForOK(receiveBytes)
            End If


        End If

    End Function


    '/////////////////////////////////////////////////////////////////
    '// Read the event counters on the ECU
    '/////////////////////////////////////////////////////////////////
    Public Function ReadEventCounters() As Boolean
        Dim count As Integer
        Dim dummy() As Byte = New Byte() {0}
        Dim Sending(4) As Byte
        Dim receiveBytes As Byte()
        Dim tempCount As Integer

        ReadEventCounters = False 'assume bad



        Sending(0) = Asc("P")
        Sending(1) = Asc("E")
        Sending(2) = &H31
        Sending(3) = &H7C
        Sending(4) = 0


        'Send the UDP message
        If ecuOnline = True Then
            ' The same timeout is applied here because this function calls Receive itself.
            receivingUdpClient.Client.ReceiveTimeout = ethernetTimeOutValue
            sendingUdpClient.Send(Sending, Sending.Length)
            Try
                receiveBytes = receivingUdpClient.Receive(myIpEndPoint)
            Catch
                receiveBytes = dummy
            End Try

            ' The reply must be exactly 200 bytes. One-byte counters fill bytes 5 to 46 (10 + 8 +
            ' 8 + 16 = 42 bytes), then two-byte totals fill bytes 47 to 134 (44 pairs).
            tempCount = 5
            If (receiveBytes.Length = 200) Then
                For count = 0 To 9
                    engineData.digitalOutputOverCurrentCounter(count) = receiveBytes(tempCount)
                    tempCount = tempCount + 1
                Next
                For count = 0 To 7
                    engineData.injectorOverCurrentCounter(count) = receiveBytes(tempCount)
                    tempCount = tempCount + 1
                Next
                For count = 0 To 7
                    engineData.coilOverCurrentCounter(count) = receiveBytes(tempCount)
                    tempCount = tempCount + 1
                Next
                ' After this loop, tempCount is 47, which is the first byte of the two-byte
                ' totals.
                For count = 0 To 15
                    engineData.sensorOutOfRangeCounters(count) = receiveBytes(tempCount)
                    tempCount = tempCount + 1
                Next

                ' Each total is high byte first. For example, bytes 1 and 44 give 1 * 256 + 44 =
                ' 300. The sum is computed as Integer and tops out at 65535, which fits UInt16.
                For count = 0 To 9
                    engineData.digitalOutputOverCurrentCounterTotal(count) = CType(receiveBytes(tempCount) * 256 + receiveBytes(tempCount + 1), UInt16)
                    tempCount = tempCount + 2
                Next
                For count = 0 To 7
                    engineData.injectorOverCurrentCounterTotal(count) = CType(receiveBytes(tempCount) * 256 + receiveBytes(tempCount + 1), UInt16)
                    tempCount = tempCount + 2
                Next
                For count = 0 To 7
                    engineData.coilOverCurrentCounterTotal(count) = CType(receiveBytes(tempCount) * 256 + receiveBytes(tempCount + 1), UInt16)
                    tempCount = tempCount + 2
                Next
                For count = 0 To 15
                    engineData.sensorOutOfRangeCountersTotal(count) = CType(receiveBytes(tempCount) * 256 + receiveBytes(tempCount + 1), UInt16)
                    tempCount = tempCount + 2
                Next
                ' After the two clipped totals, tempCount is 135.
                For count = 0 To 1
                    engineData.coilInjectorClippedCounterTotal(count) = CType(receiveBytes(tempCount) * 256 + receiveBytes(tempCount + 1), UInt16)
                    tempCount = tempCount + 2
                Next

                'sub total is here if exists
                tempCount = 147
                ' Resetting tempCount to 147 skips reply bytes 135 to 146. Everything from here on
                ' is read at fixed offsets, starting with the power-on count at bytes 147 and 148.
                engineData.powerOnCounter = CType(receiveBytes(tempCount) * 256 + receiveBytes(tempCount + 1), UInt16)
                ' The eight running counters are single bytes at reply bytes 149 to 156.
                engineData.runningCounter(0) = receiveBytes(149)
                engineData.runningCounter(1) = receiveBytes(150)
                engineData.runningCounter(2) = receiveBytes(151)
                engineData.runningCounter(3) = receiveBytes(152)

                engineData.runningCounter(4) = receiveBytes(153)
                engineData.runningCounter(5) = receiveBytes(154)
                engineData.runningCounter(6) = receiveBytes(155)
                engineData.runningCounter(7) = receiveBytes(156)

                ' The remaining fields sit at fixed offsets that end at byte 166, and reply bytes
                ' 167 to 199 are not read.
                engineData.stuckInjectorCounter = CType(receiveBytes(157) * 256 + receiveBytes(158), UInt16)
                engineData.coilInjectorClippedCounter(0) = receiveBytes(159)
                engineData.coilInjectorClippedCounter(1) = receiveBytes(160)

                engineData.allReadyOnInjectorCounter = CType(receiveBytes(161) * 256 + receiveBytes(162), UInt16)
                engineData.allReadyOnCoilCounter = CType(receiveBytes(163) * 256 + receiveBytes(164), UInt16)

                engineData.stuckCoilCounter = CType(receiveBytes(165) * 256 + receiveBytes(166), UInt16)
                ReadEventCounters = True
            End If
        End If


    End Function

    '/////////////////////////////////////////////////////////////////
    '// Sends the UDP request that requests the version data from the ECU
    '/////////////////////////////////////////////////////////////////
    Public Function ReadVersion(Optional ByVal overRideOnlineFlag As Object = True) As Boolean
        ' A five-byte request with no length field and no payload.
        Dim Sending(4) As Byte
        Dim receiveBytes As Byte()
        Dim dummy() As Byte = New Byte() {0}
        Dim tempStringArray() As String

        ReadVersion = False 'assume bad


        Sending(0) = Asc("P")
        Sending(1) = Asc("E")
        Sending(2) = &H11
        Sending(3) = &H7C
        Sending(4) = 0

        ' overRideOnlineFlag defaults to True, so a plain ReadVersion() sends even while offline,
        ' and only ReadVersion(False) respects ecuOnline. Comparing the Object to True uses
        ' late-bound conversion.
        If ecuOnline = True Or overRideOnlineFlag = True Then
            'Send the UDP message
            sendingUdpClient.Send(Sending, Sending.Length)

            Try
                receiveBytes = receivingUdpClient.Receive(myIpEndPoint)
            Catch
                receiveBytes = dummy
            End Try


            ' The reply must be 64 bytes. The hardware id is at byte 5, p1 is at bytes 6 to 8, p2
            ' is at bytes 9 to 11, the p2 sub-build comes before the p1 sub-build at bytes 12 and
            ' 13, and the p1 boot version is at bytes 14 to 16.
            If (receiveBytes.Length = 64) Then
                hardwareId = receiveBytes(5)
                p1VersionMajor = receiveBytes(6)
                p1VersionMinor = receiveBytes(7)
                p1VersionBuild = receiveBytes(8)
                p2VersionMajor = receiveBytes(9)
                p2VersionMinor = receiveBytes(10)
                p2VersionBuild = receiveBytes(11)
                p2VersionBuildSub = receiveBytes(12)
                p1VersionBuildSub = receiveBytes(13)
                p1BootVersionMajor = receiveBytes(14)
                p1BootVersionMinor = receiveBytes(15)
                p1BootVersionBuild = receiveBytes(16)

                If p1VersionBuildSub = 0 Then
                    ReDim tempStringArray(4)
                    tempStringArray(0) = p1VersionMajor
                    tempStringArray(1) = "."
                    tempStringArray(2) = padZeros(p1VersionMinor, 2)
                    tempStringArray(3) = "."
                    tempStringArray(4) = padZeros(p1VersionBuild, 2)
                    p1VersionString = String.Concat(tempStringArray)
                Else
                    ReDim tempStringArray(6)
                    tempStringArray(0) = p1VersionMajor
                    tempStringArray(1) = "."
                    tempStringArray(2) = padZeros(p1VersionMinor, 2)
                    tempStringArray(3) = "."
                    tempStringArray(4) = padZeros(p1VersionBuild, 2)
                    tempStringArray(5) = "."
                    tempStringArray(6) = padZeros(p1VersionBuildSub, 2)
                    p1VersionString = String.Concat(tempStringArray)
                End If


                If p2VersionBuildSub = 0 Then
                    ReDim tempStringArray(4)
                    tempStringArray(0) = p2VersionMajor
                    tempStringArray(1) = "."
                    tempStringArray(2) = padZeros(p2VersionMinor, 2)
                    tempStringArray(3) = "."
                    tempStringArray(4) = padZeros(p2VersionBuild, 2)
                    p2VersionString = String.Concat(tempStringArray)
                Else
                    ReDim tempStringArray(6)
                    tempStringArray(0) = p2VersionMajor
                    tempStringArray(1) = "."
                    tempStringArray(2) = padZeros(p2VersionMinor, 2)
                    tempStringArray(3) = "."
                    tempStringArray(4) = padZeros(p2VersionBuild, 2)
                    tempStringArray(5) = "."
                    tempStringArray(6) = padZeros(p2VersionBuildSub, 2)
                    p2VersionString = String.Concat(tempStringArray)
                End If
                ' The boot version string always has exactly three parts and never includes a
                ' sub-build.
                ReDim tempStringArray(4)
                tempStringArray(0) = p1BootVersionMajor
                tempStringArray(1) = "."
                tempStringArray(2) = padZeros(p1BootVersionMinor, 2)
                tempStringArray(3) = "."
                tempStringArray(4) = padZeros(p1BootVersionBuild, 2)
                p1BootVersionString = String.Concat(tempStringArray)
                ReadVersion = True
            Else
                hardwareId = 255
                p1VersionMajor = 0
                p1VersionMinor = 0
                p1VersionBuild = 0
                p2VersionMajor = 0
                p2VersionMinor = 0
                p2VersionBuild = 0
                p2VersionBuildSub = 0
                p1VersionBuildSub = 0
                p1VersionString = "0.00.00.00"
                p2VersionString = "0.00.00.00"
            End If
        End If 'ecuOnline
    End Function

    ''' <summary>
    ''' Turns a byte into decimal text with leading zeros up to length characters. For example, 7
    ''' with length 2 gives "07", and 123 with length 2 stays "123".
    ''' </summary>
    Public Function padZeros(ByVal num As Byte, ByVal length As Integer) As String

        Dim testString As String
        Dim i As Integer

        ' Format with "F0" gives whole-number text with no decimal places.
        testString = Format(num, "F0")

        ' The loop runs length − Len times, which is zero times when the text is already long
        ' enough, so nothing is ever trimmed.
        For i = CType(Len(testString) + 1, Integer) To length
            testString = "0" & testString
        Next
        padZeros = testString

    End Function

    '/////////////////////////////////////////////////////////////////
    '// Read the peak and hold tables
    '/////////////////////////////////////////////////////////////////
    Public Function ReadPeakAndHold() As Boolean
        Dim Sending(4) As Byte
        Dim receiveBytes As Byte()

        Dim dummy() As Byte = New Byte() {0}
        Dim tempCount As Integer
        Dim i As Integer

        ReadPeakAndHold = False



        Sending(0) = Asc("P")
        Sending(1) = Asc("E")
        Sending(2) = &H3C
        Sending(3) = &H7C
        Sending(4) = 0

        'Send the UDP message
        If ecuOnline = True Then
            sendingUdpClient.Send(Sending, Sending.Length)
            Try
                receiveBytes = receivingUdpClient.Receive(myIpEndPoint)
            Catch
                receiveBytes = dummy
            End Try
            ' The reply must be 64 bytes. The adaptive-enable flag is at byte 5, and eight
            ' six-byte channel groups follow from byte 6.
            If (receiveBytes.Length = 64) Then
                tempCount = 5
                engineData.peakAndHoldAdaptiveEnable = receiveBytes(tempCount)
                tempCount = tempCount + 1
                ' Channel i starts at byte 6 + 6i and holds duty, delay and flyback, each high
                ' byte first. Channel 2, for example, spans bytes 18 to 23.
                For i = 0 To 7
                    engineData.peakAndHoldDuty(i) = CType(receiveBytes(tempCount) * 256 + receiveBytes(tempCount + 1), UInt16)
                    engineData.peakAndHoldDelay(i) = CType(receiveBytes(tempCount + 2) * 256 + receiveBytes(tempCount + 3), UInt16)
                    engineData.peakAndHoldFlyback(i) = CType(receiveBytes(tempCount + 4) * 256 + receiveBytes(tempCount + 5), UInt16)
                    tempCount = tempCount + 6
                Next
                ReadPeakAndHold = True
            End If
        End If 'ecuOnline
    End Function
    '/////////////////////////////////////////////////////////////////
    '// Read the peak and hold tables
    '/////////////////////////////////////////////////////////////////
    Public Function ReadPeakAndHoldShort() As Boolean
        ' Sends the same &H3C request and expects the same 64-byte reply as ReadPeakAndHold, but
        ' stores only the duty and delay values.
        Dim Sending(4) As Byte
        Dim receiveBytes As Byte()

        Dim dummy() As Byte = New Byte() {0}
        Dim tempCount As Integer
        Dim i As Integer

        ReadPeakAndHoldShort = False


        Sending(0) = Asc("P")
        Sending(1) = Asc("E")
        Sending(2) = &H3C
        Sending(3) = &H7C
        Sending(4) = 0

        'Send the UDP message
        If ecuOnline = True Then
            sendingUdpClient.Send(Sending, Sending.Length)
            Try
                receiveBytes = receivingUdpClient.Receive(myIpEndPoint)
            Catch
                receiveBytes = dummy
            End Try
            If (receiveBytes.Length = 64) Then
                tempCount = 5

                ' The adaptive-enable byte is stepped over without being stored, so engineData
                ' keeps its previous value.
                tempCount = tempCount + 1
                For i = 0 To 7
                    engineData.peakAndHoldDuty(i) = CType(receiveBytes(tempCount) * 256 + receiveBytes(tempCount + 1), UInt16)
                    engineData.peakAndHoldDelay(i) = CType(receiveBytes(tempCount + 2) * 256 + receiveBytes(tempCount + 3), UInt16)
                    ' The index still moves by 6 per channel even though only 4 bytes are read,
                    ' which keeps channel i aligned at byte 6 + 6i. The flyback values are left as
                    ' they were.
                    tempCount = tempCount + 6
                Next
                ReadPeakAndHoldShort = True
            End If
        End If
    End Function
    '/////////////////////////////////////////////////////////////////
    '// Write the peak and hold tables to the ECU
    '/////////////////////////////////////////////////////////////////
    Public Function WritePeakAndHold() As Boolean

        Dim tempUI16 As UInt16
        Dim tempCount As Integer
        Dim i As Integer
        Dim Sending() As Byte
        Dim receiveBytes() As Byte


        If ecuOnline = True Then
            ' The header's length field says 64, and ReDim Sending(70) makes a 71-byte frame whose
            ' unused bytes stay zero.
            tempUI16 = 64
            ReDim Sending(tempUI16 + 6)

            Sending(0) = Asc("P")
            Sending(1) = Asc("E")
            Sending(2) = &H27
            Sending(3) = &H7C
            Sending(4) = HighByteUI(tempUI16)
            Sending(5) = LowByteUI(tempUI16)

            ' Each field is one byte later than where ReadPeakAndHold reads it: enable moves from
            ' reply byte 5 to frame byte 6, and channel i moves from 6 + 6i to 7 + 6i, in the same
            ' duty, delay, flyback order, high byte first.
            Sending(6) = engineData.peakAndHoldAdaptiveEnable
            tempCount = 7

            For i = 0 To 7
                Sending(tempCount) = HighByteUI(engineData.peakAndHoldDuty(i))
                Sending(tempCount + 1) = LowByteUI(engineData.peakAndHoldDuty(i))
                Sending(tempCount + 2) = HighByteUI(engineData.peakAndHoldDelay(i))
                Sending(tempCount + 3) = LowByteUI(engineData.peakAndHoldDelay(i))
                Sending(tempCount + 4) = HighByteUI(engineData.peakAndHoldFlyback(i))
                Sending(tempCount + 5) = LowByteUI(engineData.peakAndHoldFlyback(i))
                tempCount = tempCount + 6
            Next
            ' After the eight channels, tempCount is 55, so 170 is written at byte 55 and bytes 56
            ' to 70 remain zero.
            Sending(tempCount) = 170

            receiveBytes = SendUdpData(Sending, -1)

            WritePeakAndHold = CheckForOK(receiveBytes)
        Else
            ' When offline, nothing is sent and the function reports success.
            WritePeakAndHold = True
        End If

    End Function


    '//////////////////////////////////////////////////////////////
    '//  Read basic mode data
    '//////////////////////////////////////////////////////////////
    Public Function ReadBasicMode() As Boolean
        Dim i As Integer
        Dim tempCount As Integer

        Dim Sending(4) As Byte
        Dim receiveBytes As Byte()

        Dim dummy() As Byte = New Byte() {0}
        ReadBasicMode = False 'assume bad


        Sending(0) = Asc("P")
        Sending(1) = Asc("E")
        Sending(2) = &H3D
        Sending(3) = &H7C
        Sending(4) = 0

        'Send the UDP message
        If ecuOnline = True Then
            sendingUdpClient.Send(Sending, Sending.Length)
            Try
                receiveBytes = receivingUdpClient.Receive(myIpEndPoint)
            Catch
                receiveBytes = dummy
            End Try
            ' The reply must be 64 bytes. Enable is at byte 5, the rev-limit bump at byte 6, three
            ' fuel values at bytes 7 to 12, three ignition values at bytes 13 to 18, and the idle
            ' adder at bytes 19 and 20.
            If receiveBytes.Length = 64 Then
                engineData.basicModeEnable = receiveBytes(5)
                engineData.basicModeRevLimitBump = receiveBytes(6)

                ' Each two-byte field is passed through SignedIntConversion as a (first byte,
                ' second byte) pair.
                engineData.basicModeFuelArray(0) = SignedIntConversion(receiveBytes(7), receiveBytes(8))
                engineData.basicModeFuelArray(1) = SignedIntConversion(receiveBytes(9), receiveBytes(10))
                engineData.basicModeFuelArray(2) = SignedIntConversion(receiveBytes(11), receiveBytes(12))

                engineData.basicModeIgnitionArray(0) = SignedIntConversion(receiveBytes(13), receiveBytes(14))
                engineData.basicModeIgnitionArray(1) = SignedIntConversion(receiveBytes(15), receiveBytes(16))
                engineData.basicModeIgnitionArray(2) = SignedIntConversion(receiveBytes(17), receiveBytes(18))

                engineData.basicModeIdleRpmAdder = SignedIntConversion(receiveBytes(19), receiveBytes(20))

                ' The number of password bytes read from byte 21 onward is set by the size of
                ' engineData.basicModePassword, so 21 + UBound must stay at 63 or below to remain
                ' inside the reply.
                For i = 0 To UBound(engineData.basicModePassword)
                    engineData.basicModePassword(i) = receiveBytes(21 + i)
                Next
                ReadBasicMode = True


            End If
        End If
    End Function

    '//////////////////////////////////////////////////////////////
    '//  Write basic mode data
    '//////////////////////////////////////////////////////////////
    Public Function WriteBasicMode() As Boolean
        Dim tempUI16 As UInt16

        Dim receiveBytes As Byte()

        If ecuOnline = True Then

            tempUI16 = 64


            ' Like WritePeakAndHold, this builds a 71-byte frame whose header length field says
            ' 64.
            Dim Sending(tempUI16 + 6) As Byte

            Sending(0) = Asc("P")
            Sending(1) = Asc("E")
            Sending(2) = &H28
            Sending(3) = &H7C
            Sending(4) = HighByteUI(tempUI16)
            Sending(5) = LowByteUI(tempUI16)

            ' Each field is placed one byte later than ReadBasicMode reads it: enable moves from 5
            ' to 6, and the signed pairs occupy bytes 8 to 21. The password is not sent.
            Sending(6) = engineData.basicModeEnable
            Sending(7) = engineData.basicModeRevLimitBump

            Sending(8) = HighByteSI(engineData.basicModeFuelArray(0))
            Sending(9) = LowbyteSI(engineData.basicModeFuelArray(0))

            Sending(10) = HighByteSI(engineData.basicModeFuelArray(1))
            Sending(11) = LowbyteSI(engineData.basicModeFuelArray(1))

            Sending(12) = HighByteSI(engineData.basicModeFuelArray(2))
            Sending(13) = LowbyteSI(engineData.basicModeFuelArray(2))

            Sending(14) = HighByteSI(engineData.basicModeIgnitionArray(0))
            Sending(15) = LowbyteSI(engineData.basicModeIgnitionArray(0))

            Sending(16) = HighByteSI(engineData.basicModeIgnitionArray(1))
            Sending(17) = LowbyteSI(engineData.basicModeIgnitionArray(1))

            Sending(18) = HighByteSI(engineData.basicModeIgnitionArray(2))
            Sending(19) = LowbyteSI(engineData.basicModeIgnitionArray(2))

            Sending(20) = HighByteSI(engineData.basicModeIdleRpmAdder)
            Sending(21) = LowbyteSI(engineData.basicModeIdleRpmAdder)
            ' 170 follows the idle adder at byte 22, and bytes 23 to 70 are left zero.
            Sending(22) = CType(170, Byte)
            'Send the UDP message

            receiveBytes = SendUdpData(Sending, -1)

            WriteBasicMode = CheckForOK(receiveBytes)
        Else
            WriteBasicMode = True
        End If
    End Function

    '/////////////////////////////////////////////////////////////////
    '// Read the 16X32 control table and all the piecewise Linear stuff.
    '/////////////////////////////////////////////////////////////////
    Public Function ReadPwm(ByVal index As Byte) As Boolean
        'enable
        'xAxis
        'yAxis
        'arr[16]
        'arr[16]
        'arr[16]
        'arr[16]
        'arr2[16][32]
        'closed loop
        'max pwm
        'min pwm
        'gainP
        'gainI
        'gainD

        Dim index1 As Integer
        Dim tempCount As Integer
        Dim i As Integer
        Dim j As Integer

        Dim Sending(6) As Byte
        Dim receiveBytes As Byte()

        Dim dummy() As Byte = New Byte() {0}
        ReadPwm = False 'assume bad


        Sending(0) = Asc("P")
        Sending(1) = Asc("E")
        Sending(2) = &H3E
        Sending(3) = &H7C
        Sending(4) = 0
        Sending(5) = 1
        ' The channel index is the single payload byte, which is why the length field says 1.
        Sending(6) = index

        'Send the UDP message
        If ecuOnline = True Then
            sendingUdpClient.Send(Sending, Sending.Length)

            Try
                receiveBytes = receivingUdpClient.Receive(myIpEndPoint)
            Catch
                receiveBytes = dummy
            End Try
            ' Only a reply of exactly 200 bytes is decoded.
            If receiveBytes.Length = 200 Then
                ' An index beyond the engineData.pwm array returns False even though a reply
                ' arrived. Because index is a Byte, it can never be negative.
                If index <= UBound(engineData.pwm) Then

                    index1 = index
                    ' Unlike the other replies in this module, fields here start at byte 4:
                    ' enable, then the x type and y type at bytes 5 and 6.
                    engineData.pwm(index1).enable = receiveBytes(4)
                    engineData.pwm(index1).xType = receiveBytes(5)
                    engineData.pwm(index1).yType = receiveBytes(6)

                    tempCount = 7
                    ' From byte 7, the x and y axis values are interleaved at four bytes per
                    ' entry. yArray is indexed by xArray's upper bound, so it must be at least as
                    ' long as xArray.
                    For i = 0 To UBound(engineData.pwm(index1).xArray)
                        engineData.pwm(index1).xArray(i) = SignedIntConversion(receiveBytes(tempCount), receiveBytes(tempCount + 1))
                        engineData.pwm(index1).yArray(i) = SignedIntConversion(receiveBytes(tempCount + 2), receiveBytes(tempCount + 3))
                        tempCount = tempCount + 4
                    Next

                    ' Both loops are bounded by xArray, so the table is read as n rows of n
                    ' one-byte cells, row j first. Afterwards, tempCount is 7 + 4n + n², where n
                    ' is the number of xArray entries.
                    For j = 0 To UBound(engineData.pwm(index1).xArray)
                        For i = 0 To UBound(engineData.pwm(index1).xArray)

                            engineData.pwm(index1).array(j, i) = receiveBytes(tempCount)
                            tempCount = tempCount + 1

                        Next i

                    Next j

                    ' The 31 settings bytes sit at tempCount + 0 to tempCount + 30. With n = 8,
                    ' for instance, tempCount is 103 and the last byte read is 133, which is
                    ' inside the 200-byte reply.
                    engineData.pwm(index1).closedLoopFlag = receiveBytes(tempCount)
                    engineData.pwm(index1).closedLoopType = receiveBytes(tempCount + 1)
                    engineData.pwm(index1).maxPwm = receiveBytes(tempCount + 2)
                    engineData.pwm(index1).minPwm = receiveBytes(tempCount + 3)
                    engineData.pwm(index1).gainP = SignedIntConversion(receiveBytes(tempCount + 4), receiveBytes(tempCount + 5))
                    engineData.pwm(index1).gainI = SignedIntConversion(receiveBytes(tempCount + 6), receiveBytes(tempCount + 7))
                    engineData.pwm(index1).gainD = SignedIntConversion(receiveBytes(tempCount + 8), receiveBytes(tempCount + 9))

                    engineData.pwm(index1).armChannel = receiveBytes(tempCount + 10)
                    engineData.pwm(index1).armCondition = receiveBytes(tempCount + 11)
                    engineData.pwm(index1).armValue = SignedIntConversion(receiveBytes(tempCount + 12), receiveBytes(tempCount + 13))

                    engineData.pwm(index1).startChannel = receiveBytes(tempCount + 14)
                    engineData.pwm(index1).startCondition = receiveBytes(tempCount + 15)
                    engineData.pwm(index1).startValue = SignedIntConversion(receiveBytes(tempCount + 16), receiveBytes(tempCount + 17))

                    engineData.pwm(index1).deadBand = SignedIntConversion(receiveBytes(tempCount + 18), receiveBytes(tempCount + 19))

                    engineData.pwm(index1).filter = receiveBytes(tempCount + 20)

                    engineData.pwm(index1).direction = receiveBytes(tempCount + 21)


                    engineData.pwm(index1).feedForwardRefArray(0) = receiveBytes(tempCount + 22)

                    engineData.pwm(index1).feedForwardRefArray(1) = receiveBytes(tempCount + 23)
                    engineData.pwm(index1).feedForwardRefArray(2) = receiveBytes(tempCount + 24)
                    engineData.pwm(index1).feedForwardRefArray(3) = receiveBytes(tempCount + 25)

                    engineData.pwm(index1).feedForwardPwmArray(0) = receiveBytes(tempCount + 26)
                    engineData.pwm(index1).feedForwardPwmArray(1) = receiveBytes(tempCount + 27)
                    engineData.pwm(index1).feedForwardPwmArray(2) = receiveBytes(tempCount + 28)
                    engineData.pwm(index1).feedForwardPwmArray(3) = receiveBytes(tempCount + 29)
                    engineData.pwm(index1).disableValue = receiveBytes(tempCount + 30)

                    ReadPwm = True
                End If
            End If
        End If


    End Function

End Module
