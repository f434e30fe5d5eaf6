Public Class frmUser

    Private selectedColMax As Integer
    Private selectedColMin As Integer
    Private gridWithFocus As Byte
    Private Const NO_GRID As Integer = 0
    Private Const CHANNEL_GRID As Integer = 1
    Private Const TYPE_GRID As Integer = 2
    Private myIndex As Integer

    Private windowNumber As Integer
    Private setupFlag As Boolean = True
    Private enableCheckBox As CheckBox
    Private frame(2) As MyFrameBox
    Private typeCombo As MyComboBox
    Private channelCombo As MyComboBox
    Private WithEvents typeGrid As MyOtherDataGridView
    Private WithEvents channelGrid As MyOtherDataGridView
    Private setFrame As MyFrameBox
    Private setButton As Button
    Private setLabel(1) As Label
    Private setText(1) As MyTextBox
    Private nameLabel As Label
    Private nameText As MyStringBox
    Private axisBackColor As Color
    Private myColor As Color

    ''' <summary>
    ''' constructor for this form
    ''' </summary>
    ''' <param name="typeFlag"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal typeFlag As Byte)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        myIndex = typeFlag

        ' assign window number
        Select Case myIndex
            ' Each of the eight tables maps to saved window slot 60 + index. Any typeFlag outside
            ' 0–7 leaves windowNumber at 0.
            Case 0
                windowNumber = 60
            Case 1
                windowNumber = 61
            Case 2
                windowNumber = 62
            Case 3
                windowNumber = 63
            Case 4
                windowNumber = 64
            Case 5
                windowNumber = 65
            Case 6
                windowNumber = 66
            Case 7
                windowNumber = 67
        End Select

        ' The controls are built here while setupFlag is still True, so their change handlers
        ' ignore the initial values.
        SetupFrame()

    End Sub

    ''' <summary>
    ''' 
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated

        ' assign window number
        Select Case myIndex
            Case 0
                ' Set to the same number as windowNumber. Deactivate resets it to 0.
                windowWithFocus = 60
            Case 1
                windowWithFocus = 61
            Case 2
                windowWithFocus = 62
            Case 3
                windowWithFocus = 63
            Case 4
                windowWithFocus = 64
            Case 5
                windowWithFocus = 65
            Case 6
                windowWithFocus = 66
            Case 7
                windowWithFocus = 67
        End Select

        ' With ignitionOnlyFlag set, the type is forced to ignition in engineData and the type
        ' combo is hidden. A change of type resets the values to ignition defaults and sends them.
        If ignitionOnlyFlag = True Then
            Me.Text = "U" & CStr(myIndex + 1) & " - Modify Ignition"
            If engineData.user(myIndex).type <> USER_TYPE_MODIFY_IGNITION Then
                engineData.user(myIndex).type = USER_TYPE_MODIFY_IGNITION
                setupTypeDefaults()
                setupEnables()
                frmEthernet.WriteUserArrays(myIndex)
            End If
            typeCombo.Visible = False
        Else
            Me.Text = "U" & CStr(myIndex + 1) & " - Modify Fuel/Ignition"
            typeCombo.Visible = True
        End If

        ' draw 2D graph showing it has focus now.
        frmMain.draw2Dgraph()

    End Sub

    ''' <summary>
    ''' 
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        ' 0 means no table window is active.
        windowWithFocus = 0
    End Sub

    ''' <summary>
    '''     'if user pressed an X-close the window, don't dispose of window; don't close window unless AppClose Called
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' Only a close by the user marks the window as not open. Closes from other causes keep it
        ' flagged open for the next session.
        If e.CloseReason = CloseReason.UserClosing Then
            saveWindow(windowNumber).open = False
        End If

        'always save this...
        saveWindow(windowNumber).windowState = (Me.WindowState)

        ' While overrideDisposeFlag is set, the form is hidden instead of closed. The same
        ' instance then stays alive for SetupWindow to show again.
        If overrideDisposeFlag = True Then
            e.Cancel = True 'don't really close the form; just hide it so it can redisplayed again.
            Me.Visible = False
        End If

    End Sub

    ''' <summary>
    '''     'retrieve window placement information from array (all windows have this data the same way)
    '''     'for resizable windows only; current wndow sizes are loaded by .designer code.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SetupWindow()

        saveWindow(windowNumber).open = True

        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
            ' A fixed client size is applied. Only top and left are restored from saveWindow, and
            ' only in the normal window state.
            Me.ClientSize = New System.Drawing.Point(890, 360)
        End If
        Me.WindowState = saveWindow(windowNumber).windowState

        ' Cleared before setupEnables and loadData, so the change handlers are live while controls
        ' are refilled. They stay quiet only because each one compares with engineData before
        ' writing.
        setupFlag = False

        setupEnables()
        loadData()

        Me.Visible = True

        channelGrid.ClearSelection()
        typeGrid.ClearSelection()

        MoveGridFrame()

    End Sub

    ''' <summary>
    ''' change any form specific data after read in new data from ecu
    ''' </summary>
    ''' <remarks>
    '''      'to avoid a feed back loop; controls that change data while the user is viewing should
    '''      'set "setupFlag = True" before changing the control properties, then
    '''      'setupFlag = False
    '''      'but remember, always set "setupFlag" back to False
    '''      'everything else is handled in frmMain.
    ''' </remarks>
    Public Sub loadData()

        Dim s1 As String
        Dim s2 As String
        Dim index As Integer
        Dim row As Integer
        Dim column As Integer

        'Populate combo boxes
        channelCombo.Items.Clear()
        ' The list is rebuilt on every load because the units text depends on the IAC type,
        ' temperature type and pressure type settings. A list position doubles as the channel
        ' number passed to pickUnits and stored in engineData.
        For index = 0 To UBound(userInputChannelArray)
            channelCombo.Items.Add(userInputChannelArray(index).ToString & pickUnits(index))
        Next index

        ' Items were just cleared, so this assignment raises SelectedIndexChanged. The handler
        ' compares with engineData first, so reloading sends nothing back to the unit. This avoids
        ' a write loop.
        channelCombo.SelectedIndex = engineData.user(myIndex).channel

        nameText.Text = ByteArrayToString(engineData.user(myIndex).nameArray)
        nameText.Text = Trim(engineData.user(myIndex).nameString)

        s1 = engineData.user(myIndex).channelFormat
        s2 = engineData.user(myIndex).typeFormat

        ' Only row 0 exists. Column n shows channelArray(n) and typeArray(n), so both arrays need
        ' at least as many entries as the grids have columns (17).
        For column = 0 To channelGrid.ColumnCount - 1
            For row = 0 To channelGrid.RowCount - 1
                channelGrid(column, row).Value = decodeEcuDataChannel(engineData.user(myIndex).channelArray(column))
                typeGrid(column, row).Value = decodeEcuDataType(engineData.user(myIndex).typeArray(column))
            Next row
        Next column

        Select Case engineData.user(myIndex).type
            Case USER_TYPE_MODIFY_FUEL
                frame(1).Text = "Compensation - Fuel (%)  "
            Case USER_TYPE_MODIFY_IGNITION
                frame(1).Text = "Compensation - Ignition (deg) (Positive Degrees Advance Timing)  "
            Case USER_TYPE_CUT_IGNITION_PERCENT
                frame(1).Text = "Compensation - Ignition Cut (%)"
        End Select

        ' Auto Fill min and max start from the current first and last axis values.
        setText(0).Text = channelGrid(0, 0).Value
        setText(1).Text = channelGrid(channelGrid.ColumnCount - 1, 0).Value

    End Sub

    ''' <summary>
    '''      'Save the form top, left, width and height settings in Program array.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SaveFormPosition()

        If Me.WindowState = FormWindowState.Normal Then
            saveWindow(windowNumber).top = Me.Top
            saveWindow(windowNumber).left = Me.Left
            saveWindow(windowNumber).width = Me.Width
            saveWindow(windowNumber).height = Me.Height
        End If

    End Sub

    ''' <summary>
    ''' Form Resizing - layout controls on form
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks>
    '''     works in 4 cases: 
    '''     maximize to full
    '''     maximize to icon
    '''     restore to last size
    '''     restore last size via double click on top bar
    ''' </remarks>
    Private Sub frmUser_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Resize can fire from InitializeComponent, which sets ClientSize before SetupFrame has
        ' created the controls. setupFlag is True from its field initialiser until SetupWindow
        ' runs.
        If setupFlag = False Then
            MoveGridFrame()
        End If
    End Sub

    ' used to detect end of resize
    Private Sub frmUser_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        Debug.Print(Me.ClientSize.ToString)
        SaveFormPosition()
        Me.Refresh()
    End Sub

    Private Sub MoveGridFrame()

        Dim x As Single
        Dim y As Single
        Dim xIndex As Integer
        Dim yIndex As Integer

        'controls on window
        enableCheckBox.Location = New Point(10, 10)
        nameLabel.Location = New Point(enableCheckBox.Right + 20, 15)
        ' Centres the label on the text box vertically. Example: a box 20 high and a label 14 high
        ' give a 3 px upward shift of the box.
        x = (nameText.Height - nameLabel.Height) / 2
        nameText.Location = New Point(nameLabel.Right + 10, nameLabel.Top - x)

        ' controls with containers
        frame(0).Width = Me.ClientSize.Width - 20
        frame(1).Width = Me.ClientSize.Width - 20

        channelGrid.Location = New Point(10, 25)
        channelGrid.Width = frame(0).Width - 22
        ' The grid is exactly one row high, and scroll bars are off.
        channelGrid.Height = channelGrid.Rows(0).Height

        'center columns within grid.
        x = channelGrid.Width / channelGrid.ColumnCount
        For xIndex = 0 To channelGrid.ColumnCount - 1
            channelGrid.Columns(xIndex).Width = x
            For yIndex = 0 To channelGrid.RowCount - 1
                channelGrid(xIndex, yIndex).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            Next yIndex
        Next xIndex

        x = frame(0).Width / 2 - channelCombo.Width / 2
        channelCombo.Location = New Point(x, channelGrid.Bottom + 10)
        frame(0).Height = channelCombo.Bottom + 10

        typeGrid.Location = New Point(10, 25)
        typeGrid.Width = frame(0).Width - 22
        typeGrid.Height = typeGrid.Rows(0).Height

        'center columns within grid.
        x = typeGrid.Width / typeGrid.ColumnCount
        For xIndex = 0 To typeGrid.ColumnCount - 1
            typeGrid.Columns(xIndex).Width = x
            For yIndex = 0 To typeGrid.RowCount - 1
                typeGrid(xIndex, yIndex).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            Next yIndex
        Next xIndex

        x = frame(0).Width / 2 - typeCombo.Width / 2
        typeCombo.Location = New Point(x, typeGrid.Bottom + 10)
        frame(1).Height = typeCombo.Bottom + 10

        ' The type frame, frame(1), is placed above the input frame, frame(0), on screen.
        frame(1).Location = New Point(10, enableCheckBox.Bottom + 10)
        frame(0).Location = New Point(frame(1).Left, frame(1).Bottom + 10)

        setFrame.Location = New Point(10, frame(0).Bottom + 10)

        setLabel(0).Location = New Point(10, 20 + LabelToTextBoxOffset)
        y = setLabel(0).Bottom + 10
        setLabel(1).Location = New Point(10, y + LabelToTextBoxOffset)

        x = setLabel(0).Right + 10
        setText(0).Location = New Point(x, 20)
        setText(1).Location = New Point(x, y)

        setText(0).Width = setButton.Width
        setText(1).Width = setButton.Width

        ' The Auto Fill frame is sized from the button's auto width so the text boxes match it.
        setFrame.Width = setButton.Width + 75
        setButton.Location = New Point(setFrame.Width / 2 - setButton.Width / 2, setText(1).Bottom + 10)
        setFrame.Height = setButton.Bottom + 10

    End Sub

    ''' <summary>
    ''' setup the controls on form   (only needs to be done once in new)
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SetupFrame()

        Dim index As Integer

        nameLabel = New Label
        Controls.Add(nameLabel)
        With nameLabel
            .Font = New Drawing.Font("Arial", fontSize8, FontStyle.Regular)
            .AutoSize = True
            .Text = "Name (8 character max)"
        End With

        nameText = New MyStringBox
        Controls.Add(nameText)
        With nameText
            .TextAlign = HorizontalAlignment.Center
            .Text = ""
            .Font = New Drawing.Font("Arial", fontSize8, FontStyle.Regular)
            .Width = 75
            AddHandler .LostFocus, AddressOf nameTextLostFocus
        End With

        enableCheckBox = New CheckBox
        Controls.Add(enableCheckBox)
        With enableCheckBox
            .Text = "Enable"
            AddHandler .CheckedChanged, AddressOf enableCheckBoxCheckChanged
        End With

        For index = 0 To 2 - 1
            frame(index) = New MyFrameBox
            Controls.Add(frame(index))
        Next index

        frame(0).Text = "Input Parameter "
        frame(1).Text = "Compensation Type "

        channelCombo = New MyComboBox
        With channelCombo
            .Width = 250
            .Font = New Drawing.Font("Arial", fontSize8, FontStyle.Regular)
            .MyFormatFlag = TextFormatFlags.HorizontalCenter
            'Populate combo boxes
            For index = 0 To UBound(userInputChannelArray)
                .Items.Add(userInputChannelArray(index).ToString & pickUnits(index))
            Next index
        End With
        frame(0).Controls.Add(channelCombo)

        typeCombo = New MyComboBox
        With typeCombo
            .Width = 250
            .Font = New Drawing.Font("Arial", fontSize8, FontStyle.Regular)
            .MyFormatFlag = TextFormatFlags.HorizontalCenter
            'Populate combo boxes
            For index = 0 To UBound(userInputTypeArray)
                .Items.Add(userInputTypeArray(index).ToString)
            Next index

        End With
        frame(1).Controls.Add(typeCombo)

        channelGrid = New MyOtherDataGridView
        Me.frame(0).Controls.Add(channelGrid)
        With channelGrid
            .Font = New Drawing.Font("Arial", fontSize8, FontStyle.Regular)
            .RowCount = 1
            .ColumnCount = 17
            .RowHeadersVisible = False
            .ColumnHeadersVisible = False
            .Visible = True
            .ScrollBars = ScrollBars.None
            .ClearSelection()
        End With

        typeGrid = New MyOtherDataGridView
        Me.frame(1).Controls.Add(typeGrid)
        With typeGrid
            .Font = New Drawing.Font("Arial", fontSize8, FontStyle.Regular)
            .RowCount = 1
            .ColumnCount = 17
            .RowHeadersVisible = False
            .ColumnHeadersVisible = False
            .Visible = True
            .ScrollBars = ScrollBars.None
            .ClearSelection()
        End With

        AddHandler typeGrid.GotFocus, AddressOf typeGridGotFocus
        AddHandler channelGrid.GotFocus, AddressOf channelGridGotFocus
        AddHandler channelCombo.SelectedIndexChanged, AddressOf channelComboSelectedIndexChanged
        AddHandler typeCombo.SelectedIndexChanged, AddressOf typeComboSelectedIndexChanged

        setFrame = New MyFrameBox
        Controls.Add(setFrame)
        setFrame.Text = "Auto Fill "

        setButton = New Button
        setFrame.Controls.Add(setButton)
        setButton.AutoSize = True
        setButton.Text = "Input Parameter"

        For index = 0 To 1
            setText(index) = New MyTextBox
            setFrame.Controls.Add(setText(index))
            With setText(index)
                .Font = New Drawing.Font("Arial", fontSize8, FontStyle.Regular)
                .Width = 50
                .TextAlign = HorizontalAlignment.Center
                ' Auto Fill entries accept −30000 to 30000. Each channel's own clamp in
                ' adjustChannelArray still applies afterwards.
                .myMaxValue = 30000
                .myMinValue = -30000
            End With

            setLabel(index) = New Label
            setFrame.Controls.Add(setLabel(index))
            With setLabel(index)
                .AutoSize = True
                .Font = New Drawing.Font("Arial", fontSize8, FontStyle.Regular)
            End With
        Next index

        setLabel(0).Text = "Min"
        setLabel(1).Text = "Max"
        AddHandler setButton.Click, AddressOf setButtonClick

        MoveGridFrame()

    End Sub

    Private Sub setButtonClick(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim a As Single
        Dim b As Single

        a = setText(0).SingleValue()
        b = setText(1).Singlevalue()
        ' Equal or reversed limits are refused, because the axis must strictly increase.
        If a < b Then

            selectedColMin = 0
            selectedColMax = channelGrid.ColumnCount - 1

            ' SmoothChannel reads its end points from the grid cells, not from engineData, so the
            ' typed min and max must be placed in the first and last cells before it runs.
            channelGrid(selectedColMin, 0).Value = setText(0).Text
            channelGrid(selectedColMax, 0).Value = setText(1).Text

            ' This is a linear fill over all 17 columns with the order check bypassed. Example:
            ' min 0, max 16 gives 16 steps of 1, so the values are 0, 1, 2, … 16 before unit
            ' conversion.
            SmoothChannel(selectedColMin, selectedColMax)

            ' The grid is reloaded from engineData so the cells show the clamped and converted
            ' values, not the raw text placed above.
            loadData()
            frmEthernet.WriteUserArrays(myIndex)
        Else
            frmMain.myMsgBox("min must be less than max!", myMsgBoxType.Ok)
        End If

    End Sub

    ''' <summary>
    ''' when enable status changes, setup aspects of screen
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub setupEnables()

        Dim row As Integer
        Dim column As Integer

        'change status of controls   
        If engineData.user(myIndex).enable > 0 Then
            enableCheckBox.Checked = True
            nameText.Enabled = True
        Else
            enableCheckBox.Checked = False
            nameText.Enabled = False
        End If
        ' Combo positions must match the USER_TYPE_ values, because the stored type is used
        ' directly as the index.
        typeCombo.SelectedIndex = engineData.user(myIndex).type

        If engineData.user(myIndex).enable > 0 Then
            'changes color if enabled
            setupColors()
            channelGrid.ClearSelection()
            typeGrid.ClearSelection()
        Else
            ' Disabled tables use one colour for both grids. Enabled colours come from
            ' setupColors.
            myColor = DISABLE_COLOR
            axisBackColor = DISABLE_COLOR
        End If

        For column = 0 To channelGrid.ColumnCount - 1
            For row = 0 To channelGrid.RowCount - 1
                channelGrid(column, row).Style.BackColor = axisBackColor
                typeGrid(column, row).Style.BackColor = myColor
            Next row
        Next column

    End Sub

    ''' <summary>
    ''' 	'need to handle enable and disable of function
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks>
    ''' 	there is code in frmMain.loadData() that loads data into form;
    ''' 	use flag "setupFlag" to avoid adjusting control values after setup
    ''' </remarks>
    Private Sub enableCheckBoxCheckChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        'If screen is changing setup, then don't do this:
        If setupFlag = False Then
            Dim state As Byte
            If enableCheckBox.Checked = True Then
                state = 1
            Else
                state = 0
            End If
            'only go into "if" if there is a change in both settings
            If engineData.user(myIndex).enable <> state Then
                ' The check box maps to 0 or 1. The comparison skips writing when the box was only
                ' set from engineData.
                engineData.user(myIndex).enable = state
                setupEnables()
                frmEthernet.WriteUserArrays(myIndex)
                If frmSetup.Visible = True Then
                    frmSetup.setupFuelEnables()
                    frmSetup.setupIgnitionEnables()
                End If
                frmMain.setupMenus()
            End If
        End If

    End Sub

    ''' <summary>
    ''' note that the user clicked in a grid
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub channelGridGotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Selection is cleared in the other grid so Smooth and CellEndEdit only act on the grid
        ' being edited.
        typeGrid.ClearSelection()
        gridWithFocus = CHANNEL_GRID
    End Sub

    ''' <summary>
    ''' note that the user clicked in a grid
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub typeGridGotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs)
        channelGrid.ClearSelection()
        gridWithFocus = TYPE_GRID
    End Sub

    ''' <summary>
    '''     	'need to handle enable and disable of function
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks>
    '''     	there is code in frmMain.loadData() that loads data into form;
    '''     	use flag "setupFlag" to avoid adjusting control values after setup
    ''' </remarks>
    Private Sub typeComboSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        If setupFlag = False Then
            ' The comparison keeps programmatic loads of the combo from rewriting the unit.
            If engineData.user(myIndex).type <> typeCombo.SelectedIndex Then
                engineData.user(myIndex).type = typeCombo.SelectedIndex
                ' The stored values are in the previous type's units, so they are reset to the new
                ' type's neutral default before being sent. This stops them from being read under
                ' the new type.
                setupTypeDefaults()
                setupEnables()
                frmEthernet.WriteUserArrays(myIndex)
                If frmSetup.Visible = True Then
                    frmSetup.setupFuelEnables()
                    frmSetup.setupIgnitionEnables()
                End If
                frmMain.setupMenus()
                If frmDataAcquisitionChannel.Visible = True Then
                    frmDataAcquisitionChannel.updateValues()
                End If
            End If
        End If
        typeGrid.ClearSelection()
        channelGrid.ClearSelection()

        ' draw 2D graph showing it has focus now.
        frmMain.draw2Dgraph()

    End Sub

    ''' <summary>
    '''     	'need to handle enable and disable of function
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks>
    '''     	there is code in frmMain.loadData() that loads data into form;
    '''     	use flag "setupFlag" to avoid adjusting control values after setup
    ''' </remarks>
    Private Sub channelComboSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        If setupFlag = False Then
            If engineData.user(myIndex).channel <> channelCombo.SelectedIndex Then
                engineData.user(myIndex).channel = channelCombo.SelectedIndex
                ' The axis is rebuilt in the new channel's units before the write, for the same
                ' reason.
                setupChannelDefaults()
                frmEthernet.WriteUserArrays(myIndex)
                If frmSetup.Visible = True Then
                    frmSetup.setupFuelEnables()
                    frmSetup.setupIgnitionEnables()
                End If
                frmMain.setupMenus()
                If frmDataAcquisitionChannel.Visible = True Then
                    frmDataAcquisitionChannel.updateValues()
                End If
            End If
        End If
        typeGrid.ClearSelection()
        channelGrid.ClearSelection()

        ' draw 2D graph showing it has focus now.
        frmMain.draw2Dgraph()

    End Sub

    ''' <summary>
    ''' sets default values for type arrays when type values are changed
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub setupTypeDefaults()

        Dim typeValue As Short
        Dim index As Integer

        Select Case engineData.user(myIndex).type

            Case USER_TYPE_MODIFY_FUEL
                ' Neutral defaults for each type: fuel 100 % (no change), ignition 0 degrees, cut
                ' 0 %. An unknown type fills with 0.
                typeValue = PercentToEcuUnits(100)

            Case USER_TYPE_MODIFY_IGNITION
                typeValue = AngleToEcuUnits(0)

            Case USER_TYPE_CUT_IGNITION_PERCENT
                typeValue = 0

            Case Else
                Debug.Print("Defaults: Invalid Type")
                typeValue = 0
        End Select

        For index = 0 To UBound(engineData.user(myIndex).typeArray)
            engineData.user(myIndex).typeArray(index) = typeValue
        Next index
        loadData()

    End Sub

    Private Function pickUnits(ByVal channel As Byte) As String

        Dim s As String = ""

        Select Case channel
            Case USER_CHANNEL_ANALOG_1 To USER_CHANNEL_ANALOG_8
                s = " (volts)"
            Case USER_CHANNEL_IAC_POSITION
                If engineData.iacType = IAC_TYPE_STEPPER Then
                    s = " (steps)"
                Else
                    s = " (PWM Duty Cycle %)"
                End If
            Case USER_CHANNEL_TPS
                s = " (%)"
            Case USER_CHANNEL_USER_TEMP_1 To USER_CHANNEL_USER_TEMP_2
                ' systemTempType 0 means Fahrenheit, and anything else means Celsius.
                ' systemPressureType follows the same pattern for psi and kPa.
                If engineData.systemTempType = 0 Then
                    s = " (" & myDegChar & "F)"
                Else
                    s = " (" & myDegChar & "C)"
                End If
            Case USER_CHANNEL_PWM_DUTY_1 To USER_CHANNEL_PWM_DUTY_8
                s = " (%)"
            Case USER_CHANNEL_FREQUENCY_1 To USER_CHANNEL_FREQUENCY_4
                s = " (Hz)"
            Case USER_CHANNEL_MAP To USER_CHANNEL_BARO
                If engineData.systemPressureType = 0 Then
                    s = " (psi)"
                Else
                    s = " (kPa)"
                End If
            Case Else
                s = ""
        End Select

        Return s

    End Function

    ''' <summary>
    ''' sets default values for channel arrays when type values are changed
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub setupChannelDefaults()

        Dim channelValue As Short
        Dim index As Integer

        ' The loop bound comes from typeArray but the values are written to channelArray, so
        ' channelArray must be at least as long.
        For index = 0 To UBound(engineData.user(myIndex).typeArray)
            Select Case engineData.user(myIndex).channel
                Case USER_CHANNEL_NONE
                    channelValue = index
                    ' Choosing no channel also turns the table off.
                    engineData.user(myIndex).enable = 0
                Case USER_CHANNEL_ANALOG_1 To USER_CHANNEL_ANALOG_7
                    ' Spreads 0–5 V over 17 columns. Column 3 gives 3/16*5 = 0.9375 V, and column
                    ' 16 gives 5 V.
                    channelValue = VoltsToEcuUnits(index / 16 * 5, 5)
                Case USER_CHANNEL_ANALOG_8
                    channelValue = VoltsToEcuUnits(index / 16 * 22, 22)
                Case USER_CHANNEL_IAC_POSITION
                    ' The remaining defaults step by a fixed amount per column. IAC 0–240,
                    ' frequency 0–1600 Hz, TPS and PWM 0–96 %, temperature 0–160 degrees, pressure
                    ' and RPM 0–16.
                    channelValue = index * 15
                Case USER_CHANNEL_FREQUENCY_1 To USER_CHANNEL_FREQUENCY_4
                    channelValue = frequencyToEcuUnits(index * 100)
                Case USER_CHANNEL_TPS
                    channelValue = PercentToEcuUnits(index * 6)
                Case USER_CHANNEL_PWM_DUTY_1 To USER_CHANNEL_PWM_DUTY_8
                    channelValue = PwmToEcuUnits(index * 6)
                Case USER_CHANNEL_USER_TEMP_1 To USER_CHANNEL_USER_TEMP_2
                    channelValue = TemperatureToEcuUnits(index * 10)
                Case USER_CHANNEL_MAP To USER_CHANNEL_BARO
                    channelValue = PressureToEcuUnits(index)
                Case USER_CHANNEL_RPM
                    channelValue = index
                Case Else
                    Debug.Print("SetDefaults: Invalid Type")
                    channelValue = 0
            End Select
            engineData.user(myIndex).channelArray(index) = channelValue
        Next index
        setupEnables()
        loadData()

    End Sub

    ''' <summary>
    ''' begin editing cell (handles grid information when editing aborted by program)
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub typeGrid_CellBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles typeGrid.CellBeginEdit
        typeGrid(e.ColumnIndex, e.RowIndex).Style.BackColor = Color.White
        FindMaxMinSelectedRegionType()
    End Sub

    ''' <summary>
    ''' 
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub typeGrid_CellEndEdit(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles typeGrid.CellEndEdit

        Dim value As Single
        Dim index As Integer

        If engineData.user(myIndex).enable > 0 Then
            ' This resets the cell that CellBeginEdit turned white. Enabled cells get Aquamarine
            ' here rather than the type colour that setupEnables uses.
            typeGrid(e.ColumnIndex, 0).Style.BackColor = Color.Aquamarine
        Else
            typeGrid(e.ColumnIndex, 0).Style.BackColor = DISABLE_COLOR
        End If

        ' With Esc nothing is written and nothing is sent. The back colour was already restored
        ' above.
        If typeGrid.myEscKeyPressedFlag = False Then
            Try
                ' Text that does not convert to a number falls back to the value already stored
                ' for the edited column, and that value is then re-applied across the whole
                ' selected range.
                value = CSng(typeGrid(e.ColumnIndex, 0).Value)
            Catch
                value = decodeEcuDataType(engineData.user(myIndex).typeArray(e.ColumnIndex))
            End Try

            ' The typed value is copied to every column from selectedColMin to selectedColMax, the
            ' range taken at CellBeginEdit. Example: columns 3 to 6 selected and 110 typed gives
            ' four cells of 110.0 on a fuel table.
            For index = selectedColMin To selectedColMax
                adjustTypeArray(value, index)
                typeGrid(index, 0).Value = decodeEcuDataType(engineData.user(myIndex).typeArray(index))
            Next index
            frmEthernet.WriteUserArrays(myIndex)
        End If

    End Sub

    ''' <summary>
    ''' returns string in grid
    ''' </summary>
    ''' <param name="data"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' 		'could be "static" but it isn't resources are not shared.
    ''' 		'maybe there should be a form shared object "frmGlobal"
    ''' </remarks>
    Private Function decodeEcuDataType(ByVal data As Short) As String

        Dim s As String = ""
        Dim x As Single

        Select Case engineData.user(myIndex).type
            Case USER_TYPE_MODIFY_FUEL
                x = EcuUnitsToPercent(data)
                s = (x).ToString("F1")
            Case USER_TYPE_MODIFY_IGNITION
                x = EcuUnitsToAngle(data)
                s = x.ToString("F1")
            Case USER_TYPE_CUT_IGNITION_PERCENT
                ' Cut values are shown as whole percent with no conversion, matching how
                ' adjustTypeArray stores them.
                s = data.ToString("F0")
            Case Else
                Debug.Print("Invalid Type")
                s = data.ToString("F0")
        End Select

        Return s

    End Function

    ''' <summary>
    ''' not used until data is about to be sent to the ECU; makes sure data entered is scaled correctly to be sent
    ''' </summary>
    ''' <param name="value"></param>
    ''' <param name="index"></param>
    ''' <remarks></remarks>
    Private Sub adjustTypeArray(ByVal value As Single, ByVal index As Integer)

        Dim validFlag As Boolean = True
        Dim data As Short

        Select Case engineData.user(myIndex).type
            Case USER_TYPE_MODIFY_FUEL
                ' Fuel is clamped to 0–500 %, ignition to ±20 degrees, and cut to 0–100 %.
                If value > 500 Then
                    value = 500
                End If

                If value < 0 Then
                    value = 0
                End If
                data = PercentToEcuUnits(value)
            Case USER_TYPE_MODIFY_IGNITION
                If value < -20 Then
                    value = -20
                End If

                If value > 20 Then
                    value = 20
                End If
                data = AngleToEcuUnits(value)
            Case USER_TYPE_CUT_IGNITION_PERCENT
                If value > 100 Then
                    value = 100
                End If

                If value < 0 Then
                    value = 0
                End If
                ' Cut percent is stored as a plain integer. CInt rounds halves to even, so 2.5
                ' becomes 2.
                data = CInt(value)
            Case Else
                Debug.Print("AdjustUserType: Undefined Case ")
                validFlag = False
        End Select

        ' For an unknown type the stored value is left unchanged.
        If validFlag = True Then
            engineData.user(myIndex).typeArray(index) = data
        End If

        ' draw 2D graph showing it has focus now.
        frmMain.draw2Dgraph()

    End Sub

    Private Sub FindMaxMinSelectedRegionType()

        Dim numCells As Integer
        Dim temp As Integer
        Dim index As Integer

        ' Only column indexes matter, since each grid has a single row. With no selected cell the
        ' previous min and max are kept unchanged. Both grids share these two fields.
        numCells = typeGrid.GetCellCount(DataGridViewElementStates.Selected)

        If numCells <> 0 Then
            selectedColMax = typeGrid.SelectedCells(0).ColumnIndex
            selectedColMin = typeGrid.SelectedCells(0).ColumnIndex
            If numCells >= 2 Then
                For index = 1 To numCells - 1
                    temp = typeGrid.SelectedCells(index).ColumnIndex
                    If selectedColMax < temp Then
                        selectedColMax = temp
                    End If
                    If selectedColMin > temp Then
                        selectedColMin = temp
                    End If
                Next index
            End If
        End If

    End Sub

    Private Sub FindMaxMinSelectedRegionChannel()

        Dim numCells As Integer
        Dim temp As Integer
        Dim index As Integer

        numCells = channelGrid.GetCellCount(DataGridViewElementStates.Selected)

        If numCells <> 0 Then
            selectedColMax = channelGrid.SelectedCells(0).ColumnIndex
            selectedColMin = channelGrid.SelectedCells(0).ColumnIndex
            If numCells >= 2 Then
                For index = 1 To numCells - 1
                    temp = channelGrid.SelectedCells(index).ColumnIndex
                    If selectedColMax < temp Then
                        selectedColMax = temp
                    End If
                    If selectedColMin > temp Then
                        selectedColMin = temp
                    End If
                Next index
            End If
        End If

    End Sub

    ''' <summary>
    ''' begin editing cell (handles grid information when editing aborted by program)
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub channelGrid_CellBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles channelGrid.CellBeginEdit
        channelGrid(e.ColumnIndex, e.RowIndex).Style.BackColor = Color.White
        FindMaxMinSelectedRegionChannel()
    End Sub

    ''' <summary>
    ''' 
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub channelGrid_CellEndEdit(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles channelGrid.CellEndEdit

        Dim value As Single
        Dim index As Integer

        If engineData.user(myIndex).enable > 0 Then
            channelGrid(e.ColumnIndex, 0).Style.BackColor = Color.Aquamarine
        Else
            channelGrid(e.ColumnIndex, 0).Style.BackColor = DISABLE_COLOR
        End If
        If channelGrid.myEscKeyPressedFlag = False Then
            Try
                value = CSng(channelGrid(e.ColumnIndex, 0).Value)
            Catch
                value = decodeEcuDataChannel(engineData.user(myIndex).channelArray(e.ColumnIndex))
            End Try
            For index = selectedColMin To selectedColMax
                adjustChannelArray(value, index)
                ' Each column goes through the increasing-order check separately. Typing one value
                ' over several selected columns keeps it only where it still lies strictly between
                ' its neighbours, and each refusal shows a message. The cell is then redrawn from
                ' engineData, so a refused entry snaps back.
                channelGrid(index, 0).Value = decodeEcuDataChannel(engineData.user(myIndex).channelArray(index))
            Next index
            frmEthernet.WriteUserArrays(myIndex)
        End If

    End Sub

    ''' <summary>
    ''' returns string in grid
    ''' </summary>
    ''' <param name="data"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function decodeEcuDataChannel(ByVal data As Short) As String

        Dim s As String = ""
        Dim x As Single

        Select Case engineData.user(myIndex).channel
            Case USER_CHANNEL_NONE
                s = data.ToString("F0")
            Case USER_CHANNEL_ANALOG_1 To USER_CHANNEL_ANALOG_8
                x = EcuUnitsToVolts(data)
                ' Display precision differs by channel: volts to 0.01, temperature to whole
                ' degrees, most others to 0.1. Smoothing reads these strings back, so it inherits
                ' the rounding.
                s = x.ToString("F2")
            Case USER_CHANNEL_IAC_POSITION
                s = data.ToString("F0")
            Case USER_CHANNEL_FREQUENCY_1 To USER_CHANNEL_FREQUENCY_4
                x = EcuUnitsToFrequency(data)
                s = x.ToString("F1")
            Case USER_CHANNEL_TPS
                x = EcuUnitsToPercent(data)
                s = x.ToString("F1")
            Case USER_CHANNEL_PWM_DUTY_1 To USER_CHANNEL_PWM_DUTY_8
                x = EcuUnitsToPwm(data)
                s = x.ToString("F1")
            Case USER_CHANNEL_USER_TEMP_1 To USER_CHANNEL_USER_TEMP_2
                x = EcuUnitsToTemperature(data)
                s = x.ToString("F0")
            Case USER_CHANNEL_MAP To USER_CHANNEL_BARO
                x = EcuUnitsToPressure(data)
                s = x.ToString("F1")
            Case USER_CHANNEL_RPM
                s = (data.ToString("F0"))
            Case Else
                Debug.Print("Invalid Channel")
                s = data.ToString("F0")
        End Select

        Return s

    End Function

    ''' <summary>
    ''' not used until data is about to be sent to the ECU; makes sure data entered is scaled correctly to be sent
    ''' </summary>
    ''' <param name="value"></param>
    ''' <param name="index"></param>
    ''' <remarks></remarks>
    Private Sub adjustChannelArray(ByVal value As Single, ByVal index As Integer, Optional ByVal overRideCheck As Boolean = False)

        Dim validFlag As Boolean = True
        Dim data As Short
        Dim lastIndex As Byte
        Dim i As Integer = myIndex

        Select Case engineData.user(i).channel
            Case USER_CHANNEL_NONE
                data = 0
            Case USER_CHANNEL_ANALOG_1 To USER_CHANNEL_ANALOG_7
                ' Analog 1–7 are clamped to 0–5 V on a 5 V scale. Analog 8 uses 0–22 V on a 22 V
                ' scale.
                If value > 5 Then
                    value = 5
                End If

                If value < 0 Then
                    value = 0
                End If
                data = CInt(VoltsToEcuUnits(value, 5))
            Case USER_CHANNEL_ANALOG_8
                If value > 22 Then
                    value = 22
                End If

                If value < 0 Then
                    value = 0
                End If
                data = CInt(VoltsToEcuUnits(value, 22))
            Case USER_CHANNEL_IAC_POSITION
                If value > 255 Then
                    value = 255
                End If

                If value < 0 Then
                    value = 0
                End If
                ' IAC position and RPM are stored unscaled after clamping. CInt rounds halves to
                ' even.
                data = CInt(value)
            Case USER_CHANNEL_FREQUENCY_1 To USER_CHANNEL_FREQUENCY_4
                If value > 6000 Then
                    value = 6000
                End If

                If value < 0 Then
                    value = 0
                End If
                data = frequencyToEcuUnits(value)
            Case USER_CHANNEL_TPS
                If value > 100 Then
                    value = 100
                End If

                If value < 0 Then
                    value = 0
                End If

                data = PercentToEcuUnits(value)
            Case USER_CHANNEL_PWM_DUTY_1 To USER_CHANNEL_PWM_DUTY_8
                If value > 100 Then
                    value = 100
                End If

                If value < 0 Then
                    value = 0
                End If

                data = PwmToEcuUnits(value)
            Case USER_CHANNEL_USER_TEMP_1 To USER_CHANNEL_USER_TEMP_2
                If value > 300 Then
                    value = 300
                End If

                If value < -40 Then
                    value = -40
                End If
                data = TemperatureToEcuUnits(value)

            Case USER_CHANNEL_MAP To USER_CHANNEL_BARO
                If value < 0 Then
                    value = 0
                End If

                If value > 3000 Then
                    value = 3000
                End If
                data = PressureToEcuUnits(value)
            Case USER_CHANNEL_RPM
                If value < 0 Then
                    value = 0
                End If

                If value > 30000 Then
                    value = 30000
                End If

                data = CInt(value)
            Case Else
                Debug.Print("AdjustUserType: Undefined Case ")
                validFlag = False
                data = 0
        End Select

        '    'User values must increase in order up the arrays.
        validFlag = False
        lastIndex = UBound(engineData.user(i).channelArray)
        Select Case index
            Case 0  'first value - must be the smallest value
                ' Index 0 has no left neighbour, so it only has to stay below column 1. Example:
                ' stored column 1 = 100, so 99 is kept and 100 is refused.
                If data < (engineData.user(i).channelArray(1)) Then
                    validFlag = True
                End If
            ' Select Case tests in order, so index 0 is caught by the case above before this one
            ' is reached.
            Case lastIndex  'last value must be the largest
                If data > (engineData.user(i).channelArray(lastIndex - 1)) Then
                    validFlag = True
                End If
            Case Else
                'return input value between neighbor values
                If data > (engineData.user(i).channelArray(index - 1)) And data < (engineData.user(i).channelArray(index + 1)) Then
                    validFlag = True
                End If
        End Select

        ' overRideCheck lets interpolation write left to right even while the right-hand neighbour
        ' still holds its old value, which would otherwise fail the check part way through a fill.
        If validFlag = True Or overRideCheck = True Then
            engineData.user(i).channelArray(index) = data
        Else
            frmMain.myMsgBox("Type axis must be increasing", myMsgBoxType.Ok)
        End If

        ' draw 2D graph showing it has focus now.
        frmMain.draw2Dgraph()

    End Sub

    ''' <summary>
    ''' smooth command from menu
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub menuSmooth_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuSmooth.Click
        Smooth()
    End Sub

    ''' <summary>
    ''' smooth command comes from within program (right mouse menu or from menu)
    ''' </summary>
    ''' <remarks>smooth function was put here because it will only operate on x axis which this module controls.</remarks>
    Public Sub Smooth()

        ' gridWithFocus stays NO_GRID until one of the grids raises GotFocus.
        Select Case gridWithFocus
            Case NO_GRID
                MsgBox("No grid")
            Case TYPE_GRID
                FindMaxMinSelectedRegionType()
                SmoothType(selectedColMin, selectedColMax)
                frmEthernet.WriteUserArrays(myIndex)
                loadData()
            Case CHANNEL_GRID
                FindMaxMinSelectedRegionChannel()
                SmoothChannel(selectedColMin, selectedColMax)
                frmEthernet.WriteUserArrays(myIndex)
                loadData()
            Case Else
                MsgBox("Unknown ")
        End Select

    End Sub

    ''' <summary>
    ''' will not let smoothing change width of grid
    ''' </summary>
    ''' <param name="colMin"></param>
    ''' <param name="colMax"></param>
    ''' <remarks></remarks>
    Private Sub SmoothType(ByVal colMin As Integer, ByVal colMax As Integer)

        Dim deltaNumCell As Integer
        Dim xIndex As Integer
        Dim minValue As Single
        Dim maxValue As Single
        Dim delta As Single
        Dim value As Single

        ' A single selected column gives zero steps, and then nothing changes.
        deltaNumCell = colMax - colMin
        If deltaNumCell <> 0 Then
            maxValue = typeGrid(colMax, 0).Value
            minValue = typeGrid(colMin, 0).Value
            ' Cells hold display strings (percent or degrees), so interpolation works in user
            ' units and adjustTypeArray converts them back. Example: column 2 = 100 and column 6 =
            ' 120 gives a step of 5, so 100, 105, 110, 115, 120.
            delta = (maxValue - minValue) / deltaNumCell
            For xIndex = colMin To colMax
                value = minValue + delta * (xIndex - colMin)
                adjustTypeArray(value, (xIndex))
            Next xIndex
        End If

    End Sub

    ''' <summary>
    ''' will not let smoothing change width of grid
    ''' </summary>
    ''' <param name="colMin"></param>
    ''' <param name="colMax"></param>
    ''' <remarks></remarks>
    Private Sub SmoothChannel(ByVal colMin As Integer, ByVal colMax As Integer)

        Dim deltaNumCell As Integer
        Dim xIndex As Integer
        Dim minValue As Single
        Dim maxValue As Single
        Dim delta As Single
        Dim value As Single

        deltaNumCell = colMax - colMin
        If deltaNumCell <> 0 Then
            ' Values come from the formatted grid text, so they carry the display rounding, for
            ' example volts to 0.01. A cell that does not convert to a number raises an exception
            ' here.
            maxValue = channelGrid(colMax, 0).Value
            minValue = channelGrid(colMin, 0).Value
            delta = (maxValue - minValue) / deltaNumCell
            For xIndex = colMin To colMax
                value = minValue + delta * (xIndex - colMin)
                adjustChannelArray(value, xIndex, True)
            Next xIndex
        End If

    End Sub

    ''' <summary>
    ''' Stringbox control has focus, then lost focus - need to determine if change to technician name
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub nameTextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)

        'don't run code until load is completely finished 
        If setupFlag = False Then
            Dim myStringBox As MyStringBox
            Dim s As String

            myStringBox = sender
            s = myStringBox.Text
            s = Microsoft.VisualBasic.Trim(s)
            Debug.Print("myIndex " & myIndex & " |" & s & "|")
            ' The name is always exactly 8 characters. Shorter text is padded by pad, and longer
            ' text is cut to its first 8 characters.
            If Len(s) < 8 Then
                s = pad(s, 8)
            Else
                s = Microsoft.VisualBasic.Left(s, 8)
            End If
            'check if name actual changed from what was in engineData
            engineData.user(myIndex).nameString = ByteArrayToString(engineData.user(myIndex).nameArray)
            If engineData.user(myIndex).nameString <> s Then
                engineData.user(myIndex).nameString = s
                engineData.user(myIndex).nameArray = StringToByteArray(s)
                frmEthernet.WriteUserArrays(myIndex)
                'show new name on this form
                loadData()
                'send string to all other windows that may use name; form windows also call "updateNames..."
                updateAllFormsWithUserNames()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Set Array marker colors
    ''' </summary>
    ''' <remarks>
    '''    use frmMain.currentFuelTableComboSelectedIndex for which Fuel table is currently being viewed
    '''    use frmMain.currentIgnitionTableComboSelectedIndex for which Ignition table is currently being viewed</remarks>
    Private Sub setupColors()

        Select Case engineData.user(myIndex).type
            Case USER_TYPE_MODIFY_FUEL
                myColor = FuelArrayMarkerColor(0)
            Case USER_TYPE_MODIFY_IGNITION
                myColor = IgnitionArrayMarkerColor(0)
            ' Ignition cut shares the ignition marker colour. The axis row is always SkyBlue when
            ' enabled.
            Case USER_TYPE_CUT_IGNITION_PERCENT
                myColor = IgnitionArrayMarkerColor(0)
            Case Else
                myColor = Color.Aquamarine
        End Select
        axisBackColor = Color.SkyBlue

    End Sub

End Class
