' Editor window for one fuel compensation table. The constructor's type argument chooses MAP or
' barometer. An 8-column by 4-row factor grid sits beside a 4-entry TPS axis and an 8-entry
' pressure axis. All three are read from engineData.pComp(myIndex), and after edits the table is
' sent back with WriteCompB. A live panel shows the enable state, current factor, TPS and
' pressure. compALookup marks the four table cells that bracket the live operating point and
' places a cursor cross, which the grid's Paint handler draws. The first SetupWindow call builds
' the controls through SetupFrame; later calls only refresh captions and values.
Imports System.Math

Public Class frmCompB
 
    ''' <summary>
    ''' Index into the shared saveWindow array. The constructor sets it from the compensation type,
    ''' and it is used to save and restore position, window state and the open flag.
    ''' </summary>
    Private windowNumber As Integer

    ''' <summary>
    ''' True until SetupFrame has built the controls. SetupWindow uses it to build only once, and
    ''' compEnableCheckChanged ignores check changes while it is set.
    ''' </summary>
    Private setupFlag As Boolean
    ''' <summary>
    ''' Also the index into engineData.pComp, so every read and write of table data goes through
    ''' this value.
    ''' </summary>
    Private myIndex As Integer 'type flag - MAP or baro


    ''' <summary>
    ''' Index 0 holds the factor grid, 1 the TPS axis and 2 the pressure axis. SetupFrame positions
    ''' the three relative to each other.
    ''' </summary>
    Private frame(2) As MyFrameBox

    ''' <summary>
    ''' Declared WithEvents so the CellBeginEdit, CellEndEdit and Paint handlers below attach to it.
    ''' grid(column, row) shows pComp array(row, column).
    ''' </summary>
    Private WithEvents grid As MyOtherDataGridView
    Private WithEvents tpsGrid As MyOtherDataGridView
    Private WithEvents pressureGrid As MyOtherDataGridView
    Private compEnable As CheckBox

    ''' <summary>
    ''' Bounding rectangle of the current selection. The FindMaxMinSelectedRegion routines fill it
    ''' at edit start, and it is read at edit end and by the smoothing routines. When nothing is
    ''' selected it keeps its earlier values.
    ''' </summary>
    Private selectedRowMax As Integer
    Private selectedRowMin As Integer
    Private selectedColMax As Integer
    Private selectedColMin As Integer

    ''' <summary>
    ''' Holds one of the grid constants below. It is reset to NO_GRID on activation, so smoothing
    ''' reports no grid until a grid gains focus.
    ''' </summary>
    Private gridWithFocus As Byte 'keeps track of grid with focus - used to select smoothing


    ''' <summary>
    ''' Values stored in gridWithFocus. MAP_GRID marks the pressure axis grid for both compensation
    ''' types.
    ''' </summary>
    Private Const NO_GRID As Integer = 0
    Private Const MAIN_GRID As Integer = 1
    Private Const MAP_GRID As Integer = 2
    Private Const TPS_GRID As Integer = 3

    ''' <summary>
    ''' Row indexes in dataGrid. Column 0 holds the label set by updateDataGridText and column 1 the
    ''' live value from updateDataGridValues.
    ''' </summary>
    Private Const DATA_ROW_STATE As Integer = 0
    Private Const DATA_ROW_FACTOR As Integer = 1
    Private Const DATA_ROW_TPS As Integer = 2
    Private Const DATA_ROW_PRESSURE As Integer = 3

    Private dataGrid As simpleGrid

    ''' <summary>
    ''' Number formats for each grid. updateFrame sets them, and they are used whenever a cell is
    ''' rewritten from the stored array.
    ''' </summary>
    Private tpsFormat As String
    Private pressureFormat As String
    Private gridFormat As String

    ''' <summary>
    ''' Passed as the flag to adjustCompXYArray to choose the TPS axis (True) or the pressure axis
    ''' (False).
    ''' </summary>
    Const TPS_FLAG As Boolean = True
    Const MAP_FLAG As Boolean = False

    ''' <summary>
    ''' axisBackColor paints enabled axis grids. myColor is the factor grid colour, restored after
    ''' edits and after lookup marking.
    ''' </summary>
    Private axisBackColor As System.Drawing.Color
    Private myColor As System.Drawing.Color

    'auto fill frame
    Private afFrame As MyFrameBox
    ''' <summary>
    ''' Auto fill controls. Index 0 fills the pressure axis and index 1 the TPS axis; afText(0) is
    ''' the box labelled Max and afText(1) the box labelled Min.
    ''' </summary>
    Private afButton(2) As Button
    Private afLabel(2) As Label
    Private afText(2) As MyTextBox
    Private computeButton As Button

    ''' <summary>
    ''' Column (X, pressure) and row (Y, TPS) indexes of the four cells bracketing the live
    ''' operating point. compALookup sets them; HighlightGrid and updateCursorDot read them.
    ''' </summary>
    Private lookupX1 As Byte
    Private lookupX2 As Byte
    Private lookupY1 As Byte
    Private lookupY2 As Byte

    ''' <summary>
    ''' Live pressure and TPS in the same units as the axis arrays. They are kept so updateCursorDot
    ''' can interpolate the cross inside the bracketing cells.
    ''' </summary>
    Private pressureValue As Single
    Private tpsValue As Single
    Private xValue As Single
    Private yValue As Single

    ''' <summary>
    ''' Pixel position of the cross drawn by Grid_Paint. -10 places it outside the visible grid.
    ''' </summary>
    Private cursorDotX As Single
    Private cursorDotY As Single
    Private PenB2 As New System.Drawing.Pen(Color.Blue, 2)

    'flag for enable for current config
    Private myEnable As Boolean

    'type flag - MAP or baro
    Public Sub New(ByVal typeFlag As Byte)

        InitializeComponent()
        myIndex = typeFlag

        ' The type picks the saveWindow slot and the caption. Any other value leaves windowNumber
        ' at its default of 0.
        Select Case typeFlag
            Case COMP_BARO_TYPE
                windowNumber = SAVE_WINDOW_COMP_B_FUEL
                Text = "Barometer Compensation - Fuel (F: Baro)"

            Case COMP_MAP_TYPE
                windowNumber = SAVE_WINDOW_COMP_A_FUEL
                Text = "MAP Compensation - Fuel (F: MAP)"

            Case Else
                Text = "Unknow Comp Grid"
        End Select

        ' Marks the controls as not yet built; the first SetupWindow call builds them.
        setupFlag = True

    End Sub

    ''' <summary>
    ''' Both known types read the same shared fuel marker colour and background. resetColor and
    ''' SetupWindow call this before painting, so the current shared colour values are picked up.
    ''' </summary>
    Public Sub setupColors()
        Select Case myIndex
            Case COMP_MAP_TYPE
                myColor = FuelArrayMarkerColor(0)
                BackColor = FuelFormsBackGroundColor

            Case COMP_BARO_TYPE
                myColor = FuelArrayMarkerColor(0)
                BackColor = FuelFormsBackGroundColor

            Case Else
                myColor = Color.Aquamarine
                BackColor = SystemColors.Control
        End Select

        axisBackColor = Color.SkyBlue


    End Sub

    ''' <summary>
    ''' Publishes this window's slot in the shared windowWithFocus and clears gridWithFocus. A
    ''' smoothing command issued before any grid is clicked then shows the no-grid message.
    ''' </summary>
    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        Select Case myIndex
            Case COMP_MAP_TYPE
                windowWithFocus = SAVE_WINDOW_COMP_A_FUEL

            Case COMP_BARO_TYPE
                windowWithFocus = SAVE_WINDOW_COMP_B_FUEL

            Case Else
                MsgBox("unknown Case")
        End Select

        gridWithFocus = NO_GRID

    End Sub

    ''' <summary>
    ''' Clears the shared focus marker so no window is treated as focused while this one is
    ''' inactive.
    ''' </summary>
    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        windowWithFocus = NO_FORM_WITH_FOCUS

    End Sub

    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Only a close by the user marks the window as not open. Other close reasons leave open
        ' set, so the saved layout still lists it.
        If e.CloseReason = CloseReason.UserClosing Then
            saveWindow(windowNumber).open = False
        End If
        saveWindow(windowNumber).windowState = Me.WindowState
        ' With overrideDisposeFlag set, the close is cancelled and the form hidden. The same
        ' instance keeps its built controls, and a later SetupWindow only refreshes it.
        If overrideDisposeFlag Then
            e.Cancel = True
            Me.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Shows the window and fills it. Saved position is restored only in Normal state and the
    ''' client size is fixed at 810 by 220; after that the saved window state is applied.
    ''' </summary>
    Public Sub SetupWindow()

        saveWindow(windowNumber).open = True

        '    configure window
        If Me.WindowState = FormWindowState.Normal Then

            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
            Me.ClientSize = New System.Drawing.Point(810, 220)
        End If

        Me.WindowState = saveWindow(windowNumber).windowState

        Me.Visible = True

        setupColors()

        '    setup grid
        If setupFlag Then
            ' First call builds all controls with layout suspended. setupFlag is cleared before
            ' UpdateText, so the checkbox sync inside setupEnables reaches compEnableCheckChanged.
            ' That handler writes nothing, because the value already matches engineData.
            Me.SuspendLayout()
            SetupFrame()
            setupFlag = False
            UpdateText()
            Me.ResumeLayout()
        Else
            ' Later calls only refresh captions for the current pressure units and reload values.
            updateFrame()
            UpdateText()
        End If

        Me.Visible = True

    End Sub

    ''' <summary>
    ''' Repaints all three grids from the freshly read colour settings: the factor grid in myColor
    ''' and both axes in axisBackColor.
    ''' </summary>
    Public Sub resetColor()

        setupColors()

        For X = 0 To grid.ColumnCount - 1
            For Y = 0 To grid.RowCount - 1
                grid(X, Y).Style.BackColor = myColor
            Next
        Next

        For X = 0 To tpsGrid.ColumnCount - 1
            For Y = 0 To tpsGrid.RowCount - 1
                tpsGrid(X, Y).Style.BackColor = axisBackColor
            Next
        Next

        For X = 0 To pressureGrid.ColumnCount - 1
            For Y = 0 To pressureGrid.RowCount - 1
                pressureGrid(X, Y).Style.BackColor = axisBackColor
            Next
        Next

    End Sub

    ''' <summary>
    ''' Stores position and outer size only when the window is Normal, so a minimised or maximised
    ''' window does not overwrite the restore bounds.
    ''' </summary>
    Public Sub SaveFormPosition()

        If WindowState = FormWindowState.Normal Then
            saveWindow(windowNumber).top = Me.Top
            saveWindow(windowNumber).left = Me.Left
            saveWindow(windowNumber).width = Me.Width
            saveWindow(windowNumber).height = Me.Height
        End If

    End Sub

    ''' <summary>
    ''' Saves the new bounds once dragging or resizing ends, then redraws.
    ''' </summary>
    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        SaveFormPosition()
        Refresh()
    End Sub

    ''' <summary>
    ''' Builds every control once: three framed grids, the enable checkbox, the live data panel and
    ''' the auto fill frame. It then lays them out and sets frame titles through updateFrame.
    ''' </summary>
    Private Sub SetupFrame()

        Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)

        'setup frames
        frame(0) = New MyFrameBox()
        Me.Controls.Add(frame(0))

        frame(1) = New MyFrameBox()
        Me.Controls.Add(frame(1))

        frame(2) = New MyFrameBox()
        Me.Controls.Add(frame(2))

        'setup grid          
        grid = New MyOtherDataGridView
        frame(0).Controls.Add(grid)

        grid.RowCount = 4
        grid.ColumnCount = 8
        grid.RowHeadersVisible = False 'column on left
        grid.ColumnHeadersVisible = False
        grid.Visible = True

        ' Columns are fixed at 50 pixels while rows use the default height; the extra 8 pixels
        ' leave room for the border. Example: 8 columns give 8*50+8 = 408 pixels.
        Dim cellHeight As Single = grid.Rows(0).Height
        Dim cellWidth As Single = 50

        With grid
            .Size = New Point(cellWidth * 8 + 8, cellHeight * 4 + 8)
            For column = 0 To .ColumnCount - 1
                .Columns(column).Width = cellWidth

                'fill in values for grid
                For row = 0 To grid.RowCount - 1
                    grid(column, row).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    grid(column, row).Style.Format = "F0"

                    grid(column, row).Style.BackColor = myColor

                Next
            Next

        End With

        'setup tps grid          
        tpsGrid = New MyOtherDataGridView
        frame(1).Controls.Add(tpsGrid)

        With tpsGrid
            .RowCount = 4
            .ColumnCount = 1
            .RowHeadersVisible = False 'column on left
            .ColumnHeadersVisible = False
            .Visible = True
            .ScrollBars = ScrollBars.None

            ' The TPS axis is one column of four rows, one entry per factor grid row, 105 pixels
            ' wide.
            cellHeight = .Rows(0).Height
            cellWidth = 105

            .Size = New Point(cellWidth + 5, cellHeight * 4 + 8)
            For column = 0 To .ColumnCount - 1
                .Columns(column).Width = cellWidth

                'fill in values for grid
                For row = 0 To .RowCount - 1
                    .Item(column, row).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .Item(column, row).Style.Format = "F0"

                    .Item(column, row).Style.BackColor = myColor

                Next
            Next

        End With

        'setup y table          
        pressureGrid = New MyOtherDataGridView
        frame(2).Controls.Add(pressureGrid)

        ' The pressure axis is one row of eight cells, one per factor grid column. It uses the
        ' same 50 pixel width and the same left offset inside its frame, so each cell sits under
        ' its table column.
        pressureGrid.RowCount = 1
        pressureGrid.ColumnCount = 8
        pressureGrid.RowHeadersVisible = False 'column on left
        pressureGrid.ColumnHeadersVisible = False
        pressureGrid.Visible = True
        pressureGrid.ScrollBars = ScrollBars.None

        cellHeight = tpsGrid.Rows(0).Height
        cellWidth = 50

        With pressureGrid
            .Size = New Point(cellWidth * 8 + 8, cellHeight + 8)
            For column = 0 To .ColumnCount - 1
                .Columns(column).Width = cellWidth

                'fill in values for grid
                For row = 0 To .RowCount - 1
                    .Item(column, row).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .Item(column, row).Style.Format = "F0"

                    .Item(column, row).Style.BackColor = myColor

                Next
            Next

        End With

        compEnable = New CheckBox
        Me.Controls.Add(compEnable)
        compEnable.Text = "Enable"

        ' The handler is attached in code because compEnable is not declared WithEvents.
        AddHandler compEnable.CheckedChanged, AddressOf compEnableCheckChanged

        'setup grid events 
        AddHandler grid.GotFocus, AddressOf gridGotFocus
        AddHandler tpsGrid.GotFocus, AddressOf tpsGridGotFocus
        AddHandler pressureGrid.GotFocus, AddressOf pressureGridGotFocus

        tpsGrid.ClearSelection()
        pressureGrid.ClearSelection()
        grid.ClearSelection()

        ' Read-only live data panel with a label column and a value column. It is disabled, and
        ' its selection colours equal the normal colours, so no selection highlight appears.
        dataGrid = New simpleGrid
        Me.Controls.Add(dataGrid)
        With dataGrid
            .RowCount = 4
            .ColumnCount = 2
            .RowHeadersVisible = False 'column on left
            .ColumnHeadersVisible = False
            .Visible = True
            .ScrollBars = ScrollBars.None
            .Enabled = False

            ' Height sums four 24 pixel rows plus 4 for the border, giving 100. Width adds one
            ' pixel per column: 2 * 101 = 202.
            cellHeight = 0
            For row = 0 To .RowCount - 1
                .Rows(row).Height = 24
                cellHeight += .Rows(row).Height
            Next
            cellHeight += 4

            .Columns(0).Width = 100
            .Columns(1).Width = 100

            cellWidth = 0
            For column = 0 To .ColumnCount - 1
                cellWidth += .Columns(column).Width + 1
            Next

            .ClearSelection()
            .Size = New Point(cellWidth, cellHeight)
            For column = 0 To .ColumnCount - 1
                For row = 0 To .RowCount - 1
                    .Item(column, row).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .Item(column, row).Style.Format = "F0"
                    .Item(column, row).Style.BackColor = Color.Blue
                    .Item(column, row).Style.ForeColor = Color.White
                    .Item(column, row).Style.Font = New System.Drawing.Font("Arial", fontSize10, FontStyle.Regular)
                    .Item(column, row).Style.SelectionBackColor = .Item(column, row).Style.BackColor
                    .Item(column, row).Style.SelectionForeColor = .Item(column, row).Style.ForeColor
                Next
            Next

        End With

        afFrame = New MyFrameBox
        Me.Controls.Add(afFrame)
        afFrame.Text = "Auto Fill"

        'auto fill components
        For index = 0 To 1
            afButton(index) = New Button()
            afFrame.Controls.Add(afButton(index))
            afButton(index).AutoSize = True
            afButton(index).Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)
            afButton(index).Tag = index
            AddHandler afButton(index).Click, AddressOf afbuttonClick

            afText(index) = New MyTextBox
            afFrame.Controls.Add(afText(index))
            afText(index).Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)
            afText(index).TextAlign = HorizontalAlignment.Center
            afText(index).myMaxValue = 30000
            afText(index).myMinValue = -30000

            afLabel(index) = New Label()
            afFrame.Controls.Add(afLabel(index))
            afLabel(index).AutoSize = True
            afLabel(index).Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)

        Next

        computeButton = New Button()
        afFrame.Controls.Add(computeButton)
        With computeButton
            .AutoSize = True
            .Text = "Factor based on" & vbNewLine & "MAP values"
            .TextAlign = ContentAlignment.MiddleCenter
            .Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)
            AddHandler computeButton.Click, AddressOf computeButtonClick
        End With

        afLabel(0).Text = "Max"
        afLabel(1).Text = "Min"

        ' Only the MAP table shows the compute button, which fills the factors from the pressure
        ' axis.
        Select Case myIndex
            Case COMP_BARO_TYPE

                afButton(0).Text = "Baro"
                computeButton.Visible = False

            Case COMP_MAP_TYPE
                afButton(0).Text = "MAP"
                computeButton.Visible = True

        End Select

        afButton(1).Text = "TPS"

        afButton(0).Width = 40
        afButton(1).Width = 40

        afText(0).Width = 65
        afText(1).Width = 65

        ' Default auto fill range is 100 in the Max box down to 0 in the Min box.
        afText(0).Text = "100.0"
        afText(1).Text = "0.0"

        'setup locations - autofill
        afLabel(0).Location = New Point(10, 15)
        afLabel(1).Location = New Point(10, 40)

        afText(0).Location = New Point(60, 15 - LabelToTextBoxOffset)
        afText(1).Location = New Point(60, 40 - LabelToTextBoxOffset)

        afButton(0).Location = New Point(afText(0).Right + 10, 20)
        afButton(1).Location = New Point(afButton(0).Right + 10, afButton(0).Top)

        computeButton.Location = New Point(afButton(1).Right + 10, afButton(1).Top - 5)

        compEnable.Location = New Point(10, 10)

        ' Layout chain: the data panel sits under the checkbox and the 130 pixel TPS frame to its
        ' right. The factor frame starts at dataGrid.Right + 160, 20 pixels past the TPS frame,
        ' with the pressure frame under it. The auto fill frame sits under the panel and spans to
        ' the TPS frame's right edge.
        dataGrid.Location = New Point(10, compEnable.Bottom + 5)
        tpsGrid.Location = New Point(10, 20)
        pressureGrid.Location = New Point(10, 20)
        grid.Location = New Point(10, 20)

        frame(1).Location = New Point(dataGrid.Right + 10, 10)
        frame(0).Location = New Point(160 + dataGrid.Right, 10)
        frame(0).Size = New Point(grid.Width + 25, grid.Bottom + 10)
        frame(1).Size = New Point(130, frame(0).Height)
        frame(2).Location = New Point(frame(0).Left, frame(0).Bottom + 10)
        frame(2).Size = New Point(frame(0).Width, pressureGrid.Bottom + 10)

        afFrame.Location = New Point(10, dataGrid.Bottom + 10)
        afFrame.Size = New Point(frame(1).Right - dataGrid.Left, afText(1).Bottom + 10)

        ' Sets frame titles and number formats, which UpdateText needs before filling cells.
        updateFrame()

    End Sub

    ''' <summary>
    ''' Sets frame captions and formats. The pressure caption follows engineData.systemPressureType:
    ''' psi for the English setting, kPa otherwise. Every format set here is one decimal.
    ''' </summary>
    Public Sub updateFrame()

        'setup frame text
        If myIndex = COMP_BARO_TYPE Or myIndex = COMP_MAP_TYPE Then
            frame(0).Text = "Compensation Factor - Percent "
            gridFormat = "F1"

        Else
            frame(0).Text = "Compensation Factor - Degrees (Positive Degrees Advance Timing)  "
            gridFormat = "F1"

        End If

        If myIndex = COMP_BARO_TYPE Then
            If engineData.systemPressureType = SYSTEM_PRESSURE_TYPE_ENGLISH Then
                frame(2).Text = "Baro (psi) "
                pressureFormat = "F1"
            Else
                frame(2).Text = "Baro (kPa) "
                pressureFormat = "F1"
            End If
        End If

        If myIndex = COMP_MAP_TYPE Then
            If engineData.systemPressureType = SYSTEM_PRESSURE_TYPE_ENGLISH Then
                frame(2).Text = "MAP (psi) "
                pressureFormat = "F1"
            Else
                frame(2).Text = "MAP (kPa) "
                pressureFormat = "F1"
            End If
        End If


        frame(1).Text = "TPS (%) "
        tpsFormat = "F1"

    End Sub

    ''' <summary>
    ''' Reloads all cells from engineData.pComp(myIndex), converting stored ECU units to percent or
    ''' pressure. It then syncs the enable checkbox and refreshes the live panel and the lookup
    ''' marker.
    ''' </summary>
    Public Sub UpdateText()

        'update tables
        For column = 0 To grid.ColumnCount - 1
            For row = 0 To grid.RowCount - 1
                ' The grid indexer takes (column, row) while the stored array is (row, column).
                ' TPS breakpoints index rows and pressure breakpoints index columns.
                grid(column, row).Value = EcuUnitsToPercent(engineData.pComp(myIndex).array(row, column)).ToString(gridFormat)
            Next
        Next

        For row = 0 To tpsGrid.RowCount - 1
            tpsGrid.Item(0, row).Value = EcuUnitsToPercent(engineData.pComp(myIndex).tpsArray(row)).ToString(tpsFormat)
        Next

        For column = 0 To pressureGrid.ColumnCount - 1
            pressureGrid.Item(column, 0).Value = EcuUnitsToPressure(engineData.pComp(myIndex).pressureArray(column)).ToString(pressureFormat)
        Next

        setupEnables()

        updateDataGridValues()
        updateDataGridText()

    End Sub

    ''' <summary>
    ''' Fills the label column; the pressure row is labelled per type.
    ''' </summary>
    Private Sub updateDataGridText()

        dataGrid(0, DATA_ROW_STATE).Value = "State"
        dataGrid(0, DATA_ROW_FACTOR).Value = "Factor"
        dataGrid(0, DATA_ROW_TPS).Value = "TPS"

        Select Case myIndex
            Case COMP_BARO_TYPE
                dataGrid(0, DATA_ROW_PRESSURE).Value = "Barometer"

            Case COMP_MAP_TYPE
                dataGrid(0, DATA_ROW_PRESSURE).Value = "MAP"
        End Select

    End Sub

    ''' <summary>
    ''' Derives myEnable from the enable byte, where any value above zero counts. It then fills the
    ''' value column and runs compALookup. HighlightGrid and Grid_Paint read myEnable, so it is set
    ''' before the lookup.
    ''' </summary>
    Public Sub updateDataGridValues()

        myEnable = False
        'find state
        Select Case myIndex
            Case COMP_MAP_TYPE
                If engineData.fuelCompMapEnable > 0 Then
                    myEnable = True
                End If

            Case COMP_BARO_TYPE
                If engineData.fuelCompBaroEnable > 0 Then
                    myEnable = True
                End If

        End Select

        ' Offline: every value reads -- and the state row says Offline.
        If Not ecuOnline Then
            For row = 0 To dataGrid.RowCount - 1
                dataGrid(1, row).Value = "--"
            Next

            dataGrid(1, DATA_ROW_STATE).Value = "Offline"
        Else
            If myEnable Then

                dataGrid(1, DATA_ROW_STATE).Value = "Enabled"

                dataGrid(1, DATA_ROW_TPS).Value = Format(realTimeData.tps.cal, realTimeData.tps.format) & realTimeData.tps.unit
                Select Case myIndex
                    Case COMP_BARO_TYPE
                        ' The live factor is held in tenths of a percent, so 1053 shows as 105.3
                        ' %.
                        dataGrid(1, DATA_ROW_FACTOR).Value = (CSng(compFactors.barometerFuelComp / 10)).ToString("F1") & " %"
                        dataGrid(1, DATA_ROW_PRESSURE).Value = realTimeData.barometer.cal.ToString(realTimeData.barometer.format) & realTimeData.barometer.unit

                    Case COMP_MAP_TYPE

                        dataGrid(1, DATA_ROW_FACTOR).Value = (CSng(compFactors.mapFuelComp / 10)).ToString("F1") & " %"
                        dataGrid(1, DATA_ROW_PRESSURE).Value = realTimeData.map.cal.ToString(realTimeData.map.format) & realTimeData.map.unit


                End Select

            Else
                For row = 0 To dataGrid.RowCount - 1
                    dataGrid(1, row).Value = "--"
                Next

                dataGrid(1, DATA_ROW_STATE).Value = "Disabled"
            End If
        End If
        ' Runs in every state. The marker is painted only when online and enabled, because
        ' HighlightGrid checks both.
        compALookup()
    End Sub

    ''' <summary>
    ''' Syncs compEnable with engineData. Without a sensor of the matching kind, the stored enable
    ''' is forced to DISABLE and the box is greyed out, so compensation cannot be switched on.
    ''' Setting Checked raises compEnableCheckChanged, which writes nothing because the stored value
    ''' already matches.
    ''' </summary>
    Public Sub setupEnables()

        Debug.Print("setupEnables")

        Select Case myIndex
            Case COMP_MAP_TYPE
                If engineData.mapSensorType = MAP_SENSOR_TYPE_NONE Then
                    engineData.fuelCompMapEnable = DISABLE
                    compEnable.Enabled = False
                Else
                    compEnable.Enabled = True
                End If

                If engineData.fuelCompMapEnable = DISABLE Then
                    compEnable.Checked = False
                Else
                    compEnable.Checked = True
                End If

            Case COMP_BARO_TYPE

                If engineData.barometerType = MAP_SENSOR_TYPE_NONE Then
                    engineData.fuelCompBaroEnable = DISABLE
                    compEnable.Enabled = False
                Else
                    compEnable.Enabled = True
                End If

                If engineData.fuelCompBaroEnable = DISABLE Then
                    compEnable.Checked = False
                Else
                    compEnable.Checked = True
                End If

        End Select

        ' Grid colours and enabled state follow the box.
        enableGrid()

    End Sub

    ''' <summary>
    ''' Writes a user change of the box into engineData. The table is sent with WriteCompB only when
    ''' the stored byte actually changes. The setup form's fuel enables are then refreshed if that
    ''' form is shown, and the grids recoloured.
    ''' </summary>
    Private Sub compEnableCheckChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim enableValue As Byte

        If Not setupFlag Then
            If compEnable.Checked Then
                enableValue = ENABLE
            Else
                enableValue = DISABLE
            End If

            Select Case myIndex
                Case COMP_MAP_TYPE
                    If engineData.fuelCompMapEnable <> enableValue Then
                        engineData.fuelCompMapEnable = enableValue
                        WriteCompB(myIndex)
                    End If

                    If frmSetup.Visible Then
                        frmSetup.setupFuelEnables()
                    End If

                Case COMP_BARO_TYPE
                    If engineData.fuelCompBaroEnable <> enableValue Then
                        engineData.fuelCompBaroEnable = enableValue
                        WriteCompB(myIndex)
                    End If

                    If frmSetup.Visible Then
                        frmSetup.setupFuelEnables()
                    End If

                Case Else
                    MsgBox("bad enable")

            End Select

            enableGrid()
        End If

    End Sub

    ''' <summary>
    ''' Only one grid keeps a selection, so the smoothing commands act on the grid named in
    ''' gridWithFocus. The factor grid enables all three smoothing menu items.
    ''' </summary>
    Private Sub gridGotFocus(ByVal sender As Object, ByVal e As System.EventArgs)

        tpsGrid.ClearSelection()
        pressureGrid.ClearSelection()

        gridWithFocus = MAIN_GRID

        'change visibility
        menuSmooth.Visible = True
        menuSmoothC.Visible = True
        menuSmoothR.Visible = True


    End Sub

    ''' <summary>
    ''' The TPS axis is a single column, so only column smoothing is offered.
    ''' </summary>
    Private Sub tpsGridGotFocus(ByVal sender As Object, ByVal e As System.EventArgs)

        grid.ClearSelection()
        pressureGrid.ClearSelection()

        gridWithFocus = TPS_GRID

        'change visibility
        menuSmooth.Visible = False
        menuSmoothC.Visible = True
        menuSmoothR.Visible = False

    End Sub

    ''' <summary>
    ''' The pressure axis is a single row, so only row smoothing is offered.
    ''' </summary>
    Private Sub pressureGridGotFocus(ByVal sender As Object, ByVal e As System.EventArgs)

        tpsGrid.ClearSelection()
        grid.ClearSelection()

        gridWithFocus = MAP_GRID

        'change visibility
        menuSmooth.Visible = False
        menuSmoothC.Visible = False
        menuSmoothR.Visible = True

    End Sub

    ''' <summary>
    ''' Marks the edited cell white and records the selected rectangle now, so CellEndEdit can apply
    ''' the entered value to every selected cell.
    ''' </summary>
    Private Sub Grid_CellBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles grid.CellBeginEdit
        grid(e.ColumnIndex, e.RowIndex).Style.BackColor = Color.White

        'find max and min selected regions
        FindMaxMinSelectedRegion()

    End Sub

    ''' <summary>
    ''' Restores the table colour. Unless the edit was cancelled with Esc, it applies the value to
    ''' the whole rectangle recorded at edit start and sends the table once.
    ''' </summary>
    Private Sub Grid_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grid.CellEndEdit
        grid(e.ColumnIndex, e.RowIndex).Style.BackColor = myColor


        If Not grid.myEscKeyPressedFlag Then
            'update array
            Dim myValue As Single

            Try
                ' Converting non-numeric cell text to Single throws. The catch falls back to the
                ' edited cell's stored value, and that value is what gets written across the
                ' selection.
                myValue = grid(e.ColumnIndex, e.RowIndex).Value

            Catch
                If myIndex = COMP_MAP_TYPE Or myIndex = COMP_BARO_TYPE Then
                    myValue = EcuUnitsToPercent(engineData.pComp(myIndex).array(e.RowIndex, e.ColumnIndex))

                Else
                    myValue = EcuUnitsToAngle(engineData.pComp(myIndex).array(e.RowIndex, e.ColumnIndex))

                End If

            End Try

            ' Example: a selection of rows 1..2 and columns 3..5 writes the value into six cells.
            For row = selectedRowMin To selectedRowMax
                For col = selectedColMin To selectedColMax
                    Dim newValue = adjustCompArray(myValue, col, row)

                Next
            Next

            'update non-displayed values
            WriteCompB(myIndex)
        End If

    End Sub

    ''' <summary>
    ''' Stores one factor cell. The percent is clamped to 0..500, converted to ECU units and written
    ''' to the array. The cell is redrawn from the converted value, so the display shows what was
    ''' stored. Example: 620 is stored as the ECU value for 500.
    ''' </summary>
    Private Function adjustCompArray(ByVal value As Single, ByVal col As Integer, ByVal row As Integer) As Int16

        'store value
        Dim myEcuValue As Int16

        If myIndex = COMP_MAP_TYPE Or myIndex = COMP_BARO_TYPE Then
            If value > 500 Then
                value = 500
            End If

            If value < 0 Then
                value = 0
            End If

            myEcuValue = PercentToEcuUnits(value)

        End If

        engineData.pComp(myIndex).array(row, col) = myEcuValue

        'update display for grid
        If myIndex = COMP_MAP_TYPE Or myIndex = COMP_BARO_TYPE Then
            grid(col, row).Value = CStr(EcuUnitsToPercent(myEcuValue).ToString(gridFormat))
        Else
            grid(col, row).Value = CStr(EcuUnitsToAngle(myEcuValue).ToString(gridFormat))
        End If

        Return myEcuValue

    End Function

    ''' <summary>
    ''' Computes the bounding rectangle of the factor grid selection by scanning every selected
    ''' cell. A non-contiguous selection yields the full rectangle around it, unselected cells
    ''' included. Example: cells at (row 0, col 2) and (row 3, col 5) give rows 0..3 and columns
    ''' 2..5.
    ''' </summary>
    Private Sub FindMaxMinSelectedRegion()

        'find highlighted data
        Dim selectedCells As Integer = grid.GetCellCount(DataGridViewElementStates.Selected)
        If selectedCells <> 0 Then
            selectedRowMax = grid.SelectedCells(0).RowIndex
            selectedRowMin = grid.SelectedCells(0).RowIndex
            selectedColMax = grid.SelectedCells(0).ColumnIndex
            selectedColMin = grid.SelectedCells(0).ColumnIndex
            If selectedCells >= 2 Then 'change min max
                Dim currentRow As Integer
                Dim currentColumn As Integer
                For index As Integer = 1 To selectedCells - 1
                    currentRow = grid.SelectedCells(index).RowIndex
                    currentColumn = grid.SelectedCells(index).ColumnIndex
                    If selectedRowMax < currentRow Then selectedRowMax = currentRow
                    If selectedRowMin > currentRow Then selectedRowMin = currentRow
                    If selectedColMax < currentColumn Then selectedColMax = currentColumn
                    If selectedColMin > currentColumn Then selectedColMin = currentColumn

                Next
            End If
        End If

    End Sub

    ''' <summary>
    ''' Same scan for the TPS axis, rows only; the column bounds are left untouched.
    ''' </summary>
    Private Sub FindMaxMinSelectedRegionX()

        'find highlighted data
        Dim selectedCells As Integer = tpsGrid.GetCellCount(DataGridViewElementStates.Selected)
        If selectedCells <> 0 Then
            selectedRowMax = tpsGrid.SelectedCells(0).RowIndex
            selectedRowMin = tpsGrid.SelectedCells(0).RowIndex
            If selectedCells >= 2 Then 'change min max

                Dim currentRow As Integer

                For index As Integer = 1 To selectedCells - 1
                    currentRow = tpsGrid.SelectedCells(index).RowIndex
                    If selectedRowMax < currentRow Then
                        selectedRowMax = currentRow
                    End If

                    If selectedRowMin > currentRow Then
                        selectedRowMin = currentRow
                    End If

                Next
            End If
        End If

    End Sub

    ''' <summary>
    ''' Same scan for the pressure axis, columns only; the row bounds are left untouched.
    ''' </summary>
    Private Sub FindMaxMinSelectedRegionY()

        'find highlighted data
        Dim selectedCells As Integer = pressureGrid.GetCellCount(DataGridViewElementStates.Selected)
        If selectedCells <> 0 Then
            selectedColMax = pressureGrid.SelectedCells(0).ColumnIndex
            selectedColMin = pressureGrid.SelectedCells(0).ColumnIndex

            If selectedCells >= 2 Then 'change min max
                Dim currentColumn As Integer
                For index As Integer = 1 To selectedCells - 1
                    currentColumn = pressureGrid.SelectedCells(index).ColumnIndex
                    If selectedColMax < currentColumn Then selectedColMax = currentColumn
                    If selectedColMin > currentColumn Then selectedColMin = currentColumn
                Next
            End If
        End If

    End Sub

    ''' <summary>
    ''' Linear smoothing of the selection in the focused grid, followed by a single WriteCompB.
    ''' </summary>
    Public Sub Smooth()
        Select Case gridWithFocus
            Case NO_GRID
                MsgBox("No grid")

            Case MAIN_GRID

                FindMaxMinSelectedRegion()

                ' A single-row selection is smoothed along the row and a single-column one along
                ' the column. For a larger rectangle, the top and bottom rows are interpolated
                ' first. Each column is then interpolated between those new edge values, so the
                ' four corners anchor the whole block.
                If selectedRowMax = selectedRowMin Then
                    SmoothRow(selectedRowMax, selectedColMin, selectedColMax)

                ElseIf selectedColMax = selectedColMin Then
                    SmoothCol(selectedColMax, selectedRowMin, selectedRowMax)
                Else
                    SmoothRow(selectedRowMin, selectedColMin, selectedColMax)
                    SmoothRow(selectedRowMax, selectedColMin, selectedColMax)

                    'see if there is any rows inbetween
                    If selectedRowMin + 1 < selectedRowMax Then
                        For col = selectedColMin To selectedColMax
                            SmoothCol(col, selectedRowMin, selectedRowMax)
                        Next
                    End If
                End If

                WriteCompB(myIndex)

            ' Axis grids are interpolated between their selected end entries, whichever smoothing
            ' command is used.
            Case TPS_GRID

                FindMaxMinSelectedRegionX()

                SmoothTps(selectedRowMin, selectedRowMax)

                WriteCompB(myIndex)

            Case MAP_GRID

                FindMaxMinSelectedRegionY()
                SmoothMap(selectedColMin, selectedColMax)

                WriteCompB(myIndex)

            Case Else
                MsgBox("Unknown ")
        End Select
    End Sub

    ''' <summary>
    ''' Interpolates every selected row of the factor grid between its first and last selected
    ''' column. Axis grids behave as in Smooth.
    ''' </summary>
    Public Sub SmoothR()
        'smooth rows
        Debug.Print("SmoothR " & gridWithFocus)

        Select Case gridWithFocus
            Case NO_GRID
                MsgBox("No grid")

            Case MAIN_GRID
                FindMaxMinSelectedRegion()

                For row = selectedRowMin To selectedRowMax
                    SmoothRow(row, selectedColMin, selectedColMax)
                Next

                WriteCompB(myIndex)

            Case TPS_GRID
                FindMaxMinSelectedRegionX()

                SmoothTps(selectedRowMin, selectedRowMax)

                WriteCompB(myIndex)

            Case MAP_GRID
                FindMaxMinSelectedRegionY()
                SmoothMap(selectedColMin, selectedColMax)
                WriteCompB(myIndex)
            Case Else
                MsgBox("Unknown ")
        End Select

    End Sub

    ''' <summary>
    ''' Interpolates every selected column of the factor grid between its first and last selected
    ''' row.
    ''' </summary>
    Public Sub SmoothC()
        'smooth cols
        Select Case gridWithFocus
            Case NO_GRID
                MsgBox("No grid")

            Case MAIN_GRID
                FindMaxMinSelectedRegion()
                For col = selectedColMin To selectedColMax
                    SmoothCol(col, selectedRowMin, selectedRowMax)

                Next

                WriteCompB(myIndex)

            Case TPS_GRID
                FindMaxMinSelectedRegionX()

                SmoothTps(selectedRowMin, selectedRowMax)

                WriteCompB(myIndex)

            Case MAP_GRID
                FindMaxMinSelectedRegionY()
                SmoothMap(selectedColMin, selectedColMax)
                WriteCompB(myIndex)
            Case Else
                MsgBox("Unknown ")
        End Select

    End Sub

    ''' <summary>
    ''' End values are read back from the grid's displayed text, and a straight line between them is
    ''' written through adjustCompArray. Example: rows 0..3 with 100 and 130 at the ends give a
    ''' delta of 10 and values 100, 110, 120, 130. A span of zero rows does nothing.
    ''' </summary>
    Private Sub SmoothCol(ByVal col As Integer, ByVal rowMin As Integer, ByVal rowMax As Integer)
        'smooth a column - from min to max - result is truncated

        Dim numOfPoints As Integer = rowMax - rowMin

        If numOfPoints <> 0 Then
            Dim myMax As Single = grid(col, rowMax).Value
            Dim myMin As Single = grid(col, rowMin).Value

            Dim myDelta As Single = (myMax - myMin) / numOfPoints

            For x = rowMin To rowMax
                myMax = myMin + myDelta * (x - rowMin)

                'store result
                adjustCompArray(myMax, col, x)

            Next
        End If

    End Sub

    ''' <summary>
    ''' Same interpolation along a row. Example: columns 2..5 holding 10 and 40 give 10, 20, 30, 40.
    ''' </summary>
    Private Sub SmoothRow(ByVal row As Integer, ByVal colMin As Integer, ByVal colMax As Integer)
        'smooth a row - from min to max - result is truncated

        Dim numOfPoints As Integer = colMax - colMin

        If numOfPoints <> 0 Then
            Dim myMax As Single = grid(colMax, row).Value
            Dim myMin As Single = grid(colMin, row).Value

            Dim myDelta As Single = (myMax - myMin) / numOfPoints

            For x = colMin To colMax
                myMax = myMin + myDelta * (x - colMin)

                'store result
                adjustCompArray(myMax, x, row)

            Next
        End If

    End Sub

    ''' <summary>
    ''' Interpolates TPS entries between the selected ends. Each write goes through
    ''' adjustCompXYArray with the ordering check, so a point that would break the decreasing order
    ''' shows a message and keeps its old value.
    ''' </summary>
    Private Sub SmoothTps(ByVal rowMin As Integer, ByVal rowMax As Integer)
        'smooth a column - from min to max - result is truncated
        Debug.Print("SmoothTps" & rowMin & " " & rowMax)

        Dim numOfPoints As Integer = CInt(rowMax - rowMin)

        If numOfPoints <> 0 Then
            Dim myMax As Single = tpsGrid(0, rowMax).Value
            Dim myMin As Single = tpsGrid(0, rowMin).Value

            Dim myDelta As Single = (myMax - myMin) / numOfPoints

            For x = rowMin To rowMax
                myMax = myMin + myDelta * (x - rowMin)

                'store result
                adjustCompXYArray(myMax, x, TPS_FLAG)

            Next
        End If

    End Sub

    ''' <summary>
    ''' Interpolates pressure entries between the selected ends. Passing True bypasses the ordering
    ''' check, so each point is stored even where a neighbour not yet rewritten would fail the test.
    ''' </summary>
    Private Sub SmoothMap(ByVal colMin As Integer, ByVal colMax As Integer)
        'smooth a row - from min to max - result is truncated
        Dim numOfPoints As Integer = colMax - colMin

        If numOfPoints <> 0 Then
            Dim myMax As Single = pressureGrid(colMax, 0).Value
            Dim myMin As Single = pressureGrid(colMin, 0).Value

            Dim myDelta As Single = (myMax - myMin) / numOfPoints

            For x = colMin To colMax
                myMax = myMin + myDelta * (x - colMin)

                'store result
                adjustCompXYArray(myMax, x, MAP_FLAG, True)

            Next
        End If

    End Sub

    ''' <summary>
    ''' Fills each factor column with its pressure axis value passed through psi2kpa and divided by
    ''' 10, copied into all four rows. It then sends the table and reloads every cell.
    ''' </summary>
    Private Sub computeButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim myValue As Single

        For column = 0 To pressureGrid.ColumnCount - 1
            myValue = psi2kpa(engineData.pComp(myIndex).pressureArray(column)) / 10
            For row = 0 To tpsGrid.RowCount - 1
                engineData.pComp(myIndex).array(row, column) = myValue
            Next
        Next

        WriteCompB(myIndex)

        UpdateText()
    End Sub

    ''' <summary>
    ''' The menu items route to the smoothing commands; the target grid comes from gridWithFocus.
    ''' </summary>
    Private Sub menuSmooth_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuSmooth.Click
        Smooth()
    End Sub

    ''' <summary>
    ''' Records the selected TPS rows when editing starts.
    ''' </summary>
    Private Sub xGrid_CellBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles tpsGrid.CellBeginEdit
        tpsGrid(e.ColumnIndex, e.RowIndex).Style.BackColor = Color.White

        FindMaxMinSelectedRegionX()

    End Sub

    ''' <summary>
    ''' Unless cancelled with Esc, writes the entered value into each selected TPS entry with
    ''' ordering checks and sends the table once. A non-numeric entry falls back to the edited row's
    ''' stored value.
    ''' </summary>
    Private Sub xGrid_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles tpsGrid.CellEndEdit
        tpsGrid(0, e.RowIndex).Style.BackColor = axisBackColor

        If Not tpsGrid.myEscKeyPressedFlag Then
            Dim myValue As Single
            Try
                myValue = tpsGrid(0, e.RowIndex).Value
            Catch
                myValue = EcuUnitsToPercent(engineData.pComp(myIndex).tpsArray(e.RowIndex))

            End Try

            For row = selectedRowMin To selectedRowMax
                adjustCompXYArray(myValue, row, TPS_FLAG)
            Next

            WriteCompB(myIndex)
        End If

    End Sub

    ''' <summary>
    ''' Records the selected pressure columns when editing starts.
    ''' </summary>
    Private Sub yGrid_CellBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles pressureGrid.CellBeginEdit
        pressureGrid(e.ColumnIndex, e.RowIndex).Style.BackColor = Color.White


        FindMaxMinSelectedRegionY()


    End Sub

    ''' <summary>
    ''' Unless cancelled with Esc, writes the entered value into each selected pressure entry with
    ''' ordering checks and sends the table once. A non-numeric entry falls back to the edited
    ''' column's stored value.
    ''' </summary>
    Private Sub yGrid_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles pressureGrid.CellEndEdit
        pressureGrid(e.ColumnIndex, 0).Style.BackColor = axisBackColor

        If Not pressureGrid.myEscKeyPressedFlag Then
            Dim myValue As Single
            Try
                myValue = pressureGrid(e.ColumnIndex, 0).Value

            Catch
                myValue = EcuUnitsToPressure(engineData.pComp(myIndex).pressureArray(e.ColumnIndex))

            End Try

            For col = selectedColMin To selectedColMax
                adjustCompXYArray(myValue, col, MAP_FLAG)
            Next

            WriteCompB(myIndex)
        End If

    End Sub

    ''' <summary>
    ''' Converts an axis value to ECU units and stores it only if the axis keeps its order. TPS
    ''' entries must strictly decrease from index 0, pressure entries strictly increase. An end
    ''' entry is compared with its one neighbour; an inner entry must lie strictly between both. A
    ''' rejected value shows a message and the cell is redrawn from the stored value. doNotCheckFlag
    ''' stores without the test.
    ''' </summary>
    Private Sub adjustCompXYArray(ByVal value As Single, ByVal index As Integer, ByVal flag As Boolean, Optional ByVal doNotCheckFlag As Boolean = False)

        Dim ecuValue As Int16

        Dim max As Byte
        Dim checkFlag As Boolean

        If flag Then
            ecuValue = PercentToEcuUnits(value)
        Else
            ecuValue = PressureToEcuUnits(value)
        End If

        'check the axis order
        checkFlag = False
        With engineData.pComp(myIndex)
            If flag Then
                max = UBound(.tpsArray)
                If index = 0 Then
                    If ecuValue > .tpsArray(1) Then
                        checkFlag = True
                    End If

                ElseIf index = max Then
                    If ecuValue < .tpsArray(max - 1) Then
                        checkFlag = True
                    End If

                Else
                    ' Example: with 600 at index-1 and 300 at index+1, 450 is accepted while 650
                    ' or 300 are rejected.
                    If ecuValue < .tpsArray(index - 1) And ecuValue > .tpsArray(index + 1) Then
                        checkFlag = True
                    End If

                End If

            Else
                max = UBound(.pressureArray)
                If index = 0 Then
                    If ecuValue < .pressureArray(1) Then
                        checkFlag = True
                    End If

                ElseIf index = max Then
                    If ecuValue > .pressureArray(max - 1) Then
                        checkFlag = True
                    End If

                Else
                    ' Example: with 200 at index-1 and 400 at index+1, 300 is accepted but 400 or
                    ' 150 are not.
                    If ecuValue > .pressureArray(index - 1) And ecuValue < .pressureArray(index + 1) Then
                        checkFlag = True
                    End If

                End If

            End If
        End With

        'if called without check - just do it
        If doNotCheckFlag Then
            checkFlag = True
        End If

        'if axis order is valid
        If checkFlag Then

            With engineData.pComp(myIndex)
                If flag Then
                    .tpsArray(index) = ecuValue
                    ' The cell is redrawn from the stored value, so it shows the result after
                    ' conversion.
                    tpsGrid(0, index).Value = CStr(EcuUnitsToPercent(engineData.pComp(myIndex).tpsArray(index)).ToString(tpsFormat))
                Else
                    .pressureArray(index) = ecuValue
                    pressureGrid(index, 0).Value = CStr(EcuUnitsToPressure(engineData.pComp(myIndex).pressureArray(index)).ToString(pressureFormat))
                End If
            End With

        Else
            If flag Then
                frmMain.myMsgBox("TPS axis must be decreasing", myMsgBoxType.Ok)
                tpsGrid(0, index).Value = CStr(EcuUnitsToPercent(engineData.pComp(myIndex).tpsArray(index)).ToString(tpsFormat))

            Else
                frmMain.myMsgBox("MAP axis must be increasing", myMsgBoxType.Ok)
                pressureGrid(index, 0).Value = CStr(EcuUnitsToPressure(engineData.pComp(myIndex).pressureArray(index)).ToString(pressureFormat))
            End If

        End If

    End Sub

    ''' <summary>
    ''' Follows the checkbox rather than engineData. Unchecked disables all three grids and paints
    ''' them DISABLE_COLOR; checked restores myColor on the table and axisBackColor on the axes.
    ''' </summary>
    Private Sub enableGrid()
        'enable or disable comp array if compensation is off

        Dim gridColor As System.Drawing.Color
        Dim myBackColor As System.Drawing.Color
        Dim enableFlag As Boolean

        If compEnable.Checked Then
            'compensation is active
            gridColor = myColor

            myBackColor = axisBackColor

            enableFlag = True
        Else
            gridColor = DISABLE_COLOR
            myBackColor = DISABLE_COLOR

            enableFlag = False
        End If

        With grid
            .Enabled = enableFlag
            For column = 0 To .ColumnCount - 1
                For Row = 0 To .RowCount - 1

                    .Item(column, Row).Style.BackColor = gridColor

                Next
            Next
        End With

        With tpsGrid
            .Enabled = enableFlag
            For column = 0 To .ColumnCount - 1
                For Row = 0 To .RowCount - 1
                    .Item(column, Row).Style.BackColor = myBackColor
                Next
            Next

        End With

        With pressureGrid
            .Enabled = enableFlag
            For column = 0 To .ColumnCount - 1
                For Row = 0 To .RowCount - 1
                    .Item(column, Row).Style.BackColor = myBackColor
                Next
            Next

        End With

    End Sub

    Private Sub menuSmoothR_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuSmoothR.Click
        SmoothR()

    End Sub

    Private Sub menuSmoothC_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuSmoothC.Click
        SmoothC()
    End Sub

    'autofill routines
    Private Sub afbuttonClick(ByVal sender As Object, ByVal e As System.EventArgs)

        ' Tag 1 fills the four TPS entries from the Max box down to the Min box; tag 0 fills the
        ' eight pressure entries from the Min box up to the Max box. Both fills are linear and
        ' skip the ordering check. myMax holds the Min box and myMin the Max box, so the test
        ' passes only when the Min box is below the Max box.
        Dim mindex As Integer = CType(sender, Button).Tag
        Dim myMax As Single = CSng(afText(1).SingleValue)
        Dim myMin As Single = CSng(afText(0).SingleValue)

        If myMax < myMin Then
            Dim maxNum As Integer
            Dim incrementValue As Single
            Dim currentValue As Single

            ' Example with the defaults 100 and 0: the step is -33.3, so TPS gets 100, 66.7, 33.3,
            ' 0.
            If mindex = 1 Then
                maxNum = 3
                currentValue = myMax
                incrementValue = (currentValue - myMin) / (maxNum)
                For x = 0 To maxNum
                    currentValue = myMin + incrementValue * x
                    adjustCompXYArray(currentValue, x, TPS_FLAG, True)

                Next
            Else
                ' With the same defaults the step is 100/7, so the pressure axis gets 0, 14.3,
                ' 28.6 and so on up to 100.
                maxNum = 7
                currentValue = myMin
                incrementValue = (currentValue - myMax) / (maxNum)
                For x = 0 To maxNum
                    currentValue = myMax + incrementValue * x
                    adjustCompXYArray(currentValue, x, MAP_FLAG, True)

                Next
            End If

            ' Reloads all cells from the updated arrays, then sends the table.
            UpdateText()
            WriteCompB(myIndex)

        Else
            frmMain.myMsgBox("min must be less than max", myMsgBoxType.Ok)
        End If

    End Sub

    ''' <summary>
    ''' Finds the table cells bracketing the live pressure and TPS. The previous marker is cleared
    ''' first, while the old indexes are still set, before they are reset.
    ''' </summary>
    Private Sub compALookup()

        HighlightGrid(True) 'turn off grid lookup by setting the background to the normal color


        Dim xNum As Byte = 7
        Dim yNum As Byte = 3
        'find values
        lookupX1 = 0
        lookupX2 = 0
        lookupY1 = 0
        lookupY2 = 0

        'find value -- use pressure
        Select Case myIndex
            Case COMP_BARO_TYPE
                ' Live pressure is converted to ECU units before comparing with pressureArray; TPS
                ' is multiplied by 10 before comparing with tpsArray.
                pressureValue = PressureToEcuUnits(realTimeData.barometer.cal)

            Case COMP_MAP_TYPE
                pressureValue = PressureToEcuUnits(realTimeData.map.cal)

        End Select

        tpsValue = realTimeData.tps.cal * 10


        ' The pressure axis increases, so the last column whose entry is below the live value
        ' becomes X1 and the next one X2, clamped to column 7. Example: axis 0, 100, ..., 700 and
        ' pressure 250 give X1 = 2 and X2 = 3. A pressure at or below the first entry leaves both
        ' at 0.
        For column = 0 To xNum
            If pressureValue > engineData.pComp(myIndex).pressureArray(column) Then
                lookupX1 = column
                lookupX2 = column + 1
            End If

        Next
        If lookupX2 > xNum Then lookupX2 = xNum


        ' The TPS axis decreases, so the last row whose entry exceeds the live value becomes Y1
        ' and the next row Y2, clamped to 3. Example: axis 1000, 600, 300, 0 with tpsValue 450
        ' gives Y1 = 1 and Y2 = 2. A value at or above the first entry leaves both at 0.
        For row = 0 To yNum
            If tpsValue < engineData.pComp(myIndex).tpsArray(row) Then
                lookupY1 = row
                lookupY2 = row + 1
            End If
        Next
        If lookupY2 > yNum Then lookupY2 = yNum

        ' Paints the new four cells red and moves the cursor cross.
        HighlightGrid(False)

    End Sub

    ''' <summary>
    ''' True paints the four bracketing cells in the table colour and False paints them red as the
    ''' live lookup marker. Nothing is painted while the unit is offline or compensation is
    ''' disabled.
    ''' </summary>
    Private Sub HighlightGrid(ByVal backGroundFlag As Boolean)
        'remove old lookup
        If ecuOnline = True Then

            ' SuspendLayout brackets the four colour changes and the cursor update. When X1 equals
            ' X2 or Y1 equals Y2, the same cell is painted more than once.
            If myEnable Then
                Dim highLightColor As Color

                Me.SuspendLayout()

                If backGroundFlag Then
                    highLightColor = myColor
                Else
                    highLightColor = Color.Red
                End If

                grid(lookupX1, lookupY1).Style.BackColor = highLightColor
                grid(lookupX1, lookupY2).Style.BackColor = highLightColor
                grid(lookupX2, lookupY1).Style.BackColor = highLightColor
                grid(lookupX2, lookupY2).Style.BackColor = highLightColor

                updateCursorDot()

                Me.ResumeLayout()
            End If

        End If

    End Sub


    ''' <summary>
    ''' Places the cursor cross inside the bracketing block. The start point is the centre of column
    ''' X1 and row Y1+1. It is taken from the display rectangle of cell (X1+1, Y1+1) or, past the
    ''' last column or row, from the neighbouring cell to its left or above.
    ''' </summary>
    Private Sub updateCursorDot()

        'use an offset of 1
        Dim x As Byte = lookupX1 + 1
        Dim y As Byte = lookupY1 + 1

        Dim columnWidth As Single = grid.Columns(2).Width
        Dim rowHeight As Single = grid.Rows(2).Height

        Dim xPos As Single = grid.RowHeadersWidth + columnWidth * x
        Dim yPos As Single = grid.ColumnHeadersHeight + rowHeight * y

        Dim rect As Rectangle

        If (x < grid.ColumnCount And y < grid.RowCount) Then
            rect = grid.GetCellDisplayRectangle(x, y, True)
            xPos = rect.Left + rect.Width - 3 * columnWidth / 2
            yPos = rect.Top + rect.Height - rowHeight / 2

        ElseIf (x >= grid.ColumnCount And y < grid.RowCount) Then
            rect = grid.GetCellDisplayRectangle(x - 1, y, True)
            xPos = rect.Left + rect.Width - 1 * columnWidth / 2
            yPos = rect.Top + rect.Height - rowHeight / 2

        ElseIf (x < grid.ColumnCount And y >= grid.RowCount) Then
            rect = grid.GetCellDisplayRectangle(x, y - 1, True)
            xPos = rect.Left + rect.Width - 3 * columnWidth / 2
            yPos = rect.Top + rect.Height + rowHeight / 2

        Else
            rect = grid.GetCellDisplayRectangle(x - 1, y - 1, True)
            xPos = rect.Left + rect.Width - 1 * columnWidth / 2
            yPos = rect.Top + rect.Height + rowHeight / 2

        End If

        'find x Cursor dot
        Dim xCal As Single = pressureValue
        Dim x1Cal As Single = engineData.pComp(myIndex).pressureArray(lookupX1)
        Dim x2Cal As Single = engineData.pComp(myIndex).pressureArray(lookupX2)
        Dim newLength As Single

        ' Linear interpolation moves the cross from the centre of X1 toward X2. Example: entries
        ' 200 and 300, pressure 250 and a width of 50 give a 25 pixel shift. Equal entries add
        ' nothing.
        If x1Cal = x2Cal Then
            newLength = 0
        Else
            newLength = (xCal - x1Cal) / (x2Cal - x1Cal) * columnWidth
            If rect.X = 0 Then newLength = -xPos + 5
        End If

        xPos = xPos + newLength

        'find y Cursor dot
        Dim yCal As Single = tpsValue
        Dim y1Cal As Single = engineData.pComp(myIndex).tpsArray(lookupY1)
        Dim y2Cal As Single = engineData.pComp(myIndex).tpsArray(lookupY2)

        ' Vertically, the cross moves up from the start row toward Y1. Example: entries 600 and
        ' 300 with tpsValue 450 shift it up half a row. Equal entries shift it a full row up.
        If y1Cal = y2Cal Then
            newLength = -rowHeight
        Else
            newLength = -((yCal - y2Cal) / (y1Cal - y2Cal) * rowHeight)
        End If

        yPos = yPos + newLength

        ' GetCellDisplayRectangle returns an empty rectangle for a cell not on screen. A position
        ' near zero therefore parks the cross at -10, outside the visible area.
        If rect.X < 2 Then
            cursorDotX = -10
        Else
            cursorDotX = xPos
        End If

        If rect.Y < 2 Then
            cursorDotY = -10
        Else
            cursorDotY = yPos
        End If

    End Sub

    ''' <summary>
    ''' Draws the cursor as two 10 pixel diagonals forming a blue X centred on cursorDotX,
    ''' cursorDotY, only while online and enabled.
    ''' </summary>
    Private Sub Grid_Paint(sender As Object, e As PaintEventArgs) Handles grid.Paint
        'draw cross

        If ecuOnline = True Then
            If myEnable = False Then Exit Sub

            e.Graphics.DrawLine(PenB2, cursorDotX - 5, cursorDotY - 5, cursorDotX + 5, cursorDotY + 5)
            e.Graphics.DrawLine(PenB2, cursorDotX - 5, cursorDotY + 5, cursorDotX + 5, cursorDotY - 5)
        End If


    End Sub

End Class
