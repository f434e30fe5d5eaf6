' Exchanges fixed-format UDP request and reply blocks with the controller, and decodes or scales
' the results into the shared realTimeData, arrayData, engineData and dataExpander structures.
' Every request begins with the bytes "P" and "E" followed by a command byte. Read routines send
' on sendingUdpClient and wait on receivingUdpClient, while writes and the lambda reset go through
' SendUdpData and judge the reply with CheckForOK. The network routines do nothing unless
' ecuOnline is set, and the read routines decode a reply only when its length matches what they
' expect, using a one-byte empty array when the receive throws. The scaling routines rewrite
' realTimeData in place, so they expect freshly loaded raw values, and running one twice on the
' same values scales them twice.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Net.Sockets
Imports System.Net
Imports System.IO.File
Imports System.Math
Imports System.Threading
Partial Module frmEthernet

    ' Quick demo of communication over BELLETO Ethernet Link Adaptor using UDP protocol.
    ' To run, Enable Debug/WinForms and start application. Next, set the ucb to 192.168.0.60
    ' power cycle the LA, so it will initialize at new ucb address.  Then run this program:
    ' Note that it accesses the LA using port 58001, while sends the address of the module -
    ' either 192.168.0.50 when connected directly through "router" port, or the appropriate address
    ' of the target Pro Control Unit.  

    ' Accessible form Outside the Frame
    '
    ''
    '
    '
    '   Ethernet Load Modules - .Net framework call UDP
    '
    ' Satndard Commands - sent as block every 250 ms
    '
    '       Calibration Adjustments
    '
    Private Sub calPwmCtrlData()
        '
        Dim pwmChannel As Integer
        Dim analogChannel As Integer
        Dim scaleFactor As Single
        Dim closedLoopType As Byte
        Dim isAnalogType As Boolean
        Dim isUserType As Boolean
        '
        For pwmChannel = 0 To 7
            scaleFactor = 1.0
            ' The closed-loop type chooses the divisor that turns the controller's integer units
            ' into engineering values; for example, an analog-type channel reporting 2500 becomes
            ' 2.5, and a MAP channel reporting 1450 becomes 14.5.
            closedLoopType = engineData.pwm(pwmChannel).closedLoopType
            ' Analog types are recognised as the inclusive range of codes from ANALOG_1 to
            ' ANALOG_8, so those codes must stay contiguous.
            If closedLoopType < PWM_CLOSED_LOOP_TYPE_ANALOG_1 OrElse closedLoopType > PWM_CLOSED_LOOP_TYPE_ANALOG_8 Then
                isAnalogType = False
            Else
                isAnalogType = True
            End If
            If isAnalogType Then
                scaleFactor = 1000.0
            ElseIf closedLoopType = PWM_CLOSED_LOOP_TYPE_TPS Then
                scaleFactor = 10
            Else
                If closedLoopType = PWM_CLOSED_LOOP_TYPE_MAP Then
                    scaleFactor = 100
                Else
                    If closedLoopType = PWM_CLOSED_LOOP_TYPE_AIR Then
                        scaleFactor = 10
                    Else
                        If closedLoopType = PWM_CLOSED_LOOP_TYPE_WATER Then
                            scaleFactor = 10
                        Else
                            ' User types are likewise the inclusive code range USER_1 to USER_8;
                            ' any other code that reached this point divides by 1.
                            If closedLoopType < PWM_CLOSED_LOOP_TYPE_USER_1 OrElse closedLoopType > PWM_CLOSED_LOOP_TYPE_USER_8 Then
                                isUserType = False
                            Else
                                isUserType = True
                            End If
                            If isUserType Then
                                ' The offset of the code from USER_1 gives the user analog channel
                                ' 0 to 7, and that channel's configured calibration range selects
                                ' the divisor through userAnalogFactor.
                                analogChannel = closedLoopType - PWM_CLOSED_LOOP_TYPE_USER_1
                                scaleFactor = userAnalogFactor(engineData.analogChannelCalRange(analogChannel))
                            Else
                                scaleFactor = 1
                            End If
                        End If
                    End If
                End If
            End If
            ' Desired, measured and error are divided in place, so they must hold the values just
            ' received and not ones this routine has already scaled.
            realTimeData.pwmCtrlDesired(pwmChannel) = realTimeData.pwmCtrlDesired(pwmChannel) / scaleFactor
            realTimeData.pwmCtrlMeasured(pwmChannel) = realTimeData.pwmCtrlMeasured(pwmChannel) / scaleFactor
            realTimeData.pwmCtrlError(pwmChannel) = realTimeData.pwmCtrlError(pwmChannel) / scaleFactor
            '
            ' Now check for temp or pressure
            '
            ' Unit conversion must follow the scaling above, since the offsets and factors apply
            ' to engineering values.
            If closedLoopType = PWM_CLOSED_LOOP_TYPE_AIR Or closedLoopType = PWM_CLOSED_LOOP_TYPE_WATER Then
                '
                '   *** But we are sending the actual system temp type - not necessarily the "desired" systemTempType ***
                '   My assumption is that this shouldn't matter
                '
                If engineData.systemTempType = 1 Then       ' metric
                    ' A desired or measured value is shifted and then scaled; for example, 212
                    ' becomes (212 - 32.2) * 5 / 9, about 99.9.
                    realTimeData.pwmCtrlDesired(pwmChannel) = (realTimeData.pwmCtrlDesired(pwmChannel) - 32.2) * 5 / 9
                    realTimeData.pwmCtrlMeasured(pwmChannel) = (realTimeData.pwmCtrlMeasured(pwmChannel) - 32.2) * 5 / 9
                    ' The error is a difference between two temperatures, so only the 5/9 factor
                    ' applies and the offset is left out.
                    realTimeData.pwmCtrlError(pwmChannel) = (realTimeData.pwmCtrlError(pwmChannel)) * 5 / 9
                End If
            ElseIf closedLoopType = PWM_CLOSED_LOOP_TYPE_MAP Then
                '
                '   ** See Note above ***
                '
                If engineData.systemPressureType = 1 Then           ' metric
                    ' MAP values are converted from psi to kPa only when systemPressureType is 1,
                    ' and the error goes through the same psi2kpa call as the two absolute values.
                    realTimeData.pwmCtrlDesired(pwmChannel) = psi2kpa(realTimeData.pwmCtrlDesired(pwmChannel))
                    realTimeData.pwmCtrlMeasured(pwmChannel) = psi2kpa(realTimeData.pwmCtrlMeasured(pwmChannel))
                    realTimeData.pwmCtrlError(pwmChannel) = psi2kpa(realTimeData.pwmCtrlError(pwmChannel))
                End If
            End If
        Next pwmChannel
    End Sub
  
    ''' <summary>
    ''' Requests the eight table-lookup position bytes and stores them in realTimeData, returning
    ''' False on a send failure, a receive timeout or a reply shorter than 12 bytes.
    ''' </summary>
    Function ReadTracerData() As Boolean
        Dim receiveBytes() As Byte
        Dim sendBytes() As Byte
        Dim emptyReply(0) As Byte

        ReDim sendBytes(4)
        ' Starts True, so when ecuOnline is False nothing is sent and the function returns True.
        ReadTracerData = True

        sendBytes(0) = Asc("P")
        sendBytes(1) = Asc("E")
        sendBytes(2) = Asc("F")
        ' The running realTimeDataCounter is echoed in the fourth byte, and it must be within 0 to
        ' 255 for the implicit Byte conversion to succeed.
        sendBytes(3) = realTimeDataCounter
        sendBytes(4) = 0                            ' keep the same

        If ecuOnline Then
            ' The receive timeout is set before each request, so a change to ethernetTimeOutValue
            ' takes effect on the next call.
            receivingUdpClient.Client.ReceiveTimeout = ethernetTimeOutValue

            ' Timeouts below 500 ms are only reported on the debug output, and the request still
            ' goes ahead with that value.
            If ethernetTimeOutValue < 500 Then
                Debug.Print("WTF ReadTracer: ethernetTimeOutValue " & ethernetTimeOutValue)
            End If

            Try
                ' A send failure counts as a lost connection: the user is told, ecuOnline is
                ' cleared so later calls skip the network, and no receive is attempted.
                sendingUdpClient.Send(sendBytes, sendBytes.Length)
            Catch ex As Exception
                frmMain.myMsgBox("Connection Error! " & vbCrLf & vbCrLf & ex.Message, myMsgBoxType.Critical)
                ReadTracerData = False
                ecuOnline = False
            End Try

            If ReadTracerData Then
                Try
                    ' Receive blocks until a datagram arrives or the timeout expires; an expired
                    ' timeout raises the exception handled below, and myIpEndPoint is updated to
                    ' the sender.
                    receiveBytes = receivingUdpClient.Receive(myIpEndPoint)
                    ReadTracerData = True
                Catch ex As Exception
                    receiveBytes = emptyReply
                    Debug.Print("Tracer: No Data  TimeOut " & ethernetTimeOutValue)
                    ReadTracerData = False
                End Try
            Else
                receiveBytes = emptyReply
            End If

            If ReadTracerData Then

                ' A 12-byte reply has a four-byte header and then load1, load2, rpm1, rpm2 and
                ' their four fuel-table counterparts in bytes 4 to 11.
                If receiveBytes.Length = 12 Then
                    realTimeData.lookupLoad1 = receiveBytes(4)
                    realTimeData.lookupLoad2 = receiveBytes(5)
                    realTimeData.lookupRpm1 = receiveBytes(6)
                    realTimeData.lookupRpm2 = receiveBytes(7)
                    realTimeData.lookupLoad1Fuel = receiveBytes(8)
                    realTimeData.lookupLoad2Fuel = receiveBytes(9)
                    realTimeData.lookupRpm1Fuel = receiveBytes(10)
                    realTimeData.lookupRpm2Fuel = receiveBytes(11)
                ElseIf receiveBytes.Length > 12 Then
                    Debug.Print("tracer data buffer too big")
                    ReadTracerData = True
                Else
                    ' Anything shorter than 12 bytes, including the one-byte empty fallback,
                    ' counts as a failure.
                    ReadTracerData = False
                End If
            End If
        End If
    End Function
    '
    Private Sub CalUserData()
        '
        Dim ii As Integer
        '
        For ii = 0 To 7
            ' Each of the eight user analog channels is converted with the calibration range
            ' configured for the same channel index.
            realTimeData.userAnalog(ii).userValue = EcuUnitsToUserAnalog(realTimeData.userAnalog(ii).userRaw, engineData.analogChannelCalRange(ii))
        Next ii
        For ii = 0 To 3
            ' The four frequency inputs are scaled from their existing .cal value, not from a raw
            ' reading, by a per-channel factor.
            realTimeData.digitalInputFrequency(ii).userValue = realTimeData.digitalInputFrequency(ii).cal * engineData.frequencyChannelScale(ii).calValue
        Next ii
    End Sub
    '
    Public Sub decodeOtherStuff()
        '
        ' system volts
        '
        realTimeData.systemBusVoltage.cal = (realTimeData.systemBusVoltage.raw * 5.0) / 1023.0
        '
        ' Need a calibration equation to get this in proper engineering units
        '
        realTimeData.systemTemperature.cal = (realTimeData.systemTemperature.raw * 0.1501) - 49.89
        '
        ' convert to F if needed
        '
        If engineData.systemTempType = 0 Then
            ' The bus voltage above maps a raw reading of 0 to 1023 onto 0 to 5 V. The temperature
            ' is first found as raw * 0.1501 - 49.89 and is converted here only when
            ' systemTempType is 0; for example, raw 500 gives 25.16, then 25.16 * 9 / 5 + 32.2,
            ' about 77.5.
            realTimeData.systemTemperature.cal = realTimeData.systemTemperature.cal * 9 / 5 + 32.2
        End If
    End Sub

    ''' <summary>
    ''' Requests the data-expander readings and fills dataExpander(ii).volts with one signed 16-bit
    ''' value per entry divided by 1000, returning False when offline, on a receive timeout or on a
    ''' short reply.
    ''' </summary>
    Function readDataExpanderData() As Boolean
        Dim receiveBytes() As Byte
        Dim sendBytes() As Byte
        Dim emptyReply(0) As Byte
        Dim ii, loc As Integer
        '
        ReDim sendBytes(4)
        readDataExpanderData = False
        sendBytes(0) = Asc("P")
        sendBytes(1) = Asc("E")
        sendBytes(2) = Asc("C")
        sendBytes(3) = 123              ' more efficient for each second short block
        sendBytes(4) = 0                ' keep the same
        '
        If ecuOnline Then
            '
            sendingUdpClient.Send(sendBytes, sendBytes.Length)
            '
            Try
                receiveBytes = receivingUdpClient.Receive(myIpEndPoint)
                readDataExpanderData = True
            Catch ex As Exception
                receiveBytes = emptyReply
                readDataExpanderData = False
            End Try
            '
            If readDataExpanderData = True AndAlso receiveBytes.Length < 4 + 2 * (UBound(dataExpander) + 1) Then
                ' The accepted length depends on the size of dataExpander, so resizing that array
                ' changes which replies are decoded; extra trailing bytes are ignored.
                readDataExpanderData = False
            End If
            If readDataExpanderData = True Then
                loc = 4
                ' The reply must hold at least 4 + 2 * (UBound(dataExpander) + 1)
                ' bytes; a shorter one is not decoded and returns False.
                For ii = 0 To UBound(dataExpander)
                    ' Each entry is sent high byte first; for example, 11 and 184 give 3000 and so
                    ' 3.0, while 255 and 56 give 65336 - 65536 = -200 and so -0.2.
                    dataExpander(ii).volts = SignedIntConversion(receiveBytes(loc), receiveBytes(loc + 1)) / 1000
                    loc += 2
                Next ii
            End If
        End If
    End Function

    ' This code taken from FY01COM

    Public Sub DecodeUserOutputs()
        ' ii is a Byte, so both the loop counter and the 2 ^ ii mask stay within 0 to 255.
        Dim ii As Byte
        Dim matchByte As Byte
        Dim output2Bit0Set As Boolean
        '
        ' get user output status - should use output status - first byte of output status of interest
        '
        For ii = 0 To 7
            ' 2 ^ ii yields a Double that is narrowed to the one-bit mask 1, 2, 4 up to 128; bit
            ' ii of output1Status sets user output ii, so an output1Status of 5 turns on outputs 0
            ' and 2.
            matchByte = 2 ^ ii
            If ((realTimeData.output1Status And matchByte) = matchByte) Then
                realTimeData.userOutput(ii) = True
            Else
                realTimeData.userOutput(ii) = False
            End If
        Next ii
        '
        output2Bit0Set = ((realTimeData.output2Status And 1) = 1)
        ' The ninth user output comes from bit 0 of the second status byte, and that byte's other
        ' bits are not read here.
        If output2Bit0Set Then
            realTimeData.userOutput(8) = True
        Else
            realTimeData.userOutput(8) = False
        End If
    End Sub
    '
    '
    ' If our int is negative read in the cooresponding negative value

    Function SignedIntConversion(ByVal highByte As Byte, ByVal lowByte As Byte) As Integer
        ' Holds the unsigned 16-bit value, 0 to 65535, before it is reinterpreted as two's
        ' complement.
        Dim ua As UShort
        ' The high byte comes first; for example, 128 and 0 give 32768, which becomes -32768, and
        ' 255 and 255 give -1.
        ua = highByte * 256 + lowByte
        If ua > 32767 Then
            SignedIntConversion = ua - 65536
        Else
            SignedIntConversion = ua
        End If
    End Function

    ' If our char is negative read in the cooresponding negative value
    'Ethernet Load modules for reading and writing EEPROM values will not be added at this time

    Function SignedCharConversion(ByVal unsignedByte As Byte) As Short
        ' Values 128 to 255 map onto -128 to -1; for example, 200 becomes -56.
        If unsignedByte > 127 Then
            SignedCharConversion = unsignedByte - 256
        Else
            SignedCharConversion = unsignedByte
        End If
    End Function

    ' Support for the Lambda Array

    Public Function ReadDesiredLambdaArray() As Boolean
        ' Fetches the desired-lambda table and stores both the raw byte and its converted value
        ' for every cell.
        Dim receiveBytes() As Byte
        Dim sendBytes() As Byte
        Dim emptyReply(0) As Byte
        Dim ii, jj, loc As Integer
        '
        ReDim sendBytes(4)
        ReadDesiredLambdaArray = False
        sendBytes(0) = Asc("P")
        sendBytes(1) = Asc("E")
        sendBytes(2) = Asc(ChrW(6))
        sendBytes(3) = 124
        sendBytes(4) = 0
        '
        If ecuOnline Then
            sendingUdpClient.Send(sendBytes, sendBytes.Length)

            Try
                receiveBytes = receivingUdpClient.Receive(myIpEndPoint)
            Catch ex As Exception
                receiveBytes = emptyReply
            End Try
            '
            If receiveBytes.Length = 654 Then
                ' Only a reply of exactly 654 bytes is decoded; otherwise the arrays keep their
                ' previous contents and the function returns False.
                For ii = 0 To arrayData.loadPoints
                    For jj = 0 To arrayData.rpmPoints
                        ' Cells follow the four-byte header one load row at a time, with rpm
                        ' varying fastest. If rpmPoints were 3, load 1 at rpm 2 would sit at 4 + 1
                        ' * 4 + 2 = 10. The bounds are inclusive, so (loadPoints + 1) * (rpmPoints
                        ' + 1) cells must fit in the 650 bytes after the header.
                        loc = (4 + (ii * (arrayData.rpmPoints + 1)) + jj)
                        ' The arrays are indexed (rpm, load), the reverse of the loop nesting.
                        arrayData.desiredLambda.raw(jj, ii) = receiveBytes(loc)
                        arrayData.desiredLambda.cal(jj, ii) = EcuUnitsToLambdaByte(arrayData.desiredLambda.raw(jj, ii))
                    Next jj
                Next ii
                ReadDesiredLambdaArray = True
            End If


        End If
    End Function


    ''' <summary>
    ''' Uses the same request shape, 654-byte reply and cell layout as ReadDesiredLambdaArray with a
    ''' different command byte, and converts each raw cell to a fuel time with EcuUnitsToFuelTime.
    ''' </summary>
    Public Function ReadFuelArray() As Boolean
        '
        Dim receiveBytes() As Byte
        Dim sendBytes() As Byte
        Dim emptyReply(0) As Byte
        Dim ii, jj, loc As Integer
        '
        '
        ReDim sendBytes(4)
        ReadFuelArray = False
        sendBytes(0) = Asc("P")
        sendBytes(1) = Asc("E")
        sendBytes(2) = Asc(ChrW(4))
        sendBytes(3) = 124
        sendBytes(4) = 0
        '
        If ecuOnline Then
            '
            sendingUdpClient.Send(sendBytes, sendBytes.Length)

            Try
                receiveBytes = receivingUdpClient.Receive(myIpEndPoint)
            Catch ex As Exception
                receiveBytes = emptyReply
            End Try
            '
            If receiveBytes.Length = 654 Then
                For ii = 0 To arrayData.loadPoints
                    For jj = 0 To arrayData.rpmPoints
                        loc = (4 + (ii * (arrayData.rpmPoints + 1)) + jj)
                        arrayData.fuel.raw(jj, ii) = receiveBytes(loc)
                        arrayData.fuel.cal(jj, ii) = EcuUnitsToFuelTime(arrayData.fuel.raw(jj, ii))
                    Next jj
                Next ii
                ReadFuelArray = True
            End If


        End If
    End Function

    ' Adjust the Lambda Correction Array - note that these numbers are residual 
    ' handled by the micro

    Public Function ResetLambdaCorrectionArray(ByVal i1 As Byte, ByVal i2 As Byte, ByVal j1 As Byte, ByVal j2 As Byte) As Boolean
        Dim sendBytes() As Byte
        Dim emptyReply(0) As Byte
        Dim receiveBytes() As Byte
        '
        ReDim sendBytes(10)
        ' Stays False when offline, so callers see an offline reset as a failure.
        ResetLambdaCorrectionArray = False
        '
        ' Need to decide to do this or not:
        '
        sendBytes(0) = Asc("P")                             ' address MSB
        sendBytes(1) = Asc("E")                             ' address LST
        sendBytes(2) = Asc("3")
        sendBytes(3) = 124                                  ' subItem
        sendBytes(4) = 0                                    ' subsub
        ' Byte 5 gives the count of bytes that follow, four, which are the i1, i2, j1 and j2
        ' bounds passed in.
        sendBytes(5) = 4                                    ' linearBytes
        sendBytes(6) = i1
        sendBytes(7) = i2
        sendBytes(8) = j1
        sendBytes(9) = j2
        sendBytes(10) = 0                                   ' extraByte
        '
        If ecuOnline Then
            ' This request goes through SendUdpData instead of the direct send and receive used by
            ' the read routines, and success depends solely on CheckForOK accepting the reply.
            receiveBytes = SendUdpData(sendBytes, -1)
            ResetLambdaCorrectionArray = CheckForOK(receiveBytes)
        End If
    End Function

    ''' <summary>
    ''' Reads the lambda correction table with the same 654-byte layout as the other table reads,
    ''' but each cell is treated as a signed byte.
    ''' </summary>
    Function ReadAfrCorrectionArray() As Boolean
        Dim receiveBytes() As Byte
        Dim sendBytes() As Byte
        Dim emptyReply(0) As Byte
        Dim ii, jj, location As Integer
        '
        ReDim sendBytes(4)
        ReadAfrCorrectionArray = False
        sendBytes(0) = Asc("P")
        sendBytes(1) = Asc("E")
        sendBytes(2) = Asc(ChrW(15))
        sendBytes(3) = 124
        sendBytes(4) = 0
        '
        If ecuOnline Then
            sendingUdpClient.Send(sendBytes, sendBytes.Length)

            Try
                receiveBytes = receivingUdpClient.Receive(myIpEndPoint)
            Catch ex As Exception
                receiveBytes = emptyReply
            End Try

            If receiveBytes.Length = 654 Then
                For ii = 0 To arrayData.loadPoints
                    For jj = 0 To arrayData.rpmPoints
                        location = (4 + (ii * (arrayData.rpmPoints + 1)) + jj)
                        ' Correction cells are signed residuals, so a received 250 is stored as
                        ' -6.
                        arrayData.lambdaCorrectionArray(jj, ii) = SignedCharConversion(receiveBytes(location))
                    Next jj
                Next ii
                ReadAfrCorrectionArray = True
            End If
        End If


    End Function
    '
    '   For swapped primary and secondary arrays
    '
    '   special actions
    '
    '   value  name         what it does
    '   0      RESTORE      copy non-active array to active array
    '   1      STUFF        copy outdated array to active array
    '   2      HALF AND HALF
    '   3      AVERAGE      
    '
    Public Function WriteSwappedArrayAction(ByVal action As Byte) As Boolean
        Dim sendBytes() As Byte
        Dim receiveBytes() As Byte
        Dim length As UShort
        '
        If ecuOnline Then
            ' dataChangedFlag is raised before the send, so it is set even when the controller
            ' rejects the action.
            dataChangedFlag = True

            ' The declared length of 20 is split into bytes 4 and 5 by HighByteUI and LowByteUI;
            ' the buffer upper bound is length + 6, giving indices 0 to 26, and everything after
            ' the action byte stays zero.
            length = 20
            ReDim sendBytes(length + 6)
            sendBytes(0) = Asc("P")
            sendBytes(1) = Asc("E")
            sendBytes(2) = Asc("5")
            sendBytes(3) = 124
            sendBytes(4) = HighByteUI(length)
            sendBytes(5) = LowByteUI(length)
            sendBytes(6) = action
            '
            receiveBytes = SendUdpData(sendBytes, -1)
            WriteSwappedArrayAction = CheckForOK(receiveBytes)
        Else
            ' Offline, nothing is sent and True is returned.
            WriteSwappedArrayAction = True
        End If
    End Function
    '
    '
    ''''''''''''''''''''''These are the ones that would be used for the swap itself''''''''''''''''''''''
    '
    '   for individual load and rpm cell writes to primary or secondary array
    '
    '   writePrimaryFlag    if true then write to prim/isch - otherwise secondary
    '
    '   index   table to write:
    '
    '       0           fuel
    '       1           ignition
    '       2           desired lambda
    '       3           correction flag
    '
    Public Function WritePrimarySecondaryArrays(ByVal writePrimaryFlag As Boolean, ByVal index As Integer) As Boolean
        '
        Dim sendBytes() As Byte
        Dim receiveBytes() As Byte
        Dim location As Integer
        Dim length As UShort
        Dim load, rpm As Integer
        Dim primSecAddress As Integer
        '
        If writePrimaryFlag Then
            ' Adding 0 or 4 to the table index forms the selector byte: 0 to 3 for the primary set
            ' and 4 to 7 for the secondary, the same selector scheme ReadSwappedArrays sends.
            primSecAddress = 0
        Else
            primSecAddress = 4
        End If
        ' no retries
        '
        WritePrimarySecondaryArrays = True
        ' Offline, the result stays True and nothing is sent.
        If ecuOnline Then
            dataChangedFlag = True
            '
            length = 654                        ' needed for actual buffer size
            ' The upper bound length + 6 gives 661 bytes: a seven-byte header, then the table
            ' cells starting at index 7.
            ReDim sendBytes(length + 6)
            '
            sendBytes(0) = Asc("P")
            sendBytes(1) = Asc("E")
            sendBytes(2) = Asc("$")
            sendBytes(3) = 124
            sendBytes(4) = HighByteUI(length)
            sendBytes(5) = LowByteUI(length)
            sendBytes(6) = CByte((index + primSecAddress))
            ' Cells are written load-major with rpm fastest, the same order ReadSwappedArrays
            ' decodes them in, so a table read and written back keeps its cell positions.
            location = 7
            '
            Select Case index
                Case 0
                    For load = 0 To arrayData.loadPoints
                        For rpm = 0 To arrayData.rpmPoints
                            sendBytes(location) = arrayData.fuelSwapped(rpm, load)
                            location += 1
                        Next rpm
                    Next load
                Case 1
                    For load = 0 To arrayData.loadPoints
                        For rpm = 0 To arrayData.rpmPoints
                            sendBytes(location) = arrayData.ignitionSwapped(rpm, load)
                            location += 1
                        Next rpm
                    Next load
                Case 2
                    For load = 0 To arrayData.loadPoints
                        For rpm = 0 To arrayData.rpmPoints
                            sendBytes(location) = arrayData.desiredLambdaSwapped(rpm, load)
                            location += 1
                        Next rpm
                    Next load
                Case 3
                    For load = 0 To arrayData.loadPoints
                        For rpm = 0 To arrayData.rpmPoints
                            sendBytes(location) = arrayData.lambdaCorrectionFlagSwapped(rpm, load)
                            location += 1
                        Next rpm
                    Next load
                Case Else
                    MsgBox("errorL WritePrimarySecondaryArrays " & index)
            End Select
            '
            receiveBytes = SendUdpData(sendBytes, -1)
            ' Any reply that CheckForOK does not accept turns the result False, and there is no
            ' retry.
            If Not CheckForOK(receiveBytes) Then
                WritePrimarySecondaryArrays = False
            End If
        End If

    End Function


    Function ReadSwappedArrays() As Boolean
        Dim receiveBytes() As Byte
        Dim sendBytes() As Byte
        Dim emptyReply(0) As Byte
        Dim whichArray As Integer
        Dim loc As Integer
        Dim rpm, load As Integer
        Dim primSecAddress As Integer
        '
        ReDim sendBytes(7)
        '
        ReadSwappedArrays = True       ' initialize to nothing back, and set false on any errors
        ' When usingSecondaryTablesFlag is set the tables with selectors 0 to 3 are read,
        ' otherwise those with selectors 4 to 7.
        If usingSecondaryTablesFlag Then
            primSecAddress = 0
        Else
            primSecAddress = 4
        End If
        '
        For whichArray = 0 To 3
            '
            '   loop for fuel, ignition, lambda cell, correction flag
            '
            sendBytes(0) = Asc("P")
            sendBytes(1) = Asc("E")
            ' The request is eight bytes long: byte 5 holds a data count of 1, byte 6 the selector
            ' and byte 7 stays zero.
            sendBytes(2) = Asc(ChrW(18))
            sendBytes(3) = 124
            sendBytes(4) = 0
            sendBytes(5) = 1                        '  <-- first actual data byte
            sendBytes(6) = CByte(whichArray + primSecAddress)    ' 0 = fuel, 1 = ignition, 2 = lambda
            '
            If ecuOnline Then
                sendingUdpClient.Send(sendBytes, sendBytes.Length)

                Try
                    receiveBytes = receivingUdpClient.Receive(myIpEndPoint)
                Catch ex As Exception
                    receiveBytes = emptyReply
                End Try
                '
                If receiveBytes.Length = 654 Then                   ' read all - set overall flag to true
                    ' Each table uses the same 654-byte reply, four-byte header and load-major
                    ' cell order as the other table reads.
                    Select Case whichArray
                        Case 0
                            For load = 0 To arrayData.loadPoints
                                For rpm = 0 To arrayData.rpmPoints
                                    loc = (4 + (load * (arrayData.rpmPoints + 1)) + rpm)
                                    arrayData.fuelSwapped(rpm, load) = receiveBytes(loc)
                                Next rpm
                            Next load
                        Case 1
                            For load = 0 To arrayData.loadPoints
                                For rpm = 0 To arrayData.rpmPoints
                                    loc = (4 + (load * (arrayData.rpmPoints + 1)) + rpm)
                                    arrayData.ignitionSwapped(rpm, load) = receiveBytes(loc)
                                Next rpm
                            Next load
                        Case 2
                            For load = 0 To arrayData.loadPoints
                                For rpm = 0 To arrayData.rpmPoints
                                    loc = (4 + (load * (arrayData.rpmPoints + 1)) + rpm)
                                    arrayData.desiredLambdaSwapped(rpm, load) = receiveBytes(loc)
                                Next rpm
                            Next load
                        Case 3
                            For load = 0 To arrayData.loadPoints
                                For rpm = 0 To arrayData.rpmPoints
                                    loc = (4 + (load * (arrayData.rpmPoints + 1)) + rpm)
                                    arrayData.lambdaCorrectionFlagSwapped(rpm, load) = receiveBytes(loc)
                                Next rpm
                            Next load
                    End Select
                Else
                    ' A failed table does not stop the loop: the remaining tables are still
                    ' requested, and earlier tables keep their new values while the overall result
                    ' becomes False.
                    ReadSwappedArrays = False
                End If
            Else
                ' Offline, each of the four passes marks the result False.
                ReadSwappedArrays = False
            End If
        Next whichArray
    End Function
    '
    '   Extra Array Stuff
    '
    Public Function ReadExtraArray() As Boolean
        Dim receiveBytes() As Byte
        Dim sendBytes() As Byte
        Dim emptyReply(0) As Byte
        Dim ii As Integer

        '
        ReDim sendBytes(4)
        ReadExtraArray = False
        sendBytes(0) = Asc("P")
        sendBytes(1) = Asc("E")
        sendBytes(2) = Asc(ChrW(14))
        sendBytes(3) = 124
        sendBytes(4) = 0
        '
        If ecuOnline Then
            sendingUdpClient.Send(sendBytes, sendBytes.Length)
            '
            If frmDebug.Visible Then
                ' When the debug form is visible, the outgoing block and any reply are shown
                ' there.
                frmDebug.displaySendBlock("Extra", sendBytes)
            End If

            Try
                receiveBytes = receivingUdpClient.Receive(myIpEndPoint)
                If frmDebug.Visible Then
                    frmDebug.displayReceiveBlock("Extra", receiveBytes)
                End If
            Catch ex As Exception
                receiveBytes = emptyReply
            End Try


            ' Exactly 656 bytes are needed: the four-byte header plus 652 data bytes, which are
            ' copied to extraArray(0) through extraArray(651).
            If receiveBytes.Length = 656 Then                   ' read all - set overall flag to true
                For ii = 0 To 651
                    engineData.extraArray(ii) = receiveBytes(ii + 4)
                Next ii
                ReadExtraArray = True
            End If
            ' decodeExtraArray runs after every online attempt, including a failed one, and in
            ' that case it works from the extraArray contents left by an earlier read.
            decodeExtraArray()

        End If
    End Function

End Module
