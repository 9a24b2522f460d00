' The frmMain partial class holds the menu and toolbar handlers of the main MDI window. Most
' handlers only forward to open routines elsewhere in the class. A few do their own work: closing
' the child window that has focus and clearing its saved open state, toggling the data expander,
' capturing the window to the clipboard and printing that bitmap, and rebooting the ECU and then
' searching for it again. Menu captions and visibility come from engineData user channels and from
' the myFeatures entry chosen by myFeaturesIndex, while windowWithFocus is the shared state that
' closing and the gradient toolbar dispatch on. Printing draws bmpScreen, so a clipboard copy must
' come first.
Option Strict Off
Option Explicit On
#Const DEBUG = True

Imports System.Net.Sockets
Imports System.IO


Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' SetupWindow runs before the form is made visible, so the window shows current contents;
    ''' BringToFront then lifts it above other MDI children even if it was already open.
    ''' </summary>
    Private Sub openExtra()
        frmExtra.SetupWindow()
        frmExtra.Visible = True
        frmExtra.BringToFront()
    End Sub

    Private Sub menuExtra_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuExtra.Click
        openExtra()
    End Sub

    Private Sub menuFuelAngle_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuFuelAngle.Click
        OpenFuelAngle()
    End Sub


    Private Sub menuWireDiagram_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuWireDiagram.Click
        OpenBrowserWireDiagram()
    End Sub

    Private Sub menuTest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuTest.Click

        ' The password form is shown modally with the main window as owner, so the main window
        ' stays blocked until it closes.
        frmPassword2.ShowDialog(Me)


    End Sub

    Private Sub menuTractionControl_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuTractionControl.Click
        OpenTractionControl()
    End Sub


    Private Sub ResetEepromMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ResetEepromMenu.Click
        ' After the modal dialog closes, the default instance is disposed, so the next use of
        ' frmReset builds a fresh form instead of reusing the old field values.
        frmReset.ShowDialog(Me)
        frmReset.Dispose()
    End Sub

    Private Sub menuSecondaryTables_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuSecondaryTables.Click
        OpenSecondaryTables()
    End Sub

    ''' <summary>
    ''' Whether help can open depends on helpFileExists, which SetupHelp fills once. If the file is
    ''' missing, the message shows the full path that was expected. For super users, the topic id
    ''' replaces the main window caption, so the id of any window's help can be read off after
    ''' pressing F1.
    ''' </summary>
    Public Sub displayHelp(ByVal topicIdString As String)
        Dim message As String
        If helpFileExists = True Then
            ' The string is passed as a CHM topic id, so it must be the numeric id that was stored
            ' with SetHelpString.
            Help.ShowHelp(Me, myHelp.HelpNamespace, HelpNavigator.TopicId, topicIdString)
        Else
            message = "Help File Not Found!" + vbNewLine + myHelp.HelpNamespace
            myMsgBox(message, myMsgBoxType.Critical)
        End If
        If superUserFlag = True Then
            Me.Text = "HelpID = " + topicIdString
        End If
    End Sub

    ''' <summary>
    ''' Points the help provider at the help file beside the program and gives the main window its
    ''' topic. The other windows set their own topics on myHelp; F1 on any of them reaches
    ''' displayHelp through MyHelpProvider.GetHelpString.
    ''' </summary>
    Private Sub SetupHelp()
        ' The help file is looked for only in startUpDirectory, not in the current working
        ' directory.
        myHelp.HelpNamespace = startUpDirectory & "\" & HELP_FILE_NAME_CHM
        ' The existence check runs only here, so a help file copied in after SetupHelp has run is
        ' not noticed until it runs again.
        helpFileExists = My.Computer.FileSystem.FileExists(myHelp.HelpNamespace)
        ' HelpProvider stores help strings, so the numeric topic is turned into text here;
        ' MyHelpProvider hands that text back to displayHelp unchanged.
        myHelp.SetHelpString(Me, CStr(TOPIC_MAIN_MENU))
    End Sub

    Private Sub menuSystemInfo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuSystemInfo.Click
        ' Setting MdiParent before Show makes the system info form open inside the main window
        ' rather than as a separate top-level window.
        frmSystem.MdiParent = Me
        frmSystem.Show()
        frmSystem.BringToFront()
    End Sub
    Private Sub menu2DGraph_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menu2DGraph.Click
        Open2dGraph()
    End Sub
    Private Sub menu3dGraph_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menu3dGraph.Click
        Open3dGraph()
    End Sub


    Private Sub menuEthernetSetup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuEthernetSetup.Click
        OpenEthernetSetup()
    End Sub
    Private Sub menuMapCompFuel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        openCompMap()
    End Sub
    ''' <summary>
    ''' The argument to openUser is the zero-based user slot, the same index that getUserText and
    ''' setupMenus use for menuUser0 through menuUser7.
    ''' </summary>
    Private Sub menuUser0_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuUser0.Click
        openUser(0)
    End Sub
    Private Sub menuUser1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuUser1.Click
        openUser(1)
    End Sub
    Private Sub menuUser2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuUser2.Click
        openUser(2)
    End Sub

    Private Sub menuUser3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuUser3.Click
        openUser(3)
    End Sub
    Private Sub menuUser4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuUser4.Click
        openUser(4)
    End Sub
    Private Sub menuUser5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuUser5.Click
        openUser(5)
    End Sub
    Private Sub menuUser6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuUser6.Click
        openUser(6)
    End Sub
    Private Sub menuUser7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuUser7.Click
        openUser(7)
    End Sub
    Private Sub menuUserCut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuUserCut.Click
        OpenAnalog1()
    End Sub

    Private Sub menuSetupLight_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuSetupLight.Click
        OpenLight()
    End Sub

    Private Sub menuCylinderCompFuel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuCylinderCompFuel.Click
        OpenCylinderFuel()
    End Sub

    ''' <summary>
    ''' Captions are read from engineData at the time of the call and do not update on their own, so
    ''' this must run again after the user channel settings change.
    ''' </summary>
    Public Sub setupMenus()
        ' The data acquisition channel menu is hidden whatever the features or data say.
        menuDataAcqChannel.Visible = False
        menuUser0.Text = getUserText(0)
        menuUser1.Text = getUserText(1)
        menuUser2.Text = getUserText(2)
        menuUser3.Text = getUserText(3)
        menuUser4.Text = getUserText(4)
        menuUser5.Text = getUserText(5)
        menuUser6.Text = getUserText(6)
        menuUser7.Text = getUserText(7)

        ' The PWM menu entries are refreshed through updatePwmMenu together with the user
        ' captions.
        updatePwmMenu()


    End Sub

    ''' <summary>
    ''' The caption has three forms. A slot with USER_CHANNEL_NONE shows only its number, for
    ''' example index 2 gives "Not Defined - U3: ". Otherwise any type other than
    ''' USER_TYPE_MODIFY_FUEL is labelled as ignition, and the trimmed name is appended, for example
    ''' index 0 of fuel type named " Boost " gives "Fuel Compensation - U1: Boost".
    ''' </summary>
    Private Function getUserText(ByVal index As Byte) As String


        If engineData.user(index).channel = USER_CHANNEL_NONE Then
            ' The displayed number is one-based, so index 0 through 7 appears as U1 through U8.
            getUserText = "Not Defined - U" + CStr(index + 1) + ": "
        Else
            If engineData.user(index).type = USER_TYPE_MODIFY_FUEL Then
                getUserText = "Fuel Compensation - U" + CStr(index + 1) + ": "
            Else
                getUserText = "Ignition Compensation - U" + CStr(index + 1) + ": "
            End If
            getUserText = getUserText + Trim(engineData.user(index).nameString)
        End If

    End Function

    ''' <summary>
    ''' Windows are hidden rather than closed, so each form keeps its state and can be shown again
    ''' by its open routine. The focused window id selects which form to hide, and after a match the
    ''' window is recorded as not open in saveWindow.
    ''' </summary>
    Public Sub closeCurrentWindow()
        Dim currentWindow As Integer
        Dim displayFlag As Boolean
        ' windowWithFocus is copied once, so the whole method acts on the window that had focus
        ' when it was called.
        currentWindow = windowWithFocus
        displayFlag = True
        Select Case currentWindow
            Case FUEL_GRID
                frmFuelGrid.Visible = False
            Case DATA_DISPLAY
                frmData.Visible = False
            Case IGNITION_GRID
                frmIgnitionGrid.Visible = False
            Case PLOT_DISPLAY
                frmRealTimePlot.Visible = False
            Case SETUP_DISPLAY
                frmSetup.Visible = False
            Case COMP_DISPLAY
                frmComp.Visible = False
            Case ACCEL_DISPLAY
                frmAccel.Visible = False
            Case CANBUS_WINDOW
                frmCanBus.Visible = False
            Case TRIGGER_WINDOW
                frmTriggerDiagnostics.Visible = False
            Case CYLINDER_IGNITION_WINDOW
                frmCylinderIgnition.Visible = False
            Case CYLINDER_FUEL_WINDOW
                frmCylinderFuel.Visible = False
            Case ANALOG1_WINDOW
                frmAnalog1.Visible = False
            Case TABLE_WINDOW
                frmTables.Visible = False
            Case DIGITAL_INPUT_WINDOW
                frmDigitalInput.Visible = False
            Case DIGITAL_OUTPUT_WINDOW
                frmDigitalOutput.Visible = False
            Case OUTPUT_DIAGNOSTICS_WINDOW
                frmOutputDiagnostics.Visible = False
            Case DIGITAL_NAMES_WINDOW
                frmDigitalNames.Visible = False
            Case FUEL_3D_WINDOW
                frm3DFuelPlot.Visible = False
            Case IGNITION_3D_WINDOW
                frm3DIgnitionPlot.Visible = False
            Case LAMBDA_CORRECTION_3D_WINDOW
                frm3DLambdaCorrection.Visible = False
            Case LAMBDA_DESIRED_3D_WINDOW
                frm3DLambdaDesired.Visible = False
            Case FUEL_FACTORS
                frmFuelFactors.Visible = False
            Case IGNITION_FACTORS
                frmIgnitionFactors.Visible = False
            Case STATUS_WINDOW
                frmStatus.Visible = False
            Case STATUS1_WINDOW
                frmStatus1.Visible = False
            Case DATA_ACQ_WINDOW
                frmDataAcquisition.Visible = False
            Case INPUT_DIAGNOSTIC_WINDOW
                frmInputDiagnostics.Visible = False
            Case IAC_WINDOW
                frmIac.Visible = False
            Case KNOCK_WINDOW
                frmKnock.Visible = False
            Case START_WINDOW
                frmStart.Visible = False
            Case YFZ_WINDOW
                frmYfz.Visible = False
            Case LAMBDA_MANUAL_WINDOW
                frmLambda.Visible = False
            Case LAMBDA_DESIRED_GRID
                frmDesiredLambdaGrid.Visible = False
            Case LAMBDA_ARRAY_WINDOW
                frmLambdaArray.Visible = False
            Case SENSOR_DISPLAY
                frmSensor.Visible = False
            Case DATA_USER_WINDOW
                frmDataUser.Visible = False
            Case SETUP_USER_WINDOW
                frmSetupUserData.Visible = False
            Case PEAK_HOLD_WINDOW
                frmPeakAndHold.Visible = False
            Case TABLE_0B
            Case SYSTEM_COLORS_WINDOW
                frmSystemColors.Visible = False
            Case NOTES_WINDOW
                frmNotes.Visible = False
            Case FUEL_ANGLE_WINDOW
                frmFuelAngle.Visible = False
            Case TRACTION_CONTROL_WINDOW
                frmTractionControl.Visible = False
            Case LAUNCH_CONTROL_WINDOW
                frmLaunchControl.Visible = False
            Case ANTI_LAG_WINDOW
                frmAntiLagControl.Visible = False
            Case UAV_WINDOW
                frmUav.Visible = False
            Case SECONDARY_TABLE_WINDOW
                frmSecondaryTables.Visible = False
            Case EXTRA_WINDOW
                frmExtra.Visible = False
            Case GRAPH2D_WINDOW
                frm2dGraph.Visible = False
            Case GRAPH3D_WINDOW
                frm3dGraph.Visible = False
            Case COMP_MAP_WINDOW
                frmCompMap.Visible = False
            Case LIGHT_WINDOW
                frmLight.Visible = False
            Case PWM0_WINDOW
                frmPwmArray(0).Visible = False
            Case PWM1_WINDOW
                frmPwmArray(1).Visible = False
            Case PWM2_WINDOW
                frmPwmArray(2).Visible = False
            Case PWM3_WINDOW
                frmPwmArray(3).Visible = False
            Case PWM4_WINDOW
                frmPwmArray(4).Visible = False
            Case PWM5_WINDOW
                frmPwmArray(5).Visible = False
            Case PWM6_WINDOW
                frmPwmArray(6).Visible = False
            Case PWM7_WINDOW
                frmPwmArray(7).Visible = False
            Case COMP0_WINDOW
                frmCompArray(0).Visible = False
            Case COMP1_WINDOW
                frmCompArray(1).Visible = False
            Case COMP2_WINDOW
                frmCompArray(2).Visible = False
            Case COMP3_WINDOW
                frmCompArray(3).Visible = False
            Case 83
                frmCompBArray(0).Visible = False
            Case 84
                frmCompBArray(1).Visible = False
            Case USER0_WINDOW
                frmUserArray(0).Visible = False
            Case USER1_WINDOW
                frmUserArray(1).Visible = False
            Case USER2_WINDOW
                frmUserArray(2).Visible = False
            Case USER3_WINDOW
                frmUserArray(3).Visible = False
            Case USER4_WINDOW
                frmUserArray(4).Visible = False
            Case USER5_WINDOW
                frmUserArray(5).Visible = False
            Case USER6_WINDOW
                frmUserArray(6).Visible = False
            Case USER7_WINDOW
                frmUserArray(7).Visible = False
            Case DATA_EXPANDER_WINDOW
                frmDataExpander.Visible = False
            Case DISPLAY0_WINDOW
                frmDisplayArray(0).Visible = False
            Case DISPLAY1_WINDOW
                frmDisplayArray(1).Visible = False
            Case DISPLAY2_WINDOW
                frmDisplayArray(2).Visible = False
            Case SPEED_LIMIT_WINDOW
                frmSpeedLimit.Visible = False
            Case CHARGE_TIME_WINDOW
                frmChargeTime.Visible = False
            Case SLIDER_WINDOW
                frmSlider.Visible = False
            Case DIGITAL_INPUT_MODIFY_WINDOW
                frmDigitalInputModify.Visible = False
            Case OIL_INJECT_WINDOW
                frmOilInjection.Visible = False
            ' An id of zero leaves saveWindow untouched.
            Case 0
                displayFlag = False

            Case Else
                displayFlag = False
                ' Ids with no matching case are only reported on the debug output and leave
                ' saveWindow untouched; the file's #Const DEBUG keeps this Debug.Print call
                ' compiled in.
                Debug.Print("unknown Window   " + CStr(currentWindow))

        End Select
        ' Only recognised ids reach saveWindow, so it is never indexed with zero or with an
        ' unknown id from this method.
        If displayFlag Then
            saveWindow(currentWindow).open = False
        End If

    End Sub

    Private Sub menuCloseCurrentWindow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuCloseCurrentWindow.Click
        closeCurrentWindow()
    End Sub

    Private Sub menuDebug_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuDebug.Click
        ' MdiParent is set before Show so the debug window opens as a child of the main window,
        ' and a start line is written to it straight away.
        frmDebug.MdiParent = Me
        frmDebug.Show()
        frmDebug.displayString("Debug Start", True)
    End Sub
    Private Sub menuStatus1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuStatus1.Click
        OpenStatus1()
    End Sub


    ''' <summary>
    ''' The prompt depends on the current mode, and Yes flips it while No keeps it. For example, if
    ''' the expander is enabled and the user answers No, mode stays DATA_EXPANDER_ENABLE, equals the
    ''' stored value, and nothing is written. Any stored mode other than DATA_EXPANDER_ENABLE takes
    ''' the enable prompt.
    ''' </summary>
    Private Sub menuDataExpander_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuDataExpander.Click
        Dim mode As Byte
        Dim answer As myMsgBoxAnswer

        If engineData.dataExpanderMode = DATA_EXPANDER_ENABLE Then
            answer = myMsgBox("Disable the Data Expander? ", myMsgBoxType.YesNo)
            If answer = myMsgBoxAnswer.Yes Then
                mode = DATA_EXPANDER_DISABLE
            Else
                mode = DATA_EXPANDER_ENABLE
            End If
        Else
            answer = myMsgBox("Enable the Data Expander? ", myMsgBoxType.YesNo)
            If answer = myMsgBoxAnswer.Yes Then
                mode = DATA_EXPANDER_ENABLE
            Else
                mode = DATA_EXPANDER_DISABLE
            End If
        End If

        ' WriteSetupBlock runs only when the answer really changes the mode, so cancelling causes
        ' no setup write.
        If mode <> engineData.dataExpanderMode Then
            engineData.dataExpanderMode = mode
            WriteSetupBlock()

        End If

        ' The monitor is reconfigured after every answer, changed or not.
        ConfigMonitorBasedOnHardware()

    End Sub

    Private Sub menuDataExpanderSetup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuDataExpanderSetup.Click
        OpenDataExpander()
    End Sub

    ''' <summary>
    ''' This handler serves menuDisplay0 despite its name, and opens display slot 0.
    ''' </summary>
    Private Sub menuDisplay_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuDisplay0.Click
        openDisplay(0)
    End Sub

    Private Sub menuDisplay1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuDisplay1.Click
        openDisplay(1)
    End Sub

    Private Sub menuDisplay2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuDisplay2.Click
        openDisplay(2)
    End Sub

    Private Sub menuTuningSlider_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuTuningSlider.Click
        openSlider()
    End Sub
    Private Sub menuStartingComp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuStartingComp.Click
        openStart()
    End Sub

    Private Sub menuThrottleByWire_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        openEtc()
    End Sub


    ''' <summary>
    ''' The form area is grabbed from the screen into bmpScreen. That bitmap is kept in the field so
    ''' the print handler can draw the same picture later.
    ''' </summary>
    Private Sub menuCopyToClipboard_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuCopyToClipboard.Click
        Dim areaGraphics As Graphics
        Dim Area As Rectangle

        ' Pending window messages are processed first, so paint work still queued after the menu
        ' click runs before the screen is captured.
        Application.DoEvents()
        Area.Width = Me.Width
        Area.Height = Me.Height
        Area.X = Me.Top
        Area.Y = Me.Left
        ' The bitmap is sized to the whole form, including its border and caption, with 32 bits
        ' per pixel.
        bmpScreen = New System.Drawing.Bitmap(Area.Width, Area.Height, Imaging.PixelFormat.Format32bppArgb)

        areaGraphics = Graphics.FromImage(bmpScreen)
        areaGraphics.CopyFromScreen(Area.Top, Area.Left, 0, 0, Area.Size, CopyPixelOperation.SourceCopy)

        ' The clipboard receives the bitmap, and the same object stays in bmpScreen for printing.
        My.Computer.Clipboard.SetImage(bmpScreen)
        myMsgBox("Display copied to the clipboard.", myMsgBoxType.Ok)

    End Sub


    Private Sub menuPrintClipBoard_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuPrintClipBoard.Click

        ' The dialog is bound to PrintDocument1 so the printer chosen in it is the one Print uses;
        ' Print raises PrintPage for each page.
        PrintDialog1.Document = PrintDocument1
        If PrintDialog1.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            PrintDocument1.Print()
        End If

    End Sub

    Private Sub printDocument1_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles PrintDocument1.PrintPage
        ' The captured bitmap is drawn unscaled at the page origin. HasMorePages is left at its
        ' default, so the job is a single page. It depends on bmpScreen having been filled by a
        ' clipboard copy first.
        e.Graphics.DrawImage(bmpScreen, 0, 0)

    End Sub

    Private Sub menuHelpChm_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuHelpChm.Click
        ' The topic is converted to Integer and then implicitly to the String parameter, which
        ' Option Strict Off permits.
        displayHelp(CInt(TOPIC_MAIN_MENU))

    End Sub


    Private Sub menuCanBus_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuCanBus.Click
        openCanBus()
    End Sub
    Private Sub menuLaunchControl_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuLaunchControl.Click
        openLaunchControl()
    End Sub
    Private Sub menuAntiLagControl_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuAntiLagControl.Click
        openAntiLagControl()
    End Sub
    Private Sub menuUav_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuUav.Click
        openUav()

    End Sub

    ' This function sets up the visible elements in the form
    Private Sub setupFeatures()
        ' The selected feature set is read once into index and used for every menu below.
        Dim index As Byte = myFeaturesIndex

        ' The menu names are one-based while the feature flags are zero-based, so menuPwm1 follows
        ' digitalOut(0) and menuPwm8 follows digitalOut(7).
        menuPwm1.Visible = myFeatures(index).digitalOut(0)
        menuPwm2.Visible = myFeatures(index).digitalOut(1)
        menuPwm3.Visible = myFeatures(index).digitalOut(2)
        menuPwm4.Visible = myFeatures(index).digitalOut(3)
        menuPwm5.Visible = myFeatures(index).digitalOut(4)
        menuPwm6.Visible = myFeatures(index).digitalOut(5)
        menuPwm7.Visible = myFeatures(index).digitalOut(6)
        menuPwm8.Visible = myFeatures(index).digitalOut(7)

        ' In ignition-only mode the PWM menu is hidden even when the feature set allows PWM
        ' outputs.
        If ignitionOnlyFlag = False Then
            MenuPwm.Visible = myFeatures(index).pwmOutputs
        Else
            MenuPwm.Visible = False
        End If


        menuCanBus.Visible = myFeatures(index).canBus

        ' The user menus follow the analog input flags one for one, except menuUser3, which is
        ' hidden whatever analog(3) holds.
        menuUser0.Visible = myFeatures(index).analog(0)
        menuUser1.Visible = myFeatures(index).analog(1)
        menuUser2.Visible = myFeatures(index).analog(2)
        menuUser3.Visible = False
        menuUser4.Visible = myFeatures(index).analog(4)
        menuUser5.Visible = myFeatures(index).analog(5)
        menuUser6.Visible = myFeatures(index).analog(6)
        menuUser7.Visible = myFeatures(index).analog(7)
    End Sub


    Private Sub checkForMonitorModeFile()
        'This function attempts to read a monitorMode file.
        Try
            Dim fileStr As String
            Dim fi As FileInfo
            ' The file is looked for in the application directory under a fixed name.
            fileStr = My.Application.Info.DirectoryPath + "\" + "quateTra.mm"

            fi = New FileInfo(fileStr)


            ' Only the first byte is read, and it becomes monitorModeFlag directly.
            Using sr As New BinaryReader(fi.OpenRead)
                'assume that the file exists and attempt to read.
                monitorModeFlag = sr.ReadByte
            End Using

        Catch
            ' Any failure, such as a missing file or an empty file that cannot supply a byte,
            ' leaves monitorModeFlag at 0.
            monitorModeFlag = 0
        End Try
        ' Labels are set up after the flag is settled, whether the read worked or not.
        setupLables()
    End Sub

    Private Sub menuResetStartup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuResetStartup.Click
        ' Both flags are set back to True, so the splash and offline screens show again wherever
        ' those flags are checked.
        displaySplashScreenFlag = True
        displayOfflineScreenFlag = True
    End Sub

    ''' <summary>
    ''' For the three grid windows, the toolbar button forces the gradient check box on and then
    ''' calls enableGradient with True for both arguments. Other focused windows are ignored.
    ''' </summary>
    Private Sub toolStripGradientButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles toolStripGradientButton.Click
        Select Case windowWithFocus

            Case FUEL_GRID
                If toolStripGradientEnable.Checked = False Then
                    ' Raising toolStripGradientCheckedChangeFlag around the Checked change makes
                    ' the check-changed handler return at once, so enableGradient is called only
                    ' once, from here, with the button's arguments.
                    toolStripGradientCheckedChangeFlag = True
                    toolStripGradientEnable.Checked = True
                    toolStripGradientCheckedChangeFlag = False
                End If
                frmFuelGrid.enableGradient(True, True)

            Case IGNITION_GRID
                If toolStripGradientEnable.Checked = False Then
                    toolStripGradientCheckedChangeFlag = True
                    toolStripGradientEnable.Checked = True
                    toolStripGradientCheckedChangeFlag = False
                End If
                frmIgnitionGrid.enableGradient(True, True)

            Case LAMBDA_DESIRED_GRID
                If toolStripGradientEnable.Checked = False Then
                    toolStripGradientCheckedChangeFlag = True
                    toolStripGradientEnable.Checked = True
                    toolStripGradientCheckedChangeFlag = False
                End If
                frmDesiredLambdaGrid.enableGradient(True, True)

            Case Else

        End Select


    End Sub

    ''' <summary>
    ''' The check box handler passes False as the first argument and the new checked state as the
    ''' second to the focused grid. It does nothing while the button handler is setting the box
    ''' itself.
    ''' </summary>
    Private Sub toolStripGradientEnableCheckChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If toolStripGradientCheckedChangeFlag = True Then
            Return
        End If
        Select Case windowWithFocus

            Case FUEL_GRID
                frmFuelGrid.enableGradient(False, toolStripGradientEnable.Checked)

            Case IGNITION_GRID
                frmIgnitionGrid.enableGradient(False, toolStripGradientEnable.Checked)

            Case LAMBDA_DESIRED_GRID
                frmDesiredLambdaGrid.enableGradient(False, toolStripGradientEnable.Checked)

            Case Else

        End Select

    End Sub


    Private Sub TuningSliderButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TuningSliderButton.Click
        openSlider()

    End Sub

    Private Sub menuSpeedLimit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuSpeedLimit.Click
        openSpeedLimit()
    End Sub

    Private Sub menuChargeTime_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuChargeTime.Click
        openChargeTime()
    End Sub

    Private Sub menuMapCompFuelNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuMapCompFuelNew.Click
        OpenCompB(0)
    End Sub
    Private Sub menuBaroCompFuel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuBaroCompFuel.Click
        OpenCompB(1)
    End Sub

    Private Sub menuTpsQuickCal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuTpsQuickCal.Click
        frmTps.ShowDialog(Me)
    End Sub

    Private Sub menuKnock_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuKnock.Click
        openKnock()
    End Sub

    ''' <summary>
    ''' A reboot is allowed only while the ECU is online, and it asks for confirmation first because
    ''' unsaved data is lost.
    ''' </summary>
    Public Sub reBootEcu()
        Dim answer As myMsgBoxAnswer

        If ecuOnline = True Then
            answer = myMsgBox("ReBoot ECU? data not saved will be lost!", myMsgBoxType.YesNo)
            If answer = myMsgBoxAnswer.Yes Then
                SendReboot()
                ' The link is marked offline and the status bar updated before the search, so the
                ' window shows the disconnect while FindEcu runs.
                ecuOnline = False
                UpdateStatusBar()
                FindEcu(True)

                ' Windows are set up again only if FindEcu brought the ECU back online. Otherwise
                ' the program stays offline with the status bar already showing that.
                If ecuOnline = True Then
                    SetupAllWindows()
                    UpdateStatusBar()
                End If
            End If

        Else
            myMsgBox("ECU must be online!", myMsgBoxType.Ok)
        End If

    End Sub

    Private Sub menuReBoot_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuReBoot.Click
        reBootEcu()

    End Sub

    Private Sub menuUserDigitalInputs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuUserDigitalInputs.Click
        OpenDigitalInputModify()
    End Sub

    Private Sub menuOilInjection_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuOilInjection.Click
        openOilInjection()
    End Sub

End Class


''' <summary>
''' The help provider replaces the normal help text lookup with a call into the main window. Each
''' control's help string, set through SetHelpString, is taken as a topic id and opened in the CHM
''' file by frmMain.displayHelp.
''' </summary>
Public Class MyHelpProvider
    Inherits HelpProvider

    Public Sub New()
        MyBase.New()
    End Sub
    Public Overrides Function GetHelpString(ByVal ctl As System.Windows.Forms.Control) As String
        Dim stringout As String

        ' The base class returns the string stored for this control, such as the text of
        ' TOPIC_MAIN_MENU that SetupHelp stores for the main window.
        stringout = MyBase.GetHelpString(ctl).ToString
        ' The call goes through the default frmMain instance, so help from any window is shown
        ' with the main window as its parent.
        frmMain.displayHelp(stringout)
        ' An empty string is returned after help has been shown, so the caller receives no help
        ' text of its own.
        Return ""
    End Function


End Class
