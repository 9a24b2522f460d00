' Shows seventeen color settings as label and colored-button pairs and writes the color a user
' picks back into the shared color variables, then recolors the grid and comparison forms that use
' it. Window bounds and state are kept in the shared saveWindow entry at windowNumber. SetupWindow
' restores that entry, fills texts and colors with SetupFrame, then lays out rows with MoveFrame.
' Each button's Tag carries its row index, so one click handler serves all buttons. Grid cell
' colors are rebuilt from engineData.extraArray through frmEthernet.decodeColorIndex after any
' marker change or a reset.
Imports System.Windows.Forms
Imports System.Drawing

Public Class frmSystemColors
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Index of this form's entry in saveWindow; it is set to 20 in the constructor, the same value
    ''' the Activated handler writes to windowWithFocus.
    ''' </summary>
    Private windowNumber As Integer
    ''' <summary>
    ''' Starts True and is cleared in SetupWindow after SetupFrame and before MoveFrame.
    ''' </summary>
    Private setupFlag As Boolean = True
    ''' <summary>
    ''' Bound 16 gives seventeen elements, 0 to 16; label i and button i form one row, and the row's
    ''' meaning is fixed by the index order in SetupFrame and myButtonClick.
    ''' </summary>
    Private myLabels(16) As Label
    Private myButton(16) As Button

    Public Sub New()
        InitializeComponent()

        Me.windowNumber = 20
        ' Both arrays are filled in this loop using myLabels' bound, so myButton must keep the
        ' same size.
        For i As Integer = 0 To UBound(myLabels)
            myLabels(i) = New Label

            myLabels(i).Visible = True
            myLabels(i).AutoSize = True
            myLabels(i).Font = New System.Drawing.Font( _
                "Arial", CType(fontSize8, Single), _
                System.Drawing.FontStyle.Regular)

            Me.Controls.Add(myLabels(i))

            myButton(i) = New Button

            myButton(i).Visible = True
            Me.Controls.Add(myButton(i))

            ' The row index stored here is read back in myButtonClick to pick which color variable
            ' to edit.
            myButton(i).Tag = i
            AddHandler myButton(i).Click, AddressOf myButtonClick
        Next

        Me.Text = "System Colors"
    End Sub

    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles Me.Activated
        windowWithFocus = 20
    End Sub

    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles Me.Deactivate
        windowWithFocus = 0
    End Sub

    Private Sub frmFormClosing(ByVal sender As Object, _
            ByVal e As System.Windows.Forms.FormClosingEventArgs) _
            Handles Me.FormClosing
        ' Resets the open flag in the saveWindow structure for this form.
        If e.CloseReason = CloseReason.UserClosing Then
            saveWindow(Me.windowNumber).open = False
        End If
        saveWindow(Me.windowNumber).windowState = Me.WindowState

        ' Cancelling and hiding keeps this instance and its controls alive, so a later SetupWindow
        ' can show it again.
        If overrideDisposeFlag = True Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub

    Public Sub SetupWindow()
        saveWindow(Me.windowNumber).open = True

        ' Now set the values.
        If Me.WindowState = FormWindowState.Normal Then
            Top = saveWindow(Me.windowNumber).top
            Left = saveWindow(Me.windowNumber).left
            Width = saveWindow(Me.windowNumber).width
            Height = saveWindow(Me.windowNumber).height
        End If
        Me.WindowState = CType(saveWindow(Me.windowNumber).windowState, FormWindowState)

        Me.Visible = True

        ' Labels and button colors are filled before MoveFrame positions the rows.
        SetupFrame()

        setupFlag = False
        MoveFrame()
    End Sub

    Public Sub SaveFormPosition()
        ' Just save the bounds/state of the window.
        If Me.WindowState = FormWindowState.Normal Then
            saveWindow(Me.windowNumber).top = Top
            saveWindow(Me.windowNumber).left = Left
            saveWindow(Me.windowNumber).width = Width
            saveWindow(Me.windowNumber).height = Height
        End If
    End Sub

    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles Me.ResizeEnd
        SaveFormPosition()
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Index map shared with myButtonClick: 0-3 fuel markers, 4-7 ignition markers, 8-11 desired
    ''' lambda markers, 12 and 13 the fuel and ignition backgrounds, 14-16 the tracers.
    ''' </summary>
    Private Sub SetupFrame()
        myLabels(0).Text = "Fuel Table Mark #1"
        myLabels(1).Text = "Fuel Table Mark #2"
        myLabels(2).Text = "Fuel Table Mark #3"
        myLabels(3).Text = "Fuel Table Mark #4"

        myLabels(4).Text = "Ignition Table Mark #1"
        myLabels(5).Text = "Ignition Table Mark #2"
        myLabels(6).Text = "Ignition Table Mark #3"
        myLabels(7).Text = "Ignition Table Mark #4"

        myLabels(8).Text = "Desired Lambda Table Mark #1"
        myLabels(9).Text = "Desired Lambda Table Mark #2"
        myLabels(10).Text = "Desired Lambda Table Mark #3"
        myLabels(11).Text = "Desired Lambda Table Mark #4"

        myLabels(12).Text = "Fuel Adjustment Background"
        myLabels(13).Text = "Ignition Adjustment BackGround"

        myLabels(14).Text = "Fuel Tracer"
        myLabels(15).Text = "Ignition Tracer"
        myLabels(16).Text = "Desired Lambda Tracer"

        myButton(0).BackColor = FuelArrayMarkerColor(0)
        myButton(1).BackColor = FuelArrayMarkerColor(1)
        myButton(2).BackColor = FuelArrayMarkerColor(2)
        myButton(3).BackColor = FuelArrayMarkerColor(3)

        myButton(4).BackColor = IgnitionArrayMarkerColor(0)
        myButton(5).BackColor = IgnitionArrayMarkerColor(1)
        myButton(6).BackColor = IgnitionArrayMarkerColor(2)
        myButton(7).BackColor = IgnitionArrayMarkerColor(3)

        myButton(8).BackColor = DesiredLambdaArrayMarkerColor(0)
        myButton(9).BackColor = DesiredLambdaArrayMarkerColor(1)
        myButton(10).BackColor = DesiredLambdaArrayMarkerColor(2)
        myButton(11).BackColor = DesiredLambdaArrayMarkerColor(3)

        myButton(12).BackColor = FuelFormsBackGroundColor
        myButton(13).BackColor = IgnitionFormsBackGroundColor
        myButton(14).BackColor = FuelTracerColor
        myButton(15).BackColor = IgnitionTracerColor
        myButton(16).BackColor = DesiredLambdaTracerColor
    End Sub

    Private Sub MoveFrame()
        Dim leftEdge As Integer, topEdge As Integer
        Dim boxWidth As Integer, boxHeight As Integer
        Dim i As Integer

        leftEdge = 10  ' Position on the screen of left edge of frame
        topEdge = 10  ' Position on the screen of top edge of frame
        boxWidth = 180
        boxHeight = 30
        For i = 0 To UBound(myLabels)
            ' Rows are 30 pixels apart starting at 10, with the label 5 pixels lower to line up
            ' with its button at x 190; for row 16 the label is at y 495 and the button at y 490.
            myLabels(i).Location = New Point(leftEdge, topEdge + (boxHeight * i) + 5)
            myButton(i).Location = New Point(leftEdge + boxWidth, topEdge + (boxHeight * i))
        Next

        ' Using 17 rows puts the reset button one row below the last button, at y 520.
        ResetButton.Location = New Point(10, topEdge + (boxHeight * 17))
    End Sub

    Private Sub myButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim identifier As Integer
        Dim oldColor As Color, newColor As Color

        ' Tag was set to the Integer row index in the constructor.
        identifier = CInt(CType(sender, Button).Tag)

        ' Get the old color (the one just selected).
        Select Case identifier
            Case 0 To 3
                oldColor = FuelArrayMarkerColor(identifier)
            Case 4 To 7
                oldColor = IgnitionArrayMarkerColor(identifier - 4)
            Case 8 To 11
                oldColor = DesiredLambdaArrayMarkerColor(identifier - 8)
            Case 12
                oldColor = FuelFormsBackGroundColor
            Case 13
                oldColor = IgnitionFormsBackGroundColor
            Case 14
                oldColor = FuelTracerColor
            Case 15
                oldColor = IgnitionTracerColor
            Case 16
                oldColor = DesiredLambdaTracerColor
            Case Else
                MsgBox("Invalid button")
        End Select

        ' Load the new color chooser with the old color as its current setting.
        Dim color1 As New ColorChooser1()
        color1.Color = oldColor

        ' Get the new color.
        If color1.ShowDialog() = DialogResult.OK Then
            newColor = color1.Color
        Else
            newColor = oldColor
        End If
        color1.Dispose()

        ' Set the new color back in the original variable.
        If newColor <> oldColor Then
            Select Case identifier
                Case 0 To 3
                    ' After storing a marker color, that table's cell colors are recomputed so the
                    ' grid shows it.
                    FuelArrayMarkerColor(identifier) = newColor

                    ResetFuelGridColors()
                Case 4 To 7
                    IgnitionArrayMarkerColor(identifier - 4) = newColor

                    ResetIgnitionGridColors()
                Case 8 To 11
                    DesiredLambdaArrayMarkerColor(identifier - 8) = newColor

                    ResetLambdaGridColors()
                Case 12
                    FuelFormsBackGroundColor = newColor

                    resetFuelFormColors()
                Case 13
                    IgnitionFormsBackGroundColor = newColor

                    resetIgnitionFormColors()
                Case 14
                    FuelTracerColor = newColor
                    resetTracerColors()
                Case 15
                    IgnitionTracerColor = newColor
                    resetTracerColors()
                Case 16
                    DesiredLambdaTracerColor = newColor
                    resetTracerColors()
                Case Else
                    MsgBox("Invalid button")
            End Select

            ' A change to the first fuel marker (row 0) or the first ignition marker (row 4) also
            ' calls frmMain.updateCompAColors.
            If identifier = 0 Or identifier = 4 Then
                frmMain.updateCompAColors()
            End If

        End If

        ' Re-run in every case so each button shows the stored color.
        SetupFrame()
    End Sub

    Private Sub ResetButton_Click(ByVal sender As System.Object, _
        ByVal e As System.EventArgs) Handles ResetButton.Click
        ' ResetSystemColors runs first so SetupFrame and every recolor call after it read the
        ' values it leaves.
        ResetSystemColors()
        SetupFrame()
        ResetFuelGridColors()
        ResetIgnitionGridColors()
        ResetLambdaGridColors()
        frmMain.updateCompAColors()
        Me.resetFuelFormColors()
        Me.resetIgnitionFormColors()
        Me.resetTracerColors()
    End Sub

    ''' <summary>
    ''' Each extraArray entry serves a 2 by 2 block of cells, stored column-pair by column-pair;
    ''' with a row upper bound of 15 there are 8 blocks per column pair, so cell c=3, R=5 reads
    ''' index 2 + 1*8 = 10. decodeColorIndex gets the row, column and table type 1.
    ''' </summary>
    Private Sub ResetFuelGridColors()
        Dim c, R As Integer
        Dim numColumns As Integer, numRows As Integer
        Dim extraArrayIndex As Integer

        ' Calculate the number of columns and rows.
        numColumns = UBound(arrayData.fuel.backgroundColor, 1)
        numRows = UBound(arrayData.fuel.backgroundColor, 2)

        ' Decode value type 1 (fuel)
        For R = 0 To UBound(arrayData.fuel.backgroundColor, 2)
            For c = 0 To UBound(arrayData.fuel.backgroundColor, 1)
                extraArrayIndex = (R \ 2) + (c \ 2) * ((numRows \ 2) + 1)
                arrayData.fuel.backgroundColor(c, R) = frmEthernet.decodeColorIndex( _
                     engineData.extraArray(extraArrayIndex), R, c, 1)
            Next
        Next

        ' Only a visible fuel grid is reloaded and has its cursor redrawn.
        If frmMain.frmFuelGrid.Visible Then
            frmMain.frmFuelGrid.LoadData()
            frmMain.frmFuelGrid.refreshCursor()
        End If
    End Sub

    ''' <summary>
    ''' Same 2 by 2 block indexing as the fuel table, decoded as table type 2.
    ''' </summary>
    Private Sub ResetIgnitionGridColors()
        Dim c, R As Integer
        Dim numColumns As Integer, numRows As Integer
        Dim extraArrayIndex As Integer

        ' Calculate the number of columns and rows.
        numColumns = UBound(arrayData.ignition.backgroundColor, 1)
        numRows = UBound(arrayData.ignition.backgroundColor, 2)
        ' Decode value type 2 (ignition)
        For R = 0 To numRows
            For c = 0 To numColumns
                extraArrayIndex = (R \ 2) + (c \ 2) * ((numRows \ 2) + 1)
                arrayData.ignition.backgroundColor(c, R) = frmEthernet.decodeColorIndex( _
                     engineData.extraArray(extraArrayIndex), R, c, 2)
            Next
        Next

        If frmMain.frmIgnitionGrid.Visible Then
            frmMain.frmIgnitionGrid.LoadData()
            frmMain.frmIgnitionGrid.refreshCursor()
        End If
    End Sub

    ''' <summary>
    ''' Same 2 by 2 block indexing as the fuel table, decoded as table type 3.
    ''' </summary>
    Private Sub ResetLambdaGridColors()
        Dim c, R As Integer
        Dim numColumns As Integer, numRows As Integer
        Dim extraArrayIndex As Integer

        ' Calculate the number of columns and rows.
        numColumns = UBound(arrayData.desiredLambda.backgroundColor, 1)
        numRows = UBound(arrayData.desiredLambda.backgroundColor, 2)
        ' Decode value type 3 (lambda)
        For R = 0 To numRows
            For c = 0 To numColumns
                extraArrayIndex = (R \ 2) + (c \ 2) * ((numRows \ 2) + 1)
                arrayData.desiredLambda.backgroundColor(c, R) = frmEthernet.decodeColorIndex( _
                     engineData.extraArray(extraArrayIndex), R, c, 3)
            Next
        Next

        If frmMain.frmDesiredLambdaGrid.Visible Then
            frmMain.frmDesiredLambdaGrid.LoadData()
            frmMain.frmDesiredLambdaGrid.refreshCursor()
        End If
    End Sub

    ''' <summary>
    ''' The ignition background goes to comparison forms 2 and 3 and the ignition grid, each only
    ''' while visible.
    ''' </summary>
    Private Sub resetIgnitionFormColors()
        If frmMain.frmCompArray(2).Visible Then
            frmMain.frmCompArray(2).BackColor = IgnitionFormsBackGroundColor
        End If
        If frmMain.frmCompArray(3).Visible Then
            frmMain.frmCompArray(3).BackColor = IgnitionFormsBackGroundColor
        End If
        If frmMain.frmIgnitionGrid.Visible Then
            frmMain.frmIgnitionGrid.BackColor = IgnitionFormsBackGroundColor
        End If
    End Sub

    ''' <summary>
    ''' The fuel background goes to comparison forms 0 and 1, the fuel grid and the desired lambda
    ''' grid, each only while visible.
    ''' </summary>
    Private Sub resetFuelFormColors()
        If frmMain.frmCompArray(0).Visible Then
            frmMain.frmCompArray(0).BackColor = FuelFormsBackGroundColor
        End If
        If frmMain.frmCompArray(1).Visible Then
            frmMain.frmCompArray(1).BackColor = FuelFormsBackGroundColor
        End If
        If frmMain.frmFuelGrid.Visible Then
            frmMain.frmFuelGrid.BackColor = FuelFormsBackGroundColor
        End If
        If frmMain.frmDesiredLambdaGrid.Visible Then
            frmMain.frmDesiredLambdaGrid.BackColor = FuelFormsBackGroundColor
        End If
    End Sub

    ''' <summary>
    ''' Called after any tracer change and by the reset button; its body is empty, so those calls
    ''' change no form here.
    ''' </summary>
    Private Sub resetTracerColors()
    End Sub
End Class
