''' <summary>
''' Shows an eight-by-four grid of checkboxes, one column per cylinder and one row per pairing, and
''' keeps it in step with the bitmasks in engineData.cylinderOrder. The constructor builds and lays
''' out the controls, then loads each checkbox from the stored masks while setupFlag is still True,
''' so those loads do not write back. After setup, every checkbox change rebuilds all four masks and
''' then calls frmEthernet.WriteSetupBlock. Rows and columns beyond what numberOfCoilsAndInjectors
''' allows are hidden rather than removed.
''' </summary>
Public Class frmCylinderPairing
    ''' <summary>
    ''' While this is True, computeCylinderPairing ignores CheckedChanged, so the Checked values set
    ''' during setup are not stored back into engineData.
    ''' </summary>
    Dim setupFlag As Boolean = True
    ''' <summary>
    ''' The bounds are inclusive, giving 8 by 4: the first index is the cylinder number minus one (a
    ''' column on screen), and the second is the pairing number minus one (a row).
    ''' </summary>
    Dim myCheckBox(,) As CheckBox = New CheckBox(7, 3) {}
    ''' <summary>
    ''' Index 0 is the question, 1 to 4 are the pairing row captions, and 5 to 12 are the cylinder
    ''' column headers.
    ''' </summary>
    Dim myLabel(12) As Label

    '------------------------------------------------------------------------------------
    '------------------------------------------------------------------------------------
    '------------------------------------------------------------------------------------
    Public Sub New()

        ' setupFlag is cleared only after setupForm has loaded the stored pairings, so that load
        ' cannot overwrite them.
        Me.InitializeComponent()
        '
        'populate form
        '
        setupForm()
        '
        'set "setupFlag" back to False
        '
        setupFlag = False
        '
        'initialize Text property of form
        '
        Me.Text = "Cylinder Pairing"

    End Sub
    '-------------------------------------------------------------------------------------
    Private Sub setupForm()
        Dim labelLimit As Integer = UBound(myLabel)
        '
        For i As Integer = 0 To labelLimit Step 1
            myLabel(i) = New Label
            Me.Controls.Add(myLabel(i))
            With myLabel(i)
                .AutoSize = True
                .Font = New Font("Arial", fontSize9, FontStyle.Regular)
            End With
        Next
        '
        myLabel(0).Text = "Based on the TDC definitions, which cylinders are paired together?"
        myLabel(1).Text = "Pairing #1"
        myLabel(2).Text = "Pairing #2"
        myLabel(3).Text = "Pairing #3"
        myLabel(4).Text = "Pairing #4"
        For i As Integer = 5 To 12 Step 1
            myLabel(i).TextAlign = ContentAlignment.MiddleCenter
            ' For example, i = 5 gives "Cylinder" and "#1" on two lines.
            myLabel(i).Text = "Cylinder" & vbCrLf & "#" & CStr(i - 4)
        Next
        '
        For i As Integer = 0 To UBound(myCheckBox, 1) Step 1
            For j As Integer = 0 To UBound(myCheckBox, 2) Step 1
                '
                'instantiate element in checkbox array
                '
                myCheckBox(i, j) = New CheckBox
                '
                'add control to "frmCylinderPairing" form
                '
                Me.Controls.Add(myCheckBox(i, j))
                '
                'initialize properties for array element
                '
                With myCheckBox(i, j)
                    .Text = ""
                    ' Size must be set here because the layout below places controls from each
                    ' neighbour's Bottom and Right.
                    .Width = 20
                    '
                    'create CheckedChanged eventhandler
                    '
                    AddHandler .CheckedChanged, AddressOf myCheckBoxCheckedChanged
                End With
            Next
        Next
        '
        myLabel(0).Location = New Point(10, 20)
        '
        'array element (0,0) is first element in checkbox array
        '
        myCheckBox(0, 0).Location = New Point(100, 100)
        '
        'set location for the rest of the first column of checkboxes
        '
        For i As Integer = 1 To UBound(myCheckBox, 2) Step 1
            ' Each pairing row sits 10 pixels below the bottom of the row above it.
            myCheckBox(0, i).Location = New Point(100, _
                                                   myCheckBox(0, i - 1).Bottom + 10)
        Next
        '
        'set location for the rest of the checkboxes
        '
        For j As Integer = 0 To UBound(myCheckBox, 2) Step 1
            For i As Integer = 1 To UBound(myCheckBox, 1) Step 1
                ' Each column starts 35 pixels right of the previous checkbox's right edge, so
                ' with width 20 the columns fall at x = 100, 155, 210 and so on.
                myCheckBox(i, j).Location = New Point(myCheckBox(i - 1, j).Right + 35, _
                                                      myCheckBox(0, j).Top)
            Next
        Next
        '
        'set location for "pairing" labels
        '
        For i As Integer = 1 To 4 Step 1
            ' The 3-pixel drop lines the caption text up with its row of checkboxes.
            myLabel(i).Location = New Point(10, _
                                            myCheckBox(0, i - 1).Top + 3)
        Next
        '
        'calculate top-most location for "cylinder" labels
        '
        Dim yOffSet As Integer = myCheckBox(0, 0).Top - myLabel(5).Height - 10
        '
        'calculate one-half width of "cylinder" label
        '
        Dim xOffSet As Integer = (myLabel(5).Width / 2) - 5
        '
        'set location for "cylinder" labels
        '
        For i As Integer = 5 To 12 Step 1
            ' Shifting left by half the label width, less 5, roughly centres each header over its
            ' checkbox column; yOffSet places every header 10 pixels above the first row.
            myLabel(i).Location = New Point(myCheckBox(i - 5, 0).Left - xOffSet, _
                                            yOffSet)
        Next
        '
        setupCylinderPairing()
        '
        Dim myVariable As Integer = CInt(numberOfCoilsAndInjectors / 2)
        ' CInt rounds halves to even, so 6 coils gives 3 visible pairing rows and 5 gives 2. The
        ' Tag records the visibility for the grid pass below.
        For i As Integer = 0 To UBound(myCheckBox, 2) Step 1
            If i >= myVariable Then
                myLabel(i + 1).Visible = False
                myLabel(i + 1).Tag = CInt(0)
            Else
                myLabel(i + 1).Visible = True
                myLabel(i + 1).Tag = CInt(1)
            End If
        Next
        '
        For i As Integer = 0 To UBound(myCheckBox, 1) Step 1
            ' For example, 6 coils shows the headers for cylinders 1 to 6 and hides 7 and 8.
            If i >= numberOfCoilsAndInjectors Then
                myLabel(5 + i).Visible = False
                myLabel(5 + i).Tag = CInt(0)
            Else
                myLabel(5 + i).Visible = True
                myLabel(5 + i).Tag = CInt(1)
            End If
        Next
        '
        For i As Integer = 0 To UBound(myCheckBox, 2) Step 1
            For j As Integer = 0 To UBound(myCheckBox, 1) Step 1
                ' A checkbox is shown only when both its pairing row and its cylinder column are
                ' tagged 1.
                If myLabel(i + 1).Tag = CInt(1) And myLabel(j + 5).Tag = CInt(1) Then
                    myCheckBox(j, i).Visible = True
                Else
                    myCheckBox(j, i).Visible = False
                End If
            Next
        Next

    End Sub
    '-------------------------------------------------------------------------------------
    Private Sub myCheckBoxCheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        computeCylinderPairing()
        ' engineData is updated first, so the block written reflects the change that was just
        ' made.
        frmEthernet.WriteSetupBlock()
    End Sub
    '-------------------------------------------------------------------------------------
    Private Sub computeCylinderPairing()

        ' This skips the change events raised while setupCylinderPairing assigns Checked values
        ' during construction.
        If (setupFlag = False) Then

            Dim myByte As Byte
            For col As Integer = 0 To UBound(myCheckBox, 2) Step 1
                myByte = 0
                For row As Integer = 0 To UBound(myCheckBox, 1) Step 1
                    If myCheckBox(row, col).Checked = True Then
                        ' Bit number row marks cylinder row + 1. For example, if cylinders 1 and 4
                        ' are checked, 1 + 8 = 9. Eight rows can reach at most 255, which still
                        ' fits in a Byte. Hidden checkboxes are counted too.
                        myByte = CByte(myByte + 2 ^ row)
                    End If
                Next
                ' This stores one mask per pairing, indexed 0 to 3.
                engineData.cylinderOrder(col) = myByte
            Next
        End If
    End Sub
    '-------------------------------------------------------------------------------------
    Private Sub setupCylinderPairing()

        Dim myByte As Byte
        For col As Integer = 0 To UBound(myCheckBox, 2) Step 1
            myByte = 0
            For row As Integer = 0 To UBound(myCheckBox, 1) Step 1
                myByte = CByte(2 ^ row)
                ' A nonzero And means the cylinder's bit is set. For example, a stored 9 checks
                ' cylinders 1 and 4. Each assignment raises CheckedChanged.
                If (myByte And engineData.cylinderOrder(col)) Then
                    myCheckBox(row, col).Checked = True
                Else
                    myCheckBox(row, col).Checked = False
                End If
            Next
        Next

    End Sub
End Class
