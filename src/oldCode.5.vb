' Rewrites engine-data digital inputs of the cut-fuel-pump type to the frequency type, only when
' the given version is 1.
Partial Module oldCode

    Private Sub fixFile(ByVal version As Byte)
        If version = 1 Then
            Dim z As Integer
            ' Every slot is checked; inputs of any other type stay unchanged.
            For z = 0 To UBound(frmGlobal.engineData.digitalInputType)
                If frmGlobal.engineData.digitalInputType(z) = frmGlobal.DIGITAL_INPUT_TYPE_CUT_FUEL_PUMP Then frmGlobal.engineData.digitalInputType(z) = frmGlobal.DIGITAL_INPUT_TYPE_FREQUENCY
            Next
        End If
    End Sub

End Module
