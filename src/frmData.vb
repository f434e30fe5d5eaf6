Option Explicit On

''' <summary>
''' Engine Data window (Display › Data, window 3): a read-only two-row grid of the main real-time
''' values. Each value goes to the label and data cells stored with it in realTimeData
''' (frmGlobal.2.vb), six label and value pairs across twelve columns. frmDataUser was cloned from
''' this form. SetupForms sets Text to dataWindowLabel.
''' </summary>
Public Class frmData
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Index of this form in saveWindow; Activated writes the same value to windowWithFocus.
    ''' </summary>
    Private windowNumber As Integer
    Private WithEvents dataGrid As DataGridView

    Public Sub New()

        MyBase.New()
        dataGrid = New DataGridView
        Me.Controls.Add(dataGrid)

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
        dataGrid.EnableHeadersVisualStyles = False
        dataGrid.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
        dataGrid.AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.None
        dataGrid.MultiSelect = False
        dataGrid.ColumnHeadersVisible = False
        dataGrid.RowHeadersVisible = False
        ' Every column has to fit the grid width, which is why widths are recomputed on each resize.
        dataGrid.ScrollBars = ScrollBars.None
        dataGrid.ReadOnly = True

        Me.Font = New Font("Arial", fontSize9, FontStyle.Regular)
        Me.Text = "Engine Data"
        Me.HelpButton = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = FormStartPosition.Manual
        Me.DoubleBuffered = True

        ' Must match the value written to windowWithFocus in frmData_Activated.
        windowNumber = 3

    End Sub

    Private Sub frmData_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        windowWithFocus = 3
    End Sub

    Private Sub frmData_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
        windowWithFocus = 0
    End Sub

    Private Sub frmData_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing

        ' Save as closed.
        If e.CloseReason = CloseReason.UserClosing Then saveWindow(windowNumber).open = False

        saveWindow(windowNumber).windowState = WindowState

        ' If dispose is overridden, hide instead of closing, so the next SetupWindow shows it again.
        If overrideDisposeFlag Then
            e.Cancel = True
            Me.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Shows the window. It also runs again when the lambda/AFR unit changes, so the labels are
    ''' rewritten here.
    ''' </summary>
    Public Sub SetupWindow()

        saveWindow(windowNumber).open = True
        If WindowState = FormWindowState.Normal Then
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
            Me.Width = saveWindow(windowNumber).width
            Me.Height = saveWindow(windowNumber).height
        End If
        WindowState = saveWindow(windowNumber).windowState
        Me.Visible = True

        SetupDataGrid()
        UpdateDataGrid()
        DataGridMove()

    End Sub

    Public Sub SaveFormPosition()

        ' Only Normal bounds are kept.
        If WindowState = FormWindowState.Normal Then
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

    Private Sub frmData_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        DataGridMove()
    End Sub

    Private Sub frmData_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ResizeEnd
        SaveFormPosition()
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' The grid fills the client area and the width is shared equally by the columns.
    ''' </summary>
    Public Sub DataGridMove()

        Dim j As Integer

        dataGrid.Location = New Point(0, 0)
        dataGrid.Size = New Size(ClientSize.Width, ClientSize.Height)
        ' Before SetupDataGrid runs there are no columns.
        If dataGrid.ColumnCount = 0 Then Exit Sub
        For j = 0 To dataGrid.ColumnCount - 1
            dataGrid.Columns(j).Width = dataGrid.Width \ dataGrid.ColumnCount
        Next j

    End Sub

    ''' <summary>
    ''' The values shown, in the cells given by their cell field. Lambda #2 and extra share the
    ''' cells of Lambda #1 and Desired, so only those two are listed.
    ''' </summary>
    Private Function gridItems() As RealTimeDataSubType()
        Return New RealTimeDataSubType() {realTimeData.rpm, realTimeData.ignition, realTimeData.fuel, realTimeData.duty, _
                                          realTimeData.tps, realTimeData.map, realTimeData.air, realTimeData.water, _
                                          realTimeData.battery, realTimeData.barometer, realTimeData.lambda1, _
                                          realTimeData.lambdaControlDesiredLambda}
    End Function

    Private Sub SetupDataGrid()

        Dim column, row As Integer
        Dim item As RealTimeDataSubType

        With dataGrid
            ' Even columns hold the labels, the next odd column the value.
            .ColumnCount = 12
            .RowCount = 2

            For column = 0 To .ColumnCount - 1
                .Columns(column).SortMode = DataGridViewColumnSortMode.NotSortable
                For row = 0 To .RowCount - 1
                    If column Mod 2 = 0 Then
                        .Item(column, row).Style.ForeColor = foreColorLabel
                        .Item(column, row).Style.BackColor = backColorLabel
                    Else
                        .Item(column, row).Style.ForeColor = foreColorData
                        .Item(column, row).Style.BackColor = backColorData
                    End If
                    .Item(column, row).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    ' Turn off select hightlighting.
                    .Item(column, row).Style.SelectionBackColor = .Item(column, row).Style.BackColor
                    .Item(column, row).Style.SelectionForeColor = .Item(column, row).Style.ForeColor
                Next row
            Next column

            For Each item In gridItems()
                .Item(item.cell.colLabel, item.cell.rowLabel).Value = item.label
            Next
        End With

    End Sub

    ''' <summary>
    ''' Writes the current real-time values; called by frmMain's real-time refresh.
    ''' </summary>
    Public Sub UpdateDataGrid()

        Dim item As RealTimeDataSubType

        ' SetupWindow has not run yet.
        If dataGrid.ColumnCount = 0 Then Exit Sub

        For Each item In gridItems()
            dataGrid.Item(item.cell.colData, item.cell.rowData).Value = Format(item.cal, item.format) & item.unit
        Next

    End Sub

End Class
