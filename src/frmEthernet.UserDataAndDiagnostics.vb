' Packs settings from the shared engineData and arrayData structures into byte frames, sends them
' over UDP, and reads trigger-diagnostic and data-acquisition replies into module-level arrays.
' Each frame starts with &H50, &H45, a command byte, a fourth byte that is &H7C or a caller's
' counter or sync value, and a two-byte payload length. Two-byte values go out as a
' HighByte/LowByte pair. Write methods report success through CheckForOK, while read methods
' accept a reply only when its length matches exactly. The diagnostic path depends on call order:
' StopDiagnostics sets the wrap count, GetDiagnostics fills the raw buffer block by block, and
' then unWrapDiagnosticsArray rotates it before fixDiagnosticsArray decodes it.
Option Strict Off
Option Explicit On

Partial Module frmEthernet



    ''' <summary>
    ''' Sends command &amp;H26 with a 400-byte payload holding the analog and frequency channel
    ''' names and calibrations, the digital input and output names, and the per-channel calibration
    ''' entries, followed by an &amp;HAA end byte.
    ''' </summary>
    Public Function WriteUserData() As Boolean

        Dim pageSize As UInt16
        Dim cnt As Integer
        Dim index As Integer
        Dim outByteValue() As Byte

        ' When offline the method reports success without building or sending anything, and it
        ' leaves dataChangedFlag untouched; the other write methods behave the same way.
        If ecuOnline = False Then WriteUserData = True : Exit Function

        ' Set before the send, so it stays True even if CheckForOK later rejects the reply.
        dataChangedFlag = True

        pageSize = 400

        ' ReDim allocates indices 0 to 406, which is 407 bytes: six header bytes, the 400-byte
        ' page and one extra byte; any byte not written below goes out as zero.
        ReDim outByteValue(pageSize + 6)

        outByteValue(0) = &H50
        outByteValue(1) = &H45
        outByteValue(2) = &H26
        outByteValue(3) = &H7C
        outByteValue(4) = HighByteUI(pageSize)
        outByteValue(5) = LowByteUI(pageSize)

        index = 6

        ' Each analog channel takes 16 bytes: an 8-byte name, then scale and offset at four bytes
        ' each, so the eight channels fill indices 6 to 133. cntAnalog is not declared in this
        ' method, so the loop overwrites a variable declared elsewhere.
        For cntAnalog = 0 To 7

            'store channel Name
            engineData.analogChannelName(cntAnalog).nameArray = _
                                     StringToByteArray(engineData.analogChannelName(cntAnalog).nameString)
            ' The converted name is stored back into engineData before it is copied, and exactly
            ' its first eight bytes are sent, so StringToByteArray must return at least eight
            ' bytes.
            For cnt = 0 To 7
                outByteValue(index) = engineData.analogChannelName(cntAnalog).nameArray(cnt)
                index = index + 1
            Next

            ' The converted bytes are cached in calArray, and only the first four bytes of each
            ' are sent.
            engineData.analogChannelScale(cntAnalog).calArray = SingleToByteArray(engineData.analogChannelScale(cntAnalog).calValue)
            engineData.analogChannelOffset(cntAnalog).calArray = SingleToByteArray(engineData.analogChannelOffset(cntAnalog).calValue)

            'store scale
            For cnt = 0 To 3
                outByteValue(index) = engineData.analogChannelScale(cntAnalog).calArray(cnt)
                index = index + 1
            Next

            'store offset
            For cnt = 0 To 3
                outByteValue(index) = engineData.analogChannelOffset(cntAnalog).calArray(cnt)
                index = index + 1
            Next

        Next cntAnalog

        ' Four frequency channels follow at 12 bytes each (a name and a scale, with no offset),
        ' filling indices 134 to 181.
        For cntFrequency = 0 To 3

            'store channel Name
            engineData.frequencyChannelName(cntFrequency).nameArray = _
                                    StringToByteArray(engineData.frequencyChannelName(cntFrequency).nameString)
            For cnt = 0 To 7
                outByteValue(index) = engineData.frequencyChannelName(cntFrequency).nameArray(cnt)
                index = index + 1
            Next

            engineData.frequencyChannelScale(cntFrequency).calArray = SingleToByteArray(engineData.frequencyChannelScale(cntFrequency).calValue)

            'store scale
            For cnt = 0 To 3
                outByteValue(index) = engineData.frequencyChannelScale(cntFrequency).calArray(cnt)
                index = index + 1
            Next
        Next cntFrequency

        'store frequency Channel Enable
        outByteValue(index) = engineData.frequencyChannelEnable
        ' The enable byte sits at index 182, so the digital names start at 183.
        index = index + 1

        ' From here on the offsets depend on the bounds of engineData's arrays, and each name
        ' costs eight bytes.
        For cntDigital = 0 To UBound(engineData.digitalInputName)
            'store channel Name
            engineData.digitalInputName(cntDigital).nameArray = _
                                    StringToByteArray(engineData.digitalInputName(cntDigital).nameString)
            For cnt = 0 To 7
                outByteValue(index) = engineData.digitalInputName(cntDigital).nameArray(cnt)
                index = index + 1
            Next

        Next cntDigital

        For cntDigital = 0 To UBound(engineData.digitalOutputName)
            'store channel Name
            engineData.digitalOutputName(cntDigital).nameArray = _
                                    StringToByteArray(engineData.digitalOutputName(cntDigital).nameString)
            For cnt = 0 To 7
                outByteValue(index) = engineData.digitalOutputName(cntDigital).nameArray(cnt)
                index = index + 1
            Next

        Next cntDigital

        'store calibration arrays
        For cntDigital = 0 To UBound(engineData.analogChannelCalRange)
            ' Each calibration entry takes nine bytes: the range byte, then two voltages and two
            ' values as signed 16-bit pairs. For example, an entry that starts at index 300 uses
            ' 300 to 308, and the next entry starts at 309.
            outByteValue(index) = engineData.analogChannelCalRange(cntDigital)
            outByteValue(index + 1) = HighByteSI(engineData.analogChannelCalVoltage1(cntDigital))
            outByteValue(index + 2) = LowbyteSI(engineData.analogChannelCalVoltage1(cntDigital))
            outByteValue(index + 3) = HighByteSI(engineData.analogChannelCalVoltage2(cntDigital))
            outByteValue(index + 4) = LowbyteSI(engineData.analogChannelCalVoltage2(cntDigital))
            outByteValue(index + 5) = HighByteSI(engineData.analogChannelCalValue1(cntDigital))
            outByteValue(index + 6) = LowbyteSI(engineData.analogChannelCalValue1(cntDigital))
            outByteValue(index + 7) = HighByteSI(engineData.analogChannelCalValue2(cntDigital))
            outByteValue(index + 8) = LowbyteSI(engineData.analogChannelCalValue2(cntDigital))
            index = index + 9
        Next cntDigital

        ' The end byte lands right after the last entry, not at the end of the buffer. All entries
        ' must end before index 406 for this write to stay in range.
        outByteValue(index) = &HAA

        ' -1 is passed through unchanged; the reply is judged only by CheckForOK.
        Dim inputBuffer() As Byte = SendUdpData(outByteValue, -1)
        WriteUserData = CheckForOK(inputBuffer)

    End Function

    ''' <summary>
    ''' Sends command &amp;H25 with lambda settings; unlike WriteUserData, every field has a fixed
    ''' offset from index 6.
    ''' </summary>
    Public Function WriteLambda() As Boolean

        Dim pageSize As UInt16
        Dim index As Integer
        Dim outByteValue() As Byte

        If ecuOnline = False Then WriteLambda = True : Exit Function

        dataChangedFlag = True

        pageSize = 100

        ' Indices 0 to 106 are allocated. The fields below end at index 84, so bytes 85 to 106 go
        ' out as zero.
        ReDim outByteValue(pageSize + 6)

        outByteValue(0) = &H50
        outByteValue(1) = &H45
        outByteValue(2) = &H25
        outByteValue(3) = &H7C
        outByteValue(4) = HighByteUI(pageSize)
        outByteValue(5) = LowByteUI(pageSize)

        index = 6

        ' The enable byte sits at index 6 and is followed by two-byte pairs; lambdaStfGain at
        ' index 35 is the only other single byte in this first part.
        outByteValue(index) = engineData.lambdaEnable
        outByteValue(index + 1) = HighByteUI(engineData.lambdaTransport)
        outByteValue(index + 2) = LowByteUI(engineData.lambdaTransport)
        outByteValue(index + 3) = HighByteUI(engineData.lambdaResponse)
        outByteValue(index + 4) = LowByteUI(engineData.lambdaResponse)
        outByteValue(index + 5) = HighByteUI(engineData.lambda1Cal_0V)
        outByteValue(index + 6) = LowByteUI(engineData.lambda1Cal_0V)
        outByteValue(index + 7) = HighByteUI(engineData.lambda1Cal_5V)
        outByteValue(index + 8) = LowByteUI(engineData.lambda1Cal_5V)
        outByteValue(index + 9) = HighByteUI(engineData.lambda1Cal_1_Lambda_Volt)
        outByteValue(index + 10) = LowByteUI(engineData.lambda1Cal_1_Lambda_Volt)
        outByteValue(index + 11) = HighByteSI(engineData.lambdaMaxStf)
        outByteValue(index + 12) = LowbyteSI(engineData.lambdaMaxStf)
        outByteValue(index + 13) = HighByteSI(engineData.lambdaMaxLtf)
        outByteValue(index + 14) = LowbyteSI(engineData.lambdaMaxLtf)
        outByteValue(index + 15) = HighByteUI(engineData.lambdaMaxStfEvents)
        outByteValue(index + 16) = LowByteUI(engineData.lambdaMaxStfEvents)
        outByteValue(index + 17) = HighByteSI(engineData.lambdaLtfStep)
        outByteValue(index + 18) = LowbyteSI(engineData.lambdaLtfStep)
        outByteValue(index + 19) = HighByteSI(engineData.lambdaStfStep)
        outByteValue(index + 20) = LowbyteSI(engineData.lambdaStfStep)
        outByteValue(index + 21) = HighByteSI(engineData.lambdaDeadband)
        outByteValue(index + 22) = LowbyteSI(engineData.lambdaDeadband)
        outByteValue(index + 23) = HighByteSI(engineData.lambdaMaxPosTpsRate)
        outByteValue(index + 24) = LowbyteSI(engineData.lambdaMaxPosTpsRate)
        outByteValue(index + 25) = HighByteSI(engineData.lambdaMinTemp)
        outByteValue(index + 26) = LowbyteSI(engineData.lambdaMinTemp)
        outByteValue(index + 27) = HighByteSI(engineData.lambdaMinLtfTemp)
        outByteValue(index + 28) = LowbyteSI(engineData.lambdaMinLtfTemp)
        outByteValue(index + 29) = engineData.lambdaStfGain
        ' Always sent as zero, which keeps lambdaStartupDelay at indices 37 and 38.
        outByteValue(index + 30) = 0
        outByteValue(index + 31) = HighByteUI(engineData.lambdaStartupDelay)
        outByteValue(index + 32) = LowByteUI(engineData.lambdaStartupDelay)
        outByteValue(index + 33) = HighByteSI(engineData.lambdaStfDeadband)
        outByteValue(index + 34) = LowbyteSI(engineData.lambdaStfDeadband)
        outByteValue(index + 35) = HighByteSI(engineData.lambda1LowerBounds)
        outByteValue(index + 36) = LowbyteSI(engineData.lambda1LowerBounds)
        outByteValue(index + 37) = HighByteSI(engineData.lambda1UpperBounds)
        outByteValue(index + 38) = LowbyteSI(engineData.lambda1UpperBounds)
        outByteValue(index + 39) = HighByteSI(engineData.lambdaMinLoad)
        outByteValue(index + 40) = LowbyteSI(engineData.lambdaMinLoad)
        outByteValue(index + 41) = HighByteSI(engineData.lambdaMaxLoad)
        outByteValue(index + 42) = LowbyteSI(engineData.lambdaMaxLoad)
        outByteValue(index + 43) = HighByteSI(engineData.lambdaMinRpm)
        outByteValue(index + 44) = LowbyteSI(engineData.lambdaMinRpm)
        outByteValue(index + 45) = HighByteSI(engineData.lambdaMaxRpm)
        outByteValue(index + 46) = LowbyteSI(engineData.lambdaMaxRpm)

        '//////line 1 end

        outByteValue(index + 47) = HighByteUI(engineData.lambda2Cal_0V)
        outByteValue(index + 48) = LowByteUI(engineData.lambda2Cal_0V)
        outByteValue(index + 49) = HighByteUI(engineData.lambda2Cal_5V)
        outByteValue(index + 50) = LowByteUI(engineData.lambda2Cal_5V)
        outByteValue(index + 51) = HighByteUI(engineData.lambda2Cal_1_Lambda_Volt)
        outByteValue(index + 52) = LowByteUI(engineData.lambda2Cal_1_Lambda_Volt)
        outByteValue(index + 53) = HighByteSI(engineData.lambda2LowerBounds)
        outByteValue(index + 54) = LowbyteSI(engineData.lambda2LowerBounds)
        outByteValue(index + 55) = HighByteSI(engineData.lambda2UpperBounds)
        outByteValue(index + 56) = LowbyteSI(engineData.lambda2UpperBounds)
        ' A single byte at index 63; lambdaTempSensorType at index 68 is the only other single
        ' byte in this second part.
        outByteValue(index + 57) = engineData.lambda2InjectorMapping
        outByteValue(index + 58) = HighByteSI(engineData.lambdaMaxNegTpsRate)
        outByteValue(index + 59) = LowbyteSI(engineData.lambdaMaxNegTpsRate)
        outByteValue(index + 60) = HighByteUI(engineData.lambdaEnableDelayTime)
        outByteValue(index + 61) = LowByteUI(engineData.lambdaEnableDelayTime)
        outByteValue(index + 62) = engineData.lambdaTempSensorType
        ' Four transport values and then four transport loads, two bytes each, end the data at
        ' index 84; no end marker is added, unlike WriteUserData.
        outByteValue(index + 63) = HighByteSI(engineData.lambdaTransportValue(0))
        outByteValue(index + 64) = LowbyteSI(engineData.lambdaTransportValue(0))
        outByteValue(index + 65) = HighByteSI(engineData.lambdaTransportValue(1))
        outByteValue(index + 66) = LowbyteSI(engineData.lambdaTransportValue(1))
        outByteValue(index + 67) = HighByteSI(engineData.lambdaTransportValue(2))
        outByteValue(index + 68) = LowbyteSI(engineData.lambdaTransportValue(2))
        outByteValue(index + 69) = HighByteSI(engineData.lambdaTransportValue(3))
        outByteValue(index + 70) = LowbyteSI(engineData.lambdaTransportValue(3))
        outByteValue(index + 71) = HighByteSI(engineData.lambdaTransportLoad(0))
        outByteValue(index + 72) = LowbyteSI(engineData.lambdaTransportLoad(0))
        outByteValue(index + 73) = HighByteSI(engineData.lambdaTransportLoad(1))
        outByteValue(index + 74) = LowbyteSI(engineData.lambdaTransportLoad(1))
        outByteValue(index + 75) = HighByteSI(engineData.lambdaTransportLoad(2))
        outByteValue(index + 76) = LowbyteSI(engineData.lambdaTransportLoad(2))
        outByteValue(index + 77) = HighByteSI(engineData.lambdaTransportLoad(3))
        outByteValue(index + 78) = LowbyteSI(engineData.lambdaTransportLoad(3))

        Dim inputBuffer() As Byte = SendUdpData(outByteValue, -1)
        WriteLambda = CheckForOK(inputBuffer)

    End Function

    ''' <summary>
    ''' Sends command &amp;H20 with six bytes per analog cut entry: a type byte, a channel byte, and
    ''' two signed 16-bit cut points from columns 0 and 1 of analogCutPoints.
    ''' </summary>
    Public Function WriteAnalogArrays() As Boolean

        Dim pageSize As UInt16
        Dim index As Integer
        Dim outByteValue() As Byte

        If ecuOnline = False Then WriteAnalogArrays = True : Exit Function

        dataChangedFlag = True

        pageSize = 350

        ' 357 bytes are allocated and entries start at index 6, so at most 58 entries fit; the
        ' 58th entry ends at index 353.
        ReDim outByteValue(pageSize + 6)

        outByteValue(0) = &H50
        outByteValue(1) = &H45
        outByteValue(2) = &H20
        outByteValue(3) = &H7C
        outByteValue(4) = HighByteUI(pageSize)
        outByteValue(5) = LowByteUI(pageSize)

        index = 6

        ' analogCutChannel and analogCutPoints need at least as many rows as analogCutType.
        For cntAnalog = 0 To UBound(engineData.analogCutType)
            outByteValue(index) = engineData.analogCutType(cntAnalog)
            outByteValue(index + 1) = engineData.analogCutChannel(cntAnalog)
            outByteValue(index + 2) = HighByteSI(engineData.analogCutPoints(cntAnalog, 0))
            outByteValue(index + 3) = LowbyteSI(engineData.analogCutPoints(cntAnalog, 0))

            outByteValue(index + 4) = HighByteSI(engineData.analogCutPoints(cntAnalog, 1))
            outByteValue(index + 5) = LowbyteSI(engineData.analogCutPoints(cntAnalog, 1))

            index = index + 6

        Next cntAnalog


        Dim inputBuffer() As Byte = SendUdpData(outByteValue, -1)
        WriteAnalogArrays = CheckForOK(inputBuffer)

    End Function

    ''' <summary>
    ''' Sends command &amp;H21 with the digital settings packed back to back, so each block's offset
    ''' depends on the sizes of the arrays before it.
    ''' </summary>
    Public Function WriteDigitalArrays() As Boolean

        Dim pageSize As UInt16
        Dim index As Integer
        Dim outByteValue() As Byte

        If ecuOnline = False Then WriteDigitalArrays = True : Exit Function

        dataChangedFlag = True

        pageSize = 100

        ReDim outByteValue(pageSize + 6)

        outByteValue(0) = &H50
        outByteValue(1) = &H45
        outByteValue(2) = &H21
        outByteValue(3) = &H7C
        outByteValue(4) = HighByteUI(pageSize)
        outByteValue(5) = LowByteUI(pageSize)

        index = 6
        'type 0 = activeLow,  1 = activHigh   (input msg byte)
        'digital input type
        For cntDigital = 0 To UBound(engineData.digitalInputType)
            outByteValue(index) = engineData.digitalInputType(cntDigital)
            index = index + 1
        Next cntDigital

        For cntDigital = 0 To UBound(engineData.digitalOutputType)
            outByteValue(index) = engineData.digitalOutputType(cntDigital)
            index = index + 1
        Next cntDigital

        For cntDigital = 0 To UBound(engineData.digitalOutputValues)
            outByteValue(index) = HighByteSI(engineData.digitalOutputValues(cntDigital))
            outByteValue(index + 1) = LowbyteSI(engineData.digitalOutputValues(cntDigital))
            index = index + 2
        Next cntDigital

        outByteValue(index) = engineData.fastInterruptType
        outByteValue(index + 1) = engineData.fastInterruptDelayIndex
        outByteValue(index + 2) = engineData.digitalInputDirection
        index = index + 3

        ' This loop is bounded by digitalInputType, so digitalInputFixedAdvance needs at least
        ' that many entries.
        For cntDigital = 0 To UBound(engineData.digitalInputType)
            outByteValue(index) = HighByteSI(engineData.digitalInputFixedAdvance(cntDigital))
            outByteValue(index + 1) = LowbyteSI(engineData.digitalInputFixedAdvance(cntDigital))
            index = index + 2
        Next

        outByteValue(index) = engineData.infoLightEnable1
        outByteValue(index + 1) = engineData.infoLightEnable2
        index = index + 2

        For cntDigital = 0 To UBound(engineData.digitalOutputTestLightFlag)
            outByteValue(index) = engineData.digitalOutputTestLightFlag(cntDigital)
            index = index + 1
        Next

        ' The last byte written; the rest of the 107-byte buffer goes out as zero.
        outByteValue(index) = engineData.digitalOutputOverCurrentOverrideFlag

        Dim inputBuffer() As Byte = SendUdpData(outByteValue, -1)
        WriteDigitalArrays = CheckForOK(inputBuffer)

    End Function

    ''' <summary>
    ''' Sends command &amp;H78 with no payload and reads the sample time and the wrap count from a
    ''' 50-byte reply. Once online it returns True on every path, so the result does not show
    ''' whether the reply was parsed.
    ''' </summary>
    Public Function StopDiagnostics() As Boolean

        Dim outByteValue(5) As Byte
        Dim tmpLong As Long
        Dim statusByte As Byte
        Dim samplePer As Single

        If ecuOnline = False Then StopDiagnostics = True : Exit Function

        StopDiagnostics = False

        outByteValue(0) = &H50
        outByteValue(1) = &H45
        outByteValue(2) = &H78
        outByteValue(3) = &H7C
        outByteValue(4) = &H0
        outByteValue(5) = &H0

        Dim inputBuffer() As Byte = SendUdpData(outByteValue, -1)

        ' A reply of any other length leaves triggerDiagnosticeTmpCount and
        ' triggerDiagnosticsSampleTime at their previous values.
        If inputBuffer.Length = 50 Then
            StopDiagnostics = True
            ' Read high byte first; for example, &H03 and &HE7 give 999.
            tmpLong = inputBuffer(7) * 256 + inputBuffer(8)
            statusByte = inputBuffer(15)
            ' This is the split point that unWrapDiagnosticsArray rotates around.
            triggerDiagnosticeTmpCount = inputBuffer(16) * 256 + inputBuffer(17)

            ' This equals (tmpLong + 1) * 1.152. With tmpLong = 999 it is 1000 / 1000000 * 1152 *
            ' 1000 = 1152.
            triggerDiagnosticsSampleTime = (tmpLong + 1) / 1000000 * 1152 * 1000

            StopDiagnostics = True
            'Check status
        Else
            StopDiagnostics = True
        End If

    End Function

    ''' <summary>
    ''' Sends command &amp;H79 with a four-byte payload holding the two rate bytes, the trigger type
    ''' and the capture flag, in that order.
    ''' </summary>
    Public Function StartDiagnostics(ByVal validRpmRate As Byte, ByVal zeroRpmRate As Byte, ByVal triggerType As Byte, ByVal capturePulseWidthFlag As Boolean) As Boolean

        Dim outByteValue(9) As Byte

        If ecuOnline = False Then StartDiagnostics = True : Exit Function

        StartDiagnostics = False

        outByteValue(0) = &H50
        outByteValue(1) = &H45
        outByteValue(2) = &H79
        outByteValue(3) = &H7C
        outByteValue(4) = &H0
        outByteValue(5) = &H4
        outByteValue(6) = validRpmRate
        outByteValue(7) = zeroRpmRate
        outByteValue(8) = triggerType
        ' With Option Strict Off the Boolean converts implicitly, and VB turns True into 255 and
        ' False into 0 for a Byte.
        outByteValue(9) = capturePulseWidthFlag

        Dim inputBuffer() As Byte = SendUdpData(outByteValue, -1)
        StartDiagnostics = CheckForOK(inputBuffer)

    End Function

    ''' <summary>
    ''' Works like GetDiagnostics but uses command &amp;H7B and fills triggerDiagnosticsTmpArrayP1.
    ''' fixDiagnosticsArray takes its cam bytes from this array only when syncSensorType is 4 and
    ''' singleProcessorFlag is False.
    ''' </summary>
    Public Function GetDiagnosticsP1(ByVal block As Byte, ByVal counter As Byte) As Boolean

        Dim outByteValue(6) As Byte
        Dim offset, i As Integer
        Dim index1, index2 As Integer

        If ecuOnline = False Then GetDiagnosticsP1 = True : Exit Function

        GetDiagnosticsP1 = False

        outByteValue(0) = &H50
        outByteValue(1) = &H45
        outByteValue(2) = &H7B
        ' Byte 3 carries the caller's counter instead of &H7C, and the one-byte payload is the
        ' block number.
        outByteValue(3) = counter
        outByteValue(4) = &H0
        outByteValue(5) = &H1
        outByteValue(6) = block

        Dim inputBuffer() As Byte = SendUdpData(outByteValue, -1)
        offset = 4

        ' Only a 560-byte reply is accepted: four leading bytes, a two-byte count at 4 and 5, then
        ' 512 data bytes at 6 to 517. Any other length returns False and leaves the array
        ' untouched.
        If inputBuffer.Length = 560 Then
            GetDiagnosticsP1 = True

            triggerDiagnosticsCount = inputBuffer(offset + 0) * 256 + inputBuffer(offset + 1)

            'store data to tmp array
            i = 0

            ' Block n fills n * 512 through n * 512 + 511; block 3, for example, fills 1536 to
            ' 2047.
            Dim index1start As Integer = block * 512
            index1 = index1start
            Dim index1end As Integer = (block * 512) + 512 - 1
            For index1 = index1start To index1end
                triggerDiagnosticsTmpArrayP1(index1) = inputBuffer(offset + i + 2)
                i = i + 1
            Next index1
        End If

    End Function


    ''' <summary>
    ''' Fetches one block with command &amp;H7A into triggerDiagnosticsTmpArray, the buffer that
    ''' unWrapDiagnosticsArray rotates and fixDiagnosticsArray decodes.
    ''' </summary>
    Public Function GetDiagnostics(ByVal block As Byte, ByVal counter As Byte) As Boolean

        Dim outByteValue(6) As Byte
        Dim offset, i As Integer
        Dim index1, index2 As Integer

        If ecuOnline = False Then GetDiagnostics = True : Exit Function

        GetDiagnostics = False

        outByteValue(0) = &H50
        outByteValue(1) = &H45
        outByteValue(2) = &H7A
        outByteValue(3) = counter
        outByteValue(4) = &H0
        outByteValue(5) = &H1
        outByteValue(6) = block

        Dim inputBuffer() As Byte = SendUdpData(outByteValue, -1)
        offset = 4

        If inputBuffer.Length = 560 Then
            GetDiagnostics = True

            ' Both fetch methods overwrite this value on every accepted reply, so it holds the
            ' count from the last block received.
            triggerDiagnosticsCount = inputBuffer(offset + 0) * 256 + inputBuffer(offset + 1)

            'store data to tmp array
            i = 0

            ' Blocks 0 to 17 cover indices 0 to 9215, the range unWrapDiagnosticsArray copies;
            ' block 17 fills 8704 to 9215.
            Dim index1start As Integer = block * 512
            index1 = index1start
            Dim index1end As Integer = (block * 512) + 512 - 1
            For index1 = index1start To index1end
                triggerDiagnosticsTmpArray(index1) = inputBuffer(offset + i + 2)
                i = i + 1
            Next index1
        End If

    End Function

    ''' <summary>
    ''' Rotates triggerDiagnosticsTmpArray around triggerDiagnosticeTmpCount. It reads from a full
    ''' copy, so no byte is overwritten before it is read.
    ''' </summary>
    Public Sub unWrapDiagnosticsArray()

        Dim index As Integer
        Dim tmpIndex, tmpData(9215) As Byte
        Dim i As Long

        For i = 0 To 9215
            tmpData(i) = triggerDiagnosticsTmpArray(i)
        Next

        index = 0

        ' With a count of 100, tmpData(100 to 9207) moves to 0 to 9107 and tmpData(0 to 99) moves
        ' to 9108 to 9207. Only 9208 bytes are rotated, so indices 9208 to 9215 keep their values,
        ' and the count must be 0 to 9208 for the writes to stay within 0 to 9207.
        For i = triggerDiagnosticeTmpCount To 9207
            triggerDiagnosticsTmpArray(index) = tmpData(i)
            index = index + 1
        Next i

        For i = 0 To triggerDiagnosticeTmpCount - 1
            triggerDiagnosticsTmpArray(index) = tmpData(i)
            index = index + 1
        Next i

    End Sub

    ''' <summary>
    ''' Splits the rotated buffer into per-sample arrays at eight bytes per sample: crank, cam,
    ''' injector, status, coil, tooth, then a two-byte rpm. i runs 0, 8, ..., 9208, which gives 1152
    ''' samples at indices 0 to 1151; the last sample reads bytes 9208 to 9215, which the rotation
    ''' did not move.
    ''' </summary>
    Public Sub fixDiagnosticsArray()

        Dim index As Integer

        index = 0

        For i = 0 To 9208 Step 8
            triggerDiagnosticsArrayCrank(index) = triggerDiagnosticsTmpArray(i)

            ' The P1 buffer is never rotated by unWrapDiagnosticsArray, so in this case the cam
            ' bytes are read in their received order. And evaluates both conditions.
            If engineData.syncSensorType = 4 And singleProcessorFlag = False Then
                triggerDiagnosticsArrayCam(index) = triggerDiagnosticsTmpArrayP1(i + 1)
            Else
                triggerDiagnosticsArrayCam(index) = triggerDiagnosticsTmpArray(i + 1)
            End If

            triggerDiagnosticsArrayInjector(index) = triggerDiagnosticsTmpArray(i + 2)

            triggerDiagnosticsArrayStatus(index) = triggerDiagnosticsTmpArray(i + 3)

            triggerDiagnosticsArrayCoil(index) = triggerDiagnosticsTmpArray(i + 4)

            triggerDiagnosticsArrayTooth(index) = triggerDiagnosticsTmpArray(i + 5)

            ' Read high byte first; for example, &H12 and &H34 give 4660.
            triggerDiagnosticArrayRpm(index) = triggerDiagnosticsTmpArray(i + 6) * 256 _
                                   + triggerDiagnosticsTmpArray(i + 7)

            index = index + 1
        Next i

    End Sub


    ''' <summary>
    ''' Sends command &amp;H22 with loadArray and then rpmArray as unsigned two-byte values. 307
    ''' bytes are allocated, so the two arrays together can hold at most 150 entries, ending at
    ''' index 305.
    ''' </summary>
    Public Function WriteTableArrays() As Boolean

        Dim pageSize As UInt16
        Dim index As Integer
        Dim outByteValue() As Byte

        WriteTableArrays = False

        If ecuOnline = False Then WriteTableArrays = True : Exit Function

        dataChangedFlag = True

        pageSize = 300

        ReDim outByteValue(pageSize + 6)

        outByteValue(0) = &H50
        outByteValue(1) = &H45
        outByteValue(2) = &H22
        outByteValue(3) = &H7C
        outByteValue(4) = HighByteUI(pageSize)
        outByteValue(5) = LowByteUI(pageSize)

        index = 6

        For i = 0 To UBound(arrayData.loadArray)
            outByteValue(index) = HighByteUI(arrayData.loadArray(i))
            outByteValue(index + 1) = LowByteUI(arrayData.loadArray(i))
            index = index + 2
        Next i

        For i = 0 To UBound(arrayData.rpmArray)
            outByteValue(index) = HighByteUI(arrayData.rpmArray(i))
            outByteValue(index + 1) = LowByteUI(arrayData.rpmArray(i))
            index = index + 2
        Next i

        Dim inputBuffer() As Byte = SendUdpData(outByteValue, -1)
        WriteTableArrays = CheckForOK(inputBuffer)

    End Function


    ''' <summary>
    ''' Requests the data-acquisition directory with command &amp;HA0 and stores 129 two-byte words
    ''' from a 306-byte reply. It uses the UDP clients directly instead of SendUdpData, and it
    ''' returns False when offline, unlike the write methods.
    ''' </summary>
    Public Function ReadDataAcqDirectory() As Boolean
        'used to read the data acquisiton directory
        Dim nullArray() As Byte = New Byte() {0}
        ' Only five bytes go out, so the frame has no second length byte.
        Dim outByteValue() As Byte = New Byte() {0, 0, 0, 0, 0}
        Dim myInputArray() As Byte
        Dim index1, index2 As Integer

        ReadDataAcqDirectory = False

        outByteValue(0) = &H50
        outByteValue(1) = &H45
        outByteValue(2) = &HA0
        outByteValue(3) = &H7C
        outByteValue(4) = &H0
        If ecuOnline = True Then
            sendingUdpClient.Send(outByteValue, _
                   outByteValue.Length)
            Try
                ' Receive blocks until a datagram arrives and sets myIpEndPoint to the sender. Any
                ' exception is caught and replaced by the one-byte nullArray, so the length check
                ' below fails and False is returned.
                myInputArray = receivingUdpClient.Receive(myIpEndPoint)
            Catch
                myInputArray = nullArray
            End Try
            If myInputArray.Length = 306 Then
                index1 = 0
                ' index2 runs from 0 to 256 in steps of 2, so 129 words are read from bytes 4 to
                ' 261 into entries 0 to 128, high byte first; for example, &H01 and &H02 give 258.
                For index2 = 0 To 256 Step 2
                    dataAcquisitionDirectory(index1) = (myInputArray(4 + index2) * &H100) + myInputArray(5 + index2)
                    index1 = index1 + 1
                Next


                ReadDataAcqDirectory = True
            End If
        End If

    End Function

    ''' <summary>
    ''' Requests one 256-byte data-acquisition page with command &amp;HA6. Byte 3 carries the
    ''' caller's sync value and the counter is the first of the two payload bytes; the page is
    ''' copied into dataAcquisitionPage.
    ''' </summary>
    Public Function ReadDataAcqHeader(ByVal counter As Byte, ByVal sync As Byte) As Boolean
        'used to read the data acquisiton second directory
        Dim outByteValue() As Byte = New Byte() {0, 0, 0, 0, 0, 0, 0, 0}
        Dim myInputArray() As Byte
        Dim nullArray() As Byte = New Byte() {0}
        Dim index1, index2 As Integer

        ReadDataAcqHeader = False
        outByteValue(0) = &H50
        outByteValue(1) = &H45
        outByteValue(2) = &HA6
        outByteValue(3) = sync
        outByteValue(4) = &H0
        outByteValue(5) = &H2
        outByteValue(6) = counter
        outByteValue(7) = &H0
        If ecuOnline = True Then
            sendingUdpClient.Send(outByteValue, _
               outByteValue.Length)
            Try
                myInputArray = receivingUdpClient.Receive(myIpEndPoint)
            Catch
                myInputArray = nullArray
            End Try

            ' A 264-byte reply holds four leading bytes, the 256 page bytes at 4 to 259, and four
            ' trailing bytes that are not read. Any other length, including the one-byte nullArray
            ' after a failed receive, returns False.
            If myInputArray.Length = 264 Then
                index1 = 0
                'changes SharedUserMemory to software memory register for page select
                For index2 = 0 To 255 Step 1
                    'store to page array
                    dataAcquisitionPage(index1) = myInputArray(4 + index2)
                    index1 = index1 + 1
                Next
                ReadDataAcqHeader = True
            End If

        End If

    End Function


End Module
