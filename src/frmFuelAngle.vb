Option Explicit On

''' <summary>
''' Fuel injection angle against the rpm axis: engineData.fuelAngleArray, one point per rpm point.
''' Edits are sent with WriteFuelAngleArrays. While it has focus (window 50) it is the target of
''' the toolbar's add, multiply and smooth.
''' </summary>
Public Class frmFuelAngle
    Inherits System.Windows.Forms.Form

    Private windowNumber As Integer
    Private frame As MyFrameBox
    Private grid As MyOtherDataGridView

    ''' <summary>
    ''' Angles are stored in tenths of a degree over the 720 degree cycle, 0 to 7200.
    ''' </summary>
    Private Const MAX_ANGLE As Single = 720
    Private Const COLUMN_WIDTH As Integer = 42

    Private selectedColMax As Integer
    Private selectedColMin As Integer

    Public Sub New()
        Me.Text = "Fuel Angle"
        Me.FormBorderStyle = FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.HelpButton = True
        Me.StartPosition = FormStartPosition.Manual
        Me.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        windowNumber = frmFuelAngleWindowNumber

        frame = New MyFrameBox
        Me.Controls.Add(frame)
        frame.Text = "Fuel Angle (" & myDegChar & ") against RPM "
        frame.Location = New Point(10, 10)

        grid = New MyOtherDataGridView
        frame.Controls.Add(grid)
        With grid
            .RowCount = 1
            .RowHeadersVisible = False
            .ScrollBars = ScrollBars.None
            .AllowUserToResizeColumns = False
            .AllowUserToResizeRows = False
            .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .Location = New Point(10, 20)
            AddHandler .CellBeginEdit, AddressOf gridBeginEdit
            AddHandler .CellEndEdit, AddressOf gridEndEdit
        End With
    End Sub

    ''' <summary>
    ''' Window 50 is the focus code frmMain's add, multiply and smooth act on.
    ''' </summary>
    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        windowWithFocus = frmFuelAngleWindowNumber
        frmMain.SetupAddMultSmooth(frmFuelAngleWindowNumber)
    End Sub

    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        windowWithFocus = NO_FORM_WITH_FOCUS
        frmMain.SetupAddMultSmooth(0)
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
        setupGrids()
        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
        End If
        Me.WindowState = CType(saveWindow(windowNumber).windowState, FormWindowState)
        Me.Visible = True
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
    ''' Sizes the grid to the angle array, heads each column with its rpm point and loads the
    ''' angles. Runs again after frmTables resamples the rpm axis.
    ''' </summary>
    Public Sub setupGrids()
        Dim col As Integer

        With grid
            .ColumnCount = UBound(engineData.fuelAngleArray) + 1
            For col = 0 To .ColumnCount - 1
                .Columns(col).Width = COLUMN_WIDTH
                .Columns(col).SortMode = DataGridViewColumnSortMode.NotSortable
                .Columns(col).HeaderText = arrayData.rpmArray(col).ToString("F0")
                .Item(col, 0).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                .Item(col, 0).Style.BackColor = Color.Aquamarine
                .Item(col, 0).Value = EcuUnitsToAngle(engineData.fuelAngleArray(col)).ToString("F1")
            Next col
            .Size = New Size(.ColumnCount * COLUMN_WIDTH + 3, .ColumnHeadersHeight + .Rows(0).Height + 3)
            .ClearSelection()
        End With
        frame.Size = New Size(grid.Right + 10, grid.Bottom + 10)
        If Me.WindowState = FormWindowState.Normal Then
            Me.ClientSize = New Size(frame.Right + 10, frame.Bottom + 10)
        End If
    End Sub

    ''' <summary>
    ''' Stores an angle, held to 0 through 720 degrees, and shows the value kept. Nothing is sent;
    ''' callers write the array once afterwards.
    ''' </summary>
    Private Sub adjustValue(ByVal col As Integer, ByVal value As Single)
        If value > MAX_ANGLE Then value = MAX_ANGLE
        If value < 0 Then value = 0
        engineData.fuelAngleArray(col) = AngleToEcuUnits(value)
        grid(col, 0).Value = EcuUnitsToAngle(engineData.fuelAngleArray(col)).ToString("F1")
    End Sub

    ''' <summary>
    ''' The span from the lowest to the highest selected column; False when nothing is selected.
    ''' </summary>
    Private Function FindMaxMinSelectedRegion() As Boolean
        Dim cell As DataGridViewCell

        If grid.SelectedCells.Count = 0 Then Return False
        selectedColMin = grid.ColumnCount - 1
        selectedColMax = 0
        For Each cell In grid.SelectedCells
            selectedColMin = Math.Min(selectedColMin, cell.ColumnIndex)
            selectedColMax = Math.Max(selectedColMax, cell.ColumnIndex)
        Next
        Return True
    End Function

    Private Sub gridBeginEdit(ByVal sender As Object, ByVal e As DataGridViewCellCancelEventArgs)
        grid(e.ColumnIndex, 0).Style.BackColor = Color.White
        FindMaxMinSelectedRegion()
    End Sub

    ''' <summary>
    ''' The typed value goes to every column of the span recorded at CellBeginEdit, and the array is
    ''' sent once. Text that is not a number keeps the stored angle.
    ''' </summary>
    Private Sub gridEndEdit(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
        Dim col As Integer
        Dim value As Single

        grid(e.ColumnIndex, 0).Style.BackColor = Color.Aquamarine
        If grid.myEscKeyPressedFlag = False Then
            Try
                value = CSng(grid(e.ColumnIndex, 0).Value)
            Catch
                value = EcuUnitsToAngle(engineData.fuelAngleArray(e.ColumnIndex))
            End Try
            For col = selectedColMin To selectedColMax
                adjustValue(col, value)
            Next col
            WriteFuelAngleArrays()
        End If
    End Sub

    ''' <summary>
    ''' Toolbar add/multiply: each selected column becomes angle * mult + add. Nothing is sent
    ''' without a selection.
    ''' </summary>
    Public Sub ModifyGrid(ByVal add As Single, ByVal mult As Single)
        Dim col As Integer

        If FindMaxMinSelectedRegion() = True Then
            For col = selectedColMin To selectedColMax
                adjustValue(col, EcuUnitsToAngle(engineData.fuelAngleArray(col)) * mult + add)
            Next col
            WriteFuelAngleArrays()
        End If
    End Sub

    ''' <summary>
    ''' Toolbar smooth: a straight line between the two end columns of the selection. A single
    ''' column changes nothing.
    ''' </summary>
    Public Sub Smooth()
        Dim col As Integer
        Dim firstValue, slope As Single

        If FindMaxMinSelectedRegion() = True Then
            If selectedColMax > selectedColMin Then
                firstValue = EcuUnitsToAngle(engineData.fuelAngleArray(selectedColMin))
                slope = (EcuUnitsToAngle(engineData.fuelAngleArray(selectedColMax)) - firstValue) / (selectedColMax - selectedColMin)
                For col = selectedColMin To selectedColMax
                    adjustValue(col, firstValue + slope * (col - selectedColMin))
                Next col
                WriteFuelAngleArrays()
            End If
        End If
    End Sub

End Class
