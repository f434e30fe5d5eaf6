' Copies values from the setup form's controls into the shared engineData record and sends it on
' with WriteSetupBlock. Each handler converts the control's value to the record's units and writes
' only when the stored value actually differs. Most handlers return at once while setupFlag is
' set, so changing controls from code does not trigger writes. Some handlers then refresh
' dependent parts of the form, such as InitEngineTab, EnableCylinders or enablePeakAndPolarity,
' after the record is updated. setupTDCFrame builds the per-cylinder controls at run time and
' stores each control's array index in its Tag, which the shared LostFocus handlers read back.
Partial Public Class frmSetup
    Inherits System.Windows.Forms.Form

    Private Sub bRevLimitMapText_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles bRevLimitMapText.LostFocus
        Dim bb As Int16

        ' The text value is converted to signed ECU pressure units before comparing, so a value
        ' that converts to the same number causes no write.
        bb = PressureToEcuUnits(bRevLimitMapText.SingleValue)
        If engineData.boostRevLimitMap <> bb Then
            engineData.boostRevLimitMap = bb
            WriteSetupBlock()
        End If
    End Sub

    Private Sub EveryOtherRevText_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles EveryOtherRevText.LostFocus
        Dim bb As UInt16

        ' TimeToEcuUnits yields an unsigned value, and the compare-then-write pattern keeps
        ' repeated focus losses from resending an unchanged block.
        bb = TimeToEcuUnits(EveryOtherRevText.SingleValue)
        If engineData.everOtherRevOpenTime <> bb Then
            engineData.everOtherRevOpenTime = bb
            WriteSetupBlock()
        End If
    End Sub

    Private Sub SyncPeakCheck_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SyncPeakCheck.CheckedChanged
        Dim bb As Byte

        ' When setupFlag is set, the handler returns before touching engineData, so Checked
        ' changes made from code are not written back.
        If setupFlag Then Exit Sub
        ' The check box maps to a byte flag: checked is 1, unchecked is 0.
        If SyncPeakCheck.Checked Then bb = 1 Else bb = 0
        If engineData.syncPeakType <> bb Then
            engineData.syncPeakType = bb
            WriteSetupBlock()
        End If
    End Sub
    Private Sub SyncPolarityCheck_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SyncPolarityCheck.CheckedChanged
        Dim bb As Byte

        If setupFlag Then Exit Sub
        If SyncPolarityCheck.Checked Then bb = 1 Else bb = 0
        If engineData.syncPolarityType <> bb Then
            engineData.syncPolarityType = bb
            WriteSetupBlock()
        End If
    End Sub
    Private Sub run2SyncCheckBox_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles run2SyncCheckBox.CheckedChanged
        Dim bb As Byte

        If setupFlag Then Exit Sub
        If run2SyncCheckBox.Checked Then bb = 1 Else bb = 0
        If engineData.run2SyncEnable <> bb Then
            engineData.run2SyncEnable = bb
            WriteSetupBlock()
            ' enablePeakAndPolarity is called only after engineData holds the new flag, so it
            ' works from the updated value.
            enablePeakAndPolarity()
        End If
    End Sub
    Private Sub random2SyncCheckBox_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles random2SyncCheckBox.CheckedChanged
        Dim bb As Byte

        If setupFlag Then Exit Sub
        If random2SyncCheckBox.Checked Then bb = 1 Else bb = 0
        If engineData.random2SyncEnable <> bb Then
            engineData.random2SyncEnable = bb
            WriteSetupBlock()
            enablePeakAndPolarity()
        End If
    End Sub

    Private Sub TriggerPeakCheck_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TriggerPeakCheck.CheckedChanged
        Dim bb As Byte

        If setupFlag Then Exit Sub
        If TriggerPeakCheck.Checked Then bb = 1 Else bb = 0
        If engineData.triggerPeakType <> bb Then
            engineData.triggerPeakType = bb
            WriteSetupBlock()
        End If
    End Sub

    Private Sub TriggerPolarityCheck_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TriggerPolarityCheck.CheckedChanged
        Dim bb As Byte

        If setupFlag Then Exit Sub
        If TriggerPolarityCheck.Checked Then bb = 1 Else bb = 0
        If engineData.triggerPolarityType <> bb Then
            engineData.triggerPolarityType = bb
            ' For the 18+1 and 24+1 wheel types, sync polarity is forced to the opposite of
            ' trigger polarity. For example, trigger 0 gives sync 1. Because this happens before
            ' WriteSetupBlock, both fields go out in one write.
            If (engineData.triggerWheelType = CRANK_WHEEL_TYPE_18_PLUS_1) Or (engineData.triggerWheelType = CRANK_WHEEL_TYPE_24_PLUS_1) Then
                If engineData.triggerPolarityType = 0 Then
                    engineData.syncPolarityType = 1
                Else
                    engineData.syncPolarityType = 0
                End If
            End If
            WriteSetupBlock()
        End If
    End Sub
    Private Sub FloodCheckBox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FloodCheckBox.CheckedChanged
        ' Unlike the other check boxes, this one writes on every change without first comparing
        ' with the stored value.
        If setupFlag Then Exit Sub
        If FloodCheckBox.Checked Then
            engineData.floodClearEnable = 1
        Else
            engineData.floodClearEnable = 0
        End If
        WriteSetupBlock()
    End Sub

    Private Sub stagedEnable_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles stagedEnable.CheckedChanged
        Dim bb As Byte

        If setupFlag Then Exit Sub
        If stagedEnable.Checked Then bb = 1 Else bb = 0
        If bb <> engineData.stagedEnable Then
            engineData.stagedEnable = bb
            WriteSetupBlock()
        End If
    End Sub

    Private Sub stagedLoadCombo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles stagedLoadCombo.SelectedIndexChanged
        If setupFlag Then Exit Sub
        ' SelectedIndex is stored as is, so the order of items in the combo must match the
        ' encoding engineData expects.
        If engineData.stagedLoadIndex <> stagedLoadCombo.SelectedIndex Then
            engineData.stagedLoadIndex = stagedLoadCombo.SelectedIndex
            WriteSetupBlock()
        End If
    End Sub

    Private Sub stagedRpmCombo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles stagedRpmCombo.SelectedIndexChanged
        If setupFlag Then Exit Sub
        If engineData.stagedRpmIndex <> stagedRpmCombo.SelectedIndex Then
            engineData.stagedRpmIndex = stagedRpmCombo.SelectedIndex
            WriteSetupBlock()
        End If
    End Sub
    Private Sub tachCombo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tachCombo.SelectedIndexChanged
        If setupFlag Then Exit Sub
        If engineData.numberOfTachPulsesType <> tachCombo.SelectedIndex Then
            engineData.numberOfTachPulsesType = tachCombo.SelectedIndex
            WriteSetupBlock()
        End If
    End Sub
    Private Sub TypeCombo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TypeCombo.SelectedIndexChanged
        If setupFlag Then Exit Sub
        If engineData.engineType <> TypeCombo.SelectedIndex Then
            engineData.engineType = TypeCombo.SelectedIndex
            WriteSetupBlock()
            ' After a new engine type is written, the engine tab and cylinder controls are rebuilt
            ' from the updated record.
            InitEngineTab()
            EnableCylinders()
        End If
    End Sub

    Private Sub modelCombo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles modelCombo.SelectedIndexChanged
        If setupFlag Then Exit Sub
        If engineData.modelConfig <> modelCombo.SelectedIndex Then
            engineData.modelConfig = modelCombo.SelectedIndex
            ' The model-specific setup is cleared before the write so that a setting chosen for
            ' the previous model is not sent with the new one.
            engineData.modelSpecificSetup = 0
            WriteSetupBlock()

            adjustModelSpecificInsAndOuts()
            ' The model window is refreshed only if it is open, while the engine tab and the main
            ' form's monitor are always reconfigured.
            If frmYfz.Visible Then
                frmYfz.resetModelConfig()
                frmYfz.SetupFrame()
            End If

            InitEngineTab()

            frmMain.ConfigMonitorBasedOnHardware()


        End If
    End Sub

    Private Sub IgnRangeTextMax_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles IgnRangeTextMax.LostFocus
        Dim bb As Int16

        If setupFlag Then Exit Sub
        ' Angles are converted to signed ECU units; the maximum and minimum are stored
        ' independently and are not checked against each other here.
        bb = AngleToEcuUnits(IgnRangeTextMax.SingleValue)
        If engineData.ignitionAngleMax <> bb Then
            engineData.ignitionAngleMax = bb
            WriteSetupBlock()
        End If
    End Sub
    Private Sub IgnRangeTextMin_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles IgnRangeTextMin.LostFocus
        Dim bb As Int16

        If setupFlag Then Exit Sub
        bb = AngleToEcuUnits(IgnRangeTextMin.SingleValue)
        If engineData.ignitionAngleMin <> bb Then
            engineData.ignitionAngleMin = bb
            WriteSetupBlock()
        End If
    End Sub
    Private Sub setupTDCFrame()
        ' UBound is inclusive, so each loop creates one control per array element, starting at
        ' index 0.
        For loopIndex As Integer = 0 To UBound(cylinderTitle)
            cylinderTitle(loopIndex) = New Label
            tdcFrame.Controls.Add(cylinderTitle(loopIndex))
            cylinderTitle(loopIndex).AutoSize = True

        Next
        ' The tooth and angle arrays are indexed with cylinderLabel's bounds, so they must be at
        ' least as long as cylinderLabel.
        For loopIndex As Integer = 0 To UBound(cylinderLabel)
            cylinderLabel(loopIndex) = New Label
            tdcFrame.Controls.Add(cylinderLabel(loopIndex))
            cylinderLabel(loopIndex).AutoSize = True

            cylinderToothText(loopIndex) = New MyTextBox
            tdcFrame.Controls.Add(cylinderToothText(loopIndex))
            ' Tag carries the array index so the single shared LostFocus handler knows which
            ' cylinder entry to update.
            cylinderToothText(loopIndex).Tag = loopIndex
            AddHandler cylinderToothText(loopIndex).LostFocus, AddressOf cylinderToothTextLostFocus

            cylinderAngleText(loopIndex) = New MyTextBox
            tdcFrame.Controls.Add(cylinderAngleText(loopIndex))
            cylinderAngleText(loopIndex).Tag = loopIndex
            AddHandler cylinderAngleText(loopIndex).LostFocus, AddressOf cylinderAngleTextLostFocus

        Next

        ' One pairing button is added after the cylinder rows; its click opens the pairing dialog
        ' modally, owned by this form.
        cylinderOrderButton = New Button
        tdcFrame.Controls.Add(cylinderOrderButton)
        AddHandler cylinderOrderButton.Click, AddressOf cylinderOrderButtonClick
        cylinderOrderButton.Width = 200
    End Sub

    Private Sub cylinderOrderButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' show pairing dialog
        frmCylinderPairing.ShowDialog(Me)
    End Sub
    Private Sub cylinderToothTextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim myIndex As Integer
        Dim bb As UInt16
        Dim t1 As MyTextBox

        ' The sender is taken as the MyTextBox whose Tag was set in setupTDCFrame. Assigning
        ' SingleValue to UInt16 rounds the value, and a negative value or one above 65535 raises
        ' an OverflowException.
        t1 = sender
        myIndex = CInt(t1.Tag)
        bb = t1.SingleValue
        If engineData.cylinderTooth(myIndex) <> bb Then
            engineData.cylinderTooth(myIndex) = bb
            WriteSetupBlock()
        End If
    End Sub
    Private Sub cylinderAngleTextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim myIndex As Integer
        Dim bb As UInt16
        Dim t1 As MyTextBox

        t1 = sender
        myIndex = CInt(t1.Tag)
        ' The angle is stored as the raw text value, converted only by the UInt16 assignment,
        ' unlike the ignition range, which goes through AngleToEcuUnits.
        bb = t1.SingleValue
        If engineData.cylinderOffsetAngle(myIndex) <> bb Then
            engineData.cylinderOffsetAngle(myIndex) = bb
            WriteSetupBlock()
        End If
    End Sub


    Private Sub modelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles modelButton.Click
        frmMain.OpenYfz()

    End Sub

    Private Sub sensitivityCombo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles sensitivityCombo.SelectedIndexChanged
        If setupFlag Then Exit Sub

        If sensitivityCombo.SelectedIndex <> engineData.missingToothSensitivityType Then
            engineData.missingToothSensitivityType = sensitivityCombo.SelectedIndex
            WriteSetupBlock()
        End If
    End Sub
    Private Sub p2sTextBoxLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim bb As UInt16
        Dim myText As MyTextBox

        If setupFlag Then Exit Sub
        myText = sender
        ' Tag chooses the field: 0 is the delta in volts, 1 is the percentage, and 2 is the rpm.
        ' Every change is written and followed by InitEngineTab, so the engine tab reflects the
        ' new pulse-to-sync setting.
        Select Case CInt(myText.Tag)
            Case 0
                bb = VoltsToEcuUnits(myText.myValue, 5)
                If engineData.pulse2SyncDelta <> bb Then
                    engineData.pulse2SyncDelta = bb
                    WriteSetupBlock()
                    InitEngineTab()
                End If
            Case 1
                bb = PercentToEcuUnits(myText.myValue)
                If engineData.pulse2SyncPercent <> bb Then
                    engineData.pulse2SyncPercent = bb
                    WriteSetupBlock()
                    InitEngineTab()
                End If
            Case 2
                ' CUShort rounds to even at .5, so 2500.5 is stored as 2500 and 2501.5 as 2502.
                bb = CUShort(myText.myValue)
                If engineData.pulse2SyncRpm <> bb Then
                    engineData.pulse2SyncRpm = bb
                    WriteSetupBlock()
                    InitEngineTab()
                End If
        End Select
    End Sub

    Private Sub p2sChannelSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim selectedIndex As Integer

        If setupFlag Then Exit Sub
        ' The sender is cast to MyComboBox because this handler is not bound with Handles; the
        ' combo's index is stored directly as the channel number.
        With CType(sender, MyComboBox)

            selectedIndex = .SelectedIndex
            If engineData.pulse2syncChannel <> selectedIndex Then
                engineData.pulse2syncChannel = selectedIndex
                WriteSetupBlock()
            End If
        End With
    End Sub


    Private Sub ChargeTimeButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChargeTimeButton.Click
        ' The window is set up before being brought forward, so it shows current values when it
        ' appears.
        frmChargeTime.SetupWindow()
        frmChargeTime.BringToFront()
    End Sub

    Private Sub tachDutyCheckBox_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tachDutyCheckBox.CheckedChanged
        Dim bb As Byte

        If setupFlag Then Exit Sub
        If tachDutyCheckBox.Checked Then bb = 1 Else bb = 0
        ' The duty flag is stored as a 0 or 1 byte, like the other check boxes, and written only
        ' when it changes.
        If engineData.tachDutyFlag <> bb Then
            engineData.tachDutyFlag = bb
            WriteSetupBlock()
        End If
    End Sub
End Class
