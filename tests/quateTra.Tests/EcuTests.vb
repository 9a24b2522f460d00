Public Class EcuTests
    <Fact(Skip:="Find ECU against the ECU stand-in does not connect reliably yet on this machine's kernel (issue 3)")>
    Public Sub FindEcuLoadsAllDataFromTheStandIn()
        Assert.True(EcuStandIn.Connect())
        Assert.DoesNotContain(UiThread.Messages, Function(m) m.Contains("Load Fail"))
    End Sub
End Class
