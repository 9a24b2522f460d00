''' <summary>
''' The Setup Tables, Battery Compensation and Coil Charge Time editors, opened as their menus open
''' them, offline: a grid edit reaches the calibration.
''' </summary>
Public Class TableEditorsTests

    ''' <summary>The program's default form instances; they belong to the forms' thread, so read them there.</summary>
    Private Shared ReadOnly Property Forms As Global.quateTra.My.MyProject.MyForms
        Get
            ' Returns My.Forms itself, so frmComp, frmTables and frmChargeTime here are the same
            ' default instances that the menu clicks open and show.
            Return Global.quateTra.My.MyProject.Forms
        End Get
    End Property

    ''' <summary>The form's editable grids, in the order they are laid out.</summary>
    Private Shared Function Grids(parent As Control) As List(Of MyOtherDataGridView)
        ' This is a depth-first walk in Controls order, and each grid is added before the grids
        ' nested inside it. The indexes the tests use (0, 1, 2) therefore follow how each form
        ' adds its controls. A form with no grid gives an empty list, and indexing that list
        ' throws.
        Dim found As New List(Of MyOtherDataGridView)
        For Each c As Control In parent.Controls
            If TypeOf c Is MyOtherDataGridView Then found.Add(CType(c, MyOtherDataGridView))
            found.AddRange(Grids(c))
        Next
        Return found
    End Function

    ''' <summary>Setup Tables as its menu opens it: modally, so from the message loop, and worked on
    ''' while it waits.</summary>
    Private Shared Sub OpenSetupTables(f As frmMain)
        ' The click is posted with BeginInvoke, so ShowDialog's modal loop runs on the forms'
        ' thread while OpenModal polls frmTables.Visible from the test thread. Calling this from
        ' inside UiThread.Run would block that thread until the polling ended, and the form would
        ' not show in time.
        OpenModal(Sub() f.MenuSetupTables.PerformClick(), Function() Forms.frmTables.Visible)
    End Sub

    <Fact>
    Public Sub BatteryCompensationEditIsKept()
        Dim f = MainForm()
        UiThread.Run(Sub()
                         ' Grid column 4 of row 0 is element 4 of batteryFuelCompArray. The old
                         ' value is kept so the shared global state is put back for the tests that
                         ' run after this one.
                         Dim saved = frmGlobal.engineData.batteryFuelCompArray(4)
                         f.MenuAWBcomp.PerformClick()
                         Assert.True(Forms.frmComp.Visible)
                         ' The editor stores hundredths: the typed 1.2 becomes 120 in the array,
                         ' and the cell shows it again with two decimals, as 1.20.
                         EditCell(Grids(Forms.frmComp)(0), 4, 0, "1.2")
                         Assert.Equal(120US, frmGlobal.engineData.batteryFuelCompArray(4))
                         Assert.Equal("1.20", Grids(Forms.frmComp)(0)(4, 0).Value)
                         frmGlobal.engineData.batteryFuelCompArray(4) = saved
                         Forms.frmComp.Close()
                     End Sub)
    End Sub

    <Fact>
    Public Sub BatteryCompensationSmoothFromTheToolbarIsAStraightLine()
        Dim f = MainForm()
        UiThread.Run(Sub()
                         ' Clone copies the UShort elements, so assigning saved back at the end
                         ' restores the whole array, not only the two ends set below.
                         Dim saved = CType(frmGlobal.engineData.batteryFuelCompArray.Clone(), UShort())
                         frmGlobal.engineData.batteryFuelCompArray(0) = 166US
                         frmGlobal.engineData.batteryFuelCompArray(4) = 114US
                         f.OpenComp()
                         Dim grid = Grids(Forms.frmComp)(0)
                         grid.Focus()
                         grid.ClearSelection()
                         ' Only the first and last cells of row 0 are selected. The expected array
                         ' below has every cell between them filled in, so the range runs between
                         ' the two selected ends.
                         grid(0, 0).Selected = True
                         grid(4, 0).Selected = True
                         ' The test sets windowWithFocus to COMP_DISPLAY itself before calling
                         ' Smooth, rather than relying on the Focus call above.
                         frmGlobal.windowWithFocus = frmGlobal.COMP_DISPLAY
                         f.Smooth()
                         ' 1.66 ms to 1.14 ms over four steps: 0.13 ms a step.
                         Assert.Equal({166US, 153US, 140US, 127US, 114US}, frmGlobal.engineData.batteryFuelCompArray.Take(5).ToArray())
                         frmGlobal.engineData.batteryFuelCompArray = saved
                         Forms.frmComp.Close()
                     End Sub)
    End Sub

    <Fact>
    Public Sub SetupTablesRpmEditIsKeptAndRelabelsTheTables()
        Dim f = MainForm()
        Dim saved = 0US
        ' This value is read on the forms' thread, and before OpenSetupTables, which has to be
        ' called from the test thread and not inside Run.
        UiThread.Run(Sub() saved = frmGlobal.arrayData.rpmArray(2))
        OpenSetupTables(f)
        UiThread.Run(Sub()
                         Assert.True(Forms.frmTables.Modal)
                         ' Grid 1 of Setup Tables holds rpmArray, and column 2 is element 2.
                         ' Typing 700 both stores 700 and sets the matching rpmLabels entry to the
                         ' text "700".
                         EditCell(Grids(Forms.frmTables)(1), 2, 0, "700")
                         Assert.Equal(700US, frmGlobal.arrayData.rpmArray(2))
                         Assert.Equal("700", frmGlobal.arrayData.rpmLabels(2))
                         frmGlobal.arrayData.rpmArray(2) = saved
                         ' This is called after the restore so that the labels match the saved rpm
                         ' again, just as the edit made them match 700.
                         frmGlobal.setupRpmLables()
                         Forms.frmTables.Close()
                     End Sub)
    End Sub

    <Fact>
    Public Sub ChargeTimeCellAndAxisEditsAreKept()
        Dim f = MainForm()
        UiThread.Run(Sub()
                         Dim savedCell = frmGlobal.engineData.chargeTimeValueArray(1, 3)
                         Dim savedVolts = frmGlobal.engineData.chargeTimeVoltArray(2)
                         ' The window opens straight from its menu on the forms' thread and is
                         ' Visible as soon as PerformClick returns, so no modal wait is needed
                         ' here, unlike Setup Tables.
                         f.menuChargeTime.PerformClick()
                         Assert.True(Forms.frmChargeTime.Visible)
                         Dim chargeGrids = Grids(Forms.frmChargeTime)
                         ' The table is volts (rows) by rpm (columns); 3.5 ms is 70 units of 50 us.
                         EditCell(chargeGrids(0), 3, 1, "3.5")
                         ' In chargeTimeValueArray the row index comes first: grid column 3, row 1
                         ' lands in element (1, 3).
                         Assert.Equal(70, CInt(frmGlobal.engineData.chargeTimeValueArray(1, 3)))
                         ' Grid 1 is the volt axis: row 2 is element 2, kept in hundredths of a
                         ' volt, so 11.5 becomes 1150.
                         EditCell(chargeGrids(1), 0, 2, "11.5")
                         Assert.Equal(1150US, frmGlobal.engineData.chargeTimeVoltArray(2))
                         frmGlobal.engineData.chargeTimeValueArray(1, 3) = savedCell
                         frmGlobal.engineData.chargeTimeVoltArray(2) = savedVolts
                         Forms.frmChargeTime.Close()
                     End Sub)
    End Sub

    <Fact>
    Public Sub ChargeTimeMarksTheCellNearestTheLiveRpmAndVolts()
        Dim f = MainForm()
        UiThread.Run(Sub()
                         Dim rpms = CType(frmGlobal.engineData.chargeTimeRpmArray.Clone(), UShort())
                         Dim volts = CType(frmGlobal.engineData.chargeTimeVoltArray.Clone(), UShort())
                         ' The axes are set to round steps so the nearest cell is plain. Live 2900
                         ' rpm is 100 from 3000 (column 3) and 900 from 2000. Live 10.6 V is 1060
                         ' in hundredths, 60 from 1000 (row 3) and 140 from 1200.
                         frmGlobal.engineData.chargeTimeRpmArray = {0US, 1000US, 2000US, 3000US, 4000US}
                         frmGlobal.engineData.chargeTimeVoltArray = {1600US, 1400US, 1200US, 1000US, 800US}
                         f.menuChargeTime.PerformClick()
                         frmGlobal.realTimeData.rpm.cal = 2900
                         frmGlobal.realTimeData.battery.cal = 10.6
                         ' ecuOnline is true only around the first update. The second update runs
                         ' offline and must leave cell (3, 3) unmarked.
                         frmGlobal.ecuOnline = True
                         Forms.frmChargeTime.updateDataGridValues()
                         frmGlobal.ecuOnline = False
                         Assert.Equal(Color.Red, Grids(Forms.frmChargeTime)(0)(3, 3).Style.BackColor)
                         Forms.frmChargeTime.updateDataGridValues()
                         Assert.NotEqual(Color.Red, Grids(Forms.frmChargeTime)(0)(3, 3).Style.BackColor)
                         frmGlobal.engineData.chargeTimeRpmArray = rpms
                         frmGlobal.engineData.chargeTimeVoltArray = volts
                         Forms.frmChargeTime.Close()
                     End Sub)
    End Sub

    <Fact>
    Public Sub ChargeTimeTextThatIsNoNumberKeepsTheValue()
        Dim f = MainForm()
        UiThread.Run(Sub()
                         Dim saved = frmGlobal.engineData.chargeTimeRpmArray(1)
                         f.menuChargeTime.PerformClick()
                         ' Grid 2 is the rpm axis, and column 1 of its single row is element 1.
                         Dim rpmGrid = Grids(Forms.frmChargeTime)(2)
                         ' A lone minus sign is no number, so the array keeps its value and the
                         ' cell shows the old value's text again.
                         EditCell(rpmGrid, 1, 0, "-")
                         Assert.Equal(saved, frmGlobal.engineData.chargeTimeRpmArray(1))
                         Assert.Equal(saved.ToString(), rpmGrid(1, 0).Value)
                         Forms.frmChargeTime.Close()
                     End Sub)
    End Sub

    <Fact>
    Public Sub EditsReachTheStandInAndReadBackAfterFindEcu()
        Dim f = MainForm()
        ' Finally runs Disconnect even when an assert or a Connect fails. MainForm also puts the
        ' next test offline.
        Try
            Assert.True(EcuStandIn.Connect())
            Dim rpm = 0US
            ' 50 is added so the edit differs from what is stored. CUShort throws
            ' OverflowException if the sum passes 65535.
            UiThread.Run(Sub() rpm = CUShort(frmGlobal.arrayData.rpmArray(1) + 50))
            OpenSetupTables(f)
            UiThread.Run(Sub()
                             ' Setup Tables is already open modally here, so this Run only edits
                             ' it and closes it. Each later window is likewise closed before the
                             ' next one opens.
                             EditCell(Grids(Forms.frmTables)(1), 1, 0, rpm.ToString())
                             Forms.frmTables.Close()
                             f.MenuAWBcomp.PerformClick()
                             EditCell(Grids(Forms.frmComp)(0), 2, 0, "1.3")
                             Forms.frmComp.Close()
                             f.menuChargeTime.PerformClick()
                             ' 4.5 ms in 50 us units is 90, the value asserted below at element
                             ' (2, 2): row 2, column 2.
                             EditCell(Grids(Forms.frmChargeTime)(0), 2, 2, "4.5")
                             Forms.frmChargeTime.Close()
                         End Sub)
            ' Connect runs a second time, from the test thread, after all three windows are
            ' closed. The asserts that follow check for the edited rpm, 1.3 as 130, and 4.5 ms as
            ' 90.
            Assert.True(EcuStandIn.Connect())
            UiThread.Run(Sub()
                             Assert.Equal(rpm, frmGlobal.arrayData.rpmArray(1))
                             Assert.Equal(130US, frmGlobal.engineData.batteryFuelCompArray(2))
                             Assert.Equal(90, CInt(frmGlobal.engineData.chargeTimeValueArray(2, 2)))
                         End Sub)
        Finally
            EcuStandIn.Disconnect()
        End Try
    End Sub
End Class
