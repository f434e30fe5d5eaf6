' Builds and runs the UAV setup window: it creates its controls in code, shows live engine
' readings in a two-column grid and writes edits back to the shared engineData settings.
' SetupWindow makes the form visible, which raises Load so setupForm creates the controls;
' setupFrame then fills the grid titles, loadData copies engineData into the controls, and
' moveForm lays them out. The setupFlag field is held True while controls are filled in code, so
' their change handlers ignore those events. Once it is cleared, each handler compares the new
' control value with engineData and calls WriteUav or WriteSetupBlock only on a real change. The
' public updateDisplay refreshes the value column from realTimeData and enables the edit frames
' from the stored enable setting, while window position and state live in the shared saveWindow
' entry 80.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Math

Public Class frmUav
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Divisor that turns grams into pounds in updateDisplay; for example 907.184 grams per hour
    ''' shows as 2.00 lbs/hr.
    ''' </summary>
    Private Const GRAMS_PER_LB As Double = 453.592

    ''' <summary>
    ''' Index into the shared saveWindow array, set to 80 in New, so every saved position and state
    ''' for this form lives in saveWindow(80).
    ''' </summary>
    Dim windowNumber As Integer

    ''' <summary>
    ''' True while controls are being built or filled in code. Every change handler and moveForm
    ''' return early while it is set, so filling a combo or checkbox from engineData never writes
    ''' back and never lays out half-built controls. It starts True so events raised before setup
    ''' finishes are ignored.
    ''' </summary>
    Dim setupFlag As Boolean = True

    ''' <summary>
    ''' Row indexes of the value grid, each one more than the last, giving rows 0 through 14.
    ''' setupForm sets RowCount to 15 to match, so a new row needs a new constant after
    ''' DATA_ROW_BARO and a larger RowCount.
    ''' </summary>
    Const DATA_ROW_RPM As Integer = 0
    Const DATA_ROW_TPS As Integer = DATA_ROW_RPM + 1
    Const DATA_ROW_FUEL_FLOW As Integer = DATA_ROW_TPS + 1
    Const DATA_ROW_FUEL_FLOW_GRAMS As Integer = DATA_ROW_FUEL_FLOW + 1
    Const DATA_ROW_FUEL_COMSUMPTION As Integer = DATA_ROW_FUEL_FLOW_GRAMS + 1
    Const DATA_ROW_FUEL_COMSUMPTION_GRAMS As Integer = DATA_ROW_FUEL_COMSUMPTION + 1
    Const DATA_ROW_ENGINE_HOURS As Integer = DATA_ROW_FUEL_COMSUMPTION_GRAMS + 1
    Const DATA_ROW_CYLINDER_TEMP_1 As Integer = DATA_ROW_ENGINE_HOURS + 1
    Const DATA_ROW_CYLINDER_TEMP_2 As Integer = DATA_ROW_CYLINDER_TEMP_1 + 1
    Const DATA_ROW_EXHAUST_TEMP_1 As Integer = DATA_ROW_CYLINDER_TEMP_2 + 1
    Const DATA_ROW_EXHAUST_TEMP_2 As Integer = DATA_ROW_EXHAUST_TEMP_1 + 1
    Const DATA_ROW_SUPPLY_VOLTS As Integer = DATA_ROW_EXHAUST_TEMP_2 + 1
    Const DATA_ROW_FUEL_CORRECTION As Integer = DATA_ROW_SUPPLY_VOLTS + 1
    Const DATA_ROW_MAP As Integer = DATA_ROW_FUEL_CORRECTION + 1
    Const DATA_ROW_BARO As Integer = DATA_ROW_MAP + 1

    ''' <summary>
    ''' Two columns: column 0 holds the titles written by setupFrame and column 1 the live values
    ''' written by updateDisplay.
    ''' </summary>
    Private dataGrid As simpleGrid

    Private fuelFrame As MyFrameBox
    ''' <summary>
    ''' Button 0 stands for a stored reference flag of 0, button 1 for 1.
    ''' </summary>
    Dim fuelRefRadioButton(1) As System.Windows.Forms.RadioButton
    Dim fuelLabel(4) As System.Windows.Forms.Label
    Private fuelButton As System.Windows.Forms.Button
    Private fuelCombo As MyComboBox
    ''' <summary>
    ''' Index 0 edits the injector flow rate in grams per hour and index 1 the maximum correction
    ''' factor; each box's Tag holds its index so fuelTextBoxLostFocus knows which setting to
    ''' change.
    ''' </summary>
    Dim fuelTextBox(1) As MyTextBox

    Private tempFrame As MyFrameBox
    Private tempLabel(3) As System.Windows.Forms.Label
    ''' <summary>
    ''' One combo per temperature probe, indexed by the TEMP_COMBO_ fields below; the selected index
    ''' is stored directly as that probe's channel number.
    ''' </summary>
    Private tempCombo(3) As MyComboBox

    Private engineHoursButton As System.Windows.Forms.Button

    Private enableCheckBox As System.Windows.Forms.CheckBox

    Private rateLabel As System.Windows.Forms.Label
    Private rateCombo As MyComboBox

    ''' <summary>
    ''' Positions in tempCombo and tempLabel, also kept in each combo's Tag and matched in
    ''' tempComboSelectedIndexChanged; they are plain fields, which VB Select Case accepts as case
    ''' values.
    ''' </summary>
    Dim TEMP_COMBO_CYLINDER_1 = 0
    Dim TEMP_COMBO_CYLINDER_2 = 1
    Dim TEMP_COMBO_EXHAUST_1 = 2
    Dim TEMP_COMBO_EXHAUST_2 = 3

    Public Sub New()

        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        Text = "UAV Setup"
        ' Must equal the number frmActivated writes to windowWithFocus, since both identify this
        ' window.
        windowNumber = 80
        Me.DoubleBuffered = True    'reduces flicker

    End Sub

    ''' <summary>
    ''' Marks this window as the focused one in the shared windowWithFocus using the same number as
    ''' windowNumber; deactivation sets it back to 0.
    ''' </summary>
    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        windowWithFocus = 80
    End Sub

    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
        windowWithFocus = 0
    End Sub

    ''' <summary>
    ''' Only a close started by the user marks the window as closed in saveWindow; the window state
    ''' is saved whatever the reason.
    ''' </summary>
    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing

        'this is a user initiated exit, record the fact
        If e.CloseReason = CloseReason.UserClosing Then
            saveWindow(windowNumber).open = False
        End If
        'save window state
        saveWindow(windowNumber).windowState = WindowState

        'cleanup
        If overrideDisposeFlag = True Then
            e.Cancel = True
            Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Setting Visible to True the first time raises Load, so setupForm has created every control
    ''' before setupFrame and loadData touch them. setupFrame runs with setupFlag True so filling
    ''' controls writes nothing back, and moveForm comes after the flag is cleared because it
    ''' returns at once while the flag is set.
    ''' </summary>
    Public Sub SetupWindow()
        saveWindow(windowNumber).open = True
        'set window position
        If WindowState = FormWindowState.Normal Then
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
            ' Fixed client area of 895 by 475 pixels; the saved width and height are not reapplied
            ' here.
            Me.ClientSize = New Point(895, 475)
        End If
        'make form visible
        WindowState = saveWindow(windowNumber).windowState
        Visible = True
        setupFlag = True
        setupFrame()
        setupFlag = False
        moveForm()
    End Sub

    ''' <summary>
    ''' Records position and size only in the normal state, so saved values are never those of a
    ''' minimized or maximized window; frm_ResizeEnd calls it after each resize or move.
    ''' </summary>
    Public Sub SaveFormPosition()
        If WindowState = FormWindowState.Normal Then
            saveWindow(windowNumber).top = Me.Top
            saveWindow(windowNumber).left = Me.Left
            saveWindow(windowNumber).width = Me.Width
            saveWindow(windowNumber).height = Me.Height
        End If
    End Sub

    ''' <summary>
    ''' setupFlag is held True around control creation so handlers attached there ignore events
    ''' raised while items and values are set.
    ''' </summary>
    Private Sub frm_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        setupFlag = True
        setupForm()
        setupFlag = False
    End Sub

    ''' <summary>
    ''' Column 1 shows live values only when the ECU is online and engineData.uavEnable is above
    ''' zero; otherwise every row shows "--". The edit frames and engine hours button follow the
    ''' enable setting even while offline.
    ''' </summary>
    Public Sub updateDisplay()

        Dim enableFlag As Boolean
        'check if the form is disabled
        If engineData.uavEnable > 0 Then
            enableFlag = True
        Else
            enableFlag = False
        End If

        If ecuOnline = True Then
            If enableFlag = True Then
                dataGrid(1, DATA_ROW_RPM).Value = realTimeData.rpm.cal.ToString("F0")
                dataGrid(1, DATA_ROW_TPS).Value = realTimeData.tps.cal.ToString("F1") & " %"
                dataGrid(1, DATA_ROW_SUPPLY_VOLTS).Value = realTimeData.battery.cal.ToString("F1") & " V"

                Dim counter As Long
                Try
                    ' Builds a seconds count from runningCounter bytes 4 to 7, byte 7 most
                    ' significant; for example bytes 141, 14, 0, 0 give 14 * 256 + 141 = 3725
                    ' seconds. Any exception while reading leaves -1.
                    counter = ((((engineData.runningCounter(7) * 256) + engineData.runningCounter(6)) * 256 + engineData.runningCounter(5)) * 256) + engineData.runningCounter(4)
                Catch
                    counter = -1
                End Try
                ' Splits seconds with integer division: 3725 gives 3725 \ 3600 = 1 hour, (3725 -
                ' 3600) \ 60 = 2 minutes and 3725 - 3600 - 120 = 5 seconds, shown as "01:02:05";
                ' hours above 99 print with more digits.
                Dim hours As Long = counter \ 3600
                Dim minutes As Long = (counter - (hours * 3600)) \ 60
                Dim seconds As Long = counter - (hours * 3600) - (minutes * 60)
                dataGrid(1, DATA_ROW_ENGINE_HOURS).Value = Format(hours, "00") & ":" & Format(minutes, "00") & ":" & Format(seconds, "00")

                ' Channel 0 is the "Not Defined" entry of the temperature combos, so the row shows
                ' "--"; every temperature takes its unit from the coolant reading's unit.
                If engineData.uavCylinderTemp1Channel > 0 Then
                    dataGrid(1, DATA_ROW_CYLINDER_TEMP_1).Value = realTimeData.uavCylinderTemp1.ToString("F1") & realTimeData.water.unit
                Else
                    dataGrid(1, DATA_ROW_CYLINDER_TEMP_1).Value = "--"
                End If
                If engineData.uavCylinderTemp2Channel > 0 Then
                    dataGrid(1, DATA_ROW_CYLINDER_TEMP_2).Value = realTimeData.uavCylinderTemp2.ToString("F1") & realTimeData.water.unit
                Else
                    dataGrid(1, DATA_ROW_CYLINDER_TEMP_2).Value = "--"
                End If
                If engineData.uavExhaustTemp1Channel > 0 Then
                    dataGrid(1, DATA_ROW_EXHAUST_TEMP_1).Value = realTimeData.uavExhaustTemp1.ToString("F1") & realTimeData.water.unit
                Else
                    dataGrid(1, DATA_ROW_EXHAUST_TEMP_1).Value = "--"
                End If
                If engineData.uavExhaustTemp2Channel > 0 Then
                    dataGrid(1, DATA_ROW_EXHAUST_TEMP_2).Value = realTimeData.uavExhaustTemp2.ToString("F1") & realTimeData.water.unit
                Else
                    dataGrid(1, DATA_ROW_EXHAUST_TEMP_2).Value = "--"
                End If

                ' uavFuelFlow and uavFuelConsumption are in grams; the pound rows divide by
                ' GRAMS_PER_LB and show two decimals, the gram rows show whole numbers.
                dataGrid(1, DATA_ROW_FUEL_FLOW).Value = (realTimeData.uavFuelFlow / GRAMS_PER_LB).ToString("F2")
                dataGrid(1, DATA_ROW_FUEL_COMSUMPTION).Value = (realTimeData.uavFuelConsumption / GRAMS_PER_LB).ToString("F2")
                dataGrid(1, DATA_ROW_FUEL_FLOW_GRAMS).Value = realTimeData.uavFuelFlow.ToString("F0")
                dataGrid(1, DATA_ROW_FUEL_COMSUMPTION_GRAMS).Value = realTimeData.uavFuelConsumption.ToString("F0")
                dataGrid(1, DATA_ROW_FUEL_CORRECTION).Value = realTimeData.uavFuelCorrectionFactor.ToString("F2")

                ' MAP shows only when a MAP sensor type is set; the barometer needs both a type
                ' and a channel, and both readings use the MAP unit.
                If engineData.mapSensorType > 0 Then
                    dataGrid(1, DATA_ROW_MAP).Value = realTimeData.uavMapUnits.ToString("F1") & realTimeData.map.unit
                Else
                    dataGrid(1, DATA_ROW_MAP).Value = "--"
                End If
                If engineData.barometerType > 0 And engineData.barometerChannel > 0 Then
                    dataGrid(1, DATA_ROW_BARO).Value = realTimeData.barometer.cal.ToString("F1") & realTimeData.map.unit
                Else
                    dataGrid(1, DATA_ROW_BARO).Value = "--"
                End If
            Else
                ' Uses the grid's own row count so all 15 rows are blanked.
                For ii As Integer = 0 To dataGrid.RowCount - 1
                    dataGrid(1, ii).Value = "--"
                Next
            End If
        Else
            For ii As Integer = 0 To dataGrid.RowCount - 1
                dataGrid(1, ii).Value = "--"
            Next
        End If
        ' These follow the stored setting rather than the checkbox, so the frames unlock only
        ' after EnableCheckBoxCheckChanged has written the new value into engineData and this
        ' method runs again.
        fuelFrame.Enabled = enableFlag
        tempFrame.Enabled = enableFlag
        engineHoursButton.Enabled = enableFlag

    End Sub

    ''' <summary>
    ''' Each position is taken from the Right or Bottom of a control placed earlier, so the
    ''' statements must keep this order. Returns at once during setup, when controls may not exist
    ''' or be sized yet.
    ''' </summary>
    Private Sub moveForm()
        If setupFlag = True Then Exit Sub

        enableCheckBox.Location = New Point(10, 10)
        rateLabel.Location = New Point(enableCheckBox.Right + 10, 12)
        ' Each edit control beside a label is raised by LabelToTextBoxOffset from the label's top;
        ' the same offset is used for every label and box pair below.
        rateCombo.Location = New Point(rateLabel.Right + 10, rateLabel.Top - LabelToTextBoxOffset)

        dataGrid.Location = New Point(10, enableCheckBox.Bottom + 10)

        ' The fuel frame sits 10 pixels right of the grid and takes the grid's height, 364 pixels
        ' with the sizes set in setupForm.
        fuelFrame.Location = New Point(dataGrid.Right + 10, dataGrid.Top)
        fuelFrame.Width = 250
        fuelFrame.Height = dataGrid.Height
        fuelLabel(0).Location = New Point(10, 20)
        fuelLabel(1).Location = New Point(10, fuelLabel(0).Bottom + 15)
        fuelRefRadioButton(0).Location = New Point(10, fuelLabel(1).Bottom + 15)
        fuelRefRadioButton(1).Location = New Point(10, fuelRefRadioButton(0).Bottom + 15)
        fuelLabel(2).Location = New Point(10, fuelRefRadioButton(1).Bottom + 15)
        ' Centres the reset button horizontally and puts it 5 pixels above the frame's bottom
        ' edge; AutoSize has already sized it from its text.
        fuelButton.Location = New Point((fuelFrame.Width - fuelButton.Width) / 2, fuelFrame.Height - fuelButton.Height - 5)

        Dim posX As Integer

        ' Right-aligns each edit control 10 pixels inside the frame's right edge, level with its
        ' label.
        posX = fuelFrame.Width - 10 - fuelCombo.Width
        fuelCombo.Location = New Point(posX, fuelLabel(1).Top - LabelToTextBoxOffset)

        posX = fuelFrame.Width - 10 - fuelTextBox(0).Width
        fuelTextBox(0).Location = New Point(posX, fuelLabel(0).Top - LabelToTextBoxOffset)

        posX = fuelFrame.Width - 10 - fuelTextBox(1).Width
        fuelTextBox(1).Location = New Point(posX, fuelLabel(2).Top - LabelToTextBoxOffset)

        tempFrame.Location = New Point(fuelFrame.Right + 10, dataGrid.Top)
        ' 250 + 50 + 25 gives a 325-pixel frame; the 150-pixel combos placed at x 150 end at 300,
        ' inside it.
        tempFrame.Width = fuelFrame.Width + 50 + 25
        tempFrame.Height = 200
        ' The explanatory note goes 30 pixels below the Max Correction Factor label.
        fuelLabel(3).Location = New Point(10, fuelLabel(2).Bottom + 30)
        tempLabel(0).Location = New Point(10, 20)
        tempCombo(0).Location = New Point(150, 20 - LabelToTextBoxOffset)

        ' Each later row sits 20 pixels below the previous label; UBound keeps the loop in step
        ' with the array size.
        For ii As Integer = 1 To UBound(tempLabel)
            tempLabel(ii).Location = New Point(10, tempLabel(ii - 1).Bottom + 20)
            tempCombo(ii).Location = New Point(150, tempLabel(ii).Top - LabelToTextBoxOffset)
        Next
        ' engineHoursButton belongs to the form, not the frame, so it is placed in form
        ' coordinates, centred 15 pixels under the temperature frame.
        posX = tempFrame.Left + (tempFrame.Width - engineHoursButton.Width) / 2
        engineHoursButton.Location = New Point(posX, tempFrame.Bottom + 15)

    End Sub

    ''' <summary>
    ''' Writes the fixed row titles into column 0, then loads the current settings into the edit
    ''' controls.
    ''' </summary>
    Private Sub setupFrame()
        'set heading
        dataGrid(0, DATA_ROW_RPM).Value = "RPM"
        dataGrid(0, DATA_ROW_TPS).Value = "TPS"
        dataGrid(0, DATA_ROW_FUEL_FLOW).Value = "Fuel Flow (lbs/hr)"
        dataGrid(0, DATA_ROW_FUEL_FLOW_GRAMS).Value = "Fuel Flow (grams/hr)"
        dataGrid(0, DATA_ROW_FUEL_COMSUMPTION).Value = "Fuel Consumption (lbs)"
        dataGrid(0, DATA_ROW_FUEL_COMSUMPTION_GRAMS).Value = "Fuel Consumption (grams)"
        dataGrid(0, DATA_ROW_ENGINE_HOURS).Value = "Engine Hours (HH:MM:SS)"
        dataGrid(0, DATA_ROW_CYLINDER_TEMP_1).Value = "Cylinder Temp #1"
        dataGrid(0, DATA_ROW_CYLINDER_TEMP_2).Value = "Cylinder Temp #2"
        dataGrid(0, DATA_ROW_EXHAUST_TEMP_1).Value = "Exhaust Temp #1"
        dataGrid(0, DATA_ROW_EXHAUST_TEMP_2).Value = "Exhaust Temp #2"
        dataGrid(0, DATA_ROW_SUPPLY_VOLTS).Value = "Supply Volts"
        dataGrid(0, DATA_ROW_FUEL_CORRECTION).Value = "Fuel Correction Factor"
        dataGrid(0, DATA_ROW_MAP).Value = "MAP"
        dataGrid(0, DATA_ROW_BARO).Value = "Barometer"

        loadData()

    End Sub

    ''' <summary>
    ''' setupFlag is saved, forced True and restored at the end so the change handlers ignore these
    ''' assignments; restoring rather than clearing lets this run both during setup and after a
    ''' write in fuelTextBoxLostFocus.
    ''' </summary>
    Private Sub loadData()
        Dim temp As Boolean
        temp = setupFlag
        setupFlag = True

        Dim myControl As MyTextBox
        Dim myControl2 As MyTextBox
        'check on off state
        If engineData.uavEnable > 0 Then
            enableCheckBox.Checked = True
        Else
            enableCheckBox.Checked = False
        End If

        fuelCombo.SelectedIndex = engineData.uavFuelPressureRefFlag
        ' The index comes straight from engineData.canBusRate, so that value must be a valid
        ' position in canBusRateArray.
        rateCombo.SelectedIndex = engineData.canBusRate

        ' Button 0 is checked for a stored 0 and button 1 for any other value; checking one clears
        ' the other.
        If engineData.uavFuelPressureRefFlag = False Then
            fuelRefRadioButton(0).Checked = True
        Else
            fuelRefRadioButton(1).Checked = True
        End If
        myControl = CType(fuelTextBox(0), MyTextBox)
        myControl.myValue = CSng(engineData.uavFuelFlowRate)
        myControl.Text = (myControl.myValue).ToString(myControl.myFormat)

        myControl2 = CType(fuelTextBox(1), MyTextBox)
        ' The correction factor is stored in thousandths, so a stored 1250 shows as 1.25.
        myControl2.myValue = CSng(engineData.uavFuelCorrectionMaxFactor / 1000.0)
        myControl2.Text = (myControl2.myValue).ToString(myControl2.myFormat)

        ' A stored channel beyond the last entry of uavTempArray falls back to index 0, "Not
        ' Defined"; the same check repeats for each probe.
        If engineData.uavCylinderTemp1Channel <= UBound(uavTempArray) Then
            tempCombo(TEMP_COMBO_CYLINDER_1).SelectedIndex = engineData.uavCylinderTemp1Channel
        Else
            tempCombo(TEMP_COMBO_CYLINDER_1).SelectedIndex = 0
        End If

        If engineData.uavCylinderTemp2Channel <= UBound(uavTempArray) Then
            tempCombo(TEMP_COMBO_CYLINDER_2).SelectedIndex = engineData.uavCylinderTemp2Channel
        Else
            tempCombo(TEMP_COMBO_CYLINDER_2).SelectedIndex = 0
        End If

        If engineData.uavExhaustTemp1Channel <= UBound(uavTempArray) Then
            tempCombo(TEMP_COMBO_EXHAUST_1).SelectedIndex = engineData.uavExhaustTemp1Channel
        Else
            tempCombo(TEMP_COMBO_EXHAUST_1).SelectedIndex = 0
        End If

        If engineData.uavExhaustTemp2Channel <= UBound(uavTempArray) Then
            tempCombo(TEMP_COMBO_EXHAUST_2).SelectedIndex = engineData.uavExhaustTemp2Channel
        Else
            tempCombo(TEMP_COMBO_EXHAUST_2).SelectedIndex = 0
        End If

        ' Same fallback for the fuel reset port, checked against uavFuelResetArray, whose entries
        ' fill fuelCombo.
        If engineData.uavFuelResetPort <= UBound(uavFuelResetArray) Then
            fuelCombo.SelectedIndex = engineData.uavFuelResetPort
        Else
            fuelCombo.SelectedIndex = 0
        End If

        setupFlag = temp

    End Sub

    ''' <summary>
    ''' Creates every control and attaches its handlers; positions are left to moveForm and values
    ''' to loadData.
    ''' </summary>
    Private Sub setupForm()

        'enable
        enableCheckBox = New System.Windows.Forms.CheckBox
        Controls.Add(enableCheckBox)
        With enableCheckBox
            .Text = "Enable"
        End With
        AddHandler enableCheckBox.CheckedChanged, AddressOf EnableCheckBoxCheckChanged

        'data grid
        dataGrid = New simpleGrid()
        Controls.Add(dataGrid)
        Dim nRows As Integer
        Dim ii, jj As Integer
        With dataGrid
            .RowCount = 15
            .ColumnCount = 2
            .RowHeadersVisible = False
            .ColumnHeadersVisible = False
            .Visible = True
            .ScrollBars = ScrollBars.None
            ' Disabled so the user cannot select or edit cells; the grid is display only.
            .Enabled = False

            nRows = 0
            ' Fifteen rows of 24 pixels give 360, plus 4 makes 364; the columns give (200 + 1) +
            ' (75 + 1) = 277, and the grid is sized to that so every cell shows with scrollbars
            ' off.
            For ii = 0 To .RowCount - 1
                .Rows(ii).Height = 24
                nRows += .Rows(ii).Height
            Next

            nRows += 4

            .Columns(0).Width = 200
            .Columns(1).Width = 75
            Dim nCols As Integer = 0
            For ii = 0 To .ColumnCount - 1
                nCols += .Columns(ii).Width + 1
            Next
            .ClearSelection()
            .Size = New System.Drawing.Point(nCols, nRows)
            For jj = 0 To .ColumnCount - 1
                For ii = 0 To .RowCount - 1
                    .Item(jj, ii).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .Item(jj, ii).Style.Format = "F0"
                    .Item(jj, ii).Style.BackColor = Drawing.Color.Blue
                    .Item(jj, ii).Style.ForeColor = Drawing.Color.White
                    .Item(jj, ii).Style.Font = New Font("Arial", fontSize10, FontStyle.Regular)
                    ' Selection colours equal the normal colours, so a selected cell looks like
                    ' the rest.
                    .Item(jj, ii).Style.SelectionBackColor = .Item(jj, ii).Style.BackColor
                    .Item(jj, ii).Style.SelectionForeColor = .Item(jj, ii).Style.ForeColor
                Next
            Next
        End With

        'fuel frame
        fuelFrame = New MyFrameBox()
        Controls.Add(fuelFrame)
        With fuelFrame
            .Text = "Fuel Consumption"
        End With

        For ii = 0 To UBound(fuelLabel)
            fuelLabel(ii) = New System.Windows.Forms.Label()
            fuelFrame.Controls.Add(fuelLabel(ii))
            With fuelLabel(ii)
                .Font = New Font("Arial", fontSize8, FontStyle.Regular)
                .AutoSize = True
            End With
        Next
        fuelLabel(0).Text = "Injector Flow Rate (grams/hour)"
        fuelLabel(1).Text = "Fuel Reset Method"
        fuelLabel(2).Text = "Max Correction Factor"
        ' Example of the formula: a fuel pressure of 43.5 gives sqrt(58.2 / 43.5), about 1.16,
        ' within the 1.00 to 2.00 range the Max Correction Factor box accepts.
        fuelLabel(3).Text = "Flow Rate is measured at 4000rpm" & vbCrLf _
                            & "with a 3.5ms open time." & vbCrLf & vbCrLf _
                            & "Max Factor =" & vbCrLf _
                            & "sqrt((Fuel Pressure + 14.7)/(Fuel Pressure))"

        fuelButton = New System.Windows.Forms.Button
        fuelFrame.Controls.Add(fuelButton)
        With fuelButton
            .AutoSize = True
            .Text = "Click to Reset Fuel Consumption"
        End With
        AddHandler fuelButton.Click, AddressOf fuelButtonClick

        For ii = 0 To UBound(fuelRefRadioButton)
            fuelRefRadioButton(ii) = New System.Windows.Forms.RadioButton()
            fuelFrame.Controls.Add(fuelRefRadioButton(ii))
            With fuelRefRadioButton(ii)
                .Font = New Font("Arial", fontSize8, FontStyle.Regular)
                .AutoSize = True
            End With
            ' Both buttons share this handler; a switch raises it once for the button being
            ' cleared and once for the one being checked.
            AddHandler fuelRefRadioButton(ii).CheckedChanged, AddressOf fuelRefRadioButtonCheckedChanged
        Next
        fuelRefRadioButton(0).Text = "Fuel Pressure Referenced to MAP"
        fuelRefRadioButton(1).Text = "Fuel Pressure NOT Referenced to MAP"

        fuelCombo = New MyComboBox
        fuelFrame.Controls.Add(fuelCombo)
        With fuelCombo
            .MyFormatFlag = TextFormatFlags.HorizontalCenter
            .Width = 125
            .Tag = ii
            .Items.Clear()
            ' Item order must match the stored uavFuelResetPort values, since the selected index
            ' is written directly as the port.
            For ii = 0 To UBound(uavFuelResetArray)
                .Items.Add(uavFuelResetArray(ii))
            Next
        End With
        AddHandler fuelCombo.SelectedIndexChanged, AddressOf fuelComboSelectedIndexChanged

        For ii = 0 To UBound(fuelTextBox)
            fuelTextBox(ii) = New MyTextBox
            fuelFrame.Controls.Add(fuelTextBox(ii))
            With fuelTextBox(ii)
                .Tag = ii
                .Width = 50
                .Font = New Font("Arial", fontSize8, FontStyle.Regular)
                .TextAlign = HorizontalAlignment.Center
            End With
            ' Values are committed when the box loses focus, not on each keystroke.
            AddHandler fuelTextBox(ii).LostFocus, AddressOf fuelTextBoxLostFocus
        Next
        ' Limits are 1 to 60000 grams per hour for the flow rate and 1.00 to 2.00 for the factor;
        ' both fit the unsigned 16-bit values written back, the factor as 1000 to 2000.
        With CType(fuelTextBox(0), MyTextBox)
            .myFormat = "F0"
            .myMaxValue = 60000
            .myMinValue = 1
        End With
        With CType(fuelTextBox(1), MyTextBox)
            .myFormat = "F2"
            .myMaxValue = 2.0F
            .myMinValue = 1.0F
        End With

        'temperature probe frame
        tempFrame = New MyFrameBox()
        Controls.Add(tempFrame)
        tempFrame.Text = "Temperature Setup"
        For ii = 0 To UBound(tempLabel)
            tempLabel(ii) = New System.Windows.Forms.Label()
            tempFrame.Controls.Add(tempLabel(ii))
            With tempLabel(ii)
                .Font = New Font("Arial", fontSize8, FontStyle.Regular)
                .AutoSize = True
            End With
        Next
        tempLabel(0).Text = "Cylinder Head #1 Channel"
        tempLabel(1).Text = "Cylinder Head #2 Channel"
        tempLabel(2).Text = "Exhaust #1 Channel"
        tempLabel(3).Text = "Exhaust #2 Channel"

        ' Index 0 is Not Defined, 1 to 8 the analog channels, 9 Air, 10 Coolant, 11 and 12
        ' thermistors named after analog channels 5 and 7. The index is stored as the channel
        ' number, and the names are read from engineData once, at creation.
        For ii = 0 To UBound(tempCombo)
            tempCombo(ii) = New MyComboBox
            tempFrame.Controls.Add(tempCombo(ii))
            With tempCombo(ii)
                .MyFormatFlag = TextFormatFlags.HorizontalCenter
                .Width = 150
                .Tag = ii
                .Items.Clear()
                .Items.Add("Not Defined")
                .Items.Add(engineData.analogChannelName(0).nameString & " (Analog #1)")
                .Items.Add(engineData.analogChannelName(1).nameString & " (Analog #2)")
                .Items.Add(engineData.analogChannelName(2).nameString & " (Analog #3)")
                .Items.Add(engineData.analogChannelName(3).nameString & " (Analog #4)")
                .Items.Add(engineData.analogChannelName(4).nameString & " (Analog #5)")
                .Items.Add(engineData.analogChannelName(5).nameString & " (Analog #6)")
                .Items.Add(engineData.analogChannelName(6).nameString & " (Analog #7)")
                .Items.Add(engineData.analogChannelName(7).nameString & " (Analog #8)")
                .Items.Add("Air")
                .Items.Add("Coolant")
                .Items.Add(engineData.analogChannelName(4).nameString & " (Thermistor #1)")
                .Items.Add(engineData.analogChannelName(6).nameString & " (Thermistor #2)")
            End With
            AddHandler tempCombo(ii).SelectedIndexChanged, AddressOf tempComboSelectedIndexChanged
        Next

        'reset Engine Hours
        engineHoursButton = New System.Windows.Forms.Button
        Controls.Add(engineHoursButton)
        With engineHoursButton
            .AutoSize = True
            .Text = "Click to Reset Engine Hours"
        End With
        AddHandler engineHoursButton.Click, AddressOf engineHoursButtonClick

        rateLabel = New System.Windows.Forms.Label
        Controls.Add(rateLabel)
        With rateLabel
            .AutoSize = True
            .Text = "Can Bus Speed"
            .Font = New Font("Arial", fontSize8, FontStyle.Regular)
        End With

        rateCombo = New MyComboBox
        Controls.Add(rateCombo)
        With rateCombo
            .Font = New Font("Arial", fontSize8, FontStyle.Regular)
            .MyFormatFlag = TextFormatFlags.HorizontalCenter
            For ii = 0 To UBound(canBusRateArray)
                .Items.Add(canBusRateArray(ii))
            Next
        End With
        AddHandler rateCombo.SelectedIndexChanged, AddressOf rateComboSelectedIndexChanged
        ' The CAN bus rate controls are created, wired and positioned by moveForm but kept hidden.
        rateCombo.Visible = False
        rateLabel.Visible = False

    End Sub

    ''' <summary>
    ''' Nothing on the form changes here; the engine hours row is redrawn by updateDisplay from
    ''' engineData.runningCounter.
    ''' </summary>
    Private Sub engineHoursButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        ResetEventCounters(4)
    End Sub

    ''' <summary>
    ''' Follows the engine hours reset with a different ResetEventCounters argument; the fuel rows
    ''' refresh from realTimeData in updateDisplay.
    ''' </summary>
    Private Sub fuelButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        ResetEventCounters(10)
    End Sub

    ''' <summary>
    ''' Re-lays out after each resize once setup is finished; the saved position is written only
    ''' when resizing ends.
    ''' </summary>
    Private Sub frm_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        If setupFlag = True Then Return
        moveForm()
    End Sub

    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ResizeEnd
        SaveFormPosition()
    End Sub

    ''' <summary>
    ''' Converts the edited number to the unsigned 16-bit form kept in engineData and writes only on
    ''' a change. CUShort rounds to the nearest whole number, so a flow of 250.6 is stored as 251
    ''' and a factor of 1.256 as 1256.
    ''' </summary>
    Private Sub fuelTextBoxLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim myNumberBox As MyTextBox
        Dim index As Integer
        Dim writeFlag As Boolean = False
        Dim myValue As Single
        Dim newValue As UInt16

        If setupFlag = False Then
            myNumberBox = CType(sender, MyTextBox)
            index = myNumberBox.Tag
            myValue = Convert.ToSingle(fuelTextBox(index).SingleValue)
            Select Case index
                Case 0
                    newValue = CUShort(myValue)
                    If engineData.uavFuelFlowRate <> newValue Then
                        engineData.uavFuelFlowRate = newValue
                        writeFlag = True
                    End If
                Case 1
                    newValue = CUShort(myValue * 1000)
                    If engineData.uavFuelCorrectionMaxFactor <> newValue Then
                        engineData.uavFuelCorrectionMaxFactor = newValue
                        writeFlag = True
                    End If
                Case Else
                    MsgBox("unknown")
            End Select
        End If

        ' After a write, loadData redisplays both boxes from the stored, rounded values.
        If writeFlag = True Then
            WriteUav()
            loadData()
        End If

    End Sub

    ''' <summary>
    ''' Each call derives the value from button 0 alone, so the second call of a switch finds
    ''' engineData already updated and writes nothing, giving one WriteUav per change.
    ''' </summary>
    Private Sub fuelRefRadioButtonCheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim writeFlag As Boolean = False
        Dim newValue As Byte

        If setupFlag = False Then
            If fuelRefRadioButton(0).Checked = True Then
                newValue = 0
            Else
                newValue = 1
            End If
            If newValue <> engineData.uavFuelPressureRefFlag Then
                engineData.uavFuelPressureRefFlag = newValue
                writeFlag = True
            End If
        End If

        If writeFlag = True Then
            WriteUav()
        End If

    End Sub

    ''' <summary>
    ''' The combo index is written directly as the reset port number.
    ''' </summary>
    Private Sub fuelComboSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim writeFlag As Boolean = False
        Dim newValue As Byte

        If setupFlag = False Then
            newValue = CByte(fuelCombo.SelectedIndex)
            If newValue <> engineData.uavFuelResetPort Then
                engineData.uavFuelResetPort = newValue
                writeFlag = True
            End If
        End If

        If writeFlag = True Then
            WriteUav()
        End If

    End Sub

    ''' <summary>
    ''' The combo's Tag gives its position in tempCombo, which selects the channel setting to
    ''' compare and write; each changed probe triggers its own WriteUav.
    ''' </summary>
    Private Sub tempComboSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim newValue As Byte
        Dim index As Object = CType(sender, MyComboBox).Tag

        If setupFlag = False Then
            newValue = CByte(tempCombo(index).SelectedIndex)
            Select Case index
                Case TEMP_COMBO_CYLINDER_1
                    If newValue <> engineData.uavCylinderTemp1Channel Then
                        engineData.uavCylinderTemp1Channel = newValue
                        WriteUav()
                    End If
                Case TEMP_COMBO_CYLINDER_2
                    If newValue <> engineData.uavCylinderTemp2Channel Then
                        engineData.uavCylinderTemp2Channel = newValue
                        WriteUav()
                    End If
                Case TEMP_COMBO_EXHAUST_1
                    If newValue <> engineData.uavExhaustTemp1Channel Then
                        engineData.uavExhaustTemp1Channel = newValue
                        WriteUav()
                    End If
                Case TEMP_COMBO_EXHAUST_2
                    If newValue <> engineData.uavExhaustTemp2Channel Then
                        engineData.uavExhaustTemp2Channel = newValue
                        WriteUav()
                    End If
            End Select
        End If

    End Sub

    ''' <summary>
    ''' Writes the enable flag as 1 or 0; updateDisplay reads it to unlock the edit frames on its
    ''' next call.
    ''' </summary>
    Private Sub EnableCheckBoxCheckChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Dim newValue As Byte

        If setupFlag = True Then Return

        If enableCheckBox.Checked = True Then
            newValue = 1
        Else
            newValue = 0
        End If
        If newValue <> engineData.uavEnable Then
            engineData.uavEnable = newValue
            WriteUav()
        End If
    End Sub

    ''' <summary>
    ''' Unlike the other settings, the CAN bus rate is saved with WriteSetupBlock rather than
    ''' WriteUav.
    ''' </summary>
    Private Sub rateComboSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If setupFlag = True Then Exit Sub
        If engineData.canBusRate <> rateCombo.SelectedIndex Then
            engineData.canBusRate = rateCombo.SelectedIndex
            WriteSetupBlock()
            Exit Sub
        End If
    End Sub

End Class
