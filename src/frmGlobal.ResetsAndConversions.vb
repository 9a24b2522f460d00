' Resets the monitor's shared global settings to defaults and converts between engineering values
' and the raw integer units used by the EcuUnits functions. The reset routines (display layouts,
' gradient records, plot channels, window geometry, colours) return nothing; they write
' module-level state that other code reads afterwards. Every ...ToEcuUnits function clamps its
' input to a fixed range before scaling, so the result fits the target integer type. Most
' EcuUnitsTo... functions just divide and do not clamp. The fuel-time, pressure and lambda
' conversions also read engineData fields, so their results depend on the engine configuration
' loaded when they are called.
Imports System.Math
Imports System.IO.Ports

Partial Module frmGlobal


    ''' <summary>
    ''' Builds myOtherIpAddress from the four bytes in engineData.otherIpAddress; any nonzero
    ''' otherIpEnable counts as enabled. When it is disabled, the flag is cleared and a fixed
    ''' fallback string is stored, so callers should test myOtherIpaddressEnable rather than the
    ''' string.
    ''' </summary>
    Public Sub fixIpAddress()
        If engineData.otherIpEnable = 0 Then
            myOtherIpaddressEnable = False
            myOtherIpAddress = "169.254.112.101"
        Else
            myOtherIpaddressEnable = True
            ' CStr gives each byte as plain decimal with no padding, and the four values are
            ' joined with dots between them.
            myOtherIpAddress = CStr(engineData.otherIpAddress(0)) & "." & _
        CStr(engineData.otherIpAddress(1)) & "." & _
        CStr(engineData.otherIpAddress(2)) & "." & _
        CStr(engineData.otherIpAddress(3))
        End If
        ' Debug.Print is compiled only into builds with DEBUG defined, so this trace does not
        ' appear in release builds.
        Debug.Print("fixIp " & CStr(myOtherIpaddressEnable) & " " & myOtherIpAddress)
    End Sub

    ''' <summary>
    ''' Chooses the window label, the message box title and, for mode 3, the branding assets from
    ''' monitorModeFlag, so that flag must be set before this runs.
    ''' </summary>
    Public Sub setupLables()
        Select Case monitorModeFlag
            ' set all of the window lables based upon NU flag
            Case 3
                ' PRIVOTRO switch
                mainWindowLabel = "NWUAVmonitor by PRIVOTRO" & " " & " (Version: " & versionString & ")"
                msgBoxTitle = "NWUAVmonitor"
                ' Image.FromFile resolves this relative name against the current working directory
                ' and throws if the file is missing or is not a valid image.
                frmMain.BackgroundImage = Image.FromFile("PRIVOTRO_background.jpg")

                ' Only the mode 3 branch sets the help file names and hides the CHM and wiring
                ' diagram menus. The other branch leaves those globals and menu items as they
                ' were.
                HELP_FILE_NAME_PDF = "PRIVOTROManual.pdf"
                HELP_FILE_WIRE_DIAGRAM = "PRIVOTROWireDiagram.pdf"
                HELP_FILE_NAME_CHM = "PRIVOTROMonitorHelp.chm"
                frmMain.menuHelpChm.Visible = False
                frmMain.menuWireDiagram.Visible = False

            ' Every other mode value, including 0, lands here, and only the two titles change.
            Case Else
                msgBoxTitle = "quateTra"
                mainWindowLabel = "quateTra by Sample Motorworks Co" & " " & " (Version: " & versionString & ")"
        End Select

    End Sub


    ''' <summary>
    ''' Writes the default layouts for display slots 0, 1 and 2, then the defaults for the three
    ''' gradient records. Each layout has a font, a digital flag, a slot count in myDisplaySize, and
    ''' an ordered list of channel numbers in column k of myDisplayNames.
    ''' </summary>
    Public Sub resetTheDisplays()
        ' now initialize the displays to some sort of reasonable setting
        myDisplayFont(0) = 1
        myDisplayIncludeDigital(0) = True
        ' With ignitionOnlyFlag set, the explicit list leaves out channel numbers 3 and 4, and
        ' myDisplaySize(0) becomes 9 instead of 10.
        If ignitionOnlyFlag Then
            myDisplaySize(0) = 9
            myDisplayNames(0, 0) = 1
            myDisplayNames(1, 0) = 6
            myDisplayNames(2, 0) = 14
            myDisplayNames(3, 0) = 16
            myDisplayNames(4, 0) = 5
            myDisplayNames(5, 0) = 8
            myDisplayNames(6, 0) = 15
            myDisplayNames(7, 0) = 13
        Else
            myDisplaySize(0) = 10
            myDisplayNames(0, 0) = 1
            myDisplayNames(1, 0) = 3
            myDisplayNames(2, 0) = 6
            myDisplayNames(3, 0) = 14
            myDisplayNames(4, 0) = 16
            myDisplayNames(5, 0) = 5
            myDisplayNames(6, 0) = 4
            myDisplayNames(7, 0) = 8
            myDisplayNames(8, 0) = 15
            myDisplayNames(9, 0) = 13
        End If
        Dim i As Integer
        ' From row 10 on, each row is set to its own index. CByte throws OverflowException if the
        ' first dimension's upper bound exceeds 255.
        For i = 10 To UBound(myDisplayNames, 1)
            myDisplayNames(i, 0) = CByte(i)
        Next i

        myDisplayFont(1) = 3
        myDisplayIncludeDigital(1) = False
        myDisplaySize(1) = 12
        myDisplayNames(0, 1) = 1
        myDisplayNames(1, 1) = 6
        myDisplayNames(2, 1) = 17
        Dim ii As Integer
        ' Display 1 lists three channels explicitly, and the identity fill starts right after them
        ' at row 3.
        For ii = 3 To UBound(myDisplayNames, 1)
            myDisplayNames(ii, 1) = CByte(ii)
        Next ii

        myDisplayFont(2) = 1
        myDisplayIncludeDigital(2) = False
        myDisplaySize(2) = 7
        myDisplayNames(0, 2) = 1
        myDisplayNames(1, 2) = 6
        myDisplayNames(2, 2) = 3
        myDisplayNames(3, 2) = 5
        Dim iii As Integer
        ' Display 2 lists four channels explicitly and uses the same identity fill from row 4.
        For iii = 4 To UBound(myDisplayNames, 1)
            myDisplayNames(iii, 2) = CByte(iii)
        Next iii

        ' All three gradient records get the same gradient type, tracer mode, disabled flags,
        ' lambda bounds and averaging count. Only the number format and the minValue to maxValue
        ' span differ: 2 to 8 for fuel, 0 to 10 for ignition, 1 to 1.3 for desired lambda.
        fuelGradient.format = "F2"
        fuelGradient.gradientType = CByte(GRADIENT_TYPE_MAGNITUDE)
        fuelGradient.gradientEnable = False
        fuelGradient.tracerEnable = False
        fuelGradient.tracerType = CByte(TRACER_TYPE_REAL_TIME)
        fuelGradient.minValue = 2
        fuelGradient.maxValue = 8
        fuelGradient.minLambdaValue = 13.7!
        fuelGradient.maxLambdaValue = 15.7!
        fuelGradient.numAverages = 5

        ignitionGradient.format = "F1"
        ignitionGradient.gradientType = CByte(GRADIENT_TYPE_MAGNITUDE)
        ignitionGradient.gradientEnable = False
        ignitionGradient.tracerEnable = False
        ignitionGradient.tracerType = CByte(TRACER_TYPE_REAL_TIME)
        ignitionGradient.minValue = 0
        ignitionGradient.maxValue = 10
        ignitionGradient.minLambdaValue = 13.7!
        ignitionGradient.maxLambdaValue = 15.7!
        ignitionGradient.numAverages = 5

        desiredLambdaGradient.format = "F2"
        desiredLambdaGradient.gradientType = CByte(GRADIENT_TYPE_MAGNITUDE)
        desiredLambdaGradient.gradientEnable = False
        desiredLambdaGradient.tracerEnable = False
        desiredLambdaGradient.tracerType = CByte(TRACER_TYPE_REAL_TIME)
        desiredLambdaGradient.minValue = 1
        desiredLambdaGradient.maxValue = 1.3!
        desiredLambdaGradient.minLambdaValue = 13.7!
        desiredLambdaGradient.maxLambdaValue = 15.7!
        desiredLambdaGradient.numAverages = 5

    End Sub

    ''' <summary>
    ''' Resets per-session UI state. The factor form indexes and the features index go back to 0,
    ''' and every tracer and gradient flag is cleared, both in the standalone globals and in the
    ''' three gradient records. The splash and offline screen flags are turned back on. Ranges,
    ''' formats and colours are left alone; resetTheDisplays and ResetSystemColors set those.
    ''' </summary>
    Public Sub resetConfig()
        frmFuelFactorsIndex = 0
        frmIgnitionFactorsIndex = 0
        FuelTracerEnable = False
        IgnitionTracerEnable = False
        DesiredLambdaTracerEnable = False
        fuelGradient.tracerEnable = False
        fuelGradient.gradientEnable = False
        ignitionGradient.tracerEnable = False
        ignitionGradient.gradientEnable = False
        desiredLambdaGradient.tracerEnable = False
        desiredLambdaGradient.gradientEnable = False
        displaySplashScreenFlag = True
        displayOfflineScreenFlag = True
        myFeaturesIndex = 0
    End Sub

    ''' <summary>
    ''' Sets four real-time plot traces, each with a channel number and a fixed vertical scale from
    ''' realTimePlotMin to realTimePlotMax. Trace 3 uses channel 0.
    ''' </summary>
    Public Sub ResetRealTimePlot()
        ' reset the real time plots
        realTimePlotChannel(0) = 1
        realTimePlotMax(0) = 3000.0!
        realTimePlotMin(0) = 0.0!

        realTimePlotChannel(1) = 2
        realTimePlotMax(1) = 100.0!
        realTimePlotMin(1) = 0.0!

        realTimePlotChannel(2) = 7
        realTimePlotMax(2) = 6.0!
        realTimePlotMin(2) = -1.0!


        realTimePlotChannel(3) = 0
        realTimePlotMax(3) = 5.0!
        realTimePlotMin(3) = 0.0!
    End Sub

    ''' <summary>
    ''' Rebuilds the default geometry of the saveWindow slots from the primary screen, then marks
    ''' every slot closed and reopens the default set.
    ''' </summary>
    Public Sub ResetWindowPositions()
        ' Top and left come from the full screen bounds, while width and height come from the
        ' working area, which excludes taskbars; each keeps a 20 pixel margin per side. For
        ' example, a 1920x1040 working area gives screenWidth 1880 and screenHeight 1000.
        Dim screenTop As Integer = System.Windows.Forms.Screen.PrimaryScreen.Bounds.Top + 20
        Dim screenLeft As Integer = System.Windows.Forms.Screen.PrimaryScreen.Bounds.Left + 20
        Dim screenWidth As Integer = System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Width - 40
        Dim screenHeight As Integer = System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Height - 40

        ' halfHeight splits whatever remains after reserving 350 pixels into two stacked panes.
        ' CInt rounds halves to even: screenHeight 1000 gives 325, and 1001 gives 325.5, which
        ' rounds to 326. A screenHeight under 350 makes this negative.
        Dim halfHeight As Integer = CInt((screenHeight - 350) / 2)

        saveWindow(0).top = screenTop
        saveWindow(0).left = screenLeft
        saveWindow(0).width = screenWidth
        saveWindow(0).height = screenHeight

        ' Slots 3 and 72 sit at the top left. Their width leaves a 500 pixel strip on the right
        ' for the slots placed there further down.
        saveWindow(3).top = 0
        saveWindow(3).left = 0
        saveWindow(3).width = screenWidth - 500
        saveWindow(3).height = 105

        saveWindow(72).top = 0
        saveWindow(72).left = 0
        saveWindow(72).width = screenWidth - 500
        saveWindow(72).height = 140

        ' Slots 1 and 19 start at 145. Slot 2 starts 5 pixels below the bottom of slot 1, so with
        ' halfHeight 325 it starts at 475.
        saveWindow(1).top = 110 + 35
        saveWindow(1).left = 0
        saveWindow(1).width = screenWidth - 500
        saveWindow(1).height = halfHeight

        saveWindow(2).top = 110 + 35 + halfHeight + 5
        saveWindow(2).left = 0
        saveWindow(2).width = screenWidth - 500
        saveWindow(2).height = halfHeight

        saveWindow(19).top = 110 + 35
        saveWindow(19).left = 0
        saveWindow(19).width = screenWidth - 500
        saveWindow(19).height = halfHeight

        ' The right column is placed from screenWidth. With screenWidth 1880, slot 5 sits at left
        ' 1430 and slots 16 and 17 at 1390; at 440 wide, slots 16 and 17 end 50 pixels short of
        ' screenWidth.
        saveWindow(5).top = 110
        saveWindow(5).left = screenWidth - 450
        saveWindow(5).width = 300
        saveWindow(5).height = 300

        saveWindow(16).top = 250
        saveWindow(16).left = screenWidth - 490
        saveWindow(16).width = 440
        saveWindow(16).height = 250

        ' Slot 17 starts at 510, 10 pixels below the bottom of slot 16 (250 + 250).
        saveWindow(17).top = 510
        saveWindow(17).left = screenWidth - 490
        saveWindow(17).width = 440
        saveWindow(17).height = 250

        saveWindow(10).top = 360
        saveWindow(10).left = 0
        saveWindow(10).width = 438
        saveWindow(10).height = 411
        saveWindow(10).top = 20
        saveWindow(10).left = 20
        saveWindow(10).width = 300
        saveWindow(10).height = 200

        saveWindow(57).top = 0
        saveWindow(57).left = 0
        saveWindow(57).width = 400
        saveWindow(57).height = 400

        saveWindow(50).top = 100
        saveWindow(50).left = 10
        saveWindow(50).width = 800
        saveWindow(50).height = 150

        saveWindow(56).top = 200
        saveWindow(56).left = 0
        saveWindow(56).width = 800
        saveWindow(56).height = 150

        saveWindow(4).top = 10
        saveWindow(4).left = 10
        saveWindow(4).width = 708
        saveWindow(4).height = 266

        saveWindow(6).top = 0
        saveWindow(6).left = 0
        saveWindow(6).width = 400
        saveWindow(6).height = 400

        saveWindow(7).top = 10
        saveWindow(7).left = 10
        saveWindow(7).width = 400
        saveWindow(7).height = 400


        saveWindow(8).top = 10
        saveWindow(8).left = 10
        saveWindow(8).width = 800
        saveWindow(8).height = 367


        saveWindow(9).top = 10
        saveWindow(9).left = 10
        saveWindow(9).width = 800
        saveWindow(9).height = 365

        saveWindow(11).top = 10
        saveWindow(11).left = 10
        saveWindow(11).width = 435
        saveWindow(11).height = 411

        saveWindow(68).top = 10
        saveWindow(68).left = 10
        saveWindow(68).width = 435
        saveWindow(68).height = 411

        saveWindow(52).top = 10
        saveWindow(52).left = 10
        saveWindow(52).width = 656
        saveWindow(52).height = 205

        saveWindow(13).top = 10
        saveWindow(13).left = 10
        saveWindow(13).width = 435
        saveWindow(13).height = 411

        saveWindow(14).top = 10
        saveWindow(14).left = 10
        saveWindow(14).width = 435
        saveWindow(14).height = 411

        saveWindow(69).top = 10
        saveWindow(69).left = 10
        saveWindow(69).width = 435
        saveWindow(69).height = 411

        saveWindow(20).top = 10
        saveWindow(20).left = 10
        saveWindow(20).width = 300
        saveWindow(20).height = 500

        saveWindow(21).top = 10
        saveWindow(21).left = 10
        saveWindow(21).width = 300
        saveWindow(21).height = 300


        saveWindow(22).top = 10
        saveWindow(22).left = 10
        saveWindow(22).width = 640
        saveWindow(22).height = 550

        saveWindow(23).top = 10
        saveWindow(23).left = 10
        saveWindow(23).width = 640
        saveWindow(23).height = 450

        saveWindow(85).top = 10
        saveWindow(85).left = 10
        saveWindow(85).width = 640
        saveWindow(85).height = 450

        saveWindow(76).top = 10
        saveWindow(76).left = 10
        saveWindow(76).width = 640
        saveWindow(76).height = 450

        saveWindow(24).top = 10
        saveWindow(24).left = 10
        saveWindow(24).width = 260
        saveWindow(24).height = 200

        saveWindow(25).top = 10
        saveWindow(25).left = 10
        saveWindow(25).width = 260
        saveWindow(25).height = 200

        saveWindow(26).top = 10
        saveWindow(26).left = 10
        saveWindow(26).width = 800
        saveWindow(26).height = 600

        saveWindow(27).top = 10
        saveWindow(27).left = 10
        saveWindow(27).width = 600
        saveWindow(27).height = 600

        saveWindow(28).top = 0
        saveWindow(28).left = 0
        saveWindow(28).width = 400
        saveWindow(28).height = 400

        saveWindow(29).top = 0
        saveWindow(29).left = 0
        saveWindow(29).width = 400
        saveWindow(29).height = 400

        saveWindow(30).top = 10
        saveWindow(30).left = 10
        saveWindow(30).width = 1110
        saveWindow(30).height = 580

        saveWindow(31).top = 20
        saveWindow(31).left = 20
        saveWindow(31).width = 600
        saveWindow(31).height = 600

        saveWindow(51).top = 30
        saveWindow(51).left = 30
        saveWindow(51).width = 600
        saveWindow(51).height = 600

        saveWindow(32).top = 100
        saveWindow(32).left = 100
        saveWindow(32).width = 800
        saveWindow(32).height = 425

        saveWindow(33).top = 50
        saveWindow(33).left = 50
        saveWindow(33).width = 1000
        saveWindow(33).height = 85

        saveWindow(34).top = 10
        saveWindow(34).left = 10
        saveWindow(34).width = 600
        saveWindow(34).height = 600

        saveWindow(35).top = 100
        saveWindow(35).left = 100
        saveWindow(35).width = 900
        saveWindow(35).height = 400

        saveWindow(36).top = 100
        saveWindow(36).left = 100
        saveWindow(36).width = 600
        saveWindow(36).height = 600

        saveWindow(53).top = 10
        saveWindow(53).left = 10
        saveWindow(53).width = 600
        saveWindow(53).height = 600

        saveWindow(77).top = 10
        saveWindow(77).left = 10
        saveWindow(77).width = 600
        saveWindow(77).height = 600


        saveWindow(54).top = 10
        saveWindow(54).left = 10
        saveWindow(54).width = 200
        saveWindow(54).height = 400

        saveWindow(55).top = 10
        saveWindow(55).left = 10
        saveWindow(55).width = 200
        saveWindow(55).height = 400


        Dim ii As Integer
        ' Each loop cascades its slots 10 pixels down and right from 100,100, so slot 40 lands at
        ' 130,130. Each loop restarts the offset at its own first index.
        For ii = 37 To 44
            saveWindow(ii).top = 100 + (ii - 37) * 10
            saveWindow(ii).left = 100 + (ii - 37) * 10
            saveWindow(ii).width = 610
            saveWindow(ii).height = 395
        Next ii

        For ii = 46 To 49
            saveWindow(ii).top = 100 + (ii - 46) * 10
            saveWindow(ii).left = 100 + (ii - 46) * 10
            saveWindow(ii).width = 610
            saveWindow(ii).height = 395
        Next ii

        For ii = 83 To 84
            saveWindow(ii).top = 100 + (ii - 83) * 10
            saveWindow(ii).left = 100 + (ii - 83) * 10
            saveWindow(ii).width = 610
            saveWindow(ii).height = 395
        Next ii

        ' Slots 60 to 67 use the same cascade but a larger 900x400 size.
        For ii = 60 To 67
            saveWindow(ii).top = 100 + (ii - 60) * 10
            saveWindow(ii).left = 100 + (ii - 60) * 10
            saveWindow(ii).width = 900
            saveWindow(ii).height = 400
        Next ii

        saveWindow(45).top = 100
        saveWindow(45).left = 10
        saveWindow(45).width = 400
        saveWindow(45).height = 100

        saveWindow(18).top = 10
        saveWindow(18).left = 10
        saveWindow(18).width = 815
        saveWindow(18).height = 725

        saveWindow(70).top = 10
        saveWindow(70).left = 10
        saveWindow(70).width = 330
        saveWindow(70).height = 390

        saveWindow(78).top = 10
        saveWindow(78).left = 10
        saveWindow(78).width = 600
        saveWindow(78).height = 540

        saveWindow(71).top = 20
        saveWindow(71).left = 20
        saveWindow(71).width = 600
        saveWindow(71).height = 600

        saveWindow(58).top = 100
        saveWindow(58).left = 100
        saveWindow(58).width = 300
        saveWindow(58).height = 300

        saveWindow(59).top = 100
        saveWindow(59).left = 100
        saveWindow(59).width = 800
        saveWindow(59).height = 350

        saveWindow(12).top = 100
        saveWindow(12).left = 100
        saveWindow(12).width = 800
        saveWindow(12).height = 350

        saveWindow(73).top = 110
        saveWindow(73).left = 110
        saveWindow(73).width = 600
        saveWindow(73).height = 350

        saveWindow(74).top = 120
        saveWindow(74).left = 120
        saveWindow(74).width = 600
        saveWindow(74).height = 350

        saveWindow(75).top = 20
        saveWindow(75).left = 20
        saveWindow(75).width = 600
        saveWindow(75).height = 300

        saveWindow(15).top = 100
        saveWindow(15).left = 100
        saveWindow(15).width = 800
        saveWindow(15).height = 400

        ' Slots 80, 81, 82, 86 and 79 get only a position; their width and height keep whatever
        ' the slot already held.
        saveWindow(80).top = 100
        saveWindow(80).left = 100

        saveWindow(81).top = 100
        saveWindow(81).left = 100

        saveWindow(82).top = 100
        saveWindow(82).left = 100

        saveWindow(86).top = 130
        saveWindow(86).left = 130

        saveWindow(79).top = 120
        saveWindow(79).left = 120

        saveWindow(87).top = 130
        saveWindow(87).left = 130
        saveWindow(87).height = 200
        saveWindow(87).left = 200


        Dim jj As Integer
        ' Closes every slot from 0 through 88 and forces Normal state, so saveWindow needs at
        ' least 89 elements. This loop must run before the open flags below, or it would clear
        ' them.
        For jj = 0 To 88
            Dim index As Integer
            index = jj
            saveWindow(index).open = False
            saveWindow(index).windowState = FormWindowState.Normal
        Next jj

        ' Exactly six slots open by default, matching the main layout computed above: 72 at the
        ' top, 1 and 2 stacked, and 5, 16 and 17 in the right column.
        saveWindow(72).open = True
        saveWindow(1).open = True
        saveWindow(16).open = True
        saveWindow(17).open = True
        saveWindow(2).open = True
        saveWindow(5).open = True

        ' The five 3D views (fuel, ignition, lambda correction, desired lambda, graph) share the
        ' same zoom defaults. Below, they also share the same rotation defaults, with y rotation
        ' 0.
        zoomAxisFuel = 0.7!
        zoomFrameFuel = 0.6!
        zoomAxisIgnition = 0.7!
        zoomFrameIgnition = 0.6!
        zoomAxisLambdaCorrection = 0.7!
        zoomFrameLambdaCorrection = 0.6!
        zoomAxisLambdaDesired = 0.7!
        zoomFrameLambdaDesired = 0.6!
        zoomAxisGraph = 0.7!
        zoomFrameGraph = 0.6!


        xRotationAngleFuel = 4.10152!
        yRotationAngleFuel = 0
        zRotationAngleFuel = -0.34906554!
        xRotationAngleIgnition = 4.10152!
        yRotationAngleIgnition = 0
        zRotationAngleIgnition = -0.34906554!
        xRotationAngleLambdaCorrection = 4.10152!
        yRotationAngleLambdaCorrection = 0
        zRotationAngleLambdaCorrection = -0.34906554!
        xRotationAngleLambdaDesired = 4.10152!
        yRotationAngleLambdaDesired = 0
        zRotationAngleLambdaDesired = -0.34906554!
        xRotationAngleGraph = 4.10152!
        yRotationAngleGraph = 0
        zRotationAngleGraph = -0.34906554!
    End Sub

    ''' <summary>
    ''' Marker colours are indexed 0 to 3. Each index gets the same colour in the fuel, ignition and
    ''' desired lambda arrays, so marker k looks the same on all three maps.
    ''' </summary>
    Public Sub ResetSystemColors()
        ' fuel color array
        FuelArrayMarkerColor(0) = Color.Aquamarine
        IgnitionArrayMarkerColor(0) = Color.Aquamarine
        DesiredLambdaArrayMarkerColor(0) = Color.Aquamarine

        FuelArrayMarkerColor(1) = Color.Yellow
        IgnitionArrayMarkerColor(1) = Color.Yellow
        DesiredLambdaArrayMarkerColor(1) = Color.Yellow

        FuelArrayMarkerColor(2) = Color.Fuchsia
        IgnitionArrayMarkerColor(2) = Color.Fuchsia
        DesiredLambdaArrayMarkerColor(2) = Color.Fuchsia

        FuelArrayMarkerColor(3) = Color.Lime
        IgnitionArrayMarkerColor(3) = Color.Lime
        DesiredLambdaArrayMarkerColor(3) = Color.Lime

        ' tracer colors are all the same
        FuelTracerColor = Color.Violet
        IgnitionTracerColor = Color.Violet
        DesiredLambdaTracerColor = Color.Violet

        ' Only the fuel and ignition forms get their background colour reset here.
        FuelFormsBackGroundColor = SystemColors.Control
        IgnitionFormsBackGroundColor = SystemColors.Control
    End Sub

    ''' <summary>
    ''' Raw frequency units are fifths of a hertz, so 1234 gives 246.8. Negative raw values report 0
    ''' instead of a negative frequency.
    ''' </summary>
    Public Function EcuUnitsToFrequency(ByVal ecuUnits As Short) As Single

        If ecuUnits < 0 Then
            EcuUnitsToFrequency = 0
        Else
            EcuUnitsToFrequency = CSng(ecuUnits / 5)
        End If
    End Function


    Public Function frequencyToEcuUnits(ByVal freq As Single) As Short

        ' Clamping to 0..6000 keeps freq*5 within 0..30000, under Short's 32767 limit. CShort
        ' rounds to the nearest integer with ties to even, so 123.4 becomes 617.
        If freq > 6000.0! Then freq = 6000.0!
        If freq < 0 Then freq = 0

        frequencyToEcuUnits = CShort((freq * 5))

    End Function

    ''' <summary>
    ''' Raw units are millivolts. There is no clamp, so a negative raw value gives negative volts.
    ''' </summary>
    Public Function EcuUnitsToVolts(ByVal EcuUnits As Short) As Single
        EcuUnitsToVolts = CSng(EcuUnits / 1000)
    End Function

    ''' <summary>
    ''' Clamps volts to 0..maxValue before scaling to millivolts: 2.5 gives 2500, and 7 with the
    ''' default maxValue of 5 gives 5000. maxValue must stay at or below 65.535, or CUShort throws
    ''' OverflowException once the product passes 65535.
    ''' </summary>
    Public Function VoltsToEcuUnits(ByVal volts As Single, _
    Optional ByVal maxValue As Single = 5) As UShort

        If volts < 0 Then
            ' protect from underflow
            VoltsToEcuUnits = 0
        ElseIf volts > maxValue Then
            ' protect from overflow
            VoltsToEcuUnits = CUShort(maxValue * 1000)
        Else
            VoltsToEcuUnits = CUShort(volts * 1000)
        End If

    End Function


    ''' <summary>
    ''' Multiplies the user value by the factor from userAnalogFactor, then clamps to the signed
    ''' 14-bit span -16384..16383 before converting. For example, range 5 has factor 128, so 10.5
    ''' becomes 1344, and 200 (25600) is clamped to 16383.
    ''' </summary>
    Public Function UserAnalogToEcuUnits(ByVal x As Single, _
    ByVal range As Byte) As Short
        Dim newValue As Single
        newValue = userAnalogFactor(range)
        Dim xx As Single

        ' convert back to ecuUnits
        xx = x * newValue

        ' lets keep this puppy on the screen
        If xx > 16383 Then xx = 16383
        If xx < -16384 Then xx = -16384

        ' set the new value
        UserAnalogToEcuUnits = CShort(xx)

    End Function

    ''' <summary>
    ''' Inverse of UserAnalogToEcuUnits, with no clamp: under range 5, 1344 comes back as 10.5.
    ''' Range values outside 0..21 use factor 1, so the raw units pass through unchanged.
    ''' </summary>
    Public Function EcuUnitsToUserAnalog(ByVal x As Short, _
    ByVal range As Byte) As Single
        Dim newValue As Single
        newValue = userAnalogFactor(range)
        Dim xx As Single

        xx = x / newValue

        EcuUnitsToUserAnalog = xx

    End Function

    ''' <summary>
    ''' Ranges come in pairs, n and n+11, that share a factor. For ranges 5 to 10 the factor halves
    ''' at each step. Times userAnalogRange for the same range it always gives 16384 (128*128,
    ''' 64*256 ... 4*4096), so full scale meets the 14-bit clamp used above. Ranges 0 to 4 use named
    ''' constants instead.
    ''' </summary>
    Public Function userAnalogFactor(ByVal range As Byte) As Short
        Select Case range

            Case 0, 11
                userAnalogFactor = ANALOG_CUT_4_BIT

            Case 1, 12
                userAnalogFactor = ANALOG_CUT_3_BIT

            Case 2, 13
                userAnalogFactor = ANALOG_CUT_2_BIT

            Case 3, 14
                userAnalogFactor = ANALOG_CUT_1_BIT

            Case 4, 15
                userAnalogFactor = REV_LIMIT_BOOST_BIT

            Case 5, 16
                userAnalogFactor = 128

            Case 6, 17
                userAnalogFactor = 64

            Case 7, 18
                userAnalogFactor = 32

            Case 8, 19
                userAnalogFactor = 16

            Case 9, 20
                userAnalogFactor = 8

            Case 10, 21
                userAnalogFactor = 4

            Case Else
                userAnalogFactor = 1

        End Select
    End Function

    ''' <summary>
    ''' Returns the full-scale user value for a range. It doubles from 4 at range 0 to 4096 at range
    ''' 10; ranges 11 to 21 mirror 0 to 10, and anything else gives 1.
    ''' </summary>
    Public Function userAnalogRange(ByVal range As Byte) As Single
        Select Case range

            Case 0, 11
                userAnalogRange = 4

            Case 1, 12
                userAnalogRange = 8

            Case 2, 13
                userAnalogRange = 16

            Case 3, 14
                userAnalogRange = 32

            Case 4, 15
                userAnalogRange = 64

            Case 5, 16
                userAnalogRange = 128

            Case 6, 17
                userAnalogRange = 256

            Case 7, 18
                userAnalogRange = 512

            Case 8, 19
                userAnalogRange = 1024

            Case 9, 20
                userAnalogRange = 2048

            Case 10, 21
                userAnalogRange = 4096

            Case Else
                userAnalogRange = 1
        End Select
    End Function


    ''' <summary>
    ''' Clamping to -20..100 degrees keeps the encoded value within 0..240, inside Byte. For
    ''' example, 12.5 degrees encodes as 65.
    ''' </summary>
    Public Function IgnitionAngleToEcuUnits(ByVal angle As Single) As Byte
        Dim myAngle As Single = angle

        If myAngle < -20 Then myAngle = -20
        If myAngle > 100 Then myAngle = 100

        ' ignition angles stored in 1/2 deg/bit with 40 count offset
        IgnitionAngleToEcuUnits = CByte((myAngle * 2) + 40.0!)
    End Function

    ''' <summary>
    ''' Inverse of IgnitionAngleToEcuUnits, so 65 decodes to 12.5. Subtracting 40.0 is Double
    ''' arithmetic, so bytes below 40 give negative angles instead of underflowing. Bytes above 240
    ''' decode past the 100 degree clamp, up to 107.5 for 255.
    ''' </summary>
    Public Function EcuUnitsToIgnitionAngle(ByVal angle As Byte) As Single
        ' ignition angles stored in 1/2 deg/bit with 40 count offset
        EcuUnitsToIgnitionAngle = CSng((angle - 40.0) / 2)

    End Function


    Public Function FuelTimeToEcuUnits(ByVal openTime As Single) As Byte
        '------------------------------------------------------------------
        ' Convert ms to fuel open time 8 bit resppnse
        '------------------------------------------------------------------
        Dim myData As Single
        Dim maxData, minData As Single

        myData = openTime

        ' Full scale in milliseconds grows with openTimeRangeType as (type+1)*4. Type 1 gives 8 ms
        ' with a step of 8/256 = 0.03125 ms. Clamping to minData..maxData keeps the encoded value
        ' between 0 and 255.
        maxData = (engineData.openTimeRangeType + 1) * 4
        minData = maxData / 256.0!

        If myData > maxData Then myData = maxData
        If myData < minData Then myData = minData

        ' The value is encoded as its fraction of full scale times 256, minus 1. With maxData 8, 4
        ' ms gives 127, maxData gives 255 and minData gives 0.
        FuelTimeToEcuUnits = CByte((((myData / maxData) * 256.0!) - 1.0!))

    End Function

    Public Function EcuUnitsToFuelTime(ByVal openTime As Byte) As Single

        Dim maxData As Single

        '------------------------------------------------------------------
        ' Convert fuel open time 8-bit repsonse to ms
        '------------------------------------------------------------------
        maxData = (engineData.openTimeRangeType + 1) * 4
        ' Adds back the 1 subtracted when encoding: with maxData 8, 127 gives (128/256)*8 = 4 ms.
        ' Round trips match only while engineData.openTimeRangeType is unchanged between encoding
        ' and decoding.
        EcuUnitsToFuelTime = CSng(((openTime + 1) / 256) * maxData)
    End Function

    Public Function EcuUnitsToGramsPerRev(ByVal x As Short) As Single

        ' Raw units are hundredths of a gram per rev; decoding does not clamp.
        EcuUnitsToGramsPerRev = CSng(x / 100)
    End Function

    Public Function GramsPerRevToEcuUnits(ByVal x As Single) As Short
        Dim myValue As Single
        Dim myShort As Short

        myValue = x

        ' Clamping to 0..100 keeps the result at or below 10000; for example, 2.35 gives 235.
        If myValue > 100! Then myValue = 100!
        If myValue < 0! Then myValue = 0!

        myShort = CShort(myValue * 100)

        GramsPerRevToEcuUnits = myShort

    End Function

    Public Function EcuUnitsToGramsPerSec(ByVal x As Short) As Single

        ' Raw units are fiftieths of a gram per second, so 1300 gives 26.
        EcuUnitsToGramsPerSec = CSng(x / 50)
    End Function

    Public Function GramsPerSecToEcuUnits(ByVal x As Single) As Short
        Dim myValue As Single
        Dim myUShort As UShort

        myValue = x

        ' check for underflow
        If myValue < 0! Then myValue = 0!

        ' The 650 ceiling makes the largest result 32500, which still fits Short when the UShort
        ' is narrowed on return.
        If myValue > 650.0! Then myValue = 650.0!

        myUShort = CUShort(myValue * 50)


        GramsPerSecToEcuUnits = CShort(myUShort)
    End Function

    Public Function AngleToEcuUnits(ByVal angle As Single) As Short
        ' convert degrees to tenths of a degree
        If angle > 3000.0! Then angle = 3000.0!
        ' Clamping to ±3000 degrees keeps ±30000 tenths inside Short; for example, -12.34 gives
        ' -123.
        If angle < -3000.0! Then angle = -3000.0!
        AngleToEcuUnits = CShort(angle * 10)
    End Function

    Public Function EcuUnitsToAngle(ByVal angle As Short) As Single
        ' convert tenths of a degree to degrees
        EcuUnitsToAngle = CSng(angle / 10)
    End Function

    Public Function EcuUnitsToTime(ByVal time As UShort) As Single
        ' convert 10 uS to milliseconds
        EcuUnitsToTime = CSng(time / 100)
    End Function


    Public Function TimeToEcuUnits(ByVal time As Single) As UShort
        ' convert milliseconds to 10 uS
        If time > 600.0! Then time = 600.0!
        ' 600 ms is 60000 units, which fits UShort but would not fit Short; 2.5 ms gives 250.
        If time < 0! Then time = 0!
        TimeToEcuUnits = CUShort(time * 100)
    End Function

    Public Function EcuUnitsToCurrent(ByVal current As UShort) As Single
        ' convert .1 ma to ma 
        EcuUnitsToCurrent = CSng(current / 10)
    End Function


    Public Function CurrentToEcuUnits(ByVal current As Single) As UShort
        ' convert milliamps to .1 ma
        If current > 6000.0! Then current = 6000.0!
        ' 6000 mA gives 60000 tenths, inside UShort's range.
        If current < 0! Then current = 0!
        CurrentToEcuUnits = CUShort(current * 10)
    End Function

    Public Function PressureToEcuUnits(ByVal pressure As Single) As Short
        ' negative pressure ok here...they occur on CAN channels
        Dim myPressure As Single
        ' With systemPressureType 1, the input first goes through kpa2psi; otherwise it is scaled
        ' as given.
        If engineData.systemPressureType = 1 Then
            myPressure = kpa2psi(pressure)
        Else
            myPressure = pressure
        End If
        ' Clamping to ±327 keeps the hundredths inside Short. CInt does the rounding, and CShort
        ' then narrows the already whole number.
        If myPressure > 327.0! Then myPressure = 327.0!
        If myPressure < -327.0! Then myPressure = -327.0!

        PressureToEcuUnits = CShort(CInt(myPressure * 100))
    End Function

    Public Function EcuUnitsToPressure(ByVal pressure As Short) As Single
        Dim myPressure As Single

        ' Works in reverse order to PressureToEcuUnits: with systemPressureType 1, psi2kpa is
        ' applied to the raw hundredths before the final division by 100. The type setting must
        ' therefore match the one in force when the value was encoded.
        If engineData.systemPressureType = 1 Then
            myPressure = psi2kpa(pressure)
        Else
            myPressure = pressure
        End If

        ' convert Kpa to bar
        EcuUnitsToPressure = CSng(myPressure / 100)
    End Function

    ''' <summary>
    ''' Raw units are 50 µs steps, 20 per millisecond, so 60 gives 3 ms.
    ''' </summary>
    Public Function EcuUnitsToDwellTime(ByVal x As Byte) As Single

        ' convert 50 uS to milliseconds
        EcuUnitsToDwellTime = CSng(x / 20)
    End Function


    Public Function DwellTimeToEcuUnits(ByVal x As Single) As Byte
        ' convert milliseconds to 50 uS
        If x > 12.5 Then x = 12.5
        If x < 0 Then x = 0
        DwellTimeToEcuUnits = CByte(x * 20)
    End Function

    ''' <summary>
    ''' Hundredths of a volt, so 1380 gives 13.8.
    ''' </summary>
    Public Function EcuUnitsToBatteryVolts(ByVal x As UShort) As Single
        ' convert .01 volts to volts 
        EcuUnitsToBatteryVolts = CSng(x / 100)
    End Function

    Public Function BatteryVoltsToEcuUnits(ByVal x As Single) As UShort
        ' convert volts to .01 volts

        If x > 30.0! Then x = 30.0!
        ' 30 V gives 3000, and negative inputs clamp to 0.
        If x < 0! Then x = 0!
        BatteryVoltsToEcuUnits = CUShort(x * 100)
    End Function

    Public Function PercentToEcuUnits(ByVal percent As Single) As Short
        ' percent to tenths of a percent

        If percent > 3000.0! Then percent = 3000.0!
        ' Clamping to 0..3000 keeps tenths at or below 30000 in Short. EcuUnitsToPercent still
        ' decodes negative raw values.
        If percent < 0! Then percent = 0!

        PercentToEcuUnits = CShort(percent * 10)
    End Function

    Public Function EcuUnitsToPercent(ByVal percent As Short) As Single
        ' convert tenths of a percent to percent
        EcuUnitsToPercent = CSng(percent / 10)
    End Function

    ''' <summary>
    ''' The raw value is thousandths of lambda. It is multiplied by a stoichiometric ratio only when
    ''' scaleFlag is set and lambdaDisplayType is 1. The ratio is stored in hundredths and picked by
    ''' usingSecondaryTablesFlag: raw 1000 with a ratio field of 1470 gives 1.0 * 1470 / 100 = 14.7.
    ''' Otherwise the plain lambda is returned.
    ''' </summary>
    Public Function EcuUnitsToLambda(ByVal lambda As Short, Optional ByVal scaleFlag As Boolean = False) As Single
        ' scale factor is either lambda to Lambda
        ' or AFR to AFR
        Dim myLambda As Single

        myLambda = CSng(lambda / 1000)

        If scaleFlag Then
            If engineData.lambdaDisplayType = 1 Then
                If usingSecondaryTablesFlag Then
                    myLambda = myLambda * engineData.lambdaSecondaryStochRatio / 100.0!
                Else
                    myLambda = myLambda * engineData.lambdaPrimaryStochRatio / 100.0!
                End If
            End If
        End If

        ' scaling already happened above
        EcuUnitsToLambda = myLambda

    End Function


End Module
