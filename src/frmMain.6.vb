Option Explicit On

Imports System.Math
Imports System.IO.Ports
Imports System.IO

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Imports a fuel, ignition or desired-lambda table from a CSV file into the shared table data,
    ''' and handles the password checks, menu enabling, message dialogs and window refreshes that
    ''' the import and main form rely on. The import reads the file into float arrays, converts axes
    ''' and cells into unsigned 16-bit ECU units, checks axis order and whether the axes match those
    ''' already held, then copies everything into arrayData. If the ECU is online, it may then
    ''' transmit the table and setup block. myMsgBox is the modal dialog used throughout, returning
    ''' the button picked. Password entry pauses Timer1 while the dialog is open, and
    ''' enablePasswordFeatures gates most menus on passwordValidFlag before setupFeatures applies
    ''' the finer levels.
    ''' </summary>
    Private Sub ImportDataFromCsvFile(ByVal fileName As String, ByVal fileType As Byte)

        Const FUEL_TABLE_TYPE As Byte = 1
        Const IGNITION_TABLE_TYPE As Byte = 2
        Const DESIRED_LAMBDA_TABLE_TYPE As Byte = 3

        Const LOAD_RPM_OK As Byte = 0
        Const BAD_RPM As Byte = 1
        Const BAD_LOAD As Byte = 2
        Const BAD_INDEX_ERROR As Byte = 3

        ' loadArray is filled from the column header line and becomes savedRpmArray; rpmArray is
        ' filled from the first field of each data row and becomes savedLoadArray, so the names
        ' are swapped against their contents.
        Dim loadArray(), rpmArray() As Single
        Dim savedLoadArray(), savedRpmArray() As UShort
        Dim outputArray(,) As UShort
        Dim tableArray(,) As Single

        Dim isSimilarLoadValuesFlag, IsSimilarRpmValuesFlag, tableDataValidFlag As Boolean
        Dim tableTypeString, someSensorText, desiredLambdaDisplayType, desiredAFR As String
        Dim loadMode As Byte
        Dim answer As Integer

        Dim maxf As Integer
        ' Every working array is sized from the fuel calibration array, whatever table is being
        ' imported; if its first bound were 15, each data line would need 16 cells after its two
        ' leading fields.
        Dim colCount As Integer = UBound(arrayData.fuel.cal, 1)
        Dim rowCount As Integer = UBound(arrayData.fuel.cal, 2)

        Dim csvArray() As String
        Dim isFileValidFlag As Boolean
        Dim tmpValue As Single
        Dim rowIndex, x As Integer

        Dim StreamReader As System.IO.StreamReader
        Dim e As Exception
        Dim myAnswer As myMsgBoxAnswer

        ' ReDim uses upper bounds, so each axis holds colCount + 1 or rowCount + 1 entries,
        ' matching the 0 To colCount and 0 To rowCount loops below.
        ReDim loadArray(colCount) : ReDim rpmArray(rowCount)
        ReDim tableArray(colCount, rowCount)
        ReDim savedRpmArray(colCount) : ReDim savedLoadArray(rowCount)
        ReDim outputArray(colCount, rowCount)

        someSensorText = ""
        desiredLambdaDisplayType = ""
        desiredAFR = ""

        ' The title string chosen here must equal the first field of the file's first line
        ' exactly, units text included, or the table data is never read.
        Select Case fileType
            Case FUEL_TABLE_TYPE
                tableTypeString = "Fuel Table (ms)"
            Case IGNITION_TABLE_TYPE
                tableTypeString = "Ignition Table (deg)"
            Case DESIRED_LAMBDA_TABLE_TYPE
                tableTypeString = "Desired Lambda Table"
            Case Else
                tableTypeString = ""  'we should not have this error
                ' With no title string the whole import is skipped and only the window and status
                ' bar refresh at the end run.
                myMsgBox("Unknown File Type: ", myMsgBoxType.Critical)
        End Select

        maxf = 0
        isFileValidFlag = False
        tableDataValidFlag = False

        If tableTypeString <> "" Then
            isFileValidFlag = True

            Try
                'Open the csv file
                StreamReader = New System.IO.StreamReader(fileName)
                ' Using disposes the reader even when ReadLine or a conversion throws; a file with
                ' too few lines gives Nothing from ReadLine, so Split throws and the Catch below
                ' reports it.
                Using StreamReader
                    'Read in the files data
                    For x = 0 To rowCount + 3

                        'Read in one line
                        Dim lineText As String = StreamReader.ReadLine()
                        'Split the input string into an array, seperated by commas
                        csvArray = lineText.Split(","c)

                        'Step#1. is the table type specified in the file correct?
                        If x = 0 Then
                            ' A wrong title leaves tableDataValidFlag False, so the remaining
                            ' lines are still read but steps 3 and 4 ignore them.
                            If csvArray(0) = tableTypeString Then
                                tableDataValidFlag = True
                            End If
                        End If

                        'Step#2. What type (psi or kpa, etc...) are we using?
                        If x = 1 Then
                            someSensorText = csvArray(0)
                            If UBound(csvArray) > 0 Then desiredLambdaDisplayType = Trim(csvArray(1))
                            If UBound(csvArray) > 1 Then desiredAFR = csvArray(2)
                        End If

                        If tableDataValidFlag = True Then
                            'Step#3. Read in the column (rpm) sensor data. But only if we have a valid file
                            If x = 2 Then
                                ' Data starts at field index 2, so the last needed index is
                                ' colCount + 2, which requires UBound to be at least colCount + 2;
                                ' the greater-than test enforces exactly that.
                                If UBound(csvArray) > colCount + 1 Then
                                    For rowIndex = 0 To colCount
                                        loadArray(rowIndex) = CSng(csvArray(rowIndex + 2))
                                    Next
                                Else
                                    tableDataValidFlag = False
                                End If

                            End If
                        End If

                        'Step#4. Read in the row (load) sensor data, and the 3D table data
                        'Doing this for all rows, but only if we have a valid file
                        If tableDataValidFlag = True Then
                            If x > 2 Then
                                If UBound(csvArray) > colCount + 1 Then ' I think this index is for safe code

                                    'First get the load value for this index
                                    rpmArray(maxf) = CSng(csvArray(1))

                                    'now get the 3D table data for this one row, across all the columns
                                    For rowIndex = 0 To colCount
                                        ' Field 1 of each data row is the row axis value and
                                        ' fields 2 onward are the cells, so tableArray is indexed
                                        ' column first, row second, like the arrayData tables.
                                        tableArray(rowIndex, maxf) = CSng(csvArray(rowIndex + 2))
                                    Next
                                    maxf += 1
                                Else
                                    tableDataValidFlag = False
                                End If

                            End If
                        End If

                    Next
                End Using
            Catch e
                ' Any read or CSng failure inside the loop lands here, so a non-numeric cell
                ' rejects the whole file rather than a single row.
                isFileValidFlag = False
                myMsgBox("File Error!" & vbCrLf & e.Message, myMsgBoxType.Critical)
            End Try

            'Looks like we may have a valid file and valid data

            If isFileValidFlag = True Then
                If tableDataValidFlag = True Then
                    'so we are going to convert the sensor floats into uint16 sensor values
                    'convert RPM float to uint16
                    For rowIndex = 0 To colCount
                        ' CType from Single to UShort rounds to the nearest whole value, with ties
                        ' going to even, so 2499.5 becomes 2500.
                        savedRpmArray(rowIndex) = CType(loadArray(rowIndex), UShort)
                    Next

                    'what is the type of LOAD sensor? convert load floats to uint16
                    If someSensorText = "MAP Kpa" Then
                        ' These enginedata fields are written here, before axis validation and
                        ' before the user is asked to replace data, so they change even if the
                        ' import is later rejected.
                        enginedata.systemPressureType = 1
                        enginedata.loadType = LOAD_TYPE_MAP
                        For rowIndex = 0 To rowCount
                            ' Rows are stored reversed: the first CSV data row goes to index
                            ' rowCount, so with file loads 100, 80, 60 the stored axis reads 60,
                            ' 80, 100.
                            savedLoadArray(rowCount - rowIndex) = CType(PressureToEcuUnits(rpmArray(rowIndex)), UShort)
                        Next
                    ElseIf someSensorText = "MAP Psi" Then
                        enginedata.systemPressureType = 0
                        enginedata.loadType = LOAD_TYPE_MAP
                        For rowIndex = 0 To rowCount
                            savedLoadArray(rowCount - rowIndex) = CType(PressureToEcuUnits(rpmArray(rowIndex)), UShort)
                        Next
                    ElseIf someSensorText = "TPS Percent" Then
                        enginedata.loadType = LOAD_TYPE_TPS
                        For rowIndex = 0 To rowCount
                            savedLoadArray(rowCount - rowIndex) = CType(PercentToEcuUnits(rpmArray(rowIndex)), UShort)
                        Next
                    ElseIf someSensorText = "MAF LOAD g/rev" Then
                        ' The MAF branch uses the same percent conversion as TPS and leaves
                        ' systemPressureType as it was.
                        enginedata.loadType = LOAD_TYPE_MAF
                        For rowIndex = 0 To rowCount
                            savedLoadArray(rowCount - rowIndex) = CType(PercentToEcuUnits(rpmArray(rowIndex)), UShort)
                        Next
                    Else
                        tableDataValidFlag = False
                    End If

                    'handle teh 3D array data, depends on the table being worked on.
                    Select Case fileType
                        Case FUEL_TABLE_TYPE
                            'what should the open time range be ? Look at the max value in the three table

                            tmpValue = 0.0
                            ' The largest cell value over the whole float table picks the open
                            ' time range below; it is found before any cell is converted.
                            For rowIndex = 0 To colCount
                                For maxf = 0 To rowCount
                                    If tableArray(rowIndex, maxf) > tmpValue Then
                                        tmpValue = tableArray(rowIndex, maxf)
                                    End If
                                Next
                            Next

                            ' Limits are inclusive upper bounds in steps of 4: a largest cell of
                            ' 9.5 fails 4.0 and 8.0 and passes 12.0, giving range 2, while
                            ' anything above 16.0 gives 4.
                            If tmpValue <= 4.0 Then
                                enginedata.openTimeRangeType = 0
                            Else
                                If tmpValue <= 8.0 Then
                                    enginedata.openTimeRangeType = 1
                                Else
                                    If tmpValue <= 12.0 Then
                                        enginedata.openTimeRangeType = 2
                                    Else
                                        If tmpValue <= 16.0 Then
                                            enginedata.openTimeRangeType = 3
                                        Else
                                            enginedata.openTimeRangeType = 4
                                        End If
                                    End If
                                End If
                            End If

                            For rowIndex = 0 To colCount
                                For maxf = 0 To rowCount
                                    'convert time to us
                                    outputArray(rowIndex, maxf) = CType(FuelTimeToEcuUnits(tableArray(rowIndex, maxf)), UShort)
                                    If outputArray(rowIndex, maxf) > tmpValue Then
                                        tmpValue = outputArray(rowIndex, maxf)
                                    End If
                                Next
                            Next

                        Case IGNITION_TABLE_TYPE
                            For rowIndex = 0 To colCount
                                For maxf = 0 To rowCount
                                    ' The ignition conversion result is assigned without CType,
                                    ' unlike the fuel and lambda branches.
                                    outputArray(rowIndex, maxf) = IgnitionAngleToEcuUnits(tableArray(rowIndex, maxf))
                                Next
                            Next

                        Case DESIRED_LAMBDA_TABLE_TYPE

                            If desiredLambdaDisplayType = "Units Lambda" Then enginedata.lambdaDisplayType = 0
                            If desiredLambdaDisplayType = "Units AFR" And Not IsNumeric(desiredAFR) Then
                                tableDataValidFlag = False
                            ElseIf desiredLambdaDisplayType = "Units AFR" Then
                                enginedata.lambdaDisplayType = 1
                                If usingSecondaryTablesFlag = True Then
                                    ' The ratio is stored in hundredths, so a file value of 14.7
                                    ' becomes 1470, written to the secondary or primary slot
                                    ' according to usingSecondaryTablesFlag.
                                    enginedata.lambdaSecondaryStochRatio = CType(CSng(desiredAFR) * 100.0!, UShort)
                                Else
                                    enginedata.lambdaPrimaryStochRatio = CType(CSng(desiredAFR) * 100.0!, UShort)
                                End If
                            End If
                            For rowIndex = 0 To colCount
                                For maxf = 0 To rowCount
                                    outputArray(rowIndex, maxf) = CType(LambdaByteToEcuUnits(tableArray(rowIndex, maxf)), UShort)
                                Next
                            Next

                        Case Else
                            tableDataValidFlag = False
                    End Select

                End If
            End If

            ' loadMode starts as OK and each later check can overwrite it, so the last failing
            ' check wins; a No answer on replacing indices replaces even BAD_RPM or BAD_LOAD.
            loadMode = LOAD_RPM_OK
            'so now we have array data that needs to be compared to the existing array data
            'first we check that the file contined valid data (so we dont overwrite new table data with old data)
            If tableDataValidFlag = True And isFileValidFlag = True Then
                'is this a VALID AXIS?
                'is RPM always increasing?
                For rowIndex = 1 To colCount
                    ' Only strictly falling neighbours are rejected, so repeated RPM values pass,
                    ' for example 1000, 1000, 1500.
                    If savedRpmArray(rowIndex) < savedRpmArray(rowIndex - 1) Then
                        loadMode = BAD_RPM
                    End If
                Next

                'is Load always decreasing?
                For rowIndex = 1 To rowCount
                    ' This runs on the reversed stored axis, so the stored load values must never
                    ' fall, meaning the file's rows must never rise from top to bottom.
                    If savedLoadArray(rowIndex) < savedLoadArray(rowIndex - 1) Then
                        loadMode = BAD_LOAD
                    End If
                Next

                'is this the same table we currently have?

                'are all RPM and LOAD values the same?
                'if yes, then no this does not need to happen
                IsSimilarRpmValuesFlag = True 'ASSUME yes
                ' Each axis entry is compared with what arrayData holds now; a single difference
                ' on either axis triggers the replace prompt.
                For rowIndex = 0 To colCount
                    If arrayData.rpmArray(rowIndex) <> savedRpmArray(rowIndex) Then
                        IsSimilarRpmValuesFlag = False
                    End If
                Next

                isSimilarLoadValuesFlag = True 'ASSUME yes
                For rowIndex = 0 To rowCount
                    If arrayData.loadArray(rowIndex) <> savedLoadArray(rowIndex) Then
                        isSimilarLoadValuesFlag = False
                    End If
                Next

                ' When both axes match the current ones, no prompt is shown and loadMode keeps its
                ' value from the order checks.
                If isSimilarLoadValuesFlag = False Or IsSimilarRpmValuesFlag = False Then
                    'does user want to overwrite the RPM and LOAD values?
                    myAnswer = myMsgBox("Load or RPM Indices are" & vbCrLf & "different from current." & vbCrLf & "Replace Data?", myMsgBoxType.YesNo)
                    If myAnswer = myMsgBoxAnswer.No Then loadMode = BAD_INDEX_ERROR 'user answer no, do not replace data
                End If

                ' Only LOAD_RPM_OK writes to arrayData; the axes are copied before the table so
                ' SetupLoadLabels sees the new load values.
                Select Case loadMode
                    Case LOAD_RPM_OK
                        'Load and Available RPM values can get overwritten.

                        'copy in the rpm values
                        For rowIndex = 0 To colCount
                            ' The shared axes are replaced for every table, so importing one table
                            ' also changes the axes the other tables are read against.
                            arrayData.rpmArray(rowIndex) = savedRpmArray(rowIndex)
                        Next

                        'copy in the load values
                        For rowIndex = 0 To rowCount
                            arrayData.loadArray(rowIndex) = savedLoadArray(rowIndex)
                        Next
                        'we also have to update the "load cell labels"
                        SetupLoadLabels() 'Note, this also lets the user customize the load labels (old and new)

                        Select Case fileType
                            Case FUEL_TABLE_TYPE
                                'copy in the 3D fuel array
                                For rowIndex = 0 To colCount
                                    For maxf = 0 To rowCount
                                        ' The whole converted array is copied over the raw table,
                                        ' with no merge of cells the file might share with
                                        ' existing data.
                                        arrayData.fuel.raw(rowIndex, maxf) = outputArray(rowIndex, maxf)
                                    Next
                                Next
                            Case IGNITION_TABLE_TYPE
                                'copy in the ignition array
                                For rowIndex = 0 To colCount
                                    For maxf = 0 To rowCount
                                        arrayData.ignition.raw(rowIndex, maxf) =
                                            outputArray(rowIndex, maxf)
                                    Next
                                Next

                            Case DESIRED_LAMBDA_TABLE_TYPE
                                'copy in the 3D DESIRED lambda array
                                For rowIndex = 0 To colCount
                                    For maxf = 0 To rowCount
                                        arrayData.desiredLambda.raw(rowIndex, maxf) =
                                            outputArray(rowIndex, maxf)
                                    Next
                                Next

                            Case Else
                                myMsgBox("Invalid file type!", myMsgBoxType.Critical)
                                isFileValidFlag = False
                        End Select
                    Case BAD_RPM
                        ' Clearing isFileValidFlag here blocks the transmit step below; the axis
                        ' and table data in arrayData are left as they were.
                        myMsgBox("Rpm values must be increasing!", myMsgBoxType.Critical)
                        isFileValidFlag = False
                    Case BAD_LOAD
                        myMsgBox("Load values must be decreasing!", myMsgBoxType.Critical)
                        isFileValidFlag = False
                    Case BAD_INDEX_ERROR
                        'No need to output anyting in this situation
                End Select
            Else
                ' Reached when the file could not be read, the title or a row length was wrong,
                ' the sensor text was unknown, or the AFR field was not numeric.
                myMsgBox("File format Error!", myMsgBoxType.Critical)
                isFileValidFlag = False
            End If

            ' The matching grid window is rebuilt whenever it is visible, whether or not the
            ' import succeeded.
            Select Case fileType
                Case FUEL_TABLE_TYPE
                    If frmFuelGrid.Visible Then frmFuelGrid.SetupWindow()
                Case IGNITION_TABLE_TYPE
                    If frmIgnitionGrid.Visible Then frmIgnitionGrid.SetupWindow()
                Case DESIRED_LAMBDA_TABLE_TYPE
                    If frmDesiredLambdaGrid.Visible Then frmDesiredLambdaGrid.SetupWindow()
            End Select

            'NOW transmit all the data....
            If ecuOnline = True And isFileValidFlag = True Then
                'we have to transfer *all* the data for the RPM and Load arrays to work
                If loadMode = LOAD_RPM_OK Then
                    ' The dialog result is turned into an integer and the send path runs only when
                    ' that value equals 1.
                    answer = CInt(myMsgBox("Send Data to ECU?", myMsgBoxType.YesNo))
                    If answer = 1 Then
                        ' The flag is reused here to carry the success of each write, so each
                        ' later step runs only if the one before it returned True.
                        tableDataValidFlag = False
                        'which table are we loading up?
                        'everything worked good, we should send the new data to the ECU
                        If fileType = IGNITION_TABLE_TYPE Then
                            ' The bounds are passed as 0 to the second-dimension bound, then 0 to
                            ' the first-dimension bound, covering the whole raw table.
                            tableDataValidFlag = frmEthernet.WriteIgnitionArray(0, UBound(arrayData.ignition.raw, 2), _
                                                                                0, UBound(arrayData.ignition.raw, 1))
                        End If
                        If fileType = FUEL_TABLE_TYPE Then
                            'we can kinda combine fuel and setup into one table?
                            tableDataValidFlag = frmEthernet.WriteFuelArray(0, UBound(arrayData.fuel.raw, 2), _
                                                                            0, UBound(arrayData.fuel.raw, 1))
                            If tableDataValidFlag = True Then
                                ' Fuel and desired-lambda imports also send the setup block, which
                                ' carries the enginedata fields set during conversion; ignition
                                ' imports do not.
                                tableDataValidFlag = frmEthernet.WriteSetupBlock()
                            End If

                        End If
                        If fileType = DESIRED_LAMBDA_TABLE_TYPE Then
                            tableDataValidFlag = frmEthernet.WriteDesiredLambdaArray(0, UBound(arrayData.desiredLambda.raw, 2), _
                                                                                     0, UBound(arrayData.desiredLambda.raw, 1))
                            If tableDataValidFlag = True Then
                                tableDataValidFlag = frmEthernet.WriteSetupBlock()
                            End If

                        End If

                        ' The table arrays are written only when every write before them
                        ' succeeded; FindEcu then decides whether the ECU still counts as online.
                        If tableDataValidFlag = True Then frmEthernet.WriteTableArrays()
                        ecuOnline = FindEcu(False)

                    Else
                        ' Declining the send, or any load mode other than OK, forces offline mode
                        ' so the editor no longer treats its tables as matching the ECU.
                        ecuOnline = False 'force offline mode
                    End If
                Else
                    ecuOnline = False 'force offline mode
                End If
            End If
        End If

        ' Runs on every path, including an unknown file type, so all windows and the status bar
        ' always reflect the current data.
        SetupAllWindows()

        UpdateStatusBar()
    End Sub

    Private Sub MenuPassword_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuPassword.Click
        ' The password form is disposed once its modal dialog closes.
        frmPassword.ShowDialog(Me)
        frmPassword.Dispose()

    End Sub

    Function AskForPassword() As Boolean

        Dim answer As Boolean
        Dim i As Integer
        Dim password(15) As Byte

        ' Timer1 is stopped while the modal password dialog is open and started again only after
        ' both comparisons finish.
        Timer1.Enabled = False

        ' getPasswordText is set before the dialog opens so the dialog can show it; the typed
        ' entry comes back through passwordGuessArray.
        getPasswordText = "This ECU is password protected!"
        frmGetPassword.ShowDialog(Me)
        frmGetPassword.Dispose()
        For i = 0 To 15
            password(i) = 0
        Next
        ' No master password is built in: these zero bytes match no typed entry, which is padded
        ' with spaces.

        answer = True
        ' Every byte is checked and any mismatch clears the result; the loop length follows
        ' passwordArray's bounds, not the guess array's.
        For i = 0 To UBound(arrayData.passwordArray)
            If arrayData.passwordArray(i) <> arrayData.passwordGuessArray(i) Then
                answer = False
            End If
        Next

        ' The fallback comparison uses the local 16-byte buffer and only runs when the stored
        ' password did not match.
        If answer = False Then  'try other password

            answer = True
            For i = 0 To UBound(arrayData.passwordArray)
                If password(i) <> arrayData.passwordGuessArray(i) Then
                    answer = False
                End If
            Next

        End If
        AskForPassword = answer


        Timer1.Enabled = True

    End Function

    Sub enablePasswordFeatures()

        ' Every control below is enabled or disabled together from this single flag, after all
        ' open windows are closed so none stays open on a locked session.
        Dim value As Boolean = passwordValidFlag

        CloseAllWindows()

        'file menu stuff
        OpenToolStripMenuItem.Enabled = value
        OpenFuelMenu.Enabled = value
        OpenIgnitionMenu.Enabled = value
        ImportFuelMenu.Enabled = value
        ImportIgnitionMenu.Enabled = value
        ImportDesiredLambdaMenu.Enabled = value
        ExportFuelMenu.Enabled = value
        ExportIgnitionMenu.Enabled = value
        ExportDesiredLambdaMenu.Enabled = value
        SaveToolStripMenuItem.Enabled = value
        SaveToolStripButton.Enabled = value
        SaveAsToolStripMenuItem.Enabled = value
        menuFileCompare.Enabled = value

        MenuSetupTables.Enabled = value
        MenuSetup.Enabled = value
        menuSetupLight.Enabled = value
        menuChargeTime.Enabled = value
        MenuFuel.Enabled = value
        MenuIgnition.Enabled = value
        MenuDesiredLambda.Enabled = value
        MenuLambdaControl.Enabled = value
        menuUserCut.Enabled = value
        Menu3dFuel.Enabled = value
        Menu3dIgnition.Enabled = value
        Menu3dLambdaDesired.Enabled = value
        Menu3dLambdaCorrection.Enabled = value

        MenuAWBcomp.Enabled = value
        MenuCylinderComp.Enabled = value
        menuMapCompFuelNew.Enabled = value
        menuBaroCompFuel.Enabled = value
        menuTuningSlider.Enabled = value

        MenuDigitalInputs.Enabled = value
        MenuDigitalOutputs.Enabled = value
        menuDigitalNames.Enabled = value

        MenuFuelFactors.Enabled = value
        MenuIac.Enabled = value
        MenuIgnitionFactor.Enabled = value
        MenuLambdaArray.Enabled = value
        MenuLambdaControl.Enabled = value
        MenuPassword.Enabled = value
        MenuRealTimePlot.Enabled = value
        MenuAccelComp.Enabled = value
        MenuSaveEcuData.Enabled = value
        MenuSystemColors.Enabled = value
        menuFuelAngle.Enabled = value
        menuCylinderCompFuel.Enabled = value
        menuStartingComp.Enabled = value
        menuUser.Enabled = value
        menuAFcomp.Enabled = value
        menuAIcomp.Enabled = value
        menuCFcomp.Enabled = value
        menuCIcomp.Enabled = value

        menuPwm1.Enabled = value
        menuPwm2.Enabled = value
        menuPwm3.Enabled = value
        menuPwm4.Enabled = value

        menuPwm5.Enabled = value
        menuPwm6.Enabled = value
        menuPwm7.Enabled = value
        menuPwm8.Enabled = value
        MenuPwm.Enabled = value
        menuTractionControl.Enabled = value
        menuLaunchControl.Enabled = value
        menuAntiLagControl.Enabled = value

        menuEcuNotes.Enabled = value
        menuSecondaryTables.Enabled = value
        menu2DGraph.Enabled = value
        menu3dGraph.Enabled = value
        menuPeakAndHold.Enabled = value
        MenuSetupSensors.Enabled = value
        menuUserData.Enabled = value
        menuSetupUserSensors.Enabled = value
        menuUav.Enabled = value
        menuDataAcqChannel.Enabled = value

        ExportMenuItem.Enabled = value
        ImportMenuItem.Enabled = value
        UpdateFirmware.Enabled = value

        OpenToolStripButton.Enabled = value
        PrintToolStripButton.Enabled = value
        FuelButton.Enabled = value
        IgnitionButton.Enabled = value

        'since we just loged in, set the main menu to reflect the new password level.
        setupFeatures()
    End Sub

    Public Function myMsgBox(ByVal myMessage As String, Optional ByVal myType As myMsgBoxType = myMsgBoxType.Ok) As myMsgBoxAnswer
        Try
            ' Manual start position keeps the message form from centering itself; the message,
            ' type and answer all travel through fields on frmMsg.
            frmMsg.StartPosition = FormStartPosition.Manual
            frmMsg.myMessageString = myMessage
            frmMsg.myMessageType = myType
            frmMsg.ShowDialog(Me)
            ' The answer is read before Dispose, because disposing clears the form that holds it.
            myMsgBox = frmMsg.myMessageAnswer
            frmMsg.Dispose()
        Catch
            ' If showing the dialog throws, the function returns the enum's default value of zero,
            ' which callers treat as whatever answer has that value.
            Debug.Print("myMsgbox Error")
        End Try
    End Function

    Private Sub ContentsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuHelpManual.Click
        OpenBrowserHelpFile()
    End Sub

    Private Sub HelpToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HelpToolStripButton.Click
        OpenBrowserHelpFile()
    End Sub

    'Real Time Plot window
    Private Sub MenuRealTimePlot_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuRealTimePlot.Click
        OpenRealTimePlot()
    End Sub

    Private Sub MenuLambdaArray_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuLambdaArray.Click
        OpenLambdaArray()
    End Sub

    Private Sub Menu3dLambdaCorrection_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Menu3dLambdaCorrection.Click
        Open3dLambdaCorrectionPlot()
    End Sub

    Private Sub Menu3dLambdaDesired_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Menu3dLambdaDesired.Click
        Open3dLambdaDesiredPlot()
    End Sub

    Sub UpdateOpenWindows()

        ' Only visible windows are rebuilt or redrawn, so hidden windows refresh when they are
        ' next opened.
        If frmFuelGrid.Visible Then frmFuelGrid.SetupWindow()
        If frmIgnitionGrid.Visible Then frmIgnitionGrid.SetupWindow()
        If frm3DFuelPlot.Visible Then frm3DFuelPlot.DrawSurface()
        If frm3DIgnitionPlot.Visible Then frm3DIgnitionPlot.DrawSurface()
        If frm3dGraph.Visible Then frm3dGraph.DrawSurface()

    End Sub


    Private Sub setupDataExpander()

        ' Non-privileged users lose both data expander menu items and the data expander window is
        ' hidden.
        If superUserFlag Or experimentalUserFlag Then
            ' Mode 1 relabels the main item as a disable action and hides the setup item; any
            ' other mode shows the setup item and leaves the label unchanged.
            If enginedata.dataExpanderMode = 1 Then
                menuDataExpander.Text = "Disable the ECU as a Data Expander"
                menuDataExpanderSetup.Visible = False
            Else
                menuDataExpanderSetup.Visible = True
            End If
        Else
            menuDataExpanderSetup.Visible = False
            menuDataExpander.Visible = False
            frmDataExpander.Visible = False
        End If

    End Sub

End Class
