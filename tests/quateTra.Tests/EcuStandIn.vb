''' <summary>
''' Starts the ECU stand-in (stubs/EcuStub) for the tests that talk to the ECU, and points the program
''' at it through the program's own settings: Ethernet Setup's other IP, enabled, 127.0.0.1, and
''' Direct at Find ECU.
''' </summary>
Public Module EcuStandIn
    Private stub As Process
    ''' <summary>What the stand-in printed (firmware records and the like).</summary>
    Public ReadOnly Output As New List(Of String)

    Public Sub Start()
        If stub IsNot Nothing AndAlso Not stub.HasExited Then Return
        Dim exe = Path.Combine(Path.GetDirectoryName(GetType(EcuStandIn).Assembly.Location), "EcuStub.exe")
        stub = New Process With {.StartInfo = New ProcessStartInfo("mono", """" & exe & """") With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .CreateNoWindow = True}}
        AddHandler stub.OutputDataReceived, Sub(s, e)
                                                If e.Data IsNot Nothing Then SyncLock Output : Output.Add(e.Data) : End SyncLock
                                            End Sub
        Dim started = Listening()
        stub.Start()
        stub.BeginOutputReadLine()
        AddHandler AppDomain.CurrentDomain.ProcessExit, Sub(s, e) StopIt()
        ' It listens once no other stand-in on this machine holds the ports (up to 30 s).
        Dim until = DateTime.Now.AddSeconds(30)
        While DateTime.Now < until AndAlso Listening() = started
            Threading.Thread.Sleep(100)
        End While
    End Sub

    Private Function Listening() As Integer
        SyncLock Output
            Return Output.Where(Function(l) l.Contains("listening")).Count()
        End SyncLock
    End Function

    ''' <summary>The program goes offline and the stand-in ends.</summary>
    Public Sub Disconnect()
        UiThread.Run(Sub() frmGlobal.ecuOnline = False)
        StopIt()
    End Sub

    Public Sub StopIt()
        If stub IsNot Nothing AndAlso Not stub.HasExited Then stub.Kill()
        stub = Nothing
    End Sub

    ''' <summary>Starts the program and the stand-in, sets the other IP and runs Engine > Find ECU
    ''' answering Direct. Returns whether the program is online.</summary>
    Public Function Connect() As Boolean
        Dim f = MainForm()
        Start()
        Dim online As Boolean
        UiThread.Run(Sub()
                         ' Other test runs on this machine bind the same ports and the socket bound
                         ' last gets the datagrams, so the program's sockets open afresh as at start.
                         frmEthernet.sendingUdpClient.Close()
                         frmEthernet.receivingUdpClient.Close()
                         frmEthernet.init()
                         frmGlobal.engineData.otherIpAddress = New Byte() {127, 0, 0, 1}
                         frmGlobal.engineData.otherIpEnable = 1
                         frmGlobal.fixIpAddress()
                         frmGlobal.ecuOnline = False
                         UiThread.Answer = "Direct"
                         f.FindEcu(True)
                         UiThread.Answer = "No"
                         online = frmGlobal.ecuOnline
                     End Sub)
        Return online
    End Function
End Module
