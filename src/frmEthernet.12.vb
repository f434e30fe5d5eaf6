' Builds and exchanges fixed-format UDP packets with the engine controller for compensation
' tables, extra data, user channel arrays, temperature arrays, data expander entries and slider
' compensation. Each write sizes a fresh zeroed byte buffer and fills a four-byte preamble of "P",
' "E", a command character and "|". It then puts a 16-bit length in bytes 4 and 5 and serialises
' module-level state, mostly engineData, as two-byte pairs from the HighByte/LowByte helpers,
' before passing the buffer to SendUdpData and judging the reply with CheckForOK. The reads send a
' short request directly with sendingUdpClient, block on receivingUdpClient.Receive, check the
' reply length and unpack payload from byte 4 into realTimeData, engineData or dataExpander. Every
' function tests ecuOnline first: offline writes report success without sending anything, and
' offline reads report failure.
Imports System
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Math
Imports System.Net
Imports System.Net.Sockets

Partial Module frmEthernet


#Region " Write Cylinder compensation arrays"
    '**************************************************************
    '*  Function Name:  WriteCylinderComp()
    '*
    '*  Description:    This function loads and sends data to the belleto controller
    '*
    '*  Parameters:     None
    '*  Returns:        Pass/Fail
    '*
    '**************************************************************
    Public Function WriteCylinderComp()
        ' Sends the per-cylinder fuel and ignition compensation settings in one "S" packet. The
        ' payload runs: fuel type at byte 6, fuel input array, fuel value table, fuel enable,
        ' ignition type, ignition input array, ignition value table, ignition enable, with two
        ' bytes per array element. Returns the CheckForOK result, or True when offline.
        Dim messageIndex As Integer
        Dim messageLength As UInt16
        Dim sendingBytes() As Byte
        Dim returnData As Boolean
        Dim j As Integer
        Dim k As Integer


        If ecuOnline = True Then
            'tell program that data has changed. this will prompt to write data to ecu if data is changed and commmand is executed.
            dataChangedFlag = True

            ' This value is both the length sent in the header and the basis of the buffer size;
            ' ReDim takes an upper bound, so 150 + 6 gives 157 elements (indices 0 to 156), and
            ' bytes not written stay zero.
            messageLength = 150

            ReDim sendingBytes(messageLength + 6)
            'create message header

            sendingBytes(0) = AscW("P")     'Preamble - P
            sendingBytes(1) = AscW("E")     'Preamble - E
            sendingBytes(2) = AscW("S")     'Preamble - S
            sendingBytes(3) = AscW("|")     'Preamble - |
            sendingBytes(4) = HighByteUI(messageLength)  'MSB high byte
            sendingBytes(5) = LowByteUI(messageLength)   'LSB low byte


            ' Payload starts right after the six header bytes.
            messageIndex = 6

            sendingBytes(messageIndex) = engineData.cylinderCompFuelType

            messageIndex = 7


            'Write fuel channel array
            For j = 0 To UBound(engineData.cylinderCompFuelInputArray)

                ' Two bytes per element, the HighByteSI result at the lower index; messageIndex
                ' only advances after both are stored.
                sendingBytes(messageIndex) = HighByteSI(engineData.cylinderCompFuelInputArray(j))
                sendingBytes(messageIndex + 1) = LowbyteSI(engineData.cylinderCompFuelInputArray(j))

                messageIndex = messageIndex + 2

            Next j
            'Write fuel array
            For j = 0 To UBound(engineData.cylinderCompFuelValueArray, 1)
                ' The table goes out row by row, second index fastest: with bounds (1, 2) the
                ' order is (0,0),(0,1),(0,2),(1,0),(1,1),(1,2). WriteCompB walks its table the
                ' other way round.
                For k = 0 To UBound(engineData.cylinderCompFuelValueArray, 2)

                    sendingBytes(messageIndex) = HighByteSI(engineData.cylinderCompFuelValueArray(j, k))
                    sendingBytes(messageIndex + 1) = LowbyteSI(engineData.cylinderCompFuelValueArray(j, k))

                    messageIndex = messageIndex + 2


                Next k
            Next j

            ' Single-byte fields follow the fuel table directly; a value outside 0 to 255 would
            ' throw on the conversion to Byte.
            sendingBytes(messageIndex) = engineData.cylinderCompFuelEnable
            messageIndex = messageIndex + 1

            sendingBytes(messageIndex) = engineData.cylinderCompIgnitionType
            messageIndex = messageIndex + 1

            'write IGNITION CHANNEL ARRAY
            For j = 0 To UBound(engineData.cylinderCompIgnitionInputArray)

                sendingBytes(messageIndex) = HighByteSI(engineData.cylinderCompIgnitionInputArray(j))
                sendingBytes(messageIndex + 1) = LowbyteSI(engineData.cylinderCompIgnitionInputArray(j))

                messageIndex = messageIndex + 2

            Next j
            'write ignition compensation table
            For j = 0 To UBound(engineData.cylinderCompIgnitionValueArray, 1)
                For k = 0 To UBound(engineData.cylinderCompIgnitionValueArray, 2)

                    sendingBytes(messageIndex) = HighByteSI(engineData.cylinderCompIgnitionValueArray(j, k))
                    sendingBytes(messageIndex + 1) = LowbyteSI(engineData.cylinderCompIgnitionValueArray(j, k))

                    messageIndex = messageIndex + 2

                Next k
            Next j

            ' Last field, so messageIndex is not advanced; all four arrays plus the four single
            ' bytes must fit in the 157-byte buffer or the indexing above throws.
            sendingBytes(messageIndex) = engineData.cylinderCompIgnitionEnable

            ' The buffer variable is reused for the reply from SendUdpData, so the outgoing bytes
            ' are no longer available after this line.
            sendingBytes = SendUdpData(sendingBytes, -1)
            returnData = CheckForOK(sendingBytes)

        Else
            ' Offline nothing is sent but the caller still sees a pass, so True alone does not
            ' prove the controller received the data.
            returnData = True

        End If

        Return returnData

    End Function

#End Region

#Region "Write COMP A table"
    '**************************************************************
    '*  Function Name:  WriteCompA()
    '*
    '*  Description:    This function loads and sends data to the belleto controller
    '*
    '*  Parameters:     INDEX
    '*  Returns:        Pass/Fail
    '*
    '**************************************************************
    Public Function WriteCompA(ByVal index As Byte) As Boolean
        ' Sends one of the "+" compensation tables chosen by index, which goes in byte 6 and also
        ' selects engineData.comp(index). Byte 7 holds an enable flag; the temperature axis, the
        ' load axis and the table follow as two-byte values. Returns the CheckForOK result, or
        ' True offline.
        Dim messageIndex As Integer
        Dim messageLength As UInt16
        Dim sendingBytes() As Byte
        Dim returnData As Boolean
        Dim j As Integer
        Dim k As Integer

        If ecuOnline = True Then
            dataChangedFlag = True
            ' 100 + 6 gives a 107-element buffer, so the axes and the table must fit together in
            ' bytes 8 to 106.
            messageLength = 100

            ReDim sendingBytes(messageLength + 6)
            'create message header

            sendingBytes(0) = AscW("P")     'Preamble - P
            sendingBytes(1) = AscW("E")     'Preamble - E
            sendingBytes(2) = AscW("+")     'Preamble - +
            sendingBytes(3) = AscW("|")     'Preamble - |
            sendingBytes(4) = HighByteUI(messageLength)  'MSB high byte
            sendingBytes(5) = LowByteUI(messageLength)   'LSB low byte


            sendingBytes(6) = index

            messageIndex = 7

            ' Index 0 sends fuelCompAirEnable, 1 fuelCompWaterEnable, 2 ignitionCompAirEnable and
            ' 3 ignitionCompWaterEnable. Any other index leaves byte 7 at zero, and
            ' engineData.comp(index) must still exist or the loops below throw.
            Select Case index

                Case Is = 0

                    sendingBytes(messageIndex) = engineData.fuelCompAirEnable

                Case Is = 2

                    sendingBytes(messageIndex) = engineData.ignitionCompAirEnable

                Case Is = 1

                    sendingBytes(messageIndex) = engineData.fuelCompWaterEnable

                Case Is = 3

                    sendingBytes(messageIndex) = engineData.ignitionCompWaterEnable

            End Select

            ' Advanced even when no case matched, so the axis data always starts at byte 8.
            messageIndex = messageIndex + 1

            'Write Temperature
            For j = 0 To UBound(engineData.comp(index).tempArray)

                sendingBytes(messageIndex) = HighByteSI(engineData.comp(index).tempArray(j))
                sendingBytes(messageIndex + 1) = LowbyteSI(engineData.comp(index).tempArray(j))

                messageIndex = messageIndex + 2
            Next j

            'write load array
            For j = 0 To UBound(engineData.comp(index).loadArray)

                sendingBytes(messageIndex) = HighByteSI(engineData.comp(index).loadArray(j))
                sendingBytes(messageIndex + 1) = LowbyteSI(engineData.comp(index).loadArray(j))

                messageIndex = messageIndex + 2

            Next j

            'write table
            For j = 0 To UBound(engineData.comp(index).array, 1)
                ' Row-major: for each j every k is written before j moves on.
                For k = 0 To UBound(engineData.comp(index).array, 2)

                    sendingBytes(messageIndex) = HighByteSI(engineData.comp(index).array(j, k))
                    sendingBytes(messageIndex + 1) = LowbyteSI(engineData.comp(index).array(j, k))

                    messageIndex = messageIndex + 2


                Next k
            Next j

            'Send to ecu
            sendingBytes = SendUdpData(sendingBytes, -1)
            ' CheckForOK on the reply gives the function's pass or fail.
            returnData = CheckForOK(sendingBytes)


        Else
            returnData = True
        End If

        Return returnData


    End Function
#End Region

#Region "Write COMP B table"
    '**************************************************************
    '*  Function Name:  WriteCompB()
    '*
    '*  Description:    This function loads and sends data to the belleto controller
    '*
    '*  Parameters:     INDEX
    '*  Returns:        Pass/Fail
    '*
    '**************************************************************
    Public Function WriteCompB(ByVal index As Byte) As Boolean
        ' Sends one of the pComp tables as the same "+" command, with the slot number in byte 6
        ' moved up by 4 so it lands after the slots WriteCompA uses. Data comes from
        ' engineData.pComp(index): one enable byte, then a TPS axis, a pressure axis and the table
        ' as two-byte values. Returns the CheckForOK result, or True offline.
        Dim messageIndex As Integer
        Dim messageLength As UInt16
        Dim sendingBytes() As Byte
        Dim returnData As Boolean
        Dim j As Integer
        Dim k As Integer

        If ecuOnline = True Then
            dataChangedFlag = True
            messageLength = 100

            ReDim sendingBytes(messageLength + 6)
            'create message header

            sendingBytes(0) = AscW("P")     'Preamble - P
            sendingBytes(1) = AscW("E")     'Preamble - E
            sendingBytes(2) = AscW("+")     'Preamble - +
            sendingBytes(3) = AscW("|")     'Preamble - |
            sendingBytes(4) = HighByteUI(messageLength)  'MSB high byte
            sendingBytes(5) = LowByteUI(messageLength)   'LSB low byte

            'add index for comp b = plus 4 to index
            'ecu stores four sets of comp arrays. 0 - 3 for + comp table
            'case 0 = 4
            'case 1 = 5
            'case 2 = 6
            'case 3 = 7

            sendingBytes(6) = index + 4

            messageIndex = 7


            ' Only indices 0 and 1 carry an enable flag (fuelCompMapEnable and
            ' fuelCompBaroEnable); for any other index byte 7 stays zero from the fresh buffer.
            Select Case index

                Case Is = 0

                    sendingBytes(messageIndex) = engineData.fuelCompMapEnable

                Case Is = 1

                    sendingBytes(messageIndex) = engineData.fuelCompBaroEnable

            End Select

            ' Axis data always starts at byte 8, whether or not a flag was written.
            messageIndex = messageIndex + 1

            'Write tps
            For j = 0 To UBound(engineData.pComp(index).tpsArray)

                sendingBytes(messageIndex) = HighByteSI(engineData.pComp(index).tpsArray(j))
                sendingBytes(messageIndex + 1) = LowbyteSI(engineData.pComp(index).tpsArray(j))

                messageIndex = messageIndex + 2
            Next j

            'write pressure array
            For j = 0 To UBound(engineData.pComp(index).pressureArray)

                sendingBytes(messageIndex) = HighByteSI(engineData.pComp(index).pressureArray(j))
                sendingBytes(messageIndex + 1) = LowbyteSI(engineData.pComp(index).pressureArray(j))

                messageIndex = messageIndex + 2

            Next j

            'write table
            For k = 0 To UBound(engineData.pComp(index).array, 2)
                ' Column-major, unlike WriteCompA: the first index varies fastest. With bounds (1,
                ' 2) the pairs go out as (0,0),(1,0),(0,1),(1,1),(0,2),(1,2); swapping the two
                ' loops would transpose the table as the controller receives it.
                For j = 0 To UBound(engineData.pComp(index).array, 1)
                    sendingBytes(messageIndex) = HighByteSI(engineData.pComp(index).array(j, k))
                    sendingBytes(messageIndex + 1) = LowbyteSI(engineData.pComp(index).array(j, k))

                    messageIndex = messageIndex + 2


                Next j
            Next k

            'Send to ecu
            sendingBytes = SendUdpData(sendingBytes, -1)
            returnData = CheckForOK(sendingBytes)


        Else
            returnData = True
        End If

        Return returnData

    End Function

#End Region

#Region "Read extra data"
    '**************************************************************
    '*  Function Name:  ReadExtraData()
    '*
    '*  Description:    This function reads the extra data (+- compensation flags, user channels, etc)
    '*
    '*  Parameters:     None
    '*  Returns:        Pass/Fail
    '*
    '**************************************************************
    Public Function ReadExtraData() As Boolean
        ' Requests the extra data block and decodes eight unsigned and eight signed 16-bit values
        ' into realTimeData.UIextraD and realTimeData.SIextraD. Returns True only when a reply of
        ' at least 36 bytes arrived; otherwise realTimeData is left untouched.
        Dim sendingBytes(4) As Byte
        Dim returnedData() As Byte
        Dim receivedBytes(0) As Byte
        Dim messageIndex As Integer
        Dim j As Integer
        Dim k As Integer
        Dim receivedData As Boolean

        receivedData = False


        ' The five request bytes are "P", "E", a vertical-tab control character, "{" and a zero.
        ' The request goes out directly on sendingUdpClient, not through SendUdpData.
        sendingBytes(0) = AscW("P")     'Preamble - P
        sendingBytes(1) = AscW("E")     'Preamble - E
        sendingBytes(2) = AscW(ControlChars.VerticalTab)
        sendingBytes(3) = AscW("{")
        sendingBytes(4) = 0             'Preamble - x

        If (ecuOnline = True) Then
            sendingUdpClient.Send(sendingBytes, sendingBytes.Length)

            Try
                ' Receive blocks until a datagram arrives. Any exception from it is caught and
                ' treated as no reply, with a one-byte array standing in for the data.
                returnedData = receivingUdpClient.Receive(myIpEndPoint)
                receivedData = True
            Catch
                returnedData = receivedBytes
                receivedData = False
            End Try

            ' Reply payload starts at byte 4, after the reply's own header.
            messageIndex = 4

            ' Sixteen two-byte values need bytes 4 to 35, so a reply shorter than 36 bytes is
            ' rejected before any indexing. Longer replies are accepted and their extra bytes
            ' ignored.
            If (receivedData = True) AndAlso (returnedData.Length < messageIndex + 32) Then
                receivedData = False
            End If

            If (receivedData = True) Then

                For j = 0 To 7


                    ' Unsigned decode, first byte high: bytes 1 and 44 give 1 * 256 + 44 = 300.
                    realTimeData.UIextraD(j) = CType(((returnedData(messageIndex) * 256) + returnedData(messageIndex + 1)), UInt16)

                    messageIndex = messageIndex + 2

                Next j


                For k = 0 To 7

                    ' The signed values follow at bytes 20 to 35, each built by
                    ' SignedIntConversion from its byte pair, first byte first.
                    realTimeData.SIextraD(k) = SignedIntConversion(returnedData(messageIndex), returnedData(messageIndex + 1))

                    messageIndex = messageIndex + 2

                Next k


            End If
        End If

        Return receivedData

    End Function
#End Region

#Region "FUEL TIM angle array"

    ''' <summary>
    ''' Sends engineData.fuelAngleArray as a "-" packet. The elements follow the header directly as
    ''' two-byte values from byte 6, with no index or enable byte. Returns the CheckForOK result, or
    ''' True offline.
    ''' </summary>
    Public Function WriteFuelAngleArrays() As Boolean
        Dim messageIndex As Integer
        Dim messageLength As UInt16
        Dim sendingBytes() As Byte
        Dim returnData As Boolean
        Dim j As Integer


        If ecuOnline = True Then

            dataChangedFlag = True

            ' 60 + 6 gives a 67-element buffer; bytes 6 to 66 hold at most 30 two-byte elements
            ' before the index runs past the end.
            messageLength = 60

            ReDim sendingBytes(messageLength + 6)
            'create message header

            sendingBytes(0) = AscW("P")     'Preamble - P
            sendingBytes(1) = AscW("E")     'Preamble - E
            sendingBytes(2) = AscW("-")     'Preamble - -
            sendingBytes(3) = AscW("|")     'Preamble - |
            sendingBytes(4) = HighByteUI(messageLength)  'MSB high byte
            sendingBytes(5) = LowByteUI(messageLength)   'LSB low byte

            messageIndex = 6

            For j = 0 To UBound(engineData.fuelAngleArray)

                sendingBytes(messageIndex) = HighByteSI(engineData.fuelAngleArray(j))
                sendingBytes(messageIndex + 1) = LowbyteSI(engineData.fuelAngleArray(j))

                messageIndex = messageIndex + 2
            Next j


            sendingBytes = SendUdpData(sendingBytes, -1)
            returnData = CheckForOK(sendingBytes)
        Else
            returnData = True
        End If

        Return returnData

    End Function

#End Region

#Region "Extra Data"
    '**************************************************************
    '*  Function Name:  WriteExtra()
    '*
    '*  Description:    This function loads and sends data to the belleto controller
    '*                  This function writes the extra data. e.g. + - compensation flags, user channels, 
    '*
    '*  Parameters:     None
    '*  Returns:        Pass/Fail
    '*
    '**************************************************************
    Public Function WriteExtra() As Boolean
        ' Sends the stored extra settings as a "," packet: every engineData.UIextraS value, then
        ' every SIextraS value, each as two bytes from byte 6. ReadExtraData decodes in the same
        ' unsigned-then-signed order, but into realTimeData arrays rather than these.
        Dim messageIndex As Integer
        Dim messageLength As UInt16
        Dim sendingBytes() As Byte
        Dim returnData As Boolean
        Dim j As Integer

        If ecuOnline = True Then

            dataChangedFlag = True

            ' 50 + 6 gives 57 elements, so bytes 6 to 56 hold 25 two-byte values across both
            ' arrays.
            messageLength = 50

            ReDim sendingBytes(messageLength + 6)
            'create message header

            sendingBytes(0) = AscW("P")     'Preamble - P
            sendingBytes(1) = AscW("E")     'Preamble - E
            sendingBytes(2) = AscW(",")     'Preamble - ,
            sendingBytes(3) = AscW("|")     'Preamble - |
            sendingBytes(4) = HighByteUI(messageLength)  'MSB high byte
            sendingBytes(5) = LowByteUI(messageLength)   'LSB low byte

            messageIndex = 6

            'write all of the UINT16 extra data
            For j = 0 To UBound(engineData.UIextraS)

                ' Unsigned values use the UI byte helpers; the signed array below uses the SI
                ' ones.
                sendingBytes(messageIndex) = HighByteUI(engineData.UIextraS(j))
                sendingBytes(messageIndex + 1) = LowByteUI(engineData.UIextraS(j))

                messageIndex = messageIndex + 2
            Next j

            For j = 0 To UBound(engineData.SIextraS)

                sendingBytes(messageIndex) = HighByteSI(engineData.SIextraS(j))
                sendingBytes(messageIndex + 1) = LowbyteSI(engineData.SIextraS(j))

                messageIndex = messageIndex + 2
            Next j
            sendingBytes = SendUdpData(sendingBytes, -1)
            returnData = CheckForOK(sendingBytes)
        Else
            returnData = True
        End If

        Return returnData

    End Function

#End Region

#Region "Write User Temperatures"
    '**************************************************************
    '*  Function Name:  WriteTemperatureArray()
    '*
    '*  Description:    This function loads and sends data to the belleto controller
    '*                  This function writes the user temperature array
    '*
    '*  Parameters:     None
    '*  Returns:        Pass/Fail
    '*
    '**************************************************************
    Public Function WriteTemperatureArray(ByVal index As Byte) As Boolean
        ' Sends the module-level temperatureArray as a "4" packet with index in byte 6. Index only
        ' labels the packet, and the values always come from temperatureArray, so that array must
        ' already hold the data meant for this index. Returns the CheckForOK result, or True
        ' offline.
        Dim messageIndex As Integer
        Dim messageLength As UInt16
        Dim sendingBytes() As Byte
        Dim returnData As Boolean
        Dim j As Integer

        If ecuOnline = True Then

            dataChangedFlag = True

            ' 600 + 6 gives 607 elements; starting at byte 7 that leaves room for 300 two-byte
            ' values.
            messageLength = 600

            ReDim sendingBytes(messageLength + 6)
            'create message header

            sendingBytes(0) = AscW("P")     'Preamble - P
            sendingBytes(1) = AscW("E")     'Preamble - E
            sendingBytes(2) = AscW("4")     'Preamble - 4
            sendingBytes(3) = AscW("|")     'Preamble - |
            sendingBytes(4) = HighByteUI(messageLength)  'MSB high byte
            sendingBytes(5) = LowByteUI(messageLength)   'LSB low byte

            sendingBytes(6) = index

            messageIndex = 7

            'write all of the SI table
            For j = 0 To UBound(temperatureArray)

                sendingBytes(messageIndex) = HighByteSI(temperatureArray(j))
                sendingBytes(messageIndex + 1) = LowbyteSI(temperatureArray(j))

                messageIndex = messageIndex + 2
            Next j

            sendingBytes = SendUdpData(sendingBytes, -1)
            returnData = CheckForOK(sendingBytes)
        Else
            returnData = True
        End If

        Return returnData

    End Function


#End Region

#Region "Write User Arrays"

    ''' <summary>
    ''' Sends one user channel definition, engineData.user(index), as a "Q" packet. Bytes 7 to 9
    ''' carry its enable, type and channel, followed by the type and channel arrays interleaved at
    ''' four bytes per entry, then eight name bytes. The reply is kept in its own variable for
    ''' CheckForOK; returns True offline.
    ''' </summary>
    Public Function WriteUserArrays(ByVal index As Byte) As Boolean
        Dim messageIndex As Integer
        Dim messageLength As UInt16
        Dim sendingBytes() As Byte
        Dim returnedData() As Byte
        Dim returnData As Boolean
        Dim j As Integer
        Dim ua As UInt16


        If ecuOnline = True Then

            dataChangedFlag = True

            messageLength = 100

            ReDim sendingBytes(messageLength + 6)

            'create message header
            sendingBytes(0) = AscW("P")     'Preamble - P
            sendingBytes(1) = AscW("E")     'Preamble - E
            sendingBytes(2) = AscW("Q")     'Preamble - Q
            sendingBytes(3) = AscW("|")     'Preamble - |
            sendingBytes(4) = HighByteUI(messageLength)  'MSB high byte
            sendingBytes(5) = LowByteUI(messageLength)   'LSB low byte

            'add array index
            sendingBytes(6) = index
            ' Index is widened for the lookups below; an index past the end of engineData.user
            ' throws there rather than being rejected.
            ua = index

            sendingBytes(7) = engineData.user(ua).enable
            sendingBytes(8) = engineData.user(ua).type
            sendingBytes(9) = engineData.user(ua).channel

            messageIndex = 10

            'write type and channel array
            For j = 0 To UBound(engineData.user(ua).typeArray)

                ' Each entry j carries typeArray(j), then channelArray(j). The loop is bounded by
                ' typeArray, so channelArray must be at least as long. With three entries they
                ' fill bytes 10 to 21 and the name starts at byte 22.
                sendingBytes(messageIndex) = HighByteSI(engineData.user(ua).typeArray(j))
                sendingBytes(messageIndex + 1) = LowbyteSI(engineData.user(ua).typeArray(j))

                sendingBytes(messageIndex + 2) = HighByteSI(engineData.user(ua).channelArray(j))
                sendingBytes(messageIndex + 3) = LowbyteSI(engineData.user(ua).channelArray(j))

                messageIndex = messageIndex + 4
            Next j

            'write name array
            For j = 0 To 7

                ' The name is copied as exactly eight raw bytes, so nameArray must have at least
                ' eight elements.
                sendingBytes(j + messageIndex) = engineData.user(ua).nameArray(j)

            Next j

            returnedData = SendUdpData(sendingBytes, -1)
            returnData = CheckForOK(returnedData)

        Else

            returnData = True

        End If

        Return returnData
    End Function

#End Region

#Region "Read User Arrays"

    ''' <summary>
    ''' Requests user channel definition index and stores its enable, type, channel, both arrays and
    ''' name into that engineData.user entry. The result starts False and is set True only after a
    ''' full decode, so a missing or wrongly sized reply, or an index beyond engineData.user,
    ''' returns False and leaves the entry unchanged.
    ''' </summary>
    Public Function ReadUserArrays(ByVal index As Byte) As Boolean
        Dim sendingBytes(6) As Byte
        Dim returnedData() As Byte
        Dim receivedBytes(0) As Byte
        Dim messageIndex As Integer
        Dim j As Integer
        Dim k As Integer
        Dim jj As Integer
        Dim receivedData As Boolean

        receivedData = False


        ' Four-byte preamble, a length of 0 and 1 in bytes 4 and 5, and the requested index as the
        ' single payload byte.
        sendingBytes(0) = AscW("P")     'Preamble - P
        sendingBytes(1) = AscW("E")     'Preamble - E
        sendingBytes(2) = AscW("@")     'Preamble - x
        sendingBytes(3) = AscW("|")     'Preamble - |
        sendingBytes(4) = 0             'Preamble - x
        sendingBytes(5) = 1             'Preamble - x
        sendingBytes(6) = index


        If (ecuOnline = True) Then

            sendingUdpClient.Send(sendingBytes, sendingBytes.Length)

            Try
                ' A receive exception substitutes a one-byte array, which then fails the length
                ' test below.
                returnedData = receivingUdpClient.Receive(myIpEndPoint)
            Catch
                returnedData = receivedBytes
            End Try

            ' Only a reply of exactly 200 bytes is decoded; any other size is ignored as a whole.
            If returnedData.Length = 200 Then

                If index <= UBound(engineData.user) Then
                    jj = index

                    engineData.user(jj).enable = returnedData(4)
                    engineData.user(jj).type = returnedData(5)
                    engineData.user(jj).channel = returnedData(6)

                    messageIndex = 7

                    ' Each entry reads channelArray(j) from its first two bytes and typeArray(j)
                    ' from the next two, four bytes per entry from byte 7; the loop is bounded by
                    ' channelArray.
                    For j = 0 To UBound(engineData.user(jj).channelArray)

                        engineData.user(jj).channelArray(j) = CType(SignedIntConversion(returnedData(messageIndex), returnedData(messageIndex + 1)), Int16)
                        engineData.user(jj).typeArray(j) = CType(SignedIntConversion(returnedData(messageIndex + 2), returnedData(messageIndex + 3)), Int16)


                        messageIndex = messageIndex + 4
                    Next j

                    'read name array
                    For k = 0 To 7

                        ' The eight name bytes follow the last entry, and nameString is rebuilt
                        ' from them so the text and byte forms match.
                        engineData.user(jj).nameArray(k) = returnedData(k + messageIndex)

                    Next k

                    engineData.user(jj).nameString = ByteArrayToString(engineData.user(jj).nameArray)


                    ReadUserArrays = True

                End If

            End If


        End If

    End Function

#End Region

#Region "Write DATA EXPANDER"

    ''' <summary>
    ''' Sends every dataExpander entry in one "T" packet. For each entry in turn go its name bytes,
    ''' then its scale bytes, then its offset bytes, copied raw with no per-field lengths. The
    ''' function name serves as the result, True offline.
    ''' </summary>
    Public Function WriteDataExpander() As Boolean
        Dim messageLength As UInt16
        Dim sendingBytes() As Byte
        Dim returnedData() As Byte
        Dim messageIndex As Integer
        Dim j As Integer
        Dim k As Integer
        Dim m As Integer
        Dim n As Integer

        Dim j1 As Integer

        If ecuOnline = True Then

            dataChangedFlag = True

            ' 200 + 6 gives 207 elements, so all entries' byte arrays together must fit in bytes 6
            ' to 206.
            messageLength = 200

            ReDim sendingBytes(messageLength + 6)

            'create message header
            sendingBytes(0) = AscW("P")     'Preamble - P
            sendingBytes(1) = AscW("E")     'Preamble - E
            sendingBytes(2) = AscW("T")     'Preamble - T
            sendingBytes(3) = AscW("|")     'Preamble - |
            sendingBytes(4) = HighByteUI(messageLength)  'MSB high byte
            sendingBytes(5) = LowByteUI(messageLength)   'LSB low byte

            messageIndex = 6

            For j = 0 To UBound(dataExpander)
                j1 = j

                ' Field lengths come from each entry's own arrays, so ReadDataExpander walks the
                ' same arrays in the same order for the offsets to line up.
                For k = 0 To UBound(dataExpander(j1).nameArray)
                    sendingBytes(messageIndex) = dataExpander(j1).nameArray(k)
                    messageIndex = messageIndex + 1
                Next

                '4 scale array
                For m = 0 To UBound(dataExpander(j1).scaleArray)
                    ' Only the stored byte arrays are sent; scaleValue and offsetValue are not
                    ' read here, so the arrays must reflect the current values.
                    sendingBytes(messageIndex) = dataExpander(j1).scaleArray(m)
                    messageIndex = messageIndex + 1
                Next

                '4 offset array
                For n = 0 To UBound(dataExpander(j1).offsetArray)
                    sendingBytes(messageIndex) = dataExpander(j1).offsetArray(n)
                    messageIndex = messageIndex + 1
                Next
            Next j



            returnedData = SendUdpData(sendingBytes, -1)   'send get all data command
            WriteDataExpander = CheckForOK(returnedData)


        Else
            WriteDataExpander = True
        End If

    End Function

#End Region

#Region "Read DATA EXPANDER"

    ''' <summary>
    ''' Requests all data expander entries with a header-only "A" packet and decodes an exact
    ''' 250-byte reply into dataExpander. For each entry it also rebuilds nameString, scaleValue and
    ''' offsetValue from the raw bytes. Returns False when there is no reply or the length differs.
    ''' </summary>
    Public Function ReadDataExpander() As Boolean
        Dim sendingBytes(5) As Byte
        Dim returnedData() As Byte
        Dim receivedBytes(0) As Byte
        Dim messageIndex As Integer

        Dim j As Integer
        Dim k As Integer
        Dim m As Integer
        Dim n As Integer

        Dim j1 As Integer

        ReadDataExpander = False

        sendingBytes(0) = AscW("P")     'Preamble - P
        sendingBytes(1) = AscW("E")     'Preamble - E
        sendingBytes(2) = AscW("A")     'Preamble - A
        sendingBytes(3) = AscW("|")     'Preamble - |
        ' Bytes 4 and 5 give a zero length, so the request carries no payload.
        sendingBytes(4) = 0             'Preamble - x
        sendingBytes(5) = 0             'Preamble - x

        If (ecuOnline = True) Then

            sendingUdpClient.Send(sendingBytes, sendingBytes.Length)

            Try
                returnedData = receivingUdpClient.Receive(myIpEndPoint)
            Catch
                returnedData = receivedBytes
            End Try

            ' Payload starts after a four-byte reply header.
            messageIndex = 4

            ' Any reply other than exactly 250 bytes is dropped. The entries' arrays must together
            ' fit in bytes 4 to 249, or the indexing below throws.
            If returnedData.Length = 250 Then

                For j = 0 To UBound(dataExpander)
                    j1 = j

                    For k = 0 To UBound(dataExpander(j1).nameArray)
                        dataExpander(j1).nameArray(k) = returnedData(messageIndex)
                        messageIndex = messageIndex + 1
                    Next

                    dataExpander(j1).nameString = ByteArrayToString(dataExpander(j1).nameArray)

                    '4 scale array
                    For m = 0 To UBound(dataExpander(j1).scaleArray)
                        dataExpander(j1).scaleArray(m) = returnedData(messageIndex)
                        messageIndex = messageIndex + 1
                    Next

                    ' Converts the just-filled scale bytes with ByteArrayToSingle, so scaleArray
                    ' and scaleValue agree after each read; the offset pair below works the same
                    ' way.
                    dataExpander(j1).scaleValue = ByteArrayToSingle(dataExpander(j1).scaleArray)
                    '4 offset array
                    For n = 0 To UBound(dataExpander(j1).offsetArray)
                        dataExpander(j1).offsetArray(n) = returnedData(messageIndex)
                        messageIndex = messageIndex + 1
                    Next

                    dataExpander(j1).offsetValue = ByteArrayToSingle(dataExpander(j1).offsetArray)


                    ' Set inside the loop, so the result becomes True once the first entry is
                    ' decoded. It stays False only when the length test fails or the loop runs
                    ' zero times.
                    ReadDataExpander = True
                Next j


            End If

        End If

    End Function

#End Region

#Region "Write slider compensation values"

    ''' <summary>
    ''' Sends sliderFuelComp and sliderIgnitionComp as a "U" packet, two bytes each in bytes 6 to 9.
    ''' Unlike the other writes here it does not set dataChangedFlag. Returns the CheckForOK result,
    ''' or True offline.
    ''' </summary>
    Function WriteSliderComp() As Boolean
        Dim messageLength As UInt16
        Dim sendingBytes() As Byte
        Dim returnedData() As Byte

        If ecuOnline = True Then

            ' 4 + 6 gives an 11-element buffer: the four value bytes fill indices 6 to 9, and
            ' index 10 stays zero.
            messageLength = 4

            ReDim sendingBytes(messageLength + 6)
            'create message header
            sendingBytes(0) = AscW("P")     'Preamble - P
            sendingBytes(1) = AscW("E")     'Preamble - E
            sendingBytes(2) = AscW("U")     'Preamble - U
            sendingBytes(3) = AscW("|")     'Preamble - |
            sendingBytes(4) = HighByteUI(messageLength)  'MSB high byte
            sendingBytes(5) = LowByteUI(messageLength)   'LSB low byte

            sendingBytes(6) = HighByteSI(sliderFuelComp)
            sendingBytes(7) = LowbyteSI(sliderFuelComp)

            sendingBytes(8) = HighByteSI(sliderIgnitionComp)
            sendingBytes(9) = LowbyteSI(sliderIgnitionComp)

            returnedData = SendUdpData(sendingBytes, -1)   'send get all data command
            WriteSliderComp = CheckForOK(returnedData)

        Else
            WriteSliderComp = True

        End If

    End Function

#End Region
End Module
