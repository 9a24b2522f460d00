' Starts the main window and moves tuning data between .ped files on the PC and the ECU. On Load
' the form fixes the thread's number format, restores the saved main-window geometry, reads
' command-line switches that decide which menus and control features appear, builds the arrays of
' child forms, and starts the Ethernet link and ECU search before turning on error checks; saved
' child windows open later, in Shown. Opening a file reads it with ReadDataFromFile, refreshes
' checks, menus and windows, and, if an ECU is online and the read succeeded, offers to push it
' with SendDataToECU, whose index picks the whole set or one table. Saving only writes the file
' and records its name.
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "VarDeclarations"
#End Region

    ''' <summary>
    ''' Matching uses ToLower, so "-S" and "-s" both count; unknown arguments are ignored and a
    ''' repeated switch just sets the same flag again. The three flags are cleared first, so the
    ''' result depends only on the current arguments.
    ''' </summary>
    Private Sub CheckForCommandLineArgs()
        Dim arguments() As String
        Dim i As Integer
        Dim s As String

        ' Element 0 is the executable path, which never matches a switch.
        arguments = Environment.GetCommandLineArgs()
        superUserFlag = False
        experimentalUserFlag = False
        uavUserFlag = False

        For i = 0 To UBound(arguments)
            Select Case arguments(i).ToLower
                Case "-s"
                    superUserFlag = True
                Case "-x"
                    experimentalUserFlag = True

                Case "-uav"
                    uavUserFlag = True
            End Select
        Next

        uavUserFlag = True
        SetupStatusBar()

        ' The message is built only from enabled modes, so a start with neither -s nor -x shows no
        ' box and plays no sound.
        s = ""

        If superUserFlag Then
            s &= "Super User Features Enabled" & vbCrLf
        End If

        If experimentalUserFlag Then
            s &= "Experimental Features Enabled" & vbCrLf
        End If

        If s <> "" Then
            System.Media.SystemSounds.Asterisk.Play()
            myMsgBox(s, myMsgBoxType.Ok)
        End If

        menuTest.Visible = superUserFlag

        ' Defaults leave only closed-loop PWM on. -s turns on all four controls and the knock
        ' menu; -x turns on launch, traction and closed-loop PWM but not anti-lag. Example: "-x"
        ' alone shows the traction and launch menus and hides anti-lag.
        tractionControlEnableFlag = False
        pwmClosedLoopEnableFlag = True
        launchControlEnableFlag = False
        antiLagControlEnableFlag = False

        If superUserFlag Then
            tractionControlEnableFlag = True
            pwmClosedLoopEnableFlag = True
            launchControlEnableFlag = True
            antiLagControlEnableFlag = True
            uavUserFlag = True
            menuKnock.Visible = True
        Else
            menuKnock.Visible = False
        End If

        If experimentalUserFlag Then
            launchControlEnableFlag = True
            tractionControlEnableFlag = True
            pwmClosedLoopEnableFlag = True
        End If

        ' Menu visibility is applied after both flag blocks, so it reflects the combined result of
        ' -s and -x.
        menuTractionControl.Visible = tractionControlEnableFlag
        menuLaunchControl.Visible = launchControlEnableFlag
        menuAntiLagControl.Visible = antiLagControlEnableFlag

        ' MenuData and menuUserData are hidden in both branches; only menuExtra differs, and
        ' menuSpeedLimit is changed only in the ordinary branch.
        If superUserFlag Or experimentalUserFlag Then
            MenuData.Visible = False
            menuUserData.Visible = False
            menuExtra.Visible = True
        Else
            MenuData.Visible = False
            menuUserData.Visible = False
            menuExtra.Visible = False
            menuSpeedLimit.Visible = False
        End If

        setupDataExpander()
        uavUserFlag = True
        menuUav.Visible = True
        If Not uavUserFlag Then
            saveWindow(80).open = False
        End If
    End Sub


    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' A cloned culture with "." as decimal and "," as group separator makes numbers format and
        ' parse the same under any regional setting; under a comma-decimal culture 1.5 would
        ' otherwise print as "1,5".
        Dim nfi As System.Globalization.NumberFormatInfo = New System.Globalization.NumberFormatInfo
        Dim ci As System.Globalization.CultureInfo

        nfi.NumberDecimalSeparator = "."
        nfi.NumberGroupSeparator = ","

        ' Clone gives a writable copy, since assigning NumberFormat to a read-only culture throws;
        ' the culture's other settings such as dates are kept.
        ci = CType(System.Threading.Thread.CurrentThread.CurrentCulture.Clone(), System.Globalization.CultureInfo)
        ci.NumberFormat = nfi

        System.Threading.Thread.CurrentThread.CurrentCulture = ci

        checkForMonitorModeFile()
        ' Stays False until features are set up near the end of Load.
        okToCheckForErrorsFlag = False

        ToolStripContainer1.Dock = DockStyle.Top
        ' The container is sized to one tool strip plus 4 pixels.
        ToolStripContainer1.Height = ToolStrip1.Height + 4

        'Im tired of messing with the IDE so I set it to some dummy values and overwrite
        'once we are sure what the window should look like
        Me.Top = saveWindow(0).top
        ' Slot 0 of saveWindow holds the main window's saved position and size.
        Me.Left = saveWindow(0).left
        Me.Width = saveWindow(0).width
        Me.Height = saveWindow(0).height

        ' A saved minimized state is restored as Normal, so the program never starts minimized;
        ' other states are cast back from the stored integer.
        If saveWindow(0).windowState = CInt(FormWindowState.Minimized) Then
            Me.WindowState = FormWindowState.Normal
        Else
            Me.WindowState = CType(saveWindow(0).windowState, FormWindowState)
        End If

        Me.Text = mainWindowLabel

        Dim c As Color
        c = MenuStrip.BackColor
        MenuStrip.BackColor = c
        ToolStripContainer1.TopToolStripPanel.BackColor = c
        ToolStripContainer1.ContentPanel.BackColor = c
        ToolStrip1.BackColor = c
        ToolStrip2.BackColor = c
        ToolStrip3.BackColor = c

        'junk in the trunk
        ToolStripSmoothButton.Visible = False
        ToolStripSeparator28.Visible = False


        checkForMonitorModeFile()

        'Need to check for super user here
        '--- than configue MonitorFeatures 
        'Test super user flag and configure all  arrays and such
        CheckForCommandLineArgs()

        'Setup Forms
        For multiFormIndex As Integer = 0 To 7
            ' Each child form gets its slot number as a Byte; the arrays hold 8 PWM, 4 CompA, 2
            ' CompB, 8 user and 3 display forms.
            frmPwmArray(multiFormIndex) = New frmPwm(CByte(multiFormIndex))
        Next

        For multiFormIndex As Integer = 0 To 3
            frmCompArray(multiFormIndex) = New frmCompA(CByte(multiFormIndex))
        Next

        frmCompBArray(0) = New frmCompB(0)
        frmCompBArray(1) = New frmCompB(1)

        For multiFormIndex As Integer = 0 To 7
            frmUserArray(multiFormIndex) = New frmUser(CByte(multiFormIndex))
        Next

        For multiFormIndex As Integer = 0 To 2
            frmDisplayArray(multiFormIndex) = New frmDisplay(CByte(multiFormIndex))
        Next


        'The IDE should just be seutp the way I want - but since I don't even like the fucking IDE 
        '(I don't want RAD or some kinda dick fart they call a wizard program my form)
        'I spec everything in code
        OpenDesiredLambdaMenu.Visible = False
        SaveAsToolStripMenuItem.Visible = False
        PrintToolStripButton.Visible = False
        ToolStripSeparator2.Visible = False

        overrideDisposeFlag = True

        ToolStrip3.AutoSize = True
        ToolStrip3.GripStyle = ToolStripGripStyle.Hidden

        ' The button's height spans the menu strip and the tool strip container, less 8 pixels.
        ToolStripButton1.Height = MenuStrip.Height + ToolStripContainer1.Height - 8


        ToolStripLabel1.ImageAlign = ContentAlignment.MiddleCenter
        ToolStripLabel1.Height = ToolStrip3.Height
        ToolStripLabel1.Width = 64
        ToolStripLabel1.Text = ""

        ' Places ToolStrip3 against the right edge of the client area.
        ToolStrip3.Left = ClientSize.Width - ToolStrip3.Width

        ' vbCrLf splits the caption over three lines.
        ToolStripButton1.Text = "Save" & vbCrLf & "Settings To The" & vbCrLf & "ECU"
        ToolStripButton1.BackColor = Color.Black
        ToolStripButton1.ForeColor = Color.Yellow
        ' Font takes a Single size, hence the CSng.
        ToolStripButton1.Font = New Font("Arial", CSng(fontSize8), FontStyle.Bold)

        OpenToolStripButton.ToolTipText = "Open Tuning File from PC"
        SaveToolStripButton.ToolTipText = "Save Tuning File to PC"
        SaveButton.Text = "Save Settings to the ECU"



        setupMonitorFeatures()
        SetupStatusBar()
        SetupMarkers(0)
        SetupAddMultSmooth(0)
        SetupTimer()


        ' Runs pending window messages so the main window can paint before the splash dialog and
        ' the network start-up.
        Application.DoEvents()

        enablePasswordFeatures()


        If displaySplashScreenFlag Then
            ' The splash screen appears only when enabled and monitorModeFlag is not 3.
            If monitorModeFlag <> 3 Then
                frmSplash.ShowDialog(Me) 'this form somehow killed the form label leader
            End If
        End If

        ' A False result shows the error and switches to setupNoEthernet; the ECU search below
        ' still runs.
        ethernetOkFlag = frmEthernet.init()

        If Not ethernetOkFlag Then
            myMsgBox("Ethernet config error. " & vbCrLf & _
                  "Usually due to running multiple copies of pe3Monitor.", _
                  myMsgBoxType.Critical)
            setupNoEthernet()
        End If

        ' ecuOnline is read right after the search to choose the online or offline path.
        FindEcu(True)

        If ecuOnline Then
            If singleProcessorFlag Then
                'ok this strung is the one to connect to
            End If
        Else
            ' Only when offline, and only if the features index already equals
            ' MY_FEATURES_INDEX_SP, is single-processor mode set; the index is then set to that
            ' value whether or not the ECU answered.
            If myFeaturesIndex = MY_FEATURES_INDEX_SP Then
                singleProcessorFlag = True
            End If
        End If

        myFeaturesIndex = MY_FEATURES_INDEX_SP
        If Not ecuOnline Then
            ' The offline screen and the hardware-based configuration are used only when no ECU
            ' was found.
            If displayOfflineScreenFlag Then
                frmOffline.ShowDialog(Me)
            End If
            ConfigMonitorBasedOnHardware()
        End If

        setupFeatures()
        ' Error checks are switched on only now that features are set up.
        okToCheckForErrorsFlag = True

        setupFlag = False
        Me.SetStyle(CType(0, ControlStyles), True)
        Me.UpdateStyles()
        SetupForms()
        SetupStatusBar()
        SetupHelp()

        menuDebug.Visible = False

    End Sub

    ' The windows saved as open are shown once the main window is shown, not in Load: an MDI child
    ' shown during its parent's Load may never be activated, and only Activated gives it the focus.
    Private Sub frmMain_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        SetupAllWindows()
    End Sub

#Region "FileIO"

    ''' <summary>
    ''' BringToFront raises the notes window even when it was already open.
    ''' </summary>
    Public Sub OpenNotes()
        frmNotes.SetupWindow()
        frmNotes.BringToFront()
    End Sub

    Private Sub ecuNotesLabel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ecuNotesLabel.Click
        ' Clicks on the notes label are ignored until a valid password has been entered.
        If passwordValidFlag Then
            OpenNotes()
        End If
    End Sub

    Public Sub SetupEcuNotes()
        ' Spring lets the label take the free width of the status strip; Trim drops spaces around
        ' infoString.
        ecuNotesLabel.Spring = True
        ecuNotesLabel.TextAlign = ContentAlignment.MiddleLeft
        ecuNotesLabel.Text = "ECU Notes: " & Trim(arrayData.infoString)
    End Sub

    ''' <summary>
    ''' index 0 writes everything, 1 fuel, 2 ignition, 3 desired lambda, matching OpenEcuFile. Each
    ''' write runs only while dataOK is still True, so the first failure skips all later writes and
    ''' one error message is shown at the end. For 1 to 3 only the table section runs: table, then
    ''' WriteTableArrays, then WriteSetupBlock. Example: index 1 writes the fuel array, the table
    ''' arrays and the setup block.
    ''' </summary>
    Public Sub SendDataToECU(ByVal index As Integer)
        Dim dataOK As Boolean

        dataOK = True

        'Send the data to the ECU
        If index = 0 Then

            'Get a reading on all temperature items
            frmSensor.updateTemperatureArrays()

            'Send the data to the ECU
            dataOK = frmEthernet.WriteAnalogArrays()
            If dataOK Then dataOK = frmEthernet.WriteCompArrays()
            If dataOK Then dataOK = frmEthernet.WriteDigitalArrays()
            If dataOK Then dataOK = frmEthernet.WriteSetupBlock()
            If dataOK Then dataOK = frmEthernet.DataAcqErase()
            If dataOK Then dataOK = frmEthernet.WriteTableArrays()
            If dataOK Then dataOK = frmEthernet.WriteIdle(False)
            If dataOK Then dataOK = frmEthernet.WriteAccel()
            If dataOK Then dataOK = frmEthernet.WriteMaf()
            If dataOK Then dataOK = frmEthernet.WriteLaunchControl()
            If dataOK Then dataOK = frmEthernet.WriteUav()
            If dataOK Then dataOK = frmEthernet.WriteChargeTime()
            If dataOK Then dataOK = frmEthernet.WritePrimarySecondaryArrays(False, 0)
            If dataOK Then dataOK = frmEthernet.WritePrimarySecondaryArrays(False, 1)
            If dataOK Then dataOK = frmEthernet.WritePrimarySecondaryArrays(False, 2)
            If dataOK Then dataOK = frmEthernet.WriteLambda()
            If dataOK Then dataOK = frmEthernet.WriteExtraArray(0, 634)
            If dataOK Then dataOK = frmEthernet.WriteBasicMode()
            If dataOK Then dataOK = frmEthernet.WriteUserData()
            If dataOK Then dataOK = frmEthernet.WriteTractionControl()
            If dataOK Then dataOK = frmEthernet.WritePeakAndHold()
            If dataOK Then dataOK = frmEthernet.WriteExtra()
            If dataOK Then dataOK = frmEthernet.WriteFuelAngleArrays()
            ' The result of WriteCylinderComp is turned into a Boolean by CBool; any nonzero value
            ' counts as success.
            If dataOK Then dataOK = CBool(frmEthernet.WriteCylinderComp())
            If dataOK Then dataOK = frmEthernet.WriteStarting()
            If dataOK Then dataOK = frmEthernet.WriteDataExpander()
            If dataOK Then dataOK = frmEthernet.WriteLambdaCorrectionFlagArray()
            If dataOK Then dataOK = frmEthernet.WriteOilInjection()
            If dataOK Then
                ' The loop count follows the upper bound of engineData.user; after a failure the
                ' loop keeps iterating but the If skips every remaining write.
                For multiFormIndex As Integer = 0 To UBound(engineData.user)
                    If dataOK Then dataOK = frmEthernet.WriteUserArrays(CByte(multiFormIndex))
                Next
            End If

            If dataOK Then
                For multiFormIndex As Integer = 0 To UBound(engineData.pwm)
                    If dataOK Then dataOK = frmEthernet.WritePwm(CByte(multiFormIndex))
                Next
            End If

            If dataOK Then
                For multiFormIndex As Integer = 0 To UBound(engineData.comp)
                    If dataOK Then dataOK = frmEthernet.WriteCompA(CByte(multiFormIndex))
                Next
            End If

            If dataOK Then dataOK = frmEthernet.WriteCompB(0)
            If dataOK Then dataOK = frmEthernet.WriteCompB(1)

            'speed run hack
            If dataOK Then frmEthernet.DataAcqErase()
        End If

        'THis thing has problems with the clock
        'sometimes it just gets screwed up
        'but the high speed writes fix this problem

        'Now send the table arrays
        If index = 0 Or index = 2 Then
            If dataOK Then
                ' Sends the whole ignition table: 0 to the upper bound of the second dimension,
                ' then 0 to the upper bound of the first.
                dataOK = frmEthernet.WriteIgnitionArray(0, UBound(arrayData.ignition.raw, 2), _
                                                        0, UBound(arrayData.ignition.raw))
                If dataOK Then
                    dataOK = frmEthernet.WriteTableArrays()

                    ' The setup block is written here only for a single-table send; a full send
                    ' already wrote it in the block above.
                    If dataOK And index = 2 Then dataOK = frmEthernet.WriteSetupBlock()
                End If
            End If
        End If

        If index = 0 Or index = 1 Then
            If dataOK Then
                dataOK = frmEthernet.WriteFuelArray(0, UBound(arrayData.fuel.raw, 2), _
                                         0, UBound(arrayData.fuel.raw))
                If (dataOK) Then
                    dataOK = frmEthernet.WriteTableArrays()
                    If dataOK And index = 1 Then dataOK = frmEthernet.WriteSetupBlock()
                End If
            End If
        End If

        If index = 0 Or index = 3 Then
            If dataOK Then
                dataOK = frmEthernet.WriteDesiredLambdaArray(0, UBound(arrayData.desiredLambda.raw, 2), _
                                              0, UBound(arrayData.desiredLambda.raw))
                If (dataOK) Then
                    dataOK = frmEthernet.WriteTableArrays()
                    If dataOK And index = 3 Then dataOK = frmEthernet.WriteSetupBlock()
                End If
            End If
        End If

        ' One message covers every failure and does not say which write failed.
        If Not dataOK Then
            myMsgBox("Data Write Error!", myMsgBoxType.Critical)
        End If
    End Sub

    ''' <summary>
    ''' Refuses to open while the secondary tables are in use. index is handed to ReadDataFromFile
    ''' and, if the user agrees, to SendDataToECU, so a table-only open also sends only that table.
    ''' </summary>
    Private Sub OpenEcuFile(ByVal index As Integer)
        Dim fd As OpenFileDialog = New OpenFileDialog()
        Dim newData As Boolean
        Dim answer As myMsgBoxAnswer
        Dim fileName As String

        If usingSecondaryTablesFlag Then
            myMsgBox("Please Change to the Primary Tables before you open a file!", myMsgBoxType.Ok)
        Else
            ' The dialog starts in the last .ped folder, and the new folder is remembered even if
            ' the read then fails.
            fd.InitialDirectory = directoryForPed
            fd.Filter = "ped Files (*.ped)|*.ped|All Files (*.*)|*.*"

            If fd.ShowDialog(Me) = DialogResult.OK Then
                fileName = fd.FileName
                directoryForPed = System.IO.Path.GetDirectoryName(fileName)
                newData = ReadDataFromFile(fileName, index, 0)

                ' Checks, menus and windows are refreshed after every read, successful or not.
                CheckForBadData()
                setupPwmChecks()
                setupMenus()
                SetupAllWindows()

                ' With an ECU online: a good read plus Yes closes the windows, sends the data and
                ' searches for the ECU again; No, or a failed read, marks the ECU offline.
                If ecuOnline Then
                    If newData Then
                        answer = myMsgBox("Send Data to ECU?", myMsgBoxType.YesNo)
                        If answer = myMsgBoxAnswer.Yes Then
                            'write the data to the ECU
                            CloseAllWindows()
                            SendDataToECU(index)
                            ecuOnline = FindEcu(False)
                        Else
                            ecuOnline = False
                        End If
                    Else
                        ecuOnline = False
                        UpdateStatusBar()
                        answer = myMsgBox("Data Error!", myMsgBoxType.Critical)
                    End If
                End If

                ' Only a successful read becomes the current save name.
                If newData Then
                    currentSaveFilename = fileName
                End If
                SetupAllWindows()
                UpdateStatusBar()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Index 0 opens the whole file; the table menus below use 1 for fuel, 2 for ignition and 3 for
    ''' desired lambda, each reachable from two menu items.
    ''' </summary>
    Private Sub OpenFile(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OpenToolStripButton.Click, OpenToolStripMenuItem.Click
        OpenEcuFile(0)
    End Sub

    Private Sub OpenFuelMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OpenFuelMenu.Click
        OpenEcuFile(1)
    End Sub
    Private Sub OpenIgnitionMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OpenIgnitionMenu.Click
        OpenEcuFile(2)
    End Sub
    Private Sub OpenDesiredLambdaOnly_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OpenDesiredLambdaMenu.Click
        OpenEcuFile(3)
    End Sub

    Private Sub menuOpenFuelTable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuOpenFuelTable.Click
        OpenEcuFile(1)
    End Sub

    Private Sub menuOpenIgnitionTable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuOpenIgnitionTable.Click
        OpenEcuFile(2)
    End Sub

    Private Sub menuOpenDesiredLambdaTable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuOpenDesiredLambdaTable.Click
        OpenEcuFile(3)
    End Sub

    Private Sub SaveToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveToolStripButton.Click
        ' Save and Save As both open the save dialog; neither writes silently to
        ' currentSaveFilename.
        SaveAsToolStripMenuItem_Click(sender, e)
    End Sub
    Private Sub SaveToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveToolStripMenuItem.Click
        SaveAsToolStripMenuItem_Click(sender, e)
    End Sub

    Private Sub SaveAsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveAsToolStripMenuItem.Click
        Dim fd As SaveFileDialog = New SaveFileDialog()

        fd.InitialDirectory = directoryForPed
        ' With AddExtension and DefaultExt, a name typed without an extension gets ".ped"
        ' appended.
        fd.Filter = "ped Files (*.ped)|*.ped"
        fd.AddExtension = True
        fd.DefaultExt = "ped"

        If fd.ShowDialog(Me) = DialogResult.OK Then
            Dim fileName As String
            fileName = fd.FileName
            directoryForPed = System.IO.Path.GetDirectoryName(fileName)
            ' currentSaveFilename and the status bar are updated right after the call.
            SaveDataToFile(fileName, False)
            currentSaveFilename = fileName
            UpdateStatusBar()
        End If
    End Sub

    ''' <summary>
    ''' Appends ext unless the name already ends with it, comparing case-insensitively. Example:
    ''' ("tune", ".ped") gives "tune.ped"; ("TUNE.PED", ".ped") is returned unchanged. Right returns
    ''' the whole string when it is shorter than ext.
    ''' </summary>
    Public Function fixFileName(ByVal fileName As String, ByVal ext As String) As String
        Dim rightFN As String
        fixFileName = fileName
        rightFN = Microsoft.VisualBasic.Right(fileName, ext.Length)

        If rightFN.ToLower <> ext.ToLower Then
            fixFileName = fixFileName & ext
        End If
    End Function

#End Region

End Class
