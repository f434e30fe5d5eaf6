' Exchanges configuration and test commands with an engine controller over UDP, using module-level
' state shared with the rest of the program: the ecuOnline flag, the sending and receiving
' UdpClient objects, myIpEndPoint, and the engineData and arrayData records. ReadOtherTwo sends a
' request and unpacks a fixed 700-byte reply field by field into engineData and arrayData. The
' write functions work the other way, packing shared values into a packet and judging the reply
' with CheckForOK. Every packet begins with the bytes 80 and 69, then a command code, then 124.
' When ecuOnline is False nothing is sent; ReadOtherTwo and StopEngine then return False, while
' WriteDiagnosticOutputs, testInjectors and WriteCompArrays return True.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Net.Sockets
Imports System.Drawing.Printing
Imports System.Net
Imports Microsoft.Win32
Partial Module frmEthernet

''' <summary>
''' Requests one configuration block and decodes it in place. It returns True only when a reply of
''' exactly 700 bytes arrived and was fully unpacked, and False on no reply, on a reply of any other
''' length, or when offline. Two-byte fields are read high byte first, so bytes 1 and 44 give
''' 1*256+44 = 300; signed fields pass the same two bytes, high then low, to SignedIntConversion.
''' Offsets of later fields depend on the sizes of the engineData and arrayData arrays, so the reply
''' layout and those array bounds must agree.
''' </summary>
Public Function ReadOtherTwo() As Boolean
        Dim i As Integer
        Dim i2 As Integer
        Dim eParam As Short
        Dim command() As Byte
        Dim returnMessageLength As Integer
        Dim returnMessage() As Byte
        ' Single-byte array substituted for the reply when Receive throws, so later code still has
        ' a non-Nothing array to measure.
        Dim dummy(0) As Byte
        Dim index As Integer
        Dim status As Boolean

        ' Upper bounds taken from UBound or from point counts; each loop below runs from 0 to its
        ' bound inclusive, so an array with UBound 15 consumes 16 entries.
        Dim chargeTimeIndexMax As Integer
        Dim digitalOutputTypeMax As Integer
        Dim digitalOutputValuesMax As Integer
        Dim loadArrayIndexMax As Integer
        Dim rpmArrayIndexMax As Integer
        Dim compArrayMax As Integer
        Dim compArrayMaxMapIndex As Integer
        Dim compArrayMaxFuelIndex As Integer
        Dim compArrayMaxIgnitionIndex As Integer
        Dim first10Max As Integer
        Dim cylinderCompFuelInputMax As Integer
        Dim cylinderCompFuelValueMaxRows As Integer
        Dim cylinderCompFuelValueMaxColumns As Integer

        ' Five-byte request: the P and E bytes, command code 9, the byte 124 and a zero.
        ReDim command(4)

        status = False

        command(0) = 80 'P
        command(1) = 69 'E
        command(2) = 9
        command(3) = 124
        command(4) = 0
        If ecuOnline = True Then
            ' The request goes out directly on sendingUdpClient, and the reply wait uses whatever
            ' ReceiveTimeout the receiving client currently has, since this function does not set
            ' one.
            sendingUdpClient.Send(command, command.Length)
            Try
                ' Any exception from Receive, including a timeout, is swallowed here and replaced
                ' by the one-byte dummy, which then fails the length check below, so the function
                ' returns False with engineData untouched.
                returnMessage = receivingUdpClient.Receive(myIpEndPoint)
            Catch
                returnMessage = dummy
            End Try

            ' Decoding starts at offset 5; bytes 0 to 4 of the reply are not read.
            index = 5


            returnMessageLength = returnMessage.Length

            ' This length check is the only validation of the reply; every fixed offset below
            ' assumes all 700 bytes are present, so a reply of another size leaves engineData and
            ' arrayData unchanged.
            If (returnMessageLength = 700) Then
                chargeTimeIndexMax = UBound(engineData.chargeTimeArray)
                For i = 0 To chargeTimeIndexMax
                    ' Unsigned high-then-low pair; each element consumes two bytes and index moves
                    ' past them.
                    engineData.chargeTimeArray(i) = returnMessage(index) * 256 + returnMessage(index + 1)
                    index = index + 2
                Next i

                digitalOutputTypeMax = UBound(engineData.digitalOutputType)
                For i = 0 To digitalOutputTypeMax
                    ' One byte per entry, so this table advances index by one per element.
                    engineData.digitalOutputType(i) = returnMessage(index)
                    index = index + 1
                Next i

                digitalOutputValuesMax = UBound(engineData.digitalOutputValues)
                For i = 0 To digitalOutputValuesMax
                    engineData.digitalOutputValues(i) = SignedIntConversion(returnMessage(index), returnMessage(index + 1))
                    index = index + 2
                Next i

                loadArrayIndexMax = UBound(arrayData.loadArray)
                For i = 0 To loadArrayIndexMax
                    arrayData.loadArray(i) = returnMessage(index) * 256 + returnMessage(index + 1)
                    index = index + 2
                Next i

                rpmArrayIndexMax = UBound(arrayData.rpmArray)
                For i = 0 To rpmArrayIndexMax
                    arrayData.rpmArray(i) = returnMessage(index) * 256 + returnMessage(index + 1)
                    index = index + 2
                Next i

                ' Reads start at index+1, so the byte at index itself, right after the rpm table,
                ' is not used.
                engineData.dataAcqSaveList(0) = returnMessage(index + 1)
                engineData.dataAcqSaveList(1) = returnMessage(index + 2)
                engineData.dataAcqSaveList(2) = returnMessage(index + 3)
                engineData.dataAcqSaveList(3) = returnMessage(index + 4)
                engineData.barometerType = returnMessage(index + 5)
                engineData.barometerChannel = returnMessage(index + 6)
                engineData.barometerLatch = returnMessage(index + 7)
                engineData.fuelCompBaroEnable = returnMessage(index + 8)
                engineData.ignitionCompBaroEnable = returnMessage(index + 9)

                ' From here i stops being a loop counter and becomes the byte cursor, because the
                ' two barometer compensation tables take their lengths from baroFuelCompPoints and
                ' baroIgnCompPoints rather than from fixed sizes; with 8 points a table holds 9
                ' entries, 18 bytes.
                i = index + 10
                compArrayMax = engineData.baroFuelCompPoints
                For i2 = 0 To compArrayMax
                    ' Fuel compensation values are unsigned while the ignition values below go
                    ' through SignedIntConversion, the same split WriteCompArrays makes with the
                    ' UI and SI byte helpers.
                    engineData.baroFuelCompArray(i2) = returnMessage(i) * 256 + returnMessage(i + 1)
                    i = i + 2
                Next i2

                compArrayMax = engineData.baroIgnCompPoints
                For i2 = 0 To compArrayMax
                    engineData.baroIgnCompArray(i2) = SignedIntConversion(returnMessage(i), returnMessage(i + 1))
                    i = i + 2
                Next i2

                ' The cursor is handed back to index so the following fixed block is addressed
                ' relative to the end of the variable-length tables; again the byte at index+0 is
                ' skipped.
                index = i

                engineData.lambdaSensorType = returnMessage(index + 1)
                engineData.lambda1SensorChannel = returnMessage(index + 2)
                engineData.lambdaEnable = returnMessage(index + 3)
                engineData.fastInterruptDelayTimeIndex = returnMessage(index + 4)
                engineData.fastInterruptCutTimeIndex = returnMessage(index + 5)
                engineData.lambdaResponse = returnMessage(index + 6) * 256 + returnMessage(index + 7)
                engineData.lambda1Cal_0V = returnMessage(index + 8) * 256 + returnMessage(index + 9)
                engineData.lambda1Cal_5V = returnMessage(index + 10) * 256 + returnMessage(index + 11)
                engineData.lambda1Cal_1_Lambda_Volt = returnMessage(index + 12) * 256 + returnMessage(index + 13)
                engineData.lambdaMaxStf = SignedIntConversion(returnMessage(index + 14), returnMessage(index + 15))
                engineData.lambdaMaxLtf = SignedIntConversion(returnMessage(index + 16), returnMessage(index + 17))
                engineData.lambdaMaxStfEvents = returnMessage(index + 18) * 256 + returnMessage(index + 19)
                engineData.lambdaLtfStep = SignedIntConversion(returnMessage(index + 20), returnMessage(index + 21))
                engineData.lambdaStfStep = SignedIntConversion(returnMessage(index + 22), returnMessage(index + 23))
                engineData.lambdaDeadband = SignedIntConversion(returnMessage(index + 24), returnMessage(index + 25))
                engineData.lambdaMaxPosTpsRate = SignedIntConversion(returnMessage(index + 26), returnMessage(index + 27))
                engineData.lambdaMinTemp = SignedIntConversion(returnMessage(index + 28), returnMessage(index + 29))
                engineData.lambdaMinLtfTemp = SignedIntConversion(returnMessage(index + 30), returnMessage(index + 31))
                'Note there is a hole here
                engineData.lambdaStfGain = returnMessage(index + 32)
                engineData.lambdaStartupDelay = returnMessage(index + 34) * 256 + returnMessage(index + 35)
                engineData.lambdaStfDeadband = SignedIntConversion(returnMessage(index + 36), returnMessage(index + 37))
                engineData.triggerPolarityType = returnMessage(index + 38)
                engineData.triggerPeakType = returnMessage(index + 39)
                engineData.syncPolarityType = returnMessage(index + 40)
                engineData.syncPeakType = returnMessage(index + 41)
                engineData.floodClearEnable = returnMessage(index + 42)
                engineData.primaryRevLimitDeadband = returnMessage(index + 43) * 256 + returnMessage(index + 44)
                engineData.secondaryRevLimitDeadband = returnMessage(index + 45) * 256 + returnMessage(index + 46)
                engineData.dataAcqStartChannel = returnMessage(index + 47)
                engineData.dataAcqStartAndOr = returnMessage(index + 48)
                engineData.dataAcqStartCondition = returnMessage(index + 49)
                engineData.airTempLowerBounds = SignedIntConversion(returnMessage(index + 50), returnMessage(index + 51))
                engineData.airTempUpperBounds = SignedIntConversion(returnMessage(index + 52), returnMessage(index + 53))
                engineData.waterTempLowerBounds = SignedIntConversion(returnMessage(index + 54), returnMessage(index + 55))
                engineData.waterTempUpperBounds = SignedIntConversion(returnMessage(index + 56), returnMessage(index + 57))
                engineData.tpsSensorLowerBounds = SignedIntConversion(returnMessage(index + 58), returnMessage(index + 59))
                engineData.tpsSensorUpperBounds = SignedIntConversion(returnMessage(index + 60), returnMessage(index + 61))
                engineData.mapSensorLowerBounds = SignedIntConversion(returnMessage(index + 62), returnMessage(index + 63))
                engineData.mapSensorUpperBounds = SignedIntConversion(returnMessage(index + 64), returnMessage(index + 65))
                engineData.barometerLowerBounds = SignedIntConversion(returnMessage(index + 66), returnMessage(index + 67))
                engineData.barometerUpperBounds = SignedIntConversion(returnMessage(index + 68), returnMessage(index + 69))
                engineData.lambda1LowerBounds = SignedIntConversion(returnMessage(index + 70), returnMessage(index + 71))
                engineData.lambda1UpperBounds = SignedIntConversion(returnMessage(index + 72), returnMessage(index + 73))
                engineData.dataAcqSaveList(4) = returnMessage(index + 74)
                engineData.dataAcqSaveList(5) = returnMessage(index + 75)
                engineData.dataAcqSaveList(6) = returnMessage(index + 76)
                engineData.dataAcqSaveList(7) = returnMessage(index + 77)
                engineData.dataAcqUpdateCountMax = returnMessage(index + 78)
                engineData.stagedEnable = returnMessage(index + 79)
                engineData.stagedLoadIndex = returnMessage(index + 80)
                engineData.stagedRpmIndex = returnMessage(index + 81)
                engineData.barometerRefToManifoldFlag = returnMessage(index + 82)
                engineData.boostRevLimitType = returnMessage(index + 83)
                engineData.boostRevLimitMap = returnMessage(index + 84) * 256 + returnMessage(index + 85)
                engineData.boostRevLimitDeadband = returnMessage(index + 86) * 256 + returnMessage(index + 87)
                engineData.fastInterruptType = returnMessage(index + 88)
                ' index + 89 is empty
                engineData.digitalInputDirection = returnMessage(index + 90)
                engineData.pwmFrequencyIndexA = returnMessage(index + 91)
                engineData.pwmFrequencyIndexB = returnMessage(index + 92)
                engineData.engineType = returnMessage(index + 93)
                engineData.dataAcqSaveList(8) = returnMessage(index + 94)
                engineData.modelConfig = returnMessage(index + 95)

                ' i2 is reused as a byte offset relative to index: four sensors times three values
                ' times two bytes occupy offsets 96 through 119, which is why the next fixed field
                ' sits at index+120.
                i2 = 96
                For i = 0 To 3
                    For eParam = 0 To 2
                        engineData.tempSensorResistance(i, eParam) = returnMessage(index + i2) * 256 + returnMessage(index + i2 + 1)
                        i2 = i2 + 2
                    Next eParam
                Next i

                engineData.user1TempSensorType = returnMessage(index + 120)
                engineData.user2TempSensorType = returnMessage(index + 121)
                engineData.userTempEnable = returnMessage(index + 122)

                ' compArrayMax is reused here as a running offset rather than a bound: four groups
                ' of six bytes start at 123, 129, 135 and 141 and end at 146, and offsets 147 to
                ' 149 are not read before the fields at 150.
                compArrayMax = 123
                For eParam = 0 To 3
                    engineData.analogCutType(eParam) = returnMessage(index + compArrayMax)
                    engineData.analogCutChannel(eParam) = returnMessage(index + compArrayMax + 1)
                    engineData.analogCutPoints(eParam, 0) = SignedIntConversion(returnMessage(index + compArrayMax + 2), returnMessage(index + compArrayMax + 3))
                    engineData.analogCutPoints(eParam, 1) = SignedIntConversion(returnMessage(index + compArrayMax + 4), returnMessage(index + compArrayMax + 5))
                    compArrayMax = compArrayMax + 6
                Next eParam

                engineData.dataAcqSaveList(9) = returnMessage(index + 150)
                engineData.dataAcqSaveList(10) = returnMessage(index + 151)
                engineData.dataAcqSaveList(11) = returnMessage(index + 152)
                engineData.mapSensorUpperCal = SignedIntConversion(returnMessage(index + 153), returnMessage(index + 154))
                engineData.mapSensorLowerCal = SignedIntConversion(returnMessage(index + 155), returnMessage(index + 156))
                engineData.barometerUpperCal = SignedIntConversion(returnMessage(index + 157), returnMessage(index + 158))
                engineData.barometerLowerCal = SignedIntConversion(returnMessage(index + 159), returnMessage(index + 160))
                engineData.tcEnable = returnMessage(index + 161)
                engineData.tcType = returnMessage(index + 162)
                engineData.tcChannel(0) = returnMessage(index + 163)
                engineData.tcChannel(1) = returnMessage(index + 164)
                engineData.tcChannel(2) = returnMessage(index + 165)
                engineData.tcChannel(3) = returnMessage(index + 166)
                engineData.tcPulses(0) = returnMessage(index + 167)
                engineData.tcPulses(1) = returnMessage(index + 168)
                engineData.tcDistance(0) = returnMessage(index + 169) * 256 + returnMessage(index + 170)
                engineData.tcDistance(1) = returnMessage(index + 171) * 256 + returnMessage(index + 172)
                engineData.tcAverageFactor(0) = returnMessage(index + 173)
                engineData.tcAverageFactor(1) = returnMessage(index + 174)
                engineData.cylinderCompIgnitionEnable = returnMessage(index + 175)
                'Note: hole here
                engineData.tcMaxIgnitionCutPercent = SignedIntConversion(returnMessage(index + 177), returnMessage(index + 178))
                engineData.tcMaxIgnitionReduction = SignedIntConversion(returnMessage(index + 179), returnMessage(index + 180))
                engineData.tcGainP = SignedIntConversion(returnMessage(index + 181), returnMessage(index + 182))
                engineData.tcGainI = SignedIntConversion(returnMessage(index + 183), returnMessage(index + 184))
                engineData.ignitionAngleMax = SignedIntConversion(returnMessage(index + 185), returnMessage(index + 186))
                engineData.ignitionAngleMin = SignedIntConversion(returnMessage(index + 187), returnMessage(index + 188))
                engineData.dataAcqStartValue = SignedIntConversion(returnMessage(index + 189), returnMessage(index + 190))
                engineData.dataAcqStartGreaterLess = returnMessage(index + 191)
                engineData.tcCutGainP = SignedIntConversion(returnMessage(index + 192), returnMessage(index + 193))
                engineData.tcCutGainI = SignedIntConversion(returnMessage(index + 194), returnMessage(index + 195))

                ' Eight cylinder tooth bytes followed by eight offset-angle bytes fill offsets 196
                ' to 211, so the map tables below start at index+212.
                engineData.cylinderTooth(0) = returnMessage(index + 196)
                engineData.cylinderTooth(1) = returnMessage(index + 197)
                engineData.cylinderTooth(2) = returnMessage(index + 198)
                engineData.cylinderTooth(3) = returnMessage(index + 199)
                engineData.cylinderTooth(4) = returnMessage(index + 200)
                engineData.cylinderTooth(5) = returnMessage(index + 201)
                engineData.cylinderTooth(6) = returnMessage(index + 202)
                engineData.cylinderTooth(7) = returnMessage(index + 203)
                engineData.cylinderOffsetAngle(0) = returnMessage(index + 204)
                engineData.cylinderOffsetAngle(1) = returnMessage(index + 205)
                engineData.cylinderOffsetAngle(2) = returnMessage(index + 206)
                engineData.cylinderOffsetAngle(3) = returnMessage(index + 207)
                engineData.cylinderOffsetAngle(4) = returnMessage(index + 208)
                engineData.cylinderOffsetAngle(5) = returnMessage(index + 209)
                engineData.cylinderOffsetAngle(6) = returnMessage(index + 210)
                engineData.cylinderOffsetAngle(7) = returnMessage(index + 211)


                ' The cursor moves back to i for the three map compensation tables, whose sizes
                ' come from UBound, so resizing any of them shifts every field read after this
                ' point.
                i = index + 212
                compArrayMaxMapIndex = UBound(engineData.mapCompMapArray)
                For i2 = 0 To compArrayMaxMapIndex
                    engineData.mapCompMapArray(i2) = SignedIntConversion(returnMessage(i), returnMessage(i + 1))
                    i = i + 2
                Next i2

                compArrayMaxFuelIndex = UBound(engineData.mapCompFuelArray)
                For i2 = 0 To compArrayMaxFuelIndex
                    engineData.mapCompFuelArray(i2) = SignedIntConversion(returnMessage(i), returnMessage(i + 1))
                    i = i + 2
                Next i2

                compArrayMaxIgnitionIndex = UBound(engineData.mapCompIgnitionArray)
                For i2 = 0 To compArrayMaxIgnitionIndex
                    engineData.mapCompIgnitionArray(i2) = SignedIntConversion(returnMessage(i), returnMessage(i + 1))
                    i = i + 2
                Next i2

                ' Four signed load and rpm limits take eight bytes, after which index is moved
                ' past them.
                index = i
                engineData.lambdaMinLoad = SignedIntConversion(returnMessage(index), returnMessage(index + 1))
                engineData.lambdaMaxLoad = SignedIntConversion(returnMessage(index + 2), returnMessage(index + 3))
                engineData.lambdaMinRpm = SignedIntConversion(returnMessage(index + 4), returnMessage(index + 5))
                engineData.lambdaMaxRpm = SignedIntConversion(returnMessage(index + 6), returnMessage(index + 7))

                index = index + 8

                ' digitalInputFixedAdvance is walked with index itself as the cursor, two bytes
                ' per element.
                first10Max = UBound(engineData.digitalInputFixedAdvance)
                For i = 0 To first10Max
                    engineData.digitalInputFixedAdvance(i) = SignedIntConversion(returnMessage(index), returnMessage(index + 1))
                    index = index + 2
                Next i

                ' These three single-byte fields follow the fixed-advance table directly at index,
                ' index+1 and index+2, with no skipped byte.
                engineData.infoLightEnable1 = returnMessage(index)
                engineData.infoLightEnable2 = returnMessage(index + 1)
                engineData.cylinderCompFuelType = returnMessage(index + 2)

                ' The table cursor moves to i again, starting after the three single-byte fields
                ' just read.
                i = index + 3
                cylinderCompFuelInputMax = UBound(engineData.cylinderCompFuelInputArray)
                For i2 = 0 To cylinderCompFuelInputMax
                    engineData.cylinderCompFuelInputArray(i2) = SignedIntConversion(returnMessage(i), returnMessage(i + 1))
                    i = i + 2
                Next i2

                ' The two-dimensional table is read row by row, all columns of row 0 first and
                ' then row 1, so the reply must carry it in that row-major order.
                cylinderCompFuelValueMaxRows = UBound(engineData.cylinderCompFuelValueArray, 1)
                cylinderCompFuelValueMaxColumns = UBound(engineData.cylinderCompFuelValueArray, 2)
                For i2 = 0 To cylinderCompFuelValueMaxRows
                    ' index is borrowed as the column counter here, which overwrites the field
                    ' cursor; the assignment after the loops restores it from i.
                    For index = 0 To cylinderCompFuelValueMaxColumns
                        engineData.cylinderCompFuelValueArray(i2, index) = SignedIntConversion(returnMessage(i), returnMessage(i + 1))
                        i = i + 2
                    Next index
                Next i2

                index = i
                engineData.smartCoilEnable = returnMessage(index)
                engineData.cylinderCompFuelEnable = returnMessage(index + 1)
                ' status becomes True only after every field has been assigned, so a False result
                ' means the length check was never passed.
                status = True

            End If
        End If

        ReadOtherTwo = status

    End Function
    ''' <summary>
    ''' Sends the current diagnostic settings held in module-level variables as one packet, then
    ''' waits up to three seconds for the answer and returns the CheckForOK verdict; offline it
    ''' sends nothing and returns True.
    ''' </summary>
    Public Function WriteDiagnosticOutputs() As Boolean
        Dim commandLength As UShort
        Dim command() As Byte
        Dim returnMessage() As Byte
        Dim status As Boolean
        Dim dummy(0) As Byte

        If ecuOnline = True Then
            ' commandLength counts payload bytes after the six-byte header: the array gets indexes
            ' 0 to 18, and bytes 6 through 18 are exactly 13 payload bytes.
            commandLength = 13
            ReDim command(commandLength + 5)

            status = False

            command(0) = 80 'P
            command(1) = 69 'E
            command(2) = 46
            command(3) = 124
            ' The payload length goes into bytes 4 and 5, high part first.
            command(4) = HighByteUI(commandLength)
            command(5) = LowByteUI(commandLength)
            command(6) = diagnosticFireInjector
            command(7) = diagnosticFireCoil
            command(8) = diagnosticFireDigital1
            command(9) = diagnosticFireDigital2
            command(10) = diagnosticDisableInjector
            command(11) = diagnosticDisableCoil
            command(12) = diagnosticFixedAdvanceEnable
            ' The fixed advance is signed and is split with HighByteSI and LowbyteSI, while the
            ' on-time below is unsigned and uses the UI helpers.
            command(13) = HighByteSI(diagnosticFixedAdvance)
            command(14) = LowbyteSI(diagnosticFixedAdvance)
            command(15) = HighByteUI(diagnosticDigitalOutputOnTime)
            command(16) = LowByteUI(diagnosticDigitalOutputOnTime)
            command(17) = diagnosticFireDigital1Override
            command(18) = diagnosticFireDigital2Override

            sendingUdpClient.Send(command, command.Length)
            ' The receive timeout is raised to 3000 milliseconds for this reply only; because the
            ' Try swallows a Receive timeout, that failure does not skip the line that restores
            ' ethernetTimeOutValue for later receives.
            receivingUdpClient.Client.ReceiveTimeout = 3000
            Try
                returnMessage = receivingUdpClient.Receive(myIpEndPoint)
            Catch
                returnMessage = dummy
            End Try
            ' A missing reply reaches CheckForOK as the one-byte dummy array.
            status = CheckForOK(returnMessage)

            receivingUdpClient.Client.ReceiveTimeout = ethernetTimeOutValue

        Else
            status = True
        End If

        WriteDiagnosticOutputs = status

    End Function
    ''' <summary>
    ''' Runs a single injector test: injectorNumber, onTime and onFlag are packed into a five-byte
    ''' payload under command code 76, and the result is CheckForOK on the reply, or True without
    ''' sending when offline.
    ''' </summary>
    Public Function testInjectors(ByVal injectorNumber As Byte, ByVal onTime As UShort, ByVal onFlag As Boolean) As Boolean

        Dim returnMessage() As Byte
        Dim status As Boolean
        Dim dummy(0) As Byte
        Dim commandLength As UShort
        Dim command() As Byte

        If ecuOnline = True Then
            ' Five payload bytes, indexes 6 through 10 of an 11-byte packet.
            commandLength = 5
            ReDim command(commandLength + 5)

            status = False

            command(0) = 80 'P
            command(1) = 69 'E
            command(2) = 76
            command(3) = 124
            command(4) = HighByteUI(commandLength)
            command(5) = LowByteUI(commandLength)
            command(6) = injectorNumber
            command(7) = HighByteUI(onTime)
            command(8) = LowByteUI(onTime)
            ' The Boolean is sent as 1 or 0 in byte 9.
            If onFlag = True Then
                command(9) = 1
            Else
                command(9) = 0
            End If
            command(10) = 0 ' for telling PE to check the input != 0 to see if spare(0) should be written

            sendingUdpClient.Send(command, command.Length)

            Try
                ' Unlike WriteDiagnosticOutputs, no timeout change is made here, so the client's
                ' current ReceiveTimeout applies.
                returnMessage = receivingUdpClient.Receive(myIpEndPoint)
            Catch
                returnMessage = dummy
            End Try

            status = CheckForOK(returnMessage)
        Else
            status = True
        End If
        testInjectors = status

    End Function
''' <summary>
''' Sends command 47 with a zero payload length and reports whether the reply passed CheckForOK;
''' offline it returns False because status is never changed.
''' </summary>
Public Function StopEngine() As Boolean
        ' Six bytes: header only, with both length bytes zero.
        Dim command(5) As Byte
        Dim returnMessage() As Byte
        Dim status As Boolean

        status = False

        command(0) = 80 'P
        command(1) = 69 'E
        command(2) = 47
        command(3) = 124
        command(4) = 0
        command(5) = 0

        If ecuOnline = True Then
            ' Sending and receiving go through SendUdpData here instead of the clients directly,
            ' and the array it returns is what CheckForOK inspects.
            returnMessage = SendUdpData(command, -1)
            status = CheckForOK(returnMessage)
        End If

        StopEngine = status

    End Function
 ''' <summary>
 ''' Packs the battery and barometer compensation tables and then the three map compensation tables
 ''' into one command-31 packet, in that order, and reports CheckForOK on the reply; offline it
 ''' sends nothing and returns True.
 ''' </summary>
 Public Function WriteCompArrays() As Boolean
        Dim commandLength As UShort
        Dim commandIndex As Integer
        Dim i As Integer
        Dim compArrayMaxMapIndex As Integer
        Dim compArrayMaxFuelIndex As Integer
        Dim compArrayMaxIgnitionIndex As Integer
        Dim returnMessage() As Byte
        Dim status As Boolean
        Dim lambdaCompMaxBank1BattIndex As Integer
        Dim lambdaCompMaxBank2BattIndex As Integer
        Dim lambdaCompMaxBank3BattIndex As Integer
        Dim commandArray() As Byte

        If ecuOnline = True Then
            ' dataChangedFlag is set before sending, whether or not the reply is accepted.
            dataChangedFlag = True
            commandLength = 230
            ' The array holds 237 bytes, indexes 0 to 236; tables are written from index 6 onward,
            ' and any byte the loops do not reach keeps the zero that ReDim gave it.
            ReDim commandArray(commandLength + 6)

            commandArray(0) = 80 'P
            commandArray(1) = 69 'E
            commandArray(2) = 31
            commandArray(3) = 124
            commandArray(4) = HighByteUI(commandLength)
            commandArray(5) = LowByteUI(commandLength)
            commandIndex = 6

            ' The bound is the point count, used inclusively, so a batteryFuelCompPoints of 8
            ' writes 9 values, 18 bytes, and commandIndex ends 18 higher.
            lambdaCompMaxBank1BattIndex = engineData.batteryFuelCompPoints
            For i = 0 To lambdaCompMaxBank1BattIndex
                commandArray(commandIndex) = HighByteUI(engineData.batteryFuelCompArray(i))
                commandArray(commandIndex + 1) = LowByteUI(engineData.batteryFuelCompArray(i))
                commandIndex = commandIndex + 2
            Next i

            lambdaCompMaxBank2BattIndex = engineData.baroFuelCompPoints
            For i = 0 To lambdaCompMaxBank2BattIndex
                ' Unsigned helpers here and signed ones for the ignition table below, matching how
                ' ReadOtherTwo decodes the barometer fuel and ignition tables.
                commandArray(commandIndex) = HighByteUI(engineData.baroFuelCompArray(i))
                commandArray(commandIndex + 1) = LowByteUI(engineData.baroFuelCompArray(i))
                commandIndex = commandIndex + 2
            Next i

            lambdaCompMaxBank3BattIndex = engineData.baroIgnCompPoints
            For i = 0 To lambdaCompMaxBank3BattIndex
                commandArray(commandIndex) = HighByteSI(engineData.baroIgnCompArray(i))
                commandArray(commandIndex + 1) = LowbyteSI(engineData.baroIgnCompArray(i))
                commandIndex = commandIndex + 2
            Next i

            ' The map tables use UBound, so their lengths follow the declared array sizes; the
            ' three are written in the same order ReadOtherTwo reads them.
            compArrayMaxMapIndex = UBound(engineData.mapCompMapArray)
            For i = 0 To compArrayMaxMapIndex
                commandArray(commandIndex) = HighByteSI(engineData.mapCompMapArray(i))
                commandArray(commandIndex + 1) = LowbyteSI(engineData.mapCompMapArray(i))
                commandIndex = commandIndex + 2
            Next i

            compArrayMaxFuelIndex = UBound(engineData.mapCompFuelArray)
            For i = 0 To compArrayMaxFuelIndex
                commandArray(commandIndex) = HighByteSI(engineData.mapCompFuelArray(i))
                commandArray(commandIndex + 1) = LowbyteSI(engineData.mapCompFuelArray(i))
                commandIndex = commandIndex + 2
            Next i

            compArrayMaxIgnitionIndex = UBound(engineData.mapCompIgnitionArray)
            For i = 0 To compArrayMaxIgnitionIndex
                commandArray(commandIndex) = HighByteSI(engineData.mapCompIgnitionArray(i))
                commandArray(commandIndex + 1) = LowbyteSI(engineData.mapCompIgnitionArray(i))
                commandIndex = commandIndex + 2
            Next i

            ' The whole buffer, including any zero bytes left after the last table, is sent
            ' through SendUdpData.
            returnMessage = SendUdpData(commandArray, -1)
            status = CheckForOK(returnMessage)
        Else
            status = True
        End If

        WriteCompArrays = status

    End Function
End Module
