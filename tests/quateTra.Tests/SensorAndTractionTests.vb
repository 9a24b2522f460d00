''' <summary>
''' The temperature tables sent for the user sensors and smoothing the traction control desired
''' table, offline, through their windows.
''' </summary>
Public Class SensorAndTractionTests

    Private Shared ReadOnly Property Forms As Global.quateTra.My.MyProject.MyForms
        Get
            Return Global.quateTra.My.MyProject.Forms
        End Get
    End Property

    <Fact>
    Public Sub UserSensorOneTableIsBuiltFromItsOwnResistances()
        MainForm()
        UiThread.Run(Sub()
                         Dim type1 = engineData.user1TempSensorType
                         Dim type2 = engineData.user2TempSensorType
                         Dim saved = CType(engineData.tempSensorResistance.Clone(), UShort(,))
                         Try
                             engineData.user1TempSensorType = 3   ' GM RED
                             engineData.user2TempSensorType = 4   ' GM NHSP
                             ' Row 2 is filled with 1000, 500 and 100 before the rebuild.
                             ' Afterwards it holds 9516, 3555 and 338, and row 3 holds 9750, 3747
                             ' and 377, so updateTemperatureArrays rewrites both user rows from
                             ' types 3 and 4 instead of keeping what row 2 held.
                             engineData.tempSensorResistance(2, 0) = 1000
                             engineData.tempSensorResistance(2, 1) = 500
                             engineData.tempSensorResistance(2, 2) = 100
                             Forms.frmSensor.updateTemperatureArrays()
                             Assert.Equal({9516US, 3555US, 338US}, {engineData.tempSensorResistance(2, 0), engineData.tempSensorResistance(2, 1), engineData.tempSensorResistance(2, 2)})
                             Assert.Equal({9750US, 3747US, 377US}, {engineData.tempSensorResistance(3, 0), engineData.tempSensorResistance(3, 1), engineData.tempSensorResistance(3, 2)})
                         Finally
                             engineData.user1TempSensorType = type1
                             engineData.user2TempSensorType = type2
                             ' The saved copy replaces the whole array, and the tables are rebuilt
                             ' from the restored types. This happens in the Finally, so a failed
                             ' check still restores them.
                             engineData.tempSensorResistance = saved
                             Forms.frmSensor.updateTemperatureArrays()
                         End Try
                     End Sub)
    End Sub

    <Fact>
    Public Sub SmoothingABlockKeepsTheSmoothedFirstAndLastRows()
        Dim f = MainForm()
        UiThread.Run(Sub()
                         Dim tcType = engineData.tcType
                         Dim saved = CType(engineData.tcDesiredArray.array.Clone(), Short(,))
                         Try
                             engineData.tcType = CByte(TC_TYPE_SLIP)
                             ' Columns 0 to 2, rows 0 to 2: the ends of the first row are 10 % and
                             ' 30 %, of the last row 10 % and 50 %; the cells between are off the line.
                             For col = 0 To 2
                                 For row = 0 To 2
                                     engineData.tcDesiredArray.array(col, row) = 999
                                 Next
                             Next
                             engineData.tcDesiredArray.array(0, 0) = 100
                             engineData.tcDesiredArray.array(2, 0) = 300
                             engineData.tcDesiredArray.array(0, 2) = 100
                             engineData.tcDesiredArray.array(2, 2) = 500
                             f.menuTractionControl.PerformClick()
                             Dim grid = AllIn(Forms.frmTractionControl).OfType(Of MyOtherDataGridView)().First(Function(g) g.ColumnCount > 1 AndAlso g.RowCount > 1)
                             grid.Focus()
                             ' OnGotFocus is protected, so reflection raises the grid's focus
                             ' handling directly, in addition to the Focus call above, before the
                             ' block is selected.
                             GetType(Control).GetMethod("OnGotFocus", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(grid, {EventArgs.Empty})
                             grid.ClearSelection()
                             ' Selecting only the corners (0, 0) and (2, 2) gives Smooth the block
                             ' of columns and rows 0 to 2.
                             grid(0, 0).Selected = True
                             grid(2, 2).Selected = True
                             Forms.frmTractionControl.Smooth()
                             ' Row 0 runs 100, ?, 300, so (1, 0) is 200. Row 2 runs 100, ?, 500,
                             ' so (1, 2) is 300. Column 1 then runs 200, ?, 300, giving 250, and
                             ' column 2 runs 300, ?, 500, giving 400. The end rows are filled
                             ' first and each column between them after.
                             Assert.Equal({200S, 250S, 300S}, {engineData.tcDesiredArray.array(1, 0), engineData.tcDesiredArray.array(1, 1), engineData.tcDesiredArray.array(1, 2)})
                             Assert.Equal({300S, 400S, 500S}, {engineData.tcDesiredArray.array(2, 0), engineData.tcDesiredArray.array(2, 1), engineData.tcDesiredArray.array(2, 2)})
                         Finally
                             engineData.tcType = tcType
                             ' The whole array object is replaced by the saved clone.
                             engineData.tcDesiredArray.array = saved
                             Forms.frmTractionControl.Close()
                         End Try
                     End Sub)
    End Sub
End Class
