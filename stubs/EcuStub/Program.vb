' Stands in for the ECU device on 127.0.0.1 so the program's own code can run against it.
' It is a plain stand-in that answers the program's UDP requests from the memory it keeps,
' not a rebuild of the device.
'
' Usage: mono EcuStub.exe [--port N] [--reply-port N] [--verbose]
'   --port        UDP port it binds on 127.0.0.1 (default 54321)
'   --reply-port  port on the sender's address that replies go to (default 54322)
'   --verbose     print one line for every request

Module Program

    Public EcuPort As Integer = 54321
    Public ReplyPort As Integer = 54322
    Public Verbose As Boolean = False

    Function Main(ByVal args As String()) As Integer
        Dim i As Integer = 0
        While i < args.Length
            Select Case args(i)
                Case "--port"
                    i += 1
                    EcuPort = CInt(args(i))
                Case "--reply-port"
                    i += 1
                    ReplyPort = CInt(args(i))
                Case "--verbose"
                    Verbose = True
                Case Else
                    Console.Error.WriteLine("unknown argument " & args(i))
                    Return 2
            End Select
            i += 1
        End While

        ' One stand-in at a time on this machine: two would take the program's socket pair over from
        ' each other without end (see Link). The token is a socket on EcuPort - 1 bound without
        ' ReuseAddress (Mono sets it by default); the system frees it when the process ends. A
        ' stand-in whose starter has gone ends too, so none is left holding the token.
        Dim token As New Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp)
        token.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, False)
        Do
            Try
                token.Bind(New IPEndPoint(IPAddress.Loopback, EcuPort - 1))
                Exit Do
            Catch ex As SocketException
                If Not StarterAlive() Then Return 1
                Threading.Thread.Sleep(200)
            End Try
        Loop

        Dim ecu As New Ecu()
        Dim udp As New Link(IPAddress.Loopback, EcuPort)
        Log("ECU stand-in listening on 127.0.0.1:" & EcuPort & ", replies to port " & ReplyPort)

        ' Set when the program's own socket has taken a datagram: it (re)connects that socket right
        ' before each Hello, so the Hello went there and is answered here unless a Hello still comes
        ' in within 50 ms.
        Dim helloOwed As Boolean = False
        Dim owedSince As DateTime = DateTime.MinValue

        Do
            If Not StarterAlive() Then Return 0
            Dim sender As IPEndPoint = Nothing
            Dim request As Byte() = udp.Receive(sender, If(helloOwed, 10, 100))
            If udp.Watch() Then
                helloOwed = True
                owedSince = DateTime.UtcNow
            End If
            If helloOwed AndAlso request IsNot Nothing AndAlso request.Length > 2 AndAlso request(2) = &H68 Then helloOwed = False
            If helloOwed AndAlso (DateTime.UtcNow - owedSince).TotalMilliseconds > 50 Then
                helloOwed = False
                Log("answering the Hello that the program's own socket took")
                udp.Send(ecu.Handle(New Byte() {&H50, &H45, &H68, &H7B, 0}, IPAddress.Loopback), New IPEndPoint(IPAddress.Loopback, ReplyPort))
            End If
            If request IsNot Nothing Then
                Dim reply As Byte() = Nothing
                Try
                    reply = ecu.Handle(request, sender.Address)
                Catch ex As Exception
                    Log("error on request " & Describe(request) & ": " & ex.Message)
                End Try
                If Verbose Then
                    Log(Describe(request) & " (" & request.Length & " bytes) -> " & If(reply Is Nothing, "no reply", reply.Length & " bytes"))
                End If
                If reply IsNot Nothing Then udp.Send(reply, New IPEndPoint(sender.Address, ReplyPort))
            End If
        Loop
    End Function

    Private ReadOnly starter As String = ParentId()

    ''' <summary>False once the process that started the stand-in has ended (its parent id changed).</summary>
    Private Function StarterAlive() As Boolean
        Return ParentId() = starter
    End Function

    ''' <summary>The parent process id from /proc/self/stat ("pid (name) state ppid ..."), or "" without /proc.</summary>
    Private Function ParentId() As String
        If Not File.Exists("/proc/self/stat") Then Return ""
        Dim stat As String = File.ReadAllText("/proc/self/stat")
        Return stat.Substring(stat.LastIndexOf(")"c) + 2).Split(" "c)(1)
    End Function

    Public Sub Log(ByVal text As String)
        Console.WriteLine(text)
        Console.Out.Flush()
    End Sub

    ''' <summary>Command byte and separator of a request as text, e.g. "PE 0A|".</summary>
    Public Function Describe(ByVal request As Byte()) As String
        If request.Length < 4 Then Return "short request"
        Return "PE " & request(2).ToString("X2") & "/" & request(3).ToString("X2")
    End Function

End Module
