''' <summary>
''' Displays and edits a per-cylinder ignition timing compensation table that lives in
''' frmGlobal.engineData. The table has a shared input axis of four breakpoints (RPM, TPS or MAP),
''' plus one four-cell row of advance angles for each of eight cylinders. SetupFrame builds the
''' controls and MoveGridFrame lays them out. SetupWindow then restores the saved window state and
''' calls loadData, which converts the stored ECU units into display text and applies enable
''' colours. Cell edits, the Enable box, the input-type combo and the Smooth menu all write back
''' into engineData and then call frmEthernet.WriteCylinderComp. The fields gridWithFocus and
''' selectedColMin/Max carry the active grid and the selected column range between the begin-edit,
''' end-edit and smooth handlers.
''' </summary>
Public Class frmCylinderIgnition
    ''' <summary>
    ''' Slot in frmGlobal.saveWindow that holds this form's position, state and open flag; the
    ''' constructor sets it to 11, the same value the Activated handler writes to windowWithFocus.
    ''' </summary>
    Private windowNumber As Integer
    ''' <summary>
    ''' Stays True until SetupWindow runs, so the Enable box, the combo and the resize handlers take
    ''' no action while the controls are being built.
    ''' </summary>
    Private setupFlag As Boolean = True
    Private inputLabel As Label
    Private inputCombo As MyComboBox
    Private inputGrid As simpleGrid
    ''' <summary>
    ''' Bounds of 7 give eight elements (0 to 7), one label and one grid per cylinder; compGrid(i)
    ''' shows cylinder i + 1.
    ''' </summary>
    Private compLabel(7) As Label
    Private compGrid(7) As simpleGrid
    ''' <summary>
    ''' Holds NO_GRID, INPUT_GRID, or INJ_1_GRID + the cylinder index; for example, compGrid(3)
    ''' gives 2 + 3 = 5, which is INJ_4_GRID.
    ''' </summary>
    Private gridWithFocus As Byte

    Private compEnable As CheckBox

    Private Const NO_GRID As Integer = 0
    Private Const INPUT_GRID As Integer = 1
    Private Const INJ_1_GRID As Integer = 2
    Private Const INJ_2_GRID As Integer = 3
    Private Const INJ_3_GRID As Integer = 4
    Private Const INJ_4_GRID As Integer = 5
    Private Const INJ_5_GRID As Integer = 6
    Private Const INJ_6_GRID As Integer = 7
    Private Const INJ_7_GRID As Integer = 8
    Private Const INJ_8_GRID As Integer = 9

    ''' <summary>
    ''' Inclusive column range of the current cell selection; it is set at begin-edit or smooth time
    ''' and read by the end-edit and smooth loops.
    ''' </summary>
    Private selectedColMax As Integer
    Private selectedColMin As Integer

    ''' <summary>
    ''' Set to True between MouseDown and MouseUp on a cylinder grid; while it is True, both
    ''' begin-edit handlers return before whitening the cell or recomputing the selected range.
    ''' </summary>
    Private delayBeginEditFlag As Boolean

    Private myLabel As Label

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Text = "Cylinder Compensation - Ignition"
        windowNumber = 11

        SetupFrame()

        ' No grid counts as active until one receives focus, so smooth() reports "No grid" until
        ' then.
        gridWithFocus = NO_GRID

        delayBeginEditFlag = False

    End Sub
    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        frmGlobal.windowWithFocus = 11
    End Sub

    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        frmGlobal.windowWithFocus = 0
    End Sub
    ''' <summary>
    ''' A user close marks the window as not open for the saved layout; closes for any other reason
    ''' keep the open flag, so the window can reappear later.
    ''' </summary>
    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If e.CloseReason = CloseReason.UserClosing Then
            frmGlobal.saveWindow(windowNumber).open = False
        End If
        frmGlobal.saveWindow(windowNumber).windowState = Me.WindowState()

        ' When the override flag is set, the close is cancelled and the form is only hidden, so
        ' this instance and its controls stay alive for a later SetupWindow.
        If frmGlobal.overrideDisposeFlag = True Then
            e.Cancel = True
            Me.Visible = False
        End If

    End Sub
    ''' <summary>
    ''' Shows the form from its saved layout and fills it with data; call this only after the
    ''' constructor has built the controls through SetupFrame.
    ''' </summary>
    Public Sub SetupWindow()
        Dim i As Integer

        frmGlobal.saveWindow(windowNumber).open = True

        ' The saved position is applied only in Normal state, before the saved WindowState, so it
        ' becomes the restore bounds. The size is fixed (FixedSingle border).
        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = frmGlobal.saveWindow(windowNumber).top
            Me.Left = frmGlobal.saveWindow(windowNumber).left

            Me.ClientSize = New Point(415, 400)

        End If

        Me.WindowState = frmGlobal.saveWindow(windowNumber).windowState

        ' Cleared before loadData, so the combo and checkbox change events fired while loading run
        ' their handlers. Those handlers compare against engineData and find the values already
        ' equal, so nothing is written back.
        setupFlag = False

        loadData()

        Me.Visible = True

        ' Newly shown DataGridViews start with a selected cell; clearing every grid leaves no
        ' highlighted cell until the user clicks.
        inputGrid.ClearSelection()
        For i = 0 To UBound(compGrid)
            compGrid(i).ClearSelection()
        Next

        MoveGridFrame()

    End Sub
    ''' <summary>
    ''' Sets the Enable box and colours each grid from the enable flag, the coil/injector count and
    ''' the ignition type; grids that are disabled get DISABLE_COLOR and refuse input.
    ''' </summary>
    Public Sub setupEnables()
        Dim cellColor As Color
        Dim i, j As Integer

        If frmGlobal.engineData.cylinderCompIgnitionEnable > 0 Then
            compEnable.Checked = True
        Else
            compEnable.Checked = False
        End If

        ' Refreshes numberOfCoilsAndInjectors before it is compared with the grid index below;
        ' with 4 cylinders, grids 0 to 3 are active and grids 4 to 7 are disabled.
        frmGlobal.computeNumberOfCoilsAndInjectors()

        For i = 0 To UBound(compGrid)
            If frmGlobal.engineData.cylinderCompIgnitionEnable = 0 Then
                cellColor = frmGlobal.DISABLE_COLOR
                compGrid(i).Enabled = False
            ElseIf (i < frmGlobal.numberOfCoilsAndInjectors) Then
                cellColor = Color.Aquamarine
                ' A distributor with no sync sensor cannot address cylinders one by one, so in
                ' that case only cylinder 1's grid stays editable, whatever the cylinder count.
                If frmGlobal.engineData.ignitionType = frmGlobal.IGNITION_SYSTEM_TYPE_DISTRIBUTOR And frmGlobal.engineData.syncSensorType = frmGlobal.SYNC_SENSOR_NOT_USED Then
                    If i = 0 Then
                        compGrid(i).Enabled = True
                    Else
                        cellColor = frmGlobal.DISABLE_COLOR
                        compGrid(i).Enabled = False
                    End If
                Else
                    compGrid(i).Enabled = True
                End If
            Else
                cellColor = frmGlobal.DISABLE_COLOR
                compGrid(i).Enabled = False
            End If
            ' Colours only row 0, because each cylinder grid has a single row.
            For j = 0 To compGrid(i).ColumnCount - 1
                compGrid(i)(j, 0).Style.BackColor = cellColor
            Next
        Next

        ' The input axis grid does not depend on the cylinder count; it is coloured only by the
        ' global enable flag.
        If frmGlobal.engineData.cylinderCompIgnitionEnable = 0 Then
            cellColor = frmGlobal.DISABLE_COLOR
        Else
            cellColor = Color.SkyBlue
        End If

        For i = 0 To inputGrid.ColumnCount - 1
            inputGrid(i, 0).Style.BackColor = cellColor
        Next

    End Sub


    ''' <summary>
    ''' Copies engineData into the controls. The combo index, the axis grid text in units that
    ''' depend on the type, and every cylinder's angles are filled, and setupEnables is called last,
    ''' so it is safe to call again after any change to engineData.
    ''' </summary>
    Public Sub loadData()
        Dim i, j As Integer
        Dim temp As Single
        Dim timingMapType As Byte

        ' Replaces the items added in SetupFrame with a fixed order: RPM, TPS, then MAP. The
        ' stored type is used directly as SelectedIndex, so it must match this order.
        inputCombo.Items.Clear()
        inputCombo.Items.Add("RPM")
        inputCombo.Items.Add("TPS (%)")
        If frmGlobal.engineData.systemPressureType = 0 Then
            inputCombo.Items.Add("MAP (psi)")
        Else    'metric
            inputCombo.Items.Add("MAP (kPa)")
        End If

        ' Setting SelectedIndex fires inputComboSelectedIndexChanged; because the value equals the
        ' stored type, the handler only clears selections.
        inputCombo.SelectedIndex = frmGlobal.engineData.cylinderCompIgnitionType

        ' Each type formats differently: MAP is converted to psi or kPa with one decimal, RPM is
        ' shown as a whole number, and TPS is converted to percent with one decimal.
        For i = 0 To UBound(frmGlobal.engineData.cylinderCompIgnitionInputArray)
            timingMapType = frmGlobal.engineData.cylinderCompIgnitionType
            If timingMapType = frmGlobal.CYLINDER_COMP_IGNITION_TYPE_MAP Then
                inputGrid(i, 0).Value = (frmGlobal.EcuUnitsToPressure(frmGlobal.engineData.cylinderCompIgnitionInputArray(i))).ToString("F1")
            ElseIf timingMapType = frmGlobal.CYLINDER_COMP_IGNITION_TYPE_RPM Then
                inputGrid(i, 0).Value = (frmGlobal.engineData.cylinderCompIgnitionInputArray(i)).ToString("F0")
            ElseIf timingMapType = frmGlobal.CYLINDER_COMP_IGNITION_TYPE_TPS Then
                inputGrid(i, 0).Value = (frmGlobal.EcuUnitsToPercent(frmGlobal.engineData.cylinderCompIgnitionInputArray(i))).ToString("F1")
            Else
                MsgBox("bad data")
            End If
        Next

        ' The first dimension of the value array is the column (axis breakpoint) and the second is
        ' the cylinder, so element (i, j) goes to column i of compGrid(j).
        For i = 0 To UBound(frmGlobal.engineData.cylinderCompIgnitionValueArray, 1)
            For j = 0 To UBound(frmGlobal.engineData.cylinderCompIgnitionValueArray, 2)
                compGrid(j)(i, 0).Value = (frmGlobal.EcuUnitsToAngle(frmGlobal.engineData.cylinderCompIgnitionValueArray(i, j))).ToString("F1")
            Next
        Next

        setupEnables()
    End Sub


    ''' <summary>
    ''' Saves the bounds only in Normal state, so the saved top/left are never the coordinates of a
    ''' minimised or maximised window.
    ''' </summary>
    Public Sub SaveFormPosition()
        If Me.WindowState = FormWindowState.Normal Then
            frmGlobal.saveWindow(windowNumber).top = Me.Top
            frmGlobal.saveWindow(windowNumber).left = Me.Left
            frmGlobal.saveWindow(windowNumber).width = Me.Width
            frmGlobal.saveWindow(windowNumber).height = Me.Height
        End If
    End Sub
    Protected Overrides Function ProcessDialogChar(ByVal charCode As Char) As Boolean
        Return MyBase.ProcessDialogChar(charCode)
    End Function
    Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
        MyBase.OnKeyPress(e)
    End Sub

    ''' <summary>
    ''' Resize events can occur while the form is being created and shown; re-laying out waits until
    ''' SetupWindow has cleared setupFlag.
    ''' </summary>
    Private Sub frm_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        If setupFlag = False Then
            MoveGridFrame()
        End If
    End Sub

    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        SaveFormPosition()
        Me.Refresh()
        Debug.Print(Me.ClientSize.ToString)
    End Sub
    ''' <summary>
    ''' Places every control relative to the one above it, so the order of steps matters. The
    ''' checkbox and combo go first, then the axis grid under the combo, then each cylinder grid
    ''' under the previous one, and the note label last.
    ''' </summary>
    Private Sub MoveGridFrame()
        Dim i, j As Integer
        Dim cellWidth As Single


        compEnable.Location = New Point(10, 20)

        With inputCombo
            .Width = 100
            .Location = New Point(100, 20)
        End With

        With inputGrid
            .Location = New Point(100, inputCombo.Bottom + 10)
            ' The grid is 120 pixels narrower than the client area; at the fixed width of 415 this
            ' makes it 295 pixels wide.
            .Width = Me.ClientSize.Width - 120
            .Height = .Rows(0).Height
            'center each columns text
            cellWidth = (.Width - 4) / .ColumnCount
            For i = 0 To .ColumnCount - 1
                .Columns(i).Width = CInt(cellWidth)
                For j = 0 To .RowCount - 1
                    .Item(i, j).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                Next
            Next
        End With

        ' LabelToTextBoxOffset lines up the label's text with the grid's cell text instead of the
        ' grid's top edge.
        inputLabel.Location = New Point(10, inputGrid.Top + frmGlobal.LabelToTextBoxOffset)

        For i = 0 To UBound(compGrid)
            With compGrid(i)
                .Width = inputGrid.Width
                .Height = inputGrid.Height

                'center each columns text
                cellWidth = (.Width - 4) / .ColumnCount
                For j = 0 To .ColumnCount - 1
                    .Columns(j).Width = CInt(cellWidth)
                    For k = 0 To .RowCount - 1
                        .Item(j, k).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    Next
                Next
            End With
        Next

        ' Only cylinder 1 is placed from the axis grid, with a 20 pixel gap; the loop below stacks
        ' the others 10 pixels apart.
        With compGrid(0)
            .Location = New Point(inputGrid.Left, inputGrid.Bottom + 20)
        End With

        compLabel(0).Location = New Point(10, inputGrid.Bottom + 20)

        For i = 1 To UBound(compGrid)
            compGrid(i).Location = New Point(compGrid(i - 1).Left, compGrid(i - 1).Bottom + 10)
            compLabel(i).Location = New Point(10, compGrid(i - 1).Bottom + 10 + frmGlobal.LabelToTextBoxOffset)
        Next

        ' The note label sits 15 pixels below the last cylinder grid, so it moves if the grid
        ' count changes.
        myLabel.Location = New Point(compGrid(7).Left, compGrid(7).Bottom + 15)

    End Sub
    ''' <summary>
    ''' Creates all of the form's controls, sets their fonts and sizes, and connects their event
    ''' handlers once. This runs only from the constructor, so each handler is attached a single
    ''' time.
    ''' </summary>
    Private Sub SetupFrame()
        Dim i, j As Integer

        inputLabel = New Label
        Me.Controls.Add(inputLabel)
        With inputLabel
            .Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
            .Text = "Input Parameter"
            .AutoSize = True
        End With


        compEnable = New CheckBox
        Me.Controls.Add(compEnable)
        With compEnable
            .AutoSize = True
            .Text = "Enable"
            .Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
            AddHandler .CheckedChanged, AddressOf compEnableCheckChanged
        End With


        inputCombo = New MyComboBox
        Me.Controls.Add(inputCombo)
        With inputCombo
            .Width = 150
            .Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
            .MyFormatFlag = TextFormatFlags.HorizontalCenter
            ' These items are temporary; loadData clears the list and adds RPM, TPS and the
            ' pressure label with its units.
            For i = 0 To UBound(frmGlobal.cylinderCompIgnitionTypeArray)
                .Items.Add(frmGlobal.cylinderCompIgnitionTypeArray(i).ToString)
            Next
            AddHandler .SelectedIndexChanged, AddressOf inputComboSelectedIndexChanged
        End With

        inputGrid = New simpleGrid
        Me.Controls.Add(inputGrid)
        With inputGrid
            .Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
            .RowCount = 1
            .ColumnCount = 4
            .RowHeadersVisible = False
            .ColumnHeadersVisible = False
            .Visible = True
            .ScrollBars = ScrollBars.None
            .ClearSelection()
            AddHandler .GotFocus, AddressOf inputGridGotFocus
            AddHandler .CellBeginEdit, AddressOf inputGridBeginEdit
            AddHandler .CellEndEdit, AddressOf inputGridEndEdit
            .TabIndex = 5
        End With


        For i = 0 To UBound(compLabel)
            compLabel(i) = New Label
            Me.Controls.Add(compLabel(i))
            With compLabel(i)
                .Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
                .Text = "Cylinder #" & i + 1
                .AutoSize = True
                .TabIndex = 10 + i
            End With
        Next

        ' Each cylinder grid has one row and four columns, one cell per axis breakpoint of the
        ' input grid.
        For k = 0 To UBound(compGrid)
            compGrid(k) = New simpleGrid
            Me.Controls.Add(compGrid(k))
            With compGrid(k)
                .Font = New Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
                .RowCount = 1
                .ColumnCount = 4
                .RowHeadersVisible = False
                .ColumnHeadersVisible = False
                .Visible = True
                .ScrollBars = ScrollBars.None
                .ClearSelection()
                ' The Tag stores the cylinder index, so the shared handlers below can tell which
                ' grid raised an event and which column of the value array to change.
                .Tag = k
                ' Editing starts only on a keystroke or F2, not on a single click, so a mouse drag
                ' can select a range first.
                .EditMode = DataGridViewEditMode.EditOnKeystrokeOrF2
                AddHandler .GotFocus, AddressOf compGridGotFocus
                AddHandler .LostFocus, AddressOf compGridlostFocus
                AddHandler .CellBeginEdit, AddressOf compGridBeginEdit
                AddHandler .CellEndEdit, AddressOf compGridEndEdit
                AddHandler .MouseDown, AddressOf compGridMouseDown
                AddHandler .MouseUp, AddressOf compGridMouseUp
            End With
        Next

        myLabel = New Label
        Me.Controls.Add(myLabel)
        With myLabel
            .Text = "Positive Degrees Advance Timing"
            .AutoSize = True
        End With

        ' Gives the controls valid positions before the first resize event; later layouts come
        ' from frm_Resize and SetupWindow.
        MoveGridFrame()
    End Sub

    ''' <summary>
    ''' Removes the selection highlight from every grid except the one gridWithFocus names, so only
    ''' one grid shows a selection at a time.
    ''' </summary>
    Private Sub clearGrids()
        Dim i As Integer

        If gridWithFocus <> INPUT_GRID Then
            inputGrid.ClearSelection()
        End If

        For i = 0 To UBound(compGrid)
            If gridWithFocus <> INJ_1_GRID + i Then
                compGrid(i).ClearSelection()
            End If
        Next
    End Sub

    Private Sub compGridMouseUp(ByVal sender As System.Object, ByVal e As System.EventArgs)
        delayBeginEditFlag = False
    End Sub
    Private Sub compGridMouseDown(ByVal sender As System.Object, ByVal e As System.EventArgs)
        delayBeginEditFlag = True
    End Sub

    Private Sub inputGridGotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        gridWithFocus = INPUT_GRID
        clearGrids()
    End Sub
    ''' <summary>
    ''' Clears the selection of the grid that lost focus but leaves gridWithFocus unchanged, so
    ''' smooth() still acts on the grid that last had focus.
    ''' </summary>
    Private Sub compGridlostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim grid As Integer

        grid = CType(sender, simpleGrid).Tag
        compGrid(grid).ClearSelection()
    End Sub
    Private Sub compGridGotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim grid As Integer

        grid = CType(sender, simpleGrid).Tag
        gridWithFocus = INJ_1_GRID + grid
    End Sub
    ''' <summary>
    ''' Writes the enable flag as 1 or 0 and sends the table to the ECU only when the value really
    ''' changed; during setup, or when the value is unchanged, it returns without writing.
    ''' </summary>
    Private Sub compEnableCheckChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim enableFlag As Byte

        If setupFlag Then
            Exit Sub
        End If

        If compEnable.Checked = True Then
            enableFlag = 1
        Else
            enableFlag = 0
        End If

        ' This guard stops setupEnables, which sets Checked from engineData, from causing another
        ' write through this handler.
        If frmGlobal.engineData.cylinderCompIgnitionEnable = enableFlag Then
            Exit Sub
        End If

        frmGlobal.engineData.cylinderCompIgnitionEnable = enableFlag

        frmEthernet.WriteCylinderComp()
        setupEnables()
        ' The setup window shows related ignition enables, so it is refreshed only while visible.
        If frmSetup.Visible() = True Then
            frmSetup.setupIgnitionEnables()
        End If

    End Sub
    ''' <summary>
    ''' Changing the input type resets the axis breakpoints to that type's defaults, reloads the
    ''' display and sends the table; the cylinder angle values are left as they are.
    ''' </summary>
    Private Sub inputComboSelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Not setupFlag Then
            If frmGlobal.engineData.cylinderCompIgnitionType <> inputCombo.SelectedIndex Then
                frmGlobal.engineData.cylinderCompIgnitionType = inputCombo.SelectedIndex
                Call setupChannelDefaults()
                frmEthernet.WriteCylinderComp()
            End If
        End If

        ' After any selection change, including those made during setup, no grid is active and
        ' every selection is cleared.
        gridWithFocus = NO_GRID
        clearGrids()

    End Sub
    ''' <summary>
    ''' Writes four increasing default breakpoints for the current type and then reloads the form.
    ''' MAP uses 6/8/12/14 psi or 70/80/90/100 kPa depending on the pressure unit setting, RPM uses
    ''' 0 to 3000, and TPS uses 0/25/50/100 %.
    ''' </summary>
    Private Sub setupChannelDefaults()
        Dim mapType As Byte

        mapType = frmGlobal.engineData.cylinderCompIgnitionType
        If mapType = frmGlobal.CYLINDER_COMP_IGNITION_TYPE_MAP Then
            If frmGlobal.engineData.systemPressureType = 0 Then
                frmGlobal.engineData.cylinderCompIgnitionInputArray(0) = frmGlobal.PressureToEcuUnits(6.0)
                frmGlobal.engineData.cylinderCompIgnitionInputArray(1) = frmGlobal.PressureToEcuUnits(8.0)
                frmGlobal.engineData.cylinderCompIgnitionInputArray(2) = frmGlobal.PressureToEcuUnits(12.0)
                frmGlobal.engineData.cylinderCompIgnitionInputArray(3) = frmGlobal.PressureToEcuUnits(14.0)
            Else
                frmGlobal.engineData.cylinderCompIgnitionInputArray(0) = frmGlobal.PressureToEcuUnits(70.0)
                frmGlobal.engineData.cylinderCompIgnitionInputArray(1) = frmGlobal.PressureToEcuUnits(80.0)
                frmGlobal.engineData.cylinderCompIgnitionInputArray(2) = frmGlobal.PressureToEcuUnits(90.0)
                frmGlobal.engineData.cylinderCompIgnitionInputArray(3) = frmGlobal.PressureToEcuUnits(100.0)
            End If
        ElseIf mapType = frmGlobal.CYLINDER_COMP_IGNITION_TYPE_RPM Then
            frmGlobal.engineData.cylinderCompIgnitionInputArray(0) = 0
            frmGlobal.engineData.cylinderCompIgnitionInputArray(1) = 1000
            frmGlobal.engineData.cylinderCompIgnitionInputArray(2) = 2000
            frmGlobal.engineData.cylinderCompIgnitionInputArray(3) = 3000

        ElseIf mapType = frmGlobal.CYLINDER_COMP_IGNITION_TYPE_TPS Then
            frmGlobal.engineData.cylinderCompIgnitionInputArray(0) = frmGlobal.PercentToEcuUnits(0.0)
            frmGlobal.engineData.cylinderCompIgnitionInputArray(1) = frmGlobal.PercentToEcuUnits(25.0)
            frmGlobal.engineData.cylinderCompIgnitionInputArray(2) = frmGlobal.PercentToEcuUnits(50.0)
            frmGlobal.engineData.cylinderCompIgnitionInputArray(3) = frmGlobal.PercentToEcuUnits(100.0)
        Else
            MsgBox("Not Defined")
        End If
        loadData()
    End Sub

    ''' <summary>
    ''' Formats one raw axis value the same way loadData does for the current type; for an unknown
    ''' type it falls back to the raw number.
    ''' </summary>
    Private Function decodeEcuDataType(ByVal data As Int16) As String
        Dim dataString As String = ""
        Dim mapType As Byte

        mapType = frmGlobal.engineData.cylinderCompIgnitionType
        If mapType = frmGlobal.CYLINDER_COMP_IGNITION_TYPE_MAP Then
            dataString = frmGlobal.EcuUnitsToPressure(data).ToString("F1")
        ElseIf mapType = frmGlobal.CYLINDER_COMP_IGNITION_TYPE_RPM Then
            dataString = data.ToString("F0")
        ElseIf mapType = frmGlobal.CYLINDER_COMP_IGNITION_TYPE_TPS Then
            dataString = frmGlobal.EcuUnitsToPercent(data).ToString("F1")
        Else
            Debug.Print("Invalid Type")
            dataString = data.ToString("F0")
        End If
        Return (dataString)
    End Function
    ''' <summary>
    ''' Scans the axis grid's selected cells for their lowest and highest column index; for selected
    ''' columns 2, 0 and 3 the range is 0 to 3. With no selection, the previous range is kept.
    ''' </summary>
    Private Sub FindMaxMinSelectedRegionInput()
        Dim i, num, column As Integer

        num = inputGrid.GetCellCount(DataGridViewElementStates.Selected)

        If num <> 0 Then
            selectedColMax = inputGrid.SelectedCells(0).ColumnIndex
            selectedColMin = inputGrid.SelectedCells(0).ColumnIndex


            ' The range covers every column between the extremes, so selecting columns 0 and 3
            ' also includes columns 1 and 2.
            If num >= 2 Then
                For i = 1 To (num - 1)
                    column = inputGrid.SelectedCells(i).ColumnIndex
                    If selectedColMax < column Then
                        selectedColMax = column
                    End If

                    If selectedColMin > column Then
                        selectedColMin = column
                    End If
                Next
            End If
        End If
    End Sub

    Private Sub inputGridBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs)
        ' While the mouse button is down on a cylinder grid, this handler skips the colour change
        ' and the range calculation.
        If delayBeginEditFlag = True Then
            Exit Sub
        End If

        inputGrid(e.ColumnIndex, e.RowIndex).Style.BackColor = Color.White
        FindMaxMinSelectedRegionInput()
    End Sub

    ''' <summary>
    ''' Applies the typed value to every column in the selected range and redisplays each column
    ''' from the stored array, so a rejected or clamped entry shows the value actually kept.
    ''' </summary>
    Private Sub inputGridEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)
        Dim value As Single
        Dim i As Integer

        If frmGlobal.engineData.cylinderCompIgnitionEnable = 0 Then
            inputGrid(e.ColumnIndex, 0).Style.BackColor = frmGlobal.DISABLE_COLOR
        Else
            inputGrid(e.ColumnIndex, 0).Style.BackColor = Color.SkyBlue
        End If

        ' Text that cannot be parsed falls back to the column's stored value, so a bad entry
        ' writes back what was already there.
        Try
            value = CSng(inputGrid(e.ColumnIndex, 0).Value)
        Catch
            value = decodeEcuDataType(frmGlobal.engineData.cylinderCompIgnitionInputArray(e.ColumnIndex))
        End Try

        ' Each column is checked against its neighbours separately, so applying one value to
        ' several columns normally passes only for the first one and raises the increasing-axis
        ' message for the rest.
        For i = selectedColMin To selectedColMax
            adjustInputArray(value, i, True)
            inputGrid(i, 0).Value = (decodeEcuDataType(frmGlobal.engineData.cylinderCompIgnitionInputArray(i)))
        Next
        ' The whole table is sent even if every column was rejected.
        frmEthernet.WriteCylinderComp()
    End Sub
    ''' <summary>
    ''' Converts one display value into ECU units for the current type and stores it at the given
    ''' index; with checkForIncreasingFlag set, it stores the value only if it keeps the axis
    ''' strictly increasing.
    ''' </summary>
    Private Sub adjustInputArray(ByVal value As Single, ByVal index As Integer, ByVal checkForIncreasingFlag As Boolean)
        Dim data As Int16
        Dim mapType As Byte
        Dim flag As Boolean
        Dim endIndex As Integer
        Dim test As Boolean = True

        endIndex = UBound(frmGlobal.engineData.cylinderCompIgnitionInputArray)

        'remap as encoded data
        mapType = frmGlobal.engineData.cylinderCompIgnitionType
        If mapType = frmGlobal.CYLINDER_COMP_IGNITION_TYPE_MAP Then
            data = frmGlobal.PressureToEcuUnits(value)
        ElseIf mapType = frmGlobal.CYLINDER_COMP_IGNITION_TYPE_RPM Then
            ' RPM is clamped to 0 to 30000 and stored as-is; for example, 35000 is stored as
            ' 30000.
            If value > 30000 Then
                value = 30000
            End If
            If value < 0 Then
                value = 0
            End If
            data = value
        ElseIf mapType = frmGlobal.CYLINDER_COMP_IGNITION_TYPE_TPS Then
            If value < 0 Then
                value = 0
            End If
            If value > 100 Then
                value = 100
            End If
            data = frmGlobal.PercentToEcuUnits(value)
        Else
            Debug.Print("AdjustInputType: Undefined Case ")
            test = False
        End If

        If test = True Then
            ' For axis {0, 1000, 2000, 3000} and index 1, a value of 1500 lies between 0 and 2000
            ' and is stored, while 2500 is not below 2000 and gives the warning. The end indexes
            ' are checked against their single neighbour.
            If checkForIncreasingFlag Then
                flag = False
                If index = 0 Then
                    If data < frmGlobal.engineData.cylinderCompIgnitionInputArray(index + 1) Then
                        flag = True
                    End If
                ElseIf index = endIndex Then
                    If data > frmGlobal.engineData.cylinderCompIgnitionInputArray(index - 1) Then
                        flag = True
                    End If
                Else
                    If data > frmGlobal.engineData.cylinderCompIgnitionInputArray(index - 1) And data < frmGlobal.engineData.cylinderCompIgnitionInputArray((index) + 1) Then
                        flag = True
                    End If
                End If
            Else
                flag = True
            End If

            ' A rejected value leaves the array unchanged, and the caller redisplays the old
            ' value.
            If flag Then
                frmGlobal.engineData.cylinderCompIgnitionInputArray(index) = data
            Else
                frmMain.myMsgBox("Input parameter axis must be increasing!", myMsgBoxType.Ok)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Remembers the selected column range of this cylinder grid and whitens the cell being edited;
    ''' while the mouse button is down on a cylinder grid, it does nothing.
    ''' </summary>
    Private Sub compGridBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs)
        Dim index As String

        index = CType(sender, simpleGrid).Tag

        If delayBeginEditFlag = True Then
            Exit Sub
        End If


        compGrid(index)(e.ColumnIndex, e.RowIndex).Style.BackColor = Color.White

        FindMaxMinSelectedRegionValue(index)

    End Sub
    ''' <summary>
    ''' Clamps an angle to -20 to +20 degrees, stores it in ECU units and redisplays it from the
    ''' stored value; for example, 25 becomes 20.0.
    ''' </summary>
    Private Sub adjustCompArray(ByVal value As Single, ByVal col As Integer, ByVal index As Integer)
        Dim data As Int16

        If value < -20 Then
            value = -20
        End If

        If value > 20 Then
            value = 20
        End If

        data = frmGlobal.AngleToEcuUnits(value)

        ' The value array is indexed by (column, cylinder), the same order loadData reads it.
        frmGlobal.engineData.cylinderCompIgnitionValueArray(col, index) = data
        compGrid(index)(col, 0).Value = decodeEcuDataComp(frmGlobal.engineData.cylinderCompIgnitionValueArray(col, index))
    End Sub

    ''' <summary>
    ''' Formats a raw angle value with one decimal, the same format loadData uses.
    ''' </summary>
    Private Function decodeEcuDataComp(ByVal data As Int16) As String
        Dim dataString As String

        dataString = (frmGlobal.EcuUnitsToAngle(data)).ToString("F1")

        Return (dataString)

    End Function

    ''' <summary>
    ''' Applies the typed angle to every column in the selected range of this cylinder's grid, then
    ''' sends the table; angles have no ordering rule, so each column accepts the value.
    ''' </summary>
    Private Sub compGridEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)
        Dim value As Single
        Dim i As Integer
        Dim index As String

        index = CType(sender, simpleGrid).Tag

        ' Resets the cell from the white editing colour; the edit can only occur on an enabled
        ' grid, whose colour is Aquamarine.
        compGrid(index)(e.ColumnIndex, 0).Style.BackColor = Color.Aquamarine

        ' Text that cannot be parsed falls back to the cell's stored angle, so the entry has no
        ' effect.
        Try
            value = CSng(compGrid(index)(e.ColumnIndex, 0).Value)
        Catch
            value = decodeEcuDataComp(frmGlobal.engineData.cylinderCompIgnitionValueArray(e.ColumnIndex, index))
        End Try

        For i = selectedColMin To selectedColMax
            adjustCompArray(value, i, index)
        Next

        frmEthernet.WriteCylinderComp()
    End Sub
    ''' <summary>
    ''' Same range scan as for the input grid, but applied to the given cylinder's grid.
    ''' </summary>
    Private Sub FindMaxMinSelectedRegionValue(ByVal index As Byte)
        Dim i, num, column As Integer

        num = compGrid(index).GetCellCount(DataGridViewElementStates.Selected)

        If num <> 0 Then
            selectedColMax = compGrid(index).SelectedCells(0).ColumnIndex
            selectedColMin = compGrid(index).SelectedCells(0).ColumnIndex


            If num >= 2 Then
                For i = 1 To (num - 1)
                    column = compGrid(index).SelectedCells(i).ColumnIndex

                    If selectedColMax < column Then
                        selectedColMax = column
                    End If

                    If selectedColMin > column Then
                        selectedColMin = column
                    End If
                Next
            End If
        End If
    End Sub
    Private Sub menuSmooth_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuSmooth.Click
        smooth()
    End Sub
    ''' <summary>
    ''' Smooths the selected columns of whichever grid last had focus. It finds the range again from
    ''' the current selection, since there may have been no begin-edit, and sends the table after
    ''' either grid kind is changed.
    ''' </summary>
    Private Sub smooth()
        Dim index As Integer

        Select Case gridWithFocus
            Case NO_GRID
                MsgBox("No grid")
            Case INPUT_GRID
                FindMaxMinSelectedRegionInput()
                SmoothInput(selectedColMin, selectedColMax)
                frmEthernet.WriteCylinderComp()
                Return
            Case INJ_1_GRID, INJ_2_GRID, INJ_3_GRID, INJ_4_GRID, INJ_5_GRID, _
                 INJ_6_GRID, INJ_7_GRID, INJ_8_GRID
                ' Converts the focus code back to a cylinder index; for example, INJ_4_GRID (5) -
                ' INJ_1_GRID (2) = 3.
                index = gridWithFocus - INJ_1_GRID
                FindMaxMinSelectedRegionValue(index)
                SmoothValue(selectedColMin, selectedColMax, index)
                frmEthernet.WriteCylinderComp()
                Return
            Case Else
                MsgBox("Unknown ")
                Return
        End Select
    End Sub

    ''' <summary>
    ''' Replaces the inner axis cells with a straight line between the values at colMin and colMax,
    ''' reading the grid text; for example, 0 and 3000 across columns 0 to 3 gives a step of 1000
    ''' and values 0, 1000, 2000, 3000.
    ''' </summary>
    Private Sub SmoothInput(ByVal colMin As Integer, ByVal colMax As Integer)
        Dim delColumns As Integer
        Dim deltaValue As Single
        Dim interpolatedValue As Single
        Dim beginValue As Single
        Dim endValue As Single
        Dim i As Integer
        Dim index As Integer

        delColumns = colMax - colMin
        If delColumns <> 0 Then
            beginValue = CSng(inputGrid.Item(colMax, 0).Value)
            endValue = CSng(inputGrid.Item(colMin, 0).Value)
            ' Interpolates only when the right end is larger than the left, so the result is
            ' always increasing; otherwise it leaves the axis unchanged.
            If beginValue > endValue Then
                deltaValue = (beginValue - endValue) / delColumns
                For i = colMin To colMax
                    index = i
                    interpolatedValue = endValue + (deltaValue * (index - colMin))
                    ' The ordering check is skipped because the interpolated values increase on
                    ' their own; each value is still clamped and converted by type.
                    adjustInputArray(interpolatedValue, index, False)
                    inputGrid.Item(index, 0).Value = decodeEcuDataType(frmGlobal.engineData.cylinderCompIgnitionInputArray(index))
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Linear interpolation across one cylinder's selected columns, in either direction; for
    ''' example, 2.0 at column 1 and -1.0 at column 3 gives a step of -1.5 and values 2.0, 0.5,
    ''' -1.0.
    ''' </summary>
    Private Sub SmoothValue(ByVal colMin As Integer, ByVal colMax As Integer, ByVal index As Integer)
        Dim delColumns As Integer
        Dim deltaValue As Single
        Dim interpolatedValue As Single
        Dim beginValue As Single
        Dim endValue As Single
        Dim i As Integer
        Dim column As Integer

        delColumns = colMax - colMin

        If delColumns <> 0 Then
            beginValue = CSng(compGrid(index).Item(colMax, 0).Value)
            endValue = CSng(compGrid(index).Item(colMin, 0).Value)
            ' A single-column selection gives delColumns = 0, so the division is never reached and
            ' nothing changes.
            deltaValue = (beginValue - endValue) / delColumns
            For i = colMin To colMax
                column = i
                interpolatedValue = endValue + (deltaValue * (column - colMin))
                adjustCompArray(interpolatedValue, column, index)
            Next
        End If
    End Sub
End Class
