Imports System.io

Public Class frmLight
  Private windowNumber As Integer
  Dim setupFlag As Boolean
  Dim loadDataFlag As Boolean
  Dim myCheckBox(10) As CheckBox
  Dim myLabel(2) As Label
  '
  ' Called by system to setup the form.
  '
  Public Sub New()
    ' Resize fires inside InitializeComponent before any controls exist. This flag keeps moveFrame
    ' from running until SetupFrame has built them.
    setupFlag = True
    InitializeComponent()
    '
    windowNumber = 12
    Me.Text = "Info Light Config"
    ' Every loop bound follows this size. Boxes 0 to 7 are always indexed directly, so
    ' infoLightArray needs at least eight entries. The second byte holds at most eight more.
    ReDim myCheckBox(UBound(infoLightArray))
  End Sub
  '
  ' Called every time form becomes active.
  '
  Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
    windowWithFocus = 12
  End Sub
  '
  ' Called everytime form deactivates.
  '
  Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
    windowWithFocus = 0
  End Sub
  '
  ' Called everytime form is closed.
  '
  Private Sub frmFormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
    ' Only a user close clears the open flag. Other close reasons leave it as saved.
    If e.CloseReason = CloseReason.UserClosing Then
      saveWindow(windowNumber).open = False
    End If
    saveWindow(windowNumber).windowState = Me.WindowState
    '
    ' Prevent user from closing this window ever.
    '
    If overrideDisposeFlag = True Then
      ' Hiding instead of closing keeps the controls, so SetupWindow can show the form again
      ' without rebuilding them.
      e.Cancel = True
      Me.Visible = False
    End If
  End Sub
  '
  ' Called everytime when the window is to be reopened.
  '
  Public Sub SetupWindow()
    saveWindow(windowNumber).open = True
    If Me.WindowState = FormWindowState.Normal Then
      Me.Top = saveWindow(windowNumber).top
      Me.Left = saveWindow(windowNumber).left
      Me.ClientSize = New Point(400, 330)
    End If
    Me.WindowState = saveWindow(windowNumber).windowState
    Me.Visible = True
    '
    ' Do a refresh of the data.
    '
    If setupFlag = True Then
      SetupFrame()
    End If
    loadData()
  End Sub
  '
  ' Routine to save the size of the window for later use. This routine is called
  ' to transfer from one page to another.
  '
  Public Sub SaveFormPosition()
    If Me.WindowState = FormWindowState.Normal Then
      saveWindow(windowNumber).top = Me.Top
      saveWindow(windowNumber).left = Me.Left
      saveWindow(windowNumber).width = Me.Width
      saveWindow(windowNumber).height = Me.Height
    End If
  End Sub
  '
  ' Called everytime user resizes the window.
  '
  Private Sub frm_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Resize
    If setupFlag = False Then
      moveFrame()
    End If
  End Sub
  '
  ' Called when resize window is finished.
  '
  Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As EventArgs) Handles Me.ResizeEnd
    SaveFormPosition()
    Me.Refresh()
  End Sub
  '
  ' Called to setup frame initially. Dynamically creates the controls.
  '
  Private Sub SetupFrame()
    Me.SuspendLayout()
    Me.Font = New Font("Arial", fontSize8, FontStyle.Regular)
    '
    ' Label intialization.
    '
    For A = 0 To UBound(myLabel)
      myLabel(A) = New Label
      myLabel(A).Font = New Font("Arial", fontSize8, FontStyle.Regular)
      Controls.Add(myLabel(A))
      myLabel(A).AutoSize = True
    Next
    myLabel(0).Text = "Select the information for the Info Light to display."
    myLabel(1).Text = "The following cannot be disabled." & vbCrLf & vbCrLf & "1) 2 second startup flash." & vbCrLf & "2) Info light stays on for an internal ECU error."
    myLabel(2).Text = "Note: The number is the blink code. (i.e. 31 = three blinks followed by 1 blink)"
    '
    ' Checkbox initialization.
    '
    For A = 0 To UBound(myCheckBox)
      myCheckBox(A) = New CheckBox
      Controls.Add(myCheckBox(A))
      myCheckBox(A).AutoSize = True
      myCheckBox(A).Text = infoLightArray(A)
      myCheckBox(A).Font = New Font("Arial", fontSize8, FontStyle.Regular)
      myCheckBox(A).Tag = A
      AddHandler myCheckBox(A).CheckedChanged, AddressOf myCheckBoxCheckChanged
    Next
    '
    ' Finished with controls.
    '
    Me.ResumeLayout()
    setupFlag = False
    loadData()
    moveFrame()
    If ignitionOnlyFlag = False Then
      myCheckBox(0).Visible = True
    Else
      ' The box is only hidden, so its bit is still loaded and rebuilt.
      myCheckBox(0).Visible = False
    End If
  End Sub
  '
  ' Called when the user changes a value.
  '
  Private Sub myCheckBoxCheckChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    decodeData()
  End Sub
  '
  ' Routine to load the data into the controls.
  '
  Private Sub loadData()
    Dim i, digitalNum As Integer
    Dim bitMask As Byte

    ' Setting Checked raises CheckedChanged. This flag stops decodeData from writing half-loaded
    ' bytes back to the controller.
    loadDataFlag = True
    For i = 0 To 7
      ' Bit i maps to box i. For example, i = 3 gives mask 8.
      bitMask = Math.Pow(2, i)
      If (engineData.infoLightEnable1 And bitMask) = bitMask Then
        myCheckBox(i).Checked = True
      Else
        myCheckBox(i).Checked = False
      End If
    Next
    ' Box 8 and up map to bits 0 and up of the second byte. With UBound 10, boxes 8 to 10 map to
    ' bits 0 to 2.
    For digitalNum = 0 To UBound(myCheckBox) - 8
      bitMask = Math.Pow(2, digitalNum)
      If (engineData.infoLightEnable2 And bitMask) = bitMask Then
        myCheckBox(digitalNum + 8).Checked = True
      Else
        myCheckBox(digitalNum + 8).Checked = False
      End If
    Next
    loadDataFlag = False
  End Sub
  '
  ' Routine to build the data from the controls.
  '
  Private Sub decodeData()
    Dim i, digitalNum As Integer
    Dim temp As Byte

    If loadDataFlag = False Then
      temp = 0
      For i = 0 To 7
        If myCheckBox(i).Checked = True Then
          ' For example, boxes 0 and 2 checked gives 1 + 4 = 5.
          temp = temp + Math.Pow(2, i)
        End If
      Next
      ' Each byte is sent only when it differs from the stored value, so reloading unchanged data
      ' sends nothing.
      If engineData.infoLightEnable1 <> temp Then
        engineData.infoLightEnable1 = temp
        frmEthernet.WriteDigitalArrays()
      End If
      temp = 0
      For digitalNum = 0 To UBound(myCheckBox) - 8
        If myCheckBox(digitalNum + 8).Checked = True Then
          temp = temp + Math.Pow(2, digitalNum)
        End If
      Next
      If engineData.infoLightEnable2 <> temp Then
        engineData.infoLightEnable2 = temp
        frmEthernet.WriteDigitalArrays()
      End If
    End If
  End Sub
  '
  ' Called when displays changes.
  '
  Private Sub moveFrame()
    Dim tempTop As Single
    '
    ' Place the labels on the screen.
    '
    myLabel(0).Location = New Point(15, 15)
    myLabel(1).Location = New Point(15, myLabel(0).Bottom + 10)
    tempTop = myLabel(1).Bottom + 20
    '
    ' Place the checkboxes on the screen.
    '
    For index = 0 To UBound(myCheckBox)
      ' Rows are 20 pixels apart, so box 3 sits at tempTop + 60.
      myCheckBox(index).Location = New Point(15, tempTop + (20 * index))
    Next
    tempTop = myCheckBox(UBound(myCheckBox)).Bottom + 20
    myLabel(2).Location = New Point(15, tempTop)
  End Sub
End Class
