''' <summary>
''' Tuning > Oil Injection, opened from its menu and edited through its own grids, offline.
''' </summary>
Public Class OilInjectionTests

    Private Shared ReadOnly Property Forms As Global.quateTra.My.MyProject.MyForms
        Get
            Return Global.quateTra.My.MyProject.Forms
        End Get
    End Property

    <Fact>
    Public Sub NegativeRpmTypedInTheFirstCellIsKeptAsZero()
        Dim f = MainForm()
        UiThread.Run(Sub()
                         ' The array is copied back in place with Array.Copy, so engineData keeps
                         ' the same array object.
                         Dim saved = CType(engineData.oilInjectionRpmArray.Clone(), Array)
                         engineData.oilInjectionRpmArray(0) = 500
                         engineData.oilInjectionRpmArray(1) = 1000
                         f.menuOilInjection.PerformClick()
                         ' The rpm values are edited in the grid whose Tag is 1.
                         Dim grid = AllIn(Forms.frmOilInjection).OfType(Of simpleGrid)().First(Function(x) CInt(x.Tag) = 1)
                         grid.Focus()
                         grid.ClearSelection()
                         ' Editing cell (0, 0) and committing "-100" with EndEdit stores 0 in
                         ' oilInjectionRpmArray(0), with 1000 still after it.
                         grid.CurrentCell = grid(0, 0)
                         grid.BeginEdit(True)
                         grid.EditingControl.Text = "-100"
                         ' A value of -1 cannot pass the check, so the read has to happen.
                         Dim kept As Short = -1
                         Try
                             grid.EndEdit()
                             kept = engineData.oilInjectionRpmArray(0)
                         Finally
                             Array.Copy(saved, engineData.oilInjectionRpmArray, saved.Length)
                             Forms.frmOilInjection.Close()
                         End Try
                         Assert.Equal(0S, kept)
                     End Sub)
    End Sub
End Class
