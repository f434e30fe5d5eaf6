' Converts PWM output settings between the values a user types and ECU integer units, turns ECU
' values into display text, and handles edits to this form's PWM control fields. Conversion and
' formatting read the current channel's entry frmGlobal.engineData.pwm(myIndex): closedLoopFlag
' picks open-loop percent or closed-loop sensor units, and closedLoopType picks the sensor scale.
' The edit handlers do nothing while setupFlag is set. Otherwise they store a changed value in
' that shared entry, send the channel with frmEthernet.WritePwm, then call UpdateText to
' redisplay. The format and unit pickers follow the same closedLoopType choice as the conversions.
Option Explicit On

Partial Public Class frmPwm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns the ECU integer for a user value, using the current channel's mode and sensor type.
    ''' deadBandFlag is honoured only for the temperature types, where the dead band is converted as
    ''' a span rather than an absolute temperature.
    ''' </summary>
    Public Function ClosedLoopPwmToEcuUnits(ByVal pwm As Single, Optional ByVal deadBandFlag As Boolean = False) As Short
        Dim channel As Byte
        Dim closedLoopFlag As Byte
        Dim closedLoopType As Byte

        closedLoopFlag = frmGlobal.engineData.pwm(myIndex).closedLoopFlag
        closedLoopType = frmGlobal.engineData.pwm(myIndex).closedLoopType

        ' Open loop: the value is clamped to 0..100 percent and stored in half-percent steps, so
        ' 37.5 gives 75, and 150 is clamped to 100 and gives 200.
        If closedLoopFlag = 0 Then
            If pwm > 100 Then
                pwm = 100
            End If
            If pwm < 0 Then
                pwm = 0
            End If
            Return CShort(pwm * 2)
        Else
            'closed loop
            Select Case closedLoopType
                ' Analog inputs 1 to 7 are converted against a 5 V scale, while input 8 uses a 22
                ' V scale.
                Case PWM_CLOSED_LOOP_TYPE_ANALOG_1 To PWM_CLOSED_LOOP_TYPE_ANALOG_7
                    Return frmGlobal.VoltsToEcuUnits(pwm, 5)
                Case PWM_CLOSED_LOOP_TYPE_ANALOG_8
                    Return frmGlobal.VoltsToEcuUnits(pwm, 22)
                Case PWM_CLOSED_LOOP_TYPE_WATER To PWM_CLOSED_LOOP_TYPE_AIR
                    ' A dead band is a temperature difference, so no offset conversion applies;
                    ' the value is only multiplied by 5. For example, 2 gives 10, and when
                    ' systemTempType is 1 it is then scaled by 9/5 to give 18.
                    If deadBandFlag = True Then
                        Dim span As Single = CSng(Math.Round(pwm * 5))
                        If (frmGlobal.engineData.systemTempType = 1) Then
                            span = CSng(Math.Round(span * 9 / 5))
                        End If
                        ' Clamps the span into the Short range so the CShort conversion cannot
                        ' overflow for large inputs.
                        Return CShort(Math.Max(Short.MinValue, Math.Min(Short.MaxValue, span)))
                    Else
                        Return frmGlobal.TemperatureToEcuUnits(pwm)
                    End If
                Case PWM_CLOSED_LOOP_TYPE_MAP
                    Return frmGlobal.PressureToEcuUnits(pwm)
                Case PWM_CLOSED_LOOP_TYPE_TPS
                    Return frmGlobal.PercentToEcuUnits(pwm)
                Case PWM_CLOSED_LOOP_TYPE_USER_1 To PWM_CLOSED_LOOP_TYPE_USER_8
                    ' The offset from USER_1 selects which analog channel's calibration range is
                    ' used, so USER_3 reads analogChannelCalRange(2).
                    channel = closedLoopType - PWM_CLOSED_LOOP_TYPE_USER_1
                    Return frmGlobal.UserAnalogToEcuUnits(pwm, frmGlobal.engineData.analogChannelCalRange(channel))
                Case PWM_CLOSED_LOOP_TYPE_RPM
                    ' RPM is stored in steps of 20, so 3000 becomes 150.
                    Return CShort(pwm / 20)
            End Select
            ' Only a closedLoopType outside every listed range reaches this point; the user is
            ' warned and the function returns 0.
            MsgBox("ClosedLoopPWM error")
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Converts an ECU byte back to a user value through EcuUnitsToClosedLoopPwmByte and formats it
    ''' with the number of decimals that suits the current mode and sensor type. When overRideFlag
    ''' is set, the value is treated and formatted as open-loop percent even on a closed-loop
    ''' channel.
    ''' </summary>
    Private Function decodeCtrlData(ByVal pwm As Byte, Optional ByVal overRideFlag As Boolean = False) As String
        Dim closedLoopType As Byte
        Dim data As String
        Dim value As Single
        Dim closedLoopFlag As Byte

        closedLoopFlag = frmGlobal.engineData.pwm(myIndex).closedLoopFlag
        If overRideFlag = True Then
            closedLoopFlag = 0
        End If
        closedLoopType = frmGlobal.engineData.pwm(myIndex).closedLoopType
        data = ""
        value = EcuUnitsToClosedLoopPwmByte(pwm, overRideFlag)
        If closedLoopFlag = 0 Then
            data = value.ToString("F1")
        Else
            'closed loop
            Select Case closedLoopType
                Case PWM_CLOSED_LOOP_TYPE_ANALOG_1 To PWM_CLOSED_LOOP_TYPE_ANALOG_7
                    data = value.ToString("F2")
                Case PWM_CLOSED_LOOP_TYPE_ANALOG_8
                    data = value.ToString("F1")
                ' In this function, air temperature gets one decimal only when systemTempType is
                ' 1, while water temperature always gets one decimal.
                Case PWM_CLOSED_LOOP_TYPE_AIR
                    If (frmGlobal.engineData.systemTempType = 1) Then
                        data = value.ToString("F1")
                    Else
                        data = value.ToString("F0")
                    End If
                Case PWM_CLOSED_LOOP_TYPE_WATER
                    data = value.ToString("F1")
                Case PWM_CLOSED_LOOP_TYPE_MAP
                    data = value.ToString("F1")
                Case PWM_CLOSED_LOOP_TYPE_TPS
                    data = value.ToString("F1")
                Case PWM_CLOSED_LOOP_TYPE_USER_1 To PWM_CLOSED_LOOP_TYPE_USER_8
                    data = value.ToString("F1")
                Case PWM_CLOSED_LOOP_TYPE_RPM
                    data = value.ToString("F0")
                Case Else
                    data = "unKnown"
            End Select
        End If
        Return data
    End Function

    ''' <summary>
    ''' Formats a raw ECU reading as text, choosing the scale by the source type dataType. Types
    ''' without a case here show "TBD".
    ''' </summary>
    Private Function decodeEcuData(ByVal data As Short, ByVal dataType As Byte) As String
        Dim scaled As Double
        Dim value As Single
        Dim frequency As Single
        Dim result As String = ""

        Select Case dataType
            Case PWM_TYPE_RPM
                result = data.ToString("F0")
            Case PWM_TYPE_BATTERY_VOLT
                ' Battery voltage arrives in hundredths of a volt, so 1375 is shown as 13.75.
                scaled = data / 100
                result = scaled.ToString("F2")
            Case PWM_TYPE_TPS
                value = EcuUnitsToPercent(data)
                result = value.ToString("F1")
            Case PWM_TYPE_MAP
                value = EcuUnitsToPressure(data)
                result = value.ToString("F1")
            Case PWM_TYPE_BAROMETER
                value = EcuUnitsToPressure(data)
                result = value.ToString("F1")
            Case PWM_TYPE_AIR_TEMP, PWM_TYPE_WATER_TEMP, PWM_TYPE_USER_1_TEMP, PWM_TYPE_USER_2_TEMP
                value = EcuUnitsToTemperature(data)
                result = value.ToString("F1")
            Case PWM_TYPE_ANALOG_1 To PWM_TYPE_ANALOG_7
                value = EcuUnitsToVolts(data)
                result = value.ToString("F2")
            Case PWM_TYPE_ANALOG_8
                value = EcuUnitsToVolts(data)
                result = value.ToString("F2")
            Case PWM_TYPE_TRACTION_CONTROL_IGNITION
                ' Traction control ignition arrives in tenths, so 125 is shown as 12.5.
                scaled = data / 10
                result = scaled.ToString("F1")
            Case PWM_TYPE_FREQ_1 To PWM_TYPE_FREQ_4
                frequency = EcuUnitsToFrequency(data)
                result = frequency.ToString("F1")
            Case PWM_TYPE_TIME
                value = EcuUnitsToTime(CUShort(data))
                result = value.ToString("F2")
            Case PWM_TYPE_IAC
                result = EcuUnitsToIacPosition(CByte(data))
            Case Else
                result = "TBD"
        End Select
        Return result
    End Function

    ''' <summary>
    ''' Handles a change of the closed-loop sensor type. The type is stored before UpdateText so the
    ''' redisplay uses the new scale, and only then is the channel sent to the ECU.
    ''' </summary>
    Private Sub ctrlTypeSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If setupFlag = True Then
            Exit Sub
        End If
        ' Ends here when the selection matches the stored type, so reselecting the same item
        ' causes no ECU write.
        If frmGlobal.engineData.pwm(myIndex).closedLoopType = ctrlType.SelectedIndex Then
            Exit Sub
        End If
        frmGlobal.engineData.pwm(myIndex).closedLoopType = CByte(ctrlType.SelectedIndex)

        Call UpdateText()
        frmEthernet.WritePwm(CByte(myIndex))
    End Sub

    Private Sub ctrlTextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim index As Integer
        Dim value As Single
        Dim data As Short

        If setupFlag = True Then
            Exit Sub
        End If
        With CType(sender, MyTextBox)
            index = CInt(.Tag)
            value = CSng(ctrlText(index).SingleValue)
        End With
        ' The gains use the typed value rounded to a Short; the PWM limits and the dead band
        ' overwrite data with their own conversion below.
        data = CShort(value)
        Select Case index
            Case 1
                data = PwmToEcuUnits(value)
                ' Each case writes to the ECU only when the converted value differs from the
                ' stored one, so leaving a field unchanged sends nothing.
                If data <> frmGlobal.engineData.pwm(myIndex).minPwm Then
                    frmGlobal.engineData.pwm(myIndex).minPwm = CByte(data)
                    Call frmEthernet.WritePwm(CByte(myIndex))
                End If
            Case 0
                data = PwmToEcuUnits(value)
                If data <> frmGlobal.engineData.pwm(myIndex).maxPwm Then
                    frmGlobal.engineData.pwm(myIndex).maxPwm = CByte(data)
                    Call frmEthernet.WritePwm(CByte(myIndex))
                End If
            Case 2
                If data <> frmGlobal.engineData.pwm(myIndex).gainP Then
                    frmGlobal.engineData.pwm(myIndex).gainP = data
                    Call frmEthernet.WritePwm(CByte(myIndex))
                End If
            Case 4
                If data <> frmGlobal.engineData.pwm(myIndex).gainD Then
                    frmGlobal.engineData.pwm(myIndex).gainD = data
                    Call frmEthernet.WritePwm(CByte(myIndex))
                End If
            Case 3
                If data <> frmGlobal.engineData.pwm(myIndex).gainI Then
                    frmGlobal.engineData.pwm(myIndex).gainI = data
                    Call frmEthernet.WritePwm(CByte(myIndex))
                End If
            Case 5
                ' Converted as a span through ClosedLoopPwmToEcuUnits with deadBandFlag set, so
                ' temperature dead bands skip the absolute temperature conversion.
                data = ClosedLoopPwmToEcuUnits(value, True)
                If data <> frmGlobal.engineData.pwm(myIndex).deadBand Then
                    frmGlobal.engineData.pwm(myIndex).deadBand = data
                    Call frmEthernet.WritePwm(CByte(myIndex))
                End If
            Case Else
                Debug.Print("Not Defined")
        End Select
        ' Runs in every case, including an unchanged value, so the field is redrawn from the
        ' stored value in its own format.
        Call UpdateText()
    End Sub

    ''' <summary>
    ''' Sets the entry range and display format for each field, using the same index mapping as
    ''' ctrlTextLostFocus. The dead band field takes its format from the closedLoopType in effect
    ''' when this runs.
    ''' </summary>
    Private Sub setupCtrlLimtis()
        With ctrlText(1)
            .myMaxValue = 100
            .myMinValue = 0
            .myFormat = "F1"
        End With
        With ctrlText(0)
            .myMaxValue = 100
            .myMinValue = 0
            .myFormat = "F1"
        End With
        With ctrlText(2)
            .myMaxValue = 100
            .myMinValue = 0
            .myFormat = "F0"
        End With
        With ctrlText(4)
            .myMaxValue = 100
            .myMinValue = 0
            .myFormat = "F0"
        End With
        With ctrlText(3)
            .myMaxValue = 100
            .myMinValue = 0
            .myFormat = "F0"
        End With
        With ctrlText(5)
            .myMaxValue = 30000
            .myMinValue = -30000
            .myFormat = pickClosedLoopFormat()
        End With
    End Sub

    ''' <summary>
    ''' Returns the unit suffix for closed-loop values. Analog inputs are volts, and temperature,
    ''' MAP and TPS reuse the units of the matching live-data entries. The user channels, RPM and
    ''' any other type get no suffix.
    ''' </summary>
    Public Function pickClosedLoopUnits() As String
        Dim closedLoopType As Byte

        closedLoopType = frmGlobal.engineData.pwm(myIndex).closedLoopType
        Select Case closedLoopType
            Case PWM_CLOSED_LOOP_TYPE_ANALOG_1 To PWM_CLOSED_LOOP_TYPE_ANALOG_7
                Return " V"
            Case PWM_CLOSED_LOOP_TYPE_ANALOG_8
                Return " V"
            Case PWM_CLOSED_LOOP_TYPE_AIR
                Return frmGlobal.realTimeData.air.unit
            Case PWM_CLOSED_LOOP_TYPE_WATER
                Return frmGlobal.realTimeData.water.unit
            Case PWM_CLOSED_LOOP_TYPE_MAP
                Return frmGlobal.realTimeData.map.unit
            Case PWM_CLOSED_LOOP_TYPE_TPS
                Return frmGlobal.realTimeData.tps.unit
            Case PWM_CLOSED_LOOP_TYPE_USER_1 To PWM_CLOSED_LOOP_TYPE_USER_8
                Return ""
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' Returns the numeric format for closed-loop values, choosing by the same type ranges as
    ''' ClosedLoopPwmToEcuUnits. An unlisted type gives an empty format string.
    ''' </summary>
    Public Function pickClosedLoopFormat() As String
        Dim closedLoopType As Byte

        closedLoopType = frmGlobal.engineData.pwm(myIndex).closedLoopType
        Select Case closedLoopType
            Case PWM_CLOSED_LOOP_TYPE_ANALOG_1 To PWM_CLOSED_LOOP_TYPE_ANALOG_7
                Return "F2"
            Case PWM_CLOSED_LOOP_TYPE_ANALOG_8
                Return "F2"
            Case PWM_CLOSED_LOOP_TYPE_WATER To PWM_CLOSED_LOOP_TYPE_AIR
                If (frmGlobal.engineData.systemTempType = 1) Then
                    Return "F1"
                Else
                    Return "F0"
                End If
            Case PWM_CLOSED_LOOP_TYPE_MAP
                Return frmGlobal.realTimeData.map.format
            Case PWM_CLOSED_LOOP_TYPE_TPS
                Return "F1"
            Case PWM_CLOSED_LOOP_TYPE_USER_1 To PWM_CLOSED_LOOP_TYPE_USER_8
                Return "F2"
            Case PWM_CLOSED_LOOP_TYPE_RPM
                Return "F0"
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' Draws each tab header centred, in bold for the selected tab and regular otherwise. The font
    ''' and StringFormat created for each call are disposed before returning.
    ''' </summary>
    Private Sub pwmTab_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles pwmTabControl.DrawItem

        If setupFlag = True Then
            Exit Sub
        End If

        Dim g As Graphics
        Dim myTabControl As TabControl
        Dim myFont As Font
        Dim sf As New StringFormat()
        Dim tabName As String
        Dim displayRectangle As Drawing.Rectangle

        g = e.Graphics
        myTabControl = CType(sender, TabControl)
        sf.Alignment = StringAlignment.Center
        sf.LineAlignment = StringAlignment.Center
        tabName = myTabControl.TabPages(e.Index).Text

        displayRectangle = New Drawing.Rectangle(e.Bounds.Left, e.Bounds.Top, e.Bounds.Width, e.Bounds.Height)
        If e.State = DrawItemState.Selected Then
            myFont = New Font(myTabControl.Font, FontStyle.Bold)
            g.DrawString(tabName, myFont, Brushes.Black, displayRectangle, sf)
        Else
            myFont = New Font(myTabControl.Font, FontStyle.Regular)
            g.DrawString(tabName, myFont, Brushes.Black, displayRectangle, sf)
        End If
        myFont.Dispose()
        sf.Dispose()

    End Sub
End Class
