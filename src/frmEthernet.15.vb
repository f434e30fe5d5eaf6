' Builds framed UDP command packets for the controller and decodes the replies into the shared
' engineData, realTimeData and ETC status fields. Every packet starts with 'P', 'E', a command
' byte and '|', then two payload-length bytes at 4 and 5, then the payload. ReadDigitalInputComp
' and findTheEtc send on sendingUdpClient and take the next datagram from receivingUdpClient
' themselves, checking mainly its length. The other functions hand the packet to SendUdpData and
' judge its reply. Nothing is sent unless ecuOnline is True. When offline, the query functions
' return False, while sendEtcWriteFlash and WriteEtc return True.
Option Strict Off
Option Explicit On
Imports System.Net
Imports System.Net.Sockets

Partial Module frmEthernet
#Region "Global UDP variables"

#End Region


#Region "Digital Inputs Comp"

    ''' <summary>
    ''' Sends the 'PEN|' request with an empty payload and unpacks a 60-byte reply into the fuel and
    ''' ignition digital-input compensation settings. Each block holds an enable flag, a filter and
    ''' an invert flag, then seven values that SignedIntConversion builds from byte pairs. Tracing
    ''' the offsets: fuel flags sit at 5 to 7 and fuel values at 8 to 21, ignition flags at 22 to 24
    ''' and ignition values at 25 to 38. Bytes 39 to 59 are not read. Returns True only when a
    ''' 60-byte reply arrived.
    ''' </summary>
    Public Function ReadDigitalInputComp() As Boolean
        Dim command() As Byte
        Dim receiveBuffer As Byte()

        Dim index As Integer
        Dim pointer As Integer

        Dim myResult As Boolean


        ' Buffer used when Receive fails, so the length test below rejects the exchange instead of
        ' touching Nothing.
        Dim dummy(0) As Byte


        ReDim command(5)

        myResult = False

        ' With Option Strict Off, the Integer returned by Asc is narrowed into the Byte element
        ' implicitly.
        command(0) = Asc("P")
        command(1) = Asc("E")
        command(2) = Asc("N")
        command(3) = Asc("|") '124
        ' Both length bytes are zero because this request carries no payload.
        command(4) = 0
        command(5) = 0

        Dim i, j As Integer

        If (ecuOnline = True) Then

            ' The reply is read from a separate client, so whatever datagram arrives next is taken
            ' as the answer; only its length is checked below.
            sendingUdpClient.Send(command, command.Length)

            Try
                ' Receive fills myIpEndPoint with the sender of the datagram; any exception, such
                ' as a receive timeout, is swallowed and replaced by the one-byte buffer.
                receiveBuffer = receivingUdpClient.Receive(myIpEndPoint)
            Catch
                receiveBuffer = dummy
            End Try

            index = 5
            ' Any other length, including the one-byte failure buffer, leaves engineData untouched
            ' and the result False.
            If receiveBuffer.Length = 60 Then
                myResult = True

                engineData.digitalInputFuelCompEnable = receiveBuffer(index)
                engineData.digitalInputFuelCompFilter = receiveBuffer(index + 1)
                engineData.digitalInputFuelCompInvertFlag = receiveBuffer(index + 2)
                pointer = index + 3
                For i = 0 To 6
                    engineData.digitalInputFuelComp(i) = SignedIntConversion(receiveBuffer(pointer), receiveBuffer(pointer + 1))
                    pointer = pointer + 2
                Next

                ' pointer is now 22, the first byte of the ignition block: 5 plus 3 flag bytes
                ' plus 7 times 2 value bytes.
                index = pointer

                engineData.digitalInputIgnCompEnable = receiveBuffer(index)
                engineData.digitalInputIgnCompFilter = receiveBuffer(index + 1)
                engineData.digitalInputIgnCompInvertFlag = receiveBuffer(index + 2)
                pointer = index + 3
                For j = 0 To 6
                    engineData.digitalInputIgnComp(j) = SignedIntConversion(receiveBuffer(pointer), receiveBuffer(pointer + 1))
                    pointer = pointer + 2
                Next
            End If
        End If
        ReadDigitalInputComp = myResult
    End Function
#End Region



#Region "ETC"

    ''' <summary>
    ''' Sends the 'PE6|' command with no payload through SendUdpData and returns what CheckForOK
    ''' makes of the reply; offline it returns False without sending.
    ''' </summary>
    Public Function primeEngine() As Boolean

        Dim command() As Byte
        Dim receiveBuffer As Byte()

        Dim myResult As Boolean

        ReDim command(5)

        myResult = False

        command(0) = Asc("P")
        command(1) = Asc("E")
        command(2) = Asc("6")
        command(3) = Asc("|") '124
        command(4) = 0
        command(5) = 0

        If (frmGlobal.ecuOnline = True) Then

            receiveBuffer = SendUdpData(command, -1)
            myResult = CheckForOK(receiveBuffer)

        End If

        primeEngine = myResult

    End Function
    ''' <summary>
    ''' Queries for the ETC with command byte 200 and records, from a 16-byte reply, whether it was
    ''' found and whether it is in boot-load mode. Byte 15 must be 170 before byte 3 is trusted as
    ''' the processor mode. Mode 1 means found in boot-load mode, mode 2 means found and running
    ''' with its version in bytes 4 to 7, and 255 or 99 mean not found. Any other mode leaves both
    ''' flags as they were. The return value only says that a 16-byte reply arrived, so callers read
    ''' etcFoundFlag to learn whether the ETC was found.
    ''' </summary>
    Public Function findTheEtc() As Boolean

        Dim command() As Byte
        Dim receiveBuffer As Byte()
        Dim dummy() As Byte
        Dim index As Integer

        Dim myResult As Boolean

        ReDim dummy(0)
        ReDim command(5)

        myResult = False

        command(0) = Asc("P")
        command(1) = Asc("E")
        command(2) = 200
        command(3) = Asc("|") '124
        command(4) = 0
        command(5) = 0

        If (frmGlobal.ecuOnline = True) Then

            sendingUdpClient.Send(command, command.Length)

            Try
                ' As in ReadDigitalInputComp, a failed receive becomes a one-byte buffer, which
                ' fails the length test.
                receiveBuffer = receivingUdpClient.Receive(myIpEndPoint)
            Catch
                receiveBuffer = dummy
            End Try

            index = 5

            If receiveBuffer.Length = 16 Then
                myResult = True

                ' A wrong check byte clears both flags even though the function still returns
                ' True.
                If (receiveBuffer(15) = 170) Then

                    ' etcProcessorMode keeps the raw byte, including values that no case below
                    ' handles.
                    etcProcessorMode = receiveBuffer(3)

                    Select Case etcProcessorMode

                        Case 1
                            etcFoundFlag = True
                            etcBootLoadModeFlag = True
                        Case 2
                            etcFoundFlag = True
                            etcBootLoadModeFlag = False

                            ' The version fields are refreshed only in mode 2; in the other modes
                            ' they keep their earlier values.
                            etcVersionMajor = receiveBuffer(4)
                            etcVersionMinor = receiveBuffer(5)
                            etcVersionBuild = receiveBuffer(6)
                            etcVersionBuildSub = receiveBuffer(7)

                        Case 255
                            etcFoundFlag = False
                            etcBootLoadModeFlag = False
                        Case 99
                            etcFoundFlag = False
                            etcBootLoadModeFlag = False

                    End Select

                Else

                    etcFoundFlag = False
                    etcBootLoadModeFlag = False

                End If
            End If
        End If
        findTheEtc = myResult
    End Function
    ''' <summary>
    ''' Wraps a one-byte ETC sub-command in a command-201 packet whose length bytes are 0 and 1, so
    ''' the payload length goes high byte first. Sub-command 106 is a status poll: its 16-byte reply
    ''' fills four realTimeData ETC fields from bytes 4 to 7. Every other sub-command is judged by
    ''' CheckForOK. Offline it returns False.
    ''' </summary>
    Public Function sendEtcCommand(ByVal command As Byte)

        Dim command_a(6) As Byte
        Dim receiveBuffer As Byte()
        Dim index As Integer
        Dim dummy() As Byte
        Dim myResult As Boolean

        ReDim dummy(0)
        myResult = False

        command_a(0) = Asc("P")
        command_a(1) = Asc("E")
        command_a(2) = 201
        command_a(3) = Asc("|") '124
        command_a(4) = 0
        command_a(5) = 1
        command_a(6) = command

        If (ecuOnline = True) Then

            ' The timeout is set on receivingUdpClient before the exchange and stays in force for
            ' later receives on that client too.
            receivingUdpClient.Client.ReceiveTimeout = ethernetTimeOutValue

            receiveBuffer = SendUdpData(command_a, -1)
            Select Case command

                Case 106 'GOT RESPONSE
                    index = 5
                    ' A reply of any other length leaves the status fields unchanged and returns
                    ' False.
                    If receiveBuffer.Length = 16 Then
                        myResult = True

                        realTimeData.etcStatus = receiveBuffer(4)
                        realTimeData.etcStatusFlash = receiveBuffer(5)
                        realTimeData.etcStatusCounter = receiveBuffer(6)
                        realTimeData.etcOnlineFlag = receiveBuffer(7)
                    End If

                Case Else 'DONT CARE
                    myResult = CheckForOK(receiveBuffer)


            End Select

        End If

        sendEtcCommand = myResult
    End Function

    ''' <summary>
    ''' Sends one flash block of bytesLen bytes to the ETC.
    ''' </summary>
    Public Function sendEtcWriteFlash(ByVal buffer() As Byte, ByVal bytesLen As UShort) As Boolean


        Dim UDPPacket As UShort
        Dim command_a() As Byte
        Dim receiveBuffer As Byte()
        Dim i As Integer
        Dim myResult As Boolean

        myResult = False

        If (ecuOnline = True) Then
            ' The data is marked as changed before the block is sent, whether or not the send
            ' succeeds.
            frmGlobal.dataChangedFlag = True
            UDPPacket = bytesLen
            ' The upper bound of UDPPacket + 6 gives UDPPacket + 7 bytes. The header takes 0 to 5,
            ' the payload follows, and the last byte stays 0.
            ReDim command_a(UDPPacket + 6)

            command_a(0) = Asc("P")
            command_a(1) = Asc("E")
            command_a(2) = 202
            command_a(3) = Asc("|") '124
            ' The payload length goes in bytes 4 and 5, split by HighByteUI then LowByteUI. For
            ' example, a bytesLen of 4 gives an 11-byte packet with the payload at 6 to 9 and byte
            ' 10 left at 0.
            command_a(4) = HighByteUI(UDPPacket)
            command_a(5) = LowByteUI(UDPPacket)

            ' A buffer shorter than bytesLen throws here.
            For i = 0 To UDPPacket - 1
                command_a(6 + i) = buffer(i)
            Next

            receiveBuffer = SendUdpData(command_a, -1)
            ' The first reply byte is converted to Boolean, so zero gives False and any other
            ' value gives True; CheckForOK is not used here.
            myResult = receiveBuffer(0)

        Else

            ' Offline nothing is sent and the block is reported as written.
            myResult = True

        End If

        sendEtcWriteFlash = myResult

    End Function

    ''' <summary>
    ''' Sends one numbered group of ETC settings from engineData in a '^' packet with a fixed 8-byte
    ''' payload. The group index sits at byte 6 and seven data bytes follow at 7 to 13. With
    ''' UDPPacket at 8, the array holds 15 bytes, so byte 14 is never set and goes out as 0.
    ''' Two-byte values are split by HighByteSI then LowbyteSI, and the other values take one byte
    ''' each. The reply is judged by CheckForOK. Offline it sends nothing and returns True.
    ''' </summary>
    Public Function WriteEtc(ByVal index As Byte) As Boolean

        Dim UDPPacket As UShort
        Dim command_a() As Byte
        Dim receiveBuffer As Byte()
        Dim i As Integer
        Dim myResult As Boolean

        If (ecuOnline = True) Then
            ' Only the online path marks the data as changed.
            frmGlobal.dataChangedFlag = True
            UDPPacket = 8
            ' ReDim gives a fresh zero-filled array, so any byte that a case does not assign is
            ' sent as 0.
            ReDim command_a(UDPPacket + 6)

            command_a(0) = Asc("P")
            command_a(1) = Asc("E")
            command_a(2) = Asc("^")
            command_a(3) = Asc("|") '124
            command_a(4) = HighByteUI(UDPPacket)
            command_a(5) = LowByteUI(UDPPacket)
            i = 6
            command_a(i) = index

            Select Case index

                Case 0
                    command_a(i + 1) = engineData.etcEnable(0)
                    command_a(i + 2) = engineData.etcEnable(1)
                    command_a(i + 3) = engineData.etcMode
                    command_a(i + 4) = HighByteSI(engineData.etcOpenLoopVoltage(0))
                    command_a(i + 5) = LowbyteSI(engineData.etcOpenLoopVoltage(0))
                    command_a(i + 6) = HighByteSI(engineData.etcOpenLoopVoltage(1))
                    command_a(i + 7) = LowbyteSI(engineData.etcOpenLoopVoltage(1))


                Case 1
                    command_a(i + 1) = HighByteSI(engineData.etcGainP(0))
                    command_a(i + 2) = LowbyteSI(engineData.etcGainP(0))
                    command_a(i + 3) = HighByteSI(engineData.etcGainI(0))
                    command_a(i + 4) = LowbyteSI(engineData.etcGainI(0))
                    command_a(i + 5) = 0
                    command_a(i + 6) = 0
                    command_a(i + 7) = 0

                Case 20
                    command_a(i + 1) = HighByteSI(engineData.etcGainP(1))
                    command_a(i + 2) = LowbyteSI(engineData.etcGainP(1))
                    command_a(i + 3) = HighByteSI(engineData.etcGainI(1))
                    command_a(i + 4) = LowbyteSI(engineData.etcGainI(1))
                    command_a(i + 5) = 0
                    command_a(i + 6) = 0
                    command_a(i + 7) = 0

                ' Groups 2 to 9 come in pairs for entries 0 to 3. The even index sends the type
                ' and the 0% and 100% values, and the odd index sends the filter type and the high
                ' and low range.
                Case 2
                    command_a(i + 1) = engineData.etcTpsType(0)
                    command_a(i + 2) = HighByteSI(engineData.etcTps0Percent(0))
                    command_a(i + 3) = LowbyteSI(engineData.etcTps0Percent(0))
                    command_a(i + 4) = HighByteSI(engineData.etcTps100Percent(0))
                    command_a(i + 5) = LowbyteSI(engineData.etcTps100Percent(0))
                    command_a(i + 6) = 0
                    command_a(i + 7) = 0

                Case 3
                    command_a(i + 1) = engineData.etcTpsFilterType(0)
                    command_a(i + 2) = HighByteSI(engineData.etcTpsHighRange(0))
                    command_a(i + 3) = LowbyteSI(engineData.etcTpsHighRange(0))
                    command_a(i + 4) = HighByteSI(engineData.etcTpsLowRange(0))
                    command_a(i + 5) = LowbyteSI(engineData.etcTpsLowRange(0))
                    command_a(i + 6) = 0
                    command_a(i + 7) = 0

                Case 4
                    command_a(i + 1) = engineData.etcTpsType(1)
                    command_a(i + 2) = HighByteSI(engineData.etcTps0Percent(1))
                    command_a(i + 3) = LowbyteSI(engineData.etcTps0Percent(1))
                    command_a(i + 4) = HighByteSI(engineData.etcTps100Percent(1))
                    command_a(i + 5) = LowbyteSI(engineData.etcTps100Percent(1))
                    command_a(i + 6) = 0
                    command_a(i + 7) = 0

                Case 5
                    command_a(i + 1) = engineData.etcTpsFilterType(1)
                    command_a(i + 2) = HighByteSI(engineData.etcTpsHighRange(1))
                    command_a(i + 3) = LowbyteSI(engineData.etcTpsHighRange(1))
                    command_a(i + 4) = HighByteSI(engineData.etcTpsLowRange(1))
                    command_a(i + 5) = LowbyteSI(engineData.etcTpsLowRange(1))
                    command_a(i + 6) = 0
                    command_a(i + 7) = 0

                Case 6
                    command_a(i + 1) = engineData.etcTpsType(2)
                    command_a(i + 2) = HighByteSI(engineData.etcTps0Percent(2))
                    command_a(i + 3) = LowbyteSI(engineData.etcTps0Percent(2))
                    command_a(i + 4) = HighByteSI(engineData.etcTps100Percent(2))
                    command_a(i + 5) = LowbyteSI(engineData.etcTps100Percent(2))
                    command_a(i + 6) = 0
                    command_a(i + 7) = 0

                Case 7
                    command_a(i + 1) = engineData.etcTpsFilterType(2)
                    command_a(i + 2) = HighByteSI(engineData.etcTpsHighRange(2))
                    command_a(i + 3) = LowbyteSI(engineData.etcTpsHighRange(2))
                    command_a(i + 4) = HighByteSI(engineData.etcTpsLowRange(2))
                    command_a(i + 5) = LowbyteSI(engineData.etcTpsLowRange(2))
                    command_a(i + 6) = 0
                    command_a(i + 7) = 0

                Case 8
                    command_a(i + 1) = engineData.etcTpsType(3)
                    command_a(i + 2) = HighByteSI(engineData.etcTps0Percent(3))
                    command_a(i + 3) = LowbyteSI(engineData.etcTps0Percent(3))
                    command_a(i + 4) = HighByteSI(engineData.etcTps100Percent(3))
                    command_a(i + 5) = LowbyteSI(engineData.etcTps100Percent(3))
                    command_a(i + 6) = 0
                    command_a(i + 7) = 0

                Case 9
                    command_a(i + 1) = engineData.etcTpsFilterType(3)
                    command_a(i + 2) = HighByteSI(engineData.etcTpsHighRange(3))
                    command_a(i + 3) = LowbyteSI(engineData.etcTpsHighRange(3))
                    command_a(i + 4) = HighByteSI(engineData.etcTpsLowRange(3))
                    command_a(i + 5) = LowbyteSI(engineData.etcTpsLowRange(3))
                    command_a(i + 6) = 0
                    command_a(i + 7) = 0

                ' Groups 10 to 13 repeat the same even and odd pairing for the PPS entries 0 and
                ' 1.
                Case 10
                    command_a(i + 1) = engineData.etcPpsType(0)
                    command_a(i + 2) = HighByteSI(engineData.etcPps0Percent(0))
                    command_a(i + 3) = LowbyteSI(engineData.etcPps0Percent(0))
                    command_a(i + 4) = HighByteSI(engineData.etcPps100Percent(0))
                    command_a(i + 5) = LowbyteSI(engineData.etcPps100Percent(0))
                    command_a(i + 6) = 0
                    command_a(i + 7) = 0

                Case 11
                    command_a(i + 1) = engineData.etcPpsFilterType(0)
                    command_a(i + 2) = HighByteSI(engineData.etcPpsHighRange(0))
                    command_a(i + 3) = LowbyteSI(engineData.etcPpsHighRange(0))
                    command_a(i + 4) = HighByteSI(engineData.etcPpsLowRange(0))
                    command_a(i + 5) = LowbyteSI(engineData.etcPpsLowRange(0))
                    command_a(i + 6) = 0
                    command_a(i + 7) = 0

                Case 12
                    command_a(i + 1) = engineData.etcPpsType(1)
                    command_a(i + 2) = HighByteSI(engineData.etcPps0Percent(1))
                    command_a(i + 3) = LowbyteSI(engineData.etcPps0Percent(1))
                    command_a(i + 4) = HighByteSI(engineData.etcPps100Percent(1))
                    command_a(i + 5) = LowbyteSI(engineData.etcPps100Percent(1))
                    command_a(i + 6) = 0
                    command_a(i + 7) = 0

                Case 13
                    command_a(i + 1) = engineData.etcPpsFilterType(1)
                    command_a(i + 2) = HighByteSI(engineData.etcPpsHighRange(1))
                    command_a(i + 3) = LowbyteSI(engineData.etcPpsHighRange(1))
                    command_a(i + 4) = HighByteSI(engineData.etcPpsLowRange(1))
                    command_a(i + 5) = LowbyteSI(engineData.etcPpsLowRange(1))
                    command_a(i + 6) = 0
                    command_a(i + 7) = 0

                ' Groups 14 and 15 send the eleven PPS setpoints, one byte each: entries 0 to 6,
                ' then 7 to 10 with the last three data bytes of group 15 left at zero.
                Case 14
                    command_a(i + 1) = engineData.etcPpsSetpointArray(0)
                    command_a(i + 2) = engineData.etcPpsSetpointArray(1)
                    command_a(i + 3) = engineData.etcPpsSetpointArray(2)
                    command_a(i + 4) = engineData.etcPpsSetpointArray(3)
                    command_a(i + 5) = engineData.etcPpsSetpointArray(4)
                    command_a(i + 6) = engineData.etcPpsSetpointArray(5)
                    command_a(i + 7) = engineData.etcPpsSetpointArray(6)

                Case 15

                    command_a(i + 1) = engineData.etcPpsSetpointArray(7)
                    command_a(i + 2) = engineData.etcPpsSetpointArray(8)
                    command_a(i + 3) = engineData.etcPpsSetpointArray(9)
                    command_a(i + 4) = engineData.etcPpsSetpointArray(10)
                    command_a(i + 5) = 0
                    command_a(i + 6) = 0
                    command_a(i + 7) = 0

                Case 16

                    ' Groups 16 and 17, and likewise 18 and 19, split the primary and secondary
                    ' TPS setpoint tables the same seven-then-four way.
                    command_a(i + 1) = engineData.etcTpsPrimarySetpointArray(0)
                    command_a(i + 2) = engineData.etcTpsPrimarySetpointArray(1)
                    command_a(i + 3) = engineData.etcTpsPrimarySetpointArray(2)
                    command_a(i + 4) = engineData.etcTpsPrimarySetpointArray(3)
                    command_a(i + 5) = engineData.etcTpsPrimarySetpointArray(4)
                    command_a(i + 6) = engineData.etcTpsPrimarySetpointArray(5)
                    command_a(i + 7) = engineData.etcTpsPrimarySetpointArray(6)

                Case 17

                    command_a(i + 1) = engineData.etcTpsPrimarySetpointArray(7)
                    command_a(i + 2) = engineData.etcTpsPrimarySetpointArray(8)
                    command_a(i + 3) = engineData.etcTpsPrimarySetpointArray(9)
                    command_a(i + 4) = engineData.etcTpsPrimarySetpointArray(10)
                    command_a(i + 5) = 0
                    command_a(i + 6) = 0
                    command_a(i + 7) = 0

                Case 18

                    command_a(i + 1) = engineData.etcTpsSecondarySetpointArray(0)
                    command_a(i + 2) = engineData.etcTpsSecondarySetpointArray(1)
                    command_a(i + 3) = engineData.etcTpsSecondarySetpointArray(2)
                    command_a(i + 4) = engineData.etcTpsSecondarySetpointArray(3)
                    command_a(i + 5) = engineData.etcTpsSecondarySetpointArray(4)
                    command_a(i + 6) = engineData.etcTpsSecondarySetpointArray(5)
                    command_a(i + 7) = engineData.etcTpsSecondarySetpointArray(6)

                Case 19

                    command_a(i + 1) = engineData.etcTpsSecondarySetpointArray(7)
                    command_a(i + 2) = engineData.etcTpsSecondarySetpointArray(8)
                    command_a(i + 3) = engineData.etcTpsSecondarySetpointArray(9)
                    command_a(i + 4) = engineData.etcTpsSecondarySetpointArray(10)
                    command_a(i + 5) = 0
                    command_a(i + 6) = 0
                    command_a(i + 7) = 0

                ' Groups 30 to 33 carry only the index. Byte 7 is never assigned and stays 0 from
                ' the ReDim, so the whole data area is zero.
                Case 30
                    command_a(i + 2) = 0
                    command_a(i + 3) = 0
                    command_a(i + 4) = 0
                    command_a(i + 5) = 0
                    command_a(i + 6) = 0
                    command_a(i + 7) = 0

                Case 31
                    command_a(i + 2) = 0
                    command_a(i + 3) = 0
                    command_a(i + 4) = 0
                    command_a(i + 5) = 0
                    command_a(i + 6) = 0
                    command_a(i + 7) = 0

                Case 32
                    command_a(i + 2) = 0
                    command_a(i + 3) = 0
                    command_a(i + 4) = 0
                    command_a(i + 5) = 0
                    command_a(i + 6) = 0
                    command_a(i + 7) = 0

                Case 33
                    command_a(i + 2) = 0
                    command_a(i + 3) = 0
                    command_a(i + 4) = 0
                    command_a(i + 5) = 0
                    command_a(i + 6) = 0
                    command_a(i + 7) = 0

                Case Else
                    ' An unknown index is shown to the user, but the packet is still sent with
                    ' zero data bytes after the index.
                    MsgBox("writeEtc: unknown index " & index)
                    command_a(i + 2) = 0
                    command_a(i + 3) = 0
                    command_a(i + 4) = 0
                    command_a(i + 5) = 0
                    command_a(i + 6) = 0
                    command_a(i + 7) = 0


            End Select

            ' Unlike sendEtcWriteFlash, this reply is judged by CheckForOK.
            receiveBuffer = SendUdpData(command_a, -1)
            myResult = CheckForOK(receiveBuffer)

        Else

            myResult = True

        End If

        WriteEtc = myResult

    End Function


#End Region



End Module
