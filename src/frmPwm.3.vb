' Handles the advanced arm/start conditions, the full form refresh and several change events of
' the PWM output editor for the output selected by myIndex. The change handlers read a control and
' compare it with the matching field of frmGlobal.engineData.pwm(myIndex); only when they differ
' do they store the new value and call frmEthernet.WritePwm(myIndex), and the setupFlag check
' skips that store and write while the form is being filled. UpdateText copies engineData into
' every grid, combo and text box and then calls updateAdvancedTab, which picks the condition
' choices and formats thresholds through pickAdvancedValue. Conversions run through frmGlobal's
' helpers in both directions, so the display side and the entry side must choose matching helpers
' for each channel type.
Partial Public Class frmPwm
    Inherits System.Windows.Forms.Form


#Region "Advanced"
    ''' <summary>
    ''' Turns the stored arm (index 0) or start (index 1) threshold into engineering units and a
    ''' display string, choosing the conversion and the number of decimals from the paired channel
    ''' type. value is reset to 0 first, but displayStr is left as passed for digital inputs and
    ''' unknown channels, so callers pass an empty string to get blank text. Example: an RPM channel
    ''' with a stored 3000 gives value 3000 and "3000"; an analog channel gives a volts figure with
    ''' two decimals.
    ''' </summary>
    Private Sub pickAdvancedValue(ByVal index As Byte, ByRef value As Single, ByRef displayStr As String)

        Dim cntlValue As Short
        Dim chan As Byte
        Dim str As String = ""
        value = 0.0

        If index = 0 Then
            cntlValue = frmGlobal.engineData.pwm(myIndex).armValue
            chan = frmGlobal.engineData.pwm(myIndex).armChannel
        Else
            cntlValue = frmGlobal.engineData.pwm(myIndex).startValue
            chan = frmGlobal.engineData.pwm(myIndex).startChannel
        End If

        Select Case chan
            Case frmGlobal.PWM_ARM_START_TYPE_AIR, _
            frmGlobal.PWM_ARM_START_TYPE_WATER, _
            frmGlobal.PWM_ARM_START_TYPE_USER_TEMP_1, _
            frmGlobal.PWM_ARM_START_TYPE_USER_TEMP_2
                value = frmGlobal.EcuUnitsToTemperature(cntlValue)
                displayStr = value.ToString("F0")

            Case frmGlobal.PWM_ARM_START_TYPE_ANALOG_1 To frmGlobal.PWM_ARM_START_TYPE_ANALOG_8
                value = frmGlobal.EcuUnitsToVolts(cntlValue)
                displayStr = value.ToString("F2")

            Case frmGlobal.PWM_ARM_START_TYPE_BAT
                value = frmGlobal.EcuUnitsToVolts(cntlValue)
                displayStr = value.ToString("F2")

            ' Digital inputs carry no threshold, only an On/Off condition, so there is nothing to
            ' format.
            Case frmGlobal.PWM_ARM_START_TYPE_DIGITAL_IN_1 To frmGlobal.PWM_ARM_START_TYPE_DIGITAL_IN_7
                Return

            Case frmGlobal.PWM_ARM_START_TYPE_FREQ_1 To frmGlobal.PWM_ARM_START_TYPE_FREQ_4
                value = frmGlobal.EcuUnitsToFrequency(cntlValue)
                displayStr = value.ToString("F1")

            Case frmGlobal.PWM_ARM_START_TYPE_MAP
                value = frmGlobal.EcuUnitsToPressure(cntlValue)
                displayStr = value.ToString("F2")

            Case frmGlobal.PWM_ARM_START_TYPE_TPS
                value = frmGlobal.EcuUnitsToPercent(cntlValue)
                displayStr = value.ToString("F1")

            ' RPM is stored unscaled, so the raw count is the displayed value.
            Case frmGlobal.PWM_ARM_START_TYPE_RPM
                value = cntlValue
                displayStr = value.ToString("F0")

            Case Else
                Debug.Print("Unknown")

        End Select

    End Sub
    ''' <summary>
    ''' Rebuilds the arm and start rows from engineData. ALWAYS hides both the condition and the
    ''' threshold. Channels numerically at or above DIGITAL_IN_1 show only an On/Off condition. The
    ''' rest show Greater Than/Less Than with a formatted threshold. The stored condition is used
    ''' directly as SelectedIndex, so 0 means Greater Than or On and 1 means Less Than or Off.
    ''' </summary>
    Private Sub updateAdvancedTab()
        Dim showEnable As Boolean = True
        Dim showText As Boolean = True
        Dim str As String = ""
        Dim value As Single = 0.0

        'arm value
        If frmGlobal.engineData.pwm(myIndex).armChannel = frmGlobal.PWM_ARM_START_TYPE_ALWAYS Then
            '       no enable
            showEnable = False
            showText = False

        ElseIf frmGlobal.engineData.pwm(myIndex).armChannel >= frmGlobal.PWM_ARM_START_TYPE_DIGITAL_IN_1 Then
            'enable
            '   show enable
            showText = False
            ' Items are rebuilt each time because the same combo switches between the two choice
            ' lists as the channel changes.
            With advancedCondition(0)
                .Items.Clear()
                .Items.Add("On")
                .Items.Add("Off")
                .SelectedIndex = frmGlobal.engineData.pwm(myIndex).armCondition
            End With

        Else
            With advancedCondition(0)
                .Items.Clear()
                .Items.Add("Greater Than")
                .Items.Add("Less Than")
                .SelectedIndex = frmGlobal.engineData.pwm(myIndex).armCondition
            End With

            pickAdvancedValue(0, value, str)
            advancedText(0).Text = str

        End If
        advancedCondition(0).Visible = showEnable
        advancedText(0).Visible = showText

        ' Reset so the start row does not inherit the arm row's visibility flags or text.
        showEnable = True
        showText = True
        str = ""
        value = 0.0

        'start value
        If frmGlobal.engineData.pwm(myIndex).startChannel = frmGlobal.PWM_ARM_START_TYPE_ALWAYS Then
            'no enable
            showEnable = False
            showText = False

        ElseIf frmGlobal.engineData.pwm(myIndex).startChannel >= frmGlobal.PWM_ARM_START_TYPE_DIGITAL_IN_1 Then
            'enable
            '   show enable
            showText = False
            With advancedCondition(1)
                .Items.Clear()
                .Items.Add("On")
                .Items.Add("Off")
                .SelectedIndex = frmGlobal.engineData.pwm(myIndex).startCondition
            End With

        Else
            With advancedCondition(1)
                .Items.Clear()
                .Items.Add("Greater Than")
                .Items.Add("Less Than")
                .SelectedIndex = frmGlobal.engineData.pwm(myIndex).startCondition
            End With
            pickAdvancedValue(1, value, str)
            advancedText(1).Text = str

        End If
        advancedCondition(1).Visible = showEnable
        advancedText(1).Visible = showText

        ' Channel combos are set last; their change handler writes only when the index differs
        ' from engineData, so assigning the stored value here sends no write.
        advancedChannel(0).SelectedIndex = frmGlobal.engineData.pwm(myIndex).armChannel
        advancedChannel(1).SelectedIndex = frmGlobal.engineData.pwm(myIndex).startChannel

    End Sub
    ''' <summary>
    ''' Stores the chosen condition for the arm row (Tag 0) or the start row (Tag 1); the combo
    ''' index is stored directly as the condition byte.
    ''' </summary>
    Private Sub advancedConditionSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim myCombo As MyComboBox = CType(sender, MyComboBox)
        Dim index As Integer = CType(myCombo.Tag, Integer)


        If Not setupFlag Then

            If index = 0 Then
                If advancedCondition(0).SelectedIndex <> frmGlobal.engineData.pwm(myIndex).armCondition Then
                    frmGlobal.engineData.pwm(myIndex).armCondition = CType(advancedCondition(0).SelectedIndex, Byte)
                    frmEthernet.WritePwm(myIndex)
                End If
            Else
                If advancedCondition(1).SelectedIndex <> frmGlobal.engineData.pwm(myIndex).startCondition Then
                    frmGlobal.engineData.pwm(myIndex).startCondition = CType(advancedCondition(1).SelectedIndex, Byte)
                    frmEthernet.WritePwm(myIndex)
                End If
            End If

        End If

    End Sub
    ''' <summary>
    ''' Reads the typed threshold, converts it back to ECU units with the inverse of the helper
    ''' pickAdvancedValue uses for this channel, and writes it if it changed. updateAdvancedTab then
    ''' refills the box from the stored value, so the user sees the figure as stored rather than as
    ''' typed.
    ''' </summary>
    Private Sub advancedTextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim value As Single
        Dim cntlValue As Short
        Dim str As String
        Dim index As Integer
        Dim chan As Byte

        If Not setupFlag Then

            index = CType(CType(sender, MyTextBox).Tag, Integer)
            value = advancedText(index).SingleValue

            ' Digital and unknown channels leave this at 0, which is then compared with the stored
            ' value like any other result.
            cntlValue = 0

            If index = 0 Then
                'arm value
                chan = frmGlobal.engineData.pwm(myIndex).armChannel
            Else
                chan = frmGlobal.engineData.pwm(myIndex).startChannel
            End If

            Select Case chan
                Case frmGlobal.PWM_ARM_START_TYPE_AIR, _
                frmGlobal.PWM_ARM_START_TYPE_WATER, _
                frmGlobal.PWM_ARM_START_TYPE_USER_TEMP_1, _
                frmGlobal.PWM_ARM_START_TYPE_USER_TEMP_2
                    cntlValue = frmGlobal.TemperatureToEcuUnits(value)

                Case frmGlobal.PWM_ARM_START_TYPE_ANALOG_1 To frmGlobal.PWM_ARM_START_TYPE_ANALOG_8
                    ' Analog and battery channels both pass 5.0 as the second argument here, while
                    ' the display side uses the one-argument EcuUnitsToVolts for both.
                    cntlValue = frmGlobal.VoltsToEcuUnits(value, 5.0F)

                Case frmGlobal.PWM_ARM_START_TYPE_BAT
                    cntlValue = frmGlobal.VoltsToEcuUnits(value, 5.0F)

                Case frmGlobal.PWM_ARM_START_TYPE_DIGITAL_IN_1 To frmGlobal.PWM_ARM_START_TYPE_DIGITAL_IN_7

                Case frmGlobal.PWM_ARM_START_TYPE_FREQ_1 To frmGlobal.PWM_ARM_START_TYPE_FREQ_4
                    cntlValue = frmGlobal.frequencyToEcuUnits(value)

                Case frmGlobal.PWM_ARM_START_TYPE_MAP
                    cntlValue = frmGlobal.PressureToEcuUnits(value)

                Case frmGlobal.PWM_ARM_START_TYPE_TPS
                    cntlValue = frmGlobal.PercentToEcuUnits(value)

                Case frmGlobal.PWM_ARM_START_TYPE_RPM
                    ' CShort rounds to the nearest whole number with ties to even, so 2500.5
                    ' becomes 2500 and 2501.5 becomes 2502; values outside the Short range raise
                    ' an OverflowException.
                    cntlValue = CShort(value)

                Case Else
                    Debug.Print("Unknown")

            End Select

            'arm value
            If index = 0 Then
                ' Comparing first keeps an unchanged entry from sending a write or redrawing the
                ' tab.
                If frmGlobal.engineData.pwm(myIndex).armValue <> cntlValue Then
                    frmGlobal.engineData.pwm(myIndex).armValue = cntlValue
                    frmEthernet.WritePwm(myIndex)

                    updateAdvancedTab()
                End If
            Else
                If frmGlobal.engineData.pwm(myIndex).startValue <> cntlValue Then
                    frmGlobal.engineData.pwm(myIndex).startValue = cntlValue
                    frmEthernet.WritePwm(myIndex)

                    updateAdvancedTab()
                End If

            End If

        End If

    End Sub
    ''' <summary>
    ''' Changes the signal source for the arm or start row. SelectedIndex is stored as the channel
    ''' number, so the combo's item order must match the PWM_ARM_START_TYPE numbering.
    ''' </summary>
    Private Sub advancedChannelSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim myCombo As MyComboBox = CType(sender, MyComboBox)
        Dim index As Integer = CType(myCombo.Tag, Integer)


        If Not setupFlag Then

            If index = 0 Then
                If advancedChannel(0).SelectedIndex <> frmGlobal.engineData.pwm(myIndex).armChannel Then
                    frmGlobal.engineData.pwm(myIndex).armChannel = advancedChannel(0).SelectedIndex
                    ' The tab is redrawn before the write so the condition choices and threshold
                    ' visibility match the new channel type; the stored threshold is not changed,
                    ' so it is now read in the new channel's units.
                    updateAdvancedTab()
                    frmEthernet.WritePwm(myIndex)
                End If
            Else
                If advancedChannel(1).SelectedIndex <> frmGlobal.engineData.pwm(myIndex).startChannel Then
                    frmGlobal.engineData.pwm(myIndex).startChannel = advancedChannel(1).SelectedIndex
                    updateAdvancedTab()
                    frmEthernet.WritePwm(myIndex)
                End If
            End If

        End If

    End Sub
#End Region
#Region "text"
    ''' <summary>
    ''' Fills the info box with a fixed note on where the PWM frequency is configured; it reads no
    ''' engine data.
    ''' </summary>
    Private Sub upDataInfoText()

        Dim str As String

        str = vbCrLf & "Configure PWM Frequency In: " & vbCrLf _
            & "  - Tuning" & vbCrLf _
            & "  - Digital Outputs" & vbCrLf _
            & "  - On/Off Control"

        infoText.Text = str
    End Sub
#End Region
#Region "pick"
    ''' <summary>
    ''' Copies every setting of this PWM output from engineData into the form: the axis types, the
    ''' main table and both axes, the enable flags, the closed-loop settings, the disable value, the
    ''' advanced tab and the feed-forward grids. Assigning SelectedIndex and Checked can raise the
    ''' change handlers, which write only when a control differs from engineData, and after this
    ''' copy none does.
    ''' </summary>
    Public Sub UpdateText()
        Dim i As Integer
        Dim j As Integer
        Dim temp As Single
        Dim str As String
        Dim closedLoop As Boolean

        typeCombo(0).SelectedIndex = frmGlobal.engineData.pwm(myIndex).xType
        typeCombo(1).SelectedIndex = frmGlobal.engineData.pwm(myIndex).yType

        ' DataGridView indexers take (column, row), so array(i, j) maps to column i and row j; the
        ' loop bounds come from the grid sizes, so each engineData array must be at least that
        ' large.
        For i = 0 To grid.ColumnCount - 1
            For j = 0 To grid.RowCount - 1
                grid(i, j).Value = decodeCtrlData(frmGlobal.engineData.pwm(myIndex).array(i, j), False)
            Next
        Next
        ' The x axis is the single column of xGrid and the y axis the single row of yGrid. Each
        ' breakpoint is decoded with its axis type, so changing the type alters how the same
        ' stored numbers are displayed.
        For i = 0 To xGrid.RowCount - 1
            xGrid(0, i).Value = (decodeEcuData(frmGlobal.engineData.pwm(myIndex).xArray(i), frmGlobal.engineData.pwm(myIndex).xType))
        Next
        For i = 0 To yGrid.ColumnCount - 1
            yGrid(i, 0).Value = (decodeEcuData(frmGlobal.engineData.pwm(myIndex).yArray(i), frmGlobal.engineData.pwm(myIndex).yType))
        Next


        If frmGlobal.engineData.pwm(myIndex).enable > 0 Then
            pwmEnable.Checked = True
        Else
            pwmEnable.Checked = False
        End If

        i = myIndex

        If frmGlobal.engineData.pwm(i).closedLoopFlag > 0 Then
            ctrlEnable.Checked = True
            closedLoop = True
        Else
            ctrlEnable.Checked = False
            closedLoop = False
        End If
        ctrlCombo(1).SelectedIndex = CInt(frmGlobal.engineData.pwm(i).filter)

        ctrlCombo(0).SelectedIndex = CInt(frmGlobal.engineData.pwm(i).direction)
        ' ctrlText(1) holds the minimum PWM and ctrlText(0) the maximum; the gains below are shown
        ' as whole numbers.
        ctrlText(1).Text = frmGlobal.EcuUnitsToPwm(frmGlobal.engineData.pwm(i).minPwm).ToString("F1")
        ctrlText(0).Text = frmGlobal.EcuUnitsToPwm(frmGlobal.engineData.pwm(i).maxPwm).ToString("F1")
        ctrlText(2).Text = frmGlobal.engineData.pwm(i).gainP.ToString("F0")
        ctrlText(4).Text = frmGlobal.engineData.pwm(i).gainD.ToString("F0")
        ctrlText(3).Text = frmGlobal.engineData.pwm(i).gainI.ToString("F0")
        ' The deadband format and unit label come from the closed-loop helpers, and the label
        ' drops the brackets when no unit string is returned.
        temp = EcuUnitsToClosedLoopPwm(frmGlobal.engineData.pwm(i).deadBand, True)
        str = pickClosedLoopFormat()
        ctrlText(5).Text = Format(temp, str)
        str = pickClosedLoopUnits()
        If str = "" Then
            ctrlTextLabel(5).Text = "DeadBand "
        Else
            ctrlTextLabel(5).Text = "DeadBand (" & str & ")"
        End If

        advancedDisableText.Text = frmGlobal.EcuUnitsToPwm(frmGlobal.engineData.pwm(i).disableValue).ToString("F1")

        updateValues()
        setupLables()

        updateAdvancedTab()


        ' The loop runs over myGrid(0)'s columns for both rows, so myGrid(1) needs at least as
        ' many columns; only the PWM row is decoded with the True flag.
        For j = 0 To myGrid(0).ColumnCount - 1
            myGrid(1)(j, 0).Value = decodeCtrlData(frmGlobal.engineData.pwm(myIndex).feedForwardRefArray(j), False)
            myGrid(0)(j, 0).Value = decodeCtrlData(frmGlobal.engineData.pwm(myIndex).feedForwardPwmArray(j), True)
        Next


        updateNames()
    End Sub
#End Region
#Region "events"
    ''' <summary>
    ''' Turns the output on or off and keeps the digital output type in step. Enabling sets it to
    ''' TABLE_PWM and disabling sets it to OFF, each followed by WriteDigitalArrays and a refresh of
    ''' frmDigitalOutput when that form is visible.
    ''' </summary>
    Private Sub pwmEnableCheckChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim rslt As Boolean = False

        Dim enable As Byte
        If Not setupFlag Then
            If pwmEnable.Checked Then
                enable = 1
            Else
                enable = 0
            End If

            If frmGlobal.engineData.pwm(myIndex).enable <> enable Then

                frmGlobal.engineData.pwm(myIndex).enable = enable

                If enable = 1 Then
                    ' With the three-wire idle air control type, outputs 4 and 5 are taken; the
                    ' STAR type below takes outputs 4 through 7. Enabling one of these is undone,
                    ' the user is told, and the form closes.
                    If (frmGlobal.engineData.iacType = frmGlobal.IAC_TYPE_THREE_WIRE) And ((myIndex = 4) Or (myIndex = 5)) Then
                        rslt = True
                        frmGlobal.engineData.pwm(myIndex).enable = 0
                        frmMain.myMsgBox("This output is currently setup for Idle Air Control!", myMsgBoxType.Ok)
                        Me.Close()

                    End If

                    If (frmGlobal.engineData.iacType = frmGlobal.IAC_TYPE_STAR) And ((myIndex = 4) Or (myIndex = 5) Or (myIndex = 6) Or (myIndex = 7)) Then
                        rslt = True
                        frmGlobal.engineData.pwm(myIndex).enable = 0
                        frmMain.myMsgBox("This output is currently setup for Idle Air Control!", myMsgBoxType.Ok)
                        Me.Close()

                    End If

                    ' rslt skips the digital output change after a rejection; the WritePwm further
                    ' down still runs and sends the reset enable of 0.
                    If Not rslt Then
                        If frmGlobal.engineData.digitalOutputType(myIndex) <> frmGlobal.DIGITAL_OUTPUT_TYPE_TABLE_PWM Then
                            frmGlobal.engineData.digitalOutputType(myIndex) = frmGlobal.DIGITAL_OUTPUT_TYPE_TABLE_PWM
                            frmEthernet.WriteDigitalArrays()
                            If frmDigitalOutput.Visible Then
                                frmDigitalOutput.UpdateForm()
                            End If
                        End If
                    End If
                Else
                    If frmGlobal.engineData.digitalOutputType(myIndex) <> frmGlobal.DIGITAL_OUTPUT_TYPE_OFF Then
                        frmGlobal.engineData.digitalOutputType(myIndex) = frmGlobal.DIGITAL_OUTPUT_TYPE_OFF
                        frmEthernet.WriteDigitalArrays()
                        If frmDigitalOutput.Visible Then
                            ' On disable, the output's combo is rebuilt before the form refresh;
                            ' the enable path refreshes only.
                            frmDigitalOutput.reBuildCombo(myIndex)
                            frmDigitalOutput.UpdateForm()
                        End If
                    End If
                End If


                frmEthernet.WritePwm(myIndex)
                setupEnables()
            End If
        End If

        ' Runs even while setupFlag is set or when nothing changed, so the main form's PWM checks
        ' are refreshed on every check change.
        frmMain.setupPwmChecks()


    End Sub
    ''' <summary>
    ''' Tag 0 edits the control direction and Tag 1 the filter, each stored as the combo's index.
    ''' </summary>
    Private Sub ctrlComboSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim myCombo As MyComboBox = CType(sender, MyComboBox)
        Dim index As Integer = CType(myCombo.Tag, Integer)
        Dim value As Byte
        value = CType(ctrlCombo(index).SelectedIndex, Byte)

        If Not setupFlag Then

            Select Case index

                Case 0
                    If frmGlobal.engineData.pwm(myIndex).direction <> value Then
                        frmGlobal.engineData.pwm(myIndex).direction = value
                        frmEthernet.WritePwm(myIndex)
                    End If
                Case 1
                    If frmGlobal.engineData.pwm(myIndex).filter <> value Then
                        frmGlobal.engineData.pwm(myIndex).filter = value
                        frmEthernet.WritePwm(myIndex)
                    End If
            End Select

        End If

    End Sub
    ''' <summary>
    ''' Only sets writeDefaultsFlag; the axis type itself is stored by
    ''' typeComboSelectedIndexChanged.
    ''' </summary>
    Private Sub typeComboMouseClick(ByVal sender As Object, ByVal e As System.EventArgs)

        writeDefaultsFlag = True

    End Sub
    ''' <summary>
    ''' Changes the x axis type (Tag 0) or the y axis type (Tag 1). setupDefaultAxis is called with
    ''' the new type and the axis number, then UpdateText redraws the whole form from engineData
    ''' before the write, so the grids show the new axis values.
    ''' </summary>
    Private Sub typeComboSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim myCombo As MyComboBox = CType(sender, MyComboBox)
        Dim index As Integer = CType(myCombo.Tag, Integer)

        If Not setupFlag Then

            Select Case index
                Case 0
                    If frmGlobal.engineData.pwm(myIndex).xType <> typeCombo(0).SelectedIndex Then
                        frmGlobal.engineData.pwm(myIndex).xType = typeCombo(0).SelectedIndex
                        setupDefaultAxis(frmGlobal.engineData.pwm(myIndex).xType, 0)
                        UpdateText()
                        frmEthernet.WritePwm(myIndex)
                    End If

                Case 1
                    If frmGlobal.engineData.pwm(myIndex).yType <> typeCombo(1).SelectedIndex Then
                        frmGlobal.engineData.pwm(myIndex).yType = typeCombo(1).SelectedIndex
                        setupDefaultAxis(frmGlobal.engineData.pwm(myIndex).yType, 1)
                        UpdateText()
                        frmEthernet.WritePwm(myIndex)
                    End If
                Case Else
                    Debug.Print("case not defined --------------")

            End Select
        End If

    End Sub
#End Region
End Class
