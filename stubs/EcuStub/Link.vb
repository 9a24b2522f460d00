' Stands in for the ECU device on 127.0.0.1 so the program's own code can run against it.
' This file is the UDP link of the stand-in: a plain stand-in, not a rebuild of the device.
'
' The program binds port 54321 itself (its sending socket) and, once it has connected that socket
' to 127.0.0.1:54321, its requests go from 127.0.0.1:54321 to 127.0.0.1:54321. Two sockets listen
' here, both with ReuseAddress set before the bind:
'  - anySock, bound to 127.0.0.1:54321, gets datagrams from any other sender;
'  - selfSock, bound to 127.0.0.1:54321 and connected to 127.0.0.1:54321, gets the datagrams that
'    come from port 54321 itself, i.e. the program's.
' Linux hands a datagram to the connected socket with that address pair that was (re)connected
' last. When the program connects its own socket after selfSock, that socket takes its own
' requests (it never reads them, so they stay queued or are dropped there). Watch looks in
' /proc/net/udp and opens a fresh selfSock whenever another socket on the same pair has taken a
' datagram since the last look. The program connects its socket in FindTheEcu (again at each Find
' ECU) right before it sends Hello, so that Hello lands on its own socket; Watch reports the
' re-hook and the caller answers that Hello (see Program.Main).

Public Class Link

    Private ReadOnly ip As IPAddress
    Private ReadOnly port As Integer
    Private ReadOnly anySock As Socket
    Private selfSock As Socket
    Private ReadOnly pending As New Queue(Of KeyValuePair(Of Byte(), IPEndPoint))
    Private mine As String = ""                        ' inode of selfSock
    Private seen As Dictionary(Of String, Long)         ' paired sockets: inode -> datagrams taken
    Private lastWatch As DateTime = DateTime.MinValue

    Public Sub New(ByVal address As IPAddress, ByVal udpPort As Integer)
        ip = address
        port = udpPort
        anySock = Open(False)
        Rehook()
    End Sub

    Private Function Open(ByVal connectToSelf As Boolean) As Socket
        Dim s As New Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp)
        s.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, True)
        s.Bind(New IPEndPoint(ip, port))
        If connectToSelf Then s.Connect(New IPEndPoint(ip, port))
        Return s
    End Function

    ''' <summary>Next datagram, or Nothing after timeoutMs without one.</summary>
    Public Function Receive(ByRef sender As IPEndPoint, ByVal timeoutMs As Integer) As Byte()
        If pending.Count > 0 Then
            Dim item = pending.Dequeue()
            sender = item.Value
            Return item.Key
        End If
        Dim ready As New List(Of Socket) From {selfSock, anySock}
        Socket.Select(ready, Nothing, Nothing, timeoutMs * 1000)
        If ready.Count = 0 Then Return Nothing
        Return ReadFrom(ready(0), sender)
    End Function

    Private Function ReadFrom(ByVal s As Socket, ByRef sender As IPEndPoint) As Byte()
        Dim buffer(65535) As Byte
        Dim from As EndPoint = New IPEndPoint(IPAddress.Any, 0)
        Try
            Dim n As Integer = s.ReceiveFrom(buffer, from)
            sender = CType(from, IPEndPoint)
            Dim data(n - 1) As Byte
            Array.Copy(buffer, data, n)
            Return data
        Catch ex As SocketException
            Return Nothing
        End Try
    End Function

    Public Sub Send(ByVal data As Byte(), ByVal target As IPEndPoint)
        Try
            anySock.SendTo(data, target)
        Catch ex As SocketException
            Program.Log("send failed: " & ex.Message)
        End Try
    End Sub

    ''' <summary>Re-opens selfSock when another socket on our address pair took a datagram; True then.</summary>
    Public Function Watch() As Boolean
        If (DateTime.UtcNow - lastWatch).TotalMilliseconds < 100 Then Return False
        lastWatch = DateTime.UtcNow
        Dim now As Dictionary(Of String, Long) = PairedSockets()
        Dim took As Boolean = False
        For Each kv As KeyValuePair(Of String, Long) In now
            Dim before As Long = 0
            seen.TryGetValue(kv.Key, before)
            If kv.Key <> mine AndAlso kv.Value > before Then took = True
        Next
        seen = now
        If took Then Rehook()
        Return took
    End Function

    Private Sub Rehook()
        Dim before As Dictionary(Of String, Long) = PairedSockets()
        Dim old As Socket = selfSock
        selfSock = Open(True)
        seen = PairedSockets()
        For Each inode As String In seen.Keys
            If Not before.ContainsKey(inode) Then mine = inode
        Next
        If old Is Nothing Then Return
        While old.Available > 0
            Dim sender As IPEndPoint = Nothing
            Dim data As Byte() = ReadFrom(old, sender)
            If data Is Nothing Then Exit While
            pending.Enqueue(New KeyValuePair(Of Byte(), IPEndPoint)(data, sender))
        End While
        old.Close()
        If Program.Verbose Then Program.Log("re-opened the socket for the program's own port")
    End Sub

    ''' <summary>The UDP sockets whose local and remote ends are both ip:port: inode -> bytes queued
    ''' plus datagrams dropped, which grows with each datagram a socket takes and does not read.</summary>
    Private Function PairedSockets() As Dictionary(Of String, Long)
        Dim result As New Dictionary(Of String, Long)
        Const table As String = "/proc/net/udp"
        If Not File.Exists(table) Then Return result
        Dim b As Byte() = ip.GetAddressBytes()
        Dim pair As String = b(3).ToString("X2") & b(2).ToString("X2") & b(1).ToString("X2") & b(0).ToString("X2") & ":" & port.ToString("X4")
        Try
            For Each line As String In File.ReadAllLines(table)
                Dim f As String() = line.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
                If f.Length > 12 AndAlso f(1) = pair AndAlso f(2) = pair Then
                    result(f(9)) = Convert.ToInt64(f(4).Split(":"c)(1), 16) + CLng(f(f.Length - 1))
                End If
            Next
        Catch ex As IOException
        End Try
        Return result
    End Function

End Class
