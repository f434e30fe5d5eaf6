' Provides the speed-limiter settings window: it builds its controls in code, fills them from
' engineData, writes each user change back into engineData and sends it with WriteLaunchControl,
' and shows live state from realTimeData in a small grid. Control flow is Load → setupForm (create
' controls once), then SetupWindow → setupFrame (unit captions) → loadData (values) → moveForm
' (layout). setupFlag is shared by every handler: while it is True, setting Checked, SelectedIndex
' or Text during population does not trigger writes back. updateDisplay is public and only
' refreshes the grid's value column.
Option Explicit On

Public Class frmSpeedLimit
    ''' <summary>
    ''' Index into saveWindow for this form's stored position, state and open flag; 81 is the same
    ''' value written to windowWithFocus.
    ''' </summary>
    Private windowNumber As Integer
    ''' <summary>
    ''' Starts True so handlers that fire while controls are created or filled are ignored until
    ''' setup code clears it.
    ''' </summary>
    Private setupFlag As Boolean = True
    ''' <summary>
    ''' Row indices of dataGrid; column 0 holds the caption and column 1 the live value for each
    ''' row.
    ''' </summary>
    Private Const DATA_ROW_STATE As Integer = 0
    Private Const DATA_ROW_MPH As Integer = 1
    Private Const DATA_ROW_CUT As Integer = 2
    ''' <summary>
    ''' Bit masks tested on realTimeData.slState; for example 3 shows "Control", 1 shows "Armed",
    ''' and 2 shows "Not Armed" because the armed bit is tested first.
    ''' </summary>
    Private Const SL_STATE_ARMED As Integer = 1
    Private Const SL_STATE_CONTROL As Integer = 2

    Private dataGrid As simpleGrid

    '----------------------------------
    Private myEnable As CheckBox
    ''' <summary>
    ''' Twelve labels (0..11); 0..10 are laid out as a vertical chain, while 11 is placed separately
    ''' below label 5.
    ''' </summary>
    Private myLabel(11) As Label
    ''' <summary>
    ''' Four combos whose Tag holds their index: 0 type, 1 arm channel, 2 speed channel, 3 filter.
    ''' </summary>
    Private myCombo(3) As MyComboBox
    ''' <summary>
    ''' Eight text boxes whose Tag holds their index: 0 max speed, 1 deadband, 2 pulses, 3 distance,
    ''' 4 angle, 5 feed-forward cut, 6 cut rate, 7 percent deadband.
    ''' </summary>
    Private myText(7) As MyTextBox
    Private invertCheckbox As CheckBox
    Private myFrame As MyFrameBox
    Private fixedAngleCheckbox As CheckBox

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.Text = "Speed Limiter"
        ' Must match the constant written to windowWithFocus in frmActivated.
        windowNumber = 81

    End Sub

    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        windowWithFocus = 81
    End Sub

    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        ' Clears the shared focus indicator whenever this window loses activation.
        windowWithFocus = 0
    End Sub

    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Dim result As Boolean

        ' Only a user-initiated close marks the window as not open, so a close caused by the
        ' application keeps open = True for the next session.
        result = (e.CloseReason = CloseReason.UserClosing)
        If (result = True) Then
            saveWindow(windowNumber).open = False
        End If

        saveWindow(windowNumber).windowState = Me.WindowState

        ' With overrideDisposeFlag set the close is cancelled and the form is only hidden, so its
        ' controls and handlers survive for reuse.
        If (overrideDisposeFlag = True) Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub
    Public Sub SetupWindow()

        saveWindow(windowNumber).open = True
        If (Me.WindowState = FormWindowState.Normal) Then
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
            ' The client area is reset to 600 x 500 in normal state; the saved width and height
            ' are not applied here.
            Me.ClientSize = New Point(600, 500)

        End If

        Me.WindowState = saveWindow(windowNumber).windowState
        ' The first time Visible becomes True the Load event runs setupForm, so the controls exist
        ' before setupFrame touches them below.
        Me.Visible = True

        ' Raised again because Load cleared it; loadData sets Checked and SelectedIndex, which
        ' would otherwise write the same values back.
        setupFlag = True
        setupFrame()
        setupFlag = False

        ' Called after setupFlag is cleared because moveForm does nothing while the flag is True.
        moveForm()

    End Sub
    Public Sub SaveFormPosition()

        ' Bounds are stored only in normal state, so minimized or maximized bounds never overwrite
        ' the restore position.
        If (Me.WindowState = FormWindowState.Normal) Then
            saveWindow(windowNumber).top = Me.Top
            saveWindow(windowNumber).left = Me.Left
            saveWindow(windowNumber).width = Me.Width
            saveWindow(windowNumber).height = Me.Height
        End If
    End Sub
    Private Sub frmSpeedLimit_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        setupFlag = True
        setupForm()
        setupFlag = False
    End Sub
    ''' <summary>
    ''' Sets the captions that depend on engineData.systemDistanceType (0 gives mph and inches, any
    ''' other value km/h and cm), then reloads all values.
    ''' </summary>
    Public Sub setupFrame()

        '----------------------------------
        dataGrid(0, DATA_ROW_STATE).Value = "State"
        dataGrid(0, DATA_ROW_CUT).Value = "Ignition Cut %"

        If (engineData.systemDistanceType = 0) Then
            dataGrid(0, DATA_ROW_MPH).Value = "Speed (mph)"
            myLabel(4).Text = "Desired Speed (mph)"
            myLabel(5).Text = "Cut Deadband (mph)"
            myLabel(11).Text = "Cut Percent Deadband (mph)"
            myLabel(6).Text = "Pulses Per Tire Rev"
            myLabel(7).Text = "Distance Per Tire Rev (in)"
        Else
            dataGrid(0, DATA_ROW_MPH).Value = "Speed (km/h)"
            myLabel(4).Text = "Desired Speed (km/h)"
            myLabel(5).Text = "Cut Deadband Speed (km/h)"
            myLabel(11).Text = "Cut Percent Deadband (km/h)"
            myLabel(6).Text = "Pulses Per Tire Rev"
            myLabel(7).Text = "Distance Per Tire Rev (cm)"

        End If

        loadData()
    End Sub
    ''' <summary>
    ''' Positions every control; it runs after setup and on each resize, because the frame height
    ''' follows the client height.
    ''' </summary>
    Private Sub moveForm()
        Dim i, j As Integer
        Dim ySpacing As Integer

        If (setupFlag = False) Then
            myEnable.Location = New Point(10, 10)
            dataGrid.Location = New Point(10, myEnable.Bottom + 7)

            myFrame.Location = New Point(dataGrid.Right + 10, 10)
            myFrame.Size = New Point(350, Me.ClientSize.Height - 40)

            myLabel(0).Location = New Point(10, 20)
            For i = 1 To 10
                ' Labels 3 and 6 start new groups, so their gap grows from 20 to 40 plus one label
                ' height (for example 54 pixels when a label is 14 high).
                If (i = 3 Or i = 6) Then
                    ySpacing = 40 + myLabel(0).Height
                Else
                    ySpacing = 20
                End If
                myLabel(i).Location = New Point(10, myLabel(i - 1).Bottom + ySpacing)
            Next i

            ' Label 11 and the fixed-angle checkbox are placed inside the wider gaps left before
            ' labels 6 and 3, rather than in the chain.
            myLabel(11).Location = New Point(10, myLabel(5).Bottom + 20)
            fixedAngleCheckbox.Location = New Point(10, myLabel(2).Bottom + 20)

            ' ySpacing is reused here as the x column for the inputs; combo 0 starts 80 pixels
            ' further left because it is 200 wide instead of 120.
            ySpacing = 170
            myCombo(0).Location = New Point(ySpacing - 80, myLabel(0).Top - LabelToTextBoxOffset)
            myCombo(1).Location = New Point(ySpacing, myLabel(1).Top - LabelToTextBoxOffset)
            myCombo(2).Location = New Point(ySpacing, myLabel(2).Top - LabelToTextBoxOffset)
            myText(4).Location = New Point(ySpacing, myLabel(3).Top - LabelToTextBoxOffset)
            myText(0).Location = New Point(ySpacing, myLabel(4).Top - LabelToTextBoxOffset)
            myText(1).Location = New Point(ySpacing, myLabel(5).Top - LabelToTextBoxOffset)
            myText(2).Location = New Point(ySpacing, myLabel(6).Top - LabelToTextBoxOffset)
            myText(3).Location = New Point(ySpacing, myLabel(7).Top - LabelToTextBoxOffset)

            myCombo(3).Location = New Point(ySpacing, myLabel(8).Top - LabelToTextBoxOffset)

            invertCheckbox.Location = New Point(myLabel(1).Right + 2, myLabel(1).Top - 1)

            myText(5).Location = New Point(ySpacing, myLabel(9).Top - LabelToTextBoxOffset)
            myText(6).Location = New Point(ySpacing, myLabel(10).Top - LabelToTextBoxOffset)

            myText(7).Location = New Point(ySpacing, myLabel(11).Top - LabelToTextBoxOffset)
        End If
    End Sub
    ''' <summary>
    ''' Creates all controls once, attaches handlers and sets value ranges and tab order; captions
    ''' that depend on units are filled later by setupFrame.
    ''' </summary>
    Private Sub setupForm()
        Dim height, width As Integer
        Dim i, j, row, col As Integer

        '------------------------
        myEnable = New CheckBox
        Me.Controls.Add(myEnable)
        With myEnable
            .Text = "Enable Speed Limiter"
            AddHandler .CheckedChanged, AddressOf myEnableCheckChanged

        End With

        dataGrid = New simpleGrid
        Me.Controls.Add(dataGrid)
        With dataGrid
            .RowCount = 3
            .ColumnCount = 2

            .RowHeadersVisible = False
            .ColumnHeadersVisible = False
            .Visible = True
            .ScrollBars = ScrollBars.None

            ' The grid is display-only; disabling it stops the user from selecting or editing
            ' cells.
            .Enabled = False
            '...calculate the width and height of the grid
            height = 0
            ' Grid size is derived from rows and columns: height 3 x 24 + 4 = 76, width (110 + 1)
            ' + (100 + 1) = 212, so no scrollbars are needed.
            For row = 0 To .RowCount - 1
                .Rows(row).Height = 24
                height = height + .Rows(row).Height
            Next row
            height = height + 4

            .Columns(0).Width = 110
            .Columns(1).Width = 100

            width = 0
            For col = 0 To .ColumnCount - 1
                width = width + .Columns(col).Width + 1
            Next col

            .ClearSelection()
            .Size = New Point(width, height)

            For col = 0 To .ColumnCount - 1
                For row = 0 To .RowCount - 1
                    .Item(col, row).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    ' F0 formats only numeric cell values; the speed is stored as an already
                    ' formatted string and is not affected.
                    .Item(col, row).Style.Format = "F0"

                    .Item(col, row).Style.BackColor = Color.Blue
                    .Item(col, row).Style.ForeColor = Color.White
                    .Item(col, row).Style.Font = New Font("Arial", fontSize10, FontStyle.Regular)
                    ' Selection colours equal the normal colours so any selected cell looks
                    ' unchanged.
                    .Item(col, row).Style.SelectionBackColor = .Item(col, row).Style.BackColor
                    .Item(col, row).Style.SelectionForeColor = .Item(col, row).Style.ForeColor
                Next row
            Next col
        End With

        '-----------------------------------------------
        myFrame = New MyFrameBox
        Me.Controls.Add(myFrame)
        '----------------------------------------------
        For i = 0 To UBound(myLabel)
            myLabel(i) = New Label
            myFrame.Controls.Add(myLabel(i))
            With myLabel(i)
                .AutoSize = True

                .Font = New Font("Arial", fontSize8, FontStyle.Regular)

            End With
        Next i
        myLabel(0).Text = "Type"
        myLabel(1).Text = "Arm Channel  "
        myLabel(2).Text = "Speed Channel"
        myLabel(3).Text = "Fixed Ignition Angle (DBTDC)"
        myLabel(6).Text = "Pulses Per Tire Rev"
        myLabel(8).Text = "Filter"
        myLabel(9).Text = "Feed Forward Cut Percent (%)"
        myLabel(10).Text = "Cut Percent Rate (%/sec)"

        For i = 0 To UBound(myCombo)
            myCombo(i) = New MyComboBox
            myFrame.Controls.Add(myCombo(i))
            With myCombo(i)
                ' One handler serves all four combos and uses Tag to tell them apart.
                AddHandler .SelectedIndexChanged, AddressOf myCombo_SelectedIndexChanged
                .Tag = i
                .Font = New Font("Arial", fontSize8, FontStyle.Regular)
                .Width = 120
                .MyFormatFlag = TextFormatFlags.HorizontalCenter
                .Items.Clear()
            End With
        Next i
        myCombo(0).Width = 200
        With myCombo(0)
            ' Item order must match the stored codes, since loadData and the handler use
            ' SelectedIndex directly as the engineData value.
            For i = 0 To UBound(slTypeArray)
                .Items.Add(slTypeArray(i))
            Next i
        End With

        With myCombo(1)
            For i = 0 To UBound(slChannelArray)
                .Items.Add(slChannelArray(i))
            Next i
        End With

        With myCombo(2)
            For i = 0 To UBound(slFrequencyTypeArray)
                .Items.Add(slFrequencyTypeArray(i))
            Next i
        End With

        With myCombo(3)
            For i = 0 To UBound(filterTypeArray)
                .Items.Add(filterTypeArray(i))
            Next i
        End With

        For i = 0 To UBound(myText)
            myText(i) = New MyTextBox
            myFrame.Controls.Add(myText(i))
            With myText(i)
                .Tag = i
                .Width = 120
                .TextAlign = HorizontalAlignment.Center
                AddHandler .LostFocus, AddressOf mytext_LostFocus
            End With
        Next i

        ' Range and display format for each box are given to MyTextBox; loadData formats with
        ' myFormat, and the handler reads the parsed myValue.
        With myText(0)
            .myMinValue = 0.0
            .myMaxValue = 3000.0
            .myFormat = "F1"
        End With

        With myText(1)
            .myMinValue = 0.0
            .myMaxValue = 3000.0
            .myFormat = "F1"
        End With

        With myText(2)
            .myMinValue = 0.0
            .myMaxValue = 3000.0
            .myFormat = "F1"
        End With
        With myText(3)
            .myMinValue = 0.0
            .myMaxValue = 3000.0
            .myFormat = "F1"
        End With
        With myText(4)
            ' The ignition angle box is the only one allowing negative values, from -40 to 40.
            .myMinValue = -40.0
            .myMaxValue = 40.0
            .myFormat = "F1"
        End With

        With myText(5)
            .myMinValue = 0.0
            .myMaxValue = 100.0
            .myFormat = "F0"
        End With

        With myText(6)
            .myMinValue = 0.0
            .myMaxValue = 1000.0
            .myFormat = "F0"
        End With
        With myText(7)
            .myMinValue = 0.0
            .myMaxValue = 3000.0
            .myFormat = "F1"
        End With

        invertCheckbox = New CheckBox
        myFrame.Controls.Add(invertCheckbox)
        With invertCheckbox
            .Text = "Invert"
            .Font = New Font("Arial", fontSize8, FontStyle.Regular)
            .AutoSize = True
            AddHandler .CheckedChanged, AddressOf invertCheckedChanged
        End With

        fixedAngleCheckbox = New CheckBox
        myFrame.Controls.Add(fixedAngleCheckbox)
        With fixedAngleCheckbox
            .AutoSize = True
            .Text = "Enable Fixed Ignition Angle"
            .Font = New Font("Arial", fontSize8, FontStyle.Regular)
            .AutoSize = True
            AddHandler .CheckedChanged, AddressOf fixedAngleCheckedChanged
        End With

        ' Tab order follows the on-screen top-to-bottom order rather than the creation order, for
        ' example box 7 sits between the deadband and the pulses.
        myCombo(0).TabIndex = 10
        invertCheckbox.TabIndex = 20
        myCombo(1).TabIndex = 30
        myCombo(2).TabIndex = 40
        fixedAngleCheckbox.TabIndex = 45
        myText(4).TabIndex = 50     'angle
        myText(0).TabIndex = 60     'maxspeed
        myText(1).TabIndex = 70     'deadband
        myText(7).TabIndex = 80     'percent deadband
        myText(2).TabIndex = 90     'pulses
        myText(3).TabIndex = 100    'distance
        myCombo(3).TabIndex = 110   'filter
        myText(5).TabIndex = 120    'FF cut%
        myText(6).TabIndex = 130    'Cut% rate
    End Sub
    ''' <summary>
    ''' Copies engineData into the controls, converting ECU units to display units; boxes 5 and 6
    ''' hold raw values with no conversion.
    ''' </summary>
    Private Sub loadData()
        Dim value As Single

        If (engineData.slEnable > 0) Then
            myEnable.Checked = True
        Else
            myEnable.Checked = False
        End If

        If (engineData.slArmInvertFlag > 0) Then
            invertCheckbox.Checked = True
        Else
            invertCheckbox.Checked = False
        End If

        If (engineData.slIgnitionAngleFlag > 0) Then
            fixedAngleCheckbox.Checked = True
        Else
            fixedAngleCheckbox.Checked = False
        End If

        ' A stored value beyond a combo's item count makes this assignment throw
        ' ArgumentOutOfRangeException.
        myCombo(0).SelectedIndex = engineData.slType
        myCombo(1).SelectedIndex = engineData.slArmChannel
        myCombo(2).SelectedIndex = engineData.slChannel
        myCombo(3).SelectedIndex = engineData.slFilterType

        value = ecuUnitsToSpeed(engineData.slMaxSpeed)
        myText(0).Text = value.ToString(myText(0).myFormat)

        value = ecuUnitsToSpeed(engineData.slDeadBand)
        myText(1).Text = value.ToString(myText(1).myFormat)

        value = EcuUnitsToPercent(engineData.slPulses)
        myText(2).Text = value.ToString(myText(2).myFormat)

        value = ecuUnitsToDistance(engineData.slDistance)
        myText(3).Text = value.ToString(myText(3).myFormat)

        value = EcuUnitsToAngle(engineData.slIgnitionAngle)
        myText(4).Text = value.ToString("F1")

        myText(5).Text = engineData.slIgnitionCutFeedForward.ToString("F0")

        myText(6).Text = engineData.slIgnitionCutPercentStep.ToString("F0")

        value = ecuUnitsToSpeed(engineData.slPercentCutDeadBand)
        myText(7).Text = value.ToString(myText(7).myFormat)

    End Sub
    Private Sub myEnableCheckChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim value As Byte

        If (setupFlag = False) Then

            If (myEnable.Checked = True) Then
                value = 1
            Else
                value = 0
            End If

            ' The comparison avoids sending a write when the state did not change.
            If (value <> engineData.slEnable) Then
                engineData.slEnable = value
                WriteLaunchControl()
            End If
        End If
    End Sub
    Private Sub frmLaunchControl_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' Resize fires during construction before the controls exist; the flag keeps moveForm from
        ' running then.
        If (setupFlag = False) Then
            moveForm()
        End If
    End Sub
    ''' <summary>
    ''' ResizeEnd is also raised when the user finishes moving the form, so a drag saves the new
    ''' position too.
    ''' </summary>
    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        SaveFormPosition()
    End Sub
    ''' <summary>
    ''' Converts the edited box's value to ECU units, stores it only if it differs, then writes and
    ''' reloads so the box shows the value as stored, rounded to what the units can hold.
    ''' </summary>
    Private Sub mytext_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim index As Byte
        Dim changeFlag As Boolean = False
        Dim value16 As Short
        Dim valueu16 As UShort
        Dim value As Single
        Dim ua As Byte

        If (setupFlag = False) Then
            index = CType(sender, MyTextBox).Tag
            ' Tag gives the array index, so a single handler serves all eight boxes.
            value = myText(index).myValue

            Select Case (index)
                Case 0
                    valueu16 = speedToEcuUnits(value)
                    If (valueu16 <> engineData.slMaxSpeed) Then
                        engineData.slMaxSpeed = valueu16
                        changeFlag = True
                    End If

                Case 1
                    valueu16 = speedToEcuUnits(value)
                    If (valueu16 <> engineData.slDeadBand) Then
                        engineData.slDeadBand = valueu16
                        changeFlag = True
                    End If
                Case 2
                    valueu16 = PercentToEcuUnits(value)
                    If (valueu16 <> engineData.slPulses) Then
                        engineData.slPulses = valueu16
                        changeFlag = True
                    End If

                Case 3
                    valueu16 = distanceToEcuUnits(value)
                    If (valueu16 <> engineData.slDistance) Then
                        engineData.slDistance = valueu16
                        changeFlag = True
                    End If

                Case 4
                    value16 = AngleToEcuUnits(value)
                    If (value16 <> engineData.slIgnitionAngle) Then
                        engineData.slIgnitionAngle = value16
                        changeFlag = True
                    End If


                Case 5
                    ' Implicit Single-to-Short conversion rounds to the nearest integer, ties
                    ' going to even, so 12.5 stores 12; the configured ranges of 0-100 and 0-1000
                    ' fit in Short.
                    value16 = value
                    If (value16 <> engineData.slIgnitionCutFeedForward) Then
                        engineData.slIgnitionCutFeedForward = value16
                        changeFlag = True
                    End If

                Case 6
                    value16 = value
                    If (value16 <> engineData.slIgnitionCutPercentStep) Then
                        engineData.slIgnitionCutPercentStep = value16
                        changeFlag = True
                    End If

                Case 7
                    valueu16 = speedToEcuUnits(value)
                    If (valueu16 <> engineData.slPercentCutDeadBand) Then
                        engineData.slPercentCutDeadBand = valueu16
                        changeFlag = True
                    End If


                ' Unreachable for the boxes created in setupForm, whose Tags are 0..7.
                Case Else
                    MsgBox("wrong")

            End Select
            '-----------------------------------------------------------

            If (changeFlag = True) Then
                WriteLaunchControl()
                ' Reloading replaces every box's text with the stored values, so any other box
                ' holding an unsaved entry is overwritten.
                loadData()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Stores a combo's new SelectedIndex into engineData and writes it when it differs; the speed
    ''' channel also reconfigures a digital input.
    ''' </summary>
    Private Sub myCombo_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim value, index As Byte
        Dim ua As Byte

        If (setupFlag = False) Then
            index = CType(sender, MyComboBox).Tag
            value = myCombo(index).SelectedIndex
            Select Case (index)
                Case 0
                    If (engineData.slType <> value) Then
                        engineData.slType = value
                        WriteLaunchControl()
                    End If

                Case 1
                    If (engineData.slArmChannel <> value) Then
                        engineData.slArmChannel = value
                        WriteLaunchControl()

                    End If
                Case 2
                    If (engineData.slChannel <> value) Then
                        engineData.slChannel = value
                        WriteLaunchControl()

                        ' Channel 0 selects no input; channel n maps to digital input n - 1, which
                        ' is forced to frequency type and written with the digital arrays.
                        If (value > 0) Then
                            engineData.digitalInputType(value - 1) = DIGITAL_INPUT_TYPE_FREQUENCY
                            WriteDigitalArrays()
                        End If

                    End If
                Case 3
                    If (engineData.slFilterType <> value) Then
                        engineData.slFilterType = value
                        WriteLaunchControl()
                    End If
            End Select
        End If
    End Sub
    Private Sub invertCheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim value As Byte
        If (setupFlag = False) Then
            If (invertCheckbox.Checked = True) Then
                value = 1
            Else
                value = 0
            End If

            ' Written only when the flag changes, matching the other checkbox handlers.
            If (value <> engineData.slArmInvertFlag) Then
                engineData.slArmInvertFlag = value
                WriteLaunchControl()
            End If
        End If

    End Sub
    Private Sub fixedAngleCheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim value As Byte
        If (setupFlag = False) Then
            If (fixedAngleCheckbox.Checked = True) Then
                value = 1
            Else
                value = 0
            End If

            If (value <> engineData.slIgnitionAngleFlag) Then
                engineData.slIgnitionAngleFlag = value
                WriteLaunchControl()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Refreshes column 1 in three cases: ECU offline gives blank cells, limiter disabled gives
    ''' "--" with "Disabled" as the state, otherwise live speed, cut and state.
    ''' </summary>
    Public Sub updateDisplay()
        Dim value, value2 As Single
        Dim row, col, i, j As Integer
        '------------------------------------
        If (ecuOnline = True) Then
            If (engineData.slEnable = 0) Then
                ' All value cells get "--" first, then the state row is overwritten with
                ' "Disabled".
                For row = DATA_ROW_STATE To dataGrid.RowCount - 1
                    dataGrid(1, row).Value = "--"
                Next row
                dataGrid(1, DATA_ROW_STATE).Value = "Disabled"
            Else
                value = ecuUnitsToSpeed(realTimeData.slSpeed)
                dataGrid(1, DATA_ROW_MPH).Value = value.ToString("F1")
                ' The cut percent is stored as received, so the cell's F0 style formats it if it
                ' is numeric.
                dataGrid(1, DATA_ROW_CUT).Value = realTimeData.slIgnitionCutPercent
                '...................................................
                If ((realTimeData.slState And SL_STATE_ARMED) <> 0) Then
                    If ((realTimeData.slState And SL_STATE_CONTROL) <> 0) Then
                        dataGrid(1, DATA_ROW_STATE).Value = "Control"
                    Else
                        dataGrid(1, DATA_ROW_STATE).Value = "Armed"
                    End If

                Else
                    dataGrid(1, DATA_ROW_STATE).Value = "Not Armed"
                End If
            End If

        Else
            For row = DATA_ROW_STATE To dataGrid.RowCount - 1
                dataGrid(1, row).Value = ""
            Next row
        End If

    End Sub

End Class
