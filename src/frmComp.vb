Option Explicit On

''' <summary>
''' Battery voltage compensation (fuel open time) and barometer compensation (fuel percent and
''' ignition angle): three 1-D tables of 17 points with their enables. Table edits are sent with
''' WriteCompArrays and the enables with WriteSetupBlock. While it has focus (window 9) it is the
''' target of the toolbar's add, multiply and smooth.
''' </summary>
Public Class frmComp
    Inherits System.Windows.Forms.Form

    Private windowNumber As Integer

    ''' <summary>
    ''' Which table frm2dGraph plots. Set when a grid gets focus; only one is True at a time.
    ''' </summary>
    Public BatteryFuelGridFocus As Boolean
    Public BaroFuelGridFocus As Boolean
    Public BaroIgnGridFocus As Boolean

    ''' <summary>
    ''' Indices into grid, compEnable and frame. NO_GRID means no grid has had focus yet.
    ''' </summary>
    Private Const NO_GRID As Integer = -1
    Private Const BATTERY_GRID As Integer = 0
    Private Const BARO_FUEL_GRID As Integer = 1
    Private Const BARO_IGN_GRID As Integer = 2
    Private ReadOnly gridFormat() As String = {"F2", "F1", "F1"}

    Private frame(2) As MyFrameBox
    Private grid(2) As MyOtherDataGridView
    Private compEnable(2) As CheckBox
    Private gridWithFocus As Integer = NO_GRID

    Private selectedColMax As Integer
    Private selectedColMin As Integer

    Public Sub New()
        Me.Text = "Battery and Barometer Compensation"
        Me.FormBorderStyle = FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.HelpButton = True
        Me.StartPosition = FormStartPosition.Manual
        windowNumber = frmCompWindowNumber
        SetupFrame()
    End Sub

    ''' <summary>
    ''' Window 9 is the focus code frmMain's add, multiply and smooth act on.
    ''' </summary>
    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        windowWithFocus = frmCompWindowNumber
        frmMain.SetupAddMultSmooth(frmCompWindowNumber)
    End Sub

    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        windowWithFocus = NO_FORM_WITH_FOCUS
        frmMain.SetupAddMultSmooth(0)
    End Sub

    ''' <summary>
    ''' Only a user close clears the open flag. While overrideDisposeFlag is set the form is hidden,
    ''' not disposed, so the default instance keeps its controls.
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
            Me.ClientSize = New Size(frame(2).Right + 10, frame(2).Bottom + 10)
        End If
        Me.WindowState = CType(saveWindow(windowNumber).windowState, FormWindowState)
        Me.Visible = True
        setupGrids()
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
    ''' Builds one frame per table: the enable box above a one-row grid whose column headers show
    ''' the axis. The frames stack downwards.
    ''' </summary>
    Private Sub SetupFrame()
        Dim k, col As Integer

        Me.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        For k = 0 To 2
            frame(k) = New MyFrameBox
            Me.Controls.Add(frame(k))

            compEnable(k) = New CheckBox
            frame(k).Controls.Add(compEnable(k))
            With compEnable(k)
                .Text = "Enable"
                .AutoSize = True
                .Tag = k
                .Location = New Point(10, 20)
                AddHandler .CheckedChanged, AddressOf compEnableCheckChanged
            End With

            grid(k) = New MyOtherDataGridView
            frame(k).Controls.Add(grid(k))
            With grid(k)
                .RowCount = 1
                .ColumnCount = 17
                .RowHeadersVisible = False
                .ScrollBars = ScrollBars.None
                .AllowUserToResizeColumns = False
                .AllowUserToResizeRows = False
                .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                .Tag = k
                For col = 0 To .ColumnCount - 1
                    .Columns(col).Width = 45
                    .Columns(col).SortMode = DataGridViewColumnSortMode.NotSortable
                    .Item(col, 0).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                Next col
                .Size = New Size(17 * 45 + 3, .ColumnHeadersHeight + .Rows(0).Height + 3)
                .Location = New Point(10, compEnable(k).Bottom + 5)
                AddHandler .GotFocus, AddressOf gridGotFocus
                AddHandler .CellBeginEdit, AddressOf gridBeginEdit
                AddHandler .CellEndEdit, AddressOf gridEndEdit
            End With

            frame(k).Size = New Size(grid(k).Right + 10, grid(k).Bottom + 10)
            If k = 0 Then
                frame(k).Location = New Point(10, 10)
            Else
                frame(k).Location = New Point(10, frame(k - 1).Bottom + 10)
            End If
        Next k
    End Sub

    ''' <summary>
    ''' Reloads the axis headers and values from engineData, then the enables. Runs again when the
    ''' pressure unit changes, since the barometer axis is shown in psi or kPa.
    ''' </summary>
    Public Sub setupGrids()
        Dim k, col As Integer
        Dim pressureUnit As String

        If engineData.systemPressureType = 0 Then
            pressureUnit = "psi"
        Else
            pressureUnit = "kPa"
        End If
        frame(BATTERY_GRID).Text = "Battery Voltage Compensation - Fuel Open Time (ms) against Battery (V) "
        frame(BARO_FUEL_GRID).Text = "Barometer Compensation - Fuel (%) against Barometer (" & pressureUnit & ") "
        frame(BARO_IGN_GRID).Text = "Barometer Compensation - Ignition (" & myDegChar & ") against Barometer (" & pressureUnit & ") "

        ' The points are 1 V and 1 psi apart, starting at 0: the barometer defaults rise 6.8 % per
        ' point, so 14.7 psi falls on 100 %.
        For col = 0 To 16
            grid(BATTERY_GRID).Columns(col).HeaderText = col.ToString("F0")
            grid(BARO_FUEL_GRID).Columns(col).HeaderText = EcuUnitsToPressure(CShort(col * 100)).ToString("F1")
            grid(BARO_IGN_GRID).Columns(col).HeaderText = grid(BARO_FUEL_GRID).Columns(col).HeaderText
        Next col

        For k = 0 To 2
            For col = 0 To grid(k).ColumnCount - 1
                grid(k)(col, 0).Value = getValue(k, col).ToString(gridFormat(k))
            Next col
            grid(k).ClearSelection()
        Next k
        setupEnables()
    End Sub

    ''' <summary>
    ''' Shows the enables. The barometer boxes are locked when no barometer is fitted, the same test
    ''' checkForDisabledSensors uses. A disabled table's grid is greyed and read-only.
    ''' </summary>
    Public Sub setupEnables()
        Dim k As Integer
        Dim baroFitted As Boolean

        baroFitted = Not (engineData.barometerType = MAP_SENSOR_TYPE_NONE Or engineData.barometerChannel = 0)
        compEnable(BARO_FUEL_GRID).Enabled = baroFitted
        compEnable(BARO_IGN_GRID).Enabled = baroFitted

        ' The change handler writes only when the box differs from engineData, so this sends
        ' nothing.
        compEnable(BATTERY_GRID).Checked = (engineData.fuelCompBatteryEnable <> DISABLE)
        compEnable(BARO_FUEL_GRID).Checked = (engineData.fuelCompBaroEnable <> DISABLE)
        compEnable(BARO_IGN_GRID).Checked = (engineData.ignitionCompBaroEnable <> DISABLE)

        For k = 0 To 2
            enableGrid(k)
        Next k
    End Sub

    Private Sub enableGrid(ByVal k As Integer)
        Dim col As Integer
        Dim myColor As Color

        If compEnable(k).Checked = True Then
            myColor = Color.Aquamarine
        Else
            myColor = DISABLE_COLOR
        End If
        grid(k).Enabled = compEnable(k).Checked
        For col = 0 To grid(k).ColumnCount - 1
            grid(k)(col, 0).Style.BackColor = myColor
        Next col
    End Sub

    ''' <summary>
    ''' The enables travel in the setup block, so a change is sent with WriteSetupBlock and the
    ''' setup window's enable boxes are refreshed.
    ''' </summary>
    Private Sub compEnableCheckChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim k As Integer
        Dim flag As Byte
        Dim changeFlag As Boolean

        k = CInt(CType(sender, CheckBox).Tag)
        If compEnable(k).Checked = True Then
            flag = ENABLE
        Else
            flag = DISABLE
        End If

        Select Case k
            Case BATTERY_GRID
                changeFlag = (engineData.fuelCompBatteryEnable <> flag)
                engineData.fuelCompBatteryEnable = flag
            Case BARO_FUEL_GRID
                changeFlag = (engineData.fuelCompBaroEnable <> flag)
                engineData.fuelCompBaroEnable = flag
            Case BARO_IGN_GRID
                changeFlag = (engineData.ignitionCompBaroEnable <> flag)
                engineData.ignitionCompBaroEnable = flag
        End Select

        If changeFlag = True Then
            WriteSetupBlock()
            If frmSetup.Visible = True Then
                frmSetup.setupFuelEnables()
                frmSetup.setupIgnitionEnables()
            End If
        End If
        enableGrid(k)
    End Sub

    ''' <summary>
    ''' Table value in display units: open time in ms, fuel in percent, ignition in degrees.
    ''' </summary>
    Private Function getValue(ByVal k As Integer, ByVal col As Integer) As Single
        Select Case k
            Case BATTERY_GRID
                Return EcuUnitsToTime(engineData.batteryFuelCompArray(col))
            Case BARO_FUEL_GRID
                Return EcuUnitsToPercent(engineData.baroFuelCompArray(col))
            Case Else
                Return EcuUnitsToAngle(engineData.baroIgnCompArray(col))
        End Select
    End Function

    ''' <summary>
    ''' Stores a display value through the unit conversion (which clamps it) and shows the value
    ''' kept. Nothing is sent; callers write the tables once afterwards.
    ''' </summary>
    Private Sub adjustValue(ByVal k As Integer, ByVal col As Integer, ByVal value As Single)
        Select Case k
            Case BATTERY_GRID
                engineData.batteryFuelCompArray(col) = TimeToEcuUnits(value)
            Case BARO_FUEL_GRID
                engineData.baroFuelCompArray(col) = CUShort(PercentToEcuUnits(value))
            Case Else
                engineData.baroIgnCompArray(col) = AngleToEcuUnits(value)
        End Select
        grid(k)(col, 0).Value = getValue(k, col).ToString(gridFormat(k))
    End Sub

    ''' <summary>
    ''' Records the focused grid for the toolbar and frm2dGraph, and clears the other grids'
    ''' selections so add, multiply and smooth only touch this one.
    ''' </summary>
    Private Sub gridGotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim k As Integer

        gridWithFocus = CInt(CType(sender, MyOtherDataGridView).Tag)
        BatteryFuelGridFocus = (gridWithFocus = BATTERY_GRID)
        BaroFuelGridFocus = (gridWithFocus = BARO_FUEL_GRID)
        BaroIgnGridFocus = (gridWithFocus = BARO_IGN_GRID)
        For k = 0 To 2
            If k <> gridWithFocus Then grid(k).ClearSelection()
        Next k
    End Sub

    ''' <summary>
    ''' The span from the lowest to the highest selected column; False when nothing is selected.
    ''' </summary>
    Private Function FindMaxMinSelectedRegion(ByVal k As Integer) As Boolean
        Dim cell As DataGridViewCell

        If grid(k).SelectedCells.Count = 0 Then Return False
        selectedColMin = grid(k).ColumnCount - 1
        selectedColMax = 0
        For Each cell In grid(k).SelectedCells
            selectedColMin = Math.Min(selectedColMin, cell.ColumnIndex)
            selectedColMax = Math.Max(selectedColMax, cell.ColumnIndex)
        Next
        Return True
    End Function

    Private Sub gridBeginEdit(ByVal sender As Object, ByVal e As DataGridViewCellCancelEventArgs)
        Dim k As Integer = CInt(CType(sender, MyOtherDataGridView).Tag)

        grid(k)(e.ColumnIndex, 0).Style.BackColor = Color.White
        FindMaxMinSelectedRegion(k)
    End Sub

    ''' <summary>
    ''' The typed value goes to every column of the span recorded at CellBeginEdit, and the tables
    ''' are sent once. Text that is not a number keeps the stored value.
    ''' </summary>
    Private Sub gridEndEdit(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
        Dim k As Integer = CInt(CType(sender, MyOtherDataGridView).Tag)
        Dim col As Integer
        Dim value As Single

        grid(k)(e.ColumnIndex, 0).Style.BackColor = Color.Aquamarine
        If grid(k).myEscKeyPressedFlag = False Then
            Try
                value = CSng(grid(k)(e.ColumnIndex, 0).Value)
            Catch
                value = getValue(k, e.ColumnIndex)
            End Try
            For col = selectedColMin To selectedColMax
                adjustValue(k, col, value)
            Next col
            WriteCompArrays()
        End If
    End Sub

    ''' <summary>
    ''' Toolbar add/multiply: each selected column of the focused grid becomes value * mult + add.
    ''' Nothing happens, and nothing is sent, without a focused grid and a selection.
    ''' </summary>
    Public Sub ModifyGrid(ByVal add As Single, ByVal mult As Single)
        Dim col As Integer

        If gridWithFocus <> NO_GRID AndAlso FindMaxMinSelectedRegion(gridWithFocus) Then
            For col = selectedColMin To selectedColMax
                adjustValue(gridWithFocus, col, getValue(gridWithFocus, col) * mult + add)
            Next col
            WriteCompArrays()
        End If
    End Sub

    ''' <summary>
    ''' Toolbar smooth: a straight line between the two end columns of the selection in the focused
    ''' grid. Example: 1.0 at column 2 and 2.0 at column 6 give 1.0, 1.25, 1.5, 1.75, 2.0. A single
    ''' column changes nothing.
    ''' </summary>
    Public Sub Smooth()
        Dim col As Integer
        Dim firstValue, slope As Single

        If gridWithFocus <> NO_GRID AndAlso FindMaxMinSelectedRegion(gridWithFocus) Then
            If selectedColMax > selectedColMin Then
                firstValue = getValue(gridWithFocus, selectedColMin)
                slope = (getValue(gridWithFocus, selectedColMax) - firstValue) / (selectedColMax - selectedColMin)
                For col = selectedColMin To selectedColMax
                    adjustValue(gridWithFocus, col, firstValue + slope * (col - selectedColMin))
                Next col
                WriteCompArrays()
            End If
        End If
    End Sub

End Class
