''' <summary>
''' Shows a two-column grid of controller status values, read from the shared engineData and
''' realTimeData, and keeps its own window geometry in slot 70 of saveWindow. The constructor calls
''' SetupFrame, which builds the grid and fills it once through UpdateValues. SetupWindow must then
''' run to restore the size and position, show the form and clear setupFlag; until it does, Button2
''' ignores clicks. UpdateValues can be called again to rebuild the grid, and when the ECU is
''' offline it fills in labels only, through displayOffline. When overrideDisposeFlag is set,
''' closing hides the form instead of disposing it, so the same instance can be shown again.
''' </summary>
Public Class frmStatus1
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Index into saveWindow for this form's stored geometry and open state.
    ''' </summary>
    Dim windowNumber As Integer
    ''' <summary>
    ''' True from construction until SetupWindow finishes.
    ''' </summary>
    Dim setupFlag As Boolean
    Dim grid As New statusGrid
    Dim infoGrid As statusGrid

    ''' <summary>
    ''' Set in SetupFrame; UpdateValues resets every cell to the grid colours and applies the error
    ''' colours to the Invalid Configuration message.
    ''' </summary>
    Public errorBackColor As Color
    Public errorForeColor As Color
    Public gridBackColor As Color
    Public gridForeColor As Color
    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles Me.Activated

        ' Set to 70 while the form is active; Deactivate sets it back to 0.
        windowWithFocus = 70

    End Sub

    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles Me.Deactivate

        windowWithFocus = 0

    End Sub

    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) _
                Handles Me.FormClosing

        ' Only a user close marks the window as not open; a close for any other reason leaves the
        ' stored open flag unchanged.
        If e.closeReason = CloseReason.UserClosing Then
            saveWindow(windowNumber).open = False
        End If

        ' The window state is saved on every close path, whether or not the close is cancelled
        ' below.
        saveWindow(windowNumber).windowState = Me.WindowState

        ' Cancelling and hiding keeps this instance and its grid alive, and SetupWindow later
        ' makes the form visible again.
        If overrideDisposeFlag = True Then
            e.Cancel = True ' don't close the window
            Me.Visible = False
        End If

    End Sub


    Public Sub New()
        InitializeComponent()

        ' statusGrid starts hidden, so it must be made visible here.
        grid.Visible = True

        Me.Text = "System Information"
        Me.Font = New Font("Arial", _
                            fontSize8, _
                            FontStyle.Regular)

        windowNumber = 70
        setupFlag = True
        ' Fills the grid once so the form has content before SetupWindow shows it.
        SetupFrame()


        Me.DoubleBuffered = True

    End Sub

    Public Sub SetupWindow()

        saveWindow(windowNumber).open = True

        ' Stored bounds are applied only while the form is still in the normal state, and before
        ' the stored state is applied, so a form that is then maximized or minimized returns to
        ' these bounds.
        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
            Me.Width = saveWindow(windowNumber).width
            Me.Height = saveWindow(windowNumber).height
        End If

        Me.WindowState = saveWindow(windowNumber).windowState

        Me.Visible = True

        setupFlag = False

        ' Button2 is shown only when passwordValidFlag is False.
        If passwordValidFlag = False Then
            Button2.Visible = True
        Else
            Button2.Visible = False
        End If


    End Sub

    Public Sub SaveFormPosition()
        ' Bounds are saved only in the normal state, so maximized or minimized sizes never
        ' overwrite the stored ones.
        If Me.WindowState = FormWindowState.Normal Then
            saveWindow(windowNumber).top = Me.Top
            saveWindow(windowNumber).left = Me.Left
            saveWindow(windowNumber).width = Me.Width
            saveWindow(windowNumber).height = Me.Height
        End If

    End Sub

    Private Sub frmStatus_Resize(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles MyBase.Resize
        ' Lays out the two buttons in a row along the top and lets the grid fill the rest of the
        ' client area with 10 pixel margins; for example, Button1 ends at x 160, so Button2 starts
        ' at 180, and a client area 400 wide gives a grid 380 wide.
        Button1.Width = 150
        Button1.Location = New Point(10, 10)
        Button2.Width = 150

        Button2.Location = New Point(Button1.Right + 20, 10)

        grid.Location = New Point(10, Button1.Bottom + 10)
        grid.Width = Me.ClientSize.Width - 20
        grid.Height = Me.ClientSize.Height - grid.Top - 10
    End Sub

    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles Me.ResizeEnd
        ' ResizeEnd also fires when the user finishes moving the form, so dragging the window
        ' saves its position too.
        SaveFormPosition()
        refresh()
    End Sub

    Private Sub SetupFrame()

        ' This Graphics is used only to measure text and is disposed at the end.
        Dim g As Graphics = Me.CreateGraphics()
        Dim sizeF As SizeF

        errorBackColor = Color.Yellow
        errorForeColor = Color.Black
        gridBackColor = Color.LightBlue
        gridForeColor = Color.Black


        Me.Button1.Text = "Reset User Hour Meter"
        Me.Button2.Text = "Reset Adaptive Idle "

        Me.Controls.Add(grid)
        grid.ColumnCount = 2
        grid.ReadOnly = True
        ' Seven rows to start with; UpdateValues adds rows through checkForNewRow when it needs
        ' more.
        grid.RowCount = 7
        grid.Visible = True
        ' Both columns get the width of the longest label plus its padding spaces.
        sizeF = g.MeasureString("  Total Digital Output Current   ", grid.Font)
        grid.Columns(0).Width = sizeF.Width

        sizeF = g.MeasureString("  Total Digital Output Current   ", grid.Font)
        grid.Columns(1).Width = sizeF.Width

        UpdateValues()
        g.Dispose()

    End Sub

    ''' <summary>
    ''' Grows the grid so that row index newRow exists, and never shrinks it; with RowCount 7,
    ''' newRow 7 gives 8 rows, while newRow 5 changes nothing.
    ''' </summary>
    Private Sub checkForNewRow(ByVal newRow As Integer)

        If newRow >= grid.RowCount Then grid.RowCount = newRow + 1

    End Sub


    Public Sub UpdateValues()
        Dim t0 As Long, t1 As Long
        Dim hourMeter As Long
        Dim hours As Long, minutes As Long, seconds As Long
        Dim userHourMeter As Long
        Dim userHours As Long, userMinutes As Long, userSeconds As Long
        Dim i As Integer, j As Integer
        Dim tempString As String
        Dim dataRow As Integer
        Dim errorFlag As Integer

        ' When offline, these shared realTimeData fields are overwritten with fixed values, not
        ' just local copies.
        If ecuOnline = False Then
            realTimeData.p2SystemStatus = 1
            realTimeData.digitalOutputEnable1 = 255
            realTimeData.digitalOutputEnable2 = 255
        End If

        ' Clears both columns from row 1 down and restores the default colours, so text and error
        ' highlighting from the previous call don't remain; row 0 is rewritten just below.
        For j = 0 To grid.ColumnCount - 1
            For i = 1 To grid.RowCount - 1
                grid.Item(j, i).Value = ""
                grid.Item(j, i).Style.BackColor = gridBackColor
                grid.Item(j, i).Style.ForeColor = gridForeColor
            Next
        Next

        grid.Item(0, 0).Value = "Parameter"
        grid.Item(1, 0).Value = "Value"


        If ecuOnline = True Then  'values depend on communication with the ecu

            grid.Item(0, 1).Value = "Power On Events"
            grid.Item(1, 1).Value = engineData.powerOnCounter.ToString("F0")

            Try
                ' Bytes 0 to 3 are combined least significant first, so bytes 16, 14, 0, 0 give
                ' 14*256+16 = 3600 seconds. Any exception from reading the array sets both
                ' counters to 0.
                t0 = engineData.runningCounter(3)  'convert byte array into a long integer
                t0 = t0 * 256 + engineData.runningCounter(2)
                t0 = t0 * 256 + engineData.runningCounter(1)
                t0 = t0 * 256 + engineData.runningCounter(0)

                t1 = engineData.runningCounter(7)  'convert byte array into a long integer
                t1 = t1 * 256 + engineData.runningCounter(6)
                t1 = t1 * 256 + engineData.runningCounter(5)
                t1 = t1 * 256 + engineData.runningCounter(4)
            Catch
                t0 = 0
                t1 = 0

            End Try
            hourMeter = t0

            ' For example, 3725 seconds gives 1 hour, (3725-3600)\60 = 2 minutes and 5 seconds,
            ' shown as "01:02:05"; hours above 99 simply print more digits.
            hours = hourMeter \ 3600         'hour = total counts divided by seconds in an hour
            minutes = (hourMeter - hours * 3600) \ 60   ' - hour count
            seconds = (hourMeter - hours * 3600 - minutes * 60) ' - minutes count

            userHourMeter = t1

            userHours = userHourMeter \ 3600         'hour = total counts divided by seconds in an hour
            userMinutes = (userHourMeter - userHours * 3600) \ 60   ' - hour count
            userSeconds = (userHourMeter - userHours * 3600 - userMinutes * 60) ' - minutes count

            grid.Item(0, 2).Value = "Hour Meter HH:MM:SS"
            grid.Item(1, 2).Value = Format(hours, "00") & ":" & Format(minutes, "00") & ":" & Format(seconds, "00")
            grid.Item(0, 3).Value = "User Hour Meter HH:MM:SS"
            grid.Item(1, 3).Value = Format(userHours, "00") & ":" & Format(userMinutes, "00") & ":" & Format(userSeconds, "00")

            ' systemTempType 0 selects Fahrenheit, and any other value selects Celsius.
            If engineData.systemTempType = 0 Then
                tempString = " " & myDegChar & "F"
            Else
                tempString = " " & myDegChar & "C"
            End If

            grid.Item(0, 4).Value = "Board Temperature"
            grid.Item(1, 4).Value = realTimeData.systemTemperature.cal.ToString("F0") + tempString
            grid.Item(0, 5).Value = "Total Digital Output Current"
            ' A value of 0.5 or less is shown as text; 1.26 is shown as "1.3 Amps".
            If realTimeData.digitalOutputCurrent.cal <= 0.5 Then
                grid.Item(1, 5).Value = "less than 0.5 Amp"
            Else
                grid.Item(1, 5).Value = realTimeData.digitalOutputCurrent.cal.ToString("F1") + " Amps"
            End If

            ' On a single processor, the temperature and current rows are still filled but are
            ' hidden.
            If singleProcessorFlag = True Then
                grid.Rows(4).Visible = False
                grid.Rows(5).Visible = False
            Else
                grid.Rows(4).Visible = True
                grid.Rows(5).Visible = True
            End If



            ' Each failed status bit writes its message in column 1 from row 6 downward and moves
            ' dataRow on, so only the first message sits beside the label; if the configuration
            ' and state bits are both clear, the messages land in rows 6 and 7 and dataRow ends at
            ' 8.
            dataRow = 6
            errorFlag = 0
            grid.Item(0, 6).Value = "System Information"

            If (realTimeData.p2SystemStatus And P2_SYSTEM_STATUS_VALID_CONFIG_BIT) = 0 Then
                grid.Item(1, dataRow).Value = "Invalid Configuration"
                grid.Item(1, dataRow).Style.BackColor = errorBackColor
                grid.Item(1, dataRow).Style.ForeColor = errorForeColor
                dataRow = dataRow + 1
                errorFlag = 1
                checkForNewRow(dataRow)
            End If

            If (realTimeData.systemStatus1 And SYSTEM_STATUS_P2_FOUND_BIT) = 0 Then
                grid.Item(1, dataRow).Value = "Co-Processor Error"
                dataRow = dataRow + 1
                errorFlag = 1
                checkForNewRow(dataRow)
            End If

            If (realTimeData.p2SystemStatus And P2_SYSTEM_STATUS_VALID_STATE_BIT) = 0 Then
                grid.Item(1, dataRow).Value = "Invalid State"
                dataRow = dataRow + 1
                errorFlag = 1
                checkForNewRow(dataRow)
            End If

            ' With no errors, "OK" goes in row 6 and dataRow becomes 7.
            If errorFlag = 0 Then
                grid.Item(1, dataRow).Value = "OK"
                grid.Item(1, dataRow).Style.BackColor = gridBackColor
                grid.Item(1, dataRow).Style.ForeColor = gridForeColor
                dataRow = dataRow + 1
                checkForNewRow(dataRow)
            End If


            checkForNewRow(dataRow)

            ' dataRow is advanced before each counter row, which leaves one blank row after the
            ' status block; when everything is OK, the counters fill rows 8 to 11, or rows 8 and 9
            ' for the coil counters alone when ignitionOnlyFlag is True.
            If ignitionOnlyFlag = False Then
                dataRow = dataRow + 1
                checkForNewRow(dataRow)
                grid.Item(0, dataRow).Value = "Injector Force Close Count"
                grid.Item(1, dataRow).Value = Format(engineData.stuckInjectorCounter, "F0")

                dataRow = dataRow + 1
                checkForNewRow(dataRow)
                grid.Item(0, dataRow).Value = "Injector Force Open Count"
                grid.Item(1, dataRow).Value = Format(engineData.allReadyOnInjectorCounter, "F0")
            End If

            dataRow = dataRow + 1
            checkForNewRow(dataRow)
            grid.Item(0, dataRow).Value = "Coil Force Close Count"
            grid.Item(1, dataRow).Value = Format(engineData.stuckCoilCounter, "F0")

            dataRow = dataRow + 1
            checkForNewRow(dataRow)
            grid.Item(0, dataRow).Value = "Coil Force Open Count"
            grid.Item(1, dataRow).Value = Format(engineData.allReadyOnCoilCounter, "F0")

            ' The final step leaves one empty row at the bottom, giving 13 rows in the OK case.
            dataRow = dataRow + 1
            checkForNewRow(dataRow)

        Else
            ' Offline, only labels are shown, since the values were cleared above.
            displayOffline()
        End If

    End Sub

    Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles Button1.Click


        frmEthernet.ResetEventCounters(4)


    End Sub

    Private Sub displayOffline()
        ' Sets exactly 13 rows, which can also remove rows added earlier, and matches the online
        ' layout for the OK case: rows 7 and 12 are blank, and the injector labels appear whatever
        ' the value of ignitionOnlyFlag.
        grid.RowCount = 13
        grid.Item(0, 1).Value = "Power On Events"
        grid.Item(0, 2).Value = "Hour Meter HH:MM:SS"
        grid.Item(0, 3).Value = "User Hour Meter HH:MM:SS"
        grid.Item(0, 4).Value = "Board Temperature"
        grid.Item(0, 5).Value = "Total Digital Output Current"
        If singleProcessorFlag = True Then
            grid.Rows(4).Visible = False
            grid.Rows(5).Visible = False
        Else
            grid.Rows(4).Visible = True
            grid.Rows(5).Visible = True
        End If

        grid.Item(0, 6).Value = "System Information"

        grid.Item(0, 8).Value = "Injector Force Close Count"
        grid.Item(0, 9).Value = "Injector Force Open Count"
        grid.Item(0, 10).Value = "Coil Force Close Count"
        grid.Item(0, 11).Value = "Coil Force Open Count"

    End Sub

    Private Sub Button2_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles Button2.Click
        ' Clicks are ignored until SetupWindow has cleared setupFlag.
        If setupFlag = True Then Exit Sub

        Call frmEthernet.WriteIdle(True)

    End Sub
End Class
