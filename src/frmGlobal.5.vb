' Checks the loaded engine settings in the shared engineData record and repairs any field outside
' its allowed range, then prepares default MAP compensation tables and converts signed 16-bit
' values into bytes. CheckForBadData tests each selector against the bounds of the lookup array
' that lists its choices, or against a fixed limit, and resets a bad value to a default, usually
' 0. It records one line per repair. Only when at least one repair was made does it show the list
' and push the corrected data to the ECU through frmMain.SendDataToECU(0). Load and RPM labels are
' rebuilt at the end in every case. The byte helpers shift a negative Short by TPS_CAL_BIT before
' splitting it.
Imports System
Imports Microsoft.VisualBasic
Imports System.Math
Imports System.Runtime.InteropServices


Partial Module frmGlobal

    'clean up data that may be out of range
    Public Sub CheckForBadData()
        ' Collects one line per repaired field; it stays empty when nothing needed fixing, and
        ' that empty value is what later skips the dialog and the resend to the ECU.
        Dim message As String = ""
        Dim i As Integer
        ' Each selector is an index into the array that lists its choices, so a valid value lies
        ' within LBound..UBound inclusive; for example, a value of 7 against bounds 0..5 is reset
        ' to 0 and reported.
        If engineData.triggerWheelType > UBound(triggerWheelTypeArray) Or engineData.triggerWheelType < LBound(triggerWheelTypeArray) Then
            engineData.triggerWheelType = 0
            message = message + "Trigger Wheel" & vbCrLf
        End If
        If engineData.triggerSensorType > UBound(triggerSensorTypeArray) Or engineData.triggerSensorType < LBound(triggerSensorTypeArray) Then
            engineData.triggerSensorType = 0
            message = message + "Trigger Sensor" & vbCrLf
        End If
        ' This test only checks the upper bound, so a value below LBound of the array is left
        ' unchanged.
        If engineData.triggerFilterType > UBound(triggerFilterTypeArray) Then
            engineData.triggerFilterType = 0
            message = message + "Trigger Filter Type" & vbCrLf
        End If
        If engineData.syncSensorType > UBound(syncSensorTypeArray) Or engineData.syncSensorType < LBound(syncSensorTypeArray) Then
            engineData.syncSensorType = 0
            message = message + "Sync Sensor" & vbCrLf
        End If
        If engineData.syncPulsesType > UBound(syncPulsesArray) Or engineData.syncPulsesType < LBound(syncPulsesArray) Then
            engineData.syncPulsesType = 0
            message = message + "Sync Pulses" & vbCrLf
        End If
        If engineData.systemPressureType > UBound(systemPressureTypeArray) Or engineData.systemPressureType < LBound(systemPressureTypeArray) Then
            engineData.systemPressureType = 0
            message = message + "Pressure Units" & vbCrLf
        End If
        If engineData.injectionType > UBound(injectionTypeArray) Or engineData.injectionType < LBound(injectionTypeArray) Then
            engineData.injectionType = 0
            message = message + "Injection Type" & vbCrLf
        End If
        If engineData.ignitionType > UBound(ignitionTypeArray) Or engineData.ignitionType < LBound(ignitionTypeArray) Then
            engineData.ignitionType = 0
            message = message + "Ignition Type" & vbCrLf
        End If
        If engineData.tpsSensorType > UBound(tpsSensorArray) Or engineData.tpsSensorType < LBound(tpsSensorArray) Then
            engineData.tpsSensorType = 0
            message = message + "TPS Type" & vbCrLf
        End If
        If engineData.mapSensorType > UBound(mapSensorArray) Or engineData.mapSensorType < LBound(mapSensorArray) Then
            engineData.mapSensorType = 0
            message = message + "MAP Type" & vbCrLf
        End If
        ' The barometer type is checked against the MAP sensor list rather than a list of its own.
        If engineData.barometerType > UBound(mapSensorArray) Or engineData.barometerType < LBound(mapSensorArray) Then
            engineData.barometerType = 0
            message = message + "Barometer Type" & vbCrLf
        End If
        If engineData.barometerChannel > UBound(baroChannelArray) Or engineData.barometerChannel < LBound(baroChannelArray) Then
            engineData.barometerChannel = 0
            message = message + "Barometer Channel" & vbCrLf
        End If
        If engineData.airTempSensorType > UBound(tempSensorArray) Or engineData.airTempSensorType < LBound(tempSensorArray) Then
            engineData.airTempSensorType = 0
            message = message + "Air Temp Type" & vbCrLf
        End If
        If engineData.waterTempSensorType > UBound(tempSensorArray) Or engineData.waterTempSensorType < LBound(tempSensorArray) Then
            engineData.waterTempSensorType = 0
            message = message + "Coolant Temp Type" & vbCrLf
        End If
        If engineData.openTimeRangeType > UBound(openTimeRangeArray) Or engineData.openTimeRangeType < LBound(openTimeRangeArray) Then
            engineData.openTimeRangeType = 0
            message = message + "Open Time Range" & vbCrLf
        End If
        If engineData.numberOfCylindersType > UBound(numberOfCylindersArray) Or engineData.numberOfCylindersType < LBound(numberOfCylindersArray) Then
            engineData.numberOfCylindersType = 0
            message = message + "Number of Cylinders" & vbCrLf
        End If
        If engineData.numberOfTachPulsesType > UBound(numberOfTachPulsesArray) Or engineData.numberOfTachPulsesType < LBound(numberOfTachPulsesArray) Then
            engineData.numberOfTachPulsesType = 0
            message = message + "Number of Tach Pulses" & vbCrLf
        End If
        If engineData.loadType > UBound(loadControlArray) Or engineData.loadType < LBound(loadControlArray) Then
            engineData.loadType = 0
            message = message + "Load Control" & vbCrLf
        End If
        If engineData.systemTempType > UBound(systemTemperatureTypeArray) Or engineData.systemTempType < LBound(systemTemperatureTypeArray) Then
            engineData.systemTempType = 0
            message = message + "System Temperature Type" & vbCrLf
        End If
        If engineData.systemPressureType > UBound(systemPressureTypeArray) Or engineData.systemPressureType < LBound(systemPressureTypeArray) Then
            engineData.systemPressureType = 0
            message = message + "System Pressure Type" & vbCrLf
        End If
        If engineData.lambdaSensorType > UBound(lambdaSensorTypeArray) Or engineData.lambdaSensorType < LBound(lambdaSensorTypeArray) Then
            engineData.lambdaSensorType = 0
            message = message + "Lambda Sensor Type" & vbCrLf
        End If
        If engineData.lambda1SensorChannel > UBound(lambdaSensorChannelArray) Or engineData.lambda1SensorChannel < LBound(lambdaSensorChannelArray) Then
            engineData.lambda1SensorChannel = 0
            message = message + "Lambda #1 Sensor Channel" & vbCrLf
        End If
        If engineData.lambda2SensorChannel > UBound(lambdaSensorChannelArray) Or engineData.lambda2SensorChannel < LBound(lambdaSensorChannelArray) Then
            engineData.lambda2SensorChannel = 0
            message = message + "Lambda #2 Sensor Channel" & vbCrLf
        End If
        ' Only values above the list's upper bound but below 200 are reset; values of 200 and
        ' above are exempt and kept as they are. The message numbers each input from 1, so index 0
        ' is reported as "#1".
        For i = LBound(engineData.digitalInputType) To UBound(engineData.digitalInputType)
            If engineData.digitalInputType(i) > UBound(digitalInputTypeArray) And engineData.digitalInputType(i) < 200 Then
                engineData.digitalInputType(i) = 0
                message = message + "Digital Input #" & CStr(i + 1) & vbCrLf
            End If
        Next i
        For i = LBound(engineData.digitalOutputType) To UBound(engineData.digitalOutputType)
            If engineData.digitalOutputType(i) > UBound(digitalOutputTypeArray) And engineData.digitalOutputType(i) < 200 Then
                engineData.digitalOutputType(i) = 0
                message = message + "Digital Output #" & CStr(i + 1) & vbCrLf
            End If
        Next i
        If engineData.canBusRate > UBound(canBusRateArray) Then
            engineData.canBusRate = 0
            message = message + "Can Bus Rate" & vbCrLf
        End If
        ' These data acquisition settings are checked against fixed numeric ceilings rather than
        ' array bounds, and only on the upper side.
        If engineData.dataAcqUpdateCountMax > 6 Then
            engineData.dataAcqUpdateCountMax = 0
            message = message + "Data Acquisition Update Frequency" & vbCrLf
        End If
        If engineData.dataAcqStartChannel > 7 Then
            engineData.dataAcqStartChannel = 0
            message = message + "Data Acquisition Start Channel" & vbCrLf
        End If
        If engineData.dataAcqStartAndOr > 1 Then
            engineData.dataAcqStartAndOr = 0
            message = message + "Data Acquisition Start Logical" & vbCrLf
        End If
        If engineData.dataAcqStartCondition > UBound(dataAcqStartConditionArray) Then
            engineData.dataAcqStartCondition = 0
            message = message + "Data Acquisition Start Condition" & vbCrLf
        End If
        ' Angles are compared to a fixed ceiling of 6000; any larger value is zeroed.
        If engineData.triggerReferenceAngle > 6000 Then
            engineData.triggerReferenceAngle = 0
            message = message + "Trigger Reference Angle Overflow" & vbCrLf
        End If
        If engineData.fuelAngle > 6000 Then
            engineData.fuelAngle = 0
            message = message + "Fuel Angle Overflow" & vbCrLf
        End If
        ' Each compensation entry is checked separately, and every bad entry adds its own
        ' identical line, so the message can repeat this text.
        For i = LBound(engineData.baroIgnCompArray) To UBound(engineData.baroIgnCompArray)
            If engineData.baroIgnCompArray(i) > 6000 Then
                engineData.baroIgnCompArray(i) = 0
                message = message + "Ignition Comp Baro Overflow" & vbCrLf
            End If
        Next i
        If engineData.cylinderCompIgnitionType > 2 Then
            engineData.cylinderCompIgnitionType = 0
            message = message + " Ignition Cylinder Comp Type" & vbCrLf
        End If
        If engineData.startingIgnitionAngle > 6000 Then
            engineData.startingIgnitionAngle = 0
            message = message + "Ignition Starting Angle OverFlow" & vbCrLf
        End If
        ' Digital output values are limited by MAX_RPM, not by an array bound.
        For i = LBound(engineData.digitalOutputValues) To UBound(engineData.digitalOutputValues)
            If engineData.digitalOutputValues(i) > MAX_RPM Then
                engineData.digitalOutputValues(i) = 0
                message = message + "Digital Output Overflow" & vbCrLf
            End If
        Next
        ' The staged index may equal one past the last array index (UBound + 1) and still pass;
        ' only larger values are reset.
        If engineData.stagedLoadIndex > UBound(arrayData.loadArray) + 1 Then
            engineData.stagedLoadIndex = 0
            message = message + "Staged Load Index" & vbCrLf
        End If
        If engineData.stagedRpmIndex > UBound(arrayData.rpmArray) + 1 Then
            engineData.stagedRpmIndex = 0
            message = message + "Staged RPM Index" & vbCrLf
        End If
        If engineData.fastInterruptType > 2 Then
            engineData.fastInterruptType = 0
            message = message + "Shift Cut Type" & vbCrLf
        End If
        If engineData.fastInterruptCutTimeIndex > 15 Then
            engineData.fastInterruptCutTimeIndex = 0
            message = message + "Shift Cut Time" & vbCrLf
        End If
        If engineData.fastInterruptDelayTimeIndex > 16 Then
            engineData.fastInterruptDelayTimeIndex = 0
            message = message + "Shift Cut Delay" & vbCrLf
        End If
        If engineData.pwmFrequencyIndexA > Microsoft.VisualBasic.UBound(pwmFrequencyArray) Then
            engineData.pwmFrequencyIndexA = 0
            message = message + "PWM Frequency CH 1,2,5,6" & vbCrLf
        End If
        If engineData.pwmFrequencyIndexB > Microsoft.VisualBasic.UBound(pwmFrequencyArray) Then
            engineData.pwmFrequencyIndexB = 0
            message = message + "PWM Frequency CH 3,4,7,8" & vbCrLf
        End If
        If engineData.engineType > UBound(engineTypeArray) Then
            engineData.engineType = 0
            message = message + "Engine Type" & vbCrLf
        End If
        If engineData.modelConfig > UBound(modelConfigArray) Then
            engineData.modelConfig = 0
            message = message + "Model Config" & vbCrLf
        End If
        If engineData.tcType > UBound(tcTypeArray) Then
            engineData.tcType = 0
            message = message + "Traction Control Type" & vbCrLf
        End If
        If engineData.tcArmChannel > UBound(lcChannelArray) Then
            engineData.tcArmChannel = 0
            message = message + "Traction Control Arm Channel" & vbCrLf
        End If
        ' Traction control channels are validated against the frequency type list. The message
        ' uses a one-based channel number.
        For i = LBound(engineData.tcChannel) To UBound(engineData.tcChannel)
            If engineData.tcChannel(i) > UBound(tcFrequencyTypeArray) Then
                engineData.tcChannel(i) = 0
                message = message + "Traction Control Channel " & i + 1 & vbCrLf
            End If
        Next
        If engineData.tcDesiredArray.xType > UBound(tcDesiredTypeArray) Then
            engineData.tcDesiredArray.xType = 0
            message = message + "Traction Control xType" & vbCrLf
        End If
        If engineData.tcDesiredArray.yType > UBound(tcDesiredTypeArray) Then
            engineData.tcDesiredArray.yType = 0
            message = message + "Traction Control yType" & vbCrLf
        End If
        For i = LBound(engineData.analogChannelFilter) To UBound(engineData.analogChannelFilter)
            If engineData.analogChannelFilter(i) > UBound(filterTypeArray) Then
                engineData.analogChannelFilter(i) = 0
                message = message + "Analog Filter " & i + 1 & vbCrLf
            End If
        Next
        For i = LBound(engineData.frequencyChannelFilter) To UBound(engineData.frequencyChannelFilter)
            If engineData.frequencyChannelFilter(i) > UBound(filterTypeArray) Then
                engineData.frequencyChannelFilter(i) = 0
                message = message + "Frequency Filter " & i + 1 & vbCrLf
            End If
        Next
        If engineData.accelType > UBound(accelTypeArray) Then
            engineData.accelType = 0
            message = message + "Accel Type" & vbCrLf
        End If
        If engineData.accelTempType > UBound(accelTempTypeArray) Then
            engineData.accelTempType = 0
            message = message + "Accel Temp Type" & vbCrLf
        End If
        If engineData.accelFilterType > UBound(filterTypeArray) Then
            engineData.accelFilterType = 0
            message = message + "Accel Filter " & vbCrLf
        End If
        ' User inputs fall back to named defaults: USER_CHANNEL_NONE for the channel and
        ' USER_TYPE_MODIFY_FUEL for the type, rather than 0.
        For i = LBound(engineData.user) To UBound(engineData.user)
            If engineData.user(i).channel > UBound(userInputChannelArray) Then
                engineData.user(i).channel = USER_CHANNEL_NONE
                message = message + "User Input Channel " & i + 1 & vbCrLf
            End If
            If engineData.user(i).type > UBound(userInputTypeArray) Then
                engineData.user(i).type = USER_TYPE_MODIFY_FUEL
                message = message + "User Input Type " & i + 1 & vbCrLf
            End If
        Next
        If engineData.cylinderCompFuelType > UBound(cylinderCompFuelTypeArray) Then
            engineData.cylinderCompFuelType = CYLINDER_COMP_FUEL_TYPE_RPM
            message = message + "Cylinder Comp Fuel Type " & vbCrLf
        End If
        ' Equal limits leave no usable ignition range, so both limits are replaced with 100 and
        ' -20 degrees converted through AngleToEcuUnits.
        If engineData.ignitionAngleMax = engineData.ignitionAngleMin Then
            engineData.ignitionAngleMax = AngleToEcuUnits(100.0F)
            engineData.ignitionAngleMin = AngleToEcuUnits(-20.0F)
            ' A blank entry is still appended so that this repair makes the message non-empty,
            ' which triggers the dialog and the resend to the ECU.
            message = message + " " & vbCrLf
        End If
        If engineData.iacType > UBound(iacOutputTypeArray) Then
            engineData.iacType = IAC_TYPE_NOT_USED
            message = message + "IAC Type " & vbCrLf
        End If
        If engineData.iacRpmFilterType > UBound(filterTypeArray) Then
            engineData.iacRpmFilterType = 0
            message = message + "IAC Filter Type" & vbCrLf
        End If
        ' This runs after barometerType and barometerChannel have already been sanitized above.
        ' Compensation is disabled when either shows no barometer, and it is reported only if
        ' compensation was actually on.
        If engineData.barometerType = MAP_SENSOR_TYPE_NONE Or engineData.barometerChannel = 0 Then
            If engineData.fuelCompBaroEnable <> 0 Then
                engineData.fuelCompBaroEnable = 0
                message = message + "Barometer Compensation Turned Off" & vbCrLf
            End If
        End If
        ' A MAP compensation table whose first two breakpoints are equal is treated as never set
        ' up and is rebuilt. mapFuelCompInit branches on systemPressureType, which has already
        ' been validated earlier in this method.
        If engineData.mapCompMapArray(0) = engineData.mapCompMapArray(1) Then
            mapFuelCompInit()
        End If
        If engineData.lambdaDisplayType > UBound(lambdaDisplayTypeArray) Then
            engineData.lambdaDisplayType = 0
            message = message + "Lambda Display Type" & vbCrLf
        End If
        If engineData.mafSensorChannel > UBound(mafSensorChannelArray) Then
            engineData.mafSensorChannel = 0
            message = message + "MAF Channel" & vbCrLf
        End If
        If engineData.mafSensorType > UBound(mafSensorTypeArray) Then
            engineData.mafSensorType = 0
            message = message + "MAF Sensor" & vbCrLf
        End If
        If engineData.missingToothSensitivityType > UBound(missingToothSensitivityArray) Then
            engineData.missingToothSensitivityType = 0
            message = message + "Missing Tooth Sensitivity" & vbCrLf
        End If
        If engineData.dataAcqStartGreaterLess > 1 Then
            engineData.dataAcqStartGreaterLess = 0
            message = message + "Data Acquisition Start Condition" & vbCrLf
        End If
        ' A bad axis type in a PWM table also disables that PWM channel, so a reset table is not
        ' left active.
        For i = LBound(engineData.pwm) To UBound(engineData.pwm)
            If engineData.pwm(i).xType > UBound(pwmTypeArray) Then
                engineData.pwm(i).xType = 0
                engineData.pwm(i).enable = 0
                message = message + "PWM " & i + 1 & " xType" & vbCrLf
            End If
            If engineData.pwm(i).yType > UBound(pwmTypeArray) Then
                engineData.pwm(i).yType = 0
                engineData.pwm(i).enable = 0
                message = message + "PWM " & i + 1 & " yType" & vbCrLf
            End If
        Next
        ' analogCutChannel is indexed with the bounds of analogCutType, so both arrays must have
        ' the same length.
        For i = LBound(engineData.analogCutType) To UBound(engineData.analogCutType)
            If engineData.analogCutType(i) > UBound(analogCutTypeArray) Then
                engineData.analogCutType(i) = 0
                message = message + "Analog Cut Type " & i + 1 & vbCrLf
            End If
            If engineData.analogCutChannel(i) > UBound(analogCutChannelArray) Then
                engineData.analogCutChannel(i) = 0
                message = message + "Analog Cut Channel " & i + 1 & vbCrLf
            End If
        Next
        If engineData.airTempFilterType > UBound(filterTypeArray) Then
            engineData.airTempFilterType = 0
            message = message + "Air Temp Filter " & vbCrLf
        End If
        If engineData.waterTempFilterType > UBound(filterTypeArray) Then
            engineData.waterTempFilterType = 0
            message = message + "Coolant Temp Filter " & vbCrLf
        End If
        If engineData.mapFilterType > UBound(filterTypeArray) Then
            engineData.mapFilterType = 0
            message = message + "MAP Filter " & vbCrLf
        End If
        If engineData.tpsFilterType > UBound(filterTypeArray) Then
            engineData.tpsFilterType = 0
            message = message + "TPS Filter " & vbCrLf
        End If
        If engineData.baroFilterType > UBound(filterTypeArray) Then
            engineData.baroFilterType = 0
            message = message + "Barometer Filter " & vbCrLf
        End If
        If engineData.lambda1FilterType > UBound(filterTypeArray) Then
            engineData.lambda1FilterType = 0
            message = message + "Lambda #1 Filter " & vbCrLf
        End If
        If engineData.lambda2FilterType > UBound(filterTypeArray) Then
            engineData.lambda2FilterType = 0
            message = message + "Lambda #2 Filter " & vbCrLf
        End If
        If engineData.mafFilterType > UBound(filterTypeArray) Then
            engineData.mafFilterType = 0
            message = message + "MAF Filter " & vbCrLf
        End If
        ' The filter array is indexed with the sensor type array's bounds, so the two ETC arrays
        ' must be the same length; the same holds for the PPS pair below.
        For i = LBound(engineData.etcTpsType) To UBound(engineData.etcTpsType)
            If engineData.etcTpsType(i) > UBound(etcSensorTypeArray) Then
                engineData.etcTpsType(i) = 0
                message = message + "ETC:TPS Type" & vbCrLf
            End If
            If engineData.etcTpsFilterType(i) > UBound(filterTypeArray) Then
                engineData.etcTpsFilterType(i) = 0
                message = message + "ETC: TPS Filter " & vbCrLf
            End If
        Next
        For i = LBound(engineData.etcPpsType) To UBound(engineData.etcPpsType)
            If engineData.etcPpsType(i) > UBound(etcSensorTypeArray) Then
                engineData.etcPpsType(i) = 0
                message = message + "ETC:Pps Type" & vbCrLf
            End If
            If engineData.etcPpsFilterType(i) > UBound(filterTypeArray) Then
                engineData.etcPpsFilterType(i) = 0
                message = message + "ETC: PPS Filter " & vbCrLf
            End If
        Next
        If engineData.iacBumpInputChannel > UBound(IacBumpInputArray) Then
            engineData.iacBumpInputChannel = 0
            message = message + "IAC: Bump Input Channel" & vbCrLf
        End If
        If engineData.iacBumpOutputChannel > UBound(IacBumpOutputArray) Then
            engineData.iacBumpOutputChannel = 0
            message = message + "IAC: Bump Output Channel" & vbCrLf
        End If
        ' This applies only on barometer channel 1 with a barometer type selected and the manifold
        ' reference flag clear. In that case a nonzero barometer filter is forced to 0.
        If engineData.barometerChannel = 1 And engineData.barometerType > 0 Then
            If engineData.barometerRefToManifoldFlag = 0 Then
                If engineData.baroFilterType > 0 Then
                    engineData.baroFilterType = 0
                    message = message & "In this configuration a barometer filter causes problems. It has now been turned off. " & vbCrLf
                End If
            End If
        End If
        ' The header is added only when there are repairs. The corrected data is then sent to the
        ' ECU so the device matches what is shown.
        If message <> "" Then
            message = "Data Errors Found and fixed!" & vbCrLf & message
            MsgBox(message, vbCritical + vbOKOnly, msgBoxTitle)
            frmMain.SendDataToECU(0)
        End If
        ' The labels are rebuilt whether or not anything was repaired, so they always reflect the
        ' sanitized settings.
        SetupLoadLabels()
        setupRpmLables()

    End Sub

    ''' <summary>
    ''' Fills every MAP compensation row with a default ramp and sets ignition compensation to 0.
    ''' The breakpoint scale depends on systemPressureType, so that field should be valid before
    ''' this is called.
    ''' </summary>
    Public Sub mapFuelCompInit()
        Dim i As Integer
        If engineData.systemPressureType = 1 Then
            For i = 0 To Microsoft.VisualBasic.UBound(engineData.mapCompMapArray)
                ' With pressure type 1, row i gets breakpoint (i+1)*1000 and fuel (i+1)*100; for
                ' example, row 0 gives 1000 and 100, and row 2 gives 3000 and 300.
                engineData.mapCompMapArray(i) = CShort((i + 1) * 1000)
                engineData.mapCompFuelArray(i) = CShort((i + 1) * 100)
                engineData.mapCompIgnitionArray(i) = 0                      'no compensation
            Next i
        Else
            For i = 0 To Microsoft.VisualBasic.UBound(engineData.mapCompMapArray)
                ' In every other case the breakpoints rise by 87.5 from 200. CShort rounds half to
                ' even, so row 1 gives 287.5, which becomes 288.
                engineData.mapCompMapArray(i) = CShort(200.0 + i * 87.5)
                ' The fuel value is derived from the already rounded Short breakpoint. For
                ' example, row 0 gives 200 / 1.45037 ≈ 137.9, which becomes 138, and row 1 gives
                ' 288 / 1.45037 ≈ 198.6, which becomes 199.
                engineData.mapCompFuelArray(i) = CShort(engineData.mapCompMapArray(i) / 1.45037)
                engineData.mapCompIgnitionArray(i) = 0              'no compensation
            Next i
        End If
    End Sub

    ''' <summary>
    ''' Returns the low byte of a signed value. A negative input is first shifted by TPS_CAL_BIT so
    ''' it fits the unsigned conversion; CUShort raises an OverflowException if the shifted sum
    ''' still falls outside 0..65535.
    ''' </summary>
    Public Function LowbyteSI(ByVal data As Short) As Byte
        Dim val As UShort
        If data < 0 Then
            val = CUShort(data + TPS_CAL_BIT)
        Else
            val = CUShort(data)
        End If
        Return LowByteUI(val)
    End Function

    ''' <summary>
    ''' Mirrors LowbyteSI with the same negative-value shift, but hands the unsigned result to
    ''' HighByteUI instead.
    ''' </summary>
    Public Function HighByteSI(ByVal data As Short) As Byte
        Dim val As UShort
        If data < 0 Then
            val = CUShort(data + TPS_CAL_BIT)
        Else
            val = CUShort(data)
        End If
        Return HighByteUI(val)
    End Function

    ''' <summary>
    ''' Keeps only the lowest 8 bits; for example, &amp;H1234 gives &amp;H34, so the conversion to
    ''' Byte can never overflow.
    ''' </summary>
    Public Function LowByteUI(ByVal data As UShort) As Byte
        Return CByte(data And CUShort(&HFF))
    End Function

End Module
