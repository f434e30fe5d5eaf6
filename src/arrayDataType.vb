''' <summary>
''' Holds the fuel, ignition and desired-lambda tables as engineArrayType, lambda correction tables,
''' byte buffers for info and password text, and the rpm and load axes with their labels. Each 2D
''' table has a separately declared Swapped twin of matching element type, and all arrays stay
''' Nothing until sized.
''' </summary>
Public Structure arrayDataType

    Public fuel As engineArrayType
    Public ignition As engineArrayType
    Public desiredLambda As engineArrayType

    Public lambdaCorrectionArray(,) As Int16
    Public lambdaCorrectionFlagArray(,) As Byte

    Public infoStringArray() As Byte
    Public infoString As String
    Public passwordArray() As Byte
    Public passwordGuessArray() As Byte


    Public rpmPoints As Byte
    Public rpmFormat As String
    Public rpmLabels() As String
    Public rpmArray() As UInt16
    Public rpmMax As Single
    Public rpmMin As Single

    Public loadPoints As Byte
    Public loadFormat As String
    Public loadLabels() As String
    Public loadArray() As UInt16

    Public fuelSwapped(,) As UInt16
    Public ignitionSwapped(,) As UInt16
    Public desiredLambdaSwapped(,) As UInt16
    Public lambdaCorrectionSwapped(,) As Int16
    Public lambdaCorrectionFlagSwapped(,) As Byte

End Structure
