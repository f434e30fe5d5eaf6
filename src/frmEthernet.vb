' Talks to an ECU over UDP, sending commands on one socket and collecting replies on another. init
' binds the sender to local port 54323 and the receiver to 54322. FindTheEcu aims the sender at a
' broadcast or fixed address, sends a hello and acts on the decoded reply. On success it
' reconnects the sender to the address that answered and pulls the whole configuration through
' GetEcuData. The module-level state (ecuOnline, myIpPort, destIpAddress, ethernetTimeOutValue) is
' shared by every member, so init must succeed before anything else is called.
Imports System.Net.Sockets
Partial Module frmEthernet
    ''' <summary>
    ''' These default clients are replaced by init. myIpEndPoint is passed by reference to every
    ''' Receive, which overwrites it with the address and port of the datagram's sender.
    ''' </summary>
    Public sendingUdpClient As New UdpClient()
    Public receivingUdpClient As New UdpClient()
    Public myIpEndPoint As New System.Net.IPEndPoint(0, 0)

    Public Function init() As Boolean
        Dim result As Boolean = False
        Try
            myIpEndPoint = New Net.IPEndPoint(Net.IPAddress.Any, 54322)
            ' Both ports are fixed. If another socket already holds either port, the constructor
            ' throws and init returns False, keeping any client assigned before the failure.
            sendingUdpClient = New UdpClient(54323)
            receivingUdpClient = New UdpClient(54322)
            ' With a 500 ms timeout, Receive throws instead of blocking forever when nothing
            ' arrives. ethernetTimeOutValue keeps the same figure so callers that lengthen the
            ' timeout can restore it.
            receivingUdpClient.Client.ReceiveTimeout = 500
            ethernetTimeOutValue = 500
            result = True
        Catch ex As Exception
            result = False
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Returns the EcuAddress setting when it is set, else the given built-in address.
    ''' </summary>
    Public Function EcuAddressOr(ByVal address As String) As String
        Return If(My.Settings.EcuAddress <> "", My.Settings.EcuAddress, address)
    End Function

    ''' <summary>
    ''' Runs the same discovery as FindTheEcu but returns the raw DecodeHello code. It has no
    ''' exception handling around Connect and does no follow-up reads or messages.
    ''' </summary>
    Public Function FindTheEcuTestMode() As Byte
        receivingUdpClient.Client.ReceiveTimeout = ethernetTimeOutValue
        ' myIpPort 1 searches by broadcast and 2 targets the static address. Any other value shows
        ' a message and still sends the hello through whatever connection the sender already has.
        Select Case myIpPort
            Case 1
                sendingUdpClient.Connect(EcuAddressOr("255.255.255.255"), 54323) ' connect to broadcast mode to search for the ecu
            Case 2
                sendingUdpClient.Connect(EcuAddressOr("169.254.112.101"), 54323) ' connect to static IP ECU, if version 3.3.1.1
            Case Else
                MsgBox("Unknown Port")
        End Select
        SendHello()
        Return DecodeHello()
    End Function

    Public Function FindTheEcu(Optional ByVal displayFoundFlag As Boolean = True) As Boolean
        Dim result As Boolean
        receivingUdpClient.Client.ReceiveTimeout = ethernetTimeOutValue
        ' These codes drive the Select below. 0 means not yet tried, 10 means Connect failed and
        ' its message was already shown, and 4 is assigned here. The remaining values come from
        ' DecodeHello.
        Dim decodeHelloResult As Byte = 0
        Select Case myIpPort
            Case 1
                Try
                    sendingUdpClient.Connect(EcuAddressOr("255.255.255.255"), 54323) ' connect to broadcast mode to search for the ecu
                Catch ex As Exception
                    decodeHelloResult = 10
                    frmMain.myMsgBox("Connection Error - No Network Found" & vbCrLf & vbCrLf & ex.Message, myMsgBoxType.Critical)
                End Try
            Case 2
                Try
                    sendingUdpClient.Connect(EcuAddressOr("169.254.112.101"), 54323) ' connect to static IP ECU, if version 3.3.1.1
                Catch ex As Exception
                    decodeHelloResult = 10 ' no route 
                    frmMain.myMsgBox("Connection Error - No network Found" & vbCrLf & vbCrLf & ex.Message, myMsgBoxType.Critical)
                End Try
            Case Else
                MsgBox("Unknown Port")
        End Select
        ' The hello is sent only when Connect did not fail. An unknown port also leaves the code
        ' at 0, so it sends as well.
        If decodeHelloResult = 0 Then
            SendHello()
            decodeHelloResult = DecodeHello()
        End If
        ' A broadcast search answered from the static address is reclassified as code 4. That code
        ' reports a connection error and asks for a direct connection instead of going online.
        If (decodeHelloResult = 1) And (myIpPort = 1) Then
            If destIpAddress = "169.254.112.101" Then
                decodeHelloResult = 4
            End If
        End If


        ' Both flags are cleared on every attempt so that a bootload or version-mismatch state
        ' from an earlier search does not linger.
        bootLoadModeFlag = False
        incorrectVersionModeFlag = False
        Select Case decodeHelloResult
            Case 1
                ' checkForValidVersion compares the p1/p2 version fields, and the messages below
                ' show the matching version strings.
                ReadVersion(True)
                If checkForValidVersion() Then
                    Dim msg As String
                    msg = "ECU Found!" & vbCrLf & "IP Address " & destIpAddress & vbCrLf
                    If displayFoundFlag Then
                        frmMain.myMsgBox(msg)
                    End If
                    ecuOnline = True
                Else
                    Dim expectedVersion As String
                    expectedVersion = versionString
                    If False Then
                        expectedVersion = expectedVersion & "." & padZeros(0, 2)
                    End If

                    incorrectVersionModeFlag = True
                    Dim msg As String
                    msg = "ECU Found!" & vbCrLf & "IP Address " & destIpAddress & vbCrLf
                    msg = msg & "Incorrect Version!" & vbCrLf & vbCrLf
                    msg = msg & "Expecting: " & expectedVersion & vbCrLf
                    ' A P2 string of all 255s marks a single-processor unit, so only the P1
                    ' version is listed as found.
                    If (p2VersionString = "255.255.255.255") Then ' single processor
                        msg = msg & "Found: " & p1VersionString & vbCrLf
                    Else
                        msg = msg & "Found: (P1) " & p1VersionString & vbCrLf
                        msg = msg & "Found: (P2) " & p2VersionString & vbCrLf
                    End If

                    ' On a version mismatch ecuOnline stays False, so GetEcuData is skipped below.
                    ' incorrectVersionModeFlag still tells callers the ECU was seen.
                    ecuOnline = False
                    frmMain.UpdateStatusBar()
                    frmMain.myMsgBox(msg, myMsgBoxType.Critical)
                End If
            Case 2
                frmMain.UpdateStatusBar()
                bootLoadModeFlag = True
                ecuOnline = False
                frmMain.myMsgBox("ECU found! (Bootload Mode)")
            Case 3
                ecuOnline = False
                frmMain.myMsgBox("ECU not found!", myMsgBoxType.Critical)
            Case 4
                ecuOnline = False
                frmMain.myMsgBox("ECU connection error! " & vbCrLf & "Please try a direct connection.", myMsgBoxType.Critical)
            Case 10
                ecuOnline = False
            Case Else
                ecuOnline = False
                frmMain.myMsgBox("ECU not found!", myMsgBoxType.Critical)
        End Select
        ' Only when online is the sender reconnected from the broadcast or static target to the
        ' exact responding address. Every read in GetEcuData then goes to that address.
        If ecuOnline = True Then
            sendingUdpClient.Connect(destIpAddress, 54323)
            GetEcuData()
        End If
        result = ecuOnline
        ' This copy is made on failure as well, so myIpAddress always holds the last
        ' destIpAddress.
        myIpAddress = destIpAddress ' save for later
        Return result
    End Function

    Public Function checkForValidVersion() As Boolean
        Dim result As Boolean = False
        If (p2VersionMajor = 255) And (p2VersionMinor = 255) And (p2VersionBuild = 255) And (p2VersionBuildSub = 255) Then

            'single processor
            singleProcessorFlag = True
            If p1VersionMajor = 3 Then
                If p1VersionMinor = 6 Then
                    If p1VersionBuild = 3 Then
                        If p1VersionBuildSub = 0 Then
                            result = True
                        End If
                    End If
                End If
            End If
        Else
            singleProcessorFlag = False
            If (p1VersionMajor = 3) And (p2VersionMajor = 3) Then
                If (p1VersionMinor = 6) And (p2VersionMinor = 6) Then
                    If (p1VersionBuild = 3) And (p2VersionBuild = 3) Then
                        If (p1VersionBuildSub = 0) And (p2VersionBuildSub = 0) Then
                            result = True
                        End If
                    End If
                End If
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' Returns True when the stored passwordArray is not the blank pattern and differs from the
    ''' bit-inverted myArray at any index. GetEcuData then prompts for a password. passwordArray may
    ''' hold at most 16 bytes, since its indexes are used on the 16-byte blank pattern.
    ''' </summary>
    Public Function CheckForPassword() As Boolean

        Dim DecodedPass As Byte
        Dim result, found As Boolean
        Dim test As New Integer
        Dim enCodedPass(0 To 15) As Byte
        found = False
        result = True
        ' GetBytes replaces the declared array. Eight spaces in UTF-16 give 16 bytes alternating
        ' 32 and 0, the pattern treated as no password.
        enCodedPass = System.Text.Encoding.Unicode.GetBytes(Space(8))
        For test = 0 To UBound(arrayData.passwordArray)
            DecodedPass = enCodedPass(test)
            If DecodedPass <> arrayData.passwordArray(test) Then
                found = True
            End If
        Next
        If found Then
            result = False
            For test = 0 To UBound(arrayData.passwordArray)
                ' Each stored byte is compared with the complement of the matching myArray byte.
                ' For example, myArray(0) = &H0F must match a stored &HF0.
                If ((255 Xor myArray(test)) <> arrayData.passwordArray(test)) Then
                    result = True
                End If
            Next
        End If
        ' result starts as True, so this explicit return is what makes a blank stored pattern
        ' answer False.
        If Not found Then Return False ' non equal determins a bad read
        Return result
    End Function

    Public Sub GetEcuData()
        ' counter advances after every attempted read, failed or not, so "Load Fail! (n)" gives
        ' the 1-based position of the failing step. If ReadExtraArray succeeds, ReadVersion
        ' succeeds and ReadOther fails, the message shows 3. If ReadExtraArray itself fails, it
        ' shows 0.
        Dim counter As Integer = 0
        Dim success As Boolean
        success = ReadExtraArray()
        If success Then
            counter = counter + 1
            Dim IsPasswordEasyFlag As Boolean = False
            ' The flag is reset on each load, and only a refused password prompt clears it.
            ' success stays True on every branch, so loading continues with reduced access.
            passwordValidFlag = True
            If IsPasswordEasyFlag = False Then
                If CheckForPassword() Then
                    If frmMain.AskForPassword() Then
                        success = True
                    Else
                        success = True
                        passwordValidFlag = False
                    End If
                Else
                    success = True
                End If
            Else
                success = True
            End If


            Dim readStartTime As Double
            Dim bDataRandom As Byte
            readStartTime = DateAndTime.Timer
            bDataRandom = &HE6
            ' Each read runs only while success is still True, so the first failure skips all
            ' later reads and leaves counter at that step.
            If success Then
                success = ReadVersion(True)
                counter += 1
            End If
            If success Then
                success = ReadOther()
                counter += 1
            End If
            If success Then
                success = ReadOtherTwo()
                counter += 1
            End If
            If success Then
                success = ReadUserData()
                counter += 1
            End If
            If success Then
                success = ReadPeakAndHold()
                counter += 1
            End If
            If success Then
                success = ReadBasicMode()
                counter += 1
            End If

            ' Indexed reads count one step per index: 8 PWM, 8 user arrays, 4 comp A, and later 2
            ' comp B and 4 H-bridge.
            For i = 0 To 7
                If success Then
                    success = ReadPwm(CByte(i))
                    counter += 1
                End If
            Next
            For i = 0 To 7
                If success Then
                    success = ReadUserArrays(CByte(i))
                    counter += 1
                End If
            Next
            For i = 0 To 3
                If success Then
                    success = ReadCompA(CByte(i))
                    counter += 1
                End If
            Next
            If success Then
                success = ReadFuelArray()
                counter += 1
            End If
            If success Then
                success = ReadIgnitionArray()
                counter += 1
            End If
            If success Then
                success = ReadDesiredLambdaArray()
                counter += 1
            End If
            If success Then
                success = ReadSwappedArrays()
                counter += 1
            End If

            If success Then
                success = ReadAfrCorrectionArray()
                counter += 1
            End If
            If success Then
                success = ReadRealTimeData()
                counter += 1
            End If
            If success Then
                success = ReadDataExpander()
                counter += 1
            End If

            If success Then
                success = ReadIdle()
                counter += 1
            End If

            If success Then
                success = ReadAccel()
                counter += 1
            End If

            If success Then
                success = readStarting()
                counter += 1
            End If

            If success Then
                success = readMaf()
                counter += 1
            End If

            If success Then
                success = ReadlaunchControl()
                counter += 1
            End If

            If success Then
                success = ReadUav()
                counter += 1
            End If

            If success Then
                success = ReadLambdaCorrectionFlagArray()
                counter += 1
            End If

            If success Then
                success = ReadChargeTime()
                counter += 1
            End If

            If success Then
                success = ReadDigitalInputComp()
                counter += 1
            End If


            For i = 0 To 1
                If success Then
                    success = ReadCompB(CByte(i))
                    counter += 1
                End If
            Next
            If success Then
                success = ReadEtc(0)
                counter += 1
            End If

            If success Then
                success = ReadOilInjection()
                counter += 1
            End If
            For i = 0 To 3
                If success Then
                    success = ReadHbridge(CByte(i))
                    counter += 1
                End If
            Next
            Dim dReadTime As Double
            dReadTime = DateAndTime.Timer - readStartTime
            If passwordValidFlag = False Then
                frmMain.UpdateStatusBar()
                frmMain.myMsgBox("Incorrect Password! " & vbCrLf & "You have reduced access to the ECU", myMsgBoxType.Critical)
            End If
        End If
        ' A failed load clears ecuOnline, but the frmMain setup calls below still run for both
        ' outcomes, as well as when ReadExtraArray fails.
        If success = False Then
            frmMain.myMsgBox("Load Fail! (" & counter & ")", myMsgBoxType.Critical)
            ecuOnline = False
        End If
        frmMain.enablePasswordFeatures()
        CheckForBadData()
        frmMain.setupPwmChecks()
        frmMain.setupHbridgeChecks()
        frmMain.setupMenus()
        frmMain.ConfigMonitorBasedOnHardware()
    End Sub

    ''' <summary>
    ''' Returns 0 when offline and 100000 when no six-byte reply arrives. Otherwise it returns the
    ''' big-endian status in bytes 4 and 5: bytes &amp;H01 and &amp;H02 give 258. dataChangedFlag is
    ''' cleared only on a six-byte reply.
    ''' </summary>
    Public Function SaveEcuData() As Long
        Dim dataToSend(4) As Byte
        Dim dataToReceive() As Byte
        Dim dummyArray(0) As Byte ' dummy var
        ' send
        dataToSend(0) = &H50
        dataToSend(1) = &H45
        dataToSend(2) = &H32
        dataToSend(3) = &H7B
        dataToSend(4) = 0

        If ecuOnline = True Then
            sendingUdpClient.Send(dataToSend, dataToSend.Length)
            ' specific way, wait for reply
            receivingUdpClient.Client.ReceiveTimeout = 25000

            frmMain.Cursor = Cursors.WaitCursor
            ' myaddress is the address that sent it to us
            Try
                ' A timeout throws, and the one-byte dummy then fails the length test, producing
                ' status 100000.
                dataToReceive = receivingUdpClient.Receive(myIpEndPoint)
            Catch
                dataToReceive = dummyArray
            End Try

            receivingUdpClient.Client.ReceiveTimeout = ethernetTimeOutValue
            frmMain.Cursor = Cursors.Default
            Dim statusCode As Long
            If dataToReceive.Length = 6 Then
                statusCode = dataToReceive(4) * &H100 + dataToReceive(5)
                dataChangedFlag = False
            Else
                statusCode = CLng(100000)
            End If
            Return statusCode
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Discards every queued datagram until Available reports zero, so the next Receive gets the
    ''' reply to the command about to be sent rather than an old one.
    ''' </summary>
    Public Sub clearInputBuffer()
        Dim dataToReceive() As Byte
        Dim nothingHere As Boolean = False
        Do Until nothingHere
            If receivingUdpClient.Available > 0 Then
                dataToReceive = receivingUdpClient.Receive(myIpEndPoint)
            Else
                nothingHere = True
            End If
        Loop
    End Sub

    ''' <summary>
    ''' The input buffer is flushed before sending, but no reply is read here; the reply is left for
    ''' DecodeHello. A send error marks the ECU offline.
    ''' </summary>
    Public Sub SendHello()
        Dim dataToSend(4) As Byte
        ' Send
        dataToSend(0) = &H50
        dataToSend(1) = &H45
        dataToSend(2) = &H68
        dataToSend(3) = &H7B
        dataToSend(4) = 0
        clearInputBuffer()
        Try
            sendingUdpClient.Send(dataToSend, dataToSend.Length)
            If frmDebug.Visible Then
                frmDebug.displaySendBlock("Hello", dataToSend)
            End If
        Catch ex As Exception
            frmMain.myMsgBox("Connection Error! " & vbCrLf & vbCrLf & ex.Message, myMsgBoxType.Critical)
            ecuOnline = False
        End Try
    End Sub

    Public Function sendEraseFram() As Boolean
        Dim dataToSend(6) As Byte
        Dim dataToReceive() As Byte
        Dim result As Boolean = False
        ' With no port chosen, the user is asked. Answer 3 selects the static address and answer 4
        ' the broadcast address. Any other answer leaves myIpPort at 0, so nothing is sent and
        ' False is returned.
        If myIpPort = 0 Then
            Dim answer As Integer
            answer = frmMain.myMsgBox("Search for ECU?", myMsgBoxType.FindEcu)
            If answer = 3 Then
                myIpPort = 2
                sendingUdpClient.Connect(EcuAddressOr("169.254.112.101"), 54323) ' connect to static IP ECU, if version 3.3.1.1
            End If
            If answer = 4 Then
                myIpPort = 1
                sendingUdpClient.Connect(EcuAddressOr("255.255.255.255"), 54323) ' connect to broadcast mode to search for the ecu
            End If
        End If
        If myIpPort <> 0 Then
            dataToSend(0) = &H50
            dataToSend(1) = &H45
            dataToSend(2) = &H30
            dataToSend(3) = &H7C
            dataToSend(4) = 0
            ' Two extra bytes make this a seven-byte frame, unlike the five-byte commands
            ' elsewhere.
            dataToSend(5) = 1
            dataToSend(6) = 9 ' 9 = sub 
            ' The override flag is raised only for the duration of the SendUdpData call and
            ' lowered right after. The outcome comes from CheckForOK on the reply.
            overRideEcuOnlineFlag = True
            dataToReceive = SendUdpData(dataToSend, -1)
            result = CheckForOK(dataToReceive)
            overRideEcuOnlineFlag = False
        Else
            result = False
        End If


        Return result
    End Function

    ''' <summary>
    ''' Follows the same port prompt and override-flag sequence as sendEraseFram, with a five-byte
    ''' command frame.
    ''' </summary>
    Public Function sendResetEeprom() As Boolean
        Dim dataToSend(4) As Byte
        Dim dataToReceive() As Byte
        Dim result As Boolean = False
        If myIpPort = 0 Then
            Dim answer As Integer
            answer = frmMain.myMsgBox("Search for ECU?", myMsgBoxType.FindEcu)
            If answer = 3 Then
                myIpPort = 2
                sendingUdpClient.Connect(EcuAddressOr("169.254.112.101"), 54323) ' connect to static IP ECU, if version 3.3.1.1
            End If
            If answer = 4 Then
                myIpPort = 1
                sendingUdpClient.Connect(EcuAddressOr("255.255.255.255"), 54323) ' connect to broadcast mode to search for the ecu
            End If
        End If
        If myIpPort <> 0 Then
            dataToSend(0) = &H50
            dataToSend(1) = &H45
            dataToSend(2) = &H2A
            dataToSend(3) = &H7B
            dataToSend(4) = 0
            overRideEcuOnlineFlag = True
            dataToReceive = SendUdpData(dataToSend, -1)
            result = CheckForOK(dataToReceive)
            overRideEcuOnlineFlag = False
        Else
            result = False
        End If


        Return result
    End Function


    ''' <summary>
    ''' The reboot command is sent only while online, and no reply is awaited or checked.
    ''' </summary>
    Public Sub SendReboot()
        Dim dataToSend(4) As Byte
        ' Send
        If ecuOnline Then
            dataToSend(0) = &H50
            dataToSend(1) = &H45
            dataToSend(2) = &H52
            dataToSend(3) = &H7B
            dataToSend(4) = 0
            sendingUdpClient.Send(dataToSend, dataToSend.Length)
        Else
            frmMain.myMsgBox("ECU must be online!")
        End If
    End Sub

    Public Function ReadRealTimeData() As Boolean
        Dim dataToSend(4) As Byte
        ' Send
        Dim dataToReceive() As Byte
        Dim dummyArray(0) As Byte
        ' result starts as ecuOnline, so when offline nothing is sent and False is returned.
        Dim result As Boolean = ecuOnline
        ' The sequence byte counts 254, 255, 0, 1, and so on, so consecutive requests carry
        ' different values in byte 3.
        If realTimeDataCounter < 255 Then
            realTimeDataCounter += 1
        Else
            realTimeDataCounter = 0
        End If
        dataToSend(0) = &H50
        dataToSend(1) = &H45
        dataToSend(2) = &HA ' command
        dataToSend(3) = realTimeDataCounter
        dataToSend(4) = 0
        If (ecuOnline = True) Then
            receivingUdpClient.Client.ReceiveTimeout = ethernetTimeOutValue
            Try
                sendingUdpClient.Send(dataToSend, dataToSend.Length)
            Catch ex As Exception
                frmMain.myMsgBox("Connection Error! " & vbCrLf & vbCrLf & ex.Message, myMsgBoxType.Critical)
                result = False
                ecuOnline = False
            End Try

            If result Then
                Try
                    dataToReceive = receivingUdpClient.Receive(myIpEndPoint)
                    result = True
                Catch
                    dataToReceive = dummyArray
                    Debug.Print("Real Time: No Data  TimeOut " & CStr(ethernetTimeOutValue))
                    result = False
                End Try
            Else
                dataToReceive = dummyArray
            End If

            If result Then
                ' Only an exact 600-byte reply is decoded. Longer replies return True without
                ' decoding, and shorter ones return False, including the one-byte dummy left after
                ' a timeout.
                If dataToReceive.Length = 600 Then
                    decodeRealTime(dataToReceive)
                Else
                    If dataToReceive.Length > 600 Then
                        Debug.Print("Try to recover")
                        result = True
                    Else
                        result = False
                    End If
                End If
            End If
        End If
        If result = False Then
            Debug.Print("ReadRealTimeData Fail")
        End If

        Return result
    End Function
    ''' <summary>
    ''' A variant expecting 256-byte replies that waits for queued data before reading.
    ''' waitingOnRealTimeDataFlag is True from just before the send until the method returns.
    ''' </summary>
    Public Function ReadRealTimeDataNew() As Boolean
        Dim dataToSend(4) As Byte
        ' Send
        Dim dataToReceive() As Byte
        Dim dummyArray(0) As Byte
        Dim result As Boolean = True
        Dim counter As Integer = 0
        dataToReceive = dummyArray
        If realTimeDataCounter < 255 Then
            realTimeDataCounter += 1
        Else
            realTimeDataCounter = 0
        End If
        dataToSend(0) = &H50
        dataToSend(1) = &H45
        dataToSend(2) = &HA ' command
        dataToSend(3) = realTimeDataCounter
        dataToSend(4) = 0
        If (ecuOnline = True) Then
            receivingUdpClient.Client.ReceiveTimeout = ethernetTimeOutValue
            waitingOnRealTimeDataFlag = True
            Try
                sendingUdpClient.Send(dataToSend, dataToSend.Length)
            Catch ex As Exception
                frmMain.myMsgBox("Connection Error! " & vbCrLf & vbCrLf & ex.Message, myMsgBoxType.Critical)
                result = False
                ecuOnline = False
            End Try
            Dim readOkFlag As Boolean = False
            counter = 0
            If result Then
                ' Waits until more than 10 bytes are queued or the wait gives up. The loop below
                ' then attempts Receive regardless of the outcome.
                waitForEthernetData(500)

                ' Stops at the first successful Receive or once counter exceeds 10, which means 11
                ' failed attempts. Each attempt is bounded by the receive timeout, with DoEvents
                ' in between to keep the UI responsive.
                While (readOkFlag = False)
                    Try
                        dataToReceive = receivingUdpClient.Receive(myIpEndPoint)
                        result = True
                        readOkFlag = True
                    Catch
                        result = False
                    End Try
                    If readOkFlag = False Then
                        Application.DoEvents()
                        counter = counter + 1
                        If counter > 10 Then
                            readOkFlag = True
                        End If
                    End If
                End While

            End If

            If result Then

                ' Applies the same length rule as ReadRealTimeData but with 256 bytes. Exactly 256
                ' is decoded, more returns True undecoded, and less returns False.
                If dataToReceive.Length = 256 Then
                    decodeRealTime(dataToReceive)
                Else
                    If dataToReceive.Length > 256 Then
                        Debug.Print("Try to recover")
                        result = True
                    Else
                        result = False
                    End If
                End If
            End If
        End If
        If result = False Then
            Debug.Print("ReadRealTimeData Fail")
        End If
        waitingOnRealTimeDataFlag = False
        Return result
    End Function

    ''' <summary>
    ''' Polls Available once after each Delay1(1) and returns True as soon as more than 10 bytes are
    ''' queued. It returns False after timeOut10Ms + 1 ticks, so 500 gives 501 ticks.
    ''' </summary>
    Private Function waitForEthernetData(ByVal timeOut10Ms As Integer) As Boolean
        Dim result As Boolean = False
        Dim timeOutValue As Long
        timeOutValue = timeOut10Ms
        Dim timeOutCounter As Long = 0
        Dim breakOutFlag As Boolean = False
        If receivingUdpClient.Available > 10 Then
            breakOutFlag = True
            result = True
        End If
        While breakOutFlag = False
            frmMain.Delay1(1)
            timeOutCounter += 1
            If timeOutCounter > timeOutValue Then
                breakOutFlag = True
                result = False
            End If
            ' Checked after the timeout test on the same tick, so data arriving on the final tick
            ' still returns True.
            If receivingUdpClient.Available > 10 Then
                breakOutFlag = True
                result = True
            End If
        End While
        ' Debug output appears only when the wait lasted more than one tick.
        If timeOutCounter > 1 Then
            Debug.Print("TimeOutCounter " & timeOutCounter)
        End If
        Return result

    End Function

End Module
