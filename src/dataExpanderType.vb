''' <summary>
''' Byte-array and decoded forms of a name, scale and offset, plus volts and value.
''' </summary>
Public Structure dataExpanderType
    Public nameArray() As Byte
    Public nameString As String
    Public scaleArray() As Byte
    Public scaleValue As Single
    Public offsetArray() As Byte
    Public offsetValue As Single
    Public volts As Single
    Public value As Single
End Structure
