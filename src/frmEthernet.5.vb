' Packs the setup parameters held in engineData into one fixed-layout byte packet and sends it to
' the ECU in a single write. WriteSetupBlock builds a 6-byte header: two ASCII letters, command
' byte 30, a '|' separator and a two-part length of 350. It then places each field at a fixed
' position from a running base offset, with HighByteUI/LowByteUI or HighByteSI/LowByteSI splitting
' two-byte values. It reads the shared module state ecuOnline and engineData and sets
' dataChangedFlag before sending. The finished array goes to SendUdpData, and CheckForOK's verdict
' on the reply becomes the return value.
Option Strict Off
Option Explicit On

Partial Module frmEthernet

    ''' <summary>
    ''' Returns True without touching the network when ecuOnline is False. Otherwise it returns
    ''' whatever CheckForOK reports for the reply. The packet layout is positional: moving or
    ''' inserting a field shifts every later byte, so the receiving side must agree on each index.
    ''' </summary>
    Public Function WriteSetupBlock() As Boolean

        ' Holds the 6-byte header followed by the payload. Every field has a fixed absolute index,
        ' and the comments below give several of them so the layout can be checked.
        Dim txData() As Byte
        Dim rxData() As Byte
        ' Acts as a base, not a cursor. Fields are written at writeoffset plus a literal relative
        ' offset, and the base is advanced by fixed amounts (216, 52, 12) or once reset absolutely
        ' to 296.
        Dim writeoffset As Integer
        ' Starts False and changes only in the offline branch or from the result of CheckForOK.
        Dim writeFailed As Boolean = False
        ' i and j walk the temperature-resistance table. n counts bytes relative to the first base
        ' so the base can be advanced past the table in one step.
        Dim i As Integer, j As Integer, n As Integer
        Dim writeSize As UShort

        ' When offline, no packet is built and dataChangedFlag is left untouched. The caller
        ' simply receives True.
        If ecuOnline = False Then
            writeFailed = True
        Else
            ' This runs on the online path only and before the send, so it stays set even when the
            ' ECU does not answer or CheckForOK reports a problem.
            dataChangedFlag = True 'make sure we only write the block once per change

            ' Build message to send
            writeSize = 350
            ' ReDim with an upper bound of 356 gives indices 0 through 356. The header uses 6 of
            ' them and the payload area follows. Any byte not assigned below keeps the zero that
            ' ReDim gives a new Byte array.
            ReDim txData(writeSize + 6)
            ' Bytes 0 to 3 are constants: two ASCII letters, the command code 30 and a '|'
            ' separator. The receiving code must see them in this order.
            txData(0) = Asc("P")
            txData(1) = Asc("E")
            txData(2) = 30 ' Write Command
            txData(3) = Asc("|")
            ' The length field carries the payload size written above (350), not the whole array
            ' length. Its two parts go to bytes 4 and 5, with HighByteUI first.
            txData(4) = HighByteUI(writeSize)
            txData(5) = LowByteUI(writeSize)

            ' From here on, a field at relative offset k lands at absolute index 6 + k. For
            ' example, systemTempType lands at 6 and lambdaDisplayType, at relative 91, lands at
            ' 97.
            writeoffset = 6 ' calc the start of the test data to be written into ecu

            '-----------------------------[Setup Parameters]---------------------------------
            ' This only writes parameters that are defined in the setup screens
            txData(writeoffset + 0) = engineData.systemTempType ' allows to switch between F or C setting on all readings
            ' Single-byte settings are assigned straight into Byte slots. With Option Strict Off
            ' any wider source value is converted implicitly, so it must lie within 0 to 255 for
            ' the assignment to succeed.
            txData(writeoffset + 1) = engineData.systemPressureType
            txData(writeoffset + 2) = engineData.modelSpecificSetup ' can be used to modify the ip injection parameter
            txData(writeoffset + 3) = engineData.loadType
            txData(writeoffset + 4) = engineData.numberOfTachPulsesType 'Updated to actual tach pulses per rev V3.5.3.6
            txData(writeoffset + 5) = engineData.numberOfCylindersType
            txData(writeoffset + 6) = engineData.mapSensorType
            txData(writeoffset + 7) = engineData.tpsSensorType
            txData(writeoffset + 8) = engineData.airTempSensorType
            txData(writeoffset + 9) = engineData.waterTempSensorType
            txData(writeoffset + 10) = engineData.triggerWheelType
            txData(writeoffset + 11) = engineData.triggerSensorType
            txData(writeoffset + 12) = engineData.syncPulsesType
            txData(writeoffset + 13) = engineData.syncSensorType
            txData(writeoffset + 14) = engineData.injectionType
            txData(writeoffset + 15) = engineData.openTimeRangeType
            txData(writeoffset + 16) = engineData.ignitionType
            txData(writeoffset + 17) = engineData.fuelCompMapEnable
            txData(writeoffset + 18) = engineData.ignitionCompMapEnable
            txData(writeoffset + 19) = engineData.smartCoilEnable
            txData(writeoffset + 20) = engineData.everyOtherRevOpenTimeEnable
            ' Two-byte values take two consecutive slots, with the HighByte helper at the lower
            ' index. For example, everOtherRevOpenTime occupies absolute 27 and 28.
            txData(writeoffset + 21) = HighByteUI(engineData.everOtherRevOpenTime)
            txData(writeoffset + 22) = LowByteUI(engineData.everOtherRevOpenTime)
            txData(writeoffset + 23) = engineData.floodClearEnable
            txData(writeoffset + 24) = HighByteUI(engineData.tpsSensorMaxVolts)
            txData(writeoffset + 25) = LowByteUI(engineData.tpsSensorMaxVolts)
            txData(writeoffset + 26) = HighByteUI(engineData.tpsSensorMinVolts)
            txData(writeoffset + 27) = LowByteUI(engineData.tpsSensorMinVolts)
            txData(writeoffset + 28) = HighByteUI(engineData.minOpenTime)
            txData(writeoffset + 29) = LowByteUI(engineData.minOpenTime)
            txData(writeoffset + 30) = HighByteUI(engineData.peakCurrent)
            txData(writeoffset + 31) = LowByteUI(engineData.peakCurrent)
            txData(writeoffset + 32) = HighByteUI(engineData.holdCurrent)
            txData(writeoffset + 33) = LowByteUI(engineData.holdCurrent)
            txData(writeoffset + 34) = engineData.peakAndHoldEnable
            txData(writeoffset + 35) = engineData.syncTooth
            ' Values handled by the SI helpers (angles, bounds, calibrations) use the same
            ' high-then-low two-slot layout as the UI fields.
            txData(writeoffset + 36) = HighByteSI(engineData.fuelAngle)
            txData(writeoffset + 37) = LowByteSI(engineData.fuelAngle)
            txData(writeoffset + 38) = engineData.fuelEnable
            txData(writeoffset + 39) = engineData.fuelCompAirEnable
            txData(writeoffset + 40) = engineData.fuelCompWaterEnable
            txData(writeoffset + 41) = engineData.fuelCompBatteryEnable
            txData(writeoffset + 42) = engineData.fuelCompStartingEnable
            txData(writeoffset + 43) = engineData.fuelCompAccelEnable
            txData(writeoffset + 44) = engineData.fuelCompDecelEnable
            txData(writeoffset + 45) = engineData.ignitionEnable
            txData(writeoffset + 46) = engineData.ignitionCompAirEnable
            txData(writeoffset + 47) = engineData.ignitionCompWaterEnable
            txData(writeoffset + 48) = engineData.ignitionCompStartingEnable
            txData(writeoffset + 49) = engineData.primaryRevLimitType
            txData(writeoffset + 50) = HighByteUI(engineData.primaryRevLimitRpm)
            txData(writeoffset + 51) = LowByteUI(engineData.primaryRevLimitRpm)
            txData(writeoffset + 52) = engineData.secondaryRevLimitType
            txData(writeoffset + 53) = HighByteUI(engineData.secondaryRevLimitRpm)
            txData(writeoffset + 54) = LowByteUI(engineData.secondaryRevLimitRpm)
            txData(writeoffset + 55) = engineData.triggerFilterType
            txData(writeoffset + 56) = HighByteUI(engineData.fuelPumpPrimeTime)
            txData(writeoffset + 57) = LowByteUI(engineData.fuelPumpPrimeTime)
            txData(writeoffset + 58) = engineData.missingToothSensitivityType
            txData(writeoffset + 59) = engineData.canBusRate
            txData(writeoffset + 60) = engineData.canBusChannelList(0)
            txData(writeoffset + 61) = engineData.canBusChannelList(1)
            txData(writeoffset + 62) = engineData.fuelCompStartingEnable
            txData(writeoffset + 63) = HighByteSI(engineData.barometerLoadMax)
            txData(writeoffset + 64) = LowByteUI(engineData.barometerLoadMax)
            txData(writeoffset + 65) = HighByteUI(engineData.barometerRpmMax)
            txData(writeoffset + 66) = LowByteUI(engineData.barometerRpmMax)
            txData(writeoffset + 67) = HighByteUI(engineData.barometerDelayTime)
            txData(writeoffset + 68) = LowByteUI(engineData.barometerDelayTime)
            txData(writeoffset + 69) = HighByteSI(engineData.startingIgnitionAngle)
            txData(writeoffset + 70) = LowByteSI(engineData.startingIgnitionAngle)
            txData(writeoffset + 71) = HighByteUI(engineData.pulse2SyncDelta)
            txData(writeoffset + 72) = LowByteUI(engineData.pulse2SyncDelta)
            txData(writeoffset + 73) = HighByteUI(engineData.pulse2SyncPercent)
            txData(writeoffset + 74) = LowByteUI(engineData.pulse2SyncPercent)
            txData(writeoffset + 75) = engineData.pulse2syncChannel
            txData(writeoffset + 76) = HighByteUI(engineData.pulse2SyncRpm)
            txData(writeoffset + 77) = LowByteUI(engineData.pulse2SyncRpm)
            txData(writeoffset + 78) = engineData.run2SyncEnable
            txData(writeoffset + 79) = engineData.systemDistanceType
            txData(writeoffset + 80) = engineData.tachDutyFlag
            txData(writeoffset + 81) = HighByteUI(engineData.decelFuelCompRpm)
            txData(writeoffset + 82) = LowByteUI(engineData.decelFuelCompRpm)
            txData(writeoffset + 83) = HighByteUI(engineData.decelFuelCompMinTpsPercent)
            txData(writeoffset + 84) = LowByteUI(engineData.decelFuelCompMinTpsPercent)
            txData(writeoffset + 85) = HighByteUI(engineData.decelFuelCompRpmDelta)
            txData(writeoffset + 86) = LowByteUI(engineData.decelFuelCompRpmDelta)
            txData(writeoffset + 87) = HighByteUI(engineData.lambdaPrimaryStochRatio)
            txData(writeoffset + 88) = LowByteUI(engineData.lambdaPrimaryStochRatio)
            txData(writeoffset + 89) = HighByteUI(engineData.lambdaSecondaryStochRatio)
            txData(writeoffset + 90) = LowByteUI(engineData.lambdaSecondaryStochRatio)
            txData(writeoffset + 91) = engineData.lambdaDisplayType
            ' Relative 92 and 93 (absolute 98 and 99) are written as explicit zeros. This keeps
            ' those positions defined, and the SP section begins at absolute 100.
            txData(writeoffset + 92) = 0
            '------------------------ New SP Setup Parameters. ------------------------------
            txData(writeoffset + 93) = 0
            txData(writeoffset + 94) = engineData.airTempSensorChannel
            txData(writeoffset + 95) = engineData.waterTempSensorChannel
            txData(writeoffset + 96) = engineData.barometerRefToManifoldFlag
            txData(writeoffset + 97) = engineData.random2SyncEnable
            txData(writeoffset + 98) = engineData.canBusType
            ' frequencyChannelFilter, cylinderOrder and canBusChannelMapping are read at fixed
            ' indices. Their arrays must have at least 4, 4 and 8 elements, or the element access
            ' throws IndexOutOfRangeException.
            txData(writeoffset + 99) = engineData.frequencyChannelFilter(0)
            txData(writeoffset + 100) = engineData.frequencyChannelFilter(1)
            txData(writeoffset + 101) = engineData.frequencyChannelFilter(2)
            txData(writeoffset + 102) = engineData.frequencyChannelFilter(3)
            txData(writeoffset + 103) = engineData.cylinderOrder(0)
            txData(writeoffset + 104) = engineData.cylinderOrder(1)
            txData(writeoffset + 105) = engineData.cylinderOrder(2)
            txData(writeoffset + 106) = engineData.cylinderOrder(3)
            ' canBusChannelList entries are not laid out in array order. Elements 0 and 1 sit at
            ' relative 60 and 61, 2 and 3 here, 5 at relative 119 and 4 at relative 181.
            txData(writeoffset + 107) = engineData.canBusChannelList(2)
            txData(writeoffset + 108) = engineData.canBusChannelList(3)
            txData(writeoffset + 109) = engineData.canBusChannelMapping(0)
            txData(writeoffset + 110) = engineData.canBusChannelMapping(1)
            txData(writeoffset + 111) = engineData.canBusChannelMapping(2)
            txData(writeoffset + 112) = engineData.canBusChannelMapping(3)
            txData(writeoffset + 113) = engineData.canBusChannelMapping(4)
            txData(writeoffset + 114) = engineData.canBusChannelMapping(5)
            txData(writeoffset + 115) = engineData.canBusChannelMapping(6)
            txData(writeoffset + 116) = engineData.canBusChannelMapping(7)
            txData(writeoffset + 117) = engineData.lambda2SensorChannel
            txData(writeoffset + 118) = engineData.lambda2FilterType
            txData(writeoffset + 119) = engineData.canBusChannelList(5)
            txData(writeoffset + 120) = engineData.pulse2SyncMinFlag
            'spare for additional CanBus
            txData(writeoffset + 121) = 0
            ' Relative 121 to 128 (absolute 127 to 134) are filled with zeros, so those eight
            ' slots always read as 0 in the packet.
            txData(writeoffset + 122) = 0
            txData(writeoffset + 123) = 0
            txData(writeoffset + 124) = 0
            txData(writeoffset + 125) = 0
            txData(writeoffset + 126) = 0
            txData(writeoffset + 127) = 0
            txData(writeoffset + 128) = 0
            txData(writeoffset + 129) = HighByteUI(engineData.startingIgnitionRpm)
            txData(writeoffset + 130) = LowByteUI(engineData.startingIgnitionRpm)
            ' dataAcqSaveList is spread over the whole packet in small groups, ending with element
            ' 21 at absolute 338. The list therefore needs at least 22 elements.
            txData(writeoffset + 131) = engineData.dataAcqSaveList(0)
            txData(writeoffset + 132) = engineData.dataAcqSaveList(1)
            txData(writeoffset + 133) = engineData.dataAcqSaveList(2)
            txData(writeoffset + 134) = engineData.dataAcqSaveList(3)
            txData(writeoffset + 135) = engineData.barometerType
            txData(writeoffset + 136) = engineData.barometerChannel
            txData(writeoffset + 137) = engineData.barometerLatch
            txData(writeoffset + 138) = engineData.fuelCompBaroEnable
            txData(writeoffset + 139) = engineData.ignitionCompBaroEnable
            txData(writeoffset + 140) = engineData.lambda1SensorChannel
            txData(writeoffset + 141) = engineData.lambdaSensorType
            txData(writeoffset + 142) = engineData.triggerPolarityType
            txData(writeoffset + 143) = engineData.triggerPeakType
            txData(writeoffset + 144) = engineData.syncPolarityType
            txData(writeoffset + 145) = engineData.syncPeakType
            txData(writeoffset + 146) = HighByteUI(engineData.primaryRevLimitDeadband)
            txData(writeoffset + 147) = LowByteUI(engineData.primaryRevLimitDeadband)
            txData(writeoffset + 148) = HighByteUI(engineData.secondaryRevLimitDeadband)
            txData(writeoffset + 149) = LowByteUI(engineData.secondaryRevLimitDeadband)
            txData(writeoffset + 150) = engineData.dataAcqStartChannel
            txData(writeoffset + 151) = engineData.dataAcqStartAndOr
            txData(writeoffset + 152) = engineData.dataAcqStartCondition
            ' Each bounds pair is written lower then upper, each as a signed high/low pair. For
            ' example, airTempLowerBounds sits at absolute 159 and 160, and airTempUpperBounds at
            ' 161 and 162.
            txData(writeoffset + 153) = HighByteSI(engineData.airTempLowerBounds)
            txData(writeoffset + 154) = LowByteSI(engineData.airTempLowerBounds)
            txData(writeoffset + 155) = HighByteSI(engineData.airTempUpperBounds)
            txData(writeoffset + 156) = LowByteSI(engineData.airTempUpperBounds)
            txData(writeoffset + 157) = HighByteSI(engineData.waterTempLowerBounds)
            txData(writeoffset + 158) = LowByteSI(engineData.waterTempLowerBounds)
            txData(writeoffset + 159) = HighByteSI(engineData.waterTempUpperBounds)
            txData(writeoffset + 160) = LowByteSI(engineData.waterTempUpperBounds)
            txData(writeoffset + 161) = HighByteSI(engineData.tpsSensorLowerBounds)
            txData(writeoffset + 162) = LowByteSI(engineData.tpsSensorLowerBounds)
            txData(writeoffset + 163) = HighByteSI(engineData.tpsSensorUpperBounds)
            txData(writeoffset + 164) = LowByteSI(engineData.tpsSensorUpperBounds)
            txData(writeoffset + 165) = HighByteSI(engineData.mapSensorLowerBounds)
            txData(writeoffset + 166) = LowByteSI(engineData.mapSensorLowerBounds)
            txData(writeoffset + 167) = HighByteSI(engineData.mapSensorUpperBounds)
            txData(writeoffset + 168) = LowByteSI(engineData.mapSensorUpperBounds)
            txData(writeoffset + 169) = HighByteSI(engineData.barometerLowerBounds)
            txData(writeoffset + 170) = LowByteSI(engineData.barometerLowerBounds)
            txData(writeoffset + 171) = HighByteSI(engineData.barometerUpperBounds)
            txData(writeoffset + 172) = LowByteSI(engineData.barometerUpperBounds)
            txData(writeoffset + 173) = engineData.dataAcqSaveList(4)
            txData(writeoffset + 174) = engineData.dataAcqSaveList(5)
            txData(writeoffset + 175) = engineData.dataAcqSaveList(6)
            txData(writeoffset + 176) = engineData.dataAcqSaveList(7)
            txData(writeoffset + 177) = engineData.dataAcqUpdateCountMax
            txData(writeoffset + 178) = engineData.stagedEnable
            txData(writeoffset + 179) = engineData.stagedLoadIndex
            txData(writeoffset + 180) = engineData.stagedRpmIndex
            txData(writeoffset + 181) = engineData.canBusChannelList(4)
            txData(writeoffset + 182) = engineData.boostRevLimitType
            txData(writeoffset + 183) = HighByteUI(engineData.boostRevLimitMap)
            txData(writeoffset + 184) = LowByteUI(engineData.boostRevLimitMap)
            txData(writeoffset + 185) = HighByteUI(engineData.boostRevLimitDeadband)
            txData(writeoffset + 186) = LowByteUI(engineData.boostRevLimitDeadband)
            txData(writeoffset + 187) = engineData.pwmFrequencyIndexA
            txData(writeoffset + 188) = engineData.pwmFrequencyIndexB
            txData(writeoffset + 189) = engineData.engineType
            txData(writeoffset + 190) = engineData.dataAcqSaveList(8)
            txData(writeoffset + 191) = engineData.modelConfig
            ' n starts at 192, the relative slot just after modelConfig at relative 191 (absolute
            ' 197).
            n = 192
            ' The 4 by 3 table is written row by row, so entry (i, j) lands at relative 192 + 2 *
            ' (3 * i + j). For example, entry (1, 2) goes to relative 202 and 203, which is
            ' absolute 208 and 209. Twelve entries use 24 bytes, leaving n at 216.
            For i = 0 To 3
                For j = 0 To 2 Step 1
                    txData(writeoffset + n) = HighByteUI(engineData.tempSensorResistance(i, j))
                    txData(writeoffset + n + 1) = LowByteUI(engineData.tempSensorResistance(i, j))
                    n += 2
                Next j
            Next i
            ' The base becomes 6 + 216 = 222 (absolute). The next group's relative offsets start
            ' again at 0 from there.
            writeoffset += n

            txData(writeoffset + 0) = engineData.user1TempSensorType
            txData(writeoffset + 1) = engineData.user2TempSensorType
            txData(writeoffset + 2) = engineData.userTempEnable
            txData(writeoffset + 3) = engineData.dataAcqSaveList(9)
            txData(writeoffset + 4) = engineData.dataAcqSaveList(10)
            txData(writeoffset + 5) = engineData.dataAcqSaveList(11)
            txData(writeoffset + 6) = HighByteSI(engineData.mapSensorUpperCal)
            txData(writeoffset + 7) = LowByteSI(engineData.mapSensorUpperCal)
            txData(writeoffset + 8) = HighByteSI(engineData.mapSensorLowerCal)
            txData(writeoffset + 9) = LowByteSI(engineData.mapSensorLowerCal)
            txData(writeoffset + 10) = HighByteSI(engineData.barometerUpperCal)
            txData(writeoffset + 11) = LowByteSI(engineData.barometerUpperCal)
            txData(writeoffset + 12) = HighByteSI(engineData.barometerLowerCal)
            txData(writeoffset + 13) = LowByteSI(engineData.barometerLowerCal)
            txData(writeoffset + 14) = HighByteSI(engineData.ignitionAngleMax)
            txData(writeoffset + 15) = LowByteSI(engineData.ignitionAngleMax)
            txData(writeoffset + 16) = HighByteSI(engineData.ignitionAngleMin)
            txData(writeoffset + 17) = LowByteSI(engineData.ignitionAngleMin)
            txData(writeoffset + 18) = HighByteSI(engineData.dataAcqStartValue)
            txData(writeoffset + 19) = LowByteSI(engineData.dataAcqStartValue)
            txData(writeoffset + 20) = engineData.dataAcqStartGreaterLess
            ' cylinderTooth and cylinderOffsetAngle each contribute 8 one-byte entries, at
            ' absolute 243 to 250 and 251 to 258. Both arrays need at least 8 elements.
            txData(writeoffset + 21) = engineData.cylinderTooth(0)
            txData(writeoffset + 22) = engineData.cylinderTooth(1)
            txData(writeoffset + 23) = engineData.cylinderTooth(2)
            txData(writeoffset + 24) = engineData.cylinderTooth(3)
            txData(writeoffset + 25) = engineData.cylinderTooth(4)
            txData(writeoffset + 26) = engineData.cylinderTooth(5)
            txData(writeoffset + 27) = engineData.cylinderTooth(6)
            txData(writeoffset + 28) = engineData.cylinderTooth(7)
            txData(writeoffset + 29) = engineData.cylinderOffsetAngle(0)
            txData(writeoffset + 30) = engineData.cylinderOffsetAngle(1)
            txData(writeoffset + 31) = engineData.cylinderOffsetAngle(2)
            txData(writeoffset + 32) = engineData.cylinderOffsetAngle(3)
            txData(writeoffset + 33) = engineData.cylinderOffsetAngle(4)
            txData(writeoffset + 34) = engineData.cylinderOffsetAngle(5)
            txData(writeoffset + 35) = engineData.cylinderOffsetAngle(6)
            txData(writeoffset + 36) = engineData.cylinderOffsetAngle(7)
            ' Absolute 259 sits between the cylinder data and the analog filters and is always
            ' written as zero.
            txData(writeoffset + 37) = 0
            txData(writeoffset + 38) = engineData.analogChannelFilter(0)
            txData(writeoffset + 39) = engineData.analogChannelFilter(1)
            txData(writeoffset + 40) = engineData.analogChannelFilter(2)
            txData(writeoffset + 41) = engineData.analogChannelFilter(3)
            txData(writeoffset + 42) = engineData.analogChannelFilter(4)
            txData(writeoffset + 43) = engineData.analogChannelFilter(5)
            txData(writeoffset + 44) = engineData.analogChannelFilter(6)
            txData(writeoffset + 45) = engineData.analogChannelFilter(7)
            txData(writeoffset + 46) = engineData.airTempFilterType
            txData(writeoffset + 47) = engineData.waterTempFilterType
            txData(writeoffset + 48) = engineData.mapFilterType
            txData(writeoffset + 49) = engineData.tpsFilterType
            txData(writeoffset + 50) = engineData.baroFilterType
            txData(writeoffset + 51) = engineData.lambda1FilterType
            ' The base advances to 274 (222 + 52), where the password bytes start.
            writeoffset += 52
            ' One byte is copied per element, from index 0 to UBound, starting at absolute 274.
            ' Because the next group is placed at the fixed index 296, only elements 0 to 21 have
            ' slots of their own. A shorter array leaves the remaining slots at zero. An array
            ' that is Nothing makes UBound throw.
            For i = 0 To UBound(engineData.basicModePassword)
                txData(writeoffset + i) = engineData.basicModePassword(i)
            Next i
            ' build fdata to list number of gauges to display and their settings
            writeoffset = 296
            ' The base was reset to the absolute value 296 rather than advanced, so this group's
            ' position does not depend on the password length. user needs 8 elements; each enable
            ' flag takes one byte at absolute 296 to 303.
            txData(writeoffset + 0) = engineData.user(0).enable
            txData(writeoffset + 1) = engineData.user(1).enable
            txData(writeoffset + 2) = engineData.user(2).enable
            txData(writeoffset + 3) = engineData.user(3).enable
            txData(writeoffset + 4) = engineData.user(4).enable
            txData(writeoffset + 5) = engineData.user(5).enable
            txData(writeoffset + 6) = engineData.user(6).enable
            txData(writeoffset + 7) = engineData.user(7).enable
            txData(writeoffset + 8) = engineData.dataExpanderMode
            txData(writeoffset + 9) = engineData.dataAcqSaveList(12)
            txData(writeoffset + 10) = engineData.dataAcqSaveList(13)
            txData(writeoffset + 11) = engineData.dataAcqSaveList(14)
            ' The base moves to 308, just past dataAcqSaveList(14) at absolute 307.
            writeoffset += 12
            ' Eight sensor out-of-range values follow as signed high/low pairs at absolute 308 to
            ' 323. dataAcqSaveList 15 to 19 then fill 324 to 328.
            txData(writeoffset + 0) = HighByteSI(engineData.airTempSensorOutOfRangeValue)
            txData(writeoffset + 1) = LowByteSI(engineData.airTempSensorOutOfRangeValue)
            txData(writeoffset + 2) = HighByteSI(engineData.waterTempSensorOutOfRangeValue)
            txData(writeoffset + 3) = LowByteSI(engineData.waterTempSensorOutOfRangeValue)
            txData(writeoffset + 4) = HighByteSI(engineData.mapSensorOutOfRangeValue)
            txData(writeoffset + 5) = LowByteSI(engineData.mapSensorOutOfRangeValue)
            txData(writeoffset + 6) = HighByteSI(engineData.tpsSensorOutOfRangeValue)
            txData(writeoffset + 7) = LowByteSI(engineData.tpsSensorOutOfRangeValue)
            txData(writeoffset + 8) = HighByteSI(engineData.barometerSensorOutOfRangeValue)
            txData(writeoffset + 9) = LowByteSI(engineData.barometerSensorOutOfRangeValue)
            txData(writeoffset + 10) = HighByteSI(engineData.lambda1SensorOutOfRangeValue)
            txData(writeoffset + 11) = LowByteSI(engineData.lambda1SensorOutOfRangeValue)
            txData(writeoffset + 12) = HighByteSI(engineData.lambda2SensorOutOfRangeValue)
            txData(writeoffset + 13) = LowByteSI(engineData.lambda2SensorOutOfRangeValue)
            txData(writeoffset + 14) = HighByteSI(engineData.mafSensorOutOfRangeValue)
            txData(writeoffset + 15) = LowByteSI(engineData.mafSensorOutOfRangeValue)
            txData(writeoffset + 16) = engineData.dataAcqSaveList(15)
            txData(writeoffset + 17) = engineData.dataAcqSaveList(16)
            txData(writeoffset + 18) = engineData.dataAcqSaveList(17)
            txData(writeoffset + 19) = engineData.dataAcqSaveList(18)
            txData(writeoffset + 20) = engineData.dataAcqSaveList(19)
            ' The analog calibration pairs occupy absolute 329 to 336. The last two writes fill
            ' 337 and 338, so absolute 339 through 356 are sent as zeros.
            txData(writeoffset + 21) = HighByteSI(engineData.airTempAnalogCal1)
            txData(writeoffset + 22) = LowByteSI(engineData.airTempAnalogCal1)
            txData(writeoffset + 23) = HighByteSI(engineData.airTempAnalogCal2)
            txData(writeoffset + 24) = LowByteSI(engineData.airTempAnalogCal2)
            txData(writeoffset + 25) = HighByteSI(engineData.waterTempAnalogCal1)
            txData(writeoffset + 26) = LowByteSI(engineData.waterTempAnalogCal1)
            txData(writeoffset + 27) = HighByteSI(engineData.waterTempAnalogCal2)
            txData(writeoffset + 28) = LowByteSI(engineData.waterTempAnalogCal2)
            txData(writeoffset + 29) = engineData.dataAcqSaveList(20)
            txData(writeoffset + 30) = engineData.dataAcqSaveList(21)
            ' write setup block to ecu
            rxData = SendUdpData(txData, -1)
            ' CheckForOK's result is stored as-is in writeFailed and becomes the function's return
            ' value without further interpretation here.
            writeFailed = CheckForOK(rxData)
        End If
        ' Assigning to the function name sets the return value. The offline branch yields True,
        ' and the online branch yields the CheckForOK result.
        WriteSetupBlock = writeFailed

    End Function ' WriteSetupBlock

End Module
