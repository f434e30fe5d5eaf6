''' <summary>
''' Low and high Byte indices bounding a span on the rpm and load axes.
''' </summary>
Public Structure cursorDataType
    Public rpmIndexLow As Byte
    Public rpmIndexHigh As Byte
    Public loadIndexLow As Byte
    Public loadIndexHigh As Byte
End Structure
