''' <summary>
''' Shows one frame per digital input, seven in all, where the user picks each input's type and, for
''' the fixed ignition angle type, edits that angle. The constructor builds the controls once.
''' SetupWindow restores placement and calls UpdateForm, which rebuilds every list from engineData
''' and fills the angle boxes with updateFormFlag set, so selections made in code trigger no writes.
''' A new type or angle from the user updates engineData and calls WriteDigitalArrays. A type change
''' also reruns UpdateForm to show or hide the angle. setupFeatures, at the end of UpdateForm,
''' disables the inputs the current feature set lacks.
''' </summary>
Public Class frmDigitalInput
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Index into saveWindow for this form's stored placement and open flag.
    ''' </summary>
    Dim windowNumber As Integer
    ''' <summary>
    ''' True only while UpdateForm fills the controls. Both handlers return at once while it is set.
    ''' </summary>
    Dim updateFormFlag As Boolean
    ''' <summary>
    ''' Indexes 0 to 6, one per input. Each combo's and angle box's Tag holds this index.
    ''' </summary>
    Dim Frame(6) As MyFrameBox
    Dim Combo(6) As MyComboBox
    Dim angleText(6) As MyTextBox
    Dim angleLabel(6) As Label

    Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        ' The font is set before the frames are built, so they keep the sizes given below.
        Me.Font = New System.Drawing.Font("Arial", fontSize8, System.Drawing.FontStyle.Regular)

        ' Built here once, so every later SetupWindow and UpdateForm reuses the same controls.
        SetupFrame()

        windowNumber = DIGITAL_INPUT_WINDOW
        Me.Text = "Digital Inputs"

    End Sub

    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated

        windowWithFocus = DIGITAL_INPUT_WINDOW

    End Sub

    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate

        windowWithFocus = 0

    End Sub

    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing

        If e.CloseReason = CloseReason.UserClosing Then
            saveWindow(windowNumber).open = False
        End If

        saveWindow(windowNumber).windowState = Me.WindowState

        ' The close is cancelled and the form only hidden, so the next SetupWindow reuses it.
        If overrideDisposeFlag = True Then
            e.Cancel = True
            Me.Visible = False
        End If

    End Sub

    Public Sub SetupWindow()

        saveWindow(windowNumber).open = True

        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
            ' The client size is set only in the Normal state, before the saved state is
            ' reapplied.
            Me.ClientSize = New System.Drawing.Point(850, 230)
        End If

        Me.WindowState = saveWindow(windowNumber).windowState

        Me.Visible = True

        ' Rereads engineData on each open, so values changed elsewhere appear.
        UpdateForm()

    End Sub

    Public Sub SaveFormPosition()

        ' Only Normal bounds are saved, so a minimized or maximized size never replaces the
        ' restored one.
        If Me.WindowState = FormWindowState.Normal Then
            saveWindow(windowNumber).top = Me.Top
            saveWindow(windowNumber).left = Me.Left
            saveWindow(windowNumber).width = Me.Width
            saveWindow(windowNumber).height = Me.Height
        End If

    End Sub

    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ResizeEnd

        SaveFormPosition()
        Me.Refresh()

    End Sub

    Private Sub SetupFrame()

        Dim ii As Integer
        Dim frameWidth As Single
        Dim frameHeight As Single
        Dim labelX As Single
        Dim labelY As Single

        labelX = 10
        labelY = 10
        frameWidth = 200
        frameHeight = 100

        ' Inputs 1 to 4 on the first row, 5 to 7 on the second.
        For ii = 0 To UBound(Frame)

            Frame(ii) = New quateTra.MyFrameBox
            ' For example, ii = 5 gives x = 10 + 210 × 1 = 220 and y = 10 + 110 × 1 = 120, the
            ' second frame of the second row.
            Frame(ii).Location = New System.Drawing.Point(labelX + (frameWidth + 10) * (ii Mod 4), labelY + (frameHeight + 10) * (ii \ 4))
            Frame(ii).Size = New System.Drawing.Point(frameWidth, frameHeight)
            Frame(ii).Text = "Digital Input #" & (ii + 1).ToString & " "
            Me.Controls.Add(Frame(ii))

            Combo(ii) = New MyComboBox
            ' Placed inside the frame at (10, 20), 180 wide, so it clears the frame's border on
            ' both sides.
            Combo(ii).Location = New System.Drawing.Point(labelX, 2 * labelY)
            Combo(ii).Width = frameWidth - 2 * labelX
            Combo(ii).Font = New System.Drawing.Font("Arial", fontSize8, System.Drawing.FontStyle.Regular)
            Combo(ii).Tag = ii
            Combo(ii).MyFormatFlag = TextFormatFlags.HorizontalCenter
            Frame(ii).Controls.Add(Combo(ii))
            AddHandler Combo(ii).SelectedIndexChanged, AddressOf SelectedIndexChanged

            ' The angle is only used by the fixed ignition angle type.
            angleLabel(ii) = New Label
            angleLabel(ii).AutoSize = True
            angleLabel(ii).Text = "Ignition Angle (deg)"
            angleLabel(ii).Location = New System.Drawing.Point(2 * labelX, 6 * labelY)
            Frame(ii).Controls.Add(angleLabel(ii))

            angleText(ii) = New MyTextBox
            ' Sits at x 130 beside its label, 50 wide, raised 3 pixels to line up with the label
            ' text.
            angleText(ii).Location = New System.Drawing.Point(13 * labelX, 6 * labelY - 3)
            angleText(ii).Width = 5 * labelX
            angleText(ii).TextAlign = HorizontalAlignment.Center
            angleText(ii).myFormat = "F1"
            angleText(ii).Tag = ii
            Frame(ii).Controls.Add(angleText(ii))
            AddHandler angleText(ii).LostFocus, AddressOf angleTextLostFocus

        Next

    End Sub

    Public Sub UpdateForm()

        Dim index As Integer
        Dim ii As Integer
        Dim tempByte As Byte
        Dim typeArray() As String

        ' The flag picks which list of type names is offered.
        If ignitionOnlyFlag = True Then
            typeArray = digitalInputTypeArray_IGN
        Else
            typeArray = digitalInputTypeArray
        End If

        ' Selecting items in code must not write anything back.
        updateFormFlag = True

        ' The bound comes from engineData, so digitalInputType must have no more entries than the
        ' seven frames.
        For index = 0 To UBound(engineData.digitalInputType)

            tempByte = engineData.digitalInputType(index)
            ' Cleared on every pass, so repeated calls do not append duplicate items.
            Combo(index).Items.Clear()

            ' Types above 200 are set by the model setup and are not in the list, so the frame is
            ' disabled and shows one item that names the type. The stored type is left unchanged.
            If tempByte > 200 Then
                Frame(index).Enabled = False
                If tempByte = DIGITAL_INPUT_TYPE_SPEED Then
                    Combo(index).Items.Add("Speed")
                ElseIf tempByte = DIGITAL_INPUT_TYPE_STARTER Then
                    Combo(index).Items.Add("Starter")
                ElseIf tempByte = DIGITAL_INPUT_TYPE_CLUTCH Then
                    Combo(index).Items.Add("Clutch")
                ElseIf tempByte = DIGITAL_INPUT_TYPE_NOT_USABLE Then
                    Combo(index).Items.Add("Not Available")
                Else
                    Combo(index).Items.Add("Unknown " & tempByte)
                End If
                Combo(index).SelectedIndex = 0
            Else
                Frame(index).Enabled = True
                ' The item position is the type code.
                For ii = 0 To UBound(typeArray)
                    Combo(index).Items.Add(typeArray(ii))
                Next
                ' For example, type 3 selects the fourth name. A code of 200 or less must
                ' therefore be below the list's length.
                Combo(index).SelectedIndex = tempByte
            End If

            ' The angle is loaded for every input, but shown only for the fixed advance type.
            angleLabel(index).Visible = (tempByte = DIGITAL_INPUT_TYPE_FIXED_ADVANCE)
            angleText(index).Visible = (tempByte = DIGITAL_INPUT_TYPE_FIXED_ADVANCE)
            ' The limits are reconverted on each call, so they follow the current ignitionAngleMin
            ' and ignitionAngleMax.
            angleText(index).myMinValue = EcuUnitsToAngle(engineData.ignitionAngleMin)
            angleText(index).myMaxValue = EcuUnitsToAngle(engineData.ignitionAngleMax)
            angleText(index).myValue = EcuUnitsToAngle(engineData.digitalInputFixedAdvance(index))
            angleText(index).Text = angleText(index).myValue.ToString("F1")

            Frame(index).Text = "Digital Input #" & (index + 1).ToString & " (" & Trim(engineData.digitalInputName(index).nameString) & ") "

        Next

        updateFormFlag = False

        ' Runs after the per-type Enabled settings above, so a feature that is missing overrides
        ' an enabled frame.
        setupFeatures()

    End Sub

    Private Sub SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        If updateFormFlag = True Then
            Exit Sub
        End If

        Dim tempCombo As MyComboBox
        Dim index As Integer

        tempCombo = sender
        index = tempCombo.Tag

        ' Only a different selection is written. With the flag above, the SelectedIndex
        ' assignments made in UpdateForm never reach WriteDigitalArrays.
        If engineData.digitalInputType(index) <> tempCombo.SelectedIndex Then
            engineData.digitalInputType(index) = tempCombo.SelectedIndex
            WriteDigitalArrays()
            ' Shows or hides the angle for the new type.
            UpdateForm()
        End If

    End Sub

    Private Sub angleTextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)

        If updateFormFlag = True Then
            Exit Sub
        End If

        Dim index As Integer
        Dim value As Short

        index = CType(sender, MyTextBox).Tag
        ' The comparison is in ECU units, so an edit that converts to the stored value writes
        ' nothing.
        value = AngleToEcuUnits(angleText(index).SingleValue)

        If value <> engineData.digitalInputFixedAdvance(index) Then
            engineData.digitalInputFixedAdvance(index) = value
            WriteDigitalArrays()
        End If

    End Sub

    ''' <summary>
    ''' Disables the frames of inputs that the current feature set (myFeaturesIndex) does not have.
    ''' </summary>
    Private Sub setupFeatures()

        Dim ii As Integer

        ' This only ever disables frames. UpdateForm re-enables them first on each call, so a
        ' frame re-enables when its feature comes back.
        For ii = 0 To UBound(myFeatures(myFeaturesIndex).digitalIn)
            If myFeatures(myFeaturesIndex).digitalIn(ii) = False Then
                Frame(ii).Enabled = False
            End If
        Next

    End Sub

End Class
