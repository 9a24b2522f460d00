''' <summary>
''' Windows whose values must be seen: the one-row tables of Oil Injection, the target-lambda table's
''' window after Reset Window Positions, and a fractional live value in the Real Time Plot. Offline.
''' </summary>
Public Class WindowSizeTests

    ''' <summary>
    ''' These are the same My.Forms default instances the menus open, read only inside UiThread.Run.
    ''' </summary>
    Private Shared ReadOnly Property Forms As Global.quateTra.My.MyProject.MyForms
        Get
            Return Global.quateTra.My.MyProject.Forms
        End Get
    End Property

    <Fact>
    Public Sub OilInjectionShowsEveryCellOfItsTables()
        Dim f = MainForm()
        UiThread.Run(Sub()
                         f.menuOilInjection.PerformClick()
                         Pump(300)
                         ' Every simpleGrid at any depth of the Oil Injection window is checked,
                         ' not only the first.
                         For Each grid In AllIn(Forms.frmOilInjection).OfType(Of simpleGrid)()
                             For Each cell In grid.Rows.Cast(Of DataGridViewRow)().SelectMany(Function(r) r.Cells.Cast(Of DataGridViewCell)())
                                 ' With cutOverflow False, the rectangle is the whole cell when
                                 ' any part of it is displayed and empty when none is. So the
                                 ' height check fails for a hidden cell, and Contains fails for a
                                 ' clipped one.
                                 Dim shown = grid.GetCellDisplayRectangle(cell.ColumnIndex, cell.RowIndex, False)
                                 Assert.True(shown.Height = cell.Size.Height AndAlso grid.ClientRectangle.Contains(shown), $"{grid.Parent.Text} cell {cell.ColumnIndex},{cell.RowIndex} at {shown}")
                             Next
                         Next
                         Forms.frmOilInjection.Close()
                     End Sub)
    End Sub

    <Fact>
    Public Sub TargetLambdaWindowAfterResetShowsItsCells()
        Dim f = MainForm()
        UiThread.Run(Sub()
                         ' Reset is clicked before the window opens, so the size checked is the
                         ' one the window gets after the reset.
                         f.menuResetWindowPositions.PerformClick()
                         f.MenuDesiredLambda.PerformClick()
                         Pump(300)
                         Dim grid = f.frmDesiredLambdaGrid.Grid
                         ' With False, DisplayedRowCount and DisplayedColumnCount count only rows
                         ' and columns shown whole. On failure, the message carries the window
                         ' size.
                         Assert.True(grid.DisplayedRowCount(False) >= 4 AndAlso grid.DisplayedColumnCount(False) >= 4, $"window {f.frmDesiredLambdaGrid.Size}")
                         f.frmDesiredLambdaGrid.Close()
                     End Sub)
    End Sub

    <Fact>
    Public Sub RealTimePlotKeepsTheBatteryFraction()
        Dim f = MainForm()
        UiThread.Run(Sub()
                         Dim saved = realTimeData.battery.cal
                         realTimeData.battery.cal = 13.8F
                         f.MenuRealTimePlot.PerformClick()
                         Dim plot = Forms.frmRealTimePlot
                         ' This finds the combo that offers the string "Battery" and selects it by
                         ' that item's index.
                         Dim combo = AllIn(plot).OfType(Of MyComboBox)().First(Function(c) c.Items.Contains("Battery"))
                         combo.SelectedIndex = combo.Items.IndexOf("Battery")
                         Dim start = AllIn(plot).OfType(Of Button)().First(Function(b) b.Text = "Start")
                         start.PerformClick()
                         Pump(1000)
                         ' The same button reference is clicked again, whatever its text is by
                         ' now.
                         start.PerformClick()
                         ' 13.8 must appear with its decimal and a following space, so a label
                         ' rounded to 14 or cut to 13 fails.
                         Assert.Contains(AllIn(plot).OfType(Of Label)(), Function(l) l.Text.StartsWith("13.8 "))
                         realTimeData.battery.cal = saved
                         plot.Close()
                     End Sub)
    End Sub
End Class
