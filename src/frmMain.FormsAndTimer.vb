' Manages the main form's child windows and refreshes them on a timer from ECU data. SetupForms
' attaches each child window to this form and hides it. The two menu handlers search for the ECU
' and call SetupAllWindows when one answers. Timer1_Tick is the heartbeat: it reads a real-time
' frame, reloads tables, detects reboots and lost connections, then hands off to updateWindows,
' which spreads window refreshes over five ticks using Timer1Count. The shared flag ecuOnline
' links these paths: the menu handlers and the reconnect prompt set it, and the tick talks to the
' ECU only while it is true and ecuUpdateCodeFlag is false.
Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.Marshal
Imports System.Threading
Imports System.Data.OleDb
Imports System.Object

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Should run before any child form is shown, so no window flashes up at startup outside the
    ''' MDI client area. Every array walked with UBound must already be allocated and filled,
    ''' because UBound on Nothing throws and a Nothing element fails when MdiParent is assigned.
    ''' </summary>
    Public Sub SetupForms()
        'for each form: assign parent, set visible false  (prevent visible at load else it is visible at startup)

        frmFuelGrid.MdiParent = Me
        frmFuelGrid.Visible = False

        frmIgnitionGrid.MdiParent = Me
        frmIgnitionGrid.Visible = False

        frmDesiredLambdaGrid.MdiParent = Me
        frmDesiredLambdaGrid.Visible = False

        frmData.MdiParent = Me
        ' The caption comes from dataWindowLabel rather than being left as set at design time;
        ' frmSetup below does the same with setupWindowLabel.
        frmData.Text = dataWindowLabel
        frmData.Visible = False

        frmSetup.MdiParent = Me
        frmSetup.Text = setupWindowLabel
        frmSetup.Visible = False

        ' The 3D plot windows are only hidden here and get no MDI parent from this method, unlike
        ' the grid windows; frm3DLambdaCorrection, frm3DLambdaDesired and frm3dGraph below are
        ' handled the same way.
        frm3DFuelPlot.Visible = False

        frm3DIgnitionPlot.Visible = False

        frmOutputDiagnostics.MdiParent = Me
        frmOutputDiagnostics.Visible = False

        frmTriggerDiagnostics.MdiParent = Me
        frmTriggerDiagnostics.Visible = False

        frmComp.MdiParent = Me
        frmComp.Visible = False

        frmAccel.MdiParent = Me
        frmAccel.Visible = False

        frmCylinderIgnition.MdiParent = Me
        frmCylinderIgnition.Visible = False
        frmCylinderFuel.MdiParent = Me
        frmCylinderFuel.Visible = False

        Dim myIndex As Int32
        ' UBound gives the last index, so an array declared with upper bound n holds n+1 forms,
        ' and each one is parented and hidden; frmPwmArray, frmCompArray and frmCompBArray use the
        ' same loop.
        For myIndex = 0 To UBound(frmUserArray)
            frmUserArray(myIndex).MdiParent = Me
            frmUserArray(myIndex).Visible = False
        Next

        frmAnalog1.MdiParent = Me
        frmAnalog1.Visible = False

        frmDigitalInput.MdiParent = Me
        frmDigitalInput.Visible = False

        frmDigitalOutput.MdiParent = Me
        frmDigitalOutput.Visible = False

        frmIgnitionFactors.MdiParent = Me
        frmIgnitionFactors.Visible = False

        frmFuelFactors.MdiParent = Me
        frmFuelFactors.Visible = False

        frmStatus.MdiParent = Me
        frmStatus.Visible = False
        frmStatus1.MdiParent = Me
        frmStatus1.Visible = False

        frmDigitalInputModify.MdiParent = Me
        frmDigitalInputModify.Visible = False

        frmOilInjection.MdiParent = Me
        frmOilInjection.Visible = False

        frmSystemColors.MdiParent = Me
        frmSystemColors.Visible = False

        frmDataAcquisition.MdiParent = Me
        frmDataAcquisition.Visible = False

        frmSetupUserData.MdiParent = Me
        frmSetupUserData.Visible = False

        frmInputDiagnostics.MdiParent = Me
        frmInputDiagnostics.Visible = False

        frmIac.MdiParent = Me
        frmIac.Visible = False

        frmKnock.MdiParent = Me
        frmKnock.Visible = False

        frmStart.MdiParent = Me
        frmStart.Visible = False

        frmYfz.MdiParent = Me
        frmYfz.Visible = False

        frmLambda.MdiParent = Me
        frmLambda.Visible = False

        frmRealTimePlot.MdiParent = Me
        frmRealTimePlot.Visible = False

        frmLambdaArray.MdiParent = Me
        frmLambdaArray.Visible = False
        frm3DLambdaCorrection.Visible = False
        frm3DLambdaDesired.Visible = False

        frmDataExpander.MdiParent = Me
        frmDataExpander.Visible = False

        frmSensor.MdiParent = Me
        frmSensor.Visible = False

        frmDataUser.MdiParent = Me
        frmDataUser.Visible = False

        frmPeakAndHold.MdiParent = Me
        frmPeakAndHold.Visible = False

        frmBasic.MdiParent = Me
        frmBasic.Visible = False

        frmSpeedLimit.MdiParent = Me
        frmSpeedLimit.Visible = False

        frmChargeTime.MdiParent = Me
        frmChargeTime.Visible = False

        For myIndex = 0 To UBound(frmPwmArray)
            frmPwmArray(myIndex).MdiParent = Me
            frmPwmArray(myIndex).Visible = False
        Next

        For myIndex = 0 To UBound(frmCompArray)
            frmCompArray(myIndex).MdiParent = Me
            frmCompArray(myIndex).Visible = False
        Next

        For myIndex = 0 To UBound(frmCompBArray)
            frmCompBArray(myIndex).MdiParent = Me
            frmCompBArray(myIndex).Visible = False
        Next

        frmConfig.MdiParent = Me
        frmConfig.Visible = False

        frmNotes.MdiParent = Me
        frmNotes.Visible = False

        frmFuelAngle.MdiParent = Me
        frmFuelAngle.Visible = False

        frmTractionControl.MdiParent = Me
        frmTractionControl.Visible = False

        frmLaunchControl.MdiParent = Me
        frmLaunchControl.Visible = False

        frmAntiLagControl.MdiParent = Me
        frmAntiLagControl.Visible = False

        frmUav.MdiParent = Me
        frmUav.Visible = False

        frmCanBus.MdiParent = Me
        frmCanBus.Visible = False

        frmSecondaryTables.MdiParent = Me
        frmSecondaryTables.Visible = False

        frmExtra.MdiParent = Me
        frmExtra.Visible = False

        frm2dGraph.MdiParent = Me
        frm2dGraph.Visible = False
        frm3dGraph.Visible = False

        frmEthernetSetup.MdiParent = Me
        frmEthernetSetup.Visible = False

        frmCompMap.MdiParent = Me
        frmCompMap.Visible = False

        frmLight.MdiParent = Me
        frmLight.Visible = False


        frmDigitalNames.MdiParent = Me
        frmDigitalNames.Visible = False

        ' Indexes 0 to 2 are written out rather than looped, so frmDisplayArray must hold at least
        ' three forms; any form past index 2 is neither set up here nor refreshed by
        ' updateWindows.
        frmDisplayArray(0).MdiParent = Me
        frmDisplayArray(0).Visible = False
        frmDisplayArray(1).MdiParent = Me
        frmDisplayArray(1).Visible = False
        frmDisplayArray(2).MdiParent = Me
        frmDisplayArray(2).Visible = False

        frmSlider.MdiParent = Me
        frmSlider.Visible = False

        frmLambda2.MdiParent = Me
        frmLambda2.Visible = False

    End Sub

    Private Sub menuFindEcuQuick_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuFindEcuQuick.Click
        ' The search result goes straight into the shared ecuOnline flag, which gates all ECU
        ' traffic in Timer1_Tick. Windows are set up only after the ECU has answered; a failed
        ' search leaves the flag false, so the timer just refreshes windows offline.
        ecuOnline = FindEcuQuick(True)

        If ecuOnline = True Then
            SetupAllWindows()
        End If

    End Sub
    Private Sub ToolStripMenuFindEcu_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuFindEcu.Click
        ' Follows the same flow as the quick search but goes through FindEcu; both handlers pass
        ' True and store the result directly in ecuOnline.
        ecuOnline = FindEcu(True)

        If ecuOnline = True Then
            SetupAllWindows()
        End If
    End Sub
    ''' <summary>
    ''' Steps the status-strip animation through images 0 to 7 and then wraps, so myImageList needs
    ''' at least eight images. For example, counter 7 shows image 7 and resets to 0, while counter 3
    ''' shows image 3 and moves to 4. It is called only after a successful frame read, so the
    ''' animation stops when frames stop arriving.
    ''' </summary>
    Private Sub updateAnimation()
        ToolStripLabel1.Image = myImageList.Images(animationLoopCounter)
        If animationLoopCounter = 7 Then
            animationLoopCounter = 0
        Else
            animationLoopCounter = animationLoopCounter + 1
        End If
    End Sub
    ''' <summary>
    ''' Each tick reads one real-time frame when online, reacts to the status bits, then refreshes
    ''' windows. When the read fails, a hello exchange decides between counting a missed frame and
    ''' declaring the link lost.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick

        'if we want to prevent several ticks from overlapping.  
        If waitingOnRealTimeDataFlag = True Then Exit Sub


        ' Timer1Count runs 0,1,2,3,4,0 and picks which group of windows updateWindows refreshes. A
        ' tick that exits early on waitingOnRealTimeDataFlag does not advance it. For example, at
        ' 4 it becomes 5 and is reset to 0, so the case 0 group runs on this tick.
        Timer1Count = Timer1Count + 1
        If Timer1Count = 5 Then Timer1Count = 0


        ' Defaults to No, so the reconnect step at the end of the tick fires only when the
        ' lost-connection prompt was shown and answered Yes.
        Dim result As myMsgBoxAnswer = myMsgBoxAnswer.No

        ' No ECU reads happen while ecuUpdateCodeFlag is set, even with ecuOnline true. The tick
        ' then falls through to the end and, because ecuOnline stays true, refreshes no windows
        ' either.
        If (ecuOnline = True And ecuUpdateCodeFlag = False) Then
            Dim ok As Boolean

            ok = ReadRealTimeData()

            ' The auto-start check runs whenever the trigger diagnostics window is visible, before
            ' the read result is looked at, so it also runs after a failed read.
            If frmTriggerDiagnostics.Visible = True Then
                frmTriggerDiagnostics.checkForAutoStart()
            End If

            If ok = True Then
                'this frame's VData read.
                'Assume ECU is connected.

                'If our trigger diag was running the last time we 
                'updated the realtime data, then we need to 
                'call ReadEventCounters to get the accumilator.
                If frmTriggerDiagnostics.Visible = False Then
                    ' Event counters are read when trigger diagnostics is hidden or its armedType
                    ' is 0; with any other armedType they are not read on this tick.
                    ok = ReadEventCounters()
                ElseIf frmTriggerDiagnostics.armedType = 0 Then
                    ok = ReadEventCounters()
                End If


                updateAnimation()
                UpdateStatusBar()

                ' Bit value 4 of systemStatus1 marks a finished background table transfer. All
                ' tables are read from the ECU first, and only then are the visible grid windows
                ' reloaded, so they show the new contents.
                If (realTimeData.systemStatus1 And 4) = 4 Then
                    'startOfCycleBit
                    'transfer of table data has been completed.
                    'It is done in the background using only 
                    'RealTimeData() reads.
                    ReadFuelArray()
                    ReadIgnitionArray()
                    ReadDesiredLambdaArray()
                    ReadAfrCorrectionArray()
                    ReadLambdaCorrectionFlagArray()


                    ReadSwappedArrays()

                    'Make sure to display it!
                    If frmFuelGrid.Visible = True Then
                        frmFuelGrid.LoadData()
                    End If
                    If frmIgnitionGrid.Visible = True Then
                        frmIgnitionGrid.LoadData()
                    End If
                    If (frmDesiredLambdaGrid.Visible = True) Then
                        frmDesiredLambdaGrid.LoadData()
                    End If
                    If (frmLambdaArray.Visible = True) Then
                        frmLambdaArray.LoadData()
                    End If
                End If

                ' The real-time plot is fed on every successful tick rather than in the five-tick
                ' rotation used by updateWindows.
                If frmRealTimePlot.Visible = True Then
                    frmRealTimePlot.updateRealTimeData()
                End If

                ' When bit value 1 of systemStatus1 is clear, the ECU is treated as rebooted and
                ' the link is marked offline. Because ecuOnline is now false, updateWindows runs
                ' below and again at the offline check in the same tick. No reconnect follows,
                ' since result is still No.
                If (realTimeData.systemStatus1 And 1) = 0 Then
                    'warm reboot mode.
                    ecuOnline = False
                    UpdateStatusBar()
                    myMsgBox("ReBoot Detected", myMsgBoxType.Critical)
                End If

                updateWindows()

            Else
                'an attempt was made to read a frame of data, but 
                'it wasn't returned.  There are three possibilities:
                'You did not receive any data from the ECU.
                'Given that you don't have an ECU, this scenario 
                'exists.  
                '
                'second possibility, an earlier transaction is 
                'colliding with this one.  This issue has already 
                'been solved.
                '
                'third possibility, ECU isn't answering the question.
                'To detect this, send a quick hello frame and make
                'sure you get a response.  Normally, this timer
                'frame should not start until the VData is returned
                'from the main 47 byte read.

                SendHello()
                ' Only a decoded response of 1 keeps the link alive and counts the failed read in
                ' frameMissedCount. Any other value marks the ECU offline and asks whether to
                ' reconnect; that answer is held in result and acted on at the end of the tick.
                Dim ecuResponse As Byte = DecodeHello()

                If (ecuResponse = 1) Then
                    frameMissedCount = frameMissedCount + 1 'status bar item.
                    UpdateStatusBar()
                Else
                    'we got a response from the HELLO command, but 
                    'not from the ReadRealTimeData command.  This
                    'means the ECU lost collision or is off line.
                    'Regardless, it is not reading the VData command.
                    'This choices is to retry the VData request or 
                    'abort and disconnect.
                    ecuOnline = False
                    UpdateStatusBar()
                    System.Media.SystemSounds.Asterisk.Play()
                    result = myMsgBox("ECU Connection Lost!" & vbCrLf & _
                                            " Try to Reconnect?", myMsgBoxType.YesNo)

                End If

            End If

        End If

        ' Windows are still refreshed while offline so they show the disconnected state; this also
        ' runs right after a lost connection is declared in the same tick.
        If ecuOnline = False Then
            updateWindows()

            'this if statement should be inserted into another routine.
            'It's for retry logic only.
        End If

        ' Reconnecting happens after the offline refresh. A successful quick search rebuilds every
        ' window through SetupAllWindows; a failed one leaves ecuOnline false, and later ticks
        ' stay offline.
        If result = myMsgBoxAnswer.Yes Then
            ecuOnline = FindEcuQuick(True)
            If ecuOnline = True Then
                SetupAllWindows()
            End If
        End If

    End Sub
    ''' <summary>
    ''' Tracer cursors are refreshed on every call, while the rest is time-sliced by Timer1Count so
    ''' each group of visible windows refreshes on one call out of five. For example, with
    ''' Timer1Count at 2 only the output diagnostics, sensor, user data and 3D graph windows are
    ''' touched.
    ''' </summary>
    Sub updateWindows()
        ' cursorFlag makes ReadTracerData run at most once per call: if the fuel grid's tracer has
        ' already read the data, the ignition grid reuses it.
        Dim cursorFlag As Boolean
        cursorFlag = True
        If frmFuelGrid.Visible = True Then
            If frmFuelGrid.myFrmTracer.Enabled = True Then
                ReadTracerData()
                frmFuelGrid.updateCursor()

                cursorFlag = False
            End If
        End If
        If frmIgnitionGrid.Visible = True Then
            If frmIgnitionGrid.myFrmTracer.Enabled = True Then
                If cursorFlag = True Then
                    ReadTracerData()
                End If
                frmIgnitionGrid.updateCursor()
            End If
        End If

        Dim myIndex As Int32

        ' Every group skips hidden windows, so the work done on a call grows with the number of
        ' visible windows in that group.
        Select Case Timer1Count
            Case 0
                'low priority items.
                If frmBasic.Visible = True Then
                    frmBasic.updateRpm()
                End If

                If frmDataUser.Visible = True Then
                    frmDataUser.UpdateDataGrid()
                End If

                If frmSecondaryTables.Visible = True Then
                    frmSecondaryTables.setupEnables()
                End If

                If (frmDesiredLambdaGrid.Visible = True) Then
                    frmDesiredLambdaGrid.updateCursor()
                End If
                If (frm3DLambdaCorrection.Visible = True) Then
                    frm3DLambdaCorrection.reDrawSurface()
                End If
                If (frm3DLambdaDesired.Visible = True) Then
                    frm3DLambdaDesired.reDrawSurface()
                End If
                If (frmLambdaArray.Visible = True) Then
                    frmLambdaArray.updateCursor(False)
                End If

                If (frmFuelFactors.Visible = True) Then
                    frmFuelFactors.UpdateGraph()
                End If

                If (frmIgnitionFactors.Visible = True) Then
                    frmIgnitionFactors.UpdateGraph()
                End If

            Case 1

                If frmDataAcquisition.Visible = True Then
                    frmDataAcquisition.UpdateStatus()
                End If

                If frmIac.Visible = True Then
                    frmIac.displayIacPosition()
                End If

                If frmKnock.Visible = True Then
                    frmKnock.updateDisplay()
                End If

                If frmLambda.Visible = True Then
                    frmLambda.displayLambdaPosition()
                End If

                If frmAccel.Visible = True Then
                    frmAccel.displayAccel()
                End If

                If frmStart.Visible = True Then
                    frmStart.updateDisplay()
                End If

                If frmInputDiagnostics.Visible = True Then
                    frmInputDiagnostics.UpdateValues()
                End If

                If frmFuelAngle.Visible = True Then
                    frmFuelAngle.updateValues()
                End If

                If (frmExtra.Visible) Then
                    frmExtra.updateData()
                End If
            Case 2
                'more low priority items.                
                If frmOutputDiagnostics.Visible = True Then
                    frmOutputDiagnostics.setEnable()
                End If

                If frmSensor.Visible = True Then
                    frmSensor.UpdateTpsVoltage()
                End If

                If frmSetupUserData.Visible = True Then
                    frmSetupUserData.UpdateAnalogValues()
                End If
                If frm3dGraph.Visible = True Then
                    frm3dGraph.reDrawSurface()
                End If

            Case 3
                'low priority items
                If frmStatus.Visible = True Then
                    frmStatus.UpdateValues()
                End If
                If frmStatus1.Visible = True Then
                    frmStatus1.UpdateValues()
                End If
                If (frmPeakAndHold.Visible = True) Then
                    frmPeakAndHold.setupEnables()
                End If
                For myIndex = 0 To UBound(frmPwmArray)
                    If (frmPwmArray(myIndex).Visible = True) Then
                        frmPwmArray(myIndex).updateValues()
                    End If
                Next
                If frmTractionControl.Visible = True Then
                    frmTractionControl.updateOutputs()
                End If
                If frmLaunchControl.Visible = True Then
                    frmLaunchControl.updateDisplay()
                End If

                If frmAntiLagControl.Visible = True Then
                    frmAntiLagControl.updateDisplay()
                End If
                If frmDigitalInputModify.Visible = True Then
                    frmDigitalInputModify.updateGrid()
                End If
                If frmOilInjection.Visible = True Then
                    frmOilInjection.updateDisplay()
                End If
                If frmSpeedLimit.Visible = True Then
                    frmSpeedLimit.updateDisplay()
                End If

                If frmChargeTime.Visible = True Then
                    frmChargeTime.updateDataGridValues()
                End If

                If frmUav.Visible = True Then
                    frmUav.updateDisplay()
                End If

                For myIndex = 0 To UBound(frmCompArray)
                    If frmCompArray(myIndex).Visible = True Then
                        frmCompArray(myIndex).updateDataGridValues()
                    End If
                Next

                For myIndex = 0 To UBound(frmCompBArray)
                    If frmCompBArray(myIndex).Visible = True Then
                        frmCompBArray(myIndex).updateDataGridValues()
                    End If
                Next

            Case 4
                'final low priority items
                If frmData.Visible = True Then
                    frmData.UpdateDataGrid()
                End If
                ' The fuel and ignition grid cursors are also refreshed here every fifth call,
                ' whether or not their tracers are enabled.
                If frmFuelGrid.Visible = True Then
                    frmFuelGrid.updateCursor()
                End If
                If frm3DFuelPlot.Visible = True Then
                    frm3DFuelPlot.reDrawSurface()
                End If

                If frmIgnitionGrid.Visible = True Then
                    frmIgnitionGrid.updateCursor()
                End If

                If frm3DIgnitionPlot.Visible = True Then
                    frm3DIgnitionPlot.reDrawSurface()
                End If

                ' Data expander values are read from the ECU only while its window is visible, so
                ' this read happens at most once every five calls.
                If frmDataExpander.Visible = True Then
                    readDataExpanderData()
                    frmDataExpander.updateValues()
                End If

                If frmDisplayArray(0).Visible = True Then
                    frmDisplayArray(0).updateValues()
                End If
                If frmDisplayArray(1).Visible = True Then
                    frmDisplayArray(1).updateValues()
                End If
                If frmDisplayArray(2).Visible = True Then
                    frmDisplayArray(2).updateValues()
                End If

                If frmTps.Visible = True Then
                    frmTps.updateValues()
                End If

                Dim flag As Boolean
                ' Configuration errors are checked once per five-call cycle, at the end of the
                ' case 4 group.
                flag = checkForConfigErrors()
        End Select

    End Sub
    ''' <summary>
    ''' Gives the six status labels etched left and right borders and blank placeholder text, and
    ''' marks label 3 with a yellow background and black text. UpdateStatusBar then fills in the
    ''' actual contents.
    ''' </summary>
    Private Sub SetupStatusBar()
        StatusBarLabel1.BorderSides = ToolStripStatusLabelBorderSides.Left Or ToolStripStatusLabelBorderSides.Right
        StatusBarLabel1.BorderStyle = Border3DStyle.Etched
        StatusBarLabel1.DisplayStyle = ToolStripItemDisplayStyle.Text
        StatusBarLabel1.Text = "      "

        StatusBarLabel2.BorderSides = ToolStripStatusLabelBorderSides.Left Or ToolStripStatusLabelBorderSides.Right
        StatusBarLabel2.BorderStyle = Border3DStyle.Etched
        StatusBarLabel2.DisplayStyle = ToolStripItemDisplayStyle.Text
        StatusBarLabel2.Text = "      "

        StatusBarLabel3.BorderSides = ToolStripStatusLabelBorderSides.Left Or ToolStripStatusLabelBorderSides.Right
        StatusBarLabel3.BorderStyle = Border3DStyle.Etched
        StatusBarLabel3.DisplayStyle = ToolStripItemDisplayStyle.Text
        StatusBarLabel3.Text = "      "
        StatusBarLabel3.BackColor = Color.Yellow
        StatusBarLabel3.ForeColor = Color.Black

        StatusBarLabel4.BorderSides = ToolStripStatusLabelBorderSides.Left Or ToolStripStatusLabelBorderSides.Right
        StatusBarLabel4.BorderStyle = Border3DStyle.Etched
        StatusBarLabel4.DisplayStyle = ToolStripItemDisplayStyle.Text
        StatusBarLabel4.Text = "      "

        StatusBarLabel5.BorderSides = ToolStripStatusLabelBorderSides.Left Or ToolStripStatusLabelBorderSides.Right
        StatusBarLabel5.BorderStyle = Border3DStyle.Etched
        StatusBarLabel5.DisplayStyle = ToolStripItemDisplayStyle.Text
        StatusBarLabel5.Text = "      "

        StatusBarLabel6.BorderSides = ToolStripStatusLabelBorderSides.Left Or ToolStripStatusLabelBorderSides.Right
        StatusBarLabel6.BorderStyle = Border3DStyle.Etched
        StatusBarLabel6.DisplayStyle = ToolStripItemDisplayStyle.Text
        StatusBarLabel6.Text = "      "

        UpdateStatusBar()

    End Sub


End Class
