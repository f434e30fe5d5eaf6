''' <summary>
''' Boolean arrays per injector, coil, analog and digital channel, plus single Boolean flags for the
''' remaining items.
''' </summary>
Public Structure featureStruct
    Public injectors() As Boolean
    Public coils() As Boolean
    Public cam As Boolean
    Public analog() As Boolean
    Public digitalIn() As Boolean
    Public digitalOut() As Boolean
    Public iac As Boolean
    Public canBus As Boolean
    Public pwmOutputs As Boolean
    Public showInjectors As Boolean
End Structure
