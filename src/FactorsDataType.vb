''' <summary>
''' Holds one set of fuel and ignition compensation factors as Single fields, one per source such as
''' temperatures, acceleration, battery, lambda trims and idle control, plus user and per-cylinder
''' arrays. Those arrays stay Nothing until sized with ReDim, and copying the structure shares them
''' rather than duplicating them.
''' </summary>
Public Structure FactorsDataType

    Public airTempFuelComp As Single
    Public waterTempFuelComp As Single
    Public startingFuelComp As Single
    Public accelFuelComp As Single
    Public userFuelComp() As Single
    Public batteryVoltFuelComp As Single
    Public mapFuelComp As Single

    Public airTempIgnitionComp As Single
    Public waterTempIgnitionComp As Single

    Public userIgnitionComp() As Single

    Public fuelOpenTimeLookup As Single
    Public ignitionAngleLookup As Single
    Public barometerFuelComp As Single
    Public digitalInputFuelComp As Single
    Public digitalInputIgnComp As Single
    Public lambda1Stf As Single
    Public lambda2Stf As Single
    Public lambdaLtf As Single
    Public tcIgnitionComp As Single
    Public iacIgnitionComp As Single
    Public iacFuelComp As Single
    Public iacBumpFuelComp As Single

    ' p2 compensations
    Public cylinderCompFuel() As Single
    Public cylinderCompIgnition() As Single
    Public lcIgnitionComp As Single
    Public alIgnitionComp As Single
    Public alFuelComp As Single


End Structure
