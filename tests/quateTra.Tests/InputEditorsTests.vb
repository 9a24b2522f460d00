''' <summary>
''' The Digital Inputs, CAN Bus and Data Expander editors, opened as their menus open them, offline.
''' </summary>
Public Class InputEditorsTests

    ''' <summary>The program's default form instances; they belong to the forms' thread, so read them there.</summary>
    Private Shared ReadOnly Property Forms As Global.quateTra.My.MyProject.MyForms
        Get
            Return Global.quateTra.My.MyProject.Forms
        End Get
    End Property

    ''' <summary>The first control of type T whose Tag is this input or channel index.</summary>
    Private Shared Function Find(Of T As Control)(parent As Control, tag As Integer) As T
        ' Searches depth first: each child is tested, then its own descendants, before the next
        ' sibling. The first match in that order wins, and Nothing comes back when no control
        ' matches.
        For Each c As Control In parent.Controls
            ' AndAlso checks the type and that Tag is set before CInt runs, so untagged controls
            ' and controls of other types are skipped without converting their Tag.
            If TypeOf c Is T AndAlso c.Tag IsNot Nothing AndAlso CInt(c.Tag) = tag Then Return CType(c, T)
            Dim inner = Find(Of T)(c, tag)
            If inner IsNot Nothing Then Return inner
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Picking the fixed advance item writes digitalInputType at once, with no separate save step.
    ''' Typing 12.5 and leaving the box stores 125, ten times the typed value.
    ''' </summary>
    <Fact>
    Public Sub DigitalInputTypeAndFixedAngleAreKept()
        Dim f = MainForm()
        UiThread.Run(Sub()
                         Dim oldType = frmGlobal.engineData.digitalInputType(2), angle = frmGlobal.engineData.digitalInputFixedAdvance(2)
                         f.MenuDigitalInputs.PerformClick()
                         Assert.True(Forms.frmDigitalInput.Visible)
                         Find(Of MyComboBox)(Forms.frmDigitalInput, 2).SelectedIndex = frmGlobal.DIGITAL_INPUT_TYPE_FIXED_ADVANCE
                         Assert.Equal(frmGlobal.DIGITAL_INPUT_TYPE_FIXED_ADVANCE, CInt(frmGlobal.engineData.digitalInputType(2)))
                         LeaveBox(Find(Of MyTextBox)(Forms.frmDigitalInput, 2), "12.5")
                         Assert.Equal(125S, frmGlobal.engineData.digitalInputFixedAdvance(2))
                         frmGlobal.engineData.digitalInputType(2) = oldType
                         frmGlobal.engineData.digitalInputFixedAdvance(2) = angle
                     End Sub)
    End Sub

    ''' <summary>
    ''' The type is set to starter before the editor opens. The combo then shows "Starter", its
    ''' parent is disabled, and opening leaves the stored type unchanged.
    ''' </summary>
    <Fact>
    Public Sub DigitalInputSetByModelSetupIsShownLockedAndNotOverwritten()
        Dim f = MainForm()
        UiThread.Run(Sub()
                         Dim oldType = frmGlobal.engineData.digitalInputType(1)
                         frmGlobal.engineData.digitalInputType(1) = CByte(frmGlobal.DIGITAL_INPUT_TYPE_STARTER)
                         f.OpenDigitalInput()
                         Dim combo = Find(Of MyComboBox)(Forms.frmDigitalInput, 1)
                         Assert.Equal("Starter", combo.Text)
                         Assert.False(combo.Parent.Enabled)
                         Assert.Equal(frmGlobal.DIGITAL_INPUT_TYPE_STARTER, CInt(frmGlobal.engineData.digitalInputType(1)))
                         frmGlobal.engineData.digitalInputType(1) = oldType
                         ' UpdateForm runs after the restore so that the open editor shows the
                         ' restored type to later tests.
                         Forms.frmDigitalInput.UpdateForm()
                     End Sub)
    End Sub

    <Fact>
    Public Sub CanBusChannelAndMappingAreKept()
        Dim f = MainForm()
        UiThread.Run(Sub()
                         Dim channel = frmGlobal.engineData.canBusChannelList(4), mapping = frmGlobal.engineData.canBusChannelMapping(7)
                         f.menuCanBus.PerformClick()
                         Assert.True(Forms.frmCanBus.Visible)
                         Find(Of MyComboBox)(Forms.frmCanBus, 4).SelectedIndex = 3
                         Assert.Equal(3, CInt(frmGlobal.engineData.canBusChannelList(4)))
                         LeaveBox(Find(Of MyTextBox)(Forms.frmCanBus, 7), "300")
                         ' Typing 300 stores 255, so an entry above that ceiling is held to it.
                         Assert.Equal(255, CInt(frmGlobal.engineData.canBusChannelMapping(7)))
                         frmGlobal.engineData.canBusChannelList(4) = channel
                         frmGlobal.engineData.canBusChannelMapping(7) = mapping
                     End Sub)
    End Sub

    <Fact>
    Public Sub DataExpanderNameAndScaleAreKeptAsSent()
        Dim f = MainForm()
        UiThread.Run(Sub()
                         Dim saved = frmGlobal.dataExpander(3)
                         f.OpenDataExpander()
                         Assert.True(Forms.frmDataExpander.Visible)
                         LeaveBox(Find(Of MyStringBox)(Forms.frmDataExpander, 3), "Oil Pressure")
                         ' "Oil Pressure" has 12 characters, but only the first 8, "Oil Pres", are
                         ' kept, both in nameString and in the bytes of nameArray.
                         Assert.Equal("Oil Pres", frmGlobal.dataExpander(3).nameString)
                         Assert.Equal("Oil Pres", frmGlobal.ByteArrayToString(frmGlobal.dataExpander(3).nameArray))
                         LeaveBox(Find(Of MyTextBox)(Forms.frmDataExpander, 3), "2.5")
                         ' The scale is held as the bytes of a Single in scaleArray and read back
                         ' with ByteArrayToSingle.
                         Assert.Equal(2.5!, frmGlobal.ByteArrayToSingle(frmGlobal.dataExpander(3).scaleArray))
                         frmGlobal.dataExpander(3) = saved
                     End Sub)
    End Sub

    ''' <summary>
    ''' Connect runs once before the edits and again after them. The second UiThread.Run then checks
    ''' that the edited type, channel and name are what the program holds after reconnecting. The
    ''' Finally disconnects even when a check fails.
    ''' </summary>
    <Fact>
    Public Sub EditsReachTheStandInAndReadBackAfterFindEcu()
        Dim f = MainForm()
        Try
            Assert.True(EcuStandIn.Connect())
            UiThread.Run(Sub()
                             f.MenuDigitalInputs.PerformClick()
                             Find(Of MyComboBox)(Forms.frmDigitalInput, 3).SelectedIndex = frmGlobal.DIGITAL_INPUT_TYPE_FIXED_ADVANCE
                             f.menuCanBus.PerformClick()
                             Find(Of MyComboBox)(Forms.frmCanBus, 2).SelectedIndex = 4
                             f.OpenDataExpander()
                             LeaveBox(Find(Of MyStringBox)(Forms.frmDataExpander, 5), "Boost")
                         End Sub)
            Assert.True(EcuStandIn.Connect())
            UiThread.Run(Sub()
                             Assert.Equal(frmGlobal.DIGITAL_INPUT_TYPE_FIXED_ADVANCE, CInt(frmGlobal.engineData.digitalInputType(3)))
                             Assert.Equal(4, CInt(frmGlobal.engineData.canBusChannelList(2)))
                             ' Trim removes any padding around the five-letter name before the
                             ' comparison.
                             Assert.Equal("Boost", Trim(frmGlobal.dataExpander(5).nameString))
                         End Sub)
        Finally
            EcuStandIn.Disconnect()
        End Try
    End Sub

    <Fact>
    Public Sub ItemPickedFromTheListAfterAWheelTurnAtTheFirstItemIsKept()
        Dim f = MainForm()
        UiThread.Run(Sub()
                         Dim oldType = frmGlobal.engineData.digitalInputType(2)
                         f.MenuDigitalInputs.PerformClick()
                         Dim combo = Find(Of MyComboBox)(Forms.frmDigitalInput, 2)
                         combo.SelectedIndex = 0
                         ' These handlers are protected members of ComboBox, so reflection calls
                         ' them to play a wheel turn and a list being opened and closed without
                         ' real input.
                         Dim onCombo = Function(name As String) GetType(ComboBox).GetMethod(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                         ' A delta of 120 is one wheel notch, given while the first item is
                         ' selected.
                         onCombo("OnMouseWheel").Invoke(combo, {New MouseEventArgs(MouseButtons.None, 0, 5, 5, 120)})
                         onCombo("OnDropDown").Invoke(combo, {EventArgs.Empty})
                         combo.SelectedIndex = frmGlobal.DIGITAL_INPUT_TYPE_FIXED_ADVANCE
                         onCombo("OnDropDownClosed").Invoke(combo, {EventArgs.Empty})
                         ' Both the combo and digitalInputType must keep the item picked while the
                         ' list was open.
                         Assert.Equal(frmGlobal.DIGITAL_INPUT_TYPE_FIXED_ADVANCE, combo.SelectedIndex)
                         Assert.Equal(frmGlobal.DIGITAL_INPUT_TYPE_FIXED_ADVANCE, CInt(frmGlobal.engineData.digitalInputType(2)))
                         frmGlobal.engineData.digitalInputType(2) = oldType
                         Forms.frmDigitalInput.UpdateForm()
                     End Sub)
    End Sub
End Class
