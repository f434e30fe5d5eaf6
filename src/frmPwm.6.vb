' Turns a PWM output's source type into a caption and a live reading, handles toggling of the
' closed-loop enable, and converts setpoints between user units and ECU units. Every conversion
' reads per-channel state from frmGlobal.engineData.pwm(myIndex). closedLoopFlag chooses plain
' duty scaling (two counts per percent) or closed-loop scaling, and closedLoopType picks which
' closed-loop scale applies. The enable handler stores the new flag before refreshing text and
' values and sending the channel with frmEthernet.WritePwm, so that those steps already see the
' new mode.
Imports System.IO.Ports
Imports System.Math
Partial Public Class frmPwm
    Inherits System.Windows.Forms.Form

#Region "Variables"
#End Region

#Region " controls "
    ''' <summary>
    ''' Maps a PWM source type code to a fixed caption. Any code without a case, including one added
    ''' to frmGlobal later, falls to "unKnown".
    ''' </summary>
    Private Function pickLabel(ByVal myType As Byte) As String

        Dim retString As String = ""
        Select Case myType
            Case frmGlobal.PWM_TYPE_RPM
                retString = "RPM"
            Case frmGlobal.PWM_TYPE_TPS
                retString = "TPS "
            Case frmGlobal.PWM_TYPE_MAP
                retString = "MAP"
            Case frmGlobal.PWM_TYPE_BAROMETER
                retString = "Barometer"
            Case frmGlobal.PWM_TYPE_AIR_TEMP
                retString = "Air Temp "
            Case frmGlobal.PWM_TYPE_WATER_TEMP
                retString = "Coolant Temp"
            Case frmGlobal.PWM_TYPE_BATTERY_VOLT
                retString = "Battery Volt"
            Case frmGlobal.PWM_TYPE_ANALOG_1
                retString = "Analog #1"
            Case frmGlobal.PWM_TYPE_ANALOG_2
                retString = "Analog #2"
            Case frmGlobal.PWM_TYPE_ANALOG_3
                retString = "Analog #3"
            Case frmGlobal.PWM_TYPE_ANALOG_4
                retString = "Analog #4"
            Case frmGlobal.PWM_TYPE_ANALOG_5
                retString = "Analog #5"
            Case frmGlobal.PWM_TYPE_ANALOG_6
                retString = "Analog #6"
            Case frmGlobal.PWM_TYPE_ANALOG_7
                retString = "Analog #7"
            Case frmGlobal.PWM_TYPE_ANALOG_8
                retString = "Analog #8"
            Case frmGlobal.PWM_TYPE_USER_1_TEMP
                retString = "User Temp #1"
            Case frmGlobal.PWM_TYPE_USER_2_TEMP
                retString = "User Temp #2"
            Case frmGlobal.PWM_TYPE_FREQ_1
                retString = "Frequency #1"
            Case frmGlobal.PWM_TYPE_FREQ_2
                retString = "Frequency #2"
            Case frmGlobal.PWM_TYPE_FREQ_3
                retString = "Frequency #3"
            Case frmGlobal.PWM_TYPE_FREQ_4
                retString = "Frequency #4"
            Case frmGlobal.PWM_TYPE_TRACTION_CONTROL_IGNITION
                retString = "TC - Ignition"
            Case frmGlobal.PWM_TYPE_TIME
                retString = "Time"
            Case frmGlobal.PWM_TYPE_IAC
                retString = "IAC"
            Case Else
                retString = "unKnown"

        End Select
        Return retString

    End Function
    ''' <summary>
    ''' Builds the current reading for a source type, with units, from frmGlobal.realTimeData. It
    ''' returns "-" whenever the ECU is offline, so no stale values are shown. Decimals vary by
    ''' source: RPM and stepper IAC show none, analog inputs show two, and the rest show one.
    ''' </summary>
    Private Function pickValuewithUnits(ByVal myType As Byte) As String
        Dim retString As String = ""
        If frmGlobal.ecuOnline = True Then
            Select Case myType
                Case frmGlobal.PWM_TYPE_RPM
                    retString = frmGlobal.realTimeData.rpm.cal.ToString("F0")
                Case frmGlobal.PWM_TYPE_TPS
                    retString = frmGlobal.realTimeData.tps.cal.ToString("F1") + " " + frmGlobal.realTimeData.tps.unit
                Case frmGlobal.PWM_TYPE_MAP
                    retString = frmGlobal.realTimeData.map.cal.ToString("F1") + " " + frmGlobal.realTimeData.map.unit
                Case frmGlobal.PWM_TYPE_BAROMETER
                    ' Barometer is labelled with the MAP unit string, so it shows in whatever
                    ' pressure unit MAP uses.
                    retString = frmGlobal.realTimeData.barometer.cal.ToString("F1") + " " + frmGlobal.realTimeData.map.unit
                Case frmGlobal.PWM_TYPE_AIR_TEMP
                    retString = frmGlobal.realTimeData.air.cal.ToString("F1") + " " + frmGlobal.realTimeData.air.unit
                Case frmGlobal.PWM_TYPE_WATER_TEMP
                    retString = frmGlobal.realTimeData.water.cal.ToString("F1") + " " + frmGlobal.realTimeData.water.unit
                Case frmGlobal.PWM_TYPE_BATTERY_VOLT
                    retString = frmGlobal.realTimeData.battery.cal.ToString("F1") + " " + frmGlobal.realTimeData.battery.unit
                Case frmGlobal.PWM_TYPE_ANALOG_1
                    retString = frmGlobal.realTimeData.userAnalog(0).cal.ToString("F2") + " V"
                Case frmGlobal.PWM_TYPE_ANALOG_2
                    retString = frmGlobal.realTimeData.userAnalog(1).cal.ToString("F2") + " V"
                Case frmGlobal.PWM_TYPE_ANALOG_3
                    retString = frmGlobal.realTimeData.userAnalog(2).cal.ToString("F2") + " V"
                Case frmGlobal.PWM_TYPE_ANALOG_4
                    retString = frmGlobal.realTimeData.userAnalog(3).cal.ToString("F2") + " V"
                Case frmGlobal.PWM_TYPE_ANALOG_5
                    retString = frmGlobal.realTimeData.userAnalog(4).cal.ToString("F2") + " V"
                Case frmGlobal.PWM_TYPE_ANALOG_6
                    retString = frmGlobal.realTimeData.userAnalog(5).cal.ToString("F2") + " V"
                Case frmGlobal.PWM_TYPE_ANALOG_7
                    retString = frmGlobal.realTimeData.userAnalog(6).cal.ToString("F2") + " V"
                Case frmGlobal.PWM_TYPE_ANALOG_8
                    retString = frmGlobal.realTimeData.userAnalog(7).cal.ToString("F2") + " V"
                Case frmGlobal.PWM_TYPE_USER_1_TEMP
                    ' Both user temperatures borrow the coolant unit string, so they follow the
                    ' system temperature unit.
                    retString = frmGlobal.realTimeData.user1Temp.cal.ToString("F1") + " " + frmGlobal.realTimeData.water.unit
                Case frmGlobal.PWM_TYPE_USER_2_TEMP
                    retString = frmGlobal.realTimeData.user2Temp.cal.ToString("F1") + " " + frmGlobal.realTimeData.water.unit
                Case frmGlobal.PWM_TYPE_FREQ_1
                    retString = frmGlobal.realTimeData.digitalInputFrequency(0).cal.ToString("F1") + " Hz"
                Case frmGlobal.PWM_TYPE_FREQ_2
                    retString = frmGlobal.realTimeData.digitalInputFrequency(1).cal.ToString("F1") + " Hz"
                Case frmGlobal.PWM_TYPE_FREQ_3
                    retString = frmGlobal.realTimeData.digitalInputFrequency(2).cal.ToString("F1") + " Hz"
                Case frmGlobal.PWM_TYPE_FREQ_4
                    retString = frmGlobal.realTimeData.digitalInputFrequency(3).cal.ToString("F1") + " Hz"
                Case frmGlobal.PWM_TYPE_TRACTION_CONTROL_IGNITION
                    ' tcIgnitionComp is held in tenths, so a stored 25 shows as 2.5. The ignition
                    ' unit is appended with no space.
                    Dim retval As Single = frmGlobal.compFactors.tcIgnitionComp / 10
                    retString = retval.ToString("F1") + frmGlobal.realTimeData.ignition.unit
                Case frmGlobal.PWM_TYPE_TIME
                    ' This value is looked up by this form's channel index myIndex, not by the
                    ' source type.
                    retString = frmGlobal.realTimeData.pwmTime(myIndex).ToString("F2") + " sec"
                Case frmGlobal.PWM_TYPE_IAC
                    ' Star and stepper valves report position in steps, shown raw. Other IAC types
                    ' hold the position at two counts per percent, so 150 shows as 75.0 %.
                    If frmGlobal.engineData.iacType = frmGlobal.IAC_TYPE_STAR Or frmGlobal.engineData.iacType = frmGlobal.IAC_TYPE_STEPPER Then
                        retString = frmGlobal.realTimeData.iacPosition.ToString("F0") + " steps"
                    Else
                        retString = (frmGlobal.realTimeData.iacPosition / 2).ToString("F1") + " %"
                    End If
                Case Else
                    retString = "unKnown"

            End Select
        Else
            retString = "-"
        End If

        Return retString

    End Function
#End Region

    Private Sub ctrlEnableCheckChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Changes are ignored while setupFlag is True, so filling the checkbox in code does not
        ' write to the ECU.
        If setupFlag = False Then
            Dim value As Byte
            If ctrlEnable.Checked Then
                value = frmGlobal.ENABLED
            Else
                value = frmGlobal.DISABLED
            End If
            ' see if there is a change if there is no change no need to write a new table
            If frmGlobal.engineData.pwm(myIndex).closedLoopFlag <> value Then
                ' The flag must be stored before the refresh and write calls below, because the
                ' conversion functions read closedLoopFlag to choose their scaling.
                frmGlobal.engineData.pwm(myIndex).closedLoopFlag = value
                UpdateText()
                updateValues()
                ' The channel is sent only after local data and displayed values reflect the new
                ' mode.
                frmEthernet.WritePwm(myIndex)
                updateNames()
                setupEnables()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Converts a value in user units to one ECU byte. Each branch clamps before scaling, because
    ''' CByte throws on values outside 0 to 255. Passing overRideFlag True forces plain duty scaling
    ''' whatever the channel's mode. Example: 37.5 % gives 75. CByte rounds to the nearest whole
    ''' number.
    ''' </summary>
    Public Function ClosedLoopPwmToEcuUnitsByte(ByVal pwm As Single, Optional ByVal overRideFlag As Boolean = False) As Byte
        'convert close loop pwm to ECU units
        Dim retVal As Byte
        Dim tmpFlag As Byte
        Dim tmpType As Byte
        Dim eeChan As Byte
        Dim tmpRange, tmpVal As Single
        ' check for override flag
        tmpFlag = frmGlobal.engineData.pwm(myIndex).closedLoopFlag
        If overRideFlag = True Then
            tmpFlag = frmGlobal.DISABLED
        End If

        tmpType = frmGlobal.engineData.pwm(myIndex).closedLoopType
        If tmpFlag = frmGlobal.DISABLED Then 'normal PWM
            If pwm > 100 Then pwm = 100
            If pwm < 0 Then pwm = 0
            retVal = CByte(pwm * 2)
        Else 'closed loop, extra type checking
            Select Case tmpType
                ' Analog inputs 1 to 7 use 0 to 5 V at 50 counts per volt, so 2.5 V gives 125.
                Case frmGlobal.PWM_CLOSED_LOOP_TYPE_ANALOG_1 To frmGlobal.PWM_CLOSED_LOOP_TYPE_ANALOG_7
                    If pwm > 5 Then pwm = 5
                    If pwm < 0 Then pwm = 0
                    retVal = CByte(pwm * 50)
                Case frmGlobal.PWM_CLOSED_LOOP_TYPE_ANALOG_8
                    ' Analog 8 uses 0 to 22 at 10 counts per unit, so 12.6 gives 126.
                    If pwm > 22 Then pwm = 22
                    If pwm < 0 Then pwm = 0
                    retVal = CByte(pwm * 10)
                Case frmGlobal.PWM_CLOSED_LOOP_TYPE_WATER To frmGlobal.PWM_CLOSED_LOOP_TYPE_AIR
                    ' Input is taken in Celsius. With English units it is turned into Fahrenheit
                    ' before scaling at two degrees per count. Example: 90 becomes 194, which
                    ' gives 97. The 500 cap keeps the result at or below 250.
                    If frmGlobal.engineData.systemTempType = frmGlobal.UNITS_ENGLISH Then
                        pwm = pwm * 9 / 5 + 32
                    End If
                    If pwm > 500 Then pwm = 500
                    If pwm < 0 Then pwm = 0
                    retVal = CByte(pwm / 2)
                Case frmGlobal.PWM_CLOSED_LOOP_TYPE_MAP
                    ' With English units the kPa input is converted to psi first. Either way the
                    ' value is scaled at two counts per unit up to 100, so 50 gives 100.
                    If frmGlobal.engineData.systemPressureType = frmGlobal.UNITS_ENGLISH Then
                        pwm = frmGlobal.kpa2psi(pwm)
                    End If
                    If pwm > 100 Then pwm = 100
                    If pwm < 0 Then pwm = 0
                    retVal = CByte(pwm * 2)
                ' TPS uses the same 0 to 100 at two counts per percent as plain duty.
                Case frmGlobal.PWM_CLOSED_LOOP_TYPE_TPS
                    If pwm > 100 Then pwm = 100
                    If pwm < 0 Then pwm = 0
                    retVal = CByte(pwm * 2)
                ' The type's offset from USER_1 picks the channel whose calibration range sets
                ' tmpRange. The value is centred at 128, with plus or minus tmpRange spanning 0 to
                ' 256. Example: range 10 and input 5 give 192. Clamping to 255 covers the top end.
                Case frmGlobal.PWM_CLOSED_LOOP_TYPE_USER_1 To frmGlobal.PWM_CLOSED_LOOP_TYPE_USER_8
                    eeChan = tmpType - frmGlobal.PWM_CLOSED_LOOP_TYPE_USER_1
                    tmpRange = frmGlobal.userAnalogRange(frmGlobal.engineData.analogChannelCalRange(eeChan))
                    tmpVal = 128 + (pwm / tmpRange) * 128
                    If tmpVal > 255 Then tmpVal = 255
                    If tmpVal < 0 Then tmpVal = 0
                    retVal = CByte(tmpVal)
                    ' For range codes below 11, a result under the midpoint is raised to 128.
                    ' Example: range 5 and input -2 give 76.8, which ends up as 128.
                    If frmGlobal.engineData.analogChannelCalRange(eeChan) < 11 Then ' only 10V and 5V min should be 128
                        If retVal < 128 Then retVal = 128

                    End If

                Case frmGlobal.PWM_CLOSED_LOOP_TYPE_RPM

                    ' Capped at 5000 and stored at 20 RPM per count, so 3000 gives 150.
                    If pwm > 5000 Then pwm = 5000
                    If pwm < 0 Then pwm = 0
                    retVal = CByte(pwm / 20)
                ' An unrecognised closed-loop type returns 0 after the message box.
                Case Else
                    retVal = 0
                    MsgBox("ClosedLoopPWM error")

            End Select
        End If
        Return retVal
    End Function
    ''' <summary>
    ''' Inverse of ClosedLoopPwmToEcuUnitsByte, using the same override and branch choice. No
    ''' clamping is needed because a byte input already limits the range.
    ''' </summary>
    Public Function EcuUnitsToClosedLoopPwmByte(ByVal pwm As Byte, Optional ByVal overRideFlag As Boolean = False) As Single
        'convert ECU units to close loop pwm
        Dim retVal As Single
        Dim tmpFlag As Byte
        Dim tmpType As Byte
        Dim eeChan As Byte
        Dim tmpRange, tmp As Single
        ' check for override flag
        tmpFlag = frmGlobal.engineData.pwm(myIndex).closedLoopFlag
        If overRideFlag = True Then
            tmpFlag = frmGlobal.DISABLED
        End If

        tmpType = frmGlobal.engineData.pwm(myIndex).closedLoopType
        If tmpFlag = frmGlobal.DISABLED Then 'normal PWM
            retVal = pwm / 2
        Else 'closed loop, extra type checking
            Select Case tmpType
                ' 50 counts per volt, so 125 gives 2.5 V.
                Case frmGlobal.PWM_CLOSED_LOOP_TYPE_ANALOG_1 To frmGlobal.PWM_CLOSED_LOOP_TYPE_ANALOG_7
                    retVal = pwm / 50
                Case frmGlobal.PWM_CLOSED_LOOP_TYPE_ANALOG_8
                    retVal = pwm / 10
                Case frmGlobal.PWM_CLOSED_LOOP_TYPE_WATER To frmGlobal.PWM_CLOSED_LOOP_TYPE_AIR
                    ' Undoes the temperature scaling. Example: 97 gives 194, and with English
                    ' units that becomes 90.
                    retVal = pwm * 2
                    If frmGlobal.engineData.systemTempType = frmGlobal.UNITS_ENGLISH Then
                        retVal = (retVal - 32) * 5 / 9
                    End If
                Case frmGlobal.PWM_CLOSED_LOOP_TYPE_MAP
                    ' Halved, then converted from psi back to kPa when pressure units are English,
                    ' mirroring the forward conversion.
                    retVal = pwm / 2
                    If frmGlobal.engineData.systemPressureType = frmGlobal.UNITS_ENGLISH Then
                        retVal = frmGlobal.psi2kpa(retVal)
                    End If
                Case frmGlobal.PWM_CLOSED_LOOP_TYPE_TPS
                    retVal = pwm / 2

                ' Undoes the centring at 128. Example: 192 with range 10 gives 5, and 128 gives 0.
                Case frmGlobal.PWM_CLOSED_LOOP_TYPE_USER_1 To frmGlobal.PWM_CLOSED_LOOP_TYPE_USER_8
                    eeChan = tmpType - frmGlobal.PWM_CLOSED_LOOP_TYPE_USER_1
                    tmpRange = frmGlobal.userAnalogRange(frmGlobal.engineData.analogChannelCalRange(eeChan))

                    tmp = (pwm - 128) * tmpRange / 128
                    retVal = tmp
                Case frmGlobal.PWM_CLOSED_LOOP_TYPE_RPM

                    ' 20 RPM per count, so 150 gives 3000.
                    retVal = pwm * 20
                ' retVal is never assigned on this path, so an unknown type returns 0.
                Case Else
                    MsgBox("ClosedLoopPWM error")

            End Select
        End If
        Return retVal
    End Function
    ''' <summary>
    ''' Converts a Short in ECU units to user units. It has no override parameter: the channel's own
    ''' flag always decides. Closed-loop types use the shared frmGlobal helpers rather than fixed
    ''' factors, and all eight analog inputs go through EcuUnitsToVolts.
    ''' </summary>
    Public Function EcuUnitsToClosedLoopPwm(ByVal pwm As Short, Optional ByVal deadBandFlag As Boolean = False) As Single
        'convert ECU units to close loop pwm
        Dim retVal As Single
        Dim tmpFlag As Byte
        Dim tmpType As Byte
        Dim eeChan As Byte

        tmpFlag = frmGlobal.engineData.pwm(myIndex).closedLoopFlag
        tmpType = frmGlobal.engineData.pwm(myIndex).closedLoopType
        If tmpFlag = frmGlobal.DISABLED Then 'normal PWM
            retVal = pwm / 2
        Else 'closed loop, extra type checking
            Select Case tmpType
                Case frmGlobal.PWM_CLOSED_LOOP_TYPE_ANALOG_1 To frmGlobal.PWM_CLOSED_LOOP_TYPE_ANALOG_7
                    retVal = frmGlobal.EcuUnitsToVolts(pwm)
                Case frmGlobal.PWM_CLOSED_LOOP_TYPE_ANALOG_8
                    retVal = frmGlobal.EcuUnitsToVolts(pwm)
                Case frmGlobal.PWM_CLOSED_LOOP_TYPE_WATER To frmGlobal.PWM_CLOSED_LOOP_TYPE_AIR
                    ' A deadband is a difference between two temperatures, so no offset is
                    ' removed. Counts are divided by 5, and with English units only the 5/9 ratio
                    ' is applied. Example: 45 gives 9, or 5 with English units.
                    If deadBandFlag = True Then 'difference between two values
                        retVal = pwm / 5
                        If frmGlobal.engineData.systemTempType = frmGlobal.UNITS_ENGLISH Then
                            retVal = retVal * 5 / 9
                        End If
                    Else
                        retVal = frmGlobal.EcuUnitsToTemperature(pwm)
                    End If
                Case frmGlobal.PWM_CLOSED_LOOP_TYPE_MAP
                    retVal = frmGlobal.EcuUnitsToPressure(pwm)
                Case frmGlobal.PWM_CLOSED_LOOP_TYPE_TPS
                    retVal = frmGlobal.EcuUnitsToPercent(pwm)
                ' The channel index is found as in the byte functions, and that channel's
                ' calibration range code is passed to the helper.
                Case frmGlobal.PWM_CLOSED_LOOP_TYPE_USER_1 To frmGlobal.PWM_CLOSED_LOOP_TYPE_USER_8
                    eeChan = tmpType - frmGlobal.PWM_CLOSED_LOOP_TYPE_USER_1
                    retVal = frmGlobal.EcuUnitsToUserAnalog(pwm, frmGlobal.engineData.analogChannelCalRange(eeChan))
                Case frmGlobal.PWM_CLOSED_LOOP_TYPE_RPM
                    ' Same 20 RPM per count as the byte version.
                    retVal = pwm * 20
                Case Else
                    MsgBox("ClosedLoopPWM error")

            End Select
        End If


        ' For an unknown closed-loop type, retVal keeps its default of 0 after the message box.
        Return retVal
    End Function

End Class
