''' <summary>
''' Shows a window for idle air control (IAC) and a speed limiter, reading from and writing to the
''' shared `frmGlobal.engineData` and `realTimeData` records. The IAC group shows the adaptive
''' offset and state, and has a reset button, an adaptive lockout box and a test mode with a manual
''' position track bar. The speed limiter group has two numeric boxes for desired speed and distance
''' per tire revolution. Controls are created once, on the first `SetupWindow` call, by
''' `setupFrame`. Until that finishes, `setupFlag` stays true and every handler returns early, so
''' the values put into the controls during setup send nothing. User edits go out through the
''' `frmEthernet` write routines and are mirrored to `frmIac` when that window is visible.
''' </summary>
Public Class frmTelnovo

    '---------------------------------------------------------------------------------------------
    '***** EVENT Handlers ****
    '***** FORM Creation/Destruction
    '***** Public Functions
    '***** Private Functions
    '---------------------------------------------------------------------------------------------


    ' global constants and objects in this code --------------------------------------------------
    Private windowNumber As Integer ' mark which window number this form is

    ''' <summary>
    ''' True from construction until `setupFrame` has built the controls; every event handler checks
    ''' it so that setup cannot trigger ECU writes.
    ''' </summary>
    Private setupFlag As Boolean

    ' adaptive IAC frame stuff
    Private iacFrame As MyFrameBox
    Private iacResetbutton As Button
    Private iacOffsetLabel As Label
    Private iacLockCheckBox As CheckBox
    Private iacStateLabel As Label

    ' speed limit
    Private speedLimitFrame As MyFrameBox
    ''' <summary>
    ''' Both arrays are declared with upper bound 1, so they hold two elements: index 0 is desired
    ''' speed and index 1 is distance per tire revolution.
    ''' </summary>
    Private speedLimitLabel(1) As Label
    Private speedLimitText(1) As MyTextBox

    ' manual test mode
    Private manualButton As Button
    Private manualLabel As Label
    Private manualTrackBar As TrackBar
    ''' <summary>
    ''' True when the IAC type is stepper or star, so positions are whole steps; otherwise positions
    ''' are in half-degree units.
    ''' </summary>
    Private iacPositonIsStepsFlag As Boolean

    ' --- EVENT Handlers -----------------------------------------------------------------------------------

    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' Uses the same number as `windowNumber`, so other code can tell that this window has
        ' focus.
        frmGlobal.windowWithFocus = 88
    End Sub

    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        frmGlobal.windowWithFocus = 0
    End Sub

    ''' <summary>
    ''' Saves the window state on every close, but marks the window closed only for a user close.
    ''' When `overrideDisposeFlag` is set, the close is cancelled and the form is only hidden, so
    ''' its controls survive and a later `SetupWindow` does not rebuild them.
    ''' </summary>
    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' if the user initiated the close (pressed the X, or Alt-F4.. then mark window as closed
        If e.CloseReason = CloseReason.UserClosing Then frmGlobal.saveWindow(windowNumber).open = False

        frmGlobal.saveWindow(windowNumber).windowState = WindowState()

        If frmGlobal.overrideDisposeFlag = True Then
            e.Cancel = True
            Me.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Restores the saved position and state, builds the controls on the first call only, then
    ''' shows the form. The client size is fixed at 270 by 345 rather than taken from the saved
    ''' width and height.
    ''' </summary>
    Public Sub SetupWindow()

        frmGlobal.saveWindow(windowNumber).open = True

        ' This tests the current state before the saved one is applied below, so the saved top and
        ' left are used only while the form is currently normal.
        If WindowState = FormWindowState.Normal Then
            Me.Top = frmGlobal.saveWindow(windowNumber).top
            Me.Left = frmGlobal.saveWindow(windowNumber).left
            Me.ClientSize = New Point(270, 345)
        End If

        WindowState = frmGlobal.saveWindow(windowNumber).windowState

        If setupFlag = True Then
            ' Layout is suspended while many controls are added. `setupFlag` is cleared only after
            ' `setupFrame` returns, so the events raised while building stay ignored.
            Me.SuspendLayout()
            setupFrame()
            setupFlag = False
            Me.ResumeLayout()
        End If

        Me.Visible = True

    End Sub

    ''' <summary>
    ''' Bounds are stored only in the normal state, so the bounds of a minimized or maximized window
    ''' never overwrite the restore position.
    ''' </summary>
    Public Sub SaveFormPosition()

        If WindowState = FormWindowState.Normal Then
            frmGlobal.saveWindow(windowNumber).top = Me.Top
            frmGlobal.saveWindow(windowNumber).left = Me.Left
            frmGlobal.saveWindow(windowNumber).width = Me.Width
            frmGlobal.saveWindow(windowNumber).height = Me.Height
        End If

    End Sub

    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        SaveFormPosition()
        Me.Refresh()
    End Sub

    ' --- FORM Creation/Destruction ------------------------------------------------------------------------
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        ' tag which window this number is for saving position
        windowNumber = 88

        ' Makes the first `SetupWindow` call build the controls.
        setupFlag = True

    End Sub

    ''' <summary>
    ''' Each control is placed relative to the `Top` or `Bottom` of the one before it, so the
    ''' creation order matters. `loadData` runs twice: first to choose the track bar range, then
    ''' again once every control exists.
    ''' </summary>
    Private Sub setupFrame()

        ' iac frame and objects
        iacFrame = New MyFrameBox
        Me.Controls.Add(iacFrame)
        With iacFrame
            .Location = New Point(10, 10)
            .Size = New Point(250, 220)
            .Text = "IAC"
        End With

        ' iac state
        iacStateLabel = New Label
        iacFrame.Controls.Add(iacStateLabel)
        With iacStateLabel
            .AutoSize = True
            .Text = "IAC State: " & iacStateString()
            .Location = New Point(10, 20)
        End With

        ' adaptive offset
        iacOffsetLabel = New Label
        iacFrame.Controls.Add(iacOffsetLabel)
        With iacOffsetLabel
            .AutoSize = True
            .Location = New Point(10, iacStateLabel.Bottom + 10)
        End With

        ' adaptive reset button
        iacResetbutton = New Button
        iacFrame.Controls.Add(iacResetbutton)
        With iacResetbutton
            .Text = "Reset"
            ' Raises the button by `LabelToTextBoxOffset` so that it lines up with the label text
            ' beside it.
            .Location = New Point(150, iacOffsetLabel.Top - frmGlobal.LabelToTextBoxOffset)
            AddHandler .Click, AddressOf adaptiveResetClick
        End With

        ' adaptive lock out check box
        iacLockCheckBox = New CheckBox
        iacFrame.Controls.Add(iacLockCheckBox)
        With iacLockCheckBox
            .Text = "Lock Adaptive"
            .Location = New Point(10, iacOffsetLabel.Bottom + 10)
        End With

        ' Setting `Checked` in `loadData` raises this event during setup, where `setupFlag` makes
        ' the handler return at once.
        AddHandler iacLockCheckBox.CheckedChanged, AddressOf adaptiveLockChanged

        ' speed limiter frame
        speedLimitFrame = New MyFrameBox
        speedLimitFrame.Text = "Speed Limiter"
        Me.Controls.Add(speedLimitFrame)
        With speedLimitFrame
            .Location = New Point(iacFrame.Left, iacFrame.Bottom + 10)
            .Size = New Point(iacFrame.Width, 90)
        End With

        ' setup speed limit number boxes
        For i As Integer = 0 To UBound(speedLimitText)

            ' add label
            speedLimitLabel(i) = New Label
            speedLimitFrame.Controls.Add(speedLimitLabel(i))
            With speedLimitLabel(i)
                .AutoSize = True
                ' Rows are 30 pixels apart: the speed row sits at y 20 and the distance row at y
                ' 50.
                .Location = New Point(10, 20 + i * 30)
            End With

            ' add text
            speedLimitText(i) = New MyTextBox
            speedLimitFrame.Controls.Add(speedLimitText(i))
            With speedLimitText(i)
                .Width = 75
                .Location = New Point(150, speedLimitLabel(i).Top - frmGlobal.LabelToTextBoxOffset)
                ' The index stored here is how `mytext_LostFocus` tells which value was edited.
                .Tag = i
                .TextAlign = HorizontalAlignment.Center
                AddHandler .LostFocus, AddressOf mytext_LostFocus
            End With
        Next

        ' speed range and format
        With speedLimitText(0)
            .myMinValue = 0
            .myMaxValue = 3000
            .myFormat = "F1"
        End With
        ' distance range and format
        With speedLimitText(1)
            .myMinValue = 0
            .myMaxValue = 3000
            .myFormat = "F1"
        End With

        ' manual idle position label
        manualLabel = New Label
        iacFrame.Controls.Add(manualLabel)
        With manualLabel
            .Font = New Font("Arial", frmGlobal.fontSize10, FontStyle.Regular)
            .AutoSize = True
            .Text = "Test Position"
        End With

        ' loadData sets iacPositonIsStepsFlag, which picks the track bar range below.
        loadData()

        ' manual idle position track bar
        manualTrackBar = New TrackBar
        iacFrame.Controls.Add(manualTrackBar)
        With manualTrackBar
            .Orientation = Orientation.Horizontal
            .TickStyle = TickStyle.None

            ' In step mode the range is 0 to 255. In half-degree mode it is 0 to 200, which is 100
            ' degrees.
            If iacPositonIsStepsFlag = True Then
                .Minimum = 0 ' zero steps
                .Maximum = 255 ' max number of steps.. (unknown)
                .Value = frmGlobal.engineData.iacDesiredPositionManual
            Else
                .Minimum = 0 ' zero steps
                .Maximum = 200 ' max number of 1/2 degree steps.. (unknown)
                ' Caps the stored position at the range top; for example, a stored 230 shows as
                ' 200.
                .Value = Math.Min(frmGlobal.engineData.iacDesiredPositionManual, .Maximum)
            End If
            ' One click moves one step, or half a degree when positions are in half degrees.
            .SmallChange = 1 '.5 degrees each click
            .LargeChange = 10
            .Width = iacFrame.Width - 40
            .Height = 45
            .Minimum = 0
            .Font = New Font("Arial", frmGlobal.fontSize9, FontStyle.Regular)
            ' The handler is attached after `Value` is set, so the initial value does not raise
            ' it.
            AddHandler .ValueChanged, AddressOf manualTrackBarValueChanged
        End With

        ' manual idle position control button
        manualButton = New Button
        iacFrame.Controls.Add(manualButton)
        With manualButton
            .Text = "Enable Test Mode"
            .Width = 150
            AddHandler .Click, AddressOf manualButtonClick
        End With

        Debug.Print("iacTestMode " & frmGlobal.engineData.iacTestMode)

        ' The button caption and the track bar's enabled state follow the stored test mode: any
        ' non-zero value counts as on.
        If frmGlobal.engineData.iacTestMode > 0 Then
            manualButton.Text = "Disable Test Mode"
            manualTrackBar.Enabled = True
        Else
            manualButton.Text = "Enable Test Mode"
            manualTrackBar.Enabled = False
        End If

        ' Gives the label its test position text before its width is read for centering below.
        updateManualTest()

        Dim tempInteger As Integer

        ' Centers the button in the frame: with a frame width of 250 and a button width of 150,
        ' the left edge is (250 - 150) / 2 = 50.
        tempInteger = (iacFrame.Width - manualButton.Width) / 2
        With manualButton
            .Location = New Point(tempInteger, iacLockCheckBox.Bottom + 20)
        End With

        tempInteger = (iacFrame.Width - manualLabel.Width) / 2
        With manualLabel
            .Location = New Point(tempInteger, manualButton.Bottom + 10)
        End With

        With manualTrackBar
            .Location = New Point(10, manualLabel.Bottom)
        End With

        ' load data
        loadData()
        ' Refreshes the position label, unit captions, offset and state once everything is placed.
        updateManualTest()
        updateForm()

    End Sub

    ''' <summary>
    ''' Converts the edited display value to ECU units and writes only when the result differs from
    ''' the stored value, so leaving a box without a real change sends nothing. After a write,
    ''' `loadData` shows the stored value converted back from ECU units, and then the data is saved.
    ''' </summary>
    Private Sub mytext_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim index As Byte

        Dim writeFlag As Boolean = False
        Dim tempFloat As Single
        Dim tempInteger As UInt16

        ' if setting up the frame, then get out.. otherwise, continue
        If setupFlag = True Then Exit Sub

        ' The tag was stored as an Integer 0 or 1 and is narrowed here to index the arrays.
        index = CType(CType(sender, MyTextBox).Tag, Byte)

        tempFloat = speedLimitText(index).myValue
        Select Case index
            Case 0
                ' Conversion goes through `frmGlobal`, so any rounding happens there; the
                ' comparison is made in ECU units, not display units.
                tempInteger = frmGlobal.speedToEcuUnits(tempFloat)
                If tempInteger <> frmGlobal.engineData.slMaxSpeed Then
                    frmGlobal.engineData.slMaxSpeed = tempInteger
                    writeFlag = True
                End If
            Case 1
                tempInteger = frmGlobal.distanceToEcuUnits(tempFloat)
                If tempInteger <> frmGlobal.engineData.slDistance Then
                    frmGlobal.engineData.slDistance = tempInteger
                    writeFlag = True
                End If
        End Select

        ' write to the ECU if any data has chaged 
        If writeFlag = True Then
            ' write to ECU
            frmEthernet.WriteLaunchControl()
            loadData()
            frmEthernet.SaveEcuData()
        End If

    End Sub

    ''' <summary>
    ''' Refreshes the labels from live and stored data; it does not touch the numeric boxes or the
    ''' track bar.
    ''' </summary>
    Public Sub updateForm()

        Dim tempString As String

        ' When adaptive control is disabled, the offset shows "--" whatever its value.
        If frmGlobal.engineData.iacAdaptiveEnable > 0 Then
            If frmGlobal.engineData.iacType = frmGlobal.IAC_TYPE_STEPPER Or frmGlobal.engineData.iacType = frmGlobal.IAC_TYPE_STAR Then
                tempString = frmGlobal.realTimeData.iacAdaptiveOffset.ToString("F0")
            Else
                Dim tempFloat As Single
                ' Non-stepper offsets are in half-degree units: a raw offset of 7 shows as 3.5.
                tempFloat = frmGlobal.realTimeData.iacAdaptiveOffset / 2
                tempString = tempFloat.ToString("F1")
            End If
        Else
            tempString = "--"
        End If
        iacOffsetLabel.Text = "Current Offset: " & tempString
        iacStateLabel.Text = "IAC State: " & iacStateString()

        'display strings for speed on the labels
        If frmGlobal.engineData.systemDistanceType = 0 Then
            ' A `systemDistanceType` of 0 selects mph and inches; any other value selects km/h and
            ' centimetres.
            speedLimitLabel(0).Text = "Desired Speed (mph)"
            speedLimitLabel(1).Text = "Distance Per Tire Rev (in)"
        Else
            speedLimitLabel(0).Text = "Desired Speed (km/h)"
            speedLimitLabel(1).Text = "Distance Per Tire Rev (cm)"
        End If

    End Sub

    ''' <summary>
    ''' Pushes stored ECU values into the boxes, converted to display units and formatted with each
    ''' box's own format. It also sets the lock box and the step-mode flag, which later drives label
    ''' formatting and clamping.
    ''' </summary>
    Public Sub loadData()

        speedLimitText(0).Text = frmGlobal.ecuUnitsToSpeed(frmGlobal.engineData.slMaxSpeed).ToString(speedLimitText(0).myFormat)
        speedLimitText(1).Text = frmGlobal.ecuUnitsToDistance(frmGlobal.engineData.slDistance).ToString(speedLimitText(1).myFormat)

        ' Any non-zero lockout value shows as checked.
        If frmGlobal.engineData.iacAdaptiveLockout > 0 Then
            iacLockCheckBox.Checked = True
        Else
            iacLockCheckBox.Checked = False
        End If

        If frmGlobal.engineData.iacType = frmGlobal.IAC_TYPE_STEPPER Or frmGlobal.engineData.iacType = frmGlobal.IAC_TYPE_STAR Then
            iacPositonIsStepsFlag = True
        Else
            iacPositonIsStepsFlag = False
        End If

    End Sub

    ''' <summary>
    ''' Passes `True` to `WriteIdle`, unlike the other handlers here, which pass `False`.
    ''' </summary>
    Private Sub adaptiveResetClick(ByVal sender As Object, ByVal e As System.EventArgs)

        If setupFlag = True Then Exit Sub

        frmEthernet.WriteIdle(True)

    End Sub

    ''' <summary>
    ''' Reduces the check box to 0 or 1 and writes only when that differs from the stored lockout,
    ''' so the event raised by `loadData` setting the same state sends nothing.
    ''' </summary>
    Private Sub adaptiveLockChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim tempByte As Byte

        If setupFlag = True Then Exit Sub

        If iacLockCheckBox.Checked = True Then
            tempByte = 1
        Else
            tempByte = 0
        End If

        If tempByte <> frmGlobal.engineData.iacAdaptiveLockout Then
            frmGlobal.engineData.iacAdaptiveLockout = tempByte
            frmEthernet.WriteIdle(False) ' only update offset, dont set idle position
            frmEthernet.SaveEcuData()

            ' update locking on the IAC form
            If frmIac.Visible Then
                frmIac.loadData()
            End If

        End If

    End Sub

    ''' <summary>
    ''' Toggles the stored test mode between 0 and 1, and keeps the caption and track bar in step
    ''' with it before sending.
    ''' </summary>
    Private Sub manualButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)

        If setupFlag = True Then Exit Sub

        If frmGlobal.engineData.iacTestMode > 0 Then
            frmGlobal.engineData.iacTestMode = 0
            manualButton.Text = "Enable Test Mode"
            manualTrackBar.Enabled = False
        Else
            frmGlobal.engineData.iacTestMode = 1
            manualButton.Text = "Disable Test Mode"
            manualTrackBar.Enabled = True
        End If

        frmEthernet.WriteIdle(False) ' only update offset, dont set idle position

        If frmIac.Visible Then
            frmIac.loadData()
        End If

    End Sub

    ''' <summary>
    ''' Clamps the track bar value to the range of the current position unit and sends it only when
    ''' it differs from the stored position. The label is refreshed either way.
    ''' </summary>
    Private Sub manualTrackBarValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim tempShort As Short

        If setupFlag = True Then Exit Sub

        If iacPositonIsStepsFlag = False Then
            ' position is in 1/2 degree increments
            tempShort = manualTrackBar.Value
            ' Half-degree positions stop at 200, which is 100 degrees.
            If tempShort > 200 Then tempShort = 200
            If tempShort < 0 Then tempShort = 0
        Else
            ' position is in steps
            tempShort = manualTrackBar.Value
            If tempShort < 0 Then tempShort = 0
            If tempShort > 255 Then tempShort = 255
        End If

        If tempShort <> frmGlobal.engineData.iacDesiredPositionManual Then
            frmGlobal.engineData.iacDesiredPositionManual = tempShort
            frmEthernet.WriteIdle(False) ' only update offset, don't set idle position
        End If

        ' update text
        updateManualTest()

    End Sub

    ''' <summary>
    ''' Step positions show as whole numbers; half-degree positions are halved, so a stored 37 shows
    ''' as 18.5. The raw track bar value is also passed on to the IAC window when it is visible.
    ''' </summary>
    Private Sub updateManualTest()

        If iacPositonIsStepsFlag = True Then
            manualLabel.Text = "Test Mode Position " & frmGlobal.engineData.iacDesiredPositionManual.ToString("F0")
        Else
            manualLabel.Text = "Test Mode Position " & (frmGlobal.engineData.iacDesiredPositionManual / 2).ToString("F1")
        End If

        ' also adjust test mode
        If frmIac.Visible Then
            frmIac.updateIacManualPosition(manualTrackBar.Value)
        End If

    End Sub

    Private Function iacStateString() As String

        Dim tempString As String = ""

        ' This is called from setupFrame and updateForm, so the state label follows the current state.
        ' Codes outside 0 to 10 show "Unknown".
        Select Case frmGlobal.realTimeData.iacState
            Case frmGlobal.IAC_STATE_DISABLED
                tempString = "Disabled"
            Case frmGlobal.IAC_STATE_RPM_CONTROL
                tempString = "RPM Control"
            Case frmGlobal.IAC_STATE_MANUAL
                tempString = "Manual"
            Case frmGlobal.IAC_STATE_PARK
                tempString = "Park"
            Case frmGlobal.IAC_STATE_START
                tempString = "Start"
            Case frmGlobal.IAC_STATE_HOME
                tempString = "Home"
            Case frmGlobal.IAC_STATE_RPM_IN_RANGE
                tempString = "RPM in Range"
            Case frmGlobal.IAC_STATE_START_DELAY
                tempString = "Start Delay"
            Case frmGlobal.IAC_STATE_PARK_TO_CONTROL
                tempString = "Park to Control"
            Case frmGlobal.IAC_STATE_START_TO_CONTROL
                tempString = "Start to Control"
            Case frmGlobal.IAC_STATE_BUMP
                tempString = "Bump"
            Case Else
                tempString = "Unknown"
        End Select

        Return tempString

    End Function

End Class
