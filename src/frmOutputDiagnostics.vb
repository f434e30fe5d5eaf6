''' <summary>
''' Drives engine outputs (injectors, coils and digital outputs) for bench diagnostics. Clicks set
''' bits in frmGlobal fire, disable and override words, and frmEthernet.WriteDiagnosticOutputs sends
''' them. Load builds every control in SetupButtons, and SetupWindow restores the window and clears
''' leftover overrides through ResetDisables. Each fire method sets one fire bit, writes it and
''' starts Timer1. Timer1's tick runs turnAllOff, which restores colours, rereads status, re-gates
''' every control in setEnable by engine speed and overcurrent bits, and reports an overcurrent on
''' the last output fired. Repeat mode uses Timer2 to fire the same channel again while enabled, and
''' deactivating or closing the window turns it off.
''' </summary>
Public Class frmOutputDiagnostics
    ''' <summary>
    ''' windowNumber indexes frmGlobal.saveWindow. While setupFlag is True, the repeat, injector and
    ''' fixed-angle check handlers and fixedTextLostFocus do nothing, so Checked values set from
    ''' code are not sent on.
    ''' </summary>
    Private windowNumber As Integer, setupFlag As Boolean

    ''' <summary>
    ''' Eight per-channel injector controls, indexes 0 to 7. Each control's Tag holds its index,
    ''' which the shared click handlers read back.
    ''' </summary>
    Public disableInjectorButton(7) As Button
    Public injectorButton(7) As Button
    Public injectorCheckBox(7) As CheckBox
    Public coilButton(7) As Button
    Public disableCoilButton(7) As Button

    Public myLabel As Label
    ''' <summary>
    ''' Ten digital-output channels, 0 to 9. SetupButtons and updateForm index these by
    ''' UBound(engineData.digitalOutputType), so that bound must not exceed 9.
    ''' </summary>
    Public digitalOutputbutton(9) As Button
    Public digitalOutputCheck(9) As CheckBox


    ''' <summary>
    ''' Frame 0 holds the injectors, frame 1 the coils and fixed angle, and frame 2 the digital
    ''' outputs and on-time combo.
    ''' </summary>
    Public myFrame(2) As MyFrameBox
    ''' <summary>
    ''' Idle button colour. Lime marks an output being fired or held, Yellow an overcurrent lockout,
    ''' and Red an active disable.
    ''' </summary>
    Public myButtonColor As Color

    ''' <summary>
    ''' Per-button state that setEnable builds before applying it to the controls. isAvalible gates
    ''' both Visible (coils) and Enabled. flag1 enables the fire button and flag2 enables the
    ''' disable button or continuous-on check. BackColor1, BackColor2 and text belong to the coil
    ''' fire and disable buttons.
    ''' </summary>
    Private Structure myButtonStruct
        Dim isAvalible As Boolean


        Dim flag1 As Boolean
        Dim BackColor1 As Color

        Dim flag2 As Boolean
        Dim BackColor2 As Color

        Dim text As String


    End Structure

    ''' <summary>
    ''' The last output fired, which turnAllOff checks against status. eventChannel is 1-based for
    ''' coils and injectors but 0-based for digital outputs, where it also indexes
    ''' digitalOutputCheck. eventBitMask is the status bit to test.
    ''' </summary>
    Public eventType As Byte, eventChannel As Byte, eventBitMask As Byte

    ''' <summary>
    ''' These values also serve as repeatTask, which tells Timer2_Tick which fire method to call
    ''' again.
    ''' </summary>
    Public Const EVENT_TYPE_NONE = 0
    Public Const EVENT_TYPE_FIRE_COIL = 1
    Public Const EVENT_TYPE_OPEN_INJECTOR = 2
    Public Const EVENT_TYPE_FIRE_DIGITAL = 3

    ''' <summary>
    ''' repeatModeEnableFlag follows the repeat check box. repeatModeRunningFlag is set by the first
    ''' fire click after enabling. updateRepeatTask runs Timer2 only while both are True.
    ''' </summary>
    Public repeatModeRunningFlag As Boolean, repeatModeEnableFlag As Boolean
    Public repeatCheckBox As CheckBox
    ''' <summary>
    ''' Every fire method sets these, so a Timer2 tick repeats whatever output was fired last.
    ''' </summary>
    Public repeatTask As Byte, repeatChannel As Byte
    Public repeatLabel As Label

    ''' <summary>
    ''' The last channel clicked of each kind, or -1. A click sets its own kind and resets the other
    ''' two to -1, so clicking the same channel twice is what stops a running repeat.
    ''' </summary>
    Public doSaveIndex As Integer, coilSaveIndex As Integer, injectorSaveIndex As Integer


    Public fixedCheckBox As CheckBox
    Public fixedText As MyTextBox
    Public onTimeCombo As MyComboBox
    Public onTimeLabel As Label

    ''' <summary>
    ''' Read only by SetupButtons, so it must be set before the form loads. When False, the injector
    ''' continuous-on checks are hidden and the injector frame is 100 pixels narrower.
    ''' </summary>
    Private INCLUDE_INJECTOR_CONT_ON As Boolean = True

    Public Sub New()
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.Text = "Output Diagnostics"

        ' 7 is also the value frmActivated stores in frmGlobal.windowWithFocus.
        windowNumber = 7

        myButtonColor = SystemColors.Control
        Me.DoubleBuffered = True

        ' Timer2 is the once-a-second repeat clock. It stays off until updateRepeatTask starts it.
        Timer2.Enabled = False
        Timer2.Interval = 1000

    End Sub

    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        ' Tells frmGlobal this window has focus, and frmDeactivate sets it back to 0.
        frmGlobal.windowWithFocus = 7
    End Sub



    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
        frmGlobal.windowWithFocus = 0

        ' Leaving the window always stops repeat mode. Unchecking raises
        ' repeatCheckBoxCheckChanged, and the direct resetRepeatMode call covers the case where
        ' setupFlag blocks that handler.
        repeatCheckBox.Checked = False
        resetRepeatMode()

    End Sub
    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles MyBase.FormClosing
        ' Check for user initiated close
        If e.CloseReason = CloseReason.UserClosing Then
            ' This isn't really a close, it's a hide
            frmGlobal.saveWindow(windowNumber).open = False

        End If
        ' Window state is saved whatever the close reason, so SetupWindow can restore it later.
        frmGlobal.saveWindow(windowNumber).windowState = WindowState

        ' With overrideDisposeFlag set, the close is cancelled and the form is only hidden, so its
        ' controls and state survive for the next SetupWindow.
        If frmGlobal.overrideDisposeFlag = True Then
            ' this override by global is to show the sp connection only
            e.Cancel = True
            ' Hiding rather than disposing keeps the control arrays, which ResetDisables below
            ' depends on.
            Me.Visible = False
        End If

        ' Disables, fixed angle and continuous-on outputs are cleared on every close or hide, once
        ' SetupWindow has built the output checks.
        If digitalOutputCheck(0) IsNot Nothing Then ResetDisables()

        ' fireDigital puts a wait cursor on frmMain, and turnAllOff puts it back. A close
        ' mid-pulse would otherwise leave the wait cursor showing.
        frmMain.Cursor = Windows.Forms.Cursors.Default
    End Sub

    ''' <summary>
    ''' Returns the ECU to normal output control: coil and injector disables, fixed advance,
    ''' continuous-on digital outputs and their overrides are all cleared. A write is sent only if
    ''' something was active. Pending pulse and repeat timers are stopped too.
    ''' </summary>
    Public Sub ResetDisables()
        Dim i As Integer, changeFlag As Boolean = False


        If frmGlobal.diagnosticDisableCoil <> 0 Then
            frmGlobal.diagnosticDisableCoil = 0
            changeFlag = True
        End If

        If frmGlobal.diagnosticDisableInjector <> 0 Then
            frmGlobal.diagnosticDisableInjector = 0
            changeFlag = True
        End If

        ' disble fixed timing
        If frmGlobal.diagnosticFixedAdvanceEnable <> 0 Then
            ' Clearing fixedCheckBox raises fixedCheckBoxCheckChanged. If setupFlag is already
            ' False, that handler sends its own write as well.
            frmGlobal.diagnosticFixedAdvanceEnable = 0
            fixedCheckBox.Checked = False
            changeFlag = True
        End If

        ' Lets later CheckedChanged events through to their handlers once this reset is done.
        setupFlag = False

        ' Releases every held digital output.
        For i = 0 To UBound(digitalOutputCheck)
            If digitalOutputCheck(i).Checked = True Then
                ' Unchecking raises digitalOutputCheckedChanged, which calls fireDigital in
                ' override mode. That turns this button Lime and restarts Timer1, which is why the
                ' colour is reset after it and Timer1 is stopped below.
                digitalOutputCheck(i).Checked = False

                ' Must come after the uncheck, because the handler it triggers has just coloured
                ' the button Lime.
                digitalOutputbutton(i).BackColor = myButtonColor

                changeFlag = True
            End If
        Next

        ' Overrides are zeroed unconditionally but reach the ECU only through the changeFlag
        ' write.
        frmGlobal.diagnosticFireDigital1Override = 0
        frmGlobal.diagnosticFireDigital2Override = 0

        ' Fire words are cleared first, so this write only removes disables and overrides and does
        ' not fire anything.
        If changeFlag = True Then
            frmGlobal.diagnosticFireCoil = 0
            frmGlobal.diagnosticFireInjector = 0
            frmGlobal.diagnosticFireDigital1 = 0
            frmGlobal.diagnosticFireDigital2 = 0
            frmEthernet.WriteDiagnosticOutputs()
        End If

        ' disable timers
        Timer1.Enabled = False
        ' Timer1 is stopped as well, so a pulse started by the unchecks above never runs
        ' turnAllOff.
        Timer2.Enabled = False

        ' reset repeat mode
        resetRepeatMode()

    End Sub
    Public Sub SetupWindow()

        ' Marks the window open in the saved layout, and frmFormClosing clears it on a user close.
        frmGlobal.saveWindow(windowNumber).open = True

        ' Saved position and size apply only to a normal window. The single-processor layout is
        ' 730 wide, 100 less, matching the narrower injector frame SetupButtons builds when the
        ' continuous-on column is dropped.
        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = frmGlobal.saveWindow(windowNumber).top
            Me.Left = frmGlobal.saveWindow(windowNumber).left


            ' INCLUDE_INJECTOR_CONT_ON is set here before Me.Visible below, so that on the first
            ' show SetupButtons already sees it.
            If frmGlobal.singleProcessorFlag = True Then
                INCLUDE_INJECTOR_CONT_ON = False
                Me.ClientSize = New Point(730, 550)
            Else
                Me.ClientSize = New Point(830, 550)
            End If

        End If

        ' Restored after sizing, so a minimised or maximised state does not block the Top/Left
        ' assignments above.
        Me.WindowState = frmGlobal.saveWindow(windowNumber).windowState
        ' On the first show this raises Load, which builds all controls in SetupButtons before
        ' ResetDisables touches them.
        Me.Visible = True
        ' Every time the window is shown, it starts with no disables, holds or fixed advance
        ' active.
        ResetDisables()

        ' Injectors are hidden on ignition-only setups, but their controls are still built and
        ' updated.
        If frmGlobal.ignitionOnlyFlag = True Then
            myFrame(0).Visible = False
        Else
            myFrame(0).Visible = True
        End If

    End Sub
    Public Sub SaveFormPosition()

        'store setting to restore windows
        If Me.WindowState = FormWindowState.Normal Then
            ' Saved only in the Normal state, so maximised or minimised bounds never overwrite the
            ' restore position.
            frmGlobal.saveWindow(windowNumber).top = Me.Top
            frmGlobal.saveWindow(windowNumber).left = Me.Left
            frmGlobal.saveWindow(windowNumber).width = Me.Width
            frmGlobal.saveWindow(windowNumber).height = Me.Height
        End If

    End Sub

    Private Sub frmOutputDiagnostics_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Guards the Checked assignments made while SetupButtons builds controls, and the one in
        ' its closing resetRepeatMode call.
        setupFlag = True

        SetupButtons()
        setupFlag = False

    End Sub
    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ResizeEnd
        ' ResizeEnd also fires when a move ends, so dragging the window updates its saved
        ' position.
        SaveFormPosition()
        Me.Refresh()


    End Sub

    Private Sub SetupButtons()
        Dim i As Integer, j As Integer
        ' Row pitch in pixels: 40-pixel buttons plus a 5-pixel gap. For example, injector row 3
        ' sits at 25 + 45*3 = 160.
        Dim YStart As Integer = 45

        ' Starts disabled, and setEnable enables it only while rpm is 10 or below.
        repeatCheckBox = New CheckBox
        Me.Controls.Add(repeatCheckBox)
        With repeatCheckBox
            .Location = New Point(10, 10)
            .Font = New Font("Arial", fontSize8, FontStyle.Regular)
            .AutoSize = True
            .Checked = False
            .Enabled = False
        End With
        AddHandler repeatCheckBox.CheckedChanged, AddressOf repeatCheckBoxCheckChanged
        repeatLabel = New Label
        Me.Controls.Add(repeatLabel)
        With repeatLabel
            .AutoSize = True
            .Text = "Repeat Mode"
            .Font = New Font("Arial", fontSize12, FontStyle.Bold)
            .BackColor = Color.Lime
            ' Centred along the bottom of the client area, using the label's auto size at this
            ' moment.
            .Location = New Point(CInt(ClientSize.Width / 2 - .Width / 2), ClientSize.Height - .Height)
            .Visible = False
        End With

        For i = 0 To UBound(myFrame)
            ' create form
            myFrame(i) = New MyFrameBox
            Me.Controls.Add(myFrame(i))
        Next

        ' Frame 0 sits under the repeat check box. It is 330 wide with the continuous-on column or
        ' 230 without it, so frames 1 and 2 shift left to match.
        With myFrame(0)
            .Location = New Point(10, repeatCheckBox.Bottom + 10)
            If INCLUDE_INJECTOR_CONT_ON = False Then
                .Size = New Point(230, 390)
            Else
                .Size = New Point(330, 390)
            End If
        End With
        With myFrame(1)
            ' Frames 1 and 2 are laid out in a row, each 10 pixels to the right of the one before.
            .Location = New Point(myFrame(0).Left + myFrame(0).Width + 10, 10)
            .Size = New Point(230, 425)
        End With
        With myFrame(2)
            .Location = New Point(myFrame(1).Left + myFrame(1).Width + 10, 10)
            .Size = New Point(230, 530)
        End With

        onTimeLabel = New Label
        myFrame(2).Controls.Add(onTimeLabel)
        With onTimeLabel
            .Font = New Font("Arial", fontSize8, FontStyle.Regular)
            .Text = "On Time (seconds)"
            .Location = New Point(10, 20)
        End With

        ' Items 1 to 10 are seconds. fireDigital turns SelectedIndex into the on time, so index 0
        ' means 1 second.
        onTimeCombo = New MyComboBox
        myFrame(2).Controls.Add(onTimeCombo)
        With onTimeCombo
            .Font = New Font("Arial", fontSize8, FontStyle.Regular)
            .Width = myFrame(2).Width - 20
            .MyFormatFlag = TextFormatFlags.HorizontalCenter
            .Items.Clear()
            For i = 0 To 9
                .Items.Add(i + 1)
            Next
            .Location = New Point(10, onTimeLabel.Bottom + 2)
        End With
        ' Defaults to 1 second.
        onTimeCombo.SelectedIndex = 0


        myFrame(0).Text = "Injectors"
        myFrame(1).Text = "Coils"
        myFrame(2).Text = "Digital Outputs"

        For j = 0 To UBound(injectorButton)
            ' add injector buttons and text
            injectorButton(j) = New Button
            With injectorButton(j)
                .Font = New Font("Arial", fontSize8, FontStyle.Regular)
                .Text = "Fire #" & j + 1
                .TextAlign = ContentAlignment.MiddleCenter
                ' Tag carries the 0-based channel, which injectorButtonClick reads and passes to
                ' fireInjector.
                .Location = New Point(10, 25 + YStart * j)
                .Width = 100
                .Height = 40
                .Tag = j
                .BackColor = myButtonColor
            End With
            myFrame(0).Controls.Add(injectorButton(j))
            AddHandler injectorButton(j).Click, AddressOf injectorButtonClick
        Next

        For j = 0 To UBound(disableInjectorButton)
            ' add injector buttons and text
            disableInjectorButton(j) = New Button
            With disableInjectorButton(j)
                .Font = New Font("Arial", fontSize8, FontStyle.Regular)
                .Text = "Disable #" & j + 1
                .TextAlign = ContentAlignment.MiddleCenter
                ' The disable button sits beside its fire button on the same row.
                .Location = New Point(120, 25 + YStart * j)
                .Width = 100
                .Height = 40
                .Tag = j
                .BackColor = myButtonColor
            End With
            myFrame(0).Controls.Add(disableInjectorButton(j))
            AddHandler disableInjectorButton(j).Click, AddressOf disableInjectorButtonClick
        Next
        For j = 0 To UBound(injectorCheckBox)
            ' add fixed timing check
            injectorCheckBox(j) = New CheckBox
            myFrame(0).Controls.Add(injectorCheckBox(j))
            With injectorCheckBox(j)
                .Font = New Font("Arial", fontSize8, FontStyle.Regular)
                .Text = "Turn on" & vbCrLf & "continuously"
                .AutoSize = True
                ' Placed to the right of the disable button in the same row. It is hidden, not
                ' left out, when the column is excluded, so the array is always filled.
                .Location = New Point(disableInjectorButton(j).Right + 10, 25 + YStart * j)
                .Tag = j
            End With
            ' Checking this opens a per-injector dialog instead of driving the output directly.
            AddHandler injectorCheckBox(j).CheckedChanged, AddressOf injectorCheckBoxCheckedChanged
            If INCLUDE_INJECTOR_CONT_ON = False Then
                injectorCheckBox(j).Visible = False
            End If
        Next

        myLabel = New Label
        Me.Controls.Add(myLabel)
        With myLabel
            ' Placed under the injector frame, below its last row.
            .Location = New Point(myFrame(0).Left + 10, myFrame(0).Bottom + 8)
            .AutoSize = True
            .Text = "Yellow button means that the output is locked out due to overcurrent" & vbCrLf & _
                "Reduce the amount of current in the circuit." & vbCrLf & _
                "Clear the error in:" & vbCrLf & _
                "Diagnostics" & vbCrLf & _
                "- System Status"

            .Font = New Font("Arial", fontSize8, FontStyle.Regular)
        End With

        repeatCheckBox.AutoSize = False
        repeatCheckBox.Width = 200
        repeatCheckBox.Text = "Repeat Mode (once a second)"

        ' Sits at the top of the coil frame, which is why the coil rows start at y 60 rather than
        ' 25.
        fixedCheckBox = New CheckBox
        myFrame(1).Controls.Add(fixedCheckBox)
        With fixedCheckBox
            .AutoSize = True
            .Font = New Font("Arial", fontSize8, FontStyle.Regular)
            .Text = "Enable fixed ignition" & vbCrLf & "angle (DBTDC)"
            .Checked = False
            .Location = New Point(10, 15)
        End With
        AddHandler fixedCheckBox.CheckedChanged, AddressOf fixedCheckBoxCheckChanged

        ' Angle entry for fixed ignition timing, limited to -20 to 100 and shown with one decimal
        ' place. The value is sent only when the box loses focus.
        fixedText = New MyTextBox
        myFrame(1).Controls.Add(fixedText)
        With fixedText
            .Font = New Font("Arial", fontSize8, FontStyle.Regular)
            .Width = 75
            .Location = New Point(fixedCheckBox.Right + 10, fixedCheckBox.Top + 5)
            .Text = "0.0"
            .myFormat = "F1"
            .myMaxValue = 100
            .myMinValue = -20
            .TextAlign = HorizontalAlignment.Center
        End With
        ' LostFocus is the only commit point. Text typed here has no effect until focus moves on.
        AddHandler fixedText.LostFocus, AddressOf fixedTextLostFocus

        For j = 0 To UBound(coilButton)
            ' add coil buttons and text
            coilButton(j) = New Button
            With coilButton(j)
                .Text = "Fire #" & j + 1
                .Font = New Font("Arial", fontSize8, FontStyle.Regular)
                .TextAlign = ContentAlignment.MiddleCenter
                ' Rows start at 60, leaving room for the fixed-angle controls above them.
                .Location = New Point(10, 60 + YStart * j)
                .Width = 100
                .Height = 40
                .Tag = j
                .BackColor = myButtonColor
            End With
            myFrame(1).Controls.Add(coilButton(j))
            AddHandler coilButton(j).Click, AddressOf coilButtonClick
        Next

        For j = 0 To UBound(disableCoilButton)
            ' add coil buttons and text
            disableCoilButton(j) = New Button
            With disableCoilButton(j)
                .Text = "Disable #" & j + 1
                .Font = New Font("Arial", fontSize8, FontStyle.Regular)
                .TextAlign = ContentAlignment.MiddleCenter
                ' Aligned to its fire button's row.
                .Location = New Point(120, coilButton(j).Top)
                .Width = 100
                .Height = 40
                .Tag = j
                .BackColor = myButtonColor
            End With
            myFrame(1).Controls.Add(disableCoilButton(j))
            AddHandler disableCoilButton(j).Click, AddressOf disableCoilButtonClick
        Next

        ' Coils 5 to 8 (indexes 4 to 7) pair with digital outputs 6 to 9. A coil stays usable on
        ' hardware id 5, or when its paired output is configured as a smart coil. setEnable, run
        ' at the end of this method, sets Visible and Enabled again from its own count.
        For j = 4 To 7
            If frmGlobal.hardwareId = 5 _
            Or frmGlobal.engineData.digitalOutputType(j + 2) = DIGITAL_OUTPUT_TYPE_SMART_COIL Then
                ' smart coil
                coilButton(j).Visible = True
                disableCoilButton(j).Visible = True
            Else
                ' Disabled here, and setEnable then also hides them if they fall outside its coil
                ' count.
                coilButton(j).Enabled = False
                disableCoilButton(j).Enabled = False
            End If
        Next
        ' Button count comes from the configured digital-output table, not from the control
        ' arrays.
        For j = 0 To UBound(frmGlobal.engineData.digitalOutputType)
            ' add digital output buttons
            digitalOutputbutton(j) = New Button
            With digitalOutputbutton(j)
                .Font = New Font("Arial", fontSize8, FontStyle.Regular)
                ' Label shows the channel number and the configured output name. updateForm
                ' rebuilds the same text when names change.
                .Text = "Fire #" & j + 1 & vbCrLf & "(" & Trim(frmGlobal.engineData.digitalOutputName(j).nameString) & ")"
                .TextAlign = ContentAlignment.MiddleCenter
                ' Rows start below the on-time combo.
                .Location = New Point(10, onTimeCombo.Bottom + 10 + YStart * j)
                .Width = 100
                .Height = 40
                .Tag = j
                .BackColor = myButtonColor
            End With
            myFrame(2).Controls.Add(digitalOutputbutton(j))
            AddHandler digitalOutputbutton(j).Click, AddressOf digitalOutputButtonClick

        Next

        For j = 0 To UBound(digitalOutputCheck)
            ' add digital output check
            digitalOutputCheck(j) = New CheckBox
            myFrame(2).Controls.Add(digitalOutputCheck(j))
            With digitalOutputCheck(j)
                .Tag = j
                .AutoSize = True
                .Font = New Font("Arial", fontSize8, FontStyle.Regular)
                .Text = "Turn on" & vbCrLf & "continuously"
                ' Every check is placed using digitalOutputbutton(0).Right, so they line up in one
                ' column.
                .Location = New Point(digitalOutputbutton(0).Right + 10, onTimeCombo.Bottom + 10 + YStart * j)
            End With
            ' Any change, checking or unchecking, sends a write through fireDigital.
            AddHandler digitalOutputCheck(j).CheckedChanged, AddressOf digitalOutputCheckedChanged

        Next

        ' re examine all buttons
        setEnable()
        ' Runs while setupFlag is still True, so unchecking the repeat box here does not re-enter
        ' its handler.
        resetRepeatMode()

    End Sub
    ''' <summary>
    ''' Pulses one coil. It clears every fire word, sets bit 2^index in the coil word, writes, and
    ''' starts Timer1 for a 500 ms window. Timer1's tick then runs turnAllOff, which checks status
    ''' and may start the next repeat.
    ''' </summary>
    Private Sub fireCoil(ByVal index As Integer)
        repeatTask = EVENT_TYPE_FIRE_COIL
        repeatChannel = index
        ' Stops any pending repeat during the pulse. turnAllOff restarts it through
        ' updateRepeatTask, so a repeating coil cycles every 500 + 1000 = 1500 ms.
        Timer2.Enabled = False

        coilButton(index).BackColor = Color.Lime

        ' All four fire words are cleared, so only the one bit set next is active in the write.
        frmGlobal.diagnosticFireCoil = 0
        frmGlobal.diagnosticFireInjector = 0
        frmGlobal.diagnosticFireDigital1 = 0
        frmGlobal.diagnosticFireDigital2 = 0


        ' One bit per coil. For example, index 3 gives 8.
        frmGlobal.diagnosticFireCoil = 2 ^ index
        frmEthernet.WriteDiagnosticOutputs()

        ' setup timmer for "on" duration
        Timer1.Interval = 500
        ' Timer1 is one-shot: turnAllOff disables it on its first tick.
        Timer1.Enabled = True
        ' eventChannel is 1-based here for the overcurrent message. eventBitMask is the fire bit,
        ' which turnAllOff tests against p2CoilStatus.
        eventType = EVENT_TYPE_FIRE_COIL
        eventChannel = index + 1
        eventBitMask = frmGlobal.diagnosticFireCoil

    End Sub

    ''' <summary>
    ''' The Tag index is held in a String and converted implicitly when compared with the Integer
    ''' save index and passed to fireCoil.
    ''' </summary>
    Private Sub coilButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim index As String = CType(sender, Button).Tag

        ' The first click after repeat is enabled starts repeating. After that, clicking the same
        ' coil again stops it, and clicking a different coil switches the repeat to that coil.
        If repeatModeRunningFlag = False And repeatModeEnableFlag = True Then
            ' turn on repeat mode
            repeatModeRunningFlag = True
        Else
            ' coilSaveIndex still holds the previous click, because it is only updated after
            ' fireCoil.
            If coilSaveIndex = index Then
                ' turn off repeat mode
                repeatModeRunningFlag = False
            End If
        End If

        fireCoil(index)
        coilSaveIndex = index
        ' Clears the other kinds, so a later click on injector or output N is not mistaken for
        ' this coil.
        doSaveIndex = -1
        injectorSaveIndex = -1


    End Sub

    ''' <summary>
    ''' Same sequence as fireCoil, but it also folds the held digital outputs into the write through
    ''' computeAlwaysOnOutputs.
    ''' </summary>
    Private Sub fireInjector(ByVal index As Integer)
        repeatTask = EVENT_TYPE_OPEN_INJECTOR
        repeatChannel = index
        Timer2.Enabled = False

        injectorButton(index).BackColor = Color.Lime


        frmGlobal.diagnosticFireCoil = 0
        frmGlobal.diagnosticFireInjector = 0
        frmGlobal.diagnosticFireDigital1 = 0
        frmGlobal.diagnosticFireDigital2 = 0

        ' always on outputs
        computeAlwaysOnOutputs()


        ' Set after computeAlwaysOnOutputs, and the write below carries both the injector bit and
        ' the digital overrides.
        frmGlobal.diagnosticFireInjector = 2 ^ index
        frmEthernet.WriteDiagnosticOutputs()

        ' setup timmer for "on" duration
        Timer1.Interval = 500
        ' As with coils, the window is 500 ms, and Timer2 is restarted only from turnAllOff.
        Timer1.Enabled = True
        ' eventBitMask is tested against p2InjectorStatus in turnAllOff.
        eventType = EVENT_TYPE_OPEN_INJECTOR
        eventChannel = index + 1
        eventBitMask = frmGlobal.diagnosticFireInjector
    End Sub
    Private Sub injectorButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim index As String = CType(sender, Button).Tag

        ' Same repeat start, stop and switch rules as coilButtonClick, keyed on injectorSaveIndex.
        If repeatModeRunningFlag = False And repeatModeEnableFlag = True Then
            ' turn on repeat mode
            repeatModeRunningFlag = True
        Else
            If injectorSaveIndex = index Then
                ' turn off repeat mode
                repeatModeRunningFlag = False
            End If
        End If
        fireInjector(index)
        injectorSaveIndex = index
        coilSaveIndex = -1
        doSaveIndex = -1


    End Sub

    ''' <summary>
    ''' Pulses digital output index, or with overrideFlag does a 10-unit write whose real purpose is
    ''' to send the recomputed continuous-on overrides. Channels 0 to 7 fire bits in word 1, and
    ''' channels 8 and 9 fire bits in word 2.
    ''' </summary>
    Private Sub fireDigital(ByVal index As Integer, Optional ByVal overrideFlag As Boolean = False)
        Dim oldColor As Color
        repeatTask = EVENT_TYPE_FIRE_DIGITAL
        repeatChannel = index

        frmGlobal.diagnosticFireCoil = 0
        frmGlobal.diagnosticFireInjector = 0

        frmGlobal.diagnosticFireDigital1 = 0
        frmGlobal.diagnosticFireDigital2 = 0

        ' For channels 0 to 7, the fire bit and the status bit are both 2^index.
        If index < 8 Then

            frmGlobal.diagnosticFireDigital1 = 2 ^ index
            eventType = EVENT_TYPE_FIRE_DIGITAL
            eventChannel = index
            eventBitMask = frmGlobal.diagnosticFireDigital1

        Else

            ' For channels 8 and 9, the fire bit (1 for 8, 2 for 9) differs from the status bit
            ' turnAllOff tests (&H20 for 8, &H10 for 9).
            frmGlobal.diagnosticFireDigital2 = 2 ^ (index - 8)
            eventType = EVENT_TYPE_FIRE_DIGITAL
            eventChannel = index
            ' eventChannel stays 0-based for digital outputs, because turnAllOff uses it to index
            ' digitalOutputCheck.
            If index = 8 Then
                eventBitMask = &H20
            End If
            If index = 9 Then
                eventBitMask = &H10
            End If

        End If

        ' Recomputes the held outputs so the write carries them alongside this pulse.
        computeAlwaysOnOutputs()

        oldColor = digitalOutputbutton(index).BackColor
        digitalOutputbutton(index).BackColor = Color.Lime

        ' The wait cursor stays until turnAllOff or frmFormClosing resets it.
        frmMain.Cursor = Cursors.WaitCursor

        If overrideFlag = True Then
            ' Override writes use a short fixed on time and a 1 ms Timer1, so turnAllOff follows
            ' almost at once.
            frmGlobal.diagnosticDigitalOutputOnTime = 10
        Else
            ' Combo index 0 to 9 maps to 100 to 1000. Timer1 below uses the value times 10, so
            ' index 1 gives 200 and a 2000 ms window.
            frmGlobal.diagnosticDigitalOutputOnTime = 100 + onTimeCombo.SelectedIndex * 100
        End If

        frmEthernet.WriteDiagnosticOutputs()
        ' setup timmer for "on" duration

        If overrideFlag = True Then
            ' 1 ms is the smallest interval, so status is rechecked right after the override
            ' write.
            Timer1.Interval = 1
        Else
            Timer1.Interval = frmGlobal.diagnosticDigitalOutputOnTime * 10
        End If
        Timer1.Enabled = True

        ' Unlike fireCoil and fireInjector, this starts Timer2 at the pulse start. A Timer2_Tick
        ' call disables it again right after this returns, so repeats then wait for turnAllOff.
        updateRepeatTask()

    End Sub
    ''' <summary>
    ''' Rebuilds both override words from scratch out of the continuous-on checks. Held buttons are
    ''' marked Lime and disabled. For example, checks 0 and 3 give override word 1 = 1 + 8 = 9.
    ''' </summary>
    Private Sub computeAlwaysOnOutputs()
        Dim result1 As Byte
        Dim i As Integer, oldColor As Color

        ' Reset first, so an unchecked channel drops out instead of keeping its old bit.
        frmGlobal.diagnosticFireDigital1Override = 0
        frmGlobal.diagnosticFireDigital2Override = 0
        For i = 0 To 7
            result1 = 2 ^ i
            ' Channels 0 to 7 add 2^i to word 1. 2^7 = 128 still fits in the Byte result1.
            If digitalOutputCheck(i).Checked = True Then
                ' always on this channel
                frmGlobal.diagnosticFireDigital1Override = frmGlobal.diagnosticFireDigital1Override + result1

                oldColor = digitalOutputbutton(i).BackColor
                digitalOutputbutton(i).BackColor = Color.Lime

                ' A held channel cannot also be pulsed. setEnable keeps it disabled while its
                ' check stays set.
                digitalOutputbutton(i).Enabled = False
            End If

        Next

        ' Channels 8 and 9 hold through the same bits that are tested in status (&H20 and &H10),
        ' not the bits fireDigital fires with.
        If digitalOutputCheck(8).Checked = True Then
            ' always on this channel
            frmGlobal.diagnosticFireDigital2Override = frmGlobal.diagnosticFireDigital2Override + &H20

            oldColor = digitalOutputbutton(8).BackColor
            digitalOutputbutton(8).BackColor = Color.Lime

            digitalOutputbutton(8).Enabled = False
        End If
        If digitalOutputCheck(9).Checked = True Then
            ' always on this channel
            frmGlobal.diagnosticFireDigital2Override = frmGlobal.diagnosticFireDigital2Override + &H10

            oldColor = digitalOutputbutton(9).BackColor
            digitalOutputbutton(9).BackColor = Color.Lime

            digitalOutputbutton(9).Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Same repeat start, stop and switch rules as coilButtonClick, keyed on doSaveIndex.
    ''' </summary>
    Private Sub digitalOutputButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim index As String = CType(sender, Button).Tag

        If repeatModeRunningFlag = False And repeatModeEnableFlag = True Then
            ' turn on repeat mode
            repeatModeRunningFlag = True
        Else
            If doSaveIndex = index Then
                ' turn off repeat mode
                repeatModeRunningFlag = False
            End If
        End If
        fireDigital(index)
        doSaveIndex = index
        injectorSaveIndex = -1
        coilSaveIndex = -1


    End Sub

    ''' <summary>
    ''' Not gated by setupFlag. Any programmatic Checked change, including those in ResetDisables
    ''' and turnAllOff, sends a write through fireDigital in override mode.
    ''' </summary>
    Private Sub digitalOutputCheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim index As String = CType(sender, CheckBox).Tag
        eventType = EVENT_TYPE_FIRE_DIGITAL
        fireDigital(index, True)
    End Sub
    ''' <summary>
    ''' Runs once per pulse from Timer1. It restores colours, rereads status, re-gates the controls,
    ''' reports an overcurrent on the event just fired, then schedules the next repeat if one is
    ''' active.
    ''' </summary>
    Public Sub turnAllOff()
        Dim j As Integer
        Dim errorMsg As String

        frmMain.Cursor = Windows.Forms.Cursors.Default
        Timer1.Enabled = False


        For j = 0 To UBound(digitalOutputbutton)
            ' turn back to original color
            If digitalOutputCheck(j).Checked = False Then
                ' Held channels keep their Lime colour. Everything else goes back to idle.
                digitalOutputbutton(j).BackColor = myButtonColor
            End If
        Next
        For j = 0 To UBound(coilButton)
            coilButton(j).BackColor = myButtonColor
        Next
        For j = 0 To UBound(injectorButton)
            injectorButton(j).BackColor = myButtonColor
        Next
        ' Called before setEnable and before the status tests below, which read
        ' frmGlobal.realTimeData.
        frmEthernet.ReadRealTimeData()
        ' Timer1 is already off here, so the branch in setEnable that calls turnAllOff again is
        ' not reached from this call.
        setEnable()

        errorMsg = ""

        ' eventType still holds the last fire, so this checks only the output just pulsed.
        Select Case eventType
            Case EVENT_TYPE_NONE

            Case EVENT_TYPE_FIRE_COIL
                ' For coils and injectors, a set status bit means overcurrent.
                If (frmGlobal.realTimeData.p2CoilStatus And eventBitMask) <> 0 Then
                    errorMsg = "Coil " & eventChannel & " Over Current" _
                    & vbCrLf & "Please fix it!" & vbCrLf & "Clear it in Diagnostics/System Status."
                End If

            Case EVENT_TYPE_OPEN_INJECTOR
                ' Same rule for injectors: any set bit in the fired mask means a lockout.
                If (frmGlobal.realTimeData.p2InjectorStatus And eventBitMask) <> 0 Then
                    errorMsg = "Injector " & eventChannel & " Over Current" _
                    & vbCrLf & "Please fix it!" & vbCrLf & "Clear it in Diagnostics/System Status."
                End If

            Case EVENT_TYPE_FIRE_DIGITAL
                ' For digital outputs the test is reversed: a cleared enable bit means
                ' overcurrent. For example, channel 3 gives mask 8, and digitalOutputEnable1 =
                ' &HF7 makes the AND 0.
                If eventChannel < 8 Then
                    If (frmGlobal.realTimeData.digitalOutputEnable1 And eventBitMask) = 0 Then
                        ' error
                        digitalOutputCheck(eventChannel).Checked = False
                        ' Clearing the check raises digitalOutputCheckedChanged, which sends a
                        ' write without this channel's override. The check is then disabled.
                        digitalOutputCheck(eventChannel).Enabled = False
                        ' Only the multi-processor message includes the channel number.
                        If frmGlobal.singleProcessorFlag = False Then
                            ' multiprocess
                            errorMsg = "Digital Output " & eventChannel + 1 & " Over Current" _
                            & vbCrLf & "Please fix it!" & vbCrLf & "Clear it in Diagnostics/System Status."

                        Else
                            ' singleprocess
                            errorMsg = "Digital Output Over Current" _
                            & vbCrLf & "Please fix it!" & vbCrLf & "Clear it in Diagnostics/System Status."

                        End If
                    End If
                Else
                    ' Channels 8 and 9 use word 2 with the &H20 and &H10 masks that fireDigital
                    ' set.
                    If (frmGlobal.realTimeData.digitalOutputEnable2 And eventBitMask) = 0 Then
                        ' error
                        digitalOutputCheck(eventChannel).Checked = False
                        digitalOutputCheck(eventChannel).Enabled = False
                        If frmGlobal.singleProcessorFlag = False Then
                            ' multiprocess
                            errorMsg = "Digital Output " & eventChannel + 1 & " Over Current" _
                            & vbCrLf & "Please fix it!" & vbCrLf & "Clear it in Diagnostics/System Status."

                        Else
                            ' singleprocess
                            errorMsg = "Digital Output Over Current" _
                            & vbCrLf & "Please fix it!" & vbCrLf & "Clear it in Diagnostics/System Status."

                        End If
                    End If
                End If


            ' An unknown event type is reported with a bare message.
            Case Else
                errorMsg = "Unknown"

        End Select
        ' An empty message means no fault, and nothing is shown.
        If errorMsg <> "" Then
            frmMain.myMsgBox(errorMsg, myMsgBoxType.Critical)
        End If


        ' Restarts Timer2 for the next repeat only while both repeat flags are set.
        updateRepeatTask()

    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick


        turnAllOff()

    End Sub
    Private Sub updateRepeatTask()

        ' Both flags are required: enabled alone waits for a click, and running alone cannot
        ' happen because resetRepeatMode clears both.
        If repeatModeEnableFlag = True And repeatModeRunningFlag = True Then
            ' enable repeat mode
            Timer2.Enabled = True
        Else
            Timer2.Enabled = False
        End If

    End Sub
    Private Sub resetRepeatMode()

        ' disable repeat mode
        Timer2.Enabled = False

        ' With repeatTask set to NONE, a stray Timer2 tick does nothing.
        repeatTask = EVENT_TYPE_NONE
        repeatModeEnableFlag = False
        repeatModeRunningFlag = False
        ' This raises repeatCheckBoxCheckChanged only if the box was checked. The nested
        ' resetRepeatMode call then sees it already unchecked and raises nothing more, so there is
        ' no loop.
        repeatCheckBox.Checked = False

        ' -1 matches no Tag, so the next click starts fresh.
        doSaveIndex = -1
        injectorSaveIndex = -1
        coilSaveIndex = -1

    End Sub
    Private Sub repeatCheckBoxCheckChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Handled only after setup. Unchecking also ends a running repeat right away.
        If setupFlag = False Then
            ' check to see if we are turning on repeated mode
            repeatModeEnableFlag = repeatCheckBox.Checked
            If repeatModeEnableFlag = False Then
                resetRepeatMode()
            End If

        End If
    End Sub

    ''' <summary>
    ''' Re-gates every control from engine speed, overcurrent status, output types and disable
    ''' masks. Coil and digital states go into myButtonStruct arrays first and are applied in one
    ''' pass. While stopped, it also clears the disable masks.
    ''' </summary>
    Public Sub setEnable()
        Dim myButton(7) As myButtonStruct
        Dim myDOButton(9) As myButtonStruct
        Dim result As Byte
        Dim i As Integer, upperBound As Integer, EngineRunningFlag As Boolean
        Dim j As Integer
        Dim disableMaskCleared As Boolean
        Me.SuspendLayout()

        ' Above 10 rpm the engine is treated as running. Fire buttons then lock, disable buttons
        ' unlock, and repeat mode is forced off.
        If realTimeData.rpm.cal > 10 Then
            EngineRunningFlag = True
            Timer2.Enabled = False
            repeatCheckBox.Checked = False
            repeatCheckBox.Enabled = False
        Else
            EngineRunningFlag = False
            repeatCheckBox.Enabled = True
        End If
        For i = 0 To UBound(injectorButton)
            result = 2 ^ i
            ' A set injector status bit locks out all three controls for that channel and shows
            ' Yellow.
            If (frmGlobal.realTimeData.p2InjectorStatus And result) <> 0 Then
                injectorButton(i).BackColor = Color.Yellow
                injectorButton(i).Enabled = False
                disableInjectorButton(i).Enabled = False
                disableInjectorButton(i).BackColor = myButtonColor
                injectorCheckBox(i).Enabled = False
            Else
                ' Firing and holding are allowed only while stopped, and disabling only while
                ' running.
                injectorButton(i).BackColor = myButtonColor
                injectorButton(i).Enabled = Not EngineRunningFlag
                disableInjectorButton(i).Enabled = EngineRunningFlag
                injectorCheckBox(i).Enabled = Not EngineRunningFlag
            End If
            ' Text and colour follow the disable mask, so a disabled channel reads "Enable" on a
            ' Red button.
            If (frmGlobal.diagnosticDisableInjector And result) <> 0 Then
                disableInjectorButton(i).Text = "Enable #" & i + 1
                disableInjectorButton(i).BackColor = Color.Red
            Else
                disableInjectorButton(i).Text = "Disable #" & i + 1
                disableInjectorButton(i).BackColor = myButtonColor
            End If
        Next

        ' Every coil starts unavailable, and only those up to upperBound below are made available.
        For i = 0 To UBound(myButton)
            myButton(i).flag1 = False
            myButton(i).isAvalible = False
        Next

        For i = 0 To UBound(myDOButton)
            myDOButton(i).flag1 = False
            ' Outputs configured as table PWM cannot be fired or held here.
            If frmGlobal.engineData.digitalOutputType(i) = DIGITAL_OUTPUT_TYPE_TABLE_PWM Then
                ' led lamp dim
                myDOButton(i).isAvalible = False
            Else
                myDOButton(i).isAvalible = True
            End If
        Next
        ' Hardware id 5 gives all eight coils. Otherwise there are four, plus one for each
        ' smart-coil output among 6 to 9, and each such output is taken away from the digital
        ' list. For example, if outputs 6 and 8 are smart coils, upperBound is 5, coils 1 to 6
        ' show, and outputs 7 and 9 are unavailable.
        If frmGlobal.hardwareId = 5 Then
            upperBound = 7
        Else
            ' determine number of avaliable coils
            upperBound = 3
            For j = 6 To 9
                If frmGlobal.engineData.digitalOutputType(j) = DIGITAL_OUTPUT_TYPE_SMART_COIL Then
                    upperBound = upperBound + 1
                    myDOButton(j).isAvalible = False
                End If
            Next
        End If


        For i = 0 To upperBound
            myButton(i).isAvalible = True
            result = 2 ^ i
            ' An overcurrent coil shows Yellow, with both buttons disabled and the text reset to
            ' "Disable".
            If (frmGlobal.realTimeData.p2CoilStatus And result) <> 0 Then
                myButton(i).BackColor1 = Color.Yellow
                myButton(i).flag1 = False
                myButton(i).flag2 = False
                myButton(i).text = "Disable #" & i + 1
            Else
                myButton(i).BackColor1 = myButtonColor
                myButton(i).flag1 = Not EngineRunningFlag
                myButton(i).flag2 = EngineRunningFlag
                ' On single-processor setups the disable bit is offset by two, matching
                ' disableCoilButtonClick. For example, coil 0 tests mask 4.
                If frmGlobal.singleProcessorFlag = True Then
                    result = 2 ^ (i + 2)
                End If
                If (frmGlobal.diagnosticDisableCoil And result) <> 0 Then
                    myButton(i).text = "Enable #" & i + 1
                    myButton(i).BackColor2 = Color.Red
                Else
                    myButton(i).text = "Disable #" & i + 1
                    myButton(i).BackColor2 = myButtonColor
                End If
            End If      ' check to see if coil is over current


        Next

        ' Coils beyond upperBound end up hidden and disabled, because isAvalible stayed False for
        ' them.
        For i = 0 To UBound(coilButton)
            With coilButton(i)
                .Enabled = myButton(i).flag1 And myButton(i).isAvalible
                .BackColor = myButton(i).BackColor1
                .Visible = myButton(i).isAvalible
            End With
            With disableCoilButton(i)
                .Enabled = myButton(i).flag2 And myButton(i).isAvalible
                .BackColor = myButton(i).BackColor2
                .Text = myButton(i).text
                .Visible = myButton(i).isAvalible
            End With

        Next

        For i = 0 To UBound(digitalOutputbutton)
            If i < 8 Then
                result = 2 ^ i

                ' A cleared enable bit is an overcurrent lockout. The button shows Yellow, and a
                ' hold on channels 0 to 7 is released.
                If (frmGlobal.realTimeData.digitalOutputEnable1 And result) = 0 Then
                    ' error
                    digitalOutputbutton(i).BackColor = Color.Yellow
                    myDOButton(i).flag1 = False
                    myDOButton(i).flag2 = False
                    If digitalOutputCheck(i).Checked = True Then
                        digitalOutputCheck(i).Checked = False
                    End If

                    ' Ends a running pulse early. Since turnAllOff clears Timer1 first, this runs
                    ' only when setEnable is called from elsewhere.
                    If Timer1.Enabled = True Then
                        Timer1.Enabled = False
                        turnAllOff()
                    End If
                Else
                    ' A held channel keeps its check enabled so it can be released, but its fire
                    ' button stays disabled.
                    If digitalOutputCheck(i).Checked = False Then
                        myDOButton(i).flag1 = True
                        myDOButton(i).flag2 = True
                    Else
                        myDOButton(i).flag1 = False
                        myDOButton(i).flag2 = True
                    End If
                End If
            Else
                ' Channels 8 and 9 test word 2 at &H20 and &H10. In their lockout branch the check
                ' is disabled but not cleared.
                If i = 8 Then
                    result = &H20
                End If
                If i = 9 Then
                    result = &H10
                End If
                If (frmGlobal.realTimeData.digitalOutputEnable2 And result) = 0 Then
                    ' error
                    digitalOutputbutton(i).BackColor = Color.Yellow
                    myDOButton(i).flag1 = False
                    myDOButton(i).flag2 = False
                Else
                    If digitalOutputCheck(i).Checked = False Then
                        myDOButton(i).flag1 = True
                        myDOButton(i).flag2 = True
                    Else
                        myDOButton(i).flag1 = False
                        myDOButton(i).flag2 = True
                    End If
                End If
            End If

        Next

        ' Availability from output type and coil use overrides the status-based flags.
        For i = 0 To UBound(digitalOutputbutton)
            With digitalOutputbutton(i)
                .Enabled = myDOButton(i).flag1 And myDOButton(i).isAvalible
            End With
            With digitalOutputCheck(i)
                .Enabled = myDOButton(i).flag2 And myDOButton(i).isAvalible
            End With
        Next


        ' Disable masks are cleared whenever the engine is stopped. Since the disable buttons are
        ' enabled only while running, a disable never outlasts a stop.
        If EngineRunningFlag = False Then
            ' engine not running let set disable nearby
            disableMaskCleared = False
            If frmGlobal.diagnosticDisableCoil <> 0 Then
                frmGlobal.diagnosticDisableCoil = 0
                disableMaskCleared = True
            End If
            If frmGlobal.diagnosticDisableInjector <> 0 Then
                frmGlobal.diagnosticDisableInjector = 0
                disableMaskCleared = True
            End If

        End If


        ' Fire words are zeroed first, so this write only removes the disables.
        If disableMaskCleared = True Then
            frmGlobal.diagnosticFireCoil = 0
            frmGlobal.diagnosticFireInjector = 0
            frmGlobal.diagnosticFireDigital1 = 0
            frmGlobal.diagnosticFireDigital2 = 0
            frmEthernet.WriteDiagnosticOutputs()
        End If
        ' Pairs with SuspendLayout above, so the many property changes are laid out once.
        Me.ResumeLayout()
    End Sub
    ''' <summary>
    ''' Applies the same rpm and status gating straight to the controls, without the struct arrays.
    ''' The smart-coil outputs among 6 to 9 are enabled or disabled directly, and coils past
    ''' upperBound are disabled rather than hidden.
    ''' </summary>
    Public Sub setEnableOld()
        Dim result As Byte
        Dim i As Integer, upperBound As Integer, EngineRunningFlag As Boolean
        Dim j As Integer
        Dim disableMaskCleared As Boolean
        Me.SuspendLayout()

        If realTimeData.rpm.cal > 10 Then
            EngineRunningFlag = True
            Timer2.Enabled = False
            repeatCheckBox.Checked = False
            repeatCheckBox.Enabled = False
        Else
            EngineRunningFlag = False
            repeatCheckBox.Enabled = True
        End If
        For i = 0 To UBound(injectorButton)
            result = 2 ^ i
            If (frmGlobal.realTimeData.p2InjectorStatus And result) <> 0 Then
                injectorButton(i).BackColor = Color.Yellow
                injectorButton(i).Enabled = False
                disableInjectorButton(i).Enabled = False
            Else
                injectorButton(i).BackColor = myButtonColor
                injectorButton(i).Enabled = Not EngineRunningFlag
                disableInjectorButton(i).Enabled = EngineRunningFlag
            End If
        Next


        If frmGlobal.hardwareId = 5 Then
            upperBound = 7
        Else
            'determine number of avaliable coils
            upperBound = 3
            ' Here a digital output that serves as a coil is disabled, and any other output in 6
            ' to 9 is enabled.
            For j = 6 To 9
                If frmGlobal.engineData.digitalOutputType(j) = DIGITAL_OUTPUT_TYPE_SMART_COIL Then
                    upperBound = upperBound + 1
                    digitalOutputbutton(j).Enabled = False
                    digitalOutputCheck(j).Enabled = False
                Else
                    digitalOutputbutton(j).Enabled = True
                    digitalOutputCheck(j).Enabled = True
                End If
            Next
        End If


        For i = 0 To upperBound
            result = 2 ^ i
            If (frmGlobal.realTimeData.p2CoilStatus And result) <> 0 Then
                coilButton(i).BackColor = Color.Yellow
                coilButton(i).Enabled = False
            Else
                coilButton(i).Enabled = Not EngineRunningFlag
                disableCoilButton(i).Enabled = EngineRunningFlag
            End If
        Next

        ' Coils past the available count are disabled and left visible.
        For i = upperBound + 1 To UBound(coilButton)
            ' turn all other coils off
            coilButton(i).Enabled = False
            disableCoilButton(i).Enabled = False
        Next

        For i = 0 To UBound(disableInjectorButton)
            result = 2 ^ i
            If (frmGlobal.diagnosticDisableInjector And result) <> 0 Then
                disableInjectorButton(i).Text = "Enable #" & i + 1
                disableInjectorButton(i).BackColor = Color.Red
            Else
                disableInjectorButton(i).Text = "Disable #" & i + 1
                disableInjectorButton(i).BackColor = myButtonColor
            End If
        Next
        ' The masks are cleared before the coil text loop below, so the labels show the cleared
        ' state.
        If EngineRunningFlag = False Then
            ' engine not running let set disable nearby
            disableMaskCleared = False
            If frmGlobal.diagnosticDisableCoil <> 0 Then
                frmGlobal.diagnosticDisableCoil = 0
                disableMaskCleared = True
            End If
            If frmGlobal.diagnosticDisableInjector <> 0 Then
                frmGlobal.diagnosticDisableInjector = 0
                disableMaskCleared = True
            End If

        End If
        For i = 0 To UBound(disableCoilButton)
            result = 2 ^ i
            If (frmGlobal.diagnosticDisableCoil And result) <> 0 Then
                disableCoilButton(i).Text = "Enable #" & i + 1
                disableCoilButton(i).BackColor = Color.Red
            Else
                disableCoilButton(i).Text = "Disable #" & i + 1
                disableCoilButton(i).BackColor = myButtonColor
            End If
        Next

        If disableMaskCleared = True Then
            frmEthernet.WriteDiagnosticOutputs()
        End If
    End Sub

    ''' <summary>
    ''' Toggles one injector's disable bit with XOR: index 2 turns mask 0 into 4, and clicking again
    ''' turns it back to 0.
    ''' </summary>
    Private Sub disableInjectorButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim index As String, result As Byte

        index = CType(sender, Button).Tag
        result = 2 ^ index
        ' toggle the correct injector bit
        frmGlobal.diagnosticDisableInjector = frmGlobal.diagnosticDisableInjector Xor result

        ' Fire words are cleared so this write does not repeat the last pulse.
        frmGlobal.diagnosticFireCoil = 0
        ' Fire words are zeroed so this write carries only the new disable mask.
        frmGlobal.diagnosticFireInjector = 0
        frmGlobal.diagnosticFireDigital1 = 0
        frmGlobal.diagnosticFireDigital2 = 0

        frmEthernet.WriteDiagnosticOutputs()

        ' Refreshes the button text and colour. If rpm has fallen to 10 or below, this also clears
        ' the mask just set and writes again.
        setEnable()

    End Sub
    Private Sub disableCoilButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim index As String, result As Byte

        ' Tag gives the 0-based coil.
        index = CType(sender, Button).Tag ' which coil
        ' On single-processor setups coil n toggles bit n+2, so coil 0 toggles 4. setEnable uses
        ' the same offset when labelling.
        If singleProcessorFlag = True Then
            ' offset the index by 2 means the coil comes to enable the 8 lines per processor
            result = 2 ^ (index + 2)
            frmGlobal.diagnosticDisableCoil = frmGlobal.diagnosticDisableCoil Xor result

        Else
            result = 2 ^ (index)
            frmGlobal.diagnosticDisableCoil = frmGlobal.diagnosticDisableCoil Xor result
        End If
        ' Fire words are cleared so this write does not repeat the last pulse.
        frmGlobal.diagnosticFireCoil = 0
        frmGlobal.diagnosticFireInjector = 0
        frmGlobal.diagnosticFireDigital1 = 0
        frmGlobal.diagnosticFireDigital2 = 0

        ' The button text and colour are updated on the next setEnable call.
        frmEthernet.WriteDiagnosticOutputs()

    End Sub


    ''' <summary>
    ''' Refreshes digital button labels after output names change, using the same text and loop
    ''' bound as SetupButtons.
    ''' </summary>
    Public Sub updateForm()
        Dim i As Integer

        For i = 0 To UBound(frmGlobal.engineData.digitalOutputType)
            ' upDate button text
            digitalOutputbutton(i).Text = "Fire #" & i + 1 & vbCrLf & "(" & Trim(frmGlobal.engineData.digitalOutputName(i).nameString) & ")"
        Next

    End Sub

    Private Sub Timer2_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer2.Tick

        ' Fires the same channel again through the same method the original click used.
        Select Case repeatTask

            Case EVENT_TYPE_FIRE_COIL
                fireCoil(repeatChannel)

            Case EVENT_TYPE_OPEN_INJECTOR
                fireInjector(repeatChannel)

            Case EVENT_TYPE_FIRE_DIGITAL
                fireDigital(repeatChannel)


            Case Else
                ' nothing going on
        End Select
        ' Turning Timer2 off after the call also undoes the start inside fireDigital. The next
        ' repeat is scheduled only when turnAllOff calls updateRepeatTask.
        Timer2.Enabled = False

    End Sub

    Private Sub injectorCheckBoxCheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim index As String

        ' Ignored during setup, so the unchecks done in code are not acted on.
        If setupFlag = False Then
            index = CType(sender, CheckBox).Tag

            If injectorCheckBox(index).Checked = True Then
                ' Opens a modal per-injector dialog with the 1-based channel number.
                Dim myForm As New frmOutputDiagnostics1(index + 1)
                myForm.ShowDialog(Me)
                ' Unchecked once the dialog closes. That raises this handler again, but with
                ' Checked False it does nothing.
                injectorCheckBox(index).Checked = False
            End If
        End If
    End Sub


    Private Sub fixedCheckBoxCheckChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

        If setupFlag = False Then
            ' Sends 1 or 0 as the fixed-advance enable, with all fire words cleared so nothing
            ' pulses.
            If fixedCheckBox.Checked = True Then
                frmGlobal.diagnosticFixedAdvanceEnable = 1
            Else
                frmGlobal.diagnosticFixedAdvanceEnable = 0
            End If

            frmGlobal.diagnosticFireCoil = 0
            frmGlobal.diagnosticFireInjector = 0
            frmGlobal.diagnosticFireDigital1 = 0
            frmGlobal.diagnosticFireDigital2 = 0

            frmEthernet.WriteDiagnosticOutputs()
        End If

    End Sub
    Private Sub fixedTextLostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim tempShort As Short
        Dim myTextBox As MyTextBox

        If setupFlag = False Then
            myTextBox = CType(sender, MyTextBox)

            ' The typed angle is converted to ECU units, then converted back to rewrite the box,
            ' so it shows the value actually stored.
            tempShort = frmGlobal.AngleToEcuUnits(System.Convert.ToSingle(myTextBox.SingleValue))

            fixedText.Text = Format(frmGlobal.EcuUnitsToAngle(tempShort), "F1")
            ' Writes only when the stored value changes. A focus change that leaves the value the
            ' same sends nothing.
            If frmGlobal.diagnosticFixedAdvance <> tempShort Then
                frmGlobal.diagnosticFixedAdvance = tempShort

                ' Fire words are cleared so this write carries only the new angle.
                frmGlobal.diagnosticFireCoil = 0
                frmGlobal.diagnosticFireInjector = 0
                frmGlobal.diagnosticFireDigital1 = 0
                frmGlobal.diagnosticFireDigital2 = 0

                frmEthernet.WriteDiagnosticOutputs()
            End If
        End If

    End Sub

End Class
