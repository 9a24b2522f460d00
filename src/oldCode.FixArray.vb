Option Strict Off
Option Explicit On
Partial Module oldCode

    Private Sub fixArray(ByVal tmpArray() As Short, ByVal type As Byte)
        'A mock array to maintain backwards compatibility with 8 Unit LD Systems'
        Dim i1 As Integer = 0
        Dim i2 As Integer
        'First 4 parts of the file are the Identical load ranging from 49 to 1
        For i2 = 0 To 15 Step 2
            ' Only even indices 0 to 14 are read, so tmpArray needs at least 15 elements; each
            ' value fills columns 0 to 7 of all four rows.
            frmGlobal.engineData.comp(type).array(0, i1) = tmpArray(i2)
            frmGlobal.engineData.comp(type).array(1, i1) = tmpArray(i2)
            frmGlobal.engineData.comp(type).array(2, i1) = tmpArray(i2)
            frmGlobal.engineData.comp(type).array(3, i1) = tmpArray(i2)
            i1 = i1 + 1
        Next i2
        Dim i As Integer
        For i = 0 To 3
            ' Gives loads 800, 600, 400, 200.
            frmGlobal.engineData.comp(type).loadArray(i) = 800 - 200 * i
        Next i
        If frmGlobal.engineData.systemTempType = 0 Then
            Dim iT As Integer
            For iT = 0 To 7
                ' Gives -400 to 2400 in steps of 400.
                frmGlobal.engineData.comp(type).tempArray(iT) = -400 + 400 * iT
            Next iT
        Else
            Dim iT As Integer
            For iT = 0 To 7
                ' Gives -400 to 1000 in steps of 200.
                frmGlobal.engineData.comp(type).tempArray(iT) = -400 + 200 * iT
            Next iT
        End If
    End Sub

End Module
