Option Strict Off
Option Explicit On
Public Class frmVvc

    ''' <summary>
    ''' Index into frmGlobal.saveWindow where this form's open flag, position and window state are
    ''' kept.
    ''' </summary>
    Dim windowNumber As Integer

    ''' <summary>
    ''' True from construction until the first SetupWindow finishes; while set, the combo, checkbox,
    ''' gain box, tab drawing and tab selection handlers ignore their events, so filling the
    ''' controls does not write back into engineData.
    ''' </summary>
    Dim setupFlag As Boolean
    ''' <summary>
    ''' gridColor and axisColor are recomputed by setupEnables and reused by the CellEndEdit
    ''' handlers to restore a cell's colour after editing.
    ''' </summary>
    Dim gridColor As Color
    Dim axisColor As Color
    Dim axisForeColor As Color
    Dim axisBackColor As Color
    Dim gridForeColor As Color
    Dim gridBackColor As Color

    ''' <summary>
    ''' Display grid of 18 rows and 2 columns whose first column carries the labels written by
    ''' setupLabels at the DATA_ROW_ rows.
    ''' </summary>
    Private dataGrid As simpleGrid

    ''' <summary>
    ''' Row indexes into dataGrid for each label; rows 2, 6, 10 and 14 get no label, so each cam's
    ''' three rows form a separate group.
    ''' </summary>
    Dim DATA_ROW_RPM As Object = 0
    Dim DATA_ROW_LOAD As Object = 1
    Dim DATA_ROW_ANGLE_1 As Object = 3
    Dim DATA_ROW_SETPOINT_1 As Object = 4
    Dim DATA_ROW_PWM_1 As Object = 5
    Dim DATA_ROW_ANGLE_2 As Object = 7
    Dim DATA_ROW_SETPOINT_2 As Object = 8
    Dim DATA_ROW_PWM_2 As Object = 9
    Dim DATA_ROW_ANGLE_3 As Object = 11
    Dim DATA_ROW_SETPOINT_3 As Object = 12
    Dim DATA_ROW_PWM_3 As Object = 13
    Dim DATA_ROW_ANGLE_4 As Object = 15
    Dim DATA_ROW_SETPOINT_4 As Object = 16
    Dim DATA_ROW_PWM_4 As Object = 17

    ''' <summary>
    ''' Bounding box of the selected cells in the last grid passed to FindMaxMinSelectedRegion; the
    ''' edit and smoothing routines read these, so they must be refreshed for the grid being changed
    ''' before use.
    ''' </summary>
    Dim selectedRowMax As Integer
    Dim selectedRowMin As Integer
    Dim selectedColMax As Integer
    Dim selectedColMin As Integer

    ''' <summary>
    ''' Which table the smoothing commands act on; set by the GotFocus handlers and reset to NO_GRID
    ''' by clearAllGrids. The ANGLE_ values equal 3 + cam index, the same number
    ''' angleGrid_CellEndEdit passes to adjustData.
    ''' </summary>
    Dim gridWithFocus As Byte
    Const NO_GRID As Integer = 0
    Const RPM_GRID As Integer = 1
    Const LOAD_GRID As Integer = 2
    Const ANGLE_0_GRID As Integer = 3
    Const ANGLE_1_GRID As Integer = 4
    Const ANGLE_2_GRID As Integer = 5
    Const ANGLE_3_GRID As Integer = 6

    ''' <summary>
    ''' myFrame(0) holds the load type combo and the load grid, myFrame(1) the RPM grid.
    ''' </summary>
    Dim myFrame(1) As MyFrameBox

    Private WithEvents vvcTabControl As New TabControl
    ''' <summary>
    ''' One tab page per cam; each page's Tag holds its cam index 0 to 3.
    ''' </summary>
    Dim camTab(3) As TabPage

    Dim rpmGrid As MyOtherDataGridView
    Dim loadGrid As MyOtherDataGridView
    Dim loadTypeCombo As MyComboBox

    Dim angleFrame(3) As MyFrameBox
    Dim gainFrame(3) As MyFrameBox

    ''' <summary>
    ''' Per cam, the 8x8 desired-angle table, shown with the column as RPM index and the row as load
    ''' index, matching angleArray(rpmIndex, loadIndex).
    ''' </summary>
    Dim angleGrid(3) As MyOtherDataGridView

    Dim myEnable(3) As CheckBox
    ''' <summary>
    ''' myGainText and myGainLabel are indexed as setting * 4 + cam: 0 to 3 gain P, 4 to 7 gain I, 8
    ''' to 11 max PWM.
    ''' </summary>
    Dim myGainLabel(11) As Label
    Dim myGainText(11) As MyTextBox

    ''' <summary>
    ''' Records in frmGlobal which window is active, using the same number as windowNumber;
    ''' Deactivate clears it to 0.
    ''' </summary>
    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        frmGlobal.windowWithFocus = 95
    End Sub
    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
        frmGlobal.windowWithFocus = 0
    End Sub

    ''' <summary>
    ''' Only a close by the user clears the saved open flag, while the window state is saved on
    ''' every close. With overrideDisposeFlag set the close is cancelled and the form is only
    ''' hidden, so this instance and its controls stay alive.
    ''' </summary>
    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        If e.CloseReason = CloseReason.UserClosing Then
            frmGlobal.saveWindow(windowNumber).open = False
        End If
        frmGlobal.saveWindow(windowNumber).windowState = Me.WindowState
        If frmGlobal.overrideDisposeFlag = True Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub


    ''' <summary>
    ''' setupFlag starts True so the first SetupWindow builds the controls; the form font size comes
    ''' from frmGlobal.fontSize8.
    ''' </summary>
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        windowNumber = 95
        setupFlag = True
        Me.Font = New System.Drawing.Font("Arial", frmGlobal.fontSize8, FontStyle.Regular)
        gridColor = Color.Aquamarine
        axisBackColor = Color.SkyBlue
        axisForeColor = Color.Black
        gridBackColor = Color.Aquamarine
        gridForeColor = Color.Black
    End Sub
    ''' <summary>
    ''' Restores the saved position when the form is in the normal state, then applies the saved
    ''' window state. SetupFrame runs only on the first call, while every call reloads engineData
    ''' into the controls. setupFlag is cleared after loadData so the change events raised while
    ''' filling controls are ignored, and moveWindow runs last because it positions controls that
    ''' SetupFrame creates.
    ''' </summary>
    Public Sub SetupWindow()

        frmGlobal.saveWindow(windowNumber).open = True
        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = frmGlobal.saveWindow(windowNumber).top
            Me.Left = frmGlobal.saveWindow(windowNumber).left
            Me.ClientSize = New Point(1080, 460)
        End If
        Me.WindowState = frmGlobal.saveWindow(windowNumber).windowState
        Me.Visible = True
        Me.Text = "Variable Valve Control"
        If setupFlag = True Then
            SetupFrame()
        End If
        loadData()
        setupFlag = False
        moveWindow()
    End Sub
    ''' <summary>
    ''' Bounds are saved only in the normal state, so a maximized or minimized form does not
    ''' overwrite the restorable position.
    ''' </summary>
    Public Sub SaveFormPosition()
        If Me.WindowState = FormWindowState.Normal Then
            frmGlobal.saveWindow(windowNumber).top = Me.Top
            frmGlobal.saveWindow(windowNumber).left = Me.Left
            frmGlobal.saveWindow(windowNumber).width = Me.Width
            frmGlobal.saveWindow(windowNumber).height = Me.Height
        End If
    End Sub
    Private Sub frm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        SaveFormPosition()
        Me.Refresh()
    End Sub
    ''' <summary>
    ''' Creates every control once and attaches its handlers. Because setupFlag is still True here,
    ''' the values pushed into controls by the calls at the end do not trigger writes through the
    ''' handlers that check it.
    ''' </summary>
    Private Sub SetupFrame()

        Dim rowHeight As Integer
        Dim columnWidth As Integer

        Debug.Print("setupframe " & setupFlag)

        dataGrid = New simpleGrid
        Me.Controls.Add(dataGrid)
        With Me.dataGrid
            .RowCount = 18
            .ColumnCount = 2
            .RowHeadersVisible = False
            .ColumnHeadersVisible = False
            .Visible = True
            .ScrollBars = ScrollBars.None

            .Enabled = False

            ' Sizing to fit every cell without scroll bars: 18 rows of 24 give 18 * 24 + 1 = 433
            ' pixels high, and the columns give (120 + 1) + (80 + 1) = 202 pixels wide.
            rowHeight = 0
            For index = 0 To .RowCount - 1
                .Rows(index).Height = 24
                rowHeight = rowHeight + .Rows(index).Height
            Next index
            rowHeight = rowHeight + 1
            .Columns(0).Width = 120
            .Columns(1).Width = 80

            columnWidth = 0
            For index = 0 To .ColumnCount - 1
                columnWidth = columnWidth + .Columns(index).Width + 1
            Next index

            .ClearSelection()
            .Size = New Point(columnWidth, rowHeight)

            For col = 0 To .ColumnCount - 1
                For row = 0 To .RowCount - 1
                    .Item(col, row).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .Item(col, row).Style.Format = "F0"
                    .Item(col, row).Style.BackColor = Color.Blue
                    .Item(col, row).Style.ForeColor = Color.White
                    .Item(col, row).Style.Font = New Font("Arial", fontSize10, FontStyle.Regular)
                    ' Selection colours equal the normal colours, so a selected cell looks
                    ' unchanged.
                    .Item(col, row).Style.SelectionBackColor = .Item(col, row).Style.BackColor
                    .Item(col, row).Style.SelectionForeColor = .Item(col, row).Style.ForeColor
                Next row
            Next col

        End With

        For frameNum = 0 To UBound(myFrame)
            myFrame(frameNum) = New MyFrameBox
            Me.Controls.Add(myFrame(frameNum))
        Next frameNum
        myFrame(0).Text = "Load"
        myFrame(1).Text = "RPM"

        ' OwnerDrawFixed makes vvcTab_DrawItem responsible for painting every tab header.
        vvcTabControl = New TabControl
        Me.Controls.Add(vvcTabControl)
        With vvcTabControl
            .Appearance = TabAppearance.Normal
            .DrawMode = TabDrawMode.OwnerDrawFixed
            .SizeMode = TabSizeMode.Fixed
            .ItemSize = New System.Drawing.Size(100, 20)
        End With

        For camIndex = 0 To UBound(camTab)
            camTab(camIndex) = New TabPage
            vvcTabControl.Controls.Add(camTab(camIndex))
            With camTab(camIndex)
                .Text = "Cam #" & (camIndex + 1)
                .Tag = camIndex
            End With
        Next camIndex

        loadTypeCombo = New MyComboBox
        myFrame(0).Controls.Add(loadTypeCombo)
        With loadTypeCombo
            .Items.Clear()
            .Width = 130
            .MyFormatFlag = TextFormatFlags.HorizontalCenter
            ' Item order must match engineData.vvcLoadType, because loadData selects the item by
            ' that number and decodeEcuData and adjustData treat 0 as percent and 1 as pressure.
            For index = 0 To UBound(vvcLoadTypeArray)
                .Items.Add(vvcLoadTypeArray(index))
            Next index
            AddHandler .SelectedIndexChanged, AddressOf loadTypeComboSelectedIndexChanged
        End With
        ' Setup laod grid 
        loadGrid = New MyOtherDataGridView
        myFrame(0).Controls.Add(loadGrid)
        With loadGrid
            .RowCount = 8
            .ColumnCount = 1
            .RowHeadersVisible = False
            .ColumnHeadersVisible = False
            .Visible = True
            .ScrollBars = ScrollBars.None
            rowHeight = .Rows(0).Height
            columnWidth = loadTypeCombo.Width
            ' Width follows the combo's 130 pixels plus a margin; height is eight rows plus an
            ' 8-pixel margin.
            .Size = New Point(columnWidth + 5, rowHeight * 8 + 8)
            For column = 0 To .ColumnCount - 1
                .Columns(column).Width = columnWidth
                For row = 0 To .RowCount - 1
                    .Item(column, row).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .Item(column, row).Style.Format = "F0"
                Next row
            Next column
            AddHandler .CellEndEdit, AddressOf loadGrid_CellEndEdit
            AddHandler .CellBeginEdit, AddressOf loadGrid_CellBeginEdit
        End With
        ' Setup RPM grid 
        rpmGrid = New MyOtherDataGridView
        myFrame(1).Controls.Add(rpmGrid)
        With rpmGrid
            .RowCount = 1
            .ColumnCount = 8
            .RowHeadersVisible = False
            .ColumnHeadersVisible = False
            .Visible = True
            .ScrollBars = ScrollBars.None
            rowHeight = .Rows(0).Height
            columnWidth = 50
            ' Eight 50-pixel columns plus margin: 8 * 50 + 8 = 408 pixels wide.
            .Size = New Point(columnWidth * 8 + 8, rowHeight + 8)
            For column = 0 To .ColumnCount - 1
                .Columns(column).Width = columnWidth
                For row = 0 To .RowCount - 1
                    .Item(column, row).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .Item(column, row).Style.Format = "F0"
                Next row
            Next column
            AddHandler .CellEndEdit, AddressOf rpmGrid_CellEndEdit
            AddHandler .CellBeginEdit, AddressOf rpmGrid_CellBeginEdit
        End With
        ' Setup angle frames 
        For camIndex = 0 To UBound(angleFrame)
            angleFrame(camIndex) = New MyFrameBox
            camTab(camIndex).Controls.Add(angleFrame(camIndex))
            angleFrame(camIndex).Text = "Desired Angle"
            gainFrame(camIndex) = New MyFrameBox
            camTab(camIndex).Controls.Add(gainFrame(camIndex))
            gainFrame(camIndex).Text = "Setup"
        Next camIndex
        ' Setup angle grid 
        For camIndex = 0 To UBound(angleGrid)
            angleGrid(camIndex) = New MyOtherDataGridView
            angleFrame(camIndex).Controls.Add(angleGrid(camIndex))
            With angleGrid(camIndex)
                .RowCount = 8
                .ColumnCount = 8
                .RowHeadersVisible = False
                .ColumnHeadersVisible = False
                .Visible = True
                ' Tag holds the cam index, so the shared edit handlers know which table raised the
                ' event.
                .Tag = camIndex
                rowHeight = .Rows(0).Height
                columnWidth = 50
                .Size = New Point(columnWidth * 8 + 8, rowHeight * 8 + 8)
                For column = 0 To .ColumnCount - 1
                    .Columns(column).Width = columnWidth
                    For row = 0 To .RowCount - 1
                        .Item(column, row).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                        .Item(column, row).Style.Format = "F0"
                    Next row
                Next column
                AddHandler .CellEndEdit, AddressOf angleGrid_CellEndEdit
                AddHandler .CellBeginEdit, AddressOf angleGrid_CellBeginEdit
            End With
        Next camIndex


        ' Frames are sized from their grids, and each gain frame takes its angle frame's height.
        For camIndex = 0 To UBound(angleFrame)
            angleFrame(camIndex).Width = angleGrid(camIndex).Width + 20
            angleFrame(camIndex).Height = angleGrid(camIndex).Height + 30
            gainFrame(camIndex).Width = 130
            gainFrame(camIndex).Height = angleFrame(camIndex).Height
        Next camIndex

        For camIndex = 0 To UBound(myEnable)
            myEnable(camIndex) = New CheckBox
            gainFrame(camIndex).Controls.Add(myEnable(camIndex))
            With myEnable(camIndex)
                .Text = "Enable"
                ' The shared CheckedChanged handler reads this Tag to find the cam.
                .Tag = camIndex
                AddHandler .CheckedChanged, AddressOf enableCheckChanged
            End With
        Next

        ' The loop variable runs over all twelve gain boxes, not cams: index mod 4 picks the cam's
        ' frame and index \ 4 picks the setting, so box 9 is the max PWM box on gainFrame(1).
        ' Gains use whole numbers and max PWM one decimal, all with a 0 to 100 range.
        For camIndex = 0 To UBound(myGainLabel)
            myGainLabel(camIndex) = New Label
            With myGainLabel(camIndex)
                .AutoSize = True
                .Font = New Font("Arial", fontSize8, FontStyle.Regular)
            End With
            myGainText(camIndex) = New MyTextBox
            With myGainText(camIndex)
                ' myGainTextLostFocus decodes this Tag into cam and setting.
                .Tag = camIndex
                .Width = 50
                AddHandler .LostFocus, AddressOf myGainTextLostFocus
                .TextAlign = HorizontalAlignment.Center
                If camIndex < 4 Then
                    gainFrame(camIndex).Controls.Add(myGainLabel(camIndex))
                    gainFrame(camIndex).Controls.Add(myGainText(camIndex))
                    .myMaxValue = 100
                    .myMinValue = 0
                    .myFormat = "F0"
                ElseIf camIndex < 8 Then
                    gainFrame(camIndex - 4).Controls.Add(myGainLabel(camIndex))
                    gainFrame(camIndex - 4).Controls.Add(myGainText(camIndex))
                    .myMaxValue = 100
                    .myMinValue = 0
                    .myFormat = "F0"
                Else
                    gainFrame(camIndex - 8).Controls.Add(myGainLabel(camIndex))
                    gainFrame(camIndex - 8).Controls.Add(myGainText(camIndex))
                    .myMaxValue = 100
                    .myMinValue = 0
                    .myFormat = "F1"
                End If
            End With
        Next camIndex
        ' Needed for all tabs 
        myGainLabel(0).Text = "Gain P"
        myGainLabel(1).Text = "Gain P"
        myGainLabel(2).Text = "Gain P"
        myGainLabel(3).Text = "Gain P"
        myGainLabel(4).Text = "Gain I"
        myGainLabel(5).Text = "Gain I"
        myGainLabel(6).Text = "Gain I"
        myGainLabel(7).Text = "Gain I"
        myGainLabel(8).Text = "Max PWM"
        myGainLabel(9).Text = "Max PWM"
        myGainLabel(10).Text = "Max PWM"
        myGainLabel(11).Text = "Max PWM"

        ' Whichever grid takes focus decides the table the smoothing menu acts on.
        AddHandler angleGrid(0).GotFocus, AddressOf angleGridGotFocus
        AddHandler angleGrid(1).GotFocus, AddressOf angleGridGotFocus
        AddHandler angleGrid(2).GotFocus, AddressOf angleGridGotFocus
        AddHandler angleGrid(3).GotFocus, AddressOf angleGridGotFocus
        AddHandler rpmGrid.GotFocus, AddressOf rpmGridGotFocus
        AddHandler loadGrid.GotFocus, AddressOf loadGridGotFocus

        ' Sixteen radio buttons, four per cam frame, indexed cam * 4 + source cam. Radio buttons
        ' in one container exclude each other, so each cam frame holds at most one checked choice
        ' of source cam.
        For camIndex = 0 To UBound(mappingButton)
            mappingButton(camIndex) = New RadioButton
            With mappingButton(camIndex)
                .AutoSize = True
                AddHandler .CheckedChanged, AddressOf mappingButtonCheckedChanged
            End With
            If camIndex < 4 Then
                gainFrame(0).Controls.Add(mappingButton(camIndex))
            ElseIf camIndex < 8 Then
                gainFrame(1).Controls.Add(mappingButton(camIndex))
            ElseIf camIndex < 12 Then
                gainFrame(2).Controls.Add(mappingButton(camIndex))
            Else
                gainFrame(3).Controls.Add(mappingButton(camIndex))
            End If
        Next
        ' In each group of four, the button at offset n reads Use #(n + 1) Settings.
        For camIndex = 0 To UBound(mappingButton) Step 4
            mappingButton(camIndex).Text = "Use #1 Settings"
            mappingButton(camIndex + 1).Text = "Use #2 Settings"
            mappingButton(camIndex + 2).Text = "Use #3 Settings"
            mappingButton(camIndex + 3).Text = "Use #4 Settings"
        Next camIndex
        ' setupAutoFill must run here because moveWindow, called later by SetupWindow, positions
        ' afFrame; loadData fills the controls while setupFlag still suppresses the guarded
        ' handlers, and clearAllGrids runs last to drop selections and leave gridWithFocus at
        ' NO_GRID.
        setupAutoFill()
        loadData()
        setupLabels()
        updateForm()
        setupEnables()
        clearAllGrids()

    End Sub
    Public Sub setupTabSetup()

    End Sub


    ''' <summary>
    ''' Writes the label text into column 0 of dataGrid at the DATA_ROW_ rows.
    ''' </summary>
    Public Sub setupLabels()
        With dataGrid
            .Item(0, DATA_ROW_RPM).Value = "RPM"
            .Item(0, DATA_ROW_LOAD).Value = "TPS"
            .Item(0, DATA_ROW_ANGLE_1).Value = "Angle #1"
            .Item(0, DATA_ROW_SETPOINT_1).Value = "Desired Angle #1"
            .Item(0, DATA_ROW_PWM_1).Value = "PWM #1"

            .Item(0, DATA_ROW_ANGLE_2).Value = "Angle #2"
            .Item(0, DATA_ROW_SETPOINT_2).Value = "Desired Angle #2"
            .Item(0, DATA_ROW_PWM_2).Value = "PWM #2"
            .Item(0, DATA_ROW_ANGLE_3).Value = "Angle #3"
            .Item(0, DATA_ROW_SETPOINT_3).Value = "Desired Angle #3"
            .Item(0, DATA_ROW_PWM_3).Value = "PWM #3"
            .Item(0, DATA_ROW_ANGLE_4).Value = "Angle #4"
            .Item(0, DATA_ROW_SETPOINT_4).Value = "Desired Angle #4"
            .Item(0, DATA_ROW_PWM_4).Value = "PWM #4"

        End With
    End Sub


    ''' <summary>
    ''' Lays out all controls; locations inside frames and tab pages are relative to their
    ''' container. Frame sizes are taken from the Right and Bottom of their child grid, so the grids
    ''' are placed before the frames are sized.
    ''' </summary>
    Public Sub moveWindow()

        Dim index As Integer
        With dataGrid
            .Location = New Point(10, 10)
        End With
        With loadTypeCombo
            .Location = New Point(10, 20)
        End With

        With loadGrid
            .Location = New Point(10, loadTypeCombo.Bottom + 5)
        End With

        With rpmGrid
            .Location = New Point(10, 20)
        End With
        For camIndex = 0 To UBound(angleGrid)
            With angleFrame(camIndex)
                .Location = New Point(10, 10)
            End With
            With angleGrid(camIndex)
                .Location = New Point(10, 20)
            End With
            With gainFrame(camIndex)
                .Location = New Point(angleFrame(camIndex).Right + 10, angleFrame(camIndex).Top)
            End With
        Next camIndex

        ' myFrame(0) sits right of dataGrid, sized to the load grid's right and bottom edges plus
        ' margins.
        With myFrame(0)
            .Location = New Point(dataGrid.Right + 10, 20)
            .Size = New Point(loadGrid.Right + 10, loadGrid.Bottom + 20)
        End With
        With myFrame(1)
            .Location = New Point(myFrame(0).Right + 20, myFrame(0).Bottom + 10)
            .Size = New Point(rpmGrid.Right + 20, rpmGrid.Bottom + 20)
        End With

        ' With myFrame(0) at y = 20 and height H, the tab control runs from y = 10 to 20 + H, the
        ' same bottom as myFrame(0), so the RPM frame placed at myFrame(0).Bottom + 10 starts 10
        ' pixels below the tabs.
        With vvcTabControl
            .Location = New Point(myFrame(0).Right + 10, 10)
            .Height = myFrame(0).Height + 10
            .Width = 600
        End With

        For index = 0 To 3
            With myEnable(index)
                .Location = New Point(10, 20)
            End With
            With myGainLabel(index)
                .Location = New Point(10, myEnable(index).Bottom + 10)
            End With
            With myGainLabel(index + 4)
                .Location = New Point(10, myGainLabel(index).Bottom + 10)
            End With
            With myGainLabel(index + 8)
                .Location = New Point(10, myGainLabel(index + 4).Bottom + 10)
            End With
        Next index

        ' All four groups start 20 pixels below label 8; labels 8 to 11 share one y because each
        ' frame is laid out identically, so label 8 serves for every group.
        With mappingButton(0)
            .Location = New Point(10, myGainLabel(8).Bottom + 20)
        End With
        With mappingButton(4)
            .Location = New Point(10, myGainLabel(8).Bottom + 20)
        End With
        With mappingButton(8)
            .Location = New Point(10, myGainLabel(8).Bottom + 20)
        End With
        With mappingButton(12)
            .Location = New Point(10, myGainLabel(8).Bottom + 20)
        End With
        ' index takes 1, 5, 9 and 13, so each pass stacks the remaining three buttons of one group
        ' directly under its first.
        For index = 1 To 13 Step 4
            With mappingButton(index)
                .Location = New Point(10, mappingButton(index - 1).Bottom)
            End With
            With mappingButton(index + 1)
                .Location = New Point(10, mappingButton(index).Bottom)
            End With
            With mappingButton(index + 2)
                .Location = New Point(10, mappingButton(index + 1).Bottom)
            End With
        Next index
        ' Text boxes sit at x = 70 beside their labels, raised by LabelToTextBoxOffset so text
        ' lines up.
        For index = 0 To UBound(myGainText)
            With myGainText(index)
                .Location = New Point(70, myGainLabel(index).Top - LabelToTextBoxOffset)
            End With
        Next index

        ' The auto-fill frame goes under myFrame(0), with the same width and a fixed height of
        ' 100.
        With afFrame
            .Location = New Point(myFrame(0).Left, myFrame(0).Bottom + 10)
        End With
        With afFrame
            .Size = New Point(myFrame(0).Width, 100)
        End With
    End Sub

    Public Sub updateForm()

    End Sub
    ''' <summary>
    ''' Colours the axis grids by whether any cam is enabled and each angle table by its own cam's
    ''' enable byte. The chosen colours stay in gridColor and axisColor for the CellEndEdit
    ''' handlers. When no cam is enabled, gridColor is DISABLE_COLOR as well, so every grid shows
    ''' disabled.
    ''' </summary>
    Private Sub setupEnables()
        Dim vvcEnabled As Boolean
        Dim col As Integer
        Dim row As Integer

        ' if vvc not enabled, gray out all grids 
        vvcEnabled = isVvcEnabled()
        Debug.Print("SetupEnables")
        If vvcEnabled = True Then
            gridColor = Color.Aquamarine
            axisColor = Color.SkyBlue
        Else
            gridColor = DISABLE_COLOR
            axisColor = DISABLE_COLOR
        End If
        For col = 0 To rpmGrid.ColumnCount - 1
            For row = 0 To rpmGrid.RowCount - 1
                rpmGrid.Item(col, row).Style.BackColor = axisColor
            Next row
        Next col
        For col = 0 To loadGrid.ColumnCount - 1
            For row = 0 To loadGrid.RowCount - 1
                loadGrid.Item(col, row).Style.BackColor = axisColor
            Next row
        Next col
        For tableIndex = 0 To UBound(angleGrid)
            For col = 0 To angleGrid(tableIndex).ColumnCount - 1
                For row = 0 To angleGrid(tableIndex).RowCount - 1
                    ' Each cam's table follows its own enable byte, independent of the others.
                    If engineData.vvcStruct(tableIndex).enable > 0 Then
                        angleGrid(tableIndex).Item(col, row).Style.BackColor = gridColor
                    Else
                        angleGrid(tableIndex).Item(col, row).Style.BackColor = DISABLE_COLOR
                    End If
                Next row
            Next col
        Next tableIndex

    End Sub
    ''' <summary>
    ''' Paints each tab header's text centred, bold for the selected tab and regular otherwise;
    ''' nothing is drawn while setupFlag is True. Each font is created for one draw and disposed
    ''' right after it, and the StringFormat is disposed on both paths.
    ''' </summary>
    Private Sub vvcTab_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles vvcTabControl.DrawItem

        Dim thisTabControl As TabControl
        Dim boldFont As Font
        Dim myBounds As Rectangle
        Dim normalFont As Font
        Dim myStringFormat As New StringFormat
        Dim tabHeader As String

        If setupFlag = False Then
            thisTabControl = sender
            myStringFormat.Alignment = StringAlignment.Center
            myStringFormat.LineAlignment = StringAlignment.Center

            tabHeader = thisTabControl.TabPages(e.Index).Text
            myBounds = New Rectangle( _
                e.Bounds.Left, e.Bounds.Top, e.Bounds.Width, e.Bounds.Height)
            If (e.State = DrawItemState.Selected) Then
                boldFont = New Font(thisTabControl.Font, FontStyle.Bold)
                e.Graphics.DrawString(tabHeader, boldFont, Brushes.Black, myBounds, myStringFormat)
                boldFont.Dispose()
            Else
                normalFont = New Font(thisTabControl.Font, FontStyle.Regular)
                e.Graphics.DrawString(tabHeader, normalFont, Brushes.Black, myBounds, myStringFormat)
                normalFont.Dispose()
            End If
        End If
        myStringFormat.Dispose()
    End Sub

    ''' <summary>
    ''' Copies engineData into every control: angle tables as raw values, the load axis decoded by
    ''' load type, the RPM axis as whole numbers, the gains, and max PWM converted with
    ''' EcuUnitsToPwm to one decimal; setupMapping then checks the radio buttons. Nearly every edit
    ''' path ends here, so a rejected or clamped edit is overwritten with the stored value.
    ''' </summary>
    Private Sub loadData()
        Dim index As Integer
        Dim row As Integer
        Dim column As Integer
        Dim displayPressure As System.Single


        ' Setting SelectedIndex raises loadTypeComboSelectedIndexChanged; since the new index
        ' equals engineData.vvcLoadType, that handler finds no change and does not re-enter
        ' loadData.
        loadTypeCombo.SelectedIndex = engineData.vvcLoadType
        For tableIndex = 0 To UBound(angleGrid)
            For column = 0 To angleGrid(tableIndex).ColumnCount - 1
                For row = 0 To angleGrid(tableIndex).RowCount - 1
                    angleGrid(tableIndex).Item(column, row).Value = engineData.vvcStruct(tableIndex).angleArray(column, row)
                Next row
            Next column
        Next tableIndex
        For row = 0 To loadGrid.RowCount - 1
            loadGrid.Item(0, row).Value = decodeEcuData(engineData.vvcLoadArray(row), engineData.vvcLoadType)
        Next row
        For column = 0 To rpmGrid.ColumnCount - 1
            rpmGrid.Item(column, 0).Value = engineData.vvcRpmArray(column).ToString("F0")
        Next column
        For index = 0 To 3
            ' Setting Checked can raise enableCheckChanged, which writes only when the box differs
            ' from the stored byte, and after this line it does not.
            myEnable(index).Checked = (engineData.vvcStruct(index).enable > 0)
            myGainText(index).Text = engineData.vvcStruct(index).gainP
            myGainText(index + 4).Text = engineData.vvcStruct(index).gainI
            displayPressure = frmGlobal.EcuUnitsToPwm(engineData.vvcStruct(index).maxPwm)
            myGainText(8 + index).Text = displayPressure.ToString("F1")
        Next index
        ' Checking radio buttons here can raise mappingButtonCheckedChanged.
        setupMapping()
    End Sub
    ''' <summary>
    ''' Turns a raw load breakpoint into text with one decimal: type 0 through EcuUnitsToPercent,
    ''' type 1 through EcuUnitsToPressure, and any other type shows TBD.
    ''' </summary>
    Private Function decodeEcuData(ByVal data As Int16, ByVal dataType As Byte) As String
        Dim result As String = ""
        Dim displayPressure As System.Single
        Dim tempByte As Byte

        Select Case dataType
            Case 0
                displayPressure = EcuUnitsToPercent(data)
                result = displayPressure.ToString("F1")
            Case 1
                displayPressure = EcuUnitsToPressure(data)
                result = displayPressure.ToString("F1")
            Case Else
                result = "TBD"
        End Select

        Return result

    End Function

    ''' <summary>
    ''' The three menu items smooth the focused table in both directions, along rows only, or down
    ''' columns only.
    ''' </summary>
    Private Sub menuSmooth_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuSmooth.Click
        Smooth()

    End Sub
    Private Sub menuSmoothR_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuSmoothR.Click
        smoothR()

    End Sub
    Private Sub menuSmoothC_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuSmoothC.Click
        smoothC()

    End Sub
    ''' <summary>
    ''' Clears the axis grids and the other cams' tables so only one table holds a selection, then
    ''' records the target from the selected tab index rather than from sender.
    ''' </summary>
    Private Sub angleGridGotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        rpmGrid.ClearSelection()
        loadGrid.ClearSelection()
        For index = 0 To 3
            If index <> vvcTabControl.SelectedIndex Then
                angleGrid(index).ClearSelection()
            End If
        Next index
        Select Case vvcTabControl.SelectedIndex
            Case 0
                gridWithFocus = ANGLE_0_GRID
            Case 1
                gridWithFocus = ANGLE_1_GRID
            Case 2
                gridWithFocus = ANGLE_2_GRID
            Case 3
                gridWithFocus = ANGLE_3_GRID
        End Select
        Debug.Print("angleGotFocus " & gridWithFocus)
    End Sub
    ''' <summary>
    ''' Focus on the load grid clears every other selection and points smoothing at the load axis.
    ''' </summary>
    Private Sub loadGridGotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        For index = 0 To 3
            angleGrid(index).ClearSelection()
        Next index
        rpmGrid.ClearSelection()
        gridWithFocus = LOAD_GRID
    End Sub
    Private Sub rpmGridGotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        For index = 0 To 3
            angleGrid(index).ClearSelection()
        Next index
        loadGrid.ClearSelection()
        gridWithFocus = RPM_GRID
    End Sub
    ''' <summary>
    ''' Straight-line smoothing of the selected cells in the focused table. For an angle table, a
    ''' one-row selection is smoothed along the row, a one-column selection down the column, and a
    ''' larger block first along its top and bottom rows and then down each column between them, so
    ''' the columns interpolate between the already smoothed edges. The load grid is smoothed down
    ''' its single column and the RPM grid along its single row.
    ''' </summary>
    Public Sub Smooth()

        Dim angleIndex As Integer
        Dim loadFlag As Boolean
        loadFlag = False
        angleIndex = -1
        Select Case gridWithFocus
            Case NO_GRID
                MsgBox("No grid")
            Case ANGLE_0_GRID
                angleIndex = 0
            Case ANGLE_1_GRID
                angleIndex = 1
            Case ANGLE_2_GRID
                angleIndex = 2
            Case ANGLE_3_GRID
                angleIndex = 3
            Case LOAD_GRID
                Debug.Print("Smooth Load")
                FindMaxMinSelectedRegion(loadGrid)
                SmoothCol(0, selectedRowMin, selectedRowMax, loadGrid)
                loadFlag = True
            Case RPM_GRID
                Debug.Print("Smooth RPM")
                FindMaxMinSelectedRegion(rpmGrid)
                SmoothRow(0, selectedColMin, selectedColMax, rpmGrid)
                loadFlag = True
            Case Else
                MsgBox("Unknown ")
        End Select
        If angleIndex <> -1 Then
            FindMaxMinSelectedRegion(angleGrid(angleIndex))
            If selectedRowMax = selectedRowMin Then
                SmoothRow(selectedRowMax, selectedColMin, selectedColMax, angleGrid(angleIndex))
            ElseIf selectedColMax = selectedColMin Then
                SmoothCol(selectedColMax, selectedRowMin, selectedRowMax, angleGrid(angleIndex))
            Else
                SmoothRow(selectedRowMin, selectedColMin, selectedColMax, angleGrid(angleIndex))
                SmoothRow(selectedRowMax, selectedColMin, selectedColMax, angleGrid(angleIndex))
                ' With only two rows, the two row passes have already set every cell, so columns
                ' are smoothed only when a row lies between them; the loop variable runs over
                ' column indexes.
                If selectedRowMin + 1 < selectedRowMax Then
                    For row = selectedColMin To selectedColMax
                        SmoothCol(row, selectedRowMin, selectedRowMax, angleGrid(angleIndex))
                    Next row
                End If
            End If
        End If
        ' SmoothRow and SmoothCol already reload; this extra reload follows the axis cases.
        If loadFlag = True Then
            loadData()
        End If
    End Sub
    ''' <summary>
    ''' Smooths each selected row of an angle table on its own, along the selected columns, and the
    ''' RPM grid along its single row. The load grid has one column, so nothing changes there.
    ''' </summary>
    Private Sub smoothR()
        Dim angleIndex As Integer
        Dim loadFlag As Boolean
        loadFlag = False
        angleIndex = -1
        Select Case gridWithFocus
            Case NO_GRID
                MsgBox("No grid")
            Case ANGLE_0_GRID
                angleIndex = 0
            Case ANGLE_1_GRID
                angleIndex = 1
            Case ANGLE_2_GRID
                angleIndex = 2
            Case ANGLE_3_GRID
                angleIndex = 3
            Case LOAD_GRID
                Debug.Print("SmoothR Load")
            Case RPM_GRID
                Debug.Print("SmoothR RPM")
                FindMaxMinSelectedRegion(rpmGrid)
                SmoothRow(0, selectedColMin, selectedColMax, rpmGrid)
                loadFlag = True
            Case Else
                MsgBox("Unknown ")
        End Select

        If angleIndex <> -1 Then
            Debug.Print("SmoothR Axis")
            FindMaxMinSelectedRegion(angleGrid(angleIndex))
            For index = selectedRowMin To selectedRowMax
                SmoothRow(index, selectedColMin, selectedColMax, angleGrid(angleIndex))
            Next index
        End If
        If loadFlag = True Then
            loadData()
        End If

    End Sub

    ''' <summary>
    ''' Column counterpart of smoothR: each selected column of an angle table is smoothed between
    ''' the first and last selected rows, and the load grid down its column. The RPM grid has one
    ''' row, so nothing changes there.
    ''' </summary>
    Private Sub smoothC()
        Dim angleIndex As Integer
        Dim loadFlag As Boolean
        loadFlag = False
        angleIndex = -1
        Select Case gridWithFocus
            Case NO_GRID
                MsgBox("No grid")
            Case ANGLE_0_GRID
                angleIndex = 0
            Case ANGLE_1_GRID
                angleIndex = 1
            Case ANGLE_2_GRID
                angleIndex = 2
            Case ANGLE_3_GRID
                angleIndex = 3
            Case LOAD_GRID
                Debug.Print("SmoothC Load")
                FindMaxMinSelectedRegion(loadGrid)
                SmoothCol(0, selectedRowMin, selectedRowMax, loadGrid)
                loadFlag = True
            Case RPM_GRID
                Debug.Print("SmoothR RPM")

            Case Else
                MsgBox("Unknown ")
        End Select

        If angleIndex <> -1 Then
            Debug.Print("SmoothC Axis")
            FindMaxMinSelectedRegion(angleGrid(angleIndex))
            For index = selectedColMin To selectedColMax
                SmoothCol(index, selectedRowMin, selectedRowMax, angleGrid(angleIndex))
            Next index
        End If
        If loadFlag = True Then
            loadData()
        End If

    End Sub
    ''' <summary>
    ''' Replaces the cells from rowMin to rowMax in one column with a straight line between the two
    ''' end values, which keep their values. Example: 80 at row 1 and 20 at row 4 give a step of (20
    ''' - 80) / 3 = -20, so rows 1 to 4 become 80, 60, 40, 20. Writes go through adjustData with
    ''' gridWithFocus, so thisGrid must be the focused table, and the axis order check is skipped.
    ''' </summary>
    Private Sub SmoothCol(ByVal col As Integer, ByVal rowMin As Integer, ByVal rowMax As Integer, ByRef thisGrid As MyOtherDataGridView)
        Dim index As Integer
        Dim tableSelectCount As Integer
        Dim rowDelta As Single
        Dim minValue As Single
        Dim newValue As Single
        Dim maxValue As Single

        ' A single cell has nothing to interpolate; returning also avoids dividing by zero.
        tableSelectCount = rowMax - rowMin
        If tableSelectCount = 0 Then
            Exit Sub
        End If
        maxValue = thisGrid.Item(col, rowMax).Value
        minValue = thisGrid.Item(col, rowMin).Value
        rowDelta = (maxValue - minValue) / tableSelectCount
        For row = rowMin To rowMax
            newValue = minValue + rowDelta * (row - rowMin)
            Debug.Print("smoothCol " & newValue & " " & col & " " & row)
            adjustData(newValue, col, row, gridWithFocus, True)
        Next row
        ' Reloading shows the new values and refreshes the cells that the next smoothing pass
        ' reads from the grid.
        loadData()

    End Sub
    ''' <summary>
    ''' Row counterpart of SmoothCol. Example: 1000 at column 2 and 4000 at column 5 give (4000 -
    ''' 1000) / 3 = 1000 per column, so columns 2 to 5 become 1000, 2000, 3000, 4000.
    ''' </summary>
    Private Sub SmoothRow(ByVal row As Integer, ByVal colMin As Integer, ByVal colMax As Integer, ByRef thisGrid As MyOtherDataGridView)
        Dim index As Integer
        Dim tableSelectCount As Integer
        Dim minValue As Single
        Dim newValue As Single
        Dim maxValue As Single
        Dim colDelta As Single
        Debug.Print("SmoothRow " & row & " " & colMin & " " & colMax)

        tableSelectCount = colMax - colMin
        If tableSelectCount = 0 Then
            Exit Sub
        End If
        maxValue = thisGrid.Item(colMax, row).Value
        minValue = thisGrid.Item(colMin, row).Value
        colDelta = (maxValue - minValue) / tableSelectCount
        For col = colMin To colMax
            newValue = minValue + colDelta * (col - colMin)
            Debug.Print("smoothRow " & newValue & " " & col & " " & row)
            adjustData(newValue, col, row, gridWithFocus, True)
        Next col
        loadData()
    End Sub
    ''' <summary>
    ''' Sets the four selection bounds to the smallest rectangle holding every selected cell; cells
    ''' at (column 2, row 5) and (column 4, row 3) give columns 2 to 4 and rows 3 to 5, including
    ''' unselected cells inside it. With nothing selected the bounds keep their previous values.
    ''' </summary>
    Private Sub FindMaxMinSelectedRegion(ByRef thisGrid As MyOtherDataGridView)
        Dim row As Integer
        Dim col As Integer
        Dim index As Integer
        Dim cellCount As Integer

        cellCount = thisGrid.GetCellCount(DataGridViewElementStates.Selected)
        If cellCount <> 0 Then
            selectedRowMax = thisGrid.SelectedCells(0).RowIndex
            selectedRowMin = thisGrid.SelectedCells(0).RowIndex
            selectedColMax = thisGrid.SelectedCells(0).ColumnIndex
            selectedColMin = thisGrid.SelectedCells(0).ColumnIndex
            If cellCount >= 2 Then
                For index = 0 + 1 To cellCount - 1
                    row = thisGrid.SelectedCells(index).RowIndex
                    col = thisGrid.SelectedCells(index).ColumnIndex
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
                Next index
            End If

        End If
    End Sub
    ''' <summary>
    ''' Drops every selection and sets gridWithFocus to NO_GRID, so a smoothing command only shows a
    ''' message until a grid takes focus again.
    ''' </summary>
    Private Sub clearAllGrids()
        For index = 0 To 3
            angleGrid(index).ClearSelection()
        Next index
        loadGrid.ClearSelection()
        rpmGrid.ClearSelection()
        gridWithFocus = NO_GRID
    End Sub
    Private Sub vvcTabControl_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles vvcTabControl.SelectedIndexChanged
        ' Adding the first tab in SetupFrame raises this before the grids exist.
        If setupFlag = False Then clearAllGrids()
    End Sub
    ''' <summary>
    ''' Ignored during setup. Choosing a different load type replaces the load breakpoints with a
    ''' default axis for that type and reloads the form; choosing the current type changes nothing.
    ''' </summary>
    Private Sub loadTypeComboSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim tempLoadType As Byte

        If setupFlag = False Then
            tempLoadType = loadTypeCombo.SelectedIndex
            If engineData.vvcLoadType <> tempLoadType Then
                engineData.vvcLoadType = tempLoadType
                setupDefaultAxis()
                loadData()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds eight evenly spaced load breakpoints from zero to full scale and stores them highest
    ''' first, the decreasing order adjustData expects. Full scale is 100 percent for type 0; for
    ''' type 1 it is 14.7 or 101 by engineData.systemPressureType. Example for 14.7: entry index is
    ''' 14.7 / 7 * index, so entry 1 is 2.1 and entry 7 is 14.7, each converted with
    ''' PressureToEcuUnits.
    ''' </summary>
    Private Sub setupDefaultAxis()
        Dim loadArray(8) As Int16
        Dim index As Integer
        Dim lastValue As Byte = 7
        Dim tempValue As Int16

        Debug.Print("SetupDefaultAxis")
        For index = 0 To lastValue
            Select Case engineData.vvcLoadType
                Case 0
                    loadArray(index) = PercentToEcuUnits(100) / lastValue * index
                Case 1
                    If engineData.systemPressureType = 0 Then
                        loadArray(index) = PressureToEcuUnits(14.7 / lastValue * index)
                    Else
                        loadArray(index) = PressureToEcuUnits(101 / lastValue * index)
                    End If
            End Select
        Next index
        ' Reversal puts the largest value in row 0, so vvcLoadArray(0) gets entry 7 and
        ' vvcLoadArray(7) gets entry 0.
        For index = 0 To lastValue
            engineData.vvcLoadArray(index) = loadArray(lastValue - index)
        Next index
    End Sub
    ''' <summary>
    ''' Shows the cell being edited in white and records the current selection, which
    ''' rpmGrid_CellEndEdit uses as the range to write.
    ''' </summary>
    Private Sub rpmGrid_CellBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs)
        rpmGrid.Item(e.ColumnIndex, e.RowIndex).Style.BackColor = Color.White

        FindMaxMinSelectedRegion(rpmGrid)

    End Sub
    ''' <summary>
    ''' Restores the cell colour, then writes the typed value through adjustData, which clamps it to
    ''' 0 to 30000 and keeps the axis increasing. The RPM grid has one row, so the selection must be
    ''' one column, that is one cell; a wider selection is refused with a message. loadData then
    ''' redisplays the stored axis.
    ''' </summary>
    Private Sub rpmGrid_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)
        Dim col As Integer
        Dim row As Integer
        Dim newValue As Single
        Dim loopBackColor As Color

        If isVvcEnabled() = True Then
            loopBackColor = axisColor
        Else
            loopBackColor = DISABLE_COLOR
        End If
        rpmGrid.Item(e.ColumnIndex, e.RowIndex).Style.BackColor = loopBackColor
        ' When the grid's myEscKeyPressedFlag is set, nothing is written and only the colour is
        ' restored.
        If rpmGrid.myEscKeyPressedFlag = False Then

            ' An entry that cannot be converted to Single falls back to the stored breakpoint, so
            ' the axis is rewritten unchanged.
            Try
                newValue = rpmGrid.Item(e.ColumnIndex, e.RowIndex).Value
            Catch
                newValue = engineData.vvcRpmArray(e.ColumnIndex)
            End Try
            ' With a one-row grid, a single selected column means a single cell.
            If selectedColMin = selectedColMax Then
                For row = selectedRowMin To selectedRowMax
                    For col = selectedColMin To selectedColMax
                        adjustData(newValue, col, row, RPM_GRID)
                        rpmGrid.Item(col, row).Value = engineData.vvcRpmArray(col)
                    Next col
                Next row
            Else
                frmMain.myMsgBox("RPM axis must be increasing", myMsgBoxType.Ok)
            End If
            loadData()
        End If
    End Sub
    Private Sub loadGrid_CellBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs)
        loadGrid.Item(e.ColumnIndex, e.RowIndex).Style.BackColor = Color.White
        FindMaxMinSelectedRegion(loadGrid)
    End Sub
    ''' <summary>
    ''' Same flow as the RPM handler for the load axis: adjustData converts the typed value to ECU
    ''' units by load type and requires the axis to keep decreasing from row 0, and a selection
    ''' spanning several rows is refused. A non-numeric entry falls back to the stored breakpoint
    ''' decoded as pressure for type 1 and percent otherwise.
    ''' </summary>
    Private Sub loadGrid_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)
        Dim col As Integer
        Dim row As Integer
        Dim newValue As System.Single
        Dim loopBackColor As Color

        If isVvcEnabled() = True Then
            loopBackColor = axisColor
        Else
            loopBackColor = DISABLE_COLOR
        End If
        loadGrid.Item(e.ColumnIndex, e.RowIndex).Style.BackColor = loopBackColor
        If loadGrid.myEscKeyPressedFlag = False Then

            Try
                newValue = loadGrid.Item(e.ColumnIndex, e.RowIndex).Value
            Catch
                If engineData.vvcLoadType = 1 Then
                    newValue = EcuUnitsToPressure(engineData.vvcLoadArray(e.RowIndex))
                Else
                    newValue = EcuUnitsToPercent(engineData.vvcLoadArray(e.RowIndex))
                End If
            End Try
            If selectedRowMin = selectedRowMax Then
                For row = selectedRowMin To selectedRowMax
                    For col = selectedColMin To selectedColMax
                        adjustData(newValue, col, row, LOAD_GRID)
                        ' The raw stored value written here is replaced by its decoded text when
                        ' loadData runs next.
                        loadGrid.Item(col, row).Value = engineData.vvcLoadArray(row)
                    Next col
                Next row
            Else
                frmMain.myMsgBox("Load axis must be decreasing", myMsgBoxType.Ok)
            End If
            loadData()
        End If
    End Sub

    ''' <summary>
    ''' sender.Tag gives the cam index of the table being edited.
    ''' </summary>
    Private Sub angleGrid_CellBeginEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs)
        Dim tableIndex As Integer

        tableIndex = sender.Tag
        angleGrid(tableIndex).Item(e.ColumnIndex, e.RowIndex).Style.BackColor = Color.White
        FindMaxMinSelectedRegion(angleGrid(tableIndex))
    End Sub

    ''' <summary>
    ''' Writes the typed value to every cell of the selection rectangle recorded at CellBeginEdit,
    ''' so selecting a block and typing one number fills the block; a 3 x 2 selection with an entry
    ''' of 50 sets six cells to 50. adjustData clamps each value to 0 to 255, and the cell colour is
    ''' restored from the cam's enable byte.
    ''' </summary>
    Private Sub angleGrid_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)
        Dim col As Integer
        Dim row As Integer
        Dim newValue As Single
        Dim tableIndex As Integer
        Dim loopBackColor As Color

        tableIndex = sender.Tag
        If engineData.vvcStruct(tableIndex).enable > 0 Then
            loopBackColor = gridColor
        Else
            loopBackColor = DISABLE_COLOR
        End If
        angleGrid(tableIndex).Item(e.ColumnIndex, e.RowIndex).Style.BackColor = loopBackColor
        If angleGrid(tableIndex).myEscKeyPressedFlag = False Then
            Try
                newValue = angleGrid(tableIndex).Item(e.ColumnIndex, e.RowIndex).Value
            Catch
                newValue = engineData.vvcStruct(tableIndex).angleArray(e.ColumnIndex, e.RowIndex)
            End Try
            For row = selectedRowMin To selectedRowMax
                For col = selectedColMin To selectedColMax
                    ' 3 + tableIndex equals ANGLE_0_GRID to ANGLE_3_GRID for cams 0 to 3.
                    adjustData(newValue, col, row, 3 + tableIndex)
                    angleGrid(tableIndex).Item(col, row).Value = engineData.vvcStruct(tableIndex).angleArray(col, row)
                Next col
            Next row
            loadData()
        End If
    End Sub

    ''' <summary>
    ''' Central write to engineData for one cell of the table named by gridNumber. RPM values are
    ''' clamped to 0 to 30000 and must lie strictly between their neighbours, keeping the axis
    ''' increasing; load values are converted to ECU units and must lie strictly between their
    ''' neighbours, keeping the axis decreasing from row 0. A value failing the order check is
    ''' dropped with a message unless skipCheckFlag is True, as in smoothing and auto-fill. Angle
    ''' values are clamped to 0 to 255 with no order check.
    ''' </summary>
    Private Sub adjustData(ByVal newValue As System.Single, ByVal col As Integer, ByVal row As Integer, ByVal gridNumber As Integer, Optional ByVal skipCheckFlag As Boolean = False)
        Dim testFlag As Boolean
        Dim setLoadValue As Int16
        Dim loadSize As Integer
        Dim vvcIndex As Integer
        ' Index of the last breakpoint on both axes; each end entry is checked against its one
        ' neighbour only.
        loadSize = 7
        vvcIndex = -1
        Select Case gridNumber
            Case NO_GRID
                'do nothing 
            Case RPM_GRID
                testFlag = False
                If newValue > 30000 Then
                    newValue = 30000
                End If
                If newValue < 0 Then
                    newValue = 0
                End If
                ' With vvcRpmArray holding 1000, 2000, 3000 in columns 0 to 2, editing column 1 to
                ' 2500 passes, while 3500 fails because it is not below 3000.
                If col = loadSize Then
                    If newValue > engineData.vvcRpmArray(col - 1) Then
                        testFlag = True
                    End If
                ElseIf col = 0 Then
                    If newValue < engineData.vvcRpmArray(col + 1) Then
                        testFlag = True
                    End If
                ElseIf (newValue > engineData.vvcRpmArray(col - 1)) And ((newValue < engineData.vvcRpmArray(col + 1))) Then
                    testFlag = True

                End If
                If testFlag = True OrElse skipCheckFlag = True Then
                    engineData.vvcRpmArray(col) = newValue
                Else
                    frmMain.myMsgBox("RPM axis must be increasing", myMsgBoxType.Ok)
                End If
            Case LOAD_GRID
                testFlag = False
                Select Case engineData.vvcLoadType
                    Case 0
                        setLoadValue = PercentToEcuUnits(newValue)
                    Case 1
                        setLoadValue = PressureToEcuUnits(newValue)
                    Case Else
                        MsgBox("adjustData Error")
                End Select
                ' With load breakpoints 100, 80, 60 in ECU units in rows 0 to 2, row 1 accepts 70
                ' but refuses 90.
                If row = loadSize Then
                    If setLoadValue < engineData.vvcLoadArray(row - 1) Then
                        testFlag = True
                    End If
                ElseIf row = 0 Then
                    If setLoadValue > engineData.vvcLoadArray(row + 1) Then
                        testFlag = True
                    End If
                ElseIf (setLoadValue > engineData.vvcLoadArray(row + 1)) And _
                    (setLoadValue < engineData.vvcLoadArray(row - 1)) Then
                    testFlag = True
                End If
                If testFlag = True OrElse skipCheckFlag = True Then
                    engineData.vvcLoadArray(row) = setLoadValue
                Else
                    frmMain.myMsgBox("Load axis must be decreasing", myMsgBoxType.Ok)
                End If
            Case ANGLE_0_GRID
                vvcIndex = 0
            Case ANGLE_1_GRID
                vvcIndex = 1
            Case ANGLE_2_GRID
                vvcIndex = 2
            Case ANGLE_3_GRID
                vvcIndex = 3
        End Select
        If vvcIndex <> -1 Then
            If newValue > 255 Then
                newValue = 255
            End If
            If newValue < 0 Then
                newValue = 0
            End If
            engineData.vvcStruct(vvcIndex).angleArray(col, row) = newValue
        End If

    End Sub
    ''' <summary>
    ''' True when any cam's enable byte is above zero.
    ''' </summary>
    Private Function isVvcEnabled() As Boolean
        Dim index As Integer
        Dim vvcEnable As Boolean
        vvcEnable = False
        For index = 0 To UBound(engineData.vvcStruct)
            If engineData.vvcStruct(index).enable > 0 Then vvcEnable = True
        Next index
        Return vvcEnable
    End Function
    ''' <summary>
    ''' Stores the checkbox as 1 or 0 in the cam's enable byte and recolours the grids only when
    ''' that byte changes; events during setup are ignored.
    ''' </summary>
    Private Sub enableCheckChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim tableIndex As Integer
        Dim tempByte As Byte
        Dim adjustError As Boolean = False

        tableIndex = sender.Tag
        If setupFlag = False Then

            If myEnable(tableIndex).Checked = True Then
                tempByte = 1
            Else
                tempByte = 0
            End If
            If engineData.vvcStruct(tableIndex).enable <> tempByte Then
                engineData.vvcStruct(tableIndex).enable = tempByte
                setupEnables()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Auto-fill controls: index 0 is the Max box and the Load Axis button, index 1 the Min box and
    ''' the RPM Axis button.
    ''' </summary>
    Dim afFrame As MyFrameBox
    Dim afButton(2) As Button
    Dim afLabel(2) As Label
    Dim afText(2) As MyTextBox

    ''' <summary>
    ''' Creates the auto-fill frame with Max and Min boxes, defaulting to 100.0 and 0.0 with
    ''' myMaxValue and myMinValue of 30000 and -30000, and two buttons whose Tag tells afbuttonClick
    ''' which axis to fill. Controls inside the frame are placed here; the frame itself is placed by
    ''' moveWindow.
    ''' </summary>
    Private Sub setupAutoFill()

        ' Setup the buttons 
        afFrame = New MyFrameBox
        Me.Controls.Add(afFrame)
        Debug.Print("setupautofil")
        afFrame.Text = "Auto Fill"
        For buttonIndex = 0 To 1
            afButton(buttonIndex) = New Button
            afFrame.Controls.Add(afButton(buttonIndex))

            afButton(buttonIndex).AutoSize = True
            afButton(buttonIndex).Font = New Font("Arial", fontSize8, FontStyle.Regular)
            afButton(buttonIndex).Tag = buttonIndex
            AddHandler afButton(buttonIndex).Click, AddressOf afbuttonClick
            afText(buttonIndex) = New MyTextBox
            afFrame.Controls.Add(afText(buttonIndex))
            afText(buttonIndex).Font = New Font("Arial", fontSize8, FontStyle.Regular)
            afText(buttonIndex).TextAlign = HorizontalAlignment.Center
            afText(buttonIndex).myMaxValue = 30000
            afText(buttonIndex).myMinValue = -30000
            afLabel(buttonIndex) = New Label
            afFrame.Controls.Add(afLabel(buttonIndex))
            afLabel(buttonIndex).AutoSize = True
            afLabel(buttonIndex).Font = New Font("Arial", fontSize8, FontStyle.Regular)
        Next buttonIndex
        afLabel(0).Text = "Max"
        afLabel(1).Text = "Min"
        afButton(0).Text = "Load Axis"
        afButton(1).Text = "RPM Axis"
        afButton(0).Width = 40
        afButton(1).Width = 40
        afText(0).Width = 65
        afText(1).Width = 65
        afText(0).Text = "100.0"
        afText(1).Text = "0.0"
        With afLabel(0)
            .Location = New Point(10, 15)
        End With
        With afLabel(1)
            .Location = New Point(10, 40)
        End With
        With afButton(0)
            .Location = New Point(10, 60)
        End With
        With afButton(1)
            .Location = New Point(afButton(0).Right + 10, 60)

        End With
        With afText(0)
            .Location = New Point(60, 15 - LabelToTextBoxOffset)
        End With
        With afText(1)
            .Location = New Point(60, 40 - LabelToTextBoxOffset)
        End With
    End Sub

    ''' <summary>
    ''' Fills an axis with eight evenly spaced values between Min and Max, refusing when Min is not
    ''' below Max. The load axis runs from Max at row 0 down to Min at row 7: Max 100 and Min 0 give
    ''' a step of -100 / 7, about -14.29, so row 1 is about 85.71. The RPM axis runs from Min at
    ''' column 0 up to Max at column 7: Min 1000 and Max 8000 give 1000, 2000 up to 8000. Order
    ''' checks are skipped, but the RPM clamp to 0 to 30000 still applies.
    ''' </summary>
    Private Sub afbuttonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim index As Integer
        Dim increment As Single
        Dim buttonNumber As Integer
        Dim minValue As Single
        Dim newValue As Single
        Dim maxValue As Single
        Dim maxIndex As Integer
        Dim startIndex As Integer
        Dim flag As Boolean

        buttonNumber = sender.Tag
        minValue = Convert.ToSingle(afText(1).SingleValue)
        maxValue = Convert.ToSingle(afText(0).SingleValue)
        If minValue < maxValue Then
            Debug.Print("Min = " & minValue)
            Debug.Print("Max = " & maxValue)
            If buttonNumber = 0 Then
                maxIndex = 7
                minValue = minValue
                maxValue = maxValue
                increment = (minValue - maxValue) / maxIndex
                For index = 0 To 7
                    newValue = maxValue + increment * index
                    adjustData(newValue, 0, index, LOAD_GRID, True)
                Next index

            Else
                maxIndex = 7
                maxValue = maxValue
                minValue = minValue
                increment = (maxValue - minValue) / maxIndex
                For index = 0 To 7
                    newValue = minValue + increment * index
                    adjustData(newValue, index, 0, RPM_GRID, True)
                Next index
            End If
            loadData()
        Else
            frmMain.myMsgBox("min must be less than max", myMsgBoxType.Ok)
        End If
    End Sub

    ''' <summary>
    ''' Indexed cam * 4 + source cam, matching setupMapping and mappingButtonCheckedChanged.
    ''' </summary>
    Dim mappingButton(15) As RadioButton
    ''' <summary>
    ''' For each cam, checks the button of the cam whose settings it uses: mapping 2 on cam 1 checks
    ''' button 1 * 4 + 2 = 6. A mapping outside 0 to 3 leaves that group as it was.
    ''' </summary>
    Private Sub setupMapping()
        Dim startIndex As Integer

        For index = 0 To 3
            startIndex = index * 4
            Select Case engineData.vvcStruct(index).mapping
                Case 0
                    mappingButton(startIndex).Checked = True
                Case 1
                    mappingButton(startIndex + 1).Checked = True
                Case 2
                    mappingButton(startIndex + 2).Checked = True
                Case 3
                    mappingButton(startIndex + 3).Checked = True
            End Select
        Next index


    End Sub
    ''' <summary>
    ''' Rebuilds the whole mapping from the checked states of all sixteen buttons rather than from
    ''' sender, using 255 for a cam with no choice yet. The mapping is stored and applied only when
    ''' every cam has a checked button, so events raised while any group has none leave engineData
    ''' alone.
    ''' </summary>
    Private Sub mappingButtonCheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim newSettings(3) As Byte
        Dim ok As Boolean

        For index = 0 To 3
            newSettings(index) = 255
        Next index
        For index1 = 0 To 3
            For index2 = 0 To 3
                If mappingButton(index1 * 4 + index2).Checked = True Then
                    newSettings(index1) = index2
                End If
            Next index2
        Next index1
        ok = True
        If newSettings(0) = 255 Then
            ok = False
        End If
        If newSettings(1) = 255 Then
            ok = False
        End If
        If newSettings(2) = 255 Then
            ok = False
        End If
        If newSettings(3) = 255 Then
            ok = False
        End If
        If ok = True Then
            For index = 0 To 3
                engineData.vvcStruct(index).mapping = newSettings(index)
            Next index
            updateMapping()
        End If
    End Sub
    Private Sub updateMapping()
        Dim sourceIndex As Integer
        Dim rpmIndex As Integer
        Dim loadIndex As Integer
        For index = 0 To 3
            If engineData.vvcStruct(index).mapping <> index Then
                sourceIndex = index
                For rpmIndex = 0 To 7
                    For loadIndex = 0 To 7
                        engineData.vvcStruct(sourceIndex).angleArray(rpmIndex, loadIndex) = _
                            engineData.vvcStruct(engineData.vvcStruct(index).mapping).angleArray(rpmIndex, loadIndex)
                    Next loadIndex
                Next rpmIndex

                engineData.vvcStruct(sourceIndex).gainP = engineData.vvcStruct(engineData.vvcStruct(index).mapping).gainP
                engineData.vvcStruct(sourceIndex).gainI = engineData.vvcStruct(engineData.vvcStruct(index).mapping).gainI
                engineData.vvcStruct(sourceIndex).maxPwm = engineData.vvcStruct(engineData.vvcStruct(index).mapping).maxPwm

            End If
        Next index

        ' The reload shows the copied values and re-runs setupMapping, whose buttons already
        ' match.
        loadData()

    End Sub


    ''' <summary>
    ''' On leaving a gain box, stores its value for the cam and setting decoded from the box's Tag
    ''' (cam = index mod 4; 0 to 3 gain P, 4 to 7 gain I, 8 to 11 max PWM) and reloads the form,
    ''' which reformats the box from the stored value.
    ''' </summary>
    Private Sub myGainTextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim index As Integer
        Dim setPointValue As Single
        Dim adjustFlag As Boolean

        If setupFlag = False Then
            index = sender.Tag
            setPointValue = Convert.ToSingle(myGainText(index).SingleValue)
            Select Case index
                Case 0, 1, 2, 3
                    adjustFlag = adjustGain(index, 0, setPointValue)
                Case 4, 5, 6, 7
                    adjustFlag = adjustGain(index - 4, 1, setPointValue)
                Case 8, 9, 10, 11
                    adjustFlag = adjustGain(index - 8, 2, setPointValue)
                Case 12, 13, 14, 15
                    adjustFlag = adjustGain(index - 12, 3, setPointValue)
            End Select
            loadData()
        End If
    End Sub
    ''' <summary>
    ''' Writes one setting for cam index only when it differs from the stored one. Gains are
    ''' converted to a 16-bit whole number with Visual Basic rounding, so 12.6 is stored as 13,
    ''' while max PWM goes through PwmToEcuUnits into a byte.
    ''' </summary>
    Private Function adjustGain(ByVal index As Integer, ByVal channel As Integer, ByVal value As Single) As Boolean
        Dim setValue As Int16
        Dim setByteValue As Byte
        Dim returnValue As Boolean
        Dim forceUpdateFlag As Boolean

        returnValue = False
        setValue = value
        Select Case channel
            Case 0
                If setValue <> engineData.vvcStruct(index).gainP Then
                    engineData.vvcStruct(index).gainP = setValue
                    returnValue = True
                End If
            Case 1
                If setValue <> engineData.vvcStruct(index).gainI Then
                    engineData.vvcStruct(index).gainI = setValue
                    returnValue = True
                End If
            Case 2
                setByteValue = PwmToEcuUnits(value)
                If setByteValue <> engineData.vvcStruct(index).maxPwm Then
                    engineData.vvcStruct(index).maxPwm = setByteValue
                    returnValue = True
                End If
        End Select

    End Function
End Class
