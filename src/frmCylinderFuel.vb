' Edits the fuel cylinder compensation table held in frmGlobal.engineData: a four-point input axis
' (RPM, TPS or MAP, chosen in a combo box) and, for each of eight injector grids, four percentage
' values. The constructor builds the controls with SetupFrame. SetupWindow then restores the saved
' window state and calls loadData, which turns stored ECU units into display text and colors the
' grids through setupEnables. A cell edit runs BeginEdit (record the selected column span) and
' then EndEdit (convert, clamp, store, redisplay), and each stored change is sent with
' frmEthernet.WriteCylinderComp. The smooth menu uses gridWithFocus to pick the grid to
' interpolate, and selectedColMin/selectedColMax are shared by all grids, so they hold whichever
' span was computed last.
#Region "Imports"
Imports System.Diagnostics
#End Region

Public Class frmCylinderFuel
    ''' <summary>
    ''' Index into frmGlobal.saveWindow for this form; it is the same value 68 that frmActivated
    ''' writes to frmGlobal.windowWithFocus.
    ''' </summary>
    Private windowNumber As Integer         'Handle for window
    ''' <summary>
    ''' Stays True until SetupWindow runs, so the resize, enable and combo handlers do nothing while
    ''' the controls are still being built.
    ''' </summary>
    Private setupFlag As Boolean = True
    Private inputLabel As Label             'Input axis parameter type
    Private inputCombo As MyComboBox
    Private inputGrid As simpleGrid
    ''' <summary>
    ''' Eight labels and grids, index k belongs to injector k+1 and to the focus code INJ_1_GRID +
    ''' k.
    ''' </summary>
    Private compLabel(7) As Label           'Cell 0 is for Datamark/Injector 1 etc
    Private compGrid(7) As simpleGrid
    ''' <summary>
    ''' Holds one of the grid constants below; smooth reads it to choose the grid, and clearGrids
    ''' keeps the selection only on this grid.
    ''' </summary>
    Private gridWithFocus As Byte           'Pointer to which grid has the focus zero is default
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
    ''' Column span of the last selection scanned by either FindMaxMinSelectedRegion method; EndEdit
    ''' and smooth apply their value over this span, and with no selected cells the previous span is
    ''' kept.
    ''' </summary>
    Private selectedColMax As Integer
    Private selectedColMin As Integer

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        Me.Text = "Cylinder Compensation - Fuel"
        windowNumber = 68
        SetupFrame()
        gridWithFocus = NO_GRID
    End Sub

    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' Same number as windowNumber, so other code can tell this window has focus.
        frmGlobal.windowWithFocus = 68
    End Sub

    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        frmGlobal.windowWithFocus = 0
    End Sub

    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Only a user close marks the window as closed in the saved state; other close reasons
        ' leave the open flag set.
        If e.CloseReason = CloseReason.UserClosing Then
            frmGlobal.saveWindow(Me.windowNumber).open = False
        End If
        'save the current state
        frmGlobal.saveWindow(windowNumber).windowState = Me.WindowState
        ' When the override flag is set the close is cancelled and the form is only hidden, so the
        ' same instance and its controls are kept for the next SetupWindow.
        If frmGlobal.overrideDisposeFlag = True Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub

    Public Sub SetupWindow()
        frmGlobal.saveWindow(windowNumber).open = True
        ' Position is restored only in the normal state; the size is always reset to 435 x 400
        ' here instead of the saved width and height.
        If (Me.WindowState = FormWindowState.Normal) Then
            Me.Top = frmGlobal.saveWindow(windowNumber).top
            Me.Left = frmGlobal.saveWindow(windowNumber).left
            Me.Width = 435
            Me.Height = 400
        End If
        Me.WindowState = frmGlobal.saveWindow(windowNumber).windowState

        ' Cleared before loadData, so the combo and check box handlers do run while loadData sets
        ' them; they compare against engineData first, so reloading the same values sends nothing.
        setupFlag = False

        loadData()
        Me.Visible = True

        ' Grids select a cell when shown, so every selection is cleared to start with no grid
        ' holding a span.
        inputGrid.ClearSelection()
        For i As Integer = 0 To UBound(compGrid)
            compGrid(i).ClearSelection()
        Next
        MoveGridFrame()

    End Sub

    ''' <summary>
    ''' Colors row 0 of every grid: all grey when compensation is off, otherwise aquamarine and
    ''' enabled for injectors below numberOfCoilsAndInjectors and grey and disabled for the rest.
    ''' When compensation is off, the Enabled state of the injector grids is left as it was.
    ''' </summary>
    Public Sub setupEnables()
        Dim color As Color
        Dim i As Integer, j As Integer, k As Integer
        ' Refreshes the channel count first so the test below sees the current engine setup; with
        ' 6 injectors, grids 0 to 5 are enabled and 6 and 7 are disabled.
        frmGlobal.computeNumberOfCoilsAndInjectors()
        For i = 0 To UBound(compGrid)
            If (frmGlobal.engineData.cylinderCompFuelEnable = 0) Then
                color = DISABLE_COLOR
            Else
                'Check to see if this channel for not used
                If (i < frmGlobal.numberOfCoilsAndInjectors) Then
                    color = Color.Aquamarine
                    compGrid(i).Enabled = True
                Else
                    color = DISABLE_COLOR
                    compGrid(i).Enabled = False
                End If
            End If
            For j = 0 To compGrid(i).ColumnCount - 1
                compGrid(i).Item(j, 0).Style.BackColor = color
            Next
        Next
        If (frmGlobal.engineData.cylinderCompFuelEnable = 0) Then
            color = DISABLE_COLOR
        Else
            color = Color.SkyBlue
        End If
        For j = 0 To inputGrid.ColumnCount - 1
            inputGrid.Item(j, 0).Style.BackColor = color
        Next
    End Sub

    ''' <summary>
    ''' Fills every control from engineData: the combo labels (MAP unit follows systemPressureType),
    ''' the axis cells in the unit of the current type, and each injector's values as percent.
    ''' </summary>
    Public Sub loadData()
        Dim i As Integer
        Dim j As Integer
        Dim cf As Byte
        Dim temp As Single

        'Setup the combo box, grid headers, units etc
        inputCombo.Items.Clear()
        inputCombo.Items.Add("RPM")
        inputCombo.Items.Add("TPS (%)")
        If (frmGlobal.engineData.systemPressureType = 0) Then
            inputCombo.Items.Add("MAP (psi)")
        Else
            inputCombo.Items.Add("MAP (kPa)")

        End If
        ' Setting the index raises inputComboSelectedIndexChanged; since the index equals the
        ' stored type, it only clears grid selections and nothing is written.
        inputCombo.SelectedIndex = frmGlobal.engineData.cylinderCompFuelType

        'Setup the input parameter
        For i = 0 To UBound(frmGlobal.engineData.cylinderCompFuelInputArray)
            Select Case frmGlobal.engineData.cylinderCompFuelType
                Case CYLINDER_COMP_FUEL_TYPE_MAP
                    temp = frmGlobal.EcuUnitsToPressure(frmGlobal.engineData.cylinderCompFuelInputArray(i))
                    inputGrid.Item(i, 0).Value = temp.ToString("F1")
                Case CYLINDER_COMP_FUEL_TYPE_RPM
                    inputGrid.Item(i, 0).Value = frmGlobal.engineData.cylinderCompFuelInputArray(i).ToString("F0")
                Case CYLINDER_COMP_FUEL_TYPE_TPS
                    temp = frmGlobal.EcuUnitsToPercent(frmGlobal.engineData.cylinderCompFuelInputArray(i))
                    inputGrid.Item(i, 0).Value = temp.ToString("F1")
                Case Else
                    MsgBox("bad data")
            End Select
        Next


        'Setup each of the cylinder compensations
        For i = 0 To UBound(frmGlobal.engineData.cylinderCompFuelValueArray, 1)
            For j = 0 To UBound(frmGlobal.engineData.cylinderCompFuelValueArray, 2)
                temp = frmGlobal.EcuUnitsToPercent(frmGlobal.engineData.cylinderCompFuelValueArray(i, j))
                compGrid(j).Item(i, 0).Value = temp.ToString("F1")
            Next
        Next

        ' Any nonzero enable value shows as checked; changing Checked raises
        ' compEnableCheckChanged, which does nothing when the stored value already matches.
        If frmGlobal.engineData.cylinderCompFuelEnable > 0 Then
            compEnable.Checked = True
        Else
            compEnable.Checked = False
        End If
        setupEnables()
    End Sub

    ''' <summary>
    ''' Saved only in the normal state, so a maximized or minimized form does not overwrite the
    ''' restored bounds.
    ''' </summary>
    Public Sub SaveFormPosition()
        If (Me.WindowState = FormWindowState.Normal) Then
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
#Region "Move and Resize"
    'This event happens while the form is being resized
    Private Sub frm_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Resize
        If (setupFlag = False) Then
            MoveGridFrame()
        End If
    End Sub

    'This event happens only after the resizing has ended
    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As EventArgs) Handles Me.ResizeEnd
        SaveFormPosition()
        Me.Refresh()
    End Sub


    ''' <summary>
    ''' Places every control from the client width: the input grid spans the width less 120 pixels,
    ''' and each grid's four columns share its width less 4. For example, a client width of 419
    ''' gives a grid 299 wide and columns of 73.75, stored as 74.
    ''' </summary>
    Private Sub MoveGridFrame()
        Dim colWidth As Single
        Dim i, j, k As Integer

        'Layout the structure
        compEnable.Location = New Point(10, 20)

        With inputCombo
            .Width = 100
            .Location = New Point(100, 20)
        End With

        With inputGrid
            .Location = New Point(100, inputCombo.Bottom + 10)
            .Width = Me.ClientSize.Width - 120
            ' A single row with no headers or scroll bars, so the grid is exactly one row tall.
            .Height = .Rows(0).Height
            colWidth = (.Width - 4) / .ColumnCount
            For i = 0 To .ColumnCount - 1
                .Columns(i).Width = colWidth
                For j = 0 To .RowCount - 1
                    .Item(i, j).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                Next
            Next

        End With
        inputLabel.Location = New Point(10, inputGrid.Top + LabelToTextBoxOffset)

        'Setup the grid sizes 
        For k = 0 To UBound(compGrid)
            With compGrid(k)
                .Width = inputGrid.Width
                .Height = inputGrid.Height
                colWidth = (.Width - 4) / .ColumnCount
                For i = 0 To .ColumnCount - 1
                    .Columns(i).Width = colWidth
                    For j = 0 To .RowCount - 1
                        .Item(i, j).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    Next
                Next
            End With

        Next

        compGrid(0).Location = New Point(inputGrid.Left, inputGrid.Bottom + 20)

        compLabel(0).Location = New Point(10, inputGrid.Bottom + 20)

        ' Stacks each injector grid 10 pixels below the one before it, with its label on the same
        ' line at the left edge.
        For j = 1 To UBound(compGrid)
            compGrid(j).Location = New Point(compGrid(j - 1).Left, compGrid(j - 1).Bottom + 10)
            compLabel(j).Location = New Point(10, compGrid(j - 1).Bottom + 10 + frmGlobal.LabelToTextBoxOffset)
        Next

    End Sub

    ''' <summary>
    ''' Creates all controls and attaches their handlers once, from the constructor; the layout call
    ''' at the end runs before setupFlag is cleared, so no handler stores anything yet.
    ''' </summary>
    Private Sub SetupFrame()
        Dim dropHt As Integer, xoffset As Integer

        inputLabel = New Label
        Me.Controls.Add(inputLabel)
        With inputLabel
            .Font = New Font("Arial", fontSize8, FontStyle.Regular)
            .Text = "Input Parameter"
            .AutoSize = True
        End With

        'Add in the enable check box
        compEnable = New CheckBox
        Me.Controls.Add(compEnable)
        With compEnable
            .AutoSize = True
            .Text = "Enable"
            .Font = New Font("Arial", fontSize8, FontStyle.Regular)
            AddHandler .CheckedChanged, AddressOf compEnableCheckChanged
        End With


        'Setup the input type combo bix
        inputCombo = New MyComboBox
        Me.Controls.Add(inputCombo)
        With inputCombo
            .Width = 150
            .Font = New Font("Arial", fontSize8, FontStyle.Regular)
            .MyFormatFlag = TextFormatFlags.HorizontalCenter
            ' These items are replaced by loadData before the form is shown.
            For i As Integer = 0 To UBound(cylinderCompFuelTypeArray)
                .Items.Add(cylinderCompFuelTypeArray(i).ToString)
            Next
            AddHandler .SelectedIndexChanged, AddressOf inputComboSelectedIndexChanged
        End With

        'Setup input parameter grid
        inputGrid = New simpleGrid
        Me.Controls.Add(inputGrid)
        With inputGrid
            .Font = New Font("Arial", fontSize8, FontStyle.Regular)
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


        'Setup the injector labels
        For i As Integer = 0 To UBound(compLabel)
            compLabel(i) = New Label
            Me.Controls.Add(compLabel(i))
            With compLabel(i)
                .Font = New Font("Arial", fontSize8, FontStyle.Regular)
                ' Label numbers are one-based, so grid 0 is Injector #1.
                .Text = "Injector #" & (i + 1)
                .AutoSize = True
                .TabIndex = 10 + i
            End With
        Next

        For j As Integer = 0 To UBound(compGrid)
            compGrid(j) = New simpleGrid
            Me.Controls.Add(compGrid(j))
            With compGrid(j)
                .Font = New Font("Arial", fontSize8, FontStyle.Regular)
                .RowCount = 1
                .ColumnCount = 4
                .RowHeadersVisible = False
                .ColumnHeadersVisible = False
                .Visible = True
                .ScrollBars = ScrollBars.None
                .ClearSelection()
                ' The grid's own index is kept in Tag so the shared handlers can find which
                ' injector raised the event.
                .Tag = j
                ' Editing starts only on a keystroke or F2, so a click only selects cells, and
                ' BeginEdit can then read the selected span.
                .EditMode = DataGridViewEditMode.EditOnKeystrokeOrF2

                AddHandler .GotFocus, AddressOf compGridGotFocus
                AddHandler .LostFocus, AddressOf compGridlostFocus
                AddHandler .CellBeginEdit, AddressOf compGridBeginEdit
                AddHandler .CellEndEdit, AddressOf compGridEndEdit
                AddHandler .MouseDown, AddressOf compGridMouseDown
                AddHandler .MouseUp, AddressOf compGridMouseUp

            End With

        Next
        MoveGridFrame()

    End Sub

    ''' <summary>
    ''' Clears the selection on every grid except the one whose code is in gridWithFocus, so smooth
    ''' never sees selections in two grids.
    ''' </summary>
    Private Sub clearGrids()
        Dim j As Integer
        If (gridWithFocus <> INPUT_GRID) Then
            inputGrid.ClearSelection()
        End If
        For j = 0 To UBound(compGrid)
            If (gridWithFocus <> INJ_1_GRID + j) Then
                compGrid(j).ClearSelection()
            End If
        Next
    End Sub
#End Region

    Private Sub compGridMouseUp(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub compGridMouseDown(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub inputGridGotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        gridWithFocus = INPUT_GRID
        'Delete any selection that other grids might have
        clearGrids()
    End Sub

    ''' <summary>
    ''' A grid losing focus drops its selection, so only the grid being worked in shows a span.
    ''' </summary>
    Private Sub compGridlostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        'If the other grids have focus we want to kill any selection we made
        Dim index As Integer
        index = CInt(CType(sender, simpleGrid).Tag)
        compGrid(index).ClearSelection()
    End Sub

    Private Sub compGridGotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim index As Integer
        index = CInt(CType(sender, simpleGrid).Tag)
        ' Maps injector index 0 to 7 onto focus codes 2 to 9, which smooth maps back by
        ' subtracting 2.
        gridWithFocus = INJ_1_GRID + index
    End Sub

    ''' <summary>
    ''' Stores the check box as 0 or 1, and only a real change is sent to the ECU, recolors the
    ''' grids, and refreshes the fuel enables on frmSetup when that form is showing.
    ''' </summary>
    Private Sub compEnableCheckChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim boolTemp As Byte

        If (setupFlag = False) Then

            If (compEnable.Checked = True) Then
                boolTemp = 1
            Else
                boolTemp = 0
            End If

            If (frmGlobal.engineData.cylinderCompFuelEnable <> boolTemp) Then
                frmGlobal.engineData.cylinderCompFuelEnable = boolTemp
                frmEthernet.WriteCylinderComp()
                setupEnables()
                If frmSetup.Visible Then
                    frmSetup.setupFuelEnables()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' A new axis type makes the old axis values meaningless, so defaults for that type are loaded
    ''' before the write. Any combo change also drops all grid focus and selections.
    ''' </summary>
    Private Sub inputComboSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If (setupFlag = False) Then
            If (frmGlobal.engineData.cylinderCompFuelType <> inputCombo.SelectedIndex) Then
                frmGlobal.engineData.cylinderCompFuelType = inputCombo.SelectedIndex
                ' setupChannelDefaults calls loadData, which sets SelectedIndex to the new type
                ' and raises this handler again; the type then already matches, so it does not
                ' recurse.
                setupChannelDefaults()
                frmEthernet.WriteCylinderComp()
            End If

        End If
        gridWithFocus = NO_GRID
        clearGrids()
    End Sub
    ''' <summary>
    ''' Writes four increasing default axis points for the current type and redisplays. MAP uses 6,
    ''' 8, 12, 14 psi or 70, 80, 90, 100 kPa by pressure unit, RPM stores 0 to 3000 in raw steps of
    ''' 1000, and TPS uses 0, 25, 50, 100 percent.
    ''' </summary>
    Private Sub setupChannelDefaults()
        Select Case frmGlobal.engineData.cylinderCompFuelType
            Case CYLINDER_COMP_FUEL_TYPE_MAP
                If (frmGlobal.engineData.systemPressureType = 0) Then
                    frmGlobal.engineData.cylinderCompFuelInputArray(0) = PressureToEcuUnits(6)
                    frmGlobal.engineData.cylinderCompFuelInputArray(1) = PressureToEcuUnits(8)
                    frmGlobal.engineData.cylinderCompFuelInputArray(2) = PressureToEcuUnits(12)
                    frmGlobal.engineData.cylinderCompFuelInputArray(3) = PressureToEcuUnits(14)
                Else
                    frmGlobal.engineData.cylinderCompFuelInputArray(0) = PressureToEcuUnits(70)
                    frmGlobal.engineData.cylinderCompFuelInputArray(1) = PressureToEcuUnits(80)
                    frmGlobal.engineData.cylinderCompFuelInputArray(2) = PressureToEcuUnits(90)
                    frmGlobal.engineData.cylinderCompFuelInputArray(3) = PressureToEcuUnits(100)
                End If
            Case CYLINDER_COMP_FUEL_TYPE_RPM
                frmGlobal.engineData.cylinderCompFuelInputArray(0) = 0
                frmGlobal.engineData.cylinderCompFuelInputArray(1) = 1000
                frmGlobal.engineData.cylinderCompFuelInputArray(2) = 2000
                frmGlobal.engineData.cylinderCompFuelInputArray(3) = 3000
            Case CYLINDER_COMP_FUEL_TYPE_TPS
                frmGlobal.engineData.cylinderCompFuelInputArray(0) = PercentToEcuUnits(0)
                frmGlobal.engineData.cylinderCompFuelInputArray(1) = PercentToEcuUnits(25)
                frmGlobal.engineData.cylinderCompFuelInputArray(2) = PercentToEcuUnits(50)
                frmGlobal.engineData.cylinderCompFuelInputArray(3) = PercentToEcuUnits(100)
            Case Else 'CYLINDER_COMP_FUEL_TYPE_VOLTS
                MsgBox("Not Defined")
        End Select
        loadData()
    End Sub

    ''' <summary>
    ''' Formats one stored axis value in display units: pressure or percent with one decimal, RPM as
    ''' a whole number, and any other type as the raw number.
    ''' </summary>
    Private Function decodeEcuDataType(ByVal data As Short) As String
        Dim temp As Single
        Dim tempString As String

        tempString = ""
        Select Case frmGlobal.engineData.cylinderCompFuelType
            Case CYLINDER_COMP_FUEL_TYPE_MAP
                temp = EcuUnitsToPressure(data)
                tempString = temp.ToString("F1")
            Case CYLINDER_COMP_FUEL_TYPE_RPM
                tempString = data.ToString("F0")
            Case CYLINDER_COMP_FUEL_TYPE_TPS
                temp = EcuUnitsToPercent(data)
                tempString = temp.ToString("F1")
            Case Else 'CYLINDER_COMP_FUEL_TYPE_VOLTS
                Debug.Print("Invalid Type")
                tempString = data.ToString("F0")
        End Select
        Return tempString
    End Function

    ''' <summary>
    ''' Scans every selected cell of the input grid for the smallest and largest column; the grid
    ''' has one row, so columns are enough. Selecting columns 0 and 3 alone still gives the span 0
    ''' to 3.
    ''' </summary>
    Private Sub FindMaxMinSelectedRegionInput()
        Dim colCount As Integer
        Dim i As Integer
        Dim selectedReg As Integer

        selectedReg = inputGrid.GetCellCount(DataGridViewElementStates.Selected)
        If (selectedReg <> 0) Then
            selectedColMax = inputGrid.SelectedCells(0).ColumnIndex
            selectedColMin = inputGrid.SelectedCells(0).ColumnIndex
            If (selectedReg >= 2) Then
                For i = 1 To selectedReg - 1
                    colCount = inputGrid.SelectedCells(i).ColumnIndex
                    If (selectedColMax < colCount) Then
                        selectedColMax = colCount
                    End If
                    If (selectedColMin > colCount) Then
                        selectedColMin = colCount
                    End If
                Next
            End If
        End If
    End Sub

    Private Sub inputGridBeginEdit(ByVal sender As Object, ByVal e As DataGridViewCellCancelEventArgs)
        ' White marks the cell being edited; EndEdit restores the normal color.
        inputGrid.Item(e.ColumnIndex, e.RowIndex).Style.BackColor = Color.White
        FindMaxMinSelectedRegionInput()
    End Sub

    ''' <summary>
    ''' Reads the typed text, then for each column in the span stores it through adjustInputArray
    ''' with the increasing check and rewrites the cell from the stored array, so a rejected or
    ''' clamped entry shows the value actually kept.
    ''' </summary>
    Private Sub inputGridEndEdit(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)        'Restore the color
        If (frmGlobal.engineData.cylinderCompFuelEnable = 0) Then
            inputGrid.Item(e.ColumnIndex, 0).Style.BackColor = DISABLE_COLOR
        Else
            inputGrid.Item(e.ColumnIndex, 0).Style.BackColor = Color.SkyBlue

        End If
        Dim value As Single

        ' Text that will not convert to Single falls back to the currently stored value of the
        ' edited column, so bad input changes nothing.
        Try
            value = inputGrid.Item(e.ColumnIndex, 0).Value
        Catch
            value = decodeEcuDataType(frmGlobal.engineData.cylinderCompFuelInputArray(e.ColumnIndex))
        End Try

        ' Columns are stored left to right, so each one is checked against a neighbour that may
        ' have just changed. With axis 0, 1000, 2000, 3000 and 1500 typed over columns 1 and 2,
        ' column 1 becomes 1500, then column 2 fails because 1500 is not above 1500.
        For index As Integer = selectedColMin To selectedColMax
            adjustInputArray(value, index, True)
            'adjust for limits in the byte. This is called after the cell is changed so only the
            'new value needs to be adjusted.
            inputGrid.Item(index, 0).Value = decodeEcuDataType(frmGlobal.engineData.cylinderCompFuelInputArray(index))
        Next
        frmEthernet.WriteCylinderComp()
    End Sub

    ''' <summary>
    ''' Converts a display value to ECU units for the current type, clamping RPM to 0..30000 and TPS
    ''' to 0..100 percent; MAP is converted without a clamp here. With the check on, the value must
    ''' be strictly above the left neighbour and strictly below the right one, otherwise the array
    ''' is left unchanged and a message is shown.
    ''' </summary>
    Private Sub adjustInputArray(ByVal value As Single, ByVal index As Integer, ByVal checkForIncreasingFlag As Boolean)
        Dim ok As Boolean
        Dim maxIndex As Integer
        Dim validRangeFlag As Boolean = True
        Dim tempShort As Short

        maxIndex = UBound(frmGlobal.engineData.cylinderCompFuelInputArray)

        'adjust for input parameter range
        Select Case frmGlobal.engineData.cylinderCompFuelType
            Case CYLINDER_COMP_FUEL_TYPE_MAP
                tempShort = PressureToEcuUnits(value)
            Case CYLINDER_COMP_FUEL_TYPE_RPM
                If (value > 30000) Then value = 30000
                If (value < 0) Then value = 0
                tempShort = CShort(value)
            Case CYLINDER_COMP_FUEL_TYPE_TPS
                If (value < 0) Then value = 0
                If (value > 100) Then value = 100
                tempShort = PercentToEcuUnits(value)
            Case Else 'CYLINDER_COMP_FUEL_TYPE_VOLTS
                Debug.Print("AdjustInputType: Undefined Case ")
                validRangeFlag = False
        End Select

        ' For an unknown type nothing is converted, so nothing is stored and no message is shown.
        If (validRangeFlag = True) Then
            If (checkForIncreasingFlag = True) Then
                ok = False
                ' End columns have only one neighbour: column 0 must be below column 1, and the
                ' last column must be above the one before it.
                If (index = 0) Then
                    If (tempShort < frmGlobal.engineData.cylinderCompFuelInputArray(index + 1)) Then
                        ok = True
                    End If
                ElseIf (index = maxIndex) Then
                    If (tempShort > frmGlobal.engineData.cylinderCompFuelInputArray(index - 1)) Then
                        ok = True
                    End If
                Else
                    If (tempShort > frmGlobal.engineData.cylinderCompFuelInputArray(index - 1)) And (tempShort < frmGlobal.engineData.cylinderCompFuelInputArray(index + 1)) Then
                        ok = True
                    End If
                End If
            Else
                ok = True
            End If
            If (ok = True) Then
                frmGlobal.engineData.cylinderCompFuelInputArray(index) = tempShort
            Else
                frmMain.myMsgBox("Input parameter axis must be increasing!", myMsgBoxType.Ok)
            End If
        End If
    End Sub

    Private Sub compGridBeginEdit(ByVal sender As Object, ByVal e As DataGridViewCellCancelEventArgs)
        Dim index As String
        index = CType(sender, simpleGrid).Tag
        compGrid(index).Item(e.ColumnIndex, e.RowIndex).Style.BackColor = Color.White
        FindMaxMinSelectedRegionValue(index)

    End Sub

    ''' <summary>
    ''' Clamps a percent to 70..200 before converting, so 250 is stored as 200 and 50 as 70, and
    ''' then rewrites the cell from the stored value so the grid shows what was kept.
    ''' </summary>
    Private Sub adjustCompArray(ByVal value As Single, ByVal col As Integer, ByVal index As Integer)
        Dim tempShort As Short

        If (value < 70) Then value = 70
        If (value > 200) Then value = 200

        tempShort = PercentToEcuUnits(value)
        frmGlobal.engineData.cylinderCompFuelValueArray(col, index) = tempShort

        compGrid(index).Item(col, 0).Value = decodeEcuDataComp(frmGlobal.engineData.cylinderCompFuelValueArray(col, index))

    End Sub

    Private Function decodeEcuDataComp(ByVal data As Short) As String
        Return EcuUnitsToPercent(data).ToString("F1")
    End Function

    ''' <summary>
    ''' The typed percent is written to every column of the span recorded at BeginEdit, so one entry
    ''' can set several cells of the same injector at once.
    ''' </summary>
    Private Sub compGridEndEdit(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)
        Dim index As String
        Dim value As Single

        index = CType(sender, simpleGrid).Tag

        'Restore the color
        If (frmGlobal.engineData.cylinderCompFuelEnable = 0) Then
            compGrid(index).Item(e.ColumnIndex, 0).Style.BackColor = DISABLE_COLOR
        Else
            compGrid(index).Item(e.ColumnIndex, 0).Style.BackColor = Color.Aquamarine
        End If


        ' Text that will not convert falls back to the stored percent of the edited cell, so the
        ' value stays as it was.
        Try
            value = compGrid(index).Item(e.ColumnIndex, 0).Value
        Catch
            value = decodeEcuDataComp(frmGlobal.engineData.cylinderCompFuelValueArray(e.ColumnIndex, index))
        End Try
        For col As Integer = selectedColMin To selectedColMax
            adjustCompArray(value, col, index)
        Next
        frmEthernet.WriteCylinderComp()
    End Sub

    ''' <summary>
    ''' Same span scan as FindMaxMinSelectedRegionInput, but on the injector grid whose index is
    ''' given.
    ''' </summary>
    Private Sub FindMaxMinSelectedRegionValue(ByVal index As Byte)
        Dim colCount As Integer
        Dim i As Integer
        Dim selectedReg As Integer

        selectedReg = compGrid(index).GetCellCount(DataGridViewElementStates.Selected)
        If (selectedReg <> 0) Then
            selectedColMax = compGrid(index).SelectedCells(0).ColumnIndex
            selectedColMin = compGrid(index).SelectedCells(0).ColumnIndex
            If (selectedReg >= 2) Then
                For i = 1 To selectedReg - 1
                    colCount = compGrid(index).SelectedCells(i).ColumnIndex
                    If (selectedColMax < colCount) Then
                        selectedColMax = colCount
                    End If
                    If (selectedColMin > colCount) Then
                        selectedColMin = colCount
                    End If
                Next
            End If
        End If

    End Sub

    Private Sub menuSmooth_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuSmooth.Click
        smooth()
    End Sub

    ''' <summary>
    ''' Rescans the selection of the focused grid, interpolates across it, and sends the table;
    ''' codes 2 to 9 select injector grids 0 to 7.
    ''' </summary>
    Private Sub smooth()
        Dim tempint As Integer
        Select Case gridWithFocus
            Case 0 'NO_GRID
                MsgBox("No grid")
            Case 1 'INPUT_GRID
                FindMaxMinSelectedRegionInput()
                SmoothInput(selectedColMin, selectedColMax)
                frmEthernet.WriteCylinderComp()
            Case 2 To 9
                'Find out which grid was selected
                tempint = gridWithFocus - 2
                FindMaxMinSelectedRegionValue(tempint)
                SmoothValue(selectedColMin, selectedColMax, tempint)
                frmEthernet.WriteCylinderComp()
            Case Else
                MsgBox("Unknown ")
        End Select
    End Sub

    'Interpolate a straight line between the two endpoint
    Private Sub SmoothInput(ByVal colMin As Integer, ByVal colMax As Integer)
        Dim colRange As Integer
        Dim m As Single
        Dim yVal As Single
        Dim y0 As Single
        Dim j As Integer
        colRange = colMax - colMin
        'Return immediately if only one cell is selected
        If (colRange = 0) Then
            Exit Sub
        End If
        'Get the values at each end of the range
        yVal = inputGrid.Item(colMax, 0).Value
        y0 = inputGrid.Item(colMin, 0).Value
        If (yVal <= y0) Then
            Exit Sub
        End If
        m = (yVal - y0) / colRange
        For j = colMin To colMax
            yVal = y0 + m * (j - colMin)
            ' The increasing check is skipped because points on a rising line are already strictly
            ' increasing across the span.
            adjustInputArray(yVal, j, False)
            inputGrid.Item(j, 0).Value = decodeEcuDataType(frmGlobal.engineData.cylinderCompFuelInputArray(j))
        Next
    End Sub

    ''' <summary>
    ''' Draws a straight line between the end cells of one injector grid with no direction
    ''' requirement, each point passing through the 70..200 clamp. Columns 0 and 3 holding 80 and
    ''' 110 give 80, 90, 100, 110.
    ''' </summary>
    Private Sub SmoothValue(ByVal colMin As Integer, ByVal colMax As Integer, ByVal index As Integer)
        Dim colRange As Integer
        Dim m As Single
        Dim yVal As Single
        Dim y0 As Single
        Dim j As Integer
        colRange = colMax - colMin
        'Return immediately if only one cell is selected
        If (colRange = 0) Then
            Exit Sub
        End If
        'Get the values at each end of the range
        yVal = compGrid(index).Item(colMax, 0).Value
        y0 = compGrid(index).Item(colMin, 0).Value
        m = (yVal - y0) / colRange
        For j = colMin To colMax
            yVal = y0 + m * (j - colMin)
            adjustCompArray(yVal, j, index)
        Next
    End Sub


    ''' <summary>
    ''' Runs on the same ResizeEnd event as frm_ResizeEnd and only prints the size to the debug
    ''' output.
    ''' </summary>
    Private Sub frmCompare_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        Debug.Print(Me.Size.ToString)
    End Sub
End Class
