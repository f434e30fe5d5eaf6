' Builds and runs the electronic throttle control window. On the left are a status grid, enable
' and mode controls, open-loop trackbars and action buttons. On the right are tabs for the
' pedal-to-throttle calibration table, the pedal sensors and the two pairs of throttle sensors.
' Stored settings flow from frmGlobal.engineData into the controls through loadData, and edits
' flow back through handlers that update engineData, call frmEthernet.WriteEtc with a numeric code
' for the changed block and usually call loadData to show the stored result. Live readings come
' from updateOutputs, which calls frmEthernet.ReadEtcRealTime and formats frmGlobal.realTimeData
' into the grids and info boxes. SetupWindow must run first, because it creates the controls
' through SetupFrame; the setupFlag field stops the checkbox, combo, text-box and button handlers
' from sending writes while controls are filled by code.
Partial Public Class frmEtc

    ''' <summary>
    ''' Index of this window's slot in frmGlobal.saveWindow; the activation handler writes the same
    ''' value, 77, as a literal into frmGlobal.windowWithFocus.
    ''' </summary>
    Private windowNumber As Integer

    ''' <summary>
    ''' True from construction until the end of the first SetupWindow call. While it is set, the
    ''' checkbox, combo, text-box, button and tab-drawing handlers return at once, so filling
    ''' controls from engineData sends nothing through frmEthernet.WriteEtc.
    ''' </summary>
    Private setupFlag As Boolean

    Private gridColor As Color

    ''' <summary>
    ''' Two check boxes, one per throttle channel; each box's Tag holds its index into
    ''' frmGlobal.engineData.etcEnable.
    ''' </summary>
    Dim enableCheckBox(1) As CheckBox

    '------------------------
    ' Colors
    '------------------------
    Dim axisForeColor As Color
    ''' <summary>
    ''' Cell colors for the calibration grids. The axis pair paints the PPS axis grid myGrid(2), and
    ''' the grid pair paints a desired-TPS grid when its channel is enabled; setupEnable and
    ''' myGridEndEdit both read these values.
    ''' </summary>
    Dim axisBackColor As Color
    Dim gridForeColor As Color
    Dim gridBackColor As Color

    '---------------------------------------------------------
    ' Grids
    '---------------------------------------------------------
    Dim dataGrid As simpleGrid

    ''' <summary>
    ''' Per-tab reading grids of seven rows by two columns. Only rows 0, 1, 4 and 5 get labels in
    ''' setupLabels, and updateOutputs fills column 1 only for the tab that is currently selected.
    ''' </summary>
    Dim tps1SensorGrid As simpleGrid
    Dim tps2SensorGrid As simpleGrid
    Dim ppsSensorGrid As simpleGrid

    Const ETC_STATE_MANUAL As Integer = 1
    Const ETC_STATE_DRIVER_ERROR As Integer = 4

    ''' <summary>
    ''' Single-bit flags (1, 2, 4 … 128) so they can be ORed together; clearButtonClick ORs five of
    ''' them into one WriteEtc code, and setupDisableButton passes ETC_STATUS_TPS_BOUNDS on its own.
    ''' </summary>
    Const ETC_STATUS_TPS_1_RANGE As Integer = 1
    Const ETC_STATUS_TPS_2_RANGE As Integer = 2
    Const ETC_STATUS_PPS_1_RANGE As Integer = 4
    Const ETC_STATUS_PPS_2_RANGE As Integer = 8
    Const ETC_STATUS_CONTROL_ERROR As Integer = 16
    Const ETC_STATUS_TPS_BOUNDS As Integer = 32
    Const ETC_STATUS_PPS_BOUNDS As Integer = 64
    Const ETC_STATUS_CONFIG As Integer = 128


    ''' <summary>
    ''' Row numbers of dataGrid; rows 3, 7 and 11 have no label and act as spacers. setupLabels,
    ''' updateOutputs and setupEnable use the same numbers as literals, so renumbering here alone
    ''' moves nothing.
    ''' </summary>
    Const DATA_ROW_ONLINE As Integer = 0
    Const DATA_ROW_MODE As Integer = 1
    Const DATA_ROW_PPS As Integer = 2
    Const DATA_ROW_TPS_1 As Integer = 4
    Const DATA_ROW_TPS_DESIRED_1 As Integer = 5
    Const DATA_ROW_CONTROL_VALUE_1 As Integer = 6
    Const DATA_ROW_TPS_2 As Integer = 8
    Const DATA_ROW_TPS_DESIRED_2 As Integer = 9
    Const DATA_ROW_CONTROL_VALUE_2 As Integer = 10
    Const DATA_ROW_SYSTEM_STATUS As Integer = 12
    Const DATA_ROW_BATTERY As Integer = 13


    ''' <summary>
    ''' Rows of the per-sensor reading grids: voltage and percent for sensor A in rows 0–1 and for
    ''' sensor B in rows 4–5. DATA_ROW_TPS_VOLTAGE_B also marks the index where setupSensorFrame and
    ''' setupPpsFrame switch text boxes from frame A to frame B.
    ''' </summary>
    Const DATA_ROW_TPS_VOLTAGE_A As Integer = 0
    Const DATA_ROW_TPS_PERCENT_A As Integer = 1
    Const DATA_ROW_TPS_VOLTAGE_B As Integer = 4
    Const DATA_ROW_TPS_PERCENT_B As Integer = 5

    Const DATA_ROW_PPS_VOLTAGE_A As Integer = 0
    Const DATA_ROW_PPS_PERCENT_A As Integer = 1
    Const DATA_ROW_PPS_VOLTAGE_B As Integer = 4
    Const DATA_ROW_PPS_PERCENT_B As Integer = 5


    '----------------------------------------------------------
    ' Sensor Controls
    '----------------------------------------------------------
    Dim sensorFrame(3) As MyFrameBox
    Dim sensorCombo(3) As MyComboBox
    Dim sensorComboLabel(3) As Label
    Dim sensorFilterCombo(3) As MyComboBox
    Dim sensorFilterLabel(3) As Label
    ''' <summary>
    ''' Sixteen label/text-box pairs for the four throttle sensors, indexed sensor * 4 + field.
    ''' Field 0 is the 0% point, 1 the 100% point, 2 the low out-of-range limit and 3 the high
    ''' limit, so index 9 is the 100% point of sensor 2, shown in the ETC #2 TPS A frame.
    ''' </summary>
    Dim sensorLabel(15) As Label
    Dim sensorText(15) As MyTextBox

    '----------------------------------------------------------
    ' PPS Controls
    '----------------------------------------------------------
    Dim ppsFrame(1) As MyFrameBox
    Dim ppsCombo(1) As MyComboBox
    Dim ppsComboLabel(1) As Label
    Dim ppsFilterCombo(1) As MyComboBox
    Dim ppsFilterLabel(1) As Label
    ''' <summary>
    ''' Eight label/text-box pairs for the two pedal sensors, using the same sensor * 4 + field
    ''' layout as sensorText, so indices 0–3 belong to PPS A and 4–7 to PPS B.
    ''' </summary>
    Dim ppsLabel(7) As Label
    Dim ppsText(7) As MyTextBox

    '----------------------------------------------------------
    ' Calibration Area
    '----------------------------------------------------------
    Dim calFrame As MyFrameBox

    ''' <summary>
    ''' frame(i) holds myGrid(i) inside calFrame; frames 0 and 1 carry the desired TPS percent row
    ''' of each channel and frame 2 the PPS percent axis.
    ''' </summary>
    Dim frame(2) As MyFrameBox

    ''' <summary>
    ''' Three one-row, eleven-column calibration grids whose Tag equals their index. Index 2 is the
    ''' PPS axis backed by etcPpsSetpointArray; indices 0 and 1 are backed by
    ''' etcTpsPrimarySetpointArray and etcTpsSecondarySetpointArray.
    ''' </summary>
    Dim myGrid(2) As simpleGrid

    ''' <summary>
    ''' Values for gridWithFocus: 0–2 match the myGrid indices and Tags, and 255 means no grid has
    ''' focus, which smooth refuses to act on.
    ''' </summary>
    Const MY_GRID_NONE As Integer = 255
    Const MY_GRID_TPS_PRI As Integer = 0
    Const MY_GRID_TPS_SEC As Integer = 1
    Const MY_GRID_PPS As Integer = 2

    ''' <summary>
    ''' Read-only status boxes. infoText sits on the form and summarises every enabled sensor group,
    ''' while the other three sit on their own tabs and show one group each.
    ''' </summary>
    Dim infoText As TextBox
    Dim ppsInfoText As TextBox
    Dim tps1InfoText As TextBox
    Dim tps2InfoText As TextBox
    '----------------------------------------------------------
    ' Control Area
    '----------------------------------------------------------
    Dim controlFrame As MyFrameBox
    Dim controlText(3) As MyTextBox
    Dim controlLabel(3) As Label

    ''' <summary>
    ''' Bounding box of the current selection in a calibration grid, set by FindMaxMinSelectedRegion
    ''' and read by myGridEndEdit and smooth. The values persist between calls, so they describe
    ''' whichever grid was last measured.
    ''' </summary>
    Dim selectedRowMax As Integer
    Dim selectedRowMin As Integer

    Dim selectedColMax As Integer
    Dim selectedColMin As Integer

    Dim disableButton As Button
    ''' <summary>
    ''' Toggled by disableButtonClick and reset to False by the Leave handler; setupDisableButton
    ''' sends a different WriteEtc code for each state.
    ''' </summary>
    Dim disableState As Boolean

    Dim clearButton As Button


    '----------------------------------------------------------
    ' Manual Control Section
    '----------------------------------------------------------
    Dim myTrackBar(1) As TrackBar
    ''' <summary>
    ''' Each trackbar sets one channel's open-loop output as a percent from -100 to 100, and the
    ''' label above it shows that percent converted to volts by updateForm.
    ''' </summary>
    Dim myTrackBarLabel(1) As Label

    ''' <summary>
    ''' Index 0 selects manual mode (etcMode 0) and index 1 selects TPS control (etcMode 1);
    ''' updateManualMode reads which one is checked.
    ''' </summary>
    Dim modeRadioButton(1) As RadioButton

    '----------------------------------------------------------
    ' Tabs for sensors
    '----------------------------------------------------------
    Private WithEvents etcTabControl As New System.Windows.Forms.TabControl

    ''' <summary>
    ''' Tab pages created in SetupFrame; each page's Tag holds one of the TAB_TAG values so
    ''' updateOutputs can tell which page is visible.
    ''' </summary>
    Dim setupTab As TabPage
    Dim ppsTab As TabPage
    Dim tps1Tab As TabPage
    Dim tps2Tab As TabPage

    ''' <summary>
    ''' updateOutputs switches on SelectedTab.Tag rather than tab position, so these values must
    ''' stay in step with the Tags set in SetupFrame.
    ''' </summary>
    Const TAB_TAG_SETUP As Integer = 0
    Const TAB_TAG_PPS As Integer = 1
    Const TAB_TAG_TPS_1 As Integer = 2
    Const TAB_TAG_TPS_2 As Integer = 3

    ''' <summary>
    ''' Index of the calibration grid that last received focus, or MY_GRID_NONE. It is a Byte so it
    ''' can carry 255, and smooth and SmoothRow use it directly as an index into myGrid and as the
    ''' array selector for adjustArray.
    ''' </summary>
    Dim gridWithFocus As Byte


    ''' <summary>
    ''' Only sets fields and colors; the dynamic controls do not exist yet because SetupFrame builds
    ''' them on the first SetupWindow call.
    ''' </summary>
    Sub New()
        InitializeComponent()
        windowNumber = 77

        ' Stays True until SetupWindow has built and loaded the controls.
        setupFlag = True
        Me.Font = New System.Drawing.Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)

        gridColor = Color.Aquamarine

        disableState = False

        axisBackColor = Color.SkyBlue
        axisForeColor = Color.Black
        gridBackColor = Color.Aquamarine
        gridForeColor = Color.Black
    End Sub


    ''' <summary>
    ''' Marks this window as the focused one in frmGlobal while it is active; the Deactivate handler
    ''' below clears the marker to 0.
    ''' </summary>
    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        frmGlobal.windowWithFocus = 77
    End Sub

    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        frmGlobal.windowWithFocus = 0
    End Sub

    ''' <summary>
    ''' Only a user close records the window as closed; closes for other reasons leave open set so
    ''' the window can be restored later. The window state is saved in both cases.
    ''' </summary>
    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If e.CloseReason = CloseReason.UserClosing Then
            frmGlobal.saveWindow(windowNumber).open = False
        End If

        frmGlobal.saveWindow(windowNumber).windowState = Me.WindowState

        ' With overrideDisposeFlag set, the close is cancelled and the form is only hidden, so the
        ' same instance and its built controls survive for the next SetupWindow call.
        If frmGlobal.overrideDisposeFlag Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Shows the window and brings every control up to date; it must run before the form is used
    ''' because the controls exist only after SetupFrame. Position and client size are restored only
    ''' when the form is in the normal state.
    ''' </summary>
    Sub SetupWindow()
        frmGlobal.saveWindow(windowNumber).open = True
        If (Me.WindowState = FormWindowState.Normal) Then
            Me.Top = frmGlobal.saveWindow(windowNumber).top
            Me.Left = frmGlobal.saveWindow(windowNumber).left
            Me.ClientSize = New Point(1070, 460)
        End If

        Me.WindowState = frmGlobal.saveWindow(windowNumber).windowState
        Me.Visible = True

        Me.Text = "Electronic Throttle Control"

        ' SetupFrame creates new controls and attaches handlers each time it runs, so it runs only
        ' while setupFlag is still set.
        If setupFlag Then
            SetupFrame()
        End If

        ' On the first call loadData runs while setupFlag is True, so the change events it raises
        ' return without writing; the flag is cleared only afterwards.
        loadData()
        setupFlag = False

        ' Layout follows loading because moveWindow chains positions from current sizes, including
        ' AutoSize labels whose texts loadData has just set.
        moveWindow()
        updateOutputs()

        ' Sends the code for the current disableState on every opening and colors the button to
        ' match.
        setupDisableButton()

        setupEnable()

        ' No grid has focus after opening; updateSelectedGrid clears the selection in all three
        ' grids because none has index 255.
        gridWithFocus = MY_GRID_NONE
        updateSelectedGrid(gridWithFocus)
    End Sub

    ''' <summary>
    ''' Bounds are stored only in the normal state; minimized or maximized bounds are not written to
    ''' saveWindow.
    ''' </summary>
    Sub SaveFormPosition()
        If Me.WindowState = FormWindowState.Normal Then
            frmGlobal.saveWindow(windowNumber).top = Me.Top
            frmGlobal.saveWindow(windowNumber).left = Me.Left
            frmGlobal.saveWindow(windowNumber).width = Me.Width
            frmGlobal.saveWindow(windowNumber).height = Me.Height
        End If
    End Sub


    ''' <summary>
    ''' After the user finishes a resize or move, the new bounds are stored in saveWindow and the
    ''' form is redrawn.
    ''' </summary>
    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ResizeEnd
        Debug.Print(ClientSize.ToString)

        SaveFormPosition()
        Refresh()
    End Sub

    ''' <summary>
    ''' Creates every control once, in an order later code depends on. The tab pages come first so
    ''' frames can be added to them, then the status grid, info boxes, calibration grids, trackbars
    ''' and radio buttons, and then the sensor, auto-fill, pedal and control sections. It ends by
    ''' filling the grid labels and the trackbar labels.
    ''' </summary>
    Private Sub SetupFrame()
        Dim i As Integer
        Dim j As Integer

        'setup tabs
        etcTabControl = New System.Windows.Forms.TabControl
        Controls.Add(etcTabControl)

        With etcTabControl
            .Appearance = TabAppearance.Normal
            ' Owner drawing with fixed 100 × 20 tabs hands tab painting to etcTab_DrawItem, which
            ' centres each title and bolds the selected one.
            .DrawMode = TabDrawMode.OwnerDrawFixed
            .SizeMode = TabSizeMode.Fixed
            .ItemSize = New Size(100, 20)
        End With

        setupTab = New TabPage
        etcTabControl.Controls.Add(setupTab)
        setupTab.Text = "Setup"
        ' The Tag, not the page's position, is what updateOutputs switches on.
        setupTab.Tag = TAB_TAG_SETUP 'tab location

        ppsTab = New TabPage
        etcTabControl.Controls.Add(ppsTab)
        ppsTab.Text = "Pedal Config"
        ppsTab.Tag = TAB_TAG_PPS 'tab location


        tps1Tab = New TabPage
        etcTabControl.Controls.Add(tps1Tab)
        tps1Tab.Text = "TPS #1 Config"
        tps1Tab.Tag = TAB_TAG_TPS_1 'tab location


        tps2Tab = New TabPage
        etcTabControl.Controls.Add(tps2Tab)
        tps2Tab.Text = "TPS #2 Config"
        tps2Tab.Tag = TAB_TAG_TPS_2 'tab location


        'setup check box
        For i = 0 To UBound(enableCheckBox)
            enableCheckBox(i) = New System.Windows.Forms.CheckBox
            Controls.Add(enableCheckBox(i))

            With enableCheckBox(i)
                ' Tag is the channel index that enableCheckBoxCheckedChanged reads back to pick
                ' the etcEnable entry.
                .Tag = i
                .AutoSize = True
            End With
            AddHandler enableCheckBox(i).CheckedChanged, AddressOf enableCheckBoxCheckedChanged
        Next i

        enableCheckBox(0).Text = "Enable ETC #1"
        enableCheckBox(1).Text = "Enable ETC #2"

        'setup data grid
        dataGrid = New simpleGrid
        Controls.Add(dataGrid)
        With dataGrid
            ' Fourteen rows cover rows 0–13 of the DATA_ROW constants; column 0 holds labels and
            ' column 1 values. The grid is disabled so it only displays.
            .RowCount = 14
            .ColumnCount = 2

            .RowHeadersVisible = False
            .ColumnHeadersVisible = False
            .Visible = True
            .ScrollBars = ScrollBars.None
            .Enabled = False

            Dim rowHeight As Integer
            Dim colWidth As Integer

            ' The grid is sized to its content with no scroll bars. Each row counts 24 pixels plus
            ' 1 for the grid line, so 14 rows give 350 pixels; the columns count 120 + 1 and 100 +
            ' 1, giving 222 pixels of width.
            rowHeight = 0
            For i = 0 To .RowCount - 1
                .Rows(i).Height = 24
                rowHeight = rowHeight + .Rows(i).Height + 1
            Next i

            .Columns(0).Width = 120
            .Columns(1).Width = 100

            colWidth = 0
            For i = 0 To .ColumnCount - 1
                colWidth = colWidth + .Columns(i).Width + 1
            Next i

            .ClearSelection()
            .Size = New Point(colWidth, rowHeight)


            For i = 0 To .ColumnCount - 1
                For j = 0 To .RowCount - 1
                    .Item(i, j).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .Item(i, j).Style.Format = "F0"
                    .Item(i, j).Style.BackColor = Color.Blue
                    .Item(i, j).Style.ForeColor = Color.White
                    .Item(i, j).Style.Font = New System.Drawing.Font("Arial", frmGlobal.fontSize10, FontStyle.Regular)
                    ' Selection colors equal the normal colors, so a selected cell looks the same
                    ' as an unselected one in this display grid.
                    .Item(i, j).Style.SelectionBackColor = .Item(i, j).Style.BackColor
                    .Item(i, j).Style.SelectionForeColor = .Item(i, j).Style.ForeColor
                Next j
            Next i
        End With

        ' Four read-only multi-line boxes in a fixed-width font; TabStop is off so keyboard focus
        ' skips them.
        infoText = New System.Windows.Forms.TextBox
        Controls.Add(infoText)
        With infoText
            .Multiline = True
            .ScrollBars = System.Windows.Forms.ScrollBars.Vertical
            .ReadOnly = True
            .TabStop = False
            .Font = New System.Drawing.Font("Courier New", frmGlobal.fontSize8, FontStyle.Regular)
        End With

        ppsInfoText = New System.Windows.Forms.TextBox
        ppsTab.Controls.Add(ppsInfoText)
        With ppsInfoText
            .Multiline = True
            .ScrollBars = System.Windows.Forms.ScrollBars.Vertical
            .ReadOnly = True
            .TabStop = False
            .Font = New System.Drawing.Font("Courier New", frmGlobal.fontSize8, FontStyle.Regular)
        End With

        tps1InfoText = New System.Windows.Forms.TextBox
        tps1Tab.Controls.Add(tps1InfoText)
        With tps1InfoText
            .Multiline = True
            .ScrollBars = System.Windows.Forms.ScrollBars.Vertical
            .ReadOnly = True
            .TabStop = False
            .Font = New System.Drawing.Font("Courier New", frmGlobal.fontSize8, FontStyle.Regular)
        End With

        tps2InfoText = New System.Windows.Forms.TextBox
        tps2Tab.Controls.Add(tps2InfoText)
        With tps2InfoText
            .Multiline = True
            .ScrollBars = System.Windows.Forms.ScrollBars.Vertical
            .ReadOnly = True
            .TabStop = False
            .Font = New System.Drawing.Font("Courier New", frmGlobal.fontSize8, FontStyle.Regular)
        End With
        'setup frames
        calFrame = New MyFrameBox
        setupTab.Controls.Add(calFrame)
        calFrame.Text = "PPS Percent to Desired TPS Percent"

        ' Each calibration frame gets a one-row, eleven-column grid with one column per setpoint
        ' that loadData copies in; the Tag lets the shared handlers find the grid's index.
        For i = 0 To UBound(frame)
            frame(i) = New MyFrameBox
            calFrame.Controls.Add(frame(i))

            myGrid(i) = New simpleGrid
            frame(i).Controls.Add(myGrid(i))
            With myGrid(i)
                .Tag = i
                .RowCount = 1
                .ColumnCount = 11
                .Location = New Point(10, 20)
                .Visible = True
                ' All three grids share these handlers. GotFocus records which grid is active,
                ' CellBeginEdit captures the selected region, and CellEndEdit applies the typed
                ' value to that region.
                AddHandler .GotFocus, AddressOf myGridGotFocus
                AddHandler .CellBeginEdit, AddressOf myGridBeginEdit
                AddHandler .CellEndEdit, AddressOf myGridEndEdit
            End With
        Next i

        frame(0).Text = "Desired TPS Percent - ETC #1"
        frame(1).Text = "Desired TPS Percent - ETC #2"
        frame(2).Text = "PPS Percent"

        For i = 0 To UBound(myTrackBar)
            myTrackBar(i) = New TrackBar
            Controls.Add(myTrackBar(i))
            With myTrackBar(i)
                .Orientation = Orientation.Horizontal
                .TickStyle = TickStyle.Both
                .Value = 0
                .Tag = i
                .TickFrequency = 10
                .SmallChange = 1
                .LargeChange = 10
                ' The -100 to 100 range is stored as-is in etcOpenLoopVoltage, and updateForm
                ' treats it as a percent of battery voltage.
                .Minimum = -100
                .Maximum = 100
                .Font = New System.Drawing.Font("Arial", frmGlobal.fontSize10, FontStyle.Regular)
                .Visible = True
                .Width = 180
            End With
            myTrackBarLabel(i) = New Label
            Controls.Add(myTrackBarLabel(i))
            With myTrackBarLabel(i)
                .AutoSize = True
                .Font = New System.Drawing.Font("Arial", frmGlobal.fontSize9, FontStyle.Regular)
            End With

            ' The handler is attached after Value is set to 0, so the initial value does not raise
            ' it.
            AddHandler myTrackBar(i).ValueChanged, AddressOf myTrackBarValueChanged
        Next

        'setup mode radio button
        For i = 0 To UBound(modeRadioButton)
            modeRadioButton(i) = New RadioButton
            Controls.Add(modeRadioButton(i))
            With modeRadioButton(i)
                .AutoSize = True
            End With

            ' Both buttons share one handler; setting either button's Checked, whether by the user
            ' or by loadData, runs updateManualMode.
            AddHandler modeRadioButton(i).CheckedChanged, AddressOf modeRadioButtonCheckedChanged
        Next i

        modeRadioButton(0).Text = "Mode: Manual"
        modeRadioButton(1).Text = "Mode: TPS Control"


        ' The sections must exist in this order before moveWindow, which positions them relative
        ' to each other. setupLabels needs the three sensor grids that the sensor and pedal
        ' sections create.
        setupSensorFrame()
        setupAutoFill()
        setupPpsFrame()
        setupControlFrame()
        setupLabels()

        ' Sets the trackbar label texts from the stored open-loop values, so the labels have a
        ' size before moveWindow stacks the trackbars under them.
        updateForm()
    End Sub

    ''' <summary>
    ''' Builds the infoText summary: a PPS block whenever either channel is enabled, plus one TPS
    ''' block for each enabled channel, each decoded by decodeSensorStatusConfig. With no channel
    ''' enabled the box is emptied.
    ''' </summary>
    Private Sub updateInfoText()
        Dim message As String

        message = ""

        If frmGlobal.engineData.etcEnable(0) > 0 Or frmGlobal.engineData.etcEnable(1) > 0 Then

            ' Each block is a header line followed by decoded lines that each end in a line break,
            ' so the blocks join without extra separators.
            message = "---- PPS ----" & vbCrLf & decodeSensorStatusConfig(frmGlobal.realTimeData.etcPpsSensorStatus, frmGlobal.realTimeData.etcPpsConfigStatus)

            If frmGlobal.engineData.etcEnable(0) > 0 Then
                message = message + "---- TPS #1 ----" & vbCrLf & decodeSensorStatusConfig(frmGlobal.realTimeData.etcTps1SensorStatus, frmGlobal.realTimeData.etcTps1ConfigStatus)
            End If

            If frmGlobal.engineData.etcEnable(1) > 0 Then
                message = message + "---- TPS #2 ----" & vbCrLf & decodeSensorStatusConfig(frmGlobal.realTimeData.etcTps2SensorStatus, frmGlobal.realTimeData.etcTps2ConfigStatus)
            End If
        Else
            message = ""
        End If

        infoText.Text = message
    End Sub


    ''' <summary>
    ''' Compares the signs of the 100%-minus-0% spans of sensors 0 and 1, then of sensors 2 and 3,
    ''' after converting each difference to Short. When both spans in a pair share a sign, a line is
    ''' appended to a local message.
    ''' </summary>
    Private Sub junk()
        Dim slope1 As Single
        Dim slope2 As Single

        Dim message As String = ""

        slope1 = CType(frmGlobal.engineData.etcTps100Percent(0) - frmGlobal.engineData.etcTps0Percent(0), Short)
        slope2 = CType(frmGlobal.engineData.etcTps100Percent(1) - frmGlobal.engineData.etcTps0Percent(1), Short)

        If slope1 > 0 And slope2 > 0 Then
            message = message + "TPS sensor slope the same" & vbCrLf
        End If

        If slope1 < 0 And slope2 < 0 Then
            message = message + "TPS sensor slope the same" & vbCrLf
        End If

        slope1 = CType(frmGlobal.engineData.etcTps100Percent(2) - frmGlobal.engineData.etcTps0Percent(2), Short)
        slope2 = CType(frmGlobal.engineData.etcTps100Percent(3) - frmGlobal.engineData.etcTps0Percent(3), Short)

        If slope1 > 0 And slope2 > 0 Then
            message = message + "PPS sensor slope the same" & vbCrLf
        End If

        If slope1 < 0 And slope2 < 0 Then
            message = message + "PPS sensor slope the same" & vbCrLf
        End If
    End Sub

    ''' <summary>
    ''' Builds the four gain boxes inside the Control frame on the setup tab. It also creates the
    ''' two large buttons, which are added to the form itself rather than to the frame.
    ''' </summary>
    Private Sub setupControlFrame()
        Dim a As Integer


        controlFrame = New MyFrameBox
        setupTab.Controls.Add(controlFrame)
        controlFrame.Text = "Control"

        For a = 0 To UBound(controlText)
            controlText(a) = New MyTextBox
            controlFrame.Controls.Add(controlText(a))
            With controlText(a)
                .myFormat = "F0"
                ' These MyTextBox properties set the gain format and limits; controlTextLostFocus
                ' later converts the entry to a whole Short.
                .myMinValue = -100
                .myMaxValue = 100
                .Width = 60
                .TextAlign = HorizontalAlignment.Center
                .Tag = a
                AddHandler .LostFocus, AddressOf controlTextLostFocus
            End With

            controlLabel(a) = New Label
            controlFrame.Controls.Add(controlLabel(a))
            With controlLabel(a)
                .AutoSize = True
            End With
        Next a

        controlLabel(0).Text = "ETC #1: P Gain"
        controlLabel(1).Text = "ETC #1: I Gain"

        controlLabel(2).Text = "ETC #2: P Gain"
        controlLabel(3).Text = "ETC #2: I Gain"

        disableButton = New System.Windows.Forms.Button
        Controls.Add(disableButton)
        ' The disable button's text and color are set later by setupDisableButton.
        AddHandler disableButton.Click, AddressOf disableButtonClick

        clearButton = New System.Windows.Forms.Button
        Controls.Add(clearButton)
        With clearButton
            .Text = "Clear Errors"
            AddHandler .Click, AddressOf clearButtonClick
        End With

    End Sub

    ''' <summary>
    ''' Builds the four TPS sensor frames, two on each channel tab. Each frame has a type combo, a
    ''' filter combo and four label/text-box rows, and the method then builds the reading grids for
    ''' both TPS tabs. Combo and text-box Tags carry the sensor index that the shared handlers use.
    ''' </summary>
    Private Sub setupSensorFrame()
        Dim i As Integer
        Dim j As Integer
        Dim offset As Integer

        For i = 0 To UBound(sensorFrame)
            sensorFrame(i) = New MyFrameBox
        Next i

        sensorFrame(0).Text = "ETC #1 TPS A  (1A)"
        sensorFrame(1).Text = "ETC #1 TPS B  (1B)"
        tps1Tab.Controls.Add(sensorFrame(0))
        tps1Tab.Controls.Add(sensorFrame(1))

        sensorFrame(2).Text = "ETC #2 TPS A  (2A)"
        sensorFrame(3).Text = "ETC #2 TPS B  (2B)"
        tps2Tab.Controls.Add(sensorFrame(2))
        tps2Tab.Controls.Add(sensorFrame(3))

        For i = 0 To UBound(sensorCombo)
            sensorCombo(i) = New MyComboBox
            sensorFrame(i).Controls.Add(sensorCombo(i))
            With sensorCombo(i)
                .MyFormatFlag = TextFormatFlags.HorizontalCenter
                .Items.Clear()

                ' The item order must match the numeric sensor-type codes, because loadData sets
                ' SelectedIndex straight from etcTpsType and the handler stores SelectedIndex back
                ' as the type.
                For j = 0 To UBound(frmGlobal.etcSensorTypeArray)
                    .Items.Add(frmGlobal.etcSensorTypeArray(j))
                Next j
                .Tag = i
            End With

            sensorComboLabel(i) = New Label
            sensorFrame(i).Controls.Add(sensorComboLabel(i))
            With sensorComboLabel(i)
                .AutoSize = True
                .TextAlign = ContentAlignment.MiddleCenter
                .Text = "Type: "
            End With

            AddHandler sensorCombo(i).SelectedIndexChanged, AddressOf sensorComboSelectedIndexChanged
        Next i

        For i = 0 To UBound(sensorFilterCombo)
            sensorFilterCombo(i) = New MyComboBox
            sensorFrame(i).Controls.Add(sensorFilterCombo(i))
            With sensorFilterCombo(i)
                .MyFormatFlag = TextFormatFlags.HorizontalCenter
                .Items.Clear()
                For j = 0 To UBound(frmGlobal.filterTypeArray)
                    .Items.Add(frmGlobal.filterTypeArray(j))
                Next j
                .Tag = i
            End With
            AddHandler sensorFilterCombo(i).SelectedIndexChanged, AddressOf sensorFilterComboSelectedIndexChanged

            sensorFilterLabel(i) = New Label
            sensorFrame(i).Controls.Add(sensorFilterLabel(i))
            With sensorFilterLabel(i)
                .AutoSize = True
                .TextAlign = ContentAlignment.MiddleCenter
                .Text = "Filter "
            End With
        Next i

        ' offset picks the frame for text box i: indices 0–3 go to frame 0, 4–7 to frame 1, 8–11
        ' to frame 2 and 12–15 to frame 3, which gives the sensor * 4 + field layout.
        offset = 0
        For i = 0 To 15
            sensorLabel(i) = New Label
            sensorText(i) = New MyTextBox

            If i = DATA_ROW_TPS_VOLTAGE_B Then
                offset = 1
            End If

            If i = 8 Then
                offset = 2
            End If

            If i = 12 Then
                offset = 3
            End If

            sensorFrame(offset).Controls.Add(sensorLabel(i))
            sensorFrame(offset).Controls.Add(sensorText(i))

            With sensorLabel(i)
                .AutoSize = True
            End With

            With sensorText(i)
                .Width = 75
                ' These are starting values; loadData switches the format to F2 for analog sensors
                ' and F1 for PWM sensors.
                .myFormat = "F2"
                .myMinValue = 0
                .myMaxValue = 100
                .TextAlign = HorizontalAlignment.Center
                .Tag = i
                AddHandler sensorText(i).LostFocus, AddressOf sensorTextLostFocus
            End With
        Next i

        ' Fills the label texts now so the AutoSize labels have a size before moveWindow places
        ' them.
        updateSensorLabels()


        ' Same fixed-size display layout as dataGrid with a wider value column: 7 rows give 175
        ' pixels of height and the columns (120 + 1) + (140 + 1) give 262 pixels of width.
        tps1SensorGrid = New simpleGrid
        tps1Tab.Controls.Add(tps1SensorGrid)
        With tps1SensorGrid

            .RowCount = 7
            .ColumnCount = 2

            .RowHeadersVisible = False
            .ColumnHeadersVisible = False
            .Visible = True
            .ScrollBars = ScrollBars.None
            .Enabled = False

            Dim rowHeight As Integer
            Dim colWidth As Integer

            rowHeight = 0
            For i = 0 To .RowCount - 1
                .Rows(i).Height = 24
                rowHeight = rowHeight + .Rows(i).Height + 1
            Next i

            .Columns(0).Width = 120
            .Columns(1).Width = 140

            colWidth = 0
            For i = 0 To .ColumnCount - 1
                colWidth = colWidth + .Columns(i).Width + 1
            Next i

            .ClearSelection()
            .Size = New Point(colWidth, rowHeight)


            For i = 0 To .ColumnCount - 1
                For j = 0 To .RowCount - 1
                    .Item(i, j).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .Item(i, j).Style.Format = "F0"
                    .Item(i, j).Style.BackColor = Color.Blue
                    .Item(i, j).Style.ForeColor = Color.White
                    .Item(i, j).Style.Font = New System.Drawing.Font("Arial", frmGlobal.fontSize10, FontStyle.Regular)
                    .Item(i, j).Style.SelectionBackColor = .Item(i, j).Style.BackColor
                    .Item(i, j).Style.SelectionForeColor = .Item(i, j).Style.ForeColor
                Next j
            Next i

        End With

        tps2SensorGrid = New simpleGrid
        tps2Tab.Controls.Add(tps2SensorGrid)
        With tps2SensorGrid

            .RowCount = 7
            .ColumnCount = 2

            .RowHeadersVisible = False
            .ColumnHeadersVisible = False
            .Visible = True
            .ScrollBars = ScrollBars.None
            .Enabled = False

            Dim rowHeight As Integer
            Dim colWidth As Integer

            rowHeight = 0
            For i = 0 To .RowCount - 1
                .Rows(i).Height = 24
                rowHeight = rowHeight + .Rows(i).Height + 1
            Next i

            .Columns(0).Width = 120
            .Columns(1).Width = 140

            colWidth = 0
            For i = 0 To .ColumnCount - 1
                colWidth = colWidth + .Columns(i).Width + 1
            Next i

            .ClearSelection()
            .Size = New Point(colWidth, rowHeight)


            For i = 0 To .ColumnCount - 1
                For j = 0 To .RowCount - 1
                    .Item(i, j).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .Item(i, j).Style.Format = "F0"
                    .Item(i, j).Style.BackColor = Color.Blue
                    .Item(i, j).Style.ForeColor = Color.White
                    .Item(i, j).Style.Font = New System.Drawing.Font("Arial", frmGlobal.fontSize10, FontStyle.Regular)
                    .Item(i, j).Style.SelectionBackColor = .Item(i, j).Style.BackColor
                    .Item(i, j).Style.SelectionForeColor = .Item(i, j).Style.ForeColor
                Next j
            Next i

        End With
    End Sub

    ''' <summary>
    ''' Builds the two pedal sensor frames on the pedal tab in the same way as the TPS frames. The
    ''' combos carry Tags 0–1 and the text boxes Tags 0–7, and the method then builds the pedal
    ''' reading grid.
    ''' </summary>
    Private Sub setupPpsFrame()

        Dim i As Integer
        Dim j As Integer
        Dim offset As Integer

        For i = 0 To UBound(ppsFrame)
            ppsFrame(i) = New MyFrameBox
            ppsTab.Controls.Add(ppsFrame(i))
        Next i

        ppsFrame(0).Text = "PPS A"
        ppsFrame(1).Text = "PPS B"


        For i = 0 To UBound(ppsCombo)
            ppsCombo(i) = New MyComboBox
            ppsFrame(i).Controls.Add(ppsCombo(i))
            With ppsCombo(i)
                .MyFormatFlag = TextFormatFlags.HorizontalCenter
                .Items.Clear()

                For j = 0 To UBound(frmGlobal.etcSensorTypeArray)
                    .Items.Add(frmGlobal.etcSensorTypeArray(j))
                Next j
                .Tag = i
            End With

            AddHandler ppsCombo(i).SelectedIndexChanged, AddressOf ppsComboSelectedIndexChanged

            ppsComboLabel(i) = New Label
            ppsFrame(i).Controls.Add(ppsComboLabel(i))
            With ppsComboLabel(i)
                .AutoSize = True
                .TextAlign = ContentAlignment.MiddleCenter
                .Text = "Type: "
            End With
        Next i


        For i = 0 To UBound(ppsFilterCombo)
            ppsFilterCombo(i) = New MyComboBox
            ppsFrame(i).Controls.Add(ppsFilterCombo(i))
            With ppsFilterCombo(i)
                .MyFormatFlag = TextFormatFlags.HorizontalCenter
                .Items.Clear()

                For j = 0 To UBound(frmGlobal.filterTypeArray)
                    .Items.Add(frmGlobal.filterTypeArray(j))
                Next j
                .Tag = i
            End With
            AddHandler ppsFilterCombo(i).SelectedIndexChanged, AddressOf ppsFilterComboSelectedIndexChanged

            ppsFilterLabel(i) = New Label
            ppsFrame(i).Controls.Add(ppsFilterLabel(i))
            With ppsFilterLabel(i)
                .AutoSize = True
                .TextAlign = ContentAlignment.MiddleCenter
                .Text = "Filter "
            End With
        Next i


        offset = 0
        For i = 0 To 7
            ppsLabel(i) = New Label
            ppsText(i) = New MyTextBox

            ' Text boxes 0–3 go to PPS A and 4–7 go to PPS B.
            If i = DATA_ROW_TPS_VOLTAGE_B Then
                offset = 1
            End If

            If i = 8 Then
                offset = 2
            End If

            If i = 12 Then
                offset = 3
            End If

            ppsFrame(offset).Controls.Add(ppsLabel(i))
            ppsFrame(offset).Controls.Add(ppsText(i))

            With ppsLabel(i)
                .AutoSize = True
            End With

            With ppsText(i)
                .Width = 75
                .myFormat = "F2"
                .myMinValue = 0
                .myMaxValue = 100
                .TextAlign = HorizontalAlignment.Center
                .Tag = i
                AddHandler ppsText(i).LostFocus, AddressOf ppsTextLostFocus
            End With
        Next i

        ' Label texts are set before layout for the same AutoSize reason as in setupSensorFrame.
        updatePpsLabels()

        ppsSensorGrid = New simpleGrid
        ppsTab.Controls.Add(ppsSensorGrid)
        With ppsSensorGrid

            .RowCount = 7
            .ColumnCount = 2

            .RowHeadersVisible = False
            .ColumnHeadersVisible = False
            .Visible = True
            .ScrollBars = ScrollBars.None
            .Enabled = False

            Dim rowHeight As Integer
            Dim colWidth As Integer

            rowHeight = 0
            For i = 0 To .RowCount - 1
                .Rows(i).Height = 24
                rowHeight = rowHeight + .Rows(i).Height + 1
            Next i

            .Columns(0).Width = 120
            .Columns(1).Width = 140

            colWidth = 0
            For i = 0 To .ColumnCount - 1
                colWidth = colWidth + .Columns(i).Width + 1
            Next i

            .ClearSelection()
            .Size = New Point(colWidth, rowHeight)


            For i = 0 To .ColumnCount - 1
                For j = 0 To .RowCount - 1
                    .Item(i, j).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .Item(i, j).Style.Format = "F0"
                    .Item(i, j).Style.BackColor = Color.Blue
                    .Item(i, j).Style.ForeColor = Color.White
                    .Item(i, j).Style.Font = New System.Drawing.Font("Arial", frmGlobal.fontSize10, FontStyle.Regular)
                    .Item(i, j).Style.SelectionBackColor = .Item(i, j).Style.BackColor
                    .Item(i, j).Style.SelectionForeColor = .Item(i, j).Style.ForeColor
                Next j
            Next i

        End With
    End Sub

    ''' <summary>
    ''' Writes the fixed label column of each grid. updateOutputs depends on these texts: when
    ''' offline, a row with an empty label is treated as a spacer and kept blank.
    ''' </summary>
    Sub setupLabels()
        dataGrid.Item(0, 0).Value = "Status"
        dataGrid.Item(0, 1).Value = "Mode"
        dataGrid.Item(0, 2).Value = "PPS"

        dataGrid.Item(0, 4).Value = "TPS #1"
        dataGrid.Item(0, 8).Value = "TPS #2"

        dataGrid.Item(0, 5).Value = "Desired TPS #1"
        dataGrid.Item(0, 9).Value = "Desired TPS #2"

        dataGrid.Item(0, 6).Value = "ETC #1"
        dataGrid.Item(0, 10).Value = "ETC #2"

        dataGrid.Item(0, 12).Value = "System Status"
        dataGrid.Item(0, 13).Value = "Battery"

        'TPS #1
        tps1SensorGrid.Item(0, 0).Value = "Voltage (1A)"
        tps1SensorGrid.Item(0, 1).Value = "Percent (1A)"

        tps1SensorGrid.Item(0, 4).Value = "Voltage (1B)"
        tps1SensorGrid.Item(0, 5).Value = "Percent (1B)"

        'TPS #2
        tps2SensorGrid.Item(0, 0).Value = "Voltage (2A)"
        tps2SensorGrid.Item(0, 1).Value = "Percent (2A)"

        tps2SensorGrid.Item(0, 4).Value = "Voltage (2B)"
        tps2SensorGrid.Item(0, 5).Value = "Percent (2B)"

        'PPS
        ppsSensorGrid.Item(0, 0).Value = "Voltage (A)"
        ppsSensorGrid.Item(0, 1).Value = "Percent (A)"

        ppsSensorGrid.Item(0, 4).Value = "Voltage (B)"
        ppsSensorGrid.Item(0, 5).Value = "Percent (B)"
    End Sub

    ''' <summary>
    ''' Refreshes every live value. It first asks frmEthernet.ReadEtcRealTime for fresh data, then
    ''' formats frmGlobal.realTimeData into dataGrid and into the grid and text box of the visible
    ''' tab. When the ECU is offline every labelled value becomes "--" and the method stops there.
    ''' </summary>
    Sub updateOutputs()
        Dim ppsAString As String
        Dim ppsBString As String
        Dim statusText As String
        Dim row As Integer
        Dim rowPps As Integer
        Dim rowTps1 As Integer
        Dim rowTps2 As Integer
        Dim temp As Single

        frmEthernet.ReadEtcRealTime()
        ' For a PWM pedal input the reading is multiplied by 100 and shown as a duty-cycle
        ' percent, so 0.375 becomes 37.5 %; other types show volts with two decimals. The label in
        ' column 0 is switched to match the type.
        If frmGlobal.engineData.etcPpsType(0) = frmGlobal.ETC_SENSOR_TYPE_PWM Then
            ppsSensorGrid.Item(0, 0).Value = "Duty Cycle (A)"
            temp = frmGlobal.realTimeData.etcPpsAunits * 100
            ppsAString = temp.ToString("F1") & " %"
        Else
            ppsSensorGrid.Item(0, 0).Value = "Voltage (A)"
            ppsAString = frmGlobal.realTimeData.etcPpsAunits.ToString("F2") & " V"
        End If

        If frmGlobal.engineData.etcPpsType(1) = frmGlobal.ETC_SENSOR_TYPE_PWM Then
            ppsSensorGrid.Item(0, 4).Value = "Duty Cycle (B)"
            temp = frmGlobal.realTimeData.etcPpsBunits * 100
            ppsBString = temp.ToString("F1") & " %"
        Else
            ppsSensorGrid.Item(0, 4).Value = "Voltage (B)"
            ppsBString = frmGlobal.realTimeData.etcPpsBunits.ToString("F2") & " V"
        End If

        ' When offline, labelled rows show "--" and spacer rows stay blank. Comparing the Object
        ' cell value with an empty string also treats a cell that was never set as empty.
        If (frmGlobal.ecuOnline = False) Then
            For row = 0 To dataGrid.RowCount - 1
                If dataGrid.Item(0, row).Value = "" Then
                    dataGrid.Item(1, row).Value = ""
                Else
                    dataGrid.Item(1, row).Value = "--"
                End If
            Next row

            For rowPps = 0 To ppsSensorGrid.RowCount - 1
                If ppsSensorGrid.Item(0, rowPps).Value = "" Then
                    ppsSensorGrid.Item(1, rowPps).Value = ""
                Else
                    ppsSensorGrid.Item(1, rowPps).Value = "--"
                End If
            Next rowPps

            For rowTps1 = 0 To tps1SensorGrid.RowCount - 1
                If tps1SensorGrid.Item(0, rowTps1).Value = "" Then
                    tps1SensorGrid.Item(1, rowTps1).Value = ""
                Else
                    tps1SensorGrid.Item(1, rowTps1).Value = "--"
                End If
            Next rowTps1

            For rowTps2 = 0 To tps2SensorGrid.RowCount - 1
                If tps2SensorGrid.Item(0, rowTps2).Value = "" Then
                    tps2SensorGrid.Item(1, rowTps2).Value = ""
                Else
                    tps2SensorGrid.Item(1, rowTps2).Value = "--"
                End If
            Next rowTps2
            ' Exiting here skips the enabled and disabled branches, so the grids keep the "--"
            ' texts until the ECU is online again.
            Exit Sub
        End If


        ' Values are shown only when at least one channel is enabled; otherwise only the mode and
        ' status cells are set and the other value cells keep their last text.
        If frmGlobal.engineData.etcEnable(0) > 0 Or frmGlobal.engineData.etcEnable(1) > 0 Then
            statusText = ""

            If frmGlobal.engineData.etcMode = frmGlobal.ETC_MODE_MANUAL Then
                dataGrid.Item(1, 1).Value = "Manual"
            Else
                dataGrid.Item(1, 1).Value = "TPS Control"
            End If

            If frmGlobal.realTimeData.etcOnlineFlag > 0 Then
                dataGrid.Item(1, 0).Value = "Online"
            Else
                dataGrid.Item(1, 0).Value = "Offline"
            End If

            ' A nonzero sensor status replaces the reading with "Error"; the decoded reasons
            ' appear in the info boxes.
            If frmGlobal.realTimeData.etcPpsSensorStatus = 0 Then
                dataGrid.Item(1, 2).Value = frmGlobal.realTimeData.etcPpsPercent.ToString("F1") & " %"
            Else
                dataGrid.Item(1, 2).Value = "Error"
            End If

            dataGrid.Item(1, 5).Value = frmGlobal.realTimeData.etc1TpsDesiredPercent.ToString("F1") & " %"
            dataGrid.Item(1, 9).Value = frmGlobal.realTimeData.etc2TpsDesiredPercent.ToString("F1") & " %"

            If frmGlobal.realTimeData.etcTps1SensorStatus = 0 Then
                dataGrid.Item(1, 4).Value = frmGlobal.realTimeData.etc1TpsPercent.ToString("F1") & " %"
            Else
                dataGrid.Item(1, 4).Value = "Error"
            End If

            dataGrid.Item(1, 6).Value = frmGlobal.realTimeData.etc1ControlVoltage.ToString("F1") & " V"

            ' The system status byte is shown as hex through frmGlobal.hex1 rather than decoded.
            dataGrid.Item(1, 12).Value = frmGlobal.hex1(frmGlobal.realTimeData.etcSystemStatus)
            dataGrid.Item(1, 13).Value = frmGlobal.realTimeData.etcBattery.ToString("F1") & " V"

            If frmGlobal.realTimeData.etcTps2SensorStatus = 0 Then
                dataGrid.Item(1, 8).Value = frmGlobal.realTimeData.etc2TpsPercent.ToString("F1") & " %"
            Else
                dataGrid.Item(1, 8).Value = "Error"
            End If
            dataGrid.Item(1, 10).Value = frmGlobal.realTimeData.etc2ControlVoltage.ToString("F1") & " V"

            ' Only the visible tab's grid and info box are refreshed; a tab that is not selected
            ' keeps the values from the last time it was visible, and the setup tab has nothing to
            ' refresh.
            Select Case etcTabControl.SelectedTab.Tag
                Case TAB_TAG_SETUP

                Case TAB_TAG_PPS
                    'PPS
                    ppsSensorGrid.Item(1, 0).Value = ppsAString
                    ppsSensorGrid.Item(1, 4).Value = ppsBString
                    ppsSensorGrid.Item(1, 1).Value = frmGlobal.realTimeData.etcPpsApercent.ToString("F1") & " %"
                    ppsSensorGrid.Item(1, 5).Value = frmGlobal.realTimeData.etcPpsBpercent.ToString("F1") & " %"

                    ' The pedal status is decoded whenever this tab is visible, while the TPS tabs
                    ' show "Not Enabled" instead for a disabled channel.
                    ppsInfoText.Text = decodeSensorStatusConfig(frmGlobal.realTimeData.etcPpsSensorStatus, frmGlobal.realTimeData.etcPpsConfigStatus)

                Case TAB_TAG_TPS_1
                    'TPS 1
                    tps1SensorGrid.Item(1, 0).Value = frmGlobal.realTimeData.etcA1TpsUnits.ToString("F2") & " V"
                    tps1SensorGrid.Item(1, 4).Value = frmGlobal.realTimeData.etcB1TpsUnits.ToString("F2") & " V"
                    tps1SensorGrid.Item(1, 1).Value = frmGlobal.realTimeData.etcA1TpsPercent.ToString("F1") & " %"
                    tps1SensorGrid.Item(1, 5).Value = frmGlobal.realTimeData.etcB1TpsPercent.ToString("F1") & " %"

                    If frmGlobal.engineData.etcEnable(0) > 0 Then
                        tps1InfoText.Text = decodeSensorStatusConfig(frmGlobal.realTimeData.etcTps1SensorStatus, frmGlobal.realTimeData.etcTps1ConfigStatus)
                    Else
                        tps1InfoText.Text = "Not Enabled"
                    End If

                Case TAB_TAG_TPS_2
                    'TPS 2
                    tps2SensorGrid.Item(1, 0).Value = frmGlobal.realTimeData.etcA2TpsUnits.ToString("F2") & " V"
                    tps2SensorGrid.Item(1, 4).Value = frmGlobal.realTimeData.etcB2TpsUnits.ToString("F2") & " V"
                    tps2SensorGrid.Item(1, 1).Value = frmGlobal.realTimeData.etcA2TpsPercent.ToString("F1") & " %"
                    tps2SensorGrid.Item(1, 5).Value = frmGlobal.realTimeData.etcB2TpsPercent.ToString("F1") & " %"

                    If frmGlobal.engineData.etcEnable(1) > 0 Then
                        tps2InfoText.Text = decodeSensorStatusConfig(frmGlobal.realTimeData.etcTps2SensorStatus, frmGlobal.realTimeData.etcTps2ConfigStatus)
                    Else
                        tps2InfoText.Text = "Not Enabled"
                    End If
            End Select
            ' The form-level summary is refreshed on every online update, whichever tab is
            ' selected.
            updateInfoText()
        Else
            ' With both channels disabled, the mode cell says Not Enabled and the online cell says
            ' Unknown.
            dataGrid.Item(1, 1).Value = "Not Enabled"
            dataGrid.Item(1, 0).Value = "Unknown"
        End If
    End Sub
    ''' <summary>
    ''' Collects one indented line for each set bit, where status holds sensor-fault bits and config
    ''' holds setup bits. The two bytes reuse the values 1, 2 and 4 for different meanings, which is
    ''' safe only because each test reads its own byte. For example status 6 (bits 2 and 4) yields
    ''' the A and the B out-of-range-high lines.
    ''' </summary>
    Private Function decodeSensorStatusConfig(ByVal status As Byte, ByVal config As Byte) As String
        Dim statusHex As String
        Dim str As String = ""

        '------------------------------------------
        ' Sensor Status
        '------------------------------------------
        If status And ETC_SENSOR_BOUNDS_BIT Then
            str += "  Sensors Not Within 5% of Each Other" & vbCrLf
        End If

        If status And ETC_SENSOR_HIGH_A_BIT Then
            str += "  A - Out of Range High" & vbCrLf
        End If

        If status And ETC_SENSOR_HIGH_B_BIT Then
            str += "  B - Out of Range High" & vbCrLf
        End If

        If status And ETC_SENSOR_LOW_A_BIT Then
            str += "  A - Out of Range Low" & vbCrLf
        End If

        If status And ETC_SENSOR_LOW_B_BIT Then
            str += "  B - Out of Range Low" & vbCrLf
        End If

        '------------------------------------------------------
        ' Config Status
        '------------------------------------------------------
        If config And ETC_SENSOR_RANGE_A_BIT Then
            str += "  A - Difference Between Max and Min less that 2.5v" & vbCrLf
        End If

        If config And ETC_SENSOR_RANGE_B_BIT Then
            str += "  B - Difference Between Max and Min less then 2.5v" & vbCrLf
        End If

        If config And ETC_SENSOR_SLOPE_BIT Then
            str += "  Slope between Sensors the same" & vbCrLf
        End If

        If frmGlobal.superUserFlag Then
            statusHex = frmGlobal.hex1(status) & " " & frmGlobal.hex1(config)
        Else
            statusHex = ""
        End If

        ' With no bit set in either byte, the result is the single line " OK".
        If str = "" Then
            str = " OK" & vbCrLf
        End If

        decodeSensorStatusConfig = str
    End Function

    ''' <summary>
    ''' Returns the config byte as text through frmGlobal.hex1.
    ''' </summary>
    Private Function decodeSensorConfig(ByVal status As Byte) As String
        Dim configHex As String

        configHex = ""

        configHex = frmGlobal.hex1(status)

        decodeSensorConfig = configHex
    End Function

    ''' <summary>
    ''' Returns the status byte as text through frmGlobal.hex1.
    ''' </summary>
    Private Function decodeSensorStatus(ByVal status As Byte) As String
        Dim statusHex As String
        statusHex = ""

        statusHex = frmGlobal.hex1(status)

        decodeSensorStatus = statusHex
    End Function

    Private Sub moveTab()

    End Sub


    Private Sub frmThrottleByWire_Resize(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Resize
        If Not setupFlag Then
            moveTab()
        End If
    End Sub

    ''' <summary>
    ''' Lays out every control with absolute positions, chaining each one to the Bottom or Right of
    ''' the one before, so all controls must already exist and have their sizes. The tab control
    ''' starts at dataGrid.Right + 200, which leaves room for the mode buttons, the 180-pixel
    ''' trackbars and the action buttons placed at dataGrid.Right + 10.
    ''' </summary>
    Sub moveWindow()
        Dim xmargin As Integer
        Dim i As Integer

        enableCheckBox(0).Location = New Point(10, 10)
        enableCheckBox(1).Location = New Point(enableCheckBox(0).Right + 10, 10)

        dataGrid.Location = New Point(10, enableCheckBox(0).Bottom + 10)

        infoText.Location = New Point(10, dataGrid.Bottom + 10)
        infoText.Width = 300
        ' infoText starts 10 pixels under dataGrid, and its height is the client height minus
        ' dataGrid.Bottom minus 20, leaving a 10-pixel margin at the bottom.
        infoText.Height = Me.ClientSize.Height - dataGrid.Bottom - 20

        moveTab()

        'etcTabControl
        etcTabControl.Location = New Point(dataGrid.Right + 200, 10)
        ' The tab control is 10 pixels from the top and 20 pixels shorter than the client area;
        ' its 630-pixel width holds the 600-pixel calibration frame at x = 10.
        etcTabControl.Height = Me.ClientSize.Height - 20
        etcTabControl.Width = 630

        xmargin = 250

        '-----------------------------------------------------------
        ' Sensor Frame
        '-----------------------------------------------------------
        Dim frameWidth As Integer
        Dim frameHeight As Integer
        Dim row As Integer

        frameWidth = 250
        frameHeight = 170

        For i = 0 To UBound(sensorFrame)
            sensorFrame(i).Size = New Point(frameWidth, frameHeight)
        Next i

        '-------------------------------------------------------------
        ' Sensor Frame 0
        '--------------------------------------------------------------
        sensorFrame(0).Location = New Point(10, 10)
        ' Frames 0/1 and 2/3 sit on different tabs, so both pairs use the same coordinates.
        sensorFrame(1).Location = New Point(sensorFrame(0).Left, sensorFrame(0).Bottom + 10)

        '-------------------------------------------------------------
        ' Sensor Frame 1
        '--------------------------------------------------------------
        sensorFrame(2).Location = New Point(10, 10)
        sensorFrame(3).Location = New Point(sensorFrame(2).Left, sensorFrame(2).Bottom + 10)

        '------------------------------------------------------------
        ' Sensor Combos and Combo Labels
        '------------------------------------------------------------
        xmargin = sensorFrame(0).Width - sensorCombo(0).Width - 10
        For i = 0 To UBound(sensorCombo)
            sensorComboLabel(i).Location = New Point(10, 20)
            sensorCombo(i).Location = New Point(xmargin, 18)
        Next i

        '-----------------------------------------------------------
        ' Sensor Labels
        '------------------------------------------------------------
        row = 0
        ' One pass per sensor frame: i = 0, 4, 8 and 12 are the first text-box indices and row =
        ' 0–3 is the frame index. Each pass stacks four labels under the type combo, then the
        ' filter label and combo under them.
        For i = 0 To 12 Step 4
            sensorLabel(i).Location = New Point(10, sensorComboLabel(row).Bottom + 10)
            sensorLabel(i + 1).Location = New Point(10, sensorLabel(i).Bottom + 10)
            sensorLabel(i + 2).Location = New Point(10, sensorLabel(i + 1).Bottom + 10)
            sensorLabel(i + 3).Location = New Point(10, sensorLabel(i + 2).Bottom + 10)
            sensorFilterLabel(row).Location = New Point(10, sensorLabel(i + 3).Bottom + 10)

            sensorFilterCombo(row).Location = New Point(xmargin, sensorFilterLabel(row).Top)
            row = row + 1
        Next i

        '------------------------------------------------------------
        ' Sensor Text
        '------------------------------------------------------------
        xmargin = sensorFrame(0).Width - sensorText(0).Width - 10
        ' Each text box is right-aligned and raised 2 pixels so its text lines up with the label
        ' on the same row.
        For i = 0 To UBound(sensorText)
            sensorText(i).Location = New Point(xmargin, sensorLabel(i).Top - 2)
        Next i

        tps1SensorGrid.Location = New Point(sensorFrame(0).Right + 10, sensorFrame(0).Top)
        tps2SensorGrid.Location = New Point(sensorFrame(2).Right + 10, sensorFrame(2).Top)

        'etc mode button
        modeRadioButton(0).Location = New Point(dataGrid.Right + 10, 20)
        modeRadioButton(1).Location = New Point(modeRadioButton(0).Left, modeRadioButton(0).Bottom + 10)

        'etc manual control
        myTrackBarLabel(0).Location = New Point(modeRadioButton(0).Left, modeRadioButton(1).Bottom + 20)
        ' The trackbar column starts at the mode buttons' left edge and stacks label, trackbar,
        ' label and trackbar downward.
        myTrackBar(0).Location = New Point(modeRadioButton(0).Left, myTrackBarLabel(0).Bottom + 10)

        myTrackBarLabel(1).Location = New Point(modeRadioButton(0).Left, myTrackBar(0).Bottom + 20)
        myTrackBar(1).Location = New Point(modeRadioButton(0).Left, myTrackBarLabel(1).Bottom + 10)

        'etc calibration frames
        calFrame.Location = New Point(10, 20)
        ' The three 60-pixel frames sit at y = 20, 90 and 160, so the last one ends at 220, inside
        ' calFrame's 225-pixel height.
        calFrame.Size = New Point(600, 225)
        For i = 0 To UBound(frame)
            frame(i).Size = New Point(calFrame.Width - 20, 60)
        Next i

        'frame 0
        frame(0).Location = New Point(10, 20)
        frame(1).Location = New Point(frame(0).Left, frame(0).Bottom + 10)
        'frame 2
        frame(2).Location = New Point(frame(0).Left, frame(1).Bottom + 10)


        '----------------------------------------------------------
        ' PPS Frames
        '----------------------------------------------------------
        frameWidth = 250
        frameHeight = 170

        For i = 0 To UBound(ppsFrame)
            ppsFrame(i).Size = New Point(frameWidth, frameHeight)
        Next i

        '---------------------------------------------------------
        ' PPS Frame 0
        '--------------------------------------------------------------
        ppsFrame(0).Location = New Point(10, 10)
        ' PPS B lines up with TPS frame B because both frame sets are 170 pixels high and start at
        ' y = 10.
        ppsFrame(1).Location = New Point(10, sensorFrame(0).Bottom + 10)
        '-------------------------------------------------------------
        ' PPS Combo
        '--------------------------------------------------------------

        xmargin = ppsFrame(0).Width - ppsCombo(0).Width - 10
        For i = 0 To UBound(ppsCombo)
            ppsComboLabel(i).Location = New Point(10, 20)
            ppsCombo(i).Location = New Point(xmargin, 18)
        Next i

        '--------------------------------------------------------------
        ' PPS Labels
        '--------------------------------------------------------------
        row = 0
        ' Only two passes here, i = 0 and 4, one for each pedal frame.
        For i = 0 To 6 Step 4
            ppsLabel(i).Location = New Point(10, ppsComboLabel(row).Bottom + 10)
            ppsLabel(i + 1).Location = New Point(10, ppsLabel(i).Bottom + 10)
            ppsLabel(i + 2).Location = New Point(10, ppsLabel(i + 1).Bottom + 10)
            ppsLabel(i + 3).Location = New Point(10, ppsLabel(i + 2).Bottom + 10)
            ppsFilterLabel(row).Location = New Point(10, ppsLabel(i + 3).Bottom + 10)

            ppsFilterCombo(row).Location = New Point(xmargin, ppsFilterLabel(row).Top)
            row = row + 1
        Next i

        '--------------------------------------------------------------
        ' PPS Texts
        '--------------------------------------------------------------
        xmargin = ppsFrame(0).Width - ppsText(0).Width - 10
        For i = 0 To UBound(ppsText)
            ppsText(i).Location = New Point(xmargin, ppsLabel(i).Top - 2)
        Next i

        ppsSensorGrid.Location = New Point(ppsFrame(0).Right + 10, ppsFrame(0).Top)

        ppsInfoText.Location = New Point(ppsFrame(0).Right + 10, ppsFrame(1).Top)
        ppsInfoText.Width = ppsSensorGrid.Width
        ppsInfoText.Height = ppsFrame(1).Height

        tps1InfoText.Location = New Point(sensorFrame(0).Right + 10, sensorFrame(1).Top)
        tps1InfoText.Width = tps1SensorGrid.Width
        tps1InfoText.Height = sensorFrame(1).Height

        ' The TPS #2 info box uses the same coordinates as the TPS #1 box, because sensorFrame(2)
        ' and (3) sit at the same positions as (0) and (1) on their own tab.
        tps2InfoText.Location = New Point(sensorFrame(0).Right + 10, sensorFrame(1).Top)
        tps2InfoText.Width = tps1SensorGrid.Width
        tps2InfoText.Height = sensorFrame(1).Height

        '--------------------------------------------------
        ' Control Section
        '--------------------------------------------------
        controlFrame.Size = New Point(330, 100)
        controlLabel(0).Location = New Point(10, 20)
        controlLabel(1).Location = New Point(10, controlLabel(0).Bottom + 10)
        controlLabel(2).Location = New Point(175, 20)
        controlLabel(3).Location = New Point(175, controlLabel(2).Bottom + 10)

        For i = 0 To UBound(controlText)
            ' Each gain box sits 80 pixels to the right of its label and is raised by
            ' frmGlobal.LabelToTextBoxOffset so the texts line up.
            controlText(i).Location = New Point(controlLabel(i).Left + 80, controlLabel(i).Top - frmGlobal.LabelToTextBoxOffset)
        Next i

        ' Both buttons take the trackbar width and stack below the second trackbar.
        disableButton.Size = New Point(myTrackBar(0).Width, 50)
        xmargin = (controlFrame.Width - disableButton.Width) / 2
        disableButton.Location = New Point(myTrackBar(1).Left, myTrackBar(1).Bottom + 10)

        clearButton.Size = New Point(myTrackBar(0).Width, 50)
        xmargin = (controlFrame.Width - disableButton.Width) / 2
        clearButton.Location = New Point(myTrackBar(1).Left, disableButton.Bottom + 10)

        'auto fill
        afFrame.Location = New Point(calFrame.Left, calFrame.Bottom + 10)
        ' The auto-fill and control frames sit side by side under calFrame; afFrame's width is
        ' already set by setupAutoFill.
        controlFrame.Location = New Point(afFrame.Right + 10, calFrame.Bottom + 10)
    End Sub

    ''' <summary>
    ''' Copies frmGlobal.engineData into every editable control, converting stored ECU units to
    ''' display units and showing or hiding each sensor's fields by its type. It runs after most
    ''' edits, so the user sees the stored, converted value rather than the typed text. Assigning
    ''' Checked and SelectedIndex raises change events, but the checkbox and combo handlers compare
    ''' against engineData, so showing stored values again sends nothing.
    ''' </summary>
    Private Sub loadData()
        Dim specialCase As Boolean
        Dim i As Integer
        Dim j As Integer
        Dim tpsType As Byte
        Dim pedalType As Byte

        '------------------------------------------------------
        ' enable check box
        '------------------------------------------------------
        If frmGlobal.engineData.etcEnable(0) = 0 Then
            enableCheckBox(0).Checked = False
        Else
            enableCheckBox(0).Checked = True
        End If

        If frmGlobal.engineData.etcEnable(1) = 0 Then
            enableCheckBox(1).Checked = False
        Else
            enableCheckBox(1).Checked = True
        End If

        '------------------------------------------------------
        ' mode radio button
        '------------------------------------------------------
        If frmGlobal.engineData.etcMode = frmGlobal.ETC_MODE_MANUAL Then
            ' Only ETC_MODE_MANUAL checks the manual button; any other stored mode checks TPS
            ' Control.
            modeRadioButton(0).Checked = True
        Else
            modeRadioButton(1).Checked = True
        End If

        '-------------------------------------------------------
        ' Sensor Data
        '-------------------------------------------------------
        Dim row As Integer

        i = 0
        ' row steps through the first text-box index of each TPS sensor (0, 4, 8, 12) while i
        ' counts the sensors 0–3.
        For row = 0 To 12 Step 4
            tpsType = frmGlobal.engineData.etcTpsType(i)

            ' Analog sensors show their four stored values as volts with two decimals, and PWM
            ' sensors show them as percent with one decimal, using frmGlobal's converters. An
            ' undefined type hides the four rows and the filter controls. A type matching none of
            ' the three branches keeps the visibility left by the previous sensor.
            If tpsType = frmGlobal.ETC_SENSOR_TYPE_ANALOG Then
                sensorText(row).myValue = frmGlobal.EcuUnitsToVolts(frmGlobal.engineData.etcTps0Percent(i))
                sensorText(row + 1).myValue = frmGlobal.EcuUnitsToVolts(frmGlobal.engineData.etcTps100Percent(i))
                sensorText(row + 2).myValue = frmGlobal.EcuUnitsToVolts(frmGlobal.engineData.etcTpsLowRange(i))
                sensorText(row + 3).myValue = frmGlobal.EcuUnitsToVolts(frmGlobal.engineData.etcTpsHighRange(i))

                sensorText(row).myFormat = "F2"
                sensorText(row + 1).myFormat = "F2"
                sensorText(row + 2).myFormat = "F2"
                sensorText(row + 3).myFormat = "F2"

                specialCase = True
            ElseIf tpsType = frmGlobal.ETC_SENSOR_TYPE_PWM Then
                sensorText(row).myValue = frmGlobal.EcuUnitsToPercent(frmGlobal.engineData.etcTps0Percent(i))
                sensorText(row + 1).myValue = frmGlobal.EcuUnitsToPercent(frmGlobal.engineData.etcTps100Percent(i))
                sensorText(row + 2).myValue = frmGlobal.EcuUnitsToPercent(frmGlobal.engineData.etcTpsLowRange(i))
                sensorText(row + 3).myValue = frmGlobal.EcuUnitsToPercent(frmGlobal.engineData.etcTpsHighRange(i))

                sensorText(row).myFormat = "F1"
                sensorText(row + 1).myFormat = "F1"
                sensorText(row + 2).myFormat = "F1"
                sensorText(row + 3).myFormat = "F1"

                specialCase = True
            ElseIf tpsType = frmGlobal.ETC_SENSOR_TYPE_NOT_DEFINED Then
                specialCase = False
            End If

            For j = row To row + 3
                sensorText(j).Visible = specialCase
                sensorLabel(j).Visible = specialCase
            Next j

            sensorFilterLabel(i).Visible = specialCase
            sensorFilterCombo(i).Visible = specialCase

            i = i + 1

        Next row

        ' Text is written in a separate pass after both myValue and myFormat are set, so each box
        ' shows its value in the format chosen for its type.
        For i = 0 To UBound(sensorText)
            sensorText(i).Text = sensorText(i).myValue.ToString(sensorText(i).myFormat)
        Next i

        For i = 0 To UBound(sensorCombo)
            ' SelectedIndex comes straight from the stored type and filter codes, so those codes
            ' must be valid indexes into the item lists built from etcSensorTypeArray and
            ' filterTypeArray.
            sensorCombo(i).SelectedIndex = frmGlobal.engineData.etcTpsType(i)
            sensorFilterCombo(i).SelectedIndex = frmGlobal.engineData.etcTpsFilterType(i)
        Next i

        i = 0
        ' Same pass for the two pedal sensors: row = 0 and 4, with i = 0 and 1.
        For row = 0 To 6 Step 4
            pedalType = frmGlobal.engineData.etcPpsType(i)
            If pedalType = frmGlobal.ETC_SENSOR_TYPE_ANALOG Then
                ppsText(row).myValue = frmGlobal.EcuUnitsToVolts(frmGlobal.engineData.etcPps0Percent(i))
                ppsText(row + 1).myValue = frmGlobal.EcuUnitsToVolts(frmGlobal.engineData.etcPps100Percent(i))
                ppsText(row + 2).myValue = frmGlobal.EcuUnitsToVolts(frmGlobal.engineData.etcPpsLowRange(i))
                ppsText(row + 3).myValue = frmGlobal.EcuUnitsToVolts(frmGlobal.engineData.etcPpsHighRange(i))

                ppsText(row).myFormat = "F2"
                ppsText(row + 1).myFormat = "F2"
                ppsText(row + 2).myFormat = "F2"
                ppsText(row + 3).myFormat = "F2"

                specialCase = True
            ElseIf pedalType = frmGlobal.ETC_SENSOR_TYPE_PWM Then
                ppsText(row).myValue = frmGlobal.EcuUnitsToPercent(frmGlobal.engineData.etcPps0Percent(i))
                ppsText(row + 1).myValue = frmGlobal.EcuUnitsToPercent(frmGlobal.engineData.etcPps100Percent(i))
                ppsText(row + 2).myValue = frmGlobal.EcuUnitsToPercent(frmGlobal.engineData.etcPpsLowRange(i))
                ppsText(row + 3).myValue = frmGlobal.EcuUnitsToPercent(frmGlobal.engineData.etcPpsHighRange(i))

                ppsText(row).myFormat = "F1"
                ppsText(row + 1).myFormat = "F1"
                ppsText(row + 2).myFormat = "F1"
                ppsText(row + 3).myFormat = "F1"

                specialCase = True
            ElseIf pedalType = frmGlobal.ETC_SENSOR_TYPE_NOT_DEFINED Then
                specialCase = False
            End If

            For j = row To row + 3
                ppsText(j).Visible = specialCase
                ppsLabel(j).Visible = specialCase
            Next j

            ppsFilterLabel(i).Visible = specialCase
            ppsFilterCombo(i).Visible = specialCase

            i = i + 1
        Next row

        For i = 0 To UBound(ppsText)
            ppsText(i).Text = ppsText(i).myValue.ToString(ppsText(i).myFormat)
        Next i

        For i = 0 To UBound(ppsCombo)
            ppsCombo(i).SelectedIndex = frmGlobal.engineData.etcPpsType(i)
            ppsFilterCombo(i).SelectedIndex = frmGlobal.engineData.etcPpsFilterType(i)
        Next i

        '-----------------------------------------------------
        ' Cal Data
        '-----------------------------------------------------
        For i = 0 To UBound(frmGlobal.engineData.etcPpsSetpointArray)
            ' Each stored setpoint is shown through EcuUnitsToPwm with one decimal. The loop bound
            ' comes from etcPpsSetpointArray, so both TPS setpoint arrays must be at least as
            ' long.
            myGrid(2)(i, 0).Value = frmGlobal.EcuUnitsToPwm(frmGlobal.engineData.etcPpsSetpointArray(i)).ToString("F1")
            myGrid(0)(i, 0).Value = (frmGlobal.EcuUnitsToPwm(frmGlobal.engineData.etcTpsPrimarySetpointArray(i))).ToString("F1")
            myGrid(1)(i, 0).Value = (frmGlobal.EcuUnitsToPwm(frmGlobal.engineData.etcTpsSecondarySetpointArray(i))).ToString("F1")
        Next i

        ' Gains are stored and shown as plain numbers, with no unit conversion.
        controlText(0).myValue = frmGlobal.engineData.etcGainP(0)
        controlText(1).myValue = frmGlobal.engineData.etcGainI(0)
        controlText(2).myValue = frmGlobal.engineData.etcGainP(1)
        controlText(3).myValue = frmGlobal.engineData.etcGainI(1)

        For i = 0 To UBound(controlText)
            Me.controlText(i).Text = Me.controlText(i).myValue.ToString(controlText(i).myFormat())
        Next i

        ' Labels are refreshed last because a type change handled through loadData also changes
        ' which label set applies.
        updateSensorLabels()
        updatePpsLabels()
    End Sub

    ''' <summary>
    ''' Sets the four label texts of each TPS sensor from its type: blank for an undefined type,
    ''' voltage wording for analog and duty-cycle wording for PWM. Visibility is set separately in
    ''' loadData.
    ''' </summary>
    Sub updateSensorLabels()
        Dim offset As Integer
        Dim i As Integer
        Dim tpsType As Byte

        offset = 0
        For i = 0 To 3
            tpsType = frmGlobal.engineData.etcTpsType(i)
            If tpsType = frmGlobal.ETC_SENSOR_TYPE_NOT_DEFINED Then
                sensorLabel(offset).Text = ""
                sensorLabel(offset + 1).Text = ""
                sensorLabel(offset + 2).Text = ""
                sensorLabel(offset + 3).Text = ""
            ElseIf tpsType = frmGlobal.ETC_SENSOR_TYPE_ANALOG Then
                sensorLabel(offset).Text = "0% Pedal Voltage"
                sensorLabel(offset + 1).Text = "100% Pedal Voltage"
                sensorLabel(offset + 2).Text = "Low Out Of Range Limit (V)"
                sensorLabel(offset + 3).Text = "High Out Of Range Limit (V)"
            ElseIf tpsType = frmGlobal.ETC_SENSOR_TYPE_PWM Then
                sensorLabel(offset).Text = "0% Pedal Duty Cycle"
                sensorLabel(offset + 1).Text = "100% Pedal Duty Cycle"
                sensorLabel(offset + 2).Text = "Low Out of Range Duty Cycle"
                sensorLabel(offset + 3).Text = "High Out of Range Duty Cycle"
            End If

            offset = offset + 4
        Next i
    End Sub

    ''' <summary>
    ''' Same as updateSensorLabels, for the two pedal sensors and their eight labels.
    ''' </summary>
    Sub updatePpsLabels()
        Dim offset As Integer
        Dim i As Integer
        Dim tpsType As Byte

        offset = 0
        For i = 0 To 1
            tpsType = frmGlobal.engineData.etcPpsType(i)
            If tpsType = frmGlobal.ETC_SENSOR_TYPE_NOT_DEFINED Then
                ppsLabel(offset).Text = ""
                ppsLabel(offset + 1).Text = ""
                ppsLabel(offset + 2).Text = ""
                ppsLabel(offset + 3).Text = ""
            ElseIf tpsType = frmGlobal.ETC_SENSOR_TYPE_ANALOG Then
                ppsLabel(offset).Text = "0% Pedal Voltage"
                ppsLabel(offset + 1).Text = "100% Pedal Voltage"
                ppsLabel(offset + 2).Text = "Low Out Of Range Limit (V)"
                ppsLabel(offset + 3).Text = "High Out Of Range Limit (V)"
            ElseIf tpsType = frmGlobal.ETC_SENSOR_TYPE_PWM Then
                ppsLabel(offset).Text = "0% Pedal Duty Cycle"
                ppsLabel(offset + 1).Text = "100% Pedal Duty Cycle"
                ppsLabel(offset + 2).Text = "Low Out of Range Duty Cycle"
                ppsLabel(offset + 3).Text = "High Out of Range Duty Cycle"
            End If

            offset = offset + 4
        Next i
    End Sub

    ''' <summary>
    ''' When the Leave event fires, the disable toggle is reset to False and its code is sent again,
    ''' so the green-button state returns.
    ''' </summary>
    Private Sub frmEtc_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Leave
        disableState = False
        setupDisableButton()
    End Sub

    ''' <summary>
    ''' Sends one code for each state and updates the button to describe what the next click will
    ''' do: green while disableState is False, yellow while it is True.
    ''' </summary>
    Private Sub setupDisableButton()
        If disableState = False Then
            frmEthernet.WriteEtc(ETC_STATUS_TPS_BOUNDS)
            disableButton.BackColor = Color.LimeGreen
            disableButton.Text = "Click to disable error checks." & vbCrLf & "This can be helpful when tuning the controller."
        Else
            frmEthernet.WriteEtc(33)
            disableButton.BackColor = Color.Yellow
            disableButton.Text = "Click to enable error checks."
        End If
    End Sub

    ''' <summary>
    ''' Ignored until setup is complete; each click flips the state and sends the matching code.
    ''' </summary>
    Private Sub disableButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If setupFlag Then
            Exit Sub
        End If

        disableState = Not disableState
        setupDisableButton()
    End Sub

    Private Sub clearButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If setupFlag Then
            Exit Sub
        End If

        ' The five ORed flags add up to 31 (16 + 1 + 2 + 4 + 8), sent as one code.
        frmEthernet.WriteEtc(ETC_STATUS_CONTROL_ERROR Or ETC_STATUS_TPS_1_RANGE Or ETC_STATUS_TPS_2_RANGE Or ETC_STATUS_PPS_1_RANGE Or ETC_STATUS_PPS_2_RANGE)
    End Sub

    ''' <summary>
    ''' Writes one channel's enable flag when the box no longer matches engineData, sends code 0,
    ''' and lets setupEnable recolor the grids and show or hide that channel's status rows.
    ''' </summary>
    Private Sub enableCheckBoxCheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim enable As Byte
        Dim index As Integer

        ' The Tag is read first; during setup the handler returns before anything is compared.
        index = CType(sender, CheckBox).Tag
        If setupFlag Then
            Exit Sub
        End If

        If enableCheckBox(index).Checked = True Then
            enable = 1
        Else
            enable = 0
        End If

        ' The comparison means that assignments from loadData, which set the stored value, send
        ' nothing.
        If frmGlobal.engineData.etcEnable(index) <> enable Then
            frmGlobal.engineData.etcEnable(index) = enable
            frmEthernet.WriteEtc(0)
            setupEnable()
        End If

    End Sub


    ''' <summary>
    ''' Stores a new type for one TPS sensor and sends the code for its block (2, 4, 6 or 8 for
    ''' sensors 0–3). These are the same codes sensorTextLostFocus uses for that sensor's 0% and
    ''' 100% points; loadData then redisplays the stored values for the new type.
    ''' </summary>
    Private Sub sensorComboSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim tpsType As Integer
        Dim tpsIndex As Integer
        Dim specialCase As Boolean = False

        If setupFlag Then
            Exit Sub
        End If

        tpsIndex = CType(sender, MyComboBox).Tag


        ' SelectedIndex is used directly as the type code, matching the item order built from
        ' etcSensorTypeArray.
        tpsType = sensorCombo(tpsIndex).SelectedIndex
        If tpsType <> frmGlobal.engineData.etcTpsType(tpsIndex) Then
            frmGlobal.engineData.etcTpsType(tpsIndex) = tpsType

            Select Case tpsIndex
                Case 0
                    frmEthernet.WriteEtc(2)

                Case 1
                    frmEthernet.WriteEtc(4)

                Case 2
                    frmEthernet.WriteEtc(6)

                Case 3
                    frmEthernet.WriteEtc(8)

            End Select

            loadData()
        End If
    End Sub


    ''' <summary>
    ''' Stores a new filter type for one TPS sensor and sends code 3, 5, 7 or 9; sensorTextLostFocus
    ''' uses the same codes for that sensor's range limits.
    ''' </summary>
    Private Sub sensorFilterComboSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim filterType As Integer
        Dim filterIndex As Integer
        Dim specialCase As Boolean = False

        If setupFlag Then
            Exit Sub
        End If

        filterIndex = CType(sender, MyComboBox).Tag

        filterType = sensorFilterCombo(filterIndex).SelectedIndex

        If filterType <> frmGlobal.engineData.etcTpsFilterType(filterIndex) Then
            frmGlobal.engineData.etcTpsFilterType(filterIndex) = filterType
            Select Case filterIndex
                Case 0
                    frmEthernet.WriteEtc(3)

                Case 1
                    frmEthernet.WriteEtc(5)

                Case 2
                    frmEthernet.WriteEtc(7)

                Case 3
                    frmEthernet.WriteEtc(9)

            End Select

            loadData()
        End If
    End Sub

    ''' <summary>
    ''' Converts the edited value of one TPS field to ECU units, stores it in the matching
    ''' engineData array and sends the block code for that sensor; loadData then redisplays the
    ''' converted value. The Tag encodes sensor * 4 + field, so Tag 6 is sensor 1's low limit,
    ''' stored in etcTpsLowRange(1) and sent with code 5.
    ''' </summary>
    Private Sub sensorTextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim sensorIndex As Integer
        Dim arrayIndex As Integer
        Dim value As Single
        Dim etcValue As Short
        Dim myInfo As MyTextBox
        Dim changeFlag As Boolean = False

        If setupFlag Then
            Exit Sub
        End If

        myInfo = sender

        sensorIndex = CInt(myInfo.Tag)

        value = CSng(sensorText(sensorIndex).SingleValue)

        ' Integer division recovers the sensor, for example 13 \ 4 = 3.
        arrayIndex = sensorIndex \ 4

        ' The unit rule follows the stored sensor type: PWM values go through tpsToEcuUnits, which
        ' multiplies by 10, and all others go through frmGlobal.VoltsToEcuUnits with 5.0 as the
        ' second argument.
        If frmGlobal.engineData.etcTpsType(arrayIndex) = frmGlobal.ETC_SENSOR_TYPE_PWM Then
            etcValue = tpsToEcuUnits(value)
        Else
            etcValue = CShort(frmGlobal.VoltsToEcuUnits(value, 5.0F))
        End If

        ' Each case writes only when the converted value differs from the stored one, so leaving a
        ' box without editing sends nothing.
        Select Case sensorIndex
            Case 0
                If etcValue <> frmGlobal.engineData.etcTps0Percent(0) Then
                    frmGlobal.engineData.etcTps0Percent(0) = etcValue
                    frmEthernet.WriteEtc(2)
                    changeFlag = True
                End If
            Case 1
                If etcValue <> frmGlobal.engineData.etcTps100Percent(0) Then
                    frmGlobal.engineData.etcTps100Percent(0) = etcValue
                    frmEthernet.WriteEtc(2)
                    changeFlag = True
                End If
            Case 2
                If etcValue <> frmGlobal.engineData.etcTpsLowRange(0) Then
                    frmGlobal.engineData.etcTpsLowRange(0) = etcValue
                    frmEthernet.WriteEtc(3)
                    changeFlag = True
                End If
            Case 3
                If etcValue <> frmGlobal.engineData.etcTpsHighRange(0) Then
                    frmGlobal.engineData.etcTpsHighRange(0) = etcValue
                    frmEthernet.WriteEtc(3)
                    changeFlag = True
                End If

                '-------------------------------------------
            Case 4
                If etcValue <> frmGlobal.engineData.etcTps0Percent(1) Then
                    frmGlobal.engineData.etcTps0Percent(1) = etcValue
                    frmEthernet.WriteEtc(4)
                    changeFlag = True
                End If
            Case 5
                If etcValue <> frmGlobal.engineData.etcTps100Percent(1) Then
                    frmGlobal.engineData.etcTps100Percent(1) = etcValue
                    frmEthernet.WriteEtc(4)
                    changeFlag = True
                End If
            Case 6
                If etcValue <> frmGlobal.engineData.etcTpsLowRange(1) Then
                    frmGlobal.engineData.etcTpsLowRange(1) = etcValue
                    frmEthernet.WriteEtc(5)
                    changeFlag = True
                End If
            Case 7
                If etcValue <> frmGlobal.engineData.etcTpsHighRange(1) Then
                    frmGlobal.engineData.etcTpsHighRange(1) = etcValue
                    frmEthernet.WriteEtc(5)
                    changeFlag = True
                End If

                '-------------------------------------------
            Case 8
                If etcValue <> frmGlobal.engineData.etcTps0Percent(2) Then
                    frmGlobal.engineData.etcTps0Percent(2) = etcValue
                    frmEthernet.WriteEtc(6)
                    changeFlag = True
                End If
            Case 9
                If etcValue <> frmGlobal.engineData.etcTps100Percent(2) Then
                    frmGlobal.engineData.etcTps100Percent(2) = etcValue
                    frmEthernet.WriteEtc(6)
                    changeFlag = True
                End If
            Case 10
                If etcValue <> frmGlobal.engineData.etcTpsLowRange(2) Then
                    frmGlobal.engineData.etcTpsLowRange(2) = etcValue
                    frmEthernet.WriteEtc(7)
                    changeFlag = True
                End If
            Case 11
                If etcValue <> frmGlobal.engineData.etcTpsHighRange(2) Then
                    frmGlobal.engineData.etcTpsHighRange(2) = etcValue
                    frmEthernet.WriteEtc(7)
                    changeFlag = True
                End If

                '-------------------------------------------
            Case 12
                If etcValue <> frmGlobal.engineData.etcTps0Percent(3) Then
                    frmGlobal.engineData.etcTps0Percent(3) = etcValue
                    frmEthernet.WriteEtc(8)
                    changeFlag = True
                End If
            Case 13
                If etcValue <> frmGlobal.engineData.etcTps100Percent(3) Then
                    frmGlobal.engineData.etcTps100Percent(3) = etcValue
                    frmEthernet.WriteEtc(8)
                    changeFlag = True
                End If
            Case 14
                If etcValue <> frmGlobal.engineData.etcTpsLowRange(3) Then
                    frmGlobal.engineData.etcTpsLowRange(3) = etcValue
                    frmEthernet.WriteEtc(9)
                    changeFlag = True
                End If
            Case 15
                If etcValue <> frmGlobal.engineData.etcTpsHighRange(3) Then
                    frmGlobal.engineData.etcTpsHighRange(3) = etcValue
                    frmEthernet.WriteEtc(9)
                    changeFlag = True
                End If

            Case Else
                MsgBox("sensorTextLostFocus " & sensorIndex)
        End Select

        ' Reloads only after a real change, so the box shows the value as it is stored after the
        ' round trip through ECU units.
        If changeFlag Then
            loadData()
        End If

    End Sub

    ''' <summary>
    ''' Computes the bounding rectangle of the selected cells by scanning all of them; for example,
    ''' selected columns 2, 3 and 5 give selectedColMin 2 and selectedColMax 5. With no selection
    ''' the four fields keep their earlier values.
    ''' </summary>
    Private Sub FindMaxMinSelectedRegion(ByVal myGrid As simpleGrid)
        Dim selectedCells As Integer
        Dim index As Integer
        Dim row As Integer
        Dim col As Integer

        selectedCells = myGrid.GetCellCount(DataGridViewElementStates.Selected)
        If selectedCells <> 0 Then
            selectedRowMax = myGrid.SelectedCells(0).RowIndex
            selectedRowMin = myGrid.SelectedCells(0).RowIndex
            selectedColMax = myGrid.SelectedCells(0).ColumnIndex
            selectedColMin = myGrid.SelectedCells(0).ColumnIndex

            If selectedCells >= 2 Then
                For index = 1 To selectedCells - 1
                    row = myGrid.SelectedCells(index).RowIndex
                    col = myGrid.SelectedCells(index).ColumnIndex

                    If selectedRowMax < row Then
                        selectedRowMax = row
                    End If
                    If selectedRowMin > row Then
                        selectedRowMin = row
                    End If

                    If selectedColMax < col Then
                        selectedColMax = col
                    End If
                    If selectedColMin > col Then
                        selectedColMin = col
                    End If
                Next index
            End If
        End If
    End Sub

    ''' <summary>
    ''' Stores an edited gain for one channel and sends code 1 for ETC #1 (indexes 0–1) or code 20
    ''' for ETC #2 (indexes 2–3), then reloads.
    ''' </summary>
    Private Sub controlTextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim value As Single
        Dim index As Integer
        Dim volts As Short
        Dim myInfo As MyTextBox
        Dim changeFlag As Boolean = False


        If setupFlag Then
            Exit Sub
        End If

        myInfo = sender
        index = CInt(myInfo.Tag)

        value = CSng(controlText(index).SingleValue)

        ' The value becomes a whole Short. CType rounds to the nearest integer with halves going
        ' to the even number, so 2.5 becomes 2 and 3.5 becomes 4.
        volts = CType(value, Short)

        Select Case index
            Case 0
                If volts <> frmGlobal.engineData.etcGainP(0) Then
                    frmGlobal.engineData.etcGainP(0) = volts
                    changeFlag = True
                End If

            Case 1
                If volts <> frmGlobal.engineData.etcGainI(0) Then
                    frmGlobal.engineData.etcGainI(0) = volts
                    changeFlag = True
                End If

            Case 2
                If volts <> frmGlobal.engineData.etcGainP(1) Then
                    frmGlobal.engineData.etcGainP(1) = volts
                    changeFlag = True
                End If

            Case 3
                If volts <> frmGlobal.engineData.etcGainI(1) Then
                    frmGlobal.engineData.etcGainI(1) = volts
                    changeFlag = True
                End If
            Case Else
                MsgBox("unknow index " & index)
        End Select

        If changeFlag Then
            If index < 2 Then
                frmEthernet.WriteEtc(1)
            Else
                frmEthernet.WriteEtc(20)
            End If

            loadData()
        End If
    End Sub

    Private Function tpsToEcuUnits(ByVal percent As Single) As Short
        Const factor As Single = 10.0F

        'not sure x10 factor should be here
        If percent > 1500 Then
            percent = 1500
        End If

        If percent < -1500 Then
            percent = 1500
        End If

        ' PWM percents are stored times 10, so 45.5 % becomes 455. Values above 1500 are first
        ' limited to 1500, which keeps the product within a Short at 15000.
        Return CType(percent * factor, Short)
    End Function

    ''' <summary>
    ''' Inverse of tpsToEcuUnits: 455 becomes 45.5.
    ''' </summary>
    Private Function ecuUnitsToTps(ByVal percent As Short) As Single
        Const factor As Double = 10.0

        'not sure x10 factor should be here
        Return percent / factor
    End Function

    ''' <summary>
    ''' Menu command that smooths the selected span of the focused calibration grid.
    ''' </summary>
    Private Sub menuSmooth_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuSmooth.Click
        smooth()
    End Sub

    ''' <summary>
    ''' With no grid focused it shows a message and does nothing else. Otherwise it replaces the
    ''' selected columns of row 0 with a straight line between their end values and sends that
    ''' grid's arrays. loadData runs in both cases and redisplays the stored arrays.
    ''' </summary>
    Private Sub smooth()
        Dim okToContinue As Boolean

        okToContinue = True

        Select Case gridWithFocus
            Case MY_GRID_NONE
                okToContinue = False
                frmMain.myMsgBox("No Grid Selected!", myMsgBoxType.Critical)
        End Select

        If okToContinue Then
            ' The bounds are measured again here because the selection may have changed since the
            ' last edit.
            FindMaxMinSelectedRegion(myGrid(gridWithFocus))
            SmoothRow(0, selectedColMin, selectedColMax, myGrid(gridWithFocus))
            writeEtcArrays(gridWithFocus)
        End If

        loadData()

    End Sub

    ''' <summary>
    ''' Linear interpolation between the two end cells of the span: the end values stay and the
    ''' cells between them are replaced. For example, columns 2 to 6 holding 10 and 30 give a slope
    ''' of 5 and the values 10, 15, 20, 25 and 30. A span of zero leaves the row as it is.
    ''' </summary>
    Private Sub SmoothRow(ByVal row As Integer, ByVal colMin As Integer, ByVal colMax As Integer, ByVal myGrid As simpleGrid)
        Dim col As Integer
        Dim span As Integer
        Dim slope As Single
        Dim upper As Single
        Dim lower As Single

        span = colMax - colMin

        If span = 0 Then
            Exit Sub
        End If

        upper = CSng(myGrid.Item(colMax, row).Value)
        lower = CSng(myGrid.Item(colMin, row).Value)

        slope = (upper - lower) / span

        For col = colMin To colMax
            upper = lower + slope * (col - colMin)

            ' adjustArray clamps each value to 0–100, stores its ECU units in the array that
            ' gridWithFocus selects and rewrites the cell; the increasing check is not requested
            ' here.
            adjustArray(upper, col, row, gridWithFocus)
        Next col

    End Sub

    ''' <summary>
    ''' Paints each tab title centred in its bounds, bold for the selected tab and regular
    ''' otherwise, because SetupFrame turned on owner drawing.
    ''' </summary>
    Private Sub etcTab_DrawItem(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles etcTabControl.DrawItem
        Dim tc As TabControl
        Dim sf As New StringFormat()
        Dim strTitle As String
        Dim r As Rectangle
        Dim tabFont As Font

        ' The StringFormat is disposed on both paths, and the title font is disposed after
        ' drawing.
        If setupFlag Then
            sf.Dispose()
            Exit Sub
        End If

        tc = sender
        sf.Alignment = StringAlignment.Center
        sf.LineAlignment = StringAlignment.Center

        ' Get the tab page title.
        strTitle = tc.TabPages(e.Index).Text

        ' Set the display rectangle.
        r = New Rectangle(e.Bounds.Left, _
            e.Bounds.Top, _
            e.Bounds.Width, _
            e.Bounds.Height)

        If e.State = DrawItemState.Selected Then
            ' Draw the selected tab title in bold.
            tabFont = New Font(tc.Font, FontStyle.Bold)

            e.Graphics.DrawString(strTitle, tabFont, Brushes.Black, New RectangleF(r.X, r.Y, r.Width, r.Height), sf)
        Else
            tabFont = New Font(tc.Font, FontStyle.Regular)
            e.Graphics.DrawString(strTitle, tabFont, Brushes.Black, New RectangleF(r.X, r.Y, r.Width, r.Height), sf)
        End If
        tabFont.Dispose()
        sf.Dispose()
    End Sub

    ''' <summary>
    ''' Recolors and resizes the three calibration grids from the enable flags, shows or hides each
    ''' channel's rows in dataGrid, then calls updateManualMode to set up the trackbars.
    ''' </summary>
    Private Sub setupEnable()
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim enableFlag As Boolean
        Dim cellForeColor As Color
        Dim cellBackColor As Color

        Debug.Print("setupEnable")

        For i = 0 To UBound(myGrid)

            ' With any channel enabled, the PPS axis uses the axis colors, and each desired-TPS
            ' grid uses the grid colors only when its own channel is enabled. With no channel
            ' enabled, all three grids use the disabled color.
            If frmGlobal.engineData.etcEnable(0) > 0 Or frmGlobal.engineData.etcEnable(1) > 0 Then
                Select Case i
                    Case 2
                        cellForeColor = axisForeColor
                        cellBackColor = axisBackColor
                    Case 0
                        If frmGlobal.engineData.etcEnable(0) > 0 Then
                            cellForeColor = gridForeColor
                            cellBackColor = gridBackColor
                        Else
                            cellForeColor = Color.Black
                            cellBackColor = frmGlobal.DISABLE_COLOR
                        End If
                    Case 1
                        If frmGlobal.engineData.etcEnable(1) > 0 Then
                            cellForeColor = gridForeColor
                            cellBackColor = gridBackColor
                        Else
                            cellForeColor = Color.Black
                            cellBackColor = frmGlobal.DISABLE_COLOR
                        End If
                End Select
            Else
                cellForeColor = Color.Black
                cellBackColor = frmGlobal.DISABLE_COLOR
            End If

            With myGrid(i)
                .ScrollBars = ScrollBars.None

                .Visible = True

                For j = 0 To .ColumnCount - 1
                    .Columns.Item(j).Width = 50
                    For k = 0 To .RowCount - 1
                        .Item(j, k).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                        .Item(j, k).Style.Format = "F1"
                        .Item(j, k).Style.BackColor = cellBackColor
                        .Item(j, k).Style.ForeColor = cellForeColor
                        .Item(j, k).Style.Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
                    Next k
                Next j
                ' Sized to content: eleven 50-pixel columns plus a 4-pixel allowance give 554
                ' pixels, which fits the 580-pixel frames when placed at x = 10.
                .Height = (.Rows(0).Height + 1) * .RowCount + 4
                .Width = .Columns(0).Width * .ColumnCount + 4
            End With
        Next i

        If frmGlobal.engineData.etcEnable(0) > 0 Then
            enableFlag = True
        Else
            enableFlag = False
        End If

        ' Rows 4–6 belong to channel 1 and rows 8–10 to channel 2.
        dataGrid.Rows(4).Visible = enableFlag
        dataGrid.Rows(6).Visible = enableFlag
        dataGrid.Rows(5).Visible = enableFlag

        If frmGlobal.engineData.etcEnable(1) > 0 Then
            enableFlag = True
        Else
            enableFlag = False
        End If
        dataGrid.Rows(8).Visible = enableFlag
        dataGrid.Rows(10).Visible = enableFlag
        dataGrid.Rows(9).Visible = enableFlag

        ' updateManualMode may reset a disabled channel's trackbar to 0, and that change sends an
        ' update through the trackbar handler.
        updateManualMode()
    End Sub


    ''' <summary>
    ''' Converts each stored open-loop value from percent of battery to volts for the trackbar
    ''' labels. It uses the live battery voltage when online and 12 V otherwise, so 50 gives 6.0 V
    ''' and -25 gives -3.0 V at 12 V.
    ''' </summary>
    Private Sub updateForm()
        Dim battery As Single
        Dim etcVoltage As Single

        If frmGlobal.ecuOnline Then
            battery = frmGlobal.realTimeData.battery.cal
        Else
            battery = 12
        End If

        etcVoltage = frmGlobal.engineData.etcOpenLoopVoltage(0) / 100.0 * battery
        myTrackBarLabel(0).Text = "ETC #1 Manual Voltage: " & etcVoltage.ToString("F1")

        etcVoltage = frmGlobal.engineData.etcOpenLoopVoltage(1) / 100.0 * battery
        myTrackBarLabel(1).Text = "ETC #2 Manual Voltage: " & etcVoltage.ToString("F1")

        If setupFlag Then
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' Both open-loop values are copied from both trackbars, whichever one moved, and the block is
    ''' sent with code 0 once setup is complete.
    ''' </summary>
    Private Sub myTrackBarValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim info As String

        info = CType(sender, TrackBar).Tag

        frmGlobal.engineData.etcOpenLoopVoltage(0) = myTrackBar(0).Value
        frmGlobal.engineData.etcOpenLoopVoltage(1) = myTrackBar(1).Value

        If Not setupFlag Then
            frmEthernet.WriteEtc(0)
        End If

        updateForm()
    End Sub


    ''' <summary>
    ''' Runs updateManualMode for changes to either button; that method decides whether to send.
    ''' </summary>
    Private Sub modeRadioButtonCheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        updateManualMode()
    End Sub

    ''' <summary>
    ''' Derives the mode from the checked radio button and enables the trackbars only in manual mode
    ''' and only for enabled channels. It sends code 0 when the mode differs from engineData.
    ''' Disabled trackbars are reset to 0, which in turn raises their ValueChanged handler.
    ''' </summary>
    Private Sub updateManualMode()
        Dim mode As Byte
        Dim updateFlag As Boolean = False

        ' If neither button is checked, mode stays 0 but updateFlag stays False, so the trackbars
        ' are set as for manual mode and nothing is sent.
        If modeRadioButton(0).Checked Then
            mode = 0
            updateFlag = True
        End If

        If modeRadioButton(1).Checked Then
            mode = 1
            updateFlag = True
        End If

        If mode = 0 Then
            If frmGlobal.engineData.etcEnable(0) > 0 Then
                myTrackBar(0).Enabled = True
            Else
                myTrackBar(0).Enabled = False
                myTrackBar(0).Value = 0
            End If

            If frmGlobal.engineData.etcEnable(1) > 0 Then
                myTrackBar(1).Enabled = True
            Else
                myTrackBar(1).Enabled = False
                myTrackBar(1).Value = 0
            End If
        Else
            myTrackBar(0).Enabled = False
            myTrackBar(1).Enabled = False
            myTrackBar(0).Value = 0
            myTrackBar(1).Value = 0
        End If

        If updateFlag Then
            If frmGlobal.engineData.etcMode <> mode Then
                frmGlobal.engineData.etcMode = mode
                frmEthernet.WriteEtc(0)
            End If
        End If
    End Sub


    ''' <summary>
    ''' Stores a new pedal sensor type, sends code 10 for PPS A or 12 for PPS B, and reloads;
    ''' ppsTextLostFocus uses the same codes for the pedal's 0% and 100% points.
    ''' </summary>
    Private Sub ppsComboSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim ppsType As Integer
        Dim ppsIndex As Integer
        Dim specialCase As Boolean = False

        If setupFlag Then
            Exit Sub
        End If

        '------------------
        ' Needed as a temp variable
        '------------------
        ppsIndex = CType(sender, MyComboBox).Tag

        ppsType = ppsCombo(ppsIndex).SelectedIndex
        If ppsType <> frmGlobal.engineData.etcPpsType(ppsIndex) Then
            frmGlobal.engineData.etcPpsType(ppsIndex) = ppsType

            Select Case ppsIndex
                Case 0
                    frmEthernet.WriteEtc(10)

                Case 1
                    frmEthernet.WriteEtc(12)

                Case Else
                    MsgBox("unknown pps " & ppsIndex)

            End Select

            loadData()
        End If

    End Sub

    ''' <summary>
    ''' Stores a new pedal filter type and sends code 11 or 13, the codes ppsTextLostFocus uses for
    ''' that pedal's range limits.
    ''' </summary>
    Private Sub ppsFilterComboSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim filterType As Integer
        Dim filterIndex As Integer
        Dim specialCase As Boolean = False

        If setupFlag Then
            Exit Sub
        End If

        filterIndex = CType(sender, MyComboBox).Tag

        filterType = ppsFilterCombo(filterIndex).SelectedIndex

        If filterType <> frmGlobal.engineData.etcPpsFilterType(filterIndex) Then
            frmGlobal.engineData.etcPpsFilterType(filterIndex) = filterType
            Select Case filterIndex
                Case 0
                    frmEthernet.WriteEtc(11)

                Case 1
                    frmEthernet.WriteEtc(13)

                Case Else
                    MsgBox("unknown pps " & filterIndex)
            End Select

            loadData()
        End If
    End Sub

    ''' <summary>
    ''' Same conversion and storage rule as sensorTextLostFocus, applied to the eight pedal fields:
    ''' Tags 0–3 belong to PPS A and 4–7 to PPS B, and each field is written only when its ECU value
    ''' changes.
    ''' </summary>
    Private Sub ppsTextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim sensorIndex As Integer
        Dim arrayIndex As Integer
        Dim value As Single
        Dim etcValue As Short
        Dim myInfo As MyTextBox
        Dim changeFlag As Boolean = False


        If setupFlag Then
            Exit Sub
        End If

        myInfo = sender

        sensorIndex = CInt(myInfo.Tag)

        value = CSng(ppsText(sensorIndex).SingleValue)

        arrayIndex = sensorIndex \ 4

        If frmGlobal.engineData.etcPpsType(arrayIndex) = frmGlobal.ETC_SENSOR_TYPE_PWM Then
            etcValue = tpsToEcuUnits(value)
        Else
            etcValue = CShort(frmGlobal.VoltsToEcuUnits(value, 5.0F))
        End If

        Select Case sensorIndex

            '----------------------------------------------
            Case 0
                If etcValue <> frmGlobal.engineData.etcPps0Percent(0) Then
                    frmGlobal.engineData.etcPps0Percent(0) = etcValue
                    frmEthernet.WriteEtc(10)
                    changeFlag = True
                End If
            Case 1
                If etcValue <> frmGlobal.engineData.etcPps100Percent(0) Then
                    frmGlobal.engineData.etcPps100Percent(0) = etcValue
                    frmEthernet.WriteEtc(10)
                    changeFlag = True
                End If
            Case 2
                If etcValue <> frmGlobal.engineData.etcPpsLowRange(0) Then
                    frmGlobal.engineData.etcPpsLowRange(0) = etcValue
                    frmEthernet.WriteEtc(11)
                    changeFlag = True
                End If
            Case 3
                If etcValue <> frmGlobal.engineData.etcPpsHighRange(0) Then
                    frmGlobal.engineData.etcPpsHighRange(0) = etcValue
                    frmEthernet.WriteEtc(11)
                    changeFlag = True
                End If

                '-------------------------------------------
            Case 4
                If etcValue <> frmGlobal.engineData.etcPps0Percent(1) Then
                    frmGlobal.engineData.etcPps0Percent(1) = etcValue
                    frmEthernet.WriteEtc(12)
                    changeFlag = True
                End If
            Case 5
                If etcValue <> frmGlobal.engineData.etcPps100Percent(1) Then
                    frmGlobal.engineData.etcPps100Percent(1) = etcValue
                    frmEthernet.WriteEtc(12)
                    changeFlag = True
                End If
            Case 6
                If etcValue <> frmGlobal.engineData.etcPpsLowRange(1) Then
                    frmGlobal.engineData.etcPpsLowRange(1) = etcValue
                    frmEthernet.WriteEtc(13)
                    changeFlag = True
                End If
            Case 7
                If etcValue <> frmGlobal.engineData.etcPpsHighRange(1) Then
                    frmGlobal.engineData.etcPpsHighRange(1) = etcValue
                    frmEthernet.WriteEtc(13)
                    changeFlag = True
                End If
            Case Else
                MsgBox("ppsTextLostFocus " & sensorIndex)
        End Select

        If changeFlag Then
            loadData()
        End If
    End Sub

    ''' <summary>
    ''' Clears the selection of every calibration grid except the given one; 255 clears all three.
    ''' </summary>
    Private Sub updateSelectedGrid(ByVal gridNumber As Byte)
        Dim i As Integer

        For i = 0 To UBound(myGrid)
            If i <> gridNumber Then
                myGrid(i).ClearSelection()
            End If
        Next i
    End Sub

    ''' <summary>
    ''' Records the focused grid after clearing the selection in the other two, so that only one
    ''' grid shows a selection for smooth or an edit to act on.
    ''' </summary>
    Private Sub myGridGotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim gridTag As Object

        gridTag = CType(sender, simpleGrid).Tag
        updateSelectedGrid(gridTag)
        gridWithFocus = gridTag
    End Sub

    ''' <summary>
    ''' Whitens the cell being edited and captures the selection bounds now, because myGridEndEdit
    ''' applies the typed value to that whole region.
    ''' </summary>
    Private Sub myGridBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs)
        Dim gridTag As Object

        gridTag = CType(sender, simpleGrid).Tag

        myGrid(gridTag).Item(e.ColumnIndex, e.RowIndex).Style.BackColor = Color.White

        FindMaxMinSelectedRegion(myGrid(gridTag))

    End Sub

    ''' <summary>
    ''' Restores the edited cell's colors, reads the typed value, copies it into every cell of the
    ''' selected region through adjustArray, and then sends the grid's arrays. A value that cannot
    ''' be converted to Single falls back to the stored value of the edited column, so a bad entry
    ''' rewrites the old value.
    ''' </summary>
    Private Sub myGridEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)
        Dim volts As Single
        Dim gridTag As Object
        Dim i As Integer
        Dim j As Integer
        Dim updateArrayFlag As Boolean = False

        gridTag = CType(sender, simpleGrid).Tag

        With myGrid(gridTag)

            ' Only the PPS axis grid asks adjustArray to check that the axis stays increasing.
            If gridTag = 2 Then
                .Item(e.ColumnIndex, e.RowIndex).Style.BackColor = axisBackColor
                .Item(e.ColumnIndex, e.RowIndex).Style.ForeColor = axisForeColor
            Else
                .Item(e.ColumnIndex, e.RowIndex).Style.BackColor = gridBackColor
                .Item(e.ColumnIndex, e.RowIndex).Style.ForeColor = gridForeColor
            End If

            Select Case gridTag
                Case 2
                    updateArrayFlag = True

                    Try
                        volts = CSng(.Item(e.ColumnIndex, e.RowIndex).Value)
                    Catch
                        volts = frmGlobal.EcuUnitsToPwm(frmGlobal.engineData.etcPpsSetpointArray(e.ColumnIndex))
                    End Try
                Case 0

                    Try
                        volts = CSng(.Item(e.ColumnIndex, e.RowIndex).Value)
                    Catch
                        volts = frmGlobal.EcuUnitsToPwm(frmGlobal.engineData.etcTpsPrimarySetpointArray(e.ColumnIndex))
                    End Try
                Case 1
                    Try
                        volts = CSng(.Item(e.ColumnIndex, e.RowIndex).Value)
                    Catch
                        volts = frmGlobal.EcuUnitsToPwm(frmGlobal.engineData.etcTpsSecondarySetpointArray(e.ColumnIndex))
                    End Try

                Case Else
                    MsgBox("unknown")
            End Select
        End With

        ' The region comes from myGridBeginEdit; in a one-row grid the rows run from 0 to 0 and
        ' the columns cover the selected span.
        For i = selectedRowMin To selectedRowMax
            For j = selectedColMin To selectedColMax
                adjustArray(volts, j, i, gridTag, updateArrayFlag)
            Next j
        Next i

        writeEtcArrays(gridTag)
    End Sub

    ''' <summary>
    ''' Each grid is sent as two codes: 16 and 17 for grid 0, 18 and 19 for grid 1, and 14 and 15
    ''' for the PPS axis grid 2.
    ''' </summary>
    Private Sub writeEtcArrays(ByVal index As Byte)
        Select Case index
            Case 0
                frmEthernet.WriteEtc(16)
                frmEthernet.WriteEtc(17)
            Case 1
                frmEthernet.WriteEtc(18)
                frmEthernet.WriteEtc(19)
            Case 2
                frmEthernet.WriteEtc(14)
                frmEthernet.WriteEtc(15)
            Case Else
                MsgBox("writeEtcArrays: Unknown Index " & index)
        End Select
    End Sub

    ''' <summary>
    ''' Clamps the value to 0–100, converts it with frmGlobal.PwmToEcuUnits and stores it in the
    ''' setpoint array for the given grid index. It then rewrites the cell from the stored units so
    ''' the cell shows the rounded value. With checkForIncreasingFlag set, the value must lie
    ''' strictly between its neighbours in etcPpsSetpointArray; otherwise a message is shown and
    ''' loadData restores the grid from engineData.
    ''' </summary>
    Private Sub adjustArray(ByVal newValue As Single, ByVal col As Integer, ByVal row As Integer, ByVal index As Integer, Optional ByVal checkForIncreasingFlag As Boolean = False)
        Dim unit As Short
        Dim increasingFlag As Boolean
        Dim myCol As Integer
        Dim tempFloat As Single

        If newValue > 100 Then
            newValue = 100
        End If

        If newValue < 0 Then
            newValue = 0
        End If
        unit = frmGlobal.PwmToEcuUnits(newValue)

        Debug.Print("row " & row & " col " & col)
        If checkForIncreasingFlag Then
            increasingFlag = False
            myCol = col
            ' Column 0 checks only its right neighbour and column 10 only its left one. With
            ' neighbours at 300 and 500 units, a new value of 500 in the middle column is rejected
            ' because the test is strict.
            If myCol = 0 Then
                If unit < frmGlobal.engineData.etcPpsSetpointArray(col + 1) Then
                    increasingFlag = True
                End If
            ElseIf myCol = 10 Then
                If unit > frmGlobal.engineData.etcPpsSetpointArray(col - 1) Then
                    increasingFlag = True
                End If
            Else
                If unit < frmGlobal.engineData.etcPpsSetpointArray(col + 1) And unit > frmGlobal.engineData.etcPpsSetpointArray(col - 1) Then
                    increasingFlag = True
                End If
            End If
        Else
            increasingFlag = True
        End If

        If increasingFlag Then
            Select Case index
                Case 2
                    frmGlobal.engineData.etcPpsSetpointArray(col) = unit
                    tempFloat = frmGlobal.EcuUnitsToPwm(unit)
                    myGrid(index)(col, row).Value = tempFloat.ToString("F1")

                Case 0
                    frmGlobal.engineData.etcTpsPrimarySetpointArray(col) = unit
                    tempFloat = frmGlobal.EcuUnitsToPwm(unit)
                    myGrid(index)(col, row).Value = tempFloat.ToString("F1")

                Case 1
                    frmGlobal.engineData.etcTpsSecondarySetpointArray(col) = unit
                    tempFloat = frmGlobal.EcuUnitsToPwm(unit)
                    myGrid(index)(col, row).Value = tempFloat.ToString("F1")
                Case Else
                    MsgBox("unknown")
            End Select
        Else
            frmMain.myMsgBox("PPS axis must be increasing!", myMsgBoxType.Ok)
            loadData()
        End If
    End Sub


    ''' <summary>
    ''' Auto-fill section: two limit boxes and the buttons that spread values between those limits
    ''' across the PPS axis.
    ''' </summary>
    Private afFrame As MyFrameBox

    Private afButton(1) As Button
    Private afLabel(1) As Label
    Private afText(1) As MyTextBox

    ''' <summary>
    ''' Builds the auto-fill frame with Max and Min boxes defaulting to 100.0 and 0.0, and places
    ''' its controls here rather than in moveWindow; only the first button is shown.
    ''' </summary>
    Private Sub setupAutoFill()
        Dim i As Integer
        Dim j As Integer

        afFrame = New MyFrameBox
        afFrame.Text = "Auto Fill"
        setupTab.Controls.Add(afFrame)
        afFrame.Width = 120

        For i = 0 To UBound(afButton)
            afButton(i) = New System.Windows.Forms.Button
            afFrame.Controls.Add(afButton(i))
            With afButton(i)
                .Font = New System.Drawing.Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
                AddHandler .Click, AddressOf afbuttonClick
                .Tag = i
                .Width = 100
            End With
        Next i

        For j = 0 To 1
            afText(j) = New MyTextBox
            afFrame.Controls.Add(afText(j))
            afText(j).Font = New System.Drawing.Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
            afText(j).TextAlign = HorizontalAlignment.Center
            afText(j).myMaxValue = 100
            afText(j).myMinValue = 0

            afLabel(j) = New Label
            afFrame.Controls.Add(afLabel(j))
            afLabel(j).AutoSize = True
            afLabel(j).Font = New System.Drawing.Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
        Next j

        afLabel(0).Text = "Max"
        afLabel(1).Text = "Min"

        afButton(0).Text = "PPS Percent"
        afButton(1).Visible = False

        '---------------------------------------------------------
        ' Locations
        '---------------------------------------------------------
        afText(0).Width = 50
        afText(1).Width = 50

        afText(0).Text = "100.0"
        afText(1).Text = "0.0"

        afLabel(0).Location = New Point(10, 20)
        afLabel(1).Location = New Point(10, afLabel(0).Bottom + 10)

        afText(0).Location = New Point(50, 20 - frmGlobal.LabelToTextBoxOffset)
        afText(1).Location = New Point(50, afLabel(0).Bottom + 10 - frmGlobal.LabelToTextBoxOffset)

        afButton(0).Location = New Point(10, afText(1).Bottom + 10)
        afButton(1).Location = New Point(afButton(0).Left, afButton(0).Bottom + 10)
    End Sub

    ''' <summary>
    ''' Fills the eleven PPS axis columns with evenly spaced values from Min to Max and sends the
    ''' axis; Min must be strictly less than Max. For example, Min 0 and Max 100 give a step of 10
    ''' and the values 0, 10 … 100.
    ''' </summary>
    Private Sub afbuttonClick(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim delta As Single
        Dim inputMin As Single
        Dim inputMax As Single
        Dim tempMin As Single
        Dim tempMax As Single
        Dim tempValue As Single
        Dim index As Integer
        Dim i As Integer
        Dim stepCount As Integer


        index = CType(sender, System.Windows.Forms.Button).Tag

        '------------------------------------------------------------
        ' Get values for Min and Max text boxes
        '------------------------------------------------------------
        tempMin = CSng(afText(1).SingleValue)

        tempMax = CSng(afText(0).SingleValue)


        If tempMin < tempMax Then
            stepCount = 10
            inputMax = tempMax
            inputMin = tempMin

            delta = (inputMax - inputMin) / stepCount
            For i = 0 To 10
                tempValue = inputMin + delta * i
                ' The increasing check is skipped because evenly spaced values with Min below Max
                ' already increase; adjustArray still clamps each value to 0–100.
                adjustArray(tempValue, i, 0, 2, False)
            Next i
            ' The axis is sent once, after all eleven points are stored.
            writeEtcArrays(2)
        Else
            frmMain.myMsgBox("min must be less than max", myMsgBoxType.Ok)
        End If

    End Sub

#Region "Global definitions for sensors"
    Const SENSOR_RANGE_OK As Integer = 1
    Const SENSOR_RANGE_HIGH As Integer = 2
    Const SENSOR_RANGE_LOW As Integer = 4
    Const SENSOR_NOT_USED As Integer = 8

    ''' <summary>
    ''' Bits of a sensor status byte, tested one by one in decodeSensorStatusConfig.
    ''' </summary>
    Const ETC_SENSOR_BOUNDS_BIT As Integer = 1

    Const ETC_SENSOR_HIGH_A_BIT As Integer = 2
    Const ETC_SENSOR_HIGH_B_BIT As Integer = 4

    Const ETC_SENSOR_LOW_A_BIT As Integer = 8
    Const ETC_SENSOR_LOW_B_BIT As Integer = 16

    ''' <summary>
    ''' Bits of a sensor config byte; they reuse the values 1, 2 and 4 because they are tested
    ''' against a different byte from the status bits.
    ''' </summary>
    Const ETC_SENSOR_RANGE_A_BIT As Integer = 1
    Const ETC_SENSOR_RANGE_B_BIT As Integer = 2
    Const ETC_SENSOR_SLOPE_BIT As Integer = 4
#End Region

End Class
