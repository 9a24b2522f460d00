' For data of version 1 only, remaps each digital input type equal to
' DIGITAL_INPUT_TYPE_CUT_FUEL_PUMP to DIGITAL_INPUT_TYPE_FREQUENCY.
Imports System.Math

Partial Module oldCode
    Private Sub fixFile(ByVal version As Byte)
        If version = 1 Then
            ' Entries are changed in place in frmGlobal.engineData, and other entries keep their
            ' values.
            For i = 0 To UBound(frmGlobal.engineData.digitalInputType)
                If frmGlobal.engineData.digitalInputType(i) = frmGlobal.DIGITAL_INPUT_TYPE_CUT_FUEL_PUMP Then
                    frmGlobal.engineData.digitalInputType(i) = frmGlobal.DIGITAL_INPUT_TYPE_FREQUENCY
                End If
            Next
        End If
    End Sub

End Module
