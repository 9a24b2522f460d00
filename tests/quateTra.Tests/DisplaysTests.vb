''' <summary>
''' Engine data, 2D plot, TPS quick calibrate, data acquisition channels, About and the injector
''' test, opened as the program opens them, offline. Live values are set in realTimeData and the
''' update member is called as the poll calls it.
''' </summary>
Public Class DisplaysTests

    ''' <summary>
    ''' Gives the default form instances, the same objects the program's own menus open and update.
    ''' </summary>
    Private Shared ReadOnly Property Forms As Global.quateTra.My.MyProject.MyForms
        Get
            Return Global.quateTra.My.MyProject.Forms
        End Get
    End Property

    ''' <summary>Runs act once on the next modal dialog of type T while the program shows it.</summary>
    Private Shared Sub OnDialog(Of T As Form)(act As Action(Of T))
        ' The test code is blocked inside ShowDialog while a modal dialog is up, but that dialog's
        ' message loop still runs this timer, so act can work on it; OnDialog therefore has to be
        ' called before the click that shows the dialog.
        Dim tm As New Timer With {.Interval = 50}
        AddHandler tm.Tick, Sub()
                                ' Visible and Modal pass over an instance of T that exists but is
                                ' not the dialog being shown.
                                Dim d = Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(x) x.Visible AndAlso x.Modal)
                                If d IsNot Nothing Then
                                    ' Disposed before act so the dialog is handled once, even if
                                    ' act pumps messages and lets more ticks in.
                                    tm.Dispose()
                                    act(d)
                                End If
                            End Sub
        tm.Start()
    End Sub

    <Fact>
    Public Sub EngineDataGridShowsLiveValuesAndLambdaLabel()
        Dim f = MainForm()
        UiThread.Run(Sub()
                         f.OpenDataGrid()
                         realTimeData.rpm.cal = 3456
                         realTimeData.battery.cal = 13.8F
                         Forms.frmData.UpdateDataGrid()
                         Dim grid = Forms.frmData.dataGrid
                         ' Item takes the column, then the row: row 0 has the RPM label at column
                         ' 0 and its value at column 1, the battery with its unit at column 9, and
                         ' the lambda label at column 10.
                         Assert.Equal("RPM", grid.Item(0, 0).Value)
                         Assert.Equal("3456", grid.Item(1, 0).Value)
                         Assert.Equal("13.8" & realTimeData.battery.unit, grid.Item(9, 0).Value)
                         engineData.lambdaDisplayType = 1
                         updateAllFormsWithLambdaUnits()
                         Assert.Equal("AFR #1", grid.Item(10, 0).Value)
                         ' Set back and applied again so later tests see the lambda labels.
                         engineData.lambdaDisplayType = 0
                         updateAllFormsWithLambdaUnits()
                         Forms.frmData.Close()
                     End Sub)
    End Sub

    <Fact>
    Public Sub ParameterPlotDrawsTheFocusedCurveAndKeepsItWhenFocused()
        Dim f = MainForm()
        UiThread.Run(Sub()
                         Dim saved = engineData.fuelAngleArray(3)
                         ' 125 is plotted as 12.5, at the x of rpm breakpoint 3.
                         engineData.fuelAngleArray(3) = 125
                         ' The window that has focus when the plot opens decides which curve it
                         ' draws.
                         windowWithFocus = FUEL_ANGLE_WINDOW
                         f.menu2DGraph.PerformClick()
                         Dim g = Forms.frm2dGraph
                         Assert.True(g.Visible)
                         Assert.Equal(CSng(arrayData.rpmArray(3)), g.xValue(3))
                         Assert.Equal(12.5F, g.yValue(0, 3))
                         windowWithFocus = GRAPH2D_WINDOW
                         ' With focus on the plot itself, a redraw keeps the curve it already had
                         ' rather than switching to the plot.
                         f.draw2Dgraph()
                         Assert.Equal(FUEL_ANGLE_WINDOW, g.graphWindow)
                         engineData.fuelAngleArray(3) = saved
                         g.Close()
                     End Sub)
    End Sub

    <Fact>
    Public Sub TpsQuickCalibrateTakesClosedAndOpenFromLiveVolts()
        Dim f = MainForm()
        UiThread.Run(Sub()
                         Dim minSaved = engineData.tpsSensorMinVolts
                         Dim maxSaved = engineData.tpsSensorMaxVolts
                         Dim shown As String = Nothing
                         ' Registered before the menu click, which does not return until the
                         ' dialog is closed; the asserts below run after that.
                         OnDialog(Of frmTps)(Sub(d)
                                                 realTimeData.tpsVolts = 0.62F
                                                 d.updateValues()
                                                 shown = String.Join("|", d.Controls.Cast(Of Control)().Select(Function(c) c.Text))
                                                 d.closedButton.PerformClick()
                                                 realTimeData.tpsVolts = 4.31F
                                                 d.openButton.PerformClick()
                                                 d.Close()
                                             End Sub)
                         f.menuTpsQuickCal.PerformClick()
                         Assert.Contains("TPS Voltage 0.62 V", shown)
                         ' The buttons store the live volts in thousandths: 0.62 V becomes 620 and
                         ' 4.31 V becomes 4310.
                         Assert.Equal(620US, engineData.tpsSensorMinVolts)
                         Assert.Equal(4310US, engineData.tpsSensorMaxVolts)
                         engineData.tpsSensorMinVolts = minSaved
                         engineData.tpsSensorMaxVolts = maxSaved
                     End Sub)
    End Sub

    <Fact>
    Public Sub ChannelDialogKeepsEditsOverNameChangesAndFlagsTheChange()
        Dim f = MainForm()
        UiThread.Run(Sub()
                         Dim saved = engineData.dataAcqSaveList(1)
                         Dim nameSaved = engineData.user(0).nameString
                         Dim renamed, kept As Boolean
                         OnDialog(Of frmDataAcquisitionChannel)(Sub(d)
                                                                    Dim i = d.channelList.Items.IndexOf("Battery Volt (V)")
                                                                    ' Battery Volt is bit &H10 of dataAcqSaveList(1),
                                                                    ' and this edit inverts its check.
                                                                    d.channelList.SetItemChecked(i, Not d.channelList.GetItemChecked(i))
                                                                    ' Renaming user 0 and calling updateValues refreshes
                                                                    ' the channel names. The edit must survive the
                                                                    ' rename: with saved = &H13 the box goes from
                                                                    ' checked to unchecked and Done stores &H03.
                                                                    engineData.user(0).nameString = "Boost   "
                                                                    d.updateValues()
                                                                    renamed = d.channelList.Items.Contains("U1: Boost Compensation - Fuel (%)")
                                                                    kept = d.channelList.GetItemChecked(i) = ((saved And &H10) = 0)
                                                                    d.doneButton.PerformClick()
                                                                End Sub)
                         f.OpenDataAcquisition()
                         Forms.frmDataAcquisition.ChannelButton.PerformClick()
                         Assert.True(renamed)
                         Assert.True(kept)
                         ' Xor &H10 flips only that bit, so every other channel bit must come back
                         ' as it was.
                         Assert.Equal(saved Xor &H10, CInt(engineData.dataAcqSaveList(1)))
                         Assert.True(dataAcquisitionChannelsChangedFlag)
                         engineData.dataAcqSaveList(1) = saved
                         engineData.user(0).nameString = nameSaved
                         Forms.frmDataAcquisition.Close()
                     End Sub)
    End Sub

    <Fact>
    Public Sub AboutShowsNameAndVersion()
        Dim f = MainForm()
        UiThread.Run(Sub()
                         Dim shown As String = Nothing
                         Dim box = Forms.frmAboutBox
                         ' The about box is modal and is disposed once the click returns, so its
                         ' texts are taken in Load while it still exists.
                         AddHandler box.Load, Sub() shown = String.Join("|", box.Controls.Cast(Of Control)().Select(Function(c) c.Text))
                         f.AboutToolStripMenuItem.PerformClick()
                         Assert.Contains(msgBoxTitle, shown)
                         Assert.Contains("Version " & versionString, shown)
                         Assert.True(box.IsDisposed)
                     End Sub)
    End Sub

    <Fact>
    Public Sub InjectorTestShowsItsInjectorAndTheLiveCounter()
        Dim f = MainForm()
        UiThread.Run(Sub()
                         Dim title As String = Nothing
                         Dim counter As String = Nothing
                         f.OpenOutputDiagnostics()
                         OnDialog(Of frmOutputDiagnostics1)(Sub(d)
                                                                title = d.Text
                                                                d.startButton.PerformClick()
                                                                realTimeData.testInjectorCounter = 42
                                                                ' Pumped for 400 ms so the dialog has time to show
                                                                ' the new counter before its label is read.
                                                                UiThread.Pump(400)
                                                                counter = d.counterLabel.Text
                                                                d.Close()
                                                            End Sub)
                         ' Ticking injector 3's box (index 2) opens its modal test dialog; after
                         ' that dialog closes the box is unticked again, as the asserts expect.
                         Forms.frmOutputDiagnostics.injectorCheckBox(2).Checked = True
                         Assert.Equal("Injector #3 Test", title)
                         Assert.Contains("Test Counter 42", counter)
                         Assert.False(Forms.frmOutputDiagnostics.injectorCheckBox(2).Checked)
                         realTimeData.testInjectorCounter = 0
                         Forms.frmOutputDiagnostics.Close()
                     End Sub)
    End Sub

    <Theory>
    <InlineData(17, 4)>
    <InlineData(20, 5)>
    Public Sub DisplaySizeTwoPairsWideGivesTwoPairsARow(size As Integer, rows As Integer)
        Dim f = MainForm()
        UiThread.Run(Sub()
                         f.menuDisplay0.PerformClick()
                         Dim d = f.frmDisplayArray(0)
                         Dim sizes = d.ContextMenuStrip1.Items.OfType(Of ToolStripComboBox)().First()
                         Dim saved = sizes.SelectedIndex
                         ' Index 17 gives 4 rows and 20 gives 5, each row four columns wide.
                         sizes.SelectedIndex = size
                         Dim grid = AllIn(d).OfType(Of displayGrid)().First()
                         Dim shown = {grid.RowCount, grid.ColumnCount}
                         ' The size is restored and the window closed before the assert, so a
                         ' failure does not leave the display at the tested size.
                         sizes.SelectedIndex = saved
                         d.Close()
                         Assert.Equal({rows, 4}, shown)
                     End Sub)
    End Sub
End Class
