''' <summary>
''' Keeps a name both as a Byte array and as a String.
''' </summary>
Public Structure analogNameType
    Public nameArray() As Byte
    Public nameString As String
End Structure
