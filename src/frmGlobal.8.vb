' Validates the engine configuration held in engineData and realTimeData, and decides whether the
' shared configuration-error form is shown. It also answers which sync strategies the current
' crank wheel and sync sensor allow, turns off compensations whose sensor is not configured, and
' refreshes open windows after a unit change. checkForConfigErrors appends one message per failing
' rule to a single string, stores it in configErrorString and compares it with
' configErrorStringOld. That comparison lets the form be raised only when the text changes. The
' sync helpers all build on doesCrankWheelHaveMissingTooth, and checkForConfigErrors calls
' checkForPulse2Sync for the pulse-2-sync case.
Partial Module frmGlobal

    ''' <summary>
    ''' Every failing rule appends its own line to errorString, so several problems can be reported
    ''' at once. The caller sees the outcome through configErrorString and frmConfig, because the
    ''' return value is False on every path.
    ''' </summary>
    Public Function checkForConfigErrors() As Boolean
        Dim errorString As String
        Dim retval As Boolean
        Dim wheel As Byte, inj As Byte, ign As Byte

        checkForConfigErrors = False 'default return value

        retval = False

        ' When the flag is clear, nothing is evaluated and configErrorString, configErrorStringOld
        ' and the form's visibility keep their previous state.
        If Not okToCheckForErrorsFlag Then Exit Function

        ' First establish a string with the errors in the configuration.
        errorString = ""

        ' The valid-config status bit is read only while the ECU is online, so offline data never
        ' produces this message.
        If ecuOnline Then
            If (realTimeData.p2SystemStatus And P2_SYSTEM_STATUS_VALID_CONFIG_BIT) = 0 Then
                errorString = errorString & "Invalid Configuration" & vbCrLf
            End If
        End If

        ' A value of -1 skips the reference-frame checks entirely. A value of 0 is accepted only
        ' when both injection and ignition are set to none.
        If numberOfCoilsAndInjectors = -1 Then
            retval = False
        ElseIf numberOfCoilsAndInjectors = 0 Then
            If ((engineData.injectionType = FUEL_SYSTEM_TYPE_NONE) And (engineData.ignitionType = IGNITION_SYSTEM_TYPE_NONE)) Then
            Else
                errorString = errorString & "This configuration is not supported!" & vbCrLf
            End If
        Else

            ' Only the revolution reference frame is checked here, because sequential injection or
            ' ignition needs a cycle based frame. The GoTo lines only leave the ElseIf chain early
            ' and land right after it, so they behave like falling through.
            If engineData.referenceFrame = REFERENCE_FRAME_REVOLUTION Then
                ' The fuel outputs are enabled.
                If engineData.fuelEnable > 0 Then
                    inj = engineData.injectionType
                    If inj = FUEL_SYSTEM_TYPE_NONE Then
                    ElseIf inj = FUEL_SYSTEM_TYPE_SEMI_SEQUENTIAL Then
                        GoTo fuelTypeChecked
                    ElseIf inj = FUEL_SYSTEM_TYPE_SEQUENTIAL Then
                        errorString = errorString & "This injection type needs a cycle based reference frame! " & vbCrLf
                    ElseIf inj = FUEL_SYSTEM_TYPE_THROTTLE_BODY Then
                        GoTo fuelTypeChecked
                    ElseIf inj = FUEL_SYSTEM_TYPE_RANDOM_SEQUENTIAL Then
                        GoTo fuelTypeChecked
                    Else
                        ' An unrecognised injection type reports its raw numeric value, for
                        ' example "checkForConfigError 1: 7" for a type value of 7.
                        errorString = errorString & "checkForConfigError 1: " & engineData.injectionType & vbCrLf
                    End If
                End If
fuelTypeChecked:

                ' The ignition outputs are enabled.
                If engineData.ignitionEnable > 0 Then
                    ign = engineData.ignitionType
                    If ign = IGNITION_SYSTEM_TYPE_NONE Then
                    ElseIf ign = IGNITION_SYSTEM_TYPE_WASTED_SPARK Then
                        GoTo ignitionTypeChecked
                    ElseIf ign = IGNITION_SYSTEM_TYPE_DISTRIBUTOR Then
                        GoTo ignitionTypeChecked
                    ElseIf ign = IGNITION_SYSTEM_TYPE_SEQUENTIAL Then

                        errorString = errorString & "This ignition type needs a cycle based reference frame!" & vbCrLf
                    Else
                        errorString = errorString & "checkForConfigError 2:" & engineData.ignitionType & vbCrLf

                    End If
                End If
ignitionTypeChecked:
            End If
        End If


        ' This rule holds whatever the reference frame or fuel enable, so random sequential always
        ' conflicts with any selected sync sensor.
        If engineData.injectionType = FUEL_SYSTEM_TYPE_RANDOM_SEQUENTIAL Then
            If engineData.syncSensorType > 0 Then
                errorString = errorString & "This configuration only valid if no sync input is selected! " & vbCrLf
            End If
        End If


        ' For the listed wheels with no sync sensor, enabled fuel must be random sequential, a
        ' throttle body type or none. Example: a 12-0 wheel, no sync sensor and sequential
        ' injection appends the random sequential / throttle body message.
        wheel = engineData.triggerWheelType
        If wheel = CRANK_WHEEL_TYPE_12_0 Or _
           wheel = CRANK_WHEEL_TYPE_2_0 Or _
           wheel = CRANK_WHEEL_TYPE_4_0 Or _
           wheel = CRANK_WHEEL_TYPE_8_0 Or _
           wheel = CRANK_WHEEL_TYPE_24_0 Or _
           wheel = CRANK_WHEEL_TYPE_60_0 Or _
           wheel = CRANK_WHEEL_TYPE_9_0 Or _
           wheel = CRANK_WHEEL_TYPE_3_0 Or _
           wheel = CRANK_WHEEL_TYPE_1_0 Then
            If engineData.syncSensorType = SYNC_SENSOR_NOT_USED Then
                If engineData.fuelEnable > 0 Then
                    If engineData.injectionType <> FUEL_SYSTEM_TYPE_RANDOM_SEQUENTIAL And _
                       engineData.injectionType <> FUEL_SYSTEM_TYPE_THROTTLE_BODY And _
                       engineData.injectionType <> FUEL_SYSTEM_TYPE_NONE And _
                       engineData.injectionType <> FUEL_SYSTEM_TYPE_THROTTLE_BODY_DP Then
                        ' A 1-0 wheel is the one exception, where other injection types pass if
                        ' the cylinder type is CYLINDER_TYPE_1 or CYLINDER_TYPE_2.
                        If engineData.triggerWheelType = CRANK_WHEEL_TYPE_1_0 Then
                            If engineData.numberOfCylindersType = CYLINDER_TYPE_1 Or _
                               engineData.numberOfCylindersType = CYLINDER_TYPE_2 Then
                            Else
                                errorString = errorString & "This configuration is NOT valid for a 1-0 crank wheel! " & vbCrLf
                            End If
                        Else
                            errorString = errorString & "This configuration is only valid for random sequential, throttle body  or no fuel!" & vbCrLf
                        End If
                    Else

                    End If


                End If

                If engineData.ignitionEnable > 0 Then
                    ' The same pattern applies to ignition, where only distributor or none passes
                    ' for these wheels, apart from the 1-0 wheel with one or two cylinders.
                    If engineData.ignitionType <> IGNITION_SYSTEM_TYPE_NONE And _
                       engineData.ignitionType <> IGNITION_SYSTEM_TYPE_DISTRIBUTOR Then
                        If engineData.triggerWheelType = CRANK_WHEEL_TYPE_1_0 Then
                            If engineData.numberOfCylindersType = CYLINDER_TYPE_1 Or _
                               engineData.numberOfCylindersType = CYLINDER_TYPE_2 Then
                            Else
                                errorString = errorString & "This configuration is NOT valid for a 1-0 crank wheel! " & vbCrLf
                            End If
                        Else
                            errorString = errorString & "This configuration is only valid for a distributor or no ignition! " & vbCrLf
                        End If
                    End If
                End If
            End If
        Else
            ' For any wheel not in the list above, enabled random sequential fuel is rejected.
            ' Together with the sync rule above, random sequential is accepted only with a listed
            ' wheel and no sync sensor.
            If engineData.fuelEnable > 0 Then
                If engineData.injectionType = FUEL_SYSTEM_TYPE_RANDOM_SEQUENTIAL Then

                    errorString = errorString & "This configuration is NOT valid for random sequential!" & vbCrLf
                End If
            End If
        End If

        If engineData.ignitionEnable > 0 Then
            If engineData.syncSensorType <> SYNC_SENSOR_NOT_USED Then
                If engineData.ignitionType = IGNITION_SYSTEM_TYPE_SEQUENTIAL Then
                    ' The greater-than test relies on the cylinder-type constants being ordered by
                    ' cylinder count.
                    If engineData.numberOfCylindersType > CYLINDER_TYPE_4 Then
                        ' Either enabling smartCoilEnable or running on hardwareId 5 satisfies
                        ' this rule.
                        If engineData.smartCoilEnable > 0 Or hardwareId = 5 Then
                        Else
                            errorString = errorString & "This configuration requires you to enable external coil drivers." & vbCrLf
                        End If
                    End If
                End If
            End If
        End If

        If engineData.ignitionEnable > 0 Then
            If engineData.ignitionType = IGNITION_SYSTEM_TYPE_WASTED_SPARK Then
                If engineData.numberOfCylindersType = CYLINDER_TYPE_3 Or _
                   engineData.numberOfCylindersType = CYLINDER_TYPE_5 Then
                    ' Wasted spark on three or five cylinders passes only when engineType is
                    ' nonzero.
                    If engineData.engineType = 0 Then
                        errorString = errorString & "This configuration is not supported." & vbCrLf
                    Else

                    End If
                Else

                End If
            Else

            End If
        End If

        If engineData.fuelEnable > 0 Then
            If engineData.stagedEnable > 0 Then
                If engineData.injectionType = FUEL_SYSTEM_TYPE_SEQUENTIAL Or _
                   engineData.injectionType = FUEL_SYSTEM_TYPE_RANDOM_SEQUENTIAL Then
                    If engineData.numberOfCylindersType > CYLINDER_TYPE_4 Then
                        ' Staged injection is refused only for sequential or random sequential
                        ' fuel above CYLINDER_TYPE_4, and only while fuel is enabled.
                        errorString = errorString & "Staged is not valid for this configration." & vbCrLf
                    End If
                End If
            End If
        End If

        If engineData.syncSensorType > 0 Then
            ' Each of these cam sync patterns is accepted with a single specific crank wheel type
            ' only.
            If engineData.syncPulsesType = CAM_WHEEL_TYPE_HONDA_Y Then
                If engineData.triggerWheelType <> CRANK_WHEEL_TYPE_12_0 Then
                    errorString = errorString & "Honda Y sync only valid with a 12-0 trigger wheel!"
                End If
            End If
            If engineData.syncPulsesType = CAM_WHEEL_TYPE_SUBARU Then
                If engineData.triggerWheelType <> CRANK_WHEEL_TYPE_SUBARU Then
                    errorString = errorString & "Subaru sync only valid with 36-2-2-2 trigger wheel!"
                End If
            End If
        End If


        ' Now check for error conditions that are not the users fault.
        If (realTimeData.p2SystemStatus And SYSTEM_STATUS_P2_OVERCURRENT) = SYSTEM_STATUS_P2_OVERCURRENT Then
            ' The overcurrent bit is reported whatever the user settings, so it can appear even
            ' with a valid configuration.
            errorString = errorString & "System Overcurrent! All outputs disabled." & vbCrLf
        End If

        ' Check for non supported configurations.

        If engineData.syncSensorType = SYNC_SENSOR_PULSE_2_SYNC Then
            ' Reaching this call already means pulse-2-sync is selected, so the result depends
            ' only on whether the crank wheel has a missing tooth.
            If checkForPulse2Sync() = False Then
                errorString = errorString & "Pulse-2-Sync NOT supported with this configuration." & vbCrLf
            End If
        End If


        ' Bit value 2 of p2ConfigStatus3 is the only bit of that byte tested here.
        If (realTimeData.p2ConfigStatus3 And 2) = 2 Then
            errorString = errorString & "This configuration requires you to Define Cylinder Pairing." & vbCrLf
        End If

        ' This is a fallback. When every rule above passed but the ECU still reports any nonzero
        ' config status byte, monitorModeFlag picks the contact message. The three status bytes
        ' are then appended via hex1.
        If errorString = "" Then
            ' If we get here the configuration has passed the test.
            If (realTimeData.p2ConfigStatus1 > 0) Or _
               (realTimeData.p2ConfigStatus2 > 0) Or _
               (realTimeData.p2ConfigStatus3 > 0) Then

                Select Case monitorModeFlag
                    Case 1 : errorString = "Unexpected configuration error! Please Contact Contoso Tuning."
                    Case 3 : errorString = "Unexpected configuration error! Please Contact Fabrikam Aero."
                    Case 4 : errorString = "Unexpected configuration error! Please Contact Tailspin Racing."
                    Case 2 : errorString = "Unexpected configuration error! Please Contact Litware Dynamics."
                    Case Else
                        ' In the default case, bit 0 of p2ConfigStatus2 selects the throttle body
                        ' message instead of the generic one. For example, statuses 0, 1, 0 with
                        ' monitorModeFlag 0 give the throttle body text plus the three codes.
                        If (realTimeData.p2ConfigStatus2 And 1) <> 0 Then
                            errorString = "This Throttle Body configuration is not supported."
                        Else
                            errorString = "Unexpected configuration error! Please Contact Northwind Engine Systems."
                        End If


                End Select
                ' Add the error code to the error string
                errorString = errorString & vbCrLf & "(" & hex1(realTimeData.p2ConfigStatus1) & "  " & hex1(realTimeData.p2ConfigStatus2) & "  " & hex1(realTimeData.p2ConfigStatus3) & ")"
            End If
        End If
        ' An empty string hides the form, so clearing every problem removes it automatically.
        configErrorString = errorString
        If configErrorString = "" Then
            frmConfig.Visible = False
        Else
            ' The form is shown and brought to the front only when the text differs from the last
            ' call. A user who closes it is therefore not interrupted again by the same unchanged
            ' error.
            If configErrorString <> configErrorStringOld Then
                frmConfig.Visible = True
                frmConfig.updateMessage()
                frmConfig.BringToFront()
            End If
        End If
        ' The old value is updated on both branches. An error that clears and later returns is
        ' therefore treated as new and shows the form again.
        configErrorStringOld = configErrorString

        Return retval
    End Function

    ''' <summary>
    ''' Returns True only for sequential injection with distributor ignition on a wheel without a
    ''' missing tooth, and only when the sync sensor is two-wire or hall. The second test overrides
    ''' the first.
    ''' </summary>
    Public Function checkForRandom2Sync() As Boolean
        Dim retval As Boolean = False

        If engineData.injectionType = FUEL_SYSTEM_TYPE_SEQUENTIAL Then
            If engineData.ignitionType = IGNITION_SYSTEM_TYPE_DISTRIBUTOR Then
                If doesCrankWheelHaveMissingTooth() = False Then
                    retval = True

                End If
            End If
        End If

        If engineData.syncSensorType = SYNC_SENSOR_TWO_WIRE Or engineData.syncSensorType = SYNC_SENSOR_HALL Then
        Else
            retval = False
        End If

        Return retval


    End Function
    ''' <summary>
    ''' Returns True for a missing-tooth wheel when a sync sensor other than pulse-2-sync is
    ''' selected.
    ''' </summary>
    Public Function checkForRun2Sync() As Boolean
        Dim retval As Boolean

        retval = doesCrankWheelHaveMissingTooth()

        If engineData.syncSensorType = SYNC_SENSOR_PULSE_2_SYNC Or engineData.syncSensorType = SYNC_SENSOR_NOT_USED Then
            retval = False
        End If

        Return retval

    End Function
    ''' <summary>
    ''' Returns True only when pulse-2-sync is selected and the crank wheel is one of the
    ''' missing-tooth types.
    ''' </summary>
    Public Function checkForPulse2Sync() As Boolean
        Dim retval As Boolean

        retval = doesCrankWheelHaveMissingTooth()

        If engineData.syncSensorType <> SYNC_SENSOR_PULSE_2_SYNC Then
            retval = False
        End If

        Return retval

    End Function
    ''' <summary>
    ''' Thirteen wheel types return True, including the plus-one and 12-3 types. Every other wheel
    ''' value, including unknown ones, returns False.
    ''' </summary>
    Private Function doesCrankWheelHaveMissingTooth() As Boolean

        Dim wheelType As Byte
        Dim retval As Boolean = False

        wheelType = engineData.triggerWheelType
        If wheelType = CRANK_WHEEL_TYPE_12_1 Then
            retval = True
        ElseIf wheelType = CRANK_WHEEL_TYPE_24_1 Then
            retval = True
        ElseIf wheelType = CRANK_WHEEL_TYPE_24_2 Then
            retval = True
        ElseIf wheelType = CRANK_WHEEL_TYPE_30_2 Then
            retval = True
        ElseIf wheelType = CRANK_WHEEL_TYPE_32_2 Then
            retval = True
        ElseIf wheelType = CRANK_WHEEL_TYPE_36_1 Then
            retval = True
        ElseIf wheelType = CRANK_WHEEL_TYPE_36_2 Then
            retval = True
        ElseIf wheelType = CRANK_WHEEL_TYPE_60_2 Then
            retval = True
        ElseIf wheelType = CRANK_WHEEL_TYPE_18_PLUS_1 Then
            retval = True
        ElseIf wheelType = CRANK_WHEEL_TYPE_24_PLUS_1 Then
            retval = True
        ElseIf (wheelType = CRANK_WHEEL_TYPE_12_3) Then
            retval = True
        ElseIf (wheelType = CRANK_WHEEL_TYPE_15_2) Then
            retval = True
        ElseIf (wheelType = CRANK_WHEEL_TYPE_24_2_KTM) Then
            retval = True
        End If

        Return retval

    End Function
    ''' <summary>
    ''' Clears the fuel and ignition compensation enables for any sensor that is not configured. The
    ''' setup block is written only if one of those pairs changed, while lambda is written whenever
    ''' its channel is zero.
    ''' </summary>
    Public Sub checkForDisabledSensors()
        Dim loadString As Boolean = False

        ' The barometer counts as absent when either its type is none or its channel is 0.
        If engineData.barometerType = MAP_SENSOR_TYPE_NONE Or engineData.barometerChannel = 0 Then
            ' Both flags of a pair are cleared together even if only one was set, and the setup
            ' block is then marked for writing.
            If engineData.fuelCompBaroEnable = 1 Or engineData.ignitionCompBaroEnable = 1 Then
                engineData.fuelCompBaroEnable = 0
                engineData.ignitionCompBaroEnable = 0
                loadString = True
            End If
        End If
        If engineData.mapSensorType = MAP_SENSOR_TYPE_NONE Then
            If engineData.fuelCompMapEnable = 1 Or engineData.ignitionCompMapEnable = 1 Then
                engineData.fuelCompMapEnable = 0
                engineData.ignitionCompMapEnable = 0
                loadString = True
            End If
        End If

        ' A sensor type of 0 is treated as no water sensor, and the air check below uses the same
        ' test.
        If engineData.waterTempSensorType = 0 Then
            If engineData.fuelCompWaterEnable = 1 Or engineData.ignitionCompWaterEnable = 1 Then
                engineData.fuelCompWaterEnable = 0
                engineData.ignitionCompWaterEnable = 0
                loadString = True
            End If
        End If
        If engineData.airTempSensorType = 0 Then
            If engineData.fuelCompAirEnable = 1 Or engineData.ignitionCompAirEnable = 1 Then
                engineData.fuelCompAirEnable = 0
                engineData.ignitionCompAirEnable = 0
                loadString = True
            End If
        End If

        ' lambda
        If engineData.lambda1SensorChannel = 0 Then
            ' This write happens on every call while the channel is 0, even when lambdaEnable was
            ' already 0.
            engineData.lambdaEnable = 0
            WriteLambda()
        End If

        ' The four compensation pairs are sent in one write, after all of them have been adjusted.
        If loadString Then WriteSetupBlock()
    End Sub

    ''' <summary>
    ''' Refreshes temperature, pressure and lambda unit displays, then user names.
    ''' updateAllFormsWithDistanceUnits is not part of this sequence.
    ''' </summary>
    Public Sub updateAllFormsWithUnits()
        updateAllFormsWithTempUnits()
        updateAllFormsWithPressureUnits()
        updateAllFormsWithLambdaUnits()
        updateAllFormsWithUserNames()
    End Sub
    ''' <summary>
    ''' Only visible windows are refreshed. Some windows reload their data before redrawing, so they
    ''' pick up the converted values.
    ''' </summary>
    Public Sub updateAllFormsWithTempUnits()
        If frmDataAcquisition.Visible Then frmDataAcquisition.updateValues()
        If frmLambda.Visible Then frmLambda.updateValues()
        If frmIac.Visible Then
            frmIac.loadData()
            frmIac.updateFrame()
        End If
        If frmDigitalOutput.Visible Then frmDigitalOutput.UpdateForm()
        If frmStart.Visible Then
            frmStart.loadData()
            frmStart.updateUnits()
        End If
        ' The four compensation windows in frmCompArray are refreshed by index in the order 2, 0,
        ' 3, 1.
        If frmMain.frmCompArray(2).Visible Then
            frmMain.frmCompArray(2).updateFrame()
            frmMain.frmCompArray(2).UpdateText()
        End If
        If frmMain.frmCompArray(0).Visible Then
            frmMain.frmCompArray(0).updateFrame()
            frmMain.frmCompArray(0).UpdateText()
        End If
        If frmMain.frmCompArray(3).Visible Then
            frmMain.frmCompArray(3).updateFrame()
            frmMain.frmCompArray(3).UpdateText()
        End If
        If frmMain.frmCompArray(1).Visible Then
            frmMain.frmCompArray(1).updateFrame()
            frmMain.frmCompArray(1).UpdateText()
        End If

        ' UBound makes the loop cover every element of the PWM and user window arrays, so each
        ' element must exist when this runs.
        For i As Integer = 0 To UBound(frmMain.frmPwmArray)
            If frmMain.frmPwmArray(i).Visible Then frmMain.frmPwmArray(i).SetupWindow()
        Next
        If frmAccel.Visible Then frmAccel.loadData()

        For i As Integer = 0 To UBound(frmMain.frmUserArray)
            If frmMain.frmUserArray(i).Visible Then frmMain.frmUserArray(i).SetupWindow()
        Next
        If frmAnalog1.Visible Then frmAnalog1.updateWindow()


    End Sub
    ''' <summary>
    ''' Refreshes only the speed limit and traction control windows, and only when they are visible.
    ''' </summary>
    Public Sub updateAllFormsWithDistanceUnits()
        If frmSpeedLimit.Visible Then frmSpeedLimit.setupFrame()
        If frmTractionControl.Visible Then frmTractionControl.updateUnits()
    End Sub

End Module
