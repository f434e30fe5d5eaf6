' Moves groups of engine settings between the shared engineData structure and the ECU over UDP,
' and reads one live snapshot into realTimeLambda. Each write builds a zero-filled buffer with a
' six-byte header, packs every field as a single byte or a high/low byte pair in a fixed order,
' sends it through SendUdpData and returns the CheckForOK verdict on the reply. Each read sends a
' short request directly on sendingUdpClient, blocks on receivingUdpClient and decodes only when
' the datagram has the exact expected length. A read walks offsets in the same order its matching
' write packs them, so changing one layout means changing both. While ecuOnline is False nothing
' is sent: writes report True and reads report False.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Net.Sockets
Imports System.Net
Partial Module frmEthernet
    ''' <summary>
    ''' Packs the starting-compensation settings into a message whose length word declares 200
    ''' payload bytes and returns the CheckForOK result for the ECU reply; offline it returns True
    ''' without sending.
    ''' </summary>
    Function WriteStarting() As Boolean
        Dim TempArr() As Byte
        Dim z As Integer
        Dim txBytes As Integer
        Dim rxbuf() As Byte
        If ecuOnline = True Then
            ' Raised before the send, so it is set even when the ECU later rejects the data.
            dataChangedFlag = True
            txBytes = 200 'size of startup tx data
            ' ReDim takes an upper bound, so this makes 207 zero-filled elements; the payload
            ' written below is 13 single bytes plus 58 words, 129 bytes at indices 6..134, and
            ' everything after stays zero.
            ReDim TempArr(txBytes + 6) 'array to hold header + msg type + length word + txdata + lrc
            TempArr(0) = 80 'header
            TempArr(1) = 69
            TempArr(2) = 86 'message type
            TempArr(3) = 124
            ' The length word carries the nominal size 200, not the 129 bytes actually filled; the
            ' read side rebuilds such pairs as high*256+low.
            TempArr(4) = HighByteUI(txBytes) 'high byte of length word
            TempArr(5) = LowByteUI(txBytes) 'low byte of length word

            ' z is the running write position; each word advances it by 2, and this order must
            ' match readStarting's parse order exactly.
            z = 6 'index into TempArr
            TempArr(z) = engineData.ignitionCompStartingEnable
            TempArr(z + 1) = HighByteUI(engineData.startingIgnitionRpm)
            TempArr(z + 2) = LowByteUI(engineData.startingIgnitionRpm)
            ' The angle goes through the signed SI helpers, while the rpm and cycle counts use the
            ' unsigned UI helpers.
            TempArr(z + 3) = HighByteSI(engineData.startingIgnitionAngle)
            TempArr(z + 4) = LowbyteSI(engineData.startingIgnitionAngle)
            TempArr(z + 5) = engineData.fuelCompStartingEnable
            TempArr(z + 6) = HighByteUI(engineData.startingFuelRpm)
            TempArr(z + 7) = LowByteUI(engineData.startingFuelRpm)
            TempArr(z + 8) = engineData.startingFuelTempType
            TempArr(z + 9) = HighByteUI(engineData.startingIgnitionCycles)
            TempArr(z + 10) = LowByteUI(engineData.startingIgnitionCycles)
            TempArr(z + 11) = engineData.startingIgnitionFireOnToothEdgeFlag
            TempArr(z + 12) = engineData.startingFuelPrimingType
            ' The scalar fields above fill indices 6..18, so the tables begin at 19.
            z = z + 13
            For i = 0 To 7
                TempArr(z) = HighByteSI(engineData.startingFuelTempArray(i))
                TempArr(z + 1) = LowbyteSI(engineData.startingFuelTempArray(i))
                z = z + 2
            Next
            For i = 0 To 7
                ' The two-dimensional table is flattened row by row, (0,0),(0,1),(1,0)..., giving
                ' 16 words.
                For j = 0 To 1
                    TempArr(z) = HighByteSI(engineData.startingFuelBeforeArray(i, j))
                    TempArr(z + 1) = LowbyteSI(engineData.startingFuelBeforeArray(i, j))
                    z = z + 2
                Next
            Next
            For i = 0 To 7
                TempArr(z) = HighByteSI(engineData.startingFuelAfterArray(i))
                TempArr(z + 1) = LowbyteSI(engineData.startingFuelAfterArray(i))
                z = z + 2
            Next
            For i = 0 To 7
                TempArr(z) = HighByteSI(engineData.startingFuelDelayArray(i))
                TempArr(z + 1) = LowbyteSI(engineData.startingFuelDelayArray(i))
                z = z + 2
            Next
            For i = 0 To 7
                TempArr(z) = HighByteSI(engineData.startingFuelDecayArray(i))
                TempArr(z + 1) = LowbyteSI(engineData.startingFuelDecayArray(i))
                z = z + 2
            Next
            For i = 0 To 1
                TempArr(z) = HighByteUI(engineData.startingFuelTimeArray(i))
                TempArr(z + 1) = LowByteUI(engineData.startingFuelTimeArray(i))
                z = z + 2
            Next
            For i = 0 To 7
                TempArr(z) = HighByteUI(engineData.startingFuelPrimingPulseArray(i))
                TempArr(z + 1) = LowByteUI(engineData.startingFuelPrimingPulseArray(i))
                z = z + 2
            Next
            ' The reply bytes returned by SendUdpData go to CheckForOK, and that result becomes
            ' the return value.
            rxbuf = SendUdpData(TempArr, -1)
            WriteStarting = CheckForOK(rxbuf)
        Else
            ' Offline, nothing is sent and success is reported, so a False result only comes from
            ' a reply that CheckForOK rejects.
            WriteStarting = True
        End If

    End Function
    ''' <summary>
    ''' Requests the starting settings and, only when a 200-byte datagram arrives, overwrites every
    ''' starting field in engineData; it returns whether that decoding ran.
    ''' </summary>
    Function readStarting() As Boolean
        Dim bytesReceived() As Byte = New Byte() {0}
        ' The request is six bytes: the common header bytes, request code 69 at index 2 and a zero
        ' length word.
        Dim bufferTx(5) As Byte
        Dim okFlag As Boolean = False
        bufferTx(0) = 80
        bufferTx(1) = 69
        bufferTx(2) = 69
        bufferTx(3) = 124
        bufferTx(4) = 0
        bufferTx(5) = 0

        Dim j As Integer = 5 'first char of actual data
        Dim i As Integer
        Dim z As Integer
        If ecuOnline = True Then
            ' Sent directly on sendingUdpClient rather than through SendUdpData, so the receive is
            ' handled here.
            sendingUdpClient.Send(bufferTx, bufferTx.Length)
            Try
                ' Receive blocks and updates myIpEndPoint with the sender; any exception is
                ' swallowed and replaced by a one-byte array, which fails the length check, leaves
                ' engineData untouched and makes the result False.
                bytesReceived = receivingUdpClient.Receive(myIpEndPoint)
            Catch
                bytesReceived = New Byte() {0}
            End Try


            ' The length test is on the whole datagram; data starts at index 5, so the 129 decoded
            ' bytes span 5..133 and the rest is not read.
            If bytesReceived.Length = 200 Then
                okFlag = True
                engineData.ignitionCompStartingEnable = bytesReceived(j)
                ' Unsigned words are rebuilt as high*256+low, e.g. bytes 3 and 232 give 768+232 =
                ' 1000.
                engineData.startingIgnitionRpm = (bytesReceived(j + 1) * 256) + bytesReceived(j + 2)
                engineData.startingIgnitionAngle = SignedIntConversion(bytesReceived(j + 3), bytesReceived(j + 4))
                engineData.fuelCompStartingEnable = bytesReceived(j + 5)
                engineData.startingFuelRpm = (bytesReceived(j + 6) * 256) + bytesReceived(j + 7)
                engineData.startingFuelTempType = bytesReceived(j + 8)
                engineData.startingIgnitionCycles = (bytesReceived(j + 9) * 256) + bytesReceived(j + 10)
                engineData.startingIgnitionFireOnToothEdgeFlag = bytesReceived(j + 11)
                engineData.startingFuelPrimingType = bytesReceived(j + 12)
                ' 5+13 = 18 is where the tables begin, one position lower than in WriteStarting
                ' because the reply data starts at 5 instead of 6.
                z = j + 13 'increment array pointer
                For i = 0 To 7
                    engineData.startingFuelTempArray(i) = SignedIntConversion(bytesReceived(z), bytesReceived(z + 1))
                    z = z + 2
                Next
                For i = 0 To 7
                    ' j is reused here as the inner counter; from this point z alone carries the
                    ' position, so losing the base offset does not affect decoding.
                    For j = 0 To 1
                        engineData.startingFuelBeforeArray(i, j) = SignedIntConversion(bytesReceived(z), bytesReceived(z + 1))
                        z = z + 2
                    Next
                Next
                For i = 0 To 7
                    engineData.startingFuelAfterArray(i) = SignedIntConversion(bytesReceived(z), bytesReceived(z + 1))
                    z = z + 2
                Next
                For i = 0 To 7
                    engineData.startingFuelDelayArray(i) = SignedIntConversion(bytesReceived(z), bytesReceived(z + 1))
                    z = z + 2
                Next
                For i = 0 To 7
                    engineData.startingFuelDecayArray(i) = SignedIntConversion(bytesReceived(z), bytesReceived(z + 1))
                    z = z + 2
                Next
                For i = 0 To 1
                    engineData.startingFuelTimeArray(i) = SignedIntConversion(bytesReceived(z), bytesReceived(z + 1))
                    z = z + 2
                Next
                For i = 0 To 7
                    engineData.startingFuelPrimingPulseArray(i) = SignedIntConversion(bytesReceived(z), bytesReceived(z + 1))
                    z = z + 2
                Next
            End If
        End If
        readStarting = okFlag
    End Function
    ''' <summary>
    ''' Requests the acceleration and deceleration settings and decodes them into engineData only
    ''' when a 350-byte reply arrives, returning True in that case.
    ''' </summary>
    Function ReadAccel() As Boolean
        Dim bytesReceived() As Byte = New Byte() {0}
        ' Unlike the six-byte starting request, this request is five bytes with a single trailing
        ' zero.
        Dim bufferTx(4) As Byte
        Dim okFlag As Boolean = False
        bufferTx(0) = 80
        bufferTx(1) = 69
        bufferTx(2) = 71
        bufferTx(3) = 124
        bufferTx(4) = 0

        Dim k As Integer 'index into buffer
        Dim j As Integer
        If ecuOnline = True Then
            sendingUdpClient.Send(bufferTx, bufferTx.Length)
            Try
                bytesReceived = receivingUdpClient.Receive(myIpEndPoint)
            Catch
                bytesReceived = New Byte() {0}
            End Try
            ' The decoded bytes run from index 5 to 272, and the remainder of the 350 bytes is
            ' ignored.
            If bytesReceived.Length = 350 Then
                k = 5 'first data in read buffer
                engineData.fuelCompAccelEnable = bytesReceived(k)
                engineData.accelType = bytesReceived(k + 1)
                engineData.accelTempType = bytesReceived(k + 2)
                engineData.accelFilterType = bytesReceived(k + 3)
                engineData.accelMinLoad = SignedIntConversion(bytesReceived(k + 4), bytesReceived(k + 5))

                ' Bytes k+6..k+9 are skipped, matching the four zero bytes WriteAccel leaves after
                ' accelMinLoad, so the tables start at 15.
                j = k + 10
                For i = 0 To 7
                    engineData.accelBaseArray(i) = SignedIntConversion(bytesReceived(j), bytesReceived(j + 1))
                    j = j + 2
                Next i
                For i = 0 To 7
                    engineData.accelRateArray(i) = SignedIntConversion(bytesReceived(j), bytesReceived(j + 1))
                    j = j + 2
                Next i
                For i = 0 To 7
                    engineData.accelTimeArray(i) = SignedIntConversion(bytesReceived(j), bytesReceived(j + 1))
                    j = j + 2
                Next i
                For i = 0 To 7
                    engineData.accelTimeRpmArray(i) = SignedIntConversion(bytesReceived(j), bytesReceived(j + 1))
                    j = j + 2
                Next i
                For i = 0 To 7
                    engineData.accelLoadCompArray(i) = SignedIntConversion(bytesReceived(j), bytesReceived(j + 1))
                    j = j + 2
                Next i
                For i = 0 To 7
                    engineData.accelLoadArray(i) = SignedIntConversion(bytesReceived(j), bytesReceived(j + 1))
                    j = j + 2
                Next i
                For i = 0 To 7
                    engineData.accelTempCompArray(i) = SignedIntConversion(bytesReceived(j), bytesReceived(j + 1))
                    j = j + 2
                Next i
                For i = 0 To 7
                    engineData.accelTempArray(i) = SignedIntConversion(bytesReceived(j), bytesReceived(j + 1))
                    j = j + 2
                Next i
                For i = 0 To 7
                    engineData.accelRpmCompArray(i) = SignedIntConversion(bytesReceived(j), bytesReceived(j + 1))
                    j = j + 2
                Next i
                For i = 0 To 7
                    engineData.accelRpmArray(i) = SignedIntConversion(bytesReceived(j), bytesReceived(j + 1))
                    j = j + 2
                Next i

                ' The deceleration tables follow straight after the ten acceleration tables, at
                ' 15+160 = 175.
                For i = 0 To 7
                    engineData.decelBaseArray(i) = SignedIntConversion(bytesReceived(j), bytesReceived(j + 1))
                    j = j + 2
                Next i
                For i = 0 To 7
                    engineData.decelRateArray(i) = SignedIntConversion(bytesReceived(j), bytesReceived(j + 1))
                    j = j + 2
                Next i
                For i = 0 To 7
                    engineData.decelTimeArray(i) = SignedIntConversion(bytesReceived(j), bytesReceived(j + 1))
                    j = j + 2
                Next i
                For i = 0 To 7
                    engineData.decelLoadCompArray(i) = SignedIntConversion(bytesReceived(j), bytesReceived(j + 1))
                    j = j + 2
                Next i
                For i = 0 To 7
                    engineData.decelTempCompArray(i) = SignedIntConversion(bytesReceived(j), bytesReceived(j + 1))
                    j = j + 2
                Next i
                For i = 0 To 7
                    engineData.decelRpmCompArray(i) = SignedIntConversion(bytesReceived(j), bytesReceived(j + 1))
                    j = j + 2
                Next i
                ' The final word sits at 175+96 = 271..272.
                engineData.decelMinRpm = SignedIntConversion(bytesReceived(j), bytesReceived(j + 1))


                ' Set last, after every field has been overwritten.
                okFlag = True
            End If
        End If
        ReadAccel = okFlag
    End Function
    ''' <summary>
    ''' Packs the acceleration and deceleration settings into a message declaring 350 payload bytes
    ''' and returns the CheckForOK result for the reply; offline it returns True.
    ''' </summary>
    Function WriteAccel() As Boolean
        Dim TempArr() As Byte
        Dim i As Integer
        Dim z As Integer
        Dim txBytes As Integer
        Dim rxbuf() As Byte
        If ecuOnline = True Then
            dataChangedFlag = True
            txBytes = 350 'size of accel tx data
            ' Makes 357 zero-filled elements; the packed data is 268 bytes ending at index 273.
            ReDim TempArr(txBytes + 6) 'array to hold header + msg type + length word + txdata + lrc
            TempArr(0) = 80 'header
            TempArr(1) = 69
            TempArr(2) = 87 'message type
            TempArr(3) = 124
            TempArr(4) = HighByteUI(txBytes) 'high byte of length word
            TempArr(5) = LowByteUI(txBytes) 'low byte of length word


            z = 6 'index into Temparr
            TempArr(z) = engineData.fuelCompAccelEnable
            TempArr(z + 1) = engineData.accelType
            TempArr(z + 2) = engineData.accelTempType
            TempArr(z + 3) = engineData.accelFilterType
            TempArr(z + 4) = HighByteSI(engineData.accelMinLoad)
            TempArr(z + 5) = LowbyteSI(engineData.accelMinLoad)
            ' Advances by 10 although only 6 bytes were written, leaving indices 12..15 as zero
            ' padding that ReadAccel skips with its own +10; the acceleration tables start at 16.
            z = z + 10
            For i = 0 To 7
                TempArr(z) = HighByteSI(engineData.accelBaseArray(i))
                TempArr(z + 1) = LowbyteSI(engineData.accelBaseArray(i))
                z = z + 2
            Next i
            For i = 0 To 7
                TempArr(z) = HighByteSI(engineData.accelRateArray(i))
                TempArr(z + 1) = LowbyteSI(engineData.accelRateArray(i))
                z = z + 2
            Next i
            For i = 0 To 7
                TempArr(z) = HighByteSI(engineData.accelTimeArray(i))
                TempArr(z + 1) = LowbyteSI(engineData.accelTimeArray(i))
                z = z + 2
            Next i
            For i = 0 To 7
                TempArr(z) = HighByteSI(engineData.accelTimeRpmArray(i))
                TempArr(z + 1) = LowbyteSI(engineData.accelTimeRpmArray(i))
                z = z + 2
            Next i
            For i = 0 To 7
                TempArr(z) = HighByteSI(engineData.accelLoadCompArray(i))
                TempArr(z + 1) = LowbyteSI(engineData.accelLoadCompArray(i))
                z = z + 2
            Next i
            For i = 0 To 7
                TempArr(z) = HighByteSI(engineData.accelLoadArray(i))
                TempArr(z + 1) = LowbyteSI(engineData.accelLoadArray(i))
                z = z + 2
            Next i
            For i = 0 To 7
                TempArr(z) = HighByteSI(engineData.accelTempCompArray(i))
                TempArr(z + 1) = LowbyteSI(engineData.accelTempCompArray(i))
                z = z + 2
            Next i
            For i = 0 To 7
                TempArr(z) = HighByteSI(engineData.accelTempArray(i))
                TempArr(z + 1) = LowbyteSI(engineData.accelTempArray(i))
                z = z + 2
            Next i
            For i = 0 To 7
                TempArr(z) = HighByteSI(engineData.accelRpmCompArray(i))
                TempArr(z + 1) = LowbyteSI(engineData.accelRpmCompArray(i))
                z = z + 2
            Next i
            For i = 0 To 7
                TempArr(z) = HighByteSI(engineData.accelRpmArray(i))
                TempArr(z + 1) = LowbyteSI(engineData.accelRpmArray(i))
                z = z + 2
            Next i

            ' The deceleration tables start at 16+160 = 176.
            For i = 0 To 7
                TempArr(z) = HighByteSI(engineData.decelBaseArray(i))
                TempArr(z + 1) = LowbyteSI(engineData.decelBaseArray(i))
                z = z + 2
            Next i
            For i = 0 To 7
                TempArr(z) = HighByteSI(engineData.decelRateArray(i))
                TempArr(z + 1) = LowbyteSI(engineData.decelRateArray(i))
                z = z + 2
            Next i
            For i = 0 To 7
                TempArr(z) = HighByteSI(engineData.decelTimeArray(i))
                TempArr(z + 1) = LowbyteSI(engineData.decelTimeArray(i))
                z = z + 2
            Next i
            For i = 0 To 7
                TempArr(z) = HighByteSI(engineData.decelLoadCompArray(i))
                TempArr(z + 1) = LowbyteSI(engineData.decelLoadCompArray(i))
                z = z + 2
            Next i
            For i = 0 To 7
                TempArr(z) = HighByteSI(engineData.decelTempCompArray(i))
                TempArr(z + 1) = LowbyteSI(engineData.decelTempCompArray(i))
                z = z + 2
            Next i
            For i = 0 To 7
                TempArr(z) = HighByteSI(engineData.decelRpmCompArray(i))
                TempArr(z + 1) = LowbyteSI(engineData.decelRpmCompArray(i))
                z = z + 2
            Next i

            ' These are the last bytes written, at 272..273; z is not advanced afterwards.
            TempArr(z) = HighByteSI(engineData.decelMinRpm)
            TempArr(z + 1) = LowbyteSI(engineData.decelMinRpm)



            ' The field order and the four-byte gap must stay in step with ReadAccel.
            rxbuf = SendUdpData(TempArr, -1)
            WriteAccel = CheckForOK(rxbuf)
        Else
            WriteAccel = True
        End If

    End Function
    ''' <summary>
    ''' Polls a live snapshot into realTimeLambda and decodes it only when the reply is exactly 16
    ''' bytes.
    ''' </summary>
    Function ReadLambdaRealTime() As Boolean
        Dim ReadBytes() As Byte = New Byte() {0}
        Dim bufferTx(4) As Byte
        Dim okFlag As Boolean = False
        bufferTx(0) = 80
        bufferTx(1) = 69
        bufferTx(2) = 16
        bufferTx(3) = 124
        bufferTx(4) = 0

        Dim k As Integer 'index into buffer
        If ecuOnline = True Then

            sendingUdpClient.Send(bufferTx, bufferTx.Length)
            Try
                ReadBytes = receivingUdpClient.Receive(myIpEndPoint)
            Catch
                ReadBytes = New Byte() {0}
            End Try
            ' Ten bytes at indices 5..14 are used; index 15 is not read.
            If ReadBytes.Length = 16 Then
                k = 5 'first data in read buffer
                ' rpm and lambda are unsigned words, e.g. 12 and 34 give 12*256+34 = 3106; load is
                ' signed through SignedIntConversion, and the I1/I2 values are single bytes.
                realTimeLambda.rpm = (ReadBytes(k) * 256) + ReadBytes(k + 1)
                realTimeLambda.rpmI1 = ReadBytes(k + 2)
                realTimeLambda.rpmI2 = ReadBytes(k + 3)
                realTimeLambda.load = SignedIntConversion(ReadBytes(k + 4), ReadBytes(k + 5))
                realTimeLambda.loadI1 = ReadBytes(k + 6)
                realTimeLambda.loadI2 = ReadBytes(k + 7)
                realTimeLambda.lambda = (ReadBytes(k + 8) * 256) + ReadBytes(k + 9)

                okFlag = True
            End If

        End If
        ReadLambdaRealTime = okFlag
    End Function
    ''' <summary>
    ''' Packs the MAF settings and two 16-point calibration tables into a message declaring 100
    ''' payload bytes; it returns the CheckForOK result, or True when offline.
    ''' </summary>
    Function WriteMaf() As Boolean
        Dim TempArr() As Byte
        Dim i As Integer
        Dim z As Integer
        Dim txBytes As Integer
        Dim rxbuf() As Byte
        If ecuOnline = True Then
            dataChangedFlag = True
            txBytes = 100 'size of maf tx data
            ' Makes 107 zero-filled elements; 7 settings bytes at 6..12 are followed by 64 table
            ' bytes ending at 76.
            ReDim TempArr(txBytes + 6) 'array to hold header + msg type + length word + txdata + lrc
            TempArr(0) = 80 'header
            TempArr(1) = 69
            TempArr(2) = 88 'message type
            TempArr(3) = 124
            TempArr(4) = HighByteUI(txBytes) 'high byte of length word
            TempArr(5) = LowByteUI(txBytes) 'low byte of length word


            z = 6 'index into TempArr
            TempArr(z) = engineData.mafSensorType
            TempArr(z + 1) = engineData.mafSensorChannel
            TempArr(z + 2) = engineData.mafFilterType
            TempArr(z + 3) = HighByteUI(engineData.mafLowerBounds)
            TempArr(z + 4) = LowByteUI(engineData.mafLowerBounds)
            TempArr(z + 5) = HighByteUI(engineData.mafUpperBounds)
            TempArr(z + 6) = LowByteUI(engineData.mafUpperBounds)


            ' The first table covers 13..44 and the second covers 45..76.
            z = z + 7
            For i = 0 To 15
                TempArr(z) = HighByteSI(engineData.mafSensorGramsPerSecCal(i))
                TempArr(z + 1) = LowbyteSI(engineData.mafSensorGramsPerSecCal(i))
                z = z + 2
            Next i

            ' Each table here has 16 entries, twice the length of the starting and acceleration
            ' tables.
            For i = 0 To 15
                TempArr(z) = HighByteSI(engineData.mafSensorVoltageCal(i))
                TempArr(z + 1) = LowByteUI(engineData.mafSensorVoltageCal(i))
                z = z + 2
            Next i

            ' The packing order must match readMaf's parse order.
            rxbuf = SendUdpData(TempArr, -1)
            WriteMaf = CheckForOK(rxbuf)
        Else
            WriteMaf = True
        End If

    End Function
    ''' <summary>
    ''' Requests the MAF settings and, on a 100-byte reply, overwrites the same fields WriteMaf
    ''' sends; it returns whether decoding ran.
    ''' </summary>
    Function readMaf() As Boolean
        Dim bytesReceived() As Byte = New Byte() {0}
        ' A six-byte request like readStarting's, ending in a zero length word.
        Dim bufferTx(5) As Byte
        Dim okFlag As Boolean = False
        bufferTx(0) = 80
        bufferTx(1) = 69
        bufferTx(2) = 72
        bufferTx(3) = 124
        bufferTx(4) = 0
        bufferTx(5) = 0

        Dim j As Integer = 5 'first char of actual data
        Dim i As Integer
        Dim z As Integer
        If ecuOnline = True Then
            sendingUdpClient.Send(bufferTx, bufferTx.Length)
            Try
                bytesReceived = receivingUdpClient.Receive(myIpEndPoint)
            Catch
                bytesReceived = New Byte() {0}
            End Try

            ' The decoded bytes run from 5 to 75; okFlag is set before decoding starts, unlike
            ' ReadAccel, which sets it at the end.
            If bytesReceived.Length = 100 Then
                okFlag = True
                engineData.mafSensorType = bytesReceived(j)
                engineData.mafSensorChannel = bytesReceived(j + 1)
                engineData.mafFilterType = bytesReceived(j + 2)
                ' The bounds are unsigned words, e.g. bytes 1 and 244 give 256+244 = 500.
                engineData.mafLowerBounds = (bytesReceived(j + 3) * 256) + bytesReceived(j + 4)
                engineData.mafUpperBounds = (bytesReceived(j + 5) * 256) + bytesReceived(j + 6)
                ' The calibration tables start at 12: grams-per-second values at 12..43 and
                ' voltage values at 44..75, both decoded as signed.
                z = j + 7 'increment array pointer
                For i = 0 To 15
                    engineData.mafSensorGramsPerSecCal(i) = SignedIntConversion(bytesReceived(z), bytesReceived(z + 1))
                    z = z + 2
                Next i
                For i = 0 To 15
                    engineData.mafSensorVoltageCal(i) = SignedIntConversion(bytesReceived(z), bytesReceived(z + 1))
                    z = z + 2
                Next i
            End If
        End If
        readMaf = okFlag
    End Function
End Module
