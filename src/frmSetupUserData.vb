''' <summary>
''' Setup window for the eight analog inputs, the four frequency inputs and the two thermistor
''' inputs on Analog #5 and #7. Each edit is written to engineData and then sent to the controller
''' by one of the Write routines.
''' </summary>
Public Class frmSetupUserData
    'Make windowNumber address of form windowArray
    Dim windowNumber As Integer
    ''' <summary>
    ''' Stays True from construction until SetupFrame has built every control. The handlers that
    ''' write to the controller test it, so filling the controls during setup sends nothing. It is
    ''' cleared before the first UpdateValues, so from then on programmatic changes reach the
    ''' handlers, and each handler relies on its own "only if changed" test to avoid sending a
    ''' packet.
    ''' </summary>
    Dim setupFlag As Boolean

    'analog input description controls
    Private analogFrame(7) As MyFrameBox
    ''' <summary>
    ''' Each control array holds 8 controls (indices 0 to 7). The index is the channel number minus
    ''' one, and the same number is stored in each control's Tag.
    ''' </summary>
    Private analogNameLabel(7) As Label
    Private analogNameText(7) As MyStringBox
    Private analogCalScaleLabel(7) As Label
    Private analogCalScaleText(7) As MyTextBox
    Private analogCalOffsetLabel(7) As Label
    Private analogCalOffsetText(7) As MyTextBox
    Private analogVoltLabel1(7) As Label
    Private analogVoltLabel2(7) As Label
    Private analogCalLabel1(7) As Label
    Private analogCalLabel2(7) As Label
    Private analogFilterLabel(7) As Label
    Private analogFilterCombo(7) As MyComboBox
    Private analogCalButton(7) As Button

    'frequency input description controls
    Private frequencyFrame(3) As MyFrameBox
    Private frequencyNameLabel(3) As Label
    Private frequencyNameText(3) As MyStringBox
    Private frequencyCalScaleLabel(3) As Label
    Private frequencyCalScaleText(3) As MyTextBox
    Private frequencyEnable(3) As CheckBox
    Private frequencyFilterLabel(3) As Label
    Private frequencyFilterCombo(3) As MyComboBox
    ''' <summary>
    ''' Sized for 8, but only indices 0 to 3 are ever filled.
    ''' </summary>
    Private frequencyHzLabel1(7) As Label
    Private frequencyHzLabel2(7) As Label
    Private frequencyCalLabel1(7) As Label
    Private frequencyCalLabel2(7) As Label

    'user thermistor description controls
    Private userTempframe As MyFrameBox
    Private userTempCheck As CheckBox
    Private user1label(2) As Label
    Private user1Combo As MyComboBox
    Private user1Button As Button
    Private user2label(2) As Label
    Private user2Combo As MyComboBox
    Private user2Button As Button

    '------------------ Methods ------------------------------

    '   Class frmsetupUserData
    '
    'User defined constructor
    Public Sub New()
        MyBase.New()
        InitializeComponent()

        Text = "Setup User Data"
        ' Index of this form in frmGlobal.saveWindow.
        windowNumber = 34

        setupFlag = True

    End Sub

    '   Sub frmActivated
    '	
    'This sub is called when this form gets focus.
    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' Must equal windowNumber.
        frmGlobal.windowWithFocus = 34
    End Sub

    '    Sub frmDeactivate
    '	
    'This sub is called when this form loses focus.
    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        frmGlobal.windowWithFocus = 0
    End Sub

    '    Sub FormClosing
    '	
    'This sub is called when the user tries to close a window.
    'On the initial close, it will just hide the window and set the "open" flag to false.
    '
    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' The open flag is cleared only when the user closes the window. Any other close reason
        ' leaves it set, so the window reopens next time.
        If e.CloseReason = CloseReason.UserClosing Then
            frmGlobal.saveWindow(windowNumber).open = False
        End If
        frmGlobal.saveWindow(windowNumber).windowState = Me.WindowState
        ' When overrideDisposeFlag is set the close is cancelled and the form is only hidden. Its
        ' controls survive, and SetupWindow skips SetupFrame the next time.
        If frmGlobal.overrideDisposeFlag = True Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub

    '    Sub SetupWindow
    '	
    'This sub is called from the main window when this window needs to be initialized.  
    'Figure out the last position of the window using the saveWindow structure.
    Public Sub SetupWindow()

        frmGlobal.saveWindow(windowNumber).open = True

        ' The saved position is applied only in the normal state, before the saved window state is
        ' restored.
        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = frmGlobal.saveWindow(windowNumber).top
            Me.Left = frmGlobal.saveWindow(windowNumber).left
        End If
        Me.WindowState = frmGlobal.saveWindow(windowNumber).windowState
        ' The client size is fixed at 850 x 590, which holds four 200-wide columns (the last ends
        ' at x 840) and the frequency row that ends at y 580. It replaces the designer size.
        Me.ClientSize = New Point(850, 590)

        If setupFlag = True Then
            Me.SuspendLayout()
            SetupFrame()
            ' Cleared before UpdateValues, so the values loaded there pass through the change
            ' handlers, which send only real changes.
            setupFlag = False
            UpdateValues()
            Me.ResumeLayout()
        Else
            UpdateValues()
        End If
        Me.Visible = True
    End Sub

    '   Sub SaveFormPosition
    '	
    'This sub saves the xy location and width/height of current window.  It is called several places
    'when a remote command is given such as "Display all forms" or "Tile all forms" to get various forms
    'out of the way and then later called again to restore the forms to their original locations and sizes.

    Public Sub SaveFormPosition()
        ' Bounds are saved only in the normal state, so minimized or maximized bounds never
        ' overwrite the saved ones.
        If Me.WindowState = FormWindowState.Normal Then
            frmGlobal.saveWindow(windowNumber).top = Me.Top
            frmGlobal.saveWindow(windowNumber).left = Me.Left
            frmGlobal.saveWindow(windowNumber).width = Me.Width
            frmGlobal.saveWindow(windowNumber).height = Me.Height
        End If
    End Sub

    '   Sub frm_ResizeEnd
    '	
    'This sub is called at end of form resize, save form position to array
    '
    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ResizeEnd
        SaveFormPosition()
        Me.Refresh()
    End Sub

    '   Sub SetupFrame
    '	
    'This sub calls all the high level Setup Frame() functions.  
    'It loops thru routines to position all the controls
    '
    Private Sub SetupFrame()
        Dim index As Integer
        ' SetupAnalog must run first: the frequency frames take their position from
        ' analogFrame(0), and the thermistor controls are added into analogFrame(4) and (6).
        ' setupEnable needs all of them to exist.
        SetupAnalog()
        SetupFrequency()
        SetupUser1()
        SetupUser2()
        ' setupEnable runs here while setupFlag is still True, so checking userTempCheck sends
        ' nothing.
        setupEnable()

        With frmMain.myHelp
            For index = 0 To UBound(analogFrame)
                .SetHelpString(analogFrame(index), helpTopic.DataAcquisitionSetup)
            Next
            For index = 0 To UBound(frequencyFrame)
                .SetHelpString(frequencyFrame(index), helpTopic.DataAcquisitionFrequency)
            Next

        End With

    End Sub

    '    Sub UpdateValues
    '
    'This sub calls all the high level update functions
    Private Sub UpdateValues()
        UpdateAnalog()
        UpdateFrequency()
        setupEnable()
    End Sub

    '    Sub SetupAnalog
    '
    'This sub sets up all the default values.  It loops thru all 8 analog frames and creates all controls.

    Private Sub SetupAnalog()
        Dim X As Integer
        Dim y As Integer
        Dim temp As Integer
        '
        'set up presets
        '
        Const frameHeight As Integer = 175
        Const frameWidth As Integer = 200
        Const yoffset As Integer = 25       ' Print row position data
        y = 10
        X = 10
        '	Call SetupAnalog routine to get all settings and position all controls
        '
        'create frames for analog inputs 1-8
        For i As Integer = 0 To 7
            analogFrame(i) = New MyFrameBox
            Controls.Add(analogFrame(i))
            analogFrame(i).Font = New Font("Arial", fontSize8, FontStyle.Regular)
            analogFrame(i).Width = frameWidth
            analogFrame(i).Height = frameHeight
            analogFrame(i).Text = "Analog Input #" & i + 1 & " "
        Next
        temp = 0
        'Position all Analog frames
        For i As Integer = 0 To 7 Step 2
            ' Frames are laid out in pairs, with the even index on top and the next one below it
            ' in the same column. The columns sit at x = 10 + 210 * temp, which gives 10, 220, 430
            ' and 640. The top row is at y = 35 and the bottom row at 175 + 10 + 10 + 25 = 220.
            analogFrame(i).Location = New Point(X + (X + frameWidth) * temp, y + 25)
            analogFrame(i + 1).Location = New Point(X + (X + frameWidth) * temp, (frameHeight + y + y + yoffset))
            temp = temp + 1
        Next i
        userTempCheck = New CheckBox
        Controls.Add(userTempCheck)
        userTempCheck.Text = "Enable Thermistor Inputs on Analog Input #5 and Analog Input #7 "
        userTempCheck.AutoSize = True
        userTempCheck.Location = New Point(10, 10)
        AddHandler userTempCheck.CheckedChanged, AddressOf userTempCheckChanged

        For i As Integer = 0 To 7
            ' Inside this loop X is the first row's y position and y is the row pitch, so the rows
            ' fall at 20, 45, 70, 95, 120 and 145.
            X = 20
            y = 25
            'add name (label only)
            analogNameLabel(i) = New Label
            analogFrame(i).Controls.Add(analogNameLabel(i))
            analogNameLabel(i).Text = "Name"
            analogNameLabel(i).Location = New Point(10, X + LabelToTextBoxOffset)
            analogNameLabel(i).AutoSize = True

            'add a calibration button
            analogCalButton(i) = New Button
            analogFrame(i).Controls.Add(analogCalButton(i))
            analogCalButton(i).Text = "Calibrate"
            analogCalButton(i).Tag = i
            analogCalButton(i).Width = 100
            ' X + y * 1.5 is 57.5. The conversion to Integer rounds half to even, so the button
            ' lands at y 58, in the rows that the hidden scale and offset boxes occupy.
            analogCalButton(i).Location = New Point(50, X + y * 1.5)
            AddHandler analogCalButton(i).Click, AddressOf analogCalButton_Click

            'add analog cal scale
            analogCalScaleLabel(i) = New Label
            analogFrame(i).Controls.Add(analogCalScaleLabel(i))
            analogCalScaleLabel(i).Text = "Scale (Units/V)"
            analogCalScaleLabel(i).Location = New Point(10, X + y + LabelToTextBoxOffset)
            analogCalScaleLabel(i).AutoSize = True

            'add analog offset scale
            analogCalOffsetLabel(i) = New Label
            analogFrame(i).Controls.Add(analogCalOffsetLabel(i))
            analogCalOffsetLabel(i).Text = "Offset (V)"
            analogCalOffsetLabel(i).Location = New Point(10, X + y * 2 + LabelToTextBoxOffset)
            analogCalOffsetLabel(i).AutoSize = True

            'add analog filter
            analogFilterLabel(i) = New Label
            analogFrame(i).Controls.Add(analogFilterLabel(i))
            analogFilterLabel(i).Text = "Filter"
            analogFilterLabel(i).Location = New Point(10, X + y * 3 + LabelToTextBoxOffset)
            analogFilterLabel(i).AutoSize = True

            'add analog in volts
            analogVoltLabel1(i) = New Label
            analogFrame(i).Controls.Add(analogVoltLabel1(i))
            analogVoltLabel1(i).Text = "Voltage (V):"
            analogVoltLabel1(i).Location = New Point(10, X + y * 4 + LabelToTextBoxOffset)
            analogVoltLabel1(i).AutoSize = True

            analogVoltLabel2(i) = New Label
            analogFrame(i).Controls.Add(analogVoltLabel2(i))
            analogVoltLabel2(i).Text = ""
            analogVoltLabel2(i).Location = New Point(110, X + y * 4 + LabelToTextBoxOffset)
            analogVoltLabel2(i).AutoSize = True

            'add analog in calibrated value
            analogCalLabel1(i) = New Label
            analogFrame(i).Controls.Add(analogCalLabel1(i))
            analogCalLabel1(i).Text = "Calibrated Value:"
            analogCalLabel1(i).Location = New Point(10, X + y * 5 + LabelToTextBoxOffset)
            analogCalLabel1(i).AutoSize = True

            analogCalLabel2(i) = New Label
            analogFrame(i).Controls.Add(analogCalLabel2(i))
            analogCalLabel2(i).Text = ""
            analogCalLabel2(i).Location = New Point(110, X + y * 5 + LabelToTextBoxOffset)
            analogCalLabel2(i).AutoSize = True

            'add name
            analogNameText(i) = New MyStringBox
            analogFrame(i).Controls.Add(analogNameText(i))
            analogNameText(i).Location = New Point(110, X)
            analogNameText(i).Width = 80
            analogNameText(i).TextAlign = HorizontalAlignment.Center
            ' The handlers read the channel back from Tag, so one handler serves all eight boxes.
            analogNameText(i).Tag = i 'save the frame number
            AddHandler analogNameText(i).LostFocus, AddressOf analogNameTextLostFocus

            'add analog cal scale
            analogCalScaleText(i) = New MyTextBox
            analogFrame(i).Controls.Add(analogCalScaleText(i))
            analogCalScaleText(i).Location = New Point(110, X + y)
            analogCalScaleText(i).Width = 80
            analogCalScaleText(i).TextAlign = HorizontalAlignment.Center
            analogCalScaleText(i).Tag = i
            analogCalScaleText(i).myMaxValue = 1000
            analogCalScaleText(i).myMinValue = -1000
            analogCalScaleText(i).myFormat = "F3"

            'add analog offset
            analogCalOffsetText(i) = New MyTextBox
            analogFrame(i).Controls.Add(analogCalOffsetText(i))
            analogCalOffsetText(i).Location = New Point(110, X + y * 2)
            analogCalOffsetText(i).Width = 80
            analogCalOffsetText(i).TextAlign = HorizontalAlignment.Center
            analogCalOffsetText(i).Tag = i
            analogCalOffsetText(i).myMaxValue = 1000
            analogCalOffsetText(i).myMinValue = -1000
            analogCalOffsetText(i).myFormat = "F3"

            'add filter
            analogFilterCombo(i) = New MyComboBox()
            analogFrame(i).Controls.Add(analogFilterCombo(i))
            analogFilterCombo(i).Location = New Point(110, X + y * 3)
            analogFilterCombo(i).Tag = i
            analogFilterCombo(i).Width = 80
            analogFilterCombo(i).myFormatFlag = TextFormatFlags.HorizontalCenter

            'initialize the filter combo box
            analogFilterCombo(i).Items.Clear()
            ' The position of each entry in filterTypeArray is the value stored in
            ' analogChannelFilter.
            For j = 0 To UBound(filterTypeArray)
                analogFilterCombo(i).Items.Add(filterTypeArray(j))
            Next j


            AddHandler analogCalScaleText(i).LostFocus, AddressOf analogCalScaleTextLostFocus
            AddHandler analogCalOffsetText(i).LostFocus, AddressOf analogCalOffsetTextLostFocus
            AddHandler analogFilterCombo(i).SelectedIndexChanged, AddressOf analogFilterComboSelectedIndexChanged

        Next i
    End Sub

    '    Sub UpdateAnalogValues
    '
    'This sub sets up all the analog values that are to be updated in real time.
    Public Sub UpdateAnalogValues()
        'number of analog channels
        For i As Integer = 0 To UBound(engineData.analogChannelName)
            'update real time values
            analogVoltLabel2(i).Text = realTimeData.userAnalog(i).cal.ToString("F2")

            ' engineData.analogChannelName must have no more than 8 entries, the size of these
            ' control arrays.
            Select Case i

                ' Index 4 is Analog Input #5 and index 6 is #7. In thermistor mode, a sensor type
                ' of 0 shows no value. Otherwise the temperature is shown in F when systemTempType
                ' is 0 and in C for any other value.
                Case 4
                    If engineData.userTempEnable > 0 Then
                        If engineData.user1TempSensorType = 0 Then
                            analogCalLabel2(i).Text = ""
                        Else
                            If engineData.systemTempType = 0 Then
                                analogCalLabel2(i).Text = realTimeData.user1Temp.cal.ToString("F0") & " (" & myDegChar & "F)"
                            Else
                                analogCalLabel2(i).Text = realTimeData.user1Temp.cal.ToString("F0") & " (" & myDegChar & "C)"
                            End If
                        End If
                    Else
                        analogCalLabel2(i).Text = realTimeData.userAnalog(i).userValue.ToString("F2")
                    End If

                Case 6
                    If engineData.userTempEnable > 0 Then
                        If engineData.user2TempSensorType = 0 Then
                            analogCalLabel2(i).Text = ""
                        Else
                            If engineData.systemTempType = 0 Then
                                analogCalLabel2(i).Text = realTimeData.user2Temp.cal.ToString("F0") & " (" & myDegChar & "F)"
                            Else
                                analogCalLabel2(i).Text = realTimeData.user2Temp.cal.ToString("F0") & " (" & myDegChar & "C)"
                            End If
                        End If
                    Else
                        analogCalLabel2(i).Text = realTimeData.userAnalog(i).userValue.ToString("F2")
                    End If
                    Exit Select
                Case Else
                    analogCalLabel2(i).Text = realTimeData.userAnalog(i).userValue.ToString("F2")
            End Select
            'define the calibrated values that are to be displayed
            'this is done in a "Select Case" statement to allow for different var types
        Next i

        'do the same for frequency
        For i As Integer = 0 To UBound(engineData.frequencyChannelName)
            'update real time values
            frequencyCalLabel2(i).Text = realTimeData.digitalInputFrequency(i).userValue.ToString("F1")
            ' frequencyChannelName must have no more than 4 entries. These label arrays hold 8
            ' slots, but only 0 to 3 are created.
            frequencyHzLabel2(i).Text = realTimeData.digitalInputFrequency(i).cal.ToString("F1")
        Next
    End Sub

    '    Sub UpdateAnalog
    '
    'This sub makes all the analog names, filter->index, and offset and calscales ect visable unless the names are undefined

    Private Sub UpdateAnalog()
        Dim nameIsDefinedFlag As Boolean    'true if channel name is defined
        'this sub makes all the analog names, filter->index, and offset and calscales ect visable unless the names are undefined

        'number of analog channels
        For i As Integer = 0 To UBound(engineData.analogChannelName)
            nameIsDefinedFlag = True

            'update engineData name string and scale and offset
            engineData.analogChannelName(i).nameString = ByteArrayToString(engineData.analogChannelName(i).nameArray)
            engineData.analogChannelScale(i).calValue = ByteArrayToSingle(engineData.analogChannelScale(i).calArray)
            engineData.analogChannelOffset(i).calValue = ByteArrayToSingle(engineData.analogChannelOffset(i).calArray)

            'add more controls and update the values on the screen
            'add name and offset (names only)
            analogNameText(i).Text = Trim(engineData.analogChannelName(i).nameString)
            analogCalScaleText(i).Text = Format(engineData.analogChannelScale(i).calValue, "F3")
            analogCalOffsetText(i).Text = Format(engineData.analogChannelOffset(i).calValue, "F3")

            analogNameLabel(i).Visible = nameIsDefinedFlag
            analogNameText(i).Visible = nameIsDefinedFlag
            analogCalOffsetLabel(i).Visible = False 'all analog inputs have cal offset fixed at zero
            analogCalOffsetText(i).Visible = False 'all analog inputs have cal offset fixed at zero
            analogCalScaleLabel(i).Visible = False 'otherwise Allow user to change the scale
            analogCalScaleText(i).Visible = False 'otherwise Allow user to change the scale
            analogVoltLabel1(i).Visible = nameIsDefinedFlag
            analogVoltLabel2(i).Visible = nameIsDefinedFlag
            analogCalLabel1(i).Visible = nameIsDefinedFlag
            analogCalLabel2(i).Visible = nameIsDefinedFlag
            ' The SelectedIndex setter throws ArgumentOutOfRangeException if the stored filter
            ' value is not below the number of filterTypeArray entries. Setting it raises the
            ' filter handler, which sends nothing because the value is unchanged.
            analogFilterCombo(i).SelectedIndex = engineData.analogChannelFilter(i)
        Next
    End Sub

    '    Sub SetupFrequency
    '
    'Same initialisation but for 4 frequency inputs
    '
    Private Sub SetupFrequency()
        Dim X As Integer
        Dim y As Integer
        Const frameHeight As Integer = 175
        Const frameWidth As Integer = 200
        'Call SetupFrequency routine to get all settings and position all controls
        '
        'set up presets
        y = 10
        X = 10
        ' analogFrame(0).Top is 35, so the offset is 25 and the frequency row sits at 10 + 2 * 185
        ' + 25 = 405. Its bottom edge is at 580, inside the 590 client height. SetupAnalog has to
        ' run first.
        Dim tempYOffset As Integer = analogFrame(0).Top - 10

        'create frames for frequency inputs 1-4
        For i As Integer = 0 To 3
            frequencyFrame(i) = New MyFrameBox
            Controls.Add(frequencyFrame(i))
            frequencyFrame(i).Font = New Font("Arial", fontSize8, FontStyle.Regular)
            frequencyFrame(i).Location = New Point(X + (X + frameWidth) * i, y + 2 * (y + frameHeight) + tempYOffset)
            frequencyFrame(i).Width = frameWidth
            frequencyFrame(i).Height = frameHeight
            frequencyFrame(i).Text = "Digital Input # " & i + 1 & " - Frequency "
        Next
        'Position all Frequency frames
        For i As Integer = 0 To 3
            'add frequencyEnable
            frequencyEnable(i) = New CheckBox
            frequencyFrame(i).Controls.Add(frequencyEnable(i))
            frequencyEnable(i).Location = New Point(10, 15)
            frequencyEnable(i).Text = "Enable"
            frequencyEnable(i).Tag = i
            AddHandler frequencyEnable(i).CheckedChanged, AddressOf frequencyEnableCheckChanged

            'add name
            frequencyNameLabel(i) = New Label
            frequencyFrame(i).Controls.Add(frequencyNameLabel(i))
            frequencyNameLabel(i).Text = "Name"
            frequencyNameLabel(i).Location = New Point(10, 40)
            frequencyNameLabel(i).AutoSize = True

            'add cal scale
            frequencyCalScaleLabel(i) = New Label
            frequencyFrame(i).Controls.Add(frequencyCalScaleLabel(i))
            frequencyCalScaleLabel(i).Text = "Scale (Units/Hz)"
            frequencyCalScaleLabel(i).Location = New Point(10, 65)
            frequencyCalScaleLabel(i).AutoSize = True

            'add in Hz
            frequencyHzLabel1(i) = New Label
            frequencyFrame(i).Controls.Add(frequencyHzLabel1(i))
            frequencyHzLabel1(i).Text = "Frequency (Hz):"
            frequencyHzLabel1(i).Location = New Point(10, 115)
            frequencyHzLabel1(i).AutoSize = True

            frequencyHzLabel2(i) = New Label
            frequencyFrame(i).Controls.Add(frequencyHzLabel2(i))
            frequencyHzLabel2(i).Text = ""
            frequencyHzLabel2(i).Location = New Point(110, 115)
            frequencyHzLabel2(i).AutoSize = True

            'add cal values
            frequencyCalLabel1(i) = New Label
            frequencyFrame(i).Controls.Add(frequencyCalLabel1(i))
            frequencyCalLabel1(i).Text = "Calibrated Value:"
            frequencyCalLabel1(i).Location = New Point(10, 140)
            frequencyCalLabel1(i).AutoSize = True

            frequencyCalLabel2(i) = New Label
            frequencyFrame(i).Controls.Add(frequencyCalLabel2(i))
            frequencyCalLabel2(i).Text = ""
            frequencyCalLabel2(i).Location = New Point(110, 140)
            frequencyCalLabel2(i).AutoSize = True


            'add name
            frequencyNameText(i) = New MyStringBox
            frequencyFrame(i).Controls.Add(frequencyNameText(i))
            frequencyNameText(i).Location = New Point(110, 40)
            frequencyNameText(i).Width = 80
            frequencyNameText(i).TextAlign = HorizontalAlignment.Center
            frequencyNameText(i).Tag = i
            AddHandler frequencyNameText(i).LostFocus, AddressOf frequencyNameTextLostFocus

            'add cal scale
            frequencyCalScaleText(i) = New MyTextBox
            frequencyFrame(i).Controls.Add(frequencyCalScaleText(i))
            frequencyCalScaleText(i).Location = New Point(110, 65)
            frequencyCalScaleText(i).Width = 80
            frequencyCalScaleText(i).TextAlign = HorizontalAlignment.Center
            frequencyCalScaleText(i).Tag = i
            frequencyCalScaleText(i).myMinValue = -1000
            frequencyCalScaleText(i).myMaxValue = 1000
            frequencyCalScaleText(i).myFormat = "F3"

            'add filter
            frequencyFilterLabel(i) = New Label
            frequencyFrame(i).Controls.Add(frequencyFilterLabel(i))
            frequencyFilterLabel(i).Text = "Filter"
            frequencyFilterLabel(i).Location = New Point(10, 90 + LabelToTextBoxOffset)
            frequencyFilterLabel(i).AutoSize = True

            frequencyFilterCombo(i) = New MyComboBox
            frequencyFrame(i).Controls.Add(frequencyFilterCombo(i))
            frequencyFilterCombo(i).Location = New Point(110, 90)
            frequencyFilterCombo(i).Tag = i
            frequencyFilterCombo(i).Width = 80
            frequencyFilterCombo(i).myFormatFlag = TextFormatFlags.HorizontalCenter
            'initialize the filter combo box
            frequencyFilterCombo(i).Items.Clear()
            For j = 0 To UBound(filterTypeArray)
                frequencyFilterCombo(i).Items.Add(filterTypeArray(j))
            Next j

            AddHandler frequencyCalScaleText(i).LostFocus, AddressOf FrequencyCalScaleTextLostFocus
            AddHandler frequencyFilterCombo(i).SelectedIndexChanged, AddressOf frequencyFilterComboSelectedIndexChanged

        Next i
    End Sub

    '    Sub UpdateFrequency
    '
    'This sub makes all the frequency names, filter->index, calscales ect visable unless the names are undefined

    Public Sub UpdateFrequency()
        Dim nameIsDefinedFlag As Boolean
        Dim tempFreqArrayEnable As Byte

        'loop so we can disable all freq controls if DIO is not in the right mode
        For i As Integer = 0 To UBound(engineData.frequencyChannelName)
            'if the DIN is set for freq then enable it, otherwise disable it
            If engineData.digitalInputType(i) = DIGITAL_INPUT_TYPE_FREQUENCY Then
                'determine if the frequecy is enabled, if so check the enable box
                tempFreqArrayEnable = (2 ^ i)
                ' Bit i of frequencyChannelEnable enables input i+1. For example, with i = 2 the
                ' mask is 4, and a stored value of 5 (binary 0101) enables inputs #1 and #3.
                If (engineData.frequencyChannelEnable And tempFreqArrayEnable) <> 0 Then
                    frequencyEnable(i).Checked = True
                Else
                    frequencyEnable(i).Checked = False
                End If
                frequencyFrame(i).Enabled = True
            Else
                frequencyEnable(i).Checked = False
                ' An OFF input keeps its frame enabled so the user can tick Enable on it. Any
                ' other type locks the whole frame.
                If engineData.digitalInputType(i) = DIGITAL_INPUT_TYPE_OFF Then
                    frequencyFrame(i).Enabled = True
                Else
                    frequencyFrame(i).Enabled = False
                End If
            End If

        Next

        'this sub makes all the frequency names, filter->index, calscales ect visable unless the names are undefined
        For i As Integer = 0 To UBound(engineData.frequencyChannelName)
            'if the frequency channel is enabled then make all the controls visable, otherwise disable them
            If frequencyEnable(i).Checked = True Then
                ' The name and scale are reloaded only for enabled channels. Disabled channels
                ' keep their old text but it is hidden.
                nameIsDefinedFlag = True

                'update engineData name string and scale and offset
                engineData.frequencyChannelName(i).nameString = ByteArrayToString(engineData.frequencyChannelName(i).nameArray)
                engineData.frequencyChannelScale(i).calValue = ByteArrayToSingle(engineData.frequencyChannelScale(i).calArray)

                'add more controls and update the values on the screen
                'add name and offset (names only)
                frequencyNameText(i).Text = Trim(engineData.frequencyChannelName(i).nameString)
                frequencyCalScaleText(i).Text = Format(engineData.frequencyChannelScale(i).calValue, "F3")
            Else
                nameIsDefinedFlag = False
            End If
            frequencyCalScaleLabel(i).Visible = nameIsDefinedFlag
            frequencyCalScaleText(i).Visible = nameIsDefinedFlag
            frequencyNameLabel(i).Visible = nameIsDefinedFlag
            frequencyNameText(i).Visible = nameIsDefinedFlag
            frequencyHzLabel1(i).Visible = nameIsDefinedFlag
            frequencyHzLabel2(i).Visible = nameIsDefinedFlag
            frequencyCalLabel1(i).Visible = nameIsDefinedFlag
            frequencyCalLabel2(i).Visible = nameIsDefinedFlag
            frequencyFilterCombo(i).Visible = nameIsDefinedFlag
            frequencyFilterLabel(i).Visible = nameIsDefinedFlag
            ' The filter index is loaded even when the channel's controls are hidden.
            frequencyFilterCombo(i).SelectedIndex = engineData.frequencyChannelFilter(i)
        Next

    End Sub

    '    Sub frequencyEnableCheckChanged
    '
    'This sub looks for a change in the freq enable checkbox
    'we can turn the given frequency on and off and redraw the display
    Private Sub frequencyEnableCheckChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim myCheckbox As CheckBox
        Dim myIndex As Integer
        Dim updateFlag As Boolean = False

        'don't update anything if we are in the setup routine
        If setupFlag = False Then

            myCheckbox = CType(sender, CheckBox)
            myIndex = CType(myCheckbox.Tag, Integer)

            If myCheckbox.Checked = True Then
                ' Only an input whose type is OFF is switched to frequency. An input with any
                ' other type keeps it and no packet is sent. Turning an input on sends the digital
                ' arrays and then the user data; turning one off sends only the user data.
                If (engineData.digitalInputType(myIndex) = DIGITAL_INPUT_TYPE_OFF) Then
                    engineData.digitalInputType(myIndex) = DIGITAL_INPUT_TYPE_FREQUENCY
                    WriteDigitalArrays()
                    updateFlag = True

                End If
            Else
                If (engineData.digitalInputType(myIndex) = DIGITAL_INPUT_TYPE_FREQUENCY) Then
                    engineData.digitalInputType(myIndex) = DIGITAL_INPUT_TYPE_OFF
                    updateFlag = True
                End If
            End If

            'if flag set then we need to send a packet to the engine
            If updateFlag = True Then
                ' The mask is rebuilt from all four boxes, not only the one that changed. For
                ' example, boxes #1 and #4 checked give 1 + 8 = 9. 2 ^ index is a Double that is
                ' narrowed to Byte, and the largest result is 15.
                Dim tempFreqArrayEnable As Byte = 0
                'build up byte
                For index As Integer = 0 To 3
                    If frequencyEnable(index).Checked = True Then
                        tempFreqArrayEnable = tempFreqArrayEnable + (2 ^ index)
                    End If
                Next
                engineData.frequencyChannelEnable = tempFreqArrayEnable
                'send packet to engine
                WriteUserData()
            End If

            'call update routine to figure out which stuff should be visable
            UpdateFrequency()

        End If
    End Sub

    '   Sub userTempCheckChanged
    '
    'This sub looks for a change in the thermistor enable checkbox
    'We need to set the analog 5 and 7 controls to be either temp or regular input
    Private Sub userTempCheckChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim tempByte As Byte

        'don't update anything if we are in the setup routine
        If setupFlag = False Then
            'Write any parameters to engine
            If userTempCheck.Checked = True Then
                tempByte = 1
            Else
                tempByte = 0
            End If

            'can not set analog 5 or 7 as a temp if it is a lambda or baro
            If (engineData.lambda1SensorChannel = 5) Or (engineData.lambda1SensorChannel = 7) Or (engineData.lambda2SensorChannel = 5) Or (engineData.lambda2SensorChannel = 7) _
                Or (engineData.barometerChannel = 6) Or (engineData.barometerChannel = 8) Then
                ' Enabling is refused while either lambda or barometer channel uses one of these
                ' inputs. tempByte is cleared before the compare below, so userTempEnable is not
                ' set to 1. Unchecking the box here raises this handler again with the box off.
                If tempByte = 1 Then
                    tempByte = 0
                    userTempCheck.Checked = False
                    frmMain.myMsgBox("Analog Channel 5 or 7 can not be used as a thermistor while confiured as lambda or barometer!", myMsgBoxType.Ok)
                End If
            End If

            'write out setup block only if change has happened
            If tempByte <> engineData.userTempEnable Then
                engineData.userTempEnable = tempByte
                'Write out setupblock
                WriteSetupBlock()
            End If

            'call update routine to figure out which stuff should be visable
            setupEnable()

        End If
    End Sub

    '   Sub setupEnable
    '
    'This sub looks at userTempEnable to change which controls are enabled/disabled
    Private Sub setupEnable()
        Dim analogTempDisable As Boolean

        'if we are not using thermistors then disable the text boxes
        If engineData.userTempEnable = 0 Then
            analogTempDisable = True
            ' Setting Checked raises userTempCheckChanged. During SetupFrame, setupFlag blocks it.
            ' Afterwards the handler finds tempByte equal to userTempEnable, so no setup block is
            ' sent.
            userTempCheck.Checked = False
        Else
            analogTempDisable = False
            userTempCheck.Checked = True
        End If

        'loop thru 5 and 7 and disable them
        For index As Integer = 4 To 6 Step 2
            ' Indices 4 and 6 are Analog Input #5 and #7. Scale and offset stay hidden in both
            ' modes.
            analogCalOffsetLabel(index).Visible = False
            analogCalOffsetText(index).Visible = False
            analogCalScaleLabel(index).Visible = False
            analogCalScaleText(index).Visible = False
            analogCalButton(index).Visible = analogTempDisable
            analogVoltLabel1(index).Visible = analogTempDisable
            analogVoltLabel2(index).Visible = analogTempDisable
        Next

        For i As Integer = 0 To 2
            user1Combo.Visible = Not analogTempDisable
            user2Combo.Visible = Not analogTempDisable
            user1label(i).Visible = Not analogTempDisable
            user2label(i).Visible = Not analogTempDisable
            user1Button.Visible = Not analogTempDisable
            user2Button.Visible = Not analogTempDisable


            ' In thermistor mode the filter moves down to row 145, the calibrated-value row, which
            ' is hidden in this mode. That leaves row 45 for the sensor combo and rows 70, 95 and
            ' 120 for the three resistance labels.
            If analogTempDisable = False Then
                ' These calls come after the visibility lines so that a sensor type of 0 ends with
                ' its labels hidden. The loop body runs three times, and the last call decides the
                ' final state.
                UpdateUser1()
                UpdateUser2()

                analogFrame(4).Text = "Analog Input #5 - Thermistor "
                analogFrame(6).Text = "Analog Input #7 - Thermistor "
                analogFilterLabel(4).Location = New Point(10, 145 + LabelToTextBoxOffset)
                analogFilterLabel(6).Location = New Point(10, 145 + LabelToTextBoxOffset)
                analogFilterCombo(4).Location = New Point(110, 145)
                analogFilterCombo(6).Location = New Point(110, 145)

                'hide analog cal stuff
                analogCalLabel1(4).Visible = False
                analogCalLabel2(4).Visible = False
                analogCalLabel1(6).Visible = False
                analogCalLabel2(6).Visible = False
                analogCalButton(4).Visible = False
                analogCalButton(6).Visible = False

            Else
                analogFrame(4).Text = "Analog Input #5 "
                analogFrame(6).Text = "Analog Input #7 "
                analogFilterLabel(4).Location = New Point(10, 95 + LabelToTextBoxOffset)
                analogFilterLabel(6).Location = New Point(10, 95 + LabelToTextBoxOffset)
                ' Row 95 is the filter row that SetupAnalog uses (20 + 25 * 3), so the normal
                ' layout is restored.
                analogFilterCombo(4).Location = New Point(110, 95)
                analogFilterCombo(6).Location = New Point(110, 95)

                'show analog cal stuff 
                analogCalLabel1(4).Visible = True
                analogCalLabel2(4).Visible = True
                analogCalLabel1(6).Visible = True
                analogCalLabel2(6).Visible = True
                analogCalButton(4).Visible = True
                analogCalButton(6).Visible = True

            End If
        Next

    End Sub

    '   Sub frequencyFilterComboSelectedIndexChanged
    '
    'This sub looks at the filter selection array
    'We need to send the new data to the EFCM engine
    Private Sub frequencyFilterComboSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim frequencyChannel As Integer = CType(CType(sender, MyComboBox).Tag, Integer)
        ' CByte throws OverflowException for -1, so the combo must have a selection whenever this
        ' fires.
        Dim temp As Byte = CByte(frequencyFilterCombo(frequencyChannel).SelectedIndex)

        'write out setup block only if change has happened
        If engineData.frequencyChannelFilter(frequencyChannel) <> temp Then
            engineData.frequencyChannelFilter(frequencyChannel) = temp
            'Write out setupblock
            WriteSetupBlock()
        End If
    End Sub

    '   Sub analogFilterComboSelectedIndexChanged
    '
    'This sub looks at the filter selection array
    'We need to send the new data to the EFCM engine
    Private Sub analogFilterComboSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' There is no setupFlag test here. When UpdateAnalog sets SelectedIndex from engineData,
        ' the compare below finds no change and nothing is sent.
        Dim analogChannel As Integer = CType(CType(sender, MyComboBox).Tag, Integer)
        Dim temp As Byte = CByte(analogFilterCombo(analogChannel).SelectedIndex)

        'write out setup block only if change has happened
        If engineData.analogChannelFilter(analogChannel) <> temp Then
            engineData.analogChannelFilter(analogChannel) = temp
            'Write out setupblock
            WriteSetupBlock()
        End If
    End Sub

    '   Sub analogCalScaleTextLostFocus
    '
    'This sub looks for a new scale factor when lost the focus of the analogScaleText box.
    Private Sub analogCalScaleTextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim i As Integer
        Dim myTextBox As MyTextBox
        If setupFlag = False Then
            myTextBox = CType(sender, MyTextBox)
            i = CType(myTextBox.Tag, Integer)
            If engineData.analogChannelScale(i).calValue <> analogCalScaleText(i).myValue Then
                engineData.analogChannelScale(i).calValue = analogCalScaleText(i).myValue
                'convert float to byte array
                engineData.analogChannelScale(i).calArray = SingleToByteArray(engineData.analogChannelScale(i).calValue)
                WriteUserData()
            End If
        End If
    End Sub

    '   Sub analogCalOffsetTextLostFocus
    '
    'This sub looks for a new Offset factor when lost the focus of the analogOffsetText box.
    Private Sub analogCalOffsetTextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim i As Integer
        Dim myTextBox As MyTextBox
        If setupFlag = False Then
            myTextBox = CType(sender, MyTextBox)
            i = CType(myTextBox.Tag, Integer)
            If engineData.analogChannelOffset(i).calValue <> analogCalOffsetText(i).myValue Then
                engineData.analogChannelOffset(i).calValue = analogCalOffsetText(i).myValue
                'convert float to byte array
                engineData.analogChannelOffset(i).calArray = SingleToByteArray(engineData.analogChannelOffset(i).calValue)
                WriteUserData()
            End If
        End If
    End Sub

    '   Sub frequencyCalScaleTextLostFocus
    '
    'This sub looks for a new scale factor when lost the focus of the frequencyScaleText box.
    Private Sub FrequencyCalScaleTextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim i As Integer
        Dim myTextBox As MyTextBox
        If setupFlag = False Then
            myTextBox = CType(sender, MyTextBox)
            i = CType(myTextBox.Tag, Integer)
            If engineData.frequencyChannelScale(i).calValue <> frequencyCalScaleText(i).myValue Then
                engineData.frequencyChannelScale(i).calValue = frequencyCalScaleText(i).myValue
                'convert float to byte array
                engineData.frequencyChannelScale(i).calArray = SingleToByteArray(engineData.frequencyChannelScale(i).calValue)
                WriteUserData()
            End If
        End If
    End Sub

    '   Sub analogNameTextLostFocus
    '
    'This sub looks for a change when the focus leaves the analog name edit.
    'If it is different then send out a user packet and also set the form up to be updated.
    '
    Private Sub analogNameTextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim i As Integer
        Dim name As String
        Dim myTextBox As MyStringBox
        If setupFlag = False Then

            myTextBox = CType(sender, MyStringBox)
            i = CType(myTextBox.Tag, Integer)
            name = myTextBox.Text

            name = Trim(name)
            ' Names are held at exactly 8 characters. "Oil" is padded by pad to 8, and
            ' "OilPressure" is cut to "OilPress".
            If Len(name) < 8 Then
                name = pad(name, 8)
            Else
                name = Microsoft.VisualBasic.Left(name, 8)
            End If
            'check for a blank text box
            If Trim(name) = "" Then
                frmMain.myMsgBox("Please Enter at least 1 character!", myMsgBoxType.Ok)
                analogNameText(i).Text = engineData.analogChannelName(i).nameString
            Else
                ' The padded 8-character name is compared with the stored nameString, so a change
                ' that only adds or removes trailing blanks counts as no change.
                If engineData.analogChannelName(i).nameString <> name Then
                    engineData.analogChannelName(i).nameString = name
                    engineData.analogChannelName(i).nameArray = StringToByteArray(name)
                    WriteUserData()
                    'check to see if data acquisition setup form is open or not
                    If frmDataAcquisitionChannel.Visible = True Then
                        frmDataAcquisitionChannel.updateValues()
                    End If
                    For temp As Integer = 0 To UBound(frmMain.frmDisplayArray)
                        ' Only display windows that are visible rebuild their name arrays here.
                        If frmMain.frmDisplayArray(temp).Visible = True Then
                            frmMain.frmDisplayArray(temp).createDisplayNameArray()
                        End If
                    Next temp
                End If
                'trim string just in case someone forgets the truncation function somewhere else
                analogNameText(i).Text = Trim(name)
            End If
            ' This runs on every lost focus after setup, including refused and unchanged names.
            updateAllFormsWithUserNames()
        End If
    End Sub

    '   Sub frequencyNameTextLostFocus
    '
    'This sub looks for a change when the focus leaves the frequency name edit.
    'If it is different then send out a user packet and also set the form up to be updated.
    Private Sub frequencyNameTextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim i As Integer
        Dim name As String
        Dim myTextBox As TextBox
        If setupFlag = False Then

            myTextBox = CType(sender, TextBox)
            i = CType(myTextBox.Tag, Integer)
            name = myTextBox.Text
            name = Trim(name)
            If Len(name) < 8 Then
                name = pad(name, 8)
            Else
                name = Microsoft.VisualBasic.Left(name, 8)
            End If
            'check for a blank text box
            If Trim(name) = "" Then
                frmMain.myMsgBox("Please Enter at least 1 character!", myMsgBoxType.Ok)
                frequencyNameText(i).Text = engineData.frequencyChannelName(i).nameString
            Else
                ' Here only the data acquisition channel form is refreshed after a frequency name
                ' change.
                If engineData.frequencyChannelName(i).nameString <> name Then
                    engineData.frequencyChannelName(i).nameString = name
                    engineData.frequencyChannelName(i).nameArray = StringToByteArray(name)
                    WriteUserData()
                    'check to see if data acquisition setup form is open or not
                    If frmDataAcquisitionChannel.Visible = True Then
                        frmDataAcquisitionChannel.updateValues()
                    End If
                End If
                'trim string just in case someone forgets the truncation function somewhere else
                frequencyNameText(i).Text = Trim(name)
            End If

        End If
    End Sub


    '   Sub SetupUser2
    '
    'Now lets add the Analog inputs for user thermistors.
    '
    Private Sub SetupUser2()
        Dim yOffset As Integer
        Dim xOffset As Integer
        Dim j As Integer
        Dim i As Integer
        '
        'create the combo
        user2Combo = New MyComboBox
        analogFrame(6).Controls.Add(user2Combo)
        user2Combo.Location = New Point(10, 20)
        user2Combo.Width = analogFrame(6).Width - 20
        user2Combo.myFormatFlag = TextFormatFlags.HorizontalCenter
        user2Combo.Items.Clear()
        For i = 0 To UBound(tempSensorArray) 'Intialize User 2 Type Combo Box
            user2Combo.Items.Add(tempSensorArray(i).ToString)
        Next
        ' SelectedIndex is set before AddHandler, so loading the stored type does not raise the
        ' change handler. A stored type outside tempSensorArray throws
        ' ArgumentOutOfRangeException.
        user2Combo.SelectedIndex = engineData.user2TempSensorType 'Initialize setting to current setting
        AddHandler user2Combo.SelectedIndexChanged, AddressOf User2ComboSelectedIndexChanged

        'Add Control for User2 Name
        For j = 0 To 2
            user2label(j) = New Label
            analogFrame(6).Controls.Add(user2label(j))
            user2label(j).AutoSize = True
        Next
        'Create User 2 Calibrate Button
        user2Button = New Button
        analogFrame(6).Controls.Add(user2Button)
        With user2Button
            .Width = 60
            .Text = "Calibrate"
            AddHandler .Click, AddressOf user2ButtonClick
        End With
        'Position Components
        yOffset = 20
        xOffset = 25
        user2Combo.Location = New Point(10, yOffset + xOffset)
        user2Combo.Width = analogFrame(4).Width - 20

        For j = 0 To 2
            ' The labels sit at 20 + 25 * (j + 2), which gives rows 70, 95 and 120, just below the
            ' combo at 45.
            user2label(j).Location = New Point(10, yOffset + xOffset * (j + 2) + LabelToTextBoxOffset)
        Next
        ' The button is right-aligned in the frame at x = 200 - 60 - 5 = 135 and level with the
        ' middle label.
        user2Button.Location = New Point(analogFrame(6).Width - user2Button.Width - 5, user2label(1).Top - 2)

    End Sub
    '   Sub SetupUser1
    '
    'Now lets add the optional Thermistor Analog Inputs
    '
    Private Sub SetupUser1()
        Dim yOffset As Integer
        Dim xOffset As Integer
        Dim j As Integer
        Dim i As Integer
        '
        'create the combo
        user1Combo = New MyComboBox
        analogFrame(4).Controls.Add(user1Combo)
        user1Combo.myFormatFlag = TextFormatFlags.HorizontalCenter
        user1Combo.Items.Clear()
        For i = 0 To UBound(tempSensorArray) 'Intialize User 1 Type Combo Box
            user1Combo.Items.Add(tempSensorArray(i).ToString)
        Next
        ' As with user2Combo, SelectedIndex is loaded before the handler is attached, so loading
        ' the stored type does not raise it.
        user1Combo.SelectedIndex = engineData.user1TempSensorType 'Initialize setting to current setting
        AddHandler user1Combo.SelectedIndexChanged, AddressOf User1ComboSelectedIndexChanged

        'Add Control for User1 Name
        For j = 0 To 2
            user1label(j) = New Label
            analogFrame(4).Controls.Add(user1label(j))
            user1label(j).AutoSize = True
        Next
        'Create User 1 Calibrate Button
        user1Button = New Button
        analogFrame(4).Controls.Add(user1Button)
        With user1Button
            .Width = 60
            .Text = "Calibrate"
            AddHandler .Click, AddressOf user1ButtonClick
        End With
        'Position Components
        yOffset = 20
        xOffset = 25
        user1Combo.Location = New Point(10, yOffset + xOffset)
        user1Combo.Width = analogFrame(4).Width - 20

        For j = 0 To 2
            user1label(j).Location = New Point(10, yOffset + xOffset * (j + 2) + LabelToTextBoxOffset)
        Next
        user1Button.Location = New Point(analogFrame(4).Width - user1Button.Width - 5, user1label(1).Top - 2)

    End Sub

    Private Sub User1ComboSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If setupFlag = False Then
            ' UpdateUser1 sets SelectedIndex again and so raises this handler once more. This test
            ' then finds no change and nothing more is sent.
            If engineData.user1TempSensorType <> user1Combo.SelectedIndex Then
                'A change has been made
                engineData.user1TempSensorType = user1Combo.SelectedIndex 'Set Temp type to new value

                'No change to setup values - the user wants to change the table values.
                'Load Defualt group for new thermister type
                pickThermistorResistance(engineData.user1TempSensorType, 2)
                'compute temp-to-resistance look up table
                ComputeTemperatureArray(engineData.user1TempSensorType, 2)

                ' Slot 2 of the resistance and temperature tables belongs to user 1 (Analog #5).
                ' The defaults and the table are both recomputed before the table is sent, and the
                ' setup block follows it.
                WriteTemperatureArray(2)
                WriteSetupBlock() 'Send New setting to Monitor
            End If
            UpdateUser1() 'Update Screen
        End If
    End Sub

    Private Sub User2ComboSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If setupFlag = False Then
            If engineData.user2TempSensorType <> user2Combo.SelectedIndex Then
                'A change has been made
                engineData.user2TempSensorType = user2Combo.SelectedIndex 'Set Temp type to new value

                'No change to setup values - the user wants to change the table values.
                'Load Defualt group for new thermister type
                pickThermistorResistance(engineData.user2TempSensorType, 3)
                'compute temp-to-resistance look up table
                ComputeTemperatureArray(engineData.user2TempSensorType, 3)

                ' Slot 3 belongs to user 2 (Analog #7). The order is the same as for user 1.
                WriteTemperatureArray(3)
                WriteSetupBlock() 'Send New setting to Monitor
            End If
            UpdateUser2() 'Update Screen

        End If
    End Sub
    Private Sub User1TextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim tag As Integer
        Dim temp As UInt16
        Dim holdResistance As UInt16
        Dim index As Integer
        Dim tempFlag As Boolean
        Dim myTextBox As MyTextBox
        If setupFlag = False Then
            myTextBox = CType(sender, MyTextBox)
            tag = CType(myTextBox.Tag, Integer)
            Select Case tag
                'Pointer at Resistance numbers
                Case 0, 1, 2
                    index = tag
                    temp = Convert.ToUInt16(myTextBox.SingleValue) 'New value
                    holdResistance = engineData.tempSensorResistance(2, index) 'Save current value for error trapping
                    If temp <> engineData.tempSensorResistance(2, index) Then
                        engineData.tempSensorResistance(2, index) = temp
                        WriteSetupBlock() 'Send New setting to Monitor
                        'Compute New Time-Resistance array
                        tempFlag = ComputeTemperatureArray(engineData.user1TempSensorType, 2)
                        If tempFlag = True Then
                            WriteTemperatureArray(2)        'Write new array if error did not occur up to engine
                        Else
                            engineData.tempSensorResistance(2, index) = holdResistance         'Put old values back in array
                            WriteSetupBlock()      'Write new array to engine
                            UpdateUser1()       'Update Screen data positions and other items
                        End If

                    End If

                Case Else
                    'I am not sure I will ever see this message.
                    MsgBox("Not Defined")
            End Select
        End If

    End Sub

    Private Sub User2TextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim tag As Integer
        Dim temp As UInt16
        Dim holdResistance As UInt16
        Dim index As Integer
        Dim tempFlag As Boolean
        Dim myTextBox As MyTextBox
        If setupFlag = False Then
            myTextBox = CType(sender, MyTextBox)
            tag = CType(myTextBox.Tag, Integer)
            Select Case tag
                'Pointer at Resistance numbers
                Case 0, 1, 2
                    index = tag
                    temp = Convert.ToUInt16(myTextBox.SingleValue) 'New value
                    holdResistance = engineData.tempSensorResistance(3, index) 'Save current value for error trapping
                    If temp <> engineData.tempSensorResistance(3, index) Then
                        engineData.tempSensorResistance(3, index) = temp
                        WriteSetupBlock() 'Send New setting to Monitor
                        'Compute New Time-Resistance array
                        tempFlag = ComputeTemperatureArray(engineData.user2TempSensorType, 3)
                        If tempFlag = True Then
                            WriteTemperatureArray(3)        'Write new array if error did not occur up to engine
                        Else
                            engineData.tempSensorResistance(3, index) = holdResistance         'Put old values back in array
                            WriteSetupBlock()      'Write new array to engine
                            UpdateUser2()       'Update Screen data positions and other items
                        End If

                    End If

                Case Else
                    'I am not sure I will ever see this message.
                    MsgBox("Not Defined")
            End Select
        End If

    End Sub

    Private Sub UpdateUser1()
        Dim tempFlag As Boolean
        Dim j As Integer
        user1Combo.Visible = True

        If engineData.user1TempSensorType = 0 Then
            tempFlag = False
        Else
            tempFlag = True
        End If

        For j = 0 To 2
            user1label(j).Visible = tempFlag
        Next

        If engineData.systemTempType = 0 Then 'Convert to F
            ' The three points are the same in either unit: 0, 20 and 80 C are 32, 68 and 176 F.
            ' Only the wording changes with systemTempType.
            user1label(0).Text = " 32 (" & myDegChar & "F) ~ " & EcuUnitsToTempResistance(engineData.tempSensorResistance(2, 0)) & " Ohms"
            user1label(1).Text = " 68 (" & myDegChar & "F) ~ " & EcuUnitsToTempResistance(engineData.tempSensorResistance(2, 1)) & " Ohms"
            user1label(2).Text = "176 (" & myDegChar & "F) ~ " & EcuUnitsToTempResistance(engineData.tempSensorResistance(2, 2)) & " Ohms"
        Else
            user1label(0).Text = " 0 (" & myDegChar & "C) ~ " & EcuUnitsToTempResistance(engineData.tempSensorResistance(2, 0)) & " Ohms"
            user1label(1).Text = "20 (" & myDegChar & "C) ~ " & EcuUnitsToTempResistance(engineData.tempSensorResistance(2, 1)) & " Ohms"
            user1label(2).Text = "80 (" & myDegChar & "C) ~ " & EcuUnitsToTempResistance(engineData.tempSensorResistance(2, 2)) & " Ohms"
        End If
        user1Combo.SelectedIndex = engineData.user1TempSensorType

        ' Labels are visible for any type other than 0, but enabled only for type 1.
        If engineData.user1TempSensorType = 1 Then
            tempFlag = True
        Else
            tempFlag = False
        End If
        For j = 0 To 2
            user1label(j).Enabled = tempFlag
        Next

    End Sub

    Private Sub UpdateUser2()
        Dim tempFlag As Boolean
        Dim j As Integer

        If engineData.user2TempSensorType = 0 Then
            tempFlag = False
        Else
            tempFlag = True
        End If

        For j = 0 To 2
            user2label(j).Visible = tempFlag
        Next

        If engineData.systemTempType = 0 Then 'Convert to F
            user2label(0).Text = " 32 (" & myDegChar & "F) ~ " & EcuUnitsToTempResistance(engineData.tempSensorResistance(3, 0)) & " Ohms"
            user2label(1).Text = " 68 (" & myDegChar & "F) ~" & EcuUnitsToTempResistance(engineData.tempSensorResistance(3, 1)) & " Ohms"
            user2label(2).Text = "176 (" & myDegChar & "F) ~" & EcuUnitsToTempResistance(engineData.tempSensorResistance(3, 2)) & " Ohms"
        Else
            user2label(0).Text = " 0 (" & myDegChar & "C) ~" & EcuUnitsToTempResistance(engineData.tempSensorResistance(3, 0)) & " Ohms"
            user2label(1).Text = "20 (" & myDegChar & "C) ~" & EcuUnitsToTempResistance(engineData.tempSensorResistance(3, 1)) & " Ohms"
            user2label(2).Text = "80 (" & myDegChar & "C) ~" & EcuUnitsToTempResistance(engineData.tempSensorResistance(3, 2)) & " Ohms"
        End If
        user2Combo.SelectedIndex = engineData.user2TempSensorType

        If engineData.user2TempSensorType = 1 Then
            tempFlag = True
        Else
            tempFlag = False
        End If
        For j = 0 To 2
            user2label(j).Enabled = tempFlag
        Next

    End Sub

    Private Sub user1ButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        ' frmSensor1 takes the table slot from the global thermistorCalIndex, so it must be set
        ' before the dialog opens.
        thermistorCalIndex = 2
        frmSensor1.ShowDialog(Me)
        UpdateUser1()
    End Sub
    Private Sub user2ButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Slot 3 selects the user 2 table for the shared calibration dialog.
        thermistorCalIndex = 3
        frmSensor1.ShowDialog(Me)
        UpdateUser2()
    End Sub
    Private Sub analogCalButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        'create a new form instance
        Dim form1 As frmSetupUserData1
        Dim analogChannel As Byte
        Dim analogName As String

        analogChannel = CByte(CType(sender, System.Windows.Forms.Button).Tag)
        ' The dialog receives the channel number taken from the button Tag and the current
        ' 8-character name.
        analogName = engineData.analogChannelName(analogChannel).nameString
        'show the new form
        form1 = New frmSetupUserData1(analogChannel, analogName)
        form1.ShowDialog(Me)
        updateAllFormsWithUserNames()
        ' A form shown with ShowDialog is not disposed when it closes, so it is disposed here
        ' after the names have been refreshed.
        form1.Dispose()

    End Sub

End Class
