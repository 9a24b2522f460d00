' Shows live engine input readings in a read-only grid, one row per sensor or input, with columns
' for raw bits, voltage or frequency, calibrated value and user channel name. SetupWindow restores
' the form's saved bounds and state from the shared saveWindow table, shows the form, then calls
' SetupFrame to lay out the grid and fill it once through UpdateValues. UpdateValues is public, so
' it can be called again at any time to refresh every cell from the shared engineData settings and
' realTimeData readings. The Activated, Deactivate, FormClosing and ResizeEnd handlers keep the
' shared focus marker and saved window layout up to date.
Imports System.ComponentModel

Public Class frmInputDiagnostics
#Region "Form Vars"
    ' Which window are we  
    Private windowNumber As Integer

    ''' <summary>
    ''' Set to True only for the duration of the SetupFrame call in SetupWindow, marking that the
    ''' grid is being built.
    ''' </summary>
    Private setupFlag As Boolean
    ''' <summary>
    ''' Created with the form but only added to its Controls in SetupFrame, so SetupWindow must run
    ''' before the grid is visible.
    ''' </summary>
    Private grid As New statusGrid

    ''' <summary>
    ''' Public colour pair assigned in SetupFrame (light blue background, black text).
    ''' </summary>
    Public gridBackColor As System.Drawing.Color
    Public gridForeColor As System.Drawing.Color
#End Region

    ''' <summary>
    ''' windowNumber 22 is this form's slot in saveWindow and matches the literal 22 written to
    ''' windowWithFocus on activation.
    ''' </summary>
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        windowNumber = 22
    End Sub

#Region "FrameWindow"
    ' Receiving focus
    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' Shared marker of the active window; 22 matches windowNumber.
        windowWithFocus = 22
    End Sub

    ' Losing focus
    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        ' Cleared to 0 whenever this form loses focus.
        windowWithFocus = 0
    End Sub

    ' Closing form
    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Only a user-initiated close clears the open flag; other close reasons leave it as it
        ' was, so the saved layout still records the window as open.
        If e.CloseReason = CloseReason.UserClosing Then
            saveWindow(windowNumber).open = False
        End If

        ' Save the last window state
        saveWindow(windowNumber).windowState = Me.WindowState

        ' When overrideDisposeFlag is set the close is cancelled and the form is hidden instead,
        ' so this instance and its grid survive and can be shown again.
        If overrideDisposeFlag Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub

    ' Called to setup the form
    Public Sub SetupWindow()
        ' Marks the window open in its saved slot; a user close resets it to False.
        saveWindow(windowNumber).open = True

        ' Setup the size and location
        If Me.WindowState = FormWindowState.Normal Then
            ' Saved bounds are applied only while the form is in Normal state, and before the
            ' saved state is restored, so a window saved as maximised still gets its normal bounds
            ' first and then maximises.
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
            Me.Width = saveWindow(windowNumber).width
            Me.Height = saveWindow(windowNumber).height
        End If

        ' Restored after the bounds so that leaving maximised later returns the form to the saved
        ' normal size.
        Me.WindowState = saveWindow(windowNumber).windowState

        Me.Visible = True

        ' The flag brackets SetupFrame so it is True only while the grid is being built.
        setupFlag = True
        SetupFrame()
        setupFlag = False

        ' Grid sits inside a 10-pixel margin on every side; a client area of 800 by 600 gives a
        ' grid of 780 by 580 at (10, 10). The same sizing is repeated in the Resize handler.
        grid.Location = New System.Drawing.Point(10, 10)
        grid.Width = Me.ClientSize.Width - 20
        grid.Height = Me.ClientSize.Height - 20
        grid.ReadOnly = True
    End Sub

    'save position of form if opened position changed
    Public Sub SaveFormPosition()
        ' Only Normal-state bounds are stored, so minimising or maximising never overwrites the
        ' saved normal position and size.
        If Me.WindowState = FormWindowState.Normal Then
            saveWindow(windowNumber).top = Me.Top
            saveWindow(windowNumber).left = Me.Left
            saveWindow(windowNumber).width = Me.Width
            saveWindow(windowNumber).height = Me.Height
        End If
    End Sub

    ' Change the size of the table when window is resized
    Private Sub frmInputDiagnostics_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' Must match the sizing in SetupWindow so the 10-pixel margin is kept after every resize.
        grid.Location = New System.Drawing.Point(10, 10)
        grid.Width = Me.ClientSize.Width - 20
        grid.Height = Me.ClientSize.Height - 20
    End Sub

    ''' <summary>
    ''' Runs once when the user finishes a move or resize, saving the new bounds into the window's
    ''' slot.
    ''' </summary>
    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ResizeEnd
        SaveFormPosition()

        'view property changes after release of resize 
        Me.Refresh()
    End Sub
#End Region

#Region "Window Controls"

    ' Set up the grid
    Private Sub SetupFrame()
        ' titlebar
        Me.Text = "Input Diagnostics"

        ' Colours are stored in the public fields.
        gridBackColor = Color.LightBlue
        gridForeColor = Color.Black

        ' SetupFrame runs on each SetupWindow call, so the grid's shape and header texts are
        ' rebuilt each time the window is set up.
        Me.Controls.Add(grid)
        grid.Font = New System.Drawing.Font("Arial", CSng(fontSize8), FontStyle.Regular)
        ' Six columns by 25 rows: row 0 holds the header texts as ordinary cells, and rows 1 to 24
        ' hold one input each, in the fixed order UpdateValues writes them.
        grid.ColumnCount = 6
        grid.RowCount = 25

        grid.Visible = True

        'set column headers and widths
        grid.Item(0, 0).Value = "Parameter"
        grid.Columns(0).Width = 180

        grid.Item(1, 0).Value = "Bits"
        grid.Columns(1).Width = 135

        grid.Item(2, 0).Value = "Voltage/Frequency"
        grid.Columns(2).Width = 135

        grid.Item(3, 0).Value = "Calibrated"
        grid.Columns(3).Width = 135

        grid.Item(4, 0).Value = "User Data Name"
        grid.Columns(4).Width = 135

        grid.Item(5, 0).Value = "User Data"
        grid.Columns(5).Width = 135
        ' Column 5 is hidden; UpdateValues writes nothing to it.
        grid.Columns(5).Visible = False

        'hide unused rows
        grid.Rows(8).Visible = False
        ' Rows 8, 19, 20 and 21 (Analog Input #4 and Digital Inputs #3 to #5) are hidden, though
        ' UpdateValues still writes values into them.
        grid.Rows(19).Visible = False
        grid.Rows(20).Visible = False
        grid.Rows(21).Visible = False

        ' Fills the grid once so it is populated before any later refresh.
        UpdateValues()
    End Sub

    'This updates the displaystring of each item in the grid
    Public Sub UpdateValues()
        'de-select all grid items to avoid them being highligted
        grid.SelectAll()
        ' Selecting everything and then clearing the selection removes the default current-cell
        ' highlight as well.
        grid.ClearSelection()

        Dim tempUnitSuffix As String
        Dim temp As Single

        'set temp unit based on system temp type
        If engineData.systemTempType = 0 Then
            ' systemTempType 0 gives a Fahrenheit suffix; any other value gives Celsius. The
            ' suffix is shared by the air, coolant and user temperature rows.
            tempUnitSuffix = " (" & myDegChar & "F)"
        Else
            tempUnitSuffix = " (" & myDegChar & "C)"
        End If

        ' tps positions
        grid.Item(0, 1).Value = "TPS"

        ' A sensor type above zero shows the readings; otherwise the cells are blanked so stale
        ' values from an earlier refresh don't remain.
        If engineData.tpsSensorType > 0 Then
            ' Raw bits are shown with no decimals; the voltage column passes the raw value through
            ' CUShort, which rounds and raises OverflowException for values outside 0 to 65535.
            grid.Item(1, 1).Value = CStr(realTimeData.tps.raw.ToString("F0"))
            grid.Item(2, 1).Value = BitsToVolts(CUShort(realTimeData.tps.raw)).ToString("F2") + " (V)"
            grid.Item(3, 1).Value = CStr(realTimeData.tps.cal.ToString("F1") + " (%)")
        Else
            grid.Item(1, 1).Value = ""
            grid.Item(2, 1).Value = ""
            grid.Item(3, 1).Value = ""
        End If

        'map
        grid.Item(0, 2).Value = "MAP"
        If engineData.mapSensorType > 0 Then
            grid.Item(1, 2).Value = CStr(realTimeData.map.raw.ToString("F0"))
            grid.Item(2, 2).Value = BitsToVolts(CUShort(realTimeData.map.raw)).ToString("F2") + " (V)"
            ' Pressure type 0 labels the calibrated value psi; any other value labels it kPa.
            If engineData.systemPressureType = 0 Then
                grid.Item(3, 2).Value = CStr(realTimeData.map.cal.ToString("F1") + " (psi)")
            Else 'bar or kpa?
                grid.Item(3, 2).Value = CStr(realTimeData.map.cal.ToString("F1") + " (kPa)")
            End If
        Else
            grid.Item(1, 2).Value = ""
            grid.Item(2, 2).Value = ""
            grid.Item(3, 2).Value = ""
        End If

        'air temp
        grid.Item(0, 3).Value = "Air Temp"

        ' Temperatures are shown with no decimals plus the suffix chosen above.
        If engineData.airTempSensorType > 0 Then
            grid.Item(1, 3).Value = CStr(realTimeData.air.raw.ToString("F0"))
            grid.Item(2, 3).Value = BitsToVolts(CUShort(realTimeData.air.raw)).ToString("F2") + " (V)"
            grid.Item(3, 3).Value = CStr(realTimeData.air.cal.ToString("F0") + tempUnitSuffix)
        Else
            grid.Item(1, 3).Value = ""
            grid.Item(2, 3).Value = ""
            grid.Item(3, 3).Value = ""
        End If

        'coolant temp
        grid.Item(0, 4).Value = "Coolant Temp"
        If engineData.waterTempSensorType > 0 Then
            grid.Item(1, 4).Value = CStr(realTimeData.water.raw.ToString("F0"))
            grid.Item(2, 4).Value = BitsToVolts(CUShort(realTimeData.water.raw)).ToString("F2") + " (V)"
            grid.Item(3, 4).Value = CStr(realTimeData.water.cal.ToString("F0") + tempUnitSuffix)
        Else
            grid.Item(1, 4).Value = ""
            grid.Item(2, 4).Value = ""
            grid.Item(3, 4).Value = ""
        End If

        'analog input #1
        grid.Item(0, 5).Value = "Analog Input #1"
        ' For the user analog rows, row r reads userAnalog(r - 5); column 2 shows the channel's
        ' cal value directly as volts rather than converting raw bits, column 3 its user value,
        ' and column 4 the trimmed channel name.
        grid.Item(1, 5).Value = CStr(realTimeData.userAnalog(0).raw.ToString("F0"))
        grid.Item(2, 5).Value = CStr(realTimeData.userAnalog(0).cal.ToString("F2") + " (V)")
        grid.Item(4, 5).Value = CStr(Trim(engineData.analogChannelName(0).nameString))
        grid.Item(3, 5).Value = CStr(realTimeData.userAnalog(0).userValue.ToString("F2"))

        'analog input #2
        grid.Item(0, 6).Value = "Analog Input #2"
        grid.Item(1, 6).Value = CStr(realTimeData.userAnalog(1).raw.ToString("F0"))
        grid.Item(2, 6).Value = CStr(realTimeData.userAnalog(1).cal.ToString("F2") + " (V)")
        grid.Item(4, 6).Value = CStr(Trim(engineData.analogChannelName(1).nameString))
        grid.Item(3, 6).Value = CStr(realTimeData.userAnalog(1).userValue.ToString("F2"))

        'analog input #3
        grid.Item(0, 7).Value = "Analog Input #3"
        grid.Item(4, 7).Value = CStr(Trim(engineData.analogChannelName(2).nameString))
        grid.Item(1, 7).Value = CStr(realTimeData.userAnalog(2).raw.ToString("F0"))
        grid.Item(2, 7).Value = CStr(realTimeData.userAnalog(2).cal.ToString("F2") + " (V)")
        grid.Item(3, 7).Value = CStr(realTimeData.userAnalog(2).userValue.ToString("F2"))

        'analog input #4
        grid.Item(0, 8).Value = "Analog Input #4"
        grid.Item(4, 8).Value = CStr(Trim(engineData.analogChannelName(3).nameString))
        grid.Item(1, 8).Value = CStr(realTimeData.userAnalog(3).raw.ToString("F0"))
        grid.Item(2, 8).Value = CStr(realTimeData.userAnalog(3).cal.ToString("F2") + " (V)")
        grid.Item(3, 8).Value = CStr(realTimeData.userAnalog(3).userValue.ToString("F2"))

        'analog input #5
        grid.Item(0, 9).Value = "Analog Input #5"
        grid.Item(4, 9).Value = CStr(Trim(engineData.analogChannelName(4).nameString))
        grid.Item(1, 9).Value = CStr(realTimeData.userAnalog(4).raw.ToString("F0"))
        grid.Item(2, 9).Value = CStr(realTimeData.userAnalog(4).cal.ToString("F2") + " (V)")

        ' When user1TempEnable is above zero, the calibrated column of Analog Input #5 shows the
        ' user1Temp temperature instead of the channel's user value.
        If engineData.user1TempEnable > 0 Then
            grid.Item(3, 9).Value = CStr(realTimeData.user1Temp.cal.ToString("F0") + tempUnitSuffix)
        Else
            grid.Item(3, 9).Value = CStr(realTimeData.userAnalog(4).userValue.ToString("F2"))
        End If

        'analog input #6
        grid.Item(0, 10).Value = "Analog Input #6"
        grid.Item(4, 10).Value = CStr(Trim(engineData.analogChannelName(5).nameString))
        grid.Item(1, 10).Value = CStr(realTimeData.userAnalog(5).raw.ToString("F0"))
        grid.Item(2, 10).Value = CStr(realTimeData.userAnalog(5).cal.ToString("F2") + " (V)")
        grid.Item(3, 10).Value = CStr(realTimeData.userAnalog(5).userValue.ToString("F2"))

        'analog input #7
        grid.Item(0, 11).Value = "Analog Input #7"
        grid.Item(4, 11).Value = CStr(Trim(engineData.analogChannelName(6).nameString))
        grid.Item(1, 11).Value = CStr(realTimeData.userAnalog(6).raw.ToString("F0"))
        grid.Item(2, 11).Value = CStr(realTimeData.userAnalog(6).cal.ToString("F2") + " (V)")
        ' Same substitution for Analog Input #7, using user2TempEnable and user2Temp.
        If engineData.user2TempEnable > 0 Then
            grid.Item(3, 11).Value = CStr(realTimeData.user2Temp.cal.ToString("F0") + tempUnitSuffix)
        Else
            grid.Item(3, 11).Value = CStr(realTimeData.userAnalog(6).userValue.ToString("F2"))
        End If

        'analog input #8
        grid.Item(0, 12).Value = "Analog Input #8"
        grid.Item(4, 12).Value = CStr(Trim(engineData.analogChannelName(7).nameString))
        grid.Item(1, 12).Value = CStr(realTimeData.userAnalog(7).raw.ToString("F0"))
        grid.Item(2, 12).Value = CStr(realTimeData.userAnalog(7).cal.ToString("F2") + " (V)")
        grid.Item(3, 12).Value = CStr(realTimeData.userAnalog(7).userValue.ToString("F2"))

        'battery
        grid.Item(0, 13).Value = "Battery"
        ' Battery is always shown, with no enable check; its calibrated column is in volts.
        grid.Item(1, 13).Value = CStr(realTimeData.battery.raw.ToString("F0"))
        grid.Item(2, 13).Value = BitsToVolts(CUShort(realTimeData.battery.raw)).ToString("F2") + " (V)"
        grid.Item(3, 13).Value = CStr(realTimeData.battery.cal.ToString("F2") + " (V)")

        'barometer
        grid.Item(0, 14).Value = "Barometer"
        ' barometerChannel 0 blanks the row; 9 takes raw and voltage from analog input #8 (the
        ' same figures as its own row), and any other positive value uses the barometer's own raw
        ' reading. The calibrated column always comes from barometer.cal.
        If engineData.barometerChannel > 0 Then
            If engineData.barometerChannel = 9 Then
                grid.Item(1, 14).Value = CStr(realTimeData.userAnalog(7).raw.ToString("F0"))
                grid.Item(2, 14).Value = CStr(realTimeData.userAnalog(7).cal.ToString("F2") + " (V)")
            Else
                grid.Item(1, 14).Value = CStr(realTimeData.barometer.raw.ToString("F0"))
                grid.Item(2, 14).Value = BitsToVolts(CUShort(realTimeData.barometer.raw)).ToString("F2") + " (V)"
            End If

            If engineData.systemPressureType = 0 Then
                grid.Item(3, 14).Value = CStr(realTimeData.barometer.cal.ToString("F1") + " (psi)")
            Else 'bar or kpa?
                grid.Item(3, 14).Value = CStr(realTimeData.barometer.cal.ToString("F1") + " (kpa)")
            End If
        Else
            grid.Item(1, 14).Value = ""
            grid.Item(2, 14).Value = ""
            grid.Item(3, 14).Value = ""
        End If

        'Lambda #1
        grid.Item(0, 15).Value = "Lambda #1"
        ' Lambda calibrated values use the format string and unit text carried with the reading,
        ' not a fixed format.
        If engineData.lambda1SensorChannel > 0 Then
            grid.Item(1, 15).Value = CStr(realTimeData.lambda1.raw.ToString("F0"))
            grid.Item(2, 15).Value = BitsToVolts(CUShort(realTimeData.lambda1.raw)).ToString("F2") + " (V)"
            grid.Item(3, 15).Value = CStr(realTimeData.lambda1.cal.ToString(realTimeData.lambda1.format) + realTimeData.lambda1.unit)
        Else
            grid.Item(1, 15).Value = ""
            grid.Item(2, 15).Value = ""
            grid.Item(3, 15).Value = ""
        End If

        'Lambda #2
        grid.Item(0, 16).Value = "Lambda #2"
        If engineData.lambda2SensorChannel > 0 Then
            grid.Item(1, 16).Value = CStr(realTimeData.lambda2.raw.ToString("F0"))
            grid.Item(2, 16).Value = BitsToVolts(CUShort(realTimeData.lambda2.raw)).ToString("F2") + " (V)"
            grid.Item(3, 16).Value = CStr(realTimeData.lambda2.cal.ToString(realTimeData.lambda2.format) + realTimeData.lambda2.unit)
        Else
            grid.Item(1, 16).Value = ""
            grid.Item(2, 16).Value = ""
            grid.Item(3, 16).Value = ""
        End If

        'frequencies
        If (engineData.frequencyChannelEnable And &H1S) <> 0 Then
            grid.Item(4, 17).Value = CStr(Trim(engineData.frequencyChannelName(0).nameString))
            grid.Item(3, 17).Value = CStr(realTimeData.digitalInputFrequency(0).userValue.ToString("F0"))
        Else
            grid.Item(4, 17).Value = ""
            grid.Item(3, 17).Value = ""
        End If

        'digital inputs
        grid.Item(0, 17).Value = "Digital Input #1 (" + Trim(engineData.digitalInputName(0).nameString) + ")"
        grid.Item(1, 17).Value = CStr(realTimeData.digitalInput(0).ToString("F0"))
        ' Column 2 shows a frequency only when the input is configured as a frequency type;
        ' otherwise it is blanked.
        If engineData.digitalInputType(0) = DIGITAL_INPUT_TYPE_FREQUENCY Then
            grid.Item(2, 17).Value = CStr(realTimeData.digitalInputFrequency(0).cal.ToString("F1") + " (Hz)")
        Else
            grid.Item(2, 17).Value = ""
        End If

        'frequencies
        If (engineData.frequencyChannelEnable And &H2S) <> 0 Then
            grid.Item(4, 18).Value = CStr(Trim(engineData.frequencyChannelName(1).nameString))
            grid.Item(3, 18).Value = CStr(realTimeData.digitalInputFrequency(1).userValue.ToString("F0"))
        Else
            grid.Item(4, 18).Value = ""
            grid.Item(3, 18).Value = ""
        End If

        'digital inputs
        grid.Item(0, 18).Value = "Digital Input #2 (" + Trim(engineData.digitalInputName(1).nameString) + ")"
        grid.Item(1, 18).Value = CStr(realTimeData.digitalInput(1).ToString("F0"))
        If engineData.digitalInputType(1) = DIGITAL_INPUT_TYPE_FREQUENCY Then
            grid.Item(2, 18).Value = CStr(realTimeData.digitalInputFrequency(1).cal.ToString("F1") + " (Hz)")
        Else
            grid.Item(2, 18).Value = ""
        End If

        'frequencies
        If (engineData.frequencyChannelEnable And &H4S) <> 0 Then
            grid.Item(4, 19).Value = CStr(Trim(engineData.frequencyChannelName(2).nameString))
            grid.Item(3, 19).Value = CStr(realTimeData.digitalInputFrequency(2).userValue.ToString("F0"))
        Else
            grid.Item(4, 19).Value = ""
            grid.Item(3, 19).Value = ""
        End If

        'digital inputs
        grid.Item(0, 19).Value = "Digital Input #3 (" + Trim(engineData.digitalInputName(2).nameString) + ")"
        grid.Item(1, 19).Value = CStr(realTimeData.digitalInput(2).ToString("F0"))
        If engineData.digitalInputType(2) = DIGITAL_INPUT_TYPE_FREQUENCY Then
            grid.Item(2, 19).Value = CStr(realTimeData.digitalInputFrequency(2).cal.ToString("F1") + " (Hz)")
        Else
            grid.Item(2, 19).Value = ""
        End If

        'frequencies
        If (engineData.frequencyChannelEnable And &H8S) <> 0 Then
            grid.Item(4, 20).Value = CStr(Trim(engineData.frequencyChannelName(3).nameString))
            grid.Item(3, 20).Value = CStr(realTimeData.digitalInputFrequency(3).userValue.ToString("F0"))
        Else
            grid.Item(4, 20).Value = ""
            grid.Item(3, 20).Value = ""
        End If

        'digital inputs
        grid.Item(0, 20).Value = "Digital Input #4 (" + Trim(engineData.digitalInputName(3).nameString) + ")"
        grid.Item(1, 20).Value = CStr(realTimeData.digitalInput(3).ToString("F0"))
        If engineData.digitalInputType(3) = DIGITAL_INPUT_TYPE_FREQUENCY Then
            grid.Item(2, 20).Value = CStr(realTimeData.digitalInputFrequency(3).cal.ToString("F1") + " (Hz)")
        Else
            grid.Item(2, 20).Value = ""
        End If

        'digital inputs
        grid.Item(0, 21).Value = "Digital Input #5 (" + Trim(engineData.digitalInputName(4).nameString) + ")"
        ' Digital inputs 5 to 7 get only a label and a state; there is no frequency column for
        ' them.
        grid.Item(1, 21).Value = CStr(realTimeData.digitalInput(4).ToString("F0"))

        'digital inputs
        grid.Item(0, 22).Value = "Digital Input #6  (" + Trim(engineData.digitalInputName(5).nameString) + ")"
        grid.Item(1, 22).Value = CStr(realTimeData.digitalInput(5).ToString("F0"))

        'digital inputs
        grid.Item(0, 23).Value = "Digital Input #7  (" + Trim(engineData.digitalInputName(6).nameString) + ")"
        grid.Item(1, 23).Value = CStr(realTimeData.digitalInput(6).ToString("F0"))

        'maf
        grid.Item(0, 24).Value = "MAF"
        ' A MAF on any of the four digital channels shows mafInput / 2 as hertz, so a mafInput of
        ' 3000 displays "1500.0 (Hz)". Column 1 is never written for this row.
        If (engineData.mafSensorChannel = MAF_CHANNEL_DIGITAL_1) Or _
           (engineData.mafSensorChannel = MAF_CHANNEL_DIGITAL_2) Or _
           (engineData.mafSensorChannel = MAF_CHANNEL_DIGITAL_3) Or _
           (engineData.mafSensorChannel = MAF_CHANNEL_DIGITAL_4) Then

            grid.Item(2, 24).Value = CStr((realTimeData.mafInput / 2).ToString("F1") + " (Hz)")
            grid.Item(3, 24).Value = CStr(realTimeData.maf.cal.ToString("F2") + " (g/sec)")
        ElseIf engineData.mafSensorChannel = MAF_CHANNEL_NONE Then
            grid.Item(2, 24).Value = ""
            grid.Item(3, 24).Value = ""
        Else
            ' Any other channel is treated as analog, showing mafInput / 1000 as volts, so 3000
            ' displays "3.0 (V)".
            grid.Item(2, 24).Value = CStr((realTimeData.mafInput / 1000).ToString("F1") + " (V)")
            grid.Item(3, 24).Value = CStr(realTimeData.maf.cal.ToString("F2") + " (g/sec)")
        End If

    End Sub
#End Region

End Class
