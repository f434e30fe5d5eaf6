''' <summary>
''' Gathers one snapshot of live engine state in a single value: sensor readings as raw/calibrated
''' sub-structures, loose Single rates and control values, and many Byte status and flag fields.
''' Every array field is declared without bounds, so it is Nothing until sized; assigning the
''' structure copies scalar and nested-structure fields but only the references of its arrays, so
''' two copies share array contents.
''' </summary>
Public Structure RealTimeDataType
    ''' <summary>
    ''' rpm, tps and map each keep their reading in the sub-structure, while the matching rate of
    ''' change sits beside it as a plain Single outside the raw/cal pair.
    ''' </summary>
    Public rpm As RealTimeDataSubType
    Public rpmRateOfChange As Single
    Public tps As RealTimeDataSubType
    Public tpsVolts As Single
    Public tpsRateOfChange As Single
    Public map As RealTimeDataSubType
    Public mapRateOfChange As Single
    Public air As RealTimeDataSubType
    Public water As RealTimeDataSubType
    Public battery As RealTimeDataSubType
    Public barometer As RealTimeDataSubType
    Public fuel As RealTimeDataSubType
    Public ignition As RealTimeDataSubType
    Public duty As RealTimeDataSubType
    ''' <summary>
    ''' Array of UserRealTimeType, which adds userValue and userRaw to the raw, cal, label and
    ''' format fields but carries no cell position, unlike RealTimeDataSubType.
    ''' </summary>
    Public userAnalog() As UserRealTimeType
    ''' <summary>
    ''' Short, not Single, so this delay holds only whole numbers from -32768 to 32767.
    ''' </summary>
    Public lambdaTransportDelay As Short
    Public lambda1 As RealTimeDataSubType
    Public lambda2 As RealTimeDataSubType
    Public lambdaControlDesiredLambda As RealTimeDataSubType
    Public extra As RealTimeDataSubType
    Public lambdaControlDisable1 As Byte
    Public lambdaControlDisable2 As Byte
    ''' <summary>
    ''' UShort, so this counter ranges only from 0 to 65535.
    ''' </summary>
    Public lambdaControlStartupDelayCounter As UShort
    Public maf As RealTimeDataSubType
    Public mafLoad As RealTimeDataSubType
    Public mafLoadRate As Single
    Public mafInput As Single

    ''' <summary>
    ''' Boolean arrays give one on/off entry per user output and input, while the status fields
    ''' below are single Bytes.
    ''' </summary>
    Public userOutput() As Boolean
    Public userInput() As Boolean
    Public systemStatus1 As Byte
    Public systemStatus2 As Byte
    Public p2SystemStatus As Byte
    Public p2CrankStatus As Byte
    Public p2InjectorStatus As Byte
    Public p2CoilStatus As Byte
    Public p2ConfigStatus1 As Byte
    Public p2ConfigStatus2 As Byte
    Public p2ConfigStatus3 As Byte
    ''' <summary>
    ''' The three Old bytes have the same type as p2ConfigStatus1 to 3, so each can keep an earlier
    ''' copy of its counterpart for comparison with the current one.
    ''' </summary>
    Public p2ConfigStatus1Old As Byte
    Public p2ConfigStatus2Old As Byte
    Public p2ConfigStatus3Old As Byte
    Public output1Status As Byte
    Public output2Status As Byte
    Public inputStatus As Byte
    Public inputStatusOld As Byte
    Public otherStatus As Byte

    Public digitalInput() As Byte
    Public fuelDisable As Integer
    Public fuelDisableUserInputs As Byte
    Public ignitionDisable As Integer
    Public ignitionDisableUserInputs As Byte

    Public digitalInputFrequency() As UserRealTimeType
    ''' <summary>
    ''' These use RealTimeUserSubType, which has cell, label, raw, cal and format but no numBytes or
    ''' unit, unlike the readings above.
    ''' </summary>
    Public digitalOutputCurrent As RealTimeUserSubType
    Public systemBusVoltage As RealTimeUserSubType
    Public systemTemperature As RealTimeUserSubType

    Public user1Temp As RealTimeUserSubType
    Public user2Temp As RealTimeUserSubType

    Public digitalOutputEnable1 As Byte
    Public digitalOutputEnable2 As Byte
    Public digitalOutputEnable1Old As Byte
    Public digitalOutputEnable2Old As Byte
    Public sensorHighStatus As Byte
    ''' <summary>
    ''' Each sensor status byte has a separate Latched twin, so the latched copy can hold a state
    ''' independently of the live value.
    ''' </summary>
    Public sensorHighStatusLatched As Byte
    Public sensorLowStatus As Byte
    Public sensorLowStatusLatched As Byte

    ''' <summary>
    ''' Eight Byte lookup indices: a load and rpm pair for two sets, then the same four again with a
    ''' Fuel suffix; as Bytes each ranges 0 to 255.
    ''' </summary>
    Public lookupLoad1 As Byte
    Public lookupLoad2 As Byte
    Public lookupRpm1 As Byte
    Public lookupRpm2 As Byte
    Public lookupLoad1Fuel As Byte
    Public lookupLoad2Fuel As Byte
    Public lookupRpm1Fuel As Byte
    Public lookupRpm2Fuel As Byte

    Public iacState As Byte
    Public iacDesiredPosition As Single
    Public iacPosition As Single
    Public iacRpm As Single
    Public iacLoad As Single
    Public iacTemp As Single
    Public iacMinPosition As Single
    Public iacMaxPosition As Single
    Public iacParkPosition As Single
    Public iacStartPosition As Single
    Public iacTargetRpm As Single
    Public iacNominalPosition As Single
    Public iacIgnitionComp As Single
    Public iacFuelComp As Single
    Public iacBumpFuelComp As Single
    Public iacAdaptiveOffset As Single
    Public crankErrorCount As Byte
    Public timeCounter As UShort

    Public totalCrankErrors As UShort

    ''' <summary>
    ''' Integer page plus two UShort sub-positions; the page can exceed 65535 while each
    ''' sub-position cannot.
    ''' </summary>
    Public dataAcqPage As Integer
    Public dataAcqSubSector As UShort
    Public dataAcqSubSubSector As UShort

    Public primarySoftRevLimitFlag As Byte
    Public secondarySoftRevLimitFlag As Byte
    Public boostSoftRevLimitFlag As Byte

    ''' <summary>
    ''' Short, so these basic-mode comps are whole numbers, unlike the Single compensations in
    ''' FactorsDataType.
    ''' </summary>
    Public basicModeFuelComp As Short
    Public basicModeIgnitionComp As Short

    ''' <summary>
    ''' UInt16 and Int16 arrays of unspecified length: the first holds values 0 to 65535, the second
    ''' -32768 to 32767.
    ''' </summary>
    Public UIextraD() As UInt16
    Public SIextraD() As Int16
    Public fuelAngle As Single
    ''' <summary>
    ''' Two-dimensional Byte arrays indexed as (i, j); both ranks must be sized with ReDim before
    ''' any element is read or written.
    ''' </summary>
    Public pwmXindex(,) As Byte
    Public pwmYindex(,) As Byte

    ''' <summary>
    ''' Seven one-dimensional pwm arrays, each sized separately, so code indexing them in parallel
    ''' must give them matching bounds.
    ''' </summary>
    Public pwmDuty() As Byte
    Public pwmCtrlDesired() As Single
    Public pwmCtrlMeasured() As Single
    Public pwmCtrlError() As Single
    Public pwmState() As Byte
    Public pwmTime() As Single
    Public pwmFeedForward() As Single

    Public hbridgeMag() As Single
    Public hbridgeDir() As Single
    Public hbridgeState() As Byte

    Public lcState As Byte
    Public lcRevLimitRpm As Single
    Public lcTime As Single

    Public alState As Byte
    ''' <summary>
    ''' These al values are Int16, while alFuelComp and alIgnitionComp in FactorsDataType are
    ''' Single, so moving between the two needs a conversion.
    ''' </summary>
    Public alFuelComp As Int16
    Public alIgnitionComp As Int16
    Public alTemp As Int16
    Public alLoad As Int16


    Public tcState As Byte
    Public tcDesiredValue As Single
    Public tcDrivenWheelSpeed() As Single
    Public tcNonDrivenWheelSpeed() As Single
    Public tcIgnitionCutPercent As Single
    Public tcSlipPercent As Single
    Public tcWheelSpeedRateOfChange As Single

    Public numberOfInjectors As Byte
    Public numberOfCoils As Byte
    Public chargeTime As UInt16
    Public stagedFlag As Byte
    Public startingCompTime As Single
    Public startingCompState As Byte
    Public startingCompTemp As Single
    Public startingCompPercentBeforeStart As Single
    Public startingCompPercentAfterStart As Single
    Public startingCompDelayTime As Single
    Public startingCompDecayTime As Single
    Public startingCompPrimingPulse As Single
    Public fireOnToothEdgeFlag As Byte

    Public accelBaseComp As Single
    Public accelTime As Single
    Public accelLoadComp As Single
    Public accelTempComp As Single
    Public accelRpmComp As Single
    Public accelState As Byte

    Public accelInput As Single
    Public accelInputRateOfChange As Single
    Public accelInputRateOfChangePeak As Single
    Public accelFuelCompPeak As Single

    Public accelTemp As Single
    Public accelRpm As Single

    ' other status variables
    Public fuelPumpOnFlag As Byte
    Public fuelPumpDelayFalg As Byte
    Public fuelPumpDisable1 As Byte
    Public fuelPumpDisable2 As Byte

    ' belleto advanced features 
    Public uavFuelFlow As Single
    Public uavFuelConsumption As Single
    Public uavCylinderTemp1 As Single
    Public uavCylinderTemp2 As Single
    Public uavExhaustTemp1 As Single
    Public uavExhaustTemp2 As Single
    Public uavMapUnits As Single
    Public uavFuelCorrectionFactor As Single

    ' injector test status
    Public testInjectorCounter As UInt16
    Public testInjectorStatus As Byte

    ' Speed limit status
    Public slState As Byte
    Public slSpeed As UInt16
    Public slIgnitionCutPercent As Single

    ' DAQ status
    Public dataAcqWrapFlag As Byte
    Public pulse2SyncFlag As Byte
    Public random2SyncFlag As Byte

    ' lambda control
    Public lambdaControlTempUnits As Single

    ' Ignition cut
    Public userInputIgnitionCutPercent() As Byte
    ''' <summary>
    ''' Per-user-input cut percentages are a Byte array beside one overall Byte percent; Byte limits
    ''' each to 0 to 255.
    ''' </summary>
    Public ignitionCutPercent As Byte

    ' etc status
    Public etcStatus As Byte
    Public etcStatusFlash As Byte
    Public etcStatusCounter As Byte

    Public etcOnlineFlag As Byte
    Public etcA1TpsUnits As Single
    Public etcA1TpsPercent As Single
    Public etcB1TpsUnits As Single
    Public etcB1TpsPercent As Single
    Public etcA2TpsUnits As Single
    Public etcA2TpsPercent As Single
    Public etcB2TpsUnits As Single
    Public etcB2TpsPercent As Single
    Public etcPpsAunits As Single
    Public etcPpsApercent As Single
    Public etcPpsBunits As Single
    Public etcPpsBpercent As Single

    Public etcPpsPercent As Single
    Public etc1TpsPercent As Single
    Public etc2TpsPercent As Single
    Public etc1TpsDesiredPercent As Single
    Public etc2TpsDesiredPercent As Single
    Public etc1ControlVoltage As Single
    Public etc2ControlVoltage As Single
    Public etcSystemMode As Byte
    Public etcSystemStatus As Byte
    Public etcRealTimeFrame As Byte
    Public etcPpsSensorStatus As Byte
    Public etcTps1SensorStatus As Byte
    Public etcTps2SensorStatus As Byte
    Public etcPpsConfigStatus As Byte
    Public etcTps1ConfigStatus As Byte
    Public etcTps2ConfigStatus As Byte
    Public etcPriSecPedalFlag As Byte
    Public etcBattery As Single

    Public oilInjectionPulsePerMin As Single

    ' speedo 
    Public speedoFrequency As Single
    Public speedoSpeed As Single

End Structure
''' <summary>
''' One reading: numBytes is a Byte count, raw and cal are separate Singles, format, label and unit
''' are Strings that start as Nothing, and cell is a cellType position.
''' </summary>
Public Structure RealTimeDataSubType
    Public numBytes As Byte
    Public raw As Single
    Public cal As Single
    Public format As String
    Public label As String
    Public cell As cellType
    Public unit As String
End Structure
''' <summary>
''' Same cell, label, raw, cal and format layout as RealTimeDataSubType but without numBytes or
''' unit.
''' </summary>
Public Structure RealTimeUserSubType

    Public cell As cellType

    Public label As String
    Public raw As Single
    Public cal As Single
    Public format As String

End Structure
