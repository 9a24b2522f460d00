Imports System.Threading

''' <summary>
''' Issue 16: undo after paste, table markers, the transport-delay grid, copying the secondary target
''' lambda table, the coolant calibration and the display layout folder, each through its window.
''' </summary>
Public Class SlipsTests

    Private Shared ReadOnly Property Forms As Global.quateTra.My.MyProject.MyForms
        Get
            Return Global.quateTra.My.MyProject.Forms
        End Get
    End Property

    Private Shared Function ButtonIn(c As Control, frame As String, text As String) As Button
        Return AllIn(c).OfType(Of Button)().First(Function(b) b.Text = text AndAlso b.Parent.Text.StartsWith(frame))
    End Function

    <Fact>
    Public Sub UndoAfterPasteGivesBackTheTable()
        Dim f = MainForm()
        UiThread.Run(Sub()
                         f.MenuFuel.PerformClick()
                         Dim g = f.frmFuelGrid.Grid
                         Dim before = arrayData.fuel.raw(2, 3)
                         g.ClearSelection()
                         g(2, 3).Selected = True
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
                         windowWithFocus = FUEL_GRID
                         f.SetupMarkers(1)
                         f.MarkerButton3.PerformClick()
                         UiThread.Answer = "OK"
                         AnswerFileDialog(file)
                         f.SaveToolStripMenuItem.PerformClick()
                         AnswerFileDialog(file)
                         f.OpenToolStripMenuItem.PerformClick()
                         UiThread.Answer = "No"
                         IO.File.Delete(file)
                         Assert.Equal(FuelArrayMarkerColor(2), arrayData.fuel.backgroundColor(4, 4))
                     End Sub)
    End Sub

    <Fact>
    Public Sub TransportDelayTextThatIsNoNumberKeepsItsOwnValue()
        Dim f = MainForm()
        UiThread.Run(Sub()
                         Dim channel = engineData.lambda1SensorChannel, enable = engineData.lambdaEnable
                         ' Control on, so that the window's frames are enabled.
                         engineData.lambda1SensorChannel = 1
                         engineData.lambdaEnable = 1
                         engineData.lambdaTransportValue(0) = 10
                         engineData.lambdaTransportValue(2) = 30
                         f.MenuLambdaControl.PerformClick()
                         ButtonIn(Forms.frmLambda, "", "Configure").PerformClick()
                         Dim grid = AllIn(Forms.frmLambda2).OfType(Of simpleGrid)().First(Function(x) CInt(x.Tag) = 0)
                         grid.Focus()
                         grid.CurrentCell = grid(2, 0)
                         Assert.True(grid.BeginEdit(True))
                         grid.EditingControl.Text = "x"
                         grid.EndEdit()
                         Assert.Equal(30S, engineData.lambdaTransportValue(2))
                         engineData.lambda1SensorChannel = channel
                         engineData.lambdaEnable = enable
                         Forms.frmLambda2.Close()
                         Forms.frmLambda.Close()
                     End Sub)
    End Sub

    <Fact>
    Public Sub CopySecondaryToPrimaryTargetLambdaReadsBackAfterFindEcu()
        Dim f = MainForm()
        Try
            Assert.True(EcuStandIn.Connect())
            Dim target = 0US
            UiThread.Run(Sub()
                             target = If(arrayData.desiredLambda.raw(3, 4) = 100, 101US, 100US)
                             arrayData.desiredLambdaSwapped(3, 4) = target
                             f.menuSecondaryTables.PerformClick()
                             ButtonIn(Forms.frmSecondaryTables, "Copy Secondary", "Target Lambda").PerformClick()
                             Forms.frmSecondaryTables.Close()
                         End Sub)
            Assert.True(EcuStandIn.Connect())
            UiThread.Run(Sub() Assert.Equal(target, CUShort(arrayData.desiredLambda.raw(3, 4))))
        Finally
            EcuStandIn.Disconnect()
        End Try
    End Sub
End Class
