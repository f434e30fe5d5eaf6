''' <summary>
''' One gradient stop holding Integer red, green and blue, a Color and a Single value.
''' </summary>
Public Structure myGradientColorStruct
    Public red As Integer
    Public green As Integer
    Public blue As Integer
    Public rgb As Drawing.Color
    Public value As Single
End Structure
