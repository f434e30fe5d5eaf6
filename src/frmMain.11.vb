' Menu and toolbar handlers for the main form, which open, close and configure the tuning windows.
' Most handlers only forward to an open routine. A few do the work here: closing the focused
' window by its number, building the user-channel menu labels, showing menus according to the
' selected feature set, toggling the data expander, capturing the form to the clipboard and
' printer, rebooting the ECU and importing ECU data from a csv file. The shared state is held in
' module fields such as windowWithFocus, saveWindow, engineData, myFeatures and bmpScreen, so
' these handlers depend on that state being set up before any of them runs.
Imports System.IO

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Variables"

#End Region

#Region "Code"
#Region "Display Functions"

    ''' <summary>
    ''' Prepares the window's contents before making it visible and raising it, so it never appears
    ''' with stale values.
    ''' </summary>
    Private Sub openExtra()
        frmExtra.SetupWindow()
        frmExtra.Visible = True
        frmExtra.BringToFront()
    End Sub

    Private Sub menuExtra_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuExtra.Click
        openExtra()
    End Sub

    Private Sub menuFuelAngle_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuFuelAngle.Click
        OpenFuelAngle()
    End Sub

    Private Sub menuWireDiagram_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuWireDiagram.Click
        OpenBrowserWireDiagram()
    End Sub

    Private Sub menuTest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuTest.Click
        frmPassword2.ShowDialog(Me)
    End Sub

    Private Sub menuTractionControl_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuTractionControl.Click
        OpenTractionControl()
    End Sub

    Private Sub ResetEepromMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ResetEepromMenu.Click
        ' ShowDialog is modal, so Dispose runs only after the dialog closes; with the default form
        ' instance, the next use of frmReset gets a fresh form.
        frmReset.ShowDialog(Me)
        frmReset.Dispose()
    End Sub

    Private Sub menuSecondaryTables_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuSecondaryTables.Click
        OpenSecondaryTables()
    End Sub
    ''' <summary>
    ''' Opens the compiled help at a numeric topic id passed as a string, such as "10001" from the
    ''' Help menu.
    ''' </summary>
    Public Sub displayHelp(ByVal topicIdString As String)
        Dim s As String
        ' helpFileExists is set elsewhere; when it is false, the message shows the expected help
        ' path from myHelp.HelpNamespace instead of opening help.
        If helpFileExists = True Then
            Help.ShowHelp(Me, myHelp.HelpNamespace, HelpNavigator.TopicId, topicIdString)
        Else
            s = "Help File Not Found!" & vbCrLf & myHelp.HelpNamespace
            myMsgBox(s, myMsgBoxType.Critical)
        End If
        ' For a super user the form title is replaced with the requested topic id, whether or not
        ' the help file was found, so help ids can be checked on screen.
        If superUserFlag = True Then
            Me.Text = "HelpID = " & topicIdString
        End If
    End Sub

    Private Sub menuSystemInfo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuSystemInfo.Click
        ' Making the system info form an MDI child keeps it inside the main window.
        frmSystem.MdiParent = Me
        frmSystem.Show()
        frmSystem.BringToFront()
    End Sub

    Private Sub menu2DGraph_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menu2DGraph.Click
        Open2dGraph()
    End Sub

    Private Sub menu3dGraph_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menu3dGraph.Click
        Open3dGraph()
    End Sub

    Private Sub menuEthernetSetup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuEthernetSetup.Click
        OpenEthernetSetup()
    End Sub

    Private Sub menuMapCompFuel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        openCompMap()
    End Sub

    Private Sub menuUser0_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuUser0.Click
        openUser(0)
    End Sub

    Private Sub menuUser1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuUser1.Click
        openUser(1)
    End Sub

    Private Sub menuUser2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuUser2.Click
        openUser(2)
    End Sub

    Private Sub menuUser3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuUser3.Click
        openUser(3)
    End Sub

    Private Sub menuUser4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuUser4.Click
        openUser(4)
    End Sub

    Private Sub menuUser5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuUser5.Click
        openUser(5)
    End Sub

    Private Sub menuUser6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuUser6.Click
        openUser(6)
    End Sub

    Private Sub menuUser7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuUser7.Click
        openUser(7)
    End Sub

    Private Sub menuUserCut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuUserCut.Click
        OpenAnalog1()
    End Sub

    Private Sub menuSetupLight_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuSetupLight.Click
        OpenLight()
    End Sub

    Private Sub menuCylinderCompFuel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuCylinderCompFuel.Click
        OpenCylinderFuel()
    End Sub

    ''' <summary>
    ''' Refreshes the menu text that depends on engineData; rerun it whenever that data changes, as
    ''' the csv import does.
    ''' </summary>
    Public Sub setupMenus()
        menuDataAcqChannel.Visible = False

        'user labels in menu:
        menuUser0.Text = getUserText(0)
        menuUser1.Text = getUserText(1)
        menuUser2.Text = getUserText(2)
        menuUser3.Text = getUserText(3)
        menuUser4.Text = getUserText(4)
        menuUser5.Text = getUserText(5)
        menuUser6.Text = getUserText(6)
        menuUser7.Text = getUserText(7)
        updatePwmMenu()
    End Sub

    'build the user label for the menu:
    Private Function getUserText(ByVal index As Byte) As String
        ' A user slot with no channel gets the "Not Defined" label and no name; index is zero
        ' based, so index 2 gives "Not Defined - U3: ".
        If engineData.user(index).channel = USER_CHANNEL_NONE Then
            getUserText = "Not Defined - U" & CStr(index + 1) & ": "
        Else
            ' Only USER_TYPE_MODIFY_FUEL counts as fuel; every other type of a defined slot is
            ' labelled as ignition compensation.
            If engineData.user(index).type = USER_TYPE_MODIFY_FUEL Then
                getUserText = "Fuel Compensation - U" & CStr(index + 1) & ": "
            Else
                getUserText = "Ignition Compensation - U" & CStr(index + 1) & ": "
            End If
            ' The stored name is trimmed and appended, so slot 0 of fuel type named "Boost  "
            ' gives "Fuel Compensation - U1: Boost".
            getUserText = getUserText & Trim(engineData.user(index).nameString)
        End If
    End Function
#End Region

#Region "Close Current Window"
    ''' <summary>
    ''' Hides the window whose number is in windowWithFocus and records it as closed in saveWindow.
    ''' The window is only hidden, not disposed, so reopening it keeps its instance.
    ''' </summary>
    Public Sub closeCurrentWindow()
        Dim windowNumber As Integer
        windowNumber = windowWithFocus
        Dim valid As Boolean = True

        ' Each number must match the number that window stores in windowWithFocus and its
        ' saveWindow slot; a new window needs a case here or it is reported as unknown and stays
        ' open.
        Select Case windowNumber
            Case 1
                frmFuelGrid.Visible = False

            Case 3
                frmData.Visible = False

            Case 2
                frmIgnitionGrid.Visible = False

            Case 26
                frmRealTimePlot.Visible = False

            Case 4
                frmSetup.Visible = False

            Case 9
                frmComp.Visible = False

            Case 10
                frmAccel.Visible = False

            Case 78
                frmCanBus.Visible = False

            Case 8
                frmTriggerDiagnostics.Visible = False

            Case 11
                frmCylinderIgnition.Visible = False

            Case 68
                frmCylinderFuel.Visible = False

            Case 52
                frmAnalog1.Visible = False

            Case 15
                frmTables.Visible = False

            Case 13
                frmDigitalInput.Visible = False

            Case 14
                frmDigitalOutput.Visible = False

            Case 7
                frmOutputDiagnostics.Visible = False

            Case 69
                frmDigitalNames.Visible = False

            Case 5
                frm3DFuelPlot.Visible = False

            Case 6
                frm3DIgnitionPlot.Visible = False

            Case 29
                frm3DLambdaCorrection.Visible = False

            Case 28
                frm3DLambdaDesired.Visible = False

            Case 16
                frmFuelFactors.Visible = False

            Case 17
                frmIgnitionFactors.Visible = False

            Case 18
                frmStatus.Visible = False

            Case 70
                frmStatus1.Visible = False

            Case 21
                frmDataAcquisition.Visible = False

            Case 22
                frmInputDiagnostics.Visible = False

            Case 23
                frmIac.Visible = False

            Case 85
                frmKnock.Visible = False

            Case 76
                frmStart.Visible = False

            Case 24
                frmYfz.Visible = False

            Case 25
                frmLambda.Visible = False

            Case 19
                frmDesiredLambdaGrid.Visible = False

            Case 27
                frmLambdaArray.Visible = False

            Case 32
                frmSensor.Visible = False

            Case 33
                frmDataUser.Visible = False

            Case 34
                frmSetupUserData.Visible = False

            Case 35
                frmPeakAndHold.Visible = False

            ' Window 30 hides nothing, but valid stays true, so its saveWindow entry is still
            ' marked closed.
            Case 30
                'NOTE:THE COPIE WINDOWS ARE DONE BY CLICKING AND PTR 1R1R2, etc.....
                'CAN NOT BE CLOSED

            Case 20
                frmSystemColors.Visible = False

            Case 45
                frmNotes.Visible = False

            Case 50
                frmFuelAngle.Visible = False

            Case 53
                frmTractionControl.Visible = False

            Case 79
                frmLaunchControl.Visible = False

            Case 86
                frmAntiLagControl.Visible = False

            Case 80
                frmUav.Visible = False

            Case 54
                frmSecondaryTables.Visible = False

            Case 55
                frmExtra.Visible = False

            Case 56
                frm2dGraph.Visible = False

            Case 57
                frm3dGraph.Visible = False

            Case 59
                frmCompMap.Visible = False

            Case 12
                frmLight.Visible = False

            ' Array-backed windows use consecutive numbers per array: 37 to 44 for PWM, 46 to 49
            ' and 83 to 84 for compensation, 60 to 67 for user, 72 to 74 for display, 91 to 94 for
            ' H-bridge.
            Case 37
                frmPwmArray(0).Visible = False

            Case 38
                frmPwmArray(1).Visible = False

            Case 39
                frmPwmArray(2).Visible = False

            Case 40
                frmPwmArray(3).Visible = False

            Case 41
                frmPwmArray(4).Visible = False

            Case 42
                frmPwmArray(5).Visible = False

            Case 43
                frmPwmArray(6).Visible = False

            Case 44
                frmPwmArray(7).Visible = False

            Case 46
                frmCompArray(0).Visible = False

            Case 47
                frmCompArray(1).Visible = False

            Case 48
                frmCompArray(2).Visible = False

            Case 49
                frmCompArray(3).Visible = False

            Case 83
                frmCompBArray(0).Visible = False

            Case 84
                frmCompBArray(1).Visible = False


            Case 60
                frmUserArray(0).Visible = False

            Case 61
                frmUserArray(1).Visible = False

            Case 62
                frmUserArray(2).Visible = False

            Case 63
                frmUserArray(3).Visible = False

            Case 64
                frmUserArray(4).Visible = False

            Case 65
                frmUserArray(5).Visible = False

            Case 66
                frmUserArray(6).Visible = False

            Case 67
                frmUserArray(7).Visible = False

            Case 71
                frmDataExpander.Visible = False

            Case 72
                frmDisplayArray(0).Visible = False

            Case 73
                frmDisplayArray(1).Visible = False

            Case 74
                frmDisplayArray(2).Visible = False

            Case 81
                frmSpeedLimit.Visible = False

            Case 82
                frmChargeTime.Visible = False

            Case 75
                frmSlider.Visible = False

            Case 87
                frmDigitalInputModify.Visible = False

            Case 89
                frmOilInjection.Visible = False

            Case 90
                frmSpeedo.Visible = False

            Case 91
                frmHbridgeArray(0).Visible = False

            Case 92
                frmHbridgeArray(1).Visible = False

            Case 93
                frmHbridgeArray(2).Visible = False

            Case 94
                frmHbridgeArray(3).Visible = False

            Case 95
                frmVvc.Visible = False

            ' Zero means no window has focus, so nothing is hidden and no saved state changes.
            Case 0
                'no window with focus
                valid = False

            ' Unlisted numbers leave saveWindow untouched and only write a line to the debug
            ' output.
            Case Else
                valid = False
                Debug.Print("unknown Window   " & windowNumber)
        End Select

        ' Only a matched number updates saveWindow, so the saved layout records which windows were
        ' open.
        If valid = True Then
            saveWindow(windowNumber).open = False
        End If
    End Sub

    Private Sub menuCloseCurrentWindow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuCloseCurrentWindow.Click
        closeCurrentWindow()
    End Sub
#End Region

#Region "Misc Menus"
    Private Sub menuDebug_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuDebug.Click
        frmDebug.MdiParent = Me
        frmDebug.Show()
        ' The debug window is an MDI child and gets a start message as soon as it opens.
        frmDebug.displayString("Debug Start", True)
    End Sub

    Private Sub menuStatus1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuStatus1.Click
        OpenStatus1()
    End Sub

    Private Sub menuDataExpander_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuDataExpander.Click
        Dim setting As Byte
        Dim answer As myMsgBoxAnswer
        ' A mode of 1 asks whether to disable and any other value asks whether to enable;
        ' answering No keeps 1 in the first case but forces 0 in the second.
        If engineData.dataExpanderMode = 1 Then
            answer = myMsgBox("Disable the Data Expander? ", myMsgBoxType.YesNo)
            If answer = myMsgBoxAnswer.Yes Then
                setting = 0
            Else
                setting = 1
            End If
        Else
            answer = myMsgBox("Enable the Data Expander? ", myMsgBoxType.YesNo)
            If answer = myMsgBoxAnswer.Yes Then
                setting = 1
            Else
                setting = 0
            End If
        End If
        ' The setup block is written to the ECU only when the chosen setting differs from the
        ' current one.
        If setting <> engineData.dataExpanderMode Then
            engineData.dataExpanderMode = setting
            WriteSetupBlock()
        End If
        ' The monitor is reconfigured for the hardware on every answer, even when nothing was
        ' written.
        ConfigMonitorBasedOnHardware()
    End Sub

    Private Sub menuDataExpanderSetup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuDataExpanderSetup.Click
        OpenDataExpander()
    End Sub

    Private Sub menuDisplay_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuDisplay0.Click
        openDisplay(0)
    End Sub

    Private Sub menuDisplay1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuDisplay1.Click
        openDisplay(1)
    End Sub

    Private Sub menuDisplay2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuDisplay2.Click
        openDisplay(2)
    End Sub

    Private Sub menuTuningSlider_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuTuningSlider.Click
        openSlider()
    End Sub

    Private Sub menuStartingComp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuStartingComp.Click
        openStart()
    End Sub

    Private Sub menuThrottleByWire_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        openEtc()
    End Sub
#End Region

#Region "Printing"

    Private Sub menuCopyToClipboard_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuCopyToClipboard.Click
        Dim g As Graphics
        Dim rGraphic As Rectangle

        ' Processes pending window messages so the form is repainted, with the menu closed, before
        ' the screen is captured.
        Application.DoEvents()

        'Get the actual area of the form
        rGraphic.Width = Me.Width
        rGraphic.Height = Me.Height
        rGraphic.X = Me.Top
        rGraphic.Y = Me.Left

        'Takes a graphic with the dimensions of the Me
        If bmpScreen IsNot Nothing Then bmpScreen.Dispose()
        ' The bitmap is the form's full outer size, border and title bar included.
        bmpScreen = New Bitmap(rGraphic.Width, rGraphic.Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb)

        g = Graphics.FromImage(bmpScreen)
        'COPY THE DATA FROM THE FORM TO THE GRAPHIC OBJ
        g.CopyFromScreen(rGraphic.Top, rGraphic.Left, 0, 0, rGraphic.Size, CopyPixelOperation.SourceCopy)
        g.Dispose()

        'And now , put the Graphic Obj in the Clipboard
        My.Computer.Clipboard.SetImage(bmpScreen)

        ' The bitmap stays in bmpScreen after this, so printing uses the most recent capture.
        myMsgBox("Display copied to the clipboard.", myMsgBoxType.Ok)
    End Sub


    Private Sub menuPrintClipBoard_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuPrintClipBoard.Click, PrintToolStripButton.Click
        ' Printing goes through PrintDocument1, whose PrintPage handler draws the captured bitmap.
        PrintDialog1.Document = PrintDocument1
        If PrintDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            PrintDocument1.Print()
        End If
    End Sub

    ''' <summary>
    ''' Draws the bitmap from the last clipboard copy at the page origin on a single page; nothing
    ''' is captured here, so the copy must come first.
    ''' </summary>
    Private Sub printDocument1_PrintPage(ByVal sender As Object, ByVal e As Printing.PrintPageEventArgs) Handles PrintDocument1.PrintPage
        'get the ClipBoardObject
        e.Graphics.DrawImage(bmpScreen, 0, 0)
    End Sub

#End Region

#Region "Help Line"

    Private Sub menuHelpChm_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuHelpChm.Click
        displayHelp(CStr(10001))
    End Sub


    Private Sub menuCanBus_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuCanBus.Click
        openCanBus()
    End Sub

    Private Sub menuLaunchControl_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuLaunchControl.Click
        openLaunchControl()
    End Sub

    Private Sub menuAntiLagControl_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuAntiLagControl.Click
        openAntiLagControl()
    End Sub

    Private Sub menuUav_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuUav.Click
        openUav()
    End Sub
#End Region

#Region "Features"

    Private Sub setupFeatures()
        Dim index As Integer
        ' Menu visibility follows the feature record chosen by myFeaturesIndex: digitalOut(0..7)
        ' drives the eight PWM items and analog(0..7) drives the eight user items.
        index = myFeaturesIndex

        '8 lines for a SP

        menuPwm1.Visible = myFeatures(index).digitalOut(0)
        menuPwm2.Visible = myFeatures(index).digitalOut(1)
        menuPwm3.Visible = myFeatures(index).digitalOut(2)
        menuPwm4.Visible = myFeatures(index).digitalOut(3)
        menuPwm5.Visible = myFeatures(index).digitalOut(4)
        menuPwm6.Visible = myFeatures(index).digitalOut(5)
        menuPwm7.Visible = myFeatures(index).digitalOut(6)
        menuPwm8.Visible = myFeatures(index).digitalOut(7)
        ' In ignition-only mode the PWM parent menu is hidden whatever the feature set allows.
        If ignitionOnlyFlag = False Then
            MenuPwm.Visible = myFeatures(index).pwmOutputs
        Else
            MenuPwm.Visible = False
        End If

        menuCanBus.Visible = myFeatures(index).canBus

        menuUser0.Visible = myFeatures(index).analog(0)
        menuUser1.Visible = myFeatures(index).analog(1)
        menuUser2.Visible = myFeatures(index).analog(2)
        menuUser3.Visible = myFeatures(index).analog(3)
        menuUser4.Visible = myFeatures(index).analog(4)
        menuUser5.Visible = myFeatures(index).analog(5)
        menuUser6.Visible = myFeatures(index).analog(6)
        menuUser7.Visible = myFeatures(index).analog(7)

        'check for smart model
        If ecuOnline = False Then
            ' While offline, choosing the smart coils feature set forces smartCoilEnable to 1 in
            ' engineData; online, the ECU's value is left alone.
            If myFeaturesIndex = MY_FEATURES_INDEX_SMART_COILS Then
                If engineData.smartCoilEnable = 0 Then
                    engineData.smartCoilEnable = 1
                    Debug.Print("SetSmartCoils")
                End If
            End If
        End If

    End Sub
#End Region

#Region "Reset Startup"
    Public Sub checkForMonitorModeFile()
        Dim fileName As String
        Dim f As FileInfo
        Try
            ' The flag file sits in the application folder, and only its first byte is read as the
            ' monitor mode.
            fileName = My.Application.Info.DirectoryPath & "\pe3Monitor.mm"
            f = New FileInfo(fileName)
            Using br As New BinaryReader(f.OpenRead())
                monitorModeFlag = br.ReadByte
            End Using
        Catch
            ' A missing, unreadable or empty file drops to mode 0 instead of raising an error.
            monitorModeFlag = 0
        End Try

        ' Labels are refreshed after every check, so they match whichever mode was chosen.
        setupLables()
    End Sub

    Private Sub menuResetStartup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuResetStartup.Click
        displaySplashScreenFlag = True
        displayOfflineScreenFlag = True
        displayOfflineScreenFlag = False
        myFeaturesIndex = MY_FEATURES_INDEX_SP
    End Sub
#End Region

#Region "Toolstrip Buttons"


    Private Sub toolStripGradientButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles toolStripGradientButton.Click
        ' Only the fuel grid (1), ignition grid (2) and desired lambda grid (19) support
        ' gradients; any other focused window ignores the button.
        Select Case windowWithFocus
            Case 1
                If toolStripGradientEnable.Checked = False Then
                    ' The flag is raised around the programmatic check so the CheckChanged handler
                    ' skips its own enableGradient call while the checkbox is set.
                    toolStripGradientCheckedChangeFlag = True
                    toolStripGradientEnable.Checked = True
                    toolStripGradientCheckedChangeFlag = False
                End If
                'fuel tables
                frmFuelGrid.enableGradient(True, True)

            Case 2
                If toolStripGradientEnable.Checked = False Then
                    toolStripGradientCheckedChangeFlag = True
                    toolStripGradientEnable.Checked = True
                    toolStripGradientCheckedChangeFlag = False
                End If
                frmIgnitionGrid.enableGradient(True, True)
            Case 19
                If toolStripGradientEnable.Checked = False Then
                    toolStripGradientCheckedChangeFlag = True
                    toolStripGradientEnable.Checked = True
                    toolStripGradientCheckedChangeFlag = False
                End If
                frmDesiredLambdaGrid.enableGradient(True, True)
            Case Else

        End Select
    End Sub

    Private Sub toolStripGradientEnableCheckChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' Skips the work while the gradient button is changing the checkbox, so the grid is
        ' updated only once for that click.
        If toolStripGradientCheckedChangeFlag = False Then
            Select Case windowWithFocus
                Case 1
                    ' Passes the new check state to the focused grid with a first argument of
                    ' False, unlike the button, which passes True for both.
                    frmFuelGrid.enableGradient(False, toolStripGradientEnable.Checked)
                Case 2
                    frmIgnitionGrid.enableGradient(False, toolStripGradientEnable.Checked)
                Case 19
                    frmDesiredLambdaGrid.enableGradient(False, toolStripGradientEnable.Checked)
                Case Else

            End Select
        End If
    End Sub

    Private Sub TuningSliderButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TuningSliderButton.Click
        openSlider()
    End Sub

#End Region

    Private Sub menuSpeedLimit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuSpeedLimit.Click
        openSpeedLimit()
    End Sub

    Private Sub menuChargeTime_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuChargeTime.Click
        openChargeTime()
    End Sub

    Private Sub menuMapCompFuelNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuMapCompFuelNew.Click
        OpenCompB(0)
    End Sub

    Private Sub menuBaroCompFuel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuBaroCompFuel.Click
        OpenCompB(1)
    End Sub


    Private Sub menuTpsQuickCal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuTpsQuickCal.Click
        frmTps.ShowDialog(Me)
    End Sub

    Private Sub menuTpsAutoCal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuTpsAutoCal.Click
        frmTps1.ShowDialog(Me)
    End Sub

    Private Sub menuKnock_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuKnock.Click
        openKnock()
    End Sub

    Public Sub reBootEcu()
        Dim answer As myMsgBoxAnswer

        ' Rebooting is offered only while online; offline, the user is told to connect first.
        If ecuOnline = True Then
            answer = myMsgBox("ReBoot ECU? data not saved will be lost!", myMsgBoxType.YesNo)

            If answer = myMsgBoxAnswer.Yes Then
                ' After the reboot command the connection is marked lost and the status bar
                ' updated before FindEcu tries to reconnect.
                SendReboot()
                ecuOnline = False
                UpdateStatusBar()

                'come on line and read new data:
                FindEcu(True)

                ' Windows are rebuilt only if FindEcu brought the ECU back; otherwise the form
                ' stays offline with its windows as they were.
                If ecuOnline = True Then

                    'and now we are back online!
                    SetupAllWindows()
                    UpdateStatusBar()
                End If
            End If
        Else
            myMsgBox("ECU must be online!", myMsgBoxType.Ok)
        End If
    End Sub

    Private Sub menuReBoot_Click_1(ByVal sender As Object, ByVal e As EventArgs) Handles menuReBoot.Click
        reBootEcu()
    End Sub

    Private Sub menuUserDigitalInputs_Click(ByVal sender As Object, ByVal e As EventArgs) Handles menuUserDigitalInputs.Click
        OpenDigitalInputModify()
    End Sub

    Private Sub menuEtc_Click(ByVal sender As Object, ByVal e As EventArgs) Handles menuEtc.Click
        openEtc()
    End Sub

    Private Sub menuImportFromDataAcq_Click(ByVal sender As Object, ByVal e As EventArgs) Handles menuImportFromDataAcq.Click
        Dim openFileDialog As New OpenFileDialog
        Dim fileName As String

        ' The dialog opens in the last csv folder, and that folder is updated from the chosen file
        ' for next time.
        openFileDialog.InitialDirectory = directoryForCsv
        openFileDialog.Filter = "CSV Files (*.csv)|*.csv|All Files (*.*)|*.*"

        If openFileDialog.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            fileName = openFileDialog.FileName
            directoryForCsv = IO.Path.GetDirectoryName(fileName)
            importFromDataAcq(fileName)
        End If
    End Sub

    ''' <summary>
    ''' Reads the file as bytes and counts every byte up to and including the first 0xFF that ends
    ''' the header; that count is passed to ReadDataFromFile with the file name.
    ''' </summary>
    Private Sub importFromDataAcq(ByVal FileName As String)
        Dim f As FileInfo
        Dim valid As Boolean = True
        Dim b As Byte = 0
        Dim i As Integer = 0
        f = New FileInfo(FileName)
        Using br As New BinaryReader(f.OpenRead())
            'skip the header line
            Do Until b = &HFF Or valid = False
                Try
                    ' Reaching the end of the file before a 0xFF byte makes ReadByte throw, which
                    ' ends the loop with valid false and the csv error message.
                    b = br.ReadByte
                    i += 1
                Catch
                    valid = False
                End Try
            Loop

            If valid = True Then
                'read in the rest of the data:
                valid = ReadDataFromFile(FileName, 0, i)

                ' After a good read, the data is checked and the PWM and H-bridge checks, menus,
                ' windows and status bar are rebuilt from the new engineData, in that order.
                If valid = True Then
                    CheckForBadData()
                    setupPwmChecks()
                    setupHbridgeChecks()
                    setupMenus()
                    SetupAllWindows()
                    UpdateStatusBar()
                    myMsgBox("ECU Data has been read from the csv file!", myMsgBoxType.Ok)

                Else
                    myMsgBox("An error occured while reading ECU Data from the csv file!", myMsgBoxType.Ok)
                End If
            Else
                myMsgBox("An error occured while reading the csv file!", myMsgBoxType.Ok)
            End If
        End Using
    End Sub

    Private Sub ToolStripButton2_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ToolStripButton2.Click
        setupTelnovoWindows()
    End Sub

    Private Sub openTelnovo()
        frmTelnovo.SetupWindow()
    End Sub

    Private Sub openOilInjection()
        frmOilInjection.SetupWindow()
    End Sub

    Private Sub openSpeedo()
        frmSpeedo.SetupWindow()
    End Sub

    Private Sub menuFileCompare_Click(ByVal sender As Object, ByVal e As EventArgs) Handles menuFileCompare.Click
        frmCompare.Visible = True
    End Sub

    Private Sub menuOilInjection_Click(ByVal sender As Object, ByVal e As EventArgs) Handles menuOilInjection.Click
        openOilInjection()
    End Sub

    Private Sub menuSpeedo_Click(ByVal sender As Object, ByVal e As EventArgs) Handles menuSpeedo.Click
        openSpeedo()
    End Sub

    Private Sub menuViewer_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles menuViewer.Click
        Dim name As String
        Dim result As Process()
        Dim msg As String
        name = "peViewer"

        ' Only one peViewer process is allowed; if any process with that name runs, the user is
        ' told instead of starting another.
        result = Process.GetProcessesByName(name)

        If result.Length = 0 Then
            Try
                ' The process is started by name alone, so Windows must be able to find peViewer;
                ' any start failure shows the exception message.
                Process.Start(name)
            Catch ex As Exception
                msg = ex.Message
                myMsgBox(msg, myMsgBoxType.Ok)
            End Try
        Else
            myMsgBox("peViewer is already running!", myMsgBoxType.Ok)
        End If

    End Sub

    Private Sub menuSpecialDiagnostics_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles menuSpecialDiagnostics.Click
        ReadDiagnostic()
    End Sub

    Private Sub menuHbridge1_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles menuHbridge1.Click
        ' The H-bridge menus map to indexes 0 to 3, which closeCurrentWindow handles as window
        ' numbers 91 to 94; every menu passes False as the second argument.
        openHbridge(0, False)

    End Sub

    Private Sub menuHbridge2_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles menuHbridge2.Click
        openHbridge(1, False)

    End Sub

    Private Sub menuHbridge3_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles menuHbridge3.Click
        openHbridge(2, False)

    End Sub

    Private Sub menuHbridge4_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles menuHbridge4.Click
        openHbridge(3, False)
    End Sub

#End Region


End Class
