''' <summary>
''' Raw and scaled x/y samples for one plot, their axis limits and the Integer window rectangle.
''' </summary>
Public Structure Graph2DType
    Public xRaw() As Single
    Public yRaw() As Single
    Public xData() As Single
    Public yData() As Single
    Public xMin As Single
    Public xMax As Single
    Public yMin As Single
    Public yMax As Single
    Public windowLeft As Integer
    Public windowTop As Integer
    Public windowHeight As Integer
    Public windowWidth As Integer
End Structure
