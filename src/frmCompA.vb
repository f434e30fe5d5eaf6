Option Explicit On

Imports System
Imports System.Drawing
Imports System.ComponentModel
Imports System.IO.Ports
Imports System.Math
Imports System.Drawing.Drawing2D

Imports System.ComponentModel.Container
Imports System.Windows.Forms


Public Class frmCompA
    ''' <summary>
    ''' Index into saveWindow for this form's stored position and state; the constructor sets it to
    ''' 46-49, and an unknown typeFlag leaves it at 0.
    ''' </summary>
    Private windowNumber As Integer
    ''' <summary>
    ''' True from construction until the first SetupWindow has built the controls; SetupWindow uses
    ''' it to build them only once, and compEnableCheckChanged ignores box changes while it is set.
    ''' </summary>
    Private setupFlag As Boolean
    ''' <summary>
    ''' Which table this form edits (0 fuel air, 1 fuel coolant, 2 ignition air, 3 ignition
    ''' coolant); it indexes engineData.comp and selects the units, limits, colors and enable flag
    ''' used throughout.
    ''' </summary>
    Private myIndex As Integer

    ''' <summary>
    ''' frame(0) holds the main table grid, frame(1) the load axis grid and frame(2) the temperature
    ''' axis grid.
    ''' </summary>
    Dim frame(2) As MyFrameBox
    ''' <summary>
    ''' grid(col, row) shows engineData.comp(myIndex).array(row, col), so its columns follow
    ''' tempArray and its rows follow loadArray.
    ''' </summary>
    Private WithEvents grid As MyOtherDataGridView
    Private WithEvents loadGrid As MyOtherDataGridView
    Private WithEvents tempGrid As MyOtherDataGridView

    Private compEnable As CheckBox

    ''' <summary>
    ''' Bounding rectangle of the current selection, shared by the main grid and both axis grids.
    ''' Each Find routine overwrites only the bounds that apply to its own grid, and all of them
    ''' keep the old values when nothing is selected.
    ''' </summary>
    Private selectedRowMax As Integer
    Private selectedRowMin As Integer
    Private selectedColMax As Integer
    Private selectedColMin As Integer
    ''' <summary>
    ''' Which grid (one of the *_GRID constants) last received focus; the Smooth commands act on it,
    ''' and frmActivated resets it to NO_GRID.
    ''' </summary>
    Private gridWithFocus As Byte

    Private Const NO_GRID As Integer = 0
    Private Const MAIN_GRID As Integer = 1
    Private Const LOAD_GRID As Integer = 2
    Private Const TEMP_GRID As Integer = 3

    ''' <summary>
    ''' Row numbers in the status panel dataGrid: column 0 holds these labels and column 1 the live
    ''' values.
    ''' </summary>
    Private Const DATA_ROW_STATE As Integer = 0
    Private Const DATA_ROW_FACTOR As Integer = 1
    Private Const DATA_ROW_TEMP As Integer = 2
    Private Const DATA_ROW_LOAD As Integer = 3

    Private dataGrid As simpleGrid

    ''' <summary>
    ''' Number formats for the temperature axis, load axis and table cells, assigned in updateFrame.
    ''' </summary>
    Private tempFormat As String
    Private loadFormat As String
    Private gridFormat As String

    ''' <summary>
    ''' Selects the axis for adjustCompXYArray: True means the temperature axis, False the load
    ''' axis.
    ''' </summary>
    Private Const TEMP_FLAG As Boolean = True
    Private Const LOAD_FLAG As Boolean = False

    ''' <summary>
    ''' axisBackColor colors both axis grids; myColor colors the table cells and is the color
    ''' HighlightGrid restores.
    ''' </summary>
    Private axisBackColor As System.Drawing.Color
    Private myColor As System.Drawing.Color

    ''' <summary>
    ''' Auto-fill controls: afText(0) is the Max entry and afText(1) the Min entry, while
    ''' afButton(0) fills the load axis and afButton(1) the temperature axis, told apart by their
    ''' Tag.
    ''' </summary>
    Private afFrame As MyFrameBox
    Private afButton(2) As Button
    Private afLabel(2) As Label
    Private afText(2) As MyTextBox

    ''' <summary>
    ''' Bracketing cells of the live operating point found by compALookup, where X indexes
    ''' temperature columns and Y indexes load rows; HighlightGrid relies on the previous values to
    ''' restore the old cells' colors before new ones are computed.
    ''' </summary>
    Private lookupX1 As Byte
    Private lookupX2 As Byte
    Private lookupY1 As Byte
    Private lookupY2 As Byte
    ''' <summary>
    ''' Live load and temperature on the raw scale of loadArray and tempArray, passed from
    ''' compALookup to updateCursorDot.
    ''' </summary>
    Private loadValue As Single
    Private tempValue As Single
    Private xValue As Single
    Private yValue As Single
    ''' <summary>
    ''' Centre of the cursor cross in grid client coordinates; a value of -10 parks the cross
    ''' outside the grid.
    ''' </summary>
    Private cursorDotX As Single
    Private cursorDotY As Single
    Private PenB2 As New System.Drawing.Pen(System.Drawing.Color.Blue, 2)
    ''' <summary>
    ''' True when this table's enable flag in engineData is set, as read by updateDataGridValues; it
    ''' gates the red highlight and the cursor cross. enableGrid and xGrid_CellEndEdit declare
    ''' locals with the same name that hide it.
    ''' </summary>
    Private myEnable As Boolean
    ''' <summary>
    ''' Records only the table type, window slot, title and help id. The controls are built later by
    ''' SetupWindow, so no grid may be touched before that call.
    ''' </summary>
    Public Sub New(ByVal typeFlag As Byte)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()


        myIndex = typeFlag
        Select Case typeFlag
            Case 0
                windowNumber = 46
                Me.Text = "Air Temp Compensation - Fuel (F: Air)"
                frmMain.myHelp.SetHelpString(Me, 5001)
            Case 1
                windowNumber = 47
                Me.Text = "Coolant Temp Compensation - Fuel (F: Coolant)"
                frmMain.myHelp.SetHelpString(Me, 5002)
            Case 2
                windowNumber = 48
                Me.Text = "Air Temp Compensation - Ignition (I: Air)"
                frmMain.myHelp.SetHelpString(Me, 5003)
            Case 3
                windowNumber = 49
                Me.Text = "Coolant Temp Compensation - Ignition (I: Coolant)"
                frmMain.myHelp.SetHelpString(Me, 5004)
            Case Else
                Me.Text = "Unknow Comp Grid"
        End Select

        setupFlag = True
    End Sub


    ''' <summary>
    ''' Tables 0 and 1 take the fuel marker and background colors, tables 2 and 3 the ignition ones,
    ''' and any other index falls back to fixed colors. SetupWindow and resetColor both call it, so
    ''' later changes to the shared colors are picked up.
    ''' </summary>
    Public Sub setupColors()

        ' Note each index ID has a unique background color thus allowing
        ' the eye to match different displays/forms/etc with the associated index.
        Select Case myIndex
            Case 0
                myColor = FuelArrayMarkerColor(0)
                Me.BackColor = FuelFormsBackGroundColor
            Case 1
                myColor = FuelArrayMarkerColor(0)
                Me.BackColor = FuelFormsBackGroundColor
            Case 2
                myColor = IgnitionArrayMarkerColor(0)
                Me.BackColor = IgnitionFormsBackGroundColor
            Case 3
                myColor = IgnitionArrayMarkerColor(0)
                Me.BackColor = IgnitionFormsBackGroundColor
            Case Else
                myColor = System.Drawing.Color.Aquamarine
                Me.BackColor = System.Drawing.SystemColors.Control
        End Select

        ' Both axis grids use this one fixed color whatever the table type.
        axisBackColor = System.Drawing.Color.SkyBlue

    End Sub

    ''' <summary>
    ''' Publishes this form's window number in windowWithFocus and forgets which grid had focus, so
    ''' a Smooth command acts only after a grid has regained focus.
    ''' </summary>
    Private Sub frmActivated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Activated

        Select Case myIndex
            Case 0
                windowWithFocus = 46
            Case 1
                windowWithFocus = 47
            Case 2
                windowWithFocus = 48
            Case 3
                windowWithFocus = 49
            Case Else
                MsgBox("unknown Case")
        End Select
        gridWithFocus = NO_GRID

    End Sub

    Private Sub frmDeactivate(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        ' Sets windowWithFocus to 0 (the value of NO_GRID), which matches none of the window
        ' numbers 46-49 that this form reports.
        windowWithFocus = NO_GRID
    End Sub

    Private Sub frmFormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Only a user close marks the window closed; a close for any other reason leaves the saved
        ' open flag as it was.
        If e.CloseReason = CloseReason.UserClosing Then
            saveWindow(windowNumber).open = False
        End If
        ' The normal, minimized or maximized state is saved on every close, whatever the reason.
        saveWindow(windowNumber).windowState = CInt(Me.WindowState)
        ' When overrideDisposeFlag is set, the close is cancelled and the form is only hidden, so
        ' the same instance and its controls are reused by the next SetupWindow.
        If overrideDisposeFlag = True Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Shows the form and refreshes it from engineData. The saved position and a fixed 810×220
    ''' client size are applied only while the form is in the normal state, and only then is the
    ''' saved window state restored.
    ''' </summary>
    Public Sub SetupWindow()
        saveWindow(windowNumber).open = True
        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
            Me.ClientSize = New System.Drawing.Point(810, 220)
        End If
        Me.WindowState = CType(saveWindow(windowNumber).windowState, FormWindowState)
        Me.Visible = True
        setupColors()

        ' On the first call the controls are built with layout suspended and then filled; on later
        ' calls updateFrame only refreshes the titles and units before the refill.
        If setupFlag = True Then
            Me.SuspendLayout()
            SetupFrame()
            setupFlag = False      ' this causes setup frame to be called only once.
            Call UpdateText()
            Me.ResumeLayout()
        Else
            updateFrame()
            Call UpdateText()
        End If
        Me.Visible = True
    End Sub


    ''' <summary>
    ''' Reapplies the current color scheme to every cell. Unlike enableGrid, it does not look at the
    ''' Enable box, and it paints over the live-point highlight until the next compALookup.
    ''' </summary>
    Public Sub resetColor()
        Dim coll, row As Integer

        setupColors()

        For coll = 0 To (grid.ColumnCount - 1)
            For row = 0 To (grid.RowCount - 1)
                grid.Item(coll, row).Style.BackColor = myColor
            Next row
        Next coll

        For coll = 0 To (loadGrid.ColumnCount - 1)
            For row = 0 To (loadGrid.RowCount - 1)
                loadGrid.Item(coll, row).Style.BackColor = axisBackColor
            Next row
        Next coll

        For coll = 0 To (tempGrid.ColumnCount - 1)
            For row = 0 To (tempGrid.RowCount - 1)
                tempGrid.Item(coll, row).Style.BackColor = axisBackColor
            Next row
        Next coll

    End Sub

    ''' <summary>
    ''' Stores the bounds only in the normal state, so a minimized or maximized size never
    ''' overwrites the restore position.
    ''' </summary>
    Public Sub SaveFormPosition()

        If Me.WindowState = FormWindowState.Normal Then
            saveWindow(windowNumber).top = Me.Top
            saveWindow(windowNumber).left = Me.Left
            saveWindow(windowNumber).width = Me.Width
            saveWindow(windowNumber).height = Me.Height
        End If
    End Sub

    Private Sub frm_ResizeEnd(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        SaveFormPosition()
        Me.Refresh()
    End Sub
    ''' <summary>
    ''' Creates and lays out every control once. Later positions depend on sizes computed earlier in
    ''' this method, so the steps must stay in this order: size the grids, then the status panel,
    ''' then place the frames.
    ''' </summary>
    Private Sub SetupFrame()
        Dim y As Single
        Dim x As Single
        Dim i As Integer
        Dim coll, row, rowEnd As Integer
        Dim sb As ScrollBar
        Dim pv As PointF
        Dim myGrid As simpleGrid
        Dim Coll2, Row2 As Integer


        Me.Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)
        frame(0) = New MyFrameBox()
        Me.Controls.Add(frame(0))
        frame(1) = New MyFrameBox()
        Me.Controls.Add(frame(1))
        frame(2) = New MyFrameBox()
        Me.Controls.Add(frame(2))


        grid = New MyOtherDataGridView()
        frame(0).Controls.Add(grid)
        grid.RowCount = 4
        grid.ColumnCount = 8
        grid.RowHeadersVisible = False
        grid.ColumnHeadersVisible = False
        grid.Visible = True
        ' The grid size comes from the first row's default height; the width is 8 columns of 50
        ' plus 8, which is 408 pixels.
        y = grid.Rows.Item(0).Height
        x = 50

        grid.Size = New System.Drawing.Point(CInt((x * 8 + 8)), CInt((y * 4 + 8)))

        ' each table grid should be able to size its self
        ' However, the tables need to be spaced with respect to the grid
        ' this will not happen automatically.  You  need to move the
        ' consecutive form a known quanity depending on the preceeding form's size

        For coll = 0 To (grid.ColumnCount - 1)
            grid.Columns.Item(coll).Width = CInt(x)
            For row = 0 To (grid.RowCount - 1)
                grid.Item(coll, row).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                grid.Item(coll, row).Style.Format = "F0"
                grid.Item(coll, row).Style.BackColor = myColor
            Next row
        Next coll


        loadGrid = New MyOtherDataGridView()
        frame(1).Controls.Add(loadGrid)
        loadGrid.RowCount = 4
        loadGrid.ColumnCount = 1
        loadGrid.RowHeadersVisible = False
        loadGrid.ColumnHeadersVisible = False
        loadGrid.Visible = True
        ' The axis grids are sized to fit all their cells, so their scroll bars are turned off.
        loadGrid.ScrollBars = ScrollBars.None
        y = loadGrid.Rows.Item(0).Height
        x = 105
        loadGrid.Size = New System.Drawing.Point(CInt((x + 5)), CInt((y * 4 + 8)))

        For coll = 0 To (loadGrid.ColumnCount - 1)
            loadGrid.Columns.Item(coll).Width = CInt(x)
            For row = 0 To (loadGrid.RowCount - 1)
                loadGrid.Item(coll, row).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                loadGrid.Item(coll, row).Style.Format = "F0"
                loadGrid.Item(coll, row).Style.BackColor = myColor
            Next row
        Next coll



        tempGrid = New MyOtherDataGridView()
        frame(2).Controls.Add(tempGrid)
        tempGrid.RowCount = 1
        tempGrid.ColumnCount = 8
        tempGrid.RowHeadersVisible = False
        tempGrid.ColumnHeadersVisible = False
        tempGrid.Visible = True
        tempGrid.ScrollBars = ScrollBars.None
        y = loadGrid.Rows.Item(0).Height
        x = 50
        tempGrid.Size = New System.Drawing.Point(CInt((x * 8 + 8)), CInt((y + 8)))

        For coll = 0 To (tempGrid.ColumnCount - 1)
            tempGrid.Columns.Item(coll).Width = CInt(x)
            For row = 0 To (tempGrid.RowCount - 1)
                tempGrid.Item(coll, row).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                tempGrid.Item(coll, row).Style.Format = "F0"
                tempGrid.Item(coll, row).Style.BackColor = myColor
            Next row
        Next coll

        compEnable = New CheckBox
        Me.Controls.Add(compEnable)
        With compEnable
            .Text = "Enable"
        End With

        ' Later changes to Checked made by setupEnables also fire this handler.
        ' compEnableCheckChanged writes only when the box differs from the stored flag, so those
        ' echoes send nothing to the ECU.
        AddHandler compEnable.CheckedChanged, AddressOf compEnableCheckChanged

        ' The focus handlers record which grid the Smooth commands will act on.
        AddHandler grid.GotFocus, AddressOf gridGotFocus
        AddHandler loadGrid.GotFocus, AddressOf loadGridGotFocus
        AddHandler tempGrid.GotFocus, AddressOf tempGridGotFocus

        loadGrid.ClearSelection()
        tempGrid.ClearSelection()
        grid.ClearSelection()


        ' Read-only status panel (Enabled = False) of label and value pairs, filled by
        ' updateDataGridText and updateDataGridValues.
        dataGrid = New simpleGrid
        Me.Controls.Add(dataGrid)

        With dataGrid
            .RowCount = 4
            .ColumnCount = 2
            .RowHeadersVisible = False
            .ColumnHeadersVisible = False
            .Visible = True
            .ScrollBars = ScrollBars.None
            .Enabled = False

            y = 0
            For row = 0 To (.RowCount - 1)
                .Rows(row).Height = 24
                y += .Rows(row).Height
            Next row
            ' The height is 4 rows × 24 + 4 = 100 pixels; the width below adds 1 pixel per column,
            ' giving 2 × 101 = 202.
            y += 4
            .Columns(0).Width = 100
            .Columns(1).Width = 100

            x = 0
            For coll = 0 To (.ColumnCount - 1)
                x += (.Columns(coll).Width + 1)
            Next coll

            .ClearSelection()
            .Size = New System.Drawing.Point(CInt(x), CInt(y))

            For coll = 0 To (.ColumnCount - 1)
                For row = 0 To (.RowCount - 1)
                    .Item(coll, row).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .Item(coll, row).Style.Format = "F0"
                    .Item(coll, row).Style.BackColor = Color.Blue
                    .Item(coll, row).Style.ForeColor = Color.White
                    .Item(coll, row).Style.Font = New System.Drawing.Font("Arial", fontSize10, FontStyle.Regular)
                    ' The selection colors match the normal colors, so a selected status cell
                    ' looks no different from the others.
                    .Item(coll, row).Style.SelectionBackColor = .Item(coll, row).Style.BackColor
                    .Item(coll, row).Style.SelectionForeColor = .Item(coll, row).Style.ForeColor
                Next row
            Next coll
        End With


        afFrame = New MyFrameBox()
        Me.Controls.Add(afFrame)
        afFrame.Text = "Auto Fill"

        ' Tag stores the button index, which afbuttonClick reads to choose the axis to fill.
        For index As Integer = 0 To 1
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
            afText(index).myMaxValue = 30000  ' this value limit should be adjusted for the form type
            afText(index).myMinValue = -30000

            afLabel(index) = New Label()
            afFrame.Controls.Add(afLabel(index))
            afLabel(index).AutoSize = True
            afLabel(index).Font = New System.Drawing.Font("Arial", fontSize8, FontStyle.Regular)
        Next index
        afLabel(0).Text = "Max"
        afLabel(1).Text = "Min"
        afButton(0).Text = "Load"
        afButton(1).Text = "Temperature"

        afButton(0).Width = 40
        afButton(1).Width = 40
        afText(0).Width = 65
        afText(1).Width = 65

        ' Default auto-fill range is 0.0 to 100.0.
        afText(0).Text = "100.0"
        afText(1).Text = "0.0"


        afLabel(0).Location = New System.Drawing.Point(10, 15)
        afLabel(1).Location = New System.Drawing.Point(10, 40)

        ' The text boxes are raised by LabelToTextBoxOffset so they line up with their labels.
        afText(0).Location = New System.Drawing.Point(60, (15 - LabelToTextBoxOffset))
        afText(1).Location = New System.Drawing.Point(60, (40 - LabelToTextBoxOffset))

        afButton(0).Location = New System.Drawing.Point(afText(0).Right + 20, 20)
        afButton(1).Location = New System.Drawing.Point(afButton(0).Right + 20, afButton(0).Top)


        compEnable.Location = New System.Drawing.Point(10, 10)
        dataGrid.Location = New System.Drawing.Point(10, compEnable.Bottom + 5)
        loadGrid.Location = New System.Drawing.Point(10, 20)
        tempGrid.Location = New System.Drawing.Point(10, 20)
        grid.Location = New System.Drawing.Point(10, 20)

        ' frame(1), which is 130 wide, sits 10 pixels right of the status panel; frame(0) starts
        ' 160 pixels right of the panel, leaving a 20-pixel gap. frame(2) sits below frame(0) with
        ' the same width.
        frame(1).Location = New System.Drawing.Point((dataGrid.Right + 10), 10)
        frame(0).Location = New System.Drawing.Point((160 + dataGrid.Right), 10)
        frame(0).Size = New System.Drawing.Point((grid.Width + 25), (grid.Bottom + 10))
        frame(1).Size = New System.Drawing.Point(130, frame(0).Height)

        frame(2).Location = New System.Drawing.Point(frame(0).Left, (frame(0).Bottom + 10))
        frame(2).Size = New System.Drawing.Point(frame(0).Width, (tempGrid.Bottom + 10))

        afFrame.Location = New System.Drawing.Point(10, (dataGrid.Bottom + 10))
        ' The auto-fill frame spans from the status panel's left edge to the load frame's right
        ' edge.
        afFrame.Size = New System.Drawing.Point((frame(1).Right - dataGrid.Left), (afText(1).Bottom + 10))


        updateFrame()
    End Sub

    ''' <summary>
    ''' Sets the frame titles and number formats from the table type and from engineData's load
    ''' type, pressure unit and temperature unit, and must be called again whenever those settings
    ''' change. If loadType matches none of the three cases, the load title and loadFormat keep
    ''' their previous values.
    ''' </summary>
    Public Sub updateFrame()
        Dim tm As Byte
        If (myIndex = 0) Or (myIndex = 1) Then
            frame(0).Text = "Compensation Factor - Percent "
            gridFormat = "F1"
        Else
            frame(0).Text = "Compensation Factor - Degrees (Positive Degrees Advance Timing)  "
            gridFormat = "F1"
        End If
        tm = engineData.loadType
        Select Case tm
            Case LOAD_TYPE_TPS
                frame(1).Text = "Load - TPS (%) "
                loadFormat = "F1"
            Case LOAD_TYPE_MAP
                If engineData.systemPressureType = 0 Then
                    frame(1).Text = "Load - MAP (psi) "
                    loadFormat = "F1"
                Else
                    frame(1).Text = "Load - MAP (kPa) "
                    loadFormat = "F1"
                End If
            Case LOAD_TYPE_MAF
                frame(1).Text = "Load - MAF (g/rev) "
                loadFormat = "F1"
        End Select


        tempFormat = "F1"
        If engineData.systemTempType = 0 Then
            frame(2).Text = "Temperature (" & myDegChar & "F) "

        Else
            frame(2).Text = "Temperature (" & myDegChar & "C) "
        End If
    End Sub

    ''' <summary>
    ''' Refills all three grids from engineData.comp(myIndex), converting ECU units to display
    ''' units, then syncs the Enable box and the status panel. The order matters: setupEnables ends
    ''' in enableGrid, which repaints every table cell, and only afterwards does
    ''' updateDataGridValues reapply the live-point highlight.
    ''' </summary>
    Public Sub UpdateText()
        Dim coll, row As Integer
        Dim tempIndex As Integer
        Dim tempValueX As Single
        Dim tm As Byte

        For coll = 0 To (grid.ColumnCount - 1)
            For row = 0 To (grid.RowCount - 1)
                If (myIndex = 0) Or (myIndex = 1) Then
                    ' array is indexed (row, column), while the grid is indexed (column, row).
                    grid.Item(coll, row).Value = EcuUnitsToPercent(engineData.comp(myIndex).array(row, coll)).ToString(gridFormat)
                Else
                    grid.Item(coll, row).Value = EcuUnitsToAngle(engineData.comp(myIndex).array(row, coll)).ToString(gridFormat)
                End If
            Next row
        Next coll


        ' For an unknown load type, the load cells keep their previous text.
        For row = 0 To (loadGrid.RowCount - 1)
            tm = engineData.loadType
            Select Case tm
                Case LOAD_TYPE_TPS
                    loadGrid(0, row).Value = EcuUnitsToPercent(engineData.comp(myIndex).loadArray(row)).ToString(loadFormat)
                Case LOAD_TYPE_MAP
                    loadGrid(0, row).Value = EcuUnitsToPressure(engineData.comp(myIndex).loadArray(row)).ToString(loadFormat)
                Case LOAD_TYPE_MAF
                    loadGrid(0, row).Value = EcuUnitsToGramsPerRev(engineData.comp(myIndex).loadArray(row)).ToString(loadFormat)
            End Select
        Next row

        For coll = 0 To (tempGrid.ColumnCount - 1)
            tempGrid(coll, 0).Value = EcuUnitsToTemperature(engineData.comp(myIndex).tempArray(coll)).ToString(tempFormat)
        Next coll

        setupEnables()
        updateDataGridValues()
        updateDataGridText()
    End Sub

    Private Sub updateDataGridText()
        dataGrid.Item(0, DATA_ROW_STATE).Value = "State"
        dataGrid.Item(0, DATA_ROW_FACTOR).Value = "Factor"
        dataGrid.Item(0, DATA_ROW_TEMP).Value = "Temperature"
        dataGrid.Item(0, DATA_ROW_LOAD).Value = "Load"
    End Sub

    ''' <summary>
    ''' Fills column 1 of the status panel from realTimeData and compFactors, then moves the
    ''' live-point highlight. The field myEnable is taken from this table's enable flag in
    ''' engineData, not from the Enable box.
    ''' </summary>
    Public Sub updateDataGridValues()
        Dim cellText As String
        Dim row As Integer
        Dim endRow As Integer
        Dim col As Integer
        Dim indexTemp As Single
        Dim tm As Byte
        Dim myString As String

        myEnable = False
        Select Case myIndex
            Case 0  ' fuel air
                If engineData.fuelCompAirEnable > 0 Then
                    myEnable = True
                End If
            Case 1  ' fuel coolant
                If engineData.fuelCompWaterEnable > 0 Then
                    myEnable = True
                End If
            Case 2  ' ignition air
                If engineData.ignitionCompAirEnable > 0 Then
                    myEnable = True
                End If
            Case 3  ' igntion coolant
                If engineData.ignitionCompWaterEnable > 0 Then
                    myEnable = True
                End If
        End Select

        ' Live load text in the unit of the configured load type; it stays empty if the type is
        ' unknown.
        myString = ""
        tm = engineData.loadType
        Select Case tm
            Case LOAD_TYPE_MAP
                myString = Format(realTimeData.map.cal, realTimeData.map.format) + realTimeData.map.unit
            Case LOAD_TYPE_MAF
                myString = Format(realTimeData.mafLoad.cal, realTimeData.mafLoad.format) + realTimeData.mafLoad.unit
            Case LOAD_TYPE_TPS
                myString = Format(realTimeData.tps.cal, realTimeData.tps.format) + realTimeData.tps.unit
        End Select

        ' There are three display states: offline shows Offline with dashes, enabled shows live
        ' values, and disabled shows Disabled with dashes.
        If ecuOnline = False Then
            For row = 0 To (dataGrid.RowCount - 1)
                dataGrid.Item(1, row).Value = "--"
            Next row
            dataGrid.Item(1, DATA_ROW_STATE).Value = "Offline"
        ElseIf myEnable = True Then

            dataGrid.Item(1, DATA_ROW_STATE).Value = "Enabled"
            dataGrid.Item(1, DATA_ROW_LOAD).Value = myString
            Select Case myIndex
                Case 0
                    ' The compensation factor is divided by ten for display, so 125 shows as 12.5
                    ' %.
                    indexTemp = compFactors.airTempFuelComp / 10
                    cellText = indexTemp.ToString("F1") + " %"
                    dataGrid.Item(1, DATA_ROW_FACTOR).Value = cellText
                    cellText = (realTimeData.air.cal.ToString(realTimeData.air.format)) + realTimeData.air.unit
                    dataGrid.Item(1, DATA_ROW_TEMP).Value = cellText
                Case 1
                    indexTemp = compFactors.waterTempFuelComp / 10
                    cellText = indexTemp.ToString("F1") + " %"
                    dataGrid.Item(1, DATA_ROW_FACTOR).Value = cellText
                    cellText = realTimeData.water.cal.ToString(realTimeData.water.format) + realTimeData.water.unit
                    dataGrid.Item(1, DATA_ROW_TEMP).Value = cellText
                Case 2
                    indexTemp = compFactors.airTempIgnitionComp / 10
                    cellText = indexTemp.ToString("F1") & myDegChar
                    dataGrid.Item(1, DATA_ROW_FACTOR).Value = cellText
                    cellText = realTimeData.air.cal.ToString(realTimeData.air.format) + realTimeData.air.unit
                    dataGrid.Item(1, DATA_ROW_TEMP).Value = cellText
                Case 3
                    indexTemp = compFactors.waterTempIgnitionComp / 10
                    cellText = indexTemp.ToString("F1") & myDegChar
                    dataGrid.Item(1, DATA_ROW_FACTOR).Value = cellText
                    cellText = realTimeData.water.cal.ToString(realTimeData.water.format) + realTimeData.water.unit
                    dataGrid.Item(1, DATA_ROW_TEMP).Value = cellText
            End Select
        Else
            For row = 0 To (dataGrid.RowCount - 1)
                dataGrid.Item(1, row).Value = "--"
            Next row
            dataGrid.Item(1, DATA_ROW_STATE).Value = "Disabled"

        End If
        ' This runs in every state, because HighlightGrid itself does nothing unless the ECU is
        ' online and the table is enabled.
        compALookup()
    End Sub



    ''' <summary>
    ''' Syncs the Enable box with this table's enable flag. When the matching sensor type (air for
    ''' tables 0 and 2, coolant for 1 and 3) is 0, the flag in engineData is forced to 0 and the box
    ''' is disabled. It ends with enableGrid so the grids follow the box.
    ''' </summary>
    Public Sub setupEnables()
        ' read data and updat the whether it is enabled or not
        Select Case myIndex

            Case 0  ' fuel air
                If engineData.airTempSensorType = 0 Then
                    engineData.fuelCompAirEnable = 0
                    compEnable.Enabled = False
                Else
                    compEnable.Enabled = True
                End If
                If engineData.fuelCompAirEnable = 0 Then
                    compEnable.Checked = False
                Else
                    compEnable.Checked = True
                End If

            Case 2  ' ignition air
                If engineData.airTempSensorType = 0 Then
                    engineData.ignitionCompAirEnable = 0
                    compEnable.Enabled = False
                Else
                    compEnable.Enabled = True
                End If
                If engineData.ignitionCompAirEnable = 0 Then
                    compEnable.Checked = False
                Else
                    compEnable.Checked = True
                End If

            Case 1  ' fuel coolant
                If engineData.waterTempSensorType = 0 Then
                    engineData.fuelCompWaterEnable = 0
                    compEnable.Enabled = False
                Else
                    compEnable.Enabled = True
                End If
                If engineData.fuelCompWaterEnable = 0 Then
                    compEnable.Checked = False
                Else
                    compEnable.Checked = True
                End If

            Case 3  ' igntion coolant
                If engineData.waterTempSensorType = 0 Then
                    engineData.ignitionCompWaterEnable = 0
                    compEnable.Enabled = False
                Else
                    compEnable.Enabled = True
                End If
                If engineData.ignitionCompWaterEnable = 0 Then
                    compEnable.Checked = False
                Else
                    compEnable.Checked = True
                End If
        End Select

        enableGrid()

    End Sub


    ''' <summary>
    ''' Turns the box state into this table's 0/1 enable flag. The table is sent only when the flag
    ''' actually changes, and the setup form's fuel or ignition enables are refreshed whenever that
    ''' form is visible. Changes are ignored while setupFlag is still True.
    ''' </summary>
    Private Sub compEnableCheckChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim flag As Byte

        If setupFlag = False Then
            If compEnable.Checked = True Then
                flag = 1
            Else
                flag = 0
            End If
            Select Case myIndex
                Case 0
                    If engineData.fuelCompAirEnable <> flag Then
                        engineData.fuelCompAirEnable = flag
                        frmEthernet.WriteCompA(CByte(myIndex))
                    End If
                    If frmSetup.Visible = True Then
                        frmSetup.setupFuelEnables()
                    End If
                Case 2
                    If engineData.ignitionCompAirEnable <> flag Then
                        engineData.ignitionCompAirEnable = flag
                        frmEthernet.WriteCompA(CByte(myIndex))
                    End If
                    If frmSetup.Visible = True Then
                        frmSetup.setupIgnitionEnables()
                    End If
                Case 1
                    If engineData.fuelCompWaterEnable <> flag Then
                        engineData.fuelCompWaterEnable = flag
                        frmEthernet.WriteCompA(CByte(myIndex))
                    End If
                    If frmSetup.Visible = True Then
                        frmSetup.setupFuelEnables()
                    End If
                Case 3
                    If engineData.ignitionCompWaterEnable <> flag Then
                        engineData.ignitionCompWaterEnable = flag
                        frmEthernet.WriteCompA(CByte(myIndex))
                    End If
                    If frmSetup.Visible = True Then
                        frmSetup.setupIgnitionEnables()
                    End If
                Case Else
                    MsgBox("bad enable")
            End Select
            ' The grids are recolored and enabled or disabled to match the new box state, even
            ' when no write was needed.
            enableGrid()
        End If
    End Sub

    ''' <summary>
    ''' Clearing the other grids' selections keeps a single active selection, so the Find routines
    ''' and Smooth commands see only the focused grid.
    ''' </summary>
    Private Sub gridGotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        loadGrid.ClearSelection()
        tempGrid.ClearSelection()
        gridWithFocus = MAIN_GRID
    End Sub

    Private Sub loadGridGotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        grid.ClearSelection()
        tempGrid.ClearSelection()
        gridWithFocus = LOAD_GRID
    End Sub

    Private Sub tempGridGotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        loadGrid.ClearSelection()
        grid.ClearSelection()
        gridWithFocus = TEMP_GRID
    End Sub

    ''' <summary>
    ''' White marks the cell being edited. The selection rectangle is captured here so that
    ''' CellEndEdit can apply the typed value to the whole area.
    ''' </summary>
    Private Sub Grid_CellBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles grid.CellBeginEdit

        grid(e.ColumnIndex, e.RowIndex).Style.BackColor = System.Drawing.Color.White

        FindMaxMinSelectedRegion()
    End Sub

    ''' <summary>
    ''' Applies the typed value to every cell in the rectangle found by FindMaxMinSelectedRegion,
    ''' then sends the table once. If Esc was pressed, engineData is left untouched.
    ''' </summary>
    Private Sub Grid_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grid.CellEndEdit
        Dim col As Integer
        Dim row As Integer
        Dim value As Single
        ' This local hides the tempValue field used for the live cursor, so editing does not
        ' disturb the cursor position.
        Dim tempValue As Single

        grid(e.ColumnIndex, e.RowIndex).Style.BackColor = myColor

        If grid.myEscKeyPressedFlag = False Then
            Try
                value = CSng(grid(e.ColumnIndex, e.RowIndex).Value)
            Catch
                If (myIndex = 0) Or (myIndex = 1) Then
                    value = EcuUnitsToPercent(engineData.comp(myIndex).array(e.RowIndex, e.ColumnIndex))
                Else
                    value = EcuUnitsToAngle(engineData.comp(myIndex).array(e.RowIndex, e.ColumnIndex))
                End If
            End Try

            ' The rectangle includes unselected cells inside it: selecting (row 0, col 1) and (row
            ' 2, col 4) fills rows 0-2 by columns 1-4, which is 12 cells.
            For row = selectedRowMin To selectedRowMax
                For col = selectedColMin To selectedColMax
                    tempValue = adjustCompArray(value, col, row)
                Next col
            Next row
            frmEthernet.WriteCompA(CByte(myIndex))
        End If
    End Sub

    ''' <summary>
    ''' Clamps a display value to 0-500 % for fuel tables or -20 to +20 degrees for ignition tables,
    ''' converts it to ECU units and stores it at array(row, col). The cell is then rewritten with
    ''' the stored value converted back, so the grid shows what was actually kept. Returns the
    ''' stored ECU value; for example, 620 on a fuel table is stored and shown as 500.
    ''' </summary>
    Private Function adjustCompArray(ByVal value As Single, _
                    ByVal col As Integer, ByVal row As Integer) As Short

        Dim temp As Single
        Dim returnValue As Short

        If (myIndex = 0) Or (myIndex = 1) Then   ' fuel
            If value > 500 Then
                value = 500
            End If
            If value < 0 Then
                value = 0
            End If
            returnValue = PercentToEcuUnits(value)
        Else
            If value > 20 Then
                value = 20
            End If
            If value < -20 Then
                value = -20
            End If
            returnValue = AngleToEcuUnits(value)
        End If
        engineData.comp(myIndex).array(row, col) = returnValue

        If (myIndex = 0) Or (myIndex = 1) Then   ' fuel
            temp = EcuUnitsToPercent(returnValue)
            grid(col, row).Value = temp.ToString(gridFormat)
        Else
            temp = EcuUnitsToAngle(returnValue)
            grid(col, row).Value = temp.ToString(gridFormat)
        End If
        Return returnValue

    End Function
    ''' <summary>
    ''' Computes the bounding rows and columns of the main grid's selected cells, scanning all of
    ''' them from the first. With no selection, the previous bounds are left as they were.
    ''' </summary>
    Private Sub FindMaxMinSelectedRegion()
        Dim coll As Integer
        Dim row As Integer
        Dim index As Integer
        Dim CellCount As Integer

        CellCount = grid.GetCellCount(DataGridViewElementStates.Selected)

        If CellCount <> 0 Then
            selectedRowMax = grid.SelectedCells(0).RowIndex
            selectedRowMin = grid.SelectedCells(0).RowIndex
            selectedColMax = grid.SelectedCells(0).ColumnIndex
            selectedColMin = grid.SelectedCells(0).ColumnIndex
            If CellCount >= 2 Then

                For index = 1 To (CellCount - 1)
                    row = grid.SelectedCells(index).RowIndex
                    coll = grid.SelectedCells(index).ColumnIndex
                    If selectedRowMax < row Then
                        selectedRowMax = row
                    End If
                    If selectedRowMin > row Then
                        selectedRowMin = row
                    End If
                    If selectedColMax < coll Then
                        selectedColMax = coll
                    End If
                    If selectedColMin > coll Then
                        selectedColMin = coll
                    End If
                Next index
            End If
        End If
    End Sub

    ''' <summary>
    ''' One-column load grid version of FindMaxMinSelectedRegion: only the row bounds change.
    ''' </summary>
    Private Sub FindMaxMinSelectedRegionX()
        Dim row As Integer
        Dim index As Integer
        Dim CellCount As Integer
        Dim temp As Integer

        CellCount = loadGrid.GetCellCount(DataGridViewElementStates.Selected)

        If CellCount <> 0 Then
            selectedRowMax = loadGrid.SelectedCells(0).RowIndex
            selectedRowMin = loadGrid.SelectedCells(0).RowIndex
            If CellCount >= 2 Then

                For index = 1 To (CellCount - 1)
                    row = loadGrid.SelectedCells(index).RowIndex
                    If selectedRowMax < row Then
                        selectedRowMax = row
                    End If
                    If selectedRowMin > row Then
                        selectedRowMin = row
                    End If
                Next index
            End If
        End If
    End Sub

    ''' <summary>
    ''' One-row temperature grid version: only the column bounds change.
    ''' </summary>
    Private Sub FindMaxMinSelectedRegionY()
        Dim coll As Integer
        Dim index As Integer
        Dim CellCount As Integer
        Dim temp As Integer

        CellCount = tempGrid.GetCellCount(DataGridViewElementStates.Selected)

        If CellCount <> 0 Then
            selectedColMax = tempGrid.SelectedCells(0).ColumnIndex
            selectedColMin = tempGrid.SelectedCells(0).ColumnIndex
            If CellCount >= 2 Then

                For index = 1 To (CellCount - 1)
                    coll = tempGrid.SelectedCells(index).ColumnIndex
                    If selectedColMax < coll Then
                        selectedColMax = coll
                    End If
                    If selectedColMin > coll Then
                        selectedColMin = coll
                    End If
                Next index
            End If
        End If
    End Sub


    ''' <summary>
    ''' Linear smoothing of the focused grid's selection, followed by one WriteCompA. On the table,
    ''' a single row or column is interpolated between its end cells. For a larger block, the top
    ''' and bottom rows are interpolated first and then every column between them, so the block
    ''' becomes a bilinear blend of its four corners.
    ''' </summary>
    Public Sub Smooth()
        Select Case gridWithFocus
            Case NO_GRID
                MsgBox("No grid")
            Case MAIN_GRID
                FindMaxMinSelectedRegion()
                If selectedRowMax = selectedRowMin Then
                    ' smooth columns
                    SmoothRow(selectedRowMax, selectedColMin, selectedColMax)
                ElseIf selectedColMax = selectedColMin Then

                    SmoothCol(selectedColMax, selectedRowMin, selectedRowMax)
                Else
                    SmoothRow(selectedRowMin, selectedColMin, selectedColMax)
                    SmoothRow(selectedRowMax, selectedColMin, selectedColMax)
                    ' With only two rows there are no interior rows left for the columns to fill.
                    If (selectedRowMin + 1) < selectedRowMax Then
                        Dim col As Integer
                        For col = selectedColMin To selectedColMax
                            SmoothCol(col, selectedRowMin, selectedRowMax)
                        Next
                    End If
                End If
                frmEthernet.WriteCompA(CByte(myIndex))
            ' The axis grids use the same one-dimensional interpolation in all three smoothing
            ' commands.
            Case LOAD_GRID
                FindMaxMinSelectedRegionX()
                SmoothLoad(selectedRowMin, selectedRowMax)
                frmEthernet.WriteCompA(CByte(myIndex))
            Case TEMP_GRID
                FindMaxMinSelectedRegionY()
                SmoothTemp(selectedColMin, selectedColMax)
                frmEthernet.WriteCompA(CByte(myIndex))
            Case Else
                MsgBox("Unknown ")
        End Select
    End Sub

    ''' <summary>
    ''' Interpolates each selected table row separately between its own end cells; the axis grids
    ''' behave as they do in Smooth.
    ''' </summary>
    Public Sub SmoothR()
        Dim col As Integer
        Dim row As Integer

        Select Case gridWithFocus
            Case NO_GRID
                MsgBox("No grid")
            Case MAIN_GRID
                FindMaxMinSelectedRegion()
                For row = selectedRowMin To selectedRowMax
                    SmoothRow(row, selectedColMin, selectedColMax)
                Next row
                frmEthernet.WriteCompA(CByte(myIndex))
            Case LOAD_GRID
                FindMaxMinSelectedRegionX()
                SmoothLoad(selectedRowMin, selectedRowMax)
                frmEthernet.WriteCompA(CByte(myIndex))
            Case TEMP_GRID
                FindMaxMinSelectedRegionY()
                SmoothTemp(selectedColMin, selectedColMax)
                frmEthernet.WriteCompA(CByte(myIndex))
            Case Else
                MsgBox("Unknown ")
        End Select
    End Sub


    ''' <summary>
    ''' Interpolates each selected table column separately between its top and bottom cells.
    ''' </summary>
    Public Sub SmoothC()
        Dim col As Integer
        Dim row As Integer
        Select Case gridWithFocus
            Case NO_GRID
                MsgBox("No grid")
            Case MAIN_GRID
                FindMaxMinSelectedRegion()
                For col = selectedColMin To selectedColMax
                    SmoothCol(col, selectedRowMin, selectedRowMax)
                Next col
                frmEthernet.WriteCompA(CByte(myIndex))

            Case LOAD_GRID
                FindMaxMinSelectedRegionX()
                SmoothLoad(selectedRowMin, selectedRowMax)
                frmEthernet.WriteCompA(CByte(myIndex))

            Case TEMP_GRID
                FindMaxMinSelectedRegionY()
                SmoothTemp(selectedColMin, selectedColMax)
                frmEthernet.WriteCompA(CByte(myIndex))

            Case Else
                MsgBox("Unknown ")
        End Select
    End Sub

    ''' <summary>
    ''' Replaces cells rowMin to rowMax in one column with a straight line between the two end
    ''' cells' displayed values; for example, 10 at row 0 and 40 at row 3 gives 10, 20, 30, 40. A
    ''' zero-length range changes nothing. Each value passes through adjustCompArray, so the
    ''' clamping and rounding to ECU units apply.
    ''' </summary>
    Private Sub SmoothCol(ByVal col As Integer, ByVal rowMin As Integer, ByVal rowMax As Integer)
        Dim temp As Single
        Dim row As Integer
        Dim value As Single
        Dim deltaX As Integer
        Dim compX As Integer
        Dim firstValue As Single

        deltaX = rowMax - rowMin

        If deltaX <> 0 Then

            temp = CSng(grid(col, rowMax).Value)
            firstValue = CSng(grid(col, rowMin).Value)
            value = (temp - firstValue) / deltaX
            For row = rowMin To rowMax
                temp = firstValue + (value * (row - rowMin))
                adjustCompArray(temp, col, row)
            Next row
        End If
    End Sub

    ''' <summary>
    ''' Row counterpart of SmoothCol, interpolating across columns colMin to colMax of one row.
    ''' </summary>
    Private Sub SmoothRow(ByVal row As Integer, ByVal colMin As Integer, ByVal colMax As Integer)
        Dim temp As Single
        Dim col As Integer
        Dim value As Single
        Dim deltaX As Integer
        Dim compY As Integer
        Dim firstValue As Single

        deltaX = colMax - colMin
        If deltaX <> 0 Then

            temp = CSng(grid(colMax, row).Value)
            firstValue = CSng(grid(colMin, row).Value)
            value = (temp - firstValue) / deltaX
            For col = colMin To colMax
                temp = firstValue + (value * (col - colMin))
                adjustCompArray(temp, col, row)
            Next col
        End If
    End Sub

    ''' <summary>
    ''' Interpolates the load axis between the displayed values of its selected end rows. Each point
    ''' goes through the ordering check in adjustCompXYArray, so a point that would break the
    ''' decreasing order shows a message and keeps its old value.
    ''' </summary>
    Private Sub SmoothLoad(ByVal rowMin As Integer, ByVal rowMax As Integer)
        Dim temp As Single
        Dim row As Integer
        Dim value As Single
        Dim deltaX As Integer
        Dim compY As Integer
        Dim firstValue As Single

        deltaX = rowMax - rowMin
        If deltaX <> 0 Then

            temp = CSng(loadGrid.Item(0, rowMax).Value)
            firstValue = CSng(loadGrid.Item(0, rowMin).Value)
            value = (temp - firstValue) / deltaX

            For row = rowMin To rowMax
                temp = firstValue + (value * (row - rowMin))
                adjustCompXYArray(temp, row, LOAD_FLAG)
            Next row
        End If
    End Sub

    ''' <summary>
    ''' Temperature counterpart of SmoothLoad; each point must keep the axis increasing.
    ''' </summary>
    Private Sub SmoothTemp(ByVal colMin As Integer, ByVal colMax As Integer)
        Dim temp As Single
        Dim col As Integer
        Dim value As Single
        Dim deltaX As Integer
        Dim compY As Integer
        Dim firstValue As Single

        deltaX = colMax - colMin
        If deltaX <> 0 Then

            temp = CSng(tempGrid.Item(colMax, 0).Value)
            firstValue = CSng(tempGrid.Item(colMin, 0).Value)
            value = (temp - firstValue) / deltaX

            For col = colMin To colMax
                temp = firstValue + (value * (col - colMin))
                adjustCompXYArray(temp, col, TEMP_FLAG)
            Next col
        End If
    End Sub

    ''' <summary>
    ''' The menu commands route to Smooth, SmoothR and SmoothC, which act on whichever grid last had
    ''' focus.
    ''' </summary>
    Private Sub menuSmooth_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuSmooth.Click
        Smooth()
    End Sub

    ''' <summary>
    ''' Captures the selected load rows so that CellEndEdit can apply the value to all of them.
    ''' </summary>
    Private Sub xGrid_CellBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles loadGrid.CellBeginEdit
        Dim temp As Integer
        loadGrid(e.ColumnIndex, e.RowIndex).Style.BackColor = System.Drawing.Color.White

        FindMaxMinSelectedRegionX()

    End Sub

    ''' <summary>
    ''' Writes the typed load value to each selected row, checking the order separately for each
    ''' row, then sends the table. Text that does not convert falls back to the edited row's stored
    ''' value in the current load unit, and an Esc press skips everything.
    ''' </summary>
    Private Sub xGrid_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles loadGrid.CellEndEdit
        Dim index As Integer
        Dim row As Integer
        Dim myEnable As Boolean
        Dim value As Single
        Dim tempIndex As Integer

        ' find the value in the cell
        loadGrid(0, e.RowIndex).Style.BackColor = axisBackColor
        If loadGrid.myEscKeyPressedFlag = False Then
            Try
                value = CSng(loadGrid(0, e.RowIndex).Value)
            Catch
                Select Case engineData.loadType
                    Case LOAD_TYPE_TPS
                        value = EcuUnitsToPercent(engineData.comp(myIndex).loadArray(e.RowIndex))
                    Case LOAD_TYPE_MAP
                        value = EcuUnitsToPressure(engineData.comp(myIndex).loadArray(e.RowIndex))
                    Case LOAD_TYPE_MAF
                        value = EcuUnitsToGramsPerRev(engineData.comp(myIndex).loadArray(e.RowIndex))
                End Select
            End Try

            ' adjust the value in the array as necessary
            For row = selectedRowMin To selectedRowMax
                adjustCompXYArray(value, row, LOAD_FLAG)
            Next row
            frmEthernet.WriteCompA(CByte(myIndex))
        End If


    End Sub

    Private Sub yGrid_CellBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles tempGrid.CellBeginEdit

        tempGrid(e.ColumnIndex, e.RowIndex).Style.BackColor = System.Drawing.Color.White
        FindMaxMinSelectedRegionY()

    End Sub

    ''' <summary>
    ''' Temperature counterpart of xGrid_CellEndEdit: each selected column receives the value
    ''' through the increasing-order check.
    ''' </summary>
    Private Sub yGrid_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles tempGrid.CellEndEdit
        Dim index As Integer
        Dim col As Integer
        Dim value As Single
        Dim tempIndex As Integer

        tempGrid(e.ColumnIndex, 0).Style.BackColor = axisBackColor

        If tempGrid.myEscKeyPressedFlag = False Then
            Try
                value = CSng(tempGrid(e.ColumnIndex, 0).Value)
            Catch
                value = EcuUnitsToTemperature(engineData.comp(myIndex).tempArray(e.ColumnIndex))
            End Try
            ' adjust the value in the array as necessary

            For col = selectedColMin To selectedColMax
                adjustCompXYArray(value, col, TEMP_FLAG)
            Next col
            frmEthernet.WriteCompA(CByte(myIndex))
        End If
    End Sub

    ''' <summary>
    ''' Converts a display value for the load axis (flag False) or the temperature axis (flag True)
    ''' to ECU units and stores it at index only if the axis stays strictly ordered, with load
    ''' decreasing and temperature increasing. End entries are checked against their one neighbour
    ''' and inner entries against both. doNotCheckFlag skips the check for auto-fill, where
    ''' neighbours are being rewritten in turn. On rejection a message is shown and the cell is
    ''' reset from the stored value.
    ''' </summary>
    Private Sub adjustCompXYArray(ByVal value As Single, ByVal index As Integer, _
                                  ByVal flag As Boolean, Optional ByVal doNotCheckFlag As Boolean = False)
        Dim maxIndex As Byte
        Dim newDataWithinRange As Boolean
        Dim IntValue As Short
        Dim tempIndex As Integer
        Dim loadValueFlag As Boolean
        Dim i As Byte
        Dim tempFloat As Single
        Dim tm As Byte

        If flag = TEMP_FLAG Then
            IntValue = CShort(TemperatureToEcuUnits(value))
        Else
            tm = engineData.loadType
            Select Case tm
                Case LOAD_TYPE_TPS
                    IntValue = PercentToEcuUnits(value)
                Case LOAD_TYPE_MAP
                    IntValue = PressureToEcuUnits(value)
                Case LOAD_TYPE_MAF
                    IntValue = GramsPerRevToEcuUnits(value)
            End Select

        End If

        newDataWithinRange = False
        tempIndex = myIndex

        If flag = LOAD_FLAG Then
            maxIndex = CByte(UBound(engineData.comp(tempIndex).loadArray))
            If index = 0 Then
                ' Example in ECU units with loadArray {1000, 700, 400, 100}: 500 at index 1
                ' passes, being below 1000 and above 400, while 800 at index 2 fails because it is
                ' not below 700.
                If IntValue > engineData.comp(tempIndex).loadArray(1) Then
                    newDataWithinRange = True
                End If
            ElseIf index = maxIndex Then
                If IntValue < engineData.comp(tempIndex).loadArray(maxIndex - 1) Then
                    newDataWithinRange = True
                End If
            ElseIf ((IntValue < engineData.comp(tempIndex).loadArray(index - 1)) And _
                 (IntValue > engineData.comp(tempIndex).loadArray(index + 1))) Then
                newDataWithinRange = True
            End If
            If doNotCheckFlag = True Then
                newDataWithinRange = True
            End If
            If newDataWithinRange = True Then
                ' The cell is redrawn from the stored ECU value, so it shows the value after
                ' rounding to ECU units.
                engineData.comp(tempIndex).loadArray(index) = IntValue
                tm = engineData.loadType
                Select Case tm
                    Case LOAD_TYPE_TPS
                        loadGrid(0, index).Value = EcuUnitsToPercent(engineData.comp(myIndex).loadArray(index)).ToString(loadFormat)
                    Case LOAD_TYPE_MAP
                        loadGrid(0, index).Value = EcuUnitsToPressure(engineData.comp(myIndex).loadArray(index)).ToString(loadFormat)
                    Case LOAD_TYPE_MAF
                        loadGrid(0, index).Value = EcuUnitsToGramsPerRev(engineData.comp(myIndex).loadArray(index)).ToString(loadFormat)
                End Select
            Else
                ' On rejection loadArray keeps its old entry, and the cell text typed by the user
                ' is overwritten with it.
                frmMain.myMsgBox("load axis must be decreasing", myMsgBoxType.Ok)
                tm = engineData.loadType
                Select Case tm
                    Case LOAD_TYPE_TPS
                        loadGrid(0, index).Value = EcuUnitsToPercent(engineData.comp(myIndex).loadArray(index)).ToString(loadFormat)
                    Case LOAD_TYPE_MAP
                        loadGrid(0, index).Value = EcuUnitsToPressure(engineData.comp(myIndex).loadArray(index)).ToString(loadFormat)
                    Case LOAD_TYPE_MAF
                        loadGrid(0, index).Value = EcuUnitsToGramsPerRev(engineData.comp(myIndex).loadArray(index)).ToString(loadFormat)
                End Select

            End If
        Else

            ' The temperature checks mirror the load checks with the comparisons reversed.
            maxIndex = CByte(UBound(engineData.comp(tempIndex).tempArray))
            If index = 0 Then
                If IntValue < engineData.comp(tempIndex).tempArray(1) Then
                    newDataWithinRange = True
                End If
            ElseIf index = maxIndex Then
                If IntValue > engineData.comp(tempIndex).tempArray(maxIndex - 1) Then
                    newDataWithinRange = True
                End If
            ElseIf ((IntValue > engineData.comp(tempIndex).tempArray(index - 1)) And _
                 (IntValue < engineData.comp(tempIndex).tempArray(index + 1))) Then
                newDataWithinRange = True
            End If
            If doNotCheckFlag = True Then
                newDataWithinRange = True
            End If
            If newDataWithinRange = True Then
                engineData.comp(tempIndex).tempArray(index) = IntValue
                tempGrid(index, 0).Value = EcuUnitsToTemperature(engineData.comp(myIndex).tempArray(index)).ToString(tempFormat)
            Else
                frmMain.myMsgBox("Temp axis must be increasing", myMsgBoxType.Ok)
                tempGrid(index, 0).Value = EcuUnitsToTemperature(engineData.comp(myIndex).tempArray(index)).ToString(tempFormat)
            End If
        End If

    End Sub


    ''' <summary>
    ''' When the Enable box is checked, all three grids are made editable and given their normal
    ''' colors; otherwise they are disabled and every cell is painted DISABLE_COLOR. The locals hide
    ''' the fields of the same names, so the form's myColor and myEnable stay unchanged. Every table
    ''' cell is repainted, which wipes the live-point highlight.
    ''' </summary>
    Private Sub enableGrid()

        Dim i As Integer
        Dim coll, row As Integer
        Dim myColor As Color
        Dim myAxisColor As Color
        Dim myEnable As Boolean


        If compEnable.Checked = True Then
            myColor = Me.myColor
            myAxisColor = axisBackColor
            myEnable = True
        Else
            myColor = DISABLE_COLOR
            myAxisColor = DISABLE_COLOR
            myEnable = False
        End If

        With grid
            .Enabled = myEnable
            For coll = 0 To (.ColumnCount - 1)
                For row = 0 To (.RowCount - 1)
                    .Item(coll, row).Style.BackColor = myColor
                Next row
            Next coll
        End With

        With loadGrid
            .Enabled = myEnable
            For coll = 0 To (.ColumnCount - 1)
                For row = 0 To (.RowCount - 1)
                    .Item(coll, row).Style.BackColor = myAxisColor
                Next row
            Next coll
        End With

        With tempGrid
            .Enabled = myEnable
            For coll = 0 To (.ColumnCount - 1)
                For row = 0 To (.RowCount - 1)
                    .Item(coll, row).Style.BackColor = myAxisColor
                Next row
            Next coll
        End With

    End Sub

    Private Sub menuSmoothR_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuSmoothR.Click
        SmoothR()
    End Sub

    Private Sub menuSmoothC_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuSmoothC.Click
        SmoothC()
    End Sub


    ''' <summary>
    ''' Fills a whole axis evenly between the Min and Max boxes. The load axis (Tag 0) runs from Max
    ''' down to Min over 4 points, so Max 100 and Min 0 give 100, 66.7, 33.3, 0. The temperature
    ''' axis (Tag 1) runs from Min up to Max over 8 points, so 0 to 70 gives steps of 10. The
    ''' ordering checks are skipped because each point is written while its neighbours still hold
    ''' their old values.
    ''' </summary>
    Private Sub afbuttonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim index As Integer
        Dim addValue As Single
        Dim range As Single
        Dim minNumber As Single
        Dim maxNumber As Single
        Dim fillValue As Single
        Dim maxIndex As Integer
        Dim i As Integer

        index = CInt(DirectCast(sender, Button).Tag)

        minNumber = Convert.ToSingle(afText(1).SingleValue)
        maxNumber = Convert.ToSingle(afText(0).SingleValue)

        ' Equal or reversed limits are refused with a message, and nothing is written.
        If minNumber < maxNumber Then
            If index = 0 Then
                maxIndex = 3
                range = minNumber - maxNumber
                addValue = range / maxIndex
                For i = 0 To 3
                    fillValue = maxNumber + (addValue * i)
                    adjustCompXYArray(fillValue, i, LOAD_FLAG, True)
                Next i
            Else
                maxIndex = 7
                range = maxNumber - minNumber
                addValue = range / maxIndex
                For i = 0 To 7
                    fillValue = minNumber + (addValue * i)
                    adjustCompXYArray(fillValue, i, TEMP_FLAG, True)
                Next i
            End If

            ' The grids are redisplayed before the table is sent.
            Call UpdateText()
            frmEthernet.WriteCompA(CByte(myIndex))
        Else
            frmMain.myMsgBox("min must be less than max", myMsgBoxType.Ok)

        End If
    End Sub


    ''' <summary>
    ''' Finds the two load rows and two temperature columns that bracket the live operating point
    ''' and moves the red highlight there. HighlightGrid(True) repaints the previously marked cells
    ''' in the normal color, so it must run before the lookup indices are reset.
    ''' </summary>
    Private Sub compALookup()
        ' do interpolation
        Dim x As Integer
        Dim y As Integer
        Dim oldFactor As Single
        Dim xFactor As Single
        Dim yFactor As Single

        HighlightGrid(True)
        Dim maxX As Byte = 7
        Dim maxY As Byte = 3
        ' The indices reset to 0, so a value beyond the start of an axis lands on the first cell.
        lookupX1 = 0
        lookupX2 = 0
        lookupY1 = 0
        lookupY2 = 0
        ' x = temp
        ' y = load

        Select Case myIndex
            Case 0  ' fuel air
                tempValue = TemperatureToEcuUnits(realTimeData.air.cal)

            Case 2  ' ignition air
                tempValue = TemperatureToEcuUnits(realTimeData.air.cal)

            Case 1  ' fuel coolant
                tempValue = TemperatureToEcuUnits(realTimeData.water.cal)

            Case 3  ' igntion coolant 
                tempValue = TemperatureToEcuUnits(realTimeData.water.cal)

        End Select
        Dim tm As Byte = engineData.loadType
        Select Case tm
            Case LOAD_TYPE_MAP
                loadValue = realTimeData.map.cal
            Case LOAD_TYPE_MAF
                ' Live readings are scaled before they are compared with the raw loadArray
                ' entries: MAP as is, MAF × 100 and TPS × 10, so TPS 42.5 becomes 425.
                loadValue = realTimeData.mafLoad.cal * 100
            Case LOAD_TYPE_TPS
                loadValue = realTimeData.tps.cal * 10
        End Select

        ' Because the load axis decreases, the last row whose breakpoint lies above the load is
        ' the lower bracket. With loadArray {1000, 700, 400, 100} and load 500, rows 0 and 1
        ' match, giving rows 1 and 2. A load below every breakpoint gives 3 and 4, clamped to 3,
        ' and one above every breakpoint leaves both at 0.
        For y = 0 To maxY
            If loadValue < engineData.comp(myIndex).loadArray(y) Then
                lookupY1 = CByte(y)
                lookupY2 = CByte(y + 1)
            End If
        Next y

        If lookupY2 > maxY Then
            lookupY2 = maxY
        End If

        ' Because temperature increases, the last column whose breakpoint lies below the
        ' temperature is the lower bracket. With tempArray 0, 100, ..., 700 and temperature 250,
        ' the result is columns 2 and 3, and a temperature above 700 gives 7 and 8, clamped to 7.
        For x = 0 To maxX
            If tempValue > engineData.comp(myIndex).tempArray(x) Then
                lookupX1 = CByte(x)
                lookupX2 = CByte(x + 1)
            End If
        Next x

        If lookupX2 > maxX Then
            lookupX2 = maxX
        End If

        HighlightGrid(False)
    End Sub


    ''' <summary>
    ''' Paints the four bracketing cells in the table color (True, to clear) or red (False, to
    ''' mark), then recomputes the cursor. It does nothing when offline or when the table is
    ''' disabled. With clamped indices, fewer than four distinct cells are painted.
    ''' </summary>
    Private Sub HighlightGrid(ByVal backGroundFlag As Boolean)
        Dim tempColor As System.Drawing.Color

        If ecuOnline Then
            If myEnable = True Then
                Me.SuspendLayout()
                If backGroundFlag = True Then
                    tempColor = myColor
                Else
                    tempColor = Color.Red
                End If
                grid(lookupX1, lookupY1).Style.BackColor = tempColor
                grid(lookupX1, lookupY2).Style.BackColor = tempColor
                grid(lookupX2, lookupY1).Style.BackColor = tempColor
                grid(lookupX2, lookupY2).Style.BackColor = tempColor
                updateCursorDot()
                Me.ResumeLayout()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Places the cursor cross inside the highlighted block by interpolating between cell centres.
    ''' It starts from the centre of cell (lookupX1, lookupY1 + 1), measured from the display
    ''' rectangle of the cell one column right and one row down, or of its left or upper neighbour
    ''' when that cell lies past the last column or row. It then shifts by the live values' position
    ''' between the bracketing breakpoints.
    ''' </summary>
    Private Sub updateCursorDot()
        ' update
        Dim deltaXnum As Single
        Dim deltaXdom As Single
        Dim deltaYnum As Single
        Dim deltaYdom As Single
        Dim rec As System.Drawing.Rectangle
        Dim x1, x2, y1, y2 As Byte
        Dim dX As Single
        Dim dY As Single
        Dim cellWidth As Single
        Dim cellHeight As Single
        Dim cursorX As Single
        Dim cursorY As Single

        ' x1 and y1 point one column right and one row down from the lower bracket.
        x1 = lookupX1 + 1
        y1 = lookupY1 + 1
        ' in this case it doesn't matter if it is Load or rpm the columns & rows are equal

        cellWidth = grid.Columns(2).Width
        cellHeight = grid.Rows(2).Height
        cursorX = (grid.RowHeadersWidth + cellWidth * x1)
        cursorY = (grid.ColumnHeadersHeight + cellHeight * y1)

        If ((x1 < grid.ColumnCount) And (y1 < grid.RowCount)) Then

            rec = grid.GetCellDisplayRectangle(x1, y1, True)
            ' The right edge of column x1 minus 1.5 cell widths is the centre of column lookupX1,
            ' and the bottom of row y1 minus half a height is the centre of row lookupY1 + 1.
            cursorX = CSng((rec.Left + rec.Width) - ((3 * cellWidth) / 2))
            cursorY = CSng(((rec.Top + rec.Height) - (cellHeight / 2)))

        ElseIf ((x1 >= grid.ColumnCount) And (y1 < grid.RowCount)) Then

            ' Past the last column, the last column's rectangle is used; its centre is column
            ' lookupX1 itself.
            rec = grid.GetCellDisplayRectangle(x1 - 1, y1, True)
            cursorX = CSng((rec.Left + rec.Width) - ((1 * cellWidth) / 2))
            cursorY = CSng(((rec.Top + rec.Height) - (cellHeight / 2)))

        ElseIf ((x1 < grid.ColumnCount) And (y1 >= grid.RowCount)) Then

            ' Past the last row, the start point is one row height below the last row's centre,
            ' and the dY step below brings it back.
            rec = grid.GetCellDisplayRectangle(x1, y1 - 1, True)
            cursorX = CSng((rec.Left + rec.Width) - ((3 * cellWidth) / 2))
            cursorY = CSng(((rec.Top + rec.Height) + (cellHeight / 2)))

        Else

            rec = grid.GetCellDisplayRectangle(x1 - 1, y1 - 1, True)
            cursorX = CSng((rec.Left + rec.Width) - ((1 * cellWidth) / 2))
            cursorY = CSng(((rec.Top + rec.Height) + (cellHeight / 2)))

        End If
        ' rec.X and rec.y values are consisent with the absolute cell helght & width
        ' this helps to anchor the  values.
        ' cursorX and Y represent the bottom right corner 


        Dim valueX As Single
        Dim valueX1 As Single
        Dim valueX2 As Single

        valueX = tempValue

        valueX1 = engineData.comp(myIndex).tempArray(lookupX1)
        valueX2 = engineData.comp(myIndex).tempArray(lookupX2)

        ' dX moves from column lookupX1's centre toward lookupX2's: breakpoints 600 and 800 with
        ' temperature 650 and width 50 give 12.5 pixels.
        If valueX2 = valueX1 Then
            dX = 0
        Else
            dX = (valueX - valueX1) / (valueX2 - valueX1) * cellWidth
            ' An all-zero rectangle, which is what a cell that is not displayed returns, pulls the
            ' cursor to x = 5.
            If rec.X = 0 Then
                dX = -cursorX + 5

            End If
        End If
        cursorX += dX

        Dim valueY As Single
        Dim valueY1 As Single
        Dim valueY2 As Single

        valueY = loadValue

        valueY1 = engineData.comp(myIndex).loadArray(lookupY1)
        valueY2 = engineData.comp(myIndex).loadArray(lookupY2)

        ' From the centre of row lookupY1 + 1, dY moves up as the load rises from the lookupY2
        ' breakpoint toward the lookupY1 breakpoint; breakpoints 700 and 400 with load 500 move it
        ' a third of a row up. Equal breakpoints, at a clamped end, move it up one full row to
        ' lookupY1's centre.
        If valueY2 = valueY1 Then
            dY = -cellHeight
        Else
            dY = -(valueY - valueY2) / (valueY1 - valueY2) * cellHeight
        End If
        cursorY += dY

        ' A rectangle origin under 2 pixels means the cell was not displayed, so the cross is
        ' parked at -10, where its 5-pixel arms stay off the grid.
        If (rec.X < 2) Then
            cursorDotX = -10
        Else
            cursorDotX = cursorX
        End If

        If (rec.Y < 2) Then
            cursorDotY = -10
        Else
            cursorDotY = cursorY
        End If


    End Sub

    ''' <summary>
    ''' Draws a blue cross with 5-pixel arms centred on cursorDotX and cursorDotY, under the same
    ''' online and enabled conditions that HighlightGrid uses.
    ''' </summary>
    Private Sub Grid_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles grid.Paint

        If ecuOnline Then
            If myEnable = True Then
                ' draw cursor
                e.Graphics.DrawLine(PenB2, cursorDotX - 5, cursorDotY - 5, cursorDotX + 5, cursorDotY + 5)
                e.Graphics.DrawLine(PenB2, cursorDotX - 5, cursorDotY + 5, cursorDotX + 5, cursorDotY - 5)
            End If
        End If
    End Sub


End Class
