' Loads saved window, display and plotting settings from a binary file into shared form-level
' variables, then reopens the windows that were marked open. ReadConfigFile reads a fixed sequence
' of values after a three-part version header and a monitor-count check, clamping a few of them on
' the way. When the file cannot be read, or its trailing marker does not match, it falls back to
' the reset routines instead. SetupAllWindows walks the saveWindow slots that ReadConfigFile
' filled and sends each slot marked open to its Open routine. Nearly all Open routines call
' SetupWindow and then BringToFront on a form instance.
Imports System.IO

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form
#Region " globals "
#Region "'Global Form Pointers'"
#End Region
#End Region

#Region "Config File"
    ''' <summary>
    ''' Fields are read strictly in order, with no tags or lengths around them, so adding, removing
    ''' or reordering any read shifts every value after it. configFileErrorFlag reports only whether
    ''' the read threw an exception.
    ''' </summary>
    Public Sub ReadConfigFile()
        Try
            ' The path is built by plain concatenation with a backslash, so iniDirectory is
            ' expected to have no trailing separator.
            Dim configFileName As String = iniDirectory & "\" & CFG_FILE_NAME
            Dim versionMajor, versionMinor, versionBuild, index, monitorCount As Integer
            Dim configFile As New FileInfo(configFileName)
            ' The Using block disposes the reader and its file stream on every path, including
            ' when an exception jumps to the Catch.
            Using reader As New BinaryReader(configFile.OpenRead())
                Dim i, j As Integer

                versionMajor = reader.ReadInt32()
                versionMinor = reader.ReadInt32()
                versionBuild = reader.ReadInt32()

                ' Only the exact version 3.6.3 is loaded. A file with header 3,6,2, for example,
                ' reads no further. It triggers no reset, and configFileErrorFlag still ends up
                ' False, so all globals keep whatever values they had before the call.
                If versionMajor = 3 And versionMinor = 6 And versionBuild = 3 Then
                    monitorCount = reader.ReadInt32()
                    ' When the saved monitor count differs from the current one, nothing else is
                    ' read. Positions stored for another monitor layout are never applied, and the
                    ' globals stay unchanged with no reset.
                    If monitorCount = SystemInformation.MonitorCount Then

                        ' There are 96 window records, each made of five Int32 values and one
                        ' Boolean. BinaryReader reads a Boolean as one byte, so each record is 21
                        ' bytes and the whole block is 96 × 21 = 2016 bytes.
                        For index = 0 To 95
                            saveWindow(index).windowState = reader.ReadInt32()
                            saveWindow(index).top = reader.ReadInt32()
                            saveWindow(index).left = reader.ReadInt32()
                            saveWindow(index).height = reader.ReadInt32()
                            saveWindow(index).width = reader.ReadInt32()
                            saveWindow(index).open = reader.ReadBoolean()
                        Next

                        ' This second pass forces any windowState other than 0, 1 or 2 to 0. For
                        ' example, a stored 5 becomes 0, while a stored 2 is kept.
                        For index = 0 To 95
                            With saveWindow(index)
                                If .windowState <> 2 And .windowState <> 1 And .windowState <> 0 Then .windowState = 0
                            End With
                        Next

                        ' The timeout is clamped to the range 500..10000. A stored 200 becomes
                        ' 500, and 25000 becomes 10000.
                        ethernetTimeOutValue = reader.ReadInt32()
                        If ethernetTimeOutValue < 500 Then ethernetTimeOutValue = 500
                        If ethernetTimeOutValue > 10000 Then ethernetTimeOutValue = 10000

                        ' ReadString reads a string prefixed by its length, encoded in 7-bit
                        ' chunks. A corrupt length can throw or read past the data, and either
                        ' outcome ends in the Catch.
                        startUpDirectory = reader.ReadString()
                        firmwareUpdateFileName = reader.ReadString()

                        ' The number of Single values read depends on the current UBound of each
                        ' factor array. Resizing AddSubFactor, MultDivideFactor or afrMultFactor
                        ' therefore changes the file layout for every field that follows.
                        For index = 0 To UBound(AddSubFactor, 1)
                            AddSubFactor(index) = reader.ReadSingle()
                        Next
                        For index = 0 To UBound(MultDivideFactor, 1)
                            MultDivideFactor(index) = reader.ReadSingle()
                        Next
                        For index = 0 To UBound(afrMultFactor, 1)
                            afrMultFactor(index) = reader.ReadSingle()
                        Next

                        ' Each 3D view stores five Single values in the same order: axis zoom,
                        ' frame zoom, then the X, Y and Z rotation angles. This order repeats for
                        ' the ignition, graph, lambda correction and lambda desired views.
                        zoomAxisFuel = reader.ReadSingle()
                        zoomFrameFuel = reader.ReadSingle()
                        xRotationAngleFuel = reader.ReadSingle()
                        yRotationAngleFuel = reader.ReadSingle()
                        zRotationAngleFuel = reader.ReadSingle()

                        zoomAxisIgnition = reader.ReadSingle()
                        zoomFrameIgnition = reader.ReadSingle()
                        xRotationAngleIgnition = reader.ReadSingle()
                        yRotationAngleIgnition = reader.ReadSingle()
                        zRotationAngleIgnition = reader.ReadSingle()

                        zoomAxisGraph = reader.ReadSingle()
                        zoomFrameGraph = reader.ReadSingle()
                        xRotationAngleGraph = reader.ReadSingle()
                        yRotationAngleGraph = reader.ReadSingle()
                        zRotationAngleGraph = reader.ReadSingle()

                        ' There are four real-time plot channels, each stored as an Int16 channel
                        ' followed by a Single maximum and a Single minimum. That makes 10 bytes
                        ' per channel and 40 bytes in total.
                        For index = 0 To 3
                            realTimePlotChannel(index) = reader.ReadInt16()
                            realTimePlotMax(index) = reader.ReadSingle()
                            realTimePlotMin(index) = reader.ReadSingle()
                        Next

                        ' An out-of-range index is reset to 0 rather than clamped to the nearest
                        ' bound. For fuel, the valid range is 0..4, so both -1 and 5 become 0. For
                        ' ignition, the valid range is 0..3.
                        frmFuelFactorsIndex = reader.ReadInt16()
                        If frmFuelFactorsIndex < 0 Or frmFuelFactorsIndex > 4 Then frmFuelFactorsIndex = 0
                        frmIgnitionFactorsIndex = reader.ReadInt16()
                        If frmIgnitionFactorsIndex < 0 Or frmIgnitionFactorsIndex > 3 Then frmIgnitionFactorsIndex = 0

                        ' Color.FromArgb(Int32) unpacks the alpha, red, green and blue bytes from
                        ' a single 32-bit value. The stored alpha is therefore kept as it was
                        ' saved.
                        FuelArrayMarkerColor(0) = Color.FromArgb(reader.ReadInt32())
                        FuelArrayMarkerColor(1) = Color.FromArgb(reader.ReadInt32())
                        FuelArrayMarkerColor(2) = Color.FromArgb(reader.ReadInt32())
                        FuelArrayMarkerColor(3) = Color.FromArgb(reader.ReadInt32())

                        IgnitionArrayMarkerColor(0) = Color.FromArgb(reader.ReadInt32())
                        IgnitionArrayMarkerColor(1) = Color.FromArgb(reader.ReadInt32())
                        IgnitionArrayMarkerColor(2) = Color.FromArgb(reader.ReadInt32())
                        IgnitionArrayMarkerColor(3) = Color.FromArgb(reader.ReadInt32())

                        DesiredLambdaArrayMarkerColor(0) = Color.FromArgb(reader.ReadInt32())
                        DesiredLambdaArrayMarkerColor(1) = Color.FromArgb(reader.ReadInt32())
                        DesiredLambdaArrayMarkerColor(2) = Color.FromArgb(reader.ReadInt32())
                        DesiredLambdaArrayMarkerColor(3) = Color.FromArgb(reader.ReadInt32())

                        FuelFormsBackGroundColor = Color.FromArgb(reader.ReadInt32())
                        IgnitionFormsBackGroundColor = Color.FromArgb(reader.ReadInt32())

                        FuelTracerColor = Color.FromArgb(reader.ReadInt32())
                        IgnitionTracerColor = Color.FromArgb(reader.ReadInt32())
                        DesiredLambdaTracerColor = Color.FromArgb(reader.ReadInt32())

                        FuelTracerEnable = reader.ReadBoolean()
                        IgnitionTracerEnable = reader.ReadBoolean()
                        DesiredLambdaTracerEnable = reader.ReadBoolean()

                        ' Each gradient block stores Boolean, Byte, Boolean, Byte, then four
                        ' Single values and a 4-byte numAverages. The fuel block holds numAverages
                        ' as an Int32.
                        fuelGradient.tracerEnable = reader.ReadBoolean()
                        fuelGradient.tracerType = reader.ReadByte()
                        fuelGradient.gradientEnable = reader.ReadBoolean()
                        fuelGradient.gradientType = reader.ReadByte()
                        fuelGradient.minValue = reader.ReadSingle()
                        fuelGradient.maxValue = reader.ReadSingle()
                        fuelGradient.minLambdaValue = reader.ReadSingle()
                        fuelGradient.maxLambdaValue = reader.ReadSingle()
                        fuelGradient.numAverages = reader.ReadInt32()

                        ignitionGradient.tracerEnable = reader.ReadBoolean()
                        ignitionGradient.tracerType = reader.ReadByte()
                        ignitionGradient.gradientEnable = reader.ReadBoolean()
                        ignitionGradient.gradientType = reader.ReadByte()
                        ignitionGradient.minValue = reader.ReadSingle()
                        ignitionGradient.maxValue = reader.ReadSingle()
                        ignitionGradient.minLambdaValue = reader.ReadSingle()
                        ignitionGradient.maxLambdaValue = reader.ReadSingle()
                        ' Here numAverages is stored as a Single and converted with CInt, which
                        ' rounds to the nearest integer with ties going to even. So 2.5 becomes 2
                        ' and 3.5 becomes 4. A value too large for Integer throws
                        ' OverflowException, which takes the Catch path.
                        ignitionGradient.numAverages = CInt(reader.ReadSingle())

                        desiredLambdaGradient.tracerEnable = reader.ReadBoolean()
                        desiredLambdaGradient.tracerType = reader.ReadByte()
                        desiredLambdaGradient.gradientEnable = reader.ReadBoolean()
                        desiredLambdaGradient.gradientType = reader.ReadByte()
                        desiredLambdaGradient.minValue = reader.ReadSingle()
                        desiredLambdaGradient.maxValue = reader.ReadSingle()
                        desiredLambdaGradient.minLambdaValue = reader.ReadSingle()
                        desiredLambdaGradient.maxLambdaValue = reader.ReadSingle()
                        desiredLambdaGradient.numAverages = CInt(reader.ReadSingle())

                        zoomAxisLambdaCorrection = reader.ReadSingle()
                        zoomFrameLambdaCorrection = reader.ReadSingle()
                        xRotationAngleLambdaCorrection = reader.ReadSingle()
                        yRotationAngleLambdaCorrection = reader.ReadSingle()
                        zRotationAngleLambdaCorrection = reader.ReadSingle()

                        zoomAxisLambdaDesired = reader.ReadSingle()
                        zoomFrameLambdaDesired = reader.ReadSingle()
                        xRotationAngleLambdaDesired = reader.ReadSingle()
                        yRotationAngleLambdaDesired = reader.ReadSingle()
                        zRotationAngleLambdaDesired = reader.ReadSingle()

                        ' There are four marker-visibility flags, one byte each, in the order
                        ' fuel, ignition, lambda desired, lambda correction.
                        showMarkerFlagFuel = reader.ReadBoolean()
                        showMarkerFlagIgnition = reader.ReadBoolean()
                        showMarkerFlagLambdaDesired = reader.ReadBoolean()
                        showMarkerFlagLambdaCorrection = reader.ReadBoolean()

                        ' The outer loop runs over the second dimension of myDisplayNames, one
                        ' pass per display. Each display stores a font byte, a size byte and an
                        ' include-digital flag, followed by one name byte for each entry of the
                        ' first dimension. A name byte above 105 becomes 0, so 200 reads as 0.
                        ' myDisplayFont, myDisplaySize and myDisplayIncludeDigital need at least
                        ' as many entries as displays; otherwise the index error ends in the
                        ' Catch.
                        For i = 0 To UBound(myDisplayNames, 2)
                            myDisplayFont(i) = reader.ReadByte()
                            myDisplaySize(i) = reader.ReadByte()
                            myDisplayIncludeDigital(i) = reader.ReadBoolean()
                            For j = 0 To UBound(myDisplayNames, 1)
                                myDisplayNames(j, i) = reader.ReadByte()
                                If myDisplayNames(j, i) > 105 Then myDisplayNames(j, i) = 0
                            Next
                        Next

                        ' Both sample rates are read as raw bytes with no range check here. Only
                        ' the marker mismatch below and the Catch reset them to 1.
                        zeroRpmSampleRate = reader.ReadByte()
                        validRpmSampleRate = reader.ReadByte()

                        displaySplashScreenFlag = reader.ReadBoolean()
                        displayOfflineScreenFlag = reader.ReadBoolean()

                        ' myFeaturesIndex is range-checked only after the directory and firmware
                        ' strings have been read. The check does not affect the read position, so
                        ' its placement does not change the layout.
                        myFeaturesIndex = reader.ReadByte()

                        directoryForCsv = reader.ReadString()
                        directoryForPeb = reader.ReadString()
                        directoryForPed = reader.ReadString()
                        directoryForPeDiag = reader.ReadString()
                        directoryForPeDisp = reader.ReadString()

                        etcFirmwareUpdateFileName = reader.ReadString()
                        vvcFirmwareUpdateFileName = reader.ReadString()

                        If myFeaturesIndex > MY_FEATURES_INDEX_LAST Then myFeaturesIndex = 0

                        ' The trailing Int32 is checked against 85 before the stored settings are
                        ' accepted. On a mismatch, window positions, colours, plots and displays
                        ' are reset, and the timeout, tracer flags and sample rates get fixed
                        ' defaults. The directories, factors, gradients and camera values already
                        ' read are kept. configFileErrorFlag still ends up False on this path. A
                        ' file that ends before this marker throws EndOfStreamException instead.
                        index = reader.ReadInt32()
                        If index <> 85 Then
                            ResetWindowPositions()
                            ResetSystemColors()
                            ResetRealTimePlot()
                            resetTheDisplays()
                            ethernetTimeOutValue = 1000
                            FuelTracerEnable = False
                            IgnitionTracerEnable = False
                            DesiredLambdaTracerEnable = False
                            zeroRpmSampleRate = 1
                            validRpmSampleRate = 1
                        End If
                    End If
                End If
            End Using
            ' This line is reached after every path through the Using block that did not throw.
            ' That includes a version or monitor mismatch and a bad trailing marker.
            configFileErrorFlag = False
        Catch ex As Exception
            ' Any exception from opening or reading the file lands here, such as a missing file, a
            ' short file or an out-of-range index. Unlike the marker-mismatch path, this path also
            ' calls resetDirectories and resetConfig and sets myFeaturesIndex to 0.
            Debug.Print("----------  cfg File Error  -----------")
            configFileErrorFlag = True
            resetDirectories()
            ResetWindowPositions()
            ResetSystemColors()
            ResetRealTimePlot()
            resetConfig()
            resetTheDisplays()
            ethernetTimeOutValue = 1000
            FuelTracerEnable = False
            IgnitionTracerEnable = False
            DesiredLambdaTracerEnable = False
            zeroRpmSampleRate = 1
            validRpmSampleRate = 1
            myFeaturesIndex = 0
        End Try
    End Sub
#End Region

#Region "Setup Windows Routines"
    ''' <summary>
    ''' decodeExtraArray and SetupEcuNotes always run, before any window is reopened. Saved windows
    ''' are reopened only when passwordValidFlag is True. updateAllFormsWithUnits runs at the end
    ''' either way. The open flags come from the saveWindow entries that ReadConfigFile fills.
    ''' </summary>
    Public Sub SetupAllWindows()

        frmEthernet.decodeExtraArray()

        SetupEcuNotes()

        Dim i As Integer

        If passwordValidFlag = True Then

            ' The loop starts at 1, so slot 0 is never reopened even when its open flag is set. A
            ' form whose FormNames value is n sits in slot n - 1. Select Case runs only the first
            ' case whose value matches, so if two case expressions give the same slot, only the
            ' earlier one opens.
            For i = 1 To 95
                If saveWindow(i).open = True Then
                    Select Case (i)
                        Case FormNames.frmFuelGrid - 1
                            OpenFuelGrid()
                        Case FormNames.frmIgnitionGrid - 1
                            OpenIgnitionGrid()
                        Case FormNames.frmDataGrid - 1
                            OpenDataGrid()
                        Case FormNames.frmSetup - 1
                            OpenSetup()
                        Case FormNames.Form3dIgnitionPlot - 1
                            Open3dIgnitionPlot()
                        Case FormNames.Form3dFuelPlot - 1
                            Open3dFuelPlot()
                        Case FormNames.frmOutputDiagnostics - 1
                            OpenOutputDiagnostics()
                        Case FormNames.frmTriggerDiagnostics - 1
                            OpenTriggerDiagnostics()
                        Case FormNames.frmComp - 1
                            OpenComp()
                        Case FormNames.frmAccel - 1
                            OpenAccel()
                        Case FormNames.frmCanBus - 1
                            openCanBus()
                        Case FormNames.frmCylinder - 1
                            OpenCylinder()
                        Case FormNames.frmAnalog1 - 1
                            OpenAnalog1()
                        Case FormNames.frmDigitalInput - 1
                            OpenDigitalInput()
                        Case FormNames.frmDigitalOutput - 1
                            openDigitalOutput()
                        ' This slot has a case of its own even though it opens nothing, so an open
                        ' flag here does not reach the Case Else message.
                        Case FormNames.frmDigitalOutputModify - 1
                            'nothing for this one
                        Case FormNames.frmFuelFactors - 1
                            OpenFuelFactors()
                        Case FormNames.frmIgnitionFactors - 1
                            OpenIgnitionFactors()
                        Case FormNames.frmStatus - 1
                            OpenStatus()
                        Case FormNames.frmStatus1 - 1
                            OpenStatus1()
                        Case FormNames.frmDesiredLambdaGrid - 1
                            OpenDesiredLambdaGrid()
                        Case FormNames.frmSystemColors - 1
                            OpenSystemColors()
                        Case FormNames.frmDataAcquisition - 1
                            OpenDataAcquisition()
                        Case FormNames.frmDisplay - 1
                            'nothing for this one
                        Case FormNames.frmInputDiagnostics - 1
                            OpenInputDiagnostics()
                        Case FormNames.frmIac - 1
                            OpenIac()
                        Case FormNames.frmKnock - 1
                            openKnock()
                        Case FormNames.frmYFZ - 1
                            OpenYfz()
                        Case FormNames.frmLambda - 1
                            OpenLambda()
                        Case FormNames.frmLambdaArray - 1
                            OpenLambdaArray()
                        Case FormNames.frmRealTimePlot - 1
                            OpenRealTimePlot()
                        Case FormNames.Form3dLambdaCorrectionPlot - 1
                            Open3dLambdaCorrectionPlot()
                        Case FormNames.Form3dLambdaDesiredPlot - 1
                            Open3dLambdaDesiredPlot()
                        ' Slot 30 is matched by its literal value and opens nothing.
                        Case 30
                            ' this is not user opened - either from dig, user or secondary tables
                        Case FormNames.frmData3dPlot - 1
                            ' this is not user opened - either from digital, user or secondary tables
                        Case FormNames.frmSensor - 1
                            OpenSensor()
                        Case FormNames.frmDataUser - 1
                            OpenDataUser()
                        Case FormNames.frmDataAcquisitionSetup - 1
                            OpenDataAcquisitionSetup()
                        Case FormNames.frmPeakAndHold - 1
                            OpenPeakAndHold()
                        Case FormNames.frmBasic - 1
                            OpenBasic()
                        ' Pwm, Comp, CompB and Hbridge slots are computed as the FormNames value
                        ' plus MIN_FORM_INDEX plus CUSTOM_FORM_INDEX, minus 1, instead of the
                        ' plain value minus 1. The first argument to OpenPwm selects the channel,
                        ' from 0 to 7.
                        Case FormNames.frmPwm0 + FormNames.MIN_FORM_INDEX + FormNames.CUSTOM_FORM_INDEX - 1
                            OpenPwm(0, True)
                        Case FormNames.frmPwm1 + FormNames.MIN_FORM_INDEX + FormNames.CUSTOM_FORM_INDEX - 1
                            OpenPwm(1, True)
                        Case FormNames.frmPwm2 + FormNames.MIN_FORM_INDEX + FormNames.CUSTOM_FORM_INDEX - 1
                            OpenPwm(2, True)
                        Case FormNames.frmPwm3 + FormNames.MIN_FORM_INDEX + FormNames.CUSTOM_FORM_INDEX - 1
                            OpenPwm(3, True)
                        Case FormNames.frmPwm4 + FormNames.MIN_FORM_INDEX + FormNames.CUSTOM_FORM_INDEX - 1
                            OpenPwm(4, True)
                        Case FormNames.frmPwm5 + FormNames.MIN_FORM_INDEX + FormNames.CUSTOM_FORM_INDEX - 1
                            OpenPwm(5, True)
                        Case FormNames.frmPwm6 + FormNames.MIN_FORM_INDEX + FormNames.CUSTOM_FORM_INDEX - 1
                            OpenPwm(6, True)
                        Case FormNames.frmPwm7 + FormNames.MIN_FORM_INDEX + FormNames.CUSTOM_FORM_INDEX - 1
                            OpenPwm(7, True)
                        Case FormNames.frmNotes - 1
                            OpenNotes()
                        Case FormNames.frmComp0 + FormNames.MIN_FORM_INDEX + FormNames.CUSTOM_FORM_INDEX - 1
                            OpenCompA(0)
                        Case FormNames.frmComp1 + FormNames.MIN_FORM_INDEX + FormNames.CUSTOM_FORM_INDEX - 1
                            OpenCompA(1)
                        Case FormNames.frmComp2 + FormNames.MIN_FORM_INDEX + FormNames.CUSTOM_FORM_INDEX - 1
                            OpenCompA(2)
                        Case FormNames.frmComp3 + FormNames.MIN_FORM_INDEX + FormNames.CUSTOM_FORM_INDEX - 1
                            OpenCompA(3)
                        Case FormNames.frmCompB0 + FormNames.MIN_FORM_INDEX + FormNames.CUSTOM_FORM_INDEX - 1
                            OpenCompB(0)
                        Case FormNames.frmCompB1 + FormNames.MIN_FORM_INDEX + FormNames.CUSTOM_FORM_INDEX - 1
                            OpenCompB(1)
                        Case (FormNames.frmFuelAngle - 1)
                            OpenFuelAngle()
                        Case (FormNames.frmTraction - 1)
                            OpenTractionControl()
                        Case (FormNames.frmLaunchControl - 1)
                            openLaunchControl()
                        Case (FormNames.frmAntiLagControl - 1)
                            openAntiLagControl()
                        Case (FormNames.frmTables - 1)
                            OpenSecondaryTables()
                        Case (FormNames.frmExtra - 1)
                            openExtra()
                        Case (FormNames.frm2dGraph - 1)
                            Open2dGraph()
                        Case (FormNames.frm3dGraph - 1)
                            Open3dGraph()
                        Case (FormNames.frmEthernetSetup - 1)
                            OpenEthernetSetup()
                        ' The passwords form has a slot but is never reopened from saved state.
                        Case (FormNames.frmPasswords - 1)
                            'not opened
                        Case (FormNames.frmDisplay0 - 1)
                            ' The eight user display slots pass their display number, 0 to 7, to
                            ' openUser.
                            openUser(0)
                        Case (FormNames.frmDisplay1 - 1)
                            openUser(1)
                        Case (FormNames.frmDisplay2 - 1)
                            openUser(2)
                        Case (FormNames.frmDisplay3 - 1)
                            openUser(3)
                        Case (FormNames.frmDisplay4 - 1)
                            openUser(4)
                        Case (FormNames.frmDisplay5 - 1)
                            openUser(5)
                        Case (FormNames.frmDisplay6 - 1)
                            openUser(6)
                        Case (FormNames.frmDisplay7 - 1)
                            openUser(7)
                        Case (FormNames.frmLight - 1)
                            OpenLight()
                        Case (FormNames.frmCylinderFuel - 1)
                            OpenCylinderFuel()
                        Case (FormNames.frmDigitalNames - 1)
                            openDigitalNames()
                        Case (FormNames.frmDataExpander - 1)
                            OpenDataExpander()
                        ' Slots 72..74 map by literal value to display array entries 0..2.
                        Case 72
                            openDisplay(0)
                        Case 73
                            openDisplay(1)
                        Case 74
                            openDisplay(2)
                        Case (FormNames.frmSlider - 1)
                            openSlider()
                        Case (FormNames.frmStart - 1)
                            openStart()
                        Case (FormNames.frmEtc - 1)
                            openEtc()
                        Case (FormNames.frmUav - 1)
                            openUav()
                        Case (FormNames.frmSpeedLimit - 1)
                            openSpeedLimit()
                        Case (FormNames.frmChargeTime - 1)
                            openChargeTime()
                        Case (FormNames.frmDigitalInputModify - 1)
                            OpenDigitalInputModify()
                        Case (FormNames.frmTelnovo - 1)
                            openTelnovo()
                        Case (FormNames.frmOilInjection - 1)
                            openOilInjection()
                        Case (FormNames.frmSpeedo - 1)
                            openSpeedo()
                        ' As with OpenPwm, openHbridge takes the bridge number, from 0 to 3, and
                        ' True as its second argument.
                        Case (FormNames.frmHbridge0 + FormNames.MIN_FORM_INDEX + FormNames.CUSTOM_FORM_INDEX - 1)
                            openHbridge(0, True)
                        Case (FormNames.frmHbridge1 + FormNames.MIN_FORM_INDEX + FormNames.CUSTOM_FORM_INDEX - 1)
                            openHbridge(1, True)
                        Case (FormNames.frmHbridge2 + FormNames.MIN_FORM_INDEX + FormNames.CUSTOM_FORM_INDEX - 1)
                            openHbridge(2, True)
                        Case (FormNames.frmHbridge3 + FormNames.MIN_FORM_INDEX + FormNames.CUSTOM_FORM_INDEX - 1)
                            openHbridge(3, True)
                        Case (FormNames.frmVvc - 1)
                            openVvc()
                        ' A slot marked open that matches no case shows a modal message box naming
                        ' the slot number, for example "Window 90 not defined!". The loop
                        ' continues with the next slot once the box is dismissed. Each unmatched
                        ' slot shows its own box.
                        Case Else
                            MsgBox("Window " & i & " not defined!")
                    End Select
                End If
            Next i
        End If

        ' This runs even when passwordValidFlag is False and no window was reopened.
        updateAllFormsWithUnits()

    End Sub
    
    ''' <summary>
    ''' Like most Open routines here, this prepares the form through its SetupWindow and then raises
    ''' it with BringToFront.
    ''' </summary>
    Public Sub openSlider()
        frmSlider.SetupWindow()
        frmSlider.BringToFront()

    End Sub

    ''' <summary>
    ''' index must be a valid position in frmDisplayArray. The reopen loop passes only 0, 1 or 2,
    ''' for slots 72 to 74.
    ''' </summary>
    Public Sub openDisplay(ByVal index As Integer)
        frmDisplayArray(index).SetupWindow()
        frmDisplayArray(index).BringToFront()
    End Sub

    Public Sub openCompMap()
        frmCompMap.SetupWindow()
        frmCompMap.BringToFront()

    End Sub

    Public Sub OpenSystemColors()
        frmSystemColors.SetupWindow()
        frmSystemColors.BringToFront()

    End Sub

    Public Sub OpenBasic()
        frmBasic.SetupWindow()
        frmBasic.BringToFront()


    End Sub

    Public Sub OpenDesiredLambdaGrid()
        frmDesiredLambdaGrid.SetupWindow()
        frmDesiredLambdaGrid.BringToFront()


    End Sub

    ''' <summary>
    ''' When ignitionOnlyFlag is True the fuel grid is never set up, whether it is opened by hand or
    ''' from a saved open flag.
    ''' </summary>
    Public Sub OpenFuelGrid()
        If ignitionOnlyFlag = True Then Exit Sub

        frmFuelGrid.SetupWindow()
        frmFuelGrid.BringToFront()


    End Sub

    ''' <summary>
    ''' These Private openers are reached only from inside frmMain, for example through the reopen
    ''' loop.
    ''' </summary>
    Private Sub openEtc()
        frmEtc.SetupWindow()
        frmEtc.BringToFront()
    End Sub

    Private Sub openSpeedLimit()
        frmSpeedLimit.SetupWindow()
        frmSpeedLimit.BringToFront()
    End Sub

    Private Sub openChargeTime()
        frmChargeTime.SetupWindow()
        frmChargeTime.BringToFront()
    End Sub

    Private Sub openUav()
        frmUav.SetupWindow()
        frmUav.BringToFront()
    End Sub

    Private Sub openLaunchControl()
        frmLaunchControl.SetupWindow()
        frmLaunchControl.BringToFront()
    End Sub

    Private Sub openAntiLagControl()
        frmAntiLagControl.SetupWindow()
        frmAntiLagControl.BringToFront()
    End Sub

    Private Sub OpenTractionControl()
        frmTractionControl.SetupWindow()
        frmTractionControl.BringToFront()


    End Sub

    ''' <summary>
    ''' This opens frmCylinderIgnition, and OpenCylinderFuel below opens frmCylinderFuel. The
    ''' frmCylinder slot in the reopen loop maps to this routine.
    ''' </summary>
    Public Sub OpenCylinder()

        frmCylinderIgnition.SetupWindow()
        frmCylinderIgnition.BringToFront()

    End Sub

    Public Sub OpenCylinderFuel()
        frmCylinderFuel.SetupWindow()
        frmCylinderFuel.BringToFront()


    End Sub


    Public Sub OpenLight()
        frmLight.SetupWindow()
        frmLight.BringToFront()


    End Sub

    Public Sub OpenAnalog1()
        frmAnalog1.SetupWindow()
        frmAnalog1.BringToFront()


    End Sub

    Public Sub openCanBus()
        frmCanBus.SetupWindow()
        frmCanBus.BringToFront()


    End Sub

    Public Sub OpenAccel()
        frmAccel.SetupWindow()
        frmAccel.BringToFront()


    End Sub

    Public Sub OpenFuelAngle()
        frmFuelAngle.SetupWindow()
        frmFuelAngle.BringToFront()

    End Sub

    Public Sub OpenComp()
        frmComp.SetupWindow()
        frmComp.BringToFront()

    End Sub

    Public Sub OpenTriggerDiagnostics()
        frmTriggerDiagnostics.SetupWindow()
        frmTriggerDiagnostics.BringToFront()


    End Sub

    Public Sub Open2dGraph()
        frm2dGraph.SetupWindow()
        frm2dGraph.BringToFront()

    End Sub

    ''' <summary>
    ''' The 2D graph is redrawn only while its form is visible. Calls made while it is hidden do
    ''' nothing, and no redraw is queued for later.
    ''' </summary>
    Public Sub draw2Dgraph()
        If frm2dGraph.Visible = True Then frm2dGraph.updateGraph()
    End Sub

    Public Sub OpenIgnitionGrid()
        frmIgnitionGrid.SetupWindow()
        frmIgnitionGrid.BringToFront()


    End Sub

    ''' <summary>
    ''' The frmDataGrid slot opens the frmData instance.
    ''' </summary>
    Public Sub OpenDataGrid()
        frmData.SetupWindow()
        frmData.BringToFront()

    End Sub

    Public Sub OpenDataUser()
        frmDataUser.SetupWindow()
        frmDataUser.BringToFront()

    End Sub

    Public Sub OpenSetup()

        frmSetup.SetupWindow()
        frmSetup.BringToFront()

    End Sub

    Public Sub OpenSensor()
        frmSensor.SetupWindow()
        frmSensor.BringToFront()

    End Sub

    ''' <summary>
    ''' Unlike the other openers, this shows frmTables modally with this form as owner and blocks
    ''' until it closes. The reopen loop never calls it; the frmTables slot goes to
    ''' OpenSecondaryTables instead.
    ''' </summary>
    Public Sub OpenTables()
        frmTables.ShowDialog(Me)
    End Sub

    Public Sub OpenDataExpander()

        frmDataExpander.SetupWindow()
        frmDataExpander.BringToFront()

    End Sub

    ''' <summary>
    ''' The frmTables slot in the reopen loop maps to this routine, which opens frmSecondaryTables
    ''' modelessly.
    ''' </summary>
    Public Sub OpenSecondaryTables()
        frmSecondaryTables.SetupWindow()
        frmSecondaryTables.BringToFront()


    End Sub

    Public Sub OpenFuelFactors()
        frmFuelFactors.SetupWindow()
        frmFuelFactors.BringToFront()


    End Sub

    Public Sub OpenIgnitionFactors()

        frmIgnitionFactors.SetupWindow()
        frmIgnitionFactors.BringToFront()


    End Sub

    ''' <summary>
    ''' Setting Owner to this form keeps the plot window in front of it and minimizes and closes it
    ''' together with it. TopMost = False stops the plot from floating above other applications. The
    ''' same four steps repeat for each 3D window below.
    ''' </summary>
    Public Sub Open3dIgnitionPlot()

        frm3DIgnitionPlot.SetupWindow()
        frm3DIgnitionPlot.BringToFront()
        frm3DIgnitionPlot.Owner = Me
        frm3DIgnitionPlot.TopMost = False
    End Sub

    ''' <summary>
    ''' These steps are the same as for the ignition plot, applied to frm3dGraph, whose camera
    ''' values ReadConfigFile loads as the graph view.
    ''' </summary>
    Public Sub Open3dGraph()

        frm3dGraph.SetupWindow()
        frm3dGraph.BringToFront()
        frm3dGraph.Owner = Me
        frm3dGraph.TopMost = False
    End Sub

    ''' <summary>
    ''' These steps are the same as for the ignition plot, applied to the fuel 3D plot, whose camera
    ''' settings ReadConfigFile loads.
    ''' </summary>
    Public Sub Open3dFuelPlot()
        frm3DFuelPlot.SetupWindow()
        frm3DFuelPlot.BringToFront()
        frm3DFuelPlot.Owner = Me
        frm3DFuelPlot.TopMost = False

    End Sub


    ''' <summary>
    ''' These steps are the same as for the ignition plot, applied to the lambda desired plot.
    ''' </summary>
    Public Sub Open3dLambdaDesiredPlot()
        frm3DLambdaDesired.SetupWindow()
        frm3DLambdaDesired.BringToFront()
        frm3DLambdaDesired.Owner = Me
        frm3DLambdaDesired.TopMost = False

    End Sub

    ''' <summary>
    ''' These steps are the same as for the ignition plot, applied to the lambda correction plot.
    ''' </summary>
    Public Sub Open3dLambdaCorrectionPlot()
        frm3DLambdaCorrection.SetupWindow()
        frm3DLambdaCorrection.BringToFront()
        frm3DLambdaCorrection.Owner = Me
        frm3DLambdaCorrection.TopMost = False

    End Sub

    ''' <summary>
    ''' This follows the common pattern, SetupWindow and then BringToFront, with no owner change,
    ''' and is reached from the frmOutputDiagnostics slot.
    ''' </summary>
    Public Sub OpenOutputDiagnostics()


        frmOutputDiagnostics.SetupWindow()
        frmOutputDiagnostics.BringToFront()

    End Sub


#End Region

End Class
