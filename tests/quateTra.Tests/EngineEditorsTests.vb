''' <summary>
''' The accel/decel, idle air control and model setup editors, opened as their menus open them and
''' edited through their own controls; offline, and online against the stand-in.
''' </summary>
Public Class EngineEditorsTests

    <Fact>
    Public Sub AccelTableEditIsKeptInTheCalibration()
        Dim f = MainForm()
        UiThread.Run(Sub()
                         f.OpenAccel()
                         Dim form = Global.quateTra.My.MyProject.Forms.frmAccel
                         ' Grid 0 row 1 is the accel base comp, in percent.
                         EditCell(Find(Of simpleGrid)(form, 0), 2, 1, "125")
                         Assert.Equal(CShort(1250), frmGlobal.engineData.accelBaseArray(2))
                     End Sub)
    End Sub

    <Fact>
    Public Sub IacEditIsKeptInTheCalibration()
        Dim f = MainForm()
        UiThread.Run(Sub()
                         ' Box 9 is the max rpm.
                         LeaveBox(Find(Of MyTextBox)(OpenIac(f), 9), "2500")
                         Assert.Equal(CShort(2500), frmGlobal.engineData.iacMaxRpm)
                     End Sub)
    End Sub

    <Fact>
    Public Sub IacPositionIsHalfPercentForPwmAndStepsForStepper()
        Dim f = MainForm()
        UiThread.Run(Sub()
                         Dim form = OpenIac(f)
                         Dim oldType = frmGlobal.engineData.iacType
                         ' Combo 0 is the valve type, box 0 the manual position.
                         Find(Of MyComboBox)(form, 0).SelectedIndex = frmGlobal.IAC_TYPE_PWM_0
                         LeaveBox(Find(Of MyTextBox)(form, 0), "40")
                         Assert.Equal(CShort(80), frmGlobal.engineData.iacDesiredPositionManual)
                         Find(Of MyComboBox)(form, 0).SelectedIndex = frmGlobal.IAC_TYPE_STEPPER
                         LeaveBox(Find(Of MyTextBox)(form, 0), "40")
                         Assert.Equal(CShort(40), frmGlobal.engineData.iacDesiredPositionManual)
                         ' The old valve type is put back through the combo, as a user would set
                         ' it.
                         Find(Of MyComboBox)(form, 0).SelectedIndex = oldType
                     End Sub)
    End Sub

    <Fact>
    Public Sub YfzStarterSetsTheBitAndTheModelInputs()
        Dim f = MainForm()
        UiThread.Run(Sub()
                         Dim oldModel = frmGlobal.engineData.modelConfig
                         Dim oldInput = frmGlobal.engineData.digitalInputType(1)
                         Dim oldOutput = frmGlobal.engineData.digitalOutputType(0)
                         frmGlobal.engineData.modelConfig = frmGlobal.MODEL_CONFIG_YFZ450
                         ' Model set to YFZ450 with no setup bits, so checking Starter leaves only
                         ' the starter bit.
                         frmGlobal.engineData.modelSpecificSetup = 0
                         f.OpenYfz()
                         Dim starter = FindText(Global.quateTra.My.MyProject.Forms.frmYfz, "Starter")
                         ' Checking Starter sets the setup bit and also makes digital input 1 and
                         ' digital output 0 starter types; unchecking it clears the setup to 0.
                         starter.Checked = True
                         Assert.Equal(frmGlobal.MODEL_SPECIFIC_SETUP_STARTER, CInt(frmGlobal.engineData.modelSpecificSetup))
                         Assert.Equal(frmGlobal.DIGITAL_INPUT_TYPE_STARTER, CInt(frmGlobal.engineData.digitalInputType(1)))
                         Assert.Equal(frmGlobal.DIGITAL_OUTPUT_TYPE_STARTER, CInt(frmGlobal.engineData.digitalOutputType(0)))
                         starter.Checked = False
                         Assert.Equal(0, CInt(frmGlobal.engineData.modelSpecificSetup))
                         ' The model and the two channel types are restored; modelSpecificSetup is
                         ' already 0 from the uncheck.
                         frmGlobal.engineData.modelConfig = oldModel
                         frmGlobal.engineData.digitalInputType(1) = oldInput
                         frmGlobal.engineData.digitalOutputType(0) = oldOutput
                     End Sub)
    End Sub

    <Fact>
    Public Sub EditsReachTheStandInAndReadBackAfterFindEcu()
        Dim f = MainForm()
        Try
            Assert.True(EcuStandIn.Connect())
            UiThread.Run(Sub()
                             f.OpenAccel()
                             ' Three edits through the windows: accel column 3 to 130 percent, IAC
                             ' max rpm to 2600, and the YFZ starter bit.
                             EditCell(Find(Of simpleGrid)(Global.quateTra.My.MyProject.Forms.frmAccel, 0), 3, 1, "130")
                             LeaveBox(Find(Of MyTextBox)(OpenIac(f), 9), "2600")
                             frmGlobal.engineData.modelConfig = frmGlobal.MODEL_CONFIG_YFZ450
                             frmGlobal.engineData.modelSpecificSetup = 0
                             f.OpenYfz()
                             FindText(Global.quateTra.My.MyProject.Forms.frmYfz, "Starter").Checked = True
                         End Sub)
            Assert.True(EcuStandIn.Connect())
            UiThread.Run(Sub()
                             Assert.Equal(CShort(1300), frmGlobal.engineData.accelBaseArray(3))
                             Assert.Equal(CShort(2600), frmGlobal.engineData.iacMaxRpm)
                             Assert.Equal(frmGlobal.MODEL_CONFIG_YFZ450, CInt(frmGlobal.engineData.modelConfig))
                             Assert.Equal(frmGlobal.MODEL_SPECIFIC_SETUP_STARTER, CInt(frmGlobal.engineData.modelSpecificSetup))
                         End Sub)
        Finally
            EcuStandIn.Disconnect()
        End Try
    End Sub

    ''' <summary>Opens Idle Air Control as its menu does.</summary>
    Private Function OpenIac(f As frmMain) As Form
        f.OpenIac()
        ' Returns the default instance that OpenIac shows, so callers can search its controls.
        Return Global.quateTra.My.MyProject.Forms.frmIac
    End Function

    ''' <summary>Types text into a cell and ends the edit, as a user does.</summary>
    Private Sub EditCell(grid As DataGridView, col As Integer, row As Integer, text As String)
        grid.CurrentCell = grid(col, row)
        ' BeginEdit(True) selects the cell's text so the typed text replaces it; EndEdit then
        ' commits it through the grid's own handlers, as a user's edit would.
        grid.BeginEdit(True)
        grid.EditingControl.Text = text
        grid.EndEdit()
    End Sub

    ''' <summary>Types text into a box and leaves it.</summary>
    Private Function Find(Of T As Control)(parent As Control, tag As Integer) As T
        ' Depth-first search of the control tree for the first control of type T whose Tag is set
        ' and converts to this number. Returns Nothing when nothing matches.
        For Each c As Control In parent.Controls
            If TypeOf c Is T AndAlso c.Tag IsNot Nothing AndAlso CInt(c.Tag) = tag Then Return CType(c, T)
            Dim inner = Find(Of T)(c, tag)
            If inner IsNot Nothing Then Return inner
        Next
        Return Nothing
    End Function

    Private Function FindText(parent As Control, text As String) As CheckBox
        ' Depth-first search for the first check box whose text equals the given text exactly;
        ' Nothing when none matches.
        For Each c As Control In parent.Controls
            If TypeOf c Is CheckBox AndAlso c.Text = text Then Return CType(c, CheckBox)
            Dim inner = FindText(c, text)
            If inner IsNot Nothing Then Return inner
        Next
        Return Nothing
    End Function
End Class
