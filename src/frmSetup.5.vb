Option Explicit On

Partial Public Class frmSetup

    ''' <summary>
    ''' Rev limit types 0 to 4, one per radio button of each rev limit frame. A guess from the
    ''' defaults (primary 3, secondary and boost 0) and the soft rev limit of the real-time data.
    ''' </summary>
    Private Shared ReadOnly revLimitTypeNames() As String = {"Disabled", "Fuel Cut", "Ignition Cut", "Fuel and Ignition Cut", "Soft (Ignition Advance 0)"}

    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        windowWithFocus = windowNumber
    End Sub

    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        windowWithFocus = 0
    End Sub

    ''' <summary>
    ''' Only a user close clears the open flag. With overrideDisposeFlag the window is hidden, so
    ''' this instance is shown again by SetupWindow.
    ''' </summary>
    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If e.CloseReason = CloseReason.UserClosing Then
            saveWindow(windowNumber).open = False
        End If
        saveWindow(windowNumber).windowState = Me.WindowState
        If overrideDisposeFlag Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub

    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        If Me.WindowState = FormWindowState.Normal Then
            saveWindow(windowNumber).top = Me.Top
            saveWindow(windowNumber).left = Me.Left
            saveWindow(windowNumber).width = Me.Width
            saveWindow(windowNumber).height = Me.Height
        End If
    End Sub

    Public Sub SetupWindow()
        windowNumber = frmSetupWindowNumber
        saveWindow(windowNumber).open = True
        ' The saved position is used only in the Normal state; the size is the designer's.
        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
        End If
        Me.WindowState = saveWindow(windowNumber).windowState
        Me.Visible = True
        InitTabs()
    End Sub

    Private Sub loadCombo(ByVal combo As ComboBox, ByVal items As IEnumerable, ByVal index As Integer)
        combo.Items.Clear()
        For Each item As Object In items
            combo.Items.Add(item.ToString)
        Next
        If index < combo.Items.Count Then combo.SelectedIndex = index
    End Sub

    ''' <summary>
    ''' Fills a number box; the default limits are the designer's.
    ''' </summary>
    Private Sub loadText(ByVal box As MyTextBox, ByVal value As Single, ByVal format As String, Optional ByVal minValue As Single = 0, Optional ByVal maxValue As Single = 100)
        With box
            .myMinValue = minValue
            .myMaxValue = maxValue
            .myFormat = format
            .myValue = value
            .Text = value.ToString(format)
            .TextAlign = HorizontalAlignment.Center
        End With
    End Sub

    ''' <summary>
    ''' Loads every tab from engineData while setupFlag keeps the handlers from writing. Controls
    ''' that code creates are made on the first call.
    ''' </summary>
    Public Sub InitTabs()
        Dim oldFlag As Boolean = setupFlag
        Dim titles() As String = {"Cylinder", "TDC Tooth", "Offset Angle"}
        Dim i As Integer

        setupFlag = True
        InitEngineTab()
        UpdateFuel()
        loadCombo(IgnitionTypeCombo, ignitionTypeArray, engineData.ignitionType)
        smartCoilCheck.Checked = EnableCheck(engineData.smartCoilEnable)
        setupChargeMethod()
        setupFuelEnables()
        setupIgnitionEnables()

        ' Define TDC tab: a tooth and an offset angle for each of up to eight cylinders.
        If IsNothing(cylinderOrderButton) Then
            ReDim cylinderTitle(2), cylinderLabel(7), cylinderToothText(7), cylinderAngleText(7)
            setupTDCFrame()
            For i = 0 To UBound(cylinderTitle)
                cylinderTitle(i).Text = titles(i)
                cylinderTitle(i).Location = New Point(20 + 110 * i, 25)
            Next i
            For i = 0 To UBound(cylinderLabel)
                cylinderLabel(i).Text = "#" & (i + 1).ToString
                cylinderLabel(i).Location = New Point(20, 53 + 25 * i)
                cylinderToothText(i).Location = New Point(130, 50 + 25 * i)
                cylinderToothText(i).Width = 60
                cylinderAngleText(i).Location = New Point(240, 50 + 25 * i)
                cylinderAngleText(i).Width = 60
            Next i
            cylinderOrderButton.Text = "Cylinder Pairing"
            cylinderOrderButton.Location = New Point(350, 50)
        End If
        For i = 0 To UBound(cylinderLabel)
            loadText(cylinderToothText(i), engineData.cylinderTooth(i), "F0", 0, 255)
            loadText(cylinderAngleText(i), engineData.cylinderOffsetAngle(i), "F0", 0, 255)
        Next i
        EnableCylinders()

        InitRevLimitTab()
        setupFlag = oldFlag
    End Sub

    ''' <summary>
    ''' Loads the Engine tab, making the pulse-2-sync controls in the sync frame on the first call.
    ''' </summary>
    Private Sub InitEngineTab()
        Dim oldFlag As Boolean = setupFlag
        Dim names() As String = {"Channel", "Delta (V)", "Percent (%)", "RPM"}
        Dim i As Integer

        setupFlag = True
        If IsNothing(p2sChannel) Then
            ReDim p2sLabel(3), p2sTextBox(2)
            For i = 0 To UBound(p2sLabel)
                p2sLabel(i) = New Label With {.Text = names(i), .AutoSize = True, .Location = New Point(10, 243 + 22 * i)}
                SyncFrame.Controls.Add(p2sLabel(i))
            Next i
            p2sChannel = New MyComboBox With {.Location = New Point(95, 240), .Width = 95}
            SyncFrame.Controls.Add(p2sChannel)
            AddHandler p2sChannel.SelectedIndexChanged, AddressOf p2sChannelSelectedIndexChanged
            ' The Tag picks the setting in p2sTextBoxLostFocus: 0 delta, 1 percent, 2 rpm.
            For i = 0 To UBound(p2sTextBox)
                p2sTextBox(i) = New MyTextBox With {.Tag = i, .Location = New Point(95, 262 + 22 * i), .Width = 60}
                SyncFrame.Controls.Add(p2sTextBox(i))
                AddHandler p2sTextBox(i).LostFocus, AddressOf p2sTextBoxLostFocus
            Next i
            p2sCheckBox = New CheckBox With {.Text = "Sync on Minimum", .AutoSize = True, .Location = New Point(10, 328)}
            SyncFrame.Controls.Add(p2sCheckBox)
            AddHandler p2sCheckBox.CheckedChanged, AddressOf p2sCheckBoxCheckChanged
        End If

        With engineData
            loadCombo(TypeCombo, engineTypeArray, .engineType)
            loadCombo(modelCombo, modelConfigArray, .modelConfig)
            loadCombo(CylinderCombo, numberOfCylindersArray, .numberOfCylindersType)
            loadCombo(LoadControlCombo, loadControlArray, .loadType)
            loadCombo(tachCombo, numberOfTachPulsesArray, .numberOfTachPulsesType)
            loadCombo(TriggerTypeCombo, triggerWheelTypeArray, .triggerWheelType)
            loadCombo(TriggerSensorCombo, triggerSensorTypeArray, .triggerSensorType)
            loadCombo(TriggerFilterCombo, triggerFilterTypeArray, .triggerFilterType)
            loadCombo(sensitivityCombo, missingToothSensitivityArray, .missingToothSensitivityType)
            loadCombo(SyncSensorCombo, syncSensorTypeArray, .syncSensorType)
            loadCombo(SyncPulseCombo, syncPulsesArray, .syncPulsesType)
            loadCombo(p2sChannel, pulse2SyncChannelArray, .pulse2syncChannel)
            tachDutyCheckBox.Checked = EnableCheck(.tachDutyFlag)
            TriggerPeakCheck.Checked = EnableCheck(.triggerPeakType)
            TriggerPolarityCheck.Checked = EnableCheck(.triggerPolarityType)
            SyncPeakCheck.Checked = EnableCheck(.syncPeakType)
            SyncPolarityCheck.Checked = EnableCheck(.syncPolarityType)
            run2SyncCheckBox.Checked = EnableCheck(.run2SyncEnable)
            random2SyncCheckBox.Checked = EnableCheck(.random2SyncEnable)
            ' pulse2SyncMinFlag is stored as 255 or 0.
            p2sCheckBox.Checked = (.pulse2SyncMinFlag <> 0)
            loadText(syncToothText, .syncTooth, "F0", 0, 255)
            loadText(p2sTextBox(0), EcuUnitsToVolts(.pulse2SyncDelta), "F2", 0, 5)
            loadText(p2sTextBox(1), EcuUnitsToPercent(.pulse2SyncPercent), "F1", 0, 100)
            loadText(p2sTextBox(2), .pulse2SyncRpm, "F0", 0, 30000)
        End With
        syncToothLabel.Text = "Tooth"
        triggerLabel.Text = "Trigger Filter"
        sensitivityLabel.Text = "Gap"
        enablePeakAndPolarity()
        enableRandom2Sync()
        setupFlag = oldFlag
    End Sub

    ''' <summary>
    ''' Peak tracking applies to a magnetic (two-wire) sensor, whose polarity picks the positive
    ''' going zero crossing; on other sensors polarity picks the rising edge. A sync input that is
    ''' not used or is pulse-2-sync has no pulses, tooth, peak or polarity, and with run-2-sync or
    ''' random-2-sync its peak and polarity are not used. The pulse-2-sync settings show for that
    ''' sync type; its RPM is also the run-2-sync RPM.
    ''' </summary>
    Private Sub enablePeakAndPolarity()
        Dim syncType As Byte = engineData.syncSensorType
        Dim syncUsedFlag As Boolean = (syncType <> SYNC_SENSOR_NOT_USED) And (syncType <> SYNC_SENSOR_PULSE_2_SYNC)
        Dim otherSyncFlag As Boolean = (engineData.run2SyncEnable > 0) Or (engineData.random2SyncEnable > 0)
        Dim p2sFlag As Boolean = (syncType = SYNC_SENSOR_PULSE_2_SYNC)
        Dim magFlag As Boolean = (engineData.triggerSensorType = TRIGGER_SENSOR_TWO_WIRE)

        TriggerPeakCheck.Text = "Peak Track Low"
        TriggerPeakCheck.Visible = magFlag
        TriggerPolarityCheck.Text = If(magFlag, "Positive Going Zero Crossing", "Rising Edge")
        magFlag = (syncType = SYNC_SENSOR_TWO_WIRE)
        SyncPeakCheck.Text = "Peak Track Low"
        SyncPeakCheck.Visible = magFlag
        SyncPolarityCheck.Text = If(magFlag, "Positive Going Zero Crossing", "Rising Edge")
        SyncPolarityCheck.Visible = syncUsedFlag
        SyncPeakCheck.Enabled = Not otherSyncFlag
        SyncPolarityCheck.Enabled = Not otherSyncFlag
        SyncPulseCombo.Visible = syncUsedFlag
        syncToothText.Visible = syncUsedFlag And (engineData.run2SyncEnable = 0)
        syncToothLabel.Visible = syncUsedFlag And (engineData.run2SyncEnable = 0)
        run2SyncCheckBox.Enabled = checkForRun2Sync()

        p2sChannel.Visible = p2sFlag
        p2sCheckBox.Visible = p2sFlag
        For i As Integer = 0 To UBound(p2sTextBox)
            p2sTextBox(i).Visible = p2sFlag Or (i = 2 And engineData.run2SyncEnable > 0)
            p2sLabel(i + 1).Visible = p2sFlag Or (i = 2 And engineData.run2SyncEnable > 0)
        Next i
        p2sLabel(0).Visible = p2sFlag
        p2sChannel.Enabled = checkForPulse2Sync()
    End Sub

    Private Sub enableRandom2Sync()
        random2SyncCheckBox.Enabled = checkForRandom2Sync()
    End Sub

    ''' <summary>
    ''' Shows the Define TDC rows for the cylinders that have their own coil or injector.
    ''' </summary>
    Private Sub EnableCylinders()
        computeNumberOfCoilsAndInjectors()
        For i As Integer = 0 To UBound(cylinderLabel)
            cylinderLabel(i).Visible = (i < numberOfCoilsAndInjectors)
            cylinderToothText(i).Visible = (i < numberOfCoilsAndInjectors)
            cylinderAngleText(i).Visible = (i < numberOfCoilsAndInjectors)
        Next i
    End Sub

    ''' <summary>
    ''' Loads the Fuel tab, again when the trigger wheel changes.
    ''' </summary>
    Private Sub UpdateFuel()
        Dim oldFlag As Boolean = setupFlag

        setupFlag = True
        With engineData
            loadCombo(InjectionTypeCombo, injectionTypeArray, .injectionType)
            loadCombo(OpenTimeCombo, openTimeRangeArray, .openTimeRangeType)
            loadText(MinOpenTimeText, EcuUnitsToTime(.minOpenTime), "F2", 0, 10)
            loadText(FuelAngleText, EcuUnitsToAngle(.fuelAngle), "F0", 0, 720)
            loadText(primeTextBox, EcuUnitsToTime(.fuelPumpPrimeTime), "F1")
            FloodCheckBox.Checked = EnableCheck(.floodClearEnable)
        End With
        setupStaged()
        setupPeakAndHold()
        UpdateEveryOther()
        setupFlag = oldFlag
    End Sub

    ''' <summary>
    ''' Every other rev applies to injection that fires each revolution: semi-sequential and
    ''' throttle body.
    ''' </summary>
    Private Sub UpdateEveryOther()
        Dim oldFlag As Boolean = setupFlag

        setupFlag = True
        everyOtherFrame.Enabled = (engineData.injectionType = FUEL_SYSTEM_TYPE_SEMI_SEQUENTIAL) Or (engineData.injectionType = FUEL_SYSTEM_TYPE_THROTTLE_BODY)
        EveryOtherRevEnable.Checked = EnableCheck(engineData.everyOtherRevOpenTimeEnable)
        loadText(EveryOtherRevText, EcuUnitsToTime(engineData.everOtherRevOpenTime), "F2")
        setupFlag = oldFlag
    End Sub

    ''' <summary>
    ''' The staged transition combos list the load and rpm axis points; the index picked is stored.
    ''' </summary>
    Sub setupStaged()
        Dim oldFlag As Boolean = setupFlag

        setupFlag = True
        stagedLoadCombo.Items.Clear()
        For Each load As UInt16 In arrayData.loadArray
            Select Case engineData.loadType
                Case LOAD_TYPE_TPS
                    stagedLoadCombo.Items.Add(EcuUnitsToPercent(load).ToString("F1"))
                Case LOAD_TYPE_MAP
                    stagedLoadCombo.Items.Add(EcuUnitsToPressure(load).ToString("F1"))
                Case Else
                    stagedLoadCombo.Items.Add(EcuUnitsToGramsPerRev(load).ToString("F2"))
            End Select
        Next
        loadCombo(stagedRpmCombo, arrayData.rpmArray, engineData.stagedRpmIndex)
        If engineData.stagedLoadIndex < stagedLoadCombo.Items.Count Then stagedLoadCombo.SelectedIndex = engineData.stagedLoadIndex
        stagedEnable.Checked = EnableCheck(engineData.stagedEnable)
        setupFlag = oldFlag
    End Sub

    Sub setupPeakAndHold()
        Dim oldFlag As Boolean = setupFlag

        setupFlag = True
        PeakAndHoldEnable.Checked = EnableCheck(engineData.peakAndHoldEnable)
        PeakAndHoldAdaptiveEnable.Checked = EnableCheck(engineData.peakAndHoldAdaptiveEnable)
        loadText(PeakCurrentText, EcuUnitsToCurrent(engineData.peakCurrent), "F1")
        loadText(HoldCurrentText, EcuUnitsToCurrent(engineData.holdCurrent), "F1")
        setupFlag = oldFlag
    End Sub

    ''' <summary>
    ''' Makes a frame of enable check boxes on the Enables tab, two columns of ten, each joined to
    ''' handler. names holds the box texts separated by "|".
    ''' </summary>
    Private Function createEnableBoxes(ByRef frame As MyFrameBox, ByVal left As Integer, ByVal title As String, ByVal names As String, ByVal handler As EventHandler) As CheckBox()
        Dim texts() As String = names.Split("|"c)
        Dim boxes(UBound(texts)) As CheckBox

        frame = New MyFrameBox With {.Text = title, .Location = New Point(left, 20), .Size = New Size(360, 250)}
        EnableTab.Controls.Add(frame)
        For i As Integer = 0 To UBound(boxes)
            boxes(i) = New CheckBox With {.Text = texts(i), .AutoSize = True, .Location = New Point(10 + 170 * (i \ 10), 20 + 22 * (i Mod 10))}
            frame.Controls.Add(boxes(i))
            AddHandler boxes(i).CheckedChanged, handler
        Next i
        Return boxes
    End Function

    ''' <summary>
    ''' The inverse of Fuel_CheckedChanged: box i shows the flag that box stores. The user boxes
    ''' (11 + user) show only for users that modify fuel.
    ''' </summary>
    Public Sub setupFuelEnables()
        Dim oldFlag As Boolean = setupFlag
        Dim flags() As Byte

        If IsNothing(fuelEnableCheckBox) Then
            fuelEnableCheckBox = createEnableBoxes(fuelEnableFrame, 20, "Fuel Enables ", "Fuel|Air Temp Compensation|Coolant Temp Compensation|" & _
                "MAP Compensation|Barometer Compensation|Battery Compensation|Starting Compensation|Accel Compensation|" & _
                "Decel Compensation|Lambda Control|Cylinder Compensation|U1|U2|U3|U4|U5|U6|U7|U8|Idle Compensation", AddressOf Fuel_CheckedChanged)
        End If
        setupFlag = True
        With engineData
            flags = New Byte() {.fuelEnable, .fuelCompAirEnable, .fuelCompWaterEnable, .fuelCompMapEnable, .fuelCompBaroEnable, _
                                .fuelCompBatteryEnable, .fuelCompStartingEnable, .fuelCompAccelEnable, .fuelCompDecelEnable, _
                                .lambdaEnable, .cylinderCompFuelEnable}
            For i As Integer = 0 To UBound(flags)
                fuelEnableCheckBox(i).Checked = EnableCheck(flags(i))
            Next i
            For i As Integer = 0 To UBound(.user)
                With fuelEnableCheckBox(FUEL_ENABLE_USER_1 + i)
                    .Text = "User #" & (i + 1).ToString & ": " & Trim(engineData.user(i).nameString)
                    .Visible = (engineData.user(i).type = USER_TYPE_MODIFY_FUEL) And (engineData.user(i).channel <> USER_CHANNEL_NONE)
                    .Checked = EnableCheck(engineData.user(i).enable)
                End With
            Next i
            fuelEnableCheckBox(FUEL_ENABLE_IDLE).Checked = EnableCheck(.iacFuelCompEnable)
        End With
        setupFlag = oldFlag
    End Sub

    ''' <summary>
    ''' The inverse of Ignition_CheckedChanged: traction control is box 5 and the users that modify
    ''' ignition are boxes 6 + user.
    ''' </summary>
    Public Sub setupIgnitionEnables()
        Dim oldFlag As Boolean = setupFlag
        Dim flags() As Byte

        If IsNothing(ignitionEnableCheckBox) Then
            ignitionEnableCheckBox = createEnableBoxes(ignitionEnableFrame, 400, "Ignition Enables ", "Ignition|Air Temp Compensation|" & _
                "Coolant Temp Compensation|Starting Compensation|Cylinder Compensation|Traction Control|U1|U2|U3|U4|U5|U6|U7|U8", _
                AddressOf Ignition_CheckedChanged)
        End If
        setupFlag = True
        With engineData
            flags = New Byte() {.ignitionEnable, .ignitionCompAirEnable, .ignitionCompWaterEnable, .ignitionCompStartingEnable, _
                                .cylinderCompIgnitionEnable, .tcEnable}
            For i As Integer = 0 To UBound(flags)
                ignitionEnableCheckBox(i).Checked = EnableCheck(flags(i))
            Next i
            For i As Integer = 0 To UBound(.user)
                With ignitionEnableCheckBox(IGNITION_ENABLE_USER_1 + i)
                    .Text = "User #" & (i + 1).ToString & ": " & Trim(engineData.user(i).nameString)
                    .Visible = (engineData.user(i).type = USER_TYPE_MODIFY_IGNITION) And (engineData.user(i).channel <> USER_CHANNEL_NONE)
                    .Checked = EnableCheck(engineData.user(i).enable)
                End With
            Next i
        End With
        setupFlag = oldFlag
    End Sub

    ''' <summary>
    ''' The inverse of the rev limit handlers: the type radio buttons (0 to 4 in each frame), the
    ''' rpm and deadband boxes, and the boost map and deadband in the pressure units. The secondary
    ''' limit is used only while a digital input enables it.
    ''' </summary>
    Public Sub InitRevLimitTab()
        Dim oldFlag As Boolean = setupFlag
        Dim radios()() As RadioButton = {New RadioButton() {RadioButton0, RadioButton1, RadioButton2, RadioButton3, RadioButton4}, _
                                         New RadioButton() {RadioButton5, RadioButton6, RadioButton7, RadioButton8, RadioButton9}, _
                                         New RadioButton() {RadioButton10, RadioButton11, RadioButton12, RadioButton13, RadioButton14}}
        Dim types() As UInt16 = {engineData.primaryRevLimitType, engineData.secondaryRevLimitType, engineData.boostRevLimitType}
        Dim unit As String = If(engineData.systemPressureType = 0, " (psi)", " (kPa)")

        setupFlag = True
        For group As Integer = 0 To UBound(radios)
            For i As Integer = 0 To UBound(revLimitTypeNames)
                radios(group)(i).Text = revLimitTypeNames(i)
                radios(group)(i).Checked = (types(group) = i)
            Next i
        Next group
        PrimaryRevLimitFrame.Text = "Primary "
        SecondaryRevLimitFrame.Text = "Secondary "
        BoostRevLimitFrame.Text = "Boost "
        With engineData
            loadText(PrimaryRevLimitRpmText, .primaryRevLimitRpm, "F0", 0, 30000)
            loadText(PrevLimitDeadbandText, .primaryRevLimitDeadband, "F0", 0, 5000)
            loadText(SecondaryRevLimitRpmText, .secondaryRevLimitRpm, "F0", 0, 30000)
            loadText(SrevLimitDeadbandText, .secondaryRevLimitDeadband, "F0", 0, 5000)
            loadText(bRevLimitMapText, EcuUnitsToPressure(.boostRevLimitMap), "F1", 0, 1000)
            loadText(bRevLimitDeadBandText, EcuUnitsToPressure(.boostRevLimitDeadband), "F1", 0, 1000)
            SecondaryRevLimitFrame.Enabled = (Array.IndexOf(.digitalInputType, DIGITAL_INPUT_TYPE_SECONDARY_REV_LIMIT_ENABLE) >= 0)
        End With
        bRevLimitLabel.Text = "MAP" & unit
        bRevLimitDeadBandLabel.Text = "Deadband" & unit
        setupFlag = oldFlag
    End Sub

End Class
