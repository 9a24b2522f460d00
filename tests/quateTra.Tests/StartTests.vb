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

    <Fact>
    Public Sub CloseCurrentWindowHidesTheBaroCompensationWindowThatHasFocus()
        Dim f = MainForm()
        UiThread.Run(Sub()
                         f.OpenCompA(0)
                         f.OpenCompB(0)
                         frmGlobal.windowWithFocus = FormEnum.frmFuelBaroCompGrid
                         f.menuCloseCurrentWindow.PerformClick()
                         Assert.False(f.frmCompBArray(0).Visible)
                         Assert.True(f.frmCompArray(0).Visible)
                         f.frmCompArray(0).Visible = False
                     End Sub)
    End Sub

    <Fact>
    Public Sub StartValuesGiveTheAdaptiveIdleATemperatureRange()
        UiThread.Run(Sub()
                         frmGlobal.InitData()
                         Assert.Equal(frmGlobal.TemperatureToEcuUnits(180.0!), frmGlobal.engineData.iacAdaptiveMinTemp)
                         Assert.Equal(frmGlobal.TemperatureToEcuUnits(200.0!), frmGlobal.engineData.iacAdaptiveMaxTemp)
                     End Sub)
    End Sub
End Class
