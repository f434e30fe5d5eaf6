Option Explicit On

Partial Public Class frmDataAcquisition

    Private Const DATA_ACQ_PAGE_SIZE As Integer = 256
    ''' <summary>
    ''' Pages in the log memory: 8 MB, the size of flash whose bulk erase takes the 68 seconds the
    ''' Bulk Erase button names. realTimeData.dataAcqPage counts these pages.
    ''' </summary>
    Private Const DATA_ACQ_PAGES As Integer = 32768
    ''' <summary>
    ''' Seconds between samples per step of engineData.dataAcqUpdateCountMax (0 to 6): a sample is
    ''' stored every (dataAcqUpdateCountMax + 1) updates. A guess; no code gives the update rate.
    ''' </summary>
    Private Const DATA_ACQ_UPDATE_PERIOD As Single = 0.01

    ''' <summary>
    ''' Lays out the controls built in New, loads the start condition and works out the file
    ''' length.
    ''' </summary>
    Private Sub SetupFrame()
        Dim labels() As Label = {channelLabel, andOrLabel, conditionLabel, greaterLessLabel, valueLabel}
        Dim boxes() As Control = {channelCombo, andOrCombo, conditionCombo, greaterLessCombo, valueText}
        Dim slot As Integer

        ' The designer buttons stay in the left column; both frames sit to their right.
        frame.Location = New Point(130, 70)
        frame.Size = New Size(250, 20 + 28 * boxes.Length)
        For i As Integer = 0 To UBound(boxes)
            labels(i).Location = New Point(10, 23 + 28 * i)
            boxes(i).Location = New Point(105, 20 + 28 * i)
            boxes(i).Width = frame.Width - 115
        Next i
        With valueText
            .myMinValue = -30000
            .myMaxValue = 30000
            .TextAlign = HorizontalAlignment.Center
        End With

        fileLengthFrame.Location = New Point(frame.Left, frame.Bottom + 5)
        fileLengthFrame.Size = New Size(frame.Width, 162)
        ' Two columns of four; the hidden "All Data" button (7) leaves its place to "Custom Min".
        For index As Integer = 0 To UBound(fileLengthButton)
            slot = If(index = 8, 7, index)
            fileLengthButton(index).Location = New Point(10 + 105 * (slot \ 4), 20 + 22 * (slot Mod 4))
        Next index
        fileLengthText.Location = New Point(200, 20 + 22 * 3)
        fileLengthText.Width = 40
        getFileButton.Location = New Point(10, 114)
        myCancelButton.Location = New Point(125, 114)
        If fileLengthButton.All(Function(b) Not b.Checked) Then fileLengthButton(0).Checked = True
        fileLengthText.Enabled = fileLengthButton(8).Checked
        fileLengthLabel.Location = New Point(fileLengthFrame.Left, fileLengthFrame.Bottom + 5)
        ' Label3 shows the download progress.
        Label3.Location = New Point(fileLengthFrame.Left, fileLengthLabel.Top + 20)
        Label3.Text = ""

        updateValues()
        computeFileLength()
    End Sub

    ''' <summary>
    ''' Shows the start condition stored in engineData: the switch (digital input names), the
    ''' operator, the parameter, the relationship and the value in the parameter's units. Called
    ''' again when names or units change.
    ''' </summary>
    Public Sub updateValues()
        Dim oldFlag As Boolean = setupFlag
        Dim myFormat As String = "F0"

        setupFlag = True
        channelCombo.Items.Clear()
        channelCombo.Items.Add("None")
        For i As Integer = 0 To 6
            channelCombo.Items.Add("Digital Input #" & (i + 1).ToString & " (" & Trim(engineData.digitalInputName(i).nameString) & ")")
        Next i
        andOrCombo.Items.Clear()
        andOrCombo.Items.AddRange(New Object() {"AND", "OR"})
        greaterLessCombo.Items.Clear()
        greaterLessCombo.Items.AddRange(New Object() {"Greater Than", "Less Than"})
        conditionCombo.Items.Clear()
        For Each condition As String In dataAcqStartConditionArray
            conditionCombo.Items.Add(condition)
        Next

        channelCombo.SelectedIndex = engineData.dataAcqStartChannel
        andOrCombo.SelectedIndex = engineData.dataAcqStartAndOr
        conditionCombo.SelectedIndex = engineData.dataAcqStartCondition
        greaterLessCombo.SelectedIndex = engineData.dataAcqStartGreaterLess
        With valueText
            .myValue = convertStartValue(engineData.dataAcqStartValue, False, myFormat)
            .myFormat = myFormat
            .Text = .myValue.ToString(.myFormat)
            .Enabled = (engineData.dataAcqStartCondition <> DATA_ACQ_START_CONDITION_NOTHING)
        End With
        greaterLessCombo.Enabled = valueText.Enabled
        setupFlag = oldFlag
    End Sub

    ''' <summary>
    ''' Converts the start value between the ECU units and the units of the start parameter:
    ''' toEcuFlag True converts a shown value for the ECU. myFormat gets the format to show it in.
    ''' </summary>
    Private Function convertStartValue(ByVal value As Single, ByVal toEcuFlag As Boolean, Optional ByRef myFormat As String = "F0") As Single
        Select Case engineData.dataAcqStartCondition
            Case DATA_ACQ_START_CONDITION_TPS
                myFormat = "F1"
                Return If(toEcuFlag, PercentToEcuUnits(value), EcuUnitsToPercent(value))
            Case DATA_ACQ_START_CONDITION_MAP
                myFormat = "F1"
                Return If(toEcuFlag, PressureToEcuUnits(value), EcuUnitsToPressure(value))
            Case DATA_ACQ_START_CONDITION_AIR, DATA_ACQ_START_CONDITION_WATER
                myFormat = "F0"
                Return If(toEcuFlag, TemperatureToEcuUnits(value), EcuUnitsToTemperature(value))
            Case DATA_ACQ_START_CONDITION_ANALOG_1 To DATA_ACQ_START_CONDITION_ANALOG_8
                myFormat = "F2"
                Return If(toEcuFlag, VoltsToEcuUnits(value, 22), EcuUnitsToVolts(value))
            Case DATA_ACQ_START_CONDITION_FREQ_1 To DATA_ACQ_START_CONDITION_FREQ_4
                myFormat = "F1"
                Return If(toEcuFlag, frequencyToEcuUnits(value), EcuUnitsToFrequency(value))
            Case Else
                ' RPM and no condition are stored as they are.
                myFormat = "F0"
                Return value
        End Select
    End Function

    ''' <summary>
    ''' Stores a changed start setting and sends it with the setup block.
    ''' </summary>
    Private Sub storeStartSetting(ByRef setting As Byte, ByVal newValue As Integer)
        If setupFlag Or (newValue < 0) Then Exit Sub
        If setting <> newValue Then
            setting = CByte(newValue)
            WriteSetupBlock()
        End If
    End Sub

    Private Sub channelCombo_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        storeStartSetting(engineData.dataAcqStartChannel, channelCombo.SelectedIndex)
    End Sub

    Private Sub AndOrCombo_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        storeStartSetting(engineData.dataAcqStartAndOr, andOrCombo.SelectedIndex)
    End Sub

    Private Sub conditionCombo_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        If setupFlag Then Exit Sub
        storeStartSetting(engineData.dataAcqStartCondition, conditionCombo.SelectedIndex)
        ' The value is shown again in the units of the new parameter.
        updateValues()
    End Sub

    Private Sub greaterLessCombo_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        storeStartSetting(engineData.dataAcqStartGreaterLess, greaterLessCombo.SelectedIndex)
    End Sub

    Private Sub valueTextLostFocus(ByVal sender As Object, ByVal e As EventArgs)
        Dim newValue As Short

        If setupFlag Then Exit Sub
        newValue = CShort(convertStartValue(valueText.SingleValue, True))
        If engineData.dataAcqStartValue <> newValue Then
            engineData.dataAcqStartValue = newValue
            WriteSetupBlock()
        End If
    End Sub

    ''' <summary>
    ''' A page holds as many samples as fit whole: each sample is computeChannels() bytes. From the
    ''' sample period this gives the time per page and the minutes the whole memory holds.
    ''' </summary>
    Private Sub computeFileLength()
        Dim sampleBytes As Integer = computeChannels()

        timePerPage = (DATA_ACQ_PAGE_SIZE \ sampleBytes) * (engineData.dataAcqUpdateCountMax + 1) * DATA_ACQ_UPDATE_PERIOD
        totalStorageMinutes = timePerPage * DATA_ACQ_PAGES / 60
        fileLengthLabel.Text = sampleBytes.ToString & " bytes per sample, " & timePerPage.ToString("F2") & " sec per page" & _
                               vbCrLf & "Memory holds " & totalStorageMinutes.ToString("F0") & " min"
    End Sub

    ''' <summary>
    ''' The sync byte of the header and page requests counts up with each request.
    ''' </summary>
    Private Function nextSync() As Byte
        loopCounter = CByte((loopCounter + 1) Mod 256)
        Return loopCounter
    End Function

    ''' <summary>
    ''' Downloads the log to a csv file: the file header (four 256-byte sections, decoded by
    ''' DecodeFileHeader), then the pages that hold the chosen length, ending at the page being
    ''' written now and starting no earlier than the file's first page in the directory. Each
    ''' page holds whole samples of 2 bytes per column, time included; DecodeData turns each into
    ''' a line. Cancel stops between pages.
    ''' </summary>
    Private Sub GetFileButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim dialog As New SaveFileDialog()
        Dim minutes() As Single = {1, 5, 10, 20, 30, 45, 60, 0, fileLengthText.myValue}
        Dim header, line As String
        Dim record() As Byte
        Dim sampleBytes, firstPage, lastPage, page, offset As Integer
        Dim readFlag As Boolean = True

        If getFileButtonFlag Then Exit Sub
        If ecuOnline = False Then
            frmMain.myMsgBox("ECU must be online!", myMsgBoxType.Ok)
            Exit Sub
        End If
        dialog.InitialDirectory = directoryForCsv
        dialog.Filter = "csv Files (*.csv)|*.csv"
        dialog.AddExtension = True
        dialog.DefaultExt = "csv"
        If dialog.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
        fileNameSave = dialog.FileName
        directoryForCsv = System.IO.Path.GetDirectoryName(fileNameSave)

        getFileButtonFlag = True
        cancelFlag = False
        For section As Integer = 0 To 3
            readFlag = readFlag AndAlso frmEthernet.ReadDataAcqHeader(CByte(section), nextSync())
            If readFlag Then Array.Copy(dataAcquisitionPage, 0, dataAcqHeader, section * DATA_ACQ_PAGE_SIZE, DATA_ACQ_PAGE_SIZE)
        Next section
        readFlag = readFlag AndAlso frmEthernet.ReadDataAcqDirectory()
        If readFlag = False Then
            frmMain.myMsgBox("Data Acquisition Read Error!", myMsgBoxType.Critical)
            getFileButtonFlag = False
            Exit Sub
        End If
        ' An invalid header has already been reported.
        header = DecodeFileHeader(dataAcqHeader)
        If header = "" Then
            getFileButtonFlag = False
            Exit Sub
        End If

        sampleBytes = 2 * dataAcquisitionListCount
        lastPage = realTimeData.dataAcqPage
        firstPage = dataAcquisitionDirectory(dataAcquisitionFileNumber)
        For index As Integer = 0 To UBound(fileLengthButton)
            If fileLengthButton(index).Checked Then myFileLengthInSec = minutes(index) * 60
        Next index
        If Not fileLengthButton(7).Checked Then
            firstPage = Math.Max(firstPage, lastPage - CInt(Math.Ceiling(myFileLengthInSec / timePerPage)) + 1)
        End If

        Using writer As New System.IO.StreamWriter(fileNameSave)
            writer.WriteLine(header)
            initTimeFlag = True
            For page = firstPage To lastPage
                myCurrentPage = page - firstPage
                Label3.Text = "Page " & (myCurrentPage + 1).ToString & " of " & (lastPage - firstPage + 1).ToString
                Application.DoEvents()
                If cancelFlag Then Exit For
                If frmEthernet.ReadDataAcqPage(page, nextSync()) = False Then
                    frmMain.myMsgBox("Data Acquisition Read Error! (page " & page.ToString & ")", myMsgBoxType.Critical)
                    Exit For
                End If
                For offset = 0 To DATA_ACQ_PAGE_SIZE - sampleBytes Step sampleBytes
                    ' DecodeData looks at eight bytes to find start and erased packets.
                    record = New Byte(Math.Max(sampleBytes, 8) - 1) {}
                    Array.Copy(dataAcquisitionPage, offset, record, 0, Math.Min(record.Length, DATA_ACQ_PAGE_SIZE - offset))
                    line = DecodeData(record, initTimeFlag)
                    If line <> "" Then
                        writer.WriteLine(line)
                        initTimeFlag = False
                    End If
                    ' A start packet begins a new recording, whose time starts again at 0.
                    If timeForNextFileFlag Then
                        timeForNextFileFlag = False
                        initTimeFlag = True
                    End If
                Next offset
            Next page
        End Using
        Label3.Text = If(cancelFlag, "Cancelled", "Saved " & System.IO.Path.GetFileName(fileNameSave))
        getFileButtonFlag = False
    End Sub

End Class
