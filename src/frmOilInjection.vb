' Edits the oil-injection settings held in the shared engineData: an enable flag, a pulse width,
' an output channel, and a 17-point table that maps RPM to pulses per minute. Two one-row grids
' show the table, with myGrid(GRID_RPM) as the axis and myGrid(GRID_PULSE) as the values, and a
' small read-only grid shows live RPM and pulse rate. Each edit, autofill or interpolation goes
' through adjustArray, which clamps the value and stores it both in engineData and in the grid
' cell; the caller then sends the table with writeOilInjection. setupFlag is True while controls
' are built or filled, so change handlers skip their writes during that time. Choosing an output
' channel also updates engineData.digitalOutputType, so that only one digital output is marked for
' oil injection.
Option Explicit On

Public Class frmOilInjection
    Private windowNumber As Integer
    Private setupFlag As Boolean = True
    Private axisForeColor As Color
    Private axisBackColor As Color
    Private gridForeColor As Color
    Private gridBackColor As Color
    ''' <summary>
    ''' Index of the last table grid that got focus, or GRID_NONE. Smooth and the interpolation
    ''' helpers act on this grid.
    ''' </summary>
    Private gridWithFocus As Byte
    ''' <summary>
    ''' Marks that no table grid has focus yet. It lies outside the 0–1 grid indices, so
    ''' updateSelectedGrid clears the selection in both grids.
    ''' </summary>
    Private Const GRID_NONE As Integer = 255I
    Private Const GRID_PULSE As Integer = 0I
    Private Const GRID_RPM As Integer = 1I
    ''' <summary>
    ''' Row indices in the live dataGrid. DATA_ROW_RPM is also used as row 0 of the one-row table
    ''' grids and as an index into the autofill arrays.
    ''' </summary>
    Private Const DATA_ROW_RPM As Integer = 0I
    Private Const DATA_ROW_PULSE As Integer = 1I
    Private dataGrid As simpleGrid
    Private myEnable As CheckBox
    Private oilInjectionFrame As MyFrameBox
    ''' <summary>
    ''' Element 0 is the pulse grid and element 1 is the RPM axis grid, matching GRID_PULSE and
    ''' GRID_RPM. Each grid's Tag holds its index so that shared handlers can find it.
    ''' </summary>
    Private myGrid(1) As simpleGrid
    Private frame(1) As MyFrameBox
    Private pwText As MyTextBox
    Private pwLabel As Label
    Private channelCombo As MyComboBox
    Private channelLabel As Label

    'interpolate & autofill
    Private selectedRowMax As Integer
    ''' <summary>
    ''' The bounding rectangle of the selected cells, found by FindMaxMinSelectedRegion.
    ''' myGridEndEdit writes its value across this whole rectangle, and smoothing interpolates
    ''' across it.
    ''' </summary>
    Private selectedRowMin As Integer
    Private selectedColMax As Integer
    Private selectedColMin As Integer

    Private afFrame As MyFrameBox
    Private afButton(1) As Button
    Private afLabel(1) As Label
    Private afText(1) As MyTextBox
    Private infoLabel As Label
    ''' <summary>
    ''' Upper limit for any pulses-per-minute entry, worked out from the pulse width by
    ''' computeMaxPulse.
    ''' </summary>
    Private maxPulse As UShort


    Public Sub New()
        MyBase.New()
        InitializeComponent()
        Me.Text = "Oil Injection"
        ' Index of this form's slot in frmGlobal.saveWindow and the value stored in
        ' frmGlobal.windowWithFocus.
        windowNumber = 89
        Me.DoubleBuffered = True
        gridWithFocus = GRID_NONE
        axisBackColor = Color.SkyBlue
        axisForeColor = Color.Black
        gridBackColor = Color.Aquamarine
        gridForeColor = Color.Black

    End Sub
    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        frmGlobal.windowWithFocus = 89
        ' Activating the form clears any stale selection in whichever grid does not have focus.
        updateSelectedGrid(gridWithFocus)
    End Sub

    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
        frmGlobal.windowWithFocus = 0
    End Sub

    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Only a close started by the user marks the window as closed, so windows closed for other
        ' reasons are reopened with their saved state.
        If e.CloseReason = CloseReason.UserClosing Then
            frmGlobal.saveWindow(windowNumber).open = False
        End If
        frmGlobal.saveWindow(windowNumber).windowState = CInt(Me.WindowState)
        ' When overrideDisposeFlag is set, the close is cancelled and the form is only hidden, so
        ' its controls and state stay alive for reuse.
        If frmGlobal.overrideDisposeFlag = True Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub
    Public Sub SetupWindow()
        frmGlobal.saveWindow(windowNumber).open = True
        ' The saved position is used only in the Normal state. The client size is always reset to
        ' 900x240 and is not restored.
        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = frmGlobal.saveWindow(windowNumber).top
            Me.Left = frmGlobal.saveWindow(windowNumber).left
            Me.ClientSize = New Point(900, 240)
        End If
        Me.WindowState = frmGlobal.saveWindow(windowNumber).windowState
        ' Showing the form for the first time raises Load, which builds the controls. setupFrame
        ' fills them next, so this order must stay.
        Me.Visible = True
        ' setupFlag is held True while setupFrame fills the controls, so that their change
        ' handlers do not write back to the ECU. moveForm must run after it is cleared, because
        ' moveForm does nothing while the flag is set.
        setupFlag = True
        setupFrame()
        setupFlag = False
        moveForm()
        clearAllGrids()

    End Sub
    Public Sub SaveFormPosition()
        ' Position and size are saved only in the Normal state, so the bounds of a minimized or
        ' maximized window do not overwrite the restored bounds.
        If Me.WindowState = FormWindowState.Normal Then
            frmGlobal.saveWindow(windowNumber).top = Me.Top
            frmGlobal.saveWindow(windowNumber).left = Me.Left
            frmGlobal.saveWindow(windowNumber).width = Me.Width
            frmGlobal.saveWindow(windowNumber).height = Me.Height
        End If
    End Sub
    Private Sub frmLaunchControl_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        setupFlag = True
        ' setupForm only creates the controls. Filling them from engineData is left to setupFrame,
        ' which SetupWindow calls.
        setupForm()
        setupFlag = False

    End Sub
    Public Sub updateDisplay()
        ' Offline, the live column is blank. Online with oil injection disabled it shows "--" in
        ' every row. Otherwise it shows the current RPM and pulse rate, with no decimals.
        If (ecuOnline) Then
            If engineData.oilInjectionEnable = 0 Then
                For i As Integer = 0 To dataGrid.RowCount - 1
                    dataGrid(1, i).Value = "--"
                Next i
            Else
                dataGrid(1, DATA_ROW_RPM).Value = realTimeData.rpm.cal.ToString("F0")
                dataGrid(1, DATA_ROW_PULSE).Value = realTimeData.oilInjectionPulsePerMin.ToString("F0")
            End If
        Else
            For i As Integer = 0 To dataGrid.RowCount - 1
                dataGrid(1, i).Value = ""
            Next i
        End If
    End Sub
    Private Sub updateEnable()
        Dim myFlag As Boolean
        ' check to see if any of the channels are assigned in LC2 or 3
        If engineData.lcStartChannel > LC_CHANNEL_DIGITAL_INPUT_7 Then
            myFlag = True
        Else
            myFlag = False
        End If
        If engineData.lcArmChannel > LC_CHANNEL_DIGITAL_INPUT_7 Then
            myFlag = True
        Else
            myFlag = False
        End If

    End Sub
    Private Sub moveForm()
        If setupFlag = False Then
            ' This lays out all controls by absolute position. It skips while setupFlag is set,
            ' because some controls may not exist yet and the grid sizes are not final until
            ' setupEnable runs.
            afFrame.Width = 120
            For i As Integer = 0 To UBound(frame) Step 1
                ' Each frame is sized to wrap its grid, with a 10-pixel margin on each side and
                ' room for the caption above.
                frame(i).Size = New Point(myGrid(i).Width + 20, myGrid(i).Height + 35)
            Next i

            myEnable.Location = New Point(10, 10)
            dataGrid.Location = New Point(10, myEnable.Bottom + 7)
            oilInjectionFrame.Location = New Point(dataGrid.Right + 10, 10)
            oilInjectionFrame.Width = 725
            oilInjectionFrame.Height = 215
            frame(0).Location = New Point(10, 20)
            frame(1).Location = New Point(10, frame(0).Bottom + 10)
            afFrame.Height = afButton(0).Bottom + 10
            afFrame.Location = New Point(dataGrid.Left, dataGrid.Bottom + 10)
            ' The channel selector, pulse-width box and info label sit on one row below the RPM
            ' frame. Each is placed to the right of the one before it, so their order matters.
            channelLabel.Location = New Point(10, frame(1).Bottom + 20)
            channelCombo.Location = New Point(channelLabel.Right + 20, channelLabel.Top - LabelToTextBoxOffset)
            pwLabel.Location = New Point(channelCombo.Right + 20, frame(1).Bottom + 20)
            pwText.Location = New Point(pwLabel.Right + 10, pwLabel.Top - LabelToTextBoxOffset)
            infoLabel.Location = New Point(pwText.Right + 20, pwLabel.Top)

        End If
    End Sub
    Private Sub setupFrame()
        dataGrid(0, DATA_ROW_RPM).Value = "RPM"
        dataGrid(0, DATA_ROW_PULSE).Value = "Pulses/Min"
        loadData()

    End Sub
    Private Sub loadData()
        Dim writeFlag As Boolean = False
        ' Setting Checked can raise myEnableCheckChanged. When setupFlag is False, that handler
        ' writes only if the value differs from engineData, so a reload causes no write.
        If engineData.oilInjectionEnable > 0 Then
            myEnable.Checked = True
        Else
            myEnable.Checked = False
        End If
        ' maxPulse must be worked out from the current pulse width before the table is clamped
        ' below.
        computeMaxPulse()
        ' this checks to make sure that all pulse values are less than max for given pulse width
        For i As Integer = 0 To UBound(engineData.oilInjectionRpmArray) Step 1
            If engineData.oilInjectionPulseArray(i) > maxPulse Then
                engineData.oilInjectionPulseArray(i) = maxPulse
                writeFlag = True
            End If
        Next i

        For i As Integer = 0 To UBound(engineData.oilInjectionRpmArray)
            myGrid(1)(i, 0).Value = engineData.oilInjectionRpmArray(i).ToString("F0")
            myGrid(0)(i, 0).Value = engineData.oilInjectionPulseArray(i).ToString("F0")
        Next i
        pwText.Text = engineData.oilInjectionPulseWidth.ToString("F0")
        ' The combo items were filled from OilInjectionOutputArray in channel order, so the stored
        ' channel number is used directly as the list index.
        channelCombo.SelectedIndex = engineData.oilInjectionChannel
        updateEnable()
        ' The table is sent back only when clamping changed it. A plain reload causes no ECU
        ' write.
        If writeFlag = True Then
            Debug.Print("writeOilInjection 1")
            writeOilInjection()
        End If

    End Sub
    Private Sub clearAllGrids()
    End Sub
    Private Sub setupForm()
        'checkbox enable
        myEnable = New CheckBox
        Me.Controls.Add(myEnable)
        With myEnable
            .Text = "Enable"
            AddHandler .CheckedChanged, AddressOf myEnableCheckChanged

        End With
        'define what the grid will look like
        dataGrid = New simpleGrid
        Me.Controls.Add(dataGrid)
        With dataGrid
            ' This 2x2 grid is display only (Enabled False). Column 0 holds the labels and column
            ' 1 the live values from updateDisplay. Its size is the sum of its rows and columns
            ' plus small borders: 24+24+4 = 52 high and 81+61 = 142 wide.
            .RowCount = 2
            .ColumnCount = 2
            .RowHeadersVisible = False
            .ColumnHeadersVisible = False
            .Visible = True
            .ScrollBars = ScrollBars.None
            .Enabled = False
            Dim myHeight As Integer = 0
            For i As Integer = 0 To .RowCount - 1 Step 1
                .Rows(i).Height = 24
                myHeight += .Rows(i).Height
            Next i
            myHeight += 4


            .Columns(0).Width = 80
            .Columns(1).Width = 60
            Dim myWidth As Integer = 0
            For i As Integer = 0 To .ColumnCount - 1
                myWidth += (.Columns(i).Width + 1)
            Next i
            .ClearSelection()
            .Size = New Point(myWidth, myHeight)
            For i As Integer = 0 To .ColumnCount - 1 Step 1
                For j As Integer = 0 To .RowCount - 1 Step 1
                    .Item(i, j).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .Item(i, j).Style.Format = "F0"
                    .Item(i, j).Style.BackColor = Color.Blue
                    .Item(i, j).Style.ForeColor = Color.White
                    .Item(i, j).Style.Font = New Font("Arial", fontSize10, FontStyle.Regular)
                    ' Selection colours are set to match the normal colours, so a selected cell in
                    ' this display looks the same as the others.
                    .Item(i, j).Style.SelectionBackColor = .Item(i, j).Style.BackColor
                    .Item(i, j).Style.SelectionForeColor = .Item(i, j).Style.ForeColor
                Next j
            Next i
        End With

        oilInjectionFrame = New MyFrameBox
        Me.Controls.Add(oilInjectionFrame)
        oilInjectionFrame.Text = "Oil Injection"

        For i As Integer = 0 To UBound(frame)
            frame(i) = New MyFrameBox
            If i < 2 Then
                oilInjectionFrame.Controls.Add(frame(i))
            End If

            ' Each table grid has one row and 17 columns, which match the 17 entries in the
            ' engineData RPM and pulse arrays. The Tag value lets the shared focus and edit
            ' handlers map the sender back to myGrid and to GRID_PULSE or GRID_RPM.
            myGrid(i) = New simpleGrid
            frame(i).Controls.Add(myGrid(i))
            With myGrid(i)
                .Tag = i
                .Location = New Point(10, 20)
                .RowCount = 1
                .ColumnCount = 17
                AddHandler .GotFocus, AddressOf myGridGotFocus
                AddHandler .CellBeginEdit, AddressOf myGridBeginEdit
                AddHandler .CellEndEdit, AddressOf myGridEndEdit

            End With
        Next i
        pwLabel = New Label
        oilInjectionFrame.Controls.Add(pwLabel)
        With pwLabel
            .Text = "Pulse Width (ms)"
            .AutoSize = True
        End With
        pwText = New MyTextBox
        oilInjectionFrame.Controls.Add(pwText)
        With pwText
            .TextAlign = HorizontalAlignment.Center
            .myFormat = "F0"
            ' The text box allows 0–500. pwTextLostFocus then rounds the value down to a multiple
            ' of 10 and enforces a floor of 10.
            .myMaxValue = 500
            .myMinValue = 0
            AddHandler .LostFocus, AddressOf pwTextLostFocus
            .Width = 50
        End With

        infoLabel = New Label
        oilInjectionFrame.Controls.Add(infoLabel)
        With infoLabel
            .AutoSize = True

        End With
        channelCombo = New MyComboBox
        oilInjectionFrame.Controls.Add(channelCombo)
        With channelCombo
            .Font = New Font("Arial", fontSize8, FontStyle.Regular)
            .Width = 150
            .MyFormatFlag = TextFormatFlags.HorizontalCenter
            .Items.Clear()
            ' Items are added in the order of OilInjectionOutputArray, so a SelectedIndex is the
            ' output channel number. channelComboSelectedIndexChanged relies on this to index
            ' digitalOutputType.
            For i As Integer = 0 To UBound(OilInjectionOutputArray) Step 1
                .Items.Add(OilInjectionOutputArray(i))
            Next i

            AddHandler .SelectedIndexChanged, AddressOf channelComboSelectedIndexChanged
        End With

        channelLabel = New Label
        oilInjectionFrame.Controls.Add(channelLabel)
        With channelLabel
            .AutoSize = True
            .Text = "Output Channel"
        End With

        frame(GRID_RPM).Text = "RPM"
        frame(GRID_PULSE).Text = "Pulses per Minute"

        ' setupEnable sets the cell colours and the final grid sizes that moveForm later reads.
        setupEnable()
        setupAutoFill()

    End Sub
    Private Sub setupEnable()
        For i As Integer = 0 To UBound(myGrid) Step 1
            Dim myFore As Color
            Dim myBack As Color
            ' Enabled, the RPM axis grid uses the axis colours and the pulse grid uses the table
            ' colours. Disabled, both grids are grey (DISABLE_COLOR) with black text.
            ' myGridEndEdit restores these same colours after an edit.
            If engineData.oilInjectionEnable > 0 Then
                If i = GRID_RPM Then
                    myFore = axisForeColor
                    myBack = axisBackColor
                Else
                    myFore = gridForeColor
                    myBack = gridBackColor
                End If
            Else
                myFore = Color.Black
                myBack = DISABLE_COLOR
            End If
            With myGrid(i)
                .ScrollBars = ScrollBars.None
                .Visible = True
                For col As Integer = 0 To .ColumnCount - 1
                    .Columns(col).Width = 40
                    For row As Integer = 0 To .RowCount - 1
                        .Item(col, row).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                        .Item(col, row).Style.Format = "F1"
                        .Item(col, row).Style.BackColor = myBack
                        .Item(col, row).Style.ForeColor = myFore
                        .Item(col, row).Style.Font = New Font("Arial", fontSize8, FontStyle.Regular)
                    Next row
                Next col
                ' The grid size comes from its cells. With 17 columns of width 40, the width is
                ' 40*17+4 = 684.
                .Height = (.Rows(0).Height + 1) * .RowCount + 4
                .Width = (.Columns(0).Width) * .ColumnCount + 4
            End With
        Next i

    End Sub
    Private Sub frm_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Layout is redone on resize only after setup, since moveForm needs every control to
        ' exist.
        If setupFlag = False Then moveForm()

    End Sub
    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        SaveFormPosition()
    End Sub
    Private Sub updateSelectedGrid(ByVal gridNumber As Byte)
        For i As Integer = 0 To UBound(myGrid) Step 1
            ' Clears the selection in every grid except the given one. A gridNumber of GRID_NONE
            ' matches no index, so both grids are cleared.
            If gridNumber <> i Then
                myGrid(i).ClearSelection()
            End If
        Next i
    End Sub
    Private Sub myGridGotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The Tag set in setupForm holds the grid index. It both selects which grid keeps its
        ' selection and becomes the target for Smooth.
        Dim tmp As Object = CType(sender, simpleGrid).Tag
        updateSelectedGrid(tmp)
        gridWithFocus = tmp
    End Sub

    Private Sub FindMaxMinSelectedRegion(ByVal tmpGrid As simpleGrid)

        Dim cellCount As Integer
        Dim rowTemp As Integer
        Dim colTemp As Integer
        ' The result is the smallest row/column rectangle that holds every selected cell, even if
        ' the selection has gaps. When nothing is selected, the previous bounds are left
        ' unchanged.
        cellCount = tmpGrid.GetCellCount(DataGridViewElementStates.Selected)

        If cellCount <> 0 Then
            ' init the max and min values
            selectedRowMax = tmpGrid.SelectedCells(0).RowIndex
            selectedRowMin = tmpGrid.SelectedCells(0).RowIndex
            selectedColMax = tmpGrid.SelectedCells(0).ColumnIndex
            selectedColMin = tmpGrid.SelectedCells(0).ColumnIndex

            If cellCount >= 2 Then
                For cnt As Integer = 1 To cellCount - 1 Step 1
                    rowTemp = tmpGrid.SelectedCells(cnt).RowIndex
                    colTemp = tmpGrid.SelectedCells(cnt).ColumnIndex
                    ' find max & min for both x & y axis for all grid points changed
                    If selectedRowMax < rowTemp Then
                        selectedRowMax = rowTemp
                    End If
                    If selectedRowMin > rowTemp Then
                        selectedRowMin = rowTemp
                    End If
                    If selectedColMax < colTemp Then
                        selectedColMax = colTemp
                    End If
                    If selectedColMin > colTemp Then
                        selectedColMin = colTemp
                    End If
                Next cnt
            End If
        End If
    End Sub
    Private Sub myGridBeginEdit(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs)
        Dim index As Object = CType(sender, simpleGrid).Tag
        ' The cell being edited turns white. myGridEndEdit puts back the colour for the current
        ' enable state.
        myGrid(index)(e.ColumnIndex, e.RowIndex).Style.BackColor = Color.White
        ' The selection bounds are captured at the start of the edit. myGridEndEdit later applies
        ' the typed value to every cell inside them.
        FindMaxMinSelectedRegion(myGrid(index))
    End Sub
    Private Sub myGridEndEdit(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)
        Dim newValue As Single
        Dim tmpIndex As Object = CType(sender, simpleGrid).Tag
        Dim tmpGrid As simpleGrid = myGrid(tmpIndex)
        ' The edited cell gets back the colour that setupEnable would give it, so editing leaves
        ' no trace in the appearance.
        If engineData.oilInjectionEnable = 0 Then
            tmpGrid(e.ColumnIndex, e.RowIndex).Style.BackColor = DISABLE_COLOR
            tmpGrid(e.ColumnIndex, e.RowIndex).Style.ForeColor = Color.Black
        Else
            Select Case tmpIndex
                Case GRID_RPM
                    tmpGrid(e.ColumnIndex, e.RowIndex).Style.BackColor = axisBackColor
                    tmpGrid(e.ColumnIndex, e.RowIndex).Style.ForeColor = axisForeColor
                Case Else
                    tmpGrid(e.ColumnIndex, e.RowIndex).Style.BackColor = gridBackColor
                    tmpGrid(e.ColumnIndex, e.RowIndex).Style.ForeColor = gridForeColor

            End Select
        End If
        ' If the typed text cannot be turned into a number, the stored array value is used
        ' instead. The target rectangle is also reduced to just this cell, so the bad entry
        ' reverts one cell and touches no others.
        Select Case tmpIndex
            Case Is = GRID_RPM
                Try
                    newValue = CType(tmpGrid(e.ColumnIndex, e.RowIndex).Value, Single)
                Catch ex As Exception
                    newValue = engineData.oilInjectionRpmArray(e.ColumnIndex)
                    selectedRowMin = e.RowIndex : selectedRowMax = e.RowIndex
                    selectedColMin = e.ColumnIndex : selectedColMax = e.ColumnIndex
                End Try
            Case Is = GRID_PULSE
                Try
                    newValue = CType(tmpGrid(e.ColumnIndex, e.RowIndex).Value, Single)
                Catch ex As Exception
                    newValue = engineData.oilInjectionPulseArray(e.ColumnIndex)
                    selectedRowMin = e.RowIndex : selectedRowMax = e.RowIndex
                    selectedColMin = e.ColumnIndex : selectedColMax = e.ColumnIndex
                End Try
            Case Else
                MsgBox("unknown")
        End Select
        tmpGrid = Nothing
        ' The same value is written to each cell of the selected rectangle. For the RPM axis, each
        ' write is checked against its neighbours, because checkForIncreasingFlag is True.
        For row As Integer = selectedRowMin To selectedRowMax
            For col As Integer = selectedColMin To selectedColMax
                adjustArray(newValue, col, row, tmpIndex, True)
            Next col
        Next row

        Debug.Print("writeOilInjection 2")
        writeOilInjection()

    End Sub
    Private Sub adjustArray(ByVal newValue As Single, ByVal col As Integer, ByVal row As Integer, ByVal index As Integer, Optional ByVal checkForIncreasingFlag As Boolean = False)
        'this assumes that the cell value has beeen changed
        Dim tmpUShort As UShort
        Dim sendValue As Boolean 'used to check if axis values are increasing
        ' Values are clamped to 0–30000 before being turned into UShort, which keeps the
        ' conversion in range. Pulse values are also capped at maxPulse.
        If newValue > 30000 Then
            newValue = 30000
        End If
        Select Case index
            Case Is = GRID_RPM
                If newValue < 0 Then
                    newValue = 0
                End If
                tmpUShort = CType(newValue, UShort)
                ' When the check is on, a new RPM value must be strictly between its neighbours in
                ' the stored array. Column 0 is checked only against column 1, and column 16 only
                ' against column 15. For example, with neighbours 2000 and 3000, 2500 is accepted
                ' but 3000 is rejected.
                If checkForIncreasingFlag = True Then
                    ' before this is sent, check to see if the x array is increasing
                    sendValue = False
                    Select Case col
                        Case 0
                            If tmpUShort < engineData.oilInjectionRpmArray(col + 1) Then
                                sendValue = True
                            End If
                        Case 16
                            If tmpUShort > engineData.oilInjectionRpmArray(col - 1) Then
                                sendValue = True
                            End If
                        Case Else
                            If (tmpUShort < engineData.oilInjectionRpmArray(col + 1)) And (tmpUShort > engineData.oilInjectionRpmArray(col - 1)) Then
                                sendValue = True
                            End If
                    End Select
                Else
                    sendValue = True
                End If
                If sendValue = True Then
                    engineData.oilInjectionRpmArray(col) = tmpUShort
                    myGrid(index)(col, row).Value = tmpUShort.ToString("F0")
                Else
                    ' A rejected RPM value reloads the whole table from engineData, so the grid
                    ' drops the rejected entry and any interpolated values shown so far.
                    frmMain.myMsgBox("RPM axis must be increasing", myMsgBoxType.Ok)
                    loadData()     ' load entire array to remove smoothing from interpolation
                End If

            Case Is = GRID_PULSE
                If newValue > maxPulse Then
                    newValue = maxPulse
                End If
                If newValue < 0 Then
                    newValue = 0
                End If
                tmpUShort = CType(newValue, UShort)
                ' Pulse values are stored without an ordering check. Only the range limits apply.
                engineData.oilInjectionPulseArray(col) = tmpUShort
                myGrid(index)(col, row).Value = tmpUShort.ToString("F0")

            Case Else
                MsgBox("unknown")
        End Select
    End Sub
    Private Sub SmoothCol(ByVal col As Integer, ByVal rowMin As Integer, ByVal rowMax As Integer, ByVal myGrid As simpleGrid)
        Dim cellCount As Integer

        Dim tmpSlope As Single

        Dim tmpMaxValue As Single
        Dim tmpMinValue As Single
        Dim tmpValue As Single

        ' This interpolates in a straight line down one column between the values already in rows
        ' rowMin and rowMax. If both rows are the same, nothing is done.
        cellCount = rowMax - rowMin

        If cellCount <> 0 Then
            tmpMaxValue = CType(myGrid(col, rowMax).Value, Single)
            tmpMinValue = CType(myGrid(col, rowMin).Value, Single)
            tmpSlope = (tmpMaxValue - tmpMinValue) / cellCount
            For row As Integer = rowMin To rowMax
                tmpValue = tmpMinValue + tmpSlope * (row - rowMin)
                ' This goes through adjustArray without the increasing-axis check, using the
                ' focused grid's index, so RPM values are stored even if they are out of order.
                adjustArray(tmpValue, col, row, gridWithFocus)
            Next row
        End If


    End Sub
    Private Sub SmoothRow(ByVal row As Integer, ByVal colMin As Integer, ByVal colMax As Integer, ByVal myGrid As simpleGrid)

        Dim myTotalCols As Integer
        Dim tmpSlope As Single

        Dim tmpMaxValue As Single
        Dim tmpMinValue As Single
        Dim tmpValue As Single

        ' This interpolates in a straight line along one row between its two end cells. For
        ' example, from 1000 at column 2 to 3000 at column 6: slope 500, giving 1000, 1500, 2000,
        ' 2500, 3000. The end cells are also rewritten, through adjustArray without the
        ' increasing-axis check.
        myTotalCols = colMax - colMin
        If myTotalCols <> 0 Then
            tmpMaxValue = CType(myGrid(colMax, row).Value, Single)
            tmpMinValue = CType(myGrid(colMin, row).Value, Single)
            tmpSlope = (tmpMaxValue - tmpMinValue) / myTotalCols
            For col As Integer = colMin To colMax
                tmpValue = tmpMinValue + tmpSlope * (col - colMin)
                adjustArray(tmpValue, col, row, gridWithFocus)
            Next col
        End If

    End Sub

    Public Sub Smooth()
        Dim smoothOnly As Boolean = True
        ' A grid must have had focus first, since gridWithFocus indexes myGrid.
        If gridWithFocus = GRID_NONE Then Exit Sub
        FindMaxMinSelectedRegion(myGrid(gridWithFocus))
        ' Only row 0 exists in the table grids, so smoothing runs across the selected columns of
        ' that row.
        SmoothRow(DATA_ROW_RPM, selectedColMin, selectedColMax, myGrid(gridWithFocus))

        If smoothOnly = True Then
            Debug.Print("writeOilInjection 3")
            ' After interpolation the table is sent to the ECU, then reloaded. The reload also
            ' clamps any pulse value that is now above maxPulse.
            writeOilInjection()
            loadData()

        End If

    End Sub
    Private Sub setupAutoFill()
        afFrame = New MyFrameBox
        afFrame.Text = "Auto Fill"
        Me.Controls.Add(afFrame)
        For i As Integer = 0 To UBound(afButton) Step 1
            afButton(i) = New Button
            afFrame.Controls.Add(afButton(i))
            With afButton(i)
                .Font = New Font("Arial", fontSize8, FontStyle.Regular)
                AddHandler .Click, AddressOf afbuttonClick
                .Tag = i
                .Width = 100
            End With
        Next i
        For i As Integer = 0 To 1
            afText(i) = New MyTextBox
            afFrame.Controls.Add(afText(i))
            afText(i).Font = New Font("Arial", fontSize8, FontStyle.Regular)
            afText(i).TextAlign = HorizontalAlignment.Center
            afText(i).myMaxValue = 30000
            afText(i).myMinValue = 0

            afLabel(i) = New Label
            afFrame.Controls.Add(afLabel(i))
            afLabel(i).AutoSize = True
            afLabel(i).Font = New Font("Arial", fontSize8, FontStyle.Regular)
            afText(i).myFormat = "F0"
        Next i
        ' Text box index 0 is the Max value and index 1 is the Min value. Their indices reuse the
        ' DATA_ROW constants. Only the RPM fill button is shown.
        afLabel(0).Text = "Max"
        afLabel(1).Text = "Min"
        afButton(DATA_ROW_RPM).Text = "RPM"
        afButton(DATA_ROW_PULSE).Visible = False
        afText(DATA_ROW_RPM).Width = 50
        afText(DATA_ROW_PULSE).Width = 50
        afText(DATA_ROW_RPM).Text = "8000"
        afText(DATA_ROW_PULSE).Text = "0"
        afLabel(DATA_ROW_RPM).Location = New Point(10, 20)
        afLabel(DATA_ROW_PULSE).Location = New Point(10, afLabel(DATA_ROW_RPM).Bottom + 10)
        afText(DATA_ROW_RPM).Location = New Point(50, 20 - LabelToTextBoxOffset)
        afText(DATA_ROW_PULSE).Location = New Point(50, afLabel(DATA_ROW_RPM).Bottom + 10 - LabelToTextBoxOffset)
        afButton(DATA_ROW_RPM).Location = New Point(10, afText(DATA_ROW_PULSE).Bottom + 10)
        afButton(DATA_ROW_PULSE).Location = New Point(afButton(DATA_ROW_RPM).Left, afButton(DATA_ROW_RPM).Bottom + 10)
    End Sub
    Private Sub afbuttonClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim newValue As Single
        Dim index As Integer = CType(sender, Button).Tag
        ' Min is read from the second text box and max from the first.
        Dim min As Single = Convert.ToSingle(afText(DATA_ROW_PULSE).SingleValue)
        Dim max As Single = Convert.ToSingle(afText(DATA_ROW_RPM).SingleValue)
        If min < max Then
            ' This spreads 17 evenly spaced RPM values from min to max across the axis. With the
            ' defaults 0 and 8000, the slope is 500, giving 0, 500, …, 8000. The increasing check
            ' is off, because each value is written before its neighbours are updated.
            Dim slope As Single = (max - min) / 16
            For i As Integer = 0 To 16 Step 1
                newValue = min + (i * slope)
                adjustArray(newValue, i, 0, GRID_RPM, False)  ' this should be 0 because row of freq array
            Next i
            Debug.Print("writeOilInjection 4")
            writeOilInjection()
        Else
            frmMain.myMsgBox("min must be less than max", myMsgBoxType.Ok)
        End If

    End Sub
    Private Sub myEnableCheckChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim tmpEnable As Byte
        ' During setup the checkbox only repaints and reconciles the outputs. A write happens only
        ' after setup and only when the checked state differs from engineData.
        If setupFlag = False Then
            If myEnable.Checked = True Then
                tmpEnable = 1
            Else
                tmpEnable = 0
            End If
            If tmpEnable <> engineData.oilInjectionEnable Then
                engineData.oilInjectionEnable = tmpEnable
                Debug.Print("writeOilInjection 5")
                writeOilInjection()
            End If
        End If
        setupEnable()
        ' With flag 0, if the stored channel is taken by another function, fixOutputChannel sets
        ' the channel to none rather than keeping it.
        fixOutputChannel(0)
        ' Other forms that show digital outputs are refreshed, since enabling or disabling oil
        ' injection can change which outputs are used.
        updateAllFormsWithDigitalOutputs()
    End Sub
    Private Sub pwTextLostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim myFlag As Boolean = False
        Dim tmpValue As Short
        If setupFlag = False Then
            ' The pulse width is rounded down to a multiple of 10, with a floor of 10. For
            ' example, 47 becomes 40 and 5 becomes 10. It is written only when it changed.
            tmpValue = Convert.ToInt16(pwText.SingleValue)
            tmpValue = CType((tmpValue \ 10S) * 10S, Short)
            If tmpValue < 10S Then
                tmpValue = 10S
            End If
            If engineData.oilInjectionPulseWidth <> tmpValue Then
                engineData.oilInjectionPulseWidth = tmpValue
                Debug.Print("writeOilInjection 5")
                writeOilInjection()
            End If
            ' Reloading always recomputes maxPulse and may clamp the pulse table to the new limit.
            ' With a width of 40, the limit is 60000/50 = 1200.
            loadData()
        End If

    End Sub
    Private Sub computeMaxPulse()
        Dim tmpSingle As Single
        ' The limit is 60000 divided by (pulse width + 10). For example, a width of 10 gives 3000.
        ' A result outside 1–29999 gives a limit of 0.
        tmpSingle = CType((60000 / (engineData.oilInjectionPulseWidth + 10)), Single)
        If tmpSingle > 0 And tmpSingle < 30000 Then
            maxPulse = CType(tmpSingle, UShort)
        Else
            maxPulse = 0
        End If
        infoLabel.Text = "Max Pulses per Minute for this Pulse Width " + maxPulse.ToString("F0")

    End Sub
    Private Sub menuInterp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuInterp.Click
        Smooth()
    End Sub
    Private Sub channelComboSelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim myFlag As Boolean
        Dim tmpByte As Byte = channelCombo.SelectedIndex
        If setupFlag = False Then
            If tmpByte <> engineData.oilInjectionChannel Then
                ' A new channel is accepted only if it is "none" or a digital output whose type is
                ' off. Otherwise the user is warned, and loadData puts the combo back to the
                ' stored channel. That raises this handler again with an unchanged value, which
                ' does nothing.
                If tmpByte = OIL_INJECTION_OUTPUT_NONE Then
                    myFlag = True
                ElseIf engineData.digitalOutputType(tmpByte) = DIGITAL_OUTPUT_TYPE_OFF Then
                    myFlag = True
                Else
                    frmMain.myMsgBox("This Output is Currently being used!", myMsgBoxType.Critical)
                    loadData()
                End If

            End If
            If myFlag = True Then
                engineData.oilInjectionChannel = tmpByte
                ' With flag 1, a conflict found here keeps the stored channel instead of clearing
                ' it. The digital output table is then sent along with the oil-injection settings.
                fixOutputChannel(1)
                Debug.Print("writeOilInjection 7")
                writeOilInjection()
                writeDigitalArrays()
                updateAllFormsWithDigitalOutputs()
            End If
        End If
    End Sub
    Private Sub fixOutputChannel(ByVal myFlag As Byte)
        Dim tmpByte As Byte
        Dim writeFlag As Boolean = False
        Debug.Print("fixOutputChannel")
        ' While enabled, the chosen output is claimed if it is off. Every other output marked for
        ' oil injection is then turned off, so at most one output carries it. While disabled,
        ' every output marked for oil injection is released.
        If engineData.oilInjectionEnable > 0 Then
            tmpByte = engineData.oilInjectionChannel
            If tmpByte <> OIL_INJECTION_OUTPUT_NONE Then
                If engineData.digitalOutputType(tmpByte) <> DIGITAL_OUTPUT_TYPE_OIL_INJECTION Then
                    If engineData.digitalOutputType(tmpByte) = DIGITAL_OUTPUT_TYPE_OFF Then
                        engineData.digitalOutputType(tmpByte) = DIGITAL_OUTPUT_TYPE_OIL_INJECTION
                        writeFlag = True
                    Else
                        ' The output is used by another function. It is not taken over. With flag
                        ' 0, the oil-injection channel is set to none and sent.
                        frmMain.myMsgBox("This Output is currently being used!", myMsgBoxType.Critical)
                        If myFlag = 0 Then
                            engineData.oilInjectionChannel = OIL_INJECTION_OUTPUT_NONE
                            Debug.Print("writeOilInjection 8")
                            writeOilInjection()
                        End If
                        loadData()
                    End If
                End If
            End If
            For i As Integer = 0 To UBound(engineData.digitalOutputType) Step 1
                If i <> tmpByte Then 'if oil injection is assigned to another output, remove it.
                    If engineData.digitalOutputType(i) = DIGITAL_OUTPUT_TYPE_OIL_INJECTION Then
                        engineData.digitalOutputType(i) = DIGITAL_OUTPUT_TYPE_OFF
                        writeFlag = True
                    End If
                End If
            Next i
        Else
            For i As Integer = 0 To UBound(engineData.digitalOutputType) Step 1
                If engineData.digitalOutputType(i) = DIGITAL_OUTPUT_TYPE_OIL_INJECTION Then
                    engineData.digitalOutputType(i) = DIGITAL_OUTPUT_TYPE_OFF
                    writeFlag = True
                End If
            Next i
        End If
        ' The digital output table is sent only if an output type was actually changed.
        If writeFlag = True Then writeDigitalArrays()
    End Sub
End Class
