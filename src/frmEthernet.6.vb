' Requests a block of ECU settings over UDP and unpacks the reply into the shared engineData
' structure and the module-level boardId and daughterBoardID. ReadOther sends a short fixed
' request through sendingUdpClient and waits on receivingUdpClient for the answer. It decodes the
' answer only when the datagram is exactly 700 bytes long. Fields are read at fixed or running
' offsets, with two-byte values taken high byte first and some pairs handed to
' SignedIntConversion. After a successful decode, SetupUnits and updateAllFormsWithLambdaUnits run
' so that unit-dependent displays pick up the new values, and the Boolean result tells the caller
' whether this happened.
Partial Module frmEthernet


    ''' <summary>
    ''' Returns True only when the ECU is online and a 700-byte reply arrives and is decoded. Being
    ''' offline, a failed receive, or a reply of any other length returns False and leaves
    ''' engineData, boardId and daughterBoardID untouched.
    ''' </summary>
    Public Function ReadOther() As Boolean
        ' One-byte placeholder that stands in as the reply when Receive throws, so the length test
        ' below fails and nothing is decoded.
        Dim ReceiveByte(0) As Byte
        ' Five-byte request; an upper bound of 4 gives indices 0 through 4.
        Dim SendByte(4) As Byte
        Dim tempByte As Integer
        Dim byteIndex As Integer

        Dim RxByteArray() As Byte
        Dim result As Boolean = False


        ' The request is P, E, a size byte of 8, a separator and a trailing zero, so the datagram
        ' sent is 80, 69, 8, 124, 0.
        SendByte(0) = Asc("P")       'p
        SendByte(1) = Asc("E")       'e
        SendByte(2) = 8             ' size
        SendByte(3) = Asc("|")       '|

        SendByte(4) = 0

        ' While ecuOnline is False nothing is sent or received, and the method returns False at
        ' once.
        If (ecuOnline) Then
            sendingUdpClient.Send(SendByte, SendByte.Length)

            Try
                ' Receive blocks until a datagram arrives and fills myIpEndPoint with the sender's
                ' address.
                RxByteArray = receivingUdpClient.Receive(myIpEndPoint)
            Catch
                ' Any exception from Receive lands here, including a timeout if one is set on the
                ' client.
                RxByteArray = ReceiveByte
            End Try

            ' Decoding starts at offset 5, so bytes 0 through 4 of the reply are not read.
            byteIndex = 5
            ' Every offset below assumes this exact size. All reads, including those whose count
            ' comes from the sizes of engineData arrays, must stay at or below index 699.
            If (RxByteArray.Length = 700) Then
                ' The first block is single bytes at fixed offsets from 5 onward, each stored as
                ' read.
                engineData.systemTempType = RxByteArray(byteIndex + 0)
                engineData.systemPressureType = RxByteArray(byteIndex + 1)
                engineData.modelSpecificSetup = RxByteArray(byteIndex + 2)
                engineData.loadType = RxByteArray(byteIndex + 3)
                engineData.numberOfTachPulsesType = RxByteArray(byteIndex + 4)
                engineData.numberOfCylindersType = RxByteArray(byteIndex + 5)
                engineData.mapSensorType = RxByteArray(byteIndex + 6)
                engineData.tpsSensorType = RxByteArray(byteIndex + 7)
                engineData.airTempSensorType = RxByteArray(byteIndex + 8)
                engineData.waterTempSensorType = RxByteArray(byteIndex + 9)
                engineData.triggerWheelType = RxByteArray(byteIndex + 10)
                engineData.triggerSensorType = RxByteArray(byteIndex + 11)
                engineData.syncPulsesType = RxByteArray(byteIndex + 12)
                engineData.syncSensorType = RxByteArray(byteIndex + 13)
                engineData.injectionType = RxByteArray(byteIndex + 14)
                engineData.openTimeRangeType = RxByteArray(byteIndex + 15)
                engineData.ignitionType = RxByteArray(byteIndex + 16)
                engineData.triggerFilterType = RxByteArray(byteIndex + 17)
                ' Not carried in the reply; it is reset to zero on each successful read.
                engineData.triggerReferenceAngle = 0
                ' boardId and daughterBoardID are module-level values rather than engineData
                ' fields, and both are overwritten from the reply.
                boardId = RxByteArray(byteIndex + 18)
                engineData.missingToothSensitivityType = RxByteArray(byteIndex + 19)
                engineData.everyOtherRevOpenTimeEnable = RxByteArray(byteIndex + 20)
                ' Two-byte fields are high byte first: bytes 1 and 44 give 1 * 256 + 44 = 300, and
                ' the largest possible value is 65535.
                engineData.everOtherRevOpenTime = RxByteArray(byteIndex + 21) * 256 + RxByteArray(byteIndex + 22)
                daughterBoardID = RxByteArray(byteIndex + 23)
                engineData.tpsSensorMaxVolts = RxByteArray(byteIndex + 24) * 256 + RxByteArray(byteIndex + 25)
                engineData.tpsSensorMinVolts = RxByteArray(byteIndex + 26) * 256 + RxByteArray(byteIndex + 27)
                engineData.minOpenTime = RxByteArray(byteIndex + 28) * 256 + RxByteArray(byteIndex + 29)
                engineData.peakCurrent = RxByteArray(byteIndex + 30) * 256 + RxByteArray(byteIndex + 31)
                engineData.holdCurrent = RxByteArray(byteIndex + 32) * 256 + RxByteArray(byteIndex + 33)
                engineData.peakAndHoldEnable = RxByteArray(byteIndex + 34)
                engineData.syncTooth = RxByteArray(byteIndex + 35)
                engineData.ignitionCompMapEnable = RxByteArray(byteIndex + 36)
                engineData.fuelCompMapEnable = RxByteArray(byteIndex + 37)
                engineData.fuelEnable = RxByteArray(byteIndex + 38)
                engineData.fuelCompAirEnable = RxByteArray(byteIndex + 39)
                engineData.fuelCompWaterEnable = RxByteArray(byteIndex + 40)
                engineData.fuelCompBatteryEnable = RxByteArray(byteIndex + 41)
                engineData.fuelCompStartingEnable = RxByteArray(byteIndex + 42)
                engineData.fuelCompAccelEnable = RxByteArray(byteIndex + 43)
                engineData.fuelCompDecelEnable = RxByteArray(byteIndex + 44)
                engineData.ignitionEnable = RxByteArray(byteIndex + 45)
                engineData.ignitionCompAirEnable = RxByteArray(byteIndex + 46)
                engineData.ignitionCompWaterEnable = RxByteArray(byteIndex + 47)
                engineData.ignitionCompStartingEnable = RxByteArray(byteIndex + 48)
                engineData.primaryRevLimitType = RxByteArray(byteIndex + 49)
                engineData.primaryRevLimitRpm = RxByteArray(byteIndex + 50) * 256 + RxByteArray(byteIndex + 51)
                engineData.secondaryRevLimitType = RxByteArray(byteIndex + 52)
                engineData.secondaryRevLimitRpm = RxByteArray(byteIndex + 53) * 256 + RxByteArray(byteIndex + 54)
                engineData.startingIgnitionRpm = 0
                engineData.systemDistanceType = RxByteArray(byteIndex + 55)
                engineData.tachDutyFlag = RxByteArray(byteIndex + 56)
                ' From here the offsets run on from tempByte, so where each later field sits
                ' depends on how many battery compensation points the loop reads.
                tempByte = byteIndex + 57
                ' The loop includes batteryFuelCompPoints itself, so it reads that value plus one
                ' pairs. With 7 it reads 16 bytes and leaves tempByte at 78, which is byteIndex +
                ' 73.
                For index = 0 To engineData.batteryFuelCompPoints
                    engineData.batteryFuelCompArray(index) = RxByteArray(tempByte) * 256 + RxByteArray(tempByte + 1)
                    tempByte = tempByte + 2
                Next index
                engineData.fuelPumpPrimeTime = RxByteArray(tempByte) * 256 + RxByteArray(tempByte + 1)
                engineData.airTempSensorChannel = RxByteArray(tempByte + 2)
                engineData.waterTempSensorChannel = RxByteArray(tempByte + 3)
                ' The byte at tempByte + 4 is not read; the lambda 2 calibration starts at
                ' tempByte + 5.
                engineData.lambda2Cal_0V = RxByteArray(tempByte + 5) * 256 + RxByteArray(tempByte + 6)
                engineData.lambda2Cal_5V = RxByteArray(tempByte + 7) * 256 + RxByteArray(tempByte + 8)
                engineData.lambda2Cal_1_Lambda_Volt = RxByteArray(tempByte + 9) * 256 + RxByteArray(tempByte + 10)
                engineData.lambda2SensorChannel = RxByteArray(tempByte + 11)
                engineData.lambda2LowerBounds = RxByteArray(tempByte + 12) * 256 + RxByteArray(tempByte + 13)
                engineData.lambda2UpperBounds = RxByteArray(tempByte + 14) * 256 + RxByteArray(tempByte + 15)
                engineData.lambda2SensorChannel = RxByteArray(tempByte + 16)
                engineData.lambda2FilterType = RxByteArray(tempByte + 17)
                engineData.lambda2InjectorMapping = RxByteArray(tempByte + 18)
                engineData.run2SyncEnable = RxByteArray(tempByte + 19)
                engineData.pulse2SyncRpm = RxByteArray(tempByte + 20) * 256 + RxByteArray(tempByte + 21)
                engineData.pulse2SyncDelta = RxByteArray(tempByte + 22) * 256 + RxByteArray(tempByte + 23)
                engineData.pulse2SyncPercent = RxByteArray(tempByte + 24) * 256 + RxByteArray(tempByte + 25)
                engineData.pulse2syncChannel = RxByteArray(tempByte + 26)
                engineData.decelFuelCompRpm = RxByteArray(tempByte + 27) * 256 + RxByteArray(tempByte + 28)
                engineData.decelFuelCompMinTpsPercent = RxByteArray(tempByte + 29) * 256 + RxByteArray(tempByte + 30)
                engineData.decelFuelCompRpmDelta = RxByteArray(tempByte + 31) * 256 + RxByteArray(tempByte + 32)
                ' Fields decoded through SignedIntConversion take the same high and low byte pair
                ' as the unsigned fields; only the combining is left to that function.
                engineData.barometerLoadMax = SignedIntConversion(RxByteArray(tempByte + 33), RxByteArray(tempByte + 34))
                engineData.barometerRpmMax = RxByteArray(tempByte + 35) * 256 + RxByteArray(tempByte + 36)
                engineData.barometerDelayTime = RxByteArray(tempByte + 37) * 256 + RxByteArray(tempByte + 38)
                engineData.lambdaEnableDelayTime = RxByteArray(tempByte + 39) * 256 + RxByteArray(tempByte + 40)
                engineData.airTempSensorOutOfRangeValue = SignedIntConversion(RxByteArray(tempByte + 41), RxByteArray(tempByte + 42))
                engineData.waterTempSensorOutOfRangeValue = SignedIntConversion(RxByteArray(tempByte + 43), RxByteArray(tempByte + 44))
                engineData.mapSensorOutOfRangeValue = SignedIntConversion(RxByteArray(tempByte + 45), RxByteArray(tempByte + 46))
                engineData.random2SyncEnable = RxByteArray(tempByte + 47)
                ' Exactly four cylinderOrder entries are read, one byte each, at consecutive
                ' offsets.
                engineData.cylinderOrder(0) = RxByteArray(tempByte + 48)
                engineData.cylinderOrder(1) = RxByteArray(tempByte + 49)
                engineData.cylinderOrder(2) = RxByteArray(tempByte + 50)
                engineData.cylinderOrder(3) = RxByteArray(tempByte + 51)
                engineData.tpsSensorOutOfRangeValue = SignedIntConversion(RxByteArray(tempByte + 52), RxByteArray(tempByte + 53))
                engineData.barometerSensorOutOfRangeValue = SignedIntConversion(RxByteArray(tempByte + 54), RxByteArray(tempByte + 55))
                engineData.lambda1SensorOutOfRangeValue = SignedIntConversion(RxByteArray(tempByte + 56), RxByteArray(tempByte + 57))
                engineData.lambda2SensorOutOfRangeValue = SignedIntConversion(RxByteArray(tempByte + 58), RxByteArray(tempByte + 59))
                engineData.mafSensorOutOfRangeValue = SignedIntConversion(RxByteArray(tempByte + 60), RxByteArray(tempByte + 61))
                ' Save-list entries are placed one by one and out of index order, because the
                ' reply carries them at these positions rather than as a contiguous block.
                engineData.dataAcqSaveList(21) = RxByteArray(tempByte + 62)
                engineData.dataAcqSaveList(19) = RxByteArray(tempByte + 63)
                engineData.dataAcqSaveList(20) = RxByteArray(tempByte + 64)
                ' byteIndex is reused as the running offset from here on, replacing its starting
                ' value of 5.
                byteIndex = tempByte + 65
                ' The number of digital input bytes read equals the length of digitalInputType, so
                ' resizing that array moves every later field.
                For index = 0 To UBound(engineData.digitalInputType)
                    engineData.digitalInputType(index) = RxByteArray(byteIndex)
                    byteIndex = byteIndex + 1
                Next
                ' CAN settings come as type and rate, list entries 0 to 3, eight mapping bytes,
                ' and then list entries 4 and 5 after the mappings.
                engineData.canBusType = RxByteArray(byteIndex)
                engineData.canBusRate = RxByteArray(byteIndex + 1)
                engineData.canBusChannelList(0) = RxByteArray(byteIndex + 2)
                engineData.canBusChannelList(1) = RxByteArray(byteIndex + 3)
                engineData.canBusChannelList(2) = RxByteArray(byteIndex + 4)
                engineData.canBusChannelList(3) = RxByteArray(byteIndex + 5)
                engineData.canBusChannelMapping(0) = RxByteArray(byteIndex + 6)
                engineData.canBusChannelMapping(1) = RxByteArray(byteIndex + 7)
                engineData.canBusChannelMapping(2) = RxByteArray(byteIndex + 8)
                engineData.canBusChannelMapping(3) = RxByteArray(byteIndex + 9)
                engineData.canBusChannelMapping(4) = RxByteArray(byteIndex + 10)
                engineData.canBusChannelMapping(5) = RxByteArray(byteIndex + 11)
                engineData.canBusChannelMapping(6) = RxByteArray(byteIndex + 12)
                engineData.canBusChannelMapping(7) = RxByteArray(byteIndex + 13)
                engineData.canBusChannelList(4) = RxByteArray(byteIndex + 14)
                engineData.canBusChannelList(5) = RxByteArray(byteIndex + 15)
                engineData.pulse2SyncMinFlag = RxByteArray(byteIndex + 16)
                ' Jumps over byteIndex + 17 through byteIndex + 29, which are not read, to the
                ' start of the extra values.
                byteIndex = byteIndex + 30
                For index = 0 To 7
                    ' Eight unsigned two-byte extras come first, then eight signed ones, 32 bytes
                    ' in all.
                    engineData.UIextraS(index) = RxByteArray(byteIndex) * 256 + RxByteArray(byteIndex + 1)
                    byteIndex = byteIndex + 2
                Next
                For index = 0 To 7
                    engineData.SIextraS(index) = SignedIntConversion(RxByteArray(byteIndex), RxByteArray(byteIndex + 1))
                    byteIndex = byteIndex + 2
                Next
                ' One signed pair is read for each fuelAngleArray element, so this array's size
                ' also shifts everything after it.
                For index = 0 To UBound(engineData.fuelAngleArray)
                    engineData.fuelAngleArray(index) = SignedIntConversion(RxByteArray(byteIndex), RxByteArray(byteIndex + 1))
                    byteIndex = byteIndex + 2
                Next index

                For index = 0 To 7
                    ' Eight analog channel filter bytes, one per channel.
                    engineData.analogChannelFilter(index) = RxByteArray(byteIndex)
                    byteIndex = byteIndex + 1
                Next index

                engineData.airTempFilterType = RxByteArray(byteIndex)
                engineData.waterTempFilterType = RxByteArray(byteIndex + 1)
                engineData.mapFilterType = RxByteArray(byteIndex + 2)
                engineData.tpsFilterType = RxByteArray(byteIndex + 3)
                engineData.baroFilterType = RxByteArray(byteIndex + 4)
                engineData.lambda1FilterType = RxByteArray(byteIndex + 5)
                engineData.frequencyChannelFilter(0) = RxByteArray(byteIndex + 6)
                engineData.frequencyChannelFilter(1) = RxByteArray(byteIndex + 7)
                engineData.frequencyChannelFilter(2) = RxByteArray(byteIndex + 8)
                engineData.frequencyChannelFilter(3) = RxByteArray(byteIndex + 9)
                tempByte = byteIndex + 10
                ' The table is read with the first dimension outer and the second inner, so
                ' consecutive pairs fill one row. Upper bounds of 2 and 3 would take 12 pairs, or
                ' 24 bytes.
                For index = 0 To UBound(engineData.tcDesiredArray.array, 1)
                    For index2 = 0 To UBound(engineData.tcDesiredArray.array, 2)
                        engineData.tcDesiredArray.array(index, index2) = SignedIntConversion(RxByteArray(tempByte), RxByteArray(tempByte + 1))
                        tempByte += 2
                    Next
                Next
                ' The axis values follow the table body: all of xArray, then all of yArray, each
                ' element a signed pair.
                For index = 0 To UBound(engineData.tcDesiredArray.xArray)
                    engineData.tcDesiredArray.xArray(index) = SignedIntConversion(RxByteArray(tempByte), RxByteArray(tempByte + 1))
                    tempByte += 2
                Next
                For index = 0 To UBound(engineData.tcDesiredArray.yArray)
                    engineData.tcDesiredArray.yArray(index) = SignedIntConversion(RxByteArray(tempByte), RxByteArray(tempByte + 1))
                    tempByte += 2
                Next
                ' The axis type bytes come straight after the last yArray pair.
                engineData.tcDesiredArray.xType = RxByteArray(tempByte)
                engineData.tcDesiredArray.yType = RxByteArray(tempByte + 1)
                engineData.tcMinTps = SignedIntConversion(RxByteArray(tempByte + 2), RxByteArray(tempByte + 3))
                engineData.tcMinNonDrivenSpeed = RxByteArray(tempByte + 4) * 256 + RxByteArray(tempByte + 5)
                engineData.lambdaPrimaryStochRatio = RxByteArray(tempByte + 6) * 256 + RxByteArray(tempByte + 7)
                engineData.lambdaSecondaryStochRatio = RxByteArray(tempByte + 8) * 256 + RxByteArray(tempByte + 9)
                engineData.lambdaDisplayType = RxByteArray(tempByte + 10)
                engineData.lambdaMaxNegTpsRate = SignedIntConversion(RxByteArray(tempByte + 11), RxByteArray(tempByte + 12))
                engineData.lambdaTempSensorType = RxByteArray(tempByte + 13)
                ' The byte at tempByte + 14 is not read; the four filter types occupy tempByte +
                ' 15 through + 18, and tempByte then advances by 19 to the byte after them.
                engineData.tcFilterType(0) = RxByteArray(tempByte + 15)
                engineData.tcFilterType(1) = RxByteArray(tempByte + 16)
                engineData.tcFilterType(2) = RxByteArray(tempByte + 17)
                engineData.tcFilterType(3) = RxByteArray(tempByte + 18)
                tempByte = tempByte + 19
                ' One byte is read per test-light flag, with the count taken from the array's
                ' upper bound.
                For index = 0 To UBound(engineData.digitalOutputTestLightFlag)
                    engineData.digitalOutputTestLightFlag(index) = RxByteArray(tempByte)
                    tempByte = tempByte + 1
                Next
                engineData.dataExpanderMode = RxByteArray(tempByte)
                engineData.dataAcqSaveList(12) = RxByteArray(tempByte + 1)
                engineData.dataAcqSaveList(13) = RxByteArray(tempByte + 2)
                engineData.dataAcqSaveList(14) = RxByteArray(tempByte + 3)
                engineData.cylinderCompIgnitionType = RxByteArray(tempByte + 4)
                tempByte = tempByte + 5
                ' Input breakpoints come first, then the value table, read row by row in the same
                ' order as the traction control table.
                For index = 0 To UBound(engineData.cylinderCompIgnitionInputArray)
                    engineData.cylinderCompIgnitionInputArray(index) = SignedIntConversion(RxByteArray(tempByte), RxByteArray(tempByte + 1))
                    tempByte = tempByte + 2
                Next
                For index = 0 To UBound(engineData.cylinderCompIgnitionValueArray, 1)
                    For index2 = 0 To UBound(engineData.cylinderCompIgnitionValueArray, 2)
                        engineData.cylinderCompIgnitionValueArray(index, index2) = SignedIntConversion(RxByteArray(tempByte), RxByteArray(tempByte + 1))
                        tempByte = tempByte + 2
                    Next
                Next
                ' More save-list entries come from this block, after the ones placed earlier at
                ' other positions.
                engineData.dataAcqSaveList(15) = RxByteArray(tempByte)
                engineData.dataAcqSaveList(16) = RxByteArray(tempByte + 1)
                engineData.dataAcqSaveList(17) = RxByteArray(tempByte + 2)
                engineData.dataAcqSaveList(18) = RxByteArray(tempByte + 3)
                engineData.dataAcqSaveList(19) = RxByteArray(tempByte + 4)
                engineData.tcArmChannel = RxByteArray(tempByte + 5)
                engineData.tcArmInvertFlag = RxByteArray(tempByte + 6)
                engineData.tcArmValue = SignedIntConversion(RxByteArray(tempByte + 7), RxByteArray(tempByte + 8))
                engineData.airTempAnalogCal1 = SignedIntConversion(RxByteArray(tempByte + 9), RxByteArray(tempByte + 10))
                engineData.airTempAnalogCal2 = SignedIntConversion(RxByteArray(tempByte + 11), RxByteArray(tempByte + 12))
                engineData.waterTempAnalogCal1 = SignedIntConversion(RxByteArray(tempByte + 13), RxByteArray(tempByte + 14))
                engineData.waterTempAnalogCal2 = SignedIntConversion(RxByteArray(tempByte + 15), RxByteArray(tempByte + 16))
                ' Steps past the 17 bytes just read so that the transport values start from a
                ' fresh base.
                tempByte = tempByte + 17
                ' The last block is four signed transport values followed by four signed load
                ' values, 16 bytes ending at tempByte + 15.
                engineData.lambdaTransportValue(0) = SignedIntConversion(RxByteArray(tempByte), RxByteArray(tempByte + 1))
                engineData.lambdaTransportValue(1) = SignedIntConversion(RxByteArray(tempByte + 2), RxByteArray(tempByte + 3))
                engineData.lambdaTransportValue(2) = SignedIntConversion(RxByteArray(tempByte + 4), RxByteArray(tempByte + 5))
                engineData.lambdaTransportValue(3) = SignedIntConversion(RxByteArray(tempByte + 6), RxByteArray(tempByte + 7))
                engineData.lambdaTransportLoad(0) = SignedIntConversion(RxByteArray(tempByte + 8), RxByteArray(tempByte + 9))
                engineData.lambdaTransportLoad(1) = SignedIntConversion(RxByteArray(tempByte + 10), RxByteArray(tempByte + 11))
                engineData.lambdaTransportLoad(2) = SignedIntConversion(RxByteArray(tempByte + 12), RxByteArray(tempByte + 13))
                engineData.lambdaTransportLoad(3) = SignedIntConversion(RxByteArray(tempByte + 14), RxByteArray(tempByte + 15))
                ' Units and form displays are refreshed only after a complete decode, so they see
                ' the new settings, including the lambda fields read above.
                SetupUnits()
                updateAllFormsWithLambdaUnits()
                ' This is set last, so True means every assignment above ran without throwing.
                result = True
            End If
        End If
        Return result
    End Function


End Module
