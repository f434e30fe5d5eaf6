''' <summary>
''' Extends a raw/cal reading with separate userValue and userRaw Singles.
''' </summary>
Public Structure UserRealTimeType
    Public label As String
    Public raw As Single
    Public cal As Single
    Public format As String
    Public userValue As Single
    Public userRaw As Single
End Structure
