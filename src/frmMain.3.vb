' Loads, saves and sends tune data for the main form. The open handlers pass an index to
' OpenEcuFile: 0 for the whole file, 1 for fuel, 2 for ignition and 3 for desired lambda.
' OpenEcuFile reads the file through ReadDataFromFile into the shared frmGlobal engine and array
' data, then refreshes menus and windows. When an ECU is online, it can push the same selection to
' the ECU with SendDataToECU. ReadDataFromFile checks the file's text header and picks a reader by
' header byte; for header values 1 to 4 it converts temperature and pressure fields in place with
' fixTempParameters and fixPressureParameters.
Option Explicit On

Imports System.IO
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Chains writes to the ECU through frmEthernet, and each write is guarded by response, so the
    ''' first failure stops all later writes and leads to the error box at the end. Index 0 sends
    ''' everything and then all three tables. Indexes 1, 2 and 3 send only fuel, ignition or desired
    ''' lambda, each followed by the table arrays and the setup block. Any other index writes
    ''' nothing and shows no message, since response stays True.
    ''' </summary>
    Public Sub SendDataToECU(ByVal index As Integer) 'downloads data to ECU
        ' Starts True so that the table blocks below run for indexes 1 to 3, which skip the full
        ' download.
        Dim response As Boolean = True
        Dim x As Integer
        Dim compIndex As Integer
        Dim disSlotIndex As Integer


        ' Each write after the first runs only while response is still True. For example, a False
        ' from WriteCompArrays skips every remaining write in this block and in every table block
        ' below.
        If index = 0 Then 'ECU Download
            Call frmSensor.updateTemperatureArrays()
            response = frmEthernet.WriteAnalogArrays()
            If (response) Then response = frmEthernet.WriteCompArrays()
            If (response) Then response = frmEthernet.WriteDigitalArrays()
            If (response) Then response = frmEthernet.WriteSetupBlock()
            If (response) Then response = frmEthernet.DataAcqErase()
            If (response) Then response = frmEthernet.WriteTableArrays()
            If (response) Then response = frmEthernet.WriteIdle(False)
            If (response) Then response = frmEthernet.WriteAccel()
            If (response) Then response = frmEthernet.WriteMaf()
            If (response) Then response = frmEthernet.WriteLaunchControl()
            If (response) Then response = frmEthernet.WriteUav()
            If (response) Then response = frmEthernet.WriteChargeTime()
            ' The three calls send sets 0, 1 and 2, all with the same False flag.
            If (response) Then response = frmEthernet.WritePrimarySecondaryArrays(False, 0)
            If (response) Then response = frmEthernet.WritePrimarySecondaryArrays(False, 1)
            If (response) Then response = frmEthernet.WritePrimarySecondaryArrays(False, 2)
            If (response) Then response = frmEthernet.WriteLambda()
            If (response) Then response = frmEthernet.WriteExtraArray(0, 634)
            If (response) Then response = frmEthernet.WriteBasicMode()
            If (response) Then response = frmEthernet.WriteUserData()
            If (response) Then response = frmEthernet.WriteTractionControl()
            If (response) Then response = frmEthernet.WritePeakAndHold()
            If (response) Then response = frmEthernet.WriteExtra()
            If (response) Then response = frmEthernet.WriteFuelAngleArrays()
            If (response) Then response = frmEthernet.WriteCylinderComp()
            If (response) Then response = frmEthernet.WriteStarting()
            If (response) Then response = frmEthernet.WriteDataExpander()
            If (response) Then response = frmEthernet.WriteLambdaCorrectionFlagArray()
            If (response) Then response = frmEthernet.WriteOilInjection()
            If (response) Then
                ' One write per element, indexed from 0 to the upper bound and passed as a Byte.
                ' The inner check stops further writes after a failure, while the loop itself
                ' still counts to the end. CByte throws OverflowException for an index above 255.
                For x = 0 To UBound(frmGlobal.engineData.user)
                    If (response) Then response = frmEthernet.WriteUserArrays(CByte(x))
                Next
            End If
            If (response) Then
                For x = 0 To UBound(frmGlobal.engineData.pwm)
                    If (response) Then response = frmEthernet.WritePwm(CByte(x))
                Next
            End If
            If (response) Then
                For compIndex = 0 To UBound(frmGlobal.engineData.comp)
                    If (response) Then response = frmEthernet.WriteCompA(CByte(compIndex))
                Next
            End If
            If (response) Then response = frmEthernet.WriteCompB(0)
            If (response) Then response = frmEthernet.WriteCompB(1)
            ' This loop is not wrapped in an If like the loops above, but the check in each
            ' iteration has the same effect.
            For disSlotIndex = 0 To UBound(frmGlobal.engineData.hbridge)
                If (response) Then response = frmEthernet.WriteHbridge(CByte(disSlotIndex))
            Next
            ' Its return value is not assigned, so it runs even after a failed write and cannot
            ' change response.
            Call frmEthernet.DataAcqErase()
        End If

        ' For index 0 this follows the full block, so it runs only if that block ended with
        ' response True. The ignition table is sent over its full range: 0 to the upper bound of
        ' the second dimension, then 0 to the upper bound of the first.
        If index = 0 Or index = 2 Then 'Ignition Map
            If response Then response = frmEthernet.WriteIgnitionArray(0, UBound(frmGlobal.arrayData.ignition.raw, 2), 0, UBound(frmGlobal.arrayData.ignition.raw, 1))
            If (response) Then
                response = frmEthernet.WriteTableArrays()
                ' The setup block is written here only for a single-table send; for index 0 it was
                ' already written earlier in the chain.
                If response And index = 2 Then response = frmEthernet.WriteSetupBlock() 'write setup block for table change
            End If
        End If

        ' Trace for index 1: the ignition block is skipped, the fuel array is sent from 0 to
        ' UBound(raw, 2) and 0 to UBound(raw, 1), then the table arrays, then the setup block.
        If index = 0 Or index = 1 Then 'fuel Table
            If (response) Then response = frmEthernet.WriteFuelArray(0, UBound(frmGlobal.arrayData.fuel.raw, 2), 0, UBound(frmGlobal.arrayData.fuel.raw, 1))
            If (response) Then

                response = frmEthernet.WriteTableArrays()
                If response And index = 1 Then response = frmEthernet.WriteSetupBlock() 'write setup block for table change

            End If
        End If

        If index = 0 Or index = 3 Then 'Desired lambda Table
            If response Then response = frmEthernet.WriteDesiredLambdaArray(0, UBound(frmGlobal.arrayData.desiredLambda.raw, 2), 0, UBound(frmGlobal.arrayData.desiredLambda.raw, 1))
            If (response) Then
                response = frmEthernet.WriteTableArrays()
                If response And index = 3 Then response = frmEthernet.WriteSetupBlock() 'write setup block for table change
            End If
        End If
        ' One message covers every failing write; which step failed is not reported.
        If response = False Then 'error if no response
            Call myMsgBox("Data Write Error!", myMsgBoxType.Critical)
        End If

    End Sub


    ''' <summary>
    ''' index selects what is read from the file and, if the user confirms, what is sent: 0 all, 1
    ''' fuel, 2 ignition, 3 desired lambda.
    ''' </summary>
    Private Sub OpenEcuFile(ByVal index As Integer) 'Open EcuFile
        Dim openFileDialog1 As New OpenFileDialog()

        ' Opening is refused while the secondary tables are active, before any dialog is shown.
        If usingSecondaryTablesFlag Then
            myMsgBox("Please Change to the Primary Tables before you open a file!", myMsgBoxType.Ok)
            Return
        End If

        openFileDialog1.InitialDirectory = directoryForPed
        openFileDialog1.Filter = "ped Files (*.ped)|*.ped|All Files (*.*)|*.*"

        If openFileDialog1.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then
            Dim FileName As String = openFileDialog1.FileName
            Dim dataFlag As Boolean
            Dim response As myMsgBoxAnswer

            ' Remembered so that the next open or save dialog starts in the same folder.
            directoryForPed = Path.GetDirectoryName(FileName)

            dataFlag = ReadDataFromFile(FileName, index)
            Debug.Print("ReadDataFromFile " & CStr(dataFlag))


            ' These checks and the menu and window setup run whether or not the read succeeded.
            Call frmGlobal.CheckForBadData()
            Call setupPwmChecks()
            Call setupHbridgeChecks()

            Call setupMenus()      'set up main menu
            Call SetupAllWindows() 'activate engine windows

            ' Offline, the file is only loaded. Online with good data, the user chooses: Yes
            ' closes the windows, sends the selection and redetects the ECU through FindEcu, whose
            ' result becomes the online state; No takes the program offline. Bad data also takes
            ' the program offline and shows the data error.
            If (ecuOnline = True) Then
                If dataFlag = True Then
                    response = myMsgBox("Send Data to ECU?", myMsgBoxType.YesNo)
                    If response = myMsgBoxAnswer.Yes Then
                        Call CloseAllWindows()      'close active engine windows
                        Call SendDataToECU(index)   'download all data to ECU
                        ecuOnline = FindEcu(False)  'get ECU type and TC or MC
                    Else
                        ecuOnline = False           'ignore file and go offline
                    End If
                Else
                    ecuOnline = False               'data error
                    Call UpdateStatusBar()
                    response = myMsgBox("Data Error!", myMsgBoxType.Critical)
                End If
            End If

            ' A failed read keeps the previous save name.
            If dataFlag = True Then currentSaveFilename = FileName 'get a file save name
            ' Runs a second time so that windows closed before a send are set up again.
            Call SetupAllWindows()      'activate relevant engine windows
            Call UpdateStatusBar()      'update ECU and file name on status bar
        End If
    End Sub
    ''' <summary>
    ''' Whole-file open, index 0.
    ''' </summary>
    Private Sub OpenFile(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OpenToolStripMenuItem.Click, OpenToolStripButton.Click
        Call OpenEcuFile(0)
    End Sub
    Private Sub OpenFuelMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OpenFuelMenu.Click
        Call OpenEcuFile(1)
    End Sub
    Private Sub OpenIgnitionMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OpenIgnitionMenu.Click
        Call OpenEcuFile(2)
    End Sub
    Private Sub OpenDesiredLambdaOnly_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OpenDesiredLambdaMenu.Click
        Call OpenEcuFile(3)
    End Sub
    ''' <summary>
    ''' Same as OpenFuelMenu_Click; both open with index 1.
    ''' </summary>
    Private Sub menuOpenFuelTable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuOpenFuelTable.Click
        Call OpenEcuFile(1)
    End Sub
    Private Sub menuOpenIgnitionTable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuOpenIgnitionTable.Click
        Call OpenEcuFile(2)
    End Sub
    Private Sub menuOpenDesiredLambdaTable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuOpenDesiredLambdaTable.Click
        Call OpenEcuFile(3)
    End Sub
    ''' <summary>
    ''' Both Save entries go to the save-as handler, so every save asks for a file name.
    ''' </summary>
    Private Sub SaveToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveToolStripButton.Click
        Call SaveAsToolStripMenuItem_Click(sender, e)
    End Sub
    Private Sub SaveToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveToolStripMenuItem.Click
        Call SaveAsToolStripMenuItem_Click(sender, e)
    End Sub
    Private Sub SaveAsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveAsToolStripMenuItem.Click
        Dim saveFileDialog1 As New SaveFileDialog()

        saveFileDialog1.InitialDirectory = directoryForPed
        saveFileDialog1.Filter = "ped Files (*.ped)|*.ped"
        ' With AddExtension and DefaultExt set, a typed name such as "tune" is saved as
        ' "tune.ped".
        saveFileDialog1.AddExtension = True
        saveFileDialog1.DefaultExt = "ped"

        If saveFileDialog1.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then
            Dim FileName As String = saveFileDialog1.FileName
            directoryForPed = Path.GetDirectoryName(FileName)
            SaveDataToFile(FileName, False, False)
            currentSaveFilename = FileName 'get a file save name
            Call UpdateStatusBar()      'update ECU and file name on status bar
        End If

    End Sub
    ''' <summary>
    ''' Appends ext unless the name already ends with it, compared without regard to case. With ext
    ''' ".ped", "tune" takes its right 4 characters, "tune", which differ, giving "tune.ped";
    ''' "TUNE.PED" ends in ".PED" and is returned unchanged. ext is appended exactly as given, with
    ''' no dot added.
    ''' </summary>
    Function fixFileName(ByVal fileName As String, ByVal ext As String) As String
        Dim temp As String
        Dim tempFileName As String

        tempFileName = fileName
        temp = Microsoft.VisualBasic.Right(fileName, ext.Length)

        If (temp.ToLower <> ext.ToLower) Then
            tempFileName = tempFileName & ext
        End If

        Return tempFileName
    End Function

    ''' <summary>
    ''' Converts the temperature fields of frmGlobal.engineData in place to ECU units through
    ''' TemperatureToEcuUnits. Because the arrays are overwritten, it must run only once per load,
    ''' since a second call would convert values that are already converted. Most fields are stored
    ''' as tenths and divided by 10 first, so 255 becomes 25.5 before conversion.
    ''' </summary>
    Private Sub fixTempParameters()
        Dim slot, channel, channelArray, analogCutPoint, accelRate As Integer
        Dim startingFuelTempArray, UserDataChannel, UserDataChannelArray As Integer
        Dim temp As Single

        ' Digital outputs keep two values per slot, at slot*2 and slot*2+1, so slot 3 uses entries
        ' 6 and 7. Only the temperature output types are converted, and unlike the fields below
        ' these values are passed without dividing by 10.
        For slot = 0 To UBound(frmGlobal.engineData.digitalOutputType)
            If (frmGlobal.engineData.digitalOutputType(slot) = DIGITAL_OUTPUT_TYPE_AIR) _
            Or (frmGlobal.engineData.digitalOutputType(slot) = DIGITAL_OUTPUT_TYPE_WATER) _
            Or (frmGlobal.engineData.digitalOutputType(slot) = DIGITAL_OUTPUT_TYPE_USER_TEMP_1) _
            Or (frmGlobal.engineData.digitalOutputType(slot) = DIGITAL_OUTPUT_TYPE_USER_TEMP_2) Then '-40F + 400 = 360F = 200C = 2000
                frmGlobal.engineData.digitalOutputValues(slot * 2) = frmGlobal.TemperatureToEcuUnits(frmGlobal.engineData.digitalOutputValues(slot * 2))
                frmGlobal.engineData.digitalOutputValues((slot * 2) + 1) = frmGlobal.TemperatureToEcuUnits(frmGlobal.engineData.digitalOutputValues((slot * 2) + 1))
            End If
        Next

        For channelArray = 0 To UBound(frmGlobal.engineData.iacTempArray) '-40C + 40C = 80C = 800
            temp = CSng(frmGlobal.engineData.iacTempArray(channelArray) / 10)
            frmGlobal.engineData.iacTempArray(channelArray) = frmGlobal.TemperatureToEcuUnits(temp)
        Next
        For channelArray = 0 To UBound(frmGlobal.engineData.comp)
            For channel = 0 To UBound(frmGlobal.engineData.comp(channelArray).tempArray)
                temp = CSng(frmGlobal.engineData.comp(channelArray).tempArray(channel) / 10)
                frmGlobal.engineData.comp(channelArray).tempArray(channel) = frmGlobal.TemperatureToEcuUnits(temp)
            Next
        Next
        ' Only cut points on channels 9 through 12 are converted, and both bounds, in columns 0
        ' and 1, are handled.
        For analogCutPoint = 0 To UBound(frmGlobal.engineData.analogCutChannel)
            If (frmGlobal.engineData.analogCutChannel(analogCutPoint) = 9) _
            Or (frmGlobal.engineData.analogCutChannel(analogCutPoint) = 10) _
            Or (frmGlobal.engineData.analogCutChannel(analogCutPoint) = 11) _
            Or (frmGlobal.engineData.analogCutChannel(analogCutPoint) = 12) Then
                temp = CSng(frmGlobal.engineData.analogCutPoints(analogCutPoint, 0) / 10)
                frmGlobal.engineData.analogCutPoints(analogCutPoint, 0) = frmGlobal.TemperatureToEcuUnits(temp)
                temp = CSng(frmGlobal.engineData.analogCutPoints(analogCutPoint, 1) / 10)
                frmGlobal.engineData.analogCutPoints(analogCutPoint, 1) = frmGlobal.TemperatureToEcuUnits(temp)
            End If
        Next

        For accelRate = 0 To UBound(frmGlobal.engineData.accelTempArray)
            temp = CSng(frmGlobal.engineData.accelTempArray(accelRate) / 10)
            frmGlobal.engineData.accelTempArray(accelRate) = frmGlobal.TemperatureToEcuUnits(temp)
        Next
        ' A single value, converted with the same tenths rule.
        temp = CSng(frmGlobal.engineData.lambdaMinTemp / 10)
        frmGlobal.engineData.lambdaMinTemp = frmGlobal.TemperatureToEcuUnits(temp)


        ' The x and y axes of each pwm slot are checked separately, so a slot with only one
        ' temperature axis converts only that axis.
        For slot = 0 To UBound(frmGlobal.engineData.pwm)
            If (frmGlobal.engineData.pwm(slot).xType = PWM_TYPE_AIR_TEMP) _
            Or (frmGlobal.engineData.pwm(slot).xType = PWM_TYPE_WATER_TEMP) _
            Or (frmGlobal.engineData.pwm(slot).xType = PWM_TYPE_USER_1_TEMP) _
            Or (frmGlobal.engineData.pwm(slot).xType = PWM_TYPE_USER_2_TEMP) Then
                For channelArray = 0 To UBound(frmGlobal.engineData.pwm(slot).xArray)
                    temp = CSng(frmGlobal.engineData.pwm(slot).xArray(channelArray) / 10)
                    frmGlobal.engineData.pwm(slot).xArray(channelArray) = frmGlobal.TemperatureToEcuUnits(temp)
                Next
            End If
            If (frmGlobal.engineData.pwm(slot).yType = PWM_TYPE_AIR_TEMP) _
            Or (frmGlobal.engineData.pwm(slot).yType = PWM_TYPE_WATER_TEMP) _
            Or (frmGlobal.engineData.pwm(slot).yType = PWM_TYPE_USER_1_TEMP) _
            Or (frmGlobal.engineData.pwm(slot).yType = PWM_TYPE_USER_2_TEMP) Then
                For channelArray = 0 To UBound(frmGlobal.engineData.pwm(slot).yArray)
                    temp = CSng(frmGlobal.engineData.pwm(slot).yArray(channelArray) / 10)
                    frmGlobal.engineData.pwm(slot).yArray(channelArray) = frmGlobal.TemperatureToEcuUnits(temp)
                Next
            End If
        Next


        For startingFuelTempArray = 0 To UBound(frmGlobal.engineData.startingFuelTempArray)
            temp = CSng(frmGlobal.engineData.startingFuelTempArray(startingFuelTempArray) / 10)
            frmGlobal.engineData.startingFuelTempArray(startingFuelTempArray) = frmGlobal.TemperatureToEcuUnits(temp)
        Next

        ' Only user channels of the two user temperature kinds have their channel arrays
        ' converted.
        For UserDataChannel = 0 To UBound(frmGlobal.engineData.user)
            If (frmGlobal.engineData.user(UserDataChannel).channel = USER_CHANNEL_USER_TEMP_1) _
            Or (frmGlobal.engineData.user(UserDataChannel).channel = USER_CHANNEL_USER_TEMP_2) Then
                For UserDataChannelArray = 0 To UBound(frmGlobal.engineData.user(UserDataChannel).channelArray)
                    temp = CSng(frmGlobal.engineData.user(UserDataChannel).channelArray(UserDataChannelArray) / 10)
                    frmGlobal.engineData.user(UserDataChannel).channelArray(UserDataChannelArray) = frmGlobal.TemperatureToEcuUnits(temp)
                Next
            End If
        Next

    End Sub

    ''' <summary>
    ''' Rescales the pressure and frequency fields of the loaded data in place. The kpa2psi
    ''' conversions below run only when systemPressureType is 1, but the barometer and MAP sensor
    ''' calibrations are rescaled for every pressure type. Like fixTempParameters, it must run only
    ''' once per load.
    ''' </summary>
    Private Sub fixPressureParameters()
        Dim slot, row, pt, point As Integer

        If (frmGlobal.engineData.systemPressureType = 1) Then
            For slot = 0 To UBound(frmGlobal.engineData.digitalOutputType)
                If (frmGlobal.engineData.digitalOutputType(slot) = DIGITAL_OUTPUT_TYPE_MAP) Then
                    ' CShort rounds halves to even and throws OverflowException if a converted
                    ' value falls outside -32768 to 32767.
                    frmGlobal.engineData.digitalOutputValues(slot * 2) = CShort(frmGlobal.kpa2psi(frmGlobal.engineData.digitalOutputValues(slot * 2)))
                    frmGlobal.engineData.digitalOutputValues((slot * 2) + 1) = CShort(frmGlobal.kpa2psi(frmGlobal.engineData.digitalOutputValues((slot * 2) + 1)))
                End If
            Next

            If (frmGlobal.engineData.accelType = ACCEL_TYPE_MAP) Then
                For row = 0 To UBound(frmGlobal.engineData.accelRateArray)
                    frmGlobal.engineData.accelRateArray(row) = CShort(frmGlobal.kpa2psi(frmGlobal.engineData.accelRateArray(row)))
                Next
                For row = 0 To UBound(frmGlobal.engineData.accelLoadArray)
                    ' The load axis is converted and then multiplied by 10, keeping one decimal; a
                    ' psi result of 12.34 is stored as 123.
                    frmGlobal.engineData.accelLoadArray(row) = CShort(frmGlobal.kpa2psi(frmGlobal.engineData.accelLoadArray(row)) * 10)
                Next
            End If

            ' Converted whenever the pressure type is 1, independent of the accel or IAC load
            ' type.
            For point = 0 To UBound(frmGlobal.engineData.mapCompMapArray)
                frmGlobal.engineData.mapCompMapArray(point) = CShort(frmGlobal.kpa2psi(frmGlobal.engineData.mapCompMapArray(point)))
            Next

            If (frmGlobal.engineData.iacLoadType = IAC_LOAD_TYPE_MAP) Then
                For point = 0 To UBound(frmGlobal.engineData.iacLoadArray)
                    frmGlobal.engineData.iacLoadArray(point) = CShort(frmGlobal.kpa2psi(frmGlobal.engineData.iacLoadArray(point)))
                Next
                frmGlobal.engineData.iacMaxLoad = CShort(frmGlobal.kpa2psi(frmGlobal.engineData.iacMaxLoad))
            End If

        End If

        ' Frequency inputs are divided by 20 instead of converted, so a stored 1000 becomes 50.
        ' Because CShort rounds halves to even, 1010 gives 50 and 1030 gives 52.
        If (frmGlobal.engineData.barometerChannel >= 10) Then  '10 = #
            frmGlobal.engineData.barometerUpperCal = CShort(frmGlobal.engineData.barometerUpperCal / 20) '0.05Hz = 1 = 1Hz
            frmGlobal.engineData.barometerLowerCal = CShort(frmGlobal.engineData.barometerLowerCal / 20) '0.05Hz = 1 = 1Hz
        Else
            frmGlobal.engineData.barometerUpperCal = CShort(frmGlobal.kpa2psi(frmGlobal.engineData.barometerUpperCal))
            frmGlobal.engineData.barometerLowerCal = CShort(frmGlobal.kpa2psi(frmGlobal.engineData.barometerLowerCal))
        End If

        ' The MAP sensor uses the same split: types at or above MAP_SENSOR_TYPE_FREQ_1 are divided
        ' by 20, and all others go through kpa2psi.
        If (frmGlobal.engineData.mapSensorType >= MAP_SENSOR_TYPE_FREQ_1) Then
            frmGlobal.engineData.mapSensorUpperCal = CShort(frmGlobal.engineData.mapSensorUpperCal / 20) '0.05Hz = 1 = 1Hz
            frmGlobal.engineData.mapSensorLowerCal = CShort(frmGlobal.engineData.mapSensorLowerCal / 20) '0.05Hz = 1 = 1Hz
        Else
            frmGlobal.engineData.mapSensorUpperCal = CShort(frmGlobal.kpa2psi(frmGlobal.engineData.mapSensorUpperCal))
            frmGlobal.engineData.mapSensorLowerCal = CShort(frmGlobal.kpa2psi(frmGlobal.engineData.mapSensorLowerCal))
        End If

        If (frmGlobal.engineData.systemPressureType = 1) Then
            If frmGlobal.engineData.loadType = LOAD_TYPE_MAP Then
                For pt = 0 To UBound(frmGlobal.arrayData.loadArray)
                    ' CUShort throws OverflowException when a result rounds below 0 or above
                    ' 65535.
                    frmGlobal.arrayData.loadArray(pt) = CUShort(frmGlobal.kpa2psi(frmGlobal.arrayData.loadArray(pt)))
                Next
            End If
        End If


    End Sub
    Private Sub oldDataWarning()
        Call myMsgBox("You have loaded data from an older version. Please check you data!", myMsgBoxType.Ok)
    End Sub

    ''' <summary>
    ''' Reads a data file into the shared engine and array data. It returns True only if the header
    ''' text is recognized and the reader chosen by the header byte returns True. StartingPosition
    ''' lets the header begin later in the file. After the reader is disposed, a whole-file read
    ''' judged to have changed sensor definitions resets the sensor settings and warns the user.
    ''' </summary>
    Public Function ReadDataFromFile(ByVal FileName As String, ByVal index As Integer, Optional ByVal StartingPosition As Integer = 0) As Boolean

        Dim r As New FileInfo(FileName)
        Dim fileReader As BinaryReader
        Dim fileVersion As String
        Dim fileVersionNumber As String
        Dim fileVersionWarning As Boolean
        Dim finalCheckSum, FileHeader As Byte
        Dim fileChecksum As Byte
        Dim goodDataFlag As Boolean
        Dim Temp() As Byte

        ' The function name doubles as the result variable; each path below overwrites it, and an
        ' IOException sets it to False.
        ReadDataFromFile = True
        goodDataFlag = True
        ' The file is opened inside the Try, so an open or read error makes the read return False,
        ' and Finally disposes the reader.
        fileReader = Nothing

        Try
            fileReader = New BinaryReader(r.OpenRead())
            ' Bytes before the header are read and discarded so that the header is found at
            ' StartingPosition.
            If StartingPosition > 0 Then   'used for ped in download flash
                Temp = fileReader.ReadBytes(StartingPosition)
            End If

            ' The 51-character header holds the file type text in its first 33 characters and a
            ' version text in characters 38 to 44, which is compared with versionString. A version
            ' mismatch matters only for header value 5.
            fileVersion = New String(fileReader.ReadChars(51))
            fileVersionNumber = fileVersion
            fileVersion = Microsoft.VisualBasic.Left(fileVersion, 33) 'Evaluates to the file type text
            fileVersionNumber = Mid(fileVersionNumber, 38, 7) 'Evaluates to "V. 5.xxx"
            fileVersionWarning = False
            If StrComp(fileVersionNumber, versionString) <> 0 Then
                fileVersionWarning = True
            End If
            ' Any of the four type texts is accepted; the header byte that follows, not the text,
            ' picks the reader.
            If (StrComp("Contoso Engine Controls Data File", fileVersion) = 0) _
            Or (StrComp("Contoso Engine Controls File (V3.", fileVersion) = 0) _
            Or (StrComp("Contoso Engine Controls File (V4.", fileVersion) = 0) _
            Or (StrComp("Contoso Engine Controls File (V5.", fileVersion) = 0) Then
                ' Three bytes follow the text: the header value that selects the reader, the
                ' checksum passed into the reader, and a byte that is read only to move past it.
                FileHeader = fileReader.ReadByte()
                finalCheckSum = fileReader.ReadByte()
                fileChecksum = fileReader.ReadByte() 'Skip the Dummy (Checksum) Byte.

                ' Values 1 to 4 use the oldCode readers, then convert temperatures before
                ' pressures and show oldDataWarning. Value 5 uses ReadData_V_5 directly with no
                ' conversion, and any other value fails the read.
                Select Case FileHeader
                    Case 1
                        ReadDataFromFile = oldCode.ReadData_V_1(fileReader, index, finalCheckSum)
                        ' Header 1 always marks the sensor definitions as changed, while header 2
                        ' does so only when finalCheckSum is 0 after the read.
                        goodDataFlag = False
                        Call fixTempParameters()
                        Call fixPressureParameters()
                        Call oldDataWarning()
                    Case 2
                        ReadDataFromFile = oldCode.ReadData_V_2(fileReader, index, finalCheckSum)
                        If (finalCheckSum = 0) Then
                            goodDataFlag = False
                        End If
                        Call fixTempParameters()
                        Call fixPressureParameters()
                        Call oldDataWarning()
                    Case 3
                        ReadDataFromFile = oldCode.ReadData_V_3(fileReader, index, finalCheckSum)
                        Call fixTempParameters()
                        Call fixPressureParameters()
                        Call oldDataWarning()
                    Case 4
                        ReadDataFromFile = oldCode.ReadData_V_4(fileReader, index, finalCheckSum)
                        ' For header 4, the conversions and the warning happen only when
                        ' finalCheckSum is 0 after the read.
                        If (finalCheckSum = 0) Then
                            Call fixTempParameters()
                            Call fixPressureParameters()
                            Call oldDataWarning()
                        End If
                    Case 5
                        If fileVersionWarning = True Then
                            Call myMsgBox("Warning: This file was created in version. (V" & fileVersionNumber & ")" & vbNewLine & "Please check your data!", myMsgBoxType.Critical)
                        End If
                        ReadDataFromFile = ReadData_V_5(fileReader, index, finalCheckSum)
                    Case Else
                        ReadDataFromFile = False
                End Select
            Else
                ReadDataFromFile = False
            End If
        Catch ex As IOException
            ' Only IOException is turned into False here; any other exception still reaches the
            ' caller after Finally disposes the reader.
            ReadDataFromFile = False
        Finally
            If fileReader IsNot Nothing Then
                DirectCast(fileReader, IDisposable).Dispose()
            End If
        End Try

        ' Runs after the file is closed, and only for a whole-file read, so a single-table open
        ' never resets sensor settings. For example, header 1 with index 0 shows the message and
        ' sets the air, water, MAP and barometer sensor settings to 0 or MAP_SENSOR_TYPE_NONE.
        If (goodDataFlag = False) And (index = 0) Then
            Call myMsgBox("Sensor definitions have changed! Please check them.", myMsgBoxType.Critical)
            engineData.airTempSensorType = 0
            engineData.waterTempSensorType = 0
            engineData.mapSensorType = MAP_SENSOR_TYPE_NONE
            engineData.barometerChannel = 0
            engineData.barometerType = MAP_SENSOR_TYPE_NONE
        End If

    End Function


End Class
