' Restores engine settings and the fuel, ignition and desired-lambda tables from a saved binary
' stream into the shared arrayData and engineData structures. ReadData_V_3 reads fields strictly
' in stream order, so every value must be consumed to keep later reads aligned, including values
' it then discards. The index argument chooses which map table is kept, or with 0 the whole set.
' versionFlag decides whether trailing blocks are read: some only when it is above 0, more only
' when it is above 1. A single byte compared with &HAA comes before the tables, a &H55, &HAA pair
' closes a full load, and fixFile runs on the way out whatever happened.
Partial Module oldCode

    ''' <summary>
    ''' Returns True unless an exception is raised while reading, or unless a full load (index 0)
    ''' finds the wrong closing marker pair. For index 1, 2 or 3 the closing check is never made, so
    ''' the result is True whenever the reads finish. Index 0 loads everything, 1 keeps only the
    ''' fuel table, 2 only ignition, 3 only desired lambda. Any other value reads and discards all
    ''' three tables. The reader must be positioned at the load-type byte.
    ''' </summary>
    Function ReadData_V_3(ByVal bReader As IO.BinaryReader, ByVal index As Integer, ByVal versionFlag As Byte) As Boolean

        ' Staging buffers are sized from the current axis arrays, so the stream must hold exactly
        ' as many load and rpm breakpoints as are already in memory. They let the file's axes be
        ' compared with the current ones before either is overwritten.
        Dim tempArray1(UBound(arrayData.rpmArray)) As UInt16
        Dim tempArray2(UBound(arrayData.loadArray)) As UInt16

        ' temp1 to temp4 receive values read only to move the stream past unused or padding
        ' fields. Only temp1 and temp2 are ever looked at, and only in the two marker checks.
        Dim temp1 As Byte
        Dim temp2 As Byte
        Dim temp3 As Short
        Dim temp4 As UInt16
        Dim tempValue As Boolean
        ' Stays True only while every axis value read from the stream equals the value already in
        ' memory. A single difference in either axis clears it.
        Dim loadIndex_E_flag As Boolean
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim tempString As String


        Debug.Print("ReadData_V_3")

        ' This is the result flag. Only the catch block or the closing marker check can clear it.
        tempValue = True                                        'set value to ok.

        ' Every read below sits in one Try. A stream that ends early makes BinaryReader throw and
        ' jumps to the Catch, and anything assigned before that point stays in engineData and
        ' arrayData.
        Try
            loadIndex_E_flag = True

            ' These two bytes are stored for every index, including single-table loads, so these
            ' settings follow the file even when only one table is requested.
            engineData.loadType = bReader.ReadByte
            engineData.openTimeRangeType = bReader.ReadByte

            ' Load breakpoints come first in the stream, then rpm breakpoints, each as an unsigned
            ' 16-bit little-endian value. Swapping these two loops would mix the axes.
            For i = 0 To UBound(arrayData.loadArray)
                tempArray2(i) = bReader.ReadUInt16
                If tempArray2(i) <> arrayData.loadArray(i) Then loadIndex_E_flag = False
            Next

            ' A difference in the rpm breakpoints also clears the match flag, so the warning below
            ' covers both axes.
            For i = 0 To UBound(arrayData.rpmArray)
                tempArray1(i) = bReader.ReadUInt16
                If tempArray1(i) <> arrayData.rpmArray(i) Then loadIndex_E_flag = False
            Next

            ' The mismatch warning is shown only for single-table loads, where one table is
            ' replaced but the axes below are replaced for all tables. A full load (index 0)
            ' replaces every table, so it does not warn.
            If index = 3 Or index = 1 Or index = 2 Then     'if loading fuel or ignition or lambda
                If loadIndex_E_flag = False Then            'if data does not match
                    frmMain.myMsgBox("Load or RPM Indices were" & vbNewLine & "different from current.Other tables maybe affected!", myMsgBoxType.Critical)
                End If
            End If

            ' The file's axes replace the current ones unconditionally, for any index and whether
            ' or not they matched. The warning above is the only effect of a mismatch.
            For i = 0 To UBound(arrayData.rpmArray)
                arrayData.rpmArray(i) = tempArray1(i)
            Next

            For i = 0 To UBound(arrayData.loadArray)
                arrayData.loadArray(i) = tempArray2(i)
            Next

            ' Skips 26 bytes (0 To 25) between the axes and the marker byte. The count must match
            ' the stream layout exactly or every later field shifts.
            For i = 0 To 25
                temp1 = bReader.ReadByte                'fill in with garbage data
            Next

            ' A single marker byte is expected to equal &HAA. On a mismatch a message box is
            ' shown, tempValue is left unchanged and reading continues.
            temp1 = bReader.ReadByte

            If temp1 <> &HAA Then
                MsgBox("File Error")
            End If

            ' Each table is (rpmPoints + 1) by (loadPoints + 1) unsigned 16-bit values, read with
            ' the load index varying fastest. For example, rpmPoints = 15 and loadPoints = 11
            ' gives 16 × 12 = 192 values, or 384 bytes. The fuel table is stored for index 0 or 1.
            If index = 0 Or index = 1 Then
                For j = 0 To arrayData.rpmPoints
                    For k = 0 To arrayData.loadPoints
                        arrayData.fuel.raw(j, k) = bReader.ReadUInt16                'scaling takes place no saving
                    Next

                Next
            Else
                ' When the fuel table is not wanted, the same number of values is still read and
                ' thrown away, so the ignition and lambda tables start at the right offset.
                For j = 0 To arrayData.rpmPoints
                    For k = 0 To arrayData.loadPoints
                        temp4 = bReader.ReadUInt16              'dummy data
                    Next

                Next

            End If


            ' The ignition table is kept for index 0 or 2 and has the same shape and read order as
            ' the fuel table.
            If index = 0 Or index = 2 Then
                For j = 0 To arrayData.rpmPoints
                    For k = 0 To arrayData.loadPoints
                        arrayData.ignition.raw(j, k) = bReader.ReadUInt16                'scaling takes place no saving
                    Next

                Next
            Else
                For j = 0 To arrayData.rpmPoints
                    For k = 0 To arrayData.loadPoints
                        temp4 = bReader.ReadUInt16              'dummy data
                    Next

                Next

            End If

            ' The desired lambda table is kept for index 0 or 3. After these three tables a
            ' single-table load reads nothing more and goes straight to fixFile.
            If index = 0 Or index = 3 Then
                For j = 0 To arrayData.rpmPoints
                    For k = 0 To arrayData.loadPoints
                        arrayData.desiredLambda.raw(j, k) = bReader.ReadUInt16                'scaling takes place no saving
                    Next

                Next
            Else
                For j = 0 To arrayData.rpmPoints
                    For k = 0 To arrayData.loadPoints
                        temp4 = bReader.ReadUInt16              'dummy data
                    Next

                Next

            End If


            ' Everything from here to the closing marker is read only for a full load.
            If index = 0 Then
                engineData.systemTempType = bReader.ReadByte
                engineData.systemPressureType = bReader.ReadByte

                engineData.numberOfTachPulsesType = bReader.ReadByte
                engineData.numberOfCylindersType = bReader.ReadByte
                engineData.mapSensorType = bReader.ReadByte
                engineData.tpsSensorType = bReader.ReadByte
                engineData.airTempSensorType = bReader.ReadByte
                engineData.waterTempSensorType = bReader.ReadByte
                engineData.triggerWheelType = bReader.ReadByte
                engineData.triggerSensorType = bReader.ReadByte
                engineData.syncPulsesType = bReader.ReadByte
                engineData.syncSensorType = bReader.ReadByte
                engineData.injectionType = bReader.ReadByte
                engineData.ignitionType = bReader.ReadByte

                ' One byte between the sensor type bytes and the 16-bit settings is skipped.
                temp1 = bReader.ReadByte

                engineData.tpsSensorMaxVolts = bReader.ReadUInt16
                engineData.tpsSensorMinVolts = bReader.ReadUInt16
                engineData.triggerReferenceAngle = bReader.ReadUInt16

                engineData.minOpenTime = bReader.ReadUInt16
                engineData.peakCurrent = bReader.ReadUInt16
                engineData.holdCurrent = bReader.ReadUInt16
                ' fuelAngle is read as signed while its neighbours are unsigned. Either read
                ' consumes two bytes, but the signedness decides how the stored bits are
                ' interpreted.
                engineData.fuelAngle = bReader.ReadInt16


                engineData.primaryRevLimitRpm = bReader.ReadUInt16
                engineData.primaryRevLimitType = bReader.ReadUInt16
                engineData.secondaryRevLimitRpm = bReader.ReadUInt16
                engineData.secondaryRevLimitType = bReader.ReadUInt16
                engineData.fuelEnable = bReader.ReadByte
                engineData.fuelCompAirEnable = bReader.ReadByte
                engineData.fuelCompWaterEnable = bReader.ReadByte
                engineData.fuelCompBatteryEnable = bReader.ReadByte
                engineData.fuelCompStartingEnable = bReader.ReadByte
                engineData.fuelCompAccelEnable = bReader.ReadByte
                engineData.fuelCompDecelEnable = bReader.ReadByte
                engineData.ignitionEnable = bReader.ReadByte
                engineData.ignitionCompAirEnable = bReader.ReadByte
                engineData.ignitionCompWaterEnable = bReader.ReadByte
                engineData.ignitionCompStartingEnable = bReader.ReadByte

                ' Five 16-bit fields are consumed and discarded, and the current settings they are
                ' noted as holding are not touched.
                temp4 = bReader.ReadUInt16                        'wastegate set point Shares with Idle Target RPM
                temp4 = bReader.ReadUInt16                        'Pwm Wastegate Invert Duty (True / False)
                temp4 = bReader.ReadUInt16                        'Spare Rev Limit RPM 2
                temp4 = bReader.ReadUInt16                        'Spare Rev Limit RPM 3
                temp4 = bReader.ReadUInt16                        'Spare Rev Limit Type

                engineData.startingFuelRpm = bReader.ReadUInt16                           'Starting Fuel Rpm

                ' One 16-bit field before the starting ignition angle is skipped.
                temp4 = bReader.ReadUInt16
                engineData.startingIgnitionAngle = bReader.ReadInt16               'Starting Ignition Angle
                engineData.startingIgnitionRpm = bReader.ReadUInt16                           'Starting Ignition Rpm

                ' Five more unsigned 16-bit fields are skipped before the decel values.
                temp4 = bReader.ReadUInt16
                temp4 = bReader.ReadUInt16
                temp4 = bReader.ReadUInt16
                temp4 = bReader.ReadUInt16
                temp4 = bReader.ReadUInt16                        'Exhaust Fpw Power Level
                engineData.decelFuelCompRpm = bReader.ReadUInt16                          'Deacel Rpm Limit
                engineData.decelFuelCompMinTpsPercent = bReader.ReadUInt16                'Decel Tps Limit
                engineData.decelFuelCompRpmDelta = bReader.ReadUInt16                     'Deacel Dtps/Dt

                ' Array lengths from here on come from the arrays already allocated in engineData,
                ' so the stream must carry exactly UBound + 1 entries for each. Resizing any of
                ' these arrays elsewhere changes the layout this method reads.
                For i = 0 To UBound(engineData.chargeTimeArray)
                    engineData.chargeTimeArray(i) = bReader.ReadUInt16
                Next

                For i = 0 To UBound(engineData.batteryFuelCompArray)
                    engineData.batteryFuelCompArray(i) = bReader.ReadUInt16          'batteryFuelComp
                Next


                ' Nine signed 16-bit slots (18 bytes) are skipped.
                For i = 0 To 8
                    temp3 = bReader.ReadInt16            'EMPTY_EMPTY_EMPTY
                Next

                For i = 0 To UBound(engineData.digitalOutputType)
                    engineData.digitalOutputType(i) = bReader.ReadByte
                Next

                ' digitalOutputValues are signed 16-bit values, while the type arrays on either
                ' side are single bytes.
                For i = 0 To UBound(engineData.digitalOutputValues)
                    engineData.digitalOutputValues(i) = bReader.ReadInt16
                Next

                For i = 0 To UBound(engineData.digitalInputType)
                    engineData.digitalInputType(i) = bReader.ReadByte
                Next


                ' extraArray is filled raw here. frmEthernet.decodeExtraArray is called only at
                ' the end of the full load, after every other field is in place.
                For i = 0 To UBound(engineData.extraArray)
                    engineData.extraArray(i) = bReader.ReadByte                        'extraArray    128 bytes
                Next


                engineData.iacEnable = bReader.ReadByte
                engineData.iacPolarity = bReader.ReadByte
                engineData.iacType = bReader.ReadByte
                engineData.iacGainP = bReader.ReadInt16

                ' The slot noted as the integral gain is consumed but not stored here. The
                ' versionFlag > 1 block later reads iacGainI explicitly.
                temp3 = bReader.ReadInt16                   'iacGainI -setting gone

                engineData.iacDesiredPositionStart = bReader.ReadInt16
                engineData.iacDesiredPositionPark = bReader.ReadInt16
                engineData.iacDesiredPositionMin = bReader.ReadInt16
                engineData.iacDesiredPositionMax = bReader.ReadInt16
                engineData.iacIdleRpm0 = bReader.ReadInt16
                engineData.iacIdleRpm1 = bReader.ReadInt16
                engineData.iacRpmStart = bReader.ReadInt16
                engineData.iacTpsPercent = bReader.ReadInt16
                engineData.iacRpmDeadBand = bReader.ReadInt16
                engineData.everOtherRevOpenTime = bReader.ReadUInt16
                engineData.everyOtherRevOpenTimeEnable = bReader.ReadByte
                engineData.peakAndHoldEnable = bReader.ReadByte
                ' dataAcqSaveList is spread over three places in the stream: entries 0 to 3 here,
                ' 4 to 8 after the pwm block, and 9 to 14 only when versionFlag > 0.
                engineData.dataAcqSaveList(0) = bReader.ReadByte
                engineData.dataAcqSaveList(1) = bReader.ReadByte
                engineData.dataAcqSaveList(2) = bReader.ReadByte
                engineData.dataAcqSaveList(3) = bReader.ReadByte
                engineData.iacDesiredPositionManual = bReader.ReadInt16

                engineData.iacMode = bReader.ReadByte
                engineData.modelSpecificSetup = bReader.ReadByte
                engineData.barometerType = bReader.ReadByte
                engineData.barometerChannel = bReader.ReadByte
                engineData.barometerLatch = bReader.ReadByte
                engineData.fuelCompBaroEnable = bReader.ReadByte                        '23  fuelCompBaroEnable
                engineData.ignitionCompBaroEnable = bReader.ReadByte                    '24  ignitionCompBaroEnable
                ' lambdaEnable is read again after the lambda sensor channel, and that later value
                ' is the one kept.
                engineData.lambdaEnable = bReader.ReadByte

                ' Baro fuel compensation values are read unsigned and baro ignition values signed.
                For i = 0 To UBound(engineData.baroFuelCompArray)
                    engineData.baroFuelCompArray(i) = bReader.ReadUInt16                        'BARO FUELCOMP
                Next


                For i = 0 To UBound(engineData.baroIgnCompArray)
                    engineData.baroIgnCompArray(i) = bReader.ReadInt16                      'BARO Ignition Comp
                Next

                ' A second set of fuel, ignition and desired lambda tables follows, in the same
                ' shape and order as the main tables. It is read only on a full load.
                For j = 0 To arrayData.rpmPoints
                    For k = 0 To arrayData.loadPoints
                        arrayData.fuelSwapped(j, k) = bReader.ReadUInt16                'scaling takes place no saving
                    Next

                Next

                For j = 0 To arrayData.rpmPoints
                    For k = 0 To arrayData.loadPoints
                        arrayData.ignitionSwapped(j, k) = bReader.ReadUInt16                'scaling takes place no saving
                    Next

                Next

                For j = 0 To arrayData.rpmPoints
                    For k = 0 To arrayData.loadPoints
                        arrayData.desiredLambdaSwapped(j, k) = bReader.ReadUInt16                'scaling takes place no saving
                    Next

                Next

                engineData.triggerPolarityType = bReader.ReadByte
                engineData.triggerPeakType = bReader.ReadByte
                engineData.syncPolarityType = bReader.ReadByte
                engineData.syncPeakType = bReader.ReadByte
                engineData.lambdaSensorType = bReader.ReadByte
                engineData.lambda1SensorChannel = bReader.ReadByte
                engineData.lambdaEnable = bReader.ReadByte

                engineData.lambdaTransport = bReader.ReadUInt16
                engineData.lambdaResponse = bReader.ReadUInt16
                engineData.lambda1Cal_0V = bReader.ReadUInt16
                engineData.lambda1Cal_5V = bReader.ReadUInt16
                engineData.lambda1Cal_1_Lambda_Volt = bReader.ReadUInt16
                engineData.lambdaMaxStfEvents = bReader.ReadUInt16
                engineData.lambdaMaxStf = bReader.ReadInt16
                engineData.lambdaMaxLtf = bReader.ReadInt16
                engineData.lambdaLtfStep = bReader.ReadInt16
                engineData.lambdaStfStep = bReader.ReadInt16
                engineData.lambdaDeadband = bReader.ReadInt16
                engineData.lambdaMaxPosTpsRate = bReader.ReadInt16
                engineData.lambdaMinTemp = bReader.ReadInt16
                engineData.floodClearEnable = bReader.ReadByte

                engineData.lambdaStartupDelay = bReader.ReadUInt16
                engineData.lambdaStfDeadband = bReader.ReadInt16                'new additions
                engineData.primaryRevLimitDeadband = bReader.ReadUInt16
                engineData.secondaryRevLimitDeadband = bReader.ReadUInt16

                engineData.dataAcqStartChannel = bReader.ReadByte
                engineData.dataAcqStartAndOr = bReader.ReadByte
                engineData.dataAcqStartCondition = bReader.ReadByte
                engineData.dataAcqUpdateCountMax = bReader.ReadByte

                ' There are eight analog channels, each an 8-byte name followed by 8 calibration
                ' bytes. In those 8 bytes, scale and offset bytes alternate (scale 0, offset 0,
                ' scale 1, offset 1 …), giving 8 × 16 = 128 bytes in all. Each name and value is
                ' rebuilt from its byte array right after the bytes are read.
                For j = 0 To 7
                    For k = 0 To 7
                        engineData.analogChannelName(j).nameArray(k) = bReader.ReadByte
                    Next
                    engineData.analogChannelName(j).nameString = ByteArrayToString(engineData.analogChannelName(j).nameArray)

                    For k = 0 To 3
                        engineData.analogChannelScale(j).calArray(k) = bReader.ReadByte
                        engineData.analogChannelOffset(j).calArray(k) = bReader.ReadByte
                    Next
                    engineData.analogChannelScale(j).calValue = ByteArrayToSingle(engineData.analogChannelScale(j).calArray)
                    engineData.analogChannelOffset(j).calValue = ByteArrayToSingle(engineData.analogChannelOffset(j).calArray)
                Next

                ' One enable byte is followed by four frequency channels, each an 8-byte name plus
                ' 4 scale bytes with no offset: 4 × 12 = 48 bytes.
                engineData.frequencyChannelEnable = bReader.ReadByte
                For j = 0 To 3
                    For k = 0 To 7
                        engineData.frequencyChannelName(j).nameArray(k) = bReader.ReadByte
                    Next
                    engineData.frequencyChannelName(j).nameString = ByteArrayToString(engineData.frequencyChannelName(j).nameArray)

                    For k = 0 To 3
                        engineData.frequencyChannelScale(j).calArray(k) = bReader.ReadByte
                    Next
                    engineData.frequencyChannelScale(j).calValue = ByteArrayToSingle(engineData.frequencyChannelScale(j).calArray)
                Next

                ' Sensor bounds are read in pairs, lower first and then upper, for each of five
                ' sensors.
                engineData.tpsSensorLowerBounds = bReader.ReadInt16
                engineData.tpsSensorUpperBounds = bReader.ReadInt16
                engineData.airTempLowerBounds = bReader.ReadInt16
                engineData.airTempUpperBounds = bReader.ReadInt16
                engineData.waterTempLowerBounds = bReader.ReadInt16
                engineData.waterTempUpperBounds = bReader.ReadInt16
                engineData.mapSensorLowerBounds = bReader.ReadInt16
                engineData.mapSensorUpperBounds = bReader.ReadInt16
                engineData.barometerLowerBounds = bReader.ReadInt16
                engineData.barometerUpperBounds = bReader.ReadInt16
                engineData.peakAndHoldAdaptiveEnable = bReader.ReadByte
                ' Peak and hold values are interleaved per index (delay, duty, flyback): 8 × 3
                ' unsigned 16-bit values = 48 bytes.
                For j = 0 To 7
                    engineData.peakAndHoldDelay(j) = bReader.ReadUInt16                'scaling takes place no saving
                    engineData.peakAndHoldDuty(j) = bReader.ReadUInt16
                    engineData.peakAndHoldFlyback(j) = bReader.ReadUInt16
                Next

                engineData.basicModeEnable = bReader.ReadByte
                engineData.basicModeRevLimitBump = bReader.ReadByte
                ' Basic mode fuel and ignition entries alternate for three indexes.
                For j = 0 To 2
                    engineData.basicModeFuelArray(j) = bReader.ReadInt16
                    engineData.basicModeIgnitionArray(j) = bReader.ReadInt16
                Next

                engineData.stagedEnable = bReader.ReadByte
                engineData.stagedLoadIndex = bReader.ReadByte
                engineData.stagedRpmIndex = bReader.ReadByte


                engineData.boostRevLimitType = bReader.ReadUInt16
                engineData.boostRevLimitMap = bReader.ReadUInt16
                engineData.boostRevLimitDeadband = bReader.ReadUInt16

                engineData.fastInterruptType = bReader.ReadByte
                ' A single unused byte sits between the interrupt type and the two pwm frequency
                ' indexes.
                temp1 = bReader.ReadByte            'empty byte
                engineData.pwmFrequencyIndexA = bReader.ReadByte
                engineData.pwmFrequencyIndexB = bReader.ReadByte

                ' Each pwm entry is three type bytes, then x and y breakpoints interleaved as
                ' signed 16-bit pairs for the length of xArray, then its two-dimensional byte
                ' table row by row. yArray must be at least as long as xArray, or the loop throws
                ' and the catch path runs. The index parameter is taken over as the loop variable;
                ' it is not used again after this, and j carries the same value.
                For index = 0 To UBound(engineData.pwm)
                    j = index
                    engineData.pwm(j).enable = bReader.ReadByte
                    engineData.pwm(j).xType = bReader.ReadByte
                    engineData.pwm(j).yType = bReader.ReadByte
                    For k = 0 To UBound(engineData.pwm(j).xArray)
                        engineData.pwm(j).xArray(k) = bReader.ReadInt16
                        engineData.pwm(j).yArray(k) = bReader.ReadInt16
                    Next

                    For k = 0 To UBound(engineData.pwm(j).array, 1)
                        For p As Integer = 0 To UBound(engineData.pwm(j).array, 2)
                            engineData.pwm(j).array(k, p) = bReader.ReadByte
                        Next
                    Next

                Next

                engineData.dataAcqSaveList(4) = bReader.ReadByte
                engineData.dataAcqSaveList(5) = bReader.ReadByte
                engineData.dataAcqSaveList(6) = bReader.ReadByte
                engineData.dataAcqSaveList(7) = bReader.ReadByte
                engineData.dataAcqSaveList(8) = bReader.ReadByte

                engineData.engineType = bReader.ReadByte
                engineData.modelConfig = bReader.ReadByte


                ' Each comp entry holds load breakpoints, then temperature breakpoints, then its
                ' two-dimensional signed table row by row, all sized by the arrays already
                ' allocated.
                For j = 0 To UBound(engineData.comp)
                    For k = 0 To UBound(engineData.comp(j).loadArray)
                        engineData.comp(j).loadArray(k) = bReader.ReadInt16
                    Next
                    For k = 0 To UBound(engineData.comp(j).tempArray)
                        engineData.comp(j).tempArray(k) = bReader.ReadInt16
                    Next
                    For k = 0 To UBound(engineData.comp(j).array, 1)
                        For p As Integer = 0 To UBound(engineData.comp(j).array, 2)
                            engineData.comp(j).array(k, p) = bReader.ReadInt16
                        Next
                    Next
                Next


                For j = 0 To UBound(engineData.fuelAngleArray)
                    engineData.fuelAngleArray(j) = bReader.ReadInt16                    'fuel angle compensation array
                Next

                ' The reserve slots are stored into engineData rather than skipped. Their lengths
                ' are fixed by the allocated arrays: UIextraS is read unsigned and SIextraS
                ' signed.
                For j = 0 To UBound(engineData.UIextraS)                ' read dummy data for UI stuff
                    engineData.UIextraS(j) = bReader.ReadUInt16                    ' this is for adding on to code without harm to saved files
                Next

                For j = 0 To UBound(engineData.SIextraS)                ' read dummy data for System stuff
                    engineData.SIextraS(j) = bReader.ReadInt16                      ' this is for adding on to code without harm to saved files
                Next


                engineData.user1TempSensorType = bReader.ReadByte                  ' added in v3 system, needs to be passed through 
                engineData.user2TempSensorType = bReader.ReadByte
                ' This is the temperature sensor resistance table: 4 rows × 3 columns of unsigned
                ' 16-bit values (24 bytes), read row by row.
                For i = 0 To 3
                    For j = 0 To 2
                        engineData.tempSensorResistance(i, j) = bReader.ReadUInt16                ' read in the temperature sensore dual entry table
                    Next
                Next

                ' There are four analog cut entries, each a channel byte, a type byte and two
                ' signed cut points: 6 bytes each, 24 in total.
                For i = 0 To 3
                    engineData.analogCutChannel(i) = bReader.ReadByte
                    engineData.analogCutType(i) = bReader.ReadByte
                    For j = 0 To 1
                        engineData.analogCutPoints(i, j) = bReader.ReadInt16    'read in two cut points
                    Next
                Next

                engineData.userTempEnable = bReader.ReadByte
                engineData.mapSensorUpperCal = bReader.ReadInt16              ' read in the upper and lower sensor calibration values
                engineData.mapSensorLowerCal = bReader.ReadInt16
                engineData.barometerUpperCal = bReader.ReadInt16
                engineData.barometerLowerCal = bReader.ReadInt16

                ' Ignition angle limits are read max first, then min; swapping the two reads would
                ' invert the limits.
                engineData.ignitionAngleMax = bReader.ReadInt16              ' read the new min and max ignition angle limits
                engineData.ignitionAngleMin = bReader.ReadInt16

                engineData.dataAcqStartValue = bReader.ReadInt16          ' read the tigger value for data acquisition
                engineData.dataAcqStartGreaterLess = bReader.ReadByte              ' read greater less flag

                ' In the traction control block, the channel and pulse arrays are read element by
                ' element, so their counts of 4 and 2 are fixed by this code rather than by the
                ' array sizes.
                engineData.tcType = bReader.ReadByte                    ' read the traction control input variables
                engineData.tcEnable = bReader.ReadByte
                engineData.tcChannel(0) = bReader.ReadByte
                engineData.tcChannel(1) = bReader.ReadByte
                engineData.tcChannel(2) = bReader.ReadByte
                engineData.tcChannel(3) = bReader.ReadByte
                engineData.tcPulses(0) = bReader.ReadByte
                engineData.tcPulses(1) = bReader.ReadByte
                engineData.tcDistance(0) = bReader.ReadUInt16
                engineData.tcDistance(1) = bReader.ReadUInt16
                engineData.tcAverageFactor(0) = bReader.ReadByte
                engineData.tcAverageFactor(1) = bReader.ReadByte
                engineData.tcDesiredValue = bReader.ReadInt16
                engineData.tcMaxIgnitionReduction = bReader.ReadInt16
                engineData.tcMaxIgnitionCutPercent = bReader.ReadInt16
                engineData.tcGainP = bReader.ReadInt16
                engineData.tcGainI = bReader.ReadInt16
                engineData.tcCutGainP = bReader.ReadInt16
                engineData.tcCutGainI = bReader.ReadInt16


                ' One unused byte is skipped before the cylinder tooth numbers.
                temp1 = bReader.ReadByte                    ' read in cylinder input number       empty value

                ' Eight cylinder tooth bytes come first, then eight offset angle bytes. Each
                ' offset is a single byte, so it is 0 to 255 as read.
                engineData.cylinderTooth(0) = bReader.ReadByte                       'read in the cyclinder tooth number
                engineData.cylinderTooth(1) = bReader.ReadByte
                engineData.cylinderTooth(2) = bReader.ReadByte
                engineData.cylinderTooth(3) = bReader.ReadByte
                engineData.cylinderTooth(4) = bReader.ReadByte
                engineData.cylinderTooth(5) = bReader.ReadByte
                engineData.cylinderTooth(6) = bReader.ReadByte
                engineData.cylinderTooth(7) = bReader.ReadByte
                engineData.cylinderOffsetAngle(0) = bReader.ReadByte             ' read in the offset angles for each cylinder
                engineData.cylinderOffsetAngle(1) = bReader.ReadByte
                engineData.cylinderOffsetAngle(2) = bReader.ReadByte
                engineData.cylinderOffsetAngle(3) = bReader.ReadByte
                engineData.cylinderOffsetAngle(4) = bReader.ReadByte
                engineData.cylinderOffsetAngle(5) = bReader.ReadByte
                engineData.cylinderOffsetAngle(6) = bReader.ReadByte
                engineData.cylinderOffsetAngle(7) = bReader.ReadByte

                engineData.lambda1UpperBounds = bReader.ReadInt16    ' read the lambda min and max range for rescale
                engineData.lambda1LowerBounds = bReader.ReadInt16

                engineData.syncTooth = bReader.ReadByte

                ' Six sensor filter types are followed by eight analog channel filter bytes, one
                ' for each analog channel read earlier.
                engineData.airTempFilterType = bReader.ReadByte
                engineData.waterTempFilterType = bReader.ReadByte
                engineData.mapFilterType = bReader.ReadByte
                engineData.tpsFilterType = bReader.ReadByte
                engineData.baroFilterType = bReader.ReadByte
                engineData.lambda1FilterType = bReader.ReadByte

                engineData.analogChannelFilter(0) = bReader.ReadByte
                engineData.analogChannelFilter(1) = bReader.ReadByte
                engineData.analogChannelFilter(2) = bReader.ReadByte
                engineData.analogChannelFilter(3) = bReader.ReadByte
                engineData.analogChannelFilter(4) = bReader.ReadByte
                engineData.analogChannelFilter(5) = bReader.ReadByte
                engineData.analogChannelFilter(6) = bReader.ReadByte
                engineData.analogChannelFilter(7) = bReader.ReadByte

                engineData.fuelCompMapEnable = bReader.ReadByte
                engineData.ignitionCompMapEnable = bReader.ReadByte

                ' Map compensation arrays are interleaved per breakpoint (map, fuel, ignition),
                ' and all three use the length of mapCompMapArray. The fuel and ignition arrays
                ' must therefore be at least that long.
                For j = 0 To UBound(engineData.mapCompMapArray)
                    engineData.mapCompMapArray(j) = bReader.ReadInt16                   ' B1
                    engineData.mapCompFuelArray(j) = bReader.ReadInt16                  ' FUEL
                    engineData.mapCompIgnitionArray(j) = bReader.ReadInt16              ' IGNITION
                Next

                For j = 0 To UBound(engineData.digitalInputFixedAdvance)
                    engineData.digitalInputFixedAdvance(j) = bReader.ReadInt16              ' read the new digital Input fixed advance values array
                Next

                engineData.lambdaMinRpm = bReader.ReadInt16                     ' read in Lambda correction ranges
                engineData.lambdaMaxRpm = bReader.ReadInt16
                engineData.lambdaMinLoad = bReader.ReadInt16
                engineData.lambdaMaxLoad = bReader.ReadInt16

                ' Each user parameter entry is three bytes, then typeArray and channelArray
                ' interleaved for the length of typeArray.
                For j = 0 To UBound(engineData.user)
                    engineData.user(j).enable = bReader.ReadByte                 ' read in User parameters
                    engineData.user(j).type = bReader.ReadByte
                    engineData.user(j).channel = bReader.ReadByte
                    For k = 0 To UBound(engineData.user(j).typeArray)
                        engineData.user(j).typeArray(k) = bReader.ReadInt16
                        engineData.user(j).channelArray(k) = bReader.ReadInt16
                    Next

                Next

                engineData.smartCoilEnable = bReader.ReadByte      ' read in smart coil parameter on 1.3S versions first value
                engineData.infoLightEnable1 = bReader.ReadByte         ' read in Information light enable parameter
                engineData.infoLightEnable2 = bReader.ReadByte         ' read in Information light enable parameter
                engineData.cylinderCompFuelType = bReader.ReadByte     ' read in fuel comp input channel for cylinder comp

                For j = 0 To UBound(engineData.cylinderCompFuelInputArray)
                    engineData.cylinderCompFuelInputArray(j) = bReader.ReadInt16      ' read in the fuel cylinder comp input array
                Next

                ' The fuel cylinder compensation values form a two-dimensional signed table, read
                ' row by row with dimensions taken from the allocated array.
                For j = 0 To UBound(engineData.cylinderCompFuelValueArray, 1)
                    For k = 0 To UBound(engineData.cylinderCompFuelValueArray, 2)
                        engineData.cylinderCompFuelValueArray(j, k) = bReader.ReadInt16       ' read in the fuel cyl comp Value array
                    Next
                Next

                ' iacRpmBump is filled here and again in the versionFlag > 1 block. With such a
                ' stream the later values replace these.
                For j = 0 To UBound(engineData.iacRpmBump)
                    engineData.iacRpmBump(j) = bReader.ReadInt16        ' add on v3 code  IAC RPM BUMP Sets
                Next

                engineData.cylinderCompFuelEnable = bReader.ReadByte       ' read in cylinder comp fuel enable
                engineData.frequencyChannelFilter(0) = bReader.ReadByte
                engineData.frequencyChannelFilter(1) = bReader.ReadByte
                engineData.frequencyChannelFilter(2) = bReader.ReadByte
                engineData.frequencyChannelFilter(3) = bReader.ReadByte
                engineData.iacRpmFilterType = bReader.ReadByte             ' read in iac Rpm filter type
                engineData.tcMinTps = bReader.ReadInt16                ' traction control min tps to become active
                engineData.tcMinNonDrivenSpeed = bReader.ReadUInt16    ' traction control min non driven speed to become active


                ' The tc desired block is stored as its xType and yType bytes, the two-dimensional
                ' table, the x axis and the y axis, then 84 unused bytes (0 To 83).
                engineData.tcDesiredArray.xType = bReader.ReadByte           'read in tcDesired Array type
                engineData.tcDesiredArray.yType = bReader.ReadByte

                For j = 0 To UBound(engineData.tcDesiredArray.array, 1)
                    For k = 0 To UBound(engineData.tcDesiredArray.array, 2)
                        engineData.tcDesiredArray.array(j, k) = bReader.ReadInt16
                    Next
                Next

                For j = 0 To UBound(engineData.tcDesiredArray.xArray)
                    engineData.tcDesiredArray.xArray(j) = bReader.ReadInt16              'read in the traction control desired arrays
                Next
                For j = 0 To UBound(engineData.tcDesiredArray.yArray)
                    engineData.tcDesiredArray.yArray(j) = bReader.ReadInt16
                Next

                For j = 0 To 83                  ' read the remainder of tcDesiredArray
                    temp1 = bReader.ReadByte
                Next

                ' When versionFlag > 0 the layout continues with named digital inputs and outputs
                ' and further lambda, iac and tc settings. With versionFlag 0 the stream goes
                ' straight to the closing marker.
                If versionFlag > 0 Then                 ' if new rev 1.3X software then do the new things
                    For j = 0 To UBound(engineData.digitalInputName)
                        For k = 0 To UBound(engineData.digitalInputName(j).nameArray)
                            engineData.digitalInputName(j).nameArray(k) = bReader.ReadByte
                        Next
                        engineData.digitalInputName(j).nameString = ByteArrayToString(engineData.digitalInputName(j).nameArray)
                    Next

                    For j = 0 To UBound(engineData.digitalOutputName)
                        For k = 0 To UBound(engineData.digitalOutputName(j).nameArray)
                            engineData.digitalOutputName(j).nameArray(k) = bReader.ReadByte
                        Next
                        engineData.digitalOutputName(j).nameString = ByteArrayToString(engineData.digitalOutputName(j).nameArray)
                    Next

                    ' The two stoich ratios are read as unsigned 16-bit values.
                    engineData.lambdaDisplayType = bReader.ReadByte                          ' read the new Lambda display type
                    engineData.lambdaPrimaryStochRatio = bReader.ReadUInt16                          ' read the Lambda stoich ratios
                    engineData.lambdaSecondaryStochRatio = bReader.ReadUInt16
                    engineData.digitalInputDirection = bReader.ReadByte                     'read the digital Input direction flag
                    engineData.iacUpdateRate = bReader.ReadUInt16                           'read the iac Update Rate value
                    engineData.iacStartTime = bReader.ReadUInt16                          'new 1.4 system
                    engineData.tcFilterType(0) = bReader.ReadByte                           'read the tc input filter values
                    engineData.tcFilterType(1) = bReader.ReadByte
                    engineData.tcFilterType(2) = bReader.ReadByte
                    engineData.tcFilterType(3) = bReader.ReadByte
                    ' Ten test light flags of one byte each are followed by one unused 16-bit
                    ' slot.
                    For j = 0 To 9
                        engineData.digitalOutputTestLightFlag(j) = bReader.ReadByte         'read in Digital output test light flags
                    Next

                    temp4 = bReader.ReadUInt16           'empty_empty

                    ' This continues the save list from index 9 to 14: six bytes after the nine
                    ' stored earlier.
                    For j = 9 To 14                                                     'read the next 6 Data Acq save List values
                        engineData.dataAcqSaveList(j) = bReader.ReadByte
                    Next

                    ' Skips 229 bytes (0 To 228) that close the versionFlag > 0 block.
                    For j = 0 To 228                'read the remainder interpooltable
                        temp1 = bReader.ReadByte
                    Next

                    ' When versionFlag > 1 the stream adds data expander entries and a full block
                    ' of IAC, starting fuel, starting ignition, accel and cylinder ignition
                    ' settings. Several of these fields were already set earlier (for example
                    ' iacEnable, iacType, iacRpmBump and startingFuelRpm), and these later reads
                    ' overwrite them.
                    If versionFlag > 1 Then
                        engineData.dataExpanderMode = bReader.ReadByte                          'can be used to set number of data Expansion Modules
                        ' For each expander entry all three byte arrays are read before any
                        ' conversion, in the order name, offset, scale. dataExpander is filled
                        ' directly rather than through engineData.
                        For j = 0 To UBound(dataExpander)
                            For k = 0 To UBound(dataExpander(j).nameArray)
                                dataExpander(j).nameArray(k) = bReader.ReadByte
                            Next
                            For k = 0 To UBound(dataExpander(j).offsetArray)
                                dataExpander(j).offsetArray(k) = bReader.ReadByte
                            Next
                            For k = 0 To UBound(dataExpander(j).scaleArray)
                                dataExpander(j).scaleArray(k) = bReader.ReadByte
                            Next
                            dataExpander(j).nameString = ByteArrayToString(dataExpander(j).nameArray)
                            dataExpander(j).offsetValue = ByteArrayToSingle(dataExpander(j).offsetArray)
                            dataExpander(j).scaleValue = ByteArrayToSingle(dataExpander(j).scaleArray)

                        Next

                        ' IAC settings read here replace the values set earlier in the stream.
                        ' iacGainI, skipped earlier, is now stored.
                        engineData.iacEnable = bReader.ReadByte                 ' add on the iac parameters
                        engineData.iacPolarity = bReader.ReadByte
                        engineData.iacType = bReader.ReadByte
                        engineData.iacGainP = bReader.ReadInt16
                        engineData.iacGainI = bReader.ReadInt16
                        engineData.iacGainD = bReader.ReadInt16
                        engineData.iacRpmDeadBand = bReader.ReadInt16
                        engineData.iacMaxRpm = bReader.ReadInt16
                        engineData.iacMaxLoad = bReader.ReadInt16
                        engineData.iacRpmStart = bReader.ReadInt16
                        engineData.iacMinPosition = bReader.ReadInt16
                        engineData.iacMaxPosition = bReader.ReadInt16
                        engineData.iacStepRateType = bReader.ReadByte
                        engineData.iacPowerLevelType = bReader.ReadByte
                        engineData.iacRpmFilterType = bReader.ReadByte
                        engineData.iacLoadType = bReader.ReadByte
                        engineData.iacTempType = bReader.ReadByte
                        engineData.iacTpsPercent = bReader.ReadInt16
                        engineData.iacStartTime = bReader.ReadUInt16
                        engineData.iacUpdateRate = bReader.ReadUInt16
                        engineData.iacDesiredPositionManual = bReader.ReadInt16
                        engineData.iacMode = bReader.ReadByte                         'add on the current IAC mode
                        engineData.iacIgnCompEnable = bReader.ReadByte                 ' add on the iac Ignition Compensation
                        For j = 0 To UBound(engineData.iacLoadArray)
                            engineData.iacLoadArray(j) = bReader.ReadInt16                    ' read iac Load index
                        Next

                        For j = 0 To UBound(engineData.iacTempArray)
                            engineData.iacTempArray(j) = bReader.ReadInt16                    'read iac temp index
                        Next

                        ' The iac park table is single bytes, read row by row.
                        For j = 0 To UBound(engineData.iacParkArray, 1)
                            For k = 0 To UBound(engineData.iacParkArray, 2)
                                engineData.iacParkArray(j, k) = bReader.ReadByte                    'read in the iac Park array
                            Next
                        Next

                        For j = 0 To UBound(engineData.iacTargetRpmArray)
                            engineData.iacTargetRpmArray(j) = bReader.ReadInt16                    'read iac Target Rpm
                        Next

                        For j = 0 To UBound(engineData.iacStartPositionArray)
                            engineData.iacStartPositionArray(j) = bReader.ReadByte                    'read iac Start Position
                        Next

                        For j = 0 To UBound(engineData.iacTargetPositionArray)
                            engineData.iacTargetPositionArray(j) = bReader.ReadByte                    'read iac Target Position
                        Next

                        For j = 0 To UBound(engineData.iacIgnCompArray)
                            engineData.iacIgnCompArray(j) = bReader.ReadInt16                    'read iac ignition Compensation
                        Next

                        For j = 0 To UBound(engineData.iacIgnTargetErrorArray)
                            engineData.iacIgnTargetErrorArray(j) = bReader.ReadInt16                    'read iac ignition Target Error Array
                        Next

                        For j = 0 To UBound(engineData.iacRpmBump)
                            engineData.iacRpmBump(j) = bReader.ReadInt16                    'read iac Rpm Bump Table
                        Next

                        ' In the starting fuel block, two unsigned 16-bit slots between the rpm
                        ' and the temperature type are discarded.
                        engineData.fuelCompStartingEnable = bReader.ReadByte           ' starting fuel stuff
                        engineData.startingFuelRpm = bReader.ReadUInt16
                        temp4 = bReader.ReadUInt16
                        temp4 = bReader.ReadUInt16
                        engineData.startingFuelTempType = bReader.ReadByte
                        For j = 0 To UBound(engineData.startingFuelTempArray)
                            engineData.startingFuelTempArray(j) = bReader.ReadInt16
                        Next

                        For j = 0 To UBound(engineData.startingFuelBeforeArray, 1)
                            For k = 0 To UBound(engineData.startingFuelBeforeArray, 2)
                                engineData.startingFuelBeforeArray(j, k) = bReader.ReadInt16
                            Next
                        Next

                        For j = 0 To UBound(engineData.startingFuelAfterArray)
                            engineData.startingFuelAfterArray(j) = bReader.ReadInt16
                        Next

                        For j = 0 To UBound(engineData.startingFuelDelayArray)
                            engineData.startingFuelDelayArray(j) = bReader.ReadInt16
                        Next

                        For j = 0 To UBound(engineData.startingFuelDecayArray)
                            engineData.startingFuelDecayArray(j) = bReader.ReadInt16
                        Next


                        For j = 0 To UBound(engineData.startingFuelTimeArray)
                            engineData.startingFuelTimeArray(j) = bReader.ReadUInt16
                        Next

                        engineData.ignitionCompStartingEnable = bReader.ReadByte        ' starting ignition stuff
                        engineData.startingIgnitionRpm = bReader.ReadUInt16
                        engineData.startingIgnitionAngle = bReader.ReadInt16
                        engineData.accelType = bReader.ReadByte
                        engineData.accelTempType = bReader.ReadByte
                        ' Ten accel arrays are interleaved per index, all sized by accelBaseArray.
                        ' With 8 entries, for example, that is 8 × 10 signed 16-bit values = 160
                        ' bytes, so every one of the ten arrays must be at least as long as
                        ' accelBaseArray.
                        For j = 0 To UBound(engineData.accelBaseArray)
                            engineData.accelBaseArray(j) = bReader.ReadInt16
                            engineData.accelRateArray(j) = bReader.ReadInt16
                            engineData.accelTimeArray(j) = bReader.ReadInt16
                            engineData.accelTimeRpmArray(j) = bReader.ReadInt16
                            engineData.accelLoadArray(j) = bReader.ReadInt16
                            engineData.accelLoadCompArray(j) = bReader.ReadInt16
                            engineData.accelRpmArray(j) = bReader.ReadInt16
                            engineData.accelRpmCompArray(j) = bReader.ReadInt16
                            engineData.accelTempArray(j) = bReader.ReadInt16
                            engineData.accelTempCompArray(j) = bReader.ReadInt16
                        Next

                        engineData.triggerFilterType = bReader.ReadByte               ' new 1.4 stuff
                        engineData.cylinderCompIgnitionType = bReader.ReadByte
                        engineData.cylinderCompIgnitionEnable = bReader.ReadByte
                        For j = 0 To UBound(engineData.cylinderCompIgnitionInputArray)
                            engineData.cylinderCompIgnitionInputArray(j) = bReader.ReadInt16
                        Next

                        ' The cylinder ignition compensation values are a two-dimensional signed
                        ' table read row by row.
                        For j = 0 To UBound(engineData.cylinderCompIgnitionValueArray, 1)
                            For k = 0 To UBound(engineData.cylinderCompIgnitionValueArray, 2)
                                engineData.cylinderCompIgnitionValueArray(j, k) = bReader.ReadInt16
                            Next
                        Next

                        engineData.missingToothSensitivityType = bReader.ReadByte
                        For j = 0 To UBound(engineData.startingFuelPrimingPulseArray)
                            engineData.startingFuelPrimingPulseArray(j) = bReader.ReadUInt16
                        Next
                        engineData.accelDecelTimePercent = bReader.ReadByte

                        ' Skips 238 bytes (0 To 237) that close the versionFlag > 1 block.
                        For j = 0 To 237               'read the remainder  interpoolTable
                            temp1 = bReader.ReadByte
                        Next
                    End If
                End If

                ' For the closing marker pair, the first byte must be &H55 and the second &HAA.
                ' Both bytes are always read, and a mismatch makes the method return False while
                ' keeping every value already stored.
                temp1 = bReader.ReadByte
                temp2 = bReader.ReadByte                      'used to show complete set of parameters

                If temp1 = &H55 And temp2 = &HAA Then        'did we get the right value in the stream ?
                    tempValue = True                        'yes
                Else
                    tempValue = False
                End If

                ' This runs on every full load once the closing marker has been read, whether the
                ' marker matched or not.
                frmEthernet.decodeExtraArray()

            End If
        Catch
            ' The Catch is reached on any exception from the reads or assignments above, for
            ' example a stream that ends early or an array too short for an interleaved loop.
            ' Fields assigned before the failure are not rolled back.
            tempString = "An error has occured while reading your file." & vbNewLine &
            "Please resave the file and try to load it again."
            frmMain.myMsgBox(tempString, myMsgBoxType.Critical)
            tempValue = False
        End Try

        ' fixFile runs after both the normal and the failure path, for every index, with the same
        ' versionFlag that chose the layout.
        fixFile(versionFlag)


        ' The result reflects only the exception path and, for a full load, the closing marker
        ' pair; the earlier &HAA byte check never changes it.
        Return tempValue

    End Function


End Module
