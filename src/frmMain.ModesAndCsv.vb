' Drives the main window's menu state and a set of window-opening and data actions for an engine
' ECU monitor. Password validity, hardware identity and basic mode each switch large groups of
' menu items on or off, and both enablePasswordFeatures and SetupBasicMode end by calling
' setupFeatures, so its settings come last. ConfigMonitorBasedOnHardware builds the window title
' from daughterBoardID or hardwareId and, for some ignition boards and non-super users, hides the
' fuel-side menus. The CSV pair converts a chosen table between ECU units and user units; import
' fills a scratch array and commits it only after every cell parses. The password handlers prompt
' through frmGetPassword and compare its passwordGuessArray with the stored passwordArray.
Partial Public Class frmMain
    Inherits Form

#Region "Setup Features"

    ''' <summary>
    ''' Applies passwordValidFlag to the feature menus and toolbar buttons in one pass: True enables
    ''' them and False disables them. Open windows are closed first, before any menu changes.
    ''' setupFeatures is called last, so any Enabled value it sets overrides the blanket value
    ''' written here.
    ''' </summary>
    Sub enablePasswordFeatures()
        Dim localFlag As Boolean

        localFlag = passwordValidFlag
        Call CloseAllWindows()

        OpenToolStripMenuItem.Enabled = localFlag       'load menu
        OpenFuelMenu.Enabled = localFlag
        OpenIgnitionMenu.Enabled = localFlag
        ImportFuelMenu.Enabled = localFlag
        ImportIgnitionMenu.Enabled = localFlag
        ImportDesiredLambdaMenu.Enabled = localFlag

        ExportFuelMenu.Enabled = localFlag      'save menu
        ExportIgnitionMenu.Enabled = localFlag
        ExportDesiredLambdaMenu.Enabled = localFlag
        SaveToolStripMenuItem.Enabled = localFlag
        SaveToolStripButton.Enabled = localFlag
        SaveAsToolStripMenuItem.Enabled = localFlag

        MenuSetupTables.Enabled = localFlag     'setup menu
        MenuSetup.Enabled = localFlag

        menuSetupLight.Enabled = localFlag
        menuChargeTime.Enabled = localFlag

        MenuFuel.Enabled = localFlag            'basic menu
        MenuIgnition.Enabled = localFlag
        MenuDesiredLambda.Enabled = localFlag
        MenuLambdaControl.Enabled = localFlag
        menuUserCut.Enabled = localFlag

        Menu3dFuel.Enabled = localFlag          'graph menu
        Menu3dIgnition.Enabled = localFlag
        Menu3dLambdaDesired.Enabled = localFlag
        Menu3dLambdaCorrection.Enabled = localFlag
        MenuAWBcomp.Enabled = localFlag
        MenuCylinderComp.Enabled = localFlag
        menuMapCompFuelNew.Enabled = localFlag
        menuBaroCompFuel.Enabled = localFlag
        menuTuningSlider.Enabled = localFlag

        MenuDigitalInputs.Enabled = localFlag       'data menu
        MenuDigitalOutputs.Enabled = localFlag
        menuDigitalNames.Enabled = localFlag
        MenuFuelFactors.Enabled = localFlag
        MenuIac.Enabled = localFlag
        MenuIgnitionFactor.Enabled = localFlag
        MenuLambdaArray.Enabled = localFlag
        MenuLambdaControl.Enabled = localFlag
        MenuPassword.Enabled = localFlag
        MenuRealTimePlot.Enabled = localFlag
        MenuAccelComp.Enabled = localFlag
        MenuSaveEcuData.Enabled = localFlag
        MenuSystemColors.Enabled = localFlag
        menuFuelAngle.Enabled = localFlag
        menuCylinderCompFuel.Enabled = localFlag
        menuStartingComp.Enabled = localFlag
        menuUser.Enabled = localFlag
        menuAFcomp.Enabled = localFlag
        menuAIcomp.Enabled = localFlag
        menuCFcomp.Enabled = localFlag
        menuCIcomp.Enabled = localFlag
        menuPwm1.Enabled = localFlag
        menuPwm2.Enabled = localFlag
        menuPwm3.Enabled = localFlag
        menuPwm4.Enabled = localFlag
        menuPwm5.Enabled = localFlag
        menuPwm6.Enabled = localFlag
        menuPwm7.Enabled = localFlag
        menuPwm8.Enabled = localFlag
        MenuPwm.Enabled = localFlag
        menuTractionControl.Enabled = localFlag
        menuLaunchControl.Enabled = localFlag
        menuAntiLagControl.Enabled = localFlag
        menuEcuNotes.Enabled = localFlag
        menuSecondaryTables.Enabled = localFlag
        menu2DGraph.Enabled = localFlag
        menu3dGraph.Enabled = localFlag
        menuPeakAndHold.Enabled = localFlag
        MenuSetupSensors.Enabled = localFlag
        menuUserData.Enabled = localFlag
        menuSetupUserSensors.Enabled = localFlag
        menuUav.Enabled = localFlag
        menuDataAcqChannel.Enabled = localFlag

        ExportMenuItem.Enabled = localFlag      'import/export menu
        ImportMenuItem.Enabled = localFlag

        UpdateFirmware.Enabled = localFlag      'firmware menu

        OpenToolStripButton.Enabled = localFlag 'buttons
        PrintToolStripButton.Enabled = localFlag
        FuelButton.Enabled = localFlag
        IgnitionButton.Enabled = localFlag
        TuningSliderButton.Enabled = localFlag

        Call setupFeatures()
    End Sub
#End Region

#Region "MyMsgBox"
    ''' <summary>
    ''' Shows frmMsg modally over the main window and returns the answer the dialog left in
    ''' myMessageAnswer. The answer is read before Dispose because it is held on the dialog. If any
    ''' step raises an error, the handler only prints to the debug output, and the function then
    ''' returns the default value of myMsgBoxAnswer.
    ''' </summary>
    Function myMsgBox(ByVal myMessage As String, ByVal myType As myMsgBoxType) As myMsgBoxAnswer
        On Error GoTo ErrorHandler

        ' Manual placement leaves the dialog at whatever Location frmMsg already holds instead of
        ' centering it.
        frmMsg.StartPosition = FormStartPosition.Manual
        frmMsg.myMessageString = myMessage
        frmMsg.myMessageType = myType
        frmMsg.ShowDialog(Me)

        myMsgBox = frmMsg.myMessageAnswer
        frmMsg.Dispose()

        Exit Function
ErrorHandler:
        Call Debug.Print("myMsgbox Error")

    End Function

#End Region

#Region "Menu: Help"

    Private Sub ContentsToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuHelpManual.Click
        Call OpenBrowserHelpFile()
    End Sub

#End Region

#Region "Toolbar Events"
    Private Sub HelpToolStripButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles HelpToolStripButton.Click
        Call OpenBrowserHelpFile()
    End Sub

#End Region

#Region "Menu Events"
    Private Sub MenuRealTimePlot_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuRealTimePlot.Click
        Call OpenRealTimePlot()
    End Sub

    Private Sub MenuLambdaArray_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuLambdaArray.Click
        Call OpenLambdaArray()
    End Sub

    Private Sub Menu3dLambdaCorrection_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Menu3dLambdaCorrection.Click
        Call Open3dLambdaCorrectionPlot()
    End Sub

    Private Sub Menu3dLambdaDesired_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Menu3dLambdaDesired.Click
        Call Open3dLambdaDesiredPlot()
    End Sub

#End Region

#Region "Configure Basic Mode"

    ''' <summary>
    ''' Only visible windows are touched. Grid windows rebuild through SetupWindow and 3D plot
    ''' windows redraw through DrawSurface.
    ''' </summary>
    Sub UpdateOpenWindows()
        ' this function updates open windows to reflect changes to basic mode, that is when
        ' the "extras" menu is selected
        Dim currentFlag As Boolean

        currentFlag = frmFuelGrid.Visible
        If (currentFlag = True) Then Call frmFuelGrid.SetupWindow()

        currentFlag = frmIgnitionGrid.Visible
        If (currentFlag = True) Then Call frmIgnitionGrid.SetupWindow()

        currentFlag = frm3DFuelPlot.Visible
        If (currentFlag = True) Then Call frm3DFuelPlot.DrawSurface()

        currentFlag = frm3DIgnitionPlot.Visible
        If (currentFlag = True) Then Call frm3DIgnitionPlot.DrawSurface()

        currentFlag = frm3DGraph.Visible
        If (currentFlag = True) Then Call frm3DGraph.DrawSurface()

    End Sub


    ''' <summary>
    ''' Data expander menus are offered only to super or experimental users. For them, mode 1
    ''' relabels menuDataExpander as the disable action and hides the setup item, and any other mode
    ''' shows the setup item. Everyone else gets both menu items and the frmDataExpander window
    ''' hidden.
    ''' </summary>
    Private Sub setupDataExpander()
        If (superUserFlag = True) Or (experimentalUserFlag = True) Then
            If (engineData.dataExpanderMode = 1) Then
                menuDataExpander.Text = "Disable the ECU as a Data Expander"
                menuDataExpanderSetup.Visible = False
            Else
                menuDataExpanderSetup.Visible = True
            End If
        Else
            menuDataExpanderSetup.Visible = False
            menuDataExpander.Visible = False

            frmDataExpander.Visible = False

        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the window title, the data expander and basic mode menus, and the visibility of the
    ''' fuel-related items from daughterBoardID, hardwareId and the user flags.
    ''' </summary>
    Sub ConfigMonitorBasedOnHardware()
        ' this configures the monitor based on hardware; it is called whenever
        ' the monitor is connected to the ECU.

        Dim currentFlag As Boolean

        ' The mode is cleared before setupDataExpander reads it, so that call and the test below
        ' both see mode 0.
        engineData.dataExpanderMode = 0

        Call setupDataExpander()

        If (engineData.dataExpanderMode = 1) Then
            ' In data expander mode the title carries only the expander suffix, and the whole
            ' hardware title section below is skipped.
            Text = mainWindowLabel & " - Data Expander"


        Else
            ' Outside expander mode the expander menu text is blanked.
            menuDataExpander.Text = ""

            ' singleProcessorFlag is set here and read again by the peak and hold section further
            ' down.
            singleProcessorFlag = True

            If (singleProcessorFlag = True) Then
                Text = mainWindowLabel & " - UV Hardware"

                ' Each known single-processor board ID appends its board name to the title. For
                ' example, DAUGHTER_BOARD_ID_SP_005 gives mainWindowLabel followed by " - UV
                ' Hardware: UV_005". An unlisted ID appends its numeric value after "Unknown
                ' Daughter Board ID".
                Select Case daughterBoardID
                    Case DAUGHTER_BOARD_ID_SP_000
                        Text = Text & ": UV_000"

                    Case DAUGHTER_BOARD_ID_SP_002
                        Text = Text & ": UV_002"

                    Case DAUGHTER_BOARD_ID_SP_004
                        Text = Text & ": UV_004"

                    Case DAUGHTER_BOARD_ID_SP_005
                        Text = Text & ": UV_005"

                    Case DAUGHTER_BOARD_ID_SP_006
                        Text = Text & ": UV_006"

                    Case DAUGHTER_BOARD_ID_SP_007
                        Text = Text & ": UV_007"

                    Case DAUGHTER_BOARD_ID_SP_012
                        Text = Text & ": UV_012"

                    Case DAUGHTER_BOARD_ID_SP_013
                        Text = Text & ": UV_013"

                    Case DAUGHTER_BOARD_ID_SP_014
                        Text = Text & ": UV_014"

                    Case DAUGHTER_BOARD_ID_SP_015
                        Text = Text & ": UV_015"

                    Case DAUGHTER_BOARD_ID_SP_016
                        Text = Text & ": UV_016"

                    Case DAUGHTER_BOARD_ID_SP_017
                        Text = Text & ": UV_017"

                    Case DAUGHTER_BOARD_ID_SP_018
                        Text = Text & ": UV_018"

                    Case DAUGHTER_BOARD_ID_SP_019
                        Text = Text & ": UV_019"

                    Case DAUGHTER_BOARD_ID_SP_020
                        Text = Text & ": UV_020"

                    Case Else
                        Text = Text & ": Unknown Daughter Board ID " & daughterBoardID
                End Select
                currentFlag = True

            Else
                currentFlag = False

                ' hardwareId picks the title suffix. Ids 1 and 4 index modelConfigArray with
                ' engineData.modelConfig, so that value has to be a valid index into the array.
                Select Case hardwareId
                    Case 1
                        Text = mainWindowLabel & "  - Model Config: " & _
                            modelConfigArray(engineData.modelConfig)
                        currentFlag = True

                    Case 0
                        Text = mainWindowLabel & "  - Full Mode"

                    Case 15
                        Text = mainWindowLabel & "  - Special Mode"

                    Case 2
                        Text = mainWindowLabel & "  - Single Cylinder Mode"

                    Case 3
                        Text = mainWindowLabel & "  - Twin Cylinder Mode"

                    Case 4
                        Text = mainWindowLabel & " - Model Config: " & _
                            modelConfigArray(engineData.modelConfig)

                    Case 5
                        Text = mainWindowLabel & " - Smart Coil Mode"

                        ' Smart coil mode hides the PWM 7 and 8 menu items. The other cases here
                        ' leave their Visible state as it was.
                        menuPwm7.Visible = False            'turn off PWM functions
                        menuPwm8.Visible = False

                    Case 255
                        Text = mainWindowLabel & "  - Offline"

                    Case Else
                        ' An id that is not listed is reset to 0, so later readers of hardwareId
                        ' get the id this Select titles as Full Mode.
                        hardwareId = 0
                        Text = mainWindowLabel & "  - Unknown Hardware ID"
                        currentFlag = True
                End Select
            End If
        End If


        ' The basic mode menu and its separator are shown only to super users.
        If (superUserFlag = True) Then
            menuBasic.Visible = True
            ToolStripSeparator12.Visible = True
        Else
            menuBasic.Visible = False
            ToolStripSeparator12.Visible = False
        End If


        ' setup PEAK AND HOLD
        Dim peakAndHoldFlag As Boolean = True
        ' ignitionOnlyFlag starts False on every call and becomes True only for an ignition board
        ' combined with a non-super user.
        ignitionOnlyFlag = False

        ' On single-processor hardware the peak and hold menu is hidden. Boards
        ' DAUGHTER_BOARD_ID_IG_001 and DAUGHTER_BOARD_ID_IG_003 also clear peakAndHoldFlag for
        ' non-super users, which hides the fuel and lambda items below. A super user keeps them.
        If (singleProcessorFlag = True) Then
            currentFlag = False
            If (daughterBoardID = DAUGHTER_BOARD_ID_IG_001) _
                Or (daughterBoardID = DAUGHTER_BOARD_ID_IG_003) Then

                If (superUserFlag = False) Then
                    peakAndHoldFlag = False
                    ignitionOnlyFlag = True
                End If
            End If
        Else
            currentFlag = True
        End If


        menuPeakAndHold.Visible = currentFlag
        ' Hiding the menu also hides an frmPeakAndHold window that is already open.
        If (currentFlag = False) Then frmPeakAndHold.Visible = False



        ' set display types as appropriate
        MenuFuel.Visible = peakAndHoldFlag
        FuelButton.Visible = peakAndHoldFlag
        menuFuelAngle.Visible = peakAndHoldFlag
        MenuLambdaArray.Visible = peakAndHoldFlag
        MenuLambdaControl.Visible = peakAndHoldFlag
        MenuDesiredLambda.Visible = peakAndHoldFlag
        menuAFcomp.Visible = peakAndHoldFlag
        menuCFcomp.Visible = peakAndHoldFlag

        ToolStripSeparator10.Visible = peakAndHoldFlag
        MenuCylinderComp.Visible = peakAndHoldFlag
        menuCylinderCompFuel.Visible = peakAndHoldFlag

        ' The Fuel tab is taken out of frmSetup's tab collection rather than hidden. This method
        ' has no step that adds it back when peakAndHoldFlag is True.
        If (peakAndHoldFlag = False) Then frmSetup.SetupTabControl.TabPages.Remove(frmSetup.FuelTab)

        Menu3dFuel.Visible = peakAndHoldFlag
        MenuFuelFactors.Visible = peakAndHoldFlag
        Menu3dLambdaCorrection.Visible = peakAndHoldFlag
        Menu3dLambdaDesired.Visible = peakAndHoldFlag
        MenuPwm.Visible = peakAndHoldFlag
        MenuAccelComp.Visible = peakAndHoldFlag

        ' The user input menu labels drop the word Fuel when only ignition is handled.
        If (ignitionOnlyFlag = True) Then
            menuUser.Text = "User Inputs Modify Ignition"
            menuUserCut.Text = "User Inputs Cut Ignition"
        Else
            menuUser.Text = "User Inputs Modify Fuel/Ignition"
            menuUserCut.Text = "User Inputs Cut Fuel/Ignition"
        End If

    End Sub

    Private Sub menuUserData_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuUserData.Click
        Call OpenDataUser()
    End Sub

    Private Sub menuSetupUserSensors_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuSetupUserSensors.Click
        Call OpenDataAcquisitionSetup()
    End Sub

    Private Sub menuDataAcqChannel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuDataAcqChannel.Click
        Call OpenDataAcquisitionChannel()
    End Sub

    Private Sub menuDataAcq_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuDataAcq.Click
        Call OpenDataAcquisition()
    End Sub

    Private Sub MenuUserData1_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Call OpenDataUser()
    End Sub

    Private Sub menuPeakAndHold_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuPeakAndHold.Click
        Call OpenPeakAndHold()

    End Sub

    ''' <summary>
    ''' basicModeFlag is tested after frmPassword1 has closed and been disposed. OpenBasic runs only
    ''' when the flag is True at that point.
    ''' </summary>
    Private Sub menuBasic_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuBasic.Click
        Call CheckDataChanged()     'make sure that we don't overwrite data

        ' check superIserFlag password
        frmPassword1.ShowDialog(Me)
        frmPassword1.Dispose()

        If (basicModeFlag = True) Then
            Call OpenBasic()

        End If

    End Sub

    ''' <summary>
    ''' With myFlag True, basic mode is entered: the ECU basic mode flag is set, advanced windows
    ''' are hidden, and the listed menus and buttons are disabled. With myFlag False, basic mode is
    ''' left: the flag, the rev limit bump and entries 0 to 2 of both offset arrays are zeroed,
    ''' frmBasic is hidden, and the items are enabled again. menuFlag is always the opposite of
    ''' myFlag.
    ''' </summary>
    Sub SetupBasicMode(ByVal myFlag As Boolean)
        ' setup menu for basic mode        

        Dim menuFlag As Boolean

        If (myFlag = True) Then             'INIT basic mode
            engineData.basicModeEnable = 1
            menuFlag = False

            ' Advanced windows are hidden only on entering basic mode. Leaving it reopens none of
            ' them.
            Call closeAdvancedWindows()

        Else                                'leave basic mode
            menuFlag = True
            engineData.basicModeEnable = 0
            engineData.basicModeRevLimitBump = 0

            engineData.basicModeFuelArray(0) = 0          'fuel offset curves
            engineData.basicModeFuelArray(1) = 0
            engineData.basicModeFuelArray(2) = 0

            engineData.basicModeIgnitionArray(0) = 0      'ignition offset curves
            engineData.basicModeIgnitionArray(1) = 0
            engineData.basicModeIgnitionArray(2) = 0

            frmBasic.Visible = False
            saveWindow(36).open = False

        End If

        OpenToolStripMenuItem.Enabled = menuFlag    'load menu
        OpenFuelMenu.Enabled = menuFlag
        OpenIgnitionMenu.Enabled = menuFlag
        ImportFuelMenu.Enabled = menuFlag
        ImportIgnitionMenu.Enabled = menuFlag

        ExportFuelMenu.Enabled = menuFlag   'save menu
        ExportIgnitionMenu.Enabled = menuFlag
        SaveToolStripMenuItem.Enabled = menuFlag
        SaveToolStripButton.Enabled = menuFlag
        SaveAsToolStripMenuItem.Enabled = menuFlag

        MenuSetupTables.Enabled = menuFlag  'setup menu
        MenuSetup.Enabled = menuFlag
        menuDataAcq.Enabled = menuFlag

        MenuFuel.Enabled = menuFlag         'basic menu
        MenuIgnition.Enabled = menuFlag
        MenuDesiredLambda.Enabled = menuFlag
        MenuLambdaControl.Enabled = menuFlag
        menuUserCut.Enabled = menuFlag


        Menu3dFuel.Enabled = menuFlag       'graph menu
        Menu3dIgnition.Enabled = menuFlag
        Menu3dLambdaDesired.Enabled = menuFlag
        Menu3dLambdaCorrection.Enabled = menuFlag
        MenuAWBcomp.Enabled = menuFlag
        MenuCylinderComp.Enabled = menuFlag


        MenuDigitalInputs.Enabled = menuFlag    'data menu
        MenuDigitalOutputs.Enabled = menuFlag
        menuDigitalNames.Enabled = menuFlag
        MenuFuelFactors.Enabled = menuFlag
        MenuIac.Enabled = menuFlag
        MenuIgnitionFactor.Enabled = menuFlag
        MenuLambdaArray.Enabled = menuFlag
        MenuLambdaControl.Enabled = menuFlag
        MenuPassword.Enabled = menuFlag
        MenuRealTimePlot.Enabled = menuFlag
        MenuAccelComp.Enabled = menuFlag
        MenuSaveEcuData.Enabled = menuFlag
        MenuSystemColors.Enabled = menuFlag

        menu2DGraph.Enabled = menuFlag          'graph menu
        menu3dGraph.Enabled = menuFlag

        menuTractionControl.Enabled = menuFlag
        MenuLambdaControl.Enabled = menuFlag
        menuPeakAndHold.Enabled = menuFlag
        MenuSetupSensors.Enabled = menuFlag
        menuUserData.Enabled = menuFlag
        menuSetupUserSensors.Enabled = menuFlag
        menuFuelAngle.Enabled = menuFlag

        menuAFcomp.Enabled = menuFlag           'data menu
        menuAIcomp.Enabled = menuFlag
        menuCFcomp.Enabled = menuFlag
        menuCIcomp.Enabled = menuFlag
        menuPwm1.Enabled = menuFlag
        menuPwm2.Enabled = menuFlag
        menuPwm3.Enabled = menuFlag
        menuPwm4.Enabled = menuFlag
        menuPwm5.Enabled = menuFlag
        menuPwm6.Enabled = menuFlag
        menuPwm7.Enabled = menuFlag
        menuPwm8.Enabled = menuFlag
        MenuPwm.Enabled = menuFlag
        menuEcuNotes.Enabled = menuFlag
        menuSecondaryTables.Enabled = menuFlag
        menuDataAcqChannel.Enabled = menuFlag

        ExportMenuItem.Enabled = menuFlag       'import/export menu
        ImportMenuItem.Enabled = menuFlag

        ExportDesiredLambdaMenu.Enabled = menuFlag   'lambda menu
        ImportDesiredLambdaMenu.Enabled = menuFlag

        MenuData.Enabled = menuFlag             'firmware menu
        UpdateFirmware.Enabled = menuFlag
        ResetEepromMenu.Enabled = menuFlag
        menuCloseAllWindows.Enabled = menuFlag
        menuResetWindowPositions.Enabled = menuFlag
        menuEthernetSetup.Enabled = menuFlag

        OpenToolStripButton.Enabled = menuFlag  'buttons
        PrintToolStripButton.Enabled = menuFlag
        FuelButton.Enabled = menuFlag
        IgnitionButton.Enabled = menuFlag
        SaveButton.Enabled = menuFlag
        ToolStripButton1.Enabled = menuFlag

        ' setupFeatures runs after the blanket enables above, so any value it sets takes
        ' precedence.
        Call setupFeatures()

    End Sub

    ''' <summary>
    ''' Each advanced window is hidden rather than closed, so its form object is not disposed. The
    ''' loop runs from 0 to UBound inclusive and so covers every element of frmUserArray.
    ''' </summary>
    Sub closeAdvancedWindows()

        frmFuelGrid.Visible = False
        frmIgnitionGrid.Visible = False
        frmSetup.Visible = False
        frmComp.Visible = False
        frmAccel.Visible = False
        frmCylinderIgnition.Visible = False
        frmCylinderFuel.Visible = False
        frmAnalog1.Visible = False
        frmTables.Visible = False
        frmDigitalInput.Visible = False
        frmDigitalOutput.Visible = False
        frmDigitalNames.Visible = False
        frm3DFuelPlot.Visible = False
        frm3DIgnitionPlot.Visible = False
        frm3DLambdaCorrection.Visible = False
        frm3DLambdaDesired.Visible = False
        frmFuelFactors.Visible = False
        frmIgnitionFactors.Visible = False
        frmDataAcquisition.Visible = False
        frmIac.Visible = False
        frmKnock.Visible = False
        frmStart.Visible = False
        frmLambda.Visible = False
        frmDesiredLambdaGrid.Visible = False
        frmLambdaArray.Visible = False
        frmSensor.Visible = False
        frmDataUser.Visible = False
        frmSetupUserData.Visible = False
        frmPeakAndHold.Visible = False
        frm2dGraph.Visible = False
        frm3dGraph.Visible = False

        Dim i As Integer

        For i = 0 To UBound(frmUserArray)
            frmUserArray(i).Visible = False
        Next

    End Sub
#End Region

#Region "Update PWM/User Menu"

    ''' <summary>
    ''' The menu item for output n is labelled from digitalOutputName(n - 1) with surrounding spaces
    ''' trimmed. A name "Fan" on output 0 gives "Digital Output #1 (Fan) - PWM Table".
    ''' </summary>
    Sub updatePwmMenu()
        ' This updates the PWM Forms local names with the names from the digital outputs

        menuPwm1.Text = "Digital Output #1 (" & Trim(engineData.digitalOutputName(0).nameString) & ") - PWM Table"
        menuPwm2.Text = "Digital Output #2 (" & Trim(engineData.digitalOutputName(1).nameString) & ") - PWM Table"
        menuPwm3.Text = "Digital Output #3 (" & Trim(engineData.digitalOutputName(2).nameString) & ") - PWM Table"
        menuPwm4.Text = "Digital Output #4 (" & Trim(engineData.digitalOutputName(3).nameString) & ") - PWM Table"
        menuPwm5.Text = "Digital Output #5 (" & Trim(engineData.digitalOutputName(4).nameString) & ") - PWM Table"
        menuPwm6.Text = "Digital Output #6 (" & Trim(engineData.digitalOutputName(5).nameString) & ") - PWM Table"
        menuPwm7.Text = "Digital Output #7 (" & Trim(engineData.digitalOutputName(6).nameString) & ") - PWM Table"
        menuPwm8.Text = "Digital Output #8 (" & Trim(engineData.digitalOutputName(7).nameString) & ") - PWM Table"

    End Sub

    ''' <summary>
    ''' Each PWM menu item passes a zero-based output index: menuPwm1 opens output 0 and menuPwm8
    ''' opens output 7.
    ''' </summary>
    Private Sub menuPwm1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuPwm1.Click
        Call OpenPwm(0)
    End Sub

    Private Sub menuPwm2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuPwm2.Click
        Call OpenPwm(1)
    End Sub

    Private Sub menuPwm3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuPwm3.Click
        Call OpenPwm(2)
    End Sub

    Private Sub menuPwm4_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuPwm4.Click
        Call OpenPwm(3)
    End Sub

    Private Sub menuPwm5_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuPwm5.Click
        Call OpenPwm(4)
    End Sub

    Private Sub menuPwm6_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuPwm6.Click
        Call OpenPwm(5)
    End Sub

    Private Sub menuPwm7_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuPwm7.Click
        Call OpenPwm(6)
    End Sub

    Private Sub menuPwm8_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuPwm8.Click
        Call OpenPwm(7)
    End Sub

    ''' <summary>
    ''' index selects the frmUserArray element. SetupWindow prepares that window and BringToFront
    ''' raises it above the other windows.
    ''' </summary>
    Sub openUser(ByVal index As Byte)
        frmUserArray(index).SetupWindow()
        frmUserArray(index).BringToFront()
    End Sub

    ''' <summary>
    ''' Opens the PWM table window only when output index is either off or already a PWM table
    ''' output. Otherwise, with checkFlag True the window is hidden without a message. With
    ''' checkFlag False the user is told the channel is in use; for index 2 the message names
    ''' Digital Output #3.
    ''' </summary>
    Sub OpenPwm(ByVal index As Byte, Optional ByVal checkFlag As Boolean = False)

        Dim edFlag As Boolean

        edFlag = ((engineData.digitalOutputType(index) = DIGITAL_OUTPUT_TYPE_OFF) Or _
            (engineData.digitalOutputType(index) = DIGITAL_OUTPUT_TYPE_TABLE_PWM))

        If (edFlag = True) Then
            frmPwmArray(index).SetupWindow()
            frmPwmArray(index).BringToFront()

        ElseIf (checkFlag = True) Then
            frmPwmArray(index).Visible = False

        Else
            Dim myMessage As String
            myMessage = "Digital Output #" & CStr(index + 1) & " is currently defined " & _
                        "for another use. Please select a different channel."

            myMsgBox(myMessage, myMsgBoxType.Ok)
        End If


    End Sub
#End Region

#Region "Update CompA AND CompB"
    ''' <summary>
    ''' Only visible frmCompArray windows have their colors reset; hidden ones are skipped.
    ''' </summary>
    Sub updateCompAColors()
        Dim i As Integer

        For i = 0 To UBound(frmCompArray)
            If (frmCompArray(i).Visible = True) Then frmCompArray(i).resetColor()
        Next

    End Sub

    ''' <summary>
    ''' index selects the frmCompBArray element, which is prepared with SetupWindow and then brought
    ''' to the front.
    ''' </summary>
    Sub OpenCompB(ByVal index)
        frmCompBArray(index).SetupWindow()
        frmCompBArray(index).BringToFront()

    End Sub

    ''' <summary>
    ''' Takes the same steps as OpenCompB, but on frmCompArray.
    ''' </summary>
    Sub OpenCompA(ByVal index)
        frmCompArray(index).SetupWindow()
        frmCompArray(index).BringToFront()

    End Sub
#End Region

#Region "Menu: Reset Window Positions"

    Private Sub menuResetWindowPositions_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuResetWindowPositions.Click
        Call ResetWindowPositions()
    End Sub

#End Region

#Region "Menu: Close All"

    ''' <summary>
    ''' Closes all windows, then marks saveWindow entries 0 to 88 closed with a Normal window state.
    ''' Once those entries are cleared, frmMain_Resize no longer reshows the 3D plots when the main
    ''' window is restored.
    ''' </summary>
    Private Sub menuCloseAllWindows_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuCloseAllWindows.Click
        Dim myIndex As Integer

        Call CloseAllWindows()

        For myIndex = 0 To 88
            saveWindow(myIndex).open = False
            saveWindow(myIndex).windowState = FormWindowState.Normal
        Next

    End Sub
#End Region

#Region "Menu: ECU Notes"
    Private Sub menuEcuNotes_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuEcuNotes.Click

        Call OpenNotes()
    End Sub
#End Region

    Private Sub ToolStripButton1_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Call SaveToEcu()
    End Sub

#Region "Main Window: Resize"
    Private Sub frmMain_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Keeps ToolStrip3 flush with the right edge. With a client width of 1000 and a strip
        ' width of 200, Left becomes 800.
        ToolStrip3.Left = ClientSize.Width - ToolStrip3.Width     'keep the toolbar to the right

        ' Minimizing hides the five 3D plot windows. In any other window state, each plot whose
        ' saveWindow entry is marked open is shown again, unless setupFlag is True.
        If (WindowState = FormWindowState.Minimized) Then
            frm3DFuelPlot.Visible = False
            frm3DIgnitionPlot.Visible = False
            frm3DLambdaCorrection.Visible = False
            frm3DLambdaDesired.Visible = False
            frm3dGraph.Visible = False

        Else
            If (setupFlag = False) Then
                If (saveWindow(5).open = True) Then frm3DFuelPlot.Visible = True
                If (saveWindow(6).open = True) Then frm3DIgnitionPlot.Visible = True
                If (saveWindow(29).open = True) Then frm3DLambdaCorrection.Visible = True
                If (saveWindow(28).open = True) Then frm3DLambdaDesired.Visible = True
                If (saveWindow(57).open = True) Then frm3dGraph.Visible = True
            End If
        End If
    End Sub

#End Region

#Region "Form Events"


    ''' <summary>
    ''' Routes clicks on ToolStripButton1 to SaveToEcu.
    ''' </summary>
    Private Sub ToolStripButton1_Click_1(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripButton1.Click
        Call SaveToEcu()
    End Sub

#End Region

#Region "COMP A Menu"
    ''' <summary>
    ''' The comp A items map to frmCompArray indices 0 to 3 in the order AF, CF, AI, CI.
    ''' </summary>
    Private Sub menuAFcomp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuAFcomp.Click
        OpenCompA(0)
    End Sub

    Private Sub menuCFcomp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuCFcomp.Click
        OpenCompA(1)
    End Sub

    Private Sub menuAIcomp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuAIcomp.Click
        OpenCompA(2)
    End Sub

    Private Sub menuCIcomp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuCIcomp.Click
        OpenCompA(3)
    End Sub
#End Region

#Region "Menu: Export/Import CSV"
    ''' <summary>
    ''' The export and import items for the same table pass the same index. A file written by one
    ''' therefore carries the axes the other checks.
    ''' </summary>
    Private Sub ExportFuelMenu_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ExportFuelMenu.Click
        ExportCsvFile(1)
    End Sub
    Private Sub ExportIgnitionMenu_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ExportIgnitionMenu.Click
        ExportCsvFile(2)
    End Sub
    Private Sub ExportDesiredLambdaMenu_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ExportDesiredLambdaMenu.Click
        ExportCsvFile(3)
    End Sub
    Private Sub ImportFuelMenu_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ImportFuelMenu.Click
        ImportCsvFile(1)
    End Sub
    Private Sub ImportIgnitionMenu_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ImportIgnitionMenu.Click
        ImportCsvFile(2)
    End Sub
    Private Sub ImportDesiredLambdaMenu_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ImportDesiredLambdaMenu.Click
        ImportCsvFile(3)
    End Sub

    ''' <summary>
    ''' The index picks the table as in SendDataToECU: 1 fuel, 2 ignition, 3 desired lambda. The
    ''' file holds the table in its user units as the grid shows it: a header row of the rpm
    ''' labels, then one row per load point led by its load label.
    ''' </summary>
    Private Sub ExportCsvFile(ByVal index As Integer)
        Dim fd As SaveFileDialog = New SaveFileDialog()
        Dim myString As String
        Dim row, col As Integer

        ' Export is refused while the secondary tables are in use, so only the primary tables are
        ' written.
        If usingSecondaryTablesFlag Then
            myMsgBox("Please Change to the Primary Tables before you export a table!", myMsgBoxType.Ok)
        Else
            fd.InitialDirectory = directoryForCsv
            fd.Filter = "csv Files (*.csv)|*.csv|All Files (*.*)|*.*"
            fd.DefaultExt = "csv"

            If fd.ShowDialog(Me) = DialogResult.OK Then
                ' The chosen folder is remembered in directoryForCsv, and the import dialog starts
                ' there as well.
                directoryForCsv = System.IO.Path.GetDirectoryName(fd.FileName)
                ' Using closes the writer even if a write throws, so the file is not left open.
                Using sw As New System.IO.StreamWriter(fd.FileName)
                    ' The header starts with an empty cell above the column of load labels. Rpm
                    ' labels "500" and "1000" give ",500,1000".
                    sw.WriteLine("," & String.Join(",", arrayData.rpmLabels))
                    ' Both loops include their upper bound, so the file holds loadPoints + 1 rows
                    ' of rpmPoints + 1 values each. raw is indexed column first, with rpm before
                    ' load. An index other than 1 to 3 writes rows that hold only their load
                    ' labels.
                    For row = 0 To arrayData.loadPoints
                        myString = arrayData.loadLabels(row)
                        For col = 0 To arrayData.rpmPoints
                            Select Case index
                                Case 1
                                    ' Each raw ECU value is converted to user units and formatted
                                    ' with the table's own format string under the current
                                    ' culture.
                                    myString &= "," & EcuUnitsToFuelTime(arrayData.fuel.raw(col, row)).ToString(arrayData.fuel.format)
                                Case 2
                                    myString &= "," & EcuUnitsToIgnitionAngle(arrayData.ignition.raw(col, row)).ToString(arrayData.ignition.format)
                                Case 3
                                    myString &= "," & EcuUnitsToLambdaByte(arrayData.desiredLambda.raw(col, row)).ToString(arrayData.desiredLambda.format)
                            End Select
                        Next
                        sw.WriteLine(myString)
                    Next
                End Using
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reads a file laid out as ExportCsvFile writes it. Nothing changes unless both axes match
    ''' the current labels and every value parses. Online, the new table is sent at once.
    ''' </summary>
    Private Sub ImportCsvFile(ByVal index As Integer)
        Dim fd As OpenFileDialog = New OpenFileDialog()
        Dim lines() As String
        Dim cells() As String
        ' Visual Basic array bounds are upper bounds, so table has (rpmPoints + 1) by (loadPoints
        ' + 1) cells, the same shape the export loops write. Cells are filled here first and put
        ' into arrayData only after every row passes its checks.
        Dim table(arrayData.rpmPoints, arrayData.loadPoints) As UShort
        Dim value As Single
        Dim row, col As Integer

        If usingSecondaryTablesFlag Then
            myMsgBox("Please Change to the Primary Tables before you import a table!", myMsgBoxType.Ok)
            Exit Sub
        End If
        fd.InitialDirectory = directoryForCsv
        fd.Filter = "csv Files (*.csv)|*.csv|All Files (*.*)|*.*"
        If fd.ShowDialog(Me) <> DialogResult.OK Then Exit Sub

        directoryForCsv = System.IO.Path.GetDirectoryName(fd.FileName)
        ' ReadAllLines splits on CR, LF or CRLF, so a file with any of these line endings yields
        ' the same lines.
        lines = System.IO.File.ReadAllLines(fd.FileName)
        ' A valid file has the header plus loadPoints + 1 rows, so it needs at least loadPoints +
        ' 2 lines; any lines after those are ignored. The header must equal the exported header
        ' exactly, so quoted labels or added spaces fail this check.
        If lines.Length < arrayData.loadPoints + 2 OrElse lines(0) <> "," & String.Join(",", arrayData.rpmLabels) Then
            myMsgBox("The rpm axis of this file does not match the table!", myMsgBoxType.Ok)
            Exit Sub
        End If

        For row = 0 To arrayData.loadPoints
            ' Each row needs its load label plus rpmPoints + 1 values. With rpmPoints at 15, that
            ' is 17 cells.
            cells = lines(row + 1).Split(","c)
            If cells.Length <> arrayData.rpmPoints + 2 OrElse cells(0) <> arrayData.loadLabels(row) Then
                myMsgBox("The load axis of this file does not match the table!", myMsgBoxType.Ok)
                Exit Sub
            End If
            For col = 0 To arrayData.rpmPoints
                ' Single.TryParse reads with the current culture. The first cell that fails to
                ' parse ends the import and leaves the live table unchanged.
                If Not Single.TryParse(cells(col + 1), value) Then
                    myMsgBox("Bad value at load " & cells(0) & ", rpm " & arrayData.rpmLabels(col) & "!", myMsgBoxType.Ok)
                    Exit Sub
                End If
                Select Case index
                    Case 1
                        table(col, row) = FuelTimeToEcuUnits(value)
                    Case 2
                        table(col, row) = IgnitionAngleToEcuUnits(value)
                    Case 3
                        table(col, row) = LambdaByteToEcuUnits(value)
                End Select
            Next
        Next

        ' Only at this point does the chosen table change: raw is replaced by the new array, an
        ' open grid reloads it, and when the ECU is online the table is sent to it.
        Select Case index
            Case 1
                arrayData.fuel.raw = table
                If frmFuelGrid.Visible Then frmFuelGrid.LoadData()
            Case 2
                arrayData.ignition.raw = table
                If frmIgnitionGrid.Visible Then frmIgnitionGrid.LoadData()
            Case 3
                arrayData.desiredLambda.raw = table
                If frmDesiredLambdaGrid.Visible Then frmDesiredLambdaGrid.LoadData()
        End Select
        If ecuOnline Then SendDataToECU(index)
    End Sub
#End Region

#Region "Menu: Password Protect ECU"
    ''' <summary>
    ''' GetEcuData calls this when the ECU holds a password. frmGetPassword leaves what was typed
    ''' in passwordGuessArray, and only an exact match with passwordArray gives True.
    ''' </summary>
    Public Function AskForPassword() As Boolean
        ' getPasswordText supplies the prompt that frmGetPassword shows.
        getPasswordText = "This ECU is Password Protected!"
        frmGetPassword.ShowDialog(Me)
        ' The dialog is disposed once it closes, and the typed bytes are then read from arrayData
        ' rather than from the form.
        frmGetPassword.Dispose()

        ' SequenceEqual is True only when both arrays have the same length and every byte matches
        ' in order.
        Return System.Linq.Enumerable.SequenceEqual(arrayData.passwordGuessArray, arrayData.passwordArray)
    End Function

    ''' <summary>
    ''' The new password is asked for twice and kept only when both entries are the same. A blank
    ''' entry is stored as eight spaces, which the ECU takes as no password.
    ''' </summary>
    Private Sub MenuPassword_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuPassword.Click
        Dim firstEntry() As Byte

        getPasswordText = "Enter the new ECU password (blank for none):"
        frmGetPassword.ShowDialog(Me)
        ' passwordGuessArray is read into firstEntry between the two prompts. The check below
        ' compares it with the array as it stands after the second prompt.
        firstEntry = arrayData.passwordGuessArray
        frmGetPassword.Dispose()

        getPasswordText = "Enter the new ECU password again to confirm:"
        frmGetPassword.ShowDialog(Me)
        frmGetPassword.Dispose()

        If System.Linq.Enumerable.SequenceEqual(firstEntry, arrayData.passwordGuessArray) Then
            ' passwordArray changes before the write is attempted, so AskForPassword compares
            ' against the new password even when WriteExtraArray reports a failure.
            arrayData.passwordArray = arrayData.passwordGuessArray
            ' Bytes 635 to 650 of the extra array hold the password.
            If Not frmEthernet.WriteExtraArray(635, 650) Then myMsgBox("Data Write Error!", myMsgBoxType.Critical)
        Else
            myMsgBox("Passwords not the same!", myMsgBoxType.Ok)
        End If
    End Sub
#End Region

End Class
