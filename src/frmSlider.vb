' Shows two live trim sliders, one for fuel and one for ignition, whose positions are sent with
' frmEthernet.WriteSliderComp and never saved. Fuel is held in tenths of a percent (1000 is
' 100.0%) and ignition in tenths of a degree, both mirrored in the globals sliderFuelComp and
' sliderIgnitionComp. Controls are built once, on the first SetupWindow call, and setupFlag
' records whether that has happened, so resizing, closing and sending skip work that needs them.
' The Apply To buttons bake the current trim into the fuel or ignition table, send the changed
' cells and return the slider to neutral. Window position and state persist through the shared
' saveWindow entry 75.
Option Explicit On
Public Class frmSlider

    Dim windowNumber As Integer
    ''' <summary>
    ''' True until SetupFrame has built the controls; while True, slider changes update the labels
    ''' and globals but are not sent.
    ''' </summary>
    Dim setupFlag As Boolean = True

    Dim myTrackBar(1) As TrackBar
    Dim myTrackBarLabel(1) As Label
    Dim myLabel As Label
    Dim myButton As Button
    Dim scaleButton(3) As Button
    Dim scaleFrame As MyFrameBox

    Public Sub New()
        MyBase.New()
        InitializeComponent()

        windowNumber = 75
        Me.Text = "Tuning Slider"

        ' Neutral defaults: 1000 is 100.0% fuel, and 0 is no ignition change.
        sliderFuelComp = 1000
        sliderIgnitionComp = 0
    End Sub


    Private Sub frmActivated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' Marks window 75 as focused in the shared windowWithFocus; Deactivate clears it to 0.
        windowWithFocus = 75
    End Sub

    Private Sub frmDeactivate(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        windowWithFocus = 0
    End Sub

    ''' <summary>
    ''' Setting the trackbars raises ValueChanged and sends through updateForm when a value changes;
    ''' the globals are then set and sent once more, so a reset always sends neutral values even if
    ''' the sliders were already there.
    ''' </summary>
    Public Sub resetData()
        myTrackBar(1).Value = 0
        myTrackBar(0).Value = 1000

        sliderFuelComp = 1000
        sliderIgnitionComp = 0
        frmEthernet.WriteSliderComp()
    End Sub

    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        'reset data to default (once SetupFrame has built the sliders)
        If setupFlag = False Then resetData()

        If e.CloseReason = CloseReason.UserClosing Then
            ' Only a user close clears the open flag; other close reasons leave it as SetupWindow
            ' set it.
            saveWindow(windowNumber).open = False
        End If
        saveWindow(windowNumber).windowState = Me.WindowState
        ' With overrideDisposeFlag set, the close is cancelled and the form is only hidden, so the
        ' same instance and its built controls are reused by the next SetupWindow.
        If overrideDisposeFlag = True Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub

    Public Sub SetupWindow()
        saveWindow(windowNumber).open = True
        ' Saved bounds are applied only in the Normal state, and the saved window state is applied
        ' afterwards.
        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
            Me.Width = saveWindow(windowNumber).width
            Me.Height = saveWindow(windowNumber).height
        End If
        WindowState = saveWindow(windowNumber).windowState
        Me.Visible = True

        ' Controls are built only on the first call; later calls only restore position and
        ' visibility.
        If setupFlag = True Then
            SetupFrame()
        End If
    End Sub

    Public Sub SaveFormPosition()

        If Me.WindowState = FormWindowState.Normal Then
            saveWindow(windowNumber).top = Me.Top
            saveWindow(windowNumber).left = Me.Left
            saveWindow(windowNumber).width = Me.Width
            saveWindow(windowNumber).height = Me.Height
        End If
    End Sub

    Private Sub frmSlider_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Before SetupFrame runs, the controls are Nothing, so moveFrame cannot run yet.
        If setupFlag = False Then
            moveFrame()
        End If
    End Sub

    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        SaveFormPosition()
        Refresh()
    End Sub

    Private Sub SetupFrame()
        Dim i As Integer, j As Integer
        Me.Font = New Font("Arial", CSng(fontSize8), FontStyle.Regular)
        Me.Visible = True

        For i = 0 To UBound(myTrackBar)
            myTrackBar(i) = New TrackBar : Me.Controls.Add(myTrackBar(i))
            With myTrackBar(i)
                .Orientation = Orientation.Horizontal
                .TickStyle = TickStyle.Both
                .Value = 0
                .Tag = i
                .SmallChange = 1
                .LargeChange = 10
                .Font = New Font("Arial", CSng(fontSize10), FontStyle.Regular)
            End With
            myTrackBarLabel(i) = New Label : Me.Controls.Add(myTrackBarLabel(i))
            With myTrackBarLabel(i)
                .AutoSize = True
                .Font = New Font("Arial", CSng(fontSize10), FontStyle.Regular)
            End With
            ' Handlers are attached before the ranges are set below, so those assignments already
            ' run updateForm.
            AddHandler myTrackBar(i).ValueChanged, AddressOf myTrackBarValueChanged
        Next i

        myLabel = New Label : Me.Controls.Add(myLabel)
        With myLabel
            .AutoSize = True
            .Font = New Font("Arial", CSng(fontSize8), FontStyle.Regular)
        End With
        myButton = New Button : Me.Controls.Add(myButton)

        With myButton
            .Font = New Font("Arial", CSng(fontSize8), FontStyle.Regular)
            .Text = "Reset"
        End With
        AddHandler myButton.Click, AddressOf myButtonClick

        ' Raising Minimum above the current Value of 0 moves the TrackBar value into range and
        ' raises ValueChanged; updateForm then fills both labels and globals while setupFlag is
        ' still True, so nothing is sent.
        myTrackBar(0).Minimum = 500
        myTrackBar(0).Maximum = 1500
        myTrackBar(0).Value = 1000
        myTrackBar(0).TickFrequency = 10

        myTrackBar(1).Minimum = -300
        myTrackBar(1).Maximum = 300
        myTrackBar(1).Value = 0
        myTrackBar(1).TickFrequency = 10

        scaleFrame = New MyFrameBox : Me.Controls.Add(scaleFrame)
        With scaleFrame
            .Font = New Font("Arial", CSng(fontSize8), FontStyle.Regular)
            .Text = "Apply To"
        End With
        For j = 0 To UBound(scaleButton)
            ' The buttons are children of scaleFrame, so the locations set in moveFrame are
            ' relative to the frame.
            scaleButton(j) = New Button : scaleFrame.Controls.Add(scaleButton(j))
            With scaleButton(j)
                .Font = New Font("Arial", CSng(fontSize8), FontStyle.Regular)
                ' Tags 0 and 1 apply the fuel trim to the red block or the full table, and tags 2
                ' and 3 do the same for the ignition trim.
                .Tag = j
            End With
            AddHandler scaleButton(j).Click, AddressOf scaleButtonClick
        Next j
        scaleButton(0).Text = "Red Block"
        scaleButton(1).Text = "Full Table"
        scaleButton(2).Text = "Red Block"
        scaleButton(3).Text = "Full Table"

        ' Cleared before any user input can arrive, so from here on every slider change is sent.
        setupFlag = False

        ' In ignition-only mode the fuel slider is hidden but still exists, so moveFrame and
        ' updateForm can keep using it.
        If ignitionOnlyFlag = True Then
            myTrackBarLabel(0).Visible = False
            myTrackBar(0).Visible = False
            myLabel.Text = "This value is NOT saved. " & _
                "When this window is closed it is reset to 0" & myDegChar & "." & vbNewLine & _
                "(Positive Degrees Advance Timing)."

        Else


            myTrackBarLabel(0).Visible = True
            myTrackBar(0).Visible = True

            myLabel.Text = "These values are NOT saved. " & _
                "When this window is closed they reset to 100% and 0" & myDegChar & "." & vbNewLine & _
                "(Positive Degrees Advance Timing)."

        End If

        moveFrame()

    End Sub

    Private Sub moveFrame()
        Dim buttonHeight As Integer

        ' Labels are centered by their AutoSize width, which depends on the text that updateForm
        ' last set.
        myTrackBarLabel(0).Location = New Point((ClientSize.Width / 2) - (myTrackBarLabel(0).Width / 2), 20)
        myTrackBar(0).Location = New Point(10, myTrackBarLabel(0).Bottom + 10)
        myTrackBarLabel(1).Location = New Point((ClientSize.Width / 2) - (myTrackBarLabel(1).Width / 2), myTrackBar(0).Bottom + 20)
        myTrackBar(1).Location = New Point(10, myTrackBarLabel(1).Bottom + 10)
        myButton.Location = New Point(10, myTrackBar(1).Bottom + 20)
        myLabel.Location = New Point(myButton.Right + 10, myTrackBar(1).Bottom + 20)

        scaleFrame.Width = 100
        scaleFrame.Height = 190
        scaleFrame.Location = New Point(ClientSize.Width - scaleFrame.Width - 10, 10)
        ' Each button pair straddles its trackbar's Top; a 23-pixel button gives CInt(17.25) = 17,
        ' placing the pair 17 pixels above and below that line.
        buttonHeight = CInt(scaleButton(0).Height * 0.75)
        scaleButton(0).Location = New Point(10, myTrackBar(0).Top - buttonHeight)
        scaleButton(1).Location = New Point(10, myTrackBar(0).Top + buttonHeight)
        scaleButton(2).Location = New Point(10, myTrackBar(1).Top - buttonHeight)
        scaleButton(3).Location = New Point(10, myTrackBar(1).Top + buttonHeight)

        ' Trackbars fill the width left of the frame, after 20 pixels of margin.
        myTrackBar(0).Width = ClientSize.Width - 20 - scaleFrame.Width
        myTrackBar(1).Width = ClientSize.Width - 20 - scaleFrame.Width
    End Sub

    Private Sub updateForm()
        sliderFuelComp = myTrackBar(0).Value
        sliderIgnitionComp = myTrackBar(1).Value

        ' Values are shown in tenths: fuel 1050 reads 105.0 %, and ignition -25 reads -2.5
        ' degrees.
        myTrackBarLabel(0).Text = "Fuel Compensation: " & (myTrackBar(0).Value / 10).ToString("F1") & " %"
        myTrackBarLabel(1).Text = "Ignition Compensation: " & (myTrackBar(1).Value / 10).ToString("F1") & myDegChar & " "
        If setupFlag = False Then
            frmEthernet.WriteSliderComp()
        End If
    End Sub

    Private Sub myTrackBarValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim myTag As String = CType(sender, TrackBar).Tag

        ' updateForm reads both trackbars, so an event from either one refreshes both labels and
        ' both globals.
        updateForm()
    End Sub

    Private Sub myButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Each assignment that changes a value raises ValueChanged and sends the trim, so
        ' resetting two off-neutral sliders sends twice.
        myTrackBar(0).Value = 1000
        myTrackBar(1).Value = 0

    End Sub

    Private Sub scaleButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Select Case CInt(CType(sender, Button).Tag)
            Case Is = 0
                applyFuelFactor(True)
            Case Is = 1
                applyFuelFactor(False)
            Case Is = 2
                applyIgnitionFactor(True)
            Case Is = 3
                applyIgnitionFactor(False)
            Case Else
                MsgBox("Error")
        End Select
    End Sub

    Private Sub applyFuelFactor(ByVal redBlockFlag As Boolean)
        Dim i, j, lowestRpm, highestRpm, lowestLoad, highestLoad As Integer
        Dim scaleFactor, value As Single
        Dim successFlag As Boolean

        ' The trackbar value over 1000 gives the multiplier: 1050 becomes 1.05, and 950 becomes
        ' 0.95.
        scaleFactor = CSng(myTrackBar(0).Value / 1000)

        ' find lowest and highest RPM and load
        If redBlockFlag = False Then
            lowestLoad = LBound(arrayData.fuel.cal, 2)
            highestLoad = UBound(arrayData.fuel.cal, 2)
            lowestRpm = LBound(arrayData.fuel.cal, 1)
            highestRpm = UBound(arrayData.fuel.cal, 1)
        Else
            ' Red Block takes its RPM and load index bounds from the fuel lookup fields of
            ' realTimeData.
            lowestLoad = realTimeData.lookupLoad1Fuel
            highestLoad = realTimeData.lookupLoad2Fuel
            lowestRpm = realTimeData.lookupRpm1Fuel
            highestRpm = realTimeData.lookupRpm2Fuel
        End If

        For i = lowestRpm To highestRpm
            For j = lowestLoad To highestLoad
                ' The first array index is RPM and the second is load; each cell is scaled and
                ' stored through AdjustFuelArray.
                value = arrayData.fuel.cal(i, j) * scaleFactor
                AdjustFuelArray(value, i, j)
            Next j
        Next i

        ' Only the adjusted rectangle of cells is sent.
        successFlag = frmEthernet.WriteFuelArray(lowestLoad, highestLoad, lowestRpm, highestRpm)

        If My.Forms.frmMain.frmFuelGrid.Visible = True Then
            My.Forms.frmMain.frmFuelGrid.LoadData()
        End If
        ' The scaling now lives in the table, so the slider returns to 100%, and its ValueChanged
        ' sends the neutral trim.
        myTrackBar(0).Value = 1000

    End Sub

    Private Function AdjustFuelArray(ByVal value As Single, ByVal col As Integer, ByVal row As Integer) As Single
        Dim newRaw As Byte
        Dim newCal As Single

        ' Round-trips through the byte ECU encoding, so cal holds exactly the value the raw byte
        ' represents rather than the unrounded product.
        newRaw = FuelTimeToEcuUnits(value)
        newCal = EcuUnitsToFuelTime(newRaw)

        arrayData.fuel.raw(col, row) = newRaw
        arrayData.fuel.cal(col, row) = newCal

        Return newCal
    End Function

    Private Sub applyIgnitionFactor(ByVal redBlockFlag As Boolean)
        Dim i, j, lowestRpm, highestRpm, lowestLoad, highestLoad As Integer
        Dim scaleFactor, value As Single
        Dim successFlag As Boolean

        Debug.Print("value " & myTrackBar(1).Value.ToString & " " & arrayData.ignition.cal(0, 0))
        ' Ignition is an offset, not a factor: a slider value of 25 adds 2.5 degrees to every cell
        ' in range.
        scaleFactor = CSng(myTrackBar(1).Value / 10)


        ' find lowest and highest RPM and load
        If redBlockFlag = False Then
            lowestLoad = LBound(arrayData.ignition.cal, 2)
            highestLoad = UBound(arrayData.ignition.cal, 2)
            lowestRpm = LBound(arrayData.ignition.cal, 1)
            highestRpm = UBound(arrayData.ignition.cal, 1)
        Else
            ' Ignition uses its own lookup bounds, separate from the fuel ones.
            lowestLoad = realTimeData.lookupLoad1
            highestLoad = realTimeData.lookupLoad2
            lowestRpm = realTimeData.lookupRpm1
            highestRpm = realTimeData.lookupRpm2
        End If

        For i = lowestRpm To highestRpm
            For j = lowestLoad To highestLoad
                value = arrayData.ignition.cal(i, j) + scaleFactor
                AdjustIgnitionArray(value, i, j)
            Next j
        Next i

        successFlag = frmEthernet.WriteIgnitionArray(lowestLoad, highestLoad, lowestRpm, highestRpm)

        If My.Forms.frmMain.frmIgnitionGrid.Visible = True Then
            My.Forms.frmMain.frmIgnitionGrid.LoadData()
        End If
        ' Returns to 0 degrees once the offset is stored in the table, and ValueChanged sends it.
        myTrackBar(1).Value = 0
    End Sub

    Private Function AdjustIgnitionArray(ByVal value As Single, ByVal col As Integer, ByVal row As Integer) As Single
        Dim newRaw As Byte
        Dim newCal As Single

        ' Uses the same byte round-trip as the fuel table, so cal always matches raw.
        newRaw = IgnitionAngleToEcuUnits(value)
        newCal = EcuUnitsToIgnitionAngle(newRaw)

        arrayData.ignition.raw(col, row) = newRaw
        arrayData.ignition.cal(col, row) = newCal

        Return newCal
    End Function

End Class
