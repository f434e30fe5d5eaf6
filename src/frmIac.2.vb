' Lays out the idle air control form and handles its reset button and combo boxes, writing changed
' settings into engineData and sending them through frmEthernet. Every handler here returns early
' while setupFlag is True, so filling controls during setup does not write anything back. Picking
' an output type first checks with checkDigitalOutput that the digital outputs it needs are free.
' fixDigitalOutputs then releases old idle assignments and claims the new ones, and loadData
' refreshes the form. A rejected pick sets resetFlag and puts the combo back, so the selection
' event that this raises is swallowed once.
Partial Public Class frmIac
    Inherits System.Windows.Forms.Form


    ''
    '' move text boxes to align everthing
    ''
    Private Sub moveForm()
        Dim gap As Single
        Dim tabGap As Integer
        Dim i As Integer

        If setupFlag = False Then
            ' Row pitch in pixels: mode, output and direction rows sit at y = 20, 50 and 80.
            gap = 30

            enableCheck.Location = New Point(10, DATA_ROW_ADAPTIVE)
            resetButton.Location = New Point(enableCheck.Right + 20, DATA_ROW_ADAPTIVE)

            modeLabel.Location = New Point(10, 20)
            modeCombo.Location = New Point(modeLabel.Left + 140, modeLabel.Top - 2)

            outputLabel.Location = New Point(10, CInt(20 + gap))
            outputCombo.Location = New Point(modeCombo.Left, outputLabel.Top - 2)

            directionLabel.Location = New Point(10, CInt(20 + gap * 2))
            directionCombo.Location = New Point(modeCombo.Left, directionLabel.Top - 2)

            ' Sensors 0 to 2 continue the same column below direction, e.g. i = 0 gives y = 20 +
            ' 90 = 110, then 140 and 170.
            For i = 0 To 2
                sensorLabel(i).Location = New Point(10, CInt(20 + gap * 3 + gap * i))
                sensorCombo(i).Location = New Point(modeCombo.Left, CInt(20 + gap * 3 + gap * i - 2))
            Next

            ' Sensors 3 to 5 restart at y = 20 and stack by their own heights plus 10, not by gap.
            sensorLabel(3).Location = New Point(10, 20)
            sensorLabel(4).Location = New Point(10, sensorLabel(3).Bottom + 10)
            sensorLabel(5).Location = New Point(10, sensorLabel(4).Bottom + 10)

            ' Combos are raised by LabelToTextBoxOffset so their text lines up with the label
            ' beside them.
            sensorCombo(3).Location = New Point(120, CInt(sensorLabel(3).Top - LabelToTextBoxOffset))
            sensorCombo(4).Location = New Point(120, CInt(sensorLabel(4).Top - LabelToTextBoxOffset))
            sensorCombo(5).Location = New Point(120, CInt(sensorLabel(5).Top - LabelToTextBoxOffset))
            dataGrid.Location = New Point(10, enableCheck.Bottom + 10)
            infoText.Location = New Point(10, dataGrid.Bottom + 10)
            infoText.Width = dataGrid.Width
            ' infoText takes whatever height is left below the grid, keeping a 10 pixel bottom
            ' margin.
            infoText.Height = ClientSize.Height - infoText.Top - 10


            ' The tab control fills the rest of the client area to the right of the grid.
            iacTab.Location = New Point(dataGrid.Right + 10, 10)
            iacTab.Width = ClientSize.Width - iacTab.Left - 10
            iacTab.Height = ClientSize.Height - 20
            '
            ' page 0 moveform (setup page)
            '
            tabGap = 0
            ' tabGap counts rows rather than items; the decrements at 7, 8 and 10 cancel the
            ' increment so later items share a row. Traced: items 3 to 6 take rows 0 to 3, items
            ' 7, 8 and 9 all take row 4 (text at y = 140), and items 10 and 11 share row 5 (y =
            ' 170).
            For i = 3 To UBound(myLabel)
                myLabel(i).Location = New Point(modeCombo.Right + 40, CInt(20 + tabGap * gap + LabelToTextBoxOffset))
                myText(i).Location = New Point(modeCombo.Right + 180, CInt(20 + tabGap * gap))
                If i = 7 Then tabGap = tabGap - 1
                If i = 8 Then tabGap = tabGap - 1
                If i = 10 Then tabGap = tabGap - 1
                tabGap = tabGap + 1
            Next

            disableLabel(0).Location = New Point(10, sensorLabel(2).Bottom + 17)
            disableChannel.Location = New Point(modeCombo.Left, CInt(disableLabel(0).Top - LabelToTextBoxOffset))
            disableCondition.Location = New Point(10, disableLabel(0).Bottom + DATA_ROW_FUEL_COMP)
            disableTextBox.Location = New Point(disableCondition.Right + 10, disableCondition.Top)
            fiveWirePortCheckBox.Location = New Point(10, disableCondition.Bottom + 10)

            ' Centres the manual label and trackbar three quarters of the way across setupTab,
            ' with the label placed one trackbar height above the tab's bottom edge.
            Dim centerX As Single = CSng(setupTab.Width * 3 / 4)
            Dim barY As Single = CSng(setupTab.Height - manualTrackBar.Height)

            manualLabel.Location = New Point(CInt(centerX - manualLabel.Width / 2), CInt(barY))
            manualTrackBar.Location = New Point(CInt(centerX - manualTrackBar.Width / 2), manualLabel.Bottom + 5)
            manualTrackBar.Width = sensorCombo(0).Right

            stepperFrame.Size = New Point(280, 90)
            stepperFrame.Location = New Point(10, fiveWirePortCheckBox.Bottom + 10)
        End If
    End Sub
    Private Sub resetButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If setupFlag = True Then Exit Sub
        frmEthernet.ResetEventCounters(5)
    End Sub
    Private Sub directionComboSelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim x As Byte

        If setupFlag = True Then Exit Sub

        ' CByte throws on a SelectedIndex of -1, so this expects an item to be selected.
        x = CByte(directionCombo.SelectedIndex)
        ' Writes only on a real change, so reselecting the same entry sends nothing.
        If engineData.iacPolarity <> x Then
            engineData.iacPolarity = x
            frmEthernet.WriteIdle(False)
        End If
    End Sub
    Private Sub modeComboSelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim x As Byte

        If setupFlag = True Then Exit Sub

        x = CByte(modeCombo.SelectedIndex)
        If engineData.iacMode <> x Then
            engineData.iacMode = x
            ' On entering manual mode the manual target is seeded from the live position, so the
            ' valve starts where it already is. When positions are not in steps the live value is
            ' doubled, e.g. 40 becomes 80.
            If engineData.iacMode = IAC_MODE_MANUAL Then
                If iacPositonIsStepsFlag = False Then
                    engineData.iacDesiredPositionManual = CShort(realTimeData.iacPosition * 2)
                Else
                    engineData.iacDesiredPositionManual = CShort(realTimeData.iacPosition)
                End If
            End If


            ' The form is reloaded before the write, and the enabled state is refreshed after it,
            ' since the new mode changes which settings apply.
            loadData()
            frmEthernet.WriteIdle(False)
            UpdateEnable()
        End If
    End Sub
    ''' <summary>
    ''' True when the output is off or already given to an idle function, meaning idle control may
    ''' take it. Any other use, e.g. a fan output, returns False.
    ''' </summary>
    Private Function checkDigitalOutput(ByVal x As Byte) As Boolean
        If x = DIGITAL_OUTPUT_TYPE_OFF _
         Or x = DIGITAL_OUTPUT_TYPE_STAR_IAC _
         Or x = DIGITAL_OUTPUT_TYPE_THREE_WIRE_IAC _
         Or x = DIGITAL_OUTPUT_TYPE_STEPPER _
         Or x = DIGITAL_OUTPUT_TYPE_IDLE_PWM Then
            Return True
        End If
        Return False
    End Function
    Private Sub outputComboSelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim x As Byte
        Dim okFlag As Boolean
        Dim temp As Byte

        ' Set when a rejected choice restored the combo below; this swallows the event that the
        ' restore raises.
        If resetFlag = True Then
            resetFlag = False
            Exit Sub
        End If

        If setupFlag = True Then Exit Sub

        okFlag = False

        x = CByte(outputCombo.SelectedIndex)
        Select Case x
            ' The type value itself is used as the index into digitalOutputType, so each PWM type
            ' maps to the output of that number.
            Case IAC_TYPE_PWM_0 To IAC_TYPE_PWM_7
                okFlag = checkDigitalOutput(engineData.digitalOutputType(x))

            ' Five-wire needs four outputs, indices 2 to 5 or 4 to 7 depending on the flag. These
            ' match the 1-based outputs 3 to 6 and 5 to 8 named in the messages below.
            Case IAC_TYPE_STAR
                If engineData.iacFiveWireUserOtherPortsFlag <> 0 Then
                    okFlag = checkDigitalOutput(engineData.digitalOutputType(2))
                    If okFlag Then okFlag = checkDigitalOutput(engineData.digitalOutputType(3))
                    If okFlag Then okFlag = checkDigitalOutput(engineData.digitalOutputType(4))
                    If okFlag Then okFlag = checkDigitalOutput(engineData.digitalOutputType(5))
                Else
                    okFlag = checkDigitalOutput(engineData.digitalOutputType(4))
                    If okFlag Then okFlag = checkDigitalOutput(engineData.digitalOutputType(5))
                    If okFlag Then okFlag = checkDigitalOutput(engineData.digitalOutputType(6))
                    If okFlag Then okFlag = checkDigitalOutput(engineData.digitalOutputType(7))
                End If

            ' Stepper and not-used need no digital outputs, so they are always accepted.
            Case IAC_TYPE_STEPPER
                okFlag = True

            Case IAC_TYPE_THREE_WIRE
                okFlag = checkDigitalOutput(engineData.digitalOutputType(4))
                If okFlag Then okFlag = checkDigitalOutput(engineData.digitalOutputType(5))

            Case IAC_TYPE_NOT_USED
                okFlag = True

            Case Else
                okFlag = False
        End Select

        If okFlag = True Then
            If engineData.iacType <> x Then
                engineData.iacType = x
                ' WriteIdle goes out before fixDigitalOutputs sends the digital arrays, and
                ' loadData runs last so the form shows both.
                frmEthernet.WriteIdle(False)
                fixDigitalOutputs()
                loadData()
            End If
        Else
            resetFlag = True
            temp = x
            Select Case temp
                Case IAC_TYPE_THREE_WIRE
                    frmMain.myMsgBox("Three wire pwm uses outputs 5 and 6. One or more of these outputs are already in use!", myMsgBoxType.Ok)
                Case IAC_TYPE_STAR
                    If engineData.iacFiveWireUserOtherPortsFlag <> 0 Then
                        frmMain.myMsgBox("Five wire stepper uses outputs 3,4,5 and 6. One or more of these outputs are already in use!", myMsgBoxType.Ok)
                    Else
                        frmMain.myMsgBox("Five wire stepper uses outputs 5,6,7 and 8. One or more of these outputs are already in use!", myMsgBoxType.Ok)
                    End If
                Case Else
                    frmMain.myMsgBox("This output is already in use!", myMsgBoxType.Ok)
            End Select

            ' Puts the combo back to the stored type; this raises the event that resetFlag is set
            ' to ignore.
            outputCombo.SelectedIndex = engineData.iacType
        End If
    End Sub
    ''' <summary>
    ''' Releases every output held by any idle function, then claims the outputs for the current
    ''' iacType. The arrays are sent, and an open digital output form is refreshed, only if
    ''' something changed. A stepper with nothing to release sends nothing.
    ''' </summary>
    Private Sub fixDigitalOutputs()
        Dim fixFlag As Boolean
        Dim i As Integer
        Dim temp As Byte

        fixFlag = False
        For i = 0 To UBound(engineData.digitalOutputType)
            If engineData.digitalOutputType(i) = DIGITAL_OUTPUT_TYPE_IDLE_PWM _
             Or engineData.digitalOutputType(i) = DIGITAL_OUTPUT_TYPE_STAR_IAC _
             Or engineData.digitalOutputType(i) = DIGITAL_OUTPUT_TYPE_THREE_WIRE_IAC Then
                engineData.digitalOutputType(i) = DIGITAL_OUTPUT_TYPE_OFF
                fixFlag = True
            End If
        Next

        temp = engineData.iacType
        Select Case temp
            ' Stepper claims no digital outputs, so only the clearing above applies.
            Case IAC_TYPE_STEPPER
            Case IAC_TYPE_STAR
                If engineData.iacFiveWireUserOtherPortsFlag <> 0 Then
                    engineData.digitalOutputType(2) = DIGITAL_OUTPUT_TYPE_STAR_IAC
                    engineData.digitalOutputType(3) = DIGITAL_OUTPUT_TYPE_STAR_IAC
                    engineData.digitalOutputType(4) = DIGITAL_OUTPUT_TYPE_STAR_IAC
                    engineData.digitalOutputType(5) = DIGITAL_OUTPUT_TYPE_STAR_IAC
                Else
                    engineData.digitalOutputType(4) = DIGITAL_OUTPUT_TYPE_STAR_IAC
                    engineData.digitalOutputType(5) = DIGITAL_OUTPUT_TYPE_STAR_IAC
                    engineData.digitalOutputType(6) = DIGITAL_OUTPUT_TYPE_STAR_IAC
                    engineData.digitalOutputType(7) = DIGITAL_OUTPUT_TYPE_STAR_IAC
                End If
                fixFlag = True
            Case IAC_TYPE_PWM_0 To IAC_TYPE_PWM_7
                engineData.digitalOutputType(engineData.iacType) = DIGITAL_OUTPUT_TYPE_IDLE_PWM
                fixFlag = True
            Case IAC_TYPE_THREE_WIRE
                engineData.digitalOutputType(4) = DIGITAL_OUTPUT_TYPE_THREE_WIRE_IAC
                engineData.digitalOutputType(5) = DIGITAL_OUTPUT_TYPE_THREE_WIRE_IAC
                fixFlag = True
        End Select

        If fixFlag = True Then
            frmEthernet.WriteDigitalArrays()
            If frmDigitalOutput.Visible = True Then
                frmDigitalOutput.UpdateForm()
            End If
        End If
    End Sub
    Private Sub FilterComboSelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim temp As Byte

        If setupFlag = True Then Exit Sub
        ' Reads the index from sender, so this handler must only be attached to a ComboBox.
        temp = CByte(CType(sender, System.Windows.Forms.ComboBox).SelectedIndex)
        If engineData.iacRpmFilterType = temp Then Exit Sub

        engineData.iacRpmFilterType = temp
        frmEthernet.WriteIdle(False)
    End Sub
    Private Sub updateLables()
        Dim tempString As String

        ' When adaptive idle is enabled, an asterisk marks the rows whose values it affects; Bump
        ' Fuel Comp never gets one.
        If engineData.iacAdaptiveEnable > 0 Then tempString = " *" Else tempString = ""

        dataGrid(0, 10).Value = "Min Position" & tempString
        dataGrid(0, 11).Value = "Max Position" & tempString
        dataGrid(0, 8).Value = "Park Position" & tempString
        dataGrid(0, 9).Value = "Start Position" & tempString
        dataGrid(0, DATA_ROW_FUEL_COMP).Value = "Fuel Comp" & tempString
        dataGrid(0, DATA_ROW_FUEL_BUMP_COMP).Value = "Bump Fuel Comp"
    End Sub
End Class
