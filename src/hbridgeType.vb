''' <summary>
''' One hbridge setup: enable and invert Bytes, x and y conditions each with type, Short value, dead
''' band and logic, and Byte hold, peak and timing values per direction.
''' </summary>
Public Structure hbridgeType
    Public enable As Byte
    Public invertFlag As Byte
    Public xType As Byte
    Public xValue As Short
    Public xDeadBand As Short
    Public xlogic As Byte
    Public yType As Byte
    Public yValue As Short
    Public yDeadBand As Short
    Public ylogic As Byte
    Public forwardHoldValue As Byte
    Public forwardPeakValue As Byte
    Public forwardHoldToPeakTime As Byte
    Public forwardPeakTIme As Byte
    Public backwardHoldValue As Byte
    Public backwardPeakValue As Byte
    Public backwardHoldToPeakTime As Byte
    Public backwardPeakTime As Byte
End Structure
