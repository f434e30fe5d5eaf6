''' <summary>
''' Edits the sensor configuration held in the shared engineData structure: display units, MAP,
''' barometer, TPS, air and coolant temperature, two lambda sensors and MAF. The first SetupWindow
''' call builds every control in code, then the Update routines convert stored ECU units into
''' display values; later calls only refresh. Edits come back through LostFocus and
''' SelectedIndexChanged handlers, which convert to ECU units, store only changed values and send
''' them with WriteSetupBlock, WriteLambda, WriteMaf or WriteTemperatureArray. Filter and
''' out-of-range controls live in shared arrays indexed by sensor and are parented into each frame,
''' while setupFlag keeps selections made during the build from writing.
''' </summary>
Public Class frmSensor

    ''' <summary>
    ''' Index of this form's slot in the shared saveWindow array, and also the value written to
    ''' windowWithFocus on activation. The constructor sets it to 32, so frmActivated and every
    ''' saveWindow access address the same slot.
    ''' </summary>
    Private windowNumber As Integer
    ''' <summary>
    ''' True from construction until SetupWindow has built the controls the first time. Each
    ''' SelectedIndexChanged handler except the filter one guards its engineData write with it, so
    ''' assigning SelectedIndex from engineData during the build never writes to the ECU.
    ''' UpdateUnits also uses it to skip the out-of-range boxes, which do not exist yet when
    ''' SetupUnitsFrame calls it.
    ''' </summary>
    Private setupFlag As Boolean

    ''' <summary>
    ''' Frames are created by the Setup routines, not the designer; each public frame here also gets
    ''' a help string in SetupFrame.
    ''' </summary>
    Public mapFrame As MyFrameBox
    ''' <summary>
    ''' Four MAP rows, tagged 0 to 3: the low and high out-of-range limits, then the low and high
    ''' calibration points.
    ''' </summary>
    Private maplabel(3) As Label
    Private mapCombo As MyComboBox
    Private mapText(3) As MyTextBox

    ''' <summary>
    ''' Eight filter selectors shared across frames, indexed by sensor: 0 air, 1 coolant, 2 MAP, 3
    ''' TPS, 4 barometer, 5 lambda 1, 6 lambda 2, 7 MAF. setupFilter creates them without a parent
    ''' and each frame builder adds its own pair, so setupFilter must run before any builder.
    ''' </summary>
    Private filterCombo(7) As MyComboBox
    Private filterLabel(7) As Label

    Public unitFrame As MyFrameBox
    ''' <summary>
    ''' Four unit selectors: 0 pressure, 1 temperature, 2 lambda display, 3 distance. unitText holds
    ''' the primary and secondary stoichiometric ratios, which engineData stores times 100.
    ''' </summary>
    Private unitCombo(3) As MyComboBox
    Private unitLabel(2) As Label
    Private unitText(1) As MyTextBox

    Public tpsFrame As MyFrameBox
    Private tpsCombo As MyComboBox
    ''' <summary>
    ''' Indices 0 to 3 label the four TPS text boxes. Index 4 is the live TPS voltage readout
    ''' refreshed by UpdateTpsVoltage and has no text box.
    ''' </summary>
    Private tpsLabel(4) As Label
    Private tpsText(3) As MyTextBox

    Public airFrame As MyFrameBox
    ''' <summary>
    ''' Seven rows each: 0 and 1 are out-of-range limits, 2 to 4 show thermistor resistance at fixed
    ''' temperatures, and 5 and 6 are analog calibration points. Rows 5 and 6 sit on top of rows 3
    ''' and 4, and the update routine shows only one of the two groups.
    ''' </summary>
    Private airlabel(6) As Label
    Private airCombo As MyComboBox
    Private airText(6) As MyTextBox
    Private airButton As Button
    Private airChannelCombo As MyComboBox

    Public waterFrame As MyFrameBox
    ''' <summary>
    ''' Same seven-row layout and overlap as the air arrays, for the coolant sensor.
    ''' </summary>
    Private waterlabel(6) As Label
    Private waterCombo As MyComboBox
    Private waterText(6) As MyTextBox
    Private waterButton As Button
    Private waterChannelCombo As MyComboBox

    Public baroFrame As MyFrameBox
    Private barolabel(3) As Label
    ''' <summary>
    ''' Index 0 selects the barometer channel and index 1 the sensor type; their handlers are
    ''' separate.
    ''' </summary>
    Private baroCombo(1) As MyComboBox
    Private baroText(3) As MyTextBox
    Private baroButton As Button

    ''' <summary>
    ''' Outer lambda frame holding the shared sensor-type combo and both per-sensor frames.
    ''' lambdaSensorType applies to both sensors, so only setupLambda creates a type combo.
    ''' </summary>
    Private lambdaTypeFrame As MyFrameBox
    Private lambdaFrame As MyFrameBox
    Private lambdaSensorCombo As MyComboBox
    Private lambdaChannelCombo As MyComboBox
    Private lambdaLabel(4) As Label
    ''' <summary>
    ''' Five rows per lambda sensor; rows 1 and 2 share one screen slot, as laid out in setupLambda.
    ''' </summary>
    Private lambdaText(4) As MyTextBox

    Private otherlambdaFrame As MyFrameBox
    Private otherlambdaChannelCombo As MyComboBox
    Private otherlambdaLabel(4) As Label
    Private otherlambdaText(4) As MyTextBox

    Private mafFrame As MyFrameBox
    Private mafChannelCombo As MyComboBox
    Private mafTypeCombo As MyComboBox
    ''' <summary>
    ''' Labels for the low and high MAF out-of-range limits; updateMaf rewrites their unit text to
    ''' Hz or volts according to the channel.
    ''' </summary>
    Public mafLabel(1) As Label
    Private mafText(1) As MyTextBox
    Private mafButton As Button

    ''' <summary>
    ''' Eight out-of-range value rows with the same sensor indices as filterCombo. Each box's Tag is
    ''' its index, which outOfRangeText_LostFocus uses to choose the conversion and the engineData
    ''' field.
    ''' </summary>
    Private outOfRangeLabel(7) As Label
    Private outOfRangeText(7) As MyTextBox

    ''' <summary>
    ''' Sets only the caption and identity. No sensor controls exist until SetupWindow runs, because
    ''' setupFlag starts True and SetupWindow builds them on its first call.
    ''' </summary>
    Public Sub New()

        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        Text = "Setup Sensors"
        windowNumber = 32
        setupFlag = True

    End Sub

    ''' <summary>
    ''' Records this window in the global windowWithFocus while it is active, and clears the value
    ''' to 0 on deactivation, so other code can tell whether this form has focus.
    ''' </summary>
    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        windowWithFocus = 32
    End Sub

    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
        windowWithFocus = 0
    End Sub

    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing

        ' Only a close by the user clears the saved open flag. A close with any other CloseReason
        ' leaves the flag as it was.
        If e.CloseReason = CloseReason.UserClosing Then
            saveWindow(windowNumber).open = False
        End If

        ' The window state is recorded on every close, whatever the reason.
        saveWindow(windowNumber).windowState = Me.WindowState

        ' When overrideDisposeFlag is set, the close is cancelled and the form is hidden instead.
        ' This instance and all controls built by SetupFrame survive, setupFlag stays False, and
        ' the next SetupWindow only refreshes the values.
        If overrideDisposeFlag = True Then
            e.Cancel = True
            Me.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Shows the form and brings it in line with engineData. The first call builds every control
    ''' and later calls only refresh them. Position and state come from saveWindow(windowNumber).
    ''' </summary>
    Public Sub SetupWindow()

        saveWindow(windowNumber).open = True

        ' The saved top and left and the fixed client size of 1090 by 665 are applied only in
        ' Normal state. The layout in moveframes fits that size: the lambda frame ends at x 1060
        ' and the coolant frame at y 645.
        If WindowState = FormWindowState.Normal Then
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
            ClientSize = New Point(1090, 665)
        End If

        ' Position is set before state, so if the saved state is minimized or maximized, the saved
        ' bounds become the ones the window returns to when restored.
        WindowState = saveWindow(windowNumber).windowState

        ' setupFlag is cleared between SetupFrame and UpdateValues. While the controls are built,
        ' combo selections must not write; UpdateValues needs the flag False so that UpdateUnits
        ' fills the lambda out-of-range boxes. From then on, SelectedIndex assignments in the
        ' update routines can raise handlers, which find engineData unchanged and only redraw.
        If setupFlag = True Then
            ' SuspendLayout around the build avoids a layout pass for each of the many controls
            ' added.
            SuspendLayout()
            SetupFrame()
            setupFlag = False
            UpdateValues()
            ResumeLayout()
        Else
            UpdateValues()
        End If
        Visible = True

    End Sub

    ''' <summary>
    ''' Stores bounds only in Normal state, because the bounds of a minimized or maximized window
    ''' are not the ones to restore. frm_ResizeEnd also calls it.
    ''' </summary>
    Public Sub SaveFormPosition()
        'This should be called when the MDI form closes to save all form states

        If Me.WindowState = FormWindowState.Normal Then
            saveWindow(windowNumber).top = Me.Top
            saveWindow(windowNumber).left = Me.Left
            saveWindow(windowNumber).width = Me.Width
            saveWindow(windowNumber).height = Me.Height
        End If

    End Sub

    ''' <summary>
    ''' ResizeEnd is raised when the user finishes a move as well as a resize, so the saved position
    ''' follows drags too.
    ''' </summary>
    Private Sub frm_ResizeEnd(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.ResizeEnd

        SaveFormPosition()
        Me.Refresh()

    End Sub

    ''' <summary>
    ''' Order matters here. SetupUnitsFrame runs first. setupFilter and setupOutOfRange then create
    ''' the shared controls that each later builder parents into its frame. SetupMap must precede
    ''' SetupBaro, because the barometer combos take mapFrame.Width. setupLambda must precede
    ''' setupOtherLambda, which adds its frame to lambdaTypeFrame and sizes its combo from
    ''' lambdaFrame. moveframes runs last because it reads the Bottom of finished frames.
    ''' </summary>
    Private Sub SetupFrame()

        SetupUnitsFrame()
        setupFilter()
        setupOutOfRange()
        SetupMap()
        SetupBaro()
        SetupTps()
        SetupAir()
        setupWater()
        setupLambda()
        setupOtherLambda()
        setupMaf()
        moveframes()

        '------------------------Help------------------------------------
        With frmMain.myHelp
            ' Help strings attach to six frames by numeric help id; the lambda and MAF frames get
            ' none.
            .SetHelpString(mapFrame, 9000)
            .SetHelpString(tpsFrame, 9001)
            .SetHelpString(baroFrame, 9002)
            .SetHelpString(airFrame, 9003)
            .SetHelpString(waterFrame, 9004)
            .SetHelpString(unitFrame, 9005)
        End With

    End Sub

    ''' <summary>
    ''' Lays out four columns below the units frame: TPS over MAF at x 10, MAP over barometer at
    ''' 270, air over coolant at 530, and lambda at airFrame.Right + 10. Example: unitFrame is 125
    ''' tall at y 10, so its Bottom is 135 and the first row starts at 145. tpsFrame, 205 tall, then
    ''' ends at 350, which places mafFrame at 360.
    ''' </summary>
    Private Sub moveframes()

        unitFrame.Location = New Point(10, 10)
        unitFrame.Width = 770

        ' The air frame is 245 tall, so coolant starts at 400 and ends at 645, the lowest edge and
        ' within the 665 client height. The barometer starts at 360, below MAP's bottom of 350.
        airFrame.Location = New Point(530, unitFrame.Bottom + 10)
        waterFrame.Location = New Point(530, airFrame.Bottom + 10)
        mapFrame.Location = New Point(270, unitFrame.Bottom + 10)
        baroFrame.Location = New Point(270, mapFrame.Bottom + 10)

        tpsFrame.Location = New Point(10, unitFrame.Bottom + 10)
        mafFrame.Location = New Point(10, tpsFrame.Bottom + 10)

        ' airFrame is 250 wide at x 530, so lambdaTypeFrame lands at x 790 and, being 270 wide,
        ' ends at 1060, inside the 1090 client width.
        lambdaTypeFrame.Location = New Point(airFrame.Right + 10, 10)
        lambdaTypeFrame.Size = New Point(270, 510)
        ' Both sensor frames are 250 by 215 and are stacked inside the 510-tall outer frame below
        ' the type combo.
        lambdaFrame.Size = New Point(250, 215)
        otherlambdaFrame.Size = New Point(250, 215)

        ' These coordinates are relative to lambdaTypeFrame, which contains both sensor frames:
        ' sensor 1 goes 10 below the type combo and sensor 2 goes 10 below sensor 1.
        lambdaFrame.Location = New Point(10, lambdaSensorCombo.Bottom + 10)
        otherlambdaFrame.Location = New Point(10, lambdaFrame.Bottom + 10)

    End Sub

    ''' <summary>
    ''' Builds the MAF frame: a channel combo, a type combo, two limit rows, a Calibrate button, and
    ''' the MAF filter and out-of-range pairs at index 7. Both combo selections come from engineData
    ''' before their handlers are attached. Label texts and limit values are left to updateMaf,
    ''' because their units depend on the channel.
    ''' </summary>
    Private Sub setupMaf()

        Dim i, j, k As Integer

        mafFrame = New MyFrameBox
        Controls.Add(mafFrame)

        mafFrame.Text = "MAF"
        mafFrame.Size = New Point(250, 240)

        '------------------- mafChannelCombo --------------------------
        mafChannelCombo = New MyComboBox
        mafFrame.Controls.Add(mafChannelCombo)
        With mafChannelCombo
            .Items.Clear()
            For i = 0 To UBound(mafSensorChannelArray)
                .Items.Add(mafSensorChannelArray(i))
            Next
            .MyFormatFlag = TextFormatFlags.HorizontalCenter
            .Location = New Point(10, 20)
            ' Combos span the frame less a 10-pixel margin on each side: 250 - 20 gives 230.
            .Width = mafFrame.Width - 20
            .Font = New Font("Arial", fontSize8, FontStyle.Regular)
            .SelectedIndex = engineData.mafSensorChannel
            AddHandler .SelectedIndexChanged, AddressOf mafChannelComboSelectedIndexChanged
        End With

        '------------------- mafTypeCombo --------------------------
        mafTypeCombo = New MyComboBox
        mafFrame.Controls.Add(mafTypeCombo)
        With mafTypeCombo
            .Items.Clear()
            For j = 0 To UBound(mafSensorTypeArray)
                .Items.Add(mafSensorTypeArray(j))
            Next
            .MyFormatFlag = TextFormatFlags.HorizontalCenter
            .Location = New Point(10, mafChannelCombo.Bottom + 10)
            .Width = mafFrame.Width - 20
            .Font = New Font("Arial", fontSize8, FontStyle.Regular)
            .SelectedIndex = engineData.mafSensorType
            AddHandler .SelectedIndexChanged, AddressOf mafTypeComboSelectedIndexChanged
        End With

        '------------------- Labels & TextBox --------------------------
        For k = 0 To UBound(mafLabel)

            '---------------------Label---------------------------
            mafLabel(k) = New Label
            With mafLabel(k)
                mafFrame.Controls.Add(mafLabel(k))
                .AutoSize = True
                .Font = New Font("Arial", fontSize8, FontStyle.Regular)

            End With

            '---------------------TextBox----------------------------
            mafText(k) = New MyTextBox
            With mafText(k)
                mafFrame.Controls.Add(mafText(k))
                .Font = New Font("Arial", fontSize8, FontStyle.Regular)
                .TextAlign = HorizontalAlignment.Center
                ' Tag carries the row index that mafTextLostFocus switches on: 0 is the low limit
                ' and 1 the high limit.
                .Tag = k
                .Width = 60
                AddHandler .LostFocus, AddressOf mafTextLostFocus
            End With
        Next
        mafLabel(0).Location = New Point(10, mafTypeCombo.Bottom + 15)
        mafLabel(1).Location = New Point(10, mafLabel(0).Bottom + 15)
        ' Text boxes are right-aligned: 250 - 60 - 10 gives x 180, the same column the other
        ' frames use. LabelToTextBoxOffset lifts each box relative to its label so that their text
        ' lines up.
        mafText(0).Location = New Point(mafFrame.Width - mafText(0).Width - 10, mafLabel(0).Top - LabelToTextBoxOffset)
        mafText(1).Location = New Point(mafText(0).Left, mafLabel(1).Top - LabelToTextBoxOffset)

        '------------------------mafButton--------------------------------
        mafButton = New Button
        With mafButton
            mafFrame.Controls.Add(mafButton)
            .Font = New Font("Arial", fontSize8, FontStyle.Regular)
            ' The button is right-aligned under the second limit row. updateMaf shows it only for
            ' the user-defined MAF type on a real channel.
            .Location = New Point(mafFrame.Width - mafButton.Width - 10, mafLabel(1).Bottom + 15)
            .Text = "Calibrate"
            AddHandler .Click, AddressOf mafButtonClick
        End With

        '-----------------------Filter----------------------------
        mafFrame.Controls.Add(filterLabel(7))
        mafFrame.Controls.Add(filterCombo(7))
        ' At width 90, filterCombo(7) is placed at 250 - 90 - 10, giving 150, the x the other
        ' frames use for their filter combos.
        filterCombo(7).Width = 90
        filterLabel(7).Location = New Point(10, mafButton.Bottom + 15)
        filterCombo(7).Location = New Point(mafFrame.Width - filterCombo(7).Width - 10, filterLabel(7).Top - LabelToTextBoxOffset)

        '-----------------------Out Of Range------------------------------------
        mafFrame.Controls.Add(outOfRangeLabel(7))
        mafFrame.Controls.Add(outOfRangeText(7))
        ' The out-of-range pair follows the filter row; updateMaf sets its label text.
        outOfRangeLabel(7).Location = New Point(10, filterLabel(7).Bottom + 10)
        outOfRangeText(7).Location = New Point(180, filterLabel(7).Bottom + 10)

    End Sub

    ''' <summary>
    ''' Sets visibility, unit labels, ranges and displayed values of the MAF frame from engineData.
    ''' A channel of MAF_CHANNEL_NONE hides everything except the channel combo. Channels at or
    ''' above MAF_CHANNEL_DIGITAL_1 are treated as frequency inputs with limits in Hz, and lower
    ''' channels as analog inputs in volts.
    ''' </summary>
    Private Sub updateMaf()

        Dim byteValue As Boolean


        If engineData.mafSensorChannel = MAF_CHANNEL_NONE Then
            byteValue = False
        Else
            byteValue = True
        End If

        mafLabel(0).Visible = byteValue
        mafLabel(1).Visible = byteValue
        mafText(0).Visible = byteValue
        mafText(1).Visible = byteValue
        filterLabel(7).Visible = byteValue
        filterCombo(7).Visible = byteValue
        outOfRangeLabel(7).Visible = byteValue
        outOfRangeText(7).Visible = byteValue
        mafTypeCombo.Visible = byteValue

        ' The Calibrate button needs both a channel and the user-defined type; with no channel it
        ' stays hidden whatever the type.
        If byteValue Then
            If engineData.mafSensorType = MAF_SENSOR_TYPE_USER_DEFINED Then
                mafButton.Visible = True
            Else
                mafButton.Visible = False
            End If
        Else
            mafButton.Visible = False
        End If

        mafChannelCombo.SelectedIndex = engineData.mafSensorChannel

        mafTypeCombo.SelectedIndex = engineData.mafSensorType

        ' The same digital-channel test chooses the units: Hz with one decimal, or volts with two.
        If engineData.mafSensorChannel >= MAF_CHANNEL_DIGITAL_1 Then
            byteValue = True
        Else
            byteValue = False
        End If

        outOfRangeLabel(7).Text = "Out of Range Value (g/sec)"

        If byteValue = True Then
            mafLabel(0).Text = "Low Out of Range Limit (Hz)"
            mafLabel(1).Text = "High Out of Range Limit (Hz)"

            ' Frequency limits are stored at twice the Hz value and are halved for display: a
            ' stored 3000 shows as 1500.0 Hz. The 15000 Hz ceiling maps to 30000, which is inside
            ' the Short range that mafTextLostFocus converts into.
            With mafText(0)
                .myMinValue = 0
                .myMaxValue = 15000
                .myFormat = "F1"
                .myValue = engineData.mafLowerBounds / 2
                .Text = Format(mafText(0).myValue, mafText(0).myFormat)
            End With

            With mafText(1)
                .myMinValue = 0
                .myMaxValue = 15000
                .myFormat = "F1"
                .myValue = engineData.mafUpperBounds / 2
                .Text = Format(mafText(1).myValue, mafText(1).myFormat)
            End With
        Else
            ' Analog limits are ECU units shown as 0 to 5 V with two decimals, through
            ' EcuUnitsToVolts.
            mafLabel(0).Text = "Low Out of Range Limit (Volts)"
            mafLabel(1).Text = "High Out of Range Limit (Volts)"

            With mafText(0)
                .myMinValue = 0
                .myMaxValue = 5
                .myFormat = "F2"
                .myValue = EcuUnitsToVolts(engineData.mafLowerBounds)
                .Text = Format(mafText(0).myValue, mafText(0).myFormat)
            End With

            With mafText(1)
                .myMinValue = 0
                .myMaxValue = 5
                .myFormat = "F2"
                .myValue = EcuUnitsToVolts(engineData.mafUpperBounds)
                .Text = Format(mafText(1).myValue, mafText(1).myFormat)
            End With
        End If

        ' The out-of-range flow is stored at 50 per g/sec: a stored 2500 shows as 50.0, and the
        ' 300 g/sec ceiling corresponds to 15000.
        With outOfRangeText(7)
            .myValue = engineData.mafSensorOutOfRangeValue / 50
            .myMinValue = 0
            .myMaxValue = 300
            .myFormat = "F1"
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

    End Sub

    ''' <summary>
    ''' Builds the outer lambda frame, the shared sensor-type combo, and sensor 1's frame with its
    ''' channel combo, five label/text rows, and the filter and out-of-range pairs at index 5.
    ''' moveframes applies the final sizes and positions of the frames later.
    ''' </summary>
    Private Sub setupLambda() 'lambda

        Dim j, k As Integer
        Dim labelY As Integer
        Dim labelHeight As Single
        Dim indexOffset As Integer = 0

        lambdaTypeFrame = New MyFrameBox
        Me.Controls.Add(lambdaTypeFrame)
        lambdaTypeFrame.Text = "Lambda"

        '-----------------lambdaFrame---------------------------------
        lambdaFrame = New MyFrameBox
        With lambdaFrame
            lambdaTypeFrame.Controls.Add(lambdaFrame)
            .Text = "Sensor #1"
            .Location = New Point(10, 10)
        End With

        ' The type combo goes in the outer frame because both sensors share lambdaSensorType. The
        ' channel combo belongs to sensor 1's frame, so each combo can sit at (10, 20) inside its
        ' own container.
        lambdaSensorCombo = New MyComboBox
        lambdaTypeFrame.Controls.Add(lambdaSensorCombo)
        lambdaChannelCombo = New MyComboBox
        lambdaFrame.Controls.Add(lambdaChannelCombo)

        With lambdaSensorCombo
            .MyFormatFlag = TextFormatFlags.HorizontalCenter
            .Location = New Point(10, 20)
            .Width = lambdaFrame.Width - 20
            .Font = New Font("Arial", fontSize8, FontStyle.Regular)
            .Items.Clear()
            For j = 0 To UBound(lambdaSensorTypeArray)
                .Items.Add(lambdaSensorTypeArray(j).ToString)
            Next
            .SelectedIndex = engineData.lambdaSensorType
            AddHandler .SelectedIndexChanged, AddressOf LambdaSensorComboSelectedIndexChanged
        End With


        With lambdaChannelCombo
            .MyFormatFlag = TextFormatFlags.HorizontalCenter
            .Location = New Point(10, 20)
            .Width = lambdaFrame.Width - 20
            .Font = New Font("Arial", fontSize8, FontStyle.Regular)
            .Items.Clear()
            For k = 0 To UBound(lambdaSensorChannelArray)
                .Items.Add(lambdaSensorChannelArray(k).ToString)
            Next
            .SelectedIndex = engineData.lambda1SensorChannel
            AddHandler .SelectedIndexChanged, AddressOf LambdaChannelComboSelectedIndexChanged
        End With

        labelHeight = 25
        labelY = 35

        ' Row y is 20 + 35 + 25 * (k + indexOffset). indexOffset drops to -1 after row 1, so rows
        ' 0 and 1 land at 55 and 80, row 2 also lands at 80, and rows 3 and 4 land at 105 and 130.
        ' Row 1 (lambda at 5 V) and row 2 (voltage at lambda 1.00) therefore share a slot, and
        ' updateLambda never shows both.
        For k = 0 To 4
            lambdaLabel(k) = New Label
            With lambdaLabel(k)
                ' The label is pushed down by LabelToTextBoxOffset instead of lifting the box,
                ' which keeps the box on the grid while lining up the label text.
                .Location = New Point(10, 20 + labelY + labelHeight * (k + indexOffset) + LabelToTextBoxOffset)
                .AutoSize = True
                .Font = New Font("Arial", fontSize8, FontStyle.Regular)
                lambdaFrame.Controls.Add(lambdaLabel(k))
            End With

            lambdaText(k) = New MyTextBox
            With lambdaText(k)
                .Location = New Point(180, CInt(20 + labelY + labelHeight * (k + indexOffset)))
                .TextAlign = HorizontalAlignment.Center
                ' Tag gives lambdaTextBoxLostFocus the row: 0 and 1 are lambda values at 0 and 5
                ' V, 2 is the voltage at lambda 1.00, and 3 and 4 are out-of-range voltages.
                .Tag = k
                .Width = 60
                lambdaFrame.Controls.Add(lambdaText(k))
                AddHandler .LostFocus, AddressOf lambdaTextBoxLostFocus
            End With

            If k = 1 Then
                indexOffset = -1
            End If
        Next

        lambdaLabel(0).Text = "Lambda at 0 (V)"
        lambdaLabel(1).Text = "Lambda at 5 (V)"
        lambdaLabel(2).Text = "Voltage at (lambda=1.00)"
        lambdaLabel(3).Text = "Low Out Of Range Limit (V)"
        lambdaLabel(4).Text = "High Out of Range Limit (V)"


        lambdaFrame.Controls.Add(filterLabel(5))
        lambdaFrame.Controls.Add(filterCombo(5))
        filterCombo(5).Width = 90
        ' The filter and out-of-range rows use the grid without the offset, at y 155 and 180,
        ' directly below row 4 at 130.
        filterLabel(5).Location = New Point(10, CInt(20 + labelY + labelHeight * 4))
        filterCombo(5).Location = New Point(150, CInt(20 + labelY + labelHeight * 4))

        lambdaFrame.Controls.Add(outOfRangeLabel(5))
        lambdaFrame.Controls.Add(outOfRangeText(5))
        outOfRangeLabel(5).Location = New Point(10, CInt(20 + labelY + labelHeight * 5))
        outOfRangeText(5).Location = New Point(180, CInt(20 + labelY + labelHeight * 5))

    End Sub

    ''' <summary>
    ''' Builds sensor 2's frame inside lambdaTypeFrame, with the same row layout as sensor 1 and the
    ''' filter and out-of-range pairs at index 6. There is no type combo here; sensor 2 follows the
    ''' shared lambdaSensorType.
    ''' </summary>
    Private Sub setupOtherLambda()

        Dim k As Integer
        Dim labelY As Integer
        Dim labelHeight As Single
        Dim indexOffset As Integer = 0

        otherlambdaFrame = New MyFrameBox
        lambdaTypeFrame.Controls.Add(otherlambdaFrame)
        otherlambdaFrame.Text = "Sensor #2"

        otherlambdaChannelCombo = New MyComboBox
        otherlambdaFrame.Controls.Add(otherlambdaChannelCombo)
        With otherlambdaChannelCombo
            .MyFormatFlag = TextFormatFlags.HorizontalCenter
            .Location = New Point(10, 20)
            ' The width comes from lambdaFrame, so setupLambda must already have run.
            .Width = lambdaFrame.Width - 20
            .Font = New Font("Arial", fontSize8, FontStyle.Regular)
            .Items.Clear()
            For k = 0 To UBound(lambdaSensorChannelArray)
                .Items.Add(lambdaSensorChannelArray(k).ToString)
            Next
            .SelectedIndex = engineData.lambda2SensorChannel
            AddHandler .SelectedIndexChanged, AddressOf otherLambdaChannelComboSelectedIndexChanged
        End With

        labelHeight = 25
        labelY = 35

        ' Same grid as sensor 1: rows at 55, 80, 80, 105 and 130, with rows 1 and 2 sharing a
        ' slot.
        For k = 0 To 4
            otherlambdaLabel(k) = New Label
            With otherlambdaLabel(k)
                .Location = New Point(10, 20 + labelY + labelHeight * (k + indexOffset) + LabelToTextBoxOffset)
                .AutoSize = True
                .Font = New Font("Arial", fontSize8, FontStyle.Regular)
                otherlambdaFrame.Controls.Add(otherlambdaLabel(k))
            End With

            otherlambdaText(k) = New MyTextBox
            With otherlambdaText(k)
                .Location = New Point(180, CInt(20 + labelY + labelHeight * (k + indexOffset)))
                .TextAlign = HorizontalAlignment.Center
                .Tag = k
                .Width = 60
                otherlambdaFrame.Controls.Add(otherlambdaText(k))
                AddHandler .LostFocus, AddressOf otherLambdaTextBoxLostFocus
            End With

            If k = 1 Then
                indexOffset = -1
            End If
        Next

        otherlambdaLabel(0).Text = "Lambda at 0 (V)"
        otherlambdaLabel(1).Text = "Lambda at 5 (V)"
        otherlambdaLabel(2).Text = "Voltage at (lambda=1.00)"
        otherlambdaLabel(3).Text = "Low Out Of Range Limit (V)"
        otherlambdaLabel(4).Text = "High Out of Range Limit (V)"

        otherlambdaFrame.Controls.Add(filterLabel(6))
        otherlambdaFrame.Controls.Add(filterCombo(6))
        filterCombo(6).Width = 90
        filterLabel(6).Location = New Point(10, CInt(20 + labelY + labelHeight * 4))
        filterCombo(6).Location = New Point(150, CInt(20 + labelY + labelHeight * 4))

        otherlambdaFrame.Controls.Add(outOfRangeLabel(6))
        otherlambdaFrame.Controls.Add(outOfRangeText(6))
        outOfRangeLabel(6).Location = New Point(10, CInt(20 + labelY + labelHeight * 5))
        outOfRangeText(6).Location = New Point(180, CInt(20 + labelY + labelHeight * 5))

    End Sub

    ''' <summary>
    ''' Builds the air temperature frame: a channel combo on top, a sensor type combo below it, a
    ''' Calibrate button, seven label/text rows, and the filter and out-of-range pairs at index 0.
    ''' This builder does not preselect the combos; UpdateAir selects them during the first
    ''' UpdateValues.
    ''' </summary>
    Private Sub SetupAir()

        Dim i As Integer
        Dim k, m, n As Integer

        '--------------Sensor Frame---------------
        airFrame = New MyFrameBox
        Me.Controls.Add(airFrame)
        airFrame.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        airFrame.Width = 250
        airFrame.Height = 245
        airFrame.Text = "Air Temperature "

        '-----------------Sensor Types-----------------------
        airCombo = New MyComboBox
        airFrame.Controls.Add(airCombo)
        airCombo.Width = airFrame.Width - 20
        airCombo.MyFormatFlag = TextFormatFlags.HorizontalCenter
        airCombo.Items.Clear()
        For n = 0 To UBound(tempSensorArray)
            airCombo.Items.Add(tempSensorArray(n).ToString)
        Next
        ' The handler is attached before any selection is made, so SelectedIndex assignments in
        ' UpdateAir can raise it. It writes only when the selection differs from engineData.
        AddHandler airCombo.SelectedIndexChanged, AddressOf AirComboSelectedIndexChanged


        '-----------------Sensor Channels-----------------------
        airChannelCombo = New MyComboBox
        airFrame.Controls.Add(airChannelCombo)
        airChannelCombo.Width = airFrame.Width - 20
        airChannelCombo.MyFormatFlag = TextFormatFlags.HorizontalCenter
        airChannelCombo.Items.Clear()
        For k = 0 To UBound(tempSensorChannelArray)
            airChannelCombo.Items.Add(tempSensorChannelArray(k).ToString)
        Next
        AddHandler airChannelCombo.SelectedIndexChanged, AddressOf AirChannelComboSelectedIndexChanged

        '-----------------------Calibration Button-----------------------------
        airButton = New Button
        airFrame.Controls.Add(airButton)
        With airButton
            .Text = "Calibrate"
            AddHandler .Click, AddressOf airButtonClick
        End With
        '----------------------Air Sensor Labels------------------------------
        For i = 0 To 6
            airlabel(i) = New Label
            airFrame.Controls.Add(airlabel(i))
            airlabel(i).AutoSize = True

            airText(i) = New MyTextBox
            airFrame.Controls.Add(airText(i))
            ' Tag is the row index that AirTextLostFocus switches on.
            airText(i).Tag = i
            AddHandler airText(i).LostFocus, AddressOf AirTextLostFocus
        Next

        For m = 0 To 6
            airText(m).Width = 60
        Next

        airFrame.Controls.Add(filterLabel(0))
        airFrame.Controls.Add(filterCombo(0))
        filterCombo(0).Width = 90

        airFrame.Controls.Add(outOfRangeLabel(0))
        airFrame.Controls.Add(outOfRangeText(0))

        airChannelCombo.Location = New Point(10, 20)
        airCombo.Location = New Point(10, airChannelCombo.Bottom + 5)
        airlabel(0).Location = New Point(10, airCombo.Bottom + 10)
        airText(0).Location = New Point(180, airlabel(0).Top - LabelToTextBoxOffset)

        ' Rows 1 to 4 each sit 10 pixels below the previous label's Bottom, with their text boxes
        ' at x 180, lifted by LabelToTextBoxOffset.
        For n = 1 To 4
            airlabel(n).Location = New Point(10, airlabel(n - 1).Bottom + 10)
            airText(n).Location = New Point(180, airlabel(n).Top - LabelToTextBoxOffset)
        Next
        ' Rows 5 and 6 copy the positions of rows 3 and 4 exactly. UpdateAir shows either the
        ' resistance rows 2 to 4 or the analog rows 5 and 6, never both, so the two groups can
        ' share the space.
        For n = 5 To 6
            airlabel(n).Location = New Point(airlabel(n - 2).Location)
            airText(n).Location = New Point(airText(n - 2).Location)
        Next

        ' The filter row goes below row 6, which occupies row 4's slot, so it follows the five
        ' stacked rows.
        filterLabel(0).Location = New Point(10, airlabel(6).Bottom + 10)
        filterCombo(0).Location = New Point(150, filterLabel(0).Top - LabelToTextBoxOffset)
        outOfRangeLabel(0).Location = New Point(10, filterLabel(0).Bottom + 10)
        outOfRangeText(0).Location = New Point(180, outOfRangeLabel(0).Top - LabelToTextBoxOffset)

        ' The button sits at the right edge on row 3's line, beside the resistance labels. Their
        ' text boxes are always hidden, which leaves the space free.
        airButton.Location = New Point(airFrame.Width - airButton.Width - 10, airlabel(3).Top - LabelToTextBoxOffset)

    End Sub

    ''' <summary>
    ''' thermistorCalIndex tells the modal frmSensor1 which thermistor to calibrate. It is 0 for air
    ''' here and 1 for coolant in waterButtonClick, matching the first index of
    ''' tempSensorResistance. UpdateAir afterward redraws the resistance labels with whatever the
    ''' dialog stored.
    ''' </summary>
    Private Sub airButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)

        thermistorCalIndex = 0
        frmSensor1.ShowDialog(Me)
        UpdateAir()

    End Sub

    ''' <summary>
    ''' Converts the edited temperature to ECU units and stores it in the field chosen by the box's
    ''' Tag. The setup block is written only when the value changed, so leaving a box without
    ''' editing it sends nothing.
    ''' </summary>
    Private Sub AirTextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim value As Short
        Dim airText As MyTextBox = sender

        Select Case CInt(airText.Tag)
            Case 0  '"Out of Range Low Limit"
                value = TemperatureToEcuUnits(airText.SingleValue)
                If value <> engineData.airTempLowerBounds Then
                    engineData.airTempLowerBounds = value
                    WriteSetupBlock()
                End If

            Case 1 'Out-of-Range High Limit"
                value = TemperatureToEcuUnits(airText.SingleValue)
                If value <> engineData.airTempUpperBounds Then
                    engineData.airTempUpperBounds = value
                    WriteSetupBlock()
                End If

            ' Rows 2 to 4 are resistance displays with hidden boxes, and nothing is stored for
            ' them.
            Case 2 To 4 '"Air Temperature Sensor Resistance"
                Exit Sub

            Case 5 '""Analog Temperature at 0.5 volts"
                value = TemperatureToEcuUnits(airText.SingleValue)
                If value <> engineData.airTempAnalogCal1 Then
                    engineData.airTempAnalogCal1 = value
                    WriteSetupBlock()
                End If

            Case 6 '"Analog Temperature 4.5 volts"
                value = TemperatureToEcuUnits(airText.SingleValue)
                If value <> engineData.airTempAnalogCal2 Then
                    engineData.airTempAnalogCal2 = value
                    WriteSetupBlock()
                End If

            Case Else
                MsgBox("Not Defined")
        End Select

    End Sub

    ''' <summary>
    ''' Same as airButtonClick, for the coolant thermistor at index 1.
    ''' </summary>
    Private Sub waterButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)

        thermistorCalIndex = 1
        frmSensor1.ShowDialog(Me)
        updateWater()

    End Sub

    ''' <summary>
    ''' Coolant counterpart of AirTextLostFocus. The conversion happens before the Select, so it
    ''' also runs for rows 2 to 4, whose empty case stores nothing.
    ''' </summary>
    Private Sub WaterTextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim i As Integer
        Dim value As Short
        Dim waterText As MyTextBox = sender

        i = CInt(waterText.Tag)
        value = TemperatureToEcuUnits(waterText.SingleValue)

        Select Case i
            Case 0  '"Out of Range Low Limit"
                If value <> engineData.waterTempLowerBounds Then
                    engineData.waterTempLowerBounds = value
                    WriteSetupBlock()
                End If

            Case 1 'Out-of-Range High Limit"
                If value <> engineData.waterTempUpperBounds Then
                    engineData.waterTempUpperBounds = value
                    WriteSetupBlock()
                End If

            Case 2 To 4
            Case 5 '""Analog Temperature at 0.5 volts"
                If value <> engineData.waterTempAnalogCal1 Then
                    engineData.waterTempAnalogCal1 = value
                    WriteSetupBlock()
                End If

            Case 6 '"Analog Temperature 4.5 volts"
                If value <> engineData.waterTempAnalogCal2 Then
                    engineData.waterTempAnalogCal2 = value
                    WriteSetupBlock()
                End If

            Case Else
                MsgBox("Not Defined")
        End Select

    End Sub

    ''' <summary>
    ''' Refreshes the air frame from engineData in three stages. Channel 0 hides every row and the
    ''' type combo and returns before any values are filled. Type 0 hides the rows but leaves the
    ''' type combo visible so that a type can be chosen. Otherwise it fills labels, unit strings and
    ''' values, and the channel decides which row group is shown.
    ''' </summary>
    Private Sub UpdateAir()

        Dim i As Integer
        Dim byteValue As Boolean
        Dim unitString As String

        airCombo.SelectedIndex = engineData.airTempSensorType
        airChannelCombo.SelectedIndex = engineData.airTempSensorChannel
        If engineData.airTempSensorChannel = 0 Then
            For i = 0 To 6
                airlabel(i).Visible = False
                airText(i).Visible = False
            Next
            airButton.Visible = False
            filterCombo(0).Visible = False
            filterLabel(0).Visible = False
            outOfRangeLabel(0).Visible = False
            outOfRangeText(0).Visible = False
            airCombo.Visible = False
            ' The early exit leaves the label texts and box values from the previous call; they
            ' are refilled once a channel is chosen.
            Exit Sub
        Else
            airCombo.Visible = True
        End If

        If engineData.airTempSensorType = 0 Then
            byteValue = False
        Else
            byteValue = True
        End If

        For i = 0 To 6
            airlabel(i).Visible = byteValue
            airText(i).Visible = byteValue
        Next
        airButton.Visible = byteValue
        filterCombo(0).Visible = byteValue
        filterLabel(0).Visible = byteValue
        outOfRangeLabel(0).Visible = byteValue
        outOfRangeText(0).Visible = byteValue

        If byteValue Then

            ' systemTempType 0 gives Fahrenheit unit strings and any other value gives Celsius.
            ' The analog row labels test for 1 instead, which gives the same result for the values
            ' 0 and 1.
            If engineData.systemTempType = 0 Then
                unitString = myDegChar & "F"
            Else
                unitString = myDegChar & "C"
            End If

            airlabel(0).Text = "Low Out Of Range Limit (" & unitString & ")"
            airlabel(1).Text = "High Out Of Range Limit (" & unitString & ")"
            outOfRangeLabel(0).Text = "Out of Range Value (" & unitString & ")"

            ' The resistance labels pair fixed reference temperatures of 0, 20 and 80 C with the
            ' current table entries tempSensorResistance(0, 0 to 2). The number is joined in its
            ' default string form, not formatted.
            airlabel(2).Text = " 0" & myDegChar & "C ( 32" & myDegChar & "F) " & " ~ " & EcuUnitsToTempResistance(engineData.tempSensorResistance(0, 0)) & " Ohms"
            airlabel(3).Text = "20" & myDegChar & "C ( 68" & myDegChar & "F) " & " ~ " & EcuUnitsToTempResistance(engineData.tempSensorResistance(0, 1)) & " Ohms"
            airlabel(4).Text = "80" & myDegChar & "C (176" & myDegChar & "F) " & " ~ " & EcuUnitsToTempResistance(engineData.tempSensorResistance(0, 2)) & " Ohms"

            If engineData.systemTempType = 1 Then
                airlabel(5).Text = "Temperature (" & myDegChar & "C) at 0.5v"
                airlabel(6).Text = "Temperature (" & myDegChar & "C) at 4.5v"
            Else
                airlabel(5).Text = "Temperature (" & myDegChar & "F) at 0.5v"
                airlabel(6).Text = "Temperature (" & myDegChar & "F) at 4.5v"
            End If

            ' Boxes 2 to 4 are hidden in every case; the resistance values are shown only through
            ' the label text.
            airText(2).Visible = False
            airText(3).Visible = False
            airText(4).Visible = False

            ' Channels above 1 are analog: the 0.5 V and 4.5 V calibration rows are shown, and the
            ' resistance rows and the button are hidden. Channel 1 uses the thermistor table: the
            ' resistance rows and the button are shown, and the button is enabled only when the
            ' type is 1.
            If engineData.airTempSensorChannel > 1 Then '"Analog Thermistor"
                airlabel(2).Visible = False
                airlabel(3).Visible = False
                airlabel(4).Visible = False

                airlabel(5).Visible = True
                airlabel(6).Visible = True

                airButton.Visible = False

                airText(5).Visible = True
                airText(6).Visible = True
            Else
                Debug.Print("Default/User")

                If engineData.airTempSensorType > 1 Then
                    airButton.Enabled = False
                Else
                    airButton.Enabled = True
                End If

                airButton.Visible = True
                airlabel(2).Visible = True
                airlabel(3).Visible = True
                airlabel(4).Visible = True
                airlabel(2).Enabled = True
                airlabel(3).Enabled = True
                airlabel(4).Enabled = True

                airlabel(5).Visible = False
                airlabel(6).Visible = False

                airText(5).Visible = False
                airText(6).Visible = False
            End If

            ' Limits show whole degrees (F0) and calibration points show one decimal, all within
            ' -100 to 3000 in the current display unit.
            With airText(0)
                .myMinValue = -100
                .myMaxValue = 3000
                .myFormat = "F0"
                .myValue = EcuUnitsToTemperature(engineData.airTempLowerBounds)
                .Text = .myValue.ToString(.myFormat)
                .TextAlign = HorizontalAlignment.Center
            End With

            With airText(1)
                .myMinValue = -100
                .myMaxValue = 3000
                .myFormat = "F0"
                .myValue = EcuUnitsToTemperature(engineData.airTempUpperBounds)
                .Text = .myValue.ToString(.myFormat)
                .TextAlign = HorizontalAlignment.Center
            End With

            With airText(5)
                .myMinValue = -100
                .myMaxValue = 3000
                .myFormat = "F1"
                .myValue = EcuUnitsToTemperature(engineData.airTempAnalogCal1)
                .Text = .myValue.ToString(.myFormat)
                .TextAlign = HorizontalAlignment.Center
            End With

            With airText(6)
                .myMinValue = -100
                .myMaxValue = 3000
                .myFormat = "F1"
                .myValue = EcuUnitsToTemperature(engineData.airTempAnalogCal2)
                .Text = .myValue.ToString(.myFormat)
                .TextAlign = HorizontalAlignment.Center
            End With

            ' The hidden resistance boxes are still filled, from the same table entries as the
            ' labels, with a range of 0 to 116000 ohms.
            For i = 2 To 4  'Air
                With airText(i)
                    .myMinValue = 0
                    .myMaxValue = 116000
                    .myFormat = "F0"
                    .myValue = EcuUnitsToTempResistance(engineData.tempSensorResistance(0, i - 2))
                    .Text = .myValue.ToString(.myFormat)
                    .TextAlign = HorizontalAlignment.Center
                End With
            Next

            With outOfRangeText(0)
                .myMinValue = -3000
                .myMaxValue = 3000
                .myFormat = "F1"
                .myValue = EcuUnitsToTemperature(engineData.airTempSensorOutOfRangeValue)
                .Text = .myValue.ToString(.myFormat)
                .TextAlign = HorizontalAlignment.Center
            End With

            ' The type combo stays visible only on channel 1, where the type selects the
            ' thermistor table; on analog channels it is hidden once a type is set.
            If engineData.airTempSensorChannel = 1 Then
                airCombo.Visible = True
            Else
                airCombo.Visible = False
            End If


        End If

    End Sub

    ''' <summary>
    ''' Coolant counterpart of SetupAir, using filter and out-of-range index 1. Unlike SetupAir, it
    ''' preselects both combos from engineData before attaching their handlers.
    ''' </summary>
    Private Sub setupWater()

        Dim i As Integer
        Dim k, m, n As Integer

        '--------------Sensor Frame---------------
        waterFrame = New MyFrameBox
        Me.Controls.Add(waterFrame)
        waterFrame.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        waterFrame.Width = 250
        waterFrame.Height = 245
        waterFrame.Text = "Coolant Temperature "

        '-----------------Sensor Types-----------------------
        waterCombo = New MyComboBox
        waterFrame.Controls.Add(waterCombo)
        waterCombo.Width = waterFrame.Width - 20
        waterCombo.MyFormatFlag = TextFormatFlags.HorizontalCenter
        waterCombo.Items.Clear()
        For n = 0 To UBound(tempSensorArray)
            waterCombo.Items.Add(tempSensorArray(n).ToString)
        Next
        waterCombo.SelectedIndex = engineData.waterTempSensorType
        AddHandler waterCombo.SelectedIndexChanged, AddressOf WaterComboSelectedIndexChanged


        '-----------------Sensor Channels-----------------------
        waterChannelCombo = New MyComboBox
        waterFrame.Controls.Add(waterChannelCombo)
        waterChannelCombo.Width = waterFrame.Width - 20
        waterChannelCombo.MyFormatFlag = TextFormatFlags.HorizontalCenter
        waterChannelCombo.Items.Clear()
        For k = 0 To UBound(tempSensorChannelArray)
            waterChannelCombo.Items.Add(tempSensorChannelArray(k).ToString)
        Next
        waterChannelCombo.SelectedIndex = engineData.waterTempSensorChannel
        AddHandler waterChannelCombo.SelectedIndexChanged, AddressOf WaterChannelComboSelectedIndexChanged

        '-----------------------Calibration Button-----------------------------
        waterButton = New Button
        waterFrame.Controls.Add(waterButton)
        With waterButton
            .Text = "Calibrate"
            AddHandler .Click, AddressOf waterButtonClick
        End With
        '----------------------Water Sensor Labels------------------------------
        For i = 0 To 6
            waterlabel(i) = New Label
            waterFrame.Controls.Add(waterlabel(i))
            waterlabel(i).AutoSize = True

            waterText(i) = New MyTextBox
            waterFrame.Controls.Add(waterText(i))
            waterText(i).Tag = i
            AddHandler waterText(i).LostFocus, AddressOf WaterTextLostFocus
        Next

        For m = 0 To 6
            waterText(m).Width = 60
        Next

        waterFrame.Controls.Add(filterLabel(1))
        waterFrame.Controls.Add(filterCombo(1))
        filterCombo(1).Width = 90

        waterFrame.Controls.Add(outOfRangeLabel(1))
        waterFrame.Controls.Add(outOfRangeText(1))

        waterChannelCombo.Location = New Point(10, 20)
        waterCombo.Location = New Point(10, waterChannelCombo.Bottom + 5)
        waterlabel(0).Location = New Point(10, waterCombo.Bottom + 10)
        waterText(0).Location = New Point(180, waterlabel(0).Top - LabelToTextBoxOffset)

        ' Same stacking as the air frame: rows 1 to 4 below each other, and rows 5 and 6 on top of
        ' rows 3 and 4.
        For n = 1 To 4
            waterlabel(n).Location = New Point(10, waterlabel(n - 1).Bottom + 10)
            waterText(n).Location = New Point(180, waterlabel(n).Top - LabelToTextBoxOffset)
        Next
        For n = 5 To 6
            waterlabel(n).Location = New Point(waterlabel(n - 2).Location)
            waterText(n).Location = New Point(waterText(n - 2).Location)
        Next

        filterLabel(1).Location = New Point(10, waterlabel(6).Bottom + 10)
        filterCombo(1).Location = New Point(150, filterLabel(1).Top - LabelToTextBoxOffset)
        outOfRangeLabel(1).Location = New Point(10, filterLabel(1).Bottom + 10)
        outOfRangeText(1).Location = New Point(180, outOfRangeLabel(0).Top - LabelToTextBoxOffset)

        ' The Calibrate button goes on row 3's line at the right edge, as in the air frame.
        waterButton.Location = New Point(waterFrame.Width - waterButton.Width - 10, waterlabel(3).Top - LabelToTextBoxOffset)

    End Sub

    ''' <summary>
    ''' Builds a coolant frame with only a type combo and a fixed grid of seven rows from y 50 at
    ''' 25-pixel spacing. No channel combo is created, and the button, filter and out-of-range
    ''' positions are fixed numbers instead of being derived from the rows.
    ''' </summary>
    Private Sub SetupWaterOld() '*** No longer needed

        Dim i As Integer
        Dim labelY As Single
        Dim m As Integer

        waterFrame = New MyFrameBox
        Me.Controls.Add(waterFrame)
        waterFrame.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        waterFrame.Width = 250
        waterFrame.Height = 230
        waterFrame.Text = "Coolant Temperature "

        waterCombo = New MyComboBox
        waterFrame.Controls.Add(waterCombo)

        '-----------------Sensor Types-----------------------
        With waterCombo
            .Location = New Point(10, 20)
            .Width = waterFrame.Width - 20
            .MyFormatFlag = TextFormatFlags.HorizontalCenter
            .Items.Clear()
            For i = 0 To UBound(tempSensorArray)
                .Items.Add(tempSensorArray(i).ToString)
            Next
            .SelectedIndex = engineData.waterTempSensorType
            AddHandler .SelectedIndexChanged, AddressOf WaterComboSelectedIndexChanged
        End With

        '-----------------------Calibration Button-----------------------------
        waterButton = New Button
        waterFrame.Controls.Add(waterButton)
        With waterButton
            .Text = "Calibrate"
            AddHandler .Click, AddressOf waterButtonClick
        End With

        '----------------------Water Temperature Labels------------------------------
        For i = 0 To 6
            waterlabel(i) = New Label
            waterFrame.Controls.Add(waterlabel(i))
            waterlabel(i).AutoSize = True

            waterText(i) = New MyTextBox
            waterFrame.Controls.Add(waterText(i))
            waterText(i).Tag = i
            AddHandler waterText(i).LostFocus, AddressOf WaterTextLostFocus
        Next

        ' labelY is half the height difference between a text box and a label, so a label placed
        ' at the box top plus labelY is vertically centered on the box.
        labelY = CSng((waterText(0).Height - waterlabel(0).Height) / 2)

        For m = 0 To 6
            waterlabel(m).Location = New Point(10, CInt(50 + labelY + m * 25))
            waterText(m).Location = New Point(180, 50 + m * 25)
            waterText(m).Width = 60
        Next

        waterButton.Location = New Point(waterFrame.Width - waterButton.Width - 10, 125)

        waterFrame.Controls.Add(filterLabel(1))
        waterFrame.Controls.Add(filterCombo(1))
        filterCombo(1).Width = 90
        filterLabel(1).Location = New Point(10, CInt(50 + labelY + 125))
        filterCombo(1).Location = New Point(150, 175)

        waterFrame.Controls.Add(outOfRangeLabel(1))
        waterFrame.Controls.Add(outOfRangeText(1))
        outOfRangeLabel(1).Location = New Point(10, CInt(50 + labelY + 150))
        outOfRangeText(1).Location = New Point(180, 200)

    End Sub

    ''' <summary>
    ''' Coolant counterpart of UpdateAir, reading index 1 of tempSensorResistance and the water
    ''' fields, with the same three stages. Channel 0 hides everything and returns; type 0 hides the
    ''' rows but keeps the type combo; otherwise the channel chooses between the resistance rows and
    ''' the analog calibration rows.
    ''' </summary>
    Private Sub updateWater()

        Dim i As Integer
        Dim byteValue As Boolean
        Dim unitString As String

        waterCombo.SelectedIndex = engineData.waterTempSensorType
        waterChannelCombo.SelectedIndex = engineData.waterTempSensorChannel
        If engineData.waterTempSensorChannel = 0 Then
            For i = 0 To 6
                waterlabel(i).Visible = False
                waterText(i).Visible = False
            Next
            waterButton.Visible = False
            filterCombo(1).Visible = False
            filterLabel(1).Visible = False
            outOfRangeLabel(1).Visible = False
            outOfRangeText(1).Visible = False
            waterCombo.Visible = False
            Exit Sub
        Else
            waterCombo.Visible = True
        End If

        If engineData.waterTempSensorType = 0 Then 'waterTempSensorType = none
            byteValue = False
        Else
            byteValue = True
        End If

        For i = 0 To 6
            waterlabel(i).Visible = byteValue
            waterText(i).Visible = byteValue
        Next
        waterButton.Visible = byteValue
        filterCombo(1).Visible = byteValue
        filterLabel(1).Visible = byteValue
        outOfRangeLabel(1).Visible = byteValue
        outOfRangeText(1).Visible = byteValue

        If byteValue Then

            If engineData.systemTempType = 0 Then
                unitString = myDegChar & "F"
            Else
                unitString = myDegChar & "C"
            End If

            waterlabel(0).Text = "Low Out Of Range Limit (" & unitString & ")"
            waterlabel(1).Text = "High Out Of Range Limit (" & unitString & ")"
            outOfRangeLabel(1).Text = "Out of Range Value (" & unitString & ")"

            waterlabel(2).Text = " 0" & myDegChar & "C ( 32" & myDegChar & "F) " & " ~ " & EcuUnitsToTempResistance(engineData.tempSensorResistance(1, 0)) & " Ohms"
            waterlabel(3).Text = "20" & myDegChar & "C ( 68" & myDegChar & "F) " & " ~ " & EcuUnitsToTempResistance(engineData.tempSensorResistance(1, 1)) & " Ohms"
            waterlabel(4).Text = "80" & myDegChar & "C (176" & myDegChar & "F) " & " ~ " & EcuUnitsToTempResistance(engineData.tempSensorResistance(1, 2)) & " Ohms"

            If engineData.systemTempType = 1 Then
                waterlabel(5).Text = "Temperature (" & myDegChar & "C) at 0.5v"
                waterlabel(6).Text = "Temperature (" & myDegChar & "C) at 4.5v"
            Else
                waterlabel(5).Text = "Temperature (" & myDegChar & "F) at 0.5v"
                waterlabel(6).Text = "Temperature (" & myDegChar & "F) at 4.5v"
            End If


            waterText(2).Visible = False
            waterText(3).Visible = False
            waterText(4).Visible = False

            ' A channel above 1 is an analog input with 0.5 V and 4.5 V calibration rows. Channel
            ' 1 uses the thermistor resistance rows and the Calibrate button, which is enabled
            ' only for type 1.
            If engineData.waterTempSensorChannel > 1 Then '"Analog Thermistor"
                waterlabel(2).Visible = False
                waterlabel(3).Visible = False
                waterlabel(4).Visible = False

                waterlabel(5).Visible = True
                waterlabel(6).Visible = True

                waterButton.Visible = False

                waterText(5).Visible = True
                waterText(6).Visible = True
            Else
                Debug.Print("Default/User")

                If engineData.waterTempSensorType > 1 Then
                    waterButton.Enabled = False
                Else
                    waterButton.Enabled = True
                End If

                waterButton.Visible = True
                waterlabel(2).Visible = True
                waterlabel(3).Visible = True
                waterlabel(4).Visible = True
                waterlabel(2).Enabled = True
                waterlabel(3).Enabled = True
                waterlabel(4).Enabled = True

                waterlabel(5).Visible = False
                waterlabel(6).Visible = False

                waterText(5).Visible = False
                waterText(6).Visible = False
            End If

            With waterText(0)
                .myMinValue = -100
                .myMaxValue = 3000
                .myFormat = "F0"
                .myValue = EcuUnitsToTemperature(engineData.waterTempLowerBounds)
                .Text = .myValue.ToString(.myFormat)
                .TextAlign = HorizontalAlignment.Center
            End With

            With waterText(1)
                .myMinValue = -100
                .myMaxValue = 3000
                .myFormat = "F0"
                .myValue = EcuUnitsToTemperature(engineData.waterTempUpperBounds)
                .Text = .myValue.ToString(.myFormat)
                .TextAlign = HorizontalAlignment.Center
            End With

            With waterText(5)
                .myMinValue = -100
                .myMaxValue = 3000
                .myFormat = "F1"
                .myValue = EcuUnitsToTemperature(engineData.waterTempAnalogCal1)
                .Text = .myValue.ToString(.myFormat)
                .TextAlign = HorizontalAlignment.Center
            End With

            With waterText(6)
                .myMinValue = -100
                .myMaxValue = 3000
                .myFormat = "F1"
                .myValue = EcuUnitsToTemperature(engineData.waterTempAnalogCal2)
                .Text = .myValue.ToString(.myFormat)
                .TextAlign = HorizontalAlignment.Center
            End With

            For i = 2 To 4  'Water
                With waterText(i)
                    .myMinValue = 0
                    .myMaxValue = 116000
                    .myFormat = "F0"
                    .myValue = EcuUnitsToTempResistance(engineData.tempSensorResistance(1, i - 2))
                    .Text = .myValue.ToString(.myFormat)
                    .TextAlign = HorizontalAlignment.Center
                End With
            Next

            With outOfRangeText(1)
                .myMinValue = -3000
                .myMaxValue = 3000
                .myFormat = "F1"
                .myValue = EcuUnitsToTemperature(engineData.waterTempSensorOutOfRangeValue)
                .Text = .myValue.ToString(.myFormat)
                .TextAlign = HorizontalAlignment.Center
            End With

            ' As for air, the type combo stays visible only on channel 1 once a type is set.
            If engineData.waterTempSensorChannel = 1 Then
                waterCombo.Visible = True
            Else
                waterCombo.Visible = False
            End If


        End If

    End Sub

    ''' <summary>
    ''' Refreshes the coolant controls without any channel 0 handling: visibility follows the type
    ''' alone. Rows 5 and 6 are moved on every call, and the resistance rows, their boxes and the
    ''' button are enabled only for type 1. At the end it asks visible dependent forms to recompute
    ''' their enables and redraw.
    ''' </summary>
    Private Sub UpdateWaterOld() '*** No longer needed ***
        Dim i As Integer
        Dim Enable As Boolean
        Dim unitString As String

        If engineData.waterTempSensorType = 0 Then
            Enable = False
        Else
            Enable = True
        End If

        For i = 0 To 4  'Water lables
            waterlabel(i).Visible = Enable
            waterText(i).Visible = Enable
        Next

        waterButton.Visible = Enable
        filterLabel(1).Visible = Enable
        filterCombo(1).Visible = Enable
        outOfRangeLabel(1).Visible = Enable
        outOfRangeText(1).Visible = Enable

        waterCombo.SelectedIndex = engineData.waterTempSensorType

        If engineData.systemTempType = 0 Then
            unitString = myDegChar & "F"
        Else
            unitString = myDegChar & "C"
        End If

        waterlabel(0).Text = "Low Out Of Range Limit (" & unitString & ")"
        waterlabel(1).Text = "High Out Of Range Limit (" & unitString & ")"
        outOfRangeLabel(1).Text = "Out of Range Value (" & unitString & ")"

        waterlabel(2).Text = " 0" & myDegChar & "C ( 32" & myDegChar & "F) " & " ~ " & EcuUnitsToTempResistance(engineData.tempSensorResistance(1, 0)) & " Ohms"
        waterlabel(3).Text = "20" & myDegChar & "C ( 68" & myDegChar & "F) " & " ~ " & EcuUnitsToTempResistance(engineData.tempSensorResistance(1, 1)) & " Ohms"
        waterlabel(4).Text = "80" & myDegChar & "C (176" & myDegChar & "F) " & " ~ " & EcuUnitsToTempResistance(engineData.tempSensorResistance(1, 2)) & " Ohms"

        If engineData.systemTempType = 1 Then
            waterlabel(5).Text = "Temperature (" & myDegChar & "C) at 0.5v"
            waterlabel(6).Text = "Temperature (" & myDegChar & "C) at 4.5v"
        Else
            waterlabel(5).Text = "Temperature (" & myDegChar & "F) at 0.5v"
            waterlabel(6).Text = "Temperature (" & myDegChar & "F) at 4.5v"
        End If

        ' Rows 5 and 6 are moved onto rows 2 and 3 on each call, with their boxes in row 4's box
        ' column.
        waterlabel(5).Location = New Point(waterlabel(2).Location.X, waterlabel(2).Location.Y)
        waterlabel(6).Location = New Point(waterlabel(3).Location.X, waterlabel(3).Location.Y)
        waterText(5).Location = New Point(waterText(4).Left, waterlabel(5).Top)
        waterText(6).Location = New Point(waterText(4).Left, waterlabel(6).Top)

        If engineData.waterTempSensorChannel >= 2 Then '"Analog Thermistor"
            waterlabel(2).Visible = False
            waterlabel(3).Visible = False
            waterlabel(4).Visible = False
            waterlabel(5).Visible = True
            waterlabel(6).Visible = True
            waterButton.Visible = False
            waterText(5).Visible = True
            waterText(6).Visible = True
        Else
            waterlabel(2).Visible = True
            waterlabel(3).Visible = True
            waterlabel(4).Visible = True
            waterlabel(5).Visible = False
            waterlabel(6).Visible = False
            waterButton.Visible = True
            waterText(5).Visible = False
            waterText(6).Visible = False
        End If

        If engineData.waterTempSensorType = 1 Then
            Enable = True
        Else
            Enable = False
        End If

        ' The loop sets the button's Enabled on every pass, so it ends with the type-1 value.
        ' Boxes 2 to 4 are hidden here as well.
        For i = 2 To 4
            waterButton.Enabled = Enable
            waterlabel(i).Enabled = Enable
            waterText(i).Enabled = Enable
            waterText(i).Visible = False
        Next

        With waterText(0)
            .myMinValue = -100
            .myMaxValue = 3000
            .myFormat = "F0"
            .myValue = EcuUnitsToTemperature(engineData.waterTempLowerBounds)
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        With waterText(1)
            .myMinValue = -100
            .myMaxValue = 3000
            .myFormat = "F0"
            .myValue = EcuUnitsToTemperature(engineData.waterTempUpperBounds)
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        With waterText(5)
            .myMinValue = -100
            .myMaxValue = 3000
            .myFormat = "F1"
            .myValue = EcuUnitsToTemperature(engineData.waterTempAnalogCal1)
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        With waterText(6)
            .myMinValue = -100
            .myMaxValue = 3000
            .myFormat = "F1"
            .myValue = EcuUnitsToTemperature(engineData.waterTempAnalogCal2)
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        For i = 2 To 4  'Water
            With waterText(i)
                .myMinValue = 0
                .myMaxValue = 116000
                .myFormat = "F0"
                .myValue = EcuUnitsToTempResistance(engineData.tempSensorResistance(1, i - 2))
                .Text = .myValue.ToString(.myFormat)
                .TextAlign = HorizontalAlignment.Center
            End With
        Next

        With outOfRangeText(1)
            .myValue = EcuUnitsToTemperature(engineData.waterTempSensorOutOfRangeValue)
            .myMinValue = -3000
            .myMaxValue = 3000
            .myFormat = "F1"
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        ' Only visible dependent forms are asked to recompute their enables and redraw.
        If frmMain.frmCompArray(3).Visible Then
            frmMain.frmCompArray(3).setupEnables()
            frmMain.frmCompArray(3).updateFrame()
        End If

        If frmMain.frmCompArray(1).Visible Then
            frmMain.frmCompArray(1).setupEnables()
            frmMain.frmCompArray(1).updateFrame()
        End If

        If frmSetup.Visible Then
            frmSetup.setupFuelEnables()
            frmSetup.setupIgnitionEnables()
        End If

    End Sub

    ''' <summary>
    ''' Builds the TPS frame: a narrowed type combo with a live voltage label to its right, four
    ''' label/text rows on a 25-pixel grid from y 50, and the filter and out-of-range pairs at index
    ''' 3.
    ''' </summary>
    Private Sub SetupTps()

        Dim j As Integer
        Dim labelY As Single  'used for calculating label position
        Dim k As Integer

        '--------------Sensor Frame---------------
        tpsFrame = New MyFrameBox
        Me.Controls.Add(tpsFrame)
        tpsFrame.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        tpsFrame.Width = 250
        tpsFrame.Height = 205
        tpsFrame.Text = "TPS "

        tpsCombo = New MyComboBox
        tpsFrame.Controls.Add(tpsCombo)

        '------------------Sensor Types----------------------------
        With tpsCombo
            .Location = New Point(10, 20)
            ' The width is the frame width less 120, which gives 130 pixels and leaves room for
            ' tpsLabel(4) at tpsCombo.Right + 10.
            .Width = tpsFrame.Width - 120
            .MyFormatFlag = TextFormatFlags.HorizontalCenter
            .Items.Clear()
            For j = 0 To UBound(tpsSensorArray)
                .Items.Add(tpsSensorArray(j).ToString)
            Next
            .SelectedIndex = engineData.tpsSensorType
            AddHandler .SelectedIndexChanged, AddressOf TpsComboSelectedIndexChanged
        End With

        'tpsText(0) = Analog Throttle Position Sensor Min Volts
        'tpsText(1) = Analog Throttle Position Sensor Max Volts
        'tpsText( 2) = Low Limit
        'tpsText( 3) = High Limit

        '------------------Labels---------------------------------
        For j = 0 To 3
            tpsLabel(j) = New Label
            tpsFrame.Controls.Add(tpsLabel(j))
            tpsLabel(j).AutoSize = True

            tpsText(j) = New MyTextBox
            tpsFrame.Controls.Add(tpsText(j))
            tpsText(j).Tag = j
            AddHandler tpsText(j).LostFocus, AddressOf TpsTextLostFocus
        Next

        tpsLabel(4) = New Label 'TPS voltage
        tpsFrame.Controls.Add(tpsLabel(4))
        tpsLabel(4).AutoSize = True

        ' labelY is half of the box height minus the label height, and centers each label on its
        ' box.
        labelY = CSng((tpsText(0).Height - tpsLabel(0).Height) / 2)

        For k = 0 To 3
            tpsLabel(k).Location = New Point(10, CInt(50 + 25 * k + labelY))
            tpsText(k).Location = New Point(180, 50 + 25 * k)
            tpsText(k).Width = 60
        Next

        tpsLabel(0).Text = "  0% Throttle Voltage"
        tpsLabel(1).Text = "100% Throttle Voltage"
        tpsLabel(2).Text = "Low Out Of Range Limit (V)"
        tpsLabel(3).Text = "High Out Of Range Limit (V)"
        tpsLabel(4).Text = "TPS Voltage"
        tpsLabel(4).Location = New Point(tpsCombo.Right + 10, 20)

        tpsFrame.Controls.Add(filterLabel(3))
        tpsFrame.Controls.Add(filterCombo(3))
        filterCombo(3).Width = 90
        ' The filter and out-of-range rows continue the grid as rows 4 and 5: 50 + 100 gives 150
        ' and 50 + 125 gives 175, with the labels shifted by labelY.
        filterLabel(3).Location = New Point(10, CInt(50 + labelY + 100))
        filterCombo(3).Location = New Point(150, 150)

        tpsFrame.Controls.Add(outOfRangeLabel(3))
        tpsFrame.Controls.Add(outOfRangeText(3))
        outOfRangeLabel(3).Text = "Out of Range (%)"
        outOfRangeLabel(3).Location = New Point(10, CInt(50 + labelY + 125))
        outOfRangeText(3).Location = New Point(180, 175)

    End Sub

    ''' <summary>
    ''' Public entry that rewrites the live voltage label from realTimeData.tpsVolts to two
    ''' decimals. It changes no stored setting.
    ''' </summary>
    Public Sub UpdateTpsVoltage()
        tpsLabel(4).Text = "TPS Voltage " & realTimeData.tpsVolts.ToString("F2")
    End Sub

    ''' <summary>
    ''' All four TPS rows are voltages, so one VoltsToEcuUnits conversion, with 5 as its second
    ''' argument, serves every case before the Select. The min and max volts are stored unsigned
    ''' through CUShort, and the out-of-range bounds as Short.
    ''' </summary>
    Private Sub TpsTextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim i As Integer
        Dim value As Short
        Dim tpsText As MyTextBox = sender


        i = CInt(tpsText.Tag)
        value = VoltsToEcuUnits(tpsText.SingleValue, 5)

        Select Case i
            Case 0   'Analog Throttle Position Sensor Min Volts
                If value <> engineData.tpsSensorMinVolts Then
                    engineData.tpsSensorMinVolts = CUShort(value)
                    WriteSetupBlock()
                End If

            Case 1   'Analog Throttle Position Sensor Max Volts
                If value <> engineData.tpsSensorMaxVolts Then
                    engineData.tpsSensorMaxVolts = CUShort(value)
                    WriteSetupBlock()
                End If

            Case 2   'Low Limit
                If value <> engineData.tpsSensorLowerBounds Then
                    engineData.tpsSensorLowerBounds = value
                    WriteSetupBlock()
                End If

            Case 3  'High Limit
                If value <> engineData.tpsSensorUpperBounds Then
                    engineData.tpsSensorUpperBounds = value
                    WriteSetupBlock()
                End If

        End Select

    End Sub

    ''' <summary>
    ''' Type 0 hides the rows, the voltage label, and the filter and out-of-range pairs, but the
    ''' values are filled either way. All four rows show volts to two decimals within 0 to 5. The
    ''' out-of-range value is a percentage from EcuUnitsToPercent.
    ''' </summary>
    Private Sub UpdateTps()

        Dim Byte_Value As Boolean
        Dim k As Integer

        If engineData.tpsSensorType = 0 Then
            Byte_Value = False
        Else
            Byte_Value = True
        End If

        For k = 0 To 3
            tpsLabel(k).Visible = Byte_Value
            tpsText(k).Visible = Byte_Value
        Next

        tpsLabel(4).Visible = Byte_Value
        filterCombo(3).Visible = Byte_Value
        filterLabel(3).Visible = Byte_Value
        outOfRangeLabel(3).Visible = Byte_Value
        outOfRangeText(3).Visible = Byte_Value

        tpsCombo.SelectedIndex = engineData.tpsSensorType

        With tpsText(0)
            .myMinValue = 0
            .myMaxValue = 5
            .myFormat = "F2"
            .myValue = EcuUnitsToVolts(engineData.tpsSensorMinVolts)
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        With tpsText(1)
            .myMinValue = 0
            .myMaxValue = 5
            .myFormat = "F2"
            .myValue = EcuUnitsToVolts(engineData.tpsSensorMaxVolts)
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        With tpsText(2)
            .myMinValue = 0
            .myMaxValue = 5
            .myFormat = "F2"
            .myValue = EcuUnitsToVolts(engineData.tpsSensorLowerBounds)
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        With tpsText(3)
            .myMinValue = 0
            .myMaxValue = 5
            .myFormat = "F2"
            .myValue = EcuUnitsToVolts(engineData.tpsSensorUpperBounds)
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        With outOfRangeText(3)
            .myMaxValue = 3000
            .myMinValue = -3000
            .myFormat = "F1"
            .myValue = EcuUnitsToPercent(engineData.tpsSensorOutOfRangeValue)
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

    End Sub

    ''' <summary>
    ''' Builds the display-units frame: four unit combos, two stoichiometric ratio boxes with their
    ''' labels, and a reference list of common ratios. It ends by calling UpdateUnits while
    ''' setupFlag is still True. That call selects the stored units and skips the lambda
    ''' out-of-range boxes, which setupOutOfRange has not created yet.
    ''' </summary>
    Private Sub SetupUnitsFrame()
        Dim i, j, m As Integer
        Dim d, e, f, g As Integer

        unitFrame = New MyFrameBox
        Me.Controls.Add(unitFrame)
        unitFrame.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        unitFrame.Height = 125
        unitFrame.Text = "Display Units "

        For i = 0 To UBound(unitCombo)
            unitCombo(i) = New MyComboBox
            unitFrame.Controls.Add(unitCombo(i))
            ' Combo 0 goes at (10, 20), combo 1 at (10, 50) and combo 3 at (10, 80) in the left
            ' column. Combo 2 goes at (250, 10), above the ratio labels and boxes whose Enabled it
            ' controls through lambdaDisplayType.
            If i < 2 Then
                unitCombo(i).Location = New Point(10, 20 + i * 30)
            ElseIf i = 3 Then
                unitCombo(i).Location = New Point(10, 80)
            Else
                unitCombo(i).Location = New Point(250, 10)
            End If
            unitCombo(i).Width = 200
            unitCombo(i).MyFormatFlag = TextFormatFlags.HorizontalCenter
            unitCombo(i).Items.Clear()
            unitCombo(i).Tag = i
        Next

        '--------------------------Label-------------------------------
        For j = 0 To UBound(unitLabel)
            unitLabel(j) = New Label
            unitFrame.Controls.Add(unitLabel(j))
            With unitLabel(j)
                .AutoSize = True
                .Font = New Font("Arial", fontSize8, FontStyle.Regular)
            End With
        Next
        unitLabel(0).Text = "Primary Table Stoichiometric Air-Fuel Ratio"
        unitLabel(1).Text = "Secondary Table Stoichiometric Air-Fuel Ratio"
        unitLabel(2).Text = "Common Stoichiometric Air-Fuel Ratios" & vbNewLine & "14.7 - Gasoline" & vbNewLine & "15.5 - LPG" & vbNewLine & "6.4 - Methanol" & vbNewLine & "9.0 - Ethanol" & vbNewLine & "17.2 - CNG" & vbNewLine & "14.6 - Diesel"
        unitLabel(0).Location = New Point(250, 40)
        unitLabel(1).Location = New Point(250, 70)
        ' The fuel reference text sits at x 560, to the right of the ratio boxes.
        unitLabel(2).Location = New Point(560, 10)

        '--------------------------TextBox-------------------------------
        For m = 0 To UBound(unitText)
            unitText(m) = New MyTextBox
            unitFrame.Controls.Add(unitText(m))
            With unitText(m)
                .Width = 60
                .Font = New Font("Arial", fontSize8, FontStyle.Regular)
                .TextAlign = HorizontalAlignment.Center
                .myMaxValue = 20
                .myMinValue = 0
                ' Both boxes are placed right of label 1, the longer text, so they share one
                ' column; each box is aligned to its own label's row.
                .Location = New Point(unitLabel(1).Right + 10, unitLabel(m).Top - LabelToTextBoxOffset)
                .myFormat = "F2"
                .Tag = m
                AddHandler unitText(m).LostFocus, AddressOf unitTextLostFocus
            End With
        Next

        ' Combo 2 is stretched from the labels' left edge to the boxes' right edge, so it spans
        ' the ratio block beneath it.
        unitCombo(2).Width = unitText(0).Right - unitLabel(0).Left

        unitCombo(0).Items.Clear()
        For d = 0 To UBound(systemPressureTypeArray)
            unitCombo(0).Items.Add(systemPressureTypeArray(d).ToString)
        Next
        unitCombo(1).Items.Clear()
        For e = 0 To UBound(systemTemperatureTypeArray)
            unitCombo(1).Items.Add(systemTemperatureTypeArray(e).ToString)
        Next
        unitCombo(2).Items.Clear()
        For f = 0 To UBound(lambdaDisplayTypeArray)
            unitCombo(2).Items.Add(lambdaDisplayTypeArray(f).ToString)
        Next
        unitCombo(3).Items.Clear()
        For g = 0 To UBound(systemDistanceTypeArray)
            unitCombo(3).Items.Add(systemDistanceTypeArray(g).ToString)
        Next

        ' Handlers are attached after the item lists are filled and before UpdateUnits selects the
        ' stored values. setupFlag being True keeps those selections from writing.
        AddHandler unitCombo(0).SelectedIndexChanged, AddressOf PressureUnitComboSelectedIndexChanged
        AddHandler unitCombo(1).SelectedIndexChanged, AddressOf TemperatureUnitComboSelectedIndexChanged
        AddHandler unitCombo(2).SelectedIndexChanged, AddressOf lambdaUnitComboSelectedIndexChanged
        AddHandler unitCombo(3).SelectedIndexChanged, AddressOf DistanceUnitComboSelectedIndexChanged

        UpdateUnits()

    End Sub

    ''' <summary>
    ''' Selects the stored units in the four combos, shows the stoichiometric ratios, and enables
    ''' the ratio controls only when lambdaDisplayType is not 0. Once the form is built, it also
    ''' refreshes both lambda out-of-range rows, whose label and conversion follow the display type.
    ''' </summary>
    Private Sub UpdateUnits()

        unitCombo(0).SelectedIndex = engineData.systemPressureType
        unitCombo(1).SelectedIndex = engineData.systemTempType
        unitCombo(2).SelectedIndex = engineData.lambdaDisplayType
        unitCombo(3).SelectedIndex = engineData.systemDistanceType

        ' Ratios are stored times 100, so a stored 1470 shows as 14.70. The boxes accept 0 to 20,
        ' so unitTextLostFocus sends back at most 2000.
        unitText(0).myValue = engineData.lambdaPrimaryStochRatio / 100
        unitText(1).myValue = engineData.lambdaSecondaryStochRatio / 100
        unitText(0).Text = Format(unitText(0).myValue, unitText(0).myFormat)
        unitText(1).Text = Format(unitText(1).myValue, unitText(1).myFormat)

        Dim Byte_Value As Boolean = False

        If engineData.lambdaDisplayType = 0 Then
            Byte_Value = False
        Else
            Byte_Value = True
        End If

        unitLabel(0).Enabled = Byte_Value
        unitLabel(1).Enabled = Byte_Value
        unitText(0).Enabled = Byte_Value
        unitText(1).Enabled = Byte_Value

        ' Skipped during the first build, when the out-of-range controls do not exist yet. Display
        ' type 0 labels the value as lambda, and any other type labels it as AFR.
        If setupFlag = False Then
            If engineData.lambdaDisplayType = 0 Then
                outOfRangeLabel(5).Text = "Out of Range Value (Lambda)"
                outOfRangeLabel(6).Text = "Out of Range Value (Lambda)"
            Else
                outOfRangeLabel(5).Text = "Out of Range Value (AFR)"
                outOfRangeLabel(6).Text = "Out of Range Value (AFR)"
            End If

            With outOfRangeText(6)
                .myValue = EcuUnitsToLambda(engineData.lambda2SensorOutOfRangeValue, True)
                .myMinValue = 0
                .myMaxValue = 100
                .myFormat = "F2"
                .Text = .myValue.ToString(.myFormat)
                .TextAlign = HorizontalAlignment.Center
            End With

            With outOfRangeText(5)
                .myValue = EcuUnitsToLambda(engineData.lambda1SensorOutOfRangeValue, True)
                .myMinValue = 0
                .myMaxValue = 100
                .myFormat = "F2"
                .Text = .myValue.ToString(.myFormat)
                .TextAlign = HorizontalAlignment.Center
            End With
        End If

    End Sub

    ''' <summary>
    ''' Refreshes every frame from engineData, then selects each stored filter type in its combo.
    ''' The filter selections come last; filterComboSelectedIndexChanged compares each one with
    ''' engineData and writes only when they differ.
    ''' </summary>
    Private Sub UpdateValues()
        UpdateUnits()
        UpdateMap()
        UpdateBaro()
        UpdateTps()
        UpdateAir()
        updateWater()
        updateLambda()
        updateOtherLambda()
        updateMaf()

        filterCombo(0).SelectedIndex = engineData.airTempFilterType
        filterCombo(1).SelectedIndex = engineData.waterTempFilterType
        filterCombo(2).SelectedIndex = engineData.mapFilterType
        filterCombo(3).SelectedIndex = engineData.tpsFilterType
        filterCombo(4).SelectedIndex = engineData.baroFilterType
        filterCombo(5).SelectedIndex = engineData.lambda1FilterType
        filterCombo(6).SelectedIndex = engineData.lambda2FilterType
        filterCombo(7).SelectedIndex = engineData.mafFilterType

    End Sub

    ''' <summary>
    ''' Builds the MAP frame: a type combo, four label/text rows on a 25-pixel grid from y 50, and
    ''' the filter and out-of-range pairs at index 2 as rows 4 and 5, at y 150 and 175.
    ''' </summary>
    Private Sub SetupMap()

        Dim minHeight As Single
        Dim Y As Integer
        Dim j As Integer

        '--------------Sensor Frame---------------
        mapFrame = New MyFrameBox
        Me.Controls.Add(mapFrame)
        mapFrame.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        mapFrame.Width = 250
        mapFrame.Height = 205
        mapFrame.Text = "MAP "

        '-----------------Sensor Types-----------------------
        mapCombo = New MyComboBox
        mapFrame.Controls.Add(mapCombo)
        With mapCombo
            .Location = New Point(10, 20)
            .Width = mapFrame.Width - 20
            .MyFormatFlag = TextFormatFlags.HorizontalCenter
            .Items.Clear()
            For j = 0 To UBound(mapSensorArray)
                .Items.Add(mapSensorArray(j).ToString)
            Next
            .SelectedIndex = engineData.mapSensorType
            AddHandler .SelectedIndexChanged, AddressOf MapComboSelectedIndexChanged
        End With


        '----------------------MAP Sensor Labels------------------------------
        For j = 0 To UBound(mapText)
            maplabel(j) = New Label
            mapFrame.Controls.Add(maplabel(j))
            maplabel(j).AutoSize = True

            mapText(j) = New MyTextBox
            mapFrame.Controls.Add(mapText(j))
            mapText(j).Tag = j

            AddHandler mapText(j).LostFocus, AddressOf MapTextLostFocus
        Next

        ' minHeight is half the difference between the box and label heights, and is used to
        ' center each label on its box.
        minHeight = CSng((mapText(0).Height - maplabel(0).Height) / 2)
        For Y = 0 To UBound(mapText)
            maplabel(Y).Location = New Point(10, CInt(50 + 25 * Y + minHeight))
            mapText(Y).Location = New Point(180, 50 + 25 * Y)
            mapText(Y).Width = 60
        Next

        '-------------------------------Filter---------------------------
        mapFrame.Controls.Add(filterLabel(2))
        mapFrame.Controls.Add(filterCombo(2))
        filterCombo(2).Width = 90
        filterLabel(2).Location = New Point(10, CInt(50 + minHeight + 100))
        filterCombo(2).Location = New Point(150, 200 - 50)

        '---------------------------Out of Range-------------------------------
        mapFrame.Controls.Add(outOfRangeLabel(2))
        mapFrame.Controls.Add(outOfRangeText(2))
        outOfRangeLabel(2).Location = New Point(10, CInt(50 + minHeight + 125))
        outOfRangeText(2).Location = New Point(180, 225 - 50)

    End Sub

    ''' <summary>
    ''' Creates all eight filter label/combo pairs without a parent; each frame builder adds its
    ''' pair later. Each combo's Tag is its sensor index, and every combo lists the same
    ''' filterTypeArray entries, so a combo index is the stored filter type.
    ''' </summary>
    Private Sub setupFilter() ' Filter

        Dim j, k As Integer

        For j = 0 To UBound(filterCombo)
            '-------------label---------------
            filterLabel(j) = New Label
            filterLabel(j).Text = "Filter"
            filterLabel(j).AutoSize = True

            '-------------combo--------------
            filterCombo(j) = New MyComboBox
            filterCombo(j).MyFormatFlag = TextFormatFlags.HorizontalCenter
            filterCombo(j).Tag = j
            AddHandler filterCombo(j).SelectedIndexChanged, AddressOf filterComboSelectedIndexChanged

            With filterCombo(j)
                .Items.Clear()
                For k = 0 To UBound(filterTypeArray)
                    .Items.Add(filterTypeArray(k))
                Next
            End With
        Next

    End Sub

    ''' <summary>
    ''' Stores the selected filter type for the sensor given by the sender's Tag, writing only when
    ''' it differs. The MAF filter goes out through WriteMaf and the other seven through
    ''' WriteSetupBlock. It does not check setupFlag: no filter index is selected during the build,
    ''' and UpdateValues selects them after the flag is cleared.
    ''' </summary>
    Private Sub filterComboSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim i As Integer
        Dim value As Byte

        i = CInt(CType(sender, MyComboBox).Tag)
        ' filterCombo(i) is the sender itself, found again through its Tag.
        value = CByte(filterCombo(i).SelectedIndex)
        Select Case i
            Case 0  '"Air Temperature Filter"
                If engineData.airTempFilterType <> value Then
                    engineData.airTempFilterType = value
                    WriteSetupBlock()
                End If

            Case 1   '"Water Temperature Filter"
                If engineData.waterTempFilterType <> value Then
                    engineData.waterTempFilterType = value
                    WriteSetupBlock()
                End If

            Case 2  '"MAP Filter"
                If engineData.mapFilterType <> value Then
                    engineData.mapFilterType = value
                    WriteSetupBlock()
                End If

            Case 3  '"Throttle Position Filter"
                If engineData.tpsFilterType <> value Then
                    engineData.tpsFilterType = value
                    WriteSetupBlock()
                End If

            Case 4  '"Barometer Filter"
                If engineData.baroFilterType <> value Then
                    engineData.baroFilterType = value
                    WriteSetupBlock()
                End If

            Case 5  '"Lambda1 Filter"
                If engineData.lambda1FilterType <> value Then
                    engineData.lambda1FilterType = value
                    WriteSetupBlock()
                End If

            Case 6  '"Lambda2 Filter"
                If engineData.lambda2FilterType <> value Then
                    engineData.lambda2FilterType = value
                    WriteSetupBlock()
                End If

            Case 7 '"MAF Filter"
                If engineData.mafFilterType <> value Then
                    engineData.mafFilterType = value
                    WriteMaf()
                End If

        End Select

    End Sub

    ''' <summary>
    ''' Converts the edited MAP value to ECU units according to its row, and stores it if it
    ''' changed. The box text is rewritten from the converted value, so it shows what is stored
    ''' after rounding.
    ''' </summary>
    Private Sub MapTextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim i As Integer
        Dim value As Short
        Dim tempMyTextBox As MyTextBox = sender

        i = CInt(tempMyTextBox.Tag)

        ' Rows 0 and 1 are pressures in the display unit. Rows 2 and 3 are calibration points:
        ' frequency for frequency sensor types, otherwise kPa stored as psi times 100. Example:
        ' 100 kPa becomes 14.50 psi, is stored as 1450, and redisplays as 100.0.
        If i < 2 Then
            value = PressureToEcuUnits(tempMyTextBox.SingleValue)
            mapText(i).Text = EcuUnitsToPressure(value).ToString(mapText(i).myFormat)
        Else
            If engineData.mapSensorType >= MAP_SENSOR_TYPE_FREQ_1 Then
                value = frequencyToEcuUnits(tempMyTextBox.SingleValue)
                mapText(i).Text = EcuUnitsToFrequency(value).ToString("F1")
            Else
                value = CShort(100 * kpa2psi(tempMyTextBox.SingleValue))
                mapText(i).Text = psi2kpa(value / 100).ToString("F1")
            End If
        End If

        Select Case i
            Case 0 'Low limit
                If value <> engineData.mapSensorLowerBounds Then
                    engineData.mapSensorLowerBounds = value
                    WriteSetupBlock()
                End If

            Case 1 'High limit
                If value <> engineData.mapSensorUpperBounds Then
                    engineData.mapSensorUpperBounds = value
                    WriteSetupBlock()
                End If

            Case 2 'Low calibration
                If value <> engineData.mapSensorLowerCal Then
                    engineData.mapSensorLowerCal = value
                    WriteSetupBlock()
                End If

            Case 3 'High calibration
                If value <> engineData.mapSensorUpperCal Then
                    engineData.mapSensorUpperCal = value
                    WriteSetupBlock()
                End If

            Case Else
                MsgBox("MapTextLostFocus")
        End Select

    End Sub

    ''' <summary>
    ''' Shows or hides the MAP rows by type, sets the unit-dependent labels, and fills the four rows
    ''' and the out-of-range value. The calibration rows are enabled only for the user-defined type
    ''' or frequency types. Visible forms that depend on MAP enables are refreshed at the end.
    ''' </summary>
    Private Sub UpdateMap()
        Dim i As Integer
        Dim Byte_Value As Boolean
        Dim unitString As String

        If engineData.mapSensorType = MAP_SENSOR_TYPE_NONE Then
            Byte_Value = False
        Else
            Byte_Value = True
        End If

        For i = 0 To UBound(mapText)
            maplabel(i).Visible = Byte_Value
            mapText(i).Visible = Byte_Value
        Next

        filterCombo(2).Visible = Byte_Value
        filterLabel(2).Visible = Byte_Value
        outOfRangeLabel(2).Visible = Byte_Value
        outOfRangeText(2).Visible = Byte_Value

        mapCombo.SelectedIndex = engineData.mapSensorType

        ' systemPressureType 0 labels pressures in psi and any other value labels them in kPa;
        ' EcuUnitsToPressure produces the displayed numbers.
        If engineData.systemPressureType = 0 Then
            unitString = "(psi)"
        Else
            unitString = "(kPa)"
        End If

        maplabel(0).Text = "Low Out Of Range Limit " & unitString
        maplabel(1).Text = "High Out Of Range Limit " & unitString

        ' Types at or above MAP_SENSOR_TYPE_FREQ_1 are frequency sensors, so their calibration
        ' rows are labelled in Hz at 10 and 100 kPa. Other types are analog, with rows in kPa at
        ' 0.5 and 4.5 V.
        If engineData.mapSensorType >= MAP_SENSOR_TYPE_FREQ_1 Then
            maplabel(2).Text = "Freqeuncy (hz) at 10  (kPa)"  '"Electrical Frequency at 10 kPA"
            maplabel(3).Text = "Frequency (hz) at 100 (kPa)"    ' "Electrical Frequency at 100 kPA"
        Else
            maplabel(2).Text = "Pressure (kPa) at 0.5 (V)" '"Analog Pressure at 0.5v"
            maplabel(3).Text = "Pressure (kPa) at 4.5 (V)" '"Analog Pressure at 4.5v"
        End If

        outOfRangeLabel(2).Text = "Out of Range Value " & unitString

        With mapText(0)
            .myMinValue = -3000
            .myMaxValue = 3000
            .myFormat = "F2"
            .myValue = EcuUnitsToPressure(engineData.mapSensorLowerBounds)
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        With mapText(1)
            .myMinValue = -3000
            .myMaxValue = 3000
            .myFormat = "F2"
            .myValue = EcuUnitsToPressure(engineData.mapSensorUpperBounds)
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        With mapText(2)
            If engineData.mapSensorType >= MAP_SENSOR_TYPE_FREQ_1 Then
                .myValue = EcuUnitsToFrequency(engineData.mapSensorLowerCal)
                .myFormat = "F1"
                .myMinValue = -3000
                .myMaxValue = 3000
            Else
                ' Analog calibration is stored as psi times 100 and is always shown in kPa,
                ' whatever systemPressureType is.
                .myValue = psi2kpa(engineData.mapSensorLowerCal / 100)
                .myMinValue = -3000
                .myMaxValue = 3000
                .myFormat = "F2"
            End If
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        With mapText(3)
            If engineData.mapSensorType >= MAP_SENSOR_TYPE_FREQ_1 Then
                .myValue = EcuUnitsToFrequency(engineData.mapSensorUpperCal)
                .myFormat = "F1"
                .myMinValue = 0
                .myMaxValue = 6000
            Else
                .myValue = psi2kpa(engineData.mapSensorUpperCal / 100)
                .myFormat = "F2"
                .myMinValue = -3000
                .myMaxValue = 3000
            End If
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        With outOfRangeText(2)
            .myValue = EcuUnitsToPressure(engineData.mapSensorOutOfRangeValue)
            .myMinValue = -3000
            .myMaxValue = 3000
            .myFormat = "F2"
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        ' The calibration rows are editable only for the user-defined type or a frequency type.
        ' For other analog types the values come from pickMapCalValues when the type is chosen.
        If engineData.mapSensorType = MAP_SENSOR_TYPE_USER_DEFINED Or engineData.mapSensorType >= MAP_SENSOR_TYPE_FREQ_1 Then
            Byte_Value = True
        Else
            Byte_Value = False
        End If

        For i = 2 To 3
            mapText(i).Enabled = Byte_Value
        Next

        If frmSetup.Visible Then
            frmSetup.setupFuelEnables()
            frmSetup.setupIgnitionEnables()
        End If

    End Sub

    ''' <summary>
    ''' Builds the barometer frame: channel and type combos, four label/text rows from y 75, an
    ''' Advanced button, and the filter and out-of-range pairs at index 4 at y 200 and 225. The
    ''' handlers are attached before the lists are filled and selected, and setupFlag being True
    ''' keeps those selections from writing.
    ''' </summary>
    Private Sub SetupBaro()

        Dim k As Integer
        Dim labelY As Single

        '--------------Sensor Frame---------------
        baroFrame = New MyFrameBox
        Me.Controls.Add(baroFrame)
        baroFrame.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        baroFrame.Width = 250
        baroFrame.Height = 255
        baroFrame.Text = "Barometer "


        For k = 0 To 1
            baroCombo(k) = New MyComboBox
            baroFrame.Controls.Add(baroCombo(k))
            baroCombo(k).Location = New Point(10, 20 + k * 25)
            ' The combo width is taken from mapFrame, so SetupMap must run first; both frames are
            ' 250 wide.
            baroCombo(k).Width = mapFrame.Width - 20
            baroCombo(k).MyFormatFlag = TextFormatFlags.HorizontalCenter
            baroCombo(k).Items.Clear()
        Next

        AddHandler baroCombo(0).SelectedIndexChanged, AddressOf BaroChannelComboSelectedIndexChanged
        AddHandler baroCombo(1).SelectedIndexChanged, AddressOf BaroTypeComboSelectedIndexChanged

        '-------------------------------------Channel--------------------------------------
        For k = 0 To UBound(baroChannelArray)
            baroCombo(0).Items.Add(baroChannelArray(k).ToString)
        Next
        baroCombo(0).SelectedIndex = engineData.barometerChannel

        '-------------------------------------Type--------------------------------------------
        For k = 0 To UBound(baroSensorArray)
            baroCombo(1).Items.Add(baroSensorArray(k).ToString)
        Next

        baroCombo(1).SelectedIndex = engineData.barometerType

        '-----------------------Labels------------------------------
        For k = 0 To UBound(baroText)
            barolabel(k) = New Label
            baroFrame.Controls.Add(barolabel(k))
            barolabel(k).AutoSize = True

            baroText(k) = New MyTextBox
            baroFrame.Controls.Add(baroText(k))
            baroText(k).Tag = k

            AddHandler baroText(k).LostFocus, AddressOf BaroTextLostFocus
        Next

        labelY = CSng((baroText(0).Height - barolabel(0).Height) / 2)
        For k = 0 To UBound(baroText)
            barolabel(k).Location = New Point(10, CInt(75 + k * 25 + labelY))
            baroText(k).Location = New Point(180, 75 + k * 25)
            baroText(k).Width = 60
        Next

        '----------------------Filter (new position)----------------------------
        baroFrame.Controls.Add(filterLabel(4))
        baroFrame.Controls.Add(filterCombo(4))
        filterCombo(4).Width = 90
        filterLabel(4).Location = New Point(10, CInt(50 + labelY + 150))
        filterCombo(4).Location = New Point(150, 200)

        '----------------------Out of Range (new positions)-----------------------
        baroFrame.Controls.Add(outOfRangeLabel(4))
        baroFrame.Controls.Add(outOfRangeText(4))
        outOfRangeLabel(4).Location = New Point(10, CInt(50 + labelY + 175))
        outOfRangeText(4).Location = New Point(180, 225)

        baroButton = New Button
        baroFrame.Controls.Add(baroButton)
        baroButton.Text = "Advanced"
        ' The Advanced button is centered horizontally just under row 3, between the rows and the
        ' filter row.
        baroButton.Location = New Point(CInt((baroFrame.Width - baroButton.Width) / 2), barolabel(3).Bottom + 5)
        AddHandler baroButton.Click, AddressOf BaroButtonClick

    End Sub

    ''' <summary>
    ''' Barometer counterpart of MapTextLostFocus. Rows 0 and 1 are pressures, and rows 2 and 3 are
    ''' calibration points: frequency when the channel is 10 or above, otherwise kPa stored as psi
    ''' times 100. The box text is rewritten from the converted value before the value is stored.
    ''' </summary>
    Private Sub BaroTextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim i As Integer
        Dim value As Short
        Dim tempMyTextBox As MyTextBox = sender

        i = CInt(tempMyTextBox.Tag)
        If i < 2 Then
            value = PressureToEcuUnits(tempMyTextBox.SingleValue)
            baroText(i).Text = EcuUnitsToPressure(value).ToString(mapText(i).myFormat)
        Else
            If engineData.barometerChannel >= 10 Then
                value = frequencyToEcuUnits(tempMyTextBox.SingleValue)
                baroText(i).Text = EcuUnitsToFrequency(value).ToString("F1")
            Else
                value = CShort(100 * kpa2psi(tempMyTextBox.SingleValue))
                baroText(i).Text = psi2kpa(value / 100).ToString("F1")
            End If
        End If

        Select Case i
            Case 0 'Low limit
                If value <> engineData.barometerLowerBounds Then
                    engineData.barometerLowerBounds = value
                    WriteSetupBlock()
                End If

            Case 1 'High limit
                If value <> engineData.barometerUpperBounds Then
                    engineData.barometerUpperBounds = value
                    WriteSetupBlock()
                End If

            Case 2 'Low calibration
                If value <> engineData.barometerLowerCal Then
                    engineData.barometerLowerCal = value
                    WriteSetupBlock()
                End If

            Case 3 'High calibration
                If value <> engineData.barometerUpperCal Then
                    engineData.barometerUpperCal = value
                    WriteSetupBlock()
                End If

        End Select

    End Sub

    ''' <summary>
    ''' Visibility follows two conditions. Channel 0 hides the type combo and every row; a real
    ''' channel with type 0 shows the type combo but hides the rows. The calibration rows are
    ''' enabled only for the user-defined type. The Advanced button appears only for channel 1 with
    ''' a type set.
    ''' </summary>
    Private Sub UpdateBaro()
        Dim i As Integer
        Dim byteValue As Boolean
        Dim unitString As String

        baroCombo(0).SelectedIndex = engineData.barometerChannel
        baroCombo(1).SelectedIndex = engineData.barometerType

        If engineData.barometerChannel = 0 Then
            byteValue = False
            baroCombo(1).Visible = False
        Else
            baroCombo(1).Visible = True
            If engineData.barometerType = 0 Then
                byteValue = False
            Else
                byteValue = True
            End If

        End If

        For i = 0 To UBound(barolabel)
            barolabel(i).Visible = byteValue
            baroText(i).Visible = byteValue
        Next
        filterCombo(4).Visible = byteValue
        filterLabel(4).Visible = byteValue
        outOfRangeLabel(4).Visible = byteValue
        outOfRangeText(4).Visible = byteValue

        ' The type is compared with the MAP constant MAP_SENSOR_TYPE_USER_DEFINED; barometer types
        ' also go through pickMapCalValues, with pointer 1.
        If engineData.barometerType = MAP_SENSOR_TYPE_USER_DEFINED Then
            byteValue = True
        Else
            byteValue = False
        End If
        For i = 2 To 3 ' low and high cal values
            barolabel(i).Enabled = byteValue
            baroText(i).Enabled = byteValue
        Next

        ' For channel 1 with barometerRefToManifoldFlag 0, the filter row is hidden after the
        ' general visibility step. BaroButtonClick clears the filter type in the same case.
        If engineData.barometerChannel = 1 And engineData.barometerType > 0 Then
            baroButton.Visible = True
            If engineData.barometerRefToManifoldFlag = 0 Then
                filterCombo(4).Visible = False
                filterLabel(4).Visible = False
            End If
        Else
            baroButton.Visible = False
        End If

        If engineData.systemPressureType = 0 Then
            unitString = "(psi)"
        Else
            unitString = "(kPa)"
        End If

        barolabel(0).Text = "Low Out Of Range Limit " & unitString
        barolabel(1).Text = "High Out Of Range Limit " & unitString


        ' Channel 10 and above gets frequency labels and a 0 to 6000 range on the calibration
        ' rows. Lower channels show kPa at 0.5 and 4.5 V, stored as psi times 100.
        If engineData.barometerChannel >= 10 Then
            barolabel(2).Text = "Freqeuncy (hz) at 10  (kPa)"  '"Electrical Frequency at 10 kPA"
            barolabel(3).Text = "Frequency (hz) at 100 (kPa)"    ' "Electrical Frequency at 100 kPA"
        Else
            barolabel(2).Text = "Pressure (kPa) at 0.5 (V)" '"Analog Pressure at 0.5v"
            barolabel(3).Text = "Pressure (kPa) at 4.5 (V)" '"Analog Pressure at 4.5v"

        End If

        outOfRangeLabel(4).Text = "Out of Range Value " & unitString

        With baroText(0)
            .myMinValue = -3000
            .myMaxValue = 3000
            .myFormat = "F2"
            .myValue = EcuUnitsToPressure(engineData.barometerLowerBounds)
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        With baroText(1)
            .myMinValue = -3000
            .myMaxValue = 3000
            .myFormat = "F2"
            .myValue = EcuUnitsToPressure(engineData.barometerUpperBounds)
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With
        With baroText(2)
            If engineData.barometerChannel >= 10 Then
                .myValue = EcuUnitsToFrequency(engineData.barometerLowerCal)
                .myFormat = "F1"
                .myMinValue = 0
                .myMaxValue = 6000
            Else
                .myMinValue = -3000
                .myMaxValue = 3000
                .myFormat = "F2"
                .myValue = psi2kpa(engineData.barometerLowerCal / 100)
            End If
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With
        With baroText(3)                                'Analog Pressure at 4.5 (volts)
            If engineData.barometerChannel >= 10 Then
                .myValue = EcuUnitsToFrequency(engineData.barometerUpperCal)
                .myFormat = "F1"
                .myMinValue = 0
                .myMaxValue = 6000
            Else
                .myMinValue = -3000
                .myMaxValue = 3000
                .myFormat = "F2"
                .myValue = psi2kpa(engineData.barometerUpperCal / 100)
            End If
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With
        'Baro Out of Range
        With outOfRangeText(4)
            .myValue = EcuUnitsToPressure(engineData.barometerSensorOutOfRangeValue)
            .myMinValue = -3000
            .myMaxValue = 3000
            .myFormat = "F2"
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With
        ' Forms whose enables depend on barometer settings are refreshed only if they are visible.
        If frmComp.Visible Then
            frmComp.setupEnables()
        End If

        If frmMain.frmCompBArray(1).Visible Then
            frmMain.frmCompBArray(1).setupEnables()
        End If

        If frmSetup.Visible Then
            frmSetup.setupFuelEnables()
            frmSetup.setupIgnitionEnables()
        End If

    End Sub

    ''' <summary>
    ''' On a real type change: store the type, let checkForDisabledSensors react, refresh visible
    ''' dependent forms, load calibration values for the new type with pointer 0, then write. The
    ''' parentheses around engineData.mapSensorType pass a copy, so pickMapCalValues cannot change
    ''' the field through a ByRef parameter. UpdateMap runs even without a change, so the display
    ''' follows the combo.
    ''' </summary>
    Private Sub MapComboSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        If setupFlag = False Then
            If engineData.mapSensorType <> mapCombo.SelectedIndex Then
                engineData.mapSensorType = CByte(mapCombo.SelectedIndex)
                checkForDisabledSensors()
                If frmCompMap.Visible Then
                    frmCompMap.setupEnables()
                End If
                If frmMain.frmCompBArray(0).Visible Then
                    frmMain.frmCompBArray(0).setupEnables()
                End If
                pickMapCalValues((engineData.mapSensorType), 0) '(MAP, selected pointer)
                WriteSetupBlock()
            End If
            UpdateMap()

        End If

    End Sub

    ''' <summary>
    ''' Stores a changed TPS type and redraws; the TPS voltages and limits are kept as they are.
    ''' </summary>
    Private Sub TpsComboSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        If setupFlag = False Then
            If engineData.tpsSensorType <> tpsCombo.SelectedIndex Then
                engineData.tpsSensorType = CByte(tpsCombo.SelectedIndex)
                WriteSetupBlock()
            End If
            UpdateTps()
        End If

    End Sub

    ''' <summary>
    ''' Stores the new pressure unit, calls SetupUnits and writes. Stored pressure values are not
    ''' rescaled here; UpdateMap, UpdateBaro and updateAllFormsWithPressureUnits only redisplay them
    ''' under the new unit.
    ''' </summary>
    Private Sub PressureUnitComboSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim index As Integer = CType(sender, MyComboBox).SelectedIndex
        Dim MsgBoxString As String

        MsgBoxString = "Warning! Changing the units does not convert values from one unit to the other elsewhere in the Monitor program." & vbNewLine
        MsgBoxString &= "Values entered in other areas of the program must be changed manually by the user to reflect the correct pressure units."

        If setupFlag = False Then

            If engineData.systemPressureType <> index Then
                engineData.systemPressureType = CByte(index)
                SetupUnits()
                WriteSetupBlock()
            End If

            UpdateMap()
            UpdateBaro()

            updateAllFormsWithPressureUnits() ' show new pressure units everywhere
        End If

    End Sub

    ''' <summary>
    ''' Unlike the pressure handler, this one runs updateAllFormsWithLambdaUnits and UpdateUnits
    ''' even while setupFlag is True, so a lambda unit selected during the build also triggers them.
    ''' </summary>
    Private Sub lambdaUnitComboSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim index As Integer = CType(sender, MyComboBox).SelectedIndex

        If setupFlag = False Then
            If engineData.lambdaDisplayType <> index Then
                engineData.lambdaDisplayType = CByte(index)
                SetupUnits()
                WriteSetupBlock()
            End If
        End If

        updateAllFormsWithLambdaUnits() ' show new lambda units everywhere

        UpdateUnits()

    End Sub

    ''' <summary>
    ''' Writes only outside the build, then redraws the air and coolant frames.
    ''' updateAllFormsWithTempUnits runs in either case.
    ''' </summary>
    Private Sub TemperatureUnitComboSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim index As Integer = CType(sender, MyComboBox).SelectedIndex
        Dim MsgBoxString As String

        MsgBoxString = "Warning! Changing the units does not convert values from one unit to the other elsewhere in the Monitor program." & vbNewLine
        MsgBoxString &= "Values entered in other areas of the program must be changed manually by the user to reflect the correct temperature units."

        If setupFlag = False Then

            If engineData.systemTempType <> index Then
                engineData.systemTempType = CByte(index)
                SetupUnits()
                WriteSetupBlock()
            End If

            UpdateAir()
            updateWater()
        End If

        updateAllFormsWithTempUnits() ' show new temperature units everywhere

    End Sub

    ''' <summary>
    ''' Stores the distance unit and refreshes other forms; no frame in this form shows distances.
    ''' </summary>
    Private Sub DistanceUnitComboSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim index As Integer = CType(sender, MyComboBox).SelectedIndex

        If setupFlag = False Then
            If engineData.systemDistanceType <> index Then
                engineData.systemDistanceType = CByte(index)
                SetupUnits()
                WriteSetupBlock()
            End If

            updateAllFormsWithDistanceUnits() ' show new distance units everywhere
        End If


    End Sub

    ''' <summary>
    ''' On a channel change, stores the channel and runs checkForDisabledSensors. For channel 1 it
    ''' then rebuilds temperature table 0 from the current type, in the order
    ''' pickThermistorResistance, ComputeTemperatureArray, WriteTemperatureArray. Other channels
    ''' skip the table. The setup block is written after the table.
    ''' </summary>
    Private Sub AirChannelComboSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        If setupFlag = False Then
            If engineData.airTempSensorChannel <> airChannelCombo.SelectedIndex Then
                engineData.airTempSensorChannel = CByte(airChannelCombo.SelectedIndex)
                checkForDisabledSensors()
                If engineData.airTempSensorChannel = 1 Then
                    pickThermistorResistance(engineData.airTempSensorType, 0)
                    ComputeTemperatureArray(engineData.airTempSensorType, 0)
                    WriteTemperatureArray(0)
                End If
                WriteSetupBlock()
            End If
            UpdateAir()
            updateAllFormsWithTempUnits()
        End If

    End Sub

    ''' <summary>
    ''' A type change always rebuilds and writes temperature table 0, whatever the channel, before
    ''' the setup block is written.
    ''' </summary>
    Private Sub AirComboSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        If setupFlag = False Then
            If engineData.airTempSensorType <> airCombo.SelectedIndex Then
                engineData.airTempSensorType = CByte(airCombo.SelectedIndex)
                checkForDisabledSensors()
                pickThermistorResistance(engineData.airTempSensorType, 0)
                ComputeTemperatureArray(engineData.airTempSensorType, 0)
                WriteTemperatureArray(0)
                WriteSetupBlock()
            End If
            UpdateAir()
            updateAllFormsWithTempUnits()
        End If

    End Sub

    ''' <summary>
    ''' Coolant counterpart of the air channel handler, rebuilding table 1 only for channel 1.
    ''' </summary>
    Private Sub WaterChannelComboSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        If setupFlag = False Then
            If engineData.waterTempSensorChannel <> waterChannelCombo.SelectedIndex Then
                engineData.waterTempSensorChannel = CByte(waterChannelCombo.SelectedIndex)
                checkForDisabledSensors()
                If engineData.waterTempSensorChannel = 1 Then
                    pickThermistorResistance(engineData.waterTempSensorType, 1)
                    ComputeTemperatureArray(engineData.waterTempSensorType, 1)
                    WriteTemperatureArray(1)
                End If
                WriteSetupBlock()
            End If
            updateWater()
            updateAllFormsWithTempUnits()
        End If

    End Sub

    ''' <summary>
    ''' Coolant counterpart of the air type handler, always rebuilding and writing table 1 on a type
    ''' change.
    ''' </summary>
    Private Sub WaterComboSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        If setupFlag = False Then
            If engineData.waterTempSensorType <> waterCombo.SelectedIndex Then
                engineData.waterTempSensorType = CByte(waterCombo.SelectedIndex)
                checkForDisabledSensors()
                pickThermistorResistance(engineData.waterTempSensorType, 1)
                ComputeTemperatureArray(engineData.waterTempSensorType, 1)
                WriteTemperatureArray(1)
                WriteSetupBlock()
            End If
            updateWater()
            updateAllFormsWithTempUnits()
        End If

    End Sub

    ''' <summary>
    ''' When user temperature inputs are enabled, channels 6 and 8 are refused with a message and
    ''' channel 0 is stored instead. UpdateBaro then re-selects the stored channel, so the combo
    ''' shows 0 rather than the refused choice.
    ''' </summary>
    Private Sub BaroChannelComboSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim value As Integer

        If setupFlag = False Then
            value = baroCombo(0).SelectedIndex
            If engineData.barometerChannel <> value Then
                If engineData.userTempEnable > 0 And (value = 6 Or value = 8) Then
                    frmMain.myMsgBox("This channel is configured as a thermistor input!" & vbNewLine & "See - Setup User Data", myMsgBoxType.Ok)
                    value = 0
                End If
                engineData.barometerChannel = CByte(value)
                checkForDisabledSensors()
                WriteSetupBlock()
            End If
            UpdateBaro()

        End If
    End Sub

    ''' <summary>
    ''' Loads calibration values for the new barometer type through pickMapCalValues with pointer 1,
    ''' then writes.
    ''' </summary>
    Private Sub BaroTypeComboSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        If setupFlag = False Then
            If engineData.barometerType <> baroCombo(1).SelectedIndex Then
                engineData.barometerType = CByte(baroCombo(1).SelectedIndex)
                checkForDisabledSensors()
                pickMapCalValues((engineData.barometerType), 1) '(MAP, selected pointer)
                WriteSetupBlock()
            End If
            UpdateBaro()
        End If

    End Sub

    ''' <summary>
    ''' After the modal frmSensor3 closes, a nonzero filter type is cleared with a warning when
    ''' barometerRefToManifoldFlag is 0, then written and redrawn, so that combination is not kept
    ''' after the dialog.
    ''' </summary>
    Private Sub BaroButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        frmSensor3.ShowDialog(Me)

        If engineData.baroFilterType > 0 Then
            If engineData.barometerRefToManifoldFlag = 0 Then

                frmMain.myMsgBox("Use of a filter in this configuration causes problems.", myMsgBoxType.Critical)
                engineData.baroFilterType = 0
                WriteSetupBlock()
                UpdateBaro()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Byte_Value is True for lambdaSensorType 0: the rows for lambda at 0 V and at 5 V are then
    ''' shown and the voltage-at-lambda-1 row hidden. Any other type shows only that voltage row.
    ''' Channel 0 hides all rows. Values are filled regardless of visibility, and the combos and
    ''' visible lambda and setup forms are refreshed at the end.
    ''' </summary>
    Public Sub updateLambda()

        Dim Byte_Value As Boolean

        If engineData.lambdaSensorType = 0 Then
            Byte_Value = True
        Else
            Byte_Value = False
        End If

        If engineData.lambda1SensorChannel > 0 Then
            lambdaText(0).Visible = Byte_Value
            lambdaLabel(0).Visible = Byte_Value
            lambdaText(1).Visible = Byte_Value
            lambdaLabel(1).Visible = Byte_Value
            lambdaText(2).Visible = Not Byte_Value
            lambdaLabel(2).Visible = Not Byte_Value

            lambdaLabel(3).Visible = True
            lambdaText(3).Visible = True
            lambdaLabel(4).Visible = True
            lambdaText(4).Visible = True
            filterCombo(5).Visible = True
            filterLabel(5).Visible = True
            outOfRangeLabel(5).Visible = True
            outOfRangeText(5).Visible = True

        Else
            lambdaLabel(0).Visible = False
            lambdaText(0).Visible = False
            lambdaLabel(1).Visible = False
            lambdaText(1).Visible = False
            lambdaLabel(2).Visible = False
            lambdaText(2).Visible = False
            lambdaLabel(3).Visible = False
            lambdaText(3).Visible = False
            lambdaLabel(4).Visible = False
            lambdaText(4).Visible = False
            filterCombo(5).Visible = False
            filterLabel(5).Visible = False
            outOfRangeLabel(5).Visible = False
            outOfRangeText(5).Visible = False

        End If

        With lambdaText(0)
            .myMinValue = 0
            .myMaxValue = 10
            .myFormat = "F2"
            ' Calibration lambdas are converted with the second argument False and the
            ' out-of-range value with True. The out-of-range label switches between lambda and AFR
            ' with lambdaDisplayType.
            .myValue = EcuUnitsToLambda(engineData.lambda1Cal_0V, False)
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        With lambdaText(1)
            .myMinValue = 0
            .myMaxValue = 10
            .myFormat = "F2"
            .myValue = EcuUnitsToLambda(engineData.lambda1Cal_5V, False)
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        With lambdaText(2)
            .myMinValue = 0
            .myMaxValue = 5
            .myFormat = "F2"
            .myValue = EcuUnitsToVolts(engineData.lambda1Cal_1_Lambda_Volt)
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        With lambdaText(3)
            .myMinValue = 0
            .myMaxValue = 5
            .myFormat = "F2"
            .myValue = EcuUnitsToVolts(engineData.lambda1LowerBounds)
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        With lambdaText(4)
            .myMinValue = 0
            .myMaxValue = 5
            .myFormat = "F2"
            .myValue = EcuUnitsToVolts(engineData.lambda1UpperBounds)
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        With outOfRangeText(5)
            .myValue = EcuUnitsToLambda(engineData.lambda1SensorOutOfRangeValue, True)
            .myMinValue = 0
            .myMaxValue = 100
            .myFormat = "F2"
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        lambdaSensorCombo.SelectedIndex = engineData.lambdaSensorType
        lambdaChannelCombo.SelectedIndex = engineData.lambda1SensorChannel

        If frmLambda.Visible Then
            frmLambda.updateValues()
        End If

        If frmSetup.Visible Then
            frmSetup.setupFuelEnables()
        End If
    End Sub

    ''' <summary>
    ''' Sensor 2 counterpart of updateLambda, reading the lambda2 fields and lambda2SensorChannel
    ''' under the same shared sensor type.
    ''' </summary>
    Public Sub updateOtherLambda()

        Dim Byte_Value As Boolean

        If engineData.lambdaSensorType = 0 Then
            Byte_Value = True
        Else
            Byte_Value = False
        End If

        If engineData.lambda2SensorChannel > 0 Then
            otherlambdaText(0).Visible = Byte_Value
            otherlambdaLabel(0).Visible = Byte_Value
            otherlambdaText(1).Visible = Byte_Value
            otherlambdaLabel(1).Visible = Byte_Value
            otherlambdaText(2).Visible = Not Byte_Value
            otherlambdaLabel(2).Visible = Not Byte_Value

            otherlambdaLabel(3).Visible = True
            otherlambdaText(3).Visible = True
            otherlambdaLabel(4).Visible = True
            otherlambdaText(4).Visible = True
            filterCombo(6).Visible = True
            filterLabel(6).Visible = True
            outOfRangeLabel(6).Visible = True
            outOfRangeText(6).Visible = True
        Else
            otherlambdaLabel(0).Visible = False
            otherlambdaText(0).Visible = False
            otherlambdaLabel(1).Visible = False
            otherlambdaText(1).Visible = False
            otherlambdaLabel(2).Visible = False
            otherlambdaText(2).Visible = False
            otherlambdaLabel(3).Visible = False
            otherlambdaText(3).Visible = False
            otherlambdaLabel(4).Visible = False
            otherlambdaText(4).Visible = False
            filterCombo(6).Visible = False
            filterLabel(6).Visible = False
            outOfRangeLabel(6).Visible = False
            outOfRangeText(6).Visible = False
        End If

        With otherlambdaText(0)
            .myMinValue = 0
            .myMaxValue = 10
            .myFormat = "F2"
            .myValue = EcuUnitsToLambda(engineData.lambda2Cal_0V, False)
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        With otherlambdaText(1)
            .myMinValue = 0
            .myMaxValue = 10
            .myFormat = "F2"
            .myValue = EcuUnitsToLambda(engineData.lambda2Cal_5V, False)
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        With otherlambdaText(2)
            .myMinValue = 0
            .myMaxValue = 5
            .myFormat = "F2"
            .myValue = EcuUnitsToVolts(engineData.lambda2Cal_1_Lambda_Volt)
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        With otherlambdaText(3)
            .myMinValue = 0
            .myMaxValue = 5
            .myFormat = "F2"
            .myValue = EcuUnitsToVolts(engineData.lambda2LowerBounds)
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        With otherlambdaText(4)
            .myMinValue = 0
            .myMaxValue = 5
            .myFormat = "F2"
            .myValue = EcuUnitsToVolts(engineData.lambda2UpperBounds)
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        With outOfRangeText(6)
            .myValue = EcuUnitsToLambda(engineData.lambda2SensorOutOfRangeValue, True)
            .myMinValue = 0
            .myMaxValue = 100
            .myFormat = "F2"
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        otherlambdaChannelCombo.SelectedIndex = engineData.lambda2SensorChannel

        If frmLambda.Visible Then
            frmLambda.updateValues()
        End If

        If frmSetup.Visible Then
            frmSetup.setupFuelEnables()
        End If
    End Sub


    ''' <summary>
    ''' The local lambdaText shadows the field array, so the array is reached through Me. Rows 0 and
    ''' 1 convert as lambda and rows 2 to 4 as volts. Changed values go out through WriteLambda
    ''' rather than WriteSetupBlock. Every handled case overwrites the initial CShort of the raw
    ''' number.
    ''' </summary>
    Private Sub lambdaTextBoxLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim value As Short
        Dim i As Integer

        If setupFlag = False Then

            Dim lambdaText As MyTextBox = sender

            i = CInt(lambdaText.Tag)
            Dim db As Single = Me.lambdaText(i).SingleValue
            value = CShort(db)

            Select Case i
                Case 0 'lambda 0 Volts
                    value = LambdaToEcuUnits(db, False)
                    If value <> engineData.lambda1Cal_0V Then
                        engineData.lambda1Cal_0V = CUShort(value)
                        WriteLambda()
                    End If

                Case 1 'lambda 5 Volta
                    value = LambdaToEcuUnits(db, False)
                    If value <> engineData.lambda1Cal_5V Then
                        engineData.lambda1Cal_5V = CUShort(value)
                        WriteLambda()
                    End If

                Case 2 'voltage at 1 lambda
                    value = VoltsToEcuUnits(db, 5)
                    If value <> engineData.lambda1Cal_1_Lambda_Volt Then
                        engineData.lambda1Cal_1_Lambda_Volt = CUShort(value)
                        WriteLambda()
                    End If

                Case 3 'Low Limit 
                    value = VoltsToEcuUnits(db, 5)
                    If value <> engineData.lambda1LowerBounds Then
                        engineData.lambda1LowerBounds = value
                        WriteLambda()
                    End If

                Case 4 'High limit
                    value = VoltsToEcuUnits(db, 5)
                    If value <> engineData.lambda1UpperBounds Then
                        engineData.lambda1UpperBounds = value
                        WriteLambda()
                    End If

                Case Else
                    MsgBox("frmLambda unknown case: " & i)

            End Select

        End If

    End Sub

    ''' <summary>
    ''' A type change alters which rows both sensor frames show, so the whole form is refreshed
    ''' through UpdateValues, followed by other forms that show lambda units.
    ''' </summary>
    Private Sub LambdaSensorComboSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        If setupFlag = False Then
            If engineData.lambdaSensorType <> lambdaSensorCombo.SelectedIndex Then
                engineData.lambdaSensorType = CByte(lambdaSensorCombo.SelectedIndex)
                WriteSetupBlock()
                UpdateValues()
                updateAllFormsWithLambdaUnits()
            End If
        End If

    End Sub

    ''' <summary>
    ''' When user temperature inputs are enabled, channels 5 and 7 are refused with a message and
    ''' channel 0 is stored instead. Storing channel 0 for sensor 1 also clears lambdaEnable; sensor
    ''' 2's handler leaves that flag alone.
    ''' </summary>
    Private Sub LambdaChannelComboSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim index As Integer

        If setupFlag = False Then
            index = lambdaChannelCombo.SelectedIndex
            If (engineData.lambda1SensorChannel <> index) Then
                If engineData.userTempEnable > 0 And (index = 5 Or index = 7) Then
                    frmMain.myMsgBox("This channel is configured as a thermistor input!" & vbNewLine & "See - Setup User Data", myMsgBoxType.Ok)
                    index = 0
                End If
                engineData.lambda1SensorChannel = CByte(index)
                If engineData.lambda1SensorChannel = 0 Then
                    engineData.lambdaEnable = 0
                End If
                WriteSetupBlock()
                UpdateValues()
                updateAllFormsWithLambdaUnits()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Same channel check as for sensor 1, but lambdaEnable is not changed when channel 0 is
    ''' stored.
    ''' </summary>
    Private Sub otherLambdaChannelComboSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim index As Integer

        If setupFlag = False Then
            index = otherlambdaChannelCombo.SelectedIndex
            If engineData.lambda2SensorChannel <> index Then
                If engineData.userTempEnable > 0 And (index = 5 Or index = 7) Then
                    frmMain.myMsgBox("This channel is configured as a thermistor input!" & vbNewLine & "See - Setup User Data", myMsgBoxType.Ok)
                    index = 0
                End If
                engineData.lambda2SensorChannel = CByte(index)
                WriteSetupBlock()
                UpdateValues()
                updateAllFormsWithLambdaUnits()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Sensor 2 counterpart of lambdaTextBoxLostFocus, storing into the lambda2 fields.
    ''' </summary>
    Private Sub otherLambdaTextBoxLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim V As Single
        Dim i As Integer
        Dim value As Short

        If setupFlag = False Then

            Dim otherlambdaText As MyTextBox = sender
            i = CInt(otherlambdaText.Tag)
            V = Me.otherlambdaText(i).SingleValue
            value = CShort(V)

            Select Case i
                Case 0 'lambda
                    value = LambdaToEcuUnits(V, False)
                    If value <> engineData.lambda2Cal_0V Then
                        engineData.lambda2Cal_0V = CUShort(value)
                        WriteLambda()
                    End If

                Case 1 'lambda
                    value = LambdaToEcuUnits(V, False)
                    If value <> engineData.lambda2Cal_5V Then
                        engineData.lambda2Cal_5V = CUShort(value)
                        WriteLambda()
                    End If

                Case 2 'voltage
                    value = VoltsToEcuUnits(V, 5)
                    If value <> engineData.lambda2Cal_1_Lambda_Volt Then
                        engineData.lambda2Cal_1_Lambda_Volt = CUShort(value)
                        WriteLambda()
                    End If

                Case 3 'voltage
                    value = VoltsToEcuUnits(V, 5)
                    If value <> engineData.lambda2LowerBounds Then
                        engineData.lambda2LowerBounds = value
                        WriteLambda()
                    End If

                Case 4 'voltage
                    value = VoltsToEcuUnits(V, 5)
                    If value <> engineData.lambda2UpperBounds Then
                        engineData.lambda2UpperBounds = value
                        WriteLambda()
                    End If

                Case Else
                    MsgBox("frmLambda unknown case: " & i)

            End Select

        End If

    End Sub

    ''' <summary>
    ''' Rebuilds and writes all four thermistor tables, slots 0 to 3, using fixed type indices
    ''' instead of the configured sensor types.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        pickThermistorResistance(2, 0)
        ComputeTemperatureArray(2, 0)
        WriteTemperatureArray(0)

        pickThermistorResistance(7, 1)
        ComputeTemperatureArray(7, 1)
        WriteTemperatureArray(1)

        pickThermistorResistance(10, 2)
        ComputeTemperatureArray(10, 2)
        WriteTemperatureArray(2)

        pickThermistorResistance(4, 3)
        ComputeTemperatureArray(4, 3)
        WriteTemperatureArray(3)

    End Sub

    ''' <summary>
    ''' Rebuilds the four thermistor tables (air, coolant, user 1 and user 2 in slots 0 to 3) from
    ''' the configured types. A table is written only when ComputeTemperatureArray reports success;
    ''' otherwise that sensor's type is reset to 0 in engineData and counted as an error. The
    ''' function returns True only when all four succeed, and shows one message for any number of
    ''' failures. It does not write the reset types to the ECU.
    ''' </summary>
    Public Function updateTemperatureArrays() As Boolean

        Dim TempError As Byte = 0
        Dim sensorTypeOK As Boolean
        Dim localReturn As Boolean


        pickThermistorResistance(engineData.airTempSensorType, 0)
        sensorTypeOK = ComputeTemperatureArray(engineData.airTempSensorType, 0)
        If sensorTypeOK Then
            WriteTemperatureArray(0)
        Else
            engineData.airTempSensorType = 0
            TempError = TempError + 1
        End If

        pickThermistorResistance(engineData.waterTempSensorType, 1)
        sensorTypeOK = ComputeTemperatureArray(engineData.waterTempSensorType, 1)
        If sensorTypeOK Then
            WriteTemperatureArray(1)
        Else
            engineData.waterTempSensorType = 0
            TempError = TempError + 1
        End If

        pickThermistorResistance(engineData.user1TempSensorType, 2)
        sensorTypeOK = ComputeTemperatureArray(engineData.user1TempSensorType, 2)
        If sensorTypeOK Then
            WriteTemperatureArray(2)
        Else
            engineData.user1TempSensorType = 0
            TempError = TempError + 1
        End If

        pickThermistorResistance(engineData.user2TempSensorType, 3)
        sensorTypeOK = ComputeTemperatureArray(engineData.user2TempSensorType, 3)
        If sensorTypeOK Then
            WriteTemperatureArray(3)
        Else
            engineData.user2TempSensorType = 0
            TempError = TempError + 1
        End If

        If TempError = 0 Then
            localReturn = True
        Else
            localReturn = False
            frmMain.myMsgBox("An Error occured with one or more Temperature Calibration(s). Please check your sensor settings.", myMsgBoxType.Critical)
        End If

        Return localReturn

    End Function

    ''' <summary>
    ''' Stores the ratio times 100 in the field chosen by Tag (0 primary, 1 secondary), so 14.7
    ''' becomes 1470. On a change it writes the setup block and refreshes the lambda-unit displays
    ''' on other forms.
    ''' </summary>
    Private Sub unitTextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim value As Short
        Dim i As Integer

        Dim unitText As MyTextBox = sender
        i = CInt(unitText.Tag)
        value = CShort(unitText.SingleValue * 100)

        If i = 0 Then
            If engineData.lambdaPrimaryStochRatio <> value Then
                engineData.lambdaPrimaryStochRatio = CUShort(value)
                WriteSetupBlock()
                updateAllFormsWithLambdaUnits()
            End If
        Else
            If (engineData.lambdaSecondaryStochRatio <> value) Then
                engineData.lambdaSecondaryStochRatio = CUShort(value)
                WriteSetupBlock()
                updateAllFormsWithLambdaUnits()
            End If
        End If

    End Sub

    ''' <summary>
    ''' initMaf runs before WriteMaf, so anything it sets in engineData for the new type is included
    ''' in the write.
    ''' </summary>
    Private Sub mafTypeComboSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        If setupFlag = False Then
            If engineData.mafSensorType <> mafTypeCombo.SelectedIndex Then
                engineData.mafSensorType = CByte(mafTypeCombo.SelectedIndex)
                initMaf()
                WriteMaf()
            End If
            updateMaf()
        End If

    End Sub

    ''' <summary>
    ''' Stores a changed channel through WriteMaf; updateMaf then switches the limit rows between Hz
    ''' and volts.
    ''' </summary>
    Private Sub mafChannelComboSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        If setupFlag = False Then
            If engineData.mafSensorChannel <> mafChannelCombo.SelectedIndex Then
                engineData.mafSensorChannel = CByte(mafChannelCombo.SelectedIndex)
                WriteMaf()
            End If
            updateMaf()
        End If

    End Sub

    ''' <summary>
    ''' Inverse of updateMaf's display. On frequency channels the value is Hz times 2: 1500.3 Hz
    ''' gives 3000.6, which CShort rounds to 3001. On analog channels the volts go through
    ''' VoltsToEcuUnits. Changed limits go out through WriteMaf.
    ''' </summary>
    Private Sub mafTextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim V As Single
        Dim i As Integer
        Dim value As Short

        If setupFlag = False Then

            Dim mafText As MyTextBox = sender
            i = CInt(mafText.Tag)
            V = Me.mafText(i).SingleValue
            If engineData.mafSensorChannel >= MAF_CHANNEL_DIGITAL_1 Then
                value = CShort(V * 2)
            Else
                value = VoltsToEcuUnits(V, 5)
            End If

            Select Case i
                Case 0 'Low limit
                    If value <> engineData.mafLowerBounds Then
                        engineData.mafLowerBounds = CUShort(value)
                        WriteMaf()
                    End If

                Case 1 'High limit
                    If value <> engineData.mafUpperBounds Then
                        engineData.mafUpperBounds = CUShort(value)
                        WriteMaf()
                    End If

                Case Else
                    MsgBox("frmSensor unknown case: " & i)

            End Select

        End If

    End Sub

    ''' <summary>
    ''' Shows the modal MAF calibration dialog, then redraws the frame with whatever it stored.
    ''' </summary>
    Private Sub mafButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)

        frmSensor2.ShowDialog(Me)
        updateMaf()

    End Sub

    ''' <summary>
    ''' Creates the eight out-of-range label/box pairs without a parent, each box tagged with its
    ''' sensor index and wired to outOfRangeText_LostFocus. The update routines set their texts and
    ''' ranges.
    ''' </summary>
    Private Sub setupOutOfRange()

        Dim k As Integer

        For k = 0 To UBound(outOfRangeLabel)
            outOfRangeLabel(k) = New Label
            outOfRangeLabel(k).AutoSize = True

            outOfRangeText(k) = New MyTextBox
            outOfRangeText(k).Width = 60
            outOfRangeText(k).TextAlign = HorizontalAlignment.Center
            outOfRangeText(k).Tag = k

            AddHandler outOfRangeText(k).LostFocus, AddressOf outOfRangeText_LostFocus
        Next

    End Sub

    ''' <summary>
    ''' Converts the edited value by sensor index: temperatures, pressures, TPS percent, lambda with
    ''' the True flag, and MAF flow times 50, so 50.0 g/sec gives 2500. A changed value is stored
    ''' and written through WriteSetupBlock for all eight sensors, MAF included. That sensor's
    ''' update routine then runs, so the box shows the stored value in display units.
    ''' </summary>
    Private Sub outOfRangeText_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim i As Integer
        Dim value As Short
        Dim result As Single

        If setupFlag = False Then
            With CType(sender, MyTextBox)

                i = CInt(.Tag)
                result = CSng(Me.outOfRangeText(i).SingleValue)

                Select Case i
                    Case 0 'airTemp
                        value = TemperatureToEcuUnits(result)
                        If value <> engineData.airTempSensorOutOfRangeValue Then
                            engineData.airTempSensorOutOfRangeValue = value
                            WriteSetupBlock()
                            UpdateAir()
                        End If

                    Case 1 'waterTemp
                        value = TemperatureToEcuUnits(result)
                        If value <> engineData.waterTempSensorOutOfRangeValue Then
                            engineData.waterTempSensorOutOfRangeValue = value
                            WriteSetupBlock()
                            updateWater()
                        End If

                    Case 2 'Map
                        value = PressureToEcuUnits(result)
                        If value <> engineData.mapSensorOutOfRangeValue Then
                            engineData.mapSensorOutOfRangeValue = value
                            WriteSetupBlock()
                            UpdateMap()
                        End If

                    Case 3 'tps
                        value = PercentToEcuUnits(result)
                        If value <> engineData.tpsSensorOutOfRangeValue Then
                            engineData.tpsSensorOutOfRangeValue = value
                            WriteSetupBlock()
                            UpdateTps()
                        End If

                    Case 4 'baro
                        value = PressureToEcuUnits(result)
                        If value <> engineData.barometerSensorOutOfRangeValue Then
                            engineData.barometerSensorOutOfRangeValue = value
                            WriteSetupBlock()
                            UpdateBaro()
                        End If

                    Case 5 'lambda 1
                        value = LambdaToEcuUnits(result, True)
                        If value <> engineData.lambda1SensorOutOfRangeValue Then
                            engineData.lambda1SensorOutOfRangeValue = value
                            WriteSetupBlock()
                            updateLambda()
                        End If

                    Case 6 'lambda 2
                        value = LambdaToEcuUnits(result, True)
                        If value <> engineData.lambda2SensorOutOfRangeValue Then
                            engineData.lambda2SensorOutOfRangeValue = value
                            WriteSetupBlock()
                            updateOtherLambda()
                        End If

                    Case 7 'MAF
                        value = CShort(result * 50)
                        If value <> engineData.mafSensorOutOfRangeValue Then
                            engineData.mafSensorOutOfRangeValue = value
                            WriteSetupBlock()
                            updateMaf()
                        End If

                    Case Else
                        MsgBox("unknown case")
                End Select
            End With
        End If

    End Sub

End Class
