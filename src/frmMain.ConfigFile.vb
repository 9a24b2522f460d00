' Connects to the ECU over ethernet, mirrors the PWM enable flags onto the menu, starts the
' realtime display timer, and saves and loads user settings in a binary config file.
' WriteConfigFile and ReadConfigFile share one file layout: the same fields, in the same order and
' with matching binary types, between a three-integer header (4, 0, 13) and a trailing marker of
' 85. ReadConfigFile loads values only when the header and the saved monitor count both match. A
' bad end marker resets several groups of settings to defaults, and any exception resets a wider
' set. FindEcuQuick asks the user for a connection mode while myIpPort is 0, then refreshes the
' monitor setup from the hardware.
#Region "Imports"
Imports System.Environment
Imports System.Threading
Imports System.IO
Imports System.IO.Ports
Imports System.Runtime.InteropServices
Imports System.Math
Imports quateTra.frmMain
#End Region

Partial Public Class frmMain

    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns the result of frmEthernet.FindTheEcu, or False when ethernet is off or the user
    ''' declines. While myIpPort is 0 the user is prompted: Direct sets it to 2 and Networked to 1,
    ''' and the search then runs with True. displayFoundFlag is passed only when a mode was already
    ''' chosen.
    ''' </summary>
    Public Function FindEcuQuick(Optional ByVal displayFoundFlag As Boolean = True) As Boolean

        Dim response As Boolean

        ' With no ethernet link, ecuOnline is cleared and the monitor configuration is left
        ' unchanged.
        If (ethernetOkFlag) Then
            If (myIpPort = 0) Then
                Select Case (myMsgBox("Search for ECU?", myMsgBoxType.FindEcu))
                    Case myMsgBoxAnswer.Direct
                        myIpPort = 2
                        response = frmEthernet.FindTheEcu(True)
                    Case myMsgBoxAnswer.Networked
                        myIpPort = 1
                        response = frmEthernet.FindTheEcu(True)
                    ' Any other answer, such as a cancel, leaves myIpPort at 0, so the next call
                    ' prompts again.
                    Case Else
                        myIpPort = 0
                        response = False
                End Select
            Else
                response = frmEthernet.FindTheEcu(displayFoundFlag)
            End If
            ' Runs on every ethernet path, including a declined prompt or a failed search.
            ConfigMonitorBasedOnHardware()
        Else
            '' No ethernet link or ethernet not selected
            ecuOnline = False
            response = False
        End If

        Return response

    End Function 'end FindEcuQuick


    ''' <summary>
    ''' Maps pwm index n (0 to 7) to menuPwm(n+1). An enable value above zero checks the item; zero
    ''' or a negative value unchecks it.
    ''' </summary>
    Public Sub setupPwmChecks()

        If (engineData.pwm(0).enable > 0) Then
            menuPwm1.Checked = True
        Else
            menuPwm1.Checked = False
        End If
        If (engineData.pwm(1).enable > 0) Then
            menuPwm2.Checked = True
        Else
            menuPwm2.Checked = False
        End If
        If (engineData.pwm(2).enable > 0) Then
            menuPwm3.Checked = True
        Else
            menuPwm3.Checked = False
        End If
        If (engineData.pwm(3).enable > 0) Then
            menuPwm4.Checked = True
        Else
            menuPwm4.Checked = False
        End If
        If (engineData.pwm(4).enable > 0) Then
            menuPwm5.Checked = True
        Else
            menuPwm5.Checked = False
        End If
        If (engineData.pwm(5).enable > 0) Then
            menuPwm6.Checked = True
        Else
            menuPwm6.Checked = False
        End If
        If (engineData.pwm(6).enable > 0) Then
            menuPwm7.Checked = True
        Else
            menuPwm7.Checked = False
        End If
        If (engineData.pwm(7).enable > 0) Then
            menuPwm8.Checked = True
        Else
            menuPwm8.Checked = False
        End If

    End Sub 'end setupPwmChecks


    ''' <summary>
    ''' An interval of 100 ms gives about ten Timer1 ticks per second for the realtime display.
    ''' </summary>
    Private Sub SetupTimer()

        '' Timer is used to display realtime data

        '''' Set timer trigger time
        Timer1.Interval = 100
        '-------- Start the timer
        Timer1.Enabled = True
        ' Enabled was just set to True, so this message prints only if the setting did not take
        ' effect.
        If (Not Timer1.Enabled) Then Debug.Print("----- No Realtime Data -----")

    End Sub


    ''' <summary>
    ''' The write order and the binary type of each value form the file format, and ReadConfigFile
    ''' reads them back in exactly this sequence. Any field added, removed or retyped here must be
    ''' changed there in the same position, or every later value is misread.
    ''' </summary>
    Private Sub WriteConfigFile()

        ' Builds the same path that ReadConfigFile opens.
        Dim cfgFileName As String = iniDirectory & "\" & CFG_FILE_NAME
        Dim j As Int32
        Dim fi As New System.IO.FileInfo(cfgFileName)
        Dim tempInt As Int32

        ' FileInfo.OpenWrite creates the file if it does not exist. The Using block flushes and
        ' closes the writer even if a write throws.
        Using writer As BinaryWriter = New BinaryWriter(fi.OpenWrite())
            Dim k As Int32

            ''
            '' writes the initialization file
            ''
            tempInt = 4
            ' Header values 4, 0 and 13 are written as three Int32s. ReadConfigFile loads nothing
            ' unless all three match exactly.
            writer.Write(tempInt)
            tempInt = 0
            writer.Write(tempInt)
            tempInt = 13
            writer.Write(tempInt)

            '' Record the number of monitors connected
            writer.Write(SystemInformation.MonitorCount)

            ' Writes 89 window entries (indexes 0 to 88). The reader expects five Int32 values and
            ' then a Boolean for each entry, so each entry is 21 bytes and the block is 89 × 21 =
            ' 1869 bytes.
            For j = 0 To 88
                writer.Write(saveWindow(j).windowState)
                writer.Write(saveWindow(j).top)
                writer.Write(saveWindow(j).left)
                writer.Write(saveWindow(j).height)
                writer.Write(saveWindow(j).width)
                writer.Write(saveWindow(j).open)
            Next

            ' Stored as is. The reader clamps this value to the range 500 to 10000.
            writer.Write(ethernetTimeOutValue)
            ' BinaryWriter writes strings with a length prefix, so each string is read back whole
            ' by ReadString.
            writer.Write(startUpDirectory)
            ' An empty name is replaced by a single space. The field itself is changed in memory,
            ' not just the value written.
            If (firmwareUpdateFileName = "") Then firmwareUpdateFileName = " "
            writer.Write(firmwareUpdateFileName)

            ' Array lengths are not stored. The reader loops to its own UBound and reads Singles,
            ' so these arrays must have the same size and element type on both sides.
            For j = 0 To UBound(AddSubFactor)
                writer.Write(AddSubFactor(j))
            Next
            For j = 0 To UBound(MultDivideFactor)
                writer.Write(MultDivideFactor(j))
            Next
            For j = 0 To UBound(afrMultFactor)
                writer.Write(afrMultFactor(j))
            Next

            ' Each 3D view stores five values: axis zoom, frame zoom and three rotation angles.
            ' The reader reads all five as Single.
            writer.Write(zoomAxisFuel)
            writer.Write(zoomFrameFuel)
            writer.Write(xRotationAngleFuel)
            writer.Write(yRotationAngleFuel)
            writer.Write(zRotationAngleFuel)

            writer.Write(zoomAxisIgnition)
            writer.Write(zoomFrameIgnition)
            writer.Write(xRotationAngleIgnition)
            writer.Write(yRotationAngleIgnition)
            writer.Write(zRotationAngleIgnition)

            writer.Write(zoomAxisGraph)
            writer.Write(zoomFrameGraph)
            writer.Write(xRotationAngleGraph)
            writer.Write(yRotationAngleGraph)
            writer.Write(zRotationAngleGraph)

            ' Four realtime plot slots. The reader reads the channel as Int16 and max/min as
            ' Single, so these fields must keep those sizes.
            For j = 0 To 3
                writer.Write(realTimePlotChannel(j))
                writer.Write(realTimePlotMax(j))
                writer.Write(realTimePlotMin(j))
            Next
            ' Read back as Int16 and range-checked: the fuel index must be 0 to 4 and the ignition
            ' index 0 to 3.
            writer.Write(frmFuelFactorsIndex)
            writer.Write(frmIgnitionFactorsIndex)

            ' Colors are saved as 32-bit ARGB integers. The reader rebuilds them with
            ' Color.FromArgb, so alpha is kept as well.
            writer.Write(FuelArrayMarkerColor(0).ToArgb)
            writer.Write(FuelArrayMarkerColor(1).ToArgb)
            writer.Write(FuelArrayMarkerColor(2).ToArgb)
            writer.Write(FuelArrayMarkerColor(3).ToArgb)
            writer.Write(IgnitionArrayMarkerColor(0).ToArgb)
            writer.Write(IgnitionArrayMarkerColor(1).ToArgb)
            writer.Write(IgnitionArrayMarkerColor(2).ToArgb)
            writer.Write(IgnitionArrayMarkerColor(3).ToArgb)
            writer.Write(DesiredLambdaArrayMarkerColor(0).ToArgb)
            writer.Write(DesiredLambdaArrayMarkerColor(1).ToArgb)
            writer.Write(DesiredLambdaArrayMarkerColor(2).ToArgb)
            writer.Write(DesiredLambdaArrayMarkerColor(3).ToArgb)
            writer.Write(FuelFormsBackGroundColor.ToArgb)
            writer.Write(IgnitionFormsBackGroundColor.ToArgb)
            writer.Write(FuelTracerColor.ToArgb)
            writer.Write(IgnitionTracerColor.ToArgb)
            writer.Write(DesiredLambdaTracerColor.ToArgb)

            writer.Write(FuelTracerEnable)
            writer.Write(IgnitionTracerEnable)
            writer.Write(DesiredLambdaTracerEnable)

            ' Three gradient records share one field order. The reader takes tracerType and
            ' gradientType as Byte, the four limits as Single and numAverages as Int32.
            writer.Write(fuelGradient.tracerEnable)
            writer.Write(fuelGradient.tracerType)
            writer.Write(fuelGradient.gradientEnable)
            writer.Write(fuelGradient.gradientType)
            writer.Write(fuelGradient.minValue)
            writer.Write(fuelGradient.maxValue)
            writer.Write(fuelGradient.minLambdaValue)
            writer.Write(fuelGradient.maxLambdaValue)
            writer.Write(fuelGradient.numAverages)
            writer.Write(ignitionGradient.tracerEnable)
            writer.Write(ignitionGradient.tracerType)
            writer.Write(ignitionGradient.gradientEnable)
            writer.Write(ignitionGradient.gradientType)
            writer.Write(ignitionGradient.minValue)
            writer.Write(ignitionGradient.maxValue)
            writer.Write(ignitionGradient.minLambdaValue)
            writer.Write(ignitionGradient.maxLambdaValue)
            writer.Write(ignitionGradient.numAverages)
            writer.Write(desiredLambdaGradient.tracerEnable)
            writer.Write(desiredLambdaGradient.tracerType)
            writer.Write(desiredLambdaGradient.gradientEnable)
            writer.Write(desiredLambdaGradient.gradientType)
            writer.Write(desiredLambdaGradient.minValue)
            writer.Write(desiredLambdaGradient.maxValue)
            writer.Write(desiredLambdaGradient.minLambdaValue)
            writer.Write(desiredLambdaGradient.maxLambdaValue)
            writer.Write(desiredLambdaGradient.numAverages)

            writer.Write(zoomAxisLambdaCorrection)
            writer.Write(zoomFrameLambdaCorrection)
            writer.Write(xRotationAngleLambdaCorrection)
            writer.Write(yRotationAngleLambdaCorrection)
            writer.Write(zRotationAngleLambdaCorrection)

            writer.Write(zoomAxisLambdaDesired)
            writer.Write(zoomFrameLambdaDesired)
            writer.Write(xRotationAngleLambdaDesired)
            writer.Write(yRotationAngleLambdaDesired)
            writer.Write(zRotationAngleLambdaDesired)

            writer.Write(showMarkerFlagFuel)
            writer.Write(showMarkerFlagIgnition)
            writer.Write(showMarkerFlagLambdaDesired)
            writer.Write(showMarkerFlagLambdaCorrection)
            '' The number of different displays (digital, values, etc, or 2D size displays) available
            For k = 0 To UBound(myDisplayNames, 2)
                writer.Write(myDisplayFont(k))
                writer.Write(myDisplaySize(k))
                writer.Write(myDisplayIncludeDigital(k))
                For j = 0 To UBound(myDisplayNames, 1) '' Number of channels in a build
                    writer.Write(myDisplayNames(j, k))
                Next
            Next

            ' The reader takes the two sample rates and myFeaturesIndex as Byte, the flags as
            ' Boolean, and the directories and IP address as length-prefixed strings.
            writer.Write(zeroRpmSampleRate)
            writer.Write(validRpmSampleRate)
            writer.Write(displaySplashScreenFlag)
            writer.Write(displayOfflineScreenFlag)
            writer.Write(myFeaturesIndex)
            writer.Write(directoryForCsv)
            writer.Write(directoryForPeb)
            writer.Write(directoryForPed)
            writer.Write(directoryForPeDiag)
            writer.Write(directoryForPeDisp)
            writer.Write(myOtherIpaddressEnable)
            writer.Write(myOtherIpAddress)

            ' The end marker 85 lets the reader detect a layout mismatch that the header did not
            ' catch.
            tempInt = 85
            writer.Write(tempInt)
        End Using

    End Sub


    ''' <summary>
    ''' Loads settings saved by WriteConfigFile. A missing, short or unreadable file goes to the
    ''' Catch block and resets everything. A wrong header or a different monitor count returns
    ''' quietly, leaving in-memory values untouched.
    ''' </summary>
    Public Sub ReadConfigFile()

        Try

            Dim iniFileVersion, revision, versionCheck As Int32
            Dim j, k, chartIndex As Int32

            Dim cfgFileName As String = iniDirectory & "\" & CFG_FILE_NAME
            Dim fi As New System.IO.FileInfo(cfgFileName)

            ' OpenRead throws when the file does not exist, which leads to the full reset in
            ' Catch.
            Using reader As BinaryReader = New BinaryReader(fi.OpenRead())

                iniFileVersion = reader.ReadInt32()

                revision = reader.ReadInt32() '' Minor revision

                versionCheck = reader.ReadInt32() '' Update revision (bug fixes if any)

                ' The And operators do not short-circuit, but all three values are already read,
                ' so this has no side effect. Any other header skips the rest of the file without
                ' resetting anything.
                If ((iniFileVersion = 4) And (revision = 0) And (versionCheck = 13)) Then
                    '' load windows positions

                    k = reader.ReadInt32()
                    ' A changed monitor count skips non-window settings as well, since the whole
                    ' load sits inside this block.
                    If (k = SystemInformation.MonitorCount) Then

                        For j = 0 To 88
                            With saveWindow(j)
                                .windowState = reader.ReadInt32()
                                .top = reader.ReadInt32()
                                .left = reader.ReadInt32()
                                .height = reader.ReadInt32()
                                .width = reader.ReadInt32()
                                .open = reader.ReadBoolean()
                            End With
                        Next

                        '' Check for valid window states
                        For j = 0 To 88
                            chartIndex = j
                            ' Any value other than Maximized, Minimized or Normal is forced to
                            ' Normal. For example, a stored 5 becomes Normal (0).
                            If ((saveWindow(chartIndex).windowState <> System.Windows.Forms.FormWindowState.Maximized) And (saveWindow(chartIndex).windowState <> System.Windows.Forms.FormWindowState.Minimized) And (saveWindow(chartIndex).windowState <> System.Windows.Forms.FormWindowState.Normal)) Then
                                saveWindow(chartIndex).windowState = System.Windows.Forms.FormWindowState.Normal
                            End If
                        Next

                        ethernetTimeOutValue = reader.ReadInt32()
                        ' Clamps the timeout to 500..10000: a stored 200 becomes 500, and 30000
                        ' becomes 10000.
                        If (ethernetTimeOutValue < 500) Then ethernetTimeOutValue = 500
                        If (ethernetTimeOutValue > 10000) Then ethernetTimeOutValue = 10000

                        startUpDirectory = reader.ReadString()
                        firmwareUpdateFileName = reader.ReadString()

                        For j = 0 To UBound(AddSubFactor)
                            AddSubFactor(j) = reader.ReadSingle()
                        Next
                        For j = 0 To UBound(MultDivideFactor)
                            MultDivideFactor(j) = reader.ReadSingle()
                        Next
                        For j = 0 To UBound(afrMultFactor)
                            afrMultFactor(j) = reader.ReadSingle()
                        Next
                        zoomAxisFuel = reader.ReadSingle()
                        zoomFrameFuel = reader.ReadSingle()
                        xRotationAngleFuel = reader.ReadSingle()
                        yRotationAngleFuel = reader.ReadSingle()
                        zRotationAngleFuel = reader.ReadSingle()

                        zoomAxisIgnition = reader.ReadSingle()
                        zoomFrameIgnition = reader.ReadSingle()
                        xRotationAngleIgnition = reader.ReadSingle()
                        yRotationAngleIgnition = reader.ReadSingle()
                        zRotationAngleIgnition = reader.ReadSingle()

                        '' Secondary Zoom Graph (popup graphs) views
                        zoomAxisGraph = reader.ReadSingle()
                        zoomFrameGraph = reader.ReadSingle()
                        xRotationAngleGraph = reader.ReadSingle()
                        yRotationAngleGraph = reader.ReadSingle()
                        zRotationAngleGraph = reader.ReadSingle()

                        For j = 0 To 3
                            realTimePlotChannel(j) = reader.ReadInt16
                            realTimePlotMax(j) = reader.ReadSingle
                            realTimePlotMin(j) = reader.ReadSingle
                        Next
                        frmFuelFactorsIndex = reader.ReadInt16
                        ' An out-of-range fuel index falls back to 0; for example, a stored 5
                        ' becomes 0.
                        If ((frmFuelFactorsIndex < 0) Or (frmFuelFactorsIndex > 4)) Then
                            frmFuelFactorsIndex = 0
                        End If

                        frmIgnitionFactorsIndex = reader.ReadInt16
                        ' The ignition limit is 3, one lower than the fuel limit, so a stored 4
                        ' becomes 0.
                        If ((frmIgnitionFactorsIndex < 0) Or (frmIgnitionFactorsIndex > 3)) Then
                            frmIgnitionFactorsIndex = 0
                        End If

                        ' These must be read in the same order the writer emits them: fuel,
                        ' ignition, desired lambda markers, then the background and tracer colors.
                        FuelArrayMarkerColor(0) = Color.FromArgb(reader.ReadInt32())
                        FuelArrayMarkerColor(1) = Color.FromArgb(reader.ReadInt32())
                        FuelArrayMarkerColor(2) = Color.FromArgb(reader.ReadInt32())
                        FuelArrayMarkerColor(3) = Color.FromArgb(reader.ReadInt32())
                        IgnitionArrayMarkerColor(0) = Color.FromArgb(reader.ReadInt32())
                        IgnitionArrayMarkerColor(1) = Color.FromArgb(reader.ReadInt32())
                        IgnitionArrayMarkerColor(2) = Color.FromArgb(reader.ReadInt32())
                        IgnitionArrayMarkerColor(3) = Color.FromArgb(reader.ReadInt32())
                        DesiredLambdaArrayMarkerColor(0) = Color.FromArgb(reader.ReadInt32())
                        DesiredLambdaArrayMarkerColor(1) = Color.FromArgb(reader.ReadInt32())
                        DesiredLambdaArrayMarkerColor(2) = Color.FromArgb(reader.ReadInt32())
                        DesiredLambdaArrayMarkerColor(3) = Color.FromArgb(reader.ReadInt32())
                        FuelFormsBackGroundColor = Color.FromArgb(reader.ReadInt32())
                        IgnitionFormsBackGroundColor = Color.FromArgb(reader.ReadInt32())
                        FuelTracerColor = Color.FromArgb(reader.ReadInt32())
                        IgnitionTracerColor = Color.FromArgb(reader.ReadInt32())
                        DesiredLambdaTracerColor = Color.FromArgb(reader.ReadInt32())

                        FuelTracerEnable = reader.ReadBoolean()
                        IgnitionTracerEnable = reader.ReadBoolean()
                        DesiredLambdaTracerEnable = reader.ReadBoolean()

                        ' The field order must match the writer exactly. Reading a Byte where a
                        ' Boolean was written would still succeed but shift no bytes, so
                        ' mismatches show up only as wrong values.
                        fuelGradient.tracerEnable = reader.ReadBoolean()
                        fuelGradient.tracerType = reader.ReadByte()
                        fuelGradient.gradientEnable = reader.ReadBoolean()
                        fuelGradient.gradientType = reader.ReadByte()
                        fuelGradient.minValue = reader.ReadSingle()
                        fuelGradient.maxValue = reader.ReadSingle()
                        fuelGradient.minLambdaValue = reader.ReadSingle()
                        fuelGradient.maxLambdaValue = reader.ReadSingle()
                        fuelGradient.numAverages = reader.ReadInt32()

                        ignitionGradient.tracerEnable = reader.ReadBoolean()
                        ignitionGradient.tracerType = reader.ReadByte()
                        ignitionGradient.gradientEnable = reader.ReadBoolean()
                        ignitionGradient.gradientType = reader.ReadByte()
                        ignitionGradient.minValue = reader.ReadSingle()
                        ignitionGradient.maxValue = reader.ReadSingle()
                        ignitionGradient.minLambdaValue = reader.ReadSingle()
                        ignitionGradient.maxLambdaValue = reader.ReadSingle()
                        ignitionGradient.numAverages = reader.ReadInt32()

                        desiredLambdaGradient.tracerEnable = reader.ReadBoolean()
                        desiredLambdaGradient.tracerType = reader.ReadByte()
                        desiredLambdaGradient.gradientEnable = reader.ReadBoolean()
                        desiredLambdaGradient.gradientType = reader.ReadByte()
                        desiredLambdaGradient.minValue = reader.ReadSingle()
                        desiredLambdaGradient.maxValue = reader.ReadSingle()
                        desiredLambdaGradient.minLambdaValue = reader.ReadSingle()
                        desiredLambdaGradient.maxLambdaValue = reader.ReadSingle()
                        desiredLambdaGradient.numAverages = reader.ReadInt32()

                        zoomAxisLambdaCorrection = reader.ReadSingle()
                        zoomFrameLambdaCorrection = reader.ReadSingle()
                        xRotationAngleLambdaCorrection = reader.ReadSingle()
                        yRotationAngleLambdaCorrection = reader.ReadSingle()
                        zRotationAngleLambdaCorrection = reader.ReadSingle()

                        zoomAxisLambdaDesired = reader.ReadSingle()
                        zoomFrameLambdaDesired = reader.ReadSingle()
                        xRotationAngleLambdaDesired = reader.ReadSingle()
                        yRotationAngleLambdaDesired = reader.ReadSingle()
                        zRotationAngleLambdaDesired = reader.ReadSingle()

                        showMarkerFlagFuel = reader.ReadBoolean()
                        showMarkerFlagIgnition = reader.ReadBoolean()
                        showMarkerFlagLambdaDesired = reader.ReadBoolean()
                        showMarkerFlagLambdaCorrection = reader.ReadBoolean()


                        ' Loop bounds come from the current array sizes, so the file must have
                        ' been written with the same dimensions.
                        For k = 0 To UBound(myDisplayNames, 2)
                            myDisplayFont(k) = reader.ReadByte()
                            myDisplaySize(k) = reader.ReadByte()
                            myDisplayIncludeDigital(k) = reader.ReadBoolean()
                            For j = 0 To UBound(myDisplayNames, 1) '' Number of channels in a build
                                myDisplayNames(j, k) = reader.ReadByte()
                                ' Byte values from 97 to 255 are replaced with 0; for example, a
                                ' stored 120 becomes 0.
                                If myDisplayNames(j, k) > 96 Then myDisplayNames(j, k) = 0
                            Next
                        Next

                        zeroRpmSampleRate = reader.ReadByte()
                        validRpmSampleRate = reader.ReadByte()
                        displaySplashScreenFlag = reader.ReadBoolean()
                        displayOfflineScreenFlag = reader.ReadBoolean()
                        myFeaturesIndex = reader.ReadByte()
                        directoryForCsv = reader.ReadString()
                        directoryForPeb = reader.ReadString()
                        directoryForPed = reader.ReadString()
                        directoryForPeDiag = reader.ReadString()
                        directoryForPeDisp = reader.ReadString()
                        myOtherIpaddressEnable = reader.ReadBoolean()
                        myOtherIpAddress = reader.ReadString()

                        Debug.Print("myOtherIp " & myOtherIpaddressEnable & " " & myOtherIpAddress)

                        ' Checked only after the remaining fields are read, so an out-of-range
                        ' value does not shift the stream.
                        If (myFeaturesIndex > MY_FEATURES_INDEX_LAST) Then myFeaturesIndex = 0

                        ' versionCheck is reused to hold the trailing marker.
                        versionCheck = reader.ReadInt32()

                        ' A wrong marker means the stream did not line up with this layout. Values
                        ' already assigned stay set, but windows, colors, plots, displays,
                        ' timeout, tracers and sample rates are reset. Directories, resetConfig
                        ' and myFeaturesIndex are not reset here, unlike in Catch.
                        If (versionCheck <> 85) Then
                            ResetWindowPositions()
                            ResetSystemColors()
                            ResetRealTimePlot()
                            resetTheDisplays()
                            ethernetTimeOutValue = 1000
                            FuelTracerEnable = False
                            IgnitionTracerEnable = False
                            DesiredLambdaTracerEnable = False
                            zeroRpmSampleRate = 1
                            validRpmSampleRate = 1
                        End If
                    End If
                End If
            End Using

        Catch

            ' Reached on any exception in the Try, such as a missing file or an
            ' EndOfStreamException from a truncated file. It resets every group that
            ' ReadConfigFile can load, plus resetConfig.
            Debug.Print("----------  cfg File Error  -----------")
            resetDirectories()
            ResetWindowPositions()
            ResetSystemColors()
            ResetRealTimePlot()
            resetConfig()
            resetTheDisplays()
            ethernetTimeOutValue = 1000
            FuelTracerEnable = False
            IgnitionTracerEnable = False
            DesiredLambdaTracerEnable = False
            zeroRpmSampleRate = 1
            validRpmSampleRate = 1
            myFeaturesIndex = 0
        End Try

    End Sub


End Class
