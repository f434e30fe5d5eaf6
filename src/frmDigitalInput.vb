''' <summary>
''' Shows and edits the digital input settings held in engineData, with one frame of controls per
''' input. The constructor calls SetupFrame to build every frame and wire its handlers. SetupWindow
''' restores the saved position and calls UpdateForm, which loads each control from engineData.
''' UpdateForm then sets which controls are visible, the info text, the invert boxes and which
''' frames are enabled by feature. The change handlers copy edits back into engineData and send them
''' on with WriteDigitalArrays or WriteIdle, but only while setupFlag is False, so loading controls
''' in code causes no writes. The shift cut type, duration and delay are single engine-wide values,
''' repeated on every input's frame.
''' </summary>
Public Class frmDigitalInput

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' setupFlag stays True after construction and is first cleared at the end of SetupWindow,
        ' so no change handler writes anything until the window has been set up once.
        setupFlag = True
        SetupFrame()
        ' This number is the slot in saveWindow that holds this form's position and state, and it
        ' is also the windowWithFocus value.
        windowNumber = 13
        Text = "Digital Inputs"
        Font = New Font("Arial", CType(fontSize8, Single), FontStyle.Regular)
    End Sub
    Private Sub frmActivated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        ' While this form is active, windowWithFocus reads 13; deactivating sets it back to 0.
        windowWithFocus = 13
    End Sub
    Private Sub frmDeactivate(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
        windowWithFocus = 0
    End Sub
    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        'Form is closing, save open state
        If e.CloseReason = CloseReason.UserClosing Then
            ' The stored open flag is cleared only when the user closes the window, so closes for
            ' other reasons leave it marked open.
            saveWindow(windowNumber).open = False
        End If
        ' The window state is saved on every close, whatever the reason.
        saveWindow(windowNumber).windowState = CType(WindowState, Integer)

        'Form is being closed by FormCollection class
        If overrideDisposeFlag Then
            ' Cancelling the close and hiding the form keeps this instance alive, so its controls
            ' and handlers are reused when it is shown again.
            e.Cancel = True
            Visible = False
        End If
    End Sub
#End Region

    'Form level variables
    Private windowNumber As Integer
    ''' <summary>
    ''' While True, every change handler returns without writing, so selections made in code during
    ''' UpdateForm are not sent back.
    ''' </summary>
    Private setupFlag As Boolean
    ''' <summary>
    ''' Each control array has bounds 0 to 6, which gives seven inputs; SetupFrame loops to the
    ''' upper bound of engineData.digitalInputType, so that array must not have more elements.
    ''' </summary>
    Private Frame(6) As MyFrameBox
    Private Combo(6) As MyComboBox 'Channel name
    Private typeCombo(6) As MyComboBox 'Input type
    Private durationCombo(6) As MyComboBox
    Private directionCheck(6) As CheckBox
    Private delayCombo(6) As MyComboBox
    Private fixedAdvanceText(6) As MyTextBox
    Private fixedAdvanceLabel(6) As Label
    Private iacBumpText(6) As MyTextBox
    Private iacBumpLabel(6) As Label
    Private infoLabel(6) As Label
    '--------------------------------------------------------------------------
    Public Sub SetupWindow()
        ' Raising the flag before UpdateForm stops the handlers from writing values that are only
        ' being loaded from engineData.
        setupFlag = True
        saveWindow(windowNumber).open = True
        If WindowState = FormWindowState.Normal Then
            Top = saveWindow(windowNumber).top
            Left = saveWindow(windowNumber).left
            ' 850 by 310 fits both rows of frames. The right edge of the first row is 640 + 200 =
            ' 840, and the bottom of the second row is 150 + 130 = 280.
            ClientSize = New Point(850, 310)
        End If
        ' The stored state is applied after the normal bounds, so a window restored from minimized
        ' or maximized returns to the saved position.
        WindowState = CType(saveWindow(windowNumber).windowState, FormWindowState)
        Visible = True
        ' UpdateForm runs with the form visible and setupFlag still True.
        UpdateForm()
        setupFlag = False
    End Sub
    Public Sub SaveFormPosition()
        ' Bounds are stored only in the normal state, so minimized or maximized sizes never
        ' overwrite the saved layout.
        If WindowState = FormWindowState.Normal Then
            saveWindow(windowNumber).top = Top
            saveWindow(windowNumber).left = Left
            saveWindow(windowNumber).width = Width
            saveWindow(windowNumber).height = Height
        End If
    End Sub
    Private Sub frm_ResizeEnd(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.ResizeEnd
        ' Saving on ResizeEnd records each move or resize as soon as the user finishes it.
        SaveFormPosition()
        Refresh()
    End Sub
    '------------------------------------------------------------------------------------------------------
    Private Sub SetupFrame()

        Dim FrameSpacing As Single = 10
        Dim FrameSpacingV As Single = 10
        Dim FrameWidth As Single
        Dim FrameHeight As Single = 130
        FrameWidth = 200
        Dim FrameFullWidth As Single = FrameWidth + 10
        Dim FrameFullHeight As Single = FrameHeight + 10
        'Create the control arrays
        For index As Integer = 0 To engineData.digitalInputType.GetUpperBound(0)
            'Create the frames
            Frame(index) = New MyFrameBox()
            'Make the first row
            If index < 4 Then
                ' Inputs 0 to 3 form the first row, each frame 210 wide including its gap, so they
                ' sit at x = 10, 220, 430 and 640.
                Frame(index).Location = New Point(CInt(FrameSpacing + FrameFullWidth * index), CInt(FrameSpacingV))
            Else
                ' Inputs 4 to 6 form a second row, moved right by (210 + 10) / 2 = 110 and down by
                ' 140, so they sit at x = 120, 330 and 540, with y = 150.
                Frame(index).Location = New Point(CInt(FrameSpacing + FrameFullWidth * (index - 4) + (FrameFullWidth + FrameSpacing) / 2), CInt(FrameSpacingV + FrameFullHeight))
            End If
            Frame(index).Size = New Point(CInt(FrameWidth), CInt(FrameHeight))
            ' The title carries the 1-based input number and the trimmed channel name; UpdateForm
            ' rebuilds the same text on every refresh.
            Frame(index).Text = "Digital Input #" & (index + 1).ToString & " (" & Trim(engineData.digitalInputName(index).nameString) & ") "
            Controls.Add(Frame(index))
            'Create the Input Name combo box
            Combo(index) = New MyComboBox()
            Combo(index).Location = New Point(CInt(FrameSpacing), CInt(2 * FrameSpacingV))
            Combo(index).Width = CInt(FrameWidth - 2 * FrameSpacing)
            Combo(index).Font = New Font("Arial", CType(fontSize8, Single), FontStyle.Regular)
            ' Every control stores its input index in Tag, and the shared handlers use it to find
            ' which input's data and sibling controls to change.
            Combo(index).Tag = index
            Combo(index).MyFormatFlag = TextFormatFlags.HorizontalCenter

            'Direction check box
            directionCheck(index) = New CheckBox()
            Frame(index).Controls.Add(directionCheck(index))
            directionCheck(index).Text = "Invert"
            directionCheck(index).AutoSize = True
            directionCheck(index).Tag = index
            Frame(index).Controls.Add(Combo(index))
            ' The invert box is placed from Combo's Bottom, and the other controls below are
            ' placed from the invert box's Bottom, so these lines must run in this order.
            directionCheck(index).Location = New Point(10, Combo(index).Bottom + 5)

            ' Combo box for the action to take when a valid digital input is closed.
            typeCombo(index) = New MyComboBox()
            Frame(index).Controls.Add(typeCombo(index))
            typeCombo(index).Location = New Point(CInt(FrameSpacing), directionCheck(index).Bottom + 10)
            typeCombo(index).Width = CInt(FrameWidth - 2 * FrameSpacing)
            typeCombo(index).Font = New Font("Arial", CType(fontSize8, Single), FontStyle.Regular)
            typeCombo(index).Tag = index
            typeCombo(index).Items.Clear()
            typeCombo(index).Items.Add("Cut Fuel and Ignition")
            typeCombo(index).Items.Add("Cut Fuel Only")
            typeCombo(index).Items.Add("Cut Ignition Only")
            typeCombo(index).MyFormatFlag = TextFormatFlags.HorizontalCenter

            ' Combo box for how long the shift cut will be.
            durationCombo(index) = New MyComboBox()
            Frame(index).Controls.Add(durationCombo(index))
            durationCombo(index).Location = New Point(CInt(FrameSpacing), typeCombo(index).Bottom + 5)
            durationCombo(index).Width = CInt(FrameWidth - 2 * FrameSpacing)
            durationCombo(index).Font = New Font("Arial", CType(fontSize8, Single), FontStyle.Regular)
            durationCombo(index).Tag = index
            durationCombo(index).Items.Clear()
            Dim i As Integer = 0
            Dim myTimeFloat As Single
            Dim myString As String
            Do
                ' Item k means a cut of 12.5 * (k + 1) ms. The 16 items run from 12.5 ms (index 0)
                ' to 200.0 ms (index 15), and the selected index is what is stored in
                ' fastInterruptCutTimeIndex.
                myTimeFloat = 12.5 * (i + 1)
                myString = "Cut Time " & Format(myTimeFloat, "F1") & " ms"
                durationCombo(index).Items.Add(myString)
                i += 1
            Loop While i <= 15
            durationCombo(index).MyFormatFlag = TextFormatFlags.HorizontalCenter

            'Create the combo box for the shift cut delay
            delayCombo(index) = New MyComboBox()
            Frame(index).Controls.Add(delayCombo(index))
            ' The delay box sits on the invert box's row, to its right, and is as wide as the
            ' space the checkbox leaves.
            delayCombo(index).Location = New Point(directionCheck(index).Right, directionCheck(index).Top)
            delayCombo(index).Width = CInt(FrameWidth - 2 * FrameSpacing - directionCheck(index).Width)
            delayCombo(index).Font = New Font("Arial", CType(fontSize8, Single), FontStyle.Regular)
            delayCombo(index).Tag = index
            delayCombo(index).Items.Clear()
            i = 0
            Do
                ' Item k means a delay of 12.5 * k ms. The 17 items run from 0.0 ms (index 0) to
                ' 200.0 ms (index 16), and the index is stored in fastInterruptDelayTimeIndex.
                myTimeFloat = 12.5 * i
                myString = "Delay " & Format(myTimeFloat, "F1") & " ms"
                delayCombo(index).Items.Add(myString)
                i += 1
            Loop While i <= 16
            delayCombo(index).MyFormatFlag = TextFormatFlags.HorizontalCenter


            '*********************************
            'fixed advance controls
            '************************************
            'Setup label for fixed advance textbox
            fixedAdvanceLabel(index) = New Label()
            Frame(index).Controls.Add(fixedAdvanceLabel(index))
            fixedAdvanceLabel(index).AutoSize = True
            fixedAdvanceLabel(index).Text = "Ignition Angle" & vbCrLf & "(DBTDC)"
            fixedAdvanceLabel(index).Location = New Point(30, directionCheck(index).Bottom + 20)

            'Create textbox to set fixed advance angle
            fixedAdvanceText(index) = New MyTextBox
            Frame(index).Controls.Add(fixedAdvanceText(index))
            With fixedAdvanceText(index)
                ' The box holds the angle in degrees. EcuUnitsToAngle converts the stored ECU
                ' value here, and fixedAdvanceTextLostFocus converts it back with AngleToEcuUnits.
                .myValue = EcuUnitsToAngle(engineData.digitalInputFixedAdvance(index))
                .Text = .myValue.ToString(.myFormat)
                ' The allowed range comes from the engine's ignition angle limits, converted to
                ' degrees like the value.
                .myMinValue = EcuUnitsToAngle(engineData.ignitionAngleMin)
                .myMaxValue = EcuUnitsToAngle(engineData.ignitionAngleMax)
                .TextAlign = HorizontalAlignment.Center
                .myFormat = "F1"
                .Width = 50
                .Tag = index
                ' The fixed advance and RPM change controls take the same place in the frame;
                ' updateShiftCut shows at most one pair, because each pair belongs to a different
                ' input type.
                .Location = New Point(Frame(index).Width - 80, directionCheck(index).Bottom + 20)
            End With
            ' The value is written when the box loses focus, not on each keystroke.
            AddHandler fixedAdvanceText(index).LostFocus, AddressOf fixedAdvanceTextLostFocus

            'Setup the info label for extra information
            infoLabel(index) = New Label()
            Frame(index).Controls.Add(infoLabel(index))
            With infoLabel(index)
                .AutoSize = True
                .Text = ""
                .Location = New Point(10, directionCheck(index).Bottom + 5)
            End With

            '***************************************************
            'Idle controls
            '****************************************************
            'Setup label for iac rpm bump textbox
            iacBumpLabel(index) = New Label()
            Frame(index).Controls.Add(iacBumpLabel(index))
            With iacBumpLabel(index)
                .AutoSize = True
                .Text = "RPM Change"
                .Location = New Point(30, directionCheck(index).Bottom + 20)
            End With

            'Create textbox to set iac rpm bump
            iacBumpText(index) = New MyTextBox
            Frame(index).Controls.Add(iacBumpText(index))
            With iacBumpText(index)
                .myValue = EcuUnitsToAngle(engineData.digitalInputFixedAdvance(index))
                .Text = .myValue.ToString(.myFormat)
                ' The RPM change is kept within -1000 to +1000 and shown without decimals;
                ' UpdateForm replaces the starting value with engineData.iacRpmBump.
                .myMinValue = -1000
                .myMaxValue = 1000
                .TextAlign = HorizontalAlignment.Center
                .myFormat = "F0"
                .Width = 50
                .Tag = index
                .Location = New Point(Frame(index).Width - 80, directionCheck(index).Bottom + 20)
            End With
            AddHandler iacBumpText(index).LostFocus, AddressOf iacBumpTextLostFocus

        Next
        'Add the events
        For index As Integer = 0 To engineData.digitalInputType.GetUpperBound(0)
            ' Handlers are attached only after every control has been built and positioned. Each
            ' handler still returns early while setupFlag is True.
            AddHandler Combo(index).SelectedIndexChanged, AddressOf SelectedIndexChanged
            AddHandler typeCombo(index).SelectedIndexChanged, AddressOf typeComboSelectedIndexChanged
            AddHandler durationCombo(index).SelectedIndexChanged, AddressOf durationComboSelectedIndexChanged
            AddHandler directionCheck(index).CheckedChanged, AddressOf directionCheckChanged
            AddHandler delayCombo(index).SelectedIndexChanged, AddressOf delayComboSelectedIndexChanged
        Next

    End Sub

    Private Sub setupInfoLabel()
        Dim myString As String
        For index As Integer = 0 To engineData.digitalInputType.GetUpperBound(0)
            myString = ""
            ' Text is set only for types that need extra setup elsewhere or need explaining; any
            ' other type leaves the label blank.
            Select Case engineData.digitalInputType(index)
                Case DIGITAL_INPUT_TYPE_SECONDARY_REV_LIMIT_ENABLE
                    myString = "Configure In:" & vbCrLf & "  - Engine" & vbCrLf & "  - Setup Engine" & vbCrLf & "  - Rev Limit"
                Case DIGITAL_INPUT_TYPE_CLOSE_IAC
                    myString = "Configure In:" & vbCrLf & "  - Tuning" & vbCrLf & "  - Idle Air Control"
                Case DIGITAL_INPUT_TYPE_IDLE_BUMP
                    myString = ""
                Case DIGITAL_INPUT_TYPE_SECONDARY_ARRAY
                    myString = "This input switches the primary" & vbCrLf & "fuel, ignition and target lambda" & vbCrLf & "tables to the secondary tables."
                Case DIGITAL_INPUT_TYPE_FREQUENCY
                    ' Inputs 0 to 3 and inputs 4 and up report different frequency ranges, so the
                    ' text depends on the index as well as the type.
                    If index < 4 Then
                        myString = "Frequency range 0.2 Hz to 6,000 Hz"
                    Else
                        myString = "Frequency range 10 Hz to 15,000 Hz"
                    End If
            End Select
            infoLabel(index).Text = myString
        Next

    End Sub

    Public Sub UpdateForm()
        Dim myBit As Byte
        'Update the controls
        For index As Integer = 0 To engineData.digitalInputType.GetUpperBound(0)

            ' Codes above 200 are fixed uses that cannot be reassigned. The frame is disabled and
            ' Combo shows just one descriptive item.
            If engineData.digitalInputType(index) > 200 Then
                'Get the group
                Select Case engineData.digitalInputType(index)
                    Case DIGITAL_INPUT_TYPE_SPEED
                        Frame(index).Enabled = False
                        Combo(index).Items.Clear()
                        Combo(index).Items.Add("Speed Sensor")
                    Case DIGITAL_INPUT_TYPE_STARTER
                        Frame(index).Enabled = False
                        Combo(index).Items.Clear()
                        Combo(index).Items.Add("Starter")
                    Case DIGITAL_INPUT_TYPE_CLUTCH
                        Frame(index).Enabled = False
                        Combo(index).Items.Clear()
                        Combo(index).Items.Add("Clutch")
                    Case DIGITAL_INPUT_TYPE_NOT_USABLE
                        Frame(index).Enabled = False
                        Combo(index).Items.Clear()
                        Combo(index).Items.Add("Not Available")
                    Case Else
                        ' An unrecognised fixed code is reported, its combo is left empty, and its
                        ' stored type is reset to OFF in engineData only; nothing is written to
                        ' the ECU here.
                        MsgBox("Unknown digital Input " & engineData.digitalInputType(index))
                        Combo(index).Items.Clear()
                        engineData.digitalInputType(index) = DIGITAL_INPUT_TYPE_OFF
                End Select
                ' For the reset case the combo has no items, so no selection is made.
                If Combo(index).Items.Count > 0 Then Combo(index).SelectedIndex = 0
            Else
                'Setup input type combo boxes
                Frame(index).Enabled = True
                Combo(index).Items.Clear()
                For i As Integer = 0 To digitalInputTypeArray.GetUpperBound(0)
                    If ignitionOnlyFlag Then
                        Combo(index).Items.Add(digitalInputTypeArray_IGN(i).ToString)
                    Else
                        Combo(index).Items.Add(digitalInputTypeArray(i).ToString)
                    End If
                Next
                ' The stored code must be below the item count, or setting SelectedIndex throws.
                Combo(index).SelectedIndex = engineData.digitalInputType(index)


                'Setup the common shift cut boxes
                durationCombo(index).SelectedIndex = engineData.fastInterruptCutTimeIndex
                delayCombo(index).SelectedIndex = engineData.fastInterruptDelayTimeIndex
                typeCombo(index).SelectedIndex = engineData.fastInterruptType 'Cut ignition or fuel or both


                With fixedAdvanceText(index)
                    ' Only normal inputs get a fresh fixed advance value; fixed-use inputs keep
                    ' whatever their box already holds.
                    .myValue = EcuUnitsToAngle(engineData.digitalInputFixedAdvance(index))
                    .Text = .myValue.ToString(.myFormat)
                End With

            End If
            With iacBumpText(index)
                ' The RPM change is loaded for every input, including fixed-use ones, because its
                ' box is shown only when the type is idle bump.
                .myValue = CSng(engineData.iacRpmBump(index))
                .Text = .myValue.ToString(.myFormat)
            End With


            'Update the frame text to reflect the name and number of the channel
            Frame(index).Text = "Digital Input #" & (index + 1).ToString & " (" & Trim(engineData.digitalInputName(index).nameString) & ") "
        Next

        'Shift cut
        updateShiftCut()

        ' get the digital input direction (closed or open)
        For bitNumber As Integer = 0 To 6
            ' Bit n of digitalInputDirection is the invert flag for input n. For example, a value
            ' of 5 (bits 0 and 2) checks Invert on inputs 1 and 3.
            myBit = CByte(2 ^ bitNumber)
            If (engineData.digitalInputDirection And myBit) = myBit Then
                directionCheck(bitNumber).Checked = True
            Else
                directionCheck(bitNumber).Checked = False
            End If
        Next

        'Setup info label
        setupInfoLabel()

        'Update features
        setupFeatures()

    End Sub
    ''' <summary>
    ''' Updates the menus to show or hide the
    ''' shift cut settings depending on the
    ''' input type selected.
    ''' </summary>
    Private Sub updateShiftCut()

        'Show the shift cut if it is selected on any input
        For index As Integer = 0 To engineData.digitalInputType.GetUpperBound(0)
            If engineData.digitalInputType(index) = DIGITAL_INPUT_TYPE_SHIFT_CUT Then
                durationCombo(index).Visible = True
                delayCombo(index).Visible = True
                typeCombo(index).Visible = True
            Else
                durationCombo(index).Visible = False
                typeCombo(index).Visible = False
                delayCombo(index).Visible = False
            End If

            ' Show the fixed advance settings if it is selected.
            If engineData.digitalInputType(index) = DIGITAL_INPUT_TYPE_FIXED_ADVANCE Then
                ' The same three tests run for every input and each sets its controls to shown or
                ' hidden, so calling this again after any type change resets visibility fully.
                fixedAdvanceLabel(index).Visible = True
                fixedAdvanceText(index).Visible = True
            Else
                fixedAdvanceLabel(index).Visible = False
                fixedAdvanceText(index).Visible = False
            End If

            ' show the iac bump settings.
            If engineData.digitalInputType(index) = DIGITAL_INPUT_TYPE_IDLE_BUMP Then
                iacBumpLabel(index).Visible = True
                iacBumpText(index).Visible = True
            Else
                iacBumpLabel(index).Visible = False
                iacBumpText(index).Visible = False
            End If
        Next
    End Sub
    ''' <summary>
    ''' This selection sets the input type.
    ''' </summary>
    Private Sub SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim myBoolean As Boolean
        Dim myIndex As Integer
        Dim myCombo As MyComboBox

        ' Besides user picks, the setupFlag test ignores selections made in code by UpdateForm.
        If Not setupFlag Then
            'Get the control index
            myCombo = CType(sender, MyComboBox)
            myIndex = CInt(myCombo.Tag)
            ' Fixed-use inputs (codes above 200) cannot be changed here.
            If engineData.digitalInputType(myIndex) < 200 Then
                If myCombo.SelectedIndex = DIGITAL_INPUT_TYPE_SHIFT_CUT Then
                    myBoolean = checkShiftCut(myCombo.SelectedIndex, myIndex)
                    If myBoolean = False Then
                        ' A rejected shift cut falls back to OFF in the combo. The comparison
                        ' below then stores and writes OFF if the stored type differs.
                        myCombo.SelectedIndex = DIGITAL_INPUT_TYPE_OFF
                    End If
                End If
                ' The ECU is written only on a real change, so selecting the current type again
                ' sends nothing.
                If engineData.digitalInputType(myIndex) <> myCombo.SelectedIndex Then
                    engineData.digitalInputType(myIndex) = CByte(myCombo.SelectedIndex)
                    WriteDigitalArrays()
                    updateShiftCut()
                    'Initialise the rev limit settings in setup
                    If frmSetup.Visible Then
                        ' Other open forms that depend on input types are refreshed at once;
                        ' hidden ones are left as they are.
                        frmSetup.InitRevLimitTab()
                    End If
                    If frmSetupUserData.Visible Then
                        frmSetupUserData.UpdateFrequency()
                    End If
                End If
                ' The info text is rebuilt even when the type did not change.
                setupInfoLabel()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Checks whether a shift cut may be set
    ''' on the given channel.
    ''' </summary>
    ''' <param name="digitalInputType">
    ''' Digital Input type for the inputChannel being
    ''' programmed.
    ''' </param>
    ''' <param name="digitalInputChannel">
    ''' The digital input channel 
    ''' </param>
    Private Function checkShiftCut(ByVal digitalInputType As Integer, ByVal digitalInputChannel As Integer) As Boolean
        Dim returnValue As Boolean = True
        Dim validFlag As Boolean = False
        Dim index As Integer
        'See if it is a single processor ecu
        If singleProcessorFlag = True Then
            ' On a single-processor ECU, only channel index 0 (shown as input #1) may take a shift
            ' cut.
            If digitalInputChannel = 0 Then
                validFlag = True
            End If
        Else
            validFlag = True
        End If
        If validFlag = True Then
            ' Any other channel already set to shift cut blocks this one. Finding the same channel
            ' is allowed, so re-selecting an existing shift cut passes.
            For index = 0 To engineData.digitalInputType.GetUpperBound(0)
                If engineData.digitalInputType(index) = DIGITAL_INPUT_TYPE_SHIFT_CUT Then
                    If index <> digitalInputChannel Then
                        MsgBox("Only one Shift Cut allowed!")
                        returnValue = False
                    End If
                End If
            Next
        Else
            MsgBox("Shit Cut Only on Channel 1")
            returnValue = False
        End If
        ' True lets the caller keep the shift cut selection; False makes it fall back to OFF.
        Return returnValue
    End Function
    ''' <summary>
    ''' Updates what is cut when
    ''' an input is activated.
    ''' </summary>
    Private Sub typeComboSelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' Tag is read before the setupFlag test, so every control wired to this handler must have
        ' its Tag set.
        Dim myIndex As Integer = CInt(CType(sender, MyComboBox).Tag)

        If Not setupFlag Then
            ' fastInterruptType is one value for the whole engine, so a change on any input's box
            ' applies to all of them. The other inputs' boxes show it only after the next
            ' UpdateForm.
            If engineData.fastInterruptType <> typeCombo(myIndex).SelectedIndex Then
                engineData.fastInterruptType = CByte(typeCombo(myIndex).SelectedIndex)
                WriteDigitalArrays()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Handles the events when the duration combobox has
    ''' been selected.
    ''' </summary>
    Private Sub durationComboSelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim myIndex As Integer = CInt(CType(sender, MyComboBox).Tag)
        If Not setupFlag Then
            ' The cut time is stored as the combo index, not in milliseconds. For example, index 3
            ' means 12.5 * 4 = 50.0 ms.
            If engineData.fastInterruptCutTimeIndex <> durationCombo(myIndex).SelectedIndex Then
                engineData.fastInterruptCutTimeIndex = CByte(durationCombo(myIndex).SelectedIndex)
                WriteDigitalArrays()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Handles the events when the delay combobox has been
    ''' selected.
    ''' </summary>
    Private Sub delayComboSelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim myIndex As Integer = CInt(CType(sender, MyComboBox).Tag)
        If Not setupFlag Then
            ' The delay is stored as the combo index. For example, index 4 means 12.5 * 4 = 50.0
            ' ms.
            If engineData.fastInterruptDelayTimeIndex <> delayCombo(myIndex).SelectedIndex Then
                engineData.fastInterruptDelayTimeIndex = CByte(delayCombo(myIndex).SelectedIndex)
                WriteDigitalArrays()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Handles the events when a direction checkbox has
    ''' been changed.
    ''' </summary>
    Private Sub directionCheckChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim myDirection As Byte
        Dim myBit As Byte
        If Not setupFlag Then
            ' get the digital input direction (closed or open)
            myDirection = 0
            ' The whole mask is rebuilt from all seven boxes, not just the one clicked. For
            ' example, Invert checked on inputs 1 and 2 gives 1 + 2 = 3.
            For bitNumber As Integer = 0 To 6
                myBit = CByte(2 ^ bitNumber)
                If directionCheck(bitNumber).Checked Then
                    myDirection = CByte(myDirection + myBit)
                End If
            Next
            ' A write happens only when the mask actually changes.
            If myDirection <> engineData.digitalInputDirection Then
                engineData.digitalInputDirection = myDirection
                WriteDigitalArrays()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Calls the routine to write to the ecu
    ''' when the iac rpm bump textbox is changed.
    ''' </summary>
    Private Sub iacBumpTextLostFocus(ByVal sender As Object, ByVal e As EventArgs)
        Dim myIndex As Integer = CInt(CType(sender, MyTextBox).Tag)
        ' The value is converted to Short before the setupFlag test and written as a whole RPM
        ' figure.
        Dim myValue As Short = CShort(iacBumpText(myIndex).myValue)

        If Not setupFlag Then
            If engineData.iacRpmBump(myIndex) <> myValue Then
                engineData.iacRpmBump(myIndex) = myValue
                ' RPM change belongs to the idle data, so it is sent with WriteIdle, not
                ' WriteDigitalArrays.
                WriteIdle(False)
            End If
        End If

    End Sub
    ''' <summary>
    ''' Calls the routine to write to the ecu
    ''' when the fixed Advance textbox is changed.
    ''' </summary>
    Private Sub fixedAdvanceTextLostFocus(ByVal sender As Object, ByVal e As EventArgs)
        Dim myIndex As Integer = CInt(CType(sender, MyTextBox).Tag)
        ' The degrees in the box are turned back into ECU units, and those units are what is
        ' compared and stored.
        Dim myValue As Short = AngleToEcuUnits(fixedAdvanceText(myIndex).myValue)

        If Not setupFlag Then
            ' The ECU is written only when the converted value differs from the stored one.
            If engineData.digitalInputFixedAdvance(myIndex) <> myValue Then
                engineData.digitalInputFixedAdvance(myIndex) = myValue
                WriteDigitalArrays()
            End If
        End If


    End Sub

    Private Sub setupFeatures()
        Debug.Print("SetupFeatures: DI")
        ' myFeaturesIndex chooses the feature set whose digitalIn flags say which inputs this
        ' hardware offers.
        Dim index As Integer = myFeaturesIndex
        For digitalInputIndex As Integer = 0 To myFeatures(index).digitalIn.GetUpperBound(0)
            ' This step only disables frames. It runs last in UpdateForm, after normal inputs were
            ' enabled, so an input without the feature stays disabled.
            If Not myFeatures(index).digitalIn(digitalInputIndex) Then
                Frame(digitalInputIndex).Enabled = False
            End If
        Next
    End Sub
End Class
