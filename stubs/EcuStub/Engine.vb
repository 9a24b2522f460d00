' Stands in for the ECU device on 127.0.0.1 so the program's own code can run against it.
' This file makes the stand-in's live side from its memory and a running clock: live data,
' tracer, counters, actions, the data logger and trigger diagnostics. A plain stand-in, not a
' rebuild of the device.

Partial Public Class Ecu

    Private ReadOnly clock As Stopwatch = Stopwatch.StartNew()
    Private stoppedUntil As Double = -1   ' '/' stops the engine for 5 s
    Private primingUntil As Double = -1   ' '6' runs the fuel pump for 3 s
    Private testInjectorCount As Integer
    Private testInjectorOn As Byte
    Private powerOnCount As Integer = 1
    Private ReadOnly counters(199) As Byte  ' event counters as 0x31 replies them

    ' Data logger: on the 32768 pages the program reads, as many whole records to a page as fit.
    ' A record is the timer (800 counts/s), then one word for each channel of the save list the
    ' program sent in its last setup write (0x1E, WriteSetupBlock), two for fuel consumption: rpm,
    ' TPS and MAP carry their values, the other channels 0. Records come at the update rate sent
    ' there too.
    Private Const LogPageCount As Integer = 32768
    Private Shared ReadOnly SaveListAt As Integer() = {137, 138, 139, 140, 179, 180, 181, 182, 196, 225, 226, 227,
                                                       305, 306, 307, 312, 313, 314, 315, 316, 325, 326}
    Private Shared ReadOnly LogRates As Double() = {100, 50, 33, 25, 20, 10, 1}
    Private ReadOnly logPages(LogPageCount - 1)() As Byte
    Private logPage As Integer
    Private logPos As Integer
    Private logWrapped As Boolean
    Private logEvent As Byte = 2           ' 2 armed, 3 running (DataAcqStatus R5)
    Private logNextAt As Double
    Private ReadOnly logStarts As New List(Of Integer)

    ' Trigger diagnostics capture: 1152 samples of 8 bytes (crank, cam, injectors, status, coils,
    ' tooth, rpm high, rpm low) over 4 revolutions of a 36-1 wheel.
    Private ReadOnly trigger(9215) As Byte
    Private triggerPeriod As Integer = 999

    Private Structure State
        Public Running As Boolean
        Public Rpm, Tps, Map, Air, Water, Battery As Integer
        Public Rpm1, Rpm2, Load1, Load2 As Integer
    End Structure

    Private Function Seconds() As Double
        Return clock.Elapsed.TotalSeconds
    End Function

    ''' <summary>The engine at time t: the throttle sweeps 5..95 % every 30 s and rpm, MAP follow it.</summary>
    Private Function Simulate(ByVal t As Double) As State
        Dim s As New State
        Dim throttle As Double = 0.5 - 0.45 * Math.Cos(2 * Math.PI * t / 30)
        s.Running = t >= stoppedUntil
        s.Tps = If(s.Running, CInt(throttle * 1000), 0)                             ' tenths of a %
        s.Rpm = If(s.Running, CInt(850 + throttle * 6000 + 25 * Math.Sin(t * 7)), 0)
        s.Map = If(s.Running, CInt(300 + throttle * 1150), 1470)                    ' hundredths of a psi
        s.Air = CInt(770 + 20 * Math.Sin(t / 20))                                   ' tenths of a deg F
        s.Water = CInt(Math.Min(1850, 700 + t * 6))
        s.Battery = If(s.Running, 1380, 1250)                                       ' hundredths of a V
        Dim b9 As Byte() = mem("09")
        s.Rpm1 = AxisIndex(b9, 117, RpmPoints, s.Rpm, s.Rpm / 12500.0)
        s.Load1 = AxisIndex(b9, 65, LoadPoints, s.Tps, s.Tps / 1000.0)
        s.Rpm2 = Math.Min(s.Rpm1 + 1, RpmPoints - 1)
        s.Load2 = Math.Min(s.Load1 + 1, LoadPoints - 1)
        Return s
    End Function

    ''' <summary>Index of value on a stored axis (block 0x09), or by fraction when the axis does not rise.</summary>
    Private Shared Function AxisIndex(ByVal b As Byte(), ByVal start As Integer, ByVal points As Integer,
                                      ByVal value As Integer, ByVal fraction As Double) As Integer
        Dim rising As Boolean = True
        For i As Integer = 1 To points - 1
            If Word(b, start + 2 * i) <= Word(b, start + 2 * i - 2) Then rising = False
        Next
        If Not rising Then Return Math.Max(0, Math.Min(points - 1, CInt(Math.Floor(fraction * (points - 1)))))
        Dim index As Integer = 0
        For i As Integer = 0 To points - 1
            If value >= Word(b, start + 2 * i) Then index = i
        Next
        Return index
    End Function

    ''' <summary>Replies of the live side, or Nothing when the command is not one of them.</summary>
    Private Function HandleLive(ByVal w As Byte()) As Byte()
        Dim cmd As Byte = w(2)
        Dim t As Double = Seconds()
        Select Case cmd
            Case &HA
                Return LiveData(t)
            Case &H46 ' 'F' tracer: table indexes
                Dim s As State = Simulate(t)
                Dim r As Byte() = Header(12, cmd)
                r(4) = CByte(s.Load1) : r(5) = CByte(s.Load2) : r(6) = CByte(s.Rpm1) : r(7) = CByte(s.Rpm2)
                r(8) = CByte(s.Load1) : r(9) = CByte(s.Load2) : r(10) = CByte(s.Rpm1) : r(11) = CByte(s.Rpm2)
                Return r
            Case &H10 ' live lambda
                Dim s As State = Simulate(t)
                Dim r As Byte() = Header(16, cmd)
                PutWord(r, 5, s.Rpm) : r(7) = CByte(s.Rpm1) : r(8) = CByte(s.Rpm2)
                PutWord(r, 9, s.Tps) : r(11) = CByte(s.Load1) : r(12) = CByte(s.Load2)
                PutWord(r, 13, MeasuredLambda(s, t))
                Return r
            Case &H31 ' event counters
                Dim r As Byte() = CType(counters.Clone(), Byte())
                r(0) = &H50 : r(1) = &H45 : r(2) = cmd : r(3) = &H7C
                PutWord(r, 147, powerOnCount)
                Return r
            Case &H30 ' '0' reset counters, flag W[6]; 9 also clears the power-on count
                Array.Clear(counters, 5, 142)
                If Arg(w, 6) = 9 Then powerOnCount = 0
                Program.Log("counters reset (flag " & Arg(w, 6) & ")")
                If Arg(w, 6) = 6 Then Return New Byte() {&H50, &H45, cmd, &H7C, 1, &H55}
                Return Ok()
            Case &H43 ' 'C' data expander live: one signed word (mV) for each of 12 channels
                Dim r As Byte() = Header(28, cmd)
                For i As Integer = 0 To 11
                    PutWord(r, 4 + 2 * i, CInt(400 * i + 200 * Math.Sin(t + i)))
                Next
                Return r
            Case &HB ' extra data: the stored unsigned and signed extras (block 0x08 198..229)
                Dim r As Byte() = Header(36, cmd)
                Array.Copy(mem("08"), 198, r, 4, 32)
                Return r
            Case &H2F ' '/' stop engine
                stoppedUntil = t + 5
                Return Ok()
            Case &H36 ' '6' prime fuel pump
                primingUntil = t + 3
                Return Ok()
            Case &H4C ' 'L' test injector: W6 injector, W7..8 on time, W9 on flag
                testInjectorOn = CByte(Arg(w, 9))
                If testInjectorOn <> 0 Then testInjectorCount += 1
                Return Ok()
            Case &HA0 ' logger directory: session count, then the first page of each session
                LogCatchUp(t)
                Dim r As Byte() = Header(306, cmd)
                PutWord(r, 4, logStarts.Count)
                For i As Integer = 0 To Math.Min(logStarts.Count, 128) - 1
                    PutWord(r, 6 + 2 * i, logStarts(i))
                Next
                Return r
            Case &HA1 ' logger page (W6..7) * 16 + W9
                LogCatchUp(t)
                Dim page As Integer = (Arg(w, 6) * 256 + Arg(w, 7)) * 16 + Arg(w, 9)
                Dim r As Byte() = Header(264, cmd)
                Dim data As Byte() = If(page < LogPageCount, logPages(page), Nothing)
                If data Is Nothing Then data = ErasedPage()
                Array.Copy(data, 0, r, 4, 256)
                Return r
            Case &HA6 ' logger file header, chunk W[6] of 4
                Dim r As Byte() = Header(264, cmd)
                Array.Copy(LogHeader(), (Arg(w, 6) And 3) * 256, r, 4, 256)
                Return r
            Case &HA2, &HA5 ' erase the log
                Array.Clear(logPages, 0, LogPageCount)
                logPage = 0 : logPos = 0 : logWrapped = False
                logStarts.Clear()
                If logEvent = 3 Then logStarts.Add(0)
                Return New Byte() {&H50, &H45, cmd, &H7C, &H5A, &H5A}
            Case &HA3 ' logger status: flash status (0 = not busy), event
                LogCatchUp(t)
                Return New Byte() {&H50, &H45, cmd, &H7C, 0, logEvent}
            Case &HA4 ' logger start/stop
                If logEvent = 3 Then
                    LogCatchUp(t)
                    logEvent = 2
                Else
                    If logStarts.Count > 0 Then LogWrite(New Byte(LogRecord(Simulate(t), t).Length - 1) {}) ' marker: a new file starts
                    logStarts.Add(logPage)
                    logEvent = 3
                    logNextAt = t
                End If
                Return Ok()
            Case &H79 ' 'y' start trigger diagnostics: W6 valid-rpm rate, W7 zero-rpm rate, W8 type, W9 pulse width
                Capture(Simulate(t).Rpm)
                Return Ok()
            Case &H78 ' 'x' stop: R7..8 sample period, R15 status, R16..17 wrap position
                Dim r As Byte() = Header(50, cmd)
                PutWord(r, 7, triggerPeriod)
                Return r
            Case &H7A, &H7B ' 'z' / '{' capture block W[6] (0..17): R4..5 sample count, 512 bytes from R6
                Dim r As Byte() = Header(560, cmd)
                PutWord(r, 4, 1152)
                If Arg(w, 6) < 18 Then Array.Copy(trigger, Arg(w, 6) * 512, r, 6, 512)
                Return r
        End Select
        Return Nothing
    End Function

    Private Function LiveData(ByVal t As Double) As Byte()
        Dim s As State = Simulate(t)
        LogCatchUp(t)
        Dim inUse As Integer = If(secondary, 4, 0)
        Dim c As Integer = s.Load1 * RpmPoints + s.Rpm1
        Dim fuelRaw As Integer = mem("T" & inUse)(c)
        Dim ignitionRaw As Integer = mem("T" & (inUse + 1))(c)
        Dim fuel As Integer = 0 ' hundredths of a ms, from the cell and openTimeRangeType (block 0x08 R20)
        If s.Running Then fuel = CInt((fuelRaw + 1) / 256.0 * (mem("08")(20) + 1) * 4 * 100)

        Dim r As Byte() = Header(540, &HA)
        PutWord(r, 4, s.Rpm)
        PutWord(r, 6, s.Air)
        PutWord(r, 8, s.Water)
        PutWord(r, 10, s.Tps)
        PutWord(r, 12, s.Map)
        PutWord(r, 14, fuel)
        PutWord(r, 17, (ignitionRaw - 40) * 5)        ' tenths of a degree
        PutWord(r, 19, s.Battery)
        PutWord(r, 39, 1470)                           ' barometer
        r(48) = CByte(3 Or If(tablesChanged, 4, 0) Or If(secondary, 8, 0)) ' bit 0 running, bit 1 no hardware fault
        tablesChanged = False
        r(49) = CByte(s.Load1) : r(50) = CByte(s.Load2) : r(51) = CByte(s.Rpm1) : r(52) = CByte(s.Rpm2)
        r(53) = 1                                     ' p2SystemStatus bit 0: the configuration is valid
        r(57) = 255 : r(58) = 255                     ' digital outputs enabled
        PutWord(r, 60, 500 + s.Tps * 4)                ' TPS volts, thousandths
        PutWord(r, 62, Math.Min(10000, CInt(fuel * s.Rpm / 1200.0))) ' injector duty, hundredths of a %
        PutWord(r, 113, MeasuredLambda(s, t))
        PutWord(r, 116, mem("T" & (inUse + 2))(c) * 10) ' desired lambda, thousandths
        PutWord(r, 126, CInt(t * 1000) Mod 65536)
        PutWord(r, 129, 512)
        r(172) = 4 : r(173) = 4                       ' injectors, coils
        PutWord(r, 174, 300)
        r(177) = CByte(If(logWrapped, 1, 0))
        r(351) = CByte(If(s.Running OrElse t < primingUntil, 1, 0))
        PutWord(r, 443, testInjectorCount)
        r(445) = testInjectorOn
        PutWord(r, 506, logPage \ 16)
        r(508) = CByte(logPage Mod 16)
        Return r
    End Function

    ''' <summary>Measured lambda in thousandths: the desired cell with a small wobble.</summary>
    Private Function MeasuredLambda(ByVal s As State, ByVal t As Double) As Integer
        If Not s.Running Then Return 0
        Dim desired As Integer = mem("T" & (If(secondary, 4, 0) + 2))(s.Load1 * RpmPoints + s.Rpm1) * 10
        Return CInt(desired * (1 + 0.02 * Math.Sin(t * 3)))
    End Function

    ''' <summary>Called by Reboot.</summary>
    Private Sub Restarted()
        powerOnCount += 1
        logEvent = 2
        stoppedUntil = -1
    End Sub

    Private Sub LogCatchUp(ByVal t As Double)
        If logEvent <> 3 Then Return
        Dim n As Integer = 0
        Dim rate As Byte = SetupByte(183)
        While logNextAt <= t AndAlso n < 600
            LogWrite(LogRecord(Simulate(logNextAt), logNextAt))
            logNextAt += 1 / If(rate < LogRates.Length, LogRates(rate), 100)
            n += 1
        End While
        If logNextAt <= t Then logNextAt = t
    End Sub

    ''' <summary>Byte i of the program's last setup write (0x1E), 0 before the first.</summary>
    Private Function SetupByte(ByVal i As Integer) As Byte
        Dim w As Byte() = Nothing
        If mem.TryGetValue("1E", w) AndAlso i < w.Length Then Return w(i)
        Return 0
    End Function

    Private Function SaveList(ByVal i As Integer) As Byte
        Return SetupByte(SaveListAt(i))
    End Function

    Private Function LogRecord(ByVal s As State, ByVal t As Double) As Byte()
        Dim rec As New List(Of Byte)
        Dim timer As Integer = CInt(t * 800) Mod 65536
        rec.Add(CByte(timer \ 256)) : rec.Add(CByte(timer Mod 256))
        For bit As Integer = 0 To 22 * 8 - 1
            If (SaveList(bit \ 8) And (1 << (bit Mod 8))) = 0 Then Continue For
            Dim value As Integer = If(bit = 0, s.Rpm, If(bit = 4, s.Tps, If(bit = 6, s.Map, 0)))
            rec.Add(CByte(value \ 256)) : rec.Add(CByte(value Mod 256))
            If bit = 14 Then rec.Add(0) : rec.Add(0)
        Next
        Return rec.ToArray()
    End Function

    Private Sub LogWrite(ByVal rec As Byte())
        If logPages(logPage) Is Nothing Then logPages(logPage) = ErasedPage()
        Array.Copy(rec, 0, logPages(logPage), logPos, rec.Length)
        logPos += rec.Length
        If logPos + rec.Length > 256 Then
            logPos = 0
            logPage += 1
            If logPage = LogPageCount Then
                logPage = 0
                logWrapped = True
            End If
            logPages(logPage) = ErasedPage()
        End If
    End Sub

    Private Shared Function ErasedPage() As Byte()
        Dim p(255) As Byte
        For i As Integer = 0 To 255
            p(i) = &HFF
        Next
        Return p
    End Function

    ''' <summary>The 4 x 256-byte file header the program's DecodeFileHeader reads.</summary>
    Private Function LogHeader() As Byte()
        Dim h(1023) As Byte
        h(0) = &HAA : h(1) = &H55
        h(2) = CByte(logStarts.Count Mod 256)       ' file number
        For i As Integer = 0 To 11                  ' the save list: the channels each record holds
            h(3 + i) = SaveList(i)
        Next
        h(221) = SaveList(12) : h(222) = SaveList(13) : h(223) = SaveList(14)
        For i As Integer = 15 To 19
            h(217 + i) = SaveList(i)
        Next
        h(253) = SaveList(20) : h(254) = SaveList(21)
        h(15) = mem("08")(6)                        ' pressure units
        h(16) = mem("08")(5)                        ' temperature units
        Array.Copy(GetBlock("13"), 6, h, 21, 176)   ' analog and frequency names, scales, offsets
        h(256) = &HBB : h(257) = &H66
        Array.Copy(GetBlock("41"), 4, h, 259, 192)  ' data expander channels
        h(512) = &HCC : h(513) = &H77
        h(768) = &HDD : h(769) = &H88
        Return h
    End Function

    Private Sub Capture(ByVal rpm As Integer)
        Array.Clear(trigger, 0, trigger.Length)
        triggerPeriod = 999
        If rpm <= 0 Then Return
        triggerPeriod = Math.Max(0, CInt(4 * 60000.0 / rpm / 1.152) - 1)
        For i As Integer = 0 To 1151
            Dim k As Integer = i * 8
            Dim cycle As Integer = i Mod 576            ' two revolutions
            Dim tooth As Integer = (i Mod 288) \ 8      ' 36 tooth places a revolution
            Dim injectors As Integer = 0, coils As Integer = 0
            For cyl As Integer = 0 To 3
                If (cycle - cyl * 144 + 576) Mod 576 < 20 Then injectors = injectors Or (1 << cyl)
                If (cycle - cyl * 144 - 100 + 1152) Mod 576 < 6 Then coils = coils Or (1 << cyl)
            Next
            Dim toothHigh As Boolean = tooth <> 35 AndAlso i Mod 8 < 4
            trigger(k) = CByte(If(toothHigh, 200, 20))  ' crank and cam sensors, analog counts
            trigger(k + 1) = CByte(If(cycle < 8, 200, 20))
            trigger(k + 2) = CByte(injectors)
            trigger(k + 3) = CByte(If(toothHigh, 4, 0) Or If(cycle < 8, 1, 0)) ' status: trigger, sync
            trigger(k + 4) = CByte(coils)
            trigger(k + 5) = CByte(tooth)
            PutWord(trigger, k + 6, rpm)
        Next
    End Sub

End Class
