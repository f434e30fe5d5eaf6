' Holds the idle-speed control settings page: loadData copies every idle value from
' frmGlobal.engineData into combo boxes, numeric text boxes, single-row and two-dimensional grids
' and the live-data row titles, converting ECU units for display on the way. Early in loadData,
' iacPositonIsStepsFlag is set from the output type, and every later position value depends on it:
' raw steps for the stepper and STAR types, half-percent units otherwise. UpdateEnable recolours
' and enables controls from the compensation enables, the manual mode and the bump flag.
' EnableCheckedChanged writes the enable back and calls frmEthernet.WriteIdle. The grid focus and
' tab handlers use each grid's numeric Tag and the shared gridWithFocus field so that only one
' grid keeps a visible selection.
Partial Public Class frmIac
    Inherits System.Windows.Forms.Form

#Region "Variables"
    ' Flag to avoid loops when changing parameters
#End Region
#Region "Constants"
    ' Grid Tags (see updateSelectedGrid).
    Private Enum gridNames
        ''' <summary>
        ''' These numbers are the grids' Tag values, and updateSelectedGrid compares against them as
        ''' literal numbers (1 to 11), so renumbering a member here also means changing the matching
        ''' literal there.
        ''' </summary>
        Idle_Park = 1
        Idle_Load = 2
        Idle_Temp = 3
        Idle_Target_Rpm = 4
        Idle_Start_Position = 5
        Ign_Target_Error = 6
        Ign_Comp = 7
        Fuel_Position = 8
        Fuel_Comp = 9
        Auto_Min_Position = 10
        Auto_Max_Position = 11
    End Enum
    ' The same Tags, as cursorDotX indexes. Iac_FuelPosition is fuelCompGrid's Tag and must stay
    ' Iac_IgnCompensation + 2.
    Private Enum GridTagEnum
        ''' <summary>
        ''' Only seven of the eleven grid Tags have a name here, and each member takes its value
        ''' directly from gridNames, so the two enums cannot drift apart.
        ''' </summary>
        Iac_IacParkPosition = gridNames.Idle_Park
        Iac_TargetRpm = gridNames.Idle_Target_Rpm
        Iac_PreCrankPosition = gridNames.Idle_Start_Position
        Iac_IgnCompensation = gridNames.Ign_Comp
        ''' <summary>
        ''' With Iac_IgnCompensation equal to 7, this member is 9, which keeps the required offset
        ''' of two.
        ''' </summary>
        Iac_FuelPosition = gridNames.Fuel_Comp
        Iac_MinPosition = gridNames.Auto_Min_Position
        Iac_MaxPosition = gridNames.Auto_Max_Position
    End Enum
#End Region
#Region "Stepper controls"
#End Region
#Region "Bump Control"
#End Region

    '===================================================================

#Region "Load Data"
    '********************************************************************************************
    'Name: loadData
    'Abstract: Load the data from the ECU to the form
    '   
    '********************************************************************************************
    Public Sub loadData()
        ' Each control is filled straight from frmGlobal.engineData. Numeric boxes receive a
        ' value, limits and a format, grids receive converted cell text, and the enable, colour
        ' and info helpers run last so they see the loaded values.
        Dim i As Integer
        Dim k As Integer
        Dim tempString As String
        Dim loadType As Byte

        'Load basic setup screen
        If (frmGlobal.engineData.iacEnable > 0) Then
            ' Any nonzero iacEnable counts as enabled, and only zero unchecks the box.
            enableCheck.Checked = True
        Else
            enableCheck.Checked = False
        End If

        'Is the IAC position actual steps or percent of full command range?
        If (frmGlobal.engineData.iacType = frmGlobal.IAC_TYPE_STEPPER Or _
            frmGlobal.engineData.iacType = frmGlobal.IAC_TYPE_STAR) Then
            ' Every position shown later in this method reads this flag, so it must be set before
            ' any of them. True means raw step counts from 0 to 255, and False means half-percent
            ' units that are shown divided by two.
            iacPositonIsStepsFlag = True
        Else
            iacPositonIsStepsFlag = False
        End If

        ' The stored numbers are used directly as list indexes, so each must fall within the
        ' combo's item count, or WinForms raises ArgumentOutOfRangeException.
        sensorCombo(0).SelectedIndex = frmGlobal.engineData.iacRpmFilterType
        sensorCombo(1).SelectedIndex = frmGlobal.engineData.iacLoadType

        ' The temperature source list is rebuilt before its SelectedIndex is set further down, so
        ' the stored iacTempType always indexes the fresh list and never a stale one.
        sensorCombo(2).Items.Clear()
        For i = 0 To UBound(frmGlobal.iacTempTypeArray)
            If (i >= frmGlobal.IAC_TEMP_TYPE_USER_1) Then
                ' Entries at or above IAC_TEMP_TYPE_USER_1 take their text from the analog channel
                ' names, offset to start at zero; for example, index IAC_TEMP_TYPE_USER_1 + 1
                ' shows analogChannelName(1).
                sensorCombo(2).Items.Add(frmGlobal.engineData.analogChannelName(i - frmGlobal.IAC_TEMP_TYPE_USER_1).nameString)
            Else
                sensorCombo(2).Items.Add(frmGlobal.iacTempTypeArray(i))
            End If
        Next

        sensorCombo(2).SelectedIndex = frmGlobal.engineData.iacTempType
        sensorCombo(3).SelectedIndex = frmGlobal.engineData.iacPowerLevelType
        sensorCombo(4).SelectedIndex = frmGlobal.engineData.iacStepRateType
        sensorCombo(5).SelectedIndex = frmGlobal.engineData.iacRangeExtender

        ' The power-level and step-rate selectors and the stepper frame only apply to step-based
        ' outputs, so they are hidden in percent mode.
        sensorCombo(3).Visible = iacPositonIsStepsFlag
        sensorCombo(4).Visible = iacPositonIsStepsFlag
        sensorLabel(3).Visible = iacPositonIsStepsFlag
        sensorLabel(4).Visible = iacPositonIsStepsFlag
        stepperFrame.Visible = iacPositonIsStepsFlag

        modeCombo.SelectedIndex = frmGlobal.engineData.iacMode
        outputCombo.SelectedIndex = frmGlobal.engineData.iacType

        ' Any nonzero polarity selects the second direction entry.
        If (frmGlobal.engineData.iacPolarity = 0) Then
            directionCombo.SelectedIndex = 0
        Else
            directionCombo.SelectedIndex = 1
        End If

        ' In steps mode the raw value is shown. In percent mode a stored 150 is halved and
        ' displayed as "Manual Position 75.0".
        If (iacPositonIsStepsFlag = True) Then
            manualLabel.Text = "Manual Position " + frmGlobal.engineData.iacDesiredPositionManual.ToString("F0")
        Else
            manualLabel.Text = "Manual Position " + (frmGlobal.engineData.iacDesiredPositionManual / 2).ToString("F1")
        End If

        'PID gains
        With myText(0)
            ' myValue keeps the raw engineData number, myMinValue and myMaxValue set the allowed
            ' range, and Text is what the user sees, produced from myValue with myFormat.
            .myValue = frmGlobal.engineData.iacGainP
            .myMinValue = 0
            .myMaxValue = 100
            .myFormat = "F0"
            .Text = .myValue.ToString(.myFormat)
        End With
        With myText(1)
            .myValue = frmGlobal.engineData.iacGainI
            .myMinValue = -10
            .myMaxValue = 10
            .myFormat = "F0"
            .Text = .myValue.ToString(.myFormat)
        End With
        With myText(2)
            .myValue = frmGlobal.engineData.iacGainD
            .myMinValue = -10
            .myMaxValue = 10
            .myFormat = "F0"
            .Text = .myValue.ToString(.myFormat)
        End With
        'hide D gain until it is implemented
        myText(2).Visible = False

        With myText(3)
            .myValue = frmGlobal.engineData.iacRpmDeadBand
            .myMinValue = 0
            .myMaxValue = 1000
            .myFormat = "F0"
            .Text = .myValue.ToString(.myFormat)
        End With

        With myText(4)
            .myValue = frmGlobal.engineData.iacMaxLoad
            .myMinValue = 0
            .myMaxValue = 200
            .myFormat = "F1"
            ' The maximum load is shown in the unit of the selected load source. Any other load
            ' type leaves the box empty, while myValue still holds the raw number.
            loadType = frmGlobal.engineData.iacLoadType
            If (loadType = frmGlobal.IAC_LOAD_TYPE_TPS) Then
                .Text = frmGlobal.EcuUnitsToPercent(CShort(.myValue)).ToString(.myFormat)
            ElseIf (loadType = frmGlobal.IAC_LOAD_TYPE_MAP) Then
                .Text = frmGlobal.EcuUnitsToPressure(CShort(.myValue)).ToString(.myFormat)
            ElseIf (loadType = frmGlobal.IAC_LOAD_TYPE_MAF) Then
                .Text = frmGlobal.EcuUnitsToGramsPerRev(CShort(.myValue)).ToString(.myFormat)
            Else
                .Text = ""
            End If
        End With
        With myText(5)
            .myValue = frmGlobal.engineData.iacMaxRpm
            .myMinValue = 0
            .myMaxValue = 30000
            .myFormat = "F0"
            .Text = .myValue.ToString(.myFormat)
        End With
        With myText(6)
            .myValue = frmGlobal.engineData.iacRpmStart
            .myMinValue = 0
            .myMaxValue = 30000
            .myFormat = "F0"
            .Text = .myValue.ToString(.myFormat)
        End With
        With myText(7)
            If (iacPositonIsStepsFlag = True) Then
                .myValue = frmGlobal.engineData.iacMinPosition
                .myMinValue = 0
                .myMaxValue = 255
                .myFormat = "F0"
                .Text = .myValue.ToString(.myFormat)
            Else
                .myValue = frmGlobal.engineData.iacMinPosition
                .myMinValue = 0
                .myMaxValue = 100
                .myFormat = "F1"
                ' In percent mode the raw half-percent value stays in myValue and only the text is
                ' halved; a stored 60 shows as "30.0" against the 0 to 100 limits.
                .Text = (.myValue / 2).ToString(.myFormat)
            End If
        End With
        With myText(8)
            If (iacPositonIsStepsFlag = True) Then
                .myValue = frmGlobal.engineData.iacMaxPosition
                .myMinValue = 0
                .myMaxValue = 255
                .myFormat = "F0"
                .Text = .myValue.ToString(.myFormat)
            Else
                .myValue = frmGlobal.engineData.iacMaxPosition
                .myMinValue = 0
                .myMaxValue = 100
                .myFormat = "F1"
                .Text = (.myValue / 2).ToString(.myFormat)
            End If
        End With
        With myText(9)
            .myValue = frmGlobal.engineData.iacStartTime
            .myMinValue = 0
            .myMaxValue = 10
            .myFormat = "F2"
            ' The time boxes keep the raw ECU count in myValue, and the text is converted with
            ' EcuUnitsToTime. CUShort raises an OverflowException for values below 0 or above
            ' 65535.
            .Text = frmGlobal.EcuUnitsToTime(CUShort(.myValue)).ToString(.myFormat)
        End With
        With myText(10)
            .myValue = frmGlobal.engineData.iacControlTime
            .myMinValue = 0.01
            .myMaxValue = 1
            .myFormat = "F2"
            .Text = frmGlobal.EcuUnitsToTime(CUShort(.myValue)).ToString(.myFormat)
        End With
        With myText(11)
            .myValue = frmGlobal.engineData.iacUpdateRateStart
            .myMinValue = 0.01
            .myMaxValue = 10
            .myFormat = "F2"
            .Text = frmGlobal.EcuUnitsToTime(CUShort(.myValue)).ToString(.myFormat)
        End With
        ' These three boxes are indexed by the DATA_ROW_ constants. DATA_ROW_IGNITION_COMP also
        ' names a dataGrid row below, so changing that constant moves both the text box used and
        ' the row label.
        With myText(DATA_ROW_FUEL_COMP)
            .myValue = frmGlobal.engineData.iacUpdateRatePark
            .myMinValue = 0.01
            .myMaxValue = 10
            .myFormat = "F2"
            .Text = frmGlobal.EcuUnitsToTime(CUShort(.myValue)).ToString(.myFormat)
        End With
        With myText(DATA_ROW_FUEL_BUMP_COMP)
            .myValue = frmGlobal.engineData.iacUpdateRateIncrease
            .myMinValue = 0.01
            .myMaxValue = 10
            .myFormat = "F2"
            .Text = frmGlobal.EcuUnitsToTime(CUShort(.myValue)).ToString(.myFormat)
        End With
        With myText(DATA_ROW_IGNITION_COMP)
            .myValue = frmGlobal.engineData.iacUpdateRateDecrease
            .myMinValue = 0.01
            .myMaxValue = 10
            .myFormat = "F2"
            .Text = frmGlobal.EcuUnitsToTime(CUShort(.myValue)).ToString(.myFormat)
        End With
        With manualTrackBar
            If (iacPositonIsStepsFlag = True) Then
                .Minimum = 0
                .Maximum = 255
                ' In steps mode the bar spans the full 0 to 255 step range, and the stored value
                ' is used without clamping.
                .Value = frmGlobal.engineData.iacDesiredPositionManual

            Else
                .Minimum = 0
                .Maximum = 200
                ' The percent bar runs from 0 to 200 half-percent units; a stored 230 is clamped
                ' to 200, which keeps the assignment within Maximum.
                .Value = Math.Min(frmGlobal.engineData.iacDesiredPositionManual, .Maximum)
            End If
        End With
        'If the IAC output type is a stepper, the max position is 255 
        If (frmGlobal.engineData.iacType = frmGlobal.IAC_TYPE_STEPPER Or _
           frmGlobal.engineData.iacType = frmGlobal.IAC_TYPE_STAR) Then
            tempString = " (steps)"
        Else
            tempString = " (%)"
        End If

        'The IAC position is given in either steps (stepper motor) or as a percent of full range
        For k = 0 To (parkGrid.ColumnCount - 1)
            For i = 0 To (parkGrid.RowCount - 1)
                ' The park array is indexed (row, column) while Item takes (column, row), so cell
                ' (k, i) shows iacParkArray(i, k) and the grid shape must match the array
                ' dimensions.
                parkGrid.Item(k, i).Value = frmGlobal.EcuUnitsToIacPosition(frmGlobal.engineData.iacParkArray(i, k))
            Next
        Next

        'Load the maximum load limit grid.
        For k = 0 To (loadGrid.RowCount - 1)
            ' Each row of the single-column load grid is formatted in the unit of the active load
            ' type: TPS and MAP to one decimal, MAF to two. Any other type leaves the cells
            ' unchanged.
            loadType = frmGlobal.engineData.iacLoadType
            If (loadType = frmGlobal.IAC_LOAD_TYPE_TPS) Then
                loadGrid(0, k).Value = frmGlobal.EcuUnitsToPercent(frmGlobal.engineData.iacLoadArray(k)).ToString("F1")
            ElseIf (loadType = frmGlobal.IAC_LOAD_TYPE_MAP) Then
                loadGrid(0, k).Value = frmGlobal.EcuUnitsToPressure(frmGlobal.engineData.iacLoadArray(k)).ToString("F1")
            ElseIf (loadType = frmGlobal.IAC_LOAD_TYPE_MAF) Then
                loadGrid(0, k).Value = frmGlobal.EcuUnitsToGramsPerRev(frmGlobal.engineData.iacLoadArray(k)).ToString("F2")
            End If
        Next

        'Load the temperature grid
        For k = 0 To (tempGrid.ColumnCount - 1)
            ' This grid and the ones after it are single-row tables with one column per
            ' breakpoint, so each array must have at least as many entries as the grid has
            ' columns.
            tempGrid(k, 0).Value = frmGlobal.EcuUnitsToTemperature(frmGlobal.engineData.iacTempArray(k)).ToString("F0")
        Next

        'Load the target RPM grid
        For k = 0 To (targetRpmgrid.ColumnCount - 1)
            targetRpmgrid(k, 0).Value = frmGlobal.engineData.iacTargetRpmArray(k).ToString("F0")
        Next

        'Load the start position grid
        For k = 0 To (startPositionGrid.ColumnCount - 1)
            startPositionGrid(k, 0).Value = frmGlobal.EcuUnitsToIacPosition(frmGlobal.engineData.iacStartPositionArray(k))
        Next

        'Load min position grid
        For k = 0 To (minPositionGrid.ColumnCount - 1)
            minPositionGrid(k, 0).Value = frmGlobal.EcuUnitsToIacPosition(frmGlobal.engineData.iacMinPositionArray(k))
        Next

        'Load max position grid
        For k = 0 To (maxPositionGrid.ColumnCount - 1)
            maxPositionGrid(k, 0).Value = frmGlobal.EcuUnitsToIacPosition(frmGlobal.engineData.iacMaxPositionArray(k))
        Next

        'Load the ignition RPM scalar grid
        For k = 0 To (ignCompGrid.ColumnCount - 1)
            ignCompGrid(k, 0).Value = frmGlobal.EcuUnitsToAngle(frmGlobal.engineData.iacIgnCompArray(k)).ToString("F1")
        Next

        'Load the ignition RPM target grid
        For k = 0 To (ignTargetGrid.ColumnCount - 1)
            ignTargetGrid(k, 0).Value = frmGlobal.engineData.iacIgnTargetErrorArray(k).ToString("F0")
        Next

        'Load the fuel position comp grid
        For k = 0 To (fuelPositionGrid.ColumnCount - 1)
            ' CByte raises an OverflowException if a stored fuel position falls outside 0 to 255.
            fuelPositionGrid(k, 0).Value = frmGlobal.EcuUnitsToIacPosition(CByte(frmGlobal.engineData.iacFuelPositionArray(k)))
        Next

        'Load the fuel target grid
        For k = 0 To (fuelCompGrid.ColumnCount - 1)
            fuelCompGrid(k, 0).Value = frmGlobal.EcuUnitsToPercent(frmGlobal.engineData.iacFuelCompArray(k)).ToString("F1")
        Next

        ' Column 0 of dataGrid holds the row titles for the live values. The load row title
        ' follows the load type and is left unchanged for an unknown type.
        dataGrid.Item(0, 6).Value = "Temperature"
        loadType = frmGlobal.engineData.iacLoadType
        If (loadType = frmGlobal.IAC_LOAD_TYPE_TPS) Then
            dataGrid.Item(0, 7).Value = "TPS"
        ElseIf (loadType = frmGlobal.IAC_LOAD_TYPE_MAP) Then
            dataGrid.Item(0, 7).Value = "MAP"
        ElseIf (loadType = frmGlobal.IAC_LOAD_TYPE_MAF) Then
            dataGrid.Item(0, 7).Value = "MAF Load"
        End If
        dataGrid.Item(0, 1).Value = "RPM"
        dataGrid.Item(0, 2).Value = "Target Idle RPM"
        dataGrid.Item(0, 3).Value = "delta RPM"
        dataGrid.Item(0, 4).Value = "Position"
        dataGrid.Item(0, 5).Value = "Desired Position"
        dataGrid.Item(0, 0).Value = "State"
        dataGrid.Item(0, DATA_ROW_IGNITION_COMP).Value = "Ignition Comp"
        updateLables()

        If (frmGlobal.engineData.iacIgnCompEnable > 0) Then
            ignCompEnable.Checked = True
        Else
            ignCompEnable.Checked = False
        End If
        If (frmGlobal.engineData.iacFuelCompEnable > 0) Then
            fuelCompEnable.Checked = True
        Else
            fuelCompEnable.Checked = False
        End If
        If (frmGlobal.engineData.iacFuelCompRangeEnable > 0) Then
            fuelCompRangeEnable.Checked = True
        Else
            fuelCompRangeEnable.Checked = False
        End If

        'adaptive
        dataGrid.Item(0, DATA_ROW_ADAPTIVE).Value = "Adaptive Offset"
        If (frmGlobal.engineData.iacAdaptiveEnable > 0) Then
            adaptiveEnable.Checked = True
        Else
            adaptiveEnable.Checked = False
        End If
        If (frmGlobal.engineData.iacAdaptiveLockout > 0) Then
            adaptiveLockout.Checked = True
        Else
            adaptiveLockout.Checked = False
        End If
        With adaptiveTextBox(0)
            ' Unlike myText, these boxes keep the converted display value in myValue rather than
            ' the raw ECU number.
            .myValue = frmGlobal.EcuUnitsToIacPosition(CByte(frmGlobal.engineData.iacAdaptivePosition))
            .myMinValue = 0
            .myMaxValue = 300
            .myFormat = "F1"
            .Text = Format(.myValue.ToString(.myFormat), "")
        End With
        With adaptiveTextBox(1)
            .myValue = frmGlobal.EcuUnitsToTemperature(frmGlobal.engineData.iacAdaptiveMinTemp)
            .myMinValue = 0
            .myMaxValue = 3200
            .myFormat = "F0"
            .Text = Format(.myValue.ToString(.myFormat), "")
        End With
        With adaptiveTextBox(2)
            .myValue = frmGlobal.EcuUnitsToTemperature(frmGlobal.engineData.iacAdaptiveMaxTemp)
            .myMinValue = 0
            .myMaxValue = 3200
            .myFormat = "F0"
            .Text = Format(.myValue.ToString(.myFormat), "")
        End With
        With adaptiveTextBox(3)
            .myValue = frmGlobal.EcuUnitsToTime(frmGlobal.engineData.iacAdaptiveTime)
            .myMinValue = 0
            .myMaxValue = 60
            .myFormat = "F1"
            .Text = Format(.myValue.ToString(.myFormat), "")
        End With
        With adaptiveTextBox(4)
            .myValue = frmGlobal.EcuUnitsToTime(frmGlobal.engineData.iacAdaptiveMaxTime)
            .myMinValue = 0
            .myMaxValue = 600
            .myFormat = "F1"
            .Text = Format(.myValue.ToString(.myFormat), "")
        End With

        'Bump Fuel to Idle Air when changing operating mode
        If (frmGlobal.engineData.iacBumpEnable > 0) Then
            ' Only bump checks 0, 1, 2 and 4 are set from engineData here.
            bumpCheck(0).Checked = True
        Else
            bumpCheck(0).Checked = False
        End If
        If (frmGlobal.engineData.iacBumpInputInvertFlag > 0) Then
            bumpCheck(1).Checked = True
        Else
            bumpCheck(1).Checked = False
        End If
        If (frmGlobal.engineData.iacBumpOutputOnWithInputFlag > 0) Then
            bumpCheck(2).Checked = True
        Else
            bumpCheck(2).Checked = False
        End If
        If (frmGlobal.engineData.iacBumpOutputInvertFlag > 0) Then
            bumpCheck(4).Checked = True
        Else
            bumpCheck(4).Checked = False
        End If
        bumpCombo(0).SelectedIndex = frmGlobal.engineData.iacBumpInputChannel
        bumpCombo(1).SelectedIndex = frmGlobal.engineData.iacBumpOutputChannel

        With bumpText(0)
            .myMinValue = 0
            .myMaxValue = 60
            .myFormat = "F2"
            ' The bump boxes get limits, format and text only; their myValue is not assigned in
            ' this method.
            .Text = frmGlobal.EcuUnitsToTime(frmGlobal.engineData.iacBumpOutputDuration).ToString(.myFormat)
        End With
        With bumpText(1)
            .myMinValue = 50
            .myMaxValue = 300
            .myFormat = "F1"
            .Text = frmGlobal.EcuUnitsToPercent(frmGlobal.engineData.iacBumpPercentFuel).ToString(.myFormat)
        End With
        With bumpText(2)
            If (iacPositonIsStepsFlag = True) Then
                .myMinValue = 0
                .myMaxValue = 255
                .myFormat = "F0"
            Else
                .myMinValue = 0
                .myMaxValue = 100
                .myFormat = "F1"
            End If
            .Text = frmGlobal.EcuUnitsToIacPosition(frmGlobal.engineData.iacBumpPosition)
        End With

        ' These run after every control has its value, so the colouring and enabling are based on
        ' the freshly loaded settings.
        UpdateEnable()
        updateInfoText()
        configureSetPointColor()
        setupDisable()
    End Sub
#End Region
#Region "Resize"
    '********************************************************************************************
    'Name: frmIac_Resize
    'Abstract: Redraw the page
    '********************************************************************************************
    Private Sub frmIac_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize

        ' Layout is recomputed on every Resize event, including each step of a drag.
        moveForm()
    End Sub
    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        ' The position is saved once, when the user finishes resizing or moving, instead of on
        ' every intermediate Resize.
        SaveFormPosition()
        Me.Refresh()
    End Sub
#End Region
#Region "Setup form"
    '********************************************************************************************
    'Name: setupFrame
    'Abstract: setup the frame
    '********************************************************************************************
    Private Sub SetupFrame()

        ' All controls are filled from engineData first, and then the enable state is applied to
        ' them.
        loadData()
        UpdateEnable()
    End Sub
#End Region
#Region "Disable"
    '********************************************************************************************
    'Name: EnableCheckedChanged
    'Abstract: set frame enable
    'Returns: Nothing
    '********************************************************************************************
    Private Sub EnableCheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ' While setupFlag is True, the handler returns before touching engineData, so setting
        ' Checked from code during setup does not write the value back or send it.
        If (setupFlag = True) Then
            Exit Sub
        End If

        If (enableCheck.Checked = True) Then
            frmGlobal.engineData.iacEnable = 1
        Else
            frmGlobal.engineData.iacEnable = 0
        End If

        UpdateEnable()
        ' The engineData flag is updated first, so UpdateEnable, the write to the ECU and the
        ' set-point colouring all act on the new value.
        frmEthernet.WriteIdle(False)
        configureSetPointColor()

    End Sub
#End Region
#Region "Update Enable"
    '********************************************************************************************
    'Name: UpdateEnable
    'Abstract: Setup text boxes
    'Parameters:

    'Returns: Nothing
    '********************************************************************************************
    Public Sub UpdateEnable()
        Dim gridColor As Color
        Dim axisColor As Color
        Dim formEnable As Boolean
        Dim col As Integer
        Dim row As Integer

        ' Ignition compensation disabled greys both ignition grids and disables them; enabled
        ' restores the form's own grid and axis colours.
        If (frmGlobal.engineData.iacIgnCompEnable > 0) Then
            gridColor = myGridColor
            axisColor = myAxisColor
            formEnable = True
        Else
            gridColor = frmGlobal.DISABLE_COLOR
            axisColor = frmGlobal.DISABLE_COLOR
            formEnable = False
        End If
        ' Both grids are looped with ignCompGrid's column count, so ignTargetGrid must have at
        ' least as many columns.
        For row = 0 To (ignCompGrid.ColumnCount - 1)
            ignCompGrid(row, 0).Style.BackColor = gridColor
            ignTargetGrid(row, 0).Style.BackColor = axisColor
        Next row
        ignCompGrid.Enabled = formEnable
        ignTargetGrid.Enabled = formEnable

        ' The manual position controls are usable only in manual mode.
        If (frmGlobal.engineData.iacMode = frmGlobal.IAC_MODE_MANUAL) Then
            manualLabel.Enabled = True
            manualTrackBar.Enabled = True
        Else
            manualLabel.Enabled = False
            manualTrackBar.Enabled = False
        End If

        If (frmGlobal.engineData.iacFuelCompEnable > 0) Then
            gridColor = myGridColor
            axisColor = myAxisColor
            formEnable = True
        Else
            gridColor = frmGlobal.DISABLE_COLOR
            axisColor = frmGlobal.DISABLE_COLOR
            formEnable = False
        End If
        ' For the fuel grids only the colours change, with the loop bounded by fuelCompGrid's
        ' column count, so fuelPositionGrid needs at least as many columns.
        For col = 0 To (fuelCompGrid.ColumnCount - 1)
            fuelCompGrid(col, 0).Style.BackColor = gridColor
            fuelPositionGrid(col, 0).Style.BackColor = axisColor
        Next

        ' The setup form's fuel enables are refreshed only while that form is visible.
        If (frmSetup.Visible = True) Then
            frmSetup.setupFuelEnables()
        End If

        'Bump Fuel to Idle Air when changing operating mode
        If (frmGlobal.engineData.iacBumpOutputOnWithInputFlag > 0) Then
            ' When the bump output follows the input, the duration box is disabled.
            bumpText(0).Enabled = False
        Else
            bumpText(0).Enabled = True
        End If

    End Sub
#End Region
#Region "Clear selected grids"
    '********************************************************************************************
    'Name: gridGotFocus
    'Abstract: Clear the selected cells on all other grids
    'Parameters:    sender  - the grid that got focus
    '               E       - nothing
    'Returns: Nothing
    '********************************************************************************************
    Private Sub gridGotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim myTag As Object
        ' The grid's Tag carries its gridNames number and is converted to Byte when passed on, so
        ' each grid needs a numeric Tag from 1 to 11.
        myTag = CType(sender, simpleGrid).Tag
        updateSelectedGrid(myTag)
        ' Other selections are cleared before the focused grid is recorded in gridWithFocus.
        gridWithFocus = myTag
    End Sub
    '********************************************************************************************
    'Name: updateSelectedGrid
    'Abstract: Clear the selected cells of other grids, and note which grid is selected
    'Parameters:    gridNumber - number of the grid that is still selected
    'Returns: Nothing
    '********************************************************************************************
    Private Sub updateSelectedGrid(ByVal gridNumber As Byte)
        ' Every grid except the one whose number matches loses its selection; for example, 7
        ' leaves only ignCompGrid selected.
        If (gridNumber <> 2) Then
            loadGrid.ClearSelection()
        End If
        If (gridNumber <> 4) Then
            targetRpmgrid.ClearSelection()
        End If
        If (gridNumber <> 1) Then
            parkGrid.ClearSelection()
        End If
        If (gridNumber <> 5) Then
            startPositionGrid.ClearSelection()
        End If
        If (gridNumber <> 3) Then
            tempGrid.ClearSelection()
        End If
        If (gridNumber <> 7) Then
            ignCompGrid.ClearSelection()
        End If
        If (gridNumber <> 6) Then
            ignTargetGrid.ClearSelection()
        End If
        If (gridNumber <> 9) Then
            fuelCompGrid.ClearSelection()
        End If
        If (gridNumber <> 8) Then
            fuelPositionGrid.ClearSelection()
        End If
        If (gridNumber <> 10) Then
            minPositionGrid.ClearSelection()
        End If
        If (gridNumber <> 11) Then
            maxPositionGrid.ClearSelection()
        End If
    End Sub
    '********************************************************************************************
    'Name: clearAllGrids
    'Abstract: Clear the selected cells of all grids
    'Parameters:    none
    'Returns: Nothing
    '********************************************************************************************
    Private Sub clearAllGrids()
        ' Zero matches no grid Tag, so this records that no grid has focus.
        gridWithFocus = 0
        loadGrid.ClearSelection()
        tempGrid.ClearSelection()
        parkGrid.ClearSelection()
        targetRpmgrid.ClearSelection()
        startPositionGrid.ClearSelection()
        ignCompGrid.ClearSelection()
        ignTargetGrid.ClearSelection()
        fuelCompGrid.ClearSelection()
        fuelPositionGrid.ClearSelection()
        minPositionGrid.ClearSelection()
        maxPositionGrid.ClearSelection()
    End Sub

    '********************************************************************************************
    'Name: iacTab_Click
    'Abstract: clear selections in grids (because they can't see the cursor)
    'Parameters:    
    'Returns: Nothing
    '********************************************************************************************
    Private Sub iacTab_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles iacTab.Click

        ' The newly shown tab's grids would otherwise keep selections the user cannot see.
        clearAllGrids()
    End Sub
#End Region
End Class
