''' <summary>
''' Shows live user-channel readings in a read-only two-row grid of label/value column pairs, inside
''' a form whose position, size, open flag and window state are kept in the shared saveWindow entry
''' 33. SetupWindow restores that entry, builds the 14-column grid with SetupDataGrid, fills it with
''' UpdateDataGrid and then sizes the columns with DataGridMove. Resizing reruns DataGridMove, and
''' ResizeEnd writes the bounds back through SaveFormPosition. UpdateDataGrid reads names, units and
''' enable bits from engineData and values from realTimeData, listing the eight analog channels
''' first and then any frequency-type digital inputs. Activation sets the shared windowWithFocus,
''' and closing can hide the form instead of disposing it.
''' </summary>
Public Class frmDataUser

    ''' <summary>
    ''' Index of this form's entry in saveWindow and the value it writes to windowWithFocus; the
    ''' constructor sets it to 33.
    ''' </summary>
    Private windowNumber As Integer
    Private overCurrrentFlag As Boolean
    Private overCurrentFlag1 As Boolean

    Public Sub New()

        MyBase.New()
        InitializeComponent()

        ' Get rid of Edit Icon in grid.
        dataGrid.ShowEditingIcon = False
        dataGrid.ShowRowErrors = False
        dataGrid.ShowCellToolTips = False
        dataGrid.ShowCellErrors = False

        ' Turn off user resizing/fixed size.
        dataGrid.AllowUserToAddRows = False
        dataGrid.AllowUserToDeleteRows = False
        dataGrid.AllowUserToResizeColumns = False
        dataGrid.AllowUserToResizeRows = False
        dataGrid.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        dataGrid.RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing
        dataGrid.ColumnHeadersBorderStyle = DataGridViewHeaderBorderStyle.Single
        dataGrid.EnableHeadersVisualStyles = False

        ' Turn off auto size.
        dataGrid.AutoSize = False
        dataGrid.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
        dataGrid.AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.None

        dataGrid.MultiSelect = False

        ' Set up the font for the dataGrid.
        Me.Font = New Font("Arial", fontSize9, FontStyle.Regular)
        dataGrid.ColumnHeadersVisible = False
        dataGrid.RowHeadersVisible = False
        dataGrid.ShowCellToolTips = True
        dataGrid.ScrollBars = ScrollBars.None

        ' Set to read only.
        dataGrid.ReadOnly = True

        Me.DoubleBuffered = True
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.DoubleBuffer, True)   ' Reduces flicker.

        windowNumber = 33

    End Sub

    Private Sub frmData_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        ' Marks this form as the focused window in the shared windowWithFocus; Deactivate resets
        ' it to 0.
        windowWithFocus = 33
    End Sub

    Private Sub frmData_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
        windowWithFocus = 0
    End Sub

    Private Sub frmData_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        ' Don't close just make invisible.

        ' Save as closed.
        If e.CloseReason = CloseReason.UserClosing Then saveWindow(windowNumber).open = False

        ' Save current window state.
        saveWindow(windowNumber).windowState = WindowState

        ' If dispose is overridden, hide instead of closing.
        If overrideDisposeFlag Then
            ' Cancelling keeps the form instance and its grid alive, so a later SetupWindow call
            ' can show it again.
            e.Cancel = True
            Me.Visible = False
        End If

    End Sub

    Public Sub SetupWindow()

        ' Set open flag.
        saveWindow(windowNumber).open = True
        ' Saved bounds are copied in only while the form is Normal; the saved window state is
        ' applied afterwards, so a saved Minimized or Maximized state takes over from these
        ' bounds.
        If WindowState = FormWindowState.Normal Then
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
            Me.Width = saveWindow(windowNumber).width
            Me.Height = saveWindow(windowNumber).height
        End If
        WindowState = saveWindow(windowNumber).windowState
        ' SetupDataGrid must run before UpdateDataGrid, because the update writes into the 14 by 2
        ' cells and styles that the setup creates.
        Me.Visible = True

        ' Set up dataGrid.
        SetupDataGrid()
        ' Update dataGrid.
        UpdateDataGrid()

        ' Move form.
        DataGridMove()

    End Sub

    Public Sub SaveFormPosition()

        ' Save size/position.
        If WindowState = FormWindowState.Normal Then
            ' Only Normal-state bounds are saved, so minimizing or maximizing never overwrites the
            ' size and position that SetupWindow restores.
            saveWindow(windowNumber).top = Me.Top
            saveWindow(windowNumber).left = Me.Left
            saveWindow(windowNumber).width = Me.Width
            saveWindow(windowNumber).height = Me.Height
        End If

    End Sub

    Private Sub frmData_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Don't want any cells highlighted or selected.
        dataGrid.ClearSelection()

    End Sub

    ''' <summary>
    ''' Resize fires repeatedly while the user drags, so only the layout is redone here; saving the
    ''' position waits for ResizeEnd.
    ''' </summary>
    Private Sub frmData_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        ' Move things.
        DataGridMove()
    End Sub

    ''' <summary>
    ''' Stretches the grid over the whole client area and gives each visible column an equal share
    ''' of its width by integer division. For example, 700 pixels over 8 visible columns gives 87
    ''' each, with 4 pixels left over. Widths go to columns 0 to count - 1, which matches the
    ''' visible set because UpdateDataGrid shows a leading run of columns and hides the rest.
    ''' </summary>
    Public Sub DataGridMove()

        Dim dataGroup As DataGridView
        Dim count, i, j, cellWidth As Integer

        ' Move write group.
        dataGroup = dataGrid
        With dataGroup
            ' Left/top.
            dataGroup.Location = New Point(0, 0)
            ' Right/bottom.
            dataGroup.Size = New Point(ClientSize.Width, ClientSize.Height)

            ' Determine number of columns to display.
            count = 0
            For i = 0 To .ColumnCount - 1
                If .Columns(i).Visible Then count += 1
            Next
            ' With no visible columns, as before SetupDataGrid has added any, the width step is
            ' skipped and no division by zero occurs.
            If count = 0 Then Exit Sub

            ' Divide avilable space among columns to display.
            cellWidth = .Width \ count

            ' Assign space.
            For j = 0 To count - 1
                .Columns(j).Width = cellWidth
            Next j

        End With
        dataGroup = Nothing

    End Sub

    ' Handle resize.
    Private Sub frmData_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ResizeEnd

        ' Save form size/position.
        SaveFormPosition()

        ' Display data on screen.
        Me.Refresh()

    End Sub

    Private Sub SetupDataGrid()

        ' Set up dataGrid.
        Dim dataGroup As DataGridView
        Dim column, row As Integer

        dataGroup = dataGrid

        With dataGroup
            ' Fourteen columns form seven label/value pairs, and two rows give two readings per
            ' pair. UpdateDataGrid fills at most twelve columns: eight analog readings plus up to
            ' four frequency readings.
            .ColumnCount = 14
            .RowCount = 2

            ' Protect columsn headings (table header).
            For column = 0 To .ColumnCount - 1
                .Columns(column).SortMode = DataGridViewColumnSortMode.NotSortable
            Next column

            ' Read only grid.
            .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .RowHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

            ' Set cell colors.
            For column = 0 To .ColumnCount - 1 Step 2
                For row = 0 To .RowCount - 1
                    .Item(column, row).Style.ForeColor = foreColorLabel
                    .Item(column, row).Style.BackColor = backColorLabel
                    .Item(column + 1, row).Style.ForeColor = foreColorData
                    .Item(column + 1, row).Style.BackColor = backColorData
                Next row
            Next column

            ' Set alignment.
            For column = 0 To .ColumnCount - 1
                ' This pass runs after the color loop because the selection colors are copied from
                ' each cell's back and fore colors, so a selected cell looks unselected.
                For row = 0 To .RowCount - 1
                    .Item(column, row).Style.Alignment = DataGridViewContentAlignment.MiddleCenter

                    ' Turn off select hightlighting.
                    .Item(column, row).Style.SelectionBackColor = .Item(column, row).Style.BackColor
                    .Item(column, row).Style.SelectionForeColor = .Item(column, row).Style.ForeColor

                    ' Set ro.
                    .Item(column, row).ReadOnly = True
                Next row
            Next column

        End With

        dataGroup = Nothing

    End Sub

    Sub UpdateDataGrid()

        ' Update dataGrid specific elements.
        ' For example columnWidths, widths etc.

        ' Update dataGrid that can't be changed by user.
        ' For example Read Only fields.

        ' Update data in dataGrid fields.

        Dim dg As DataGridView

        Dim i, j, count, cellWidth As Integer
        Dim row, col As Integer
        Dim bytePower As Byte
        Dim string1 As String
        Dim tempColumn, tempRow As Integer
        Dim flag As Boolean

        ' A systemTempType of 0 selects Fahrenheit and any other value selects Celsius; the suffix
        ' is added only to the calculated temperatures on channels 4 and 6.
        If engineData.systemTempType = 0 Then
            string1 = " " & myDegChar & "F"
        Else
            string1 = " " & myDegChar & "C"
        End If

        ' Starting at column -2, row 1 makes the first placement flip to row 0 and advance to
        ' column 0. Each later reading alternates rows and moves two columns on every second one:
        ' analog 0 goes to (0,0), 1 to (0,1), 2 to (2,0) and 3 to (2,1). The value always goes in
        ' tempColumn + 1.
        tempRow = 1
        tempColumn = -2

        ' Make any changes to dataGrid.
        dg = dataGrid
        With dg

            ' Suspend layout to minimize flicker.
            .SuspendLayout()

            ' Cleat data area.
            For row = 0 To .RowCount - 1
                ' Every cell is blanked first, so readings from an earlier update do not remain in
                ' cells this pass leaves empty.
                For col = 0 To .ColumnCount - 1
                    .Item(col, row).Value = ""
                Next col
            Next row

            ' Analog inputs.
            For i = 0 To 7

                bytePower = 2 ^ i
                If tempRow = 0 Then
                    tempRow = 1
                Else
                    tempRow = 0
                    tempColumn += 2
                End If
                .Item(tempColumn, tempRow).Value = engineData.analogChannelName(i).nameString

                Select Case i
                    ' Channels 4 and 6 show the plain user value when userTempEnable is 0.
                    ' Otherwise they show the calculated user1Temp or user2Temp, rounded to whole
                    ' degrees with the unit, or stay blank when that sensor type is 0.
                    Case 4
                        ' If enabled calculate temps.
                        If engineData.userTempEnable = 0 Then
                            .Item(tempColumn + 1, tempRow).Value = realTimeData.userAnalog(i).userValue.ToString("F2")
                        Else
                            If engineData.user1TempSensorType = 0 Then
                                .Item(tempColumn + 1, tempRow).Value = ""
                            Else
                                .Item(tempColumn + 1, tempRow).Value = realTimeData.user1Temp.cal.ToString("F0") & string1
                            End If
                        End If

                    Case 6
                        ' If enabled calculate temps.
                        If engineData.userTempEnable = 0 Then
                            .Item(tempColumn + 1, tempRow).Value = realTimeData.userAnalog(i).userValue.ToString("F2")
                        Else
                            If engineData.user2TempSensorType = 0 Then
                                .Item(tempColumn + 1, tempRow).Value = ""
                            Else
                                .Item(tempColumn + 1, tempRow).Value = realTimeData.user2Temp.cal.ToString("F0") & string1
                            End If
                        End If

                    Case Else
                        .Item(tempColumn + 1, tempRow).Value = realTimeData.userAnalog(i).userValue.ToString("F2")

                End Select

                ' Display column.
                .Columns(tempColumn).Visible = True
                .Columns(tempColumn + 1).Visible = True
            Next i

            ' Digital inputs.
            For i = 0 To 3
                bytePower = 2 ^ i
                ' Only digital inputs configured as frequency inputs take a grid slot, continuing
                ' the row and column pattern after the eight analog readings; with all four
                ' present they fill columns 8 to 11.
                If engineData.digitalInputType(i) = DIGITAL_INPUT_TYPE_FREQUENCY Then
                    If tempRow = 0 Then
                        tempRow = 1
                    Else
                        tempRow = 0
                        tempColumn += 2
                    End If
                    ' Tests bit i of frequencyChannelEnable; for example, input 2 tests mask 4. An
                    ' enabled input shows its configured name and user value; otherwise it shows a
                    ' numbered default label and the cal value.
                    flag = ((engineData.frequencyChannelEnable And bytePower) <> 0)
                    If flag Then
                        .Item(tempColumn, tempRow).Value = engineData.frequencyChannelName(i).nameString
                        .Item(tempColumn + 1, tempRow).Value = realTimeData.digitalInputFrequency(i).userValue.ToString("F1")
                    Else
                        .Item(tempColumn, tempRow).Value = "Freq # " & i + 1
                        .Item(tempColumn + 1, tempRow).Value = realTimeData.digitalInputFrequency(i).cal.ToString("F1")
                    End If
                    .Columns(tempColumn).Visible = True
                    .Columns(tempColumn + 1).Visible = True
                End If
            Next i

            ' Columns up to the last value column in use are shown and all later ones hidden,
            ' which keeps the visible columns a leading run, as the width loops expect.
            For j = 0 To tempColumn + 1
                .Columns(j).Visible = True
            Next j
            For j = tempColumn + 2 To .ColumnCount - 1
                .Columns(j).Visible = False
            Next j

            ' Check for no data available.
            If tempColumn < 0 Then
                Label1.Visible = True
                Label1.Text = "No User Data to display!"
            Else
                Label1.Visible = False
            End If

            ' Determine number of columns to display.
            count = 0
            ' Repeats DataGridMove's equal split so the widths match the columns just shown or
            ' hidden.
            For j = 0 To .ColumnCount - 1
                If .Columns(j).Visible Then count += 1
            Next
            If count <> 0 Then

                ' Divide avilable space among columns to display.
                cellWidth = .Width \ count

                ' Assign space.
                For j = 0 To count - 1
                    .Columns(j).Width = cellWidth
                Next j

            End If

            ' Resume layout.
            .ResumeLayout()

        End With

        ' Release pointers.
        dg = Nothing

    End Sub

End Class
