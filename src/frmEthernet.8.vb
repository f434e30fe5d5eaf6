' Moves engine settings held in frmGlobal.engineData between this program and a networked unit
' over UDP, so the unit and the in-memory copy stay in step. ReadIdle sends a short request, waits
' for one datagram on receivingUdpClient and unpacks a 300-byte reply into the iac fields.
' WriteIdle packs those fields into a message, and WriteTractionControl does the same for the tc
' fields; both hand the message to SendUdpData and return what CheckForOK makes of the reply.
' Every message begins with 'P', 'E', a command character and '|'. When frmGlobal.ecuOnline is
' False none of the three sends anything.
Option Strict Off
Option Explicit On

Imports System.Net
Imports System.Net.Sockets

Partial Module frmEthernet

    ''' <summary>
    ''' Returns True only when a reply of exactly 300 bytes arrives and has been copied into
    ''' frmGlobal.engineData. It returns False when offline, when Receive throws, or when the reply
    ''' has any other length, and in those cases it leaves engineData untouched.
    ''' </summary>
    Function ReadIdle() As Boolean

        Dim i As Integer
        Dim offset As Integer

        Dim index As Integer
        ' One-byte fallback reply, used when Receive throws, so that the length test below rejects
        ' it.
        Dim tempData(0) As Byte
        Dim receiveBytes() As Byte
        ' Upper bound 4 gives a five-byte request: the four header characters and a trailing zero
        ' byte.
        Dim packet(4) As Byte
        Dim retVal As Boolean

        retVal = False

        packet(0) = Asc("P")
        packet(1) = Asc("E")
        packet(2) = Asc("D")
        packet(3) = Asc("|")
        packet(4) = 0

        If frmGlobal.ecuOnline = True Then
            sendingUdpClient.Send(packet, packet.Length)

            Try
                ' Blocks until a datagram arrives or the client throws, for example on a receive
                ' timeout set elsewhere. myIpEndPoint is passed ByRef and is overwritten with the
                ' sender's endpoint.
                receiveBytes = receivingUdpClient.Receive(myIpEndPoint)
            Catch
                ' Any exception is swallowed here. The one-byte array fails the 300-byte test, so
                ' the function returns False instead of propagating the error.
                receiveBytes = tempData
            End Try

            ' Only an exact length is accepted. The furthest byte read below is at absolute
            ' position 254, so every index used stays inside a 300-byte reply.
            If receiveBytes.Length = 300 Then


                ' Fields start at byte 5. Bytes 0 to 4 of the reply are not checked, so a reply to
                ' a different command with the same length would still be parsed.
                offset = 5

                With frmGlobal.engineData

                    .iacEnable = receiveBytes(offset)
                    .iacPolarity = receiveBytes(offset + 1)
                    .iacType = receiveBytes(offset + 2)
                    .iacMode = receiveBytes(offset + 3)
                    ' Two-byte values are passed to SignedIntConversion with the lower-positioned
                    ' byte first, the same high-then-low order that WriteIdle uses when it packs
                    ' them.
                    .iacDesiredPositionManual = SignedIntConversion(receiveBytes(offset + 4), receiveBytes(offset + 5))
                    .iacGainP = SignedIntConversion(receiveBytes(offset + 6), receiveBytes(offset + 7))
                    .iacGainI = SignedIntConversion(receiveBytes(offset + 8), receiveBytes(offset + 9))
                    .iacGainD = SignedIntConversion(receiveBytes(offset + 10), receiveBytes(offset + 11))
                    .iacRpmDeadBand = SignedIntConversion(receiveBytes(offset + 12), receiveBytes(offset + 13))
                    .iacMaxLoad = SignedIntConversion(receiveBytes(offset + 14), receiveBytes(offset + 15))
                    .iacRpmStart = SignedIntConversion(receiveBytes(offset + 16), receiveBytes(offset + 17))
                    .iacMinPosition = SignedIntConversion(receiveBytes(offset + 18), receiveBytes(offset + 19))
                    .iacMaxPosition = SignedIntConversion(receiveBytes(offset + 20), receiveBytes(offset + 21))
                    .iacStartTime = SignedIntConversion(receiveBytes(offset + 22), receiveBytes(offset + 23))
                    .iacRpmFilterType = receiveBytes(offset + 24)
                    .iacLoadType = receiveBytes(offset + 25)
                    .iacFiveWireUserOtherPortsFlag = receiveBytes(offset + 26)
                    .iacTempType = receiveBytes(offset + 27)
                    .iacRangeExtender = receiveBytes(offset + 28)

                    ' The seven two-byte bump entries fill offset+29 to offset+42, which is why
                    ' iacMaxRpm is read at offset+43.
                    index = offset + 29

                    For i = 0 To 6
                        .iacRpmBump(i) = SignedIntConversion(receiveBytes(index), receiveBytes(index + 1))
                        index += 2
                    Next i

                    .iacMaxRpm = SignedIntConversion(receiveBytes(offset + 43), receiveBytes(offset + 44))
                    .iacPowerLevelType = receiveBytes(offset + 45)
                    .iacStepRateType = receiveBytes(offset + 46)
                    .iacIgnCompEnable = receiveBytes(offset + 47)
                    .iacControlTime = receiveBytes(offset + 48)

                    ' Byte offset+49 is never read. The load array starts at offset+50 and ends at
                    ' offset+57; the 4×8 park table then runs from offset+58 to offset+89.
                    index = offset + 50

                    For i = 0 To 3
                        .iacLoadArray(i) = SignedIntConversion(receiveBytes(index), receiveBytes(index + 1))
                        index += 2
                    Next i

                    ' The park table is read row by row: j selects the row and i the column, eight
                    ' bytes per row. WriteIdle emits it in the same order.
                    For j As Integer = 0 To 3
                        For i = 0 To 7
                            .iacParkArray(j, i) = receiveBytes(index)
                            index += 1
                        Next i
                    Next j

                    For i = 0 To 7
                        .iacTempArray(i) = SignedIntConversion(receiveBytes(index), receiveBytes(index + 1))
                        index += 2
                    Next i

                    For i = 0 To 7
                        .iacTargetRpmArray(i) = SignedIntConversion(receiveBytes(index), receiveBytes(index + 1))
                        index += 2
                    Next i

                    For i = 0 To 7
                        .iacStartPositionArray(i) = receiveBytes(index)
                        index += 1
                    Next i

                    ' At this point index is offset+130, just past the eight start-position bytes.
                    .iacDisableChannel = receiveBytes(index)
                    .iacDisableCondition = receiveBytes(index + 1)
                    .iacDisableValue = SignedIntConversion(receiveBytes(index + 2), receiveBytes(index + 3))

                    .iacAdaptiveEnable = receiveBytes(index + 4)
                    .iacAdaptiveMinTemp = SignedIntConversion(receiveBytes(index + 5), receiveBytes(index + 6))

                    ' Adding 8 instead of 7 skips byte index+7, so the ignition target error array
                    ' starts at offset+138.
                    index += 8

                    For i = 0 To 7
                        .iacIgnTargetErrorArray(i) = SignedIntConversion(receiveBytes(index), receiveBytes(index + 1))
                        index += 2
                    Next i

                    For i = 0 To 7
                        .iacIgnCompArray(i) = SignedIntConversion(receiveBytes(index), receiveBytes(index + 1))
                        index += 2
                    Next i

                    ' index is offset+170 here, after two eight-entry two-byte arrays.
                    .iacAdaptivePosition = SignedIntConversion(receiveBytes(index), receiveBytes(index + 1))

                    .iacAdaptiveMaxTemp = SignedIntConversion(receiveBytes(index + 2), receiveBytes(index + 3))
                    ' Unsigned values are combined as high*256+low. For example, bytes 1 and 44
                    ' give 300, and 255 and 255 give 65535, the largest value CUShort accepts.
                    .iacUpdateRatePark = CUShort(receiveBytes(index + 4) * 256 + receiveBytes(index + 5))
                    .iacUpdateRateIncrease = CUShort(receiveBytes(index + 6) * 256 + receiveBytes(index + 7))
                    .iacUpdateRateDecrease = CUShort(receiveBytes(index + 8) * 256 + receiveBytes(index + 9))
                    .iacAdaptiveTime = CUShort(receiveBytes(index + 10) * 256 + receiveBytes(index + 11))
                    .iacUpdateRateStart = CUShort(receiveBytes(index + 12) * 256 + receiveBytes(index + 13))
                    .iacFuelCompEnable = receiveBytes(index + 14)

                    ' Moves past the fifteen bytes index to index+14, so the fuel position array
                    ' starts at offset+185.
                    index += 15

                    For i = 0 To 7
                        .iacFuelPositionArray(i) = SignedIntConversion(receiveBytes(index), receiveBytes(index + 1))
                        index += 2
                    Next i

                    For i = 0 To 7
                        .iacFuelCompArray(i) = SignedIntConversion(receiveBytes(index), receiveBytes(index + 1))
                        index += 2
                    Next i

                    For i = 0 To 7
                        .iacMinPositionArray(i) = receiveBytes(index)
                        index += 1
                    Next i

                    For i = 0 To 7
                        .iacMaxPositionArray(i) = receiveBytes(index)
                        index += 1
                    Next i

                    ' index is offset+233 here, after two two-byte arrays and two one-byte arrays
                    ' of eight entries each.
                    .iacFuelCompRangeEnable = receiveBytes(index)
                    .iacAdaptiveMaxTime = CUShort(receiveBytes(index + 1) * 256 + receiveBytes(index + 2))

                    index += 3

                    .iacBumpEnable = receiveBytes(index)
                    .iacBumpInputChannel = receiveBytes(index + 1)
                    .iacBumpInputInvertFlag = receiveBytes(index + 2)
                    .iacBumpOutputChannel = receiveBytes(index + 3)
                    .iacBumpOutputOnWithInputFlag = receiveBytes(index + 4)
                    .iacBumpOutputDuration = CUShort(receiveBytes(index + 5) * 256 + receiveBytes(index + 6))
                    .iacBumpPercentFuel = SignedIntConversion(receiveBytes(index + 7), receiveBytes(index + 8))
                    .iacBumpPosition = receiveBytes(index + 9)
                    ' Byte index+10 is skipped. The last byte read is index+13, absolute position
                    ' 254, so the final 45 bytes of the reply are ignored.
                    .iacBumpOutputInvertFlag = receiveBytes(index + 11)
                    .iacAdaptiveLockout = receiveBytes(index + 12)
                    .iacTestMode = receiveBytes(index + 13)
                End With

                ' Set only after every field has been copied. Any exception while parsing would
                ' leave engineData partly updated.
                retVal = True

            End If

        End If

        Return retVal

    End Function

    ''' <summary>
    ''' Packs the iac fields into a "PE#|" message with a 300-byte declared payload, sends it, and
    ''' returns CheckForOK's verdict on the reply. resetFlag changes only one byte, the one written
    ''' after iacAdaptivePosition.
    ''' </summary>
    Function WriteIdle(Optional ByVal resetFlag As Boolean = False) As Boolean

        Dim index As Integer
        Dim i As Integer
        Dim packetSize As UInt16
        Dim packet() As Byte
        Dim temp() As Byte
        Dim retVal As Boolean

        If frmGlobal.ecuOnline = True Then

            ' The flag is raised before sending, so it stays set even when the unit does not
            ' answer OK.
            frmGlobal.dataChangedFlag = True

            packetSize = 300

            ' A ReDim upper bound of 306 gives 307 bytes: a six-byte header plus 301. Positions
            ' that are never assigned keep the zero that ReDim fills in.
            ReDim packet(packetSize + 6)

            packet(0) = Asc("P")
            packet(1) = Asc("E")
            packet(2) = Asc("#")
            packet(3) = Asc("|")
            ' The declared size goes out high byte first. If the helpers split it as their names
            ' say, 300 is sent as 1 then 44.
            packet(4) = frmGlobal.HighByteUI(packetSize)
            packet(5) = frmGlobal.LowByteUI(packetSize)

            ' Payload offsets from here match ReadIdle's offset+0 to offset+48, with packet index
            ' 6 corresponding to reply byte 5.
            index = 6

            packet(index) = frmGlobal.engineData.iacEnable
            packet(index + 1) = frmGlobal.engineData.iacPolarity
            packet(index + 2) = frmGlobal.engineData.iacType
            packet(index + 3) = frmGlobal.engineData.iacMode
            packet(index + 4) = frmGlobal.HighByteSI(frmGlobal.engineData.iacDesiredPositionManual)
            packet(index + 5) = frmGlobal.LowbyteSI(frmGlobal.engineData.iacDesiredPositionManual)
            packet(index + 6) = frmGlobal.HighByteSI(frmGlobal.engineData.iacGainP)
            packet(index + 7) = frmGlobal.LowbyteSI(frmGlobal.engineData.iacGainP)
            packet(index + 8) = frmGlobal.HighByteSI(frmGlobal.engineData.iacGainI)
            packet(index + 9) = frmGlobal.LowbyteSI(frmGlobal.engineData.iacGainI)
            packet(index + 10) = frmGlobal.HighByteSI(frmGlobal.engineData.iacGainD)
            packet(index + 11) = frmGlobal.LowbyteSI(frmGlobal.engineData.iacGainD)
            packet(index + 12) = frmGlobal.HighByteSI(frmGlobal.engineData.iacRpmDeadBand)
            packet(index + 13) = frmGlobal.LowbyteSI(frmGlobal.engineData.iacRpmDeadBand)
            packet(index + 14) = frmGlobal.HighByteSI(frmGlobal.engineData.iacMaxLoad)
            packet(index + 15) = frmGlobal.LowbyteSI(frmGlobal.engineData.iacMaxLoad)
            packet(index + 16) = frmGlobal.HighByteSI(frmGlobal.engineData.iacRpmStart)
            packet(index + 17) = frmGlobal.LowbyteSI(frmGlobal.engineData.iacRpmStart)
            packet(index + 18) = frmGlobal.HighByteSI(frmGlobal.engineData.iacMinPosition)
            packet(index + 19) = frmGlobal.LowbyteSI(frmGlobal.engineData.iacMinPosition)
            packet(index + 20) = frmGlobal.HighByteSI(frmGlobal.engineData.iacMaxPosition)
            packet(index + 21) = frmGlobal.LowbyteSI(frmGlobal.engineData.iacMaxPosition)
            packet(index + 22) = frmGlobal.HighByteUI(frmGlobal.engineData.iacStartTime)
            packet(index + 23) = frmGlobal.LowByteUI(frmGlobal.engineData.iacStartTime)
            packet(index + 24) = frmGlobal.engineData.iacRpmFilterType
            packet(index + 25) = frmGlobal.engineData.iacLoadType
            packet(index + 26) = frmGlobal.engineData.iacFiveWireUserOtherPortsFlag
            packet(index + 27) = frmGlobal.engineData.iacTempType
            packet(index + 28) = frmGlobal.engineData.iacRangeExtender
            packet(index + 29) = frmGlobal.HighByteSI(frmGlobal.engineData.iacRpmBump(0))
            packet(index + 30) = frmGlobal.LowbyteSI(frmGlobal.engineData.iacRpmBump(0))
            packet(index + 31) = frmGlobal.HighByteSI(frmGlobal.engineData.iacRpmBump(1))
            packet(index + 32) = frmGlobal.LowbyteSI(frmGlobal.engineData.iacRpmBump(1))
            packet(index + 33) = frmGlobal.HighByteSI(frmGlobal.engineData.iacRpmBump(2))
            packet(index + 34) = frmGlobal.LowbyteSI(frmGlobal.engineData.iacRpmBump(2))
            packet(index + 35) = frmGlobal.HighByteSI(frmGlobal.engineData.iacRpmBump(3))
            packet(index + 36) = frmGlobal.LowbyteSI(frmGlobal.engineData.iacRpmBump(3))
            packet(index + 37) = frmGlobal.HighByteSI(frmGlobal.engineData.iacRpmBump(4))
            packet(index + 38) = frmGlobal.LowbyteSI(frmGlobal.engineData.iacRpmBump(4))
            packet(index + 39) = frmGlobal.HighByteSI(frmGlobal.engineData.iacRpmBump(5))
            packet(index + 40) = frmGlobal.LowbyteSI(frmGlobal.engineData.iacRpmBump(5))
            packet(index + 41) = frmGlobal.HighByteSI(frmGlobal.engineData.iacRpmBump(6))
            packet(index + 42) = frmGlobal.LowbyteSI(frmGlobal.engineData.iacRpmBump(6))
            packet(index + 43) = frmGlobal.HighByteSI(frmGlobal.engineData.iacMaxRpm)
            packet(index + 44) = frmGlobal.LowbyteSI(frmGlobal.engineData.iacMaxRpm)
            packet(index + 45) = frmGlobal.engineData.iacPowerLevelType
            packet(index + 46) = frmGlobal.engineData.iacStepRateType
            packet(index + 47) = frmGlobal.engineData.iacIgnCompEnable
            packet(index + 48) = frmGlobal.engineData.iacControlTime

            ' Position 55 (index+49) is skipped and stays zero, mirroring the byte ReadIdle does
            ' not read. The load array starts at 56.
            index += 50

            For i = 0 To 3
                packet(index) = frmGlobal.HighByteSI(frmGlobal.engineData.iacLoadArray(i))
                packet(index + 1) = frmGlobal.LowbyteSI(frmGlobal.engineData.iacLoadArray(i))
                index += 2
            Next i

            For j As Integer = 0 To 3
                For i = 0 To 7
                    packet(index) = frmGlobal.engineData.iacParkArray(j, i)
                    index += 1
                Next i
            Next j

            For i = 0 To 7
                packet(index) = frmGlobal.HighByteSI(frmGlobal.engineData.iacTempArray(i))
                packet(index + 1) = frmGlobal.LowbyteSI(frmGlobal.engineData.iacTempArray(i))
                index += 2
            Next i

            For i = 0 To 7
                packet(index) = frmGlobal.HighByteSI(frmGlobal.engineData.iacTargetRpmArray(i))
                packet(index + 1) = frmGlobal.LowbyteSI(frmGlobal.engineData.iacTargetRpmArray(i))
                index += 2
            Next i

            For i = 0 To 7
                packet(index) = frmGlobal.engineData.iacStartPositionArray(i)
                index += 1
            Next i

            ' iacTargetPositionArray is sent here but never read by ReadIdle. From this point the
            ' write order differs from ReadIdle's parse order, so each method must be changed
            ' against its own message layout.
            For i = 0 To 7
                packet(index) = frmGlobal.engineData.iacTargetPositionArray(i)
                index += 1
            Next i

            For i = 0 To 7
                packet(index) = frmGlobal.HighByteSI(frmGlobal.engineData.iacIgnTargetErrorArray(i))
                packet(index + 1) = frmGlobal.LowbyteSI(frmGlobal.engineData.iacIgnTargetErrorArray(i))
                index += 2
            Next i

            For i = 0 To 7
                packet(index) = frmGlobal.HighByteSI(frmGlobal.engineData.iacIgnCompArray(i))
                packet(index + 1) = frmGlobal.LowbyteSI(frmGlobal.engineData.iacIgnCompArray(i))
                index += 2
            Next i

            ' index is 176 here. The disable, adaptive and update-rate block takes 23 bytes,
            ' positions 176 to 198.
            packet(index) = frmGlobal.engineData.iacDisableChannel
            packet(index + 1) = frmGlobal.engineData.iacDisableCondition
            packet(index + 2) = frmGlobal.HighByteSI(frmGlobal.engineData.iacDisableValue)
            packet(index + 3) = frmGlobal.LowbyteSI(frmGlobal.engineData.iacDisableValue)
            packet(index + 4) = frmGlobal.engineData.iacAdaptiveEnable
            packet(index + 5) = frmGlobal.HighByteSI(frmGlobal.engineData.iacAdaptiveMinTemp)
            packet(index + 6) = frmGlobal.LowbyteSI(frmGlobal.engineData.iacAdaptiveMinTemp)
            packet(index + 7) = frmGlobal.HighByteSI(frmGlobal.engineData.iacAdaptivePosition)
            packet(index + 8) = frmGlobal.LowbyteSI(frmGlobal.engineData.iacAdaptivePosition)
            ' Position 185 carries 255 when resetFlag is True and 0 otherwise. No engineData field
            ' is sent in this byte.
            If resetFlag = True Then
                packet(index + 9) = 255
            Else
                packet(index + 9) = 0
            End If

            packet(index + 10) = frmGlobal.HighByteSI(frmGlobal.engineData.iacAdaptiveMaxTemp)
            packet(index + 11) = frmGlobal.LowbyteSI(frmGlobal.engineData.iacAdaptiveMaxTemp)
            packet(index + 12) = frmGlobal.HighByteUI(frmGlobal.engineData.iacUpdateRatePark)
            packet(index + 13) = frmGlobal.LowByteUI(frmGlobal.engineData.iacUpdateRatePark)
            packet(index + 14) = frmGlobal.HighByteUI(frmGlobal.engineData.iacUpdateRateIncrease)
            packet(index + 15) = frmGlobal.LowByteUI(frmGlobal.engineData.iacUpdateRateIncrease)
            packet(index + 16) = frmGlobal.HighByteUI(frmGlobal.engineData.iacUpdateRateDecrease)
            packet(index + 17) = frmGlobal.LowByteUI(frmGlobal.engineData.iacUpdateRateDecrease)
            packet(index + 18) = frmGlobal.HighByteUI(frmGlobal.engineData.iacAdaptiveTime)
            packet(index + 19) = frmGlobal.LowByteUI(frmGlobal.engineData.iacAdaptiveTime)
            packet(index + 20) = frmGlobal.HighByteUI(frmGlobal.engineData.iacUpdateRateStart)
            packet(index + 21) = frmGlobal.LowByteUI(frmGlobal.engineData.iacUpdateRateStart)
            packet(index + 22) = frmGlobal.engineData.iacFuelCompEnable

            ' The fuel arrays start at 199. Here compensation comes before position, the reverse
            ' of the order ReadIdle reads them.
            index += 23

            For i = 0 To 7
                packet(index) = frmGlobal.HighByteSI(frmGlobal.engineData.iacFuelCompArray(i))
                packet(index + 1) = frmGlobal.LowbyteSI(frmGlobal.engineData.iacFuelCompArray(i))
                index += 2
            Next i

            For i = 0 To 7
                packet(index) = frmGlobal.HighByteSI(frmGlobal.engineData.iacFuelPositionArray(i))
                packet(index + 1) = frmGlobal.LowbyteSI(frmGlobal.engineData.iacFuelPositionArray(i))
                index += 2
            Next i

            For i = 0 To 7
                packet(index) = frmGlobal.engineData.iacMinPositionArray(i)
                index += 1
            Next i

            For i = 0 To 7
                packet(index) = frmGlobal.engineData.iacMaxPositionArray(i)
                index += 1
            Next i

            packet(index) = frmGlobal.engineData.iacFuelCompRangeEnable
            packet(index + 1) = frmGlobal.HighByteUI(frmGlobal.engineData.iacAdaptiveMaxTime)
            packet(index + 2) = frmGlobal.LowByteUI(frmGlobal.engineData.iacAdaptiveMaxTime)

            ' The bump block occupies 250 to 263. Everything from 264 to 306 stays zero.
            index += 3

            packet(index) = frmGlobal.engineData.iacBumpEnable
            packet(index + 1) = frmGlobal.engineData.iacBumpInputChannel
            packet(index + 2) = frmGlobal.engineData.iacBumpInputInvertFlag
            packet(index + 3) = frmGlobal.engineData.iacBumpOutputChannel
            packet(index + 4) = frmGlobal.engineData.iacBumpOutputOnWithInputFlag
            packet(index + 5) = frmGlobal.HighByteUI(frmGlobal.engineData.iacBumpOutputDuration)
            packet(index + 6) = frmGlobal.LowByteUI(frmGlobal.engineData.iacBumpOutputDuration)
            packet(index + 7) = frmGlobal.HighByteSI(frmGlobal.engineData.iacBumpPercentFuel)
            packet(index + 8) = frmGlobal.LowbyteSI(frmGlobal.engineData.iacBumpPercentFuel)
            packet(index + 9) = frmGlobal.engineData.iacBumpPosition
            ' Always zero, at the same relative position that ReadIdle skips.
            packet(index + 10) = 0
            packet(index + 11) = frmGlobal.engineData.iacBumpOutputInvertFlag
            packet(index + 12) = frmGlobal.engineData.iacAdaptiveLockout
            packet(index + 13) = frmGlobal.engineData.iacTestMode

            ' The reply from SendUdpData is passed straight to CheckForOK, and the function's
            ' result depends only on that check.
            temp = SendUdpData(packet, -1)
            retVal = CheckForOK(temp)

        Else

            ' Offline writes report success without sending, unlike ReadIdle, which returns False
            ' when offline.
            retVal = True

        End If

        Return retVal

    End Function

    ''' <summary>
    ''' Packs the tc fields into a "PEP|" message with a 220-byte declared payload, so 227 bytes
    ''' with the header and the extra ReDim slot, then returns CheckForOK's verdict on the reply.
    ''' When offline it returns True without sending.
    ''' </summary>
    Public Function WriteTractionControl() As Boolean

        ' index, i and j are UInt16, so the loop bounds below are converted from UBound's Integer
        ' result.
        Dim index As UInt16
        Dim i As UInt16
        Dim j As UInt16
        Dim packetSize As UInt16
        Dim packet As Byte()
        Dim temp As Byte()
        Dim retVal As Boolean

        If frmGlobal.ecuOnline = True Then

            ' Raised before sending, as in WriteIdle, whatever the reply turns out to be.
            frmGlobal.dataChangedFlag = True

            packetSize = 220

            ReDim packet(packetSize + 6)

            packet(0) = Asc("P")
            packet(1) = Asc("E")
            packet(2) = Asc("P")
            packet(3) = Asc("|")
            packet(4) = frmGlobal.HighByteUI(packetSize)
            packet(5) = frmGlobal.LowByteUI(packetSize)

            index = 6

            packet(index) = frmGlobal.engineData.tcEnable
            packet(index + 1) = frmGlobal.engineData.tcType
            packet(index + 2) = frmGlobal.engineData.tcChannel(0)
            packet(index + 3) = frmGlobal.engineData.tcChannel(1)
            packet(index + 4) = frmGlobal.engineData.tcChannel(2)
            packet(index + 5) = frmGlobal.engineData.tcChannel(3)
            packet(index + 6) = frmGlobal.engineData.tcPulses(0)
            packet(index + 7) = frmGlobal.engineData.tcPulses(1)
            packet(index + 8) = frmGlobal.HighByteUI(frmGlobal.engineData.tcDistance(0))
            packet(index + 9) = frmGlobal.LowByteUI(frmGlobal.engineData.tcDistance(0))
            packet(index + 10) = frmGlobal.HighByteUI(frmGlobal.engineData.tcDistance(1))
            packet(index + 11) = frmGlobal.LowByteUI(frmGlobal.engineData.tcDistance(1))
            packet(index + 12) = frmGlobal.engineData.tcAverageFactor(0)
            packet(index + 13) = frmGlobal.engineData.tcAverageFactor(1)
            ' These two positions are always sent as zero.
            packet(index + 14) = 0
            packet(index + 15) = 0
            packet(index + 16) = frmGlobal.HighByteSI(frmGlobal.engineData.tcMaxIgnitionReduction)
            packet(index + 17) = frmGlobal.LowbyteSI(frmGlobal.engineData.tcMaxIgnitionReduction)
            packet(index + 18) = frmGlobal.HighByteSI(frmGlobal.engineData.tcMaxIgnitionCutPercent)
            packet(index + 19) = frmGlobal.LowbyteSI(frmGlobal.engineData.tcMaxIgnitionCutPercent)
            packet(index + 20) = frmGlobal.HighByteSI(frmGlobal.engineData.tcGainP)
            packet(index + 21) = frmGlobal.LowbyteSI(frmGlobal.engineData.tcGainP)
            packet(index + 22) = frmGlobal.HighByteSI(frmGlobal.engineData.tcGainI)
            packet(index + 23) = frmGlobal.LowbyteSI(frmGlobal.engineData.tcGainI)
            packet(index + 24) = frmGlobal.HighByteSI(frmGlobal.engineData.tcCutGainP)
            packet(index + 25) = frmGlobal.LowbyteSI(frmGlobal.engineData.tcCutGainP)
            packet(index + 26) = frmGlobal.HighByteSI(frmGlobal.engineData.tcCutGainI)
            packet(index + 27) = frmGlobal.LowbyteSI(frmGlobal.engineData.tcCutGainI)
            packet(index + 28) = frmGlobal.HighByteSI(frmGlobal.engineData.tcMinTps)
            packet(index + 29) = frmGlobal.LowbyteSI(frmGlobal.engineData.tcMinTps)
            packet(index + 30) = frmGlobal.HighByteUI(frmGlobal.engineData.tcMinNonDrivenSpeed)
            packet(index + 31) = frmGlobal.LowByteUI(frmGlobal.engineData.tcMinNonDrivenSpeed)

            ' The table starts at packet index 38.
            index += 32

            ' The table is written row by row, two bytes per cell. Its size comes from the array
            ' bounds, so 38 + 2×(cells + x entries + y entries) + 10 must not exceed 227. For
            ' example, 80 cells with 4 entries on each axis gives 38 + 176 + 10 = 224, which fits.
            For i = 0 To UBound(frmGlobal.engineData.tcDesiredArray.array, 1)
                For j = 0 To UBound(frmGlobal.engineData.tcDesiredArray.array, 2)
                    packet(index) = frmGlobal.HighByteSI(frmGlobal.engineData.tcDesiredArray.array(i, j))
                    packet(index + 1) = frmGlobal.LowbyteSI(frmGlobal.engineData.tcDesiredArray.array(i, j))
                    index += 2
                Next j
            Next i

            For i = 0 To UBound(frmGlobal.engineData.tcDesiredArray.xArray, 1)
                packet(index) = frmGlobal.HighByteSI(frmGlobal.engineData.tcDesiredArray.xArray(i))
                packet(index + 1) = frmGlobal.LowbyteSI(frmGlobal.engineData.tcDesiredArray.xArray(i))
                index += 2
            Next i

            For i = 0 To UBound(frmGlobal.engineData.tcDesiredArray.yArray, 1)
                packet(index) = frmGlobal.HighByteSI(frmGlobal.engineData.tcDesiredArray.yArray(i))
                packet(index + 1) = frmGlobal.LowbyteSI(frmGlobal.engineData.tcDesiredArray.yArray(i))
                index += 2
            Next i

            ' One byte each, written after both axis arrays.
            packet(index) = frmGlobal.engineData.tcDesiredArray.xType
            packet(index + 1) = frmGlobal.engineData.tcDesiredArray.yType

            index += 2

            ' The last eight bytes are four one-byte filter types, the arm channel, the arm invert
            ' flag and the two-byte arm value, high byte first. Positions after these stay zero.
            packet(index) = frmGlobal.engineData.tcFilterType(0)
            packet(index + 1) = frmGlobal.engineData.tcFilterType(1)
            packet(index + 2) = frmGlobal.engineData.tcFilterType(2)
            packet(index + 3) = frmGlobal.engineData.tcFilterType(3)
            packet(index + 4) = frmGlobal.engineData.tcArmChannel
            packet(index + 5) = frmGlobal.engineData.tcArmInvertFlag
            packet(index + 6) = frmGlobal.HighByteSI(frmGlobal.engineData.tcArmValue)
            packet(index + 7) = frmGlobal.LowbyteSI(frmGlobal.engineData.tcArmValue)

            temp = SendUdpData(packet, -1)
            retVal = CheckForOK(temp)

        Else

            retVal = True

        End If

        Return retVal

    End Function

End Module
