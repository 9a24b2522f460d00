' Keeps the input, output and calibration settings in engineData consistent, and refreshes
' whichever editor forms are open. The model-specific and smart-coil routines rewrite slots in
' digitalInputType and digitalOutputType. They send the arrays through
' frmEthernet.WriteDigitalArrays only when a slot was written, then refresh only forms whose
' Visible flag is set. Other routines rebuild unit and label strings in realTimeData, turn the two
' lambda-control disable values into readable text, and load a fixed MAF calibration. The three
' smoothing functions apply small weighted-average kernels to a UInt16 table and return a new
' array, reading only from the input.
Partial Module frmGlobal

#Region "Variables pointed to different cells depending on system specifics"
#End Region


#Region "Constants"

    '=======================================================================
    'Remote Work stuff (DpcParameters)
    '=======================================================================

#End Region

#Region "Situation Specifics"
    'Current Engine calibration conditions

#End Region

    ''' <summary>
    ''' Handles three bits of modelSpecificSetup in turn: &amp;H1 for the starter, &amp;H2 for the
    ''' clutch and &amp;H20 for the fuel light. With a bit set and modelConfig equal to 1, the
    ''' feature is forced into its fixed slot. With a bit set and any other modelConfig, nothing is
    ''' touched. With the bit clear, every slot holding that type is reset to OFF. For example,
    ''' modelSpecificSetup = &amp;H2 with modelConfig = 1 puts the clutch on input index 5 and
    ''' clears any starter and fuel-light slots.
    ''' </summary>
    Public Sub adjustModelSpecificInsAndOuts()
        ' Shared by all three blocks, so the arrays are sent at most once, after every feature has
        ' been handled.
        Dim cellChange As Boolean = False
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim m As Integer
        Dim tmpByte As Byte
        Dim tmpByte1 As Byte
        Dim tmpByte2 As Byte

        If ((engineData.modelSpecificSetup And &H1) <> 0) Then
            tmpByte = engineData.modelConfig
            'Model specific
            Select Case tmpByte
                Case 1
                    'Starter in use
                    'Fix starter in use if conflicts
                    'Set Digital Input number 2 for starter input 
                    engineData.digitalInputType(1) = DIGITAL_INPUT_TYPE_STARTER
                    'Set Digital Output number 1 for starter input 
                    engineData.digitalOutputType(0) = DIGITAL_OUTPUT_TYPE_STARTER
                    ' Set even when the slots already held these types, so model 1 with this bit
                    ' always leads to a write below.
                    cellChange = True
                Case Else
            End Select
        Else
            'Make sure starter is not set in a digital input
            For i = 0 To UBound(engineData.digitalInputType)
                ' Scans every input, not only index 1, so a starter assigned anywhere else is
                ' removed too.
                If (engineData.digitalInputType(i) = DIGITAL_INPUT_TYPE_STARTER) Then
                    'Set starter type to off
                    engineData.digitalInputType(i) = DIGITAL_INPUT_TYPE_OFF
                    cellChange = True
                End If
            Next
            'Make sure starter is not set in a digital output
            For m = 0 To UBound(engineData.digitalOutputType)
                If (engineData.digitalOutputType(m) = DIGITAL_OUTPUT_TYPE_STARTER) Then
                    'Set starter type to off
                    engineData.digitalOutputType(m) = DIGITAL_OUTPUT_TYPE_OFF
                    cellChange = True
                End If
            Next
        End If

        ' The clutch uses only a digital input, so only the input array is cleaned when this bit
        ' is clear.
        If ((engineData.modelSpecificSetup And &H2) <> 0) Then
            tmpByte1 = engineData.modelConfig
            'Model specific
            Select Case tmpByte1
                Case 1
                    'Clutch in use
                    'Fix clutch in use if conflicts
                    'Set Digital Input number 6 for Clutch input 
                    engineData.digitalInputType(5) = DIGITAL_INPUT_TYPE_CLUTCH
                    cellChange = True
                Case Else
            End Select
        Else
            'Make sure Clutch is not set in a digital input
            For j = 0 To UBound(engineData.digitalInputType)
                If (engineData.digitalInputType(j) = DIGITAL_INPUT_TYPE_CLUTCH) Then
                    'Set Clutch type to off
                    engineData.digitalInputType(j) = DIGITAL_INPUT_TYPE_OFF
                    cellChange = True
                End If
            Next
        End If

        ' Only bits &H1, &H2 and &H20 are tested in this routine; other bits of modelSpecificSetup
        ' have no effect here.
        If ((engineData.modelSpecificSetup And &H20) <> 0) Then
            tmpByte2 = engineData.modelConfig
            'Model specific
            Select Case tmpByte2
                Case 1
                    'Fuel Light in use
                    'Fix fuel light in use if conflicts
                    'Set Digital Output number 3 for fuel pump light output 
                    engineData.digitalOutputType(2) = DIGITAL_OUTPUT_TYPE_FUEL_LIGHT
                    cellChange = True
                Case Else
            End Select
        Else
            'Make sure fuel light is not set in a digital output
            For k = 0 To UBound(engineData.digitalOutputType)
                If (engineData.digitalOutputType(k) = DIGITAL_OUTPUT_TYPE_FUEL_LIGHT) Then
                    'Set fuel light pump to off
                    engineData.digitalOutputType(k) = DIGITAL_OUTPUT_TYPE_OFF
                    cellChange = True
                End If
            Next
        End If

        ' One write covers changes from all three blocks; nothing is sent when no block wrote a
        ' slot.
        If (cellChange = True) Then
            'write out arrays and update any forms that are open
            frmEthernet.WriteDigitalArrays()
        End If

        ' Open forms are refreshed even when nothing changed, so they always reflect the current
        ' engineData.
        If (frmDigitalInput.Visible = True) Then
            frmDigitalInput.UpdateForm()
        End If
        If (frmDigitalOutput.Visible = True) Then
            frmDigitalOutput.UpdateForm()
        End If
    End Sub

    ''' <summary>
    ''' Returns every input and output type to OFF, every analogCutChannel entry to 0 and every user
    ''' channel to USER_CHANNEL_NONE. It then sends both the digital and the analog arrays without
    ''' checking for a change, and rebuilds the open forms to match.
    ''' </summary>
    Public Sub resetInsAndOuts()

        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim m As Integer

        For i = 0 To UBound(engineData.digitalInputType)
            engineData.digitalInputType(i) = DIGITAL_INPUT_TYPE_OFF
        Next

        For j = 0 To UBound(engineData.digitalOutputType)
            engineData.digitalOutputType(j) = DIGITAL_OUTPUT_TYPE_OFF
        Next

        For k = 0 To UBound(engineData.analogCutChannel)
            engineData.analogCutChannel(k) = 0
        Next
        For m = 0 To UBound(engineData.user)
            engineData.user(m).channel = USER_CHANNEL_NONE
        Next
        ' Both writes run unconditionally, unlike the change-tracked writes elsewhere in this
        ' module.
        frmEthernet.WriteDigitalArrays()
        frmEthernet.WriteAnalogArrays()
        'Update any forms that need updated
        If (frmDigitalInput.Visible = True) Then
            ' The input form gets SetupWindow here and UpdateForm below, so its layout is rebuilt
            ' before its values are refreshed.
            frmDigitalInput.SetupWindow()
        End If
        If (frmAnalog1.Visible = True) Then
            frmAnalog1.updateWindow()
        End If

        If (frmDigitalInput.Visible = True) Then
            frmDigitalInput.UpdateForm()
        End If
        If (frmDigitalOutput.Visible = True) Then
            frmDigitalOutput.UpdateForm()
        End If

    End Sub

    ''' <summary>
    ''' Refreshes each open form that shows user-assigned channel names. Closed forms are skipped,
    ''' and each PWM window is checked on its own.
    ''' </summary>
    Public Sub updateAllFormsWithUserNames()

        Dim n As Integer

        If (frmDataAcquisitionChannel.Visible = True) Then
            frmDataAcquisitionChannel.updateValues()
        End If
        If (frmCanBus.Visible = True) Then
            frmCanBus.loadData()
        End If
        If (frmStart.Visible = True) Then
            frmStart.loadData()
        End If

        ' UBound covers every PWM window, open or not; only the visible ones get UpdateText.
        For n = 0 To UBound(frmMain.frmPwmArray)
            If (frmMain.frmPwmArray(n).Visible = True) Then
                frmMain.frmPwmArray(n).UpdateText()
            End If
        Next
        If (frmLambda.Visible = True) Then
            frmLambda.updateValues()
        End If
        If (frmIac.Visible = True) Then
            frmIac.loadData()
        End If
    End Sub

    ''' <summary>
    ''' A narrower refresh for input names: only the data acquisition channel list and the digital
    ''' input form are touched.
    ''' </summary>
    Public Sub updateDigitalInputNames()

        If (frmDataAcquisitionChannel.Visible = True) Then
            frmDataAcquisitionChannel.updateValues()
        End If

        If (frmDigitalInput.Visible = True) Then
            frmDigitalInput.UpdateForm()
        End If
    End Sub

    ''' <summary>
    ''' Refreshes the forms that list output names, including every open PWM window, then rebuilds
    ''' the PWM menu in frmMain.
    ''' </summary>
    Public Sub updateDigitalOutputNames()

        Dim i As Integer

        If (frmDataAcquisitionChannel.Visible = True) Then
            frmDataAcquisitionChannel.updateValues()
        End If
        If (frmDigitalOutput.Visible = True) Then
            frmDigitalOutput.UpdateForm()
        End If
        If (frmOutputDiagnostics.Visible = True) Then
            frmOutputDiagnostics.updateForm()
        End If

        If (frmDigitalOutput.Visible = True) Then
            frmDigitalOutput.UpdateForm()
        End If
        For i = 0 To UBound(frmMain.frmPwmArray)
            If (frmMain.frmPwmArray(i).Visible = True) Then
                frmMain.frmPwmArray(i).updateForm()
            End If
        Next
        ' Called without a Visible check, unlike the form refreshes above, so it runs every time.
        frmMain.updatePwmMenu()

    End Sub

    ''' <summary>
    ''' Picks the labels from lambdaDisplayType: 0 gives Lambda and any other value gives AFR. The
    ''' labels are written into realTimeData first, before the open forms that show lambda readings
    ''' are rebuilt.
    ''' </summary>
    Public Sub updateAllFormsWithLambdaUnits()

        Dim i As Integer

        If (engineData.lambdaDisplayType = 0) Then
            realTimeData.lambda1.label = "Lambda #1"
            realTimeData.lambda2.label = "Lambda #2"
        Else
            realTimeData.lambda1.label = "AFR #1"
            realTimeData.lambda2.label = "AFR #2"
        End If
        If (frmData.Visible = True) Then
            frmData.SetupWindow()
        End If
        ' Each window in frmMain.frmDisplayArray is checked on its own; closed ones are skipped.
        For i = 0 To UBound(frmMain.frmDisplayArray)
            If (frmMain.frmDisplayArray(i).Visible = True) Then
                frmMain.frmDisplayArray(i).createDisplayNameArray()
            End If
        Next

        If (frmLambda.Visible = True) Then
            frmLambda.updateValues()
        End If

        If (frmMain.frmDesiredLambdaGrid.Visible = True) Then
            frmMain.frmDesiredLambdaGrid.SetupWindow()
        End If
        ' The fuel grid only has its gradient cleared, rather than a full SetupWindow.
        If (frmMain.frmFuelGrid.Visible = True) Then
            frmMain.frmFuelGrid.clearGradient()
        End If
    End Sub

    ''' <summary>
    ''' Builds a multi-line reason text for lambda control being open loop. It returns an empty
    ''' string when lambdaEnable is not 1, and also when both disable values are 0. Otherwise it
    ''' starts with a header and appends a CrLf plus one reason for each set bit, following the
    ''' fixed order of the checks rather than bit order. Each of the low eight bits of both values
    ''' has a reason. For example, lambdaControlDisable1 = &amp;H11 and lambdaControlDisable2 = 0
    ''' give the header, then Cranking, then Coolant Temp.
    ''' </summary>
    Public Function decodeLambdaStatus() As String
        'If Control disables are active, say why
        If (engineData.lambdaEnable = 1) Then
            ' The header depends on both values together, so a reason from either one is always
            ' preceded by it.
            If ((realTimeData.lambdaControlDisable1 = 0) And (realTimeData.lambdaControlDisable2 = 0)) Then
                decodeLambdaStatus = ""
            Else
                decodeLambdaStatus = "Open Loop Because: "
            End If

            ' Each reason begins with CrLf, so the first reason sits on its own line below the
            ' header.
            If ((realTimeData.lambdaControlDisable1 And &H10) <> 0) Then
                decodeLambdaStatus = decodeLambdaStatus & ControlChars.CrLf & "Cranking"
            End If
            If ((realTimeData.lambdaControlDisable1 And &H1) <> 0) Then
                decodeLambdaStatus = decodeLambdaStatus & ControlChars.CrLf & "Coolant Temp"
            End If
            If ((realTimeData.lambdaControlDisable1 And &H40) <> 0) Then
                decodeLambdaStatus = decodeLambdaStatus & ControlChars.CrLf & "User (desired lambda=0)"
            End If
            If ((realTimeData.lambdaControlDisable1 And &H20) <> 0) Then
                decodeLambdaStatus = decodeLambdaStatus & ControlChars.CrLf & "Fuel Disabled"
            End If
            If ((realTimeData.lambdaControlDisable1 And &H8) <> 0) Then
                decodeLambdaStatus = decodeLambdaStatus & ControlChars.CrLf & "Startup Time "
            End If
            If ((realTimeData.lambdaControlDisable1 And &H2) <> 0) Then
                decodeLambdaStatus = decodeLambdaStatus & ControlChars.CrLf & "TPS Rate"
            End If
            If ((realTimeData.lambdaControlDisable1 And &H4) <> 0) Then
                decodeLambdaStatus = decodeLambdaStatus & ControlChars.CrLf & "Accel"
            End If
            If ((realTimeData.lambdaControlDisable1 And &H80) <> 0) Then
                decodeLambdaStatus = decodeLambdaStatus & ControlChars.CrLf & "Digital Input"
            End If
            ' Bits of the second value: &H1 and &H2 report sensor 1 low and high, and &H10 and
            ' &H20 report sensor 2 low and high.
            If ((realTimeData.lambdaControlDisable2 And &H1) <> 0) Then
                decodeLambdaStatus = decodeLambdaStatus & ControlChars.CrLf & "Sensor #1 Low"
            End If
            If ((realTimeData.lambdaControlDisable2 And &H2) <> 0) Then
                decodeLambdaStatus = decodeLambdaStatus & ControlChars.CrLf & "Sensor #1 High"
            End If
            If ((realTimeData.lambdaControlDisable2 And &H10) <> 0) Then
                decodeLambdaStatus = decodeLambdaStatus & ControlChars.CrLf & "Sensor #2 Low"
            End If
            If ((realTimeData.lambdaControlDisable2 And &H20) <> 0) Then
                decodeLambdaStatus = decodeLambdaStatus & ControlChars.CrLf & "Sensor #2 High"
            End If
            If ((realTimeData.lambdaControlDisable2 And &H8) <> 0) Then
                decodeLambdaStatus = decodeLambdaStatus & ControlChars.CrLf & "Rpm Range"
            End If
            If ((realTimeData.lambdaControlDisable2 And &H4) <> 0) Then
                decodeLambdaStatus = decodeLambdaStatus & ControlChars.CrLf & "Load Range"
            End If
            If ((realTimeData.lambdaControlDisable2 And &H40) <> 0) Then
                decodeLambdaStatus = decodeLambdaStatus & ControlChars.CrLf & "Ignition Disable"
            End If
            If ((realTimeData.lambdaControlDisable2 And &H80) <> 0) Then
                decodeLambdaStatus = decodeLambdaStatus & ControlChars.CrLf & "Enable Delay"
            End If
        Else
            ' Disabled lambda control yields an empty string, even if disable bits are set.
            decodeLambdaStatus = ""
        End If
    End Function

    ''' <summary>
    ''' Returns a copy of inArray in which each cell strictly inside the window d1Min..d1Max by
    ''' d2Min..d2Max becomes a 3x3 weighted average. The cell itself has weight 9 and each of its
    ''' eight neighbours weight 1, all divided by 17. Cells on the window edge and outside it keep
    ''' their input values. The minimums must be at least 0 and the maximums at most the array's
    ''' upper bounds, because the outermost processed cells read neighbours lying on the window
    ''' edge.
    ''' </summary>
    Public Function smoothFilter(ByVal inArray As UInt16(,), ByVal d1Min As Integer, ByVal d1Max As Integer, ByVal d2Min As Integer, ByVal d2Max As Integer) As UInt16(,)
        Dim x As Integer
        Dim y As Integer
        Dim outArray(,) As UInt16
        Dim d1Size As Integer
        Dim d2Size As Integer
        Dim filterList(2, 2) As Single
        Dim j As Integer
        Dim k As Integer

        d1Size = UBound(inArray, 1)
        d2Size = UBound(inArray, 2)
        ReDim outArray(d1Size, d2Size)
        ' Kernel 1 1 1 / 1 9 1 / 1 1 1, so the cell itself counts for 9/17 of the result.
        filterList(0, 0) = 1 : filterList(1, 0) = 1 : filterList(2, 0) = 1
        filterList(0, 1) = 1 : filterList(1, 1) = 9 : filterList(2, 1) = 1
        filterList(0, 2) = 1 : filterList(1, 2) = 1 : filterList(2, 2) = 1
        ' Dividing by 17, the kernel's total, makes the weights sum to 1. A centre of 170 with all
        ' neighbours 0 becomes 170*9/17 = 90, while nine cells of 100 stay 100.
        For j = 0 To 2
            For k = 0 To 2
                filterList(j, k) = (filterList(j, k) / 17)
            Next
        Next

        'Copy outer rows
        For x = 0 To d1Size
            ' Copies every cell, not only outer rows, so anything the filter below does not reach
            ' is returned unchanged.
            For y = 0 To d2Size
                outArray(x, y) = inArray(x, y)
            Next
        Next

        ' Starts one past each minimum and stops one before each maximum, so the x-1, x+1, y-1 and
        ' y+1 reads stay inside the window.
        For x = d1Min + 1 To d1Max - 1
            For y = d2Min + 1 To d2Max - 1
                ' Sums in Single and converts back with CType, which rounds to the nearest whole
                ' number rather than truncating. Every read comes from inArray, so
                ' already-smoothed cells never feed into their neighbours.
                outArray(x, y) = CType(((filterList(0, 0) * CType(inArray(x - 1, y - 1), Single)) + _
                        (filterList(0, 1) * CType(inArray(x, y - 1), Single)) + _
                        (filterList(0, 2) * CType(inArray(x + 1, y - 1), Single)) + _
                        (filterList(1, 0) * CType(inArray(x - 1, y), Single)) + _
                        (filterList(1, 1) * CType(inArray(x, y), Single)) + _
                        (filterList(1, 2) * CType(inArray(x + 1, y), Single)) + _
                        (filterList(2, 0) * CType(inArray(x - 1, y + 1), Single)) + _
                        (filterList(2, 1) * CType(inArray(x, y + 1), Single)) + _
                        (filterList(1, 2) * CType(inArray(x + 1, y + 1), Single))), UInt16)
            Next
        Next
        Return (outArray)
    End Function

    ''' <summary>
    ''' A one-dimensional smoothing along the first index: each cell becomes (x-1 value + 3 * own
    ''' value + x+1 value) / 5. Every y from d2Min to d2Max inclusive is filtered, but d1Min and
    ''' d1Max themselves keep their input values. For example, 10, 20 and 40 along x give (10 + 60 +
    ''' 40) / 5 = 22 for the middle cell.
    ''' </summary>
    Public Function smoothFilterR(ByVal inArray As UInt16(,), ByVal d1Min As Integer, ByVal d1Max As Integer, ByVal d2Min As Integer, ByVal d2Max As Integer) As UInt16(,)
        Dim x As Integer
        Dim y As Integer
        Dim outArray(,) As UInt16
        Dim d1Size As Integer
        Dim d2Size As Integer
        Dim filterList(2) As Single
        Dim j As Integer

        d1Size = UBound(inArray, 1)
        d2Size = UBound(inArray, 2)
        ReDim outArray(d1Size, d2Size)
        ' Weights 1 3 1 divided by their total 5 sum to 1, so a flat row keeps its value.
        filterList(0) = 1 : filterList(1) = 3 : filterList(2) = 1
        For j = 0 To 2
            filterList(j) = (filterList(j) / 5)
        Next

        'Copy outer rows
        For x = 0 To d1Size
            For y = 0 To d2Size
                outArray(x, y) = inArray(x, y)
            Next
        Next

        ' y spans the whole window because no y neighbours are read; only x must stay one step
        ' inside the bounds.
        For y = d2Min To d2Max
            For x = d1Min + 1 To d1Max - 1

                'r= 1 3 1
                outArray(x, y) = CType(((filterList(0) * CType(inArray(x - 1, y), Single)) + _
                        (filterList(1) * CType(inArray(x, y), Single)) + _
                        (filterList(2) * CType(inArray(x + 1, y), Single))), UInt16)
            Next
        Next
        Return (outArray)
    End Function

    ''' <summary>
    ''' Uses the same 1 3 1 kernel as smoothFilterR, but along the second index, mixing the y-1, y
    ''' and y+1 cells. Every x from d1Min to d1Max is filtered, while d2Min and d2Max themselves
    ''' keep their input values. For example, 0, 50 and 0 along y give 150 / 5 = 30 for the middle
    ''' cell.
    ''' </summary>
    Public Function smoothFilterC(ByVal inArray As UInt16(,), ByVal d1Min As Integer, ByVal d1Max As Integer, ByVal d2Min As Integer, ByVal d2Max As Integer) As UInt16(,)
        Dim x As Integer
        Dim y As Integer
        Dim outArray(,) As UInt16
        Dim d1Size As Integer
        Dim d2Size As Integer
        Dim filterList(2) As Single
        Dim j As Integer

        d1Size = UBound(inArray, 1)
        d2Size = UBound(inArray, 2)
        ReDim outArray(d1Size, d2Size)
        filterList(0) = 1 : filterList(1) = 3 : filterList(2) = 1
        For j = 0 To 2
            filterList(j) = (filterList(j) / 5)
        Next

        'Copy outer rows
        For x = 0 To d1Size
            For y = 0 To d2Size
                outArray(x, y) = inArray(x, y)
            Next
        Next

        ' x spans the whole window because only y neighbours are read.
        For x = d1Min To d1Max
            For y = d2Min + 1 To d2Max - 1
                'c = 1
                '    3
                '    1
                outArray(x, y) = CType(((filterList(0) * CType(inArray(x, y - 1), Single)) + _
                        (filterList(1) * CType(inArray(x, y), Single)) + _
                        (filterList(2) * CType(inArray(x, y + 1), Single))), UInt16)
            Next
        Next

        Return (outArray)
    End Function

    ''' <summary>
    ''' Manages the smart-coil assignment of digital outputs 6 through 9. On hardwareId 5, all four
    ''' are forced to SMART_COIL whatever smartCoilEnable holds. Otherwise, when enabled, outputs 6
    ''' to k are set and lastCell to 9 are cleared, with k and lastCell taken from the cylinder
    ''' count under sequential ignition. When disabled, any of the four holding SMART_COIL is
    ''' cleared. Only slots that actually change set cellChanged, so the write and refresh at the
    ''' end happen only when an output moved.
    ''' </summary>
    Public Sub setupSmartCoils()
        Dim cellChanged As Boolean = False
        Dim lastCell As Integer
        Dim i As Integer
        Dim j As Integer
        Dim tmpByte As Byte
        Dim m As Integer
        Dim k As Integer
        Dim n As Integer

        Select Case hardwareId
            Case 5
                For n = 6 To 9
                    If (engineData.digitalOutputType(n) <> DIGITAL_OUTPUT_TYPE_SMART_COIL) Then
                        engineData.digitalOutputType(n) = DIGITAL_OUTPUT_TYPE_SMART_COIL
                        cellChanged = True
                    End If
                Next

            Case Else
                'Set up the Smart Coils if needed.
                If (engineData.smartCoilEnable > 0) Then
                    Select Case engineData.ignitionType    'Single Spark
                        Case IGNITION_SYSTEM_TYPE_SEQUENTIAL
                            tmpByte = engineData.numberOfCylindersType
                            'Get the number of cylinders
                            Select Case tmpByte
                                ' Five cylinders set output 6 and clear 7 to 9. Six cylinders set
                                ' 6 and 7. Eight cylinders set 6 to 9, and the clearing loop 10 To
                                ' 9 then runs zero times.
                                Case CYLINDER_TYPE_5
                                    k = 6
                                    lastCell = 7
                                Case CYLINDER_TYPE_6
                                    k = 7
                                    lastCell = 8
                                Case CYLINDER_TYPE_8
                                    k = 9
                                    lastCell = 10
                                ' With k = 0 the loop 6 To 0 runs zero times and lastCell 6 clears
                                ' all four, so other cylinder counts use no smart coils.
                                Case Else
                                    k = 0
                                    lastCell = 6
                            End Select
                        Case Else
                            ' Non-sequential ignition takes the same no-coil path as an unlisted
                            ' cylinder count.
                            k = 0
                            lastCell = 6
                    End Select

                    'turn the ones we want to use on (in case they are not ON)
                    For j = 6 To k
                        ' The set loop overwrites whatever type the slot held, while the clearing
                        ' loops only reset slots that are SMART_COIL, leaving other assignments in
                        ' place.
                        If (engineData.digitalOutputType(j) <> DIGITAL_OUTPUT_TYPE_SMART_COIL) Then
                            'set them to SMART_COIL
                            engineData.digitalOutputType(j) = DIGITAL_OUTPUT_TYPE_SMART_COIL
                            cellChanged = True
                        End If
                    Next

                    'turn the ones we don't want to be used off, if they are not OFF
                    For i = lastCell To 9
                        'see if they are set anywhere
                        If (engineData.digitalOutputType(i) = DIGITAL_OUTPUT_TYPE_SMART_COIL) Then
                            'set them to OFF if they had them set to SMART_COIL
                            engineData.digitalOutputType(i) = DIGITAL_OUTPUT_TYPE_OFF
                            cellChanged = True
                        End If
                    Next
                Else
                    ' Smart coils disabled: only outputs currently marked SMART_COIL are reset;
                    ' other types on 6 to 9 stay.
                    For m = 6 To 9
                        If (engineData.digitalOutputType(m) = DIGITAL_OUTPUT_TYPE_SMART_COIL) Then
                            'set them to OFF if they had them set to SMART_COIL
                            engineData.digitalOutputType(m) = DIGITAL_OUTPUT_TYPE_OFF
                            cellChanged = True
                        End If
                    Next
                End If

        End Select

        'If the Smart Coil information has changed, send it
        If (cellChanged = True) Then 'set to write down to ecm
            ' The arrays are sent before the output form is refreshed.
            frmEthernet.WriteDigitalArrays()
            updateAllFormsWithDigitalOutputs()
        End If
    End Sub
    ''' <summary>
    ''' Refreshes the digital output form only if it is open.
    ''' </summary>
    Public Sub updateAllFormsWithDigitalOutputs()

        If (frmDigitalOutput.Visible = True) Then
            frmDigitalOutput.UpdateForm()
        End If

    End Sub
    ''' <summary>
    ''' Sets the unit text for air and water temperature and for map and barometer pressure from two
    ''' system type codes. Code 0 selects F or psi, 1 selects C or kPa, and any other value gives
    ''' TBD. Known pressure units use format F1, one decimal place, while the TBD case uses F0,
    ''' showing no decimals.
    ''' </summary>
    Public Sub SetupUnits()
        'Setup temperature units
        Select Case engineData.systemTempType
            Case 0
                realTimeData.air.unit = " " & myDegChar & "F"
                realTimeData.water.unit = " " & myDegChar & "F"
            Case 1
                realTimeData.air.unit = " " & myDegChar & "C"
                realTimeData.water.unit = " " & myDegChar & "C"
            Case Else
                realTimeData.air.unit = " TBD"
                realTimeData.water.unit = " TBD"
        End Select

        'Setup pressure units
        Select Case engineData.systemPressureType
            Case 0
                realTimeData.map.unit = " psi"
                realTimeData.map.format = "F1"
                realTimeData.barometer.unit = " psi"
                realTimeData.barometer.format = "F1"
            Case 1
                realTimeData.map.unit = " kPa"
                realTimeData.map.format = "F1"
                realTimeData.barometer.unit = " kPa"
                realTimeData.barometer.format = "F1"
            Case Else
                realTimeData.map.unit = " TBD"
                realTimeData.map.format = "F0"
                realTimeData.barometer.unit = " TBD"
                realTimeData.barometer.format = "F0"
        End Select

    End Sub

    ''' <summary>
    ''' Loads a fixed 16-point calibration into mafSensorVoltageCal and mafSensorGramsPerSecCal for
    ''' one named sensor type, overwriting indices 0 to 15 of both. Both sequences rise strictly,
    ''' and the voltage table runs from 32 to 5000.
    ''' </summary>
    Public Sub initMaf()
        Select Case engineData.mafSensorType
            Case MAF_SENSOR_TYPE_USER_DEFINED
                ' Returning here keeps whatever values were entered for a user-defined sensor.
                Return
            Case MAF_SENSOR_TYPE_MUSTANG

                ' All 16 entries of both arrays are written, so no value from an earlier setting
                ' remains in indices 0 to 15.
                engineData.mafSensorVoltageCal(0) = 32
                engineData.mafSensorVoltageCal(1) = 528
                engineData.mafSensorVoltageCal(2) = 743
                engineData.mafSensorVoltageCal(3) = 964
                engineData.mafSensorVoltageCal(4) = 1195
                engineData.mafSensorVoltageCal(5) = 1450
                engineData.mafSensorVoltageCal(6) = 1660
                engineData.mafSensorVoltageCal(7) = 1992

                engineData.mafSensorVoltageCal(8) = 2316
                engineData.mafSensorVoltageCal(9) = 2582
                engineData.mafSensorVoltageCal(10) = 2997
                engineData.mafSensorVoltageCal(11) = 3214
                engineData.mafSensorVoltageCal(12) = 3580
                engineData.mafSensorVoltageCal(13) = 3884
                engineData.mafSensorVoltageCal(14) = 4381
                engineData.mafSensorVoltageCal(15) = 5000

                engineData.mafSensorGramsPerSecCal(0) = 0
                engineData.mafSensorGramsPerSecCal(1) = 138
                engineData.mafSensorGramsPerSecCal(2) = 212
                engineData.mafSensorGramsPerSecCal(3) = 320
                engineData.mafSensorGramsPerSecCal(4) = 468

                engineData.mafSensorGramsPerSecCal(5) = 694
                engineData.mafSensorGramsPerSecCal(6) = 922
                engineData.mafSensorGramsPerSecCal(7) = 1354

                engineData.mafSensorGramsPerSecCal(8) = 1931
                engineData.mafSensorGramsPerSecCal(9) = 2524
                engineData.mafSensorGramsPerSecCal(10) = 3652
                engineData.mafSensorGramsPerSecCal(11) = 4414
                engineData.mafSensorGramsPerSecCal(12) = 5924
                engineData.mafSensorGramsPerSecCal(13) = 7386
                engineData.mafSensorGramsPerSecCal(14) = 10370
                engineData.mafSensorGramsPerSecCal(15) = 15047


            ' This type and any unlisted type leave both tables as they were.
            Case MAF_SENSOR_TYPE_ECOTEC

        End Select
    End Sub

End Module
