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
        Dim exe = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "EcuStub.exe")
        stub = New Process With {.StartInfo = New ProcessStartInfo("mono", """" & exe & """") With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .CreateNoWindow = True}}
        AddHandler stub.OutputDataReceived, Sub(s, e)
                                                If e.Data IsNot Nothing Then SyncLock Output : Output.Add(e.Data) : End SyncLock
                                            End Sub
        stub.Start()
        stub.BeginOutputReadLine()
        AddHandler AppDomain.CurrentDomain.ProcessExit, Sub(s, e) StopIt()
        Threading.Thread.Sleep(1500)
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
