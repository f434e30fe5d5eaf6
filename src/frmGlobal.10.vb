' Configures shared display and conversion state for real-time and logger channels. SetupUnits
' writes unit suffixes and format strings into realTimeData from engineData's temperature and
' pressure settings, and ecuUnitsToLc later reads the MAP format and unit from there, so MAP
' labels follow whatever SetupUnits last chose. initMaf fills the paired MAF calibration tables
' for one sensor type, and setupMonitorFeatures rebuilds the per-monitor feature flags and toggles
' toolbar items. The IAC conversions branch on engineData.iacType. setupTelnovoWindows calls
' setupTelnovoDisplay first, then resets and positions saved window geometry before opening
' windows.
Partial Module frmGlobal

    '-----------------------------------------------------------------------------

    '--------------------------------------------------------------------------------------

    '---------------------------------------------------------------------------------


    Public Sub SetupUnits()

        ' Air and water always share one temperature unit: 0 gives Fahrenheit, 1 gives Celsius,
        ' and any other value gives a " TBD" placeholder. The leading space lets the suffix be
        ' appended directly to a formatted value.
        Select Case engineData.systemTempType
            Case 0
                realTimeData.air.unit = " " & myDegChar & "F"
                realTimeData.water.unit = " " & myDegChar & "F"
            Case 1
                realTimeData.air.unit = " " & myDegChar & "C"
                realTimeData.water.unit = " " & myDegChar & "C"
            Case Else
                realTimeData.air.unit = " TBD"
                realTimeData.water.unit = " TBD"
        End Select

        ' Cases 0 and 1 set both MAP and barometer to one decimal. Case Else changes only MAP, to
        ' whole numbers, and leaves the barometer unit and format as they were before.
        Select Case engineData.systemPressureType
            Case 0
                realTimeData.map.unit = " psi"
                realTimeData.map.format = "F1"
                realTimeData.barometer.unit = " psi"
                realTimeData.barometer.format = "F1"
            Case 1
                realTimeData.map.unit = " kPa"
                realTimeData.map.format = "F1"
                realTimeData.barometer.unit = " kPa"
                realTimeData.barometer.format = "F1"
            Case Else
                realTimeData.map.unit = " TBD"
                realTimeData.map.format = "F0"

        End Select


    End Sub


    '------------------------------------------------------------------------------------
    ' Function: Initialize MAF curve
    '------------------------------------------------------------------------------------
    Public Sub initMaf()

        ' User-defined tables are returned untouched. The ECOTEC case and any unmatched type also
        ' assign nothing, so existing calibration values remain.
        Select Case engineData.mafSensorType
            Case MAF_SENSOR_TYPE_USER_DEFINED
                Exit Sub

            Case MAF_SENSOR_TYPE_MUSTANG
                ' Sixteen breakpoints are written, and index i of the voltage table pairs with
                ' index i of the grams-per-second table. Both tables rise strictly, from 32 to
                ' 5000 and from 0 to 15047.
                engineData.mafSensorVoltageCal(0) = 32
                engineData.mafSensorVoltageCal(1) = 528
                engineData.mafSensorVoltageCal(2) = 743
                engineData.mafSensorVoltageCal(3) = 964
                engineData.mafSensorVoltageCal(4) = 1195
                engineData.mafSensorVoltageCal(5) = 1450
                engineData.mafSensorVoltageCal(6) = 1660
                engineData.mafSensorVoltageCal(7) = 1992
                engineData.mafSensorVoltageCal(8) = 2316
                engineData.mafSensorVoltageCal(9) = 2582
                engineData.mafSensorVoltageCal(10) = 2997
                engineData.mafSensorVoltageCal(11) = 3214
                engineData.mafSensorVoltageCal(12) = 3580
                engineData.mafSensorVoltageCal(13) = 3884
                engineData.mafSensorVoltageCal(14) = 4381
                engineData.mafSensorVoltageCal(15) = 5000

                engineData.mafSensorGramsPerSecCal(0) = 0
                engineData.mafSensorGramsPerSecCal(1) = 138
                engineData.mafSensorGramsPerSecCal(2) = 212
                engineData.mafSensorGramsPerSecCal(3) = 320
                engineData.mafSensorGramsPerSecCal(4) = 468
                engineData.mafSensorGramsPerSecCal(5) = 694
                engineData.mafSensorGramsPerSecCal(6) = 922
                engineData.mafSensorGramsPerSecCal(7) = 1354
                engineData.mafSensorGramsPerSecCal(8) = 1931
                engineData.mafSensorGramsPerSecCal(9) = 2524
                engineData.mafSensorGramsPerSecCal(10) = 3652
                engineData.mafSensorGramsPerSecCal(11) = 4414
                engineData.mafSensorGramsPerSecCal(12) = 5924
                engineData.mafSensorGramsPerSecCal(13) = 7386
                engineData.mafSensorGramsPerSecCal(14) = 10370
                engineData.mafSensorGramsPerSecCal(15) = 15047

            Case MAF_SENSOR_TYPE_ECOTEC
        End Select

    End Sub

    '----------------------------------------------------------------------------------------
    ' precondtion: callers must call max index first
    '----------------------------------------------------------------------------------------
    Public Sub setupMonitorFeatures()
        Dim i, j As Integer

        '-----------------------------------------------------------------------------
        ' set new features array to false
        '-----------------------------------------------------------------------------
        ReDim myFeatures(MY_FEATURES_INDEX_LAST)

        ' ReDim without Preserve gives every monitor entry fresh arrays with upper bounds 7, 7, 7,
        ' 6 and 9, that is 8 injectors, 8 coils, 8 analog, 7 digital inputs and 10 digital
        ' outputs. Any earlier flag values are discarded.
        For i = 0 To UBound(myFeatures)
            ReDim myFeatures(i).injectors(7)
            ReDim myFeatures(i).coils(7)

            ReDim myFeatures(i).analog(7)
            ReDim myFeatures(i).digitalIn(6)
            ReDim myFeatures(i).digitalOut(9)
        Next

        ' f is True here, so every feature of every monitor starts enabled. The blocks below then
        ' switch off what particular monitors lack.
        For i = 0 To UBound(myFeatures)

            Dim f As Boolean

            f = True
            With myFeatures(i)
                .cam = f
                .iac = f
                .canBus = f
                .pwmOutputs = f

                .showInjectors = f

                For j = 0 To UBound(.injectors)
                    .injectors(j) = f
                Next

                For j = 0 To UBound(.coils)
                    .coils(j) = f
                Next

                For j = 0 To UBound(.analog)
                    .analog(j) = f
                Next

                For j = 0 To UBound(.digitalIn)
                    .digitalIn(j) = f
                Next

                For j = 0 To UBound(.digitalOut)
                    .digitalOut(j) = f
                Next
            End With
        Next

        ' SP Monitor
        With myFeatures(MY_FEATURES_INDEX_SP)
            ' The SP monitor keeps only injectors 0 and 1 and coils 0 and 1.
            For j = 2 To UBound(.injectors)
                .injectors(j) = False
            Next

            For j = 2 To UBound(.coils)
                .coils(j) = False
            Next
        End With

        ' The coil-only monitor disables all injectors and keeps coils 0 to 3.
        With myFeatures(MY_FEATURES_INDEX_SP_COIL_ONLY)
            For j = 0 To UBound(.injectors)
                .injectors(j) = False
            Next

            For j = 4 To UBound(.coils)
                .coils(j) = False
            Next
        End With


        ' The injector display is hidden as well, alongside clearing the individual injector
        ' flags.
        myFeatures(MY_FEATURES_INDEX_SP_COIL_ONLY).showInjectors = False

        ' Only monitorModeFlag 4 shows the toolbar button and its separator. In any other mode,
        ' both are hidden and saved window 88, the one setupTelnovoWindows positions, is marked
        ' not open.
        If monitorModeFlag = 4 Then
            frmMain.ToolStripButton2.Visible = True
            frmMain.ToolStripSeparator29.Visible = True
        Else
            frmMain.ToolStripButton2.Visible = False
            frmMain.ToolStripSeparator29.Visible = False
            saveWindow(88).open = False
        End If

    End Sub

    '----------------------------------------------------------------------------
    ' Function: convert from logger units to ECU units
    '----------------------------------------------------------------------------
    Public Function lcToEcuUnits(ByVal channelType As Byte, ByVal channelValue As Single) As Short

        ' Analog 1–7 pass 5 to VoltsToEcuUnits, while analog 8 passes 22. Digital inputs and
        ' unknown channels return 0.
        Select Case channelType
            Case LC_CHANNEL_ANALOG_1 To LC_CHANNEL_ANALOG_7
                lcToEcuUnits = VoltsToEcuUnits(channelValue, 5)

            Case LC_CHANNEL_ANALOG_8
                lcToEcuUnits = VoltsToEcuUnits(channelValue, 22)

            Case LC_CHANNEL_DIGITAL_INPUT_1 To LC_CHANNEL_DIGITAL_INPUT_7
                lcToEcuUnits = 0

            Case LC_CHANNEL_TPS
                lcToEcuUnits = PercentToEcuUnits(channelValue)

            Case LC_CHANNEL_MAP
                lcToEcuUnits = PressureToEcuUnits(channelValue)

            Case LC_CHANNEL_MAF
                lcToEcuUnits = GramsPerRevToEcuUnits(channelValue)

            Case LC_CHANNEL_RPM
                ' RPM is converted implicitly from Single to Short. It is rounded to the nearest
                ' integer, and values outside -32768..32767 raise an OverflowException.
                lcToEcuUnits = channelValue
            Case Else
                lcToEcuUnits = 0
        End Select

    End Function

    '-----------------------------------------------------------------------
    ' Function: convert from logger compatible units to ECU units
    '-----------------------------------------------------------------------
    Public Function ecuUnitsToLc(ByVal channelType As Byte, _
                                 ByVal channelValue As Short, _
                                 ByRef myFormat As String, _
                                 ByRef myUnit As String) As Single

        ' myUnit is cleared first, so branches that set no unit (digital, RPM, default) return an
        ' empty unit. The RPM branch never assigns myFormat, so the caller's ByRef value passes
        ' through unchanged.
        myUnit = ""

        Select Case channelType
            ' Unlike lcToEcuUnits, all eight analog channels, analog 8 included, convert back
            ' through the same EcuUnitsToVolts call.
            Case LC_CHANNEL_ANALOG_1 To LC_CHANNEL_ANALOG_8
                myFormat = "F2"
                myUnit = "(V)"
                ecuUnitsToLc = EcuUnitsToVolts(channelValue)

            Case LC_CHANNEL_DIGITAL_INPUT_1 To LC_CHANNEL_DIGITAL_INPUT_7
                myFormat = "F0"
                ecuUnitsToLc = 0

            Case LC_CHANNEL_TPS
                ecuUnitsToLc = EcuUnitsToPercent(channelValue)
                myFormat = "F1"
                myUnit = "(%)"

            Case LC_CHANNEL_MAP
                ecuUnitsToLc = EcuUnitsToPressure(channelValue)
                ' The format and unit come from realTimeData as set by SetupUnits. Trim drops the
                ' leading space, so " psi" becomes "(psi)".
                myFormat = realTimeData.map.format
                myUnit = "(" & Trim(realTimeData.map.unit) & ")"

            Case LC_CHANNEL_MAF
                ecuUnitsToLc = EcuUnitsToGramsPerRev(channelValue)
                myFormat = "F1"
                myUnit = "(g/rev)"

            Case LC_CHANNEL_RPM
                ' The raw value is clamped to 0..MAX_RPM before returning, so a negative reading
                ' shows as 0.
                If channelValue < 0 Then channelValue = 0
                If channelValue > MAX_RPM Then channelValue = MAX_RPM
                ecuUnitsToLc = channelValue
            Case Else
                ecuUnitsToLc = 0
                myFormat = "F0"
        End Select

    End Function

    Public Function EcuUnitsToIacPosition(ByVal pos As Byte) As String

        ' For star and stepper IAC types, the byte is shown as a whole count. For other types,
        ' each unit is half a percent: 150 shows as "75.0".
        If engineData.iacType = IAC_TYPE_STAR Or engineData.iacType = IAC_TYPE_STEPPER Then
            EcuUnitsToIacPosition = pos.ToString("F0")
        Else
            EcuUnitsToIacPosition = (pos / 2).ToString("F1")
        End If

    End Function

    '---------------------------------------------------------------------
    ' convert iac percent to ecu units
    '---------------------------------------------------------------------
    Public Function IacPositionToEcuUnits(ByVal pos As Single) As Byte

        ' This is the inverse of EcuUnitsToIacPosition, with negatives clamped to 0. Star and
        ' stepper cap at 255; other types cap at 100 percent and double it, so 37.3 becomes 74.6,
        ' which the implicit Byte conversion rounds to 75.
        If pos < 0 Then pos = 0
        If engineData.iacType = IAC_TYPE_STAR Or engineData.iacType = IAC_TYPE_STEPPER Then
            If pos > 255 Then pos = 255
            IacPositionToEcuUnits = pos

        Else
            If pos > 100 Then pos = 100
            IacPositionToEcuUnits = pos * 2
        End If

    End Function

    ''' <summary>
    ''' Fills column 0 of myDisplayNames, the layout for display 0, which setupTelnovoWindows opens
    ''' when the password flag is unset. The stored size 11 equals the highest row index written,
    ''' covering 12 entries.
    ''' </summary>
    Public Sub setupTelnovoDisplay()

        '-------------------------------------------------------------------
        ' RPM, AFR
        ' MAP, SPA2
        ' IAT, SPA1
        ' ECT, BPW
        ' FRPW, TPS
        ' EGO1, ADVm
        myDisplaySize(0) = 11

        myDisplayNames(0, 0) = 20
        myDisplayNames(1, 0) = 1
        myDisplayNames(2, 0) = 6
        myDisplayNames(3, 0) = 14
        myDisplayNames(4, 0) = 16
        myDisplayNames(5, 0) = 3
        myDisplayNames(6, 0) = 21
        myDisplayNames(7, 0) = 5
        myDisplayNames(8, 0) = 8
        myDisplayNames(9, 0) = 15
        myDisplayNames(10, 0) = 24
        myDisplayNames(11, 0) = 17

    End Sub

    Public Sub setupTelnovoWindows()
        Dim top, left, width, height As Integer
        Dim i As Integer

        ' Order matters here: display 0's layout is built and all windows are closed before the
        ' saved geometry is rewritten and windows are reopened.
        Call setupTelnovoDisplay()

        Call frmMain.CloseAllWindows()

        ' Position comes from the full screen bounds, but size comes from the working area. With a
        ' 20-pixel margin on each side, a 1920×1040 working area gives 1880×1000.
        top = Screen.PrimaryScreen.Bounds.Top + 20
        left = Screen.PrimaryScreen.Bounds.Left + 20
        width = Screen.PrimaryScreen.WorkingArea.Width - 40
        height = Screen.PrimaryScreen.WorkingArea.Height - 40

        Dim y As Integer
        y = (height - 350) / 2

        ' All 96 saved-window entries are marked closed and given window state 0. Only the windows
        ' set below are then opened.
        For i = 0 To 95
            saveWindow(i).open = False
            saveWindow(i).windowState = 0
        Next

        '---------------------------------------------------------------------
        ' setup main window
        '---------------------------------------------------------------------
        saveWindow(0).top = top
        saveWindow(0).left = left
        saveWindow(0).width = width
        saveWindow(0).height = height
        '---------------------------------------------------------------------
        ' open realtime and then set real-time toolstrip window
        '---------------------------------------------------------------------
        saveWindow(72).top = 0
        saveWindow(72).left = 0
        saveWindow(72).width = frmMain.ClientSize.Width
        saveWindow(72).open = True

        saveWindow(21).open = True
        saveWindow(21).top = saveWindow(72).top + saveWindow(72).height
        saveWindow(21).left = 0
        '---------------------------------------------------------------------
        ' setup telnovo window and open
        '---------------------------------------------------------------------
        saveWindow(88).top = saveWindow(21).top
        saveWindow(88).left = 400

        ' With a valid password, the saved layout is applied through SetupAllWindows. Otherwise,
        ' data acquisition and display 0 are opened directly. In both cases frmTelnovo is set up
        ' last, after the positions above are in place.
        If passwordValidFlag Then
            Call frmMain.SetupAllWindows()

        Else
            Call frmMain.OpenDataAcquisition()
            Call frmMain.openDisplay(0)
        End If

        Call frmTelnovo.SetupWindow()

    End Sub

End Module
