' Restores the program's saved tool windows at startup and routes the toolbar's add, subtract,
' multiply, divide and smooth actions to whichever grid window has focus. SetupAllWindows walks
' the saved open flags and maps each one to an opener. Most openers call the target form's
' SetupWindow and then BringToFront. AddMultiply and Smooth both dispatch on windowWithFocus, a
' numbering separate from the saved-window slot numbers. Option Strict Off matters here:
' AddMultiply assigns toolbar text straight to Single values and relies on implicit conversion,
' which throws on non-numeric text.
Option Strict Off
Option Explicit On
Imports System.Math
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The extra array is decoded and the ECU notes are set up before the loop, so every window
    ''' opened below is set up after both steps. The loop runs only when passwordValidFlag is set,
    ''' but updateAllFormsWithUnits runs either way.
    ''' </summary>
    Sub SetupAllWindows()

        frmEthernet.decodeExtraArray()                                         'put extra array in rigth format
        SetupEcuNotes()

        Dim index As Integer
        If passwordValidFlag Then
            ' Saved slots are one-based (1 to 88), and the selector below is the slot number minus
            ' one. Slot 1 gives case 0 and opens the fuel grid; slot 88 gives case 87 and opens
            ' oil injection.
            For index = 1 To 88
                If saveWindow(index).open Then
                    ' The cases are listed out of numeric order, which is harmless because at most
                    ' one matches. For example, slot 52 gives case 51 and opens OpenAnalog1. Every
                    ' selector from 0 to 87 has a Case, so adding a slot means widening the loop
                    ' and adding a matching Case.
                    Select Case index - 1
                        Case 0 : OpenFuelGrid()
                        Case 1 : OpenIgnitionGrid()
                        Case 2 : OpenDataGrid()
                        Case 3 : OpenSetup()
                        Case 5 : Open3dIgnitionPlot()
                        Case 4 : Open3dFuelPlot()
                        Case 6 : OpenOutputDiagnostics()
                        Case 7 : OpenTriggerDiagnostics()
                        Case 8 : OpenComp()
                        Case 9 : OpenAccel()
                        Case 77 : openCanBus()
                        Case 10 : OpenCylinder()
                        Case 51 : OpenAnalog1()
                        Case 12 : OpenDigitalInput()
                        Case 13 : openDigitalOutput()
                        ' Empty cases (14, 29, 30, 50, 58) still match, so they never reach Case
                        ' Else. A saved open flag for those slots does nothing.
                        Case 14
                        Case 15 : OpenFuelFactors()
                        Case 16 : OpenIgnitionFactors()
                        Case 17 : OpenStatus()
                        Case 69 : OpenStatus1()
                        Case 18 : OpenDesiredLambdaGrid()
                        Case 19 : OpenSystemColors()
                        Case 20 : OpenDataAcquisition()
                        Case 29
                        Case 21 : OpenInputDiagnostics()
                        Case 22 : OpenIac()
                        Case 84 : openKnock()
                        Case 23 : OpenYfz()
                        Case 24 : OpenLambda()
                        Case 26 : OpenLambdaArray()
                        Case 25 : OpenRealTimePlot()
                        Case 28 : Open3dLambdaCorrectionPlot()
                        Case 27 : Open3dLambdaDesiredPlot()
                        Case 30
                        Case 50
                        Case 31 : OpenSensor()
                        Case 32 : OpenDataUser()
                        Case 33 : OpenDataAcquisitionSetup()
                        Case 34 : OpenPeakAndHold()
                        Case 35 : OpenBasic()
                        ' Numbered windows map by offset. Slots 37–44 open PWM windows 0–7, slots
                        ' 46–49 open CompA 0–3, slots 83–84 open CompB 0–1, slots 60–67 open user
                        ' windows 0–7, and slots 72–74 open displays 0–2.
                        Case 36 : OpenPwm(0, True)
                        Case 37 : OpenPwm(1, True)
                        Case 38 : OpenPwm(2, True)
                        Case 39 : OpenPwm(3, True)
                        Case 40 : OpenPwm(4, True)
                        Case 41 : OpenPwm(5, True)
                        Case 42 : OpenPwm(6, True)
                        Case 43 : OpenPwm(7, True)
                        Case 44 : OpenNotes()
                        Case 45 : OpenCompA(0)
                        Case 46 : OpenCompA(1)
                        Case 47 : OpenCompA(2)
                        Case 48 : OpenCompA(3)
                        Case 82 : OpenCompB(0)
                        Case 83 : OpenCompB(1)
                        Case 49 : OpenFuelAngle()
                        Case 52 : OpenTractionControl()
                        Case 78 : openLaunchControl()
                        Case 85 : openAntiLagControl()
                        Case 53 : OpenSecondaryTables()
                        Case 54 : openExtra()
                        Case 55 : Open2dGraph()
                        Case 56 : Open3dGraph()
                        Case 57 : OpenEthernetSetup()
                        Case 58
                        Case 59 : openUser(0)
                        Case 60 : openUser(1)
                        Case 61 : openUser(2)
                        Case 62 : openUser(3)
                        Case 63 : openUser(4)
                        Case 64 : openUser(5)
                        Case 65 : openUser(6)
                        Case 66 : openUser(7)
                        Case 11 : OpenLight()
                        Case 67 : OpenCylinderFuel()
                        Case 68 : openDigitalNames()
                        Case 70 : OpenDataExpander()
                        Case 71 : openDisplay(0)
                        Case 72 : openDisplay(1)
                        Case 73 : openDisplay(2)
                        Case 74 : openSlider()
                        Case 75 : openStart()
                        Case 76 : openEtc()
                        Case 79 : openUav()
                        Case 80 : openSpeedLimit()
                        Case 81 : openChargeTime()
                        Case 86 : OpenDigitalInputModify()
                        Case 87 : openOilInjection()
                        Case Else
                            ' The message reports the one-based slot number, not the selector
                            ' value that failed to match.
                            MsgBox("Window " & index & " not defined!")
                    End Select
                End If
            Next index
        End If

        updateAllFormsWithUnits()
    End Sub

    ''' <summary>
    ''' Same two-step pattern as most openers in this file: the form configures itself through
    ''' SetupWindow, and BringToFront then raises it above the other windows.
    ''' </summary>
    Sub openSlider()
        frmSlider.SetupWindow()
        frmSlider.BringToFront()
    End Sub

    ''' <summary>
    ''' The index selects an element of frmDisplayArray. SetupAllWindows passes 0, 1 or 2.
    ''' </summary>
    Sub openDisplay(ByVal index As Integer)
        frmDisplayArray(index).SetupWindow()
        frmDisplayArray(index).BringToFront()
    End Sub


    Sub openCompMap()
        frmCompMap.SetupWindow()
        frmCompMap.BringToFront()
    End Sub

    Sub OpenSystemColors()
        frmSystemColors.SetupWindow()
        frmSystemColors.BringToFront()
    End Sub

    Sub OpenBasic()
        frmBasic.SetupWindow()
        frmBasic.BringToFront()
    End Sub

    Sub OpenDesiredLambdaGrid()
        frmDesiredLambdaGrid.SetupWindow()
        frmDesiredLambdaGrid.BringToFront()
    End Sub

    ''' <summary>
    ''' When ignitionOnlyFlag is set, the fuel grid is not set up or raised at all, so a saved open
    ''' flag for it has no effect.
    ''' </summary>
    Sub OpenFuelGrid()
        If Not ignitionOnlyFlag Then
            frmFuelGrid.SetupWindow()
            frmFuelGrid.BringToFront()
        End If
    End Sub

    Private Sub openEtc()

    End Sub

    Private Sub openSpeedLimit()
        frmSpeedLimit.SetupWindow()
        frmSpeedLimit.BringToFront()
    End Sub


    Private Sub openChargeTime()
        frmChargeTime.SetupWindow()
        frmChargeTime.BringToFront()
    End Sub

    Private Sub openUav()
        frmUav.SetupWindow()
        frmUav.BringToFront()
    End Sub

    Private Sub openLaunchControl()
        frmLaunchControl.SetupWindow()
        frmLaunchControl.BringToFront()
    End Sub


    Private Sub openAntiLagControl()
        frmAntiLagControl.SetupWindow()
        frmAntiLagControl.BringToFront()
    End Sub


    Private Sub OpenTractionControl()
        frmTractionControl.SetupWindow()
        frmTractionControl.BringToFront()
    End Sub

    Sub OpenCylinder()
        frmCylinderIgnition.SetupWindow()
        frmCylinderIgnition.BringToFront()
    End Sub

    Sub OpenCylinderFuel()
        frmCylinderFuel.SetupWindow()
        frmCylinderFuel.BringToFront()
    End Sub

    Sub OpenLight()
        frmLight.SetupWindow()
        frmLight.BringToFront()
    End Sub

    Sub OpenAnalog1()
        frmAnalog1.SetupWindow()
        frmAnalog1.BringToFront()
    End Sub

    Sub openCanBus()
        frmCanBus.SetupWindow()
        frmCanBus.BringToFront()
    End Sub

    Sub OpenAccel()
        frmAccel.SetupWindow()
        frmAccel.BringToFront()
    End Sub

    Sub OpenFuelAngle()
        frmFuelAngle.SetupWindow()
        frmFuelAngle.BringToFront()
    End Sub

    Sub OpenComp()
        frmComp.SetupWindow()
        frmComp.BringToFront()
    End Sub

    Sub OpenTriggerDiagnostics()
        frmTriggerDiagnostics.SetupWindow()
        frmTriggerDiagnostics.BringToFront()
    End Sub

    Sub Open2dGraph()
        frm2dGraph.SetupWindow()
        frm2dGraph.BringToFront()
    End Sub

    ''' <summary>
    ''' Redraws only while the 2D graph is visible, so a hidden graph is not updated.
    ''' </summary>
    Sub draw2Dgraph()
        If frm2dGraph.Visible Then
            frm2dGraph.updateGraph()
        End If
    End Sub

    Sub OpenIgnitionGrid()
        frmIgnitionGrid.SetupWindow()
        frmIgnitionGrid.BringToFront()
    End Sub

    Sub OpenDataGrid()
        frmData.SetupWindow()
        frmData.BringToFront()
    End Sub

    Sub OpenDataUser()
        frmDataUser.SetupWindow()
        frmDataUser.BringToFront()
    End Sub

    Sub OpenSetup()
        frmSetup.SetupWindow()
        frmSetup.BringToFront()
    End Sub

    Sub OpenSensor()
        frmSensor.SetupWindow()
        frmSensor.BringToFront()
    End Sub

    ''' <summary>
    ''' Unlike the other openers, this one shows the tables form modally with this form as owner.
    ''' The call blocks until the dialog closes.
    ''' </summary>
    Sub OpenTables()
        frmTables.ShowDialog(Me)
    End Sub

    Sub OpenDataExpander()
        frmDataExpander.SetupWindow()
        frmDataExpander.BringToFront()
    End Sub

    Sub OpenSecondaryTables()
        frmSecondaryTables.SetupWindow()
        frmSecondaryTables.BringToFront()
    End Sub

    Sub OpenFuelFactors()
        frmFuelFactors.SetupWindow()
        frmFuelFactors.BringToFront()
    End Sub

    Sub OpenIgnitionFactors()
        frmIgnitionFactors.SetupWindow()
        frmIgnitionFactors.BringToFront()
    End Sub

    ''' <summary>
    ''' After raising it, the plot is made an owned window of this form. Owned forms stay above
    ''' their owner and minimize with it. TopMost is cleared so the plot does not float over other
    ''' applications.
    ''' </summary>
    Sub Open3dIgnitionPlot()

        frm3DIgnitionPlot.SetupWindow()
        frm3DIgnitionPlot.BringToFront()


        frm3DIgnitionPlot.Owner = Me
        frm3DIgnitionPlot.TopMost = False
    End Sub

    ''' <summary>
    ''' Same owned, non-top-most arrangement as the 3D ignition plot, and repeated for the fuel and
    ''' lambda 3D plots below.
    ''' </summary>
    Sub Open3dGraph()

        frm3dGraph.SetupWindow()
        frm3dGraph.BringToFront()
        frm3dGraph.Owner = Me
        frm3dGraph.TopMost = False
    End Sub

    Sub Open3dFuelPlot()

        frm3DFuelPlot.SetupWindow()
        frm3DFuelPlot.BringToFront()
        frm3DFuelPlot.Owner = Me
        frm3DFuelPlot.TopMost = False
    End Sub

    Sub Open3dLambdaDesiredPlot()

        frm3DLambdaDesired.SetupWindow()
        frm3DLambdaDesired.BringToFront()
        frm3DLambdaDesired.Owner = Me
        frm3DLambdaDesired.TopMost = False
    End Sub

    Sub Open3dLambdaCorrectionPlot()

        frm3DLambdaCorrection.SetupWindow()
        frm3DLambdaCorrection.BringToFront()
        frm3DLambdaCorrection.Owner = Me
        frm3DLambdaCorrection.TopMost = False
    End Sub

    Sub OpenOutputDiagnostics()
        frmOutputDiagnostics.SetupWindow()
        frmOutputDiagnostics.BringToFront()
    End Sub

    Sub openDigitalNames()
        frmDigitalNames.SetupWindow()
        frmDigitalNames.BringToFront()
    End Sub

    ''' <summary>
    ''' The menu item uses the same opener that SetupAllWindows calls when restoring slot 69.
    ''' </summary>
    Private Sub menuDigitalNames_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuDigitalNames.Click
        openDigitalNames()
    End Sub

    Sub OpenDigitalInputModify()
        frmDigitalInputModify.SetupWindow()
        frmDigitalInputModify.BringToFront()
    End Sub

    Sub openOilInjection()
        frmOilInjection.SetupWindow()
        frmOilInjection.BringToFront()
    End Sub


    Sub OpenDigitalInput()
        frmDigitalInput.SetupWindow()
        frmDigitalInput.BringToFront()
    End Sub

    Sub openDigitalOutput()
        frmDigitalOutput.SetupWindow()
        frmDigitalOutput.BringToFront()
    End Sub

    Sub OpenStatus()
        frmStatus.SetupWindow()
        frmStatus.BringToFront()
    End Sub

    Sub OpenStatus1()
        frmStatus1.SetupWindow()
        frmStatus1.BringToFront()
    End Sub


    Sub OpenDataAcquisitionChannel()

    End Sub

    Sub OpenDataAcquisition()
        frmDataAcquisition.SetupWindow()
        frmDataAcquisition.BringToFront()
    End Sub

    Sub OpenDataAcquisitionSetup()
        frmSetupUserData.SetupWindow()
        frmSetupUserData.BringToFront()
    End Sub

    Sub OpenPeakAndHold()
        frmPeakAndHold.SetupWindow()
        frmPeakAndHold.BringToFront()
    End Sub


    Sub OpenInputDiagnostics()
        frmInputDiagnostics.SetupWindow()
        frmInputDiagnostics.BringToFront()
    End Sub

    Sub OpenLambda()
        frmLambda.SetupWindow()
        frmLambda.BringToFront()
    End Sub

    Sub OpenLambdaArray()
        frmLambdaArray.SetupWindow()
        frmLambdaArray.BringToFront()
    End Sub

    Sub openStart()
        frmStart.SetupWindow()
        frmStart.BringToFront()
    End Sub

    Sub openKnock()
        frmKnock.SetupWindow()
        frmKnock.BringToFront()
    End Sub

    Sub OpenIac()
        frmIac.SetupWindow()
        frmIac.BringToFront()
    End Sub

    Sub OpenYfz()
        frmYfz.SetupWindow()
        frmYfz.BringToFront()
    End Sub

    Sub OpenRealTimePlot()
        frmRealTimePlot.SetupWindow()
        frmRealTimePlot.BringToFront()
    End Sub


    Sub OpenEthernetSetup()
        frmEthernetSetup.SetupWindow()
        frmEthernetSetup.BringToFront()
    End Sub

    ''' <summary>
    ''' Process.Start on the file path lets the shell open it with its associated viewer. Any
    ''' failure, such as a missing file or no associated program, is caught and shown with the
    ''' exception text instead of propagating.
    ''' </summary>
    Sub OpenBrowserHelpFile()

        Try

            Process.Start(startUpDirectory & "\" & HELP_FILE_NAME_PDF)
        Catch ex As Exception
            Me.myMsgBox("Can't load Help File!" & vbNewLine & vbNewLine & ex.Message, myMsgBoxType.Ok)
        End Try
    End Sub

    ''' <summary>
    ''' Same shell-open and catch pattern as the help file, for the wiring diagram.
    ''' </summary>
    Sub OpenBrowserWireDiagram()

        Try

            Process.Start(startUpDirectory & "\" & HELP_FILE_WIRE_DIAGRAM)
        Catch ex As Exception
            Me.myMsgBox("Can't load Wiring Diagram!" & vbNewLine & vbNewLine & ex.Message, myMsgBoxType.Ok)
        End Try
    End Sub


    ''' <summary>
    ''' The four toolbar buttons map to AddMultiply codes: 1 add, 2 subtract, 3 multiply, 4 divide.
    ''' </summary>
    Private Sub ToolStripMultButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripMultButton.Click
        Me.AddMultiply(3)
    End Sub

    Private Sub ToolStripDivideButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripDivideButton.Click
        Me.AddMultiply(4)
    End Sub

    Private Sub ToolStripSubButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripSubButton.Click
        Me.AddMultiply(2)
    End Sub

    Private Sub ToolStripMenuAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripAddButton.Click
        Me.AddMultiply(1)
    End Sub

    ''' <summary>
    ''' Builds an (add, multiply) pair in which the unused operation is neutral, with add 0 or
    ''' multiply 1. The pair is then passed to the focused grid's ModifyGrid. Example: divide with
    ''' text "2" gives add 0 and multiply 0.5.
    ''' </summary>
    Sub AddMultiply(ByVal index As Integer)

        Dim addValue, multiplyValue, maxChange As Single
        Dim integerIndex As Integer

        If index = 1 Or index = 2 Then
            multiplyValue = 1
            ' Implicit string-to-Single conversion. Empty or non-numeric text throws, and the
            ' value falls back to 0, which makes the add a no-op.
            Try
                addValue = ToolStripAddSubText.Text
            Catch
                addValue = 0
            End Try
        End If

        If index = 3 Or index = 4 Then
            addValue = 0
            Try
                ' Bad multiply/divide text falls back to 1, which leaves the grid values unscaled.
                multiplyValue = ToolStripMultDivideText.Text
            Catch
                multiplyValue = 1
            End Try
        End If

        ' Subtract reuses the add text and negates it, and divide reuses the multiply text and
        ' inverts it. A divisor of 0 becomes 1, meaning no change, instead of dividing by zero.
        ' Example: divide by "4" gives multiply 0.25.
        Select Case index
            Case 1
            Case 2 : addValue = -addValue
            Case 3
            Case 4
                Try
                    If multiplyValue = 0 Then
                        multiplyValue = 1
                    Else
                        multiplyValue = 1.0 / multiplyValue
                    End If
                Catch
                    multiplyValue = 1
                End Try
            Case Else : MsgBox("Unknown AddMultiplyIndex")
        End Select

        ' Recognised focus codes are 1 (fuel), 2 (ignition), 9 (comp), 15 (tables), 19 (desired
        ' lambda) and 50 (fuel angle). Any other code shows "Nothing Selected!" and changes
        ' nothing.
        integerIndex = windowWithFocus
        Select Case integerIndex
            Case 1
                ' Smallest add step allowed on the fuel grid: (openTimeRangeType + 1) × 4 / 256.
                ' Example: range type 0 gives 0.015625, and range type 1 gives 0.03125. A nonzero
                ' add smaller in magnitude is pushed out to ±maxChange. A zero add, as in multiply
                ' and divide, passes through unchanged.
                maxChange = (engineData.openTimeRangeType + 1) * 4 / 256
                If addValue > 0 Then
                    If addValue < maxChange Then
                        addValue = maxChange
                        ' The text box is rewritten so the user sees the step actually applied.
                        ' With range type 1 and an add of 0.01, the value becomes 0.03125 and the
                        ' box shows "0.03".
                        ToolStripAddSubText.Text = maxChange.ToString("F2")
                    End If
                End If
                If addValue < 0 Then
                    If addValue > -maxChange Then
                        addValue = -maxChange
                        ' The box shows the positive magnitude because it holds the unsigned
                        ' amount. The subtract button negates it when read.
                        ToolStripAddSubText.Text = maxChange.ToString("F2")
                    End If
                End If
                frmFuelGrid.ModifyGrid(addValue, multiplyValue)
            Case 2
                frmIgnitionGrid.ModifyGrid(addValue, multiplyValue)

            Case 9
                frmComp.ModifyGrid(addValue, multiplyValue)
            Case 15
                frmTables.ModifyGrid(addValue, multiplyValue)
            Case 19
                frmDesiredLambdaGrid.ModifyGrid(addValue, multiplyValue)
            Case 50
                frmFuelAngle.ModifyGrid(addValue, multiplyValue)
            Case Else : myMsgBox("Nothing Selected!", myMsgBoxType.Critical)
        End Select


    End Sub

    ''' <summary>
    ''' Toolbar entry point for smoothing the grid in the focused window.
    ''' </summary>
    Private Sub ToolStripSmoothButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripSmoothButton.Click
        Smooth()
    End Sub

    ''' <summary>
    ''' Uses the same windowWithFocus codes as AddMultiply and calls the matching form's smoothing
    ''' routine; VB name matching ignores case, so smooth and Smooth resolve alike. It is public, so
    ''' other code can trigger smoothing without the toolbar.
    ''' </summary>
    Public Sub Smooth()

        Select Case windowWithFocus
            Case 1
                frmFuelGrid.smooth()
            Case 2
                frmIgnitionGrid.smooth()

            Case 9
                frmComp.Smooth()
            Case 15
                frmTables.Smooth()
            Case 19
                frmDesiredLambdaGrid.smooth()
            Case 50
                frmFuelAngle.Smooth()
            Case Else : myMsgBox("Nothing Selected to Smooth!", myMsgBoxType.Critical)
        End Select
    End Sub
End Class
