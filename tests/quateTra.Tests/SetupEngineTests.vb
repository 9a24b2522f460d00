''' <summary>
''' Engine > Setup Engine, opened from its menu as the program opens it, offline.
''' </summary>
Public Class SetupEngineTests

    ''' <summary>
    ''' Sequential fuel, a distributor, the 4_0 crank wheel and sync sensor 1 are set, with
    ''' random2SyncEnable off, before the window opens, so the engine tab is built for that case.
    ''' </summary>
    <Fact>
    Public Sub RandomToSyncIsOfferedForSequentialFuelOnADistributorWithoutMissingTooth()
        Dim f = MainForm()
        UiThread.Run(Sub()
                         Dim setup = Global.quateTra.My.MyProject.Forms.frmSetup
                         Dim injection = engineData.injectionType, ignition = engineData.ignitionType
                         Dim wheel = engineData.triggerWheelType, sync = engineData.syncSensorType
                         Dim enable = engineData.random2SyncEnable
                         engineData.injectionType = FUEL_SYSTEM_TYPE_SEQUENTIAL
                         engineData.ignitionType = IGNITION_SYSTEM_TYPE_DISTRIBUTOR
                         engineData.triggerWheelType = CRANK_WHEEL_TYPE_4_0
                         engineData.syncSensorType = 1
                         engineData.random2SyncEnable = 0
                         f.MenuSetup.PerformClick()
                         setup.SetupTabControl.SelectedTab = setup.EngineTab
                         Dim offered = setup.random2SyncCheckBox.Visible
                         ' Checking the box writes 1 to random2SyncEnable at once. Unchecking it
                         ' follows before the values are restored.
                         setup.random2SyncCheckBox.Checked = True
                         Dim turnedOn = engineData.random2SyncEnable
                         setup.random2SyncCheckBox.Checked = False
                         ' Everything is restored and the window hidden before the asserts, so a
                         ' failing check leaves no changed state behind.
                         engineData.injectionType = injection
                         engineData.ignitionType = ignition
                         engineData.triggerWheelType = wheel
                         engineData.syncSensorType = sync
                         engineData.random2SyncEnable = enable
                         setup.Visible = False
                         Assert.True(offered)
                         Assert.Equal(1, CInt(turnedOn))
                     End Sub)
    End Sub
End Class
