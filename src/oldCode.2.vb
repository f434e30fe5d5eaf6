' Converts an older single-row temp array into one component's four-row array, then resets that
' component's load and temperature breakpoints to fixed defaults.
Partial Module oldCode

    ' Used to be new for 2.2.0 - Handles older temp ARRAYS. Converts them.
    Private Sub fixArray(ByVal tmpArray() As Short, ByVal type As Byte)
        Dim Index As Integer = 0
        ' Reads only even indices 0 to 14, so tmpArray needs at least 15 entries, and each of the
        ' eight values is copied into all four rows.
        For x As Integer = 0 To 15 Step 2
            ' temp array > 2.2.0
            frmGlobal.engineData.comp(type).array(0, Index) = tmpArray(x)
            frmGlobal.engineData.comp(type).array(1, Index) = tmpArray(x)
            frmGlobal.engineData.comp(type).array(2, Index) = tmpArray(x)
            frmGlobal.engineData.comp(type).array(3, Index) = tmpArray(x)
            Index += 1
        Next

        ' standard load array
        For load As Integer = 0 To 3
            ' Gives loads 800, 600, 400 and 200.
            frmGlobal.engineData.comp(type).loadArray(load) = 800 - (200 * load)
        Next

        ' standard temp array
        If frmGlobal.engineData.systemTempType <> TempType.C Then
            For set_values As Integer = 0 To 7
                ' Gives -400 through 2400 in steps of 400.
                frmGlobal.engineData.comp(type).tempArray(set_values) = -400 + (400 * set_values)
            Next
        Else
            For set_values As Integer = 0 To 7
                ' Gives -400 through 1000 in steps of 200.
                frmGlobal.engineData.comp(type).tempArray(set_values) = -400 + (200 * set_values)
            Next
        End If
    End Sub

End Module
