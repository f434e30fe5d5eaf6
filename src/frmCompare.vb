''' <summary>
''' Compares two files the user picks, byte by byte, and reports which named settings areas hold the
''' differences. On load, buildKey fills a table that tags each file offset with a KEY_ constant,
''' and buildGrid creates the read-only grid that shows the results. Two browse buttons set the file
''' paths, and the compare button runs compareFiles. compareFiles reads both files, requires equal
''' lengths and packs the differing offsets into index. checkKeys then counts those offsets per key,
''' colours the grid rows and lists any differing offsets that no shown area claims.
''' </summary>
Public Class frmCompare
    Private file1Name As String
    Private file2Name As String
    Private file1Len As Integer
    Private file2Len As Integer
    ''' <summary>
    ''' This holds the full contents of the first file. The 16001-byte start size is replaced by the
    ''' array that ReadBytes returns, so after a compare its length is the file's length.
    ''' </summary>
    Private file1Data(16000) As Byte
    Private file2Data(16000) As Byte

    ''' <summary>
    ''' index holds the offsets of differing bytes packed from slot 0, with 0 meaning an empty slot;
    ''' compareFiles sizes it to the file. key maps each file offset from 0 to 16000 to a KEY_
    ''' constant; offsets past it, the saved file's text trailer, take its last key, Skip.
    ''' </summary>
    Private index(16000) As Integer
    Private key(16000) As Byte

    ''' <summary>
    ''' These are indexes into key, keyName, keyCount and keyCountMax. 0 and 1 are not shown in the
    ''' grid, and differences tagged 1 are not reported.
    ''' </summary>
    Const KEY_NOT_DEFINED As Integer = 0
    Const KEY_SKIP As Integer = 1
    Const KEY_FUEL_TABLE_PRI As Integer = 2
    Const KEY_IGNITION_TABLE_PRI As Integer = 3
    Const KEY_TARGET_LAMBDA_PRI As Integer = 4
    Const KEY_LONG_TEMP_LAMBDA_PRI As Integer = 5

    Const KEY_FUEL_TABLE_SEC As Integer = 6
    Const KEY_IGNITION_TABLE_SEC As Integer = 7
    Const KEY_TARGET_LAMBDA_SEC As Integer = 8
    Const KEY_FUEL_COMP_AIR As Integer = 9
    Const KEY_FUEL_COMP_WATER As Integer = 10
    Const KEY_FUEL_COMP_CYLINDER As Integer = 11
    Const KEY_FUEL_COMP_MAP As Integer = 12
    Const KEY_FUEL_COMP_BARO As Integer = 13
    Const KEY_FUEL_COMP_BAT As Integer = 14
    Const KEY_IGN_COMP_AIR As Integer = 15

    Const KEY_IGN_COMP_WATER As Integer = 16
    Const KEY_IGN_COMP_CYLINDER As Integer = 17
    Const KEY_NOTES As Integer = 18
    Const KEY_MODIFY_FUEL_IGN_1 As Integer = 19
    Const KEY_MODIFY_FUEL_IGN_2 As Integer = 20
    Const KEY_MODIFY_FUEL_IGN_3 As Integer = 21
    Const KEY_MODIFY_FUEL_IGN_4 As Integer = 22
    Const KEY_MODIFY_FUEL_IGN_5 As Integer = 23
    Const KEY_MODIFY_FUEL_IGN_6 As Integer = 24
    Const KEY_MODIFY_FUEL_IGN_7 As Integer = 25

    Const KEY_MODIFY_FUEL_IGN_8 As Integer = 26
    Const KEY_ACCEL As Integer = 27
    Const KEY_PWM_1 As Integer = 28
    Const KEY_PWM_2 As Integer = 29
    Const KEY_PWM_3 As Integer = 30
    Const KEY_PWM_4 As Integer = 31
    Const KEY_PWM_5 As Integer = 32
    Const KEY_PWM_6 As Integer = 33
    Const KEY_PWM_7 As Integer = 34
    Const KEY_PWM_8 As Integer = 35

    Const KEY_IAC As Integer = 36
    Const KEY_SETUP_ENGINE As Integer = 37
    Const KEY_ANALOG As Integer = 38
    Const KEY_FREQUENCY As Integer = 39
    Const KEY_SENSORS As Integer = 40
    Const KEY_LAUNCH As Integer = 41
    Const KEY_START As Integer = 42
    Const KEY_DIGITAL_OUT As Integer = 43
    Const KEY_DIGITAL_IN As Integer = 44
    Const KEY_USER_CUT As Integer = 45

    Const KEY_SPEED_LIMITER As Integer = 46
    Const KEY_CANBUS As Integer = 47
    Const KEY_DATA_ACQ As Integer = 48

    Const KEY_DIGITAL_NAMES As Integer = 49

    ''' <summary>
    ''' This equals the highest constant, so the three arrays below run from 0 to 49, one slot per
    ''' key.
    ''' </summary>
    Const KEY_MAX As Integer = 49

    Dim keyName(KEY_MAX) As String
    ''' <summary>
    ''' checkKeys sets these to the number of differing offsets found in each key's area during the
    ''' last compare.
    ''' </summary>
    Dim keyCount(KEY_MAX) As Integer
    ''' <summary>
    ''' buildKey sets these to the number of offsets each key owns. The grid keeps them in its
    ''' hidden columns.
    ''' </summary>
    Dim keyCountMax(KEY_MAX) As Integer
    ''' <summary>
    ''' checkKeys sets this when any shown key has a difference. compareFiles reads it with
    ''' unknownDifferenceCount to choose the result text.
    ''' </summary>
    Dim filesAreDifferentFlag As Boolean
    Dim unknownDifferenceCount As Integer
    Dim dataGrid As simpleGrid

    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If e.CloseReason = CloseReason.UserClosing Then
        End If
        ' When the shared flag is set, closing only hides the form. The same instance, with its
        ' file names and grid, is then reused the next time it is shown.
        If frmGlobal.overrideDisposeFlag Then
            e.Cancel = True
            Visible = False
        End If
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        OpenFileDialog1.InitialDirectory = frmGlobal.directoryForPed
        OpenFileDialog1.FileName = ""
        OpenFileDialog1.Filter = "ped (*.ped)|*.ped| All Files (*.*)|*.*"

        ' If the dialog is cancelled, the earlier choice is kept, and the text box below shows
        ' that earlier path again.
        If OpenFileDialog1.ShowDialog() = DialogResult.OK Then
            Dim FileName As String = OpenFileDialog1.FileName
            file1Name = FileName
        End If
        TextBox1.Text = file1Name
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        OpenFileDialog1.InitialDirectory = frmGlobal.directoryForPed
        OpenFileDialog1.FileName = ""
        OpenFileDialog1.Filter = "ped (*.ped)|*.ped| All Files (*.*)|*.*"

        If OpenFileDialog1.ShowDialog() = DialogResult.OK Then
            Dim FileName As String = OpenFileDialog1.FileName
            file2Name = FileName
        End If
        TextBox2.Text = file2Name
    End Sub

    ''' <summary>
    ''' The layout stacks the three buttons on the left and puts each text box beside the button it
    ''' belongs to. TextBox3 sits to the right and stays hidden until a compare finds unidentified
    ''' differences.
    ''' </summary>
    Private Sub frmCompare_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Size = New Point(740, 565)

        Button1.Location = New Point(10, 20)
        Button2.Location = New Point(10, Button1.Bottom + 20)
        Button3.Location = New Point(10, Button2.Bottom + 20)

        TextBox1.Location = New Point(100, Button2.Top)
        TextBox2.Location = New Point(100, Button3.Top)
        TextBox1.Height = Button2.Height
        TextBox2.Height = Button2.Height

        Label1.Location = New Point(100, Button1.Top)
        Label1.Font = New Font("Courier New", frmGlobal.fontSize10, FontStyle.Regular)
        Label1.Text = ""

        TextBox1.Width = 300
        TextBox2.Width = 300

        TextBox3.Location = New Point(TextBox1.Right + 10, Button1.Top)
        TextBox3.Width = 200
        TextBox3.Height = Button3.Bottom - Button1.Top
        TextBox3.Text = ""
        TextBox3.Visible = False

        ' Both must run before any compare. checkKeys reads key and keyName, writes into dataGrid,
        ' and the next line needs dataGrid to exist.
        buildKey()
        buildGrid()

        dataGrid.Location = New Point(10, TextBox2.Bottom + 20)

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Nothing compares equal to "" in Visual Basic, so this also catches a file that was never
        ' chosen.
        If file1Name = "" Or file2Name = "" Then
            frmMain.myMsgBox("Please select two files!", myMsgBoxType.Ok)
            Exit Sub
        End If

        compareFiles()

    End Sub

    ''' <summary>
    ''' Reads both files whole into memory and records each offset where their bytes differ. It then
    ''' hands off to checkKeys to classify those offsets and sets the result text from the counts
    ''' that checkKeys leaves.
    ''' </summary>
    Private Sub compareFiles()
        Dim fi As System.IO.FileInfo = New System.IO.FileInfo(file1Name)
        file1Len = fi.Length

        Using reader1 As System.IO.BinaryReader = New System.IO.BinaryReader(fi.OpenRead)
            file1Data = reader1.ReadBytes(fi.Length)
        End Using

        Dim fi2 As System.IO.FileInfo = New System.IO.FileInfo(file2Name)
        file2Len = fi2.Length

        Using reader2 As System.IO.BinaryReader = New System.IO.BinaryReader(fi2.OpenRead)
            file2Data = reader2.ReadBytes(fi2.Length)
        End Using

        Dim x As Integer
        Dim identicalFlag As Boolean
        Dim numDiff As Integer

        ' The index is cleared before every compare because checkKeys treats any positive entry as
        ' a difference. It has a slot for every offset of the file.
        ReDim index(file1Len)
        identicalFlag = True
        numDiff = 0

        ' A length mismatch stops here without calling checkKeys, so the grid and label keep the
        ' previous compare's results.
        If file1Len = file2Len Then
            For x = 0 To file1Len - 1
                If file1Data(x) <> file2Data(x) Then
                    ' Example: if the files differ only at offsets 200 and 1500, then index(0) =
                    ' 200, index(1) = 1500 and numDiff ends at 2.
                    index(numDiff) = x
                    numDiff = numDiff + 1
                    identicalFlag = False
                End If
            Next x
        Else
            frmMain.myMsgBox("Files NOT same length/version", myMsgBoxType.Critical)
            Exit Sub
        End If

        ' With no differing bytes, checkKeys still runs so the grid is refilled with zero counts.
        If identicalFlag Then
            checkKeys()
            Label1.Text = "Files are the same!"
        Else

            checkKeys()

            ' Differences that fall only in Skip areas leave both values unset. Files that differ
            ' there are still reported as the same.
            If unknownDifferenceCount = 0 And filesAreDifferentFlag = False Then
                Label1.Text = "Files are the same!"
            Else
                Label1.Text = "Files are different! "
            End If
        End If
    End Sub

    Private Sub display(ByVal tmpStr As String)
        ' Each call adds one line to TextBox3. checkKeys clears it before each compare.
        TextBox3.AppendText(tmpStr & Chr(13) & Chr(10))
    End Sub

    ''' <summary>
    ''' Tallies the differences recorded in index per key and writes counts, maxima and names into
    ''' the grid. Any difference whose offset has no shown key is reported as not identified.
    ''' </summary>
    Private Sub checkKeys()
        Dim count As Integer
        Dim i As Integer
        Dim y As Integer
        Dim j As Integer

        ' All counters are reset so that each compare starts from zero. The grid cells are
        ' overwritten below.
        filesAreDifferentFlag = False
        For count = 0 To UBound(keyCount)
            keyCount(count) = 0

        Next count
        TextBox3.Clear()
        TextBox3.Visible = False
        ' This puts a blank first line in TextBox3.
        display("")
        For i = 0 To UBound(index)
            ' Empty slots are 0, so this test also passes over a difference at offset 0.
            If index(i) > 0 Then
                count = key(Math.Min(index(i), UBound(key)))

                If count > 0 Then
                    ' Offsets with a non-zero key are marked as handled with -1. Offsets tagged
                    ' KEY_NOT_DEFINED stay positive, so the loop at the end reports them as not
                    ' identified.
                    index(i) = -1
                End If
                keyCount(count) = keyCount(count) + 1
            End If
        Next i
        ' This adds the number of untagged offsets to the Not Defined count. The grid never shows
        ' that count.
        For count = 0 To UBound(key)
            If key(count) = KEY_NOT_DEFINED Then
                keyCount(KEY_NOT_DEFINED) = keyCount(KEY_NOT_DEFINED) + 1
            End If
        Next count


        ' y is the grid row and j is the first column of the current three-column group: count,
        ' hidden maximum, then name.
        y = 0
        j = 0
        For count = 0 To UBound(keyCount)
            ' Skip and Not Defined are left out, so 48 keys go into the grid. Keys 2 to 21 fill
            ' columns 0 to 2, keys 22 to 41 fill columns 3 to 5, and keys 42 to 49 fill rows 0 to
            ' 7 of columns 6 to 8.
            If keyName(count) <> "Skip" And keyName(count) <> "Not Defined" Then

                dataGrid.Item(j, y).Value = keyCount(count)

                If keyCount(count) > 0 Then
                    filesAreDifferentFlag = True
                    ' The colour goes on the name cell, so a yellow name marks an area that
                    ' changed, and blue with white text marks one that did not.
                    dataGrid.Item(j + 2, y).Style.BackColor = Color.Yellow
                    dataGrid.Item(j + 2, y).Style.ForeColor = Color.Black
                Else
                    dataGrid.Item(j + 2, y).Style.BackColor = Color.Blue
                    dataGrid.Item(j + 2, y).Style.ForeColor = Color.White
                End If

                dataGrid.Item(j + 1, y).Value = keyCountMax(count)
                dataGrid.Item(j + 2, y).Value = keyName(count)

                y = y + 1
                ' After 20 rows the next key starts at the top of the next group. After the last
                ' key, y is 8 and j is 6.
                If y = dataGrid.RowCount Then
                    y = 0
                    j = j + 3

                End If
            End If
            ' The debug output lists every key, including Skip and Not Defined, with its count and
            ' its maximum in brackets.
            Debug.Print(frmGlobal.pad(keyCount(count).ToString("F0"), 5) & frmGlobal.pad("(" & keyCountMax(count).ToString("F0"), 8) & ") " & keyName(count))
        Next count

        unknownDifferenceCount = 0


        ' After the marking above, only offsets with no key or with KEY_NOT_DEFINED are still
        ' positive. Each one is listed on its own line in TextBox3.
        For i = 0 To UBound(index)
            If index(i) > 0 Then
                If unknownDifferenceCount = 0 Then
                    TextBox3.Visible = True
                    display("Differences found but not identified!")
                End If
                Debug.Print("Found: " & index(i))
                display(index(i))
                unknownDifferenceCount = unknownDifferenceCount + 1
            End If
        Next i
        ' The first free cell after the 48 keys, row 8 of the third group, shows the
        ' not-identified total.
        If unknownDifferenceCount > 0 Then
            dataGrid.Item(j, y).Value = unknownDifferenceCount
            dataGrid.Item(j + 2, y).Value = "Not Identified"
            dataGrid.Item(j + 2, y).Style.BackColor = Color.Yellow
            dataGrid.Item(j + 2, y).Style.ForeColor = Color.Black

        Else
            ' With no unidentified offsets, that cell is cleared so no total from an earlier
            ' compare remains.
            dataGrid.Item(j, y).Value = Nothing
            dataGrid.Item(j + 2, y).Value = Nothing
            dataGrid.Item(j + 2, y).Style.BackColor = Color.Blue
            dataGrid.Item(j + 2, y).Style.ForeColor = Color.White
        End If
    End Sub

    ''' <summary>
    ''' Fills keyName and the offset-to-key table, then counts how many offsets each key owns. Each
    ''' assignment overwrites the previous value, so a later range wins on any offset it shares with
    ''' an earlier one. The Skip ranges near the end therefore take precedence over anything set
    ''' before them.
    ''' </summary>
    Private Sub buildKey()
        Dim i As Integer
        Dim j As Integer
        Dim y As Integer
        Dim x As Integer
        Dim z As Integer
        Dim a As Integer
        Dim b As Integer
        Dim c As Integer
        Dim d As Integer
        Dim e As Integer
        Dim f As Integer
        Dim g As Integer
        Dim h As Integer
        ' Every offset starts untagged. Any offset that no range below covers stays
        ' KEY_NOT_DEFINED, and a difference there is reported as not identified.
        For i = 0 To UBound(key)
            key(i) = KEY_NOT_DEFINED
        Next i

        keyName(KEY_NOT_DEFINED) = "Not Defined"
        keyName(KEY_SKIP) = "Skip"
        keyName(KEY_FUEL_TABLE_PRI) = "Fuel Table - Primary"
        keyName(KEY_IGNITION_TABLE_PRI) = "Ignition Table - Primary"
        keyName(KEY_TARGET_LAMBDA_PRI) = "Target Lambda Table - Primary"
        keyName(KEY_LONG_TEMP_LAMBDA_PRI) = "Long Term Factor Enable"
        keyName(KEY_FUEL_TABLE_SEC) = "Fuel Table - Secondary"
        keyName(KEY_IGNITION_TABLE_SEC) = "Ignition Table - Secondary"
        keyName(KEY_TARGET_LAMBDA_SEC) = "Target Lambda Table - Secondary"
        keyName(KEY_FUEL_COMP_AIR) = "Fuel Comp - Air"
        keyName(KEY_FUEL_COMP_WATER) = "Fuel Comp - Coolant"
        keyName(KEY_FUEL_COMP_CYLINDER) = "Fuel Comp - Cylinder"
        keyName(KEY_FUEL_COMP_MAP) = "Fuel Comp - MAP"
        keyName(KEY_FUEL_COMP_BARO) = "Fuel Comp - Baro"
        keyName(KEY_FUEL_COMP_BAT) = "Fuel Comp - Battery"
        keyName(KEY_IGN_COMP_AIR) = "Ignition Comp - Air"
        keyName(KEY_IGN_COMP_WATER) = "Ignition Comp - Coolant"
        keyName(KEY_IGN_COMP_CYLINDER) = "Ignition Comp - Cylinder"
        keyName(KEY_NOTES) = "ECU Notes"

        keyName(KEY_MODIFY_FUEL_IGN_1) = "Modify Fuel/Ignition: U1"
        keyName(KEY_MODIFY_FUEL_IGN_2) = "Modify Fuel/Ignition: U2"
        keyName(KEY_MODIFY_FUEL_IGN_3) = "Modify Fuel/Ignition: U3"
        keyName(KEY_MODIFY_FUEL_IGN_4) = "Modify Fuel/Ignition: U4"
        keyName(KEY_MODIFY_FUEL_IGN_5) = "Modify Fuel/Ignition: U5"
        keyName(KEY_MODIFY_FUEL_IGN_6) = "Modify Fuel/Ignition: U6"
        keyName(KEY_MODIFY_FUEL_IGN_7) = "Modify Fuel/Ignition: U7"
        keyName(KEY_MODIFY_FUEL_IGN_8) = "Modify Fuel/Ignition: U8"

        keyName(KEY_ACCEL) = "Accel/Decel"

        keyName(KEY_PWM_1) = "PWM #1"
        keyName(KEY_PWM_2) = "PWM #2"
        keyName(KEY_PWM_3) = "PWM #3"
        keyName(KEY_PWM_4) = "PWM #4"
        keyName(KEY_PWM_5) = "PWM #5"
        keyName(KEY_PWM_6) = "PWM #6"
        keyName(KEY_PWM_7) = "PWM #7"
        keyName(KEY_PWM_8) = "PWM #8"
        keyName(KEY_IAC) = "IAC"
        keyName(KEY_SETUP_ENGINE) = "Setup Engine"
        keyName(KEY_ANALOG) = "User Analog"
        keyName(KEY_FREQUENCY) = "User Frequency"
        keyName(KEY_SENSORS) = "Sensors"
        keyName(KEY_LAUNCH) = "Launch Control"
        keyName(KEY_START) = "Starting Comp"
        keyName(KEY_DIGITAL_OUT) = "Digital Outputs"
        keyName(KEY_DIGITAL_IN) = "Digital Inputs"
        keyName(KEY_USER_CUT) = "User Input: Cut Fuel/Ignition"
        keyName(KEY_SPEED_LIMITER) = "Speed Limiter"
        keyName(KEY_CANBUS) = "CAN Bus"
        keyName(KEY_DATA_ACQ) = "Data Acquisition"
        keyName(KEY_DIGITAL_NAMES) = "Digital Names"

        ' Each primary and secondary table area is about 1300 offsets long. For example, 185 to
        ' 1483 gives 1299 offsets for the primary fuel table.
        For a = 185 To 1483
            key(a) = KEY_FUEL_TABLE_PRI
        Next a

        For b = 1484 To 2783
            key(b) = KEY_IGNITION_TABLE_PRI
        Next b
        For b = 2785 To 4083
            key(b) = KEY_TARGET_LAMBDA_PRI
        Next b
        For b = 4085 To 4734
            key(b) = KEY_LONG_TEMP_LAMBDA_PRI
        Next b


        ' Many areas are made of a main range plus single offsets elsewhere in the file. A
        ' difference at offset 4775 therefore counts toward Fuel Comp - Battery as well.
        For b = 4827 To 4859
            key(b) = KEY_FUEL_COMP_BAT
        Next b
        key(4775) = KEY_FUEL_COMP_BAT

        For b = 5443 To 5569
            key(b) = KEY_NOTES
        Next b

        For b = 5699 To 6997
            key(b) = KEY_FUEL_TABLE_SEC
        Next b

        For b = 6999 To 8297
            key(b) = KEY_IGNITION_TABLE_SEC
        Next b

        For b = 8299 To 9597
            key(b) = KEY_TARGET_LAMBDA_SEC
        Next b


        For b = 11371 To 11458
            key(b) = KEY_FUEL_COMP_AIR
        Next b
        key(4773) = KEY_FUEL_COMP_AIR

        For b = 14011 To 14083
            key(b) = KEY_IGN_COMP_CYLINDER
        Next b

        For b = 11459 To 11546
            key(b) = KEY_FUEL_COMP_WATER
        Next b
        key(4774) = KEY_FUEL_COMP_WATER

        For b = 11547 To 11633
            key(b) = KEY_IGN_COMP_AIR
        Next b
        key(4780) = KEY_IGN_COMP_AIR

        For b = 11635 To 11722
            key(b) = KEY_IGN_COMP_WATER
        Next b
        key(4781) = KEY_IGN_COMP_WATER

        ' The eight Modify Fuel/Ignition areas are back to back, with 71 offsets each. For
        ' example, 12061 to 12131 holds 71 offsets.
        For b = 12061 To 12131
            key(b) = KEY_MODIFY_FUEL_IGN_1
        Next b

        For b = 12132 To 12202
            key(b) = KEY_MODIFY_FUEL_IGN_2
        Next b

        For b = 12203 To 12273
            key(b) = KEY_MODIFY_FUEL_IGN_3
        Next b

        For b = 12274 To 12344
            key(b) = KEY_MODIFY_FUEL_IGN_4
        Next b


        For b = 12345 To 12415
            key(b) = KEY_MODIFY_FUEL_IGN_5
        Next b

        For b = 12416 To 12486
            key(b) = KEY_MODIFY_FUEL_IGN_6
        Next b


        For b = 12487 To 12557
            key(b) = KEY_MODIFY_FUEL_IGN_7
        Next b


        For b = 12558 To 12628
            key(b) = KEY_MODIFY_FUEL_IGN_8
        Next b

        For b = 12632 To 12704
            key(b) = KEY_FUEL_COMP_CYLINDER
        Next b
        key(4738) = KEY_FUEL_COMP_CYLINDER

        For b = 14494 To 14581
            key(b) = KEY_FUEL_COMP_MAP
        Next b
        key(11935) = KEY_FUEL_COMP_MAP

        For b = 14582 To 14669
            key(b) = KEY_FUEL_COMP_BARO
        Next b
        key(5628) = KEY_FUEL_COMP_BARO

        For b = 15072 To 15198
            key(b) = KEY_NOTES
        Next b

        For b = 13838 To 14007
            key(b) = KEY_ACCEL
        Next b

        For b = 14930 To 15039
            key(b) = KEY_ACCEL
        Next b

        key(4777) = KEY_ACCEL
        key(4778) = KEY_ACCEL

        key(4811) = KEY_ACCEL
        key(4812) = KEY_ACCEL
        key(4813) = KEY_ACCEL
        key(4815) = KEY_ACCEL

        key(15203) = KEY_ACCEL

        ' Each PWM channel owns a 99-offset main block here. It also owns the smaller 7-, 14- and
        ' 8-offset blocks and single offsets set below.
        For c = 10572 To 10670
            key(c) = KEY_PWM_1
        Next c

        For d = 10671 To 10769
            key(d) = KEY_PWM_2
        Next d

        For e = 10770 To 10868
            key(e) = KEY_PWM_3
        Next e
        For f = 10869 To 10967
            key(f) = KEY_PWM_4
        Next f

        For g = 10968 To 11066
            key(g) = KEY_PWM_5
        Next g

        For h = 11067 To 11165
            key(h) = KEY_PWM_6
        Next h
        For i = 11166 To 11264
            key(i) = KEY_PWM_7
        Next i
        For j = 11265 To 11363
            key(j) = KEY_PWM_8
        Next j

        ' These 7-offset blocks leave one untagged offset between channels, such as 14251. A
        ' difference there counts as not identified.
        For y = 14244 To 14250
            key(y) = KEY_PWM_1
        Next y

        For x = 14252 To 14258
            key(x) = KEY_PWM_2
        Next x

        For z = 14260 To 14266
            key(z) = KEY_PWM_3
        Next z

        For a = 14268 To 14274
            key(a) = KEY_PWM_4
        Next a

        For b = 14276 To 14282
            key(b) = KEY_PWM_5
        Next b
        For c = 14284 To 14290
            key(c) = KEY_PWM_6
        Next c
        For d = 14292 To 14298
            key(d) = KEY_PWM_7
        Next d
        For e = 14300 To 14306
            key(e) = KEY_PWM_8
        Next e

        For f = 14671 To 14684
            key(f) = KEY_PWM_1
        Next f

        For g = 14685 To 14698
            key(g) = KEY_PWM_2
        Next g

        For h = 14699 To 14712
            key(h) = KEY_PWM_3
        Next h
        For i = 14713 To 14726
            key(i) = KEY_PWM_4
        Next i
        For j = 14727 To 14740
            key(j) = KEY_PWM_5
        Next j

        For y = 14741 To 14754
            key(y) = KEY_PWM_6
        Next y

        For x = 14755 To 14768
            key(x) = KEY_PWM_7
        Next x

        For z = 14769 To 14782
            key(z) = KEY_PWM_8
        Next z

        For a = 14858 To 14865
            key(a) = KEY_PWM_1
        Next a

        For b = 14866 To 14873
            key(b) = KEY_PWM_2
        Next b
        For c = 14874 To 14881
            key(c) = KEY_PWM_3
        Next c
        For d = 14882 To 14889
            key(d) = KEY_PWM_4
        Next d
        For e = 14890 To 14897
            key(e) = KEY_PWM_5
        Next e

        For f = 14898 To 14905
            key(f) = KEY_PWM_6
        Next f

        For g = 14906 To 14913
            key(g) = KEY_PWM_7
        Next g

        For h = 14914 To 14921
            key(h) = KEY_PWM_8
        Next h


        key(4879) = KEY_PWM_1
        key(4880) = KEY_PWM_2
        key(4881) = KEY_PWM_3
        key(4882) = KEY_PWM_4
        key(4883) = KEY_PWM_5
        key(4884) = KEY_PWM_6
        key(4885) = KEY_PWM_7
        key(4886) = KEY_PWM_8

        key(14964) = KEY_PWM_1
        key(14965) = KEY_PWM_2
        key(14966) = KEY_PWM_3
        key(14967) = KEY_PWM_4
        key(14968) = KEY_PWM_5
        key(14969) = KEY_PWM_6
        key(14970) = KEY_PWM_7
        key(14971) = KEY_PWM_8


        For a = 13574 To 13680
            key(a) = KEY_IAC
        Next a

        For a = 15210 To 15264
            key(a) = KEY_IAC
        Next a

        ' The IAC area is scattered over many single offsets as well as the two ranges above.
        key(5588) = KEY_IAC
        key(5589) = KEY_IAC
        key(5590) = KEY_IAC
        key(5607) = KEY_IAC
        key(5611) = KEY_IAC
        key(5623) = KEY_IAC
        key(12724) = KEY_IAC

        key(13119) = KEY_IAC
        key(13565) = KEY_IAC
        key(13566) = KEY_IAC
        key(13567) = KEY_IAC
        key(13689) = KEY_IAC
        key(13690) = KEY_IAC
        key(13691) = KEY_IAC
        key(13693) = KEY_IAC
        key(13695) = KEY_IAC
        key(13697) = KEY_IAC
        key(13699) = KEY_IAC
        key(13700) = KEY_IAC
        key(13701) = KEY_IAC
        key(13702) = KEY_IAC
        key(13703) = KEY_IAC
        key(13704) = KEY_IAC
        key(13705) = KEY_IAC
        key(13707) = KEY_IAC
        key(13709) = KEY_IAC
        key(13711) = KEY_IAC
        key(13713) = KEY_IAC
        key(13715) = KEY_IAC
        key(13717) = KEY_IAC
        key(13719) = KEY_IAC
        key(14317) = KEY_IAC
        key(14318) = KEY_IAC
        key(14923) = KEY_IAC
        key(14924) = KEY_IAC
        key(14925) = KEY_IAC
        key(14926) = KEY_IAC
        key(15066) = KEY_IAC
        key(15068) = KEY_IAC
        key(15070) = KEY_IAC

        For a = 54 To 107
            key(a) = KEY_SETUP_ENGINE
        Next a
        For a = 11900 To 11915
            key(a) = KEY_SETUP_ENGINE
        Next a
        For a = 14353 To 14395
            key(a) = KEY_SETUP_ENGINE
        Next a
        key(4737) = KEY_SETUP_ENGINE
        key(4743) = KEY_SETUP_ENGINE
        key(4744) = KEY_SETUP_ENGINE
        key(4745) = KEY_SETUP_ENGINE
        key(4746) = KEY_SETUP_ENGINE
        key(4764) = KEY_SETUP_ENGINE
        key(4765) = KEY_SETUP_ENGINE
        key(4766) = KEY_SETUP_ENGINE

        key(4782) = KEY_SETUP_ENGINE ' engine type

        key(4887) = KEY_SETUP_ENGINE
        key(4888) = KEY_SETUP_ENGINE

        key(10249) = KEY_SETUP_ENGINE
        key(10251) = KEY_SETUP_ENGINE


        key(10291) = KEY_SETUP_ENGINE

        key(10562) = KEY_SETUP_ENGINE
        key(10564) = KEY_SETUP_ENGINE
        key(10565) = KEY_SETUP_ENGINE
        key(10566) = KEY_SETUP_ENGINE
        key(11369) = KEY_SETUP_ENGINE
        key(11370) = KEY_SETUP_ENGINE
        key(11866) = KEY_SETUP_ENGINE

        key(12629) = KEY_SETUP_ENGINE
        key(12719) = KEY_SETUP_ENGINE

        key(14010) = KEY_SETUP_ENGINE
        key(14351) = KEY_SETUP_ENGINE
        key(14352) = KEY_SETUP_ENGINE

        key(14816) = KEY_SETUP_ENGINE


        For a = 10299 To 10426
            key(a) = KEY_ANALOG
        Next a

        For a = 11927 To 11934
            key(a) = KEY_ANALOG
        Next a

        For a = 14422 To 14493
            key(a) = KEY_ANALOG
        Next a

        For a = 4929 To 4933
            key(a) = KEY_FREQUENCY
        Next a
        For a = 10427 To 10475
            key(a) = KEY_FREQUENCY
        Next a
        For a = 12720 To 12723
            key(a) = KEY_FREQUENCY
        Next a

        For a = 10476 To 10495
            key(a) = KEY_SENSORS
        Next a
        For a = 11856 To 11863
            key(a) = KEY_SENSORS
        Next a
        For a = 11916 To 11926
            key(a) = KEY_SENSORS
        Next a
        For a = 14108 To 14122
            key(a) = KEY_SENSORS
        Next a
        For a = 14396 To 14409
            key(a) = KEY_SENSORS
        Next a
        For a = 15040 To 15047
            key(a) = KEY_SENSORS
        Next a

        key(4735) = KEY_SENSORS
        key(4736) = KEY_SENSORS
        key(4739) = KEY_SENSORS
        key(4750) = KEY_SENSORS
        key(4751) = KEY_SENSORS
        key(4752) = KEY_SENSORS
        key(4753) = KEY_SENSORS
        key(5625) = KEY_SENSORS
        key(5626) = KEY_SENSORS
        key(10253) = KEY_SENSORS
        key(10254) = KEY_SENSORS
        key(10264) = KEY_SENSORS
        key(10265) = KEY_SENSORS
        key(13111) = KEY_SENSORS
        key(13112) = KEY_SENSORS
        key(13114) = KEY_SENSORS
        key(14103) = KEY_SENSORS
        key(14811) = KEY_SENSORS
        key(15064) = KEY_SENSORS
        key(15065) = KEY_SENSORS


        For b = 14190 To 14229
            key(b) = KEY_LAUNCH
        Next b

        For b = 14794 To 14808
            key(b) = KEY_LAUNCH
        Next b

        For b = 13742 To 13836
            key(b) = KEY_START
        Next b
        For b = 14086 To 14101
            key(b) = KEY_START
        Next b
        For b = 14334 To 14336
            key(b) = KEY_START
        Next b
        key(4793) = KEY_START
        key(4799) = KEY_START
        key(13736) = KEY_START
        key(4776) = KEY_START
        key(13735) = KEY_START

        For a = 4889 To 4927
            key(a) = KEY_DIGITAL_OUT
        Next a
        For a = 13125 To 13134
            key(a) = KEY_DIGITAL_OUT
        Next a

        For a = 14818 To 14850
            key(a) = KEY_DIGITAL_IN
        Next a
        For a = 4934 To 4935
            key(a) = KEY_DIGITAL_IN
        Next a
        For a = 12705 To 12717
            key(a) = KEY_DIGITAL_IN
        Next a
        key(13116) = KEY_DIGITAL_IN
        For a = 13721 To 13733
            key(a) = KEY_DIGITAL_IN
        Next a

        For a = 11831 To 11854
            key(a) = KEY_USER_CUT
        Next a

        For a = 14337 To 14350
            key(a) = KEY_SPEED_LIMITER
        Next a
        For a = 15206 To 15208
            key(a) = KEY_SPEED_LIMITER
        Next a

        For a = 14187 To 14189
            key(a) = KEY_CANBUS
        Next a

        For a = 14413 To 14419
            key(a) = KEY_CANBUS
        Next a
        key(14670) = KEY_CANBUS
        key(14810) = KEY_CANBUS

        For a = 5617 To 5619
            key(a) = KEY_DATA_ACQ
        Next a

        For a = 10295 To 10298
            key(a) = KEY_DATA_ACQ
        Next a

        For a = 11364 To 11368
            key(a) = KEY_DATA_ACQ
        Next a

        For a = 11868 To 11870
            key(a) = KEY_DATA_ACQ
        Next a


        For a = 13137 To 13142
            key(a) = KEY_DATA_ACQ
        Next a

        For a = 14785 To 14789
            key(a) = KEY_DATA_ACQ
        Next a
        For a = 15200 To 15201
            key(a) = KEY_DATA_ACQ
        Next a


        For a = 12975 To 13110
            key(a) = KEY_DIGITAL_NAMES
        Next a

        ' The Skip ranges come after every named area. Differences inside them are counted under
        ' Skip and never reach the grid or the result text.
        For a = 13373 To 13564
            key(a) = KEY_SKIP
        Next a


        For a = 4936 To 5442
            key(a) = KEY_SKIP
        Next a


        For a = 5571 To 5586
            key(a) = KEY_SKIP
        Next a

        For a = 0 To 52
            key(a) = KEY_SKIP
        Next a

        For a = 4861 To 4877
            key(a) = KEY_SKIP
        Next a

        For a = 12891 To 12974
            key(a) = KEY_SKIP
        Next a


        For a = 13143 To 13371
            key(a) = KEY_SKIP
        Next a

        For a = 15265 To 15295
            key(a) = KEY_SKIP
        Next a

        key(14231) = KEY_SKIP

        ' This tags everything from 15399 to the end of the table as Skip, including offset 16000.
        ' That last slot is also where checkKeys sends offsets beyond the table.
        For a = 15399 To UBound(key)
            key(a) = KEY_SKIP
        Next a


        ' This counts the owned offsets per key over the whole table. For example, the Notes key
        ' gets 127 + 127 = 254. Nothing here resets keyCountMax, so these totals add to whatever
        ' it already holds.
        For a = 0 To UBound(key)
            keyCountMax(key(a)) = keyCountMax(key(a)) + 1
        Next a

    End Sub

    ''' <summary>
    ''' Builds the results grid with 20 rows and three groups of columns: a count column, a hidden
    ''' column that holds the maximum, and a 200-pixel name column. The grid is disabled, so it only
    ''' displays values.
    ''' </summary>
    Private Sub buildGrid()
        Dim i As Integer
        Dim j As Integer
        Dim h As Integer
        Dim w As Integer

        dataGrid = New simpleGrid
        Controls.Add(dataGrid)

        With dataGrid

            ' Twenty rows times three groups gives 60 cells. That is room for the 48 shown keys
            ' plus the not-identified row written by checkKeys.
            .RowCount = 20
            .ColumnCount = 9
            .RowHeadersVisible = False
            .ColumnHeadersVisible = False
            .Visible = True
            .ScrollBars = ScrollBars.None

            .Enabled = False

            h = 0

            For i = 0 To .RowCount - 1
                .Rows(i).Height = 18
                ' 20 rows × (18 + 1) pixels gives a grid height of 380, so all rows fit without
                ' scroll bars.
                h = h + .Rows(i).Height + 1
            Next i


            .Columns(0).Width = 30
            .Columns(3).Width = 30
            .Columns(6).Width = 30

            .Columns(1).Visible = False
            .Columns(4).Visible = False
            .Columns(7).Visible = False

            .Columns(2).Width = 200
            .Columns(5).Width = 200
            .Columns(8).Width = 200

            w = 0

            For i = 0 To .ColumnCount - 1
                ' Only the shown columns count: 3 × (30 + 200) + 6 = 696 pixels.
                If .Columns(i).Visible Then w = w + .Columns(i).Width + 1
            Next i

            .ClearSelection()
            .Size = New Point(w, h)

            For j = 0 To .ColumnCount - 1
                For i = 0 To .RowCount - 1
                    .Item(j, i).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    ' The F0 format shows the integer counts with no decimal places.
                    .Item(j, i).Style.Format = "F0"

                    .Item(j, i).Style.BackColor = Color.Blue
                    .Item(j, i).Style.ForeColor = Color.White
                    .Item(j, i).Style.Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
                    ' The selection colours match the normal colours, so a selected cell looks the
                    ' same as the others.
                    .Item(j, i).Style.SelectionBackColor = .Item(j, i).Style.BackColor
                    .Item(j, i).Style.SelectionForeColor = .Item(j, i).Style.ForeColor
                Next i
            Next j

        End With
    End Sub

End Class
