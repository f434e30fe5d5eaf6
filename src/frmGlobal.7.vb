' Derives engine output settings and builds live fuel and ignition status text for display.
' computeNumberOfCoilsAndInjectors reads the sync sensor, injection and ignition types in
' engineData to pick a reference frame. It then maps the cylinder-count code to an output count
' stored in numberOfCoilsAndInjectors and zeros any engineData.cylinderTooth entries beyond that
' count, writing the setup block again when something was cleared. resetDirectories points the
' file directories at the application folder and the settings directory at a per-user folder. The
' status routines decode realTimeData bit fields: computeFuelStatusString fills shared text,
' colour and visibility fields, while the two functions return a string. Option Strict Off lets
' bitwise And results be used directly as If conditions and lets Math.Pow's Double result convert
' implicitly to Byte.
Option Strict Off
Option Explicit On
Partial Module frmGlobal


    ''' <summary>
    ''' Reference frame codes stored in engineData.referenceFrame; 0 marks a configuration that maps
    ''' to no frame.
    ''' </summary>
    Public Const REFERENCE_FRAME_ERROR As Byte = 0
    Public Const REFERENCE_FRAME_REVOLUTION As Byte = 1
    Public Const REFERENCE_FRAME_CYCLE As Byte = 2
    ''' <summary>
    ''' Cylinder-count codes run 0 to 6 with no code for seven cylinders, so a code is not the count
    ''' itself: CYLINDER_TYPE_8 is 6.
    ''' </summary>
    Public Const CYLINDER_TYPE_1 As Byte = 0
    Public Const CYLINDER_TYPE_2 As Byte = 1
    Public Const CYLINDER_TYPE_3 As Byte = 2
    Public Const CYLINDER_TYPE_4 As Byte = 3
    Public Const CYLINDER_TYPE_5 As Byte = 4
    Public Const CYLINDER_TYPE_6 As Byte = 5
    Public Const CYLINDER_TYPE_8 As Byte = 6
    ''' <summary>
    ''' Injection type codes compared against engineData.injectionType.
    ''' </summary>
    Public Const FUEL_SYSTEM_TYPE_SEMI_SEQUENTIAL As Byte = 1
    Public Const FUEL_SYSTEM_TYPE_THROTTLE_BODY As Byte = 3
    Public Const FUEL_SYSTEM_TYPE_RANDOM_SEQUENTIAL As Byte = 4
    ''' <summary>
    ''' Ignition type codes compared against engineData.ignitionType.
    ''' </summary>
    Public Const IGNITION_SYSTEM_TYPE_DISTRIBUTOR As Byte = 2
    Public Const IGNITION_SYSTEM_TYPE_WASTED_SPARK As Byte = 1

    ''' <summary>
    ''' Sets engineData.referenceFrame and numberOfCoilsAndInjectors from the engine setup, then
    ''' clears the cylinderTooth entries for outputs that the new count leaves unused.
    ''' </summary>
    Sub computeNumberOfCoilsAndInjectors()
        Dim systemType As Byte
        Dim ctr As Integer
        Dim changeMadeFlag As Boolean
        Dim cylinderTooth As Byte
        Dim ftmp As Object


        ' systemType 1 selects the revolution frame and 2 the cycle frame; with no sync sensor the
        ' frame starts as revolution, and any sync sensor gives cycle.
        systemType = 0
        If engineData.syncSensorType = SYNC_SENSOR_NOT_USED Then
            systemType = 1
        Else
            systemType = 2
        End If
        ' Random-sequential injection, throttle body injection or distributor ignition each force
        ' the cycle frame whatever the sync sensor is; for example, no sync sensor with a
        ' distributor still gives systemType 2.
        If engineData.injectionType = FUEL_SYSTEM_TYPE_RANDOM_SEQUENTIAL Then
            systemType = 2
        End If
        If engineData.injectionType = FUEL_SYSTEM_TYPE_THROTTLE_BODY Then
            systemType = 2
        End If
        If engineData.ignitionType = IGNITION_SYSTEM_TYPE_DISTRIBUTOR Then
            systemType = 2
        End If

        Select Case systemType
            Case 0
                engineData.referenceFrame = REFERENCE_FRAME_ERROR
            Case 1
                engineData.referenceFrame = REFERENCE_FRAME_REVOLUTION
            Case 2
                engineData.referenceFrame = REFERENCE_FRAME_CYCLE
            Case Else
                engineData.referenceFrame = REFERENCE_FRAME_ERROR
        End Select
        ' cylinderTooth collects the output count; it stays 0 when no case below matches the
        ' cylinder code.
        cylinderTooth = 0
        ' For engineType 0 in the revolution frame, even cylinder counts are halved: code 3 (four
        ' cylinders) gives 2, six gives 3, eight gives 4, one and two give 1, while three and five
        ' cylinders give 0.
        If engineData.engineType = 0 Then
            If systemType = 1 Then
                If engineData.numberOfCylindersType = CYLINDER_TYPE_1 Then
                    cylinderTooth = 1
                End If
                If engineData.numberOfCylindersType = CYLINDER_TYPE_2 Then
                    cylinderTooth = 1
                End If
                If engineData.numberOfCylindersType = CYLINDER_TYPE_3 Then
                    cylinderTooth = 0
                End If
                If engineData.numberOfCylindersType = CYLINDER_TYPE_4 Then
                    cylinderTooth = 2
                End If
                If engineData.numberOfCylindersType = CYLINDER_TYPE_5 Then
                    cylinderTooth = 0
                End If
                If engineData.numberOfCylindersType = CYLINDER_TYPE_6 Then
                    cylinderTooth = 3
                End If
                If engineData.numberOfCylindersType = CYLINDER_TYPE_8 Then
                    cylinderTooth = 4
                End If
            End If
            ' For engineType 0 in the cycle frame there is one output per cylinder, except that a
            ' single cylinder gets 2 when injection is semi-sequential or ignition is wasted
            ' spark.
            If systemType = 2 Then
                If engineData.numberOfCylindersType = CYLINDER_TYPE_1 Then
                    cylinderTooth = 1
                    If engineData.injectionType = FUEL_SYSTEM_TYPE_SEMI_SEQUENTIAL Or (engineData.ignitionType = IGNITION_SYSTEM_TYPE_WASTED_SPARK) Then
                        cylinderTooth = 2
                    End If
                End If
                If engineData.numberOfCylindersType = CYLINDER_TYPE_2 Then
                    cylinderTooth = 2
                End If
                If engineData.numberOfCylindersType = CYLINDER_TYPE_3 Then
                    cylinderTooth = 3
                End If
                If engineData.numberOfCylindersType = CYLINDER_TYPE_4 Then
                    cylinderTooth = 4
                End If
                If engineData.numberOfCylindersType = CYLINDER_TYPE_5 Then
                    cylinderTooth = 5
                End If
                If engineData.numberOfCylindersType = CYLINDER_TYPE_6 Then
                    cylinderTooth = 6
                End If
                If engineData.numberOfCylindersType = CYLINDER_TYPE_8 Then
                    cylinderTooth = 8
                End If
            End If
        Else
            ' Any nonzero engineType gives one output per cylinder in both frames, so the
            ' revolution and cycle blocks below assign the same values.
            If systemType = 1 Then
                If engineData.numberOfCylindersType = CYLINDER_TYPE_1 Then
                    cylinderTooth = 1
                End If
                If engineData.numberOfCylindersType = CYLINDER_TYPE_2 Then
                    cylinderTooth = 2
                End If
                If engineData.numberOfCylindersType = CYLINDER_TYPE_3 Then
                    cylinderTooth = 3
                End If
                If engineData.numberOfCylindersType = CYLINDER_TYPE_4 Then
                    cylinderTooth = 4
                End If
                If engineData.numberOfCylindersType = CYLINDER_TYPE_5 Then
                    cylinderTooth = 5
                End If
                If engineData.numberOfCylindersType = CYLINDER_TYPE_6 Then
                    cylinderTooth = 6
                End If
                If engineData.numberOfCylindersType = CYLINDER_TYPE_8 Then
                    cylinderTooth = 8
                End If
            End If
            If systemType = 2 Then
                If engineData.numberOfCylindersType = CYLINDER_TYPE_1 Then
                    cylinderTooth = 1
                End If
                If engineData.numberOfCylindersType = CYLINDER_TYPE_2 Then
                    cylinderTooth = 2
                End If
                If engineData.numberOfCylindersType = CYLINDER_TYPE_3 Then
                    cylinderTooth = 3
                End If
                If engineData.numberOfCylindersType = CYLINDER_TYPE_4 Then
                    cylinderTooth = 4
                End If
                If engineData.numberOfCylindersType = CYLINDER_TYPE_5 Then
                    cylinderTooth = 5
                End If
                If engineData.numberOfCylindersType = CYLINDER_TYPE_6 Then
                    cylinderTooth = 6
                End If
                If engineData.numberOfCylindersType = CYLINDER_TYPE_8 Then
                    cylinderTooth = 8
                End If
            End If
        End If
        ' ftmp is an Object, so the Select Case compares late-bound; the cycle and revolution
        ' cases take no action, and only any other frame value prints "Error Frame" to the debug
        ' output.
        ftmp = engineData.referenceFrame
        Select Case ftmp
            'UPGRADE_WARNING: Couldn't resolve default property of object REFERENCE_FRAME_CYCLE. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            Case REFERENCE_FRAME_CYCLE
            'UPGRADE_WARNING: Couldn't resolve default property of object REFERENCE_FRAME_REVOLUTION. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            Case REFERENCE_FRAME_REVOLUTION
            Case Else
                Debug.Print("Error Frame")
        End Select


        ' numberOfCoilsAndInjectors is shared module state that other code reads as the active
        ' output count.
        numberOfCoilsAndInjectors = cylinderTooth
        changeMadeFlag = False
        ' Clears entries from index count through 7, the slots for unused outputs; for example, a
        ' count of 4 clears indices 4 to 7, and a count of 8 skips the loop. cylinderTooth must
        ' therefore reach at least index 7.
        For ctr = numberOfCoilsAndInjectors To 7
            If engineData.cylinderTooth(ctr) <> 0 Then
                engineData.cylinderTooth(ctr) = 0
                changeMadeFlag = True
            End If
        Next ctr
        ' The setup block is written and the setup tabs rebuilt only when an entry actually
        ' changed, and the tabs only when the setup form is showing.
        If changeMadeFlag Then
            Call frmEthernet.WriteSetupBlock()
            If frmSetup.Visible Then
                frmSetup.InitTabs()
            End If

        End If


    End Sub
    ''' <summary>
    ''' Resets every file directory to the folder the application runs from and works out the
    ''' settings directory, creating it if needed.
    ''' </summary>
    Public Sub resetDirectories()
        ' The CSV, PEB, PED, diagnostic and display directories all start out as the application
        ' folder.
        startUpDirectory = My.Application.Info.DirectoryPath
        directoryForCsv = startUpDirectory
        directoryForPeb = startUpDirectory
        directoryForPed = startUpDirectory
        directoryForPeDiag = startUpDirectory
        directoryForPeDisp = startUpDirectory
        ' GetFolderPath returns an empty string when the per-user application-data folder is
        ' unavailable, which sends control to the fallback below.
        iniDirectory = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
        If iniDirectory <> "" Then
            ' The subfolder path keeps a trailing backslash so callers can append a file name
            ' directly.
            iniDirectory = iniDirectory & "\Contoso Engine Systems\"
            ' The directory is created only when it does not already exist; an existing one is
            ' left as is.
            If My.Computer.FileSystem.DirectoryExists(iniDirectory) = True Then

            Else
                Call System.IO.Directory.CreateDirectory(iniDirectory)

            End If
        Else
            ' Without a per-user folder, settings live beside the application.
            iniDirectory = startUpDirectory

        End If

    End Sub
    ''' <summary>
    ''' Builds fuelStatusString with its back and fore colours and fuelStatusDisplayFlag from the
    ''' latest realTimeData; callers read these shared fields after the call.
    ''' </summary>
    Public Sub computeFuelStatusString()
        Dim ctr As Integer
        Dim bitPosition As Byte

        ' Defaults are reset on each call so text and colours from an earlier sample never
        ' persist.
        fuelStatusString = ""
        fuelStatusBackColor = backColorData
        fuelStatusForeColor = foreColorData
        ' The display is hidden below 10 on the rpm cal scale, unless a fuel cut turns it back on
        ' further down.
        If realTimeData.rpm.cal < 10 Then
            fuelStatusDisplayFlag = False
        Else
            fuelStatusDisplayFlag = True
        End If
        ' Injector over-current takes precedence over every other fuel message; when
        ' singleProcessorFlag is set the string stays empty in this case.
        If realTimeData.p2InjectorStatus > 0 Then
            If singleProcessorFlag Then
            Else
                fuelStatusString = "Injector Over Current" & vbCrLf

                ' Bits 0 to 7 map to injectors 1 to 8; for example, a status of &H05 adds lines
                ' for injectors 1 and 3.
                For ctr = 0 To 7
                    bitPosition = Math.Pow(2, ctr)
                    If (realTimeData.p2InjectorStatus And bitPosition) Then
                        fuelStatusString = fuelStatusString & "Injector " & ctr + 1 & " Over Current" & vbCrLf
                        fuelStatusBackColor = backColorDataError
                        fuelStatusForeColor = foreColorDataError
                    End If
                Next ctr
            End If
        Else
            ' The min-open-time test needs every bit of the mask set, not just one.
            If SYSTEM_STATUS_MIN_OPEN_TIME = (realTimeData.systemStatus1 And SYSTEM_STATUS_MIN_OPEN_TIME) Then
                fuelStatusString = "Fuel: Min Open Time"
                fuelStatusBackColor = backColorDataWarning
                fuelStatusForeColor = foreColorDataWarning
            Else
                ' With fuel enabled, each later check overwrites the text and colours of the
                ' earlier ones. From highest to lowest the messages rank: no random-2-sync, no
                ' run-2-sync, no pulse-2-sync, every other rev, staged, then OK, which keeps the
                ' default data colours.
                If realTimeData.fuelDisable = 0 Then
                    fuelStatusString = "Fuel: OK"
                    If realTimeData.stagedFlag > 0 Then
                        fuelStatusString = "Fuel: Staged"
                        fuelStatusBackColor = Color.Lime
                        fuelStatusForeColor = Color.Black
                    End If
                    If (realTimeData.systemStatus2 And &H1) Then
                        fuelStatusString = "Fuel: Every Other Rev"
                        fuelStatusBackColor = backColorDataInfo
                        fuelStatusForeColor = foreColorDataInfo
                    End If
                    If (engineData.syncSensorType = SYNC_SENSOR_PULSE_2_SYNC) Then
                        If realTimeData.pulse2SyncFlag = 0 Then
                            fuelStatusString = "Fuel: No Pulse-2-Sync"
                            fuelStatusBackColor = Color.Magenta
                            fuelStatusForeColor = Color.Black
                        End If
                    End If
                    If (engineData.run2SyncEnable > 0) Then
                        ' Run-2-sync is reported missing only when pulse2SyncFlag is 0 and bit 0
                        ' of p2ConfigStatus3 is also clear.
                        If realTimeData.pulse2SyncFlag = 0 And (realTimeData.p2ConfigStatus3 And &H1) = 0 Then
                            fuelStatusString = "Fuel: No Run-2-Sync"
                            fuelStatusBackColor = Color.Magenta
                            fuelStatusForeColor = Color.Black
                        End If

                    End If
                    If engineData.random2SyncEnable > 0 Then
                        ' The random-2-sync message appears when random2SyncFlag is nonzero.
                        If realTimeData.random2SyncFlag > 0 Then
                            fuelStatusString = "Fuel: No Random-2-Sync"
                            fuelStatusBackColor = Color.Magenta
                            fuelStatusForeColor = Color.Black
                        End If
                    End If


                End If
            End If

            ' The cut list is appended even after the min-open-time message, separated by a line
            ' break, and it forces the display on at any rpm.
            If realTimeData.fuelDisable > 0 Then
                If fuelStatusString <> "" Then fuelStatusString = fuelStatusString & vbCrLf
                ' Each set reason bit adds its own line, and all of them use the same error
                ' colours, so their order only affects the order of the text.
                fuelStatusString = fuelStatusString & "Fuel Cut because:"
                fuelStatusDisplayFlag = True
                If realTimeData.fuelDisable And &H20 Then
                    fuelStatusString = fuelStatusString & vbCrLf & "Launch Control"
                    fuelStatusBackColor = backColorDataError
                    fuelStatusForeColor = foreColorDataError
                End If
                If realTimeData.fuelDisable And 1 Then
                    fuelStatusString = fuelStatusString & vbCrLf & "Primary Rev Limit "
                    fuelStatusBackColor = backColorDataError
                    fuelStatusForeColor = foreColorDataError
                End If
                If realTimeData.fuelDisable And &H2 Then
                    fuelStatusString = fuelStatusString & vbCrLf & "Secondary Rev Limit "
                    fuelStatusBackColor = backColorDataError
                    fuelStatusForeColor = foreColorDataError
                End If
                If realTimeData.fuelDisable And &H4 Then
                    fuelStatusString = fuelStatusString & vbCrLf & "Digital Input"
                    ' Bits 0 to 6 of fuelDisableUserInputs name inputs #1 to #7 on the same line;
                    ' for example, &H0A adds " #2 #4".
                    For ctr = 0 To 6
                        bitPosition = Math.Pow(2, ctr)
                        If realTimeData.fuelDisableUserInputs And bitPosition Then fuelStatusString = fuelStatusString & " #" & ctr + 1

                    Next ctr
                    fuelStatusBackColor = backColorDataError
                    fuelStatusForeColor = foreColorDataError
                End If
                If realTimeData.fuelDisable And &H8 Then
                    fuelStatusString = fuelStatusString & vbCrLf & "Decel"
                    fuelStatusBackColor = backColorDataError
                    fuelStatusForeColor = foreColorDataError
                End If
                If realTimeData.fuelDisable And &H10 Then
                    fuelStatusString = fuelStatusString & vbCrLf & "Fuel Disabled"
                    fuelStatusBackColor = backColorDataError
                    fuelStatusForeColor = foreColorDataError
                End If
                If realTimeData.fuelDisable And &H40 Then
                    fuelStatusString = fuelStatusString & vbCrLf & "Stop Engine"
                    fuelStatusBackColor = backColorDataError
                    fuelStatusForeColor = foreColorDataError
                End If
                If realTimeData.fuelDisable And &H80 Then
                    fuelStatusString = fuelStatusString & vbCrLf & "Flood Clear"
                    fuelStatusBackColor = backColorDataError
                    fuelStatusForeColor = foreColorDataError
                End If
                If realTimeData.fuelDisable And REV_LIMIT_BOOST_BIT Then
                    fuelStatusString = fuelStatusString & vbCrLf & "Boost Rev Limit"
                    fuelStatusBackColor = backColorDataError
                    fuelStatusForeColor = foreColorDataError
                End If
                If realTimeData.fuelDisable And ANALOG_CUT_1_BIT Then
                    fuelStatusString = fuelStatusString & vbCrLf & "Cut #1"
                    fuelStatusBackColor = backColorDataError
                    fuelStatusForeColor = foreColorDataError
                End If
                If realTimeData.fuelDisable And ANALOG_CUT_2_BIT Then
                    fuelStatusString = fuelStatusString & vbCrLf & "Cut #2"
                    fuelStatusBackColor = backColorDataError
                    fuelStatusForeColor = foreColorDataError
                End If
                If realTimeData.fuelDisable And ANALOG_CUT_3_BIT Then
                    fuelStatusString = fuelStatusString & vbCrLf & "Cut #3"
                    fuelStatusBackColor = backColorDataError
                    fuelStatusForeColor = foreColorDataError
                End If
                If realTimeData.fuelDisable And ANALOG_CUT_4_BIT Then
                    fuelStatusString = fuelStatusString & vbCrLf & "Cut #4"
                    fuelStatusBackColor = backColorDataError
                    fuelStatusForeColor = foreColorDataError
                End If
                If realTimeData.fuelDisable And MODEL_CUT_BIT Then
                    fuelStatusString = fuelStatusString & vbCrLf & "Model Specific Cut"
                    fuelStatusBackColor = backColorDataError
                    fuelStatusForeColor = foreColorDataError
                End If
                If realTimeData.fuelDisable And SPEED_LIMIT_BIT Then
                    fuelStatusString = fuelStatusString & vbCrLf & "Speed Limit"
                    fuelStatusBackColor = backColorDataError
                    fuelStatusForeColor = foreColorDataError
                End If
                If realTimeData.fuelDisable And TPS_CAL_BIT Then
                    fuelStatusString = fuelStatusString & vbCrLf & "Waiting on TPS Auto Cal"
                    fuelStatusBackColor = backColorDataError
                    fuelStatusForeColor = foreColorDataError
                End If
            End If

        End If
    End Sub
    ''' <summary>
    ''' Returns fuel status text only, with no colours or display flag. It skips the sync checks,
    ''' the single-processor test and the speed-limit and TPS reasons, and it returns an empty
    ''' string when fuel is enabled with neither staged nor every-other-rev set.
    ''' </summary>
    Public Function computeFuelStatusStringOld() As String
        Dim outstr As String
        Dim ctr As Integer
        Dim bitPosition As Byte

        outstr = ""
        ' Each over-current injector adds its own line ending in a line break, using the same
        ' bit-to-injector mapping as computeFuelStatusString.
        If realTimeData.p2InjectorStatus > 0 Then
            For ctr = 0 To 7
                bitPosition = Math.Pow(2, ctr)
                If (realTimeData.p2InjectorStatus And bitPosition) Then _
                    outstr = outstr & "Injector " & ctr + 1 & " Over Current" & vbCrLf
            Next ctr
        Else
            If SYSTEM_STATUS_MIN_OPEN_TIME = (realTimeData.systemStatus1 And SYSTEM_STATUS_MIN_OPEN_TIME) Then
                outstr = outstr & "Fuel: Min Open Time"
            Else
                If realTimeData.fuelDisable = 0 Then
                    outstr = outstr & ""
                    ' When both staged and every-other-rev are set, the two messages are appended
                    ' to the same line.
                    If realTimeData.stagedFlag > 0 Then
                        outstr = outstr & "Fuel: Staged"
                    End If
                    If (realTimeData.systemStatus2 And &H1) Then
                        outstr = outstr & "Fuel: Every Other Rev"
                    End If
                Else
                    ' The cut header opens the string here because nothing comes before it in this
                    ' branch.
                    outstr = outstr & "Fuel Cut because:"
                    If realTimeData.fuelDisable And &H20 Then
                        outstr = outstr & vbCrLf & "Launch Control"
                    End If
                    If realTimeData.fuelDisable And 1 Then
                        outstr = outstr & vbCrLf & "Primary Rev Limit "
                    End If
                    If realTimeData.fuelDisable And &H2 Then
                        outstr = outstr & vbCrLf & "Secondary Rev Limit "
                    End If
                    If realTimeData.fuelDisable And &H4 Then
                        outstr = outstr & vbCrLf & "Digital Input"
                    End If
                    If realTimeData.fuelDisable And &H8 Then
                        outstr = outstr & vbCrLf & "Decel"
                    End If
                    If realTimeData.fuelDisable And &H10 Then
                        outstr = outstr & vbCrLf & "Fuel Disabled"
                    End If
                    If realTimeData.fuelDisable And &H40 Then
                        outstr = outstr & vbCrLf & "Stop Engine"
                    End If
                    If realTimeData.fuelDisable And &H80 Then
                        outstr = outstr & vbCrLf & "Flood Clear"
                    End If
                    If realTimeData.fuelDisable And REV_LIMIT_BOOST_BIT Then
                        outstr = outstr & vbCrLf & "Boost Rev Limit"
                    End If
                    If realTimeData.fuelDisable And ANALOG_CUT_1_BIT Then
                        outstr = outstr & vbCrLf & "Cut #1"
                    End If
                    If realTimeData.fuelDisable And ANALOG_CUT_2_BIT Then
                        outstr = outstr & vbCrLf & "Cut #2"
                    End If
                    If realTimeData.fuelDisable And ANALOG_CUT_3_BIT Then
                        outstr = outstr & vbCrLf & "Cut #3"
                    End If
                    If realTimeData.fuelDisable And ANALOG_CUT_4_BIT Then
                        outstr = outstr & vbCrLf & "Cut #4"
                    End If
                    If realTimeData.fuelDisable And MODEL_CUT_BIT Then
                        outstr = outstr & vbCrLf & "Model Specific Cut"
                    End If
                End If
            End If

        End If
        computeFuelStatusStringOld = outstr
    End Function
    ''' <summary>
    ''' Returns ignition status text from realTimeData: coil over-current, then the cut reasons,
    ''' then soft rev limits, then angle or charge-time clipping, or OK.
    ''' </summary>
    Public Function computeIgnitionStatusString() As String

        Dim outstr As String

        outstr = ""
        ' Coil over-current replaces every other ignition message.
        If realTimeData.p2CoilStatus > 0 Then
            outstr = "Coil OverCurrent"
        Else
            If realTimeData.ignitionDisable = 0 And realTimeData.p2CoilStatus = 0 Then
                ' With no ignition cut, any active soft rev limit takes precedence over the
                ' clipping messages.
                If realTimeData.primarySoftRevLimitFlag > 0 Or realTimeData.secondarySoftRevLimitFlag > 0 Or realTimeData.boostSoftRevLimitFlag > 0 Then
                    ' Each active soft limit adds a line; for example, primary plus boost gives
                    ' three lines in total, counting the header.
                    outstr = "Ignition Advance 0 because:"
                    If realTimeData.primarySoftRevLimitFlag > 0 Then
                        outstr = outstr + vbCrLf & "Primary Soft Rev Limit"
                    End If
                    If realTimeData.secondarySoftRevLimitFlag > 0 Then
                        outstr = outstr & vbCrLf & "Secondary Soft Rev Limit"
                    End If
                    If realTimeData.boostSoftRevLimitFlag > 0 Then
                        outstr = outstr & vbCrLf & "Boost Soft Rev Limit"
                    End If
                Else
                    ' Later checks overwrite earlier ones, so only one message shows:
                    ' less-than-min clipping ranks above greater-than-max, then charge-time
                    ' clipping, then OK.
                    outstr = "Ignition Status: OK"
                    ' Charge-time clipping is reported only when every bit of the mask is set.
                    If (realTimeData.p2SystemStatus And SYSTEM_STATUS_P2_CHARGE_TIME_CLIP_BIT) = SYSTEM_STATUS_P2_CHARGE_TIME_CLIP_BIT Then
                        outstr = "Ignition Charge Time: Clipped"
                    End If
                    If (realTimeData.systemStatus1 And &H40) Then
                        outstr = "Ignition Angle Clipped: Greater Than Max"
                    End If
                    If (realTimeData.systemStatus1 And &H80) Then
                        outstr = "Ignition Angle Clipped: Less Than Min"
                    End If



                End If
            Else
                ' Each set bit in ignitionDisable adds a reason line; unlike the fuel routine,
                ' bits &H8 and &H80 add no line here.
                outstr = "Ignition Cut because:"
                If realTimeData.p2CoilStatus > 0 Then
                    outstr = outstr & vbCrLf & "OverCurrent"
                End If
                If realTimeData.ignitionDisable And &H1 Then
                    outstr = outstr & vbCrLf & "Primary Rev Limit"
                End If
                If realTimeData.ignitionDisable And &H2 Then
                    outstr = outstr & vbCrLf & "Secondary Rev Limit"
                End If
                If realTimeData.ignitionDisable And &H4 Then
                    outstr = outstr & vbCrLf & "Digital Input"
                End If
                If realTimeData.ignitionDisable And &H20 Then
                    outstr = outstr & vbCrLf & "Launch Control"
                End If
                If realTimeData.ignitionDisable And &H10 Then
                    outstr = outstr & vbCrLf & "Ignition Disabled"
                End If
                If realTimeData.ignitionDisable And &H40 Then
                    outstr = outstr & vbCrLf & "Stop Engine"
                End If
                If realTimeData.ignitionDisable And REV_LIMIT_BOOST_BIT Then
                    outstr = outstr & vbCrLf & "Boost Rev Limit"
                End If
                If realTimeData.ignitionDisable And ANALOG_CUT_1_BIT Then
                    outstr = outstr & vbCrLf & "Cut #1"
                End If
                If realTimeData.ignitionDisable And ANALOG_CUT_2_BIT Then
                    outstr = outstr & vbCrLf & "Cut #2"
                End If
                If realTimeData.ignitionDisable And ANALOG_CUT_3_BIT Then
                    outstr = outstr & vbCrLf & "Cut #3"
                End If
                If realTimeData.ignitionDisable And ANALOG_CUT_4_BIT Then
                    outstr = outstr & vbCrLf & "Cut #4"
                End If
                If realTimeData.ignitionDisable And MODEL_CUT_BIT Then
                    outstr = outstr & vbCrLf & "Model Specific Cut"
                End If
                If realTimeData.ignitionDisable And SPEED_LIMIT_BIT Then
                    outstr = outstr & vbCrLf & "Speed Limit"
                End If
                If realTimeData.ignitionDisable And TPS_CAL_BIT Then
                    outstr = outstr & vbCrLf & "Waiting in TPS Auto Cal"
                End If

            End If
        End If

        ' The result is returned to the caller and no shared state is changed.
        computeIgnitionStatusString = outstr
    End Function
End Module
