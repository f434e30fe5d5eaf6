' Upgrades the engine settings held in frmGlobal.engineData from an older stored layout version by
' rescaling some fields, copying single values into newer per-case arrays and filling defaults.
' The version number only sets a group of Boolean flags. The flagged blocks then run in a fixed
' order against the shared engineData, so a later block can overwrite what an earlier one wrote.
' Versions 1 to 5 each set flags, and version 0 also reaches the block guarded by version < 2. Any
' other version changes nothing.
Option Strict Off
Option Explicit On

Imports Microsoft.Win32
Imports System.Data.OleDb


Partial Public Class frmMain
    Inherits System.Windows.Forms.Form
#Region "Read/Write Ids"


    ''' <summary>
    ''' Each version enables every fix its data still needs, so a lower version gets a superset of a
    ''' higher one's blocks, apart from version 5's CAN/analog flag. Because several blocks rescale
    ''' values in place (multiply by 10), running this twice on the same data would scale them
    ''' twice.
    ''' </summary>
    Private Sub fixVersionStuff(ByVal version As Byte)

        ' Left without an initializer, so it starts as False like the other flags and only version
        ' 5 sets it.
        Dim updateCanAnalog As Boolean
        Dim updateSpeedControl As Boolean = False
        Dim updateAir As Boolean = False
        Dim updateLtf As Boolean = False
        Dim updateBS As Boolean = False
        Dim updateLambda As Boolean = False
        Dim updatePetrolComp As Boolean = False
        ' Divisor for the decel time copy. Versions 1 and 2 use 100 and version 3 keeps 10; other
        ' versions never reach that step. Example: accelTime 200, percent 50, divisor 100 gives
        ' 100.
        Dim BSRounds As Integer = 10
        Dim updatePrimeTime As Boolean = False
        Dim updatePa As Boolean = False


        If version = 1 Then
            updateSpeedControl = True
            updateAir = True
            updateLtf = True
            updateBS = True
            updateLambda = True
            BSRounds = 100
            frmGlobal.engineData.lambdaMinLtfTemp = frmGlobal.engineData.lambdaMinTemp
            updatePetrolComp = True
            updatePrimeTime = True
            updatePa = True
        End If

        If version = 2 Then
            updateBS = True
            updateLambda = True
            BSRounds = 100
            frmGlobal.engineData.lambdaMinLtfTemp = frmGlobal.engineData.lambdaMinTemp
            updatePetrolComp = True
            updatePrimeTime = True
            updatePa = True
        End If

        If version = 3 Then
            updateBS = True
            updateLambda = True
            updatePetrolComp = True
            updatePrimeTime = True
            updatePa = True
        End If

        If version = 4 Then
            updatePetrolComp = True
            updatePrimeTime = True
            updatePa = True
        End If

        If version = 5 Then

            updateCanAnalog = True
            updatePa = True

        End If


        ' Runs for versions 1 to 4. Only a zero prime time is replaced with 6 seconds, so any
        ' nonzero stored value is kept.
        If updatePrimeTime Then
            If frmGlobal.engineData.fuelPumpPrimeTime = 0 Then 'time has changed, so set on version change
                frmGlobal.engineData.fuelPumpPrimeTime = CType(TimeToEcuUnits(6.0F), UShort)
                Debug.Print("primeTime Fixed")
            End If
        End If


        ' Versions 1 to 5 multiply the pulse count by 10. For version 1 the speed control block
        ' below then overwrites slPulses with 120, so this scaling has no lasting effect there.
        If updatePa Then
            frmGlobal.engineData.slPulses = frmGlobal.engineData.slPulses * 10
        End If


        ' For versions 1 to 4, the gain is scaled by 10 and the single update rate is copied into
        ' each of the four separate rate fields.
        If updatePetrolComp Then

            frmGlobal.engineData.iacGainP = frmGlobal.engineData.iacGainP * 10

            frmGlobal.engineData.iacUpdateRateDecrease = frmGlobal.engineData.iacUpdateRate
            frmGlobal.engineData.iacUpdateRateIncrease = frmGlobal.engineData.iacUpdateRate
            frmGlobal.engineData.iacUpdateRatePark = frmGlobal.engineData.iacUpdateRate
            frmGlobal.engineData.iacUpdateRateStart = frmGlobal.engineData.iacUpdateRate

        End If

        ' Only version 1 reaches this. It resets all speed control settings to fixed defaults with
        ' the feature disabled.
        If updateSpeedControl Then


            frmGlobal.engineData.slEnable = 0
            frmGlobal.engineData.slArmChannel = SL_CHANNEL_NOT_DEFINED
            frmGlobal.engineData.slChannel = SL_CHANNEL_1
            frmGlobal.engineData.slMaxSpeed = 440
            frmGlobal.engineData.slDeadBand = 29
            frmGlobal.engineData.slDistance = 262
            frmGlobal.engineData.slPulses = 120
            frmGlobal.engineData.slFilterType = 3
            frmGlobal.engineData.slArmInvertFlag = 0
            frmGlobal.engineData.slType = 0
        End If

        ' Only version 1 reaches this. It builds the 5x5 charge time table from the old
        ' one-dimensional chargeTimeArray.
        If updateAir Then
            'Populate the charge time DX array
            frmGlobal.engineData.chargeTimeVoltArray(0) = BatteryVoltsToEcuUnits(16.0F)
            frmGlobal.engineData.chargeTimeVoltArray(1) = BatteryVoltsToEcuUnits(14.0F)
            frmGlobal.engineData.chargeTimeVoltArray(2) = BatteryVoltsToEcuUnits(12.0F)
            frmGlobal.engineData.chargeTimeVoltArray(3) = BatteryVoltsToEcuUnits(10.0F)
            frmGlobal.engineData.chargeTimeVoltArray(4) = BatteryVoltsToEcuUnits(8.0F)

            frmGlobal.engineData.chargeTimeRpmArray(0) = 0
            frmGlobal.engineData.chargeTimeRpmArray(1) = 1000
            frmGlobal.engineData.chargeTimeRpmArray(2) = 2000
            frmGlobal.engineData.chargeTimeRpmArray(3) = 3000
            frmGlobal.engineData.chargeTimeRpmArray(4) = 4000

            Dim counter As Byte, counter2 As Integer
            Dim value1 As UInt16
            Dim value2 As Byte
            ' Each old entry is divided by 5, clamped to 255 to fit a Byte and copied across all
            ' five columns of row 4 - counter, so the rows come out in reverse order. Example:
            ' chargeTimeArray(0) = 600 gives 120 in every column of row 4. With Option Strict Off,
            ' "/" yields a Double and the assignment rounds it.
            For counter = 0 To 4
                value1 = frmGlobal.engineData.chargeTimeArray(counter) / 5
                If value1 > 255 Then value1 = 255
                value2 = value1
                For counter2 = 0 To 4
                    frmGlobal.engineData.chargeTimeValueArray(4 - counter, counter2) = value2
                Next
            Next

        End If

        ' Only version 1 reaches this. It sets the substitute values used when each sensor reads
        ' out of range, with MAF set to 0.
        If updateLtf Then
            frmGlobal.engineData.airTempSensorOutOfRangeValue = TemperatureToEcuUnits(68.0F)
            frmGlobal.engineData.waterTempSensorOutOfRangeValue = TemperatureToEcuUnits(180.0F)
            frmGlobal.engineData.mapSensorOutOfRangeValue = PressureToEcuUnits(14.7F)
            frmGlobal.engineData.tpsSensorOutOfRangeValue = PercentToEcuUnits(50.0F)
            frmGlobal.engineData.barometerSensorOutOfRangeValue = PressureToEcuUnits(14.7F)
            frmGlobal.engineData.lambda1SensorOutOfRangeValue = LambdaToEcuUnits(1.0F, False)
            frmGlobal.engineData.lambda2SensorOutOfRangeValue = LambdaToEcuUnits(1.0F, False)
            frmGlobal.engineData.mafSensorOutOfRangeValue = 0
        End If

        ' Versions 0 and 1 lack the CAN bus and analog calibration data, so all mappings are
        ' cleared. Each analog channel gets a linear calibration from 0 V to 5 V mapped to 0 to
        ' 5000.
        If version < 2 Then
            frmGlobal.engineData.canBusType = 0
            frmGlobal.engineData.canBusChannelList(2) = 0
            frmGlobal.engineData.canBusChannelList(3) = 0

            For counter As Integer = 0 To UBound(frmGlobal.engineData.canBusChannelMapping)
                frmGlobal.engineData.canBusChannelMapping(counter) = 0
            Next

            For counter As Integer = 0 To UBound(frmGlobal.engineData.analogChannelCalRange)
                frmGlobal.engineData.analogChannelCalRange(counter) = 3
                frmGlobal.engineData.analogChannelCalVoltage1(counter) = CType(frmGlobal.VoltsToEcuUnits(0, 5), Int16)
                frmGlobal.engineData.analogChannelCalVoltage2(counter) = CType(frmGlobal.VoltsToEcuUnits(5, 5), Int16)
                frmGlobal.engineData.analogChannelCalValue1(counter) = 0
                frmGlobal.engineData.analogChannelCalValue2(counter) = 5000

            Next

            ' pComp(1) takes its pressure breakpoints as 2, 4, 6 and so on, passed through
            ' PressureToEcuUnits. It reads the old baro table at indices 2, 4, 6 and so on, one
            ' step ahead of counter. Example: counter 0 gives pressure 2 with
            ' baroFuelCompArray(2), and counter 1 gives 4 with baroFuelCompArray(4). The same
            ' value fills all four rows.
            Dim byteIndex1 As Byte = 0
            Dim petrolComp As Integer = 1
            For counter As Integer = 0 To UBound(frmGlobal.engineData.pComp(petrolComp).pressureArray)
                frmGlobal.engineData.pComp(petrolComp).pressureArray(counter) = PressureToEcuUnits(counter * 2 + 2)
                frmGlobal.engineData.pComp(petrolComp).array(0, counter) = CType(frmGlobal.engineData.baroFuelCompArray(byteIndex1 + 2), Int16)
                frmGlobal.engineData.pComp(petrolComp).array(1, counter) = CType(frmGlobal.engineData.baroFuelCompArray(byteIndex1 + 2), Int16)
                frmGlobal.engineData.pComp(petrolComp).array(2, counter) = CType(frmGlobal.engineData.baroFuelCompArray(byteIndex1 + 2), Int16)
                frmGlobal.engineData.pComp(petrolComp).array(3, counter) = CType(frmGlobal.engineData.baroFuelCompArray(byteIndex1 + 2), Int16)

                byteIndex1 = byteIndex1 + 2
            Next

            ' pComp(0) is built from the old MAP compensation arrays using the same +2 offset and
            ' stride of 2. Both breakpoints and fuel values are copied directly, without unit
            ' conversion.
            byteIndex1 = 0
            petrolComp = 0
            For counter As Integer = 0 To UBound(frmGlobal.engineData.pComp(petrolComp).pressureArray)
                frmGlobal.engineData.pComp(petrolComp).pressureArray(counter) = frmGlobal.engineData.mapCompMapArray(byteIndex1 + 2)
                frmGlobal.engineData.pComp(petrolComp).array(0, counter) = frmGlobal.engineData.mapCompFuelArray(byteIndex1 + 2)
                frmGlobal.engineData.pComp(petrolComp).array(1, counter) = frmGlobal.engineData.mapCompFuelArray(byteIndex1 + 2)
                frmGlobal.engineData.pComp(petrolComp).array(2, counter) = frmGlobal.engineData.mapCompFuelArray(byteIndex1 + 2)
                frmGlobal.engineData.pComp(petrolComp).array(3, counter) = frmGlobal.engineData.mapCompFuelArray(byteIndex1 + 2)

                byteIndex1 = byteIndex1 + 2
            Next

        End If

        ' Versions 1 to 3 reach this. The loop bound comes from decelTimeArray, so accelTimeArray
        ' and the three comp arrays must be at least that long. The decel comp arrays start at 100
        ' percent.
        If updateBS Then

            frmGlobal.engineData.accelFilterType = 0   '0=off, 1=simple average mode, 2=rate limitted
            For counter As Integer = 0 To UBound(frmGlobal.engineData.decelTimeArray)
                frmGlobal.engineData.decelTimeArray(counter) = CType(frmGlobal.engineData.accelTimeArray(counter) * (frmGlobal.engineData.accelDecelTimePercent * 1.0 / BSRounds), Int16)
                frmGlobal.engineData.decelLoadCompArray(counter) = frmGlobal.PercentToEcuUnits(100)
                frmGlobal.engineData.decelTempCompArray(counter) = frmGlobal.PercentToEcuUnits(100)
                frmGlobal.engineData.decelRpmCompArray(counter) = frmGlobal.PercentToEcuUnits(100)
            Next
        End If

        ' Versions 1 to 3 reach this. The single lambda transport value is copied into all four
        ' load points.
        If updateLambda Then

            For counter As Integer = 0 To 3
                frmGlobal.engineData.lambdaTransportValue(counter) = frmGlobal.engineData.lambdaTransport
            Next

            ' The four load breakpoints are taken from loadArray entries 0, 6, 12 and 25, so
            ' loadArray must hold at least 26 entries.
            frmGlobal.engineData.lambdaTransportLoad(0) = frmGlobal.arrayData.loadArray(0)
            frmGlobal.engineData.lambdaTransportLoad(1) = frmGlobal.arrayData.loadArray(6)
            frmGlobal.engineData.lambdaTransportLoad(2) = frmGlobal.arrayData.loadArray(12)
            frmGlobal.engineData.lambdaTransportLoad(3) = frmGlobal.arrayData.loadArray(25)

            frmGlobal.engineData.airTempSensorChannel = 1
            frmGlobal.engineData.waterTempSensorChannel = 1

        End If

        ' Runs for versions 1 to 5. Each array is filled only when its first element is zero, so
        ' tables that already hold values are kept.
        If updatePetrolComp Or updateCanAnalog Then
            Debug.Print("Fix Iac 2")
            If frmGlobal.engineData.iacFuelCompArray(0) = 0 Then
                For counter As Integer = 0 To 7
                    frmGlobal.engineData.iacFuelCompArray(counter) = PercentToEcuUnits(100)
                    ' The fuel positions become 10, 20 and so on up to 80 for counter 0 to 7.
                    frmGlobal.engineData.iacFuelPositionArray(counter) = 10 + counter * 10
                Next
            End If


            ' Both first entries must be zero before the scalar min and max positions are copied
            ' into all eight slots.
            If frmGlobal.engineData.iacMinPositionArray(0) = 0 And frmGlobal.engineData.iacMaxPositionArray(0) = 0 Then
                For counter As Integer = 0 To 7
                    frmGlobal.engineData.iacMinPositionArray(counter) = CType(frmGlobal.engineData.iacMinPosition, Byte)
                    frmGlobal.engineData.iacMaxPositionArray(counter) = CType(frmGlobal.engineData.iacMaxPosition, Byte)
                Next
            End If
        End If

    End Sub

#End Region

End Class
