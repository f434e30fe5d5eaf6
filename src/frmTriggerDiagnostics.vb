' Shows a captured trigger-diagnostics record as a stack of strip charts beside a grid whose rows
' name each signal and show its value under two cursors. A capture fetched over Ethernet (GetData)
' or read from a .peDiag file (readTheData) lands in graphData.yRaw, 24 channels per sample.
' reDrawGraph then runs hidePlots, MoveGrid, FindMaxMin, ScalePlot and updateText in that order,
' and the Paint handler draws traces and cursors from the scaled xData/yData. Mouse drags, arrow
' keys and the zoom commands only move indexMin/indexMax and the two cursor indexes, then redraw.
' setupFinishedFlag holds back redraws until the constructor finishes, and armedType makes a
' capture wait for an auto-trigger condition that checkForAutoStart tests.
Imports System.Math

Public Class frmTriggerDiagnostics
    ''' <summary>
    ''' Cursor A is drawn in red and its grid header cell uses the same colour, so the pen and the
    ''' header stay in step; cursor B's blue is paired the same way.
    ''' </summary>
    Dim cursorAColor As Color = Color.Red
    Dim cursorAPen As New Pen(cursorAColor, 1)
    Dim cursorBColor As Color = Color.Blue
    Dim cursorBPen As New Pen(cursorBColor, 1)
    ''' <summary>
    ''' Takes the form's back colour as it stands when fields are initialised, before SetupFrame
    ''' sets the form to plotBackgroundColor, so the grid cells keep the ordinary window colour
    ''' while the plot area goes dark.
    ''' </summary>
    Dim gridBackgroundColor As Color = BackColor '2006-07-20
    Dim gridColor As Color = Color.Black
    Dim plotBackgroundColor As Color = Color.Black
    Dim plotLineColor As Color = Color.LimeGreen
    Dim plotLinePen As New Pen(plotLineColor, 1)
    Dim plotGridColor As Color = Color.LightGreen
    ''' <summary>
    ''' Dotted pen (its dash style is set in SetupFrame) for the separator lines drawn across the
    ''' plot area under each visible row.
    ''' </summary>
    Dim plotGridPen As New Pen(plotGridColor, 0.1)
    ''' <summary>
    ''' Slot of this form in frmGlobal.saveWindow, where its position, size, state and open flag are
    ''' kept; the same number 8 is written to frmGlobal.windowWithFocus on activation.
    ''' </summary>
    Dim windowNumber As Integer
    ''' <summary>
    ''' False until the constructor has finished; reDrawGraph, DrawGraph, MoveGrid's layout block
    ''' and the checkbox, scroll and menu handlers do nothing while it is False, so events raised
    ''' while controls are being built cannot draw from half-made state.
    ''' </summary>
    Dim setupFinishedFlag As Boolean
    ''' <summary>
    ''' Set while hidePlots changes row visibility and heights, so Grid_RowHeightChanged does not
    ''' start a nested redraw from inside it.
    ''' </summary>
    Dim hidingPlotsFlag As Boolean
    Dim zoomButton, unZoomButton, getButton, redrawButton, saveButton As Button, readButton, extractButton As Button
    ''' <summary>
    ''' armedCounter counts checkForAutoStart calls without a trigger hit; updateArmButton resets
    ''' it, and more than 100 misses gives up the armed capture.
    ''' </summary>
    Dim armButton As Button, armedCounter As Short
    ''' <summary>
    ''' Nonzero asks the next capture for pulse-width data (passed to StartDiagnostics as a
    ''' Boolean), relabels channel 23 as TBT instead of RPM in the grid and CSV, and is stored in
    ''' version 3 files.
    ''' </summary>
    Public capturePulseWidth As Byte
    ''' <summary>
    ''' One of the ARMED_TYPE_ values; while it is not ARMED_TYPE_NONE, GetData does not restart
    ''' diagnostics and does call unWrapDiagnosticsArray, and checkForAutoStart watches for the
    ''' matching condition.
    ''' </summary>
    Public armedType As Byte

    ''' <summary>
    ''' Arm modes passed as the third argument of frmEthernet.StartDiagnostics and kept in
    ''' armedType; zero means a plain capture that GetData starts itself.
    ''' </summary>
    Const ARMED_TYPE_NONE As Integer = 0
    Const ARMED_TYPE_RPM As Integer = 1
    Const ARMED_TYPE_CRANK_ERROR As Integer = 2
    Const ARMED_TYPE_CRANK_SYNC As Integer = 3

    ' Sample rates as stored in zeroRpmSampleRate/validRpmSampleRate (menu items 1, 2, 3).
    Const sampleRateHigh As Byte = 0
    Const sampleRateMedium As Byte = 1
    Const sampleRateLow As Byte = 2
    ' Sensor types, peak and polarity as stored in engineData.
    Const syncSensorTypeNone As Integer = SYNC_SENSOR_NOT_USED
    Const syncSensorTypeMag As Integer = SYNC_SENSOR_TWO_WIRE
    Const syncSensorTypePulse2Sync As Integer = SYNC_SENSOR_PULSE_2_SYNC
    Const triggerSensorTypeMag As Integer = TRIGGER_SENSOR_TWO_WIRE
    Const triggerPeakTypeHigh As Byte = 0
    Const syncPeakTypeHigh As Byte = 0
    Const triggerPolarityFalling As Byte = 0
    Const syncPolarityFalling As Byte = 0
    Const run2SyncDisabled As Byte = 0
    Const smartCoilEnableOff As Byte = 0
    ' Rows for injectors 1 to 8 and coils 1 to 8.
    Const maxNumberOfInjectors As Integer = 8
    Const maxNumberOfCoils As Integer = 8

    ''' <summary>
    ''' Two checkboxes tagged 0 and 1 for injectors and coils; they are created hidden, and a change
    ''' only triggers a redraw, since hidePlots reads the hide menu items rather than these boxes.
    ''' </summary>
    Dim hideCheckBox(1) As CheckBox
    Dim drawGraphFlag As Boolean

    '========================================================
    Dim label1 As Label
    Dim label2 As Label
    Dim label3 As Label
    Dim label4 As Label
    Dim label5 As Label
    Dim armLabel As Label
    Dim label1Offset(1), label2Offset(1) As Single
    Dim graphX(2048) As Single 'index

    Dim graphY(2048, 2) As Single

    ''' <summary>
    ''' Holds the whole capture: xRaw/yRaw are the sample index and the 24 channel values,
    ''' xData/yData the matching screen coordinates, indexMin/indexMax the visible sample range,
    ''' cursorAIndex/cursorBIndex the cursor samples, plus per-channel axis limits and window
    ''' rectangles.
    ''' </summary>
    Dim graphData As graphType
    ''' <summary>
    ''' Screen x of the mouse while a cursor is dragged; DrawGraph draws the dragged cursor here
    ''' instead of at its sample position.
    ''' </summary>
    Dim mouseX, mouseY As Single
    Dim mouseDownFlag As Boolean
    ''' <summary>
    ''' Screen x where cursor A was last drawn; PlotMouseDown hit-tests against it and AdjustCursor
    ''' turns it back into a sample index.
    ''' </summary>
    Dim cursorAx As Single
    Dim moveCursorAFlag As Boolean
    ''' <summary>
    ''' Same role for cursor B.
    ''' </summary>
    Dim cursorBx As Single
    Dim moveCursorBFlag As Boolean
    ''' <summary>
    ''' True from a mouse press away from both cursors until release; mouse moves then pan the view.
    ''' </summary>
    Dim movePlotFlag As Boolean
    Dim plotX1, plotX2 As Integer
    Dim myCheckBox(10) As CheckBox
    ''' <summary>
    ''' Time per sample, which updateText and the CSV export treat as milliseconds; the value 1 (set
    ''' by the constructor and for files older than version 2) makes updateText report intervals as
    ''' a sample count.
    ''' </summary>
    Dim deltaTime As Single
    ''' <summary>
    ''' Counts Timer1 ticks so the first tick can be skipped.
    ''' </summary>
    Dim tmpCounter As Long

    ''' <summary>
    ''' panStart is the mouse x at the last pan step and panDistance the pixels moved since then;
    ''' pan turns that distance into a sample shift.
    ''' </summary>
    Public panStart As Integer
    Public panDistance As Single

    '---------------------------------------------------------
    Private myNumberOfInjectors As Byte
    Private myNumberOfCoils As Byte
    Private mySyncSensorType As Byte
    ''' <summary>
    ''' Settings summary built by createInfoText before a capture and saved with the file;
    ''' readTheData replaces it with the file's own text.
    ''' </summary>
    Private infoText As String
    ''' <summary>
    ''' Set by Timer3's tick to end GetData's wait loop.
    ''' </summary>
    Dim waitForDelayFlag As Boolean
    ''' <summary>
    ''' Cursor caption texts built by updateText and shown by DrawGraph in label1/label2; B gets an
    ''' angle text only for super users with a timed capture under 1000 ms.
    ''' </summary>
    Dim myLabelStrA, myLabelStrB As String

    ''' <summary>
    ''' Builds all controls with setupFinishedFlag False so no handler redraws during setup, then
    ''' opens the first view on samples 500 to 600 with cursor A at 500 and cursor B at 600.
    ''' </summary>
    Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        setupFinishedFlag = False

        ' Double buffering avoids flicker, since every cursor move or pan step repaints the whole
        ' form through Refresh.
        DoubleBuffered = True
        SetStyle(ControlStyles.DoubleBuffer, True)
        SetStyle(ControlStyles.AllPaintingInWmPaint, True)

        SetupFrame()

        Text = "Trigger Diagnostics"
        windowNumber = 8
        ' From here on resize, scroll and row-height events redraw the graph.
        setupFinishedFlag = True

        graphData.indexMin = 500
        graphData.indexMax = 600
        graphData.indexOffset = 0
        graphData.cursorBIndex = 600
        graphData.cursorAIndex = 500

        deltaTime = 1

        menuZoomIn.ShortcutKeyDisplayString = "+"
        menuZoomOut.ShortcutKeyDisplayString = "-"
        menuMoveA.ShortcutKeyDisplayString = "Arrow or drag with mouse"
        menuMoveB.ShortcutKeyDisplayString = "Shift arrow or drag with mouse"

        ' Runs after SetupFrame's LoadGraphicsData has sized graphData, so it overwrites whatever
        ' was loaded with a flat zero trace.
        LoadDebugData()

        capturePulseWidth = 0
    End Sub
    '----------------------------------------------------------
    '----------------------------------------------------------
    '----------------------------------------------------------
    Private Sub LoadDebugData()
        Dim row, column As Integer

        ' Zeroes every channel of every sample and sets xRaw(i) = i, using the bounds the arrays
        ' already have, so LoadGraphicsData must have dimensioned them first.
        For row = 0 To UBound(graphData.yRaw, 1)
            graphData.xRaw(row) = row
            For column = 0 To UBound(graphData.yRaw, 2)
                graphData.yRaw(row, column) = 0
            Next
        Next
    End Sub

    '*******************************************************
    '*******************************************************
    '*******************************************************
    Private Sub frmActivated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' Activation marks this window as focused (8), reapplies the fixed row sizes and row
        ' visibility, then syncs the sample-rate menus with the stored rates.
        Dim index1, index2 As Byte

        '2015-04-17 -------------------
        frmGlobal.windowWithFocus = 8
        '2015-04-17 -------------------
        setupPlots()

        ' Ticks the menu item matching the stored zero-RPM rate; a stored value outside 0 to 2 is
        ' reset to medium (1) and that item ticked.
        Select Case frmGlobal.zeroRpmSampleRate
            Case sampleRateHigh
                menuZeroRpmRate1.Checked = True
            Case sampleRateMedium
                menuZeroRpmRate2.Checked = True
            Case sampleRateLow
                menuZeroRpmRate3.Checked = True
            Case Else
                menuZeroRpmRate2.Checked = True
                frmGlobal.zeroRpmSampleRate = sampleRateMedium
        End Select

        ' Same rule for the valid-RPM rate.
        Select Case frmGlobal.validRpmSampleRate
            Case sampleRateHigh
                menuValidRpmRate1.Checked = True
            Case sampleRateMedium
                menuValidRpmRate2.Checked = True
            Case sampleRateLow
                menuValidRpmRate3.Checked = True
            Case Else
                menuValidRpmRate2.Checked = True
                frmGlobal.validRpmSampleRate = sampleRateMedium
        End Select

    End Sub
    ''' <summary>
    ''' Clears the focus marker set on activation.
    ''' </summary>
    Private Sub frmDeactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        '2015-04-17 -------------------
        frmGlobal.windowWithFocus = 0
        '2015-04-17 -------------------
    End Sub
    Private Sub frmFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' Only a close by the user marks the window closed for the next session; closes for other
        ' reasons, such as the application exiting, leave it marked open.
        If e.CloseReason = CloseReason.UserClosing Then
            frmGlobal.saveWindow(windowNumber).open = False
        End If
        'Save whether window is Normal, Maximized or Minimized
        frmGlobal.saveWindow(windowNumber).windowState = Me.WindowState    '2015-01-31

        ' With overrideDisposeFlag set the close is cancelled and the form only hidden, so its
        ' captured data and settings remain and it can be shown again.
        If frmGlobal.overrideDisposeFlag Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub
    '*******************************************************
    '*******************************************************
    '*******************************************************
    Private Sub SetupFrame()
        ' Creates the toolbar buttons, checkboxes, labels and the signal grid in code. The buttons
        ' are all created hidden and their work is reached through the menus, which call the same
        ' methods. SetupFrame ends with setupPlots and LoadGraphicsData, so the grid rows and the
        ' graphData arrays exist before the constructor sets the first view.
        Dim bytes As Integer

        getButton = New Button
        getButton.Text = "Get"
        getButton.AutoSize = True
        TopPanel.Controls.Add(getButton)
        AddHandler getButton.Click, AddressOf getButtonClick
        getButton.Visible = False

        zoomButton = New Button
        zoomButton.Text = "Zoom In"
        zoomButton.AutoSize = True
        TopPanel.Controls.Add(zoomButton)
        AddHandler zoomButton.Click, AddressOf zoomButtonClick
        zoomButton.Visible = False

        unZoomButton = New Button
        unZoomButton.Text = "Zoom Out"
        unZoomButton.AutoSize = True
        TopPanel.Controls.Add(unZoomButton)
        AddHandler unZoomButton.Click, AddressOf unZoomButtonClick
        unZoomButton.Visible = False

        redrawButton = New Button
        redrawButton.Text = "Redraw"
        redrawButton.AutoSize = True
        TopPanel.Controls.Add(redrawButton)
        AddHandler redrawButton.Click, AddressOf redrawButtonClick
        redrawButton.Visible = False

        saveButton = New Button
        saveButton.Text = "Save to File"
        saveButton.AutoSize = True
        TopPanel.Controls.Add(saveButton)
        AddHandler saveButton.Click, AddressOf saveButtonClick
        saveButton.Visible = False

        extractButton = New Button
        extractButton.Text = "Extract Analog Data"
        extractButton.AutoSize = True
        TopPanel.Controls.Add(extractButton)
        AddHandler extractButton.Click, AddressOf extractButtonClick
        extractButton.Visible = False

        ' Has no click handler; updateArmButton and checkForAutoStart only change its text and
        ' enabled state.
        armButton = New Button
        armButton.Text = "Auto Trigger"
        armButton.AutoSize = True
        TopPanel.Controls.Add(armButton)  '2014-11-29
        armedCounter = 0
        armButton.Visible = False

        readButton = New Button
        readButton.Text = "Read from File"
        readButton.AutoSize = True
        TopPanel.Controls.Add(readButton)
        AddHandler readButton.Click, AddressOf readButtonClick
        readButton.Visible = False

        ' Tag holds 0 for the injector box and 1 for the coil box.
        For bytes = 0 To 1
            hideCheckBox(bytes) = New CheckBox
            hideCheckBox(bytes).AutoSize = True
            TopPanel.Controls.Add(hideCheckBox(bytes))
            hideCheckBox(bytes).Tag = bytes
            AddHandler hideCheckBox(bytes).CheckedChanged, AddressOf hideCheckBoxCheckChanged
        Next
        hideCheckBox(0).Text = "Hide Injectors"
        hideCheckBox(1).Text = "Hide Coils"
        hideCheckBox(0).Visible = False
        hideCheckBox(1).Visible = False

        plotGridPen.DashStyle = Drawing2D.DashStyle.Dot

        ' Shows the armed search state at the top of the plot area; DrawGraph centres it between
        ' the grid and the right panel on each paint.
        armLabel = New Label
        Me.Controls.Add(armLabel)
        With armLabel
            .Visible = True
            .AutoSize = True
            .ForeColor = Color.White
            .BackColor = plotBackgroundColor
            .Font = New Font("Arial", fontSize9, FontStyle.Regular)
            .Text = ""
        End With

        ' label1 and label2 are the cursor A and B captions; DrawGraph fills them from
        ' myLabelStrA/B and places label1 at the grid's right edge and label2 against the right
        ' panel.
        label1 = New Label
        Me.Controls.Add(label1)
        With label1
            .Visible = True
            .AutoSize = True
            .ForeColor = Color.White
            .BackColor = plotBackgroundColor
            .Font = New Font("Arial", fontSize9, FontStyle.Regular)
            .Text = "A"
        End With
        label1Offset(0) = -6.8
        label1Offset(1) = -19.56
        label2Offset(0) = -6.8
        label2Offset(1) = -19.56
        label2 = New Label
        Me.Controls.Add(label2)
        With label2
            .Visible = True
            .AutoSize = True
            .ForeColor = Color.White
            .BackColor = plotBackgroundColor
            .Font = New Font("Arial", fontSize9, FontStyle.Regular)
            .Text = "B"
        End With
        label4 = New Label
        TopPanel.Controls.Add(label4)
        With label4
            .Visible = True
            .AutoSize = True   '2007-02-11 

            .Text = "Interval A->B:       "
        End With
        ' Shows infoText (and the file name after a read) in FillPanel below the grid, in a
        ' fixed-pitch font so the padEnd columns line up.
        label3 = New Label
        FillPanel.Controls.Add(label3)
        With label3
            .Font = New Font("Courier New", fontSize8, FontStyle.Bold)
            .AutoSize = True
            .Visible = True
            .Text = ""
        End With
        label5 = New Label
        TopPanel.Controls.Add(label5)
        With label5
            .Visible = True
            .AutoSize = True   '2007-02-11 
            .Text = "Drag cursors with mouse to move." & vbCrLf & _
                    "Arrow to move Cursor A, shift-Arrow to move Cursor B"
            .Visible = False
        End With
        label4.Visible = False
        ' Each scroll step hides one more leading visible row in hidePlots; GetData widens the
        ' maximum to fit the capture's row count.
        With VScrollBar1
            .Minimum = 0
            .Maximum = 15
            .SmallChange = 1
            .LargeChange = 1
            .Value = 0
        End With
        ' Row 0 is the header; rows 1 to 24 line up with data channels 0 to 23 (row = channel +
        ' 1), which ScalePlot, DrawGraph and updateText depend on. Rows 7 to 14 are injectors 1 to
        ' 8 and rows 15 to 22 coils 1 to 8, matching the offsets 6 and 14 in hidePlots.
        With Grid
            Dim rows, columns As Integer

            .RowCount = 25
            .ColumnCount = 3
            .Item(0, 0).Value = "Signal"
            .Item(1, 0).Value = "Cursor" & vbCrLf & "A"
            .Item(1, 0).Style.WrapMode = DataGridViewTriState.True
            .Item(2, 0).Value = "Cursor" & vbCrLf & "B"
            .Item(2, 0).Style.WrapMode = DataGridViewTriState.True
            .Item(0, 1).Value = "Trigger" & vbCrLf & "Analog"
            .Item(0, 1).Style.WrapMode = DataGridViewTriState.True
            .Item(0, 2).Value = "Trigger"
            .Item(0, 3).Value = "Trigger Error"
            .Item(0, 4).Value = "Sync" & vbCrLf & "Analog"
            .Item(0, 4).Style.WrapMode = DataGridViewTriState.True
            .Item(0, 5).Value = "Sync"
            .Item(0, 6).Value = "Sync Error"
            .Item(0, 7).Value = "Injector #1"
            .Item(0, 8).Value = "Injector #2"
            .Item(0, 9).Value = "Injector #3"
            .Item(0, 10).Value = "Injector #4"
            .Item(0, 11).Value = "Injector #5"
            .Item(0, 12).Value = "Injector #6"
            .Item(0, 13).Value = "Injector #7"
            .Item(0, 14).Value = "Injector #8"
            .Item(0, 15).Value = "Coil #1"
            .Item(0, 16).Value = "Coil #2"
            .Item(0, 17).Value = "Coil #3"
            .Item(0, 18).Value = "Coil #4"
            .Item(0, 19).Value = "Coil #5"
            .Item(0, 20).Value = "Coil #6"
            .Item(0, 21).Value = "Coil #7"
            .Item(0, 22).Value = "Coil #8"
            .Item(0, 23).Value = "Trigger" & vbCrLf & "Tooth"
            .Item(0, 23).Style.WrapMode = DataGridViewTriState.True
            .Item(0, 24).Value = "RPM"
            .Item(0, 24).Style.WrapMode = DataGridViewTriState.True

            ' Selection colours are set equal to the normal colours so a clicked cell shows no
            ' highlight.
            For columns = 0 To 2
                For rows = 0 To .RowCount - 1
                    .Item(columns, rows).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .Item(columns, rows).Style.ForeColor = gridColor
                    .Item(columns, rows).Style.BackColor = gridBackgroundColor
                    .Item(columns, rows).Style.Font = New Font("Arial", fontSize8, FontStyle.Bold)
                    .Item(columns, rows).Style.SelectionBackColor = .Item(columns, rows).Style.BackColor
                    .Item(columns, rows).Style.SelectionForeColor = .Item(columns, rows).Style.ForeColor
                Next
            Next

            .Item(2, 0).Style.ForeColor = cursorBColor
            .Item(2, 0).Style.SelectionForeColor = cursorBColor

            .Item(1, 0).Style.ForeColor = cursorAColor
            .Item(1, 0).Style.SelectionForeColor = cursorAColor

            setupPlots()
        End With
        ' The panels copy the form's original back colour first; only then is the form itself set
        ' to the plot background, which shows through as the dark plot area.
        TopPanel.BackColor = Me.BackColor
        LeftPanel.BackColor = Me.BackColor
        RightPanel.BackColor = Me.BackColor
        FillPanel.BackColor = Me.BackColor
        Me.BackColor = plotBackgroundColor

        ' Zero sync type and counts hide the sync, injector and coil rows until a capture or file
        ' supplies real values.
        mySyncSensorType = syncSensorTypeNone '2014-06-13
        myNumberOfCoils = 0 '2014-06-13
        myNumberOfInjectors = 0 '2014-06-13

        LoadGraphicsData()

    End Sub

    ''' <summary>
    ''' Resets the fixed column widths and the heights of the header, analog (90), digital (30) and
    ''' RPM (60) rows, then lets hidePlots decide which rows show.
    ''' </summary>
    Private Sub setupPlots()

        With Grid
            .Columns.Item(0).Width = 85
            .Columns.Item(1).Width = 50

            .Rows(0).Height = 30
            .Rows(1).Height = 90  '2014-11-19
            .Rows(2).Height = 30
            .Rows(3).Height = 30

            .Rows(23).Height = 90  '2014-11-19
            .Rows(24).Height = 60
        End With
        hidePlots()

    End Sub

    ''' <summary>
    ''' Decides which grid rows, and so which traces, are visible. Every row is shown first, then
    ''' rows are hidden by sensor type, channel counts and the hide menus, then the first
    ''' VScrollBar1.Value remaining rows below the header are hidden to scroll. For example, 4
    ''' injectors with hiding off shows rows 7 to 10 at height 30 and hides rows 11 to 14; a scroll
    ''' value of 2 then hides the first two visible rows from row 1 down.
    ''' </summary>
    Private Sub hidePlots()
        Dim hideCount As Integer
        Dim row As Integer
        Dim index As Integer
        Dim reLoop As Boolean
        Dim columns As Integer

        ' Row height changes below raise RowHeightChanged; this flag stops that handler from
        ' redrawing in the middle of this method.
        hidingPlotsFlag = True
        With Grid
            For row = 0 To .RowCount - 1
                .Rows(row).Visible = True
            Next
            ' Without a sync sensor the Sync Analog, Sync and Sync Error rows (4 to 6) are hidden
            ' at height 0; with one they get back their 90/30/30 heights.
            If mySyncSensorType = syncSensorTypeNone Then
                .Rows(4).Visible = False
                .Rows(4).Height = 0
                .Rows(5).Visible = False
                .Rows(5).Height = 0
                .Rows(6).Visible = False
                .Rows(6).Height = 0
            Else
                .Rows(4).Visible = True  '2014-11-19
                .Rows(4).Height = 90
                .Rows(5).Visible = True
                .Rows(5).Height = 30
                .Rows(6).Visible = True
                .Rows(6).Height = 30
            End If
            For index = 1 To myNumberOfInjectors
                If menuHideInjectors.Checked Then
                    .Rows(6 + index).Visible = False
                    .Rows(6 + index).Height = 0
                Else
                    .Rows(6 + index).Visible = True
                    .Rows(6 + index).Height = 30
                End If

            Next
            ' Rows past the capture's injector count are hidden whatever the menu says; the coil
            ' rows below follow the same rule.
            For index = myNumberOfInjectors + 1 To maxNumberOfInjectors
                .Rows(6 + index).Visible = False
                .Rows(6 + index).Height = 0
            Next
            For index = 1 To myNumberOfCoils
                If menuHideCoils.Checked Then
                    .Rows(14 + index).Visible = False
                    .Rows(14 + index).Height = 0
                Else
                    .Rows(14 + index).Visible = True
                    .Rows(14 + index).Height = 30
                End If

            Next
            For index = myNumberOfCoils + 1 To maxNumberOfCoils
                .Rows(14 + index).Visible = False
                .Rows(14 + index).Height = 0
            Next

            ' Scrolling: walks rows 1 onward and hides visible rows until VScrollBar1.Value of
            ' them are hidden; row 0 is not in the loop, so the header stays while data rows
            ' scroll off the top.
            hideCount = 0
            For index = 1 To .RowCount - 1
                If .Rows(index).Visible Then
                    If hideCount < VScrollBar1.Value Then
                        .Rows(index).Visible = False
                        hideCount += 1
                    End If
                End If
            Next

            ' If hiding and scrolling left no data row visible, the header row is hidden too.
            hideCount = 0
            For index = 1 To .RowCount - 1
                If .Rows(index).Visible Then hideCount += 1
            Next
            If .Rows(0).Visible Then
                If hideCount = 0 Then
                    .Rows(0).Visible = False
                End If
            End If
        End With
        ' The hide-injectors menu items are offered only when frmGlobal.ignitionOnlyFlag is False.
        If frmGlobal.ignitionOnlyFlag Then  '2014-11-18
            menuHideInjectors.Visible = False
            menuHideInjectors1.Visible = False
        Else
            menuHideInjectors.Visible = True
            menuHideInjectors1.Visible = True
        End If
        hidingPlotsFlag = False
    End Sub

    '*******************************************************
    '*******************************************************
    '*******************************************************
    Private Sub saveTheData()
        ' Writes the capture in the peDiag binary layout that readTheData parses: four check bytes
        ' (P, E, version 3, &H1A), sync type, injector count, coil count, deltaTime as a Single,
        ' capturePulseWidth, then the 24 channels of each sample, then xRaw, the info text and
        ' deltaTime again, zero-padded to 40000 bytes. frmMain.SaveDataToFile is then called with
        ' the same file name. The read side must stay byte-for-byte in step with this order.
        Dim channel, index As Integer
        Dim timeInMs As Long
        Dim newFileLength As Long
        Dim byteData As Byte
        Dim uintData As UInt16

        Dim sendFileName As String
        Dim fileInfo As System.IO.FileInfo
        Dim binaryOut As System.IO.BinaryWriter

        Dim saveFileDialog As New SaveFileDialog

        saveFileDialog.InitialDirectory = frmGlobal.directoryForPeDiag
        saveFileDialog.Filter = "peDiag Files (*.peDiag)|*.peDiag|All Files (*.*)|*.*"
        saveFileDialog.AddExtension = True
        If saveFileDialog.ShowDialog(Me) = DialogResult.OK Then
            ' An existing file is deleted first because FileInfo.OpenWrite opens without
            ' truncating, which would leave the tail of a longer old file behind the new data.
            If frmGlobal.FileExists(saveFileDialog.FileName) Then
                System.IO.File.Delete(saveFileDialog.FileName)
            End If
            'Get the file
            sendFileName = saveFileDialog.FileName
            'set a variable to hold the passed file info
            fileInfo = New System.IO.FileInfo(sendFileName)
            'store path to file
            frmGlobal.directoryForPeDiag = System.IO.Path.GetDirectoryName(sendFileName)
            'open the file
            binaryOut = New System.IO.BinaryWriter(fileInfo.OpenWrite)
            Try
                '---------------------------------------------
                byteData = Asc("P")
                binaryOut.Write(byteData) 'Check #1 for BELLETO Data file

                byteData = Asc("E")
                binaryOut.Write(byteData) 'Check #2 for BELLETO Data file

                ' Version 3 adds capturePulseWidth after deltaTime; readTheData accepts versions 2
                ' and 3 and reads that byte only for 3.
                byteData = 3
                binaryOut.Write(byteData) 'diagnostics file version number

                byteData = &H1A
                binaryOut.Write(byteData) 'Check #3 for BELLETO Data file

                'Make sure these data variables don't change size,
                'because reading into 0. Needs to be same format when read -------
                binaryOut.Write(mySyncSensorType)  '2014-11-19
                ' These header fields are Bytes, like the sync type just written, so BinaryWriter
                ' writes one byte each and readTheData reads them back with ReadByte.
                binaryOut.Write(myNumberOfInjectors)
                binaryOut.Write(myNumberOfCoils)
                binaryOut.Write(deltaTime)  '2014-01-25
                binaryOut.Write(capturePulseWidth)
                ' Each sample takes 31 bytes: channels 0 and 3 (the analog traces) as 4-byte
                ' Singles, channel 23 as a UInt16, and the other 21 channels as single bytes.
                ' CByte and CUShort round to the nearest whole number and throw OverflowException
                ' outside 0 to 255 and 0 to 65535, so those channels must hold values in that
                ' range.
                For index = 0 To UBound(graphData.yRaw, 1)
                    For channel = 0 To UBound(graphData.yRaw, 2)
                        If channel = 0 Or channel = 3 Then
                            binaryOut.Write(graphData.yRaw(index, channel))
                        ElseIf channel = 23 Then
                            uintData = CUShort(graphData.yRaw(index, channel))
                            binaryOut.Write(uintData) '2012-04-16
                        Else
                            byteData = CByte(graphData.yRaw(index, channel))
                            binaryOut.Write(byteData)
                        End If
                    Next
                Next
                ' xRaw follows as one 2-byte UInt16 per sample, bringing each sample to 33 bytes
                ' in all.
                For index = 0 To UBound(graphData.xRaw, 1)
                    uintData = CUShort(graphData.xRaw(index))
                    binaryOut.Write(uintData) '2012-04-16
                Next
                ' BinaryWriter.Write(String) prefixes the text with its length, which is what
                ' ReadString expects on the read side; a Nothing infoText is written as an empty
                ' string.
                binaryOut.Write(If(infoText, ""))
                binaryOut.Write(deltaTime)

                Dim fileLength As Long
                ' Pads with zero bytes from the current length up to 40000: a 30000-byte body gets
                ' 10000 zero bytes, while a body already at or past 40000 gets none. readTheData
                ' passes this same 40000 to frmMain.ReadDataFromFile.
                fileLength = binaryOut.BaseStream.Length
                byteData = 0
                ' Write out padded space
                For newFileLength = (fileLength + 1) To 40000

                    binaryOut.Write(byteData)

                Next
                ' Closing here flushes the data to disk before Finally disposes the writer and
                ' before SaveDataToFile is called on the same file name.
                binaryOut.Close()
                '---------------------------------------------
            Finally
                If Not binaryOut Is Nothing Then
                    CType(binaryOut, System.IDisposable).Dispose()
                End If
            End Try
            frmMain.SaveDataToFile(sendFileName, True, False)
        End If

    End Sub
    Private Sub saveButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        saveTheData()
    End Sub
    '*******************************************************
    '*******************************************************
    '*******************************************************
    Private Sub createInfoText()
        ' Builds infoText, a multi-line summary of the ECU's trigger, sync, fuel and ignition
        ' settings, only while frmGlobal.ecuOnline; otherwise it is emptied. padEnd pads each
        ' field to a fixed width (36, 25, 30 or 45) so the columns line up in label3's fixed-pitch
        ' font. GetData calls it just before fetching the capture, so the text describes the
        ' settings in force at capture time.
        Dim tab5 As String = "      "
        Dim cylOrderText, cylOffsetText As String
        Dim cylNumber, index As Integer
        Dim tmpString As String
        Dim msInMin As Double
        Dim tmpArray() As String

        If frmGlobal.ecuOnline Then
            infoText = ""

            infoText &= "Version: " & frmGlobal.p1VersionString
            If frmGlobal.singleProcessorFlag Then infoText &= " SP "

            infoText &= "   Serial Number: " & frmGlobal.myMacAddressNoDashes
            infoText &= "   IP Address: " & frmGlobal.myIpAddress

            ' Rates 0, 1 and 2 print as High, Medium and Low; any other value adds no word after
            ' the heading.
            infoText &= "   Zero RPM Sample Rate"
            Select Case frmGlobal.zeroRpmSampleRate
                Case sampleRateLow
                    infoText &= " Low"
                Case sampleRateMedium
                    infoText &= " Medium"
                Case sampleRateHigh
                    infoText &= " High"
            End Select

            infoText &= "   Valid RPM Sample Rate"
            Select Case frmGlobal.validRpmSampleRate
                Case sampleRateLow
                    infoText &= " Low"
                Case sampleRateMedium
                    infoText &= " Medium"
                Case sampleRateHigh
                    infoText &= " High"
            End Select

            infoText &= vbCrLf
            infoText &= vbCrLf
            infoText &= frmGlobal.padEnd("Trigger Sensor: " & _
                                         frmGlobal.triggerSensorTypeArray(frmGlobal.EngineData.triggerSensorType), 36)
            infoText &= frmGlobal.padEnd(frmGlobal.triggerWheelTypeArray(frmGlobal.EngineData.triggerWheelType), 25)
            ' A two-wire trigger sensor reports peak tracking and zero-crossing direction; any
            ' other sensor reports only edge polarity. A peak or polarity value above 0 prints as
            ' Checked.
            If frmGlobal.EngineData.triggerSensorType = triggerSensorTypeMag Then
                If frmGlobal.EngineData.triggerPeakType > triggerPeakTypeHigh Then
                    infoText &= frmGlobal.padEnd("Peak Track Low Checked", 30)
                Else
                    infoText &= frmGlobal.padEnd("Peak Track Low NOT Checked", 30)
                End If
                If frmGlobal.EngineData.triggerPolarityType > triggerPolarityFalling Then
                    infoText &= "Positive Going Zero Crossing Checked"
                Else
                    infoText &= "Positive Going Zero Crossing NOT Checked"
                End If
            Else
                If frmGlobal.EngineData.triggerPolarityType > triggerPolarityFalling Then
                    infoText &= "Rising Edge Checked"
                Else
                    infoText &= "Rising Edge NOT Checked"
                End If
            End If
            ' Gap sensitivity is printed only for the 12-1 and 36-1 wheels; a sensitivity value
            ' outside the four known ones adds nothing.
            If frmGlobal.EngineData.triggerWheelType = CRANK_WHEEL_TYPE_12_1 Or _
                    frmGlobal.EngineData.triggerWheelType = CRANK_WHEEL_TYPE_36_1 Then
                Select Case frmGlobal.EngineData.missingToothSensitivityType
                    Case MISSING_TOOTH_SENSITIVITY_NORMAL
                        infoText &= "  Gap Sensitivity Normal Level"
                    Case MISSING_TOOTH_SENSITIVITY_LOW_1
                        infoText &= "  Gap Sensitivity Low Level 1"
                    Case MISSING_TOOTH_SENSITIVITY_LOW_2
                        infoText &= "  Gap Sensitivity Low Level 2"
                    Case MISSING_TOOTH_SENSITIVITY_HIGH
                        infoText &= "  Gap Sensitivity High Level"
                End Select
            End If

            infoText &= vbCrLf  '2009-11-30
            infoText &= vbCrLf
            infoText &= frmGlobal.padEnd( _
                "Sync Sensor: " & frmGlobal.syncSensorTypeArray(frmGlobal.EngineData.syncSensorType), 36)
            ' The sync section stops after the sensor name when there is no sync sensor.
            ' Pulse-2-sync leaves out the pulse count and prints its channel and thresholds
            ' instead.
            If Not (frmGlobal.EngineData.syncSensorType = syncSensorTypeNone) Then
                If Not (frmGlobal.EngineData.syncSensorType = syncSensorTypePulse2Sync) Then
                    infoText &= frmGlobal.padEnd(frmGlobal.syncPulsesArray(frmGlobal.EngineData.syncPulsesType), 25)
                End If
                If frmGlobal.EngineData.syncSensorType = syncSensorTypeMag Then
                    If frmGlobal.EngineData.syncPeakType > syncPeakTypeHigh Then
                        infoText &= frmGlobal.padEnd("Peak Track Low Checked", 30)
                    Else
                        infoText &= frmGlobal.padEnd("Peak Track Low NOT Checked", 30)
                    End If
                    If frmGlobal.EngineData.syncPolarityType > syncPolarityFalling Then
                        infoText &= frmGlobal.padEnd("Positive Going Zero Crossing Checked", 45)
                    Else
                        infoText &= frmGlobal.padEnd("Positive Going Zero Crossing NOT Checked", 45)
                    End If
                ElseIf frmGlobal.EngineData.syncSensorType = syncSensorTypePulse2Sync Then
                    ' Channel 0 prints as MAP; channel n above 0 prints the name of analog channel
                    ' n - 1.
                    If frmGlobal.EngineData.pulse2syncChannel = 0 Then
                        infoText &= frmGlobal.padEnd("Channel MAP", 25) '2014-01-25
                    Else
                        infoText &= _
                            frmGlobal.padEnd("Channel" & frmGlobal.EngineData.analogChannelName(frmGlobal.EngineData.pulse2syncChannel - 1).nameString, 25) '2014-01-25
                    End If
                    infoText &= frmGlobal.padEnd("RPM " & frmGlobal.EngineData.pulse2SyncRpm.ToString("F0"), 30)
                    ' Stored values are scaled for display: delta divided by 1000 and percent by
                    ' 10, so a stored delta of 1500 shows as 1.50 and a percent of 125 as 12.5.
                    infoText &= frmGlobal.padEnd("Delta " & (frmGlobal.EngineData.pulse2SyncDelta / 1000).ToString("F2"), 25)
                    infoText &= frmGlobal.padEnd("Percent " & (frmGlobal.EngineData.pulse2SyncPercent / 10).ToString("F1"), 25)

                Else
                    If frmGlobal.EngineData.syncPolarityType > syncPolarityFalling Then
                        infoText &= frmGlobal.padEnd("Rising Edge Checked", 30)
                    Else
                        infoText &= frmGlobal.padEnd("Rising Edge NOT Checked", 30)
                    End If
                End If
                ' With run-2-sync off, the sync tooth is printed except for pulse-2-sync; with it
                ' on, pulse2SyncRpm is printed as the run-2-sync RPM.
                If frmGlobal.EngineData.run2SyncEnable = run2SyncDisabled Then  '2014-02-11
                    If Not (frmGlobal.EngineData.syncSensorType = syncSensorTypePulse2Sync) Then
                        infoText &= "Sync Tooth " & frmGlobal.EngineData.syncTooth
                    End If
                Else
                    infoText &= "Run-2-Sync Rpm " & frmGlobal.EngineData.pulse2SyncRpm.ToString("F0")
                End If
            End If

            infoText &= vbCrLf & vbCrLf
            infoText &= frmGlobal.padEnd("Fuel Type: " & _
                                         frmGlobal.injectionTypeArray(frmGlobal.EngineData.injectionType), 36)
            infoText &= frmGlobal.padEnd("Open Time " & frmGlobal.RealtimeData.fuel.cal.ToString("F2"), 25) '2014-01-30
            infoText &= frmGlobal.padEnd("Fuel Angle " & frmGlobal.RealtimeData.fuelAngle.ToString("F1"), 30) '2012-12-04
            ' computeFuelStatusString must run before fuelStatusString is read. A status that
            ' holds a line break starts on a new line; a single-line status continues the fuel
            ' line.
            frmGlobal.computeFuelStatusString()   '2015-04-08
            tmpString = frmGlobal.fuelStatusString
            If InStr(tmpString, vbCrLf) Then
                infoText &= vbCrLf & tmpString
            Else
                infoText &= tmpString
            End If

            infoText &= vbCrLf & vbCrLf
            infoText &= frmGlobal.padEnd("Ignition Type: " & frmGlobal.ignitionTypeArray(frmGlobal.EngineData.ignitionType), 36)
            infoText &= frmGlobal.padEnd("Angle " & frmGlobal.RealtimeData.ignition.cal.ToString("F1"), 25) '2014-01-30
            ' chargeTime is divided by 100 for display, so 350 shows as 3.50.
            infoText &= frmGlobal.padEnd("Charge Time " & (frmGlobal.RealtimeData.chargeTime / 100).ToString("F2"), 30) '2012-07-09
            If frmGlobal.EngineData.smartCoilEnable > smartCoilEnableOff Then infoText &= "Smart Coils     "
            tmpString = frmGlobal.computeIgnitionStatusString()
            If InStr(tmpString, vbCrLf) Then
                infoText &= vbCrLf & tmpString
            Else
                infoText &= tmpString
            End If

            infoText &= vbCrLf & vbCrLf
            ' Refreshes the cylinder count before the TDC rows are built; each cylinder adds a
            ' 5-wide column of tooth and offset angle.
            frmGlobal.computeNumberOfCoilsAndInjectors()
            cylOrderText = "TDC Tooth:    "
            cylOffsetText = "TDC Angle:    "
            For cylNumber = 0 To numberOfCoilsAndInjectors - 1
                cylOrderText &= frmGlobal.Pad(frmGlobal.EngineData.cylinderTooth(cylNumber), 5)
                cylOffsetText &= frmGlobal.Pad(frmGlobal.EngineData.cylinderOffsetAngle(cylNumber), 5)
            Next
            infoText &= vbCrLf & cylOrderText & vbCrLf & cylOffsetText
            ' For a wasted-spark system in the cycle reference frame, half the cylinder count of
            ' cylinder order entries is printed, in hex1 form.
            If (frmGlobal.EngineData.referenceFrame = REFERENCE_FRAME_CYCLE) And _
                    (frmGlobal.EngineData.ignitionType = IGNITION_SYSTEM_TYPE_WASTED_SPARK) Then
                infoText &= vbCrLf & "CylinderOrder:"
                For index = 0 To (frmGlobal.numberOfCoilsAndInjectors \ 2) - 1
                    infoText &= "   " & hex1(frmGlobal.EngineData.cylinderOrder(index))
                    Debug.Print(hex1(frmGlobal.EngineData.cylinderOrder(index)))
                Next
            End If
        Else
            infoText = ""
        End If
    End Sub

    '*******************************************************
    '*******************************************************
    '*******************************************************
    Private Sub readTheData()
        ' Reads a peDiag file written by saveTheData into graphData. The first four bytes must be
        ' 80, 69, any version byte, 26 (the P, E and &H1A check bytes); otherwise nothing more is
        ' read and a version message is shown. The sample loops use the bounds the arrays have
        ' now, so the file must hold the same sample count as the current capture buffers set by
        ' LoadGraphicsData.
        Dim channel, index, tmpInteger, newFileByteLength As Integer
        Dim uintData As UInt16
        Dim openFileDialog As New OpenFileDialog
        Dim sendFileName As String
        Dim fileInfo As System.IO.FileInfo
        Dim binaryIn As System.IO.BinaryReader
        Dim versionFile(3) As Byte
        Dim tmpComments As String
        Dim result As Boolean

        ' Pulse-width mode is cleared up front and set again only if a version 3 file carries a
        ' nonzero value.
        menuCapturePW.Checked = False
        capturePulseWidth = 0

        result = True
        openFileDialog.InitialDirectory = frmGlobal.directoryForPeDiag
        openFileDialog.Filter = "peDiag Files (*.peDiag)|*.peDiag|All Files (*.*)|*.*"
        If openFileDialog.ShowDialog(Me) = DialogResult.OK Then

            sendFileName = openFileDialog.FileName
            fileInfo = New System.IO.FileInfo(sendFileName)
            frmGlobal.directoryForPeDiag = System.IO.Path.GetDirectoryName(sendFileName)
            binaryIn = New System.IO.BinaryReader(fileInfo.OpenRead)
            Try
                For index = 0 To 3
                    versionFile(index) = binaryIn.ReadByte()
                Next
                If (versionFile(0) = 80) And (versionFile(1) = 69) And (versionFile(3) = 26) Then

                    mySyncSensorType = binaryIn.ReadByte()  '2014-11-19
                    myNumberOfInjectors = binaryIn.ReadByte()
                    myNumberOfCoils = binaryIn.ReadByte()
                    ' Versions 2 and 3 carry deltaTime, and version 3 also carries
                    ' capturePulseWidth. Any other version byte gets deltaTime 1, so intervals
                    ' show as sample counts.
                    If (versionFile(2) = 2) Or (versionFile(2) = 3) Then
                        deltaTime = binaryIn.ReadSingle()
                        If (versionFile(2) = 3) Then
                            capturePulseWidth = binaryIn.ReadByte

                            If capturePulseWidth > 0 Then menuCapturePW.Checked = True
                        End If
                    Else
                        deltaTime = 1
                    End If
                    'Make sure these data variables don't change size,
                    'because writing into 0. Needs to be same format when write ----
                    For index = 0 To UBound(graphData.yRaw, 1)
                        ' Mirrors the write loop: Single for channels 0 and 3, UInt16 for 23, Byte
                        ' for the rest; a change to one side must be made to the other.
                        For channel = 0 To UBound(graphData.yRaw, 2)
                            If channel = 0 Or channel = 3 Then
                                graphData.yRaw(index, channel) = binaryIn.ReadSingle()
                            ElseIf channel = 23 Then
                                graphData.yRaw(index, channel) = binaryIn.ReadUInt16
                            Else
                                graphData.yRaw(index, channel) = binaryIn.ReadByte
                            End If
                        Next
                    Next
                    For index = 0 To UBound(graphData.xRaw, 1)
                        graphData.xRaw(index) = binaryIn.ReadUInt16
                    Next

                    ' A missing or unreadable text block at the end is taken as empty, so the
                    ' samples still load.
                    Try

                        tmpComments = binaryIn.ReadString
                    Catch
                        tmpComments = ""
                    End Try
                    '--------------------------------
                    binaryIn.Close()
                    infoText = tmpComments
                    ' The label shows the file's own info text plus the file name, not the current
                    ' ECU settings.
                    label3.Text = infoText & vbCrLf & vbCrLf & "File: " & sendFileName
                Else
                    result = False
                End If
            Finally
                If Not binaryIn Is Nothing Then
                    CType(binaryIn, System.IDisposable).Dispose()
                End If
            End Try
            ' After a good read the view resets to all samples with the cursors at 5/16 and 11/16
            ' of the range; for indexMax 2047 that puts A near 640 and B near 1407.
            If result Then
                hidePlots()
                graphData.indexMin = 0
                graphData.indexMax = UBound(graphData.xData, 1) 'xEnd  
                graphData.cursorAIndex = graphData.indexMax * 5 / 16
                graphData.cursorBIndex = graphData.indexMax * 11 / 16
                graphData.indexOffset = 0

                reDrawGraph()

                ' Super users also get ECU data read from the same file: the ECU is marked offline
                ' and the status bar updated first, then frmMain.ReadDataFromFile is passed 0 and
                ' 40000 and its result reported.
                If frmGlobal.superUserFlag Then
                    frmGlobal.ecuOnline = False
                    frmMain.UpdateStatusBar()
                    result = frmMain.ReadDataFromFile(sendFileName, 0, 40000)
                    If result Then
                        frmMain.myMsgBox("ECU Data has been read from the peDiag file!", myMsgBoxType.Ok)
                    Else
                        frmMain.myMsgBox("An error occured while reading ECU Data from the peDiag file!", myMsgBoxType.Ok)
                    End If
                End If
            Else
                frmMain.myMsgBox("Invalid peDiag file version. Please try v3.02.11", myMsgBoxType.Ok)
            End If
        End If
    End Sub
    Private Sub readButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        readTheData()
    End Sub
    '*******************************************************
    '*******************************************************
    '*******************************************************
    Private Sub extractTheData()

        ' Writes the two analog traces and channel 23 to a CSV file, one row per sample. Time in
        ' seconds is index × deltaTime / 1000 with four decimals, so with deltaTime 0.5 sample
        ' 2000 is at 1.0000. The last header reads TBT or RPM by capturePulseWidth, as the grid
        ' label does.
        Dim tmpString, csvFileName As String
        Dim index As Integer
        Dim streamWriter1 As System.IO.StreamWriter
        Dim timeinSec As Single
        Dim saveFileDialog As New SaveFileDialog

        saveFileDialog.InitialDirectory = frmGlobal.directoryForCsv
        saveFileDialog.Filter = "csv Files (*.csv)|*.csv|All Files (*.*)|*.*"
        If saveFileDialog.ShowDialog(Me) = DialogResult.OK Then

            csvFileName = saveFileDialog.FileName

            frmGlobal.directoryForCsv = System.IO.Path.GetDirectoryName(csvFileName)

            streamWriter1 = New System.IO.StreamWriter(csvFileName)
            Try
                If capturePulseWidth > 0 Then
                    streamWriter1.WriteLine("Time (sec),Trigger (crank),Sync (cam),TBT")
                Else
                    streamWriter1.WriteLine("Time (sec),Trigger (crank),Sync (cam),RPM")
                End If
                'Loop through all the data from the start to the end
                For index = 0 To UBound(graphData.yRaw, 1)
                    timeinSec = (index * deltaTime / 1000)
                    tmpString = timeinSec.ToString("F4") & _
                                ", " & graphData.yRaw(index, 0).ToString("F2") & _
                                ", " & graphData.yRaw(index, 3).ToString("F2")
                    tmpString &= "," & graphData.yRaw(index, 23).ToString("F0")
                    streamWriter1.WriteLine(tmpString)
                Next
                streamWriter1.Close()
                frmMain.myMsgBox("Done!", myMsgBoxType.Ok)
            Finally
                If Not streamWriter1 Is Nothing Then
                    CType(streamWriter1, System.IDisposable).Dispose()
                End If
            End Try
        End If
    End Sub
    Private Sub extractButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        extractTheData()
    End Sub
    '*******************************************************
    '*******************************************************
    '*******************************************************
    Private Sub redrawButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        reDrawGraph()
    End Sub
    '*******************************************************
    Private Sub zoomButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        zoom()
    End Sub
    Private Sub zoom()
        ' Zooms to the span between the two cursors plus a 1/50 margin on each side. dXindex
        ' carries the sign of A minus B, and each branch applies it so the window widens: A = 500
        ' and B = 600 give dXindex = -2, so the view becomes 498 to 602. The result is clamped to
        ' the sample range.
        Dim tmpInteger As Integer
        Dim dXindex As Single

        dXindex = (graphData.cursorAIndex - graphData.cursorBIndex) / 50
        If graphData.cursorAIndex < graphData.cursorBIndex Then
            graphData.indexMin = graphData.cursorAIndex + dXindex
            graphData.indexMax = graphData.cursorBIndex - dXindex
        Else
            graphData.indexMin = graphData.cursorBIndex - dXindex
            graphData.indexMax = graphData.cursorAIndex + dXindex
        End If
        If graphData.indexMax > UBound(graphData.xData, 1) Then
            graphData.indexMax = UBound(graphData.xData, 1)
        End If

        If graphData.indexMin < 0 Then graphData.indexMin = 0

        reDrawGraph()
    End Sub
    '*******************************************************
    Private Sub unZoomButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        unZoom()
    End Sub
    Private Sub unZoom()
        ' Widens the view by half its span on each side, at least 10 samples, clamped to the data
        ' range. A view of 498 to 602 has span 104, so dXindex is 52 and the new view is 446 to
        ' 654.
        Dim tmpInteger As Integer
        Dim dXindex As Integer
        Dim startIndex, endIndex As Integer

        startIndex = LBound(graphData.xData, 1)
        endIndex = UBound(graphData.xData, 1)

        '-----------------------------------------------------------------------
        dXindex = (graphData.indexMax - graphData.indexMin) / 2
        If dXindex < 10 Then dXindex = 10
        '-----------------------------------------------------------------------
        graphData.indexMax += dXindex
        If graphData.indexMax > endIndex Then graphData.indexMax = endIndex

        '-----------------------------------------------------------------------
        graphData.indexMin -= dXindex
        If graphData.indexMin < startIndex Then graphData.indexMin = startIndex

        reDrawGraph()
    End Sub
    '*******************************************************
    '*******************************************************
    '*******************************************************
    Private Function GetDataPulseToSync() As Boolean
        ' Fetches 18 extra blocks (0 to 17) with GetDiagnosticsP1, giving each up to 8 tries. The
        ' first block to fail 8 times makes the result False and the remaining blocks are skipped;
        ' True means every block arrived.
        Dim timeOutFlag As Boolean
        Dim resultFlag As Boolean
        Dim counter As Integer
        Dim myFlag As Boolean
        Dim wheelCounter As Integer

        myFlag = True

        For counter = 0 To 17
            wheelCounter = 0
            timeOutFlag = False
            If myFlag Then
                Do While Not timeOutFlag
                    resultFlag = frmEthernet.GetDiagnosticsP1(counter, wheelCounter)
                    If resultFlag Then
                        timeOutFlag = True
                    Else
                        wheelCounter += 1
                        If wheelCounter = 8 Then
                            myFlag = False
                            timeOutFlag = True
                        End If
                    End If
                Loop
            End If
        Next

        GetDataPulseToSync = myFlag

    End Function
    '------------------------------------------------------------
    Private Sub GetData()
        ' Runs one capture: pauses frmMain.Timer1, starts diagnostics unless an auto-trigger
        ' already did, waits a fixed delay, fetches 18 blocks (plus the pulse-2-sync set when
        ' needed), stops diagnostics, then rebuilds graphData and redraws with the full range
        ' shown. A block failing 8 times ends it with a Data Error message and stops this form's
        ' Timer1. frmMain.Timer1 is re-enabled at the end in both cases.
        Dim timeOutFlag As Boolean
        Dim resultFlag As Boolean
        Dim counter As Integer
        Dim myFlag As Boolean
        Dim wheelCounter As Integer

        frmMain.Timer1.Enabled = False
        frmMain.Cursor = Cursors.WaitCursor
        ' When armed, the arming menu already called StartDiagnostics with the arm type, so it is
        ' not restarted here.
        If armedType = ARMED_TYPE_NONE Then
            frmEthernet.StartDiagnostics(frmGlobal.validRpmSampleRate, frmGlobal.zeroRpmSampleRate, 0, capturePulseWidth <> 0)
        End If
        ' Scrolled-off rows come back for the new capture.
        VScrollBar1.Value = 0
        ' The wait is longer at low engine speed: 2 s at 500 RPM and above, 3 s below 500 and 4 s
        ' below 200.
        If frmGlobal.RealtimeData.rpm.cal < 500 Then
            Timer3.Interval = 3000
            If frmGlobal.RealtimeData.rpm.cal < 200 Then
                Timer3.Interval = 4000
            End If
        Else
            Timer3.Interval = 2000
        End If
        Timer3.Enabled = True
        waitForDelayFlag = False
        ' Waits with DoEvents until Timer3 fires, so UI events, including menu commands, are
        ' handled during the wait.
        Do While Not waitForDelayFlag
            Application.DoEvents()
        Loop
        createInfoText()
        label3.Text = infoText

        myFlag = True

        ' Each of the 18 blocks gets up to 8 tries, with wheelCounter passed to GetDiagnostics as
        ' the try number; after one block fails 8 times myFlag stays False and the rest are
        ' skipped.
        For counter = 0 To 17

            wheelCounter = 0
            timeOutFlag = False
            If myFlag Then
                Do While Not timeOutFlag
                    resultFlag = frmEthernet.GetDiagnostics(counter, wheelCounter)
                    If resultFlag Then
                        timeOutFlag = True
                    Else
                        wheelCounter += 1
                        If wheelCounter = 8 Then
                            myFlag = False
                            timeOutFlag = True
                        End If
                    End If
                Loop
            End If
        Next

        If myFlag Then
            ' Pulse-2-sync on a dual-processor setup also needs the block set fetched by
            ' GetDataPulseToSync.
            If frmGlobal.EngineData.syncSensorType = syncSensorTypePulse2Sync And (Not frmGlobal.singleProcessorFlag) Then
                myFlag = GetDataPulseToSync()
            End If
        End If

        If myFlag Then
            frmEthernet.StopDiagnostics()
            ' deltaTime spreads frmGlobal.triggerDiagnosticsSampleTime over the upper sample
            ' index; a sample time of 1000 with an upper bound of 2000 gives 0.5 per sample.
            deltaTime = frmGlobal.triggerDiagnosticsSampleTime / UBound(graphData.xData, 1)
        End If

        If myFlag Then
            ' An armed capture passes through unWrapDiagnosticsArray before fixDiagnosticsArray; a
            ' plain capture only through fixDiagnosticsArray.
            If armedType <> ARMED_TYPE_NONE Then frmEthernet.unWrapDiagnosticsArray()
            frmEthernet.fixDiagnosticsArray()
            ' Sensor type and counts are snapshotted now, so the row layout matches this capture
            ' and is what saveTheData writes.
            mySyncSensorType = frmGlobal.EngineData.syncSensorType  '2014-11-19

            myNumberOfCoils = frmGlobal.RealtimeData.numberOfCoils
            myNumberOfInjectors = frmGlobal.RealtimeData.numberOfInjectors '2014-11-19
            ' Throttle-body injection is shown with two injector rows whatever the realtime
            ' injector count.
            If frmGlobal.EngineData.injectionType = FUEL_SYSTEM_TYPE_THROTTLE_BODY Then
                myNumberOfInjectors = 2 '2014-11-19
            End If
            ' Scroll range is 8 plus the coil and injector rows, so 4 coils and 4 injectors allow
            ' values up to 16.
            VScrollBar1.Maximum = 8 + (myNumberOfCoils + myNumberOfInjectors)
            ' LoadGraphicsData re-dimensions graphData from frmGlobal's arrays, so the view and
            ' cursor settings after it are set afresh.
            LoadGraphicsData()
            graphData.indexMin = 0
            graphData.indexMax = UBound(graphData.xData, 1) 'xEnd  
            graphData.cursorAIndex = graphData.indexMax * 5 / 16
            graphData.cursorBIndex = graphData.indexMax * 11 / 16
            graphData.indexOffset = 0
            reDrawGraph()
            frmMain.Cursor = Cursors.Default
        Else
            frmMain.Cursor = Cursors.Default
            Me.Timer1.Enabled = False
            frmMain.Cursor = Cursors.Default
            frmMain.myMsgBox("Data Error", myMsgBoxType.Critical)
        End If

        frmMain.Timer1.Enabled = True

    End Sub

    '*******************************************************
    '*******************************************************
    '*******************************************************
    Private Sub getTheData()
        ' Disables the Get button for the capture and 3 s after it; Timer2 then re-enables it and
        ' refreshes the arm button.
        getButton.Enabled = False
        GetData()
        Timer2.Interval = 3000
        Timer2.Enabled = True
    End Sub
    Private Sub getButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        getTheData()
    End Sub
    ''' <summary>
    ''' One-shot: disables itself and releases GetData's wait loop.
    ''' </summary>
    Private Sub Timer3_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer3.Tick
        Timer3.Enabled = False
        waitForDelayFlag = True
    End Sub
    ''' <summary>
    ''' One-shot that ends the post-capture lockout.
    ''' </summary>
    Private Sub Timer2_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer2.Tick

        Timer2.Enabled = False
        getButton.Enabled = True

        updateArmButton()
    End Sub

    '*******************************************************
    Public Sub SetupWindow()
        'Windows XP won't restore size if window extends outside visible screen
        'work around is to explicityly set every parameter, even though only 'left' needs it

        frmGlobal.saveWindow(windowNumber).open = True
        ' Stored bounds are applied only in the Normal state, then the stored window state, so a
        ' maximized window keeps normal bounds to restore to. drawGraphFlag is set and the form
        ' shown last, after the size is in place.
        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = frmGlobal.saveWindow(windowNumber).top
            Me.Left = frmGlobal.saveWindow(windowNumber).left
            Me.Width = frmGlobal.saveWindow(windowNumber).width
            Me.Height = frmGlobal.saveWindow(windowNumber).height
        End If
        Me.WindowState = frmGlobal.saveWindow(windowNumber).windowState  '2012-07-31
        drawGraphFlag = True  '2010-05-06
        Me.Visible = True  ' '2012-07-31  moved the show to after the Resize have been set
    End Sub
    Public Sub SaveFormPosition()
        'Saving the form Top and Left is complicated, because when closing with maximized window,
        'the restore Top/Left. Only save if Normal
        'Found this error checking window state in many forms. '2011-06-24
        If Me.WindowState = FormWindowState.Normal Then
            frmGlobal.saveWindow(windowNumber).top = Me.Top
            frmGlobal.saveWindow(windowNumber).left = Me.Left
            frmGlobal.saveWindow(windowNumber).width = Me.Width
            frmGlobal.saveWindow(windowNumber).height = Me.Height
        End If
    End Sub

    '*******************************************************
    '-------------------------------------------------------
    'Only redraw the graph when the mouse moves, or a cursor is moved.
    '======================================================
    '======================================================
    '======================================================
    Private Sub PlotMouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Me.MouseDown
        ' A press within 5 pixels of cursor A's last drawn x grabs A; failing that, within 5 of B
        ' grabs B; anywhere else starts a pan from this x. A is tested first, so when the cursors
        ' are that close A wins.
        mouseDownFlag = True
        If Abs(e.X - cursorAx) < 5 Then
            moveCursorAFlag = True
        ElseIf Abs(e.X - cursorBx) < 5 Then
            moveCursorBFlag = True
        Else
            movePlotFlag = True
            plotX1 = e.X
            panStart = e.X
        End If
    End Sub
    ''' <summary>
    ''' The chosen cursor then follows the mouse until the next button release, as when it is
    ''' grabbed with the mouse.
    ''' </summary>
    Private Sub menuMoveA_Click(ByVal sender As Object, ByVal e As EventArgs) Handles menuMoveA.Click
        moveCursorAFlag = True
    End Sub
    Private Sub menuMoveB_Click(ByVal sender As Object, ByVal e As EventArgs) Handles menuMoveB.Click
        moveCursorBFlag = True
    End Sub
    Private Sub PlotMouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Me.MouseMove
        Dim columnWidth As Single
        'Don't need to calculate the MinMaxes if drawing entire map
        If moveCursorAFlag Or moveCursorBFlag Then

            ' While a cursor is dragged only its screen x changes; DrawGraph draws it at mouseX,
            ' and AdjustCursor sets its sample index on release.
            mouseX = e.X

            Refresh()

        End If
        Try
            ' Each move pans by the distance since the previous move, then panStart is reset so
            ' the next move is measured from here.
            If movePlotFlag Then
                panDistance = e.X - panStart
                pan()
                panStart = e.X
                graphData.indexOffset = 0

                reDrawGraph()
            End If
        Catch
            'this error a begining when pan past the edge.
            graphData.indexOffset = 0

            ' Recovery path for any exception raised while panning or redrawing: the offset is
            ' cleared and the graph redrawn once more.
            reDrawGraph()
        End Try

    End Sub

    Private Sub pan()
        ' Converts a pixel drag into a sample shift: samples per pixel is the view span over
        ' frameWidth, negated so dragging right shows earlier samples. A view of 500 to 600 in an
        ' 800-pixel frame dragged 40 pixels right moves by -5 to 495 to 595. A shift that would
        ' pass either end of the data is dropped whole, so panning keeps the span unchanged.
        Dim tmpFlag As Boolean
        Dim startIndex, endIndex As Long
        Dim deltaIndex As Single
        Dim tmpIndexMin, tmpIndexMax As Long

        startIndex = LBound(graphData.xData, 1)
        endIndex = UBound(graphData.xData, 1)
        deltaIndex = (graphData.indexMax - graphData.indexMin) / (graphData.frameWidth) '2006-03-22
        deltaIndex = -deltaIndex * panDistance
        tmpIndexMin = graphData.indexMin + deltaIndex
        tmpIndexMax = graphData.indexMax + deltaIndex
        tmpFlag = False
        If tmpIndexMin < startIndex Then tmpFlag = True
        If tmpIndexMax > endIndex Then tmpFlag = True
        If Not tmpFlag Then  'First point is fixed
            graphData.indexMin = tmpIndexMin
            graphData.indexMax = tmpIndexMax
        End If
    End Sub

    '======================================================
    '======================================================
    '======================================================
    Private Sub PlotMouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Me.MouseUp
        mouseDownFlag = False

        ' Releasing a dragged cursor snaps it to the nearest sample through AdjustCursor.
        If moveCursorAFlag Then
            moveCursorAFlag = False
            AdjustCursor(0)
        End If
        If moveCursorBFlag Then
            moveCursorBFlag = False
            AdjustCursor(1)
        End If

        If movePlotFlag Then
            movePlotFlag = False

            ' Folds indexOffset into the view bounds and clamps them to the data range.
            graphData.indexMin += graphData.indexOffset
            graphData.indexMax += graphData.indexOffset
            graphData.indexOffset = 0
            If graphData.indexMin < 0 Then graphData.indexMin = 0
            If graphData.indexMax > UBound(graphData.xData, 1) Then
                graphData.indexMax = UBound(graphData.xData, 1)
            End If
        End If
    End Sub

    Private Sub AdjustCursor(ByVal index As Integer)
        ' Turns a cursor's screen x into a sample index (index 0 is cursor A, 1 is B). It searches
        ' the visible samples for the pair whose column-0 screen x bracket the cursor and takes
        ' the nearer; ScalePlot gives every column the same x, so column 0 serves. With bracket x
        ' 100 and 108 and the cursor at 105 the distances are 5 and 3, so the later sample wins. A
        ' cursor left or right of the view snaps to indexMin or indexMax.
        Dim cursorXValue As Single
        Dim deltaX1, deltaX2 As Single
        Dim searchIndex As Integer
        Dim foundIndex As Integer
        Dim foundFlag As Boolean

        Select Case index
            Case 0
                cursorXValue = cursorAx
            Case 1
                cursorXValue = cursorBx
            Case Else
                cursorXValue = 0
                MsgBox("Unknown Cursor")
        End Select

        searchIndex = graphData.indexMin
        foundFlag = False
        Do While searchIndex < graphData.indexMax And Not foundFlag
            If cursorXValue >= graphData.xData(searchIndex, 0) And cursorXValue < graphData.xData(searchIndex + 1, 0) Then
                foundFlag = True
                foundIndex = searchIndex
            End If
            searchIndex += 1
        Loop
        If foundFlag Then
            'Find the Delta between the Cursor and two bracketing table values add the
            'smaller one to the table index
            '2006-07-18
            deltaX1 = Abs(cursorXValue - graphData.xData(foundIndex, 0))
            deltaX2 = Abs(cursorXValue - graphData.xData(foundIndex + 1, 0))
            If deltaX1 > deltaX2 Then foundIndex += 1
            Select Case index
                Case 0
                    graphData.cursorAIndex = foundIndex
                    updateText()
                    Refresh()
                Case 1
                    graphData.cursorBIndex = foundIndex
                    updateText()
                    Refresh()
            End Select
        Else
            '2007-01-02
            If cursorXValue < graphData.xData(graphData.indexMin, 0) Then
                Select Case index
                    Case 0
                        graphData.cursorAIndex = graphData.indexMin
                        updateText()
                        Refresh()
                    Case 1
                        graphData.cursorBIndex = graphData.indexMin
                        updateText()
                        Refresh()
                End Select
            End If
            If cursorXValue > graphData.xData(graphData.indexMax, 0) Then
                Select Case index
                    Case 0
                        graphData.cursorAIndex = graphData.indexMax
                        updateText()
                        Refresh()
                    Case 1
                        graphData.cursorBIndex = graphData.indexMax
                        updateText()
                        Refresh()
                End Select
            End If
        End If
    End Sub

    ''' <summary>
    ''' Clears the grid's initial selection so no cell looks selected when the form opens.
    ''' </summary>
    Private Sub frmTriggerDiagnostics_Load(sender As Object, e As EventArgs) Handles Me.Load
        Grid.ClearSelection()
    End Sub

    Private Sub MoveGrid()
        ' Lays out the panels, scroll bar, toolbar controls and grid, then sizes FillPanel below
        ' the grid and sets graphData.frameWidth, the pixel width left for the traces. Toolbar
        ' controls go left to right, each 10 pixels after the previous control's right edge. A
        ' client width of 1200 with LeftPanel 10, RightPanel 30 and a 185-wide grid gives a
        ' frameWidth of 975.
        Dim myHeight As Single
        Dim myTop As Single
        Dim myLeft As Single
        Dim rows As Integer

        If setupFinishedFlag Then
            '-------------------------------------------------------------------
            TopPanel.Location = New Point(0, MenuStrip1.Bottom)
            TopPanel.Size = New Point(ClientSize.Width, 1)
            LeftPanel.Location = New Point(0, TopPanel.Bottom)
            LeftPanel.Size = New Point(10, ClientSize.Height - TopPanel.Bottom)
            RightPanel.Location = New Point(ClientSize.Width - VScrollBar1.Width - 4, TopPanel.Bottom) '2014-11-19
            RightPanel.Size = New Point(30, ClientSize.Height - TopPanel.Bottom)
            '-------------------------------------------------------------------
            myLeft = ClientSize.Width - VScrollBar1.Width - 2
            VScrollBar1.Location = New Point(myLeft, TopPanel.Bottom)
            VScrollBar1.Height = ClientSize.Height - TopPanel.Bottom - 2
            '-------------------------------------------------------------------
            With Grid
                Dim colum As Integer

                myHeight = 100
                myLeft = 10
                myTop = 10
                getButton.Location = New Point(myLeft, myTop)
                armButton.Location = New Point(getButton.Right + myLeft, myTop)
                redrawButton.Location = New Point(armButton.Right + myLeft, myTop)
                zoomButton.Location = New Point(redrawButton.Right + myLeft, myTop)
                unZoomButton.Location = New Point(zoomButton.Right + myLeft, myTop)
                label4.Location = New Point(unZoomButton.Right + myLeft, myTop + 2)
                saveButton.Location = New Point(label4.Right + myLeft, myTop)
                readButton.Location = New Point(saveButton.Right + 10, myTop)
                hideCheckBox(0).Location = New Point((readButton.Right + myLeft), 5)
                hideCheckBox(1).Location = New Point((readButton.Right + myLeft), 25)
                label5.Location = New Point(hideCheckBox(0).Right + 10, 5)
                extractButton.Location = New Point(label5.Right + 10, myTop)
                .Location = New Point(10, TopPanel.Bottom)
                .Columns.Item(0).Width = 85
                .Columns.Item(1).Width = 50
                .Columns.Item(2).Width = 50

                ' Grid width equals the three column widths (85 + 50 + 50); DrawGraph and
                ' ScalePlot start the traces just right of these columns.
                .Width = 185
                myHeight = 0
                For rows = 0 To .RowCount - 1
                    myHeight += .Rows(rows).Height
                Next
                .Height = myHeight
            End With
            label3.Location = New Point(10, 10)
        End If
        '-------------------------------------------------------------------
        myHeight = 0
        ' Grid height counts only visible rows, so hidden and scrolled-off rows take no space and
        ' FillPanel moves up to meet the last visible row.
        For rows = 0 To Grid.RowCount - 1
            If Grid.Rows(rows).Visible Then
                myHeight += Grid.Rows(rows).Height
            End If
        Next
        Grid.Height = myHeight
        '-------------------------------------------------------------------
        myTop = Grid.Top + Grid.Height
        myLeft = Grid.Left
        FillPanel.Location = New Point(myLeft, myTop)
        myLeft = RightPanel.Left - LeftPanel.Right
        myTop = ClientSize.Height - Grid.Bottom
        FillPanel.Size = New Point(myLeft, myTop)
        '-------------------------------------------------------------------
        With graphData
            .frameWidth = ClientSize.Width - LeftPanel.Width - RightPanel.Width - Grid.Width
        End With
    End Sub

    ''' <summary>
    ''' A resize runs a full redraw so frameWidth and the trace scale follow the new client size.
    ''' </summary>
    Private Sub frmTriggerDiagnostics_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        reDrawGraph()
    End Sub
    ''' <summary>
    ''' Saves the position once the user finishes moving or resizing.
    ''' </summary>
    Private Sub frm_ResizeEnd(sender As Object, e As EventArgs) Handles Me.ResizeEnd '2015-01-31
        SaveFormPosition()
    End Sub

    Private Sub DrawDigitalGraph(ByVal e As Graphics, ByVal index As Integer)
        ' Draws a channel as a step trace: for each sample a horizontal segment at its level to
        ' the next sample's x, then a vertical segment to the next level. It reads xData and yData
        ' from indexMin to indexMax (plus indexOffset), which ScalePlot must have filled for the
        ' current view.
        Dim x As Integer

        For x = graphData.indexMin + graphData.indexOffset To graphData.indexMax + graphData.indexOffset - 1

            e.DrawLine(plotLinePen, _
                       graphData.xData(x, index), graphData.yData(x, index), _
                       graphData.xData(x + 1, index), graphData.yData(x, index))

            e.DrawLine(plotLinePen, _
                       graphData.xData(x + 1, index), graphData.yData(x, index), _
                       graphData.xData(x + 1, index), graphData.yData(x + 1, index))
        Next

    End Sub
    Private Sub DrawAnalogGraph(ByVal e As Graphics, ByVal index As Integer)
        ' Joins consecutive samples with straight lines, then writes the channel's visible max and
        ' min into its grid label: channel 0 into row 1, channel 3 into row 4 (labelled
        ' Pulse-2-Sync for that sensor type) and channel 23 into row 24 (labelled TBT when pulse
        ' width is captured).
        Dim x As Integer

        For x = graphData.indexMin + graphData.indexOffset To graphData.indexMax + graphData.indexOffset - 1

            e.DrawLine(plotLinePen, _
                       graphData.xData(x, index), graphData.yData(x, index), _
                       graphData.xData(x + 1, index), graphData.yData(x + 1, index))

        Next
        If index = 0 Then
            Grid.Item(0, 1).Value = "Trigger" & vbCrLf & _
                                    "Analog" & vbCrLf & _
                                    "max= " & Format(graphData.yMax(0), "F2") & vbCrLf & _
                                    "min= " & Format(graphData.yMin(0), "F2")
        End If
        If index = 3 Then
            If mySyncSensorType = syncSensorTypePulse2Sync Then
                Grid.Item(0, 4).Value = "Pulse-2-Sync" & vbCrLf & _
                                        "Analog" & vbCrLf & _
                                        "max= " & Format(graphData.yMax(3), "F2") & vbCrLf & _
                                        "min= " & Format(graphData.yMin(3), "F2")
            Else
                Grid.Item(0, 4).Value = "Sync" & vbCrLf & _
                                        "Analog" & vbCrLf & _
                                        "max= " & Format(graphData.yMax(3), "F2") & vbCrLf & _
                                        "min= " & Format(graphData.yMin(3), "F2")
            End If
        End If
        If index = 23 Then
            If capturePulseWidth > 0 Then
                Grid.Item(0, 24).Value = "TBT" & vbCrLf & _
                                         "max= " & Format(graphData.yMax(23), "F0") & vbCrLf & _
                                         "min= " & Format(graphData.yMin(23), "F0")
            Else
                Grid.Item(0, 24).Value = "RPM" & vbCrLf & _
                                         "max= " & Format(graphData.yMax(23), "F0") & vbCrLf & _
                                         "min= " & Format(graphData.yMin(23), "F0")
            End If
        End If
    End Sub

    Private Sub frmTriggerDiagnostics_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        DrawGraph(e.Graphics)
    End Sub
    Private Sub DrawGraph(ByVal e As Graphics)
        ' Paints from what reDrawGraph prepared: dotted separators under each visible row, the
        ' trace of each channel whose row is visible (row r draws channel r - 1, as a line for
        ' rows 1, 4 and 24 and as steps for the rest), then the two cursors. y2 ends as the bottom
        ' of the last visible row, so the cursor lines run from under the header down to there.
        Dim cursor As Single
        Dim myCursorA, myCursorB As Integer
        '-----------------------------------------------------------------------------
        Dim savX As Single
        Dim x1, x2, y1, y2, y As Single
        Dim myPoint As Point
        Dim index, lastIndex As Integer

        If setupFinishedFlag Then
            '-----------------------------------------------------------------------------
            x1 = Grid.Left + Grid.Columns(0).Width + Grid.Columns(1).Width + Grid.Columns(2).Width + 4  '2014-11
            x2 = x1 + graphData.frameWidth - 4

            y = Grid.Top
            For lastIndex = 0 To Grid.RowCount - 1
                If Grid.Rows(lastIndex).Visible Then
                    y += Grid.Rows(lastIndex).Height
                    y2 = y
                    e.DrawLine(plotGridPen, x1, y, x2, y2)
                End If
            Next
            '-------------------------------------------------------------------------
            If Grid.Rows(1).Visible Then
                DrawAnalogGraph(e, 0)  '2014-11-19
            End If
            '-------------------------------------------------------------------------
            If Grid.Rows(2).Visible Then
                DrawDigitalGraph(e, 1)
            End If
            '-------------------------------------------------------------------------
            If Grid.Rows(3).Visible Then
                DrawDigitalGraph(e, 2)
            End If
            '-------------------------------------------------------------------------
            If Grid.Rows(4).Visible Then
                DrawAnalogGraph(e, 3) '2014-11-19
            End If
            '-------------------------------------------------------------------------
            If Grid.Rows(5).Visible Then
                DrawDigitalGraph(e, 4) '2014-11-19
            End If
            '-------------------------------------------------------------------------
            If Grid.Rows(6).Visible Then
                DrawDigitalGraph(e, 5)
            End If
            '-------------------------------------------------------------------------
            If Grid.Rows(7).Visible Then
                DrawDigitalGraph(e, 6)
            End If
            '-------------------------------------------------------------------------
            If Grid.Rows(8).Visible Then
                DrawDigitalGraph(e, 7)
            End If
            '-------------------------------------------------------------------------
            If Grid.Rows(9).Visible Then
                DrawDigitalGraph(e, 8)
            End If
            '-------------------------------------------------------------------------
            If Grid.Rows(10).Visible Then
                DrawDigitalGraph(e, 9)
            End If
            '-------------------------------------------------------------------------
            If Grid.Rows(11).Visible Then
                DrawDigitalGraph(e, 10)
            End If
            '-------------------------------------------------------------------------
            If Grid.Rows(12).Visible Then
                DrawDigitalGraph(e, 11)
            End If
            '-------------------------------------------------------------------------
            If Grid.Rows(13).Visible Then
                DrawDigitalGraph(e, 12)
            End If
            '-------------------------------------------------------------------------
            If Grid.Rows(14).Visible Then
                DrawDigitalGraph(e, 13)
            End If
            '-------------------------------------------------------------------------
            If Grid.Rows(15).Visible Then
                DrawDigitalGraph(e, 14)
            End If
            '-------------------------------------------------------------------------
            If Grid.Rows(16).Visible Then
                DrawDigitalGraph(e, 15)
            End If
            '-------------------------------------------------------------------------
            If Grid.Rows(17).Visible Then
                DrawDigitalGraph(e, 16)
            End If
            '-------------------------------------------------------------------------
            If Grid.Rows(18).Visible Then
                DrawDigitalGraph(e, 17)
            End If
            '-------------------------------------------------------------------------
            If Grid.Rows(19).Visible Then
                DrawDigitalGraph(e, 18)
            End If
            '-------------------------------------------------------------------------
            If Grid.Rows(20).Visible Then
                DrawDigitalGraph(e, 19)
            End If
            '-------------------------------------------------------------------------
            If Grid.Rows(21).Visible Then
                DrawDigitalGraph(e, 20)
            End If
            '-------------------------------------------------------------------------
            If Grid.Rows(22).Visible Then
                DrawDigitalGraph(e, 21)
            End If
            '-------------------------------------------------------------------------
            If Grid.Rows(23).Visible Then
                DrawDigitalGraph(e, 22)
            End If
            '-------------------------------------------------------------------------
            If Grid.Rows(24).Visible Then
                DrawAnalogGraph(e, 23) '2014-11-19
            End If
            'Draw the Cursors
            If graphData.indexMin <= graphData.cursorAIndex And _
                graphData.cursorAIndex <= graphData.indexMax Then
                'Cursor has been moved with mouse but not yet updated in table
                If moveCursorAFlag Then
                    ' A dragged cursor follows the mouse; otherwise it sits on its sample's screen
                    ' x. The x is stored for hit-testing either way, and a cursor outside the
                    ' visible range is not drawn and its label hidden.
                    cursor = mouseX
                Else
                    cursor = graphData.xData(graphData.cursorAIndex, 0)
                End If
                cursorAx = cursor

                y = Grid.Top + 1 + Grid.Rows(0).Height
                e.DrawLine(cursorAPen, cursor, y, cursor, y2)

                label1.Visible = True
                label1.Text = myLabelStrA
                label1.Location = New Point(Grid.Right, Grid.Top + 4) '2014-11
            Else
                label1.Visible = False
            End If
            ' armLabel is recentred on each paint because its width changes with its text.
            armLabel.Location = New Point((Grid.Right + RightPanel.Left) / 2 - armLabel.Width / 2, Grid.Top + 4) '2014-11

            If graphData.indexMin <= graphData.cursorBIndex And _
                 graphData.cursorBIndex <= graphData.indexMax Then
                'Cursor has been moved with mouse but not yet updated in table
                If moveCursorBFlag Then
                    cursor = mouseX
                Else
                    cursor = graphData.xData(graphData.cursorBIndex, 0)
                End If
                cursorBx = cursor

                y = Grid.Top + 1 + Grid.Rows(0).Height
                e.DrawLine(cursorBPen, cursor, y, cursor, y2)

                label2.Text = myLabelStrB
                label2.Location = New Point(RightPanel.Left - label2.Width - 10, Grid.Top + 4) '2014-11
                label2.Visible = True
            Else
                label2.Visible = False
            End If

            ' Grid height is reset to the visible rows after painting.
            y = 0
            For lastIndex = 0 To Grid.RowCount - 1
                If Grid.Rows(lastIndex).Visible Then
                    y += Grid.Rows(lastIndex).Height
                End If
            Next
            Grid.Height = y
        End If
        '-----------------------------------------------------------------------------
    End Sub

    Private Sub reDrawGraph()

        ' Order matters: hidePlots fixes which rows show, MoveGrid then sizes the grid and
        ' frameWidth, FindMaxMin sets the axis limits, ScalePlot turns samples into screen
        ' coordinates from those, updateText rebuilds the cursor values and captions, and Refresh
        ' paints. Layout is suspended meanwhile so the changes land in one pass.
        If setupFinishedFlag Then

            SuspendLayout()
            '2014-11
            hidePlots()
            MoveGrid()
            '-----------------------------------------------------------------------------
            FindMaxMin()
            ScalePlot()
            updateText()
            Refresh()
            '-----------------------------------------------------------------------------
            ResumeLayout()
        End If  '2015-03-08

    End Sub

    Private Sub LoadGraphicsData()
        '2014-02-12 ------------------------------------
        Dim index As Integer
        ' Converts frmGlobal's raw diagnostic arrays into graphData.yRaw and re-dimensions every
        ' graphData array. xEnd is the tmp array's upper bound integer-divided by 8, less 2: an
        ' upper bound of 16399 gives 2047, i.e. samples 0 to 2047. Channels 0 and 3 are scaled
        ' analog values, 1, 2, 4 and 5 status bits, 6 to 13 injector bits, 14 to 21 coil bits, 22
        ' the tooth array value and 23 the RPM array value.
        Dim injBit As Boolean
        Dim xEnd As Integer
        Dim sensorsBoardId As Byte

        xEnd = (UBound(frmGlobal.triggerDiagnosticsTmpArray) \ 8) - 2
        ReDim graphData.xRaw(xEnd)
        ReDim graphData.yRaw(xEnd, 23)
        ReDim graphData.xData(xEnd, 23)
        ReDim graphData.yData(xEnd, 23)

        ReDim graphData.yMin(23)
        ReDim graphData.yMax(23)
        ReDim graphData.yMaxAxis(23)
        ReDim graphData.yMinAxis(23)
        '----------------------------------
        ReDim graphData.windowHeight(23)
        ReDim graphData.windowLeft(23)
        ReDim graphData.windowTop(23)
        ReDim graphData.windowWidth(23)
        '----------------------------------
        For index = 0 To xEnd
            If frmGlobal.singleProcessorFlag Then '2015-03-29
                ' Each analog byte is scaled by 5/256 and then mapped by 10.83 - 4.67 × v; a byte
                ' of 128 gives 2.5 and then -0.845.
                graphData.yRaw(index, 0) = 10.83 - 4.67 * frmGlobal.triggerDiagnosticsArrayCrank(index) * 5 / 256
                graphData.yRaw(index, 3) = 10.83 - 4.67 * frmGlobal.triggerDiagnosticsArrayCam(index) * 5 / 256
            Else
                sensorsBoardId = frmGlobal.boardId '2012-05-03  '2015-08-12
                '-------------------------------------------------------------------------------
                '-------------------------------------------------------------------------------
                If sensorsBoardId = 10 Then ' DASH2_BOARD '2008-12-16
                    injBit = False
                ElseIf sensorsBoardId = 1 Then 'CONSOLE2_BOARD '2008-12-16
                    injBit = False
                Else
                    injBit = True
                End If

                If injBit Then
                    graphData.yRaw(index, 0) = 10.83 - 4.67 * frmGlobal.triggerDiagnosticsArrayCrank(index) * 5 / 256
                    graphData.yRaw(index, 3) = 10.83 - 4.67 * frmGlobal.triggerDiagnosticsArrayCam(index) * 5 / 256
                Else
                    '2014-06-11 --------------------
                    graphData.yRaw(index, 0) = 7.5 * (122 - frmGlobal.triggerDiagnosticsArrayCrank(index)) * 5 / 256
                    graphData.yRaw(index, 3) = 7.5 * (122 - frmGlobal.triggerDiagnosticsArrayCam(index)) * 5 / 256
                    '2014-06-11 ----------------------

                End If
            End If

            ' For pulse-2-sync the cam channel is the byte scaled by 5/256 alone, replacing the
            ' value set above; 128 gives 2.5.
            If frmGlobal.EngineData.syncSensorType = syncSensorTypePulse2Sync Then
                graphData.yRaw(index, 3) = frmGlobal.triggerDiagnosticsArrayCam(index) * 5 / 256 '2014-02-10
            End If

            ' Status bits 4, 8, 1 and 2 become channels 1, 2, 4 and 5, shown in grid rows Trigger,
            ' Trigger Error, Sync and Sync Error.
            If frmGlobal.triggerDiagnosticsArrayStatus(index) And 4 Then
                graphData.yRaw(index, 1) = 1
            Else
                graphData.yRaw(index, 1) = 0
            End If

            If frmGlobal.triggerDiagnosticsArrayStatus(index) And 8 Then
                graphData.yRaw(index, 2) = 1
            Else
                graphData.yRaw(index, 2) = 0
            End If

            If frmGlobal.triggerDiagnosticsArrayStatus(index) And 1 Then
                graphData.yRaw(index, 4) = 1
            Else
                graphData.yRaw(index, 4) = 0
            End If

            If frmGlobal.triggerDiagnosticsArrayStatus(index) And 2 Then
                graphData.yRaw(index, 5) = 1
            Else
                graphData.yRaw(index, 5) = 0
            End If

            ' Injector byte bits 1, 2, 4 up to 128 become channels 6 to 13, one per injector row.
            If frmGlobal.triggerDiagnosticsArrayInjector(index) And 1 Then
                graphData.yRaw(index, 6) = 1
            Else
                graphData.yRaw(index, 6) = 0
            End If

            If frmGlobal.triggerDiagnosticsArrayInjector(index) And 2 Then
                graphData.yRaw(index, 7) = 1
            Else
                graphData.yRaw(index, 7) = 0
            End If

            If frmGlobal.triggerDiagnosticsArrayInjector(index) And 4 Then
                graphData.yRaw(index, 8) = 1
            Else
                graphData.yRaw(index, 8) = 0
            End If

            If frmGlobal.triggerDiagnosticsArrayInjector(index) And 8 Then
                graphData.yRaw(index, 9) = 1
            Else
                graphData.yRaw(index, 9) = 0
            End If

            If frmGlobal.triggerDiagnosticsArrayInjector(index) And 16 Then
                graphData.yRaw(index, 10) = 1
            Else
                graphData.yRaw(index, 10) = 0
            End If

            If frmGlobal.triggerDiagnosticsArrayInjector(index) And 32 Then
                graphData.yRaw(index, 11) = 1
            Else
                graphData.yRaw(index, 11) = 0
            End If

            If frmGlobal.triggerDiagnosticsArrayInjector(index) And 64 Then
                graphData.yRaw(index, 12) = 1
            Else
                graphData.yRaw(index, 12) = 0
            End If

            If frmGlobal.triggerDiagnosticsArrayInjector(index) And 128 Then
                graphData.yRaw(index, 13) = 1
            Else
                graphData.yRaw(index, 13) = 0
            End If

            'New --------------------------------------------------------------
            If frmGlobal.singleProcessorFlag Then
                ' On a single-processor unit the coil states come from the injector byte: with
                ' daughter board IG_001 or IG_003 coils 1 and 2 use bits 1 and 2, otherwise bits 4
                ' and 8, and coils 3 to 8 use bits 4 to 128. Otherwise the coil byte's bits 1 to
                ' 128 map to channels 14 to 21.
                If frmGlobal.daughterBoardID = DAUGHTER_BOARD_ID_IG_001 Or _
                    frmGlobal.daughterBoardID = DAUGHTER_BOARD_ID_IG_003 Then
                    If frmGlobal.triggerDiagnosticsArrayInjector(index) And 1 Then
                        graphData.yRaw(index, 14) = 1
                    Else
                        graphData.yRaw(index, 14) = 0
                    End If
                Else
                    If frmGlobal.triggerDiagnosticsArrayInjector(index) And 4 Then
                        graphData.yRaw(index, 14) = 1
                    Else
                        graphData.yRaw(index, 14) = 0
                    End If
                End If
            Else
                If frmGlobal.triggerDiagnosticsArrayCoil(index) And 1 Then
                    graphData.yRaw(index, 14) = 1
                Else
                    graphData.yRaw(index, 14) = 0
                End If
            End If
            '------------------------------------------------------------------
            If frmGlobal.singleProcessorFlag Then
                If frmGlobal.daughterBoardID = DAUGHTER_BOARD_ID_IG_001 Or _
                    frmGlobal.daughterBoardID = DAUGHTER_BOARD_ID_IG_003 Then
                    If frmGlobal.triggerDiagnosticsArrayInjector(index) And 2 Then
                        graphData.yRaw(index, 15) = 1
                    Else
                        graphData.yRaw(index, 15) = 0
                    End If
                Else
                    If frmGlobal.triggerDiagnosticsArrayInjector(index) And 8 Then
                        graphData.yRaw(index, 15) = 1
                    Else
                        graphData.yRaw(index, 15) = 0
                    End If
                End If
            Else
                If frmGlobal.triggerDiagnosticsArrayCoil(index) And 2 Then
                    graphData.yRaw(index, 15) = 1
                Else
                    graphData.yRaw(index, 15) = 0
                End If
            End If
            '------------------------------------------------------------------
            If frmGlobal.singleProcessorFlag Then
                If frmGlobal.triggerDiagnosticsArrayInjector(index) And 4 Then
                    graphData.yRaw(index, 16) = 1
                Else
                    graphData.yRaw(index, 16) = 0
                End If
            Else
                If frmGlobal.triggerDiagnosticsArrayCoil(index) And 4 Then
                    graphData.yRaw(index, 16) = 1
                Else
                    graphData.yRaw(index, 16) = 0
                End If
            End If
            '------------------------------------------------------------------
            '------------------------------------------------------------------
            If frmGlobal.singleProcessorFlag Then
                If frmGlobal.triggerDiagnosticsArrayInjector(index) And 8 Then
                    graphData.yRaw(index, 17) = 1
                Else
                    graphData.yRaw(index, 17) = 0
                End If
            Else
                If frmGlobal.triggerDiagnosticsArrayCoil(index) And 8 Then
                    graphData.yRaw(index, 17) = 1
                Else
                    graphData.yRaw(index, 17) = 0
                End If
            End If
            '------------------------------------------------------------------
            '------------------------------------------------------------------
            If frmGlobal.singleProcessorFlag Then
                If frmGlobal.triggerDiagnosticsArrayInjector(index) And 16 Then
                    graphData.yRaw(index, 18) = 1
                Else
                    graphData.yRaw(index, 18) = 0
                End If
            Else
                If frmGlobal.triggerDiagnosticsArrayCoil(index) And 16 Then
                    graphData.yRaw(index, 18) = 1
                Else
                    graphData.yRaw(index, 18) = 0
                End If
            End If
            '------------------------------------------------------------------
            '------------------------------------------------------------------
            If frmGlobal.singleProcessorFlag Then
                If frmGlobal.triggerDiagnosticsArrayInjector(index) And 32 Then
                    graphData.yRaw(index, 19) = 1
                Else
                    graphData.yRaw(index, 19) = 0
                End If
            Else
                If frmGlobal.triggerDiagnosticsArrayCoil(index) And 32 Then
                    graphData.yRaw(index, 19) = 1
                Else
                    graphData.yRaw(index, 19) = 0
                End If
            End If
            '------------------------------------------------------------------
            '------------------------------------------------------------------
            If frmGlobal.singleProcessorFlag Then
                If frmGlobal.triggerDiagnosticsArrayInjector(index) And 64 Then
                    graphData.yRaw(index, 20) = 1
                Else
                    graphData.yRaw(index, 20) = 0
                End If
            Else
                If frmGlobal.triggerDiagnosticsArrayCoil(index) And 64 Then
                    graphData.yRaw(index, 20) = 1
                Else
                    graphData.yRaw(index, 20) = 0
                End If
            End If
            '------------------------------------------------------------------
            '------------------------------------------------------------------
            If frmGlobal.singleProcessorFlag Then
                If frmGlobal.triggerDiagnosticsArrayInjector(index) And 128 Then
                    graphData.yRaw(index, 21) = 1
                Else
                    graphData.yRaw(index, 21) = 0
                End If
            Else
                If frmGlobal.triggerDiagnosticsArrayCoil(index) And 128 Then
                    graphData.yRaw(index, 21) = 1
                Else
                    graphData.yRaw(index, 21) = 0
                End If
            End If
            '------------------------------------------------------------------
            graphData.yRaw(index, 22) = frmGlobal.triggerDiagnosticsArrayTooth(index)
            graphData.yRaw(index, 23) = frmGlobal.triggerDiagnosticArrayRpm(index)

            graphData.xRaw(index) = index
        Next
        ' hidePlots runs here so the rows follow the new counts; on the constructor path this
        ' happens before setupFinishedFlag is set.
        hidePlots() ' '2014-11-18
    End Sub
    '========================
    Private Sub updateText()

        ' Clamps both cursors into the sample range, keeps them on different samples, fills the
        ' grid's cursor columns from yRaw and builds the interval captions. If both land on the
        ' same sample, B moves one sample right, or one left when A is at the last sample.
        Dim index1, index2 As Integer
        Dim deltaIndex As Short

        Dim intervalTime, deltaTimeSeconds, rpmAverage As Single

        Dim adjustedBlock2Deg As Single
        Dim tmpInt As Integer

        deltaIndex = UBound(graphData.xData, 1)
        If graphData.cursorAIndex < 0 Then graphData.cursorAIndex = 0
        If graphData.cursorAIndex > deltaIndex Then graphData.cursorAIndex = deltaIndex

        If graphData.cursorBIndex < 0 Then graphData.cursorBIndex = 0
        If graphData.cursorBIndex > deltaIndex Then graphData.cursorBIndex = deltaIndex


        If graphData.cursorAIndex = graphData.cursorBIndex Then
            If graphData.cursorAIndex < deltaIndex Then
                graphData.cursorBIndex = graphData.cursorAIndex + 1
            Else
                graphData.cursorBIndex = graphData.cursorAIndex - 1
            End If
        End If

        ' Analog channels 0 and 3 show two decimals and all others whole numbers; the grid row is
        ' the channel plus 1.
        Grid.Item(1, 1).Value = (graphData.yRaw(graphData.cursorAIndex, 0)).ToString("F2") '2009-08-02
        Grid.Item(2, 1).Value = (graphData.yRaw(graphData.cursorBIndex, 0)).ToString("F2")

        Grid.Item(1, 2).Value = (graphData.yRaw(graphData.cursorAIndex, 1)).ToString("F0")
        Grid.Item(2, 2).Value = (graphData.yRaw(graphData.cursorBIndex, 1)).ToString("F0")

        Grid.Item(1, 3).Value = (graphData.yRaw(graphData.cursorAIndex, 2)).ToString("F0")
        Grid.Item(2, 3).Value = (graphData.yRaw(graphData.cursorBIndex, 2)).ToString("F0")

        Grid.Item(1, 4).Value = (graphData.yRaw(graphData.cursorAIndex, 3)).ToString("F2") '2014-11-19
        Grid.Item(2, 4).Value = (graphData.yRaw(graphData.cursorBIndex, 3)).ToString("F2")

        For index1 = 4 To 23 '2014-11-19
            Grid.Item(1, index1 + 1).Value = (graphData.yRaw(graphData.cursorAIndex, index1)).ToString("F0")
            Grid.Item(2, index1 + 1).Value = (graphData.yRaw(graphData.cursorBIndex, index1)).ToString("F0")
        Next


        ' The interval is signed: B before A gives a negative value, which still takes the
        ' under-1000 branch. A = 500, B = 600 and deltaTime 0.5 give 50.
        intervalTime = (graphData.cursorBIndex - graphData.cursorAIndex) * deltaTime
        If intervalTime < 1000 Then 'SEC TO MSEC
            If graphData.cursorAIndex > graphData.cursorBIndex Then
                index1 = graphData.cursorBIndex
                index2 = graphData.cursorAIndex
            Else
                index1 = graphData.cursorAIndex
                index2 = graphData.cursorBIndex
            End If

            ' Averages channel 23 over the inclusive sample range between the cursors, whichever
            ' comes first.
            rpmAverage = 0
            For tmpInt = index1 To index2
                rpmAverage += graphData.yRaw(tmpInt, 23)
            Next
            rpmAverage /= index2 - index1 + 1

            ' Degrees turned in the interval: revolutions per second × seconds × 360. At 3000 RPM
            ' over 10 ms that is 50 × 0.01 × 360 = 180.
            adjustedBlock2Deg = rpmAverage / 60 * intervalTime / 1000 * 360

            myLabelStrB = ""
            If frmGlobal.superUserFlag Then '2015-08-15
                ' deltaTime of 1 means no time base, so the interval is reported as a sample
                ' count.
                If deltaTime = 1 Then
                    myLabelStrA = "Interval A->B: " & intervalTime.ToString("F0") & " (samples)"
                Else
                    myLabelStrA = "Interval A->B: " & intervalTime.ToString("F1") & _
                                  " ms   ( " & deltaTime & _
                                  "  " & graphData.cursorAIndex & _
                                  "  " & graphData.cursorBIndex & _
                                  " " & rpmAverage.ToString("F0") & _
                                  " )"
                    myLabelStrB = "Angle A->B: " & _
                                  adjustedBlock2Deg.ToString("F0") & " deg"
                End If
            Else
                If deltaTime = 1 Then
                    myLabelStrA = "Interval A->B: " & intervalTime.ToString("F0") & " (samples)"
                Else
                    myLabelStrA = "Interval A->B: " & intervalTime.ToString("F1") & " (ms)"
                End If
            End If

        Else
            ' Intervals of 1000 and above are shown in seconds with three decimals, so 2500 shows
            ' as 2.500 (s).
            If deltaTime <> 1 Then
                myLabelStrA = "Interval A->B: " & (intervalTime / 1000).ToString("F3") & " (s)"
            Else
                myLabelStrA = "Interval A->B: " & intervalTime.ToString("F0") & " (samples)"
            End If
        End If
    End Sub

    Private Sub FindMaxMin()
        ' Finds the visible range's min and max of x and of each channel, then sets axis limits
        ' 10% of the span beyond them, or 1 beyond for a flat channel. With min 0 and max 1 the
        ' axis runs from -0.1 to 1.1; a flat trace at 3 gets 2 to 4.
        Dim span As Single
        Dim tmpMin As Integer
        Dim tmpMax As Integer
        Dim index, column As Integer

        If (graphData.indexMin + graphData.indexOffset) < 0 Then
            graphData.indexMin = 0 - graphData.indexOffset
        End If

        graphData.xMin = graphData.xRaw(graphData.indexMin + graphData.indexOffset)
        graphData.xMax = graphData.xRaw(graphData.indexMax + graphData.indexOffset)

        For index = graphData.indexMin + graphData.indexOffset To graphData.indexMax + graphData.indexOffset - 1
            If graphData.xRaw(index) > graphData.xMax Then
                graphData.xMax = graphData.xRaw(index)
            End If
            If graphData.xRaw(index) < graphData.xMin Then
                graphData.xMin = graphData.xRaw(index)
            End If
        Next

        For column = 0 To UBound(graphData.yRaw, 2)
            graphData.yMax(column) = graphData.yRaw(graphData.indexMin + graphData.indexOffset, column)
            graphData.yMin(column) = graphData.yMax(column)

            For index = graphData.indexMin + graphData.indexOffset To graphData.indexMax + graphData.indexOffset - 1
                If graphData.yRaw(index, column) > graphData.yMax(column) Then
                    graphData.yMax(column) = graphData.yRaw(index, column)
                End If

                If graphData.yRaw(index, column) < graphData.yMin(column) Then
                    graphData.yMin(column) = graphData.yRaw(index, column)
                End If
            Next

            span = ((graphData.yMax(column) - graphData.yMin(column)) * 0.1) '2011-05-07
            If span = 0 Then span = 1
            graphData.yMaxAxis(column) = graphData.yMax(column) + span
            graphData.yMinAxis(column) = graphData.yMin(column) - span

        Next
        ' Analog channels 0 and 3 get an axis at least 2 wide and channel 23 at least 100 wide, by
        ' widening both ends equally when narrower.
        If graphData.yMaxAxis(0) - graphData.yMinAxis(0) < 2 Then
            graphData.yMaxAxis(0) += 1
            graphData.yMinAxis(0) -= 1
        End If
        If graphData.yMaxAxis(3) - graphData.yMinAxis(3) < 2 Then
            graphData.yMaxAxis(3) += 1
            graphData.yMinAxis(3) -= 1
        End If

        If graphData.yMaxAxis(23) - graphData.yMinAxis(23) < 100 Then
            graphData.yMaxAxis(23) += 50
            graphData.yMinAxis(23) -= 50
        End If

    End Sub
    '---------------------------------
    Private Sub ScalePlot()
        ' Maps each visible sample to screen coordinates. Channel c's window sits in grid row c +
        ' 1: its top is the grid top plus the heights of visible rows 0 to c, its height that of
        ' row c + 1, and all windows share the same left edge and width, frameWidth - 4.
        Dim deltaX, deltaY As Single
        Dim x1, y1 As Single
        Dim column As Integer
        Dim index, xStart, xEnd As Integer

        x1 = Grid.Left + Grid.Columns(0).Width + Grid.Columns(1).Width + Grid.Columns(2).Width
        y1 = Grid.Top

        For column = 0 To UBound(graphData.yRaw, 2)

            graphData.windowLeft(column) = x1 + 4

            If Grid.Rows(column).Visible Then
                y1 += Grid.Rows(column).Height
            End If

            graphData.windowTop(column) = y1

            graphData.windowWidth(column) = graphData.frameWidth - 4

            graphData.windowHeight(column) = Grid.Rows(column + 1).Height


        Next
        '=======================================================

        For column = 0 To UBound(graphData.yRaw, 2)
            xStart = graphData.indexMin + graphData.indexOffset
            xEnd = graphData.indexMax + graphData.indexOffset
            For index = xStart To xEnd '2015-08-15

                ' x is the window left plus the sample's share of the visible x range; with xMin
                ' 500, xMax 600 and width 800, sample 550 lands 400 pixels in.
                graphData.xData(index, column) = graphData.windowLeft(column) + _
                    (graphData.xRaw(index) - graphData.xMin) * _
                    graphData.windowWidth(column) / _
                    (graphData.xMax - graphData.xMin)  '2007-04-07

                ' y is measured up from the window bottom by the value's share of the axis range;
                ' window top 30, height 90 and axis -0.1 to 1.1 put a value of 1 at 120 - 82.5 =
                ' 37.5.
                graphData.yData(index, column) = (graphData.windowTop(column) + graphData.windowHeight(column)) - _
                    ((graphData.windowHeight(column)) * _
                    (graphData.yRaw(index, column) - (graphData.yMinAxis(column))) / _
                    ((graphData.yMaxAxis(column)) - graphData.yMinAxis(column)))

            Next
        Next

    End Sub

    ''' <summary>
    ''' Row height changes raise this event, and it redraws once setupFinishedFlag is set. The
    ''' heights hidePlots sets draw nothing: Mono raises the event again for a height it holds at
    ''' its minimum, and the redraw would run hidePlots without end.
    ''' </summary>
    Private Sub Grid_RowHeightChanged(sender As Object, e As DataGridViewRowEventArgs) Handles Grid.RowHeightChanged
        If setupFinishedFlag And Not hidingPlotsFlag Then
            reDrawGraph()
        End If
    End Sub
    '--------------------------------------------------------------------
    ' Timer1 - update data used for drawing
    '--------------------------------------------------------------------
    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        'ignore first 1,  due to frist error.
        tmpCounter += 1  '2010-06-22
        ' Takes a fresh capture on each tick after the first; the timer switches itself off once
        ' the ECU is offline.
        If tmpCounter > 1 Then
            GetData()
        End If
        If Not frmGlobal.ecuOnline Then Timer1.Enabled = False
    End Sub

    Protected Overloads Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean
        ' Arrow keys step cursor A by one sample, or cursor B with Shift; + and - zoom. Handled
        ' arrow keys return True so they go no further; other keys, including the zoom keys after
        ' zooming, go through the base ProcessCmdKey.
        Dim incrementIndex As Integer = 0
        Dim braceData As Byte
        Dim Result As Boolean = True

        ' 65536 is the Shift modifier flag (Keys.Shift) and 65535 the key-code mask
        ' (Keys.KeyCode); other modifiers are ignored, so Ctrl+Right still moves cursor A.
        If (keyData And 65536) > 0 Then '1=shift pressed
            braceData = 1
        Else
            braceData = 0
        End If
        Select Case (keyData And 65535)  'Remove Shift/Control/Alt meta-data to decode
            Case Keys.Left
                incrementIndex = -1
            Case Keys.Right
                incrementIndex = 1
            Case Keys.Add, Keys.Oemplus
                zoom()
            Case Keys.Subtract, Keys.OemMinus
                unZoom()
            Case Else
                Exit Select
        End Select
        If incrementIndex Then  'checks for a non-zero number
            If braceData = 0 Then
                ' updateText clamps the moved cursor, so stepping past either end leaves it on the
                ' end sample.
                graphData.cursorAIndex += incrementIndex
                updateText()
                Refresh()
            Else
                graphData.cursorBIndex += incrementIndex
                updateText()
                Refresh()
            End If
        Else
            Result = MyBase.ProcessCmdKey(msg, keyData)
        End If
        Return Result
    End Function

    Private Sub hideCheckBoxCheckChanged(sender As Object, e As EventArgs)
        If setupFinishedFlag Then
            reDrawGraph()
        End If
    End Sub

    ''' <summary>
    ''' Scrolling redraws, which re-runs hidePlots with the new value, then lays out again.
    ''' </summary>
    Private Sub VScrollBar1_Scroll(sender As Object, e As ScrollEventArgs) Handles VScrollBar1.Scroll
        If setupFinishedFlag Then
            reDrawGraph()
            MoveGrid()
        End If
    End Sub

    Private Sub updateArmButton()
        ' Shows the armed search state in armLabel with the wait cursor on frmMain, or restores
        ' the Auto Trigger text when disarmed. It resets armedCounter, so each arming gets a fresh
        ' allowance of misses.
        If setupFinishedFlag Then
            armButton.Enabled = True
            Select Case armedType
                Case ARMED_TYPE_NONE
                    armLabel.Text = ""
                    armButton.Text = "Auto Trigger"
                Case ARMED_TYPE_RPM
                    armLabel.Text = "Searching for RPM"
                    frmMain.Cursor = Cursors.WaitCursor
                Case ARMED_TYPE_CRANK_ERROR
                    armLabel.Text = "Searching for crank error"
                    frmMain.Cursor = Cursors.WaitCursor
                Case ARMED_TYPE_CRANK_SYNC
                    armLabel.Text = "Searching for crank sync"
                    frmMain.Cursor = Cursors.WaitCursor
            End Select
            armedCounter = 0
            Refresh()
        Else

        End If
    End Sub
    Public Sub checkForAutoStart()
        ' Each call checks the realtime data for the armed condition. RPM mode fires above 10 RPM,
        ' crank-error mode on a nonzero p2CrankStatus or crankErrorCount, crank-sync mode on a
        ' nonzero pulse2SyncFlag or crankErrorCount. A hit runs GetData and locks the buttons for
        ' 3 s through Timer2; a miss counts up, and the 101st miss stops diagnostics and reports
        ' no trigger. Both outcomes clear the arm and both auto-trigger menu ticks.
        Select Case armedType
            Case ARMED_TYPE_NONE
            Case ARMED_TYPE_RPM
                If frmGlobal.RealtimeData.rpm.cal > 10 Then
                    'Trigger found
                    getButton.Enabled = False
                    armButton.Enabled = False
                    ' armedType is cleared only after GetData returns, so GetData still sees the
                    ' capture as armed: it does not restart diagnostics and it unwraps the array.
                    GetData()
                    Timer2.Interval = 3000
                    Timer2.Enabled = True

                    armButton.Text = "Triggered"
                    armLabel.Text = ""
                    menuAutoTrigger.Checked = False
                    menuAutoTriggerError.Checked = False
                    armedType = ARMED_TYPE_NONE
                Else
                    armedCounter += 1
                    If armedCounter > 100 Then
                        frmMain.Cursor = Cursors.Default
                        frmEthernet.StopDiagnostics()
                        frmMain.myMsgBox("Trigger NOT found!", myMsgBoxType.Ok)
                        armLabel.Text = ""
                        menuAutoTrigger.Checked = False
                        menuAutoTriggerError.Checked = False
                        armedType = ARMED_TYPE_NONE
                    End If
                End If
            Case ARMED_TYPE_CRANK_ERROR
                If frmGlobal.RealtimeData.p2CrankStatus > 0 Or frmGlobal.RealtimeData.crankErrorCount > 0 Then
                    'Trigger found
                    getButton.Enabled = False
                    armButton.Enabled = False
                    GetData()
                    Timer2.Interval = 3000
                    Timer2.Enabled = True

                    armButton.Text = "Triggered"
                    armLabel.Text = ""
                    menuAutoTrigger.Checked = False
                    menuAutoTriggerError.Checked = False
                    armedType = ARMED_TYPE_NONE
                Else
                    armedCounter += 1
                    If armedCounter > 100 Then
                        frmMain.Cursor = Cursors.Default
                        frmEthernet.StopDiagnostics()
                        frmMain.myMsgBox("Trigger NOT found!", myMsgBoxType.Ok)
                        armLabel.Text = ""
                        menuAutoTrigger.Checked = False
                        menuAutoTriggerError.Checked = False
                        armedType = ARMED_TYPE_NONE
                    End If
                End If
            Case ARMED_TYPE_CRANK_SYNC
                ' Crank-sync mode, armed from menuAutoTriggerSync, fires on pulse2SyncFlag as well
                ' as on crank errors.
                If frmGlobal.RealtimeData.pulse2SyncFlag > 0 Or frmGlobal.RealtimeData.crankErrorCount > 0 Then
                    'Trigger found
                    getButton.Enabled = False
                    armButton.Enabled = False
                    GetData()
                    Timer2.Interval = 3000
                    Timer2.Enabled = True

                    armButton.Text = "Triggered"
                    armLabel.Text = ""
                    menuAutoTrigger.Checked = False
                    menuAutoTriggerError.Checked = False
                    armedType = ARMED_TYPE_NONE
                Else
                    armedCounter += 1
                    If armedCounter > 100 Then
                        frmMain.Cursor = Cursors.Default
                        frmEthernet.StopDiagnostics()
                        frmMain.myMsgBox("Trigger NOT found!", myMsgBoxType.Ok)
                        armLabel.Text = ""
                        menuAutoTrigger.Checked = False
                        menuAutoTriggerError.Checked = False
                        armedType = ARMED_TYPE_NONE
                    End If
                End If
        End Select
    End Sub
    '-------------------------------------------------------------------------
    Private Sub menuRedraw1_Click(sender As Object, e As EventArgs) Handles menuRedraw1.Click
        reDrawGraph()
    End Sub

    Private Sub menuRedraw_Click(sender As Object, e As EventArgs) Handles menuRedraw.Click
        reDrawGraph()
    End Sub

    Private Sub menuZoomIn1_Click(sender As Object, e As EventArgs) Handles menuZoomIn1.Click
        zoom()
    End Sub

    Private Sub menuZoomOut1_Click(sender As Object, e As EventArgs) Handles menuZoomOut1.Click
        unZoom()
    End Sub
    Private Sub menuZoomIn_Click(sender As Object, e As EventArgs) Handles menuZoomIn.Click
        zoom()
    End Sub
    Private Sub menuZoomOut_Click(sender As Object, e As EventArgs) Handles menuZoomOut.Click
        unZoom()
    End Sub

    Private Sub menuSaveData_Click(sender As Object, e As EventArgs) Handles menuSaveData.Click
        saveTheData()
    End Sub

    Private Sub menuReadData_Click(sender As Object, e As EventArgs) Handles menuReadData.Click
        readTheData()
    End Sub

    Private Sub menuExtract_Click(sender As Object, e As EventArgs) Handles menuExtract.Click
        extractTheData()
    End Sub

    ''' <summary>
    ''' Toggles the main hide-injectors item and mirrors its state into this one; hidePlots reads
    ''' only menuHideInjectors.Checked.
    ''' </summary>
    Private Sub menuHideInjectors1_Click(sender As Object, e As EventArgs) Handles menuHideInjectors1.Click
        menuHideInjectors.Checked = Not menuHideInjectors.Checked
        menuHideInjectors1.Checked = menuHideInjectors.Checked
        If setupFinishedFlag Then
            reDrawGraph()
        End If
    End Sub

    Private Sub menuHideInjectors_Click(sender As Object, e As EventArgs) Handles menuHideInjectors.Click
        menuHideInjectors.Checked = Not menuHideInjectors.Checked
        If setupFinishedFlag Then
            reDrawGraph()
        End If
    End Sub

    ''' <summary>
    ''' Same pairing for coils; hidePlots reads only menuHideCoils.Checked.
    ''' </summary>
    Private Sub menuHideCoils1_Click(sender As Object, e As EventArgs) Handles menuHideCoils1.Click
        menuHideCoils.Checked = Not menuHideCoils.Checked
        menuHideCoils1.Checked = menuHideCoils.Checked
        If setupFinishedFlag Then
            reDrawGraph()
        End If
    End Sub

    Private Sub menuHideCoils_Click(sender As Object, e As EventArgs) Handles menuHideCoils.Click
        menuHideCoils.Checked = Not menuHideCoils.Checked
        If setupFinishedFlag Then
            reDrawGraph()
        End If
    End Sub

    Private Sub menuGet_Click(sender As Object, e As EventArgs) Handles menuGet.Click
        ' Clears any arm so GetData starts diagnostics itself as a plain capture.
        armedType = ARMED_TYPE_NONE
        getTheData()
    End Sub

    ''' <summary>
    ''' Arms crank-sync capture without ticking a menu item, so it ends only when checkForAutoStart
    ''' fires or gives up.
    ''' </summary>
    Private Sub menuAutoTriggerSync_Click(sender As Object, e As EventArgs) Handles menuAutoTriggerSync.Click
        armedType = ARMED_TYPE_CRANK_SYNC
        frmMain.Cursor = Cursors.WaitCursor
        frmEthernet.StartDiagnostics(frmGlobal.validRpmSampleRate, frmGlobal.zeroRpmSampleRate, ARMED_TYPE_CRANK_SYNC, capturePulseWidth <> 0)
        updateArmButton()
    End Sub

    Private Sub menuAutoTriggerError_Click(sender As Object, e As EventArgs) Handles menuAutoTriggerError.Click
        toggleAutoTrigger(menuAutoTriggerError, ARMED_TYPE_CRANK_ERROR)
    End Sub

    Private Sub menuAutoTrigger_Click(sender As Object, e As EventArgs) Handles menuAutoTrigger.Click
        toggleAutoTrigger(menuAutoTrigger, ARMED_TYPE_RPM)
    End Sub

    ''' <summary>
    ''' An auto-trigger item ticked arms its trigger and starts diagnostics; unticked, it stops them
    ''' and disarms, if that trigger is the one armed.
    ''' </summary>
    Private Sub toggleAutoTrigger(ByVal item As ToolStripMenuItem, ByVal type As Byte)
        item.Checked = Not item.Checked
        If Not item.Checked Then
            If armedType = type Then
                armedType = ARMED_TYPE_NONE
                frmMain.Cursor = Cursors.Default
                frmEthernet.StopDiagnostics()
                updateArmButton()
            End If
            Exit Sub
        End If
        armedType = type
        frmMain.Cursor = Cursors.WaitCursor
        frmEthernet.StartDiagnostics(frmGlobal.validRpmSampleRate, frmGlobal.zeroRpmSampleRate, type, capturePulseWidth <> 0)
        updateArmButton()
    End Sub

    ''' <summary>
    ''' Rate items 1, 2 and 3 store 0, 1 and 2, the High/Medium/Low codes that frmActivated and
    ''' createInfoText read; the value takes effect on the next StartDiagnostics.
    ''' </summary>
    Private Sub menuZeroRpmRate1_Click(sender As Object, e As EventArgs) Handles menuZeroRpmRate1.Click
        setupZeroRpmRate(0)
        menuZeroRpmRate1.Checked = True
        menuZeroRpmRate2.Checked = False
        menuZeroRpmRate3.Checked = False
    End Sub

    Private Sub menuZeroRpmRate2_Click(sender As Object, e As EventArgs) Handles menuZeroRpmRate2.Click
        setupZeroRpmRate(1)
        menuZeroRpmRate1.Checked = False
        menuZeroRpmRate2.Checked = True
        menuZeroRpmRate3.Checked = False
    End Sub

    Private Sub menuZeroRpmRate3_Click(sender As Object, e As EventArgs) Handles menuZeroRpmRate3.Click
        setupZeroRpmRate(2)
        menuZeroRpmRate1.Checked = False
        menuZeroRpmRate2.Checked = False
        menuZeroRpmRate3.Checked = True
    End Sub
    Private Sub setupZeroRpmRate(ByVal rate As Byte)
        frmGlobal.zeroRpmSampleRate = rate
    End Sub

    ''' <summary>
    ''' Same scheme for the valid-RPM rate.
    ''' </summary>
    Private Sub menuValidRpmRate1_Click(sender As Object, e As EventArgs) Handles menuValidRpmRate1.Click
        setupValidRpmRate(0)
        menuValidRpmRate1.Checked = True
        menuValidRpmRate2.Checked = False
        menuValidRpmRate3.Checked = False
    End Sub

    Private Sub menuValidRpmRate2_Click(sender As Object, e As EventArgs) Handles menuValidRpmRate2.Click
        setupValidRpmRate(1)
        menuValidRpmRate1.Checked = False
        menuValidRpmRate2.Checked = True
        menuValidRpmRate3.Checked = False
    End Sub

    Private Sub menuValidRpmRate3_Click(sender As Object, e As EventArgs) Handles menuValidRpmRate3.Click
        setupValidRpmRate(2)
        menuValidRpmRate1.Checked = False
        menuValidRpmRate2.Checked = False
        menuValidRpmRate3.Checked = True
    End Sub
    Private Sub setupValidRpmRate(ByVal rate As Byte)
        frmGlobal.validRpmSampleRate = rate
    End Sub

    ''' <summary>
    ''' Clears any arm so GetData starts diagnostics itself as a plain capture.
    ''' </summary>
    Private Sub menuGetQuick_Click(sender As Object, e As EventArgs) Handles menuGetQuick.Click
        armedType = ARMED_TYPE_NONE
        getTheData()
    End Sub

    Private Sub menuGet1_Click(sender As Object, e As EventArgs) Handles menuGet1.Click
        armedType = ARMED_TYPE_NONE
        getTheData()
    End Sub

    ''' <summary>
    ''' Toggles pulse-width capture for the next capture and redraws so channel 23's grid label
    ''' switches between TBT and RPM.
    ''' </summary>
    Private Sub menuCapturePW_Click(sender As Object, e As EventArgs) Handles menuCapturePW.Click
        menuCapturePW.Checked = Not menuCapturePW.Checked
        If menuCapturePW.Checked Then
            capturePulseWidth = 1
        Else
            capturePulseWidth = 0
        End If
        reDrawGraph()
    End Sub
End Class
