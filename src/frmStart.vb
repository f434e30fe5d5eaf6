''' <summary>
''' Shows and edits the engine's starting compensation: a read-only live status grid, the ignition
''' starting settings, and the fuel starting tables held in frmGlobal.engineData. The Load handler
''' builds every control through setupForm, which calls setupEnable and setupAutoFill. SetupWindow
''' then fills labels and values through setupFrame and loadData, and lays the controls out with
''' moveForm once setupFlag is cleared. Edits from text boxes, check boxes, the combo and the grids
''' are converted to ECU units, stored in engineData and sent with frmEthernet.WriteStarting, and
''' loadData then often redisplays the stored values. Grid edits, smoothing and auto fill all end in
''' adjustArray and share gridWithFocus and the selected-region fields, while the public
''' updateDisplay refreshes the status grid from frmGlobal.realTimeData.
''' </summary>
Public Class frmStart

    ''' <summary>
    ''' Index of this form's entry in frmGlobal.saveWindow, where position, size, open flag and
    ''' window state are kept between sessions.
    ''' </summary>
    Private windowNumber As Integer

    ''' <summary>
    ''' True while controls are being built or filled in code. The event handlers test it so that
    ''' values set by setupForm or setupFrame are not treated as user edits and sent to the ECU.
    ''' moveForm also does nothing while it is set.
    ''' </summary>
    Private setupFlag As Boolean = True

    ''' <summary>
    ''' Colours for the axis grids (time and temperature) and the value grids while fuel
    ''' compensation is enabled. setupEnable applies them to whole grids and myGridEndEdit restores
    ''' them after an edit.
    ''' </summary>
    Private axisForeColor As Color
    Private axisBackColor As Color
    Private gridForeColor As Color
    Private gridBackColor As Color

    ''' <summary>
    ''' Index into myGrid of the grid that last got focus, or GRID_NONE. Smooth picks the grid and
    ''' adjustArray target from it, and updateSelectedGrid keeps selections in the other grids
    ''' cleared.
    ''' </summary>
    Private gridWithFocus As Byte
    ''' <summary>
    ''' Marks that no grid has had focus yet; it lies outside 0 to 6, so updateSelectedGrid clears
    ''' every grid and Smooth refuses to run.
    ''' </summary>
    Private Const GRID_NONE As Integer = 255
    ''' <summary>
    ''' Indexes shared by frame and myGrid: each value grid sits in the frame of the same index, and
    ''' the grid's Tag holds the index so handlers can find which one raised an event.
    ''' </summary>
    Private Const GRID_TIME As Integer = 0
    Private Const GRID_BEFORE As Integer = 1
    Private Const GRID_TEMP As Integer = 2
    Private Const GRID_AFTER As Integer = 3
    Private Const GRID_DELAY As Integer = 4
    Private Const GRID_DECAY As Integer = 5
    Private Const GRID_PRIME As Integer = 6

    ''' <summary>
    ''' Values compared with frmGlobal.realTimeData.startingCompState in updateDisplay to choose the
    ''' state text.
    ''' </summary>
    Private Const START_COMP_STATE_DISABLED As Integer = 0
    Private Const START_COMP_STATE_START As Integer = 1
    Private Const START_COMP_STATE_DELAY As Integer = 2
    Private Const START_COMP_STATE_DECAY As Integer = 3
    Private Const START_COMP_STATE_DONE As Integer = 4

    ''' <summary>
    ''' Row numbers of dataGrid; column 0 holds the label written in setupFrame and column 1 the
    ''' live value written in updateDisplay.
    ''' </summary>
    Private Const DATA_ROW_STATE As Integer = 0
    Private Const DATA_ROW_FUEL_COMP As Integer = 1
    Private Const DATA_ROW_RPM As Integer = 2
    Private Const DATA_ROW_TEMP As Integer = 3
    Private Const DATA_ROW_CRANK_TIME As Integer = 4
    Private Const DATA_ROW_DECAY As Integer = 5
    Private Const DATA_ROW_DELAY As Integer = 6
    Private Const DATA_ROW_AFTER_START As Integer = 7
    Private Const DATA_ROW_BEFORE_START As Integer = 8
    Private Const DATA_ROW_PRIMING As Integer = 9

    ''' <summary>
    ''' Two-column read-only grid of live starting values, created in setupForm.
    ''' </summary>
    Private dataGrid As simpleGrid

    ''' <summary>
    ''' Ignition starting controls; all live inside ignFrame, which moveForm places below dataGrid
    ''' or at the top when only ignition is in use.
    ''' </summary>
    Private ignFrame As MyFrameBox
    Private ignEnable As CheckBox
    ''' <summary>
    ''' Entry boxes for starting RPM, ignition angle and number of revs; each box's Tag holds its
    ''' index, which ignTextLostFocus uses to pick the engineData field.
    ''' </summary>
    Private ignText(2) As MyTextBox
    Private ignLabel(2) As Label
    Private ignFireOnToothEdgeEnable As CheckBox

    ''' <summary>
    ''' Fuel controls; fuelFrame also holds the seven table frames, the priming frame and the auto
    ''' fill frame.
    ''' </summary>
    Private fuelFrame As MyFrameBox
    Private fuelEnable As CheckBox
    Private fuelText As MyTextBox
    Private fuelLabel As Label
    Private fuelSensorCombo As MyComboBox
    Private fuelSensorLabel As Label

    ''' <summary>
    ''' Seven frames, each holding the table grid of the same index; the GRID_ constants name them.
    ''' </summary>
    Private frame(6) As MyFrameBox
    Private myGrid(6) As simpleGrid

    ''' <summary>
    ''' Priming choice: radio 0 is "on First RPM" and radio 1 is "at Power Up"; primeButton asks the
    ''' ECU to prime now.
    ''' </summary>
    Private primeFrame As MyFrameBox
    Private primeRadio(1) As RadioButton
    Private primeButton As Button

    ''' <summary>
    ''' Bounding rectangle of the current grid selection, filled by FindMaxMinSelectedRegion and
    ''' read by myGridEndEdit and Smooth. When nothing is selected the previous bounds are kept.
    ''' </summary>
    Private selectedRowMax As Integer
    Private selectedRowMin As Integer
    Private selectedColMax As Integer
    Private selectedColMin As Integer

    ''' <summary>
    ''' Auto fill controls: afText(0) is the maximum and afText(1) the minimum temperature spread
    ''' across the temperature axis.
    ''' </summary>
    Private afFrame As MyFrameBox
    Private afButton As Button
    Private afLabel(1) As Label
    Private afText(1) As MyTextBox

    ''' <summary>
    ''' Sets title, save slot and colours only; the child controls are created later by the Load
    ''' handler.
    ''' </summary>
    Public Sub New()

        InitializeComponent()
        Me.Text = "Starting Compensation"
        ' The same number is written to frmGlobal.windowWithFocus in frmActivated, so the two must
        ' match.
        Me.windowNumber = 76
        Me.DoubleBuffered = True
        ' Starts with no grid selected, so Smooth shows its "No grid" message until a grid has had
        ' focus.
        Me.gridWithFocus = GRID_NONE

        Me.axisBackColor = Color.SkyBlue
        Me.axisForeColor = Color.Black
        Me.gridBackColor = Color.Aquamarine
        Me.gridForeColor = Color.Black

    End Sub
    ''' <summary>
    ''' Marks this window as active and clears stray selections in grids other than the focused one.
    ''' </summary>
    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        frmGlobal.windowWithFocus = 76
        updateSelectedGrid(Me.gridWithFocus)
    End Sub
    ''' <summary>
    ''' Clears the active-window marker whenever this form loses activation.
    ''' </summary>
    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
        frmGlobal.windowWithFocus = 0
    End Sub
    ''' <summary>
    ''' Records how the window closed, and hides instead of closing when
    ''' frmGlobal.overrideDisposeFlag is set.
    ''' </summary>
    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' The open flag is cleared only for a user close, so a close started for any other reason
        ' leaves it set.
        If e.CloseReason = CloseReason.UserClosing Then
            frmGlobal.saveWindow(Me.windowNumber).open = False
        End If
        ' Window state is stored on every close so SetupWindow can restore it.
        frmGlobal.saveWindow(Me.windowNumber).windowState = Me.WindowState
        ' Cancelling the close keeps this instance and all its runtime-built controls alive for
        ' the next SetupWindow call.
        If frmGlobal.overrideDisposeFlag = True Then        ' don't actually close just hide the form
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub
    ''' <summary>
    ''' Restores the saved window placement, shows the form, fills labels and values, then lays out
    ''' controls.
    ''' </summary>
    Public Sub SetupWindow()

        frmGlobal.saveWindow(Me.windowNumber).open = True
        ' Saved position and size apply only to a normal window; a minimised or maximised state is
        ' restored just below.
        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = frmGlobal.saveWindow(Me.windowNumber).top
            Me.Left = frmGlobal.saveWindow(Me.windowNumber).left
            ' An ignition-only setup gets the small client area, since moveForm hides the status
            ' grid and fuel frame in that case.
            If frmGlobal.ignitionOnlyFlag Then
                Me.ClientSize = New Point(280, 240)
            Else
                Me.ClientSize = New Point(920, 495)            ' can not use the width property because that is the total size 
            End If
        End If


        ' Making the form visible here, before setupFrame, matters because the controls setupFrame
        ' fills are created in the Load handler when the form is first shown.
        Me.WindowState = frmGlobal.saveWindow(Me.windowNumber).windowState
        Me.Visible = True
        ' Keeps the handlers quiet while setupFrame and loadData set control values.
        Me.setupFlag = True
        Me.setupFrame()
        Me.setupFlag = False
        ' Called explicitly because any Resize raised while setupFlag was set was skipped by
        ' moveForm.
        Me.moveForm()
        clearAllGrids()
    End Sub
    ''' <summary>
    ''' Only a normal window's bounds are stored, so the saved size is never that of a minimised or
    ''' maximised window.
    ''' </summary>
    Public Sub SaveFormPosition()
        If Me.WindowState = FormWindowState.Normal Then
            frmGlobal.saveWindow(Me.windowNumber).top = Me.Top
            frmGlobal.saveWindow(Me.windowNumber).left = Me.Left
            frmGlobal.saveWindow(Me.windowNumber).width = Me.Width
            frmGlobal.saveWindow(Me.windowNumber).height = Me.Height
        End If
    End Sub
    ''' <summary>
    ''' Builds all runtime controls once, with setupFlag set so their event handlers ignore the
    ''' initial values.
    ''' </summary>
    Private Sub frmStart_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.setupFlag = True
        Me.setupForm()
        Me.setupFlag = False
    End Sub
    ''' <summary>
    ''' Refreshes the status column of dataGrid from frmGlobal.realTimeData and enables the prime
    ''' button; nothing in this form calls it, it is Public for outside use.
    ''' </summary>
    Public Sub updateDisplay()

        Dim rowNumber As Integer
        Dim colNumber As Integer
        Dim dataValue As Single

        ' When the ECU is offline every value cell is blanked; the label column is untouched.
        If frmGlobal.ecuOnline Then
            ' Priming is offered only below 10 RPM, the same limit primebuttonClick checks again
            ' on click.
            If frmGlobal.realTimeData.rpm.cal < 10.0! Then
                Me.primeButton.Enabled = True
            Else
                Me.primeButton.Enabled = False
            End If
            ' With starting compensation disabled every value shows "--" and the state row is then
            ' overwritten with "Disabled".
            If frmGlobal.realTimeData.startingCompState = START_COMP_STATE_DISABLED Then
                For rowNumber = 0 To Me.dataGrid.RowCount - 1
                    Me.dataGrid.Item(1, rowNumber).Value = "--"
                Next
                Me.dataGrid.Item(1, DATA_ROW_STATE).Value = "Disabled"
            Else
                ' Temperature is converted with EcuUnitsToTemperature and given the unit string of
                ' the water reading, shown with no decimals.
                Me.dataGrid.Item(1, DATA_ROW_TEMP).Value = frmGlobal.EcuUnitsToTemperature(frmGlobal.realTimeData.startingCompTemp).ToString("F0") & _
                                                            " " & frmGlobal.realTimeData.water.unit
                ' The percentage fields arrive in tenths of a percent: a raw 1234 is shown as
                ' "123.4 %".
                Me.dataGrid.Item(1, DATA_ROW_AFTER_START).Value = (frmGlobal.realTimeData.startingCompPercentAfterStart / 10.0!).ToString("F1") & " %"
                Me.dataGrid.Item(1, DATA_ROW_BEFORE_START).Value = (frmGlobal.realTimeData.startingCompPercentBeforeStart / 10.0!).ToString("F1") & " %"
                Me.dataGrid.Item(1, DATA_ROW_FUEL_COMP).Value = (frmGlobal.compFactors.startingFuelComp / 10.0!).ToString("F1") & " %"
                Me.dataGrid.Item(1, DATA_ROW_CRANK_TIME).Value = frmGlobal.realTimeData.startingCompTime.ToString("F1") & " s"
                Me.dataGrid.Item(1, DATA_ROW_DECAY).Value = frmGlobal.realTimeData.startingCompDecayTime.ToString("F1") & " s"
                Me.dataGrid.Item(1, DATA_ROW_DELAY).Value = frmGlobal.realTimeData.startingCompDelayTime.ToString("F1") & " s"
                Me.dataGrid.Item(1, DATA_ROW_RPM).Value = frmGlobal.realTimeData.rpm.cal.ToString("F0")
                ' The priming pulse arrives in hundredths of a millisecond: a raw 250 is shown as
                ' "2.5 ms".
                Me.dataGrid.Item(1, DATA_ROW_PRIMING).Value = (frmGlobal.realTimeData.startingCompPrimingPulse / 100.0!).ToString("F1") & " ms"

                ' Any state value outside the known constants is shown as "Unknown".
                Select Case frmGlobal.realTimeData.startingCompState
                    Case START_COMP_STATE_DISABLED
                        Me.dataGrid.Item(1, DATA_ROW_STATE).Value = "Disabled"
                    Case START_COMP_STATE_DONE
                        Me.dataGrid.Item(1, DATA_ROW_STATE).Value = "Done"
                    Case START_COMP_STATE_DECAY
                        Me.dataGrid.Item(1, DATA_ROW_STATE).Value = "Decay"
                    Case START_COMP_STATE_DELAY
                        Me.dataGrid.Item(1, DATA_ROW_STATE).Value = "Delay"
                    Case START_COMP_STATE_START
                        Me.dataGrid.Item(1, DATA_ROW_STATE).Value = "Start"
                    Case Else
                        Me.dataGrid.Item(1, DATA_ROW_STATE).Value = "Unknown"
                End Select
            End If
        Else
            ' Offline: all value cells are emptied, including the state row.
            For rowNumber = 0 To Me.dataGrid.RowCount - 1
                Me.dataGrid.Item(1, rowNumber).Value = ""
            Next

        End If

    End Sub
    ''' <summary>
    ''' Sets the temperature frame title from the system unit; this is the only place that title is
    ''' written.
    ''' </summary>
    Public Sub updateUnits()
        ' A systemTempType of 0 means Fahrenheit; any other value shows Celsius.
        If frmGlobal.engineData.systemTempType = 0 Then
            Me.frame(GRID_TEMP).Text = "Temperature (" & frmGlobal.myDegChar & "F)"
        Else
            Me.frame(GRID_TEMP).Text = "Temperature (" & frmGlobal.myDegChar & "C)"
        End If
    End Sub
    ''' <summary>
    ''' Lays out dataGrid, the ignition frame, the fuel frame and the seven table frames; it does
    ''' nothing while setupFlag is set.
    ''' </summary>
    Private Sub moveForm()

        Dim colNumber As Integer
        Dim rightPosn As Integer
        Dim topPosn As Integer
        Dim bottomPosn As Integer
        Dim leftPosn As Integer
        Dim gridNumber As Integer


        ' Skipped during setup because the controls may not exist yet and their sizes are not
        ' final.
        If Me.setupFlag = False Then            ' not at startup

            Me.dataGrid.Location = New Point(10, 15)
            ' In ignition-only mode the status grid and fuel frame are hidden and the ignition
            ' frame moves to the top.
            If frmGlobal.ignitionOnlyFlag Then
                Me.dataGrid.Visible = False
                Me.fuelFrame.Visible = False
                Me.ignFrame.Location = New Point(10, 15)
            Else
                Me.dataGrid.Visible = True
                Me.fuelFrame.Visible = True
                Me.ignFrame.Location = New Point(10, Me.dataGrid.Bottom + 10)
            End If

            ' The ignition frame takes the status grid's width even when that grid is hidden: two
            ' columns of 151 make it 252 pixels wide.
            Me.ignFrame.Size = New Point(Me.dataGrid.Width, 200)

            ' Overrides the 154-pixel width setupEnable gave the time grid, so its frame comes out
            ' 170 wide.
            Me.myGrid(GRID_TIME).Width = 150
            ' Each frame is sized around its grid, which setupForm places at (10, 20): 20 pixels
            ' wider and 35 taller than the grid.
            For gridNumber = 0 To UBound(Me.frame)
                Me.frame(gridNumber).Size = New Point(myGrid(gridNumber).Width + 20, myGrid(gridNumber).Height + 35)
            Next

            ' The fuel frame starts right of the status grid (10 + 252 + 10 = 272) and fills the
            ' rest of the client area.
            Me.fuelFrame.Location = New Point(Me.dataGrid.Right + 10, 10)
            Me.fuelFrame.Width = Me.ClientSize.Width - Me.fuelFrame.Left - 20
            Me.fuelFrame.Height = Me.ClientSize.Height - 20
            leftPosn = 10
            ' Left column is the time frame; the right column starts after it: 10 + 170 + 10 =
            ' 190.
            rightPosn = leftPosn + frame(GRID_TIME).Width + 10

            ' The right column is stacked top to bottom as priming, decay, delay, after, before,
            ' temperature, each 10 pixels below the previous one's Bottom, so this order must be
            ' kept.
            Me.frame(GRID_PRIME).Location = New Point(rightPosn, 10)
            Me.frame(GRID_DECAY).Location = New Point(rightPosn, Me.frame(GRID_PRIME).Bottom + 10)
            Me.frame(GRID_DELAY).Location = New Point(rightPosn, Me.frame(GRID_DECAY).Bottom + 10)
            Me.frame(GRID_AFTER).Location = New Point(rightPosn, Me.frame(GRID_DELAY).Bottom + 10)
            Me.frame(GRID_BEFORE).Location = New Point(rightPosn, Me.frame(GRID_AFTER).Bottom + 10)
            Me.frame(GRID_TEMP).Location = New Point(rightPosn, Me.frame(GRID_BEFORE).Bottom + 10)
            ' The time frame lines up with the before-start frame, since its two rows are the row
            ' axis of that two-row table.
            Me.frame(GRID_TIME).Location = New Point(leftPosn, Me.frame(GRID_BEFORE).Top)
            ' The auto fill frame sits in the left column under the before-start frame's bottom,
            ' next to the temperature frame it fills.
            Me.afFrame.Location = New Point(leftPosn, Me.frame(GRID_BEFORE).Bottom + 10)
            Me.afFrame.Size = New Point(Me.frame(GRID_TIME).Width, 70)

        End If
    End Sub
    ''' <summary>
    ''' Writes the status grid labels, the temperature title and then all stored values.
    ''' </summary>
    Private Sub setupFrame()

        Me.dataGrid.Item(0, DATA_ROW_STATE).Value = "State"
        Me.dataGrid.Item(0, DATA_ROW_TEMP).Value = "Temperature"
        Me.dataGrid.Item(0, DATA_ROW_CRANK_TIME).Value = "Crank Time"
        Me.dataGrid.Item(0, DATA_ROW_DELAY).Value = "Delay Time"
        Me.dataGrid.Item(0, DATA_ROW_DECAY).Value = "Decay Time"
        Me.dataGrid.Item(0, DATA_ROW_BEFORE_START).Value = "Before Start Comp"
        Me.dataGrid.Item(0, DATA_ROW_AFTER_START).Value = "After Start Comp"
        Me.dataGrid.Item(0, DATA_ROW_FUEL_COMP).Value = "Fuel Comp"
        Me.dataGrid.Item(0, DATA_ROW_RPM).Value = "RPM"
        Me.dataGrid.Item(0, DATA_ROW_PRIMING).Value = "Priming Pulse"

        ' Must run here because setupForm never sets the temperature frame title.
        updateUnits()

        loadData()
    End Sub
    ''' <summary>
    ''' Copies every starting setting from frmGlobal.engineData into the controls, converting ECU
    ''' units to display units. Handlers call it after a write so the display shows the stored,
    ''' quantised values.
    ''' </summary>
    Public Sub loadData()

        Dim dataValue As Single
        Dim loopCounter As Integer
        Dim minLoopCounter As Integer
        Dim maxLoopCounter As Integer
        Dim usedIndex As Integer

        ' Any value above zero counts as enabled.
        If frmGlobal.engineData.ignitionCompStartingEnable > 0 Then
            Me.ignEnable.Checked = True
        Else
            Me.ignEnable.Checked = False
        End If

        If frmGlobal.engineData.startingIgnitionFireOnToothEdgeFlag > 0 Then
            Me.ignFireOnToothEdgeEnable.Checked = True
        Else
            Me.ignFireOnToothEdgeEnable.Checked = False
        End If

        ' Each text box keeps its number in myValue and displays it with its own myFormat, set in
        ' setupForm.
        With ignText(0)
            .myValue = frmGlobal.engineData.startingIgnitionRpm
            .Text = .myValue.ToString(.myFormat)
        End With
        With ignText(1)
            ' The angle is stored in ECU units and converted to degrees for display.
            .myValue = frmGlobal.EcuUnitsToAngle(frmGlobal.engineData.startingIgnitionAngle)
            .Text = .myValue.ToString(.myFormat)
        End With
        With ignText(2)
            .myValue = frmGlobal.engineData.startingIgnitionCycles
            .Text = .myValue.ToString(.myFormat)
        End With


        If frmGlobal.engineData.fuelCompStartingEnable > 0 Then
            Me.fuelEnable.Checked = True
        Else
            Me.fuelEnable.Checked = False
        End If


        ' All the eight-column fuel arrays are read with the same index, bounded by the
        ' temperature axis array, so they are expected to be the same length as it and as the
        ' eight grid columns.
        For loopCounter = 0 To UBound(frmGlobal.engineData.startingFuelTempArray)
            dataValue = frmGlobal.EcuUnitsToTemperature(frmGlobal.engineData.startingFuelTempArray(loopCounter))
            Me.myGrid(GRID_TEMP).Item(loopCounter, 0).Value = dataValue.ToString("F1")

            dataValue = frmGlobal.EcuUnitsToPercent(frmGlobal.engineData.startingFuelAfterArray(loopCounter))
            Me.myGrid(GRID_AFTER).Item(loopCounter, 0).Value = dataValue.ToString("F1")


            dataValue = frmGlobal.EcuUnitsToTime(frmGlobal.engineData.startingFuelDecayArray(loopCounter))
            Me.myGrid(GRID_DECAY).Item(loopCounter, 0).Value = dataValue.ToString("F1")

            dataValue = frmGlobal.EcuUnitsToTime(frmGlobal.engineData.startingFuelDelayArray(loopCounter))
            Me.myGrid(GRID_DELAY).Item(loopCounter, 0).Value = dataValue.ToString("F1")

            dataValue = frmGlobal.EcuUnitsToTime(frmGlobal.engineData.startingFuelPrimingPulseArray(loopCounter))
            Me.myGrid(GRID_PRIME).Item(loopCounter, 0).Value = dataValue.ToString("F1")

            ' The before-start table is two-dimensional: its second index picks the grid row,
            ' matching the two time-axis rows.
            dataValue = frmGlobal.EcuUnitsToPercent(frmGlobal.engineData.startingFuelBeforeArray(loopCounter, 0))
            Me.myGrid(GRID_BEFORE).Item(loopCounter, 0).Value = dataValue.ToString("F1")

            dataValue = frmGlobal.EcuUnitsToPercent(frmGlobal.engineData.startingFuelBeforeArray(loopCounter, 1))
            Me.myGrid(GRID_BEFORE).Item(loopCounter, 1).Value = dataValue.ToString("F1")

        Next
        ' The time axis has one column and two rows; row 0 shows time array entry 0 and row 1
        ' entry 1.
        dataValue = frmGlobal.EcuUnitsToTime(frmGlobal.engineData.startingFuelTimeArray(0))
        Me.myGrid(GRID_TIME).Item(0, 0).Value = dataValue.ToString("F1")
        dataValue = frmGlobal.EcuUnitsToTime(frmGlobal.engineData.startingFuelTimeArray(1))
        Me.myGrid(GRID_TIME).Item(0, 1).Value = dataValue.ToString("F1")

        With fuelText
            .myValue = frmGlobal.engineData.startingFuelRpm
            .Text = .myValue.ToString(.myFormat)
        End With

        ' usedIndex counts the analog channel names already added, so user entries take channel
        ' names in order from 0.
        usedIndex = 0
        Me.fuelSensorCombo.Items.Clear()
        ' Combo entries below STARTING_TEMP_TYPE_USER_1 come from the fixed type list; from there
        ' on each entry is the next analog channel name, so a list index equals the value stored
        ' in startingFuelTempType.
        For loopCounter = 0 To UBound(frmGlobal.startingTempTypeArray)    ' has enough
            If loopCounter < frmGlobal.STARTING_TEMP_TYPE_USER_1 Then
                Me.fuelSensorCombo.Items.Add(frmGlobal.startingTempTypeArray(loopCounter))
            Else
                Me.fuelSensorCombo.Items.Add(frmGlobal.engineData.analogChannelName(usedIndex).nameString)
                usedIndex = usedIndex + 1
            End If
        Next


        If frmGlobal.engineData.startingFuelPrimingType = frmGlobal.PRIMING_FUEL_TYPE_FIRST_RPM Then
            Me.primeRadio(0).Checked = True
        Else
            Me.primeRadio(1).Checked = True
        End If
        ' Set after the list is rebuilt so the index points into the new items.
        Me.fuelSensorCombo.SelectedIndex = frmGlobal.engineData.startingFuelTempType


        ' Re-applies the angle box enable from the fire-on-tooth flag just loaded.
        updateEnables()

    End Sub
    Private Sub clearAllGrids()

    End Sub
    ''' <summary>
    ''' Creates every runtime control, wires its handlers and fixes sizes that do not depend on the
    ''' window size; moveForm does the positioning that does.
    ''' </summary>
    Private Sub setupForm()


        Dim loopCounter As Integer
        Dim colNumber As Integer
        Dim rowNumber As Integer
        Dim gridNumber As Integer
        Dim tmpGrid As simpleGrid
        Dim tmpFrame As MyFrameBox
        Dim tmpLabel As Label
        Dim tmpText As MyTextBox
        Dim tmpButton As Button
        Dim tmpRadio As RadioButton
        Dim tmpCombo As MyComboBox
        Dim numberOfCols As Integer
        Dim rowHeight As Integer


        ' Status grid: 10 rows to match the DATA_ROW constants and 2 columns for label and value.
        Me.dataGrid = New simpleGrid()
        Controls.Add(Me.dataGrid)
        With Me.dataGrid
            .RowCount = 10
            .ColumnCount = 2
            .RowHeadersVisible = False
            .ColumnHeadersVisible = False
            .Visible = True
            .ScrollBars = ScrollBars.None
            ' Disabled so the status grid can't be edited or focused.
            .Enabled = False

            ' Height sums each 24-pixel row plus 4 for the border: 10 × 24 + 4 = 244.
            rowHeight = 0
            For rowNumber = 0 To .RowCount - 1
                .Rows(rowNumber).Height = 24
                rowHeight = rowHeight + .Rows(rowNumber).Height
            Next
            rowHeight = rowHeight + 4

            ' Width adds one pixel per column for grid lines: 151 + 101 = 252.
            .Columns(0).Width = 150
            .Columns(1).Width = 100
            numberOfCols = 0
            For colNumber = 0 To .ColumnCount - 1
                numberOfCols = numberOfCols + .Columns(colNumber).Width + 1
            Next

            .ClearSelection()                 ' above code selects all cells.  Clear it..

            .Size = New System.Drawing.Point(numberOfCols, rowHeight)

            For colNumber = 0 To .ColumnCount - 1
                For rowNumber = 0 To .RowCount - 1
                    .Item(colNumber, rowNumber).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .Item(colNumber, rowNumber).Style.Format = "F0"
                    .Item(colNumber, rowNumber).Style.BackColor = Color.Blue
                    .Item(colNumber, rowNumber).Style.ForeColor = Color.White
                    .Item(colNumber, rowNumber).Style.Font = New Font("Arial", frmGlobal.fontSize10, FontStyle.Regular)
                    ' Selection colours equal the normal colours, so a selected status cell looks
                    ' no different.
                    .Item(colNumber, rowNumber).Style.SelectionBackColor = .Item(colNumber, rowNumber).Style.BackColor
                    .Item(colNumber, rowNumber).Style.SelectionForeColor = .Item(colNumber, rowNumber).Style.ForeColor
                Next
            Next

        End With


        ' Ignition frame: enable box, fire-on-tooth box and three labelled entry boxes stacked
        ' vertically.
        Me.ignFrame = New MyFrameBox()
        Controls.Add(Me.ignFrame)
        Me.ignFrame.Text = "Ignition"

        Me.ignEnable = New CheckBox()
        Me.ignFrame.Controls.Add(Me.ignEnable)
        Me.ignEnable.Text = "Enable"
        AddHandler ignEnable.CheckedChanged, AddressOf ignEnableCheckChanged

        Me.ignFireOnToothEdgeEnable = New CheckBox()
        Me.ignFrame.Controls.Add(Me.ignFireOnToothEdgeEnable)
        Me.ignFireOnToothEdgeEnable.Text = "Charge/Fire Coil at TDC Tooth"
        Me.ignFireOnToothEdgeEnable.AutoSize = True
        AddHandler ignFireOnToothEdgeEnable.CheckedChanged, AddressOf ignFireOnToothEdgeEnableCheckChanged


        ' Index Tags tie each entry box to its case in ignTextLostFocus.
        For loopCounter = 0 To UBound(ignText)
            Me.ignText(loopCounter) = New MyTextBox()
            Me.ignFrame.Controls.Add(Me.ignText(loopCounter))
            With Me.ignText(loopCounter)
                ' ignTextLostFocus reads this Tag to choose which engineData field to update.
                .Tag = loopCounter
                .Width = 75
                .TextAlign = HorizontalAlignment.Center
                .Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
                AddHandler .LostFocus, AddressOf ignTextLostFocus
            End With

            Me.ignLabel(loopCounter) = New Label()
            Me.ignFrame.Controls.Add(Me.ignLabel(loopCounter))
            With Me.ignLabel(loopCounter)
                .AutoSize = True
                .Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
            End With
        Next
        ' Format and limits per box: RPM 0 to 30000 with no decimals, angle -20 to 20 with one
        ' decimal, revs 0 to 100.
        Me.ignLabel(0).Text = "Starting RPM"
        With Me.ignText(0)
            .myFormat = "F0"
            .myMinValue = 0
            .myMaxValue = 30000
        End With
        Me.ignLabel(1).Text = "Ignition Angle (DBTDC)"
        With Me.ignText(1)
            .myFormat = "F1"
            .myMinValue = -20.0
            .myMaxValue = 20.0
        End With
        Me.ignLabel(2).Text = "Number of Revs"
        With Me.ignText(2)
            .myFormat = "F0"
            .myMinValue = 0
            .myMaxValue = 100
        End With

        ' Each label is placed under the previous control's Bottom, so this order must be kept;
        ' text boxes are placed from their labels' Top.
        Me.ignEnable.Location = New Point(10, 15)
        Me.ignFireOnToothEdgeEnable.Location = New Point(10, Me.ignEnable.Bottom + 10)
        Me.ignLabel(0).Location = New Point(10, Me.ignFireOnToothEdgeEnable.Bottom + 10)
        Me.ignLabel(1).Location = New Point(10, Me.ignLabel(0).Bottom + 15)
        Me.ignLabel(2).Location = New Point(10, Me.ignLabel(1).Bottom + 15)
        ' Text boxes start at x = 140 and are raised by LabelToTextBoxOffset so their text lines
        ' up with the label.
        Me.ignText(0).Location = New Point(140, Me.ignLabel(0).Top - frmGlobal.LabelToTextBoxOffset)
        Me.ignText(1).Location = New Point(140, Me.ignLabel(1).Top - frmGlobal.LabelToTextBoxOffset)
        Me.ignText(2).Location = New Point(140, Me.ignLabel(2).Top - frmGlobal.LabelToTextBoxOffset)

        '--------------------------------------------------------------------------

        Me.fuelFrame = New MyFrameBox()
        ' Fuel frame: enable box, priming frame, starting RPM, sensor combo and later the table
        ' and auto fill frames.
        Controls.Add(Me.fuelFrame)
        Me.fuelFrame.Text = "Fuel"

        Me.fuelEnable = New CheckBox()
        Me.fuelFrame.Controls.Add(Me.fuelEnable)
        Me.fuelEnable.Text = "Enable"
        AddHandler fuelEnable.CheckedChanged, AddressOf fuelEnableCheckChanged

        Me.fuelText = New MyTextBox()
        Me.fuelFrame.Controls.Add(Me.fuelText)
        With Me.fuelText
            .Width = 50
            .TextAlign = HorizontalAlignment.Center
            .Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
            AddHandler .LostFocus, AddressOf fuelTextLostFocus
        End With

        Me.fuelLabel = New Label()
        Me.fuelFrame.Controls.Add(Me.fuelLabel)
        With Me.fuelLabel
            .AutoSize = True
            .Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
        End With
        Me.fuelLabel.Text = "Starting RPM"
        With Me.fuelText
            .myFormat = "F0"
            .myMinValue = 0
            .myMaxValue = 30000
        End With

        Me.fuelSensorLabel = New Label()
        Me.fuelFrame.Controls.Add(Me.fuelSensorLabel)
        With Me.fuelSensorLabel
            .AutoSize = True
            .Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
            .Text = "Temperature Sensor"
        End With
        ' Its item list is rebuilt on every loadData; here it only gets size, alignment and its
        ' handler.
        Me.fuelSensorCombo = New MyComboBox()
        Me.fuelFrame.Controls.Add(Me.fuelSensorCombo)
        With Me.fuelSensorCombo
            .Width = 170
            .MyFormatFlag = TextFormatFlags.HorizontalCenter
            .Tag = loopCounter
            .Items.Clear()
            AddHandler fuelSensorCombo.SelectedIndexChanged, AddressOf fuelSensorComboSelectedIndexChanged
        End With


        ' Priming frame holds the two radios and the "Now" button.
        Me.primeFrame = New MyFrameBox()
        Me.fuelFrame.Controls.Add(Me.primeFrame)
        With Me.primeFrame
            .Text = "Priming Pulse Occurs:"
        End With

        ' Both radios share primeRadioCheckedChanged, which reads both buttons each time rather
        ' than using the sender.
        For loopCounter = 0 To UBound(Me.primeRadio)
            Me.primeRadio(loopCounter) = New RadioButton()
            Me.primeFrame.Controls.Add(Me.primeRadio(loopCounter))
            With Me.primeRadio(loopCounter)
                .Tag = loopCounter
                .AutoSize = True
                AddHandler .CheckedChanged, AddressOf primeRadioCheckedChanged
            End With
        Next
        Me.primeRadio(0).Text = "on First RPM"
        Me.primeRadio(1).Text = "at Power Up"

        Me.primeButton = New Button()
        Me.primeFrame.Controls.Add(Me.primeButton)
        With Me.primeButton
            .Text = "Now"
            .Width = 40
            AddHandler .Click, AddressOf primebuttonClick
        End With

        ' The fuel frame's upper controls are chained by Bottom, so each position depends on the
        ' one above.
        Me.fuelEnable.Location = New Point(10, 20)
        Me.primeFrame.Location = New Point(10, Me.fuelEnable.Bottom + 10)
        Me.primeFrame.Size = New Point(170, 70)
        Me.primeRadio(0).Location = New Point(10, 20)
        Me.primeRadio(1).Location = New Point(10, Me.primeRadio(0).Bottom + 1)
        ' The button is right-aligned at x = 160 - 40 = 120 inside the 170-wide priming frame.
        Me.primeButton.Location = New Point(160 - Me.primeButton.Width, 30)

        Me.fuelLabel.Location = New Point(10, Me.primeFrame.Bottom + 15)
        Me.fuelText.Location = New Point(Me.fuelLabel.Right + 10, Me.fuelLabel.Top - frmGlobal.LabelToTextBoxOffset)
        Me.fuelSensorLabel.Location = New Point(10, Me.fuelText.Bottom + 15)
        Me.fuelSensorCombo.Location = New Point(10, Me.fuelSensorLabel.Bottom + 5)


        ' One frame and one grid per table; the grid's Tag is its index, and the three edit and
        ' focus handlers use it to find the grid.
        For gridNumber = 0 To Me.frame.Length - 1
            Me.frame(gridNumber) = New MyFrameBox()
            Me.fuelFrame.Controls.Add(Me.frame(gridNumber))
            Me.myGrid(gridNumber) = New simpleGrid()
            Me.frame(gridNumber).Controls.Add(Me.myGrid(gridNumber))
            With Me.myGrid(gridNumber)
                .Tag = gridNumber
                .Location = New Point(10, 20)
                ' Focus, begin-edit and end-edit handlers are shared by all seven grids and rely
                ' on the Tag to tell them apart.
                AddHandler .GotFocus, AddressOf myGridGotFocus
                AddHandler .CellBeginEdit, AddressOf myGridBeginEdit
                AddHandler .CellEndEdit, AddressOf myGridEndEdit
            End With
        Next
        ' Frame 2, the temperature axis, gets its title later from updateUnits because it depends
        ' on the unit setting.
        frame(0).Text = "Cranking Time (s)"
        frame(1).Text = "Before Start Compensation (%)"
        frame(3).Text = "After Start Compensation (%)"
        frame(4).Text = "After Start Delay (s)"
        frame(5).Text = "After Start Decay (s)"
        frame(6).Text = "Priming Pulse (ms)"


        ' Indexes 2 to 6 (temperature, after, delay, decay, priming) are single-row tables of
        ' eight columns.
        For gridNumber = 2 To GRID_PRIME

            With Me.myGrid(gridNumber)
                .RowCount = 1
                .ColumnCount = 8
            End With
        Next

        ' Row and column counts must be set before setupEnable, which styles every cell and sizes
        ' each grid from these counts.
        With Me.myGrid(GRID_TIME)
            .RowCount = 2
            .ColumnCount = 1
        End With

        ' Before-start table: two rows indexed by the time axis and eight columns by the
        ' temperature axis.
        With Me.myGrid(GRID_BEFORE)
            .RowCount = 2
            .ColumnCount = 8
        End With

        ' Styles and sizes the grids; setupAutoFill then adds the auto fill frame.
        setupEnable()

        setupAutoFill()

    End Sub

    ''' <summary>
    ''' Colours, formats and sizes every table grid. It runs at setup and again when fuel
    ''' compensation is switched on or off.
    ''' </summary>
    Private Sub setupEnable()
        Dim gridNumber As Integer
        Dim colNumber As Integer
        Dim rowNumber As Integer
        Dim bkColor As Color
        Dim fgColor As Color


        ' All grids use the disable colour when fuel compensation is off; otherwise grids 0 and 2
        ' (time and temperature axes) use the axis colours and the rest the grid colours.
        For gridNumber = 0 To UBound(Me.myGrid)
            If frmGlobal.engineData.fuelCompStartingEnable > 0 Then
                ' Indexes 0 and 2 are GRID_TIME and GRID_TEMP; myGridEndEdit uses the same test
                ' when it restores a cell colour.
                If gridNumber = 0 Or gridNumber = 2 Then
                    fgColor = Me.axisForeColor
                    bkColor = Me.axisBackColor
                Else
                    fgColor = Me.gridForeColor
                    bkColor = Me.gridBackColor
                End If
            Else
                fgColor = Color.Black
                bkColor = frmGlobal.DISABLE_COLOR

            End If
            With Me.myGrid(gridNumber)
                .ScrollBars = ScrollBars.None
                .Visible = True
                ' The time grid's single column is 150 pixels wide; every other column is 50.
                For colNumber = 0 To .ColumnCount - 1
                    If gridNumber = 0 Then
                        .Columns(colNumber).Width = 150
                    Else
                        .Columns(colNumber).Width = 50
                    End If
                    For rowNumber = 0 To .RowCount - 1
                        .Item(colNumber, rowNumber).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                        .Item(colNumber, rowNumber).Style.Format = "F1"
                        .Item(colNumber, rowNumber).Style.BackColor = bkColor
                        .Item(colNumber, rowNumber).Style.ForeColor = fgColor
                        .Item(colNumber, rowNumber).Style.Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
                    Next
                Next
                ' Height allows a pixel per row for grid lines plus 4 for the border; width
                ' assumes all columns match column 0: 8 × 50 + 4 = 404.
                .Height = (.Rows(0).Height + 1) * .RowCount + 4
                .Width = .Columns(0).Width * .ColumnCount + 4
            End With
        Next

    End Sub

    ''' <summary>
    ''' Re-runs the layout on every resize once setup is done.
    ''' </summary>
    Private Sub frmStart_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        If Me.setupFlag = False Then
            Me.moveForm()
        End If
    End Sub
    ''' <summary>
    ''' The position is stored only when the user finishes moving or resizing.
    ''' </summary>
    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ResizeEnd
        Me.SaveFormPosition()
    End Sub
    ''' <summary>
    ''' Stores an ignition entry box's value in engineData and sends it, but only if it differs from
    ''' the stored value.
    ''' </summary>
    Private Sub ignTextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim writeFlag As Boolean = False
        Dim tmpValue As Single
        Dim tmpText As MyTextBox
        Dim ind As Integer
        Dim tmpAngle As Short
        Dim tmpUshort As UInt16

        ' Values put in by loadData during setup are not sent back.
        If Me.setupFlag = False Then
            tmpText = CType(sender, MyTextBox)
            ' The Tag set in setupForm gives the box index 0 to 2.
            ind = CInt(tmpText.Tag)

            ' SingleValue is read from the array entry for that index rather than from the sender.
            tmpValue = Me.ignText(ind).SingleValue
            Select Case ind

                Case 0
                    ' The Single is converted to UInt16 by rounding to the nearest whole number,
                    ' so 1500.6 becomes 1501.
                    tmpUshort = tmpValue
                    If frmGlobal.engineData.startingIgnitionRpm <> tmpUshort Then
                        frmGlobal.engineData.startingIgnitionRpm = tmpUshort
                        writeFlag = True
                    End If

                Case 1
                    ' The angle in degrees is converted to signed ECU units before it is compared.
                    tmpAngle = frmGlobal.AngleToEcuUnits(tmpValue)
                    If frmGlobal.engineData.startingIgnitionAngle <> tmpAngle Then
                        frmGlobal.engineData.startingIgnitionAngle = tmpAngle
                        writeFlag = True
                    End If

                Case 2
                    tmpUshort = tmpValue
                    If frmGlobal.engineData.startingIgnitionCycles <> tmpUshort Then
                        frmGlobal.engineData.startingIgnitionCycles = tmpUshort
                        writeFlag = True
                    End If

                Case Else
                    MsgBox("unknown")
            End Select

        End If

        ' After a write the boxes are reloaded so they show the stored, rounded values.
        If writeFlag Then
            frmEthernet.WriteStarting()
            loadData()
        End If

    End Sub
    ''' <summary>
    ''' Stores the ignition enable as 1 or 0, sends it only if it changed, and refreshes the setup
    ''' form so both windows agree.
    ''' </summary>
    Private Sub ignEnableCheckChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim tmpByte As Byte
        If Me.setupFlag = False Then
            If Me.ignEnable.Checked Then
                tmpByte = 1
            Else
                tmpByte = 0
            End If
            ' The comparison means loadData setting the box to the stored value never causes a
            ' write.
            If tmpByte <> frmGlobal.engineData.ignitionCompStartingEnable Then
                frmGlobal.engineData.ignitionCompStartingEnable = tmpByte
                frmEthernet.WriteStarting()
            End If

            ' The setup form is refreshed only while visible, whether or not a write happened.
            If frmSetup.Visible Then
                frmSetup.setupIgnitionEnables()
            End If

        End If
    End Sub
    ''' <summary>
    ''' Stores the fire-on-tooth flag as 1 or 0 and sends it only if it changed.
    ''' </summary>
    Private Sub ignFireOnToothEdgeEnableCheckChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim tmpByte As Byte
        If Me.setupFlag = False Then
            If Me.ignFireOnToothEdgeEnable.Checked Then
                tmpByte = 1
            Else
                tmpByte = 0
            End If
            If tmpByte <> frmGlobal.engineData.startingIgnitionFireOnToothEdgeFlag Then
                frmGlobal.engineData.startingIgnitionFireOnToothEdgeFlag = tmpByte
                frmEthernet.WriteStarting()
            End If
        End If
        ' Runs even during setup, so the angle box enable always follows the stored flag.
        updateEnables()
    End Sub
    ''' <summary>
    ''' With fire-on-tooth set the angle is not used, so its label and box are disabled.
    ''' </summary>
    Private Sub updateEnables()
        If frmGlobal.engineData.startingIgnitionFireOnToothEdgeFlag > 0 Then
            Me.ignLabel(1).Enabled = False
            Me.ignText(1).Enabled = False
        Else
            Me.ignLabel(1).Enabled = True
            Me.ignText(1).Enabled = True
        End If
    End Sub
    ''' <summary>
    ''' Stores the fuel enable as 1 or 0, sends it only if it changed, refreshes the setup form, and
    ''' recolours the tables.
    ''' </summary>
    Private Sub fuelEnableCheckChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim tmpByte As Byte
        If Me.setupFlag = False Then
            If Me.fuelEnable.Checked Then
                tmpByte = 1
            Else
                tmpByte = 0
            End If
            If tmpByte <> frmGlobal.engineData.fuelCompStartingEnable Then
                frmGlobal.engineData.fuelCompStartingEnable = tmpByte
                frmEthernet.WriteStarting()
            End If

            If frmSetup.Visible Then
                frmSetup.setupFuelEnables()
            End If

            ' setupEnable switches every table between its normal and disabled colours.
            setupEnable()
        End If

    End Sub
    ''' <summary>
    ''' Clears the selection in every grid except the given one, so only one grid shows a selection;
    ''' GRID_NONE (255) clears them all.
    ''' </summary>
    Private Sub updateSelectedGrid(ByVal gridNumber As Byte)
        Dim loopCounter As Integer

        For loopCounter = 0 To UBound(Me.myGrid)
            If gridNumber <> loopCounter Then
                Me.myGrid(loopCounter).ClearSelection()
            End If
        Next
    End Sub
    ''' <summary>
    ''' Records which grid has focus from its Tag and clears the selections in all other grids.
    ''' </summary>
    Private Sub myGridGotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim gridNumber As Object
        Dim tmpGrid As simpleGrid

        tmpGrid = CType(sender, simpleGrid)

        ' The Tag holds the grid index set in setupForm.
        gridNumber = tmpGrid.Tag
        updateSelectedGrid(CByte(gridNumber))
        Me.gridWithFocus = CByte(gridNumber)
    End Sub
    ''' <summary>
    ''' Finds the smallest rectangle of rows and columns holding every selected cell; a ragged
    ''' selection is treated as its bounding box.
    ''' </summary>
    Private Sub FindMaxMinSelectedRegion(ByVal tmpGrid As simpleGrid)
        Dim selectedCount As Integer
        Dim loopCounter As Integer
        Dim rowNumber As Integer
        Dim colNumber As Integer
        ' With no selected cells the previous bounds stay as they were.
        selectedCount = tmpGrid.GetCellCount(DataGridViewElementStates.Selected)
        ' Starts from the first selected cell; for cells at (column 2, row 0) and (column 5, row
        ' 1) the result is rows 0 to 1 and columns 2 to 5.
        If selectedCount <> 0 Then
            Me.selectedRowMax = tmpGrid.SelectedCells(0).RowIndex
            Me.selectedRowMin = tmpGrid.SelectedCells(0).RowIndex
            Me.selectedColMax = tmpGrid.SelectedCells(0).ColumnIndex
            Me.selectedColMin = tmpGrid.SelectedCells(0).ColumnIndex
            If selectedCount >= 2 Then
                For loopCounter = 1 To selectedCount - 1
                    rowNumber = tmpGrid.SelectedCells(loopCounter).RowIndex
                    colNumber = tmpGrid.SelectedCells(loopCounter).ColumnIndex
                    If Me.selectedRowMax < rowNumber Then
                        Me.selectedRowMax = rowNumber
                    End If
                    If Me.selectedRowMin > rowNumber Then
                        Me.selectedRowMin = rowNumber
                    End If
                    If Me.selectedColMax < colNumber Then
                        Me.selectedColMax = colNumber
                    End If
                    If Me.selectedColMin > colNumber Then
                        Me.selectedColMin = colNumber
                    End If
                Next
            End If
        End If
    End Sub
    ''' <summary>
    ''' Whitens the cell being edited and captures the selected region, before the edit, so
    ''' myGridEndEdit can apply the typed value to every selected cell.
    ''' </summary>
    Private Sub myGridBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs)
        Dim gridNumber As Object
        Dim tmpGrid As simpleGrid
        tmpGrid = CType(sender, simpleGrid)
        gridNumber = tmpGrid.Tag

        ' White marks the cell in edit; myGridEndEdit restores its colour.
        Me.myGrid(CInt(gridNumber)).Item(e.ColumnIndex, e.RowIndex).Style.BackColor = Color.White
        ' The region is taken from the grid that raised the event, not from gridWithFocus.
        FindMaxMinSelectedRegion(Me.myGrid(CInt(gridNumber)))

    End Sub
    ''' <summary>
    ''' Reads the typed value and writes it to every cell of the region captured at edit start, then
    ''' sends all starting data once.
    ''' </summary>
    Private Sub myGridEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)
        Dim gridNumber As Object
        Dim tmpGrid As simpleGrid
        tmpGrid = CType(sender, simpleGrid)
        gridNumber = tmpGrid.Tag
        Dim newValue As Single
        Dim rowNumber As Integer
        Dim colNumber As Integer


        ' Restores the colours that the white editing background replaced. With fuel compensation
        ' disabled this is the disable colour; otherwise the time and temperature grids use the
        ' axis colours.
        With Me.myGrid(CInt(gridNumber))
            If frmGlobal.engineData.fuelCompStartingEnable = 0 Then
                .Item(e.ColumnIndex, e.RowIndex).Style.BackColor = frmGlobal.DISABLE_COLOR
                .Item(e.ColumnIndex, e.RowIndex).Style.ForeColor = Color.Black
            ElseIf gridNumber = 0 Or gridNumber = 2 Then
                .Item(e.ColumnIndex, e.RowIndex).Style.BackColor = Me.axisBackColor
                .Item(e.ColumnIndex, e.RowIndex).Style.ForeColor = Me.axisForeColor
            Else
                .Item(e.ColumnIndex, e.RowIndex).Style.BackColor = Me.gridBackColor
                .Item(e.ColumnIndex, e.RowIndex).Style.ForeColor = Me.gridForeColor
            End If
            ' Each case reads the cell as a Single. If conversion throws, as for text like "abc",
            ' the stored value for that cell is used instead and the region shrinks to that cell,
            ' so only it is rewritten, with its old value.
            Select Case gridNumber
                Case GRID_DELAY
                    Try
                        ' The cell holds text; VB converts it to Single here, and a failed
                        ' conversion falls to the Catch.
                        newValue = .Item(e.ColumnIndex, e.RowIndex).Value
                    Catch
                        ' Delay and decay arrays are indexed by column only, since their grids
                        ' have a single row.
                        newValue = frmGlobal.EcuUnitsToTime(CUShort(frmGlobal.engineData.startingFuelDelayArray(e.ColumnIndex)))
                        ' Shrinking the region stops the fallback value spreading to the other
                        ' selected cells.
                        Me.selectedRowMin = e.RowIndex : Me.selectedRowMax = e.RowIndex
                        Me.selectedColMin = e.ColumnIndex : Me.selectedColMax = e.ColumnIndex
                    End Try
                Case GRID_DECAY
                    Try
                        newValue = .Item(e.ColumnIndex, e.RowIndex).Value
                    Catch
                        newValue = frmGlobal.EcuUnitsToTime(CUShort(frmGlobal.engineData.startingFuelDecayArray(e.ColumnIndex)))
                        Me.selectedRowMin = e.RowIndex : Me.selectedRowMax = e.RowIndex
                        Me.selectedColMin = e.ColumnIndex : Me.selectedColMax = e.ColumnIndex
                    End Try
                Case GRID_AFTER
                    Try
                        newValue = .Item(e.ColumnIndex, e.RowIndex).Value
                    Catch
                        newValue = frmGlobal.EcuUnitsToPercent(frmGlobal.engineData.startingFuelAfterArray(e.ColumnIndex))
                        Me.selectedRowMin = e.RowIndex : Me.selectedRowMax = e.RowIndex
                        Me.selectedColMin = e.ColumnIndex : Me.selectedColMax = e.ColumnIndex
                    End Try

                Case GRID_BEFORE
                    Try
                        newValue = .Item(e.ColumnIndex, e.RowIndex).Value
                    Catch
                        newValue = frmGlobal.EcuUnitsToPercent(frmGlobal.engineData.startingFuelBeforeArray(e.ColumnIndex, e.RowIndex))
                        Me.selectedRowMin = e.RowIndex : Me.selectedRowMax = e.RowIndex
                        Me.selectedColMin = e.ColumnIndex : Me.selectedColMax = e.ColumnIndex
                    End Try
                Case GRID_TEMP
                    Try
                        newValue = .Item(e.ColumnIndex, e.RowIndex).Value
                    Catch
                        newValue = frmGlobal.EcuUnitsToTemperature(frmGlobal.engineData.startingFuelTempArray(e.ColumnIndex))
                        Me.selectedRowMin = e.RowIndex : Me.selectedRowMax = e.RowIndex
                        Me.selectedColMin = e.ColumnIndex : Me.selectedColMax = e.ColumnIndex
                    End Try

                Case GRID_TIME
                    ' row 0 = crank index 1 = finish
                    Try
                        newValue = .Item(e.ColumnIndex, e.RowIndex).Value
                    Catch
                        newValue = frmGlobal.EcuUnitsToTime(frmGlobal.engineData.startingFuelTimeArray(e.RowIndex))
                        Me.selectedRowMin = e.RowIndex : Me.selectedRowMax = e.RowIndex
                        Me.selectedColMin = e.ColumnIndex : Me.selectedColMax = e.ColumnIndex
                    End Try

                Case GRID_PRIME
                    Try
                        newValue = .Item(e.ColumnIndex, e.RowIndex).Value
                    Catch
                        newValue = frmGlobal.EcuUnitsToTime(frmGlobal.engineData.startingFuelPrimingPulseArray(e.ColumnIndex))
                        Me.selectedRowMin = e.RowIndex : Me.selectedRowMax = e.RowIndex
                        Me.selectedColMin = e.ColumnIndex : Me.selectedColMax = e.ColumnIndex
                    End Try

                Case Else
                    MsgBox("unknown")
            End Select

        End With
        ' Each cell of the region gets the same value; selecting columns 1 to 3 of the after-start
        ' grid and typing 50 sets all three to 50 %.
        For rowNumber = Me.selectedRowMin To Me.selectedRowMax
            For colNumber = Me.selectedColMin To Me.selectedColMax
                adjustArray(newValue, colNumber, rowNumber, CInt(gridNumber), True)
            Next
        Next
        ' One write after the loop sends all changed cells together.
        frmEthernet.WriteStarting()

    End Sub
    ''' <summary>
    ''' Converts one display value to ECU units, stores it in the engineData array for the given
    ''' grid and cell, and redisplays the converted-back value so the grid shows what was stored.
    ''' checkForIncreasingFlag turns on the axis order checks; smoothing and auto fill leave it off.
    ''' </summary>
    Private Sub adjustArray(ByVal newValue As Single, ByVal col As Integer, ByVal row As Integer, ByVal index As Integer, Optional ByVal checkForIncreasingFlag As Boolean = False)
        Dim newShort As Short
        Dim validInput As Boolean
        Dim newUshort As UInt16
        Select Case index
            Case GRID_DECAY
                ' Decay and delay are capped at 25 seconds before conversion.
                If newValue > 25.0! Then
                    newValue = 25.0!
                End If
                ' The converted value is kept in a Short, the element type used for these arrays
                ' here.
                newShort = frmGlobal.TimeToEcuUnits(newValue)
                frmGlobal.engineData.startingFuelDecayArray(col) = newShort
                ' Redisplaying from the stored units shows the quantised value, not the typed one.
                Me.myGrid(index).Item(col, row).Value = frmGlobal.EcuUnitsToTime(newShort).ToString("F1")

            Case GRID_DELAY
                If newValue > 25.0! Then
                    newValue = 25.0!
                End If
                newShort = frmGlobal.TimeToEcuUnits(newValue)
                frmGlobal.engineData.startingFuelDelayArray(col) = newShort
                Me.myGrid(index).Item(col, row).Value = frmGlobal.EcuUnitsToTime(newShort).ToString("F1")

            ' The time axis needs row 0 greater than row 1 in ECU units; either row is checked
            ' against the other.
            Case GRID_TIME
                newUshort = frmGlobal.TimeToEcuUnits(newValue)
                ' validInput is set only inside this check, so without the flag it stays False.
                If checkForIncreasingFlag Then
                    validInput = False
                    Select Case row

                        ' Row 0 must be strictly greater than the current row 1, so equal times
                        ' are rejected.
                        Case 0
                            If newUshort > frmGlobal.engineData.startingFuelTimeArray(1) Then
                                validInput = True
                            End If
                        Case 1
                            If newUshort < frmGlobal.engineData.startingFuelTimeArray(0) Then
                                validInput = True
                            End If

                    End Select
                End If

                ' A rejected entry leaves engineData unchanged and loadData puts the stored values
                ' back in the grid.
                If validInput Then


                    frmGlobal.engineData.startingFuelTimeArray(row) = newUshort
                    Me.myGrid(index).Item(col, row).Value = frmGlobal.EcuUnitsToTime(newUshort).ToString("F1")

                Else
                    ' The message matches the rule: row 0 above row 1 makes the axis decreasing.
                    frmMain.myMsgBox("Time axis must be decreasing", myMsgBoxType.Ok)
                    loadData()
                End If

            ' Each temperature column must lie strictly between its neighbours in ECU units. If
            ' columns 0 and 2 hold 400 and 800, a value converting to 700 for column 1 passes and
            ' one converting to 850 fails.
            Case GRID_TEMP
                newShort = frmGlobal.TemperatureToEcuUnits(newValue)
                If checkForIncreasingFlag Then
                    validInput = False
                    ' The end columns have only one neighbour: column 0 is checked against column
                    ' 1 only and column 7 against column 6 only.
                    Select Case col

                        ' Column 7 is the last of the eight temperature columns.
                        Case 0
                            If newShort < frmGlobal.engineData.startingFuelTempArray(col + 1) Then
                                validInput = True
                            End If
                        Case 7
                            If newShort > frmGlobal.engineData.startingFuelTempArray(col - 1) Then
                                validInput = True
                            End If
                        Case Else
                            If newShort < frmGlobal.engineData.startingFuelTempArray(col + 1) And _
                               newShort > frmGlobal.engineData.startingFuelTempArray(col - 1) Then
                                validInput = True
                            End If

                    End Select
                Else
                    ' Without the flag any value is accepted, which lets auto fill and smoothing
                    ' rewrite the axis one column at a time.
                    validInput = True
                End If

                If validInput Then
                    frmGlobal.engineData.startingFuelTempArray(col) = newShort
                    Me.myGrid(index).Item(col, row).Value = frmGlobal.EcuUnitsToTemperature(newShort).ToString("F1")

                Else
                    ' On failure loadData restores the displayed values from engineData.
                    frmMain.myMsgBox("Temp axis must be increasing", myMsgBoxType.Ok)
                    loadData()
                End If


            Case GRID_AFTER
                ' Before- and after-start percentages are stored as UInt16 with no cap here.
                newUshort = frmGlobal.PercentToEcuUnits(newValue)
                frmGlobal.engineData.startingFuelAfterArray(col) = newUshort
                Me.myGrid(index).Item(col, row).Value = frmGlobal.EcuUnitsToPercent(newUshort).ToString("F1")

            Case GRID_BEFORE
                newUshort = frmGlobal.PercentToEcuUnits(newValue)
                frmGlobal.engineData.startingFuelBeforeArray(col, row) = newUshort
                Me.myGrid(index).Item(col, row).Value = frmGlobal.EcuUnitsToPercent(newUshort).ToString("F1")

            Case GRID_PRIME
                ' The priming pulse is capped at 20000 ECU units after conversion, and the display
                ' shows the capped value.
                newUshort = frmGlobal.TimeToEcuUnits(newValue)
                If newUshort > 20000 Then
                    newUshort = 20000
                End If
                frmGlobal.engineData.startingFuelPrimingPulseArray(col) = newUshort
                Me.myGrid(index).Item(col, row).Value = frmGlobal.EcuUnitsToTime(newUshort).ToString("F1")

            Case Else
                MsgBox("unknown")
        End Select
    End Sub
    ''' <summary>
    ''' Stores the selected sensor index as the starting temperature type and sends it only if it
    ''' changed.
    ''' </summary>
    Private Sub fuelSensorComboSelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim newByte As Byte
        If Me.setupFlag = False Then
            ' The list order built in loadData makes the combo index the stored type value.
            newByte = Me.fuelSensorCombo.SelectedIndex
            If frmGlobal.engineData.startingFuelTempType <> newByte Then
                frmGlobal.engineData.startingFuelTempType = newByte
                frmEthernet.WriteStarting()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Stores the fuel starting RPM and sends it only if it changed, then reloads so the box shows
    ''' the stored value.
    ''' </summary>
    Private Sub fuelTextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim tmpText As MyTextBox
        Dim tmpValue As Single
        Dim writeFlag As Boolean = False
        Dim ind As Integer
        Dim tmpUshort As UInt16

        If Me.setupFlag = False Then
            tmpText = CType(sender, MyTextBox)
            ind = CInt(tmpText.Tag)

            tmpValue = Me.fuelText.SingleValue

            ' The Single is rounded to the nearest whole number when it goes into the UInt16.
            tmpUshort = tmpValue
            If frmGlobal.engineData.startingFuelRpm <> tmpUshort Then
                frmGlobal.engineData.startingFuelRpm = tmpUshort
                writeFlag = True
            End If

        End If

        If writeFlag Then
            frmEthernet.WriteStarting()
            loadData()
        End If

    End Sub
    ''' <summary>
    ''' Menu entry for smoothing the selection in the focused grid.
    ''' </summary>
    Private Sub menuSmooth_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuSmooth.Click
        Smooth()
    End Sub
    ''' <summary>
    ''' Replaces a run of cells in one column with a straight line between the values of its end
    ''' cells. With 10 at rowMin, 30 at rowMax and two rows apart, the step is 10 and the cells
    ''' become 10, 20, 30.
    ''' </summary>
    Private Sub SmoothCol(ByVal col As Integer, ByVal rowMin As Integer, ByVal rowMax As Integer, ByVal myGrid As simpleGrid)
        Dim rowDistance As Integer
        Dim newValue As Single
        Dim startValue As Single
        Dim incrementValue As Single
        Dim rowNumber As Integer

        rowDistance = rowMax - rowMin
        ' A single-row span has nothing to interpolate and is left alone.
        If rowDistance <> 0 Then
            startValue = myGrid.Item(col, rowMax).Value
            newValue = myGrid.Item(col, rowMin).Value
            ' The end cells are read from the grid text, so they carry the display units and
            ' rounding.
            incrementValue = (startValue - newValue) / rowDistance
            For rowNumber = rowMin To rowMax
                startValue = newValue + incrementValue * (rowNumber - rowMin)
                ' adjustArray writes to the array of gridWithFocus, not of the grid passed in, so
                ' the two must be the same grid; no check flag is passed.
                adjustArray(startValue, col, rowNumber, gridWithFocus)
            Next
        End If

    End Sub
    ''' <summary>
    ''' Like SmoothCol but across one row: with 10 at column 0 and 30 at column 4 the step is 5,
    ''' giving 10, 15, 20, 25, 30.
    ''' </summary>
    Private Sub SmoothRow(ByVal row As Integer, ByVal colMin As Integer, ByVal colMax As Integer, ByVal myGrid As simpleGrid)
        Dim colDistance As Integer
        Dim newValue As Single
        Dim startValue As Single
        Dim incrementValue As Single
        Dim colNumber As Integer

        colDistance = colMax - colMin
        If colDistance <> 0 Then
            startValue = myGrid.Item(colMax, row).Value
            newValue = myGrid.Item(colMin, row).Value
            ' The end values are read before any cell is rewritten, so the loop's writes do not
            ' change the line.
            incrementValue = (startValue - newValue) / colDistance
            For colNumber = colMin To colMax
                startValue = newValue + incrementValue * (colNumber - colMin)
                adjustArray(startValue, colNumber, row, gridWithFocus)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Smooths the selected region of the focused grid by straight-line interpolation between its
    ''' edges, then sends and reloads the starting data.
    ''' </summary>
    Public Sub Smooth()
        Dim okayToSend As Boolean = True
        Dim colNumber As Integer

        Select Case Me.gridWithFocus
            ' No grid has had focus, so nothing is smoothed or sent.
            Case GRID_NONE
                okayToSend = False
                MsgBox("No grid")
            ' The before-start table is the only two-row grid, so its selection may be a row, a
            ' column or a block.
            Case GRID_BEFORE
                FindMaxMinSelectedRegion(Me.myGrid(Me.gridWithFocus))
                ' One selected row is smoothed across; one selected column is smoothed down.
                If Me.selectedRowMax = Me.selectedRowMin Then
                    SmoothRow(Me.selectedRowMax, Me.selectedColMin, Me.selectedColMax, Me.myGrid(Me.gridWithFocus))
                ElseIf Me.selectedColMax = Me.selectedColMin Then
                    SmoothCol(Me.selectedColMax, Me.selectedRowMin, Me.selectedRowMax, Me.myGrid(Me.gridWithFocus))
                Else
                    ' For a block the top and bottom rows are smoothed first, so the column passes
                    ' that follow interpolate between already smoothed edges.
                    SmoothRow(Me.selectedRowMin, Me.selectedColMin, Me.selectedColMax, Me.myGrid(Me.gridWithFocus))
                    SmoothRow(Me.selectedRowMax, Me.selectedColMin, Me.selectedColMax, Me.myGrid(Me.gridWithFocus))
                    ' The column pass runs only when at least one row lies between the two edge
                    ' rows.
                    If Me.selectedRowMin + 1 < Me.selectedRowMax Then
                        For colNumber = Me.selectedColMin To Me.selectedColMax
                            SmoothCol(colNumber, Me.selectedRowMin, Me.selectedRowMax, Me.myGrid(Me.gridWithFocus))
                        Next
                    End If
                End If
            ' The remaining grids have one row, so only row 0 is smoothed; the one-column time
            ' grid has no span, so it is left unchanged.
            Case Else
                FindMaxMinSelectedRegion(Me.myGrid(Me.gridWithFocus))
                SmoothRow(0, Me.selectedColMin, Me.selectedColMax, Me.myGrid(Me.gridWithFocus))
        End Select
        ' Even when nothing changed, the data is sent and reloaded as long as a grid had focus.
        If okayToSend Then
            frmEthernet.WriteStarting()
            Me.loadData()
        End If

    End Sub
    ''' <summary>
    ''' Builds the auto fill frame with Max and Min boxes and a Go button; moveForm positions the
    ''' frame.
    ''' </summary>
    Private Sub setupAutoFill()
        Dim loopCounter As Integer

        Me.afFrame = New MyFrameBox()
        Me.afFrame.Text = "Auto Fill Temperature"
        Me.fuelFrame.Controls.Add(Me.afFrame)
        Me.afButton = New Button()
        Me.afFrame.Controls.Add(Me.afButton)
        Me.afButton.AutoSize = True
        Me.afButton.Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
        AddHandler Me.afButton.Click, AddressOf afbuttonClick

        For loopCounter = 0 To 1
            Me.afText(loopCounter) = New MyTextBox()
            Me.afFrame.Controls.Add(Me.afText(loopCounter))
            Me.afText(loopCounter).Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
            Me.afText(loopCounter).TextAlign = HorizontalAlignment.Center
            ' Both limits accept -1000 to 1000.
            Me.afText(loopCounter).myMaxValue = 1000
            Me.afText(loopCounter).myMinValue = -1000

            Me.afLabel(loopCounter) = New Label()
            Me.afFrame.Controls.Add(Me.afLabel(loopCounter))
            Me.afLabel(loopCounter).AutoSize = True
            Me.afLabel(loopCounter).Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)

        Next
        Me.afLabel(0).Text = "Max"
        Me.afLabel(1).Text = "Min"
        Me.afButton.Text = "Go"
        Me.afButton.Width = 40

        Me.afText(0).Width = 50
        Me.afText(1).Width = 50
        ' Default range shown in the boxes until the user changes it.
        Me.afText(0).Text = "180.0"
        Me.afText(1).Text = "40.0"

        Me.afLabel(0).Location = New Point(10, 20)
        Me.afLabel(1).Location = New Point(10, 45)
        Me.afText(0).Location = New Point(50, 20 - frmGlobal.LabelToTextBoxOffset)
        Me.afText(1).Location = New Point(50, 45 - frmGlobal.LabelToTextBoxOffset)
        Me.afButton.Location = New Point(110, 25)
    End Sub
    ''' <summary>
    ''' Spreads the temperature axis evenly from Min to Max across its eight columns and sends the
    ''' result.
    ''' </summary>
    Private Sub afbuttonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim myButton As Button
        Dim colNumber As Integer
        Dim tmpIndex As Integer
        Dim newValue As Single
        Dim maxValue As Single
        Dim minValue As Single
        Dim spacingValue As Single

        myButton = CType(sender, Button)
        tmpIndex = CInt(myButton.Tag)

        ' afText(1) is the minimum and afText(0) the maximum, matching the Min and Max labels.
        minValue = Me.afText(1).SingleValue
        maxValue = Me.afText(0).SingleValue
        ' Equal or reversed limits are refused with a message and nothing is changed.
        If minValue < maxValue Then
            ' Eight columns give seven gaps: Min 40 and Max 180 give a step of 20 and columns 40,
            ' 60, 80 up to 180.
            spacingValue = (maxValue - minValue) / (7.0!)
            For colNumber = 0 To 7
                newValue = minValue + spacingValue * colNumber
                adjustArray(newValue, colNumber, 0, GRID_TEMP)
            Next
            frmEthernet.WriteStarting()
        Else
            ' The grid is left unchanged, so no reload is needed.
            frmMain.myMsgBox("min must be less than max", myMsgBoxType.Ok)

        End If

    End Sub
    ''' <summary>
    ''' Stores the priming type as 0 for the first radio or 1 for the second and sends it only if it
    ''' changed.
    ''' </summary>
    Private Sub primeRadioCheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim tmpByte As Byte
        Dim saveFlag As Boolean = False
        ' Both buttons are read on each call; if neither is checked nothing is saved.
        If Me.primeRadio(0).Checked Then
            tmpByte = 0
            saveFlag = True
        End If
        If Me.primeRadio(1).Checked Then
            tmpByte = 1
            saveFlag = True
        End If
        ' The comparison with the stored type keeps repeated events from causing repeat writes.
        If saveFlag Then
            If frmGlobal.engineData.startingFuelPrimingType <> tmpByte Then
                frmGlobal.engineData.startingFuelPrimingType = tmpByte
                frmEthernet.WriteStarting()
                Debug.Print("write startingFuelPrimingType " & CStr(frmGlobal.engineData.startingFuelPrimingType))
            End If
        End If
    End Sub
    ''' <summary>
    ''' Asks the ECU to prime the engine now, only while the engine is below 10 RPM.
    ''' </summary>
    Private Sub primebuttonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The speed is checked again at click time, since the button's enabled state is only
        ' updated when updateDisplay runs.
        If frmGlobal.realTimeData.rpm.cal < 10.0! Then
            frmEthernet.primeEngine()
        End If

    End Sub
End Class
