''' <summary>
''' A window for working with two sets of fuel, ignition and target-lambda tables held in
''' frmGlobal.arrayData: the primary tables in fuel, ignition and desiredLambda raw, and the
''' secondary tables in the matching Swapped arrays. It can exchange all three pairs at once, or
''' copy one table from one set to the other. SetupFrame builds the controls on first Load, then
''' moveWindow lays them out and setupEnables shows either the swap button or an explanatory label,
''' depending on frmGlobal.ecuOnline. Copies are sent on through
''' frmEthernet.WritePrimarySecondaryArrays, and any visible grid window showing a changed primary
''' table is reloaded. Position, size and state are kept in frmGlobal.saveWindow(54).
''' </summary>
Public Class frmSecondaryTables
   ''' <summary>
   ''' Index into frmGlobal.saveWindow; the same value is written to frmGlobal.windowWithFocus on
   ''' activation.
   ''' </summary>
   Private windowNumber As Integer
   ''' <summary>
   ''' Stays True until SetupFrame has built the controls; moveWindow and setupEnables do nothing
   ''' while it is True, since the controls are still Nothing.
   ''' </summary>
   Private setupFlag As Boolean
   Private swapButton As Button
   Private swapLabel As Label
   ''' <summary>
   ''' Indexes 0-2 sit in myFrame(0) and 3-5 in myFrame(1), in the order Fuel, Ignition, Target
   ''' Lambda; each button's Tag holds its index.
   ''' </summary>
   Private copyButton(5) As Button
   Private myFrame(1) As MyFrameBox

   Sub New()
      ' inizializzazione della finestra
      InitializeComponent()

      windowNumber = 54
      setupFlag = True
      Me.Font = New Font("Arial", CSng(frmGlobal.fontSize8), FontStyle.Regular)
   End Sub

   Private Sub frmActivated(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Activated
      ' Deactivate resets this to 0, so it is 54 only while this window is active.
      frmGlobal.windowWithFocus = 54
   End Sub

   Private Sub frmDeactivate(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Deactivate
      frmGlobal.windowWithFocus = 0
   End Sub

   Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
      ' Only a user close clears the saved open flag; closes for other reasons leave it as it was.
      If (e.CloseReason = CloseReason.UserClosing) Then
         frmGlobal.saveWindow(windowNumber).open = False
      End If
      frmGlobal.saveWindow(windowNumber).windowState = CInt(Me.WindowState)

      ' With overrideDisposeFlag set, the close is cancelled and the form only hidden, so the
      ' instance and its built controls stay for reuse.
      If (frmGlobal.overrideDisposeFlag) Then
         e.Cancel = True
         Me.Visible = False
      End If
   End Sub

   Private Sub frmSecondaryTables_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
      ' handles the initial load
      If (setupFlag) Then
         SetupFrame()
         setupFlag = False
      End If
   End Sub

   Public Sub SetupWindow()
      frmGlobal.saveWindow(windowNumber).open = True
      ' Saved bounds are applied only in Normal state, before the saved WindowState is restored.
      If (Me.WindowState = FormWindowState.Normal) Then
         Me.Top = frmGlobal.saveWindow(windowNumber).top
         Me.Left = frmGlobal.saveWindow(windowNumber).left
         Me.ClientSize = New Point(370, 210)
      End If
      Me.WindowState = CType(frmGlobal.saveWindow(windowNumber).windowState, FormWindowState)
      Me.Visible = True
      Me.Text = "Primary/Secondary Tables Setup"
      moveWindow()
   End Sub

   Public Sub SaveFormPosition()
      ' Only Normal-state bounds are stored, so a maximised or minimised window does not overwrite
      ' the restore position.
      If (Me.WindowState = FormWindowState.Normal) Then
         frmGlobal.saveWindow(windowNumber).top = Me.Top()
         frmGlobal.saveWindow(windowNumber).left = Me.Left()
         frmGlobal.saveWindow(windowNumber).width = Me.Width()
         frmGlobal.saveWindow(windowNumber).height = Me.Height()
      End If
   End Sub

   Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As EventArgs) Handles Me.ResizeEnd
      SaveFormPosition()
      Me.Refresh()
   End Sub

   Private Sub SetupFrame()
      Dim i As Integer

      ' set up the swap table button
      swapButton = New Button
      swapButton.Text = "Swap Tables"
      swapButton.TextAlign = ContentAlignment.MiddleCenter
      ' AutoSize gives the button its text width, which moveWindow uses to centre it.
      swapButton.AutoSize() = True
      Me.Controls.Add(swapButton)
      AddHandler swapButton.Click, AddressOf swapButtonClick

      ' set up the swap table label
      swapLabel = New Label
      swapLabel.Text = "Use a digital input to swap tables!"
      swapLabel.AutoSize() = True
      Me.Controls.Add(swapLabel)

      ' set up the two frame boxes
      For i = 0 To UBound(myFrame)
         myFrame(i) = New MyFrameBox
         Me.Controls.Add(myFrame(i))
      Next

      myFrame(0).Text = "Copy Primary to Secondary "
      myFrame(1).Text = "Copy Secondary to Primary"

      ' set up the copy buttons
      For i = 0 To UBound(copyButton)
         copyButton(i) = New Button
         copyButton(i).TextAlign() = ContentAlignment.MiddleCenter

         ' Tags 0-2 go in the "Copy Primary to Secondary" frame, Tags 3-5 in the other.
         If (i < 3) Then
            myFrame(0).Controls.Add(copyButton(i))
         Else
            myFrame(1).Controls.Add(copyButton(i))
         End If

         ' copyButtonClick reads this Tag to choose the copy case.
         copyButton(i).Tag = i
         AddHandler copyButton(i).Click, AddressOf copyButtonClick
      Next

      copyButton(0).Text = "Fuel"
      copyButton(1).Text = "Ignition"
      copyButton(2).Text = "Target Lambda"
      copyButton(3).Text = "Fuel"
      copyButton(4).Text = "Ignition"
      copyButton(5).Text = "Target Lambda"

      ' All six buttons take the width that the "Target Lambda" button gets from AutoSize, so
      ' every button in both columns has the same width.
      copyButton(2).AutoSize() = True
      Dim newWidth As Integer = copyButton(2).Width
      For i = 0 To UBound(copyButton)
         copyButton(i).Width() = newWidth
      Next

      ' Cleared before moveWindow and setupEnables, which skip their work while it is True.
      setupFlag = False
      moveWindow()
      setupEnables()
   End Sub

   Public Sub setupEnables()
      ' setup the enables for the buttons
      Dim flag As Boolean
      If (Not setupFlag) Then
         ' Online, the swap button is hidden and the label shown; offline, the reverse.
         If (frmGlobal.ecuOnline) Then
            flag = False
         Else
            flag = True
         End If
         swapButton.Visible() = flag
         swapLabel.Visible() = Not flag
      End If
   End Sub

   Public Sub moveWindow()
      ' move the controls
      Dim xpos As Integer

      If (Not setupFlag) Then
         myFrame(0).Location() = New Point(10, 50)
         myFrame(0).Size() = New Point(170, 150)
         ' Frame 1 starts 10 px right of frame 0: frame 0 spans x 10 to 180, so frame 1 is at
         ' (190, 50), with the same 170x150 size.
         myFrame(1).Location() = New Point(myFrame(0).Right + 10, myFrame(0).Top)
         myFrame(1).Size() = myFrame(0).Size()

         ' Centres the first column, e.g. a 90 px button gives (170 - 90) / 2 = 40; the second
         ' column uses a fixed x of 30.
         xpos = CInt((myFrame(0).Width() - copyButton(0).Width()) / 2)
         copyButton(0).Location() = New Point(xpos, 30)
         copyButton(1).Location() = New Point(copyButton(0).Left(), copyButton(0).Bottom() + 10)
         copyButton(2).Location() = New Point(copyButton(0).Left(), copyButton(1).Bottom() + 10)

         copyButton(3).Location() = New Point(30, 30)
         copyButton(4).Location() = New Point(copyButton(3).Left(), copyButton(3).Bottom() + 10)
         copyButton(5).Location() = New Point(copyButton(3).Left(), copyButton(4).Bottom() + 10)

         ' Button and label share the same top-centre spot; setupEnables keeps just one visible.
         xpos = CInt((Me.ClientSize.Width - swapButton.Width()) / 2)
         swapButton.Location() = New Point(xpos, 10)
         xpos = CInt((Me.ClientSize.Width - swapLabel.Width()) / 2)
         swapLabel.Location() = New Point(xpos, 10)
      End If
   End Sub

   Private Sub swapButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
      ' handles when the swap button is clicked
      Dim maxA As Integer = UBound(frmGlobal.arrayData.fuelSwapped, 1)
      Dim maxB As Integer = UBound(frmGlobal.arrayData.fuelSwapped, 2)
      Dim i, j As Integer
      Dim pT As UShort
      Dim tempLambda As Short

      ' Swapping happens only while the ECU is offline, which is also when the button is visible.
      If (Not frmGlobal.ecuOnline) Then
         ' swap the data
         For i = 0 To maxA
            For j = 0 To maxB
               pT = frmGlobal.arrayData.fuel.raw(i, j)
               frmGlobal.arrayData.fuel.raw(i, j) = frmGlobal.arrayData.fuelSwapped(i, j)
               frmGlobal.arrayData.fuelSwapped(i, j) = pT
            Next
         Next

         For i = 0 To maxA
            For j = 0 To maxB
               pT = frmGlobal.arrayData.ignition.raw(i, j)
               frmGlobal.arrayData.ignition.raw(i, j) = frmGlobal.arrayData.ignitionSwapped(i, j)
               frmGlobal.arrayData.ignitionSwapped(i, j) = pT
            Next
         Next

         ' Lambda values pass through the Short tempLambda and are converted with CUShort before
         ' being stored into desiredLambdaSwapped.
         For i = 0 To maxA
            For j = 0 To maxB
               tempLambda = frmGlobal.arrayData.desiredLambda.raw(i, j)
               frmGlobal.arrayData.desiredLambda.raw(i, j) = frmGlobal.arrayData.desiredLambdaSwapped(i, j)
               frmGlobal.arrayData.desiredLambdaSwapped(i, j) = CUShort(tempLambda)
            Next
         Next

         ' Records which set is now in the primary arrays; copyButtonClick reads it to pick a
         ' direction.
         frmGlobal.usingSecondaryTablesFlag = (Not frmGlobal.usingSecondaryTablesFlag)

         ' update the grids
         If (frmMain.frmFuelGrid.Visible() = True) Then
            frmMain.frmFuelGrid.LoadData()
         End If
         If (frmMain.frmIgnitionGrid.Visible() = True) Then
            frmMain.frmIgnitionGrid.LoadData()
         End If
         If (frmMain.frmDesiredLambdaGrid.Visible() = True) Then
            frmMain.frmDesiredLambdaGrid.LoadData()
         End If
      End If
   End Sub

   Private Sub copyButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
      ' handles when a copy button is clicked
      Dim option1 As Integer = CInt(CType(sender, Button).Tag)
      Dim maxA As Integer = UBound(frmGlobal.arrayData.fuelSwapped, 1)
      Dim maxB As Integer = UBound(frmGlobal.arrayData.fuelSwapped, 2)
      Dim i, j As Integer

      ' While the secondary set is in the primary arrays, each direction is reversed by shifting
      ' the index by 3. For example, the Fuel button under "Copy Primary to Secondary" (Tag 0)
      ' becomes case 3 and copies fuelSwapped into fuel.raw.
      If (frmGlobal.usingSecondaryTablesFlag) Then
         If (option1) < 3 Then
            option1 += 3
         Else
            option1 -= 3
         End If
      End If

      Select Case option1
         ' primary to secondary
         Case 0
            For i = 0 To maxA
               For j = 0 To maxB
                  frmGlobal.arrayData.fuelSwapped(i, j) = frmGlobal.arrayData.fuel.raw(i, j)
               Next j
            Next i
            ' The first argument is False for copies into the Swapped arrays and True for copies
            ' into raw; the second selects the table: 0 fuel, 1 ignition, 2 lambda.
            frmEthernet.WritePrimarySecondaryArrays(False, 0)

         Case 1
            For i = 0 To maxA
               For j = 0 To maxB
                  frmGlobal.arrayData.ignitionSwapped(i, j) = frmGlobal.arrayData.ignition.raw(i, j)
               Next j
            Next i
            frmEthernet.WritePrimarySecondaryArrays(False, 1)

         Case 2
            For i = 0 To maxA
               For j = 0 To maxB
                  frmGlobal.arrayData.desiredLambdaSwapped(i, j) = frmGlobal.arrayData.desiredLambda.raw(i, j)
               Next j
            Next i
            frmEthernet.WritePrimarySecondaryArrays(False, 2)

         ' Cases 3-5 write the primary arrays, and only these reload a visible grid.
         Case 3
            For i = 0 To maxA
               For j = 0 To maxB
                  frmGlobal.arrayData.fuel.raw(i, j) = frmGlobal.arrayData.fuelSwapped(i, j)
               Next j
            Next i
            frmEthernet.WritePrimarySecondaryArrays(True, 0)

            ' update the grid
            If (frmMain.frmFuelGrid.Visible() = True) Then
               frmMain.frmFuelGrid.LoadData()
            End If

         Case 4
            For i = 0 To maxA
               For j = 0 To maxB
                  frmGlobal.arrayData.ignition.raw(i, j) = frmGlobal.arrayData.ignitionSwapped(i, j)
               Next j
            Next i
            frmEthernet.WritePrimarySecondaryArrays(True, 1)

            ' update the grid
            If (frmMain.frmIgnitionGrid.Visible() = True) Then
               frmMain.frmIgnitionGrid.LoadData()
            End If

         Case 5
            For i = 0 To maxA
               For j = 0 To maxB
                  frmGlobal.arrayData.desiredLambda.raw(i, j) = frmGlobal.arrayData.desiredLambdaSwapped(i, j)
               Next j
            Next i
            frmEthernet.WritePrimarySecondaryArrays(True, 2)

            ' update the grid
            If (frmMain.frmDesiredLambdaGrid.Visible() = True) Then
               frmMain.frmDesiredLambdaGrid.LoadData()
            End If

         ' Tags run 0-5 and the shift keeps the value in that range, so this message appears only
         ' for some other Tag.
         Case Else
            MsgBox("copyButton " & option1)
      End Select
   End Sub
End Class
