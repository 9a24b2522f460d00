''' <summary>
''' Checks the CSV export and import menus on the fuel, ignition and desired lambda tables, and
''' checks that import refuses files with altered axes or a bad value. It also tests the password
''' dialog, both directly and through Find ECU, and the tracer's reading of lambda logs. Every test
''' works on the program's live tables in arrayData and flags in frmGlobal, so it keeps the values
''' it changes and writes them back at the end. Dialogs are answered in advance: AnswerFileDialog is
''' called before each menu click that asks for a file, and TypePassword before each call that shows
''' frmGetPassword.
''' </summary>
Public Class CsvAndPasswordTests
    ''' <summary>Types into the next frmGetPassword dialogs as a user does: the text in the box, then
    ''' the focus on to OK; the next one is readied when the dialog before it is disposed.</summary>
    Private Shared Sub TypePassword(ParamArray typed() As String)
        ' Read through My.Forms, so the handlers attach to the instance that the next show uses;
        ' once that one is disposed the property gives out a new instance, which is why the
        ' remaining answers are chained on Disposed instead of being added here at once.
        Dim dlg = Global.quateTra.My.MyProject.Forms.frmGetPassword
        AddHandler dlg.Shown, Sub()
                                  Dim box = AllIn(dlg).OfType(Of TextBox)().First()
                                  box.Text = typed(0)
                                  ' Focusing the box and then the button takes the focus out of
                                  ' the box as a Tab would, so whatever the dialog does when the
                                  ' box is left happens before OK.
                                  box.Focus()
                                  AllIn(dlg).OfType(Of Button)().First().Focus()
                              End Sub
        ' With ("tune42", "tune42") the first dialog gets tune42 and, once it is disposed, the
        ' second gets tune42 too.
        If typed.Length > 1 Then AddHandler dlg.Disposed, Sub() TypePassword(typed.Skip(1).ToArray())
    End Sub

    Private Shared Function Table(index As Integer) As UShort(,)
        ' Index 1, 2 or 3 picks fuel, ignition or desired lambda; the raw arrays themselves come
        ' back, so writes through the result change the program's tables.
        Return {arrayData.fuel.raw, arrayData.ignition.raw, arrayData.desiredLambda.raw}(index - 1)
    End Function

    <Theory>
    <InlineData(1)>
    <InlineData(2)>
    <InlineData(3)>
    Public Sub ExportedTableImportsBackTheSame(index As Integer)
        Dim f = MainForm()
        UiThread.Run(Sub()
                         Dim file = Path.Combine(Path.GetTempPath(), "csv-" & Guid.NewGuid().ToString("N") & ".csv")
                         Dim values = {100US, 30US, 85US}(index - 1)
                         Dim t = Table(index)
                         Dim saved = CType(t.Clone(), UShort(,))
                         For c = 0 To arrayData.rpmPoints
                             For r = 0 To arrayData.loadPoints
                                 ' Mod binds before +, so a cell holds its table's base plus (c +
                                 ' r) Mod 20: for fuel, c = 3 and r = 5 give 108, and c = 15 and r
                                 ' = 10 give 105. Neighbouring cells differ, so a shifted or
                                 ' transposed import would not match.
                                 t(c, r) = CUShort(values + (c + r) Mod 20)
                             Next
                         Next
                         Dim before = CType(t.Clone(), UShort(,))
                         AnswerFileDialog(file)
                         Call {f.ExportFuelMenu, f.ExportIgnitionMenu, f.ExportDesiredLambdaMenu}(index - 1).PerformClick()
                         ' Zeroing the table first means only the import can bring the values of
                         ' before back.
                         Array.Clear(t, 0, t.Length)
                         AnswerFileDialog(file)
                         Call {f.ImportFuelMenu, f.ImportIgnitionMenu, f.ImportDesiredLambdaMenu}(index - 1).PerformClick()
                         IO.File.Delete(file)
                         Assert.Equal(before, Table(index))
                         ' Copied into the same array rather than assigned, so the program keeps
                         ' its own table object.
                         Array.Copy(saved, Table(index), saved.Length)
                     End Sub)
    End Sub

    <Theory>
    <InlineData("rpm")>
    <InlineData("load")>
    <InlineData("value")>
    Public Sub FileWithOtherAxesOrBadValueIsRefused(fault As String)
        Dim f = MainForm()
        UiThread.Run(Sub()
                         Dim file = Path.Combine(Path.GetTempPath(), "csv-" & Guid.NewGuid().ToString("N") & ".csv")
                         AnswerFileDialog(file)
                         f.ExportFuelMenu.PerformClick()
                         Dim lines = IO.File.ReadAllLines(file)
                         Select Case fault
                             Case "rpm" : lines(0) = lines(0).Replace("," & arrayData.rpmLabels(3) & ",", ",9999,")
                             Case "load" : lines(5) = "-1" & lines(5).Substring(lines(5).IndexOf(","c))
                             Case "value" : lines(5) = lines(5).Substring(0, lines(5).LastIndexOf(","c)) & ",abc"
                         End Select
                         IO.File.WriteAllLines(file, lines)
                         Dim saved = arrayData.fuel.raw(0, 0)
                         ' The cell is moved off the exported value, with 255 wrapping to 0. A
                         ' refused import leaves the changed value in place, while an accepted one
                         ' would write the file's old value back and fail the comparison.
                         arrayData.fuel.raw(0, 0) = CUShort((saved + 1) Mod 256)
                         Dim before = CType(arrayData.fuel.raw.Clone(), UShort(,))
                         AnswerFileDialog(file)
                         f.ImportFuelMenu.PerformClick()
                         IO.File.Delete(file)
                         Assert.Equal(before, arrayData.fuel.raw)
                         arrayData.fuel.raw(0, 0) = saved
                     End Sub)
    End Sub

    <Fact>
    Public Sub AskForPasswordTakesOnlyTheRightPassword()
        Dim f = MainForm()
        UiThread.Run(Sub()
                         Dim saved = arrayData.passwordArray
                         ' The stored password is Unicode text padded with two spaces to eight
                         ' characters, yet typed "secret" passes and "secrex" fails.
                         arrayData.passwordArray = Text.Encoding.Unicode.GetBytes("secret  ")
                         TypePassword("secret")
                         Assert.True(f.AskForPassword())
                         TypePassword("secrex")
                         Assert.False(f.AskForPassword())
                         arrayData.passwordArray = saved
                     End Sub)
    End Sub

    <Fact>
    Public Sub PasswordSetThroughTheMenuIsAskedAtTheNextFindEcu()
        Dim f = MainForm()
        UiThread.Run(Sub()
                         Assert.True(EcuStandIn.Connect())
                         TypePassword("tune42", "tune42")
                         f.MenuPassword.PerformClick()
                         Try
                             TypePassword("tune43")
                             Assert.True(EcuStandIn.Connect())
                             Assert.False(frmGlobal.passwordValidFlag)
                             TypePassword("tune42")
                             Assert.True(EcuStandIn.Connect())
                             Assert.True(frmGlobal.passwordValidFlag)
                         Finally
                             ' Setting an empty password through the same menu undoes the one set
                             ' above, even when an assert fails.
                             TypePassword("", "")
                             f.MenuPassword.PerformClick()
                         End Try
                     End Sub)
    End Sub

    ''' <summary>Reads a log through the tracer's "Read lambda/AFR" button on a TPS load, with every
    ''' row at an rpm and load between breakpoints 2 and 3, and gives the mean lambda of that cell.
    ''' row(rpm, tps) makes one log row.</summary>
    Private Shared Function MeanLambdaFromLog(header As String, rows As Func(Of String, String, String())) As Single
        Dim mean As Single
        MainForm()
        UiThread.Run(Sub()
                         Dim rpm = ((CInt(arrayData.rpmArray(2)) + arrayData.rpmArray(3)) \ 2).ToString()
                         ' With rpm breakpoints 2000 and 2500 the rows carry 2250; the load
                         ' midpoint is written divided by ten, so 200 and 300 give 25.
                         Dim tps = ((CInt(arrayData.loadArray(2)) + arrayData.loadArray(3)) / 20).ToString()
                         Dim file = Path.Combine(Path.GetTempPath(), "log-" & Guid.NewGuid().ToString("N") & ".csv")
                         IO.File.WriteAllText(file, header & vbCrLf & String.Join(vbCrLf, rows(rpm, tps)) & vbCrLf)
                         Dim loadType = frmGlobal.engineData.loadType
                         Dim row = UBound(arrayData.loadArray) - 2
                         frmGlobal.engineData.loadType = frmGlobal.LOAD_TYPE_TPS
                         ' Cleared first so the value read at the end can only come from the log.
                         frmGlobal.lambdaArray(2, row) = 0
                         Dim tracer = Global.quateTra.My.MyProject.Forms.frmMain.frmFuelGrid.myFrmTracer
                         Dim flags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
                         Dim read = GetType(frmGradient).GetField("readFileButton", flags).GetValue(tracer)
                         AnswerFileDialog(file)
                         ' readFileButton is private to frmGradient and OnClick is protected, so
                         ' both are reached by reflection; OnClick raises Click as a user's click
                         ' would.
                         GetType(Button).GetMethod("OnClick", flags).Invoke(read, {EventArgs.Empty})
                         frmGlobal.engineData.loadType = loadType
                         IO.File.Delete(file)
                         mean = frmGlobal.lambdaArray(2, row)
                     End Sub)
        Return mean
    End Function

    <Fact>
    Public Sub LogRowWithOtherFieldCountIsSkippedAndTheRowsAfterItAreKept()
        Dim mean = MeanLambdaFromLog("Time (sec),RPM,TPS (%),Measured Lambda #1,Target Lambda,Lambda/AFR STF #1 (%),",
                                     Function(rpm, tps) {"0.1," & rpm & "," & tps & ",0.9,1.0,100,",
                                                         "0.2," & rpm & "," & tps & ",",
                                                         "0.3," & rpm & "," & tps & ",1.1,1.0,100,"})
        ' Had the short row ended the reading, the mean would be 0.9; with it skipped, the rows at
        ' 0.9 and 1.1 give 1.0.
        Assert.Equal(1.0F, mean, 3)
    End Sub

    <Fact>
    Public Sub LogWithRpmInTheFirstColumnIsRead()
        Dim mean = MeanLambdaFromLog("RPM,TPS (%),Measured Lambda #1,Target Lambda,Lambda/AFR STF #1 (%),",
                                     Function(rpm, tps) {rpm & "," & tps & ",0.9,1.0,100,"})
        Assert.Equal(0.9F, mean, 3)
    End Sub
End Class
