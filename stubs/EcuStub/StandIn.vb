' A stand-in for the ECU device, not the device: see Program.vb.

''' <summary>
''' The stand-in ECU. Start binds UDP address:54323 with address reuse (the program's own sender
''' holds 0.0.0.0:54323) and answers each request on a background thread, one reply to port 54322
''' of the sender, until Stop. Writes are kept in memory and answered OK; reads are answered from
''' what was written, with exactly the reply length the program checks.
''' </summary>
Public Class StandIn
    ''' <summary>
    ''' Firmware version answered by ReadVersion (0x11) for both processors: major, minor, build,
    ''' sub. The program accepts 3.6.3.0 only.
    ''' </summary>
    Public Version As Byte() = {3, 6, 3, 0}

    ''' <summary>
    ''' Every request received, in order, so a caller can see what the program sent.
    ''' </summary>
    Public ReadOnly Requests As New Collections.Concurrent.ConcurrentQueue(Of Byte())

    Private Shared ReadOnly Mac As Byte() = {&H2, &H45, 0, 0, 0, 1}
    ' 256 pages of 256 bytes, 21 samples of 12 bytes a page, 10 samples a second.
    Private Const LogMax As Integer = 65536
    ' Save-list byte 0 of the log: rpm, air and water temperature, TPS, MAP (real-time bytes 4-13).
    Private Const LogChannels As Byte = &H5D

    ''' <summary>
    ''' Reads answered from kept writes: "CMD LENGTH rx-rx=SOURCE:p ...". The reply is LENGTH bytes
    ''' and reply bytes rx..rx take the payload bytes from p on (p = packet index - 6) of the write
    ''' kept under SOURCE: two hex digits = that write command, four = command and index byte, a
    ''' trailing i = the command with the index byte of the request (byte 6). An entry without
    ''' "=SOURCE" keeps the previous one. Unmapped bytes stay zero.
    ''' </summary>
    Private Shared ReadOnly Reads As String() = {
        "04 654 4-653=2400:1", "05 654 4-653=2401:1", "06 654 4-653=2402:1", "12 654 4-653=24i:1",
        "4B 654 4-653=2403:1", "0F 654", "0E 656 4-655=1700:0", "0B 36", "10 16", "43 64",
        "13 400 6-399=26:0", "3C 64 5-63=27:0", "3D 64 5-20=28:0 21-36=1E:268",
        "3E 200 4-199=29i:1", "3F 100 4-99=2Bi:1", "41 250 4-249=54:0", "85 32 4-31=5Fi:0",
        "45 200 5-199=56:0", "47 350 5-349=57:0", "48 100 5-99=58:0", "4A 100 5-99=5A:0",
        "4D 100 5-99=5C:0", "4E 60 5-59=5D:0", "82 100 5-99=83:0", "4F 600 6-173=5E00:0",
        "44 300 5-134=23:0 135-141:170 143-174:138 175-176:177 177-189:180 190-205:209 206-221:193 222-254:225",
        "49 160 5-154=59:0 156-158:156",
        "08 700 5-21=1E:0 22:55 24:58 25-27:20 29-40:24 41:18 42:17 43-53:38 54-59:49 60:79 61:80 " &
        "62-95=1F:0 96-97=1E:56 98:94 99:95 101-106=25:47 108-111:53 112=1E:117 113:118 114=25:57 " &
        "115=1E:78 116-117:76 118-121:71 122:75 123-128:81 129-134:63 135-136=25:60 137-142=1E:302 " &
        "143:97 144-147:103 148-157:308 158:332 159:322 160:331 161-167=21:0 168=1E:98 169:59 " &
        "170-171:60 172-173:107 174-181:109 182:181 183:119 184:120 198-229=2C:0 230-279=2D:0 " &
        "280-293=1E:254 294-297:99 298-459=50:32 460-463:28 464-468=1E:87 469-470=25:58 471:62 " &
        "473-476=50:194 477-486=21:76 487-490=1E:298 491-563=53:74 564-568=1E:318 569-572=50:198 " &
        "573-580=1E:323 581-596=25:63",
        "09 700 15-64=21:7 65-166=22:0 168-176=1E:131 177-244=1F:34 246=1E:141 247:140 248=25:0 " &
        "249-250=21:86 251-282=25:3 283-286=1E:142 287:23 288-314:146 315-318=25:35 319-326=1E:173 " &
        "327:96 328-332:182 333=21:57 335:59 336-367=1E:187 368-391=20:0 395-405=1E:219 406-419=50:0 " &
        "420=53:147 422-423=50:18 424-425:16 426-429:20 430-436=1E:230 437-440=50:24 441-456=1E:237 " &
        "457-558=1F:102 559-566=25:39 567-582=21:60 583-655=53:0 656=1E:19 657=53:73"}

    Private Shared ReadOnly Maps As New Dictionary(Of Integer, String)

    ''' <summary>
    ''' Real-time values, one row each: reply offset, base, swing, period in seconds of the signed
    ''' 16-bit value base + swing * sin(2 pi t / period).
    ''' </summary>
    Private Shared ReadOnly Live As Integer(,) = {
        {4, 2000, 1500, 20},    ' rpm
        {6, 750, 50, 60},       ' air temperature, deg F x 10
        {8, 1800, 100, 90},     ' water temperature, deg F x 10
        {10, 200, 150, 20},     ' TPS, % x 10
        {12, 900, 400, 20},     ' MAP, psi x 100
        {14, 300, 100, 20},     ' fuel, ms x 100
        {17, 250, 50, 20},      ' ignition, deg x 10
        {19, 1380, 20, 5},      ' battery, V x 100
        {39, 1470, 0, 1},       ' barometer, psi x 100
        {60, 1000, 700, 20},    ' TPS, mV
        {62, 2500, 1500, 20},   ' duty, % x 100
        {113, 1000, 60, 7},     ' lambda 1 x 1000
        {116, 1000, 0, 1},      ' desired lambda x 1000
        {300, 1000, 60, 9}}     ' lambda 2 x 1000

    Private ReadOnly store As New Dictionary(Of Integer, Byte())
    Private ReadOnly clock As Diagnostics.Stopwatch = Diagnostics.Stopwatch.StartNew()
    Private ReadOnly log As New List(Of Byte)
    Private ReadOnly capture(9215) As Byte
    Private logging As Boolean = True
    Private logTime As Double
    Private hoursReset As Double
    Private etcMode As Byte = 2
    Private etcCounter As Byte
    Private own As Byte()
    Private sock As Socket
    Private worker As Threading.Thread
    Private running As Boolean

    Shared Sub New()
        ' ReadUserArrays takes each (type, channel) pair back as (channel, type).
        Dim user As String = "40 200 4-6=51i:1 75-82:72"
        For j As Integer = 0 To 16
            user &= String.Format(" {0}-{1}:{2} {3}-{4}:{5}", 7 + 4 * j, 8 + 4 * j, 6 + 4 * j, 9 + 4 * j, 10 + 4 * j, 4 + 4 * j)
        Next
        For Each r As String In Reads
            Maps(Convert.ToInt32(r.Substring(0, 2), 16)) = r.Substring(3)
        Next
        Maps(&H40) = user.Substring(3)
    End Sub

    Public Sub New()
        ' The extra array starts with bytes 507-651 erased: no notes, no password.
        Dim extra(651) As Byte
        For i As Integer = 507 To 651
            extra(i) = &HFF
        Next
        store(&H1700) = extra
    End Sub

    ''' <summary>
    ''' Binds UDP address:54323 (SO_REUSEADDR set before the bind) and starts answering.
    ''' </summary>
    Public Sub Start(ByVal address As String)
        own = IPAddress.Parse(address).GetAddressBytes()
        sock = New Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp)
        sock.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, True)
        sock.Bind(New IPEndPoint(IPAddress.Parse(address), 54323))
        sock.ReceiveTimeout = 200
        running = True
        worker = New Threading.Thread(AddressOf Serve)
        worker.IsBackground = True
        worker.Start()
    End Sub

    ''' <summary>
    ''' Stops answering and frees the port. Kept writes stay for a later Start.
    ''' </summary>
    Public Sub [Stop]()
        running = False
        worker.Join()
        sock.Close()
    End Sub

    Private Sub Serve()
        Dim buffer(65535) As Byte
        Do While running
            Dim from As EndPoint = New IPEndPoint(IPAddress.Any, 0)
            Dim n As Integer
            Try
                n = sock.ReceiveFrom(buffer, from)
            Catch ex As SocketException
                Continue Do ' receive timeout: check running again
            End Try
            Dim rq(n - 1) As Byte
            Array.Copy(buffer, rq, n)
            Requests.Enqueue(rq)
            Dim sender As IPAddress = CType(from, IPEndPoint).Address
            Try
                Dim rx As Byte() = Answer(rq, sender)
                If rx IsNot Nothing Then sock.SendTo(rx, New IPEndPoint(sender, 54322))
            Catch ex As Exception
                ' A request shorter than its layout gets no reply, as a timeout.
            End Try
        Loop
    End Sub

    ''' <summary>
    ''' The reply to one request, or Nothing for none.
    ''' </summary>
    Private Function Answer(ByVal rq As Byte(), ByVal sender As IPAddress) As Byte()
        Dim now As Double = clock.Elapsed.TotalSeconds
        Dim rx As Byte() = Nothing
        Dim rt(599) As Byte
        Record(now)
        Fill(rt, now)
        Select Case rq(2)
            Case &H52   ' reboot
                Return Nothing
            Case &H68   ' hello: "E1" = application running, own address, MAC
                rx = Reply(rq, 16)
                rx(3) = 0
                rx(4) = AscW("E"c)
                rx(5) = AscW("1"c)
                own.CopyTo(rx, 6)
                Mac.CopyTo(rx, 10)
            Case &H11   ' version: hardware id 0, P1 major/minor/build at 6-8 and sub at 13, P2 at 9-12
                rx = Reply(rq, 64)
                Array.Copy(Version, 0, rx, 6, 3)
                Array.Copy(Version, 0, rx, 9, 4)
                rx(13) = Version(3)
            Case &HA    ' real-time packet
                rx = Reply(rq, 600)
                Array.Copy(rt, 4, rx, 4, 596)
            Case &H46   ' tracer: ignition and fuel lookups of the real-time packet
                rx = Reply(rq, 12)
                Array.Copy(rt, 49, rx, 4, 4)
                Array.Copy(rt, 240, rx, 8, 4)
            Case &H31   ' event counters: one power-on, running seconds since start and since the last reset
                rx = Reply(rq, 200)
                Put16(rx, 147, 1)
                BitConverter.GetBytes(CUInt(now)).CopyTo(rx, 149)
                BitConverter.GetBytes(CUInt(now - hoursReset)).CopyTo(rx, 153)
            Case &H30   ' reset counters: flag 4 = hour meter, flag 6 answers 1, 0x55
                If rq(6) = 4 Then hoursReset = now
                If rq(6) = 6 Then
                    rx = Reply(rq, 6)
                    rx(4) = 1
                    rx(5) = &H55
                End If
            Case &H76   ' verify IP: own address, then the sender's
                rx = Reply(rq, 12)
                own.CopyTo(rx, 4)
                sender.GetAddressBytes().CopyTo(rx, 8)
            Case &H84   ' special diagnostics: data acquisition online, MAC
                rx = Reply(rq, 20)
                rx(9) = If(logging, 1, 0)
                Mac.CopyTo(rx, 13)
            Case &H79   ' start trigger diagnostics: capture 1152 samples of a 36-1 wheel at the current rpm
                For k As Integer = 0 To 1151
                    Dim tooth As Integer = (k \ 2) Mod 36
                    capture(8 * k) = If(k Mod 2 = 0 AndAlso tooth <> 35, 1, 0)             ' crank
                    capture(8 * k + 1) = If(tooth = 0 AndAlso (k \ 72) Mod 2 = 0, 1, 0)     ' cam, every other rev
                    capture(8 * k + 2) = If(tooth < 6, 1, 0)                                ' injector
                    capture(8 * k + 4) = If(tooth >= 30 AndAlso tooth < 33, 1, 0)           ' coil
                    capture(8 * k + 5) = tooth
                    capture(8 * k + 6) = rt(4)
                    capture(8 * k + 7) = rt(5)
                Next
            Case &H78   ' stop trigger diagnostics: sample ticks, event; the blocks are read before it
                rx = Reply(rq, 50)
                rx(8) = 99      ' sample ticks - 1 (100 us); wrap index 16-17 stays 0
                rx(15) = 1
            Case &H7A, &H7B ' trigger capture block rq(6) of 512 bytes
                rx = Reply(rq, 560)
                Put16(rx, 4, 1152)
                Array.Copy(capture, rq(6) * 512, rx, 6, 512)
            Case &HA0   ' data-acquisition directory: word n = first page of log n; log 0, the only one, starts at 0
                rx = Reply(rq, 306)
            Case &HA6   ' data-acquisition header section rq(6) of 4: its marker; section 0 has log 0 and its save list
                rx = Reply(rq, 264)
                rx(4) = CByte(&HAA + &H11 * rq(6))
                rx(5) = CByte(&H55 + &H11 * rq(6))
                If rq(6) = 0 Then rx(7) = LogChannels
            Case &HA1   ' data-acquisition page (bytes 6-7) * 16 + byte 9
                rx = Reply(rq, 264)
                Dim first As Integer = ((rq(6) * 256 + rq(7)) * 16 + rq(9)) * 256
                For i As Integer = 0 To 255
                    If first + i < log.Count Then rx(4 + i) = log(first + i)
                Next
            Case &HA3   ' data-acquisition status: memory ready, recording event
                rx = Reply(rq, 6)
                rx(5) = If(logging, 1, 0)
            Case &HA2, &HA5 ' erase the log
                log.Clear()
                logTime = now
            Case &HA4   ' start/stop recording
                logging = Not logging
                logTime = now
            Case &HC8   ' ETC: mode 2 application / 1 boot loader, 0xAA marker
                rx = Reply(rq, 16)
                rx(3) = etcMode
                rx(15) = &HAA
            Case &HC9   ' ETC command rq(6): 106 = status, whose counter moves on after each other command
                If rq(6) = 106 Then
                    rx = Reply(rq, 16)
                    rx(6) = etcCounter
                    rx(7) = 1
                Else
                    etcCounter = CByte((etcCounter + 1) And &HFF)
                    If rq(6) = 104 Then etcMode = 1 ' reboot/jump: the boot loader runs
                End If
            Case &HCB   ' ETC real time: online, battery
                rx = Reply(rq, 100)
                rx(48) = 1
                Array.Copy(rt, 19, rx, 51, 2)
            Case Else
                If Maps.ContainsKey(rq(2)) Then Return FromMap(rq, Maps(rq(2)))
                Keep(rq)
        End Select
        If rx Is Nothing Then   ' OK
            rx = Reply(rq, 6)
            rx(4) = &H5A
            rx(5) = &H5A
        End If
        Return rx
    End Function

    ''' <summary>
    ''' A reply of the given length starting with the request's first four bytes.
    ''' </summary>
    Private Shared Function Reply(ByVal rq As Byte(), ByVal length As Integer) As Byte()
        Dim rx(length - 1) As Byte
        Array.Copy(rq, rx, 4)
        Return rx
    End Function

    Private Function FromMap(ByVal rq As Byte(), ByVal map As String) As Byte()
        Dim parts As String() = map.Split(" "c)
        Dim rx As Byte() = Reply(rq, CInt(parts(0)))
        Dim source As String = ""
        For e As Integer = 1 To parts.Length - 1
            Dim range As String = parts(e).Substring(0, parts(e).IndexOf(":"c))
            Dim p As Integer = CInt(parts(e).Substring(range.Length + 1))
            If range.Contains("=") Then
                source = range.Substring(range.IndexOf("="c) + 1)
                range = range.Substring(0, range.IndexOf("="c))
            End If
            Dim key As Integer = Convert.ToInt32(source.TrimEnd("i"c), 16)
            If source.EndsWith("i") Then
                key = key * 256 + rq(6)
            ElseIf source.Length = 2 Then
                key = key * 256
            End If
            Dim ends As String() = range.Split("-"c)
            For r As Integer = CInt(ends(0)) To CInt(ends(ends.Length - 1))
                rx(r) = Stored(key, p + r - CInt(ends(0)))
            Next
        Next
        Return rx
    End Function

    ''' <summary>
    ''' Keeps a write's payload under its command (and index byte for indexed writes). Table,
    ''' extra-array and ETC writes go into the image their reads answer from.
    ''' </summary>
    Private Sub Keep(ByVal rq As Byte())
        Dim c As Integer = rq(2)
        Select Case c
            Case &H14 To &H16   ' active fuel/ignition/lambda table: rows p0-p1, columns p2-p3, cells row by row
                Dim width As Integer = rq(9) - rq(8) + 1
                For row As Integer = rq(6) To rq(7)
                    Put(&H2400 + c - &H14, 1 + row * 25 + rq(8), rq, 10 + (row - rq(6)) * width, width)
                Next
            Case &H17   ' extra array, indexes p0-1 to p2-3
                Put(&H1700, rq(6) * 256 + rq(7), rq, 10, rq(8) * 256 + rq(9) - (rq(6) * 256 + rq(7)) + 1)
            Case &H5B   ' active correction-flag table
                Put(&H2403, 1, rq, 6, 650)
            Case &H5E   ' ETC record p0: index byte and 7 data bytes
                Put(&H5E00, 8 * rq(6), rq, 6, 8)
            Case &H24, &H29, &H2B, &H34, &H51, &H5F
                Put(c * 256 + rq(6), 0, rq, 6, rq.Length - 6)
            Case Else
                Put(c * 256, 0, rq, 6, rq.Length - 6)
        End Select
    End Sub

    Private Sub Put(ByVal key As Integer, ByVal at As Integer, ByVal src As Byte(), ByVal from As Integer, ByVal count As Integer)
        count = Math.Min(count, src.Length - from)
        If count <= 0 Then Return
        Dim a As Byte() = Nothing
        If Not store.TryGetValue(key, a) Then a = New Byte() {}
        If a.Length < at + count Then ReDim Preserve a(at + count - 1)
        Array.Copy(src, from, a, at, count)
        store(key) = a
    End Sub

    Private Function Stored(ByVal key As Integer, ByVal p As Integer) As Byte
        Dim a As Byte() = Nothing
        If store.TryGetValue(key, a) AndAlso p < a.Length Then Return a(p)
        Return 0
    End Function

    ''' <summary>
    ''' The real-time packet at t seconds after start.
    ''' </summary>
    Private Sub Fill(ByVal rx As Byte(), ByVal t As Double)
        For i As Integer = 0 To Live.GetUpperBound(0)
            Put16(rx, Live(i, 0), CInt(Live(i, 1) + Live(i, 2) * Math.Sin(2 * Math.PI * t / Live(i, 3))))
        Next
        Dim load As Integer = Math.Min((rx(12) * 256 + rx(13)) \ 60, 24)
        Dim rpm As Integer = Math.Min((rx(4) * 256 + rx(5)) \ 500, 23)
        rx(48) = &H3    ' systemStatus1: 0x01 running (clear = reboot detected), 0x02 co-processor OK
        rx(53) = &H5    ' p2SystemStatus: 0x01 valid configuration, 0x04 valid state
        rx(57) = &HFF   ' digitalOutputEnable1 and 2: every digital output enabled, none tripped
        rx(58) = &HFF
        For Each at As Integer In {49, 240}     ' ignition and fuel lookups: load1, load2, rpm1, rpm2
            rx(at) = load
            rx(at + 1) = load + 1
            rx(at + 2) = rpm
            rx(at + 3) = rpm + 1
        Next
        Put16(rx, 126, CInt(t * 10) And &HFFFF)     ' time counter
        Dim page As Integer = Math.Max(Pages() - 1, 0)  ' data-acquisition page being written: sub-sector, sub-sub-sector
        Put16(rx, 506, page \ 16)
        rx(508) = CByte(page Mod 16)
    End Sub

    ''' <summary>
    ''' Appends to the log the samples due up to now, every 100 ms: the time counter (800 a second)
    ''' and real-time bytes 4-13. A page ends with 4 erased bytes after its 21 samples.
    ''' </summary>
    Private Sub Record(ByVal now As Double)
        Dim sample(599) As Byte
        Do While logging AndAlso logTime <= now AndAlso log.Count < LogMax
            Fill(sample, logTime)
            If log.Count Mod 256 = 252 Then log.AddRange({&HFF, &HFF, &HFF, &HFF})
            Put16(sample, 2, CInt(logTime * 800) And &HFFFF)
            For i As Integer = 2 To 13
                log.Add(sample(i))
            Next
            logTime += 0.1
        Loop
    End Sub

    Private Function Pages() As Integer
        Return (log.Count + 255) \ 256
    End Function

    Private Shared Sub Put16(ByVal rx As Byte(), ByVal at As Integer, ByVal value As Integer)
        rx(at) = CByte((value >> 8) And &HFF)
        rx(at + 1) = CByte(value And &HFF)
    End Sub
End Class
