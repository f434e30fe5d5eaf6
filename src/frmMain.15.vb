Option Strict Off
Option Explicit On

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Start Up and Shut Down"
    ''' <summary>
    ''' Builds everything the program needs before the main window shows. The order follows the
    ''' data: the globals and arrays first; the 3D plots before InitData (which hides the fuel
    ''' plot); InitData before the other forms (their constructors read engineData and the lists)
    ''' and before ReadConfigFile (InitData resets windows, colours and displays, so it would undo
    ''' the saved settings); frmEthernet.init before ReadConfigFile too, since init sets the UDP
    ''' timeout that the file holds.
    ''' </summary>
    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim i As Integer

        ' Same form as the ECU version strings (3.06.03); file headers store it and
        ' ReadDataFromFile compares 7 characters of it.
        versionString = versionMajor & "." & frmEthernet.padZeros(versionMinor, 2) & "." & frmEthernet.padZeros(versionBuild, 2)
        CFG_FILE_NAME = "welmeLin.cfg"
        fontSize8 = 8
        fontSize9 = 9
        fontSize10 = 10
        fontSize12 = 12
        myDegChar = ChrW(176)
        LabelToTextBoxOffset = 3
        ' Child forms hide instead of disposing until the main form closes.
        overrideDisposeFlag = True

        allocateGlobals()
        checkForMonitorModeFile()   ' also runs setupLables
        resetDirectories()          ' ReadConfigFile needs iniDirectory
        myHelp = New MyHelpProvider ' several form constructors register help strings

        frm3DFuelPlot = New frm3dPlot(WT_FUEL_TABLE)
        frm3DIgnitionPlot = New frm3dPlot(WT_IGNITION_TABLE)
        frm3DLambdaDesired = New frm3dPlot(WT_TARGET_LAMBDA_TABLE)
        frm3DLambdaCorrection = New frm3dPlot(WT_LAMBDA_CORRECTION)
        frm3dGraph = New frm3dPlot(WT_GRAPH)

        InitData()
        ' The 3D plots size their data from these (the table bounds InitData just set).
        RPM_INDEX_MAX = arrayData.rpmPoints
        LOAD_INDEX_MAX = arrayData.loadPoints

        frmFuelGrid = New frmGrid(WT_FUEL_TABLE)
        frmIgnitionGrid = New frmGrid(WT_IGNITION_TABLE)
        frmDesiredLambdaGrid = New frmGrid(WT_TARGET_LAMBDA_TABLE)
        frmFuelFactors = New frmFactors(0)
        frmIgnitionFactors = New frmFactors(1)
        ReDim frmDisplayArray(2), frmPwmArray(7), frmCompArray(3), frmCompBArray(1), frmUserArray(7), frmHbridgeArray(3)
        For i = 0 To 7
            frmPwmArray(i) = New frmPwm(i)
            frmUserArray(i) = New frmUser(i)
        Next
        For i = 0 To 3
            frmCompArray(i) = New frmCompA(i)
            frmHbridgeArray(i) = New frmHbridge(i)
        Next
        For i = 0 To 2
            frmDisplayArray(i) = New frmDisplay(i)
        Next
        frmCompBArray(COMP_MAP_TYPE) = New frmCompB(COMP_MAP_TYPE)
        frmCompBArray(COMP_BARO_TYPE) = New frmCompB(COMP_BARO_TYPE)

        ethernetOkFlag = frmEthernet.init()
        ReadConfigFile()
        setupMonitorFeatures()      ' after the file, as it marks window 88 closed
        SetupForms()
        SetupHelp()

        ' Not WithEvents, so its handler is joined here.
        toolStripGradientEnable = New MyToolStripCheckBox
        toolStripGradientEnable.Text = "Enable Gradient"
        ToolStrip2.Items.Add(toolStripGradientEnable)
        AddHandler toolStripGradientEnable.CheckedChanged, AddressOf toolStripGradientEnableCheckChanged
        ' Joined only now: the designer's ClientSize already resizes the form before the 3D plots exist.
        AddHandler Me.Resize, AddressOf frmMain_Resize
    End Sub

    ''' <summary>
    ''' Runs once the main window is on screen, as frmSplash centres itself on it. Then the ECU is
    ''' searched for; with none found the offline ECU picker follows when its flag is set. The menus
    ''' and saved windows are set up for whatever was found, and polling starts.
    ''' </summary>
    Private Sub frmMain_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        If displaySplashScreenFlag Then frmSplash.ShowDialog(Me)

        If ethernetOkFlag Then ecuOnline = FindEcu(True)
        If Not ecuOnline And displayOfflineScreenFlag Then frmOffline.ShowDialog(Me)

        ConfigMonitorBasedOnHardware()
        setupMenus()
        SetupAllWindows()
        UpdateStatusBar()
        Timer1.Enabled = True
    End Sub

    ''' <summary>
    ''' The child forms have already run their FormClosing and, while overrideDisposeFlag was set,
    ''' cancelled it to hide. Clearing the flag and the cancel lets the program close; the settings
    ''' file is written first, so the window states the children just saved are kept. Polling stops
    ''' first, as Timer1 is not disposed with the form.
    ''' </summary>
    Private Sub frmMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Timer1.Enabled = False
        overrideDisposeFlag = False
        WriteConfigFile()
        e.Cancel = False
    End Sub
#End Region

#Region "Config File"
    ''' <summary>
    ''' Writes the settings file that ReadConfigFile reads: the same fields, types and order, from
    ''' the version and monitor count header to the end mark 85.
    ''' </summary>
    Public Sub WriteConfigFile()
        Dim i, j, index As Integer
        Try
            Using writer As New System.IO.BinaryWriter(System.IO.File.Create(iniDirectory & "\" & CFG_FILE_NAME))
                writer.Write(versionMajor)
                writer.Write(versionMinor)
                writer.Write(versionBuild)
                writer.Write(SystemInformation.MonitorCount)

                For index = 0 To 95
                    With saveWindow(index)
                        writer.Write(.windowState)
                        writer.Write(.top)
                        writer.Write(.left)
                        writer.Write(.height)
                        writer.Write(.width)
                        writer.Write(.open)
                    End With
                Next

                writer.Write(ethernetTimeOutValue)
                writer.Write(startUpDirectory)
                writer.Write(If(firmwareUpdateFileName, ""))

                For index = 0 To UBound(AddSubFactor, 1)
                    writer.Write(AddSubFactor(index))
                Next
                For index = 0 To UBound(MultDivideFactor, 1)
                    writer.Write(MultDivideFactor(index))
                Next
                For index = 0 To UBound(afrMultFactor, 1)
                    writer.Write(afrMultFactor(index))
                Next

                writer.Write(zoomAxisFuel)
                writer.Write(zoomFrameFuel)
                writer.Write(xRotationAngleFuel)
                writer.Write(yRotationAngleFuel)
                writer.Write(zRotationAngleFuel)

                writer.Write(zoomAxisIgnition)
                writer.Write(zoomFrameIgnition)
                writer.Write(xRotationAngleIgnition)
                writer.Write(yRotationAngleIgnition)
                writer.Write(zRotationAngleIgnition)

                writer.Write(zoomAxisGraph)
                writer.Write(zoomFrameGraph)
                writer.Write(xRotationAngleGraph)
                writer.Write(yRotationAngleGraph)
                writer.Write(zRotationAngleGraph)

                For index = 0 To 3
                    writer.Write(realTimePlotChannel(index))
                    writer.Write(realTimePlotMax(index))
                    writer.Write(realTimePlotMin(index))
                Next

                writer.Write(frmFuelFactorsIndex)
                writer.Write(frmIgnitionFactorsIndex)

                For index = 0 To 3
                    writer.Write(FuelArrayMarkerColor(index).ToArgb())
                Next
                For index = 0 To 3
                    writer.Write(IgnitionArrayMarkerColor(index).ToArgb())
                Next
                For index = 0 To 3
                    writer.Write(DesiredLambdaArrayMarkerColor(index).ToArgb())
                Next

                writer.Write(FuelFormsBackGroundColor.ToArgb())
                writer.Write(IgnitionFormsBackGroundColor.ToArgb())

                writer.Write(FuelTracerColor.ToArgb())
                writer.Write(IgnitionTracerColor.ToArgb())
                writer.Write(DesiredLambdaTracerColor.ToArgb())

                writer.Write(FuelTracerEnable)
                writer.Write(IgnitionTracerEnable)
                writer.Write(DesiredLambdaTracerEnable)

                With fuelGradient
                    writer.Write(.tracerEnable)
                    writer.Write(.tracerType)
                    writer.Write(.gradientEnable)
                    writer.Write(.gradientType)
                    writer.Write(.minValue)
                    writer.Write(.maxValue)
                    writer.Write(.minLambdaValue)
                    writer.Write(.maxLambdaValue)
                    writer.Write(.numAverages)
                End With

                ' The ignition and desired lambda counts are read back as Singles.
                With ignitionGradient
                    writer.Write(.tracerEnable)
                    writer.Write(.tracerType)
                    writer.Write(.gradientEnable)
                    writer.Write(.gradientType)
                    writer.Write(.minValue)
                    writer.Write(.maxValue)
                    writer.Write(.minLambdaValue)
                    writer.Write(.maxLambdaValue)
                    writer.Write(CSng(.numAverages))
                End With

                With desiredLambdaGradient
                    writer.Write(.tracerEnable)
                    writer.Write(.tracerType)
                    writer.Write(.gradientEnable)
                    writer.Write(.gradientType)
                    writer.Write(.minValue)
                    writer.Write(.maxValue)
                    writer.Write(.minLambdaValue)
                    writer.Write(.maxLambdaValue)
                    writer.Write(CSng(.numAverages))
                End With

                writer.Write(zoomAxisLambdaCorrection)
                writer.Write(zoomFrameLambdaCorrection)
                writer.Write(xRotationAngleLambdaCorrection)
                writer.Write(yRotationAngleLambdaCorrection)
                writer.Write(zRotationAngleLambdaCorrection)

                writer.Write(zoomAxisLambdaDesired)
                writer.Write(zoomFrameLambdaDesired)
                writer.Write(xRotationAngleLambdaDesired)
                writer.Write(yRotationAngleLambdaDesired)
                writer.Write(zRotationAngleLambdaDesired)

                writer.Write(showMarkerFlagFuel)
                writer.Write(showMarkerFlagIgnition)
                writer.Write(showMarkerFlagLambdaDesired)
                writer.Write(showMarkerFlagLambdaCorrection)

                For i = 0 To UBound(myDisplayNames, 2)
                    writer.Write(myDisplayFont(i))
                    writer.Write(myDisplaySize(i))
                    writer.Write(myDisplayIncludeDigital(i))
                    For j = 0 To UBound(myDisplayNames, 1)
                        writer.Write(myDisplayNames(j, i))
                    Next
                Next

                writer.Write(zeroRpmSampleRate)
                writer.Write(validRpmSampleRate)

                writer.Write(displaySplashScreenFlag)
                writer.Write(displayOfflineScreenFlag)

                writer.Write(myFeaturesIndex)

                writer.Write(directoryForCsv)
                writer.Write(directoryForPeb)
                writer.Write(directoryForPed)
                writer.Write(directoryForPeDiag)
                writer.Write(directoryForPeDisp)

                writer.Write(If(etcFirmwareUpdateFileName, ""))
                writer.Write(If(vvcFirmwareUpdateFileName, ""))

                ' End mark.
                writer.Write(85)
            End Using
        Catch ex As Exception
            Debug.Print("----------  cfg File Write Error  -----------")
        End Try
    End Sub
#End Region

#Region "Global Arrays"
    ''' <summary>
    ''' Allocates frmGlobal's unbounded arrays at the bounds their users index. A combo list whose
    ''' names the code gives (its constants' comments, *_STRING constants, texts shown elsewhere)
    ''' holds them in code order; the others get one empty entry per code their constants name, so
    ''' the combos fill and the range checks of CheckForBadData work. myArray, the key of the ECU
    ''' password, stays all zeros.
    ''' </summary>
    Private Sub allocateGlobals()
        ReDim myArray(15)
        ReDim saveWindow(NUMBER_OF_WINDOWS - 1)
        ' One factor per window number (SetupAddMultSmooth is given the focused window).
        ReDim AddSubFactor(NUMBER_OF_WINDOWS - 1), MultDivideFactor(NUMBER_OF_WINDOWS - 1), afrMultFactor(NUMBER_OF_WINDOWS - 1)
        ReDim realTimePlotChannel(3), realTimePlotMax(3), realTimePlotMin(3)
        ReDim FuelArrayMarkerColor(3), IgnitionArrayMarkerColor(3), DesiredLambdaArrayMarkerColor(3)
        ' Three displays of 12 positions.
        ReDim myDisplaySize(2), myDisplayFont(2), myDisplayIncludeDigital(2), myDisplayNames(11, 2)
        ' The tables are 25 rpm by 26 load cells (InitData's rpmPoints 24 and loadPoints 25).
        ReDim lambdaArray(24, 25), lambdaArrayTotal(24, 25), lambdaArrayCounts(24, 25), lambdaArrayFactor(24, 25)
        ReDim undoFuelArrayFlag(9), undoIgnitionArrayFlag(9), undoLambdaArrayFlag(9)
        ReDim undoFuelArray(24, 25, 9), undoIgnitionArray(24, 25, 9), undoLambdaArray(24, 25, 9)
        ReDim temperatureArray(255)
        ReDim dataExpander(11)
        ' 18 blocks of 512 bytes, unpacked into 1152 samples of 8 bytes.
        ReDim triggerDiagnosticsTmpArray(9215), triggerDiagnosticsTmpArrayP1(9215)
        ReDim triggerDiagnosticsArrayCrank(1151), triggerDiagnosticsArrayCam(1151), triggerDiagnosticsArrayInjector(1151), triggerDiagnosticsArrayCoil(1151)
        ReDim triggerDiagnosticsArrayStatus(1151), triggerDiagnosticsArrayTooth(1151), triggerDiagnosticArrayRpm(1151)
        ' The data acquisition file header: 8 analog, 4 frequency, 8 user, 12 expander channels.
        ReDim dataAcquisitionDirectory(128), dataAcquisitionPage(255), dataAcquisitionSaveList(21)
        ReDim dataAcquisitionAnalogName(7), dataAcquisitionAnalogOffset(7), dataAcquisitionAnalogScale(7), dataAcquisitionAnalogRange(7)
        ReDim dataAcquisitionFrequencyName(3), dataAcquisitionFrequencyScale(3)
        ReDim dataAcquisitionUserChannel(7), dataAcquisitionUserType(7), dataAcquisitionUserInputName(7), dataAcquisitionUserInputType(7)
        ReDim dataAcquisitionClosedLoopType(7), dataAcquisitionClosedLoopFlag(7), dataAcquisitionDataExpander(11)
        numberOfCylindersArray = {1, 2, 3, 4, 5, 6, 8}   ' CYLINDER_TYPE_1 to _8
        ReDim pwmFrequencyArray(0)

        ' Font sizes are read back as numbers (frmDisplay); the defaults use entries 1 and 3.
        displayFontArray = New String() {"8", "9", "10", "12"}
        displaySizeArray = {"1x1", "1x2", "1x3", "1x4", "1x5", "1x6", "2x1", "2x2", "2x3", "2x4", "2x5", "2x6",
                            "3x1", "3x2", "3x3", "3x4", "4x1", "4x2", "4x3", "5x1", "5x2", "6x1", "6x2"}
        ethernetTimeOutArray = Enumerable.Range(0, 11).Select(Function(n) n & " s").ToArray()    ' entry n is n seconds
        passwordFeatureArray = blankList(31)    ' an empty entry hides its box (frmPassword2)
        modelConfigArray = {"Not Specified", "YMH YFZ450", "Kawasaki KFX450", "Suzuki LTR450", "Suzuki DS450", "Yamaha YFM700R"}
        infoLightArray = {"Injector Open Circuit", "Coil Open Circuit", "Digital Output Open Circuit", "Air Temperature Out of Range",
                          "Water Temperature Out of Range", "TPS Out of Range", "MAP Out of Range", "Barometric Pressure Out of Range", "Data Acquisition Running"}

        missingToothSensitivityArray = {"High", "Normal", "Low 1", "Low 2"}
        numberOfTachPulsesArray = blankList(1)
        loadControlArray = {LOAD_TYPE_TPS_STRING, LOAD_TYPE_MAP_PSI_STRING, LOAD_TYPE_MAF_STRING}
        tpsSensorArray = blankList(1)
        tempSensorChannelArray = {"None", "Default"}.Concat(numbered("User ", 8)).ToArray()
        tempSensorArray = {"None", "User", "GM 1", "GM 2", "GM 3", "Honda 1", "Honda 2", "Yamaha 1", "Yamaha 2", "Kawasaki 1", "Kawasaki 2"}
        triggerSensorTypeArray = {"2 Wire", "Hall"}
        syncSensorTypeArray = {"Not Used", "2 Wire", "Hall", "Opposite", "Pulse-2-Sync"}
        pulse2SyncChannelArray = {"MAP"}.Concat(numbered("Analog ", 7)).ToArray()
        triggerWheelTypeArray = {"2-0", "3-0", "4-0", "8-0", "12-0", "12-1", "18+1", "24-0", "24-1", "24-2", "24+1", "30-2", "32-2", "36-2", "60-0", "60-2",
                                 "88.5 Merc", "Subaru", "36-1", "9-0", "6+1", "4-0 A", "1-0", "24-X", "V10", "24-2-2", "12-3", "15-2", "24-2 KTM"}
        syncPulsesArray = {"1 Tooth", "Honda Y", "Subaru", "Ecotec", "Mazda Y A", "Mazda Y B", "Ford 5.0 Coyote", "GM LS3"}   ' the CAM_WHEEL_TYPE_ codes
        triggerFilterTypeArray = blankList(0)
        injectionTypeArray = {"None", "Semi Sequential", "Sequential", "Throttle Body", "Random Sequential", "Throttle Body DP"}
        openTimeRangeArray = blankList(3)
        ignitionTypeArray = {"None", "Wasted Spark", "Distributor", "Sequential"}
        engineTypeArray = {"Even Fire", "Odd Fire", "2 Stroke"}
        systemDistanceTypeArray = blankList(1)
        systemTemperatureTypeArray = {myDegChar & "F", myDegChar & "C"}
        systemPressureTypeArray = {"psi", "kPa"}
        lambdaDisplayTypeArray = {DESIRED_LAMBDA_LAMBDA_STRING, DESIRED_LAMBDA_AFR_STRING}
        lambdaSensorTypeArray = blankList(0)
        lambdaSensorChannelArray = {"None"}.Concat(numbered("Analog ", 7)).ToArray()
        ' The barometer uses the same codes.
        mapSensorArray = {"None", "User Defined", "1 ATM", "2 ATM", "3 ATM", "Yamaha 1", "Yamaha 2", "Kawasaki 1"}.Concat(numbered("Frequency ", 7)).ToArray()
        baroSensorArray = mapSensorArray
        baroChannelArray = {"None", "MAP"}.Concat(numbered("Analog ", 8)).Concat(numbered("Digital ", 7)).ToArray()
        mafSensorTypeArray = {"User Defined", "Mustang", "GM Ecotec"}
        mafSensorChannelArray = {"None"}.Concat(numbered("Analog ", 7)).Concat(numbered("Frequency ", 7)).ToArray()
        analogChannelRangeArray = blankList(21)
        analogCutTypeArray = {"Off", "Fuel", "Ignition", "Fuel and Ignition", "Fuel Pump", "Fuel and Ignition and Fuel Pump"}
        analogCutChannelArray = {"None"}.Concat(numbered("Analog ", 8)).Concat({"Air Temp", "Water Temp", "User 1 Temp", "User 2 Temp"}).Concat(numbered("Frequency ", 4)).ToArray()
        filterTypeArray = blankList(0)
        ' Input codes above 200 (speed, not usable, starter, clutch) are fixed and not in the list.
        digitalInputTypeArray = {"Off", "Cut Fuel", "Cut Ignition", "Cut Engine", "Secondary Rev Limit", "Idle Bump", "Secondary Tables", "Disable Lambda",
                                 "Shift Cut", "Traction Control", "Fixed Advance", "Close IAC", "Cut Fuel Pump", "Cut Fuel and Ignition and Fuel Pump", "Frequency"}
        digitalInputTypeArray_IGN = digitalInputTypeArray
        digitalOutputTypeArray = {"Off", "Air Temp", "Water Temp", "RPM", "MAP", "TPS", "Fuel Pump", "Tach", "Info Light"}.Concat(numbered("Analog ", 8)) _
                                 .Concat(numbered("User Temp ", 2)).Concat(numbered("Digital Input ", 7)).Concat({"Always On", "Battery Voltage"}).Concat(numbered("Frequency ", 4)) _
                                 .Concat({"Coolant Light", "Stepper", "Idle PWM", "Table PWM", "Not Usable", "Reverse Light", "Star IAC", "ETC PWM", "ETC Direction",
                                          "Three Wire IAC", "IAC Bump", "Oil Injection", "Speedo", "H-Bridge PWM", "H-Bridge Direction", "Starter", "Fuel Light", "Smart Coil"}).ToArray()
        userInputTypeArray = {"Modify Fuel", "Modify Ignition", "Cut Ignition Percent"}
        userInputChannelArray = {"None", "TPS", "IAC Position"}.Concat(numbered("Analog ", 8)).Concat(numbered("User Temp ", 2)).Concat(numbered("PWM Duty ", 8)) _
                                .Concat(numbered("Frequency ", 4)).Concat({"MAP", "Baro", "RPM"}).ToArray()
        uavFuelResetArray = blankList(0)
        uavTempArray = {"Not Defined"}

        pwmTypeArray = {"RPM", "TPS", "MAP", "Air Temp", "Water Temp", "Battery Volt"}.Concat(numbered("Analog ", 8)).Concat({"User 1 Temp", "User 2 Temp"}) _
                       .Concat(numbered("Frequency ", 4)).Concat({"Time", "Traction Control Ignition", "IAC", "Barometer"}).ToArray()
        pwmClosedLoopTypeArray = numbered("Analog ", 8).Concat(numbered("User ", 8)).Concat({"TPS", "MAP", "Water", "Air", "RPM"}).ToArray()
        pwmArmStartTypeArray = {"Always", "RPM", "TPS", "MAP", "Air", "Water", "Battery"}.Concat(numbered("Analog ", 8)).Concat(numbered("User Temp ", 2)) _
                               .Concat(numbered("Frequency ", 4)).Concat(numbered("Digital Input ", 7)).ToArray()
        pwmDirectionArray = blankList(1)
        hbridgeTypeArray = {"Off", "RPM", "TPS", "MAP"}
        hbridgeLogicArray = {"Greater Than", "Less Than"}
        ' IAC_TYPE_PWM_0 to _7 drive outputs #1 to #8, which the PWM menu calls PWM 1 to PWM 8.
        iacOutputTypeArray = numbered("PWM ", 8).Concat({"Stepper", "Star", "Three Wire", "Not Used"}).ToArray()
        iacDirectionTypeArray = {"Increase", "Decrease"}
        iacLoadTypeArray = {"TPS", "MAP", "MAF"}
        iacModeTypeArray = {"Manual", "RPM Control"}
        iacPowerLevelArray = {"Always On", "Off After 100 ms", "Off After 1000 ms"}
        iacStepRateArray = {"400 Steps/s", "200 Steps/s", "100 Steps/s", "50 Steps/s", "25 Steps/s"}
        iacDisableChannelArray = {"None"}.Concat(numbered("Digital Input ", 7)).Concat(numbered("Analog ", 8)).Concat(numbered("Frequency ", 4)).ToArray()
        iacRangeExtenderArray = {"Off", "Low", "High"}
        IacBumpInputArray = {"None"}.Concat(numbered("Digital Input ", 7)).Concat(numbered("Analog ", 8)).ToArray()
        IacBumpOutputArray = numbered("Digital Output ", 10).Concat({"None"}).ToArray()
        startingTempTypeArray = {"Water", "Air"}.Concat(numbered("User ", 8)).ToArray()
        accelTempTypeArray = startingTempTypeArray
        iacTempTypeArray = startingTempTypeArray
        accelTypeArray = {"TPS", "MAP"}
        lambdaTempTypeArray = {"None"}.Concat(startingTempTypeArray).ToArray()
        OilInjectionOutputArray = IacBumpOutputArray
        speedoOutputArray = IacBumpOutputArray
        speedoFrequencyTypeArray = {"Off"}.Concat(numbered("Frequency ", 4)).ToArray()
        knockAnalogChannelArray = {"Not Used"}.Concat(numbered("Analog ", 8)).ToArray()
        knockDigitalChannelArray = numbered("Digital Input ", 10)
        knockGainArray = blankList(0)
        knockFreqArray = blankList(0)
        slChannelArray = numbered("Digital Input ", 7).Concat(numbered("Analog ", 8)).ToArray()
        lcChannelArray = slChannelArray.Concat({"TPS", "MAP", "MAF", "RPM"}).ToArray()
        lcTypeArray = {"Ignition", "Fuel", "Fuel and Ignition"}
        alTempTypeArray = {"Not Used", "Water", "Air", "User 1", "User 2"}
        tcFrequencyTypeArray = speedoFrequencyTypeArray
        tcTypeArray = {"Rate", "Slip"}
        tcDesiredTypeArray = {"RPM", "TPS", "MAP", "Driven Wheel", "Non Driven Wheel"}.Concat(numbered("Analog ", 8)).ToArray()
        slTypeArray = lcTypeArray.Concat({"Ignition Cut", "Ignition Cut and Fuel"}).ToArray()
        slFrequencyTypeArray = {"Not Defined"}.Concat(numbered("Frequency ", 4)).ToArray()
        etcSensorTypeArray = {"Not Defined", "Analog", "PWM"}
        canBusRateArray = {"Off", "125 K", "250 K", "500 K", "1000 K"}
        vvcLoadTypeArray = {"TPS", "MAP"}
        cylinderCompFuelTypeArray = {"RPM", "TPS", "MAP"}
        cylinderCompIgnitionTypeArray = cylinderCompFuelTypeArray
        dataAcqStartConditionArray = {"Nothing", "RPM", "TPS", "MAP", "Air", "Water"}.Concat(numbered("Analog ", 8)).Concat(numbered("Frequency ", 4)).ToArray()
    End Sub

    ''' <summary>
    ''' name 1 to name count: numbered("Analog ", 2) gives Analog 1, Analog 2.
    ''' </summary>
    Private Shared Function numbered(ByVal name As String, ByVal count As Integer) As String()
        Return Enumerable.Range(1, count).Select(Function(n) name & n).ToArray()
    End Function

    ''' <summary>
    ''' A list of upperBound + 1 empty names.
    ''' </summary>
    Private Shared Function blankList(ByVal upperBound As Integer) As String()
        Return Enumerable.Repeat("", upperBound + 1).ToArray()
    End Function
#End Region

End Class
