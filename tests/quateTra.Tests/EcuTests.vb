Public Class EcuTests
    Implements IDisposable

    ''' <summary>After each test the program goes offline and the stand-in ends, so that no poll runs
    ''' against it between tests and other test runs on this machine get their turn at the ports.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        EcuStandIn.Disconnect()
    End Sub

    ''' <summary>
    ''' Shorthand for the program's My.Forms, so the tests reach the same default form instances
    ''' that the program's own menus open.
    ''' </summary>
    Private Shared ReadOnly Property Forms As Global.quateTra.My.MyProject.MyForms
        Get
            Return Global.quateTra.My.MyProject.Forms
        End Get
    End Property

    ''' <summary>Engine > Find ECU against the stand-in; on failure tells what the program showed.</summary>
    Private Shared Sub Online()
        ' Messages are cleared on the UI thread first, so a failed Connect reports only what this
        ' attempt showed, joined with " | ".
        UiThread.Run(Sub() UiThread.Messages.Clear())
        Assert.True(EcuStandIn.Connect(), String.Join(" | ", UiThread.Messages))
    End Sub

    ''' <summary>
    ''' True when any message shown since the last clear contains the text; callers clear
    ''' UiThread.Messages first so that older messages cannot match.
    ''' </summary>
    Private Shared Function Shown(text As String) As Boolean
        Return UiThread.Messages.Any(Function(m) m.Contains(text))
    End Function

    Private Shared Function StandInSaid(text As String) As Integer
        SyncLock EcuStandIn.Output
            Return EcuStandIn.Output.Where(Function(l) l.Contains(text)).Count()
        End SyncLock
    End Function

    <Fact>
    Public Sub FindEcuLoadsAllDataFromTheStandIn()
        Online()
        ' Online has already asserted that Connect succeeded; this adds that no part of the load
        ' reported a failure.
        Assert.DoesNotContain(UiThread.Messages, Function(m) m.Contains("Load Fail"))
    End Sub

    <Fact>
    Public Sub QuickFindEcuLoadsAllData()
        Dim f = MainForm()
        Online()
        UiThread.Run(Sub()
                         UiThread.Messages.Clear()
                         ' The checks come straight after the click, inside the same UI-thread
                         ' call, so they hold only if the quick find has gone online and loaded
                         ' before its click returns.
                         f.menuFindEcuQuick.PerformClick()
                         Assert.True(frmGlobal.ecuOnline)
                         Assert.True(Shown("ECU Found!"))
                         Assert.False(Shown("Load Fail"))
                     End Sub)
    End Sub

    <Fact>
    Public Sub LivePollFillsRealTimeDataAndTheStatusBar()
        Dim f = MainForm()
        Online()
        UiThread.Run(Sub()
                         ' Values that only a live poll during the pump can replace, so the
                         ' asserts cannot pass on data left over from Find ECU.
                         frmGlobal.realTimeData.water.cal = -999
                         f.StatusBarLabel1.Text = ""
                         UiThread.Pump(1000)
                         Assert.True(frmGlobal.realTimeData.water.cal > 0)
                         ' Bit 0 of systemStatus1 must be set by the polled data; for example, a
                         ' status of 5 gives 5 And 1 = 1.
                         Assert.Equal(1, frmGlobal.realTimeData.systemStatus1 And 1)
                         Assert.Contains("Online", f.StatusBarLabel1.Text)
                     End Sub)
    End Sub

    <Fact>
    Public Sub ChangedFuelCellIsWrittenAndReadsBackAfterFindEcu()
        Dim f = MainForm()
        Online()
        Dim before, written As Byte
        UiThread.Run(Sub()
                         f.MenuFuel.PerformClick()
                         Dim g = f.frmFuelGrid.Grid
                         ' The raw cell is kept so the edit can be seen as a change in raw units
                         ' after the calibrated value is raised by one.
                         before = frmGlobal.arrayData.fuel.raw(3, 5)
                         g.CurrentCell = g(3, 5)
                         g.BeginEdit(True)
                         g.EditingControl.Text = (frmGlobal.arrayData.fuel.cal(3, 5) + 1).ToString()
                         g.EndEdit()
                         written = frmGlobal.arrayData.fuel.raw(3, 5)
                         frmGlobal.arrayData.fuel.raw(3, 5) = before
                     End Sub)
        ' A calibrated +1 must have changed the stored raw value, or the read-back below would
        ' prove nothing.
        Assert.NotEqual(before, written)
        Online()
        Assert.Equal(written, frmGlobal.arrayData.fuel.raw(3, 5))
    End Sub

    <Fact>
    Public Sub UserArraysReadBackAsWritten()
        Online()
        UiThread.Run(Sub()
                         frmGlobal.engineData.user(0).typeArray(2) = 321
                         frmGlobal.engineData.user(0).channelArray(2) = 7
                         ' WriteUserArrays must return True for entry 0, the user entry whose
                         ' arrays were changed above.
                         Assert.True(frmEthernet.WriteUserArrays(0))
                     End Sub)
        Online()
        Assert.Equal(321S, frmGlobal.engineData.user(0).typeArray(2))
        Assert.Equal(7S, frmGlobal.engineData.user(0).channelArray(2))
    End Sub

    <Fact>
    Public Sub SaveSettingsToEcuReportsSuccess()
        Dim f = MainForm()
        Online()
        UiThread.Run(Sub()
                         UiThread.Messages.Clear()
                         f.MenuSaveEcuData.PerformClick()
                         Assert.True(Shown("Save Success"))
                     End Sub)
    End Sub

    <Fact>
    Public Sub ReBootEcuReconnects()
        Dim f = MainForm()
        Online()
        UiThread.Run(Sub()
                         ' The power-on counter is read before the reboot so the one extra
                         ' power-on that the reboot causes can be checked afterwards.
                         frmEthernet.ReadEventCounters()
                         Dim powerOns = frmGlobal.engineData.powerOnCounter
                         UiThread.Messages.Clear()
                         ' Yes answers the ReBoot ECU? confirmation; the timer below then switches
                         ' the answer for the next prompt.
                         UiThread.Answer = "Yes"
                         ' The reboot is confirmed with Yes; the Find ECU that follows is answered Direct.
                         Dim t As New Timer With {.Interval = 10}
                         AddHandler t.Tick, Sub()
                                                ' In a one-line If, both statements after the colon
                                                ' belong to Then, so the timer is disposed only once
                                                ' the confirmation has been shown.
                                                If Shown("ReBoot ECU?") Then UiThread.Answer = "Direct" : t.Dispose()
                                            End Sub
                         t.Start()
                         f.menuReBoot.PerformClick()
                         ' Answer goes back to No so that later prompts are not confirmed by
                         ' accident.
                         UiThread.Answer = "No"
                         Assert.True(frmGlobal.ecuOnline)
                         Assert.False(Shown("Load Fail"))
                         frmEthernet.ReadEventCounters()
                         Assert.Equal(powerOns + 1, CInt(frmGlobal.engineData.powerOnCounter))
                     End Sub)
    End Sub

    <Fact>
    Public Sub SystemStatusResetsTheCounters()
        Dim f = MainForm()
        Online()
        UiThread.Run(Sub()
                         f.MenuStatus.PerformClick()
                         ' frmStatus must be open before its Button1 can reset the counters.
                         Assert.True(Forms.frmStatus.Visible)
                         Forms.frmStatus.Button1.PerformClick()
                     End Sub)
        Assert.True(StandInSaid("counters reset (flag 0)") > 0)
        Assert.True(StandInSaid("counters reset (flag 1)") > 0)
    End Sub

    <Theory>
    <InlineData(".csv")>
    <InlineData(".CSV")>
    Public Sub DataLoggerDownloadWritesACsv(extension As String)
        Dim f = MainForm()
        Online()
        ' A unique base name without an extension; the theory adds .csv or .CSV for the dialog.
        Dim csv = Path.Combine(Path.GetTempPath(), "ecutests-" & Guid.NewGuid().ToString("N"))
        UiThread.Run(Sub()
                         ' Logs RPM, TPS and MAP for a moment so that there is a log to download.
                         LogAMoment(f)
                         UiThread.Messages.Clear()
                         ' The file dialog is answered with the base name plus the theory's
                         ' extension, for example ecutests-ab12.CSV.
                         AnswerFileDialog(csv & extension)
                         AllIn(Forms.frmDataAcquisition).OfType(Of Button)().First(Function(b) b.Text = "Get File").PerformClick()
                         Assert.True(Shown("File Transfer Success!"))
                     End Sub)
        ' Both cases must produce base_001.csv: ecutests-ab12.CSV gives ecutests-ab12_001.csv. So
        ' the typed extension is dropped before _001 is added, rather than kept inside the name.
        Dim lines = File.ReadAllLines(csv & "_001.csv")
        File.Delete(csv & "_001.csv")
        ' The header begins with the time column, then the three picked channels in list order.
        ' More than 30 lines means the header plus at least 30 rows of samples.
        Assert.StartsWith("Time (sec),RPM,TPS (%),MAP", lines(0))
        Assert.True(lines.Length > 30)
    End Sub

    <Fact>
    Public Sub TriggerCaptureDrawsAndSaves()
        Dim f = MainForm()
        Online()
        Dim diag = Path.Combine(Path.GetTempPath(), "ecutests-" & Guid.NewGuid().ToString("N") & ".peDiag")
        UiThread.Run(Sub()
                         f.MenuTriggerDiagnostics.PerformClick()
                         ' The crank array is zeroed so that the 200 checked below can only come
                         ' from this capture.
                         Array.Clear(frmGlobal.triggerDiagnosticsArrayCrank, 0, frmGlobal.triggerDiagnosticsArrayCrank.Length)
                         UiThread.Messages.Clear()
                         Forms.frmTriggerDiagnostics.menuGet.PerformClick()
                         Assert.False(Shown("Data Error"))
                         Assert.Contains(CByte(200), frmGlobal.triggerDiagnosticsArrayCrank)
                         AnswerFileDialog(diag)
                         Forms.frmTriggerDiagnostics.menuSaveData.PerformClick()
                     End Sub)
        Dim bytes = File.ReadAllBytes(diag)
        File.Delete(diag)
        ' The first four bytes must be the header the save writes, and the whole file must be at
        ' least 40000 bytes.
        Assert.Equal(New Byte() {80, 69, 3, 26}, bytes.Take(4).ToArray())
        Assert.True(bytes.Length >= 40000)
    End Sub

    <Fact>
    Public Sub UpdateFirmwareSendsTheRecordsOfAPeb()
        Dim f = MainForm()
        Online()
        ' A .peb: "PE " and the single-processor marks V3 at 31 and NA at 70 in a 100-byte head, then
        ' records of address, length in words and record length (little-endian), and a closing record
        ' of address 0 followed by 6 spare bytes.
        Dim peb As New List(Of Byte)(New Byte(99) {})
        ' Only the marks named in the comment above are set; all other head bytes stay zero.
        peb(0) = 80 : peb(1) = 69 : peb(2) = 32 : peb(31) = 86 : peb(32) = 51 : peb(70) = 78 : peb(71) = 65
        For r = 1 To 2
            ' Each record is 14 bytes: address low and high, 4 words, record length 8, then 8 data
            ' bytes. So r = 1 gives address 0 + 16 * 256 = 4096, and r = 2 gives 8192.
            peb.AddRange({0, CByte(16 * r), 4, 0, 8, 0, 1, 2, 3, 4, 5, 6, 7, 8})
        Next
        ' Twelve zero bytes make the closing record.
        peb.AddRange(New Byte(11) {})
        Dim file = Path.Combine(Path.GetTempPath(), "ecutests-" & Guid.NewGuid().ToString("N") & ".peb")
        IO.File.WriteAllBytes(file, peb.ToArray())
        ' The count before the update is kept because earlier tests may have logged firmware
        ' records too; exactly two more must appear, one per data record.
        Dim records = StandInSaid("firmware record")
        UiThread.Run(Sub()
                         UiThread.Answer = "Yes"
                         ' The update's click opens frmLoad and does not return while it is up. A
                         ' timer started first waits for frmLoad to be visible, then fills in the
                         ' .peb, presses Button1 and closes the window. Disposing the timer first
                         ' keeps it from firing again.
                         Dim t As New Timer With {.Interval = 50}
                         AddHandler t.Tick, Sub()
                                                If Not Forms.frmLoad.Visible Then Return
                                                t.Dispose()
                                                Forms.frmLoad.FileTextBox.Text = file
                                                Forms.frmLoad.Button1.PerformClick()
                                                Forms.frmLoad.Close()
                                            End Sub
                         t.Start()
                         f.UpdateFirmware.PerformClick()
                         UiThread.Answer = "No"
                     End Sub)
        IO.File.Delete(file)
        Assert.Equal(records + 2, StandInSaid("firmware record"))
    End Sub

    <Fact>
    Public Sub StopEngineStopsTheEngine()
        Dim f = MainForm()
        Online()
        UiThread.Run(Sub()
                         f.MenuStopEngine.PerformClick()
                         ' The pump gives the live poll time to report 0 rpm after the stop.
                         UiThread.Pump(400)
                         Assert.Equal(0, frmGlobal.realTimeData.rpm.cal)
                     End Sub)
    End Sub

    <Fact>
    Public Sub AntiLagTemperatureTypeAndLimitReadBackAsWritten()
        Online()
        UiThread.Run(Sub()
                         frmGlobal.engineData.alTempType = 2
                         frmGlobal.engineData.alTempLimit = 900
                         frmGlobal.engineData.alRevLimitRpm = 4500
                         Assert.True(frmEthernet.WriteLaunchControl())
                     End Sub)
        Online()
        Assert.Equal(CByte(2), frmGlobal.engineData.alTempType)
        Assert.Equal(900S, frmGlobal.engineData.alTempLimit)
        Assert.Equal(4500S, frmGlobal.engineData.alRevLimitRpm)
    End Sub

    ''' <summary>Opens the data logger, picks RPM, TPS and MAP as a user does (the change erases the
    ''' log) and logs for a moment.</summary>
    Private Shared Sub LogAMoment(f As frmMain)
        f.menuDataAcq.PerformClick()
        ' Gives the data logger window time to open before its buttons are used.
        UiThread.Pump(700)
        ' ChannelButton's click shows the channel dialog and waits on it. This timer, started
        ' first, finds the visible dialog, checks only items 0, 4 and 6 (RPM, TPS and MAP) and
        ' presses Done.
        Dim t As New Timer With {.Interval = 50}
        AddHandler t.Tick, Sub()
                               Dim d = Application.OpenForms.OfType(Of frmDataAcquisitionChannel)().FirstOrDefault(Function(x) x.Visible)
                               If d Is Nothing Then Return
                               t.Dispose()
                               For i = 0 To d.channelList.Items.Count - 1
                                   d.channelList.SetItemChecked(i, i = 0 OrElse i = 4 OrElse i = 6)
                               Next
                               d.doneButton.PerformClick()
                           End Sub
        t.Start()
        Forms.frmDataAcquisition.ChannelButton.PerformClick()
        UiThread.Pump(300)
        ' Start is pressed twice, once to start and once to stop, with 1.5 s of logging between
        ' and 1.2 s afterwards for the logger to finish.
        Forms.frmDataAcquisition.StartButton.PerformClick()
        UiThread.Pump(1500)
        Forms.frmDataAcquisition.StartButton.PerformClick()
        UiThread.Pump(1200)
    End Sub

    <Fact>
    Public Sub DataLoggerDownloadEndsWhenTheLoggerWritesPageZero()
        Dim f = MainForm()
        Online()
        Dim csv = Path.Combine(Path.GetTempPath(), "ecutests-" & Guid.NewGuid().ToString("N"))
        UiThread.Run(Sub()
                         LogAMoment(f)
                         UiThread.Messages.Clear()
                         ' The logger has wrapped round and writes page 0 again, as the live data tells.
                         frmGlobal.realTimeData.dataAcqWrapFlag = 1
                         frmGlobal.realTimeData.dataAcqPage = 0
                         ' A download that does not end within 20 s is cancelled as a user would.
                         Dim t As New Timer With {.Interval = 20000}
                         AddHandler t.Tick, Sub()
                                                t.Dispose()
                                                AllIn(Forms.frmDataAcquisition).OfType(Of Button)().First(Function(b) b.Text.StartsWith("Cancel File")).PerformClick()
                                            End Sub
                         t.Start()
                         AnswerFileDialog(csv & ".csv")
                         AllIn(Forms.frmDataAcquisition).OfType(Of Button)().First(Function(b) b.Text = "Get File").PerformClick()
                         ' Disposed after the click returns, so a download that ended in time is
                         ' never cancelled later.
                         t.Dispose()
                         Assert.False(Shown("Canceled"))
                         Assert.True(Shown("File Transfer Success!"))
                     End Sub)
        File.Delete(csv & "_001.csv")
    End Sub
End Class
