Option Strict Off
Option Explicit On

Imports System.Net
Imports System.Net.Sockets

Partial Module frmEthernet


    ''' <summary>
    ''' Reads duty and delay for 8 injector channels into engineData. Returns True only when online
    ''' and a 64-byte reply arrived.
    ''' </summary>
    Function ReadPeakAndHoldShort() As Boolean
        Dim q(0) As Byte
        Dim tx(4) As Byte
        Dim rx() As Byte
        ReadPeakAndHoldShort = False


        'Message format is denoted in the c code in a comment on the UART.c file so that the c and vb code can easily be cross checked at a glance
        tx(0) = 80 'P
        tx(1) = 69 'E
        tx(2) = 60 ' Main functional block
        tx(3) = 124
        tx(4) = 0

        ' Offline, nothing is sent and this read returns False; the write functions return True
        ' when offline.
        If (ecuOnline = True) Then
            sendingUdpClient.Send(tx, tx.Length)

            Try
                ' Receive blocks until a datagram arrives or the socket's receive timeout ends. It
                ' overwrites the shared myIpEndPoint with the sender's address.
                rx = receivingUdpClient.Receive(myIpEndPoint)
            Catch
                ' A one-byte array fails the length test below, so a timeout or socket error makes
                ' the read return False instead of raising.
                rx = q
            End Try

            'Packet format is denoted in the c code in a comment on the UART.c file so that the c and vb code can easily be cross checked at a glance
            If (rx.Length = 64) Then
                Dim index As Integer
                Dim offset As Integer

                offset = 5

                ' Channel data starts at rx(6). Channel k has duty at 6+6k and delay at 8+6k, high
                ' byte first. The two bytes at 10+6k are stepped over, so flyback is never read
                ' back. Channel 7's delay ends at rx(51).
                offset = offset + 1

                For index = 0 To 7
                    ' For example, bytes 1 and 44 give 1*256+44 = 300. There is no sign handling,
                    ' so the range is 0 to 65535.
                    engineData.peakAndHoldDuty(index) = rx(offset) * 256 + rx(offset + 1)
                    engineData.peakAndHoldDelay(index) = rx(offset + 2) * 256 + rx(offset + 3)
                    offset = offset + 6
                Next

                ReadPeakAndHoldShort = True

            End If
        End If
    End Function

    ''' <summary>
    ''' Sends the adaptive enable plus duty, delay and flyback for 8 channels. The result comes from
    ''' CheckForOK on the reply.
    ''' </summary>
    Function WritePeakAndHold() As Boolean

        If (ecuOnline = True) Then
            Dim ubyteCount As UShort
            Dim index As Integer
            Dim offset As Integer
            Dim localRx() As Byte


            'Payload byte count doesn't include the 2 extra bytes of CRC16 but the array length calculation does
            ubyteCount = 64
            ' An upper bound of 70 gives 71 bytes. Indices 0 to 5 are header and the rest is
            ' payload; any byte not written is sent as zero.
            Dim localTx(ubyteCount + 6) As Byte

            'Message format is denoted in the c code in a comment on the UART.c file so that the c and vb code can easily be cross checked at a glance
            localTx(0) = 80 'P
            localTx(1) = 69 'E
            localTx(2) = 39 'main function block
            localTx(3) = 124
            localTx(4) = HighByteUI(ubyteCount)
            localTx(5) = LowByteUI(ubyteCount)

            localTx(6) = engineData.peakAndHoldAdaptiveEnable

            offset = 7

            ' Channel k fills localTx(7+6k) to localTx(12+6k) with duty, delay and flyback, high
            ' byte first. This is one byte later than the read reply because index 6 holds the
            ' adaptive enable.
            For index = 0 To 7
                localTx(offset) = HighByteUI(engineData.peakAndHoldDuty(index))
                localTx(offset + 1) = LowByteUI(engineData.peakAndHoldDuty(index))

                localTx(offset + 2) = HighByteUI(engineData.peakAndHoldDelay(index))
                localTx(offset + 3) = LowByteUI(engineData.peakAndHoldDelay(index))

                localTx(offset + 4) = HighByteUI(engineData.peakAndHoldFlyback(index))
                localTx(offset + 5) = LowByteUI(engineData.peakAndHoldFlyback(index))

                offset = offset + 6
            Next

            ' After 8 channels offset is 55, so the 0xAA marker lands at index 55. Bytes 56 to 70
            ' stay zero.
            localTx(offset) = 170 '0xAA

            'Make the packet a UDP packet
            'Send the message to the ECU
            localRx = SendUdpData(localTx, -1)

            WritePeakAndHold = CheckForOK(localRx)
        Else
            ' Offline counts as success: nothing is sent and engineData keeps the values the
            ' caller set.
            WritePeakAndHold = True
        End If
    End Function

    ''' <summary>
    ''' Reads simple-mode enable, rev-limit bump, three fuel and three ignition trims, the idle RPM
    ''' adder and the password.
    ''' </summary>
    Function ReadBasicMode() As Boolean

        Dim q(0) As Byte
        Dim tx(4) As Byte
        Dim rx() As Byte
        ReadBasicMode = False

        'Message format is denoted in the c code in a comment on the UART.c file so that the c and vb code can easily be cross checked at a glance
        tx(0) = 80 'P
        tx(1) = 69 'E
        tx(2) = 61 ' main
        tx(3) = 124
        tx(4) = 0

        If (ecuOnline = True) Then
            sendingUdpClient.Send(tx, tx.Length)

            Try
                rx = receivingUdpClient.Receive(myIpEndPoint)
            Catch
                rx = q
            End Try

            'Packet format is denoted in the c code in a comment on the UART.c file so that the c and vb code can easily be cross checked at a glance
            If (rx.Length = 64) Then
                Dim index As Integer

                ' Reply fields start at rx(5), but WriteBasicMode puts the same fields from
                ' localTx(6), so the two offset tables are not interchangeable.
                engineData.basicModeEnable = rx(5)
                engineData.basicModeRevLimitBump = rx(6)

                engineData.basicModeFuelArray(0) = SignedIntConversion(rx(7), rx(8))
                engineData.basicModeFuelArray(1) = SignedIntConversion(rx(9), rx(10))
                engineData.basicModeFuelArray(2) = SignedIntConversion(rx(11), rx(12))

                engineData.basicModeIgnitionArray(0) = SignedIntConversion(rx(13), rx(14))
                engineData.basicModeIgnitionArray(1) = SignedIntConversion(rx(15), rx(16))
                engineData.basicModeIgnitionArray(2) = SignedIntConversion(rx(17), rx(18))
                engineData.basicModeIdleRpmAdder = SignedIntConversion(rx(19), rx(20))

                ' One password byte is copied per element starting at rx(21). 21 +
                ' UBound(basicModePassword) must stay at most 63 to remain inside the 64-byte
                ' reply.
                For index = 0 To UBound(engineData.basicModePassword)
                    engineData.basicModePassword(index) = rx(21 + index)
                Next
                ReadBasicMode = True
            End If
        End If
    End Function

    Function WriteBasicMode() As Boolean

        If (ecuOnline = True) Then
            Dim ubyteCount As UShort
            Dim localRx() As Byte

            'Payload byte count doesn't include the 2 extra bytes of CRC16 but the array length calculation does
            ubyteCount = 64
            Dim localTx(ubyteCount + 6) As Byte

            'Message format is denoted in the c code in a comment on the UART.c file so that the c and vb code can easily be cross checked at a glance
            localTx(0) = 80 'P
            localTx(1) = 69 'E
            localTx(2) = 40
            localTx(3) = 124
            localTx(4) = HighByteUI(ubyteCount)
            localTx(5) = LowByteUI(ubyteCount)

            localTx(6) = engineData.basicModeEnable
            localTx(7) = engineData.basicModeRevLimitBump

            localTx(8) = HighByteSI(engineData.basicModeFuelArray(0))
            localTx(9) = LowbyteSI(engineData.basicModeFuelArray(0))
            localTx(10) = HighByteSI(engineData.basicModeFuelArray(1))
            localTx(11) = LowbyteSI(engineData.basicModeFuelArray(1))
            localTx(12) = HighByteSI(engineData.basicModeFuelArray(2))
            localTx(13) = LowbyteSI(engineData.basicModeFuelArray(2))

            localTx(14) = HighByteSI(engineData.basicModeIgnitionArray(0))
            localTx(15) = LowbyteSI(engineData.basicModeIgnitionArray(0))
            localTx(16) = HighByteSI(engineData.basicModeIgnitionArray(1))
            localTx(17) = LowbyteSI(engineData.basicModeIgnitionArray(1))
            localTx(18) = HighByteSI(engineData.basicModeIgnitionArray(2))
            localTx(19) = LowbyteSI(engineData.basicModeIgnitionArray(2))
            localTx(20) = HighByteSI(engineData.basicModeIdleRpmAdder)
            localTx(21) = LowbyteSI(engineData.basicModeIdleRpmAdder)


            ' The 0xAA marker directly follows the idle RPM adder. Bytes 23 to 70 stay zero.
            localTx(22) = 170 '0xAA

            'Make the packet a UDP packet
            'Send the message to the ECU
            localRx = SendUdpData(localTx, -1)

            WriteBasicMode = CheckForOK(localRx)
        Else
            WriteBasicMode = True
        End If
    End Function

    ''' <summary>
    ''' Fills engineData.pwm(index) from a 200-byte reply and returns False for any other length or
    ''' an out-of-range index.
    ''' </summary>
    Function ReadPwm(ByVal index As Byte) As Boolean
        Dim q(0) As Byte
        Dim tx(6) As Byte
        Dim rx() As Byte
        ReadPwm = False

        'Message format is denoted in the c code in a comment on the UART.c file so that the c and vb code can easily be cross checked at a glance
        tx(0) = 80 'P
        tx(1) = 69 'E
        tx(2) = 62 'pwm
        tx(3) = 124
        ' Bytes 4 and 5 carry a payload count of 1, high byte first, like the count field in the
        ' write messages. The single payload byte is the channel index.
        tx(4) = 0
        tx(5) = 1
        tx(6) = index

        If (ecuOnline = True) Then
            sendingUdpClient.Send(tx, tx.Length)

            Try
                rx = receivingUdpClient.Receive(myIpEndPoint)
            Catch
                rx = q
            End Try

            'Packet format is denoted in the c code in a comment on the UART.c file so that the c and vb code can easily be cross checked at a glance
            If (rx.Length = 200) Then
                Dim i As Integer
                Dim j As Integer
                Dim numElements As Integer
                Dim offset As Integer

                ' An index beyond engineData.pwm still consumes the reply, but stores nothing and
                ' returns False.
                If (index <= UBound(engineData.pwm)) Then
                    With engineData.pwm(index)

                        .enable = rx(4)
                        .xType = rx(5)
                        .yType = rx(6)

                        offset = 7
                        ' UBound gives the highest index, not a count, so each loop below runs
                        ' numElements + 1 times. yArray and both dimensions of array must have at
                        ' least that many entries.
                        numElements = UBound(.xArray) ' length

                        For i = 0 To numElements
                            .xArray(i) = SignedIntConversion(rx(offset), rx(offset + 1))
                            .yArray(i) = SignedIntConversion(rx(offset + 2), rx(offset + 3))
                            offset = offset + 4
                        Next

                        ' The table is one byte per cell, with dimension 1 as the outer loop. With
                        ' 8 axis points the axes use rx(7) to rx(38) and the table uses rx(39) to
                        ' rx(102). The 31 trailing fields then end at rx(133), inside the 200-byte
                        ' reply.
                        For i = 0 To numElements
                            For j = 0 To numElements
                                .array(i, j) = rx(offset)
                                offset = offset + 1
                            Next
                        Next

                        .closedLoopFlag = rx(offset)

                        .closedLoopType = rx(offset + 1)
                        .maxPwm = rx(offset + 2)
                        .minPwm = rx(offset + 3)
                        .gainP = SignedIntConversion(rx(offset + 4), rx(offset + 5))
                        .gainI = SignedIntConversion(rx(offset + 6), rx(offset + 7))
                        .gainD = SignedIntConversion(rx(offset + 8), rx(offset + 9))

                        .armChannel = rx(offset + 10)
                        .armCondition = rx(offset + 11)
                        .armValue = SignedIntConversion(rx(offset + 12), rx(offset + 13))

                        .startChannel = rx(offset + 14)
                        .startCondition = rx(offset + 15)
                        .startValue = SignedIntConversion(rx(offset + 16), rx(offset + 17))

                        .deadBand = SignedIntConversion(rx(offset + 18), rx(offset + 19))
                        .filter = rx(offset + 20)
                        .direction = rx(offset + 21)

                        .feedForwardRefArray(0) = rx(offset + 22)
                        .feedForwardRefArray(1) = rx(offset + 23)
                        .feedForwardRefArray(2) = rx(offset + 24)
                        .feedForwardRefArray(3) = rx(offset + 25)

                        .feedForwardPwmArray(0) = rx(offset + 26)
                        .feedForwardPwmArray(1) = rx(offset + 27)
                        .feedForwardPwmArray(2) = rx(offset + 28)
                        .feedForwardPwmArray(3) = rx(offset + 29)

                        .disableValue = rx(offset + 30)
                        ReadPwm = True
                    End With
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Fills engineData.hbridge(index) from a 32-byte reply.
    ''' </summary>
    Function ReadHbridge(ByVal index As Byte) As Boolean
        Dim q(0) As Byte
        Dim tx(6) As Byte
        Dim rx() As Byte
        ReadHbridge = False

        'Message format is denoted in the c code in a comment on the UART.c file so that the c and vb code can easily be cross checked at a glance
        tx(0) = 80 'P
        tx(1) = 69 'E
        tx(2) = 133 'hbridge
        tx(3) = 124
        tx(4) = 0
        tx(5) = 1
        tx(6) = index

        If (ecuOnline = True) Then
            sendingUdpClient.Send(tx, tx.Length)

            Try
                rx = receivingUdpClient.Receive(myIpEndPoint)
            Catch
                rx = q
            End Try

            'Packet format is denoted in the c code in a comment on the UART.c file so that the c and vb code can easily be cross checked at a glance
            If (rx.Length = 32) Then
                Dim offset As Integer
                Debug.Print("Read Hbridge Index " & index)
                If (index <= UBound(engineData.hbridge)) Then
                    With engineData.hbridge(index)

                        ' Fields run from rx(5) to rx(26); the remaining bytes of the 32-byte
                        ' reply are not read.
                        offset = 4
                        .enable = rx(offset + 1)
                        .invertFlag = rx(offset + 2)

                        .xType = rx(offset + 3)
                        .xlogic = rx(offset + 4)
                        .xValue = SignedIntConversion(rx(offset + 5), rx(offset + 6))
                        .xDeadBand = SignedIntConversion(rx(offset + 7), rx(offset + 8))
                        .yType = rx(offset + 9)
                        .ylogic = rx(offset + 10)
                        .yValue = SignedIntConversion(rx(offset + 11), rx(offset + 12))
                        .yDeadBand = SignedIntConversion(rx(offset + 13), rx(offset + 14))

                        .backwardHoldToPeakTime = rx(offset + 15)
                        .backwardHoldValue = rx(offset + 16)
                        .backwardPeakTime = rx(offset + 17)
                        .backwardPeakValue = rx(offset + 18)
                        .forwardHoldToPeakTime = rx(offset + 19)
                        .forwardHoldValue = rx(offset + 20)
                        .forwardPeakTIme = rx(offset + 21)
                        .forwardPeakValue = rx(offset + 22)

                        ReadHbridge = True
                    End With
                End If
            End If
        End If
    End Function

    Function WriteHbridge(ByVal index As Byte) As Boolean
        If (ecuOnline = True) Then

            Debug.Print("WriteHBridge " & index)


            dataChangedFlag = True

            Dim ubyteCount As UShort
            Dim localRx() As Byte

            'Payload byte count doesn't include the 2 extra bytes of CRC16 but the array length calculation does
            ubyteCount = 32
            Dim localTx(ubyteCount + 6) As Byte

            'Message format is denoted in the c code in a comment on the UART.c file so that the c and vb code can easily be cross checked at a glance
            localTx(0) = 80 'P
            localTx(1) = 69 'E
            localTx(2) = 95 'hbridge
            localTx(3) = 124
            localTx(4) = HighByteUI(ubyteCount)
            localTx(5) = LowByteUI(ubyteCount)
            ' Fields follow the ReadHbridge reply order, shifted by two, so rx(5) maps to
            ' localTx(7).
            localTx(6) = index

            ' index must be within engineData.hbridge, or this line raises before anything is
            ' sent.
            With engineData.hbridge(index)

                localTx(7) = .enable
                localTx(8) = .invertFlag

                localTx(9) = .xType
                localTx(10) = .xlogic
                localTx(11) = HighByteSI(.xValue)
                localTx(12) = LowbyteSI(.xValue)
                localTx(13) = HighByteSI(.xDeadBand)
                localTx(14) = LowbyteSI(.xDeadBand)


                localTx(15) = .yType
                localTx(16) = .ylogic
                localTx(17) = HighByteSI(.yValue)
                localTx(18) = LowbyteSI(.yValue)
                localTx(19) = HighByteSI(.yDeadBand)
                localTx(20) = LowbyteSI(.yDeadBand)

                localTx(21) = .backwardHoldToPeakTime
                localTx(22) = .backwardHoldValue
                localTx(23) = .backwardPeakTime
                localTx(24) = .backwardPeakValue
                localTx(25) = .forwardHoldToPeakTime
                localTx(26) = .forwardHoldValue
                localTx(27) = .forwardPeakTIme
                localTx(28) = .forwardPeakValue

                ' Bytes 29 to 32 are sent as zero, and 33 to 38 stay zero as well.
                localTx(29) = 0
                localTx(30) = 0
                localTx(31) = 0
                localTx(32) = 0

            End With

            'Make the packet a UDP packet
            'Send the message to the ECU
            localRx = SendUdpData(localTx, -1)

            WriteHbridge = CheckForOK(localRx)
        Else
            WriteHbridge = True
        End If
    End Function

    Function WritePwm(ByVal index As Byte) As Boolean

        If (ecuOnline = True) Then

            ' The flag is set before sending, whether or not the ECU later acknowledges.
            dataChangedFlag = True

            Dim ubyteCount As UShort
            Dim j As Integer
            Dim i As Integer
            Dim offset As Integer
            Dim numElements As Integer
            Dim localRx() As Byte

            'Payload byte count doesn't include the 2 extra bytes of CRC16 but the array length calculation does
            ubyteCount = 200
            Dim localTx(ubyteCount + 6) As Byte

            'Message format is denoted in the c code in a comment on the UART.c file so that the c and vb code can easily be cross checked at a glance
            localTx(0) = 80 'P
            localTx(1) = 69 'E
            localTx(2) = 41 'pwm
            localTx(3) = 124
            localTx(4) = HighByteUI(ubyteCount)
            localTx(5) = LowByteUI(ubyteCount)
            localTx(6) = index

            ' index must be within engineData.pwm. An out-of-range index raises here, after
            ' dataChangedFlag is set and before anything is sent.
            With engineData.pwm(index)


                localTx(7) = .enable
                localTx(8) = .xType
                localTx(9) = .yType

                ' The write layout is the read layout shifted by three bytes, because enable sits
                ' at localTx(7) instead of rx(4). With 8 axis points the last field lands at
                ' localTx(136) of 207.
                offset = 10
                numElements = UBound(.xArray)

                For i = 0 To numElements
                    localTx(offset) = HighByteSI(.xArray(i))
                    localTx(offset + 1) = LowbyteSI(.xArray(i))
                    localTx(offset + 2) = HighByteSI(.yArray(i))
                    localTx(offset + 3) = LowbyteSI(.yArray(i))
                    offset = offset + 4
                Next

                For i = 0 To numElements
                    For j = 0 To numElements
                        localTx(offset) = .array(i, j)
                        offset = offset + 1
                    Next
                Next

                localTx(offset) = .closedLoopFlag

                localTx(offset + 1) = .closedLoopType

                localTx(offset + 2) = .maxPwm
                localTx(offset + 3) = .minPwm
                localTx(offset + 4) = HighByteSI(.gainP)
                localTx(offset + 5) = LowbyteSI(.gainP)
                localTx(offset + 6) = HighByteSI(.gainI)
                localTx(offset + 7) = LowbyteSI(.gainI)
                localTx(offset + 8) = HighByteSI(.gainD)
                localTx(offset + 9) = LowbyteSI(.gainD)

                localTx(offset + 10) = .armChannel
                localTx(offset + 11) = .armCondition
                localTx(offset + 12) = HighByteSI(.armValue)
                localTx(offset + 13) = LowbyteSI(.armValue)

                localTx(offset + 14) = .startChannel
                localTx(offset + 15) = .startCondition
                localTx(offset + 16) = HighByteSI(.startValue)
                localTx(offset + 17) = LowbyteSI(.startValue)

                localTx(offset + 18) = HighByteSI(.deadBand)
                localTx(offset + 19) = LowbyteSI(.deadBand)
                localTx(offset + 20) = .filter
                localTx(offset + 21) = .direction

                localTx(offset + 22) = .feedForwardRefArray(0)
                localTx(offset + 23) = .feedForwardRefArray(1)
                localTx(offset + 24) = .feedForwardRefArray(2)
                localTx(offset + 25) = .feedForwardRefArray(3)

                localTx(offset + 26) = .feedForwardPwmArray(0)
                localTx(offset + 27) = .feedForwardPwmArray(1)
                localTx(offset + 28) = .feedForwardPwmArray(2)
                localTx(offset + 29) = .feedForwardPwmArray(3)

                localTx(offset + 30) = .disableValue
            End With
            'Make the packet a UDP packet
            'Send the message to the ECU
            localRx = SendUdpData(localTx, -1)

            WritePwm = CheckForOK(localRx)
        Else
            WritePwm = True
        End If
    End Function

    ''' <summary>
    ''' Fills engineData.comp(index) and one engine-level enable flag from a 100-byte reply.
    ''' </summary>
    Function ReadCompA(ByVal index As Byte) As Boolean
        Dim q(0) As Byte
        Dim tx(6) As Byte
        Dim rx() As Byte
        ReadCompA = False

        'Message format is denoted in the c code in a comment on the UART.c file so that the c and vb code can easily be cross checked at a glance
        tx(0) = 80 'P
        tx(1) = 69 'E
        tx(2) = 63 'compensation
        tx(3) = 124
        tx(4) = 0
        tx(5) = 1
        tx(6) = index

        If (ecuOnline = True) Then
            sendingUdpClient.Send(tx, tx.Length)

            Try
                rx = receivingUdpClient.Receive(myIpEndPoint)
            Catch
                rx = q
            End Try

            'Packet format is denoted in the c code in a comment on the UART.c file so that the c and vb code can easily be cross checked at a glance
            If (rx.Length = 100) Then
                Dim i As Integer
                Dim j As Integer
                Dim offset As Integer

                If (index <= UBound(engineData.comp)) Then

                    With engineData.comp(index)

                        ' rx(4) goes to a different engine-level flag per table. 0 sets
                        ' fuelCompAirEnable, 1 sets fuelCompWaterEnable, 2 sets
                        ' ignitionCompAirEnable and 3 sets ignitionCompWaterEnable. Any other
                        ' index fills the table but stores no flag.
                        Select Case (index)
                            Case 0
                                engineData.fuelCompAirEnable = rx(4)
                            Case 2
                                engineData.ignitionCompAirEnable = rx(4)
                            Case 1
                                engineData.fuelCompWaterEnable = rx(4)
                            Case 3
                                engineData.ignitionCompWaterEnable = rx(4)
                        End Select


                        offset = 5

                        For i = 0 To UBound(.tempArray)
                            .tempArray(i) = SignedIntConversion(rx(offset), rx(offset + 1))
                            offset = offset + 2
                        Next

                        For i = 0 To UBound(.loadArray)
                            .loadArray(i) = SignedIntConversion(rx(offset), rx(offset + 1))
                            offset = offset + 2
                        Next

                        ' Dimension 1 is the outer loop, with two bytes per cell. The axes and
                        ' table together must fit between rx(5) and rx(99).
                        For i = 0 To UBound(.array, 1)
                            For j = 0 To UBound(.array, 2)
                                .array(i, j) = SignedIntConversion(rx(offset), rx(offset + 1))
                                offset = offset + 2
                            Next
                        Next

                        ReadCompA = True
                    End With
                End If
            End If
        End If
    End Function

    Function ReadCompB(ByVal index As Byte) As Boolean
        Dim q(0) As Byte
        Dim tx(6) As Byte
        Dim rx() As Byte
        ReadCompB = False

        'Message format is denoted in the c code in a comment on the UART.c file so that the c and vb code can easily be cross checked at a glance
        tx(0) = 80 'P
        tx(1) = 69 'E
        tx(2) = 63 'compensation
        tx(3) = 124
        tx(4) = 0
        tx(5) = 1
        ' B tables use command 63 like the A tables but are requested as index + 4, so B table 0
        ' is requested as table 4.
        tx(6) = index + 4

        If (ecuOnline = True) Then
            sendingUdpClient.Send(tx, tx.Length)

            Try
                rx = receivingUdpClient.Receive(myIpEndPoint)
            Catch
                rx = q
            End Try

            'Packet format is denoted in the c code in a comment on the UART.c file so that the c and vb code can easily be cross checked at a glance
            If (rx.Length = 100) Then
                Dim i As Integer
                Dim j As Integer
                Dim offset As Integer

                If (index <= UBound(engineData.comp)) Then

                    With engineData.pComp(index)

                        ' Only index 0 (fuelCompMapEnable) and index 1 (fuelCompBaroEnable) keep
                        ' rx(4); for other indices it is dropped.
                        Select Case (index)
                            Case 1
                                engineData.fuelCompBaroEnable = rx(4)
                            Case 0
                                engineData.fuelCompMapEnable = rx(4)
                        End Select


                        offset = 5

                        For i = 0 To UBound(.tpsArray)
                            .tpsArray(i) = SignedIntConversion(rx(offset), rx(offset + 1))
                            offset = offset + 2
                        Next

                        For i = 0 To UBound(.pressureArray)
                            .pressureArray(i) = SignedIntConversion(rx(offset), rx(offset + 1))
                            offset = offset + 2
                        Next

                        ' Unlike ReadCompA, dimension 2 is the outer loop here, so dimension 1
                        ' varies fastest on the wire. Swapping the loops would transpose the
                        ' table.
                        For i = 0 To UBound(.array, 2)
                            For j = 0 To UBound(.array, 1)
                                .array(j, i) = SignedIntConversion(rx(offset), rx(offset + 1))
                                offset = offset + 2
                            Next
                        Next

                        ReadCompB = True
                    End With
                End If
            End If
        End If
    End Function

End Module
