''' <summary>
''' xRaw is one-dimensional while yRaw, xData and yData are two-dimensional. The scaling and window
''' arrays are sized separately from the data.
''' </summary>
Public Structure graphType 

    Public frameWidth As Single

    ' raw data
    Public xRaw() As Single
    Public yRaw(,) As Single

    ' calibrated data to display
    Public xData(,) As Single
    Public yData(,) As Single
    ''' <summary>
    ''' These indexes start at 0, a valid position, so an unset index looks the same as the first
    ''' sample.
    ''' </summary>
    Public indexMin As Integer
    Public indexMax As Integer
    Public indexOffset As Integer

    ' calibrated scaling, this is what is calculated. xmin is time length requested
    Public xMin As Single
    Public xMax As Single
    Public yMin() As Single
    Public yMax() As Single

    ' axis scaling
    Public yMinAxis() As Single
    Public yMaxAxis() As Single

    ' window size
    Public windowLeft() As Integer
    Public windowTop() As Integer
    Public windowHeight() As Integer
    Public windowWidth() As Integer

    ' cursor information
    Public cursorAIndex As Integer
    Public cursorBIndex As Integer

End Structure
