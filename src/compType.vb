''' <summary>
''' A 2D Int16 table with separate Int16 load and temperature axis arrays.
''' </summary>
Public Structure compType
    Public array(,) As Int16
    Public loadArray() As Int16
    Public tempArray() As Int16
End Structure
