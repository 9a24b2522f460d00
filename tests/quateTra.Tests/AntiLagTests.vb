''' <summary>
''' Tuning > Anti-Lag Control, opened from its menu as the -s switch shows it and edited through its
''' own controls: the edits reach the anti-lag fields, and online the stand-in keeps them.
''' </summary>
Public Class AntiLagTests

    <Fact>
    Public Sub AntiLagEditsChangeTheAntiLagFieldsOnly()
        Dim f = MainForm()
        UiThread.Run(Sub()
                         Dim lc = {CInt(frmGlobal.engineData.lcEnable), frmGlobal.engineData.lcRevLimitRpmDeadBand, frmGlobal.engineData.lcRevLimitRpmArray(3)}
                         frmGlobal.engineData.alEnable = 0
                         EditAntiLag(f)
                         Assert.Equal(1, CInt(frmGlobal.engineData.alEnable))
                         Assert.Equal(CShort(1100), frmGlobal.engineData.alFuelCompArray(3))
                         Assert.Equal(CShort(180), frmGlobal.engineData.alRevLimitRpmDeadBand)
                         Assert.Equal(lc, {CInt(frmGlobal.engineData.lcEnable), frmGlobal.engineData.lcRevLimitRpmDeadBand, frmGlobal.engineData.lcRevLimitRpmArray(3)})
                     End Sub)
    End Sub

    <Fact>
    Public Sub AntiLagEditsReadBackAfterFindEcuAndShowWhenOpenedAgain()
        Dim f = MainForm()
        Try
            Assert.True(EcuStandIn.Connect())
            UiThread.Run(Sub() EditAntiLag(f))
            Assert.True(EcuStandIn.Connect())
            UiThread.Run(Sub()
                             Assert.Equal(1, CInt(frmGlobal.engineData.alEnable))
                             Assert.Equal(CShort(1100), frmGlobal.engineData.alFuelCompArray(3))
                             Assert.Equal(CShort(180), frmGlobal.engineData.alRevLimitRpmDeadBand)
                             Dim form = Open(f)
                             Assert.True(AllIn(form).OfType(Of CheckBox)().First(Function(c) c.Text = "Enable").Checked)
                             Assert.Equal("110.0", FuelGrid(form)(3, 0).Value.ToString())
                             Assert.Equal("180", DeadBand(form).Text)
                         End Sub)
        Finally
            EcuStandIn.Disconnect()
        End Try
    End Sub

    <Fact>
    Public Sub InterpolateBeforeAnyGridHasHadFocusChangesNothing()
        Dim f = MainForm()
        UiThread.Run(Sub()
                         Dim saved = CType(frmGlobal.engineData.alFuelCompArray.Clone(), Short())
                         ' A new window, as the program has at its first opening, before a click in a grid.
                         Using form As New frmAntiLagControl()
                             form.MdiParent = f
                             form.SetupWindow()
                             form.menuSmooth.PerformClick()
                         End Using
                         Assert.Equal(saved, frmGlobal.engineData.alFuelCompArray)
                     End Sub)
    End Sub

    ''' <summary>Opens the window from its menu, shown as -s shows it, and ticks Enable, types 110
    ''' into fuel cell 3 and 180 into the dead band.</summary>
    Private Shared Sub EditAntiLag(f As frmMain)
        Dim form = Open(f)
        AllIn(form).OfType(Of CheckBox)().First(Function(c) c.Text = "Enable").Checked = True
        Dim grid = FuelGrid(form)
        grid.CurrentCell = grid(3, 0)
        grid.BeginEdit(True)
        grid.EditingControl.Text = "110"
        grid.EndEdit()
        LeaveBox(DeadBand(form), "180")
    End Sub

    Private Shared Function Open(f As frmMain) As Form
        ' What -s sets in CheckForCommandLineArgs for this menu.
        frmGlobal.superUserFlag = True
        frmGlobal.antiLagControlEnableFlag = True
        f.menuAntiLagControl.Visible = True
        f.menuAntiLagControl.PerformClick()
        frmGlobal.superUserFlag = False
        Return Global.quateTra.My.MyProject.Forms.frmAntiLagControl
    End Function

    Private Shared Function FuelGrid(form As Form) As simpleGrid
        Return AllIn(form).OfType(Of simpleGrid)().First(Function(g) g.Tag IsNot Nothing AndAlso CInt(g.Tag) = 0)
    End Function

    ''' <summary>The box under the dead band label (the rev limit box is above it).</summary>
    Private Shared Function DeadBand(form As Form) As MyTextBox
        Dim label = AllIn(form).OfType(Of Label)().First(Function(l) l.Text.StartsWith("Rev Limit Deadband"))
        Return AllIn(label.Parent).OfType(Of MyTextBox)().First(Function(b) b.Top > label.Top)
    End Function
End Class
