''' <summary>
''' Edits the ECU's traction control settings and shows live traction data next to them, with a
''' Setup tab for wheel inputs and control parameters and a Set Point tab for an 8x8 desired-value
''' table and its two axes. SetupWindow builds every control once through SetupFrame while setupFlag
''' is True, so change handlers that fire during population do not write anything back. After that,
''' each handler converts its control's value to ECU units, compares it with engineData, stores it
''' if different and calls frmEthernet.WriteTractionControl. updateOutputs copies realTimeData into
''' the read-only dataGrid and then runs tcLookup, which finds the set-point cells around the
''' current axis inputs, colours them and places the cross that Grid_Paint draws.
''' </summary>
Public Class frmTractionControl
    ''' <summary>
    ''' Index into the global saveWindow array where this form's open flag, position and window
    ''' state are kept.
    ''' </summary>
    Private windowNumber As Integer
    ''' <summary>
    ''' True from construction until the first SetupWindow finishes; every change handler checks it
    ''' so that filling controls from engineData does not echo writes to the ECU, and updateUnits
    ''' checks it so it does not call updateValues before the Set Point grids exist.
    ''' </summary>
    Private setupFlag As Boolean

    ''' <summary>
    ''' Index 0 is the driven-wheel frame and index 1 the non-driven-wheel frame; both live on
    ''' setupTab.
    ''' </summary>
    Private wheelFrame(1) As myFrameBox
    ''' <summary>
    ''' Four wheel input selectors: 0 and 1 sit in the driven frame, 2 and 3 in the non-driven
    ''' frame, and each one's Tag is its index into engineData.tcChannel.
    ''' </summary>
    Private frequencyChannelCombo(3) As myComboBox
    Private frequencyChannelLabel(3) As Label
    ''' <summary>
    ''' Filter selectors laid out like frequencyChannelCombo; each Tag indexes
    ''' engineData.tcFilterType.
    ''' </summary>
    Private filterCombo(3) As myComboBox
    Private filterLabel(3) As Label
    ''' <summary>
    ''' One entry per wheel frame; each Tag is the index into tcPulses, tcDistance or
    ''' tcAverageFactor.
    ''' </summary>
    Private wheelPulsesText(1) As myTextBox
    Private wheelPulsesLabel(1) As Label
    Private wheelDistanceText(1) As myTextBox
    Private wheelDistanceLabel(1) As Label
    Private wheelFactorLabel(1) As Label
    Private wheelFactorText(1) As myTextBox

    Private enableCheckBox As CheckBox
    Private configFrame As myFrameBox
    ''' <summary>
    ''' Eight parameter boxes whose Tag picks the engineData field in configTextBoxLostFocus: 0 max
    ''' ignition reduction (tenths), 1 and 2 ignition gains, 3 max cut percent, 4 and 5 cut gains, 6
    ''' min TPS, 7 min non-driven speed (tenths).
    ''' </summary>
    Private configTextBox(7) As myTextBox
    Private configLabel(7) As Label
    Private typeLable As Label
    Private typeComboBox As myComboBox

    Private channelLabel As Label
    Private channelComboBox As myComboBox
    Private channelInvertCheckBox As CheckBox
    Private channelValueText As myTextBox
    Private channelValueLabel As Label

    ''' <summary>
    ''' Declared WithEvents so the Handles clauses on tcTab_Click and tcTab_DrawItem follow
    ''' whichever instance is assigned; SetupFrame assigns a new one, and that new instance is the
    ''' one added to the form.
    ''' </summary>
    Private WithEvents tcTab As New TabControl
    Private setupTab As TabPage
    Private desiredTab As TabPage

    ''' <summary>
    ''' frame(0) holds the set-point grid, frame(1) (captioned y Axis) holds xGrid, and frame(2)
    ''' (captioned x Axis) holds yGrid.
    ''' </summary>
    Private frame(2) As myFrameBox
    ''' <summary>
    ''' The 8x8 set-point table: cell (column, row) shows tcDesiredArray.array(column, row), so rows
    ''' follow xArray breakpoints and columns follow yArray breakpoints.
    ''' </summary>
    Private WithEvents grid As myOtherDataGridView
    ''' <summary>
    ''' Eight rows by one column showing xArray; yGrid below is one row by eight columns showing
    ''' yArray.
    ''' </summary>
    Private WithEvents xGrid As myOtherDataGridView
    Private WithEvents yGrid As myOtherDataGridView
    ''' <summary>
    ''' typeCombo(0) selects tcDesiredArray.xType and typeCombo(1) selects yType; both share one
    ''' handler.
    ''' </summary>
    Private typeCombo(1) As myComboBox

    ''' <summary>
    ''' Auto Fill group: afText(0) is Max, afText(1) is Min, afButton(0) fills xArray and
    ''' afButton(1) fills yArray.
    ''' </summary>
    Private afFrame As myFrameBox
    Private afButton(2) As Button
    Private afLabel(2) As Label
    Private afText(2) As myTextBox

    ''' <summary>
    ''' Records which set-point grid last received focus so Smooth knows whether to work on the
    ''' table, the x axis or the y axis.
    ''' </summary>
    Private gridWithFocus As Byte
    Const NO_GRID As Integer = 0    'for gridWithFocus
    Const MAIN_GRID As Integer = 1
    Const X_GRID As Integer = 2
    Const Y_GRID As Integer = 3
    ''' <summary>
    ''' Bounding rectangle of the current selection, shared by all three grids: the main-grid scan
    ''' sets all four, the xGrid scan only the row bounds and the yGrid scan only the column bounds.
    ''' CellBeginEdit captures it so CellEndEdit can apply one typed value to the whole rectangle.
    ''' </summary>
    Private selectedRowMax As Integer
    Private selectedRowMin As Integer
    Private selectedColMax As Integer
    Private selectedColMin As Integer

    ''' <summary>
    ''' Indices that tcLookup finds around the live inputs: the X pair indexes xArray (grid rows)
    ''' and the Y pair indexes yArray (grid columns).
    ''' </summary>
    Private lookupX1, lookupX2, lookupY1, lookupY2 As Byte
    ''' <summary>
    ''' Live axis inputs in the same ECU units as the axis arrays, from tcPickValue.
    ''' </summary>
    Private xValue, yValue As Single
    ''' <summary>
    ''' Centre of the cursor cross in grid client coordinates; -10 places it outside the visible
    ''' cells.
    ''' </summary>
    Private cursorDotX, cursorDotY As Single
    Dim PenB2 As New Pen(System.Drawing.Color.Blue, 2)

    ''' <summary>
    ''' Read-only 14 by 2 display: column 0 holds labels and column 1 live values, with rows
    ''' addressed by the DATA_ROW constants. Rows 4, 8 and 13 get no label and stay blank.
    ''' </summary>
    Private dataGrid As simpleGrid
    Const DATA_ROW_STATE As Integer = 0
    Const DATA_ROW_DRIVEN_1 As Integer = 1
    Const DATA_ROW_DRIVEN_2 As Integer = 2
    Const DATA_ROW_DRIVEN As Integer = 3
    Const DATA_ROW_NON_DRIVEN_1 As Integer = 5
    Const DATA_ROW_NON_DRIVEN_2 As Integer = 6
    Const DATA_ROW_NON_DRIVEN As Integer = 7
    Const DATA_ROW_DESIRED As Integer = 9
    Const DATA_ROW_MEASURED As Integer = 10
    Const DATA_ROW_IGN_COMP As Integer = 11
    Const DATA_ROW_IGN_CUT As Integer = 12

    ''' <summary>
    ''' Only the flags are set here; the controls themselves are built later by SetupWindow through
    ''' SetupFrame.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        'windowNumber must be set to the position of this form
        'in the frmGlobal.saveWindow() array.
        windowNumber = 53

        ' Suppresses the change handlers until the first SetupWindow has filled every control from
        ' engineData.
        setupFlag = True
        Me.Font = New System.Drawing.Font("Arial", fontSize8, System.Drawing.FontStyle.Regular)
    End Sub

    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' Matches windowNumber, so global code can tell this form is active. The grid focus is
        ' cleared because Smooth needs a grid to regain focus before it knows which one to act on.
        windowWithFocus = 53
        gridWithFocus = NO_GRID
    End Sub

    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        ' Tells global code that no window of this kind holds focus now.
        windowWithFocus = 0
    End Sub

    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' Only a close by the user marks the window closed; other close reasons keep the open flag
        ' so the window is restored next time.
        If e.CloseReason = CloseReason.UserClosing Then
            'user clicked X
            'This will permanently close the window
            saveWindow(windowNumber).open = False
        End If

        ' The window state is stored for every close reason, so SetupWindow can reapply minimised
        ' or maximised.
        saveWindow(windowNumber).windowState = Me.WindowState

        ' With the close cancelled and the form hidden, the instance and its controls survive, so
        ' a later SetupWindow only shows it again; setupFlag is already False, so the controls are
        ' not rebuilt.
        If overrideDisposeFlag Then
            'vb.net calls dispose when the use clicks the Close button.  
            ' This will cancel the close and make the window invisible
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub

    Public Sub SetupWindow()

        ' Marks the window as open in the saved layout, which the closing handler clears only on a
        ' user close.
        saveWindow(windowNumber).open = True

        ' Position is restored only in the Normal state, because Top and Left have no visible
        ' effect while minimised or maximised; the size is always the fixed client area, not the
        ' saved width and height.
        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
            Me.ClientSize = New Point(1055, 465)
        End If

        ' The saved state is applied after the bounds so that a restored window returns to the
        ' saved position.
        Me.WindowState = saveWindow(windowNumber).windowState
        Me.Visible = True

        Me.Text = "Traction Control"

        ' Controls are created only on the first call; later calls reuse them.
        If setupFlag Then
            SetupFrame()
        End If

        ' On the first call this runs while setupFlag is still True, so handlers fired by
        ' SelectedIndex and Checked changes do not write. On later calls the handlers see values
        ' equal to engineData and also skip writing.
        updateValues()

        ' From here on, every edit in the form is written to engineData and sent through
        ' frmEthernet.
        setupFlag = False
    End Sub

    Public Sub SaveFormPosition()
        ' Bounds are stored only in the Normal state, so a maximised or minimised size never
        ' replaces the normal layout.
        If Me.WindowState = FormWindowState.Normal Then
            saveWindow(windowNumber).top = Me.Top
            saveWindow(windowNumber).left = Me.Left
            saveWindow(windowNumber).width = Me.Width
            saveWindow(windowNumber).height = Me.Height
        End If
    End Sub

    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        'sender is whatever form/window that was just resized
        SaveFormPosition()
        Me.Refresh()
    End Sub

    Public Sub updateUnits()
        Dim i As Integer

        ' systemDistanceType 1 selects metric labels and any other value imperial. The loop body
        ' sets the same dataGrid labels on both passes; only wheelDistanceLabel changes with i.
        For i = 0 To 1                                              'add labels to the data grid
            If engineData.systemDistanceType = 1 Then
                wheelDistanceLabel(i).Text = "Distance per Tire Rev (cm)"
                configLabel(7).Text = "Min Non Driven Wheel Speed (km/h)"
            Else
                wheelDistanceLabel(i).Text = "Distance per Tire Rev (in)"
                configLabel(7).Text = "Min Non Driven Wheel Speed (mph)"
            End If
            dataGrid(0, DATA_ROW_STATE).Value = "State"
            dataGrid(0, DATA_ROW_DRIVEN_1).Value = "Driven Wheel #1 Speed"
            dataGrid(0, DATA_ROW_DRIVEN_2).Value = "Driven Wheel #2 Speed"
            dataGrid(0, DATA_ROW_DRIVEN).Value = "Driven Wheel Speed"
            dataGrid(0, DATA_ROW_NON_DRIVEN_1).Value = "Non Driven Wheel #1 Speed"
            dataGrid(0, DATA_ROW_NON_DRIVEN_2).Value = "Non Driven Wheel #2 Speed"
            dataGrid(0, DATA_ROW_NON_DRIVEN).Value = "Non Driven Wheel Speed"
        Next

        ' While setupFlag is True the Set Point grids may not exist yet (SetupFrame calls this
        ' before setupDesiredTab), and updateValues would fail on them.
        If Not setupFlag Then
            updateValues()
        End If
    End Sub

    Private Sub SetupFrame()
        Dim i, j, channel, num, index, filterIndex, rowIndex, colIndex, temp As Integer
        Dim temp2 As Integer

        Dim cellHeight As Integer
        Dim width As Integer
        Dim height As Single

        ' Replaces the instance created at declaration; because the field is WithEvents, the Click
        ' and DrawItem handlers move to this new control.
        tcTab = New TabControl
        Me.Controls.Add(tcTab)

        With tcTab
            .Appearance = TabAppearance.Normal
            ' OwnerDrawFixed hands caption painting to tcTab_DrawItem, and the fixed 100 by 20
            ' item size keeps both tabs the same width.
            .DrawMode = TabDrawMode.OwnerDrawFixed
            .SizeMode = TabSizeMode.Fixed
            .ItemSize = New Size(100, 20)
        End With

        setupTab = New TabPage()
        tcTab.Controls.Add(setupTab)
        setupTab.Text = "Setup"

        desiredTab = New TabPage()
        tcTab.Controls.Add(desiredTab)
        desiredTab.Text = "Set Point"

        ' The Enable box sits on the form itself, above dataGrid, not inside a tab, so it stays
        ' visible on both tabs.
        enableCheckBox = New CheckBox
        Me.Controls.Add(enableCheckBox)
        enableCheckBox.AutoSize = True
        enableCheckBox.Text = "Enable"
        AddHandler enableCheckBox.CheckedChanged, AddressOf enableCheckBoxCheckedChanged

        For index = 0 To UBound(wheelFrame)
            wheelFrame(index) = New MyFrameBox
            setupTab.Controls.Add(wheelFrame(index))
        Next
        wheelFrame(0).Text = "Driven Wheel(s) "
        wheelFrame(1).Text = "Non-Driven Wheel(s) "

        ' Each selector is filled from tcFrequencyTypeArray, so its SelectedIndex equals the value
        ' stored in engineData.tcChannel. Setting index 0 fires the handler, which does nothing
        ' while setupFlag is True; the real value arrives from updateValues.
        For channel = 0 To UBound(frequencyChannelCombo)
            frequencyChannelCombo(channel) = New MyComboBox
            frequencyChannelCombo(channel).Items.Clear()
            frequencyChannelCombo(channel).myFormatFlag = TextFormatFlags.HorizontalCenter
            For j = 0 To UBound(tcFrequencyTypeArray)
                frequencyChannelCombo(channel).Items.Add(tcFrequencyTypeArray(j).ToString)
            Next
            frequencyChannelCombo(channel).SelectedIndex = 0
            frequencyChannelLabel(channel) = New Label
            frequencyChannelLabel(channel).AutoSize = True
            frequencyChannelCombo(channel).Tag = channel
            AddHandler frequencyChannelCombo(channel).SelectedIndexChanged, AddressOf frequencyChannelComboSelectedIndexChanged
        Next

        ' Filter selectors get no initial selection here; loadData sets them from tcFilterType.
        For filterIndex = 0 To UBound(filterCombo)
            filterCombo(filterIndex) = New MyComboBox
            With (filterCombo(filterIndex))
                .Tag = filterIndex
                .Items.Clear()
                .Width = 80
                .myFormatFlag = TextFormatFlags.HorizontalCenter
                For i = 0 To UBound(filterTypeArray)
                    .Items.Add(filterTypeArray(i))
                Next
            End With
            AddHandler filterCombo(filterIndex).SelectedIndexChanged, AddressOf filterComboSelectedIndexChanged
            filterLabel(filterIndex) = New Label
            With (filterLabel(filterIndex))
                .AutoSize = True
                .Text = "Filter"
            End With
        Next

        ' Selectors 0 and 1 go to the driven frame and 2 and 3 to the non-driven frame; moveWindow
        ' places 2 and 3 on the same two rows by subtracting 2 from the index.
        wheelFrame(0).Controls.Add(frequencyChannelCombo(0))
        wheelFrame(0).Controls.Add(frequencyChannelCombo(1))
        wheelFrame(1).Controls.Add(frequencyChannelCombo(2))
        wheelFrame(1).Controls.Add(frequencyChannelCombo(3))
        wheelFrame(0).Controls.Add(frequencyChannelLabel(0))
        wheelFrame(0).Controls.Add(frequencyChannelLabel(1))
        wheelFrame(1).Controls.Add(frequencyChannelLabel(2))
        wheelFrame(1).Controls.Add(frequencyChannelLabel(3))

        wheelFrame(0).Controls.Add(filterCombo(0))
        wheelFrame(0).Controls.Add(filterCombo(1))
        wheelFrame(1).Controls.Add(filterCombo(2))
        wheelFrame(1).Controls.Add(filterCombo(3))
        wheelFrame(0).Controls.Add(filterLabel(0))
        wheelFrame(0).Controls.Add(filterLabel(1))
        wheelFrame(1).Controls.Add(filterLabel(2))
        wheelFrame(1).Controls.Add(filterLabel(3))

        frequencyChannelLabel(0).Text = "Wheel #1"
        frequencyChannelLabel(1).Text = "Wheel #2"
        frequencyChannelLabel(2).Text = "Wheel #1"
        frequencyChannelLabel(3).Text = "Wheel #2"


        ' Builds the pulses, distance and weighting controls for each wheel frame. They commit on
        ' LostFocus, so a value is converted and written once when the user leaves the box, not on
        ' every keystroke.
        For i = 0 To UBound(wheelPulsesText)
            wheelPulsesLabel(i) = New Label
            wheelPulsesLabel(i).AutoSize = True
            wheelPulsesLabel(i).Text = "Pulses per Tire Rev"
            wheelDistanceLabel(i) = New Label
            wheelDistanceLabel(i).AutoSize = True
            wheelDistanceLabel(i).Text = "Distance per Tire Rev    "
            wheelFactorLabel(i) = New Label
            wheelFactorLabel(i).AutoSize = True
            wheelFactorLabel(i).Text = "Weighting Factor" & vbNewLine & _
            "0 - only largest" & vbNewLine & "100 - only smallest"

            wheelPulsesText(i) = New MyTextBox
            wheelDistanceText(i) = New MyTextBox
            wheelFactorText(i) = New MyTextBox

            wheelPulsesText(i).Width = 50
            wheelDistanceText(i).Width = 50
            wheelFactorText(i).Width = 50

            wheelPulsesText(i).Tag = i
            wheelDistanceText(i).Tag = i
            wheelFactorText(i).Tag = i

            AddHandler wheelPulsesText(i).LostFocus, AddressOf wheelPulsesTextLostFocus
            AddHandler wheelDistanceText(i).LostFocus, AddressOf wheelDistanceTextLostFocus
            AddHandler wheelFactorText(i).LostFocus, AddressOf wheelFactorTextLostFocus

            wheelFrame(i).Controls.Add(wheelPulsesLabel(i))
            wheelFrame(i).Controls.Add(wheelPulsesText(i))
            wheelFrame(i).Controls.Add(wheelDistanceLabel(i))
            wheelFrame(i).Controls.Add(wheelDistanceText(i))
            wheelFrame(i).Controls.Add(wheelFactorLabel(i))
            wheelFrame(i).Controls.Add(wheelFactorText(i))

        Next
        ' Label texts for the parameter boxes are set later by setupLabels and updateUnits, which
        ' depend on the control type and the distance units.
        configFrame = New MyFrameBox
        setupTab.Controls.Add(configFrame)
        configFrame.Text = "Setup "
        For index = 0 To UBound(configTextBox)
            configTextBox(index) = New MyTextBox
            configFrame.Controls.Add(configTextBox(index))
            configTextBox(index).Width = 75
            configTextBox(index).Tag = index

            configLabel(index) = New Label
            configFrame.Controls.Add(configLabel(index))
            configLabel(index).AutoSize = True

            AddHandler configTextBox(index).LostFocus, AddressOf configTextBoxLostFocus
        Next

        'type combo
        typeLable = New Label
        configFrame.Controls.Add(typeLable)
        With (typeLable)
            .AutoSize = True
            .Text = "Type"
        End With

        ' Items come from tcTypeArray in order, so SelectedIndex equals engineData.tcType, and
        ' setupLabels and setupEnables compare it with TC_TYPE_RATE and TC_TYPE_SLIP.
        typeComboBox = New MyComboBox
        configFrame.Controls.Add(typeComboBox)

        typeComboBox.myFormatFlag = TextFormatFlags.HorizontalCenter
        typeComboBox.Items.Clear()
        For temp = 0 To UBound(tcTypeArray)
            typeComboBox.Items.Add(tcTypeArray(temp))
        Next
        AddHandler typeComboBox.SelectedIndexChanged, AddressOf typeComboBoxSelectedIndexChanged

        'arm channel combo
        channelLabel = New Label
        configFrame.Controls.Add(channelLabel)
        With (channelLabel)
            .AutoSize = True
            .Text = "Arm Channel"
        End With
        ' Items come from LcChannelArray, so SelectedIndex equals engineData.tcArmChannel;
        ' setupEnables compares that index with LC_CHANNEL_DIGITAL_INPUT_7.
        channelComboBox = New MyComboBox
        configFrame.Controls.Add(channelComboBox)
        With channelComboBox
            .Font = New System.Drawing.Font("Arial", fontSize8, System.Drawing.FontStyle.Regular)
            .Width = 130
            .myFormatFlag = TextFormatFlags.HorizontalCenter
            .Items.Clear()
            For temp = 0 To UBound(LcChannelArray)
                .Items.Add(LcChannelArray(temp))
            Next
            AddHandler .SelectedIndexChanged, AddressOf channelComboSelectedIndexChanged
        End With

        channelInvertCheckBox = New CheckBox
        configFrame.Controls.Add(channelInvertCheckBox)
        With channelInvertCheckBox
            .AutoSize = True
            .Font = New System.Drawing.Font("Arial", fontSize8, System.Drawing.FontStyle.Regular)
            .Text = "Invert"
            AddHandler .CheckedChanged, AddressOf channelInvertCheckBoxCheckedChanged
        End With

        ' Shows the arm threshold in the units of the chosen arm channel; loadData converts it and
        ' channelValueTextLostFocus converts it back.
        channelValueText = New myTextBox
        configFrame.Controls.Add(channelValueText)
        With channelValueText
            .Font = New System.Drawing.Font("Arial", fontSize8, System.Drawing.FontStyle.Regular)
            .Width = 60
            .TextAlign = HorizontalAlignment.Center
            .myMinValue = -30000
            .myMaxValue = 30000
            AddHandler .LostFocus, AddressOf channelValueTextLostFocus
        End With
        channelValueLabel = New Label
        configFrame.Controls.Add(channelValueLabel)
        With (channelValueLabel)
            .AutoSize = True
            .Font = New System.Drawing.Font("Arial", fontSize8, System.Drawing.FontStyle.Regular)
            .Text = "Value"
        End With


        ' Disabled so the live display cannot be selected or edited; the timer-driven values
        ' arrive through updateOutputs.
        dataGrid = New simpleGrid
        Me.Controls.Add(dataGrid)
        With dataGrid
            .RowCount = 14
            .ColumnCount = 2
            .RowHeadersVisible = False
            .ColumnHeadersVisible = False
            .Visible = True
            .ScrollBars = ScrollBars.None
            .Enabled = False
        End With

        ' Height sums each row plus one pixel of grid line: 14 rows times 25 gives 350. Width
        ' gives 200 + 1 + 120 + 1 = 322. With this exact size every cell fits without scroll bars.
        cellHeight = 0
        For i = 0 To dataGrid.RowCount - 1
            dataGrid.Rows(i).Height = 24
            cellHeight = cellHeight + dataGrid.Rows(i).Height + 1
        Next
        dataGrid.Columns(0).Width = 200
        dataGrid.Columns(1).Width = 120
        width = 0
        For i = 0 To dataGrid.ColumnCount - 1
            width = width + dataGrid.Columns(i).Width + 1
        Next
        'assigning it's size helps align all of the cells
        dataGrid.ClearSelection()
        dataGrid.Size = New Point(width, cellHeight)

        ' Every cell gets the same style; setting the selection colours equal to the normal
        ' colours hides any selection highlight.
        For temp = 0 To (dataGrid.ColumnCount - 1)
            For temp2 = 0 To (dataGrid.RowCount - 1)
                'note: when change labels to text boxes, change font
                '      back to default of 10 instead of 8
                dataGrid(temp, temp2).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                dataGrid(temp, temp2).Style.Format = "F0"
                dataGrid(temp, temp2).Style.BackColor = System.Drawing.Color.Blue
                dataGrid(temp, temp2).Style.ForeColor = System.Drawing.Color.White
                dataGrid(temp, temp2).Style.Font = New System.Drawing.Font("Arial", fontSize10, System.Drawing.FontStyle.Regular)
                dataGrid(temp, temp2).Style.SelectionBackColor = dataGrid(temp, temp2).Style.BackColor
                dataGrid(temp, temp2).Style.SelectionForeColor = dataGrid(temp, temp2).Style.ForeColor
            Next
        Next

        ' Order matters: loadData and updateUnits need the Setup controls built above,
        ' setupDesiredTab creates the grids and frame(0) that setupLabels and updateValues use,
        ' and moveWindow needs the final label widths.
        loadData()

        updateUnits()

        setupDesiredTab()

        setupLabels()

        moveWindow()

        updateOutputs()

        setupEnables()

    End Sub

    Public Sub updateOutputs()
        Dim channel As Integer
        Dim value As Single
        Dim i As Integer
        Dim units As String
        Dim type As Byte

        ' systemDistanceType 1 means metric; it drives both the unit suffix here and the labels in
        ' updateUnits.
        If engineData.systemDistanceType = 1 Then
            units = " km/h"
        Else
            units = " mph"
        End If

        ' Live values are shown only when traction control is enabled in engineData; otherwise
        ' every labelled value becomes a placeholder.
        If engineData.tcEnable > 0 Then

            dataGrid(1, DATA_ROW_DRIVEN_1).Value = realTimeData.tcDrivenWheelSpeed(0).ToString("F1") & units
            dataGrid(1, DATA_ROW_DRIVEN_2).Value = realTimeData.tcDrivenWheelSpeed(1).ToString("F1") & units
            dataGrid(1, DATA_ROW_DRIVEN).Value = realTimeData.tcDrivenWheelSpeed(2).ToString("F1") & units
            dataGrid(1, DATA_ROW_NON_DRIVEN_1).Value = realTimeData.tcNonDrivenWheelSpeed(0).ToString("F1") & units
            dataGrid(1, DATA_ROW_NON_DRIVEN_2).Value = realTimeData.tcNonDrivenWheelSpeed(1).ToString("F1") & units
            dataGrid(1, DATA_ROW_NON_DRIVEN).Value = realTimeData.tcNonDrivenWheelSpeed(2).ToString("F1") & units
            ' tcIgnitionComp is in tenths of a degree, so 25 shows as 2.5 deg.
            dataGrid(1, DATA_ROW_IGN_COMP).Value = (compFactors.tcIgnitionComp / 10).ToString("F1") & " deg"
            dataGrid(1, DATA_ROW_IGN_CUT).Value = realTimeData.tcIgnitionCutPercent.ToString("F1") & " %"

            ' The measured and desired rows depend on the control type: rate shows speed per
            ' second, slip shows percent. Any other type leaves those two rows unchanged.
            type = engineData.tcType
            If type = TC_TYPE_RATE Then
                dataGrid(1, DATA_ROW_MEASURED).Value = realTimeData.tcWheelSpeedRateOfChange.ToString("F1") & units & "/sec"
                dataGrid(1, DATA_ROW_DESIRED).Value = realTimeData.tcDesiredValue.ToString("F1") & units & "/sec"
            ElseIf type = TC_TYPE_SLIP Then
                dataGrid(1, DATA_ROW_MEASURED).Value = realTimeData.tcSlipPercent.ToString("F1") & " %"
                dataGrid(1, DATA_ROW_DESIRED).Value = realTimeData.tcDesiredValue.ToString("F1") & " %"
            End If

            ' TC_STATE_ARMED is a bit mask; any nonzero result of the And counts as True.
            If (realTimeData.tcState And TC_STATE_ARMED) Then
                dataGrid(1, DATA_ROW_STATE).Value = "Armed"
            Else
                dataGrid(1, DATA_ROW_STATE).Value = "Not Armed"
            End If
        Else
            dataGrid(1, DATA_ROW_STATE).Value = "Not Enabled"
            ' Starts at row 1 so the Not Enabled state text survives. A row with no label has a
            ' Value of Nothing, which VB treats as equal to an empty string, so those rows stay
            ' blank.
            For i = 1 To dataGrid.RowCount - 1
                If dataGrid(0, i).Value <> "" Then
                    dataGrid(1, i).Value = "--"
                End If
            Next
        End If

        ' Always runs, even when disabled; HighlightGrid then returns at once, and Grid_Paint does
        ' not draw the cross.
        tcLookup()

    End Sub

    Public Sub moveWindow()
        Dim i As Integer

        ' enableCheckBox and dataGrid are positioned in form coordinates; the frames and their
        ' children are positioned relative to their tab or frame.
        enableCheckBox.Location = New Point(10, 10)
        dataGrid.Location = New Point(10, enableCheckBox.Bottom + 10)

        wheelFrame(0).Location = New Point(10, 10)
        wheelFrame(0).Size = New Point(680, 80)
        wheelFrame(1).Location = New Point(10, wheelFrame(0).Bottom + 10)
        wheelFrame(1).Size = New Point(680, 80)

        For i = 0 To UBound(frequencyChannelCombo)
            frequencyChannelCombo(i).Width = 100
            If i < 2 Then
                ' The two rows sit at y = 20 and 45; LabelToTextBoxOffset shifts labels down so
                ' their text lines up with the combo text.
                frequencyChannelLabel(i).Location = New Point(10, 20 + 25 * i + LabelToTextBoxOffset)
                frequencyChannelCombo(i).Location = New Point(75, 20 + 25 * i)

                filterLabel(i).Location = New Point(frequencyChannelCombo(i).Right + 10, 20 + 25 * i + LabelToTextBoxOffset)
                filterCombo(i).Location = New Point(filterLabel(i).Right + 10, 20 + 25 * i)
            Else
                frequencyChannelLabel(i).Location = New Point(10, 20 + 25 * (i - 2) + LabelToTextBoxOffset)
                frequencyChannelCombo(i).Location = New Point(75, 20 + 25 * (i - 2))

                filterLabel(i).Location = New Point(frequencyChannelCombo(i).Right + 10, 20 + 25 * (i - 2) + LabelToTextBoxOffset)
                filterCombo(i).Location = New Point(filterLabel(i).Right + 10, 20 + 25 * (i - 2))
            End If
        Next

        Dim x As Integer = 150
        For i = 0 To UBound(wheelPulsesText)
            ' filterCombo(i).Right serves both frames because every filter combo is at the same x.
            ' The text boxes follow the distance label, so their x depends on that label's
            ' AutoSize width.
            wheelPulsesLabel(i).Location = New Point(filterCombo(i).Right + 10, 20 + LabelToTextBoxOffset)
            wheelDistanceLabel(i).Location = New Point(filterCombo(i).Right + 10, 45 + LabelToTextBoxOffset)
            wheelDistanceText(i).Location = New Point(wheelDistanceLabel(i).Right + 10, 45)
            wheelPulsesText(i).Location = New Point(wheelDistanceLabel(i).Right + 10, 20)
            wheelFactorLabel(i).Location = New Point(wheelDistanceText(i).Right + 10, 20)
            wheelFactorText(i).Location = New Point(wheelFactorLabel(i).Right + 10, 30)
        Next

        configFrame.Location = New Point(10, wheelFrame(1).Bottom + 10)
        configFrame.Size = New Point(wheelFrame(0).Width, 220)

        typeLable.Location = New Point(10, 20)
        typeComboBox.Location = New Point(10, typeLable.Bottom + 10)
        typeComboBox.Width = 280

        channelLabel.Location = New Point(10, typeComboBox.Bottom + 10)
        channelInvertCheckBox.Location = New Point(channelLabel.Right + 10, channelLabel.Top - 1)
        channelComboBox.Location = New Point(10, channelLabel.Bottom + 10)
        channelValueLabel.Location = New Point(10, channelComboBox.Bottom + 10)
        channelValueText.Location = New Point(channelValueLabel.Right + 10, channelValueLabel.Top - LabelToTextBoxOffset)
        ' Parameter labels form a column at x = 310 with boxes at x = 500; each later pair is
        ' placed 10 pixels below the previous label.
        configLabel(0).Location = New Point(310, 20)
        configTextBox(0).Location = New Point(500, configLabel(0).Top - LabelToTextBoxOffset)

        For i = 1 To UBound(configLabel)
            configLabel(i).Location = New Point(configLabel(i - 1).Left, configLabel(i - 1).Bottom + 10)
            configTextBox(i).Location = New Point(configTextBox(i - 1).Left, configLabel(i - 1).Bottom + 10 - LabelToTextBoxOffset)
        Next

        ' The tab control sits to the right of dataGrid, and its width leaves room for a frame as
        ' wide as the wheel frames.
        tcTab.Location = New Point(dataGrid.Right + 10, 10)
        tcTab.Size = New Point(wheelFrame(0).Width + 25, 445)


    End Sub

    Private Sub loadData()
        Dim i, j As Integer
        Dim temp As Single
        Dim format As String = ""
        Dim units As String = ""

        Debug.Print("TC: LoadData")

        'config params
        channelComboBox.SelectedIndex = engineData.tcArmChannel
        If engineData.tcArmInvertFlag > 0 Then
            channelInvertCheckBox.Checked = True
        Else
            channelInvertCheckBox.Checked = False
        End If
        ' format and units are used after this call as the number format for the box and the unit
        ' text for the label, and temp holds the threshold in the channel's display units.
        temp = ecuUnitsToLc(engineData.tcArmChannel, engineData.tcArmValue, format, units)    'or crank pulse width
        channelValueText.Text = temp.ToString(format)
        channelValueLabel.Text = "Value " & units
        ' The label width changes with the unit text, so the box is re-placed to keep it right of
        ' the label.
        channelValueText.Location = New Point(channelValueLabel.Right + 10, _
                                              channelValueLabel.Top - LabelToTextBoxOffset)

        'set up textboxes
        'wheel pulses and distance
        'wheel pulses 
        'wheelDistance
        'factor
        For i = 0 To UBound(wheelPulsesText)
            ' Each box gets its allowed range and display format here, before myValue is assigned.
            With wheelPulsesText(i)
                .myMinValue = 1
                .myMaxValue = 255
                .myFormat = "F0"
                .myValue = engineData.tcPulses(i)
                .TextAlign = HorizontalAlignment.Center
            End With
        Next
        For i = 0 To UBound(wheelDistanceText)
            With wheelDistanceText(i)
                .myMinValue = 1
                .myMaxValue = 30000
                .myFormat = "F1"
                ' tcDistance is stored in ECU units; ecuUnitsToDistance gives the value shown, and
                ' distanceToEcuUnits reverses it on LostFocus.
                .myValue = ecuUnitsToDistance(engineData.tcDistance(i))
                .TextAlign = HorizontalAlignment.Center
            End With
        Next
        For i = 0 To UBound(wheelFactorText)
            With wheelFactorText(i)
                .myMaxValue = 255
                .myMinValue = 0
                .myFormat = "F0"
                .myValue = engineData.tcAverageFactor(i)
                .TextAlign = HorizontalAlignment.Center
            End With
        Next
        With configTextBox(0)
            .myMaxValue = 100
            .myMinValue = 0
            .myFormat = "F0"
            ' Stored in tenths of a degree: 150 displays as 15, and configTextBoxLostFocus
            ' multiplies by 10 again.
            .myValue = engineData.tcMaxIgnitionReduction / 10
            .TextAlign = HorizontalAlignment.Center
        End With
        With configTextBox(1)
            .myMaxValue = 10
            .myMinValue = 0
            .myFormat = "F0"
            .myValue = engineData.tcGainP
            .TextAlign = HorizontalAlignment.Center
        End With
        With configTextBox(2)
            .myMaxValue = 10
            .myMinValue = 0
            .myFormat = "F0"
            .myValue = engineData.tcGainI
            .TextAlign = HorizontalAlignment.Center
        End With
        With configTextBox(3)
            .myMaxValue = 100
            .myMinValue = 0
            .myFormat = "F0"
            .myValue = engineData.tcMaxIgnitionCutPercent
            .TextAlign = HorizontalAlignment.Center
        End With
        With configTextBox(4)
            .myMaxValue = 10
            .myMinValue = 0
            .myFormat = "F0"
            .myValue = engineData.tcCutGainP
            .TextAlign = HorizontalAlignment.Center
        End With
        With configTextBox(5)
            .myMaxValue = 10
            .myMinValue = 0
            .myFormat = "F0"
            .myValue = engineData.tcCutGainI
            .TextAlign = HorizontalAlignment.Center
        End With
        With configTextBox(6)
            .myMaxValue = 100
            .myMinValue = 0
            .myFormat = "F1"
            ' TPS is stored in ECU units; PercentToEcuUnits reverses this in
            ' configTextBoxLostFocus.
            .myValue = EcuUnitsToPercent(engineData.tcMinTps)
            .TextAlign = HorizontalAlignment.Center
        End With

        With configTextBox(7)
            .myMaxValue = 3000
            .myMinValue = 0
            .myFormat = "F1"
            ' Stored in tenths of a speed unit: 354 displays as 35.4.
            .myValue = engineData.tcMinNonDrivenSpeed / 10
            .TextAlign = HorizontalAlignment.Center
        End With

        ' tcFilterType holds each selector's index into filterTypeArray.
        For i = 0 To UBound(filterCombo)
            filterCombo(i).SelectedIndex = engineData.tcFilterType(i)
        Next
    End Sub

    Private Sub updateValues()

        ' These assignments fire typeComboSelectedIndexChanged, which resets an axis only when the
        ' index differs from engineData, so reloading equal values changes nothing.
        typeCombo(0).SelectedIndex = engineData.tcDesiredArray.xType
        typeCombo(1).SelectedIndex = engineData.tcDesiredArray.yType

        typeComboBox.SelectedIndex = engineData.tcType

        If engineData.tcEnable = 0 Then
            enableCheckBox.Checked = False
        Else
            enableCheckBox.Checked = True
        End If

        ' Each selector index is the stored channel value; handlers skip writing because the
        ' values match.
        frequencyChannelCombo(0).SelectedIndex = engineData.tcChannel(0)
        frequencyChannelCombo(1).SelectedIndex = engineData.tcChannel(1)
        frequencyChannelCombo(2).SelectedIndex = engineData.tcChannel(2)
        frequencyChannelCombo(3).SelectedIndex = engineData.tcChannel(3)

        ' Text is set directly through Format with the box's own format, so the stored value is
        ' redisplayed in the same way loadData shows it.
        wheelDistanceText(0).Text = Format(ecuUnitsToDistance(engineData.tcDistance(0)), wheelDistanceText(0).myFormat)
        wheelDistanceText(1).Text = Format(ecuUnitsToDistance(engineData.tcDistance(1)), wheelDistanceText(1).myFormat)
        wheelPulsesText(0).Text = engineData.tcPulses(0).ToString("F0")
        wheelPulsesText(1).Text = engineData.tcPulses(1).ToString("F0")

        wheelFactorText(0).Text = engineData.tcAverageFactor(0).ToString("F0")
        wheelFactorText(1).Text = engineData.tcAverageFactor(1).ToString("F0")

        configTextBox(0).Text = Format(engineData.tcMaxIgnitionReduction / 10, configTextBox(0).myFormat)
        configTextBox(1).Text = Format(engineData.tcGainP, configTextBox(1).myFormat)
        configTextBox(2).Text = Format(engineData.tcGainI, configTextBox(2).myFormat)
        configTextBox(3).Text = Format(engineData.tcMaxIgnitionCutPercent, configTextBox(3).myFormat)
        configTextBox(4).Text = Format(engineData.tcCutGainP, configTextBox(4).myFormat)
        configTextBox(5).Text = Format(engineData.tcCutGainI, configTextBox(5).myFormat)
        configTextBox(6).Text = Format(EcuUnitsToPercent(engineData.tcMinTps), configTextBox(6).myFormat)
        configTextBox(7).Text = Format(engineData.tcMinNonDrivenSpeed / 10, configTextBox(7).myFormat)

        typeComboBox.SelectedIndex = engineData.tcType

        Dim column, row As Integer
        ' Each table cell shows the stored value converted by ecuUnitsToTc, so it reads as speed
        ' for the rate type and as percent otherwise.
        For column = 0 To grid.ColumnCount - 1
            For row = 0 To grid.RowCount - 1
                grid.Item(column, row).Value = ecuUnitsToTc(engineData.tcDesiredArray.array(column, row)).ToString("F1")
            Next
        Next

        ' The loop variable walks xGrid rows: row i shows xArray(i) in the units of xType.
        For column = 0 To xGrid.RowCount - 1
            xGrid.Item(0, column).Value = decodeEcuData(engineData.tcDesiredArray.xArray(column), engineData.tcDesiredArray.xType)
        Next
        ' The loop variable walks yGrid columns: column i shows yArray(i) in the units of yType.
        For row = 0 To yGrid.ColumnCount - 1
            yGrid.Item(row, 0).Value = decodeEcuData(engineData.tcDesiredArray.yArray(row), engineData.tcDesiredArray.yType)
        Next

    End Sub

    Public Sub setupLabels()
        Dim type As Byte

        ' Labels depend on the control type; the minimum non-driven speed box is shown only for
        ' slip control.
        type = engineData.tcType
        If type = TC_TYPE_RATE Then
            If engineData.systemDistanceType = 1 Then
                configLabel(0).Text = "Desired Rate of Change (km/h/sec)"
                frame(0).Text = "Desired Rate of Change (km/h/sec)"
            Else
                configLabel(0).Text = "Desired Rate of Change (mph/sec)"
                frame(0).Text = "Desired Rate of Change (mph/sec)"
            End If

            dataGrid(0, DATA_ROW_DESIRED).Value = "Desired Rate of Change"
            dataGrid(0, DATA_ROW_MEASURED).Value = "Measured Rate of Change"

            'hide textboxes
            configLabel(7).Visible = False
            configTextBox(7).Visible = False
        ElseIf type = TC_TYPE_SLIP Then
            frame(0).Text = "Desired Percent Slip (%)"

            dataGrid(0, DATA_ROW_DESIRED).Value = "Desired Percent Slip"
            dataGrid(0, DATA_ROW_MEASURED).Value = "Measured Percent Slip"

            'shows textboxes
            configLabel(7).Visible = True
            configTextBox(7).Visible = True
        Else
            ' Reached only when tcType is neither rate nor slip.
            MsgBox("frmTractionControl: error")
        End If

        configLabel(0).Text = "Max Ignition Compensation (deg)"
        configLabel(1).Text = "Gain P - Ignition Compensation"
        configLabel(2).Text = "Gain I - Ignition Compensation"

        configLabel(3).Text = "Max Ignition Cut Percent (%)"
        configLabel(4).Text = "Gain P - Ignition Cut"
        configLabel(5).Text = "Gain I - Ignition Cut"

        configLabel(6).Text = "Min TPS (%)"

        dataGrid(0, DATA_ROW_STATE).Value = "State"
        dataGrid(0, DATA_ROW_IGN_COMP).Value = "Ignition Compensation"
        dataGrid(0, DATA_ROW_IGN_CUT).Value = "Ignition Cut Percent"

        ' Reapplies the unit-dependent labels, including configLabel(7), after the type-specific
        ' ones.
        updateUnits()
    End Sub

    Public Sub setupEnables()
        Dim type As Byte
        Dim frame1Enable As Boolean = True
        Dim frame2Enable As Boolean = True
        Dim value As Boolean

        ' For the rate type only the driven frame is active; for slip both frames are; any other
        ' type leaves both at their default of True.
        type = engineData.tcType
        If type = TC_TYPE_RATE Then
            frame1Enable = True
            frame2Enable = False
        ElseIf type = TC_TYPE_SLIP Then
            frame1Enable = True
            frame2Enable = True
        End If

        ' Assigning Checked fires enableCheckBoxCheckedChanged only if the state actually changes,
        ' and that handler calls back here; the second pass assigns the same state, so the
        ' recursion stops after one step.
        If engineData.tcEnable > 0 Then
            value = True
            enableCheckBox.Checked = True
        Else
            value = False
            enableCheckBox.Checked = False
        End If

        enableCheckBox.Enabled = frame1Enable
        wheelFrame(0).Enabled = frame1Enable
        wheelFrame(1).Enabled = frame2Enable
        configFrame.Enabled = frame1Enable

        ' Recolours the set-point grids to show the enabled or disabled state.
        setupGridEnables()


        'setup arm channel enables
        If engineData.tcArmChannel > LC_CHANNEL_DIGITAL_INPUT_7 Then
            frame1Enable = True
        Else
            frame1Enable = False
        End If
        channelValueText.Visible = frame1Enable
        channelValueLabel.Visible = frame1Enable

    End Sub

    Private Sub frequencyChannelComboSelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim channel As Integer
        Dim value As Byte
        ' Tag is the selector's index, which picks the tcChannel entry to compare and update.
        channel = CType(sender, myComboBox).Tag
        value = frequencyChannelCombo(channel).SelectedIndex
        If Not setupFlag Then
            ' Writing only on change keeps reloads and repeated selections from sending traffic to
            ' the ECU.
            If engineData.tcChannel(channel) <> value Then
                engineData.tcChannel(channel) = value
                frmEthernet.WriteTractionControl()
            End If
        End If
    End Sub
    Private Sub filterComboSelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim filterIndex As Integer
        Dim value As Byte
        ' Tag picks the tcFilterType entry; the selected index is stored as the filter type.
        filterIndex = CType(sender, myComboBox).Tag
        value = filterCombo(filterIndex).SelectedIndex
        If Not setupFlag Then
            If engineData.tcFilterType(filterIndex) <> value Then
                engineData.tcFilterType(filterIndex) = value
                frmEthernet.WriteTractionControl()
            End If
        End If
    End Sub

    Private Sub typeComboBoxSelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Not setupFlag Then
            ' A type change affects labels, which frames are enabled and how the table values are
            ' interpreted (see tcToEcuUnits), so labels and enables are refreshed before the
            ' write.
            If engineData.tcType <> typeComboBox.SelectedIndex Then
                engineData.tcType = typeComboBox.SelectedIndex
                setupLabels()
                setupEnables()
                frmEthernet.WriteTractionControl()
            End If
        End If
    End Sub
    Private Sub enableCheckBoxCheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim value As Byte

        ' Writes only after setup, but the enable states below are refreshed in every case.
        If Not setupFlag Then
            If enableCheckBox.Checked Then
                value = 1
            Else
                value = 0
            End If
            If engineData.tcEnable <> value Then
                engineData.tcEnable = value
                frmEthernet.WriteTractionControl()
            End If
        End If

        setupEnables()

        ' The setup form's ignition controls depend on the traction enable, so they are refreshed
        ' when that form is open.
        If frmSetup.Visible Then
            frmSetup.setupIgnitionEnables()
        End If

    End Sub

    Private Sub wheelDistanceTextLostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim index As Integer
        Dim value As UInt16

        index = CType(sender, MyTextBox).Tag
        ' Converted before the setupFlag check; during setup the value is computed but not stored.
        value = distanceToEcuUnits(wheelDistanceText(index).myValue)
        If Not setupFlag Then
            If engineData.tcDistance(index) <> value Then
                engineData.tcDistance(index) = value
                frmEthernet.WriteTractionControl()
            End If
        End If
    End Sub

    Private Sub wheelFactorTextLostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim index As Integer
        Dim value As Byte

        index = CType(sender, MyTextBox).Tag
        ' myMaxValue of 255 keeps the value within Byte range before the conversion.
        value = CType(wheelFactorText(index).myValue, Byte)
        If Not setupFlag Then
            If engineData.tcAverageFactor(index) <> value Then
                engineData.tcAverageFactor(index) = value
                frmEthernet.WriteTractionControl()
            End If
        End If
    End Sub

    Private Sub wheelPulsesTextLostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim index As Integer
        Dim value As Byte
        Dim size As Byte

        index = CType(sender, MyTextBox).Tag

        ' The 1 to 255 range set in loadData keeps the value within Byte range.
        value = CType(wheelPulsesText(index).myValue, Byte)
        If Not setupFlag Then
            If engineData.tcPulses(index) <> value Then
                engineData.tcPulses(index) = value
                frmEthernet.WriteTractionControl()
            End If
        End If
    End Sub

    Private Sub configTextBoxLostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim index As Integer
        Dim size As Byte
        Dim filterType As Byte
        Dim value As Short
        Dim value2 As Single

        ' Tag picks the parameter; each branch scales the display value back to its stored form
        ' before comparing.
        index = CType(sender, MyTextBox).Tag
        If Not setupFlag Then
            If index = 0 Then
                ' Degrees are stored in tenths: 12.5 becomes 125. CType rounds to the nearest
                ' Short.
                value = CType(configTextBox(index).myValue * 10, Short)
                If engineData.tcMaxIgnitionReduction <> value Then
                    engineData.tcMaxIgnitionReduction = value
                    frmEthernet.WriteTractionControl()
                End If
            ElseIf index = 1 Then
                value = CType(configTextBox(index).myValue, Short)
                If engineData.tcGainP <> value Then
                    engineData.tcGainP = value
                    frmEthernet.WriteTractionControl()
                End If
            ElseIf index = 2 Then
                value = CType(configTextBox(index).myValue, Short)
                If engineData.tcGainI <> value Then
                    engineData.tcGainI = value
                    frmEthernet.WriteTractionControl()
                End If
            ElseIf index = 3 Then
                value = CType(configTextBox(index).myValue, Short)
                If engineData.tcMaxIgnitionCutPercent <> value Then
                    engineData.tcMaxIgnitionCutPercent = value
                    frmEthernet.WriteTractionControl()
                End If
            ElseIf index = 4 Then
                value = CType(configTextBox(index).myValue, Short)
                If engineData.tcCutGainP <> value Then
                    engineData.tcCutGainP = value
                    frmEthernet.WriteTractionControl()
                End If
            ElseIf index = 5 Then
                value = CType(configTextBox(index).myValue, Short)
                If engineData.tcCutGainI <> value Then
                    engineData.tcCutGainI = value
                    frmEthernet.WriteTractionControl()
                End If
            ElseIf index = 6 Then
                value2 = configTextBox(index).myValue
                ' Entered as percent and stored in ECU units through PercentToEcuUnits.
                value = PercentToEcuUnits(value2)
                If engineData.tcMinTps <> value Then
                    engineData.tcMinTps = value
                    frmEthernet.WriteTractionControl()
                End If
            ElseIf index = 7 Then
                value2 = configTextBox(index).myValue
                ' Stored in tenths: 35.4 becomes 354.
                value = CType(value2 * 10, Short)
                If engineData.tcMinNonDrivenSpeed <> value Then
                    engineData.tcMinNonDrivenSpeed = value
                    frmEthernet.WriteTractionControl()
                End If
            Else
                MsgBox("configTextBox")
            End If

            ' Redisplays every box from engineData, so the edited box shows the value as stored,
            ' with its rounding and scaling applied.
            updateValues()
        End If
    End Sub
#Region "tcTab"

    Private Sub tcTab_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tcTab.Click
        ' Changing tabs clears every set-point selection so no stale highlight remains when the
        ' Set Point tab is shown again.
        xGrid.ClearSelection()
        yGrid.ClearSelection()
        grid.ClearSelection()
    End Sub

    Private Sub tcTab_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles tcTab.DrawItem
        'control to create tab heading
        'http://www.codeproject.com/Tips/469916/Bold-Text-in-Selected-Tabs-of-TabControl
        Dim sf As New StringFormat()
        Dim ts As TabControl = CType(sender, TabControl)
        sf.Alignment = StringAlignment.Center
        sf.LineAlignment = StringAlignment.Center
        ' The caption is drawn centred in the tab's bounds, in bold when the tab is selected and
        ' in regular weight otherwise.
        Dim str As String = ts.TabPages(e.Index).Text

        Dim rs_f As New Rectangle(e.Bounds.Left, e.Bounds.Top, e.Bounds.Width, e.Bounds.Height)
        If e.State = DrawItemState.Selected Then
            Dim myfocused_font2 = New Font(ts.Font, FontStyle.Bold)
            e.Graphics.DrawString(str, myfocused_font2, Brushes.Black, rs_f, sf)
            ' Each temporary Font and the StringFormat are disposed after drawing, since this runs
            ' on every repaint of the tab strip.
            myfocused_font2.Dispose()
        Else
            Dim myfont2 = New Font(ts.Font, FontStyle.Regular)
            e.Graphics.DrawString(str, myfont2, Brushes.Black, rs_f, sf)
            myfont2.Dispose()
        End If
        sf.Dispose()
    End Sub

#End Region

    Private Sub setupDesiredTab()
        Dim row, column, rowIndex, temp, j As Integer
        Dim cellHeight As Single
        Dim height, width As Single
        Dim loop2 As Integer
        Me.SuspendLayout()

        frame(0) = New MyFrameBox
        desiredTab.Controls.Add(frame(0))
        ' Initial caption only; setupLabels later replaces it with a unit-specific text for the
        ' rate type.
        If engineData.tcType = TC_TYPE_RATE Then
            frame(0).Text = "Desired Rate of Change (ft/sec/sec)"
        ElseIf engineData.tcType = TC_TYPE_SLIP Then
            frame(0).Text = "Desired Percent Slip (%)"
        End If
        frame(1) = New MyFrameBox
        desiredTab.Controls.Add(frame(1))
        frame(1).Text = "y Axis"
        frame(2) = New MyFrameBox
        desiredTab.Controls.Add(frame(2))
        frame(2).Text = "x Axis"

        'setup myOtherDataGrid for the set point table
        grid = New myOtherDataGridView
        frame(0).Controls.Add(grid)
        With grid
            .RowCount = 8
            .ColumnCount = 8
            .RowHeadersVisible = False
            .ColumnHeadersVisible = False
            .ClearSelection()
        End With

        ' The default row height sets the grid height. Eight columns of 50 plus 8 pixels of border
        ' give a width of 408.
        cellHeight = grid.Rows(0).Height
        width = 50
        grid.Size = New Point(width * 8 + 8, cellHeight * 8 + 8)

        For column = 0 To grid.ColumnCount - 1
            grid.Columns(column).Width = width
            For row = 0 To grid.RowCount - 1
                grid(column, row).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                grid(column, row).Style.Format = "F0"
            Next
        Next

        'setup x label grid
        xGrid = New myOtherDataGridView
        frame(1).Controls.Add(xGrid)
        With xGrid
            .RowCount = 8
            .ColumnCount = 1
            .RowHeadersVisible = False
            .ColumnHeadersVisible = False
            .ScrollBars = ScrollBars.None
            .ClearSelection()
        End With

        cellHeight = xGrid.Rows(0).Height
        width = 105
        ' Single column sized to 105 for now; it is widened to fit frame(1) once that frame's size
        ' is known.
        xGrid.Size = New Point(width + 5, cellHeight * 8 + 8)

        For column = 0 To xGrid.ColumnCount - 1
            xGrid.Columns(column).Width = width
            For row = 0 To xGrid.RowCount - 1
                xGrid(column, row).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                xGrid(column, row).Style.Format = "F0"
            Next
        Next

        'setup y label grid
        yGrid = New myOtherDataGridView
        frame(2).Controls.Add(yGrid)
        With yGrid
            .RowCount = 1
            .ColumnCount = 8
            .RowHeadersVisible = False
            .ColumnHeadersVisible = False
            .ScrollBars = ScrollBars.None
            .ClearSelection()
        End With

        cellHeight = xGrid.Rows(0).Height
        width = 50
        yGrid.Size = New Point(width * 8 + 8, cellHeight + 8)

        For column = 0 To yGrid.ColumnCount - 1
            yGrid.Columns(column).Width = width
            For row = 0 To yGrid.RowCount - 1
                yGrid(column, row).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                yGrid(column, row).Style.Format = "F0"
            Next
        Next

        'now position all of the windows
        grid.Location = New Point(10, 45)

        xGrid.Location = New Point(10, 45)

        yGrid.Location = New Point(10, 20)

        ' frame(1) is on the left, frame(0) with the table to its right at the same height,
        ' frame(2) under the table with the same width, and the Auto Fill frame under frame(1).
        frame(1).Location = New Point(10, 10)
        frame(0).Size = New Point(grid.Width + 25, grid.Bottom + 10)
        frame(1).Size = New Point(200, frame(0).Height)
        frame(0).Location = New Point(frame(1).Right + 10, 10)
        ' 20 pixels narrower than the 200-pixel frame, with the column 5 pixels narrower again to
        ' leave room for the border.
        xGrid.Width = frame(1).Width - 20
        xGrid.Columns(0).Width = xGrid.Width - 5

        frame(2).Location = New Point(frame(0).Left, frame(0).Bottom + 10)
        frame(2).Size = New Point(frame(0).Width, cellHeight + 70)

        ' Both combos list tcDesiredTypeArray, so SelectedIndex equals the stored axis type; Tag
        ' identifies the axis, though the shared handler checks both axes.
        For j = 0 To 1
            typeCombo(j) = New MyComboBox
            typeCombo(j).Items.Clear()
            typeCombo(j).myFormatFlag = TextFormatFlags.HorizontalCenter
            typeCombo(j).Tag = j
            For loop2 = 0 To UBound(tcDesiredTypeArray)
                typeCombo(j).Items.Add(tcDesiredTypeArray(loop2))
            Next
        Next
        typeCombo(0).Width = frame(1).Width - 20
        typeCombo(1).Width = typeCombo(0).Width
        AddHandler typeCombo(0).SelectedIndexChanged, AddressOf typeComboSelectedIndexChanged
        AddHandler typeCombo(1).SelectedIndexChanged, AddressOf typeComboSelectedIndexChanged

        frame(1).Controls.Add(typeCombo(0))
        typeCombo(0).Location = New Point(10, 20)
        frame(2).Controls.Add(typeCombo(1))
        ' Centred horizontally in frame(2): (frame width - combo width) / 2, placed 10 pixels
        ' under yGrid.
        typeCombo(1).Location = New Point(frame(2).Width / 2 - typeCombo(1).Width / 2, _
                                          yGrid.Top + yGrid.Height + 10)

        ' Focus handlers record which grid Smooth should act on and clear the other grids'
        ' selections.
        AddHandler grid.GotFocus, AddressOf gridGotFocus
        AddHandler xGrid.GotFocus, AddressOf xgridGotFocus
        AddHandler yGrid.GotFocus, AddressOf ygridGotFocus

        afFrame = New myFrameBox
        desiredTab.Controls.Add(afFrame)
        afFrame.Text = "Auto Fill"
        afFrame.Location = New Point(frame(1).Left, frame(1).Bottom + 10)
        afFrame.Size = New Point(frame(1).Width, frame(2).Height)

        For j = 0 To 1
            afButton(j) = New Button
            afFrame.Controls.Add(afButton(j))
            afButton(j).AutoSize = True
            afButton(j).Font = New System.Drawing.Font("Arial", fontSize8, System.Drawing.FontStyle.Regular)
            afButton(j).Tag = j
            AddHandler afButton(j).Click, AddressOf afbuttonClick

            afText(j) = New myTextBox
            afFrame.Controls.Add(afText(j))
            afText(j).Font = New System.Drawing.Font("Arial", fontSize8, System.Drawing.FontStyle.Regular)
            afText(j).TextAlign = HorizontalAlignment.Center
            afText(j).myMaxValue = 30000
            afText(j).myMinValue = -30000

            afLabel(j) = New Label
            afFrame.Controls.Add(afLabel(j))
            afLabel(j).AutoSize = True
            afLabel(j).Font = New System.Drawing.Font("Arial", fontSize8, System.Drawing.FontStyle.Regular)
        Next
        afLabel(0).Text = "Max"
        afLabel(1).Text = "Min"
        afButton(0).Text = "y Axis"
        afButton(1).Text = "x Axis"
        afButton(0).Width = 40
        afButton(1).Width = 40
        afText(0).Width = 65
        afText(1).Width = 65
        ' Defaults of 100.0 and 0.0 let either axis be filled with one click.
        afText(0).Text = "100.0"
        afText(1).Text = "0.0"
        afLabel(0).Location = New Point(10, 15)
        afLabel(1).Location = New Point(10, 40)
        afButton(0).Location = New Point(10, 60)
        afButton(1).Location = New Point(afButton(0).Right + 10, 60)
        afText(0).Location = New Point(60, 15 - LabelToTextBoxOffset)
        afText(1).Location = New Point(60, 40 - LabelToTextBoxOffset)


        ' Runs with setupFlag True during the first build, so filling the type combos does not
        ' reset any axis.
        updateValues()

        ' Colours the new grids for the current enable state before they are shown.
        setupGridEnables()

        xGrid.ClearSelection()
        yGrid.ClearSelection()
        grid.ClearSelection()

        yGrid.Visible = True
        xGrid.Visible = True
        grid.Visible = True

        Me.ResumeLayout()

    End Sub

    ''' <summary>
    ''' Converts one stored axis value to display text for the axis type. Wheel speeds are stored in
    ''' tenths, so 254 shows as 25.4; an unknown type gives TBD.
    ''' </summary>
    Private Function decodeEcuData(ByVal data As Int16, ByVal dataType As Byte) As String
        Dim temp As String = ""

        If dataType = TC_DESIRED_TYPE_RPM Then
            temp = data.ToString("F0")
        ElseIf dataType = TC_DESIRED_TYPE_DRIVEN_WHEEL Then
            temp = CType(data / 10, Double).ToString("F1")
        ElseIf dataType = TC_DESIRED_TYPE_NON_DRIVEN_WHEEL Then
            temp = CType(data / 10, Double).ToString("F1")
        ElseIf dataType = TC_DESIRED_TYPE_TPS Then
            temp = EcuUnitsToPercent(data).ToString("F1")
        ElseIf dataType = TC_DESIRED_TYPE_MAP Then
            temp = EcuUnitsToPressure(data).ToString("F1")
        ElseIf (dataType >= TC_DESIRED_TYPE_ANALOG_1 AndAlso dataType <= TC_DESIRED_TYPE_ANALOG_7) Then
            temp = EcuUnitsToVolts(data).ToString("F2")
        ElseIf dataType = TC_DESIRED_TYPE_ANALOG_8 Then
            temp = EcuUnitsToVolts(data).ToString("F2")
        Else
            temp = "TBD"
        End If

        Return temp
    End Function

    Private Sub setupGridEnables()
        Dim i, j As Integer
        Dim color As System.Drawing.Color

        ' Aquamarine marks editable-looking cells when enabled and DISABLE_COLOR marks them when
        ' disabled; only the colour changes, and the grids stay editable.
        If engineData.tcEnable > 0 Then
            color = System.Drawing.Color.Aquamarine
        Else
            color = DISABLE_COLOR
        End If

        For i = 0 To grid.ColumnCount - 1
            For j = 0 To grid.RowCount - 1
                grid(i, j).Style.BackColor = color
            Next
        Next

        For i = 0 To xGrid.ColumnCount - 1
            For j = 0 To xGrid.RowCount - 1
                xGrid(i, j).Style.BackColor = color
            Next
        Next

        For i = 0 To yGrid.ColumnCount - 1
            For j = 0 To yGrid.RowCount - 1
                yGrid(i, j).Style.BackColor = color
            Next
        Next

    End Sub

    Private Sub gridGotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Each focus handler clears the other two grids' selections so only one grid holds a
        ' selection when Smooth runs.
        xGrid.ClearSelection()
        yGrid.ClearSelection()
        gridWithFocus = MAIN_GRID
    End Sub
    Private Sub xgridGotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        grid.ClearSelection()
        yGrid.ClearSelection()
        gridWithFocus = X_GRID
    End Sub
    Private Sub ygridGotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        xGrid.ClearSelection()
        grid.ClearSelection()
        gridWithFocus = Y_GRID
    End Sub

    Private Sub setupDefaultAxis(ByVal myType As Byte, ByVal myAxis As Byte)
        Dim i As Integer
        Dim array(8) As Short
        Dim max As Single
        Dim size As Byte

        ' Fills eight defaults (indices 0 to 7) spread evenly for the type. RPM gives 0 to 7000 in
        ' steps of 1000; wheel speeds give raw 0 to 70, shown as 0.0 to 7.0; TPS gives 0 to 100
        ' percent in steps of 100/7.
        size = 7
        For i = 0 To size
            Select Case myType
                Case TC_DESIRED_TYPE_RPM
                    array(i) = CType(1000 * i, Int16)
                Case TC_DESIRED_TYPE_DRIVEN_WHEEL, TC_DESIRED_TYPE_NON_DRIVEN_WHEEL
                    array(i) = CType(i * 10, Int16)
                Case TC_DESIRED_TYPE_TPS
                    array(i) = PercentToEcuUnits(100 / size * i)
                Case TC_DESIRED_TYPE_MAP
                    ' systemPressureType 0 gives 0 to 14.7 psi; any other value gives 0 to 101
                    ' kPa.
                    If engineData.systemPressureType = 0 Then
                        array(i) = PressureToEcuUnits(14.7 / size * i)  '0 to 14.7 psi
                    Else
                        array(i) = PressureToEcuUnits(101 / size * i)   'kPa
                    End If
                Case TC_DESIRED_TYPE_ANALOG_1 To TC_DESIRED_TYPE_ANALOG_7  'e.g. pwm
                    array(i) = VoltsToEcuUnits(i / size * 5, 5)          'volts size

                Case TC_DESIRED_TYPE_ANALOG_8                       'WBO2
                    array(i) = VoltsToEcuUnits(i / size * 22, 22)          'volts size
                Case Else
                    array(i) = (10 * i)
            End Select
        Next

        ' The x axis is stored in descending order, so xArray(0) receives the largest value; the y
        ' axis is stored ascending.
        For i = 0 To size

            If myAxis = 0 Then
                engineData.tcDesiredArray.xArray(i) = array(size - i)
            Else
                engineData.tcDesiredArray.yArray(i) = array(i)
            End If
        Next

    End Sub

    Private Sub typeComboSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        ' Both combos share this handler, so both axes are compared with engineData; changing an
        ' axis type replaces that axis with the type's defaults and leaves the table values
        ' unchanged.
        If Not setupFlag Then
            If engineData.tcDesiredArray.xType <> typeCombo(0).SelectedIndex Then
                engineData.tcDesiredArray.xType = typeCombo(0).SelectedIndex
                setupDefaultAxis(engineData.tcDesiredArray.xType, 0)
                updateValues()
                frmEthernet.WriteTractionControl()
            End If

            If engineData.tcDesiredArray.yType <> typeCombo(1).SelectedIndex Then
                engineData.tcDesiredArray.yType = typeCombo(1).SelectedIndex
                setupDefaultAxis(engineData.tcDesiredArray.yType, 1)
                updateValues()
                frmEthernet.WriteTractionControl()
            End If

        End If

    End Sub
    Private Sub Grid_CellBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles grid.CellBeginEdit
        ' White marks the cell being edited. The selection rectangle is captured now because the
        ' end-edit handler applies the typed value across it.
        grid(e.ColumnIndex, e.RowIndex).Style.BackColor = System.Drawing.Color.White
        FindMaxMinSelectedRegion()
    End Sub

    Private Sub Grid_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grid.CellEndEdit
        Dim column, row As Integer
        Dim color As System.Drawing.Color
        Dim value As Single
        Dim tmp As Single
        Dim ret As Boolean
        Dim low As Integer
        Dim high As Integer

        ' Restores the enabled or disabled colour that the begin-edit handler replaced with white.
        If engineData.tcEnable > 0 Then
            color = System.Drawing.Color.Aquamarine
        Else
            color = DISABLE_COLOR
        End If
        grid(e.ColumnIndex, e.RowIndex).Style.BackColor = color

        ' Escape cancels the edit; nothing is stored or sent.
        If grid.myEscKeyPressedFlag = False Then

            ' Converting the cell text can throw on non-numeric input; the stored value is then
            ' used, so the cells are rewritten with what they already held.
            Try
                value = grid(e.ColumnIndex, e.RowIndex).Value
            Catch
                value = ecuUnitsToTc(engineData.tcDesiredArray.array(e.ColumnIndex, e.RowIndex))
            End Try

            ' The value goes to every cell in the bounding rectangle of the selection: selecting
            ' (1,1) and (3,2) updates columns 1 to 3 of rows 1 and 2, including unselected cells
            ' inside it.
            For row = selectedRowMin To selectedRowMax
                For column = selectedColMin To selectedColMax
                    tmp = adjustTcArray(value, column, row)
                    ' Shows the value as stored after clamping and conversion, not the raw text
                    ' typed.
                    grid(column, row).Value = CType(ecuUnitsToTc(tmp), Single).ToString("F1")
                Next
            Next

            ret = frmEthernet.WriteTractionControl()
        End If

    End Sub

    Private Function adjustTcArray(ByVal value As Single, ByVal col As Integer, ByVal row As Integer) As Int16
        Dim output As Short

        ' Clamps to 0 to 3000 in display units before conversion: -5 becomes 0 and 4000 becomes
        ' 3000. The stored Short is also returned so callers can redisplay it.
        If value > 3000 Then
            value = 3000
        End If
        If value < 0 Then
            value = 0
        End If

        output = tcToEcuUnits(value)
        engineData.tcDesiredArray.array(col, row) = output
        Return output

    End Function

    Private Sub FindMaxMinSelectedRegion()
        'scan the selection region to find min, max row and column
        Dim i, cellCount, col, row As Integer

        ' Bounding rectangle of all selected cells. With nothing selected the previous bounds are
        ' left as they were.
        cellCount = grid.GetCellCount(DataGridViewElementStates.Selected)
        If cellCount <> 0 Then
            selectedRowMax = grid.SelectedCells(0).RowIndex
            selectedRowMin = grid.SelectedCells(0).RowIndex
            selectedColMax = grid.SelectedCells(0).ColumnIndex
            selectedColMin = grid.SelectedCells(0).ColumnIndex
            If cellCount >= 2 Then
                For i = 1 To (cellCount - 1)
                    row = grid.SelectedCells(i).RowIndex
                    col = grid.SelectedCells(i).ColumnIndex
                    If selectedRowMax < row Then selectedRowMax = row
                    If selectedRowMin > row Then selectedRowMin = row
                    If selectedColMax < col Then selectedColMax = col
                    If selectedColMin > col Then selectedColMin = col
                Next
            End If
        End If
    End Sub

    Private Sub FindMaxMinSelectedRegionX()
        'scan the selection region to find min, max row and column
        Dim i, cellCount, col, row As Integer

        ' The x-axis grid has a single column, so only the row bounds are tracked.
        cellCount = xGrid.GetCellCount(DataGridViewElementStates.Selected)
        If cellCount <> 0 Then
            selectedRowMax = xGrid.SelectedCells(0).RowIndex
            selectedRowMin = xGrid.SelectedCells(0).RowIndex
            If cellCount >= 2 Then
                For i = 1 To (cellCount - 1)
                    row = xGrid.SelectedCells(i).RowIndex
                    If selectedRowMax < row Then selectedRowMax = row
                    If selectedRowMin > row Then selectedRowMin = row
                Next
            End If
        End If
    End Sub

    Private Sub menuSmooth_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuSmooth.Click
        ' The menu entry runs the same smoothing as any other call to Smooth.
        Smooth()
    End Sub
    Public Sub Smooth()
        Dim i, row As Byte
        Dim col As Integer
        Dim ret As Boolean
        Dim getSet As Byte
        Dim startCol, startRow, stopCol, stopRow As Byte
        Dim temp As Int16
        Dim value As Single
        Dim increment As Single
        Dim range As Integer
        Dim channel As Byte
        Dim tmp, gridOffset As Byte
        Dim minValue, maxValue As Single
        Dim size, index As Byte
        Dim value1, value2 As Single
        Dim count As Byte

        ' Smooths whichever grid last had focus, using the selection rectangle from that grid.
        Select Case gridWithFocus
            Case NO_GRID
                MsgBox("No grid")
            Case MAIN_GRID
                FindMaxMinSelectedRegion()
                ' One selected row is interpolated along its columns; one selected column along
                ' its rows. A single cell has a range of zero in both directions and is left
                ' unchanged.
                If selectedRowMax = selectedRowMin Then
                    'only one row selected
                    SmoothRow(selectedRowMax, selectedColMin, selectedColMax)
                ElseIf selectedColMax = selectedColMin Then
                    'only one column selected
                    SmoothCol(selectedColMax, selectedRowMin, selectedRowMax)
                Else
                    ' For a rectangle, the top and bottom rows are interpolated first. SmoothCol
                    ' reads the grid cells rather than engineData, so updateValues must refresh
                    ' the grid before each column is interpolated between the new top and bottom
                    ' values.
                    SmoothRow(selectedRowMin, selectedColMin, selectedColMax)
                    SmoothRow(selectedRowMax, selectedColMin, selectedColMax)
                    updateValues()
                    ' Columns are interpolated only when at least one row lies between the top and
                    ' bottom rows.
                    If (selectedRowMin + 1) < selectedRowMax Then
                        For col = selectedColMin To selectedColMax
                            SmoothCol(col, selectedRowMin, selectedRowMax)
                        Next
                    End If
                End If
                ' One write after all adjustments sends the whole smoothed region, and
                ' updateValues shows the stored results.
                ret = frmEthernet.WriteTractionControl()
                updateValues()

            Case X_GRID
                FindMaxMinSelectedRegionX()
                ' Axis smoothing passes overRideCheck so the ordering check does not reject points
                ' while their neighbours are still being rewritten.
                SmoothX(selectedRowMin, selectedRowMax)
                ret = frmEthernet.WriteTractionControl()
                updateValues()

            Case Y_GRID
                FindMaxMinSelectedRegionY()
                SmoothY(selectedColMin, selectedColMax)
                ret = frmEthernet.WriteTractionControl()
                updateValues()

            Case Else
                MsgBox("Unknown ")
        End Select


    End Sub

    Private Sub SmoothCol(ByVal col As Integer, ByVal rowMin As Integer, ByVal rowMax As Integer)
        Dim i As Integer
        Dim tmp As Single
        Dim slope As Single
        Dim v1, v2 As Single
        Dim range As Integer

        ' Linear interpolation between the displayed end values of the column: 10 at rowMin and 40
        ' three rows later give a slope of 10 and values 10, 20, 30, 40. Results go to engineData
        ' only; the caller refreshes the grid.
        range = rowMax - rowMin
        If range <> 0 Then
            v1 = CType(grid(col, rowMax).Value, Single)
            v2 = CType(grid(col, rowMin).Value, Single)
            slope = (v1 - v2) / range
            For i = rowMin To rowMax
                tmp = v2 + slope * (i - rowMin)
                adjustTcArray(tmp, col, i)
            Next
        End If
    End Sub

    Private Sub SmoothRow(ByVal row As Integer, ByVal colMin As Integer, ByVal colMax As Integer)
        Dim i As Integer
        Dim tmp As Single
        Dim slope As Single
        Dim v1, v2 As Single
        Dim range As Integer

        ' Same interpolation along a row, reading the end cells' text as numbers.
        range = colMax - colMin
        If range <> 0 Then
            v1 = grid(colMax, row).Value
            v2 = grid(colMin, row).Value
            slope = (v1 - v2) / range
            For i = colMin To colMax
                tmp = v2 + slope * (i - colMin)
                adjustTcArray(tmp, i, row)
            Next
        End If
    End Sub

    Private Sub SmoothX(ByVal rowMin As Integer, ByVal rowMax As Integer)
        Dim i As Integer
        Dim tmp As Single
        Dim slope As Single
        Dim v1, v2 As Single
        Dim range As Integer

        ' Interpolates xGrid rows between the displayed end values in display units;
        ' adjusttcXYArray clamps and converts each point.
        range = rowMax - rowMin
        If range <> 0 Then
            v1 = CType(xGrid(0, rowMax).Value, Single)
            v2 = CType(xGrid(0, rowMin).Value, Single)
            slope = (v1 - v2) / range
            For i = rowMin To rowMax
                tmp = v2 + slope * (i - rowMin)
                adjusttcXYArray(tmp, i, True, True)
            Next
        End If
    End Sub

    Private Sub SmoothY(ByVal colMin As Integer, ByVal colMax As Integer)
        Dim i As Integer
        Dim tmp As Single
        Dim slope As Single
        Dim v1, v2 As Single
        Dim range As Integer

        ' Interpolates yGrid columns in the same way.
        range = colMax - colMin
        If range <> 0 Then
            v1 = CType(yGrid(colMax, 0).Value, Single)
            v2 = CType(yGrid(colMin, 0).Value, Single)
            slope = (v1 - v2) / range
            For i = colMin To colMax
                tmp = v2 + slope * (i - colMin)
                adjusttcXYArray(tmp, i, False, True)
            Next
        End If
    End Sub
    Private Sub adjusttcXYArray(ByVal value As Single, ByVal index As Integer, ByVal flag As Boolean, Optional ByVal overRideCheck As Boolean = False)
        Dim type As Byte
        Dim value2 As Int16
        Dim monotonicFlag As Boolean
        Dim arraySize As Byte

        Debug.Print("AdjustXY")

        ' flag True selects xArray and its xType; False selects yArray and yType.
        If flag Then
            type = engineData.tcDesiredArray.xType
        Else
            type = engineData.tcDesiredArray.yType
        End If

        ' Each branch clamps value to the type's display range and converts it to ECU units: RPM 0
        ' to 30000 raw, wheel speeds 0 to 3000 stored in tenths, analog 0 to 5 V or 0 to 22 V, MAP
        ' 0 to 200.
        If type = TC_DESIRED_TYPE_TPS Then
            If value > 100 Then
                value = 100
            End If
            If value < 0 Then
                value = 0
            End If
            value2 = PercentToEcuUnits(value)
        ElseIf type = TC_DESIRED_TYPE_RPM Then
            If value > 30000 Then
                value = 30000
            End If
            If value < 0 Then
                value = 0
            End If
            value2 = value
        ElseIf type = TC_DESIRED_TYPE_NON_DRIVEN_WHEEL Then
            If value > 3000 Then
                value = 3000
            End If
            If value < 0 Then
                value = 0
            End If
            value2 = CType(value * 10, Short)
        ElseIf type = TC_DESIRED_TYPE_DRIVEN_WHEEL Then
            If value > 3000 Then
                value = 3000
            End If
            If value < 0 Then
                value = 0
            End If
            value2 = CType(value * 10, Short)
        ElseIf (type >= TC_DESIRED_TYPE_ANALOG_1 AndAlso type <= TC_DESIRED_TYPE_ANALOG_7) Then
            If value > 5 Then
                value = 5
            End If
            If value < 0 Then
                value = 0
            End If
            value2 = VoltsToEcuUnits(value, 5)
        ElseIf type = TC_DESIRED_TYPE_ANALOG_8 Then
            If value > 22 Then
                value = 22
            End If
            If value < 0 Then
                value = 0
            End If
            value2 = VoltsToEcuUnits(value, 22)
        ElseIf type = TC_DESIRED_TYPE_MAP Then
            If value < 0 Then
                value = 0
            End If
            If value > 200 Then
                value = 200
            End If
            value2 = PressureToEcuUnits(value)
        Else
            ' For an unknown type value2 is 0; the ordering check below still runs on it.
            value2 = 0
            MsgBox("AdjustPwmXY: Undefined Case " & type)
        End If

        monotonicFlag = False
        ' The bound of xArray is used for both arrays.
        arraySize = UBound(engineData.tcDesiredArray.xArray)
        ' xArray must strictly decrease with index: an end entry is compared with its one
        ' neighbour, and a middle entry must lie strictly between its two neighbours. With
        ' xArray(2) = 3000 and xArray(4) = 1000, a new xArray(3) of 2000 is accepted and 3500 is
        ' rejected.
        If flag Then
            'adjust x array
            If index = 0 Then
                If value2 > engineData.tcDesiredArray.xArray(1) Then monotonicFlag = True
            ElseIf index = arraySize Then
                If value2 < engineData.tcDesiredArray.xArray(arraySize - 1) Then monotonicFlag = True
            Else
                If (value2 < engineData.tcDesiredArray.xArray(index - 1) And value2 > engineData.tcDesiredArray.xArray(index + 1)) Then monotonicFlag = True
            End If

            ' overRideCheck skips the ordering test for auto fill and smoothing, which rewrite a
            ' whole range in sequence.
            If monotonicFlag Or overRideCheck Then
                engineData.tcDesiredArray.xArray(index) = value2
                Debug.Print("Y tmpInt " & value2)
            Else
                frmMain.myMsgBox("Y axis must be decreasing", myMsgBoxType.Ok)
            End If
        Else
            'adjust y array
            If index = 0 Then
                If value2 < engineData.tcDesiredArray.yArray(1) Then monotonicFlag = True
            ElseIf index = arraySize Then
                If value2 > engineData.tcDesiredArray.yArray(arraySize - 1) Then monotonicFlag = True
            Else
                If (value2 > engineData.tcDesiredArray.yArray(index - 1) And value2 < engineData.tcDesiredArray.yArray(index + 1)) Then monotonicFlag = True
            End If
            If monotonicFlag Or overRideCheck Then
                engineData.tcDesiredArray.yArray(index) = value2
            Else
                frmMain.myMsgBox("X axis must be increasing", myMsgBoxType.Ok)
            End If
        End If
        ' The 3D graph is redrawn after each accepted or rejected point while it is open.
        If frm3dGraph.Visible Then
            Debug.Print("drawSurface")
            frm3dGraph.DrawSurface()
        End If
    End Sub

#Region "yGrid"
    Private Sub FindMaxMinSelectedRegionY()
        'scan the selection region to find min, max row and column
        Dim i, cellCount, col, row As Integer

        ' The y-axis grid has a single row, so only the column bounds are tracked.
        cellCount = yGrid.GetCellCount(DataGridViewElementStates.Selected)
        If cellCount <> 0 Then
            selectedColMax = yGrid.SelectedCells(0).ColumnIndex
            selectedColMin = yGrid.SelectedCells(0).ColumnIndex
            If cellCount >= 2 Then
                For i = 1 To (cellCount - 1)
                    col = yGrid.SelectedCells(i).ColumnIndex
                    If selectedColMax < col Then selectedColMax = col
                    If selectedColMin > col Then selectedColMin = col
                Next
            End If
        End If
    End Sub
#End Region

#Region "trace and print"

    Private Sub HighlightGrid(ByVal backGroundFlag As Boolean)
        Dim color As System.Drawing.Color

        ' Nothing is coloured while traction control is disabled, so the grid keeps DISABLE_COLOR.
        If engineData.tcEnable = 0 Then
            Exit Sub
        End If
        Me.SuspendLayout()

        ' True repaints the four cells found by the previous lookup in the normal colour; False
        ' marks the new ones red.
        If backGroundFlag Then
            color = System.Drawing.Color.Aquamarine
        Else
            color = System.Drawing.Color.Red
        End If
        ' The grid indexer is (column, row), so the Y indices pick columns and the X indices pick
        ' rows.
        grid(lookupY1, lookupX1).Style.BackColor = color
        grid(lookupY1, lookupX2).Style.BackColor = color
        grid(lookupY2, lookupX1).Style.BackColor = color
        grid(lookupY2, lookupX2).Style.BackColor = color
        updateCursorDot()
        Me.ResumeLayout()
    End Sub

    Private Sub tcLookup()
        Dim tmp, size As Byte
        Dim i As Integer

        ' Clears the previous highlight while the old indices are still set.
        HighlightGrid(True)
        size = UBound(engineData.tcDesiredArray.yArray)
        lookupX1 = 0
        lookupX2 = 0
        lookupY1 = 0
        lookupY2 = 0


        ' Live inputs come back in ECU units so they compare directly with the stored axis arrays.
        xValue = tcPickValue(engineData.tcDesiredArray.xType)
        yValue = tcPickValue(engineData.tcDesiredArray.yType)

        ' yArray ascends, so the last i with yValue above yArray(i) is the lower neighbour: with
        ' 0, 1000, ... 7000 and yValue 2500, Y1 = 2 and Y2 = 3. xArray descends, so the x test
        ' uses less-than. An input beyond the first entry leaves both indices at 0.
        For i = 0 To size
            If yValue > engineData.tcDesiredArray.yArray(i) Then
                lookupY1 = i
                lookupY2 = i + 1
            End If

            If xValue < engineData.tcDesiredArray.xArray(i) Then
                lookupX1 = i
                lookupX2 = i + 1
            End If
        Next

        ' Above the last breakpoint the upper index would be 8; it is clamped so both indices
        ' point at entry 7.
        If lookupY2 > size Then
            lookupY2 = size
        End If

        If lookupX2 > size Then
            lookupX2 = size
        End If

        HighlightGrid(False)

    End Sub

    Private Sub updateCursorDot()
        Dim x, y, x1, x2, y1, y2 As Single
        Dim cellX, cellY As Byte
        Dim cellWidth, cellHeight As Single
        'startX, startY is the top left corner of cell 0,0
        Dim startX, startY As Single
        Dim offset As Single

        Dim r As Rectangle

        ' The cell one column and one row past the lower neighbours is measured. Subtracting 1.5
        ' cell widths from its right edge gives the centre of column lookupY1, and half a height
        ' above its bottom gives the centre of row lookupX1 + 1.
        cellX = lookupY1 + 1
        cellY = lookupX1 + 1
        cellWidth = grid.Columns(2).Width
        cellHeight = grid.Rows(2).Height

        ' Provisional start from header sizes; every branch below replaces it with a measured
        ' rectangle.
        startX = grid.RowHeadersWidth + cellWidth * cellX
        startY = grid.ColumnHeadersHeight + cellHeight * cellY

        ' When the measured cell would be past the last column or row, the branches measure the
        ' previous cell and adjust by one half cell so the start point stays at the same logical
        ' centre.
        If cellX < grid.RowCount And cellY < grid.ColumnCount Then
            r = grid.GetCellDisplayRectangle(CType(cellX, Integer), CType(cellY, Integer), True)
            startX = r.Left + r.Width - 3 * cellWidth / 2
            startY = r.Top + r.Height - cellHeight / 2
        ElseIf cellX >= grid.ColumnCount And cellY < grid.RowCount Then
            r = grid.GetCellDisplayRectangle(cellX - 1, CType(cellY, Integer), True)
            startX = r.Left + r.Width - 1 * cellWidth / 2
            startY = r.Top + r.Height - cellHeight / 2
        ElseIf cellX < grid.ColumnCount And cellY >= grid.RowCount Then
            r = grid.GetCellDisplayRectangle(CType(cellX, Integer), cellY - 1, True)
            startX = r.Left + r.Width - 3 * cellWidth / 2
            startY = r.Top + r.Height + cellHeight / 2
        Else
            r = grid.GetCellDisplayRectangle(cellX - 1, cellY - 1, True)
            startX = r.Left + r.Width - 1 * cellWidth / 2
            startY = r.Top + r.Height + cellHeight / 2
        End If


        ' Horizontal offset interpolates between the two y breakpoints: with yArray(2) = 2000,
        ' yArray(3) = 3000 and yValue 2500, the dot moves half a cell width right of column 2's
        ' centre. Equal breakpoints give no offset.
        y = yValue
        y1 = engineData.tcDesiredArray.yArray(lookupY1)
        y2 = engineData.tcDesiredArray.yArray(lookupY2)
        If y2 = y1 Then
            offset = 0
        Else
            offset = (y - y1) / (y2 - y1) * cellWidth
            If r.X = 0 Then
                offset = -startX + 5
            End If
        End If
        startX = startX + offset

        ' Vertical offset is 0 when x equals x2 (row lookupX2's centre) and minus one cell height
        ' when x equals x1 (row lookupX1's centre), matching the descending x axis.
        x = xValue
        x1 = engineData.tcDesiredArray.xArray(lookupX1)
        x2 = engineData.tcDesiredArray.xArray(lookupX2)
        If x2 = x1 Then
            offset = -cellHeight
        Else
            offset = -(x - x2) / (x1 - x2) * cellHeight
        End If
        startY = startY + offset

        ' GetCellDisplayRectangle returns an empty rectangle for cells not on screen; a rectangle
        ' at the edge moves the cross to -10 so it falls outside the visible cells.
        If r.X < 2 Then
            cursorDotX = -10
        Else
            cursorDotX = startX
        End If

        If r.Y < 2 Then
            cursorDotY = -10
        Else
            cursorDotY = startY
        End If

    End Sub
    Private Sub Grid_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles grid.Paint
        'gets called before cellpainting event
        If ecuOnline Then
            ' The cross is drawn only while the ECU is online and traction control is enabled; it
            ' is two 10-pixel diagonals through the cursor point.
            If engineData.tcEnable > 0 Then
                e.Graphics.DrawLine(PenB2, cursorDotX - 5, cursorDotY - 5, cursorDotX + 5, cursorDotY + 5)
                e.Graphics.DrawLine(PenB2, cursorDotX - 5, cursorDotY + 5, cursorDotX + 5, cursorDotY - 5)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Returns the live value for the axis type in the same ECU units that adjusttcXYArray stores,
    ''' so tcLookup compares like with like.
    ''' </summary>
    Private Function tcPickValue(ByVal channelType As Byte) As Single
        If (channelType = TC_DESIRED_TYPE_RPM) Then
            Return realTimeData.rpm.cal
        ElseIf (channelType = TC_DESIRED_TYPE_TPS) Then
            Return PercentToEcuUnits(realTimeData.tps.cal)
        ElseIf (channelType = TC_DESIRED_TYPE_MAP) Then
            Return PressureToEcuUnits(realTimeData.map.cal)
        ElseIf channelType = TC_DESIRED_TYPE_ANALOG_1 Then
            Return VoltsToEcuUnits(realTimeData.userAnalog(0).cal, 5)
        ElseIf channelType = TC_DESIRED_TYPE_ANALOG_2 Then
            Return VoltsToEcuUnits(realTimeData.userAnalog(1).cal, 5)
        ElseIf channelType = TC_DESIRED_TYPE_ANALOG_3 Then
            Return VoltsToEcuUnits(realTimeData.userAnalog(2).cal, 5)
        ElseIf channelType = TC_DESIRED_TYPE_ANALOG_4 Then
            Return VoltsToEcuUnits(realTimeData.userAnalog(3).cal, 5)
        ElseIf channelType = TC_DESIRED_TYPE_ANALOG_5 Then
            Return VoltsToEcuUnits(realTimeData.userAnalog(4).cal, 5)
        ElseIf channelType = TC_DESIRED_TYPE_ANALOG_6 Then
            Return VoltsToEcuUnits(realTimeData.userAnalog(5).cal, 5)
        ElseIf channelType = TC_DESIRED_TYPE_ANALOG_7 Then
            Return VoltsToEcuUnits(realTimeData.userAnalog(6).cal, 5)
        ElseIf channelType = TC_DESIRED_TYPE_ANALOG_8 Then
            Return VoltsToEcuUnits(realTimeData.userAnalog(7).cal, 22)
        ElseIf channelType = TC_DESIRED_TYPE_DRIVEN_WHEEL Then
            ' Wheel speed axes are stored in tenths, so a speed of 25.4 returns 254.
            Return realTimeData.tcDrivenWheelSpeed(2) * 10
        ElseIf channelType = TC_DESIRED_TYPE_NON_DRIVEN_WHEEL Then
            Return realTimeData.tcNonDrivenWheelSpeed(2) * 10
        Else
            Return 0
        End If

    End Function

#End Region

#Region "Autofill"


    Private Sub afbuttonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim max, min As Single
        Dim index As Integer
        Dim i, size As Integer
        Dim value, increment As Single

        ' Tag 0 fills xArray and Tag 1 fills yArray, using the Min and Max boxes.
        index = CType(sender, Button).Tag
        min = afText(1).SingleValue
        max = afText(0).SingleValue
        If min < max Then
            If index = 0 Then   'y axis
                size = 7  'NOTE: array is backwards so this takes care of it
                value = min
                ' xArray runs from max down to min in seven equal steps: max 100 and min 0 give
                ' 100, 85.7, 71.4 and so on down to 0.
                increment = (value - max) / size
                For i = 0 To 7
                    value = max + increment * i
                    adjusttcXYArray(value, i, True, True)
                Next
            Else
                ' yArray runs from min up to max in seven equal steps. Each point is clamped to
                ' the axis type's range inside adjusttcXYArray.
                size = 7
                value = max
                increment = (value - min) / size
                For i = 0 To 7
                    value = min + increment * i
                    adjusttcXYArray(value, i, False, True)
                Next
            End If
            updateValues()

            frmEthernet.WriteTractionControl()
        Else
            frmMain.myMsgBox("min must be less than max", myMsgBoxType.Ok)
        End If
    End Sub

#End Region

#Region "xGrid"

    Private Sub xGrid_CellBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles xGrid.CellBeginEdit
        ' White marks the cell being edited; the selected row range is captured for the end-edit
        ' handler.
        xGrid(e.ColumnIndex, e.RowIndex).Style.BackColor = System.Drawing.Color.White
        FindMaxMinSelectedRegionX()
    End Sub

    Private Sub xGrid_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles xGrid.CellEndEdit
        Dim value As Single
        Dim row As Integer
        Dim color As System.Drawing.Color
        Dim ret As Boolean
        Dim endCol, startCol As Integer

        ' Restores the enabled or disabled colour after editing.
        If engineData.tcEnable > 0 Then
            color = System.Drawing.Color.Aquamarine
        Else
            color = DISABLE_COLOR
        End If
        xGrid(0, e.RowIndex).Style.BackColor = color

        If xGrid.myEscKeyPressedFlag = False Then
            ' If the typed text is not numeric, the stored value is decoded and parsed back, so
            ' the axis keeps its current value.
            Try
                value = xGrid(0, e.RowIndex).Value
            Catch
                Single.TryParse(decodeEcuData(engineData.tcDesiredArray.xArray(e.RowIndex), engineData.tcDesiredArray.xType), value)
            End Try
            ' Each selected row receives the same value with the ordering check active, so any row
            ' where it would equal or cross a neighbour is rejected with a message. Re-reading the
            ' cell from engineData shows the stored value, so a rejected entry reverts.
            For row = selectedRowMin To selectedRowMax
                adjusttcXYArray(value, row, True, False)
                xGrid(0, row).Value = decodeEcuData(engineData.tcDesiredArray.xArray(row), engineData.tcDesiredArray.xType)
            Next

            ret = frmEthernet.WriteTractionControl()
        End If

    End Sub

#End Region

#Region "yGrid"
    Private Sub yGrid_CellBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles yGrid.CellBeginEdit
        yGrid(e.ColumnIndex, e.RowIndex).Style.BackColor = System.Drawing.Color.White
        FindMaxMinSelectedRegionY()
    End Sub

    Private Sub yGrid_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles yGrid.CellEndEdit
        Dim value As Single
        Dim ret As Boolean
        Dim startCol, endCol As Integer
        Dim col As Integer
        Dim color As System.Drawing.Color

        If engineData.tcEnable > 0 Then
            color = System.Drawing.Color.Aquamarine
        Else
            color = DISABLE_COLOR
        End If
        ' Same flow as the x-axis handler, applied to the selected columns of yArray.
        yGrid(e.ColumnIndex, 0).Style.BackColor = color

        If yGrid.myEscKeyPressedFlag = False Then
            Try
                ' A non-numeric entry falls back to the stored value decoded from yArray.
                value = yGrid(e.ColumnIndex, 0).Value
            Catch
                Single.TryParse(decodeEcuData(engineData.tcDesiredArray.yArray(e.ColumnIndex), engineData.tcDesiredArray.yType), value)
            End Try

            For col = selectedColMin To selectedColMax
                adjusttcXYArray(value, col, False, False)
                yGrid(col, 0).Value = decodeEcuData(engineData.tcDesiredArray.yArray(col), engineData.tcDesiredArray.yType)
            Next

            ret = frmEthernet.WriteTractionControl()
        End If

    End Sub
#End Region

#Region "TC Channel Arm"
    Private Sub channelComboSelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Not setupFlag Then
            ' A new arm channel changes whether the threshold box is visible and which units it
            ' uses, so enables and the loaded threshold display are refreshed before the write.
            If engineData.tcArmChannel <> channelComboBox.SelectedIndex Then
                engineData.tcArmChannel = channelComboBox.SelectedIndex
                setupEnables()
                loadData()
                frmEthernet.WriteTractionControl()
            End If
        End If
    End Sub
    Private Sub channelValueTextLostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim input As Single
        Dim value As Short

        If Not setupFlag Then
            input = channelValueText.myValue
            ' The entered threshold is converted using the arm channel's units. loadData then
            ' redisplays it from engineData, showing it as stored.
            value = lcToEcuUnits(engineData.tcArmChannel, input)
            If engineData.tcArmValue <> value Then
                engineData.tcArmValue = value
                frmEthernet.WriteTractionControl()
            End If
            loadData()
        End If
    End Sub

    Private Sub channelInvertCheckBoxCheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim value As Byte

        If Not setupFlag Then
            ' Stored as 1 when inverted and 0 otherwise, and written only when it changes.
            If channelInvertCheckBox.Checked Then
                value = 1
            Else
                value = 0
            End If
            If engineData.tcArmInvertFlag <> value Then
                engineData.tcArmInvertFlag = value
                frmEthernet.WriteTractionControl()
            End If
        End If
    End Sub
#End Region
#Region "Slip Type Enable"
    Private Function tcToEcuUnits(ByVal Value As Single) As Short
        Dim output As Short
        ' Rate control stores set points as speeds and every other type as percent, so the same
        ' stored table reads differently after a type change.
        If engineData.tcType = TC_TYPE_RATE Then
            output = speedToEcuUnits(Value)
        Else
            output = PercentToEcuUnits(Value)
        End If
        Return output
    End Function

    Private Function ecuUnitsToTc(ByVal value As Short) As Single
        Dim output As Single
        ' Inverse of tcToEcuUnits, chosen by the same type test.
        If engineData.tcType = TC_TYPE_RATE Then
            output = ecuUnitsToSpeed(value)
        Else
            output = EcuUnitsToPercent(value)
        End If
        Return output
    End Function
#End Region

End Class
