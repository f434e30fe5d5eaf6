''' <summary>
''' Keeps a calibration both as a Byte array and as one Single.
''' </summary>
Public Structure analogCalType
    Public calArray() As Byte
    Public calValue As Single
End Structure
