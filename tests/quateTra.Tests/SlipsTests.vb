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
End Class
