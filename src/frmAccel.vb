Option Explicit On

''' <summary>
''' Accel and decel fuel compensation: the 8-point accel*/decel* tables, the input type,
''' temperature sensor, filter, minimum load and decel minimum rpm. Every change is sent with
''' WriteAccel; the two enables travel in the setup block and are sent with WriteSetupBlock.
''' </summary>
Public Class frmAccel
    Inherits System.Windows.Forms.Form

    Private windowNumber As Integer
    ''' <summary>
    ''' True while the controls are loaded from engineData, so their change handlers send nothing.
    ''' </summary>
    Private setupFlag As Boolean = True

    Private accelEnable As CheckBox
    Private decelEnable As CheckBox
    Private gridFrame As MyFrameBox
    Private grid As MyOtherDataGridView
    Private settingsFrame As MyFrameBox
    Private myLabel(4) As Label
    Private typeCombo As MyComboBox
    Private tempTypeCombo As MyComboBox
    Private filterCombo As MyComboBox
    Private minLoadText As MyTextBox
    Private decelMinRpmText As MyTextBox

    ''' <summary>
    ''' Grid rows, each one engineData array. Rate, load and temperature rows are shown in the units
    ''' of the input type and of the unit system.
    ''' </summary>
    Private Const KIND_RATE As Integer = 0
    Private Const KIND_PERCENT As Integer = 1
    Private Const KIND_RPM As Integer = 2
    Private Const KIND_TIME As Integer = 3
    Private Const KIND_LOAD As Integer = 4
    Private Const KIND_TEMP As Integer = 5
    Private ReadOnly kindFormat() As String = {"F0", "F1", "F0", "F2", "F1", "F0"}
    Private ReadOnly rowKind() As Integer = {KIND_RATE, KIND_PERCENT, KIND_RATE, KIND_PERCENT, KIND_RPM, KIND_TIME, KIND_TIME, KIND_LOAD, KIND_PERCENT, KIND_PERCENT, KIND_TEMP, KIND_PERCENT, KIND_PERCENT, KIND_RPM, KIND_PERCENT, KIND_PERCENT}
    ''' <summary>
    ''' Which enable greys the row: accel, decel, or neither for the axes the two tables share.
    ''' </summary>
    Private Const ACCEL_ROW As Integer = 0
    Private Const DECEL_ROW As Integer = 1
    Private Const SHARED_AXIS_ROW As Integer = 2
    Private ReadOnly rowGroup() As Integer = {ACCEL_ROW, ACCEL_ROW, DECEL_ROW, DECEL_ROW, SHARED_AXIS_ROW, ACCEL_ROW, DECEL_ROW, SHARED_AXIS_ROW, ACCEL_ROW, DECEL_ROW, SHARED_AXIS_ROW, ACCEL_ROW, DECEL_ROW, SHARED_AXIS_ROW, ACCEL_ROW, DECEL_ROW}
    ''' <summary>
    ''' Axis rows must rise from left to right (the decel rates rise from -1010 to -30).
    ''' </summary>
    Private ReadOnly axisRow() As Boolean = {True, False, True, False, True, False, False, True, False, False, True, False, False, True, False, False}

    Private selectedColMax As Integer
    Private selectedColMin As Integer

    Public Sub New()
        Dim i, col As Integer

        Me.Text = "Accel/Decel Compensation"
        Me.FormBorderStyle = FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.HelpButton = True
        Me.StartPosition = FormStartPosition.Manual
        Me.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        windowNumber = frmAccelWindowNumber

        accelEnable = New CheckBox
        decelEnable = New CheckBox
        Me.Controls.Add(accelEnable)
        Me.Controls.Add(decelEnable)
        accelEnable.Text = "Enable Accel"
        decelEnable.Text = "Enable Decel"
        accelEnable.AutoSize = True
        decelEnable.AutoSize = True
        accelEnable.Location = New Point(10, 10)
        decelEnable.Location = New Point(accelEnable.Right + 20, 10)
        AddHandler accelEnable.CheckedChanged, AddressOf enableCheckChanged
        AddHandler decelEnable.CheckedChanged, AddressOf enableCheckChanged

        gridFrame = New MyFrameBox
        Me.Controls.Add(gridFrame)
        gridFrame.Text = "Compensation Tables "
        gridFrame.Location = New Point(10, accelEnable.Bottom + 5)

        grid = New MyOtherDataGridView
        gridFrame.Controls.Add(grid)
        With grid
            .RowCount = rowKind.Length
            .ColumnCount = 8
            .ColumnHeadersVisible = False
            .RowHeadersWidth = 130
            .ScrollBars = ScrollBars.None
            .AllowUserToResizeColumns = False
            .AllowUserToResizeRows = False
            For col = 0 To .ColumnCount - 1
                .Columns(col).Width = 55
                .Columns(col).SortMode = DataGridViewColumnSortMode.NotSortable
                For i = 0 To .RowCount - 1
                    .Item(col, i).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                Next i
            Next col
            .Size = New Size(.RowHeadersWidth + 8 * 55 + 3, .Rows(0).Height * .RowCount + 3)
            .Location = New Point(10, 20)
            AddHandler .CellBeginEdit, AddressOf gridBeginEdit
            AddHandler .CellEndEdit, AddressOf gridEndEdit
        End With
        gridFrame.Size = New Size(grid.Right + 10, grid.Bottom + 10)

        settingsFrame = New MyFrameBox
        Me.Controls.Add(settingsFrame)
        settingsFrame.Text = "Settings "
        settingsFrame.Location = New Point(gridFrame.Right + 10, gridFrame.Top)
        For i = 0 To UBound(myLabel)
            myLabel(i) = New Label
            settingsFrame.Controls.Add(myLabel(i))
            myLabel(i).AutoSize = True
            myLabel(i).Location = New Point(10, 25 + i * 30)
        Next i
        myLabel(0).Text = "Input Type"
        myLabel(1).Text = "Temperature Sensor"
        myLabel(2).Text = "Filter"
        myLabel(4).Text = "Decel Min RPM"

        typeCombo = newCombo(0)
        tempTypeCombo = newCombo(1)
        filterCombo = newCombo(2)
        minLoadText = newText(3)
        decelMinRpmText = newText(4)
        decelMinRpmText.myMinValue = 0
        decelMinRpmText.myMaxValue = 30000
        decelMinRpmText.myFormat = "F0"
        settingsFrame.Size = New Size(typeCombo.Right + 10, decelMinRpmText.Bottom + 10)
    End Sub

    Private Function newCombo(ByVal index As Integer) As MyComboBox
        Dim combo As New MyComboBox
        settingsFrame.Controls.Add(combo)
        combo.Width = 130
        combo.MyFormatFlag = TextFormatFlags.HorizontalCenter
        combo.Location = New Point(140, myLabel(index).Top - LabelToTextBoxOffset)
        AddHandler combo.SelectedIndexChanged, AddressOf comboSelectedIndexChanged
        Return combo
    End Function

    Private Function newText(ByVal index As Integer) As MyTextBox
        Dim text As New MyTextBox
        settingsFrame.Controls.Add(text)
        text.Width = 130
        text.TextAlign = HorizontalAlignment.Center
        text.Location = New Point(140, myLabel(index).Top - LabelToTextBoxOffset)
        AddHandler text.LostFocus, AddressOf textLostFocus
        Return text
    End Function

    ''' <summary>
    ''' The combo lists come from frmGlobal; the item index is the value sent.
    ''' </summary>
    Private Sub frmAccel_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim i As Integer

        For i = 0 To UBound(accelTypeArray)
            typeCombo.Items.Add(accelTypeArray(i))
        Next i
        For i = 0 To UBound(accelTempTypeArray)
            tempTypeCombo.Items.Add(accelTempTypeArray(i))
        Next i
        For i = 0 To UBound(filterTypeArray)
            filterCombo.Items.Add(filterTypeArray(i))
        Next i
    End Sub

    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        windowWithFocus = frmAccelWindowNumber
    End Sub

    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        windowWithFocus = NO_FORM_WITH_FOCUS
    End Sub

    ''' <summary>
    ''' Only a user close clears the open flag. While overrideDisposeFlag is set the form is hidden,
    ''' not disposed.
    ''' </summary>
    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If e.CloseReason = CloseReason.UserClosing Then
            saveWindow(windowNumber).open = False
        End If
        saveWindow(windowNumber).windowState = Me.WindowState
        If overrideDisposeFlag = True Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub

    Public Sub SetupWindow()
        saveWindow(windowNumber).open = True
        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
            Me.ClientSize = New Size(settingsFrame.Right + 10, gridFrame.Bottom + 10)
        End If
        Me.WindowState = CType(saveWindow(windowNumber).windowState, FormWindowState)
        Me.Visible = True
        updateType()
        adjustLables()
        loadData()
    End Sub

    Public Sub SaveFormPosition()
        If Me.WindowState = FormWindowState.Normal Then
            saveWindow(windowNumber).top = Me.Top
            saveWindow(windowNumber).left = Me.Left
            saveWindow(windowNumber).width = Me.Width
            saveWindow(windowNumber).height = Me.Height
        End If
    End Sub

    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        SaveFormPosition()
    End Sub

    ''' <summary>
    ''' Selects the input type, temperature sensor and filter held in engineData.
    ''' </summary>
    Public Sub updateType()
        setupFlag = True
        typeCombo.SelectedIndex = engineData.accelType
        tempTypeCombo.SelectedIndex = engineData.accelTempType
        filterCombo.SelectedIndex = engineData.accelFilterType
        setupFlag = False
    End Sub

    ''' <summary>
    ''' Row and label names with their units, which follow the input type (TPS or MAP), the
    ''' pressure unit and the temperature unit.
    ''' </summary>
    Public Sub adjustLables()
        Dim loadUnit, tempUnit As String
        Dim names() As String

        If engineData.accelType <> ACCEL_TYPE_MAP Then
            loadUnit = "%"
        ElseIf engineData.systemPressureType = 0 Then
            loadUnit = "psi"
        Else
            loadUnit = "kPa"
        End If
        If engineData.systemTempType = 0 Then
            tempUnit = myDegChar & "F"
        Else
            tempUnit = myDegChar & "C"
        End If

        names = New String() {"Accel Rate (" & loadUnit & "/s)", "Accel Base (%)", "Decel Rate (" & loadUnit & "/s)", _
            "Decel Base (%)", "Time Axis RPM", "Accel Time (s)", "Decel Time (s)", "Load (" & loadUnit & ")", _
            "Accel Load (%)", "Decel Load (%)", "Temperature (" & tempUnit & ")", "Accel Temp (%)", _
            "Decel Temp (%)", "RPM", "Accel RPM (%)", "Decel RPM (%)"}
        For row As Integer = 0 To grid.RowCount - 1
            grid.Rows(row).HeaderCell.Value = names(row)
        Next row
        myLabel(3).Text = "Min Load (" & loadUnit & ")"
    End Sub

    ''' <summary>
    ''' Reloads every table cell, the two texts and the enables from engineData.
    ''' </summary>
    Public Sub loadData()
        Dim row, col As Integer

        setupFlag = True
        For row = 0 To grid.RowCount - 1
            For col = 0 To grid.ColumnCount - 1
                grid(col, row).Value = toDisplay(rowKind(row), rowArray(row)(col)).ToString(kindFormat(rowKind(row)))
            Next col
        Next row
        minLoadText.Text = toDisplay(KIND_LOAD, engineData.accelMinLoad).ToString("F1")
        decelMinRpmText.Text = engineData.decelMinRpm.ToString("F0")
        grid.ClearSelection()
        setupFlag = False
        setupAccelEnables()
        setupDecelEnables()
    End Sub

    Public Sub setupAccelEnables()
        ' The change handler writes only when the box differs from engineData, so this sends nothing.
        accelEnable.Checked = (engineData.fuelCompAccelEnable <> DISABLE)
        enableRows(ACCEL_ROW, accelEnable.Checked)
    End Sub

    Public Sub setupDecelEnables()
        decelEnable.Checked = (engineData.fuelCompDecelEnable <> DISABLE)
        enableRows(DECEL_ROW, decelEnable.Checked)
    End Sub

    ''' <summary>
    ''' Greys the rows of one table and makes them read-only while it is disabled. The shared axis
    ''' rows stay editable.
    ''' </summary>
    Private Sub enableRows(ByVal group As Integer, ByVal flag As Boolean)
        Dim row As Integer

        For row = 0 To grid.RowCount - 1
            If rowGroup(row) = group Then
                grid.Rows(row).ReadOnly = Not flag
                If flag = False Then
                    grid.Rows(row).DefaultCellStyle.BackColor = DISABLE_COLOR
                ElseIf axisRow(row) = True Then
                    grid.Rows(row).DefaultCellStyle.BackColor = Color.SkyBlue
                Else
                    grid.Rows(row).DefaultCellStyle.BackColor = Color.Aquamarine
                End If
            ElseIf rowGroup(row) = SHARED_AXIS_ROW Then
                grid.Rows(row).DefaultCellStyle.BackColor = Color.SkyBlue
            End If
        Next row
    End Sub

    ''' <summary>
    ''' The enables travel in the setup block, so a change is sent with WriteSetupBlock and the
    ''' setup window's fuel enables are refreshed.
    ''' </summary>
    Private Sub enableCheckChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim accelFlag As Byte = DISABLE
        Dim decelFlag As Byte = DISABLE

        If accelEnable.Checked = True Then accelFlag = ENABLE
        If decelEnable.Checked = True Then decelFlag = ENABLE
        If (accelFlag <> engineData.fuelCompAccelEnable) Or (decelFlag <> engineData.fuelCompDecelEnable) Then
            engineData.fuelCompAccelEnable = accelFlag
            engineData.fuelCompDecelEnable = decelFlag
            WriteSetupBlock()
            If frmSetup.Visible = True Then frmSetup.setupFuelEnables()
        End If
        enableRows(ACCEL_ROW, accelEnable.Checked)
        enableRows(DECEL_ROW, decelEnable.Checked)
    End Sub

    Private Function rowArray(ByVal row As Integer) As Short()
        Select Case row
            Case 0 : Return engineData.accelRateArray
            Case 1 : Return engineData.accelBaseArray
            Case 2 : Return engineData.decelRateArray
            Case 3 : Return engineData.decelBaseArray
            Case 4 : Return engineData.accelTimeRpmArray
            Case 5 : Return engineData.accelTimeArray
            Case 6 : Return engineData.decelTimeArray
            Case 7 : Return engineData.accelLoadArray
            Case 8 : Return engineData.accelLoadCompArray
            Case 9 : Return engineData.decelLoadCompArray
            Case 10 : Return engineData.accelTempArray
            Case 11 : Return engineData.accelTempCompArray
            Case 12 : Return engineData.decelTempCompArray
            Case 13 : Return engineData.accelRpmArray
            Case 14 : Return engineData.accelRpmCompArray
            Case Else : Return engineData.decelRpmCompArray
        End Select
    End Function

    ''' <summary>
    ''' True when rates and loads are pressures to be shown in kPa. They are stored in psi: rates
    ''' whole, loads in tenths (as TPS loads are tenths of a percent).
    ''' </summary>
    Private Function kpaFlag() As Boolean
        Return (engineData.accelType = ACCEL_TYPE_MAP) And (engineData.systemPressureType = 1)
    End Function

    Private Function toDisplay(ByVal kind As Integer, ByVal value As Short) As Single
        Select Case kind
            Case KIND_RATE
                If kpaFlag() Then Return psi2kpa(value)
                Return value
            Case KIND_PERCENT
                Return EcuUnitsToPercent(value)
            Case KIND_TIME
                Return EcuUnitsToTime(value)
            Case KIND_LOAD
                If kpaFlag() Then Return psi2kpa(value / 10)
                Return value / 10
            Case KIND_TEMP
                Return EcuUnitsToTemperature(value)
            Case Else
                Return value
        End Select
    End Function

    ''' <summary>
    ''' The inverse of toDisplay, held inside the Short range (times up to 327 s, rpm 0 to 30000).
    ''' </summary>
    Private Function toEcu(ByVal kind As Integer, ByVal value As Single) As Short
        Select Case kind
            Case KIND_RATE
                If kpaFlag() Then value = kpa2psi(value)
                Return CShort(Math.Max(Math.Min(value, 30000), -30000))
            Case KIND_PERCENT
                Return PercentToEcuUnits(value)
            Case KIND_TIME
                Return CShort(TimeToEcuUnits(Math.Min(value, 327)))
            Case KIND_LOAD
                If kpaFlag() Then value = kpa2psi(value)
                Return CShort(Math.Max(Math.Min(value, 3000), -3000) * 10)
            Case KIND_TEMP
                Return TemperatureToEcuUnits(value)
            Case Else
                Return CShort(Math.Max(Math.Min(value, 30000), 0))
        End Select
    End Function

    ''' <summary>
    ''' Stores one cell and shows the value kept. An axis point must lie strictly between its
    ''' neighbours, or it is refused and the cell shows the stored point again.
    ''' </summary>
    Private Sub adjustCell(ByVal row As Integer, ByVal col As Integer, ByVal value As Single)
        Dim data() As Short = rowArray(row)
        Dim newValue As Short = toEcu(rowKind(row), value)

        If axisRow(row) = False OrElse _
           (((col = 0) OrElse (newValue > data(col - 1))) And ((col = UBound(data)) OrElse (newValue < data(col + 1)))) Then
            data(col) = newValue
        Else
            frmMain.myMsgBox("Axis values must be increasing", myMsgBoxType.Ok)
        End If
        grid(col, row).Value = toDisplay(rowKind(row), data(col)).ToString(kindFormat(rowKind(row)))
    End Sub

    ''' <summary>
    ''' Records the span of selected columns in the edited row. An axis point takes only the edited
    ''' cell, since one value cannot fit between the neighbours of several points.
    ''' </summary>
    Private Sub gridBeginEdit(ByVal sender As Object, ByVal e As DataGridViewCellCancelEventArgs)
        Dim cell As DataGridViewCell

        grid(e.ColumnIndex, e.RowIndex).Style.BackColor = Color.White
        selectedColMin = e.ColumnIndex
        selectedColMax = e.ColumnIndex
        If axisRow(e.RowIndex) = False Then
            For Each cell In grid.SelectedCells
                If cell.RowIndex = e.RowIndex Then
                    selectedColMin = Math.Min(selectedColMin, cell.ColumnIndex)
                    selectedColMax = Math.Max(selectedColMax, cell.ColumnIndex)
                End If
            Next
        End If
    End Sub

    Private Sub gridEndEdit(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
        Dim col As Integer
        Dim value As Single

        ' Back to the row colour.
        grid(e.ColumnIndex, e.RowIndex).Style.BackColor = Color.Empty
        If grid.myEscKeyPressedFlag = False Then
            Try
                value = CSng(grid(e.ColumnIndex, e.RowIndex).Value)
            Catch
                value = toDisplay(rowKind(e.RowIndex), rowArray(e.RowIndex)(e.ColumnIndex))
            End Try
            For col = selectedColMin To selectedColMax
                adjustCell(e.RowIndex, col, value)
            Next col
            WriteAccel()
        End If
    End Sub

    ''' <summary>
    ''' A new input type changes the units of the rate, load and minimum load, so the labels and
    ''' values are redrawn. The stored numbers are kept.
    ''' </summary>
    Private Sub comboSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim value As Byte
        Dim changeFlag As Boolean = False

        If setupFlag = False Then
            value = CByte(CType(sender, MyComboBox).SelectedIndex)
            If sender Is typeCombo And value <> engineData.accelType Then
                engineData.accelType = value
                changeFlag = True
                adjustLables()
                loadData()
            ElseIf sender Is tempTypeCombo And value <> engineData.accelTempType Then
                engineData.accelTempType = value
                changeFlag = True
            ElseIf sender Is filterCombo And value <> engineData.accelFilterType Then
                engineData.accelFilterType = value
                changeFlag = True
            End If
            If changeFlag = True Then WriteAccel()
        End If
    End Sub

    Private Sub textLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim value As Short

        If setupFlag = False Then
            If sender Is minLoadText Then
                value = toEcu(KIND_LOAD, minLoadText.SingleValue)
                If value <> engineData.accelMinLoad Then
                    engineData.accelMinLoad = value
                    WriteAccel()
                End If
                minLoadText.Text = toDisplay(KIND_LOAD, engineData.accelMinLoad).ToString("F1")
            Else
                value = toEcu(KIND_RPM, decelMinRpmText.SingleValue)
                If value <> engineData.decelMinRpm Then
                    engineData.decelMinRpm = value
                    WriteAccel()
                End If
                decelMinRpmText.Text = engineData.decelMinRpm.ToString("F0")
            End If
        End If
    End Sub

End Class
