Public Class EcuTests
    <Fact>
    Public Sub FindEcuLoadsAllDataFromTheStandIn()
        Assert.True(EcuStandIn.Connect())
        Assert.DoesNotContain(UiThread.Messages, Function(m) m.Contains("Load Fail"))
    End Sub
End Class
