Option Explicit On

''' <summary>
''' System Status window (window 18): the fuel, ignition and lambda control status texts and the
''' system status bits of the real-time packet. Labels only while offline. frmStatus1 was made
''' from this form.
''' </summary>
Public Class frmStatus
    Inherits System.Windows.Forms.Form
    Dim windowNumber As Integer
    Dim grid As New statusGrid

    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        windowWithFocus = 18
    End Sub

    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        windowWithFocus = 0
    End Sub

    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) _
                Handles Me.FormClosing

        ' Only a close by the user clears the open flag.
        If e.CloseReason = CloseReason.UserClosing Then
            saveWindow(windowNumber).open = False
        End If

        saveWindow(windowNumber).windowState = Me.WindowState

        ' Cancelling keeps the form alive, so SetupWindow can show the same instance again.
        If overrideDisposeFlag = True Then
            e.Cancel = True ' don't close the window
            Me.Visible = False
        End If

    End Sub

    Public Sub New()

        MyBase.New()
        ' The grid is set up first, as setting the font below can raise Resize.
        Me.Controls.Add(grid)
        grid.ColumnCount = 2
        grid.ReadOnly = True
        grid.Visible = True
        ' Fuel, ignition and lambda texts can run over several lines.
        grid.DefaultCellStyle.WrapMode = DataGridViewTriState.True

        Me.Text = "System Status"
        Me.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        Me.HelpButton = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = FormStartPosition.Manual
        Me.DoubleBuffered = True

        windowNumber = 18
        UpdateValues()

    End Sub

    Public Sub SetupWindow()

        saveWindow(windowNumber).open = True

        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
            Me.Width = saveWindow(windowNumber).width
            Me.Height = saveWindow(windowNumber).height
        End If

        Me.WindowState = saveWindow(windowNumber).windowState
        Me.Visible = True
        UpdateValues()

    End Sub

    Public Sub SaveFormPosition()

        If Me.WindowState = FormWindowState.Normal Then
            saveWindow(windowNumber).top = Me.Top
            saveWindow(windowNumber).left = Me.Left
            saveWindow(windowNumber).width = Me.Width
            saveWindow(windowNumber).height = Me.Height
        End If

    End Sub

    Private Sub frmStatus_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' The grid fills the client area with 10-pixel margins; the value column takes the rest.
        grid.Location = New Point(10, 10)
        grid.Width = Me.ClientSize.Width - 20
        grid.Height = Me.ClientSize.Height - 20
        grid.Columns(0).Width = grid.Width \ 3
        grid.Columns(1).Width = grid.Width - grid.Columns(0).Width - 3
        grid.AutoResizeRows()
    End Sub

    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        ' ResizeEnd is also raised after a move, so a dragged window saves its new position.
        SaveFormPosition()
        Refresh()
    End Sub

    ''' <summary>
    ''' Writes one row, growing the grid as needed, and moves row on. A fault gets the warning
    ''' colours; the value is left empty while offline.
    ''' </summary>
    Private Sub addRow(ByRef row As Integer, ByVal label As String, ByVal value As String, Optional ByVal fault As Boolean = False)

        If row >= grid.RowCount Then grid.RowCount = row + 1
        grid.Item(0, row).Value = label
        grid.Item(1, row).Value = If(ecuOnline, value, "")
        If fault And ecuOnline Then
            grid.Item(1, row).Style.BackColor = backColorDataWarning
            grid.Item(1, row).Style.ForeColor = foreColorDataWarning
        Else
            grid.Item(1, row).Style.BackColor = grid.DefaultCellStyle.BackColor
            grid.Item(1, row).Style.ForeColor = grid.DefaultCellStyle.ForeColor
        End If
        row += 1

    End Sub

    ''' <summary>
    ''' Refreshes every row from realTimeData; called by frmMain's real-time refresh.
    ''' </summary>
    Public Sub UpdateValues()

        Dim row As Integer = 1
        Dim flag As Boolean
        Dim lambdaString As String

        ' Row 0 holds the titles.
        If grid.RowCount = 0 Then grid.RowCount = 1
        grid.Item(0, 0).Value = "Parameter"
        grid.Item(1, 0).Value = "Value"

        computeFuelStatusString()
        addRow(row, "Fuel", fuelStatusString)
        If ecuOnline Then
            grid.Item(1, row - 1).Style.BackColor = fuelStatusBackColor
            grid.Item(1, row - 1).Style.ForeColor = fuelStatusForeColor
        End If
        addRow(row, "Ignition", computeIgnitionStatusString(), _
               realTimeData.ignitionDisable > 0 Or realTimeData.p2CoilStatus > 0)

        ' decodeLambdaStatus is empty while lambda control is off or running closed loop.
        lambdaString = decodeLambdaStatus()
        If engineData.lambdaEnable <> 1 Then
            addRow(row, "Lambda Control", "Disabled")
        ElseIf lambdaString = "" Then
            addRow(row, "Lambda Control", "Closed Loop")
        Else
            addRow(row, "Lambda Control", lambdaString, True)
        End If

        flag = (realTimeData.systemStatus1 And SYSTEM_STATUS_SECONDARY_ARRAY_BIT) <> 0
        addRow(row, "Array In Use", If(flag, "Secondary", "Primary"))
        flag = (realTimeData.systemStatus1 And SYSTEM_STATUS_ARRAY_SWAP_BIT) <> 0
        addRow(row, "Arrays Swapped", If(flag, "Yes", "No"))
        flag = (realTimeData.systemStatus1 And SYSTEM_STATUS_FUEL_CLIP_BIT) <> 0
        addRow(row, "Fuel Array Clipped", If(flag, "Yes", "No"), flag)
        flag = (realTimeData.systemStatus1 And SYSTEM_STATUS_BOOT_BIT) <> 0
        ' A clear bit is the reboot frmMain's polling reports; a running unit keeps it set.
        addRow(row, "Reboot", If(flag, "No", "Detected"), Not flag)

        ' The co-processor bits mean nothing on a single processor unit.
        If singleProcessorFlag = False Then
            flag = (realTimeData.systemStatus1 And SYSTEM_STATUS_P2_FOUND_BIT) <> 0
            addRow(row, "Co-Processor", If(flag, "Found", "Not Found"), Not flag)
            flag = (realTimeData.p2SystemStatus And P2_SYSTEM_STATUS_VALID_CONFIG_BIT) <> 0
            addRow(row, "Configuration", If(flag, "Valid", "Invalid"), Not flag)
            flag = (realTimeData.p2SystemStatus And P2_SYSTEM_STATUS_VALID_COMMAND_BIT) <> 0
            addRow(row, "Command Data", If(flag, "Valid", "Invalid"), Not flag)
            flag = (realTimeData.p2SystemStatus And P2_SYSTEM_STATUS_VALID_STATE_BIT) <> 0
            addRow(row, "State", If(flag, "Valid", "Invalid"), Not flag)
            flag = (realTimeData.p2SystemStatus And P2_SYSTEM_STATUS_VALID_CRANK_BIT) <> 0
            addRow(row, "Crank Sync", If(flag, "Synced", "Not Synced"), Not flag)
            flag = (realTimeData.p2SystemStatus And SYSTEM_STATUS_P2_CHARGE_TIME_CLIP_BIT) <> 0
            addRow(row, "Charge Time", If(flag, "Clipped", "OK"), flag)
        End If
        addRow(row, "Crank Errors", realTimeData.totalCrankErrors.ToString, realTimeData.crankErrorCount > 0)

        grid.RowCount = row
        grid.AutoResizeRows()

    End Sub

End Class
