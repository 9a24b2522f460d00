' Builds a grid of 32 check boxes labelled from passwordFeatureArray, laid out in four columns of
' eight, plus Select All, Clear All and Done buttons. Any change to the boxes recomputes four
' bytes, one per column, where the box at row j of a column sets bit j. The bytes are only written
' to debug output. doNotCheckNowFlag silences the per-box recomputation while a button changes
' every box, so updateBits runs once afterwards instead of 32 times.
Option Explicit On

Public Class frmPassword2

    Dim myLabel As Label
    ''' <summary>
    ''' Indices 0 to 31; box i maps to byte i \ 8, bit i Mod 8.
    ''' </summary>
    Dim myCheckBox(31) As CheckBox
    Dim myButton(2) As Button

    Dim doNotCheckNowFlag As Boolean

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        doNotCheckNowFlag = False
        setupForm()

    End Sub

    Private Sub setupForm()

        Text = "Password Features"
        myLabel = New Label
        Controls.Add(myLabel)
        With myLabel
            .AutoSize = True
            .Font = New Font("Arial", fontSize8, FontStyle.Regular)
            .Text = "Select the features that password protection will remove."
            .Location = New Point(10, 10)
        End With
        Dim i As Integer
        ' passwordFeatureArray must have at least 32 entries, or indexing it here throws.
        For i = 0 To UBound(myCheckBox)
            myCheckBox(i) = New CheckBox
            Controls.Add(myCheckBox(i))
            With myCheckBox(i)
                .AutoSize = True
                .Font = New Font("Arial", fontSize8, FontStyle.Regular)
                .Text = passwordFeatureArray(i)
                AddHandler .CheckedChanged, AddressOf myCheckBox_CheckChanged
            End With
        Next i

        Dim y0 As Integer
        y0 = myLabel.Bottom + 10
        ' Places the head of each column at x = 10, 210, 410 and 610 on one row. The loops below
        ' stack each remaining box 10 pixels under the box before it.
        myCheckBox(0).Location = New Point(10, y0)
        myCheckBox(8).Location = New Point(210, y0)
        myCheckBox(16).Location = New Point(410, y0)
        myCheckBox(24).Location = New Point(610, y0)

        Dim j As Integer
        For j = 1 To 7
            myCheckBox(j).Location = New Point(myCheckBox(j - 1).Left, myCheckBox(j - 1).Bottom + 10)
        Next j
        For j = 9 To 15
            myCheckBox(j).Location = New Point(myCheckBox(j - 1).Left, myCheckBox(j - 1).Bottom + 10)
        Next j
        For j = 17 To 23
            myCheckBox(j).Location = New Point(myCheckBox(j - 1).Left, myCheckBox(j - 1).Bottom + 10)
        Next j
        For j = 25 To 31
            myCheckBox(j).Location = New Point(myCheckBox(j - 1).Left, myCheckBox(j - 1).Bottom + 10)
        Next j
        ' Boxes with empty text are hidden but still exist, so Select All checks them and their
        ' bits are still counted.
        For i = 0 To UBound(myCheckBox)
            If myCheckBox(i).Text = "" Then
                myCheckBox(i).Visible = False
            End If
        Next i

        For i = 0 To UBound(myButton)
            myButton(i) = New Button
            Controls.Add(myButton(i))
            With myButton(i)
                .Width = 100
                .Font = New Font("Arial", fontSize8, FontStyle.Regular)
                ' Buttons share one row below the last box of the first column, at x = 10, 210 and
                ' 410. Tag keeps the index that myButton_Click switches on.
                .Location = New Point(10 + 200 * i, myCheckBox(7).Bottom + 20)
                .Tag = i
                AddHandler .Click, AddressOf myButton_Click
            End With
        Next i

        myButton(0).Text = "Select All"
        myButton(1).Text = "Clear  All"
        myButton(2).Text = "Done"
    End Sub

    Private Sub myButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim k As Integer = CInt(CType(sender, Button).Tag)
        Select Case k
            Case 0
                'select all button
                doNotCheckNowFlag = True
                Dim j As Integer
                For j = 0 To UBound(myCheckBox)
                    myCheckBox(j).Checked = True
                Next j
            Case 1
                'clear all button
                doNotCheckNowFlag = True
                Dim j As Integer
                For j = 0 To UBound(myCheckBox)
                    myCheckBox(j).Checked = False
                Next j
            Case 2
                'done button
                Me.Close() : Me.Dispose()
        End Select
        ' Only the Select All and Clear All cases set the flag, so Done never triggers a
        ' recomputation.
        If doNotCheckNowFlag Then
            doNotCheckNowFlag = False
            updateBits()
        End If
    End Sub

    ''' <summary>
    ''' Example: with boxes 0 and 3 checked, b0 = 1 + 8 = 9. 2 ^ j is a Double, and CByte converts
    ''' the sum back; eight bits add to at most 255, so the value always fits.
    ''' </summary>
    Private Sub updateBits()
        Dim b0 As Byte = 0
        Dim j As Integer
        For j = 0 To 7
            If myCheckBox(j).Checked Then
                b0 = CByte(b0 + 2 ^ j)
            End If
        Next j
        Dim b1 As Byte = 0
        For j = 0 To 7
            If myCheckBox(j + 8).Checked Then
                b1 = CByte(b1 + 2 ^ j)
            End If
        Next j
        Dim b2 As Byte = 0
        For j = 0 To 7
            If myCheckBox(j + 16).Checked Then
                b2 = CByte(b2 + 2 ^ j)
            End If
        Next j
        Dim b3 As Byte = 0
        For j = 0 To 7
            If myCheckBox(j + 24).Checked Then
                b3 = CByte(b3 + 2 ^ j)
            End If
        Next j
        ' Prints the bytes in column order, from b0 for boxes 0 to 7 through b3 for boxes 24 to
        ' 31.
        Debug.Print(("Bit = " & hex1(b0) & " " & hex1(b1) & " " & hex1(b2) & " " & hex1(b3)))
    End Sub

    ''' <summary>
    ''' Recomputes after a single box changes; skipped during a bulk change, which calls updateBits
    ''' itself.
    ''' </summary>
    Private Sub myCheckBox_CheckChanged(ByVal sender As Object, ByVal e As EventArgs)
        If doNotCheckNowFlag Then
            Exit Sub
        End If
        updateBits()
    End Sub

End Class
