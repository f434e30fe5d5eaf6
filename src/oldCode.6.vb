' Loads one saved settings image from a BinaryReader into the shared frmGlobal objects. Every
' field is read in a fixed sequence, so each value comes from the byte offset where the writer put
' it. ReadData_V_4 always consumes the axis arrays, a spare block, a marker byte and the three
' main tables, keeping only the table chosen by index and reading past the others. Only index 0
' goes on to the long engine configuration block, the data expander records and a closing two-byte
' trailer, and then calls frmEthernet.decodeExtraArray. All results go straight into
' frmGlobal.engineData, frmGlobal.arrayData and frmGlobal.dataExpander, and the Boolean result is
' False when a read throws or the trailer does not match.
Imports System.Runtime.InteropServices
Imports System.IO

Partial Module oldCode

    ''' <summary>
    ''' Reads one section of a settings file into the globals. index selects what is kept: 0 keeps
    ''' all three tables and reads the engine block, 1 keeps only fuel.raw, 2 only ignition.raw and
    ''' 3 only desiredLambda.raw. Any other value keeps no table and stops after the tables. The
    ''' first read is the loadType byte, so the reader must already sit at the start of the section.
    ''' Returns True unless an exception is caught or, for index 0, the trailer bytes differ from
    ''' 0x55 then 0xAA.
    ''' </summary>
    Function ReadData_V_4(ByVal bReader As System.IO.BinaryReader, ByVal index As Integer, ByVal versionFlag As Byte) As Boolean

        'versionFlag allows you to specify which section of code to run
        'versionFlag = 0 then do minimal variable check
        'versionFlag = 1 then do check per most recient firmware revision
        'versionFlag = X then do check per specific firmware revision
        'versionFlag gets loaded by Firmware version

        Dim x As Integer
        Dim i As Integer
        Dim I32Data As UInt32
        Dim I16Data As UInt16
        Dim I16SData As Int16
        ' Holds the RPM axis read from the file. Its length comes from the current rpmArray, so
        ' the file is expected to carry exactly that many points, and any other count would shift
        ' every later read. No element type is given, so each slot is an Object until it is copied
        ' back.
        Dim I16Array(UBound(frmGlobal.arrayData.rpmArray))
        ' The same rule holds for the load axis: the number of values read is fixed by the current
        ' loadArray, not by anything in the file.
        Dim I16LoadArray(UBound(frmGlobal.arrayData.loadArray))
        Dim I8data As Byte
        Dim I8data2 As Byte
        Dim variableCheckValue As Boolean
        Dim variableCheckFlag As Boolean
        Dim flagHolder As Byte
        Dim msgAns As myMsgBoxAnswer
        Dim fileErrorString As String

        ' Only two places set this to False, the trailer check for index 0 and the Catch block.
        ' Sections 1 to 3 therefore return True whenever every read succeeds, even if the marker
        ' byte or the axes differed.
        Dim variableCheck As Boolean = True
        'variableCheck is used to check for legacy or ok firmware files'

        Try
            'Read in all of the file data
            Dim listIndex As Integer
            Dim lcIndex As Integer
            Dim tempCounter As Integer
            Dim byteCounter As Integer
            Dim compIndex As Integer
            Dim i8Temp As Byte

            ' Starts True and is only ever cleared. One differing axis value in either loop is
            ' enough, and nothing later sets it back.
            variableCheckFlag = True
            'variableCheckFlag = True indicates that all variable checks have matched


            'Record if any of these settings have been changed to save flash'
            frmGlobal.engineData.loadType = bReader.ReadByte
            ' These two bytes go into engineData before any check, so they are replaced even when
            ' the section later fails or the user is warned about the axes.
            frmGlobal.engineData.openTimeRangeType = bReader.ReadByte

            ' The load axis comes before the RPM axis in the file, and swapping these two loops
            ' would put each axis into the other's array. Each value is two bytes, low byte first,
            ' as BinaryReader always reads.
            For x = 0 To UBound(frmGlobal.arrayData.loadArray)
                'Testing loadArray RPM values does nothing except uses up otherwise wasted flash space'
                I16LoadArray(x) = bReader.ReadUInt16
                ' Compared against the value still in memory. For example, if loadArray(2)
                ' currently holds 40 and the file holds 45, the flag is cleared. The comparison
                ' must happen before the copy-back below overwrites the current values.
                If I16LoadArray(x) <> frmGlobal.arrayData.loadArray(x) Then
                    variableCheckFlag = False
                End If
            Next

            For x = 0 To UBound(frmGlobal.arrayData.rpmArray)
                'Testing rpmArray RPM values does nothing except uses up otherwise wasted flash space'
                I16Array(x) = bReader.ReadUInt16
                If I16Array(x) <> frmGlobal.arrayData.rpmArray(x) Then
                    variableCheckFlag = False
                End If
            Next

            ' Only the single-table sections 1, 2 and 3 warn; for index 0 the new axes are taken
            ' without a message. The dialog does not stop the load, whatever the user answers.
            If index = 3 Or index = 1 Or index = 2 Then
                'Do this check for everything except basicData or debugData
                If variableCheckFlag = False Then
                    'Warn user of changed RPM and or load indices'
                    msgAns = frmMain.myMsgBox("Load or RPM Indices were" & vbCrLf & _
                        "different from current." & "Other tables maybe affected!", myMsgBoxType.Critical)
                End If
            End If


            'Copy current RPM values'
            For x = 0 To UBound(frmGlobal.arrayData.rpmArray)
                ' The file's axes replace the current ones for every index, including after a
                ' warning, so the table read next is paired with the axes it was saved with.
                frmGlobal.arrayData.rpmArray(x) = I16Array(x)
            Next

            'Copy current load values'
            For x = 0 To UBound(frmGlobal.arrayData.loadArray)
                frmGlobal.arrayData.loadArray(x) = I16LoadArray(x)
            Next

            'Spare Counts locations'
            For i = 0 To 25
                ' Twenty-six bytes (0 To 25 inclusive) are discarded here so the next read lands
                ' on the marker byte.
                I8data = bReader.ReadByte
            Next

            'Done with spare counts

            'This byte should have a marker of 0XAA (170) after the spare counts are read'
            I8data = bReader.ReadByte
            ' A wrong marker only shows a box. Reading carries on from the same position, and the
            ' function's return value does not change because of it.
            If I8data <> &HAA Then
                MsgBox("File Error")
            End If

            ' Each main table holds (rpmPoints + 1) x (loadPoints + 1) UInt16 cells because both
            ' loops are inclusive, stored with all load cells of RPM row 0 first. For example,
            ' rpmPoints = 15 and loadPoints = 11 give 16 x 12 = 192 cells, or 384 bytes per table.
            If index = 0 Or index = 1 Then
                'Basic Data or Tables'
                For x = 0 To frmGlobal.arrayData.rpmPoints
                    For i = 0 To frmGlobal.arrayData.loadPoints
                        frmGlobal.arrayData.fuel.raw(x, i) = bReader.ReadUInt16
                    Next
                Next

            Else
                'skip these data points'
                For x = 0 To frmGlobal.arrayData.rpmPoints
                    ' The skipped table is still read cell by cell so the stream advances by the
                    ' same number of bytes. Without this, the ignition or lambda table would be
                    ' filled from fuel data.
                    For i = 0 To frmGlobal.arrayData.loadPoints
                        I16Data = bReader.ReadUInt16
                    Next
                Next
            End If

            ' The ignition table follows the fuel table in the file and has the same size, so the
            ' same skip rule keeps the lambda table aligned.
            If index = 0 Or index = 2 Then
                'Basic Data or Tables '
                For x = 0 To frmGlobal.arrayData.rpmPoints
                    For i = 0 To frmGlobal.arrayData.loadPoints
                        frmGlobal.arrayData.ignition.raw(x, i) = bReader.ReadUInt16
                    Next
                Next

            Else
                'skip these data points'
                For x = 0 To frmGlobal.arrayData.rpmPoints
                    For i = 0 To frmGlobal.arrayData.loadPoints
                        I16Data = bReader.ReadUInt16
                    Next
                Next
            End If

            ' The desired lambda table is third. For index 1 or 2 it is only read past, which
            ' still matters for nothing after it because those sections end here.
            If index = 0 Or index = 3 Then
                'Basic Data or Tables '
                For x = 0 To frmGlobal.arrayData.rpmPoints
                    For i = 0 To frmGlobal.arrayData.loadPoints
                        frmGlobal.arrayData.desiredLambda.raw(x, i) = bReader.ReadUInt16
                    Next
                Next

            Else
                'skip these data points'
                For x = 0 To frmGlobal.arrayData.rpmPoints
                    For i = 0 To frmGlobal.arrayData.loadPoints
                        I16Data = bReader.ReadUInt16
                    Next
                Next
            End If

            ' Everything from here to the trailer belongs to index 0 only. The reads must match
            ' the writer's layout byte for byte and width for width: adding or removing a read, or
            ' changing a ReadByte to ReadUInt16, shifts every later field, and the trailer check
            ' at the end then fails.
            If index = 0 Then
                'Read in Engine Data 
                frmGlobal.engineData.systemTempType = bReader.ReadByte
                frmGlobal.engineData.systemPressureType = bReader.ReadByte
                frmGlobal.engineData.numberOfTachPulsesType = bReader.ReadByte
                frmGlobal.engineData.numberOfCylindersType = bReader.ReadByte
                frmGlobal.engineData.mapSensorType = bReader.ReadByte
                frmGlobal.engineData.tpsSensorType = bReader.ReadByte
                frmGlobal.engineData.airTempSensorType = bReader.ReadByte
                frmGlobal.engineData.waterTempSensorType = bReader.ReadByte
                frmGlobal.engineData.triggerWheelType = bReader.ReadByte
                frmGlobal.engineData.triggerSensorType = bReader.ReadByte
                frmGlobal.engineData.syncPulsesType = bReader.ReadByte
                frmGlobal.engineData.syncSensorType = bReader.ReadByte
                frmGlobal.engineData.injectionType = bReader.ReadByte
                frmGlobal.engineData.ignitionType = bReader.ReadByte

                I8data = bReader.ReadByte ' read in spares
                frmGlobal.engineData.tpsSensorMaxVolts = bReader.ReadUInt16
                frmGlobal.engineData.tpsSensorMinVolts = bReader.ReadUInt16
                frmGlobal.engineData.triggerReferenceAngle = bReader.ReadUInt16

                frmGlobal.engineData.minOpenTime = bReader.ReadUInt16
                frmGlobal.engineData.peakCurrent = bReader.ReadUInt16
                frmGlobal.engineData.holdCurrent = bReader.ReadUInt16
                ' Signed fields use ReadInt16 so negative values survive. The bytes F6 FF come
                ' back as -10, whereas ReadUInt16 would give 65526.
                frmGlobal.engineData.fuelAngle = bReader.ReadInt16
                frmGlobal.engineData.primaryRevLimitRpm = bReader.ReadUInt16
                frmGlobal.engineData.primaryRevLimitType = bReader.ReadUInt16
                frmGlobal.engineData.secondaryRevLimitRpm = bReader.ReadUInt16
                frmGlobal.engineData.secondaryRevLimitType = bReader.ReadUInt16
                frmGlobal.engineData.fuelEnable = bReader.ReadByte
                frmGlobal.engineData.fuelCompAirEnable = bReader.ReadByte
                frmGlobal.engineData.fuelCompWaterEnable = bReader.ReadByte
                frmGlobal.engineData.fuelCompBatteryEnable = bReader.ReadByte
                frmGlobal.engineData.fuelCompStartingEnable = bReader.ReadByte
                frmGlobal.engineData.fuelCompAccelEnable = bReader.ReadByte
                frmGlobal.engineData.fuelCompDecelEnable = bReader.ReadByte
                frmGlobal.engineData.ignitionEnable = bReader.ReadByte
                frmGlobal.engineData.ignitionCompAirEnable = bReader.ReadByte
                frmGlobal.engineData.ignitionCompWaterEnable = bReader.ReadByte
                frmGlobal.engineData.ignitionCompStartingEnable = bReader.ReadByte

                ' Five UInt16 words (10 bytes) are read and dropped here to keep startingFuelRpm
                ' at its offset.
                I16Data = bReader.ReadUInt16
                I16Data = bReader.ReadUInt16
                I16Data = bReader.ReadUInt16
                I16Data = bReader.ReadUInt16
                I16Data = bReader.ReadUInt16

                frmGlobal.engineData.startingFuelRpm = bReader.ReadUInt16
                ' One word between startingFuelRpm and startingIgnitionAngle is discarded.
                I16Data = bReader.ReadUInt16
                ' The starting fuel and ignition fields in this group, and the two starting
                ' enables above, are read again further down, and those later reads are the values
                ' left in engineData.
                frmGlobal.engineData.startingIgnitionAngle = bReader.ReadInt16
                frmGlobal.engineData.startingIgnitionRpm = bReader.ReadUInt16

                ' Five more words, 10 bytes, are dropped before the decel settings.
                I16Data = bReader.ReadUInt16
                I16Data = bReader.ReadUInt16
                I16Data = bReader.ReadUInt16
                I16Data = bReader.ReadUInt16
                I16Data = bReader.ReadUInt16

                frmGlobal.engineData.decelFuelCompRpm = bReader.ReadUInt16
                frmGlobal.engineData.decelFuelCompMinTpsPercent = bReader.ReadUInt16
                frmGlobal.engineData.decelFuelCompRpmDelta = bReader.ReadUInt16

                ' Array lengths come from the arrays already allocated in engineData, so their
                ' sizes in memory define how many values the file must hold at each point.
                For lcIndex = 0 To UBound(frmGlobal.engineData.chargeTimeArray)
                    frmGlobal.engineData.chargeTimeArray(lcIndex) = bReader.ReadUInt16

                Next

                For lcIndex = 0 To UBound(frmGlobal.engineData.batteryFuelCompArray)
                    frmGlobal.engineData.batteryFuelCompArray(lcIndex) = bReader.ReadUInt16
                Next

                ' Nine signed spare words, 18 bytes, are consumed and ignored.
                For listIndex = 0 To 8
                    'Spare Locations'
                    I16SData = bReader.ReadInt16
                Next

                ' Output types and input types are single bytes while output values are Int16, so
                ' the three loops advance by different amounts per element.
                For lcIndex = 0 To UBound(frmGlobal.engineData.digitalOutputType)
                    frmGlobal.engineData.digitalOutputType(lcIndex) = bReader.ReadByte
                Next

                For lcIndex = 0 To UBound(frmGlobal.engineData.digitalOutputValues)
                    frmGlobal.engineData.digitalOutputValues(lcIndex) = bReader.ReadInt16
                Next

                For lcIndex = 0 To UBound(frmGlobal.engineData.digitalInputType)
                    frmGlobal.engineData.digitalInputType(lcIndex) = bReader.ReadByte
                Next


                For lcIndex = 0 To UBound(frmGlobal.engineData.extraArray)
                    frmGlobal.engineData.extraArray(lcIndex) = bReader.ReadByte
                Next


                ' iacEnable, iacPolarity, iacType, iacGainP, iacRpmDeadBand, iacRpmStart,
                ' iacTpsPercent, iacDesiredPositionManual and iacMode are read again in the IAC
                ' block further down, which overwrites these values. The reads here must stay so
                ' that their bytes are consumed.
                frmGlobal.engineData.iacEnable = bReader.ReadByte
                frmGlobal.engineData.iacPolarity = bReader.ReadByte
                frmGlobal.engineData.iacType = bReader.ReadByte
                frmGlobal.engineData.iacGainP = bReader.ReadInt16
                ' One signed word sits between iacGainP and the start position and is dropped.
                I16SData = bReader.ReadInt16
                frmGlobal.engineData.iacDesiredPositionStart = bReader.ReadInt16
                frmGlobal.engineData.iacDesiredPositionPark = bReader.ReadInt16
                frmGlobal.engineData.iacDesiredPositionMin = bReader.ReadInt16
                frmGlobal.engineData.iacDesiredPositionMax = bReader.ReadInt16
                frmGlobal.engineData.iacIdleRpm0 = bReader.ReadInt16
                frmGlobal.engineData.iacIdleRpm1 = bReader.ReadInt16
                frmGlobal.engineData.iacRpmStart = bReader.ReadInt16

                frmGlobal.engineData.iacTpsPercent = bReader.ReadInt16

                frmGlobal.engineData.iacRpmDeadBand = bReader.ReadInt16
                frmGlobal.engineData.everOtherRevOpenTime = bReader.ReadUInt16
                frmGlobal.engineData.everyOtherRevOpenTimeEnable = bReader.ReadByte
                frmGlobal.engineData.peakAndHoldEnable = bReader.ReadByte
                ' The data acquisition save list is spread over three places in the file: entries
                ' 0 to 3 here, 4 to 8 after the PWM block, and 9 to 14 after the output test
                ' flags.
                frmGlobal.engineData.dataAcqSaveList(0) = bReader.ReadByte
                frmGlobal.engineData.dataAcqSaveList(1) = bReader.ReadByte
                frmGlobal.engineData.dataAcqSaveList(2) = bReader.ReadByte
                frmGlobal.engineData.dataAcqSaveList(3) = bReader.ReadByte
                frmGlobal.engineData.iacDesiredPositionManual = bReader.ReadInt16
                frmGlobal.engineData.iacMode = bReader.ReadByte
                frmGlobal.engineData.modelSpecificSetup = bReader.ReadByte
                frmGlobal.engineData.barometerType = bReader.ReadByte
                frmGlobal.engineData.barometerChannel = bReader.ReadByte
                frmGlobal.engineData.barometerLatch = bReader.ReadByte
                frmGlobal.engineData.fuelCompBaroEnable = bReader.ReadByte
                frmGlobal.engineData.ignitionCompBaroEnable = bReader.ReadByte
                ' lambdaEnable is read again a few fields later in the lambda block, and that
                ' second byte is the value kept.
                frmGlobal.engineData.lambdaEnable = bReader.ReadByte

                'Load the baroArray with data
                For lcIndex = 0 To UBound(frmGlobal.engineData.baroFuelCompArray)
                    frmGlobal.engineData.baroFuelCompArray(lcIndex) = bReader.ReadUInt16
                Next

                For lcIndex = 0 To UBound(frmGlobal.engineData.baroIgnCompArray)
                    frmGlobal.engineData.baroIgnCompArray(lcIndex) = bReader.ReadInt16
                Next

                ' The three swapped tables have the same dimensions and row order as the main
                ' tables and are stored for index 0 only.
                For x = 0 To frmGlobal.arrayData.rpmPoints
                    For i = 0 To frmGlobal.arrayData.loadPoints
                        frmGlobal.arrayData.fuelSwapped(x, i) = bReader.ReadUInt16
                    Next
                Next

                For x = 0 To frmGlobal.arrayData.rpmPoints
                    For i = 0 To frmGlobal.arrayData.loadPoints
                        frmGlobal.arrayData.ignitionSwapped(x, i) = bReader.ReadUInt16
                    Next
                Next

                For x = 0 To frmGlobal.arrayData.rpmPoints
                    For i = 0 To frmGlobal.arrayData.loadPoints
                        frmGlobal.arrayData.desiredLambdaSwapped(x, i) = bReader.ReadUInt16
                    Next
                Next
                '******************************************************************************************************'

                frmGlobal.engineData.triggerPolarityType = bReader.ReadByte
                frmGlobal.engineData.triggerPeakType = bReader.ReadByte
                frmGlobal.engineData.syncPolarityType = bReader.ReadByte
                frmGlobal.engineData.syncPeakType = bReader.ReadByte
                frmGlobal.engineData.lambdaSensorType = bReader.ReadByte
                frmGlobal.engineData.lambda1SensorChannel = bReader.ReadByte
                ' Overwrites the lambdaEnable byte read before the baro arrays.
                frmGlobal.engineData.lambdaEnable = bReader.ReadByte
                frmGlobal.engineData.lambdaTransport = bReader.ReadUInt16
                frmGlobal.engineData.lambdaResponse = bReader.ReadUInt16
                frmGlobal.engineData.lambda1Cal_0V = bReader.ReadUInt16
                frmGlobal.engineData.lambda1Cal_5V = bReader.ReadUInt16
                frmGlobal.engineData.lambda1Cal_1_Lambda_Volt = bReader.ReadUInt16
                frmGlobal.engineData.lambdaMaxStfEvents = bReader.ReadUInt16
                frmGlobal.engineData.lambdaMaxStf = bReader.ReadInt16
                frmGlobal.engineData.lambdaMaxLtf = bReader.ReadInt16
                frmGlobal.engineData.lambdaLtfStep = bReader.ReadInt16
                frmGlobal.engineData.lambdaStfStep = bReader.ReadInt16
                frmGlobal.engineData.lambdaDeadband = bReader.ReadInt16
                frmGlobal.engineData.lambdaMaxPosTpsRate = bReader.ReadInt16
                frmGlobal.engineData.lambdaMinTemp = bReader.ReadInt16
                frmGlobal.engineData.floodClearEnable = bReader.ReadByte
                frmGlobal.engineData.lambdaStartupDelay = bReader.ReadUInt16
                frmGlobal.engineData.lambdaStfDeadband = bReader.ReadInt16
                frmGlobal.engineData.primaryRevLimitDeadband = bReader.ReadUInt16
                frmGlobal.engineData.secondaryRevLimitDeadband = bReader.ReadUInt16
                frmGlobal.engineData.dataAcqStartChannel = bReader.ReadByte
                frmGlobal.engineData.dataAcqStartAndOr = bReader.ReadByte
                frmGlobal.engineData.dataAcqStartCondition = bReader.ReadByte
                frmGlobal.engineData.dataAcqUpdateCountMax = bReader.ReadByte

                'Read analog channels.'

                For x = 0 To 7
                    ' There are eight analog channels of 16 bytes each: eight name bytes, then
                    ' four scale bytes and four offset bytes, 128 bytes in all.
                    For i = 0 To 7
                        frmGlobal.engineData.analogChannelName(x).nameArray(i) = bReader.ReadByte
                    Next
                    ' The display string is rebuilt from the raw bytes just read, so nameArray and
                    ' nameString stay in step.
                    frmGlobal.engineData.analogChannelName(x).nameString = frmGlobal.ByteArrayToString(frmGlobal.engineData.analogChannelName(x).nameArray)

                    For i = 0 To 3
                        ' Scale and offset bytes alternate in the file (scale byte 0, offset byte
                        ' 0, scale byte 1 and so on), so both arrays are filled in one loop.
                        frmGlobal.engineData.analogChannelScale(x).calArray(i) = bReader.ReadByte
                        frmGlobal.engineData.analogChannelOffset(x).calArray(i) = bReader.ReadByte
                    Next
                    ' Both floats are derived only after all four of their bytes are in place.
                    frmGlobal.engineData.analogChannelScale(x).calValue = frmGlobal.ByteArrayToSingle(frmGlobal.engineData.analogChannelScale(x).calArray)
                    frmGlobal.engineData.analogChannelOffset(x).calValue = frmGlobal.ByteArrayToSingle(frmGlobal.engineData.analogChannelOffset(x).calArray)
                Next

                'Read frequency channels.'
                frmGlobal.engineData.frequencyChannelEnable = bReader.ReadByte

                ' Four frequency channels follow the enable byte, each with eight name bytes and
                ' four scale bytes, 48 bytes in all. Unlike the analog channels, they have no
                ' offset.
                For x = 0 To 3
                    For i = 0 To 7
                        frmGlobal.engineData.frequencyChannelName(x).nameArray(i) = bReader.ReadByte
                    Next
                    frmGlobal.engineData.frequencyChannelName(x).nameString = frmGlobal.ByteArrayToString(frmGlobal.engineData.frequencyChannelName(x).nameArray)

                    For i = 0 To 3
                        frmGlobal.engineData.frequencyChannelScale(x).calArray(i) = bReader.ReadByte
                    Next
                    frmGlobal.engineData.frequencyChannelScale(x).calValue = frmGlobal.ByteArrayToSingle(frmGlobal.engineData.frequencyChannelScale(x).calArray)
                Next

                'Read system bounds.'
                frmGlobal.engineData.tpsSensorLowerBounds = bReader.ReadInt16
                frmGlobal.engineData.tpsSensorUpperBounds = bReader.ReadInt16
                frmGlobal.engineData.airTempLowerBounds = bReader.ReadInt16
                frmGlobal.engineData.airTempUpperBounds = bReader.ReadInt16
                frmGlobal.engineData.waterTempLowerBounds = bReader.ReadInt16
                frmGlobal.engineData.waterTempUpperBounds = bReader.ReadInt16
                frmGlobal.engineData.mapSensorLowerBounds = bReader.ReadInt16
                frmGlobal.engineData.mapSensorUpperBounds = bReader.ReadInt16
                frmGlobal.engineData.barometerLowerBounds = bReader.ReadInt16
                frmGlobal.engineData.barometerUpperBounds = bReader.ReadInt16

                'Read peak and hold parameters.'

                frmGlobal.engineData.peakAndHoldAdaptiveEnable = bReader.ReadByte

                ' Delay, duty and flyback alternate per index in the order delay(0), duty(0),
                ' flyback(0), delay(1) and so on, so the eight sets take 24 words, or 48 bytes.
                For x = 0 To 7
                    frmGlobal.engineData.peakAndHoldDelay(x) = bReader.ReadUInt16
                    frmGlobal.engineData.peakAndHoldDuty(x) = bReader.ReadUInt16
                    frmGlobal.engineData.peakAndHoldFlyback(x) = bReader.ReadUInt16
                Next

                'Read basic mode'
                frmGlobal.engineData.basicModeEnable = bReader.ReadByte
                frmGlobal.engineData.basicModeRevLimitBump = bReader.ReadByte

                ' Fuel and ignition values alternate for the three basic mode points, 12 bytes in
                ' all.
                For x = 0 To 2
                    frmGlobal.engineData.basicModeFuelArray(x) = bReader.ReadInt16
                    frmGlobal.engineData.basicModeIgnitionArray(x) = bReader.ReadInt16
                Next

                'Read staged injection parameters.'
                frmGlobal.engineData.stagedEnable = bReader.ReadByte
                frmGlobal.engineData.stagedLoadIndex = bReader.ReadByte
                frmGlobal.engineData.stagedRpmIndex = bReader.ReadByte

                ' The boost rev limit type, MAP and deadband are each two unsigned bytes.
                frmGlobal.engineData.boostRevLimitType = bReader.ReadUInt16
                frmGlobal.engineData.boostRevLimitMap = bReader.ReadUInt16
                frmGlobal.engineData.boostRevLimitDeadband = bReader.ReadUInt16

                frmGlobal.engineData.fastInterruptType = bReader.ReadByte


                'Read PWM parameters.'
                I8data = bReader.ReadByte

                ' The byte read just above these two frequency indexes is dropped.
                frmGlobal.engineData.pwmFrequencyIndexA = bReader.ReadByte
                frmGlobal.engineData.pwmFrequencyIndexB = bReader.ReadByte

                ' The index parameter is reused as the PWM loop counter. It is passed ByVal and no
                ' later step tests it, so neither the caller's value nor the section choice made
                ' above is affected.
                For index = 0 To UBound(frmGlobal.engineData.pwm)
                    frmGlobal.engineData.pwm(index).enable = bReader.ReadByte
                    frmGlobal.engineData.pwm(index).xType = bReader.ReadByte
                    frmGlobal.engineData.pwm(index).yType = bReader.ReadByte
                    ' X and Y breakpoints alternate in the file. The count comes from xArray, so
                    ' yArray must be at least as long, or the Catch block ends the load.
                    For x = 0 To UBound(frmGlobal.engineData.pwm(index).xArray)
                        frmGlobal.engineData.pwm(index).xArray(x) = bReader.ReadInt16
                        frmGlobal.engineData.pwm(index).yArray(x) = bReader.ReadInt16
                    Next
                    ' The PWM grid uses one byte per cell and is read with the first dimension
                    ' outer, so all cells of row 0 come first.
                    For x = 0 To UBound(frmGlobal.engineData.pwm(index).array, 1)
                        For i = 0 To UBound(frmGlobal.engineData.pwm(index).array, 2)
                            frmGlobal.engineData.pwm(index).array(x, i) = bReader.ReadByte
                        Next
                    Next
                Next

                'Read Data Acquisition'
                'Data Acq Save pointers'
                frmGlobal.engineData.dataAcqSaveList(4) = bReader.ReadByte
                frmGlobal.engineData.dataAcqSaveList(5) = bReader.ReadByte
                frmGlobal.engineData.dataAcqSaveList(6) = bReader.ReadByte
                frmGlobal.engineData.dataAcqSaveList(7) = bReader.ReadByte
                frmGlobal.engineData.dataAcqSaveList(8) = bReader.ReadByte

                'Read Model information'
                frmGlobal.engineData.engineType = bReader.ReadByte()
                frmGlobal.engineData.modelConfig = bReader.ReadByte()

                'Read in Comp Arrays'

                For compIndex = 0 To UBound(frmGlobal.engineData.comp)
                    ' Each comp record is its load axis, then its temperature axis, then its grid
                    ' of signed words. The records follow one another with no separator.
                    For x = 0 To UBound(frmGlobal.engineData.comp(compIndex).loadArray)
                        frmGlobal.engineData.comp(compIndex).loadArray(x) = bReader.ReadInt16()
                    Next
                    For x = 0 To UBound(frmGlobal.engineData.comp(compIndex).tempArray)
                        frmGlobal.engineData.comp(compIndex).tempArray(x) = bReader.ReadInt16()
                    Next
                    ' Grid rows follow the first dimension, as with the other tables.
                    For x = 0 To UBound(frmGlobal.engineData.comp(compIndex).array, 1)
                        For i = 0 To UBound(frmGlobal.engineData.comp(compIndex).array, 2)
                            frmGlobal.engineData.comp(compIndex).array(x, i) = bReader.ReadInt16()
                        Next
                    Next
                Next

                For lcIndex = 0 To UBound(frmGlobal.engineData.fuelAngleArray)
                    frmGlobal.engineData.fuelAngleArray(lcIndex) = bReader.ReadInt16()
                Next

                ' UIextraS is unsigned and SIextraS is signed; both take two bytes per element.
                For lcIndex = 0 To UBound(frmGlobal.engineData.UIextraS)
                    frmGlobal.engineData.UIextraS(lcIndex) = bReader.ReadUInt16
                Next

                For lcIndex = 0 To UBound(frmGlobal.engineData.SIextraS)
                    frmGlobal.engineData.SIextraS(lcIndex) = bReader.ReadInt16
                Next

                'Continue read data and variable check
                frmGlobal.engineData.user1TempSensorType = bReader.ReadByte
                frmGlobal.engineData.user2TempSensorType = bReader.ReadByte

                ' Four sensors of three UInt16 resistance points each make 24 bytes, read sensor
                ' by sensor.
                For x = 0 To 3
                    For i = 0 To 2
                        frmGlobal.engineData.tempSensorResistance(x, i) = bReader.ReadUInt16
                    Next
                Next

                ' Each of the four analog cuts is a channel byte, a type byte and two signed
                ' points, six bytes per cut and 24 in all.
                For x = 0 To 3
                    frmGlobal.engineData.analogCutChannel(x) = bReader.ReadByte
                    frmGlobal.engineData.analogCutType(x) = bReader.ReadByte
                    For i = 0 To 1
                        frmGlobal.engineData.analogCutPoints(x, i) = bReader.ReadInt16
                    Next
                Next

                frmGlobal.engineData.userTempEnable = bReader.ReadByte
                frmGlobal.engineData.mapSensorUpperCal = bReader.ReadInt16
                frmGlobal.engineData.mapSensorLowerCal = bReader.ReadInt16
                frmGlobal.engineData.barometerUpperCal = bReader.ReadInt16
                frmGlobal.engineData.barometerLowerCal = bReader.ReadInt16
                frmGlobal.engineData.ignitionAngleMax = bReader.ReadInt16
                frmGlobal.engineData.ignitionAngleMin = bReader.ReadInt16
                frmGlobal.engineData.dataAcqStartValue = bReader.ReadInt16
                frmGlobal.engineData.dataAcqStartGreaterLess = bReader.ReadByte
                frmGlobal.engineData.tcType = bReader.ReadByte
                frmGlobal.engineData.tcEnable = bReader.ReadByte

                ' There are four channel bytes but only two entries each for pulses, distance and
                ' averaging.
                frmGlobal.engineData.tcChannel(0) = bReader.ReadByte
                frmGlobal.engineData.tcChannel(1) = bReader.ReadByte
                frmGlobal.engineData.tcChannel(2) = bReader.ReadByte
                frmGlobal.engineData.tcChannel(3) = bReader.ReadByte

                frmGlobal.engineData.tcPulses(0) = bReader.ReadByte
                frmGlobal.engineData.tcPulses(1) = bReader.ReadByte

                frmGlobal.engineData.tcDistance(0) = bReader.ReadUInt16
                frmGlobal.engineData.tcDistance(1) = bReader.ReadUInt16

                frmGlobal.engineData.tcAverageFactor(0) = bReader.ReadByte
                frmGlobal.engineData.tcAverageFactor(1) = bReader.ReadByte

                frmGlobal.engineData.tcDesiredValue = bReader.ReadInt16
                frmGlobal.engineData.tcMaxIgnitionReduction = bReader.ReadInt16
                frmGlobal.engineData.tcMaxIgnitionCutPercent = bReader.ReadInt16
                frmGlobal.engineData.tcGainP = bReader.ReadInt16
                frmGlobal.engineData.tcGainI = bReader.ReadInt16
                frmGlobal.engineData.tcCutGainP = bReader.ReadInt16
                frmGlobal.engineData.tcCutGainI = bReader.ReadInt16

                ' A single byte after the traction control gains is read and dropped.
                I8data = bReader.ReadByte

                ' Eight tooth bytes are followed by eight offset angle bytes. As plain bytes, both
                ' range from 0 to 255.
                frmGlobal.engineData.cylinderTooth(0) = bReader.ReadByte
                frmGlobal.engineData.cylinderTooth(1) = bReader.ReadByte
                frmGlobal.engineData.cylinderTooth(2) = bReader.ReadByte
                frmGlobal.engineData.cylinderTooth(3) = bReader.ReadByte
                frmGlobal.engineData.cylinderTooth(4) = bReader.ReadByte
                frmGlobal.engineData.cylinderTooth(5) = bReader.ReadByte
                frmGlobal.engineData.cylinderTooth(6) = bReader.ReadByte
                frmGlobal.engineData.cylinderTooth(7) = bReader.ReadByte

                frmGlobal.engineData.cylinderOffsetAngle(0) = bReader.ReadByte
                frmGlobal.engineData.cylinderOffsetAngle(1) = bReader.ReadByte
                frmGlobal.engineData.cylinderOffsetAngle(2) = bReader.ReadByte
                frmGlobal.engineData.cylinderOffsetAngle(3) = bReader.ReadByte
                frmGlobal.engineData.cylinderOffsetAngle(4) = bReader.ReadByte
                frmGlobal.engineData.cylinderOffsetAngle(5) = bReader.ReadByte
                frmGlobal.engineData.cylinderOffsetAngle(6) = bReader.ReadByte
                frmGlobal.engineData.cylinderOffsetAngle(7) = bReader.ReadByte

                frmGlobal.engineData.lambda1UpperBounds = bReader.ReadInt16
                frmGlobal.engineData.lambda1LowerBounds = bReader.ReadInt16

                frmGlobal.engineData.syncTooth = bReader.ReadByte
                frmGlobal.engineData.airTempFilterType = bReader.ReadByte
                frmGlobal.engineData.waterTempFilterType = bReader.ReadByte
                frmGlobal.engineData.mapFilterType = bReader.ReadByte
                frmGlobal.engineData.tpsFilterType = bReader.ReadByte
                frmGlobal.engineData.baroFilterType = bReader.ReadByte
                frmGlobal.engineData.lambda1FilterType = bReader.ReadByte

                ' One filter byte per analog channel, in the same order as the eight channels read
                ' above.
                frmGlobal.engineData.analogChannelFilter(0) = bReader.ReadByte
                frmGlobal.engineData.analogChannelFilter(1) = bReader.ReadByte
                frmGlobal.engineData.analogChannelFilter(2) = bReader.ReadByte
                frmGlobal.engineData.analogChannelFilter(3) = bReader.ReadByte
                frmGlobal.engineData.analogChannelFilter(4) = bReader.ReadByte
                frmGlobal.engineData.analogChannelFilter(5) = bReader.ReadByte
                frmGlobal.engineData.analogChannelFilter(6) = bReader.ReadByte
                frmGlobal.engineData.analogChannelFilter(7) = bReader.ReadByte

                'Data Expander as of 12/16/07 '
                'Read in expandInfo array'
                'These location are spares from old data Expander array'
                '*************************************************************'
                frmGlobal.engineData.fuelCompMapEnable = bReader.ReadByte
                frmGlobal.engineData.ignitionCompMapEnable = bReader.ReadByte

                ' Map breakpoints, fuel values and ignition values alternate per point. The count
                ' comes from mapCompMapArray, so the other two arrays must be at least that long.
                For x = 0 To UBound(frmGlobal.engineData.mapCompMapArray)
                    frmGlobal.engineData.mapCompMapArray(x) = bReader.ReadInt16
                    frmGlobal.engineData.mapCompFuelArray(x) = bReader.ReadInt16
                    frmGlobal.engineData.mapCompIgnitionArray(x) = bReader.ReadInt16
                Next

                For lcIndex = 0 To UBound(frmGlobal.engineData.digitalInputFixedAdvance)
                    frmGlobal.engineData.digitalInputFixedAdvance(lcIndex) = bReader.ReadInt16
                Next

                frmGlobal.engineData.lambdaMinRpm = bReader.ReadInt16
                frmGlobal.engineData.lambdaMaxRpm = bReader.ReadInt16
                frmGlobal.engineData.lambdaMinLoad = bReader.ReadInt16
                frmGlobal.engineData.lambdaMaxLoad = bReader.ReadInt16


                '*************************************************************'

                For x = 0 To UBound(frmGlobal.engineData.user)
                    ' Each user record is its enable, type and channel bytes, followed by
                    ' alternating typeArray and channelArray words counted by typeArray.
                    frmGlobal.engineData.user(x).enable = bReader.ReadByte
                    frmGlobal.engineData.user(x).type = bReader.ReadByte
                    frmGlobal.engineData.user(x).channel = bReader.ReadByte
                    For i = 0 To UBound(frmGlobal.engineData.user(x).typeArray)
                        frmGlobal.engineData.user(x).typeArray(i) = bReader.ReadInt16
                        frmGlobal.engineData.user(x).channelArray(i) = bReader.ReadInt16
                    Next
                Next

                '*************************************************************'


                frmGlobal.engineData.smartCoilEnable = bReader.ReadByte
                frmGlobal.engineData.infoLightEnable1 = bReader.ReadByte
                frmGlobal.engineData.infoLightEnable2 = bReader.ReadByte

                frmGlobal.engineData.cylinderCompFuelType = bReader.ReadByte

                'Read in user fuel input and values.'
                For lcIndex = 0 To UBound(frmGlobal.engineData.cylinderCompFuelInputArray)
                    frmGlobal.engineData.cylinderCompFuelInputArray(lcIndex) = bReader.ReadInt16
                Next

                ' The fuel value grid is read with the first dimension outer.
                For x = 0 To UBound(frmGlobal.engineData.cylinderCompFuelValueArray, 1)
                    For i = 0 To UBound(frmGlobal.engineData.cylinderCompFuelValueArray, 2)
                        frmGlobal.engineData.cylinderCompFuelValueArray(x, i) = bReader.ReadInt16
                    Next
                Next

                ' iacRpmBump is read again later in the IAC block, which overwrites these values.
                For lcIndex = 0 To UBound(frmGlobal.engineData.iacRpmBump)
                    frmGlobal.engineData.iacRpmBump(lcIndex) = bReader.ReadInt16
                Next

                frmGlobal.engineData.cylinderCompFuelEnable = bReader.ReadByte


                'Read frequency channels filters.'


                frmGlobal.engineData.frequencyChannelFilter(0) = bReader.ReadByte
                frmGlobal.engineData.frequencyChannelFilter(1) = bReader.ReadByte
                frmGlobal.engineData.frequencyChannelFilter(2) = bReader.ReadByte
                frmGlobal.engineData.frequencyChannelFilter(3) = bReader.ReadByte

                'New IAC Enable Defintions'
                frmGlobal.engineData.iacRpmFilterType = bReader.ReadByte
                frmGlobal.engineData.tcMinTps = bReader.ReadInt16 'In greater then +4279 units (82% on scale)'
                'New TC minimum non-driven speed that would allow for traction control to be active'
                frmGlobal.engineData.tcMinNonDrivenSpeed = bReader.ReadUInt16
                frmGlobal.engineData.tcDesiredArray.xType = bReader.ReadByte
                frmGlobal.engineData.tcDesiredArray.yType = bReader.ReadByte


                ' The traction control grid comes before its X and Y axes here. This is the
                ' reverse of the PWM records, where the axes come first.
                For x = 0 To UBound(frmGlobal.engineData.tcDesiredArray.array, 1)
                    For i = 0 To UBound(frmGlobal.engineData.tcDesiredArray.array, 2)
                        frmGlobal.engineData.tcDesiredArray.array(x, i) = bReader.ReadInt16
                    Next
                Next
                For i = 0 To UBound(frmGlobal.engineData.tcDesiredArray.xArray)
                    frmGlobal.engineData.tcDesiredArray.xArray(i) = bReader.ReadInt16
                Next
                For i = 0 To UBound(frmGlobal.engineData.tcDesiredArray.yArray)
                    frmGlobal.engineData.tcDesiredArray.yArray(i) = bReader.ReadInt16
                Next

                ' 84 bytes (0 To 83) are skipped to reach the digital input names.
                For byteCounter = 0 To 83
                    I8data = bReader.ReadByte
                Next

                ' Name lengths come from each nameArray, and each string is rebuilt right after
                ' its bytes are read.
                For tempCounter = 0 To UBound(frmGlobal.engineData.digitalInputName)
                    For i = 0 To UBound(frmGlobal.engineData.digitalInputName(tempCounter).nameArray)
                        frmGlobal.engineData.digitalInputName(tempCounter).nameArray(i) = bReader.ReadByte
                    Next
                    frmGlobal.engineData.digitalInputName(tempCounter).nameString = frmGlobal.ByteArrayToString(frmGlobal.engineData.digitalInputName(tempCounter).nameArray)
                Next

                For tempCounter = 0 To UBound(frmGlobal.engineData.digitalOutputName)
                    For i = 0 To UBound(frmGlobal.engineData.digitalOutputName(tempCounter).nameArray)
                        frmGlobal.engineData.digitalOutputName(tempCounter).nameArray(i) = bReader.ReadByte
                    Next
                    frmGlobal.engineData.digitalOutputName(tempCounter).nameString = frmGlobal.ByteArrayToString(frmGlobal.engineData.digitalOutputName(tempCounter).nameArray)
                Next

                frmGlobal.engineData.lambdaDisplayType = bReader.ReadByte

                ' Both ratios are unsigned words.
                frmGlobal.engineData.lambdaPrimaryStochRatio = bReader.ReadUInt16
                frmGlobal.engineData.lambdaSecondaryStochRatio = bReader.ReadUInt16

                frmGlobal.engineData.digitalInputDirection = bReader.ReadByte


                ' These two are read again in the later IAC block, there in the order start time
                ' then update rate, and those later values are the ones kept.
                frmGlobal.engineData.iacUpdateRate = bReader.ReadUInt16
                frmGlobal.engineData.iacStartTime = bReader.ReadUInt16

                'Add Filters for tcChannel() and Filter settings'
                frmGlobal.engineData.tcFilterType(0) = bReader.ReadByte
                ' One filter byte for each of the four traction control channels.
                frmGlobal.engineData.tcFilterType(1) = bReader.ReadByte
                frmGlobal.engineData.tcFilterType(2) = bReader.ReadByte
                frmGlobal.engineData.tcFilterType(3) = bReader.ReadByte

                'Add dIO Test Flag Light Values for Configurator'
                For byteCounter = 0 To 9
                    ' Ten test flag bytes, one for each index from 0 to 9.
                    frmGlobal.engineData.digitalOutputTestLightFlag(byteCounter) = bReader.ReadByte
                Next

                ' One word ahead of save list entries 9 to 14 is read and dropped.
                I16Data = bReader.ReadUInt16
                frmGlobal.engineData.dataAcqSaveList(9) = bReader.ReadByte
                frmGlobal.engineData.dataAcqSaveList(10) = bReader.ReadByte
                frmGlobal.engineData.dataAcqSaveList(11) = bReader.ReadByte
                frmGlobal.engineData.dataAcqSaveList(12) = bReader.ReadByte
                frmGlobal.engineData.dataAcqSaveList(13) = bReader.ReadByte
                frmGlobal.engineData.dataAcqSaveList(14) = bReader.ReadByte
                ' 229 bytes (0 To 228) are skipped before the data expander mode byte.
                For byteCounter = 0 To 228
                    I8data = bReader.ReadByte
                Next


                ' After the mode byte, each data expander record is its name bytes, then its
                ' offset bytes, then its scale bytes, each group in full. This differs from the
                ' analog channels, where scale and offset bytes alternate.
                frmGlobal.engineData.dataExpanderMode = bReader.ReadByte
                For tempCounter = 0 To UBound(frmGlobal.dataExpander)
                    For x = 0 To UBound(frmGlobal.dataExpander(tempCounter).nameArray)
                        frmGlobal.dataExpander(tempCounter).nameArray(x) = bReader.ReadByte

                    Next
                    For x = 0 To UBound(frmGlobal.dataExpander(tempCounter).offsetArray)
                        frmGlobal.dataExpander(tempCounter).offsetArray(x) = bReader.ReadByte
                    Next
                    For x = 0 To UBound(frmGlobal.dataExpander(tempCounter).scaleArray)
                        frmGlobal.dataExpander(tempCounter).scaleArray(x) = bReader.ReadByte
                    Next
                    ' The string and both floats are derived only after the whole record has been
                    ' read.
                    frmGlobal.dataExpander(tempCounter).nameString = frmGlobal.ByteArrayToString(frmGlobal.dataExpander(tempCounter).nameArray)
                    frmGlobal.dataExpander(tempCounter).offsetValue = frmGlobal.ByteArrayToSingle(frmGlobal.dataExpander(tempCounter).offsetArray)
                    frmGlobal.dataExpander(tempCounter).scaleValue = frmGlobal.ByteArrayToSingle(frmGlobal.dataExpander(tempCounter).scaleArray)
                Next


                ' This IAC block overwrites the IAC fields read earlier in the section. iacGainI,
                ' iacGainD, iacMaxRpm, iacMaxLoad, the min and max positions, and the step rate,
                ' power, load and temp types are read only here.
                frmGlobal.engineData.iacEnable = bReader.ReadByte
                frmGlobal.engineData.iacPolarity = bReader.ReadByte
                frmGlobal.engineData.iacType = bReader.ReadByte
                frmGlobal.engineData.iacGainP = bReader.ReadInt16
                frmGlobal.engineData.iacGainI = bReader.ReadInt16
                frmGlobal.engineData.iacGainD = bReader.ReadInt16
                frmGlobal.engineData.iacRpmDeadBand = bReader.ReadInt16
                frmGlobal.engineData.iacMaxRpm = bReader.ReadInt16
                frmGlobal.engineData.iacMaxLoad = bReader.ReadInt16
                frmGlobal.engineData.iacRpmStart = bReader.ReadInt16
                frmGlobal.engineData.iacMinPosition = bReader.ReadInt16
                frmGlobal.engineData.iacMaxPosition = bReader.ReadInt16
                frmGlobal.engineData.iacStepRateType = bReader.ReadByte
                frmGlobal.engineData.iacPowerLevelType = bReader.ReadByte
                ' iacRpmFilterType was also read before tcMinTps; this later byte is the one kept.
                frmGlobal.engineData.iacRpmFilterType = bReader.ReadByte
                frmGlobal.engineData.iacLoadType = bReader.ReadByte
                frmGlobal.engineData.iacTempType = bReader.ReadByte
                frmGlobal.engineData.iacTpsPercent = bReader.ReadInt16
                frmGlobal.engineData.iacStartTime = bReader.ReadUInt16
                frmGlobal.engineData.iacUpdateRate = bReader.ReadUInt16
                frmGlobal.engineData.iacDesiredPositionManual = bReader.ReadInt16
                frmGlobal.engineData.iacMode = bReader.ReadByte
                frmGlobal.engineData.iacIgnCompEnable = bReader.ReadByte


                For lcIndex = 0 To UBound(frmGlobal.engineData.iacLoadArray)
                    frmGlobal.engineData.iacLoadArray(lcIndex) = bReader.ReadInt16
                Next

                For lcIndex = 0 To UBound(frmGlobal.engineData.iacTempArray)
                    frmGlobal.engineData.iacTempArray(lcIndex) = bReader.ReadInt16
                Next

                ' The park grid uses one byte per cell and is read with the first dimension outer.
                For x = 0 To UBound(frmGlobal.engineData.iacParkArray, 1)
                    For i = 0 To UBound(frmGlobal.engineData.iacParkArray, 2)
                        frmGlobal.engineData.iacParkArray(x, i) = bReader.ReadByte
                    Next
                Next

                For lcIndex = 0 To UBound(frmGlobal.engineData.iacTargetRpmArray)
                    frmGlobal.engineData.iacTargetRpmArray(lcIndex) = bReader.ReadInt16
                Next

                ' Start and target positions are single bytes, unlike the word arrays around them.
                For lcIndex = 0 To UBound(frmGlobal.engineData.iacStartPositionArray)
                    frmGlobal.engineData.iacStartPositionArray(lcIndex) = bReader.ReadByte
                Next

                For lcIndex = 0 To UBound(frmGlobal.engineData.iacTargetPositionArray)
                    frmGlobal.engineData.iacTargetPositionArray(lcIndex) = bReader.ReadByte
                Next

                For lcIndex = 0 To UBound(frmGlobal.engineData.iacIgnCompArray)
                    frmGlobal.engineData.iacIgnCompArray(lcIndex) = bReader.ReadInt16
                Next

                For lcIndex = 0 To UBound(frmGlobal.engineData.iacIgnTargetErrorArray)
                    frmGlobal.engineData.iacIgnTargetErrorArray(lcIndex) = bReader.ReadInt16
                Next

                ' This second read of iacRpmBump is the one kept.
                For lcIndex = 0 To UBound(frmGlobal.engineData.iacRpmBump)
                    frmGlobal.engineData.iacRpmBump(lcIndex) = bReader.ReadInt16
                Next

                ' fuelCompStartingEnable and startingFuelRpm replace the values read early in the
                ' block, and the two words after them are dropped.
                frmGlobal.engineData.fuelCompStartingEnable = bReader.ReadByte
                frmGlobal.engineData.startingFuelRpm = bReader.ReadUInt16
                I16Data = bReader.ReadUInt16
                I16Data = bReader.ReadUInt16
                frmGlobal.engineData.startingFuelTempType = bReader.ReadByte


                For lcIndex = 0 To UBound(frmGlobal.engineData.startingFuelTempArray)
                    frmGlobal.engineData.startingFuelTempArray(lcIndex) = bReader.ReadInt16
                Next


                ' Rows follow the first dimension; the other starting fuel arrays are
                ' one-dimensional.
                For lcIndex = 0 To UBound(frmGlobal.engineData.startingFuelBeforeArray, 1)
                    For i = 0 To UBound(frmGlobal.engineData.startingFuelBeforeArray, 2)
                        frmGlobal.engineData.startingFuelBeforeArray(lcIndex, i) = bReader.ReadInt16
                    Next
                Next

                For lcIndex = 0 To UBound(frmGlobal.engineData.startingFuelAfterArray)
                    frmGlobal.engineData.startingFuelAfterArray(lcIndex) = bReader.ReadInt16
                Next

                For lcIndex = 0 To UBound(frmGlobal.engineData.startingFuelDelayArray)
                    frmGlobal.engineData.startingFuelDelayArray(lcIndex) = bReader.ReadInt16
                Next

                For lcIndex = 0 To UBound(frmGlobal.engineData.startingFuelDecayArray)
                    frmGlobal.engineData.startingFuelDecayArray(lcIndex) = bReader.ReadInt16
                Next

                For lcIndex = 0 To UBound(frmGlobal.engineData.startingFuelTimeArray)
                    frmGlobal.engineData.startingFuelTimeArray(lcIndex) = bReader.ReadUInt16
                Next

                frmGlobal.engineData.ignitionCompStartingEnable = bReader.ReadByte

                ' The RPM comes before the angle here, the reverse of the earlier pair, so each
                ' read must stay in its own position. These values overwrite the earlier ones.
                frmGlobal.engineData.startingIgnitionRpm = bReader.ReadUInt16
                frmGlobal.engineData.startingIgnitionAngle = bReader.ReadInt16

                frmGlobal.engineData.accelType = bReader.ReadByte
                frmGlobal.engineData.accelTempType = bReader.ReadByte

                ' Ten accel arrays alternate per index, 20 bytes per step, counted by
                ' accelBaseArray. Every other accel array must be at least that long.
                For lcIndex = 0 To UBound(frmGlobal.engineData.accelBaseArray)
                    frmGlobal.engineData.accelBaseArray(lcIndex) = bReader.ReadInt16
                    frmGlobal.engineData.accelRateArray(lcIndex) = bReader.ReadInt16
                    frmGlobal.engineData.accelTimeArray(lcIndex) = bReader.ReadInt16
                    frmGlobal.engineData.accelTimeRpmArray(lcIndex) = bReader.ReadInt16
                    frmGlobal.engineData.accelLoadArray(lcIndex) = bReader.ReadInt16
                    frmGlobal.engineData.accelLoadCompArray(lcIndex) = bReader.ReadInt16
                    frmGlobal.engineData.accelRpmArray(lcIndex) = bReader.ReadInt16
                    frmGlobal.engineData.accelRpmCompArray(lcIndex) = bReader.ReadInt16
                    frmGlobal.engineData.accelTempArray(lcIndex) = bReader.ReadInt16
                    frmGlobal.engineData.accelTempCompArray(lcIndex) = bReader.ReadInt16
                Next

                frmGlobal.engineData.triggerFilterType = bReader.ReadByte
                frmGlobal.engineData.cylinderCompIgnitionType = bReader.ReadByte
                frmGlobal.engineData.cylinderCompIgnitionEnable = bReader.ReadByte
                For lcIndex = 0 To UBound(frmGlobal.engineData.cylinderCompIgnitionInputArray)
                    frmGlobal.engineData.cylinderCompIgnitionInputArray(lcIndex) = bReader.ReadInt16
                Next

                ' Value rows follow the first dimension, matching the fuel version read earlier.
                For x = 0 To UBound(frmGlobal.engineData.cylinderCompIgnitionValueArray, 1)
                    For i = 0 To UBound(frmGlobal.engineData.cylinderCompIgnitionValueArray, 2)
                        frmGlobal.engineData.cylinderCompIgnitionValueArray(x, i) = bReader.ReadInt16
                    Next
                Next

                frmGlobal.engineData.missingToothSensitivityType = bReader.ReadByte

                For lcIndex = 0 To UBound(frmGlobal.engineData.startingFuelPrimingPulseArray)
                    frmGlobal.engineData.startingFuelPrimingPulseArray(lcIndex) = bReader.ReadUInt16
                Next

                frmGlobal.engineData.accelDecelTimePercent = bReader.ReadByte()
                frmGlobal.engineData.lambda2SensorChannel = bReader.ReadByte
                frmGlobal.engineData.lambda2Cal_0V = bReader.ReadUInt16
                frmGlobal.engineData.lambda2Cal_5V = bReader.ReadUInt16
                frmGlobal.engineData.lambda2Cal_1_Lambda_Volt = bReader.ReadUInt16
                frmGlobal.engineData.lambda2UpperBounds = bReader.ReadInt16
                frmGlobal.engineData.lambda2LowerBounds = bReader.ReadInt16
                frmGlobal.engineData.lambda2InjectorMapping = bReader.ReadByte
                frmGlobal.engineData.lambda2FilterType = bReader.ReadByte

                frmGlobal.engineData.mafLowerBounds = bReader.ReadUInt16 'Lower Bounds example 500 =>0.5 Volts
                frmGlobal.engineData.mafUpperBounds = bReader.ReadUInt16 'Upper Bounds example 4500 =>4.5 Volts
                frmGlobal.engineData.mafSensorChannel = bReader.ReadByte 'first four bits represent which channel maf sensor is attached too.
                'mafSensorType: 0 for Voltage, 1 for Hz
                frmGlobal.engineData.mafSensorType = bReader.ReadByte
                frmGlobal.engineData.mafFilterType = bReader.ReadByte

                ' Sixteen voltages are stored together, then the sixteen flows. Point n pairs
                ' mafSensorVoltageCal(n) with mafSensorGramsPerSecCal(n), even though they are 32
                ' bytes apart in the file.
                For i = 0 To 15
                    frmGlobal.engineData.mafSensorVoltageCal(i) = bReader.ReadInt16 ' 16 points of input voltage
                Next
                For i = 0 To 15
                    ' 16 matching g/sec values
                    frmGlobal.engineData.mafSensorGramsPerSecCal(i) = bReader.ReadInt16
                Next


                frmGlobal.engineData.canBusRate = bReader.ReadByte 'gives can bus output sampling rate; 0=500 k/bs, 1 = 1 M/bs
                frmGlobal.engineData.canBusChannelList(0) = bReader.ReadByte 'user can select from list of channels to broadcast on can bus
                frmGlobal.engineData.canBusChannelList(1) = bReader.ReadByte 'user can select from list of channels to broadcast on can bus


                frmGlobal.engineData.lcEnable = bReader.ReadByte() 'launch control enable flag
                frmGlobal.engineData.lcType = bReader.ReadByte() 'type, 0=time, 1=rpm, not used in V1.9
                frmGlobal.engineData.lcArmChannel = bReader.ReadByte()
                frmGlobal.engineData.lcArmInvertFlag = bReader.ReadByte() 'arm high or low
                frmGlobal.engineData.lcStartChannel = bReader.ReadByte()
                frmGlobal.engineData.lcStartInvertFlag = bReader.ReadByte() 'start high or low
                frmGlobal.engineData.lcRevLimitRpmDeadBand = bReader.ReadInt16()


                For i = 0 To 7 'time values original plan, not currently used
                    frmGlobal.engineData.lcTimeArray(i) = bReader.ReadInt16()
                Next

                For i = 0 To 7 'RPM values original plan, not currently used
                    frmGlobal.engineData.lcRevLimitRpmArray(i) = bReader.ReadInt16()
                Next

                'new IAC phase. Convert to new control method. This lets the completely new program switch off and on immediately. 
                'Park should happen during cranking and start to  make sure an accurate move. 
                'Idle should take over as soon as rpm goes beyond revlimit, or maybe immediately. This will need testing
                frmGlobal.engineData.iacControlTime = bReader.ReadByte

                I8data = bReader.ReadByte() 'spare
                'uav or universal air valve, used to replace ISA
                frmGlobal.engineData.uavEnable = bReader.ReadByte() 'turns of or on uav
                frmGlobal.engineData.uavFuelFlowRate = bReader.ReadUInt16() 'fuel flow rate of all injectors in cubic inches per min at 43.5 psid
                frmGlobal.engineData.uavFuelPressureRefFlag = bReader.ReadByte() 'type of fuelpressure sensor used, galay, bosch, or delphi, or new delphi. 
                frmGlobal.engineData.uavFuelResetPort = bReader.ReadByte() 'it is either fuel switch, wot switch, or none
                frmGlobal.engineData.uavFuelCorrectionMaxFactor = bReader.ReadUInt16()
                ' This byte is read and dropped before the two spare words.
                I8data = bReader.ReadByte()
                I16SData = bReader.ReadInt16() 'spare
                I16SData = bReader.ReadInt16() 'spare, actually goes to 8 bytes total

                'Spares for now, add stuff above, make sure to readjust index acordingly
                For i = 0 To 241
                    ' 242 bytes (0 To 241). A two-byte field added above needs this upper bound
                    ' lowered by two, for example to 239, so the trailer stays at the same offset.
                    I8data = bReader.ReadByte()
                Next

                ' The trailer is two bytes, 0x55 then 0xAA, read in that order.
                I8data = bReader.ReadByte
                I8data2 = bReader.ReadByte

                ' Both bytes must match in order: 55 AA gives True, while AA 55 or any other pair
                ' gives False. The values loaded above are kept either way.
                If (I8data = &H55) And (I8data2 = &HAA) Then
                    variableCheck = True
                    'Good File Update the GUI
                Else
                    variableCheck = False
                End If

                ' Runs only for index 0, whether or not the trailer matched.
                Call frmEthernet.decodeExtraArray()

            End If

        Catch s As Exception
            ' Any exception from a read lands here, such as end of stream on a short file or an
            ' index past an array bound. Fields assigned before the failure keep their new values;
            ' nothing is restored.
            fileErrorString = "An error has occured while reading your file." & vbCrLf & _
                "Please resave the file and try to load it again."

            frmMain.myMsgBox(fileErrorString, myMsgBoxType.Critical)
            variableCheck = False

        End Try

        ' True only when every read succeeded and, for index 0, the trailer matched.
        Return (variableCheck)

    End Function

End Module
