Imports System.Threading

' All tests share the one UI thread and the program's global state, so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs the program's forms as the program does: on one thread with a message loop, so the
''' default form instances (frmMain, frmMsg, ...) are the same for every test. Modal questions that
''' the program asks are answered by Answer, which a test sets before the call that asks.
''' </summary>
Public Module UiThread
    Private thread As Thread
    Private host As Control
    Private ReadOnly ready As New ManualResetEvent(False)
    Private started As Boolean

    ''' <summary>Button text to press on the next frmMsg question ("No", "Yes", "Direct", ...).</summary>
    Public Answer As String = "No"

    Private Sub Loop_()
        host = New Control()
        host.CreateControl()
        Dim h = host.Handle
        Dim t As New System.Windows.Forms.Timer With {.Interval = 50}
        AddHandler t.Tick, AddressOf AnswerDialogs
        t.Start()
        ready.Set()
        Application.Run(Global.quateTra.My.MyProject.Forms.frmMain)
    End Sub

    ''' <summary>The texts of the frmMsg messages shown so far.</summary>
    Public ReadOnly Messages As New List(Of String)

    ''' <summary>Presses the answer on an open frmMsg (OK where the answer is not offered) and OK on
    ''' other modal forms such as the start-up disclaimer.</summary>
    Private Sub AnswerDialogs(sender As Object, e As EventArgs)
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If Not f.Visible OrElse Not f.Modal Then Continue For
            Dim buttons = AllControls(f).OfType(Of Button)().Where(Function(b) b.Visible).ToList()
            Dim pick = buttons.FirstOrDefault(Function(b) TypeOf f Is frmMsg AndAlso b.Text.Replace("&", "") = Answer)
            If pick Is Nothing Then pick = buttons.FirstOrDefault(Function(b) b.Text.Replace("&", "") = "OK")
            If pick IsNot Nothing Then
                If TypeOf f Is frmMsg Then Messages.Add(CType(f, frmMsg).myMessageString)
                pick.PerformClick()
            End If
        Next
    End Sub

    Private Iterator Function AllControls(c As Control) As IEnumerable(Of Control)
        For Each child As Control In c.Controls
            Yield child
            For Each grandChild In AllControls(child)
                Yield grandChild
            Next
        Next
    End Function

    ''' <summary>Runs work on the forms' thread and waits for it; its exception is rethrown here.</summary>
    Public Sub Run(work As Action)
        SyncLock ready
            If thread Is Nothing Then
                Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(Path.GetTempPath(), "quateTra-tests-" & Process.GetCurrentProcess().Id))
                thread = New Thread(AddressOf Loop_) With {.IsBackground = True}
                thread.SetApartmentState(ApartmentState.STA)
                thread.Start()
                ready.WaitOne()
            End If
        End SyncLock
        Dim failure As Exception = Nothing
        host.Invoke(Sub()
                        Try
                            work()
                        Catch ex As Exception
                            failure = ex
                        End Try
                    End Sub)
        If failure IsNot Nothing Then Throw New Exception(failure.Message, failure)
    End Sub

    ''' <summary>Lets the message loop run for a while (timers, repaints, dialogs).</summary>
    Public Sub Pump(milliseconds As Integer)
        Dim stopAt = DateTime.Now.AddMilliseconds(milliseconds)
        While DateTime.Now < stopAt
            Application.DoEvents()
            Thread.Sleep(10)
        End While
    End Sub

    ''' <summary>The program's main form, run as the program runs it (Application.Run on the forms'
    ''' thread); the first call waits until its Load has set up the windows and it has been shown.</summary>
    Public Function MainForm() As frmMain
        Dim f As frmMain = Nothing
        If Not started Then
            While Not started
                Run(Sub() started = Global.quateTra.My.MyProject.Forms.frmMain.MdiChildren.Length > 0)
                Thread.Sleep(50)
            End While
            Run(Sub() Pump(200))
        End If
        Run(Sub()
                f = Global.quateTra.My.MyProject.Forms.frmMain
                ' Each test begins offline, whatever a test before it connected to.
                If frmGlobal.ecuOnline Then
                    frmGlobal.ecuOnline = False
                    f.UpdateStatusBar()
                End If
            End Sub)
        Return f
    End Function

    ''' <summary>The control and all the controls inside it, at any depth.</summary>
    Public Function AllIn(c As Control) As IEnumerable(Of Control)
        Return c.Controls.Cast(Of Control)().SelectMany(Function(x) {x}.Concat(AllIn(x)))
    End Function

    ''' <summary>Types the text into the cell and leaves it, as the user does; with alsoSelected, that
    ''' cell is selected too, as a shift-click selects it, before the edit begins.</summary>
    Public Sub EditCell(grid As DataGridView, col As Integer, row As Integer, text As String, Optional alsoSelected As DataGridViewCell = Nothing)
        grid.Focus()
        grid.CurrentCell = grid(col, row)
        If alsoSelected IsNot Nothing Then alsoSelected.Selected = True
        Assert.True(grid.BeginEdit(True))
        grid.EditingControl.Text = text
        grid.EndEdit()
    End Sub

    ''' <summary>Types the text into the box and leaves it, as the user does.</summary>
    Public Sub LeaveBox(box As TextBox, text As String)
        box.Text = text
        GetType(Control).GetMethod("OnLostFocus", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(box, {EventArgs.Empty})
    End Sub

    ''' <summary>Clicks, from the message loop, what opens a modal form, as a menu or button opens it,
    ''' and waits (up to 5 s) until the form is shown, so that the test works on it while it waits.</summary>
    Public Sub OpenModal(click As Action, shown As Func(Of Boolean))
        Run(Sub() host.BeginInvoke(click))
        Dim visible = False
        For i = 1 To 50
            Run(Sub() visible = shown())
            If visible Then Exit For
            Thread.Sleep(100)
        Next
    End Sub

    ''' <summary>Types fileName into the program's next file dialog and presses its Open or Save.</summary>
    Public Sub AnswerFileDialog(fileName As String)
        Dim t As New System.Windows.Forms.Timer With {.Interval = 50}
        AddHandler t.Tick, Sub()
                               For Each f In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Visible AndAlso x.Modal).ToList()
                                   Dim box = AllIn(f).OfType(Of ComboBox)().FirstOrDefault(Function(x) x.DropDownStyle = ComboBoxStyle.DropDown)
                                   Dim b = AllIn(f).OfType(Of Button)().FirstOrDefault(Function(x) {"Open", "Save"}.Contains(x.Text.Replace("&", "")))
                                   If box IsNot Nothing AndAlso b IsNot Nothing Then
                                       t.Dispose()
                                       box.Text = fileName
                                       b.PerformClick()
                                   End If
                               Next
                           End Sub
        t.Start()
    End Sub
End Module
