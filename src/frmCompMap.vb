Option Explicit On

''' <summary>
''' MAP compensation: fuel percent and ignition angle against a 17-point MAP axis
''' (engineData.mapCompMapArray, mapCompFuelArray, mapCompIgnitionArray) with their enables. Table
''' edits are sent with WriteCompArrays and the enables with WriteSetupBlock. The row holding the
''' current cell sets mapCompWindowFocusFlag, which tells frm2dGraph which table to plot.
''' </summary>
Public Class frmCompMap
    Inherits System.Windows.Forms.Form

    Private windowNumber As Integer
    Private frame As MyFrameBox
    Private grid As MyOtherDataGridView
    Private fuelEnable As CheckBox
    Private ignitionEnable As CheckBox

    Private Const MAP_ROW As Integer = 0
    Private Const FUEL_ROW As Integer = 1
    Private Const IGNITION_ROW As Integer = 2

    Private selectedColMax As Integer
    Private selectedColMin As Integer

    Public Sub New()
        Dim col, row As Integer

        Me.Text = "MAP Compensation"
        Me.FormBorderStyle = FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.HelpButton = True
        Me.StartPosition = FormStartPosition.Manual
        Me.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        windowNumber = frmCompMapWindowNumber

        fuelEnable = New CheckBox
        ignitionEnable = New CheckBox
        Me.Controls.Add(fuelEnable)
        Me.Controls.Add(ignitionEnable)
        fuelEnable.Text = "Enable Fuel"
        ignitionEnable.Text = "Enable Ignition"
        fuelEnable.AutoSize = True
        ignitionEnable.AutoSize = True
        fuelEnable.Location = New Point(10, 10)
        ignitionEnable.Location = New Point(fuelEnable.Right + 20, 10)
        AddHandler fuelEnable.CheckedChanged, AddressOf enableCheckChanged
        AddHandler ignitionEnable.CheckedChanged, AddressOf enableCheckChanged

        frame = New MyFrameBox
        Me.Controls.Add(frame)
        frame.Text = "MAP Compensation "
        frame.Location = New Point(10, fuelEnable.Bottom + 5)

        grid = New MyOtherDataGridView
        frame.Controls.Add(grid)
        With grid
            .RowCount = 3
            .ColumnCount = 17
            .ColumnHeadersVisible = False
            .RowHeadersWidth = 110
            .ScrollBars = ScrollBars.None
            .AllowUserToResizeColumns = False
            .AllowUserToResizeRows = False
            For col = 0 To .ColumnCount - 1
                .Columns(col).Width = 45
                .Columns(col).SortMode = DataGridViewColumnSortMode.NotSortable
                For row = 0 To .RowCount - 1
                    .Item(col, row).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                Next row
            Next col
            .Size = New Size(.RowHeadersWidth + 17 * 45 + 3, .Rows(0).Height * 3 + 3)
            .Location = New Point(10, 20)
            AddHandler .CellEnter, AddressOf gridCellEnter
            AddHandler .CellBeginEdit, AddressOf gridBeginEdit
            AddHandler .CellEndEdit, AddressOf gridEndEdit
        End With
        frame.Size = New Size(grid.Right + 10, grid.Bottom + 10)
    End Sub

    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        windowWithFocus = frmCompMapWindowNumber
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
            Me.ClientSize = New Size(frame.Right + 10, frame.Bottom + 10)
        End If
        Me.WindowState = CType(saveWindow(windowNumber).windowState, FormWindowState)
        Me.Visible = True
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
    ''' Reloads the row names and every cell from engineData, then the enables. Runs again when the
    ''' pressure unit changes.
    ''' </summary>
    Public Sub loadData()
        Dim col, row As Integer

        If engineData.systemPressureType = 0 Then
            grid.Rows(MAP_ROW).HeaderCell.Value = "MAP (psi)"
        Else
            grid.Rows(MAP_ROW).HeaderCell.Value = "MAP (kPa)"
        End If
        grid.Rows(FUEL_ROW).HeaderCell.Value = "Fuel (%)"
        grid.Rows(IGNITION_ROW).HeaderCell.Value = "Ignition (" & myDegChar & ")"

        For col = 0 To grid.ColumnCount - 1
            For row = MAP_ROW To IGNITION_ROW
                grid(col, row).Value = getValue(row, col).ToString("F1")
            Next row
        Next col
        grid.ClearSelection()
        setupEnables()
    End Sub

    ''' <summary>
    ''' Shows the enables, locked when no MAP sensor is fitted. A disabled table's row is greyed and
    ''' read-only; the MAP axis stays editable.
    ''' </summary>
    Public Sub setupEnables()
        Dim mapFitted As Boolean = Not (engineData.mapSensorType = MAP_SENSOR_TYPE_NONE)

        fuelEnable.Enabled = mapFitted
        ignitionEnable.Enabled = mapFitted
        ' The change handler writes only when a box differs from engineData, so this sends nothing.
        fuelEnable.Checked = (engineData.fuelCompMapEnable <> DISABLE)
        ignitionEnable.Checked = (engineData.ignitionCompMapEnable <> DISABLE)
        enableRow(MAP_ROW, True)
        enableRow(FUEL_ROW, fuelEnable.Checked)
        enableRow(IGNITION_ROW, ignitionEnable.Checked)
    End Sub

    Private Sub enableRow(ByVal row As Integer, ByVal flag As Boolean)
        Dim col As Integer
        Dim myColor As Color

        If flag = False Then
            myColor = DISABLE_COLOR
        ElseIf row = MAP_ROW Then
            myColor = Color.SkyBlue
        Else
            myColor = Color.Aquamarine
        End If
        grid.Rows(row).ReadOnly = Not flag
        For col = 0 To grid.ColumnCount - 1
            grid(col, row).Style.BackColor = myColor
        Next col
    End Sub

    ''' <summary>
    ''' The enables travel in the setup block, so a change is sent with WriteSetupBlock and the
    ''' setup window's enable boxes are refreshed.
    ''' </summary>
    Private Sub enableCheckChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim fuelFlag As Byte = DISABLE
        Dim ignitionFlag As Byte = DISABLE

        If fuelEnable.Checked = True Then fuelFlag = ENABLE
        If ignitionEnable.Checked = True Then ignitionFlag = ENABLE
        If (fuelFlag <> engineData.fuelCompMapEnable) Or (ignitionFlag <> engineData.ignitionCompMapEnable) Then
            engineData.fuelCompMapEnable = fuelFlag
            engineData.ignitionCompMapEnable = ignitionFlag
            WriteSetupBlock()
            If frmSetup.Visible = True Then
                frmSetup.setupFuelEnables()
                frmSetup.setupIgnitionEnables()
            End If
        End If
        enableRow(FUEL_ROW, fuelEnable.Checked)
        enableRow(IGNITION_ROW, ignitionEnable.Checked)
    End Sub

    ''' <summary>
    ''' Cell value in display units: MAP in psi or kPa, fuel in percent, ignition in degrees.
    ''' </summary>
    Private Function getValue(ByVal row As Integer, ByVal col As Integer) As Single
        Select Case row
            Case MAP_ROW
                Return EcuUnitsToPressure(engineData.mapCompMapArray(col))
            Case FUEL_ROW
                Return EcuUnitsToPercent(engineData.mapCompFuelArray(col))
            Case Else
                Return EcuUnitsToAngle(engineData.mapCompIgnitionArray(col))
        End Select
    End Function

    ''' <summary>
    ''' Stores a display value and shows the value kept. A MAP point must lie strictly between its
    ''' neighbours, or it is refused and the cell shows the stored point again.
    ''' </summary>
    Private Sub adjustValue(ByVal row As Integer, ByVal col As Integer, ByVal value As Single)
        Dim newMap As Short
        Dim maxIndex As Integer = UBound(engineData.mapCompMapArray)

        Select Case row
            Case MAP_ROW
                newMap = PressureToEcuUnits(value)
                If ((col = 0) OrElse (newMap > engineData.mapCompMapArray(col - 1))) And _
                   ((col = maxIndex) OrElse (newMap < engineData.mapCompMapArray(col + 1))) Then
                    engineData.mapCompMapArray(col) = newMap
                Else
                    frmMain.myMsgBox("MAP axis must be increasing", myMsgBoxType.Ok)
                End If
            Case FUEL_ROW
                engineData.mapCompFuelArray(col) = PercentToEcuUnits(value)
            Case Else
                engineData.mapCompIgnitionArray(col) = AngleToEcuUnits(value)
        End Select
        grid(col, row).Value = getValue(row, col).ToString("F1")
    End Sub

    ''' <summary>
    ''' frm2dGraph plots the table whose row holds the current cell; the MAP row selects none.
    ''' </summary>
    Private Sub gridCellEnter(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
        Select Case e.RowIndex
            Case FUEL_ROW
                mapCompWindowFocusFlag = compMap.fuel
            Case IGNITION_ROW
                mapCompWindowFocusFlag = compMap.ignition
            Case Else
                mapCompWindowFocusFlag = compMap.none
        End Select
    End Sub

    ''' <summary>
    ''' Records the span of selected columns in the edited row. A MAP point takes only the edited
    ''' cell, since one value cannot fit between the neighbours of several points.
    ''' </summary>
    Private Sub gridBeginEdit(ByVal sender As Object, ByVal e As DataGridViewCellCancelEventArgs)
        Dim cell As DataGridViewCell

        grid(e.ColumnIndex, e.RowIndex).Style.BackColor = Color.White
        selectedColMin = e.ColumnIndex
        selectedColMax = e.ColumnIndex
        If e.RowIndex <> MAP_ROW Then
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

        enableRow(e.RowIndex, True)
        If grid.myEscKeyPressedFlag = False Then
            Try
                value = CSng(grid(e.ColumnIndex, e.RowIndex).Value)
            Catch
                value = getValue(e.RowIndex, e.ColumnIndex)
            End Try
            For col = selectedColMin To selectedColMax
                adjustValue(e.RowIndex, col, value)
            Next col
            WriteCompArrays()
        End If
    End Sub

End Class
