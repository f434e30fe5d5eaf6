' Requests engine controller data over UDP and unpacks the replies. Each function builds a short
' command packet, sends it through sendingUdpClient, then blocks on receivingUdpClient.Receive for
' one reply datagram. ReadEtc and ReadEtcRealTime act only while ecuOnline is set and accept a
' reply only at one exact length, copying fields into the shared engineData or realTimeData
' structures. ReadDiagnostic instead formats its reply as text for a message box. A failed receive
' is replaced by a one-byte array so the length tests reject it, and because each call pairs one
' send with the next datagram received, the reply is whatever arrives after that request on the
' shared sockets.
Option Strict Off
Option Explicit On

Imports System.Net
Imports System.Net.Sockets

Partial Module frmEthernet

    '---------------------------------------------------------------------------------------
    '   Ethernet Global Variables
    '---------------------------------------------------------------------------------------

    '---------------------------------------------------------------------------------------
    '   ETC
    '---------------------------------------------------------------------------------------
    Function ReadEtc(ByVal index As Byte) As Boolean
        ' One-byte placeholder used when Receive fails, so the exact 600-byte check below rejects
        ' it instead of tempArray being left unassigned.
        Dim byteArray(0) As Byte
        ' Seven-byte request: a fixed four-byte header, two fixed bytes, then the caller's index
        ' in the last byte.
        Dim commandBytes(6) As Byte
        Dim tempArray() As Byte
        Dim retVal As Boolean = False

        commandBytes(0) = 80
        commandBytes(1) = 69
        commandBytes(2) = 79
        commandBytes(3) = 124
        commandBytes(4) = 0
        commandBytes(5) = 1
        ' The index selects which block the controller returns; only index 0 is parsed below.
        commandBytes(6) = index

        ' Nothing is sent while the ECU is offline, so the function returns False without touching
        ' engineData.
        If ecuOnline = True Then
            sendingUdpClient.Send(commandBytes, commandBytes.Length)

            ' Receive blocks until a datagram arrives or the socket's receive timeout expires; any
            ' exception, including a timeout, is absorbed here.
            Try
                ' tempArray contains the data returned to us by the ECU
                tempArray = receivingUdpClient.Receive(myIpEndPoint)
            Catch
                tempArray = byteArray
            End Try

            ' Only a reply of exactly 600 bytes is used; shorter, longer or failed replies leave
            ' engineData unchanged and return False.
            If tempArray.Length = 600 Then
                ' retVal is set before the index is examined, so an index other than 0 shows a
                ' message and still returns True.
                retVal = True
                Select Case index
                    Case 0
                        ' The reply is read as 8-byte blocks where ptr marks a block start and
                        ' fields sit at ptr+1 to ptr+7; starting at 6, the enable flags are bytes
                        ' 7 and 8 and the mode is byte 9.
                        Dim ptr As Integer = 6

                        engineData.etcEnable(0) = tempArray(ptr + 1)
                        engineData.etcEnable(1) = tempArray(ptr + 2)

                        engineData.etcMode = tempArray(ptr + 3)

                        ' Two advances move ptr from 6 to 22, passing over one whole block that is
                        ' not read.
                        ptr += 8
                        ptr += 8
                        ' Each sensor channel uses two blocks. This one holds the type byte and
                        ' the 0% and 100% values, each built from two consecutive bytes by
                        ' SignedIntConversion; for channel 0 these are byte 23, bytes 24-25 and
                        ' bytes 26-27.
                        engineData.etcTpsType(0) = tempArray(ptr + 1)
                        engineData.etcTps0Percent(0) = SignedIntConversion(tempArray(ptr + 2), tempArray(ptr + 3))
                        engineData.etcTps100Percent(0) = SignedIntConversion(tempArray(ptr + 4), tempArray(ptr + 5))

                        ptr += 8
                        ' The channel's second block holds filter type and high/low range, at byte
                        ' 31, bytes 32-33 and bytes 34-35 for channel 0.
                        engineData.etcTpsFilterType(0) = tempArray(ptr + 1)
                        engineData.etcTpsHighRange(0) = SignedIntConversion(tempArray(ptr + 2), tempArray(ptr + 3))
                        engineData.etcTpsLowRange(0) = SignedIntConversion(tempArray(ptr + 4), tempArray(ptr + 5))

                        ptr += 8
                        ' Channels 1 to 3 repeat the same two-block pattern, each 16 bytes after
                        ' the previous one.
                        engineData.etcTpsType(1) = tempArray(ptr + 1)
                        engineData.etcTps0Percent(1) = SignedIntConversion(tempArray(ptr + 2), tempArray(ptr + 3))
                        engineData.etcTps100Percent(1) = SignedIntConversion(tempArray(ptr + 4), tempArray(ptr + 5))

                        ptr += 8
                        engineData.etcTpsFilterType(1) = tempArray(ptr + 1)
                        engineData.etcTpsHighRange(1) = SignedIntConversion(tempArray(ptr + 2), tempArray(ptr + 3))
                        engineData.etcTpsLowRange(1) = SignedIntConversion(tempArray(ptr + 4), tempArray(ptr + 5))

                        ptr += 8
                        engineData.etcTpsType(2) = tempArray(ptr + 1)
                        engineData.etcTps0Percent(2) = SignedIntConversion(tempArray(ptr + 2), tempArray(ptr + 3))
                        engineData.etcTps100Percent(2) = SignedIntConversion(tempArray(ptr + 4), tempArray(ptr + 5))

                        ptr += 8
                        engineData.etcTpsFilterType(2) = tempArray(ptr + 1)
                        engineData.etcTpsHighRange(2) = SignedIntConversion(tempArray(ptr + 2), tempArray(ptr + 3))
                        engineData.etcTpsLowRange(2) = SignedIntConversion(tempArray(ptr + 4), tempArray(ptr + 5))

                        ptr += 8
                        engineData.etcTpsType(3) = tempArray(ptr + 1)
                        engineData.etcTps0Percent(3) = SignedIntConversion(tempArray(ptr + 2), tempArray(ptr + 3))
                        engineData.etcTps100Percent(3) = SignedIntConversion(tempArray(ptr + 4), tempArray(ptr + 5))

                        ptr += 8
                        engineData.etcTpsFilterType(3) = tempArray(ptr + 1)
                        engineData.etcTpsHighRange(3) = SignedIntConversion(tempArray(ptr + 2), tempArray(ptr + 3))
                        engineData.etcTpsLowRange(3) = SignedIntConversion(tempArray(ptr + 4), tempArray(ptr + 5))

                        ptr += 8
                        ' The two pedal sensor channels follow the four throttle channels with the
                        ' same layout, starting at block offset 86.
                        engineData.etcPpsType(0) = tempArray(ptr + 1)
                        engineData.etcPps0Percent(0) = SignedIntConversion(tempArray(ptr + 2), tempArray(ptr + 3))
                        engineData.etcPps100Percent(0) = SignedIntConversion(tempArray(ptr + 4), tempArray(ptr + 5))

                        ptr += 8
                        engineData.etcPpsFilterType(0) = tempArray(ptr + 1)
                        engineData.etcPpsHighRange(0) = SignedIntConversion(tempArray(ptr + 2), tempArray(ptr + 3))
                        engineData.etcPpsLowRange(0) = SignedIntConversion(tempArray(ptr + 4), tempArray(ptr + 5))

                        ptr += 8
                        engineData.etcPpsType(1) = tempArray(ptr + 1)
                        engineData.etcPps0Percent(1) = SignedIntConversion(tempArray(ptr + 2), tempArray(ptr + 3))
                        engineData.etcPps100Percent(1) = SignedIntConversion(tempArray(ptr + 4), tempArray(ptr + 5))

                        ptr += 8
                        engineData.etcPpsFilterType(1) = tempArray(ptr + 1)
                        engineData.etcPpsHighRange(1) = SignedIntConversion(tempArray(ptr + 2), tempArray(ptr + 3))
                        engineData.etcPpsLowRange(1) = SignedIntConversion(tempArray(ptr + 4), tempArray(ptr + 5))

                        ptr += 8
                        ' Each 11-entry setpoint table spans two blocks: seven single bytes at
                        ' ptr+1 to ptr+7, then four more at the start of the next block. Here the
                        ' pedal table reads bytes 119-125, then 127-130.
                        engineData.etcPpsSetpointArray(0) = tempArray(ptr + 1)
                        engineData.etcPpsSetpointArray(1) = tempArray(ptr + 2)
                        engineData.etcPpsSetpointArray(2) = tempArray(ptr + 3)
                        engineData.etcPpsSetpointArray(3) = tempArray(ptr + 4)
                        engineData.etcPpsSetpointArray(4) = tempArray(ptr + 5)
                        engineData.etcPpsSetpointArray(5) = tempArray(ptr + 6)
                        engineData.etcPpsSetpointArray(6) = tempArray(ptr + 7)

                        ptr += 8
                        engineData.etcPpsSetpointArray(7) = tempArray(ptr + 1)
                        engineData.etcPpsSetpointArray(8) = tempArray(ptr + 2)
                        engineData.etcPpsSetpointArray(9) = tempArray(ptr + 3)
                        engineData.etcPpsSetpointArray(10) = tempArray(ptr + 4)

                        ptr += 8
                        ' The primary table starts at offset 134, reading bytes 135-141 and then
                        ' 143-146.
                        engineData.etcTpsPrimarySetpointArray(0) = tempArray(ptr + 1)
                        engineData.etcTpsPrimarySetpointArray(1) = tempArray(ptr + 2)
                        engineData.etcTpsPrimarySetpointArray(2) = tempArray(ptr + 3)
                        engineData.etcTpsPrimarySetpointArray(3) = tempArray(ptr + 4)
                        engineData.etcTpsPrimarySetpointArray(4) = tempArray(ptr + 5)
                        engineData.etcTpsPrimarySetpointArray(5) = tempArray(ptr + 6)
                        engineData.etcTpsPrimarySetpointArray(6) = tempArray(ptr + 7)

                        ptr += 8
                        engineData.etcTpsPrimarySetpointArray(7) = tempArray(ptr + 1)
                        engineData.etcTpsPrimarySetpointArray(8) = tempArray(ptr + 2)
                        engineData.etcTpsPrimarySetpointArray(9) = tempArray(ptr + 3)
                        engineData.etcTpsPrimarySetpointArray(10) = tempArray(ptr + 4)

                        ptr += 8
                        ' The secondary table follows at offset 150 with the same seven-plus-four
                        ' split.
                        engineData.etcTpsSecondarySetpointArray(0) = tempArray(ptr + 1)
                        engineData.etcTpsSecondarySetpointArray(1) = tempArray(ptr + 2)
                        engineData.etcTpsSecondarySetpointArray(2) = tempArray(ptr + 3)
                        engineData.etcTpsSecondarySetpointArray(3) = tempArray(ptr + 4)
                        engineData.etcTpsSecondarySetpointArray(4) = tempArray(ptr + 5)
                        engineData.etcTpsSecondarySetpointArray(5) = tempArray(ptr + 6)
                        engineData.etcTpsSecondarySetpointArray(6) = tempArray(ptr + 7)

                        ptr += 8
                        engineData.etcTpsSecondarySetpointArray(7) = tempArray(ptr + 1)
                        engineData.etcTpsSecondarySetpointArray(8) = tempArray(ptr + 2)
                        engineData.etcTpsSecondarySetpointArray(9) = tempArray(ptr + 3)
                        engineData.etcTpsSecondarySetpointArray(10) = tempArray(ptr + 4)

                        ptr += 8
                        ' The final block at offset 166 is not stored; its bytes 172 and 173 are
                        ' only written to debug output in hex.
                        Debug.Print("readEtc: index=20  " + hex1(tempArray(ptr + 6)) + " " + hex1(tempArray(ptr + 7)))

                    Case Else
                        ' Other indexes are not parsed, and the user is told the index was not
                        ' recognised.
                        MsgBox("readEtc Unknown index " & index)
                End Select
            End If
        End If

        Return retVal
    End Function

    '---------------------------------------------------------------------------------------
    '   ETC REAL TIME
    '---------------------------------------------------------------------------------------
    Function ReadEtcRealTime() As Boolean
        ' Placeholder for a failed receive, rejected by the 100-byte length check below.
        Dim byteArray(0) As Byte
        ' Six-byte request that shares bytes 0, 1 and 3 with the ETC request and differs in byte
        ' 2; it has no index byte, and the last two bytes are zero.
        Dim commandBytes(5) As Byte
        Dim tempArray() As Byte
        Dim retVal As Boolean = False

        commandBytes(0) = 80
        commandBytes(1) = 69
        commandBytes(2) = 203
        commandBytes(3) = 124
        commandBytes(4) = 0
        commandBytes(5) = 0

        ' As in ReadEtc, nothing is sent while the ECU is offline and False is returned.
        If ecuOnline = True Then
            sendingUdpClient.Send(commandBytes, commandBytes.Length)

            Try
                ' tempArray contains the data returned to us by the ECU
                tempArray = receivingUdpClient.Receive(myIpEndPoint)
            Catch
                tempArray = byteArray
            End Try

            ' Real-time fields start at offset 3.
            Dim ptr As Integer = 3

            ' Only an exact 100-byte reply updates realTimeData; anything else returns False and
            ' keeps the previous values.
            If tempArray.Length = 100 Then
                retVal = True

                ' Seven single-byte status fields occupy bytes 3 to 9.
                realTimeData.etcSystemStatus = tempArray(ptr)
                realTimeData.etcPpsSensorStatus = tempArray(ptr + 1)

                realTimeData.etcTps1SensorStatus = tempArray(ptr + 2)
                realTimeData.etcTps2SensorStatus = tempArray(ptr + 3)

                realTimeData.etcPpsConfigStatus = tempArray(ptr + 4)
                realTimeData.etcTps1ConfigStatus = tempArray(ptr + 5)
                realTimeData.etcTps2ConfigStatus = tempArray(ptr + 6)

                ' Each sensor then has a voltage and a percent value, two bytes apiece, starting
                ' at bytes 10-11. The raw value from SignedIntConversion is passed through the
                ' matching conversion helper.
                realTimeData.etcA1TpsUnits = EcuUnitsToVolts(SignedIntConversion(tempArray(ptr + 7), tempArray(ptr + 8)))
                realTimeData.etcA1TpsPercent = EcuUnitsToPercent(SignedIntConversion(tempArray(ptr + 9), tempArray(ptr + 10)))

                realTimeData.etcB1TpsUnits = EcuUnitsToVolts(SignedIntConversion(tempArray(ptr + 11), tempArray(ptr + 12)))
                realTimeData.etcB1TpsPercent = SignedIntConversion(tempArray(ptr + 13), tempArray(ptr + 14)) / 10

                realTimeData.etcA2TpsUnits = EcuUnitsToVolts(SignedIntConversion(tempArray(ptr + 15), tempArray(ptr + 16)))
                realTimeData.etcA2TpsPercent = EcuUnitsToPercent(SignedIntConversion(tempArray(ptr + 17), tempArray(ptr + 18)))

                realTimeData.etcB2TpsUnits = EcuUnitsToVolts(SignedIntConversion(tempArray(ptr + 19), tempArray(ptr + 20)))
                realTimeData.etcB2TpsPercent = EcuUnitsToPercent(SignedIntConversion(tempArray(ptr + 21), tempArray(ptr + 22)))

                realTimeData.etcPpsAunits = EcuUnitsToVolts(SignedIntConversion(tempArray(ptr + 23), tempArray(ptr + 24)))
                realTimeData.etcPpsApercent = EcuUnitsToPercent(SignedIntConversion(tempArray(ptr + 25), tempArray(ptr + 26)))

                realTimeData.etcPpsBunits = EcuUnitsToVolts(SignedIntConversion(tempArray(ptr + 27), tempArray(ptr + 28)))
                realTimeData.etcPpsBpercent = EcuUnitsToPercent(SignedIntConversion(tempArray(ptr + 29), tempArray(ptr + 30)))

                ' Moves ptr to 34, the first byte after the eight sensor pairs that end at byte
                ' 33.
                ptr += 31

                ' Bytes 34 to 41 hold the combined pedal, throttle and desired-throttle percents.
                realTimeData.etcPpsPercent = EcuUnitsToPercent(SignedIntConversion(tempArray(ptr), tempArray(ptr + 1)))
                realTimeData.etc1TpsPercent = EcuUnitsToPercent(SignedIntConversion(tempArray(ptr + 2), tempArray(ptr + 3)))
                realTimeData.etc2TpsPercent = EcuUnitsToPercent(SignedIntConversion(tempArray(ptr + 4), tempArray(ptr + 5)))
                realTimeData.etc1TpsDesiredPercent = EcuUnitsToPercent(SignedIntConversion(tempArray(ptr + 6), tempArray(ptr + 7)))
                ' Control voltages arrive in hundredths, so a raw 1250 becomes 12.5.
                realTimeData.etc1ControlVoltage = SignedIntConversion(tempArray(ptr + 8), tempArray(ptr + 9)) / 100
                realTimeData.etc2ControlVoltage = SignedIntConversion(tempArray(ptr + 10), tempArray(ptr + 11)) / 100

                ' Single-byte frame value and two flags at bytes 46 to 48.
                realTimeData.etcRealTimeFrame = tempArray(ptr + 12)
                realTimeData.etcPriSecPedalFlag = tempArray(ptr + 13)
                realTimeData.etcOnlineFlag = tempArray(ptr + 14)
                realTimeData.etc2TpsDesiredPercent = EcuUnitsToPercent(SignedIntConversion(tempArray(ptr + 15), tempArray(ptr + 16)))
                ' Battery voltage, also in hundredths, is the last field read, at bytes 51-52; the
                ' rest of the 100 bytes is ignored.
                realTimeData.etcBattery = SignedIntConversion(tempArray(ptr + 17), tempArray(ptr + 18)) / 100
            End If
        End If

        Return retVal
    End Function

    '---------------------------------------------------------------------------------------
    '   DIAGNOSTIC
    '---------------------------------------------------------------------------------------
    Function ReadDiagnostic() As Boolean
        ' Placeholder used when the receive throws.
        Dim byteArray(0) As Byte
        ' Five-byte request with no index byte.
        Dim commandBytes(4) As Byte
        Dim tempArray() As Byte
        Dim retVal As Boolean = False

        commandBytes(0) = 80
        commandBytes(1) = 69
        commandBytes(2) = 132
        commandBytes(3) = 123
        commandBytes(4) = 0

        ' Unlike the other readers, this one does not check ecuOnline. It calls clearInputBuffer
        ' and applies the current ethernetTimeOutValue, in milliseconds, as the socket receive
        ' timeout before sending, so that timeout is in force for the blocking Receive below.
        clearInputBuffer()
        receivingUdpClient.Client.ReceiveTimeout = ethernetTimeOutValue
        sendingUdpClient.Send(commandBytes, commandBytes.Length)

        Dim tempStr As String

        Try
            ' tempArray contains the data returned to us by the ECU
            tempArray = receivingUdpClient.Receive(myIpEndPoint)
            ' retVal records only that a datagram arrived; the fields below are read from fixed
            ' offsets 4 to 19.
            retVal = True
        Catch e As Exception
            tempArray = byteArray
            ' On a timeout or socket error, the exception text is shown and the function returns
            ' False without building a report.
            retVal = False
            MsgBox(e.Message)
        End Try

        ' Diagnostic fields start at offset 4.
        Dim ptr As Integer = 4

        If retVal = True Then
            tempStr = ""
            ' Each byte is shown in hex on its own line, and blank lines separate the groups.
            tempStr += "sfm: manuf " & hex1(tempArray(ptr)) & vbCrLf
            tempStr += "sfm: type  " & hex1(tempArray(ptr + 1)) & vbCrLf
            tempStr += "sfm: capacity  " & hex1(tempArray(ptr + 2)) & vbCrLf
            tempStr += "sfm: device  " & hex1(tempArray(ptr + 3)) & vbCrLf

            tempStr += "dataAcq: event  " & hex1(tempArray(ptr + 4)) & vbCrLf
            tempStr += "dataAcq: online " & hex1(tempArray(ptr + 5)) & vbCrLf
            tempStr += vbCrLf

            tempStr += "fram: density  " & hex1(tempArray(ptr + 6)) & vbCrLf
            tempStr += "fram: manuf  " & hex1(tempArray(ptr + 7)) & vbCrLf
            tempStr += "fram: valid  " & hex1(tempArray(ptr + 8)) & vbCrLf
            tempStr += vbCrLf

            ' Bytes 13 to 18 are joined with colons as six hex pairs.
            tempStr += "Mac: " & hex1(tempArray(ptr + 9)) & ":" & hex1(tempArray(ptr + 10)) & ":" & hex1(tempArray(ptr + 11)) & ":" & hex1(tempArray(ptr + 12)) & ":" & hex1(tempArray(ptr + 13)) & ":" & hex1(tempArray(ptr + 14)) & vbCrLf
            tempStr += vbCrLf

            ' Last field read, byte 19.
            tempStr += "P2 Ack Fail " & hex1(tempArray(ptr + 15))

            ' The report is shown through the main form's message box with only an Ok button.
            frmMain.myMsgBox(tempStr, myMsgBoxType.Ok)
        Else

        End If

        Return retVal
    End Function

    '-------------------------------------------------------------------------------------------------------------------------
    '-------------------------------------------------------------------------------------------------------------------------
    '-------------------------------------------------------------------------------------------------------------------------

End Module
