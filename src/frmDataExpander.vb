Option Explicit On

''' <summary>
''' Data expander setup window: one row per dataExpander entry with its name, scale and offset,
''' which are edited here and sent with WriteDataExpander, and the live volts and scaled value,
''' which updateDisplay refreshes from readDataExpanderData.
''' </summary>
Public Class frmDataExpander
    Inherits System.Windows.Forms.Form

    Private windowNumber As Integer
    ''' <summary>
    ''' True while loadData fills the grid, so CellEndEdit does not write to the unit.
    ''' </summary>
    Private setupFlag As Boolean = True

    Private Const COL_NAME As Integer = 0
    Private Const COL_SCALE As Integer = 1
    Private Const COL_OFFSET As Integer = 2
    Private Const COL_VOLTS As Integer = 3
    Private Const COL_VALUE As Integer = 4

    Private dataGrid As DataGridView

    Public Sub New()

        MyBase.New()
        Me.Text = "Data Expander"
        Me.StartPosition = FormStartPosition.Manual
        Me.Font = New Font("Arial", fontSize9, FontStyle.Regular)
        ' Index into saveWindow. It must match the literal 71 used in frmActivated.
        windowNumber = 71

        dataGrid = New DataGridView
        Me.Controls.Add(dataGrid)
        With dataGrid
            .Dock = DockStyle.Fill
            .AllowUserToAddRows = False
            .AllowUserToDeleteRows = False
            .AllowUserToResizeRows = False
            .RowHeadersWidth = 60
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            .ColumnCount = 5
            .Columns(COL_NAME).HeaderText = "Name"
            .Columns(COL_SCALE).HeaderText = "Scale"
            .Columns(COL_OFFSET).HeaderText = "Offset"
            .Columns(COL_VOLTS).HeaderText = "Volts"
            .Columns(COL_VALUE).HeaderText = "Value"
            .Columns(COL_VOLTS).ReadOnly = True
            .Columns(COL_VALUE).ReadOnly = True
            For col As Integer = 0 To .ColumnCount - 1
                .Columns(col).SortMode = DataGridViewColumnSortMode.NotSortable
            Next col
            AddHandler .CellEndEdit, AddressOf dataGrid_CellEndEdit
        End With

    End Sub

    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        windowWithFocus = 71
    End Sub

    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        ' 0 means no window has focus.
        windowWithFocus = 0
    End Sub

    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Only a user close clears the open flag, so windows closed by shutdown are marked to
        ' reopen.
        If (e.CloseReason = CloseReason.UserClosing) Then
            saveWindow(windowNumber).open = False
        End If

        saveWindow(windowNumber).windowState = Me.WindowState

        ' While overrideDisposeFlag is set, the form is hidden rather than disposed.
        If (overrideDisposeFlag = True) Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub

    Public Sub SetupWindow()

        saveWindow(windowNumber).open = True
        If (Me.WindowState = FormWindowState.Normal) Then
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
            Me.Width = saveWindow(windowNumber).width
            Me.Height = saveWindow(windowNumber).height
        End If

        Me.WindowState = saveWindow(windowNumber).windowState
        Me.Visible = True

        loadData()

    End Sub

    Public Sub SaveFormPosition()

        ' Bounds are saved only in Normal state, so minimized or maximized bounds never overwrite
        ' the saved position.
        If (Me.WindowState = FormWindowState.Normal) Then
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
    ''' One row per dataExpander entry, "DE #n" in the row header.
    ''' </summary>
    Private Sub loadData()
        Dim i As Integer

        setupFlag = True
        dataGrid.RowCount = UBound(dataExpander) + 1
        For i = 0 To UBound(dataExpander)
            dataGrid.Rows(i).HeaderCell.Value = "DE #" & CStr(i + 1)
            dataGrid(COL_NAME, i).Value = Trim(dataExpander(i).nameString)
            dataGrid(COL_SCALE, i).Value = dataExpander(i).scaleValue.ToString("F3")
            dataGrid(COL_OFFSET, i).Value = dataExpander(i).offsetValue.ToString("F3")
        Next i
        setupFlag = False

        updateDisplay()
    End Sub

    ''' <summary>
    ''' Real-time refresh: reads the expander inputs with readDataExpanderData and shows each
    ''' entry's volts and its value, volts * scale + offset. The cells are blanked while offline
    ''' or when the read fails.
    ''' </summary>
    Public Sub updateDisplay()
        Dim i As Integer
        Dim readFlag As Boolean

        readFlag = readDataExpanderData()
        For i = 0 To dataGrid.RowCount - 1
            If (readFlag = True) Then
                dataExpander(i).value = dataExpander(i).volts * dataExpander(i).scaleValue + dataExpander(i).offsetValue
                dataGrid(COL_VOLTS, i).Value = dataExpander(i).volts.ToString("F3")
                dataGrid(COL_VALUE, i).Value = dataExpander(i).value.ToString("F2")
            Else
                dataGrid(COL_VOLTS, i).Value = ""
                dataGrid(COL_VALUE, i).Value = ""
            End If
        Next i
    End Sub

    ''' <summary>
    ''' Names are kept as 8 characters, padded or cut, like the other channel names; an empty name
    ''' or a scale or offset that is not a number puts the stored value back.
    ''' </summary>
    Private Sub dataGrid_CellEndEdit(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
        Dim row As Integer = e.RowIndex
        Dim text As String
        Dim name As String
        Dim value As Single
        Dim changeFlag As Boolean = False

        If (setupFlag = True) Then Exit Sub

        text = CStr(dataGrid(e.ColumnIndex, row).Value & "")
        With dataExpander(row)
            Select Case e.ColumnIndex
                Case COL_NAME
                    name = Trim(text)
                    If (name <> "") Then
                        If Len(name) < 8 Then
                            name = pad(name, 8)
                        Else
                            name = Microsoft.VisualBasic.Left(name, 8)
                        End If
                        If (name <> .nameString) Then
                            .nameString = name
                            .nameArray = StringToByteArray(name)
                            changeFlag = True
                        End If
                    End If
                Case COL_SCALE
                    If Single.TryParse(text, value) AndAlso (value <> .scaleValue) Then
                        .scaleValue = value
                        .scaleArray = SingleToByteArray(value)
                        changeFlag = True
                    End If
                Case COL_OFFSET
                    If Single.TryParse(text, value) AndAlso (value <> .offsetValue) Then
                        .offsetValue = value
                        .offsetArray = SingleToByteArray(value)
                        changeFlag = True
                    End If
            End Select
        End With

        If (changeFlag = True) Then
            WriteDataExpander()
            ' The data acquisition channel list shows the expander names.
            If frmDataAcquisitionChannel.Visible Then frmDataAcquisitionChannel.updateValues()
        End If
        ' Puts the stored (padded, formatted or restored) values back into the row.
        setupFlag = True
        dataGrid(COL_NAME, row).Value = Trim(dataExpander(row).nameString)
        dataGrid(COL_SCALE, row).Value = dataExpander(row).scaleValue.ToString("F3")
        dataGrid(COL_OFFSET, row).Value = dataExpander(row).offsetValue.ToString("F3")
        setupFlag = False
    End Sub

End Class
