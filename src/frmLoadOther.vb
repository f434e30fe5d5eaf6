''' <summary>
''' Lets the user pick a binary file for one of two module types, chosen by the shared FileLoadType
''' value, check it, and write it to the device through sendEtcCommand and sendEtcWriteFlash.
''' Loading the form raises ecuUpdateCodeFlag, closes other windows and lays out the controls, and
''' closing it lowers the flag again. The Browse button saves the chosen path in the shared file
''' name for the current type. The Update button then runs a fixed sequence: confirm, validate the
''' file, check the device mode, erase, set up the flash and send the file record by record.
''' Progress and status lines build up in infoText through updateInfoText, and checkBinaryFile
''' guards both the pre-check and the transfer.
''' </summary>
Public Class frmLoadOther
    Private fileNameText As TextBox
    Private myOpenFileDialog As OpenFileDialog
    Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Places the controls top to bottom with 10 px left margins and 15 px gaps, then sizes
    ''' infoText to the rest of the window. The OpenFileDialog is created here, so
    ''' BrowseButton_Click relies on Load having run first. The text box starts with the path
    ''' already stored for the current module type.
    ''' </summary>
    Private Sub setupWindow()
        BrowseButton.Location = New Point(10, 10)
        FileTextBox.Location = New Point(BrowseButton.Right + 10, BrowseButton.Top + LabelToTextBoxOffset)
        updateButton.Location = New Point(10, BrowseButton.Bottom + 15)
        infoText.Location = New Point(10, updateButton.Bottom + 15)
        moveForm()

        myOpenFileDialog = New OpenFileDialog
        With myOpenFileDialog
        End With
        Select Case FileLoadType
            Case FileLoadTypes.etc
                FileTextBox.Text = etcFirmwareUpdateFileName
            Case FileLoadTypes.vvc
                FileTextBox.Text = vvcFirmwareUpdateFileName
        End Select

    End Sub

    ''' <summary>
    ''' Stretches infoText to the client width minus 10 px on each side, and from its top down to 20
    ''' px above updateButton.Bottom subtracted from the client height. For example a 400 x 300
    ''' client area with updateButton.Bottom at 60 gives a 380 x 220 box. Resize calls this again so
    ''' the text area follows the window.
    ''' </summary>
    Private Sub moveForm()
        infoText.Width = ClientSize.Width - 20
        infoText.Height = ClientSize.Height - updateButton.Bottom - 20
    End Sub

    ''' <summary>
    ''' Preloads the dialog with the stored path for the current type. The stored path changes only
    ''' on OK, but the text box is rewritten either way, so cancelling just shows the previous
    ''' choice again.
    ''' </summary>
    Private Sub BrowseButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BrowseButton.Click
        Select Case FileLoadType
            Case FileLoadTypes.etc
                myOpenFileDialog.FileName = etcFirmwareUpdateFileName
                myOpenFileDialog.Filter = "peb (*.peb)|*.peb| All Files (*.*)|*.*"
                If myOpenFileDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
                    etcFirmwareUpdateFileName = myOpenFileDialog.FileName
                End If
                FileTextBox.Text = etcFirmwareUpdateFileName
            Case FileLoadTypes.vvc
                myOpenFileDialog.FileName = vvcFirmwareUpdateFileName
                myOpenFileDialog.Filter = "peb (*.peb)|*.peb| All Files (*.*)|*.*"
                If myOpenFileDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
                    vvcFirmwareUpdateFileName = myOpenFileDialog.FileName
                End If
                FileTextBox.Text = vvcFirmwareUpdateFileName
        End Select

    End Sub

    Private Sub frmLoadEtc_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ecuUpdateCodeFlag = False
    End Sub

    ''' <summary>
    ''' Raises ecuUpdateCodeFlag and asks frmMain to close its other windows before laying out this
    ''' one; FormClosed lowers the flag again.
    ''' </summary>
    Private Sub frmLoadEtc_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ecuUpdateCodeFlag = True
        frmMain.CloseAllWindows()
        setupWindow()
    End Sub

    ''' <summary>
    ''' Reads the whole file and runs checkBinaryFile on its bytes. If opening or reading fails, the
    ''' error is shown and a two-element array (UBound 1) is used instead. checkBinaryFile rejects
    ''' that array because it needs a UBound of at least 100, so the function returns False rather
    ''' than throwing.
    ''' </summary>
    Private Function checkForValidFile(ByVal fileName As String) As Boolean
        Dim myFile As System.IO.FileInfo
        Dim FileBytes() As Byte
        Dim valid As Boolean = False

        myFile = New System.IO.FileInfo(fileName)

        Try
            Using reader As New System.IO.BinaryReader(myFile.OpenRead())
                FileBytes = reader.ReadBytes(myFile.Length)
            End Using
        Catch ex As Exception
            MsgBox("File Error!" & vbCrLf & vbCrLf & ex.Message)
            ReDim FileBytes(1)
            FileBytes(1) = 0
        End Try

        valid = checkBinaryFile(FileBytes)

        checkForValidFile = valid
    End Function

    ''' <summary>
    ''' Writes one status line for the current module type: not found, in bootload mode, or found
    ''' with its version. For the version case the string is rebuilt first by fixEtcVersionString,
    ''' which switches on FileLoadType itself and so also formats the vvc string. The found and
    ''' bootload flags are read as they stand, so callers run findTheEtc first.
    ''' </summary>
    Private Sub checkForMode()
        Select Case FileLoadType
            Case FileLoadTypes.etc
                If etcFoundFlag = True Then
                    If etcBootLoadModeFlag = True Then
                        updateInfoText("ETC Found: BootloadMode")
                    Else
                        fixEtcVersionString()
                        updateInfoText("ETC Found: Version " & etcVersionString)
                    End If
                Else
                    updateInfoText("ETC NOT Found")
                End If

            Case FileLoadTypes.vvc
                If vvcFoundFlag = True Then
                    If vvcBootLoadModeFlag = True Then
                        updateInfoText("VVC Found: BootloadMode")
                    Else
                        fixEtcVersionString()
                        updateInfoText("VVC Found: Version " & vvcVersionString)
                    End If
                Else
                    updateInfoText("VVC NOT Found")
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Builds the dotted version text for the current type from its numeric parts. The major number
    ''' is used as is, and minor and build each go through padZeros with width 2. A fourth sub-build
    ''' part is added only when it is nonzero. For example sub 0 yields three parts joined by two
    ''' dots, while sub 4 adds a third dot and the padded 4.
    ''' </summary>
    Public Sub fixEtcVersionString()
        Dim tempStr(6) As String

        Select Case FileLoadType
            Case FileLoadTypes.etc
                If etcVersionBuildSub = 0 Then
                    tempStr(0) = etcVersionMajor
                    tempStr(1) = "."
                    tempStr(2) = padZeros(etcVersionMinor, 2)
                    tempStr(3) = "."
                    tempStr(4) = padZeros(etcVersionBuild, 2)

                    etcVersionString = tempStr(0) & tempStr(1) & tempStr(2) & tempStr(3) & tempStr(4)
                Else
                    tempStr(0) = etcVersionMajor
                    tempStr(1) = "."
                    tempStr(2) = padZeros(etcVersionMinor, 2)
                    tempStr(3) = "."
                    tempStr(4) = padZeros(etcVersionBuild, 2)
                    tempStr(5) = "."
                    tempStr(6) = padZeros(etcVersionBuildSub, 2)

                    etcVersionString = tempStr(0) & tempStr(1) & tempStr(2) & tempStr(3) & tempStr(4) & tempStr(5) & tempStr(6)
                End If
            Case FileLoadTypes.vvc
                If vvcVersionBuildSub = 0 Then
                    tempStr(0) = vvcVersionMajor
                    tempStr(1) = "."
                    tempStr(2) = padZeros(vvcVersionMinor, 2)
                    tempStr(3) = "."
                    tempStr(4) = padZeros(vvcVersionBuild, 2)

                    vvcVersionString = tempStr(0) & tempStr(1) & tempStr(2) & tempStr(3) & tempStr(4)
                Else
                    tempStr(0) = vvcVersionMajor
                    tempStr(1) = "."
                    tempStr(2) = padZeros(vvcVersionMinor, 2)
                    tempStr(3) = "."
                    tempStr(4) = padZeros(vvcVersionBuild, 2)
                    tempStr(5) = "."
                    tempStr(6) = padZeros(vvcVersionBuildSub, 2)

                    vvcVersionString = tempStr(0) & tempStr(1) & tempStr(2) & tempStr(3) & tempStr(4) & tempStr(5) & tempStr(6)
                End If

        End Select
    End Sub

    Private Sub frmLoadEtc_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Resize
        moveForm()
    End Sub

    ''' <summary>
    ''' Appends the text plus a line break to infoText; with clearScreen True the box is emptied
    ''' first. Every caller here passes False or nothing, so the log keeps growing across update
    ''' attempts.
    ''' </summary>
    Private Sub updateInfoText(ByVal tmpstr As String, Optional ByVal clearScreen As Boolean = False)
        If clearScreen = True Then
            infoText.Text = ""
        End If
        infoText.AppendText(tmpstr & vbCrLf)
    End Sub

    ''' <summary>
    ''' Dispatches to the update routine for the current type; any other FileLoadType does nothing.
    ''' </summary>
    Private Sub updateButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles updateButton.Click
        Select Case FileLoadType
            Case FileLoadTypes.etc
                updateEtc()
            Case FileLoadTypes.vvc
                updateVvc()
        End Select
    End Sub

    ''' <summary>
    ''' Runs the full update for the vvc type. Apart from the file name and the messages from
    ''' checkForMode, it follows the same command sequence as updateEtc, using the same
    ''' sendEtcCommand calls and etcProcessorMode value. The cursor reset and status bar refresh at
    ''' the end run on every path, including when the user answers No.
    ''' </summary>
    Private Sub updateVvc()
        Dim tmpResult As Boolean = False
        Dim result As myMsgBoxAnswer

        result = frmMain.myMsgBox("All tuning data will be erased! Be sure to save your tuning file to the PC before continuing." & vbCrLf & "Proceed with Update?", myMsgBoxType.YesNo)

        If result = myMsgBoxAnswer.Yes Then

            ' Cleared as soon as the user confirms, even if the file later proves missing or
            ' invalid.
            dataChangedFlag = False

            ' A blank or whitespace-only name stops here with a prompt, before any command reaches
            ' the device.
            If Trim(vvcFirmwareUpdateFileName) = "" Then
                frmMain.myMsgBox("Please select a file?", myMsgBoxType.Ok)
            Else
                If checkForValidFile(vvcFirmwareUpdateFileName) = True Then
                    ' Turn on the hour glass
                    frmMain.Cursor = Cursors.WaitCursor

                    ' The handshake sends a command, waits, locates the device and reports its
                    ' mode before requesting program mode. etcProcessorMode is then tested, so it
                    ' reflects whatever these commands left in it.
                    sendEtcCommand(Commands.etcCommand)

                    ' Delay in an hour glass proceedure
                    frmMain.Delay(2)

                    ' Make sure we are dealing with the correct etc
                    findTheEtc()

                    ' Check to see if we are connected to an ETC and what mode we are in
                    checkForMode()

                    ' Set the processor to load mode
                    sendEtcCommand(Commands.etcProgramMode)

                    ' A mode of 2 triggers exactly one jump-and-retry round: jump command, longer
                    ' delay, then the same handshake again. Whatever mode results from that round
                    ' decides the next step.
                    If etcProcessorMode = 2 Then
                        ' We are NOT in program mode so send it to program mode
                        sendEtcCommand(Commands.etcJumpCommand)

                        ' Delay for 1 second
                        frmMain.Delay(10)

                        ' Flush the serial port!!!
                        sendEtcCommand(Commands.etcCommand)

                        ' Delay in an hour glass proceedure
                        frmMain.Delay(2)

                        ' Make sure we are dealing with the correct etc
                        findTheEtc()

                        ' Check to see if we are connected to an ETC and what mode we are in
                        checkForMode()

                        ' Set the processor to load mode
                        sendEtcCommand(Commands.etcProgramMode)
                    End If


                    ' tmpResult is still False here, so the erase path runs only when the
                    ' processor reports mode 1; otherwise the flow drops straight to Fail.
                    If etcProcessorMode = 1 Or tmpResult = True Then
                        updateInfoText("Wait for Flash Erase", False)
                        sendEtcCommand(Commands.etcProgramModeErase)

                        ' The counter is read at call time, right after the erase command, and
                        ' waitForResponse polls until it changes. Each step runs only if the
                        ' previous one succeeded, so tmpResult ends True only after erase, flash
                        ' setup and the file transfer all succeed.
                        tmpResult = waitForResponse(realTimeData.etcStatusCounter)

                        If tmpResult = True Then
                            updateInfoText("Flash Setup")
                            sendEtcCommand(Commands.etcProgramFlashSetup)
                            tmpResult = waitForResponse(realTimeData.etcStatusCounter)
                        End If

                        If tmpResult = True Then
                            updateInfoText("Sending File")
                            tmpResult = ReadBinaryFile()
                        End If
                    End If

                    updateInfoText("" & vbCrLf & vbCrLf)

                    ' tmpResult holds the erase, flash-setup and transfer results.
                    If tmpResult = True Then
                        updateInfoText("  Success!!")
                    Else
                        updateInfoText("  Fail!")
                    End If

                Else
                    frmMain.myMsgBox("Invalid File!", myMsgBoxType.Critical)
                End If
            End If
        End If

        ' Turn off the hour glass
        frmMain.Cursor = Cursors.Default

        'Update the status box on the main screen
        frmMain.UpdateStatusBar()
    End Sub


    ''' <summary>
    ''' Same sequence as updateVvc, but for the etc type and its stored file name.
    ''' </summary>
    Private Sub updateEtc()
        Dim tmpResult As Boolean = False
        Dim result As myMsgBoxAnswer

        result = frmMain.myMsgBox("All tuning data will be erased! Be sure to save your tuning file to the PC before continuing." & vbCrLf & "Proceed with Update?", myMsgBoxType.YesNo)

        If result = myMsgBoxAnswer.Yes Then

            dataChangedFlag = False

            If Trim(etcFirmwareUpdateFileName) = "" Then
                frmMain.myMsgBox("Please select a file?", myMsgBoxType.Ok)
            Else
                If checkForValidFile(etcFirmwareUpdateFileName) = True Then
                    ' Turn on the hour glass
                    frmMain.Cursor = Cursors.WaitCursor

                    sendEtcCommand(Commands.etcCommand)

                    ' Delay in an hour glass proceedure
                    frmMain.Delay(2)

                    ' Make sure we are dealing with the correct etc
                    findTheEtc()

                    ' Check to see if we are connected to an ETC and what mode we are in
                    checkForMode()

                    ' Set the processor to load mode
                    sendEtcCommand(Commands.etcProgramMode)

                    If etcProcessorMode = 2 Then
                        ' We are NOT in program mode so send it to program mode
                        sendEtcCommand(Commands.etcJumpCommand)

                        ' Delay for 1 second
                        frmMain.Delay(10)

                        ' Flush the serial port!!!
                        sendEtcCommand(Commands.etcCommand)

                        ' Delay in an hour glass proceedure
                        frmMain.Delay(2)

                        ' Make sure we are dealing with the correct etc
                        findTheEtc()

                        ' Check to see if we are connected to an ETC and what mode we are in
                        checkForMode()

                        ' Set the processor to load mode
                        sendEtcCommand(Commands.etcProgramMode)
                    End If


                    If etcProcessorMode = 1 Or tmpResult = True Then
                        updateInfoText("Wait for Flash Erase", False)
                        sendEtcCommand(Commands.etcProgramModeErase)

                        tmpResult = waitForResponse(realTimeData.etcStatusCounter)

                        If tmpResult = True Then
                            updateInfoText("Flash Setup")
                            sendEtcCommand(Commands.etcProgramFlashSetup)
                            tmpResult = waitForResponse(realTimeData.etcStatusCounter)
                        End If

                        If tmpResult = True Then
                            updateInfoText("Sending File")
                            tmpResult = ReadBinaryFile()
                        End If
                    End If

                    updateInfoText("" & vbCrLf & vbCrLf)

                    ' tmpResult holds the erase, flash-setup and transfer results.
                    If tmpResult = True Then
                        updateInfoText("  Success!!")
                    Else
                        updateInfoText("  Fail!")
                    End If

                Else
                    frmMain.myMsgBox("Invalid File!", myMsgBoxType.Critical)
                End If
            End If
        End If

        ' Turn off the hour glass
        frmMain.Cursor = Cursors.Default

        'Update the status box on the main screen
        frmMain.UpdateStatusBar()
    End Sub

    ''' <summary>
    ''' Sends status commands until realTimeData.etcStatusCounter differs from the value passed in,
    ''' returning True on a change. The caller takes that value as a snapshot, so it must be read
    ''' before the awaited operation completes. With the default maxDelay of 10, the loop sends at
    ''' most 10 status commands with nine Delay(10) pauses between them, then returns False.
    ''' </summary>
    Private Function waitForResponse(ByVal counter As Byte, Optional ByVal maxDelay As Integer = 10) As Boolean
        Dim flag As Boolean = False
        Dim done As Boolean = False
        Dim loopCountr As Integer = 0

        While (done = False)
            sendEtcCommand(Commands.etcStatus)
            If realTimeData.etcStatusCounter <> counter Then
                'the erase is done
                flag = True
                done = True
            Else
                loopCountr += 1
                If loopCountr < maxDelay Then
                    frmMain.Delay(1 * 10)
                Else
                    'default to a failure
                    done = True
                End If
            End If

        End While

        Debug.Print("WaitForResponse " & flag & " " & done & " " & loopCountr)
        waitForResponse = flag
    End Function

    ''' <summary>
    ''' Re-reads the file for the current type, checks it again, then walks the records starting at
    ''' byte 100 and sends each one through sendEtcWriteFlash. The Integer maxCounter is returned as
    ''' the Boolean result. It becomes -1, which converts to True, only when a record with quantity
    ''' 0 ends the loop; any other exit leaves 0, which is False.
    ''' </summary>
    Public Function ReadBinaryFile() As Boolean

        ' Holds one record: 6 header bytes plus its data.
        Dim sendbuffer(100) As Byte
        Dim bytesLen As UInt16
        Dim writeCompleted As Boolean
        Dim Result As Boolean
        Dim addr As Integer
        Dim quantity As Integer
        Dim done As Boolean
        Dim fileName As String
        Dim fileLoaded As System.IO.FileInfo
        Dim offset As Integer
        Dim waitCounter As Byte
        Dim memLocationOffset As Integer
        Dim location As Integer
        Dim firmwareLocationOffset As Integer
        Dim maxCounter As Integer

        waitCounter = 0
        maxCounter = 0

        ' The file chosen for the module type is read. checkBinaryFile below also checks the device
        ' tag against FileLoadType.
        fileName = If(FileLoadType = FileLoadTypes.vvc, vvcFirmwareUpdateFileName, etcFirmwareUpdateFileName)
        fileLoaded = New System.IO.FileInfo(fileName)
        Dim bytes() As Byte

        Try
            Using reader As New System.IO.BinaryReader(fileLoaded.OpenRead())
                bytes = reader.ReadBytes(fileLoaded.Length)
            End Using
        Catch ex As Exception
            MsgBox("File Error!" & vbCrLf & vbCrLf & ex.Message)
            ReDim bytes(1)
            bytes(1) = 0
        End Try

        writeCompleted = checkBinaryFile(bytes)
        Debug.Print("ReadFile " & writeCompleted)

        updateInfoText("Sending File", False)

        If writeCompleted = True Then
            maxCounter = 0
            offset = 100
            done = False
            While (done = False)
                ' Each record header is three little-endian 16-bit words: target address, quantity
                ' and a location code. For instance, bytes &H34 then &H12 at the record start give
                ' addr &H1234.
                addr = bytes(offset) + (bytes(offset + 1) * 256)
                quantity = bytes(offset + 2) + (bytes(offset + 3) * 256)
                firmwareLocationOffset = bytes(offset + 4) + (bytes(offset + 5) * 256)

                ' Location codes &HFC to &HFF become &H7F, and &HF8 to &HFB become &H7E. The
                ' address shifts by -&H8000, -&H4000, 0 or +&H4000 according to the code's low two
                ' bits. For example code &HFD with addr &H9000 is sent as location &H7F and addr
                ' &H5000. Code 0 ends the loop; any other code also ends it, with an error box
                ' unless addr is 0.
                Select Case firmwareLocationOffset
                    Case &HFC
                        firmwareLocationOffset = &H7F
                        addr -= &H8000
                    Case &HFD
                        firmwareLocationOffset = &H7F
                        addr -= &H4000
                    Case &HFE
                        firmwareLocationOffset = &H7F
                    Case &HFF
                        firmwareLocationOffset = &H7F
                        addr += &H4000

                    Case &HF8
                        firmwareLocationOffset = &H7E
                        addr -= &H8000
                    Case &HF9
                        firmwareLocationOffset = &H7E
                        addr -= &H4000
                    Case &HFA
                        firmwareLocationOffset = &H7E
                    Case &HFB
                        firmwareLocationOffset = &H7E
                        addr += &H4000
                    Case &H0
                        done = True
                    Case Else
                        If addr <> 0 Then
                            frmMain.myMsgBox("unknown memory location: " & firmwareLocationOffset, myMsgBoxType.Critical)
                        End If
                        done = True

                End Select

                ' LowByte and HighByte take UInt16, so addr and firmwareLocationOffset have to lie
                ' in 0 to 65535 here, after the shift above.
                sendbuffer(0) = LowByte(addr)
                sendbuffer(1) = HighByte(addr)
                sendbuffer(2) = bytes(offset + 2)
                sendbuffer(3) = bytes(offset + 3)
                sendbuffer(4) = LowByte(firmwareLocationOffset)
                sendbuffer(5) = HighByte(firmwareLocationOffset)

                ' Total record length is 6 header bytes plus two bytes per quantity unit. For
                ' example quantity 4 gives 14, so the next header is read 14 bytes further on.
                memLocationOffset = (quantity * 2) + 6

                ' The quantity * 2 data bytes follow the 6 header bytes. sendbuffer has indices 0 to
                ' 100, which allows a quantity of at most 47.
                For location = 0 To (quantity * 2) - 1
                    sendbuffer(6 + location) = bytes(location + offset + 6)
                Next

                offset += memLocationOffset
                bytesLen = memLocationOffset

                ' A zero quantity marks the end record and is the only exit that yields success,
                ' since maxCounter -1 becomes True.
                If quantity = 0 Then
                    done = True
                    maxCounter = -1
                End If

                If done = False Then
                    ' A dot is appended every third record. The counter goes 1, 2, 3, and the
                    ' record that finds it at 3 resets it, so dots appear on the 4th, 7th and 10th
                    ' records and so on.
                    If waitCounter = 3 Then
                        waitCounter = 0
                        infoText.AppendText(".")
                    End If
                    waitCounter += 1

                    ' Let the screen refresh
                    Application.DoEvents()

                    bytesLen = memLocationOffset
                    Result = sendEtcWriteFlash(sendbuffer, bytesLen)
                    'wait 1 ms for flash write to complete
                    frmMain.Delay1(1)

                Else
                    ' The record that ends the loop is still sent, including a 6-byte
                    ' zero-quantity end record, but without the pause that follows other writes.
                    Result = sendEtcWriteFlash(sendbuffer, bytesLen)
                End If

            End While


            ' When the loop ended without a zero-quantity record, the last address and quantity
            ' are logged in hex to show where it stopped.
            If maxCounter = 0 Then
                updateInfoText("Address " & Hex(addr))
                updateInfoText("Length " & Hex(quantity))
            End If
        Else
            updateInfoText(vbCrLf & "Binary File Error")
            maxCounter = 0
        End If

        ReadBinaryFile = maxCounter

    End Function

    ''' <summary>
    ''' Accepts only arrays with a UBound of at least 100 (101 bytes or more) whose first three
    ''' bytes are 'P', 'E' and a space. Bytes 12 to 14 must also spell ETC or VVC to match
    ''' FileLoadType; for any other FileLoadType only the length and header are checked. The length
    ''' check comes first, so the indexed reads below stay inside the array.
    ''' </summary>
    Public Function checkBinaryFile(ByVal x() As Byte) As Boolean
        Dim Result As Boolean = False
        ' Check file length
        If UBound(x) < 100 Then
            Result = False
        Else
            ' Check file header
            If ((x(0) = Asc("P")) And (x(1) = Asc("E")) And x(2) = Asc(Chr(32))) Then
                Result = True
            End If
            If (Result = True) Then
                ' If header is okay...
                ' Check target device
                Select Case FileLoadType
                    Case FileLoadTypes.etc
                        If ((x(12) = Asc("E")) And (x(13) = Asc("T")) And (x(14) = Asc("C"))) Then
                        Else
                            Result = False
                        End If
                    Case FileLoadTypes.vvc
                        If ((x(12) = Asc("V")) And (x(13) = Asc("V")) And (x(14) = Asc("C"))) Then
                        Else
                            Result = False
                        End If
                End Select
            End If
        End If
        checkBinaryFile = Result
    End Function

    ''' <summary>
    ''' Keeps the low 8 bits, e.g. &amp;H1234 gives &amp;H34.
    ''' </summary>
    Private Function LowByte(ByVal data As UInt16) As Byte
        LowByte = data And &HFF
    End Function

    ''' <summary>
    ''' Integer division by 256 keeps the high 8 bits, e.g. &amp;H1234 gives &amp;H12.
    ''' </summary>
    Private Function HighByte(ByVal data As UInt16) As Byte
        HighByte = data \ &H100
    End Function
End Class
