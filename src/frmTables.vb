''' <summary>
''' Edits the RPM and load breakpoint arrays in two one-row grids, Grid(0) for load and Grid(1) for
''' RPM, and on apply resamples every stored table onto the new breakpoints. frmTables_Load copies
''' arrayData's breakpoints into the ...New arrays. SetupWindow shows them and snapshots them,
''' together with every table, into the ...Old arrays. Cell edits, add/multiply, smooth and the
''' auto-fill buttons change only the ...New arrays, through AdjustRpm and AdjustLoad, which require
''' strictly increasing values. "Apply the changes" copies the new breakpoints into arrayData, then
''' reSample interpolates each table from the old snapshot at the new breakpoints and writes it
''' back, and updateLables refreshes the other open windows.
''' </summary>
Public Class frmTables
    ''' <summary>
    ''' Index into saveWindow for this form; it is set to 15 in New, and frmActivated sets
    ''' windowWithFocus to the same value.
    ''' </summary>
    Private windowNumber As Integer
    ''' <summary>
    ''' Stays True until SetupWindow has laid out the form; Resize and GridFocus do nothing while it
    ''' is set, so events raised during construction never touch grids that are not yet positioned
    ''' or filled.
    ''' </summary>
    Private setupFlag As Boolean = True
    ''' <summary>
    ''' Each grid's Tag is its index, which the shared event handlers read to tell the two grids
    ''' apart.
    ''' </summary>
    Private Grid(2) As MyOtherDataGridView
    Private GridLabel(2) As Label
    ''' <summary>
    ''' Lowest and highest selected column indices, filled by FindMaxMinSelectedRegion; the edit,
    ''' add/multiply and smooth paths apply their change to every column in this inclusive range.
    ''' </summary>
    Private selectedColMax As Integer
    Private selectedColMin As Integer
    ''' <summary>
    ''' Index of the grid that last got focus; ModifyGrid and Smooth act on this grid.
    ''' </summary>
    Private gridWithFocus As Integer

    Private frameBox(2) As MyFrameBox
    Private frameLabel(4) As Label
    Private frameText(4) As MyTextBox
    Private RpmButton, LoadButton As Button
    Private myButton(1) As Button
    ''' <summary>
    ''' Last index of rpmArrayNew and loadArrayNew (24 and 25), set in setupLoadMaxMin; the
    ''' auto-fill buttons use it as their number of steps.
    ''' </summary>
    Private rpmIndex, loadIndex As Integer


    ''' <summary>
    ''' loadArray has 26 entries kept in ECU units, and rpmArray has 25 entries in RPM. The ...Old
    ''' copies are the snapshot that reSample interpolates from; the ...New copies are what the
    ''' grids edit.
    ''' </summary>
    Private loadArrayOld(25), rpmArrayOld(24) As Single
    Private loadArrayNew(25), rpmArrayNew(24) As Single
    ''' <summary>
    ''' Snapshots are indexed (rpm, load) with load ascending, which is the reverse of the load
    ''' order in arrayData's raw tables; setupReSample flips the order on copy and reSample flips it
    ''' back on write.
    ''' </summary>
    Private fuelAngleOld(24, 25) As Single
    Private fuelArrayPrimaryOld(24, 25) As Single
    Private ignitionArrayPrimaryOld(24, 25) As Single
    Private desiredArrayPrimaryOld(24, 25) As Single

    Private fuelArraySecondaryOld(24, 25) As Single
    Private ignitionArraySecondaryOld(24, 25) As Single
    Private desiredArraySecondaryOld(24, 25) As Single

    ''' <summary>
    ''' Each value is both the Tag of the matching fix-table button and the index passed to
    ''' reSample; reSampleAll runs them in order from 0 to 6.
    ''' </summary>
    Private Const FIX_TABLE_INDEX_FUEL_PRIMARY As Integer = 0
    Private Const FIX_TABLE_INDEX_FUEL_SECONDARY As Integer = 1

    Private Const FIX_TABLE_INDEX_IGNITION_PRIMARY As Integer = 2
    Private Const FIX_TABLE_INDEX_IGNITION_SECONDARY As Integer = 3

    Private Const FIX_TABLE_INDEX_TARGET_LAMBDA_PRIMARY As Integer = 4
    Private Const FIX_TABLE_INDEX_TARGET_LAMBDA_SECONDARY As Integer = 5

    ''' <summary>
    ''' Has no button, so only reSampleAll resamples this table.
    ''' </summary>
    Private Const FIX_TABLE_INDEX_FUEL_ANGLE As Integer = 6

    Private fixTableButton(5) As Button
    Private fixTableFrame As MyFrameBox

    ''' <summary>
    ''' Every breakpoint change sets it and either bottom button clears it; "Apply the changes"
    ''' resamples the tables only when it is set.
    ''' </summary>
    Private needToChangeTablesFlag As Boolean

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        SetupFrame()
        Me.Text = "Table Setup"
        Me.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        windowNumber = 15
    End Sub

    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' 15 is this form's windowNumber; frmDeactivate resets both this value and the frmMain
        ' call to 0.
        windowWithFocus = 15
        frmMain.SetupAddMultSmooth(15)
    End Sub

    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        SaveFormPosition()
        windowWithFocus = 0
        frmMain.SetupAddMultSmooth(0)
    End Sub

    ''' <summary>
    ''' With overrideDisposeFlag set, the close is cancelled and the form is only hidden, which
    ''' keeps this instance; shown with ShowDialog it closes, as that only hides it and ends the
    ''' dialog. open is cleared only for user closes.
    ''' </summary>
    Private Sub frmFormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If e.CloseReason = CloseReason.UserClosing Then
            saveWindow(windowNumber).open = False
        End If
        'always save the state so we can minimize/maximize with main form
        saveWindow(windowNumber).windowState = Me.WindowState
        If overrideDisposeFlag = True And Not Me.Modal Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub

    Public Sub SetupWindow()
        saveWindow(windowNumber).open = True
        ' Saved bounds are restored only while the form is in Normal state; the saved window state
        ' is applied afterwards.
        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
            Me.Width = saveWindow(windowNumber).width
            Me.Height = saveWindow(windowNumber).height
        End If
        Me.WindowState = saveWindow(windowNumber).windowState
        ' Cleared before MoveGridFrame, which lays out the grids only when setupFlag is False.
        setupFlag = False
        MoveGridFrame()

        ' Index 0 fills the load grid and index 1 the RPM grid; LoadData(0) also re-derives the
        ' load display type and refreshes the auto-fill min/max boxes.
        For loadRpmArray As Integer = 0 To 1
            LoadData(loadRpmArray)
        Next
        Me.Visible = True

        ' Must run after frmTables_Load has filled the ...New arrays, because it copies them and
        ' the current tables into the ...Old snapshot that an apply resamples from.
        setupReSample()
    End Sub

    Public Sub SaveFormPosition() 'called by frmMain when the program is closing but could be called by others.
        ' Only Normal-state bounds are stored, so a maximized or minimized size never overwrites
        ' the saved ones.
        If Me.WindowState = FormWindowState.Normal Then
            saveWindow(windowNumber).top = Me.Top
            saveWindow(windowNumber).left = Me.Left
            saveWindow(windowNumber).width = Me.Width
            saveWindow(windowNumber).height = Me.Height
        End If
    End Sub

    Private Sub frmTables_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim i As Integer

        ' Copies the live breakpoints into the editable arrays before SetupWindow displays and
        ' snapshots them. These loops run to arrayData's bounds, so those arrays must not be
        ' longer than rpmArrayNew (25) and loadArrayNew (26).
        For i = 0 To UBound(arrayData.rpmArray)
            rpmArrayNew(i) = arrayData.rpmArray(i)
        Next

        For i = 0 To UBound(arrayData.loadArray)
            loadArrayNew(i) = arrayData.loadArray(i)
        Next

        Call SetupWindow()

        ' Filling the grids on load does not count as a change.
        needToChangeTablesFlag = False
    End Sub

    Private Sub frmAnalog_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Resize events raised while the form is being built arrive with setupFlag True and are
        ' ignored.
        If setupFlag = False Then
            MoveGridFrame()
        End If
    End Sub

    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        SaveFormPosition()
        Me.Refresh()
    End Sub

    Private Sub SetupFrame()
        Dim left As Single = 5
        Dim top As Single = 5
        Dim right As Single
        Dim bottom As Single
        Dim i, j As Integer

        right = Me.ClientSize.Width - 10
        bottom = Me.ClientSize.Height - 10
        For i = 0 To 1
            Grid(i) = New MyOtherDataGridView
            Me.Controls.Add(Grid(i))
            Grid(i).Visible = True
            Grid(i).Tag = i
            Grid(i).RowCount = 1
            Grid(i).MyUnitFlag = 4 ' START OFF in DEGREES
            GridLabel(i) = New Label
            If i = 0 Then
                ' The load grid gets one column per second-dimension entry of the fuel table, and
                ' the RPM grid one per first-dimension entry, so fuel.raw is indexed (rpm, load).
                Grid(i).ColumnCount = UBound(arrayData.fuel.raw, 2) + 1
                GridLabel(i).Text = "Load Index"
                GridLabel(i).Font = New Font("Arial", fontSize8, FontStyle.Regular)
                ' MyTypeFlag picks how the grid shows load. LoadData repeats the same selection,
                ' so a change of load type is picked up when the data is reloaded.
                Select Case engineData.loadType
                    Case LOAD_TYPE_TPS
                        Grid(i).MyTypeFlag = 0
                    Case LOAD_TYPE_MAP
                        If engineData.systemPressureType = 0 Then
                            Grid(i).MyTypeFlag = 4 'set for gauge
                        Else
                            Grid(i).MyTypeFlag = 5 'set for absolute
                        End If
                    Case LOAD_TYPE_MAF
                        Grid(i).MyTypeFlag = 7
                End Select
            Else
                Grid(i).ColumnCount = UBound(arrayData.fuel.raw, 1) + 1
                GridLabel(i).Text = "RPM Index"
                GridLabel(i).Font = New Font("Arial", fontSize8, FontStyle.Regular)
                Grid(i).MyTypeFlag = 3
            End If
            Me.Controls.Add(GridLabel(i))
        Next

        For i = 0 To 1
            ' All three handlers are shared by both grids and read the sender's Tag to find which
            ' grid raised the event.
            AddHandler Grid(i).GotFocus, AddressOf GridFocus
            AddHandler Grid(i).CellBeginEdit, AddressOf GridCellBeginEdit
            AddHandler Grid(i).CellEndEdit, AddressOf GridCellEndEdit
        Next

        Dim k As Integer
        For k = 0 To 1
            With Grid(k)
                For j = 0 To .ColumnCount - 1
                    .Columns(j).Name = "X"
                    .Columns(j).SortMode = DataGridViewColumnSortMode.NotSortable
                    .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                    ' MAF load uses two decimals and the other cases one. LoadData and AdjustRpm
                    ' write RPM text already formatted with no decimals.
                    If engineData.loadType = LOAD_TYPE_MAF Then
                        .Columns(j).DefaultCellStyle.Format = "F2"
                        .Item(j, 0).Style.Format = "F2"
                    Else
                        .Columns(j).DefaultCellStyle.Format = "F1"
                        .Item(j, 0).Style.Format = "F1"
                    End If
                    .Item(j, 0).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .Item(j, 0).Style.BackColor = Color.Aquamarine
                Next
                ' A whole column can be selected from its header; with a single row, the selected
                ' column range is all that FindMaxMinSelectedRegion measures.
                .SelectionMode = DataGridViewSelectionMode.ColumnHeaderSelect
                .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                .RowHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            End With
        Next

        frameBox(0) = New MyFrameBox
        frameBox(0).Text = "Auto Fill RPM Array "
        frameBox(0).Font = New Font("Arial", fontSize8, FontStyle.Regular)
        Me.Controls.Add(frameBox(0))

        For i = 0 To 1
            frameLabel(i) = New Label
            frameText(i) = New MyTextBox
        Next

        frameLabel(0).Text = "Min RPM"
        frameLabel(0).Font = New Font("Arial", fontSize8, FontStyle.Regular)
        frameLabel(1).Text = "Max RPM"
        frameLabel(1).Font = New Font("Arial", fontSize8, FontStyle.Regular)
        ' The RPM boxes take whole numbers from 0 to 25000; the load boxes get their format and
        ' limits in setupLoadMaxMin.
        For i = 0 To 1
            With frameText(i)
                .myFormat = "F0"
                .myMinValue = 0
                .myMaxValue = 25000
                .Text = .myValue.ToString(.myFormat)
                .TextAlign = HorizontalAlignment.Center
                .Width = 60
            End With
            frameBox(0).Controls.Add(frameText(i))
            frameBox(0).Controls.Add(frameLabel(i))
        Next

        RpmButton = New Button
        RpmButton.Text = "Go"
        RpmButton.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        frameBox(0).Controls.Add(RpmButton)
        AddHandler RpmButton.Click, AddressOf RpmButtonClick

        ' Tag 0 is apply and Tag 1 is discard; both are handled by myButtonClick.
        For i = 0 To UBound(myButton)
            myButton(i) = New Button
            Me.Controls.Add(myButton(i))
            With myButton(i)
                .Tag = i
                .Width = 150
                .TextAlign = ContentAlignment.MiddleCenter
                AddHandler .Click, AddressOf myButtonClick
            End With
        Next
        myButton(0).Text = "Apply the changes"
        myButton(1).Text = "Do NOT apply the changes"

        frameBox(1) = New MyFrameBox
        frameBox(1).Text = "Auto Fill Load Array "
        frameBox(1).Font = New Font("Arial", fontSize8, FontStyle.Regular)
        Me.Controls.Add(frameBox(1))

        For i = 2 To 3
            frameLabel(i) = New Label
            frameText(i) = New MyTextBox
        Next
        frameLabel(2).Text = "Min Load"
        frameLabel(2).Font = New Font("Arial", fontSize8, FontStyle.Regular)
        frameLabel(3).Text = "Max Load"
        frameLabel(3).Font = New Font("Arial", fontSize8, FontStyle.Regular)

        LoadButton = New Button
        LoadButton.Text = "Go"
        LoadButton.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        frameBox(1).Controls.Add(LoadButton)
        AddHandler LoadButton.Click, AddressOf LoadButtonClick

        ' Runs here while the ...New arrays are still empty; LoadData(0) in SetupWindow calls it
        ' again after frmTables_Load has filled them.
        Call setupLoadMaxMin()

        For i = 2 To 3
            frameBox(1).Controls.Add(frameText(i))
            frameBox(1).Controls.Add(frameLabel(i))
        Next


        fixTableFrame = New MyFrameBox
        Me.Controls.Add(fixTableFrame)
        With fixTableFrame
            .Text = "Adjust existing tables based on new RPM/Load values. (linear interpolation)"
        End With

        ' Six buttons with tags 0 to 5 matching the FIX_TABLE_INDEX constants; the fuel angle
        ' table (6) has no button.
        For i = 0 To UBound(fixTableButton)
            fixTableButton(i) = New Button
            fixTableFrame.Controls.Add(fixTableButton(i))
            With fixTableButton(i)
                .Width = 180
                .Font = New Font("Arial", fontSize8, FontStyle.Regular)
                .Tag = i
                AddHandler .Click, AddressOf fixTableButtonClick
            End With
        Next

        fixTableButton(FIX_TABLE_INDEX_FUEL_PRIMARY).Text = "Primary Fuel"
        fixTableButton(FIX_TABLE_INDEX_FUEL_SECONDARY).Text = "Secondary Fuel"
        fixTableButton(FIX_TABLE_INDEX_IGNITION_PRIMARY).Text = "Primary Ignition"
        fixTableButton(FIX_TABLE_INDEX_IGNITION_SECONDARY).Text = "Secondary Ignition"
        fixTableButton(FIX_TABLE_INDEX_TARGET_LAMBDA_PRIMARY).Text = "Primary Target Lambda/AFR"
        fixTableButton(FIX_TABLE_INDEX_TARGET_LAMBDA_SECONDARY).Text = "Secondary Target Lambda/ARF"

        ' The frame and its buttons are built and laid out, but stay hidden.
        fixTableFrame.Visible = False

        moveForm()

    End Sub

    Private Sub moveForm()
        ' Everything here is placed relative to Grid(1)'s bottom, so it must run after the grids
        ' are positioned; MoveGridFrame calls it last.
        frameBox(0).Size = New Point(160, 150)
        frameBox(1).Size = New Point(160, 150)
        frameBox(0).Location = New Point(10, Grid(1).Bottom + 10)
        frameBox(1).Location = New Point(frameBox(0).Right + 10, Grid(1).Bottom + 10)
        fixTableFrame.Location = New Point(frameBox(1).Right + 10, frameBox(1).Top)

        ' Fits three 180-pixel button columns with 10-pixel gaps plus margins, and two rows.
        fixTableFrame.Size = New Point(fixTableButton(0).Width * 3 + 40, 50 + fixTableButton(0).Height * 2)
        fixTableButton(FIX_TABLE_INDEX_FUEL_PRIMARY).Location = New Point(10, 20)
        fixTableButton(FIX_TABLE_INDEX_FUEL_SECONDARY).Location = New Point(10, fixTableButton(0).Bottom + 10)
        fixTableButton(FIX_TABLE_INDEX_IGNITION_PRIMARY).Location = New Point(fixTableButton(0).Right + 10, fixTableButton(0).Top)
        fixTableButton(FIX_TABLE_INDEX_IGNITION_SECONDARY).Location = New Point(fixTableButton(0).Right + 10, fixTableButton(2).Bottom + 10)
        fixTableButton(FIX_TABLE_INDEX_TARGET_LAMBDA_PRIMARY).Location = New Point(fixTableButton(2).Right + 10, fixTableButton(2).Top)
        fixTableButton(FIX_TABLE_INDEX_TARGET_LAMBDA_SECONDARY).Location = New Point(fixTableButton(2).Right + 10, fixTableButton(4).Bottom + 10)

        frameLabel(0).Location = New Point(10, 20 + LabelToTextBoxOffset)
        frameLabel(1).Location = New Point(10, 60 + LabelToTextBoxOffset)
        frameText(0).Location = New Point(90, 20)
        frameText(1).Location = New Point(90, 60)

        frameLabel(2).Location = New Point(10, 20 + LabelToTextBoxOffset)
        frameLabel(3).Location = New Point(10, 60 + LabelToTextBoxOffset)
        frameText(2).Location = New Point(90, 20)
        frameText(3).Location = New Point(90, 60)

        LoadButton.Width = 60
        RpmButton.Width = 60
        ' Both Go buttons use the same coordinates but sit in different frame boxes, so each lands
        ' at the bottom of its own frame.
        LoadButton.Location = New Point(50, 100)
        RpmButton.Location = New Point(50, 100)

        myButton(0).Location = New Point(frameBox(1).Right + 10, frameBox(1).Top + 30)
        myButton(1).Location = New Point(myButton(0).Left, myButton(0).Bottom + 20)

    End Sub

    Private Sub myButtonClick(ByVal sender As Object, ByVal e As EventArgs)
        Select Case CInt(CType(sender, Button).Tag)
            Case 0
                ' Nothing is resampled when no breakpoint changed. Either way the change flag ends
                ' up cleared and the form closes, or is only hidden as FormClosing decides.
                If needToChangeTablesFlag = True Then
                    needToChangeTablesFlag = False
                    reSampleAll()
                End If
            Case 1
                needToChangeTablesFlag = False
        End Select
        Me.Close()
    End Sub

    Private Sub RpmButtonClick(ByVal sender As Object, ByVal e As EventArgs)
        ' rpmIndex is 24, so 25 evenly spaced values are written. Example: min 500 and max 12500
        ' give a step of 12000 / 24 = 500, producing 500, 1000, … 12500.
        Dim newIndex As Integer = Me.rpmIndex
        Dim newRpm, newRpmMin, newRpmMax, rpmAdjust As Single
        Dim j As Integer

        newRpmMin = frameText(0).myValue
        newRpmMax = frameText(1).myValue

        ' Requiring max > min keeps the step positive, so the filled values strictly increase.
        If newRpmMax > newRpmMin Then
            rpmAdjust = (newRpmMax - newRpmMin) / newIndex
            For j = 0 To newIndex
                newRpm = newRpmMin + rpmAdjust * j
                ' The increasing check is overridden because columns are written left to right,
                ' and each new value would otherwise be compared with the old value still in the
                ' column to its right.
                AdjustRpm(newRpm, j, 1, True)
            Next
            needToChangeTablesFlag = True
        Else
            frmMain.myMsgBox("Max must be greater than min!", myMsgBoxType.Ok)
        End If

    End Sub

    Private Sub LoadButtonClick(ByVal sender As Object, ByVal e As EventArgs)
        ' loadIndex is 25, so 26 values are written in display units, and AdjustLoad converts each
        ' one to ECU units. Example: min 0 and max 250 give a step of 250 / 25 = 10.
        Dim newIndex As Integer = Me.loadIndex
        Dim newLoad, newLoadMin, newLoadMax, loadAdjust As Single
        Dim j As Integer

        newLoadMin = frameText(2).myValue
        newLoadMax = frameText(3).myValue

        If newLoadMax > newLoadMin Then
            loadAdjust = (newLoadMax - newLoadMin) / newIndex
            For j = 0 To newIndex
                newLoad = newLoadMin + loadAdjust * j
                AdjustLoad(newLoad, j, 0, True)
            Next
            needToChangeTablesFlag = True
        Else
            frmMain.myMsgBox("Max must be greater than min!", myMsgBoxType.Ok)
        End If
    End Sub

    Private Sub GridFocus(ByVal sender As Object, ByVal e As EventArgs)
        Dim i, index As Integer
        Dim pGrid As MyOtherDataGridView
        If setupFlag = False Then
            pGrid = sender
            index = CInt(pGrid.Tag)
            ' Clearing the other grid's selection ties the selected column range to the grid that
            ' ModifyGrid and Smooth will act on.
            For i = 0 To 1
                If i <> index Then
                    Grid(i).ClearSelection()
                End If
            Next
            gridWithFocus = index
        End If
    End Sub

    Private Sub MoveGridFrame()
        Dim gridWidth As Single = 160
        Dim gridLabelHeight As Single = 71
        Dim gridFrameMaxWidth As Single
        Dim gridFrameLeftOffset As Single
        Dim i, j As Integer

        gridFrameLeftOffset = (Me.ClientSize.Width - gridWidth * 4) / 2

        Dim x, y As Single
        x = 10
        y = 10

        If gridFrameLeftOffset < 10 Then gridFrameLeftOffset = 10

        If setupFlag = False Then
            For i = 0 To 1
                ' The grids are stacked at y = 40 and y = 141, each with its label centred just
                ' above it.
                Grid(i).Location = New Point(10, 40 + (gridLabelHeight + 30) * i)
                Grid(i).Width = Me.ClientSize.Width - 40
                ' Three header heights leave room for the header row plus the single data row.
                Grid(i).Height = Grid(0).ColumnHeadersHeight * 3
                x = Me.ClientSize.Width / 2 - GridLabel(i).Width / 2
                y = Grid(i).Top - GridLabel(i).Height
                GridLabel(i).Location = New Point(x, y)
                ' The grid width minus 25 is shared by the columns and the row header using
                ' integer division, with a 42-pixel minimum. Example: a 1000-pixel Grid(0) with 26
                ' columns gives 975 \ 27 = 36, which is raised to 42.
                gridFrameMaxWidth = (Grid(i).Width - 25) \ (Grid(i).ColumnCount + 1)
                If gridFrameMaxWidth < 42 Then gridFrameMaxWidth = 42
                Grid(i).RowHeadersWidth = gridFrameMaxWidth
                For j = 0 To Grid(i).ColumnCount - 1
                    Grid(i).Columns(j).Width = gridFrameMaxWidth
                Next
            Next
        End If
        moveForm()
    End Sub

    Public Sub LoadData(ByVal index As Integer) 'global
        Dim col As Integer
        ' The load grid's display type is re-derived from engineData.loadType on every load, and
        ' setupLoadMaxMin refreshes the auto-fill boxes from the current ...New arrays.
        If index = 0 Then
            Dim oldFlag As Byte = Grid(0).MyTypeFlag
            Select Case engineData.loadType
                Case LOAD_TYPE_TPS
                    Grid(0).MyTypeFlag = 0
                Case LOAD_TYPE_MAP
                    If engineData.systemPressureType = 0 Then
                        Grid(0).MyTypeFlag = 4 'set for gauge
                    Else
                        Grid(0).MyTypeFlag = 5 'set for absolute
                    End If
                Case LOAD_TYPE_MAF
                    Grid(0).MyTypeFlag = 7
            End Select
            Grid(0).Refresh()
            setupLoadMaxMin()
        End If

        With Grid(index)
            For col = 0 To .ColumnCount - 1
                If index = 0 Then
                    Select Case engineData.loadType
                        Case LOAD_TYPE_TPS
                            ' Load is kept in ECU units and converted to display units only for
                            ' showing it; CInt rounds the stored Single first.
                            .Item(col, 0).Value = EcuUnitsToPercent(CInt(loadArrayNew(col))).ToString("F1")
                        Case LOAD_TYPE_MAP
                            .Item(col, 0).Value = EcuUnitsToPressure(CInt(loadArrayNew(col))).ToString("F1")
                        Case LOAD_TYPE_MAF
                            .Item(col, 0).Value = EcuUnitsToGramsPerRev(CInt(loadArrayNew(col))).ToString("F2")
                    End Select
                Else
                    .Item(col, 0).Value = rpmArrayNew(col).ToString("F0")
                End If
            Next
        End With
    End Sub

    Private Sub GridCellBeginEdit(ByVal sender As Object, ByVal e As DataGridViewCellCancelEventArgs)
        Dim col, i As Integer
        Dim dataGrid As MyOtherDataGridView
        dataGrid = sender
        i = dataGrid.Tag
        ' The selected column range is captured when editing starts, and GridCellEndEdit applies
        ' the typed value across that range. If nothing is selected, the previous range is kept.
        FindMaxMinSelectedRegion(i)
    End Sub

    Private Sub GridCellEndEdit(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
        Dim value, myValue As Single
        Dim j As Integer
        Dim i As Integer
        Dim dataGrid As MyOtherDataGridView
        dataGrid = sender
        j = dataGrid.Tag
        ' An edit ended with Esc is dropped without changing any array.
        If Grid(j).myEscKeyPressedFlag = False Then

            ' myValue is the column's current value in display units, used as the fallback below.
            Select Case j
                Case 0
                    Select Case engineData.loadType
                        Case LOAD_TYPE_TPS
                            myValue = EcuUnitsToPercent(CInt(loadArrayNew(e.ColumnIndex)))
                        Case LOAD_TYPE_MAP
                            myValue = EcuUnitsToPressure(CInt(loadArrayNew(e.ColumnIndex)))
                        Case LOAD_TYPE_MAF
                            myValue = EcuUnitsToGramsPerRev(CInt(loadArrayNew(e.ColumnIndex)))
                    End Select
                Case 1
                    myValue = rpmArrayNew(e.ColumnIndex)
            End Select
            With Grid(j)
                Try
                    ' If the cell content cannot be converted to Single, the column's current
                    ' value is used instead.
                    value = .Item(e.ColumnIndex, e.RowIndex).Value
                Catch
                    value = myValue
                End Try

                Select Case j
                    Case 0
                        ' Every column in the range captured at edit start gets the same typed
                        ' value, and each one goes through its own increasing check against its
                        ' neighbours.
                        For i = selectedColMin To selectedColMax
                            AdjustLoad(value, i, j)
                        Next
                        needToChangeTablesFlag = True
                    Case 1
                        For i = selectedColMin To selectedColMax
                            AdjustRpm(value, i, j)
                        Next
                        needToChangeTablesFlag = True
                End Select
            End With 'grid 

        End If
    End Sub

    Private Sub updateLables()
        ' Only windows that are visible are refreshed.
        If frmSetup.Visible = True Then frmSetup.setupStaged()
        If frmMain.frmFuelGrid.Visible = True Then
            frmMain.frmFuelGrid.updateLoadRpmLables()
            frmMain.frmFuelGrid.LoadData()
        End If
        If frmMain.frmIgnitionGrid.Visible = True Then
            frmMain.frmIgnitionGrid.updateLoadRpmLables()
            frmMain.frmIgnitionGrid.LoadData()
        End If
        If frmMain.frmDesiredLambdaGrid.Visible = True Then
            frmMain.frmDesiredLambdaGrid.updateLoadRpmLables()
            frmMain.frmDesiredLambdaGrid.LoadData()
        End If
        If frmFuelAngle.Visible = True Then
            frmFuelAngle.setupGrids()
        End If

        If frm3DFuelPlot.Visible = True Then
            frm3DFuelPlot.DrawSurface()
            frm3DFuelPlot.Refresh()
        End If
        If frm3DIgnitionPlot.Visible = True Then
            frm3DIgnitionPlot.DrawSurface()
            frm3DIgnitionPlot.Refresh()
        End If
    End Sub

    Private Sub FindMaxMinSelectedRegion(ByVal index As Integer)
        Dim cellCount, i As Integer
        Dim j As Integer
        Dim col As Integer
        ' With one row, selected cells differ only by column, so the lowest and highest column
        ' index describe the whole selection. Example: selected columns 7, 3 and 5 give
        ' selectedColMin 3 and selectedColMax 7.
        cellCount = Grid(index).GetCellCount(DataGridViewElementStates.Selected)
        ' When nothing is selected, the previous range stays as it was.
        If cellCount <> 0 Then
            selectedColMax = Grid(index).SelectedCells.Item(0).ColumnIndex
            selectedColMin = Grid(index).SelectedCells.Item(0).ColumnIndex
            If cellCount >= 2 Then
                For j = 1 To cellCount - 1
                    col = Grid(index).SelectedCells.Item(j).ColumnIndex
                    If selectedColMax < col Then selectedColMax = col
                    If selectedColMin > col Then selectedColMin = col
                Next
            End If
        End If
    End Sub

    Public Sub ModifyLocalGrid(ByVal index As Integer, ByVal add As Single, ByVal mult As Single)
        Dim i As Integer
        Dim value As Single
        FindMaxMinSelectedRegion(index)
        For i = selectedColMin To selectedColMax
            ' Each selected column becomes value × mult + add, in display units for load. Example:
            ' 2000 with mult 1 and add 250 becomes 2250. Columns are updated left to right with
            ' the check on, so each one is compared with already-updated columns on its left and
            ' old values on its right.
            value = (Grid(index)(i, 0).Value) * mult + add
            Select Case index
                Case 0
                    AdjustLoad(value, i, index)
                Case 1
                    AdjustRpm(value, i, index)
                Case Else
                    MsgBox("Unknown Gird")
            End Select
        Next
        needToChangeTablesFlag = True
    End Sub

    Public Sub ModifyGrid(ByVal add As Single, ByVal mult As Single)
        ' ModifyGrid and Smooth are the public entry points and act on whichever grid last had
        ' focus.
        ModifyLocalGrid(gridWithFocus, add, mult)
    End Sub

    Public Sub Smooth()
        SmoothLocalGrid(gridWithFocus)
    End Sub

    Private Sub SmoothLocalGrid(ByVal index As Integer)
        Dim count, i As Integer
        Dim mult, sMax, sMin, value As Single

        FindMaxMinSelectedRegion(index)
        ' count is the column span of the selection; a single selected column gives 0, and then
        ' nothing changes.
        count = selectedColMax - selectedColMin
        If count <> 0 Then
            sMax = Grid(index)(selectedColMax, 0).Value
            sMin = Grid(index)(selectedColMin, 0).Value
            ' Values are placed on a straight line between the two end columns. Example: columns 2
            ' to 6 holding 1000 and 3000 give a step of 2000 / 4 = 500, producing 1000, 1500,
            ' 2000, 2500 and 3000.
            mult = (sMax - sMin) / (count)
            For i = selectedColMin To selectedColMax
                value = sMin + mult * (i - selectedColMin)
                Select Case index
                    Case 0
                        ' The check is overridden because columns are rewritten left to right, and
                        ' a new value may still sit above its not-yet-updated right-hand
                        ' neighbour.
                        AdjustLoad(value, i, index, True)
                    Case 1
                        AdjustRpm(value, i, index, True)
                    Case Else
                        MsgBox("Unknown Grid SmoothLocalGrid (Tables)")
                End Select
            Next
            needToChangeTablesFlag = True
        End If
    End Sub

    Private Sub AdjustRpm(ByVal value As Single, ByVal col As Integer, ByVal index As Integer, Optional ByVal overRideCheckFlag As Boolean = False)

        Dim newRpmArray As Boolean = False
        Dim newRpm As Single

        newRpm = value
        ' RPM is clamped to 0–30000 before the check.
        If newRpm > 30000 Then newRpm = 30000
        If newRpm < 0 Then newRpm = 0

        ' The value must lie strictly between its neighbours; the first column is checked only
        ' against the next one and the last only against the previous one. Example: neighbours
        ' 2000 and 3000 accept 2500 but reject 3000 and 3500.
        If col = 0 Then
            If newRpm < rpmArrayNew(col + 1) Then newRpmArray = True
        ElseIf col = UBound(rpmArrayNew) Then
            If newRpm > rpmArrayNew(col - 1) Then newRpmArray = True
        Else
            If newRpm < rpmArrayNew(col + 1) And newRpm > rpmArrayNew(col - 1) Then newRpmArray = True
        End If

        ' overRideCheckFlag skips the check for the auto-fill and smooth paths, which write whole
        ' runs of columns.
        If newRpmArray = True Or overRideCheckFlag = True Then
            rpmArrayNew(col) = newRpm
        Else
            frmMain.myMsgBox("Values must be increasing", myMsgBoxType.Ok)
        End If
        ' The cell is always rewritten from rpmArrayNew, so a rejected value is replaced on screen
        ' by the stored one.
        Grid(index)(col, 0).Value = rpmArrayNew(col).ToString("F0")

    End Sub

    Private Sub AdjustLoad(ByVal value As Single, ByVal col As Integer, ByVal index As Integer, Optional ByVal overRideCheckFlag As Boolean = False)
        Dim loadOK As Boolean = False
        Dim newLoad, temp As Single
        temp = value
        ' The input is in display units for the current load type. It is clamped to that type's
        ' range (MAP 0–400, TPS and MAF 0–100) and converted to ECU units, where the increasing
        ' check is made.
        Select Case engineData.loadType
            Case LOAD_TYPE_MAP
                If temp > 400 Then temp = 400
                If temp < 0 Then temp = 0
                newLoad = PressureToEcuUnits(temp)
            Case LOAD_TYPE_TPS
                If temp > 100 Then temp = 100
                If temp < 0 Then temp = 0
                newLoad = PercentToEcuUnits(temp)
            Case LOAD_TYPE_MAF
                If temp > 100 Then temp = 100
                If temp < 0 Then temp = 0
                newLoad = GramsPerRevToEcuUnits(temp)
            Case Else
                MsgBox("Unknown loadType")
        End Select

        ' Same strictly increasing rule as AdjustRpm, but compared in ECU units.
        If col = 0 Then
            If newLoad < loadArrayNew(col + 1) Then loadOK = True
        ElseIf col = UBound(loadArrayNew) Then
            If newLoad > loadArrayNew(col - 1) Then loadOK = True

        Else
            If newLoad < loadArrayNew(col + 1) And newLoad > loadArrayNew(col - 1) Then loadOK = True
        End If

        If loadOK = True Or overRideCheckFlag = True Then
            Select Case engineData.loadType
                Case LOAD_TYPE_MAP
                    loadArrayNew(col) = newLoad
                    ' The cell shows the stored ECU value converted back to display units, not the
                    ' typed text.
                    Grid(index)(col, 0).Value = Format(EcuUnitsToPressure(CInt(loadArrayNew(col))), "F1")
                Case LOAD_TYPE_TPS
                    loadArrayNew(col) = newLoad
                    Grid(index)(col, 0).Value = Format(EcuUnitsToPercent(CInt(loadArrayNew(col))), "F1")
                Case LOAD_TYPE_MAF
                    loadArrayNew(col) = newLoad
                    Grid(index)(col, 0).Value = Format(EcuUnitsToGramsPerRev(CInt(loadArrayNew(col))), "F2")
            End Select
        Else
            frmMain.myMsgBox("Values must be increasing", myMsgBoxType.Ok)
        End If

    End Sub

    Private Sub menuSmooth_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuSmooth.Click
        Smooth()
    End Sub

    Private Sub setupLoadMaxMin()
        Dim i As Integer
        ' The RPM boxes show the first and last RPM breakpoints; 24 is the last index of
        ' rpmArrayNew.
        frameText(0).myValue = rpmArrayNew(0)
        frameText(1).myValue = rpmArrayNew(24)

        For i = 0 To 1
            With frameText(i)
                .Text = .myValue.ToString(.myFormat)
            End With
        Next

        loadIndex = UBound(loadArrayNew)
        rpmIndex = UBound(rpmArrayNew)

        Select Case engineData.loadType
            Case LOAD_TYPE_TPS
                ' The load boxes show the first and last load breakpoints converted from ECU units
                ' to display units.
                frameText(3).myValue = EcuUnitsToPercent(loadArrayNew(loadIndex))
                frameText(2).myValue = EcuUnitsToPercent(loadArrayNew(0))
            Case LOAD_TYPE_MAP
                frameText(3).myValue = EcuUnitsToPressure(loadArrayNew(loadIndex))
                frameText(2).myValue = EcuUnitsToPressure(loadArrayNew(0))
            Case LOAD_TYPE_MAF
                frameText(3).myValue = EcuUnitsToGramsPerRev(loadArrayNew(loadIndex))
                frameText(2).myValue = EcuUnitsToGramsPerRev(loadArrayNew(0))
        End Select

        ' The load boxes' format and maximum follow the load type and match the clamps in
        ' AdjustLoad.
        For i = 2 To 3
            With frameText(i)
                Select Case engineData.loadType
                    Case LOAD_TYPE_TPS
                        .myFormat = "F1"
                        .myMaxValue = 100
                    Case LOAD_TYPE_MAP
                        .myFormat = "F1"
                        .myMaxValue = 400
                    Case LOAD_TYPE_MAF
                        .myFormat = "F2"
                        .myMaxValue = 100
                End Select
                .myMinValue = 0
                .Text = .myValue.ToString(.myFormat)
                .Width = 60
                .TextAlign = HorizontalAlignment.Center
            End With
        Next

    End Sub

    Private Sub setupReSample()
        Dim i, j, max As Integer
        ' The breakpoint snapshot is copied from the ...New arrays, so they must already hold the
        ' live breakpoints.
        For i = 0 To UBound(loadArrayNew)
            loadArrayOld(i) = loadArrayNew(i)
        Next

        For i = 0 To UBound(rpmArrayNew)
            rpmArrayOld(i) = rpmArrayNew(i)
        Next

        max = UBound(arrayData.fuel.raw, 2)

        For i = 0 To UBound(arrayData.fuel.raw, 1)
            For j = 0 To max
                ' The load axis is reversed on copy: raw column max − j becomes snapshot column j,
                ' so the snapshot runs in ascending load order like loadArrayOld. Example: with
                ' max 25, raw column 25 becomes snapshot column 0.
                fuelArrayPrimaryOld(i, j) = arrayData.fuel.raw(i, max - j)
                ignitionArrayPrimaryOld(i, j) = arrayData.ignition.raw(i, max - j)
                desiredArrayPrimaryOld(i, j) = arrayData.desiredLambda.raw(i, max - j)
                fuelArraySecondaryOld(i, j) = arrayData.fuelSwapped(i, max - j)
                ignitionArraySecondaryOld(i, j) = arrayData.ignitionSwapped(i, max - j)
                desiredArraySecondaryOld(i, j) = arrayData.desiredLambdaSwapped(i, max - j)
                ' The fuel angle table has one value per RPM; it is repeated across every load
                ' column so that the same 2-D interp can be used on it.
                fuelAngleOld(i, j) = engineData.fuelAngleArray(i)
            Next
        Next

    End Sub

    Private Sub reSampleAll()
        frmMain.Cursor = Cursors.WaitCursor

        Dim passFlag As Boolean
        Dim i As Integer

        ' The new breakpoints go into arrayData and are written before any table is resampled; the
        ' fuel angle resample reads arrayData.loadArray(0).
        For i = 0 To UBound(arrayData.rpmArray)
            arrayData.rpmArray(i) = rpmArrayNew(i)
        Next

        For i = 0 To UBound(arrayData.loadArray)
            arrayData.loadArray(i) = loadArrayNew(i)
        Next
        WriteTableArrays()

        passFlag = True

        ' Tables are resampled in constant order from 0 to 6. After the first failure passFlag
        ' stays False, and reSample is not called for the remaining tables.
        For i = 0 To 6
            If passFlag = True Then
                passFlag = reSample(i)
            End If
        Next

        ' One message covers any failure, and updateLables runs either way.
        If passFlag = False Then
            frmMain.myMsgBox("An error occured in the resample process. Check your data!", myMsgBoxType.Critical)
        End If

        updateLables()

        frmMain.Cursor = Cursors.Default

    End Sub

    Private Function reSample(ByVal index As Integer) As Boolean 'returns pass fail
        Dim i, j, max As Integer
        Dim temp, fuel As Single
        Dim errMsg As String
        Dim success As Boolean
        max = UBound(arrayData.fuel.raw, 2)
        ' For each pair of new breakpoints, the old table is interpolated at that point. The
        ' result is stored at raw column max − j, which undoes the load flip made in
        ' setupReSample.
        For i = 0 To UBound(rpmArrayOld)
            For j = 0 To UBound(loadArrayOld)
                Select Case index
                    Case FIX_TABLE_INDEX_FUEL_PRIMARY
                        temp = interp(rpmArrayOld, loadArrayOld, fuelArrayPrimaryOld, rpmArrayNew(i), loadArrayNew(j))
                        ' CByte rounds to the nearest whole value and raises OverflowException for
                        ' results outside 0–255.
                        arrayData.fuel.raw(i, max - j) = CByte(temp)
                    Case FIX_TABLE_INDEX_FUEL_SECONDARY
                        temp = interp(rpmArrayOld, loadArrayOld, fuelArraySecondaryOld, rpmArrayNew(i), loadArrayNew(j))
                        arrayData.fuelSwapped(i, max - j) = CByte(temp)
                    Case FIX_TABLE_INDEX_IGNITION_PRIMARY
                        temp = interp(rpmArrayOld, loadArrayOld, ignitionArrayPrimaryOld, rpmArrayNew(i), loadArrayNew(j))
                        arrayData.ignition.raw(i, max - j) = CByte(temp)
                    Case FIX_TABLE_INDEX_IGNITION_SECONDARY
                        temp = interp(rpmArrayOld, loadArrayOld, ignitionArraySecondaryOld, rpmArrayNew(i), loadArrayNew(j))
                        arrayData.ignitionSwapped(i, max - j) = CByte(temp)
                    Case FIX_TABLE_INDEX_TARGET_LAMBDA_PRIMARY
                        temp = interp(rpmArrayOld, loadArrayOld, desiredArrayPrimaryOld, rpmArrayNew(i), loadArrayNew(j))
                        arrayData.desiredLambda.raw(i, max - j) = CByte(temp)
                    Case FIX_TABLE_INDEX_TARGET_LAMBDA_SECONDARY
                        temp = interp(rpmArrayOld, loadArrayOld, desiredArraySecondaryOld, rpmArrayNew(i), loadArrayNew(j))
                        arrayData.desiredLambdaSwapped(i, max - j) = CByte(temp)
                End Select
            Next
            If index = FIX_TABLE_INDEX_FUEL_ANGLE Then
                ' Every load column of fuelAngleOld holds the same value, so the load passed here
                ' does not change the result; only the RPM interpolation matters. CInt then rounds
                ' it.
                fuel = interp(rpmArrayOld, loadArrayOld, fuelAngleOld, rpmArrayNew(i), arrayData.loadArray(0))
                engineData.fuelAngleArray(i) = CInt(fuel)
            End If
        Next

        errMsg = ""
        success = False

        ' Each table is written back by its own routine, and reSampleAll checks the returned
        ' Boolean. The secondary tables share WritePrimarySecondaryArrays, called with 0 for fuel,
        ' 1 for ignition and 2 for target lambda.
        Select Case index
            Case FIX_TABLE_INDEX_FUEL_PRIMARY
                errMsg = "Primary Fuel"
                success = WriteFuelArray(0, UBound(arrayData.fuel.raw, 2), 0, UBound(arrayData.fuel.raw, 1))
            Case FIX_TABLE_INDEX_FUEL_SECONDARY
                errMsg = "Secondary Fuel"
                success = WritePrimarySecondaryArrays(False, 0)
            Case FIX_TABLE_INDEX_IGNITION_PRIMARY
                errMsg = "Primary Ignition"
                success = WriteIgnitionArray(0, UBound(arrayData.ignition.raw, 2), 0, UBound(arrayData.ignition.raw, 1))
            Case FIX_TABLE_INDEX_IGNITION_SECONDARY
                errMsg = "Secondary Ignition"
                success = WritePrimarySecondaryArrays(False, 1)
            Case FIX_TABLE_INDEX_TARGET_LAMBDA_PRIMARY
                errMsg = "Primary Target Lambda/AFR"
                success = WriteDesiredLambdaArray(0, UBound(arrayData.desiredLambda.raw, 2), 0, UBound(arrayData.desiredLambda.raw, 1))
            Case FIX_TABLE_INDEX_TARGET_LAMBDA_SECONDARY
                errMsg = "Secondary Target Lambda/AFR"
                success = WritePrimarySecondaryArrays(False, 2)
            Case FIX_TABLE_INDEX_FUEL_ANGLE
                errMsg = "Fuel Angle"
                success = WriteFuelAngleArrays()

        End Select

        Return success
    End Function

    ''' <summary>
    ''' Bilinear interpolation on a table indexed (rpm, load): it interpolates along RPM on the two
    ''' load columns that bracket newLoad, then between those two results along load. Both
    ''' breakpoint arrays must be ascending.
    ''' </summary>
    Private Function interp(ByVal rpmArray() As Single, ByVal loadArray() As Single, _
      ByVal xArray(,) As Single, ByVal newRpm As Single, ByVal newLoad As Single) As Single
        ' interpolate between 4 nearest points
        Dim pass1, pass2 As Single
        Dim y1, y2 As Single
        Dim x1, x2 As Single
        Dim xIndex1, xIndex2 As Integer
        Dim yIndex1, yIndex2 As Integer
        Dim i As Integer
        Dim searchFlag As Boolean
        Dim debugFlag As Boolean
        Dim outValue As Single = 0
        xIndex1 = 0
        xIndex2 = 0
        searchFlag = False
        debugFlag = False

        ' The loop keeps the last breakpoint not above newRpm, so xIndex1 and xIndex2 bracket it.
        ' Below the first breakpoint both indices stay 0; at or above the last, xIndex2 is pulled
        ' back to xIndex1, so the edge value is held rather than extrapolated.
        For i = 0 To UBound(rpmArray)
            If newRpm >= rpmArray(i) Then
                xIndex1 = i
                xIndex2 = i + 1
            End If
        Next

        If xIndex2 > UBound(rpmArray) Then
            xIndex2 = xIndex1
        End If

        yIndex1 = 0
        yIndex2 = 0
        For i = 0 To UBound(loadArray)
            If newLoad >= loadArray(i) Then
                yIndex1 = i
                yIndex2 = i + 1
            End If
        Next

        If yIndex2 > UBound(loadArray) Then
            yIndex2 = yIndex1
        End If

        If searchFlag = True Then
            Debug.Print("")
            Debug.Print(newRpm & " " & newLoad)
            Debug.Print(rpmArray(xIndex1) & " " & rpmArray(xIndex2))
            Debug.Print(loadArray(yIndex1) & " " & loadArray(yIndex2))
        End If
        ' pass2 is the RPM interpolation on the upper load column, yIndex2.
        y1 = xArray(xIndex1, yIndex2)
        y2 = xArray(xIndex2, yIndex2)
        x1 = rpmArray(xIndex1)
        x2 = rpmArray(xIndex2)
        ' Equal x values occur only at the edges, where both indices are the same; the edge value
        ' is used there and no division by zero happens.
        If x2 = x1 Then
            pass2 = y1
        Else
            ' Example: breakpoints 1000 and 2000 holding 10 and 20, at 1500 RPM: 10 + (20 − 10) /
            ' 1000 × 500 = 15.
            pass2 = y1 + (y2 - y1) / (x2 - x1) * (newRpm - x1)
        End If
        If searchFlag = True Then
            Debug.Print("V1 " & y1 & " " & y2 & " " & x1 & "  " & x2 & " " & pass2)
        End If

        ' pass1 is the same RPM interpolation on the lower load column, yIndex1.
        y1 = xArray(xIndex1, yIndex1)
        y2 = xArray(xIndex2, yIndex1)
        x1 = rpmArray(xIndex1)
        x2 = rpmArray(xIndex2)
        If x2 = x1 Then
            pass1 = y1
        Else
            pass1 = y1 + (y2 - y1) / (x2 - x1) * (newRpm - x1)
        End If
        If searchFlag = True Then
            Debug.Print("V2 " & y1 & " " & y2 & " " & x1 & "  " & x2 & " " & pass1)
        End If

        x1 = loadArray(yIndex1)
        x2 = loadArray(yIndex2)
        If x2 = x1 Then
            outValue = pass2
        Else
            ' Linear along load from pass2 at loadArray(yIndex2) towards pass1 at
            ' loadArray(yIndex1). Example: pass1 15 at load 40, pass2 25 at load 60, newLoad 50:
            ' 25 + (15 − 25) / (40 − 60) × (50 − 60) = 25 − 5 = 20.
            outValue = pass2 + (pass1 - pass2) / (x1 - x2) * (newLoad - x2)
        End If
        If searchFlag = True Then
            Debug.Print(x1 & " " & x2)
            Debug.Print(pass2 & " " & pass1 & " " & outValue)
        End If
        Return outValue
    End Function

    Private Sub fixTableButtonClick(ByVal sender As Object, ByVal e As EventArgs)
        ' Tag holds the FIX_TABLE_INDEX value. Only that one table is resampled and written,
        ' without copying the new breakpoints into arrayData and without calling updateLables.
        Dim index As Integer = CType(sender, Button).Tag
        reSample(index)
    End Sub

End Class
