Option Explicit On

''' <summary>
''' Coil charge time against battery voltage and rpm: engineData.chargeTimeValueArray(volt, rpm)
''' over chargeTimeVoltArray and chargeTimeRpmArray, 5 points each. One grid holds all three:
''' row 0 is the rpm axis, column 0 the voltage axis. Every edit is sent with WriteChargeTime.
''' </summary>
Public Class frmChargeTime
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Index into saveWindow, where this window's position, state and open flag are kept.
    ''' </summary>
    Private windowNumber As Integer
    Private frame As MyFrameBox
    Private grid As MyOtherDataGridView

    ''' <summary>
    ''' Bounds of the box recorded at CellBeginEdit and used at CellEndEdit. They are in grid
    ''' coordinates, so 1 to 5 are table cells and 0 is an axis.
    ''' </summary>
    Private selectedColMax As Integer
    Private selectedColMin As Integer
    Private selectedRowMax As Integer
    Private selectedRowMin As Integer

    ''' <summary>
    ''' Builds a fixed 6 by 6 grid of 60-pixel columns with no headers or scroll bars. The labels
    ''' live in row 0 and column 0 instead of in header cells.
    ''' </summary>
    Public Sub New()
        Dim col, row As Integer

        Me.Text = "Charge Time"
        Me.FormBorderStyle = FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.HelpButton = True
        Me.StartPosition = FormStartPosition.Manual
        Me.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        windowNumber = frmChargeTimeWindowNumber

        frame = New MyFrameBox
        Me.Controls.Add(frame)
        frame.Text = "Charge Time (ms): Battery (V) down, RPM across "
        frame.Location = New Point(10, 10)

        grid = New MyOtherDataGridView
        frame.Controls.Add(grid)
        With grid
            .RowCount = 6
            .ColumnCount = 6
            .RowHeadersVisible = False
            .ColumnHeadersVisible = False
            .ScrollBars = ScrollBars.None
            .AllowUserToResizeColumns = False
            .AllowUserToResizeRows = False
            For col = 0 To 5
                .Columns(col).Width = 60
                .Columns(col).SortMode = DataGridViewColumnSortMode.NotSortable
                For row = 0 To 5
                    .Item(col, row).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                Next row
            Next col
            ' The corner cell is only a label. loadData skips it, and making it read-only stops an
            ' edit from reaching adjustCell.
            .Item(0, 0).ReadOnly = True
            .Item(0, 0).Value = "V \ RPM"
            ' The height is taken from row 0, so every row is expected to share that height. The
            ' width is 6 * 60 + 3 = 363 pixels.
            .Size = New Size(6 * 60 + 3, .Rows(0).Height * 6 + 3)
            .Location = New Point(10, 20)
            AddHandler .CellBeginEdit, AddressOf gridBeginEdit
            AddHandler .CellEndEdit, AddressOf gridEndEdit
        End With
        ' The frame gets a 10-pixel margin around the grid. SetupWindow sizes the client area
        ' around the frame the same way.
        frame.Size = New Size(grid.Right + 10, grid.Bottom + 10)
    End Sub

    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' windowWithFocus is shared with the rest of the program. frmDeactivate clears it again.
        windowWithFocus = frmChargeTimeWindowNumber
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
        ' The state is saved on every close reason, not only a user close.
        saveWindow(windowNumber).windowState = Me.WindowState
        If overrideDisposeFlag = True Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Restores the saved window, shows it and fills the grid. The cells show engineData as it is
    ''' at this call, so it must be called again after the data changes.
    ''' </summary>
    Public Sub SetupWindow()
        saveWindow(windowNumber).open = True
        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
            ' The client size comes from the frame rather than the saved width and height, because
            ' the border is fixed.
            Me.ClientSize = New Size(frame.Right + 10, frame.Bottom + 10)
        End If
        Me.WindowState = CType(saveWindow(windowNumber).windowState, FormWindowState)
        Me.Visible = True
        loadData()
    End Sub

    ''' <summary>
    ''' Saves only while Normal, so a minimised or maximised window never overwrites the restore
    ''' position.
    ''' </summary>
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

    Private Sub loadData()
        Dim col, row As Integer

        For col = 0 To 5
            For row = 0 To 5
                ' This skips only the corner cell (0, 0).
                If (col > 0) Or (row > 0) Then
                    grid(col, row).Value = cellText(col, row)
                    ' Also removes the white that gridBeginEdit sets on a cell being edited.
                    resetColor(col, row)
                End If
            Next row
        Next col
        ' With no selection after a reload, no cell appears picked.
        grid.ClearSelection()
    End Sub

    ''' <summary>
    ''' Rpm points are whole rpm, volts have two decimals, and charge times are the value byte in
    ''' 1/20 ms (the scale frmMain fills the table with from chargeTimeArray).
    ''' </summary>
    Private Function cellText(ByVal col As Integer, ByVal row As Integer) As String
        If row = 0 Then
            ' Column 0 is the volt axis, so for example column 3 shows rpm point 2.
            Return engineData.chargeTimeRpmArray(col - 1).ToString("F0")
        ElseIf col = 0 Then
            Return EcuUnitsToBatteryVolts(engineData.chargeTimeVoltArray(row - 1)).ToString("F2")
        Else
            ' The table is indexed (volt, rpm), so the row comes first. For example, cell (column
            ' 2, row 4) reads chargeTimeValueArray(3, 1).
            Return EcuUnitsToDwellTime(engineData.chargeTimeValueArray(row - 1, col - 1)).ToString("F2")
        End If
    End Function

    Private Sub resetColor(ByVal col As Integer, ByVal row As Integer)
        If (row = 0) Or (col = 0) Then
            grid(col, row).Style.BackColor = Color.SkyBlue
        Else
            grid(col, row).Style.BackColor = Color.Aquamarine
        End If
    End Sub

    ''' <summary>
    ''' Stores one cell. Axis points must keep their order: rpm rising across, volts falling down
    ''' (16 V at the top). A point that breaks it is refused and the cell shows the stored value.
    ''' </summary>
    Private Sub adjustCell(ByVal col As Integer, ByVal row As Integer, ByVal value As Single)
        Dim newPoint As UShort
        Dim index As Integer

        If row = 0 Then
            index = col - 1
            ' The value is clamped before CUShort, which rounds and would throw an overflow on a
            ' negative value.
            If value > 30000 Then value = 30000
            If value < 0 Then value = 0
            newPoint = CUShort(value)
            ' The point must lie strictly between its neighbours, and the OrElse guards keep index
            ' - 1 and index + 1 inside 0 to 4. Example: with points 1000, 2000, 3000, typing 3000
            ' at index 1 is refused because 3000 is not below 3000.
            If ((index = 0) OrElse (newPoint > engineData.chargeTimeRpmArray(index - 1))) And _
               ((index = 4) OrElse (newPoint < engineData.chargeTimeRpmArray(index + 1))) Then
                engineData.chargeTimeRpmArray(index) = newPoint
            Else
                frmMain.myMsgBox("RPM axis must be increasing", myMsgBoxType.Ok)
            End If
        ElseIf col = 0 Then
            index = row - 1
            newPoint = BatteryVoltsToEcuUnits(value)
            ' Comparisons are made on the stored units. The row above must hold a larger stored
            ' point and the row below a smaller one.
            If ((index = 0) OrElse (newPoint < engineData.chargeTimeVoltArray(index - 1))) And _
               ((index = 4) OrElse (newPoint > engineData.chargeTimeVoltArray(index + 1))) Then
                engineData.chargeTimeVoltArray(index) = newPoint
            Else
                frmMain.myMsgBox("Voltage axis must be decreasing", myMsgBoxType.Ok)
            End If
        Else
            ' A charge time has no range check here; the value is stored as DwellTimeToEcuUnits
            ' returns it.
            engineData.chargeTimeValueArray(row - 1, col - 1) = DwellTimeToEcuUnits(value)
        End If
        ' Rewriting the cell shows what was actually kept, whether rounded, clamped or refused,
        ' instead of the typed text.
        grid(col, row).Value = cellText(col, row)
    End Sub

    ''' <summary>
    ''' Records the selected box. An axis edit takes only the edited cell; a charge time edit takes
    ''' every charge time cell in the box.
    ''' </summary>
    Private Sub gridBeginEdit(ByVal sender As Object, ByVal e As DataGridViewCellCancelEventArgs)
        Dim cell As DataGridViewCell

        ' White marks the cell being edited. gridEndEdit restores the usual colour.
        grid(e.ColumnIndex, e.RowIndex).Style.BackColor = Color.White
        selectedColMin = e.ColumnIndex
        selectedColMax = e.ColumnIndex
        selectedRowMin = e.RowIndex
        selectedRowMax = e.RowIndex
        ' The box is the bounding rectangle of the selection, so unselected cells inside it are
        ' filled too. Example: selecting (1, 1) and (3, 2) gives columns 1 to 3 and rows 1 to 2,
        ' which is six cells.
        If (e.RowIndex > 0) And (e.ColumnIndex > 0) Then
            For Each cell In grid.SelectedCells
                If (cell.RowIndex > 0) And (cell.ColumnIndex > 0) Then
                    selectedColMin = Math.Min(selectedColMin, cell.ColumnIndex)
                    selectedColMax = Math.Max(selectedColMax, cell.ColumnIndex)
                    selectedRowMin = Math.Min(selectedRowMin, cell.RowIndex)
                    selectedRowMax = Math.Max(selectedRowMax, cell.RowIndex)
                End If
            Next
        End If
    End Sub

    Private Sub gridEndEdit(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
        Dim col, row As Integer
        Dim value As Single

        ' The colour is restored first, so an Esc or a bad entry still leaves the cell in its
        ' normal colour.
        resetColor(e.ColumnIndex, e.RowIndex)
        ' Esc stores nothing and sends nothing.
        If grid.myEscKeyPressedFlag = False Then
            Try
                ' Text that is not a number throws here. The cell then shows the stored value
                ' again, and nothing is written.
                value = CSng(grid(e.ColumnIndex, e.RowIndex).Value)
            Catch
                grid(e.ColumnIndex, e.RowIndex).Value = cellText(e.ColumnIndex, e.RowIndex)
                Exit Sub
            End Try
            ' Every cell of the box gets the same typed value; an axis edit covers a single cell.
            For row = selectedRowMin To selectedRowMax
                For col = selectedColMin To selectedColMax
                    adjustCell(col, row, value)
                Next col
            Next row
            ' The table is sent once after the loop, even when an axis point was refused.
            WriteChargeTime()
        End If
    End Sub

End Class
