' The start tests run first, so that they find the windows as the program's start left them.
<Assembly: TestCollectionOrderer("quateTra.Tests.StartTestsFirst", "quateTra.Tests")>

Public Class StartTestsFirst
    Implements ITestCollectionOrderer
    Public Function OrderTestCollections(collections As IEnumerable(Of Abstractions.ITestCollection)) As IEnumerable(Of Abstractions.ITestCollection) Implements ITestCollectionOrderer.OrderTestCollections
        ' OrderBy sorts False before True, so collections whose name ends in ".StartTests" come
        ' first. The sort is stable, so the rest keep the order they arrived in.
        Return collections.OrderBy(Function(c) Not c.DisplayName.EndsWith(".StartTests"))
    End Function
End Class

Public Class StartTests
    <Fact>
    Public Sub MainFormStartsOfflineWithItsMenus()
        Dim f = MainForm()
        UiThread.Run(Sub()
                         Assert.True(f.Visible)
                         Assert.False(frmGlobal.ecuOnline)
                         ' The "&" that marks each menu's access key is removed, so "&File"
                         ' matches "File".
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
                         ' windowWithFocus names the baro compensation grid, so Close Current
                         ' Window hides frmCompBArray(0) and leaves frmCompArray(0) showing, which
                         ' the test then hides itself.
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
                         ' InitData sets the start values. The adaptive idle range comes out as
                         ' 180 to 200, converted with TemperatureToEcuUnits.
                         frmGlobal.InitData()
                         Assert.Equal(frmGlobal.TemperatureToEcuUnits(180.0!), frmGlobal.engineData.iacAdaptiveMinTemp)
                         Assert.Equal(frmGlobal.TemperatureToEcuUnits(200.0!), frmGlobal.engineData.iacAdaptiveMaxTemp)
                     End Sub)
    End Sub

    <Fact>
    Public Sub ClosingTheMainWindowClosesChildrenNeverOpened()
        Dim f = MainForm()
        UiThread.Run(Sub()
                         ' The handler is called by reflection with CloseReason.MdiFormClosing on
                         ' each hidden MDI child. The test passes as long as none of them throws.
                         Dim closing = GetType(Form).GetMethod("OnFormClosing", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                         For Each child In f.MdiChildren.Where(Function(c) Not c.Visible)
                             closing.Invoke(child, {New FormClosingEventArgs(CloseReason.MdiFormClosing, False)})
                         Next
                     End Sub)
    End Sub

    <Fact>
    Public Sub ResetStartupScreensCarriesToTheConfigWrittenAtExit()
        Dim f = MainForm()
        UiThread.Run(Sub()
                         frmGlobal.displaySplashScreenFlag = False
                         frmGlobal.displayOfflineScreenFlag = False
                         f.menuResetStartup.PerformClick()
                         ' The private frmMain_Disposed handler is invoked directly so the config
                         ' is written as at exit without disposing the shared form. The flags are
                         ' then cleared so that only ReadConfigFile can set them again.
                         GetType(frmMain).GetMethod("frmMain_Disposed", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, {f, EventArgs.Empty})
                         frmGlobal.displaySplashScreenFlag = False
                         frmGlobal.displayOfflineScreenFlag = False
                         f.ReadConfigFile()
                         Assert.True(frmGlobal.displaySplashScreenFlag)
                         Assert.True(frmGlobal.displayOfflineScreenFlag)
                     End Sub)
    End Sub

    <Fact>
    Public Sub FuelTableOpenedAtStartTakesTheFocusAndAddsToItsSelectedCells()
        Dim f = MainForm()
        UiThread.Run(Sub()
                         Dim g = f.frmFuelGrid
                         f.frmIgnitionGrid.Activate()
                         ' Activating the ignition grid sets windowWithFocus to 2, and activating
                         ' the fuel grid sets it to 1.
                         Assert.Equal(2, frmGlobal.windowWithFocus)
                         g.Activate()
                         Assert.Equal(1, frmGlobal.windowWithFocus)
                         Dim before = frmGlobal.arrayData.fuel.cal(2, 3)
                         g.Grid.ClearSelection()
                         g.Grid(2, 3).Selected = True
                         ' The amount is typed into the toolbar box, and Add applies it to the one
                         ' selected cell, (2, 3), which must rise.
                         f.ToolStripAddSubText.Text = "0.5"
                         g.MenuItemAdd.PerformClick()
                         Assert.True(frmGlobal.arrayData.fuel.cal(2, 3) > before)
                     End Sub)
    End Sub
End Class
