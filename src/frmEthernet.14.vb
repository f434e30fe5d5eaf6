' Moves blocks of ECU settings between the shared engineData and arrayData structures and the ECU
' over UDP. The blocks are launch, speedline and traction control, the UAV fuel settings, the
' lambda correction flag map, charge time, and digital input compensation. Each write packs a
' four-byte preamble, a big-endian length and the fields at fixed offsets into a byte array, hands
' it to SendUdpData and returns what CheckForOK makes of the reply. Each read sends a short
' request directly, blocks on receivingUdpClient and copies fields back only when the reply has
' exactly the expected length. Every function acts only while ecuOnline is True: offline, writes
' return True and reads return False. Writes raise dataChangedFlag before sending.
Imports System.Net.Sockets
Imports System.Net

Partial Module frmEthernet

    ''' <summary>
    ''' Serializes the launch, speedline and traction fields of engineData into one 167-byte frame
    ''' (indices 0 to 166) that declares a length of 160, then returns CheckForOK of the ECU reply.
    ''' </summary>
    Public Function WriteLaunchControl() As Boolean
        Dim bufferSize As UInt16
        Dim sendingBuffer() As Byte
        Dim index As Integer
        Dim returnDataByte() As Byte

        If ecuOnline = True Then
            ' Raised before the send, so it stays set even when the ECU later rejects the frame.
            dataChangedFlag = True
            bufferSize = 160

            ' An upper bound of bufferSize + 6 gives 167 bytes. Bytes not written below, namely
            ' 156 to 161, 165 and 166, keep their default of zero.
            ReDim sendingBuffer(0 To (bufferSize + 6))

            'Preamble
            sendingBuffer(0) = &H50
            ' The third preamble byte selects this block's write; ReadlaunchControl sends a
            ' different third byte for the matching read.
            sendingBuffer(1) = &H45
            sendingBuffer(2) = &H59
            sendingBuffer(3) = &H7C
            'Length
            sendingBuffer(4) = HighByteUI(bufferSize)
            sendingBuffer(5) = LowByteUI(bufferSize)

            ' The payload starts right after the six header bytes, and all offsets below count
            ' from the start of the frame.
            index = 6
            'Launch control array
            sendingBuffer(index) = engineData.lcEnable
            sendingBuffer(index + 1) = engineData.lcType
            sendingBuffer(index + 2) = engineData.lcArmChannel
            sendingBuffer(index + 3) = engineData.lcArmInvertFlag

            sendingBuffer(index + 4) = HighByteSI(engineData.lcArmValue)
            sendingBuffer(index + 5) = LowbyteSI(engineData.lcArmValue)
            sendingBuffer(index + 6) = engineData.lcStartChannel
            sendingBuffer(index + 7) = engineData.lcStartInvertFlag
            sendingBuffer(index + 8) = HighByteSI(engineData.lcStartValue)
            sendingBuffer(index + 9) = LowbyteSI(engineData.lcStartValue)

            sendingBuffer(index + 10) = HighByteSI(engineData.lcRevLimitRpmDeadBand)
            sendingBuffer(index + 11) = LowbyteSI(engineData.lcRevLimitRpmDeadBand)

            ' The launch header took 12 bytes (6 to 17), so the tables begin at offset 18.
            index = index + 12

            Dim i As Integer
            ' Three 8-entry tables of 16-bit values follow, 16 bytes each, filling offsets 18 to
            ' 65. ReadlaunchControl walks them in the same order.
            For i = 0 To 7
                sendingBuffer(index) = HighByteSI(engineData.lcTimeArray(i))
                sendingBuffer(index + 1) = LowbyteSI(engineData.lcTimeArray(i))
                index = index + 2
            Next

            For i = 0 To 7
                sendingBuffer(index) = HighByteSI(engineData.lcRevLimitRpmArray(i))
                sendingBuffer(index + 1) = LowbyteSI(engineData.lcRevLimitRpmArray(i))
                index = index + 2
            Next

            For i = 0 To 7
                sendingBuffer(index) = HighByteSI(engineData.lcIgnitionCompArray(i))
                sendingBuffer(index + 1) = LowbyteSI(engineData.lcIgnitionCompArray(i))
                index = index + 2
            Next

            ' Five zero bytes sit at 66 to 70, and ReadlaunchControl skips the same five bytes.
            sendingBuffer(index) = 0
            sendingBuffer(index + 1) = 0
            sendingBuffer(index + 2) = 0
            sendingBuffer(index + 3) = 0
            sendingBuffer(index + 4) = 0

            ' The speedline block starts at 71 and spans 20 bytes, ending at 90.
            index = index + 5
            'Speedline control array
            sendingBuffer(index) = engineData.slEnable
            sendingBuffer(index + 1) = engineData.slType
            sendingBuffer(index + 2) = engineData.slArmChannel
            sendingBuffer(index + 3) = engineData.slArmInvertFlag
            sendingBuffer(index + 4) = engineData.slChannel

            ' These speedline values use the unsigned split, and ReadlaunchControl rebuilds them
            ' with CUShort arithmetic rather than SignedIntConversion.
            sendingBuffer(index + 5) = HighByteUI(engineData.slMaxSpeed)
            sendingBuffer(index + 6) = LowByteUI(engineData.slMaxSpeed)
            sendingBuffer(index + 7) = HighByteUI(engineData.slDeadBand)
            sendingBuffer(index + 8) = LowByteUI(engineData.slDeadBand)
            sendingBuffer(index + 9) = HighByteUI(engineData.slDistance)
            sendingBuffer(index + 10) = LowByteUI(engineData.slDistance)
            sendingBuffer(index + 11) = HighByteUI(engineData.slPulses)
            sendingBuffer(index + 12) = LowByteUI(engineData.slPulses)
            sendingBuffer(index + 13) = engineData.slFilterType
            sendingBuffer(index + 14) = HighByteSI(engineData.slIgnitionAngle)
            sendingBuffer(index + 15) = LowbyteSI(engineData.slIgnitionAngle)
            sendingBuffer(index + 16) = HighByteSI(engineData.slIgnitionCutPercentStep)
            sendingBuffer(index + 17) = LowbyteSI(engineData.slIgnitionCutPercentStep)
            sendingBuffer(index + 18) = HighByteSI(engineData.slIgnitionCutFeedForward)
            sendingBuffer(index + 19) = LowbyteSI(engineData.slIgnitionCutFeedForward)

            ' The traction block starts at 91; its 17 header bytes end at 107.
            index = index + 20
            'traction control array
            sendingBuffer(index) = engineData.alEnable
            sendingBuffer(index + 1) = engineData.alType
            sendingBuffer(index + 2) = engineData.alArmChannel
            sendingBuffer(index + 3) = engineData.alArmInvertFlag

            sendingBuffer(index + 4) = HighByteSI(engineData.alArmValue)
            sendingBuffer(index + 5) = LowbyteSI(engineData.alArmValue)
            sendingBuffer(index + 6) = engineData.alStartChannel
            sendingBuffer(index + 7) = engineData.alStartInvertFlag
            sendingBuffer(index + 8) = HighByteSI(engineData.alStartValue)
            sendingBuffer(index + 9) = LowbyteSI(engineData.alStartValue)

            sendingBuffer(index + 10) = HighByteSI(engineData.alRevLimitRpmDeadBand)
            sendingBuffer(index + 11) = LowbyteSI(engineData.alRevLimitRpmDeadBand)
            sendingBuffer(index + 12) = HighByteSI(engineData.alRevLimitRpm)
            sendingBuffer(index + 13) = LowbyteSI(engineData.alRevLimitRpm)

            sendingBuffer(index + 14) = engineData.alTempType
            sendingBuffer(index + 15) = HighByteSI(engineData.alTempLimit)
            sendingBuffer(index + 16) = LowbyteSI(engineData.alTempLimit)

            index = index + 17

            ' Three more 8-entry tables of 16 bytes each occupy 108 to 155.
            For i = 0 To 7
                sendingBuffer(index) = HighByteSI(engineData.alFuelCompArray(i))
                sendingBuffer(index + 1) = LowbyteSI(engineData.alFuelCompArray(i))
                index = index + 2
            Next

            For i = 0 To 7
                sendingBuffer(index) = HighByteSI(engineData.alIgnitionCompArray(i))
                sendingBuffer(index + 1) = LowbyteSI(engineData.alIgnitionCompArray(i))
                index = index + 2
            Next

            For i = 0 To 7
                sendingBuffer(index) = HighByteSI(engineData.alLoadArray(i))
                sendingBuffer(index + 1) = LowbyteSI(engineData.alLoadArray(i))
                index = index + 2
            Next

            ' Jumps to a fixed offset instead of continuing from the running index of 156, so
            ' these three bytes land at 162 to 164.
            index = 162
            sendingBuffer(index) = engineData.slIgnitionAngleFlag
            sendingBuffer(index + 1) = HighByteUI(engineData.slPercentCutDeadBand)
            sendingBuffer(index + 2) = LowByteUI(engineData.slPercentCutDeadBand)

            ' The reply returned by SendUdpData decides the result through CheckForOK.
            returnDataByte = SendUdpData(sendingBuffer, -1)
            WriteLaunchControl = CheckForOK(returnDataByte)
        Else
            ' Offline, nothing is sent and True is returned, whereas the read functions return
            ' False when offline.
            WriteLaunchControl = True
        End If

    End Function

    ''' <summary>
    ''' Requests the launch, speedline and traction block and unpacks it into engineData only when
    ''' the reply is exactly 160 bytes, returning True only in that case. Reply fields sit one byte
    ''' earlier than in the write frame, starting at offset 5.
    ''' </summary>
    Public Function ReadlaunchControl() As Boolean
        Dim sendingBuffer(0 To 5) As Byte
        Dim index As Integer
        Dim returnDataByte(), receivedData(0) As Byte
        Dim readSucessfull As Boolean = False

        ' The request is the preamble with this block's read selector plus a zero length, six
        ' bytes in all.
        sendingBuffer(0) = &H50
        sendingBuffer(1) = &H45
        sendingBuffer(2) = &H49
        sendingBuffer(3) = &H7C
        sendingBuffer(4) = 0
        sendingBuffer(5) = 0
        If ecuOnline = True Then
            ' Sent directly rather than through SendUdpData. The reply is read here with Receive,
            ' which blocks until a datagram arrives or the receiving client raises.
            sendingUdpClient.Send(sendingBuffer, sendingBuffer.Length)
            Try
                returnDataByte = receivingUdpClient.Receive(myIpEndPoint)
            Catch
                returnDataByte = receivedData
            End Try
            index = 5
            ' Length is the only check: no preamble or content test is made, so any 160-byte
            ' datagram is unpacked.
            If returnDataByte.Length = 160 Then
                readSucessfull = True

                engineData.lcEnable = returnDataByte(index)
                engineData.lcType = returnDataByte(index + 1)
                engineData.lcArmChannel = returnDataByte(index + 2)
                engineData.lcArmInvertFlag = returnDataByte(index + 3)

                ' Byte pairs are passed in the order the write emits them, high then low.
                engineData.lcArmValue = SignedIntConversion(returnDataByte(index + 4), returnDataByte((index + 5)))
                engineData.lcStartChannel = returnDataByte(index + 6)
                engineData.lcStartInvertFlag = returnDataByte(index + 7)
                engineData.lcStartValue = SignedIntConversion(returnDataByte(index + 8), returnDataByte((index + 9)))

                engineData.lcRevLimitRpmDeadBand = SignedIntConversion(returnDataByte(index + 10), returnDataByte((index + 11)))

                ' The tables start at 17 here, one less than the write's 18, and span 48 bytes.
                index = index + 12

                Dim i As Integer
                For i = 0 To 7
                    engineData.lcTimeArray(i) = SignedIntConversion(returnDataByte(index), returnDataByte((index + 1)))
                    index = index + 2
                Next

                For i = 0 To 7
                    engineData.lcRevLimitRpmArray(i) = SignedIntConversion(returnDataByte(index), returnDataByte((index + 1)))
                    index = index + 2
                Next

                For i = 0 To 7
                    engineData.lcIgnitionCompArray(i) = SignedIntConversion(returnDataByte(index), returnDataByte((index + 1)))
                    index = index + 2
                Next

                ' Skips the five zero bytes, so the speedline block starts at 70.
                index = index + 5

                engineData.slEnable = returnDataByte(index)
                engineData.slType = returnDataByte(index + 1)
                engineData.slArmChannel = returnDataByte(index + 2)
                engineData.slArmInvertFlag = returnDataByte(index + 3)
                engineData.slChannel = returnDataByte(index + 4)

                ' Unsigned values are rebuilt as high * 256 + low; bytes 3 and 232 give 3 * 256 +
                ' 232 = 1000. The largest result is 65535, so CUShort does not overflow.
                engineData.slMaxSpeed = CUShort(returnDataByte(index + 5) * 256.0 + returnDataByte(index + 6))
                engineData.slDeadBand = CUShort(returnDataByte(index + 7) * 256.0 + returnDataByte(index + 8))
                engineData.slDistance = CUShort(returnDataByte(index + 9) * 256.0 + returnDataByte(index + 10))
                engineData.slPulses = CUShort(returnDataByte(index + 11) * 256.0 + returnDataByte(index + 12))
                engineData.slFilterType = returnDataByte(index + 13)
                engineData.slIgnitionAngle = SignedIntConversion(returnDataByte(index + 14), returnDataByte((index + 15)))

                engineData.slIgnitionCutPercentStep = SignedIntConversion(returnDataByte(index + 16), returnDataByte((index + 17)))
                engineData.slIgnitionCutFeedForward = SignedIntConversion(returnDataByte(index + 18), returnDataByte((index + 19)))

                ' The traction block starts at 90.
                index = index + 20

                engineData.alEnable = returnDataByte(index)
                engineData.alType = returnDataByte(index + 1)
                engineData.alArmChannel = returnDataByte(index + 2)
                engineData.alArmInvertFlag = returnDataByte(index + 3)

                engineData.alArmValue = SignedIntConversion(returnDataByte(index + 4), returnDataByte((index + 5)))
                engineData.alStartChannel = returnDataByte(index + 6)
                engineData.alStartInvertFlag = returnDataByte(index + 7)
                engineData.alStartValue = SignedIntConversion(returnDataByte(index + 8), returnDataByte((index + 9)))

                engineData.alRevLimitRpmDeadBand = SignedIntConversion(returnDataByte(index + 10), returnDataByte((index + 11)))
                engineData.alRevLimitRpm = SignedIntConversion(returnDataByte(index + 12), returnDataByte((index + 13)))

                engineData.alTempType = returnDataByte(index + 14)
                engineData.alTempLimit = SignedIntConversion(returnDataByte(index + 15), returnDataByte((index + 16)))

                ' The three traction tables occupy 107 to 154.
                index = index + 17


                For i = 0 To 7
                    engineData.alFuelCompArray(i) = SignedIntConversion(returnDataByte(index), returnDataByte((index + 1)))
                    index = index + 2
                Next

                For i = 0 To 7
                    engineData.alIgnitionCompArray(i) = SignedIntConversion(returnDataByte(index), returnDataByte((index + 1)))
                    index = index + 2
                Next

                For i = 0 To 7
                    engineData.alLoadArray(i) = SignedIntConversion(returnDataByte(index), returnDataByte((index + 1)))
                    index = index + 2
                Next

                ' Taken from fixed offsets 156 to 158 of the reply rather than from the running
                ' index, which stands at 155 here.
                index = 156
                engineData.slIgnitionAngleFlag = returnDataByte(index)
                engineData.slPercentCutDeadBand = CUShort(returnDataByte(index + 1) * 256.0 + returnDataByte(index + 2))
            End If
        End If
        ' False when offline, on a receive error, or for any reply length other than 160.
        Return readSucessfull
    End Function

    ''' <summary>
    ''' Packs the UAV fuel settings into a 107-byte frame that declares a length of 100. Only
    ''' payload bytes 6 to 17 carry data; the rest stay zero.
    ''' </summary>
    Public Function WriteUav() As Boolean
        Dim bufferSize As UInt16
        Dim index As Integer
        Dim returnDataByte() As Byte

        If ecuOnline = True Then
            dataChangedFlag = True
            bufferSize = 100

            ' Declared with explicit bounds 0 to 106 instead of ReDim, so every unwritten byte
            ' starts as zero.
            Dim sendingBuffer(0 To bufferSize + 6) As Byte
            'preamble
            sendingBuffer(0) = &H50
            sendingBuffer(1) = &H45
            sendingBuffer(2) = &H5A
            sendingBuffer(3) = &H7C
            'Length
            sendingBuffer(4) = HighByteUI(bufferSize)
            sendingBuffer(5) = LowByteUI(bufferSize)
            'uav array
            index = 6
            sendingBuffer(index) = engineData.uavEnable
            sendingBuffer(index + 1) = engineData.uavCylinderTemp1Channel
            sendingBuffer(index + 2) = engineData.uavCylinderTemp2Channel
            sendingBuffer(index + 3) = engineData.uavExhaustTemp1Channel
            sendingBuffer(index + 4) = engineData.uavExhaustTemp2Channel
            ' The fuel flow rate and correction factor are unsigned 16-bit values sent high byte
            ' first; ReadUav rebuilds them as high * 256 + low.
            sendingBuffer(index + 5) = HighByteUI(engineData.uavFuelFlowRate)
            sendingBuffer(index + 6) = LowByteUI(engineData.uavFuelFlowRate)
            sendingBuffer(index + 7) = HighByteUI(engineData.uavFuelCorrectionMaxFactor)
            sendingBuffer(index + 8) = LowByteUI(engineData.uavFuelCorrectionMaxFactor)
            sendingBuffer(index + 9) = engineData.uavFuelPressureRefFlag
            sendingBuffer(index + 10) = engineData.uavFuelResetPort
            ' This trailing byte is written as zero explicitly, although array initialisation has
            ' already zeroed it.
            sendingBuffer(index + 11) = 0

            ' The ECU reply decides the result through CheckForOK; offline the function returns
            ' True without sending.
            returnDataByte = SendUdpData(sendingBuffer, -1)
            WriteUav = CheckForOK(returnDataByte)
        Else
            WriteUav = True
        End If

    End Function

    ''' <summary>
    ''' Requests the UAV block and copies its 11 fields into engineData only from a reply of exactly
    ''' 100 bytes, whose fields start at offset 5.
    ''' </summary>
    Public Function ReadUav() As Boolean

        Dim sendingBuffer(0 To 5) As Byte
        Dim index As Integer
        Dim returnDataByte(), receivedData(0) As Byte
        Dim readSucessfull As Boolean = False

        sendingBuffer(0) = &H50
        sendingBuffer(1) = &H45
        sendingBuffer(2) = &H4A
        sendingBuffer(3) = &H7C
        sendingBuffer(4) = 0
        sendingBuffer(5) = 0

        If ecuOnline = True Then
            sendingUdpClient.Send(sendingBuffer, sendingBuffer.Length)
            Try
                returnDataByte = receivingUdpClient.Receive(myIpEndPoint)
            Catch
                ' A failed receive yields the one-byte receivedData, which fails the 100-byte
                ' test, so the function returns False.
                returnDataByte = receivedData
            End Try

            index = 5
            If returnDataByte.Length = 100 Then
                readSucessfull = True
                engineData.uavEnable = returnDataByte(index)
                engineData.uavCylinderTemp1Channel = returnDataByte(index + 1)
                engineData.uavCylinderTemp2Channel = returnDataByte(index + 2)
                engineData.uavExhaustTemp1Channel = returnDataByte(index + 3)
                engineData.uavExhaustTemp2Channel = returnDataByte(index + 4)
                ' Uses Integer arithmetic; the largest result is 255 * 256 + 255 = 65535, which
                ' still fits CUShort.
                engineData.uavFuelFlowRate = CUShort(returnDataByte(index + 5) * 256 + returnDataByte(index + 6))
                engineData.uavFuelCorrectionMaxFactor = CUShort(returnDataByte(index + 7) * 256 + returnDataByte(index + 8))
                engineData.uavFuelPressureRefFlag = returnDataByte(index + 9)
                engineData.uavFuelResetPort = returnDataByte(index + 10)
            End If
        End If
        Return readSucessfull
    End Function

    ''' <summary>
    ''' Reads the lambda correction flag map into arrayData.lambdaCorrectionFlagArray, one byte per
    ''' cell. It accepts only a reply of exactly 654 bytes, whose cell data starts at offset 4
    ''' rather than the 5 used by the other reads.
    ''' </summary>
    Public Function ReadLambdaCorrectionFlagArray() As Boolean

        ' This request is five bytes, the preamble plus a single zero byte, one shorter than the
        ' other read requests.
        Dim sendingBuffer(0 To 4) As Byte
        Dim returnDataByte() As Byte, readBuffer(0) As Byte
        Dim readSucessfull As Boolean = False

        Dim i, x As Integer

        sendingBuffer(0) = &H50
        sendingBuffer(1) = &H45
        sendingBuffer(2) = &H4B
        sendingBuffer(3) = &H7C
        sendingBuffer(4) = 0

        If ecuOnline = True Then
            sendingUdpClient.Send(sendingBuffer, sendingBuffer.Length)
            Try
                returnDataByte = receivingUdpClient.Receive(myIpEndPoint)
            Catch
                ' On a receive error the one-byte readBuffer fails the 654-byte check.
                returnDataByte = readBuffer
            End Try
            If returnDataByte.Length = 654 Then
                ' Loop bounds are inclusive, so the map holds loadPoints + 1 rows of rpmPoints + 1
                ' cells. Together they must fit in the 650 bytes from offset 4 to 653, or the
                ' reply index runs past the array.
                For i = 0 To arrayData.loadPoints
                    For x = 0 To arrayData.rpmPoints
                        ' Cells are stored row by row along the load index. If rpmPoints were 19
                        ' (20 cells per row), cell x = 3, i = 2 would come from 4 + 2 * 20 + 3 =
                        ' 47.
                        arrayData.lambdaCorrectionFlagArray(x, i) = returnDataByte(4 + (((i * (arrayData.rpmPoints + 1)) + x)))
                    Next
                Next
                readSucessfull = True
            End If
        End If
        Return readSucessfull
    End Function

    ''' <summary>
    ''' Sends the whole flag map in a 660-byte frame that declares a length of 654. Cells start at
    ''' offset 6 in the same row order the read uses.
    ''' </summary>
    Public Function WriteLambdaCorrectionFlagArray() As Boolean
        Dim sendingBuffer() As Byte
        Dim returnDataByte() As Byte
        Dim sendingUshort As UInt16
        Dim i, x As Integer
        Dim index As Integer

        If ecuOnline = True Then
            dataChangedFlag = True
            sendingUshort = 654

            ' Uses + 5 rather than the + 6 of the other writes, so the last index is 659.
            ReDim sendingBuffer(0 To (sendingUshort + 5))
            WriteLambdaCorrectionFlagArray = False

            'Preamble
            sendingBuffer(0) = &H50
            sendingBuffer(1) = &H45
            sendingBuffer(2) = &H5B
            sendingBuffer(3) = &H7C
            'Length
            sendingBuffer(4) = HighByteUI(sendingUshort)
            sendingBuffer(5) = LowByteUI(sendingUshort)

            index = 6

            ' Walks the array's own bounds through UBound, outer over the second dimension and
            ' inner over the first, matching the read's (x, i) layout. The array must hold at most
            ' 654 cells, since index can only run from 6 to 659.
            For i = 0 To UBound(arrayData.lambdaCorrectionFlagArray, 2)
                For x = 0 To UBound(arrayData.lambdaCorrectionFlagArray, 1)
                    sendingBuffer(index) = arrayData.lambdaCorrectionFlagArray(x, i)
                    index = index + 1
                Next
            Next

            ' Any bytes after the map stay zero, and the reply decides the result through
            ' CheckForOK.
            returnDataByte = SendUdpData(sendingBuffer, -1)
            WriteLambdaCorrectionFlagArray = CheckForOK(returnDataByte)
        Else
            ' Offline, nothing is sent and True is returned.
            Return True
        End If
    End Function

    ''' <summary>
    ''' Packs the charge time data into a 107-byte frame declaring length 100. The data is five
    ''' unsigned rpm breakpoints, five unsigned voltage breakpoints and a 5 by 5 table of single
    ''' bytes.
    ''' </summary>
    Public Function WriteChargeTime() As Boolean
        Dim sendingBuffer() As Byte
        Dim index As Integer
        Dim sendingUshort As UInt16
        Dim returnDataByte() As Byte

        If ecuOnline = True Then
            dataChangedFlag = True
            sendingUshort = 100
            ReDim sendingBuffer(0 To (sendingUshort + 6))


            'Preamble
            sendingBuffer(0) = &H50
            sendingBuffer(1) = &H45
            sendingBuffer(2) = &H5C
            sendingBuffer(3) = &H7C
            'Length
            sendingBuffer(4) = HighByteUI(sendingUshort)
            sendingBuffer(5) = LowByteUI(sendingUshort)

            ' The rpm breakpoints occupy 6 to 15 and the voltage breakpoints 16 to 25, each sent
            ' high byte first.
            index = 6
            'Rpm array
            sendingBuffer(index) = HighByteUI(engineData.chargeTimeRpmArray(0))
            sendingBuffer(index + 1) = LowByteUI(engineData.chargeTimeRpmArray(0))
            sendingBuffer(index + 2) = HighByteUI(engineData.chargeTimeRpmArray(1))
            sendingBuffer(index + 3) = LowByteUI(engineData.chargeTimeRpmArray(1))
            sendingBuffer(index + 4) = HighByteUI(engineData.chargeTimeRpmArray(2))
            sendingBuffer(index + 5) = LowByteUI(engineData.chargeTimeRpmArray(2))
            sendingBuffer(index + 6) = HighByteUI(engineData.chargeTimeRpmArray(3))
            sendingBuffer(index + 7) = LowByteUI(engineData.chargeTimeRpmArray(3))
            sendingBuffer(index + 8) = HighByteUI(engineData.chargeTimeRpmArray(4))
            sendingBuffer(index + 9) = LowByteUI(engineData.chargeTimeRpmArray(4))
            'Volt array
            sendingBuffer(index + 10) = HighByteUI(engineData.chargeTimeVoltArray(0))
            sendingBuffer(index + 11) = LowByteUI(engineData.chargeTimeVoltArray(0))
            sendingBuffer(index + 12) = HighByteUI(engineData.chargeTimeVoltArray(1))
            sendingBuffer(index + 13) = LowByteUI(engineData.chargeTimeVoltArray(1))
            sendingBuffer(index + 14) = HighByteUI(engineData.chargeTimeVoltArray(2))
            sendingBuffer(index + 15) = LowByteUI(engineData.chargeTimeVoltArray(2))
            sendingBuffer(index + 16) = HighByteUI(engineData.chargeTimeVoltArray(3))
            sendingBuffer(index + 17) = LowByteUI(engineData.chargeTimeVoltArray(3))
            sendingBuffer(index + 18) = HighByteUI(engineData.chargeTimeVoltArray(4))
            sendingBuffer(index + 19) = LowByteUI(engineData.chargeTimeVoltArray(4))
            'Voltage * rpm array
            Dim i, x As Integer
            ' The table starts at 26 and fills 25 bytes, up to 50; bytes 51 to 106 stay zero.
            index = index + 20
            ' The first index is the outer loop, so row 0 goes out as (0,0) through (0,4) before
            ' row 1 starts. ReadChargeTime fills the array in the same order.
            For i = 0 To 4
                For x = 0 To 4
                    sendingBuffer(index) = engineData.chargeTimeValueArray(i, x)
                    index = index + 1
                Next
            Next
            ' The ECU reply decides the result through CheckForOK.
            returnDataByte = SendUdpData(sendingBuffer, -1)
            WriteChargeTime = CheckForOK(returnDataByte)
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Reads the charge time block back from a reply of exactly 100 bytes. Fields start at offset
    ''' 5, so the breakpoints sit at 5 to 24 and the table at 25 to 49.
    ''' </summary>
    Public Function ReadChargeTime() As Boolean

        Dim sendingBuffer(0 To 5) As Byte
        Dim returnDataByte(), receivedData(0) As Byte
        Dim readSucessfull As Boolean = False
        Dim index, i, x As Integer

        sendingBuffer(0) = &H50
        sendingBuffer(1) = &H45
        ' The read request carries its own third selector byte, distinct from the one
        ' WriteChargeTime sends.
        sendingBuffer(2) = &H4D
        sendingBuffer(3) = &H7C
        sendingBuffer(4) = 0
        sendingBuffer(5) = 0

        If ecuOnline = True Then
            sendingUdpClient.Send(sendingBuffer, sendingBuffer.Length)
            Try
                returnDataByte = receivingUdpClient.Receive(myIpEndPoint)
            Catch
                ' A receive error substitutes the one-byte receivedData, which fails the 100-byte
                ' check.
                returnDataByte = receivedData
            End Try
            index = 5

            If returnDataByte.Length = 100 Then

                readSucessfull = True
                'Rpm array
                engineData.chargeTimeRpmArray(0) = CUShort(returnDataByte(index) * 256 + returnDataByte(index + 1))
                engineData.chargeTimeRpmArray(1) = CUShort(returnDataByte(index + 2) * 256 + returnDataByte(index + 3))
                engineData.chargeTimeRpmArray(2) = CUShort(returnDataByte(index + 4) * 256 + returnDataByte(index + 5))
                engineData.chargeTimeRpmArray(3) = CUShort(returnDataByte(index + 6) * 256 + returnDataByte(index + 7))
                engineData.chargeTimeRpmArray(4) = CUShort(returnDataByte(index + 8) * 256 + returnDataByte(index + 9))
                'Volt array
                engineData.chargeTimeVoltArray(0) = CUShort(returnDataByte(index + 10) * 256 + returnDataByte(index + 11))
                engineData.chargeTimeVoltArray(1) = CUShort(returnDataByte(index + 12) * 256 + returnDataByte(index + 13))
                engineData.chargeTimeVoltArray(2) = CUShort(returnDataByte(index + 14) * 256 + returnDataByte(index + 15))
                engineData.chargeTimeVoltArray(3) = CUShort(returnDataByte(index + 16) * 256 + returnDataByte(index + 17))
                engineData.chargeTimeVoltArray(4) = CUShort(returnDataByte(index + 18) * 256 + returnDataByte(index + 19))
                'Voltage * rpm array
                index = index + 20

                ' Here x is the outer loop but indexes the first dimension, so the fill order
                ' equals the write's: first index outer, second inner.
                For x = 0 To 4
                    For i = 0 To 4
                        engineData.chargeTimeValueArray(x, i) = returnDataByte(index)
                        index = index + 1
                    Next
                Next
            End If
        End If
        Return readSucessfull

    End Function

    ''' <summary>
    ''' Packs fuel and ignition compensation settings for a digital input into a 107-byte frame
    ''' declaring length 100. Each part has three single-byte settings followed by seven signed
    ''' 16-bit values.
    ''' </summary>
    Public Function WriteDigitalInputComp() As Boolean
        Dim bufferSize As UInt16
        Dim index As Integer
        Dim returnDataByte() As Byte

        If ecuOnline = True Then
            dataChangedFlag = True
            bufferSize = 100

            Dim sendingBuffer(0 To bufferSize + 6) As Byte
            'preamble
            sendingBuffer(0) = &H50
            sendingBuffer(1) = &H45
            sendingBuffer(2) = &H5D
            sendingBuffer(3) = &H7C
            'Length
            sendingBuffer(4) = HighByteUI(bufferSize)
            sendingBuffer(5) = LowByteUI(bufferSize)
            ' The fuel settings sit at 6 to 8 and their seven values at 9 to 22.
            index = 6

            sendingBuffer(index) = engineData.digitalInputFuelCompEnable
            sendingBuffer(index + 1) = engineData.digitalInputFuelCompFilter
            sendingBuffer(index + 2) = engineData.digitalInputFuelCompInvertFlag
            index = index + 3

            Dim i As Integer
            ' Covers seven entries, indices 0 to 6, taking 14 bytes, each sent high byte first.
            For i = 0 To 6
                sendingBuffer(index) = HighByteSI(engineData.digitalInputFuelComp(i))
                sendingBuffer(index + 1) = LowbyteSI(engineData.digitalInputFuelComp(i))
                index = index + 2
            Next
            ' The ignition settings follow at 23 to 25 and their seven values at 26 to 39; bytes
            ' 40 to 106 stay zero.
            sendingBuffer(index) = engineData.digitalInputIgnCompEnable
            sendingBuffer(index + 1) = engineData.digitalInputIgnCompFilter
            sendingBuffer(index + 2) = engineData.digitalInputIgnCompInvertFlag
            index = index + 3
            For i = 0 To 6
                sendingBuffer(index) = HighByteSI(engineData.digitalInputIgnComp(i))
                sendingBuffer(index + 1) = LowbyteSI(engineData.digitalInputIgnComp(i))
                index = index + 2

            Next

            ' The reply decides the result through CheckForOK; offline the function returns True
            ' without sending.
            returnDataByte = SendUdpData(sendingBuffer, -1)
            WriteDigitalInputComp = CheckForOK(returnDataByte)
        Else
            WriteDigitalInputComp = True
        End If
    End Function

End Module
