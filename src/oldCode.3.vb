Partial Module oldCode

    ''' <summary>
    ''' Reads one tuning file from the reader's current position. index selects what is kept: 0
    ''' loads all three tables and the whole engine setup, 1 only the fuel table, 2 only ignition, 3
    ''' only desired lambda. Returns False when an exception is caught, when the marker after the
    ''' padding block is wrong or, for index 0, when the closing marker is wrong.
    ''' </summary>
    Public Function ReadData_V_2(ByVal bReader As System.IO.BinaryReader, ByVal index As Integer, ByVal versionFlag As Byte) As Boolean
        Dim i, j As Integer, myByte, myByte2 As Byte
        Dim k, myByteX, myByteY, comp2DNumber As Integer
        Dim myShort As UInt16
        ' Both buffers are sized from the breakpoint arrays in memory, so the file is expected to
        ' hold exactly that many breakpoints; a file with a different count would shift every
        ' later read by the difference.
        Dim loadArrayRead(UBound(frmGlobal.arrayData.loadArray)) As Object
        Dim rpmArrayRead(UBound(frmGlobal.arrayData.rpmArray)) As Object
        Dim tmpShort As Int16
        Dim errorMessages As String
        Dim loadIndexMatch As Boolean
        Dim test As myMsgBoxAnswer
        ' Starts True and is changed in only two places: the closing marker check on the full-load
        ' path and the Catch block.
        Dim goodFile As Boolean = True
        Try
            'note that we're going to depreciate the first two rows of all data from here on.
            'out MIC maps are all 20x20, we were going to support smaller tables, but supporting 15x15
            'and 20x20 would make sorting data and switching a table from open <->closed loop more challenging.
            loadIndexMatch = True
            ' These two bytes open the file and are stored for every index, including partial
            ' loads.
            engineData.loadType = bReader.ReadByte
            engineData.openTimeRangeType = bReader.ReadByte
            'read the loads, eventually these will not be checked against current.
            'the extra cells will be 0's
            For i = 0 To UBound(frmGlobal.arrayData.loadArray)
                ' Each breakpoint takes 2 bytes, with UBound+1 values in all. A mismatch only
                ' clears loadIndexMatch, and reading goes on, so the breakpoints are always
                ' consumed in full.
                loadArrayRead(i) = bReader.ReadUInt16
                If loadArrayRead(i) <> frmGlobal.arrayData.loadArray(i) Then
                    loadIndexMatch = False
                End If
            Next
            'read the RPM indicies, eventually these will not be checked against current.
            'extra cells will be 0's
            For i = 0 To UBound(frmGlobal.arrayData.rpmArray)
                rpmArrayRead(i) = bReader.ReadUInt16
                If rpmArrayRead(i) <> frmGlobal.arrayData.rpmArray(i) Then
                    loadIndexMatch = False
                End If
            Next
            ' The warning is only for partial loads. There, a single table comes from the file but
            ' the axes are still replaced below, so the tables kept in memory now sit on the new
            ' breakpoints. A full load brings all the tables with the axes, so it shows no
            ' warning.
            If index = 3 Or index = 1 Or index = 2 Then
                'if an index is mismatched
                If Not loadIndexMatch Then
                    'warn the user
                    test = frmMain.myMsgBox("Load or RPM Indices were" & vbCrLf & "different from current.Other tables maybe affected!", myMsgBoxType.Critical)
                End If
            End If
            'write the indexes
            For i = 0 To UBound(frmGlobal.arrayData.rpmArray) 'copy the first elements to equilibrium
                ' The file's breakpoints overwrite the current ones for every index, not only
                ' index 0. For example, with index 1, a file whose first RPM breakpoint differs
                ' still moves the ignition and lambda tables onto that new axis.
                frmGlobal.arrayData.rpmArray(i) = rpmArrayRead(i)
            Next
            ' Runs for the same reason as the RPM copy above; the load axis is replaced whether or
            ' not it matched.
            For i = 0 To UBound(frmGlobal.arrayData.loadArray) 'copy the first elements to equilibrium
                frmGlobal.arrayData.loadArray(i) = loadArrayRead(i)
            Next
            'read the gapper 25 bytes that were there from the old days
            'eventually we might use some of these bytes at the beginning of
            'each different type of table. For now this will be a fixed length
            For i = 0 To 25
                ' The loop runs from 0 to 25 inclusive, so 26 bytes are discarded here before the
                ' marker byte.
                myByte = bReader.ReadByte
            Next
            'check for 170 gap now
            myByte = bReader.ReadByte
            ' A wrong marker here shows a message and stops reading before any table is loaded,
            ' returning False.
            If Not (myByte = 170) Then
                ' By this point loadType, openTimeRangeType and both breakpoint arrays have
                ' already been replaced, and they are not restored when this check fails.
                MsgBox("File Error")
                Return False
            End If
            'now read the tables, its possible that some could be missing, but we will assume not for now:
            'fuel table
            If index = 0 Or index = 1 Then
                ' Both bounds are inclusive, so each table holds (rpmPoints+1)*(loadPoints+1)
                ' UInt16 values, stored with the RPM row outer and the load column inner. For
                ' example, bounds of 19 and 19 give 400 cells, which is 800 bytes.
                For i = 0 To arrayData.rpmPoints
                    For j = 0 To arrayData.loadPoints
                        arrayData.fuel.raw(i, j) = bReader.ReadUInt16
                    Next
                Next
            Else
                ' An unwanted table is read and thrown away so that the next table starts at the
                ' right offset.
                For i = 0 To arrayData.rpmPoints
                    For j = 0 To arrayData.loadPoints
                        myShort = bReader.ReadUInt16
                    Next
                Next
            End If
            'ignition table
            If index = 0 Or index = 2 Then
                ' The ignition table has the same size and order as the fuel table, and it is
                ' stored only for a full load or index 2.
                For i = 0 To arrayData.rpmPoints
                    For j = 0 To arrayData.loadPoints
                        arrayData.ignition.raw(i, j) = bReader.ReadUInt16
                    Next
                Next
            Else
                ' This skip must consume exactly as many bytes as the stored case does, or the
                ' lambda table would be read from the wrong place.
                For i = 0 To arrayData.rpmPoints
                    For j = 0 To arrayData.loadPoints
                        myShort = bReader.ReadUInt16
                    Next
                Next
            End If
            'desired lambda table
            If index = 0 Or index = 3 Then
                ' The desired lambda table is the last of the three; it is stored only for a full
                ' load or index 3.
                For i = 0 To arrayData.rpmPoints
                    For j = 0 To arrayData.loadPoints
                        arrayData.desiredLambda.raw(i, j) = bReader.ReadUInt16
                    Next
                Next
            Else
                ' On a partial load this is the last read, and the rest of the file stays unread.
                For i = 0 To arrayData.rpmPoints
                    For j = 0 To arrayData.loadPoints
                        myShort = bReader.ReadUInt16
                    Next
                Next
            End If
            'now read the engine data
            'read only if index=0, if not we'll read the gap instead.
            If index = 0 Then
                'read in the engine data
                engineData.systemTempType = bReader.ReadByte
                ' These one-byte setting codes are stored just as they were read; no range check
                ' is made here, so whatever value the file holds reaches engineData.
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
                ' The byte between ignitionType and tpsSensorMaxVolts is read and discarded; it
                ' still has to be consumed to keep the later UInt16 fields aligned.
                myByte = bReader.ReadByte
                engineData.tpsSensorMaxVolts = bReader.ReadUInt16
                engineData.tpsSensorMinVolts = bReader.ReadUInt16
                engineData.triggerReferenceAngle = bReader.ReadUInt16
                engineData.minOpenTime = bReader.ReadUInt16
                engineData.peakCurrent = bReader.ReadUInt16
                engineData.holdCurrent = bReader.ReadUInt16
                ' fuelAngle is read as a signed Int16, unlike its unsigned neighbours, so negative
                ' angles are kept as they are.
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
                'gap
                myShort = bReader.ReadUInt16
                ' Five UInt16 values, 10 bytes in all, are read and thrown away here.
                myShort = bReader.ReadUInt16
                myShort = bReader.ReadUInt16
                myShort = bReader.ReadUInt16
                myShort = bReader.ReadUInt16
                'skip starting fuel leaner percent
                engineData.startingFuelRpm = bReader.ReadUInt16
                'skip starting fuel walls
                myShort = bReader.ReadUInt16
                ' The starting ignition angle is signed; its rpm threshold that follows is
                ' unsigned.
                engineData.startingIgnitionAngle = bReader.ReadInt16
                engineData.startingIgnitionRpm = bReader.ReadUInt16
                'gap
                myShort = bReader.ReadUInt16
                ' A second 10-byte gap, made of five discarded UInt16 values.
                myShort = bReader.ReadUInt16
                myShort = bReader.ReadUInt16
                myShort = bReader.ReadUInt16
                myShort = bReader.ReadUInt16
                engineData.decelFuelCompRpm = bReader.ReadUInt16
                engineData.decelFuelCompMinTpsPercent = bReader.ReadUInt16
                engineData.decelFuelCompRpmDelta = bReader.ReadUInt16
                ' The lengths come from the arrays engineData already has, so the file layout is
                ' tied to their current bounds; if either array were resized, everything after it
                ' would shift.
                For k = 0 To UBound(engineData.chargeTimeArray)
                    engineData.chargeTimeArray(k) = bReader.ReadUInt16
                Next
                For k = 0 To UBound(engineData.batteryFuelCompArray)
                    engineData.batteryFuelCompArray(k) = bReader.ReadUInt16
                Next
                ' This block and the two after it skip 9 UInt16 values, 9 Int16 values and 8
                ' bytes, which is 44 bytes in all.
                For k = 0 To 8
                    myShort = bReader.ReadUInt16
                Next
                For k = 0 To 8
                    tmpShort = bReader.ReadInt16
                Next
                For k = 0 To 7
                    myByte = bReader.ReadByte
                Next
                ' The digital output types are single bytes, the output values are Int16, and the
                ' input types are bytes, read in that order.
                For k = 0 To UBound(engineData.digitalOutputType)
                    engineData.digitalOutputType(k) = bReader.ReadByte
                Next
                For k = 0 To UBound(engineData.digitalOutputValues)
                    engineData.digitalOutputValues(k) = bReader.ReadInt16
                Next
                For k = 0 To UBound(engineData.digitalInputType)
                    engineData.digitalInputType(k) = bReader.ReadByte
                Next
                For k = 0 To UBound(engineData.extraArray)
                    engineData.extraArray(k) = bReader.ReadByte
                Next
                ' Skips 8 x 17 Int16 values, 272 bytes. j and k are reused here only as counters.
                For j = 0 To 7
                    For k = 0 To 16
                        tmpShort = bReader.ReadInt16
                    Next
                Next
                engineData.iacEnable = bReader.ReadByte
                engineData.iacPolarity = bReader.ReadByte
                engineData.iacType = bReader.ReadByte
                engineData.iacGainP = bReader.ReadInt16
                ' One Int16 between iacGainP and the start position is read and discarded.
                tmpShort = bReader.ReadInt16
                engineData.iacDesiredPositionStart = bReader.ReadInt16
                engineData.iacDesiredPositionPark = bReader.ReadInt16
                engineData.iacDesiredPositionMin = bReader.ReadInt16
                engineData.iacDesiredPositionMax = bReader.ReadInt16
                engineData.iacIdleRpm0 = bReader.ReadInt16
                engineData.iacIdleRpm1 = bReader.ReadInt16
                engineData.iacRpmStart = bReader.ReadInt16
                engineData.iacTpsPercent = bReader.ReadInt16
                engineData.iacRpmDeadBand = bReader.ReadInt16
                ' Another Int16 is discarded here, before the every-other-rev open time.
                tmpShort = bReader.ReadInt16
                engineData.everOtherRevOpenTime = bReader.ReadUInt16
                engineData.everyOtherRevOpenTimeEnable = bReader.ReadByte
                engineData.peakAndHoldEnable = bReader.ReadByte
                ' Only save list slots 0 to 3 are stored here; slots 4 to 8 come much later in the
                ' record, after the pwm blocks.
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
                engineData.fuelCompBaroEnable = bReader.ReadByte
                engineData.ignitionCompBaroEnable = bReader.ReadByte
                ' This byte is stored in lambdaEnable, which is assigned again further down.
                engineData.lambdaEnable = bReader.ReadByte

                'following lambda enable into v35 firmware
                For k = 0 To UBound(engineData.baroFuelCompArray)
                    ' The barometric fuel compensation values are unsigned and the ignition ones
                    ' are signed, so each keeps its own read width.
                    engineData.baroFuelCompArray(k) = bReader.ReadUInt16
                Next
                For k = 0 To UBound(engineData.baroIgnCompArray)
                    engineData.baroIgnCompArray(k) = bReader.ReadInt16
                Next
                ' The three swapped tables are always read on a full load. They have the same
                ' shape and row order as the main tables, and they are stored whatever the caller
                ' asked for.
                For j = 0 To arrayData.rpmPoints
                    For k = 0 To arrayData.loadPoints
                        arrayData.fuelSwapped(j, k) = bReader.ReadUInt16
                    Next
                Next
                For j = 0 To arrayData.rpmPoints
                    For k = 0 To arrayData.loadPoints
                        arrayData.ignitionSwapped(j, k) = bReader.ReadUInt16
                    Next
                Next
                For j = 0 To arrayData.rpmPoints
                    For k = 0 To arrayData.loadPoints
                        arrayData.desiredLambdaSwapped(j, k) = bReader.ReadUInt16
                    Next
                Next
                engineData.triggerPolarityType = bReader.ReadByte
                engineData.triggerPeakType = bReader.ReadByte
                engineData.syncPolarityType = bReader.ReadByte
                engineData.syncPeakType = bReader.ReadByte
                engineData.lambdaSensorType = bReader.ReadByte
                engineData.lambda1SensorChannel = bReader.ReadByte
                ' lambdaEnable is read a second time here, so the value it keeps is this later
                ' byte, not the one read before the barometric arrays.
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

                'new for version 33:
                engineData.lambdaStartupDelay = bReader.ReadUInt16
                engineData.lambdaStfDeadband = bReader.ReadInt16
                ' The rev limit deadbands are UInt16, while the lambda values just before them are
                ' signed.
                engineData.primaryRevLimitDeadband = bReader.ReadUInt16
                engineData.secondaryRevLimitDeadband = bReader.ReadUInt16
                engineData.dataAcqStartChannel = bReader.ReadByte
                engineData.dataAcqStartAndOr = bReader.ReadByte
                engineData.dataAcqStartCondition = bReader.ReadByte
                engineData.dataAcqUpdateCountMax = bReader.ReadByte
                ' There are 8 analog channels, each taking 8 name bytes and then 8 calibration
                ' bytes, 128 bytes in all.
                For myByteX = 0 To 7
                    For myByteY = 0 To 7
                        engineData.analogChannelName(myByteX).nameArray(myByteY) = bReader.ReadByte
                    Next
                    '[turn into a string
                    engineData.analogChannelName(myByteX).nameString = frmGlobal.ByteArrayToString(engineData.analogChannelName(myByteX).nameArray)
                    For myByteY = 0 To 3
                        ' The scale and offset bytes are interleaved as scale0, offset0, scale1,
                        ' offset1, and so on, not stored as two separate runs of 4.
                        engineData.analogChannelScale(myByteX).calArray(myByteY) = bReader.ReadByte
                        engineData.analogChannelOffset(myByteX).calArray(myByteY) = bReader.ReadByte
                    Next
                Next
                engineData.frequencyChannelEnable = bReader.ReadByte
                ' There are 4 frequency channels, each taking 8 name bytes and 4 scale bytes, 48
                ' bytes in all; unlike the analog channels, they have no offset bytes.
                For myByteX = 0 To 3
                    For myByteY = 0 To 7
                        engineData.frequencyChannelName(myByteX).nameArray(myByteY) = bReader.ReadByte
                    Next
                    '[turn into a string
                    engineData.frequencyChannelName(myByteX).nameString = frmGlobal.ByteArrayToString(engineData.frequencyChannelName(myByteX).nameArray)
                    For myByteY = 0 To 3
                        engineData.frequencyChannelScale(myByteX).calArray(myByteY) = bReader.ReadByte
                    Next
                Next
                ' Each sensor gets a lower and then an upper bound as signed Int16, in pairs of 4
                ' bytes.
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
                ' The delay, duty and flyback values come as interleaved triples for each of 8
                ' entries, 48 bytes in all.
                For i = 0 To 7
                    engineData.peakAndHoldDelay(i) = bReader.ReadUInt16
                    engineData.peakAndHoldDuty(i) = bReader.ReadUInt16
                    engineData.peakAndHoldFlyback(i) = bReader.ReadUInt16
                Next
                engineData.basicModeEnable = bReader.ReadByte
                engineData.basicModeRevLimitBump = bReader.ReadByte
                ' Three fuel and ignition pairs are read alternately, 12 bytes in all.
                For i = 0 To 2
                    engineData.basicModeFuelArray(i) = bReader.ReadInt16
                    engineData.basicModeIgnitionArray(i) = bReader.ReadInt16
                Next
                engineData.stagedEnable = bReader.ReadByte
                engineData.stagedLoadIndex = bReader.ReadByte
                engineData.stagedRpmIndex = bReader.ReadByte
                engineData.boostRevLimitType = bReader.ReadUInt16
                engineData.boostRevLimitMap = bReader.ReadUInt16
                engineData.boostRevLimitDeadband = bReader.ReadUInt16
                engineData.fastInterruptType = bReader.ReadByte
                ' This byte is read and discarded between fastInterruptType and the pwm frequency
                ' indices.
                myByte = bReader.ReadByte
                engineData.pwmFrequencyIndexA = bReader.ReadByte
                engineData.pwmFrequencyIndexB = bReader.ReadByte
                ' This loop reuses the parameter index as its counter, so afterwards it holds
                ' UBound(engineData.pwm)+1 and not the caller's choice; any code added below that
                ' tests index would see that value.
                For index = 0 To UBound(engineData.pwm)
                    engineData.pwm(index).enable = bReader.ReadByte
                    engineData.pwm(index).xType = bReader.ReadByte
                    engineData.pwm(index).yType = bReader.ReadByte
                    ' The x and y values are interleaved in pairs, and yArray is indexed over
                    ' xArray's range, so yArray must be at least as long as xArray.
                    For i = 0 To UBound(engineData.pwm(index).xArray)
                        engineData.pwm(index).xArray(i) = bReader.ReadInt16
                        engineData.pwm(index).yArray(i) = bReader.ReadInt16
                    Next
                    ' The pwm grid cells are single bytes, read with the first dimension outer.
                    For i = 0 To UBound(engineData.pwm(index).array, 1)
                        For j = 0 To UBound(engineData.pwm(index).array, 2)
                            engineData.pwm(index).array(i, j) = bReader.ReadByte
                        Next
                    Next
                Next
                'new for V35
                engineData.dataAcqSaveList(4) = bReader.ReadByte
                ' These bytes finish the save list whose first four slots were read earlier.
                engineData.dataAcqSaveList(5) = bReader.ReadByte
                engineData.dataAcqSaveList(6) = bReader.ReadByte
                engineData.dataAcqSaveList(7) = bReader.ReadByte
                engineData.dataAcqSaveList(8) = bReader.ReadByte
                'next 2 new for ? firmware, engineType, 
                engineData.engineType = bReader.ReadByte
                ' Both fields are stored as raw bytes.
                engineData.modelConfig = bReader.ReadByte
                'following two new for v36, unset? at this time
                For comp2DNumber = 0 To UBound(engineData.comp)
                    For i = 0 To UBound(engineData.comp(comp2DNumber).loadArray)
                        engineData.comp(comp2DNumber).loadArray(i) = bReader.ReadInt16
                    Next
                    For i = 0 To UBound(engineData.comp(comp2DNumber).tempArray)
                        engineData.comp(comp2DNumber).tempArray(i) = bReader.ReadInt16
                    Next
                    For i = 0 To UBound(engineData.comp(comp2DNumber).array, 1)
                        For j = 0 To UBound(engineData.comp(comp2DNumber).array, 2)
                            engineData.comp(comp2DNumber).array(i, j) = bReader.ReadInt16
                        Next
                    Next
                Next
                'new for v36 (user variables added for v43)
                For k = 0 To UBound(engineData.fuelAngleArray)
                    engineData.fuelAngleArray(k) = bReader.ReadInt16
                Next
                ' The unsigned extra values come before the signed ones, and their array lengths
                ' set how many bytes are read.
                For k = 0 To UBound(engineData.UIextraS)
                    engineData.UIextraS(k) = bReader.ReadUInt16
                Next
                For k = 0 To UBound(engineData.SIextraS)
                    engineData.SIextraS(k) = bReader.ReadInt16
                Next
                'new for 41
                engineData.user1TempSensorType = bReader.ReadByte
                engineData.user2TempSensorType = bReader.ReadByte
                'new for 40
                For i = 0 To 3
                    For k = 0 To 2
                        ' There are 4 sensors with 3 resistance values each, the second index
                        ' inner, 24 bytes in all.
                        engineData.tempSensorResistance(i, k) = bReader.ReadUInt16
                    Next
                Next

                For i = 0 To 3
                    ' Each of the 4 cut entries takes a channel byte, a type byte and two Int16
                    ' points, 6 bytes each and 24 in all.
                    engineData.analogCutChannel(i) = bReader.ReadByte
                    engineData.analogCutType(i) = bReader.ReadByte
                    For k = 0 To 1
                        engineData.analogCutPoints(i, k) = bReader.ReadInt16
                    Next
                Next
                engineData.userTempEnable = bReader.ReadByte
                engineData.mapSensorUpperCal = bReader.ReadInt16
                engineData.mapSensorLowerCal = bReader.ReadInt16
                engineData.barometerUpperCal = bReader.ReadInt16
                engineData.barometerLowerCal = bReader.ReadInt16
                engineData.ignitionAngleMax = bReader.ReadInt16
                engineData.ignitionAngleMin = bReader.ReadInt16
                engineData.dataAcqStartValue = bReader.ReadInt16
                engineData.dataAcqStartGreaterLess = bReader.ReadByte

                ' The tc block holds two type and enable bytes, 4 channel bytes, 2 pulse bytes, 2
                ' UInt16 distances, 2 averaging bytes and then seven signed gains and limits.
                engineData.tcType = bReader.ReadByte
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

                ' One byte is discarded between the tc gains and the cylinder data.
                myByte = bReader.ReadByte

                ' The cylinder tooth and offset angle values are read as single bytes, so each is
                ' limited to 0 to 255; 8 of each are read.
                engineData.cylinderTooth(0) = bReader.ReadByte
                engineData.cylinderTooth(1) = bReader.ReadByte
                engineData.cylinderTooth(2) = bReader.ReadByte
                engineData.cylinderTooth(3) = bReader.ReadByte
                engineData.cylinderTooth(4) = bReader.ReadByte
                engineData.cylinderTooth(5) = bReader.ReadByte
                engineData.cylinderTooth(6) = bReader.ReadByte
                engineData.cylinderTooth(7) = bReader.ReadByte
                engineData.cylinderOffsetAngle(0) = bReader.ReadByte
                engineData.cylinderOffsetAngle(1) = bReader.ReadByte
                engineData.cylinderOffsetAngle(2) = bReader.ReadByte
                engineData.cylinderOffsetAngle(3) = bReader.ReadByte
                engineData.cylinderOffsetAngle(4) = bReader.ReadByte
                engineData.cylinderOffsetAngle(5) = bReader.ReadByte
                engineData.cylinderOffsetAngle(6) = bReader.ReadByte
                engineData.cylinderOffsetAngle(7) = bReader.ReadByte
                engineData.lambda1UpperBounds = bReader.ReadInt16
                engineData.lambda1LowerBounds = bReader.ReadInt16
                engineData.syncTooth = bReader.ReadByte
                engineData.airTempFilterType = bReader.ReadByte
                engineData.waterTempFilterType = bReader.ReadByte
                engineData.mapFilterType = bReader.ReadByte
                engineData.tpsFilterType = bReader.ReadByte
                engineData.baroFilterType = bReader.ReadByte
                engineData.lambda1FilterType = bReader.ReadByte
                ' The 8 analog channel filter bytes follow the fixed sensor filters, in channel
                ' order.
                engineData.analogChannelFilter(0) = bReader.ReadByte
                engineData.analogChannelFilter(1) = bReader.ReadByte
                engineData.analogChannelFilter(2) = bReader.ReadByte
                engineData.analogChannelFilter(3) = bReader.ReadByte
                engineData.analogChannelFilter(4) = bReader.ReadByte
                engineData.analogChannelFilter(5) = bReader.ReadByte
                engineData.analogChannelFilter(6) = bReader.ReadByte
                engineData.analogChannelFilter(7) = bReader.ReadByte
                ' 126 bytes are discarded here before the closing marker.
                For i = 0 To 125
                    myByte = bReader.ReadByte
                Next

                'engine data gap
                'here is where we get to the extra array, the Extra Array is not necessary, but can be used
                'To store tables that are not necessary for the engine To run.
                myByte = bReader.ReadByte
                ' A good file ends this record with 85 and then 170. Any other pair, including the
                ' right bytes in the wrong order, sets goodFile to False.
                myByte2 = bReader.ReadByte
                If myByte = 85 And myByte2 = 170 Then goodFile = True Else goodFile = False
                ' This call runs whatever the marker check decided, so the extra array is
                ' processed even when goodFile has just been set to False.
                frmEthernet.decodeExtraArray()
            End If
        Catch
            ' Any exception lands here, for example EndOfStreamException when the file is shorter
            ' than the layout expects. Fields assigned before the failure keep their new values,
            ' because nothing is rolled back.
            errorMessages = "An error has occured while reading your file." & vbCrLf & "Please resave the file and try to load it again."
            frmMain.myMsgBox(errorMessages, myMsgBoxType.Critical)
            goodFile = False
        End Try
        ' For index 1 to 3, reading stops after the desired lambda table and the rest of the file
        ' is left unread. True is returned unless an exception was caught or the marker was wrong.
        Return goodFile
    End Function

End Module
