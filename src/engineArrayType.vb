''' <summary>
''' A table kept as raw UInt16 and calibrated Single grids with per-cell colors.
''' </summary>
Public Structure engineArrayType
    Public raw(,) As UInt16
    Public cal(,) As Single
    Public format As String
    Public backgroundColor(,) As System.Drawing.Color
End Structure
