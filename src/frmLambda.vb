''' <summary>
''' Shows and edits the closed-loop lambda/AFR control settings held in the shared engineData
''' record, and displays live control status in a two-column grid. SetupWindow restores the saved
''' window placement and, on its first call only, builds every control through SetupFrame and
''' setupDataGrid. updateValues then converts engineData fields from ECU units into display units
''' for the 25 text boxes, labels, combo and injector checkboxes. When a text box loses focus or a
''' checkbox or combo changes, the handler converts the entry back to ECU units, stores it only if
''' it differs, and calls writeLambda or writeSetupBlock. setupFlag stays True until the first
''' SetupWindow finishes, and updateValues raises it briefly, so programmatic changes are not
''' written back. displayLambdaPosition fills the grid's value column from realTimeData and
''' compFactors.
''' </summary>
Public Class frmLambda
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Index into the shared saveWindow array for this form's placement, set to FormEnum.Lambda in
    ''' the constructor.
    ''' </summary>
    Private windowNumber As Integer
    ''' <summary>
    ''' True from construction until the end of the first SetupWindow, and also while updateValues
    ''' sets the injector checkboxes. Every change handler exits at once while it is True, so
    ''' filling controls from engineData never triggers a write back.
    ''' </summary>
    Private setupFlag As Boolean
    ''' <summary>
    ''' Twenty-five edit boxes, 0 to 24, whose array index is also stored in Tag and selects the
    ''' Select Case branch in myTextBoxLostFocus. Boxes 0, 1, 2, 17 and 18 are hidden in SetupFrame
    ''' but are still filled by updateValues.
    ''' </summary>
    Private myText(24) As MyTextBox
    Private myLabel(24) As Label
    Private myCheckBox As CheckBox
    ''' <summary>
    ''' Four group frames. Index 0 holds the STF fields and the Configure button, 1 the LTF fields,
    ''' 2 the enable conditions and 3 the Lambda #2 injector mapping.
    ''' </summary>
    Private myFrame(3) As MyFrameBox
    Private LambdaSensorCombo As MyComboBox
    Private LambdaChannelCombo As MyComboBox
    Private dataGrid As simpleGrid
    Private infoText As TextBox

    ''' <summary>
    ''' Row indexes into dataGrid. Column 0 holds the row caption and column 1 the live value, and
    ''' the 13 rows 0 to 12 match RowCount in setupDataGrid.
    ''' </summary>
    Private Const DATA_ROW_STATE As Integer = 0
    Private Const DATA_ROW_RPM As Integer = 1
    Private Const DATA_ROW_LOAD As Integer = 2
    Private Const DATA_ROW_LOAD_RATE As Integer = 3
    Private Const DATA_ROW_COOLANT_TEMP As Integer = 4
    Private Const DATA_ROW_START_TIME As Integer = 5
    Private Const DATA_ROW_TRANSPORT As Integer = 6
    Private Const DATA_ROW_LAMBDA_TARGET As Integer = 7
    Private Const DATA_ROW_LAMBDA_1 As Integer = 8
    Private Const DATA_ROW_STF_1 As Integer = 9
    Private Const DATA_ROW_LAMBDA_2 As Integer = 10
    Private Const DATA_ROW_STF_2 As Integer = 11
    Private Const DATA_ROW_LTF As Integer = 12

    ''' <summary>
    ''' Eight checkboxes. Box J stands for bit J of engineData.lambda2InjectorMapping, so box 0 is
    ''' value 1 and box 7 is value 128.
    ''' </summary>
    Private injectorMappingCheckBox(7) As CheckBox
    Private injectorMappingLabel As Label

    Private sensorFrame As MyFrameBox
    Private sensorLabel As Label
    Private sensorCombo As MyComboBox

    ''' <summary>
    ''' Labelled Configure and placed over the slot of text box 4, which updateValues hides. A click
    ''' opens frmLambda2.
    ''' </summary>
    Private transportButton As Button

    '**********************************************************************************************************
    '**********************************************************************************************************
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        windowNumber = FormEnum.Lambda
        ' Starts True so that SetupWindow knows the controls have not been built yet and the
        ' handlers ignore events raised while they are being filled.
        setupFlag = True

    End Sub
    '**********************************************************************************************************
    '**********************************************************************************************************
    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' Records in the shared windowWithFocus that this form is active; Deactivate resets it to
        ' 0.
        windowWithFocus = FormEnum.Lambda
    End Sub
    '**********************************************************************************************************
    '**********************************************************************************************************
    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        windowWithFocus = 0
    End Sub
    '**********************************************************************************************************
    '**********************************************************************************************************
    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Only a user close clears the saved open flag. A close for any other reason leaves the
        ' window recorded as open, so it can be reopened later.
        If (e.CloseReason = CloseReason.UserClosing) Then
            saveWindow(windowNumber).open = False
        End If
        ' The window state is saved on every close, whatever the reason.
        saveWindow(windowNumber).windowState = Me.WindowState
        ' With overrideDisposeFlag set, the close is cancelled and the form is only hidden. The
        ' instance and its controls survive, and a later SetupWindow skips SetupFrame because
        ' setupFlag is already False.
        If (overrideDisposeFlag = True) Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub
    '**********************************************************************************************************
    '**********************************************************************************************************
    Public Sub SetupWindow()
        saveWindow(windowNumber).open = True
        ' Position is restored only in the Normal state. The client size is set to 870 by 450
        ' here, before SetupFrame, because SetupFrame sizes infoText from Me.ClientSize.Height.
        If (Me.WindowState = FormWindowState.Normal) Then
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
            Me.ClientSize = New System.Drawing.Size(870, 450)
        End If
        ' The saved state is applied after the position, so a maximized window still has the
        ' restored normal bounds to return to.
        Me.WindowState = saveWindow(windowNumber).windowState
        Me.Visible = True
        Me.Text = "Closed Loop Lambda/AFR Control"

        ' The controls are built only once. Repeat calls, for example after the form was hidden,
        ' only refresh the values.
        If (setupFlag = True) Then
            SetupFrame()
        End If

        ' Runs while setupFlag is still True on the first call, so filling the controls raises no
        ' writes. The flag is cleared only afterwards, in the next step.
        updateValues()

        setupFlag = False
    End Sub
    '**********************************************************************************************************
    '**********************************************************************************************************
    Public Sub SaveFormPosition()
        ' Bounds are stored only in the Normal state, so maximized or minimized bounds never
        ' replace the saved placement.
        If (Me.WindowState = FormWindowState.Normal) Then
            saveWindow(windowNumber).top = Me.Top
            saveWindow(windowNumber).left = Me.Left
            saveWindow(windowNumber).width = Me.Width
            saveWindow(windowNumber).height = Me.Height
        End If
    End Sub
    '**********************************************************************************************************
    '**********************************************************************************************************
    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        ' Saves the new size and position when a resize or move ends, then repaints.
        SaveFormPosition()
        Me.Refresh()
    End Sub
    '**********************************************************************************************************
    '**********************************************************************************************************
    Private Sub SetupFrame()
        Dim I As Integer
        Dim J As Integer

        ' The enable checkbox goes first because the grid is laid out relative to its Bottom.
        myCheckBox = New CheckBox
        Me.Controls.Add(myCheckBox)
        AddHandler myCheckBox.CheckedChanged, AddressOf myCheckBox_CheckChanged
        myCheckBox.Text = "Enable Lambda/AFR Control"
        myCheckBox.AutoSize = True

        ' All four frames are created and added before any layout, because later steps place
        ' frames relative to each other's Left, Right and Bottom.
        For I = 0 To UBound(myFrame)
            myFrame(I) = New MyFrameBox
            Me.Controls.Add(myFrame(I))
            myFrame(I).Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)
        Next

        ' The grid must exist before the next lines, since the grid, frame 0 and infoText are all
        ' placed from its position and size.
        setupDataGrid()

        myCheckBox.Location = New Point(10, 10)
        dataGrid.Location = New Point(10, myCheckBox.Bottom + 10)

        For I = 0 To UBound(myLabel)
            myLabel(I) = New Label
            myLabel(I).AutoSize = True
            myLabel(I).Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)
            myText(I) = New MyTextBox
            myText(I).TextAlign = HorizontalAlignment.Center
            myText(I).Tag = I
            myFrame(0).Controls.Add(myText(I))
            AddHandler myText(I).LostFocus, AddressOf myTextBoxLostFocus
        Next

        '----------------------------------------
        ' frame #1
        '----------------------------------------
        transportButton = New Button
        ' The button goes in frame 0 next to the STF fields; its final position is set after the
        ' frame 0 rows are laid out.
        myFrame(0).Controls.Add(transportButton)
        transportButton.Text = "Configure"
        AddHandler transportButton.Click, AddressOf transportButton_Click

        myFrame(0).Text = "STF Event "
        ' Layout chain: frame 0 sits right of the grid at y 10, and frame 1 sits below it.
        ' Example: frame 0 is 175 high, so frame 1's top is 10 + 175 + 10 = 195.
        myFrame(0).Location = New Point(dataGrid.Right + 10, 10)
        myFrame(0).Size = New Point(290, 175)

        '----------------------------------------
        ' frame #2
        '----------------------------------------
        myFrame(1).Text = "LTF Event "
        myFrame(1).Location = New Point(myFrame(0).Left, myFrame(0).Bottom + 10)
        myFrame(1).Size = New Point(myFrame(0).Width, 175)

        '----------------------------------------
        ' frame #3
        '----------------------------------------
        myFrame(2).Text = "Closed Loop Enables "
        ' Frame 2 forms a second column to the right of frame 0, with the same width of 290
        ' because frame 1 copied frame 0's width.
        myFrame(2).Location = New Point(myFrame(0).Right + 10, myFrame(0).Top)
        myFrame(2).Size = New Point(myFrame(1).Width, 250)

        '----------------------------------------
        ' frame #4
        '----------------------------------------
        myFrame(3).Text = "Lambda #2 Setup"
        ' Frame 3 sits below frame 2: frame 2 is 250 high, so frame 3's top is 10 + 250 + 10 =
        ' 270.
        myFrame(3).Location = New Point(myFrame(2).Left, myFrame(2).Bottom + 10)
        myFrame(3).Size = New Point(myFrame(2).Width, 125)

        '-----------------------------------------------------------------------------
        ' Setup labels
        '-----------------------------------------------------------------------------
        myLabel(0).Text = "Lambda at 0V"
        myLabel(1).Text = "Lambda at 5V"
        myLabel(2).Text = "Voltage at (lambda=1.00)"
        myLabel(3).Text = "Response Time (ms)"
        myLabel(4).Text = "Transport Delay (rev)"
        myLabel(5).Text = "STF Step Size per Event (%)"
        myLabel(6).Text = "Max STF (%)"
        ' Label 11 is set here, but updateValues replaces it with the lambda or AFR wording
        ' according to engineData.lambdaDisplayType.
        myLabel(11).Text = "Lambda Deadband (lambda)"
        myLabel(7).Text = "STF Deadband (%)"
        myLabel(8).Text = "Max LTF (%)"
        myLabel(9).Text = "STF Events per LTF Event"
        myLabel(10).Text = "LTF Step Size per Event (%)"
        myLabel(15).Text = "Gain"
        myLabel(12).Text = "Max Positive TPS Rate (%/sec)"

        ' The temperature unit suffix follows systemTempType: 0 gives degrees F, any other value
        ' gives degrees C. updateValues repeats this choice so the labels follow later unit
        ' changes.
        If (engineData.systemTempType = 0) Then
            myLabel(13).Text = "Min Coolant Temperature (" & myDegChar & "F)"
            myLabel(14).Text = "Min Coolant Temperature (" & myDegChar & "F)"
        Else
            myLabel(13).Text = "Min Coolant Temperature (" & myDegChar & "C)"
            myLabel(14).Text = "Min Coolant Temperature (" & myDegChar & "C)"
        End If

        myLabel(16).Text = "Startup Time (sec)"
        myLabel(19).Text = "Min Load (%)"
        myLabel(20).Text = "Max Load (%)"
        myLabel(21).Text = "Min RPM"
        myLabel(22).Text = "Max RPM"
        myLabel(23).Text = "Max Negative TPS Rate (%/sec)"
        myLabel(24).Text = "Enable Delay Time (sec)"

        myLabel(17).Text = "Low Out Of Range Volts"
        myLabel(18).Text = "High Out of Range Volts"

        ' define the active numbers
        Dim ActiveChoices() As Byte = {0, 1, 2, 17, 18}
        ' W is just an alias of the current index list; each block below lays out the controls
        ' whose indexes it lists.
        Dim W() As Byte = ActiveChoices
        Dim K As Integer

        ' hide the label and text box
        For I = 0 To UBound(W)
            K = W(I)
            myLabel(K).Visible = False
            myText(K).Visible = False
        Next I

        '------------
        ' frame #1
        '------------
        Dim S As Integer
        ActiveChoices = {3, 4, 5, 6, 11, 15}
        W = ActiveChoices
        S = 0
        For I = 0 To UBound(W)
            K = W(I)
            If (I = 1) Then S = 4
            myFrame(0).Controls.Add(myLabel(K))
            myFrame(0).Controls.Add(myText(K))
            myLabel(K).Location = New Point(10, 20 + (I * 25) + S)
            myText(K).Location = New Point(170, 20 + (I * 25) + S)
        Next
        ' The button is centred on the slot of box 4 and made S pixels taller. Example: box 4 at y
        ' 49 gives a button top of 49 - 4/2 = 47, extending 2 px past the box at each edge.
        transportButton.Location = New Point(myText(4).Location.X, CInt(myText(4).Location.Y - S / 2))
        transportButton.Size = New Point(myText(4).Width, myText(4).Height + S)

        '------------
        ' frame #2
        '------------
        ActiveChoices = {7, 8, 9, 10, 14}
        W = ActiveChoices
        For I = 0 To UBound(W)
            K = W(I)
            myFrame(1).Controls.Add(myLabel(K))
            myFrame(1).Controls.Add(myText(K))
            myLabel(K).Location = New Point(10, 20 + (I * 25))
            myText(K).Location = New Point(170, 20 + (I * 25))
        Next

        '------------
        ' frame #3
        '------------
        ActiveChoices = {12, 23, 13, 16, 19, 20, 21, 22, 24}
        W = ActiveChoices
        For I = 0 To UBound(W)
            K = W(I)
            myFrame(2).Controls.Add(myLabel(K))
            myFrame(2).Controls.Add(myText(K))
            myLabel(K).Location = New Point(10, 20 + (I * 25))
            myText(K).Location = New Point(170, 20 + (I * 25))
            myText(K).TabIndex = 100 + I
        Next

        '-----------------------------------------
        ' setup text window
        '-----------------------------------------
        infoText = New TextBox
        Me.Controls.Add(infoText)
        With infoText
            .Multiline = True
            .ScrollBars = ScrollBars.Vertical
            .ReadOnly = True
            .TabStop = False
            .Location = New Point(dataGrid.Left, dataGrid.Bottom + 10)
            ' infoText fills the height left under the grid, with 10 px above and 10 px below:
            ' ClientSize.Height - dataGrid.Bottom - 20.
            .Size = New Point(dataGrid.Width, Me.ClientSize.Height - dataGrid.Bottom - 20)
        End With

        '---------------------------------------------------------------------------------------
        ' setup Lambda #2 frame
        '---------------------------------------------------------------------------------------
        injectorMappingLabel = New Label
        myFrame(3).Controls.Add(injectorMappingLabel)
        With injectorMappingLabel
            .Text = "Select the injector drivers that control Lambda #2."
            .Location = New Point(10, 15)
            .Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)
            .AutoSize = True
        End With

        I = injectorMappingLabel.Bottom + 10
        For J = 0 To UBound(injectorMappingCheckBox)
            injectorMappingCheckBox(J) = New CheckBox
            myFrame(3).Controls.Add(injectorMappingCheckBox(J))
            With injectorMappingCheckBox(J)
                .Text = "Injector #" & J + 1
                .Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)
                .AutoSize = True
                ' Two columns of four: drivers 1 to 4 at x 10 and drivers 5 to 8 at x 150.
                ' Example: J = 5 gives x 150, y = baseline + (5 - 4) * 20.
                If (J < 4) Then
                    .Location = New Point(10, I + (J * 20))
                Else
                    .Location = New Point(150, I + ((J - 4) * 20))
                End If
                ' Tag holds the bit number, but the handler rebuilds the whole byte from all eight
                ' boxes and does not read Tag.
                .Tag = J
                AddHandler .CheckedChanged, AddressOf injectorMappingCheckBox_checkedChanged
            End With
        Next

        '---------------------------------------------------------------------------------------
        ' setup Sensor frame
        '---------------------------------------------------------------------------------------
        sensorFrame = New MyFrameBox
        Me.Controls.Add(sensorFrame)

        sensorLabel = New Label
        sensorFrame.Controls.Add(sensorLabel)
        With sensorLabel
            .Text = "Temperature Sensor"
            .Location = New Point(10, 15)
            .Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)
            .AutoSize = True
        End With

        sensorCombo = New MyComboBox
        sensorFrame.Controls.Add(sensorCombo)
        With sensorCombo
            .Width = 100
            .MyFormatFlag = TextFormatFlags.HorizontalCenter
            AddHandler .SelectedIndexChanged, AddressOf sensorComboSelectedIndexChanged
            ' The combo sits at the same x of 170 as the text boxes and is shifted up by
            ' LabelToTextBoxOffset from the label's y of 15, so the two line up.
            .Location = New Point(170, 15 - LabelToTextBoxOffset)
        End With

        ' The sensor frame sits below frame 1 at frame 1's width, with a fixed height of 60.
        sensorFrame.Location = New Point(myFrame(1).Left, myFrame(1).Bottom + 10)
        sensorFrame.Size = New Point(myFrame(1).Width, 60)

    End Sub
    '********************************************************************************************************************
    '********************************************************************************************************************
    Private Sub sensorComboSelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)

        ' Ignored during setup. Later, the SelectedIndex set in updateValues reaches the next
        ' check and exits because it equals the stored value.
        If (setupFlag = True) Then
            Exit Sub
        End If

        If (sensorCombo.SelectedIndex = engineData.lambdaTempSensorType) Then
            Exit Sub
        End If
        ' A write happens only for a real user change. SelectedIndex must be 0 or more here,
        ' because CByte rejects -1.
        engineData.lambdaTempSensorType = CByte(sensorCombo.SelectedIndex)
        writeLambda()
    End Sub

    '********************************************************************************************************************
    '********************************************************************************************************************
    Public Sub updateValues()
        Dim byteValue As Byte
        Dim spValue As Single
        Dim I As Integer
        Dim J As Integer
        Dim enableState As Boolean

        ' set the correct deadband label - lambda or AFR
        If (engineData.lambdaDisplayType = 0) Then
            myLabel(11).Text = "Lambda Deadband (lambda)"
        Else
            myLabel(11).Text = "AFR Deadband (AFR)"
        End If

        ' set the temperature label
        If (engineData.systemTempType = 0) Then
            myLabel(13).Text = "Min Coolant Temperature (" & myDegChar & "F)"
            myLabel(14).Text = "Min Coolant Temperature (" & myDegChar & "F)"
        Else
            myLabel(13).Text = "Min Coolant Temperature (" & myDegChar & "C)"
            myLabel(14).Text = "Min Coolant Temperature (" & myDegChar & "C)"
        End If

        ' The load captions and the conversion used for boxes 19 and 20 both depend on loadType.
        ' For MAP, systemPressureType picks psi when it is 0 and kPa otherwise.
        Select Case engineData.loadType
            Case LOAD_TYPE_TPS
                ' lambdaMinLoad(LSB) is a hex-percent from 0-100%, which uses an unsigned char cell format
                ' lambdaMaxLoad(MSB) is a hex-percent from 0-100%, which uses an unsigned char cell format
                myLabel(19).Text = "Min Load (%)"
                myLabel(20).Text = "Max Load (%)"
            Case LOAD_TYPE_MAP
                ' lambdaMinLoad(LSB) is a separate signed kpa input format with 4 kpa per unit resolution
                ' lambdaMaxLoad(MSB) is a separate signed kpa input format with 4 kpa per unit resolution
                If (engineData.systemPressureType = 0) Then
                    myLabel(19).Text = "Min Load (psi)"
                    myLabel(20).Text = "Max Load (psi)"
                Else
                    myLabel(19).Text = "Min Load (kPa)"
                    myLabel(20).Text = "Max Load (kPa)"
                End If
            Case LOAD_TYPE_MAF
                ' lambdaMinLoad(LSB) is a Q2.13 format grams / rev
                ' lambdaMaxLoad(MSB) is a Q2.13 format grams / rev
                myLabel(19).Text = "Min Load (g/rev)"
                myLabel(20).Text = "Max Load (g/rev)"
        End Select

        If (engineData.lambdaSensorType = 0) Then
            enableState = True
        Else
            enableState = False
        End If

        ' only enable main checkbox if we have a lambda sensor assigned
        If (engineData.lambda1SensorChannel = 0) Then
            myCheckBox.Enabled = False
            If (engineData.lambdaEnable > 0) Then
                engineData.lambdaEnable = 0
                writeLambda()
            End If
        Else
            myCheckBox.Enabled = True
        End If

        ' This runs after setup has finished, so if the stored enable differs from the box,
        ' CheckedChanged fires. The handler stores the same value, calls writeLambda and runs
        ' updateValues again, which then finds the box already matching.
        If (engineData.lambdaEnable = 0) Then
            myCheckBox.Checked = False
        Else
            myCheckBox.Checked = True
        End If

        enableState = myCheckBox.Enabled

        ' minTransportDelay is a number 0 to 1000 in 4.8 hex rev format
        With myText(4)
            .myMinValue = 0
            .myMaxValue = 10000
            .myFormat = "F0"
            .myValue = engineData.lambdaTransport
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With
        ' Box 4 is hidden on every refresh; the Configure button occupies its slot in frame 0.
        myText(4).Visible = False

        ' responseTime is a number 0 to 1000 in ms
        With myText(3)
            .myMinValue = 0
            .myMaxValue = 10000
            .myFormat = "F0"
            .myValue = engineData.lambdaResponse
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        ' lambdaAt0volts is a number 0 to 3.000 in lambda (1000 boost factor .... 1001=1.001 lambda)
        With myText(0)
            .myMinValue = 0
            .myMaxValue = 3.0
            .myFormat = "F2"
            ' The False mode passed here matches the LambdaToEcuUnits(spValue, False) call in the
            ' lost-focus handler, so the display and the stored value use the same conversion in
            ' both directions.
            .myValue = EcuUnitsToLambda(engineData.lambda1Cal_0V, False)
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        ' lambdaAt5volts is a number 0 to 3.000 in lambda (1000 boost factor .... 1001=1.001 lambda)
        With myText(1)
            .myMinValue = 0
            .myMaxValue = 3.0
            .myFormat = "F2"
            .myValue = EcuUnitsToLambda(engineData.lambda1Cal_5V, False)
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        ' lambda1voltage is 0 to 5 in 0.2 percent format where scale is 1024 = 0 to 5 volts
        With myText(2)
            .myMinValue = 0
            .myMaxValue = 5.0
            .myFormat = "F2"
            ' The display converts with one argument, while the lost-focus handler converts back
            ' with VoltsToEcuUnits(spValue, 5).
            .myValue = EcuUnitsToVolts(engineData.lambda1Cal_1_Lambda_Volt)
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        ' lambdaMaxStf is 1,1 hex-percent
        With myText(6)
            .myMinValue = 0
            .myMaxValue = 25.0
            .myFormat = "F1"
            .myValue = EcuUnitsToPercent(engineData.lambdaMaxStf)
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        ' lambdaStfDeadband is 1,1 hex-percent 0 to 25 percent
        With myText(7)
            .myMinValue = 0
            .myMaxValue = 25.0
            .myFormat = "F1"
            .myValue = EcuUnitsToPercent(engineData.lambdaStfDeadband)
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        ' lambdaMaxLtf is 1,1 hex-percent
        With myText(8)
            .myMinValue = 0
            .myMaxValue = 25.0
            .myFormat = "F1"
            .myValue = EcuUnitsToPercent(engineData.lambdaMaxLtf)
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        ' lambdaMaxStfEvents is 0 to 1000 number format
        With myText(9)
            .myMinValue = 0
            .myMaxValue = 1000
            .myFormat = "F0"
            .myValue = engineData.lambdaMaxStfEvents
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        ' lambdaLtfStep is 1,1 hex-percent
        With myText(10)
            .myMinValue = 0
            .myMaxValue = 10.0
            .myFormat = "F1"
            .myValue = EcuUnitsToPercent(engineData.lambdaLtfStep)
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        ' lambdaStfStep is 1,1 hex-percent 0 to 5 percent
        With myText(5)
            .myMinValue = 0
            .myMaxValue = 5.0
            .myFormat = "F1"
            .myValue = EcuUnitsToPercent(engineData.lambdaStfStep)
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        ' lambdaDeadband is a number 0 to 1000 in lambda (1000 boost factor .... 1001=1.001 lambda)
        With myText(11)
            .myMinValue = 0
            .myMaxValue = 1000
            .myFormat = "F2"
            ' The deadband uses mode True, matching LambdaToEcuUnits(spValue, True) in case 11 of
            ' the lost-focus handler.
            .myValue = EcuUnitsToLambda(engineData.lambdaDeadband, True)
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        ' lambdaMaxPosTpsRate is a number 0 to 1000 in %/sec format
        With myText(12)
            .myMinValue = 0
            .myMaxValue = 1000
            .myFormat = "F1"
            ' The TPS rate, RPM limits and stf gain are shown as stored, with no unit conversion.
            ' The handler writes them back from CShort(spValue).
            .myValue = engineData.lambdaMaxPosTpsRate
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        ' lambdaMinTemp is Coolant temperature
        With myText(13)
            .myMinValue = 0
            .myMaxValue = 1000
            .myFormat = "F1"
            .myValue = EcuUnitsToTemperature(engineData.lambdaMinTemp)
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        ' lambdaMinLtfTemp is 0 to 200 Coolant temperature
        With myText(14)
            .myMinValue = 0
            .myMaxValue = 200
            .myFormat = "F1"
            .myValue = EcuUnitsToTemperature(engineData.lambdaMinLtfTemp)
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        ' lambdaStfGain is 0 to 100
        With myText(15)
            .myMinValue = 0
            .myMaxValue = 100
            .myFormat = "F0"
            .myValue = engineData.lambdaStfGain
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        ' lambdaStartupDelay is 0 to 600 seconds in 10ths
        With myText(16)
            .myMinValue = 0
            .myMaxValue = 600
            .myFormat = "F0"
            ' EcuUnitsToTime is paired with TimeToEcuUnits in cases 16 and 24. The F0 format here
            ' shows the startup delay in whole seconds.
            .myValue = EcuUnitsToTime(engineData.lambdaStartupDelay)
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        ' lambda1LowerBounds is 1,1 hex-volts format from 0 to 5.0 volts
        With myText(17)
            .myMinValue = 0
            .myMaxValue = 5.0
            .myFormat = "F2"
            .myValue = EcuUnitsToVolts(engineData.lambda1LowerBounds)
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        ' lambda1UpperBounds is 1,1 hex-volts format from 0 to 5.0 volts
        With myText(18)
            .myMinValue = 0
            .myMaxValue = 5.0
            .myFormat = "F2"
            .myValue = EcuUnitsToVolts(engineData.lambda1UpperBounds)
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        ' lambdaMinLoad depends on the load type
        With myText(19)
            .myMinValue = 0
            .myMaxValue = 600
            .myFormat = "F1"
            ' The conversion matches the loadType branch in case 19 of the lost-focus handler. If
            ' loadType is none of the three constants, myValue keeps whatever it held before.
            byteValue = engineData.loadType
            Select Case byteValue
                Case LOAD_TYPE_TPS
                    .myValue = EcuUnitsToPercent(engineData.lambdaMinLoad)
                Case LOAD_TYPE_MAP
                    .myValue = EcuUnitsToPressure(engineData.lambdaMinLoad)
                Case LOAD_TYPE_MAF
                    .myValue = EcuUnitsToGramsPerRev(engineData.lambdaMinLoad)
            End Select
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        ' lambdaMaxLoad depends on the load type
        With myText(20)
            .myMinValue = 0
            .myMaxValue = 600
            .myFormat = "F1"
            byteValue = engineData.loadType
            Select Case byteValue
                Case LOAD_TYPE_TPS
                    .myValue = EcuUnitsToPercent(engineData.lambdaMaxLoad)
                Case LOAD_TYPE_MAP
                    .myValue = EcuUnitsToPressure(engineData.lambdaMaxLoad)
                Case LOAD_TYPE_MAF
                    .myValue = EcuUnitsToGramsPerRev(engineData.lambdaMaxLoad)
            End Select
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        ' lambdaMinRpm is a signed number with a one to one scaling factor
        With myText(21)
            .myMinValue = 0
            .myMaxValue = 32767
            .myFormat = "F0"
            .myValue = engineData.lambdaMinRpm
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        ' lambdaMaxRpm is a signed number with a one to one scaling factor
        With myText(22)
            .myMinValue = 0
            .myMaxValue = 32767
            .myFormat = "F0"
            .myValue = engineData.lambdaMaxRpm
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        ' lambdaMaxNegTpsRate is a signed number -1000 to 0 %/sec with a one to one scaling factor
        With myText(23)
            .myMinValue = -1000
            .myMaxValue = 0
            .myFormat = "F1"
            .myValue = engineData.lambdaMaxNegTpsRate
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        ' lambdaEnableDelayTime is a integer number 0 to 10 seconds in 10ths
        With myText(24)
            .myMinValue = 0
            .myMaxValue = 10
            .myFormat = "F1"
            .myValue = EcuUnitsToTime(engineData.lambdaEnableDelayTime)
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        ' enable or disable the frames depending on the enable check box
        enableState = myCheckBox.Checked
        myFrame(0).Enabled = enableState
        myFrame(1).Enabled = enableState
        myFrame(2).Enabled = enableState
        sensorFrame.Enabled = enableState

        ' The Lambda #2 frame is usable only when a lambda 2 channel is assigned and control is
        ' checked.
        If (engineData.lambda2SensorChannel = 0) Then
            myFrame(3).Enabled = False
        Else
            myFrame(3).Enabled = enableState
        End If

        ' Column 0 captions are rewritten on each refresh because the load caption depends on
        ' loadType. The TPS Rate caption is set for every load type.
        dataGrid.Item(0, DATA_ROW_STATE).Value = "State"
        dataGrid.Item(0, DATA_ROW_RPM).Value = "RPM"
        dataGrid.Item(0, DATA_ROW_LOAD_RATE).Value = "TPS Rate"
        dataGrid.Item(0, DATA_ROW_TRANSPORT).Value = "Transport"

        byteValue = engineData.loadType
        Select Case byteValue
            Case LOAD_TYPE_TPS
                dataGrid.Item(0, DATA_ROW_LOAD).Value = "TPS"
                dataGrid.Item(0, DATA_ROW_LOAD_RATE).Value = "TPS Rate"
            Case LOAD_TYPE_MAP
                dataGrid.Item(0, DATA_ROW_LOAD).Value = "MAP"
            Case LOAD_TYPE_MAF
                dataGrid.Item(0, DATA_ROW_LOAD).Value = "MAF Load"
        End Select

        dataGrid.Item(0, DATA_ROW_COOLANT_TEMP).Value = "Temperature"
        dataGrid.Item(0, DATA_ROW_START_TIME).Value = "Time Until Start"
        dataGrid.Item(0, DATA_ROW_LAMBDA_TARGET).Value = "Target Lambda"
        dataGrid.Item(0, DATA_ROW_LAMBDA_1).Value = "Lambda #1"
        dataGrid.Item(0, DATA_ROW_LAMBDA_2).Value = "Lambda #2"
        dataGrid.Item(0, DATA_ROW_STF_1).Value = "STF #1"
        dataGrid.Item(0, DATA_ROW_STF_2).Value = "STF #2"
        dataGrid.Item(0, DATA_ROW_LTF).Value = "LTF"

        '************************************************
        ' load temperature sensor combo box
        '************************************************
        sensorCombo.Items.Clear()
        For I = 0 To UBound(lambdaTempTypeArray)
            If (I >= LAMBDA_TEMP_TYPE_USER_1) Then
                sensorCombo.Items.Add(engineData.analogChannelName(I - LAMBDA_TEMP_TYPE_USER_1).nameString)
            Else
                sensorCombo.Items.Add(lambdaTempTypeArray(I))
            End If
        Next
        ' Setting SelectedIndex raises sensorComboSelectedIndexChanged, which exits because the
        ' index equals the stored type.
        sensorCombo.SelectedIndex = engineData.lambdaTempSensorType

        ' set injector mapping check boxes
        Dim bit As Byte
        ' enableState is reused to save setupFlag. The flag is forced True so that setting the
        ' eight checkboxes does not run injectorMappingCheckBox_checkedChanged, and it is restored
        ' afterwards.
        enableState = setupFlag
        setupFlag = True
        For J = 0 To 7
            ' 2 ^ J gives 1, 2, 4, ... 128 as a Double, converted to Byte. Example: a mapping of 5
            ' checks boxes 0 and 2 (Injector #1 and #3).
            bit = 2 ^ J
            injectorMappingCheckBox(J).Checked = ((bit And engineData.lambda2InjectorMapping) <> 0)
        Next J
        setupFlag = enableState

    End Sub
    '********************************************************************************************************
    '********************************************************************************************************
    Private Sub myTextBoxLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim value As Short
        Dim tbIndex As Integer
        Dim spValue As Single
        Dim thisTextBox As MyTextBox

        ' Losing focus while the form is still being built must not write defaults back into
        ' engineData.
        If (setupFlag = True) Then Exit Sub

        thisTextBox = CType(sender, MyTextBox)
        ' Tag is the array index given in SetupFrame, so it selects both the box to read and the
        ' case below.
        tbIndex = CInt(thisTextBox.Tag)
        spValue = Convert.ToSingle(myText(tbIndex).SingleValue)
        ' The raw value is the default for fields with no unit conversion. CShort rounds to the
        ' nearest whole number, with halves going to the even neighbour (12.5 becomes 12, 13.5
        ' becomes 14). Anything outside the Short range raises an OverflowException.
        value = CShort(spValue)

        ' Each case converts to ECU units and stores and writes only when the result differs from
        ' engineData, so leaving a box without editing it sends nothing.
        Select Case tbIndex

            Case 4  ' transport delay
                If (value <> engineData.lambdaTransport) Then
                    engineData.lambdaTransport = value
                    writeLambda()
                End If

            Case 3  ' response time
                If (value <> engineData.lambdaResponse) Then
                    engineData.lambdaResponse = value
                    writeLambda()
                End If

            Case 0  ' Lambda at 0 volts
                ' Mode False matches EcuUnitsToLambda(..., False) in updateValues, so an unedited
                ' value converts back to the same stored number.
                value = LambdaToEcuUnits(spValue, False)
                If (value <> engineData.lambda1Cal_0V) Then
                    engineData.lambda1Cal_0V = value
                    writeLambda()
                End If

            Case 1  ' Lambda at 5 volts
                value = LambdaToEcuUnits(spValue, False)
                If (value <> engineData.lambda1Cal_5V) Then
                    engineData.lambda1Cal_5V = value
                    writeLambda()
                End If

            Case 2  ' Lambda at 1.00 voltage
                value = VoltsToEcuUnits(spValue, 5)
                If (value <> engineData.lambda1Cal_1_Lambda_Volt) Then
                    engineData.lambda1Cal_1_Lambda_Volt = value
                    writeLambda()
                End If

            Case 6  ' lambdaMaxStf
                value = PercentToEcuUnits(spValue)
                If (value <> engineData.lambdaMaxStf) Then
                    engineData.lambdaMaxStf = value
                    writeLambda()
                End If

            Case 7  ' lambdaStfDeadband
                value = PercentToEcuUnits(spValue)
                If (value <> engineData.lambdaStfDeadband) Then
                    engineData.lambdaStfDeadband = value
                    writeLambda()
                End If

            Case 8  ' lambdaMaxLtf
                value = PercentToEcuUnits(spValue)
                If (value <> engineData.lambdaMaxLtf) Then
                    engineData.lambdaMaxLtf = value
                    writeLambda()
                End If

            Case 9  ' lambdaMaxStfEvents
                If (value <> engineData.lambdaMaxStfEvents) Then
                    engineData.lambdaMaxStfEvents = value
                    writeLambda()
                End If

            Case 10  ' lambdaLtfStep
                value = PercentToEcuUnits(spValue)
                If (value <> engineData.lambdaLtfStep) Then
                    engineData.lambdaLtfStep = value
                    writeLambda()
                End If
                ' Box 10 is always redisplayed from the stored value, even when nothing changed,
                ' so it shows what the percent conversion actually kept.
                With myText(10)
                    .myValue = EcuUnitsToPercent(engineData.lambdaLtfStep)
                    .Text = .myValue.ToString(.myFormat)
                End With

            Case 5  ' lambdaStfStep
                value = PercentToEcuUnits(spValue)
                If (value <> engineData.lambdaStfStep) Then
                    engineData.lambdaStfStep = value
                    writeLambda()
                End If

            Case 11  ' lambdaDeadband
                value = LambdaToEcuUnits(spValue, True)
                If (value <> engineData.lambdaDeadband) Then
                    engineData.lambdaDeadband = value
                    writeLambda()
                End If

            Case 12  ' lambda max Positive TPS Rate
                If (value <> engineData.lambdaMaxPosTpsRate) Then
                    engineData.lambdaMaxPosTpsRate = value
                    writeLambda()
                End If

            Case 13  ' min temp
                value = TemperatureToEcuUnits(spValue)
                If (value <> engineData.lambdaMinTemp) Then
                    engineData.lambdaMinTemp = value
                    writeLambda()
                End If

            Case 14  ' minLtfTemp
                value = TemperatureToEcuUnits(spValue)
                If (value <> engineData.lambdaMinLtfTemp) Then
                    engineData.lambdaMinLtfTemp = value
                    writeLambda()
                End If

            Case 15  ' stfGain
                ' The gain is stored as a Byte, so CByte needs a value from 0 to 255. The box's
                ' range fields are 0 to 100.
                value = CShort(spValue)
                If (value <> engineData.lambdaStfGain) Then
                    engineData.lambdaStfGain = CByte(value)
                    writeLambda()
                End If

            Case 16  ' startup delay
                value = TimeToEcuUnits(spValue)
                If (value <> engineData.lambdaStartupDelay) Then
                    ' The startup delay field is unsigned, so CUShort needs a converted value of 0
                    ' or more.
                    engineData.lambdaStartupDelay = CUShort(value)
                    writeLambda()
                End If

            Case 17  ' low out of range volts
                value = VoltsToEcuUnits(spValue, 5)
                If (value <> engineData.lambda1LowerBounds) Then
                    engineData.lambda1LowerBounds = value
                    writeLambda()
                End If

            Case 18  ' high out of range volts
                value = VoltsToEcuUnits(spValue, 5)
                If (value <> engineData.lambda1UpperBounds) Then
                    engineData.lambda1UpperBounds = value
                    writeLambda()
                End If

            Case 19  ' lambdaMinLoad
                ' The conversion follows loadType, mirroring the display in updateValues. If
                ' loadType matches none of the cases, value keeps CShort(spValue).
                Select Case engineData.loadType
                    Case LOAD_TYPE_TPS
                        value = PercentToEcuUnits(spValue)
                    Case LOAD_TYPE_MAP
                        value = PressureToEcuUnits(spValue)
                    Case LOAD_TYPE_MAF
                        value = GramsPerRevToEcuUnits(spValue)
                End Select
                If (value <> engineData.lambdaMinLoad) Then
                    engineData.lambdaMinLoad = value
                    writeLambda()
                End If

            Case 20  ' lambdaMaxLoad
                Select Case engineData.loadType
                    Case LOAD_TYPE_TPS
                        value = PercentToEcuUnits(spValue)
                    Case LOAD_TYPE_MAP
                        value = PressureToEcuUnits(spValue)
                    Case LOAD_TYPE_MAF
                        value = GramsPerRevToEcuUnits(spValue)
                End Select
                If (value <> engineData.lambdaMaxLoad) Then
                    engineData.lambdaMaxLoad = value
                    writeLambda()
                End If

            Case 21  ' minRpm
                If (value <> engineData.lambdaMinRpm) Then
                    engineData.lambdaMinRpm = value
                    writeLambda()
                End If

            Case 22  ' maxRpm
                If (value <> engineData.lambdaMaxRpm) Then
                    engineData.lambdaMaxRpm = value
                    writeLambda()
                End If

            Case 23  ' maxNegativeTpsRate
                If (value <> engineData.lambdaMaxNegTpsRate) Then
                    engineData.lambdaMaxNegTpsRate = value
                    writeLambda()
                End If

            Case 24  ' enableDelay
                value = TimeToEcuUnits(spValue)
                If (value <> engineData.lambdaEnableDelayTime) Then
                    engineData.lambdaEnableDelayTime = value
                    writeLambda()
                End If

            Case Else
                ' Reached only for a Tag index with no case above. The index is shown in a message
                ' box.
                MsgBox("frmLambda unknown case: " & tbIndex)
        End Select
    End Sub
    '********************************************************************************************************
    '********************************************************************************************************
    Private Sub myCheckBox_CheckChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Ignored during setup and while updateValues is setting the boxes, so loading a disabled
        ' or enabled state does not write it back.
        If (setupFlag = True) Then Exit Sub

        If (myCheckBox.Checked = True) Then
            engineData.lambdaEnable = 1
        Else
            engineData.lambdaEnable = 0
        End If

        ' The write comes first. updateValues then re-enables or disables the frames from the new
        ' state, and frmSetup is refreshed only if it is showing, since it also shows the fuel
        ' enables.
        writeLambda()
        updateValues()
        If (frmSetup.Visible = True) Then frmSetup.setupFuelEnables()
    End Sub

    '***********************************************************************************
    '***********************************************************************************
    '***********************************************************************************
    '***********************************************************************************
    Private Sub LambdaSensorComboSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Unlike the other handlers, these write through writeSetupBlock.
        ' updateAllFormsWithLambdaUnits then refreshes other forms whose lambda display depends on
        ' the sensor settings.
        If (setupFlag = True) Then Exit Sub
        If (engineData.lambdaSensorType = LambdaSensorCombo.SelectedIndex) Then
            Exit Sub
        End If
        engineData.lambdaSensorType = CByte(LambdaSensorCombo.SelectedIndex)
        writeSetupBlock()
        updateValues()
        updateAllFormsWithLambdaUnits()
    End Sub
    '***********************************************************************************
    '***********************************************************************************
    '***********************************************************************************
    '***********************************************************************************
    Private Sub LambdaChannelComboSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If (setupFlag = True) Then Exit Sub
        ' An unchanged channel returns early, so reselecting the same entry writes nothing.
        If (engineData.lambda1SensorChannel = LambdaChannelCombo.SelectedIndex) Then
            Exit Sub
        End If
        engineData.lambda1SensorChannel = CByte(LambdaChannelCombo.SelectedIndex)
        writeSetupBlock()
        updateValues()
        updateAllFormsWithLambdaUnits()
    End Sub
    '********************************************************************************************************
    '********************************************************************************************************
    Private Sub injectorMappingCheckBox_checkedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Skipped while updateValues or setup is setting the boxes, so the stored mapping is not
        ' rewritten from a half-updated set.
        If (setupFlag = True) Then Exit Sub

        Dim bit As Byte
        Dim byteValue As Byte = 0
        ' The mapping is rebuilt from all eight boxes, not just the one that changed. Example:
        ' boxes 1 and 7 checked gives 2 + 128 = 130.
        For I As Integer = 0 To 7
            If (injectorMappingCheckBox(I).Checked = True) Then
                bit = 2 ^ I
                byteValue += bit
            End If
        Next I

        ' The mapping is written only when the rebuilt byte differs from the stored one.
        If (engineData.lambda2InjectorMapping <> byteValue) Then
            engineData.lambda2InjectorMapping = byteValue
            writeLambda()
        End If

    End Sub
    '********************************************************************************************************
    '********************************************************************************************************
    Private Sub setupDataGrid()
        Dim I As Integer
        Dim J As Integer
        Dim searchSize As Integer
        Dim X As Integer = 0
        Dim Y As Integer = 0

        dataGrid = New simpleGrid
        Me.Controls.Add(dataGrid)

        With dataGrid
            ' set up data grid
            .RowCount = 13
            .ColumnCount = 2
            .RowHeadersVisible = False
            .ColumnHeadersVisible = False
            .Visible = True
            .ScrollBars = ScrollBars.None
            ' The grid is disabled so it works as a display only; users cannot select or edit
            ' cells.
            .Enabled = False

            ' set row height and find width
            Y = 0
            ' Y is the total height, allowing 1 px per row for grid lines: 13 * (24 + 1) = 325.
            For I = 0 To .RowCount - 1
                .Rows(I).Height = 24
                Y = Y + .Rows(I).Height + 1
            Next

            ' set column width and find width
            .Columns(0).Width = 150
            .Columns(1).Width = 100
            X = 0
            For J = 0 To .ColumnCount - 1
                ' X is the total width: (150 + 1) + (100 + 1) = 252.
                X = X + .Columns(J).Width + 1
            Next


            ' set the location and size of the Grid
            .ClearSelection()
            ' The grid is sized to fit its content exactly, so no scrollbars are needed. The rest
            ' of the layout is then placed from this size.
            .Size = New Point(X, Y)

            For J = 0 To .ColumnCount - 1
                For I = 0 To .RowCount - 1
                    ' Each cell is styled on its own. The selection colours equal the normal
                    ' colours, so a selected cell looks the same as any other. The F0 format
                    ' affects only numeric values, not the strings written later.
                    .Item(J, I).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .Item(J, I).Style.Format = "F0"
                    .Item(J, I).Style.BackColor = Color.Blue
                    .Item(J, I).Style.ForeColor = Color.White
                    .Item(J, I).Style.Font = New System.Drawing.Font("Arial", fontSize10, FontStyle.Regular)
                    .Item(J, I).Style.SelectionBackColor = .Item(J, I).Style.BackColor
                    .Item(J, I).Style.SelectionForeColor = .Item(J, I).Style.ForeColor

                Next I
            Next
        End With
    End Sub
    '********************************************************************************************************
    '********************************************************************************************************
    Public Sub displayLambdaPosition()
        Dim I As Integer
        Dim spValue As Single
        Dim value As Integer
        Dim byteValue As Byte
        Dim dvalue As Double
        Dim msg As String
        Dim androidMsg As String

        ' Offline, column 1 is blanked. Online with control disabled, every value shows "--" and
        ' the state row then says Disabled.
        If (ecuOnline = True) Then
            If (engineData.lambdaEnable = 0) Then
                For I = 0 To dataGrid.RowCount - 1
                    dataGrid.Item(1, I).Value = "--"
                Next

                dataGrid.Item(1, DATA_ROW_STATE).Value = "Disabled"
                infoText.Text = ""

            Else
                ' The state is Closed Loop only when both disable flags are 0. Otherwise the
                ' decoded reason from decodeLambdaStatus appears in infoText.
                If ((realTimeData.lambdaControlDisable1 = 0) And (realTimeData.lambdaControlDisable2 = 0)) Then
                    dataGrid.Item(1, DATA_ROW_STATE).Value = "Closed Loop"
                    infoText.Text = ""
                Else
                    dataGrid.Item(1, DATA_ROW_STATE).Value = "Open Loop"
                    infoText.Text = decodeLambdaStatus()
                End If

                dataGrid.Item(1, DATA_ROW_RPM).Value = realTimeData.rpm.cal.ToString("F0")
                dataGrid.Item(1, DATA_ROW_TRANSPORT).Value = Format(realTimeData.lambdaTransportDelay, "F0") & " revs"

                ' The TPS rate is shown only when a TPS sensor type is set.
                If (engineData.tpsSensorType <> 0) Then
                    dataGrid.Item(1, DATA_ROW_LOAD_RATE).Value = Format(realTimeData.tpsRateOfChange, "F0") & " %/sec"
                Else
                    dataGrid.Item(1, DATA_ROW_LOAD_RATE).Value = "--"
                End If

                byteValue = engineData.loadType
                ' The load row follows loadType, and shows "--" when the sensor needed for that
                ' type is not configured.
                Select Case byteValue
                    Case LOAD_TYPE_TPS
                        If (engineData.tpsSensorType <> 0) Then
                            dataGrid.Item(1, DATA_ROW_LOAD).Value = Format(realTimeData.tps.cal, realTimeData.tps.format) & realTimeData.tps.unit
                        Else
                            dataGrid.Item(1, DATA_ROW_LOAD).Value = "--"
                        End If

                    Case LOAD_TYPE_MAP
                        If (engineData.mapSensorType <> MAP_SENSOR_TYPE_NONE) Then
                            dataGrid.Item(1, DATA_ROW_LOAD).Value = Format(realTimeData.map.cal, realTimeData.map.format) & realTimeData.map.unit
                        Else
                            dataGrid.Item(1, DATA_ROW_LOAD).Value = "--"
                        End If

                    Case LOAD_TYPE_MAF
                        If (engineData.mafSensorChannel <> MAF_CHANNEL_NONE) Then
                            dataGrid.Item(1, DATA_ROW_LOAD).Value = Format(realTimeData.mafLoad.cal, realTimeData.mafLoad.format) & realTimeData.mafLoad.unit
                        Else
                            dataGrid.Item(1, DATA_ROW_LOAD).Value = "--"
                        End If
                End Select

                If (engineData.lambdaTempSensorType = LAMBDA_TEMP_TYPE_NONE) Then
                    dataGrid.Item(1, DATA_ROW_COOLANT_TEMP).Value = "Not Used"
                Else
                    ' The temperature is formatted with the coolant format and unit.
                    dataGrid.Item(1, DATA_ROW_COOLANT_TEMP).Value = Format(realTimeData.lambdaControlTempUnits, realTimeData.water.format) & realTimeData.water.unit
                End If

                If (engineData.lambda1SensorChannel <> 0) Then
                    dataGrid.Item(1, DATA_ROW_LAMBDA_1).Value = Format(realTimeData.lambda1.cal, realTimeData.lambda1.format) & realTimeData.lambda1.unit
                    ' The trim factor is in tenths of a percent. Example: 37 becomes 3.7 and is
                    ' shown as "3.7 %".
                    spValue = compFactors.lambda1Stf / 10
                    dataGrid.Item(1, DATA_ROW_STF_1).Value = spValue.ToString("F1") & " %"
                Else
                    dataGrid.Item(1, DATA_ROW_LAMBDA_1).Value = "--"
                    dataGrid.Item(1, DATA_ROW_STF_1).Value = "--"
                End If

                If (engineData.lambda2SensorChannel <> 0) Then
                    dataGrid.Item(1, DATA_ROW_LAMBDA_2).Value = Format(realTimeData.lambda2.cal, realTimeData.lambda2.format) & realTimeData.lambda2.unit
                    spValue = compFactors.lambda2Stf / 10
                    dataGrid.Item(1, DATA_ROW_STF_2).Value = spValue.ToString("F1") & " %"
                Else
                    dataGrid.Item(1, DATA_ROW_LAMBDA_2).Value = "--"
                    dataGrid.Item(1, DATA_ROW_STF_2).Value = "--"
                End If

                spValue = compFactors.lambdaLtf / 10
                dataGrid.Item(1, DATA_ROW_LTF).Value = spValue.ToString("F1") & " %"

                ' The counter is in tenths of a second. Example: 125 is shown as "12.5 sec".
                dvalue = realTimeData.lambdaControlStartupDelayCounter / 10
                dataGrid.Item(1, DATA_ROW_START_TIME).Value = dvalue.ToString("F1") & " sec"

                ' The target lambda is shown only when decodeLambdaStatus returns no message;
                ' otherwise the row shows "--". It uses the lambda 1 format.
                msg = decodeLambdaStatus()
                If (msg = "") Then
                    dataGrid.Item(1, DATA_ROW_LAMBDA_TARGET).Value = Format(realTimeData.lambdaControlDesiredLambda.cal, realTimeData.lambda1.format) & realTimeData.lambdaControlDesiredLambda.unit
                Else
                    dataGrid.Item(1, DATA_ROW_LAMBDA_TARGET).Value = "--"
                End If

            End If
        Else
            ' not online
            For I = 0 To dataGrid.RowCount - 1
                ' Only the value column is blanked. The captions in column 0 stay.
                dataGrid.Item(1, I).Value = ""
            Next
            infoText.Text = ""
        End If

    End Sub
    '#################################################################################################################################
    '#################################################################################################################################
    '#################################################################################################################################
    '#################################################################################################################################
    Private Sub transportButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' Shows frmLambda2 (its default instance) and brings it to the front; this form stays
        ' open.
        frmLambda2.Show()
        frmLambda2.BringToFront()
    End Sub
    '#################################################################################################################################
End Class
'#################################################################################################################################
