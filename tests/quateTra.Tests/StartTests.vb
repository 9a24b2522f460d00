Public Class StartTests
    <Fact>
    Public Sub MainFormStartsOfflineWithItsMenus()
        Dim f = MainForm()
        UiThread.Run(Sub()
                         Assert.True(f.Visible)
                         Assert.False(frmGlobal.ecuOnline)
                         Dim names = f.MenuStrip.Items.Cast(Of ToolStripItem)().Select(Function(i) i.Text.Replace("&", "")).ToList()
                         Assert.Contains("File", names)
                         Assert.Contains("Engine", names)
                         Assert.Contains("Help", names)
                     End Sub)
    End Sub
End Class
