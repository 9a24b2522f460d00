' Stands in for the ECU device on 127.0.0.1 so the program's own code can run against it.
' This file holds the stand-in's memory and answers each request from it: a plain stand-in, not a
' rebuild of the device. Request and reply layouts follow the program's src/frmEthernet*.vb and
' src/frmLoad.vb; offsets below are byte positions in the request (W) and in the reply (R).

Partial Public Class Ecu

    Private Const RpmPoints As Integer = 25
    Private Const LoadPoints As Integer = 26
    Private Const Cells As Integer = RpmPoints * LoadPoints   ' 650, cell = load * 25 + rpm

    ' Every block of the memory, by name: "T0".."T7" the table sets (id = kind + 4 * set; kind 0
    ' fuel, 1 ignition, 2 desired lambda, 3 lambda flags; set 0 primary, 1 secondary), "AFR" the
    ' AFR correction table, "XA" the extra array, and the read blocks as whole replies by their
    ' read command in hex ("08", "09", "44", ...), indexed ones as "3E.n", "3F.n", "40.n", and "1E"
    ' the last setup write as it came.
    Private mem As Dictionary(Of String, Byte())
    ' What Save (0x32) stored; Reboot ('R') goes back to it.
    Private flash As Dictionary(Of String, Byte())
    Private writesSinceSave As Integer
    Private secondary As Boolean = False      ' table set in use (live byte 48 bit 3)
    Private tablesChanged As Boolean = False  ' live byte 48 bit 2, set once after Reset EEPROM

    ' Reply length of each read block, and the slot count of the indexed ones.
    Private Shared ReadOnly BlockSize As New Dictionary(Of String, Integer) From {
        {"08", 700}, {"09", 700}, {"13", 400}, {"3C", 64}, {"3D", 64}, {"3E", 200}, {"3F", 100},
        {"40", 200}, {"41", 250}, {"44", 200}, {"45", 200}, {"47", 350}, {"48", 100}, {"49", 160},
        {"4A", 100}, {"4D", 100}, {"4E", 60}, {"82", 100}}
    Private Shared ReadOnly Slots As New Dictionary(Of String, Integer) From {{"3E", 8}, {"3F", 6}, {"40", 8}}

    ' Where each write lands: "write-command W-start block R-start length". Length 0 copies as much
    ' as fits. Block "xx.*" takes its slot from W[6]. Idle ('#') lands field by field where
    ' ReadIdle reads it, which is not always one byte before where WriteIdle puts it: the disable
    ' and adaptive fields (the idle target positions are not read back). The settings
    ' writes (0x1E and the others that fill blocks 0x08/0x09) are split field by field into the
    ' positions ReadOther and ReadOtherTwo read them from; a few 0x1E fields also land in the blocks
    ' that read them later in GetEcuData (comp enables, starting, accel, basic-mode password,
    ' user-array enables).
    Private Shared ReadOnly MapText As String() = {
        "23 6 44 5 130", "23 144 44 143 32", "23 176 44 135 7", "23 183 44 175 2", "23 186 44 177 9",
        "56 6 45 5 0", "57 6 47 5 0", "58 6 48 5 0",
        "59 6 49 5 0", "5A 6 4A 5 0",
        "5C 6 4D 5 0", "5D 6 4E 5 0", "83 6 82 5 0", "27 6 3C 5 0", "28 6 3D 5 16", "26 6 13 6 0",
        "54 6 41 4 0", "29 7 3E.* 4 0", "2B 7 3F.* 4 0", "51 7 40.* 4 0",
        "1E 6 08 5 17", "1E 23 08 42 1", "1E 23 3F.4 4 1", "1E 24 08 41 1", "1E 25 09 656 1",
        "1E 26 08 25 3", "1E 29 09 287 1", "1E 30 08 29 12", "1E 44 08 43 17", "1E 45 3F.0 4 1",
        "1E 46 3F.1 4 1", "1E 48 45 10 1", "1E 49 47 5 1", "1E 52 3F.2 4 1", "1E 53 3F.3 4 1",
        "1E 54 45 5 1", "1E 61 08 22 1", "1E 62 08 96 2", "1E 64 08 24 1", "1E 65 08 169 3",
        "1E 69 08 129 6", "1E 75 45 8 2", "1E 77 08 118 5", "1E 82 08 116 2", "1E 84 08 115 1",
        "1E 85 08 60 2", "1E 87 08 123 6", "1E 93 08 464 5", "1E 100 08 98 2", "1E 102 09 327 1",
        "1E 103 08 143 1", "1E 104 08 168 1", "1E 105 08 294 4", "1E 109 08 144 4",
        "1E 113 08 172 10", "1E 123 08 107 1", "1E 123 08 112 1", "1E 124 08 113 1",
        "1E 125 08 183 1", "1E 126 08 597 2", "1E 135 45 6 2", "1E 137 09 168 9",
        "1E 144 3F.5 4 1", "1E 146 09 247 1", "1E 147 09 246 1", "1E 148 09 283 4",
        "1E 152 09 288 4", "1E 156 09 292 3", "1E 159 09 295 20", "1E 179 09 319 8",
        "1E 187 08 182 1", "1E 188 09 328 5", "1E 193 09 336 5", "1E 198 09 341 24",
        "1E 222 09 365 2", "1E 225 09 395 11", "1E 236 09 430 7", "1E 243 09 441 16",
        "1E 260 08 280 14", "1E 274 3D 21 16", "1E 296 40.0 4 1", "1E 297 40.1 4 1",
        "1E 298 40.2 4 1", "1E 299 40.3 4 1", "1E 300 40.4 4 1", "1E 301 40.5 4 1",
        "1E 302 40.6 4 1", "1E 303 40.7 4 1", "1E 304 08 487 4", "1E 308 08 137 6",
        "1E 314 08 148 10", "1E 324 08 564 5", "1E 328 08 159 1", "1E 329 08 573 8",
        "1E 337 08 160 1",
        "1F 6 08 62 34", "1F 40 09 177 68", "1F 108 09 457 102",
        "20 6 09 368 24",
        "21 6 08 161 7", "21 13 09 15 50", "21 63 09 333 3", "21 66 09 567 16", "21 82 08 477 10",
        "21 92 08 472 1",
        "22 6 09 65 102",
        "25 6 09 248 1", "25 9 09 251 32", "25 41 09 315 4", "25 45 09 559 8", "25 53 08 101 6",
        "25 59 08 108 4", "25 63 08 114 1", "25 64 08 469 2", "25 66 08 135 2", "25 68 08 471 1",
        "25 69 08 581 16",
        "2C 6 08 198 32", "2D 6 08 230 50",
        "50 6 09 406 14", "50 22 09 424 2", "50 24 09 422 2", "50 26 09 426 4", "50 30 09 437 4",
        "50 34 08 460 4", "50 38 08 298 162", "50 200 08 473 4", "50 204 08 569 4",
        "53 6 09 583 73", "53 79 09 657 1", "53 80 08 491 73", "53 153 09 420 1"}

    Private Structure FieldMap
        Public Cmd As Byte
        Public WStart As Integer
        Public Block As String
        Public RStart As Integer
        Public Length As Integer
    End Structure

    Private ReadOnly maps As New List(Of FieldMap)

    ' Firmware load (frmLoad.vb)
    Private bootMode As Boolean        ' Hello answers "B1" after 'B}' until Reboot
    Private p2Boot As Boolean          ' 'n|' answers "B2" after 'b|' until the last 'q|' record
    Public FirmwareRecords As Integer  ' 'W'+7F records received (printed as they come)
    Public P2Records As Integer        ' 'q|' records received

    ' Write-only commands the program sends; kept so a later look can see them.
    Private diagnosticOutputs As Byte() = New Byte(12) {}
    Private sliderFuelTrim As Integer
    Private sliderIgnitionTrim As Integer
    Private ReadOnly temperatureArrays As New Dictionary(Of Integer, Byte())

    Public Sub New()
        For Each line As String In MapText
            Dim f As String() = line.Split(" "c)
            maps.Add(New FieldMap With {.Cmd = Convert.ToByte(f(0), 16), .WStart = CInt(f(1)), .Block = f(2),
                                        .RStart = CInt(f(3)), .Length = CInt(f(4))})
        Next
        mem = Defaults()
        flash = Copy(mem)
    End Sub

    ''' <summary>The reply to one request, or Nothing where the device sends none.</summary>
    Public Function Handle(ByVal w As Byte(), ByVal sender As IPAddress) As Byte()
        If w.Length < 4 OrElse w(0) <> &H50 OrElse w(1) <> &H45 Then Return Nothing
        Dim cmd As Byte = w(2)
        Dim sep As Byte = w(3)
        Select Case cmd
            Case &H68 ' 'h' Hello
                Dim ipBytes As Byte() = IPAddress.Loopback.GetAddressBytes()
                Return New Byte() {&H50, &H45, &H68, 0, CByte(AscW(If(bootMode, "B"c, "E"c))), &H31,
                                   ipBytes(0), ipBytes(1), ipBytes(2), ipBytes(3), &H2, &H45, &H43, &H55, 0, 1}
            Case &H11 ' version: hardware 0, P1 4.0.13.0, P2 all 255 (single processor), boot 1.0.0
                Dim r As Byte() = Header(64, cmd)
                r(5) = 0 : r(6) = 4 : r(7) = 0 : r(8) = 13
                r(9) = 255 : r(10) = 255 : r(11) = 255 : r(12) = 255
                r(13) = 0 : r(14) = 1 : r(15) = 0 : r(16) = 0
                Return r
            Case &H76 ' 'v' verify IP: ECU address, then the PC's
                Dim r As Byte() = Header(12, cmd)
                Array.Copy(IPAddress.Loopback.GetAddressBytes(), 0, r, 4, 4)
                Array.Copy(sender.GetAddressBytes(), 0, r, 8, 4)
                Return r
            Case &H4, &H5, &H6, &H4B ' fuel, ignition, desired lambda, lambda flags of the set in use
                Dim kind As Integer = If(cmd = &H4B, 3, cmd - 4)
                Return TableReply(mem("T" & (kind + If(secondary, 4, 0))), cmd)
            Case &HF ' AFR correction
                Return TableReply(mem("AFR"), cmd)
            Case &H12 ' table by id W[6]
                Return TableReply(mem("T" & (Arg(w, 6) And 7)), cmd)
            Case &HE ' extra array
                Dim r As Byte() = Header(656, cmd)
                Array.Copy(mem("XA"), 0, r, 4, 652)
                Return r
            Case &H14, &H15, &H16 ' fuel, ignition, lambda block: W6..9 load min/max, rpm min/max
                Dim t As Byte() = mem("T" & (cmd - &H14 + If(secondary, 4, 0)))
                Dim p As Integer = 10
                For load As Integer = Arg(w, 6) To Arg(w, 7)
                    For rpm As Integer = Arg(w, 8) To Arg(w, 9)
                        If p < w.Length AndAlso load < LoadPoints AndAlso rpm < RpmPoints Then t(load * RpmPoints + rpm) = w(p)
                        p += 1
                    Next
                Next
                Return Written()
            Case &H24 ' '$' whole table, id W[6], cells from W[7]
                Array.Copy(w, 7, mem("T" & (Arg(w, 6) And 7)), 0, Math.Max(0, Math.Min(Cells, w.Length - 7)))
                Return Written()
            Case &H5B ' '[' lambda flags of the set in use from W[6]
                Array.Copy(w, 6, mem("T" & (3 + If(secondary, 4, 0))), 0, Math.Max(0, Math.Min(Cells, w.Length - 6)))
                Return Written()
            Case &H33 ' '3' reset AFR correction: W6..7 load min/max, W8..9 rpm min/max
                For load As Integer = Arg(w, 6) To Math.Min(Arg(w, 7), LoadPoints - 1)
                    For rpm As Integer = Arg(w, 8) To Math.Min(Arg(w, 9), RpmPoints - 1)
                        mem("AFR")(load * RpmPoints + rpm) = 0
                    Next
                Next
                Return Written()
            Case &H17 ' extra array: W6..7 first index, W8..9 last, data from W10
                Dim p As Integer = 10
                For i As Integer = Arg(w, 6) * 256 + Arg(w, 7) To Arg(w, 8) * 256 + Arg(w, 9)
                    If i < 652 AndAlso p < w.Length Then mem("XA")(i) = w(p)
                    p += 1
                Next
                Return Written()
            Case &H32 ' Save: store the memory; R4..5 the number of writes since the last save
                flash = Copy(mem)
                Dim code As Integer = Math.Min(writesSinceSave, 4095)
                writesSinceSave = 0
                Return New Byte() {&H50, &H45, cmd, sep, CByte(code \ 256), CByte(code Mod 256)}
            Case &H52 ' 'R' Reboot: back to what was saved, no reply
                mem = Copy(flash)
                bootMode = False
                Restarted()
                Return Nothing
            Case &H2A ' '*' Reset EEPROM: defaults; live bit 2 tells the program to re-read tables
                mem = Defaults()
                flash = Copy(mem)
                tablesChanged = True
                Return Ok()
            Case &H34 ' '4' temperature array W[6], values from W[7]
                temperatureArrays(Arg(w, 6)) = Slice(w, 7)
                Return Written()
            Case &H2E ' '.' diagnostic outputs, 13 bytes from W[6]
                diagnosticOutputs = Slice(w, 6)
                Return Ok()
            Case &H55 ' 'U' slider trims: fuel W6..7, ignition W8..9 (signed)
                sliderFuelTrim = Signed(Arg(w, 6), Arg(w, 7))
                sliderIgnitionTrim = Signed(Arg(w, 8), Arg(w, 9))
                Return Ok()
            Case &H57
                If sep = &H7F Then ' 'W'+7F firmware record
                    FirmwareRecords += 1
                    Program.Log("firmware record " & FirmwareRecords & " (" & w.Length & " bytes)")
                    Return New Byte() {&H50, &H45, cmd, sep, &HC0, 0}
                End If
            Case &H42 ' 'B}' erase boot sector: the unit restarts into its bootloader, no reply
                bootMode = True
                Return Nothing
            Case &H65 ' 'e}' erase flash (P1) / 'e|' erase flash (P2)
                Return New Byte() {&H50, &H45, cmd, sep, CByte(If(sep = &H7D, &HC0, 0)), 0}
            Case &H77 ' 'w~' write flash setup
                Return New Byte() {&H50, &H45, cmd, sep, &HC0, 1}
            Case &H6E ' 'n|' P2 hello
                Return New Byte() {&H50, &H45, cmd, sep, CByte(AscW(If(p2Boot, "B"c, "E"c))), &H32}
            Case &H62 ' 'b|' P2 erase boot sector
                p2Boot = True
                Return New Byte() {&H50, &H45, cmd, sep, &H42, 0}
            Case &H72 ' 'r|' P2 load setup / load record
                Return New Byte() {&H50, &H45, cmd, sep, 1, 0}
            Case &H71 ' 'q|' P2 record; the last one (address or length 0) gets no reply
                If Arg(w, 6) + Arg(w, 7) * 256 = 0 OrElse Arg(w, 8) + Arg(w, 9) * 256 = 0 Then
                    p2Boot = False
                    Program.Log("P2 load done after " & P2Records & " records")
                    Return Nothing
                End If
                P2Records += 1
                Program.Log("P2 record " & P2Records & " (" & w.Length & " bytes)")
                Return New Byte() {&H50, &H45, cmd, sep, &HC0, 0}
        End Select

        Dim live As Byte() = HandleLive(w)
        If live IsNot Nothing Then Return live

        Dim key As String = cmd.ToString("X2")
        If BlockSize.ContainsKey(key) Then ' a read block
            Dim block As Byte() = Nothing
            If Slots.ContainsKey(key) Then
                If Arg(w, 6) < Slots(key) Then block = GetBlock(key & "." & Arg(w, 6))
            Else
                block = GetBlock(key)
            End If
            Dim r As Byte() = If(block Is Nothing, New Byte(BlockSize(key) - 1) {}, CType(block.Clone(), Byte()))
            r(0) = &H50 : r(1) = &H45 : r(2) = cmd : r(3) = &H7C
            Return r
        End If

        If cmd = &H1E Then mem("1E") = CType(w.Clone(), Byte()) ' kept whole: the data logger's save list and rate
        If ApplyMaps(w) Then Return Written()
        Program.Log("no answer for " & Program.Describe(w) & " (" & w.Length & " bytes)")
        Return Nothing
    End Function

    ''' <summary>Copies the request's payload into every block its write command fills.</summary>
    Private Function ApplyMaps(ByVal w As Byte()) As Boolean
        Dim found As Boolean = False
        For Each m As FieldMap In maps
            If m.Cmd <> w(2) Then Continue For
            found = True
            Dim key As String = m.Block
            If key.EndsWith(".*") Then
                Dim prefix As String = key.Substring(0, 2)
                If Arg(w, 6) >= Slots(prefix) Then Continue For
                key = prefix & "." & Arg(w, 6)
            End If
            Dim b As Byte() = GetBlock(key)
            Dim n As Integer = Math.Min(w.Length - m.WStart, b.Length - m.RStart)
            If m.Length > 0 Then n = Math.Min(n, m.Length)
            If n > 0 Then Array.Copy(w, m.WStart, b, m.RStart, n)
        Next
        Return found
    End Function

    Private Function GetBlock(ByVal key As String) As Byte()
        If Not mem.ContainsKey(key) Then mem(key) = New Byte(BlockSize(key.Substring(0, 2)) - 1) {}
        Return mem(key)
    End Function

    ''' <summary>The memory after Reset EEPROM: plausible tables, no password, axes and stoich ratios.</summary>
    Private Function Defaults() As Dictionary(Of String, Byte())
        Dim m As New Dictionary(Of String, Byte())
        For s As Integer = 0 To 1
            Dim fuel(Cells - 1) As Byte, ign(Cells - 1) As Byte, lam(Cells - 1) As Byte, flags(Cells - 1) As Byte
            For load As Integer = 0 To LoadPoints - 1
                For rpm As Integer = 0 To RpmPoints - 1
                    Dim c As Integer = load * RpmPoints + rpm
                    fuel(c) = CByte(20 + load * 8 + rpm + s * 5)      ' raw open time
                    ign(c) = CByte(60 + rpm * 2 - load)               ' (raw - 40) / 2 degrees
                    lam(c) = CByte(100 - (load * 15) \ 25)            ' lambda * 100
                    flags(c) = CByte(If(load < 18, 1, 0))
                Next
            Next
            m("T" & (s * 4)) = fuel : m("T" & (s * 4 + 1)) = ign : m("T" & (s * 4 + 2)) = lam : m("T" & (s * 4 + 3)) = flags
        Next
        m("AFR") = New Byte(Cells - 1) {}
        Dim extra(651) As Byte
        For i As Integer = 0 To 651
            extra(i) = &HFF
        Next
        m("XA") = extra
        Dim b8(699) As Byte, b9(699) As Byte
        b8(20) = 1                                    ' openTimeRangeType
        b8(11) = 2 : b8(12) = 1 : b8(13) = 2 : b8(14) = 2 ' MAP (1 bar), TPS, air and coolant sensors fitted
        b8(43) = 1 : b8(50) = 1                       ' fuel and ignition enabled
        PutWord(b8, 464, 1470) : PutWord(b8, 466, 1470) ' stoich ratios * 100
        For i As Integer = 0 To LoadPoints - 1
            PutWord(b9, 65 + i * 2, i * 40)           ' load axis, tenths of a percent
        Next
        For i As Integer = 0 To RpmPoints - 1
            PutWord(b9, 117 + i * 2, 500 + i * 500)   ' rpm axis
        Next
        PutWord(b9, 430, 1000) : PutWord(b9, 432, -200) ' ignition angle limits, tenths of a degree
        m("08") = b8 : m("09") = b9
        Return m
    End Function

    Private Shared Function Copy(ByVal source As Dictionary(Of String, Byte())) As Dictionary(Of String, Byte())
        Dim result As New Dictionary(Of String, Byte())
        For Each kv As KeyValuePair(Of String, Byte()) In source
            result(kv.Key) = CType(kv.Value.Clone(), Byte())
        Next
        Return result
    End Function

    Private Function TableReply(ByVal table As Byte(), ByVal cmd As Byte) As Byte()
        Dim r As Byte() = Header(654, cmd)
        Array.Copy(table, 0, r, 4, Cells)
        Return r
    End Function

    Private Shared Function Header(ByVal length As Integer, ByVal cmd As Byte) As Byte()
        Dim r(length - 1) As Byte
        r(0) = &H50 : r(1) = &H45 : r(2) = cmd : r(3) = &H7C
        Return r
    End Function

    ''' <summary>The OK reply CheckForOK accepts: 6 bytes, R4 = R5 = 0x5A.</summary>
    Private Shared Function Ok() As Byte()
        Return New Byte() {&H50, &H45, &HFF, &H7C, &H5A, &H5A}
    End Function

    Private Function Written() As Byte()
        writesSinceSave += 1
        Return Ok()
    End Function

    ''' <summary>Request byte i, or 0 past the end of a short request.</summary>
    Private Shared Function Arg(ByVal w As Byte(), ByVal i As Integer) As Integer
        Return If(i < w.Length, w(i), 0)
    End Function

    Private Shared Function Slice(ByVal w As Byte(), ByVal start As Integer) As Byte()
        Dim r(Math.Max(0, w.Length - start) - 1) As Byte
        If r.Length > 0 Then Array.Copy(w, start, r, 0, r.Length)
        Return r
    End Function

    Private Shared Function Signed(ByVal high As Integer, ByVal low As Integer) As Integer
        Dim v As Integer = high * 256 + low
        Return If(v > 32767, v - 65536, v)
    End Function

    Private Shared Function Word(ByVal b As Byte(), ByVal i As Integer) As Integer
        Return b(i) * 256 + b(i + 1)
    End Function

    ''' <summary>Big-endian 16-bit value; negative values as two's complement.</summary>
    Private Shared Sub PutWord(ByVal b As Byte(), ByVal i As Integer, ByVal value As Integer)
        Dim v As Integer = value And &HFFFF
        b(i) = CByte(v \ 256)
        b(i + 1) = CByte(v Mod 256)
    End Sub

End Class
