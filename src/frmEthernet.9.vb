' Moves configuration blocks (oil injection with speedometer, user data, lambda and analog cut
' tables) between the shared engineData structure and the ECU over UDP. Each write packs fields
' into a frame of "P", "E", a command byte, &H7C and a data length sent high byte first, passes it
' to SendUdpData and returns CheckForOK's verdict on the reply. Each read sends a short request
' straight on sendingUdpClient, blocks on receivingUdpClient and decodes into engineData only when
' the reply has exactly the expected length. All methods depend on the shared ecuOnline flag;
' writes also set dataChangedFlag. When offline, writes report True without sending, while reads
' report False and leave engineData untouched.
Option Strict Off
Option Explicit On
Imports System.Net
Imports System.Net.Sockets
Partial Module frmEthernet

    '
    '-------------------------------------------------------------------------------------------
    '   Oil Injection
    '-------------------------------------------------------------------------------------------
    '
    Public Function WriteOilInjection() As Boolean
        '
        Dim bytesSent As Integer
        Dim index As Integer
        Dim dataIndex As Integer
        Dim transmitData() As Byte
        Dim dataLength As UShort
        Dim returnArrayg() As Byte
        Dim returnValue As Boolean
        '
        If ecuOnline = True Then

            ' Set before the send, so it stays True even when CheckForOK later reports failure.
            dataChangedFlag = True
            ' The ReDim below makes the frame dataLength + 7 bytes (indices 0 to 106 here): six
            ' header bytes, the 100-byte data area and one spare byte; any byte not written below
            ' stays zero, because ReDim zero-fills a new Byte array.
            dataLength = 100 ' belleto oil injection data size
            '
            ReDim transmitData(dataLength + 6)
            ' Header: two marker bytes, command &H83 for this block, &H7C, then the length high
            ' byte first; the read request for the same block uses &H82.
            transmitData(0) = Asc("P")
            transmitData(1) = Asc("E")
            transmitData(2) = &H83
            transmitData(3) = &H7C
            transmitData(4) = HighByteUI(dataLength)
            transmitData(5) = LowByteUI(dataLength)
            index = 6
            ' Data starts at offset 6: enable and channel as single bytes, then the signed pulse
            ' width, high byte first.
            transmitData(index) = engineData.oilInjectionEnable
            transmitData(index + 1) = engineData.oilInjectionChannel
            transmitData(index + 2) = HighByteSI(engineData.oilInjectionPulseWidth)
            transmitData(index + 3) = LowbyteSI(engineData.oilInjectionPulseWidth)
            dataIndex = index + 4
            ' The bound comes from the RPM array but the loop also indexes the pulse array, so
            ' that array must be at least as long; each point takes four bytes (pulse, then RPM).
            ' With 17 points, the count ReadOilInjection decodes, the table fills offsets 10 to 77
            ' and dataIndex ends at 78.
            For bytesSent = 0 To UBound(engineData.oilInjectionRpmArray) '   set outputs
                transmitData(dataIndex) = HighByteSI(engineData.oilInjectionPulseArray(bytesSent))
                transmitData(dataIndex + 1) = LowbyteSI(engineData.oilInjectionPulseArray(bytesSent))
                transmitData(dataIndex + 2) = HighByteSI(engineData.oilInjectionRpmArray(bytesSent))
                transmitData(dataIndex + 3) = LowbyteSI(engineData.oilInjectionRpmArray(bytesSent))
                dataIndex = dataIndex + 4
            Next bytesSent
            ' Speedometer settings follow the table directly; with 17 points they take offsets 78
            ' to 86, and the rest of the 100-byte data area stays zero.
            transmitData(dataIndex) = engineData.speedoEnable
            transmitData(dataIndex + 1) = engineData.speedoInputChannel
            transmitData(dataIndex + 2) = engineData.speedoOutputChannel
            transmitData(dataIndex + 3) = HighByteUI(engineData.speedoDistancePerRev)
            transmitData(dataIndex + 4) = LowByteUI(engineData.speedoDistancePerRev)
            transmitData(dataIndex + 5) = HighByteUI(engineData.speedoPulsesPerRev)
            transmitData(dataIndex + 6) = LowByteUI(engineData.speedoPulsesPerRev)
            transmitData(dataIndex + 7) = HighByteUI(engineData.speedoPulsesPerMile)
            transmitData(dataIndex + 8) = LowByteUI(engineData.speedoPulsesPerMile)
            ' Success depends only on CheckForOK's reading of the reply.
            returnArrayg = SendUdpData(transmitData, -1) 'send data
            returnValue = CheckForOK(returnArrayg)
        Else
            ' Offline, nothing is sent and True is returned, so the caller gets the same result
            ' for a skipped write as for an acknowledged one.
            returnValue = True
        End If
        '
        WriteOilInjection = returnValue
    End Function
    ''' <summary>
    ''' Requests the oil injection and speedometer block and decodes it into engineData only when a
    ''' reply of exactly 100 bytes arrives; in every other case, including offline, engineData is
    ''' left as it was and False is returned.
    ''' </summary>
    Public Function ReadOilInjection() As Boolean

        Dim bytesSent As Integer
        Dim transmitData(5) As Byte
        Dim index As Integer
        Dim numberOfBytes As Integer
        Dim receiveData() As Byte
        Dim responseData(0) As Byte
        Dim dataIndex As Integer
        Dim returnValue As Boolean
        '
        '
        returnValue = False
        '
        transmitData(0) = Asc("P")
        transmitData(1) = Asc("E")
        ' The request is six bytes: marker, command &H82, &H7C, then the bytes 0 and 1.
        transmitData(2) = &H82
        transmitData(3) = &H7C
        transmitData(4) = 0 '           length
        transmitData(5) = 1
        '
        If ecuOnline = True Then
            ' The request bypasses SendUdpData, and the reply is read here with a blocking
            ' Receive, which also updates myIpEndPoint with the sender's address.
            sendingUdpClient.Send(transmitData, transmitData.Length)
            Try
                receiveData = receivingUdpClient.Receive(myIpEndPoint)
            Catch
                ' Any exception from Receive, such as a socket timeout, substitutes a one-byte
                ' array that fails the length test below, so the method returns False instead of
                ' throwing.
                receiveData = responseData
            End Try
            ' Only an exact 100-byte datagram is decoded; any other packet is ignored.
            If receiveData.Length = 100 Then
                '
                dataIndex = 5
                '
                engineData.oilInjectionEnable = receiveData(dataIndex)
                ' Reply data begins at offset 5, one byte earlier than data in the write frame, so
                ' every offset here is one less than in WriteOilInjection: enable at 5, channel at
                ' 6, pulse width at 7 and 8.
                engineData.oilInjectionChannel = receiveData(dataIndex + 1)
                ' SignedIntConversion takes the high byte then the low byte, the same order the
                ' write uses.
                engineData.oilInjectionPulseWidth = SignedIntConversion(receiveData(dataIndex + 2), receiveData(dataIndex + 3))
                dataIndex = 9
                ' The point count is fixed at 17 here, whereas the write follows the RPM array's
                ' bound, so both engineData arrays must hold at least 17 entries; the table spans
                ' offsets 9 to 76 and dataIndex ends at 77.
                For bytesSent = 0 To 16
                    '
                    engineData.oilInjectionPulseArray(bytesSent) = SignedIntConversion(receiveData(dataIndex), receiveData(dataIndex + 1))
                    engineData.oilInjectionRpmArray(bytesSent) = SignedIntConversion(receiveData(dataIndex + 2), receiveData(dataIndex + 3))
                    '
                    dataIndex = dataIndex + 4
                Next
                engineData.speedoEnable = receiveData(dataIndex)
                engineData.speedoInputChannel = receiveData(dataIndex + 1)
                engineData.speedoOutputChannel = receiveData(dataIndex + 2)
                ' Each unsigned value is built as high * 256 + low in Integer arithmetic, so the
                ' largest result, 255 * 256 + 255 = 65535, still fits UInt16; for example, bytes 3
                ' and 232 give 768 + 232 = 1000.
                engineData.speedoDistancePerRev = CType((receiveData(dataIndex + 3) * 256) + receiveData(dataIndex + 4), UInt16)
                engineData.speedoPulsesPerRev = CType((receiveData(dataIndex + 5) * 256) + receiveData(dataIndex + 6), UInt16)
                engineData.speedoPulsesPerMile = CType((receiveData(dataIndex + 7) * 256) + receiveData(dataIndex + 8), UInt16)

                returnValue = True
            End If
        End If
        ReadOilInjection = returnValue
    End Function
    '
    '-------------------------------------------------------------------------------------------
    '   'User Data'
    '-------------------------------------------------------------------------------------------
    '
    Public Function ReadUserData() As Boolean

        ' Fetches the user data block (channel names, scale and offset values, digital input and
        ' output names and analog calibration points) and decodes it only when the reply is
        ' exactly 400 bytes; otherwise, or when offline, returns False without changing
        ' engineData.
        Dim transmitData(4) As Byte
        Dim index As Integer
        Dim numberOfBytes As Integer
        Dim i, n, bytesSent As Integer
        Dim receiveData() As Byte
        Dim responseData(0) As Byte
        Dim returnValue As Boolean
        '
        '
        returnValue = False
        '
        transmitData(0) = Asc("P")
        transmitData(1) = Asc("E")
        ' This request is five bytes, command &H13 followed by a single zero after &H7C, one byte
        ' shorter than the oil injection request.
        transmitData(2) = &H13
        transmitData(3) = &H7C
        transmitData(4) = 0 '           length
        '
        If ecuOnline = True Then
            ' Same send and blocking receive as ReadOilInjection; a failed Receive yields a
            ' one-byte array and so a False result.
            sendingUdpClient.Send(transmitData, transmitData.Length)
            Try
                receiveData = receivingUdpClient.Receive(myIpEndPoint)
            Catch
                receiveData = responseData
            End Try
            If receiveData.Length = 400 Then
                '
                index = 5
                ' Offset 5 is skipped, so decoding starts at offset 6, the offset where
                ' WriteUserData places its data; from here both methods walk the same field order,
                ' and a change to one layout must be made in the other.
                index = index + 1 '   to clear unused field
                ' Eight analog channels of 16 bytes each (8 name, 4 scale, 4 offset) fill offsets
                ' 6 to 133, leaving index at 134.
                For i = 0 To 7

                    For n = 0 To 7 '               analog names
                        engineData.analogChannelName(i).nameArray(n) = receiveData(index)
                        index = index + 1
                    Next n
                    For n = 0 To 3 '               analog scale
                        engineData.analogChannelScale(i).calArray(n) = receiveData(index)
                        index = index + 1
                    Next n
                    For n = 0 To 3 '               analog offset
                        engineData.analogChannelOffset(i).calArray(n) = receiveData(index)
                        index = index + 1
                    Next n

                Next i
                '

                For i = 0 To 3

                    ' Four frequency channels of 12 bytes each (8 name, 4 scale) fill offsets 134
                    ' to 181.
                    For n = 0 To 7 '               frequency names
                        engineData.frequencyChannelName(i).nameArray(n) = receiveData(index)
                        index = index + 1
                    Next n
                    For n = 0 To 3 '               frequency scale
                        engineData.frequencyChannelScale(i).calArray(n) = receiveData(index)
                        index = index + 1
                    Next n
                Next i

                ' The single enable byte sits at offset 182; the sections after it start at 183.
                engineData.frequencyChannelEnable = receiveData(index)
                index = index + 1
                For i = 0 To 3
                    ' Only after the raw bytes are copied are the 4-byte arrays converted to
                    ' Single values and the 8-byte arrays to strings; these derived fields are
                    ' what WriteUserData encodes again.
                    engineData.frequencyChannelScale(i).calValue = ByteArrayToSingle(engineData.frequencyChannelScale(i).calArray)
                    engineData.frequencyChannelName(i).nameString = ByteArrayToString(engineData.frequencyChannelName(i).nameArray)
                Next i

                For i = 0 To 7
                    engineData.analogChannelScale(i).calValue = ByteArrayToSingle(engineData.analogChannelScale(i).calArray)
                    engineData.analogChannelOffset(i).calValue = ByteArrayToSingle(engineData.analogChannelOffset(i).calArray)
                    engineData.analogChannelName(i).nameString = ByteArrayToString(engineData.analogChannelName(i).nameArray)
                Next i

                ' Input and output name counts follow the arrays' bounds at 8 bytes each, so the
                ' offsets of these sections and of the calibration section after them depend on
                ' those array sizes; everything must fit within the 400 received bytes, or
                ' indexing throws.
                For i = 0 To UBound(engineData.digitalInputName)

                    For n = 0 To 7 '               digital input names
                        engineData.digitalInputName(i).nameArray(n) = receiveData(index)
                        index = index + 1
                    Next n
                    engineData.digitalInputName(i).nameString = ByteArrayToString(engineData.digitalInputName(i).nameArray)
                Next i

                For i = 0 To UBound(engineData.digitalOutputName)
                    For n = 0 To 7 '               digital output names
                        engineData.digitalOutputName(i).nameArray(n) = receiveData(index)
                        index = index + 1
                    Next n
                    engineData.digitalOutputName(i).nameString = ByteArrayToString(engineData.digitalOutputName(i).nameArray)
                Next i

                ' Each calibration entry is 9 bytes: a range byte, then four signed 16-bit values
                ' high byte first (two voltages, then two values).
                For i = 0 To UBound(engineData.analogChannelCalRange)
                    '
                    engineData.analogChannelCalRange(i) = receiveData(index)
                    engineData.analogChannelCalVoltage1(i) = SignedIntConversion(receiveData(index + 1), receiveData(index + 2))
                    engineData.analogChannelCalVoltage2(i) = SignedIntConversion(receiveData(index + 3), receiveData(index + 4))
                    engineData.analogChannelCalValue1(i) = SignedIntConversion(receiveData(index + 5), receiveData(index + 6))
                    engineData.analogChannelCalValue2(i) = SignedIntConversion(receiveData(index + 7), receiveData(index + 8))
                    index = index + 9
                Next i

                returnValue = True
            End If
        End If
        ReadUserData = returnValue
    End Function

    ''' <summary>
    ''' Builds the user data frame in the field order ReadUserData decodes, taking the string and
    ''' Single fields as the source and rebuilding each byte array from them before copying its
    ''' bytes.
    ''' </summary>
    Public Function WriteUserData() As Boolean
        '
        Dim n As Integer
        Dim index As Integer
        Dim i As Integer
        Dim dataIndex As Integer
        Dim transmitData() As Byte
        Dim dataLength As UShort
        Dim returnArray() As Byte
        Dim returnValue As Boolean
        '
        '
        If ecuOnline = True Then

            dataChangedFlag = True
            ' The frame is 407 bytes: 6 header bytes, 400 data bytes and one spare, with command
            ' &H26.
            dataLength = 400
            '
            ReDim transmitData(dataLength + 6)
            transmitData(0) = Asc("P")
            transmitData(1) = Asc("E")
            transmitData(2) = &H26
            transmitData(3) = &H7C
            transmitData(4) = HighByteUI(dataLength)
            transmitData(5) = LowByteUI(dataLength)
            index = 6

            For i = 0 To 7
                ' The name array is replaced by StringToByteArray's result, and the loop below
                ' reads eight bytes from it, so that result must hold at least eight bytes or
                ' indexing throws.
                engineData.analogChannelName(i).nameArray = StringToByteArray(engineData.analogChannelName(i).nameString)

                For n = 0 To 7
                    transmitData(index) = engineData.analogChannelName(i).nameArray(n)
                    index = index + 1
                Next n
                ' Scale and offset are re-encoded as four bytes each by SingleToByteArray, the
                ' reverse of the ByteArrayToSingle step in ReadUserData.
                engineData.analogChannelScale(i).calArray = SingleToByteArray(engineData.analogChannelScale(i).calValue)
                engineData.analogChannelOffset(i).calArray = SingleToByteArray(engineData.analogChannelOffset(i).calValue)

                For n = 0 To 3
                    transmitData(index) = engineData.analogChannelScale(i).calArray(n)
                    index = index + 1
                Next n
                For n = 0 To 3
                    transmitData(index) = engineData.analogChannelOffset(i).calArray(n)
                    index = index + 1
                Next n

            Next i

            ' Frequency channels start at offset 134, and the enable byte after them lands at 182,
            ' the offsets the read expects.
            For i = 0 To 3
                engineData.frequencyChannelName(i).nameArray = StringToByteArray(engineData.frequencyChannelName(i).nameString)

                For n = 0 To 7
                    transmitData(index) = engineData.frequencyChannelName(i).nameArray(n)
                    index = index + 1
                Next n
                engineData.frequencyChannelScale(i).calArray = SingleToByteArray(engineData.frequencyChannelScale(i).calValue)

                For n = 0 To 3
                    transmitData(index) = engineData.frequencyChannelScale(i).calArray(n)
                    index = index + 1
                Next n
            Next i
            transmitData(index) = engineData.frequencyChannelEnable
            index = index + 1
            ' Name counts follow the arrays' bounds, as in the read, so both ends must agree on
            ' these array sizes for the later offsets to line up.
            For i = 0 To UBound(engineData.digitalInputName)
                engineData.digitalInputName(i).nameArray = StringToByteArray(engineData.digitalInputName(i).nameString)

                For n = 0 To 7
                    transmitData(index) = engineData.digitalInputName(i).nameArray(n)
                    index = index + 1
                Next n
            Next i

            For i = 0 To UBound(engineData.digitalOutputName)
                engineData.digitalOutputName(i).nameArray = StringToByteArray(engineData.digitalOutputName(i).nameString)

                For n = 0 To 7
                    transmitData(index) = engineData.digitalOutputName(i).nameArray(n)
                    index = index + 1
                Next n
            Next i


            ' Calibration entries use the read's 9-byte layout: range byte, then four signed
            ' values high byte first.
            For i = 0 To UBound(engineData.analogChannelCalRange)
                transmitData(index) = engineData.analogChannelCalRange(i)
                transmitData(index + 1) = HighByteSI(engineData.analogChannelCalVoltage1(i))
                transmitData(index + 2) = LowbyteSI(engineData.analogChannelCalVoltage1(i))
                transmitData(index + 3) = HighByteSI(engineData.analogChannelCalVoltage2(i))
                transmitData(index + 4) = LowbyteSI(engineData.analogChannelCalVoltage2(i))
                transmitData(index + 5) = HighByteSI(engineData.analogChannelCalValue1(i))
                transmitData(index + 6) = LowbyteSI(engineData.analogChannelCalValue1(i))
                transmitData(index + 7) = HighByteSI(engineData.analogChannelCalValue2(i))
                transmitData(index + 8) = LowbyteSI(engineData.analogChannelCalValue2(i))
                index = index + 9
            Next i
            ' A &HAA byte is placed right after the last calibration entry; ReadUserData has no
            ' matching step and stops decoding at that entry.
            transmitData(index) = &HAA

            returnArray = SendUdpData(transmitData, -1) 'send data
            returnValue = CheckForOK(returnArray)
        Else
            returnValue = True
        End If
        '
        WriteUserData = returnValue
    End Function
    '
    '-------------------------------------------------------------------------------------------
    '   'Lambda'
    '-------------------------------------------------------------------------------------------
    '
    Public Function WriteLambda() As Boolean
        '
        Dim index As Integer
        ' Packs the lambda control settings into fixed offsets of a 100-byte data area sent with
        ' command &H25.
        Dim transmitData() As Byte
        Dim dataLength As UShort
        Dim returnArray() As Byte
        Dim returnValue As Boolean
        '
        '
        If ecuOnline = True Then

            dataChangedFlag = True
            ' The frame is 107 bytes (6 header, 100 data, 1 spare), and bytes left unwritten stay
            ' zero.
            dataLength = 100 '  ' 100 data bytes
            '
            ReDim transmitData(dataLength + 6)
            transmitData(0) = Asc("P")
            transmitData(1) = Asc("E")
            transmitData(2) = &H25
            transmitData(3) = &H7C
            transmitData(4) = HighByteUI(dataLength)
            transmitData(5) = LowByteUI(dataLength)
            index = 6

            ' Fields sit at fixed offsets from 6, each 16-bit value high byte first; some use the
            ' UI byte helpers and others the SI helpers, so a field's helper and offset must both
            ' match what the receiver decodes.
            transmitData(index) = engineData.lambdaEnable
            transmitData(index + 1) = HighByteUI(engineData.lambdaTransport)
            transmitData(index + 2) = LowByteUI(engineData.lambdaTransport)
            transmitData(index + 3) = HighByteUI(engineData.lambdaResponse)
            transmitData(index + 4) = LowByteUI(engineData.lambdaResponse)
            transmitData(index + 5) = HighByteUI(engineData.lambda1Cal_0V)
            transmitData(index + 6) = LowByteUI(engineData.lambda1Cal_0V)
            transmitData(index + 7) = HighByteUI(engineData.lambda1Cal_5V)
            transmitData(index + 8) = LowByteUI(engineData.lambda1Cal_5V)
            transmitData(index + 9) = HighByteUI(engineData.lambda1Cal_1_Lambda_Volt)
            transmitData(index + 10) = LowByteUI(engineData.lambda1Cal_1_Lambda_Volt)
            transmitData(index + 11) = HighByteSI(engineData.lambdaMaxStf)
            transmitData(index + 12) = LowbyteSI(engineData.lambdaMaxStf)
            transmitData(index + 13) = HighByteSI(engineData.lambdaMaxLtf)
            transmitData(index + 14) = LowbyteSI(engineData.lambdaMaxLtf)
            transmitData(index + 15) = HighByteUI(engineData.lambdaMaxStfEvents)
            transmitData(index + 16) = LowByteUI(engineData.lambdaMaxStfEvents)
            transmitData(index + 17) = HighByteSI(engineData.lambdaLtfStep)
            transmitData(index + 18) = LowbyteSI(engineData.lambdaLtfStep)
            transmitData(index + 19) = HighByteSI(engineData.lambdaStfStep)
            transmitData(index + 20) = LowbyteSI(engineData.lambdaStfStep)
            transmitData(index + 21) = HighByteSI(engineData.lambdaDeadband)
            transmitData(index + 22) = LowbyteSI(engineData.lambdaDeadband)
            transmitData(index + 23) = HighByteSI(engineData.lambdaMaxPosTpsRate)
            transmitData(index + 24) = LowbyteSI(engineData.lambdaMaxPosTpsRate)
            transmitData(index + 25) = HighByteSI(engineData.lambdaMinTemp)
            transmitData(index + 26) = LowbyteSI(engineData.lambdaMinTemp)
            transmitData(index + 27) = HighByteSI(engineData.lambdaMinLtfTemp)
            transmitData(index + 28) = LowbyteSI(engineData.lambdaMinLtfTemp)
            ' lambdaStfGain is a single byte and the next byte is written as zero, so the 16-bit
            ' fields after it start at offset 37 (index + 31).
            transmitData(index + 29) = engineData.lambdaStfGain
            transmitData(index + 30) = 0
            transmitData(index + 31) = HighByteUI(engineData.lambdaStartupDelay)
            transmitData(index + 32) = LowByteUI(engineData.lambdaStartupDelay)
            transmitData(index + 33) = HighByteSI(engineData.lambdaStfDeadband)
            transmitData(index + 34) = LowbyteSI(engineData.lambdaStfDeadband)
            transmitData(index + 35) = HighByteSI(engineData.lambda1LowerBounds)
            transmitData(index + 36) = LowbyteSI(engineData.lambda1LowerBounds)
            transmitData(index + 37) = HighByteSI(engineData.lambda1UpperBounds)
            transmitData(index + 38) = LowbyteSI(engineData.lambda1UpperBounds)
            transmitData(index + 39) = HighByteSI(engineData.lambdaMinLoad)
            transmitData(index + 40) = LowbyteSI(engineData.lambdaMinLoad)
            transmitData(index + 41) = HighByteSI(engineData.lambdaMaxLoad)
            transmitData(index + 42) = LowbyteSI(engineData.lambdaMaxLoad)
            transmitData(index + 43) = HighByteSI(engineData.lambdaMinRpm)
            transmitData(index + 44) = LowbyteSI(engineData.lambdaMinRpm)
            transmitData(index + 45) = HighByteSI(engineData.lambdaMaxRpm)
            transmitData(index + 46) = LowbyteSI(engineData.lambdaMaxRpm)
            transmitData(index + 47) = HighByteUI(engineData.lambda2Cal_0V)
            transmitData(index + 48) = LowByteUI(engineData.lambda2Cal_0V)
            transmitData(index + 49) = HighByteUI(engineData.lambda2Cal_5V)
            transmitData(index + 50) = LowByteUI(engineData.lambda2Cal_5V)
            transmitData(index + 51) = HighByteUI(engineData.lambda2Cal_1_Lambda_Volt)
            transmitData(index + 52) = LowByteUI(engineData.lambda2Cal_1_Lambda_Volt)
            transmitData(index + 53) = HighByteSI(engineData.lambda2LowerBounds)
            transmitData(index + 54) = LowbyteSI(engineData.lambda2LowerBounds)
            transmitData(index + 55) = HighByteSI(engineData.lambda2UpperBounds)
            transmitData(index + 56) = LowbyteSI(engineData.lambda2UpperBounds)
            ' This single byte has no zero filler after it, unlike the gain byte, so the 16-bit
            ' fields that follow start at even offsets, 64 and 66.
            transmitData(index + 57) = engineData.lambda2InjectorMapping
            transmitData(index + 58) = HighByteSI(engineData.lambdaMaxNegTpsRate)
            transmitData(index + 59) = LowbyteSI(engineData.lambdaMaxNegTpsRate)
            transmitData(index + 60) = HighByteUI(engineData.lambdaEnableDelayTime)
            transmitData(index + 61) = LowByteUI(engineData.lambdaEnableDelayTime)
            transmitData(index + 62) = engineData.lambdaTempSensorType

            ' Four transport values, then four transport loads, two bytes each, fill offsets 69 to
            ' 84; bytes 85 to 106 remain zero.
            transmitData(index + 63) = HighByteSI(engineData.lambdaTransportValue(0))
            transmitData(index + 64) = LowbyteSI(engineData.lambdaTransportValue(0))
            transmitData(index + 65) = HighByteSI(engineData.lambdaTransportValue(1))
            transmitData(index + 66) = LowbyteSI(engineData.lambdaTransportValue(1))
            transmitData(index + 67) = HighByteSI(engineData.lambdaTransportValue(2))
            transmitData(index + 68) = LowbyteSI(engineData.lambdaTransportValue(2))
            transmitData(index + 69) = HighByteSI(engineData.lambdaTransportValue(3))
            transmitData(index + 70) = LowbyteSI(engineData.lambdaTransportValue(3))
            transmitData(index + 71) = HighByteSI(engineData.lambdaTransportLoad(0))
            transmitData(index + 72) = LowbyteSI(engineData.lambdaTransportLoad(0))
            transmitData(index + 73) = HighByteSI(engineData.lambdaTransportLoad(1))
            transmitData(index + 74) = LowbyteSI(engineData.lambdaTransportLoad(1))
            transmitData(index + 75) = HighByteSI(engineData.lambdaTransportLoad(2))
            transmitData(index + 76) = LowbyteSI(engineData.lambdaTransportLoad(2))
            transmitData(index + 77) = HighByteSI(engineData.lambdaTransportLoad(3))
            transmitData(index + 78) = LowbyteSI(engineData.lambdaTransportLoad(3))

            ' Success depends on CheckForOK's reading of the reply, as in the other writes.
            returnArray = SendUdpData(transmitData, -1) 'send data
            returnValue = CheckForOK(returnArray)
        Else
            returnValue = True
        End If
        '
        WriteLambda = returnValue
        '
    End Function
    '
    '-------------------------------------------------------------------------------------------
    '   'Analog Arrays'
    '-------------------------------------------------------------------------------------------
    '
    Public Function WriteAnalogArrays() As Boolean


        ' Sends the analog cut entries with command &H20 in a 350-byte data area.
        Dim bytesSent As Integer
        Dim index As Integer
        Dim dataIndex As Integer
        Dim transmitData() As Byte
        Dim dataLength As UShort
        Dim returnArray() As Byte
        Dim returnValue As Boolean
        '
        If ecuOnline = True Then

            dataChangedFlag = True
            ' The frame is 357 bytes; at 6 bytes per entry up to 58 entries fit (58 * 6 = 348,
            ' ending at offset 353), and unused bytes stay zero.
            dataLength = 350 ' 10 analog cutoff tables
            '
            ReDim transmitData(dataLength + 6)
            transmitData(0) = Asc("P")
            transmitData(1) = Asc("E")
            transmitData(2) = &H20
            transmitData(3) = &H7C
            transmitData(4) = HighByteUI(dataLength)
            transmitData(5) = LowByteUI(dataLength)
            index = 6
            ' Each entry is the cut type and channel as single bytes, then cut points 0 and 1 of
            ' that row, each high byte first; the bound comes from analogCutType, so the channel
            ' and point arrays need at least as many rows. With ten entries the data fills offsets
            ' 6 to 65.
            For bytesSent = 0 To UBound(engineData.analogCutType)

                transmitData(index) = engineData.analogCutType(bytesSent)
                transmitData(index + 1) = engineData.analogCutChannel(bytesSent)
                transmitData(index + 2) = HighByteSI(engineData.analogCutPoints(bytesSent, 0))
                transmitData(index + 3) = LowbyteSI(engineData.analogCutPoints(bytesSent, 0))
                transmitData(index + 4) = HighByteSI(engineData.analogCutPoints(bytesSent, 1))
                transmitData(index + 5) = LowbyteSI(engineData.analogCutPoints(bytesSent, 1))
                '
                index = index + 6
            Next bytesSent
            returnArray = SendUdpData(transmitData, -1) 'send data
            returnValue = CheckForOK(returnArray)
        Else
            ' Offline, nothing is sent and True is returned, as in the other writes.
            returnValue = True
        End If
        '
        WriteAnalogArrays = returnValue
    End Function
    '
End Module
