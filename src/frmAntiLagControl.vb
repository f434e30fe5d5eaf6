''' <summary>
''' Edits the anti-lag settings held in frmGlobal.engineData and shows live anti-lag status from
''' frmGlobal.realTimeData. The Load handler builds every control in code (setupForm), setupFrame
''' and loadData fill them from engineData, and moveForm lays them out; setupFlag holds back
''' handlers and layout while this runs. Each edit handler converts display units to ECU units
''' through frmGlobal helpers, stores the result only when it differs, calls
''' frmEthernet.WriteLaunchControl and usually reloads so the text shows the stored value. Three
''' one-row, eight-column grids (fuel comp, ignition comp, load axis) share the selection bounds
''' that FindMaxMinSelectedRegion fills before an edit or smooth spreads a value. Window position,
''' state and open flag persist in frmGlobal.saveWindow at index windowNumber.
''' </summary>
Public Class frmAntiLagControl
    ''' <summary>
    ''' Index into frmGlobal.saveWindow for this form's saved top, left, size, window state and open
    ''' flag.
    ''' </summary>
    Private windowNumber As Integer

    ''' <summary>
    ''' True while controls are being built or filled; handlers check it so programmatic changes are
    ''' not written back, and moveForm and the Resize handler do no layout until the controls exist.
    ''' </summary>
    Private setupFlag As Boolean


    ''' <summary>
    ''' Axis colours paint the load grid and grid colours paint the fuel and ignition grids while
    ''' anti-lag is enabled; New sets all four.
    ''' </summary>
    Private axisForeColor As Color
    Private axisBackColor As Color
    Private gridForeColor As Color
    Private gridBackColor As Color

    ''' <summary>
    ''' Tag of the grid that last got focus, or GRID_NONE (255) before any has; with 255
    ''' updateSelectedGrid clears the selection in all three grids because no index matches.
    ''' </summary>
    Private gridWithFocus As Byte
    Private Const GRID_NONE As Integer = 255
    ''' <summary>
    ''' These values double as indexes into myGrid and frame and as each grid's Tag, so handlers can
    ''' map a sender straight to its data array.
    ''' </summary>
    Private Const GRID_FUEL_AL As Integer = 0
    Private Const GRID_IGN_AL As Integer = 1
    Private Const GRID_LOAD_AL As Integer = 2

    ''' <summary>
    ''' Row positions in dataGrid, matching the labels setupFrame writes into column 0.
    ''' </summary>
    Private Const DATA_ROW_STATE As Integer = 0
    Private Const DATA_ROW_FUEL_AL As Integer = 1
    Private Const DATA_ROW_IGNITION_AL As Integer = 2
    Private Const DATA_ROW_LOAD As Integer = 3
    Private Const DATA_ROW_TEMP As Integer = 4

    ''' <summary>
    ''' Read-only five-row status grid: column 0 holds labels, column 1 holds the values
    ''' updateDisplay writes.
    ''' </summary>
    Private dataGrid As simpleGrid
    Private myEnable As CheckBox

    ''' <summary>
    ''' One-row, eight-column grids for fuel comp, ignition comp and load axis, each inside
    ''' frame(i), which sits inside alFrame.
    ''' </summary>
    Private myGrid(2) As simpleGrid
    Private frame(2) As MyFrameBox

    ''' <summary>
    ''' Start/Arm group; in each of these paired arrays index 0 is the arm channel and index 1 the
    ''' start channel, and each control's Tag holds that index.
    ''' </summary>
    Private myFrame As MyFrameBox
    Private channelLabel(1) As Label
    Private channelCombo(1) As MyComboBox
    Private channelCheck(1) As CheckBox
    Private channelValueText(1) As MyTextBox
    Private channelValueLabel(1) As Label

    ''' <summary>
    ''' Bounding rectangle of the focused grid's selection, written by FindMaxMinSelectedRegion and
    ''' read by myGridEndEdit and Smooth; the values persist between calls.
    ''' </summary>
    Private selectedRowMax As Integer
    Private selectedRowMin As Integer
    Private selectedColMax As Integer
    Private selectedColMin As Integer

    ''' <summary>
    ''' Auto-fill group: afText(0) is the max, afText(1) the min, and afButton(0) spreads them over
    ''' the load axis.
    ''' </summary>
    Private afFrame As MyFrameBox
    Private afButton(1) As Button
    Private afLabel(1) As Label
    Private afText(1) As MyTextBox

    ''' <summary>
    ''' Red notice inside myFrame listing which cuts are active; hidden unless updateDisplay finds a
    ''' cut bit set.
    ''' </summary>
    Private infoText As TextBox


    ''' <summary>
    ''' Holds the three grid frames plus the rev-limit type, rev-limit RPM and deadband controls.
    ''' </summary>
    Private alFrame As MyFrameBox
    Private alTypeLabel As Label
    Private alTypeCombo As MyComboBox
    Private alDeadBandLabel As Label
    Private alDeadBandText As MyTextBox
    Private alRpmLabel As Label
    Private alRpmText As MyTextBox
    
    ''' <summary>
    ''' Disable-temperature group: tempCombo picks the temperature type, tempValue holds the limit.
    ''' </summary>
    Private tempFrame As MyFrameBox
    Private tempCombo As MyComboBox
    Private tempValue As MyTextBox
    Private tempLabel As Label

    ' ###################################
    ' ###################################
    ' ###################################

    Public Sub New()

        ' Set before InitializeComponent so a Resize raised during designer setup does not reach
        ' moveForm before the controls exist.
        setupFlag = True

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.Text = "Anti-Lag Control"
        ' Same number frmActivated writes to frmGlobal.windowWithFocus.
        windowNumber = 86
        Me.DoubleBuffered = True

        ' No grid has focus yet, so the first activation clears every grid's selection.
        gridWithFocus = GRID_NONE

        ' default values
        axisBackColor = System.Drawing.Color.SkyBlue
        axisForeColor = System.Drawing.Color.Black
        gridBackColor = System.Drawing.Color.Aquamarine
        gridForeColor = System.Drawing.Color.Black

    End Sub

    ''' <summary>
    ''' Publishes this window as focused and clears the selection in every grid except the focused
    ''' one, so only one grid keeps a selection.
    ''' </summary>
    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        frmGlobal.windowWithFocus = 86
        updateSelectedGrid(gridWithFocus)
    End Sub

    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Deactivate
        ' Zero marks that no window has focus.
        frmGlobal.windowWithFocus = 0
    End Sub


    ''' <summary>
    ''' Only a user close marks the window as closed in saveWindow; other close reasons keep the
    ''' stored open flag. The window state is saved for every close.
    ''' </summary>
    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If e.CloseReason = CloseReason.UserClosing Then
            frmGlobal.saveWindow(windowNumber).open = False
        End If
        frmGlobal.saveWindow(windowNumber).windowState = Me.WindowState
        ' With overrideDisposeFlag set the close is cancelled and the form hidden, so this
        ' instance and its controls survive for SetupWindow to show again.
        If frmGlobal.overrideDisposeFlag Then
            e.Cancel = True
            Me.Visible = False
        Else
            ' let the form close
        End If

    End Sub

    ''' <summary>
    ''' Shows the form from its saved state, then fills and lays out the controls; the controls come
    ''' from setupForm in the Load handler, which runs the first time the form becomes visible, so
    ''' Visible = True must come before setupFrame.
    ''' </summary>
    Public Sub SetupWindow()
        frmGlobal.saveWindow(windowNumber).open = True
        ' Saved position and a fixed 910 x 370 client area are applied only in Normal state,
        ' because Top, Left and size of a maximized or minimized form are not the restored bounds.
        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = frmGlobal.saveWindow(windowNumber).top
            Me.Left = frmGlobal.saveWindow(windowNumber).left
            Me.ClientSize = New Point(910, 370)
        End If
        Me.WindowState = frmGlobal.saveWindow(windowNumber).windowState
        Me.Visible = True

        ' loadData sets checkboxes, combos and text boxes; with setupFlag True those changes are
        ' not handled as user edits.
        setupFlag = True
        setupFrame()
        setupFlag = False

        ' moveForm does nothing while setupFlag is True, so it runs only after the flag is
        ' cleared.
        moveForm()
        clearAllGrids()

    End Sub

    ''' <summary>
    ''' Called from ResizeEnd, which also fires when a move ends, so both position and size are kept
    ''' current.
    ''' </summary>
    Public Sub SaveFormPosition()
        If Me.WindowState = FormWindowState.Normal Then
            ' only save if normal state ( not maximized or minimized )
            frmGlobal.saveWindow(windowNumber).top = Me.Top
            frmGlobal.saveWindow(windowNumber).left = Me.Left
            frmGlobal.saveWindow(windowNumber).width = Me.Width
            frmGlobal.saveWindow(windowNumber).height = Me.Height
        End If
    End Sub

    ''' <summary>
    ''' Builds all controls and wires their handlers; setupFlag keeps those handlers inert while the
    ''' controls are created.
    ''' </summary>
    Private Sub frmAntiLagControl_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        setupFlag = True

        setupForm()

        setupFlag = False

    End Sub

    ''' <summary>
    ''' Refreshes column 1 of dataGrid and the cut notice from realTimeData; when the ECU is offline
    ''' column 1 is blanked and the notice keeps its last state.
    ''' </summary>
    Public Sub updateDisplay()

        If frmGlobal.ecuOnline = True Then

            ' update data grid
            If frmGlobal.engineData.alEnable = 0 Then
                For rowNum = 0 To dataGrid.RowCount - 1
                    dataGrid(1, rowNum).Value = "--"
                Next
                dataGrid(1, 0).Value = "Disabled"
            Else
                ' Checks go in order of precedence: the running bit wins; otherwise armed plus
                ' start shows "Done", armed alone "Armed", neither "Not Armed". Example: state
                ' with the armed and start bits set but not running shows "Done". A non-zero And
                ' result counts as True.
                If (frmGlobal.realTimeData.alState And frmGlobal.AL_STATE_RUNNING) Then
                    dataGrid(1, 0).Value = "Running"
                Else
                    If (frmGlobal.realTimeData.alState And frmGlobal.AL_STATE_ARMED) Then
                        If (frmGlobal.realTimeData.alState And frmGlobal.AL_STATE_START) Then
                            dataGrid(1, 0).Value = "Done"
                        Else
                            dataGrid(1, 0).Value = "Armed"
                        End If
                    Else
                        dataGrid(1, 0).Value = "Not Armed"
                    End If
                End If
            End If

            ' Bit &H20 in either disable word shows the notice. Example: fuelDisable = &H20 and
            ' ignitionDisable = 0 gives "Launch Control Active:" then "Cut Fuel". The first line
            ' is assigned, not appended, so the text is rebuilt on each call.
            If ((frmGlobal.realTimeData.fuelDisable And &H20) Or (frmGlobal.realTimeData.ignitionDisable And &H20)) Then
                infoText.Text = "Launch Control Active:" & vbNewLine
                If (frmGlobal.realTimeData.fuelDisable And &H20) Then
                    infoText.AppendText("Cut Fuel" & vbNewLine)
                End If
                If (frmGlobal.realTimeData.ignitionDisable And &H20) Then
                    infoText.AppendText("Cut Ignition" & vbNewLine)
                End If
                infoText.Visible = True
            Else
                infoText.Visible = False
            End If
        Else
            ' clear data
            For rowNum = 0 To dataGrid.RowCount - 1
                dataGrid(1, rowNum).Value = ""
            Next
        End If

    End Sub

    ''' <summary>
    ''' Turns a threshold typed in display units into the ECU value for the given channel type.
    ''' Analog 1 to 7 and analog 8 go through VoltsToEcuUnits with different second arguments;
    ''' digital inputs and unknown types give 0; RPM is stored as typed. Assigning the Single to
    ''' Short rounds to the nearest whole number, ties to even, and throws OverflowException outside
    ''' -32768 to 32767.
    ''' </summary>
    Private Function lcToEcuUnits(ByVal channelType As Byte, ByVal channelValue As Single) As Short
        Dim returnValue As Short
        Select Case channelType
            ' Range cases rely on the channel constants being consecutive; the first matching Case
            ' wins.
            Case frmGlobal.LC_CHANNEL_ANALOG_1 To frmGlobal.LC_CHANNEL_ANALOG_7  ' analog 1 - 7
                returnValue = frmGlobal.VoltsToEcuUnits(channelValue, 5)
            Case frmGlobal.LC_CHANNEL_ANALOG_8   ' analog 8
                returnValue = frmGlobal.VoltsToEcuUnits(channelValue, 22)
            Case frmGlobal.LC_CHANNEL_DIGITAL_INPUT_1 To frmGlobal.LC_CHANNEL_DIGITAL_INPUT_7   ' digial 1 - 7
                returnValue = 0
            Case frmGlobal.LC_CHANNEL_TPS
                returnValue = frmGlobal.PercentToEcuUnits(channelValue)
            Case frmGlobal.LC_CHANNEL_MAP
                returnValue = frmGlobal.PressureToEcuUnits(channelValue)
            Case frmGlobal.LC_CHANNEL_MAF
                returnValue = frmGlobal.GramsPerRevToEcuUnits(channelValue)
            Case frmGlobal.LC_CHANNEL_RPM
                returnValue = channelValue
            Case Else
                returnValue = 0
        End Select

        Return returnValue
    End Function

    ''' <summary>
    ''' Reverse of lcToEcuUnits: returns the display value and passes back, by reference, the format
    ''' string and unit label loadData uses for the threshold text and its label.
    ''' </summary>
    Private Function ecuUnitsToLc(ByVal channelType As Byte, ByVal channelValue As Short, ByRef myFormat As String, ByRef myUnit As String) As Single
        myUnit = ""
        Dim returnValue As Single
        Select Case channelType
            Case frmGlobal.LC_CHANNEL_ANALOG_1 To frmGlobal.LC_CHANNEL_ANALOG_8  ' analog 1 - 8
                ' Analog 1 to 8 all read back through EcuUnitsToVolts with two decimals.
                myFormat = "F2"
                myUnit = "(V)"
                returnValue = frmGlobal.EcuUnitsToVolts(channelValue)
            Case frmGlobal.LC_CHANNEL_DIGITAL_INPUT_1 To frmGlobal.LC_CHANNEL_DIGITAL_INPUT_7   ' digial 1 - 7
                myFormat = "F0"   ' digital inputs are just 1 and 0
                returnValue = 0
            Case frmGlobal.LC_CHANNEL_TPS
                returnValue = frmGlobal.EcuUnitsToPercent(channelValue)
                myFormat = "F1"
                myUnit = "(%)"
            Case frmGlobal.LC_CHANNEL_MAP
                returnValue = frmGlobal.EcuUnitsToPressure(channelValue)
                ' MAP format and unit come from realTimeData.map, so they follow whatever pressure
                ' unit that holds.
                myFormat = frmGlobal.realTimeData.map.format
                myUnit = frmGlobal.realTimeData.map.unit
            Case frmGlobal.LC_CHANNEL_MAF
                returnValue = frmGlobal.EcuUnitsToGramsPerRev(channelValue)
                myFormat = "F1"
                myUnit = "(g/rev)"
            Case frmGlobal.LC_CHANNEL_RPM
                ' RPM is clamped to 0..30000, e.g. 31000 shows as 30000 and -5 as 0. This case
                ' leaves myFormat as the caller passed it in.
                If channelValue < 0 Then channelValue = 0
                If channelValue > 30000 Then channelValue = 30000
                returnValue = channelValue
            Case Else
                returnValue = 0
                myFormat = "F0"
        End Select

        Return returnValue
    End Function

    ''' <summary>
    ''' Shows a threshold box only for channels listed after the digital inputs; digital channels
    ''' convert to and from 0 in both conversion functions, so there is no threshold to edit. Index
    ''' 1 follows the start channel, index 0 the arm channel.
    ''' </summary>
    Private Sub updateEnable()
        Dim showFlag As Boolean
        If frmGlobal.engineData.alStartChannel > frmGlobal.LC_CHANNEL_DIGITAL_INPUT_7 Then
            showFlag = True
        Else
            showFlag = False
        End If
        channelValueText(1).Visible = showFlag
        channelValueLabel(1).Visible = showFlag
        If frmGlobal.engineData.alArmChannel > frmGlobal.LC_CHANNEL_DIGITAL_INPUT_7 Then
            showFlag = True
        Else
            showFlag = False
        End If
        channelValueText(0).Visible = showFlag
        channelValueLabel(0).Visible = showFlag
    End Sub


    ''' <summary>
    ''' Positions and sizes every control from sizes fixed earlier: grid sizes from setupEnable and
    ''' afButton(0) from setupAutoFill. Left column holds Enable and dataGrid; alFrame sits to the
    ''' right; below alFrame the temperature, Start/Arm and auto-fill frames run right to left.
    ''' </summary>
    Private Sub moveForm()
        If Not setupFlag Then
            afFrame.Width = 120

            For index = 0 To UBound(frame)
                ' Each frame is its grid plus 20 wide and 35 tall, leaving room for the caption
                ' above the grid at y 20. Example: a 404-wide grid gets a 424-wide frame.
                frame(index).Size = New Point(myGrid(index).Width + 20, myGrid(index).Height + 35)
            Next

            myEnable.Location = New Point(10, 10)
            dataGrid.Location = New Point(10, myEnable.Bottom + 7)

            alFrame.Location = New Point(dataGrid.Right + 10, 10)
            ' Width fits one grid frame plus the rev-limit column. Height fits the three stacked
            ' frames: 20 above the first, two 10 gaps and 10 below, so 3 x frame height + 50.
            alFrame.Size = New Point(frame(0).Width + 20 + alTypeCombo.Width + 10, frame(0).Height * 3 + 50)

            frame(0).Location = New Point(10, 20)
            frame(1).Location = New Point(10, frame(0).Bottom + 10)
            frame(2).Location = New Point(10, frame(1).Bottom + 10)

            channelLabel(0).Location = New Point(10, 20)
            channelCombo(0).Location = New Point(channelLabel(0).Left, channelLabel(0).Bottom + 10)
            ' Invert box sits on the channel label's row, 50 px left of the combo's right edge.
            channelCheck(0).Location = New Point(channelCombo(0).Right - 50, 19)
            channelValueLabel(0).Location = New Point(channelCombo(0).Left, channelCombo(0).Bottom + 10)
            ' Threshold box is right-aligned with the combo above it and shifted up by
            ' LabelToTextBoxOffset so its text lines up with the label.
            channelValueText(0).Location = New Point(channelCombo(0).Right - channelValueText(0).Width, channelValueLabel(0).Top - frmGlobal.LabelToTextBoxOffset)

            ' Start column begins 30 px right of the arm threshold box.
            channelLabel(1).Location = New Point(channelValueText(0).Right + 30, 20)
            channelCombo(1).Location = New Point(channelLabel(1).Left, channelLabel(1).Bottom + 10)
            channelCheck(1).Location = New Point(channelCombo(1).Right - 50, 19)
            channelValueLabel(1).Location = New Point(channelCombo(1).Left, channelCombo(1).Bottom + 10)
            channelValueText(1).Location = New Point(channelValueLabel(1).Right - channelValueText(1).Width, channelValueLabel(1).Top - frmGlobal.LabelToTextBoxOffset)

            ' Both heights come from the auto-fill button, and myFrame copies afFrame, so the
            ' three lower frames end on the same line.
            tempFrame.Height = afButton(0).Bottom + 10
            afFrame.Height = afButton(0).Bottom + 10

            ' Room for the cut notice, 110 wide, right of the channel controls.
            myFrame.Width = channelCombo(1).Right + 160
            myFrame.Height = afFrame.Height

            ' Placed right to left: the temperature frame's right edge meets alFrame's right edge,
            ' and each other frame sits 10 px to the left of the one before.
            tempFrame.Location = New Point(alFrame.Right - tempFrame.Width, alFrame.Bottom + 10)
            myFrame.Location = New Point(tempFrame.Left - myFrame.Width - 10, alFrame.Bottom + 10)
            afFrame.Location = New Point(myFrame.Left - afFrame.Width - 10, alFrame.Bottom + 10)

            ' Coordinates are inside myFrame, the notice's parent, 40 px right of the start combo.
            infoText.Location = New Point(channelCombo(1).Right + 40, 10)
            infoText.Size = New Point(myFrame.Width - infoText.Left - 10, myFrame.Height - 20)

            ' Rev-limit column starts 10 px right of the grid frames inside alFrame, each control
            ' 10 px below the one above.
            alTypeLabel.Location = New Point(frame(0).Right + 10, 30)
            alTypeCombo.Location = New Point(alTypeLabel.Left, alTypeLabel.Bottom + 10)
            alRpmLabel.Location = New Point(alTypeLabel.Left, alTypeCombo.Bottom + 10)
            alRpmText.Location = New Point(alTypeLabel.Left, alRpmLabel.Bottom + 10)
            alDeadBandLabel.Location = New Point(alRpmLabel.Left, alRpmText.Bottom + 10)
            alDeadBandText.Location = New Point(alRpmLabel.Left, alDeadBandLabel.Bottom + 10)

            ' Coordinates inside tempFrame: type combo, unit label, then limit value.
            tempCombo.Location = New Point(10, 20)
            tempLabel.Location = New Point(10, tempCombo.Bottom + 10)
            tempValue.Location = New Point(10, tempLabel.Bottom + 10)

        Else
            ' just let it go, it will call it again after setup is done

        End If
    End Sub

    ''' <summary>
    ''' Writes the fixed row labels of dataGrid, then fills every control from engineData.
    ''' </summary>
    Private Sub setupFrame()

        dataGrid(0, 0).Value = "State"
        dataGrid(0, 1).Value = "Fuel Comp"
        dataGrid(0, 2).Value = "Ignition Comp"
        dataGrid(0, 3).Value = "Load"
        dataGrid(0, 4).Value = "Temp"
        loadData()
    End Sub

    ''' <summary>
    ''' Copies every anti-lag field of engineData into the controls, converting ECU units to display
    ''' text. Edit handlers call it afterwards so the controls show what was stored after rounding
    ''' and clamping. Assigning the same values the handlers compare against means handlers raised
    ''' from here find no change and do not write.
    ''' </summary>
    Private Sub loadData()
        If frmGlobal.engineData.alEnable > 0 Then
            myEnable.Checked = True
        Else
            myEnable.Checked = False
        End If

        If frmGlobal.engineData.alArmInvertFlag > 0 Then
            channelCheck(0).Checked = True
        Else
            channelCheck(0).Checked = False
        End If
        If frmGlobal.engineData.alStartInvertFlag > 0 Then
            channelCheck(1).Checked = True
        Else
            channelCheck(1).Checked = False
        End If


        ' Channel numbers are used directly as list positions, so lcChannelArray order must match
        ' the channel constants; a stored value past the last item makes SelectedIndex throw
        ' ArgumentOutOfRangeException.
        channelCombo(0).SelectedIndex = frmGlobal.engineData.alArmChannel
        channelCombo(1).SelectedIndex = frmGlobal.engineData.alStartChannel

        alDeadBandText.Text = frmGlobal.engineData.alRevLimitRpmDeadBand.ToString("F0")
        alTypeCombo.SelectedIndex = frmGlobal.engineData.alType
        alRpmText.Text = frmGlobal.engineData.alRevLimitRpm.ToString("F0")

        ' The grids have one row and eight columns, so rowNum here is really the column index
        ' passed first to the grid indexer; lcTimeArray must not have more entries than the grids
        ' have columns.
        For rowNum = 0 To UBound(frmGlobal.engineData.lcTimeArray)
            myGrid(0)(rowNum, 0).Value = frmGlobal.EcuUnitsToPercent(frmGlobal.engineData.alFuelCompArray(rowNum)).ToString("F1")
            myGrid(1)(rowNum, 0).Value = frmGlobal.EcuUnitsToAngle(frmGlobal.engineData.alIgnitionCompArray(rowNum)).ToString("F1")
            ' Load cells use the units of engineData.loadType; any other load type leaves those
            ' cells as they were.
            Select Case frmGlobal.engineData.loadType
                Case frmGlobal.LOAD_TYPE_TPS
                    myGrid(2)(rowNum, 0).Value = frmGlobal.EcuUnitsToPercent(frmGlobal.engineData.alLoadArray(rowNum)).ToString("F1")
                Case frmGlobal.LOAD_TYPE_MAP
                    myGrid(2)(rowNum, 0).Value = frmGlobal.EcuUnitsToPressure(frmGlobal.engineData.alLoadArray(rowNum)).ToString("F1")
                Case frmGlobal.LOAD_TYPE_MAF
                    myGrid(2)(rowNum, 0).Value = frmGlobal.EcuUnitsToGramsPerRev(frmGlobal.engineData.alLoadArray(rowNum)).ToString("F1")
            End Select

        Next

        ' update launch control
        Dim myFormat As String = ""
        Dim myUnit As String = ""
        Dim myData As Single
        ' myFormat and myUnit are reused for the start channel call below, so each call's outputs
        ' replace the previous ones.
        myData = ecuUnitsToLc(frmGlobal.engineData.alArmChannel, frmGlobal.engineData.alArmValue, myFormat, myUnit)

        channelValueText(0).Text = myData.ToString(myFormat)
        channelValueLabel(0).Text = "Value " + myUnit

        myData = ecuUnitsToLc(frmGlobal.engineData.alStartChannel, frmGlobal.engineData.alStartValue, myFormat, myUnit)
        channelValueText(1).Text = myData.ToString(myFormat)
        channelValueLabel(1).Text = "Value " + myUnit

        tempCombo.SelectedIndex = frmGlobal.engineData.alTempType
        ' Temperature label takes its unit from realTimeData.air.unit.
        tempLabel.Text = "Temperature (" & frmGlobal.realTimeData.air.unit & ")"
        tempValue.Text = frmGlobal.EcuUnitsToTemperature(frmGlobal.engineData.alTempLimit).ToString("F1")

        ' Runs last so threshold visibility follows the channels just loaded.
        updateEnable()

    End Sub

    Private Sub clearAllGrids()

    End Sub

    ''' <summary>
    ''' Creates every control and attaches its handlers; positions are left to moveForm except
    ''' inside the auto-fill group. setupEnable and setupAutoFill must run last because moveForm
    ''' reads grid sizes and the auto-fill button.
    ''' </summary>
    Private Sub setupForm()

        myEnable = New CheckBox
        Me.Controls.Add(myEnable)
        With myEnable
            .Text = "Enable"
            AddHandler .CheckedChanged, AddressOf myEnableCheckChanged
        End With

        dataGrid = New simpleGrid
        Me.Controls.Add(dataGrid)

        With dataGrid
            ' Five rows of 24 px plus 4 gives a height of 124; column widths 200 and 75 plus 1
            ' each give a width of 277, so no scroll bars are needed.
            .RowCount = 5
            .ColumnCount = 2

            .RowHeadersVisible = False
            .ColumnHeadersVisible = False
            .Visible = True

            .ScrollBars = ScrollBars.None
            ' Disabled so the status grid cannot be edited or take focus.
            .Enabled = False

            Dim myHeight As Integer
            myHeight = 0
            For rowNum As Integer = 0 To .RowCount - 1
                .Rows(rowNum).Height = 24
                myHeight = myHeight + .Rows(rowNum).Height
            Next

            myHeight += 4

            .Columns(0).Width = 200
            .Columns(1).Width = 75

            Dim myWidth As Integer = 0
            For colNum As Integer = 0 To .ColumnCount - 1
                myWidth = myWidth + .Columns(colNum).Width + 1
            Next
            .ClearSelection()
            .Size = New Point(myWidth, myHeight)


            For colIndex As Integer = 0 To .ColumnCount - 1
                For rowIndex As Integer = 0 To .RowCount - 1
                    .Item(colIndex, rowIndex).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .Item(colIndex, rowIndex).Style.Format = "F0"
                    .Item(colIndex, rowIndex).Style.BackColor = Color.Blue
                    .Item(colIndex, rowIndex).Style.ForeColor = Color.White
                    .Item(colIndex, rowIndex).Style.Font = New Font("Arial", frmGlobal.fontSize10, FontStyle.Regular)
                    ' Selection colours equal the normal colours so a selected status cell looks
                    ' unselected.
                    .Item(colIndex, rowIndex).Style.SelectionBackColor = .Item(colIndex, rowIndex).Style.BackColor
                    .Item(colIndex, rowIndex).Style.SelectionForeColor = .Item(colIndex, rowIndex).Style.ForeColor
                Next
            Next

        End With

        alFrame = New MyFrameBox
        Me.Controls.Add(alFrame)
        alFrame.Text = "Anti_Lag Control"

        ' Each grid's Tag is its index, which the focus and edit handlers turn back into the
        ' matching GRID_ constant and engineData array.
        For frameIndex As Integer = 0 To UBound(frame)
            frame(frameIndex) = New MyFrameBox
            alFrame.Controls.Add(frame(frameIndex))
            myGrid(frameIndex) = New simpleGrid
            frame(frameIndex).Controls.Add(myGrid(frameIndex))

            With myGrid(frameIndex)
                .Tag = frameIndex
                .Location = New Point(10, 20)
                .RowCount = 1
                .ColumnCount = 8
                AddHandler .GotFocus, AddressOf myGridGotFocus
                AddHandler .CellBeginEdit, AddressOf myGridBeginEdit
                AddHandler .CellEndEdit, AddressOf myGridEndEdit
            End With
        Next
        frame(1).Text = "Ignition Comp"
        frame(0).Text = "Fuel Comp"
        frame(2).Text = "Load"

        myFrame = New MyFrameBox
        Me.Controls.Add(myFrame)
        myFrame.Text = "Start/Arm"

        ' Index 0 builds the arm controls and index 1 the start controls; each Tag holds that
        ' index for the shared handlers.
        For index As Integer = 0 To 1
            channelLabel(index) = New Label
            myFrame.Controls.Add(channelLabel(index))
            With channelLabel(index)
                .AutoSize = True
                .Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
            End With

            channelCheck(index) = New CheckBox
            myFrame.Controls.Add(channelCheck(index))
            With channelCheck(index)
                .AutoSize = True
                .Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
                .Text = "Invert"
                .Tag = index
                AddHandler .CheckedChanged, AddressOf channelCheckCheckedChanged
            End With

            channelCombo(index) = New MyComboBox
            myFrame.Controls.Add(channelCombo(index))
            With channelCombo(index)
                .Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
                .Width = 130
                .MyFormatFlag = TextFormatFlags.HorizontalCenter
                .Items.Clear()
                ' Items are added in lcChannelArray order, so the selected position is the channel
                ' number stored in engineData.
                For i As Integer = 0 To UBound(frmGlobal.lcChannelArray)
                    .Items.Add(frmGlobal.lcChannelArray(i))
                Next
                .Tag = index
                AddHandler .SelectedIndexChanged, AddressOf channelComboSelectedIndexChanged

            End With

            channelValueText(index) = New MyTextBox
            myFrame.Controls.Add(channelValueText(index))
            With channelValueText(index)
                .Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
                .Width = 60
                .TextAlign = HorizontalAlignment.Center
                .Tag = index
                ' Accepts -30000 to 30000, inside the Short range lcToEcuUnits returns.
                .myMinValue = -30000
                .myMaxValue = 30000
                AddHandler .LostFocus, AddressOf channelValueTextLostFocus

            End With

            channelValueLabel(index) = New Label
            myFrame.Controls.Add(channelValueLabel(index))
            With channelValueLabel(index)
                .AutoSize = True
                .Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
            End With

        Next
        channelLabel(0).Text = "Arm Channel"
        channelLabel(1).Text = "Start Channel"

        ' Hidden until updateDisplay sees a cut bit; added to myFrame, so moveForm places it in
        ' that frame's coordinates.
        infoText = New TextBox
        infoText.Visible = False
        myFrame.Controls.Add(infoText)
        With infoText
            .Font = New Font("Arial", frmGlobal.fontSize10, FontStyle.Regular)
            .Text = ""
            .BackColor = Color.Red
            .ForeColor = Color.White
            .Multiline = True
        End With


        alTypeLabel = New Label
        alFrame.Controls.Add(alTypeLabel)
        With alTypeLabel
            .AutoSize = True
            .Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
            .Text = "Rev Limit Type"
        End With
        alTypeCombo = New MyComboBox()
        alFrame.Controls.Add(alTypeCombo)
        ' The combo's position becomes engineData.alType, so lcTypeArray order is the stored type
        ' code.
        AddHandler alTypeCombo.SelectedIndexChanged, AddressOf typeComboSelectedIndexChanged
        With alTypeCombo
            .Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
            .Width = 150
            .MyFormatFlag = TextFormatFlags.HorizontalCenter
            .Items.Clear()
            For i As Integer = 0 To UBound(frmGlobal.lcTypeArray)
                .Items.Add(frmGlobal.lcTypeArray(i))
            Next
        End With

        alDeadBandLabel = New Label
        alFrame.Controls.Add(alDeadBandLabel)
        With alDeadBandLabel
            .AutoSize = True
            .Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
            .Text = "Rev Limit Deadband (RPM)"
        End With

        alDeadBandText = New MyTextBox()
        alFrame.Controls.Add(alDeadBandText)
        ' Deadband accepts 0 to 1000 RPM; the value set here is replaced by loadData later.
        AddHandler alDeadBandText.LostFocus, AddressOf deadBandtextLostFocus
        With alDeadBandText
            .Width = 150
            .myMinValue = 0
            .myMaxValue = 1000
            .myFormat = "F0"
            .myValue = frmGlobal.engineData.alRevLimitRpmDeadBand
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        alRpmLabel = New Label
        alFrame.Controls.Add(alRpmLabel)
        With alRpmLabel
            .AutoSize = True
            .Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
            .Text = "Rev Limit"
        End With

        alRpmText = New MyTextBox()
        alFrame.Controls.Add(alRpmText)
        AddHandler alRpmText.LostFocus, AddressOf rpmTextLostFocus
        With alRpmText
            .Width = 150
            .myMinValue = 0
            ' Rev limit accepts 0 to 30000 RPM, within the Int16 range rpmTextLostFocus converts
            ' to.
            .myMaxValue = 30000
            .myFormat = "F0"
            .myValue = frmGlobal.engineData.alRevLimitRpm
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
        End With

        tempFrame = New MyFrameBox
        Me.Controls.Add(tempFrame)
        tempFrame.Text = "Disable Temperature"
        tempFrame.Width = 200

        tempCombo = New MyComboBox
        tempFrame.Controls.Add(tempCombo)
        AddHandler tempCombo.SelectedIndexChanged, AddressOf tempComboSelectedIndexChanged
        With tempCombo
            .Width = tempFrame.Width - 20
            .Items.Clear()
            For i As Integer = 0 To UBound(frmGlobal.alTempTypeArray)
                .Items.Add(frmGlobal.alTempTypeArray(i))
            Next
            .MyFormatFlag = TextFormatFlags.HorizontalCenter
        End With

        tempValue = New MyTextBox()
        tempFrame.Controls.Add(tempValue)
        ' Limit is shown in display temperature units with one decimal; tempValueLostFocus
        ' converts it back to ECU units.
        AddHandler tempValue.LostFocus, AddressOf tempValueLostFocus
        With tempValue
            .Width = 10
            .myMinValue = 0
            .myMaxValue = 3000
            .myFormat = "F1"
            .myValue = frmGlobal.EcuUnitsToTemperature(frmGlobal.engineData.alTempLimit)
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
            .Width = 100
        End With

        tempLabel = New Label
        tempFrame.Controls.Add(tempLabel)
        With tempLabel
            .AutoSize = True
            .Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
        End With

        ' Grids must exist before setupEnable colours and sizes them.
        setupEnable()

        setupAutoFill()

    End Sub

    ''' <summary>
    ''' Colours the grids from engineData.alEnable and sets their column widths and sizes. moveForm
    ''' sizes the frames from these values. It runs again on every enable change and builds new
    ''' fonts each time.
    ''' </summary>
    Private Sub setupEnable()

        ' Load grid uses axis colours and the two comp grids use grid colours; when disabled, all
        ' three use DISABLE_COLOR with black text.
        For frameIndex As Integer = 0 To UBound(myGrid)
            Dim foreColor As Color
            Dim backColor As Color

            If frmGlobal.engineData.alEnable > 0 Then
                If frameIndex = GRID_LOAD_AL Then
                    foreColor = axisForeColor
                    backColor = axisBackColor
                Else
                    foreColor = gridForeColor
                    backColor = gridBackColor
                End If
            Else
                foreColor = Color.Black
                backColor = frmGlobal.DISABLE_COLOR
            End If

            With myGrid(frameIndex)
                .ScrollBars = ScrollBars.None
                .Visible = True

                For colNum As Integer = 0 To .ColumnCount - 1
                    ' Eight 50 px columns give a grid width of 8 x 50 + 4 = 404; height is one row
                    ' plus a 1 px line and 4 px of border.
                    .Columns(colNum).Width = 50
                    For rowNum As Integer = 0 To .RowCount - 1
                        .Item(colNum, rowNum).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                        .Item(colNum, rowNum).Style.Format = "F1"
                        .Item(colNum, rowNum).Style.BackColor = backColor
                        .Item(colNum, rowNum).Style.ForeColor = foreColor
                        .Item(colNum, rowNum).Style.Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
                    Next
                Next

                .Height = (.Rows(0).Height + 1) * .RowCount + 4
                .Width = .Columns(0).Width * .ColumnCount + 4

            End With
        Next

    End Sub

    ''' <summary>
    ''' Layout runs only after setup; SetupWindow calls moveForm itself once the controls exist.
    ''' </summary>
    Private Sub frmAntiLagControl_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Resize
        If Not setupFlag Then
            moveForm()
        Else
            ' let it go, it will call it at the end of setup
        End If
    End Sub

    ''' <summary>
    ''' Also raised when a move ends, so the saved position follows drags as well as resizes.
    ''' </summary>
    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As EventArgs) Handles Me.ResizeEnd
        SaveFormPosition()
    End Sub

    ' ######################################
    ' Capture focus data grids
    ' ######################################

    Private Sub updateSelectedGrid(ByVal gridNumber As Byte)
        ' Clears the selection in every grid whose index differs from gridNumber, so edits and
        ' smoothing only ever see one grid's selection.
        For tmpNum As Integer = 0 To UBound(myGrid)
            If gridNumber <> tmpNum Then
                myGrid(tmpNum).ClearSelection()
            Else
                ' don't clear selection
            End If
        Next
    End Sub

    ''' <summary>
    ''' Records the focused grid for Smooth and frmActivated and clears the other grids' selections.
    ''' </summary>
    Private Sub myGridGotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim tmpTag As Object = CType(sender, simpleGrid).Tag
        updateSelectedGrid(tmpTag)
        gridWithFocus = tmpTag
    End Sub

    ''' <summary>
    ''' Computes the bounding rectangle of the selected cells, which may not be contiguous. Example:
    ''' selected cells at columns 2 and 5 of row 0 give colMin 2, colMax 5, rowMin and rowMax 0.
    ''' With nothing selected the previous bounds stay.
    ''' </summary>
    Private Sub FindMaxMinSelectedRegion(ByVal tmpGrid As simpleGrid)
        Dim colNum, rowNum As Integer
        Dim numSelectedCells As Integer

        numSelectedCells = tmpGrid.GetCellCount(DataGridViewElementStates.Selected)
        If numSelectedCells <> 0 Then
            selectedRowMax = tmpGrid.SelectedCells(0).RowIndex
            selectedRowMin = tmpGrid.SelectedCells(0).RowIndex
            selectedColMax = tmpGrid.SelectedCells(0).ColumnIndex
            selectedColMin = tmpGrid.SelectedCells(0).ColumnIndex

            If numSelectedCells >= 2 Then
                For index As Integer = 1 To numSelectedCells - 1
                    rowNum = tmpGrid.SelectedCells(index).RowIndex
                    colNum = tmpGrid.SelectedCells(index).ColumnIndex
                    If selectedRowMax < rowNum Then selectedRowMax = rowNum
                    If selectedRowMin > rowNum Then selectedRowMin = rowNum
                    If selectedColMax < colNum Then selectedColMax = colNum
                    If selectedColMin > colNum Then selectedColMin = colNum
                Next
            End If
        Else
            'No cells are selected
        End If
    End Sub


    Private Sub myGridBeginEdit(ByVal sender As Object, ByVal e As DataGridViewCellCancelEventArgs)
        Dim tmpTag As Object = CType(sender, simpleGrid).Tag
        ' White background marks the cell being edited; myGridEndEdit restores the scheme colours.
        myGrid(tmpTag).Item(e.ColumnIndex, e.RowIndex).Style.BackColor = Color.White
        ' Bounds are taken before the edit starts, so myGridEndEdit can spread the typed value
        ' over the whole selection.
        FindMaxMinSelectedRegion(myGrid(tmpTag))
    End Sub

    ''' <summary>
    ''' Restores the cell colours, reads the typed value, writes it into every column of the
    ''' selected rectangle, then sends the data once and reloads so the grid shows the stored
    ''' converted values.
    ''' </summary>
    Private Sub myGridEndEdit(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
        Dim newValue As Single
        Dim tmpTag As Object = CType(sender, simpleGrid).Tag

        With myGrid(tmpTag)
            ' Same colour scheme as setupEnable uses.
            If frmGlobal.engineData.alEnable = 0 Then
                .Item(e.ColumnIndex, e.RowIndex).Style.BackColor = frmGlobal.DISABLE_COLOR
                .Item(e.ColumnIndex, e.RowIndex).Style.ForeColor = Color.Black
            ElseIf tmpTag = GRID_LOAD_AL Then
                .Item(e.ColumnIndex, e.RowIndex).Style.BackColor = axisBackColor
                .Item(e.ColumnIndex, e.RowIndex).Style.ForeColor = axisForeColor
            Else
                .Item(e.ColumnIndex, e.RowIndex).Style.BackColor = gridBackColor
                .Item(e.ColumnIndex, e.RowIndex).Style.ForeColor = gridForeColor
            End If

            Try
                newValue = .Item(e.ColumnIndex, e.RowIndex).Value
            Catch
                ' Text that is not a number keeps the stored values.
                loadData()
                Exit Sub
            End Try
        End With

        ' Each selected column gets the same value with the increasing check on; row is not used
        ' by adjustArray because the arrays have one row.
        For rowNum As Integer = selectedRowMin To selectedRowMax
            For colNum As Integer = selectedColMin To selectedColMax
                adjustArray(newValue, colNum, rowNum, tmpTag, True)
            Next
        Next

        frmEthernet.WriteLaunchControl()
        loadData()

    End Sub

    ''' <summary>
    ''' Converts a display value into ECU units for the grid given by index and stores it at column
    ''' col of the matching engineData array. Load values may be checked against their stored
    ''' neighbours before storing; a rejection shows a message and reloads the grid.
    ''' </summary>
    Private Sub adjustArray(ByVal newValue As Single, ByVal col As Integer, ByVal row As Integer, ByVal index As Integer, Optional ByVal checkForIncreasingFlag As Boolean = False)
        Dim changeOkay As Boolean

        Select Case index
            Case GRID_LOAD_AL
                Dim myLoad As Short
                Select Case frmGlobal.engineData.loadType
                    Case frmGlobal.LOAD_TYPE_TPS
                        ' If loadType matches none of these, myLoad stays 0.
                        myLoad = frmGlobal.PercentToEcuUnits(newValue)
                    Case frmGlobal.LOAD_TYPE_MAP
                        myLoad = frmGlobal.PressureToEcuUnits(newValue)
                    Case frmGlobal.LOAD_TYPE_MAF
                        myLoad = frmGlobal.GramsPerRevToEcuUnits(newValue)
                End Select

                ' Strictly increasing is checked in ECU units against the stored neighbours:
                ' column 0 checks only the next column and column 7 only the previous one.
                ' Example: stored 10, 20, 30 in columns 0 to 2; typing 25 in column 1 passes,
                ' typing 35 fails because 35 is not below 30.
                If checkForIncreasingFlag Then
                    changeOkay = False

                    Select Case col
                        Case 0
                            If myLoad < frmGlobal.engineData.alLoadArray(col + 1) Then
                                changeOkay = True
                            End If
                        Case 7
                            If myLoad > frmGlobal.engineData.alLoadArray(col - 1) Then
                                changeOkay = True
                            End If
                        Case Else
                            If (myLoad < frmGlobal.engineData.alLoadArray(col + 1) And _
                                myLoad > frmGlobal.engineData.alLoadArray(col - 1)) Then
                                changeOkay = True
                            End If
                    End Select
                Else
                    changeOkay = True
                End If

                If changeOkay Then
                    frmGlobal.engineData.alLoadArray(col) = myLoad
                Else
                    frmMain.myMsgBox("Load axis must be increasing", myMsgBoxType.Ok)
                    ' restore grid with previous values
                    loadData()

                End If
            Case GRID_FUEL_AL
                frmGlobal.engineData.alFuelCompArray(col) = frmGlobal.PercentToEcuUnits(newValue)
            Case GRID_IGN_AL
                frmGlobal.engineData.alIgnitionCompArray(col) = frmGlobal.AngleToEcuUnits(newValue)

            Case Else
                ' Reached when index is not one of the three grid constants, such as GRID_NONE.
                MsgBox("unknown")
        End Select

    End Sub

    ' ######################################
    ' pop up menu - custom context menu
    ' ######################################
    Private Sub menuSmooth_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuSmooth.Click
        ' Smooths the selection in the grid that last had focus.
        Smooth()
    End Sub

    ''' <summary>
    ''' Linear interpolation down one column between the values shown at rowMin and rowMax, written
    ''' back through adjustArray without the increasing check. Example: rows 0 to 4 showing 10 and
    ''' 30 give delta 5 and values 10, 15, 20, 25, 30. A span of zero changes nothing.
    ''' </summary>
    Private Sub SmoothCol(ByVal col As Integer, ByVal rowMin As Integer, ByVal rowMax As Integer, ByVal myGrid As simpleGrid)
        Dim rowNumber As Integer
        Dim myCounter As Integer, mySpan As Integer
        Dim delta As Single, value1 As Single, value2 As Single, newValue As Single
        mySpan = rowMax - rowMin
        If mySpan <> 0 Then
            value2 = myGrid(col, rowMax).Value
            value1 = myGrid(col, rowMin).Value
            delta = (value2 - value1) / mySpan
            For rowNumber = rowMin To rowMax
                myCounter = rowNumber - rowMin
                newValue = value1 + delta * myCounter
                adjustArray(newValue, col, rowNumber, gridWithFocus, False)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Same interpolation along one row between columns colMin and colMax. Example: columns 2 and 6
    ''' showing 10 and 30 give delta 5 and values 10, 15, 20, 25, 30 in columns 2 to 6. Endpoints
    ''' come from the displayed text, so they carry the display rounding.
    ''' </summary>
    Private Sub SmoothRow(ByVal row As Integer, ByVal colMin As Integer, ByVal colMax As Integer, ByVal myGrid As simpleGrid)
        Dim colNumber As Integer
        Dim myCounter As Integer, mySpan As Integer
        Dim delta As Single, value1 As Single, value2 As Single, newValue As Single
        mySpan = colMax - colMin
        If mySpan <> 0 Then
            value2 = myGrid(colMax, row).Value
            value1 = myGrid(colMin, row).Value
            delta = (value2 - value1) / mySpan

            For colNumber = colMin To colMax
                myCounter = colNumber - colMin
                newValue = value1 + delta * myCounter
                adjustArray(newValue, colNumber, row, gridWithFocus, False)
            Next
        End If
    End Sub


    ''' <summary>
    ''' Interpolates row 0 of the focused grid between the outermost selected columns, then sends
    ''' the data and reloads. gridWithFocus must already hold a grid index.
    ''' </summary>
    Public Sub Smooth()
        Dim needToUpdateFlag As Boolean
        needToUpdateFlag = True

        ' find min and max rows/cols to smooth
        FindMaxMinSelectedRegion(myGrid(gridWithFocus))
        SmoothRow(0, selectedColMin, selectedColMax, myGrid(gridWithFocus))
        If needToUpdateFlag Then
            frmEthernet.WriteLaunchControl()
            loadData()
        End If
    End Sub

    ''' <summary>
    ''' Builds the auto-fill group and places its controls inside it; moveForm only sizes and
    ''' positions the group, and reads afButton(0).Bottom for the heights of the lower frames.
    ''' </summary>
    Private Sub setupAutoFill()

        afFrame = New MyFrameBox
        afFrame.Text = "Auto Fill"
        Me.Controls.Add(afFrame)

        For index As Integer = 0 To UBound(afButton)
            afButton(index) = New Button
            afFrame.Controls.Add(afButton(index))
            With afButton(index)
                .Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
                AddHandler .Click, AddressOf afbuttonClick
                .Tag = index
                .Width = 100
            End With
        Next

        For index As Integer = 0 To 1
            afText(index) = New MyTextBox
            afFrame.Controls.Add(afText(index))
            afText(index).Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
            afText(index).TextAlign = HorizontalAlignment.Center

            afText(index).myMaxValue = 1000
            afText(index).myMinValue = -1000


            afLabel(index) = New Label
            afFrame.Controls.Add(afLabel(index))
            afLabel(index).AutoSize = True
            afLabel(index).Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
        Next

        afLabel(0).Text = "Max"
        afLabel(1).Text = "Min"
        afButton(0).Text = "Load"
        afButton(1).Visible = False

        afText(0).Width = 50
        afText(1).Width = 50

        ' Defaults fill the load axis from 0 to 100 in display units.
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
    ''' Spreads eight evenly spaced values from min to max over the load axis, with no increasing
    ''' check since the spacing already ascends. Example: min 0 and max 100 give delta 100 / 7 and
    ''' values 0, 14.29, 28.57 up to 100. Equal or reversed bounds show a message and change
    ''' nothing.
    ''' </summary>
    Private Sub afbuttonClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim whichButton As Integer = CType(sender, Button).Tag
        Dim index As Integer

        Dim myMin As Single = Convert.ToSingle(afText(1).SingleValue)
        Dim myMax As Single = Convert.ToSingle(afText(0).SingleValue)
        Dim myDelta As Single
        Dim tmpData As Single
        If myMin < myMax Then
            myDelta = (myMax - myMin) / 7
            For index = 0 To 7
                tmpData = myMin + myDelta * index
                adjustArray(tmpData, index, 0, GRID_LOAD_AL, False)
            Next
            frmEthernet.WriteLaunchControl()
            loadData()
        Else
            frmMain.myMsgBox("min must be less than max", myMsgBoxType.Ok)
        End If
    End Sub

    ''' <summary>
    ''' Writes only outside setup and only on a real change. setupEnable always runs, but it colours
    ''' from engineData.alEnable, which is updated only when the write path runs.
    ''' </summary>
    Private Sub myEnableCheckChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not setupFlag Then
            Dim myData As Byte
            If myEnable.Checked Then
                myData = 1
            Else
                myData = 0
            End If
            If myData <> frmGlobal.engineData.alEnable Then
                frmGlobal.engineData.alEnable = myData
                frmEthernet.WriteLaunchControl()
            End If
        End If
        setupEnable()
    End Sub

    ''' <summary>
    ''' Stores the combo position as the rev-limit type and writes only on a change.
    ''' </summary>
    Private Sub typeComboSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim newData As Byte
        If Not setupFlag Then
            newData = alTypeCombo.SelectedIndex
            If frmGlobal.engineData.alType <> newData Then
                frmGlobal.engineData.alType = newData
                frmEthernet.WriteLaunchControl()
            End If
        End If
        
    End Sub

    ''' <summary>
    ''' Convert.ToInt16 rounds halves to even and throws OverflowException outside the Int16 range.
    ''' The reload runs even with no change so the text is reformatted to whole RPM.
    ''' </summary>
    Private Sub deadBandtextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim newData As Int16
        Dim needToUpdateFlag As Boolean = False
        If Not setupFlag Then
            newData = Convert.ToInt16(alDeadBandText.SingleValue)
            If frmGlobal.engineData.alRevLimitRpmDeadBand <> newData Then
                frmGlobal.engineData.alRevLimitRpmDeadBand = newData
                frmEthernet.WriteLaunchControl()
            End If
            loadData()
        End If

    End Sub

    Private Sub rpmTextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim newData As Int16
        If Not setupFlag Then
            ' Same rounding and write-on-change as the deadband; the reload puts the stored value
            ' back into the box.
            newData = Convert.ToInt16(alRpmText.SingleValue)
            If frmGlobal.engineData.alRevLimitRpm <> newData Then
                frmGlobal.engineData.alRevLimitRpm = newData
                frmEthernet.WriteLaunchControl()
            End If
            loadData()
        End If
    End Sub

    ''' <summary>
    ''' Stores the combo position as the temperature type and writes only on a change.
    ''' </summary>
    Private Sub tempComboSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim newData As Byte
        If Not setupFlag Then
            newData = tempCombo.SelectedIndex
            If frmGlobal.engineData.alTempType <> newData Then
                frmGlobal.engineData.alTempType = newData
                frmEthernet.WriteLaunchControl()
            End If
        End If
    End Sub

    Private Sub tempValueLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim newData As Int16
        If Not setupFlag Then
            ' Compared in ECU units, so a retyped value that converts to the same stored value
            ' causes no write.
            newData = frmGlobal.TemperatureToEcuUnits(tempValue.SingleValue)
            If frmGlobal.engineData.alTempLimit <> newData Then
                frmGlobal.engineData.alTempLimit = newData
                frmEthernet.WriteLaunchControl()
            End If
            loadData()
        End If
    End Sub

    Private Sub channelCheckCheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not setupFlag Then
            ' Tag picks the arm (0) or start (1) invert flag.
            Dim tmpIndex As Byte = CType(sender, CheckBox).Tag
            Dim tmpData As Byte
            If channelCheck(tmpIndex).Checked Then
                tmpData = 1
            Else
                tmpData = 0
            End If
            Select Case tmpIndex
                Case 0
                    If frmGlobal.engineData.alArmInvertFlag <> tmpData Then
                        frmGlobal.engineData.alArmInvertFlag = tmpData
                        frmEthernet.WriteLaunchControl()
                    End If
                Case 1
                    If frmGlobal.engineData.alStartInvertFlag <> tmpData Then
                        frmGlobal.engineData.alStartInvertFlag = tmpData
                        frmEthernet.WriteLaunchControl()
                    End If
            End Select

        End If
    End Sub

    ''' <summary>
    ''' Stores the new channel, then reloads. Reloading refreshes the threshold format and unit and
    ''' lets updateEnable show or hide the box. alArmValue and alStartValue stay as stored unit
    ''' values and are read again under the new channel type.
    ''' </summary>
    Private Sub channelComboSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim tmpIndex As Byte
        Dim tmpData As Byte
        If Not setupFlag Then
            tmpIndex = DirectCast(sender, MyComboBox).Tag
            tmpData = channelCombo(tmpIndex).SelectedIndex
            Select Case tmpIndex
                Case 0
                    If frmGlobal.engineData.alArmChannel <> tmpData Then
                        frmGlobal.engineData.alArmChannel = tmpData
                        frmEthernet.WriteLaunchControl()
                    End If
                Case 1
                    If frmGlobal.engineData.alStartChannel <> tmpData Then
                        frmGlobal.engineData.alStartChannel = tmpData
                        frmEthernet.WriteLaunchControl()
                    End If
            End Select
            loadData()
        End If
    End Sub

    Private Sub channelValueTextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Converts the typed threshold with the currently stored channel type for that index, so
        ' for a digital channel it becomes 0; the reload then shows the value read back in that
        ' channel's format and unit.
        Dim tmpIndex As Integer = DirectCast(sender, MyTextBox).Tag
        Dim newData As Single
        Dim newDataEcu As Short
        If Not setupFlag Then

            Select Case tmpIndex
                Case 0
                    newData = channelValueText(tmpIndex).myValue
                    newDataEcu = lcToEcuUnits(frmGlobal.engineData.alArmChannel, newData)
                    If frmGlobal.engineData.alArmValue <> newDataEcu Then
                        frmGlobal.engineData.alArmValue = newDataEcu
                        frmEthernet.WriteLaunchControl()
                    End If
                Case 1
                    newData = channelValueText(tmpIndex).myValue
                    newDataEcu = lcToEcuUnits(frmGlobal.engineData.alStartChannel, newData)
                    If frmGlobal.engineData.alStartValue <> newDataEcu Then
                        frmGlobal.engineData.alStartValue = newDataEcu
                        frmEthernet.WriteLaunchControl()
                    End If
            End Select
            loadData()
        End If
    End Sub


End Class
