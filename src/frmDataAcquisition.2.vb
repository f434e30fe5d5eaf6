Partial Public Class frmDataAcquisition
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Decodes the header of a data-logger file held in x. Returns the comma-separated column
    ''' header, which starts with the time column and ends with a trailing comma. The header has
    ''' four sections starting at offsets 0, 256, 512 and 768. Each opens with a two-byte marker.
    ''' The first three are parsed into the dataAcquisition fields and the fourth is only checked. x
    ''' must hold at least 770 bytes, or an IndexOutOfRangeException is thrown. On any marker
    ''' mismatch a critical message is shown and "" is returned.
    ''' </summary>
    Private Function DecodeFileHeader(ByVal x() As Byte) As String
        ' i and j are reused as loop counters in every section. In the channel loops i picks the
        ' channel and j the byte. The user-input name loop swaps them, so there j picks the input
        ' and i the byte within its name.
        Dim i As Integer
        Dim j As Integer
        ' index is the read cursor into x. It advances field by field inside a section, then is
        ' set to a fixed offset (256, 512, 768) before each later section. A miscount inside one
        ' section therefore cannot shift where the next section is read.
        Dim index As Integer
        ' valid carries the outcome of each marker check forward. A section is parsed only while
        ' it is still True, and the column header is built only if it survives all four checks.
        Dim valid As Boolean

        ' Section 0 tests only its own marker and not valid, so this starting value is what lets
        ' the later sections run when section 0 passes.
        valid = True
        ' Stays empty unless the section 0 marker matches.
        DecodeFileHeader = ""

        ' Reset on every call. The 1 counts the time column, so the count is 1 when the file is
        ' rejected. It then grows by one per enabled save-list bit.
        dataAcquisitionListCount = 1 'time is the first column

        ' Section 0 layout: x(2) is the file number, x(3..14) are save-list bytes 0 to 11,
        ' x(15..19) are unit and enable bytes, x(20) is skipped, and the channel tables start at
        ' x(21). The last byte this section reads is x(254), so it stays clear of the next marker
        ' at 256.
        If (x(0) = &HAA) And (x(1) = &H55) Then
            ' Assigning to the function name sets the return value. Every later label is appended
            ' to this string, so the time column stays first in any header that is returned.
            DecodeFileHeader = "Time (sec),"
            ' Taken from the byte right after the marker, so the file number can only be 0 to 255.
            dataAcquisitionFileNumber = x(2)

            ' Save-list bytes are split across section 0: bytes 0-11 here, 12-14 at x(221..223),
            ' 15-19 at x(232..236) and 20-21 at x(253..254). Each bit of each byte enables one
            ' logged item.
            dataAcquisitionSaveList(0) = x(3)
            ' Each save-list byte is copied unchanged. The column tests near the end read these
            ' copies, not x, so the header reflects exactly the bits stored here.
            dataAcquisitionSaveList(1) = x(4)
            dataAcquisitionSaveList(2) = x(5)
            dataAcquisitionSaveList(3) = x(6)
            dataAcquisitionSaveList(4) = x(7)
            dataAcquisitionSaveList(5) = x(8)
            dataAcquisitionSaveList(6) = x(9)
            dataAcquisitionSaveList(7) = x(10)
            dataAcquisitionSaveList(8) = x(11)
            dataAcquisitionSaveList(9) = x(12)
            dataAcquisitionSaveList(10) = x(13)
            ' x(14) is the last of this run. Save-list byte 12 is not at x(15); it comes from
            ' x(221) further down.
            dataAcquisitionSaveList(11) = x(14)

            ' These select the header units. 0 gives F for temperature and psi for pressure; any
            ' other value gives C and kPa.
            dataAcquisitionPressureType = x(15)
            dataAcquisitionTemperatureType = x(16)
            ' The analog and frequency enable bytes are stored but not consulted anywhere in this
            ' method. Channel columns depend only on save-list bits.
            dataAcquisitionAnalogEnable = x(17)
            dataAcquisitionFrequencyEnable = x(18)
            ' Stored from the file, but the speed label below follows
            ' engineData.systemDistanceType instead.
            dataAcquisitionDistanceType = x(19)

            ' Skips x(20).
            index = 21

            'Analog Name, scale, and offset
            i = 0
            ' Eight analog channels of 16 bytes each: an 8-byte name, a 4-byte scale and a 4-byte
            ' offset. 8 x 16 = 128 bytes, so index runs from 21 to 149.
            Do
                ' j restarts for each channel, so each channel's name, scale and offset come from
                ' consecutive bytes. Channel i begins at 21 + 16 x i. For example, channel 2
                ' begins at 53, with its name in 53 to 60, scale in 61 to 64 and offset in 65 to
                ' 68.
                j = 0
                ' Do...Loop Until runs the body before testing, so j takes 0 through 7, which is
                ' eight bytes.
                Do
                    ' nameArray for every analog channel must have at least eight elements
                    ' (indexes 0 to 7), or this assignment throws.
                    dataAcquisitionAnalogName(i).nameArray(j) = x(index)
                    index = index + 1
                    j = j + 1
                Loop Until (j > 7)
                ' Analog names are used as stored. Only the temperature branches in the header
                ' code trim them.
                dataAcquisitionAnalogName(i).nameString = ByteArrayToString(dataAcquisitionAnalogName(i).nameArray)

                ' The scale's four bytes follow the name directly. For channel 0 they are x(29) to
                ' x(32), and its offset is x(33) to x(36).
                j = 0
                Do
                    dataAcquisitionAnalogScale(i).calArray(j) = x(index)
                    index = index + 1
                    j = j + 1
                Loop Until (j > 3)
                j = 0
                Do
                    ' The offset closes the channel, so index ends each pass exactly 16 bytes past
                    ' where that channel began.
                    dataAcquisitionAnalogOffset(i).calArray(j) = x(index)
                    index = index + 1
                    j = j + 1
                Loop Until (j > 3)
                ' The byte order inside each 4-byte field is whatever ByteArrayToSingle expects.
                dataAcquisitionAnalogScale(i).calValue = ByteArrayToSingle(dataAcquisitionAnalogScale(i).calArray)
                ' Both conversions run only after all sixteen bytes of the channel are in place,
                ' so calValue is built from the calArray just filled for this channel.
                dataAcquisitionAnalogOffset(i).calValue = ByteArrayToSingle(dataAcquisitionAnalogOffset(i).calArray)

                ' After channel 7, i becomes 8 and the loop ends with index at 149, the first byte
                ' of the frequency block.
                i = i + 1
            Loop Until (i > 7)

            'Frequency Name and Scale
            i = 0
            ' Four frequency channels of 12 bytes each: an 8-byte name and a 4-byte scale, with no
            ' offset. 4 x 12 = 48 bytes, so index runs from 149 to 197.
            Do
                ' Frequency channel i begins at 149 + 12 x i. For example, channel 3 has its name
                ' in 185 to 192 and its scale in 193 to 196.
                j = 0
                Do
                    dataAcquisitionFrequencyName(i).nameArray(j) = x(index)
                    index = index + 1
                    j = j + 1
                Loop Until (j > 7)
                ' Like the analog names, frequency names are not trimmed here, so their header
                ' columns carry exactly what ByteArrayToString returned.
                dataAcquisitionFrequencyName(i).nameString = ByteArrayToString(dataAcquisitionFrequencyName(i).nameArray)

                j = 0
                Do
                    ' No offset block follows the scale, which is why a frequency channel takes 12
                    ' bytes rather than the analog channel's 16.
                    dataAcquisitionFrequencyScale(i).calArray(j) = x(index)
                    index = index + 1
                    j = j + 1
                Loop Until (j > 3)
                dataAcquisitionFrequencyScale(i).calValue = ByteArrayToSingle(dataAcquisitionFrequencyScale(i).calArray)

                ' When i reaches 4 the loop ends, leaving index at 197, the byte the next step
                ' skips.
                i = i + 1
            Loop Until (i > 3)

            ' Skips x(197). The type and channel pairs then fill x(198..213).
            index = index + 1
            i = 0
            ' Eight pairs of two bytes each, so index ends at 214.
            Do
                ' Pair i sits at x(198 + 2 x i) and x(199 + 2 x i), so pair 3 is x(204) and
                ' x(205). Both arrays need eight elements.
                dataAcquisitionUserType(i) = x(index)
                dataAcquisitionUserChannel(i) = x(index + 1)
                ' Stepping by two keeps each type byte paired with the channel byte right after
                ' it.
                index = index + 2
                i = i + 1
            Loop Until (i > 7)

            ' Read at index + 1, so x(214) is skipped and the display type comes from x(215).
            dataAcquisitionLambdaDisplayType = x(index + 1)
            ' Two bytes, high byte first, in hundredths. Example: 5 and 190 give 5 x 256 + 190 =
            ' 1470, and 1470 / 100 = 14.7. The / operator yields a Double, so the fraction
            ' survives the division. CInt makes the multiply Integer arithmetic, and the largest
            ' input 255 x 256 + 255 = 65535 fits.
            dataAcquisitionLambdaPrimaryStochRatio = ((CInt(x(index + 2)) * 256) + CInt(x(index + 3))) / 100
            ' With index at 214, the secondary ratio comes from x(218) and x(219), after the
            ' primary's x(216) and x(217). Two zero bytes give 0, and the possible results run
            ' from 0 to 655.35 in steps of 0.01.
            dataAcquisitionLambdaSecondaryStochRatio = ((CInt(x(index + 4)) * 256) + CInt(x(index + 5))) / 100

            ' x(220).
            dataAcquisitionUseSecondaryTables = x(index + 6)

            ' Save-list bytes 12-14 at x(221..223). Byte 12 and the low four bits of byte 13
            ' enable the twelve data expander columns, and byte 14 enables the extra columns.
            dataAcquisitionSaveList(12) = x(index + 7)
            ' These reads are relative to index = 214. Moving any earlier field in this section
            ' would shift save-list bytes 12 to 14 along with it.
            dataAcquisitionSaveList(13) = x(index + 8)
            dataAcquisitionSaveList(14) = x(index + 9)

            ' index becomes 224, where the eight analog range bytes start.
            index = index + 10

            ' Ranges for analog channels 0 to 7 come from x(224) to x(231), one byte per channel.
            ' They are stored only and play no part in the header.
            dataAcquisitionAnalogRange(0) = x(index)
            dataAcquisitionAnalogRange(1) = x(index + 1)
            dataAcquisitionAnalogRange(2) = x(index + 2)
            dataAcquisitionAnalogRange(3) = x(index + 3)
            dataAcquisitionAnalogRange(4) = x(index + 4)
            dataAcquisitionAnalogRange(5) = x(index + 5)
            dataAcquisitionAnalogRange(6) = x(index + 6)
            dataAcquisitionAnalogRange(7) = x(index + 7)
            ' index becomes 232, the start of save-list bytes 15 to 19.
            index = index + 8

            ' x(232) to x(236) fill save-list bytes 15 to 19. These drive the pwmCtrlDesired,
            ' analog-volts, pwmCtrlMeasured, accel and cylinder fuel columns further down.
            dataAcquisitionSaveList(15) = x(index)
            dataAcquisitionSaveList(16) = x(index + 1)
            dataAcquisitionSaveList(17) = x(index + 2)
            dataAcquisitionSaveList(18) = x(index + 3)
            dataAcquisitionSaveList(19) = x(index + 4)
            ' index becomes 237. The eight closed-loop type bytes come first, then eight flag
            ' bytes at 245 to 252.
            index = index + 5

            ' Closed-loop type k is x(237 + k), so type 7 is x(244).
            dataAcquisitionClosedLoopType(0) = x(index)
            dataAcquisitionClosedLoopType(1) = x(index + 1)
            dataAcquisitionClosedLoopType(2) = x(index + 2)
            dataAcquisitionClosedLoopType(3) = x(index + 3)
            dataAcquisitionClosedLoopType(4) = x(index + 4)
            dataAcquisitionClosedLoopType(5) = x(index + 5)
            dataAcquisitionClosedLoopType(6) = x(index + 6)
            dataAcquisitionClosedLoopType(7) = x(index + 7)

            ' Flag k is x(245 + k), so flag 7 is x(252). Neither the types nor the flags affect
            ' the header.
            dataAcquisitionClosedLoopFlag(0) = x(index + 8)
            dataAcquisitionClosedLoopFlag(1) = x(index + 9)
            dataAcquisitionClosedLoopFlag(2) = x(index + 10)
            dataAcquisitionClosedLoopFlag(3) = x(index + 11)
            dataAcquisitionClosedLoopFlag(4) = x(index + 12)
            dataAcquisitionClosedLoopFlag(5) = x(index + 13)
            dataAcquisitionClosedLoopFlag(6) = x(index + 14)
            dataAcquisitionClosedLoopFlag(7) = x(index + 15)
            ' index becomes 253. Save-list bytes 20 and 21 are the last bytes read from section 0.
            index = index + 16

            ' x(253) and x(254) become save-list bytes 20 and 21. x(255), between here and the
            ' section 1 marker, is not read.
            dataAcquisitionSaveList(20) = x(index)
            dataAcquisitionSaveList(21) = x(index + 1)
        Else
            ' Once valid is False every later section is skipped, and the return value is reset to
            ' "" at the end.
            valid = False
        End If

        'Data Expander
        index = 256
        ' Section 1 at 256: marker BB 66, then one skipped byte, then entries from 259. And
        ' evaluates both operands, so x(256) and x(257) are read even when valid is already False.
        ' This is why x needs its full length even for a file rejected at section 0.
        If valid And (x(index) = &HBB) And (x(index + 1) = &H66) Then
            ' Adding 3 steps over the BB 66 marker at 256 and 257 and the byte at 258, so the
            ' first entry starts at 259.
            index = index + 3
            i = 0
            ' Twelve entries of 16 bytes each: an 8-byte name, a 4-byte scale and a 4-byte offset.
            ' 12 x 16 = 192, so index ends at 451, before section 2.
            Do
                ' Entry i starts at 259 + 16 x i. For example, entry 11 has its name at 435 to
                ' 442, scale at 443 to 446 and offset at 447 to 450.
                j = 0
                Do
                    ' Entries 0 to 11 must all exist in dataAcquisitionDataExpander, with
                    ' nameArray holding eight elements and scaleArray and offsetArray four each.
                    dataAcquisitionDataExpander(i).nameArray(j) = x(index)
                    index = index + 1
                    j = j + 1
                Loop Until (j > 7)

                j = 0
                Do
                    dataAcquisitionDataExpander(i).scaleArray(j) = x(index)
                    index = index + 1
                    j = j + 1
                Loop Until (j > 3)
                j = 0
                Do
                    dataAcquisitionDataExpander(i).offsetArray(j) = x(index)
                    index = index + 1
                    j = j + 1
                Loop Until (j > 3)

                ' Expander names are trimmed, so their header columns carry no outer spaces,
                ' unlike the analog and frequency names.
                dataAcquisitionDataExpander(i).nameString = Trim(ByteArrayToString(dataAcquisitionDataExpander(i).nameArray))
                dataAcquisitionDataExpander(i).scaleValue = ByteArrayToSingle(dataAcquisitionDataExpander(i).scaleArray)
                ' Scale and offset are converted only after both four-byte groups are read, so
                ' each value comes from this entry's own bytes.
                dataAcquisitionDataExpander(i).offsetValue = ByteArrayToSingle(dataAcquisitionDataExpander(i).offsetArray)
                i = i + 1
            Loop Until (i > 11)
        Else
            ' Also reached when valid was already False. The flag can only stay False or turn
            ' False here, never return to True.
            valid = False
        End If

        'User Inputs
        index = 512
        ' Section 2 at 512: marker CC 77, then one skipped byte, then from 515 one type byte per
        ' user input, followed by the 8-byte names.
        If valid And (x(index) = &HCC) And (x(index + 1) = &H77) Then
            ' index + 3 skips the CC 77 marker and x(514), so the first type byte is x(515).
            index = index + 3
            ' The size of this section follows UBound(dataAcquisitionUserInputType). Resizing that
            ' array moves where the names start. With eight inputs, the types fill 515 to 522 and
            ' the names fill 523 to 586.
            For i = 0 To UBound(dataAcquisitionUserInputType)
                ' Type i comes from x(515 + i), and the cursor ends one byte past the last type,
                ' where the names begin.
                dataAcquisitionUserInputType(i) = x(index)
                index = index + 1
            Next
            ' The name loop also uses the bound of dataAcquisitionUserInputType, so
            ' dataAcquisitionUserInputName must be at least as long. The header below reads names
            ' 0 to 7 as U1 to U8.
            For j = 0 To UBound(dataAcquisitionUserInputType)
                ' Each name is eight bytes whatever the array size, so input j's name starts eight
                ' bytes after input j - 1's. With eight inputs, input 2 spans 539 to 546.
                i = 0
                Do
                    dataAcquisitionUserInputName(j).nameArray(i) = x(index)
                    index = index + 1
                    i = i + 1
                Loop Until (i > 7)
                ' User input names are not trimmed here. The U1 to U8 labels below insert them as
                ' stored.
                dataAcquisitionUserInputName(j).nameString = ByteArrayToString(dataAcquisitionUserInputName(j).nameArray)
            Next
        Else
            ' A failure here keeps the user input types and names left from any earlier call,
            ' because nothing in this section is written.
            valid = False
        End If

        'Current Data
        index = 768
        ' Section 3 at 768 is only checked for its DD 88 marker; nothing in it is read here.
        ' x(769) is the highest index this method touches, so x needs 770 bytes.
        If valid And (x(index) = &HDD) And (x(index + 1) = &H88) Then
        Else
            ' The Then branch is empty, so a match changes nothing. valid stays True only when all
            ' four markers have matched.
            valid = False
        End If

        ' Columns are emitted in save-list byte order, lowest bit first, so reordering these tests
        ' reorders the header. dataAcquisitionListCount rises by one per enabled bit, even where
        ' that bit writes several columns. It is therefore not the number of header columns.
        If (valid) Then
            ' Each test masks one bit: (b And 4) = 4 holds only when bit value 4 is set. For
            ' example, with save-list byte 0 equal to 5 (bits 1 and 4) and temperature type 0, the
            ' header becomes "Time (sec),RPM,Air Temp (F)," and the count goes from 1 to 3.
            If (dataAcquisitionSaveList(0) And 1) = 1 Then
                ' Every completed label ends with a comma, which is why the returned header ends
                ' with one.
                DecodeFileHeader = DecodeFileHeader & "RPM,"
                ' dataAcquisitionListCount is not declared in this method, so the count from the
                ' latest call stays available after the function returns.
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(0) And 2) = 2 Then
                DecodeFileHeader = DecodeFileHeader & "RPM Rate (RPM/sec),"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            ' The label is written in two pieces: the name with a trailing space, then the unit
            ' with the comma. Both unit branches must keep that comma or the next label would run
            ' into this one.
            If (dataAcquisitionSaveList(0) And 4) = 4 Then
                DecodeFileHeader = DecodeFileHeader & "Air Temp "
                If dataAcquisitionTemperatureType = 0 Then
                    DecodeFileHeader = DecodeFileHeader & "(F),"
                Else
                    DecodeFileHeader = DecodeFileHeader & "(C),"
                End If
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(0) And 8) = 8 Then
                DecodeFileHeader = DecodeFileHeader & "Coolant Temp "
                If dataAcquisitionTemperatureType = 0 Then
                    DecodeFileHeader = DecodeFileHeader & "(F),"
                Else
                    DecodeFileHeader = DecodeFileHeader & "(C),"
                End If
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(0) And 16) = 16 Then
                DecodeFileHeader = DecodeFileHeader & "TPS (%),"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(0) And 32) = 32 Then
                DecodeFileHeader = DecodeFileHeader & "TPS Rate (%/sec),"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(0) And 64) = 64 Then
                ' Same two-piece form as Air Temp. With pressure type 3, for example, this writes
                ' "MAP (kPa),".
                DecodeFileHeader = DecodeFileHeader & "MAP "
                If dataAcquisitionPressureType = 0 Then
                    DecodeFileHeader = DecodeFileHeader & "(psi),"
                Else
                    DecodeFileHeader = DecodeFileHeader & "(kPa),"
                End If
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(0) And 128) = 128 Then
                DecodeFileHeader = DecodeFileHeader & "MAP Rate "
                If dataAcquisitionPressureType = 0 Then
                    DecodeFileHeader = DecodeFileHeader & "(psi/sec),"
                Else
                    DecodeFileHeader = DecodeFileHeader & "(kPa/sec),"
                End If
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If

            ' Byte 1 continues the order right after byte 0's bit 128. A file with bytes 0 and 1
            ' both 255 lists these sixteen items, each one column, and the count reaches 17.
            If (dataAcquisitionSaveList(1) And 1) = 1 Then
                DecodeFileHeader = DecodeFileHeader & "MAF (gram/sec),"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(1) And 2) = 2 Then
                DecodeFileHeader = DecodeFileHeader & "MAF Load (gram/rev),"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(1) And 4) = 4 Then
                DecodeFileHeader = DecodeFileHeader & "MAF Load Rate (gram/rev/sec),"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(1) And 8) = 8 Then
                ' Barometer follows the same pressure unit switch as MAP, taken from x(15) of this
                ' file.
                DecodeFileHeader = DecodeFileHeader & "Barometer "
                If dataAcquisitionPressureType = 0 Then
                    DecodeFileHeader = DecodeFileHeader & "(psi),"
                Else
                    DecodeFileHeader = DecodeFileHeader & "(kPa),"
                End If
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(1) And 16) = 16 Then
                DecodeFileHeader = DecodeFileHeader & "Battery Volt (V),"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(1) And 32) = 32 Then
                ' The unit comes from the current engineData value, not from
                ' dataAcquisitionDistanceType read from this file. 1 gives km/h and any other
                ' value gives mph.
                If engineData.systemDistanceType = 1 Then
                    DecodeFileHeader = DecodeFileHeader & "Speed (km/h),"
                Else
                    DecodeFileHeader = DecodeFileHeader & "Speed (mph),"
                End If
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(1) And 64) = 64 Then
                DecodeFileHeader = DecodeFileHeader & "Launch Control Time,"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(1) And 128) = 128 Then
                DecodeFileHeader = DecodeFileHeader & "Launch Control Rev Limit,"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If

            ' Byte 2 holds eight fuel items in fixed order, each adding one column and one count.
            If (dataAcquisitionSaveList(2) And 1) = 1 Then
                DecodeFileHeader = DecodeFileHeader & "Fuel Open Time (ms),"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(2) And 2) = 2 Then
                DecodeFileHeader = DecodeFileHeader & "Fuel Duty Cycle (%),"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(2) And 4) = 4 Then
                DecodeFileHeader = DecodeFileHeader & "Fuel Angle (deg),"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(2) And 8) = 8 Then
                DecodeFileHeader = DecodeFileHeader & "Accel Compensation - Fuel (%),"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(2) And 16) = 16 Then
                DecodeFileHeader = DecodeFileHeader & "Starting Compensation - Fuel (%),"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(2) And 32) = 32 Then
                DecodeFileHeader = DecodeFileHeader & "Air Temp Compensation - Fuel (%),"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(2) And 64) = 64 Then
                DecodeFileHeader = DecodeFileHeader & "Coolant Temp Compensation - Fuel (%),"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(2) And 128) = 128 Then
                DecodeFileHeader = DecodeFileHeader & "Barometer Compensation - Fuel (%),"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If

            ' Bit 1 of byte 3 is the last fixed fuel item before the user-input fuel labels start
            ' at bit 2.
            If (dataAcquisitionSaveList(3) And 1) = 1 Then
                DecodeFileHeader = DecodeFileHeader & "Map Compensation - Fuel (%),"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(3) And 2) = 2 Then
                ' Fuel compensation for user inputs U1 to U8 uses bits 2 to 128 of byte 3 and bit
                ' 1 of byte 4. Un takes its name from dataAcquisitionUserInputName(n - 1).
                DecodeFileHeader = DecodeFileHeader & "U1: " & dataAcquisitionUserInputName(0).nameString & " Compensation - Fuel (%),"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(3) And 4) = 4 Then
                DecodeFileHeader = DecodeFileHeader & "U2: " & dataAcquisitionUserInputName(1).nameString & " Compensation - Fuel (%),"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(3) And 8) = 8 Then
                DecodeFileHeader = DecodeFileHeader & "U3: " & dataAcquisitionUserInputName(2).nameString & " Compensation - Fuel (%),"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(3) And 16) = 16 Then
                DecodeFileHeader = DecodeFileHeader & "U4: " & dataAcquisitionUserInputName(3).nameString & " Compensation - Fuel (%),"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(3) And 32) = 32 Then
                DecodeFileHeader = DecodeFileHeader & "U5: " & dataAcquisitionUserInputName(4).nameString & " Compensation - Fuel (%),"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(3) And 64) = 64 Then
                DecodeFileHeader = DecodeFileHeader & "U6: " & dataAcquisitionUserInputName(5).nameString & " Compensation - Fuel (%),"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(3) And 128) = 128 Then
                DecodeFileHeader = DecodeFileHeader & "U7: " & dataAcquisitionUserInputName(6).nameString & " Compensation - Fuel (%),"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If

            If (dataAcquisitionSaveList(4) And 1) = 1 Then
                ' Bit 1 of byte 4 finishes the fuel set with U8, reading name index 7.
                ' dataAcquisitionUserInputName therefore needs at least eight entries whenever
                ' this bit can be set.
                DecodeFileHeader = DecodeFileHeader & "U8: " & dataAcquisitionUserInputName(7).nameString & " Compensation - Fuel (%),"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(4) And 2) = 2 Then
                ' Bits 2 to 32 of byte 4 are fixed ignition and digital-input labels that sit
                ' between the fuel and ignition user-input runs.
                DecodeFileHeader = DecodeFileHeader & "Ignition Angle (DBTDC),"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(4) And 4) = 4 Then
                DecodeFileHeader = DecodeFileHeader & "Air Temp Compensation - Ignition (deg),"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(4) And 8) = 8 Then
                DecodeFileHeader = DecodeFileHeader & "Coolant Temp Compensation - Ignition (deg),"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(4) And 16) = 16 Then
                DecodeFileHeader = DecodeFileHeader & "Digital Input Compensation - Ignition (deg),"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(4) And 32) = 32 Then
                DecodeFileHeader = DecodeFileHeader & "Digital Input Compensation - Fuel (%),"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(4) And 64) = 64 Then
                ' Ignition compensation for U1 to U8 runs across bits 64 and 128 of byte 4 and
                ' bits 1 to 32 of byte 5, with the same name indexes.
                DecodeFileHeader = DecodeFileHeader & "U1: " & dataAcquisitionUserInputName(0).nameString & " Compensation - Ignition (deg),"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(4) And 128) = 128 Then
                DecodeFileHeader = DecodeFileHeader & "U2: " & dataAcquisitionUserInputName(1).nameString & " Compensation - Ignition (deg),"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If

            ' With byte 4 equal to 192 and byte 5 equal to 63, all eight ignition user-input
            ' labels appear in order U1 to U8.
            If (dataAcquisitionSaveList(5) And 1) = 1 Then
                DecodeFileHeader = DecodeFileHeader & "U3: " & dataAcquisitionUserInputName(2).nameString & " Compensation - Ignition (deg),"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(5) And 2) = 2 Then
                DecodeFileHeader = DecodeFileHeader & "U4: " & dataAcquisitionUserInputName(3).nameString & " Compensation - Ignition (deg),"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(5) And 4) = 4 Then
                DecodeFileHeader = DecodeFileHeader & "U5: " & dataAcquisitionUserInputName(4).nameString & " Compensation - Ignition (deg),"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(5) And 8) = 8 Then
                DecodeFileHeader = DecodeFileHeader & "U6: " & dataAcquisitionUserInputName(5).nameString & " Compensation - Ignition (deg),"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(5) And 16) = 16 Then
                DecodeFileHeader = DecodeFileHeader & "U7: " & dataAcquisitionUserInputName(6).nameString & " Compensation - Ignition (deg),"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(5) And 32) = 32 Then
                DecodeFileHeader = DecodeFileHeader & "U8: " & dataAcquisitionUserInputName(7).nameString & " Compensation - Ignition (deg),"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            ' The top two bits of byte 5 close the ignition group with fixed traction and launch
            ' labels.
            If (dataAcquisitionSaveList(5) And 64) = 64 Then
                DecodeFileHeader = DecodeFileHeader & "Traction Control Compensation - Ignition (deg),"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(5) And 128) = 128 Then
                DecodeFileHeader = DecodeFileHeader & "Launch Control Compensation - Ignition (deg),"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If

            ' One bit writes eight columns but adds only one to the count.
            If (dataAcquisitionSaveList(6) And 1) = 1 Then
                ' CStr(i + 1) numbers the inputs from 1, so the labels run from "Digital Input
                ' #1," to "Digital Input #8,", and the header gains eight columns.
                For i = 0 To 7
                    DecodeFileHeader = DecodeFileHeader & "Digital Input #" & CStr(i + 1) & ","
                Next
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(6) And 2) = 2 Then
                ' Bits 2 to 128 of byte 6 and bit 1 of byte 7 take analog names 0 to 7 in order.
                ' The column text is the stored name, not a fixed label.
                DecodeFileHeader = DecodeFileHeader & dataAcquisitionAnalogName(0).nameString & ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(6) And 4) = 4 Then
                DecodeFileHeader = DecodeFileHeader & dataAcquisitionAnalogName(1).nameString & ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(6) And 8) = 8 Then
                DecodeFileHeader = DecodeFileHeader & dataAcquisitionAnalogName(2).nameString & ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(6) And 16) = 16 Then
                DecodeFileHeader = DecodeFileHeader & dataAcquisitionAnalogName(3).nameString & ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(6) And 32) = 32 Then
                ' When userTempEnable is above zero, this analog channel is labeled as a
                ' temperature: the name is trimmed and the file's temperature unit is appended.
                ' Otherwise the name is used as stored, with no unit.
                If engineData.userTempEnable > 0 Then
                    ' No comma follows the name directly; it arrives with " (F)," or " (C),". For
                    ' example, a name that trims to Oil with temperature type 0 gives "Oil (F),".
                    DecodeFileHeader = DecodeFileHeader & Trim(dataAcquisitionAnalogName(4).nameString)
                    If dataAcquisitionTemperatureType = 0 Then
                        DecodeFileHeader = DecodeFileHeader & " (F),"
                    Else
                        DecodeFileHeader = DecodeFileHeader & " (C),"
                    End If
                Else
                    ' The plain branch appends only the stored name and a comma, so the two
                    ' branches differ in both trimming and unit.
                    DecodeFileHeader = DecodeFileHeader & dataAcquisitionAnalogName(4).nameString & ","
                End If
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(6) And 64) = 64 Then
                DecodeFileHeader = DecodeFileHeader & dataAcquisitionAnalogName(5).nameString & ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(6) And 128) = 128 Then
                ' Same temperature labeling as analog channel 4, applied to channel 6.
                If engineData.userTempEnable > 0 Then
                    ' Channel 6 repeats the channel 4 logic exactly, so a change to one branch
                    ' usually needs the same change in the other.
                    DecodeFileHeader = DecodeFileHeader & Trim(dataAcquisitionAnalogName(6).nameString)
                    If dataAcquisitionTemperatureType = 0 Then
                        DecodeFileHeader = DecodeFileHeader & " (F),"
                    Else
                        DecodeFileHeader = DecodeFileHeader & " (C),"
                    End If
                Else
                    DecodeFileHeader = DecodeFileHeader & dataAcquisitionAnalogName(6).nameString & ","
                End If
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If

            If (dataAcquisitionSaveList(7) And 1) = 1 Then
                DecodeFileHeader = DecodeFileHeader & dataAcquisitionAnalogName(7).nameString & ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(7) And 2) = 2 Then
                ' Bits 2 to 16 of byte 7 take frequency names 0 to 3 in order.
                DecodeFileHeader = DecodeFileHeader & dataAcquisitionFrequencyName(0).nameString & ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(7) And 4) = 4 Then
                DecodeFileHeader = DecodeFileHeader & dataAcquisitionFrequencyName(1).nameString & ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(7) And 8) = 8 Then
                DecodeFileHeader = DecodeFileHeader & dataAcquisitionFrequencyName(2).nameString & ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(7) And 16) = 16 Then
                DecodeFileHeader = DecodeFileHeader & dataAcquisitionFrequencyName(3).nameString & ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(7) And 32) = 32 Then
                ' Ten columns for one count.
                For i = 0 To 9
                    DecodeFileHeader = DecodeFileHeader & "Digital Output #" & CStr(i + 1) & ","
                Next
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(7) And 64) = 64 Then
                ' Ten columns for one count.
                For i = 0 To 9
                    DecodeFileHeader = DecodeFileHeader & "Digital Output Over Current #" & CStr(i + 1) & ","
                Next
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(7) And 128) = 128 Then
                ' Unlike the two blocks above, this bit writes a single current column.
                DecodeFileHeader = DecodeFileHeader & "Digital Output Current (A),"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If

            If (dataAcquisitionSaveList(8) And 1) = 1 Then
                ' Byte 8 bit 1 starts the IAC group. Bit 4, below, is the one that writes two
                ' columns.
                DecodeFileHeader = DecodeFileHeader & "IAC Position,"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(8) And 2) = 2 Then
                DecodeFileHeader = DecodeFileHeader & "IAC RPM,"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(8) And 4) = 4 Then
                ' Two columns for one count.
                DecodeFileHeader = DecodeFileHeader & "IAC State,"
                DecodeFileHeader = DecodeFileHeader & "IAC Adaptive Offset,"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(8) And 8) = 8 Then
                DecodeFileHeader = DecodeFileHeader & "IAC Position Desired,"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(8) And 16) = 16 Then
                ' Sixteen columns, eight injector then eight coil, for one count.
                For i = 0 To 7
                    DecodeFileHeader = DecodeFileHeader & "Injector Over Current #" & CStr(i + 1) & ","
                Next
                For i = 0 To 7
                    DecodeFileHeader = DecodeFileHeader & "Coil Over Current #" & CStr(i + 1) & ","
                Next
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(8) And 32) = 32 Then
                ' Uses the same temperature unit switch as Air Temp and Coolant Temp.
                DecodeFileHeader = DecodeFileHeader & "System Temperature "
                If dataAcquisitionTemperatureType = 0 Then
                    DecodeFileHeader = DecodeFileHeader & "(F),"
                Else
                    DecodeFileHeader = DecodeFileHeader & "(C),"
                End If
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(8) And 64) = 64 Then
                DecodeFileHeader = DecodeFileHeader & "Sensor Error,"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(8) And 128) = 128 Then
                ' Two columns for one count. The count goes up once, between the two labels.
                DecodeFileHeader = DecodeFileHeader & "Open Time Clip,"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
                DecodeFileHeader = DecodeFileHeader & "Charge Time Clip,"
            End If

            If (dataAcquisitionSaveList(9) And 1) = 1 Then
                ' Wheel speed labels are always MPH, whatever the distance settings hold.
                DecodeFileHeader = DecodeFileHeader & "Driven Wheel Speed #1 (MPH),"
                ' Byte 9 holds six wheel speed items, then slip and rate of change, one column
                ' each.
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(9) And 2) = 2 Then
                DecodeFileHeader = DecodeFileHeader & "Driven Wheel Speed #2 (MPH),"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(9) And 4) = 4 Then
                DecodeFileHeader = DecodeFileHeader & "Avg Driven Wheel Speed (MPH),"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(9) And 8) = 8 Then
                DecodeFileHeader = DecodeFileHeader & "Non Driven Wheel Speed #1 (MPH),"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(9) And 16) = 16 Then
                DecodeFileHeader = DecodeFileHeader & "Non Driven Wheel Speed #2 (MPH),"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(9) And 32) = 32 Then
                DecodeFileHeader = DecodeFileHeader & "Avg Non Driven Wheel Speed (MPH),"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(9) And 64) = 64 Then
                DecodeFileHeader = DecodeFileHeader & "Percent Slip,"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(9) And 128) = 128 Then
                DecodeFileHeader = DecodeFileHeader & "Driven Wheel Speed Rate of Change (ft/sec/sec),"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If

            If (dataAcquisitionSaveList(10) And 1) = 1 Then
                ' Bits 1, 2 and 4 of byte 10 give fixed traction-control labels with no unit
                ' switch. Their text is written exactly as it stands here.
                DecodeFileHeader = DecodeFileHeader & "Traction Control Compenstation - Ignition Percent Cut (%),"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(10) And 2) = 2 Then
                DecodeFileHeader = DecodeFileHeader & "Traction Control Desired Percent Slip,"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(10) And 4) = 4 Then
                DecodeFileHeader = DecodeFileHeader & "Traction Control Desired Wheel Speed Rate of Change,"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(10) And 8) = 8 Then
                ' Display type 1 labels AFR; any other value labels lambda. The same rule applies
                ' to the next four items.
                If dataAcquisitionLambdaDisplayType = 1 Then
                    ' The display type comes from x(215). With value 1 and bits 8 to 128 of byte
                    ' 10 all set, this block writes Measured AFR #1, Measured AFR #2, Target AFR
                    ' and the two Measured-Target (AFR) columns.
                    DecodeFileHeader = DecodeFileHeader & "Measured AFR #1,"
                Else
                    DecodeFileHeader = DecodeFileHeader & "Measured Lambda #1,"
                End If
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(10) And 16) = 16 Then
                If dataAcquisitionLambdaDisplayType = 1 Then
                    DecodeFileHeader = DecodeFileHeader & "Measured AFR #2,"
                Else
                    DecodeFileHeader = DecodeFileHeader & "Measured Lambda #2,"
                End If
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(10) And 32) = 32 Then
                If dataAcquisitionLambdaDisplayType = 1 Then
                    DecodeFileHeader = DecodeFileHeader & "Target AFR,"
                Else
                    DecodeFileHeader = DecodeFileHeader & "Target Lambda,"
                End If
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(10) And 64) = 64 Then
                If dataAcquisitionLambdaDisplayType = 1 Then
                    DecodeFileHeader = DecodeFileHeader & "Measured #1-Target (AFR),"
                Else
                    DecodeFileHeader = DecodeFileHeader & "Measured #1-Target (Lambda),"
                End If
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(10) And 128) = 128 Then
                If dataAcquisitionLambdaDisplayType = 1 Then
                    DecodeFileHeader = DecodeFileHeader & "Measured #2-Target (AFR),"
                Else
                    DecodeFileHeader = DecodeFileHeader & "Measured #2-Target (Lambda),"
                End If
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(11) And 1) = 1 Then
                ' Bits 1 to 8 of byte 11 are fixed labels that do not follow the display type.
                DecodeFileHeader = DecodeFileHeader & "Lambda/AFR Status,"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(11) And 2) = 2 Then
                DecodeFileHeader = DecodeFileHeader & "Lambda/AFR STF #1 (%),"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(11) And 4) = 4 Then
                DecodeFileHeader = DecodeFileHeader & "Lambda/AFR STF #2 (%),"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(11) And 8) = 8 Then
                DecodeFileHeader = DecodeFileHeader & "Lambda/AFR LTF (%),"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(11) And 16) = 16 Then
                ' Each of these four bits adds two PWM columns and one count.
                DecodeFileHeader = DecodeFileHeader & "PWM Duty Cycle % #1,"
                ' Bit 16 gives PWM #1 and #2, and bit 128 gives #7 and #8. Byte 11 equal to 240
                ' writes eight PWM columns and adds four to the count.
                DecodeFileHeader = DecodeFileHeader & "PWM Duty Cycle % #2,"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(11) And 32) = 32 Then
                DecodeFileHeader = DecodeFileHeader & "PWM Duty Cycle % #3,"
                DecodeFileHeader = DecodeFileHeader & "PWM Duty Cycle % #4,"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(11) And 64) = 64 Then
                DecodeFileHeader = DecodeFileHeader & "PWM Duty Cycle % #5,"
                DecodeFileHeader = DecodeFileHeader & "PWM Duty Cycle % #6,"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(11) And 128) = 128 Then
                DecodeFileHeader = DecodeFileHeader & "PWM Duty Cycle % #7,"
                DecodeFileHeader = DecodeFileHeader & "PWM Duty Cycle % #8,"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If

            ' Bits of byte 12 and bits 1 to 8 of byte 13 map to expander entries 0 to 11, using
            ' the trimmed names from section 1. Bits 16 to 128 of byte 13 add no column.
            If (dataAcquisitionSaveList(12) And 1) = 1 Then
                ' Entry 0's name came from x(259) to x(266) and was trimmed in section 1.
                DecodeFileHeader = DecodeFileHeader & dataAcquisitionDataExpander(0).nameString & ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(12) And 2) = 2 Then
                DecodeFileHeader = DecodeFileHeader & dataAcquisitionDataExpander(1).nameString & ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(12) And 4) = 4 Then
                DecodeFileHeader = DecodeFileHeader & dataAcquisitionDataExpander(2).nameString & ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(12) And 8) = 8 Then
                DecodeFileHeader = DecodeFileHeader & dataAcquisitionDataExpander(3).nameString & ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(12) And 16) = 16 Then
                DecodeFileHeader = DecodeFileHeader & dataAcquisitionDataExpander(4).nameString & ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(12) And 32) = 32 Then
                DecodeFileHeader = DecodeFileHeader & dataAcquisitionDataExpander(5).nameString & ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(12) And 64) = 64 Then
                DecodeFileHeader = DecodeFileHeader & dataAcquisitionDataExpander(6).nameString & ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(12) And 128) = 128 Then
                DecodeFileHeader = DecodeFileHeader & dataAcquisitionDataExpander(7).nameString & ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            ' Byte 13 continues with entries 8 to 11. With byte 12 equal to 255 and byte 13 equal
            ' to 15, all twelve expander columns appear in entry order.
            If (dataAcquisitionSaveList(13) And 1) = 1 Then
                DecodeFileHeader = DecodeFileHeader & dataAcquisitionDataExpander(8).nameString & ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(13) And 2) = 2 Then
                DecodeFileHeader = DecodeFileHeader & dataAcquisitionDataExpander(9).nameString & ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(13) And 4) = 4 Then
                DecodeFileHeader = DecodeFileHeader & dataAcquisitionDataExpander(10).nameString & ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(13) And 8) = 8 Then
                DecodeFileHeader = DecodeFileHeader & dataAcquisitionDataExpander(11).nameString & ","
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If

            ' Byte 14 comes from x(223). Its low four bits give siExtra columns 0 to 3, and its
            ' high four bits give uiExtra columns 0 to 3.
            If (dataAcquisitionSaveList(14) And 1) = 1 Then
                ' Byte 14 labels use the field names as they stand.
                DecodeFileHeader = DecodeFileHeader & "siExtra[0],"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(14) And 2) = 2 Then
                DecodeFileHeader = DecodeFileHeader & "siExtra[1],"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(14) And 4) = 4 Then
                DecodeFileHeader = DecodeFileHeader & "siExtra[2],"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(14) And 8) = 8 Then
                DecodeFileHeader = DecodeFileHeader & "siExtra[3],"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(14) And 16) = 16 Then
                DecodeFileHeader = DecodeFileHeader & "uiExtra[0],"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(14) And 32) = 32 Then
                DecodeFileHeader = DecodeFileHeader & "uiExtra[1],"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(14) And 64) = 64 Then
                DecodeFileHeader = DecodeFileHeader & "uiExtra[2],"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(14) And 128) = 128 Then
                DecodeFileHeader = DecodeFileHeader & "uiExtra[3],"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If

            ' Byte 15 comes from x(232). Bit 1 gives pwmCtrlDesired[1] through bit 128 for
            ' pwmCtrlDesired[8], so the labels count from 1 while the bits count up from the
            ' lowest.
            If (dataAcquisitionSaveList(15) And 1) = 1 Then
                DecodeFileHeader = DecodeFileHeader & "pwmCtrlDesired[1],"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(15) And 2) = 2 Then
                DecodeFileHeader = DecodeFileHeader & "pwmCtrlDesired[2],"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(15) And 4) = 4 Then
                DecodeFileHeader = DecodeFileHeader & "pwmCtrlDesired[3],"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(15) And 8) = 8 Then
                DecodeFileHeader = DecodeFileHeader & "pwmCtrlDesired[4],"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(15) And 16) = 16 Then
                DecodeFileHeader = DecodeFileHeader & "pwmCtrlDesired[5],"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(15) And 32) = 32 Then
                DecodeFileHeader = DecodeFileHeader & "pwmCtrlDesired[6],"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(15) And 64) = 64 Then
                DecodeFileHeader = DecodeFileHeader & "pwmCtrlDesired[7],"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(15) And 128) = 128 Then
                DecodeFileHeader = DecodeFileHeader & "pwmCtrlDesired[8],"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If

            ' Analog inputs in volts, numbered from 1.
            If (dataAcquisitionSaveList(16) And 1) = 1 Then
                ' Byte 16, from x(233), uses fixed numbered labels. It does not use the stored
                ' analog names that bytes 6 and 7 insert.
                DecodeFileHeader = DecodeFileHeader & "Analog #1 (volts),"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(16) And 2) = 2 Then
                DecodeFileHeader = DecodeFileHeader & "Analog #2 (volts),"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(16) And 4) = 4 Then
                DecodeFileHeader = DecodeFileHeader & "Analog #3 (volts),"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(16) And 8) = 8 Then
                DecodeFileHeader = DecodeFileHeader & "Analog #4 (volts),"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(16) And 16) = 16 Then
                DecodeFileHeader = DecodeFileHeader & "Analog #5 (volts),"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(16) And 32) = 32 Then
                DecodeFileHeader = DecodeFileHeader & "Analog #6 (volts),"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(16) And 64) = 64 Then
                DecodeFileHeader = DecodeFileHeader & "Analog #7 (volts),"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(16) And 128) = 128 Then
                DecodeFileHeader = DecodeFileHeader & "Analog #8 (volts),"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If

            ' Byte 17, from x(234), follows the same numbering as byte 15: bit 1 gives
            ' pwmCtrlMeasured[1] and bit 128 gives pwmCtrlMeasured[8].
            If (dataAcquisitionSaveList(17) And 1) = 1 Then
                DecodeFileHeader = DecodeFileHeader & "pwmCtrlMeasured[1],"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(17) And 2) = 2 Then
                DecodeFileHeader = DecodeFileHeader & "pwmCtrlMeasured[2],"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(17) And 4) = 4 Then
                DecodeFileHeader = DecodeFileHeader & "pwmCtrlMeasured[3],"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(17) And 8) = 8 Then
                DecodeFileHeader = DecodeFileHeader & "pwmCtrlMeasured[4],"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(17) And 16) = 16 Then
                DecodeFileHeader = DecodeFileHeader & "pwmCtrlMeasured[5],"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(17) And 32) = 32 Then
                DecodeFileHeader = DecodeFileHeader & "pwmCtrlMeasured[6],"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(17) And 64) = 64 Then
                DecodeFileHeader = DecodeFileHeader & "pwmCtrlMeasured[7],"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(17) And 128) = 128 Then
                DecodeFileHeader = DecodeFileHeader & "pwmCtrlMeasured[8],"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If

            ' Byte 18, from x(235), lists five accel compensation items, then three ignition
            ' items, each writing one column.
            If (dataAcquisitionSaveList(18) And 1) = 1 Then
                DecodeFileHeader = DecodeFileHeader & "Accel Base Comp (%),"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(18) And 2) = 2 Then
                DecodeFileHeader = DecodeFileHeader & "Accel Time (sec),"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(18) And 4) = 4 Then
                DecodeFileHeader = DecodeFileHeader & "Accel Load Comp (%),"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(18) And 8) = 8 Then
                DecodeFileHeader = DecodeFileHeader & "Accel Temp Comp (%),"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(18) And 16) = 16 Then
                DecodeFileHeader = DecodeFileHeader & "Accel RPM Comp (%),"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(18) And 32) = 32 Then
                DecodeFileHeader = DecodeFileHeader & "IAC Compensation - Ignition (deg),"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(18) And 64) = 64 Then
                DecodeFileHeader = DecodeFileHeader & "Ignition Percent Cut (%),"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(18) And 128) = 128 Then
                DecodeFileHeader = DecodeFileHeader & "Speed Limit - Ignition Percent Cut (%),"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If

            ' Byte 19, from x(236), gives cylinder fuel compensation for cylinders 1 to 8 in bit
            ' order. A value of 3 writes the cylinder 1 and 2 columns.
            If (dataAcquisitionSaveList(19) And 1) = 1 Then
                DecodeFileHeader = DecodeFileHeader & "Cylinder #1 Compensation - Fuel (%),"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(19) And 2) = 2 Then
                DecodeFileHeader = DecodeFileHeader & "Cylinder #2 Compensation - Fuel (%),"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(19) And 4) = 4 Then
                DecodeFileHeader = DecodeFileHeader & "Cylinder #3 Compensation - Fuel (%),"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(19) And 8) = 8 Then
                DecodeFileHeader = DecodeFileHeader & "Cylinder #4 Compensation - Fuel (%),"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(19) And 16) = 16 Then
                DecodeFileHeader = DecodeFileHeader & "Cylinder #5 Compensation - Fuel (%),"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(19) And 32) = 32 Then
                DecodeFileHeader = DecodeFileHeader & "Cylinder #6 Compensation - Fuel (%),"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(19) And 64) = 64 Then
                DecodeFileHeader = DecodeFileHeader & "Cylinder #7 Compensation - Fuel (%),"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(19) And 128) = 128 Then
                DecodeFileHeader = DecodeFileHeader & "Cylinder #8 Compensation - Fuel (%),"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If

            ' Byte 20 comes from x(253), read at the end of section 0, and repeats the cylinder
            ' order for ignition in degrees.
            If (dataAcquisitionSaveList(20) And 1) = 1 Then
                DecodeFileHeader = DecodeFileHeader & "Cylinder #1 Compensation - Ignition (deg),"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(20) And 2) = 2 Then
                DecodeFileHeader = DecodeFileHeader & "Cylinder #2 Compensation - Ignition (deg),"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(20) And 4) = 4 Then
                DecodeFileHeader = DecodeFileHeader & "Cylinder #3 Compensation - Ignition (deg),"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(20) And 8) = 8 Then
                DecodeFileHeader = DecodeFileHeader & "Cylinder #4 Compensation - Ignition (deg),"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(20) And 16) = 16 Then
                DecodeFileHeader = DecodeFileHeader & "Cylinder #5 Compensation - Ignition (deg),"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(20) And 32) = 32 Then
                DecodeFileHeader = DecodeFileHeader & "Cylinder #6 Compensation - Ignition (deg),"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(20) And 64) = 64 Then
                DecodeFileHeader = DecodeFileHeader & "Cylinder #7 Compensation - Ignition (deg),"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(20) And 128) = 128 Then
                DecodeFileHeader = DecodeFileHeader & "Cylinder #8 Compensation - Ignition (deg),"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If

            ' Byte 21 comes from x(254). It is the last byte tested, so its columns are the last
            ' in the header.
            If (dataAcquisitionSaveList(21) And 1) = 1 Then
                DecodeFileHeader = DecodeFileHeader & "IAC Fuel Comp (%),"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(21) And 2) = 2 Then
                DecodeFileHeader = DecodeFileHeader & "IAC Fuel Bump Comp (%),"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(21) And 4) = 4 Then
                DecodeFileHeader = DecodeFileHeader & "Crank Error Count,"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(21) And 8) = 8 Then
                DecodeFileHeader = DecodeFileHeader & "Power On Count,"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(21) And 16) = 16 Then
                DecodeFileHeader = DecodeFileHeader & "Fuel Status,"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(21) And 32) = 32 Then
                DecodeFileHeader = DecodeFileHeader & "Ignition Status,"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(21) And 64) = 64 Then
                ' The label gives the save-list byte and bit mask, 21 and hex 40, so the column
                ' stays identifiable.
                DecodeFileHeader = DecodeFileHeader & "Unknown (21H40),"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If
            If (dataAcquisitionSaveList(21) And 128) = 128 Then
                ' Same pattern as the 21H40 label, here for bit value hex 80, which is 128.
                DecodeFileHeader = DecodeFileHeader & "Unknown (21H80),"
                dataAcquisitionListCount = dataAcquisitionListCount + 1
            End If

        Else
            ' Shown for a failure in any section, naming fileNameSave. Fields filled from sections
            ' that passed before the failure keep their new values.
            frmMain.myMsgBox("File Error! " & fileNameSave, myMsgBoxType.Critical)
            ' Drops the "Time (sec)," set when the section 0 marker matched.
            DecodeFileHeader = ""
        End If
    End Function
End Class
