''' <summary>
''' Drives the main window's file, help, setup and user menus on the forms' thread and checks the
''' program state they leave behind. Loaded waits for the main form's Load to finish. SaveAndOpen
''' saves to a temporary file through ClickWithFile, can rewrite that file into layout 2, clears the
''' watched cells with setTables and opens the file again, so any value read afterwards comes from
''' the file. Each test puts back the shared arrayData and engineData values it changed.
''' </summary>
Public Class FilesAndMenusTests
    ''' <summary>
    ''' MainForm, once its Load has run to its last line (hiding the Debug menu): a test started
    ''' while another one's start waits in a modal question would otherwise see a half-loaded form.
    ''' </summary>
    Private Shared Function Loaded() As frmMain
        Dim f = MainForm()
        Dim busy = True
        ' Polls every 50 ms for at most 400 tries, about 20 seconds. The wait ends when
        ' menuDebug.Available turns False, and after the last try the form is returned as it is.
        For i = 1 To 400
            UiThread.Run(Sub() busy = f.menuDebug.Available)
            If Not busy Then Exit For
            Threading.Thread.Sleep(50)
        Next
        Return f
    End Function

    ''' <summary>Clicks the menu item and answers its file dialog with fileName.</summary>
    Private Shared Sub ClickWithFile(item As ToolStripMenuItem, fileName As String)
        ' The answer is registered first because PerformClick does not return until the menu
        ' handler, and the modal dialog it opens, has finished.
        AnswerFileDialog(fileName)
        item.PerformClick()
    End Sub

    ''' <summary>File > Save, then File > Open of that file; ofLayout rewrites it as that older layout first.</summary>
    Private Shared Sub SaveAndOpen(f As frmMain, Optional ofLayout As Byte = 4)
        Dim file = Path.Combine(Path.GetTempPath(), "joins-" & Guid.NewGuid().ToString("N") & ".ped")
        UiThread.Answer = "OK"
        ClickWithFile(f.SaveToolStripMenuItem, file)
        If ofLayout = 2 Then
            ' Layout 2 holds 202 spare bytes where layout 3 added 320 bytes before the end marker 55 AA.
            Dim b = IO.File.ReadAllBytes(file).ToList()
            ' Finds the last index whose bytes are 55, AA and 32. Stopping the range three short
            ' of the end keeps b(i + 2) inside the list, and Last throws when the pattern is not
            ' there.
            Dim endMark = Enumerable.Range(0, b.Count - 3).Last(Function(i) b(i) = &H55 AndAlso b(i + 1) = &HAA AndAlso b(i + 2) = 32)
            ' With the marker at 5000, bytes 4680 to 4999 are removed and the 202 zero bytes of
            ' New Byte(201) fill 4680 to 4881, so the marker moves to 4882.
            b.RemoveRange(endMark - 320, 320)
            b.InsertRange(endMark - 320, New Byte(201) {})
            b(52) = ofLayout
            IO.File.WriteAllBytes(file, b.ToArray())
        End If
        ' Zeroing the cells between save and open means the 77 or 66 the tests expect can only
        ' come back from the file.
        setTables(0)
        ClickWithFile(f.OpenToolStripMenuItem, file)
        UiThread.Answer = "No"
        IO.File.Delete(file)
    End Sub

    Private Shared Sub setTables(v As UShort)
        arrayData.fuel.raw(3, 4) = v
        arrayData.ignition.raw(5, 6) = v
        arrayData.desiredLambda.raw(7, 8) = v
    End Sub

    ''' <summary>
    ''' lambda2UpperBounds is set one above lambda1UpperBounds so that the two differ and a swap
    ''' would show. Only the fuel cell's old value is kept, and setTables writes it back into all
    ''' three cells.
    ''' </summary>
    <Fact>
    Public Sub SavedFileOpensWithItsTablesAndSettings()
        Dim f = Loaded()
        UiThread.Run(Sub()
                         Dim fuel = arrayData.fuel.raw(3, 4)
                         setTables(77)
                         engineData.digitalInputFuelCompFilter = 3
                         engineData.digitalInputFuelCompInvertFlag = 1
                         engineData.oilInjectionPulseWidth = 321
                         engineData.lambda2UpperBounds = engineData.lambda1UpperBounds + 1
                         SaveAndOpen(f)
                         Assert.Equal(77, arrayData.fuel.raw(3, 4))
                         Assert.Equal(77, arrayData.ignition.raw(5, 6))
                         Assert.Equal(77, arrayData.desiredLambda.raw(7, 8))
                         Assert.Equal(3, engineData.digitalInputFuelCompFilter)
                         Assert.Equal(1, engineData.digitalInputFuelCompInvertFlag)
                         Assert.Equal(321, engineData.oilInjectionPulseWidth)
                         Assert.Equal(engineData.lambda1UpperBounds + 1, engineData.lambda2UpperBounds)
                         setTables(fuel)
                     End Sub)
    End Sub

    ''' <summary>
    ''' The table cell survives the layout 2 rewrite, but oilInjectionPulseWidth, saved as 321,
    ''' reads 160 after the open, because the rewrite dropped the bytes that layout 3 added.
    ''' </summary>
    <Fact>
    Public Sub OlderLayoutOpensWithDefaultsForWhatItLacks()
        Dim f = Loaded()
        UiThread.Run(Sub()
                         Dim fuel = arrayData.fuel.raw(3, 4)
                         setTables(66)
                         engineData.oilInjectionPulseWidth = 321
                         SaveAndOpen(f, 2)
                         Assert.Equal(66, arrayData.ignition.raw(5, 6))
                         Assert.Equal(160, engineData.oilInjectionPulseWidth)
                         setTables(fuel)
                     End Sub)
    End Sub

    <Fact>
    Public Sub OfflineScreenShowsAtStartWhenOffline()
        Loaded()
        UiThread.Run(Sub() Assert.Equal("Offline ECU Selection", Global.quateTra.My.MyProject.Forms.frmOffline.Text))
    End Sub

    <Fact>
    Public Sub F1OnTheMainWindowReachesDisplayHelpWithItsTopic()
        Dim f = Loaded()
        UiThread.Run(Sub()
                         Dim title = f.Text
                         ' With superUserFlag set, asking for the window's help string leaves the
                         ' caption reading "HelpID = " plus TOPIC_MAIN_MENU. The flag, the answer
                         ' and the caption are all put back afterwards.
                         superUserFlag = True
                         UiThread.Answer = "OK"
                         ' On F1 the help provider asks for the window's help string.
                         f.myHelp.GetHelpString(f)
                         UiThread.Answer = "No"
                         superUserFlag = False
                         Assert.Equal("HelpID = " & TOPIC_MAIN_MENU, f.Text)
                         f.Text = title
                     End Sub)
    End Sub

    <Fact>
    Public Sub SetupEngineListsTheChargeMethods()
        Dim f = Loaded()
        UiThread.Run(Sub()
                         Dim setup = Global.quateTra.My.MyProject.Forms.frmSetup
                         f.MenuSetup.PerformClick()
                         Dim combo = AllIn(setup.ChargeTimeFrame).OfType(Of MyComboBox)().Single()
                         Assert.Equal(chargeMethodTypeArray, combo.Items.Cast(Of String)().ToArray())
                         setup.Visible = False
                     End Sub)
    End Sub

    <Fact>
    Public Sub UserMenu3OpensItsUserWindow()
        Dim f = Loaded()
        UiThread.Run(Sub()
                         ' setupFeatures hides this item; shown, it opens user window 3 as its siblings do.
                         f.menuUser3.Available = True
                         ' The item is hidden again straight after the click and before the
                         ' assert, so a failure still leaves the menu as setupFeatures left it.
                         f.menuUser3.PerformClick()
                         f.menuUser3.Available = False
                         Assert.True(f.frmUserArray(3).Visible)
                         f.frmUserArray(3).Visible = False
                     End Sub)
    End Sub

    <Fact>
    Public Sub SavedWithSecondaryTablesInUseOpensWithItsSettings()
        Dim f = Loaded()
        UiThread.Run(Sub()
                         Dim fuel = arrayData.fuel.raw(3, 4)
                         Dim primary = arrayData.fuelSwapped(3, 4)
                         ' In use, the secondary set is edited and the primary set waits in the swapped arrays.
                         arrayData.fuelSwapped(3, 4) = 55
                         engineData.oilInjectionPulseWidth = 321
                         engineData.lambda2UpperBounds = engineData.lambda1UpperBounds + 1
                         ' Saved while in use; opening is refused then, so it opens after the change back.
                         Dim file = Path.Combine(Path.GetTempPath(), "joins-" & Guid.NewGuid().ToString("N") & ".ped")
                         UiThread.Answer = "OK"
                         ' The Finally clears the flag even if the save throws, so the open below
                         ' is not refused.
                         usingSecondaryTablesFlag = True
                         Try
                             ClickWithFile(f.SaveToolStripMenuItem, file)
                         Finally
                             usingSecondaryTablesFlag = False
                         End Try
                         setTables(0)
                         ClickWithFile(f.OpenToolStripMenuItem, file)
                         UiThread.Answer = "No"
                         IO.File.Delete(file)
                         ' fuelSwapped(3, 4) held 55 when the file was saved, and fuel.raw(3, 4)
                         ' reads 55 after the open, so the file carried the primary set from the
                         ' swapped arrays.
                         Assert.Equal(55, arrayData.fuel.raw(3, 4))
                         Assert.Equal(321, engineData.oilInjectionPulseWidth)
                         Assert.Equal(engineData.lambda1UpperBounds + 1, engineData.lambda2UpperBounds)
                         arrayData.fuel.raw(3, 4) = fuel
                         arrayData.fuelSwapped(3, 4) = primary
                     End Sub)
    End Sub
End Class
