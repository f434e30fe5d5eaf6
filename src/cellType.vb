''' <summary>
''' Byte row and column indices for a label cell and a data cell.
''' </summary>
Public Structure cellType
    Public rowLabel As Byte
    Public colLabel As Byte
    Public rowData As Byte
    Public colData As Byte
End Structure
