' Sets the main window title and menu state from hardware identity and mode flags held on
' frmGlobal, switches the menus between basic and advanced mode, and sends menu clicks to the
' helpers that open child windows. Hardware setup works out two local visibility flags in stages,
' and each later stage can overwrite what an earlier one chose, so the order of those stages
' decides the final menus. Channel windows are kept in arrays indexed from zero, so each menu
' handler passes a fixed index. The saveWindow slots record which windows are open, and reDraw and
' the close-all handler read or reset them.
Option Strict Off
Option Explicit On

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The stages run in this order: data expander setup, then title and flags from the daughter
    ''' board or hardware ID, then the offline override for hardwareId 255, then the online
    ''' override. Only after all four are the flags applied to menus, so a change to one stage must
    ''' allow for the stages after it.
    ''' </summary>
    Public Sub ConfigMonitorBasedOnHardware()
        ' Starts False and is set True only in the offline and online stages. Despite its name, it
        ' controls whether the fuel, lambda and PWM menus are shown.
        Dim ignitionFlag As Boolean
        ' Controls only the Peak and Hold menu and window. It is set in every branch except the
        ' data expander path and hardwareId 255.
        Dim myFuelMenuEnableFlag As Boolean

        'need to do this before SP or other peak and hold tests so we setup the peak and hold correctly
        setupDataExpander()

        'first, check to see if we are a data expander. If so, set that up
        If frmGlobal.engineData.dataExpanderMode = 1 Then
            ' In data expander mode only the title changes here. Both flags keep their defaults
            ' unless the offline or online stage sets them.
            Me.Text = frmGlobal.mainWindowLabel & " - Data Expander"
        Else

            ' Not a data expander, set up repeating menu to allow users to go there
            menuDataExpander.Text = "Configure the ECU as a Data Expander"

            ' The single processor path names the daughter board in the title and enables Peak and
            ' Hold. The online stage below turns Peak and Hold back off for these boards.
            If (frmGlobal.singleProcessorFlag = True) Then ' We have a BELLETO-tSPxxx
                Me.Text = frmGlobal.mainWindowLabel & " - SP Hardware"
                Select Case frmGlobal.daughterBoardID
                    Case frmGlobal.DAUGHTER_BOARD_ID_SP_000
                        Me.Text = Me.Text & ": SP_000"
                    Case frmGlobal.DAUGHTER_BOARD_ID_SP_002
                        Me.Text = Me.Text & ": SP_002"
                    Case frmGlobal.DAUGHTER_BOARD_ID_SP_004
                        Me.Text = Me.Text & ": SP_004"
                    Case frmGlobal.DAUGHTER_BOARD_ID_SP_005
                        Me.Text = Me.Text & ": SP_005"
                    Case frmGlobal.DAUGHTER_BOARD_ID_SP_006
                        Me.Text = Me.Text & ": SP_006"
                    Case frmGlobal.DAUGHTER_BOARD_ID_SP_007
                        Me.Text = Me.Text & ": SP_007"
                    Case frmGlobal.DAUGHTER_BOARD_ID_IG_001
                        Me.Text = Me.Text & ": Ignition Only - 001"
                    Case frmGlobal.DAUGHTER_BOARD_ID_IG_003
                        Me.Text = Me.Text & ": Ignition Only - 003"
                    Case frmGlobal.DAUGHTER_BOARD_ID_SP_012
                        Me.Text = Me.Text & ": SP_012"
                    Case frmGlobal.DAUGHTER_BOARD_ID_SP_013
                        Me.Text = Me.Text & ": SP_013"
                    Case frmGlobal.DAUGHTER_BOARD_ID_SP_014
                        Me.Text = Me.Text & ": SP_014"
                    Case frmGlobal.DAUGHTER_BOARD_ID_SP_015
                        ' This suffix has no colon, unlike the other board cases.
                        Me.Text = Me.Text & " Can-Am"
                    Case Else
                        ' An unmatched board ID is shown as its number, so the title still shows
                        ' which board was reported.
                        Me.Text = Me.Text & ": Unknown Daughter Board ID " & frmGlobal.daughterBoardID
                End Select

                myFuelMenuEnableFlag = True

            Else 'We are not a single processor device
                myFuelMenuEnableFlag = False

                Select Case frmGlobal.hardwareId
                    Case 1
                        ' The model config text is looked up in modelConfigArray by the raw
                        ' engineData.modelConfig value.
                        Me.Text = frmGlobal.mainWindowLabel & "  - Model Config: " & frmGlobal.modelConfigArray(frmGlobal.engineData.modelConfig)
                        myFuelMenuEnableFlag = True

                    Case 0
                        Me.Text = frmGlobal.mainWindowLabel & " - BELLETO-SPxxx ECU"

                    Case 15
                        Me.Text = frmGlobal.mainWindowLabel & "  - Special Mode"

                    Case 2
                        Me.Text = frmGlobal.mainWindowLabel & "  - Single Cylinder Mode"

                    Case 3
                        Me.Text = frmGlobal.mainWindowLabel & "  - Twin Cylinder Mode"

                    Case 4
                        Me.Text = frmGlobal.mainWindowLabel & " - Model Config: " & frmGlobal.modelConfigArray(frmGlobal.engineData.modelConfig)

                    Case 5
                        Me.Text = frmGlobal.mainWindowLabel & " - Smart Coil Mode"
                        ' nothing more that we need to set up here.
                        menuPwm7.Visible = False
                        menuPwm8.Visible = False

                    ' For 255 the title is left alone here, because the offline block below builds
                    ' it.
                    Case 255
                        'do nothing
                    Case Else
                        ' This writes to the shared global, so later code, including the offline
                        ' check below, sees 0 instead of the unrecognised ID.
                        frmGlobal.hardwareId = 0    ' For all other cases, let's attempt to setup in regular mode
                        Me.Text = frmGlobal.mainWindowLabel & "  - Unknown Hardware ID"
                        myFuelMenuEnableFlag = True
                End Select
            End If
        End If

        ' This check sits outside the branches above, so 255 also replaces a data expander or SP
        ' title. For example, MY_FEATURES_INDEX_SP_COIL_ONLY sets ignitionOnlyFlag True and both
        ' local flags False. A features index that matches no case keeps the bare "Offline" title
        ' and the earlier flags.
        If (frmGlobal.hardwareId = 255) Then
            Me.Text = frmGlobal.mainWindowLabel & "  - Offline  "

            Select Case frmGlobal.myFeaturesIndex
                Case frmGlobal.MY_FEATURES_INDEX_MAX
                    Me.Text = Me.Text & "BELLETO-SPxxx ECU"
                    myFuelMenuEnableFlag = True
                    ignitionFlag = True

                Case frmGlobal.MY_FEATURES_INDEX_SMART_COILS
                    Me.Text = Me.Text & "BELLETO-8405 Smart Coil ECU"
                    frmGlobal.ignitionOnlyFlag = False
                    myFuelMenuEnableFlag = True
                    ignitionFlag = True

                Case frmGlobal.MY_FEATURES_INDEX_SP
                    Me.Text = Me.Text & "BELLETO-SPxxx ECU"
                    frmGlobal.ignitionOnlyFlag = False
                    myFuelMenuEnableFlag = False
                    ignitionFlag = True

                Case frmGlobal.MY_FEATURES_INDEX_SP_COIL_ONLY
                    Me.Text = Me.Text & "BELLETO-IG Ignition Only ECU"
                    frmGlobal.ignitionOnlyFlag = True
                    myFuelMenuEnableFlag = False
                    ignitionFlag = False
            End Select
        End If

        ' The Basic menu and its separator are shown only to super users.
        If (frmGlobal.superUserFlag = True) Then
            menuBasic.Visible = True
            ToolStripSeparator12.Visible = True
        Else
            menuBasic.Visible = False
            ToolStripSeparator12.Visible = False
        End If

        ' When online, this stage overrides the earlier ones. Ignition is re-enabled and
        ' ignition-only is cleared, then recomputed. Single processor boards lose Peak and Hold,
        ' and IG_001 or IG_003 boards become ignition only unless the user is a super user.
        If frmGlobal.ecuOnline Then
            ignitionFlag = True
            frmGlobal.ignitionOnlyFlag = False
            If (frmGlobal.singleProcessorFlag = True) Then
                myFuelMenuEnableFlag = False
                If (frmGlobal.daughterBoardID = frmGlobal.DAUGHTER_BOARD_ID_IG_001 Or
                    frmGlobal.daughterBoardID = frmGlobal.DAUGHTER_BOARD_ID_IG_003) Then
                    If frmGlobal.superUserFlag = False Then
                        ignitionFlag = False
                        frmGlobal.ignitionOnlyFlag = True
                    End If
                End If
            Else
                myFuelMenuEnableFlag = True
            End If
        End If

        menuPeakAndHold.Visible = myFuelMenuEnableFlag
        ' Hiding the window as well as the menu stops an already open Peak and Hold window from
        ' staying up after the feature is switched off.
        If Not myFuelMenuEnableFlag Then frmPeakAndHold.Visible = False

        ' Every fuel and lambda related item follows ignitionFlag, so an ignition-only board shows
        ' none of them.
        MenuFuel.Visible = ignitionFlag
        menuFuelCompensation.Visible = ignitionFlag
        FuelButton.Visible = ignitionFlag
        menuFuelAngle.Visible = ignitionFlag
        MenuLambdaArray.Visible = ignitionFlag
        MenuLambdaControl.Visible = ignitionFlag
        MenuDesiredLambda.Visible = ignitionFlag
        menuAFcomp.Visible = ignitionFlag
        menuCFcomp.Visible = ignitionFlag
        ToolStripSeparator10.Visible = ignitionFlag
        menuCylinderCompFuel.Visible = ignitionFlag

        If Not ignitionFlag Then
            ' The Fuel tab is removed from the setup window, and this method never adds it back,
            ' even if a later call runs with ignitionFlag True.
            frmSetup.SetupTabControl.TabPages.Remove(frmSetup.FuelTab)
        End If

        Menu3dFuel.Visible = ignitionFlag
        MenuFuelFactors.Visible = ignitionFlag
        Menu3dLambdaCorrection.Visible = ignitionFlag
        Menu3dLambdaDesired.Visible = ignitionFlag
        MenuPwm.Visible = ignitionFlag
        MenuAccelComp.Visible = ignitionFlag
        ' Uses the global ignitionOnlyFlag, which the offline and online stages may have just
        ' changed, rather than the local flag.
        If frmGlobal.ignitionOnlyFlag Then
            menuUser.Text = "User Inputs Modify Ignition"
            menuUserCut.Text = "User Inputs Cut Ignition"
        Else
            menuUser.Text = "User Inputs Modify Fuel/Ignition"
            menuUserCut.Text = "User Inputs Cut Fuel/Ignition"
        End If

        ' turn off pwm closed loop if we are a single processor device and not a superuser
        If ((frmGlobal.singleProcessorFlag = True) And (frmGlobal.superUserFlag = False)) Then
            ' This clears the shared closed-loop flag and hides the speed limit menu. Neither is
            ' restored here when the conditions no longer hold.
            frmGlobal.pwmClosedLoopEnableFlag = False
            menuSpeedLimit.Visible = False
        End If

    End Sub

    Private Sub menuUserData_Click(sender As Object, e As EventArgs) Handles menuUserData.Click
        openDataUser()
    End Sub

    Private Sub menuSetupUserSensors_Click(sender As Object, e As EventArgs) Handles menuSetupUserSensors.Click
        openDataAcquisitionSetup()
    End Sub

    Private Sub menuDataAcqChannel_Click(sender As Object, e As EventArgs) Handles menuDataAcqChannel.Click
        openDataAcquisitionChannel()
    End Sub

    Private Sub menuDataAcq_Click(sender As Object, e As EventArgs) Handles menuDataAcq.Click
        openDataAcquisition()
    End Sub

    Private Sub MenuUserData1_Click(sender As Object, e As EventArgs)
        openDataUser()
    End Sub

    Private Sub menuPeakAndHold_Click(sender As Object, e As EventArgs) Handles menuPeakAndHold.Click
        OpenPeakAndHold()
    End Sub

    ''' <summary>
    ''' checkDataChanged runs before the password dialog, so pending edits are dealt with before any
    ''' switch to basic mode.
    ''' </summary>
    Private Sub menuBasic_Click(sender As Object, e As EventArgs) Handles menuBasic.Click
        ' save data then enter Basic mode
        checkDataChanged()
        ' The dialog is modal, and its result is read afterwards through frmGlobal.basicModeFlag.
        ' Disposing the default instance means the next click creates a fresh dialog.
        frmPassword1.ShowDialog(Me)
        frmPassword1.Dispose()
        If frmGlobal.basicModeFlag Then
            openBasic()
        End If
    End Sub

    ''' <summary>
    ''' myFlag True enters basic mode: basicModeEnable becomes 1, the advanced windows are hidden
    ''' and the menus below are disabled. False leaves basic mode: it clears the basic rev limit
    ''' bump and the three basic fuel and ignition values, hides frmBasic and marks its saveWindow
    ''' slot 36 closed so it is not restored.
    ''' </summary>
    Public Sub SetupBasicMode(myFlag As Boolean)
        Dim myBasicModeFlag As Boolean

        If myFlag Then
            engineData.basicModeEnable = 1
            ' The menus are enabled when basic mode is off, so this local flag is always the
            ' inverse of myFlag.
            myBasicModeFlag = False
            closeAdvancedWindows()
        Else
            myBasicModeFlag = True
            engineData.basicModeEnable = 0
            engineData.basicModeRevLimitBump = 0
            engineData.basicModeFuelArray(0) = 0
            engineData.basicModeFuelArray(1) = 0
            engineData.basicModeFuelArray(2) = 0
            engineData.basicModeIgnitionArray(0) = 0
            engineData.basicModeIgnitionArray(1) = 0
            engineData.basicModeIgnitionArray(2) = 0
            frmBasic.Visible = False
            saveWindow(36).open = False
        End If

        ' Every item below is set from the same flag. An item added to the advanced menus must
        ' also be listed here, or it stays usable in basic mode.
        OpenToolStripMenuItem.Enabled = myBasicModeFlag
        OpenFuelMenu.Enabled = myBasicModeFlag
        OpenIgnitionMenu.Enabled = myBasicModeFlag
        ImportFuelMenu.Enabled = myBasicModeFlag
        ImportIgnitionMenu.Enabled = myBasicModeFlag
        ExportFuelMenu.Enabled = myBasicModeFlag
        ExportIgnitionMenu.Enabled = myBasicModeFlag
        SaveToolStripMenuItem.Enabled = myBasicModeFlag
        SaveToolStripButton.Enabled = myBasicModeFlag
        SaveAsToolStripMenuItem.Enabled = myBasicModeFlag
        MenuSetupTables.Enabled = myBasicModeFlag
        MenuSetup.Enabled = myBasicModeFlag
        menuDataAcq.Enabled = myBasicModeFlag
        MenuFuel.Enabled = myBasicModeFlag
        MenuIgnition.Enabled = myBasicModeFlag
        MenuDesiredLambda.Enabled = myBasicModeFlag
        MenuLambdaControl.Enabled = myBasicModeFlag
        menuUserCut.Enabled = myBasicModeFlag
        Menu3dFuel.Enabled = myBasicModeFlag
        Menu3dIgnition.Enabled = myBasicModeFlag
        Menu3dLambdaDesired.Enabled = myBasicModeFlag
        Menu3dLambdaCorrection.Enabled = myBasicModeFlag
        MenuAWBcomp.Enabled = myBasicModeFlag
        MenuCylinderComp.Enabled = myBasicModeFlag
        MenuDigitalInputs.Enabled = myBasicModeFlag
        MenuDigitalOutputs.Enabled = myBasicModeFlag
        menuDigitalNames.Enabled = myBasicModeFlag
        MenuFuelFactors.Enabled = myBasicModeFlag
        MenuIac.Enabled = myBasicModeFlag
        MenuIgnitionFactor.Enabled = myBasicModeFlag
        MenuLambdaArray.Enabled = myBasicModeFlag
        MenuLambdaControl.Enabled = myBasicModeFlag
        MenuPassword.Enabled = myBasicModeFlag
        MenuRealTimePlot.Enabled = myBasicModeFlag
        MenuAccelComp.Enabled = myBasicModeFlag
        MenuSaveEcuData.Enabled = myBasicModeFlag
        MenuSystemColors.Enabled = myBasicModeFlag
        menu2DGraph.Enabled = myBasicModeFlag
        menu3dGraph.Enabled = myBasicModeFlag
        menuTractionControl.Enabled = myBasicModeFlag
        MenuLambdaControl.Enabled = myBasicModeFlag
        menuPeakAndHold.Enabled = myBasicModeFlag
        MenuSetupSensors.Enabled = myBasicModeFlag
        menuUserData.Enabled = myBasicModeFlag
        menuSetupUserSensors.Enabled = myBasicModeFlag
        menuFuelAngle.Enabled = myBasicModeFlag
        menuAFcomp.Enabled = myBasicModeFlag
        menuAIcomp.Enabled = myBasicModeFlag
        menuCFcomp.Enabled = myBasicModeFlag
        menuCIcomp.Enabled = myBasicModeFlag
        menuPwm1.Enabled = myBasicModeFlag
        menuPwm2.Enabled = myBasicModeFlag
        menuPwm3.Enabled = myBasicModeFlag
        menuPwm4.Enabled = myBasicModeFlag
        menuPwm5.Enabled = myBasicModeFlag
        menuPwm6.Enabled = myBasicModeFlag
        menuPwm7.Enabled = myBasicModeFlag
        menuPwm8.Enabled = myBasicModeFlag
        MenuPwm.Enabled = myBasicModeFlag
        menuEcuNotes.Enabled = myBasicModeFlag
        menuSecondaryTables.Enabled = myBasicModeFlag
        menuDataAcqChannel.Enabled = myBasicModeFlag
        ExportMenuItem.Enabled = myBasicModeFlag
        ImportMenuItem.Enabled = myBasicModeFlag
        ExportDesiredLambdaMenu.Enabled = myBasicModeFlag
        ImportDesiredLambdaMenu.Enabled = myBasicModeFlag
        MenuData.Enabled = myBasicModeFlag
        UpdateFirmware.Enabled = myBasicModeFlag
        ResetEepromMenu.Enabled = myBasicModeFlag
        menuCloseAllWindows.Enabled = myBasicModeFlag
        menuResetWindowPositions.Enabled = myBasicModeFlag
        menuEthernetSetup.Enabled = myBasicModeFlag
        OpenToolStripButton.Enabled = myBasicModeFlag
        PrintToolStripButton.Enabled = myBasicModeFlag
        FuelButton.Enabled = myBasicModeFlag
        IgnitionButton.Enabled = myBasicModeFlag
        SaveButton.Enabled = myBasicModeFlag
        ToolStripButton1.Enabled = myBasicModeFlag

        ' setupFeatures is called after the enable pass, so anything it sets on these items takes
        ' precedence over the values set above.
        setupFeatures()
    End Sub

    ''' <summary>
    ''' The windows are only hidden, not disposed, and their saveWindow entries are left as they
    ''' are.
    ''' </summary>
    Public Sub closeAdvancedWindows()

        frmFuelGrid.Visible = False
        frmIgnitionGrid.Visible = False
        frmSetup.Visible = False
        frmComp.Visible = False
        frmAccel.Visible = False
        frmCylinderIgnition.Visible = False
        frmCylinderFuel.Visible = False
        frmAnalog1.Visible = False
        frmTables.Visible = False
        frmDigitalInput.Visible = False
        frmDigitalOutput.Visible = False
        frmDigitalNames.Visible = False
        frm3DFuelPlot.Visible = False
        frm3DIgnitionPlot.Visible = False
        frm3DLambdaCorrection.Visible = False
        frm3DLambdaDesired.Visible = False
        frmFuelFactors.Visible = False
        frmIgnitionFactors.Visible = False
        frmDataAcquisition.Visible = False
        frmIac.Visible = False
        frmKnock.Visible = False
        frmStart.Visible = False
        frmLambda.Visible = False
        frmDesiredLambdaGrid.Visible = False
        frmLambdaArray.Visible = False
        frmLambda2.Visible = False
        frmSensor.Visible = False
        frmDataUser.Visible = False
        frmSetupUserData.Visible = False
        frmPeakAndHold.Visible = False
        frm2dGraph.Visible = False
        frm3dGraph.Visible = False

        Dim i As Integer

        ' UBound gives the last index, so the loop covers every element of frmUserArray, however
        ' many there are.
        For i = 0 To UBound(frmUserArray)
            frmUserArray(i).Visible = False
        Next

    End Sub

    ''' <summary>
    ''' Each PWM menu label shows the output's stored name with spaces trimmed. Output names 0 to 7
    ''' map to menu items 1 to 8.
    ''' </summary>
    Public Sub updatePwmMenu()
        menuPwm1.Text = "Digital Output #1 (" & Trim(frmGlobal.engineData.digitalOutputName(0).nameString) & ") - PWM Table"
        menuPwm2.Text = "Digital Output #2 (" & Trim(frmGlobal.engineData.digitalOutputName(1).nameString) & ") - PWM Table"
        menuPwm3.Text = "Digital Output #3 (" & Trim(frmGlobal.engineData.digitalOutputName(2).nameString) & ") - PWM Table"
        menuPwm4.Text = "Digital Output #4 (" & Trim(frmGlobal.engineData.digitalOutputName(3).nameString) & ") - PWM Table"
        menuPwm5.Text = "Digital Output #5 (" & Trim(frmGlobal.engineData.digitalOutputName(4).nameString) & ") - PWM Table"
        menuPwm6.Text = "Digital Output #6 (" & Trim(frmGlobal.engineData.digitalOutputName(5).nameString) & ") - PWM Table"
        menuPwm7.Text = "Digital Output #7 (" & Trim(frmGlobal.engineData.digitalOutputName(6).nameString) & ") - PWM Table"
        menuPwm8.Text = "Digital Output #8 (" & Trim(frmGlobal.engineData.digitalOutputName(7).nameString) & ") - PWM Table"
    End Sub

    Private Sub menuPwm1_Click(sender As Object, e As EventArgs) Handles menuPwm1.Click
        ' Menu numbers start at 1 and array indexes at 0, so menu item N opens index N-1.
        OpenPwm(0)
    End Sub

    Private Sub menuPwm2_Click(sender As Object, e As EventArgs) Handles menuPwm2.Click
        OpenPwm(1)
    End Sub

    Private Sub menuPwm3_Click(sender As Object, e As EventArgs) Handles menuPwm3.Click
        OpenPwm(2)
    End Sub

    Private Sub menuPwm4_Click(sender As Object, e As EventArgs) Handles menuPwm4.Click
        OpenPwm(3)
    End Sub

    Private Sub menuPwm5_Click(sender As Object, e As EventArgs) Handles menuPwm5.Click
        OpenPwm(4)
    End Sub

    Private Sub menuPwm6_Click(sender As Object, e As EventArgs) Handles menuPwm6.Click
        OpenPwm(5)
    End Sub

    Private Sub menuPwm7_Click(sender As Object, e As EventArgs) Handles menuPwm7.Click
        OpenPwm(6)
    End Sub

    Private Sub menuPwm8_Click(sender As Object, e As EventArgs) Handles menuPwm8.Click
        OpenPwm(7)
    End Sub

    ''' <summary>
    ''' SetupWindow runs before BringToFront, so the window is set up before it is raised.
    ''' </summary>
    Public Sub openUser(index As Byte)
        frmUserArray(index).SetupWindow()
        frmUserArray(index).BringToFront()
    End Sub

    ''' <summary>
    ''' A PWM table opens only when its output is Off or already a PWM table output. With checkFlag
    ''' set, a conflicting output just has its window hidden, with no message. Otherwise the user is
    ''' told. For example, index 2 produces "Digital Output #3 ..." because the addition is done
    ''' before the string concatenation.
    ''' </summary>
    Public Sub OpenPwm(index As Byte, Optional checkFlag As Boolean = False)
        Dim errMsg As String

        If (frmGlobal.engineData.digitalOutputType(index) = frmGlobal.DIGITAL_OUTPUT_TYPE_OFF) Or (frmGlobal.engineData.digitalOutputType(index) = frmGlobal.DIGITAL_OUTPUT_TYPE_TABLE_PWM) Then
            frmPwmArray(index).SetupWindow()
            frmPwmArray(index).BringToFront()
        ElseIf checkFlag Then
            frmPwmArray(index).Visible = False
        Else
            errMsg = "Digital Output #" & index + 1 & " is currently defined for another use. Please select a different channel."
            myMsgBox(errMsg, myMsgBoxType.Ok)
        End If

    End Sub

    ''' <summary>
    ''' Only visible comp windows get their colours reset. Hidden ones are left as they are.
    ''' </summary>
    Public Sub updateCompAColors()
        Dim i As Integer

        For i = 0 To UBound(frmCompArray)
            If (frmCompArray(i).Visible) Then
                frmCompArray(i).resetColor()
            End If
        Next i

    End Sub

    ''' <summary>
    ''' The parameter has no declared type. With Option Strict Off it is late bound and converted
    ''' when the array is indexed.
    ''' </summary>
    Public Sub OpenCompB(index)
        frmCompBArray(index).SetupWindow()
        frmCompBArray(index).BringToFront()
    End Sub

    Public Sub OpenCompA(index)
        frmCompArray(index).SetupWindow()
        frmCompArray(index).BringToFront()
    End Sub

    Private Sub menuResetWindowPositions_Click(sender As Object, e As EventArgs) Handles menuResetWindowPositions.Click
        ResetWindowPositions()
    End Sub

    ''' <summary>
    ''' After the windows close, saveWindow slots 0 to 95 are marked closed with window state 0, so
    ''' reDraw and any restore of saved windows will not reopen them.
    ''' </summary>
    Private Sub menuCloseAllWindows_Click(sender As Object, e As EventArgs) Handles menuCloseAllWindows.Click
        Dim i As Integer
        CloseAllWindows()
        For i = 0 To 95
            frmGlobal.saveWindow(i).open = False
            frmGlobal.saveWindow(i).windowState = 0
        Next
    End Sub

    Private Sub menuEcuNotes_Click(sender As Object, e As EventArgs) Handles menuEcuNotes.Click
        OpenNotes()
    End Sub

    Private Sub ToolStripButton1_Click(sender As Object, e As EventArgs) Handles ToolStripButton1.Click
        SaveToEcu()
    End Sub

    Private Sub reDraw()

        ' Keeps ToolStrip3 against the right edge of the client area after a resize.
        ToolStrip3.Left = Me.ClientSize.Width - ToolStrip3.Width

        ' When the main form is minimized, the 3D plot windows are hidden. When it is shown again,
        ' each plot comes back only if its saveWindow slot (5, 6, 29, 28, 57) is marked open and
        ' setupFlag is False.
        If (Me.WindowState = FormWindowState.Minimized) Then
            frm3DFuelPlot.Visible = False
            frm3DIgnitionPlot.Visible = False
            frm3DLambdaCorrection.Visible = False
            frm3DLambdaDesired.Visible = False
            frm3dGraph.Visible = False
        ElseIf (setupFlag = False) Then
            If saveWindow(5).open Then frm3DFuelPlot.Visible = True
            If saveWindow(6).open Then frm3DIgnitionPlot.Visible = True
            If saveWindow(29).open Then frm3DLambdaCorrection.Visible = True
            If saveWindow(28).open Then frm3DLambdaDesired.Visible = True
            If saveWindow(57).open Then frm3dGraph.Visible = True
        End If

    End Sub

    Private Sub frmMain_Resize(sender As Object, e As EventArgs)
        reDraw()
    End Sub

    Private Sub ToolStripButton1_Click_1(sender As Object, e As EventArgs)
        SaveToEcu()
    End Sub

    Private Sub menuAFcomp_Click(sender As Object, e As EventArgs) Handles menuAFcomp.Click
        ' The four comp menus map to frmCompArray indexes 0 to 3 in the order AF, CF, AI, CI.
        OpenCompA(0)
    End Sub

    Private Sub menuCFcomp_Click(sender As Object, e As EventArgs) Handles menuCFcomp.Click
        OpenCompA(1)
    End Sub

    Private Sub menuAIcomp_Click(sender As Object, e As EventArgs) Handles menuAIcomp.Click
        OpenCompA(2)
    End Sub

    Private Sub menuCIcomp_Click(sender As Object, e As EventArgs) Handles menuCIcomp.Click
        OpenCompA(3)
    End Sub

End Class
