''' <summary>
''' Calibration settings held in one value type. Assigning it copies every scalar, but all array
''' members, including user, pwm, comp and the name arrays, remain shared with the copy.
''' </summary>
Public Structure engineDataType

    ''' <summary>
    ''' A Structure cannot give its instance fields initializers, so a new engineDataType starts
    ''' with every numeric field at 0 and every array at Nothing. With VB's default overflow checks,
    ''' CByte(256) and CByte(-1) each throw OverflowException.
    ''' </summary>
    Public systemTempType As Byte
    Public systemPressureType As Byte
    Public systemDistanceType As Byte

    ''' <summary>
    ''' Each of these Byte selectors and flags can hold any value from 0 to 255, because the
    ''' structure does not limit them to a smaller set.
    ''' </summary>
    Public loadType As Byte
    Public numberOfTachPulsesType As Byte
    Public tachDutyFlag As Byte
    Public numberOfCylindersType As Byte
    Public mapSensorType As Byte
    ''' <summary>
    ''' These bounds and cal values are Short, -32768 to 32767. CShort on a larger value throws
    ''' OverflowException.
    ''' </summary>
    Public mapSensorLowerBounds As Short
    Public mapSensorUpperBounds As Short
    Public mapSensorLowerCal As Short
    Public mapSensorUpperCal As Short
    Public mapSensorOutOfRangeValue As Short

    Public barometerType As Byte
    Public barometerChannel As Byte
    Public barometerLatch As Byte

    ''' <summary>
    ''' barometerRefToManifoldFlag is a full Byte rather than a Boolean, so values other than 0 and
    ''' 1 can be stored.
    ''' </summary>
    Public barometerRefToManifoldFlag As Byte

    ' barometer belleto sensor
    Public barometerLowerBounds As Short
    Public barometerUpperBounds As Short
    Public barometerUpperCal As Short
    Public barometerLowerCal As Short
    ''' <summary>
    ''' barometerLoadMax is a Short. A value such as 40000 fits the UShort barometerRpmMax below but
    ''' does not fit here.
    ''' </summary>
    Public barometerLoadMax As Short
    ''' <summary>
    ''' Unlike the Short fields around it, these two are UShort: 0 to 65535, never negative.
    ''' </summary>
    Public barometerRpmMax As UShort
    Public barometerDelayTime As UShort
    Public barometerSensorOutOfRangeValue As Short

    Public tpsSensorType As Byte
    Public tpsSensorLowerBounds As Short
    Public tpsSensorUpperBounds As Short
    ''' <summary>
    ''' The volt limits are unsigned, unlike the Short bounds above, and cannot hold negatives.
    ''' </summary>
    Public tpsSensorMaxVolts As UInt16
    Public tpsSensorMinVolts As UInt16
    Public tpsSensorOutOfRangeValue As Short


    ''' <summary>
    ''' The air and water temperature groups have the same fields, but air declares its type before
    ''' its channel and water declares its channel before its type.
    ''' </summary>
    Public airTempSensorType As Byte
    Public airTempSensorChannel As Byte
    Public airTempLowerBounds As Short
    Public airTempUpperBounds As Short
    Public airTempSensorOutOfRangeValue As Short
    ''' <summary>
    ''' The two analog cal values for each temperature sensor are Short, so either one can be
    ''' negative, down to -32768.
    ''' </summary>
    Public airTempAnalogCal1 As Short
    Public airTempAnalogCal2 As Short
    Public waterTempSensorChannel As Byte
    Public waterTempSensorType As Byte
    Public waterTempLowerBounds As Short
    Public waterTempUpperBounds As Short
    Public waterTempSensorOutOfRangeValue As Short
    Public waterTempAnalogCal1 As Short
    Public waterTempAnalogCal2 As Short


    ''' <summary>
    ''' Every trigger and sync setting here is a Byte, so syncTooth cannot hold a tooth number above
    ''' 255.
    ''' </summary>
    Public missingToothSensitivityType As Byte
    Public triggerFilterType As Byte
    Public triggerWheelType As Byte
    Public triggerSensorType As Byte
    Public triggerPolarityType As Byte
    Public triggerPeakType As Byte

    Public syncPulsesType As Byte
    Public syncSensorType As Byte
    Public syncTooth As Byte
    Public syncPolarityType As Byte
    Public syncPeakType As Byte

    Public injectionType As Byte
    Public openTimeRangeType As Byte 
    Public ignitionType As Byte
    Public smartCoilEnable As Byte 

    ''' <summary>
    ''' triggerReferenceAngle is signed, so an angle such as -10 fits. The time and current fields
    ''' after it are UInt16 and cannot hold negatives.
    ''' </summary>
    Public triggerReferenceAngle As Short 
    Public minOpenTime As UInt16
    Public peakCurrent As UInt16
    Public holdCurrent As UInt16
    Public peakAndHoldEnable As Byte
    Public fuelPumpPrimeTime As UInt16

    ''' <summary>
    ''' peakAndHoldAdaptiveEnable is a single Byte, while the delay, duty and flyback settings that
    ''' follow are arrays.
    ''' </summary>
    Public peakAndHoldAdaptiveEnable As Byte
    ''' <summary>
    ''' Three parallel arrays with no enforced equal length. Code that indexes them together must
    ''' size all three.
    ''' </summary>
    Public peakAndHoldDelay() As UInt16
    Public peakAndHoldDuty() As UInt16
    Public peakAndHoldFlyback() As UInt16

    Public stagedEnable As Byte
    ''' <summary>
    ''' stagedLoadIndex and stagedRpmIndex are Byte values from 0 to 255. No field here checks them
    ''' against the length of any array.
    ''' </summary>
    Public stagedLoadIndex As Byte
    Public stagedRpmIndex As Byte

    Public everyOtherRevOpenTimeEnable As Byte
    Public everOtherRevOpenTime As UInt16

    ''' <summary>
    ''' An array declared with empty parentheses stays Nothing until it is ReDimmed or assigned, and
    ''' reading its Length before then throws NullReferenceException. ReDim chargeTimeArray(9) gives
    ''' 10 elements, indexed 0 to 9, because VB upper bounds are inclusive.
    ''' </summary>
    Public chargeTimeArray() As UInt16
    Public fuelAngle As Short
    ''' <summary>
    ''' fuelAngleArray is Short, so it can hold negative angles. The charge time arrays around it
    ''' are UInt16 and cannot.
    ''' </summary>
    Public fuelAngleArray() As Short
    ''' <summary>
    ''' The rpm and volt axes are separate one-dimensional arrays. ReDim chargeTimeValueArray(7, 9)
    ''' gives 8 by 10 cells whatever lengths the axes have.
    ''' </summary>
    Public chargeTimeRpmArray() As UInt16
    Public chargeTimeVoltArray() As UInt16
    ''' <summary>
    ''' Cells here are Bytes, 0 to 255, while the axis arrays beside them are UInt16.
    ''' </summary>
    Public chargeTimeValueArray(,) As Byte


    ''' <summary>
    ''' The rev limit Type and Deadband fields are UInt16, unlike the Byte selectors elsewhere, and
    ''' each rpm limit can reach 65535.
    ''' </summary>
    Public primaryRevLimitRpm As UInt16
    Public primaryRevLimitType As UInt16
    Public primaryRevLimitDeadband As UInt16

    Public secondaryRevLimitRpm As UInt16
    Public secondaryRevLimitType As UInt16
    Public secondaryRevLimitDeadband As UInt16

    Public boostRevLimitMap As UInt16
    Public boostRevLimitType As UInt16
    Public boostRevLimitDeadband As UInt16

    ' fuel compensations
    Public fuelEnable As Byte   ' belleto only
    ''' <summary>
    ''' Each compensation enable is a whole Byte, not a Boolean, so nothing here forces it to 0 or
    ''' 1.
    ''' </summary>
    Public fuelCompAirEnable As Byte
    Public fuelCompWaterEnable As Byte
    Public fuelCompBatteryEnable As Byte    'belleto only
    Public fuelCompStartingEnable As Byte
    Public fuelCompAccelEnable As Byte
    Public fuelCompDecelEnable As Byte  'belleto only
    Public fuelCompBaroEnable As Byte
    Public fuelCompMapEnable As Byte

    ' ignition compensations
    Public ignitionEnable As Byte   ' belleto only
    ''' <summary>
    ''' The ignition list has no battery or decel enable, unlike the fuel list above.
    ''' </summary>
    Public ignitionCompAirEnable As Byte
    Public ignitionCompWaterEnable As Byte
    Public ignitionCompStartingEnable As Byte
    Public ignitionCompBaroEnable As Byte
    Public ignitionCompMapEnable As Byte

    ' baro compensation
    Public baroFuelCompArray() As UInt16
    ''' <summary>
    ''' Each points count is its own Byte, at most 255, and is not tied to its array's length. A
    ''' loop from 0 to points minus 1 over a shorter array throws IndexOutOfRangeException.
    ''' </summary>
    Public baroFuelCompPoints As Byte

    ''' <summary>
    ''' baroIgnCompArray is Short and can hold negative entries, unlike the UInt16
    ''' baroFuelCompArray.
    ''' </summary>
    Public baroIgnCompArray() As Short
    Public baroIgnCompPoints As Byte

    ' map compensation
    Public mapCompIgnitionArray() As Short
    ''' <summary>
    ''' All three map compensation arrays share the one count mapCompPoints, so each of them needs
    ''' at least that many elements for a loop bounded by it.
    ''' </summary>
    Public mapCompMapArray() As Short
    Public mapCompFuelArray() As Short
    Public mapCompPoints As Byte

    ' battery voltage compensation 
    Public batteryFuelCompArray() As UInt16
    Public batteryFuelCompPoints As Byte

    ' starting
    Public startingFuelRpm As UInt16 ' belleto only
    Public startingFuelPrimingType As Byte
    Public startingFuelTempType As Byte
    Public startingFuelTempArray() As Short
    ''' <summary>
    ''' Two-dimensional, unlike the other starting arrays. ReDim Preserve can grow only its last
    ''' dimension.
    ''' </summary>
    Public startingFuelBeforeArray(,) As Short
    ''' <summary>
    ''' The after, delay and decay arrays are Short, while the time and priming pulse arrays are
    ''' UInt16. Only the Short arrays can hold negatives.
    ''' </summary>
    Public startingFuelAfterArray() As Short
    Public startingFuelDelayArray() As Short
    Public startingFuelDecayArray() As Short
    Public startingFuelTimeArray() As UInt16
    Public startingFuelPrimingPulseArray() As UInt16

    Public startingIgnitionFireOnToothEdgeFlag As Byte
    Public startingIgnitionAngle As Short 
    Public startingIgnitionRpm As UInt16 
    Public startingIgnitionCycles As UInt16 

    ' decel comp
    Public decelFuelCompRpm As UInt16
    ''' <summary>
    ''' These decel thresholds are UInt16, so CUShort(-1) throws before a negative value can be
    ''' stored.
    ''' </summary>
    Public decelFuelCompMinTpsPercent As UInt16
    Public decelFuelCompRpmDelta As UInt16

    ' cylinder compensation
    Public cylinderCompFuelEnable As Byte
    Public cylinderCompFuelType As Byte
    Public cylinderCompIgnitionEnable As Byte
    Public cylinderCompIgnitionType As Byte
    Public cylinderCompIgnitionInputArray() As Short
    ''' <summary>
    ''' The value tables are rectangular and sized apart from their input arrays.
    ''' </summary>
    Public cylinderCompIgnitionValueArray(,) As Short
    ''' <summary>
    ''' ReDim cylinderCompFuelValueArray(5, 7) gives 6 by 8 cells, while cylinderCompFuelInputArray
    ''' may have any length.
    ''' </summary>
    Public cylinderCompFuelInputArray() As Short
    Public cylinderCompFuelValueArray(,) As Short

    ' digital and analog io
    Public digitalOutputTestLightFlag() As Byte
    Public digitalOutputType() As Byte
    Public digitalOutputValues() As Short
    Public digitalInputType() As Byte
    ''' <summary>
    ''' digitalInputDirection is one Byte shared by all inputs, unlike the per-input arrays around
    ''' it.
    ''' </summary>
    Public digitalInputDirection As Byte
    Public digitalInputFixedAdvance() As Short

    ''' <summary>
    ''' The comp and cut groups each pair scalar Byte enable, filter and invert fields with a
    ''' per-input array. Only digitalInputIgnCut is Byte; the two comp arrays are Short.
    ''' </summary>
    Public digitalInputFuelCompEnable As Byte  
    Public digitalInputFuelComp() As Short
    Public digitalInputFuelCompFilter As Byte 
    Public digitalInputFuelCompInvertFlag As Byte 

    Public digitalInputIgnCompEnable As Byte 
    Public digitalInputIgnComp() As Short
    Public digitalInputIgnCompFilter As Byte
    Public digitalInputIgnCompInvertFlag As Byte

    Public digitalInputIgnCutEnable As Byte
    Public digitalInputIgnCut() As Byte
    Public digitalInputIgnCutFilter As Byte 
    Public digitalInputIgnCutInvertFlag As Byte 

    Public extraArray() As Byte
    Public dataAcqSaveList() As Byte

    ''' <summary>
    ''' UInt16 counters stop at 65535, and Byte counters at 255. Overflow checks throw rather than
    ''' wrap.
    ''' </summary>
    Public stuckInjectorCounter As UInt16
    Public allReadyOnInjectorCounter As UInt16
    ''' <summary>
    ''' Each Byte counter array is paired with a UInt16 Total array of the same prefix. They are
    ''' separate arrays, so nothing keeps their lengths equal.
    ''' </summary>
    Public injectorOverCurrentCounter() As Byte
    Public injectorOverCurrentCounterTotal() As UInt16

    Public stuckCoilCounter As UInt16
    Public allReadyOnCoilCounter As UInt16
    Public coilOverCurrentCounter() As Byte
    Public coilOverCurrentCounterTotal() As UInt16

    Public digitalOutputOverCurrentCounter() As Byte
    Public digitalOutputOverCurrentCounterTotal() As UInt16

    Public coilInjectorClippedCounter() As Byte
    Public coilInjectorClippedCounterTotal() As UInt16

    Public sensorOutOfRangeCounters() As Byte
    Public sensorOutOfRangeCountersTotal() As UInt16

    ''' <summary>
    ''' powerOnCounter is one UInt16, while runningCounter is an array of Bytes.
    ''' </summary>
    Public powerOnCounter As UInt16
    Public runningCounter() As Byte

    'IAC settings belleto only
    Public iacEnable As Byte
    ''' <summary>
    ''' The IAC gains, deadband, rpm limits and positions are signed Short, so a gain of -5 fits.
    ''' The type, control time and rate selectors are Byte.
    ''' </summary>
    Public iacPolarity As Byte
    Public iacType As Byte
    Public iacGainP As Short
    Public iacGainI As Short
    Public iacGainD As Short
    Public iacRpmDeadBand As Short
    Public iacMaxRpm As Short
    Public iacMaxLoad As Short
    Public iacRpmStart As Short
    Public iacMinPosition As Short
    Public iacMaxPosition As Short
    Public iacControlTime As Byte
    Public iacStepRateType As Byte
    Public iacPowerLevelType As Byte
    Public iacRpmFilterType As Byte
    Public iacLoadType As Byte
    Public iacRangeExtender As Byte
    Public iacTempType As Byte
    ''' <summary>
    ''' The Short axes are sized apart from the park table: ReDim iacParkArray(4, 5) gives 5 by 6
    ''' cells whatever the axis lengths are.
    ''' </summary>
    Public iacLoadArray() As Short
    Public iacTempArray() As Short

    ''' <summary>
    ''' Park positions are Bytes, 0 to 255, while the load and temperature axes are Short.
    ''' </summary>
    Public iacParkArray(,) As Byte
    Public iacTargetRpmArray() As Short
    ''' <summary>
    ''' The start, min, max and target position arrays are Byte, 0 to 255, while the scalar
    ''' iacMinPosition and iacMaxPosition are Short.
    ''' </summary>
    Public iacStartPositionArray() As Byte
    Public iacMinPositionArray() As Byte
    Public iacMaxPositionArray() As Byte
    Public iacTargetPositionArray() As Byte
    Public iacIgnCompArray() As Short
    Public iacIgnTargetErrorArray() As Short
    Public iacFuelCompArray() As Short
    Public iacFuelPositionArray() As Short
    Public iacRpmBump() As Short
    Public iacIgnCompEnable As Byte
    Public iacFuelCompEnable As Byte
    Public iacFuelCompRangeEnable As Byte
    Public iacTpsPercent As Short
    ''' <summary>
    ''' The start time and the five update rates are UInt16 and cannot be negative, unlike
    ''' iacTpsPercent and iacDesiredPositionManual.
    ''' </summary>
    Public iacStartTime As UInt16
    Public iacUpdateRate As UInt16
    Public iacUpdateRateIncrease As UInt16
    Public iacUpdateRateDecrease As UInt16
    Public iacUpdateRatePark As UInt16
    Public iacUpdateRateStart As UInt16
    Public iacDesiredPositionManual As Short
    Public iacMode As Byte
    Public iacTestMode As Byte
    Public iacDisableChannel As Byte
    Public iacDisableCondition As Byte
    Public iacDisableValue As Short
    Public iacFiveWireUserOtherPortsFlag As Byte

    ''' <summary>
    ''' The adaptive temperatures and position are Short, and its two times are UInt16.
    ''' </summary>
    Public iacAdaptiveEnable As Byte
    Public iacAdaptiveLockout As Byte
    Public iacAdaptiveMinTemp As Short
    Public iacAdaptiveMaxTemp As Short
    Public iacAdaptivePosition As Short
    Public iacAdaptiveTime As UInt16
    Public iacAdaptiveMaxTime As UInt16

    ''' <summary>
    ''' iacBumpPosition is a Byte, unlike the Short desired positions below it. The bump duration is
    ''' UInt16 and iacBumpPercentFuel is Short.
    ''' </summary>
    Public iacBumpEnable As Byte
    Public iacBumpInputChannel As Byte
    Public iacBumpInputInvertFlag As Byte
    Public iacBumpOutputInvertFlag As Byte
    Public iacBumpOutputChannel As Byte
    Public iacBumpOutputOnWithInputFlag As Byte
    Public iacBumpOutputDuration As UInt16
    Public iacBumpPercentFuel As Short
    Public iacBumpPosition As Byte


    Public iacDesiredPositionStart As Short
    Public iacDesiredPositionPark As Short
    Public iacDesiredPositionMin As Short
    Public iacDesiredPositionMax As Short

    ''' <summary>
    ''' The idle rpm fields are Short, so an rpm above 32767 does not fit.
    ''' </summary>
    Public iacIdleRpm0 As Short
    Public iacIdleRpm1 As Short

    'launch control belleto only
    Public lcEnable As Byte
    ''' <summary>
    ''' Launch control arm and start each have a Byte channel, a Byte invert flag and a Short value.
    ''' </summary>
    Public lcType As Byte
    Public lcArmChannel As Byte
    Public lcArmInvertFlag As Byte
    Public lcArmValue As Short
    Public lcStartChannel As Byte
    Public lcStartInvertFlag As Byte
    Public lcStartValue As Short
    Public lcRevLimitRpmDeadBand As Short
    ''' <summary>
    ''' lcRevLimitRpmArray, lcTimeArray and lcIgnitionCompArray are sized independently.
    ''' </summary>
    Public lcRevLimitRpmArray() As Short
    Public lcTimeArray() As Short
    Public lcIgnitionCompArray() As Short

    'anti lag belleto only
    Public alEnable As Byte
    Public alType As Byte 
    Public alArmChannel As Byte
    Public alArmInvertFlag As Byte
    Public alArmValue As Short
    Public alStartChannel As Byte
    Public alStartInvertFlag As Byte
    Public alStartValue As Short
    Public alRevLimitRpmDeadBand As Short
    ''' <summary>
    ''' alRevLimitRpm is Short, so 40000 rpm, which the UInt16 primaryRevLimitRpm can hold, does not
    ''' fit here.
    ''' </summary>
    Public alRevLimitRpm As Short
    Public alTempLimit As Short
    Public alTempType As Byte
    Public alFuelCompArray() As Short
    Public alIgnitionCompArray() As Short
    Public alLoadArray() As Short

    ' Speed limit belleto only
    Public slEnable As Byte
    ''' <summary>
    ''' slPulses, slDistance, both deadbands and slMaxSpeed are UInt16. The ignition angle, cut step
    ''' and feed forward are Short and may be negative.
    ''' </summary>
    Public slType As Byte
    Public slArmChannel As Byte
    Public slArmInvertFlag As Byte
    Public slChannel As Byte
    Public slPulses As UInt16
    Public slDistance As UInt16
    Public slFilterType As Byte 
    Public slDeadBand As UInt16
    Public slPercentCutDeadBand As UInt16
    Public slMaxSpeed As UInt16
    Public slIgnitionAngleFlag As Byte
    Public slIgnitionAngle As Short  
    Public slIgnitionCutPercentStep As Short  
    Public slIgnitionCutFeedForward As Short  
   
    ' added items
    Public modelSpecificSetup As Byte
    Public lambdaDisplayType As Byte

    ''' <summary>
    ''' UInt16 fields, 0 to 65535.
    ''' </summary>
    Public lambdaPrimaryStochRatio As UInt16
    Public lambdaSecondaryStochRatio As UInt16

    ''' <summary>
    ''' The lambda load and rpm limits are Short, so lambdaMaxRpm can be at most 32767.
    ''' </summary>
    Public lambdaMinLoad As Short
    Public lambdaMaxLoad As Short
    Public lambdaMinRpm As Short
    Public lambdaMaxRpm As Short

    ' lambda sensor
    Public lambdaSensorType As Byte 
    Public lambdaEnable As Byte
    ''' <summary>
    ''' lambdaTransport is one Short, while lambdaTransportValue and lambdaTransportLoad are arrays
    ''' whose lengths are not linked.
    ''' </summary>
    Public lambdaTransport As Short
    Public lambdaTransportValue() As Short
    Public lambdaTransportLoad() As Short
    Public lambdaResponse As UInt16

    ''' <summary>
    ''' Both lambda sensor groups have Short bounds and three UInt16 calibration fields. Only sensor
    ''' 2 has an injector mapping field.
    ''' </summary>
    Public lambda1LowerBounds As Short
    Public lambda1UpperBounds As Short
    Public lambda1SensorChannel As Byte
    Public lambda1Cal_0V As UInt16
    Public lambda1Cal_5V As UInt16
    Public lambda1Cal_1_Lambda_Volt As UInt16
    Public lambda1SensorOutOfRangeValue As Short

    Public lambda2LowerBounds As Short
    Public lambda2UpperBounds As Short
    Public lambda2SensorChannel As Byte
    Public lambda2Cal_0V As UInt16
    Public lambda2Cal_5V As UInt16
    Public lambda2Cal_1_Lambda_Volt As UInt16
    Public lambda2InjectorMapping As Byte
    Public lambda2SensorOutOfRangeValue As Short

    ''' <summary>
    ''' lambdaMaxStfEvents is UInt16, the limits, steps and deadbands are Short, and lambdaStfGain
    ''' is a Byte from 0 to 255.
    ''' </summary>
    Public lambdaMaxStfEvents As UInt16
    Public lambdaMaxStf As Short
    Public lambdaMaxLtf As Short
    Public lambdaLtfStep As Short
    Public lambdaStfStep As Short
    Public lambdaDeadband As Short

    Public lambdaMaxPosTpsRate As Short
    Public lambdaMaxNegTpsRate As Short 
    Public lambdaEnableDelayTime As UInt16

    Public lambdaTempSensorType As Byte
    Public lambdaMinTemp As Short
    Public lambdaMinLtfTemp As Short
    Public lambdaStartupDelay As UInt16
    Public lambdaStfDeadband As Short
    Public lambdaStfGain As Byte

    ' flood detect and clear
    Public floodClearEnable As Byte

    ' data acq
    Public dataAcqStartValue As Short
    ''' <summary>
    ''' dataAcqStartValue is Short, but the channel, and/or, condition, count and greater/less
    ''' fields are Bytes, so dataAcqUpdateCountMax stops at 255.
    ''' </summary>
    Public dataAcqStartChannel As Byte
    Public dataAcqStartAndOr As Byte
    Public dataAcqStartCondition As Byte
    Public dataAcqUpdateCountMax As Byte
    Public dataAcqStartGreaterLess As Byte 

    ''' <summary>
    ''' Each of these filter types is one scalar Byte per sensor, unlike analogChannelFilter and
    ''' frequencyChannelFilter, which are per-channel arrays.
    ''' </summary>
    Public airTempFilterType As Byte
    Public waterTempFilterType As Byte
    Public mapFilterType As Byte
    Public tpsFilterType As Byte
    Public baroFilterType As Byte
    Public lambda1FilterType As Byte
    Public lambda2FilterType As Byte

    ''' <summary>
    ''' ReDim on these arrays creates the structures, but each element's nameArray stays Nothing
    ''' until assigned.
    ''' </summary>
    Public digitalInputName() As analogNameType
    Public digitalOutputName() As analogNameType 

    ''' <summary>
    ''' The analog channel arrays line up by index but are sized independently, so channel i needs
    ''' element i in every one of them.
    ''' </summary>
    Public analogChannelFilter() As Byte
    Public analogChannelName() As analogNameType
    Public analogChannelCalVoltage1() As Short
    Public analogChannelCalVoltage2() As Short
    Public analogChannelCalValue1() As Short
    Public analogChannelCalValue2() As Short
    Public analogChannelCalRange() As Byte
    ''' <summary>
    ''' Each analogCalType element's calArray is Nothing until set, even after this array is sized.
    ''' </summary>
    Public analogChannelScale() As analogCalType
    Public analogChannelOffset() As analogCalType


    Public frequencyChannelFilter() As Byte
    ''' <summary>
    ''' frequencyChannelEnable is one Byte for all frequency channels, while their filter, name and
    ''' scale are per-channel arrays.
    ''' </summary>
    Public frequencyChannelEnable As Byte
    Public frequencyChannelName() As analogNameType
    Public frequencyChannelScale() As analogCalType

    ' basic mode
    Public basicModeEnable As Byte
    ''' <summary>
    ''' basicModeRevLimitBump is a Byte, the fuel and ignition arrays are Short, and
    ''' basicModePassword is a Byte array that stays Nothing until sized.
    ''' </summary>
    Public basicModeRevLimitBump As Byte
    Public basicModeFuelArray() As Short
    Public basicModeIgnitionArray() As Short
    Public basicModeIdleRpmAdder As Short
    Public basicModePassword() As Byte

    ' Fast interrupt
    Public fastInterruptType As Byte 
    Public fastInterruptDelayTimeIndex As Byte
    Public fastInterruptCutTimeIndex As Byte

    ''' <summary>
    ''' ReDim user(3) gives four elements, each starting at its type's default value.
    ''' </summary>
    Public user() As userType

    ' pwm
    Public pwm() As pwmType
    ''' <summary>
    ''' pwm and hbridge are separate arrays with no length link. The two frequency index fields are
    ''' scalar Bytes.
    ''' </summary>
    Public hbridge() As hbridgeType
    Public pwmFrequencyIndexA As Byte
    Public pwmFrequencyIndexB As Byte

    ' Engine config
    Public engineType As Byte
    Public modelConfig As Byte

    ' comp tables
    Public comp() As compType
    ''' <summary>
    ''' comp and pComp are sized independently of each other.
    ''' </summary>
    Public pComp() As p_compType

    ''' <summary>
    ''' UIextraS holds 0 to 65535 and SIextraS holds -32768 to 32767.
    ''' </summary>
    Public UIextraS() As UInt16
    Public SIextraS() As Int16  

    ' user temp sensors
    Public userTempEnable As Byte
    Public user1TempSensorType As Byte
    Public user2TempSensorType As Byte
    ''' <summary>
    ''' Rectangular UInt16 table. Resizing its first dimension needs a new array.
    ''' </summary>
    Public tempSensorResistance(,) As UInt16

    ' analog cuts
    Public analogCutType() As Byte
    ''' <summary>
    ''' analogCutType and analogCutChannel are one-dimensional, while ReDim analogCutPoints(3, 7)
    ''' gives 4 by 8 entries.
    ''' </summary>
    Public analogCutChannel() As Byte
    Public analogCutPoints(,) As Short

    ' traction control
    Public tcType As Byte
    Public tcEnable As Byte
    Public tcArmChannel As Byte
    Public tcArmInvertFlag As Byte
    Public tcArmValue As Short
    Public tcChannel() As Byte
    Public tcPulses() As Byte
    Public tcDistance() As UInt16
    Public tcAverageFactor() As Byte
    Public tcDesiredValue As Short
    Public tcMaxIgnitionReduction As Short
    Public tcMaxIgnitionCutPercent As Short
    Public tcGainP As Short
    Public tcGainI As Short
    Public tcCutGainP As Short
    Public tcCutGainI As Short
    Public tcMinTps As Short
    Public tcMinNonDrivenSpeed As UInt16
    ''' <summary>
    ''' tcDesiredArray has no parentheses, so it holds one tcType value, not an array. The channel,
    ''' pulses, distance, average and filter fields of the group are arrays.
    ''' </summary>
    Public tcDesiredArray As tcType
    Public tcFilterType() As Byte

    ' ignition angle settings
    Public ignitionAngleMax As Short 
    Public ignitionAngleMin As Short 

    ' reference frame
    Public cylinderTooth() As Byte
    ''' <summary>
    ''' cylinderOffsetAngle is a Byte array, so an offset cannot be negative or above 255, unlike
    ''' the Short triggerReferenceAngle.
    ''' </summary>
    Public cylinderOffsetAngle() As Byte
    Public cylinderOrder() As Byte
    ''' <summary>
    ''' Declared As Object: member access is late-bound under Option Strict Off and rejected by the
    ''' compiler under Option Strict On. Value types stored here are boxed.
    ''' </summary>
    Public referenceFrame As Object


    ' info lights
    Public infoLightEnable1 As Byte
    Public infoLightEnable2 As Byte 

    ' DSM data expander info
    Public dataExpanderMode As Byte

    ' electronic throttle control options belleto only
    Public etcEnable() As Byte
    ''' <summary>
    ''' Every etc field except etcMode is an array. The type and filter arrays are Byte, and the
    ''' percent, range, setpoint, voltage and gain arrays are Short.
    ''' </summary>
    Public etcTpsType() As Byte
    Public etcTps0Percent() As Short
    Public etcTps100Percent() As Short
    Public etcTpsLowRange() As Short
    Public etcTpsHighRange() As Short
    Public etcTpsFilterType() As Byte
    Public etcPpsType() As Byte
    Public etcPps0Percent() As Short
    Public etcPps100Percent() As Short
    Public etcPpsLowRange() As Short
    Public etcPpsHighRange() As Short
    Public etcPpsFilterType() As Byte
    Public etcPpsSetpointArray() As Short
    Public etcTpsPrimarySetpointArray() As Short
    Public etcTpsSecondarySetpointArray() As Short
    Public etcMode As Byte
    Public etcOpenLoopVoltage() As Short
    Public etcGainP() As Short
    Public etcGainI() As Short

    ''' <summary>
    ''' vvcLoadType is a Byte, the two axes are Short arrays, and vvcStruct is a separate vvcType
    ''' array.
    ''' </summary>
    Public vvcLoadType As Byte
    Public vvcLoadArray() As Short
    Public vvcRpmArray() As Short
    Public vvcStruct() As vvcType

    ' accel enrich 
    Public accelBaseArray() As Short
    Public accelRateArray() As Short
    Public decelBaseArray() As Short
    Public decelRateArray() As Short
    Public accelTimeArray() As Short
    Public decelTimeArray() As Short
    Public accelTimeRpmArray() As Short
    Public accelLoadCompArray() As Short
    Public decelLoadCompArray() As Short
    Public accelLoadArray() As Short
    Public accelTempCompArray() As Short
    Public decelTempCompArray() As Short
    Public accelTempArray() As Short
    Public accelRpmCompArray() As Short
    Public decelRpmCompArray() As Short
    Public accelRpmArray() As Short
    ''' <summary>
    ''' accelDecelTimePercent is a Byte, so it can hold at most 255. The accel and decel arrays
    ''' above are all Short and sized independently.
    ''' </summary>
    Public accelType As Byte 
    Public accelFilterType As Byte 
    Public accelDecelTimePercent As Byte  
    Public accelTempType As Byte 
    Public accelMinLoad As Short
    Public decelMinRpm As Short

    ' gm family II information
    Public canBusRate As Byte
    ''' <summary>
    ''' canBusRate and canBusType are scalar Bytes, while canBusChannelList and canBusChannelMapping
    ''' are Byte arrays.
    ''' </summary>
    Public canBusChannelList() As Byte
    Public canBusType As Byte
    Public canBusChannelMapping() As Byte

    ' maf sensor
    Public mafLowerBounds As UInt16
    ''' <summary>
    ''' The MAF bounds are UInt16, unlike the Short bounds of the other sensors, so a bound of -1
    ''' cannot be stored. Its out-of-range value is still Short.
    ''' </summary>
    Public mafUpperBounds As UInt16
    Public mafSensorChannel As Byte
    Public mafSensorType As Byte
    Public mafFilterType As Byte 
    ''' <summary>
    ''' Parallel voltage and grams-per-second arrays; their lengths are not tied together here.
    ''' </summary>
    Public mafSensorVoltageCal() As Short
    Public mafSensorGramsPerSecCal() As Short
    Public mafSensorOutOfRangeValue As Short


    ' advanced features
    Public uavEnable As Byte
    ''' <summary>
    ''' uavFuelFlowRate and uavFuelCorrectionMaxFactor are UInt16. The flag, reset port and four
    ''' temperature channels are Bytes.
    ''' </summary>
    Public uavFuelFlowRate As UInt16
    Public uavFuelPressureRefFlag As Byte
    Public uavFuelResetPort As Byte 
    Public uavFuelCorrectionMaxFactor As UInt16
    Public uavExhaustTemp1Channel As Byte
    Public uavExhaustTemp2Channel As Byte
    Public uavCylinderTemp1Channel As Byte
    Public uavCylinderTemp2Channel As Byte

    ' pulse2sync
    Public pulse2syncChannel As Byte
    ''' <summary>
    ''' The delta, percent and rpm fields are UInt16, so none of them can be negative.
    ''' </summary>
    Public pulse2SyncDelta As UInt16
    Public pulse2SyncPercent As UInt16
    Public pulse2SyncRpm As UInt16
    Public pulse2SyncMinFlag As Byte

    Public run2SyncEnable As Byte
    Public random2SyncEnable As Byte

    ' oil injection
    Public oilInjectionEnable As Byte
    ''' <summary>
    ''' oilInjectionPulseWidth is one Short. The rpm and pulse arrays are sized independently.
    ''' </summary>
    Public oilInjectionChannel As Byte
    Public oilInjectionPulseWidth As Short
    Public oilInjectionRpmArray() As Short
    Public oilInjectionPulseArray() As Short

    ' speedo
    Public speedoEnable As Byte
    ''' <summary>
    ''' The speedo pulse and distance fields are UInt16, so a count above 65535 pulses per mile does
    ''' not fit.
    ''' </summary>
    Public speedoOutputChannel As Byte
    Public speedoInputChannel As Byte
    Public speedoFilterType As Byte
    Public speedoPulsesPerMile As UInt16
    Public speedoPulsesPerRev As UInt16
    Public speedoDistancePerRev As UInt16

End Structure
