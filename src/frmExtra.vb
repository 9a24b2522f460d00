' Shows eight editable static signed values and eight static unsigned values from engineData, plus
' live dynamic values and a status summary from realTimeData. The constructor sets the window
' number and font. SetupWindow restores the saved position, builds the controls once through
' setupFrame, and then loadData copies the static values into the text boxes. Each call to
' updateData runs ReadExtraData and refreshes the dynamic labels and Label1. The lost-focus
' handlers store an edited value back into engineData and call WriteExtra only when the value
' changed. setupFlag keeps updateData and the handlers idle until the controls exist.
Option Explicit On
Public Class frmExtra
    '===============================================================================
    Private windowNumber As Integer
    ''' <summary>
    ''' Four group boxes, left to right: static signed, static unsigned, dynamic signed, dynamic
    ''' unsigned.
    ''' </summary>
    Private myFrame(3) As MyFrameBox
    ''' <summary>
    ''' A bound of 7 gives eight elements, 0 to 7, one per static value.
    ''' </summary>
    Private myTextS_si(7) As MyTextBox
    Private myTextS_ui(7) As MyTextBox
    Private myLabelS_si(7) As Label
    Private myLabelS_ui(7) As Label
    ''' <summary>
    ''' Sixteen labels per dynamic frame: 0 to 7 are captions in the left column and 8 to 15 hold
    ''' the live values in the right column.
    ''' </summary>
    Private myLabelD_si(15) As Label
    Private myLabelD_ui(15) As Label
    ''' <summary>
    ''' Stays True until setupFrame has built the controls, so the arrays are still Nothing whenever
    ''' updateData or a handler sees True.
    ''' </summary>
    Private setupFlag As Boolean = True
    Public Sub New()
        '=================================================================================
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        windowNumber = 55
        Me.Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)
        Text = "Extra"
    End Sub
    Public Sub SetupWindow()
        '===========================================================================
        saveWindow(windowNumber).open = True
        ' Position is restored only in the normal state. The size is always fixed at 850x350; the
        ' saved width and height are not used here.
        If (Me.WindowState = FormWindowState.Normal) Then
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
            ClientSize = New System.Drawing.Size(850, 350)
        End If
        WindowState = saveWindow(windowNumber).windowState
        Visible = True
        ' Controls are created on the first call only. Later calls reuse them and just reload the
        ' values.
        If (setupFlag) Then
            setupFrame()
            setupFlag = False
        End If
        loadData()
    End Sub
    Public Sub setupFrame()
        '====================
        myFrame(0) = New MyFrameBox
        myFrame(0).Text = "Extra Static Signed "
        Me.Controls.Add(myFrame(0))

        myFrame(1) = New MyFrameBox
        myFrame(1).Text = "Extra Static unSigned "
        Me.Controls.Add(myFrame(1))

        myFrame(2) = New MyFrameBox
        myFrame(2).Text = "Extra Dynamic Signed "
        Me.Controls.Add(myFrame(2))

        myFrame(3) = New MyFrameBox
        myFrame(3).Text = "Extra Dynamic unSigned "
        Me.Controls.Add(myFrame(3))

        Me.ClientSize = New System.Drawing.Size(850, 350)

        myFrame(0).Location = New System.Drawing.Point(10, 10)
        myFrame(0).Size = New System.Drawing.Size(200, 260)

        ' The frames are chained 10 px apart: frame 0 spans x 10 to 210, frame 1 starts at 220,
        ' frame 2 at 430, and frame 3 at 640, ending at 840 inside the 850-wide client area.
        myFrame(1).Location = New System.Drawing.Point(myFrame(0).Right + 10, myFrame(0).Top)
        myFrame(1).Size = New System.Drawing.Size(200, 260)

        myFrame(2).Location = New System.Drawing.Point(myFrame(1).Right + 10, myFrame(0).Top)
        myFrame(2).Size = New System.Drawing.Size(200, 260)

        myFrame(3).Location = New System.Drawing.Point(myFrame(2).Right + 10, myFrame(0).Top)
        myFrame(3).Size = New System.Drawing.Size(200, 260)
        ' static signed values
        Dim j As Integer
        For j = 0 To UBound(myLabelS_si)
            myLabelS_si(j) = New Label()
            myLabelS_si(j).Text = "siExtraS[" + j.ToString + "]"
            myFrame(0).Controls.Add(myLabelS_si(j))
            myLabelS_si(j).AutoSize = True
            ' Rows are 30 px apart starting at y 20, so j = 7 sits at y 230, inside the 260-high
            ' frame.
            myLabelS_si(j).Location = New System.Drawing.Point(10, 20 + 30 * j)
            myTextS_si(j) = New MyTextBox()
            myFrame(0).Controls.Add(myTextS_si(j))
            myTextS_si(j).Location = New System.Drawing.Point(100, 20 + 30 * j)
            ' The limits handed to MyTextBox run from -32767 to 32767, which is within the Short
            ' range that the lost-focus handler converts to.
            myTextS_si(j).myMaxValue = 32767
            myTextS_si(j).myMinValue = -32767
            myTextS_si(j).myFormat = "F0"
            myTextS_si(j).Text = CInt(engineData.SIextraS(j)).ToString
            myTextS_si(j).TextAlign = HorizontalAlignment.Center
            myTextS_si(j).Width = 90
            ' Tag carries the array index so the one shared handler can tell which element was
            ' edited.
            myTextS_si(j).Tag = j
            AddHandler myTextS_si(j).LostFocus, AddressOf myTextS_si_lostFocus
        Next j
        ' static unsigned values
        For j = 0 To UBound(myLabelS_ui)
            myLabelS_ui(j) = New Label()
            myLabelS_ui(j).Text = "uiExtraS[" + j.ToString + "]"
            myFrame(1).Controls.Add(myLabelS_ui(j))
            myLabelS_ui(j).AutoSize = True
            myLabelS_ui(j).Location = New System.Drawing.Point(10, 20 + 30 * j)
            myTextS_ui(j) = New MyTextBox()
            myFrame(1).Controls.Add(myTextS_ui(j))
            myTextS_ui(j).Location = New System.Drawing.Point(100, 20 + 30 * j)
            ' The limits 0 to 65535 match the UShort range used in myTextS_ui_lostFocus.
            myTextS_ui(j).myMaxValue = 65535
            myTextS_ui(j).myMinValue = 0
            myTextS_ui(j).myFormat = "F0"
            myTextS_ui(j).Text = CUInt(engineData.UIextraS(j)).ToString
            myTextS_ui(j).TextAlign = HorizontalAlignment.Center
            myTextS_ui(j).Width = 90
            myTextS_ui(j).Tag = j
            AddHandler myTextS_ui(j).LostFocus, AddressOf myTextS_ui_lostFocus
        Next j
        ' dynamic Signed
        For j = 0 To UBound(myLabelD_si)
            myLabelD_si(j) = New Label()
            myFrame(2).Controls.Add(myLabelD_si(j))
            myLabelD_si(j).AutoSize = True
            ' Captions go at x 10. Value labels go at x 100 on the row of element j - 8, so label
            ' 10 sits at y 80 beside caption 2. Value labels get no text here; updateData fills
            ' them.
            If (j < 8) Then
                myLabelD_si(j).Location = New System.Drawing.Point(10, 20 + 30 * j)
                myLabelD_si(j).Text = "siExtraD[" + j.ToString + "]"
            Else
                myLabelD_si(j).Location = New System.Drawing.Point(100, 20 + 30 * (j - 8))
            End If
        Next j
        ' dynamic unsigned values
        For j = 0 To UBound(myLabelD_ui)
            myLabelD_ui(j) = New Label()
            myFrame(3).Controls.Add(myLabelD_ui(j))
            myLabelD_ui(j).AutoSize = True
            If (j < 8) Then
                myLabelD_ui(j).Location = New System.Drawing.Point(10, 20 + 30 * j)
                myLabelD_ui(j).Text = "uiExtraD[" + j.ToString + "]"
            Else
                myLabelD_ui(j).Location = New System.Drawing.Point(100, 20 + 30 * (j - 8))
            End If
        Next j
        ' Label1 comes from the designer and is placed under the frames: their bottom is 10 + 260
        ' = 270, so it lands at y 280.
        Label1.Location = New System.Drawing.Point(10, myFrame(0).Bottom + 10)
    End Sub
    Public Sub loadData()
        '================
        Dim i As Integer
        ' The bound of myTextS_ui also indexes the signed arrays, which works because both have
        ' bound 7.
        For i = 0 To UBound(myTextS_ui)
            myTextS_ui(i).Text = CUInt(engineData.UIextraS(i)).ToString
            myTextS_si(i).Text = CInt(engineData.SIextraS(i)).ToString
        Next
    End Sub
    Public Sub updateData()
        '=================
        If Not (setupFlag) Then
            Dim i As Integer
            ' Called before the realTimeData values below are read.
            ReadExtraData()
            For i = 8 To 15
                ' Label i shows element i - 8, so label 8 shows element 0, next to caption 0.
                myLabelD_ui(i).Text = realTimeData.UIextraD(i - 8).ToString("F0")
                myLabelD_si(i).Text = realTimeData.SIextraD(i - 8).ToString("F0")
            Next
            ' aCount ends as 0 or 1. It is 1 only when ecuOnline is set and bit 0 of
            ' p2SystemStatus is clear.
            Dim aCount As Integer = 0
            If (ecuOnline) Then
                If ((realTimeData.p2SystemStatus And 1) = 0) Then
                    aCount = aCount + 1
                End If
            End If


            ' xCount is the sum of every entry in the five engineData counter arrays below.
            Dim xCount As Integer = 0
            For i = 0 To UBound(engineData.digitalOutputOverCurrentCounter)
                xCount = xCount + engineData.digitalOutputOverCurrentCounter(i)
            Next i
            For i = 0 To UBound(engineData.sensorOutOfRangeCounters)
                xCount = xCount + engineData.sensorOutOfRangeCounters(i)
            Next i
            For i = 0 To UBound(engineData.injectorOverCurrentCounter)
                xCount = xCount + engineData.injectorOverCurrentCounter(i)
            Next i
            For i = 0 To UBound(engineData.coilOverCurrentCounter)
                xCount = xCount + engineData.coilOverCurrentCounter(i)
            Next i
            For i = 0 To UBound(engineData.coilInjectorClippedCounter)
                xCount = xCount + engineData.coilInjectorClippedCounter(i)

            Next i

            Dim TEMPtext As String
            ' Label1 gets three lines. The first has both counts and the latched high and low
            ' sensor status, the second the injector and coil status, and the third the output
            ' enables.
            TEMPtext = "Count " + aCount.ToString + " X " + xCount.ToString _
                + " High " + hex1(realTimeData.sensorHighStatusLatched) _
                + " Low " + hex1(realTimeData.sensorLowStatusLatched) _
                + ControlChars.CrLf
            TEMPtext = TEMPtext + "Inj " + hex1(realTimeData.p2InjectorStatus) _
                + " Coil " + hex1(realTimeData.p2CoilStatus) + _
                ControlChars.CrLf

            ' The two hex strings are joined with no separator, enable2 first.
            TEMPtext = TEMPtext + "OutEnable " + hex1(realTimeData.digitalOutputEnable2) _
                + hex1(realTimeData.digitalOutputEnable1)

            Label1.Text = TEMPtext

        End If
    End Sub
    Private Sub myTextS_si_lostFocus( _
    ByVal sender As Object, _
    ByVal e As System.EventArgs)
        '===============================================================================
        ' check for setup flag
        If Not (setupFlag) Then
            ' Tag gives back the index that setupFrame stored.
            Dim index As Integer = CInt(CType(sender, MyTextBox).Tag)
            Dim temp1 As Single = Convert.ToSingle(myTextS_si(index).SingleValue)
            ' CShort rounds the Single to the nearest integer, with halves going to even, and
            ' throws OverflowException outside the Short range.
            Dim temp2 As Short = CShort(temp1)
            ' Writing only on a change means that moving focus through an untouched box sends
            ' nothing.
            If (temp2 <> engineData.SIextraS(index)) Then
                engineData.SIextraS(index) = temp2
                WriteExtra()
            End If
        End If
    End Sub
    Private Sub myTextS_ui_lostFocus( _
    ByVal sender As Object, _
    ByVal e As System.EventArgs)
        '===============================================================================
        ' check for setup flag
        If Not (setupFlag) Then
            Dim index As Integer = CInt(CType(sender, MyTextBox).Tag)
            Dim temp1 As Single = Convert.ToSingle(myTextS_ui(index).SingleValue)
            ' CUShort rounds the same way and throws for values below 0 or above 65535.
            Dim temp2 As UShort = CUShort(temp1)
            If (temp2 <> engineData.UIextraS(index)) Then
                engineData.UIextraS(index) = temp2
                WriteExtra()
            End If
        End If
    End Sub
    ' ==============================================================================
    Private Sub frmActivated( _
        ByVal sender As Object, _
        ByVal e As System.EventArgs) _
        Handles MyBase.Activated
        '===========================================
        windowWithFocus = 55
    End Sub
    ''' <summary>
    ''' Deactivation clears the focus tracker to 0; activation sets it to 55, this form's window
    ''' number.
    ''' </summary>
    Private Sub frmDeactivate( _
        ByVal sender As Object, _
        ByVal e As System.EventArgs) _
        Handles MyBase.Deactivate
        '============================================
        windowWithFocus = 0
    End Sub
    Private Sub frmFormClosing( _
    ByVal sender As System.Object, _
    ByVal e As System.Windows.Forms.FormClosingEventArgs) _
    Handles MyBase.FormClosing
        '==================================================================
        If (e.CloseReason = CloseReason.UserClosing) Then
            ' Only a user close marks the window as not open; other close reasons leave the flag
            ' as it was.
            saveWindow(windowNumber).open = False
        End If
        saveWindow(windowNumber).windowState = Me.WindowState
        ' When overrideDisposeFlag is set, the close is cancelled and the form is only hidden. The
        ' controls stay alive and setupFlag stays False, so a later SetupWindow does not rebuild
        ' them.
        If (overrideDisposeFlag) Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub
    Public Sub SaveFormPosition()
        '===============================
        If (Me.WindowState = FormWindowState.Normal) Then
            saveWindow(windowNumber).top = Top
            saveWindow(windowNumber).left = Left
            saveWindow(windowNumber).width = Me.Width
            saveWindow(windowNumber).height = Me.Height
        End If
    End Sub
    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles MyBase.ResizeEnd
        '==================================================================================
        SaveFormPosition()
        Me.Refresh()
    End Sub

End Class
