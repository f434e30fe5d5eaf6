Option Explicit On

Partial Public Class frmMain

    ''' <summary>
    ''' Whose amounts are in the toolbar text boxes: 1-3 the fuel, ignition and desired lambda
    ''' grids, otherwise the window number of the focused window (15 table setup ...), 0 none.
    ''' </summary>
    Private addMultSmoothIndex As Integer

    ''' <summary>
    ''' Waits n tenths of a second; Delay(10) waits 1 second. The window keeps handling its
    ''' messages meanwhile.
    ''' </summary>
    Sub Delay(ByVal n As Integer)
        Dim watch As Stopwatch = Stopwatch.StartNew()
        Do While watch.ElapsedMilliseconds < n * 100
            Application.DoEvents()
            Delay1(10)
        Loop
    End Sub

    ''' <summary>
    ''' Waits n milliseconds. Nothing else runs meanwhile, so a wait for an ECU reply is not
    ''' interrupted by another request.
    ''' </summary>
    Sub Delay1(ByVal n As Integer)
        System.Threading.Thread.Sleep(n)
    End Sub

    ''' <summary>
    ''' Shows the connection state, the ECU firmware and address, the missed frames, this
    ''' monitor's version and the file the data came from.
    ''' </summary>
    Sub UpdateStatusBar()
        Dim state As String = "ECU Offline"

        If bootLoadModeFlag Then state = "ECU Bootload Mode"
        If incorrectVersionModeFlag Then state = "ECU Incorrect Version"
        If ecuOnline Then state = "ECU Online"
        StatusBarLabel1.Text = state
        StatusBarLabel2.Text = If(ecuOnline, "Version " & p1VersionString, "")
        StatusBarLabel3.Text = If(ecuOnline, "IP " & myIpAddress, "")
        StatusBarLabel4.Text = "Missed Frames " & frameMissedCount.ToString("F0")
        StatusBarLabel6.Text = "Monitor " & versionString
        StatusBarLabel5.Text = "File: " & System.IO.Path.GetFileName(currentSaveFilename)
    End Sub

    ''' <summary>
    ''' Colours the four marker buttons for the grid with focus: 1 fuel, 2 ignition, 3 desired
    ''' lambda. 0 disables them.
    ''' </summary>
    Sub SetupMarkers(ByVal index As Integer)
        Dim markers() As ToolStripButton = {MarkerButton1, MarkerButton2, MarkerButton3, MarkerButton4}

        For i As Integer = 0 To UBound(markers)
            markers(i).Enabled = (index <> 0)
            Select Case index
                Case 1
                    markers(i).BackColor = FuelArrayMarkerColor(i)
                Case 2
                    markers(i).BackColor = IgnitionArrayMarkerColor(i)
                Case 3
                    markers(i).BackColor = DesiredLambdaArrayMarkerColor(i)
            End Select
        Next i
    End Sub

    ''' <summary>
    ''' Marks the selection of the table with focus in the button's colour (set by SetupMarkers).
    ''' </summary>
    Private Sub MarkerButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MarkerButton1.Click, MarkerButton2.Click, MarkerButton3.Click, MarkerButton4.Click
        Select Case windowWithFocus
            Case 1
                frmFuelGrid.updateMarker(sender.BackColor)
            Case 2
                frmIgnitionGrid.updateMarker(sender.BackColor)
            Case 19
                frmDesiredLambdaGrid.updateMarker(sender.BackColor)
        End Select
    End Sub

    ''' <summary>
    ''' Enables the add, multiply and smooth tools for the window with focus (see
    ''' addMultSmoothIndex; 0 = none). The amounts typed for the window that had focus are kept in
    ''' AddSubFactor and MultDivideFactor, and the new window's amounts are shown. The lambda/AFR
    ''' box is the target in afrMultFactor(0), which the grids read. The gradient belongs to grids
    ''' 1-3 only.
    ''' </summary>
    Sub SetupAddMultSmooth(ByVal index As Integer)
        If addMultSmoothIndex <> 0 Then
            AddSubFactor(addMultSmoothIndex) = CSng(Val(ToolStripAddSubText.Text))
            MultDivideFactor(addMultSmoothIndex) = CSng(Val(ToolStripMultDivideText.Text))
            afrMultFactor(0) = CSng(Val(ToolStripAfrText.Text))
        End If
        If index <> 0 Then
            ToolStripAddSubText.Text = AddSubFactor(index).ToString()
            ToolStripMultDivideText.Text = MultDivideFactor(index).ToString()
            ToolStripAfrText.Text = afrMultFactor(0).ToString()
        End If
        addMultSmoothIndex = index

        ToolStripAddButton.Enabled = (index <> 0)
        ToolStripSubButton.Enabled = (index <> 0)
        ToolStripMultButton.Enabled = (index <> 0)
        ToolStripDivideButton.Enabled = (index <> 0)
        ToolStripSmoothButton.Enabled = (index <> 0)
        toolStripGradientButton.Enabled = (index >= 1) And (index <= 3)
    End Sub

    ''' <summary>
    ''' Hides every child window: the advanced ones and all the others. The saveWindow open flags
    ''' are left as they are, so the windows can be reopened; the Close All menu clears them.
    ''' </summary>
    Sub CloseAllWindows()
        closeAdvancedWindows()
        For Each child As Form In Me.MdiChildren
            child.Visible = False
        Next
    End Sub

    ''' <summary>
    ''' Ticks the PWM table menus whose output is enabled.
    ''' </summary>
    Sub setupPwmChecks()
        Dim menus() As ToolStripMenuItem = {menuPwm1, menuPwm2, menuPwm3, menuPwm4, menuPwm5, menuPwm6, menuPwm7, menuPwm8}

        For i As Integer = 0 To UBound(menus)
            menus(i).Checked = (engineData.pwm(i).enable > 0)
        Next i
    End Sub

    ''' <summary>
    ''' Ticks the H-bridge menus whose bridge is enabled.
    ''' </summary>
    Sub setupHbridgeChecks()
        Dim menus() As ToolStripMenuItem = {menuHbridge1, menuHbridge2, menuHbridge3, menuHbridge4}

        For i As Integer = 0 To UBound(menus)
            menus(i).Checked = (engineData.hbridge(i).enable > 0)
        Next i
    End Sub

    Sub SetupEcuNotes()
        ecuNotesLabel.Text = "Ecu Notes: " & Trim(arrayData.infoString)
    End Sub

    Sub OpenNotes()
        frmNotes.SetupWindow()
        frmNotes.BringToFront()
    End Sub

    ''' <summary>
    ''' Offers to save the settings in the ECU when something was written since the last save.
    ''' </summary>
    Sub checkDataChanged()
        If ecuOnline And dataChangedFlag Then
            If myMsgBox("Save Settings to ECU?", myMsgBoxType.YesNo) = myMsgBoxAnswer.Yes Then SaveToEcu()
        End If
    End Sub

    ''' <summary>
    ''' Asks how the ECU is connected, Direct (static address, myIpPort 2) or Networked
    ''' (broadcast, myIpPort 1), then searches. The question is skipped when show is False and a
    ''' port was already chosen. Any other answer leaves the connection as it was.
    ''' </summary>
    Function FindEcu(ByVal show As Boolean) As Boolean
        If show Or (myIpPort = 0) Then
            Select Case myMsgBox("Search for ECU?", myMsgBoxType.FindEcu)
                Case myMsgBoxAnswer.Direct
                    myIpPort = 2
                Case myMsgBoxAnswer.Networked
                    myIpPort = 1
                Case Else
                    Return ecuOnline
            End Select
        End If
        Return FindEcuQuick(show)
    End Function

    ''' <summary>
    ''' Searches on the port already chosen; asks first only when none was. show is passed to
    ''' FindTheEcu, which then reports the ECU found and reads its data.
    ''' </summary>
    Function FindEcuQuick(ByVal show As Boolean) As Boolean
        If myIpPort = 0 Then Return FindEcu(show)
        ecuOnline = frmEthernet.FindTheEcu(show)
        UpdateStatusBar()
        Return ecuOnline
    End Function

    ''' <summary>
    ''' Tuning › Save Settings to ECU: the ECU stores the settings it was sent.
    ''' </summary>
    Sub SaveToEcu()
        If ecuOnline = False Then
            myMsgBox("ECU must be online!", myMsgBoxType.Ok)
        ElseIf frmEthernet.SaveEcuData() = 100000 Then
            myMsgBox("Save Failed! No reply from the ECU.", myMsgBoxType.Critical)
        Else
            myMsgBox("Settings Saved to ECU", myMsgBoxType.Ok)
        End If
    End Sub

    Private Function isOpen(ByVal window As Form) As Boolean
        Return (Not IsNothing(window)) AndAlso window.Visible
    End Function

    ''' <summary>
    ''' Real-time refresh of the open windows, after each real-time read and while offline. The
    ''' form fields and arrays are Nothing until start-up creates them.
    ''' </summary>
    Private Sub updateWindows()
        For Each grid As frmGrid In New frmGrid() {frmFuelGrid, frmIgnitionGrid, frmDesiredLambdaGrid}
            If isOpen(grid) Then grid.updateCursor()
        Next
        If Not IsNothing(frmDisplayArray) Then
            For Each window As frmDisplay In frmDisplayArray
                If isOpen(window) Then window.updateValues()
            Next
        End If
        If Not IsNothing(frmPwmArray) Then
            For Each window As frmPwm In frmPwmArray
                If isOpen(window) Then window.updateValues()
            Next
        End If
        If Not IsNothing(frmHbridgeArray) Then
            For Each window As frmHbridge In frmHbridgeArray
                If isOpen(window) Then window.updateValues()
            Next
        End If
        For Each window As frmFactors In New frmFactors() {frmFuelFactors, frmIgnitionFactors}
            If isOpen(window) Then window.updateValues()
        Next

        If frmData.Visible Then frmData.UpdateDataGrid()
        If frmDataUser.Visible Then frmDataUser.UpdateDataGrid()
        If frmStatus.Visible Then frmStatus.UpdateValues()
        If frmStatus1.Visible Then frmStatus1.UpdateValues()
        If frmInputDiagnostics.Visible Then frmInputDiagnostics.UpdateValues()
        If frmDataExpander.Visible Then frmDataExpander.updateDisplay()
        If frmBasic.Visible Then frmBasic.updateRpm()
        If frmKnock.Visible Then frmKnock.updateDisplay()
        If frmSpeedo.Visible Then frmSpeedo.updateDisplay()
        If frmSpeedLimit.Visible Then frmSpeedLimit.updateDisplay()
        If frmUav.Visible Then frmUav.updateDisplay()
        If frmStart.Visible Then frmStart.updateDisplay()
        If frmLaunchControl.Visible Then frmLaunchControl.updateDisplay()
        If frmAntiLagControl.Visible Then frmAntiLagControl.updateDisplay()
        If frmOilInjection.Visible Then frmOilInjection.updateDisplay()
        If frmLambdaArray.Visible Then frmLambdaArray.updateCursor()
        If frmSetupUserData.Visible Then frmSetupUserData.UpdateAnalogValues()
        If frmSensor.Visible Then frmSensor.UpdateTpsVoltage()
        If frmTps.Visible Then frmTps.updateValues()
        If frmIac.Visible Then frmIac.displayIacPosition()
        If frmLambda.Visible Then frmLambda.displayLambdaPosition()
        If frmTractionControl.Visible Then frmTractionControl.updateOutputs()
        If frmEtc.Visible Then frmEtc.updateOutputs()
        If frmTelnovo.Visible Then frmTelnovo.updateForm()
        If frmVvc.Visible Then frmVvc.updateForm()
        If frmExtra.Visible Then frmExtra.updateData()
    End Sub

End Class
