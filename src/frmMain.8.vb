' Reads one saved engine-setup file from an open BinaryReader into the shared
' frmGlobal.engineData, frmGlobal.arrayData and frmGlobal.dataExpander state. Fields are read in
' the exact order the file was written, little-endian as BinaryReader always reads. The index
' argument picks what is replaced: 0 loads every table and the full configuration, while 1, 2 and
' 3 replace only the fuel, ignition or lambda table and step over the others. The versionFlag
' argument sets how much of the configuration tail is parsed and how many pad bytes are skipped.
' After a successful read, fixVersionStuff is called with versionFlag plus one.
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports System.IO.Ports
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "********************Sectional File Read/Write Utility Wrapper********************"


    ''' <summary>
    ''' Returns True when the read completes; for index 0 that also needs the closing 55 AA marker.
    ''' For index 1 to 3 the marker is never read, so the result is True unless an exception is
    ''' thrown. The reader must be positioned at the load-type byte. On return it sits just after
    ''' the last byte consumed, and that point depends on both index and versionFlag. Each field is
    ''' stored in the shared state as soon as it is read, so a failure partway through leaves every
    ''' earlier field already replaced.
    ''' </summary>
    Private Function ReadData_V_5(ByVal bReader As BinaryReader, ByVal index As Integer, ByVal versionFlag As Byte) As Boolean
        Dim endByte1 As Byte
        Dim endByte2 As Byte
        Dim loadIndicesMatch As Boolean
        Dim myFile As myMsgBoxAnswer
        Dim tempInt16 As Int16
        Dim tempUInt16 As UInt16
        ' The incoming axis values are staged in local arrays sized from the in-memory axes. The
        ' file must therefore hold exactly UBound+1 UInt16 values for each axis, and that count
        ' comes from memory, not from the file.
        Dim loadArrayLocal() As Object = New Object((UBound(frmGlobal.arrayData.loadArray))) {}
        Dim rpmArrayLocal() As Object = New Object((UBound(frmGlobal.arrayData.rpmArray))) {}
        ' Starts True so that a partial load (index 1 to 3), which never reaches the end-marker
        ' test, reports success unless the Catch sets it False.
        Dim readClosed As Boolean = True


        ' Any exception inside this block lands in the Catch below, which shows one message and
        ' makes the function return False. Examples are an EndOfStreamException from a short file
        ' or an index outside an array's bounds.
        Try
            'check load and rpm indices to make sure they match up
            loadIndicesMatch = True
            'read data from file
            frmGlobal.engineData.loadType = bReader.ReadByte  'load type
            frmGlobal.engineData.openTimeRangeType = bReader.ReadByte  'open time range type

            ' Each load breakpoint from the file is compared with the one already in memory, and a
            ' single difference clears loadIndicesMatch. Example: memory axis 20, 40, 60 and file
            ' axis 20, 45, 60 differ at position 1, so the flag becomes False.
            For i As Integer = 0 To UBound(frmGlobal.arrayData.loadArray)
                loadArrayLocal(i) = bReader.ReadUInt16  ' (load Array)
                If loadArrayLocal(i) <> frmGlobal.arrayData.loadArray(i) Then loadIndicesMatch = False
            Next

            ' The rpm breakpoints are checked the same way and feed the same flag, so a difference
            ' on either axis triggers the one warning below.
            For i As Integer = 0 To UBound(frmGlobal.arrayData.rpmArray)
                rpmArrayLocal(i) = bReader.ReadUInt16  'rpm breaks
                If rpmArrayLocal(i) <> frmGlobal.arrayData.rpmArray(i) Then loadIndicesMatch = False
            Next
            ' The warning is shown only for partial loads. With index 0 every table is replaced
            ' along with the axes. With 1 to 3, the tables not chosen keep their old cell values
            ' but end up under the new breakpoints.
            If (index = 3) Or (index = 1) Or (index = 2) Then
                If Not loadIndicesMatch Then myFile = myMsgBox("Load or RPM Indices were" & vbCrLf & _
                                        "different from current.Other tables maybe affected!", myMsgBoxType.Critical)
            End If
            'we read from the file all the loadArray and rpm Array bytes, so use this array to override the ones in memory
            For i As Integer = 0 To UBound(frmGlobal.arrayData.rpmArray)
                ' The file's axes are copied over memory for every index, whether or not they
                ' matched. Copying only starts after both axes have been read completely, so a
                ' file that ends partway through an axis leaves the memory axes untouched.
                frmGlobal.arrayData.rpmArray(i) = rpmArrayLocal(i)
            Next
            For i As Integer = 0 To UBound(frmGlobal.arrayData.loadArray)
                frmGlobal.arrayData.loadArray(i) = loadArrayLocal(i)
            Next

            ' Twenty-six pad bytes follow the axes and are discarded. The count is fixed and does
            ' not depend on the axis sizes.
            For i As Integer = 0 To 25
                endByte1 = bReader.ReadByte ' 26 pad bytes
            Next

            ' A marker byte of AA is expected after the header. A different byte only shows a
            ' plain message box: reading goes on from the same position, and this check does not
            ' change the function's result.
            endByte1 = bReader.ReadByte ' (AA)
            If endByte1 <> &HAA Then VB.MsgBox("File Error", MsgBoxStyle.OkOnly)

            'FUEL
            If index = 0 Or index = 1 Then  'if 0(read full) or 1(config full)REPLACE EXISTING FUEL ARRAY
                ' The fuel table is stored as rpmPoints+1 rows of loadPoints+1 UInt16 cells, row
                ' by row, with the load index changing fastest. rpmPoints and loadPoints are upper
                ' bounds, not counts. Example: rpmPoints 3 and loadPoints 2 give 4 × 3 = 12 cells,
                ' 24 bytes.
                For i As Integer = 0 To frmGlobal.arrayData.rpmPoints
                    For j As Integer = 0 To frmGlobal.arrayData.loadPoints
                        frmGlobal.arrayData.fuel.raw(i, j) = bReader.ReadUInt16  'read in the data to new array
                    Next
                Next
            Else  'leave old array
                ' For the other indices the same number of bytes must still be consumed, so the
                ' ignition and lambda tables that follow start at the right offset. The values go
                ' into a scratch variable and are dropped.
                For i As Integer = 0 To frmGlobal.arrayData.rpmPoints
                    For j As Integer = 0 To frmGlobal.arrayData.loadPoints
                        tempUInt16 = bReader.ReadUInt16
                    Next
                Next
            End If
            'ignition
            If index = 0 Or index = 2 Then  'replace existing data with new data
                ' The ignition table has the same shape and order as the fuel table. It is
                ' replaced only for a full load (0) or an ignition load (2).
                For i As Integer = 0 To frmGlobal.arrayData.rpmPoints
                    For j As Integer = 0 To frmGlobal.arrayData.loadPoints
                        frmGlobal.arrayData.ignition.raw(i, j) = bReader.ReadUInt16  'read in the data to new array
                    Next
                Next

            Else  'leave old array
                ' Skipping mirrors the ignition layout cell for cell to keep the lambda section
                ' aligned. Example: 12 cells means 24 bytes consumed.
                For i As Integer = 0 To frmGlobal.arrayData.rpmPoints
                    For j As Integer = 0 To frmGlobal.arrayData.loadPoints
                        tempUInt16 = bReader.ReadUInt16
                    Next
                Next
            End If

            'lam
            If index = 0 Or index = 3 Then  'replace existing data with new data
                ' The lambda section holds two tables of the same shape: the UInt16 desired-lambda
                ' values, then one byte per cell for lambdaCorrectionFlagArray. Both are replaced
                ' only for index 0 or 3.
                For i As Integer = 0 To frmGlobal.arrayData.rpmPoints
                    For j As Integer = 0 To frmGlobal.arrayData.loadPoints
                        frmGlobal.arrayData.desiredLambda.raw(i, j) = bReader.ReadUInt16  'read in the data to new array
                    Next
                Next
                For i As Integer = 0 To frmGlobal.arrayData.rpmPoints
                    For j As Integer = 0 To frmGlobal.arrayData.loadPoints
                        frmGlobal.arrayData.lambdaCorrectionFlagArray(i, j) = bReader.ReadByte  'read in the data to new array
                    Next
                Next

            Else  'leave old array
                ' Skipping must follow the same two-part layout: two bytes per cell for the lambda
                ' values, then one byte per cell for the flags. Example: 12 cells means 24 + 12 =
                ' 36 bytes.
                For i As Integer = 0 To frmGlobal.arrayData.rpmPoints
                    For j As Integer = 0 To frmGlobal.arrayData.loadPoints
                        tempUInt16 = bReader.ReadUInt16
                    Next
                Next
                For i As Integer = 0 To frmGlobal.arrayData.rpmPoints
                    For j As Integer = 0 To frmGlobal.arrayData.loadPoints
                        endByte1 = bReader.ReadByte
                    Next
                Next

            End If

            ' Everything from here to the end marker is engine configuration and is read only on a
            ' full load. Partial loads stop after the lambda tables, which leaves the reader
            ' mid-file without checking the end marker.
            If index = 0 Then
                ' Fourteen single-byte type selections come in a fixed order. They are followed by
                ' one pad byte, read into endByte1 and ignored, before the two-byte values start.
                frmGlobal.engineData.systemTempType = bReader.ReadByte  '+1
                frmGlobal.engineData.systemPressureType = bReader.ReadByte  '+1
                frmGlobal.engineData.numberOfTachPulsesType = bReader.ReadByte '+1
                frmGlobal.engineData.numberOfCylindersType = bReader.ReadByte '+1
                frmGlobal.engineData.mapSensorType = bReader.ReadByte 'mapsensor type +1
                frmGlobal.engineData.tpsSensorType = bReader.ReadByte 'tps sensor type
                frmGlobal.engineData.airTempSensorType = bReader.ReadByte '+1
                frmGlobal.engineData.waterTempSensorType = bReader.ReadByte '+1
                frmGlobal.engineData.triggerWheelType = bReader.ReadByte  '+1
                frmGlobal.engineData.triggerSensorType = bReader.ReadByte '+1
                frmGlobal.engineData.syncPulsesType = bReader.ReadByte  '+1
                frmGlobal.engineData.syncSensorType = bReader.ReadByte  '+1
                frmGlobal.engineData.injectionType = bReader.ReadByte  '+1
                frmGlobal.engineData.ignitionType = bReader.ReadByte  '+1
                endByte1 = bReader.ReadByte '+1
                ' Two-byte values begin here. fuelAngle is read signed while its neighbours are
                ' unsigned. Each Read call must match the writer's type so that negative values
                ' decode correctly, and the two-byte width is what keeps later offsets in line.
                frmGlobal.engineData.tpsSensorMaxVolts = bReader.ReadUInt16  'max tps voltage
                frmGlobal.engineData.tpsSensorMinVolts = bReader.ReadUInt16  'min tps voltage
                frmGlobal.engineData.triggerReferenceAngle = bReader.ReadUInt16 '+2
                frmGlobal.engineData.minOpenTime = bReader.ReadUInt16 '+2
                frmGlobal.engineData.peakCurrent = bReader.ReadUInt16  '+2
                frmGlobal.engineData.holdCurrent = bReader.ReadUInt16  '+2
                frmGlobal.engineData.fuelAngle = bReader.ReadInt16  '+2
                frmGlobal.engineData.primaryRevLimitRpm = bReader.ReadUInt16
                frmGlobal.engineData.primaryRevLimitType = bReader.ReadUInt16
                frmGlobal.engineData.secondaryRevLimitRpm = bReader.ReadUInt16
                frmGlobal.engineData.secondaryRevLimitType = bReader.ReadUInt16
                ' Eleven one-byte enable flags follow, first the fuel group and then the ignition
                ' group.
                frmGlobal.engineData.fuelEnable = bReader.ReadByte
                frmGlobal.engineData.fuelCompAirEnable = bReader.ReadByte '+1
                frmGlobal.engineData.fuelCompWaterEnable = bReader.ReadByte '+1
                frmGlobal.engineData.fuelCompBatteryEnable = bReader.ReadByte '+1
                frmGlobal.engineData.fuelCompStartingEnable = bReader.ReadByte '+1
                frmGlobal.engineData.fuelCompAccelEnable = bReader.ReadByte '+1
                frmGlobal.engineData.fuelCompDecelEnable = bReader.ReadByte '+1
                frmGlobal.engineData.ignitionEnable = bReader.ReadByte '+1
                frmGlobal.engineData.ignitionCompAirEnable = bReader.ReadByte  '+1
                frmGlobal.engineData.ignitionCompWaterEnable = bReader.ReadByte '+1
                frmGlobal.engineData.ignitionCompStartingEnable = bReader.ReadByte '+1
                'spares
                tempUInt16 = bReader.ReadUInt16
                ' These UInt16 reads, together with the one just above, take five spare slots (ten
                ' bytes) that exist only so that startingFuelRpm lands at its offset.
                tempUInt16 = bReader.ReadUInt16
                tempUInt16 = bReader.ReadUInt16
                tempUInt16 = bReader.ReadUInt16
                tempUInt16 = bReader.ReadUInt16
                ' startingFuelRpm, startingIgnitionAngle and startingIgnitionRpm are read again in
                ' the starting block further down. On a full load, the later values are the ones
                ' left in engineData.
                frmGlobal.engineData.startingFuelRpm = bReader.ReadUInt16  '+2
                tempUInt16 = bReader.ReadUInt16  'spare start fuel waterCorrection
                frmGlobal.engineData.startingIgnitionAngle = bReader.ReadInt16  '+2
                frmGlobal.engineData.startingIgnitionRpm = bReader.ReadUInt16  '+2
                'accCal 10
                tempUInt16 = bReader.ReadUInt16
                ' These UInt16 reads, with the one above, take five more discarded slots, ten
                ' bytes in all.
                tempUInt16 = bReader.ReadUInt16
                tempUInt16 = bReader.ReadUInt16
                tempUInt16 = bReader.ReadUInt16
                tempUInt16 = bReader.ReadUInt16
                'decCal
                frmGlobal.engineData.decelFuelCompRpm = bReader.ReadUInt16 '+2
                ' Three UInt16 decel settings follow in the order rpm, minimum TPS percent, rpm
                ' delta.
                frmGlobal.engineData.decelFuelCompMinTpsPercent = bReader.ReadUInt16 '+2
                frmGlobal.engineData.decelFuelCompRpmDelta = bReader.ReadUInt16 '+2
                'chargetimeArray
                For j As Integer = 0 To UBound(frmGlobal.engineData.chargeTimeArray)
                    ' The lengths of this array and the next come from the arrays already in
                    ' memory. How chargeTimeArray and batteryFuelCompArray are dimensioned
                    ' therefore fixes the file layout, and a different size would shift every
                    ' later field.
                    frmGlobal.engineData.chargeTimeArray(j) = bReader.ReadUInt16 'this is in array 'charge time battery
                Next
                'batteryFuelComp
                For j As Integer = 0 To UBound(frmGlobal.engineData.batteryFuelCompArray)
                    ' Each entry is read as UInt16. The run length follows batteryFuelCompArray's
                    ' own upper bound, which may differ from the charge-time run above.
                    frmGlobal.engineData.batteryFuelCompArray(j) = bReader.ReadUInt16 'this is in array
                Next
                'spares
                For i As Integer = 0 To 8
                    ' Nine Int16 spares, 18 bytes, are read and dropped.
                    tempInt16 = bReader.ReadInt16
                Next
                'digitalOutputs
                For j As Integer = 0 To UBound(frmGlobal.engineData.digitalOutputType)
                    ' Output types are stored as one byte each, in one run, followed by a separate
                    ' run of two-byte output values. The two runs are not interleaved, and each
                    ' length follows its own array's upper bound.
                    frmGlobal.engineData.digitalOutputType(j) = bReader.ReadByte
                Next
                'digitalOutputValues
                For j As Integer = 0 To UBound(frmGlobal.engineData.digitalOutputValues)
                    ' Values are read signed here, unlike most neighbouring UInt16 fields.
                    frmGlobal.engineData.digitalOutputValues(j) = bReader.ReadInt16
                Next

                'digitalInputTypes
                For j As Integer = 0 To UBound(frmGlobal.engineData.digitalInputType)
                    ' One byte per digital input type, with the count taken from digitalInputType
                    ' in memory.
                    frmGlobal.engineData.digitalInputType(j) = bReader.ReadByte
                Next


                'extras
                For j As Integer = 0 To UBound(frmGlobal.engineData.extraArray)
                    ' extraArray is loaded here as raw bytes. frmEthernet.decodeExtraArray is
                    ' called only at the end of a full load, after every other field has been
                    ' read.
                    frmGlobal.engineData.extraArray(j) = bReader.ReadByte
                Next

                ' This is the first iac block. iacEnable, iacPolarity, iacType, iacGainP,
                ' iacRpmDeadBand, iacRpmStart, iacTpsPercent, iacDesiredPositionManual and iacMode
                ' are all read again in the second iac block further on, and those later values
                ' are the ones that remain.
                frmGlobal.engineData.iacEnable = bReader.ReadByte  '+1
                frmGlobal.engineData.iacPolarity = bReader.ReadByte  '+1
                frmGlobal.engineData.iacType = bReader.ReadByte
                frmGlobal.engineData.iacGainP = bReader.ReadInt16  '+2
                ' The two bytes between the P gain and the start position are consumed and
                ' dropped.
                tempInt16 = bReader.ReadInt16  'spare iac pd gain
                frmGlobal.engineData.iacDesiredPositionStart = bReader.ReadInt16  '+2
                frmGlobal.engineData.iacDesiredPositionPark = bReader.ReadInt16  '+2
                frmGlobal.engineData.iacDesiredPositionMin = bReader.ReadInt16  '+2
                frmGlobal.engineData.iacDesiredPositionMax = bReader.ReadInt16  '+2
                frmGlobal.engineData.iacIdleRpm0 = bReader.ReadInt16  '+2
                frmGlobal.engineData.iacIdleRpm1 = bReader.ReadInt16  '+2
                frmGlobal.engineData.iacRpmStart = bReader.ReadInt16  '+2
                frmGlobal.engineData.iacTpsPercent = bReader.ReadInt16  '+2
                frmGlobal.engineData.iacRpmDeadBand = bReader.ReadInt16  '+2
                frmGlobal.engineData.everOtherRevOpenTime = bReader.ReadUInt16 '+2
                frmGlobal.engineData.everyOtherRevOpenTimeEnable = bReader.ReadByte  '+1
                frmGlobal.engineData.peakAndHoldEnable = bReader.ReadByte  '+1

                'datacq
                frmGlobal.engineData.dataAcqSaveList(0) = bReader.ReadByte   '+1
                ' dataAcqSaveList is filled in runs spread across the file. Entries 0 to 3 come
                ' here, 4 to 8 after the pwm tables, 9 to 14 after the digital-output test flags,
                ' 15 to 19 only when versionFlag is at least 1, and 20 to 22 only when it is at
                ' least 3. Entries not reached keep their previous values.
                frmGlobal.engineData.dataAcqSaveList(1) = bReader.ReadByte  '+1
                frmGlobal.engineData.dataAcqSaveList(2) = bReader.ReadByte  '+1
                frmGlobal.engineData.dataAcqSaveList(3) = bReader.ReadByte  '+1
                'data acq channels 4 bytes
                frmGlobal.engineData.iacDesiredPositionManual = bReader.ReadInt16  '+2
                ' Between the save-list bytes and the barometer settings sit the manual position
                ' (two bytes) and iacMode (one byte). Both are overwritten later by the second iac
                ' block.
                frmGlobal.engineData.iacMode = bReader.ReadByte  '+1
                frmGlobal.engineData.modelSpecificSetup = bReader.ReadByte  '+1
                frmGlobal.engineData.barometerType = bReader.ReadByte  '+1
                frmGlobal.engineData.barometerChannel = bReader.ReadByte  '+1
                frmGlobal.engineData.barometerLatch = bReader.ReadByte  '+1
                frmGlobal.engineData.fuelCompBaroEnable = bReader.ReadByte  '+1
                frmGlobal.engineData.ignitionCompBaroEnable = bReader.ReadByte  '+1
                ' lambdaEnable is read here and again a few fields below in the lambda block, so
                ' the value kept is the later one.
                frmGlobal.engineData.lambdaEnable = bReader.ReadByte  '+1
                ' The barometer fuel compensation run is unsigned and the ignition run that
                ' follows is signed. Each run's length comes from its own array.
                For j As Integer = 0 To UBound(frmGlobal.engineData.baroFuelCompArray)
                    frmGlobal.engineData.baroFuelCompArray(j) = bReader.ReadUInt16
                Next
                For j As Integer = 0 To UBound(frmGlobal.engineData.baroIgnCompArray)
                    frmGlobal.engineData.baroIgnCompArray(j) = bReader.ReadInt16
                Next
                ' The swapped copies of the three maps and of the correction flags use the same
                ' row-by-row layout as the main tables. They are replaced on every full load, no
                ' matter what else is chosen.
                For i As Integer = 0 To frmGlobal.arrayData.rpmPoints
                    For j As Integer = 0 To frmGlobal.arrayData.loadPoints
                        frmGlobal.arrayData.fuelSwapped(i, j) = bReader.ReadUInt16 'read in the data to new array
                    Next
                Next
                For i As Integer = 0 To frmGlobal.arrayData.rpmPoints
                    For j As Integer = 0 To frmGlobal.arrayData.loadPoints
                        frmGlobal.arrayData.ignitionSwapped(i, j) = bReader.ReadUInt16 'read in the data to new array
                    Next
                Next
                For i As Integer = 0 To frmGlobal.arrayData.rpmPoints
                    For j As Integer = 0 To frmGlobal.arrayData.loadPoints
                        frmGlobal.arrayData.desiredLambdaSwapped(i, j) = bReader.ReadUInt16 'read in the data to new array
                    Next
                Next
                For i As Integer = 0 To frmGlobal.arrayData.rpmPoints
                    For j As Integer = 0 To frmGlobal.arrayData.loadPoints
                        frmGlobal.arrayData.lambdaCorrectionFlagSwapped(i, j) = bReader.ReadByte 'read in the data to new array
                    Next
                Next

                ' Trigger and sync polarity and peak types, then the lambda sensor selections,
                ' each one byte.
                frmGlobal.engineData.triggerPolarityType = bReader.ReadByte 'trigger polarity type
                frmGlobal.engineData.triggerPeakType = bReader.ReadByte '+1
                frmGlobal.engineData.syncPolarityType = bReader.ReadByte  '+1
                frmGlobal.engineData.syncPeakType = bReader.ReadByte   '+1
                frmGlobal.engineData.lambdaSensorType = bReader.ReadByte   '+1
                frmGlobal.engineData.lambda1SensorChannel = bReader.ReadByte   '+1
                frmGlobal.engineData.lambdaEnable = bReader.ReadByte  '+1
                ' The lambda tuning block mixes UInt16 calibration points with signed Int16 limits
                ' and steps. All are two bytes, so the type only affects how negative values
                ' decode.
                frmGlobal.engineData.lambdaTransport = bReader.ReadUInt16  '+2
                frmGlobal.engineData.lambdaResponse = bReader.ReadUInt16 '+2
                frmGlobal.engineData.lambda1Cal_0V = bReader.ReadUInt16 '+2
                frmGlobal.engineData.lambda1Cal_5V = bReader.ReadUInt16 '+2
                frmGlobal.engineData.lambda1Cal_1_Lambda_Volt = bReader.ReadUInt16  '+2
                frmGlobal.engineData.lambdaMaxStfEvents = bReader.ReadUInt16 '+2
                frmGlobal.engineData.lambdaMaxStf = bReader.ReadInt16 '+2
                frmGlobal.engineData.lambdaMaxLtf = bReader.ReadInt16 '+2
                frmGlobal.engineData.lambdaLtfStep = bReader.ReadInt16 '+2
                frmGlobal.engineData.lambdaStfStep = bReader.ReadInt16   '+2
                frmGlobal.engineData.lambdaDeadband = bReader.ReadInt16  '+2
                frmGlobal.engineData.lambdaMaxPosTpsRate = bReader.ReadInt16  '+2
                frmGlobal.engineData.lambdaMinTemp = bReader.ReadInt16  '+2
                ' floodClearEnable is one byte, and two Int16 spares (four bytes) follow it and
                ' are dropped.
                frmGlobal.engineData.floodClearEnable = bReader.ReadByte  '+1
                tempInt16 = bReader.ReadInt16 ' lambdamintps spare
                tempInt16 = bReader.ReadInt16 'floodcleartps spare
                frmGlobal.engineData.lambdaStartupDelay = bReader.ReadUInt16 '+2
                frmGlobal.engineData.lambdaStfDeadband = bReader.ReadInt16 '+2
                frmGlobal.engineData.primaryRevLimitDeadband = bReader.ReadUInt16 '+2
                frmGlobal.engineData.secondaryRevLimitDeadband = bReader.ReadUInt16 '+2
                frmGlobal.engineData.dataAcqStartChannel = bReader.ReadByte  '+1
                frmGlobal.engineData.dataAcqStartAndOr = bReader.ReadByte   '+1
                frmGlobal.engineData.dataAcqStartCondition = bReader.ReadByte    '+1
                frmGlobal.engineData.dataAcqUpdateCountMax = bReader.ReadByte  '+1
                'analog channel naming
                For j As Integer = 0 To 7
                    ' Each of the eight analog channels takes 16 bytes: eight name bytes, then
                    ' four rounds of one scale byte followed by one offset byte. The scale and
                    ' offset bytes alternate on disk and are not stored as two separate runs. All
                    ' channels together take 128 bytes.
                    For i As Integer = 0 To 7
                        frmGlobal.engineData.analogChannelName(j).nameArray(i) = bReader.ReadByte  'this is in array
                    Next
                    ' nameString is rebuilt from the eight bytes just read, so the byte array and
                    ' the string always come from the same file data. The same pattern is used for
                    ' every named channel below.
                    frmGlobal.engineData.analogChannelName(j).nameString = ByteArrayToString(frmGlobal.engineData.analogChannelName(j).nameArray)
                    For i As Integer = 0 To 3
                        frmGlobal.engineData.analogChannelScale(j).calArray(i) = bReader.ReadByte  'this is in array
                        frmGlobal.engineData.analogChannelOffset(j).calArray(i) = bReader.ReadByte  'this is in array
                    Next
                    ' calValue is worked out only after all four raw bytes for this channel have
                    ' been read, for both scale and offset.
                    frmGlobal.engineData.analogChannelScale(j).calValue = ByteArrayToSingle(frmGlobal.engineData.analogChannelScale(j).calArray)
                    frmGlobal.engineData.analogChannelOffset(j).calValue = ByteArrayToSingle(frmGlobal.engineData.analogChannelOffset(j).calArray)
                Next

                'frequency channel naming
                frmGlobal.engineData.frequencyChannelEnable = bReader.ReadByte    '+1
                ' One enable byte comes first, then four frequency channels of 12 bytes each:
                ' eight name bytes and four scale bytes. Unlike the analog channels there is no
                ' offset. That makes 49 bytes in all.
                For j As Integer = 0 To 3
                    For i As Integer = 0 To 7
                        frmGlobal.engineData.frequencyChannelName(j).nameArray(i) = bReader.ReadByte  'this is in array
                    Next
                    frmGlobal.engineData.frequencyChannelName(j).nameString = ByteArrayToString(frmGlobal.engineData.frequencyChannelName(j).nameArray)
                    For i As Integer = 0 To 3
                        frmGlobal.engineData.frequencyChannelScale(j).calArray(i) = bReader.ReadByte  'this is in array
                    Next
                    frmGlobal.engineData.frequencyChannelScale(j).calValue = ByteArrayToSingle(frmGlobal.engineData.frequencyChannelScale(j).calArray)
                Next
                ' Ten Int16 bounds, 20 bytes, as lower/upper pairs for TPS, air temperature, water
                ' temperature, MAP and barometer.
                frmGlobal.engineData.tpsSensorLowerBounds = bReader.ReadInt16 '+2
                frmGlobal.engineData.tpsSensorUpperBounds = bReader.ReadInt16 '+2
                frmGlobal.engineData.airTempLowerBounds = bReader.ReadInt16 '+2
                frmGlobal.engineData.airTempUpperBounds = bReader.ReadInt16 '+2
                frmGlobal.engineData.waterTempLowerBounds = bReader.ReadInt16 '+2
                frmGlobal.engineData.waterTempUpperBounds = bReader.ReadInt16 '+2
                frmGlobal.engineData.mapSensorLowerBounds = bReader.ReadInt16 '+2
                frmGlobal.engineData.mapSensorUpperBounds = bReader.ReadInt16 '+2
                frmGlobal.engineData.barometerLowerBounds = bReader.ReadInt16 '+2
                frmGlobal.engineData.barometerUpperBounds = bReader.ReadInt16 '+2
                frmGlobal.engineData.peakAndHoldAdaptiveEnable = bReader.ReadByte '+1
                ' Eight peak-and-hold entries, with delay, duty and flyback interleaved per entry
                ' as three UInt16 values: 6 bytes each, 48 in all.
                For j As Integer = 0 To 7
                    frmGlobal.engineData.peakAndHoldDelay(j) = bReader.ReadUInt16 '+2
                    frmGlobal.engineData.peakAndHoldDuty(j) = bReader.ReadUInt16 '+2
                    frmGlobal.engineData.peakAndHoldFlyback(j) = bReader.ReadUInt16 '+2
                Next
                frmGlobal.engineData.basicModeEnable = bReader.ReadByte '+1
                frmGlobal.engineData.basicModeRevLimitBump = bReader.ReadByte '+1
                ' Three basic-mode entries, with the fuel and ignition values alternating per
                ' entry: 12 bytes.
                For j As Integer = 0 To 2
                    frmGlobal.engineData.basicModeFuelArray(j) = bReader.ReadInt16
                    frmGlobal.engineData.basicModeIgnitionArray(j) = bReader.ReadInt16
                Next
                ' Staged settings are three bytes, followed by the three UInt16 boost rev-limit
                ' values.
                frmGlobal.engineData.stagedEnable = bReader.ReadByte '+1
                frmGlobal.engineData.stagedLoadIndex = bReader.ReadByte '+1
                frmGlobal.engineData.stagedRpmIndex = bReader.ReadByte '+1
                frmGlobal.engineData.boostRevLimitType = bReader.ReadUInt16 '+2
                frmGlobal.engineData.boostRevLimitMap = bReader.ReadUInt16
                frmGlobal.engineData.boostRevLimitDeadband = bReader.ReadUInt16
                ' fastInterruptType is followed by one pad byte, then the two pwm frequency index
                ' bytes.
                frmGlobal.engineData.fastInterruptType = bReader.ReadByte '+1
                endByte1 = bReader.ReadByte '+1
                frmGlobal.engineData.pwmFrequencyIndexA = bReader.ReadByte '+1
                frmGlobal.engineData.pwmFrequencyIndexB = bReader.ReadByte '+1

                'pwm tables
                For index = 0 To UBound(frmGlobal.engineData.pwm)
                    ' The loop reuses the index parameter as its counter. Because it is ByVal the
                    ' caller is not affected, but from here on index no longer holds the load
                    ' type, and nothing after this point in the function reads it. Each pwm entry
                    ' starts with three type bytes.
                    frmGlobal.engineData.pwm(index).enable = bReader.ReadByte
                    frmGlobal.engineData.pwm(index).xType = bReader.ReadByte
                    frmGlobal.engineData.pwm(index).yType = bReader.ReadByte
                    ' xArray and yArray values alternate on disk, x then y for each position. The
                    ' count comes from xArray, so yArray must be at least as long. Example: four
                    ' positions take 16 bytes.
                    For j As Integer = 0 To UBound(frmGlobal.engineData.pwm(index).xArray)
                        frmGlobal.engineData.pwm(index).xArray(j) = bReader.ReadInt16
                        frmGlobal.engineData.pwm(index).yArray(j) = bReader.ReadInt16
                    Next
                    ' The pwm cell array follows as one byte per cell, with the second dimension
                    ' changing fastest.
                    For j As Integer = 0 To UBound(frmGlobal.engineData.pwm(index).array, 1)
                        For i As Integer = 0 To UBound(frmGlobal.engineData.pwm(index).array, 2)
                            frmGlobal.engineData.pwm(index).array(j, i) = bReader.ReadByte
                        Next
                    Next
                Next

                ' dataAcqSaveList entries 4 to 8 are followed by engineType and modelConfig, one
                ' byte each.
                frmGlobal.engineData.dataAcqSaveList(4) = bReader.ReadByte   '+1
                frmGlobal.engineData.dataAcqSaveList(5) = bReader.ReadByte  '+1
                frmGlobal.engineData.dataAcqSaveList(6) = bReader.ReadByte  '+1
                frmGlobal.engineData.dataAcqSaveList(7) = bReader.ReadByte  '+1
                frmGlobal.engineData.dataAcqSaveList(8) = bReader.ReadByte  '+1
                frmGlobal.engineData.engineType = bReader.ReadByte
                frmGlobal.engineData.modelConfig = bReader.ReadByte '+1
                ' Each comp entry holds its load breakpoints, then its temperature breakpoints,
                ' then its 2-D Int16 table with the second dimension fastest. All sizes come from
                ' the arrays in memory.
                For k As Integer = 0 To UBound(frmGlobal.engineData.comp)
                    For j As Integer = 0 To UBound(frmGlobal.engineData.comp(k).loadArray)
                        frmGlobal.engineData.comp(k).loadArray(j) = bReader.ReadInt16
                    Next
                    For j As Integer = 0 To UBound(frmGlobal.engineData.comp(k).tempArray)
                        frmGlobal.engineData.comp(k).tempArray(j) = bReader.ReadInt16
                    Next
                    For j As Integer = 0 To UBound(frmGlobal.engineData.comp(k).array, 1)
                        For i As Integer = 0 To UBound(frmGlobal.engineData.comp(k).array, 2)
                            frmGlobal.engineData.comp(k).array(j, i) = bReader.ReadInt16
                        Next
                    Next
                Next
                ' Three variable-length runs follow: fuelAngleArray signed, UIextraS unsigned and
                ' SIextraS signed. Each length follows its own upper bound.
                For j As Integer = 0 To UBound(frmGlobal.engineData.fuelAngleArray)
                    frmGlobal.engineData.fuelAngleArray(j) = bReader.ReadInt16
                Next
                For j As Integer = 0 To UBound(frmGlobal.engineData.UIextraS)
                    frmGlobal.engineData.UIextraS(j) = bReader.ReadUInt16
                Next

                For j As Integer = 0 To UBound(frmGlobal.engineData.SIextraS)
                    frmGlobal.engineData.SIextraS(j) = bReader.ReadInt16
                Next

                ' The two user temperature sensor type bytes come before their resistance curve
                ' points.
                frmGlobal.engineData.user1TempSensorType = bReader.ReadByte  'sensors and tables
                frmGlobal.engineData.user2TempSensorType = bReader.ReadByte  'sensors and tables

                'Array of temperature:resistance points used to create a curve to convert resistance 
                'input 
                For j As Integer = 0 To 3
                    ' The resistance curve is 4 × 3 UInt16 values, 24 bytes, with the three values
                    ' for each j stored together.
                    For i As Integer = 0 To 2
                        frmGlobal.engineData.tempSensorResistance(j, i) = bReader.ReadUInt16
                    Next
                Next

                ' Four analog cut entries of six bytes each: a channel byte, a type byte and two
                ' Int16 points. That makes 24 bytes.
                For j As Integer = 0 To 3
                    frmGlobal.engineData.analogCutChannel(j) = bReader.ReadByte  'sensors and tables
                    frmGlobal.engineData.analogCutType(j) = bReader.ReadByte  'sensors and tables
                    For i As Integer = 0 To 1
                        frmGlobal.engineData.analogCutPoints(j, i) = bReader.ReadInt16  'sensors and tables
                    Next
                Next


                'temperature ,sensor, selection
                frmGlobal.engineData.userTempEnable = bReader.ReadByte
                ' userTempEnable is followed by four Int16 calibration values, in the order MAP
                ' upper, MAP lower, barometer upper, barometer lower.
                frmGlobal.engineData.mapSensorUpperCal = bReader.ReadInt16  'output sensors
                frmGlobal.engineData.mapSensorLowerCal = bReader.ReadInt16  'output sensors
                frmGlobal.engineData.barometerUpperCal = bReader.ReadInt16  'output sensors
                frmGlobal.engineData.barometerLowerCal = bReader.ReadInt16  'output sensors

                frmGlobal.engineData.ignitionAngleMax = bReader.ReadInt16  '+2 
                frmGlobal.engineData.ignitionAngleMin = bReader.ReadInt16  '+2 

                ' The data acquisition start value is two bytes and the greater/less selector is
                ' one byte. The tc type and enable bytes follow.
                frmGlobal.engineData.dataAcqStartValue = bReader.ReadInt16    ' start data value
                frmGlobal.engineData.dataAcqStartGreaterLess = bReader.ReadByte  '+1 START GREATER/LESSTHAN
                frmGlobal.engineData.tcType = bReader.ReadByte 'tc type
                frmGlobal.engineData.tcEnable = bReader.ReadByte 'tc enable
                'tc setup
                For i As Integer = 0 To 3
                    ' The tc setup starts with 12 bytes: four channel bytes, two pulse bytes, two
                    ' UInt16 distances and two average-factor bytes, each group read as its own
                    ' run.
                    frmGlobal.engineData.tcChannel(i) = bReader.ReadByte  '+4
                Next
                For i As Integer = 0 To 1
                    frmGlobal.engineData.tcPulses(i) = bReader.ReadByte
                Next
                For i As Integer = 0 To 1
                    frmGlobal.engineData.tcDistance(i) = bReader.ReadUInt16
                Next
                For i As Integer = 0 To 1
                    frmGlobal.engineData.tcAverageFactor(i) = bReader.ReadByte
                Next
                ' Seven Int16 tc gains and limits follow, 14 bytes, and then one pad byte that is
                ' discarded.
                frmGlobal.engineData.tcDesiredValue = bReader.ReadInt16 '+2
                frmGlobal.engineData.tcMaxIgnitionReduction = bReader.ReadInt16 '+2
                frmGlobal.engineData.tcMaxIgnitionCutPercent = bReader.ReadInt16 '+2
                frmGlobal.engineData.tcGainP = bReader.ReadInt16 '+2
                frmGlobal.engineData.tcGainI = bReader.ReadInt16 '+2
                frmGlobal.engineData.tcCutGainP = bReader.ReadInt16 '+2
                frmGlobal.engineData.tcCutGainI = bReader.ReadInt16 '+2
                endByte1 = bReader.ReadByte  '+1

                ' Eight tooth bytes and eight offset-angle bytes, each stored as a single byte per
                ' cylinder.
                For i As Integer = 0 To 7
                    frmGlobal.engineData.cylinderTooth(i) = bReader.ReadByte  '+8
                Next

                For i As Integer = 0 To 7
                    frmGlobal.engineData.cylinderOffsetAngle(i) = bReader.ReadByte ' +8
                Next

                frmGlobal.engineData.lambda1UpperBounds = bReader.ReadInt16
                frmGlobal.engineData.lambda1LowerBounds = bReader.ReadInt16

                ' syncTooth is followed by six one-byte sensor filter types and then eight
                ' per-channel analog filter bytes.
                frmGlobal.engineData.syncTooth = bReader.ReadByte
                frmGlobal.engineData.airTempFilterType = bReader.ReadByte
                frmGlobal.engineData.waterTempFilterType = bReader.ReadByte
                frmGlobal.engineData.mapFilterType = bReader.ReadByte
                frmGlobal.engineData.tpsFilterType = bReader.ReadByte
                frmGlobal.engineData.baroFilterType = bReader.ReadByte
                frmGlobal.engineData.lambda1FilterType = bReader.ReadByte
                For i As Integer = 0 To 7
                    frmGlobal.engineData.analogChannelFilter(i) = bReader.ReadByte
                Next
                ' MAP compensation has two enable bytes, then triples of map, fuel and ignition
                ' values interleaved per position. The count comes from mapCompMapArray, so the
                ' fuel and ignition arrays must be at least as long. Each position takes six
                ' bytes.
                frmGlobal.engineData.fuelCompMapEnable = bReader.ReadByte
                frmGlobal.engineData.ignitionCompMapEnable = bReader.ReadByte
                For j As Integer = 0 To UBound(frmGlobal.engineData.mapCompMapArray)
                    frmGlobal.engineData.mapCompMapArray(j) = bReader.ReadInt16 '+2
                    frmGlobal.engineData.mapCompFuelArray(j) = bReader.ReadInt16 ' +2
                    frmGlobal.engineData.mapCompIgnitionArray(j) = bReader.ReadInt16 ' +2
                Next

                ' The fixed-advance run is followed by four Int16 lambda limits: minimum rpm,
                ' maximum rpm, minimum load and maximum load.
                For j As Integer = 0 To UBound(frmGlobal.engineData.digitalInputFixedAdvance)
                    frmGlobal.engineData.digitalInputFixedAdvance(j) = bReader.ReadInt16
                Next
                frmGlobal.engineData.lambdaMinRpm = bReader.ReadInt16
                frmGlobal.engineData.lambdaMaxRpm = bReader.ReadInt16
                frmGlobal.engineData.lambdaMinLoad = bReader.ReadInt16
                frmGlobal.engineData.lambdaMaxLoad = bReader.ReadInt16


                'user's menu array
                For j As Integer = 0 To UBound(frmGlobal.engineData.user)
                    ' Each user menu entry has three bytes (enable, type, channel), then typeArray
                    ' and channelArray values alternating as Int16. The names for these entries
                    ' are stored much later and only read when versionFlag is at least 5.
                    frmGlobal.engineData.user(j).enable = bReader.ReadByte
                    frmGlobal.engineData.user(j).type = bReader.ReadByte
                    frmGlobal.engineData.user(j).channel = bReader.ReadByte
                    For i As Integer = 0 To UBound(frmGlobal.engineData.user(j).typeArray)
                        frmGlobal.engineData.user(j).typeArray(i) = bReader.ReadInt16
                        frmGlobal.engineData.user(j).channelArray(i) = bReader.ReadInt16
                    Next
                Next

                '4 bytes
                frmGlobal.engineData.smartCoilEnable = bReader.ReadByte
                ' This group is four bytes in total, including the smartCoilEnable byte read just
                ' above.
                frmGlobal.engineData.infoLightEnable1 = bReader.ReadByte
                frmGlobal.engineData.infoLightEnable2 = bReader.ReadByte
                frmGlobal.engineData.cylinderCompFuelType = bReader.ReadByte

                'compfuel
                For j As Integer = 0 To UBound(frmGlobal.engineData.cylinderCompFuelInputArray)
                    ' Cylinder fuel compensation has a one-dimensional input axis, then the 2-D
                    ' value table with the second dimension fastest, all Int16.
                    frmGlobal.engineData.cylinderCompFuelInputArray(j) = bReader.ReadInt16
                Next
                For j As Integer = 0 To UBound(frmGlobal.engineData.cylinderCompFuelValueArray, 1)
                    For i As Integer = 0 To UBound(frmGlobal.engineData.cylinderCompFuelValueArray, 2)
                        frmGlobal.engineData.cylinderCompFuelValueArray(j, i) = bReader.ReadInt16
                    Next
                Next
                'added r3.36
                'iacCorrectionRpmArray
                For j As Integer = 0 To UBound(frmGlobal.engineData.iacRpmBump)
                    ' iacRpmBump is read here and again in the second iac block. Both runs must
                    ' have the array's length, and the second read is the one kept.
                    frmGlobal.engineData.iacRpmBump(j) = bReader.ReadInt16
                Next

                ' One enable byte, then four frequency filter bytes and the iac rpm filter type.
                frmGlobal.engineData.cylinderCompFuelEnable = bReader.ReadByte
                For j As Integer = 0 To 3
                    frmGlobal.engineData.frequencyChannelFilter(j) = bReader.ReadByte
                Next
                frmGlobal.engineData.iacRpmFilterType = bReader.ReadByte
                frmGlobal.engineData.tcMinTps = bReader.ReadInt16
                frmGlobal.engineData.tcMinNonDrivenSpeed = bReader.ReadUInt16
                ' The tc desired table stores its two type bytes, then the 2-D cells, then the x
                ' axis and the y axis as separate runs. This is a different order from the pwm
                ' tables, whose axes come before the cells and are interleaved.
                frmGlobal.engineData.tcDesiredArray.xType = bReader.ReadByte
                frmGlobal.engineData.tcDesiredArray.yType = bReader.ReadByte

                'tcarray
                For j As Integer = 0 To UBound(frmGlobal.engineData.tcDesiredArray.array, 1)
                    ' The cells are Int16 with the second dimension changing fastest.
                    For i As Integer = 0 To UBound(frmGlobal.engineData.tcDesiredArray.array, 2)
                        frmGlobal.engineData.tcDesiredArray.array(j, i) = bReader.ReadInt16
                    Next
                Next
                For j As Integer = 0 To UBound(frmGlobal.engineData.tcDesiredArray.xArray)
                    frmGlobal.engineData.tcDesiredArray.xArray(j) = bReader.ReadInt16
                Next
                For j As Integer = 0 To UBound(frmGlobal.engineData.tcDesiredArray.yArray)
                    frmGlobal.engineData.tcDesiredArray.yArray(j) = bReader.ReadInt16
                Next

                'spare
                For i As Integer = 0 To 83
                    ' These reads take 84 spare bytes, which are discarded.
                    endByte1 = bReader.ReadByte
                Next


                'digital input name
                For j As Integer = 0 To UBound(frmGlobal.engineData.digitalInputName)
                    ' Each digital input name is read as its nameArray bytes and then turned into
                    ' nameString. Both the name count and the name length come from the arrays in
                    ' memory.
                    For i As Integer = 0 To UBound(frmGlobal.engineData.digitalInputName(j).nameArray)
                        frmGlobal.engineData.digitalInputName(j).nameArray(i) = bReader.ReadByte 'this is in array
                    Next
                    frmGlobal.engineData.digitalInputName(j).nameString = ByteArrayToString(frmGlobal.engineData.digitalInputName(j).nameArray)
                Next


                'digital output name
                For j As Integer = 0 To UBound(frmGlobal.engineData.digitalOutputName)
                    ' Digital output names follow the same scheme as the input names.
                    For i As Integer = 0 To UBound(frmGlobal.engineData.digitalOutputName(j).nameArray)
                        frmGlobal.engineData.digitalOutputName(j).nameArray(i) = bReader.ReadByte 'this is in array
                    Next
                    frmGlobal.engineData.digitalOutputName(j).nameString = ByteArrayToString(frmGlobal.engineData.digitalOutputName(j).nameArray)
                Next


                ' Display type, two UInt16 stoichiometric ratios and the digital input direction
                ' byte.
                frmGlobal.engineData.lambdaDisplayType = bReader.ReadByte
                frmGlobal.engineData.lambdaPrimaryStochRatio = bReader.ReadUInt16
                frmGlobal.engineData.lambdaSecondaryStochRatio = bReader.ReadUInt16
                frmGlobal.engineData.digitalInputDirection = bReader.ReadByte

                'iacTiming
                frmGlobal.engineData.iacUpdateRate = bReader.ReadUInt16
                ' iacUpdateRate and iacStartTime are read here in that order, and later in the
                ' second iac block in the reverse order. The later reads overwrite these values.
                frmGlobal.engineData.iacStartTime = bReader.ReadUInt16

                ' Four tc filter bytes, then ten output test-light flag bytes.
                For j As Integer = 0 To 3
                    frmGlobal.engineData.tcFilterType(j) = bReader.ReadByte
                Next

                For j As Integer = 0 To 9
                    frmGlobal.engineData.digitalOutputTestLightFlag(j) = bReader.ReadByte
                Next

                ' One UInt16 is consumed and dropped before the next save-list run.
                tempUInt16 = bReader.ReadUInt16

                'datacq
                frmGlobal.engineData.dataAcqSaveList(9) = bReader.ReadByte   '+1
                ' Save-list entries 9 to 12 are followed by entries 13 and 14.
                frmGlobal.engineData.dataAcqSaveList(10) = bReader.ReadByte  '+1
                frmGlobal.engineData.dataAcqSaveList(11) = bReader.ReadByte  '+1
                frmGlobal.engineData.dataAcqSaveList(12) = bReader.ReadByte  '+1
                'Extras
                frmGlobal.engineData.dataAcqSaveList(13) = bReader.ReadByte  '+1
                frmGlobal.engineData.dataAcqSaveList(14) = bReader.ReadByte  '+1
                'spare
                For i As Integer = 0 To 228
                    ' These reads take 229 spare bytes, which are discarded.
                    endByte1 = bReader.ReadByte
                Next

                ' dataExpanderMode is stored in engineData, but the expander records themselves go
                ' into frmGlobal.dataExpander.
                frmGlobal.engineData.dataExpanderMode = bReader.ReadByte
                'datacq expanders
                For j As Integer = 0 To UBound(frmGlobal.dataExpander)
                    ' Each expander is stored as its name bytes, then its offset bytes, then its
                    ' scale bytes, as three separate runs. Offset comes before scale here, the
                    ' opposite of the analog channel block.
                    For i As Integer = 0 To UBound(frmGlobal.dataExpander(j).nameArray)
                        frmGlobal.dataExpander(j).nameArray(i) = bReader.ReadByte
                    Next

                    'offset and scale
                    For i As Integer = 0 To UBound(frmGlobal.dataExpander(j).offsetArray)
                        ' The run length for offset and scale each comes from the array in memory.
                        frmGlobal.dataExpander(j).offsetArray(i) = bReader.ReadByte
                    Next
                    For i As Integer = 0 To UBound(frmGlobal.dataExpander(j).scaleArray)
                        frmGlobal.dataExpander(j).scaleArray(i) = bReader.ReadByte
                    Next
                    ' now make the variables for it
                    frmGlobal.dataExpander(j).nameString = ByteArrayToString(frmGlobal.dataExpander(j).nameArray)
                    ' The derived name, offset and scale are set only after all raw bytes of this
                    ' expander have been read.
                    frmGlobal.dataExpander(j).offsetValue = ByteArrayToSingle(frmGlobal.dataExpander(j).offsetArray)
                    frmGlobal.dataExpander(j).scaleValue = ByteArrayToSingle(frmGlobal.dataExpander(j).scaleArray)

                Next

                ' new iac stuff.
                frmGlobal.engineData.iacEnable = bReader.ReadByte
                ' This is the second iac block. From here to the end of the starting-ignition
                ' fields, several values read earlier in the file are read again and overwrite the
                ' earlier ones.
                frmGlobal.engineData.iacPolarity = bReader.ReadByte
                frmGlobal.engineData.iacType = bReader.ReadByte
                'pid
                frmGlobal.engineData.iacGainP = bReader.ReadInt16
                ' The PID gains and limits that follow are nine Int16 values, 18 bytes, counting
                ' iacGainP above.
                frmGlobal.engineData.iacGainI = bReader.ReadInt16
                frmGlobal.engineData.iacGainD = bReader.ReadInt16
                frmGlobal.engineData.iacRpmDeadBand = bReader.ReadInt16
                frmGlobal.engineData.iacMaxRpm = bReader.ReadInt16
                frmGlobal.engineData.iacMaxLoad = bReader.ReadInt16
                frmGlobal.engineData.iacRpmStart = bReader.ReadInt16
                frmGlobal.engineData.iacMinPosition = bReader.ReadInt16
                frmGlobal.engineData.iacMaxPosition = bReader.ReadInt16

                ' Five one-byte type selections.
                frmGlobal.engineData.iacStepRateType = bReader.ReadByte
                frmGlobal.engineData.iacPowerLevelType = bReader.ReadByte
                frmGlobal.engineData.iacRpmFilterType = bReader.ReadByte
                frmGlobal.engineData.iacLoadType = bReader.ReadByte
                frmGlobal.engineData.iacTempType = bReader.ReadByte

                'iactiming
                frmGlobal.engineData.iacTpsPercent = bReader.ReadInt16
                ' The order here is TPS percent, then start time, then update rate. That differs
                ' from the earlier block, which had update rate before start time.
                frmGlobal.engineData.iacStartTime = bReader.ReadUInt16
                frmGlobal.engineData.iacUpdateRate = bReader.ReadUInt16
                ' open loop iac
                frmGlobal.engineData.iacDesiredPositionManual = bReader.ReadInt16
                ' iacMode is one byte, then the ignition compensation enable byte.
                frmGlobal.engineData.iacMode = bReader.ReadByte
                'condense iac
                frmGlobal.engineData.iacIgnCompEnable = bReader.ReadByte


                'iac arrays   
                For j As Integer = 0 To UBound(frmGlobal.engineData.iacLoadArray)
                    ' The load and temperature breakpoint runs are Int16, each sized from its own
                    ' array.
                    frmGlobal.engineData.iacLoadArray(j) = bReader.ReadInt16
                Next
                For j As Integer = 0 To UBound(frmGlobal.engineData.iacTempArray)
                    frmGlobal.engineData.iacTempArray(j) = bReader.ReadInt16
                Next

                ' The park table is one byte per cell, with the second dimension fastest.
                For j As Integer = 0 To UBound(frmGlobal.engineData.iacParkArray, 1)
                    For i As Integer = 0 To UBound(frmGlobal.engineData.iacParkArray, 2)
                        frmGlobal.engineData.iacParkArray(j, i) = bReader.ReadByte  'open loop and park array
                    Next
                Next
                ' Target rpm values are Int16, while the start and target position runs that
                ' follow are single bytes.
                For j As Integer = 0 To UBound(frmGlobal.engineData.iacTargetRpmArray)
                    frmGlobal.engineData.iacTargetRpmArray(j) = bReader.ReadInt16
                Next


                ' One byte per start position.
                For j As Integer = 0 To UBound(frmGlobal.engineData.iacStartPositionArray)
                    frmGlobal.engineData.iacStartPositionArray(j) = bReader.ReadByte
                Next
                For j As Integer = 0 To UBound(frmGlobal.engineData.iacTargetPositionArray)
                    frmGlobal.engineData.iacTargetPositionArray(j) = bReader.ReadByte
                Next


                ' Ignition compensation values and target-error breakpoints are separate Int16
                ' runs.
                For j As Integer = 0 To UBound(frmGlobal.engineData.iacIgnCompArray)
                    frmGlobal.engineData.iacIgnCompArray(j) = bReader.ReadInt16
                Next

                For j As Integer = 0 To UBound(frmGlobal.engineData.iacIgnTargetErrorArray)
                    frmGlobal.engineData.iacIgnTargetErrorArray(j) = bReader.ReadInt16
                Next

                'r3.36 rpmBump array add
                For j As Integer = 0 To UBound(frmGlobal.engineData.iacRpmBump)
                    ' This second read of iacRpmBump is the one kept after a full load.
                    frmGlobal.engineData.iacRpmBump(j) = bReader.ReadInt16
                Next

                ' Start out here
                frmGlobal.engineData.fuelCompStartingEnable = bReader.ReadByte
                ' The starting fuel block overwrites fuelCompStartingEnable and startingFuelRpm,
                ' which were read near the top of the configuration.
                frmGlobal.engineData.startingFuelRpm = bReader.ReadUInt16
                ' spares
                tempUInt16 = bReader.ReadUInt16
                ' Together with the read above, two UInt16 spares (four bytes) are dropped before
                ' the temperature type byte.
                tempUInt16 = bReader.ReadUInt16
                frmGlobal.engineData.startingFuelTempType = bReader.ReadByte
                For j As Integer = 0 To UBound(frmGlobal.engineData.startingFuelTempArray)
                    frmGlobal.engineData.startingFuelTempArray(j) = bReader.ReadInt16
                Next
                ' The before-start table is 2-D Int16 with the second dimension fastest. It is
                ' followed by the after, delay and decay runs, and then a UInt16 time run.
                For j As Integer = 0 To UBound(frmGlobal.engineData.startingFuelBeforeArray, 1)
                    For i As Integer = 0 To UBound(frmGlobal.engineData.startingFuelBeforeArray, 2)
                        frmGlobal.engineData.startingFuelBeforeArray(j, i) = bReader.ReadInt16
                    Next
                Next
                For j As Integer = 0 To UBound(frmGlobal.engineData.startingFuelAfterArray)
                    frmGlobal.engineData.startingFuelAfterArray(j) = bReader.ReadInt16
                Next
                For j As Integer = 0 To UBound(frmGlobal.engineData.startingFuelDelayArray)
                    frmGlobal.engineData.startingFuelDelayArray(j) = bReader.ReadInt16
                Next
                For j As Integer = 0 To UBound(frmGlobal.engineData.startingFuelDecayArray)
                    frmGlobal.engineData.startingFuelDecayArray(j) = bReader.ReadInt16
                Next

                ' The time values are read unsigned, unlike the signed runs just before.
                For j As Integer = 0 To UBound(frmGlobal.engineData.startingFuelTimeArray)
                    frmGlobal.engineData.startingFuelTimeArray(j) = bReader.ReadUInt16
                Next

                'iCompstarting enable
                frmGlobal.engineData.ignitionCompStartingEnable = bReader.ReadByte
                ' The later reads of the starting ignition enable, rpm and angle replace the
                ' values read earlier. The angle here comes after the rpm, which is the reverse of
                ' the earlier order.
                frmGlobal.engineData.startingIgnitionRpm = bReader.ReadUInt16
                frmGlobal.engineData.startingIgnitionAngle = bReader.ReadInt16
                'accel
                frmGlobal.engineData.accelType = bReader.ReadByte
                ' The accel type byte is followed by the accel temperature type byte.
                frmGlobal.engineData.accelTempType = bReader.ReadByte
                'accel arrays
                For j As Integer = 0 To UBound(frmGlobal.engineData.accelBaseArray)
                    ' Ten accel arrays are interleaved per position, 20 bytes each. The count
                    ' comes from accelBaseArray, so all nine other arrays must be at least as
                    ' long.
                    frmGlobal.engineData.accelBaseArray(j) = bReader.ReadInt16
                    frmGlobal.engineData.accelRateArray(j) = bReader.ReadInt16
                    frmGlobal.engineData.accelTimeArray(j) = bReader.ReadInt16
                    frmGlobal.engineData.accelTimeRpmArray(j) = bReader.ReadInt16
                    frmGlobal.engineData.accelLoadArray(j) = bReader.ReadInt16
                    frmGlobal.engineData.accelLoadCompArray(j) = bReader.ReadInt16
                    frmGlobal.engineData.accelRpmArray(j) = bReader.ReadInt16
                    frmGlobal.engineData.accelRpmCompArray(j) = bReader.ReadInt16
                    frmGlobal.engineData.accelTempArray(j) = bReader.ReadInt16
                    frmGlobal.engineData.accelTempCompArray(j) = bReader.ReadInt16
                Next
                'now the variable list for rest of condition compensation
                frmGlobal.engineData.triggerFilterType = bReader.ReadByte
                ' The trigger filter byte is followed by the cylinder ignition compensation type
                ' and enable bytes.
                frmGlobal.engineData.cylinderCompIgnitionType = bReader.ReadByte
                frmGlobal.engineData.cylinderCompIgnitionEnable = bReader.ReadByte

                ' Cylinder ignition compensation has its input axis, then the 2-D table with the
                ' second dimension fastest, all Int16.
                For j As Integer = 0 To UBound(frmGlobal.engineData.cylinderCompIgnitionInputArray)
                    frmGlobal.engineData.cylinderCompIgnitionInputArray(j) = bReader.ReadInt16
                Next

                For j As Integer = 0 To UBound(frmGlobal.engineData.cylinderCompIgnitionValueArray, 1)
                    For i As Integer = 0 To UBound(frmGlobal.engineData.cylinderCompIgnitionValueArray, 2)
                        frmGlobal.engineData.cylinderCompIgnitionValueArray(j, i) = bReader.ReadInt16
                    Next
                Next


                ' One sensitivity byte, then the priming pulse run as UInt16.
                frmGlobal.engineData.missingToothSensitivityType = bReader.ReadByte
                ' new startingBootstrap pulse 
                For j As Integer = 0 To UBound(frmGlobal.engineData.startingFuelPrimingPulseArray)
                    frmGlobal.engineData.startingFuelPrimingPulseArray(j) = bReader.ReadUInt16
                Next

                ' One accel/decel percent byte comes first, then the second lambda sensor's
                ' channel, calibration, bounds, mapping and filter fields.
                frmGlobal.engineData.accelDecelTimePercent = bReader.ReadByte
                frmGlobal.engineData.lambda2SensorChannel = bReader.ReadByte
                frmGlobal.engineData.lambda2Cal_0V = bReader.ReadUInt16
                frmGlobal.engineData.lambda2Cal_5V = bReader.ReadUInt16
                frmGlobal.engineData.lambda2Cal_1_Lambda_Volt = bReader.ReadUInt16
                frmGlobal.engineData.lambda2UpperBounds = bReader.ReadInt16
                frmGlobal.engineData.lambda2LowerBounds = bReader.ReadInt16
                frmGlobal.engineData.lambda2InjectorMapping = bReader.ReadByte
                frmGlobal.engineData.lambda2FilterType = bReader.ReadByte

                ' MAF bounds are two UInt16 values, followed by three one-byte settings.
                frmGlobal.engineData.mafLowerBounds = bReader.ReadUInt16
                frmGlobal.engineData.mafUpperBounds = bReader.ReadUInt16
                frmGlobal.engineData.mafSensorChannel = bReader.ReadByte
                frmGlobal.engineData.mafSensorType = bReader.ReadByte
                frmGlobal.engineData.mafFilterType = bReader.ReadByte

                ' The 16 voltage points come first, then the 16 grams-per-second points, as two
                ' separate runs and not interleaved. That is 64 bytes.
                For i As Integer = 0 To 15
                    frmGlobal.engineData.mafSensorVoltageCal(i) = bReader.ReadInt16
                Next
                For i As Integer = 0 To 15
                    frmGlobal.engineData.mafSensorGramsPerSecCal(i) = bReader.ReadInt16
                Next

                ' The CAN rate is followed by canBusChannelList entries 0 and 1. Entries 2 to 5
                ' are read only in the versioned blocks below.
                frmGlobal.engineData.canBusRate = bReader.ReadByte
                frmGlobal.engineData.canBusChannelList(0) = bReader.ReadByte
                frmGlobal.engineData.canBusChannelList(1) = bReader.ReadByte

                ' The lc block is six one-byte settings, an Int16 deadband, then eight time values
                ' and eight rev-limit values as separate runs, 32 bytes.
                frmGlobal.engineData.lcEnable = bReader.ReadByte
                frmGlobal.engineData.lcType = bReader.ReadByte
                frmGlobal.engineData.lcArmChannel = bReader.ReadByte
                frmGlobal.engineData.lcArmInvertFlag = bReader.ReadByte
                frmGlobal.engineData.lcStartChannel = bReader.ReadByte
                frmGlobal.engineData.lcStartInvertFlag = bReader.ReadByte
                frmGlobal.engineData.lcRevLimitRpmDeadBand = bReader.ReadInt16
                For i As Integer = 0 To 7
                    frmGlobal.engineData.lcTimeArray(i) = bReader.ReadInt16
                Next
                For i As Integer = 0 To 7
                    frmGlobal.engineData.lcRevLimitRpmArray(i) = bReader.ReadInt16
                Next

                ' iacControlTime is followed by one pad byte, then the uav settings.
                frmGlobal.engineData.iacControlTime = bReader.ReadByte
                endByte1 = bReader.ReadByte
                frmGlobal.engineData.uavEnable = bReader.ReadByte
                frmGlobal.engineData.uavFuelFlowRate = bReader.ReadUInt16
                frmGlobal.engineData.uavFuelPressureRefFlag = bReader.ReadByte
                frmGlobal.engineData.uavFuelResetPort = bReader.ReadByte
                frmGlobal.engineData.uavFuelCorrectionMaxFactor = bReader.ReadUInt16
                ' One pad byte and two Int16 spares, five bytes, are discarded.
                endByte1 = bReader.ReadByte
                tempInt16 = bReader.ReadInt16
                tempInt16 = bReader.ReadInt16

                ' Each pwm entry gets eight more bytes here: arm channel, arm condition and arm
                ' value, then start channel, start condition and start value.
                For k As Integer = 0 To UBound(frmGlobal.engineData.pwm)
                    frmGlobal.engineData.pwm(k).armChannel = bReader.ReadByte
                    frmGlobal.engineData.pwm(k).armCondition = bReader.ReadByte
                    frmGlobal.engineData.pwm(k).armValue = bReader.ReadInt16
                    frmGlobal.engineData.pwm(k).startChannel = bReader.ReadByte
                    frmGlobal.engineData.pwm(k).startCondition = bReader.ReadByte
                    frmGlobal.engineData.pwm(k).startValue = bReader.ReadInt16
                Next

                ' The pulse2sync channel byte is followed by three UInt16 settings, then the iac
                ' disable value and its condition and channel bytes.
                frmGlobal.engineData.pulse2syncChannel = bReader.ReadByte
                frmGlobal.engineData.pulse2SyncDelta = bReader.ReadUInt16
                frmGlobal.engineData.pulse2SyncPercent = bReader.ReadUInt16
                frmGlobal.engineData.pulse2SyncRpm = bReader.ReadUInt16
                frmGlobal.engineData.iacDisableValue = bReader.ReadInt16
                frmGlobal.engineData.iacDisableCondition = bReader.ReadByte
                frmGlobal.engineData.iacDisableChannel = bReader.ReadByte
                frmGlobal.engineData.run2SyncEnable = bReader.ReadByte
                ' Four cylinder order bytes come before the barometer limits and the starting
                ' ignition cycle settings.
                For i As Integer = 0 To 3
                    frmGlobal.engineData.cylinderOrder(i) = bReader.ReadByte
                Next
                frmGlobal.engineData.barometerLoadMax = bReader.ReadInt16
                frmGlobal.engineData.barometerRpmMax = bReader.ReadUInt16
                frmGlobal.engineData.barometerDelayTime = bReader.ReadUInt16
                frmGlobal.engineData.lambdaEnableDelayTime = bReader.ReadUInt16
                frmGlobal.engineData.lambdaMaxNegTpsRate = bReader.ReadInt16
                frmGlobal.engineData.startingIgnitionCycles = bReader.ReadUInt16
                frmGlobal.engineData.startingIgnitionFireOnToothEdgeFlag = bReader.ReadByte
                'end of file save
                If versionFlag = 0 Then
                    ' With versionFlag 0 the configuration ends here with 227 pad bytes before the
                    ' end marker. Any nonzero flag reads extended fields instead. Each deeper
                    ' level below works the same way: a lower flag skips a fixed pad and goes to
                    ' the end marker, and a higher flag parses further fields.
                    For i As Integer = 0 To 226
                        endByte1 = bReader.ReadByte
                    Next
                Else
                    ' This block is present for versionFlag 1 and above. Its fields are read as
                    ' bytes and UInt16 in the listed order.
                    frmGlobal.engineData.slArmChannel = bReader.ReadByte
                    frmGlobal.engineData.slArmInvertFlag = bReader.ReadByte
                    frmGlobal.engineData.slChannel = bReader.ReadByte
                    frmGlobal.engineData.slDeadBand = bReader.ReadUInt16
                    frmGlobal.engineData.slDistance = bReader.ReadUInt16
                    frmGlobal.engineData.slEnable = bReader.ReadByte
                    frmGlobal.engineData.slFilterType = bReader.ReadByte
                    frmGlobal.engineData.slMaxSpeed = bReader.ReadUInt16
                    frmGlobal.engineData.slPulses = bReader.ReadUInt16
                    frmGlobal.engineData.slType = bReader.ReadByte

                    ' There are five charge-time rows. Each row has its voltage and rpm
                    ' breakpoints followed by five value bytes, so 9 bytes per row and 45 bytes in
                    ' all. The bounds are fixed, so the arrays need at least five entries in each
                    ' dimension.
                    For i As Integer = 0 To 4
                        frmGlobal.engineData.chargeTimeVoltArray(i) = bReader.ReadUInt16
                        frmGlobal.engineData.chargeTimeRpmArray(i) = bReader.ReadUInt16
                        For j As Integer = 0 To 4
                            frmGlobal.engineData.chargeTimeValueArray(i, j) = bReader.ReadByte
                        Next
                    Next
                    ' Eight Int16 out-of-range substitute values, 16 bytes.
                    frmGlobal.engineData.airTempSensorOutOfRangeValue = bReader.ReadInt16
                    frmGlobal.engineData.waterTempSensorOutOfRangeValue = bReader.ReadInt16
                    frmGlobal.engineData.mapSensorOutOfRangeValue = bReader.ReadInt16
                    frmGlobal.engineData.tpsSensorOutOfRangeValue = bReader.ReadInt16
                    frmGlobal.engineData.barometerSensorOutOfRangeValue = bReader.ReadInt16
                    frmGlobal.engineData.lambda1SensorOutOfRangeValue = bReader.ReadInt16
                    frmGlobal.engineData.lambda2SensorOutOfRangeValue = bReader.ReadInt16
                    frmGlobal.engineData.mafSensorOutOfRangeValue = bReader.ReadInt16

                    ' canBusChannelList entries 2 and 3 come here, then eight mapping bytes.
                    frmGlobal.engineData.canBusChannelList(2) = bReader.ReadByte
                    frmGlobal.engineData.canBusChannelList(3) = bReader.ReadByte

                    For i As Integer = 0 To 7
                        frmGlobal.engineData.canBusChannelMapping(i) = bReader.ReadByte
                    Next

                    ' Each analog calibration entry takes nine bytes: a range byte and four Int16
                    ' values. The count comes from analogChannelCalRange.
                    For i As Integer = 0 To UBound(frmGlobal.engineData.analogChannelCalRange)
                        frmGlobal.engineData.analogChannelCalRange(i) = bReader.ReadByte
                        frmGlobal.engineData.analogChannelCalValue1(i) = bReader.ReadInt16
                        frmGlobal.engineData.analogChannelCalValue2(i) = bReader.ReadInt16
                        frmGlobal.engineData.analogChannelCalVoltage1(i) = bReader.ReadInt16
                        frmGlobal.engineData.analogChannelCalVoltage2(i) = bReader.ReadInt16
                    Next

                    ' Each pComp entry is stored the same way as comp: TPS axis, pressure axis,
                    ' then the 2-D table with the second dimension fastest.
                    For k As Integer = 0 To UBound(frmGlobal.engineData.pComp)
                        For j As Integer = 0 To UBound(frmGlobal.engineData.pComp(k).tpsArray)
                            frmGlobal.engineData.pComp(k).tpsArray(j) = bReader.ReadInt16
                        Next
                        For j As Integer = 0 To UBound(frmGlobal.engineData.pComp(k).pressureArray)
                            frmGlobal.engineData.pComp(k).pressureArray(j) = bReader.ReadInt16
                        Next
                        For j As Integer = 0 To UBound(frmGlobal.engineData.pComp(k).array, 1)
                            For i As Integer = 0 To UBound(frmGlobal.engineData.pComp(k).array, 2)
                                frmGlobal.engineData.pComp(k).array(j, i) = bReader.ReadInt16
                            Next
                        Next
                    Next

                    ' One CAN bus type byte comes before the pwm closed-loop settings.
                    frmGlobal.engineData.canBusType = bReader.ReadByte

                    ' Each pwm entry gets 14 more bytes: two flag/type bytes, three Int16 gains,
                    ' the max, min and filter bytes, an Int16 deadband and a direction byte.
                    For k As Integer = 0 To UBound(frmGlobal.engineData.pwm)
                        frmGlobal.engineData.pwm(k).closedLoopFlag = bReader.ReadByte
                        frmGlobal.engineData.pwm(k).closedLoopType = bReader.ReadByte
                        frmGlobal.engineData.pwm(k).gainP = bReader.ReadInt16
                        frmGlobal.engineData.pwm(k).gainI = bReader.ReadInt16
                        frmGlobal.engineData.pwm(k).gainD = bReader.ReadInt16
                        frmGlobal.engineData.pwm(k).maxPwm = bReader.ReadByte
                        frmGlobal.engineData.pwm(k).minPwm = bReader.ReadByte
                        frmGlobal.engineData.pwm(k).filter = bReader.ReadByte
                        frmGlobal.engineData.pwm(k).deadBand = bReader.ReadInt16
                        frmGlobal.engineData.pwm(k).direction = bReader.ReadByte
                    Next

                    ' The Int16 temperature is followed by save-list entries 15 to 19.
                    frmGlobal.engineData.lambdaMinLtfTemp = bReader.ReadInt16
                    frmGlobal.engineData.dataAcqSaveList(15) = bReader.ReadByte
                    frmGlobal.engineData.dataAcqSaveList(16) = bReader.ReadByte
                    frmGlobal.engineData.dataAcqSaveList(17) = bReader.ReadByte
                    frmGlobal.engineData.dataAcqSaveList(18) = bReader.ReadByte
                    frmGlobal.engineData.dataAcqSaveList(19) = bReader.ReadByte
                    ' lc arm and start values are Int16, followed by the lc ignition compensation
                    ' run.
                    frmGlobal.engineData.lcArmValue = bReader.ReadInt16
                    frmGlobal.engineData.lcStartValue = bReader.ReadInt16
                    For j As Integer = 0 To UBound(frmGlobal.engineData.lcIgnitionCompArray)
                        frmGlobal.engineData.lcIgnitionCompArray(j) = bReader.ReadInt16
                    Next
                    ' canBusChannelList entry 4 comes here, then the distance type and the tc arm
                    ' settings.
                    frmGlobal.engineData.canBusChannelList(4) = bReader.ReadByte
                    frmGlobal.engineData.systemDistanceType = bReader.ReadByte
                    frmGlobal.engineData.tcArmChannel = bReader.ReadByte
                    frmGlobal.engineData.tcArmInvertFlag = bReader.ReadByte
                    frmGlobal.engineData.tcArmValue = bReader.ReadInt16
                    frmGlobal.engineData.tachDutyFlag = bReader.ReadByte
                    frmGlobal.engineData.lambdaStfGain = bReader.ReadByte
                    frmGlobal.engineData.digitalInputFuelCompEnable = bReader.ReadByte
                    frmGlobal.engineData.digitalInputFuelCompFilter = bReader.ReadByte
                    frmGlobal.engineData.digitalInputFuelCompFilter = bReader.ReadByte
                    ' Seven Int16 digital-input fuel compensation values, 14 bytes.
                    For j As Integer = 0 To 6
                        frmGlobal.engineData.digitalInputFuelComp(j) = bReader.ReadInt16
                    Next
                    frmGlobal.engineData.digitalInputIgnCompEnable = bReader.ReadByte
                    frmGlobal.engineData.digitalInputIgnCompFilter = bReader.ReadByte
                    frmGlobal.engineData.digitalInputIgnCompFilter = bReader.ReadByte
                    ' Seven Int16 digital-input ignition compensation values, 14 bytes.
                    For j As Integer = 0 To 6
                        frmGlobal.engineData.digitalInputIgnComp(j) = bReader.ReadInt16
                    Next
                    ' Five one-byte channel and flag settings close the flag-1 block.
                    frmGlobal.engineData.random2SyncEnable = bReader.ReadByte
                    frmGlobal.engineData.uavCylinderTemp1Channel = bReader.ReadByte
                    frmGlobal.engineData.uavCylinderTemp2Channel = bReader.ReadByte
                    frmGlobal.engineData.uavExhaustTemp1Channel = bReader.ReadByte
                    frmGlobal.engineData.uavExhaustTemp2Channel = bReader.ReadByte
                    frmGlobal.engineData.barometerRefToManifoldFlag = bReader.ReadByte

                    ' A versionFlag 1 file stops here with 68 pad bytes and then goes straight to
                    ' the end marker.
                    If versionFlag < 2 Then
                        For i As Integer = 0 To 67
                            endByte1 = bReader.ReadByte
                        Next
                    Else
                        ' The bounds here are fixed rather than taken from UBound, so pwm needs at
                        ' least eight entries, each with four feed-forward slots; a smaller array
                        ' throws and fails the whole read through the Catch. The two arrays
                        ' alternate byte by byte, 8 bytes per entry and 64 bytes in all.
                        For k As Integer = 0 To 7
                            For j As Integer = 0 To 3
                                frmGlobal.engineData.pwm(k).feedForwardPwmArray(j) = bReader.ReadByte
                                frmGlobal.engineData.pwm(k).feedForwardRefArray(j) = bReader.ReadByte
                            Next
                        Next
                        ' Two iac adaptive bytes are followed by three Int16 values.
                        frmGlobal.engineData.iacFiveWireUserOtherPortsFlag = bReader.ReadByte
                        frmGlobal.engineData.iacAdaptiveEnable = bReader.ReadByte
                        frmGlobal.engineData.iacAdaptiveMinTemp = bReader.ReadInt16
                        frmGlobal.engineData.iacAdaptivePosition = bReader.ReadInt16
                        frmGlobal.engineData.iacAdaptiveMaxTemp = bReader.ReadInt16
                        ' Decel base and rate values alternate per position, 32 bytes in all.
                        For i As Integer = 0 To 7
                            frmGlobal.engineData.decelBaseArray(i) = bReader.ReadInt16
                            frmGlobal.engineData.decelRateArray(i) = bReader.ReadInt16
                        Next
                        frmGlobal.engineData.accelMinLoad = bReader.ReadInt16
                        ' One disable byte per pwm entry, again using a fixed bound of seven.
                        For i As Integer = 0 To 7
                            frmGlobal.engineData.pwm(i).disableValue = bReader.ReadByte
                        Next
                        ' The lambda temperature sensor byte, an Int16 minimum rpm and the range
                        ' extender byte close the flag-2 fields.
                        frmGlobal.engineData.lambdaTempSensorType = bReader.ReadByte
                        frmGlobal.engineData.decelMinRpm = bReader.ReadInt16
                        frmGlobal.engineData.iacRangeExtender = bReader.ReadByte
                        ' A versionFlag 2 file stops here with 202 pad bytes before the end
                        ' marker.
                        If versionFlag < 3 Then

                            For i As Integer = 0 To 201
                                endByte1 = bReader.ReadByte
                            Next
                        Else
                            'decel time, load, temp and rpm tables
                            For i As Integer = 0 To 7
                                ' Four decel arrays are interleaved per position, eight bytes each
                                ' and 64 in all.
                                frmGlobal.engineData.decelTimeArray(i) = bReader.ReadInt16
                                frmGlobal.engineData.decelLoadCompArray(i) = bReader.ReadInt16
                                frmGlobal.engineData.decelTempCompArray(i) = bReader.ReadInt16
                                frmGlobal.engineData.decelRpmCompArray(i) = bReader.ReadInt16
                            Next

                            'now add offsets
                            frmGlobal.engineData.airTempAnalogCal1 = bReader.ReadInt16
                            ' Two air temperature and two water temperature analog calibration
                            ' values, each Int16.
                            frmGlobal.engineData.airTempAnalogCal2 = bReader.ReadInt16
                            frmGlobal.engineData.waterTempAnalogCal1 = bReader.ReadInt16
                            frmGlobal.engineData.waterTempAnalogCal2 = bReader.ReadInt16
                            'this is really an array
                            frmGlobal.engineData.lambdaTransportValue(0) = bReader.ReadInt16
                            ' These reads, with the one above, take four transport values, and
                            ' four transport load values follow. Both are fixed-index writes, so
                            ' each array needs at least four entries.
                            frmGlobal.engineData.lambdaTransportValue(1) = bReader.ReadInt16
                            frmGlobal.engineData.lambdaTransportValue(2) = bReader.ReadInt16
                            frmGlobal.engineData.lambdaTransportValue(3) = bReader.ReadInt16

                            ' The transport load breakpoints are four Int16 values.
                            frmGlobal.engineData.lambdaTransportLoad(0) = bReader.ReadInt16
                            frmGlobal.engineData.lambdaTransportLoad(1) = bReader.ReadInt16
                            frmGlobal.engineData.lambdaTransportLoad(2) = bReader.ReadInt16
                            frmGlobal.engineData.lambdaTransportLoad(3) = bReader.ReadInt16

                            ' Two sensor channel bytes, then three UInt16 iac update rates.
                            frmGlobal.engineData.airTempSensorChannel = bReader.ReadByte
                            frmGlobal.engineData.waterTempSensorChannel = bReader.ReadByte
                            frmGlobal.engineData.iacUpdateRatePark = bReader.ReadUInt16
                            frmGlobal.engineData.iacUpdateRateIncrease = bReader.ReadUInt16
                            frmGlobal.engineData.iacUpdateRateDecrease = bReader.ReadUInt16

                            ' The 128 raw info bytes go into arrayData rather than engineData, and
                            ' no string is built from them here.
                            For i As Integer = 0 To 127
                                frmGlobal.arrayData.infoStringArray(i) = bReader.ReadByte
                            Next
                            ' Save-list entries 20 to 22 come here, followed by the accel filter
                            ' byte and the prime time.
                            frmGlobal.engineData.dataAcqSaveList(20) = bReader.ReadByte '+1
                            frmGlobal.engineData.dataAcqSaveList(21) = bReader.ReadByte '+1
                            frmGlobal.engineData.dataAcqSaveList(22) = bReader.ReadByte '+1
                            frmGlobal.engineData.accelFilterType = bReader.ReadByte
                            frmGlobal.engineData.fuelPumpPrimeTime = bReader.ReadUInt16

                            ' Two Int16 sl cut settings, then the adaptive time, canBusChannelList
                            ' entry 5, the start update rate and the fuel compensation enable
                            ' byte.
                            frmGlobal.engineData.slIgnitionCutFeedForward = bReader.ReadInt16
                            frmGlobal.engineData.slIgnitionCutPercentStep = bReader.ReadInt16
                            frmGlobal.engineData.iacAdaptiveTime = bReader.ReadUInt16
                            frmGlobal.engineData.canBusChannelList(5) = bReader.ReadByte
                            frmGlobal.engineData.iacUpdateRateStart = bReader.ReadUInt16
                            frmGlobal.engineData.iacFuelCompEnable = bReader.ReadByte

                            ' Fuel position and fuel compensation values alternate as Int16, 32
                            ' bytes.
                            For i As Integer = 0 To 7
                                frmGlobal.engineData.iacFuelPositionArray(i) = bReader.ReadInt16
                                frmGlobal.engineData.iacFuelCompArray(i) = bReader.ReadInt16
                            Next
                            ' Minimum and maximum positions alternate as single bytes, 16 bytes.
                            For i As Integer = 0 To 7
                                frmGlobal.engineData.iacMinPositionArray(i) = bReader.ReadByte
                                frmGlobal.engineData.iacMaxPositionArray(i) = bReader.ReadByte
                            Next
                            ' The iac bump settings mix bytes, UInt16 and Int16 in the listed
                            ' order, and the adaptive lockout byte ends the group.
                            frmGlobal.engineData.iacFuelCompRangeEnable = bReader.ReadByte
                            frmGlobal.engineData.iacAdaptiveMaxTime = bReader.ReadUInt16
                            frmGlobal.engineData.iacBumpEnable = bReader.ReadByte
                            frmGlobal.engineData.iacBumpInputChannel = bReader.ReadByte
                            frmGlobal.engineData.iacBumpInputInvertFlag = bReader.ReadByte
                            frmGlobal.engineData.iacBumpOutputChannel = bReader.ReadByte
                            frmGlobal.engineData.iacBumpOutputDuration = bReader.ReadUInt16
                            frmGlobal.engineData.iacBumpOutputOnWithInputFlag = bReader.ReadByte
                            frmGlobal.engineData.iacBumpPercentFuel = bReader.ReadInt16
                            frmGlobal.engineData.iacBumpPosition = bReader.ReadByte
                            frmGlobal.engineData.iacBumpOutputInvertFlag = bReader.ReadByte
                            frmGlobal.engineData.iacAdaptiveLockout = bReader.ReadByte

                            ' Seventeen pad bytes are read for every flag of 3 or more.
                            For i As Integer = 0 To 16
                                endByte1 = bReader.ReadByte
                            Next
                            ' Flags 3 and 4 both arrive here. The Then branch is empty, so nothing
                            ' more is read before the end marker.
                            If versionFlag < 5 Then
                            Else
                                ' From versionFlag 5 onward the sl angle settings are read,
                                ' followed by the oil injection and speedo fields.
                                frmGlobal.engineData.slIgnitionAngle = bReader.ReadInt16
                                frmGlobal.engineData.slPercentCutDeadBand = bReader.ReadInt16
                                frmGlobal.engineData.slIgnitionAngleFlag = bReader.ReadByte
                                frmGlobal.engineData.oilInjectionEnable = bReader.ReadByte
                                frmGlobal.engineData.oilInjectionChannel = bReader.ReadByte
                                frmGlobal.engineData.oilInjectionPulseWidth = bReader.ReadInt16
                                ' Seventeen pulse/rpm pairs alternate as Int16, 68 bytes. The
                                ' fixed bound means both arrays need at least 17 entries.
                                For i As Integer = 0 To 16
                                    frmGlobal.engineData.oilInjectionPulseArray(i) = bReader.ReadInt16
                                    frmGlobal.engineData.oilInjectionRpmArray(i) = bReader.ReadInt16
                                Next
                                ' Three speedo bytes are followed by three UInt16 values and then
                                ' two fast-interrupt index bytes.
                                frmGlobal.engineData.speedoEnable = bReader.ReadByte
                                frmGlobal.engineData.speedoInputChannel = bReader.ReadByte
                                frmGlobal.engineData.speedoOutputChannel = bReader.ReadByte
                                frmGlobal.engineData.speedoDistancePerRev = bReader.ReadUInt16
                                frmGlobal.engineData.speedoPulsesPerMile = bReader.ReadUInt16
                                frmGlobal.engineData.speedoPulsesPerRev = bReader.ReadUInt16
                                frmGlobal.engineData.fastInterruptDelayTimeIndex = bReader.ReadByte
                                frmGlobal.engineData.fastInterruptCutTimeIndex = bReader.ReadByte

                                ' These are the names for the user entries whose settings were
                                ' read much earlier. A file with a flag below 5 leaves the names
                                ' as they were.
                                For j As Integer = 0 To UBound(frmGlobal.engineData.user)
                                    For i As Integer = 0 To UBound(frmGlobal.engineData.user(j).nameArray)
                                        frmGlobal.engineData.user(j).nameArray(i) = bReader.ReadByte 'this is in array
                                    Next
                                    frmGlobal.engineData.user(j).nameString = ByteArrayToString(frmGlobal.engineData.user(j).nameArray)
                                Next

                                ' Each hbridge entry takes 22 bytes: four setting bytes, two Int16
                                ' x values, two y bytes, two Int16 y values and eight timing/level
                                ' bytes.
                                For j As Integer = 0 To UBound(frmGlobal.engineData.hbridge)
                                    frmGlobal.engineData.hbridge(j).enable = bReader.ReadByte
                                    frmGlobal.engineData.hbridge(j).invertFlag = bReader.ReadByte
                                    frmGlobal.engineData.hbridge(j).xType = bReader.ReadByte
                                    frmGlobal.engineData.hbridge(j).xlogic = bReader.ReadByte
                                    frmGlobal.engineData.hbridge(j).xValue = bReader.ReadInt16
                                    frmGlobal.engineData.hbridge(j).xDeadBand = bReader.ReadInt16
                                    frmGlobal.engineData.hbridge(j).yType = bReader.ReadByte
                                    frmGlobal.engineData.hbridge(j).ylogic = bReader.ReadByte
                                    frmGlobal.engineData.hbridge(j).yValue = bReader.ReadInt16
                                    frmGlobal.engineData.hbridge(j).yDeadBand = bReader.ReadInt16
                                    frmGlobal.engineData.hbridge(j).forwardHoldToPeakTime = bReader.ReadByte
                                    frmGlobal.engineData.hbridge(j).forwardHoldValue = bReader.ReadByte
                                    frmGlobal.engineData.hbridge(j).forwardPeakTIme = bReader.ReadByte
                                    frmGlobal.engineData.hbridge(j).forwardPeakValue = bReader.ReadByte
                                    frmGlobal.engineData.hbridge(j).backwardHoldToPeakTime = bReader.ReadByte
                                    frmGlobal.engineData.hbridge(j).backwardHoldValue = bReader.ReadByte
                                    frmGlobal.engineData.hbridge(j).backwardPeakTime = bReader.ReadByte
                                    frmGlobal.engineData.hbridge(j).backwardPeakValue = bReader.ReadByte
                                Next

                                ' Another 17 pad bytes follow the flag-5 fields.
                                For i As Integer = 0 To 16
                                    endByte1 = bReader.ReadByte
                                Next
                                ' A versionFlag 5 file stops here. Any flag of 6 or more takes the
                                ' Else branch, so higher flags are parsed exactly like 6.
                                If versionFlag < 6 Then
                                Else  'r3.72 and up
                                    ' Two enable bytes and a mode byte come first. Then come four
                                    ' throttle sensors of ten bytes each, in the order type, 0%,
                                    ' 100%, filter, high range, low range, 40 bytes in all.
                                    frmGlobal.engineData.etcEnable(0) = bReader.ReadByte
                                    frmGlobal.engineData.etcEnable(1) = bReader.ReadByte
                                    frmGlobal.engineData.etcMode = bReader.ReadByte
                                    frmGlobal.engineData.etcTpsType(0) = bReader.ReadByte     '1
                                    frmGlobal.engineData.etcTps0Percent(0) = bReader.ReadInt16    '2
                                    frmGlobal.engineData.etcTps100Percent(0) = bReader.ReadInt16      '2
                                    frmGlobal.engineData.etcTpsFilterType(0) = bReader.ReadByte     '1
                                    frmGlobal.engineData.etcTpsHighRange(0) = bReader.ReadInt16      '2
                                    frmGlobal.engineData.etcTpsLowRange(0) = bReader.ReadInt16      '2
                                    frmGlobal.engineData.etcTpsType(1) = bReader.ReadByte     '1
                                    frmGlobal.engineData.etcTps0Percent(1) = bReader.ReadInt16    '2
                                    frmGlobal.engineData.etcTps100Percent(1) = bReader.ReadInt16      '2
                                    frmGlobal.engineData.etcTpsFilterType(1) = bReader.ReadByte     '1
                                    frmGlobal.engineData.etcTpsHighRange(1) = bReader.ReadInt16      '2
                                    frmGlobal.engineData.etcTpsLowRange(1) = bReader.ReadInt16      '2
                                    frmGlobal.engineData.etcTpsType(2) = bReader.ReadByte     '1
                                    frmGlobal.engineData.etcTps0Percent(2) = bReader.ReadInt16    '2
                                    frmGlobal.engineData.etcTps100Percent(2) = bReader.ReadInt16      '2
                                    frmGlobal.engineData.etcTpsFilterType(2) = bReader.ReadByte     '1
                                    frmGlobal.engineData.etcTpsHighRange(2) = bReader.ReadInt16      '2
                                    frmGlobal.engineData.etcTpsLowRange(2) = bReader.ReadInt16      '2
                                    frmGlobal.engineData.etcTpsType(3) = bReader.ReadByte     '1
                                    frmGlobal.engineData.etcTps0Percent(3) = bReader.ReadInt16    '2
                                    frmGlobal.engineData.etcTps100Percent(3) = bReader.ReadInt16      '2
                                    frmGlobal.engineData.etcTpsFilterType(3) = bReader.ReadByte     '1
                                    frmGlobal.engineData.etcTpsHighRange(3) = bReader.ReadInt16      '2
                                    frmGlobal.engineData.etcTpsLowRange(3) = bReader.ReadInt16      '2
                                    ' Two pedal sensors use the same ten-byte layout, 20 bytes.
                                    frmGlobal.engineData.etcPpsType(0) = bReader.ReadByte     '1
                                    frmGlobal.engineData.etcPps0Percent(0) = bReader.ReadInt16    '2
                                    frmGlobal.engineData.etcPps100Percent(0) = bReader.ReadInt16      '2
                                    frmGlobal.engineData.etcPpsFilterType(0) = bReader.ReadByte     '1
                                    frmGlobal.engineData.etcPpsHighRange(0) = bReader.ReadInt16      '2
                                    frmGlobal.engineData.etcPpsLowRange(0) = bReader.ReadInt16      '2
                                    frmGlobal.engineData.etcPpsType(1) = bReader.ReadByte     '1
                                    frmGlobal.engineData.etcPps0Percent(1) = bReader.ReadInt16    '2
                                    frmGlobal.engineData.etcPps100Percent(1) = bReader.ReadInt16      '2
                                    frmGlobal.engineData.etcPpsFilterType(1) = bReader.ReadByte     '1
                                    frmGlobal.engineData.etcPpsHighRange(1) = bReader.ReadInt16      '2
                                    frmGlobal.engineData.etcPpsLowRange(1) = bReader.ReadInt16      '2
                                    'arrays
                                    frmGlobal.engineData.etcPpsSetpointArray(0) = bReader.ReadInt16      '2
                                    ' These reads, with the one above, take three setpoint arrays
                                    ' of 11 Int16 values each, 66 bytes, written by fixed index,
                                    ' so each array needs at least 11 entries.
                                    frmGlobal.engineData.etcPpsSetpointArray(1) = bReader.ReadInt16      '2
                                    frmGlobal.engineData.etcPpsSetpointArray(2) = bReader.ReadInt16      '2
                                    frmGlobal.engineData.etcPpsSetpointArray(3) = bReader.ReadInt16      '2
                                    frmGlobal.engineData.etcPpsSetpointArray(4) = bReader.ReadInt16      '2
                                    frmGlobal.engineData.etcPpsSetpointArray(5) = bReader.ReadInt16      '2
                                    frmGlobal.engineData.etcPpsSetpointArray(6) = bReader.ReadInt16      '2
                                    frmGlobal.engineData.etcPpsSetpointArray(7) = bReader.ReadInt16      '2
                                    frmGlobal.engineData.etcPpsSetpointArray(8) = bReader.ReadInt16      '2
                                    frmGlobal.engineData.etcPpsSetpointArray(9) = bReader.ReadInt16      '2
                                    frmGlobal.engineData.etcPpsSetpointArray(10) = bReader.ReadInt16      '2
                                    frmGlobal.engineData.etcTpsPrimarySetpointArray(0) = bReader.ReadInt16      '2
                                    frmGlobal.engineData.etcTpsPrimarySetpointArray(1) = bReader.ReadInt16      '2
                                    frmGlobal.engineData.etcTpsPrimarySetpointArray(2) = bReader.ReadInt16      '2
                                    frmGlobal.engineData.etcTpsPrimarySetpointArray(3) = bReader.ReadInt16      '2
                                    frmGlobal.engineData.etcTpsPrimarySetpointArray(4) = bReader.ReadInt16      '2
                                    frmGlobal.engineData.etcTpsPrimarySetpointArray(5) = bReader.ReadInt16      '2
                                    frmGlobal.engineData.etcTpsPrimarySetpointArray(6) = bReader.ReadInt16      '2
                                    frmGlobal.engineData.etcTpsPrimarySetpointArray(7) = bReader.ReadInt16      '2
                                    frmGlobal.engineData.etcTpsPrimarySetpointArray(8) = bReader.ReadInt16      '2
                                    frmGlobal.engineData.etcTpsPrimarySetpointArray(9) = bReader.ReadInt16      '2
                                    frmGlobal.engineData.etcTpsPrimarySetpointArray(10) = bReader.ReadInt16      '2
                                    frmGlobal.engineData.etcTpsSecondarySetpointArray(0) = bReader.ReadInt16      '2
                                    frmGlobal.engineData.etcTpsSecondarySetpointArray(1) = bReader.ReadInt16      '2
                                    frmGlobal.engineData.etcTpsSecondarySetpointArray(2) = bReader.ReadInt16      '2
                                    frmGlobal.engineData.etcTpsSecondarySetpointArray(3) = bReader.ReadInt16      '2
                                    frmGlobal.engineData.etcTpsSecondarySetpointArray(4) = bReader.ReadInt16      '2
                                    frmGlobal.engineData.etcTpsSecondarySetpointArray(5) = bReader.ReadInt16      '2
                                    frmGlobal.engineData.etcTpsSecondarySetpointArray(6) = bReader.ReadInt16      '2
                                    frmGlobal.engineData.etcTpsSecondarySetpointArray(7) = bReader.ReadInt16      '2
                                    frmGlobal.engineData.etcTpsSecondarySetpointArray(8) = bReader.ReadInt16      '2
                                    frmGlobal.engineData.etcTpsSecondarySetpointArray(9) = bReader.ReadInt16      '2
                                    frmGlobal.engineData.etcTpsSecondarySetpointArray(10) = bReader.ReadInt16      '2
                                    frmGlobal.engineData.etcGainP(0) = bReader.ReadInt16      '2
                                    frmGlobal.engineData.etcGainP(1) = bReader.ReadInt16      '2
                                    frmGlobal.engineData.etcGainI(0) = bReader.ReadInt16      '2
                                    frmGlobal.engineData.etcGainI(1) = bReader.ReadInt16      '2
                                    'pulse 2 sync min setting
                                    frmGlobal.engineData.pulse2SyncMinFlag = bReader.ReadByte
                                    ' After the pulse2sync minimum flag byte, 255 pad bytes close
                                    ' the flag-6 block.
                                    For i As Integer = 0 To 254
                                        endByte1 = bReader.ReadByte
                                    Next
                                End If
                            End If
                        End If
                    End If
                End If
                ' The configuration must end with 55 followed by AA. Any other pair makes the
                ' function return False, but every field read so far stays in the shared state.
                endByte1 = bReader.ReadByte
                endByte2 = bReader.ReadByte
                If endByte1 = &H55 And endByte2 = &HAA Then
                    readClosed = True
                Else
                    readClosed = False
                End If
                ' This call runs on every full load that reaches this point, whether the end
                ' marker matched or not. It comes after extraArray and all other fields have been
                ' read.
                frmEthernet.decodeExtraArray()
            End If
        Catch
            ' Any exception from the reads above ends up here. Fields already read keep their new
            ' values, and the reader is left wherever the failure happened.
            Dim msg As String
            msg = "An error has occured while reading your file." & vbCrLf & _
                    "Please resave the file and try to load it again."
            myMsgBox(msg, myMsgBoxType.Critical)


            ' A False result also skips the fixVersionStuff call below.
            readClosed = False
        End Try
        ' Only one of these calls can fire, and its argument is versionFlag plus one: a flag 2
        ' file calls fixVersionStuff(3). Flags of 6 and above call nothing. Partial loads get here
        ' too, since readClosed stays True for them.
        If readClosed Then
            If versionFlag = 0 Then
                fixVersionStuff(1)
            End If

            If versionFlag = 1 Then
                fixVersionStuff(2)
            End If

            If versionFlag = 2 Then
                fixVersionStuff(3)
            End If

            If versionFlag = 3 Then
                fixVersionStuff(4)
            End If

            If versionFlag = 4 Then
                fixVersionStuff(5)
            End If

            If versionFlag = 5 Then
                fixVersionStuff(6)
            End If

        End If
        ' True means no exception was thrown and, for a full load, that the end marker matched.
        Return readClosed
    End Function
#End Region


End Class
