' Loads a binary settings stream into the shared frmGlobal.arrayData tables and
' frmGlobal.engineData fields. The index argument picks what is kept. 0 reads the fuel, ignition
' and lambda tables and then the full settings block. 1, 2 or 3 keep only one of those tables,
' jump to the stored rpm and load axes, and replace the current axes with them. Values are read in
' a fixed order with no field tags, so each skip loop only keeps the reader aligned with the
' stored layout. versionFlag 1 adds an extended block before two trailer bytes, and a trailer
' mismatch or any exception returns False.
Imports System.IO


Partial Module oldCode

    ''' <summary>
    ''' Reads from the reader's current position, so the caller must place it at the start of the
    ''' tables. The three tables are always consumed, whatever index is, because later fields sit
    ''' after them. Values go straight into the globals as they are read, so a failure partway
    ''' leaves earlier fields updated and later ones as they were. An index outside 0 to 3 reads and
    ''' discards the three tables and returns True.
    ''' </summary>
    Public Function ReadData_V_1(ByVal bReader As BinaryReader, ByVal index As Integer, ByVal versionFlag As Byte) As Boolean

        'used to check for array size on data load
        Dim j(UBound(frmGlobal.arrayData.rpmArray)) As Object
        Dim i(UBound(frmGlobal.arrayData.loadArray)) As Object
        ' Holds at most 21 values (indices 0 to 20) for the fixArray calls. If
        ' batteryFuelCompArray's upper bound is above 20, the fill loops throw and the Catch
        ' reports a bad file.
        Dim shortArray(20) As Short
        ' Stays True unless the trailer check or the Catch sets False, so the index 1 to 3 path
        ' and out-of-range indices report success whenever nothing throws.
        ReadData_V_1 = True
        Try

            Dim tempUInt16 As UInt16
            Dim tempInt16 As Short
            Dim tempByte, CR, LF As Byte
            Dim rpm, load, x, y, pwmChannel As Integer
            Dim msgAnswer As myMsgBoxAnswer

            'read ve table
            If index = 0 Or index = 1 Then
                ' Bounds are inclusive, so a table holds (rpmPoints + 1) x (loadPoints + 1)
                ' little-endian UInt16 values, stored row by row over rpm. With rpmPoints 19 and
                ' loadPoints 15 that is 320 values, or 640 bytes.
                For rpm = 0 To frmGlobal.arrayData.rpmPoints
                    For load = 0 To frmGlobal.arrayData.loadPoints
                        frmGlobal.arrayData.fuel.raw(rpm, load) = bReader.ReadUInt16
                    Next
                Next
            Else 'flush unneeded data
                ' Reads the same count and drops it only to move past the fuel table; without it
                ' every later read would shift.
                For rpm = 0 To frmGlobal.arrayData.rpmPoints
                    For load = 0 To frmGlobal.arrayData.loadPoints
                        tempUInt16 = bReader.ReadUInt16
                    Next
                Next
            End If

            'read ign table
            If index = 0 Or index = 2 Then
                For rpm = 0 To frmGlobal.arrayData.rpmPoints
                    For load = 0 To frmGlobal.arrayData.loadPoints
                        frmGlobal.arrayData.ignition.raw(rpm, load) = bReader.ReadUInt16
                    Next
                Next
            Else 'flush unneeded data
                ' Same skip for the ignition table, keeping the lambda table and all later fields
                ' aligned.
                For rpm = 0 To frmGlobal.arrayData.rpmPoints
                    For load = 0 To frmGlobal.arrayData.loadPoints
                        tempUInt16 = bReader.ReadUInt16
                    Next
                Next
            End If

            'read lambda table
            If index = 0 Or index = 3 Then
                For rpm = 0 To frmGlobal.arrayData.rpmPoints
                    For load = 0 To frmGlobal.arrayData.loadPoints
                        frmGlobal.arrayData.desiredLambda.raw(rpm, load) = bReader.ReadUInt16
                    Next
                Next
            Else 'flush unneeded data
                ' Skips the lambda table so the reader lands on the settings block that follows.
                For rpm = 0 To frmGlobal.arrayData.rpmPoints
                    For load = 0 To frmGlobal.arrayData.loadPoints
                        tempUInt16 = bReader.ReadUInt16
                    Next
                Next
            End If

            'read arrays on load
            If index = 1 Or index = 2 Or index = 3 Then
                ' This path reads the settings block by offset. The two skipped bytes sit where
                ' systemTempType and systemPressureType are in the index 0 layout, so loadType
                ' lands on offset 2, the same as the third byte read on that path.
                For y = 0 To 1
                    tempByte = bReader.ReadByte 'unneeded CR, LF
                Next
                frmGlobal.engineData.loadType = bReader.ReadByte
                ' Offsets 3 to 13 (11 bytes) are passed over, so openTimeRangeType is offset 14,
                ' the position it has in the index 0 path right after injectionType.
                For x = 3 To 13
                    tempByte = bReader.ReadByte
                Next
                frmGlobal.engineData.openTimeRangeType = bReader.ReadByte
                ' Skips offsets 15 to 1323, 1309 bytes, so the axes are expected 1324 bytes into
                ' the block. A change in field sizes ahead of rpmArray in the index 0 layout has
                ' to be matched here.
                For x = 15 To 1323
                    tempByte = bReader.ReadByte
                Next

                ' Any one differing point on either axis clears the flag; the flag only decides
                ' whether the warning is shown.
                Dim matchingFlag As Boolean = True 'used to check for array size on data load
                For x = 0 To UBound(frmGlobal.arrayData.rpmArray)
                    j(x) = bReader.ReadUInt16
                    If j(x) <> frmGlobal.arrayData.rpmArray(x) Then matchingFlag = False 'do not want to destroy current arrays
                Next

                For x = 0 To UBound(frmGlobal.arrayData.loadArray)
                    i(x) = bReader.ReadUInt16
                    If i(x) <> frmGlobal.arrayData.loadArray(x) Then matchingFlag = False 'do not want to destroy current arrays
                Next

                If matchingFlag = False Then
                    ' The warning comes first. The loops below then copy the stored axes over the
                    ' current ones whether they matched or not.
                    msgAnswer = frmMain.myMsgBox("Load or RPM Indices were" & vbCrLf & "different from current.Other tables maybe affected!", myMsgBoxType.Critical)
                End If
                For x = 0 To UBound(frmGlobal.arrayData.rpmArray)
                    frmGlobal.arrayData.rpmArray(x) = j(x)
                Next
                For x = 0 To UBound(frmGlobal.arrayData.loadArray)
                    frmGlobal.arrayData.loadArray(x) = i(x)
                Next

            End If

            ' From here the full settings block is read field by field in stored order; loadType
            ' and openTimeRangeType fall at the offsets the index 1 to 3 path assumes.
            If index = 0 Then ' only set if asked
                frmGlobal.engineData.systemTempType = bReader.ReadByte
                frmGlobal.engineData.systemPressureType = bReader.ReadByte
                frmGlobal.engineData.loadType = bReader.ReadByte
                frmGlobal.engineData.numberOfTachPulsesType = bReader.ReadByte
                frmGlobal.engineData.numberOfCylindersType = bReader.ReadByte
                frmGlobal.engineData.mapSensorType = bReader.ReadByte
                frmGlobal.engineData.tpsSensorType = bReader.ReadByte
                frmGlobal.engineData.airTempSensorType = bReader.ReadByte
                frmGlobal.engineData.waterTempSensorType = bReader.ReadByte

                frmGlobal.engineData.triggerWheelType = bReader.ReadByte
                frmGlobal.engineData.triggerSensorType = bReader.ReadByte
                frmGlobal.engineData.syncPulsesType = bReader.ReadByte
                frmGlobal.engineData.syncSensorType = bReader.ReadByte

                frmGlobal.engineData.injectionType = bReader.ReadByte
                frmGlobal.engineData.openTimeRangeType = bReader.ReadByte
                frmGlobal.engineData.ignitionType = bReader.ReadByte
                ' A byte between ignitionType and tpsSensorMaxVolts is consumed without being
                ' stored.
                tempByte = bReader.ReadByte

                frmGlobal.engineData.tpsSensorMaxVolts = bReader.ReadUInt16
                frmGlobal.engineData.tpsSensorMinVolts = bReader.ReadUInt16

                frmGlobal.engineData.triggerReferenceAngle = bReader.ReadUInt16
                frmGlobal.engineData.minOpenTime = bReader.ReadUInt16
                frmGlobal.engineData.peakCurrent = bReader.ReadUInt16
                frmGlobal.engineData.holdCurrent = bReader.ReadUInt16
                frmGlobal.engineData.fuelAngle = bReader.ReadInt16

                frmGlobal.engineData.primaryRevLimitRpm = bReader.ReadUInt16
                frmGlobal.engineData.primaryRevLimitType = bReader.ReadUInt16
                frmGlobal.engineData.secondaryRevLimitRpm = bReader.ReadUInt16
                frmGlobal.engineData.secondaryRevLimitType = bReader.ReadUInt16

                frmGlobal.engineData.fuelEnable = bReader.ReadByte
                frmGlobal.engineData.fuelCompAirEnable = bReader.ReadByte
                frmGlobal.engineData.fuelCompWaterEnable = bReader.ReadByte
                frmGlobal.engineData.fuelCompBatteryEnable = bReader.ReadByte
                frmGlobal.engineData.fuelCompStartingEnable = bReader.ReadByte
                frmGlobal.engineData.fuelCompAccelEnable = bReader.ReadByte
                frmGlobal.engineData.fuelCompDecelEnable = bReader.ReadByte

                frmGlobal.engineData.ignitionEnable = bReader.ReadByte
                frmGlobal.engineData.ignitionCompAirEnable = bReader.ReadByte
                frmGlobal.engineData.ignitionCompWaterEnable = bReader.ReadByte
                frmGlobal.engineData.ignitionCompStartingEnable = bReader.ReadByte

                'following 4 are from idle RPM target
                tempUInt16 = bReader.ReadUInt16
                tempUInt16 = bReader.ReadUInt16
                tempUInt16 = bReader.ReadUInt16
                tempUInt16 = bReader.ReadUInt16
                tempUInt16 = bReader.ReadUInt16

                ' Five UInt16 values are discarded before startingFuelRpm, and one more after it
                ' before the starting ignition fields.
                frmGlobal.engineData.startingFuelRpm = bReader.ReadUInt16
                tempUInt16 = bReader.ReadUInt16

                frmGlobal.engineData.startingIgnitionAngle = bReader.ReadInt16
                frmGlobal.engineData.startingIgnitionRpm = bReader.ReadUInt16

                'these 4 from idleUpEnrich
                tempUInt16 = bReader.ReadUInt16
                tempUInt16 = bReader.ReadUInt16
                tempUInt16 = bReader.ReadUInt16
                tempUInt16 = bReader.ReadUInt16
                tempUInt16 = bReader.ReadUInt16

                ' Five more discarded UInt16 values come before the decel compensation fields.
                frmGlobal.engineData.decelFuelCompRpm = bReader.ReadUInt16
                frmGlobal.engineData.decelFuelCompMinTpsPercent = bReader.ReadUInt16
                frmGlobal.engineData.decelFuelCompRpmDelta = bReader.ReadUInt16

                ' chargeTimeArray's own upper bound sets how many UInt16 values are read, so
                ' resizing that array changes the stream layout.
                For x = 0 To UBound(frmGlobal.engineData.chargeTimeArray)
                    frmGlobal.engineData.chargeTimeArray(x) = bReader.ReadUInt16
                Next

                ' The next five blocks all take their length from batteryFuelCompArray's upper
                ' bound. Four of them pass through shortArray to fixArray with selectors 0 to 3,
                ' and only the middle block is stored in batteryFuelCompArray itself.
                For x = 0 To UBound(frmGlobal.engineData.batteryFuelCompArray)
                    shortArray(x) = CShort(bReader.ReadUInt16)
                Next
                fixArray(shortArray, 0)
                For x = 0 To UBound(frmGlobal.engineData.batteryFuelCompArray)
                    ' Reuses shortArray. Entries past this block's length keep whatever the
                    ' earlier block left there.
                    shortArray(x) = bReader.ReadUInt16
                Next
                fixArray(shortArray, 1)
                For x = 0 To UBound(frmGlobal.engineData.batteryFuelCompArray)
                    frmGlobal.engineData.batteryFuelCompArray(x) = bReader.ReadUInt16
                Next
                ' These last two blocks are read as signed Int16; the first two are read as UInt16
                ' and put into Short.
                For x = 0 To UBound(frmGlobal.engineData.batteryFuelCompArray)
                    shortArray(x) = bReader.ReadInt16
                Next
                fixArray(shortArray, 2)
                For x = 0 To UBound(frmGlobal.engineData.batteryFuelCompArray)
                    shortArray(x) = bReader.ReadInt16
                Next
                fixArray(shortArray, 3)
                'this is not correct for model E 363 & E 373. length is only 2.  But
                ' the first position is not used and set all the time so no harm is done.
                ' next time around in 363 and 373 we will get the (extra data) correctly.
                For x = 0 To 8
                    tempUInt16 = bReader.ReadUInt16
                Next
                ' This loop and its neighbours skip 9 UInt16, 9 Int16 and 8 single bytes, 44 bytes
                ' in all, before the digital I/O arrays.
                For x = 0 To 8
                    tempInt16 = bReader.ReadInt16
                Next
                For x = 0 To 7
                    tempByte = bReader.ReadByte
                Next
                ' The digital output, input and extra arrays are each sized by their own upper
                ' bound, so their lengths are part of the stream layout.
                For x = 0 To UBound(frmGlobal.engineData.digitalOutputType)
                    frmGlobal.engineData.digitalOutputType(x) = bReader.ReadByte
                Next
                For x = 0 To UBound(frmGlobal.engineData.digitalOutputValues)
                    frmGlobal.engineData.digitalOutputValues(x) = bReader.ReadInt16
                Next
                For x = 0 To UBound(frmGlobal.engineData.digitalInputType)
                    frmGlobal.engineData.digitalInputType(x) = bReader.ReadByte
                Next
                ' extraArray is filled here and later passed on through
                ' frmEthernet.decodeExtraArray after the trailer check.
                For x = 0 To UBound(frmGlobal.engineData.extraArray)
                    frmGlobal.engineData.extraArray(x) = bReader.ReadByte
                Next

                ' An 8 x 17 grid of Int16 values, 136 entries or 272 bytes, is read and discarded.
                For rpm = 0 To 7
                    For load = 0 To 16
                        tempInt16 = bReader.ReadInt16
                    Next
                Next

                frmGlobal.engineData.iacEnable = bReader.ReadByte
                frmGlobal.engineData.iacPolarity = bReader.ReadByte
                frmGlobal.engineData.iacType = bReader.ReadByte
                frmGlobal.engineData.iacGainP = bReader.ReadInt16
                ' One Int16 between iacGainP and iacDesiredPositionStart is discarded, as is one
                ' after iacRpmDeadBand.
                tempInt16 = bReader.ReadInt16
                frmGlobal.engineData.iacDesiredPositionStart = bReader.ReadInt16
                frmGlobal.engineData.iacDesiredPositionPark = bReader.ReadInt16
                frmGlobal.engineData.iacDesiredPositionMin = bReader.ReadInt16
                frmGlobal.engineData.iacDesiredPositionMax = bReader.ReadInt16
                frmGlobal.engineData.iacIdleRpm0 = bReader.ReadInt16
                frmGlobal.engineData.iacIdleRpm1 = bReader.ReadInt16
                frmGlobal.engineData.iacRpmStart = bReader.ReadInt16
                frmGlobal.engineData.iacTpsPercent = bReader.ReadInt16
                frmGlobal.engineData.iacRpmDeadBand = bReader.ReadInt16
                tempInt16 = bReader.ReadInt16
                frmGlobal.engineData.everOtherRevOpenTime = bReader.ReadUInt16
                frmGlobal.engineData.everyOtherRevOpenTimeEnable = bReader.ReadByte
                frmGlobal.engineData.peakAndHoldEnable = bReader.ReadByte

                ' Only the first four save-list slots are in the base layout; slots 4 to 8 come
                ' from the versionFlag 1 block.
                frmGlobal.engineData.dataAcqSaveList(0) = bReader.ReadByte
                frmGlobal.engineData.dataAcqSaveList(1) = bReader.ReadByte
                frmGlobal.engineData.dataAcqSaveList(2) = bReader.ReadByte
                frmGlobal.engineData.dataAcqSaveList(3) = bReader.ReadByte

                ' The axes are read here as well, so an index 0 load overwrites rpmArray and
                ' loadArray with no comparison or warning, unlike the index 1 to 3 path.
                For x = 0 To UBound(frmGlobal.arrayData.rpmArray)
                    frmGlobal.arrayData.rpmArray(x) = bReader.ReadUInt16
                Next

                For x = 0 To UBound(frmGlobal.arrayData.loadArray)
                    frmGlobal.arrayData.loadArray(x) = bReader.ReadUInt16
                Next

                frmGlobal.engineData.iacDesiredPositionManual = bReader.ReadInt16
                frmGlobal.engineData.iacMode = bReader.ReadByte
                frmGlobal.engineData.modelSpecificSetup = bReader.ReadByte
                frmGlobal.engineData.barometerType = bReader.ReadByte
                frmGlobal.engineData.barometerChannel = bReader.ReadByte
                frmGlobal.engineData.barometerLatch = bReader.ReadByte
                frmGlobal.engineData.fuelCompBaroEnable = bReader.ReadByte
                frmGlobal.engineData.ignitionCompBaroEnable = bReader.ReadByte
                frmGlobal.engineData.lambdaEnable = bReader.ReadByte

                ' Both barometer compensation arrays take their lengths from their own upper
                ' bounds, and the ignition one is read as signed values.
                For x = 0 To UBound(frmGlobal.engineData.baroFuelCompArray)
                    frmGlobal.engineData.baroFuelCompArray(x) = bReader.ReadUInt16
                Next

                For x = 0 To UBound(frmGlobal.engineData.baroIgnCompArray)
                    frmGlobal.engineData.baroIgnCompArray(x) = bReader.ReadInt16
                Next

                'read ve table
                For rpm = 0 To frmGlobal.arrayData.rpmPoints
                    ' The three table layouts appear a second time and go into the Swapped tables,
                    ' so an index 0 load fills both the primary and the Swapped copies.
                    For load = 0 To frmGlobal.arrayData.loadPoints
                        frmGlobal.arrayData.fuelSwapped(rpm, load) = bReader.ReadUInt16
                    Next
                Next

                'read ign table
                For rpm = 0 To frmGlobal.arrayData.rpmPoints
                    For load = 0 To frmGlobal.arrayData.loadPoints
                        frmGlobal.arrayData.ignitionSwapped(rpm, load) = bReader.ReadUInt16
                    Next
                Next

                'read lambda table
                For rpm = 0 To frmGlobal.arrayData.rpmPoints
                    For load = 0 To frmGlobal.arrayData.loadPoints
                        frmGlobal.arrayData.desiredLambdaSwapped(rpm, load) = bReader.ReadUInt16
                    Next
                Next

                frmGlobal.engineData.triggerPolarityType = bReader.ReadByte
                frmGlobal.engineData.triggerPeakType = bReader.ReadByte
                frmGlobal.engineData.syncPolarityType = bReader.ReadByte
                frmGlobal.engineData.syncPeakType = bReader.ReadByte
                frmGlobal.engineData.lambdaSensorType = bReader.ReadByte
                frmGlobal.engineData.lambda1SensorChannel = bReader.ReadByte
                ' lambdaEnable was already read earlier in this block; this later byte replaces
                ' that value.
                frmGlobal.engineData.lambdaEnable = bReader.ReadByte
                frmGlobal.engineData.lambdaTransport = bReader.ReadUInt16
                frmGlobal.engineData.lambdaResponse = bReader.ReadUInt16
                frmGlobal.engineData.lambda1Cal_0V = bReader.ReadUInt16
                frmGlobal.engineData.lambda1Cal_5V = bReader.ReadUInt16
                frmGlobal.engineData.lambda1Cal_1_Lambda_Volt = bReader.ReadUInt16
                frmGlobal.engineData.lambdaMaxStfEvents = bReader.ReadUInt16
                frmGlobal.engineData.lambdaMaxStf = bReader.ReadInt16
                frmGlobal.engineData.lambdaMaxLtf = bReader.ReadInt16
                frmGlobal.engineData.lambdaLtfStep = bReader.ReadInt16
                frmGlobal.engineData.lambdaStfStep = bReader.ReadInt16
                frmGlobal.engineData.lambdaDeadband = bReader.ReadInt16
                frmGlobal.engineData.lambdaMaxPosTpsRate = bReader.ReadInt16
                frmGlobal.engineData.lambdaMinTemp = bReader.ReadInt16
                frmGlobal.engineData.floodClearEnable = bReader.ReadByte
                frmGlobal.engineData.lambdaStartupDelay = bReader.ReadUInt16
                frmGlobal.engineData.lambdaStfDeadband = bReader.ReadInt16
                frmGlobal.engineData.primaryRevLimitDeadband = bReader.ReadUInt16
                frmGlobal.engineData.secondaryRevLimitDeadband = bReader.ReadUInt16
                frmGlobal.engineData.dataAcqStartChannel = bReader.ReadByte
                frmGlobal.engineData.dataAcqStartAndOr = bReader.ReadByte
                frmGlobal.engineData.dataAcqStartCondition = bReader.ReadByte
                frmGlobal.engineData.dataAcqUpdateCountMax = bReader.ReadByte

                ' 33 bytes are read and dropped, ending the base layout; what follows depends on
                ' versionFlag.
                For x = 0 To 32
                    tempByte = bReader.ReadByte
                Next

                ' Any other versionFlag goes straight to the trailer, so a stream that holds this
                ' block but is read with another flag takes its trailer bytes from inside the
                ' block.
                If versionFlag = 1 Then

                    ' One byte is skipped before the channel definitions.
                    tempByte = bReader.ReadByte
                    ' Each of the 8 analog channels has 8 name bytes, then 4 interleaved scale and
                    ' offset byte pairs, 16 bytes per channel, 128 in all.
                    For x = 0 To 7
                        For y = 0 To 7
                            frmGlobal.engineData.analogChannelName(x).nameArray(y) = bReader.ReadByte
                        Next
                        For y = 0 To 3
                            frmGlobal.engineData.analogChannelScale(x).calArray(y) = bReader.ReadByte
                            frmGlobal.engineData.analogChannelOffset(x).calArray(y) = bReader.ReadByte
                        Next
                    Next

                    frmGlobal.engineData.frequencyChannelEnable = bReader.ReadByte
                    ' Four frequency channels follow, each with 8 name bytes and 4 scale bytes, 48
                    ' bytes in all.
                    For x = 0 To 3
                        For y = 0 To 7
                            frmGlobal.engineData.frequencyChannelName(x).nameArray(y) = bReader.ReadByte
                        Next
                        For y = 0 To 3
                            frmGlobal.engineData.frequencyChannelScale(x).calArray(y) = bReader.ReadByte
                        Next
                    Next

                    frmGlobal.engineData.tpsSensorLowerBounds = bReader.ReadInt16
                    frmGlobal.engineData.tpsSensorUpperBounds = bReader.ReadInt16
                    frmGlobal.engineData.airTempLowerBounds = bReader.ReadInt16
                    frmGlobal.engineData.airTempUpperBounds = bReader.ReadInt16
                    frmGlobal.engineData.waterTempLowerBounds = bReader.ReadInt16
                    frmGlobal.engineData.waterTempUpperBounds = bReader.ReadInt16
                    frmGlobal.engineData.mapSensorLowerBounds = bReader.ReadInt16
                    frmGlobal.engineData.mapSensorUpperBounds = bReader.ReadInt16
                    frmGlobal.engineData.barometerLowerBounds = bReader.ReadInt16
                    frmGlobal.engineData.barometerUpperBounds = bReader.ReadInt16
                    frmGlobal.engineData.peakAndHoldAdaptiveEnable = bReader.ReadByte

                    ' Eight entries, each read as delay, duty and flyback in turn, 6 bytes per
                    ' entry.
                    For x = 0 To 7
                        frmGlobal.engineData.peakAndHoldDelay(x) = bReader.ReadUInt16
                        frmGlobal.engineData.peakAndHoldDuty(x) = bReader.ReadUInt16
                        frmGlobal.engineData.peakAndHoldFlyback(x) = bReader.ReadUInt16
                    Next
                    frmGlobal.engineData.basicModeEnable = bReader.ReadByte
                    frmGlobal.engineData.basicModeRevLimitBump = bReader.ReadByte
                    ' Three fuel and ignition values are read interleaved, fuel first.
                    For x = 0 To 2
                        frmGlobal.engineData.basicModeFuelArray(x) = bReader.ReadInt16
                        frmGlobal.engineData.basicModeIgnitionArray(x) = bReader.ReadInt16
                    Next
                    frmGlobal.engineData.stagedEnable = bReader.ReadByte
                    frmGlobal.engineData.stagedLoadIndex = bReader.ReadByte
                    frmGlobal.engineData.stagedRpmIndex = bReader.ReadByte
                    frmGlobal.engineData.boostRevLimitType = bReader.ReadUInt16
                    frmGlobal.engineData.boostRevLimitMap = bReader.ReadUInt16
                    frmGlobal.engineData.boostRevLimitDeadband = bReader.ReadUInt16
                    frmGlobal.engineData.fastInterruptType = bReader.ReadByte
                    tempByte = bReader.ReadByte ' backup battery type

                    frmGlobal.engineData.pwmFrequencyIndexA = bReader.ReadByte
                    frmGlobal.engineData.pwmFrequencyIndexB = bReader.ReadByte

                    ' Each pwm channel is read as enable, xType and yType bytes, then x and y
                    ' breakpoints interleaved, then its byte grid row by row over the first
                    ' dimension. The in-memory array sizes set how much is read, and yArray is
                    ' indexed by xArray's bound, so it must be at least as long.
                    For pwmChannel = 0 To UBound(frmGlobal.engineData.pwm) 'number of channels
                        frmGlobal.engineData.pwm(pwmChannel).enable = bReader.ReadByte
                        frmGlobal.engineData.pwm(pwmChannel).xType = bReader.ReadByte
                        frmGlobal.engineData.pwm(pwmChannel).yType = bReader.ReadByte
                        For x = 0 To UBound(frmGlobal.engineData.pwm(pwmChannel).xArray) 'number of breakpoints
                            frmGlobal.engineData.pwm(pwmChannel).xArray(x) = bReader.ReadInt16
                            frmGlobal.engineData.pwm(pwmChannel).yArray(x) = bReader.ReadInt16
                        Next
                        For y = 0 To UBound(frmGlobal.engineData.pwm(pwmChannel).array, 1)
                            For x = 0 To UBound(frmGlobal.engineData.pwm(pwmChannel).array, 2)
                                frmGlobal.engineData.pwm(pwmChannel).array(y, x) = bReader.ReadByte
                            Next
                        Next
                    Next

                    frmGlobal.engineData.dataAcqSaveList(4) = bReader.ReadByte
                    frmGlobal.engineData.dataAcqSaveList(5) = bReader.ReadByte
                    frmGlobal.engineData.dataAcqSaveList(6) = bReader.ReadByte
                    frmGlobal.engineData.dataAcqSaveList(7) = bReader.ReadByte
                    frmGlobal.engineData.dataAcqSaveList(8) = bReader.ReadByte

                    frmGlobal.engineData.engineType = bReader.ReadByte
                    frmGlobal.engineData.modelConfig = bReader.ReadByte

                    ' 65 bytes close the extended block.
                    For x = 0 To 64
                        tempByte = bReader.ReadByte 'unused extra bytes
                    Next

                End If

                ' The two bytes after the settings block must be 85 then 170 for the read to count
                ' as good. Any other pair returns False, but every field already read stays
                ' assigned.
                CR = bReader.ReadByte
                LF = bReader.ReadByte
                If CR = 85 And LF = 170 Then
                    ReadData_V_1 = True
                Else
                    ReadData_V_1 = False
                End If


                ' Runs on extraArray whether or not the trailer matched, and only on the index 0
                ' path.
                frmEthernet.decodeExtraArray()

            End If


        Catch
            'If we get here, the file has not been saved properly
            'Indicate to user the settings were not saved properly
            Dim errMsg As String
            ' Any exception lands here, including running out of data before the last field, which
            ' BinaryReader reports by throwing. The message is shown and False returned, but
            ' globals already written keep their new values.
            errMsg = "An error has occured while reading your file." & vbCrLf & _
            "Please resave the file and try to load it again."

            frmMain.myMsgBox(errMsg, myMsgBoxType.Critical)

            ReadData_V_1 = False
        End Try
    End Function

End Module
