' Exchanges configuration data with the ECU over UDP and converts it between the editor's
' in-memory tables and the compact byte layouts the ECU expects. The colour markers of the fuel,
' ignition and desired-lambda tables are packed two bits per cell into engineData.extraArray,
' followed by the information string and the password. The packing uses encodeColorIndex and the
' unpacking uses decodeColorIndex. The Write functions frame a header plus a rectangular block of
' raw cells and send it through SendUdpData, which returns a one-byte zero array on timeout or
' when offline. CheckForOK then decides success from that reply, so every caller's length check
' fails cleanly on no answer.
Imports System.Net.Sockets
Imports System.Net
Imports System.String


Partial Module frmEthernet


    ''' <summary>
    ''' Set only by DecodeHello: the ECU's MAC as dotted decimal bytes, or "00.00.00.00.00.00" when
    ''' the hello reply is not usable.
    ''' </summary>
    Dim destMacAddress As String
    Dim destIpAddress As String

    'encodeExrtaArray
    'encode the three background parameter arrays into a single array for
    'efficient transmission to the ECU
    Public Sub encodeExtraArray()
        Dim k, index As Integer
        Dim maxRow, maxCol As Integer
        Dim i, j As Integer


        ' All three tables are walked with the fuel table's bounds, so the ignition and lambda
        ' colour arrays must be at least as large as the fuel one.
        maxRow = UBound(frmGlobal.arrayData.fuel.backgroundColor, 1)
        maxCol = UBound(frmGlobal.arrayData.fuel.backgroundColor, 2)
        index = 0

        i = 0
        ' Each 2x2 block becomes one byte, filled in row-major block order, so the byte for cell
        ' (i, j) lands at (i\2)*((maxCol\2)+1) + j\2, which is the same formula decodeExtraArray
        ' uses.
        While i <= maxRow
            j = 0
            While j <= maxCol
                Dim b As Byte = 0


                ' Bits 0-1 hold the top-left cell, bits 2-3 the cell below, bits 4-5 the cell to
                ' the right, and bits 6-7 the diagonal one. For indexes 1, 2, 0, 3 the byte is 1 +
                ' 8 + 0 + 192 = 201, and the maximum is 255, so the Byte never overflows.
                b = encodeColorIndex(frmGlobal.arrayData.fuel.backgroundColor(i, j), 1)
                ' On an odd-sized edge the missing neighbours are skipped, so their bit pairs stay
                ' 0.
                If i + 1 <= maxRow Then
                    b = b + (encodeColorIndex(frmGlobal.arrayData.fuel.backgroundColor(i + 1, j), 1) * 4)
                End If
                If j + 1 <= maxCol Then
                    b = b + (encodeColorIndex(frmGlobal.arrayData.fuel.backgroundColor(i, j + 1), 1) * 16)
                    If i + 1 <= maxRow Then
                        b = b + (encodeColorIndex(frmGlobal.arrayData.fuel.backgroundColor(i + 1, j + 1), 1) * 64)
                    End If
                End If

                frmGlobal.engineData.extraArray(index) = b
                index = index + 1
                j = j + 2
            End While
            i = i + 2
        End While

        Dim bb As Byte

        ' The ignition bytes continue at the index where the fuel bytes stopped, so the three
        ' tables sit back to back in extraArray.
        bb = encodeColorIndex(frmGlobal.arrayData.ignition.backgroundColor(0, 0), 2)
        i = 0
        While i <= maxRow
            j = 0
            While j <= maxCol
                bb = encodeColorIndex(frmGlobal.arrayData.ignition.backgroundColor(i, j), 2)
                If i + 1 <= maxRow Then
                    bb = bb + (encodeColorIndex(frmGlobal.arrayData.ignition.backgroundColor(i + 1, j), 2) * 4)
                End If
                If j + 1 <= maxCol Then
                    bb = bb + (encodeColorIndex(frmGlobal.arrayData.ignition.backgroundColor(i, j + 1), 2) * 16)
                    If i + 1 <= maxRow Then
                        bb = bb + (encodeColorIndex(frmGlobal.arrayData.ignition.backgroundColor(i + 1, j + 1), 2) * 64)
                    End If
                End If
                frmGlobal.engineData.extraArray(index) = bb
                index = index + 1
                j = j + 2
            End While
            i = i + 2
        End While

        i = 0
        While i <= maxRow
            j = 0
            While j <= maxCol
                Dim b As Byte = 0


                ' The desired-lambda table is packed the same way and follows the ignition bytes.
                b = encodeColorIndex(frmGlobal.arrayData.desiredLambda.backgroundColor(i, j), 3)
                If i + 1 <= maxRow Then
                    b = b + (encodeColorIndex(frmGlobal.arrayData.desiredLambda.backgroundColor(i + 1, j), 3) * 4)
                End If
                If j + 1 <= maxCol Then
                    b = b + (encodeColorIndex(frmGlobal.arrayData.desiredLambda.backgroundColor(i, j + 1), 3) * 16)
                    If i + 1 <= maxRow Then
                        b = b + (encodeColorIndex(frmGlobal.arrayData.desiredLambda.backgroundColor(i + 1, j + 1), 3) * 64)
                    End If
                End If
                frmGlobal.engineData.extraArray(index) = b
                index = index + 1
                j = j + 2
            End While
            i = i + 2

        End While

        'this leaves an empty byte at index == 506
        'fill in the information string

        index = 507
        ' The string is normalised before encoding, so the stored copy matches what is sent.
        ' Unicode here is UTF-16, two bytes per character.
        frmGlobal.arrayData.infoString = frmGlobal.ConvertToDisplayableString(frmGlobal.arrayData.infoString)
        frmGlobal.arrayData.infoStringArray = System.Text.Encoding.Unicode.GetBytes(frmGlobal.arrayData.infoString)

        ' Exactly 128 bytes are copied to 507..634, so infoStringArray must hold at least 128
        ' bytes, that is 64 UTF-16 characters.
        For k = 0 To 127
            frmGlobal.engineData.extraArray(index) = frmGlobal.arrayData.infoStringArray(k)
            index = index + 1
        Next

        index = 635
        ' The 16 password bytes go to 635..650, each XORed with the matching frmGlobal.myArray
        ' byte. decodeExtraArray applies the same XOR to undo it.
        For k = 0 To 15
            frmGlobal.engineData.extraArray(index) = frmGlobal.arrayData.passwordArray(k) Xor frmGlobal.myArray(k)
            index = index + 1
        Next

    End Sub
    'decodeExtradArray
    'Decodes the packed array for faster communications with the ECU.
    Sub decodeExtraArray()
        Dim i, index As Integer
        Dim maxRow, maxCol As Integer
        Dim rowIndex, colIndex, offset As Integer
        Dim row, col As Integer
        Dim myString As String

        ' Bounds come from the fuel table, matching encodeExtraArray, so the offsets below line up
        ' with the encoder's layout.
        maxRow = UBound(frmGlobal.arrayData.fuel.backgroundColor, 1)
        maxCol = UBound(frmGlobal.arrayData.fuel.backgroundColor, 2)
        index = 0

        'decode fuel colort index
        col = 0
        While col <= maxCol
            row = 0
            While row <= maxRow
                ' This is the block index for the cell. If maxCol were 15, row 3 col 5 would give
                ' 5\2 + (3\2)*8 = 2 + 8 = 10.
                rowIndex = col \ 2 + (row \ 2) * ((maxCol \ 2) + 1)
                ' Column is passed in the first position and row in the second. decodeColorIndex
                ' then picks bits 2-3 for an odd row with an even column, which is where the
                ' encoder placed the cell below.
                frmGlobal.arrayData.fuel.backgroundColor(row, col) = decodeColorIndex(frmGlobal.engineData.extraArray(rowIndex), col, row, 1)
                row = row + 1
            End While
            col = col + 1
        End While

        'decode ignition color index
        offset = ((maxCol \ 2) + 1) * ((maxRow \ 2) + 1)
        col = 0
        While col <= maxCol
            row = 0
            While row <= maxRow
                rowIndex = offset + col \ 2 + (row \ 2) * ((maxCol \ 2) + 1)

                frmGlobal.arrayData.ignition.backgroundColor(row, col) = decodeColorIndex(frmGlobal.engineData.extraArray(rowIndex), col, row, 2)
                row = row + 1
            End While
            col = col + 1
        End While
        'decode desired Lambda color index
        offset = offset * 2
        col = 0
        While col <= maxCol
            row = 0
            While row <= maxRow
                rowIndex = offset + col \ 2 + (row \ 2) * ((maxCol \ 2) + 1)
                frmGlobal.arrayData.desiredLambda.backgroundColor(row, col) = decodeColorIndex(frmGlobal.engineData.extraArray(rowIndex), col, row, 3)
                row = row + 1
            End While
            col = col + 1
        End While

        'decode information string
        index = 507
        ' These bytes are read from the same 507..634 region the encoder writes, so the buffer
        ' holds 64 UTF-16 characters.
        For i = 0 To 127
            frmGlobal.arrayData.infoStringArray(i) = frmGlobal.engineData.extraArray(i + index)
        Next


        ' A first byte of &HFF is treated as no stored text and replaced by 64 spaces instead of
        ' being decoded.
        If frmGlobal.arrayData.infoStringArray(0) = &HFF Then
            myString = New String(" "c, 64)
        Else
            myString = System.Text.Encoding.Unicode.GetString(frmGlobal.arrayData.infoStringArray)
        End If
        frmGlobal.arrayData.infoString = frmGlobal.ConvertToDisplayableString(myString)
        'check to see if we should display as green. i.e.,  user password stored in ECU
        If frmGlobal.ecuOnline = True Then
            index = 635
            For i = 0 To 15
                frmGlobal.arrayData.passwordArray(i) = frmGlobal.engineData.extraArray(i + index) Xor frmGlobal.myArray(i)
            Next
        End If

    End Sub


    ' encodeColorIndex
    'value = numeric color argument
    'arrayIndex - we have three background color arrays to select from. REMEMBER
    ' can only be from 1 to 3
    'returns a byte with two bits set to  select (0-3) the choosen membership in the specified table
    'input parameter arrayIndex 1:  Primary Parameter, fuel, 2: Secondary parameter, ignition,  3 Desired Lambda

    Public Function encodeColorIndex(ByVal value As System.Drawing.Color, ByVal arrayIndex As Integer) As Byte
        Dim i As Integer
        ' Defaults to 0 when no marker colour matches. Because the loop never exits early, a
        ' colour listed twice yields the higher index.
        encodeColorIndex = 0
        ' Each table has its own four marker colours, so the same Color can encode differently per
        ' table. Any arrayIndex outside 1 to 3 just prints a debug message and returns 0.
        Select Case arrayIndex
            Case 1
                For i = 0 To 3
                    If value = frmGlobal.FuelArrayMarkerColor(i) Then
                        encodeColorIndex = i
                    End If
                Next
            Case 2
                For i = 0 To 3
                    If value = frmGlobal.IgnitionArrayMarkerColor(i) Then
                        encodeColorIndex = i
                    End If
                Next
            Case 3
                For i = 0 To 3
                    If value = frmGlobal.DesiredLambdaArrayMarkerColor(i) Then
                        encodeColorIndex = i
                    End If
                Next

            Case Else
                Debug.Print("encodeColorIndex Error")

        End Select
    End Function

    'decodeColorIndex
    Public Function decodeColorIndex(ByVal value As Byte, ByVal row As Integer, ByVal col As Integer, ByVal arrayIndex As Integer) As System.Drawing.Color
        Dim myIndex As Byte
        Dim myColor As System.Drawing.Color

        Dim myRow As Byte
        Dim myCol As Byte

        ' These are the parities of the two coordinates. Together they choose which two-bit field
        ' of the packed byte belongs to this cell.
        myRow = row - (row \ 2) * 2
        myCol = col - (col \ 2) * 2


        If (myRow = 0) And (myCol = 0) Then
            ' Each mask keeps one bit pair, and dividing by 4, 16 or 64 shifts it down to 0 to 3.
            ' The division is exact because the masked value is a multiple of the divisor.
            myIndex = value And &H3
            GoTo skip1
        End If

        If (myRow = 0) And (myCol = 1) Then
            myIndex = ((value And &HC) / 4)
            GoTo skip1
        End If

        If (myRow = 1) And (myCol = 0) Then
            myIndex = ((value And &H30) / 16)
            GoTo skip1
        End If
        If (myRow = 1) And (myCol = 1) Then
            myIndex = ((value And &HC0) / 64)
            GoTo skip1
        End If


skip1:
        ' The 0 to 3 index is looked up in the same marker table encodeColorIndex searched. For an
        ' arrayIndex outside 1 to 3, myColor stays the default Color.
        Select Case arrayIndex
            Case 1
                myColor = frmGlobal.FuelArrayMarkerColor(myIndex)

            Case 2
                myColor = frmGlobal.IgnitionArrayMarkerColor(myIndex)
            Case 3
                myColor = frmGlobal.DesiredLambdaArrayMarkerColor(myIndex)

            Case Else
                Debug.Print("DecodeColorIndex error ")
        End Select
        Return myColor
    End Function

    'ReadIgnitionArray
    'read in the 32 x 16 ignition array from the ECU and store in the ignitionRaw dat object array
    'returns true if read sucessfully, false if error happened
    Public Function ReadIgnitionArray() As Boolean
        Dim buffer() As Byte
        Dim buffer1(0) As Byte
        Dim i, j As Integer
        Dim myArray(4) As Byte

        ' The function returns False when offline, when no reply arrives before the receive
        ' timeout, or when the reply is not exactly 654 bytes.
        ReadIgnitionArray = False
        myArray(0) = Asc("P")
        myArray(1) = Asc("E")
        myArray(2) = &H5    'length
        myArray(3) = &H7C   'footer
        myArray(4) = &H0    'checksum

        If ecuOnline = True Then
            'send request to ECU
            sendingUdpClient.Send(myArray, myArray.Length)

            Try
                buffer = receivingUdpClient.Receive(myIpEndPoint)
            Catch
                ' A failed receive becomes a one-byte array so the length test below rejects it.
                buffer = buffer1
            End Try

            If buffer.Length = 654 Then
                'read the array into our local storage
                For i = 0 To arrayData.loadPoints
                    For j = 0 To arrayData.rpmPoints
                        ' Cell values start at reply offset 4 and are laid out load row by load
                        ' row. Each row holds rpmPoints+1 bytes and is stored as raw(rpm, load),
                        ' with cal derived from each raw byte.
                        arrayData.ignition.raw(j, i) = buffer(4 + (i * (arrayData.rpmPoints + 1)) + j)
                        arrayData.ignition.cal(j, i) = EcuUnitsToIgnitionAngle(arrayData.ignition.raw(j, i))

                    Next
                Next
                Return True
            End If
        End If

    End Function

    'DecodeHello
    'when the Hello response message is received from the BELLETO ECU the data has to be
    'extracted and stored in the EngineData data structure
    'returns a byte value 1 if ethernet operational BELLETO found
    'returns a byte value 2 if Bluetooth connection being used. 
    'returns a byte value of 3 if error.
    'According to PE documentation:
    ' Ethernet:  data = TOE11 <Software Version> 3 bytes MSB to LSB followed by current BELLETO ethernet settings
    'received message is: PE TOE1 11 versionMSB versionxxx version LSB DestIPAddress (4 bytes)
    ' Bluetooth: data = TOB11 <Software Version> 3 bytes MSB to LSB
    Public Function DecodeHello() As Byte
        Dim buffer As Byte()
        Dim buffer1(0) As Byte
        Dim resultCode As Byte = 0

        ' Waits for a reply on the receiving socket. Any exception, including a timeout, becomes a
        ' one-byte buffer that falls into the invalid-length path.
        Try
            buffer = receivingUdpClient.Receive(myIpEndPoint)
            If frmDebug.Visible Then
                frmDebug.displayReceiveBlock("Hello", buffer)
            End If
        Catch
            buffer1(0) = 0
            buffer = buffer1
        End Try
        ' A valid hello is exactly 16 bytes. Bytes 4-5 are the interface tag, 6-9 are the IP
        ' octets and 10-15 are the MAC bytes.
        If buffer.Length = 16 Then
            If buffer(4) = Asc("E") And buffer(5) = Asc("1") Then
                resultCode = 1
            ElseIf buffer(4) = Asc("B") And buffer(5) = Asc("1") Then
                resultCode = 2
            Else
                ' A 16-byte reply with an unknown tag returns 3 and gets the same placeholder
                ' addresses as a wrong length.
                resultCode = 3
            End If

            If (resultCode = 1 Or resultCode = 2) Then

                destIpAddress = buffer(6) & "." & buffer(7) & "." & buffer(8) & "." & buffer(9)

                destMacAddress = buffer(10) & "." & buffer(11) & "." & buffer(12) & "." & buffer(13) & "." & buffer(14) & "." & buffer(15)
                ' The same six MAC bytes are kept in three forms: dotted decimal in
                ' destMacAddress, and hex1 output with and without dashes.
                myMacAddress = hex1(buffer(10)) & "-" & hex1(buffer(11)) & "-" & hex1(buffer(12)) & "-" & hex1(buffer(13)) & "-" & hex1(buffer(14)) & "-" & hex1(buffer(15))
                myMacAddressNoDashes = hex1(buffer(10)) & hex1(buffer(11)) & hex1(buffer(12)) & hex1(buffer(13)) & hex1(buffer(14)) & hex1(buffer(15))
            Else
                destIpAddress = "0.0.0.0"
                destMacAddress = "00.00.00.00.00.00"

                Debug.Print("Invalid Status")
                myMacAddress = destMacAddress
                myMacAddressNoDashes = "--"
            End If
        Else
            destIpAddress = "0.0.0.0"
            destMacAddress = "00.00.00.00.00.00"

            Debug.Print("Invalid Length")
            myMacAddress = destMacAddress
            myMacAddressNoDashes = "--"
        End If


        ' hardwareId is taken from byte 3 only for an Ethernet reply. Bluetooth and error cases
        ' get &HFF.
        If resultCode = 1 Then
            hardwareId = buffer(3)
        Else
            hardwareId = &HFF
        End If

        Return resultCode
    End Function
    Public Sub verifyIpConnection()

        Dim myArray(4) As Byte
        Dim myStr1, myStr2 As String
        Dim resultString As String

        myArray(0) = Asc("P")
        myArray(1) = Asc("E")
        myArray(2) = &H76 'length
        myArray(3) = &H7B  'Footer
        myArray(4) = &H0   'checksum

        'clear the receiver buffer of any previous io's
        clearInputBuffer()
        Dim retArray() As Byte = SendUdpData(myArray)

        ' The 12-byte reply holds the ECU IP at 4-7 and the PC IP at 8-11. Any other length,
        ' including the one-byte timeout array, leaves ecuOnline untouched.
        If retArray.Length = 12 Then

            'check the IP numbers
            If (retArray(4) = retArray(8)) And (retArray(5) = retArray(9)) Then
                'strings are right.

            Else
                ' strings are not right

                myStr1 = retArray(4) & "." & retArray(5) & "." & retArray(6) & "." & retArray(7)
                myStr2 = retArray(8) & "." & retArray(9) & "." & retArray(10) & "." & retArray(11)
                resultString = "Ethernet connection error! " & vbNewLine
                resultString = resultString & "ECU found at IP Address " & myStr1 & vbNewLine
                resultString = resultString & "but" & vbNewLine
                resultString = resultString & "PC-IP Address " & myStr2 & vbNewLine
                resultString = resultString & "The first two numbers of the IP address and the PC-IP address must agree."
                resultString = resultString & vbNewLine & vbNewLine
                resultString = resultString & "If your connection is direct (PC <-> ECU) try a fixed IP address of 169.254.112.100" & vbNewLine & vbNewLine
                resultString = resultString & "If your connection is networked (PC <-> Router <-> ECU) do not used a fixed IP address" & vbNewLine & vbNewLine

                frmMain.myMsgBox(resultString, myMsgBoxType.Critical)
                ' Only on a mismatch of the first two octets is the user warned and the link
                ' marked offline, which stops later SendUdpData calls.
                ecuOnline = False
            End If
        End If

    End Sub
    'check if two IP_Addresses are in reasonable agreement
    'written to fix the "xxxb" is not a number bug.
    Private Function checkIp(ByVal str1 As Object, ByVal str2 As Object) As Boolean

        Dim pos1A As Integer
        Dim pos1B As Integer
        Dim pos2A As Integer
        Dim pos2B As Integer
        Dim str1A As String
        Dim str1B As String


        ' Compares only the first two dot-separated numbers of the two strings. It returns False
        ' for an empty string, for a string with no dot, or for any difference in those two
        ' numbers.
        checkIp = True 'default to passing

        If str1 = "" Or str2 = "" Then
            checkIp = False
            GoTo bottom
        End If
        pos1A = InStr(str1, ".")
        pos1B = InStr(str2, ".")

        If pos1A = 0 Or pos1B = 0 Then
            checkIp = False
            GoTo bottom
        End If
        str1A = CByte(Mid(str1, 1, pos1A))
        str1B = CByte(Mid(str2, 1, pos1B))

        If Not (str1A = str1B) Then
            checkIp = False
            GoTo bottom
        End If

        pos2A = InStr(pos1A + 1, str1, ".")
        pos2B = InStr(pos1B + 1, str2, ".")

        str1A = CByte(Mid(str1, pos1A + 1, (pos2A - pos1A - 1)))
        str1B = CByte(Mid(str2, pos1B + 1, (pos2B - pos1B - 1)))

        If Not (str1A = str1B) Then
            checkIp = False
            GoTo bottom
        End If


bottom:
    End Function


    Public Function WriteFuelArray(ByVal minRow As Integer, ByVal maxRow As Integer, _
                                   ByVal minCol As Integer, ByVal maxCol As Integer) As Boolean


        Dim i, j As Integer
        Dim len As UInt16
        Dim pointer As Integer
        Dim retArray() As Byte
        If ecuOnline = True Then
            dataChangedFlag = True
            ' The payload length counts the cells plus the four range bytes. For rows 0..1 and
            ' cols 0..3 that is 8 + 4 = 12.
            len = CUShort((maxRow - minRow + 1) * (maxCol - minCol + 1) + 4)

            ' The upper bound len+5 gives len+6 elements, six header bytes plus the payload. In
            ' the example that is 18 bytes, with cells at 10..17.
            Dim sendArray(len + 5) As Byte

            WriteFuelArray = False
            sendArray(0) = Asc("P")
            sendArray(1) = Asc("E")
            sendArray(2) = &H14             'length
            sendArray(3) = &H7C             'footer
            sendArray(4) = HighByteUI(len)  'hight byte of length
            sendArray(5) = LowByteUI(len)   'low byte of lenght
            ' Range bounds are stored as single bytes, so each must be 0 to 255 or the conversion
            ' throws.
            sendArray(6) = minRow
            sendArray(7) = maxRow
            sendArray(8) = minCol
            sendArray(9) = maxCol
            pointer = 10
            ' Cells are sent row by row. Within a row the column varies fastest, and raw is
            ' indexed column first.
            For i = minRow To maxRow
                For j = minCol To maxCol
                    sendArray(pointer) = arrayData.fuel.raw(j, i)
                    pointer = pointer + 1
                Next
            Next

            retArray = SendUdpData(sendArray)

            ' Success requires the ECU's "ZZ" acknowledgement. A timeout yields the one-byte array
            ' and returns False.
            Return CheckForOK(retArray)
        Else
            ' Offline, nothing is sent and the write counts as successful, and dataChangedFlag is
            ' left unchanged.
            Return True

        End If

    End Function

    Public Function WriteDesiredLambdaArray(ByVal minRow As Integer, ByVal maxRow As Integer, _
                                   ByVal minCol As Integer, ByVal maxCol As Integer) As Boolean


        Dim i, j As Integer
        Dim len As UInt16
        Dim pointer As Integer
        Dim retArray() As Byte
        If ecuOnline = True Then
            dataChangedFlag = True
            ' The length is computed as in WriteFuelArray and framed with its own command byte,
            ' &H16, with lambda raw cells in the same row-by-row order.
            len = CUShort((maxRow - minRow + 1) * (maxCol - minCol + 1) + 4)

            Dim sendArray(len + 5) As Byte

            WriteDesiredLambdaArray = False
            sendArray(0) = Asc("P")
            sendArray(1) = Asc("E")
            sendArray(2) = &H16             'length
            sendArray(3) = &H7C             'footer
            sendArray(4) = HighByteUI(len)  'high byte of length
            sendArray(5) = LowByteUI(len)   'low byte of lenght
            sendArray(6) = minRow
            sendArray(7) = maxRow
            sendArray(8) = minCol
            sendArray(9) = maxCol
            pointer = 10
            For i = minRow To maxRow
                For j = minCol To maxCol
                    sendArray(pointer) = arrayData.desiredLambda.raw(j, i)
                    pointer = pointer + 1
                Next
            Next

            retArray = SendUdpData(sendArray)

            Return CheckForOK(retArray)
        Else
            Return True

        End If

    End Function
    Public Function WriteExtraArray(ByVal minIndex As Integer, ByVal maxindex As Integer) As Boolean
        Dim i As Integer
        Dim len As UInt16
        Dim pointer As Integer
        Dim retArray() As Byte

        ' The packed buffer is rebuilt from the current colours, string and password before the
        ' online check, so extraArray is refreshed even when nothing is sent.
        encodeExtraArray()
        If ecuOnline = True Then
            dataChangedFlag = True
            ' Payload length is the byte count plus the four index bytes. For indexes 0..650 that
            ' is 651 + 4 = 655.
            len = CUShort(maxindex - minIndex + 1 + 4)
            Dim sendArray(len + 6) As Byte

            WriteExtraArray = False
            sendArray(0) = Asc("P")
            sendArray(1) = Asc("E")
            sendArray(2) = &H17             'length
            sendArray(3) = &H7C             'footer
            sendArray(4) = HighByteUI(len)  'high byte of length
            sendArray(5) = LowByteUI(len)   'low byte of length
            ' Unlike the table writes, the bounds here can exceed 255, so each is sent as a high
            ' byte followed by a low byte.
            sendArray(6) = HighByteUI(minIndex)  'high byte of min Index
            sendArray(7) = LowByteUI(minIndex) 'low byte of min Index
            sendArray(8) = HighByteUI(maxindex)
            sendArray(9) = LowByteUI(maxindex)
            pointer = 10
            ' The inclusive slice minIndex..maxindex of extraArray is copied after the ten header
            ' bytes.
            For i = minIndex To maxindex

                sendArray(pointer) = engineData.extraArray(i)
                pointer = pointer + 1

            Next

            retArray = SendUdpData(sendArray)

            Return CheckForOK(retArray)
        Else
            Return True

        End If

    End Function

    Public Function WriteIgnitionArray(ByVal minRow As Integer, ByVal maxRow As Integer, _
                                   ByVal minCol As Integer, ByVal maxCol As Integer) As Boolean


        Dim i, j As Integer
        Dim len As UInt16
        Dim pointer As Integer
        Dim retArray() As Byte
        If ecuOnline = True Then
            dataChangedFlag = True
            ' The length is computed as in WriteFuelArray, with command byte &H15 and ignition raw
            ' cells in the same order.
            len = CUShort((maxRow - minRow + 1) * (maxCol - minCol + 1) + 4)

            Dim sendArray(len + 5) As Byte

            WriteIgnitionArray = False
            sendArray(0) = Asc("P")
            sendArray(1) = Asc("E")
            sendArray(2) = &H15             'length
            sendArray(3) = &H7C             'footer
            sendArray(4) = HighByteUI(len)  'high byte of length
            sendArray(5) = LowByteUI(len)   'low byte of lenght
            sendArray(6) = minRow
            sendArray(7) = maxRow
            sendArray(8) = minCol
            sendArray(9) = maxCol
            pointer = 10
            For i = minRow To maxRow
                For j = minCol To maxCol
                    sendArray(pointer) = arrayData.ignition.raw(j, i)
                    pointer = pointer + 1
                Next
            Next

            retArray = SendUdpData(sendArray)

            Return CheckForOK(retArray)
        Else
            Return True

        End If

    End Function


    Public Function CheckForOK(ByRef buffer() As Byte) As Boolean

        CheckForOK = False
        ' An acknowledgement is exactly six bytes with "ZZ" at positions 4 and 5. Any other reply,
        ' including the one-byte failure array, returns False.
        If buffer.Length = 6 Then


            If buffer(4) = Asc("Z") And buffer(5) = Asc("Z") Then

                CheckForOK = True
            End If
        End If

    End Function

    ''' <summary>
    ''' Sends one datagram and returns the reply. On a timeout or receive error, or when offline
    ''' without the override, it returns a one-byte zero array instead of Nothing.
    ''' </summary>
    Function SendUdpData(ByRef sendBuffer() As Byte, Optional ByVal waitTimeout As Integer = -1) As Byte()
        Dim receivedData() As Byte
        Dim zeroArray(0) As Byte


        'check if we want to have a custom timeout value
        If waitTimeout = -1 Then
            ' The shared timeout is raised to at least 500 ms here, so later calls also see the
            ' raised value.
            If ethernetTimeOutValue < 500 Then
                ethernetTimeOutValue = 500
            End If
            waitTimeout = ethernetTimeOutValue
        End If


        ' overRideEcuOnlineFlag allows sending before ecuOnline is set.
        If ecuOnline = True Or overRideEcuOnlineFlag = True Then
            sendingUdpClient.Send(sendBuffer, sendBuffer.Length)
            If frmDebug.Visible Then
                frmDebug.displaySendBlock("SendUdpData", sendBuffer)
            End If

            ' Socket.ReceiveTimeout is in milliseconds. A custom waitTimeout applies only to this
            ' receive.
            receivingUdpClient.Client.ReceiveTimeout = waitTimeout
            Try
                receivedData = receivingUdpClient.Receive(myIpEndPoint)
                If frmDebug.Visible Then
                    frmDebug.displayReceiveBlock("SendUpdData", receivedData)
                End If
            Catch
                receivedData = zeroArray
            End Try

            ' This restores the shared timeout so a custom wait does not carry over to later
            ' receives.
            receivingUdpClient.Client.ReceiveTimeout = ethernetTimeOutValue
            Return receivedData
        Else

            Return zeroArray
        End If
    End Function

End Module
