''' <summary>
''' Short on and off values with a Byte type and Boolean status.
''' </summary>
Public Structure digitalOutputType
    Public onValue As Short
    Public offValue As Short
    Public type As Byte
    Public status As Boolean
End Structure
