' Part of the main MDI window: it sets up the window and its child form instances, reads saved
' tuning data files and handles the menu and toolbar commands. ReadDataFromFile checks a file's
' signature and version byte, then hands the reader to the matching version reader. For older
' formats it converts the loaded temperature and pressure values in engineData into current units.
' Closing and disposing the window asks whether to save changed ECU data, stores window placement
' and writes the config file. FindEcu asks the user how the ECU is connected and updates the
' shared connection state.
Option Explicit On
Imports System.IO

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Data Members"
    ''' <summary>
    ''' Starts True.
    ''' </summary>
    Public setupFlag As Boolean = True
    Public myProcess As New System.Diagnostics.Process
    ''' <summary>
    ''' The three grid windows share one form class and are told apart only by the integer passed to
    ''' the constructor.
    ''' </summary>
    Public frmFuelGrid As New frmGrid(1)
    Public frmIgnitionGrid As New frmGrid(2)
    Public frmDesiredLambdaGrid As New frmGrid(3)
    ''' <summary>
    ''' VB array bounds are upper indices, so this holds three display forms; like the other form
    ''' arrays below, its slots stay Nothing until something assigns them.
    ''' </summary>
    Public frmDisplayArray(2) As frmDisplay
    ''' <summary>
    ''' True and False choose between the fuel and ignition variants of the same factors form.
    ''' </summary>
    Public frmFuelFactors As New frmFactors(True)
    Public frmIgnitionFactors As New frmFactors(False)
    ''' <summary>
    ''' Eight slots (indices 0 to 7); the compensation arrays below hold four and two, and the user
    ''' array eight.
    ''' </summary>
    Public frmPwmArray(7) As frmPwm
    Public frmCompArray(3) As frmCompA
    Public frmCompBArray(1) As frmCompB
    Public frmUserArray(7) As frmUser
    Public myHelp As New MyHelpProvider
#End Region ' Data Members

    Public Sub New()
        MyBase.New()
        Dim width As Integer
        Me.Font = New Drawing.Font("Arial", 8)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        'windows seems to lie, so we have to compute screen resolution robustly
        Dim g As Graphics = Me.CreateGraphics
        width = CInt(g.DpiX)
        g.Dispose()
        Dim temp As Single = 96 / width
        fontSize10 = 10 * temp
        fontSize12 = 12 * temp
        fontSize8 = 8 * temp

        fontSize9 = 9 * temp
        ' Startup order matters: data defaults come first, then directories, then the saved
        ' configuration that may override them, and only then the menus that depend on that state.
        SetMainBackGroundColor(OFFLINE_COLOR)
        InitData()
        resetDirectories()
        ReadConfigFile()
        setupMenus()
        ' The gradient checkbox is built in code and added to ToolStrip2 after
        ' InitializeComponent, so it is not in the designer layout.
        toolStripGradientEnable = New MyToolStripCheckBox
        Me.ToolStrip2.Items.Add(toolStripGradientEnable)
        toolStripGradientEnable.Text = "Enable Gradient"
        AddHandler toolStripGradientEnable.CheckedChanged, AddressOf toolStripGradientEnableCheckChanged
        ' The three toolbars are placed side by side with a 1-pixel gap. If ToolStrip is 200 wide,
        ' ToolStrip2 starts at 202 and ToolStrip1 at 203 plus ToolStrip2's width.
        Me.ToolStrip.Left = 1
        Me.ToolStrip2.Left = 1 + Me.ToolStrip.Left + Me.ToolStrip.Width
        Me.ToolStrip1.Left = 1 + Me.ToolStrip2.Left + Me.ToolStrip2.Width
    End Sub
#Region "Methods"
    ''' <summary>
    ''' Converts temperatures loaded from older file versions into ECU units, in place in
    ''' engineData. It must run after the old-format reader has filled engineData, and only once per
    ''' load, because a second pass would convert already-converted values.
    ''' </summary>
    Private Sub fixTempParameters()
        Dim j As Integer 'loop var
        Dim k As Integer 'loop var
        Dim i As Integer 'loop var
        Dim m As Integer 'loop var
        Dim temp As Single
        ' Digital output thresholds come in pairs, at j*2 and j*2+1. Only outputs of the four
        ' temperature types are converted, and unlike the arrays below they are passed through
        ' without dividing by 10.
        For j = 0 To UBound(engineData.digitalOutputType)
            If engineData.digitalOutputType(j) = DIGITAL_OUTPUT_TYPE_AIR Or engineData.digitalOutputType(j) = DIGITAL_OUTPUT_TYPE_WATER Or engineData.digitalOutputType(j) = DIGITAL_OUTPUT_TYPE_USER_TEMP_1 Or engineData.digitalOutputType(j) = DIGITAL_OUTPUT_TYPE_USER_TEMP_2 Then
                engineData.digitalOutputValues(j * 2) = TemperatureToEcuUnits(engineData.digitalOutputValues(j * 2))
                engineData.digitalOutputValues(j * 2 + 1) = TemperatureToEcuUnits(engineData.digitalOutputValues(j * 2 + 1))
            End If
        Next j
        For k = 0 To UBound(engineData.iacTempArray)
            ' These arrays hold tenths of a degree. A stored 250 becomes 25.0 before conversion.
            temp = CSng(engineData.iacTempArray(k) / 10.0)
            engineData.iacTempArray(k) = TemperatureToEcuUnits(temp)
        Next k
        For j = 0 To UBound(engineData.comp)
            For k = 0 To UBound(engineData.comp(j).tempArray)
                temp = CSng(engineData.comp(j).tempArray(k) / 10.0)
                engineData.comp(j).tempArray(k) = TemperatureToEcuUnits(temp)
            Next k
        Next j
        For k = 0 To UBound(engineData.analogCutChannel)
            ' Analog cut channels 9 to 12 are treated as temperature channels here; both cut
            ' points of each such channel are converted from tenths of a degree.
            If engineData.analogCutChannel(k) = 9 Or engineData.analogCutChannel(k) = 10 Or engineData.analogCutChannel(k) = 11 Or engineData.analogCutChannel(k) = 12 Then
                temp = CSng(engineData.analogCutPoints(k, 0) / 10.0)
                engineData.analogCutPoints(k, 0) = TemperatureToEcuUnits(temp)
                temp = CSng(engineData.analogCutPoints(k, 1) / 10.0)
                engineData.analogCutPoints(k, 1) = TemperatureToEcuUnits(temp)
            End If
        Next k
        For k = 0 To UBound(engineData.accelTempArray)
            temp = CSng(engineData.accelTempArray(k) / 10.0)
            engineData.accelTempArray(k) = TemperatureToEcuUnits(temp)
        Next k
        temp = CSng(engineData.lambdaMinTemp / 10.0)
        engineData.lambdaMinTemp = TemperatureToEcuUnits(temp)
        For j = 0 To UBound(engineData.pwm)
            ' X and Y axes are checked separately, so a PWM table can have one temperature axis
            ' converted and the other left unchanged.
            If engineData.pwm(j).xType = PWM_TYPE_AIR_TEMP Or engineData.pwm(j).xType = PWM_TYPE_WATER_TEMP Or engineData.pwm(j).xType = PWM_TYPE_USER_1_TEMP Or engineData.pwm(j).xType = PWM_TYPE_USER_2_TEMP Then
                For k = 0 To UBound(engineData.pwm(j).xArray)
                    temp = CSng(engineData.pwm(j).xArray(k) / 10.0)
                    engineData.pwm(j).xArray(k) = TemperatureToEcuUnits(temp)
                Next k
            End If
            If engineData.pwm(j).yType = PWM_TYPE_AIR_TEMP Or engineData.pwm(j).yType = PWM_TYPE_WATER_TEMP Or engineData.pwm(j).yType = PWM_TYPE_USER_1_TEMP Or engineData.pwm(j).yType = PWM_TYPE_USER_2_TEMP Then
                For k = 0 To UBound(engineData.pwm(j).yArray)
                    temp = CSng(engineData.pwm(j).yArray(k) / 10.0)
                    engineData.pwm(j).yArray(k) = TemperatureToEcuUnits(temp)
                Next k

            End If
        Next j
        For k = 0 To UBound(engineData.startingFuelTempArray)
            temp = CSng(engineData.startingFuelTempArray(k) / 10.0)
            engineData.startingFuelTempArray(k) = TemperatureToEcuUnits(temp)
        Next k
        For m = 0 To UBound(engineData.user)
            ' Only user tables bound to one of the two user temperature channels have their
            ' channel axis converted.
            If engineData.user(m).channel = USER_CHANNEL_USER_TEMP_1 Or engineData.user(m).channel = USER_CHANNEL_USER_TEMP_2 Then
                For j = 0 To UBound(engineData.user(m).channelArray)
                    temp = CSng(engineData.user(m).channelArray(j) / 10.0)
                    engineData.user(m).channelArray(j) = TemperatureToEcuUnits(temp)
                Next j
            End If
        Next m
    End Sub
    ''' <summary>
    ''' Adjusts pressure-related values after an older-format load. The systemPressureType = 1
    ''' blocks pass kPa values through kpa2psi. The barometer and MAP calibrations are adjusted
    ''' whatever the pressure type.
    ''' </summary>
    Private Sub fixPressureParameters()
        Dim l As Integer 'loop var
        Dim j As Integer 'loop var
        Dim k As Integer 'loop var 
        Dim i As Integer 'loop var
        Dim m As Integer 'loop var
        Dim n As Integer 'loop var
        Dim p As Integer 'loop var
        If engineData.systemPressureType = 1 Then
            For l = 0 To UBound(engineData.digitalOutputType)
                If engineData.digitalOutputType(l) = DIGITAL_OUTPUT_TYPE_MAP Then
                    ' CShort rounds the converted value to the nearest whole number, so fractional
                    ' psi is lost.
                    engineData.digitalOutputValues(l * 2) = CShort(kpa2psi(engineData.digitalOutputValues(l * 2)))
                    engineData.digitalOutputValues(l * 2 + 1) = CShort(kpa2psi(engineData.digitalOutputValues(l * 2 + 1)))
                End If
            Next l
            If engineData.accelType = ACCEL_TYPE_MAP Then
                For j = 0 To UBound(engineData.accelRateArray)
                    engineData.accelRateArray(j) = CShort(kpa2psi(engineData.accelRateArray(j)))
                Next j
                For k = 0 To UBound(engineData.accelLoadArray)
                    ' The load axis keeps one extra decimal: if kpa2psi returns 14.5, the stored
                    ' value is 145.
                    engineData.accelLoadArray(k) = CShort(kpa2psi(engineData.accelLoadArray(k)) * 10)
                Next k
            End If
            For i = 0 To UBound(engineData.mapCompMapArray)
                engineData.mapCompMapArray(i) = CShort(kpa2psi(engineData.mapCompMapArray(i)))
            Next i
            If engineData.iacLoadType = IAC_LOAD_TYPE_MAP Then
                For m = 0 To UBound(engineData.iacLoadArray)
                    engineData.iacLoadArray(m) = CShort(kpa2psi(engineData.iacLoadArray(m)))
                Next m
                engineData.iacMaxLoad = CShort(kpa2psi(engineData.iacMaxLoad))
            End If
        End If
        ' Barometer channels 10 and up have their calibration divided by 20 instead of converted;
        ' 2000 becomes 100. CShort uses banker's rounding, so 30 becomes 2 (1.5 rounds to even).
        If engineData.barometerChannel >= 10 Then
            engineData.barometerUpperCal = CShort(engineData.barometerUpperCal / 20.0)
            engineData.barometerLowerCal = CShort(engineData.barometerLowerCal / 20.0)
        Else
            engineData.barometerUpperCal = CShort(kpa2psi(engineData.barometerUpperCal))
            engineData.barometerLowerCal = CShort(kpa2psi(engineData.barometerLowerCal))
        End If
        ' Any MAP sensor type from MAP_SENSOR_TYPE_FREQ_1 upward gets the same divide-by-20
        ' treatment as the high barometer channels.
        If engineData.mapSensorType >= MAP_SENSOR_TYPE_FREQ_1 Then
            engineData.mapSensorUpperCal = CShort(engineData.mapSensorUpperCal / 20.0)
            engineData.mapSensorLowerCal = CShort(engineData.mapSensorLowerCal / 20.0)
        Else
            engineData.mapSensorUpperCal = CShort(kpa2psi(engineData.mapSensorUpperCal))
            engineData.mapSensorLowerCal = CShort(kpa2psi(engineData.mapSensorLowerCal))
        End If
        If engineData.systemPressureType = 1 Then
            If engineData.loadType = LOAD_TYPE_MAP Then
                ' The main table's load axis lives in arrayData, not engineData, and is converted
                ' only when load is MAP-based.
                For p = 0 To UBound(arrayData.loadArray)
                    arrayData.loadArray(p) = CUShort(kpa2psi(arrayData.loadArray(p)))
                Next p
            End If
        End If

    End Sub
    Private Sub oldDataWarning()
        myMsgBox("You have loaded data from an older version. Please check you data!", myMsgBoxType.Ok)
    End Sub
    ''' <summary>
    ''' Loads a data file into the program's global data, starting StartingPosition bytes in, and
    ''' returns False for an unknown signature or version or whatever the version reader returns.
    ''' Exceptions from opening or reading are not caught here; the Finally only closes the reader.
    ''' </summary>
    Function ReadDataFromFile(ByVal FileName As String, ByVal index As Integer, Optional ByVal StartingPosition As Integer = 0) As Boolean
        Dim file As FileInfo
        file = New FileInfo(FileName)
        Dim myBr As BinaryReader
        Dim version As Byte
        Dim j As Byte
        Dim junkByte As Byte
        Dim numBytes As Byte
        Dim MyString As String
        Dim junkBytes() As Byte
        Dim returnCode As Boolean = True
        Dim sensorOk As Boolean = True
        ' The file is opened outside the Try, so a failure to open propagates before any cleanup
        ' is needed.
        myBr = New BinaryReader(file.OpenRead())
        Try
            If StartingPosition > 0 Then
                ' Skips the leading bytes so the header can be found at an offset inside a larger
                ' file.
                junkBytes = myBr.ReadBytes(StartingPosition)
            End If
            ' The header is read as 51 characters, and only the first 17, the length of each
            ' known file signature, are compared with them.
            MyString = CStr(CType(myBr.ReadChars(51), String))
            MyString = Microsoft.VisualBasic.Left(MyString, 17)
            ' Four signatures are accepted; the version byte that follows, not the signature,
            ' decides which reader runs.
            If StrComp("EvriVex Data File", MyString) = 0 Or StrComp("EvriVex File (V3.", MyString) = 0 Or StrComp("EvriVex File (V4.", MyString) = 0 Or StrComp("EvriVex File (V5.", MyString) = 0 Then
                version = myBr.ReadByte
                numBytes = myBr.ReadByte
                ' The third header byte is read only to advance the stream to the payload.
                j = myBr.ReadByte

                Select Case version
                    ' Versions 1 to 3 always need the temperature and pressure fix-ups and the
                    ' warning. Version 1 also always marks the sensor setup as outdated.
                    Case 1
                        'Read Version 1 info
                        returnCode = oldCode.ReadData_V_1(myBr, index, numBytes)
                        sensorOk = False
                        fixTempParameters()
                        fixPressureParameters()
                        oldDataWarning()
                    Case 2
                        'Read Version 2 info
                        returnCode = oldCode.ReadData_V_2(myBr, index, numBytes)
                        ' For version 2, a zero numBytes marks a file whose sensor definitions
                        ' must be reset below.
                        If numBytes = 0 Then
                            sensorOk = False
                        End If
                        fixTempParameters()
                        fixPressureParameters()
                        oldDataWarning()
                    Case 3

                        'Read Version 3 info
                        returnCode = oldCode.ReadData_V_3(myBr, index, numBytes)
                        fixTempParameters()
                        fixPressureParameters()
                        oldDataWarning()
                    Case 4
                        returnCode = oldCode.ReadData_V_4(myBr, index, numBytes)
                        ' Version 4 files only need conversion when numBytes is 0; otherwise their
                        ' values are already in current units.
                        If numBytes = 0 Then
                            fixTempParameters()
                            fixPressureParameters()
                            oldDataWarning()
                        End If
                    Case 5
                        'Read Version 5 info
                        returnCode = ReadData_V_5(myBr, index, numBytes)
                    Case Else
                        returnCode = False
                End Select

            Else
                returnCode = False
            End If
        Finally
            If Not (myBr Is Nothing) Then
                CType(myBr, IDisposable).Dispose()
            End If
        End Try
        ' Runs after the reader is closed. Sensor types are reset only when index is 0, so a load
        ' with any other index keeps its sensor settings even if they are outdated.
        If Not sensorOk And index = 0 Then
            myMsgBox("Sensor definitions have changed! Please check them.", myMsgBoxType.Critical)
            engineData.airTempSensorType = 0
            engineData.waterTempSensorType = 0
            engineData.mapSensorType = CByte(MAP_SENSOR_TYPE_NONE)
            engineData.barometerChannel = 0
            engineData.barometerType = CByte(MAP_SENSOR_TYPE_NONE)
        End If
        Return returnCode
    End Function

    Private Sub ExitToolsStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitToolStripMenuItem.Click
        Me.Close()
    End Sub
    ''' <summary>
    ''' Closes each MDI child; MdiChildren returns an array, so closing forms during the loop does
    ''' not disturb the iteration.
    ''' </summary>
    Private Sub CloseAllToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim ChildForm As Form
        For Each ChildForm In Me.MdiChildren
            ChildForm.Close()
        Next
    End Sub
    Private Sub AboutToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AboutToolStripMenuItem.Click
        ' The default About instance is disposed after the modal dialog returns, so the next use
        ' builds a new one.
        frmAboutBox.ShowDialog(Me)
        frmAboutBox.Dispose()
    End Sub
    ''' <summary>
    ''' Sends a short greeting over UDP on port 54322 to a fixed device address. It then polls about
    ''' fifty times with a counting delay, receiving any datagram that has arrived; received bytes
    ''' are not used.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim client As New System.Net.Sockets.UdpClient(port:=54322)
        Dim host As System.Net.IPAddress = System.Net.IPAddress.Parse("192.168.1.123")
        Dim RemoteIpEndPoint As New System.Net.IPEndPoint(host, 54322)
        Dim bytesReceived As Byte()
        Dim n As UInt16
        Dim msec As UInt16

        Dim ByteVal() As Byte
        client.Connect(RemoteIpEndPoint)
        ByteVal = System.Text.Encoding.ASCII.GetBytes("Hello")
        client.Send(ByteVal, ByteVal.Length)
        For n = 0 To 50
            For msec = 0 To 30000

            Next msec
            If (client.Available > 0) Then
                bytesReceived = client.Receive(RemoteIpEndPoint)
            End If

        Next n
        client.Close()
    End Sub

    ''' <summary>
    ''' The MDI background is drawn by the hidden MdiClient control, not the form, so the color has
    ''' to be set on that control.
    ''' </summary>
    Public Sub SetMainBackGroundColor(ByVal myColor As Color)
        Dim Ctl As Control
        For Each Ctl In Me.Controls
            If TypeOf Ctl Is MdiClient Then
                Ctl.BackColor = myColor
            End If
        Next
    End Sub

#Region "Menu Setup"
    Private Sub MenuSADcomp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuAccelComp.Click
        OpenAccel()
    End Sub
    Private Sub MenuAWBcomp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuAWBcomp.Click
        OpenComp()
    End Sub
    Private Sub Menu3dFuel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Menu3dFuel.Click
        Open3dFuelPlot()
    End Sub
    Private Sub MenuSetupSensors_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuSetupSensors.Click
        OpenSensor()
    End Sub
    Private Sub MenuOutputDiagnostics_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuOutputDiagnostics.Click
        OpenOutputDiagnostics()
    End Sub
    Private Sub MenuInputDiagnostics_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuInputDiagnostics.Click
        OpenInputDiagnostics()
    End Sub
    Private Sub Menu3dIgnition_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Menu3dIgnition.Click
        Open3dIgnitionPlot()
    End Sub
    Private Sub MenuSetup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuSetup.Click
        OpenSetup()
    End Sub
    Private Sub MenuSetupTables_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuSetupTables.Click
        OpenTables()
    End Sub
    Private Sub IgnitionButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IgnitionButton.Click
        OpenIgnitionGrid()
        ' Every grid-opening command also opens display 0 alongside the grid.
        openDisplay(0) 'open another display window
    End Sub
    Private Sub MenuIgnition_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuIgnition.Click
        OpenIgnitionGrid()
        openDisplay(0) 'open another display window
    End Sub
    Private Sub FuelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FuelButton.Click
        OpenFuelGrid()
        openDisplay(0) 'open another display window
    End Sub
    Private Sub MenuFuel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuFuel.Click
        OpenFuelGrid()
        openDisplay(0) 'open another display window
    End Sub
    Private Sub MenuDesiredLambda_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuDesiredLambda.Click
        OpenDesiredLambdaGrid()
        openDisplay(0) 'open another display window
    End Sub
    Private Sub MenuData_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuData.Click
        OpenDataGrid()
    End Sub
    Private Sub MenuTriggerDiagnostics_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuTriggerDiagnostics.Click
        OpenTriggerDiagnostics()
    End Sub
    Private Sub MenuCylinderComp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuCylinderComp.Click
        OpenCylinder()
    End Sub
    Private Sub MenuDigitalInputs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuDigitalInputs.Click
        OpenDigitalInput()
    End Sub
    Private Sub menuOnOff_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuOnOff.Click
        openDigitalOutput()
    End Sub
    Private Sub MenuFuelFactors_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuFuelFactors.Click
        OpenFuelFactors()
    End Sub
    Private Sub MenuIgnitionFactor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuIgnitionFactor.Click
        OpenIgnitionFactors()
    End Sub
    Private Sub MenuSystemColors_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuSystemColors.Click
        OpenSystemColors()
    End Sub
    Private Sub MenuStatus_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuStatus.Click
        OpenStatus()
    End Sub
    Private Sub MenuLambdaControl_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuLambdaControl.Click
        OpenLambda()
    End Sub
    Private Sub MenuIac_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuIac.Click
        OpenIac()
    End Sub
    Private Sub MenuSetupYfz_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        OpenYfz()
    End Sub
#End Region 'Menu Setup

    ''' <summary>
    ''' Saves the main window's state into slot 0 of saveWindow and then writes the config file, so
    ''' the window details must be filled in first. Size and position are stored only in Normal
    ''' state, so maximized or minimized bounds never replace the restored ones.
    ''' </summary>
    Private Sub frmMain_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        saveWindow(0).open = True
        saveWindow(0).windowState = CByte(Me.WindowState)
        If Me.WindowState = FormWindowState.Normal Then
            saveWindow(0).width = Me.Width
            saveWindow(0).height = Me.Height
            saveWindow(0).top = Me.Top
            saveWindow(0).left = Me.Left
        End If

        WriteConfigFile()
        ' When manualStartFlag is set, frmEthernet.DataAcqStartStop is called as the window goes
        ' away.
        If manualStartFlag Then
            frmEthernet.DataAcqStartStop()
        End If
    End Sub

    ''' <summary>
    ''' Prompts only when data has changed and a valid password was given. It offers Yes or No, so
    ''' the caller cannot stop the operation that follows.
    ''' </summary>
    Public Sub CheckDataChanged()
        If dataChangedFlag And passwordValidFlag Then
            Dim ans As myMsgBoxAnswer
            ans = myMsgBox("ECU Data has Changed! Save it?", myMsgBoxType.YesNo)
            If ans = myMsgBoxAnswer.Yes Then
                frmEthernet.SaveEcuData()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Returns False only when the user picks Cancel. No, Yes after saving, and the no-prompt case
    ''' all return True, meaning the caller may go ahead.
    ''' </summary>
    Public Function CheckDataChangedNew() As Boolean
        Dim return_flag As Boolean = True
        If dataChangedFlag And passwordValidFlag Then
            Dim ans As myMsgBoxAnswer
            ans = myMsgBox("ECU Data has Changed! Save it?", myMsgBoxType.YesNoCancel)
            If ans = myMsgBoxAnswer.Yes Then
                frmEthernet.SaveEcuData()
            End If
            If ans = myMsgBoxAnswer.Cancel Then
                return_flag = False
            End If
        End If
        Return return_flag
    End Function
    Private Sub frmMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' On Cancel the close is aborted and the windows are set up again. Otherwise the grid and
        ' factor forms created as fields are disposed before the remaining windows close.
        If CheckDataChangedNew() Then
            overrideDisposeFlag = False
            If frmOutputDiagnostics.Visible Then
                frmOutputDiagnostics.ResetDisables()
            End If
            frmFuelGrid.Dispose()
            frmIgnitionGrid.Dispose()
            frmDesiredLambdaGrid.Dispose()
            frmFuelFactors.Dispose()
            frmIgnitionFactors.Dispose()

            If frmRealTimePlot.Visible Then
                ' Real-time plot data is saved only if that window is showing at close.
                frmRealTimePlot.saveData()
            End If
            CloseAllWindows()
            e.Cancel = False
        Else
            SetupAllWindows()
            e.Cancel = True
        End If
    End Sub
    Private Sub setupNoEthernet()
        MenuFindEcu.Enabled = False
        menuFindEcuQuick.Enabled = False
    End Sub
    ''' <summary>
    ''' Returns True only when frmEthernet.FindTheEcu reports success. If ethernetOkFlag is false,
    ''' ecuOnline is cleared and the result stays False.
    ''' </summary>
    Public Function FindEcu(Optional ByVal displayFoundFlag As Boolean = True) As Boolean
        'Find ECU and Setup
        Dim returnCode As Boolean
        Dim tempflag As Boolean
        Dim ans As myMsgBoxAnswer

        If ethernetOkFlag Then
            ' With no port chosen or the ECU offline, the user picks the connection. Direct sets
            ' myIpPort to 2 and Networked to 1; any other answer resets it to 0 and skips the
            ' search. A prompted search always reports what it finds, ignoring displayFoundFlag.
            If myIpPort = 0 Or ecuOnline = False Then
                ans = myMsgBox("Search for ECU?", myMsgBoxType.FindEcu)
                If ans = myMsgBoxAnswer.Direct Then
                    myIpPort = 2
                    tempflag = frmEthernet.FindTheEcu(True)
                ElseIf ans = myMsgBoxAnswer.Networked Then
                    myIpPort = 1
                    tempflag = frmEthernet.FindTheEcu(True)
                Else
                    myIpPort = 0
                    tempflag = False
                End If

            Else
                tempflag = frmEthernet.FindTheEcu(displayFoundFlag)
            End If
            returnCode = tempflag
            ' Monitor configuration is refreshed after every attempt when Ethernet is available,
            ' even a skipped or failed one.
            ConfigMonitorBasedOnHardware()
        Else
            ecuOnline = False
        End If
        ' The current save file name is cleared on every call, whatever the search outcome.
        currentSaveFilename = ""
        If ecuOnline Then
            frmEthernet.verifyIpConnection()
        End If
        Return returnCode
    End Function

#End Region ' Methods
End Class
