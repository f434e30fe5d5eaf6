' Converts between values shown in the user's chosen units and the scaled integers the ECU stores,
' as matched to/from pairs for pressure, dwell time, battery volts, percent, lambda, speed,
' distance, PWM and temperature. The to-ECU functions first change metric input to the imperial
' base unit when the matching engineData unit flag equals 1, then clamp to a range, multiply by a
' fixed scale and convert to Short, Byte or UShort. The from-ECU functions divide by the same
' scale and convert back. The unit-dependent pairs read engineData and usingSecondaryTablesFlag at
' call time, so a round trip only matches if those settings stay the same between the two calls.
Option Strict Off
Option Explicit On
Partial Module frmGlobal

    ''' <summary>
    ''' kPa input becomes psi when systemPressureType is 1. The ±327 clamp keeps the value times 100
    ''' inside Short range, so 200 psi gives 20000.
    ''' </summary>
    Public Function PressureToEcuUnits(ByVal pressure As Single) As Short

        Dim tempPressure As Single
        ' scale such that 32700 = 327.00 psi or kPa
        If engineData.systemPressureType = 1 Then
            tempPressure = kpa2psi(pressure)
        Else
            tempPressure = pressure
        End If
        If tempPressure > 327 Then
            tempPressure = 327
        ElseIf tempPressure < -327 Then
            tempPressure = -327
        End If
        PressureToEcuUnits = CShort(tempPressure * 100)

    End Function

    ''' <summary>
    ''' The unit conversion is applied to the raw hundredths before dividing by 100. With
    ''' systemPressureType not 1, an input of 32700 gives 327.0.
    ''' </summary>
    Public Function EcuUnitsToPressure(ByVal pressure As Short) As Single

        ' pressure  (32700 = 327.00 psi)

        Dim sensor As Single

        If engineData.systemPressureType = 1 Then
            sensor = psi2kpa(pressure)
        Else
            sensor = pressure
        End If

        EcuUnitsToPressure = sensor / 100

    End Function

    Public Function EcuUnitsToDwellTime(ByVal x As Byte) As Single

        '  40 = 2.0 milliseconds

        EcuUnitsToDwellTime = x / 20

    End Function

    ''' <summary>
    ''' The 12.5 ms cap keeps x*20 at 250 or below, which fits in a Byte. For example, 2.0 ms
    ''' becomes 40.
    ''' </summary>
    Public Function DwellTimeToEcuUnits(ByVal x As Single) As Byte

        If x > 12.5 Then x = 12.5
        If x < 0 Then x = 0

        DwellTimeToEcuUnits = CByte(x * 20)

    End Function

    Public Function EcuUnitsToBatteryVolts(ByVal x As UShort) As Single

        'x resolution is .01 so 1480 = 14.8 volt
        EcuUnitsToBatteryVolts = x / 100

    End Function

    ''' <summary>
    ''' The 0–30 V clamp gives 0–3000 units. For example, 14.8 V becomes 1480.
    ''' </summary>
    Public Function BatteryVoltsToEcuUnits(ByVal x As Single) As UShort

        'x resolution is .01 so 1480 = 14.8 volt

        If x > 30 Then x = 30
        If x < 0 Then x = 0

        BatteryVoltsToEcuUnits = CUShort(x * 100)

    End Function

    ''' <summary>
    ''' The 3000 cap keeps percent*10 at 30000 or below, inside Short range. The inverse function
    ''' below does not clamp.
    ''' </summary>
    Public Function PercentToEcuUnits(ByVal percent As Single) As Short
        ' 150 = 15.0 %
        If percent > 3000 Then percent = 3000
        If percent < 0 Then percent = 0
        PercentToEcuUnits = CShort(percent * 10)
    End Function

    Public Function EcuUnitsToPercent(ByVal percent As Short) As Single
        ' 150 = 15.0 %
        EcuUnitsToPercent = percent / 10
    End Function

    ''' <summary>
    ''' The value is converted only when scaleFlag is set and lambdaDisplayType is 1. It is
    ''' multiplied by the primary or secondary stoichiometric ratio held in hundredths, so 1000 with
    ''' a ratio of 1470 gives 14.7.
    ''' </summary>
    Public Function EcuUnitsToLambda(ByVal lambda As Short, Optional ByVal scaleFlag As Boolean = False) As Single

        ' Value in Pi        .001  (1000 = 1.000)

        Dim tempLambda As Single

        tempLambda = lambda / 1000

        If scaleFlag = True Then
            If engineData.lambdaDisplayType = 1 Then 'ratio
                If usingSecondaryTablesFlag Then
                    tempLambda = tempLambda * engineData.lambdaSecondaryStochRatio / 100
                Else
                    tempLambda = tempLambda * engineData.lambdaPrimaryStochRatio / 100
                End If
            Else : 'lambda - do nothing
            End If
        End If

        EcuUnitsToLambda = tempLambda

    End Function

    ''' <summary>
    ''' Ratio input is divided back to lambda before the clamp, so the 0–30 limit always applies to
    ''' lambda itself, giving 0–30000 units.
    ''' </summary>
    Public Function LambdaToEcuUnits(ByVal lambda As Single, Optional ByVal scaleFlag As Boolean = False) As Short

        If scaleFlag = True Then
            If engineData.lambdaDisplayType = 1 Then 'ratio
                If usingSecondaryTablesFlag Then
                    lambda = lambda / (engineData.lambdaSecondaryStochRatio / 100)
                Else
                    lambda = lambda / (engineData.lambdaPrimaryStochRatio / 100)
                End If
            Else : 'lambda - do nothing
            End If
        End If

        If lambda > 30 Then lambda = 30
        If lambda < 0 Then lambda = 0

        LambdaToEcuUnits = CShort(lambda * 1000)

    End Function

    ''' <summary>
    ''' Unlike EcuUnitsToLambda, the ratio scaling here does not depend on a flag, and the
    ''' resolution is 0.01 rather than 0.001.
    ''' </summary>
    Public Function EcuUnitsToLambdaByte(ByVal lambda As Short) As Single

        ' Value in Pi        .01  (100 = 1.00)

        Dim tempLambda As Single

        tempLambda = lambda / 100

        If engineData.lambdaDisplayType = 1 Then 'ratio
            If usingSecondaryTablesFlag Then
                tempLambda = tempLambda * engineData.lambdaSecondaryStochRatio / 100
            Else
                tempLambda = tempLambda * engineData.lambdaPrimaryStochRatio / 100
            End If
        Else : 'lambda - do nothing
        End If

        EcuUnitsToLambdaByte = tempLambda

    End Function

    Public Function LambdaByteToEcuUnits(ByVal lambda As Single) As Short

        If engineData.lambdaDisplayType = 1 Then 'ratio
            If usingSecondaryTablesFlag Then
                lambda = lambda / (engineData.lambdaSecondaryStochRatio / 100)
            Else
                lambda = lambda / (engineData.lambdaPrimaryStochRatio / 100)
            End If
        Else : 'lambda - do nothing
        End If

        ' The cap of 2.5 lambda limits the result to 250, so it fits a single byte even though the
        ' return type is Short.
        If lambda > 2.5 Then lambda = 2.5
        If lambda < 0 Then lambda = 0

        LambdaByteToEcuUnits = CShort(lambda * 100)

    End Function

    ''' <summary>
    ''' km/h becomes mph when systemDistanceType is 1. Units are tenths of a foot per second
    ''' (mph*88/60*10), so 60 mph gives 880, and the 10000 cap is about 681.8 mph.
    ''' </summary>
    Public Function speedToEcuUnits(ByVal mph As Single) As UShort

        If engineData.systemDistanceType = 1 Then
            'from km to miles
            mph = mph / 1.60934
        End If

        Dim tempSpeed As Single

        ' 6000/88 = 68.1818 (60*(1/1.4667)), 1.4667 (88/60) is feet per second per mph, 1/1.4667 = 0.6818
        tempSpeed = mph * 88 / 60 * 10

        If tempSpeed > 10000 Then tempSpeed = 10000
        If tempSpeed < 0 Then tempSpeed = 0

        speedToEcuUnits = CUShort(tempSpeed)

    End Function

    ''' <summary>
    ''' Uses the same formula as ecuUnitsToSpeed but takes a signed Short, so a negative rate is
    ''' returned as a negative speed.
    ''' </summary>
    Public Function ecuUnitsToSpeedRateOfChange(ByVal speed As Short) As Single

        ' based on 20 millisecond x 10 resolution

        Dim tempSpeed As Single

        tempSpeed = ((speed / 10) * 60 / 88)

        If engineData.systemDistanceType = 1 Then
            'from miles to km
            tempSpeed = tempSpeed * 1.60934
        End If

        ecuUnitsToSpeedRateOfChange = tempSpeed

    End Function

    Public Function ecuUnitsToSpeed(ByVal speed As UShort) As Single

        Dim tempSpeed As Single

        tempSpeed = ((speed / 10) * 60 / 88)

        If engineData.systemDistanceType = 1 Then
            'from miles to km
            tempSpeed = tempSpeed * 1.60934
        End If

        ecuUnitsToSpeed = tempSpeed

    End Function

    ''' <summary>
    ''' Units are tenths of an inch, with cm changed to inches first when systemDistanceType is 1.
    ''' The 3000 cap is 300.0 in.
    ''' </summary>
    Public Function distanceToEcuUnits(ByVal dist As Single) As UShort

        If engineData.systemDistanceType = 1 Then
            'from cm to inches
            dist = dist / 2.54
        End If

        Dim tempDist As Single

        tempDist = dist * 10

        If tempDist > 3000 Then tempDist = 3000
        If tempDist < 0 Then tempDist = 0

        distanceToEcuUnits = CUShort(tempDist)

    End Function

    Public Function ecuUnitsToDistance(ByVal dist As UShort) As Single

        Dim tempDist As Single

        tempDist = dist / 10

        If engineData.systemDistanceType = 1 Then
            'from inches to cm
            tempDist = tempDist * 2.54
        End If

        ecuUnitsToDistance = tempDist

    End Function

    ''' <summary>
    ''' Uses half-percent steps, so 50% becomes 100 and 100% becomes 200.
    ''' </summary>
    Public Function PwmToEcuUnits(ByVal pwm As Single) As Byte

        ' PWM (0 to 100.0 Percent)(Represented in Pi in 200 = 100.0 percent)

        If pwm > 100 Then pwm = 100
        If pwm < 0 Then pwm = 0

        PwmToEcuUnits = CByte(pwm * 2)

    End Function

    ''' <summary>
    ''' The input is clamped to 0–255 before halving, so the result is never above 127.5.
    ''' </summary>
    Public Function EcuUnitsToPwm(ByVal pwm As Short) As Single

        ' PWM (0 to 100.0 Percent)(Represented in Pi in 200 = 100.0 percent)
        If pwm > 255 Then pwm = 255
        If pwm < 0 Then pwm = 0

        EcuUnitsToPwm = pwm / 2

    End Function

    ''' <summary>
    ''' Units are tenths of °F. Celsius input uses an offset of 32.2, matched by the inverse, so 100
    ''' °C becomes 212.2 °F and then 2122. The ±3200 clamp keeps the value times 10 within Short
    ''' range.
    ''' </summary>
    Public Function TemperatureToEcuUnits(ByVal temp As Single) As Short

        Dim tempTemp As Single

        If engineData.systemTempType = 1 Then
            tempTemp = temp * 9 / 5 + 32.2
        Else
            tempTemp = temp
        End If

        If tempTemp > 3200 Then tempTemp = 3200
        If tempTemp < -3200 Then tempTemp = -3200

        TemperatureToEcuUnits = CShort(tempTemp * 10)

    End Function

    ''' <summary>
    ''' With systemTempType 1, 2122 becomes 212.2 °F and then (212.2-32.2)*5/9 = 100 °C.
    ''' </summary>
    Public Function EcuUnitsToTemperature(ByVal tempF As Short) As Single

        Dim tempTemp As Single
        tempTemp = tempF / 10
        If engineData.systemTempType = 1 Then
            tempTemp = (tempTemp - 32.2) * 5 / 9
        End If
        EcuUnitsToTemperature = tempTemp

    End Function

End Module
