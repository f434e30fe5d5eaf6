' Builds UDP command packets for the ECU and decodes its fixed-size replies into shared module
' state: engineData, version fields, data-acquisition buffers and trigger-diagnostics arrays. Each
' packet starts with "P", "E" and a command byte, then &H7C or a caller-supplied counter/sync
' byte, then a two-byte payload length and the payload. Most commands go through SendUdpData and
' CheckForOK. The read functions call sendingUdpClient.Send and receivingUdpClient.Receive
' directly, turn a receive exception into a one-byte reply, and accept a reply only when its
' length matches exactly. Diagnostics decoding needs StopDiagnostics (wrap point) and the block
' reads to run before unWrapDiagnosticsArray and fixDiagnosticsArray.
Imports System.Net
Imports System.Net.Sockets

Partial Module frmEthernet

    ''' <summary>
    ''' Packs the digital I/O configuration into one "!" packet; the field order below is the wire
    ''' layout, so reordering any loop shifts every later field. Returns True without sending when
    ''' offline.
    ''' </summary>
    Function WriteDigitalArrays() As Boolean
        Dim i As Integer
        Dim bytePos As Integer
        Dim arraySize As UShort
        If ecuOnline Then
            ' Set before sending, so it is set even if the ECU rejects the write.
            dataChangedFlag = True
            arraySize = 100 'Always 100 even though some of the array are only 40 elements
            ' Upper bound arraySize + 6 gives 107 bytes: 6 header bytes plus the 100 the length
            ' field declares; any byte after the last field written stays zero.
            Dim result(arraySize + 6) As Byte
            result(0) = Asc("P")
            result(1) = Asc("E")
            result(2) = Asc("!")
            result(3) = &H7C
            result(4) = HighByteUI(arraySize)
            result(5) = LowByteUI(arraySize)
            bytePos = 6
            ' Field sizes come from the arrays' UBound, so resizing an engineData array changes
            ' where every later field lands.
            For i = 0 To UBound(engineData.digitalInputType)
                result(bytePos) = engineData.digitalInputType(i)
                bytePos = bytePos + 1
            Next i
            For i = 0 To UBound(engineData.digitalOutputType)
                result(bytePos) = engineData.digitalOutputType(i)
                bytePos = bytePos + 1
            Next i
            ' Output values are signed and go out as two bytes each, via HighByteSI then
            ' LowbyteSI.
            For i = 0 To UBound(engineData.digitalOutputValues)
                result(bytePos) = HighByteSI(engineData.digitalOutputValues(i))
                result(bytePos + 1) = LowbyteSI(engineData.digitalOutputValues(i))
                bytePos = bytePos + 2
            Next i
            result(bytePos) = engineData.fastInterruptType
            ' A fixed zero byte sits between fastInterruptType and digitalInputDirection.
            result(bytePos + 1) = 0
            result(bytePos + 2) = engineData.digitalInputDirection
            bytePos = bytePos + 3
            ' The fixed-advance count follows UBound of digitalInputType, not of
            ' digitalInputFixedAdvance, so both arrays must be at least the same length.
            For i = 0 To UBound(engineData.digitalInputType)
                result(bytePos) = HighByteSI(engineData.digitalInputFixedAdvance(i))
                result(bytePos + 1) = LowbyteSI(engineData.digitalInputFixedAdvance(i))
                bytePos = bytePos + 2
            Next i
            result(bytePos) = engineData.infoLightEnable1
            result(bytePos + 1) = engineData.infoLightEnable2
            bytePos = bytePos + 2
            For i = 0 To UBound(engineData.digitalOutputTestLightFlag)
                result(bytePos) = engineData.digitalOutputTestLightFlag(i)
                bytePos = bytePos + 1
            Next i
            result(bytePos) = engineData.fastInterruptDelayTimeIndex
            result(bytePos + 1) = engineData.fastInterruptCutTimeIndex

            Dim replyBuffer() As Byte
            replyBuffer = SendUdpData(result)

            ' The write counts as successful only when CheckForOK accepts the reply.
            WriteDigitalArrays = CheckForOK(replyBuffer)

        Else
            WriteDigitalArrays = True
        End If
    End Function

    ''' <summary>
    ''' Sends the "x" stop command with an empty payload. When the reply is exactly 50 bytes, it
    ''' stores the wrap point and the sample time used later. The function returns True on every
    ''' path, so a missing reply leaves the old values in place.
    ''' </summary>
    Function StopDiagnostics() As Boolean
        Dim result(5) As Byte
        Dim replyBuffer() As Byte
        Dim sampleTimeTicks As Long
        Dim sampleEvent As Byte

        If ecuOnline Then
            StopDiagnostics = False
            result(0) = Asc("P")
            result(1) = Asc("E")
            result(2) = Asc("x")
            result(3) = &H7C
            result(4) = 0
            result(5) = 0

            replyBuffer = SendUdpData(result)

            If replyBuffer.Length = 50 Then
                StopDiagnostics = True
                ' The tick count is big-endian in reply bytes 7 and 8. For example 0x01,0x2C gives
                ' 300.
                sampleTimeTicks = replyBuffer(7) * 256 + replyBuffer(8)
                sampleEvent = replyBuffer(15)
                ' This is the rotation point that unWrapDiagnosticsArray reads, so it must be
                ' refreshed before unwrapping.
                triggerDiagnosticeTmpCount = replyBuffer(16) * 256 + replyBuffer(17)

                ' Example: ticks 99 gives (99 + 1) / 1000000 * 1152 * 1000 = 115.2.
                triggerDiagnosticsSampleTime = (sampleTimeTicks + 1) / 1000000.0 * 1152 * 1000 'Assume 1us tick rate (Sequencer Timing)
                StopDiagnostics = True
            Else
                StopDiagnostics = True
            End If
        Else
            StopDiagnostics = True
        End If
    End Function

    ''' <summary>
    ''' Sends "y" with a four-byte payload: valid rpm rate, zero rpm rate, trigger type and the
    ''' pulse-width flag.
    ''' </summary>
    Function StartDiagnostics(ByVal validRpmRate As Byte, ByVal zeroRpmRate As Byte, ByVal triggerType As Byte, ByVal capturePulseWidthFlag As Boolean) As Boolean
        Dim result(9) As Byte
        Dim replyBuffer() As Byte
        If ecuOnline Then
            StartDiagnostics = False
            result(0) = Asc("P")
            result(1) = Asc("E")
            result(2) = Asc("y")
            result(3) = &H7C
            result(4) = 0
            result(5) = 4
            result(6) = validRpmRate
            result(7) = zeroRpmRate
            result(8) = triggerType
            ' CByte of a Boolean gives 0 for False and 255 for True, not 1.
            result(9) = CByte(capturePulseWidthFlag)

            replyBuffer = SendUdpData(result)
            StartDiagnostics = CheckForOK(replyBuffer)
        Else
            StartDiagnostics = True
        End If
    End Function
    ''' <summary>
    ''' Fetches one 512-byte block of diagnostics into triggerDiagnosticsTmpArrayP1.
    ''' fixDiagnosticsArray reads this buffer only for cam data on a PULSE_2_SYNC, two-processor
    ''' setup.
    ''' </summary>
    Function GetDiagnosticsP1(ByVal block As Byte, ByVal counter As Byte) As Boolean
        Dim result(6) As Byte
        Dim replyBuffer() As Byte
        Dim pos As Integer
        Dim i As Integer
        Dim j As Integer
        If ecuOnline Then
            GetDiagnosticsP1 = False
            result(0) = Asc("P")
            result(1) = Asc("E")
            result(2) = Asc("{")
            ' The caller's counter replaces the usual &H7C in this slot.
            result(3) = counter
            result(4) = 0
            result(5) = 1
            result(6) = block

            replyBuffer = SendUdpData(result)

            pos = 4
            ' A valid reply is 560 bytes: 4 header bytes, 2 count bytes and the 512 data bytes,
            ' with the rest unread. Any other length returns False and leaves the buffer
            ' untouched.
            If replyBuffer.Length = 560 Then
                GetDiagnosticsP1 = True


                triggerDiagnosticsCount = (replyBuffer(pos + 0) * 256) + replyBuffer(pos + 1)

                i = 0
                ' Block n fills indices n*512 to n*512+511. For example, block 3 fills 1536 to
                ' 2047. Blocks 0 to 17 together fill all 9216 bytes.
                For j = block * 512 To block * 512 + 511
                    triggerDiagnosticsTmpArrayP1(j) = replyBuffer(pos + i + 2)
                    i = i + 1
                Next j

            End If
        Else
            GetDiagnosticsP1 = True
        End If
    End Function

    ''' <summary>
    ''' Same exchange as GetDiagnosticsP1 but with command "z", filling triggerDiagnosticsTmpArray,
    ''' which the unwrap and fix steps use for every channel except, in one case, the cam.
    ''' </summary>
    Function GetDiagnostics(ByVal block As Byte, ByVal counter As Byte) As Boolean
        Dim result(6) As Byte
        Dim replyBuffer() As Byte
        Dim pos As Integer
        Dim i As Integer
        Dim j As Integer
        If ecuOnline Then
            GetDiagnostics = False
            result(0) = Asc("P")
            result(1) = Asc("E")
            result(2) = Asc("z")
            result(3) = counter
            result(4) = 0
            result(5) = 1
            result(6) = block

            replyBuffer = SendUdpData(result)

            pos = 4
            If replyBuffer.Length = 560 Then
                GetDiagnostics = True

                ' Big-endian sample count from reply bytes 4 and 5; it is overwritten by every
                ' block read.
                triggerDiagnosticsCount = (replyBuffer(pos + 0) * 256) + replyBuffer(pos + 1)

                i = 0
                For j = block * 512 To block * 512 + 511
                    triggerDiagnosticsTmpArray(j) = replyBuffer(pos + i + 2)
                    i = i + 1
                Next j

            End If
        Else
            GetDiagnostics = True
        End If
    End Function

    ''' <summary>
    ''' Rotates the sampled bytes so the one at triggerDiagnosticeTmpCount moves to index 0, turning
    ''' circular capture order into time order. It needs StopDiagnostics and all blocks read first.
    ''' </summary>
    Public Sub unWrapDiagnosticsArray()
        Dim i As Integer
        Dim j As Long
        ' A snapshot is needed because the rotation writes back into the array it reads from.
        Dim tempArray(9215) As Byte
        For i = 0 To 9215
            tempArray(i) = triggerDiagnosticsTmpArray(i)
        Next i

        i = 0
        ' Example with count 800: source bytes 800 to 9207 land at 0 to 8407, and then the loop
        ' below moves 0 to 799 to 8408 to 9207.
        For j = triggerDiagnosticeTmpCount To 9207
            triggerDiagnosticsTmpArray(i) = tempArray(j)
            i = i + 1
        Next j

        ' With a count of 0 this loop is empty and the first loop copies 0 to 9207 in place.
        For j = 0 To triggerDiagnosticeTmpCount - 1
            triggerDiagnosticsTmpArray(i) = tempArray(j)
            i = i + 1
        Next j


    End Sub

    ''' <summary>
    ''' Splits the 8-byte records in the diagnostics buffer into one array per signal. Record layout
    ''' is crank, cam, injector, status, coil, tooth, and a two-byte rpm.
    ''' </summary>
    Public Sub fixDiagnosticsArray()
        Dim i As Integer
        Dim j As Integer

        i = 0
        ' j steps 0, 8, ... 9208, giving 1152 records. The last record reads up to index 9215, the
        ' last element of the buffers.
        For j = 0 To 9208 Step 8
            triggerDiagnosticsArrayCrank(i) = triggerDiagnosticsTmpArray(j)
            ' Only a PULSE_2_SYNC sensor on a two-processor unit takes the cam byte from the P1
            ' buffer; every other case uses the main buffer.
            If (engineData.syncSensorType = SYNC_SENSOR_PULSE_2_SYNC) And Not singleProcessorFlag Then
                triggerDiagnosticsArrayCam(i) = triggerDiagnosticsTmpArrayP1(j + 1)
            Else
                triggerDiagnosticsArrayCam(i) = triggerDiagnosticsTmpArray(j + 1)
            End If
            triggerDiagnosticsArrayInjector(i) = triggerDiagnosticsTmpArray(j + 2)
            triggerDiagnosticsArrayStatus(i) = triggerDiagnosticsTmpArray(j + 3)
            triggerDiagnosticsArrayCoil(i) = triggerDiagnosticsTmpArray(j + 4)
            triggerDiagnosticsArrayTooth(i) = triggerDiagnosticsTmpArray(j + 5)
            ' Rpm is big-endian. For example, bytes 0x0B,0xB8 give 11*256 + 184 = 3000.
            triggerDiagnosticArrayRpm(i) = triggerDiagnosticsTmpArray(j + 6) * 256 + triggerDiagnosticsTmpArray(j + 7)

            i = i + 1
        Next j
    End Sub

    ''' <summary>
    ''' Sends the load and rpm axis arrays as one quote-character packet, with each value as two
    ''' bytes from HighByteUI then LowByteUI, load first. Returns True when offline.
    ''' </summary>
    Function WriteTableArrays() As Boolean
        Dim i As Integer
        Dim bytePos As Integer
        Dim arraySize As UShort
        WriteTableArrays = False
        If ecuOnline Then
            dataChangedFlag = True
            ' The length field is fixed at 300 whatever the array bounds.
            arraySize = 300
            Dim result(arraySize + 6) As Byte
            result(0) = Asc("P")
            result(1) = Asc("E")
            result(2) = Asc("""")
            result(3) = &H7C
            result(4) = HighByteUI(arraySize)
            result(5) = LowByteUI(arraySize)
            bytePos = 6
            For i = 0 To UBound(arrayData.loadArray)
                result(bytePos) = HighByteUI(arrayData.loadArray(i))
                result(bytePos + 1) = LowByteUI(arrayData.loadArray(i))
                bytePos = bytePos + 2
            Next i
            For i = 0 To UBound(arrayData.rpmArray)
                result(bytePos) = HighByteUI(arrayData.rpmArray(i))
                result(bytePos + 1) = LowByteUI(arrayData.rpmArray(i))
                bytePos = bytePos + 2
            Next i


            Dim replyBuffer() As Byte
            replyBuffer = SendUdpData(result)

            WriteTableArrays = CheckForOK(replyBuffer)

        Else
            WriteTableArrays = True
        End If
    End Function


    ''' <summary>
    ''' Reads the data-acquisition directory. It returns False when offline or when the reply is not
    ''' exactly 306 bytes.
    ''' </summary>
    Function ReadDataAcqDirectory() As Boolean
        Dim result(0) As Byte
        Dim command(4) As Byte
        Dim replyBuffer() As Byte
        Dim i As Integer
        Dim j As Integer

        ReadDataAcqDirectory = False
        command(0) = Asc("P")
        command(1) = Asc("E")
        command(2) = &HA0
        command(3) = &H7C
        command(4) = 0

        If ecuOnline Then
            ' The send happens outside the Try, so a send failure is not caught here.
            sendingUdpClient.Send(command, command.Length)
            Try
                replyBuffer = receivingUdpClient.Receive(myIpEndPoint)

            Catch
                ' The one-byte empty array makes the length check below fail, so a timeout or
                ' receive error returns False.
                replyBuffer = result
            End Try
            If replyBuffer.Length = 306 Then
                i = 0
                ' j runs 0 to 256 step 2, giving 129 big-endian entries from reply bytes 4 to 261.
                For j = 0 To 256 Step 2
                    dataAcquisitionDirectory(i) = replyBuffer(4 + j) * 256 + replyBuffer(5 + j)
                    i = i + 1
                Next j
                ReadDataAcqDirectory = True
            End If
        End If
    End Function

    ''' <summary>
    ''' Reads 256 header bytes into dataAcquisitionPage, the same buffer ReadDataAcqPage fills, so
    ''' each call overwrites the other's result.
    ''' </summary>
    Function ReadDataAcqHeader(ByVal counter As Byte, ByVal sync As Byte) As Boolean
        Dim result(0) As Byte
        Dim command(7) As Byte
        Dim replyBuffer() As Byte
        Dim i As Integer
        Dim j As Integer

        ReadDataAcqHeader = False
        command(0) = Asc("P")
        command(1) = Asc("E")
        command(2) = &HA6
        ' The caller's sync byte replaces &H7C.
        command(3) = sync
        command(4) = 0
        command(5) = 2
        command(6) = counter
        command(7) = 0

        If ecuOnline Then
            sendingUdpClient.Send(command, command.Length)
            Try
                replyBuffer = receivingUdpClient.Receive(myIpEndPoint)

            Catch
                replyBuffer = result
            End Try
            ' A valid reply is 264 bytes: 4 header bytes and 256 data bytes, with the trailing
            ' bytes unread.
            If replyBuffer.Length = 264 Then
                i = 0
                For j = 0 To 255
                    dataAcquisitionPage(i) = replyBuffer(4 + j)
                    i = i + 1
                Next j
                ReadDataAcqHeader = True
            End If
        End If
    End Function

    ''' <summary>
    ''' Requests one data-acquisition page, splitting the page number into a quotient and remainder
    ''' of 16 for the four payload bytes.
    ''' </summary>
    Function ReadDataAcqPage(ByVal page As Integer, ByVal sync As Byte) As Boolean
        Dim result(0) As Byte
        Dim command(9) As Byte
        Dim replyBuffer() As Byte
        Dim pageHigh As UShort
        Dim pageLow As UShort
        Dim i As Integer
        Dim j As Integer

        ReadDataAcqPage = False
        command(0) = Asc("P")
        command(1) = Asc("E")
        command(2) = &HA1
        command(3) = sync
        command(4) = 0
        command(5) = 4
        ' Example: page 37 gives pageHigh 2 and pageLow 37 - 32 = 5. So payload bytes 6 to 9 come
        ' from HighByteUI(2), LowByteUI(2), 0 and LowByteUI(5).
        pageHigh = page \ 16
        command(6) = HighByteUI(pageHigh)
        command(7) = LowByteUI(pageHigh)
        pageLow = page - (pageHigh * 16)
        command(8) = 0
        command(9) = LowByteUI(pageLow)

        If ecuOnline Then
            sendingUdpClient.Send(command, command.Length)
            Try
                replyBuffer = receivingUdpClient.Receive(myIpEndPoint)

            Catch
                replyBuffer = result
            End Try
            If replyBuffer.Length = 264 Then
                i = 0
                For j = 0 To 255
                    dataAcquisitionPage(i) = replyBuffer(4 + j)
                    i = i + 1
                Next j
                ReadDataAcqPage = True

            End If
        End If
    End Function



    ''' <summary>
    ''' Sends the erase command; success means only that the reply is exactly 6 bytes, and its
    ''' content is not checked. Returns True when offline.
    ''' </summary>
    Function DataAcqErase() As Boolean
        Dim result(5) As Byte
        Dim replyBuffer() As Byte

        If ecuOnline Then
            DataAcqErase = False
            result(0) = Asc("P")
            result(1) = Asc("E")
            result(2) = &HA2
            result(3) = &H7C
            result(4) = 0
            result(5) = 0

            replyBuffer = SendUdpData(result)

            If replyBuffer.Length = 6 Then
                DataAcqErase = True
            End If
        Else
            DataAcqErase = True
        End If
    End Function

    ''' <summary>
    ''' Bulk-erase variant of DataAcqErase with command &amp;HA5 and the same 6-byte length test.
    ''' </summary>
    Function DataAcqBulkErase() As Boolean
        Dim result(5) As Byte
        Dim replyBuffer() As Byte

        If ecuOnline Then
            DataAcqBulkErase = False
            result(0) = Asc("P")
            result(1) = Asc("E")
            result(2) = &HA5
            result(3) = &H7C
            result(4) = 0
            result(5) = 0

            replyBuffer = SendUdpData(result)

            If replyBuffer.Length = 6 Then
                DataAcqBulkErase = True
            End If
        Else
            DataAcqBulkErase = True
        End If
    End Function

    ''' <summary>
    ''' Sends command &amp;HA4 and relies on CheckForOK. It returns True without sending when
    ''' offline.
    ''' </summary>
    Function DataAcqStartStop() As Boolean
        Dim result(5) As Byte
        Dim replyBuffer() As Byte

        If ecuOnline Then
            DataAcqStartStop = False
            result(0) = Asc("P")
            result(1) = Asc("E")
            result(2) = &HA4
            result(3) = &H7C
            result(4) = 0
            result(5) = 0

            If ecuOnline Then
                replyBuffer = SendUdpData(result)
                DataAcqStartStop = CheckForOK(replyBuffer)
            End If
        Else
            DataAcqStartStop = True
        End If
    End Function

    ''' <summary>
    ''' Queries the data-acquisition status and stores the flash status and event bytes from a
    ''' 6-byte reply. Both are left at &amp;HFF for the status when no valid reply arrives.
    ''' </summary>
    Function DataAcqStatus() As Boolean
        Dim result(5) As Byte
        Dim replyBuffer() As Byte
        Dim retryCount As Byte

        retryCount = &HFF
        dataAcquisitionSfmStatus = &HFF
        If ecuOnline Then
            ' retryCount becomes the Boolean result: 0 converts to False and &HFF to True. So the
            ' function returns True when offline or on a 6-byte reply, and False otherwise.
            retryCount = 0
            result(0) = Asc("P")
            result(1) = Asc("E")
            result(2) = &HA3
            result(3) = &H7C
            result(4) = 0
            result(5) = 0


            replyBuffer = SendUdpData(result)

            If replyBuffer.Length = 6 Then
                dataAcquisitionEvent = replyBuffer(5)
                dataAcquisitionSfmStatus = replyBuffer(4)
                retryCount = &HFF
            End If
        End If
        DataAcqStatus = retryCount
    End Function

    ''' <summary>
    ''' Sends command &amp;H30 with a one-byte flag. Flag 6 has its own success test; every other
    ''' flag uses CheckForOK. The function returns False when offline.
    ''' </summary>
    Function ResetEventCounters(ByVal flag As Byte) As Boolean
        Dim result(6) As Byte
        Dim replyBuffer() As Byte
        ResetEventCounters = False
        result(0) = Asc("P")
        result(1) = Asc("E")
        result(2) = &H30
        result(3) = &H7C
        result(4) = 0
        result(5) = 1
        result(6) = flag

        If (ecuOnline) Then
            ' The receive timeout is set before sending, so a lost reply fails after
            ' ethernetTimeOutValue instead of waiting on an earlier setting.
            receivingUdpClient.Client.ReceiveTimeout = ethernetTimeOutValue
            replyBuffer = SendUdpData(result)
            If flag = 6 Then
                ' Flag 6 succeeds only when reply byte 4 is non-zero and byte 5 equals &H55. The
                ' reply must hold at least six bytes for these reads.
                If replyBuffer(4) > 0 And replyBuffer(5) = &H55 Then
                    ResetEventCounters = True
                Else
                    ResetEventCounters = False
                End If
            Else
                ResetEventCounters = CheckForOK(replyBuffer)
            End If
        End If
    End Function


    ''' <summary>
    ''' Decodes a 200-byte event-counter reply into engineData and returns False for any other
    ''' length or when offline.
    ''' </summary>
    Function ReadEventCounters() As Boolean
        Dim result(0) As Byte
        Dim command(4) As Byte
        Dim replyBuffer() As Byte
        Dim i As Integer
        Dim pointer As Integer

        ReadEventCounters = False
        command(0) = Asc("P")
        command(1) = Asc("E")
        command(2) = &H31
        command(3) = &H7C
        command(4) = 0

        If (ecuOnline) Then
            receivingUdpClient.Client.ReceiveTimeout = ethernetTimeOutValue
            sendingUdpClient.Send(command, command.Length)
            Try
                replyBuffer = receivingUdpClient.Receive(myIpEndPoint)

            Catch
                replyBuffer = result
            End Try
            ' Single-byte counters start at reply byte 5: 10 digital outputs, 8 injectors, 8 coils
            ' and 16 sensors fill bytes 5 to 46.
            pointer = 5
            If replyBuffer.Length = 200 Then
                For i = 0 To 9
                    engineData.digitalOutputOverCurrentCounter(i) = replyBuffer(pointer)
                    pointer = pointer + 1
                Next i

                For i = 0 To 7
                    engineData.injectorOverCurrentCounter(i) = replyBuffer(pointer)
                    pointer = pointer + 1
                Next i

                For i = 0 To 7
                    engineData.coilOverCurrentCounter(i) = replyBuffer(pointer)
                    pointer = pointer + 1
                Next i

                For i = 0 To 15
                    engineData.sensorOutOfRangeCounters(i) = replyBuffer(pointer)
                    pointer = pointer + 1
                Next i

                'Counters with high and low bytes on p1 only: digital outputs, injectors, coils, sensor out of range
                For i = 0 To 9
                    ' The 16-bit totals are big-endian and run from byte 47 to 130, in the same
                    ' group order as the single-byte counters.
                    engineData.digitalOutputOverCurrentCounterTotal(i) = replyBuffer(pointer) * 256 + replyBuffer(pointer + 1)
                    pointer = pointer + 2
                Next i

                For i = 0 To 7
                    engineData.injectorOverCurrentCounterTotal(i) = replyBuffer(pointer) * 256 + replyBuffer(pointer + 1)
                    pointer = pointer + 2
                Next i

                For i = 0 To 7
                    engineData.coilOverCurrentCounterTotal(i) = replyBuffer(pointer) * 256 + replyBuffer(pointer + 1)
                    pointer = pointer + 2
                Next i

                For i = 0 To 15
                    engineData.sensorOutOfRangeCountersTotal(i) = replyBuffer(pointer) * 256 + replyBuffer(pointer + 1)
                    pointer = pointer + 2
                Next i
                'End Counters

                For i = 0 To 1
                    ' Two clipped totals occupy bytes 131 to 134. Bytes 135 to 146 are skipped by
                    ' the jump to 147 below.
                    engineData.coilInjectorClippedCounterTotal(i) = replyBuffer(pointer) * 256 + replyBuffer(pointer + 1)
                    pointer = pointer + 2
                Next i

                pointer = 147 'Move to power on counter
                engineData.powerOnCounter = replyBuffer(pointer) * 256 + replyBuffer(pointer + 1)
                engineData.runningCounter(0) = replyBuffer(149)
                engineData.runningCounter(1) = replyBuffer(150)
                engineData.runningCounter(2) = replyBuffer(151)
                engineData.runningCounter(3) = replyBuffer(152)
                engineData.runningCounter(4) = replyBuffer(153)
                engineData.runningCounter(5) = replyBuffer(154)
                engineData.runningCounter(6) = replyBuffer(155)
                engineData.runningCounter(7) = replyBuffer(156)
                ' Stuck-injector, all-ready-on and stuck-coil counters are big-endian pairs at
                ' fixed offsets 157 to 166, with the two single-byte clipped counters at 159 and
                ' 160.
                engineData.stuckInjectorCounter = replyBuffer(157) * 256 + replyBuffer(158)
                engineData.coilInjectorClippedCounter(0) = replyBuffer(159)
                engineData.coilInjectorClippedCounter(1) = replyBuffer(160)
                engineData.allReadyOnInjectorCounter = replyBuffer(161) * 256 + replyBuffer(162)
                engineData.allReadyOnCoilCounter = replyBuffer(163) * 256 + replyBuffer(164)
                engineData.stuckCoilCounter = replyBuffer(165) * 256 + replyBuffer(166)

                ReadEventCounters = True
            End If
        End If
    End Function

    ''' <summary>
    ''' Reads hardware ID and firmware versions from a 64-byte reply. The optional flag defaults to
    ''' True, so a call without it sends even when ecuOnline is False.
    ''' </summary>
    Function ReadVersion(Optional ByVal overRideOnlineFlag As Object = True) As Boolean
        Dim result(0) As Byte
        Dim command(4) As Byte
        Dim replyBuffer() As Byte

        ReadVersion = False
        command(0) = Asc("P")
        command(1) = Asc("E")
        command(2) = 17
        command(3) = &H7C
        command(4) = 0

        ' The flag is compared as an Object, so any value that converts to True enables the send.
        If (ecuOnline) Or (overRideOnlineFlag = True) Then
            sendingUdpClient.Send(command, command.Length)
            Try
                replyBuffer = receivingUdpClient.Receive(myIpEndPoint)

            Catch
                replyBuffer = result
            End Try
            If replyBuffer.Length = 64 Then
                ' Reply bytes 5 to 16 hold, in order: hardware ID, P1 major/minor/build, P2
                ' major/minor/build, P2 sub-build, P1 sub-build, and P1 boot major/minor/build.
                hardwareId = replyBuffer(5)
                p1VersionMajor = replyBuffer(6)
                p1VersionMinor = replyBuffer(7)
                p1VersionBuild = replyBuffer(8)
                p2VersionMajor = replyBuffer(9)
                p2VersionMinor = replyBuffer(10)
                p2VersionBuild = replyBuffer(11)
                p2VersionBuildSub = replyBuffer(12)
                p1VersionBuildSub = replyBuffer(13)
                p1BootVersionMajor = replyBuffer(14)
                p1BootVersionMinor = replyBuffer(15)
                p1BootVersionBuild = replyBuffer(16)

                If p1VersionBuildSub = 0 Then
                    p1VersionString = p1VersionMajor & "." & padZeros(p1VersionMinor, 2) & "." & padZeros(p1VersionBuild, 2)
                Else
                    p1VersionString = p1VersionMajor & "." & padZeros(p1VersionMinor, 2) & "." & padZeros(p1VersionBuild, 2) & "." & padZeros(p1VersionBuildSub, 2)
                End If
                If p2VersionBuildSub = 0 Then
                    p2VersionString = p2VersionMajor & "." & padZeros(p2VersionMinor, 2) & "." & padZeros(p2VersionBuild, 2)
                Else
                    p2VersionString = p2VersionMajor & "." & padZeros(p2VersionMinor, 2) & "." & padZeros(p2VersionBuild, 2) & "." & padZeros(p2VersionBuildSub, 2)
                End If

                p1BootVersionString = p1BootVersionMajor & "." & padZeros(p1BootVersionMinor, 2) & "." & padZeros(p1BootVersionBuild, 2)

                ReadVersion = True
            Else
                ' On a bad reply the application version fields and strings are reset, and
                ' hardwareId is set to &HFF. The boot version fields and boot string keep their
                ' previous values.
                hardwareId = &HFF
                p1VersionMajor = 0
                p1VersionMinor = 0
                p1VersionBuild = 0
                p2VersionMajor = 0
                p2VersionMinor = 0
                p2VersionBuild = 0
                p2VersionBuildSub = 0
                p1VersionBuildSub = 0
                p1VersionString = "0.00.00.00"
                p2VersionString = "0.00.00.00"
            End If
        End If
    End Function

    ''' <summary>
    ''' Formats the byte with no decimals and then prepends zeros up to length. For example, (5, 2)
    ''' gives "05", and (123, 2) stays "123" because the loop never runs.
    ''' </summary>
    Function padZeros(ByVal num As Byte, ByVal length As Integer) As String
        Dim i As Integer
        padZeros = Format(num, "F0")
        For i = Len(padZeros) + 1 To length
            padZeros = "0" & padZeros
        Next i
    End Function

    ''' <summary>
    ''' Decodes the peak-and-hold settings from a 64-byte reply. It returns False when offline or
    ''' for any other length.
    ''' </summary>
    Function ReadPeakAndHold() As Boolean
        Dim result(0) As Byte
        Dim command(4) As Byte
        Dim replyBuffer() As Byte
        Dim i As Integer
        Dim pointer As Integer

        ReadPeakAndHold = False
        command(0) = Asc("P")
        command(1) = Asc("E")
        command(2) = &H3C
        command(3) = &H7C
        command(4) = 0

        If (ecuOnline) Then
            sendingUdpClient.Send(command, command.Length)
            Try
                replyBuffer = receivingUdpClient.Receive(myIpEndPoint)

            Catch
                replyBuffer = result
            End Try
            If replyBuffer.Length = 64 Then
                pointer = 5

                ' Byte 5 is the adaptive enable. Each of the 8 channels then takes 6 bytes,
                ' covering bytes 6 to 53.
                engineData.peakAndHoldAdaptiveEnable = replyBuffer(pointer)
                pointer = pointer + 1

                For i = 0 To 7
                    ' Duty, delay and flyback are each big-endian pairs within the channel's
                    ' 6-byte record.
                    engineData.peakAndHoldDuty(i) = replyBuffer(pointer) * 256 + replyBuffer(pointer + 1)
                    engineData.peakAndHoldDelay(i) = replyBuffer(pointer + 2) * 256 + replyBuffer(pointer + 3)
                    engineData.peakAndHoldFlyback(i) = replyBuffer(pointer + 4) * 256 + replyBuffer(pointer + 5)
                    pointer = pointer + 6
                Next i

                ReadPeakAndHold = True
            End If
        End If
    End Function

End Module
