''' <summary>
''' Window for viewing and editing the launch control settings held in engineData. It has a
''' read-only status grid fed from realTimeData, three one-row, eight-column tables (rev limit,
''' ignition comp and time), and controls for the type, deadband and arm/start channels. setupForm
''' builds the controls once on Load. SetupWindow then fills them through setupFrame and loadData,
''' and lays them out with moveForm. setupFlag is True while controls are being filled, so change
''' handlers do not write back. Each edit stores the converted value in engineData and calls
''' frmEthernet.WriteLaunchControl, and most handlers then call loadData so the display shows the
''' stored value.
''' </summary>
Public Class frmLaunchControl

    ''' <summary>
    ''' Index of this window's entry in saveWindow, where position, state and open flag are kept
    ''' between sessions.
    ''' </summary>
    Dim windowNumber As Integer
    ''' <summary>
    ''' True while controls are being created or filled. Change handlers, moveForm and the Resize
    ''' handler check it and skip their work while it is set.
    ''' </summary>
    Dim setupFlag As Boolean
    ''' <summary>
    ''' Colours used for the time grid (myGrid(2)) when the feature is enabled.
    ''' </summary>
    Dim axisForeColor As Color, axisBackColor As Color
    ''' <summary>
    ''' Colours used for the rev limit and ignition grids when the feature is enabled.
    ''' </summary>
    Dim gridForeColor As Color, gridBackColor As Color
    ''' <summary>
    ''' Tag of the last table grid to get focus, or GRID_NONE. Smooth and updateSelectedGrid act on
    ''' this grid.
    ''' </summary>
    Dim gridWithFocus As Byte
    ''' <summary>
    ''' Sentinel for "no grid focused". It never matches a grid index, so updateSelectedGrid clears
    ''' the selection on every grid when given it.
    ''' </summary>
    Private Const GRID_NONE = 255
    ''' <summary>
    ''' The three GRID_ constants match the myGrid indexes: 0 rev limit, 1 ignition comp, 2 time,
    ''' the same indexes adjustArray switches on.
    ''' </summary>
    Private Const GRID_REV_LIMIT_LC = 0
    Private Const GRID_IGN_LC = 1
    Private Const GRID_TIME_LC = 2

    ''' <summary>
    ''' Row indexes into dataGrid. Column 0 holds the captions set in setupFrame and column 1 the
    ''' live values written by updateDisplay.
    ''' </summary>
    Const DATA_ROW_STATE = 0
    Const DATA_ROW_REV_LIMIT = 1
    Const DATA_ROW_IGNITION_LC = 2
    Const DATA_ROW_TIME = 3
    Const DATA_ROW_PRI_REV_LIMIT = 4

    ' left side 
    Dim dataGrid As simpleGrid
    ''' <summary>
    ''' Checkbox mirroring engineData.lcEnable. Toggling it writes the flag and recolours the grids.
    ''' </summary>
    Dim myEnable As CheckBox
    ' 
    Dim myGrid(5) As simpleGrid
    ''' <summary>
    ''' frame(i) is the box around myGrid(i) and is sized from the grid in moveForm.
    ''' </summary>
    Dim frame(5) As MyFrameBox
    ''' <summary>
    ''' The "Start/Arm" box holding the channel controls and the red info text.
    ''' </summary>
    Dim myFrame As MyFrameBox


    ''' <summary>
    ''' Rev limit type selector. Its SelectedIndex is stored directly as engineData.lcType.
    ''' </summary>
    Dim typeLabel As Label
    Dim typeCombo As MyComboBox
    ''' <summary>
    ''' Deadband entry limited to 0 to 1000 and written to engineData.lcRevLimitRpmDeadBand when it
    ''' loses focus.
    ''' </summary>
    Dim deadBandLabel As Label
    Dim deadBandText As MyTextBox


    ''' <summary>
    ''' Index 0 of each channel array is the arm channel and index 1 the start channel. The Tag on
    ''' each control carries that index to the shared handlers.
    ''' </summary>
    Dim channelLabel(1) As Label
    Dim channelCombo(1) As MyComboBox
    Dim channelCheck(1) As CheckBox
    Dim channelValueText(1) As MyTextBox
    Dim channelValueLabel(1) As Label

    ' selection 
    Dim selectedRowMax As Integer
    ''' <summary>
    ''' Bounding box of the selected cells, filled by FindMaxMinSelectedRegion. It is shared between
    ''' myGridBeginEdit, myGridEndEdit and Smooth, so the edit-end code uses the region captured
    ''' when the edit began.
    ''' </summary>
    Dim selectedRowMin As Integer
    Dim selectedColMax As Integer
    Dim selectedColMin As Integer
    ' auto fill
    Dim afFrame As MyFrameBox
    ''' <summary>
    ''' Auto fill controls: index 0 is Max and index 1 is Min for the texts and labels. Only button
    ''' 0 ("Time") is shown.
    ''' </summary>
    Dim afButton(1) As Button
    Dim afLabel(1) As Label
    Dim afText(1) As MyTextBox

    ''' <summary>
    ''' Multiline red box shown by updateDisplay only while fuel or ignition is being cut.
    ''' </summary>
    Dim infoText As TextBox

    ''' <summary>
    ''' The "Launch Control" box holding the three table frames and the type and deadband controls.
    ''' </summary>
    Dim lcFrame As MyFrameBox

    ''' <summary>
    ''' Marks this window as focused using the same number as windowNumber, then clears the
    ''' selection on every grid except the one that last had focus.
    ''' </summary>
    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        windowWithFocus = 79
        updateSelectedGrid(gridWithFocus)

    End Sub
    ''' <summary>
    ''' Clears the shared focus marker so other code no longer treats this window as active.
    ''' </summary>
    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        windowWithFocus = 0
    End Sub
    ''' <summary>
    ''' The open flag is cleared only when the user closes the window, so a close caused by the
    ''' application exiting keeps the window marked open for the next session. The window state is
    ''' saved in both cases.
    ''' </summary>
    Private Sub frmFormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Dim tmpReason As System.Windows.Forms.CloseReason = e.CloseReason
        If tmpReason = CloseReason.UserClosing Then
            saveWindow(windowNumber).open = False
        End If
        saveWindow(windowNumber).windowState = Me.WindowState
        ' When overrideDisposeFlag is set, the close is cancelled and the form is only hidden, so
        ' this instance and its controls can be shown again later.
        If overrideDisposeFlag = True Then
            e.Cancel = True
            Me.Visible = False
        End If

    End Sub
    ''' <summary>
    ''' setupFlag is set before InitializeComponent so that any Resize raised before Load, when the
    ''' runtime-built controls do not exist yet, does not run moveForm.
    ''' </summary>
    Public Sub New()
        setupFlag = True

        InitializeComponent()

        ' name window and menu here 
        Me.Text = "Launch Control"
        windowNumber = 79

        Me.DoubleBuffered = True

        gridWithFocus = GRID_NONE

        ' axis and grid coloring
        axisBackColor = Color.SkyBlue
        axisForeColor = Color.Black
        gridBackColor = Color.Aquamarine
        gridForeColor = Color.Black
    End Sub
    ''' <summary>
    ''' Shows the window with its saved placement, fills it from engineData and then lays it out.
    ''' Load must already have run setupForm, because every control used here is created there.
    ''' </summary>
    Public Sub SetupWindow()
        saveWindow(windowNumber).open = True
        ' The saved position and the fixed 910 by 370 client size are applied only in Normal
        ' state. A minimized or maximized window keeps the bounds Windows gives it.
        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
            Me.ClientSize = New Point(910, 370)
        End If
        Me.WindowState = saveWindow(windowNumber).windowState
        Me.Visible = True

        ' setupFrame runs with setupFlag set, so the Checked and SelectedIndex assignments in
        ' loadData do not trigger write-backs to engineData.
        setupFlag = True
        setupFrame()
        ' The flag must be cleared before moveForm, which does nothing while it is set.
        setupFlag = False
        moveForm()
        clearAllGrids()
    End Sub
    ''' <summary>
    ''' Only Normal-state bounds are saved, so a minimized or maximized size never replaces the
    ''' restorable position. This is called on ResizeEnd.
    ''' </summary>
    Public Sub SaveFormPosition()
        If Me.WindowState = FormWindowState.Normal Then
            saveWindow(windowNumber).top = Me.Top
            saveWindow(windowNumber).left = Me.Left
            saveWindow(windowNumber).width = Me.Width
            saveWindow(windowNumber).height = Me.Height
        End If
    End Sub

    ''' <summary>
    ''' Creates all runtime controls. Values are filled later by SetupWindow, so setupFlag guards
    ''' the handlers attached here.
    ''' </summary>
    Private Sub frmLaunchControl_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        setupFlag = True
        setupForm()
        setupFlag = False
    End Sub
    ''' <summary>
    ''' Refreshes column 1 of the status grid and the info box. While ecuOnline is False it only
    ''' blanks the values, leaving the captions in column 0.
    ''' </summary>
    Public Sub updateDisplay()

        If ecuOnline = True Then


            ' When disabled, every value cell shows "--", then the state row is overwritten with
            ' "Disabled".
            If engineData.lcEnable = 0 Then
                ' disabled 
                Dim row As Integer
                For row = 0 To dataGrid.RowCount - 1
                    dataGrid.Item(1, row).Value = "--"
                Next
                dataGrid.Item(1, DATA_ROW_STATE).Value = "Disabled"

            Else
                ' enabled 
                dataGrid.Item(1, DATA_ROW_TIME).Value = realTimeData.lcTime.ToString("F2")
                ' The primary rev limit is shown only when primaryRevLimitType is above zero.
                If engineData.primaryRevLimitType > 0 Then
                    dataGrid.Item(1, DATA_ROW_PRI_REV_LIMIT).Value = engineData.primaryRevLimitRpm.ToString("F0")
                Else
                    dataGrid.Item(1, DATA_ROW_PRI_REV_LIMIT).Value = "--"
                End If

                ' who's controlling the rev limit
                dataGrid.Item(1, DATA_ROW_IGNITION_LC).Value = (compFactors.lcIgnitionComp / 10.0!).ToString("F1")

                ' The lcState bits are tested in priority order. RUNNING wins over everything.
                ' ARMED together with START reads "Done" with no rev limit. ARMED alone reads
                ' "Armed" with the current limit. Any other combination reads "Not Armed". And-ing
                ' with a flag gives a nonzero value that VB treats as True.
                If realTimeData.lcState And LC_STATE_RUNNING Then
                    dataGrid.Item(1, DATA_ROW_STATE).Value = "Running"
                    dataGrid.Item(1, DATA_ROW_REV_LIMIT).Value = realTimeData.lcRevLimitRpm.ToString("F0")
                ElseIf realTimeData.lcState And LC_STATE_ARMED Then
                    If realTimeData.lcState And LC_STATE_START Then
                        dataGrid.Item(1, DATA_ROW_STATE).Value = "Done"
                        dataGrid.Item(1, DATA_ROW_REV_LIMIT).Value = "--"
                    Else
                        dataGrid.Item(1, DATA_ROW_STATE).Value = "Armed"
                        dataGrid.Item(1, DATA_ROW_REV_LIMIT).Value = realTimeData.lcRevLimitRpm.ToString("F0")
                    End If
                Else
                    dataGrid.Item(1, DATA_ROW_STATE).Value = "Not Armed"
                    dataGrid.Item(1, DATA_ROW_REV_LIMIT).Value = "--"
                End If

            End If



            ' update info text 

            If (realTimeData.fuelDisable And 32) Or (realTimeData.ignitionDisable And 32) Then
                infoText.Text = "Launch Control Active:" + vbCrLf
                If realTimeData.fuelDisable And 32 Then
                    infoText.AppendText("Cut Fuel" + vbCrLf)
                End If
                If realTimeData.ignitionDisable And 32 Then
                    infoText.AppendText("Cut Ignition" + vbCrLf)
                End If

                infoText.Visible = True
            Else
                infoText.Visible = False
            End If


        Else
            Dim row As Integer
            For row = 0 To dataGrid.RowCount - 1
                dataGrid.Item(1, row).Value = ""
            Next

        End If

    End Sub
    ''' <summary>
    ''' Shows the value entry for a channel only when its selected index is above
    ''' LC_CHANNEL_DIGITAL_INPUT_7. Index 1 is the start channel and index 0 the arm channel.
    ''' loadData calls this after a channel changes.
    ''' </summary>
    Private Sub updateEnable()
        Dim tmpFlag As Boolean
        If engineData.lcStartChannel > LC_CHANNEL_DIGITAL_INPUT_7 Then
            tmpFlag = True
        Else
            tmpFlag = False

        End If
        channelValueText(1).Visible = tmpFlag
        channelValueLabel(1).Visible = tmpFlag


        If engineData.lcArmChannel > LC_CHANNEL_DIGITAL_INPUT_7 Then
            tmpFlag = True
        Else
            tmpFlag = False

        End If
        channelValueText(0).Visible = tmpFlag
        channelValueLabel(0).Visible = tmpFlag


    End Sub

    ''' <summary>
    ''' Positions every runtime control from the current sizes. Each location depends on the Bottom
    ''' or Right of one placed earlier, so the statement order matters. It does nothing while
    ''' setupFlag is set.
    ''' </summary>
    Private Sub moveForm()
        Dim index As Integer

        If setupFlag = False Then


            ' afFrame's width is fixed first because myFrame's width below is derived from it.
            afFrame.Width = 120
            For index = 0 To UBound(frame)
                ' Each frame is its grid plus a 20-pixel margin in width and 35 in height, leaving
                ' room for the frame caption. For a 404 by 30 grid this gives 424 by 65.
                frame(index).Size = New Point(myGrid(index).Width + 20, myGrid(index).Height + 35)
            Next


            myEnable.Location = New Point(10, 10)
            dataGrid.Location = New Point(10, myEnable.Bottom + 7)

            ' axis 
            lcFrame.Location = New Point(dataGrid.Right + 10, 10)


            ' lcFrame fits one column of table frames plus the type and deadband column to its
            ' right, and three frames stacked with 10-pixel gaps.
            lcFrame.Size = New Point(frame(0).Width + 20 + typeCombo.Width + 10, frame(0).Height * 3 + 50)


            frame(0).Location = New Point(10, 20)

            frame(1).Location = New Point(10, frame(0).Bottom + 10)
            frame(2).Location = New Point(10, frame(1).Bottom + 10)

            ' frame(3) to frame(5) are positioned the same way as 0 to 2, in their own stack.
            frame(3).Location = New Point(10, 20)
            frame(4).Location = New Point(10, frame(3).Bottom + 10)
            frame(5).Location = New Point(10, frame(4).Bottom + 10)

            typeLabel.Location = New Point(frame(0).Right + 10, 30)
            typeCombo.Location = New Point(typeLabel.Left, typeLabel.Bottom + 10)
            deadBandLabel.Location = New Point(typeLabel.Left, typeCombo.Bottom + 10)
            deadBandText.Location = New Point(typeLabel.Left, deadBandLabel.Bottom + 10)


            channelLabel(0).Location = New Point(10, 20)
            channelCombo(0).Location = New Point(channelLabel(0).Left, channelLabel(0).Bottom + 10)
            channelCheck(0).Location = New Point(channelCombo(0).Right - 50, 19)
            channelValueLabel(0).Location = New Point(channelCombo(0).Left, channelCombo(0).Bottom + 10)
            ' Each value box is right-aligned under its channel combo and raised by
            ' LabelToTextBoxOffset to line up with its label.
            channelValueText(0).Location = New Point(channelCombo(0).Right - channelValueText(0).Width, channelValueLabel(0).Top - LabelToTextBoxOffset)

            ' The start channel group is placed 30 pixels to the right of the arm channel's value
            ' box.
            channelLabel(1).Location = New Point(channelValueText(0).Right + 30, 20)
            channelCombo(1).Location = New Point(channelLabel(1).Left, channelLabel(1).Bottom + 10)
            channelCheck(1).Location = New Point(channelCombo(1).Right - 50, 19)
            channelValueLabel(1).Location = New Point(channelCombo(1).Left, channelCombo(1).Bottom + 10)

            channelValueText(1).Location = New Point(channelCombo(1).Right - channelValueText(1).Width, channelValueLabel(1).Top - LabelToTextBoxOffset)


            ' auto fill 
            afFrame.Height = afButton(0).Bottom + 10
            afFrame.Location = New Point(lcFrame.Left, lcFrame.Bottom + 10)

            ' results frame 
            myFrame.Width = lcFrame.Width - afFrame.Width - 10
            myFrame.Height = afFrame.Height
            myFrame.Location = New Point(afFrame.Right + 10, lcFrame.Bottom + 10)
            ' The info text sits inside myFrame to the right of the start channel controls and
            ' fills the rest of the frame.
            infoText.Location = New Point(channelCombo(1).Right + 40, 10)
            infoText.Size = New Point(myFrame.Width - infoText.Left - 10, myFrame.Height - 20)


        End If
    End Sub

    ''' <summary>
    ''' Writes the captions of the status grid, then copies engineData into the editing controls.
    ''' </summary>
    Private Sub setupFrame()

        dataGrid.Item(0, DATA_ROW_STATE).Value = "State"
        dataGrid.Item(0, DATA_ROW_REV_LIMIT).Value = "Rev Limit"
        dataGrid.Item(0, DATA_ROW_IGNITION_LC).Value = "Ignition Comp"
        dataGrid.Item(0, DATA_ROW_TIME).Value = "Time (sec)"
        dataGrid.Item(0, DATA_ROW_PRI_REV_LIMIT).Value = "Primary Rev Limit"


        loadData()
    End Sub
    ''' <summary>
    ''' Copies every stored setting into the controls and converts raw values for display. Handlers
    ''' call it after a write so the controls show what was actually stored.
    ''' </summary>
    Private Sub loadData()

        If engineData.lcEnable > 0 Then
            myEnable.Checked = True
        Else
            myEnable.Checked = False
        End If

        If engineData.lcArmInvertFlag > 0 Then
            channelCheck(0).Checked = True
        Else
            channelCheck(0).Checked = False
        End If
        If engineData.lcStartInvertFlag > 0 Then
            channelCheck(1).Checked = True
        Else
            channelCheck(1).Checked = False
        End If

        ' The combo indexes are used directly as the stored channel and type numbers, so the item
        ' order in lcChannelArray and lcTypeArray must match the stored codes.
        channelCombo(0).SelectedIndex = engineData.lcArmChannel
        channelCombo(1).SelectedIndex = engineData.lcStartChannel
        deadBandText.Text = engineData.lcRevLimitRpmDeadBand.ToString("F0")
        typeCombo.SelectedIndex = engineData.lcType


        Dim index As Integer
        ' The loop bound comes from lcTimeArray, so the rev limit and ignition arrays and each
        ' grid's eight columns must be at least that long.
        For index = 0 To UBound(engineData.lcTimeArray)
            myGrid(2).Item(index, 0).Value = (EcuUnitsToTime(CUShort(engineData.lcTimeArray(index)))).ToString("F2")
            myGrid(0).Item(index, 0).Value = engineData.lcRevLimitRpmArray(index).ToString("F0")
            myGrid(1).Item(index, 0).Value = (EcuUnitsToAngle(engineData.lcIgnitionCompArray(index))).ToString("F1")
        Next


        ' arm channel 
        Dim tmpFormat As String = ""
        Dim units As String = ""
        Dim tmpSingle As Single
        ' ecuUnitsToLc is given the stored arm channel and raw value. The tmpFormat and units it
        ' is given are then used as the number format and the label's unit text.
        tmpSingle = ecuUnitsToLc(engineData.lcArmChannel, engineData.lcArmValue, tmpFormat, units)
        channelValueText(0).Text = tmpSingle.ToString(tmpFormat)
        channelValueLabel(0).Text = "Value " + units


        ' start channel 
        tmpSingle = ecuUnitsToLc(engineData.lcStartChannel, engineData.lcStartValue, tmpFormat, units)
        channelValueText(1).Text = tmpSingle.ToString(tmpFormat)
        channelValueLabel(1).Text = "Value " + units

        ' Runs last so that visibility follows the channels loaded above.
        updateEnable()
    End Sub
    Private Sub clearAllGrids()


    End Sub
    ''' <summary>
    ''' Builds every runtime control and attaches its handlers. It runs once from Load with
    ''' setupFlag set. Locations are mostly left to moveForm.
    ''' </summary>
    Private Sub setupForm()

        Dim rowCount As Integer
        Dim columnCount As Integer
        Dim i As Integer
        Dim index As Integer


        myEnable = New CheckBox
        Me.Controls.Add(myEnable)
        With myEnable
            .Text = "Enable"
            AddHandler .CheckedChanged, AddressOf myEnableCheckChanged

        End With


        ' data grid column width to fit the text

        dataGrid = New simpleGrid
        Me.Controls.Add(dataGrid)

        ' The status grid is disabled and has no headers, so it is display only. Its size is
        ' computed so that no scroll bars are needed.
        With dataGrid
            .RowCount = 5
            .ColumnCount = 2
            .RowHeadersVisible = False
            .ColumnHeadersVisible = False
            .Visible = True
            .ScrollBars = ScrollBars.None
            .Enabled = False

            ' Height is 5 rows of 24 plus 4, which gives 124.
            rowCount = 0
            For i = 0 To .RowCount - 1
                .Rows(i).Height = 24
                rowCount = rowCount + .Rows(i).Height

            Next
            rowCount = rowCount + 4

            .Columns(0).Width = 200
            .Columns(1).Width = 75
            ' Each column adds 1 pixel for its border, so the width is 201 + 76 = 277.
            columnCount = 0
            For i = 0 To .ColumnCount - 1
                columnCount = columnCount + .Columns(i).Width + 1
            Next
            .ClearSelection()
            .Size = New Point(columnCount, rowCount)


            Dim column As Integer
            Dim row As Integer
            For column = 0 To .ColumnCount - 1
                For row = 0 To .RowCount - 1

                    .Item(column, row).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .Item(column, row).Style.Format = "F0"

                    .Item(column, row).Style.BackColor = Color.Blue
                    .Item(column, row).Style.ForeColor = Color.White
                    .Item(column, row).Style.Font = New Font("Arial", fontSize10, FontStyle.Regular)
                    ' Selection colours equal the normal colours, so selected cells look the same
                    ' as the others.
                    .Item(column, row).Style.SelectionBackColor = .Item(column, row).Style.BackColor
                    .Item(column, row).Style.SelectionForeColor = .Item(column, row).Style.ForeColor
                Next
            Next
        End With


        ' axis 


        lcFrame = New MyFrameBox
        Me.Controls.Add(lcFrame)
        lcFrame.Text = "Launch Control"

        ' Only the first three frames are added to lcFrame. Each grid gets one row of eight
        ' columns and shares the focus and edit handlers, which identify it by Tag.
        For i = 0 To UBound(frame)
            frame(i) = New MyFrameBox
            If i < 3 Then
                lcFrame.Controls.Add(frame(i))
            End If
            myGrid(i) = New simpleGrid
            frame(i).Controls.Add(myGrid(i))

            With myGrid(i)
                .Tag = i
                .Location = New Point(10, 20)
                .RowCount = 1
                .ColumnCount = 8
                AddHandler .GotFocus, AddressOf myGridGotFocus

                AddHandler .CellBeginEdit, AddressOf myGridBeginEdit
                AddHandler .CellEndEdit, AddressOf myGridEndEdit

            End With
        Next

        frame(0).Text = "Rev Limit"
        frame(2).Text = "Time (sec)"
        frame(1).Text = "Ignition Comp"

        ' shared frame 

        myFrame = New MyFrameBox
        Me.Controls.Add(myFrame)
        myFrame.Text = "Start/Arm"

        typeLabel = New Label
        lcFrame.Controls.Add(typeLabel)
        With typeLabel
            .AutoSize = True
            .Font = New Font("Arial", fontSize8, FontStyle.Regular)
            .Text = "Rev Limit Type"

        End With


        typeCombo = New MyComboBox
        lcFrame.Controls.Add(typeCombo)
        With typeCombo
            .Font = New Font("Arial", fontSize8, FontStyle.Regular)
            .Width = 150
            .MyFormatFlag = TextFormatFlags.HorizontalCenter
            .Items.Clear()
            For i = 0 To UBound(lcTypeArray)
                .Items.Add(lcTypeArray(i))
            Next
            AddHandler .SelectedIndexChanged, AddressOf typeComboSelectedIndexChanged

        End With

        deadBandLabel = New Label
        lcFrame.Controls.Add(deadBandLabel)
        With deadBandLabel
            .AutoSize = True
            .Font = New Font("Arial", fontSize8, FontStyle.Regular)
            .Text = "Rev Limit Deadband (RPM)"

        End With


        deadBandText = New MyTextBox
        lcFrame.Controls.Add(deadBandText)
        With deadBandText
            .Width = 150
            .myMinValue = 0
            .myMaxValue = 1000
            .myFormat = "F0"
            ' The initial value is taken from engineData here and refreshed later by loadData.
            .myValue = engineData.lcRevLimitRpmDeadBand
            .Text = .myValue.ToString(.myFormat)
            .TextAlign = HorizontalAlignment.Center
            AddHandler .LostFocus, AddressOf deadBandtextLostFocus
        End With

        For i = 0 To 1

            channelLabel(i) = New Label
            myFrame.Controls.Add(channelLabel(i))
            With channelLabel(i)
                .AutoSize = True
                .Font = New Font("Arial", fontSize8, FontStyle.Regular)

            End With

            channelCheck(i) = New CheckBox
            myFrame.Controls.Add(channelCheck(i))

            With channelCheck(i)
                .AutoSize = True
                .Font = New Font("Arial", fontSize8, FontStyle.Regular)
                .Text = "Invert"
                .Tag = i
                AddHandler .CheckedChanged, AddressOf channelCheckCheckedChanged
            End With


            channelCombo(i) = New MyComboBox
            myFrame.Controls.Add(channelCombo(i))
            With channelCombo(i)
                .Font = New Font("Arial", fontSize8, FontStyle.Regular)
                .Width = 130
                .MyFormatFlag = TextFormatFlags.HorizontalCenter
                .Items.Clear()
                For index = 0 To UBound(lcChannelArray)
                    .Items.Add(lcChannelArray(index))
                Next
                .Tag = i
                AddHandler .SelectedIndexChanged, AddressOf channelComboSelectedIndexChanged
            End With

            channelValueText(i) = New MyTextBox
            myFrame.Controls.Add(channelValueText(i))
            With channelValueText(i)
                .Font = New Font("Arial", fontSize8, FontStyle.Regular)
                .Width = 60
                .TextAlign = HorizontalAlignment.Center
                .Tag = i
                ' Range limits for the channel value entries. The typed value is converted per
                ' channel in channelValueTextLostFocus.
                .myMinValue = -30000
                .myMaxValue = 30000
                AddHandler .LostFocus, AddressOf channelValueTextLostFocus
            End With
            channelValueLabel(i) = New Label
            myFrame.Controls.Add(channelValueLabel(i))
            With channelValueLabel(i)
                .AutoSize = True
                .Font = New Font("Arial", fontSize8, FontStyle.Regular)
            End With

        Next

        channelLabel(0).Text = "Arm Channel"
        channelLabel(1).Text = "Start Channel"


        ' info text 
        infoText = New TextBox
        infoText.Visible = False
        myFrame.Controls.Add(infoText)
        With infoText
            .Font = New Font("Arial", fontSize10, FontStyle.Regular)
            .Text = ""
            .BackColor = Color.Red
            .ForeColor = Color.White
            .Multiline = True
        End With


        ' setupEnable colours and sizes the grids, and setupAutoFill builds the auto fill box.
        ' Both need the grids and frames created above.
        setupEnable()
        setupAutoFill()

    End Sub

    ''' <summary>
    ''' Colours and sizes every table grid from engineData.lcEnable. The time grid (index 2) uses
    ''' the axis colours, the others use the grid colours, and all use DISABLE_COLOR when the
    ''' feature is off. The local colour variables shadow the fields, so Me. is needed to read the
    ''' fields.
    ''' </summary>
    Private Sub setupEnable()
        Dim axisForeColor As Color
        Dim axisBackColor As Color
        Dim gridCount As Integer
        For gridCount = 0 To UBound(myGrid)
            If engineData.lcEnable > 0 Then
                If gridCount = 2 Then
                    axisForeColor = Me.axisForeColor
                    axisBackColor = Me.axisBackColor
                Else
                    axisForeColor = Me.gridForeColor
                    axisBackColor = Me.gridBackColor

                End If
            Else
                axisForeColor = Color.Black
                axisBackColor = DISABLE_COLOR

            End If


            Dim column As Integer
            Dim row As Integer
            With myGrid(gridCount)
                .ScrollBars = ScrollBars.None
                .Visible = True
                For column = 0 To .ColumnCount - 1
                    .Columns(column).Width = 50
                    For row = 0 To .RowCount - 1
                        .Item(column, row).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                        .Item(column, row).Style.Format = "F1"
                        .Item(column, row).Style.BackColor = axisBackColor
                        .Item(column, row).Style.ForeColor = axisForeColor

                        .Item(column, row).Style.Font = New Font("Arial", fontSize8, FontStyle.Regular)

                    Next
                Next
                ' Each row adds 1 pixel for borders plus 4 in total. Width is 50 per column plus
                ' 4, which is 404 for eight columns.
                .Height = (.Rows(0).Height + 1) * .RowCount + 4

                .Width = .Columns(0).Width * .ColumnCount + 4

            End With

        Next
    End Sub

    ''' <summary>
    ''' Layout is skipped while setupFlag is set, because the controls may not exist yet.
    ''' </summary>
    Private Sub frmLaunchControl_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        If setupFlag = False Then
            moveForm()
        End If
    End Sub
    Private Sub frm_ResizeEnd(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.ResizeEnd
        SaveFormPosition()

    End Sub
    ''' <summary>
    ''' Clears the selection on every grid except gridNumber, so only one table shows a selection.
    ''' </summary>
    Private Sub updateSelectedGrid(ByVal gridNumber As Byte)
        Dim index As Integer
        For index = 0 To UBound(myGrid)
            If gridNumber <> index Then
                myGrid(index).ClearSelection()
            End If
        Next
    End Sub
    ''' <summary>
    ''' The Tag is passed as Object and converted to Byte by the parameter and by gridWithFocus.
    ''' </summary>
    Private Sub myGridGotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim Index As Object = DirectCast(sender, simpleGrid).Tag
        updateSelectedGrid(Index)
        gridWithFocus = Index
    End Sub
    ''' <summary>
    ''' Finds the smallest and largest row and column among the selected cells. It checks every cell
    ''' because SelectedCells has no set order. When nothing is selected the previous bounds stay
    ''' unchanged.
    ''' </summary>
    Private Sub FindMaxMinSelectedRegion(ByVal tmpGrid As simpleGrid)

        ' since cell array is not necessarily in order, find max / min of each region
        Dim index As Integer
        Dim row As Integer
        Dim column As Integer
        Dim maxIndex As Integer
        Dim numberSelectedCells As Integer
        numberSelectedCells = tmpGrid.GetCellCount(DataGridViewElementStates.Selected)
        If numberSelectedCells Then
            selectedRowMax = tmpGrid.SelectedCells(0).RowIndex
            selectedRowMin = tmpGrid.SelectedCells(0).RowIndex
            selectedColMax = tmpGrid.SelectedCells(0).ColumnIndex
            selectedColMin = tmpGrid.SelectedCells(0).ColumnIndex
            If numberSelectedCells >= 2 Then
                maxIndex = numberSelectedCells - 1
                For index = 1 To maxIndex
                    row = tmpGrid.SelectedCells(index).RowIndex
                    column = tmpGrid.SelectedCells(index).ColumnIndex

                    If selectedRowMax < row Then
                        selectedRowMax = row
                    End If
                    If selectedRowMin > row Then
                        selectedRowMin = row
                    End If
                    If selectedColMax < column Then
                        selectedColMax = column
                    End If
                    If selectedColMin > column Then
                        selectedColMin = column
                    End If
                Next
            End If
        End If

    End Sub
    ''' <summary>
    ''' Turns the edited cell white while editing, and records the selection bounds before the edit
    ''' ends and the selection can change.
    ''' </summary>
    Private Sub myGridBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs)
        Dim index As Object = DirectCast(sender, simpleGrid).Tag
        myGrid(index).Item(e.ColumnIndex, e.RowIndex).Style.BackColor = Color.White
        FindMaxMinSelectedRegion(myGrid(index))
    End Sub
    ''' <summary>
    ''' Applies a committed cell edit to the whole region recorded in myGridBeginEdit. It restores
    ''' the cell's normal colours, parses the typed text, stores it through adjustArray and sends
    ''' the block.
    ''' </summary>
    Private Sub myGridEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)

        Dim newValue As Single

        Dim index As Object = DirectCast(sender, simpleGrid).Tag
        Dim tmpGrid As simpleGrid
        Dim row As Integer
        Dim column As Integer

        tmpGrid = myGrid(index)

        ' The restored colours follow the same scheme as setupEnable.
        If engineData.lcEnable = 0 Then
            tmpGrid.Item(e.ColumnIndex, e.RowIndex).Style.BackColor = DISABLE_COLOR
            tmpGrid.Item(e.ColumnIndex, e.RowIndex).Style.ForeColor = Color.Black
        ElseIf index = 2 Then
            tmpGrid.Item(e.ColumnIndex, e.RowIndex).Style.BackColor = axisBackColor
            tmpGrid.Item(e.ColumnIndex, e.RowIndex).Style.ForeColor = axisForeColor
        Else
            tmpGrid.Item(e.ColumnIndex, e.RowIndex).Style.BackColor = gridBackColor
            tmpGrid.Item(e.ColumnIndex, e.RowIndex).Style.ForeColor = gridForeColor
        End If

        ' When the text cannot be converted to Single, the catch falls back to the stored value
        ' for that column, so a bad entry rewrites the current value instead of failing.
        Select Case (index)
            Case 2
                Try
                    newValue = tmpGrid.Item(e.ColumnIndex, e.RowIndex).Value
                Catch
                    newValue = EcuUnitsToTime(engineData.lcTimeArray(e.ColumnIndex))
                End Try
            Case 0
                Try
                    newValue = tmpGrid.Item(e.ColumnIndex, e.RowIndex).Value

                Catch
                    newValue = engineData.lcRevLimitRpmArray(e.ColumnIndex)
                End Try
            Case 1
                Try
                    newValue = tmpGrid.Item(e.ColumnIndex, e.RowIndex).Value
                Catch
                    newValue = EcuUnitsToAngle(engineData.lcIgnitionCompArray(e.ColumnIndex))
                End Try
            Case Else
                MsgBox("unknown")
        End Select

        ' The same value goes into every selected cell, with the increasing-axis check turned on.
        For row = selectedRowMin To selectedRowMax
            For column = selectedColMin To selectedColMax

                adjustArray(newValue, column, row, index, True)
            Next
        Next


        ' write launch control

        frmEthernet.WriteLaunchControl()

    End Sub

    ''' <summary>
    ''' Clamps, converts and stores one value into the engineData array selected by index, then
    ''' shows the round-tripped value in the grid. col selects the array element, and row only
    ''' selects the grid cell.
    ''' </summary>
    Private Sub adjustArray(ByVal newValue As Single, ByVal col As Integer, ByVal row As Integer, ByVal index As Integer, Optional ByVal checkForIncreasingFlag As Boolean = False)
        Dim tmpValue As Short

        Select Case (index)
            Case 2
                ' column is the axis column, 0 for all row and column axis
                '   row is always 0
                ' pass in from col() or row() 
                Dim tmpUInt16 As UInt16

                ' For the time grid the value is converted first, and the increasing check
                ' compares raw units against the neighbouring columns.
                tmpUInt16 = TimeToEcuUnits(newValue)
                ' check that it's increasing

                Dim increasingFlag As Boolean
                ' Callers that pass False skip the check. Auto fill and smoothing do this, and
                ' both produce values that rise or fall evenly with the column.
                If checkForIncreasingFlag = False Then

                    increasingFlag = True
                Else
                    increasingFlag = False
                    ' Column 0 must be below column 1, column 7 above column 6, and any other
                    ' column strictly between its neighbours. For example, with raw values 100 at
                    ' column 2 and 300 at column 4, 250 at column 3 is accepted and 350 is
                    ' rejected.
                    Select Case (col)
                        Case 0
                            ' don't let them set col 0 to more than col 1
                            If tmpUInt16 < engineData.lcTimeArray(col + 1) Then
                                increasingFlag = True
                            End If

                        Case 7
                            ' don't let them set last col to less than 2nd to last col
                            If tmpUInt16 > engineData.lcTimeArray(col - 1) Then
                                increasingFlag = True
                            End If

                        Case Else
                            ' check that the new vlaue is between the values below and above it 

                            If tmpUInt16 < engineData.lcTimeArray(col + 1) And tmpUInt16 > engineData.lcTimeArray(col - 1) Then
                                increasingFlag = True
                            End If
                    End Select
                End If

                If increasingFlag = True Then
                    engineData.lcTimeArray(col) = tmpUInt16
                    myGrid(index).Item(col, row).Value = (EcuUnitsToTime(tmpUInt16)).ToString("F2")
                Else
                    frmMain.myMsgBox("Time axis must be increasing", myMsgBoxType.Ok)
                    ' When rejected, the user is told and loadData rewrites the grid from
                    ' engineData, which discards the typed value.
                    loadData()

                End If
            Case 0

                ' Rev limit values are clamped to 0 to 30000 before conversion to UInt16, so
                ' 6500.4 is stored as 6500 and -50 as 0.
                If newValue > 30000.0 Then
                    newValue = 30000
                End If
                If newValue < 0.0 Then
                    newValue = 0
                End If

                Dim tmpUInt16 As UInt16 = newValue
                engineData.lcRevLimitRpmArray(col) = tmpUInt16
                myGrid(index).Item(col, row).Value = tmpUInt16.ToString("F0")

            Case 1

                ' Ignition comp is clamped to -100 to 100. The grid then shows the value converted
                ' back from stored units, so it reflects any rounding.
                If newValue > 100 Then
                    newValue = 100
                End If
                If newValue < -100 Then
                    newValue = -100
                End If

                tmpValue = AngleToEcuUnits(newValue)
                engineData.lcIgnitionCompArray(col) = tmpValue
                myGrid(index).Item(col, row).Value = EcuUnitsToAngle(tmpValue).ToString("F1")

            Case Else
                MsgBox("unknown")
        End Select


    End Sub
    ''' <summary>
    ''' The menu entry smooths the selection in the focused grid.
    ''' </summary>
    Private Sub menuSmooth_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuSmooth.Click
        Smooth()
    End Sub
    ''' <summary>
    ''' Replaces the column's cells from rowMin to rowMax with a straight line between the two end
    ''' values, and stores each through adjustArray into the focused grid's array. A single-row
    ''' range gives a zero denominator and changes nothing.
    ''' </summary>
    Private Sub SmoothCol(ByVal col As Integer, ByVal rowMin As Integer, ByVal rowMax As Integer, ByVal myGrid As simpleGrid)
        Dim row As Integer
        Dim denominator As Integer
        Dim slope As Single
        Dim newValue As Single
        Dim cellMin As Single
        Dim cellMax As Single
        denominator = rowMax - rowMin
        If denominator Then
            cellMax = myGrid.Item(col, rowMax).Value
            cellMin = myGrid.Item(col, rowMin).Value

            slope = (cellMax - cellMin) / denominator
            For row = rowMin To rowMax
                newValue = cellMin + slope * (row - rowMin)
                adjustArray(newValue, col, row, gridWithFocus)
            Next

        End If

    End Sub
    ''' <summary>
    ''' Row version of SmoothCol. For example, with 2.0 in colMin 1 and 4.0 in colMax 5 the slope is
    ''' 0.5, so columns 2, 3 and 4 become 2.5, 3.0 and 3.5. The end values are read back from the
    ''' grid's displayed text.
    ''' </summary>
    Private Sub SmoothRow(ByVal row As Integer, ByVal colMin As Integer, ByVal colMax As Integer, ByVal myGrid As simpleGrid)
        Dim column As Integer
        Dim numerator As Integer
        Dim slope As Single
        Dim newValue As Single
        Dim cellMin As Single
        Dim cellMax As Single
        numerator = colMax - colMin
        If numerator Then
            cellMax = myGrid.Item(colMax, row).Value
            cellMin = myGrid.Item(colMin, row).Value
            slope = (cellMax - cellMin) / numerator
            For column = colMin To colMax
                newValue = cellMin + slope * (column - colMin)
                adjustArray(newValue, column, row, gridWithFocus)
            Next

        End If

    End Sub

    ''' <summary>
    ''' Each table has one row, so smoothing is done only along row 0 across the selected columns.
    ''' Afterwards the block is sent and loadData redraws the grids from engineData.
    ''' </summary>
    Public Sub Smooth()
        Dim writeFlag As Boolean = True
        ' With no grid focused there is nothing to smooth.
        If gridWithFocus = GRID_NONE Then
            Exit Sub
        End If
        FindMaxMinSelectedRegion(myGrid(gridWithFocus))

        SmoothRow(0, selectedColMin, selectedColMax, myGrid(gridWithFocus))
        If writeFlag = True Then
            frmEthernet.WriteLaunchControl()
            loadData()
        End If
    End Sub

    ''' <summary>
    ''' Builds the auto fill box: Max and Min entries with defaults 7.00 and 0.00, and a "Time"
    ''' button. The second button is created but hidden.
    ''' </summary>
    Private Sub setupAutoFill()
        Dim i As Integer
        afFrame = New MyFrameBox
        afFrame.Text = "Auto Fill"
        Me.Controls.Add(afFrame)

        For i = 0 To UBound(afButton)
            afButton(i) = New Button
            afFrame.Controls.Add(afButton(i))
            With afButton(i)
                .Font = New Font("Arial", fontSize8, FontStyle.Regular)
                AddHandler .Click, AddressOf afbuttonClick
                .Tag = i
                .Width = 100
            End With
        Next

        For i = 0 To UBound(afText)
            afText(i) = New MyTextBox
            afFrame.Controls.Add(afText(i))
            With afText(i)
                .Font = New Font("Arial", fontSize8, FontStyle.Regular)
                .TextAlign = HorizontalAlignment.Center
                .myMaxValue = 1000
                .myMinValue = -1000

            End With

            afLabel(i) = New Label
            afFrame.Controls.Add(afLabel(i))
            With afLabel(i)
                .AutoSize = True

                .Font = New Font("Arial", fontSize8, FontStyle.Regular)

            End With

        Next

        afLabel(0).Text = "Max"
        afLabel(1).Text = "Min"


        afButton(0).Text = "Time"
        afButton(1).Visible = False

        afText(0).Width = 50
        afText(1).Width = 50

        afText(0).Text = "7.00"
        afText(1).Text = "0.00"


        afLabel(0).Location = New Point(10, 20)
        afLabel(1).Location = New Point(10, afLabel(0).Bottom + 10)

        afText(0).Location = New Point(50, 20 - LabelToTextBoxOffset)
        afText(1).Location = New Point(50, afLabel(0).Bottom + 10 - LabelToTextBoxOffset)

        afButton(0).Location = New Point(10, afText(1).Bottom + 10)

        afButton(1).Location = New Point(afButton(0).Left, afButton(0).Bottom + 10)
    End Sub
    ''' <summary>
    ''' Fills the eight time columns with evenly spaced values from Min to Max and sends the block.
    ''' For the defaults 0.00 and 7.00 the slope is 1, giving 0, 1, 2, up to 7.
    ''' </summary>
    Private Sub afbuttonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim index As Integer = DirectCast(sender, Button).Tag

        Dim myIndex As Integer
        Dim temp As Single
        Dim temp1 As Single
        Dim slope As Single
        Dim max As Single
        Dim min As Single

        min = afText(1).SingleValue
        max = afText(0).SingleValue

        ' Max must exceed Min. That makes the values rise with the column, so adjustArray is
        ' called without the increasing check.
        If min < max Then
            temp1 = max
            temp = min
            slope = (temp1 - temp) / 7

            For myIndex = 0 To 7
                temp = min + slope * myIndex
                adjustArray(temp, myIndex, 0, GRID_TIME_LC)

            Next
            frmEthernet.WriteLaunchControl()
        Else
            frmMain.myMsgBox("min must be less than max", myMsgBoxType.Ok)

        End If
    End Sub
    ''' <summary>
    ''' Stores 1 or 0 in lcEnable and sends the block only when the value changed. Grids are
    ''' recoloured even during setup, so loading the checkbox also sets the grid colours.
    ''' </summary>
    Private Sub myEnableCheckChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If setupFlag = False Then


            Dim tmpFlag As Byte
            If myEnable.Checked = True Then
                tmpFlag = 1
            Else
                tmpFlag = 0
            End If

            If tmpFlag <> engineData.lcEnable Then
                engineData.lcEnable = tmpFlag
                frmEthernet.WriteLaunchControl()
            End If

        End If

        setupEnable()


    End Sub

    ''' <summary>
    ''' The selected index is stored as the type number, and the block is sent only on a real
    ''' change.
    ''' </summary>
    Private Sub typeComboSelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If setupFlag = False Then
            Dim lcType As Byte = typeCombo.SelectedIndex

            If engineData.lcType <> lcType Then
                engineData.lcType = lcType
                frmEthernet.WriteLaunchControl()
            End If
        End If


    End Sub
    ''' <summary>
    ''' The entry's value is converted to Short before comparing with the stored deadband. loadData
    ''' then redisplays the stored value.
    ''' </summary>
    Private Sub deadBandtextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim writeFlag As Boolean = False
        If setupFlag = False Then
            Dim deadBand As Short
            deadBand = deadBandText.SingleValue

            If engineData.lcRevLimitRpmDeadBand <> deadBand Then
                engineData.lcRevLimitRpmDeadBand = deadBand
                frmEthernet.WriteLaunchControl()
            End If
            loadData()
        End If
    End Sub

    ''' <summary>
    ''' Tag 0 updates the arm invert flag and Tag 1 the start invert flag, sending the block only
    ''' when the flag changes.
    ''' </summary>
    Private Sub channelCheckCheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If setupFlag = False Then

            Dim channel As Byte
            Dim tmpFlag As Byte
            channel = DirectCast(sender, CheckBox).Tag

            If channelCheck(channel).Checked Then
                tmpFlag = 1

            Else
                tmpFlag = 0
            End If
            Select Case channel
                Case 0
                    If engineData.lcArmInvertFlag <> tmpFlag Then
                        engineData.lcArmInvertFlag = tmpFlag
                        frmEthernet.WriteLaunchControl()
                    End If

                Case 1
                    If engineData.lcStartInvertFlag <> tmpFlag Then
                        engineData.lcStartInvertFlag = tmpFlag
                        frmEthernet.WriteLaunchControl()
                    End If

            End Select

        End If
    End Sub

    ''' <summary>
    ''' Stores the new channel index for arm (Tag 0) or start (Tag 1). loadData then shows the
    ''' stored value converted for the new channel, with its units and its value box visibility.
    ''' </summary>
    Private Sub channelComboSelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If setupFlag = False Then

            Dim channel As Byte
            Dim myIndex As Byte
            channel = DirectCast(sender, MyComboBox).Tag
            myIndex = channelCombo(channel).SelectedIndex

            Select Case channel
                Case 0
                    If engineData.lcArmChannel <> myIndex Then
                        engineData.lcArmChannel = myIndex
                        frmEthernet.WriteLaunchControl()
                    End If

                Case 1
                    If engineData.lcStartChannel <> myIndex Then
                        engineData.lcStartChannel = myIndex
                        frmEthernet.WriteLaunchControl()
                    End If

            End Select
            loadData()
        End If


    End Sub
    ''' <summary>
    ''' Converts the typed value into raw units for the currently selected channel, stores it and
    ''' sends the block if it changed. loadData then shows the value converted back, so any rounding
    ''' by the conversion is visible.
    ''' </summary>
    Private Sub channelValueTextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim index As Integer = DirectCast(sender, MyTextBox).Tag
        Dim value As Single
        Dim newShortValue As Short

        If setupFlag = False Then


            Select Case (index)
                Case 0

                    value = channelValueText(index).myValue
                    newShortValue = lcToEcuUnits(engineData.lcArmChannel, value)

                    If engineData.lcArmValue <> newShortValue Then
                        engineData.lcArmValue = newShortValue
                        frmEthernet.WriteLaunchControl()
                    End If
                Case 1
                    value = channelValueText(index).myValue
                    newShortValue = lcToEcuUnits(engineData.lcStartChannel, value)

                    If engineData.lcStartValue <> newShortValue Then
                        engineData.lcStartValue = newShortValue
                        frmEthernet.WriteLaunchControl()
                    End If
            End Select

            loadData()

        End If
    End Sub

End Class
