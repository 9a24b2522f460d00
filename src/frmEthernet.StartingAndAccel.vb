' Exchanges engine-configuration blocks with an ECU over UDP, each framed by a four-byte ASCII
' command header ('P', 'E', a command byte, '|'). The write functions pack shared module state
' (engineData, dataExpander, the slider values) into a zero-filled buffer, send it through
' SendUdpData, and return CheckForOK's verdict on the reply. The read functions send a short
' request straight on sendingUdpClient, block on receivingUdpClient, and unpack into the same
' shared state only when the reply has exactly the expected length. For data that has both a read
' and a write here, both walk the fields in the same order, so adding or moving a field means
' changing both sides together. With Option Strict Off, values are narrowed to Byte implicitly,
' and a value that does not fit raises OverflowException at run time.
Option Strict Off
Option Explicit On

Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' Every function is Public and works on module-level state such as ecuOnline, dataChangedFlag,
''' engineData and the UDP clients, so callers see the results through that state rather than
''' through return values.
''' </summary>
Module frmEthernet



#Region "ethernetDataExpander"
    ''' <summary>
    ''' Sends the whole dataExpander table to the ECU as a 'PET|' packet, returning True when
    ''' offline and otherwise whatever CheckForOK makes of the reply.
    ''' </summary>
    Public Function WriteDataExpander() As Boolean

        Dim index As Integer
        Dim length As UInt16
        Dim readBuffer() As Byte
        Dim q As Integer

        Dim r As Integer
        Dim t As Integer
        Dim u As Integer

        If ecuOnline Then
            dataChangedFlag = True             'mark flag to save to recover file
            '***build write config to 'PET|' packet
            length = 200      'length of packet (total-6)
            ' With an upper bound of length + 6 = 206, the buffer holds 207 zero-initialised
            ' bytes, so the entries' combined bytes must fit in indices 6 to 206 (201 bytes) or
            ' the copy raises IndexOutOfRangeException; any unused tail is sent as zeros.
            Dim writeBuffer(length + 6) As Byte
            '***make packet header
            writeBuffer(0) = 80 '0x50      'P
            writeBuffer(1) = 69 '0x45      'E
            writeBuffer(2) = 84 '0x54      'T
            writeBuffer(3) = Asc("|") '0x7c
            ' Two-byte values go high byte first, matching how the read functions rebuild them as
            ' first * 256 + second; for 200 that is 0 then 200.
            writeBuffer(4) = HighByteUI(length)
            writeBuffer(5) = LowByteUI(length)
            index = 6
            '***end packet header
            For q = 0 To UBound(dataExpander) Step 1
                ' Entries go out in array order, each as name bytes, then scale bytes, then offset
                ' bytes, the same order ReadDataExpander uses to split the reply.
                For r = 0 To UBound(dataExpander(q).nameArray) Step 1
                    ' Only the raw byte arrays are sent, never nameString, scaleValue or
                    ' offsetValue, so a change made to a decoded value is not transmitted unless
                    ' its byte array is updated first.
                    writeBuffer(index) = dataExpander(q).nameArray(r)
                    index = index + 1
                Next r
                For t = 0 To UBound(dataExpander(q).scaleArray) Step 1
                    writeBuffer(index) = dataExpander(q).scaleArray(t)
                    index = index + 1
                Next t
                For u = 0 To UBound(dataExpander(q).offsetArray) Step 1
                    writeBuffer(index) = dataExpander(q).offsetArray(u)
                    index = index + 1
                Next u
            Next q
            ' dataChangedFlag was set before this send, so it stays set even when the ECU does not
            ' acknowledge.
            readBuffer = SendUdpData(writeBuffer, -1)
            WriteDataExpander = CheckForOK(readBuffer)
        Else
            ' When offline nothing is sent and success is reported, so callers can save settings
            ' without a connection.
            WriteDataExpander = True
        End If
    End Function

    ''' <summary>
    ''' Requests the data expander table with 'PEA|' and, on a 250-byte reply, refills each entry's
    ''' raw arrays and their decoded values in place.
    ''' </summary>
    Public Function ReadDataExpander() As Boolean

        '***read data expander config packet from ecu
        Dim readBuffer() As Byte
        ' The request is six bytes: the header plus two zero length bytes, since it carries no
        ' payload.
        Dim sendBuffer(5) As Byte
        Dim errorBuffer(0) As Byte
        Dim index As Integer
        Dim indexRead As Integer               'next location in receive array
        Dim outerIndex As Integer
        Dim innerIndex As Integer

        Dim s As Integer
        Dim t As Integer
        Dim u As Integer
        Dim v As Integer
        Dim w As Integer
        Dim x As Integer

        Dim myStatus As Boolean

        myStatus = False
        '***build send config request 'PEA|' packet
        sendBuffer(0) = 80    'P
        sendBuffer(1) = 69    'E
        sendBuffer(2) = 65    'A
        sendBuffer(3) = 124  '|
        sendBuffer(4) = 0
        sendBuffer(5) = 0
        '***end send request 'PEA|' packet

        If ecuOnline Then
            ' Send sits outside the Try, so a send failure propagates to the caller; only Receive
            ' failures are absorbed.
            sendingUdpClient.Send(sendBuffer, sendBuffer.Length)
            Try
                ' Receive blocks until a datagram arrives or the client's timeout fires, and
                ' overwrites myIpEndPoint, passed by reference, with the sender's endpoint.
                readBuffer = receivingUdpClient.Receive(myIpEndPoint)
            Catch ex As Exception
                ' Substituting a one-byte buffer makes the length check below fail, so a timeout
                ' leaves dataExpander untouched and returns False.
                readBuffer = errorBuffer
            End Try
            ' Parsing of this reply starts at offset 4, whereas the other replies in this module
            ' are parsed from offset 5.
            indexRead = 4
            ' Any other length is ignored completely; on a match, the entries' total bytes must
            ' fit between offset 4 and 249.
            If readBuffer.Length = 250 Then
                For q As Integer = 0 To UBound(dataExpander) Step 1
                    For r As Integer = 0 To UBound(dataExpander(q).nameArray) Step 1
                        dataExpander(q).nameArray(r) = readBuffer(indexRead)
                        indexRead = indexRead + 1
                    Next r
                    ' Each decoded value is rebuilt right after its array is filled, keeping
                    ' nameString, scaleValue and offsetValue in step with the raw bytes that
                    ' WriteDataExpander sends.
                    dataExpander(q).nameString = ByteArrayToString(dataExpander(q).nameArray)
                    For t = 0 To UBound(dataExpander(q).scaleArray) Step 1
                        dataExpander(q).scaleArray(t) = readBuffer(indexRead)
                        indexRead = indexRead + 1
                    Next t
                    dataExpander(q).scaleValue = ByteArrayToSingle(dataExpander(q).scaleArray)
                    For u = 0 To UBound(dataExpander(q).offsetArray) Step 1
                        dataExpander(q).offsetArray(u) = readBuffer(indexRead)
                        indexRead = indexRead + 1
                    Next u
                    dataExpander(q).offsetValue = ByteArrayToSingle(dataExpander(q).offsetArray)
                    ' Success is only set inside the loop, so an empty dataExpander (UBound of -1)
                    ' returns False even after a correct 250-byte reply.
                    myStatus = True
                Next q
            End If
        End If

        ' Unlike the writes, an offline call reports False because nothing was read.
        ReadDataExpander = myStatus
    End Function

#End Region

#Region "ethernetIgnitionComp"

    ''' <summary>
    ''' Sends the fuel and ignition slider compensations as a 'PEU|' packet; unlike the other writes
    ''' here it does not set dataChangedFlag.
    ''' </summary>
    Public Function WriteSliderComp() As Boolean

        Dim index As Integer
        Dim length As UInt16
        Dim readBuffer() As Byte

        If ecuOnline Then
            '***build write config to 'PEU|' packet
            length = 4      'length of packet (total-6)
            ' Length 4 gives an upper bound of 10, so 11 bytes: header at 0 to 5, the two values
            ' at 6 to 9, and byte 10 left zero.
            Dim writeBuffer(length + 6) As Byte
            '***make packet header
            writeBuffer(0) = 80 '0x50      'P
            writeBuffer(1) = 69 '0x45      'E
            writeBuffer(2) = 85 '0x55      'U
            writeBuffer(3) = Asc("|") '0x7c
            writeBuffer(4) = HighByteUI(length)
            writeBuffer(5) = LowByteUI(length)
            '***end packet header
            writeBuffer(6) = HighByteSI(sliderFuelComp)
            ' Each slider value is sent as a signed 16-bit pair, high byte at the even offset.
            writeBuffer(7) = LowbyteSI(sliderFuelComp)
            writeBuffer(8) = HighByteSI(sliderIgnitionComp)
            writeBuffer(9) = LowbyteSI(sliderIgnitionComp)
            readBuffer = SendUdpData(writeBuffer, -1)
            WriteSliderComp = CheckForOK(readBuffer)
        Else
            ' Offline, nothing is sent and success is reported.
            WriteSliderComp = True
        End If

    End Function

#End Region

#Region "ethernetStarting"

    ''' <summary>
    ''' Packs the starting settings into a 207-byte 'PEV|' packet: 13 bytes of scalars from offset
    ''' 6, then seven tables from offset 19, with the remainder sent as zeros.
    ''' </summary>
    Public Function WriteStarting() As Boolean

        Dim index As Integer
        Dim length As UInt16
        Dim readBuffer() As Byte

        Dim q As Integer
        Dim r As Integer
        Dim s As Integer
        Dim t As Integer
        Dim u As Integer
        Dim v As Integer
        Dim w As Integer
        Dim x As Integer


        If ecuOnline Then
            ' The flag is raised before sending, so it is set whether or not CheckForOK later
            ' succeeds.
            dataChangedFlag = True
            '***build write config to 'PEV|' packet
            length = 200      'length of packet (total-6)
            Dim writeBuffer(length + 6) As Byte
            '***make packet header
            writeBuffer(0) = 80 '0x50      'P
            writeBuffer(1) = 69 '0x45      'E
            writeBuffer(2) = 86 '0x56      'V
            writeBuffer(3) = Asc("|") '0x7c
            writeBuffer(4) = HighByteUI(length)
            writeBuffer(5) = LowByteUI(length)
            index = 6
            '***write config data to packet
            writeBuffer(index) = engineData.ignitionCompStartingEnable
            ' Scalar fields sit at offsets 6 to 18; single-byte fields such as the enable flag are
            ' narrowed to Byte implicitly and raise OverflowException above 255.
            writeBuffer(index + 1) = HighByteUI(engineData.startingIgnitionRpm)
            writeBuffer(index + 2) = LowByteUI(engineData.startingIgnitionRpm)
            writeBuffer(index + 3) = HighByteSI(engineData.startingIgnitionAngle)
            writeBuffer(index + 4) = LowbyteSI(engineData.startingIgnitionAngle)
            writeBuffer(index + 5) = engineData.fuelCompStartingEnable
            writeBuffer(index + 6) = HighByteUI(engineData.startingFuelRpm)
            writeBuffer(index + 7) = LowByteUI(engineData.startingFuelRpm)
            writeBuffer(index + 8) = engineData.startingFuelTempType

            writeBuffer(index + 9) = HighByteUI(engineData.startingIgnitionCycles)
            writeBuffer(index + 10) = LowByteUI(engineData.startingIgnitionCycles)
            writeBuffer(index + 11) = engineData.startingIgnitionFireOnToothEdgeFlag
            writeBuffer(index + 12) = engineData.startingFuelPrimingType
            ' 6 + 13 = 19, the first table offset.
            index = index + 13  'next free location in send array
            '***end packet header
            '***populate settings tables
            For q = 0 To 7 Step 1
                ' Table offsets in this packet: temperature 19 to 34, before 35 to 66, after 67 to
                ' 82, delay 83 to 98, decay 99 to 114, time 115 to 118, priming 119 to 134.
                writeBuffer(index) = HighByteSI(engineData.startingFuelTempArray(q))
                writeBuffer(index + 1) = LowbyteSI(engineData.startingFuelTempArray(q))
                index = index + 2
            Next q
            For r = 0 To 7 Step 1
                ' The two-dimensional table is flattened row by row, (0,0), (0,1), (1,0) and so
                ' on, 16 values in all, the same order readStarting fills it.
                For s = 0 To 1 Step 1
                    writeBuffer(index) = HighByteSI(engineData.startingFuelBeforeArray(r, s))
                    writeBuffer(index + 1) = LowbyteSI(engineData.startingFuelBeforeArray(r, s))
                    index = index + 2
                Next s
            Next r
            For t = 0 To 7 Step 1
                writeBuffer(index) = HighByteSI(engineData.startingFuelAfterArray(t))
                writeBuffer(index + 1) = LowbyteSI(engineData.startingFuelAfterArray(t))
                index = index + 2
            Next t
            For u = 0 To 7 Step 1
                writeBuffer(index) = HighByteSI(engineData.startingFuelDelayArray(u))
                writeBuffer(index + 1) = LowbyteSI(engineData.startingFuelDelayArray(u))
                index = index + 2
            Next u
            For v = 0 To 7 Step 1
                writeBuffer(index) = HighByteSI(engineData.startingFuelDecayArray(v))
                writeBuffer(index + 1) = LowbyteSI(engineData.startingFuelDecayArray(v))
                index = index + 2
            Next v
            ' The time table has only two entries, so it takes 4 bytes rather than 16.
            For w = 0 To 1 Step 1
                writeBuffer(index) = HighByteUI(engineData.startingFuelTimeArray(w))
                writeBuffer(index + 1) = LowByteUI(engineData.startingFuelTimeArray(w))
                index = index + 2
            Next w
            ' This last table ends at offset 134; bytes 135 to 206 go out as zeros.
            For x = 0 To 7 Step 1
                writeBuffer(index) = HighByteUI(engineData.startingFuelPrimingPulseArray(x))
                writeBuffer(index + 1) = LowByteUI(engineData.startingFuelPrimingPulseArray(x))
                index = index + 2
            Next x
            '***end settings tables
            readBuffer = SendUdpData(writeBuffer, -1)
            ' The result is CheckForOK's judgement of the reply returned by SendUdpData.
            WriteStarting = CheckForOK(readBuffer)
        Else
            WriteStarting = True
        End If
    End Function

    ''' <summary>
    ''' Requests the starting settings with 'PEE|' and, on an exactly 200-byte reply, overwrites the
    ''' starting fields of engineData in the same field order WriteStarting sends them.
    ''' </summary>
    Public Function readStarting() As Boolean

        'define variables
        Dim readBuffer() As Byte            'data received from ecu
        Dim sendBuffer(5) As Byte           'data to send to ecu
        Dim errorBuffer(0) As Byte          'blank data for bad receive/timeout
        Dim index As Integer                'index into receive packet
        Dim indexRead As Integer            'next location in receive array
        Dim q As Integer
        Dim r As Integer
        Dim s As Integer
        Dim t As Integer
        Dim u As Integer
        Dim v As Integer
        Dim w As Integer
        Dim x As Integer
        Dim myStatus As Boolean             'communication status with ecu

        myStatus = False
        '***build send config request 'PEE|' packet
        sendBuffer(0) = 80    'P
        ' The request is six bytes, the header plus two zero length bytes.
        sendBuffer(1) = 69    'E
        sendBuffer(2) = 69     'E
        sendBuffer(3) = 124  '|
        sendBuffer(4) = 0
        sendBuffer(5) = 0
        '***end send request 'PEE|' packet

        If ecuOnline Then
            sendingUdpClient.Send(sendBuffer, sendBuffer.Length)
            Try
                ' On a timeout or other receive error the one-byte errorBuffer replaces the reply,
                ' so the length check fails and engineData is left unchanged.
                readBuffer = receivingUdpClient.Receive(myIpEndPoint)
            Catch ex As Exception
                readBuffer = errorBuffer
            End Try
            ' Fields in this reply start at offset 5, one byte earlier than in the packet
            ' WriteStarting builds.
            index = 5
            ' Success is set before parsing; the fixed 200-byte length covers every offset read
            ' below, the last being 133.
            If readBuffer.Length = 200 Then
                myStatus = True
                engineData.ignitionCompStartingEnable = readBuffer(index)
                ' Unsigned values are rebuilt as high * 256 + low; for bytes 5 and 220 that gives
                ' 5 * 256 + 220 = 1500. Multiplying the Byte by the Integer 256 gives an Integer,
                ' so the product cannot overflow a Byte.
                engineData.startingIgnitionRpm = CUShort(readBuffer(index + 1) * 256 + readBuffer(index + 2))
                engineData.startingIgnitionAngle = CShort(SignedIntConversion(readBuffer(index + 3), readBuffer(index + 4)))
                engineData.fuelCompStartingEnable = readBuffer(index + 5)
                engineData.startingFuelRpm = CUShort(readBuffer(index + 6) * 256 + readBuffer(index + 7))
                engineData.startingFuelTempType = readBuffer(index + 8)
                engineData.startingIgnitionCycles = CUShort(readBuffer(index + 9) * 256 + readBuffer(index + 10))
                engineData.startingIgnitionFireOnToothEdgeFlag = readBuffer(index + 11)
                engineData.startingFuelPrimingType = readBuffer(index + 12)
                ' 5 + 13 = 18, the first table offset in the reply.
                indexRead = index + 13  'next location in receive array
                '***read settings tables
                For q = 0 To 7 Step 1
                    engineData.startingFuelTempArray(q) = CShort(SignedIntConversion(readBuffer(indexRead), readBuffer(indexRead + 1)))
                    indexRead = indexRead + 2
                Next q
                For r = 0 To 7 Step 1
                    For s = 0 To 1 Step 1
                        engineData.startingFuelBeforeArray(r, s) = CShort(SignedIntConversion(readBuffer(indexRead), readBuffer(indexRead + 1)))
                        indexRead = indexRead + 2
                    Next s
                Next r
                For t = 0 To 7 Step 1
                    engineData.startingFuelAfterArray(t) = CShort(SignedIntConversion(readBuffer(indexRead), readBuffer(indexRead + 1)))
                    indexRead = indexRead + 2
                Next t
                For u = 0 To 7 Step 1
                    engineData.startingFuelDelayArray(u) = CShort(SignedIntConversion(readBuffer(indexRead), readBuffer(indexRead + 1)))
                    indexRead = indexRead + 2
                Next u
                For v = 0 To 7 Step 1
                    engineData.startingFuelDecayArray(v) = CShort(SignedIntConversion(readBuffer(indexRead), readBuffer(indexRead + 1)))
                    indexRead = indexRead + 2
                Next v
                For w = 0 To 1 Step 1
                    engineData.startingFuelTimeArray(w) = CUShort(SignedIntConversion(readBuffer(indexRead), readBuffer(indexRead + 1)))
                    indexRead = indexRead + 2
                Next w
                For x = 0 To 7 Step 1
                    engineData.startingFuelPrimingPulseArray(x) = CUShort(SignedIntConversion(readBuffer(indexRead), readBuffer(indexRead + 1)))
                    indexRead = indexRead + 2
                Next x
                '***end settings tables
            End If
        End If

        readStarting = myStatus
    End Function
#End Region

#Region "ethernetEngine"
    ''' <summary>
    ''' Requests the acceleration and deceleration settings with 'PEG|' and, on an exactly 350-byte
    ''' reply, fills the matching engineData fields in the order WriteAccel sends them, returning
    ''' True only after every field is stored.
    ''' </summary>
    Public Function ReadAccel() As Boolean

        'define variables
        Dim readBuffer() As Byte            'data received from ecu
        Dim sendBuffer() As Byte            'data to send to ecu
        Dim errorBuffer(0) As Byte          'blank data for bad receive/timeout
        Dim index As Integer                'index into receive packet
        Dim indexRead As Integer            'next location in receive array
        Dim myStatus As Boolean             'communication status with ecu

        Dim q As Integer


        myStatus = False
        '***build send config request 'PEG|' packet
        ReDim sendBuffer(4)
        '***make packet header
        sendBuffer(0) = 80 '0x50      'P
        sendBuffer(1) = 69 '0x45      'E
        sendBuffer(2) = 71 '0x47      'G
        sendBuffer(3) = Asc("|") '0x7c
        ' This request is five bytes, a single zero after the header instead of the two length
        ' bytes the other requests send.
        sendBuffer(4) = 0
        '***end send request 'PEG|' packet

        If ecuOnline Then
            sendingUdpClient.Send(sendBuffer, sendBuffer.Length)
            Try
                readBuffer = receivingUdpClient.Receive(myIpEndPoint)
            Catch ex As Exception
                ' A failed receive leaves a one-byte buffer, which fails the length check, so
                ' engineData keeps its previous values.
                readBuffer = errorBuffer
            End Try
            If readBuffer.Length = 350 Then
                index = 5
                engineData.fuelCompAccelEnable = readBuffer(index)
                engineData.accelType = readBuffer(index + 1)
                engineData.accelTempType = readBuffer(index + 2)
                engineData.accelFilterType = readBuffer(index + 3)
                ' accelMinLoad is read from offsets 9 and 10.
                engineData.accelMinLoad = CShort(SignedIntConversion(readBuffer(index + 4), readBuffer(index + 5)))
                ' 5 + 10 = 15, so offsets 11 to 14 are skipped, matching the four bytes WriteAccel
                ' leaves as zeros.
                indexRead = index + 10  'next location in receive array
                ' Sixteen tables of eight 2-byte values (ten accel, then six decel) take 256
                ' bytes, offsets 15 to 270; the table order must stay the same as in WriteAccel.
                For q = 0 To 7 Step 1
                    engineData.accelBaseArray(q) = CShort(SignedIntConversion(readBuffer(indexRead), readBuffer(indexRead + 1)))
                    indexRead = indexRead + 2
                Next q
                ' The one counter q is reused for every table because each loop restarts it at 0,
                ' while indexRead carries on across tables.
                For q = 0 To 7 Step 1
                    engineData.accelRateArray(q) = CShort(SignedIntConversion(readBuffer(indexRead), readBuffer(indexRead + 1)))
                    indexRead = indexRead + 2
                Next q
                For q = 0 To 7 Step 1
                    engineData.accelTimeArray(q) = CShort(SignedIntConversion(readBuffer(indexRead), readBuffer(indexRead + 1)))
                    indexRead = indexRead + 2
                Next q
                For q = 0 To 7 Step 1
                    engineData.accelTimeRpmArray(q) = CShort(SignedIntConversion(readBuffer(indexRead), readBuffer(indexRead + 1)))
                    indexRead = indexRead + 2
                Next q
                For q = 0 To 7 Step 1
                    engineData.accelLoadCompArray(q) = CShort(SignedIntConversion(readBuffer(indexRead), readBuffer(indexRead + 1)))
                    indexRead = indexRead + 2
                Next q
                For q = 0 To 7 Step 1
                    engineData.accelLoadArray(q) = CShort(SignedIntConversion(readBuffer(indexRead), readBuffer(indexRead + 1)))
                    indexRead = indexRead + 2
                Next q
                For q = 0 To 7 Step 1
                    engineData.accelTempCompArray(q) = CShort(SignedIntConversion(readBuffer(indexRead), readBuffer(indexRead + 1)))
                    indexRead = indexRead + 2
                Next q
                For q = 0 To 7 Step 1
                    engineData.accelTempArray(q) = CShort(SignedIntConversion(readBuffer(indexRead), readBuffer(indexRead + 1)))
                    indexRead = indexRead + 2
                Next q
                For q = 0 To 7 Step 1
                    engineData.accelRpmCompArray(q) = CShort(SignedIntConversion(readBuffer(indexRead), readBuffer(indexRead + 1)))
                    indexRead = indexRead + 2
                Next q
                For q = 0 To 7 Step 1
                    engineData.accelRpmArray(q) = CShort(SignedIntConversion(readBuffer(indexRead), readBuffer(indexRead + 1)))
                    indexRead = indexRead + 2
                Next q
                For q = 0 To 7 Step 1
                    engineData.decelBaseArray(q) = CShort(SignedIntConversion(readBuffer(indexRead), readBuffer(indexRead + 1)))
                    indexRead = indexRead + 2
                Next q
                For q = 0 To 7 Step 1
                    engineData.decelRateArray(q) = CShort(SignedIntConversion(readBuffer(indexRead), readBuffer(indexRead + 1)))
                    indexRead = indexRead + 2
                Next q
                For q = 0 To 7 Step 1
                    engineData.decelTimeArray(q) = CShort(SignedIntConversion(readBuffer(indexRead), readBuffer(indexRead + 1)))
                    indexRead = indexRead + 2
                Next q
                For q = 0 To 7 Step 1
                    engineData.decelLoadCompArray(q) = CShort(SignedIntConversion(readBuffer(indexRead), readBuffer(indexRead + 1)))
                    indexRead = indexRead + 2
                Next q
                For q = 0 To 7 Step 1
                    engineData.decelTempCompArray(q) = CShort(SignedIntConversion(readBuffer(indexRead), readBuffer(indexRead + 1)))
                    indexRead = indexRead + 2
                Next q
                For q = 0 To 7 Step 1
                    engineData.decelRpmCompArray(q) = CShort(SignedIntConversion(readBuffer(indexRead), readBuffer(indexRead + 1)))
                    indexRead = indexRead + 2
                Next q
                ' The final value is read from offsets 271 and 272; the rest of the 350-byte reply
                ' is not read.
                engineData.decelMinRpm = CShort(SignedIntConversion(readBuffer(indexRead), readBuffer(indexRead + 1)))
                myStatus = True
            End If
        End If

        ReadAccel = myStatus
    End Function

    ''' <summary>
    ''' Packs the acceleration and deceleration settings into a 357-byte 'PEW|' packet: scalars from
    ''' offset 6, sixteen tables from offset 16, decelMinRpm after them.
    ''' </summary>
    Public Function WriteAccel() As Boolean


        Dim index As Integer
        Dim length As UInt16
        Dim readBuffer() As Byte

        Dim r As Integer
        Dim q As Integer
        Dim t As Integer
        Dim s As Integer
        Dim u As Integer
        Dim v As Integer
        Dim w As Integer
        Dim x As Integer
        Dim y As Integer
        Dim z As Integer
        Dim a As Integer
        Dim b As Integer
        Dim c As Integer
        Dim d As Integer
        Dim e As Integer
        Dim f As Integer


        If ecuOnline Then
            dataChangedFlag = True
            '***build write config to 'PEW|' packet
            length = 350      'length of packet (total-6)
            ' Length 350 gives an upper bound of 356, so 357 zero-initialised bytes.
            Dim writeBuffer(length + 6) As Byte
            '***make packet header
            writeBuffer(0) = 80 '0x50      'P
            writeBuffer(1) = 69 '0x45      'E
            writeBuffer(2) = 87 '0x57      'W
            writeBuffer(3) = Asc("|") '0x7c
            writeBuffer(4) = HighByteUI(length)
            writeBuffer(5) = LowByteUI(length)
            index = 6
            '***enter write config data
            writeBuffer(index) = engineData.fuelCompAccelEnable
            ' Scalars sit at offsets 6 to 11, accelMinLoad as a signed pair at 10 and 11.
            writeBuffer(index + 1) = engineData.accelType
            writeBuffer(index + 2) = engineData.accelTempType
            writeBuffer(index + 3) = engineData.accelFilterType
            writeBuffer(index + 4) = HighByteSI(engineData.accelMinLoad)
            writeBuffer(index + 5) = LowbyteSI(engineData.accelMinLoad)

            ' 6 + 10 = 16, leaving bytes 12 to 15 as zeros.
            index = index + 10  'next free location in send array
            '***end packet header
            '***populate settings tables
            For q = 0 To 7 Step 1
                ' Table offsets run from 16 to 271, 16 bytes per table, in the same table order
                ' ReadAccel uses.
                writeBuffer(index) = HighByteSI(engineData.accelBaseArray(q))
                writeBuffer(index + 1) = LowbyteSI(engineData.accelBaseArray(q))
                index = index + 2
            Next q

            For r = 0 To 7 Step 1
                writeBuffer(index) = HighByteSI(engineData.accelRateArray(r))
                writeBuffer(index + 1) = LowbyteSI(engineData.accelRateArray(r))
                index = index + 2
            Next r
            For s = 0 To 7 Step 1
                writeBuffer(index) = HighByteSI(engineData.accelTimeArray(s))
                writeBuffer(index + 1) = LowbyteSI(engineData.accelTimeArray(s))
                index = index + 2
            Next s
            For t = 0 To 7 Step 1
                writeBuffer(index) = HighByteSI(engineData.accelTimeRpmArray(t))
                writeBuffer(index + 1) = LowbyteSI(engineData.accelTimeRpmArray(t))
                index = index + 2
            Next t
            For u = 0 To 7 Step 1
                writeBuffer(index) = HighByteSI(engineData.accelLoadCompArray(u))
                writeBuffer(index + 1) = LowbyteSI(engineData.accelLoadCompArray(u))
                index = index + 2
            Next u
            For v = 0 To 7 Step 1
                writeBuffer(index) = HighByteSI(engineData.accelLoadArray(v))
                writeBuffer(index + 1) = LowbyteSI(engineData.accelLoadArray(v))
                index = index + 2
            Next v
            For w = 0 To 7 Step 1
                writeBuffer(index) = HighByteSI(engineData.accelTempCompArray(w))
                writeBuffer(index + 1) = LowbyteSI(engineData.accelTempCompArray(w))
                index = index + 2
            Next w
            For x = 0 To 7 Step 1
                writeBuffer(index) = HighByteSI(engineData.accelTempArray(x))
                writeBuffer(index + 1) = LowbyteSI(engineData.accelTempArray(x))
                index = index + 2
            Next x
            For y = 0 To 7 Step 1
                writeBuffer(index) = HighByteSI(engineData.accelRpmCompArray(y))
                writeBuffer(index + 1) = LowbyteSI(engineData.accelRpmCompArray(y))
                index = index + 2
            Next y
            For z = 0 To 7 Step 1
                writeBuffer(index) = HighByteSI(engineData.accelRpmArray(z))
                writeBuffer(index + 1) = LowbyteSI(engineData.accelRpmArray(z))
                index = index + 2
            Next z
            For a = 0 To 7 Step 1
                writeBuffer(index) = HighByteSI(engineData.decelBaseArray(a))
                writeBuffer(index + 1) = LowbyteSI(engineData.decelBaseArray(a))
                index = index + 2
            Next a
            For b = 0 To 7 Step 1
                writeBuffer(index) = HighByteSI(engineData.decelRateArray(b))
                writeBuffer(index + 1) = LowbyteSI(engineData.decelRateArray(b))
                index = index + 2
            Next b
            For c = 0 To 7 Step 1
                writeBuffer(index) = HighByteSI(engineData.decelTimeArray(c))
                writeBuffer(index + 1) = LowbyteSI(engineData.decelTimeArray(c))
                index = index + 2
            Next c
            For d = 0 To 7 Step 1
                writeBuffer(index) = HighByteSI(engineData.decelLoadCompArray(d))
                writeBuffer(index + 1) = LowbyteSI(engineData.decelLoadCompArray(d))
                index = index + 2
            Next d
            For e = 0 To 7 Step 1
                writeBuffer(index) = HighByteSI(engineData.decelTempCompArray(e))
                writeBuffer(index + 1) = LowbyteSI(engineData.decelTempCompArray(e))
                index = index + 2
            Next e
            For f = 0 To 7 Step 1
                writeBuffer(index) = HighByteSI(engineData.decelRpmCompArray(f))
                writeBuffer(index + 1) = LowbyteSI(engineData.decelRpmCompArray(f))
                index = index + 2
            Next f
            ' The closing value goes to offsets 272 and 273; bytes 274 to 356 are sent as zeros.
            writeBuffer(index) = HighByteSI(engineData.decelMinRpm)
            writeBuffer(index + 1) = LowbyteSI(engineData.decelMinRpm)
            readBuffer = SendUdpData(writeBuffer, -1)
            WriteAccel = CheckForOK(readBuffer)
        Else
            WriteAccel = True
        End If
    End Function

    ''' <summary>
    ''' Polls one live lambda sample with a five-byte request and, on an exactly 16-byte reply,
    ''' stores the rpm, load and lambda readings and their companion bytes in realTimeLambda.
    ''' </summary>
    Public Function ReadLambdaRealTime() As Boolean

        'define variables
        Dim readBuffer() As Byte            'data received from ecu
        Dim sendBuffer() As Byte            'data to send to ecu
        Dim errorBuffer(0) As Byte          'blank data for bad receive/timeout
        Dim index As Integer                'index into receive packet
        Dim indexRead As Integer            'next location in receive array
        Dim myStatus As Boolean             'communication status with ecu


        myStatus = False
        '***build send real time lambda request packet
        ReDim sendBuffer(4)
        '***make packet header
        sendBuffer(0) = 80 '0x50      'P
        sendBuffer(1) = 69 '0x45      'E
        ' The command byte here is the raw value 16 rather than a printable letter like the other
        ' headers.
        sendBuffer(2) = 16 '0x10      
        sendBuffer(3) = Asc("|") '0x7c
        sendBuffer(4) = 0

        If ecuOnline Then
            sendingUdpClient.Send(sendBuffer, sendBuffer.Length)
            Try
                readBuffer = receivingUdpClient.Receive(myIpEndPoint)
            Catch ex As Exception
                ' A failed receive yields the one-byte errorBuffer, so realTimeLambda keeps its
                ' previous sample and False is returned.
                readBuffer = errorBuffer
            End Try
            If readBuffer.Length = 16 Then
                index = 5
                ' Reply offsets: rpm 5 and 6, rpmI1 7, rpmI2 8, load 9 and 10, loadI1 11, loadI2
                ' 12, lambda 13 and 14; byte 15 is not read.
                realTimeLambda.rpm = CUShort(readBuffer(index) * 256 + readBuffer(index + 1))
                realTimeLambda.rpmI1 = readBuffer(index + 2)
                realTimeLambda.rpmI2 = readBuffer(index + 3)
                realTimeLambda.load = CShort(SignedIntConversion(readBuffer(index + 4), readBuffer(index + 5)))
                realTimeLambda.loadI1 = readBuffer(index + 6)
                realTimeLambda.loadI2 = readBuffer(index + 7)
                ' lambda is rebuilt as high * 256 + low; for bytes 3 and 232 that gives 3 * 256 +
                ' 232 = 1000.
                realTimeLambda.lambda = CUShort(readBuffer(index + 8) * 256 + readBuffer(index + 9))
                myStatus = True
            End If
        End If

        ReadLambdaRealTime = myStatus
    End Function
#End Region

#Region "ethernetMaf"

    ''' <summary>
    ''' Packs the MAF sensor configuration and its two 16-point calibration tables into a 107-byte
    ''' 'PEX|' packet and returns CheckForOK's verdict, or True when offline.
    ''' </summary>
    Public Function WriteMaf() As Boolean


        Dim index As Integer
        Dim length As UInt16
        Dim readBuffer() As Byte

        Dim r As Integer
        Dim s As Integer


        If ecuOnline Then
            dataChangedFlag = True
            '***build write config to 'PEX|' packet
            length = 100      'length of packet (total-6)
            ' Length 100 gives an upper bound of 106, so 107 zero-initialised bytes.
            Dim writeBuffer(length + 6) As Byte
            '***make packet header
            writeBuffer(0) = 80 '0x50      'P
            writeBuffer(1) = 69 '0x45      'E
            writeBuffer(2) = 88 '0x58      'X
            writeBuffer(3) = Asc("|") '0x7c
            writeBuffer(4) = HighByteUI(length)
            writeBuffer(5) = LowByteUI(length)
            '***enter write config packet (header)
            index = 6
            '***enter write config data
            writeBuffer(index) = engineData.mafSensorType
            ' Scalars fill offsets 6 to 12: type, channel and filter as single bytes, then the
            ' lower and upper bounds as high/low pairs.
            writeBuffer(index + 1) = engineData.mafSensorChannel
            writeBuffer(index + 2) = engineData.mafFilterType
            writeBuffer(index + 3) = HighByteUI(engineData.mafLowerBounds)
            writeBuffer(index + 4) = LowByteUI(engineData.mafLowerBounds)
            writeBuffer(index + 5) = HighByteUI(engineData.mafUpperBounds)
            writeBuffer(index + 6) = LowByteUI(engineData.mafUpperBounds)
            ' 6 + 7 = 13, the first calibration offset.
            index = index + 7  'next free location in send array
            '***end packet header
            '***enter calibration tables
            For r = 0 To 15 Step 1
                ' The grams-per-second table fills offsets 13 to 44.
                writeBuffer(index) = HighByteSI(engineData.mafSensorGramsPerSecCal(r))
                writeBuffer(index + 1) = LowbyteSI(engineData.mafSensorGramsPerSecCal(r))

                index = index + 2   'next free location in send array
            Next r
            For s = 0 To 15 Step 1
                ' The voltage table fills offsets 45 to 76; bytes 77 to 106 go out as zeros.
                writeBuffer(index) = HighByteSI(engineData.mafSensorVoltageCal(s))
                writeBuffer(index + 1) = LowByteUI(engineData.mafSensorVoltageCal(s))
                index = index + 2   'next free location in send array
            Next s
            readBuffer = SendUdpData(writeBuffer, -1)
            WriteMaf = CheckForOK(readBuffer)
        Else
            WriteMaf = True
        End If
    End Function

#End Region

End Module
