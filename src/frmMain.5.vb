' Manages the main window's child windows and its link to the ECU: it opens tool windows, applies
' add, subtract, multiply, divide and smoothing edits to whichever grid window has focus, and
' prepares the child forms at startup. SetupForms makes each default form instance a hidden MDI
' child of this form. The Open routines later call each form's SetupWindow and bring it to the
' front. AddMultiply and Smooth both pick their target from the shared windowWithFocus code.
' Timer1_Tick polls real-time data while ecuOnline is set, and the Find ECU menu items and the
' reconnect prompt set that flag again.
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    '----------------------------------------------------
    '   Form Global Variables
    '----------------------------------------------------  

    '-------------------------------------------------------
    '   Form Local Variables
    '-------------------------------------------------------

    '----------------------------------------------------
    '   Controls
    '----------------------------------------------------

    '----------------------------------------------------
    '   Open Windows
    '----------------------------------------------------
    Sub openDigitalNames()
        ' Each Open routine works on the form's default instance: SetupWindow runs first, then
        ' BringToFront raises the window above the other MDI children.
        frmDigitalNames.SetupWindow()
        frmDigitalNames.BringToFront()
    End Sub
    Private Sub menuDigitalNames_Click(sender As Object, e As EventArgs) Handles menuDigitalNames.Click
        openDigitalNames()
    End Sub
    Sub OpenDigitalInputModify()
        frmDigitalInputModify.SetupWindow()
        frmDigitalInputModify.BringToFront()
    End Sub
    Sub OpenDigitalInput()
        frmDigitalInput.SetupWindow()
        frmDigitalInput.BringToFront()
    End Sub
    Sub openDigitalOutput()
        frmDigitalOutput.SetupWindow()
        frmDigitalOutput.BringToFront()
    End Sub
    Sub OpenStatus()
        frmStatus.SetupWindow()
        frmStatus.BringToFront()
    End Sub
    Sub OpenStatus1()
        frmStatus1.SetupWindow()
        frmStatus1.BringToFront()
    End Sub
    Sub OpenDataAcquisitionChannel()
        ' Unlike the other Open routines, this opens the form as a modal dialog owned by this
        ' window and blocks until it closes; SetupForms never gives this form an MDI parent.
        frmDataAcquisitionChannel.ShowDialog(Me)
    End Sub
    Sub OpenDataAcquisition()
        frmDataAcquisition.SetupWindow()
        frmDataAcquisition.BringToFront()
    End Sub
    Sub OpenDataAcquisitionSetup()
        frmSetupUserData.SetupWindow()
        frmSetupUserData.BringToFront()
    End Sub
    Sub OpenPeakAndHold()
        frmPeakAndHold.SetupWindow()
        frmPeakAndHold.BringToFront()
    End Sub
    Sub OpenInputDiagnostics()
        frmInputDiagnostics.SetupWindow()
        frmInputDiagnostics.BringToFront()
    End Sub
    Sub OpenLambda()
        frmLambda.SetupWindow()
        frmLambda.BringToFront()
    End Sub
    Sub OpenLambdaArray()
        frmLambdaArray.SetupWindow()
        frmLambdaArray.BringToFront()
    End Sub
    Sub openStart()
        frmStart.SetupWindow()
        frmStart.BringToFront()
    End Sub
    Sub openKnock()
        frmKnock.SetupWindow()
        frmKnock.BringToFront()
    End Sub
    Sub OpenIac()
        frmIac.SetupWindow()
        frmIac.BringToFront()
    End Sub
    Sub OpenYfz()
        frmYfz.SetupWindow()
        frmYfz.BringToFront()
    End Sub
    Sub OpenRealTimePlot()
        frmRealTimePlot.SetupWindow()
        frmRealTimePlot.BringToFront()
    End Sub
    Sub OpenEthernetSetup()
        frmEthernetSetup.SetupWindow()
        frmEthernetSetup.BringToFront()
    End Sub
    Sub OpenBrowserHelpFile()
        Try
            ' The path is the start-up directory joined with the PDF name by a backslash. Any
            ' exception from Process.Start, such as a missing file, is caught and reported with
            ' that full path and the exception message, so the program keeps running.
            Process.Start(startUpDirectory & "\" & HELP_FILE_NAME_PDF)
        Catch ex As Exception
            myMsgBox("Can't load Help File!" & vbCrLf & startUpDirectory & "\" & HELP_FILE_NAME_PDF & vbCrLf & vbCrLf & ex.Message, myMsgBoxType.Ok)
        End Try
    End Sub
    Sub OpenBrowserWireDiagram()
        Try
            ' Works the same way as the help file routine, but for the wiring diagram file.
            Process.Start(startUpDirectory & "\" & HELP_FILE_WIRE_DIAGRAM)
        Catch ex As Exception
            myMsgBox("Can't load Wiring Diagram!" & vbCrLf & startUpDirectory & "\" & HELP_FILE_WIRE_DIAGRAM & vbCrLf & vbCrLf & ex.Message, myMsgBoxType.Ok)
        End Try
    End Sub

    '----------------------------------------------------
    '   Toolstrip Buttons
    '----------------------------------------------------
    Private Sub ToolStripMultButton_Click(sender As Object, e As EventArgs) Handles ToolStripMultButton.Click
        ' The button codes are 1 add, 2 subtract, 3 multiply and 4 divide, as decoded in
        ' AddMultiply.
        AddMultiply(3)
    End Sub
    Private Sub ToolStripDivideButton_Click(sender As Object, e As EventArgs) Handles ToolStripDivideButton.Click
        AddMultiply(4)
    End Sub
    Private Sub ToolStripSubButton_Click(sender As Object, e As EventArgs) Handles ToolStripSubButton.Click
        AddMultiply(2)
    End Sub
    Private Sub ToolStripMenuAdd_Click(sender As Object, e As EventArgs) Handles ToolStripAddButton.Click
        AddMultiply(1)
    End Sub
    ''' <summary>
    ''' Turns a button code into an offset (amp) and a scale (factor) and passes both to ModifyGrid
    ''' on the window that has focus. Add and subtract keep the factor at 1, and multiply and divide
    ''' keep the offset at 0, so each button changes only one of the two.
    ''' </summary>
    Sub AddMultiply(ByVal index As Integer)
        Dim amp As Single
        Dim factor As Single
        Dim max As Single

        If (index = 1) Or (index = 2) Then
            factor = 1.0
            Try
                ' CSng throws on text that is not numeric, and the catch sets the offset to 0, so
                ' bad text adds nothing.
                amp = CSng(ToolStripAddSubText.Text)
            Catch ex As Exception
                amp = 0.0
            End Try
        End If

        If (index = 3) Or (index = 4) Then
            amp = 0.0
            Try
                ' Unreadable multiply or divide text falls back to a factor of 1, which leaves the
                ' values unchanged.
                factor = CSng(ToolStripMultDivideText.Text)
            Catch ex As Exception
                factor = 1.0
            End Try
        End If

        Select Case index
            Case 1
                'already set
            Case 2
                ' Subtract reuses the add text box and negates its value, so both buttons share
                ' one entry field.
                amp = -amp
            Case 3
                'already set
            Case 4
                Try
                    ' Divide is done as a multiply by the reciprocal: text "4" gives 1.0 / 4 =
                    ' 0.25. A factor of 0 gives Infinity rather than an exception in floating
                    ' point, and the infinity check turns that into 1, so dividing by zero changes
                    ' nothing.
                    factor = CSng(1.0 / factor)
                    If Single.IsInfinity(factor) Then factor = 1.0
                Catch ex As Exception
                    factor = 1.0
                End Try
            Case Else
                MsgBox("Unknown AddMultiplyIndex")
        End Select
        ' The focus codes map to windows as follows: 1 fuel grid, 2 ignition grid, 9 comp, 15
        ' tables, 19 desired lambda grid and 50 fuel angle. Any other code only shows a message
        ' and leaves every grid untouched.
        Select Case windowWithFocus
            Case 1
                ' Sets the smallest fuel offset allowed, based on the open time range type: (type
                ' + 1) * 4 / 256. For example, type 0 gives 4/256 = 0.015625 and type 3 gives
                ' 16/256 = 0.0625.
                max = ((engineData.openTimeRangeType + 1) * 4) / 256
                ' A nonzero offset smaller in size than the minimum is raised to plus or minus the
                ' minimum, so every fuel add or subtract moves by at least one step. Zero stays
                ' zero. For example, with type 0, an amp of 0.01 becomes 0.015625 and the box
                ' shows "0.02".
                If (amp > 0) Then
                    If (amp) < max Then
                        amp = max
                        ToolStripAddSubText.Text = max.ToString("F2")
                    End If
                End If
                If (amp < 0) Then
                    If (amp > -max) Then
                        amp = -max
                        ToolStripAddSubText.Text = max.ToString("F2")
                    End If
                End If
                ' Only the fuel grid gets this minimum step; the other windows receive amp exactly
                ' as computed.
                frmFuelGrid.ModifyGrid(amp, factor)
            Case 2
                frmIgnitionGrid.ModifyGrid(amp, factor)
            Case 9
                frmComp.ModifyGrid(amp, factor)
            Case 15
                frmTables.ModifyGrid(amp, factor)
            Case 19
                frmDesiredLambdaGrid.ModifyGrid(amp, factor)
            Case 50
                frmFuelAngle.ModifyGrid(amp, factor)
            Case Else
                myMsgBox("Nothing Selected!", myMsgBoxType.Critical)
        End Select
    End Sub

    Private Sub ToolStripSmoothButton_Click(sender As Object, e As EventArgs) Handles ToolStripSmoothButton.Click
        Smooth()
    End Sub
    Sub Smooth()
        ' Uses the same focus codes as AddMultiply, so a code must be added to both Select blocks
        ' to support a new grid window.
        Select Case windowWithFocus
            Case 1
                frmFuelGrid.smooth()
            Case 2
                frmIgnitionGrid.smooth()
            Case 9
                frmComp.Smooth()
            Case 15
                frmTables.Smooth()
            Case 19
                frmDesiredLambdaGrid.smooth()
            Case 50
                frmFuelAngle.Smooth()
            Case Else
                myMsgBox("Nothing Selected to Smooth!", myMsgBoxType.Critical)
        End Select
    End Sub
    '----------------------------------------------------------------------------
    '   Setup Forms
    '----------------------------------------------------------------------------
    Sub SetupForms()
        ' Each counter walks one of the form arrays below.
        Dim i As Integer = 0
        Dim j As Integer
        Dim k As Integer
        Dim l As Integer
        Dim m As Integer

        '----------------------------------------------------------------------------
        '   Create the Main Forms
        '----------------------------------------------------------------------------
        frmFuelGrid.MdiParent = Me
        ' Assigning MdiParent needs this form to be an MDI container, or WinForms throws. Setting
        ' Visible to False keeps each child hidden until its Open routine runs.
        frmFuelGrid.Visible = False

        frmIgnitionGrid.MdiParent = Me
        frmIgnitionGrid.Visible = False

        frmDesiredLambdaGrid.MdiParent = Me
        frmDesiredLambdaGrid.Visible = False

        frmData.MdiParent = Me
        frmData.Text = dataWindowLabel
        frmData.Visible = False

        frmSetup.MdiParent = Me
        frmSetup.Text = setupWindowLabel
        frmSetup.Visible = False

        ' The 3D plot forms are only hidden and get no MDI parent, so they stay top-level windows;
        ' the same applies to the later 3D forms.
        frm3DFuelPlot.Visible = False
        frm3DIgnitionPlot.Visible = False

        frmOutputDiagnostics.MdiParent = Me
        frmOutputDiagnostics.Visible = False

        frmTriggerDiagnostics.MdiParent = Me
        frmTriggerDiagnostics.Visible = False

        frmComp.MdiParent = Me
        frmComp.Visible = False

        frmAccel.MdiParent = Me
        frmAccel.Visible = False

        frmCylinderIgnition.MdiParent = Me
        frmCylinderIgnition.Visible = False

        frmCylinderFuel.MdiParent = Me
        frmCylinderFuel.Visible = False

        ' UBound includes the last index, so every element is handled; each element must already
        ' hold a form instance, or setting MdiParent throws a NullReferenceException.
        For i = 0 To UBound(frmUserArray)
            frmUserArray(i).MdiParent = Me
            frmUserArray(i).Visible = False
        Next i

        frmAnalog1.MdiParent = Me
        frmAnalog1.Visible = False

        frmDigitalInput.MdiParent = Me
        frmDigitalInput.Visible = False

        frmDigitalOutput.MdiParent = Me
        frmDigitalOutput.Visible = False

        frmIgnitionFactors.MdiParent = Me
        frmIgnitionFactors.Visible = False

        frmFuelFactors.MdiParent = Me
        frmFuelFactors.Visible = False

        frmStatus.MdiParent = Me
        frmStatus.Visible = False

        frmStatus1.MdiParent = Me
        frmStatus1.Visible = False

        frmDigitalInputModify.MdiParent = Me
        frmDigitalInputModify.Visible = False

        frmSystemColors.MdiParent = Me
        frmSystemColors.Visible = False

        frmDataAcquisition.MdiParent = Me
        frmDataAcquisition.Visible = False

        frmSetupUserData.MdiParent = Me
        frmSetupUserData.Visible = False

        frmInputDiagnostics.MdiParent = Me
        frmInputDiagnostics.Visible = False

        frmIac.MdiParent = Me
        frmIac.Visible = False

        frmKnock.MdiParent = Me
        frmKnock.Visible = False

        frmStart.MdiParent = Me
        frmStart.Visible = False

        frmYfz.MdiParent = Me
        frmYfz.Visible = False

        frmLambda.MdiParent = Me
        frmLambda.Visible = False

        frmRealTimePlot.MdiParent = Me
        frmRealTimePlot.Visible = False

        frmLambdaArray.MdiParent = Me
        frmLambdaArray.Visible = False

        frm3DLambdaCorrection.Visible = False
        frm3DLambdaDesired.Visible = False

        frmDataExpander.MdiParent = Me
        frmDataExpander.Visible = False

        frmSensor.MdiParent = Me
        frmSensor.Visible = False

        frmDataUser.MdiParent = Me
        frmDataUser.Visible = False

        frmPeakAndHold.MdiParent = Me
        frmPeakAndHold.Visible = False

        frmBasic.MdiParent = Me
        frmBasic.Visible = False

        frmSpeedLimit.MdiParent = Me
        frmSpeedLimit.Visible = False

        frmChargeTime.MdiParent = Me
        frmChargeTime.Visible = False

        ' The PWM, H-bridge and the two comp arrays are handled with the same loop pattern as the
        ' user array.
        For j = 0 To UBound(frmPwmArray)
            frmPwmArray(j).MdiParent = Me
            frmPwmArray(j).Visible = False
        Next j

        For k = 0 To UBound(frmHbridgeArray)
            frmHbridgeArray(k).MdiParent = Me
            frmHbridgeArray(k).Visible = False
        Next k

        frmVvc.MdiParent = Me
        frmVvc.Visible = False

        For l = 0 To UBound(frmCompArray)
            frmCompArray(l).MdiParent = Me
            frmCompArray(l).Visible = False
        Next l

        For m = 0 To UBound(frmCompBArray)
            frmCompBArray(m).MdiParent = Me
            frmCompBArray(m).Visible = False
        Next m

        frmConfig.MdiParent = Me
        frmConfig.Visible = False

        frmNotes.MdiParent = Me
        frmNotes.Visible = False

        frmFuelAngle.MdiParent = Me
        frmFuelAngle.Visible = False

        frmTractionControl.MdiParent = Me
        frmTractionControl.Visible = False

        frmLaunchControl.MdiParent = Me
        frmLaunchControl.Visible = False

        frmAntiLagControl.MdiParent = Me
        frmAntiLagControl.Visible = False

        frmEtc.MdiParent = Me
        frmEtc.Visible = False

        frmUav.MdiParent = Me
        frmUav.Visible = False

        frmCanBus.MdiParent = Me
        frmCanBus.Visible = False

        frmSecondaryTables.MdiParent = Me
        frmSecondaryTables.Visible = False

        frmExtra.MdiParent = Me
        frmExtra.Visible = False

        frm2dGraph.MdiParent = Me
        frm2dGraph.Visible = False

        frm3dGraph.Visible = False

        frmEthernetSetup.MdiParent = Me
        frmEthernetSetup.Visible = False

        frmCompMap.MdiParent = Me
        frmCompMap.Visible = False

        frmLight.MdiParent = Me
        frmLight.Visible = False

        frmDigitalNames.MdiParent = Me
        frmDigitalNames.Visible = False

        ' Only display entries 0 to 2 are parented and hidden here.
        frmDisplayArray(0).MdiParent = Me
        frmDisplayArray(0).Visible = False

        frmDisplayArray(1).MdiParent = Me
        frmDisplayArray(1).Visible = False

        frmDisplayArray(2).MdiParent = Me
        frmDisplayArray(2).Visible = False

        frmSlider.MdiParent = Me
        frmSlider.Visible = False

        frmLambda2.MdiParent = Me
        frmLambda2.Visible = False

        frmTelnovo.MdiParent = Me
        frmTelnovo.Visible = False

        frmOilInjection.MdiParent = Me
        frmOilInjection.Visible = False

        frmSpeedo.MdiParent = Me
        frmSpeedo.Visible = False

        frmCompare.MdiParent = Me
        frmCompare.Visible = False

    End Sub

    Private Sub menuFindEcuQuick_Click(sender As Object, e As EventArgs) Handles menuFindEcuQuick.Click
        ' FindEcuQuick stores its result in the shared ecuOnline flag, which the timer reads to
        ' decide whether to poll; windows are set up only when the ECU was found.
        ecuOnline = FindEcuQuick(True)
        If ecuOnline Then
            SetupAllWindows()
        End If
    End Sub
    Private Sub ToolStripMenuFindEcu_Click(sender As Object, e As EventArgs) Handles MenuFindEcu.Click
        ' Same as the quick search, but uses FindEcu.
        ecuOnline = FindEcu(True)
        If ecuOnline Then
            SetupAllWindows()
        End If
    End Sub
    Private Sub updateAnimation()
        ' Cycles through images 0 to 7 and then wraps, so the image list must hold at least eight
        ' images. It advances once for each successful poll.
        ToolStripLabel1.Image = myImageList.Images(animationLoopCounter)
        If (animationLoopCounter = 7) Then
            animationLoopCounter = 0
        Else
            animationLoopCounter += 1
        End If
    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        Dim hello As Byte
        Dim answer As myMsgBoxAnswer
        Dim success As Boolean

        'timing critical while waiting on real time data, so don't check for ecu to come back online
        If waitingOnRealTimeDataFlag = True Then
            ' Returns before doing anything, including the counter update below.
            Exit Sub
        End If

        ' Counts ticks from 0 to 4 and then wraps to 0.
        Timer1Count += 1
        If (Timer1Count = 5) Then
            Timer1Count = 0
        End If
        ' Cleared on every tick, so the reconnect step at the end acts only on a prompt shown
        ' during this tick.
        answer = 0
        ' Polls only while online and while ecuUpdateCodeFlag is 0.
        If (ecuOnline And (ecuUpdateCodeFlag = 0)) Then
            success = frmEthernet.ReadRealTimeData()
            ' The auto-start check runs whenever the trigger diagnostics window is visible, even
            ' if the real-time read failed.
            If (frmTriggerDiagnostics.Visible = True) Then
                frmTriggerDiagnostics.checkForAutoStart()
            End If
            If (success = True) Then
                ' Event counters are read unless the trigger diagnostics window is visible with a
                ' nonzero armedType.
                If (frmTriggerDiagnostics.Visible = False) Then
                    success = frmEthernet.ReadEventCounters()
                Else
                    If (frmTriggerDiagnostics.armedType = 0) Then
                        success = frmEthernet.ReadEventCounters()
                    End If
                End If
                updateAnimation()
                UpdateStatusBar()
                ' Bit 0x4 of systemStatus1 makes the code read all the tables from the ECU again
                ' and reload only the grid windows that are visible. For example, a status of 0x05
                ' has this bit set.
                If (realTimeData.systemStatus1 And &H4) = &H4 Then
                    frmEthernet.ReadFuelArray()
                    frmEthernet.ReadIgnitionArray()
                    frmEthernet.ReadDesiredLambdaArray()
                    frmEthernet.ReadAfrCorrectionArray()
                    frmEthernet.ReadLambdaCorrectionFlagArray()
                    frmEthernet.ReadSwappedArrays()
                    If (frmFuelGrid.Visible = True) Then
                        frmFuelGrid.LoadData()
                    End If
                    If (frmIgnitionGrid.Visible = True) Then
                        frmIgnitionGrid.LoadData()
                    End If
                    If (frmDesiredLambdaGrid.Visible = True) Then
                        frmDesiredLambdaGrid.LoadData()
                    End If
                    If (frmLambdaArray.Visible = True) Then
                        frmLambdaArray.LoadData()
                    End If
                End If
                If frmRealTimePlot.Visible = True Then
                    frmRealTimePlot.updateRealTimeData()
                End If
                ' A cleared bit 0x1 is treated as an ECU reboot: the link is marked offline and
                ' the user is told. A status of 0x04 would first reread the tables and then report
                ' the reboot.
                If ((realTimeData.systemStatus1 And &H1) = 0) Then
                    ecuOnline = False
                    UpdateStatusBar()
                    myMsgBox("ReBoot Detected", myMsgBoxType.Critical)
                End If
                updateWindows()
            Else
                'did not read realtime data
                'Send hello message
                frmEthernet.SendHello()
                ' When the real-time read fails, a hello exchange decides the outcome. A reply of
                ' 1 means the link is still alive, so the tick only counts a missed frame and
                ' stays online.
                hello = frmEthernet.DecodeHello()
                If (hello = 1) Then
                    'hello good response received - can continue
                    frameMissedCount += 1   'increment _ not read this time
                    UpdateStatusBar()
                Else
                    ' Any other hello reply marks the ECU offline, plays a sound and asks whether
                    ' to reconnect; the answer is handled at the end of the tick.
                    ecuOnline = False
                    UpdateStatusBar()
                    System.Media.SystemSounds.Asterisk.Play()
                    answer = myMsgBox("ECU Connection Lost!" & vbCrLf & " Try to Reconnect?", myMsgBoxType.YesNo)
                End If
            End If
        End If

        If (ecuOnline = False) Then
            ' While offline, the windows are still refreshed on every tick.
            updateWindows()
        End If

        If (answer = myMsgBoxAnswer.Yes) Then
            ' A Yes answer runs the same quick search and window setup as the quick Find ECU menu
            ' item.
            ecuOnline = FindEcuQuick(True)
            If ecuOnline Then
                SetupAllWindows()
            End If
        End If
    End Sub

End Class
