' Shows the lambda long-term correction factors as a grid of percentages, with one column per rpm
' index and one row per load index. It marks the live operating point in two ways: the four lookup
' cells are painted red, and a cross is drawn at the interpolated rpm/load position. When staging
' is enabled it also draws the staged-region border. The buttons reload the factors, reset them,
' or fold them into the base fuel table, either for the whole table or for the selected rectangle.
' Those selection actions rely on FindMaxMinSelectedRegion to fill the selectedRow/Col fields
' first. cursorCurrent remembers which cells are painted red so that updateCursor can restore them
' before it highlights new ones.
Option Explicit On

Public Class frmLambdaArray
    ''' <summary>
    ''' Set once SetupWindow has sized the grid; GridMove does nothing until then, so Resize events
    ''' raised during construction are ignored.
    ''' </summary>
    Private gridSetupFlag As Boolean
    ''' <summary>
    ''' Index into saveWindow for this form's stored geometry and open state; it is the same value
    ''' written to windowWithFocus on activation.
    ''' </summary>
    Private windowNumber As Integer
    ''' <summary>
    ''' While True, HighlightGrid leaves cell colours unchanged.
    ''' </summary>
    Private setupFlag As Boolean

    Public WithEvents Grid As New MyDataGridView
    ''' <summary>
    ''' Lookup indexes of the cells currently painted red; updateCursor compares them with the live
    ''' indexes to decide whether to repaint.
    ''' </summary>
    Private cursorCurrent As New cursorDataType
    ''' <summary>
    ''' Grid-client position of the operating-point cross, computed by updateCursorDot and drawn by
    ''' Grid_Paint; -10 keeps the cross out of view.
    ''' </summary>
    Private cursorDotX As Single
    Private cursorDotY As Single
    Private PenB2 As New System.Drawing.Pen(System.Drawing.Color.Blue, 2)

    Private drawStagedBordersFlag As Boolean
    ''' <summary>
    ''' Element 0 is the left end of the horizontal staged line and element 1 is the x of the
    ''' vertical line; stagedBorderY holds the horizontal line's y and the vertical line's bottom.
    ''' </summary>
    Private stagedBorderX(1) As Single
    Private stagedBorderY(1) As Single
    Private stagedBorderDrawRpmLine As Boolean
    Private stagedBorderDrawLoadLine As Boolean
    Private PenBlack2 As New System.Drawing.Pen(System.Drawing.Color.Black, 2)

    ''' <summary>
    ''' Bounding rectangle of the selected cells, as filled by FindMaxMinSelectedRegion; rows are
    ''' load indexes and columns are rpm indexes.
    ''' </summary>
    Private selectedRowMax As Integer
    Private selectedRowMin As Integer
    Private selectedColMax As Integer
    Private selectedColMin As Integer

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        windowNumber = 27
        Me.Controls.Add(Grid)

    End Sub

    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' Matches windowNumber. Deactivate clears it back to 0.
        windowWithFocus = 27
        ' Resyncs cursorCurrent to the live lookup indexes and paints them red without first
        ' restoring the old cells.
        cursorCurrent.loadIndexLow = realTimeData.lookupLoad1
        cursorCurrent.loadIndexHigh = realTimeData.lookupLoad2
        cursorCurrent.rpmIndexLow = realTimeData.lookupRpm1
        cursorCurrent.rpmIndexHigh = realTimeData.lookupRpm2
        If Grid.RowCount > 0 And Grid.ColumnCount > 0 Then
            HighlightGrid(cursorCurrent, False)
        End If

    End Sub

    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        windowWithFocus = 0
    End Sub

    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' The open flag is cleared only for a user-initiated close, so windows closed on
        ' application shutdown reopen next time.
        If e.CloseReason = CloseReason.UserClosing Then
            saveWindow(windowNumber).open = False
        End If
        saveWindow(windowNumber).windowState = Me.WindowState
        ' When overrideDisposeFlag is set, the close is cancelled and the form is only hidden, so
        ' this instance can be shown again with SetupWindow.
        If overrideDisposeFlag Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub
    Public Sub SetupWindow()
        saveWindow(windowNumber).open = True
        ' Saved bounds are applied only in the Normal state; the saved window state is applied
        ' afterwards, so a maximized form still keeps its restore size.
        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
            Me.Width = saveWindow(windowNumber).width
            Me.Height = saveWindow(windowNumber).height
        End If
        Me.WindowState = saveWindow(windowNumber).windowState
        Me.Visible() = True

        PictureBox1.Height = 77
        PictureBox1.Width = 77

        Label1.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        SetupLoadLabels()
        Dim i As Integer
        With Grid
            .ReadOnly = True
            ' rpmPoints and loadPoints are last indexes, not counts, so the +1 gives one column
            ' per rpm point and one row per load point.
            .ColumnCount = arrayData.rpmPoints + 1
            .RowCount = arrayData.loadPoints + 1

            For i = 0 To .ColumnCount - 1
                .Columns(i).Name = arrayData.rpmLabels(i)
                .Columns(i).SortMode = DataGridViewColumnSortMode.NotSortable
                .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                .Columns(i).DefaultCellStyle.Format = "F2"
            Next i
            .SelectionMode = DataGridViewSelectionMode.ColumnHeaderSelect
            .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .RowHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            ' LoadData must run before gridSetupFlag is set and GridMove is called, so column
            ' sizing sees the filled grid.
            LoadData()
            PictureBox1.Visible = True
            gridSetupFlag = True
            GridMove()
            .Visible = True
            Me.Visible = True
        End With
        setupFlag = True
        SetupFrame()
        setupFlag = False

        ' LoadData has just overwritten every cell's background, so the current lookup cells are
        ' re-highlighted here.
        HighlightGrid(cursorCurrent, False)

    End Sub
    Public Sub LoadData()
        Dim i As Integer
        Dim j As Integer
        Dim cor As Single
        With Grid
            ' The title shows which array the ECU reports as active, based on a bit in the status
            ' word.
            If (realTimeData.systemStatus1 And SYSTEM_STATUS_SECONDARY_ARRAY_BIT) = SYSTEM_STATUS_SECONDARY_ARRAY_BIT Then
                Me.Text = "Secondary - Closed Loop Lambda Control - Long Term Factor (%)"
            Else
                Me.Text = "Primary - Closed Loop Lambda Control - Long Term Factor (%)"
            End If
            ' Grid.Item takes (column, row), so i walks rpm indexes and j walks load indexes,
            ' matching the (rpm, load) order of the data arrays.
            For i = 0 To Grid.ColumnCount - 1
                For j = 0 To Grid.RowCount - 1

                    ' A flag of 255 is what EnableDisableLtf writes when disabling a cell; such
                    ' cells show "--" instead of a number.
                    If arrayData.lambdaCorrectionFlagArray(i, j) = 255 Then
                        .Item(i, j).Value = "--"
                    Else
                        ' Each raw step is 0.2 percent around 100. For example, raw 5 gives
                        ' (1000+10)/10 = 101.0 and raw -25 gives (1000-50)/10 = 95.0.
                        cor = (1000 + arrayData.lambdaCorrectionArray(i, j) * 2) / 10.0
                        .Item(i, j).Value = cor.ToString("F1")
                    End If

                    ' Cell colours are copied from the fuel table, which also erases any red
                    ' cursor highlight.
                    .Item(i, j).Style.BackColor = arrayData.fuel.backgroundColor(i, j)

                    .Item(i, j).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .Item(i, j).Style.Format = "F1"
                Next j
            Next i
        End With

    End Sub
    Public Sub SaveFormPosition()
        ' Bounds are stored only in the Normal state so that minimized or maximized sizes never
        ' overwrite the restore size.
        If Me.WindowState = FormWindowState.Normal Then
            saveWindow(windowNumber).top = Me.Top
            saveWindow(windowNumber).left = Me.Left
            saveWindow(windowNumber).width = Me.Width
            saveWindow(windowNumber).height = Me.Height
        End If
    End Sub
    ''' <summary>
    ''' Both this handler and frmGrid_ResizeEnd run on ResizeEnd, and each saves the position.
    ''' </summary>
    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        SaveFormPosition()
        Me.Refresh()
    End Sub

    Private Sub SetupFrame()

    End Sub

    Private Sub frmGrid_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        GridMove()
    End Sub
    Private Sub frmGrid_ResizeBegin(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeBegin
        ' The rotated legend is hidden while the user drags, then shown again in
        ' frmGrid_ResizeEnd.
        PictureBox1.Visible = False
    End Sub
    Private Sub frmGrid_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        PictureBox1.Visible = True
        SaveFormPosition()
    End Sub

    Private Sub GridMove()
        If gridSetupFlag = False Then
            Exit Sub
        End If
        PictureBox1.Location = New Point(0, 20)
        With Grid
            If .ColumnCount <> 0 Then
                .Location = New Point(20, 20)
                ' The grid is 35 px narrower and 85 px shorter than the form, which leaves room
                ' for the RPM label above it and the button row below it.
                .Width = Me.Width - 35
                .Height = Me.Height - 60 - 25
                Label1.Location() = New Point(CInt(Me.Width / 2), 2)
                Label1.Text = "RPM"
                Label1.TextAlign = ContentAlignment.TopCenter

                Dim startLocation As Integer
                ' The buttons sit in a row 25 px above the client bottom, each placed 20 px right
                ' of the previous one.
                ReloadButton.Location() = New Point(20, Me.ClientRectangle.Height - 25)
                startLocation = ReloadButton.Left + ReloadButton.Width + 20
                ResetButton.Location() = New Point(startLocation, Me.ClientRectangle.Height - 25)

                startLocation = ResetButton.Left + ResetButton.Width + 20
                ApplyButton.Location() = New Point(startLocation, Me.ClientRectangle.Height - 25)

                ResetSelectedButton.Location() = New Point(ApplyButton.Right + 20, Me.ClientRectangle.Height - 25)
                ApplySelectedButton.Location() = New Point(ResetSelectedButton.Right + 20, Me.ClientRectangle.Height - 25)

                PictureBox1.Location() = New Point(3, CInt(Grid.Top + Grid.Height / 2 - PictureBox1.Height / 2))

                Dim gridWidth As Integer
                Dim i As Integer
                ' The width is split evenly across the data columns plus the row header. For
                ' example, a 885 px grid with 17 columns gives (885-25)\18 = 47 px; the result is
                ' never below 42 px.
                gridWidth = (Grid.Width - 25) \ (Grid.ColumnCount + 1)
                If gridWidth < 42 Then
                    gridWidth = 42
                End If
                Grid.RowHeadersWidth = gridWidth
                For i = 0 To Grid.ColumnCount - 1
                    Grid.Columns(i).Width = gridWidth
                Next i
            End If
        End With
    End Sub

    Private Sub PictureBox1_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PictureBox1.Paint
        Dim legend As String = ""
        ' The legend text follows the engine's load type and pressure unit; for any other load
        ' type it stays empty.
        Select Case engineData.loadType
            Case LOAD_TYPE_TPS
                legend = "TPS (%)"
            Case LOAD_TYPE_MAP
                If engineData.systemPressureType = 0 Then
                    legend = "MAP (psi)"
                Else
                    legend = "MAP (kPa)"
                End If
            Case LOAD_TYPE_MAF
                legend = "MAF LOAD (g/rev)"
        End Select


        ' The text is measured before the box is sized, and the width and height are swapped
        ' because the text is drawn rotated.
        Dim the_size As SizeF = _
            e.Graphics.MeasureString(legend, Label1.Font)
        PictureBox1.Width = CInt(the_size.Height)
        PictureBox1.Height = CInt(the_size.Width)

        ' Translate and rotate.
        e.Graphics.TranslateTransform(0, the_size.Width)
        ' The origin is moved down by the text length and then rotated -90 degrees, so the text
        ' reads bottom to top inside the box.
        e.Graphics.RotateTransform(-90)

        ' Draw the text.
        Using legendBrush As New SolidBrush(Me.ForeColor)
            e.Graphics.DrawString(legend, Label1.Font, _
                legendBrush, 0, 0)
        End Using

    End Sub

    Private Sub ReloadButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ReloadButton.Click
        Dim flag As Boolean
        ' The grid is refilled only if the read succeeded. The cursor is always forced to redraw,
        ' because LoadData repaints every cell background.
        flag = ReadAfrCorrectionArray()
        If flag Then
            LoadData()

        End If
        updateCursor(True)
    End Sub
    Private Sub ResetSelectedButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ResetSelectedButton.Click
        ' With no selection, only a message is shown and nothing is sent.
        If FindMaxMinSelectedRegion() Then
            Dim answer As myMsgBoxAnswer
            answer = frmMain.myMsgBox("Are you sure you want to" & vbCrLf & _
                                      "reset the Long Term Factors?", _
                                      myMsgBoxType.YesNo)
            If answer = myMsgBoxAnswer.Yes Then
                ' The arguments are the row (load) range first and then the column (rpm) range.
                ' After a successful reset the array is read back, so the grid shows the device's
                ' values.
                Dim flag = ResetLambdaCorrectionArray(selectedRowMin, selectedRowMax, selectedColMin, selectedColMax)
                If flag Then
                    flag = ReadAfrCorrectionArray()
                    If flag Then
                        LoadData()
                    End If
                End If
            End If
        Else
            frmMain.myMsgBox("Nothing Selected!", myMsgBoxType.Ok)

        End If
    End Sub

    Private Sub ResetButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ResetButton.Click

        Dim answer As myMsgBoxAnswer
        answer = frmMain.myMsgBox("Are you sure you want to" & vbCrLf & _
                                  "reset the Long Term Factors?", _
                                  myMsgBoxType.YesNo)
        If answer = myMsgBoxAnswer.Yes Then
            ' loadPoints and rpmPoints are the last indexes, so this covers the whole table.
            Dim flag = ResetLambdaCorrectionArray(0, arrayData.loadPoints, 0, arrayData.rpmPoints)
            If flag Then
                flag = ReadAfrCorrectionArray()
                If flag Then
                    LoadData()
                End If
            End If
        End If
    End Sub
    Private Sub ApplySelectedButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ApplySelectedButton.Click
        If FindMaxMinSelectedRegion() Then

            Dim answer As myMsgBoxAnswer
            answer = frmMain.myMsgBox("Are you sure you want to " & vbCrLf & _
            " apply the Long Term Factors " & vbCrLf & _
            " to the base fuel table?", _
                                      myMsgBoxType.YesNo)
            If answer = myMsgBoxAnswer.Yes Then

                For j As Integer = selectedRowMin To selectedRowMax
                    For i As Integer = selectedColMin To selectedColMax
                        ' The cell's factor is converted to a multiplier and applied to the fuel
                        ' value. For example, raw 5 means 101.0 percent, so a fuel value of 8.0
                        ' becomes 8.0 × 101.0 / 100 = 8.08.
                        arrayData.fuel.cal(i, j) = arrayData.fuel.cal(i, j) * ((1000 + arrayData.lambdaCorrectionArray(i, j) * 2.0) / 10.0) / 100
                        arrayData.fuel.raw(i, j) = FuelTimeToEcuUnits(arrayData.fuel.cal(i, j))
                    Next i
                Next j
                ' The fuel table is written first and only then are the selected factors reset, so
                ' a factor is cleared only after it has been folded into the fuel table. Each
                ' later step runs only if the previous one succeeded.
                Dim flag = WriteFuelArray(selectedRowMin, selectedRowMax, selectedColMin, selectedColMax)
                If flag Then
                    flag = ResetLambdaCorrectionArray(selectedRowMin, selectedRowMax, selectedColMin, selectedColMax)
                    If flag Then
                        flag = ReadAfrCorrectionArray()
                        If flag Then
                            flag = ReadFuelArray()
                            If flag Then
                                LoadData()
                                ' The fuel grid form is refreshed only when it is visible, since
                                ' it now holds stale values.
                                If frmMain.frmFuelGrid.Visible Then
                                    frmMain.frmFuelGrid.LoadData()
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Else
            frmMain.myMsgBox("Nothing Selected!", myMsgBoxType.Ok)

        End If
    End Sub
    Private Sub ApplyButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ApplyButton.Click

        Dim answer As myMsgBoxAnswer
        answer = frmMain.myMsgBox("Are you sure you want to " & vbCrLf & _
        " apply the Long Term Factors " & vbCrLf & _
        " to the base fuel table?", _
                                  myMsgBoxType.YesNo)
        If answer = myMsgBoxAnswer.Yes Then

            For j As Integer = 0 To arrayData.loadPoints
                For i As Integer = 0 To arrayData.rpmPoints
                    arrayData.fuel.cal(i, j) = arrayData.fuel.cal(i, j) * ((1000 + arrayData.lambdaCorrectionArray(i, j) * 2.0) / 10.0) / 100
                    arrayData.fuel.raw(i, j) = FuelTimeToEcuUnits(arrayData.fuel.cal(i, j))
                Next i
            Next j
            ' The upper bounds come from the fuel array's own dimensions: dimension 2 is load
            ' (rows) and dimension 1 is rpm (columns).
            Dim flag = WriteFuelArray(0, UBound(arrayData.fuel.raw, 2), 0, UBound(arrayData.fuel.raw, 1))
            If flag Then
                flag = ResetLambdaCorrectionArray(0, arrayData.loadPoints, 0, arrayData.rpmPoints)
                If flag Then
                    flag = ReadAfrCorrectionArray()
                    If flag Then
                        flag = ReadFuelArray()
                        If flag Then
                            LoadData()
                            If frmMain.frmFuelGrid.Visible Then
                                frmMain.frmFuelGrid.LoadData()
                            End If

                        End If
                    End If
                End If
            End If
        End If
    End Sub

    Public Sub updateCursor(Optional ByVal forceUpdataFlag As Boolean = False)
        Dim flag As Boolean
        ' A repaint is needed only if at least one of the four live lookup indexes differs from
        ' the stored ones, unless a forced update is requested.
        If cursorCurrent.loadIndexHigh = realTimeData.lookupLoad2 And cursorCurrent.loadIndexLow = realTimeData.lookupLoad1 _
            And cursorCurrent.rpmIndexHigh = realTimeData.lookupRpm2 And cursorCurrent.rpmIndexLow = realTimeData.lookupRpm1 Then
            flag = False
        Else
            flag = True
        End If
        If flag Or forceUpdataFlag Then
            ' The old cells are restored before cursorCurrent is overwritten; the two calls must
            ' stay in this order, or the previous red cells would remain.
            HighlightGrid(cursorCurrent, True)
            cursorCurrent.loadIndexLow = realTimeData.lookupLoad1
            cursorCurrent.loadIndexHigh = realTimeData.lookupLoad2
            cursorCurrent.rpmIndexLow = realTimeData.lookupRpm1
            cursorCurrent.rpmIndexHigh = realTimeData.lookupRpm2
            HighlightGrid(cursorCurrent, False)
        End If
        ' The cross is recomputed on every call, even when the cells did not change, because rpm
        ' and load move within a cell.
        updateCursorDot()

    End Sub
    Private Sub HighlightGrid(ByVal cursor As cursorDataType, ByVal backGroundFlag As Boolean)
        If setupFlag = False Then
            ' Layout is suspended around the four colour changes. Restored cells get
            ' FuelArrayMarkerColor(0) rather than their fuel-table colour.
            Me.SuspendLayout()
            If backGroundFlag Then
                Grid.Item(cursor.rpmIndexLow, cursor.loadIndexLow).Style.BackColor = FuelArrayMarkerColor(0)
                Grid.Item(cursor.rpmIndexHigh, cursor.loadIndexLow).Style.BackColor = FuelArrayMarkerColor(0)
                Grid.Item(cursor.rpmIndexLow, cursor.loadIndexHigh).Style.BackColor = FuelArrayMarkerColor(0)
                Grid.Item(cursor.rpmIndexHigh, cursor.loadIndexHigh).Style.BackColor = FuelArrayMarkerColor(0)
            Else
                Grid.Item(cursor.rpmIndexLow, cursor.loadIndexLow).Style.BackColor = Color.Red
                Grid.Item(cursor.rpmIndexHigh, cursor.loadIndexLow).Style.BackColor = Color.Red
                Grid.Item(cursor.rpmIndexLow, cursor.loadIndexHigh).Style.BackColor = Color.Red
                Grid.Item(cursor.rpmIndexHigh, cursor.loadIndexHigh).Style.BackColor = Color.Red
            End If
            Me.ResumeLayout()
        End If
    End Sub
    Private Sub Grid_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Grid.Paint
        ' The cross is two 10 px diagonal lines centred on the computed point, drawn only while
        ' the ECU is online.
        If ecuOnline Then
            e.Graphics.DrawLine(PenB2, cursorDotX - 5, cursorDotY - 5, cursorDotX + 5, cursorDotY + 5)
            e.Graphics.DrawLine(PenB2, cursorDotX - 5, cursorDotY + 5, cursorDotX + 5, cursorDotY - 5)
        End If
        If engineData.stagedEnable > 0 Then
            If drawStagedBordersFlag Then
                ' The horizontal line runs along the staged load row, and the vertical line rises
                ' from its right end to the bottom of the last load row.
                If stagedBorderDrawLoadLine Then
                    e.Graphics.DrawLine(PenBlack2, stagedBorderX(0), stagedBorderY(0), stagedBorderX(1), stagedBorderY(0))
                End If
                If stagedBorderDrawRpmLine Then
                    e.Graphics.DrawLine(PenBlack2, stagedBorderX(1), stagedBorderY(0), stagedBorderX(1), stagedBorderY(1))
                End If
            End If
        End If
    End Sub

    Private Sub updateCursorDot()
        ' Column and row sizes are read from index 2, so the grid needs at least three columns and
        ' three rows.
        Dim colWidth As Single = Grid.Columns(2).Width
        Dim rowHeight As Single = Grid.Rows(2).Height
        Dim x As Single = Grid.RowHeadersWidth + colWidth * (cursorCurrent.rpmIndexLow + 1)
        Dim y As Single = Grid.ColumnHeadersHeight + rowHeight * (cursorCurrent.loadIndexLow + 1)
        Dim cellRect As Rectangle
        ' The cell one right of and one below the low indexes is used when it exists; otherwise
        ' the low cell itself is used. In every branch x ends at the centre of column rpmIndexLow
        ' and y at the centre of row loadIndexLow+1.
        If cursorCurrent.rpmIndexLow + 1 < Grid.ColumnCount And cursorCurrent.loadIndexLow + 1 < Grid.RowCount Then
            cellRect = Grid.GetCellDisplayRectangle(cursorCurrent.rpmIndexLow + 1, cursorCurrent.loadIndexLow + 1, True)
            x = cellRect.Left + cellRect.Width - 3 * colWidth / 2
            y = cellRect.Top + cellRect.Height - rowHeight / 2

        ElseIf cursorCurrent.rpmIndexLow + 1 >= Grid.ColumnCount And cursorCurrent.loadIndexLow + 1 < Grid.RowCount Then
            ' In the last column there is no cell to the right, so the low cell's own centre is
            ' taken.
            cellRect = Grid.GetCellDisplayRectangle(cursorCurrent.rpmIndexLow, cursorCurrent.loadIndexLow + 1, True)
            x = cellRect.Left + cellRect.Width - 1 * colWidth / 2
            y = cellRect.Top + cellRect.Height - rowHeight / 2


        ElseIf cursorCurrent.rpmIndexLow + 1 < Grid.ColumnCount And cursorCurrent.loadIndexLow + 1 >= Grid.RowCount Then
            ' In the last row the cell above is used and half a row is added, which places y half
            ' a row below the grid's last row.
            cellRect = Grid.GetCellDisplayRectangle(cursorCurrent.rpmIndexLow + 1, cursorCurrent.loadIndexLow, True)
            x = cellRect.Left + cellRect.Width - 3 * colWidth / 2
            y = cellRect.Top + cellRect.Height + rowHeight / 2

        Else
            cellRect = Grid.GetCellDisplayRectangle(cursorCurrent.rpmIndexLow, cursorCurrent.loadIndexLow, True)
            x = cellRect.Left + cellRect.Width - 1 * colWidth / 2
            y = cellRect.Top + cellRect.Height + rowHeight / 2

        End If
        Dim rpmValue, basex1, basex2, xOffset As Single

        rpmValue = realTimeData.rpm.cal
        basex1 = arrayData.rpmArray(cursorCurrent.rpmIndexLow)
        basex2 = arrayData.rpmArray(cursorCurrent.rpmIndexHigh)
        ' The cross moves right by the fraction of the rpm gap. For example, with basex1 2000,
        ' basex2 2500 and 2250 rpm, it moves 0.5 × colWidth. Equal breakpoints leave it at the
        ' column centre.
        If basex1 = basex2 Then
            xOffset = 0
        Else
            xOffset = (rpmValue - basex1) / (basex2 - basex1) * colWidth
            ' GetCellDisplayRectangle with cutOverflow returns an empty rectangle for a cell that
            ' is scrolled out of view, and x is then pinned near the left edge.
            If cellRect.X = 0 Then
                xOffset = -x + 5
            End If
        End If
        x = x + xOffset

        Dim y2 As Single
        Dim y1 As Single
        Dim value As Single
        Dim yOffset As Single
        ' The live load is scaled by 10 or 100 so it is in the same units as loadArray.
        Select Case engineData.loadType
            Case LOAD_TYPE_TPS
                value = realTimeData.tps.cal * 10
            Case LOAD_TYPE_MAP
                value = realTimeData.map.cal * 100
            Case LOAD_TYPE_MAF
                value = realTimeData.mafLoad.cal * 100
        End Select
        ' Grid rows run in reverse of loadArray order, so a row index maps to the element counted
        ' from the array's end.
        y1 = arrayData.loadArray(UBound(arrayData.loadArray) - cursorCurrent.loadIndexLow)
        y2 = arrayData.loadArray(UBound(arrayData.loadArray) - cursorCurrent.loadIndexHigh)
        If y2 = y1 Then
            yOffset = -rowHeight
        Else
            ' The cross moves up by the fraction of the way from the low-index load value to the
            ' high-index one. For example, with y1 40, y2 60 and a value of 50, it moves
            ' -(−10/−20) = −0.5 rows. Equal values move it up one whole row.
            yOffset = -((value - y2) / (y1 - y2)) * rowHeight
        End If

        y = y + yOffset

        ' A reference cell that is not displayed puts the cross at -10, outside the drawn area.
        If cellRect.X < 2 Then
            cursorDotX = -10
        Else
            cursorDotX = x
        End If
        If cellRect.Y < 2 Then
            cursorDotY = -10
        Else
            cursorDotY = y
        End If

        If engineData.stagedEnable > 0 Then
            Dim xIndex As Integer
            Dim yIndex As Integer
            Dim rec As Rectangle
            ' A staged rpm index past the last breakpoint uses the last column instead and drops
            ' the vertical line; a staged load index past the end uses row 0 and drops the
            ' horizontal line.
            If engineData.stagedRpmIndex > UBound(arrayData.rpmArray) Then
                xIndex = engineData.stagedRpmIndex - 1
                stagedBorderDrawRpmLine = False
            Else
                stagedBorderDrawRpmLine = True
                xIndex = engineData.stagedRpmIndex
            End If
            If engineData.stagedLoadIndex > UBound(arrayData.loadArray) Then
                yIndex = 0
                stagedBorderDrawLoadLine = False
            Else
                stagedBorderDrawLoadLine = True
                yIndex = engineData.stagedLoadIndex
            End If
            rec = Grid.GetCellDisplayRectangle(xIndex, yIndex, True)
            ' If the staged corner cell is not displayed, no border is drawn.
            If rec.Height = 0 Or rec.Width = 0 Then
                drawStagedBordersFlag = False
            Else
                drawStagedBordersFlag = True
                ' The horizontal line starts left of the grid's data area and ends at the staged
                ' cell's left edge, at the bottom of the staged row.
                stagedBorderX(0) = Grid.Left - colWidth
                stagedBorderY(0) = rec.Y + rowHeight
                stagedBorderX(1) = rec.X
                If stagedBorderDrawRpmLine = False Then
                    ' When there is no vertical line, the horizontal line is extended by one
                    ' column so that it covers the last column.
                    stagedBorderX(1) = stagedBorderX(1) + colWidth
                End If
                If stagedBorderDrawLoadLine = False Then
                    stagedBorderY(0) = stagedBorderY(0) - rowHeight
                End If
                ' The vertical line ends at the bottom of the last load row, or at the grid bottom
                ' when that row is scrolled out of view.
                rec = Grid.GetCellDisplayRectangle(xIndex, UBound(arrayData.loadArray), True)
                If rec.Height = 0 Or rec.Width = 0 Then
                    stagedBorderY(1) = Grid.Bottom
                Else
                    stagedBorderY(1) = rec.Y + rowHeight
                End If
            End If
        End If
        ' The refresh triggers Grid_Paint, which draws the cross and the borders from the values
        ' just computed.
        Me.Refresh()

    End Sub

    Private Sub menuEnableLtf_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuEnableLtf.Click
        EnableDisableLtf(True)
    End Sub
    Private Sub menuDisableLtf_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuDisableLtf.Click
        EnableDisableLtf(False)
    End Sub

    Private Sub EnableDisableLtf(ByVal flag As Boolean)
        If FindMaxMinSelectedRegion() Then
            ' Disabling writes 255 to each selected cell's flag, which LoadData shows as "--";
            ' enabling writes 0.
            For j As Integer = selectedRowMin To selectedRowMax
                For i As Integer = selectedColMin To selectedColMax
                    If Not flag Then
                        arrayData.lambdaCorrectionFlagArray(i, j) = &HFF
                    Else
                        arrayData.lambdaCorrectionFlagArray(i, j) = 0
                    End If
                Next i
            Next j
        End If
        ' The flag array is written and the grid reloaded even when nothing is selected; in that
        ' case the flags are unchanged.
        WriteLambdaCorrectionFlagArray()
        LoadData()
    End Sub

    Private Function FindMaxMinSelectedRegion() As Boolean
        Dim col As Integer
        Dim i As Integer
        Dim row As Integer
        ' The result is the bounding rectangle of all selected cells, so a scattered selection
        ' also includes the unselected cells between them.
        Dim cellCount As Integer = Grid.GetCellCount(DataGridViewElementStates.Selected)
        Dim result As Boolean
        ' When nothing is selected, False is returned and the selected fields keep their values
        ' from the previous call.
        If cellCount = 0 Then
            result = False
        Else
            ' The bounds start at the first selected cell and are then widened by each of the
            ' other cells.
            selectedRowMax = Grid.SelectedCells(0).RowIndex
            selectedRowMin = Grid.SelectedCells(0).RowIndex
            selectedColMax = Grid.SelectedCells(0).ColumnIndex
            selectedColMin = Grid.SelectedCells(0).ColumnIndex
            result = True
        End If
        If cellCount >= 2 Then
            For i = 1 To cellCount - 1
                row = Grid.SelectedCells(i).RowIndex
                col = Grid.SelectedCells(i).ColumnIndex
                If selectedRowMax < row Then
                    selectedRowMax = row
                End If
                If selectedRowMin > row Then
                    selectedRowMin = row
                End If
                If selectedColMax < col Then
                    selectedColMax = col
                End If
                If selectedColMin > col Then
                    selectedColMin = col
                End If
            Next i
        End If
        Return result
    End Function

End Class
