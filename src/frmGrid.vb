''' <summary>
''' Edits one of three ECU calibration tables (fuel, ignition or closed-loop target lambda), picked
''' by the constructor's typeFlag, in a MyDataGridView whose columns are RPM points and whose rows
''' are load points. Every edit follows the same path. FindMaxMinSelectedRegion fixes a rectangle in
''' shared fields, undoSave snapshots the raw table, and the Adjust helpers round each new value
''' through raw ECU units into frmGlobal.arrayData; then frmEthernet writes that rectangle and the
''' matching 3D plot is redrawn. The public updateCursor restores the cells of the old red block and
''' paints the four cells at the live lookup indices red, and updateCursorDot places a blue cross
''' and staged borders that Grid_Paint draws. Cell colours come from getGridColor, which chooses
''' tracer colour, gradient colour or the stored marker background for each cell. SetupWindow must
''' run after New before the grid has size or data, and gridSetupFlag stays False until it ends so
''' layout and enable handlers do nothing before then.
''' </summary>
Public Class frmGrid
    ''' <summary>
    ''' False from construction until the end of SetupWindow; GridMove, enableGradient and the
    ''' enable check box handler exit while it is False, so no layout runs on an empty grid and no
    ''' enable value is written to the ECU during setup.
    ''' </summary>
    Dim gridSetupFlag As Boolean

    ''' <summary>
    ''' The three table kinds. A typeFlag matching none of them leaves arrayIndex at 0, so every
    ''' Select Case in this class falls to its Debug.Print branch and nothing is stored or written.
    ''' </summary>
    Const FUEL_ARRAY_INDEX As Integer = 1
    Const IGNITION_ARRAY_INDEX As Integer = 2
    Const DESIRED_LAMBDA_INDEX As Integer = 3

    ''' <summary>
    ''' Set once in New and never changed; it decides which arrayData table, converter, ECU write
    ''' and 3D plot every method uses.
    ''' </summary>
    Dim arrayIndex As Integer
    ''' <summary>
    ''' Index into frmGlobal.saveWindow, where this form's position, size, window state and open
    ''' flag are kept between sessions.
    ''' </summary>
    Dim WindowNumber As Integer

    ''' <summary>
    ''' Cells are addressed Grid(rpmIndex, loadIndex), column first, everywhere in this class, which
    ''' matches the (rpm, load) order of the arrayData raw and cal arrays.
    ''' </summary>
    Public WithEvents Grid As New MyDataGridView
    Dim editLeaveCellFlag As Boolean
    Dim editCellFlag As Boolean

    ''' <summary>
    ''' Inclusive bounding rectangle written by FindMaxMinSelectedRegion (or taken from the red
    ''' block) and read by every edit operation that follows. It keeps its last value, so code that
    ''' ignores a False return from FindMaxMinSelectedRegion works on the previous rectangle.
    ''' </summary>
    Dim selectedRowMax As Integer
    Dim selectedRowMin As Integer
    Dim selectedColMax As Integer
    Dim selectedColMin As Integer

    ''' <summary>
    ''' The four lookup indices currently painted red. updateCursor compares the live indices to
    ''' these to decide whether a repaint is needed, and HighlightGrid uses them to restore the old
    ''' cells' colours.
    ''' </summary>
    Dim cursorCurrent As New cursorDataType
    ''' <summary>
    ''' Position of the blue cross in grid client pixels, set by updateCursorDot and drawn by
    ''' Grid_Paint; -10 places the cross outside the visible area.
    ''' </summary>
    Dim cursorDotX As Single
    Dim cursorDotY As Single
    Dim PenB2 As New System.Drawing.Pen(System.Drawing.Color.Blue, 2)

    ''' <summary>
    ''' Staged-border state built by updateCursorDot and drawn by Grid_Paint; the two line flags let
    ''' the RPM edge and the load edge be drawn independently.
    ''' </summary>
    Dim drawStagedBordersFlag As Boolean
    Dim stagedBorderX(1) As Single
    Dim stagedBorderY(1) As Single
    Dim stagedBorderDrawRpmLine As Boolean
    Dim stagedBorderDrawLoadLine As Boolean

    Dim PenBlack2 As New System.Drawing.Pen(System.Drawing.Color.Black, 2)

    ''' <summary>
    ''' Makes the next updateCursor repaint even when the lookup indices have not moved. Every
    ''' operation that recolours cells sets it, because recolouring overwrites the red block with
    ''' normal colours.
    ''' </summary>
    Dim forceCursorUpdateFlag As Boolean

    ''' <summary>
    ''' Cells the live cursor has visited while the real-time tracer is on. getGridColor checks this
    ''' before anything else, so a visited cell shows the tracer colour whatever its value. The
    ''' bounds 0..26 cap the grid at 27 columns and 27 rows.
    ''' </summary>
    Dim tracerArray(26, 26) As Boolean
    ''' <summary>
    ''' Per-cell state for the lambda adjustment menus. Only FACTOR_ARRAY_OK cells are adjusted; an
    ''' adjustment marks the cell LOCKED so repeated clicks do not compound, and drive-to-tune setup
    ''' marks cells with too few samples AVERAGE_TOO_LOW, which also excludes them. clearLock resets
    ''' all cells to OK.
    ''' </summary>
    Dim factorArray(26, 26) As Byte
    Const FACTOR_ARRAY_OK = 0
    Const FACTOR_ARRAY_LOCKED = 1
    Const FACTOR_ARRAY_AVERAGE_TOO_LOW = 2

    Dim testRectCol As Rectangle
    Dim testRectRow As Rectangle

    ''' <summary>
    ''' Vertices of the staged RPM border polyline in grid pixels. After updateCursorDot the count
    ''' holds the number of segments, one less than the number of points, because Grid_Paint draws
    ''' from point i to point i+1.
    ''' </summary>
    Dim stagedPointRpmCount As Integer
    Dim stagedPointRpmX(50) As Integer
    Dim stagedPointRpmY(50) As Integer

    ''' <summary>
    ''' Vertices of the staged load border polyline, counted the same way as the RPM points.
    ''' </summary>
    Dim stagedPointLoadCount As Integer
    Dim stagedPointLoadX(50) As Integer
    Dim stagedPointLoadY(50) As Integer

    ''' <summary>
    ''' Smallest and largest displayed cell value, found by pickMaxMinGradient and passed to the
    ''' gradient dialog as the table's range.
    ''' </summary>
    Dim gridMaxValue As Single
    Dim gridMinValue As Single

    ''' <summary>
    ''' Two separate frmGradient instances created with different constructor arguments:
    ''' setupGradient shows the first, and setupTracer shows the second.
    ''' </summary>
    Public myFrmGradient As New frmGradient(0)
    Public myFrmTracer As New frmGradient(1)

    ''' <summary>
    ''' Five colour stops, each with a threshold value and RGB, built by initGridColor and
    ''' interpolated by pickColor.
    ''' </summary>
    Dim gridGradientColor(4) As myGradientColorStruct

    ''' <summary>
    ''' This window's copy of the gradient and tracer settings. SetupWindow loads it from the
    ''' per-table copy in frmGlobal, and Deactivate writes it back.
    ''' </summary>
    Dim gridGradient As myGradientStruct

    ''' <summary>
    ''' Created in New rather than by the designer; New clears MenuStrip1 and adds these three, so
    ''' they are its only items.
    ''' </summary>
    Private WithEvents EnableCheck As MyToolStripCheckBox
    Private WithEvents tracerSetupButton As MyToolStripButton
    Private WithEvents tracerClearButton As MyToolStripButton

    ''' <summary>
    ''' When the form gains focus, frmGlobal and frmMain are told which table is active. The cursor
    ''' is then rebuilt from the live lookup indices and painted red.
    ''' </summary>
    Private Sub frmGrid_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        Select Case arrayIndex
            Case FUEL_ARRAY_INDEX
                frmGlobal.windowWithFocus = 1
                frmMain.SetupMarkers(1)
            Case IGNITION_ARRAY_INDEX
                frmGlobal.windowWithFocus = 2
                frmMain.SetupMarkers(2)
            Case DESIRED_LAMBDA_INDEX
                frmGlobal.windowWithFocus = 19
                frmMain.SetupMarkers(3)
            Case Else
                Debug.Print("Error 13")
        End Select
        ' Receives arrayIndex itself here, and 0 on Deactivate, so frmMain's add, multiply and
        ' smooth controls follow the focused table.
        frmMain.SetupAddMultSmooth(arrayIndex)
        editCellFlag = False
        UpdateEnable()

        ' The same test as FUEL_ARRAY_INDEX. The fuel table has its own lookup indices; ignition
        ' and target lambda share the general ones, as in updateCursor.
        If arrayIndex = 1 Then 'fuel
            cursorCurrent.loadIndexLow = frmGlobal.realTimeData.lookupLoad1Fuel
            cursorCurrent.loadIndexHigh = frmGlobal.realTimeData.lookupLoad2Fuel
            cursorCurrent.rpmIndexLow = frmGlobal.realTimeData.lookupRpm1Fuel
            cursorCurrent.rpmIndexHigh = frmGlobal.realTimeData.lookupRpm2Fuel
        Else
            cursorCurrent.loadIndexLow = frmGlobal.realTimeData.lookupLoad1
            cursorCurrent.loadIndexHigh = frmGlobal.realTimeData.lookupLoad2
            cursorCurrent.rpmIndexLow = frmGlobal.realTimeData.lookupRpm1
            cursorCurrent.rpmIndexHigh = frmGlobal.realTimeData.lookupRpm2
        End If
        ' Paints the rebuilt block red now. The force flag then makes the next updateCursor
        ' restore these cells and repaint at whatever the indices are by then.
        HighlightGrid(cursorCurrent, False)
        setupGridMenuStrip()
        forceCursorUpdateFlag = True
    End Sub

    ''' <summary>
    ''' Captions carry the current add/subtract, multiply/divide and AFR amounts from frmMain's tool
    ''' strip, trimmed and placed after space-padded labels so the amounts line up in the
    ''' fixed-width Courier New font set in SetupWindow. This runs on each activation, so the
    ''' captions match the latest tool strip text.
    ''' </summary>
    Public Sub setupGridMenuStrip()
        MenuItemAdd.Text = "Add Selected                  " & Trim(frmMain.ToolStripAddSubText.Text)
        MenuItemSubtract.Text = "Subtract Selected             " & Trim(frmMain.ToolStripAddSubText.Text)
        MenuItemDivide.Text = "Divide Selected               " & Trim(frmMain.ToolStripMultDivideText.Text)
        MenuItemMultiply.Text = "Multiply  Selected            " & Trim(frmMain.ToolStripMultDivideText.Text)
        MenuItemSmartAdd.Text = "Add Red Block                 " & Trim(frmMain.ToolStripAddSubText.Text)
        MenuItemSmartSubtract.Text = "Subtract Red Block            " & Trim(frmMain.ToolStripAddSubText.Text)
        MenuItemSmartDivide.Text = "Divide Red Block              " & Trim(frmMain.ToolStripMultDivideText.Text)
        MenuItemSmartMultiply.Text = "Multiply Red Block            " & Trim(frmMain.ToolStripMultDivideText.Text)
        menuAfrMultiply.Text = "Lambda/AFR Red Block Adjust   " & Trim(frmMain.ToolStripAfrText.Text)
        menuAfrMultiply1.Text = "Lambda/AFR Selected Adjust    " & Trim(frmMain.ToolStripAfrText.Text)
        menuAfrMultiply2.Text = "Lambda/AFR Target Red Block Adjust"
        menuAfrMultiply3.Text = "Lambda/AFR Target Selected Adjust"
    End Sub

    ''' <summary>
    ''' Losing focus clears the selection and reports no active table (0) to frmGlobal and frmMain.
    ''' The gradient settings are copied back to frmGlobal's per-table copy, which a later
    ''' SetupWindow loads again.
    ''' </summary>
    Private Sub frmGrid_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        Grid.ClearSelection()
        frmGlobal.windowWithFocus = 0
        frmMain.SetupMarkers(0)
        frmMain.SetupAddMultSmooth(0)
        Select Case arrayIndex
            Case FUEL_ARRAY_INDEX
                frmGlobal.fuelGradient = gridGradient
            Case IGNITION_ARRAY_INDEX
                frmGlobal.ignitionGradient = gridGradient
            Case DESIRED_LAMBDA_INDEX
                frmGlobal.desiredLambdaGradient = gridGradient
        End Select
    End Sub

    Private Sub frmGrid_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' The open flag is cleared only when the user closes the window; other close reasons leave
        ' it as it was. The window state is saved in every case.
        If e.CloseReason = CloseReason.UserClosing Then
            frmGlobal.saveWindow(WindowNumber).open = False
        End If
        frmGlobal.saveWindow(WindowNumber).windowState = Me.WindowState
        ' With overrideDisposeFlag set, the close is cancelled and the form is hidden, so this
        ' instance keeps its grid, tracer marks and lock states.
        If frmGlobal.overrideDisposeFlag Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Applies value * mult + add to each cell of the selected rectangle, or of the red block when
    ''' smartAddFlag is pending. Example: add 0.5 and mult 1 turn a cell showing 3.00 into 3.50
    ''' before the ECU rounding in AdjustArray. With nothing selected and no smartAddFlag it does
    ''' nothing: no undo snapshot, no write and no plot update.
    ''' </summary>
    Public Sub ModifyGrid(ByVal add As Single, ByVal mult As Single)
        Dim rpmLoop As Integer
        Dim loadLoop As Integer
        Dim testFlag As Boolean
        Dim tempSingle As Single

        If FindMaxMinSelectedRegion() = True Then
            ' The snapshot is taken before any cell changes, so undo returns the table to its
            ' state before this operation.
            undoSave()
            For loadLoop = selectedRowMin To selectedRowMax
                For rpmLoop = selectedColMin To selectedColMax
                    ' Reads the displayed value, which is a string or a pasted Single, through
                    ' late-bound conversion. The operation therefore starts from the already
                    ' rounded calibrated value, and text that is not numeric throws here.
                    tempSingle = Grid(rpmLoop, loadLoop).Value * mult + add
                    AdjustArray(tempSingle, rpmLoop, loadLoop)
                Next rpmLoop
            Next loadLoop

            ' Only the edited rectangle is sent, with row (load) bounds first and column (RPM)
            ' bounds second, matching the order used by every ECU write in this class.
            Select Case arrayIndex
                Case FUEL_ARRAY_INDEX ' fuel
                    testFlag = frmEthernet.WriteFuelArray(selectedRowMin, selectedRowMax, selectedColMin, selectedColMax)
                Case IGNITION_ARRAY_INDEX
                    testFlag = frmEthernet.WriteIgnitionArray(selectedRowMin, selectedRowMax, selectedColMin, selectedColMax)
                Case DESIRED_LAMBDA_INDEX
                    testFlag = frmEthernet.WriteDesiredLambdaArray(selectedRowMin, selectedRowMax, selectedColMin, selectedColMax)
                Case Else
                    Debug.Print("Error 12")
            End Select
            Update3Dplots()
        End If
    End Sub

    ''' <summary>
    ''' Stores one value and refreshes its cell. The Adjust helper rounds the value through raw ECU
    ''' units into both arrayData arrays, the cell shows the rounded value in the table's own
    ''' format, and the colour is recomputed because gradient colours depend on the value. An
    ''' unknown arrayIndex leaves the cell and arrays unchanged.
    ''' </summary>
    Public Sub AdjustArray(ByVal value As Single, ByVal col As Integer, ByVal row As Integer)
        Dim tempSingle As Single = value

        Select Case arrayIndex
            Case FUEL_ARRAY_INDEX
                tempSingle = AdjustFuelArray(tempSingle, col, row)
                Grid(col, row).Value = tempSingle.ToString(frmGlobal.arrayData.fuel.format)
                Grid(col, row).Style.BackColor = getGridColor(col, row)
            Case IGNITION_ARRAY_INDEX
                tempSingle = AdjustIgnitionArray(tempSingle, col, row)
                Grid(col, row).Value = tempSingle.ToString(frmGlobal.arrayData.ignition.format)
                Grid(col, row).Style.BackColor = getGridColor(col, row)
            Case DESIRED_LAMBDA_INDEX
                tempSingle = AdjustDesiredLambdaArray(tempSingle, col, row)
                Grid(col, row).Value = tempSingle.ToString(frmGlobal.arrayData.desiredLambda.format)
                Grid(col, row).Style.BackColor = getGridColor(col, row)
            Case Else
                Debug.Print("Error 11")
        End Select
    End Sub

    ''' <summary>
    ''' Replaces a column segment with a straight line between its end cells. Example: rowMin 2
    ''' holds 4.0 and rowMax 6 holds 6.0, so the slope is 0.5 and rows 2..6 become 4.0, 4.5, 5.0,
    ''' 5.5 and 6.0. The end values are read once before the loop, so cells written during the loop
    ''' do not change the line, and the ends are rewritten only by re-rounding.
    ''' </summary>
    Private Sub SmoothCol(ByVal col As Integer, ByVal rowMin As Integer, ByVal rowMax As Integer)
        Dim slope As Single
        Dim loadLoop As Integer
        Dim rowDelta As Integer = rowMax - rowMin

        ' A one-cell segment (rowDelta 0) is left untouched, which also avoids dividing by zero.
        If rowDelta <> 0 Then
            Dim tempSingle As Single = Grid(col, rowMax).Value
            Dim startValue As Single = Grid(col, rowMin).Value
            slope = (tempSingle - startValue) / rowDelta
            For loadLoop = rowMin To rowMax
                tempSingle = startValue + slope * (loadLoop - rowMin)
                AdjustArray(tempSingle, col, loadLoop)
            Next loadLoop
        End If
    End Sub

    ''' <summary>
    ''' The same linear interpolation as SmoothCol, but along a row between colMin and colMax; a
    ''' single column (colDelta 0) does nothing.
    ''' </summary>
    Private Sub SmoothRow(ByVal row As Integer, ByVal colMin As Integer, ByVal colMax As Integer)
        Dim rpmLoop As Integer
        Dim colDelta As Integer = colMax - colMin

        If colDelta <> 0 Then
            Dim slope As Single
            Dim tempSingle As Single = Grid(colMax, row).Value
            Dim startValue As Single = Grid(colMin, row).Value
            slope = (tempSingle - startValue) / colDelta
            For rpmLoop = colMin To colMax
                tempSingle = startValue + slope * (rpmLoop - colMin)
                AdjustArray(tempSingle, rpmLoop, row)
            Next rpmLoop
        End If
    End Sub

    ''' <summary>
    ''' Rounds the value through the ECU encoding: the value becomes raw units in a Byte and then
    ''' turns back into a calibrated value. The raw and cal arrays therefore agree, and the grid
    ''' shows exactly the value the ECU will hold.
    ''' </summary>
    Private Function AdjustDesiredLambdaArray(ByVal value As Single, ByVal col As Integer, ByVal row As Integer) As Single
        Dim rawValue As Byte = frmGlobal.LambdaByteToEcuUnits(value)
        Dim calValue As Single = frmGlobal.EcuUnitsToLambdaByte(rawValue)
        frmGlobal.arrayData.desiredLambda.raw(col, row) = rawValue
        frmGlobal.arrayData.desiredLambda.cal(col, row) = calValue
        Return calValue
    End Function

    ''' <summary>
    ''' Fuel version of the same round trip. The raw byte is what frmEthernet sends; the cal value
    ''' is what the grid and the 3D plot show.
    ''' </summary>
    Private Function AdjustFuelArray(ByVal value As Single, ByVal col As Integer, ByVal row As Integer) As Single
        Dim rawValue As Byte = frmGlobal.FuelTimeToEcuUnits(value)
        Dim calValue As Single = frmGlobal.EcuUnitsToFuelTime(rawValue)
        frmGlobal.arrayData.fuel.raw(col, row) = rawValue
        frmGlobal.arrayData.fuel.cal(col, row) = calValue
        Return calValue
    End Function

    ''' <summary>
    ''' Ignition version of the same round trip through raw units and back.
    ''' </summary>
    Private Function AdjustIgnitionArray(ByVal value As Single, ByVal col As Integer, ByVal row As Integer) As Single
        Dim rawValue As Byte = frmGlobal.IgnitionAngleToEcuUnits(value)
        Dim calValue As Single = frmGlobal.EcuUnitsToIgnitionAngle(rawValue)
        frmGlobal.arrayData.ignition.raw(col, row) = rawValue
        frmGlobal.arrayData.ignition.cal(col, row) = calValue
        Return calValue
    End Function

    ''' <summary>
    ''' Redraws only the 3D plot belonging to this table, and only when that plot is visible.
    ''' </summary>
    Public Sub Update3Dplots()
        Select Case arrayIndex
            Case FUEL_ARRAY_INDEX
                If frmGlobal.frm3DFuelPlot.Visible Then
                    frmGlobal.frm3DFuelPlot.DrawSurface()
                    frmGlobal.frm3DFuelPlot.Refresh()
                End If
            Case IGNITION_ARRAY_INDEX
                If frmGlobal.frm3DIgnitionPlot.Visible Then
                    frmGlobal.frm3DIgnitionPlot.DrawSurface()
                    frmGlobal.frm3DIgnitionPlot.Refresh()
                End If
            Case DESIRED_LAMBDA_INDEX
                If frmGlobal.frm3DLambdaDesired.Visible Then
                    frmGlobal.frm3DLambdaDesired.DrawSurface()
                    frmGlobal.frm3DLambdaDesired.Refresh()
                End If
            Case Else
                Debug.Print("Error 15")
        End Select
    End Sub

    ''' <summary>
    ''' Picks the table from typeFlag, sets the window number and check box caption, and shows the
    ''' four AFR menu items only on the fuel window. The grid is added here but not sized or filled;
    ''' SetupWindow does that.
    ''' </summary>
    Public Sub New(ByVal typeFlag As Byte)
        Me.SetStyle(CType(0, ControlStyles), True)
        Me.UpdateStyles()

        InitializeComponent()
        gridSetupFlag = False

        '*********************************************************
        EnableCheck = New MyToolStripCheckBox
        tracerClearButton = New MyToolStripButton
        tracerClearButton.Text = "Clear Tracer"
        tracerSetupButton = New MyToolStripButton
        tracerSetupButton.Text = "Setup Tracer"

        '*******************************************

        Select Case typeFlag
            Case FUEL_ARRAY_INDEX
                arrayIndex = FUEL_ARRAY_INDEX
                WindowNumber = 1
                EnableCheck.Text = "Enable Fuel"
                Me.menuAfrMultiply.Visible = True
                Me.menuAfrMultiply1.Visible = True
                Me.menuAfrMultiply2.Visible = True
                Me.menuAfrMultiply3.Visible = True
            Case IGNITION_ARRAY_INDEX
                arrayIndex = IGNITION_ARRAY_INDEX
                WindowNumber = 2
                EnableCheck.Text = "Enable Ignition"
                Me.menuAfrMultiply.Visible = False
                Me.menuAfrMultiply1.Visible = False
                Me.menuAfrMultiply2.Visible = False
                Me.menuAfrMultiply3.Visible = False
            Case DESIRED_LAMBDA_INDEX
                arrayIndex = DESIRED_LAMBDA_INDEX
                WindowNumber = 19
                EnableCheck.Text = "Enable Closed Loop Lambda Control"
                Me.menuAfrMultiply.Visible = False
                Me.menuAfrMultiply1.Visible = False
                Me.menuAfrMultiply2.Visible = False
                Me.menuAfrMultiply3.Visible = False
            Case Else
                Debug.Print("----- Unknown Grid -----")

        End Select

        Me.Controls.Add(Grid)
        ' Copied blocks carry values only, with no header text, so a block copied from this grid
        ' can be pasted back cell for cell by pasteFromClipboardToDataGridView.
        Grid.ClipboardCopyMode = DataGridViewClipboardCopyMode.EnableWithoutHeaderText

        ' Removes every item the designer placed on MenuStrip1, leaving only the check box and the
        ' two tracer buttons.
        MenuStrip1.Items.Clear()
        MenuStrip1.Items.Add(EnableCheck)
        MenuStrip1.Items.Add(tracerSetupButton)
        MenuStrip1.Items.Add(tracerClearButton)

    End Sub

    ''' <summary>
    ''' Brings the window up in a fixed order: it hides the form, marks it open, restores its
    ''' geometry, sets fonts and shortcuts, builds the columns and rows, loads the gradient and the
    ''' data, and only then sets gridSetupFlag and lays out the controls. The form stays hidden
    ''' until the end.
    ''' </summary>
    Public Sub SetupWindow()
        gridSetupFlag = False
        Me.Visible = False
        frmGlobal.saveWindow(WindowNumber).open = True

        ' The saved bounds are applied only while the form is Normal, and the saved state is
        ' applied afterwards. This way the stored bounds act as the restore bounds when the saved
        ' state is maximised.
        If (Me.WindowState = FormWindowState.Normal) Then
            Me.Top = frmGlobal.saveWindow(WindowNumber).top
            Me.Left = frmGlobal.saveWindow(WindowNumber).left
            Me.Width = frmGlobal.saveWindow(WindowNumber).width
            Me.Height = frmGlobal.saveWindow(WindowNumber).height
        End If
        Me.WindowState = frmGlobal.saveWindow(WindowNumber).windowState

        ' A starting size only; PictureBox1_Paint resizes the box to fit the rotated load caption.
        PictureBox1.Height = 77
        PictureBox1.Width = 77

        '**************************************************************
        ' Setup font sizes on the menu strip in case the user changes size
        '*************************************************************
        Label1.Font = New System.Drawing.Font("Arial", frmGlobal.fontSize8, System.Drawing.FontStyle.Regular)

        '*** Context menu *******************************************
        MenuItemAdd.Font = New System.Drawing.Font("Courier New", frmGlobal.fontSize8, System.Drawing.FontStyle.Regular)
        MenuItemSubtract.Font = New System.Drawing.Font("Courier New", frmGlobal.fontSize8, System.Drawing.FontStyle.Regular)
        MenuItemMultiply.Font = New System.Drawing.Font("Courier New", frmGlobal.fontSize8, System.Drawing.FontStyle.Regular)
        MenuItemDivide.Font = New System.Drawing.Font("Courier New", frmGlobal.fontSize8, System.Drawing.FontStyle.Regular)
        menuInterpolate.Font = New System.Drawing.Font("Courier New", frmGlobal.fontSize8, System.Drawing.FontStyle.Regular)
        menuInterpolateC.Font = New System.Drawing.Font("Courier New", frmGlobal.fontSize8, System.Drawing.FontStyle.Regular)
        menuInterpolateR.Font = New System.Drawing.Font("Courier New", frmGlobal.fontSize8, System.Drawing.FontStyle.Regular)
        MenuItemSmartAdd.Font = New System.Drawing.Font("Courier New", frmGlobal.fontSize8, System.Drawing.FontStyle.Regular)
        MenuItemSmartSubtract.Font = New System.Drawing.Font("Courier New", frmGlobal.fontSize8, System.Drawing.FontStyle.Regular)
        MenuItemSmartMultiply.Font = New System.Drawing.Font("Courier New", frmGlobal.fontSize8, System.Drawing.FontStyle.Regular)
        MenuItemSmartDivide.Font = New System.Drawing.Font("Courier New", frmGlobal.fontSize8, System.Drawing.FontStyle.Regular)

        menuItemCopy.Font = New System.Drawing.Font("Courier New", frmGlobal.fontSize8, System.Drawing.FontStyle.Regular)
        menuItemPaste.Font = New System.Drawing.Font("Courier New", frmGlobal.fontSize8, System.Drawing.FontStyle.Regular)
        menuUndo.Font = New System.Drawing.Font("Courier New", frmGlobal.fontSize8, System.Drawing.FontStyle.Regular)

        menuWeightedAverage.Font = New System.Drawing.Font("Courier New", frmGlobal.fontSize8, System.Drawing.FontStyle.Regular)
        menuWeightedAverageC.Font = New System.Drawing.Font("Courier New", frmGlobal.fontSize8, System.Drawing.FontStyle.Regular)
        menuWeightedAverageR.Font = New System.Drawing.Font("Courier New", frmGlobal.fontSize8, System.Drawing.FontStyle.Regular)

        menuAfrMultiply.Font = New System.Drawing.Font("Courier New", frmGlobal.fontSize8, System.Drawing.FontStyle.Regular)
        menuAfrMultiply1.Font = New System.Drawing.Font("Courier New", frmGlobal.fontSize8, System.Drawing.FontStyle.Regular)
        menuAfrMultiply2.Font = New System.Drawing.Font("Courier New", frmGlobal.fontSize8, System.Drawing.FontStyle.Regular)
        menuAfrMultiply3.Font = New System.Drawing.Font("Courier New", frmGlobal.fontSize8, System.Drawing.FontStyle.Regular)

        ' Ctrl with the keypad +, -, * and / acts on the selected cells; Alt with the same keys
        ' acts on the red block.
        MenuItemAdd.ShortcutKeys = CType((Keys.Control Or Keys.Add), Keys)
        MenuItemSubtract.ShortcutKeys = CType((Keys.Control Or Keys.Subtract), Keys)
        MenuItemMultiply.ShortcutKeys = CType((Keys.Control Or Keys.Multiply), Keys)
        MenuItemDivide.ShortcutKeys = CType((Keys.Control Or Keys.Divide), Keys)
        MenuItemSmartAdd.ShortcutKeys = CType((Keys.Alt Or Keys.Add), Keys)
        MenuItemSmartSubtract.ShortcutKeys = CType((Keys.Alt Or Keys.Subtract), Keys)
        MenuItemSmartMultiply.ShortcutKeys = CType((Keys.Alt Or Keys.Multiply), Keys)
        MenuItemSmartDivide.ShortcutKeys = CType((Keys.Alt Or Keys.Divide), Keys)
        menuInterpolate.ShortcutKeys = CType((Keys.Control Or Keys.H), Keys)
        menuUndo.ShortcutKeys = CType((Keys.Control Or Keys.Z), Keys)
        menuWeightedAverage.ShortcutKeys = CType((Keys.Control Or Keys.W), Keys)

        '*** Bogus context menu invisible *******************
        ToolStripMenuItem1.Visible = False
        ToolStripMenuItem2.Visible = False
        ToolStripMenuItem3.Visible = False
        ToolStripMenuItem4.Visible = False
        ToolStripMenuItem5.Visible = False
        ToolStripMenuItem6.Visible = False
        ToolStripMenuItem7.Visible = False
        ToolStripMenuItem8.Visible = False
        ToolStripMenuItem9.Visible = False

        ' Main-keyboard keys for the same four operations: plus, minus, the 8 key and the
        ' slash/question key, with Ctrl for the selection and Alt for the red block.
        ToolStripMenuItem1.ShortcutKeys = CType((Keys.Control Or Keys.Oemplus), Keys)
        ToolStripMenuItem2.ShortcutKeys = CType((Keys.Control Or Keys.OemMinus), Keys)
        ToolStripMenuItem3.ShortcutKeys = CType((Keys.Control Or Keys.D8), Keys)
        ToolStripMenuItem4.ShortcutKeys = CType((Keys.Control Or Keys.OemQuestion), Keys)
        ToolStripMenuItem5.ShortcutKeys = CType((Keys.Alt Or Keys.Oemplus), Keys)
        ToolStripMenuItem6.ShortcutKeys = CType((Keys.Alt Or Keys.OemMinus), Keys)
        ToolStripMenuItem7.ShortcutKeys = CType((Keys.Alt Or Keys.D8), Keys)
        ToolStripMenuItem8.ShortcutKeys = CType((Keys.Alt Or Keys.OemQuestion), Keys)

        ToolStripMenuItem9.ShortcutKeys = CType((Keys.Control Or Keys.R), Keys)

        menuItemCopy.ShortcutKeys = CType((Keys.Control Or Keys.C), Keys)
        menuItemPaste.ShortcutKeys = CType((Keys.Control Or Keys.V), Keys)
        frmGlobal.SetupLoadLabels()


        ' setup data grid view
        Grid.Font = New System.Drawing.Font("Arial", frmGlobal.fontSize8, System.Drawing.FontStyle.Regular)

        With Grid
            ' Both counts are one more than the stored value, so rpmPoints and loadPoints are the
            ' highest indices, not counts. Example: rpmPoints 16 gives 17 columns, 0 to 16. The
            ' totals must stay within the 27 by 27 tracerArray and factorArray.
            .ColumnCount = frmGlobal.arrayData.rpmPoints + 1
            .RowCount = frmGlobal.arrayData.loadPoints + 1
            Dim loop1 As Integer
            Dim loop2 As Integer

            For loop1 = 0 To .ColumnCount - 1
                .Columns(loop1).Name = frmGlobal.arrayData.rpmLabels(loop1)
                ' Every column must be NotSortable before ColumnHeaderSelect is set below, because
                ' DataGridView rejects that selection mode while any column can sort
                ' automatically.
                .Columns(loop1).SortMode = DataGridViewColumnSortMode.NotSortable
                .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                .Columns(loop1).DefaultCellStyle.Format = "F2"
            Next loop1

            ' A click on a column header selects the whole column, and single cells can still be
            ' selected.
            .SelectionMode = DataGridViewSelectionMode.ColumnHeaderSelect


            .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            .RowHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

            ' Loads the per-table gradient settings and tracer colour from frmGlobal.
            ' initGridColor builds the colour stops before LoadData uses them to colour the cells.
            Select Case arrayIndex
                Case FUEL_ARRAY_INDEX
                    gridGradient = frmGlobal.fuelGradient
                    gridGradient.tracerColor = frmGlobal.FuelTracerColor
                    initGridColor()
                Case IGNITION_ARRAY_INDEX
                    gridGradient = frmGlobal.ignitionGradient
                    gridGradient.tracerColor = frmGlobal.IgnitionTracerColor
                    initGridColor()
                Case DESIRED_LAMBDA_INDEX
                    gridGradient = frmGlobal.desiredLambdaGradient
                    gridGradient.tracerColor = frmGlobal.DesiredLambdaTracerColor
                    initGridColor()
            End Select


            LoadData()
        End With
        PictureBox1.Visible = True
        UpdateEnable()
        ' Set only after LoadData has filled the grid, so the GridMove call below is the first one
        ' that lays out the controls.
        gridSetupFlag = True

        GridMove()
        Grid.Visible = True
        Me.Visible = True


    End Sub


    ''' <summary>
    ''' Rebuilds the whole view from the raw table. Each cell's raw units are converted to a
    ''' calibrated value, stored in cal and shown; then every cell is recoloured. Undo, the weighted
    ''' averages, the gradient changes and clearGradient call it after changing raw data or colour
    ''' settings. The title shows primary or secondary tables and, for target lambda, lambda or AFR
    ''' display.
    ''' </summary>
    Public Sub LoadData()

        Dim MyGrid As MyDataGridView
        Dim rpmLoop As Integer
        Dim loadLoop As Integer
        MyGrid = Grid

        Select Case arrayIndex
            Case FUEL_ARRAY_INDEX
                Me.BackColor = frmGlobal.FuelFormsBackGroundColor
                If frmGlobal.usingSecondaryTablesFlag = True Then
                    Me.Text = "Secondary - Fuel Table - Injector Open Time (ms)"
                Else
                    Me.Text = "Primary - Fuel Table - Injector Open Time (ms)"
                End If
            Case IGNITION_ARRAY_INDEX
                Me.BackColor = frmGlobal.IgnitionFormsBackGroundColor
                If frmGlobal.usingSecondaryTablesFlag = True Then
                    Me.Text = "Secondary - Ignition Table - Degrees Before Top Dead Center"
                Else
                    Me.Text = "Primary - Ignition Table - Degrees Before Top Dead Center"
                End If
            Case DESIRED_LAMBDA_INDEX
                Me.BackColor = frmGlobal.FuelFormsBackGroundColor
                If frmGlobal.usingSecondaryTablesFlag = True Then
                    If frmGlobal.engineData.lambdaDisplayType = 0 Then
                        Me.Text = "Secondary - Closed Loop Target Lambda Table"
                    Else
                        Me.Text = "Secondary - Closed Loop Target AFR Table"
                    End If
                Else
                    If frmGlobal.engineData.lambdaDisplayType = 0 Then
                        Me.Text = "Primary - Closed Loop Target Lambda Table"
                    Else
                        Me.Text = "Primary - Closed Loop Target AFR Table"
                    End If
                End If
            Case Else
                Debug.Print("Error 16")
        End Select

        ' Every cal value is regenerated from raw here, so any cal value not backed by a raw byte
        ' is replaced.
        For rpmLoop = 0 To Grid.ColumnCount - 1
            For loadLoop = 0 To Grid.RowCount - 1

                Select Case arrayIndex
                    Case FUEL_ARRAY_INDEX
                        frmGlobal.arrayData.fuel.cal(rpmLoop, loadLoop) = EcuUnitsToFuelTime(frmGlobal.arrayData.fuel.raw(rpmLoop, loadLoop))
                        MyGrid(rpmLoop, loadLoop).Value = frmGlobal.arrayData.fuel.cal(rpmLoop, loadLoop).ToString(frmGlobal.arrayData.fuel.format)
                        ' Fuel cells get a tooltip with the logged lambda only when a lambda
                        ' sensor channel is set (nonzero) and a value has been logged (above 0;
                        ' clearGradient stores -1). With a nonzero sample count the tooltip also
                        ' shows the count in parentheses and the factor in brackets.
                        If frmGlobal.engineData.lambda1SensorChannel <> 0 Then

                            If frmGlobal.lambdaArray(rpmLoop, loadLoop) > 0 Then
                                If frmGlobal.lambdaArrayCounts(rpmLoop, loadLoop) > 0 Then
                                    Grid(rpmLoop, loadLoop).ToolTipText = frmGlobal.lambdaArray(rpmLoop, loadLoop).ToString("F2") & " (" & frmGlobal.lambdaArrayCounts(rpmLoop, loadLoop) & ") [" & frmGlobal.lambdaArrayFactor(rpmLoop, loadLoop) & "]"
                                Else
                                    Grid(rpmLoop, loadLoop).ToolTipText = frmGlobal.lambdaArray(rpmLoop, loadLoop).ToString("F2")
                                End If
                            Else
                                Grid(rpmLoop, loadLoop).ToolTipText = ""
                            End If
                        Else
                            Grid(rpmLoop, loadLoop).ToolTipText = ""
                        End If
                    Case IGNITION_ARRAY_INDEX
                        frmGlobal.arrayData.ignition.cal(rpmLoop, loadLoop) = EcuUnitsToIgnitionAngle(frmGlobal.arrayData.ignition.raw(rpmLoop, loadLoop))
                        MyGrid(rpmLoop, loadLoop).Value = frmGlobal.arrayData.ignition.cal(rpmLoop, loadLoop).ToString(frmGlobal.arrayData.ignition.format)
                    Case DESIRED_LAMBDA_INDEX
                        frmGlobal.arrayData.desiredLambda.cal(rpmLoop, loadLoop) = EcuUnitsToLambdaByte(frmGlobal.arrayData.desiredLambda.raw(rpmLoop, loadLoop))
                        MyGrid(rpmLoop, loadLoop).Value = frmGlobal.arrayData.desiredLambda.cal(rpmLoop, loadLoop).ToString(frmGlobal.arrayData.desiredLambda.format)
                    Case Else
                        Debug.Print("Error 17")
                End Select

                ' Format F2 affects only cells that hold numbers, such as pasted Singles; the
                ' Adjust paths already store formatted strings.
                MyGrid(rpmLoop, loadLoop).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                MyGrid(rpmLoop, loadLoop).Style.Format = "F2"
            Next loadLoop
        Next rpmLoop

        ' pick max min color gradient based on max and min
        If gridGradient.gradientType = frmGlobal.GRADIENT_TYPE_MAGNITUDE Then
            pickMaxMinGradient()
        End If

        For rpmLoop = 0 To Grid.ColumnCount - 1
            For loadLoop = 0 To Grid.RowCount - 1
                MyGrid(rpmLoop, loadLoop).Style.BackColor = getGridColor(rpmLoop, loadLoop)
            Next loadLoop
        Next rpmLoop
        MyGrid = Nothing
        ' The recolouring above removed the red block, so the next updateCursor must repaint it.
        forceCursorUpdateFlag = True
    End Sub

    ''' <summary>
    ''' Mirrors the table's enable byte into the check box: 0 is unchecked and any other value is
    ''' checked. Setting Checked raises CheckedChanged only when the state actually changes; after
    ''' setup, that handler writes the value to the ECU.
    ''' </summary>
    Public Sub UpdateEnable()

        Select Case arrayIndex
            Case FUEL_ARRAY_INDEX ' fuel
                If frmGlobal.engineData.fuelEnable = 0 Then
                    Me.EnableCheck.Checked = False
                Else
                    Me.EnableCheck.Checked = True
                End If
            Case IGNITION_ARRAY_INDEX ' ignition
                If frmGlobal.engineData.ignitionEnable = 0 Then
                    Me.EnableCheck.Checked = False
                Else
                    Me.EnableCheck.Checked = True
                End If
            Case DESIRED_LAMBDA_INDEX
                If frmGlobal.engineData.lambdaEnable = 0 Then
                    Me.EnableCheck.Checked = False
                Else
                    Me.EnableCheck.Checked = True
                End If
            Case Else
                Debug.Print("Error 18")
        End Select
    End Sub

    Private Sub frmGrid_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize

        GridMove()

    End Sub
    ''' <summary>
    ''' The load caption is hidden while the user drags the border and shown again when resizing
    ''' ends; the new geometry is then saved.
    ''' </summary>
    Private Sub frmGrid_ResizeBegin(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeBegin
        PictureBox1.Visible = False
    End Sub

    Private Sub frmGrid_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        PictureBox1.Visible = True
        SaveFormPosition()
    End Sub
    ''' <summary>
    ''' Lays out the menu strip, grid, RPM label and load caption, then sizes all columns equally.
    ''' </summary>
    Private Sub GridMove()
        Dim loop1 As Integer
        Dim colWidth As Integer

        If gridSetupFlag = False Then
            Exit Sub
        End If

        MenuStrip1.AutoSize = True
        MenuStrip1.Location = New System.Drawing.Point(10, 0)
        PictureBox1.Location = New System.Drawing.Point(0, 20)

        ' No columns exist before SetupWindow builds them, so there is nothing to size yet.
        If Grid.ColumnCount = 0 Then
            Exit Sub
        End If

        Grid.Location = New System.Drawing.Point(20, MenuStrip1.Bottom + 2)
        Grid.Width = Me.ClientRectangle.Width - 22
        ' The grid sits 20 pixels from the left edge, beside the rotated load caption.
        Grid.Height = Me.ClientRectangle.Height - 35
        Label1.Location = New System.Drawing.Point(Me.Width / 2, 2)
        Label1.Text = "RPM"
        Label1.TextAlign = ContentAlignment.TopCenter

        ' Centres the rotated load caption vertically against the grid.
        PictureBox1.Location = New System.Drawing.Point(3, Grid.Top + Grid.Height / 2 - PictureBox1.Height / 2)


        ' Integer division over ColumnCount + 1, because the row header takes one column's width.
        ' Example: grid width 800 with 17 columns gives 775 \ 18 = 43 pixels; any result below 42
        ' is raised to 42.
        colWidth = (Grid.Width - 25) \ (Grid.ColumnCount + 1)

        If colWidth < 42 Then
            colWidth = 42
        End If

        Grid.RowHeadersWidth = colWidth

        For loop1 = 0 To Grid.ColumnCount - 1
            Grid.Columns(loop1).Width = colWidth
        Next loop1
    End Sub

    ''' <summary>
    ''' Draws the load-axis caption rotated 90 degrees counter-clockwise. The caption is chosen from
    ''' the load type, and MAP shows psi when systemPressureType is 0 and kPa otherwise. The box
    ''' takes the measured text size with width and height swapped.
    ''' </summary>
    Private Sub PictureBox1_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PictureBox1.Paint

        Dim drawText As String
        Dim stringSize As SizeF

        Select Case frmGlobal.engineData.loadType
            Case frmGlobal.LOAD_TYPE_TPS
                drawText = "TPS (%)"
            Case frmGlobal.LOAD_TYPE_MAP
                If frmGlobal.engineData.systemPressureType = 0 Then
                    drawText = "MAP (psi)"
                Else
                    drawText = "MAP (kPa)"
                End If
            Case frmGlobal.LOAD_TYPE_MAF
                drawText = "MAF Load (g/rev)"

            Case Else
                drawText = "unknown"
        End Select

        stringSize = e.Graphics.MeasureString(drawText, Label1.Font)

        PictureBox1.Width = stringSize.Height
        PictureBox1.Height = stringSize.Width

        ' Moves the origin down by the text width and then rotates by -90 degrees, so the string
        ' runs upward from the bottom-left corner and stays inside the box.
        e.Graphics.TranslateTransform(0.0, stringSize.Width)
        e.Graphics.RotateTransform(-90)
        Using textBrush As New System.Drawing.SolidBrush(Me.ForeColor)
            e.Graphics.DrawString(drawText, Label1.Font, textBrush, 0, 0)
        End Using

    End Sub

    ''' <summary>
    ''' With backgroundFlag False the four corner cells of the cursor are painted red. With True
    ''' their normal colours from getGridColor are restored; in real-time tracer mode they are first
    ''' marked visited, so the restored colour is the tracer colour. When a low index equals its
    ''' high index, the same cell is simply painted twice.
    ''' </summary>
    Private Sub HighlightGrid(ByVal cursor As cursorDataType, ByVal backgroundFlag As Boolean)

        Dim myColor As System.Drawing.Color

        Me.SuspendLayout()
        If backgroundFlag = True Then
            If (gridGradient.tracerEnable And gridGradient.tracerType = frmGlobal.TRACER_TYPE_REAL_TIME) Then
                tracerArray(cursor.rpmIndexLow, cursor.loadIndexLow) = True
                tracerArray(cursor.rpmIndexHigh, cursor.loadIndexLow) = True
                tracerArray(cursor.rpmIndexLow, cursor.loadIndexHigh) = True
                tracerArray(cursor.rpmIndexHigh, cursor.loadIndexHigh) = True
            End If

            myColor = getGridColor(cursor.rpmIndexLow, cursor.loadIndexLow)
            Grid(cursor.rpmIndexLow, cursor.loadIndexLow).Style.BackColor = myColor
            myColor = getGridColor(cursor.rpmIndexHigh, cursor.loadIndexLow)
            Grid(cursor.rpmIndexHigh, cursor.loadIndexLow).Style.BackColor = myColor
            myColor = getGridColor(cursor.rpmIndexLow, cursor.loadIndexHigh)
            Grid(cursor.rpmIndexLow, cursor.loadIndexHigh).Style.BackColor = myColor
            myColor = getGridColor(cursor.rpmIndexHigh, cursor.loadIndexHigh)
            Grid(cursor.rpmIndexHigh, cursor.loadIndexHigh).Style.BackColor = myColor
        Else
            Grid(cursor.rpmIndexLow, cursor.loadIndexLow).Style.BackColor = System.Drawing.Color.Red
            Grid(cursor.rpmIndexHigh, cursor.loadIndexLow).Style.BackColor = System.Drawing.Color.Red
            Grid(cursor.rpmIndexLow, cursor.loadIndexHigh).Style.BackColor = System.Drawing.Color.Red
            Grid(cursor.rpmIndexHigh, cursor.loadIndexHigh).Style.BackColor = System.Drawing.Color.Red
        End If
        Me.ResumeLayout()

    End Sub

    ''' <summary>
    ''' Colours a cell in priority order: a visited tracer cell gets the tracer colour; otherwise,
    ''' with the magnitude gradient on, the colour follows the cell value; with the AFR or
    ''' drive-to-tune tracer on, it follows the logged lambda; in every other case it is the stored
    ''' marker background. The two middle branches also rewrite the cell's tooltip, so callers
    ''' sometimes call this only for that side effect.
    ''' </summary>
    Public Function getGridColor(ByVal rpmIndex As Integer, ByVal loadIndex As Integer) As System.Drawing.Color

        If tracerArray(rpmIndex, loadIndex) = True Then
            Select Case arrayIndex
                Case FUEL_ARRAY_INDEX
                    Return gridGradient.tracerColor
                Case IGNITION_ARRAY_INDEX
                    Return gridGradient.tracerColor
                Case DESIRED_LAMBDA_INDEX
                    Return gridGradient.tracerColor
                Case Else
                    Return System.Drawing.Color.Aquamarine
            End Select
        Else
            If gridGradient.gradientEnable Or gridGradient.tracerEnable Then
                ' The magnitude gradient takes precedence over an enabled AFR tracer and clears
                ' the lambda tooltip.
                If gridGradient.gradientType = frmGlobal.GRADIENT_TYPE_MAGNITUDE And gridGradient.gradientEnable Then
                    getGridColor = pickColor(Grid(rpmIndex, loadIndex).Value)
                    Me.Grid(rpmIndex, loadIndex).ToolTipText = ""
                ElseIf (gridGradient.tracerType = frmGlobal.TRACER_TYPE_AFR Or gridGradient.tracerType = frmGlobal.TRACER_TYPE_DRIVE_2_TUNE) And gridGradient.tracerEnable Then

                    ' With the override flag, a negative logged lambda (clearGradient stores -1)
                    ' comes out white, so cells with no data stand out.
                    getGridColor = pickColor(frmGlobal.lambdaArray(rpmIndex, loadIndex), True)

                    If frmGlobal.lambdaArray(rpmIndex, loadIndex) > 0 Then
                        If frmGlobal.lambdaArrayCounts(rpmIndex, loadIndex) > 0 Then
                            ' The tooltip reads value (count) [factor], with " Locked" or " Avg
                            ' Too Low" added from factorArray. Example: "0.95 (12) [1.03] Locked".
                            Grid(rpmIndex, loadIndex).ToolTipText = frmGlobal.lambdaArray(rpmIndex, loadIndex).ToString("F2") & " (" & frmGlobal.lambdaArrayCounts(rpmIndex, loadIndex) & ") [" & frmGlobal.lambdaArrayFactor(rpmIndex, loadIndex).ToString("F2") & "]"
                        Else
                            Grid(rpmIndex, loadIndex).ToolTipText = frmGlobal.lambdaArray(rpmIndex, loadIndex).ToString("F2")
                        End If
                        If factorArray(rpmIndex, loadIndex) = FACTOR_ARRAY_LOCKED Then
                            Grid(rpmIndex, loadIndex).ToolTipText &= " Locked"
                        End If
                        If factorArray(rpmIndex, loadIndex) = FACTOR_ARRAY_AVERAGE_TOO_LOW Then
                            Grid(rpmIndex, loadIndex).ToolTipText &= " Avg Too Low"
                        End If
                    Else
                        Grid(rpmIndex, loadIndex).ToolTipText = ""
                    End If
                Else
                    ' Gradient or tracer is on, but neither coloured branch applies, as with the
                    ' real-time tracer type, so the marker background is used.
                    Select Case arrayIndex
                        Case FUEL_ARRAY_INDEX
                            Return frmGlobal.arrayData.fuel.backgroundColor(rpmIndex, loadIndex)
                        Case IGNITION_ARRAY_INDEX
                            Return frmGlobal.arrayData.ignition.backgroundColor(rpmIndex, loadIndex)
                        Case DESIRED_LAMBDA_INDEX
                            Return frmGlobal.arrayData.desiredLambda.backgroundColor(rpmIndex, loadIndex)
                        Case Else
                            Return System.Drawing.Color.Aquamarine
                    End Select
                End If
            Else
                Select Case arrayIndex
                    Case FUEL_ARRAY_INDEX
                        Return frmGlobal.arrayData.fuel.backgroundColor(rpmIndex, loadIndex)
                    Case IGNITION_ARRAY_INDEX
                        Return frmGlobal.arrayData.ignition.backgroundColor(rpmIndex, loadIndex)
                    Case DESIRED_LAMBDA_INDEX
                        Return frmGlobal.arrayData.desiredLambda.backgroundColor(rpmIndex, loadIndex)
                    Case Else
                        Return System.Drawing.Color.Aquamarine
                End Select
            End If
        End If

    End Function

    ''' <summary>
    ''' Maps x to a colour by linear interpolation between the five stops. Example: with stop values
    ''' 0, 25, 50, 75 and 100, x = 37.5 lies in the segment from stop 1 (0,255,255) to stop 2
    ''' (0,255,0). The slope is 0.5, blue is 255 - 127.5 = 127.5, CInt rounds that to 128, and the
    ''' result is (0,255,128).
    ''' </summary>
    Private Function pickColor(ByVal x As Single, Optional ByVal overRideFlag As Boolean = False) As System.Drawing.Color

        Dim loop1 As Integer
        Dim slope As Single
        Dim tempColor As myGradientColorStruct

        If (overRideFlag And x < 0) = True Then
            Return System.Drawing.Color.White
        End If

        ' Ascending stops. A value at or below stop 0 takes stop 0's colour, a value above stop 4
        ' takes stop 4's colour, and any value in between matches exactly one segment.
        If gridGradientColor(0).value < gridGradientColor(4).value Then
            If x <= gridGradientColor(0).value Then
                tempColor.red = gridGradientColor(0).red
                tempColor.green = gridGradientColor(0).green
                tempColor.blue = gridGradientColor(0).blue
            ElseIf x > gridGradientColor(4).value Then
                tempColor.red = gridGradientColor(4).red
                tempColor.green = gridGradientColor(4).green
                tempColor.blue = gridGradientColor(4).blue
            Else
                For loop1 = 1 To 4
                    If x <= gridGradientColor(loop1).value And x > gridGradientColor(loop1 - 1).value Then

                        slope = (x - gridGradientColor(loop1 - 1).value) / (gridGradientColor(loop1).value - gridGradientColor(loop1 - 1).value)

                        tempColor.red = CInt(gridGradientColor(loop1 - 1).red + slope * (gridGradientColor(loop1).red - gridGradientColor(loop1 - 1).red))
                        tempColor.green = CInt(gridGradientColor(loop1 - 1).green + slope * (gridGradientColor(loop1).green - gridGradientColor(loop1 - 1).green))
                        tempColor.blue = CInt(gridGradientColor(loop1 - 1).blue + slope * (gridGradientColor(loop1).blue - gridGradientColor(loop1 - 1).blue))

                    End If
                Next loop1
            End If
        Else
            ' Descending stops, used when maxValue is below minValue; the same slope formula works
            ' because both differences are negative. If all stops are equal, values above them get
            ' stop 0's colour and all others get stop 4's colour.
            If x > gridGradientColor(0).value Then
                tempColor.red = gridGradientColor(0).red
                tempColor.green = gridGradientColor(0).green
                tempColor.blue = gridGradientColor(0).blue
            ElseIf x <= gridGradientColor(4).value Then
                tempColor.red = gridGradientColor(4).red
                tempColor.green = gridGradientColor(4).green
                tempColor.blue = gridGradientColor(4).blue
            Else
                For loop1 = 1 To 4
                    If x > gridGradientColor(loop1).value And x <= gridGradientColor(loop1 - 1).value Then

                        slope = (x - gridGradientColor(loop1 - 1).value) / (gridGradientColor(loop1).value - gridGradientColor(loop1 - 1).value)

                        tempColor.red = CInt(gridGradientColor(loop1 - 1).red + slope * (gridGradientColor(loop1).red - gridGradientColor(loop1 - 1).red))
                        tempColor.green = CInt(gridGradientColor(loop1 - 1).green + slope * (gridGradientColor(loop1).green - gridGradientColor(loop1 - 1).green))
                        tempColor.blue = CInt(gridGradientColor(loop1 - 1).blue + slope * (gridGradientColor(loop1).blue - gridGradientColor(loop1 - 1).blue))

                    End If
                Next loop1
            End If
        End If

        Return System.Drawing.Color.FromArgb(tempColor.red, tempColor.green, tempColor.blue)

    End Function
    ''' <summary>
    ''' Public polling entry. It reads the live lookup indices and repaints only when they have
    ''' changed or a repaint was forced. The old block is restored while cursorCurrent still holds
    ''' the old indices; only then is cursorCurrent overwritten and the new block painted red. The
    ''' cross position is updated on every call.
    ''' </summary>
    Public Sub updateCursor()
        Dim loadIndexLow As Byte
        Dim loadIndexHigh As Byte
        Dim rpmIndexLow As Byte
        Dim rpmIndexHigh As Byte
        Dim myBoolean As Boolean

        ' Only the fuel table uses the fuel lookup indices; the Else branch serves both ignition
        ' and target lambda.
        If arrayIndex = 1 Then 'fuel
            loadIndexLow = frmGlobal.realTimeData.lookupLoad1Fuel
            loadIndexHigh = frmGlobal.realTimeData.lookupLoad2Fuel
            rpmIndexLow = frmGlobal.realTimeData.lookupRpm1Fuel
            rpmIndexHigh = frmGlobal.realTimeData.lookupRpm2Fuel
        Else  'ignition
            loadIndexLow = frmGlobal.realTimeData.lookupLoad1
            loadIndexHigh = frmGlobal.realTimeData.lookupLoad2
            rpmIndexLow = frmGlobal.realTimeData.lookupRpm1
            rpmIndexHigh = frmGlobal.realTimeData.lookupRpm2
        End If


        If cursorCurrent.loadIndexHigh = loadIndexHigh And _
        cursorCurrent.loadIndexLow = loadIndexLow And _
        cursorCurrent.rpmIndexHigh = rpmIndexHigh And _
        cursorCurrent.rpmIndexLow = rpmIndexLow Then
            myBoolean = False
        Else
            myBoolean = True
        End If

        If forceCursorUpdateFlag = True Then
            forceCursorUpdateFlag = False
            myBoolean = True
        End If

        If myBoolean = True Then
            HighlightGrid(cursorCurrent, True)
            cursorCurrent.loadIndexLow = loadIndexLow
            cursorCurrent.loadIndexHigh = loadIndexHigh
            cursorCurrent.rpmIndexLow = rpmIndexLow
            cursorCurrent.rpmIndexHigh = rpmIndexHigh
            HighlightGrid(cursorCurrent, False)
        End If

        updateCursorDot()

    End Sub

    ''' <summary>
    ''' Only Normal-state bounds are stored, so a maximised or minimised size never replaces the
    ''' saved restore bounds.
    ''' </summary>
    Public Sub SaveFormPosition()
        If (Me.WindowState = FormWindowState.Normal) Then
            frmGlobal.saveWindow(WindowNumber).top = Me.Top
            frmGlobal.saveWindow(WindowNumber).left = Me.Left
            frmGlobal.saveWindow(WindowNumber).width = Me.Width
            frmGlobal.saveWindow(WindowNumber).height = Me.Height
        End If
    End Sub

    ''' <summary>
    ''' The cell turns white while it is edited. The rectangle is recorded now because CellEndEdit
    ''' writes the typed value into every cell of it.
    ''' </summary>
    Private Sub Grid_CellBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles Grid.CellBeginEdit
        Grid(e.ColumnIndex, e.RowIndex).Style.BackColor = System.Drawing.Color.White
        FindMaxMinSelectedRegion()

    End Sub

    ''' <summary>
    ''' On commit, the typed value goes into every cell of the rectangle recorded when editing
    ''' began, so typing 5 with a 3 by 2 block selected sets all six cells to 5 after ECU rounding.
    ''' If MyDataGridView reports Esc, nothing is stored and the rectangle is only recoloured.
    ''' Either way the edited cell loses its white editing colour, the plots refresh and the red
    ''' block is repainted on the next updateCursor.
    ''' </summary>
    Private Sub Grid_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles Grid.CellEndEdit
        Dim rpmLoop As Integer
        Dim loadLoop As Integer
        Dim tempSingle1 As Single
        Dim tempSingle As Single
        Dim testFlag As Boolean

        If Grid.myEscKeyPressedFlag = False Then
            undoSave()
            Select Case arrayIndex
                Case FUEL_ARRAY_INDEX ' fuel
                    Try
                        ' Text that cannot be converted falls back to the edited cell's stored cal
                        ' value, so an invalid entry rewrites the rectangle with that cell's
                        ' previous value.
                        tempSingle1 = Grid(e.ColumnIndex, e.RowIndex).Value
                    Catch ex As Exception
                        tempSingle1 = frmGlobal.arrayData.fuel.cal(e.ColumnIndex, e.RowIndex)
                    End Try

                    For loadLoop = selectedRowMin To selectedRowMax
                        For rpmLoop = selectedColMin To selectedColMax
                            tempSingle = AdjustFuelArray(tempSingle1, rpmLoop, loadLoop)
                            Grid(rpmLoop, loadLoop).Value = tempSingle.ToString(frmGlobal.arrayData.fuel.format) ' value is correct go to byte then calibrateable value
                            Grid(rpmLoop, loadLoop).Style.BackColor = getGridColor(rpmLoop, loadLoop)
                        Next rpmLoop
                    Next loadLoop
                    testFlag = frmEthernet.WriteFuelArray(selectedRowMin, selectedRowMax, selectedColMin, selectedColMax)
                Case IGNITION_ARRAY_INDEX
                    Try
                        tempSingle1 = Grid(e.ColumnIndex, e.RowIndex).Value
                    Catch ex As Exception
                        tempSingle1 = frmGlobal.arrayData.ignition.cal(e.ColumnIndex, e.RowIndex)
                    End Try

                    For loadLoop = selectedRowMin To selectedRowMax
                        For rpmLoop = selectedColMin To selectedColMax
                            tempSingle = AdjustIgnitionArray(tempSingle1, rpmLoop, loadLoop)
                            Grid(rpmLoop, loadLoop).Value = tempSingle.ToString(frmGlobal.arrayData.ignition.format) ' value is correct go to byte then calibrateable value
                            Grid(rpmLoop, loadLoop).Style.BackColor = getGridColor(rpmLoop, loadLoop)
                        Next rpmLoop
                    Next loadLoop

                    testFlag = frmEthernet.WriteIgnitionArray(selectedRowMin, selectedRowMax, selectedColMin, selectedColMax)

                Case DESIRED_LAMBDA_INDEX
                    Try
                        tempSingle1 = Grid(e.ColumnIndex, e.RowIndex).Value
                    Catch ex As Exception
                        tempSingle1 = frmGlobal.arrayData.desiredLambda.cal(e.ColumnIndex, e.RowIndex)

                    End Try

                    For loadLoop = selectedRowMin To selectedRowMax
                        For rpmLoop = selectedColMin To selectedColMax
                            tempSingle = AdjustDesiredLambdaArray(tempSingle1, rpmLoop, loadLoop)
                            Grid(rpmLoop, loadLoop).Value = tempSingle.ToString(frmGlobal.arrayData.desiredLambda.format) ' value is correct go to byte then calibrateable value
                            Grid(rpmLoop, loadLoop).Style.BackColor = getGridColor(rpmLoop, loadLoop)
                        Next rpmLoop
                    Next loadLoop
                    testFlag = frmEthernet.WriteDesiredLambdaArray(selectedRowMin, selectedRowMax, selectedColMin, selectedColMax)
                Case Else
                    Debug.Print("Error 20")
            End Select
        Else
            For loadLoop = selectedRowMin To selectedRowMax
                For rpmLoop = selectedColMin To selectedColMax
                    Grid(rpmLoop, loadLoop).Style.BackColor = getGridColor(rpmLoop, loadLoop)
                Next rpmLoop
            Next loadLoop
        End If
        ' Covers an edited cell outside the recorded rectangle, which would otherwise stay white.
        Grid(e.ColumnIndex, e.RowIndex).Style.BackColor = getGridColor(e.ColumnIndex, e.RowIndex)
        Update3Dplots()

        forceCursorUpdateFlag = True

    End Sub

    Private Function FindMaxMinSelectedRegion() As Boolean
        Dim tempRowIndex As Integer
        Dim tempColIndex As Integer
        Dim loop1 As Integer
        Dim selectedCellCount As Integer

        ' smartAddFlag redirects one operation to the red block as currently painted.
        ' The flag is cleared only here, so it stays set until some operation calls this.
        If frmGlobal.smartAddFlag = True Then
            ' The red block uses the cursor's low and high indices as its bounds; if a low index
            ' were above its high index, the callers' For loops would run zero times.
            selectedRowMin = cursorCurrent.loadIndexLow
            selectedRowMax = cursorCurrent.loadIndexHigh
            selectedColMin = cursorCurrent.rpmIndexLow
            selectedColMax = cursorCurrent.rpmIndexHigh
            frmGlobal.smartAddFlag = False
            Return True
        End If


        ' The rectangle is the bounding box of all selected cells, even when they are not
        ' adjacent. Example: cells (col 3, row 1) and (col 5, row 4) give rows 1..4 and columns
        ' 3..5, so 12 cells are edited, including ones the user did not select.
        selectedCellCount = Grid.GetCellCount(DataGridViewElementStates.Selected)

        If selectedCellCount = 0 Then
            Return False
        Else
            selectedRowMax = Grid.SelectedCells(0).RowIndex
            selectedRowMin = Grid.SelectedCells(0).RowIndex
            selectedColMax = Grid.SelectedCells(0).ColumnIndex
            selectedColMin = Grid.SelectedCells(0).ColumnIndex
        End If

        If selectedCellCount >= 2 Then
            For loop1 = 1 To selectedCellCount - 1

                tempRowIndex = Grid.SelectedCells(loop1).RowIndex
                tempColIndex = Grid.SelectedCells(loop1).ColumnIndex

                If selectedRowMax < tempRowIndex Then
                    selectedRowMax = tempRowIndex
                End If

                If selectedRowMin > tempRowIndex Then
                    selectedRowMin = tempRowIndex
                End If

                If selectedColMax < tempColIndex Then
                    selectedColMax = tempColIndex
                End If

                If selectedColMin > tempColIndex Then
                    selectedColMin = tempColIndex
                End If

            Next loop1
        End If
        Return True
    End Function

    ''' <summary>
    ''' Sets the stored marker background of the selected rectangle and sends the whole marker range
    ''' for this table through WriteExtraArray, each table using its own fixed range. The cell
    ''' colour is set directly rather than through getGridColor, so the marker shows until the next
    ''' recolour even when a gradient or tracer would normally take precedence.
    ''' </summary>
    Public Sub updateMarker(ByVal myColor As System.Drawing.Color)
        Dim loadLoop As Integer
        Dim rpmLoop As Integer

        If FindMaxMinSelectedRegion() = True Then
            Select Case arrayIndex
                Case FUEL_ARRAY_INDEX
                    For loadLoop = selectedRowMin To selectedRowMax
                        For rpmLoop = selectedColMin To selectedColMax
                            frmGlobal.arrayData.fuel.backgroundColor(rpmLoop, loadLoop) = myColor
                            Grid(rpmLoop, loadLoop).Style.BackColor = frmGlobal.arrayData.fuel.backgroundColor(rpmLoop, loadLoop)
                        Next rpmLoop
                    Next loadLoop
                    frmEthernet.WriteExtraArray(0, 168)
                Case IGNITION_ARRAY_INDEX
                    For loadLoop = selectedRowMin To selectedRowMax
                        For rpmLoop = selectedColMin To selectedColMax
                            frmGlobal.arrayData.ignition.backgroundColor(rpmLoop, loadLoop) = myColor
                            Grid(rpmLoop, loadLoop).Style.BackColor = frmGlobal.arrayData.ignition.backgroundColor(rpmLoop, loadLoop)
                        Next rpmLoop
                    Next loadLoop
                    frmEthernet.WriteExtraArray(169, 337)
                Case DESIRED_LAMBDA_INDEX
                    For loadLoop = selectedRowMin To selectedRowMax
                        For rpmLoop = selectedColMin To selectedColMax
                            frmGlobal.arrayData.desiredLambda.backgroundColor(rpmLoop, loadLoop) = myColor
                            Grid(rpmLoop, loadLoop).Style.BackColor = frmGlobal.arrayData.desiredLambda.backgroundColor(rpmLoop, loadLoop)
                        Next rpmLoop
                    Next loadLoop
                    frmEthernet.WriteExtraArray(338, 506)
                Case Else
                    Debug.Print("Error 21")
            End Select
        End If
    End Sub
    Private Sub DisableCheckBox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' Codes 1 to 4 go with the add, subtract, multiply and divide items; the amount comes from
    ''' frmMain's tool strip text.
    ''' </summary>
    Private Sub MenuItemAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemAdd.Click, ToolStripMenuItem1.Click
        frmMain.AddMultiply(1)
    End Sub

    Private Sub MenuItemSubtract_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemSubtract.Click, ToolStripMenuItem2.Click
        frmMain.AddMultiply(2)
    End Sub

    Private Sub MenuItemMultiply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemMultiply.Click, ToolStripMenuItem3.Click
        frmMain.AddMultiply(3)
    End Sub

    Private Sub MenuItemDivide_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemDivide.Click, ToolStripMenuItem4.Click
        frmMain.AddMultiply(4)
    End Sub

    ''' <summary>
    ''' smartAddFlag is set before AddMultiply runs, so a FindMaxMinSelectedRegion call on that path
    ''' uses the red block instead of the selection. The force flag afterwards repaints the red
    ''' block that the edit recoloured.
    ''' </summary>
    Private Sub MenuItemSmartAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemSmartAdd.Click, ToolStripMenuItem5.Click
        frmGlobal.smartAddFlag = True
        frmMain.AddMultiply(1)
        forceCursorUpdateFlag = True
    End Sub

    Private Sub MenuItemSmartSubtract_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemSmartSubtract.Click, ToolStripMenuItem6.Click
        frmGlobal.smartAddFlag = True
        frmMain.AddMultiply(2)
        forceCursorUpdateFlag = True
    End Sub

    Private Sub MenuItemSmartMultiply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemSmartMultiply.Click, ToolStripMenuItem7.Click
        frmGlobal.smartAddFlag = True
        frmMain.AddMultiply(3)
        forceCursorUpdateFlag = True
    End Sub

    Private Sub MenuItemSmartDivide_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemSmartDivide.Click, ToolStripMenuItem8.Click
        frmGlobal.smartAddFlag = True
        frmMain.AddMultiply(4)
        forceCursorUpdateFlag = True
    End Sub
    ''' <summary>
    ''' Places the blue cross inside the cursor block by interpolating live RPM and load between the
    ''' neighbouring breakpoints, and builds the staged-mode border polylines. It always uses the
    ''' shared lookup indices, even on the fuel table. Columns and rows are assumed to have the same
    ''' size as column 2 and row 2, so the grid needs at least three of each.
    ''' </summary>
    Private Sub updateCursorDot()
        Dim SmartCursor As New cursorDataType
        Dim colWidthCurrent As Single
        Dim rowLength As Single
        Dim x As Single
        Dim y As Single
        Dim rectX As Single
        Dim rectY As Single
        Dim myRect As Rectangle
        Dim loop1 As Integer
        Dim x3 As Single
        Dim y3 As Single
        Dim cellX As Single
        Dim cellY As Single
        Dim stagedLoadRow As Integer
        Dim rpmCol As Integer
        Dim loadRow As Integer
        Dim skipFlag As Boolean


        SmartCursor.loadIndexLow = frmGlobal.realTimeData.lookupLoad1
        SmartCursor.loadIndexHigh = frmGlobal.realTimeData.lookupLoad2
        SmartCursor.rpmIndexLow = frmGlobal.realTimeData.lookupRpm1
        SmartCursor.rpmIndexHigh = frmGlobal.realTimeData.lookupRpm2

        colWidthCurrent = Grid.Columns(2).Width
        rowLength = Grid.Rows(2).Height

        x = Grid.RowHeadersWidth + (colWidthCurrent * (SmartCursor.rpmIndexLow + 1))
        y = Grid.ColumnHeadersHeight + (rowLength * (SmartCursor.loadIndexLow + 1))


        ' All four branches compute the same reference point: the centre of column rpmIndexLow and
        ' the centre of row loadIndexLow + 1. A neighbouring cell's rectangle is used when it
        ' exists, and the opposite offset when the index is at the last column or row.
        If SmartCursor.rpmIndexLow + 1 < Me.Grid.ColumnCount And SmartCursor.loadIndexLow + 1 < Me.Grid.RowCount Then
            myRect = Grid.GetCellDisplayRectangle(SmartCursor.rpmIndexLow + 1, SmartCursor.loadIndexLow + 1, True)
            x = myRect.Left + myRect.Width - 3 * colWidthCurrent / 2
            y = myRect.Top + myRect.Height - rowLength / 2
        ElseIf SmartCursor.rpmIndexLow + 1 >= Me.Grid.ColumnCount And SmartCursor.loadIndexLow + 1 < Me.Grid.RowCount Then
            myRect = Grid.GetCellDisplayRectangle(SmartCursor.rpmIndexLow, SmartCursor.loadIndexLow + 1, True)
            x = myRect.Left + myRect.Width - 1 * colWidthCurrent / 2
            y = myRect.Top + myRect.Height - rowLength / 2
        ElseIf SmartCursor.rpmIndexLow + 1 < Me.Grid.ColumnCount And SmartCursor.loadIndexLow + 1 >= Me.Grid.RowCount Then
            myRect = Grid.GetCellDisplayRectangle(SmartCursor.rpmIndexLow + 1, SmartCursor.loadIndexLow, True)
            x = myRect.Left + myRect.Width - 3 * colWidthCurrent / 2
            y = myRect.Top + myRect.Height + rowLength / 2
        Else
            myRect = Grid.GetCellDisplayRectangle(SmartCursor.rpmIndexLow, SmartCursor.loadIndexLow, True)
            x = myRect.Left + myRect.Width - 1 * colWidthCurrent / 2
            y = myRect.Top + myRect.Height + rowLength / 2
        End If


        ' The RPM offset is the fraction of the way from the low to the high breakpoint, times the
        ' column width. Example: 2500 RPM between breakpoints 2000 and 3000 with 50-pixel columns
        ' moves the cross 25 pixels right of the low column's centre. Equal breakpoints give no
        ' offset.
        cellX = frmGlobal.realTimeData.rpm.cal
        x3 = frmGlobal.arrayData.rpmArray(SmartCursor.rpmIndexLow)
        cellY = frmGlobal.arrayData.rpmArray(SmartCursor.rpmIndexHigh)

        If (x3 = cellY) Then
            rectX = 0
        Else

            rectX = (cellX - x3) / (cellY - x3) * colWidthCurrent
            If myRect.X = 0 Then
                rectX = -x + 5
            End If
        End If

        x += rectX

        ' The live load is scaled to the units of loadArray, each load type in its own way; any
        ' other load type leaves y3 at 0.
        Select Case frmGlobal.engineData.loadType
            Case frmGlobal.LOAD_TYPE_TPS
                y3 = frmGlobal.realTimeData.tps.cal * 10
            Case frmGlobal.LOAD_TYPE_MAP
                y3 = frmGlobal.PressureToEcuUnits(frmGlobal.realTimeData.map.cal)
            Case frmGlobal.LOAD_TYPE_MAF
                y3 = frmGlobal.realTimeData.mafLoad.cal * 100
        End Select


        ' loadArray is indexed in reverse, so grid row r matches loadArray(UBound - r); with
        ' UBound 16, row 3 uses loadArray(13). A load equal to the high-index breakpoint leaves y
        ' at the reference row, a load equal to the low-index breakpoint moves it up one row, and
        ' equal breakpoints also move it up one row.
        cellY = frmGlobal.arrayData.loadArray(UBound(frmGlobal.arrayData.loadArray) - SmartCursor.loadIndexLow)
        cellX = frmGlobal.arrayData.loadArray(UBound(frmGlobal.arrayData.loadArray) - SmartCursor.loadIndexHigh)

        If (cellX = cellY) Then
            rectY = -rowLength
        Else
            rectY = -((y3 - cellX) / (cellY - cellX) * rowLength)
        End If

        y += rectY

        ' GetCellDisplayRectangle returns an empty rectangle for a cell scrolled out of view, so a
        ' rectangle near the origin moves the cross off-screen instead of drawing it in the
        ' corner.
        If myRect.X < 2 Then
            cursorDotX = -10
        Else
            cursorDotX = x
        End If

        If myRect.Y < 2 Then
            cursorDotY = -10
        Else
            cursorDotY = y
        End If


        ' build staged point array
        If frmGlobal.engineData.stagedEnable > 0 Then
            drawStagedBordersFlag = True
            stagedBorderDrawRpmLine = False
            stagedBorderDrawLoadLine = False

            If frmGlobal.engineData.stagedRpmIndex >= UBound(frmGlobal.arrayData.rpmArray) Then
                loop1 = frmGlobal.engineData.stagedRpmIndex
            Else
                stagedBorderDrawLoadLine = True
                loop1 = frmGlobal.engineData.stagedRpmIndex + 1
            End If

            ' With a row of -1, GetCellDisplayRectangle below returns the column header's
            ' rectangle.
            If frmGlobal.engineData.stagedLoadIndex >= UBound(frmGlobal.arrayData.loadArray) Then
                stagedLoadRow = -1
            Else
                stagedBorderDrawRpmLine = True
                stagedLoadRow = frmGlobal.engineData.stagedLoadIndex
            End If

            stagedPointRpmCount = 0
            skipFlag = False
            ' The first visible cell adds its bottom-left and bottom-right corners, and each later
            ' visible cell adds its bottom-right corner. Example: three visible cells give four
            ' points, and the decrement leaves 3 segments. Cells out of view (height 0) are
            ' skipped.
            For rpmCol = 0 To frmGlobal.engineData.stagedRpmIndex

                testRectCol = Grid.GetCellDisplayRectangle(rpmCol, stagedLoadRow, True)

                If testRectCol.Height <> 0 Then
                    If Not skipFlag Then
                        skipFlag = True
                        stagedPointRpmX(stagedPointRpmCount) = testRectCol.X
                        stagedPointRpmY(stagedPointRpmCount) = testRectCol.Y + testRectCol.Height
                        stagedPointRpmCount += 1
                        stagedPointRpmX(stagedPointRpmCount) = testRectCol.X + testRectCol.Width
                    Else
                        stagedPointRpmX(stagedPointRpmCount) = testRectCol.X + testRectCol.Width
                    End If

                    stagedPointRpmY(stagedPointRpmCount) = testRectCol.Y + testRectCol.Height
                    stagedPointRpmCount += 1
                End If

            Next rpmCol

            stagedPointRpmCount -= 1

            stagedPointLoadCount = 0
            skipFlag = False

            ' Walks upward from the bottom row along one column's left edge. The first visible
            ' cell adds its top and bottom corners, and each later cell adds its top corner, so
            ' the points trace one vertical line.
            For loadRow = UBound(frmGlobal.arrayData.loadArray) To stagedLoadRow + 1 Step -1

                testRectCol = Grid.GetCellDisplayRectangle(loop1, loadRow, True)

                If testRectCol.Height <> 0 Then
                    If Not skipFlag Then
                        skipFlag = True
                        stagedPointLoadY(stagedPointLoadCount) = testRectCol.Y
                        stagedPointLoadX(stagedPointLoadCount) = testRectCol.X
                        stagedPointLoadCount += 1
                        stagedPointLoadY(stagedPointLoadCount) = testRectCol.Y + testRectCol.Height
                    Else
                        stagedPointLoadY(stagedPointLoadCount) = testRectCol.Y
                    End If

                    stagedPointLoadX(stagedPointLoadCount) = testRectCol.X
                    stagedPointLoadCount += 1
                End If
            Next loadRow

        End If

        stagedPointLoadCount -= 1
        ' Repaints the form, and with it the grid, so Grid_Paint draws the cross and borders at
        ' their new positions.
        Me.Refresh()

    End Sub

    ''' <summary>
    ''' Shows a cell's tooltip at its bottom-right corner in form coordinates, only for data cells
    ''' (header indices are -1) with non-empty tooltip text. The tooltips themselves are written by
    ''' LoadData and getGridColor.
    ''' </summary>
    Private Sub Grid_CellMouseEnter(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles Grid.CellMouseEnter
        Dim myRectangle As System.Drawing.Rectangle
        Dim rowIndex As Integer
        Dim colIndex As Integer

        Dim right As Integer, bottom As Integer

        rowIndex = e.RowIndex
        colIndex = e.ColumnIndex

        If rowIndex > -1 And colIndex > -1 Then

            myRectangle = Grid.GetCellDisplayRectangle(colIndex, rowIndex, False)
            right = myRectangle.Right + Me.Grid.Left + 5
            bottom = myRectangle.Bottom + Me.Grid.Top - 5
            If right > 0 And bottom > 0 Then
                If Grid(colIndex, rowIndex).ToolTipText <> "" Then
                    ToolTip1.Show(Grid(colIndex, rowIndex).ToolTipText, Me, right, bottom)
                End If
            End If
        End If

    End Sub

    Private Sub Grid_CellMouseLeave(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles Grid.CellMouseLeave
        ToolTip1.Hide(Me)
    End Sub

    ''' <summary>
    ''' Runs after the grid has painted its cells, so the cross and staged lines lie on top. The
    ''' cross is drawn only while the ECU is online; each loop draws count segments from point i to
    ''' point i + 1.
    ''' </summary>
    Private Sub Grid_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Grid.Paint
        Dim loop1 As Integer

        If frmGlobal.ecuOnline Then
            e.Graphics.DrawLine(PenB2, cursorDotX - 5, cursorDotY - 5, cursorDotX + 5, cursorDotY + 5)
            e.Graphics.DrawLine(PenB2, cursorDotX - 5, cursorDotY + 5, cursorDotX + 5, cursorDotY - 5)
        End If

        If frmGlobal.engineData.stagedEnable > 0 Then
            If drawStagedBordersFlag = True Then
                If stagedBorderDrawRpmLine Then
                    For loop1 = 0 To stagedPointRpmCount - 1
                        e.Graphics.DrawLine(PenBlack2, stagedPointRpmX(loop1), stagedPointRpmY(loop1), stagedPointRpmX(loop1 + 1), stagedPointRpmY(loop1 + 1))
                    Next loop1
                End If

                If stagedBorderDrawLoadLine Then
                    For loop1 = 0 To stagedPointLoadCount - 1
                        e.Graphics.DrawLine(PenBlack2, stagedPointLoadX(loop1), stagedPointLoadY(loop1), stagedPointLoadX(loop1 + 1), stagedPointLoadY(loop1 + 1))
                    Next loop1
                End If
            End If

        End If

    End Sub

    Private Sub Grid_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Grid.SelectionChanged
    End Sub
    ''' <summary>
    ''' Rebuilds the RPM labels from rpmArray in rpmFormat for indices 0 to rpmPoints and renames
    ''' the columns with them, so the grid must already have rpmPoints + 1 columns. The load labels
    ''' are rebuilt by frmGlobal.
    ''' </summary>
    Public Sub updateLoadRpmLables()
        Dim tempCount As Integer
        Dim loop1 As Integer

        tempCount = frmGlobal.arrayData.rpmPoints

        For loop1 = 0 To tempCount
            frmGlobal.arrayData.rpmLabels(loop1) = frmGlobal.arrayData.rpmArray(loop1).ToString(frmGlobal.arrayData.rpmFormat)
        Next loop1

        tempCount = Grid.ColumnCount - 1

        For loop1 = 0 To tempCount
            Grid.Columns(loop1).Name = frmGlobal.arrayData.rpmLabels(loop1)
        Next loop1
        frmGlobal.SetupLoadLabels()
        Me.Refresh()

    End Sub

    ''' <summary>
    ''' Copies the selected cells as tab-separated text without headers and leaves the grid
    ''' unchanged; any failure is reported in a message box.
    ''' </summary>
    Private Sub menuItemCut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuItemCopy.Click
        Try

            If Grid.GetCellCount(DataGridViewElementStates.Selected) > 0 Then
                Clipboard.SetDataObject(Grid.GetClipboardContent)
            End If
        Catch ex As Exception
            frmMain.myMsgBox("Copy error!" & vbNewLine & ex.Message, myMsgBoxType.Ok)
        End Try

    End Sub

    Private Sub menuItemPaste_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuItemPaste.Click
        Try
            pasteFromClipboardToDataGridView(Grid)
        Catch ex As Exception
            frmMain.myMsgBox("Paste errpr!" & vbNewLine & ex.Message, myMsgBoxType.Ok)
        End Try

    End Sub

    ''' <summary>
    ''' Clipboard text is split into rows on CR or LF, with empty entries dropped so CRLF does not
    ''' create blank rows, and each row is split into columns on tabs. The block is anchored at the
    ''' top-left of the selected rectangle, and values falling past the last column or row are
    ''' dropped. Example: a 2 by 3 block pasted at column 15 of a 17-column grid fills only columns
    ''' 15 and 16.
    ''' </summary>
    Public Sub pasteFromClipboardToDataGridView(ByVal dgv As MyDataGridView)

        Dim rowSplitter() As Char = {vbCr, vbLf}
        Dim columnSplitter() As Char = {vbTab}
        Dim clipboardDataObject As IDataObject = Clipboard.GetDataObject()

        Dim clipboardMyDataText As String = CStr(clipboardDataObject.GetData(DataFormats.Text))
        Dim rows() As String = clipboardMyDataText.Split(rowSplitter, StringSplitOptions.RemoveEmptyEntries)
        Dim loop1 As Integer
        Dim loop2 As Integer
        Dim singleVal As Single
        Dim selectedCol As Integer
        Dim selectedRow As Integer

        ' The return value is not checked, so with nothing selected the anchor is the rectangle
        ' left by the previous operation.
        FindMaxMinSelectedRegion()

        selectedRow = selectedRowMin
        selectedCol = selectedColMin

        dgv.ClearSelection()

        '--- Loop through each row in the clipboard
        For loop1 = 0 To rows.Length - 1

            Dim columns() As String = rows(loop1).Split(columnSplitter)

            '--- Loop through each column in that row
            For loop2 = 0 To columns.Length - 1
                ' Both tests keep the target index inside the grid: the column must be at most
                ' ColumnCount - 1, and the row must be below RowCount.
                If dgv.ColumnCount - 1 >= selectedCol + loop2 Then
                    If dgv.RowCount > selectedRow + loop1 Then
                        ' Non-numeric text throws here and Paste shows the error. Cells already
                        ' pasted stay changed in the grid but are not stored in arrayData or
                        ' written to the ECU, because ModifyGrid is not reached.
                        singleVal = CSng(columns(loop2))
                        dgv(selectedCol + loop2, selectedRow + loop1).Value = singleVal
                        dgv.Rows(selectedRow + loop1).Cells(selectedCol + loop2).Selected = True
                    End If
                End If
            Next loop2
        Next loop1
        ' Each pasted cell was reselected, so ModifyGrid with add 0 and mult 1 saves a snapshot
        ' of the table before the paste, stores the pasted values, writes the pasted rectangle to
        ' the ECU and updates the plots.
        ModifyGrid(0, 1)
    End Sub

    ''' <summary>
    ''' Saves the whole raw table into a ring buffer slot for this table, marks the slot used and
    ''' advances the counter, wrapping after the flag array's last index. Example: with UBound 9
    ''' there are 10 slots, and the 11th save overwrites the oldest. Only raw bytes are saved; undo
    ''' rebuilds cal through LoadData.
    ''' </summary>
    Private Sub undoSave()
        Dim rpmLoop As Integer
        Dim loadLoop As Integer

        Select Case arrayIndex
            Case FUEL_ARRAY_INDEX ' fuel 

                undoFuelArrayFlag(undoFuelArrayCounter) = True
                For rpmLoop = 0 To UBound(frmGlobal.arrayData.fuel.raw, 1)
                    For loadLoop = 0 To UBound(frmGlobal.arrayData.fuel.raw, 2)
                        undoFuelArray(rpmLoop, loadLoop, undoFuelArrayCounter) = frmGlobal.arrayData.fuel.raw(rpmLoop, loadLoop)
                    Next loadLoop
                Next rpmLoop

                undoFuelArrayCounter += 1
                If undoFuelArrayCounter > UBound(undoFuelArrayFlag) Then
                    undoFuelArrayCounter = 0
                End If
            Case IGNITION_ARRAY_INDEX ' ignition
                undoIgnitionArrayFlag(undoIgnitionArrayCounter) = True
                For rpmLoop = 0 To UBound(frmGlobal.arrayData.ignition.raw, 1)
                    For loadLoop = 0 To UBound(frmGlobal.arrayData.ignition.raw, 2)
                        undoIgnitionArray(rpmLoop, loadLoop, undoIgnitionArrayCounter) = frmGlobal.arrayData.ignition.raw(rpmLoop, loadLoop)
                    Next loadLoop
                Next rpmLoop

                undoIgnitionArrayCounter += 1
                If undoIgnitionArrayCounter > UBound(undoIgnitionArrayFlag) Then
                    undoIgnitionArrayCounter = 0
                End If

            Case DESIRED_LAMBDA_INDEX

                undoLambdaArrayFlag(undoLambdaArrayCounter) = True
                For rpmLoop = 0 To UBound(frmGlobal.arrayData.desiredLambda.raw, 1)
                    For loadLoop = 0 To UBound(frmGlobal.arrayData.desiredLambda.raw, 2)
                        undoLambdaArray(rpmLoop, loadLoop, undoLambdaArrayCounter) = frmGlobal.arrayData.desiredLambda.raw(rpmLoop, loadLoop)
                    Next loadLoop
                Next rpmLoop

                undoLambdaArrayCounter += 1
                If undoLambdaArrayCounter > UBound(undoLambdaArrayFlag) Then
                    undoLambdaArrayCounter = 0
                End If

        End Select

    End Sub

    ''' <summary>
    ''' Steps the counter back (wrapping from 0 to the last slot) and restores that slot if it is
    ''' marked. The mark is cleared, so each snapshot is used once and the current state is not
    ''' saved for a redo. Example: after two saves the counter is 2; undo restores slot 1, then slot
    ''' 0, and a third undo finds the wrapped slot unmarked and changes nothing. The counter stays
    ''' stepped back even then, so the next save reuses that slot.
    ''' </summary>
    Private Sub undo()
        Dim rpmLoop As Integer
        Dim loadLoop As Integer

        Select Case arrayIndex
            Case FUEL_ARRAY_INDEX ' fuel 
                If undoFuelArrayCounter = 0 Then
                    undoFuelArrayCounter = UBound(undoFuelArrayFlag)
                Else
                    undoFuelArrayCounter -= 1
                End If

                If undoFuelArrayFlag(undoFuelArrayCounter) = True Then
                    undoFuelArrayFlag(undoFuelArrayCounter) = False
                    For rpmLoop = 0 To UBound(frmGlobal.arrayData.fuel.raw, 1)
                        For loadLoop = 0 To UBound(frmGlobal.arrayData.fuel.raw, 2)
                            frmGlobal.arrayData.fuel.raw(rpmLoop, loadLoop) = undoFuelArray(rpmLoop, loadLoop, undoFuelArrayCounter)
                        Next loadLoop
                    Next rpmLoop
                    ' Sends the whole table: rows 0 to the upper bound of dimension 2 (load), then
                    ' columns 0 to the upper bound of dimension 1 (RPM). LoadData then rebuilds
                    ' cal and the grid from the restored raw data.
                    frmEthernet.WriteFuelArray(0, UBound(frmGlobal.arrayData.fuel.raw, 2), 0, UBound(frmGlobal.arrayData.fuel.raw, 1))
                    LoadData()
                    Update3Dplots()
                    forceCursorUpdateFlag = True
                End If
            Case IGNITION_ARRAY_INDEX ' ignition

                If undoIgnitionArrayCounter = 0 Then
                    undoIgnitionArrayCounter = UBound(undoIgnitionArrayFlag)
                Else
                    undoIgnitionArrayCounter -= 1
                End If

                If undoIgnitionArrayFlag(undoIgnitionArrayCounter) = True Then
                    undoIgnitionArrayFlag(undoIgnitionArrayCounter) = False
                    For rpmLoop = 0 To UBound(frmGlobal.arrayData.ignition.raw, 1)
                        For loadLoop = 0 To UBound(frmGlobal.arrayData.ignition.raw, 2)
                            frmGlobal.arrayData.ignition.raw(rpmLoop, loadLoop) = undoIgnitionArray(rpmLoop, loadLoop, undoIgnitionArrayCounter)
                        Next loadLoop
                    Next rpmLoop
                    frmEthernet.WriteIgnitionArray(0, UBound(frmGlobal.arrayData.ignition.raw, 2), 0, UBound(frmGlobal.arrayData.ignition.raw, 1))
                    LoadData()
                    Update3Dplots()
                    forceCursorUpdateFlag = True
                End If

            Case DESIRED_LAMBDA_INDEX

                If undoLambdaArrayCounter = 0 Then
                    undoLambdaArrayCounter = UBound(undoLambdaArrayFlag)
                Else
                    undoLambdaArrayCounter -= 1
                End If

                If undoLambdaArrayFlag(undoLambdaArrayCounter) = True Then
                    undoLambdaArrayFlag(undoLambdaArrayCounter) = False
                    For rpmLoop = 0 To UBound(frmGlobal.arrayData.desiredLambda.raw, 1)
                        For loadLoop = 0 To UBound(frmGlobal.arrayData.desiredLambda.raw, 2)
                            frmGlobal.arrayData.desiredLambda.raw(rpmLoop, loadLoop) = undoLambdaArray(rpmLoop, loadLoop, undoLambdaArrayCounter)
                        Next loadLoop
                    Next rpmLoop
                    frmEthernet.WriteDesiredLambdaArray(0, UBound(frmGlobal.arrayData.desiredLambda.raw, 2), 0, UBound(frmGlobal.arrayData.desiredLambda.raw, 1))
                    LoadData()
                    Update3Dplots()
                    forceCursorUpdateFlag = True

                End If

        End Select

    End Sub

    Private Sub menuUndo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuUndo.Click

        undo()

    End Sub
    ''' <summary>
    ''' Lets other forms make the next updateCursor repaint the red block after they change colours.
    ''' </summary>
    Public Sub refreshCursor()
        forceCursorUpdateFlag = True
    End Sub


    ''' <summary>
    ''' Scans the displayed values, starting from cell (0,0), for the smallest and largest. Any cell
    ''' text that cannot be converted throws here.
    ''' </summary>
    Private Sub pickMaxMinGradient()
        Dim max As Single
        Dim min As Single
        Dim tempSingleMax As Single
        Dim loadLoop As Integer
        Dim rpmLoop As Integer

        max = Grid(0, 0).Value
        min = max

        For loadLoop = 0 To Grid.RowCount - 1
            For rpmLoop = 0 To Grid.ColumnCount - 1
                tempSingleMax = Grid(rpmLoop, loadLoop).Value
                If tempSingleMax < min Then
                    min = tempSingleMax
                End If
                If tempSingleMax > max Then
                    max = tempSingleMax
                End If
            Next rpmLoop
        Next loadLoop

        gridMaxValue = max
        gridMinValue = min

    End Sub

    ''' <summary>
    ''' Turns the gradient on or off and always switches it to magnitude mode; calls made before
    ''' SetupWindow finishes are ignored.
    ''' </summary>
    Public Sub enableGradient( _
    ByVal openDialogFlag As Boolean, _
    ByVal myEnableFlag As Boolean)

        If gridSetupFlag = False Then
            Exit Sub
        End If

        gridGradient.gradientEnable = myEnableFlag
        gridGradient.gradientType = frmGlobal.GRADIENT_TYPE_MAGNITUDE
        setupGradient(openDialogFlag)
    End Sub

    ''' <summary>
    ''' When the gradient or the tracer is enabled, refreshes the range and hands the settings and
    ''' colour stops to the gradient dialog. After the dialog closes, only the min/max values,
    ''' gradient type and lambda min/max are copied back; the enable and tracer fields stay as they
    ''' were. The stops are then rebuilt and the grid reloaded.
    ''' </summary>
    Private Sub setupGradient( _
    ByVal openDialogFlag As Boolean)

        If gridGradient.gradientEnable Or gridGradient.tracerEnable Then

            pickMaxMinGradient()
            myFrmGradient.myGradient = gridGradient
            myFrmGradient.myGradient.gridMax = gridMaxValue
            myFrmGradient.myGradient.gridMin = gridMinValue
            myFrmGradient.myGradientColor = gridGradientColor
            If openDialogFlag Then
                myFrmGradient.ShowDialog(Me)
                gridGradient.maxValue = myFrmGradient.myGradient.maxValue
                gridGradient.minValue = myFrmGradient.myGradient.minValue
                gridGradient.gradientType = myFrmGradient.myGradient.gradientType
                gridGradient.maxLambdaValue = myFrmGradient.myGradient.maxLambdaValue
                gridGradient.minLambdaValue = myFrmGradient.myGradient.minLambdaValue
            End If
            initGridColor()
            LoadData()
        Else
            LoadData()
        End If

    End Sub

    Private Sub menuSetupGradient_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        setupGradient(False)
    End Sub

    ''' <summary>
    ''' Writes 1 or 0 into the table's enable byte and sends it: fuel and ignition through
    ''' WriteSetupBlock, target lambda through WriteLambda. The setup or lambda form is refreshed if
    ''' visible. During SetupWindow the handler exits, so its UpdateEnable call does not write to
    ''' the ECU.
    ''' </summary>
    Private Sub CheckBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EnableCheck.CheckedChanged

        Dim checkNum As Byte

        If gridSetupFlag = False Then
            Exit Sub
        End If

        If EnableCheck.Checked = True Then
            checkNum = 1
        Else
            checkNum = 0
        End If

        Select Case arrayIndex
            Case FUEL_ARRAY_INDEX ' fuel
                frmGlobal.engineData.fuelEnable = checkNum
                frmEthernet.WriteSetupBlock()
                If frmSetup.Visible = True Then
                    frmSetup.setupFuelEnables()
                End If

            Case IGNITION_ARRAY_INDEX ' ignition
                frmGlobal.engineData.ignitionEnable = checkNum
                frmEthernet.WriteSetupBlock()
                If frmSetup.Visible = True Then
                    frmSetup.setupIgnitionEnables()
                End If
            Case DESIRED_LAMBDA_INDEX
                frmGlobal.engineData.lambdaEnable = checkNum
                frmEthernet.WriteLambda()
                If frmLambda.Visible Then
                    frmLambda.updateValues()
                End If
            Case Else
                Debug.Print("Error 22")
        End Select

    End Sub

    ''' <summary>
    ''' Applies frmGlobal.smoothFilter to the raw bytes in the rectangle and needs a span of at
    ''' least 2 in both directions. Example: rows 4 to 6 qualify, and rows 4 to 5 only show the
    ''' message, with no undo snapshot. The raw data changes first, LoadData rebuilds the grid from
    ''' it, and then only the rectangle is written.
    ''' </summary>
    Public Sub weightedAverage()
        Dim rowDelta As Integer
        Dim colDelta As Integer

        If FindMaxMinSelectedRegion() = True Then
            colDelta = selectedColMax - selectedColMin
            rowDelta = selectedRowMax - selectedRowMin

            If rowDelta >= 2 And colDelta >= 2 Then
                undoSave()
                Select Case arrayIndex
                    Case FUEL_ARRAY_INDEX
                        frmGlobal.arrayData.fuel.raw = frmGlobal.smoothFilter(frmGlobal.arrayData.fuel.raw, selectedColMin, selectedColMax, selectedRowMin, selectedRowMax)
                    Case IGNITION_ARRAY_INDEX
                        frmGlobal.arrayData.ignition.raw = frmGlobal.smoothFilter(frmGlobal.arrayData.ignition.raw, selectedColMin, selectedColMax, selectedRowMin, selectedRowMax)
                    Case DESIRED_LAMBDA_INDEX
                        frmGlobal.arrayData.desiredLambda.raw = frmGlobal.smoothFilter(frmGlobal.arrayData.desiredLambda.raw, selectedColMin, selectedColMax, selectedRowMin, selectedRowMax)
                End Select
                LoadData()
                Dim testFlag As Boolean
                Select Case arrayIndex
                    Case FUEL_ARRAY_INDEX ' fuel
                        testFlag = frmEthernet.WriteFuelArray(selectedRowMin, selectedRowMax, selectedColMin, selectedColMax)
                    Case IGNITION_ARRAY_INDEX
                        testFlag = frmEthernet.WriteIgnitionArray(selectedRowMin, selectedRowMax, selectedColMin, selectedColMax)
                    Case DESIRED_LAMBDA_INDEX
                        testFlag = frmEthernet.WriteDesiredLambdaArray(selectedRowMin, selectedRowMax, selectedColMin, selectedColMax)
                    Case Else
                        Debug.Print("Error 14")
                End Select
                Update3Dplots()
            Else
                frmMain.myMsgBox("At least 3 rows and 3 columns must be selected!", myMsgBoxType.Ok)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Needs at least three columns, and only the column span is checked. It otherwise follows
    ''' weightedAverage, using smoothFilterR.
    ''' </summary>
    Public Sub weightedAverageR()
        Dim rowDelta As Integer
        Dim colDelta As Integer
        If FindMaxMinSelectedRegion() = True Then
            colDelta = selectedColMax - selectedColMin
            rowDelta = selectedRowMax - selectedRowMin
            If colDelta >= 2 Then
                undoSave()
                Select Case arrayIndex
                    Case FUEL_ARRAY_INDEX
                        frmGlobal.arrayData.fuel.raw = frmGlobal.smoothFilterR(frmGlobal.arrayData.fuel.raw, selectedColMin, selectedColMax, selectedRowMin, selectedRowMax)
                    Case IGNITION_ARRAY_INDEX
                        frmGlobal.arrayData.ignition.raw = frmGlobal.smoothFilterR(frmGlobal.arrayData.ignition.raw, selectedColMin, selectedColMax, selectedRowMin, selectedRowMax)
                    Case DESIRED_LAMBDA_INDEX
                        frmGlobal.arrayData.desiredLambda.raw = frmGlobal.smoothFilterR(frmGlobal.arrayData.desiredLambda.raw, selectedColMin, selectedColMax, selectedRowMin, selectedRowMax)
                End Select
                LoadData()
                Dim testFlag As Boolean
                Select Case arrayIndex
                    Case FUEL_ARRAY_INDEX ' fuel
                        testFlag = frmEthernet.WriteFuelArray(selectedRowMin, selectedRowMax, selectedColMin, selectedColMax)
                    Case IGNITION_ARRAY_INDEX
                        testFlag = frmEthernet.WriteIgnitionArray(selectedRowMin, selectedRowMax, selectedColMin, selectedColMax)
                    Case DESIRED_LAMBDA_INDEX
                        testFlag = frmEthernet.WriteDesiredLambdaArray(selectedRowMin, selectedRowMax, selectedColMin, selectedColMax)
                    Case Else
                        Debug.Print("Error 14")
                End Select
                Update3Dplots()
            Else
                frmMain.myMsgBox("At least 3 columns must be selected!", myMsgBoxType.Ok)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Needs at least three rows, and only the row span is checked. It otherwise follows
    ''' weightedAverage, using smoothFilterC.
    ''' </summary>
    Public Sub weightedAverageC()
        Dim rowDelta As Integer
        Dim colDelta As Integer
        If FindMaxMinSelectedRegion() = True Then
            colDelta = selectedColMax - selectedColMin
            rowDelta = selectedRowMax - selectedRowMin
            If rowDelta >= 2 Then
                undoSave()
                Select Case arrayIndex
                    Case FUEL_ARRAY_INDEX
                        frmGlobal.arrayData.fuel.raw = frmGlobal.smoothFilterC(frmGlobal.arrayData.fuel.raw, selectedColMin, selectedColMax, selectedRowMin, selectedRowMax)
                    Case IGNITION_ARRAY_INDEX
                        frmGlobal.arrayData.ignition.raw = frmGlobal.smoothFilterC(frmGlobal.arrayData.ignition.raw, selectedColMin, selectedColMax, selectedRowMin, selectedRowMax)
                    Case DESIRED_LAMBDA_INDEX
                        frmGlobal.arrayData.desiredLambda.raw = frmGlobal.smoothFilterC(frmGlobal.arrayData.desiredLambda.raw, selectedColMin, selectedColMax, selectedRowMin, selectedRowMax)
                End Select
                LoadData()
                Dim testFlag As Boolean
                Select Case arrayIndex
                    Case FUEL_ARRAY_INDEX ' fuel
                        testFlag = frmEthernet.WriteFuelArray(selectedRowMin, selectedRowMax, selectedColMin, selectedColMax)
                    Case IGNITION_ARRAY_INDEX
                        testFlag = frmEthernet.WriteIgnitionArray(selectedRowMin, selectedRowMax, selectedColMin, selectedColMax)
                    Case DESIRED_LAMBDA_INDEX
                        testFlag = frmEthernet.WriteDesiredLambdaArray(selectedRowMin, selectedRowMax, selectedColMin, selectedColMax)
                    Case Else
                        Debug.Print("Error 14")
                End Select
                Update3Dplots()
            Else
                frmMain.myMsgBox("At least 3 rows must be selected!", myMsgBoxType.Ok)
            End If
        End If

    End Sub
    Private Sub menuWeightedAverage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuWeightedAverage.Click
        weightedAverage()
    End Sub
    Private Sub menuWeightedAverageR_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuWeightedAverageR.Click
        weightedAverageR()

    End Sub

    Private Sub menuWeightedAverageC_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuWeightedAverageC.Click
        weightedAverageC()
    End Sub


    Private Sub menuInterpolateR_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuInterpolateR.Click
        smoothR()
    End Sub

    Private Sub menuInterpolateC_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuInterpolateC.Click
        smoothC()
    End Sub

    Private Sub menuInterpolate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuInterpolate.Click
        smooth()
    End Sub
    ''' <summary>
    ''' A single row is interpolated along the row and a single column down the column. For a larger
    ''' rectangle the top and bottom rows are interpolated first, and then each column between those
    ''' new ends, so the four corner cells alone set a bilinear surface. With only two rows both are
    ''' already done, so the column pass is skipped. A single cell changes nothing, but it is still
    ''' snapshotted and written.
    ''' </summary>
    Public Sub smooth()
        Dim rpmLoop As Integer
        Dim testFlag As Boolean

        If FindMaxMinSelectedRegion() = True Then
            undoSave()
            If selectedRowMax = selectedRowMin Then ' smooth widthwise
                SmoothRow(selectedRowMax, selectedColMin, selectedColMax)
            Else
                If selectedColMax = selectedColMin Then 'smooth depthwise
                    SmoothCol(selectedColMax, selectedRowMin, selectedRowMax)
                Else
                    SmoothRow(selectedRowMin, selectedColMin, selectedColMax)
                    SmoothRow(selectedRowMax, selectedColMin, selectedColMax)
                    If selectedRowMin + 1 < selectedRowMax Then
                        For rpmLoop = selectedColMin To selectedColMax
                            SmoothCol(rpmLoop, selectedRowMin, selectedRowMax)
                        Next rpmLoop
                    End If
                End If
            End If

            Select Case arrayIndex
                Case FUEL_ARRAY_INDEX ' fuel
                    testFlag = frmEthernet.WriteFuelArray(selectedRowMin, selectedRowMax, selectedColMin, selectedColMax)
                Case IGNITION_ARRAY_INDEX
                    testFlag = frmEthernet.WriteIgnitionArray(selectedRowMin, selectedRowMax, selectedColMin, selectedColMax)
                Case DESIRED_LAMBDA_INDEX
                    testFlag = frmEthernet.WriteDesiredLambdaArray(selectedRowMin, selectedRowMax, selectedColMin, selectedColMax)
                Case Else
                    Debug.Print("Error 14")
            End Select
            Update3Dplots()
        End If
    End Sub
    ''' <summary>
    ''' Interpolates each selected row separately between its own end cells, leaving the first and
    ''' last columns unchanged apart from rounding.
    ''' </summary>
    Public Sub smoothR()
        Dim loadLoop As Integer
        Dim testFlag As Boolean

        If FindMaxMinSelectedRegion() = True Then
            undoSave()
            For loadLoop = selectedRowMin To selectedRowMax
                SmoothRow(loadLoop, selectedColMin, selectedColMax)
            Next loadLoop
            Select Case arrayIndex
                Case FUEL_ARRAY_INDEX ' fuel
                    testFlag = frmEthernet.WriteFuelArray(selectedRowMin, selectedRowMax, selectedColMin, selectedColMax)
                Case IGNITION_ARRAY_INDEX
                    testFlag = frmEthernet.WriteIgnitionArray(selectedRowMin, selectedRowMax, selectedColMin, selectedColMax)
                Case DESIRED_LAMBDA_INDEX
                    testFlag = frmEthernet.WriteDesiredLambdaArray(selectedRowMin, selectedRowMax, selectedColMin, selectedColMax)
                Case Else
                    Debug.Print("Error 14")
            End Select
            Update3Dplots()
        End If
    End Sub
    ''' <summary>
    ''' Interpolates each selected column separately between its own top and bottom cells.
    ''' </summary>
    Public Sub smoothC()
        Dim rpmLoop As Integer
        Dim testFlag As Boolean

        If FindMaxMinSelectedRegion() = True Then
            undoSave()
            ' smooth depth wise
            For rpmLoop = selectedColMin To selectedColMax
                SmoothCol(rpmLoop, selectedRowMin, selectedRowMax)
            Next rpmLoop
            Select Case arrayIndex
                Case FUEL_ARRAY_INDEX ' fuel
                    testFlag = frmEthernet.WriteFuelArray(selectedRowMin, selectedRowMax, selectedColMin, selectedColMax)
                Case IGNITION_ARRAY_INDEX
                    testFlag = frmEthernet.WriteIgnitionArray(selectedRowMin, selectedRowMax, selectedColMin, selectedColMax)
                Case DESIRED_LAMBDA_INDEX
                    testFlag = frmEthernet.WriteDesiredLambdaArray(selectedRowMin, selectedRowMax, selectedColMin, selectedColMax)
                Case Else
                    Debug.Print("Error 14")
            End Select
            Update3Dplots()
        End If
    End Sub


    Private Sub menuRefreshGradient_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        LoadData()
    End Sub

    ''' <summary>
    ''' Spreads the five stop values evenly from min to max. Example: min 2 and max 10 give delta 2
    ''' and stops 2, 4, 6, 8 and 10. The magnitude range is used when the gradient is enabled and
    ''' the lambda range otherwise. If max is below min the stops descend, which pickColor handles.
    ''' </summary>
    Private Sub initGridColor()
        Dim delta As Single
        Dim loop1 As Integer

        If (gridGradient.gradientEnable = True) Then
            delta = (gridGradient.maxValue - gridGradient.minValue) / 4

            gridGradientColor(4).value = gridGradient.maxValue
            gridGradientColor(3).value = gridGradient.minValue + 3 * delta
            gridGradientColor(2).value = gridGradient.minValue + 2 * delta
            gridGradientColor(1).value = gridGradient.minValue + delta
            gridGradientColor(0).value = gridGradient.minValue
        Else
            delta = (gridGradient.maxLambdaValue - gridGradient.minLambdaValue) / 4

            gridGradientColor(4).value = gridGradient.maxLambdaValue
            gridGradientColor(3).value = gridGradient.minLambdaValue + 3 * delta
            gridGradientColor(2).value = gridGradient.minLambdaValue + 2 * delta
            gridGradientColor(1).value = gridGradient.minLambdaValue + 1 * delta
            gridGradientColor(0).value = gridGradient.minLambdaValue

        End If

        ' Fixed colours from a blue at stop 0 through cyan, green and yellow to a red at stop 4.
        gridGradientColor(4).red = 255
        gridGradientColor(4).green = 30
        gridGradientColor(4).blue = 0

        gridGradientColor(3).red = 255
        gridGradientColor(3).green = 255
        gridGradientColor(3).blue = 0

        gridGradientColor(2).red = 0
        gridGradientColor(2).green = 255
        gridGradientColor(2).blue = 0

        gridGradientColor(1).red = 0
        gridGradientColor(1).green = 255
        gridGradientColor(1).blue = 255

        gridGradientColor(0).red = 0
        gridGradientColor(0).green = 60
        gridGradientColor(0).blue = 255

        For loop1 = 0 To 4
            gridGradientColor(loop1).rgb = System.Drawing.Color.FromArgb(gridGradientColor(loop1).red, gridGradientColor(loop1).green, gridGradientColor(loop1).blue)
        Next loop1

    End Sub

    ''' <summary>
    ''' Resets the logged lambda data in frmGlobal: values to -1, which pickColor shows as white and
    ''' which gets no tooltip, and counts and totals to 0. The arrays are frmGlobal's, so other
    ''' table windows show the cleared data when they next recolour.
    ''' </summary>
    Public Sub clearGradient()
        Dim rpmLoop As Integer
        Dim loadLoop As Integer
        For rpmLoop = 0 To UBound(frmGlobal.lambdaArray, 1)
            For loadLoop = 0 To UBound(frmGlobal.lambdaArray, 2)
                frmGlobal.lambdaArray(rpmLoop, loadLoop) = -1
                frmGlobal.lambdaArrayCounts(rpmLoop, loadLoop) = 0
                frmGlobal.lambdaArrayTotal(rpmLoop, loadLoop) = 0
            Next loadLoop
        Next rpmLoop
        LoadData()
    End Sub

    Private Sub menuClearGradient_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        clearGradient()

    End Sub

    ''' <summary>
    ''' Multiplies the red block by the live lambda1 reading divided by afrMultFactor(0); example:
    ''' 13.0 / 14.7 gives 0.884. A zero factor or a negative result falls back to 1. frmMain's
    ''' multiply text is swapped for this factor around the AddMultiply(3) call and then restored,
    ''' so the user's own amount is kept.
    ''' </summary>
    Private Sub menuAfrMultiply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuAfrMultiply.Click
        Dim mult As Single
        Dim stoich As Single
        Dim afr As Single
        Dim tempText As String

        stoich = frmGlobal.afrMultFactor(0)
        afr = frmGlobal.realTimeData.lambda1.cal

        If stoich = 0 Then
            mult = 1
        Else
            mult = afr / stoich
        End If

        If mult < 0 Then
            mult = 1
        End If

        tempText = frmMain.ToolStripMultDivideText.Text
        frmMain.ToolStripMultDivideText.Text = mult
        frmGlobal.smartAddFlag = True
        frmMain.AddMultiply(3)
        forceCursorUpdateFlag = True
        frmMain.ToolStripMultDivideText.Text = tempText

    End Sub

    ''' <summary>
    ''' For each selected cell with a logged value above 0 and an OK state, multiplies the cell by
    ''' the logged value over afrMultFactor(0) and then locks the cell, so a repeated click does not
    ''' apply the factor twice. Example: 15.0 / 14.7 is about 1.0204, which turns 10.00 into about
    ''' 10.20 before ECU rounding.
    ''' </summary>
    Private Sub menuAfrMultiply1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuAfrMultiply1.Click
        Dim rpmLoop As Integer
        Dim loadLoop As Integer
        Dim tempSingle1 As Single
        Dim tempSingle As Single
        Dim testFlag As Boolean

        If FindMaxMinSelectedRegion() = True Then
            undoSave()
            For loadLoop = selectedRowMin To selectedRowMax
                For rpmLoop = selectedColMin To selectedColMax
                    If frmGlobal.lambdaArray(rpmLoop, loadLoop) > 0 Then
                        tempSingle1 = frmGlobal.lambdaArray(rpmLoop, loadLoop) / frmGlobal.afrMultFactor(0)
                        tempSingle = Grid(rpmLoop, loadLoop).Value * tempSingle1

                        If factorArray(rpmLoop, loadLoop) = FACTOR_ARRAY_OK Then
                            AdjustArray(tempSingle, rpmLoop, loadLoop)
                            factorArray(rpmLoop, loadLoop) = FACTOR_ARRAY_LOCKED
                            ' The returned colour is discarded; the call rewrites the tooltip so
                            ' it now ends with " Locked".
                            getGridColor(rpmLoop, loadLoop)
                        End If
                    End If
                Next rpmLoop
            Next loadLoop

            ' Only the fuel table is written; the AFR menu items are visible only on the fuel
            ' window.
            If arrayIndex = FUEL_ARRAY_INDEX Then
                testFlag = frmEthernet.WriteFuelArray(selectedRowMin, selectedRowMax, selectedColMin, selectedColMax)
            End If

            Update3Dplots()
        End If
    End Sub

    ''' <summary>
    ''' Corrects each selected cell toward the target lambda table. In AFR tracer mode the factor is
    ''' logged over desired (0.90 / 0.85 gives about 1.059, turning 12.00 into about 12.71); in
    ''' drive-to-tune mode it is the stored lambdaArrayFactor; otherwise it is 1. The mode is read
    ''' from frmGlobal.fuelGradient, which changes only when this window deactivates.
    ''' </summary>
    Private Sub menuAfrMultiply3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuAfrMultiply3.Click
        Debug.Print("mult3")
        Dim rpmLoop As Integer
        Dim loadLoop As Integer
        Dim desLambda As Single
        Dim mult As Single
        Dim tempSingle As Single
        Dim testFlag As Boolean

        If FindMaxMinSelectedRegion() = True Then
            undoSave()
            For loadLoop = selectedRowMin To selectedRowMax
                For rpmLoop = selectedColMin To selectedColMax
                    If frmGlobal.lambdaArray(rpmLoop, loadLoop) > 0 Then
                        desLambda = EcuUnitsToLambdaByte(frmGlobal.arrayData.desiredLambda.raw(rpmLoop, loadLoop))
                        Debug.Print("desired " & desLambda & " actual " & frmGlobal.lambdaArray(rpmLoop, loadLoop))

                        If desLambda > 0 Then
                            Select Case frmGlobal.fuelGradient.tracerType
                                Case frmGlobal.TRACER_TYPE_AFR
                                    mult = frmGlobal.lambdaArray(rpmLoop, loadLoop) / desLambda
                                Case frmGlobal.TRACER_TYPE_DRIVE_2_TUNE
                                    mult = frmGlobal.lambdaArrayFactor(rpmLoop, loadLoop)
                                Case Else
                                    mult = 1
                            End Select
                            tempSingle = Grid(rpmLoop, loadLoop).Value * mult

                            If factorArray(rpmLoop, loadLoop) = FACTOR_ARRAY_OK Then
                                AdjustArray(tempSingle, rpmLoop, loadLoop)

                                ' A cell with no samples has its logged value set to 0, so the
                                ' test above skips it from now on; a cell with samples is locked
                                ' instead.
                                If frmGlobal.lambdaArrayCounts(rpmLoop, loadLoop) = 0 Then
                                    frmGlobal.lambdaArray(rpmLoop, loadLoop) = 0
                                Else
                                    factorArray(rpmLoop, loadLoop) = FACTOR_ARRAY_LOCKED
                                End If
                                getGridColor(rpmLoop, loadLoop)
                            End If
                        End If

                    End If
                Next rpmLoop
            Next loadLoop

            If arrayIndex = FUEL_ARRAY_INDEX Then
                testFlag = frmEthernet.WriteFuelArray(selectedRowMin, selectedRowMax, selectedColMin, selectedColMax)
            End If

            Update3Dplots()
        End If
    End Sub

    ''' <summary>
    ''' Same correction as the selected-cells version, but always on the red block: the rectangle
    ''' fields are set from cursorCurrent directly, so a pending smartAddFlag stays set. It runs
    ''' with or without a selection and always takes an undo snapshot.
    ''' </summary>
    Private Sub menuAfrMultiply2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuAfrMultiply2.Click
        Dim rpmLoop As Integer
        Dim loadLoop As Integer
        Dim mult As Single
        Dim tempSingle As Single
        Dim tempSingle1 As Single
        Dim testFlag As Boolean

        If 1 = 1 Then

            undoSave()
            selectedRowMin = cursorCurrent.loadIndexLow
            selectedRowMax = cursorCurrent.loadIndexHigh
            selectedColMin = cursorCurrent.rpmIndexLow
            selectedColMax = cursorCurrent.rpmIndexHigh


            For loadLoop = selectedRowMin To selectedRowMax
                For rpmLoop = selectedColMin To selectedColMax
                    If frmGlobal.lambdaArray(rpmLoop, loadLoop) > 0 Then
                        tempSingle1 = EcuUnitsToLambdaByte(frmGlobal.arrayData.desiredLambda.raw(rpmLoop, loadLoop))
                        If tempSingle1 > 0 Then
                            Select Case frmGlobal.fuelGradient.tracerType
                                Case frmGlobal.TRACER_TYPE_AFR
                                    mult = frmGlobal.lambdaArray(rpmLoop, loadLoop) / tempSingle1
                                Case frmGlobal.TRACER_TYPE_DRIVE_2_TUNE
                                    mult = frmGlobal.lambdaArrayFactor(rpmLoop, loadLoop)
                                Case Else
                                    mult = 1
                            End Select
                            tempSingle = Grid(rpmLoop, loadLoop).Value * mult

                            If factorArray(rpmLoop, loadLoop) = FACTOR_ARRAY_OK Then
                                AdjustArray(tempSingle, rpmLoop, loadLoop)
                                If frmGlobal.lambdaArrayCounts(rpmLoop, loadLoop) = 0 Then
                                    frmGlobal.lambdaArray(rpmLoop, loadLoop) = 0
                                Else
                                    factorArray(rpmLoop, loadLoop) = FACTOR_ARRAY_LOCKED
                                End If
                                getGridColor(rpmLoop, loadLoop)
                            End If
                        End If

                    End If
                Next rpmLoop
            Next loadLoop

            If arrayIndex = FUEL_ARRAY_INDEX Then
                testFlag = frmEthernet.WriteFuelArray(selectedRowMin, selectedRowMax, selectedColMin, selectedColMax)
            End If

            Update3Dplots()
            forceCursorUpdateFlag = True
        End If

    End Sub

    ''' <summary>
    ''' Unmarks every visited cell and recolours it, then paints the red block again, because the
    ''' recolouring may have covered it.
    ''' </summary>
    Private Sub clearTracer()
        Dim rpmLoop As Integer
        Dim loadLoop As Integer
        Dim myColor As System.Drawing.Color
        For rpmLoop = 0 To UBound(tracerArray, 1)
            For loadLoop = 0 To UBound(tracerArray, 2)
                If tracerArray(rpmLoop, loadLoop) = True Then
                    tracerArray(rpmLoop, loadLoop) = False
                    myColor = getGridColor(rpmLoop, loadLoop)
                    Grid(rpmLoop, loadLoop).Style.BackColor = myColor
                End If
            Next loadLoop
        Next rpmLoop
        HighlightGrid(cursorCurrent, False)
    End Sub

    ''' <summary>
    ''' Clears visited cells, the logged lambda data and all lock states.
    ''' </summary>
    Private Sub tracerClearButton_Click(sender As System.Object, e As System.EventArgs) Handles tracerClearButton.Click
        clearTracer()
        clearGradient()
        clearLock()
    End Sub
    Private Sub tracerSetupButton_Click(sender As System.Object, e As System.EventArgs) Handles tracerSetupButton.Click
        setupTracer()
    End Sub

    ''' <summary>
    ''' Returns every cell to FACTOR_ARRAY_OK, so all cells can be adjusted again.
    ''' </summary>
    Private Sub clearLock()
        Dim rpmLoop As Integer
        Dim loadLoop As Integer
        For rpmLoop = 0 To UBound(factorArray, 1)
            For loadLoop = 0 To UBound(factorArray, 2)
                factorArray(rpmLoop, loadLoop) = FACTOR_ARRAY_OK
            Next loadLoop
        Next rpmLoop

    End Sub
    ''' <summary>
    ''' Clears all locks and shows the tracer dialog. Unlike setupGradient, the dialog's whole
    ''' settings structure is taken back, and the tracer colour is saved to frmGlobal for this
    ''' table. In drive-to-tune mode, cells with fewer samples than numAverages are marked too low
    ''' (with 5 required, a count of 3 is marked), which keeps them out of the lambda adjustments.
    ''' </summary>
    Private Sub setupTracer()
        Dim rpmLoop As Integer
        Dim loadLoop As Integer

        clearLock()
        myFrmTracer.myGradient = gridGradient
        myFrmTracer.myGradientColor = gridGradientColor
        myFrmTracer.ShowDialog(Me)
        gridGradient = myFrmTracer.myGradient


        Select Case arrayIndex
            Case FUEL_ARRAY_INDEX
                frmGlobal.FuelTracerColor = gridGradient.tracerColor
            Case IGNITION_ARRAY_INDEX
                frmGlobal.IgnitionTracerColor = gridGradient.tracerColor
            Case DESIRED_LAMBDA_INDEX
                frmGlobal.DesiredLambdaTracerColor = gridGradient.tracerColor
        End Select

        initGridColor()
        If gridGradient.tracerEnable And gridGradient.tracerType = frmGlobal.TRACER_TYPE_DRIVE_2_TUNE Then
            For loadLoop = 0 To UBound(frmGlobal.lambdaArrayCounts, 2)
                For rpmLoop = 0 To UBound(frmGlobal.lambdaArrayCounts, 1)
                    If frmGlobal.lambdaArrayCounts(rpmLoop, loadLoop) < gridGradient.numAverages Then
                        factorArray(rpmLoop, loadLoop) = FACTOR_ARRAY_AVERAGE_TOO_LOW
                    End If
                Next rpmLoop
            Next loadLoop
        End If
        LoadData()

        ' With the tracer off, visited cells and logged data are cleared after the reload;
        ' clearGradient then reloads the grid a second time.
        If gridGradient.tracerEnable = False Then
            clearTracer()
            clearGradient()
        End If

    End Sub

    ''' <summary>
    ''' Bound to the hidden item's Ctrl+R shortcut.
    ''' </summary>
    Private Sub ToolStripMenuItem9_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripMenuItem9.Click
        frmMain.reBootEcu()
    End Sub

End Class
