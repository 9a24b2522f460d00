''' <summary>
''' Values edited through their windows: undo after paste, table markers, text that is no number
''' in the transport-delay, compensation, launch control, MAP compensation and fuel grids, the red
''' block add, copying the secondary target lambda table, the analog-8 PWM dead band, the lambda rpm
''' limits, the launch control arm value, the coolant calibration and the display layout folder.
''' </summary>
Public Class EditedValuesTests

    ''' <summary>
    ''' Shorthand for the program's My.Forms default instances, the same windows its menus open.
    ''' </summary>
    Private Shared ReadOnly Property Forms As Global.quateTra.My.MyProject.MyForms
        Get
            Return Global.quateTra.My.MyProject.Forms
        End Get
    End Property

    ''' <summary>
    ''' Finds the first button with exactly this text whose parent's text starts with the frame
    ''' name. An empty frame matches any parent, since every string starts with the empty string.
    ''' </summary>
    Private Shared Function ButtonIn(c As Control, frame As String, text As String) As Button
        Return AllIn(c).OfType(Of Button)().First(Function(b) b.Text = text AndAlso b.Parent.Text.StartsWith(frame))
    End Function

    <Fact>
    Public Sub UndoAfterPasteGivesBackTheTable()
        Dim f = MainForm()
        UiThread.Run(Sub()
                         f.MenuFuel.PerformClick()
                         Dim g = f.frmFuelGrid.Grid
                         ' The raw cell before the paste, so undo can be checked as a full return
                         ' to it.
                         Dim before = arrayData.fuel.raw(2, 3)
                         g.ClearSelection()
                         g(2, 3).Selected = True
                         ' The pasted text is the calibrated value plus one, which must change the
                         ' raw cell.
                         Clipboard.SetText((arrayData.fuel.cal(2, 3) + 1).ToString())
                         f.frmFuelGrid.menuItemPaste.PerformClick()
                         Assert.NotEqual(before, arrayData.fuel.raw(2, 3))
                         f.frmFuelGrid.menuUndo.PerformClick()
                         Assert.Equal(before, arrayData.fuel.raw(2, 3))
                     End Sub)
    End Sub

    <Fact>
    Public Sub MarkerOnCell44ReadsBackFromTheSavedFile()
        Dim f = MainForm()
        Dim file = Path.Combine(Path.GetTempPath(), "i16-" & Guid.NewGuid().ToString("N") & ".ped")
        UiThread.Run(Sub()
                         f.MenuFuel.PerformClick()
                         Dim g = f.frmFuelGrid.Grid
                         g.ClearSelection()
                         g(4, 4).Selected = True
                         ' Kept so the cell's colour can be put back, and the marker does not stay
                         ' for later tests.
                         Dim before = arrayData.fuel.backgroundColor(4, 4)
                         ' As the fuel grid's Activated does.
                         windowWithFocus = FUEL_GRID
                         ' SetupMarkers(1) then MarkerButton3 marks the selected cell 4,4; the
                         ' assert expects the colour at index 2 of FuelArrayMarkerColor for this
                         ' third button.
                         f.SetupMarkers(1)
                         f.MarkerButton3.PerformClick()
                         ' OK answers any prompt during save and open. The same file goes to the
                         ' save dialog and then the open dialog, so the colour checked is the one
                         ' read back from disk.
                         UiThread.Answer = "OK"
                         AnswerFileDialog(file)
                         f.SaveToolStripMenuItem.PerformClick()
                         AnswerFileDialog(file)
                         f.OpenToolStripMenuItem.PerformClick()
                         UiThread.Answer = "No"
                         IO.File.Delete(file)
                         ' Read back before the old colour is restored and asserted only after, so
                         ' the cell is restored whether or not the check passes.
                         Dim readBack = arrayData.fuel.backgroundColor(4, 4)
                         arrayData.fuel.backgroundColor(4, 4) = before
                         Assert.Equal(FuelArrayMarkerColor(2), readBack)
                     End Sub)
    End Sub

    <Fact>
    Public Sub TransportDelayTextThatIsNoNumberKeepsItsOwnValue()
        Dim f = MainForm()
        UiThread.Run(Sub()
                         Dim channel = engineData.lambda1SensorChannel, enable = engineData.lambdaEnable
                         Dim saved = CType(engineData.lambdaTransportValue.Clone(), Short())
                         Dim savedLoad = engineData.lambdaTransportLoad, loadType = engineData.loadType
                         ' With TPS as the load, the load axis 0, 250, 500, 1000 is a plain
                         ' increasing row for the second grid.
                         engineData.loadType = LOAD_TYPE_TPS
                         ' A new array is assigned rather than the old one edited, so savedLoad
                         ' keeps the original and can be put back as it was.
                         engineData.lambdaTransportLoad = {0S, 250S, 500S, 1000S}
                         ' Control on, so that the window's frames are enabled.
                         engineData.lambda1SensorChannel = 1
                         engineData.lambdaEnable = 1
                         engineData.lambdaTransportValue(0) = 10
                         engineData.lambdaTransportValue(2) = 30
                         f.MenuLambdaControl.PerformClick()
                         ButtonIn(Forms.frmLambda, "", "Configure").PerformClick()
                         ' The grid tagged 0 is the transport value row; its column 2 holds 30,
                         ' which must survive the text x.
                         Dim grid = AllIn(Forms.frmLambda2).OfType(Of simpleGrid)().First(Function(x) CInt(x.Tag) = 0)
                         EditCell(grid, 2, 0, "x")
                         Dim kept = engineData.lambdaTransportValue(2)
                         ' The load row likewise falls back to its own column, which passes the
                         ' increasing-axis check.
                         Dim load = AllIn(Forms.frmLambda2).OfType(Of simpleGrid)().First(Function(x) CInt(x.Tag) = 1)
                         UiThread.Messages.Clear()
                         load.Focus()
                         load.CurrentCell = load(2, 0)
                         load.BeginEdit(True)
                         load.EditingControl.Text = "x"
                         load.EndEdit()
                         Assert.DoesNotContain(UiThread.Messages, Function(m) m.Contains("increasing"))
                         ' All settings are restored and the windows closed before the assert, so
                         ' a failure leaves nothing changed for later tests.
                         engineData.lambda1SensorChannel = channel
                         engineData.lambdaEnable = enable
                         engineData.lambdaTransportValue = saved
                         engineData.lambdaTransportLoad = savedLoad
                         engineData.loadType = loadType
                         Forms.frmLambda2.Close()
                         Forms.frmLambda.Close()
                         Assert.Equal(30S, kept)
                     End Sub)
    End Sub

    <Fact>
    Public Sub CopySecondaryToPrimaryTargetLambdaReadsBackAfterFindEcu()
        Dim f = MainForm()
        Try
            Assert.True(EcuStandIn.Connect())
            Dim target = 0US
            UiThread.Run(Sub()
                             ' The target is chosen to differ from the primary's current raw
                             ' value: 100 unless it is already 100, then 101. The read-back
                             ' therefore proves the copy.
                             target = If(arrayData.desiredLambda.raw(3, 4) = 100, 101US, 100US)
                             arrayData.desiredLambdaSwapped(3, 4) = target
                             f.menuSecondaryTables.PerformClick()
                             ButtonIn(Forms.frmSecondaryTables, "Copy Secondary", "Target Lambda").PerformClick()
                             Forms.frmSecondaryTables.Close()
                         End Sub)
            Assert.True(EcuStandIn.Connect())
            UiThread.Run(Sub() Assert.Equal(target, CUShort(arrayData.desiredLambda.raw(3, 4))))
        Finally
            ' Disconnect sits in Finally because this class has no Dispose to end the connection
            ' after each test.
            EcuStandIn.Disconnect()
        End Try
    End Sub

    <Fact>
    Public Sub CoolantCalibrationWithAirNotUsedIsNotFlat()
        Dim f = MainForm()
        Dim air = 0, water = 0, channel = 0
        Dim calibrate As Button = Nothing
        UiThread.Run(Sub()
                         air = engineData.airTempSensorType
                         water = engineData.waterTempSensorType
                         channel = engineData.waterTempSensorChannel
                         ' Air sensor type 0 with a water sensor on channel 1 is the case under
                         ' test; the old values are kept for the restore below.
                         engineData.airTempSensorType = 0
                         engineData.waterTempSensorType = 1
                         engineData.waterTempSensorChannel = 1
                         f.MenuSetupSensors.PerformClick()
                         calibrate = ButtonIn(Forms.frmSensor, "Water", "Calibrate")
                     End Sub)
        ' The click is handed to OpenModal with a check that frmSensor1 is visible, since the
        ' dialog holds the click until it closes.
        OpenModal(Sub() calibrate.PerformClick(), Function() Forms.frmSensor1.Visible)
        Dim flat = True
        UiThread.Run(Sub()
                         ' The resistances at 0, 20 and 80 degrees C, typed into the dialog.
                         Dim boxes = AllIn(Forms.frmSensor1).OfType(Of MyTextBox)().ToList()
                         ' The resistances fall as temperature rises: 9256 at 0, 3457 at 20 and
                         ' 329 at 80 degrees C.
                         boxes(0).Text = "9256" : boxes(1).Text = "3457" : boxes(2).Text = "329"
                         AllIn(Forms.frmSensor1).OfType(Of Button)().First(Function(b) b.Text = "Calibrate").PerformClick()
                         ' A flat curve gives the same temperature at indices 50 and 200; a
                         ' working calibration must differ.
                         flat = temperatureArray(50) = temperatureArray(200)
                     End Sub)
        UiThread.Run(Sub()
                         engineData.airTempSensorType = CByte(air)
                         engineData.waterTempSensorType = CByte(water)
                         engineData.waterTempSensorChannel = CByte(channel)
                         Forms.frmSensor.Close()
                     End Sub)
        ' The dialog is gone and the program's windows take input again.
        Dim disabled = ""
        ' Lists the names of any open forms still disabled; an empty string means the dialog has
        ' given input back to every window.
        UiThread.Run(Sub() disabled = String.Join(",", Application.OpenForms.Cast(Of Form)().Where(Function(x) Not x.Enabled).Select(Function(x) x.Name)))
        Assert.False(flat)
        Assert.Equal("", disabled)
    End Sub

    <Fact>
    Public Sub SavedDisplayLayoutRemembersItsFolder()
        Dim f = MainForm()
        Dim folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "i16-" & Guid.NewGuid().ToString("N"))).FullName
        UiThread.Run(Sub()
                         ' The remembered folder is saved and put back so later saves are
                         ' unaffected.
                         Dim saved = directoryForPeDisp
                         f.menuDisplay0.PerformClick()
                         AnswerFileDialog(Path.Combine(folder, "layout.peDisp"))
                         f.frmDisplayArray(0).menuSave.PerformClick()
                         ' After saving into the new folder, directoryForPeDisp must hold that
                         ' folder's full path, in the same form as DirectoryInfo.FullName.
                         Dim remembered = directoryForPeDisp
                         directoryForPeDisp = saved
                         f.frmDisplayArray(0).Close()
                         Assert.Equal(folder, remembered)
                     End Sub)
        ' Deletes the folder together with the saved layout inside it.
        Directory.Delete(folder, True)
    End Sub

    <Fact>
    Public Sub CompensationTemperatureTextThatIsNoNumberKeepsItsBreakpoint()
        Dim f = MainForm()
        UiThread.Run(Sub()
                         Dim sensor = engineData.airTempSensorType, enable = engineData.fuelCompAirEnable
                         ' A copy of the temperature breakpoints, so both the expected value and
                         ' the restore come from the original.
                         Dim saved = CType(engineData.comp(0).tempArray.Clone(), Short())
                         ' Table on, so that its grids take edits.
                         engineData.airTempSensorType = 1
                         engineData.fuelCompAirEnable = 1
                         f.OpenCompA(0)
                         ' The temperature row is the grid with one row and one column per
                         ' breakpoint.
                         Dim temps = AllIn(f.frmCompArray(0)).OfType(Of MyOtherDataGridView)().First(Function(g) g.RowCount = 1 AndAlso g.ColumnCount = saved.Length)
                         Dim last = saved.Length - 1
                         ' Text x in the last breakpoint must leave it at its original value,
                         ' saved(last).
                         EditCell(temps, last, 0, "x")
                         Dim kept = engineData.comp(0).tempArray(last)
                         engineData.comp(0).tempArray = saved
                         engineData.airTempSensorType = sensor
                         engineData.fuelCompAirEnable = enable
                         f.frmCompArray(0).Visible = False
                         Assert.Equal(saved(last), kept)
                     End Sub)
    End Sub

    <Fact>
    Public Sub PwmDeadBandOnAnalog8KeepsVoltsAboveFive()
        Dim f = MainForm()
        UiThread.Run(Sub()
                         Dim output = engineData.digitalOutputType(0)
                         Dim flag = engineData.pwm(0).closedLoopFlag, type = engineData.pwm(0).closedLoopType, band = engineData.pwm(0).deadBand
                         engineData.digitalOutputType(0) = CByte(DIGITAL_OUTPUT_TYPE_TABLE_PWM)
                         engineData.pwm(0).closedLoopFlag = 1
                         engineData.pwm(0).closedLoopType = CByte(PWM_CLOSED_LOOP_TYPE_ANALOG_8)
                         f.OpenPwm(0)
                         ' The box tagged with the Integer 5 whose parent also holds a combo box;
                         ' the TypeOf check limits the match to Integer tags.
                         Dim box = AllIn(f.frmPwmArray(0)).OfType(Of MyTextBox)().First(Function(b) TypeOf b.Tag Is Integer AndAlso CInt(b.Tag) = 5 AndAlso b.Parent.Controls.OfType(Of ComboBox)().Any())
                         ' 12 V typed into the analog-8 dead band must not be held down to 5 V.
                         LeaveBox(box, "12")
                         ' Read before the settings are restored; the assert runs after so that
                         ' nothing stays changed.
                         Dim stored = engineData.pwm(0).deadBand
                         engineData.pwm(0).deadBand = band
                         engineData.pwm(0).closedLoopType = type
                         engineData.pwm(0).closedLoopFlag = flag
                         engineData.digitalOutputType(0) = output
                         f.frmPwmArray(0).Visible = False
                         ' Millivolts, as EcuUnitsToVolts reads them back.
                         Assert.Equal(12000S, stored)
                     End Sub)
    End Sub

    ''' <summary>Opens Launch Control from its menu, shown for the click as the menu is when enabled.</summary>
    Private Shared Sub OpenLaunchControl(f As frmMain)
        ' The menu's visibility is restored afterwards so other tests see it as before.
        Dim shown = f.menuLaunchControl.Visible
        f.menuLaunchControl.Visible = True
        f.menuLaunchControl.PerformClick()
        f.menuLaunchControl.Visible = shown
    End Sub

    <Fact>
    Public Sub LaunchControlTextThatIsNoNumberLeavesTheSelectedCells()
        Dim f = MainForm()
        UiThread.Run(Sub()
                         Dim saved = CType(engineData.lcRevLimitRpmArray.Clone(), Short())
                         engineData.lcRevLimitRpmArray(2) = 5000
                         engineData.lcRevLimitRpmArray(3) = 6000
                         OpenLaunchControl(f)
                         ' Grid 0 is the rev limit table.
                         Dim grid = AllIn(Forms.frmLaunchControl).OfType(Of simpleGrid)().First(Function(g) g.Tag IsNot Nothing AndAlso CInt(g.Tag) = 0)
                         ' Cell 3,0 is passed as well. With text that is no number, column 3's
                         ' 6000 must stay as set.
                         EditCell(grid, 2, 0, "x", grid(3, 0))
                         Dim kept = engineData.lcRevLimitRpmArray(3)
                         ' The cloned array is assigned back, restoring every cell at once.
                         engineData.lcRevLimitRpmArray = saved
                         Forms.frmLaunchControl.Close()
                         Assert.Equal(6000S, kept)
                     End Sub)
    End Sub
    <Fact>
    Public Sub MapCompensationTextThatIsNoNumberLeavesTheSelectedCells()
        Dim f = MainForm()
        UiThread.Run(Sub()
                         Dim saved = CType(engineData.mapCompFuelArray.Clone(), Short())
                         engineData.mapCompFuelArray(2) = 1100
                         engineData.mapCompFuelArray(3) = 1200
                         f.openCompMap()
                         ' The first grid is the fuel percent table.
                         Dim grid = AllIn(Forms.frmCompMap).OfType(Of MyOtherDataGridView)().First()
                         ' The same check as the launch table: column 3's 1200 must stay after x
                         ' in column 2.
                         EditCell(grid, 2, 0, "x", grid(3, 0))
                         Dim kept = engineData.mapCompFuelArray(3)
                         engineData.mapCompFuelArray = saved
                         Forms.frmCompMap.Close()
                         Assert.Equal(1200S, kept)
                     End Sub)
    End Sub

    <Fact>
    Public Sub FuelTableTextThatIsNoNumberLeavesTheSelectedCells()
        Dim f = MainForm()
        UiThread.Run(Sub()
                         Dim raw = CType(arrayData.fuel.raw.Clone(), UShort(,)), cal = CType(arrayData.fuel.cal.Clone(), Single(,))
                         Dim grid = f.frmFuelGrid.Grid
                         ' Two valid edits come first, 3 and 5, so cell 3,3 holds a known value
                         ' before the bad text.
                         EditCell(grid, 2, 3, "3")
                         EditCell(grid, 3, 3, "5")
                         Dim before = arrayData.fuel.cal(3, 3)
                         ' x, with cell 3,3 passed as well, must leave that cell's calibrated
                         ' value as the edit of 5 left it.
                         EditCell(grid, 2, 3, "x", grid(3, 3))
                         Dim kept = arrayData.fuel.cal(3, 3)
                         ' The clones of raw and cal replace the arrays, undoing every edit above.
                         arrayData.fuel.raw = raw
                         arrayData.fuel.cal = cal
                         Assert.Equal(before, kept)
                     End Sub)
    End Sub

    <Fact>
    Public Sub RedBlockAddOnTheFuelTableAddsToTheFuelRedBlock()
        Dim f = MainForm()
        UiThread.Run(Sub()
                         Dim raw = CType(arrayData.fuel.raw.Clone(), UShort(,)), cal = CType(arrayData.fuel.cal.Clone(), Single(,))
                         Dim g = f.frmFuelGrid
                         ' As the fuel grid's Activated does.
                         windowWithFocus = FUEL_GRID
                         ' The fuel table's red block is at load 5, rpm 6; the other tables' at load 10, rpm 12.
                         realTimeData.lookupLoad1Fuel = 5 : realTimeData.lookupLoad2Fuel = 5
                         realTimeData.lookupRpm1Fuel = 6 : realTimeData.lookupRpm2Fuel = 6
                         realTimeData.lookupLoad1 = 10 : realTimeData.lookupLoad2 = 10
                         realTimeData.lookupRpm1 = 12 : realTimeData.lookupRpm2 = 12
                         Dim fuelBlock = arrayData.fuel.cal(6, 5), otherBlock = arrayData.fuel.cal(12, 10)
                         ' 0.5 is the amount Smart Add adds.
                         f.ToolStripAddSubText.Text = "0.5"
                         g.MenuItemSmartAdd.PerformClick()
                         ' Both results are captured before the restore. The fuel block must grow
                         ' and the other must stay the same, which shows the add used the fuel
                         ' lookups.
                         Dim changed = {arrayData.fuel.cal(6, 5) > fuelBlock, arrayData.fuel.cal(12, 10) = otherBlock}
                         arrayData.fuel.raw = raw
                         arrayData.fuel.cal = cal
                         Assert.Equal({True, True}, changed)
                     End Sub)
    End Sub

    <Fact>
    Public Sub LambdaRpmAboveTheLimitIsKeptAsTheLimit()
        Dim f = MainForm()
        UiThread.Run(Sub()
                         Dim saved = engineData.lambdaMinRpm
                         f.OpenLambda()
                         ' The box tagged 21 holds the lambda minimum rpm; 33000 is above the
                         ' limit and must be stored as 30000.
                         LeaveBox(AllIn(Forms.frmLambda).OfType(Of MyTextBox)().First(Function(b) CInt(b.Tag) = 21), "33000")
                         Dim kept = engineData.lambdaMinRpm
                         engineData.lambdaMinRpm = saved
                         Forms.frmLambda.Close()
                         Assert.Equal(30000S, kept)
                     End Sub)
    End Sub

    <Fact>
    Public Sub LaunchControlArmValueOnTheMafChannelShowsGramsPerRev()
        Dim f = MainForm()
        UiThread.Run(Sub()
                         Dim channel = engineData.lcArmChannel, value = engineData.lcArmValue
                         engineData.lcArmChannel = LC_CHANNEL_MAF
                         ' A raw arm value of 250 on the MAF channel must be shown as 2.5, one
                         ' hundredth of the raw value.
                         engineData.lcArmValue = 250
                         OpenLaunchControl(f)
                         ' The box texts are taken before the settings are restored and the window
                         ' closed.
                         Dim texts = AllIn(Forms.frmLaunchControl).OfType(Of MyTextBox)().Select(Function(b) b.Text).ToList()
                         engineData.lcArmChannel = channel
                         engineData.lcArmValue = value
                         Forms.frmLaunchControl.Close()
                         Assert.Contains("2.5", texts)
                     End Sub)
    End Sub
End Class
