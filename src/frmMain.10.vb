' Serializes the form's current engine setup, taken from engineData, arrayData, dataExpander and a
' few form-level values, into one binary record through a BinaryWriter, either replacing the
' target file or adding the record at its end. The record is a fixed sequence: a 50-character text
' header, a marker and version bytes, then a long run of fields and tables in a set order with
' zero-filled gaps between groups, and finally fixed marker bytes, space padding and a short
' readable trailer. Nothing in the stream names a field, so each value's position depends on the
' width and order of every write before it. Inserting, removing or reordering a single write, or
' changing a field's type, moves everything after it. Errors inside the Try are reported in a
' message box rather than passed to the caller.
Option Strict Off

Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports System.IO.Ports
Imports System.ComponentModel

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Writes one complete settings record to FileName. With appendFlag False any earlier contents
    ''' are discarded; with True the record follows whatever the file already holds. noMessageFlag
    ''' only suppresses the success message, and failures are still shown by the Catch at the end.
    ''' The method returns nothing and gives no sign of failure to its caller, so code that must
    ''' know whether the save worked cannot learn it from this call.
    ''' </summary>
    Public Sub SaveDataToFile(ByVal FileName As String, Optional ByVal appendFlag As Boolean = False, Optional ByVal noMessageFlag As Boolean = False)

        ' Built before the Try, so an exception from the FileInfo constructor, such as the one
        ' raised for a null FileName, goes to the caller instead of to the message box below. No
        ' file is opened here; opening happens in the Using line.
        Dim SaveFile As New FileInfo(FileName)
        ' Scratch byte reused for the zero and padding runs. Several writes further down send it
        ' without setting it just before and rely on its most recent assignment, so changing a
        ' value it is set to can alter bytes well away from that assignment.
        Dim byteValue As Byte
        ' Declared Short, so each write of it goes through the Int16 overload and emits two bytes.
        ' Every assignment gives it 0, so all its writes are zero slots.
        Dim unsignedShortValue As Short
        Dim stringValue As String
        ' UInt16 fixed at 0 and never reassigned, so each write of it reserves a two-byte zero
        ' slot in the layout where no field is stored.
        Dim interByteValue As UInt16 = 0

        ' Loop counters shared by all the loops; k is only needed for the three-level loops over
        ' the 2-D tables held inside each array entry.
        Dim i, j, k As Integer

        ' Any exception inside this block ends the save at that point. Examples are a missing
        ' array making UBound throw, or a fixed index running past an array's end. The Using block
        ' still disposes the writer, so the bytes already written stay in the file and the rest of
        ' the record is absent.
        Try
            ' Create empties an existing file, so it holds this record alone. OpenWrite, for
            ' appendFlag, keeps what is there.
            Using fs As New BinaryWriter(If(appendFlag, SaveFile.OpenWrite(), SaveFile.Create()))

                If appendFlag = True Then
                    ' OpenWrite leaves the stream at byte 0. Without this seek, an appended record
                    ' would overwrite the beginning of the existing file instead of following it.
                    ' BinaryWriter.Seek moves the position of the underlying stream.
                    fs.Seek(0, SeekOrigin.End)
                End If

                ' The 27 trailing spaces make the text long enough for the 50-character write
                ' below. The fixed prefix is 37 characters, so with a versionString of 5
                ' characters such as 1.2.3 the string is 69 characters long. The write then takes
                ' the prefix, the version and 8 spaces. A versionString longer than 13 characters
                ' is cut off at the 50th character.
                stringValue = "Contoso Engine Controls File (V" + CStr(5) + "." + CStr(6) + ") v" + versionString + _
                "                           "

                ' Char-array overload: writes exactly characters 0 through 49, encoded with the
                ' writer's default UTF-8 encoding and with no length prefix. Plain ASCII text
                ' therefore takes exactly 50 bytes here, and the offsets of everything after
                ' depend on that.
                fs.Write(stringValue.ToCharArray(), 0, 50)

                ' Char overload, so the character passes through the UTF-8 encoder; a character
                ' code below 128 comes out as a single byte.
                fs.Write(CChar(VB.ChrW(26))) 'Delimiter

                'Save program revision number
                fs.Write(CByte(5))
                ' The single bytes 5 and 6 repeat in binary the V5.6 given in the header text. The
                ' header and trailer texts build that version from separate literals, so changing
                ' one pair without the others makes them disagree.
                fs.Write(CByte(6))

                'Save cuttoff character
                fs.Write(CByte(170))

                'Save global resources
                fs.Write(engineData.loadType)
                ' From here on each field goes through the BinaryWriter overload for its type, so
                ' the number of bytes per field follows the type in engineData's definition, not
                ' anything visible in this method.
                fs.Write(engineData.openTimeRangeType)

                ' Writes one entry per index from 0 to the upper bound, so an array with upper
                ' bound 15 writes 16 values. The count comes from the array itself, so resizing it
                ' changes the record length and shifts every later field.
                For i = 0 To UBound(arrayData.loadArray)
                    fs.Write(arrayData.loadArray(i))
                Next

                ' Follows the load array directly with no count or separator; a reader has to know
                ' both lengths in advance to tell where one array ends.
                For i = 0 To UBound(arrayData.rpmArray)
                    fs.Write(arrayData.rpmArray(i))
                Next

                byteValue = CByte(0)
                ' The loop runs 0 to 25 inclusive, so it reserves 26 zero bytes ahead of the next
                ' 170 byte.
                For i = 0 To 25
                    fs.Write(byteValue)
                Next

                byteValue = CByte(170)
                fs.Write(byteValue)

                ' Two copies of the four main tables are stored, one here and one after the baro
                ' compensation arrays. Whichever set this branch writes, the matching branch
                ' further down writes the other, so both the raw and the swapped tables always
                ' reach the file. The flag only decides which set comes first.
                If usingSecondaryTablesFlag Then

                    ' 2-D tables are written row by row: the outer loop walks the first dimension
                    ' and the inner loop the second. For a 2 by 3 table the order is (0,0), (0,1),
                    ' (0,2), (1,0), (1,1), (1,2). The bounds come from the table itself, and
                    ' nothing records them in the file.
                    For i = 0 To UBound(arrayData.fuelSwapped, 1)
                        For j = 0 To UBound(arrayData.fuelSwapped, 2)
                            fs.Write(arrayData.fuelSwapped(i, j))
                        Next
                    Next

                    For i = 0 To UBound(arrayData.ignitionSwapped, 1)
                        For j = 0 To UBound(arrayData.ignitionSwapped, 2)
                            fs.Write(arrayData.ignitionSwapped(i, j))
                        Next
                    Next

                    For i = 0 To UBound(arrayData.desiredLambdaSwapped, 1)
                        For j = 0 To UBound(arrayData.desiredLambdaSwapped, 2)
                            fs.Write(arrayData.desiredLambdaSwapped(i, j))
                        Next
                    Next

                    For i = 0 To UBound(arrayData.lambdaCorrectionFlagSwapped, 1)
                        For j = 0 To UBound(arrayData.lambdaCorrectionFlagSwapped, 2)
                            fs.Write(arrayData.lambdaCorrectionFlagSwapped(i, j))
                        Next
                    Next
                Else

                    ' Same four tables in the same row-by-row order as the branch above, taken
                    ' from the raw tables instead. A table added to one branch has to be added in
                    ' the same position to the other branch and to both branches of the second
                    ' copy, or the layouts stop lining up.
                    For i = 0 To UBound(arrayData.fuel.raw, 1)
                        For j = 0 To UBound(arrayData.fuel.raw, 2)
                            fs.Write(arrayData.fuel.raw(i, j))
                        Next
                    Next

                    For i = 0 To UBound(arrayData.ignition.raw, 1)
                        For j = 0 To UBound(arrayData.ignition.raw, 2)
                            fs.Write(arrayData.ignition.raw(i, j))
                        Next
                    Next

                    For i = 0 To UBound(arrayData.desiredLambda.raw, 1)
                        For j = 0 To UBound(arrayData.desiredLambda.raw, 2)
                            fs.Write(arrayData.desiredLambda.raw(i, j))
                        Next
                    Next

                    ' Only written here when usingSecondaryTablesFlag is clear. In the other case
                    ' the swapped block above ends with lambdaCorrectionFlagSwapped instead.
                    For i = 0 To UBound(arrayData.lambdaCorrectionFlagArray, 1)
                        For j = 0 To UBound(arrayData.lambdaCorrectionFlagArray, 2)
                            fs.Write(arrayData.lambdaCorrectionFlagArray(i, j))
                        Next
                    Next
                End If

                ' Sensor and hardware selection fields, one write each with no separators between
                ' them.
                fs.Write(engineData.systemTempType)
                fs.Write(engineData.systemPressureType)
                fs.Write(engineData.numberOfTachPulsesType)
                fs.Write(engineData.numberOfCylindersType)
                fs.Write(engineData.mapSensorType)
                fs.Write(engineData.tpsSensorType)
                fs.Write(engineData.airTempSensorType)
                fs.Write(engineData.waterTempSensorType)
                fs.Write(engineData.triggerWheelType)
                fs.Write(engineData.triggerSensorType)
                fs.Write(engineData.syncPulsesType)
                fs.Write(engineData.syncSensorType)
                fs.Write(engineData.injectionType)
                fs.Write(engineData.ignitionType)

                byteValue = CByte(0) 'OSSC was 'unused'
                fs.Write(byteValue)

                fs.Write(engineData.tpsSensorMaxVolts)
                fs.Write(engineData.tpsSensorMinVolts)
                fs.Write(engineData.triggerReferenceAngle)
                fs.Write(engineData.minOpenTime)
                fs.Write(engineData.peakCurrent)
                fs.Write(engineData.holdCurrent)
                fs.Write(engineData.fuelAngle)
                fs.Write(engineData.primaryRevLimitRpm)
                fs.Write(engineData.primaryRevLimitType)
                fs.Write(engineData.secondaryRevLimitRpm)
                fs.Write(engineData.secondaryRevLimitType)
                ' A fixed run of enable switches for fuel, ignition and each compensation.
                ' Swapping the order of any two writes here swaps their meaning for anything that
                ' reads the record by position.
                fs.Write(engineData.fuelEnable)
                fs.Write(engineData.fuelCompAirEnable)
                fs.Write(engineData.fuelCompWaterEnable)
                fs.Write(engineData.fuelCompBatteryEnable)
                fs.Write(engineData.fuelCompStartingEnable)
                fs.Write(engineData.fuelCompAccelEnable)
                fs.Write(engineData.fuelCompDecelEnable)
                fs.Write(engineData.ignitionEnable)
                fs.Write(engineData.ignitionCompAirEnable)
                fs.Write(engineData.ignitionCompWaterEnable)
                fs.Write(engineData.ignitionCompStartingEnable)

                'NOTE:  the following parameters were 'unused' are were not saved to the OSSC file
                fs.Write(interByteValue) 'engineData.iacRpmStart
                fs.Write(interByteValue) 'engineData.resetFuelEnable
                fs.Write(interByteValue) 'engineData.deltaTPS
                fs.Write(interByteValue) 'engineData.fuelMap
                fs.Write(interByteValue) 'engineData.deltaMAP

                ' Zero slots are interleaved with real fields here: one after startingFuelRpm and
                ' five after startingIgnitionRpm. Each slot is two bytes because interByteValue is
                ' a UInt16.
                fs.Write(engineData.startingFuelRpm)
                fs.Write(interByteValue)
                fs.Write(engineData.startingIgnitionAngle)
                fs.Write(engineData.startingIgnitionRpm)
                fs.Write(interByteValue)
                fs.Write(interByteValue)
                fs.Write(interByteValue)
                fs.Write(interByteValue)
                fs.Write(interByteValue)
                fs.Write(engineData.decelFuelCompRpm)
                fs.Write(engineData.decelFuelCompMinTpsPercent)
                fs.Write(engineData.decelFuelCompRpmDelta)

                For i = 0 To UBound(engineData.chargeTimeArray)
                    fs.Write(engineData.chargeTimeArray(i))
                Next

                For i = 0 To UBound(engineData.batteryFuelCompArray)
                    fs.Write(engineData.batteryFuelCompArray(i))
                Next

                unsignedShortValue = 0

                ' Nine Short writes of 0, indexes 0 through 8, reserve 18 bytes between the
                ' battery compensation array and the digital output settings.
                For i = 0 To 8
                    fs.Write(unsignedShortValue)
                Next

                ' The digital output type and value arrays, then the digital input types, are each
                ' written in full, so every one of their lengths is part of the layout.
                For i = 0 To UBound(engineData.digitalOutputType)
                    fs.Write(engineData.digitalOutputType(i))
                Next

                For i = 0 To UBound(engineData.digitalOutputValues)
                    fs.Write(engineData.digitalOutputValues(i))
                Next

                For i = 0 To UBound(engineData.digitalInputType)
                    fs.Write(engineData.digitalInputType(i))
                Next

                For i = 0 To UBound(engineData.extraArray)
                    fs.Write(engineData.extraArray(i))
                Next

                ' First group of iac settings. Most of these fields are written again in the
                ' longer iac block further down. Each copy occupies its own position, so removing
                ' either one would shift the fields after it.
                fs.Write(engineData.iacEnable)
                fs.Write(engineData.iacPolarity)
                fs.Write(engineData.iacType)
                fs.Write(engineData.iacGainP)
                ' The value stays 0; the Short written next is a two-byte zero slot between
                ' iacGainP and iacDesiredPositionStart.
                unsignedShortValue = CShort(0)
                fs.Write(unsignedShortValue)
                fs.Write(engineData.iacDesiredPositionStart)
                fs.Write(engineData.iacDesiredPositionPark)
                fs.Write(engineData.iacDesiredPositionMin)
                fs.Write(engineData.iacDesiredPositionMax)
                fs.Write(engineData.iacIdleRpm0)
                fs.Write(engineData.iacIdleRpm1)
                fs.Write(engineData.iacRpmStart)
                fs.Write(engineData.iacTpsPercent)
                fs.Write(engineData.iacRpmDeadBand)
                fs.Write(engineData.everOtherRevOpenTime)
                fs.Write(engineData.everyOtherRevOpenTimeEnable)
                fs.Write(engineData.peakAndHoldEnable)

                ' dataAcqSaveList is not written in one piece. Entries 0 to 3 go here, 4 to 8
                ' after the pwm tables, 9 to 14 after the digitalOutputTestLightFlag entries, 15
                ' to 19 after lambdaMinLtfTemp, and 20 to 22 after infoStringArray. A new entry
                ' needs its own write placed somewhere in this sequence.
                fs.Write(engineData.dataAcqSaveList(0))
                fs.Write(engineData.dataAcqSaveList(1))
                fs.Write(engineData.dataAcqSaveList(2))
                fs.Write(engineData.dataAcqSaveList(3))

                fs.Write(engineData.iacDesiredPositionManual)
                fs.Write(engineData.iacMode)
                fs.Write(engineData.modelSpecificSetup)
                fs.Write(engineData.barometerType)
                fs.Write(engineData.barometerChannel)
                fs.Write(engineData.barometerLatch)
                fs.Write(engineData.fuelCompBaroEnable)
                fs.Write(engineData.ignitionCompBaroEnable)
                ' lambdaEnable is written here and again in the lambda group below; both copies
                ' come from the same field, so they hold the same value in a freshly written
                ' record.
                fs.Write(engineData.lambdaEnable)

                ' Each baro compensation array is written in full from its own bounds, fuel first,
                ' then ignition.
                For i = 0 To UBound(engineData.baroFuelCompArray)
                    fs.Write(engineData.baroFuelCompArray(i))
                Next

                For i = 0 To UBound(engineData.baroIgnCompArray)
                    fs.Write(engineData.baroIgnCompArray(i))
                Next

                ' Second copy of the four main tables, with the branch reversed relative to the
                ' first copy. For example, with usingSecondaryTablesFlag False the record holds
                ' fuel.raw in the first position and fuelSwapped here; with the flag True the two
                ' positions are exchanged.
                If Not usingSecondaryTablesFlag Then

                    For i = 0 To UBound(arrayData.fuelSwapped, 1)
                        For j = 0 To UBound(arrayData.fuelSwapped, 2)
                            fs.Write(arrayData.fuelSwapped(i, j))
                        Next
                    Next

                    For i = 0 To UBound(arrayData.ignitionSwapped, 1)
                        For j = 0 To UBound(arrayData.ignitionSwapped, 2)
                            fs.Write(arrayData.ignitionSwapped(i, j))
                        Next
                    Next

                    For i = 0 To UBound(arrayData.desiredLambdaSwapped, 1)
                        For j = 0 To UBound(arrayData.desiredLambdaSwapped, 2)
                            fs.Write(arrayData.desiredLambdaSwapped(i, j))
                        Next
                    Next

                    For i = 0 To UBound(arrayData.lambdaCorrectionFlagSwapped, 1)
                        For j = 0 To UBound(arrayData.lambdaCorrectionFlagSwapped, 2)
                            fs.Write(arrayData.lambdaCorrectionFlagSwapped(i, j))
                        Next
                    Next
                Else

                    For i = 0 To UBound(arrayData.fuel.raw, 1)
                        For j = 0 To UBound(arrayData.fuel.raw, 2)
                            fs.Write(arrayData.fuel.raw(i, j))
                        Next
                    Next

                    For i = 0 To UBound(arrayData.ignition.raw, 1)
                        For j = 0 To UBound(arrayData.ignition.raw, 2)
                            fs.Write(arrayData.ignition.raw(i, j))
                        Next
                    Next

                    For i = 0 To UBound(arrayData.desiredLambda.raw, 1)
                        For j = 0 To UBound(arrayData.desiredLambda.raw, 2)
                            fs.Write(arrayData.desiredLambda.raw(i, j))
                        Next
                    Next

                    For i = 0 To UBound(arrayData.lambdaCorrectionFlagArray, 1)
                        For j = 0 To UBound(arrayData.lambdaCorrectionFlagArray, 2)
                            fs.Write(arrayData.lambdaCorrectionFlagArray(i, j))
                        Next
                    Next

                End If

                ' Trigger and sync polarity and peak settings come first, followed by the lambda
                ' sensor, calibration and correction settings.
                fs.Write(engineData.triggerPolarityType)
                fs.Write(engineData.triggerPeakType)
                fs.Write(engineData.syncPolarityType)
                fs.Write(engineData.syncPeakType)
                fs.Write(engineData.lambdaSensorType)
                fs.Write(engineData.lambda1SensorChannel)
                fs.Write(engineData.lambdaEnable)
                fs.Write(engineData.lambdaTransport)
                fs.Write(engineData.lambdaResponse)
                fs.Write(engineData.lambda1Cal_0V)
                fs.Write(engineData.lambda1Cal_5V)
                fs.Write(engineData.lambda1Cal_1_Lambda_Volt)
                fs.Write(engineData.lambdaMaxStfEvents)
                fs.Write(engineData.lambdaMaxStf)
                fs.Write(engineData.lambdaMaxLtf)
                fs.Write(engineData.lambdaLtfStep)
                fs.Write(engineData.lambdaStfStep)
                fs.Write(engineData.lambdaDeadband)
                fs.Write(engineData.lambdaMaxPosTpsRate)
                fs.Write(engineData.lambdaMinTemp)
                fs.Write(engineData.floodClearEnable)

                ' unsignedShortValue was last set to 0 before iacDesiredPositionStart, so these
                ' two writes form a four-byte zero slot. Giving that variable another value
                ' earlier would put nonzero bytes here.
                fs.Write(unsignedShortValue)
                fs.Write(unsignedShortValue)
                fs.Write(engineData.lambdaStartupDelay)
                fs.Write(engineData.lambdaStfDeadband)
                fs.Write(engineData.primaryRevLimitDeadband)
                fs.Write(engineData.secondaryRevLimitDeadband)
                fs.Write(engineData.dataAcqStartChannel)
                fs.Write(engineData.dataAcqStartAndOr)
                fs.Write(engineData.dataAcqStartCondition)
                fs.Write(engineData.dataAcqUpdateCountMax)

                ' Eight analog channels, each stored as 8 name elements followed by 4 scale and
                ' offset pairs, in the order scale 0, offset 0, scale 1, offset 1, and so on. The
                ' counts are fixed, so the three arrays each need at least 8 entries. Each entry
                ' also needs at least 8 name or 4 calibration elements, or the indexing throws and
                ' the save stops.
                For i = 0 To 7

                    For j = 0 To 7
                        fs.Write(engineData.analogChannelName(i).nameArray(j))
                    Next

                    For j = 0 To 3
                        fs.Write(engineData.analogChannelScale(i).calArray(j))
                        fs.Write(engineData.analogChannelOffset(i).calArray(j))
                    Next
                Next

                ' Written once, ahead of the four frequency channels, not once per channel.
                fs.Write(engineData.frequencyChannelEnable)

                ' Four frequency channels, each with 8 name elements and 4 scale values; unlike
                ' the analog channels, no offsets are stored.
                For i = 0 To 3

                    For j = 0 To 7
                        fs.Write(engineData.frequencyChannelName(i).nameArray(j))
                    Next

                    For j = 0 To 3
                        fs.Write(engineData.frequencyChannelScale(i).calArray(j))
                    Next
                Next

                ' Each sensor's lower bound is written before its upper bound, sensor by sensor.
                fs.Write(engineData.tpsSensorLowerBounds)
                fs.Write(engineData.tpsSensorUpperBounds)
                fs.Write(engineData.airTempLowerBounds)
                fs.Write(engineData.airTempUpperBounds)
                fs.Write(engineData.waterTempLowerBounds)
                fs.Write(engineData.waterTempUpperBounds)
                fs.Write(engineData.mapSensorLowerBounds)
                fs.Write(engineData.mapSensorUpperBounds)
                fs.Write(engineData.barometerLowerBounds)
                fs.Write(engineData.barometerUpperBounds)
                fs.Write(engineData.peakAndHoldAdaptiveEnable)

                ' Delay, duty and flyback are interleaved per index for 8 indexes, so the 24
                ' values run delay 0, duty 0, flyback 0, delay 1, and so on.
                For i = 0 To 7
                    fs.Write(engineData.peakAndHoldDelay(i))
                    fs.Write(engineData.peakAndHoldDuty(i))
                    fs.Write(engineData.peakAndHoldFlyback(i))
                Next

                fs.Write(engineData.basicModeEnable)
                fs.Write(engineData.basicModeRevLimitBump)

                ' Three basicMode fuel and ignition pairs, interleaved the same way.
                For i = 0 To 2
                    fs.Write(engineData.basicModeFuelArray(i))
                    fs.Write(engineData.basicModeIgnitionArray(i))
                Next

                fs.Write(engineData.stagedEnable)
                fs.Write(engineData.stagedLoadIndex)
                fs.Write(engineData.stagedRpmIndex)
                fs.Write(engineData.boostRevLimitType)
                fs.Write(engineData.boostRevLimitMap)
                fs.Write(engineData.boostRevLimitDeadband)
                fs.Write(engineData.fastInterruptType)

                byteValue = CByte(0)

                ' A single zero byte between fastInterruptType and the two pwm frequency indexes.
                fs.Write(byteValue)
                fs.Write(engineData.pwmFrequencyIndexA)
                fs.Write(engineData.pwmFrequencyIndexB)

                ' Each pwm entry is written as its enable and two type fields, then its x and y
                ' values interleaved by index, then its 2-D table row by row. The interleaving
                ' loop takes its count from xArray, so yArray must have at least as many entries.
                ' Any extra yArray entries are left out.
                For i = 0 To UBound(engineData.pwm)
                    fs.Write(engineData.pwm(i).enable)
                    fs.Write(engineData.pwm(i).xType)
                    fs.Write(engineData.pwm(i).yType)
                    For j = 0 To UBound(engineData.pwm(i).xArray)
                        fs.Write(engineData.pwm(i).xArray(j))
                        fs.Write(engineData.pwm(i).yArray(j))
                    Next
                    For j = 0 To UBound(engineData.pwm(i).array, 1)
                        For k = 0 To UBound(engineData.pwm(i).array, 2)
                            fs.Write(engineData.pwm(i).array(j, k))
                        Next
                    Next
                Next

                fs.Write(engineData.dataAcqSaveList(4))
                fs.Write(engineData.dataAcqSaveList(5))
                fs.Write(engineData.dataAcqSaveList(6))
                fs.Write(engineData.dataAcqSaveList(7))
                fs.Write(engineData.dataAcqSaveList(8))

                fs.Write(engineData.engineType)
                fs.Write(engineData.modelConfig)

                ' Each comp entry contributes its load axis and its temp axis, each in full, and
                ' then its table row by row. The axes are not interleaved as in the pwm entries.
                For i = 0 To UBound(engineData.comp)
                    For j = 0 To UBound(engineData.comp(i).loadArray)
                        fs.Write(engineData.comp(i).loadArray(j))
                    Next

                    For j = 0 To UBound(engineData.comp(i).tempArray)
                        fs.Write(engineData.comp(i).tempArray(j))
                    Next

                    For j = 0 To UBound(engineData.comp(i).array, 1)
                        For k = 0 To UBound(engineData.comp(i).array, 2)
                            fs.Write(engineData.comp(i).array(j, k))
                        Next
                    Next
                Next

                For i = 0 To UBound(engineData.fuelAngleArray)
                    fs.Write(engineData.fuelAngleArray(i))
                Next

                For i = 0 To UBound(engineData.UIextraS)
                    fs.Write(engineData.UIextraS(i))
                Next

                For i = 0 To UBound(engineData.SIextraS)
                    fs.Write(engineData.SIextraS(i))
                Next

                fs.Write(engineData.user1TempSensorType)
                fs.Write(engineData.user2TempSensorType)

                ' A fixed 4 by 3 loop writes 12 tempSensorResistance values row by row, so the
                ' array's bounds must be at least 3 and 2.
                For i = 0 To 3
                    For j = 0 To 2
                        fs.Write(engineData.tempSensorResistance(i, j))
                    Next
                Next

                ' Four analog cut entries, each written as channel, then type, then its two cut
                ' points.
                For i = 0 To 3
                    fs.Write(engineData.analogCutChannel(i))
                    fs.Write(engineData.analogCutType(i))

                    For j = 0 To 1
                        fs.Write(engineData.analogCutPoints(i, j))
                    Next j
                Next

                fs.Write(engineData.userTempEnable)
                fs.Write(engineData.mapSensorUpperCal)
                fs.Write(engineData.mapSensorLowerCal)
                fs.Write(engineData.barometerUpperCal)
                fs.Write(engineData.barometerLowerCal)
                fs.Write(engineData.ignitionAngleMax)
                fs.Write(engineData.ignitionAngleMin)
                fs.Write(engineData.dataAcqStartValue)
                fs.Write(engineData.dataAcqStartGreaterLess)
                fs.Write(engineData.tcType)
                fs.Write(engineData.tcEnable)

                ' Four fixed tcChannel entries, then tcPulses, tcDistance and tcAverageFactor,
                ' each as a pair in index order.
                fs.Write(engineData.tcChannel(0))
                fs.Write(engineData.tcChannel(1))
                fs.Write(engineData.tcChannel(2))
                fs.Write(engineData.tcChannel(3))

                fs.Write(engineData.tcPulses(0))
                fs.Write(engineData.tcPulses(1))
                fs.Write(engineData.tcDistance(0))
                fs.Write(engineData.tcDistance(1))
                fs.Write(engineData.tcAverageFactor(0))
                fs.Write(engineData.tcAverageFactor(1))
                fs.Write(engineData.tcDesiredValue)
                fs.Write(engineData.tcMaxIgnitionReduction)
                fs.Write(engineData.tcMaxIgnitionCutPercent)
                fs.Write(engineData.tcGainP)
                fs.Write(engineData.tcGainI)
                fs.Write(engineData.tcCutGainP)
                fs.Write(engineData.tcCutGainI)

                byteValue = CByte(0)

                ' Another single zero byte from byteValue, ahead of the eight cylinderTooth values
                ' and the eight cylinderOffsetAngle values.
                fs.Write(byteValue)
                fs.Write(engineData.cylinderTooth(0))
                fs.Write(engineData.cylinderTooth(1))
                fs.Write(engineData.cylinderTooth(2))
                fs.Write(engineData.cylinderTooth(3))
                fs.Write(engineData.cylinderTooth(4))
                fs.Write(engineData.cylinderTooth(5))
                fs.Write(engineData.cylinderTooth(6))
                fs.Write(engineData.cylinderTooth(7))
                fs.Write(engineData.cylinderOffsetAngle(0))
                fs.Write(engineData.cylinderOffsetAngle(1))
                fs.Write(engineData.cylinderOffsetAngle(2))
                fs.Write(engineData.cylinderOffsetAngle(3))
                fs.Write(engineData.cylinderOffsetAngle(4))
                fs.Write(engineData.cylinderOffsetAngle(5))
                fs.Write(engineData.cylinderOffsetAngle(6))
                fs.Write(engineData.cylinderOffsetAngle(7))
                fs.Write(engineData.lambda1UpperBounds)
                fs.Write(engineData.lambda1LowerBounds)
                fs.Write(engineData.syncTooth)
                fs.Write(engineData.airTempFilterType)
                fs.Write(engineData.waterTempFilterType)
                fs.Write(engineData.mapFilterType)
                fs.Write(engineData.tpsFilterType)
                fs.Write(engineData.baroFilterType)
                fs.Write(engineData.lambda1FilterType)
                fs.Write(engineData.analogChannelFilter(0))
                fs.Write(engineData.analogChannelFilter(1))
                fs.Write(engineData.analogChannelFilter(2))
                fs.Write(engineData.analogChannelFilter(3))
                fs.Write(engineData.analogChannelFilter(4))
                fs.Write(engineData.analogChannelFilter(5))
                fs.Write(engineData.analogChannelFilter(6))
                fs.Write(engineData.analogChannelFilter(7))
                fs.Write(engineData.fuelCompMapEnable)
                fs.Write(engineData.ignitionCompMapEnable)

                ' mapCompMapArray sets the count, and the map, fuel and ignition values are
                ' interleaved per index, so the other two arrays need at least as many entries.
                ' With an upper bound of 7 this writes 24 values in triples.
                For i = 0 To UBound(engineData.mapCompMapArray)
                    fs.Write(engineData.mapCompMapArray(i))
                    fs.Write(engineData.mapCompFuelArray(i))
                    fs.Write(engineData.mapCompIgnitionArray(i))
                Next

                For i = 0 To UBound(engineData.digitalInputFixedAdvance)
                    fs.Write(engineData.digitalInputFixedAdvance(i))
                Next

                fs.Write(engineData.lambdaMinRpm)
                fs.Write(engineData.lambdaMaxRpm)
                fs.Write(engineData.lambdaMinLoad)
                fs.Write(engineData.lambdaMaxLoad)

                ' Each user entry writes enable, type and channel, then typeArray and channelArray
                ' interleaved by index, with typeArray setting the count. The user names are
                ' stored near the end of the record in a separate loop over the same array.
                For i = 0 To UBound(engineData.user)
                    fs.Write(engineData.user(i).enable)
                    fs.Write(engineData.user(i).type)
                    fs.Write(engineData.user(i).channel)
                    For j = 0 To UBound(engineData.user(i).typeArray)
                        fs.Write(engineData.user(i).typeArray(j))
                        fs.Write(engineData.user(i).channelArray(j))
                    Next
                Next

                fs.Write(engineData.smartCoilEnable)
                fs.Write(engineData.infoLightEnable1)
                fs.Write(engineData.infoLightEnable2)
                fs.Write(engineData.cylinderCompFuelType)

                ' The fuel cylinder compensation input axis comes before its value table; the
                ' ignition version further down uses the same shape.
                For i = 0 To UBound(engineData.cylinderCompFuelInputArray)
                    fs.Write(engineData.cylinderCompFuelInputArray(i))
                Next

                For i = 0 To UBound(engineData.cylinderCompFuelValueArray, 1)
                    For j = 0 To UBound(engineData.cylinderCompFuelValueArray, 2)
                        fs.Write(engineData.cylinderCompFuelValueArray(i, j))
                    Next
                Next

                ' iacRpmBump is written here and again at the end of the long iac block.
                For i = 0 To UBound(engineData.iacRpmBump)
                    fs.Write(engineData.iacRpmBump(i))
                Next

                fs.Write(engineData.cylinderCompFuelEnable)
                fs.Write(engineData.frequencyChannelFilter(0))
                fs.Write(engineData.frequencyChannelFilter(1))
                fs.Write(engineData.frequencyChannelFilter(2))
                fs.Write(engineData.frequencyChannelFilter(3))

                fs.Write(engineData.iacRpmFilterType)
                fs.Write(engineData.tcMinTps)
                fs.Write(engineData.tcMinNonDrivenSpeed)

                ' tcDesiredArray uses a different order from the pwm entries: its two type fields,
                ' then its table row by row, and only then its x array and its y array, each in
                ' full.
                fs.Write(engineData.tcDesiredArray.xType)
                fs.Write(engineData.tcDesiredArray.yType)
                For i = 0 To UBound(engineData.tcDesiredArray.array, 1)
                    For j = 0 To UBound(engineData.tcDesiredArray.array, 2)
                        fs.Write(engineData.tcDesiredArray.array(i, j))
                    Next
                Next
                For j = 0 To UBound(engineData.tcDesiredArray.xArray)
                    fs.Write(engineData.tcDesiredArray.xArray(j))
                Next
                For j = 0 To UBound(engineData.tcDesiredArray.yArray)
                    fs.Write(engineData.tcDesiredArray.yArray(j))
                Next

                byteValue = CByte(0)

                ' 84 zero bytes, indexes 0 through 83.
                For i = 0 To 83
                    fs.Write(byteValue)
                Next

                ' Digital input names, then digital output names, each name's elements written in
                ' order. The counts come from each entry's own array, so a name array of a
                ' different length changes the record size.
                For i = 0 To UBound(engineData.digitalInputName)
                    For j = 0 To UBound(engineData.digitalInputName(i).nameArray)
                        fs.Write(engineData.digitalInputName(i).nameArray(j))
                    Next
                Next

                For i = 0 To UBound(engineData.digitalOutputName)
                    For j = 0 To UBound(engineData.digitalOutputName(i).nameArray)
                        fs.Write(engineData.digitalOutputName(i).nameArray(j))
                    Next
                Next

                fs.Write(engineData.lambdaDisplayType) '0 = Lambda, 1 = AFR
                fs.Write(engineData.lambdaPrimaryStochRatio) 'in 0.1 AFR, eg: 147 = 14.7 AFR
                fs.Write(engineData.lambdaSecondaryStochRatio) 'in 0.1 AFR, eg: 136 = 13.6 AFR
                fs.Write(engineData.digitalInputDirection)

                fs.Write(engineData.iacUpdateRate) 'iacUpdateMsec
                fs.Write(engineData.iacStartTime)

                fs.Write(engineData.tcFilterType(0))
                fs.Write(engineData.tcFilterType(1))
                fs.Write(engineData.tcFilterType(2))
                fs.Write(engineData.tcFilterType(3))

                ' Fixed count of 10, so digitalOutputTestLightFlag must have an upper bound of at
                ' least 9.
                For i = 0 To 9
                    fs.Write(engineData.digitalOutputTestLightFlag(i))
                Next

                ' Two-byte zero slot between the test light flags and the next dataAcqSaveList
                ' entries.
                fs.Write(interByteValue)

                fs.Write(engineData.dataAcqSaveList(9))
                fs.Write(engineData.dataAcqSaveList(10))
                fs.Write(engineData.dataAcqSaveList(11))
                fs.Write(engineData.dataAcqSaveList(12))
                fs.Write(engineData.dataAcqSaveList(13))
                fs.Write(engineData.dataAcqSaveList(14))

                byteValue = CByte(0)

                ' 229 zero bytes, indexes 0 through 228. byteValue keeps this 0 until it is next
                ' assigned, and the single byte written between iacControlTime and uavEnable
                ' relies on that.
                For i = 0 To 228
                    fs.Write(byteValue)
                Next

                ' dataExpanderMode comes from engineData, but the rows after it come from the
                ' form's separate dataExpander array.
                fs.Write(engineData.dataExpanderMode)

                ' Each dataExpander row stores all of its name elements, then all offsets, then
                ' all scales, with each count taken from that row's own arrays.
                For i = 0 To UBound(dataExpander) 'row's
                    For j = 0 To UBound(dataExpander(i).nameArray) 'column's
                        fs.Write(dataExpander(i).nameArray(j))
                    Next
                    For j = 0 To UBound(dataExpander(i).offsetArray) 'column's
                        fs.Write(dataExpander(i).offsetArray(j))
                    Next
                    For j = 0 To UBound(dataExpander(i).scaleArray) 'column's
                        fs.Write(dataExpander(i).scaleArray(j))
                    Next
                Next

                ' Full iac block. Several of these fields were already written earlier in the
                ' record, and those earlier copies still hold their own positions, so this block
                ' adds to the layout rather than replacing anything.
                fs.Write(engineData.iacEnable)
                fs.Write(engineData.iacPolarity)
                fs.Write(engineData.iacType)
                fs.Write(engineData.iacGainP)
                fs.Write(engineData.iacGainI)
                fs.Write(engineData.iacGainD)
                fs.Write(engineData.iacRpmDeadBand)
                fs.Write(engineData.iacMaxRpm)
                fs.Write(engineData.iacMaxLoad)
                fs.Write(engineData.iacRpmStart)
                fs.Write(engineData.iacMinPosition)
                fs.Write(engineData.iacMaxPosition)
                fs.Write(engineData.iacStepRateType)
                fs.Write(engineData.iacPowerLevelType)
                fs.Write(engineData.iacRpmFilterType)
                fs.Write(engineData.iacLoadType)
                fs.Write(engineData.iacTempType)
                fs.Write(engineData.iacTpsPercent)
                fs.Write(engineData.iacStartTime)
                fs.Write(engineData.iacUpdateRate)

                fs.Write(engineData.iacDesiredPositionManual)
                fs.Write(engineData.iacMode)

                fs.Write(engineData.iacIgnCompEnable)

                ' The load and temp axes, the park table row by row, and the remaining iac arrays
                ' each follow in full from their own bounds.
                For i = 0 To UBound(engineData.iacLoadArray)
                    fs.Write(engineData.iacLoadArray(i))
                Next
                For i = 0 To UBound(engineData.iacTempArray)
                    fs.Write(engineData.iacTempArray(i))
                Next
                For i = 0 To UBound(engineData.iacParkArray, 1)
                    For j = 0 To UBound(engineData.iacParkArray, 2)
                        fs.Write(engineData.iacParkArray(i, j))
                    Next
                Next
                For i = 0 To UBound(engineData.iacTargetRpmArray)
                    fs.Write(engineData.iacTargetRpmArray(i))
                Next
                For i = 0 To UBound(engineData.iacStartPositionArray)
                    fs.Write(engineData.iacStartPositionArray(i))
                Next
                For i = 0 To UBound(engineData.iacTargetPositionArray)
                    fs.Write(engineData.iacTargetPositionArray(i))
                Next
                For i = 0 To UBound(engineData.iacIgnCompArray)
                    fs.Write(engineData.iacIgnCompArray(i))
                Next
                For i = 0 To UBound(engineData.iacIgnTargetErrorArray)
                    fs.Write(engineData.iacIgnTargetErrorArray(i))
                Next
                For i = 0 To UBound(engineData.iacRpmBump)
                    fs.Write(engineData.iacRpmBump(i))
                Next

                ' The starting fuel block repeats fuelCompStartingEnable and startingFuelRpm from
                ' the enable run near the start, with two two-byte zero slots after the rpm.
                fs.Write(engineData.fuelCompStartingEnable)
                fs.Write(engineData.startingFuelRpm)
                fs.Write(interByteValue)
                fs.Write(interByteValue)
                fs.Write(engineData.startingFuelTempType)
                For i = 0 To UBound(engineData.startingFuelTempArray)
                    fs.Write(engineData.startingFuelTempArray(i))
                Next

                ' startingFuelBeforeArray is 2-D and goes row by row; the after, delay, decay and
                ' time arrays that follow are 1-D.
                For i = 0 To UBound(engineData.startingFuelBeforeArray, 1)
                    For j = 0 To UBound(engineData.startingFuelBeforeArray, 2)
                        fs.Write(engineData.startingFuelBeforeArray(i, j))
                    Next
                Next
                For i = 0 To UBound(engineData.startingFuelAfterArray)
                    fs.Write(engineData.startingFuelAfterArray(i))
                Next
                For i = 0 To UBound(engineData.startingFuelDelayArray)
                    fs.Write(engineData.startingFuelDelayArray(i))
                Next
                For i = 0 To UBound(engineData.startingFuelDecayArray)
                    fs.Write(engineData.startingFuelDecayArray(i))
                Next
                For i = 0 To UBound(engineData.startingFuelTimeArray)
                    fs.Write(engineData.startingFuelTimeArray(i))
                Next

                ' Starting ignition enable, rpm and angle are written again here in the order
                ' enable, rpm, angle; the earlier copy wrote the angle before the rpm.
                fs.Write(engineData.ignitionCompStartingEnable)
                fs.Write(engineData.startingIgnitionRpm)
                fs.Write(engineData.startingIgnitionAngle)
                fs.Write(engineData.accelType)
                fs.Write(engineData.accelTempType)
                ' accelBaseArray sets the count for ten accel arrays interleaved per index, so
                ' each of the other nine needs at least as many entries. With 8 entries this
                ' writes 80 values, ten per index.
                For i = 0 To UBound(engineData.accelBaseArray)
                    fs.Write(engineData.accelBaseArray(i))
                    fs.Write(engineData.accelRateArray(i))
                    fs.Write(engineData.accelTimeArray(i))
                    fs.Write(engineData.accelTimeRpmArray(i))
                    fs.Write(engineData.accelLoadArray(i))
                    fs.Write(engineData.accelLoadCompArray(i))
                    fs.Write(engineData.accelRpmArray(i))
                    fs.Write(engineData.accelRpmCompArray(i))
                    fs.Write(engineData.accelTempArray(i))
                    fs.Write(engineData.accelTempCompArray(i))
                Next

                fs.Write(engineData.triggerFilterType)
                fs.Write(engineData.cylinderCompIgnitionType)
                fs.Write(engineData.cylinderCompIgnitionEnable)
                ' Same shape as the fuel cylinder compensation: input axis, then value table row
                ' by row. Here both the type and the enable come before it.
                For i = 0 To UBound(engineData.cylinderCompIgnitionInputArray)
                    fs.Write(engineData.cylinderCompIgnitionInputArray(i))
                Next
                For i = 0 To UBound(engineData.cylinderCompIgnitionValueArray, 1)
                    For j = 0 To UBound(engineData.cylinderCompIgnitionValueArray, 2)
                        fs.Write(engineData.cylinderCompIgnitionValueArray(i, j))
                    Next
                Next

                fs.Write(engineData.missingToothSensitivityType)

                For i = 0 To UBound(engineData.startingFuelPrimingPulseArray)
                    fs.Write(engineData.startingFuelPrimingPulseArray(i))
                Next

                fs.Write(engineData.accelDecelTimePercent)
                fs.Write(engineData.lambda2SensorChannel)
                fs.Write(engineData.lambda2Cal_0V)
                fs.Write(engineData.lambda2Cal_5V)
                fs.Write(engineData.lambda2Cal_1_Lambda_Volt)
                fs.Write(engineData.lambda1UpperBounds)
                fs.Write(engineData.lambda1LowerBounds)
                fs.Write(engineData.lambda2InjectorMapping)

                fs.Write(engineData.lambda2FilterType)
                fs.Write(engineData.mafLowerBounds)
                fs.Write(engineData.mafUpperBounds)
                fs.Write(engineData.mafSensorChannel)
                fs.Write(engineData.mafSensorType)
                fs.Write(engineData.mafFilterType)
                ' Two fixed 16-entry arrays: all mafSensorVoltageCal entries first, then all
                ' mafSensorGramsPerSecCal entries, not interleaved.
                For i = 0 To 15
                    fs.Write(engineData.mafSensorVoltageCal(i))
                Next
                For i = 0 To 15
                    fs.Write(engineData.mafSensorGramsPerSecCal(i))
                Next
                ' canBusChannelList is spread over the record like dataAcqSaveList. Entries 0 and
                ' 1 go here, 2 and 3 before the canBusChannelMapping values, 4 before
                ' systemDistanceType, and 5 after iacAdaptiveTime.
                fs.Write(engineData.canBusRate)
                fs.Write(engineData.canBusChannelList(0))
                fs.Write(engineData.canBusChannelList(1))

                fs.Write(engineData.lcEnable)
                fs.Write(engineData.lcType)
                fs.Write(engineData.lcArmChannel)
                fs.Write(engineData.lcArmInvertFlag)
                fs.Write(engineData.lcStartChannel)
                fs.Write(engineData.lcStartInvertFlag)
                fs.Write(engineData.lcRevLimitRpmDeadBand)
                ' lcTimeArray and lcRevLimitRpmArray each use a fixed count of 8 and are written
                ' one after the other, not interleaved.
                For i = 0 To 7
                    fs.Write(engineData.lcTimeArray(i))
                Next
                For i = 0 To 7
                    fs.Write(engineData.lcRevLimitRpmArray(i))
                Next
                fs.Write(engineData.iacControlTime)

                ' byteValue is still 0 from the zero run after the test light flags, so this is a
                ' one-byte zero slot.
                fs.Write(byteValue)
                fs.Write(engineData.uavEnable)
                fs.Write(engineData.uavFuelFlowRate)
                fs.Write(engineData.uavFuelPressureRefFlag)
                fs.Write(engineData.uavFuelResetPort)
                fs.Write(engineData.uavFuelCorrectionMaxFactor)

                byteValue = CByte(0)
                unsignedShortValue = 0
                ' One zero byte and two zero Shorts, five bytes in all, separate the uav fields
                ' from the pwm arm and start settings.
                fs.Write(byteValue)
                fs.Write(unsignedShortValue)
                fs.Write(unsignedShortValue)
                ' Second pass over the pwm entries, adding each entry's arm and start trigger
                ' fields in the same entry order as the first pass.
                For i = 0 To UBound(engineData.pwm)
                    fs.Write(engineData.pwm(i).armChannel)
                    fs.Write(engineData.pwm(i).armCondition)
                    fs.Write(engineData.pwm(i).armValue)
                    fs.Write(engineData.pwm(i).startChannel)
                    fs.Write(engineData.pwm(i).startCondition)
                    fs.Write(engineData.pwm(i).startValue)
                Next

                byteValue = CByte(0)
                fs.Write(engineData.pulse2syncChannel)
                fs.Write(engineData.pulse2SyncDelta)
                fs.Write(engineData.pulse2SyncPercent)
                fs.Write(engineData.pulse2SyncRpm)
                fs.Write(engineData.iacDisableValue)
                fs.Write(engineData.iacDisableCondition)
                fs.Write(engineData.iacDisableChannel)
                fs.Write(engineData.run2SyncEnable)
                ' cylinderOrder uses fixed indexes 0 to 3, so the array needs at least four
                ' entries.
                fs.Write(engineData.cylinderOrder(0))
                fs.Write(engineData.cylinderOrder(1))
                fs.Write(engineData.cylinderOrder(2))
                fs.Write(engineData.cylinderOrder(3))
                fs.Write(engineData.barometerLoadMax)
                fs.Write(engineData.barometerRpmMax)
                fs.Write(engineData.barometerDelayTime)
                fs.Write(engineData.lambdaEnableDelayTime)
                fs.Write(engineData.lambdaMaxNegTpsRate)

                fs.Write(engineData.startingIgnitionCycles)
                fs.Write(engineData.startingIgnitionFireOnToothEdgeFlag)

                fs.Write(engineData.slArmChannel)
                fs.Write(engineData.slArmInvertFlag)
                fs.Write(engineData.slChannel)
                fs.Write(engineData.slDeadBand)
                fs.Write(engineData.slDistance)
                fs.Write(engineData.slEnable)
                fs.Write(engineData.slFilterType)
                fs.Write(engineData.slMaxSpeed)
                fs.Write(engineData.slPulses)
                fs.Write(engineData.slType)

                ' Five rows, each written as a volt value, an rpm value and then that row's five
                ' table cells. The resulting 35 values interleave the two axes with the table
                ' instead of storing them apart.
                For i = 0 To 4
                    fs.Write(engineData.chargeTimeVoltArray(i))
                    fs.Write(engineData.chargeTimeRpmArray(i))

                    For j = 0 To 4
                        fs.Write(engineData.chargeTimeValueArray(i, j))
                    Next
                Next

                fs.Write(engineData.airTempSensorOutOfRangeValue)
                fs.Write(engineData.waterTempSensorOutOfRangeValue)
                fs.Write(engineData.mapSensorOutOfRangeValue)
                fs.Write(engineData.tpsSensorOutOfRangeValue)
                fs.Write(engineData.barometerSensorOutOfRangeValue)
                fs.Write(engineData.lambda1SensorOutOfRangeValue)
                fs.Write(engineData.lambda2SensorOutOfRangeValue)
                fs.Write(engineData.mafSensorOutOfRangeValue)

                fs.Write(engineData.canBusChannelList(2))
                fs.Write(engineData.canBusChannelList(3))

                ' Eight fixed canBusChannelMapping entries in index order.
                fs.Write(engineData.canBusChannelMapping(0))
                fs.Write(engineData.canBusChannelMapping(1))
                fs.Write(engineData.canBusChannelMapping(2))
                fs.Write(engineData.canBusChannelMapping(3))
                fs.Write(engineData.canBusChannelMapping(4))
                fs.Write(engineData.canBusChannelMapping(5))
                fs.Write(engineData.canBusChannelMapping(6))
                fs.Write(engineData.canBusChannelMapping(7))

                ' analogChannelCalRange sets the count for five calibration arrays written per
                ' index, range first.
                For i = 0 To UBound(engineData.analogChannelCalRange)
                    fs.Write(engineData.analogChannelCalRange(i))
                    fs.Write(engineData.analogChannelCalValue1(i))
                    fs.Write(engineData.analogChannelCalValue2(i))
                    fs.Write(engineData.analogChannelCalVoltage1(i))
                    fs.Write(engineData.analogChannelCalVoltage2(i))
                Next

                ' Each pComp entry writes its tps axis, then its pressure axis, then its table row
                ' by row.
                For i = 0 To UBound(engineData.pComp)
                    For j = 0 To UBound(engineData.pComp(i).tpsArray)
                        fs.Write(engineData.pComp(i).tpsArray(j))
                    Next
                    For j = 0 To UBound(engineData.pComp(i).pressureArray)
                        fs.Write(engineData.pComp(i).pressureArray(j))
                    Next
                    For j = 0 To UBound(engineData.pComp(i).array, 1)
                        For k = 0 To UBound(engineData.pComp(i).array, 2)
                            fs.Write(engineData.pComp(i).array(j, k))
                        Next
                    Next
                Next

                fs.Write(engineData.canBusType)

                ' Third pass over the pwm entries, this time the closed-loop settings, ten fields
                ' per entry.
                For i = 0 To UBound(engineData.pwm)
                    fs.Write(engineData.pwm(i).closedLoopFlag)
                    fs.Write(engineData.pwm(i).closedLoopType)
                    fs.Write(engineData.pwm(i).gainP)
                    fs.Write(engineData.pwm(i).gainI)
                    fs.Write(engineData.pwm(i).gainD)
                    fs.Write(engineData.pwm(i).maxPwm)
                    fs.Write(engineData.pwm(i).minPwm)
                    fs.Write(engineData.pwm(i).filter)
                    fs.Write(engineData.pwm(i).deadBand)
                    fs.Write(engineData.pwm(i).direction)
                Next

                fs.Write(engineData.lambdaMinLtfTemp)

                fs.Write(engineData.dataAcqSaveList(15))
                fs.Write(engineData.dataAcqSaveList(16))
                fs.Write(engineData.dataAcqSaveList(17))
                fs.Write(engineData.dataAcqSaveList(18))
                fs.Write(engineData.dataAcqSaveList(19))

                fs.Write(engineData.lcArmValue)
                fs.Write(engineData.lcStartValue)

                For i = 0 To UBound(engineData.lcIgnitionCompArray)
                    fs.Write(engineData.lcIgnitionCompArray(i))
                Next

                fs.Write(engineData.canBusChannelList(4))
                fs.Write(engineData.systemDistanceType)
                fs.Write(engineData.tcArmChannel)
                fs.Write(engineData.tcArmInvertFlag)
                fs.Write(engineData.tcArmValue)
                fs.Write(engineData.tachDutyFlag)
                fs.Write(engineData.lambdaStfGain)

                fs.Write(engineData.digitalInputFuelCompEnable)
                fs.Write(engineData.digitalInputFuelCompFilter)
                fs.Write(engineData.digitalInputFuelCompInvertFlag)

                ' Seven digitalInputFuelComp values, indexes 0 to 6, after its enable, filter and
                ' invert fields; the ignition version that follows has the same shape.
                For i = 0 To 6
                    fs.Write(engineData.digitalInputFuelComp(i))
                Next

                fs.Write(engineData.digitalInputIgnCompEnable)
                fs.Write(engineData.digitalInputIgnCompFilter)
                fs.Write(engineData.digitalInputIgnCompInvertFlag)

                For i = 0 To 6
                    fs.Write(engineData.digitalInputIgnComp(i))
                Next

                fs.Write(engineData.random2SyncEnable)
                fs.Write(engineData.uavCylinderTemp1Channel)
                fs.Write(engineData.uavCylinderTemp2Channel)
                fs.Write(engineData.uavExhaustTemp1Channel)
                fs.Write(engineData.uavExhaustTemp2Channel)
                fs.Write(engineData.barometerRefToManifoldFlag)

                ' Uses a fixed count of 8 pwm entries, unlike the earlier pwm passes that take the
                ' array's upper bound. The array needs at least 8 entries, each with at least 4
                ' feed-forward pwm and ref values, interleaved per index.
                For i = 0 To 7
                    For j = 0 To 3
                        fs.Write(engineData.pwm(i).feedForwardPwmArray(j))
                        fs.Write(engineData.pwm(i).feedForwardRefArray(j))
                    Next
                Next

                fs.Write(engineData.iacFiveWireUserOtherPortsFlag)

                fs.Write(engineData.iacAdaptiveEnable)
                fs.Write(engineData.iacAdaptiveMinTemp)
                fs.Write(engineData.iacAdaptivePosition)
                fs.Write(engineData.iacAdaptiveMaxTemp)

                ' decelBaseArray and decelRateArray interleaved for 8 fixed indexes.
                For i = 0 To 7
                    fs.Write(engineData.decelBaseArray(i))
                    fs.Write(engineData.decelRateArray(i))
                Next

                fs.Write(engineData.accelMinLoad)

                ' pwm disableValue, again with a fixed count of 8 entries.
                For i = 0 To 7
                    fs.Write(engineData.pwm(i).disableValue)
                Next

                fs.Write(engineData.lambdaTempSensorType)
                fs.Write(engineData.decelMinRpm)
                fs.Write(engineData.iacRangeExtender)

                ' Four decel arrays interleaved per index for 8 indexes, 32 values in all.
                For i = 0 To 7
                    fs.Write(engineData.decelTimeArray(i))
                    fs.Write(engineData.decelLoadCompArray(i))
                    fs.Write(engineData.decelTempCompArray(i))
                    fs.Write(engineData.decelRpmCompArray(i))
                Next

                fs.Write(engineData.airTempAnalogCal1)
                fs.Write(engineData.airTempAnalogCal2)
                fs.Write(engineData.waterTempAnalogCal1)
                fs.Write(engineData.waterTempAnalogCal2)
                fs.Write(engineData.lambdaTransportValue(0))
                fs.Write(engineData.lambdaTransportValue(1))
                fs.Write(engineData.lambdaTransportValue(2))
                fs.Write(engineData.lambdaTransportValue(3))
                fs.Write(engineData.lambdaTransportLoad(0))
                fs.Write(engineData.lambdaTransportLoad(1))
                fs.Write(engineData.lambdaTransportLoad(2))
                fs.Write(engineData.lambdaTransportLoad(3))
                fs.Write(engineData.airTempSensorChannel)
                fs.Write(engineData.waterTempSensorChannel)
                fs.Write(engineData.iacUpdateRatePark)
                fs.Write(engineData.iacUpdateRateIncrease)
                fs.Write(engineData.iacUpdateRateDecrease)

                ' Fixed 128 entries of infoStringArray, which comes from arrayData rather than
                ' engineData and needs at least 128 entries.
                For i = 0 To 127
                    fs.Write(arrayData.infoStringArray(i))
                Next

                fs.Write(engineData.dataAcqSaveList(20))
                fs.Write(engineData.dataAcqSaveList(21))
                fs.Write(engineData.dataAcqSaveList(22))

                fs.Write(engineData.accelFilterType)

                fs.Write(engineData.fuelPumpPrimeTime)
                fs.Write(engineData.slIgnitionCutFeedForward)
                fs.Write(engineData.slIgnitionCutPercentStep)
                fs.Write(engineData.iacAdaptiveTime)
                fs.Write(engineData.canBusChannelList(5))

                fs.Write(engineData.iacUpdateRateStart)
                fs.Write(engineData.iacFuelCompEnable)

                For i = 0 To 7
                    fs.Write(engineData.iacFuelPositionArray(i))
                    fs.Write(engineData.iacFuelCompArray(i))
                Next

                ' Minimum and maximum position pairs interleaved for 8 fixed indexes, after the 8
                ' fuel position and compensation pairs above.
                For i = 0 To 7
                    fs.Write(engineData.iacMinPositionArray(i))
                    fs.Write(engineData.iacMaxPositionArray(i))
                Next

                fs.Write(engineData.iacFuelCompRangeEnable)
                fs.Write(engineData.iacAdaptiveMaxTime)

                fs.Write(engineData.iacBumpEnable)
                fs.Write(engineData.iacBumpInputChannel)
                fs.Write(engineData.iacBumpInputInvertFlag)
                fs.Write(engineData.iacBumpOutputChannel)
                fs.Write(engineData.iacBumpOutputDuration)
                fs.Write(engineData.iacBumpOutputOnWithInputFlag)
                fs.Write(engineData.iacBumpPercentFuel)
                fs.Write(engineData.iacBumpPosition)
                fs.Write(engineData.iacBumpOutputInvertFlag)
                fs.Write(engineData.iacAdaptiveLockout)


                byteValue = CByte(0)
                ' 17 zero bytes, indexes 0 through 16.
                For i = 0 To 16
                    fs.Write(byteValue)
                Next


                fs.Write(engineData.slIgnitionAngle)
                fs.Write(engineData.slPercentCutDeadBand)
                fs.Write(engineData.slIgnitionAngleFlag)
                fs.Write(engineData.oilInjectionEnable)
                fs.Write(engineData.oilInjectionChannel)
                fs.Write(engineData.oilInjectionPulseWidth)
                ' 17 oil injection pulse and rpm pairs, interleaved per index.
                For i = 0 To 16
                    fs.Write(engineData.oilInjectionPulseArray(i))
                    fs.Write(engineData.oilInjectionRpmArray(i))
                Next

                fs.Write(engineData.speedoEnable)
                fs.Write(engineData.speedoInputChannel)
                fs.Write(engineData.speedoOutputChannel)
                fs.Write(engineData.speedoDistancePerRev)
                fs.Write(engineData.speedoPulsesPerMile)
                fs.Write(engineData.speedoPulsesPerRev)

                fs.Write(engineData.fastInterruptDelayTimeIndex)
                fs.Write(engineData.fastInterruptCutTimeIndex)

                ' Sets byteValue to 0 for the 17-byte zero run after the hbridge entries; the user
                ' name and hbridge loops in between do not use it.
                byteValue = CByte(0)

                ' User names for each user entry, stored apart from the rest of the user settings
                ' written earlier.
                For i = 0 To UBound(engineData.user)
                    For j = 0 To UBound(engineData.user(i).nameArray)
                        fs.Write(engineData.user(i).nameArray(j))
                    Next
                Next

                ' Each hbridge entry stores 18 values: enable and invertFlag, then the type,
                ' logic, value and deadband for x and again for y, then the forward and backward
                ' hold and peak times and values.
                For i = 0 To UBound(engineData.hbridge)
                    fs.Write(engineData.hbridge(i).enable)
                    fs.Write(engineData.hbridge(i).invertFlag)
                    fs.Write(engineData.hbridge(i).xType)
                    fs.Write(engineData.hbridge(i).xlogic)
                    fs.Write(engineData.hbridge(i).xValue)
                    fs.Write(engineData.hbridge(i).xDeadBand)
                    fs.Write(engineData.hbridge(i).yType)
                    fs.Write(engineData.hbridge(i).ylogic)
                    fs.Write(engineData.hbridge(i).yValue)
                    fs.Write(engineData.hbridge(i).yDeadBand)
                    fs.Write(engineData.hbridge(i).forwardHoldToPeakTime)
                    fs.Write(engineData.hbridge(i).forwardHoldValue)
                    fs.Write(engineData.hbridge(i).forwardPeakTIme)
                    fs.Write(engineData.hbridge(i).forwardPeakValue)
                    fs.Write(engineData.hbridge(i).backwardHoldToPeakTime)
                    fs.Write(engineData.hbridge(i).backwardHoldValue)
                    fs.Write(engineData.hbridge(i).backwardPeakTime)
                    fs.Write(engineData.hbridge(i).backwardPeakValue)
                Next

                For i = 0 To 16
                    fs.Write(byteValue)
                Next

                fs.Write(engineData.etcEnable(0))
                fs.Write(engineData.etcEnable(1))
                fs.Write(engineData.etcMode)
                fs.Write(engineData.etcTpsType(0))
                fs.Write(engineData.etcTps0Percent(0))
                fs.Write(engineData.etcTps100Percent(0))
                fs.Write(engineData.etcTpsFilterType(0))
                fs.Write(engineData.etcTpsHighRange(0))
                fs.Write(engineData.etcTpsLowRange(0))
                fs.Write(engineData.etcTpsType(1))
                fs.Write(engineData.etcTps0Percent(1))
                fs.Write(engineData.etcTps100Percent(1))
                fs.Write(engineData.etcTpsFilterType(1))
                fs.Write(engineData.etcTpsHighRange(1))
                fs.Write(engineData.etcTpsLowRange(1))
                fs.Write(engineData.etcTpsType(2))
                fs.Write(engineData.etcTps0Percent(2))
                fs.Write(engineData.etcTps100Percent(2))
                fs.Write(engineData.etcTpsFilterType(2))
                fs.Write(engineData.etcTpsHighRange(2))
                fs.Write(engineData.etcTpsLowRange(2))
                fs.Write(engineData.etcTpsType(3))
                fs.Write(engineData.etcTps0Percent(3))
                fs.Write(engineData.etcTps100Percent(3))
                fs.Write(engineData.etcTpsFilterType(3))
                fs.Write(engineData.etcTpsHighRange(3))
                fs.Write(engineData.etcTpsLowRange(3))
                fs.Write(engineData.etcPpsType(0))
                fs.Write(engineData.etcPps0Percent(0))
                fs.Write(engineData.etcPps100Percent(0))
                fs.Write(engineData.etcPpsFilterType(0))
                fs.Write(engineData.etcPpsHighRange(0))
                fs.Write(engineData.etcPpsLowRange(0))
                fs.Write(engineData.etcPpsType(1))
                fs.Write(engineData.etcPps0Percent(1))
                fs.Write(engineData.etcPps100Percent(1))
                fs.Write(engineData.etcPpsFilterType(1))
                fs.Write(engineData.etcPpsHighRange(1))
                fs.Write(engineData.etcPpsLowRange(1))
                fs.Write(engineData.etcPpsSetpointArray(0))
                fs.Write(engineData.etcPpsSetpointArray(1))
                fs.Write(engineData.etcPpsSetpointArray(2))
                fs.Write(engineData.etcPpsSetpointArray(3))
                fs.Write(engineData.etcPpsSetpointArray(4))
                fs.Write(engineData.etcPpsSetpointArray(5))
                fs.Write(engineData.etcPpsSetpointArray(6))
                fs.Write(engineData.etcPpsSetpointArray(7))
                fs.Write(engineData.etcPpsSetpointArray(8))
                fs.Write(engineData.etcPpsSetpointArray(9))
                fs.Write(engineData.etcPpsSetpointArray(10))
                fs.Write(engineData.etcTpsPrimarySetpointArray(0))
                fs.Write(engineData.etcTpsPrimarySetpointArray(1))
                fs.Write(engineData.etcTpsPrimarySetpointArray(2))
                fs.Write(engineData.etcTpsPrimarySetpointArray(3))
                fs.Write(engineData.etcTpsPrimarySetpointArray(4))
                fs.Write(engineData.etcTpsPrimarySetpointArray(5))
                fs.Write(engineData.etcTpsPrimarySetpointArray(6))
                fs.Write(engineData.etcTpsPrimarySetpointArray(7))
                fs.Write(engineData.etcTpsPrimarySetpointArray(8))
                fs.Write(engineData.etcTpsPrimarySetpointArray(9))
                fs.Write(engineData.etcTpsPrimarySetpointArray(10))
                fs.Write(engineData.etcTpsSecondarySetpointArray(0))
                fs.Write(engineData.etcTpsSecondarySetpointArray(1))
                fs.Write(engineData.etcTpsSecondarySetpointArray(2))
                fs.Write(engineData.etcTpsSecondarySetpointArray(3))
                fs.Write(engineData.etcTpsSecondarySetpointArray(4))
                fs.Write(engineData.etcTpsSecondarySetpointArray(5))
                fs.Write(engineData.etcTpsSecondarySetpointArray(6))
                fs.Write(engineData.etcTpsSecondarySetpointArray(7))
                fs.Write(engineData.etcTpsSecondarySetpointArray(8))
                fs.Write(engineData.etcTpsSecondarySetpointArray(9))
                fs.Write(engineData.etcTpsSecondarySetpointArray(10))
                fs.Write(engineData.etcGainP(0))
                fs.Write(engineData.etcGainP(1))
                fs.Write(engineData.etcGainI(0))
                fs.Write(engineData.etcGainI(1))
                ' Last settings field; everything after it is padding and the trailer.
                fs.Write(engineData.pulse2SyncMinFlag)

                byteValue = CByte(0)

                ' 255 zero bytes, indexes 0 through 254.
                For i = 0 To 254 'unused memory
                    fs.Write(byteValue)
                Next

                ' Two fixed bytes, 85 then 170, follow the settings area.
                fs.Write(CByte(85))
                fs.Write(CByte(170))

                byteValue = CByte(32)

                ' 101 bytes of value 32, the ASCII space, indexes 0 through 100, sit between the
                ' binary data and the text trailer.
                For i = 0 To 100
                    fs.Write(byteValue)
                Next

                ' Line feed and carriage return bytes, in that order, written twice.
                fs.Write(CByte(10))
                fs.Write(CByte(13))
                fs.Write(CByte(10))
                fs.Write(CByte(13))


                stringValue = "Contoso Engine Controls File (V" + CStr(5) + "." + CStr(6) + ") v" + versionString
                ' String overload, unlike the header write: BinaryWriter puts a length prefix in
                ' front of the UTF-8 bytes. With a versionString of 1.2.3, the 42-character text
                ' is preceded by one byte holding 42; lengths under 128 take a single prefix byte.
                fs.Write(stringValue)


                fs.Write(CByte(10))
                fs.Write(CByte(13))
                ' Same length-prefixed form: a prefix byte of 15 for the 15 characters, then the
                ' text itself.
                fs.Write("Serial Number: ")
                ' The serial number text depends on myMacAddressNoDashes. An empty value writes
                ' Never Connected, the value -- writes Offline, and anything else writes the value
                ' itself, each passed through pad with a width of 20.
                If myMacAddressNoDashes = "" Then
                    fs.Write(pad("Never Connected", 20))
                ElseIf myMacAddressNoDashes = "--" Then
                    fs.Write(pad("Offline", 20))
                Else
                    fs.Write(pad(myMacAddressNoDashes, 20))
                End If

                fs.Write(CByte(10))
                fs.Write(CByte(13))
                ' DateString gives the current system date as text, so two saves of the same
                ' settings on different days differ in these final bytes.
                fs.Write("Date: " + DateString)

            End Using

            ' Reached only when every write finished and the writer was disposed, so the message
            ' follows a complete record. An exception skips this and goes to the Catch, whatever
            ' noMessageFlag says.
            If Not noMessageFlag Then
                ' Path.GetFileName shows only the file name, without its folder.
                myMsgBox("Data saved to: " + vbCrLf + Path.GetFileName(FileName), myMsgBoxType.Ok)
            End If

        Catch
            ' The Catch has no filter, so any failure from opening, seeking or writing ends here
            ' with Err.Description shown. The exception is handled, so the caller continues with
            ' no indication that the record is missing or cut short.
            MsgBox(Err.Description, , msgBoxTitle)
        End Try

    End Sub

End Class
