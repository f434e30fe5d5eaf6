Option Explicit On

Partial Public Class frmDigitalOutput

    ''' <summary>
    ''' Shows each output's name, type and its two switching values in the units of its type, the
    ''' light bulb test and the two PWM frequencies. Only types with switching values show the
    ''' boxes; a PWM table output shows its Setup button. Outputs missing from the features list are
    ''' then disabled.
    ''' </summary>
    Public Sub UpdateForm()
        Dim ix, j As Integer
        Dim outType As Byte
        Dim unitText As String = Nothing

        UpdateLimits()
        ' Suppresses SelectedIndexChanged so that loading the stored type does not write it back.
        updateFormFlag = True
        For ix = 0 To UBound(engineData.digitalOutputType)
            outType = engineData.digitalOutputType(ix)
            Frame(ix).Text = "Digital Output #" & (ix + 1).ToString & " (" & Trim(engineData.digitalOutputName(ix).nameString) & ") "
            Frame(ix).Enabled = True
            Combo(ix).SelectedIndex = outType
            For j = 2 * ix To 2 * ix + 1
                With TextBox1(j)
                    .myValue = outputValueToUnits(outType, engineData.digitalOutputValues(j), unitText)
                    .Text = .myValue.ToString(.myFormat)
                    .Visible = (unitText IsNot Nothing)
                End With
                Label1(j).Visible = (unitText IsNot Nothing)
            Next j
            Label1(2 * ix).Text = "On"
            Label1(2 * ix + 1).Text = "Off"
            With unitLabel(ix)
                .Text = unitText
                .Location = New Point(TextBox1(2 * ix).Right + 5, TextBox1(2 * ix).Top + 3)
            End With
            pwmButton(ix).Visible = (outType = DIGITAL_OUTPUT_TYPE_TABLE_PWM)
            lightCheckBox(ix).Checked = (engineData.digitalOutputTestLightFlag(ix) > 0)
        Next ix
        updateFormFlag = False
        ' The handlers write only a changed value, so reloading sends nothing.
        freqCombo(0).SelectedIndex = engineData.pwmFrequencyIndexA
        freqCombo(1).SelectedIndex = engineData.pwmFrequencyIndexB
        setupFeatures()
    End Sub

    ''' <summary>
    ''' The inverse of TextBoxLostFocus: a stored switching value in the units of the output type.
    ''' unitText is set to the unit, or to Nothing for a type that has no switching values.
    ''' </summary>
    Private Function outputValueToUnits(ByVal outType As Byte, ByVal value As Short, ByRef unitText As String) As Single
        unitText = Nothing
        If outType = DIGITAL_OUTPUT_TYPE_RPM Then
            unitText = "rpm"
        ElseIf outType = DIGITAL_OUTPUT_TYPE_MAP Then
            unitText = If(engineData.systemPressureType = 0, "psi", "kPa")
            Return EcuUnitsToPressure(value)
        ElseIf outType = DIGITAL_OUTPUT_TYPE_TPS Then
            unitText = "%"
            Return EcuUnitsToPercent(value)
        ElseIf (outType >= DIGITAL_OUTPUT_TYPE_ANALOG_1 AndAlso outType <= DIGITAL_OUTPUT_TYPE_ANALOG_8) Or outType = DIGITAL_OUTPUT_TYPE_BATTERY_VOLTAGE Then
            unitText = "V"
            Return EcuUnitsToVolts(value)
        ElseIf outType >= DIGITAL_OUTPUT_TYPE_FREQUENCY_1 AndAlso outType <= DIGITAL_OUTPUT_TYPE_FREQUENCY_4 Then
            unitText = "Hz"
            Return EcuUnitsToFrequency(value)
        ElseIf outType = DIGITAL_OUTPUT_TYPE_AIR Or outType = DIGITAL_OUTPUT_TYPE_WATER Or _
               outType = DIGITAL_OUTPUT_TYPE_USER_TEMP_1 Or outType = DIGITAL_OUTPUT_TYPE_USER_TEMP_2 Then
            unitText = myDegChar & If(engineData.systemTempType = 0, "F", "C")
            Return EcuUnitsToTemperature(value)
        End If
        Return value
    End Function

End Class
