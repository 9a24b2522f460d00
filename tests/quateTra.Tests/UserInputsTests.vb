''' <summary>
''' Tuning > User Inputs Modify Fuel/Ignition, opened from its menu as the program opens it, offline.
''' </summary>
Public Class UserInputsTests

    <Fact>
    Public Sub IgnitionOnlyWindowTurnsAFuelTableIntoIgnitionDefaults()
        Dim f = MainForm()
        UiThread.Run(Sub()
                         ' The flag, the table type and the points are saved first and put back
                         ' before any Assert, so a failing assert still leaves the shared globals
                         ' as they were.
                         Dim only = ignitionOnlyFlag, type = engineData.user(0).type
                         Dim points = CType(engineData.user(0).typeArray.Clone(), Short())
                         ignitionOnlyFlag = False
                         engineData.user(0).type = CByte(USER_TYPE_MODIFY_FUEL)
                         For i = 0 To UBound(engineData.user(0).typeArray)
                             ' Every point is set to 100 percent, so the check that each point is
                             ' now AngleToEcuUnits(0) shows the points were replaced and not kept.
                             engineData.user(0).typeArray(i) = PercentToEcuUnits(100)
                         Next
                         ' Ignition-only hardware with a table that a super user set to fuel.
                         ignitionOnlyFlag = True
                         f.menuUser0.PerformClick()
                         f.frmUserArray(0).Activate()
                         ' Pumping after Activate lets the message loop run, so whatever the
                         ' window does when it shows has happened before the type and points are
                         ' read.
                         Pump(200)
                         Dim nowType = engineData.user(0).type
                         Dim nowPoints = CType(engineData.user(0).typeArray.Clone(), Short())
                         f.frmUserArray(0).Visible = False
                         ignitionOnlyFlag = only
                         engineData.user(0).type = type
                         engineData.user(0).typeArray = points
                         Assert.Equal(USER_TYPE_MODIFY_IGNITION, CInt(nowType))
                         Assert.All(nowPoints, Sub(p) Assert.Equal(AngleToEcuUnits(0), p))
                     End Sub)
    End Sub
End Class
