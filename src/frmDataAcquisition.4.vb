' Turns one raw acquisition packet into one comma-separated text row. DecodeData first sorts the
' packet by its first eight bytes. If all eight are zero, it flags the start of the next file. If
' all eight are 255, it ignores the packet. Any other packet is a time packet: its first two bytes
' are a wrapping 16-bit counter that is added into frmGlobal.dataAcquisitionTime. After the
' counter, the packet is read as back-to-back two-byte slots, one for each bit set in the
' frmGlobal.dataAcquisitionSaveList bytes. The bits are taken in a fixed order from entry 0 bit
' &H1 to entry 21 bit &H80, so that list and the packet layout must agree slot for slot.
Partial Public Class frmDataAcquisition
    Inherits Form

#Region "Decode Data"
    ''' <summary>
    ''' Returns one CSV row for a time packet and an empty string for any other packet. No bounds
    ''' are checked, so x must hold at least eight bytes plus two bytes for every selected field.
    ''' Passing initTimeFlag as True restarts the elapsed time at zero, with the current counter as
    ''' the new reference.
    ''' </summary>
    Function DecodeData(ByVal x() As Byte, ByVal initTimeFlag As Boolean) As String
        Dim tmpFloat As Single
        ' tmpULong holds both the counter and the bytes used by the bit-expanding blocks, and i is
        ' reused by those blocks' loops, so neither keeps its value across sections.
        Dim tmpULong As UInt32
        Dim tmpBinary As Byte
        Dim tmpStr As String
        Dim i As Integer, j As Integer

        Dim dataStr As String
        ' The start flag assumes an all-zero header until a nonzero byte is found, and the time
        ' flag turns on as soon as any byte is not 255.
        Dim tmpStartFlag As Boolean = True
        Dim tmpTimeFlag As Boolean = False

        i = 0
        ' Only bytes 0 to 7 are examined here. The timing counter uses bytes 0 and 1 only, while
        ' the packet type depends on all eight bytes.
        Do While (i <= 7)                                                   'Check To see if Packet is a Start Packet
            If x(i) <> 255 Then tmpTimeFlag = True                          '  Check To see if Packet is a time packet
            If x(i) <> 0 Then tmpStartFlag = False
            i = (i + 1)                                                     '  and can't be both packet types
        Loop

        ' Both flags can be True only when all eight bytes are zero, because a zero byte also
        ' counts as "not 255". An all-zero packet seen on page 0 clears myValidDataFlag, and on
        ' any other page it sets it.
        If tmpStartFlag = True And tmpTimeFlag = True Then
            If myCurrentPage = 0 Then
                myValidDataFlag = False
            Else
                myValidDataFlag = True
            End If
        End If
        ' An all-zero packet sets timeForNextFileFlag and is forced out of the time branch. This
        ' ordering matters: without clearing tmpTimeFlag, a start packet would be decoded as data
        ' and would add a bogus interval.
        If tmpStartFlag = True Then
            timeForNextFileFlag = True
            tmpTimeFlag = False
        End If
        ' Reached when at least one header byte is not 255 and at least one is not zero. A packet
        ' whose first eight bytes are all 255 skips this branch and yields an empty string.
        If tmpTimeFlag = True Then   'time packet
            ' The counter is big-endian: x(0)=&H12 and x(1)=&H34 give 18*256+52 = 4660.
            tmpULong = x(0) * 256 + x(1)
            ' On a restart, the elapsed time goes to zero and both current and previous counters
            ' take this packet's value, so the next packet measures its interval from here.
            If initTimeFlag = True Then
                frmGlobal.dataAcquisitionTime = 0
                frmGlobal.dataAcquisitionTcnt = tmpULong
                frmGlobal.dataAcquisitionTcntOld = frmGlobal.dataAcquisitionTcnt
            Else
                frmGlobal.dataAcquisitionTcnt = tmpULong
                ' The interval is the counter difference since the previous time packet. The old
                ' value is moved forward right away, so each packet is measured against the one
                ' before it.
                tmpFloat = (frmGlobal.dataAcquisitionTcnt - frmGlobal.dataAcquisitionTcntOld)
                frmGlobal.dataAcquisitionTcntOld = frmGlobal.dataAcquisitionTcnt
                ' The 16-bit counter may wrap between packets. For example, old 65000 and new 200
                ' give -64800, and adding 65536 gives 736 ticks.
                If tmpFloat < 0 Then tmpFloat = (65536.0 + tmpFloat)
                ' The interval in ticks is divided by 800 and added to the running total. The 736
                ' ticks from the wrap example add 0.92 to dataAcquisitionTime.
                frmGlobal.dataAcquisitionTime = frmGlobal.dataAcquisitionTime + (tmpFloat / 800.0)
            End If
            ' The first column is always the elapsed time with three decimals, such as "0.920,".
            ' Every column, including the last, ends with a comma.
            dataStr = Format(frmGlobal.dataAcquisitionTime, "0.000") & ","
            ' Field slots start after the two counter bytes. Each selected field uses exactly one
            ' two-byte slot and advances j by 2, so changing the order of these blocks, or
            ' dropping an advance, shifts every later column.
            j = 2
            ' Entry 0 bit &H1 is written as an unsigned big-endian integer with no scaling.
            If frmGlobal.dataAcquisitionSaveList(0) And &H1 Then       'ECU Time
                tmpULong = x(j) * 256 + x(j + 1)
                dataStr = dataStr & Format(tmpULong, "0") & ","
                j = j + 2
            End If
            ' This slot goes through frmEthernet.SignedIntConversion instead of being combined as
            ' unsigned, and is written as a whole number.
            If frmGlobal.dataAcquisitionSaveList(0) And &H2 Then       'P/A Rich
                tmpFloat = frmEthernet.SignedIntConversion(x(j), x(j + 1))
                dataStr = dataStr & Format(tmpFloat, "0") & ","
                j = j + 2
            End If
            ' The pair is read through SignedIntConversion and divided by 10. When
            ' dataAcquisitionTemperatureType is 1, (t - 32.2) * 5 / 9 is applied. Raw 2120 gives
            ' 212.0, which becomes 99.9.
            If frmGlobal.dataAcquisitionSaveList(0) And &H4 Then       'ECT
                tmpFloat = frmEthernet.SignedIntConversion(x(j), x(j + 1)) / 10.0
                If frmGlobal.dataAcquisitionTemperatureType = 1 Then
                    tmpFloat = (tmpFloat - 32.2) * 5.0 / 9.0
                End If
                dataStr = dataStr & Format(tmpFloat, "0.0") & ","
                j = j + 2
            End If
            ' Uses the same scaling and temperature rule as the block above, read from the next
            ' slot.
            If frmGlobal.dataAcquisitionSaveList(0) And &H8 Then       'IAT
                tmpFloat = frmEthernet.SignedIntConversion(x(j), x(j + 1)) / 10.0
                If frmGlobal.dataAcquisitionTemperatureType = 1 Then
                    tmpFloat = (tmpFloat - 32.2) * 5.0 / 9.0
                End If
                dataStr = dataStr & Format(tmpFloat, "0.0") & ","
                j = j + 2
            End If
            ' Unsigned big-endian value divided by 10. Raw 1013 is written as "101.3,".
            If frmGlobal.dataAcquisitionSaveList(0) And &H10 Then      'BARO
                tmpFloat = (x(j) * 256 + x(j + 1)) / 10.0
                dataStr = dataStr & Format(tmpFloat, "0.0") & ","
                j = j + 2
            End If
            ' Signed value with no scaling, written as an integer.
            If frmGlobal.dataAcquisitionSaveList(0) And &H20 Then      'Bat Volts
                tmpFloat = frmEthernet.SignedIntConversion(x(j), x(j + 1))
                dataStr = dataStr & Format(tmpFloat, "0") & ","
                j = j + 2
            End If
            ' Unsigned value divided by 100, so raw 1470 gives 14.70. When
            ' dataAcquisitionPressureType is 1, the value goes through frmGlobal.psi2kpa before
            ' being written with two decimals.
            If frmGlobal.dataAcquisitionSaveList(0) And &H40 Then      'MAP/KPA
                tmpFloat = (x(j) * 256 + x(j + 1)) / 100.0
                If frmGlobal.dataAcquisitionPressureType = 1 Then
                    tmpFloat = frmGlobal.psi2kpa(tmpFloat)
                End If
                dataStr = dataStr & Format(tmpFloat, "0.00") & ","
                j = j + 2
            End If
            ' Unlike the block above, this one uses the signed pair with no division, then the
            ' same psi2kpa switch, and writes one decimal.
            If frmGlobal.dataAcquisitionSaveList(0) And &H80 Then        'Fuel Pressure
                tmpFloat = frmEthernet.SignedIntConversion(x(j), x(j + 1))
                If frmGlobal.dataAcquisitionPressureType = 1 Then
                    tmpFloat = frmGlobal.psi2kpa(tmpFloat)
                End If
                dataStr = dataStr & Format(tmpFloat, "0.0") & ","
                j = j + 2
            End If

            ' Entry 1 starts here. This slot is unsigned and divided by 50, so raw 5000 is written
            ' as "100.00,".
            If frmGlobal.dataAcquisitionSaveList(1) And &H1 Then
                tmpFloat = (x(j) * 256 + x(j + 1)) / 50.0
                dataStr = dataStr & Format(tmpFloat, "0.00") & ","
                j = j + 2
            End If
            ' Unsigned value divided by 100 with two decimals. Raw 1234 gives "12.34,".
            If frmGlobal.dataAcquisitionSaveList(1) And &H2 Then
                tmpFloat = (x(j) * 256 + x(j + 1)) / 100.0
                dataStr = dataStr & Format(tmpFloat, "0.00") & ","
                j = j + 2
            End If
            ' Signed value with no scaling, formatted with one decimal.
            If frmGlobal.dataAcquisitionSaveList(1) And &H4 Then
                tmpFloat = frmEthernet.SignedIntConversion(x(j), x(j + 1))
                dataStr = dataStr & Format(tmpFloat, "0.0") & ","
                j = j + 2
            End If
            ' Unsigned value divided by 100, with the same psi2kpa switch as the pressure fields
            ' in entry 0.
            If frmGlobal.dataAcquisitionSaveList(1) And &H8 Then
                tmpFloat = (x(j) * 256 + x(j + 1)) / 100.0
                If frmGlobal.dataAcquisitionPressureType = 1 Then
                    tmpFloat = frmGlobal.psi2kpa(tmpFloat)
                End If
                dataStr = dataStr & Format(tmpFloat, "0.00") & ","
                j = j + 2
            End If
            ' Unsigned value divided by 100 with two decimals, with no unit switch.
            If frmGlobal.dataAcquisitionSaveList(1) And &H10 Then
                tmpFloat = (x(j) * 256 + x(j + 1)) / 100.0
                dataStr = dataStr & Format(tmpFloat, "0.00") & ","
                j = j + 2
            End If
            ' The unsigned pair is converted by frmGlobal.ecuUnitsToSpeed. When
            ' dataAcquisitionDistanceType is 1, it is multiplied by 1.60934, so 50.0 becomes
            ' 80.467 and is written as "80.5,".
            If frmGlobal.dataAcquisitionSaveList(1) And &H20 Then
                tmpFloat = frmGlobal.ecuUnitsToSpeed(x(j) * 256 + x(j + 1))
                If frmGlobal.dataAcquisitionDistanceType = 1 Then
                    tmpFloat = tmpFloat * 1.60934
                End If
                dataStr = dataStr & Format(tmpFloat, "0.0") & ","
                j = j + 2
            End If
            ' Signed value divided by 100. Raw -250 is written as "-2.50,".
            If frmGlobal.dataAcquisitionSaveList(1) And &H40 Then
                tmpFloat = frmEthernet.SignedIntConversion(x(j), x(j + 1)) / 100.0
                dataStr = dataStr & Format(tmpFloat, "0.00") & ","
                j = j + 2
            End If
            ' Unsigned raw value written as an integer.
            If frmGlobal.dataAcquisitionSaveList(1) And &H80 Then
                tmpFloat = (x(j) * 256 + x(j + 1))
                dataStr = dataStr & Format(tmpFloat, "0") & ","
                j = j + 2
            End If

            ' Entry 2 bit &H1 is signed and divided by 100, with two decimals.
            If frmGlobal.dataAcquisitionSaveList(2) And &H1 Then
                tmpFloat = frmEthernet.SignedIntConversion(x(j), x(j + 1)) / 100.0
                dataStr = dataStr & Format(tmpFloat, "0.00") & ","
                j = j + 2
            End If
            ' Also divided by 100 but formatted with one decimal, so raw 1234 (12.34) is written
            ' as "12.3,".
            If frmGlobal.dataAcquisitionSaveList(2) And &H2 Then
                tmpFloat = frmEthernet.SignedIntConversion(x(j), x(j + 1)) / 100.0
                dataStr = dataStr & Format(tmpFloat, "0.0") & ","
                j = j + 2
            End If
            ' From here through entry 5 bit &H80, every slot is signed, divided by 10 and written
            ' with one decimal. Raw -55 gives "-5.5,".
            If frmGlobal.dataAcquisitionSaveList(2) And &H4 Then
                tmpFloat = frmEthernet.SignedIntConversion(x(j), x(j + 1)) / 10.0
                dataStr = dataStr & Format(tmpFloat, "0.0") & ","
                j = j + 2
            End If
            If frmGlobal.dataAcquisitionSaveList(2) And &H8 Then
                tmpFloat = frmEthernet.SignedIntConversion(x(j), x(j + 1)) / 10.0
                dataStr = dataStr & Format(tmpFloat, "0.0") & ","
                j = j + 2
            End If
            If frmGlobal.dataAcquisitionSaveList(2) And &H10 Then
                tmpFloat = frmEthernet.SignedIntConversion(x(j), x(j + 1)) / 10.0
                dataStr = dataStr & Format(tmpFloat, "0.0") & ","
                j = j + 2
            End If
            If frmGlobal.dataAcquisitionSaveList(2) And &H20 Then
                tmpFloat = frmEthernet.SignedIntConversion(x(j), x(j + 1)) / 10.0
                dataStr = dataStr & Format(tmpFloat, "0.0") & ","
                j = j + 2
            End If
            If frmGlobal.dataAcquisitionSaveList(2) And &H40 Then
                tmpFloat = frmEthernet.SignedIntConversion(x(j), x(j + 1)) / 10.0
                dataStr = dataStr & Format(tmpFloat, "0.0") & ","
                j = j + 2
            End If
            If frmGlobal.dataAcquisitionSaveList(2) And &H80 Then
                tmpFloat = frmEthernet.SignedIntConversion(x(j), x(j + 1)) / 10.0
                dataStr = dataStr & Format(tmpFloat, "0.0") & ","
                j = j + 2
            End If

            ' Entry 3 uses the signed divide-by-10 rule for all eight bits.
            If frmGlobal.dataAcquisitionSaveList(3) And &H1 Then
                tmpFloat = frmEthernet.SignedIntConversion(x(j), x(j + 1)) / 10.0
                dataStr = dataStr & Format(tmpFloat, "0.0") & ","
                j = j + 2
            End If
            If frmGlobal.dataAcquisitionSaveList(3) And &H2 Then
                tmpFloat = frmEthernet.SignedIntConversion(x(j), x(j + 1)) / 10.0
                dataStr = dataStr & Format(tmpFloat, "0.0") & ","
                j = j + 2
            End If
            If frmGlobal.dataAcquisitionSaveList(3) And &H4 Then
                tmpFloat = frmEthernet.SignedIntConversion(x(j), x(j + 1)) / 10.0
                dataStr = dataStr & Format(tmpFloat, "0.0") & ","
                j = j + 2
            End If
            If frmGlobal.dataAcquisitionSaveList(3) And &H8 Then
                tmpFloat = frmEthernet.SignedIntConversion(x(j), x(j + 1)) / 10.0
                dataStr = dataStr & Format(tmpFloat, "0.0") & ","
                j = j + 2
            End If
            If frmGlobal.dataAcquisitionSaveList(3) And &H10 Then
                tmpFloat = frmEthernet.SignedIntConversion(x(j), x(j + 1)) / 10.0
                dataStr = dataStr & Format(tmpFloat, "0.0") & ","
                j = j + 2
            End If
            If frmGlobal.dataAcquisitionSaveList(3) And &H20 Then
                tmpFloat = frmEthernet.SignedIntConversion(x(j), x(j + 1)) / 10.0
                dataStr = dataStr & Format(tmpFloat, "0.0") & ","
                j = j + 2
            End If
            If frmGlobal.dataAcquisitionSaveList(3) And &H40 Then
                tmpFloat = frmEthernet.SignedIntConversion(x(j), x(j + 1)) / 10.0
                dataStr = dataStr & Format(tmpFloat, "0.0") & ","
                j = j + 2
            End If
            If frmGlobal.dataAcquisitionSaveList(3) And &H80 Then
                tmpFloat = frmEthernet.SignedIntConversion(x(j), x(j + 1)) / 10.0
                dataStr = dataStr & Format(tmpFloat, "0.0") & ","
                j = j + 2
            End If

            ' Entry 4 uses the signed divide-by-10 rule for all eight bits.
            If frmGlobal.dataAcquisitionSaveList(4) And &H1 Then
                tmpFloat = frmEthernet.SignedIntConversion(x(j), x(j + 1)) / 10.0
                dataStr = dataStr & Format(tmpFloat, "0.0") & ","
                j = j + 2
            End If
            If frmGlobal.dataAcquisitionSaveList(4) And &H2 Then
                tmpFloat = frmEthernet.SignedIntConversion(x(j), x(j + 1)) / 10.0
                dataStr = dataStr & Format(tmpFloat, "0.0") & ","
                j = j + 2
            End If
            If frmGlobal.dataAcquisitionSaveList(4) And &H4 Then
                tmpFloat = frmEthernet.SignedIntConversion(x(j), x(j + 1)) / 10.0
                dataStr = dataStr & Format(tmpFloat, "0.0") & ","
                j = j + 2
            End If
            If frmGlobal.dataAcquisitionSaveList(4) And &H8 Then
                tmpFloat = frmEthernet.SignedIntConversion(x(j), x(j + 1)) / 10.0
                dataStr = dataStr & Format(tmpFloat, "0.0") & ","
                j = j + 2
            End If
            If frmGlobal.dataAcquisitionSaveList(4) And &H10 Then
                tmpFloat = frmEthernet.SignedIntConversion(x(j), x(j + 1)) / 10.0
                dataStr = dataStr & Format(tmpFloat, "0.0") & ","
                j = j + 2
            End If
            If frmGlobal.dataAcquisitionSaveList(4) And &H20 Then
                tmpFloat = frmEthernet.SignedIntConversion(x(j), x(j + 1)) / 10.0
                dataStr = dataStr & Format(tmpFloat, "0.0") & ","
                j = j + 2
            End If
            If frmGlobal.dataAcquisitionSaveList(4) And &H40 Then
                tmpFloat = frmEthernet.SignedIntConversion(x(j), x(j + 1)) / 10.0
                dataStr = dataStr & Format(tmpFloat, "0.0") & ","
                j = j + 2
            End If
            If frmGlobal.dataAcquisitionSaveList(4) And &H80 Then
                tmpFloat = frmEthernet.SignedIntConversion(x(j), x(j + 1)) / 10.0
                dataStr = dataStr & Format(tmpFloat, "0.0") & ","
                j = j + 2
            End If

            ' Entry 5 uses the signed divide-by-10 rule for all eight bits, and ends that run of
            ' identical fields.
            If frmGlobal.dataAcquisitionSaveList(5) And &H1 Then
                tmpFloat = frmEthernet.SignedIntConversion(x(j), x(j + 1)) / 10.0
                dataStr = dataStr & Format(tmpFloat, "0.0") & ","
                j = j + 2
            End If
            If frmGlobal.dataAcquisitionSaveList(5) And &H2 Then
                tmpFloat = frmEthernet.SignedIntConversion(x(j), x(j + 1)) / 10.0
                dataStr = dataStr & Format(tmpFloat, "0.0") & ","
                j = j + 2
            End If
            If frmGlobal.dataAcquisitionSaveList(5) And &H4 Then
                tmpFloat = frmEthernet.SignedIntConversion(x(j), x(j + 1)) / 10.0
                dataStr = dataStr & Format(tmpFloat, "0.0") & ","
                j = j + 2
            End If
            If frmGlobal.dataAcquisitionSaveList(5) And &H8 Then
                tmpFloat = frmEthernet.SignedIntConversion(x(j), x(j + 1)) / 10.0
                dataStr = dataStr & Format(tmpFloat, "0.0") & ","
                j = j + 2
            End If
            If frmGlobal.dataAcquisitionSaveList(5) And &H10 Then
                tmpFloat = frmEthernet.SignedIntConversion(x(j), x(j + 1)) / 10.0
                dataStr = dataStr & Format(tmpFloat, "0.0") & ","
                j = j + 2
            End If
            If frmGlobal.dataAcquisitionSaveList(5) And &H20 Then
                tmpFloat = frmEthernet.SignedIntConversion(x(j), x(j + 1)) / 10.0
                dataStr = dataStr & Format(tmpFloat, "0.0") & ","
                j = j + 2
            End If
            If frmGlobal.dataAcquisitionSaveList(5) And &H40 Then
                tmpFloat = frmEthernet.SignedIntConversion(x(j), x(j + 1)) / 10.0
                dataStr = dataStr & Format(tmpFloat, "0.0") & ","
                j = j + 2
            End If
            If frmGlobal.dataAcquisitionSaveList(5) And &H80 Then
                tmpFloat = frmEthernet.SignedIntConversion(x(j), x(j + 1)) / 10.0
                dataStr = dataStr & Format(tmpFloat, "0.0") & ","
                j = j + 2
            End If

            ' Only the first byte of this slot is expanded, into eight 0/1 columns from bit 0 up.
            ' The second byte is not read, but j still moves by 2. For example, x(j)=5 writes
            ' "1,0,1,0,0,0,0,0,".
            If frmGlobal.dataAcquisitionSaveList(6) And &H1 Then
                tmpULong = x(j)
                For i = 0 To 7
                    ' 2.0 ^ i gives masks 1, 2, 4 up to 128, which all fit in a Byte. The nonzero
                    ' And result counts as True.
                    tmpBinary = (2.0 ^ i)
                    If tmpULong And tmpBinary Then
                        dataStr = dataStr & "1,"
                    Else
                        dataStr = dataStr & "0,"
                    End If
                Next
                j = j + 2
            End If
            ' Analog channels pass the signed pair to frmGlobal.EcuUnitsToUserAnalog with a
            ' per-channel range. Entry 6 bits &H2 to &H80 use ranges 0 to 6, and entry 7 bit &H1
            ' uses range 7.
            If frmGlobal.dataAcquisitionSaveList(6) And &H2 Then
                tmpFloat = frmEthernet.SignedIntConversion(x(j), x(j + 1))
                tmpFloat = frmGlobal.EcuUnitsToUserAnalog(tmpFloat, frmGlobal.dataAcquisitionAnalogRange(0))
                dataStr = dataStr & Format(tmpFloat, "0.00") & ","
                j = j + 2
            End If
            ' Analog channel using dataAcquisitionAnalogRange(1).
            If frmGlobal.dataAcquisitionSaveList(6) And &H4 Then
                tmpFloat = frmEthernet.SignedIntConversion(x(j), x(j + 1))
                tmpFloat = frmGlobal.EcuUnitsToUserAnalog(tmpFloat, frmGlobal.dataAcquisitionAnalogRange(1))
                dataStr = dataStr & Format(tmpFloat, "0.00") & ","
                j = j + 2
            End If
            ' Analog channel using dataAcquisitionAnalogRange(2).
            If frmGlobal.dataAcquisitionSaveList(6) And &H8 Then
                tmpFloat = frmEthernet.SignedIntConversion(x(j), x(j + 1))
                tmpFloat = frmGlobal.EcuUnitsToUserAnalog(tmpFloat, frmGlobal.dataAcquisitionAnalogRange(2))
                dataStr = dataStr & Format(tmpFloat, "0.00") & ","
                j = j + 2
            End If
            ' Analog channel using dataAcquisitionAnalogRange(3).
            If frmGlobal.dataAcquisitionSaveList(6) And &H10 Then
                tmpFloat = frmEthernet.SignedIntConversion(x(j), x(j + 1))
                tmpFloat = frmGlobal.EcuUnitsToUserAnalog(tmpFloat, frmGlobal.dataAcquisitionAnalogRange(3))
                dataStr = dataStr & Format(tmpFloat, "0.00") & ","
                j = j + 2
            End If
            ' When engineData.userTempEnable is above zero, this slot is treated as a temperature.
            ' The unsigned pair is divided by 10, offset 4 is subtracted and scale 4 is applied,
            ' and the temperature-unit rule may follow. Raw 800 with offset 5 and scale 1 gives
            ' 75.0. Otherwise the slot is an ordinary analog channel with range 4.
            If frmGlobal.dataAcquisitionSaveList(6) And &H20 Then
                If frmGlobal.engineData.userTempEnable > 0 Then
                    tmpFloat = (((x(j) * 256 + x(j + 1)) / 10.0) - frmGlobal.dataAcquisitionAnalogOffset(4).calValue) * frmGlobal.dataAcquisitionAnalogScale(4).calValue
                    If frmGlobal.dataAcquisitionTemperatureType = 1 Then
                        tmpFloat = (tmpFloat - 32.2) * 5.0 / 9.0
                    End If
                    dataStr = dataStr & Format(tmpFloat, "0.0") & ","
                Else
                    ' This fallback keeps two decimals, while the temperature path above writes
                    ' one, so the column's precision depends on userTempEnable.
                    tmpFloat = frmEthernet.SignedIntConversion(x(j), x(j + 1))
                    tmpFloat = frmGlobal.EcuUnitsToUserAnalog(tmpFloat, frmGlobal.dataAcquisitionAnalogRange(4))
                    dataStr = dataStr & Format(tmpFloat, "0.00") & ","
                End If
                j = j + 2
            End If
            ' Analog channel using dataAcquisitionAnalogRange(5).
            If frmGlobal.dataAcquisitionSaveList(6) And &H40 Then
                tmpFloat = frmEthernet.SignedIntConversion(x(j), x(j + 1))
                tmpFloat = frmGlobal.EcuUnitsToUserAnalog(tmpFloat, frmGlobal.dataAcquisitionAnalogRange(5))
                dataStr = dataStr & Format(tmpFloat, "0.00") & ","
                j = j + 2
            End If
            ' Same switch as bit &H20 above, but with offset, scale and range index 6.
            If frmGlobal.dataAcquisitionSaveList(6) And &H80 Then
                If frmGlobal.engineData.userTempEnable > 0 Then
                    tmpFloat = (((x(j) * 256 + x(j + 1)) / 10.0) - frmGlobal.dataAcquisitionAnalogOffset(6).calValue) * frmGlobal.dataAcquisitionAnalogScale(6).calValue
                    If frmGlobal.dataAcquisitionTemperatureType = 1 Then
                        tmpFloat = (tmpFloat - 32.2) * 5.0 / 9.0
                    End If
                    dataStr = dataStr & Format(tmpFloat, "0.0") & ","
                Else
                    tmpFloat = frmEthernet.SignedIntConversion(x(j), x(j + 1))
                    tmpFloat = frmGlobal.EcuUnitsToUserAnalog(tmpFloat, frmGlobal.dataAcquisitionAnalogRange(6))
                    dataStr = dataStr & Format(tmpFloat, "0.00") & ","
                End If
                j = j + 2
            End If

            ' Analog channel using dataAcquisitionAnalogRange(7).
            If frmGlobal.dataAcquisitionSaveList(7) And &H1 Then
                tmpFloat = frmEthernet.SignedIntConversion(x(j), x(j + 1))
                tmpFloat = frmGlobal.EcuUnitsToUserAnalog(tmpFloat, frmGlobal.dataAcquisitionAnalogRange(7))
                dataStr = dataStr & Format(tmpFloat, "0.00") & ","
                j = j + 2
            End If
            ' Frequency input: the signed pair is divided by 5 and multiplied by
            ' dataAcquisitionFrequencyScale(0).calValue. Raw 500 gives 100 times that scale.
            If frmGlobal.dataAcquisitionSaveList(7) And &H2 Then
                tmpFloat = (frmEthernet.SignedIntConversion(x(j), x(j + 1)) / 5.0) * frmGlobal.dataAcquisitionFrequencyScale(0).calValue
                dataStr = dataStr & Format(tmpFloat, "0.0") & ","
                j = j + 2
            End If
            ' Frequency input using scale index 1.
            If frmGlobal.dataAcquisitionSaveList(7) And &H4 Then
                tmpFloat = (frmEthernet.SignedIntConversion(x(j), x(j + 1)) / 5.0) * frmGlobal.dataAcquisitionFrequencyScale(1).calValue
                dataStr = dataStr & Format(tmpFloat, "0.0") & ","
                j = j + 2
            End If
            ' Frequency input using scale index 2.
            If frmGlobal.dataAcquisitionSaveList(7) And &H8 Then
                tmpFloat = (frmEthernet.SignedIntConversion(x(j), x(j + 1)) / 5.0) * frmGlobal.dataAcquisitionFrequencyScale(2).calValue
                dataStr = dataStr & Format(tmpFloat, "0.0") & ","
                j = j + 2
            End If
            ' Frequency input using scale index 3.
            If frmGlobal.dataAcquisitionSaveList(7) And &H10 Then
                tmpFloat = (frmEthernet.SignedIntConversion(x(j), x(j + 1)) / 5.0) * frmGlobal.dataAcquisitionFrequencyScale(3).calValue
                dataStr = dataStr & Format(tmpFloat, "0.0") & ","
                j = j + 2
            End If
            ' Writes ten 0/1 columns: the eight bits of x(j) from bit 0 up, then bits 0 and 1 of
            ' x(j+1). The other six bits of the second byte are ignored.
            If frmGlobal.dataAcquisitionSaveList(7) And &H20 Then
                tmpULong = x(j)
                For i = 0 To 7
                    tmpBinary = (2.0 ^ i)
                    If tmpULong And tmpBinary Then
                        dataStr = dataStr & "1,"
                    Else
                        dataStr = dataStr & "0,"
                    End If
                Next
                tmpULong = x(j + 1)
                For i = 0 To 1
                    tmpBinary = (2.0 ^ i)
                    If tmpULong And tmpBinary Then
                        dataStr = dataStr & "1,"
                    Else
                        dataStr = dataStr & "0,"
                    End If
                Next
                j = j + 2
            End If
            ' Same ten-column layout as the block above, but inverted: a set bit writes "0" and a
            ' clear bit writes "1". x(j)=&HFF therefore gives eight "0," columns.
            If frmGlobal.dataAcquisitionSaveList(7) And &H40 Then
                tmpULong = x(j)
                For i = 0 To 7
                    tmpBinary = (2.0 ^ i)
                    If tmpULong And tmpBinary Then
                        dataStr = dataStr & "0,"
                    Else
                        dataStr = dataStr & "1,"
                    End If
                Next
                tmpULong = x(j + 1)
                For i = 0 To 1
                    tmpBinary = (2.0 ^ i)
                    If tmpULong And tmpBinary Then
                        dataStr = dataStr & "0,"
                    Else
                        dataStr = dataStr & "1,"
                    End If
                Next
                j = j + 2
            End If
            ' Unsigned value divided by 10 with one decimal.
            If frmGlobal.dataAcquisitionSaveList(7) And &H80 Then
                tmpFloat = (x(j) * 256 + x(j + 1)) / 10.0
                dataStr = dataStr & Format(tmpFloat, "0.0") & ","
                j = j + 2
            End If
            
            '8 *** seem off a byte *** 
            If frmGlobal.dataAcquisitionSaveList(8) And &H1 Then
                ' Entry 8 bit &H1 is the signed pair halved, so raw 131 gives "65.5,".
                tmpFloat = frmEthernet.SignedIntConversion(x(j), x(j + 1)) / 2
                dataStr = dataStr & Format(tmpFloat, "0.0") & ","
                j = j + 2
            End If

            ' Unsigned raw value written as an integer.
            If frmGlobal.dataAcquisitionSaveList(8) And &H2 Then
                tmpFloat = (x(j) * 256 + x(j + 1))
                dataStr = dataStr & Format(tmpFloat, "0") & ","
                j = j + 2
            End If

            ' One slot yields two columns, with the second byte written first. x(j+1) is written
            ' as a plain integer, then x(j) goes through frmEthernet.SignedCharConversion and is
            ' halved. Any header writer must count two columns here.
            If frmGlobal.dataAcquisitionSaveList(8) And &H4 Then
                dataStr = dataStr & Format(x(j + 1), "0") & ","                                                     'CurrentWaypoint
                tmpFloat = frmEthernet.SignedCharConversion(x(j)) / 2
                dataStr = dataStr & Format(tmpFloat, "0.0") & ","                                                   'Programmed Speed / 2
                j = j + 2
            End If

            ' Unsigned value halved. Raw 121 gives "60.5,".
            If frmGlobal.dataAcquisitionSaveList(8) And &H8 Then
                tmpFloat = (x(j) * 256 + x(j + 1)) / 2.0                                                            'measured Speed * MPG / 2
                dataStr = dataStr & Format(tmpFloat, "0.0") & ","
                j = j + 2
            End If

            ' Writes sixteen 0/1 columns: bits 0 to 7 of x(j), then bits 0 to 7 of x(j+1), each
            ' byte from its low bit up.
            If frmGlobal.dataAcquisitionSaveList(8) And &H10 Then                                                   'StatusWord1
                tmpULong = x(j)                                                                                     'Reset 0-7
                For i = 0 To 7
                    tmpBinary = 2.0 ^ i
                    If tmpULong And tmpBinary Then
                        dataStr = dataStr & "1,"
                    Else
                        dataStr = dataStr & "0,"
                    End If
                Next
                tmpULong = x(j + 1)                                                                                 'Reset 8-15
                For i = 0 To 7
                    tmpBinary = 2.0 ^ i
                    If tmpULong And tmpBinary Then
                        dataStr = dataStr & "1,"
                    Else
                        dataStr = dataStr & "0,"
                    End If
                Next
                j = j + 2
            End If

            ' Linear scaling of the unsigned pair. Raw 30000 gives 30000*0.002349-50.09 = 20.38.
            ' This block converts when dataAcquisitionTemperatureType is 0, the opposite test from
            ' the other temperature fields, so 20.38 becomes 68.88 and is written rounded as
            ' "69,".
            If frmGlobal.dataAcquisitionSaveList(8) And &H20 Then
                tmpFloat = (x(j) * 256 + x(j + 1)) * 0.002349 - 50.09
                If frmGlobal.dataAcquisitionTemperatureType = 0 Then
                    tmpFloat = (tmpFloat * 9 / 5) + 32.2
                End If
                dataStr = dataStr & Format(tmpFloat, "0") & ","
                j = j + 2
            End If

            ' Unsigned raw value written as an integer.
            If frmGlobal.dataAcquisitionSaveList(8) And &H40 Then                                                   'cruiseMpu
                tmpFloat = (x(j) * 256 + x(j + 1))
                dataStr = dataStr & Format(tmpFloat, "0") & ","
                j = j + 2
            End If

            ' Two 0/1 columns from one slot: bit &H10 of x(j), then bit &H20 of x(j+1). All other
            ' bits are ignored.
            If frmGlobal.dataAcquisitionSaveList(8) And &H80 Then
                tmpULong = x(j)
                If tmpULong And 16 Then                                                                             'Spark Knock Input
                    dataStr = dataStr & "1,"                                                                        'Cks Ewm=1
                Else
                    dataStr = dataStr & "0,"
                End If
                tmpULong = x(j + 1)
                If tmpULong And 32 Then                                                                             'Alert Input
                    dataStr = dataStr & "1,"                                                                        'Alert Input
                Else
                    dataStr = dataStr & "0,"
                End If
                j = j + 2
            End If

            ' The unsigned pair is divided by 10, then multiplied by 60 and divided by 88. Raw 880
            ' gives 88.0 and is written as "60.0,". Entry 9 bits &H1 through &H20 all use this
            ' formula.
            If frmGlobal.dataAcquisitionSaveList(9) And &H1 Then
                tmpFloat = (((x(j) * 256 + x(j + 1)) / 10.0) * 60) / 88.0
                dataStr = dataStr & Format(tmpFloat, "0.0") & ","
                j = j + 2
            End If

            ' Same divide-by-10, times 60, divided by 88 formula, read from the next slot.
            If frmGlobal.dataAcquisitionSaveList(9) And &H2 Then
                tmpFloat = (((x(j) * 256 + x(j + 1)) / 10.0) * 60) / 88.0
                dataStr = dataStr & Format(tmpFloat, "0.0") & ","
                j = j + 2
            End If

            ' Same formula again, for entry 9 bit &H4.
            If frmGlobal.dataAcquisitionSaveList(9) And &H4 Then
                tmpFloat = (((x(j) * 256 + x(j + 1)) / 10.0) * 60) / 88.0
                dataStr = dataStr & Format(tmpFloat, "0.0") & ","
                j = j + 2
            End If

            If frmGlobal.dataAcquisitionSaveList(9) And &H8 Then
                tmpFloat = (((x(j) * 256 + x(j + 1)) / 10.0) * 60) / 88.0                                           'Cadence inst
                dataStr = dataStr & Format(tmpFloat, "0.0") & ","
                j = j + 2
            End If

            If frmGlobal.dataAcquisitionSaveList(9) And &H10 Then
                tmpFloat = (((x(j) * 256 + x(j + 1)) / 10.0) * 60) / 88.0                                           'Cadence avg
                dataStr = dataStr & Format(tmpFloat, "0.0") & ","
                j = j + 2
            End If

            If frmGlobal.dataAcquisitionSaveList(9) And &H20 Then
                tmpFloat = (((x(j) * 256 + x(j + 1)) / 10.0) * 60) / 88.0                                           'Cadence big ring
                dataStr = dataStr & Format(tmpFloat, "0.0") & ","
                j = j + 2
            End If

            ' Signed value divided by 10 with one decimal.
            If frmGlobal.dataAcquisitionSaveList(9) And &H40 Then                                                   'DistanceOdo
                tmpFloat = frmEthernet.SignedIntConversion(x(j), x(j + 1)) / 10.0
                dataStr = dataStr & Format(tmpFloat, "0.0") & ","
                j = j + 2
            End If

            If frmGlobal.dataAcquisitionSaveList(9) And &H80 Then                                                   'DistanceTrip
                tmpFloat = frmEthernet.SignedIntConversion(x(j), x(j + 1)) / 10.0
                dataStr = dataStr & Format(tmpFloat, "0.0") & ","
                j = j + 2
            End If

            ' Entry 10 bit &H1 is the signed pair with no division, written with one decimal.
            If frmGlobal.dataAcquisitionSaveList(10) And &H1 Then                                                   'PID Error
                tmpFloat = frmEthernet.SignedIntConversion(x(j), x(j + 1))
                dataStr = dataStr & Format(tmpFloat, "0.0") & ","
                j = j + 2
            End If

            ' Unsigned value divided by 10.
            If frmGlobal.dataAcquisitionSaveList(10) And &H2 Then                                                   'PID FF
                tmpFloat = (x(j) * 256 + x(j + 1)) / 10.0
                dataStr = dataStr & Format(tmpFloat, "0.0") & ","
                j = j + 2
            End If

            If frmGlobal.dataAcquisitionSaveList(10) And &H4 Then
                tmpFloat = (x(j) * 256 + x(j + 1)) / 10.0                                                          'PID Manual
                dataStr = dataStr & Format(tmpFloat, "0.0") & ","
                j = j + 2
            End If

            ' The unsigned pair is divided by 1000 and then passed through fixLambda before being
            ' written with F2. Raw 1000 gives 1.000 going into fixLambda.
            If frmGlobal.dataAcquisitionSaveList(10) And &H8 Then
                tmpFloat = (x(j) * 256 + x(j + 1)) / 1000.0                                                         'Lambda Meas 1
                tmpFloat = fixLambda(tmpFloat)
                dataStr = dataStr & Format(tmpFloat, "F2") & ","
                j = j + 2
            End If

            ' Same divide-by-1000 and fixLambda path, read from the next slot.
            If frmGlobal.dataAcquisitionSaveList(10) And &H10 Then
                tmpFloat = (x(j) * 256 + x(j + 1)) / 1000.0                                                         'Lambda Meas 2
                tmpFloat = fixLambda(tmpFloat)
                dataStr = dataStr & Format(tmpFloat, "F2") & ","
                j = j + 2
            End If

            ' Same divide-by-1000 and fixLambda path, read from the next slot.
            If frmGlobal.dataAcquisitionSaveList(10) And &H20 Then
                tmpFloat = (x(j) * 256 + x(j + 1)) / 1000.0                                                         'Lambda Meas 3
                tmpFloat = fixLambda(tmpFloat)
                dataStr = dataStr & Format(tmpFloat, "F2") & ","
                j = j + 2
            End If

            ' Unlike the three blocks above, the pair is read as signed. The value is still
            ' divided by 1000 and sent through fixLambda.
            If frmGlobal.dataAcquisitionSaveList(10) And &H40 Then
                tmpFloat = frmEthernet.SignedIntConversion(x(j), x(j + 1)) / 1000.0                                 'LTFT
                tmpFloat = fixLambda(tmpFloat)
                dataStr = dataStr & Format(tmpFloat, "F2") & ","
                j = j + 2
            End If

            ' Signed divide-by-1000 path with fixLambda, the same as the block above.
            If frmGlobal.dataAcquisitionSaveList(10) And &H80 Then
                tmpFloat = frmEthernet.SignedIntConversion(x(j), x(j + 1)) / 1000.0                                 'STFT
                tmpFloat = fixLambda(tmpFloat)
                dataStr = dataStr & Format(tmpFloat, "F2") & ","
                j = j + 2
            End If

            If frmGlobal.dataAcquisitionSaveList(11) And &H1 Then
                ' This slot is little-endian, low byte first, unlike the slots around it.
                ' x(j)=&H10 and x(j+1)=&H02 give 16+512 = 528, written as "528,".
                tmpFloat = x(j) + x(j + 1) * 256
                dataStr = dataStr & Format(tmpFloat, "F0") & ","
                j = j + 2
            End If

            ' Signed value divided by 10 with F1 formatting. Raw -37 gives "-3.7,".
            If frmGlobal.dataAcquisitionSaveList(11) And &H2 Then
                tmpFloat = frmEthernet.SignedIntConversion(x(j), x(j + 1)) / 10.0
                dataStr = dataStr & Format(tmpFloat, "F1") & ","
                j = j + 2
            End If

            If frmGlobal.dataAcquisitionSaveList(11) And &H4 Then
                tmpFloat = frmEthernet.SignedIntConversion(x(j), x(j + 1)) / 10.0
                dataStr = dataStr & Format(tmpFloat, "F1") & ","
                j = j + 2
            End If

            If frmGlobal.dataAcquisitionSaveList(11) And &H8 Then
                tmpFloat = frmEthernet.SignedIntConversion(x(j), x(j + 1)) / 10.0
                dataStr = dataStr & Format(tmpFloat, "F1") & ","
                j = j + 2
            End If

            ' Each byte is halved separately into its own column, so one slot adds two columns.
            ' x(j)=7 and x(j+1)=120 give "3.5,60.0,". Entry 11 bits &H10 through &H80 all use this
            ' layout.
            If frmGlobal.dataAcquisitionSaveList(11) And &H10 Then
                dataStr = dataStr & Format(x(j) / 2.0, "0.0") & ","                      'DlogCurrenWaypoint
                dataStr = dataStr & Format(x(j + 1) / 2.0, "0.0") & ","                  'DlogProgrammedSpeed
                j = j + 2
            End If

            ' Two columns, each byte halved on its own.
            If frmGlobal.dataAcquisitionSaveList(11) And &H20 Then
                dataStr = dataStr & Format(x(j) / 2.0, "0.0") & ","                     'NextCurrenWaypoint
                dataStr = dataStr & Format(x(j + 1) / 2.0, "0.0") & ","                 'NextProgrammedSpeed
                j = j + 2
            End If

            ' Two columns, each byte halved on its own.
            If frmGlobal.dataAcquisitionSaveList(11) And &H40 Then
                dataStr = dataStr & Format(x(j) / 2.0, "0.0") & ","                     'LastCurrenWaypoint
                dataStr = dataStr & Format(x(j + 1) / 2.0, "0.0") & ","                 'LastProgrammedSpeed
                j = j + 2
            End If

            ' Two columns, each byte halved on its own.
            If frmGlobal.dataAcquisitionSaveList(11) And &H80 Then
                dataStr = dataStr & Format(x(j) / 2.0, "0.0") & ","                     'InitialCETCurrenWaypoint
                dataStr = dataStr & Format(x(j + 1) / 2.0, "0.0") & ","                 'InitialCETProgrammedSpeed
                j = j + 2
            End If

            ' The unsigned pair is divided by 1000 with two decimals, so raw 500 gives "0.50,".
            ' Entry 12 bit &H1 through entry 13 bit &H8 all use this rule.
            If frmGlobal.dataAcquisitionSaveList(12) And &H1 Then
                tmpFloat = (x(j) * 256 + x(j + 1)) / 1000.0                             'O2 Front1 L
                dataStr = dataStr & Format(tmpFloat, "0.00") & ","
                j = j + 2
            End If

            If frmGlobal.dataAcquisitionSaveList(12) And &H2 Then
                tmpFloat = (x(j) * 256 + x(j + 1)) / 1000.0                             'O2 REAR 1 L
                dataStr = dataStr & Format(tmpFloat, "0.00") & ","
                j = j + 2
            End If

            If frmGlobal.dataAcquisitionSaveList(12) And &H4 Then
                tmpFloat = (x(j) * 256 + x(j + 1)) / 1000.0                             'O2 Front2 L
                dataStr = dataStr & Format(tmpFloat, "0.00") & ","
                j = j + 2
            End If

            If frmGlobal.dataAcquisitionSaveList(12) And &H8 Then
                tmpFloat = (x(j) * 256 + x(j + 1)) / 1000.0                             'O2 REAR 2 L
                dataStr = dataStr & Format(tmpFloat, "0.00") & ","
                j = j + 2
            End If

            If frmGlobal.dataAcquisitionSaveList(12) And &H10 Then
                tmpFloat = (x(j) * 256 + x(j + 1)) / 1000.0                             'O2 FRONT3 L
                dataStr = dataStr & Format(tmpFloat, "0.00") & ","
                j = j + 2
            End If

            If frmGlobal.dataAcquisitionSaveList(12) And &H20 Then
                tmpFloat = (x(j) * 256 + x(j + 1)) / 1000.0                             'O2 REAR 3 L
                dataStr = dataStr & Format(tmpFloat, "0.00") & ","
                j = j + 2
            End If

            If frmGlobal.dataAcquisitionSaveList(12) And &H40 Then
                tmpFloat = (x(j) * 256 + x(j + 1)) / 1000.0                             'O2 FRONT4 L
                dataStr = dataStr & Format(tmpFloat, "0.00") & ","
                j = j + 2
            End If

            If frmGlobal.dataAcquisitionSaveList(12) And &H80 Then
                tmpFloat = (x(j) * 256 + x(j + 1)) / 1000.0                             'O2 REAR 4 L
                dataStr = dataStr & Format(tmpFloat, "0.00") & ","
                j = j + 2
            End If

            ' Entry 13 continues the divide-by-1000 rule for its low four bits.
            If frmGlobal.dataAcquisitionSaveList(13) And &H1 Then
                tmpFloat = (x(j) * 256 + x(j + 1)) / 1000.0                             'O2 FRONT5
                dataStr = dataStr & Format(tmpFloat, "0.00") & ","
                j = j + 2
            End If

            If frmGlobal.dataAcquisitionSaveList(13) And &H2 Then
                tmpFloat = (x(j) * 256 + x(j + 1)) / 1000.0                             'O2 REAR 5
                dataStr = dataStr & Format(tmpFloat, "0.00") & ","
                j = j + 2
            End If

            If frmGlobal.dataAcquisitionSaveList(13) And &H4 Then
                tmpFloat = (x(j) * 256 + x(j + 1)) / 1000.0                             'O2 FRONT6
                dataStr = dataStr & Format(tmpFloat, "0.00") & ","
                j = j + 2
            End If

            If frmGlobal.dataAcquisitionSaveList(13) And &H8 Then
                tmpFloat = (x(j) * 256 + x(j + 1)) / 1000.0                             'O2 REAR 6
                dataStr = dataStr & Format(tmpFloat, "0.00") & ","
                j = j + 2
            End If

            ' Writes fixed text without reading the slot. j still moves by 2, so the fields after
            ' it keep their byte positions and the column count stays the same.
            If frmGlobal.dataAcquisitionSaveList(13) And &H10 Then
                dataStr = dataStr & "-99.0,"
                j = j + 2
            End If

            If frmGlobal.dataAcquisitionSaveList(13) And &H20 Then
                dataStr = dataStr & "-99.0,"
                j = j + 2
            End If

            If frmGlobal.dataAcquisitionSaveList(13) And &H40 Then
                dataStr = dataStr & "-99.0,"
                j = j + 2
            End If

            If frmGlobal.dataAcquisitionSaveList(13) And &H80 Then
                dataStr = dataStr & "-99.0,"
                j = j + 2
            End If

            ' Entry 14 bits &H1 to &H8 are signed whole numbers, and bits &H10 to &H80 are
            ' unsigned whole numbers.
            If frmGlobal.dataAcquisitionSaveList(14) And &H1 Then
                tmpFloat = frmEthernet.SignedIntConversion(x(j), x(j + 1))
                dataStr = dataStr & Format(tmpFloat, "0") & ","
                j = j + 2
            End If

            If frmGlobal.dataAcquisitionSaveList(14) And &H2 Then
                tmpFloat = frmEthernet.SignedIntConversion(x(j), x(j + 1))                  'WGDC per filter No Results
                dataStr = dataStr & Format(tmpFloat, "0") & ","                                                    'Substitute in LTFT and STFT
                j = j + 2                                                                           'During Fix Run
            End If

            If frmGlobal.dataAcquisitionSaveList(14) And &H4 Then
                tmpFloat = frmEthernet.SignedIntConversion(x(j), x(j + 1))                  'GBC Per filter No Results
                dataStr = dataStr & Format(tmpFloat, "0") & ","
                j = j + 2
            End If

            If frmGlobal.dataAcquisitionSaveList(14) And &H8 Then
                tmpFloat = frmEthernet.SignedIntConversion(x(j), x(j + 1))                    'ICSC Per filter
                dataStr = dataStr & Format(tmpFloat, "0") & ","
                j = j + 2
            End If

            ' Unsigned raw value written as an integer.
            If frmGlobal.dataAcquisitionSaveList(14) And &H10 Then
                tmpFloat = (x(j) * 256 + x(j + 1))
                dataStr = dataStr & Format(tmpFloat, "0") & ","                             'Ign Def
                j = j + 2
            End If

            If frmGlobal.dataAcquisitionSaveList(14) And &H20 Then
                tmpFloat = (x(j) * 256 + x(j + 1))
                dataStr = dataStr & Format(tmpFloat, "0") & ","                             'Avg Ign Def
                j = j + 2
            End If

            If frmGlobal.dataAcquisitionSaveList(14) And &H40 Then
                tmpFloat = x(j) * 256 + x(j + 1)
                dataStr = dataStr & Format(tmpFloat, "0") & ","
                j = j + 2
            End If

            If frmGlobal.dataAcquisitionSaveList(14) And &H80 Then
                tmpFloat = x(j) * 256 + x(j + 1)                                'GBC V2 per filter
                dataStr = dataStr & Format(tmpFloat, "0") & ","
                j = j + 2
            End If
            '15 pwm
            tmpStr = "F0"
            ' tmpStr is set to "F0" just before entry 15. Each PWM block passes its channel index
            ' and tmpStr to calPwmCtrlData, multiplies the signed pair by the result, and formats
            ' with whatever tmpStr holds at the Format call.
            If frmGlobal.dataAcquisitionSaveList(15) And &H1 Then
                tmpFloat = frmEthernet.SignedIntConversion(x(j), x(j + 1)) * calPwmCtrlData(0, tmpStr)
                dataStr = dataStr & Format(tmpFloat, tmpStr) & ","                              'Pwm 1 Duty Input filter
                j = j + 2
            End If

            ' PWM channel index 1 is handled the same way as channel 0.
            If frmGlobal.dataAcquisitionSaveList(15) And &H2 Then
                tmpFloat = frmEthernet.SignedIntConversion(x(j), x(j + 1)) * calPwmCtrlData(1, tmpStr)       'Pwm 2 Duty Input filter
                dataStr = dataStr & Format(tmpFloat, tmpStr) & ","
                j = j + 2
            End If

            If frmGlobal.dataAcquisitionSaveList(15) And &H4 Then
                tmpFloat = frmEthernet.SignedIntConversion(x(j), x(j + 1)) * calPwmCtrlData(2, tmpStr)       'Pwm 3 Duty Input filter
                dataStr = dataStr & Format(tmpFloat, tmpStr) & ","
                j = j + 2
            End If

            If frmGlobal.dataAcquisitionSaveList(15) And &H8 Then
                tmpFloat = frmEthernet.SignedIntConversion(x(j), x(j + 1)) * calPwmCtrlData(3, tmpStr)       'Pwm 4 Duty Input filter
                dataStr = dataStr & Format(tmpFloat, tmpStr) & ","
                j = j + 2
            End If

            If frmGlobal.dataAcquisitionSaveList(15) And &H10 Then
                tmpFloat = frmEthernet.SignedIntConversion(x(j), x(j + 1)) * calPwmCtrlData(4, tmpStr)       'Pwm 5 Duty Input filter
                dataStr = dataStr & Format(tmpFloat, tmpStr) & ","
                j = j + 2
            End If

            If frmGlobal.dataAcquisitionSaveList(15) And &H20 Then
                tmpFloat = frmEthernet.SignedIntConversion(x(j), x(j + 1)) * calPwmCtrlData(5, tmpStr)       'Pwm 6 Duty Input filter
                dataStr = dataStr & Format(tmpFloat, tmpStr) & ","
                j = j + 2
            End If

            If frmGlobal.dataAcquisitionSaveList(15) And &H40 Then
                tmpFloat = frmEthernet.SignedIntConversion(x(j), x(j + 1)) * calPwmCtrlData(6, tmpStr)       'Pwm 7 Duty Input filter
                dataStr = dataStr & Format(tmpFloat, tmpStr) & ","
                j = j + 2
            End If

            If frmGlobal.dataAcquisitionSaveList(15) And &H80 Then
                tmpFloat = frmEthernet.SignedIntConversion(x(j), x(j + 1)) * calPwmCtrlData(7, tmpStr)       'Pwm 8 Duty Input filter
                dataStr = dataStr & Format(tmpFloat, tmpStr) & ","
                j = j + 2
            End If

            ' Entry 16 slots are all signed, divided by 1000 and written with two decimals. Raw
            ' -1500 gives "-1.50,".
            If frmGlobal.dataAcquisitionSaveList(16) And &H1 Then                                   'Last 5 Degs
                tmpFloat = (frmEthernet.SignedIntConversion(x(j), x(j + 1)) / 1000.0)
                dataStr = dataStr & Format(tmpFloat, "0.00") & ","
                j = j + 2
            End If

            If frmGlobal.dataAcquisitionSaveList(16) And &H2 Then                                   'Next - Last 5 Degs
                tmpFloat = (frmEthernet.SignedIntConversion(x(j), x(j + 1)) / 1000.0)
                dataStr = dataStr & Format(tmpFloat, "0.00") & ","
                j = j + 2
            End If

            If frmGlobal.dataAcquisitionSaveList(16) And &H4 Then                                   'Next - Next Next 5 Degs
                tmpFloat = (frmEthernet.SignedIntConversion(x(j), x(j + 1)) / 1000.0)
                dataStr = dataStr & Format(tmpFloat, "0.00") & ","
                j = j + 2
            End If

            If frmGlobal.dataAcquisitionSaveList(16) And &H8 Then                                   'Next - Next Next Next 5 Degs
                tmpFloat = (frmEthernet.SignedIntConversion(x(j), x(j + 1)) / 1000.0)
                dataStr = dataStr & Format(tmpFloat, "0.00") & ","
                j = j + 2
            End If

            If frmGlobal.dataAcquisitionSaveList(16) And &H10 Then                                   'Next - Next Next Next 5 Degs
                tmpFloat = (frmEthernet.SignedIntConversion(x(j), x(j + 1)) / 1000.0)
                dataStr = dataStr & Format(tmpFloat, "0.00") & ","
                j = j + 2
            End If

            If frmGlobal.dataAcquisitionSaveList(16) And &H20 Then                                   'engine position ugly type
                tmpFloat = (frmEthernet.SignedIntConversion(x(j), x(j + 1)) / 1000.0)
                dataStr = dataStr & Format(tmpFloat, "0.00") & ","
                j = j + 2
            End If

            If frmGlobal.dataAcquisitionSaveList(16) And &H40 Then
                tmpFloat = (frmEthernet.SignedIntConversion(x(j), x(j + 1)) / 1000.0)
                dataStr = dataStr & Format(tmpFloat, "0.00") & ","
                j = j + 2
            End If

            If frmGlobal.dataAcquisitionSaveList(16) And &H80 Then
                tmpFloat = (frmEthernet.SignedIntConversion(x(j), x(j + 1)) / 1000.0)
                dataStr = dataStr & Format(tmpFloat, "0.00") & ","
                j = j + 2
            End If

            '17 pwm hz
            If frmGlobal.dataAcquisitionSaveList(17) And &H1 Then
                ' Entry 17 reuses tmpStr from entry 15 without resetting it to "F0". The unsigned
                ' pair, not the signed one, is multiplied by calPwmCtrlData for the same channel
                ' index.
                tmpFloat = ((x(j) * 256 + x(j + 1))) * calPwmCtrlData(0, tmpStr)                        'Pwm 1 Hz filter
                dataStr = dataStr & Format(tmpFloat, tmpStr) & ","
                j = j + 2
            End If

            If frmGlobal.dataAcquisitionSaveList(17) And &H2 Then
                tmpFloat = (x(j) * 256 + x(j + 1)) * calPwmCtrlData(1, tmpStr)                        'Pwm 2 Hz filter
                dataStr = dataStr & Format(tmpFloat, tmpStr) & ","
                j = j + 2
            End If

            If frmGlobal.dataAcquisitionSaveList(17) And &H4 Then
                tmpFloat = (x(j) * 256 + x(j + 1)) * calPwmCtrlData(2, tmpStr)                        'Pwm 3 Hz filter
                dataStr = dataStr & Format(tmpFloat, tmpStr) & ","
                j = j + 2
            End If

            If frmGlobal.dataAcquisitionSaveList(17) And &H8 Then
                tmpFloat = (x(j) * 256 + x(j + 1)) * calPwmCtrlData(3, tmpStr)                        'Pwm 4 Hz filter
                dataStr = dataStr & Format(tmpFloat, tmpStr) & ","
                j = j + 2
            End If

            If frmGlobal.dataAcquisitionSaveList(17) And &H10 Then
                tmpFloat = (x(j) * 256 + x(j + 1)) * calPwmCtrlData(4, tmpStr)                        'Pwm 5 Hz filter
                dataStr = dataStr & Format(tmpFloat, tmpStr) & ","
                j = j + 2
            End If

            If frmGlobal.dataAcquisitionSaveList(17) And &H20 Then
                tmpFloat = (x(j) * 256 + x(j + 1)) * calPwmCtrlData(5, tmpStr)                        'Pwm 6 Hz filter
                dataStr = dataStr & Format(tmpFloat, tmpStr) & ","
                j = j + 2
            End If

            If frmGlobal.dataAcquisitionSaveList(17) And &H40 Then
                tmpFloat = (x(j) * 256 + x(j + 1)) * calPwmCtrlData(6, tmpStr)                        'Pwm 7 Hz filter
                dataStr = dataStr & Format(tmpFloat, tmpStr) & ","
                j = j + 2
            End If

            If frmGlobal.dataAcquisitionSaveList(17) And &H80 Then
                tmpFloat = (x(j) * 256 + x(j + 1)) * calPwmCtrlData(7, tmpStr)                        'Pwm 8 Hz filter
                dataStr = dataStr & Format(tmpFloat, tmpStr) & ","
                j = j + 2
            End If

            ' Entry 18 bit &H1 is signed and divided by 10 with one decimal.
            If frmGlobal.dataAcquisitionSaveList(18) And &H1 Then
                tmpFloat = (frmEthernet.SignedIntConversion(x(j), x(j + 1)) / 10.0)
                dataStr = dataStr & Format(tmpFloat, "0.0") & ","
                j = j + 2
            End If

            ' Signed value divided by 100 with two decimals.
            If frmGlobal.dataAcquisitionSaveList(18) And &H2 Then
                tmpFloat = (frmEthernet.SignedIntConversion(x(j), x(j + 1)) / 100.0)
                dataStr = dataStr & Format(tmpFloat, "0.00") & ","
                j = j + 2
            End If

            ' Signed value divided by 10. Bits &H4 through &H20 of entry 18 share this rule.
            If frmGlobal.dataAcquisitionSaveList(18) And &H4 Then
                tmpFloat = (frmEthernet.SignedIntConversion(x(j), x(j + 1)) / 10.0)
                dataStr = dataStr & Format(tmpFloat, "0.0") & ","
                j = j + 2
            End If

            If frmGlobal.dataAcquisitionSaveList(18) And &H8 Then
                tmpFloat = frmEthernet.SignedIntConversion(x(j), x(j + 1)) / 10.0
                dataStr = dataStr & Format(tmpFloat, "0.0") & ","
                j = j + 2
            End If

            If frmGlobal.dataAcquisitionSaveList(18) And &H10 Then
                tmpFloat = frmEthernet.SignedIntConversion(x(j), x(j + 1)) / 10.0
                dataStr = dataStr & Format(tmpFloat, "0.0") & ","
                j = j + 2
            End If

            If frmGlobal.dataAcquisitionSaveList(18) And &H20 Then
                tmpFloat = frmEthernet.SignedIntConversion(x(j), x(j + 1)) / 10.0
                dataStr = dataStr & Format(tmpFloat, "0.0") & ","
                j = j + 2
            End If

            ' Signed value with no division, written as an integer. Bit &H80 is the same.
            If frmGlobal.dataAcquisitionSaveList(18) And &H40 Then
                tmpFloat = frmEthernet.SignedIntConversion(x(j), x(j + 1))
                dataStr = dataStr & Format(tmpFloat, "0") & ","
                j = j + 2
            End If

            If frmGlobal.dataAcquisitionSaveList(18) And &H80 Then
                tmpFloat = frmEthernet.SignedIntConversion(x(j), x(j + 1))
                dataStr = dataStr & Format(tmpFloat, "0") & ","
                j = j + 2
            End If

            ' Entry 19 slots are all signed, divided by 10 and written with one decimal.
            If frmGlobal.dataAcquisitionSaveList(19) And &H1 Then
                tmpFloat = frmEthernet.SignedIntConversion(x(j), x(j + 1)) / 10.0
                dataStr = dataStr & Format(tmpFloat, "0.0") & ","
                j = j + 2
            End If

            If frmGlobal.dataAcquisitionSaveList(19) And &H2 Then
                tmpFloat = frmEthernet.SignedIntConversion(x(j), x(j + 1)) / 10.0
                dataStr = dataStr & Format(tmpFloat, "0.0") & ","
                j = j + 2
            End If

            If frmGlobal.dataAcquisitionSaveList(19) And &H4 Then
                tmpFloat = frmEthernet.SignedIntConversion(x(j), x(j + 1)) / 10.0
                dataStr = dataStr & Format(tmpFloat, "0.0") & ","
                j = j + 2
            End If

            If frmGlobal.dataAcquisitionSaveList(19) And &H8 Then
                tmpFloat = frmEthernet.SignedIntConversion(x(j), x(j + 1)) / 10.0
                dataStr = dataStr & Format(tmpFloat, "0.0") & ","
                j = j + 2
            End If

            If frmGlobal.dataAcquisitionSaveList(19) And &H10 Then
                tmpFloat = frmEthernet.SignedIntConversion(x(j), x(j + 1)) / 10.0
                dataStr = dataStr & Format(tmpFloat, "0.0") & ","
                j = j + 2
            End If

            If frmGlobal.dataAcquisitionSaveList(19) And &H20 Then
                tmpFloat = frmEthernet.SignedIntConversion(x(j), x(j + 1)) / 10.0
                dataStr = dataStr & Format(tmpFloat, "0.0") & ","
                j = j + 2
            End If

            If frmGlobal.dataAcquisitionSaveList(19) And &H40 Then                              '20
                tmpFloat = frmEthernet.SignedIntConversion(x(j), x(j + 1)) / 10.0
                dataStr = dataStr & Format(tmpFloat, "0.0") & ","
                j = j + 2
            End If

            If frmGlobal.dataAcquisitionSaveList(19) And &H80 Then                              ' MAT
                tmpFloat = frmEthernet.SignedIntConversion(x(j), x(j + 1)) / 10.0
                dataStr = dataStr & Format(tmpFloat, "0.0") & ","
                j = j + 2
            End If

            ' Entry 20 slots are all signed, divided by 10 and written with one decimal.
            If frmGlobal.dataAcquisitionSaveList(20) And &H1 Then                               'Intake Air Temp Mark n
                tmpFloat = frmEthernet.SignedIntConversion(x(j), x(j + 1)) / 10.0
                dataStr = dataStr & Format(tmpFloat, "0.0") & ","
                j = j + 2
            End If

            If frmGlobal.dataAcquisitionSaveList(20) And &H2 Then                               'Oil Temp Mark n
                tmpFloat = frmEthernet.SignedIntConversion(x(j), x(j + 1)) / 10.0
                dataStr = dataStr & Format(tmpFloat, "0.0") & ","
                j = j + 2
            End If

            If frmGlobal.dataAcquisitionSaveList(20) And &H4 Then                              'Knock ENA Mark n
                tmpFloat = frmEthernet.SignedIntConversion(x(j), x(j + 1)) / 10.0
                dataStr = dataStr & Format(tmpFloat, "0.0") & ","
                j = j + 2
            End If

            If frmGlobal.dataAcquisitionSaveList(20) And &H8 Then                              'Knock ENB Mark n
                tmpFloat = frmEthernet.SignedIntConversion(x(j), x(j + 1)) / 10.0
                dataStr = dataStr & Format(tmpFloat, "0.0") & ","
                j = j + 2
            End If

            If frmGlobal.dataAcquisitionSaveList(20) And &H10 Then                              'Km/h by VSS 1
                tmpFloat = frmEthernet.SignedIntConversion(x(j), x(j + 1)) / 10.0
                dataStr = dataStr & Format(tmpFloat, "0.0") & ","
                j = j + 2
            End If

            If frmGlobal.dataAcquisitionSaveList(20) And &H20 Then                               'Km/h by VSS 2
                tmpFloat = frmEthernet.SignedIntConversion(x(j), x(j + 1)) / 10.0
                dataStr = dataStr & Format(tmpFloat, "0.0") & ","
                j = j + 2
            End If

            If frmGlobal.dataAcquisitionSaveList(20) And &H40 Then                              'Knock MPU A Mk
                tmpFloat = frmEthernet.SignedIntConversion(x(j), x(j + 1)) / 10.0
                dataStr = dataStr & Format(tmpFloat, "0.0") & ","
                j = j + 2
            End If

            If frmGlobal.dataAcquisitionSaveList(20) And &H80 Then                              'Knock MPU B mk
                tmpFloat = frmEthernet.SignedIntConversion(x(j), x(j + 1)) / 10.0
                dataStr = dataStr & Format(tmpFloat, "0.0") & ","
                j = j + 2
            End If

            ' Entry 21 bits &H1 and &H2 are signed and divided by 10.
            If frmGlobal.dataAcquisitionSaveList(21) And &H1 Then                         'Knock MPU Affected rpm
                tmpFloat = frmEthernet.SignedIntConversion(x(j), x(j + 1)) / 10.0
                dataStr = dataStr & Format(tmpFloat, "0.0") & ","
                j = j + 2
            End If

            If frmGlobal.dataAcquisitionSaveList(21) And &H2 Then                         'Knock MPU Affected rpm
                tmpFloat = frmEthernet.SignedIntConversion(x(j), x(j + 1)) / 10.0
                dataStr = dataStr & Format(tmpFloat, "0.0") & ","
                j = j + 2
            End If

            ' Bits &H4 through &H20 of entry 21 are unsigned raw integers.
            If frmGlobal.dataAcquisitionSaveList(21) And &H4 Then                                     'CKP Period Knock Cyl 1-2
                tmpFloat = (x(j) * 256 + x(j + 1))
                dataStr = dataStr & Format(tmpFloat, "0") & ","
                j = j + 2
            End If

            If frmGlobal.dataAcquisitionSaveList(21) And &H8 Then                                     'CKP Period Knock Cyl 3-4
                tmpFloat = (x(j) * 256 + x(j + 1))
                dataStr = dataStr & Format(tmpFloat, "0") & ","
                j = j + 2
            End If

            If frmGlobal.dataAcquisitionSaveList(21) And &H10 Then                                     'CKP Period Knock Cyl 5-6
                tmpFloat = (x(j) * 256 + x(j + 1))
                dataStr = dataStr & Format(tmpFloat, "0") & ","
                j = j + 2
            End If

            If frmGlobal.dataAcquisitionSaveList(21) And &H20 Then                                     'CKP Period Knock Cyl 7-8
                tmpFloat = (x(j) * 256 + x(j + 1))
                dataStr = dataStr & Format(tmpFloat, "0") & ","
                j = j + 2
            End If

            ' Writes "99" without reading the slot, but still advances j by 2. The same is done
            ' for bit &H80.
            If frmGlobal.dataAcquisitionSaveList(21) And &H40 Then
                dataStr = dataStr & "99" & ","
                j = j + 2
            End If

            If frmGlobal.dataAcquisitionSaveList(21) And &H80 Then
                dataStr = dataStr & "99" & ","
                j = j + 2
            End If

        Else
            ' Start packets, and packets whose first eight bytes are all 255, produce an empty
            ' string, so an empty result marks a packet that carries no row.
            dataStr = ""
        End If
        ' A decoded row always begins with the time column and ends with a trailing comma after
        ' the last selected field.
        Return (dataStr)
    End Function
#End Region
End Class
