' Builds and runs a window of ten digital-output panels plus two PWM frequency selectors, created
' entirely in code at construction time. Each panel has a type combo, two numeric textboxes, a
' Setup button, an info label, a unit label and a light-bulb test checkbox, all tied to their
' output by Tag values. User edits are written into engineData, and a write routine is called only
' when a stored value actually changes. setupFlag suppresses handlers until SetupWindow has
' populated the controls, and updateFormFlag suppresses the type-combo handler while code sets its
' selection.
Option Explicit On
Imports System.Windows.Forms

Partial Public Class frmDigitalOutput
    ''' <summary>
    ''' Fixed slot (14) in saveWindow for this form's position and open state, also used as the
    ''' windowWithFocus value.
    ''' </summary>
    Private windowNumber As Integer
    ''' <summary>
    ''' Set while code assigns a combo selection so SelectedIndexChanged returns at once instead of
    ''' treating it as a user choice.
    ''' </summary>
    Private updateFormFlag As Boolean
    ''' <summary>
    ''' True from construction until the end of SetupWindow; handlers that check it ignore events
    ''' raised while controls are first populated.
    ''' </summary>
    Private setupFlag As Boolean

    'Digital Output stuff
    Private Frame(9) As MyFrameBox
    ''' <summary>
    ''' One type selector per output; index matches Frame, pwmButton, infoLabel, unitLabel and
    ''' lightCheckBox.
    ''' </summary>
    Private Combo(9) As MyComboBox
    ''' <summary>
    ''' Two textboxes per output: output n owns elements 2n and 2n+1, so a textbox Tag divided by 2
    ''' gives its output.
    ''' </summary>
    Private TextBox1(19) As MyTextBox
    Private Label1(19) As Label
    Private pwmButton(9) As Button
    ''' <summary>
    ''' Index 0 drives frequency A and index 1 drives frequency B, matching freqCombo Tag values.
    ''' </summary>
    Private freqFrame(1) As MyFrameBox
    Private freqCombo(1) As MyComboBox
    Private freqLabel(1) As Label
    Private infoLabel(9) As Label
    Private unitLabel(9) As Label
    Private lightCheckBox(9) As CheckBox

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' Raised before SetupFrame so any event fired while items are added is ignored;
        ' SetupWindow clears it.
        setupFlag = True
        SetupFrame()
        windowNumber = 14
        Me.Text = "Digital Outputs for On/Off Control"
        Me.Font = New Font("Arial", fontSize8, FontStyle.Regular)
    End Sub

    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        windowWithFocus = 14
    End Sub

    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        windowWithFocus = 0
    End Sub

    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If e.CloseReason = CloseReason.UserClosing Then
            ' Only a user close marks the window as closed; other close reasons keep its saved
            ' open state.
            saveWindow(windowNumber).open = False
        End If
        saveWindow(windowNumber).windowState = Me.WindowState
        ' When set, the close is cancelled and the form only hidden, so the same instance and its
        ' controls survive for reuse.
        If overrideDisposeFlag Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub

    Public Sub SetupWindow()
        saveWindow(windowNumber).open = True
        ' Saved position is applied only in Normal state; the window state is restored afterwards
        ' so the stored bounds still apply when it returns to Normal.
        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
            Me.ClientSize = New Point(850, 430)
        End If
        Me.WindowState = saveWindow(windowNumber).windowState
        Me.Visible = True
        UpdateForm()
        ' Limits and formats must be set after UpdateForm has loaded the current types, and before
        ' setupFlag is cleared.
        UpdateLimits() 'Keep this!
        setupFlag = False
    End Sub

    Public Sub SaveFormPosition()
        ' Minimized or maximized bounds are not stored, so the last normal-size placement is kept.
        If Me.WindowState = FormWindowState.Normal Then
            saveWindow(windowNumber).top = Me.Top
            saveWindow(windowNumber).left = Me.Left
            saveWindow(windowNumber).width = Me.Width
            saveWindow(windowNumber).height = Me.Height
        End If
    End Sub

    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        SaveFormPosition()
        Me.Refresh()
    End Sub

    Private Sub SetupFrame()

        Dim hSpace As Single
        Dim gbSpace As Single
        Dim hGain As Single
        Dim wGain As Single
        Dim hOffset As Single = 10
        Dim wOffset As Single = 10
        Dim ix As Integer = 0 'Digital output index

        hGain = 200
        wGain = 121

        ' Despite the names, hGain (200) is the panel width and wGain (121) its height; gbSpace =
        ' 210 is the horizontal pitch and hSpace = 131 the vertical pitch.
        gbSpace = hGain + 10
        hSpace = wGain + 10

        'Setup the 10 digital outputs
        For ix = 0 To 9
            Frame(ix) = New MyFrameBox

            ' Outputs 0-3 form row 0 at x = 10, 220, 430, 640; outputs 4-7 repeat those x values
            ' at y = 141. Outputs 8 and 9 sit in row 2 (y = 272) at x = 10 + 210*1 = 220 and 10 +
            ' 210*2 = 430, leaving columns 0 and 3 for the frequency frames.
            If ix < 4 Then
                Frame(ix).Location = New Point(hOffset + gbSpace * (ix), wOffset)
            ElseIf ix < 8 Then
                Frame(ix).Location = New Point(hOffset + gbSpace * (ix - 4), wOffset + hSpace)
            Else
                Frame(ix).Location = New Point(hOffset + gbSpace * (ix - 7), wOffset + hSpace * 2)
            End If
            Frame(ix).Size = New Point(hGain, wGain)

            Frame(ix).Text = "Digital Output #" & (ix + 1).ToString & " "
            Me.Controls.Add(Frame(ix))

            Combo(ix) = New MyComboBox
            Combo(ix).Location = New Point(hOffset, 2 * wOffset)
            Combo(ix).Width = hGain - 2 * hOffset
            Combo(ix).Font = New Font("Arial", fontSize8, FontStyle.Regular)
            ' Tag holds the output index that SelectedIndexChanged uses to find which engineData
            ' entry to change.
            Combo(ix).Tag = ix
            Combo(ix).MyFormatFlag = TextFormatFlags.HorizontalCenter
            ' Item position must equal the type code, because a selected index is stored directly
            ' as digitalOutputType.
            For i = 0 To UBound(digitalOutputTypeArray)
                Combo(ix).Items.Add(digitalOutputTypeArray(i).ToString)
            Next i
            Frame(ix).Controls.Add(Combo(ix))
        Next ix

        'Setup the frequency selector
        For ix = 0 To UBound(freqFrame)
            freqFrame(ix) = New MyFrameBox
            Me.Controls.Add(freqFrame(ix))
            freqLabel(ix) = New Label
            freqFrame(ix).Controls.Add(freqLabel(ix))
            freqLabel(ix).Location = New Point(2 * hOffset, 5 * wOffset)
            freqLabel(ix).AutoSize = True
            freqCombo(ix) = New MyComboBox
            freqFrame(ix).Controls.Add(freqCombo(ix))
            freqCombo(ix).Items.Clear()
            freqCombo(ix).MyFormatFlag = TextFormatFlags.HorizontalCenter
            freqCombo(ix).Tag = ix
            ' Items are listed in array order, so a selected index is stored directly as
            ' pwmFrequencyIndexA or B.
            For i = 0 To UBound(pwmFrequencyArray)
                freqCombo(ix).Items.Add(pwmFrequencyArray(i).ToString("F1") & " Hz")
            Next i
            freqCombo(ix).Location = New Point(hOffset, 2 * wOffset)
            freqCombo(ix).Width = hGain - 2 * hOffset
        Next ix

        ' Frequency A takes column 0 of row 2 (x = 10) and B takes column 3 (x = 10 + 3*210 =
        ' 640), either side of outputs 9 and 10.
        freqFrame(0).Location = New Point(hOffset, wOffset + 2 * hSpace)
        freqFrame(1).Location = New Point(hOffset + 3 * gbSpace, wOffset + 2 * hSpace)
        freqFrame(0).Size = New Point(hGain, wGain)
        freqFrame(1).Size = New Point(hGain, wGain)
        freqFrame(0).Text = "PWM Frequency A "
        freqFrame(1).Text = "PWM Frequency B "
        freqLabel(0).Text = "For Digital Outputs 1,2,5,6"
        freqLabel(1).Text = "For Digital Outputs 3,4,7,8"


        'Setup frequency textboxes
        ix = 0
        ' index steps 0, 2, ..., 18 while ix counts 0..9, so each pass fills one panel with its
        ' pair of textboxes and labels. The left box sits at x = 10 and the right at x = 130, with
        ' labels 20 pixels above.
        For index = 0 To UBound(TextBox1) Step 2
            TextBox1(index) = New MyTextBox
            TextBox1(index + 1) = New MyTextBox
            Label1(index) = New Label
            Label1(index + 1) = New Label
            Label1(index).AutoSize = True
            Label1(index + 1).AutoSize = True
            TextBox1(index).Location = New Point(1 * hOffset, 7 * wOffset)
            Label1(index).Location = New Point(2 * hOffset, 5 * wOffset)
            Label1(index).Width = 6 * hOffset
            TextBox1(index).Width = 6 * hOffset
            TextBox1(index + 1).Location = New Point(13 * hOffset, 7 * wOffset)
            Label1(index + 1).Location = New Point(14 * hOffset, 5 * wOffset)
            Label1(index + 1).Width = 6 * hOffset
            TextBox1(index + 1).Width = 6 * hOffset

            TextBox1(index).TextAlign = HorizontalAlignment.Center
            TextBox1(index + 1).TextAlign = HorizontalAlignment.Center
            TextBox1(index).myFormat = "F0"
            TextBox1(index + 1).myFormat = "F0"

            'Assign tags for textboxes - for later reference
            TextBox1(index).Tag = index
            TextBox1(index + 1).Tag = index + 1

            pwmButton(ix) = New Button
            pwmButton(ix).Location = New Point(5 * hOffset, 6 * wOffset)
            pwmButton(ix).Text = "Setup"
            pwmButton(ix).Tag = ix

            'Add contols to the frames
            Frame(ix).Controls.Add(TextBox1(index))
            Frame(ix).Controls.Add(TextBox1(index + 1))
            Frame(ix).Controls.Add(Label1(index))
            Frame(ix).Controls.Add(Label1(index + 1))
            Frame(ix).Controls.Add(pwmButton(ix))
            ix = ix + 1
        Next index

        'Link event handlers to the comboboxes
        For ix = 0 To UBound(Combo)
            AddHandler Combo(ix).SelectedIndexChanged, AddressOf SelectedIndexChanged
        Next ix

        'Link event handlers to the textboxes
        For ix = 0 To UBound(TextBox1)
            AddHandler TextBox1(ix).LostFocus, AddressOf TextBoxLostFocus
        Next ix

        'Link event handlers to the pwmButtons
        For ix = 0 To UBound(pwmButton)
            AddHandler pwmButton(ix).Click, AddressOf pwmButtonClick
        Next ix

        'Link event handlers to the freq combos
        For ix = 0 To UBound(freqCombo)
            AddHandler freqCombo(ix).SelectedIndexChanged, AddressOf freqComboSelectedIndexChanged
        Next ix

        'Setup info labels
        For ix = 0 To UBound(infoLabel)
            infoLabel(ix) = New Label
            Frame(ix).Controls.Add(infoLabel(ix))
            infoLabel(ix).Text = ""
            infoLabel(ix).AutoSize = True
            infoLabel(ix).Font = New Font("Arial", fontSize8, FontStyle.Regular)
            ' Placed 8 pixels under the type combo, so it depends on the combo having been
            ' positioned first.
            infoLabel(ix).Location = New Point(10, Combo(ix).Bottom + 8)
        Next ix

        'Setup unit labels
        For ix = 0 To UBound(unitLabel)
            unitLabel(ix) = New Label
            Frame(ix).Controls.Add(unitLabel(ix))
            With unitLabel(ix)
                .Text = ""
                .AutoSize = True
                .Font = New Font("Arial", fontSize8, FontStyle.Regular)
            End With
        Next ix

        'Setup lightbulb checkboxes
        For ix = 0 To UBound(lightCheckBox)
            lightCheckBox(ix) = New CheckBox
            Frame(ix).Controls.Add(lightCheckBox(ix))
            With lightCheckBox(ix)
                lightCheckBox(ix).Text = "Enable Light Bulb Test"
                .AutoSize = True
                .Tag = ix
                ' Placed under the left textbox of the same output, element ix*2.
                lightCheckBox(ix).Location = New Point(10, TextBox1(ix * 2).Bottom + 10)
            End With
            AddHandler lightCheckBox(ix).CheckedChanged, AddressOf lightCheckBoxCheckedChanged
        Next ix
    End Sub

    Private Sub lightCheckBoxCheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim cb As CheckBox = CType(sender, CheckBox)
        Dim i As Integer
        ' Tag is read before the setupFlag check, but nothing is written while setup is in
        ' progress.
        i = cb.Tag
        If setupFlag Then Exit Sub
        Dim state As Byte
        ' Checked state is stored as 1 or 0, and WriteDigitalArrays is called only when this
        ' differs from the stored flag.
        If lightCheckBox(i).Checked Then state = 1 Else state = 0
        With engineData
            If .digitalOutputTestLightFlag(i) <> state Then
                .digitalOutputTestLightFlag(i) = state
                WriteDigitalArrays()
            End If
        End With
    End Sub

    'Rebuild the combo boxes with output selections
    Public Sub reBuildCombo(ByVal index As Integer)
        ' The frame is re-enabled before repopulating; setupFeatures below can disable it again if
        ' the feature list excludes this output.
        Combo(index).Items.Clear()
        Frame(index).Enabled = True
        For i = 0 To UBound(digitalOutputTypeArray)
            Combo(index).Items.Add(digitalOutputTypeArray(i).ToString)
        Next i
        ' Flag guards the SelectedIndexChanged that this assignment raises, so restoring the
        ' stored type is not handled as a user change.
        updateFormFlag = True
        Combo(index).SelectedIndex = engineData.digitalOutputType(index)
        updateFormFlag = False
        setupFeatures()
    End Sub

    Private Sub TextBoxLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        If setupFlag Then Exit Sub
        Dim txt As MyTextBox = CType(sender, MyTextBox)
        Dim ix As Integer
        Dim x As Single
        Dim y As UInt16
        Dim outType As Byte
        ' Output index is Tag \ 2; for example Tag 5 is the second value of output 2 (the third
        ' panel), read from digitalOutputType(2).
        ix = txt.Tag
        x = TextBox1(ix).SingleValue
        outType = engineData.digitalOutputType(ix \ 2)
        ' Conversion to ECU units depends on the output's current type. Analog 1-7 scale against 5
        ' V, while analog 8 and battery voltage scale against 22 V.
        If outType = DIGITAL_OUTPUT_TYPE_MAP Then
            y = PressureToEcuUnits(x)
        ElseIf outType = DIGITAL_OUTPUT_TYPE_TPS Then
            y = PercentToEcuUnits(x)
        ElseIf outType >= DIGITAL_OUTPUT_TYPE_ANALOG_1 AndAlso outType <= DIGITAL_OUTPUT_TYPE_ANALOG_7 Then
            y = VoltsToEcuUnits(x, 5.0F)
        ElseIf outType = DIGITAL_OUTPUT_TYPE_ANALOG_8 Then
            y = VoltsToEcuUnits(x, 22.0F)
        ElseIf outType = DIGITAL_OUTPUT_TYPE_BATTERY_VOLTAGE Then
            y = VoltsToEcuUnits(x, 22.0F)
        ElseIf outType >= DIGITAL_OUTPUT_TYPE_FREQUENCY_1 AndAlso outType <= DIGITAL_OUTPUT_TYPE_FREQUENCY_4 Then
            y = frequencyToEcuUnits(x)
        ElseIf outType = DIGITAL_OUTPUT_TYPE_AIR Then
            y = TemperatureToEcuUnits(x)
        ElseIf outType = DIGITAL_OUTPUT_TYPE_WATER Then
            y = TemperatureToEcuUnits(x)
        ElseIf outType = DIGITAL_OUTPUT_TYPE_USER_TEMP_1 Then
            y = TemperatureToEcuUnits(x)
        ElseIf outType = DIGITAL_OUTPUT_TYPE_USER_TEMP_2 Then
            y = TemperatureToEcuUnits(x)
        Else
            ' Types without a conversion store the typed number itself, rounded to a UInt16 by
            ' CType.
            y = CType(x, UInt16)
        End If
        ' The write is skipped when the converted value equals the stored one, so leaving a box
        ' unchanged sends nothing.
        If y <> engineData.digitalOutputValues(ix) Then
            engineData.digitalOutputValues(ix) = y
            WriteDigitalArrays()
        End If

    End Sub

    Private Sub SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        'avoid recursive loop
        If updateFormFlag Then Exit Sub
        Dim cb As MyComboBox
        Dim ix As Integer
        Dim tachExists As Boolean
        Dim infoLightExists As Boolean
        Dim im As Integer
        Dim i As Integer
        tachExists = False
        infoLightExists = False
        If Not setupFlag Then
            cb = CType(sender, MyComboBox)
            ix = cb.Tag
            'check to only allow one tach, return if not allowed
            If cb.SelectedIndex = DIGITAL_OUTPUT_TYPE_TACH Then
                For im = 0 To UBound(engineData.digitalOutputType)
                    If engineData.digitalOutputType(im) = DIGITAL_OUTPUT_TYPE_TACH Then
                        If im <> ix Then tachExists = True
                    End If
                Next im
            End If
            If cb.SelectedIndex = DIGITAL_OUTPUT_TYPE_INFO_LIGHT Then
                For i = 0 To UBound(engineData.digitalOutputType)
                    If engineData.digitalOutputType(i) = DIGITAL_OUTPUT_TYPE_INFO_LIGHT Then
                        If i <> ix Then
                            infoLightExists = True
                        End If
                    End If
                Next i
            End If
            ' On a conflict engineData is left unchanged and UpdateForm is called; otherwise the
            ' new type is stored and written, then limits and the form are refreshed in that
            ' order.
            If tachExists Then
                frmMain.myMsgBox("Only one tach allowed!", myMsgBoxType.Critical)
                UpdateForm()
            ElseIf infoLightExists Then
                frmMain.myMsgBox("Only one info light allowed!", myMsgBoxType.Critical)
                UpdateForm()
            Else
                ' Re-selecting the current type does nothing, so no write happens.
                If engineData.digitalOutputType(ix) <> cb.SelectedIndex Then
                    engineData.digitalOutputType(ix) = CByte(cb.SelectedIndex)
                    WriteDigitalArrays()
                    UpdateLimits()
                    UpdateForm()
                End If
            End If
        End If
        ' Runs even during setup or after a rejected choice, so the IAC form always reflects the
        ' current tach assignment.
        If frmIac.Visible Then
            frmIac.UpdateEnable() 'This ensures that tach is enabled/disabled in IAC form
        End If
    End Sub

    Private Sub UpdateLimits()
        For ix = 0 To UBound(engineData.digitalOutputType)
            Dim maxValue As Single
            Dim minValue As Single
            Dim myFormat As String
            ' Bounds are set in the same units the textboxes store. Converted types use the
            ' ECU-unit form of their physical range, while RPM and MAP use plain numbers. Unlisted
            ' types get 0..0.
            Select Case engineData.digitalOutputType(ix)
                Case DIGITAL_OUTPUT_TYPE_AIR
                    maxValue = TemperatureToEcuUnits(3000.0F)
                    minValue = TemperatureToEcuUnits(-3000.0F)
                    myFormat = "F0"
                Case DIGITAL_OUTPUT_TYPE_WATER
                    maxValue = TemperatureToEcuUnits(3000.0F)
                    minValue = TemperatureToEcuUnits(-3000.0F)
                    myFormat = "F0"
                Case DIGITAL_OUTPUT_TYPE_RPM
                    maxValue = 30000
                    minValue = 0
                    myFormat = "F0"
                Case DIGITAL_OUTPUT_TYPE_MAP
                    maxValue = 3000.0F
                    minValue = -3000.0F
                    myFormat = "F1"
                Case DIGITAL_OUTPUT_TYPE_TPS
                    maxValue = PercentToEcuUnits(100.0F)
                    minValue = PercentToEcuUnits(0.0F)
                    myFormat = "F1"
                Case DIGITAL_OUTPUT_TYPE_ANALOG_1 To DIGITAL_OUTPUT_TYPE_ANALOG_7
                    ' Each voltage range runs from 0 up to the full scale used by
                    ' TextBoxLostFocus, except battery voltage, which allows up to 30 V on the 22
                    ' V scale.
                    maxValue = VoltsToEcuUnits(5.0F, 5.0F)
                    minValue = VoltsToEcuUnits(0.0F, 5.0F)
                    myFormat = "F2"
                Case DIGITAL_OUTPUT_TYPE_ANALOG_8
                    maxValue = VoltsToEcuUnits(22.0F, 22.0F)
                    minValue = VoltsToEcuUnits(0.0F, 22.0F)
                    myFormat = "F2"
                Case DIGITAL_OUTPUT_TYPE_BATTERY_VOLTAGE
                    maxValue = VoltsToEcuUnits(30.0F, 22.0F)
                    minValue = VoltsToEcuUnits(0.0F, 22.0F)
                    myFormat = "F2"
                Case DIGITAL_OUTPUT_TYPE_FREQUENCY_1 To DIGITAL_OUTPUT_TYPE_FREQUENCY_4
                    maxValue = frequencyToEcuUnits(6000.0F)
                    minValue = frequencyToEcuUnits(0.0F)
                    myFormat = "F1"
                Case DIGITAL_OUTPUT_TYPE_USER_TEMP_1, DIGITAL_OUTPUT_TYPE_USER_TEMP_2
                    maxValue = TemperatureToEcuUnits(3000.0F)
                    minValue = TemperatureToEcuUnits(-3000.0F)
                    myFormat = "F0"
                Case Else
                    maxValue = 0
                    minValue = 0
                    myFormat = "F0"
            End Select
            ' Both textboxes of an output share the same bounds and display format.
            Dim ix2 As Integer = ix * 2
            TextBox1(ix2).myMaxValue = maxValue
            TextBox1(ix2).myMinValue = minValue
            TextBox1(ix2).myFormat = myFormat
            TextBox1(ix2 + 1).myMaxValue = maxValue
            TextBox1(ix2 + 1).myMinValue = minValue
            TextBox1(ix2 + 1).myFormat = myFormat
        Next ix
    End Sub

    Private Sub pwmButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim ix As String
        Dim btn As Button = CType(sender, Button)
        ' Tag is the output index (0-9), converted implicitly to a string and passed to OpenPwm.
        ix = btn.Tag
        frmMain.OpenPwm(ix, False)
    End Sub

    Private Sub freqComboSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim cb As MyComboBox = CType(sender, MyComboBox)
        Dim s As String
        s = cb.Tag
        If Not setupFlag Then
            ' Tag 0 updates frequency A and Tag 1 frequency B. WriteSetupBlock is called only when
            ' the stored index changes.
            If s = 0 Then
                If engineData.pwmFrequencyIndexA <> freqCombo(0).SelectedIndex Then
                    engineData.pwmFrequencyIndexA = freqCombo(0).SelectedIndex
                    WriteSetupBlock()
                End If
            End If
            If s = 1 Then
                If engineData.pwmFrequencyIndexB <> freqCombo(1).SelectedIndex Then
                    engineData.pwmFrequencyIndexB = freqCombo(1).SelectedIndex
                    WriteSetupBlock()
                End If
            End If
        End If

        ' Also runs during setup, so the IAC info text is refreshed whenever either selector
        ' changes.
        If frmIac.Visible Then frmIac.updateInfoText()
    End Sub

    ' Disable digital outputs if not in features list
    Private Sub setupFeatures()
        ' Entry myFeaturesIndex of myFeatures is checked; any output flagged False has its whole
        ' panel disabled. Enabled panels are left as they are, never re-enabled here.
        Dim index As Integer = myFeaturesIndex
        Dim ix As Integer

        For ix = 0 To UBound(myFeatures(index).digitalOut)
            If myFeatures(index).digitalOut(ix) = False Then Frame(ix).Enabled = False
        Next ix
    End Sub

End Class
