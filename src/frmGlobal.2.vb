Partial Module frmGlobal
    ''' <summary>
    ''' Resets every module-level table and setting to factory defaults. Each ReDim here has no
    ''' Preserve, so calling this again throws away whatever was read from a unit or edited. Several
    ''' loops take their sizes from UBound of arrays this routine does not allocate (lambdaArray,
    ''' dataExpander, the dataAcquisition name arrays, triggerDiagnosticsArrayCrank, AddSubFactor).
    ''' Those arrays must already exist, or UBound throws.
    ''' </summary>
    Public Sub InitData()
        ' Visual Basic identifiers ignore case, so the lowercase i, j and k in later loops are
        ' these same I, J and K variables. K in particular is reused by the fuel table loop, the
        ' VVC loops and the comp table loops, and each of those loops writes K before it reads it.
        Dim I As Integer
        Dim J As Integer
        ' ignitionAngle carries from one rpm row to the next instead of being computed per row, so
        ' the value for any row depends on every earlier row. It is a local without Static, so
        ' each call starts it at 0.
        Dim ignitionAngle As Single
        ' I2 takes CInt(i) and is the index used for vvcStruct and pwm. Because i is already an
        ' Integer, the conversion leaves the value unchanged.
        Dim I2 As Integer
        Dim K As Integer
        ' fuelTimeIndex starts at 197 and is lowered before it is ever written, so 197 itself
        ' never reaches a table and the first stored value is 191.
        Dim fuelTimeIndex As Integer
        ' tempString is reused to build each generated name in turn (DO, DI, Anlg, Freq), so when
        ' the routine ends it holds only the last Freq name.
        Dim tempString As String
        ' tempBytes holds the encoded bytes of one space character. Only the extraArray fill loop
        ' further down reads it.
        Dim tempBytes() As Byte

        '------------------------------------------------------------------------------------------------------------
        resetTheDisplays()

        numberOfCoilsAndInjectors = -1 ' meaning it does not match number of actual cylinders

        ' These session flags are cleared on every reset, so dataChangedFlag reads False when this
        ' returns. passwordValidFlag is the one flag in this group that starts True.
        bootLoadModeFlag = False
        OverridePaintFlag = False
        dataChangedFlag = False
        useHelpFileFlag = False
        myIpPort = 0
        passwordValidFlag = True

        ' The bounds come from lambdaArray as it already exists, so it must be allocated before
        ' this runs. Every cell starts at -1.
        For I = 0 To UBound(lambdaArray, 1)
            For J = 0 To UBound(lambdaArray, 2)
                lambdaArray(I, J) = -1
            Next J
        Next I

        ' define the data fields----------------------------------------------------------------------------------------
        '------------------------------------------------------------------------------------------------------------
        arrayData.fuel.format = "F2"
        ' These are standard .NET fixed-point format strings. F1 shows ignition cells with one
        ' decimal place, and F2 shows fuel and desired lambda cells with two.
        arrayData.ignition.format = "F1"
        arrayData.desiredLambda.format = "F2"


        ' rpmPoints and loadPoints are upper bounds, not counts. ReDim (24, 25) gives 25 rpm rows
        ' by 26 load columns, which is 650 cells per table. The axis loops below run 0 To the
        ' bound inclusive.
        arrayData.rpmPoints = 24
        arrayData.loadPoints = 25

        ' Every per-cell table is allocated with the same two bounds, so one (I, J) pair from the
        ' fill loops below addresses all of them. Any code that reshapes one table has to reshape
        ' the others to match.
        ReDim arrayData.fuelSwapped(arrayData.rpmPoints, arrayData.loadPoints)
        ReDim arrayData.ignitionSwapped(arrayData.rpmPoints, arrayData.loadPoints)
        ReDim arrayData.desiredLambdaSwapped(arrayData.rpmPoints, arrayData.loadPoints)
        ReDim arrayData.lambdaCorrectionArray(arrayData.rpmPoints, arrayData.loadPoints)
        ReDim arrayData.lambdaCorrectionSwapped(arrayData.rpmPoints, arrayData.loadPoints)
        ReDim arrayData.lambdaCorrectionFlagArray(arrayData.rpmPoints, arrayData.loadPoints)
        ReDim arrayData.lambdaCorrectionFlagSwapped(arrayData.rpmPoints, arrayData.loadPoints)

        ReDim arrayData.ignition.raw(arrayData.rpmPoints, arrayData.loadPoints)
        ReDim arrayData.ignition.cal(arrayData.rpmPoints, arrayData.loadPoints)
        ' Only the ignition color grid gets loadPoints + 1 columns, which gives 25 rows by 27
        ' columns (675 cells). The fuel and desired lambda color grids have 26 columns.
        ReDim arrayData.ignition.backgroundColor(arrayData.rpmPoints, arrayData.loadPoints + 1)

        ReDim arrayData.desiredLambda.raw(arrayData.rpmPoints, arrayData.loadPoints)
        ReDim arrayData.desiredLambda.cal(arrayData.rpmPoints, arrayData.loadPoints)
        ReDim arrayData.desiredLambda.backgroundColor(arrayData.rpmPoints, arrayData.loadPoints)

        ReDim arrayData.fuel.raw(arrayData.rpmPoints, arrayData.loadPoints)
        ReDim arrayData.fuel.cal(arrayData.rpmPoints, arrayData.loadPoints)
        ReDim arrayData.fuel.backgroundColor(arrayData.rpmPoints, arrayData.loadPoints)

        ' The axis arrays share the table bounds: the rpm arrays have one entry per row (25) and
        ' the load arrays one per column (26). That keeps an axis index equal to the matching
        ' table index.
        ReDim arrayData.rpmArray(arrayData.rpmPoints)
        ReDim arrayData.rpmLabels(arrayData.rpmPoints)
        ReDim arrayData.loadArray(arrayData.loadPoints)
        ReDim arrayData.loadLabels(arrayData.loadPoints)

        ' info string
        ReDim arrayData.infoStringArray(127)
        ' ReDim (127) gives 128 info string slots, and ReDim (15) gives 16 slots each for
        ' passwordArray and passwordGuessArray. The 16 slots match engineData.basicModePassword
        ' further down.
        ReDim arrayData.passwordArray(15)
        ReDim arrayData.passwordGuessArray(15)
        arrayData.infoString = ""
        arrayData.infoString = ConvertToDisplayableString(arrayData.infoString)
        arrayData.rpmMax = 7800
        arrayData.rpmMin = 0

        ' "0" is a custom .NET format with no decimals, so labels come out as whole numbers such
        ' as 325 and 3900. The labels are built from the stored UShort values, not from the
        ' unrounded quotient.
        arrayData.rpmFormat = "0"
        For I = 0 To arrayData.rpmPoints
            ' "/" is floating-point division, so the step is 7800 / 24 = 325 rpm. Index 1 is 325,
            ' index 12 is 3900 and index 24 is 7800. CUShort rounds any fractional step to the
            ' nearest whole number and overflows above 65535.
            arrayData.rpmArray(I) = CUShort(arrayData.rpmMin + (arrayData.rpmMax - arrayData.rpmMin) / arrayData.rpmPoints * I)
            arrayData.rpmLabels(I) = arrayData.rpmArray(I).ToString(arrayData.rpmFormat)
        Next I
        For I = 0 To arrayData.loadPoints
            ' 4 percent per index reaches exactly 100 only because loadPoints is 25 (25 * 4 =
            ' 100). Changing loadPoints without changing the step moves the top of the axis; for
            ' example, 30 points would end at 120.
            arrayData.loadArray(I) = CUShort(PercentToEcuUnits(I * 4))
        Next I
        ignitionAngle = 0
        For I = 0 To arrayData.rpmPoints
            ' The 3.6 step is added before the row is written. Rows 0 to 2 get raw 60 and row 3
            ' gets 63.6, which rounds to 64. Row 16 reaches 60 + 14 * 3.6 = 110.4, which rounds to
            ' 110, and rows 17 to 24 keep 110. Every load column in a row gets the same value.
            If I > 2 And I < 17 Then ignitionAngle = ignitionAngle + 3.6
            For J = 0 To arrayData.loadPoints
                ' ignition.raw and ignitionSwapped receive the same rounded value, so after this
                ' loop the two tables are identical cell for cell.
                arrayData.ignition.raw(I, J) = CUShort(60 + ignitionAngle)
                arrayData.ignitionSwapped(I, J) = CUShort(60 + ignitionAngle)
            Next J
        Next I

        ' fuelTimeIndex drops by 6 before each load column is written. Column 0 gets 191, column 1
        ' gets 185, and column 25 gets 197 - 6 * 26 = 41. Each column holds one value across all
        ' rpm rows.
        fuelTimeIndex = 197
        For J = 0 To arrayData.loadPoints
            fuelTimeIndex = fuelTimeIndex - 6
            For I = 0 To arrayData.rpmPoints
                If I = 0 Then K = J Else K = K + 1
                ' fuel.raw and fuelSwapped receive the same value, so the two fuel tables start
                ' identical. The fill runs column by column because the value changes only with J.
                arrayData.fuel.raw(I, J) = CUShort(fuelTimeIndex)
                arrayData.fuelSwapped(I, J) = CUShort(fuelTimeIndex)
            Next I
        Next J

        For I = 0 To arrayData.rpmPoints
            For J = 0 To arrayData.loadPoints
                ' raw has to be filled before cal is derived from it. CByte throws
                ' OverflowException above 255. The defaults top out at 191 for fuel and 110 for
                ' ignition, so starting values that push raw past 255 break this line.
                arrayData.fuel.cal(I, J) = EcuUnitsToFuelTime(CByte(arrayData.fuel.raw(I, J)))
                arrayData.fuel.backgroundColor(I, J) = Color.Aquamarine
                'do aquamarine instead of turquoise
                arrayData.ignition.cal(I, J) = EcuUnitsToIgnitionAngle(CByte(arrayData.ignition.raw(I, J)))
                ' This loop paints ignition colors only up to column loadPoints (25), which is 650
                ' of the 675 cells. Column 26 of the wider ignition grid keeps the default Color
                ' value left by ReDim.
                arrayData.ignition.backgroundColor(I, J) = Color.Aquamarine

                ' cal is set first because raw is computed from it. The swapped copy is taken from
                ' raw afterwards, so the three values agree only in this order.
                arrayData.desiredLambda.cal(I, J) = 1
                arrayData.desiredLambda.raw(I, J) = CUShort(LambdaByteToEcuUnits(arrayData.desiredLambda.cal(I, J)))
                arrayData.desiredLambdaSwapped(I, J) = arrayData.desiredLambda.raw(I, J)
                arrayData.desiredLambda.backgroundColor(I, J) = Color.Aquamarine

                ' Only the swapped flag table is cleared explicitly. lambdaCorrectionArray,
                ' lambdaCorrectionSwapped and lambdaCorrectionFlagArray are not written anywhere
                ' in this routine, so they keep the default values ReDim gave them.
                arrayData.lambdaCorrectionFlagSwapped(I, J) = 0

            Next J
        Next I
        ' Runs only after loadArray and the tables above are filled.
        SetupLoadLabels()

        '------------------------------------------------------------------------------------------------------------
        foreColorLabel = Color.Yellow
        ' Each display state pairs a foreground color with a background color: yellow on dodger
        ' blue for labels, white on blue for data, white on red for errors, black on yellow for
        ' warnings and white on black for info.
        backColorLabel = Color.DodgerBlue
        foreColorData = Color.White
        backColorData = Color.Blue
        foreColorDataError = Color.White
        backColorDataError = Color.Red
        foreColorDataWarning = Color.Black
        backColorDataWarning = Color.Yellow
        foreColorDataInfo = Color.White
        backColorDataInfo = Color.Black


        ' ReDim (6) gives seven digital input slots, indexes 0 to 6. This is the same size as
        ' digitalInputFrequency below and the same range as the literal 0 To 6 loops over the
        ' engineData digital input arrays.
        ReDim realTimeData.digitalInput(6)
        ' The live display is a two-row grid (rows 0 and 1), and each field's data sits one column
        ' right of its label. Columns 0/1 hold RPM and ignition, 2/3 fuel and duty, 4/5 TPS and
        ' MAP, 6/7 air and coolant, 8/9 battery and barometer, and 10/11 the lambda readings.
        realTimeData.rpm.numBytes = 2
        ' numBytes is 2 for rpm and air and 1 for the other fields that set it. battery, lambda1,
        ' lambda2, lambdaControlDesiredLambda and extra are given no numBytes here.
        realTimeData.rpm.unit = ""
        realTimeData.rpm.label = "RPM"
        realTimeData.rpm.format = "0"
        ' Starting raw and cal values are assigned independently rather than converted from each
        ' other. For example, rpm starts at 0/0, duty at raw 100 with cal 80, and tps at 100/100.
        realTimeData.rpm.raw = 0
        realTimeData.rpm.cal = 0
        realTimeData.rpm.cell.rowLabel = 0
        realTimeData.rpm.cell.colLabel = 0
        realTimeData.rpm.cell.rowData = 0
        realTimeData.rpm.cell.colData = 1

        realTimeData.ignition.numBytes = 1
        ' The ignition unit is the degree character alone with no leading space. The air and
        ' coolant units instead put a space before it and append F.
        realTimeData.ignition.unit = CStr(myDegChar)
        realTimeData.ignition.label = "Ignition"
        realTimeData.ignition.format = "0.0"
        realTimeData.ignition.raw = 0
        realTimeData.ignition.cal = 0
        realTimeData.ignition.cell.rowLabel = 1
        realTimeData.ignition.cell.colLabel = 0
        realTimeData.ignition.cell.rowData = 1
        realTimeData.ignition.cell.colData = 1

        realTimeData.fuel.numBytes = 1
        realTimeData.fuel.unit = UNIT_TIME_MSEC
        realTimeData.fuel.label = "Fuel"
        realTimeData.fuel.format = "0.00"
        realTimeData.fuel.raw = 100
        realTimeData.fuel.cal = 0
        realTimeData.fuel.cell.rowLabel = 0
        realTimeData.fuel.cell.colLabel = 2
        realTimeData.fuel.cell.rowData = 0
        realTimeData.fuel.cell.colData = 3

        realTimeData.duty.numBytes = 1
        realTimeData.duty.unit = UNIT_PECENT
        realTimeData.duty.label = "Duty"
        realTimeData.duty.format = "F1"
        realTimeData.duty.raw = 100
        realTimeData.duty.cal = 80
        realTimeData.duty.cell.rowLabel = 1
        realTimeData.duty.cell.colLabel = 2
        realTimeData.duty.cell.rowData = 1
        realTimeData.duty.cell.colData = 3


        realTimeData.tps.numBytes = 1
        realTimeData.tps.unit = UNIT_PECENT
        realTimeData.tps.label = "TPS"
        realTimeData.tps.format = "0.0"
        realTimeData.tps.raw = 100
        realTimeData.tps.cal = 100
        realTimeData.tps.cell.rowLabel = 0
        realTimeData.tps.cell.colLabel = 4
        realTimeData.tps.cell.rowData = 0
        realTimeData.tps.cell.colData = 5

        realTimeData.barometer.numBytes = 1
        realTimeData.barometer.unit = " psi"
        realTimeData.barometer.label = "Barometer"
        realTimeData.barometer.format = "F1"
        realTimeData.barometer.raw = 100
        realTimeData.barometer.cal = 0
        realTimeData.barometer.cell.rowLabel = 1
        realTimeData.barometer.cell.colLabel = 8
        realTimeData.barometer.cell.rowData = 1
        realTimeData.barometer.cell.colData = 9

        realTimeData.map.numBytes = 1
        realTimeData.map.unit = " psi"
        realTimeData.map.label = "MAP"
        realTimeData.map.format = "0.0"
        realTimeData.map.raw = 100
        realTimeData.map.cal = 0
        realTimeData.map.cell.rowLabel = 1
        realTimeData.map.cell.colLabel = 4
        realTimeData.map.cell.rowData = 1
        realTimeData.map.cell.colData = 5

        ' mafLoad is given a label, format and starting values but no cell positions, so this
        ' routine does not place it in the two-row grid.
        realTimeData.mafLoad.numBytes = 1
        realTimeData.mafLoad.unit = " g/rev"
        realTimeData.mafLoad.label = "MAF"
        realTimeData.mafLoad.format = "0.0"
        realTimeData.mafLoad.raw = 100
        realTimeData.mafLoad.cal = 0

        realTimeData.air.numBytes = 2
        realTimeData.air.unit = " " & myDegChar & "F"
        realTimeData.air.label = "Air"
        realTimeData.air.format = "F0"
        realTimeData.air.raw = 100
        realTimeData.air.cal = 0
        realTimeData.air.cell.rowLabel = 0
        realTimeData.air.cell.colLabel = 6
        realTimeData.air.cell.rowData = 0
        realTimeData.air.cell.colData = 7

        realTimeData.water.numBytes = 1
        realTimeData.water.unit = " " & myDegChar & "F"
        realTimeData.water.label = "Coolant"
        realTimeData.water.format = "F0"
        realTimeData.water.raw = 100
        realTimeData.water.cal = 0
        realTimeData.water.cell.rowLabel = 1
        realTimeData.water.cell.colLabel = 6
        realTimeData.water.cell.rowData = 1
        realTimeData.water.cell.colData = 7

        ' The ! suffix makes 14.5 a Single literal. Battery starts with raw 100 and cal 14.5,
        ' which are set separately like the other fields.
        realTimeData.battery.unit = " V"
        realTimeData.battery.label = "Battery"
        realTimeData.battery.format = "F1"
        realTimeData.battery.raw = 100
        realTimeData.battery.cal = 14.5!
        realTimeData.battery.cell.rowLabel = 0
        realTimeData.battery.cell.colLabel = 8
        realTimeData.battery.cell.rowData = 0
        realTimeData.battery.cell.colData = 9

        ' The four fields in the lambda area (lambda1, lambda2, Desired and extra) all start with
        ' cal 1 and format F2. None of them is given a raw value or numBytes here.
        realTimeData.lambda1.unit = " "
        realTimeData.lambda1.label = "Lambda #1"
        realTimeData.lambda1.format = "F2"
        realTimeData.lambda1.cal = 1
        realTimeData.lambda1.cell.rowLabel = 0
        realTimeData.lambda1.cell.colLabel = 10
        realTimeData.lambda1.cell.rowData = 0
        realTimeData.lambda1.cell.colData = 11

        ' Lambda #2 takes the same cells as Lambda #1 (row 0, columns 10/11), and the extra field
        ' below takes the same cells as Desired (row 1, columns 10/11).
        realTimeData.lambda2.unit = " "
        realTimeData.lambda2.label = "Lambda #2"
        realTimeData.lambda2.format = "F2"
        realTimeData.lambda2.cal = 1
        realTimeData.lambda2.cell.rowLabel = 0
        realTimeData.lambda2.cell.colLabel = 10
        realTimeData.lambda2.cell.rowData = 0
        realTimeData.lambda2.cell.colData = 11

        realTimeData.lambdaControlDesiredLambda.unit = " "
        realTimeData.lambdaControlDesiredLambda.label = "Desired"
        realTimeData.lambdaControlDesiredLambda.format = "F2"
        realTimeData.lambdaControlDesiredLambda.cal = 1
        realTimeData.lambdaControlDesiredLambda.cell.rowLabel = 1
        realTimeData.lambdaControlDesiredLambda.cell.colLabel = 10
        realTimeData.lambdaControlDesiredLambda.cell.rowData = 1
        realTimeData.lambdaControlDesiredLambda.cell.colData = 11

        'overlap
        realTimeData.extra.unit = ""
        realTimeData.extra.label = ""
        realTimeData.extra.format = "F2"
        realTimeData.extra.cal = 1
        realTimeData.extra.cell.rowLabel = 1
        realTimeData.extra.cell.colLabel = 10
        realTimeData.extra.cell.rowData = 1
        realTimeData.extra.cell.colData = 11

        ' userAnalog gets eight slots, 0 to 7.
        ReDim realTimeData.userAnalog(7)
        ReDim realTimeData.digitalInputFrequency(6)
        ' Setting cal to 0 gives the same value ReDim already produced. The bound comes from
        ' UBound, so the loop follows the ReDim (6) above if that size changes.
        For I = 0 To UBound(realTimeData.digitalInputFrequency, 1)
            realTimeData.digitalInputFrequency(I).cal = 0
        Next I

        ' The live PWM arrays have eight slots, the same count as engineData.pwm, and pwmXindex
        ' and pwmYindex hold two entries per slot. The three hbridge arrays have four slots, the
        ' same count as engineData.hbridge.
        ReDim realTimeData.pwmCtrlMeasured(7)
        ReDim realTimeData.pwmCtrlDesired(7)
        ReDim realTimeData.pwmCtrlError(7)
        ReDim realTimeData.pwmXindex(7, 1)
        ReDim realTimeData.pwmYindex(7, 1)
        ReDim realTimeData.pwmDuty(7)
        ReDim realTimeData.pwmState(7)
        ReDim realTimeData.pwmTime(7)
        ReDim realTimeData.pwmFeedForward(7)
        ReDim realTimeData.hbridgeState(3)
        ReDim realTimeData.hbridgeMag(3)
        ReDim realTimeData.hbridgeDir(3)
        ReDim realTimeData.UIextraD(7)
        ReDim realTimeData.SIextraD(7)

        ' The entry count is UBound(dataExpander) + 1, and each name uses the index plus 1. Index
        ' 0 becomes "DE #1" and index 9 becomes "DE #10", which is still within the 8-character
        ' pad.
        For i = 0 To UBound(dataExpander, 1)
            dataExpander(i).nameArray = New Byte(7) {}
            dataExpander(i).offsetArray = New Byte(3) {}
            dataExpander(i).scaleArray = New Byte(3) {}
            dataExpander(i).nameString = "DE #" & CStr(i + 1)
            ' The name is padded to 8 characters to match the 8-byte name array. The arrays
            ' returned here replace the ones created at the top of the loop.
            dataExpander(i).nameString = pad(dataExpander(i).nameString, 8)
            dataExpander(i).nameArray = StringToByteArray(dataExpander(i).nameString)

            ' Each value is stored twice, once as a Single and once as its byte form from
            ' SingleToByteArray. Any code that changes scaleValue or offsetValue has to rebuild
            ' the matching array, because nothing here links the two.
            dataExpander(i).scaleValue = 1
            dataExpander(i).scaleArray = SingleToByteArray(dataExpander(i).scaleValue)
            dataExpander(i).offsetValue = 0
            dataExpander(i).offsetArray = SingleToByteArray(dataExpander(i).offsetValue)

        Next i


        ' The four compensation factor arrays get eight entries each and keep the default values
        ' from ReDim, since this routine writes nothing into them.
        ReDim compFactors.userFuelComp(7)
        ReDim compFactors.userIgnitionComp(7)
        ReDim compFactors.cylinderCompFuel(7)
        ReDim compFactors.cylinderCompIgnition(7)


        ' basicModePassword gets 16 entries, the same size as arrayData.passwordArray above.
        ReDim engineData.basicModePassword(15)
        engineData.systemTempType = 0
        engineData.systemPressureType = 0
        engineData.systemDistanceType = 0
        engineData.loadType = LOAD_TYPE_TPS
        engineData.numberOfTachPulsesType = 1
        engineData.tachDutyFlag = 0
        engineData.numberOfCylindersType = 3
        engineData.mapSensorType = MAP_SENSOR_TYPE_1_ATM
        engineData.mapSensorLowerBounds = PressureToEcuUnits(1)
        engineData.mapSensorUpperBounds = PressureToEcuUnits(18)
        ' Values passed through a ...ToEcuUnits helper are written in display units and converted.
        ' Bare numbers such as minOpenTime = 140 are stored exactly as written.
        engineData.minOpenTime = 140
        engineData.fuelPumpPrimeTime = TimeToEcuUnits(6)
        ' AngleToEcuUnits receives a negative angle here (-20), and again further down in
        ' iacIgnCompArray (down to -30) and elsewhere.
        engineData.ignitionAngleMax = AngleToEcuUnits(100)
        engineData.ignitionAngleMin = AngleToEcuUnits(-20)


        engineData.barometerType = 0
        engineData.barometerChannel = 0
        engineData.barometerLatch = 0
        ' The barometer bounds of 10 to 16 bracket the 14.7 barometer out-of-range value set
        ' further down. In the same way, the MAP bounds of 1 to 18 bracket the 14.7 MAP value.
        engineData.barometerLowerBounds = PressureToEcuUnits(10)
        engineData.barometerUpperBounds = PressureToEcuUnits(16)
        engineData.barometerRpmMax = 1000
        engineData.barometerLoadMax = PercentToEcuUnits(5)
        engineData.barometerDelayTime = TimeToEcuUnits(10)

        engineData.tpsSensorType = 1
        ' Every VoltsToEcuUnits call in this routine passes 5 as its second argument. The TPS
        ' minimum and maximum of 0.5 and 4.44 volts fall inside the 0 to 5 bounds set on the next
        ' two lines.
        engineData.tpsSensorMinVolts = VoltsToEcuUnits(0.5, 5)
        engineData.tpsSensorMaxVolts = VoltsToEcuUnits(4.44, 5)
        engineData.tpsSensorLowerBounds = CShort(VoltsToEcuUnits(0, 5))
        engineData.tpsSensorUpperBounds = CShort(VoltsToEcuUnits(5, 5))

        engineData.airTempSensorChannel = 1
        engineData.airTempSensorType = 2
        engineData.airTempLowerBounds = TemperatureToEcuUnits(-30)
        engineData.airTempUpperBounds = TemperatureToEcuUnits(250)
        engineData.airTempAnalogCal1 = TemperatureToEcuUnits(266)
        engineData.airTempAnalogCal2 = TemperatureToEcuUnits(2012)

        ' Coolant starts with exactly the same channel, sensor type, bounds and calibration values
        ' as air temperature. The two differ only in their out-of-range values, 180 and 68.
        engineData.waterTempSensorChannel = 1
        engineData.waterTempSensorType = 2
        engineData.waterTempLowerBounds = TemperatureToEcuUnits(-30)
        engineData.waterTempUpperBounds = TemperatureToEcuUnits(250)
        engineData.waterTempAnalogCal1 = TemperatureToEcuUnits(266)
        engineData.waterTempAnalogCal2 = TemperatureToEcuUnits(2012)
        engineData.userTempEnable = 0
        engineData.user1TempSensorType = 0
        engineData.user2TempSensorType = 0

        engineData.triggerReferenceAngle = AngleToEcuUnits(0)
        engineData.triggerSensorType = 0
        engineData.triggerWheelType = CRANK_WHEEL_TYPE_12_0
        engineData.missingToothSensitivityType = MISSING_TOOTH_SENSITIVITY_NORMAL
        engineData.triggerPeakType = 0
        engineData.triggerPolarityType = 0

        engineData.syncTooth = 1
        engineData.syncSensorType = SYNC_SENSOR_TWO_WIRE
        engineData.syncPulsesType = 0
        engineData.syncPeakType = 0
        engineData.syncPolarityType = 0

        ' Peak and hold currents go through CurrentToEcuUnits, but the per-channel delay, duty and
        ' flyback values below are stored as raw numbers. The feature itself starts disabled.
        engineData.peakCurrent = CurrentToEcuUnits(4)
        engineData.holdCurrent = CurrentToEcuUnits(1)
        engineData.peakAndHoldEnable = 0

        ReDim engineData.peakAndHoldDelay(7)
        ReDim engineData.peakAndHoldDuty(7)
        ReDim engineData.peakAndHoldFlyback(7)

        ' The loop bound comes from peakAndHoldDuty, but the loop also indexes peakAndHoldDelay
        ' and peakAndHoldFlyback. All three therefore need at least the same size, which the three
        ' ReDim (7) lines give.
        For i = 0 To UBound(engineData.peakAndHoldDuty, 1)
            engineData.peakAndHoldDelay(i) = CUShort(100) ' 100 uS should be fine
            engineData.peakAndHoldDuty(i) = CUShort(193) ' 75% duty should be fine
            engineData.peakAndHoldFlyback(i) = CUShort(41) ' 41 micro-seconds if leaving it always on
        Next i

        engineData.engineType = 0
        engineData.modelConfig = 0
        engineData.stagedEnable = 0
        engineData.stagedLoadIndex = 0
        engineData.stagedRpmIndex = 0
        engineData.everyOtherRevOpenTimeEnable = 0
        engineData.everOtherRevOpenTime = TimeToEcuUnits(2)
        engineData.openTimeRangeType = 1
        engineData.injectionType = FUEL_SYSTEM_TYPE_SEQUENTIAL
        engineData.ignitionType = IGNITION_SYSTEM_TYPE_SEQUENTIAL
        engineData.smartCoilEnable = 0

        ReDim engineData.chargeTimeArray(4)
        engineData.chargeTimeArray(0) = TimeToEcuUnits(4)
        engineData.chargeTimeArray(1) = TimeToEcuUnits(3)
        engineData.chargeTimeArray(2) = TimeToEcuUnits(2)
        engineData.chargeTimeArray(3) = TimeToEcuUnits(1.5)
        engineData.chargeTimeArray(4) = TimeToEcuUnits(1.2)
        ReDim engineData.chargeTimeRpmArray(4)
        ReDim engineData.chargeTimeVoltArray(4)
        ' chargeTimeValueArray is 5 by 5, one dimension for each of the five-entry rpm and voltage
        ' axes set below.
        ReDim engineData.chargeTimeValueArray(4, 4)
        ' The voltage axis runs from 16 down to 8, while the rpm axis runs from 0 up to 4000.
        ' Charge times fall from 4 to 1.2 over their five entries.
        engineData.chargeTimeVoltArray(0) = BatteryVoltsToEcuUnits(16)
        engineData.chargeTimeVoltArray(1) = BatteryVoltsToEcuUnits(14)
        engineData.chargeTimeVoltArray(2) = BatteryVoltsToEcuUnits(12)
        engineData.chargeTimeVoltArray(3) = BatteryVoltsToEcuUnits(10)
        engineData.chargeTimeVoltArray(4) = BatteryVoltsToEcuUnits(8)
        engineData.chargeTimeRpmArray(0) = 0
        engineData.chargeTimeRpmArray(1) = 1000
        engineData.chargeTimeRpmArray(2) = 2000
        engineData.chargeTimeRpmArray(3) = 3000
        engineData.chargeTimeRpmArray(4) = 4000

        ' ReDim without Preserve already leaves numeric elements at 0, so these explicit zeros
        ' keep the same values.
        For i = 0 To 4
            engineData.chargeTimeValueArray(i, 0) = CByte(0)
            engineData.chargeTimeValueArray(i, 1) = CByte(0)
            engineData.chargeTimeValueArray(i, 2) = CByte(0)
            engineData.chargeTimeValueArray(i, 3) = CByte(0)
            engineData.chargeTimeValueArray(i, 4) = CByte(0)
        Next i

        ' The primary limit of 7500 with a 250 deadband sits below the 8000 secondary limit and
        ' below the 7800 top of the rpm axis.
        engineData.primaryRevLimitRpm = 7500
        engineData.primaryRevLimitDeadband = 250
        engineData.secondaryRevLimitRpm = 8000
        engineData.primaryRevLimitType = 3
        engineData.secondaryRevLimitType = 0
        engineData.boostRevLimitType = 0
        ' CUShort throws OverflowException if the converted pressure is negative or above 65535.
        ' The same applies to the 0.1 deadband on the next line.
        engineData.boostRevLimitMap = CUShort(PressureToEcuUnits(2))
        engineData.boostRevLimitDeadband = CUShort(PressureToEcuUnits(0.1))

        engineData.fuelEnable = 1
        engineData.fuelCompAirEnable = 1
        engineData.fuelCompWaterEnable = 1
        engineData.fuelCompBatteryEnable = 1
        engineData.fuelCompStartingEnable = 1
        ' Accel and decel fuel compensation and starting ignition compensation start disabled (0).
        ' The other fuel and ignition compensations in this group start enabled (1).
        engineData.fuelCompAccelEnable = 0
        engineData.fuelCompDecelEnable = 0
        engineData.ignitionEnable = 1
        engineData.ignitionCompAirEnable = 1
        engineData.ignitionCompWaterEnable = 1
        engineData.ignitionCompStartingEnable = 0

        ReDim engineData.digitalInputFuelComp(6)
        ReDim engineData.digitalInputIgnComp(6)
        ReDim engineData.digitalInputIgnCut(6)

        engineData.digitalInputFuelCompEnable = 0
        engineData.digitalInputFuelCompFilter = 0
        engineData.digitalInputFuelCompInvertFlag = 0
        ' The literal 0 To 6 loops here and below depend on the ReDim(6) sizes above. Resizing
        ' those arrays without changing the loop bounds leaves elements unset or throws
        ' IndexOutOfRangeException.
        For i = 0 To 6
            ' Each of the seven inputs starts with a fuel compensation of 100 percent and an
            ' ignition compensation of angle 0. All three input features stay off through their
            ' Enable fields, which are set to 0.
            engineData.digitalInputFuelComp(i) = PercentToEcuUnits(100)
        Next i

        engineData.digitalInputIgnCompEnable = 0
        engineData.digitalInputIgnCompFilter = 0
        engineData.digitalInputIgnCompInvertFlag = 0
        For i = 0 To 6
            engineData.digitalInputIgnComp(i) = AngleToEcuUnits(0)
        Next i

        engineData.digitalInputIgnCutEnable = 0
        engineData.digitalInputIgnCutFilter = 0
        engineData.digitalInputIgnCutInvertFlag = 0
        For i = 0 To 6
            engineData.digitalInputIgnCut(i) = 0
        Next i

        ' userOutput gets nine slots (0 to 8) while userInput gets eight (0 to 7). Each of the two
        ' wheel speed arrays gets three.
        ReDim realTimeData.userInput(7)
        ReDim realTimeData.userOutput(8)
        ReDim realTimeData.tcDrivenWheelSpeed(2)
        ReDim realTimeData.tcNonDrivenWheelSpeed(2)
        ReDim realTimeData.userInputIgnitionCutPercent(7)

        ' setup analog cut flags and the values
        ReDim engineData.analogCutType(3)
        ReDim engineData.analogCutChannel(3)
        ReDim engineData.analogCutPoints(3, 1)
        For i = 0 To 3
            engineData.analogCutType(i) = 0
            engineData.analogCutChannel(i) = 0
            engineData.analogCutPoints(i, 0) = 0
            engineData.analogCutPoints(i, 1) = 0
        Next i

        engineData.digitalInputDirection = 0
        ' There are ten digital outputs (0 to 9), but digitalOutputValues holds twenty entries.
        ' The outputs and the values are cleared by separate loops with their own bounds.
        ReDim engineData.digitalOutputTestLightFlag(9)
        ReDim engineData.digitalOutputType(9)
        ReDim engineData.digitalOutputValues(19)

        ' digitalInputType, digitalInputFixedAdvance and iacRpmBump get seven entries each, the
        ' same 0 to 6 range as the other digital input arrays.
        ReDim engineData.digitalInputType(6)
        ReDim engineData.digitalInputFixedAdvance(6)
        ReDim engineData.iacRpmBump(6)
        For i = 0 To UBound(engineData.digitalOutputType, 1)
            'note that each element of the type array has to match the global variables
            engineData.digitalOutputType(i) = DIGITAL_OUTPUT_TYPE_OFF
            engineData.digitalOutputTestLightFlag(i) = 0
        Next i
        ' This is set after the clearing loop, which would otherwise overwrite it. Using UBound
        ' keeps the fuel pump on the last output (index 9) if the array is resized.
        engineData.digitalOutputType(UBound(engineData.digitalOutputType, 1)) = DIGITAL_OUTPUT_TYPE_FUEL_PUMP

        For i = 0 To UBound(engineData.digitalOutputValues, 1)
            engineData.digitalOutputValues(i) = 0
        Next i
        For i = 0 To UBound(engineData.digitalInputType, 1)
            engineData.digitalInputType(i) = DIGITAL_INPUT_TYPE_OFF
        Next i
        For i = 0 To UBound(engineData.digitalInputFixedAdvance, 1)
            engineData.digitalInputFixedAdvance(i) = AngleToEcuUnits(0)
        Next i

        'setup IAC
        ReDim engineData.iacTargetRpmArray(7)
        ReDim engineData.iacStartPositionArray(7)
        ReDim engineData.iacMinPositionArray(7)
        ReDim engineData.iacMaxPositionArray(7)
        ReDim engineData.iacTargetPositionArray(7)
        ReDim engineData.iacLoadArray(3)
        ReDim engineData.iacTempArray(7)
        ' iacParkArray is 4 by 8, the same shape as the four-entry iacLoadArray by the eight-entry
        ' iacTempArray.
        ReDim engineData.iacParkArray(3, 7)

        ReDim engineData.iacIgnCompArray(7)
        ReDim engineData.iacIgnTargetErrorArray(7)
        ReDim engineData.iacFuelCompArray(7)
        ReDim engineData.iacFuelPositionArray(7)

        engineData.iacIgnCompEnable = 0
        engineData.iacFuelCompEnable = 0
        engineData.iacFuelCompRangeEnable = 0

        engineData.iacMode = IAC_MODE_MANUAL
        engineData.iacLoadType = IAC_LOAD_TYPE_TPS
        engineData.iacTempType = IAC_TEMP_TYPE_WATER
        engineData.iacRangeExtender = IAC_RANGE_ENTENDER_OFF
        ' The manual position of 75 is a plain number inside the 0 to 100 range that
        ' iacDesiredPositionMin and iacDesiredPositionMax receive further down.
        engineData.iacDesiredPositionManual = 75
        engineData.iacPowerLevelType = IAC_POWER_LEVEL_ON
        engineData.iacStepRateType = IAC_STEP_RATE_100
        ' CByte narrows the converted 0.1 and throws OverflowException if TimeToEcuUnits returns a
        ' value above 255.
        engineData.iacControlTime = CByte(TimeToEcuUnits(0.1))

        ' The load axis is 80, 60, 40, 20, with index 0 highest.
        For i = 0 To UBound(engineData.iacLoadArray, 1) ' index = 0 to 3
            engineData.iacLoadArray(i) = PercentToEcuUnits(80 - 20 * i)
        Next i
        For i = 0 To UBound(engineData.iacTempArray, 1) ' index =0 to 7
            ' The temperature axis runs 20 to 160 in steps of 20.
            engineData.iacTempArray(i) = TemperatureToEcuUnits(20 + 20 * i)
            ' Over indexes 0 to 7 the values run as follows: target rpm falls from 1200 to 850,
            ' start position goes 40 to 110, target position 50 to 134, error points -175 to +175
            ' in steps of 50, and max position 170 to 240. CByte throws above 255, so extending
            ' the max-position row to index 9 (170 + 9 * 10 = 260) overflows.
            engineData.iacTargetRpmArray(i) = CShort(1200 - 50 * i)
            engineData.iacStartPositionArray(i) = CByte(40 + i * 10)
            engineData.iacTargetPositionArray(i) = CByte(50 + i * 12)
            engineData.iacIgnTargetErrorArray(i) = CShort(-175 + i * 50) ' time errors
            ' Fuel positions and minimum positions both run 0 to 70 in steps of 10. At every index
            ' the minimum therefore stays 170 below the maximum and 40 below the start position;
            ' at index 3, for example, the values are 30, 200 and 70.
            engineData.iacFuelPositionArray(i) = CShort(0 + i * 10)
            engineData.iacFuelCompArray(i) = PercentToEcuUnits(100)
            engineData.iacMinPositionArray(i) = CByte(0 + i * 10)
            engineData.iacMaxPositionArray(i) = CByte(170 + i * 10)
        Next i

        ' Runs from +30 at index 0 down to -30 at index 7, with indexes 3 and 4 both 0.
        engineData.iacIgnCompArray(0) = AngleToEcuUnits(30)
        engineData.iacIgnCompArray(1) = AngleToEcuUnits(20)
        engineData.iacIgnCompArray(2) = AngleToEcuUnits(10)
        engineData.iacIgnCompArray(3) = AngleToEcuUnits(0)
        engineData.iacIgnCompArray(4) = AngleToEcuUnits(0)
        engineData.iacIgnCompArray(5) = AngleToEcuUnits(-10)
        engineData.iacIgnCompArray(6) = AngleToEcuUnits(-20)
        engineData.iacIgnCompArray(7) = AngleToEcuUnits(-30)

        For i = 0 To UBound(engineData.iacParkArray, 1) ' index =0 to 3
            For j = 0 To UBound(engineData.iacParkArray, 2) ' index = 0 to 7
                ' Each cell holds 10 * row + column; for example, (2, 5) = 25 and (3, 7) = 37.
                engineData.iacParkArray(i, j) = CByte(10 * i + j)
            Next j
        Next i

        ' Each of the seven rpm bump entries starts at 100, stored as a plain number.
        For i = 0 To UBound(engineData.iacRpmBump, 1)
            engineData.iacRpmBump(i) = 100
        Next i

        engineData.iacType = IAC_TYPE_NOT_USED
        engineData.iacRpmFilterType = 0
        engineData.iacStartTime = TimeToEcuUnits(1)
        ' The ! suffix makes these Single literals before TimeToEcuUnits converts them: 0.5 for
        ' the general and decrease rates, 0.1 for the increase and park rates, and 0.2 at start.
        engineData.iacUpdateRate = TimeToEcuUnits(0.5!)
        engineData.iacUpdateRateDecrease = TimeToEcuUnits(0.5!)
        engineData.iacUpdateRateIncrease = TimeToEcuUnits(0.1!)
        engineData.iacUpdateRatePark = TimeToEcuUnits(0.1!)
        engineData.iacUpdateRateStart = TimeToEcuUnits(0.2!)
        engineData.iacGainP = 1
        engineData.iacPolarity = 0
        engineData.iacRpmStart = 300
        ' These idle values line up with iacTargetRpmArray. 1000 is its index 4 entry (1200 - 4 *
        ' 50), and 850 is its last entry at index 7.
        engineData.iacIdleRpm0 = 1000
        engineData.iacIdleRpm1 = 850
        engineData.iacTpsPercent = PercentToEcuUnits(20)
        engineData.iacRpmDeadBand = 100
        ' The start position of 50 and the park position of 10 both lie inside the 0 to 100 range
        ' set by the minimum and maximum on the lines around them.
        engineData.iacDesiredPositionMin = 0
        engineData.iacDesiredPositionMax = 100
        engineData.iacDesiredPositionStart = 50
        engineData.iacDesiredPositionPark = 10
        engineData.iacEnable = 0
        engineData.iacDisableChannel = IAC_DISABLE_CHANNEL_NONE
        engineData.iacDisableCondition = 0
        engineData.iacDisableValue = 0
        engineData.iacFiveWireUserOtherPortsFlag = 0
        engineData.iacAdaptiveEnable = 0
        ' The adaptive window spans 180 to 200 through TemperatureToEcuUnits, with position 20,
        ' and a time of 5 against a maximum time of 60.
        engineData.iacAdaptiveMinTemp = TemperatureToEcuUnits(180)
        engineData.iacAdaptiveMaxTemp = TemperatureToEcuUnits(200)
        engineData.iacAdaptivePosition = 20
        engineData.iacAdaptiveTime = TimeToEcuUnits(5)
        engineData.iacAdaptiveMaxTime = TimeToEcuUnits(60)
        engineData.iacBumpEnable = 0
        engineData.iacBumpInputChannel = IAC_BUMP_INPUT_NONE
        engineData.iacBumpInputInvertFlag = 0
        engineData.iacBumpOutputInvertFlag = 0
        engineData.iacBumpOutputChannel = IAC_BUMP_OUTPUT_NONE
        engineData.iacBumpOutputDuration = TimeToEcuUnits(1)
        engineData.iacBumpOutputOnWithInputFlag = 0
        engineData.iacBumpPercentFuel = PercentToEcuUnits(100)
        engineData.iacBumpOutputOnWithInputFlag = 0

        engineData.mapCompPoints = 16
        ReDim engineData.mapCompMapArray(engineData.mapCompPoints)
        ReDim engineData.mapCompFuelArray(engineData.mapCompPoints)
        ReDim engineData.mapCompIgnitionArray(engineData.mapCompPoints)
        ' mapCompPoints of 16 gives 17 points. The pressure axis runs 0 to 16 in steps of 1, with
        ' 100 percent fuel and angle 0 at every point.
        For i = 0 To engineData.mapCompPoints
            engineData.mapCompFuelArray(i) = PercentToEcuUnits(100)
            engineData.mapCompMapArray(i) = PressureToEcuUnits(i)
            engineData.mapCompIgnitionArray(i) = AngleToEcuUnits(0)
        Next i

        engineData.baroFuelCompPoints = 16
        ReDim engineData.baroFuelCompArray(engineData.baroFuelCompPoints)
        For i = 0 To engineData.baroFuelCompPoints
            ' i * 108.8 / 16 is i * 6.8 percent, so index 0 is 0, index 8 is 54.4 and index 16 is
            ' 108.8. The product is a Double, and CSng narrows it before the conversion.
            engineData.baroFuelCompArray(i) = CUShort(PercentToEcuUnits(CSng(i * 108.8 / 16)))
        Next i

        engineData.batteryFuelCompPoints = 16
        ReDim engineData.batteryFuelCompArray(engineData.batteryFuelCompPoints)
        ' There are 17 entries, index 0 through batteryFuelCompPoints. Each is written explicitly,
        ' so a different batteryFuelCompPoints needs matching lines here. Values fall from 1.66 to
        ' 0.52 and hold at 0.52 for the last three.
        engineData.batteryFuelCompArray(0) = TimeToEcuUnits(1.66!)
        engineData.batteryFuelCompArray(1) = TimeToEcuUnits(1.5!)
        engineData.batteryFuelCompArray(2) = TimeToEcuUnits(1.34!)
        engineData.batteryFuelCompArray(3) = TimeToEcuUnits(1.24!)
        engineData.batteryFuelCompArray(4) = TimeToEcuUnits(1.14!)
        engineData.batteryFuelCompArray(5) = TimeToEcuUnits(1.06!)
        engineData.batteryFuelCompArray(6) = TimeToEcuUnits(0.97!)
        engineData.batteryFuelCompArray(7) = TimeToEcuUnits(0.91!)
        engineData.batteryFuelCompArray(8) = TimeToEcuUnits(0.85!)
        engineData.batteryFuelCompArray(9) = TimeToEcuUnits(0.8!)
        engineData.batteryFuelCompArray(10) = TimeToEcuUnits(0.74!)
        engineData.batteryFuelCompArray(11) = TimeToEcuUnits(0.68!)
        engineData.batteryFuelCompArray(12) = TimeToEcuUnits(0.61!)
        engineData.batteryFuelCompArray(13) = TimeToEcuUnits(0.56!)
        engineData.batteryFuelCompArray(14) = TimeToEcuUnits(0.52!)
        engineData.batteryFuelCompArray(15) = TimeToEcuUnits(0.52!)
        engineData.batteryFuelCompArray(16) = TimeToEcuUnits(0.52!)

        engineData.baroIgnCompPoints = 16
        ReDim engineData.baroIgnCompArray(engineData.baroIgnCompPoints)
        For i = 0 To engineData.baroIgnCompPoints
            ' Ignition baro compensation has the same 17 points (0 to 16) as the fuel one, and
            ' every point is angle 0.
            engineData.baroIgnCompArray(i) = AngleToEcuUnits(0)
        Next i

        ' These are eight analog channels (0 to 7). The naming loop further down uses a literal 0
        ' To 7 rather than UBound, so these ReDim sizes and that loop bound have to change
        ' together.
        ReDim engineData.analogChannelFilter(7)
        ReDim engineData.analogChannelName(7)
        ReDim engineData.analogChannelScale(7)
        ReDim engineData.analogChannelOffset(7)
        ReDim engineData.analogChannelCalRange(7)
        ReDim engineData.analogChannelCalVoltage1(7)
        ReDim engineData.analogChannelCalVoltage2(7)
        ReDim engineData.analogChannelCalValue1(7)
        ReDim engineData.analogChannelCalValue2(7)

        ReDim engineData.digitalOutputName(9)
        For i = 0 To UBound(engineData.digitalOutputName, 1)
            ' "DO # 1" is 6 characters and "DO # 10" is 7. "DI #1" below is 5, while "Anlg #1" and
            ' "Freq #1" are 7. pad brings every one of these names to 8.
            tempString = "DO # " & CStr(i + 1)
            ' shouuld pad string for total 8 characters
            tempString = pad(tempString, 8)
            engineData.digitalOutputName(i).nameString = tempString
            ' The byte array is built from the padded string, so nameString and nameArray agree.
            ' The array is replaced by the StringToByteArray result rather than filled in place.
            engineData.digitalOutputName(i).nameArray = StringToByteArray(engineData.digitalOutputName(i).nameString)
        Next i
        ReDim engineData.digitalInputName(6)
        For i = 0 To UBound(engineData.digitalInputName, 1)
            tempString = "DI #" & CStr(i + 1)
            ' should pad string for total 8 characters
            tempString = pad(tempString, 8)
            engineData.digitalInputName(i).nameString = tempString
            engineData.digitalInputName(i).nameArray = StringToByteArray(engineData.digitalInputName(i).nameString)
        Next i
        ReDim engineData.UIextraS(7)
        ReDim engineData.SIextraS(7)

        For I = 0 To 7
            tempString = "Anlg #" & CStr(I + 1)
            ' should pad string for total 8 characters
            tempString = pad(tempString, 8)
            engineData.analogChannelName(I).nameString = tempString
            ' As with the data expander entries, each scale and offset keeps both a Single
            ' calValue and a calArray built from it. Scale starts at 1 and offset at 0.
            engineData.analogChannelScale(I).calValue = 1
            engineData.analogChannelOffset(I).calValue = 0
            engineData.analogChannelScale(I).calArray = SingleToByteArray(engineData.analogChannelScale(I).calValue)
            engineData.analogChannelOffset(I).calArray = SingleToByteArray(engineData.analogChannelOffset(I).calValue)
            engineData.analogChannelName(I).nameArray = StringToByteArray(engineData.analogChannelName(I).nameString)
            engineData.analogChannelFilter(I) = 0
            ' calRange 3 is stored as a plain number. The two calibration voltages on the next
            ' lines go through VoltsToEcuUnits and are then narrowed by CShort.
            engineData.analogChannelCalRange(I) = 3
            engineData.analogChannelCalVoltage1(I) = CShort(VoltsToEcuUnits(0, 5))
            engineData.analogChannelCalVoltage2(I) = CShort(VoltsToEcuUnits(5, 5))
            ' The two calibration points pair 0 V with 0 and 5 V with 5000.
            engineData.analogChannelCalValue1(I) = 0
            engineData.analogChannelCalValue2(I) = 5000
        Next

        engineData.airTempFilterType = 0
        engineData.waterTempFilterType = 0
        engineData.mapFilterType = 0
        engineData.tpsFilterType = 0
        engineData.baroFilterType = 0
        engineData.lambda1FilterType = 0
        engineData.lambda2FilterType = 0
        engineData.mafFilterType = 0

        ' Each out-of-range value is written in display units and passed through its converter: 68
        ' for air, 180 for coolant, 14.7 for MAP and barometer, 0 percent for TPS and lambda 1 for
        ' both lambda sensors. The MAF value 0 is stored unconverted.
        engineData.airTempSensorOutOfRangeValue = TemperatureToEcuUnits(68)
        engineData.waterTempSensorOutOfRangeValue = TemperatureToEcuUnits(180)
        engineData.mapSensorOutOfRangeValue = PressureToEcuUnits(14.7)
        engineData.tpsSensorOutOfRangeValue = PercentToEcuUnits(0)
        engineData.barometerSensorOutOfRangeValue = PressureToEcuUnits(14.7)
        ' Every LambdaToEcuUnits call in this routine passes False as its second argument.
        engineData.lambda1SensorOutOfRangeValue = LambdaToEcuUnits(1, False)
        engineData.lambda2SensorOutOfRangeValue = LambdaToEcuUnits(1, False)
        engineData.mafSensorOutOfRangeValue = 0

        engineData.frequencyChannelEnable = 0
        ' There are four frequency channels (0 to 3), and the loop below uses a literal 0 To 3.
        ' Only a scale is kept per channel, with no offset array.
        ReDim engineData.frequencyChannelName(3)
        ReDim engineData.frequencyChannelScale(3)
        ReDim engineData.frequencyChannelFilter(3)
        For I = 0 To 3
            tempString = "Freq #" & CStr(I + 1)
            ' should pad to total of 8
            tempString = pad(tempString, 8)
            engineData.frequencyChannelName(I).nameString = tempString
            engineData.frequencyChannelScale(I).calValue = 1
            engineData.frequencyChannelScale(I).calArray = SingleToByteArray(engineData.frequencyChannelScale(I).calValue)
            engineData.frequencyChannelName(I).nameArray = StringToByteArray(engineData.frequencyChannelName(I).nameString)
            engineData.frequencyChannelFilter(I) = 0
        Next I

        engineData.startingFuelTempType = STARTING_TEMP_TYPE_WATER
        engineData.startingFuelRpm = 400
        ' The eight-entry starting arrays share the temperature loop below.
        ' startingFuelBeforeArray has two columns per entry, and startingFuelTimeArray has just
        ' two entries.
        ReDim engineData.startingFuelTempArray(7)
        ReDim engineData.startingFuelBeforeArray(7, 1)
        ReDim engineData.startingFuelAfterArray(7)
        ReDim engineData.startingFuelDelayArray(7)
        ReDim engineData.startingFuelDecayArray(7)
        ReDim engineData.startingFuelTimeArray(1)
        ReDim engineData.startingFuelPrimingPulseArray(7)
        For i = 0 To UBound(engineData.startingFuelTempArray, 1)
            ' The temperature axis runs 40 to 180 in steps of 20 ((i + 2) * 20). Over the same
            ' eight points the after-start percent falls from 300 to 160, the delay from 5.0 to
            ' 3.6, and the decay from 10 to 7.2.
            engineData.startingFuelTempArray(i) = TemperatureToEcuUnits((i + 2) * 20)
            engineData.startingFuelAfterArray(i) = PercentToEcuUnits(300 - i * 20)
            ' The expression 5.0 - i * 0.2 is a Double, so CSng narrows it before the call and
            ' CShort narrows the result. At i = 7 the argument is 3.6.
            engineData.startingFuelDelayArray(i) = CShort(TimeToEcuUnits(CSng(5.0 - (i * 0.2))))
            engineData.startingFuelDecayArray(i) = CShort(TimeToEcuUnits(CSng(10 - i * 0.4)))
            engineData.startingFuelPrimingPulseArray(i) = 0
            ' Column 1 runs from 500 percent at index 0 down to 500 - 7 * 40 = 220 percent at
            ' index 7. Column 0 on the next line is computed from column 1, so column 1 has to be
            ' assigned first in each pass.
            engineData.startingFuelBeforeArray(i, 1) = PercentToEcuUnits(400 - i * 40 + 100)
            ' The subtraction is done on the stored ECU value, not on the percent. Column 0 is
            ' therefore column 1 minus 1000 raw units, whatever scale PercentToEcuUnits applies.
            engineData.startingFuelBeforeArray(i, 0) = CShort(engineData.startingFuelBeforeArray(i, 1) - 1000)
        Next i
        ' The two starting fuel times are 5 at index 0 and 1 at index 1.
        engineData.startingFuelTimeArray(0) = TimeToEcuUnits(5)
        engineData.startingFuelTimeArray(1) = TimeToEcuUnits(1)
        engineData.startingFuelPrimingType = PRIMING_FUEL_TYPE_FIRST_RPM

        ' The starting ignition rpm of 400 is the same number as startingFuelRpm above.
        engineData.startingIgnitionAngle = AngleToEcuUnits(10)
        engineData.startingIgnitionRpm = 400
        engineData.startingIgnitionCycles = 10
        engineData.startingIgnitionFireOnToothEdgeFlag = 0

        ' Decel compensation uses 2450 rpm with a 250 rpm delta, stored as plain numbers, and a
        ' minimum TPS of 1 percent narrowed by CUShort.
        engineData.decelFuelCompRpm = 2450
        engineData.decelFuelCompMinTpsPercent = CUShort(PercentToEcuUnits(1))
        engineData.decelFuelCompRpmDelta = 250

        engineData.cylinderCompFuelEnable = 0
        engineData.cylinderCompFuelType = CYLINDER_COMP_FUEL_TYPE_RPM
        ReDim engineData.cylinderCompFuelInputArray(3)
        ReDim engineData.cylinderCompFuelValueArray(3, 7)
        ' Both cylinder compensation tables have four input points (0, 1000, 2000, 3000) and eight
        ' columns. Fuel cells start at 100 percent and ignition cells at angle 0, and both
        ' features start disabled.
        For i = 0 To UBound(engineData.cylinderCompFuelInputArray, 1)
            engineData.cylinderCompFuelInputArray(i) = CShort(1000 * i)
            For j = 0 To UBound(engineData.cylinderCompFuelValueArray, 2)
                engineData.cylinderCompFuelValueArray(i, j) = PercentToEcuUnits(100)
            Next j
        Next i

        engineData.cylinderCompIgnitionEnable = 0
        engineData.cylinderCompIgnitionType = CYLINDER_COMP_IGNITION_TYPE_RPM
        ReDim engineData.cylinderCompIgnitionInputArray(3)
        ReDim engineData.cylinderCompIgnitionValueArray(3, 7)
        For i = 0 To UBound(engineData.cylinderCompIgnitionInputArray, 1)
            engineData.cylinderCompIgnitionInputArray(i) = CShort(1000 * i)
            For j = 0 To UBound(engineData.cylinderCompIgnitionValueArray, 2)
                engineData.cylinderCompIgnitionValueArray(i, j) = AngleToEcuUnits(0)
            Next j
        Next i
        ' runningCounter gets eight entries and keeps its ReDim defaults.
        ReDim engineData.runningCounter(7)

        ' ReDim (651) gives 652 bytes, indexes 0 to 651. The space fill further down depends on
        ' this exact length for its 510 start and its UBound - 2 end.
        ReDim engineData.extraArray(651)
        For i = 0 To UBound(engineData.extraArray, 1)
            engineData.extraArray(i) = CByte(0)
        Next i

        ' dataAcqSaveList holds 23 bytes (0 to 22), each cleared to 0.
        ReDim engineData.dataAcqSaveList(22)
        For i = 0 To UBound(engineData.dataAcqSaveList, 1)
            engineData.dataAcqSaveList(i) = CByte(0)
        Next i

        engineData.dataAcqUpdateCountMax = 0
        engineData.dataAcqStartCondition = DATA_ACQ_START_CONDITION_NOTHING
        engineData.dataAcqStartAndOr = 0

        tempBytes = System.Text.Encoding.Unicode.GetBytes(" ")
        ' Encoding.Unicode is UTF-16 little-endian, so the space is two bytes, 0x20 then 0x00. The
        ' loop writes pairs at 510/511 through 648/649, which is 70 characters. Bytes 0 to 509 and
        ' 650 to 651 keep the zeros from the fill above, so this must run after that fill.
        For i = 510 To UBound(engineData.extraArray, 1) - 2 Step 2
            engineData.extraArray(i) = tempBytes(0) : engineData.extraArray(i + 1) = tempBytes(1)
        Next i

        ' Injector and coil counters get nine slots each (0 to 8), digital output counters get
        ' eleven (0 to 10), and the clipped counters get two. Each count array has a matching
        ' Total array of the same size, which the same loop clears.
        ReDim engineData.injectorOverCurrentCounter(8)
        ReDim engineData.injectorOverCurrentCounterTotal(8)
        For i = 0 To UBound(engineData.injectorOverCurrentCounter, 1)
            engineData.injectorOverCurrentCounter(i) = 0
            engineData.injectorOverCurrentCounterTotal(i) = 0
        Next i
        ReDim engineData.coilOverCurrentCounter(8)
        ReDim engineData.coilOverCurrentCounterTotal(8)
        For i = 0 To UBound(engineData.coilOverCurrentCounter, 1)
            engineData.coilOverCurrentCounter(i) = 0
            engineData.coilOverCurrentCounterTotal(i) = 0
        Next i
        ReDim engineData.digitalOutputOverCurrentCounter(10)
        ReDim engineData.digitalOutputOverCurrentCounterTotal(10)
        For i = 0 To UBound(engineData.digitalOutputOverCurrentCounter, 1)
            engineData.digitalOutputOverCurrentCounter(i) = 0
            engineData.digitalOutputOverCurrentCounterTotal(i) = 0
        Next i
        ReDim engineData.coilInjectorClippedCounter(1)
        ReDim engineData.coilInjectorClippedCounterTotal(1)
        For i = 0 To UBound(engineData.coilInjectorClippedCounter, 1)
            engineData.coilInjectorClippedCounter(i) = 0
            engineData.coilInjectorClippedCounterTotal(i) = 0
        Next i

        ' Sized by rpmPoints, so there is one entry per rpm axis point (25), and a different rpm
        ' axis size changes this array too.
        ReDim engineData.fuelAngleArray(arrayData.rpmPoints)
        For i = 0 To UBound(engineData.fuelAngleArray, 1)
            engineData.fuelAngleArray(i) = CShort(EcuUnitsToAngle(0)) ' should be 0 to 7200 degrees
        Next i
        ' There are sixteen sensor out-of-range counters, each with a matching Total, and all
        ' start at 0.
        ReDim engineData.sensorOutOfRangeCounters(15)
        ReDim engineData.sensorOutOfRangeCountersTotal(15)
        For i = 0 To UBound(engineData.sensorOutOfRangeCounters, 1)
            engineData.sensorOutOfRangeCounters(i) = 0
            engineData.sensorOutOfRangeCountersTotal(i) = 0
        Next i
        engineData.lambdaDisplayType = 0
        ' Both stoichiometric ratios are stored as the plain number 1470 rather than through a
        ' converter.
        engineData.lambdaPrimaryStochRatio = 1470
        engineData.lambdaSecondaryStochRatio = 1470
        engineData.lambdaMaxLoad = PercentToEcuUnits(90)
        engineData.lambdaMinLoad = PercentToEcuUnits(10)
        engineData.lambdaMinRpm = 1000
        engineData.lambdaMaxRpm = 10000
        engineData.lambdaTransport = 10
        ReDim engineData.lambdaTransportLoad(3)
        ReDim engineData.lambdaTransportValue(3)
        ' The transport values pair by index with the load points: 10 at 0 percent, 5 at 25, and 2
        ' at both 50 and 100. lambdaTransport above holds the same 10 as index 0.
        engineData.lambdaTransportValue(0) = 10
        engineData.lambdaTransportValue(1) = 5
        engineData.lambdaTransportValue(2) = 2
        engineData.lambdaTransportValue(3) = 2
        engineData.lambdaTransportLoad(0) = PercentToEcuUnits(0)
        engineData.lambdaTransportLoad(1) = PercentToEcuUnits(25)
        engineData.lambdaTransportLoad(2) = PercentToEcuUnits(50)
        engineData.lambdaTransportLoad(3) = PercentToEcuUnits(100)
        engineData.lambdaResponse = 100
        ' Lambda 1 calibration spans 0.68 at 0 V to 1.36 at 5 V, and lambda 2 spans 0.58 to 1.46.
        ' Both use 0.45 V as the voltage for lambda 1.
        engineData.lambda1Cal_0V = CUShort(LambdaToEcuUnits(0.68, False))
        engineData.lambda1Cal_5V = CUShort(LambdaToEcuUnits(1.36, False))
        engineData.lambda1Cal_1_Lambda_Volt = VoltsToEcuUnits(0.45, 5)
        engineData.lambdaMaxStfEvents = 10
        ' Short-term and long-term limits are both 25 percent, and each step is 1 percent.
        engineData.lambdaMaxStf = PercentToEcuUnits(25)
        engineData.lambdaMaxLtf = PercentToEcuUnits(25)
        engineData.lambdaLtfStep = PercentToEcuUnits(1)
        engineData.lambdaStfStep = PercentToEcuUnits(1)
        engineData.lambdaDeadband = LambdaToEcuUnits(0.05, False)
        engineData.lambdaMaxPosTpsRate = 40
        engineData.lambdaMaxNegTpsRate = -40
        engineData.lambdaEnableDelayTime = TimeToEcuUnits(1)
        ' lambdaMinTemp and lambdaMinLtfTemp are plain numbers. Most other temperatures in this
        ' routine go through TemperatureToEcuUnits.
        engineData.lambdaMinTemp = 120
        engineData.lambdaMinLtfTemp = 100
        engineData.lambdaStfGain = 0
        engineData.lambdaStartupDelay = TimeToEcuUnits(10)
        engineData.lambdaStfDeadband = PercentToEcuUnits(5)
        engineData.floodClearEnable = 0
        ' The input bounds are 0.3 to 4.7 V for lambda 1 and 0.2 to 4.8 V for lambda 2.
        engineData.lambda1LowerBounds = CShort(VoltsToEcuUnits(0.3, 5))
        engineData.lambda1UpperBounds = CShort(VoltsToEcuUnits(4.7, 5))
        engineData.lambda1SensorChannel = 0
        engineData.lambda2LowerBounds = CShort(VoltsToEcuUnits(0.2, 5))
        engineData.lambda2UpperBounds = CShort(VoltsToEcuUnits(4.8, 5))
        engineData.lambda2Cal_0V = CUShort(LambdaToEcuUnits(0.58, False))
        engineData.lambda2Cal_5V = CUShort(LambdaToEcuUnits(1.46, False))
        engineData.lambda2Cal_1_Lambda_Volt = VoltsToEcuUnits(0.45, 5)
        engineData.lambda2SensorChannel = 0

        ' The basic mode fuel and ignition arrays have three entries each, and all are set to 0
        ' explicitly.
        ReDim engineData.basicModeFuelArray(2)
        ReDim engineData.basicModeIgnitionArray(2)
        engineData.basicModeEnable = 0
        engineData.basicModeRevLimitBump = 0
        engineData.basicModeFuelArray(0) = 0
        engineData.basicModeFuelArray(1) = 0
        engineData.basicModeFuelArray(2) = 0
        engineData.basicModeIgnitionArray(0) = 0
        engineData.basicModeIgnitionArray(1) = 0
        engineData.basicModeIgnitionArray(2) = 0

        engineData.fastInterruptDelayTimeIndex = 0
        engineData.fastInterruptCutTimeIndex = 0
        engineData.fastInterruptType = 0 ' disabled

        engineData.tcType = TC_TYPE_SLIP
        engineData.tcEnable = 0
        engineData.tcArmChannel = 0
        engineData.tcArmInvertFlag = 0
        engineData.tcArmValue = 0
        ReDim engineData.tcFilterType(3)
        ReDim engineData.tcChannel(3)
        ReDim engineData.tcDistance(1)
        ReDim engineData.tcPulses(1)
        ReDim engineData.tcAverageFactor(1)
        ' Only tcChannel(0) starts on a channel; the other three start off. tcChannel and
        ' tcFilterType hold four entries, while tcPulses, tcDistance and tcAverageFactor hold two.
        engineData.tcChannel(0) = TC_CHANNEL_1
        engineData.tcChannel(1) = TC_CHANNEL_OFF
        engineData.tcChannel(2) = TC_CHANNEL_OFF
        engineData.tcChannel(3) = TC_CHANNEL_OFF
        engineData.tcPulses(0) = 12
        engineData.tcPulses(1) = 12
        ' The distance of 262 and pulse count of 12 are the same for both entries. slDistance
        ' further down also uses 262.
        engineData.tcDistance(0) = 262
        engineData.tcDistance(1) = 262
        engineData.tcAverageFactor(0) = 0
        engineData.tcAverageFactor(1) = 0
        engineData.tcDesiredValue = 10
        engineData.tcMaxIgnitionReduction = 20
        engineData.tcMaxIgnitionCutPercent = 30
        engineData.tcGainP = 1
        engineData.tcGainI = 0
        engineData.tcCutGainP = 1
        engineData.tcCutGainI = 0
        engineData.tcMinNonDrivenSpeed = 100
        engineData.tcMinTps = PercentToEcuUnits(5)
        engineData.tcFilterType(0) = 0
        engineData.tcFilterType(1) = 0
        engineData.tcFilterType(2) = 0
        engineData.tcFilterType(3) = 0

        ReDim engineData.lcRevLimitRpmArray(7)
        ReDim engineData.lcTimeArray(7)
        ReDim engineData.lcIgnitionCompArray(7)
        ReDim engineData.alFuelCompArray(7)
        ReDim engineData.alIgnitionCompArray(7)
        ReDim engineData.alLoadArray(7)
        engineData.lcEnable = 0
        ' The lc arm input defaults to digital input 1 and the start input to digital input 2.
        ' Both are uninverted with value 0.
        engineData.lcArmChannel = LC_CHANNEL_DIGITAL_INPUT_1
        engineData.lcStartChannel = LC_CHANNEL_DIGITAL_INPUT_2
        engineData.lcArmInvertFlag = 0
        engineData.lcArmValue = 0
        engineData.lcStartInvertFlag = 0
        engineData.lcStartValue = 0
        engineData.lcRevLimitRpmDeadBand = 250
        For i = 0 To UBound(engineData.lcRevLimitRpmArray, 1)
            ' Launch rev limits run 1000 to 1700 and time points 0 to 700, both in steps of 100.
            ' The load axis runs 0 to 87.5 in 12.5 percent steps.
            engineData.lcRevLimitRpmArray(i) = CShort(1000 + i * 100)
            engineData.lcTimeArray(i) = CShort(0 + 100 * i)
            engineData.lcIgnitionCompArray(i) = AngleToEcuUnits(0)
            engineData.alFuelCompArray(i) = PercentToEcuUnits(100)
            engineData.alIgnitionCompArray(i) = AngleToEcuUnits(0)
            engineData.alLoadArray(i) = PercentToEcuUnits(CSng(i * 12.5))
        Next i
        engineData.alTempType = AL_TEMP_TYPE_WATER
        ' The al rev limit of 4000 uses a 200 deadband, while the lc deadband above is 250.
        engineData.alRevLimitRpmDeadBand = 200
        engineData.alRevLimitRpm = 4000


        ReDim engineData.oilInjectionPulseArray(16)
        ReDim engineData.oilInjectionRpmArray(16)
        engineData.oilInjectionEnable = 0
        engineData.oilInjectionChannel = 0
        ' The oil pulse width of 160 is a plain number. By comparison, the pulse table below runs
        ' 0 to 320.
        engineData.oilInjectionPulseWidth = 160
        For i = 0 To UBound(engineData.oilInjectionRpmArray, 1)
            ' There are 17 points: rpm runs 0 to 8000 in steps of 500 and the pulse runs 0 to 320
            ' in steps of 20.
            engineData.oilInjectionRpmArray(i) = CShort(i * 500)
            engineData.oilInjectionPulseArray(i) = CShort(i * 20)
        Next i

        engineData.speedoEnable = 0
        engineData.speedoOutputChannel = SPEEDO_OUTPUT_NONE
        engineData.speedoInputChannel = SPEEDO_CHANNEL_OFF
        engineData.speedoFilterType = 0
        ' The speedo constants are stored as plain numbers: 4000 pulses per mile, 600 per rev and
        ' 500 distance per rev.
        engineData.speedoPulsesPerMile = 4000
        engineData.speedoPulsesPerRev = 600
        engineData.speedoDistancePerRev = 500

        engineData.slEnable = 0
        ' The sl arm input defaults to digital input 5, with filter type 3 and 120 pulses.
        engineData.slArmChannel = SL_CHANNEL_DIGITAL_INPUT_5
        engineData.slChannel = SL_CHANNEL_1
        engineData.slMaxSpeed = 440
        engineData.slDeadBand = 29
        engineData.slPercentCutDeadBand = 14
        engineData.slDistance = 262
        engineData.slPulses = 120
        engineData.slFilterType = 3
        engineData.slType = 0
        engineData.slIgnitionAngle = 0
        engineData.slIgnitionCutPercentStep = PercentToEcuUnits(1)
        engineData.slIgnitionCutFeedForward = PercentToEcuUnits(10)
        engineData.slIgnitionAngleFlag = 0

        ' There are two PPS entries, four TPS entries and two control loops, each with its own
        ' enable and gains.
        ReDim engineData.etcPpsType(1)
        ReDim engineData.etcPpsHighRange(1)
        ReDim engineData.etcPpsLowRange(1)
        ReDim engineData.etcPps0Percent(1)
        ReDim engineData.etcPps100Percent(1)
        ReDim engineData.etcPpsFilterType(1)

        ReDim engineData.etcTpsType(3)
        ReDim engineData.etcTpsHighRange(3)
        ReDim engineData.etcTpsLowRange(3)
        ReDim engineData.etcTps0Percent(3)
        ReDim engineData.etcTps100Percent(3)
        ReDim engineData.etcTpsFilterType(3)

        ReDim engineData.etcEnable(1)
        ReDim engineData.etcOpenLoopVoltage(1)
        ReDim engineData.etcGainP(1)
        ReDim engineData.etcGainI(1)

        ReDim engineData.etcPpsSetpointArray(10)
        ReDim engineData.etcTpsPrimarySetpointArray(10)
        ReDim engineData.etcTpsSecondarySetpointArray(10)
        ' There are 11 points. Pedal and primary TPS setpoints run 0 to 100 in steps of 10, and
        ' secondary setpoints run 0 to 80 in steps of 8.
        For i = 0 To UBound(engineData.etcPpsSetpointArray, 1)
            engineData.etcPpsSetpointArray(i) = PwmToEcuUnits(i * 10)
            engineData.etcTpsPrimarySetpointArray(i) = PwmToEcuUnits(i * 10)
            engineData.etcTpsSecondarySetpointArray(i) = PwmToEcuUnits(i * 8)
        Next i

        engineData.etcEnable(0) = 0
        engineData.etcEnable(1) = 0
        engineData.etcTpsType(0) = ETC_SENSOR_TYPE_NOT_DEFINED
        engineData.etcTpsType(1) = ETC_SENSOR_TYPE_NOT_DEFINED
        engineData.etcTpsType(2) = ETC_SENSOR_TYPE_NOT_DEFINED
        engineData.etcTpsType(3) = ETC_SENSOR_TYPE_NOT_DEFINED
        ' High and low ranges step by 0.01 V per index, from 4.81 to 4.84 and from 0.21 to 0.24.
        ' Every sensor's 0 and 100 percent voltages below fall inside its own range.
        engineData.etcTpsHighRange(0) = CShort(VoltsToEcuUnits(4.81, 5))
        engineData.etcTpsHighRange(1) = CShort(VoltsToEcuUnits(4.82, 5))
        engineData.etcTpsHighRange(2) = CShort(VoltsToEcuUnits(4.83, 5))
        engineData.etcTpsHighRange(3) = CShort(VoltsToEcuUnits(4.84, 5))
        engineData.etcTpsLowRange(0) = CShort(VoltsToEcuUnits(0.21, 5))
        engineData.etcTpsLowRange(1) = CShort(VoltsToEcuUnits(0.22, 5))
        engineData.etcTpsLowRange(2) = CShort(VoltsToEcuUnits(0.23, 5))
        engineData.etcTpsLowRange(3) = CShort(VoltsToEcuUnits(0.24, 5))
        ' For indexes 1 and 3 the 0 percent voltage (4.5 and 4.6) is above the 100 percent voltage
        ' (1 and 1.1). Indexes 0 and 2 rise instead, from 0.5 to 4 and from 0.6 to 4.1. Code
        ' reading these must not assume that 0 percent is the lower voltage.
        engineData.etcTps100Percent(0) = CShort(VoltsToEcuUnits(4, 5))
        engineData.etcTps100Percent(1) = CShort(VoltsToEcuUnits(1, 5))
        engineData.etcTps100Percent(2) = CShort(VoltsToEcuUnits(4.1, 5))
        engineData.etcTps100Percent(3) = CShort(VoltsToEcuUnits(1.1, 5))
        engineData.etcTps0Percent(0) = CShort(VoltsToEcuUnits(0.5, 5))
        engineData.etcTps0Percent(1) = CShort(VoltsToEcuUnits(4.5, 5))
        engineData.etcTps0Percent(2) = CShort(VoltsToEcuUnits(0.6, 5))
        engineData.etcTps0Percent(3) = CShort(VoltsToEcuUnits(4.6, 5))

        engineData.etcPpsType(0) = ETC_SENSOR_TYPE_NOT_DEFINED
        ' Both PPS entries are set the same way: range 0.2 to 4.8 V, 0 percent at 1 V and 100
        ' percent at 4 V, so unlike TPS indexes 1 and 3 they rise with the pedal.
        engineData.etcPpsHighRange(0) = CShort(VoltsToEcuUnits(4.8, 5))
        engineData.etcPpsLowRange(0) = CShort(VoltsToEcuUnits(0.2, 5))
        engineData.etcPps0Percent(0) = CShort(VoltsToEcuUnits(1, 5))
        engineData.etcPps100Percent(0) = CShort(VoltsToEcuUnits(4, 5))
        engineData.etcPpsFilterType(0) = 0
        engineData.etcPpsType(1) = ETC_SENSOR_TYPE_NOT_DEFINED
        engineData.etcPpsHighRange(1) = CShort(VoltsToEcuUnits(4.8, 5))
        engineData.etcPpsLowRange(1) = CShort(VoltsToEcuUnits(0.2, 5))
        engineData.etcPps0Percent(1) = CShort(VoltsToEcuUnits(1, 5))
        engineData.etcPps100Percent(1) = CShort(VoltsToEcuUnits(4, 5))
        engineData.etcPpsFilterType(1) = 0

        ' The mode starts manual, and both loops start with gain P 1 and gain I 0.
        engineData.etcMode = ETC_MODE_MANUAL
        engineData.etcGainP(0) = 1
        engineData.etcGainI(0) = 0
        engineData.etcGainP(1) = 1
        engineData.etcGainI(1) = 0

        ' There are four VVC entries. Each has its own 8 by 8 table, gain P 1, gain I 0, and a
        ' maxPwm converted from 100.
        ReDim engineData.vvcStruct(3)
        For i = 0 To UBound(engineData.vvcStruct, 1)
            I2 = CInt(i)
            engineData.vvcStruct(I2).enable = 0
            engineData.vvcStruct(I2).gainI = 0
            engineData.vvcStruct(I2).gainP = 1
            engineData.vvcStruct(I2).mapping = CByte(i)
            engineData.vvcStruct(I2).maxPwm = PwmToEcuUnits(100)
            ' angleArray is 8 by 8, the same size as the eight-entry vvcLoadArray and vvcRpmArray
            ' below. The inner loops use a literal 7 rather than UBound, so a different ReDim here
            ' needs those bounds changed as well.
            ReDim engineData.vvcStruct(I2).angleArray(7, 7)
            For J = 0 To 7
                For K = 0 To 7
                    ' Each VVC table is filled with a single value, 10 plus its index (10 for
                    ' table 0 up to 13 for table 3), and mapping equals the index.
                    engineData.vvcStruct(I2).angleArray(J, K) = CByte(10 + i)
                Next K
            Next J
        Next i
        engineData.vvcLoadType = 0 ' rpm load used
        ReDim engineData.vvcLoadArray(7)
        ReDim engineData.vvcRpmArray(7)
        For i = 0 To UBound(engineData.vvcRpmArray, 1)
            ' The rpm axis runs 0 to 3500 in steps of 500, and the load axis falls from 1000 to
            ' 300.
            engineData.vvcRpmArray(i) = CShort(i * 500)
            engineData.vvcLoadArray(i) = CShort(1000 - 100 * i)
        Next i

        'get rest of vvc
        engineData.pulse2syncChannel = 0
        ' The pulse-to-sync delta is 4 V through VoltsToEcuUnits, the percent is 2 narrowed by
        ' CUShort, and the rpm is a plain 1000.
        engineData.pulse2SyncDelta = VoltsToEcuUnits(4, 5)
        engineData.pulse2SyncPercent = CUShort(PercentToEcuUnits(2))
        engineData.pulse2SyncRpm = 1000
        engineData.pulse2SyncMinFlag = 0
        engineData.run2SyncEnable = 0
        engineData.random2SyncEnable = 0

        ReDim engineData.accelBaseArray(7)
        ReDim engineData.accelRateArray(7)
        ReDim engineData.decelBaseArray(7)
        ReDim engineData.decelRateArray(7)
        ReDim engineData.accelTimeArray(7)
        ReDim engineData.decelTimeArray(7)
        ReDim engineData.accelTimeRpmArray(7)
        ReDim engineData.accelLoadCompArray(7)
        ReDim engineData.decelLoadCompArray(7)
        ReDim engineData.accelLoadArray(7)
        ReDim engineData.accelTempCompArray(7)
        ReDim engineData.decelTempCompArray(7)
        ReDim engineData.accelTempArray(7)
        ReDim engineData.accelRpmCompArray(7)
        ReDim engineData.decelRpmCompArray(7)
        ReDim engineData.accelRpmArray(7)
        ' Accel starts with TPS as its type and water as its temperature source, and the minimum
        ' load is 2 percent.
        engineData.accelType = ACCEL_TYPE_TPS
        engineData.accelTempType = ACCEL_TEMP_TYPE_WATER
        engineData.accelFilterType = 0
        engineData.accelMinLoad = PercentToEcuUnits(2)
        For i = 0 To 7
            engineData.accelBaseArray(i) = PercentToEcuUnits(100)
            ' Accel rates rise from 30 to 1010 in steps of 140. Decel rates are the same values
            ' negated and in reverse order: decel(i) = -accel(7 - i), so decel(0) = -1010 and
            ' decel(7) = -30.
            engineData.accelRateArray(i) = CShort(30 + i * 140)
            engineData.decelBaseArray(i) = PercentToEcuUnits(100)
            engineData.decelRateArray(i) = CShort(-1010 + i * 140) ' all negative for decel
            engineData.accelTimeArray(i) = CShort(TimeToEcuUnits(i))
            engineData.decelTimeArray(i) = CShort(TimeToEcuUnits(i)) ' 0 to 7 seconds
            ' The accel time-rpm and rpm axes both run 0 to 3500 in steps of 500. The load axis
            ' runs 0 to 70 percent in steps of 10, and the temperature axis 0 to 140 in steps of
            ' 20. Every compensation and base entry starts at 100 percent.
            engineData.accelTimeRpmArray(i) = CShort(i * 500)
            engineData.accelLoadArray(i) = PercentToEcuUnits(i * 10)
            engineData.accelLoadCompArray(i) = PercentToEcuUnits(100)
            engineData.decelLoadCompArray(i) = PercentToEcuUnits(100)
            engineData.accelTempArray(i) = TemperatureToEcuUnits(i * 20)
            engineData.accelTempCompArray(i) = PercentToEcuUnits(100)
            engineData.decelTempCompArray(i) = PercentToEcuUnits(100)
            engineData.accelRpmArray(i) = CShort(i * 500)
            engineData.accelRpmCompArray(i) = PercentToEcuUnits(100)
            engineData.decelRpmCompArray(i) = PercentToEcuUnits(100)
        Next i

        ' canBusChannelList has six entries, but only indexes 0 to 4 are set explicitly. Index 5
        ' keeps its ReDim default. All eight mapping entries are set to 0.
        ReDim engineData.canBusChannelList(5)
        ReDim engineData.canBusChannelMapping(7)
        engineData.canBusChannelList(0) = 0
        engineData.canBusChannelList(1) = 0
        engineData.canBusChannelList(2) = 0
        engineData.canBusChannelList(3) = 0
        engineData.canBusChannelList(4) = 0
        engineData.canBusRate = CAN_BUS_RATE_OFF
        engineData.canBusChannelMapping(0) = 0
        engineData.canBusChannelMapping(1) = 0
        engineData.canBusChannelMapping(2) = 0
        engineData.canBusChannelMapping(3) = 0
        engineData.canBusChannelMapping(4) = 0
        engineData.canBusChannelMapping(5) = 0
        engineData.canBusChannelMapping(6) = 0
        engineData.canBusChannelMapping(7) = 0

        '-------------------------------------------new defaults---------
        ReDim engineData.cylinderOrder(3)
        ReDim engineData.cylinderTooth(7)
        ReDim engineData.cylinderOffsetAngle(7)
        For i = 0 To 7
            engineData.cylinderOffsetAngle(i) = 0
            engineData.cylinderTooth(i) = 0
        Next i
        ' The four teeth are six apart (3, 9, 15, 21) and listed starting at 15. Indexes 4 to 7
        ' stay 0 from the loop above.
        engineData.cylinderTooth(0) = 15
        engineData.cylinderTooth(1) = 21
        engineData.cylinderTooth(2) = 3
        engineData.cylinderTooth(3) = 9

        ' tempSensorResistance is allocated 4 by 3 and is not written directly by this routine.
        ReDim engineData.tempSensorResistance(3, 2)

        ReDim engineData.comp(3)
        For i = 0 To UBound(engineData.comp, 1)
            With engineData.comp(i)
                ' Each comp table is 4 load rows by 8 temperature columns, the same as the
                ' loadArray and tempArray allocated on the next two lines.
                ReDim .array(3, 7)
                ReDim .loadArray(3)
                ReDim .tempArray(7)
                For j = 0 To UBound(.tempArray, 1) ' temp index = 0 to 7
                    ' The temperature axis runs -40 to 240 in steps of 40 (-40 + 7 * 40 = 240).
                    .tempArray(j) = TemperatureToEcuUnits(-40 + j * 40)
                Next j
                'load index 3 to 0
                For j = 0 To UBound(.loadArray, 1)
                    ' The load axis is 80, 60, 40, 20, the same points as iacLoadArray.
                    .loadArray(j) = PercentToEcuUnits(80 - 20 * j)
                Next j
                ' In each table the value depends only on the temperature column k, so all four
                ' load rows get the same values. Table 0 runs from 125 to 77 percent, table 1 from
                ' 160 down to 100, and tables 2 and 3 are filled with AngleToEcuUnits(0).
                For j = 0 To UBound(.array, 1)
                    For k = 0 To UBound(.array, 2)
                        Select Case i
                            Case 0 ' fuel
                                Select Case k
                                    Case 0
                                        .array(j, k) = PercentToEcuUnits(125)
                                    Case 1
                                        .array(j, k) = PercentToEcuUnits(116)
                                    Case 2
                                        .array(j, k) = PercentToEcuUnits(108)
                                    Case 3
                                        .array(j, k) = PercentToEcuUnits(100)
                                    Case 4
                                        .array(j, k) = PercentToEcuUnits(93.1!)
                                    Case 5
                                        .array(j, k) = PercentToEcuUnits(86.8!)
                                    Case 6
                                        .array(j, k) = PercentToEcuUnits(81)
                                    Case 7
                                        .array(j, k) = PercentToEcuUnits(77)
                                End Select
                            Case 1 ' ignition
                                Select Case k
                                    Case 0
                                        .array(j, k) = PercentToEcuUnits(160)
                                    Case 1
                                        .array(j, k) = PercentToEcuUnits(150)
                                    Case 2
                                        .array(j, k) = PercentToEcuUnits(140)
                                    Case 3
                                        .array(j, k) = PercentToEcuUnits(130)
                                    Case 4
                                        .array(j, k) = PercentToEcuUnits(120)
                                    Case 5
                                        .array(j, k) = PercentToEcuUnits(110)
                                    Case 6
                                        .array(j, k) = PercentToEcuUnits(100)
                                    Case 7
                                        .array(j, k) = PercentToEcuUnits(100)
                                End Select
                            Case Else ' has a default set of 0
                                .array(j, k) = AngleToEcuUnits(0)
                        End Select
                    Next k
                Next j
            End With
        Next i

        'pressure compensation; only two channels needed
        ReDim engineData.pComp(1)
        For i = 0 To UBound(engineData.pComp, 1)
            With engineData.pComp(i)
                ' Each pComp table is 4 by 8, the same as the four-entry tpsArray by the
                ' eight-entry pressureArray.
                ReDim .array(3, 7)
                ReDim .pressureArray(7)
                ReDim .tpsArray(3)
                For j = 0 To UBound(.array, 1)
                    For k = 0 To UBound(.array, 2)
                        .array(j, k) = PercentToEcuUnits(100)
                    Next k
                Next j
                For j = 0 To UBound(.pressureArray, 1)
                    ' The pressure axis runs 0 to 14 in steps of 2 and the TPS axis is 100, 75,
                    ' 50, 25. Every cell is 100 percent.
                    .pressureArray(j) = PressureToEcuUnits(2 * j)
                Next j
                For j = 0 To UBound(.tpsArray, 1)
                    .tpsArray(j) = PercentToEcuUnits(100 - j * 25)
                Next j
            End With
        Next i

        ReDim engineData.user(7)
        ' UBound without a dimension argument reads the first dimension, so this runs over all
        ' eight users (0 to 7).
        For i = 0 To UBound(engineData.user)
            With engineData.user(i)
                ReDim .channelArray(16)
                ReDim .typeArray(16)
                ReDim .nameArray(7)
                ' "User #" plus one digit plus a trailing space is 8 characters for users 1 to 8,
                ' which matches the length of nameArray. A two-digit number would make the name 9
                ' characters.
                .nameString = "User #" & CStr(i + 1) & " "
                .nameArray = StringToByteArray(.nameString)
                .enable = 0
                .type = USER_TYPE_MODIFY_FUEL
                .channel = USER_CHANNEL_NONE
                ' channelArray holds 17 entries numbered 1 to 17 (index plus 1). Every typeArray
                ' entry starts at 100 percent.
                For j = 0 To UBound(.channelArray, 1)
                    .channelArray(j) = CShort(j + 1)
                    .typeArray(j) = PercentToEcuUnits(100)
                Next j
            End With
        Next i

        ReDim engineData.mafSensorGramsPerSecCal(15)
        ReDim engineData.mafSensorVoltageCal(15)
        ' The 16 voltage points and 16 grams-per-second points pair by index, and both rise from
        ' first to last (32 with 0, up to 5000 with 30094). Change them as pairs.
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
        engineData.mafSensorGramsPerSecCal(1) = 277
        engineData.mafSensorGramsPerSecCal(2) = 425
        engineData.mafSensorGramsPerSecCal(3) = 640
        engineData.mafSensorGramsPerSecCal(4) = 935
        engineData.mafSensorGramsPerSecCal(5) = 1388
        engineData.mafSensorGramsPerSecCal(6) = 1845
        engineData.mafSensorGramsPerSecCal(7) = 2709
        engineData.mafSensorGramsPerSecCal(8) = 3862
        engineData.mafSensorGramsPerSecCal(9) = 5047
        engineData.mafSensorGramsPerSecCal(10) = 7305
        engineData.mafSensorGramsPerSecCal(11) = 8829
        engineData.mafSensorGramsPerSecCal(12) = 11847
        engineData.mafSensorGramsPerSecCal(13) = 14771
        engineData.mafSensorGramsPerSecCal(14) = 20741
        engineData.mafSensorGramsPerSecCal(15) = 30094

        engineData.mafSensorType = 0
        engineData.mafSensorChannel = MAF_CHANNEL_NONE
        engineData.mafSensorType = MAF_SENSOR_TYPE_MUSTANG
        ' The MAF bounds cover the full 0 to 5 V span, and the last voltage calibration point
        ' above is 5000.
        engineData.mafLowerBounds = VoltsToEcuUnits(0, 5)
        engineData.mafUpperBounds = VoltsToEcuUnits(5, 5)

        ReDim engineData.tcDesiredArray.xArray(7)
        ReDim engineData.tcDesiredArray.yArray(7)
        ' The tc desired table is 8 by 8, with every cell set to CByte(0), and it starts disabled.
        ReDim engineData.tcDesiredArray.array(7, 7)
        engineData.tcDesiredArray.enable = 0
        engineData.tcDesiredArray.xType = TC_DESIRED_TYPE_TPS
        engineData.tcDesiredArray.yType = TC_DESIRED_TYPE_RPM
        For i = 0 To 7
            ' The x axis falls from 1000 to 300 and the y axis rises from 0 to 7000, the same
            ' layout as each PWM table below.
            engineData.tcDesiredArray.xArray(i) = CShort(1000 - 100 * i)
            engineData.tcDesiredArray.yArray(i) = CShort(1000 * i)
            For j = 0 To 7
                engineData.tcDesiredArray.array(i, j) = CByte(0)
            Next j
        Next i

        ReDim engineData.pwm(7)
        For i = 0 To UBound(engineData.pwm, 1)
            I2 = CInt(i)
            ' Each PWM channel allocates its own axes, table and feed-forward arrays, so resizing
            ' one channel does not affect the others.
            ReDim engineData.pwm(I2).xArray(7)
            ReDim engineData.pwm(I2).yArray(7)
            ReDim engineData.pwm(I2).array(7, 7)
            ReDim engineData.pwm(I2).feedForwardPwmArray(3)
            ReDim engineData.pwm(I2).feedForwardRefArray(3)
            engineData.pwm(I2).enable = 0
            engineData.pwm(I2).xType = PWM_TYPE_TPS
            engineData.pwm(I2).yType = PWM_TYPE_RPM
            For j = 0 To 7
                engineData.pwm(I2).xArray(j) = CShort(1000 - 100 * j)
                engineData.pwm(I2).yArray(j) = CShort(1000 * j)
                For k = 0 To 7
                    ' Every PWM table cell starts at 128.
                    engineData.pwm(I2).array(j, k) = CByte(128)
                Next k
            Next j
            engineData.pwm(I2).closedLoopFlag = 0
            engineData.pwm(I2).closedLoopType = PWM_CLOSED_LOOP_TYPE_ANALOG_1
            ' The deadband of 0.1 V goes through VoltsToEcuUnits and CShort, while the gains and
            ' the filter are plain numbers.
            engineData.pwm(I2).deadBand = CShort(VoltsToEcuUnits(0.1, 5))
            engineData.pwm(I2).gainD = 0
            engineData.pwm(I2).gainP = 1
            engineData.pwm(I2).gainI = 0
            ' maxPwm here is the plain number 100, while the vvcStruct maxPwm above passes 100
            ' through PwmToEcuUnits.
            engineData.pwm(I2).maxPwm = 100
            engineData.pwm(I2).minPwm = 0
            engineData.pwm(I2).filter = 0
            engineData.pwm(I2).direction = 0
            For j = 0 To 3
                engineData.pwm(I2).feedForwardPwmArray(j) = 0
                ' The feed-forward reference points are 0, 32, 64, 96.
                engineData.pwm(I2).feedForwardRefArray(j) = CByte(j * 32)
            Next j

            ' Start and arm both use PWM_ARM_START_TYPE_ALWAYS, with condition, value and disable
            ' value all 0.
            engineData.pwm(I2).startChannel = PWM_ARM_START_TYPE_ALWAYS
            engineData.pwm(I2).startCondition = 0
            engineData.pwm(I2).startValue = 0
            engineData.pwm(I2).armChannel = PWM_ARM_START_TYPE_ALWAYS
            engineData.pwm(I2).armCondition = 0
            engineData.pwm(I2).armValue = 0
            engineData.pwm(I2).disableValue = 0
        Next i

        ReDim engineData.hbridge(3)
        For i = 0 To UBound(engineData.hbridge, 1)
            With engineData.hbridge(i)
                .enable = 0
                .invertFlag = 0
                .xType = HBRIDGE_TYPE_RPM
                ' Both conditions use HBRIDGE_LOGIC_GREATER: rpm against 3000 with a 500 deadband,
                ' and TPS against 500 with a 100 deadband.
                .xValue = 3000
                .xDeadBand = 500
                .xlogic = HBRIDGE_LOGIC_GREATER
                .yType = HBRIDGE_TYPE_TPS
                .yValue = 500
                .yDeadBand = 100
                .ylogic = HBRIDGE_LOGIC_GREATER
                .forwardHoldValue = 0
                ' Forward and backward drive share a hold of 0 and a peak of 200 but differ in
                ' timing. Forward uses 10 then 100, and backward uses 20 then 50.
                .forwardPeakValue = 200
                .forwardHoldToPeakTime = 10
                .forwardPeakTIme = 100
                .backwardHoldValue = 0
                .backwardPeakValue = 200
                .backwardHoldToPeakTime = 20
                .backwardPeakTime = 50
            End With
        Next i

        ' dataAcqStartAndOr, dataAcqStartCondition and dataAcqUpdateCountMax were already given
        ' these same values earlier. Because these lines run later, they decide the final values,
        ' so a new default for those three has to be made here.
        engineData.dataAcqStartValue = 0
        engineData.dataAcqStartChannel = 0
        engineData.dataAcqStartAndOr = 0
        engineData.dataAcqStartCondition = DATA_ACQ_START_CONDITION_NOTHING
        engineData.dataAcqUpdateCountMax = 0
        engineData.dataAcqStartGreaterLess = 0

        ' more UAV
        engineData.uavEnable = 0
        ' The fuel flow rate of 5443 and the correction maximum of 100 are stored as plain
        ' numbers, and every channel starts at 0.
        engineData.uavFuelFlowRate = 5443
        engineData.uavFuelPressureRefFlag = 0
        engineData.uavFuelResetPort = 0
        engineData.uavFuelCorrectionMaxFactor = 100

        engineData.uavCylinderTemp1Channel = 0
        engineData.uavCylinderTemp2Channel = 0
        engineData.uavExhaustTemp1Channel = 0
        engineData.uavExhaustTemp2Channel = 0

        ' Init thermistor tables
        pickThermistorResistance(engineData.airTempSensorType, 0)
        ' Both calls run after the sensor types are assigned above, with 0 for air and 1 for
        ' coolant as the second argument. Moving them earlier would pass the types left over from
        ' before this reset.
        pickThermistorResistance(engineData.waterTempSensorType, 1)

        For i = 0 To UBound(dataAcquisitionUserInputName, 1)
            ' New Byte(7) gives 8 bytes for names and New Byte(3) gives 4 bytes for scale and
            ' offset, the same sizes used for the engineData names and calibrations above.
            dataAcquisitionUserInputName(i).nameArray = New Byte(7) {}
        Next i
        ' The scale and offset arrays are walked with the name array's bounds, so each of them
        ' must be at least as long as the name array.
        For i = 0 To UBound(dataAcquisitionAnalogName, 1)
            dataAcquisitionAnalogName(i).nameArray = New Byte(7) {}
            dataAcquisitionAnalogScale(i).calArray = New Byte(3) {}
            dataAcquisitionAnalogOffset(i).calArray = New Byte(3) {}
        Next i

        ' dataAcquisitionFrequencyScale is indexed with the bounds of
        ' dataAcquisitionFrequencyName, so it must be at least as long.
        For i = 0 To UBound(dataAcquisitionFrequencyName, 1)
            dataAcquisitionFrequencyName(i).nameArray = New Byte(7) {}
            dataAcquisitionFrequencyScale(i).calArray = New Byte(3) {}
        Next i
        ' Here the name, scale and offset buffers are fields of a single element, so only one
        ' array's length matters.
        For i = 0 To UBound(dataAcquisitionDataExpander, 1)
            dataAcquisitionDataExpander(i).nameArray = New Byte(7) {}
            dataAcquisitionDataExpander(i).scaleArray = New Byte(3) {}
            dataAcquisitionDataExpander(i).offsetArray = New Byte(3) {}
        Next i


        ' mapFuelCompInit runs after the mapComp arrays above have been sized and filled.
        mapFuelCompInit()
        ' The cam array is indexed with the crank array's bounds, so it must be at least as long.
        For i = 0 To UBound(triggerDiagnosticsArrayCrank, 1)
            triggerDiagnosticsArrayCrank(i) = CByte(0)
            triggerDiagnosticsArrayCam(i) = CByte(0)
        Next
        ResetWindowPositions()

        ' MultDivideFactor and afrMultFactor are indexed with AddSubFactor's bounds, so they must
        ' be at least as long. The add/subtract factors start at 0 and the multiply/divide factors
        ' at 1, the values that leave an operand unchanged.
        For i = 0 To UBound(AddSubFactor, 1)
            AddSubFactor(i) = 0.0#
            MultDivideFactor(i) = 1.0#
            afrMultFactor(i) = 1.0#
        Next i

        frm3DFuelPlot.Visible = False 'hides window again
        ResetRealTimePlot()

        ' On each reset both factor window indexes return to 0, and the data and setup window
        ' titles return to their default text.
        frmFuelFactorsIndex = 0
        frmIgnitionFactorsIndex = 0
        dataWindowLabel = "Engine Data"
        setupWindowLabel = "Setup Engine"
        ResetSystemColors()


        '-------------------------------------------
        ' does not know where to save support file
        myMacAddressNoDashes = ""

        '-------------------------------------------
        hardwareId = 255
        ' setupLables runs last, after hardwareId and every table and setting above have their
        ' defaults.
        setupLables()

    End Sub
End Module
