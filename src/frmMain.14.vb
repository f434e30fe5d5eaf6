Partial Public Class frmMain

    ''' <summary>
    ''' The main ECU's firmware is not written by this program; frmLoad only chooses the file.
    ''' </summary>
    Private Sub UpdateFirmware_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UpdateFirmware.Click
        ' ShowDialog blocks until the dialog closes, with the main window as owner. A form shown
        ' this way is not disposed when it closes, which is why the next line disposes it.
        frmLoad.ShowDialog(Me)
        frmLoad.Dispose()
    End Sub

    ''' <summary>
    ''' frmLoadOther closes all windows when it loads, so they are set up again afterwards. No menu
    ''' item exists for the VVC path (FileLoadTypes.vvc).
    ''' </summary>
    Private Sub menuUpdateEtcFirmware_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuUpdateEtcFirmware.Click
        ' The load type is set before ShowDialog, so it is already in place when the dialog opens
        ' and stays set while it is open.
        FileLoadType = FileLoadTypes.etc
        frmLoadOther.ShowDialog(Me)
        frmLoadOther.Dispose()
        SetupAllWindows()
    End Sub

    Private Sub ExitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitToolStripMenuItem.Click
        ' Closing the main form raises frmMain_FormClosing, which stops Timer1 and writes the
        ' settings file before the program ends.
        Close()
    End Sub

    Private Sub AboutToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AboutToolStripMenuItem.Click
        ' The About box is just mainWindowLabel's text with a single OK button.
        myMsgBox(mainWindowLabel, myMsgBoxType.Ok)
    End Sub

    Private Sub MenuStopEngine_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuStopEngine.Click
        ' The request goes straight to frmEthernet. No confirmation is asked and ecuOnline is not
        ' checked here.
        frmEthernet.StopEngine()
    End Sub

    Private Sub SaveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveButton.Click, MenuSaveEcuData.Click
        ' The toolbar button and the menu item share this path. SaveToEcu reports an offline ECU,
        ' no reply (a return of 100000) or success.
        SaveToEcu()
    End Sub

    Private Sub MenuSetup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuSetup.Click
        OpenSetup()
    End Sub

    Private Sub MenuSetupSensors_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuSetupSensors.Click
        OpenSensor()
    End Sub

    Private Sub MenuSetupTables_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuSetupTables.Click
        OpenTables()
    End Sub

    ''' <summary>
    ''' The menu item and the toolbar button open the same grid. The desired lambda grid below is
    ''' reached from its menu item only.
    ''' </summary>
    Private Sub MenuFuel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuFuel.Click, FuelButton.Click
        OpenFuelGrid()
    End Sub

    Private Sub MenuIgnition_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuIgnition.Click, IgnitionButton.Click
        OpenIgnitionGrid()
    End Sub

    Private Sub MenuDesiredLambda_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuDesiredLambda.Click
        OpenDesiredLambdaGrid()
    End Sub

    Private Sub Menu3dFuel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Menu3dFuel.Click
        Open3dFuelPlot()
    End Sub

    Private Sub Menu3dIgnition_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Menu3dIgnition.Click
        Open3dIgnitionPlot()
    End Sub

    Private Sub MenuFuelFactors_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuFuelFactors.Click
        OpenFuelFactors()
    End Sub

    Private Sub MenuIgnitionFactor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuIgnitionFactor.Click
        OpenIgnitionFactors()
    End Sub

    Private Sub MenuData_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuData.Click
        OpenDataGrid()
    End Sub

    Private Sub MenuOutputDiagnostics_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuOutputDiagnostics.Click
        OpenOutputDiagnostics()
    End Sub

    Private Sub MenuInputDiagnostics_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuInputDiagnostics.Click
        OpenInputDiagnostics()
    End Sub

    Private Sub MenuTriggerDiagnostics_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuTriggerDiagnostics.Click
        OpenTriggerDiagnostics()
    End Sub

    Private Sub MenuStatus_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuStatus.Click
        OpenStatus()
    End Sub

    Private Sub MenuAWBcomp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuAWBcomp.Click
        OpenComp()
    End Sub

    Private Sub MenuAccelComp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuAccelComp.Click
        OpenAccel()
    End Sub

    Private Sub MenuCylinderComp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuCylinderComp.Click
        OpenCylinder()
    End Sub

    Private Sub MenuIac_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuIac.Click
        OpenIac()
    End Sub

    Private Sub MenuLambdaControl_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuLambdaControl.Click
        OpenLambda()
    End Sub

    Private Sub MenuDigitalInputs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuDigitalInputs.Click
        OpenDigitalInput()
    End Sub

    Private Sub menuOnOff_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuOnOff.Click
        openDigitalOutput()
    End Sub

    Private Sub MenuSystemColors_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuSystemColors.Click
        OpenSystemColors()
    End Sub

    ''' <summary>
    ''' The csv import and export use the table types of ImportDataFromCsvFile: 1 fuel, 2 ignition,
    ''' 3 desired lambda.
    ''' </summary>
    Private Sub ImportTableMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ImportFuelMenu.Click, ImportIgnitionMenu.Click, ImportDesiredLambdaMenu.Click
        Dim openFileDialog As New OpenFileDialog

        ' Import and export share one remembered folder, which WriteConfigFile saves with the
        ' other settings.
        openFileDialog.InitialDirectory = directoryForCsv
        openFileDialog.Filter = "CSV Files (*.csv)|*.csv|All Files (*.*)|*.*"
        If openFileDialog.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            ' The folder is updated only when the user confirms a file. Cancelling leaves both
            ' directoryForCsv and the table unchanged.
            directoryForCsv = IO.Path.GetDirectoryName(openFileDialog.FileName)
            ' csvTableType turns the clicked menu item into the table type 1, 2 or 3.
            ImportDataFromCsvFile(openFileDialog.FileName, csvTableType(sender))
        End If
    End Sub

    Private Sub ExportTableMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExportFuelMenu.Click, ExportIgnitionMenu.Click, ExportDesiredLambdaMenu.Click
        Dim saveFileDialog As New SaveFileDialog

        saveFileDialog.InitialDirectory = directoryForCsv
        saveFileDialog.Filter = "CSV Files (*.csv)|*.csv|All Files (*.*)|*.*"
        If saveFileDialog.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            ' The folder is remembered before the export runs, so it is kept even if the write
            ' below fails.
            directoryForCsv = IO.Path.GetDirectoryName(saveFileDialog.FileName)
            ExportDataToCsvFile(saveFileDialog.FileName, csvTableType(sender))
        End If
    End Sub

    ''' <summary>
    ''' This maps by object identity, so it works for both the import and the export items. Any
    ''' other sender, including both desired lambda items, gives 3; for example, ExportIgnitionMenu
    ''' gives 2.
    ''' </summary>
    Private Function csvTableType(ByVal menu As Object) As Byte
        If menu Is ImportFuelMenu Or menu Is ExportFuelMenu Then Return 1
        If menu Is ImportIgnitionMenu Or menu Is ExportIgnitionMenu Then Return 2
        Return 3
    End Function

    ''' <summary>
    ''' Writes the file that ImportDataFromCsvFile reads: the table name; the load units (for
    ''' desired lambda also the display units and stoichiometric ratio); the rpm row after two
    ''' empty fields; then a row a load index with its load value in the second field. Row r holds
    ''' loadArray(loadPoints - r), as the import stores it back.
    ''' </summary>
    Public Sub ExportDataToCsvFile(ByVal fileName As String, ByVal fileType As Byte)
        Dim table(,) As UShort
        ' These are upper bounds and the loops below include them, and all three tables take their
        ' size from the fuel table's bounds. For tables of 25 by 26 cells, as allocateGlobals
        ' describes, colCount is 24 and rowCount 25.
        Dim colCount As Integer = UBound(arrayData.fuel.cal, 1)
        Dim rowCount As Integer = UBound(arrayData.fuel.cal, 2)
        ' loadValue first carries the stoichiometric ratio for the units line and is then reused
        ' for each row's load value.
        Dim sensorText, loadValue As String
        Dim lineText As New System.Text.StringBuilder

        ' Case Else handles type 3 and any other value, so an unknown type exports the desired
        ' lambda table.
        Select Case fileType
            Case 1
                table = arrayData.fuel.raw
                lineText.AppendLine("Fuel Table (ms)")
            Case 2
                table = arrayData.ignition.raw
                lineText.AppendLine("Ignition Table (deg)")
            Case Else
                table = arrayData.desiredLambda.raw
                lineText.AppendLine("Desired Lambda Table")
        End Select

        Select Case engineData.loadType
            Case LOAD_TYPE_MAP
                ' A systemPressureType of 1 selects the kPa label; any other value gives psi.
                If engineData.systemPressureType = 1 Then sensorText = LOAD_TYPE_MAP_KPA_STRING Else sensorText = LOAD_TYPE_MAP_PSI_STRING
            Case LOAD_TYPE_MAF
                sensorText = LOAD_TYPE_MAF_STRING
            Case Else
                sensorText = LOAD_TYPE_TPS_STRING
        End Select
        lineText.Append(sensorText)
        ' Only the desired lambda file gets units on its second line. The other tables end that
        ' line after the load label.
        If fileType = 3 Then
            If engineData.lambdaDisplayType = 1 Then
                ' The ratio is stored times 100, so a stored 1470 is written as 14.7. The
                ' secondary ratio is used while the secondary tables are in use.
                If usingSecondaryTablesFlag Then loadValue = engineData.lambdaSecondaryStochRatio / 100.0! Else loadValue = engineData.lambdaPrimaryStochRatio / 100.0!
                lineText.Append(",Units AFR," & loadValue)
            Else
                lineText.Append(",Units Lambda")
            End If
        End If
        lineText.AppendLine()

        ' This comma and the comma before each rpm value leave the first two fields of the rpm row
        ' empty. That lines the rpm values up with the cells, which start in the third field.
        lineText.Append(",")
        For col As Integer = 0 To colCount
            ' The rpm values are written as the raw array entries, with no unit conversion.
            lineText.Append("," & arrayData.rpmArray(col))
        Next
        lineText.AppendLine()

        For row As Integer = 0 To rowCount
            If engineData.loadType = LOAD_TYPE_MAP Then
                ' The load axis runs in reverse. With rowCount 25, row 0 shows loadArray(25) and
                ' row 25 shows loadArray(0), so the highest load comes first.
                loadValue = EcuUnitsToPressure(arrayData.loadArray(rowCount - row))
            Else
                loadValue = EcuUnitsToPercent(arrayData.loadArray(rowCount - row))
            End If
            ' Each row starts with an empty field, then its load value, matching the two leading
            ' fields of the rpm row.
            lineText.Append("," & loadValue)
            For col As Integer = 0 To colCount
                Select Case fileType
                    Case 1
                        ' Each raw cell is converted to display units by the function for its
                        ' table type: fuel time, ignition angle or lambda.
                        lineText.Append("," & EcuUnitsToFuelTime(table(col, row)))
                    Case 2
                        lineText.Append("," & EcuUnitsToIgnitionAngle(table(col, row)))
                    Case Else
                        lineText.Append("," & EcuUnitsToLambdaByte(table(col, row)))
                End Select
            Next
            lineText.AppendLine()
        Next

        Try
            ' The whole text is built before anything is written. WriteAllText creates the file or
            ' replaces an existing one.
            System.IO.File.WriteAllText(fileName, lineText.ToString())
        Catch e As Exception
            ' Write errors such as a locked file or a bad path are reported in a message box
            ' rather than thrown. Nothing is retried.
            myMsgBox("File Error!" & vbCrLf & e.Message, myMsgBoxType.Critical)
        End Try
    End Sub

End Class
